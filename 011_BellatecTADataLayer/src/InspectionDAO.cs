/*
 * Reads product rows and their inspection hierarchy for a manufacturer and serial prefix, and
 * counts matching product rows. The two Validate methods run COUNT(*) queries and return the first
 * cell as an int. The fetch methods here, and several other DAO classes, call
 * ValidateSNRangeForInspection before building their own query, to choose between a serial-range
 * filter and the prefix's generic rows with NULL bounds. Each query is built as text: string
 * values pass through SqlText.Escape, numbers are appended as digits, and the result goes to
 * OleDbHelper.
 */
using System;
using System.Data;
using System.Data.OleDb;
using Bellatec.TA.DataHelper;
using System.Text;

namespace Bellatec.TA.DataLayer
{
	public class InspectionDAO
	{
		public InspectionDAO()
		{
		

		}



		/// <summary>
		/// Returns product columns under short aliases such as PRODUCT_NO, PREFIX, BEGIN_RANGE and
		/// END_RANGE for one manufacturer and prefix. It returns null when either is blank. The
		/// manufacturer check doesn't trim, so a value made only of spaces passes.
		/// </summary>
		public DataSet FetchInspection(string manufacturer,string SNPrefix, int SNRange)
		{
			

			try
			{
				

				DataSet tableInspection = null;

				
				if (SNPrefix.Trim().Length != 0 && manufacturer.Length !=0)
				{

					StringBuilder strSQL = new StringBuilder();
                    
					strSQL.Append(" SELECT ");
					strSQL.Append(" MDL_PRODUCT.MDL_PRODUCT_NO AS PRODUCT_NO, ");
					strSQL.Append(" MDL_PRODUCT.MDL_PRODUCT_DESC AS PRODUCT_DESC, ");
					strSQL.Append(" MDL_PRODUCT.MDL_SALESMODEL AS SALES_MODEL, ");
					strSQL.Append(" MDL_PRODUCT.MDL_SN_PREFIX AS  PREFIX, ");
					strSQL.Append(" MDL_PRODUCT.MDL_SN_BEGIN AS  BEGIN_RANGE, ");
					strSQL.Append(" MDL_PRODUCT.MDL_SN_END AS  END_RANGE, ");
					strSQL.Append(" MDL_PRODUCT.MDL_MANUFACTURER AS  MANUFACTURER ");
					strSQL.Append(" FROM    MDL_PRODUCT ");
					strSQL.Append(" WHERE ");
					strSQL.Append(" MDL_PRODUCT.MDL_MANUFACTURER = ");
					strSQL.Append("'");
					strSQL.Append(SqlText.Escape(manufacturer));
					strSQL.Append("'");

                    // SNRange 0 skips the count query through short-circuiting and goes straight
                    // to the generic rows. A nonzero SNRange with no covering row also falls to
                    // the generic rows, for example 2500 when the only stored range is 1000 to
                    // 1999.
                    if( SNRange != 0 && ValidateSNRangeForInspection(manufacturer,SNPrefix, SNRange) >= 1)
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

					tableInspection = OleDbHelper.ExecuteNonQueryDataSet(strSQL.ToString());   				
				}
		


				return tableInspection;
			  

			}
			catch (Exception ex)
			{			
				throw ex;
			}

		}

		/// <summary>
		/// Counts product rows with this prefix and manufacturer regardless of serial ranges, so
		/// generic and range-specific rows both count. A blank prefix leaves the DataSet null, and
		/// the method returns 0 without querying.
		/// </summary>
		public int ValidateSNPrefixForInspection(string manufacturer,string SNPrefix)
		{



			DataSet tableInspection = null;

			try
			{
				if (SNPrefix.Trim().Length != 0)
				{

					StringBuilder strSQL = new StringBuilder();

					strSQL.Append(" SELECT COUNT(*) ");
					strSQL.Append(" FROM    MDL_PRODUCT ");
					strSQL.Append(" WHERE ");
					
					strSQL.Append(" MDL_PRODUCT.MDL_SN_PREFIX = ");
					strSQL.Append("'");
					strSQL.Append(SqlText.Escape(SNPrefix));
					strSQL.Append("'");

					strSQL.Append(" AND MDL_PRODUCT.MDL_MANUFACTURER = ");
					strSQL.Append("'");
					strSQL.Append(SqlText.Escape(manufacturer));
					strSQL.Append("'");

					tableInspection = OleDbHelper.ExecuteNonQueryDataSet(strSQL.ToString());   				
				}

				// The null check covers the blank-prefix case. Otherwise the count is read from
				// the first cell of the first row through its string form.
				if (tableInspection == null || tableInspection.Tables[0].Rows.Count == 0)
				{
					return 0 ;
				}
				else
				{
					return Convert.ToInt32(tableInspection.Tables[0].Rows[0][0].ToString());    
				}
			}
			catch (Exception ex)
			{			
				throw ex;
			}


		}

