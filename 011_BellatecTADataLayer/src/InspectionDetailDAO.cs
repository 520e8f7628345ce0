/*
 * Fetches inspection detail rows and their parts for a product chosen by manufacturer, serial
 * prefix and serial number. Each fetch that filters by product first asks
 * InspectionDAO.ValidateSNRangeForInspection whether a range-specific product row covers SNRange.
 * It then builds one joined query with either a range filter or the prefix's generic rows whose
 * bounds are NULL. FetchPartDetails instead looks up parts by a single detail number, the value
 * the other queries return as DETAIL_NO or MDL_INSPECTION_DTL_NO.
 */
using System;
using System.Data;
using System.Data.OleDb;
using Bellatec.TA.DataHelper;
using System.Text;

namespace Bellatec.TA.DataLayer
{
	public class InspectionDetailDAO
	{
		public InspectionDetailDAO()
		{
		

		}



		/// <summary>
		/// Narrows to one segment and one category, both matched by name. Returns null when the
		/// prefix, manufacturer, segment name or category name is blank; only the manufacturer is
		/// checked without trimming.
		/// </summary>
		public DataSet FetchInspectionDetails(string manufacturer, string SNPrefix, int SNRange, string segmentName, string categoryName)
		{
			
            // The instance is created even when the guard below fails; it serves only for the
            // range count.
            InspectionDAO inspectionDAO  = new InspectionDAO();
			DataSet tableInspectionDetail = null;
			
			try 
			{

                if (SNPrefix.Trim().Length != 0 && manufacturer.Length != 0 && segmentName.Trim().Length != 0 && categoryName.Trim().Length != 0 )
				{
                    

                    StringBuilder strSQL = new StringBuilder();
                    
					strSQL.Append(" SELECT ");
					// These aliases, COMMENTS and REPAIRRECOMMENDATION, differ from the COMMENT
					// and RECOMMENDATION aliases in InspectionDAO.FetchAllInspectionInfo. Code
					// that reads columns by name must match the method it called.
					strSQL.Append(" MDL_INSPECTION_DTL.MDL_INSPECTION_DTL_NO AS DETAIL_NO, ");
					strSQL.Append(" MDL_INSPECTION_DTL.MDL_STATUS AS STATUS, ");
					strSQL.Append(" MDL_INSPECTION_DTL.MDL_INSPECTION_DESC AS DESCRIPTION, ");
					strSQL.Append(" MDL_INSPECTION_DTL.MDL_INSPECTION_CMNT AS COMMENTS, ");
					strSQL.Append(" MDL_INSPECTION_DTL.MDL_REPAIR_REC AS REPAIRRECOMMENDATION, ");
					strSQL.Append(" MDL_INSPECTION_DTL.MDL_TECHTIP AS TECHTIP ");
					strSQL.Append(" FROM (MDL_PRODUCT INNER JOIN ");
					strSQL.Append(" (MDL_INSPECTION_SEG INNER JOIN ");
					strSQL.Append(" (MDL_INSPECTION_CTG INNER JOIN ");
					strSQL.Append(" MDL_INSPECTION_DTL ON MDL_INSPECTION_CTG.MDL_CATEGORY_NO = MDL_INSPECTION_DTL.MDL_CATEGORY_NO) ");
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

					strSQL.Append(" AND MDL_INSPECTION_CTG.MDL_CATEGORY_NAME = ");
					strSQL.Append("'");
					strSQL.Append(SqlText.Escape(categoryName));
					strSQL.Append("'");

                    // With SNRange 1500 and a row bounded 1000 to 1999, the range branch is taken.
                    // With SNRange 0, or with no covering row, the NULL-bounded rows are used.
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

					// Only the "PM" segment gets an ordering; for other segments, rows come back
					// in whatever order the database returns.
					if (segmentName == "PM")
					{
						// Sorts on the text after the first '|' in MDL_TECHTIP. For "A|B2", Len is
						// 4 and Instr is 2, so Right keeps the last 2 characters, "B2". With no
						// '|', Instr gives 0 and the whole value is used.
						strSQL.Append(" ORDER BY Right([MDL_TECHTIP],Len([MDL_TECHTIP])-Instr([MDL_TECHTIP],'|')) ");
					}
					

					tableInspectionDetail = OleDbHelper.ExecuteNonQueryDataSet(strSQL.ToString());   				
				}
				
				
				// The result stays null when the guard fails, so callers must check it before
				// reading Tables.
				return tableInspectionDetail;
			}
			catch (Exception ex)
			{
				throw ex;
			}
		}
		
