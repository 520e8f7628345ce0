/*
 * Lists the inspection segments, with number, name and display order, attached to the product
 * chosen by manufacturer, serial prefix and serial number. It borrows InspectionDAO's range count
 * to choose between the product row whose serial range covers SNRange and the prefix's generic row
 * with NULL bounds. It then runs one joined query.
 */
using System;
using System.Data;
using System.Data.OleDb;
using Bellatec.TA.DataHelper;
using System.Text;

namespace Bellatec.TA.DataLayer
{
	public class InspectionSegmentDAO
	{
		public InspectionSegmentDAO()
		{
		

		}
		
		/// <summary>
		/// Returns null when the prefix or manufacturer is blank, and a null prefix throws at Trim.
		/// No ORDER BY is added, so the rows are not sorted by display order here.
		/// </summary>
		public DataSet FetchInspectionSegment(string manufacturer, string SNPrefix, int SNRange)
		{
			
			DataSet tableInspectionSegment = null;
			
			try 
			{
				InspectionDAO inspectionDAO  = new InspectionDAO();

				if (SNPrefix.Trim().Length != 0 && manufacturer.Length != 0 )
				{
					
					
                    StringBuilder strSQL = new StringBuilder();
                    
					strSQL.Append(" SELECT ");
					strSQL.Append(" MDL_INSPECTION_SEG.MDL_SEGMENT_NO AS SEGMENT_NO, ");
					strSQL.Append(" MDL_INSPECTION_SEG.MDL_SEGMENT_NAME AS SEGMENT_NAME, ");
					strSQL.Append(" MDL_INSPECTION_SEG.MDL_DISPLAY_ORDER AS INSPECTIONS_ID ");
					// A segment row appears once for each matching product row. If several product
					// rows match the prefix and filter, each contributes its own segments.
					strSQL.Append(" FROM MDL_INSPECTION_SEG INNER JOIN MDL_PRODUCT ON MDL_INSPECTION_SEG.MDL_PRODUCT_NO = MDL_PRODUCT.MDL_PRODUCT_NO ");
					strSQL.Append(" WHERE ");
					strSQL.Append(" MDL_PRODUCT.MDL_MANUFACTURER = ");
					strSQL.Append("'");
					strSQL.Append(SqlText.Escape(manufacturer));
					strSQL.Append("'");

                   // With SNRange 0, or no range match, it falls back to the generic prefix rows;
                   // a prefix with no rows gives none.
                   if( SNRange != 0 && inspectionDAO.ValidateSNRangeForInspection(manufacturer,SNPrefix, SNRange) >= 1)
                    {
                       
					    strSQL.Append(" AND MDL_PRODUCT.MDL_SN_PREFIX = ");
					    strSQL.Append("'");
					    strSQL.Append(SqlText.Escape(SNPrefix));
					    strSQL.Append("'");

                        strSQL.Append(" AND MDL_PRODUCT.MDL_SN_BEGIN <= ");
					    strSQL.Append(SNRange);
					    strSQL.Append(" AND MDL_PRODUCT.MDL_SN_END >=  ");
					    strSQL.Append(SNRange);

                    }
                    else
                    {
						strSQL.Append(" AND MDL_PRODUCT.MDL_SN_PREFIX = ");
					    strSQL.Append("'");
					    strSQL.Append(SqlText.Escape(SNPrefix));
					    strSQL.Append("'");
						strSQL.Append(" AND MDL_PRODUCT.MDL_SN_BEGIN IS NULL ");
                        strSQL.Append(" AND MDL_PRODUCT.MDL_SN_END IS NULL ");
                    }
					

					tableInspectionSegment = OleDbHelper.ExecuteNonQueryDataSet(strSQL.ToString());   				
				}
				
				return tableInspectionSegment;
			}
			catch (Exception ex)
			{
				throw ex;
			}
		}
	}
}