		/// <summary>
		/// Counts product rows for the prefix and manufacturer whose inclusive range contains
		/// SNRange, that is MDL_SN_BEGIN &lt;= SNRange &lt;= MDL_SN_END. Rows with NULL bounds
		/// never satisfy these comparisons, so generic rows are not counted. Callers treat any
		/// result of 1 or more as a signal to use the range filter. The method doesn't reject
		/// SNRange 0 itself; each caller shown tests that first.
		/// </summary>
		public int ValidateSNRangeForInspection(string manufacturer,string SNPrefix, int SNRange)
		{



			DataSet tableInspection = null;

			try
			{
				if (SNPrefix.Trim().Length != 0)
				{

					StringBuilder strSQL = new StringBuilder();

					strSQL.Append(" SELECT COUNT(*) ");
					strSQL.Append(" FROM    MDL_PRODUCT ");
					strSQL.Append(" WHERE ");
					
					strSQL.Append(" MDL_PRODUCT.MDL_SN_PREFIX = ");
					strSQL.Append("'");
					strSQL.Append(SqlText.Escape(SNPrefix));
					strSQL.Append("'");

					strSQL.Append(" AND MDL_PRODUCT.MDL_MANUFACTURER = ");
					strSQL.Append("'");
					strSQL.Append(SqlText.Escape(manufacturer));
					strSQL.Append("'");

					strSQL.Append(" AND MDL_PRODUCT.MDL_SN_BEGIN <= ");
					strSQL.Append(SNRange);
					strSQL.Append(" AND MDL_PRODUCT.MDL_SN_END >=  ");
					strSQL.Append(SNRange);

					

					tableInspection = OleDbHelper.ExecuteNonQueryDataSet(strSQL.ToString());   				
				}

				if (tableInspection == null || tableInspection.Tables[0].Rows.Count == 0)
				{
					return 0 ;
				}
				else
				{
					return Convert.ToInt32(tableInspection.Tables[0].Rows[0][0].ToString());    
				}
			}
			catch (Exception ex)
			{			
				throw ex;
			}


		}

		
		/// <summary>
		/// Flattens the whole hierarchy into one row per inspection detail, with its product,
		/// segment and category columns, so product and segment values repeat across rows. Because
		/// the joins are inner joins, segments without categories and categories without details
		/// drop out. INSPECTIONS_ID carries the segment's display order.
		/// </summary>
		public DataSet FetchAllInspectionInfo(string manufacturer, string SNPrefix, int SNRange)
		{
			
			DataSet tableInspectionInfo = null;
			
			try 
			{

				if (SNPrefix.Trim().Length != 0 && manufacturer.Length != 0 )
				{
					

                    StringBuilder strSQL = new StringBuilder();
                    
					strSQL.Append(" SELECT ");
					strSQL.Append(" MDL_PRODUCT.MDL_PRODUCT_NO AS PRODUCT_NO, ");
					strSQL.Append(" MDL_PRODUCT.MDL_PRODUCT_DESC AS PRODUCT_DESC, ");
					strSQL.Append(" MDL_INSPECTION_SEG.MDL_SEGMENT_NO AS SEGMENT_NO, ");
					strSQL.Append(" MDL_INSPECTION_SEG.MDL_SEGMENT_NAME AS SEGMENT_NAME, ");
					strSQL.Append(" MDL_INSPECTION_SEG.MDL_DISPLAY_ORDER AS INSPECTIONS_ID, ");
					strSQL.Append(" MDL_INSPECTION_CTG.MDL_CATEGORY_NO AS CATEGORY_NO, ");
					strSQL.Append(" MDL_INSPECTION_CTG.MDL_CATEGORY_NAME AS CATEGORY_NAME, ");
					strSQL.Append(" MDL_INSPECTION_DTL.MDL_INSPECTION_DTL_NO AS DETAIL_NO, ");
					strSQL.Append(" MDL_INSPECTION_DTL.MDL_STATUS AS STATUS, ");
					strSQL.Append(" MDL_INSPECTION_DTL.MDL_INSPECTION_DESC AS DESCRIPTION, ");
					strSQL.Append(" MDL_INSPECTION_DTL.MDL_INSPECTION_CMNT AS COMMENT, ");
					strSQL.Append(" MDL_INSPECTION_DTL.MDL_REPAIR_REC AS RECOMMENDATION, ");
					strSQL.Append(" MDL_INSPECTION_DTL.MDL_TECHTIP AS TECHTIP ");
					// The joins nest in parentheses from the innermost pair outward: category to
					// detail first, then segment, then product.
					strSQL.Append(" FROM (MDL_PRODUCT INNER JOIN ");
					strSQL.Append(" (MDL_INSPECTION_SEG INNER JOIN ");
					strSQL.Append(" (MDL_INSPECTION_CTG INNER JOIN ");
					strSQL.Append(" MDL_INSPECTION_DTL ON MDL_INSPECTION_CTG.MDL_CATEGORY_NO = MDL_INSPECTION_DTL.MDL_CATEGORY_NO) ");
					strSQL.Append(" ON MDL_INSPECTION_SEG.MDL_SEGMENT_NO = MDL_INSPECTION_CTG.MDL_SEGMENT_NO) ");
					strSQL.Append(" ON MDL_PRODUCT.MDL_PRODUCT_NO = MDL_INSPECTION_SEG.MDL_PRODUCT_NO) ");
					strSQL.Append(" WHERE ");
					strSQL.Append(" MDL_PRODUCT.MDL_MANUFACTURER = ");
					strSQL.Append("'");
					strSQL.Append(SqlText.Escape(manufacturer));
					strSQL.Append("'");

                    if( SNRange != 0 && ValidateSNRangeForInspection(manufacturer,SNPrefix, SNRange) >= 1)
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
					

					tableInspectionInfo = OleDbHelper.ExecuteNonQueryDataSet(strSQL.ToString());
				}
			

				return tableInspectionInfo;
			}
			catch (Exception ex)
			{
				throw ex;
			}
		}


	}
}