		/// <summary>
		/// Works like FetchInspectionDetails, but across every category of the segment. It adds the
		/// category name as an unaliased MDL_CATEGORY_NAME column, so each row carries its
		/// category's name.
		/// </summary>
		public DataSet FetchInspections(string manufacturer, string SNPrefix, int SNRange, string segmentName)
		{
			
            InspectionDAO  inspectionDAO  = new InspectionDAO();
			DataSet tableInspectionDetail = null;
			
			try 
			{

				if (SNPrefix.Trim().Length != 0 && manufacturer.Length != 0 && segmentName.Trim().Length != 0 )
				{
					

                    StringBuilder strSQL = new StringBuilder();
                    
					strSQL.Append(" SELECT ");
					strSQL.Append(" MDL_INSPECTION_DTL.MDL_INSPECTION_DTL_NO AS DETAIL_NO, ");
					strSQL.Append(" MDL_INSPECTION_DTL.MDL_STATUS AS STATUS, ");
					strSQL.Append(" MDL_INSPECTION_DTL.MDL_INSPECTION_DESC AS DESCRIPTION, ");
					strSQL.Append(" MDL_INSPECTION_DTL.MDL_INSPECTION_CMNT AS COMMENTS, ");
					strSQL.Append(" MDL_INSPECTION_DTL.MDL_REPAIR_REC AS REPAIRRECOMMENDATION, ");
					strSQL.Append(" MDL_INSPECTION_DTL.MDL_TECHTIP AS TECHTIP, ");
					strSQL.Append("[MDL_INSPECTION_CTG].[MDL_CATEGORY_NAME]");

					strSQL.Append(" FROM (MDL_PRODUCT INNER JOIN ");
					strSQL.Append(" (MDL_INSPECTION_SEG INNER JOIN ");
					strSQL.Append(" (MDL_INSPECTION_CTG INNER JOIN ");
					strSQL.Append(" MDL_INSPECTION_DTL ON MDL_INSPECTION_CTG.MDL_CATEGORY_NO = MDL_INSPECTION_DTL.MDL_CATEGORY_NO) ");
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
					
					// Uses the same tech-tip ordering as FetchInspectionDetails. Without it, rows
					// from different categories arrive in no set order.
					if (segmentName == "PM")
					{
						strSQL.Append(" ORDER BY Right([MDL_TECHTIP],Len([MDL_TECHTIP])-Instr([MDL_TECHTIP],'|')) ");
					
					}
					

					tableInspectionDetail = OleDbHelper.ExecuteNonQueryDataSet(strSQL.ToString());   				
				}
				
				
				  
				return tableInspectionDetail;
			}
			catch (Exception ex)
			{
				throw ex;
			}
		}

