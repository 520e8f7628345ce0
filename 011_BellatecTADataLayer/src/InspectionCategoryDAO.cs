/*
 * Looks up the inspection categories, by number and name, that apply to one product, segment name
 * and optional unit. The product is chosen by manufacturer and serial prefix. Before the category
 * query is built, a separate count query through InspectionDAO.ValidateSNRangeForInspection
 * decides between the product row whose serial range covers the given number and the prefix's
 * generic row with NULL bounds.
 */
using System;
using System.Data;
using System.Data.OleDb;
using Bellatec.TA.DataHelper;
using System.Text;

namespace Bellatec.TA.DataLayer
{
	public class InspectionCategoryDAO
	{
		public InspectionCategoryDAO()
		{
		

		}



		/// <summary>
		/// Returns null rather than an empty DataSet when the prefix, manufacturer or segment name
		/// is blank. A null prefix or segment name throws at Trim, and past the guard a null unit
		/// throws at Equals.
		/// </summary>
		public DataSet FetchInspectionCategory(string manufacturer, string SNPrefix, int SNRange, string segmentName, string unit)
		{
			
            InspectionDAO  inspectionDAO  = new InspectionDAO();
			DataSet tableInspectionCategory = null;
			
			try 
			{

                if (SNPrefix.Trim().Length != 0 && manufacturer.Length != 0 && segmentName.Trim().Length != 0)
				{
                  

                    StringBuilder strSQL = new StringBuilder();
                    
					strSQL.Append(" SELECT ");
					strSQL.Append(" MDL_INSPECTION_CTG.MDL_CATEGORY_NO AS CATEGORY_NO, ");
					strSQL.Append(" MDL_INSPECTION_CTG.MDL_CATEGORY_NAME AS CATEGORY_NAME ");
					strSQL.Append(" FROM ");
					strSQL.Append(" (MDL_PRODUCT INNER JOIN ");
					strSQL.Append(" (MDL_INSPECTION_SEG INNER JOIN MDL_INSPECTION_CTG ");
					strSQL.Append(" ON MDL_INSPECTION_SEG.MDL_SEGMENT_NO = MDL_INSPECTION_CTG.MDL_SEGMENT_NO) ");
					strSQL.Append(" ON MDL_PRODUCT.MDL_PRODUCT_NO = MDL_INSPECTION_SEG.MDL_PRODUCT_NO) ");
					strSQL.Append(" WHERE");
					strSQL.Append(" MDL_PRODUCT.MDL_MANUFACTURER = ");
					strSQL.Append("'");
					strSQL.Append(SqlText.Escape(manufacturer));
					strSQL.Append("'");

					strSQL.Append(" AND MDL_INSPECTION_SEG.MDL_SEGMENT_NAME = ");
					strSQL.Append("'");
					strSQL.Append(SqlText.Escape(segmentName));
					strSQL.Append("'");

					if (!unit.Equals(string.Empty))
					{
						strSQL.Append(" AND MDL_INSPECTION_CTG.MDL_UNIT = ");
						strSQL.Append("'");
						strSQL.Append(SqlText.Escape(unit));
						strSQL.Append("'");
					}

                    // The count query runs only when SNRange is nonzero. With SNRange 1500 and a
                    // product row bounded 1000 to 1999 for the prefix, the count is 1 and rows
                    // covering 1500 are selected. Otherwise the filter falls to rows whose bounds
                    // are both NULL.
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
                        strSQL.Append(" AND MDL_PRODUCT.MDL_SN_BEGIN IS NULL");
                        strSQL.Append(" AND MDL_PRODUCT.MDL_SN_END IS NULL ");
                    }
					
					// For the "PM" segment the unit condition is added whatever unit holds. An
					// empty unit limits results to MDL_UNIT = '', and a non-empty one repeats the
					// condition added above.
					if (segmentName == "PM")
					{
						strSQL.Append(" AND MDL_INSPECTION_CTG.MDL_UNIT = ");
						strSQL.Append("'");
						strSQL.Append(SqlText.Escape(unit));
						strSQL.Append("'");
					}

					tableInspectionCategory = OleDbHelper.ExecuteNonQueryDataSet(strSQL.ToString());   				
				}

				return tableInspectionCategory;
			}
			catch (Exception ex)
			{
				throw ex;
			}
		}
	}
}