		/// <summary>
		/// Returns the parts recorded against one inspection detail number. The string is parsed
		/// with long.Parse before any query runs, so non-numeric text throws FormatException, null
		/// throws ArgumentNullException and an out-of-range value throws OverflowException. The
		/// parsed number goes into the SQL unquoted, so "42" gives MDL_INSPECTION_DTL_NO=42.
		/// </summary>
		public DataSet FetchPartDetails(string strDtlNo)
		{
			DataSet dsPartDetails = null;

			StringBuilder strSQL = new StringBuilder();

			try
			{
				strSQL.Append("SELECT ");
				strSQL.Append(" MDL_PART_DTL.MDL_INSPECTION_PRT_NO, MDL_PART_DTL.MDL_PART_NO, ");
				strSQL.Append(" MDL_PART_DTL.MDL_PART_DESC, MDL_PART_DTL.MDL_PART_QTY, MDL_PART_DTL.MDL_PART_NOTES ");
				strSQL.Append(" FROM MDL_PART_DTL ");
				strSQL.Append(" WHERE MDL_PART_DTL.MDL_INSPECTION_DTL_NO=");
				strSQL.Append(long.Parse(strDtlNo));

				dsPartDetails = OleDbHelper.ExecuteNonQueryDataSet(strSQL.ToString());  
			}
			catch(Exception ex)
			{
				throw ex;
			}

			return dsPartDetails;
		}

		/// <summary>
		/// Lists every part under every detail of one segment for the chosen product, optionally
		/// limited to one unit and ordered by the detail's description. Each row carries
		/// MDL_INSPECTION_DTL_NO, the key FetchPartDetails filters on. Unlike
		/// InspectionCategoryDAO, a "PM" segment gets no extra unit condition here.
		/// </summary>
		public DataSet FetchParts(string manufacturer, string SNPrefix, int SNRange, string segmentName, string unit)
		{
			
			InspectionDAO  inspectionDAO  = new InspectionDAO();
			DataSet tablePartDetail = null;
			
			try 
			{

				if (SNPrefix.Trim().Length != 0 && manufacturer.Length != 0 && segmentName.Trim().Length != 0 )
				{
					

					StringBuilder strSQL = new StringBuilder();
                    
					strSQL.Append(" SELECT ");
					strSQL.Append(" MDL_PART_DTL.MDL_INSPECTION_PRT_NO, MDL_PART_DTL.MDL_PART_NO, ");
					strSQL.Append(" MDL_PART_DTL.MDL_PART_DESC, MDL_PART_DTL.MDL_PART_QTY, MDL_PART_DTL.MDL_PART_NOTES ");
					strSQL.Append(", [MDL_PART_DTL].[MDL_INSPECTION_DTL_NO]");
					strSQL.Append(" FROM (MDL_PRODUCT INNER JOIN ");
					strSQL.Append(" (MDL_INSPECTION_SEG INNER JOIN ");
					strSQL.Append(" (MDL_INSPECTION_CTG INNER JOIN ");
					// The innermost join adds MDL_PART_DTL to the detail rows. Details without
					// parts drop out, and a detail with several parts yields several rows.
					strSQL.Append(" (MDL_INSPECTION_DTL INNER JOIN MDL_PART_DTL ON [MDL_INSPECTION_DTL].[MDL_INSPECTION_DTL_NO]=[MDL_PART_DTL].[MDL_INSPECTION_DTL_NO]) ON [MDL_INSPECTION_CTG].[MDL_CATEGORY_NO]=[MDL_INSPECTION_DTL].[MDL_CATEGORY_NO])");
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

					// An empty unit skips the unit filter; a null unit throws
					// NullReferenceException at Equals.
					if (!unit.Equals(string.Empty))
					{
						strSQL.Append(" AND MDL_INSPECTION_CTG.MDL_UNIT = ");
						strSQL.Append("'");
						strSQL.Append(SqlText.Escape(unit));
						strSQL.Append("'");
					}
					  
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

					// The ORDER BY has to stay last, after every WHERE condition has been
					// appended.
					strSQL.Append(" ORDER BY MDL_INSPECTION_DTL.MDL_INSPECTION_DESC ");

					tablePartDetail = OleDbHelper.ExecuteNonQueryDataSet(strSQL.ToString());   				
				}
				

				return tablePartDetail;
			}
			catch (Exception ex)
			{
				throw ex;
			}
		}
	}
}
