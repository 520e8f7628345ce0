/*
 * Reads product descriptions from PROD_INFO_MST and PROD_MODEL_PRODUCT_MST, which are separate
 * from the MDL_ tables the inspection DAOs query. FetchProductList calls ValidateSNRangeForProduct
 * first; when the count is below 1, it returns every description instead of a filtered list.
 * FetchProductFamilyForSerialNo returns a single PROD_ABBR value.
 */
using System;
using System.Data;
using System.Data.OleDb;
using Bellatec.TA.DataHelper;
using System.Text;


namespace Bellatec.TA.DataLayer
{
	public class ProductDAO
	{
		public ProductDAO()
		{
		

		}



		public DataSet FetchProductList(string  manufacturer, string  SNPrefix, int SNRange)
		{
			

			try
			{
				DataSet tableProduct;
				StringBuilder strSQL;
 
					// The count depends only on the prefix. A blank or unknown prefix therefore
					// gives 0, and this branch returns every distinct description, the same result
					// as FetchAllProductList.
					if (ValidateSNRangeForProduct(manufacturer, SNPrefix, SNRange) < 1)
					{
						tableProduct = null;

					strSQL = new StringBuilder();
					
					strSQL.Append(" SELECT DISTINCT");
					strSQL.Append(" PROD_INFO_MST.PROD_DESC AS PRODUCT_DESC ");
					strSQL.Append(" FROM PROD_INFO_MST");	

					tableProduct = OleDbHelper.ExecuteNonQueryDataSet(strSQL.ToString());   	
					return tableProduct;

					}

				tableProduct = null;

				// Reached when the prefix has at least one joined row. The range filter then
				// applies with no NULL-bound fallback, so an SNRange outside every stored range
				// yields an empty table rather than the full list.
				strSQL = new StringBuilder();
					
					strSQL.Append(" SELECT DISTINCT");
					strSQL.Append(" PROD_INFO_MST.PROD_DESC AS PRODUCT_DESC ");
					strSQL.Append(" FROM (PROD_INFO_MST INNER JOIN PROD_MODEL_PRODUCT_MST ");
					strSQL.Append(" ON  PROD_INFO_MST.PROD_ABBR = PROD_MODEL_PRODUCT_MST.PROD_ABBR ) ");
					strSQL.Append(" WHERE ");

					
					strSQL.Append(" PROD_MODEL_PRODUCT_MST.PROD_SN_PREFIX = ");
					strSQL.Append("'");
					strSQL.Append(SqlText.Escape(SNPrefix));
					strSQL.Append("'");

					strSQL.Append(" AND PROD_MODEL_PRODUCT_MST.PROD_SN_BEGIN <= ");
					strSQL.Append(SNRange);
					strSQL.Append(" AND PROD_MODEL_PRODUCT_MST.PROD_SN_END >=  ");
					strSQL.Append(SNRange);


					tableProduct = OleDbHelper.ExecuteNonQueryDataSet(strSQL.ToString());          

				return tableProduct;
			}
			catch (Exception ex)
			{			
				throw ex;
			}



		}

		/// <summary>
		/// Despite its name, this counts only the joined rows for the prefix; manufacturer and
		/// SNRange don't enter the query. A blank prefix leaves the DataSet null and gives 0.
		/// </summary>
		public int ValidateSNRangeForProduct(string manufacturer, string  SNPrefix, int SNRange)
		{

				int recCount = 0;



			try
			{
				DataSet tableProduct = null;

				if (SNPrefix.Trim().Length != 0)
				{

                    StringBuilder strSQL = new StringBuilder();

					strSQL.Append(" SELECT ");
					strSQL.Append(" DISTINCT COUNT(PROD_INFO_MST.PROD_DESC) ");
					strSQL.Append(" FROM (PROD_INFO_MST INNER JOIN PROD_MODEL_PRODUCT_MST ");
					strSQL.Append(" ON  PROD_INFO_MST.PROD_ABBR = PROD_MODEL_PRODUCT_MST.PROD_ABBR ) ");
					strSQL.Append(" WHERE ");

					
					strSQL.Append(" PROD_MODEL_PRODUCT_MST.PROD_SN_PREFIX = ");
					strSQL.Append("'");
					strSQL.Append(SqlText.Escape(SNPrefix));
					strSQL.Append("'");

					tableProduct = OleDbHelper.ExecuteNonQueryDataSet(strSQL.ToString());   				
				}
			if (tableProduct == null)
				{
					return 0 ;
				}

				else
				{
				
				// The loop keeps the last row's value. An aggregate query without GROUP BY returns
				// a single row, so that value is the count.
				foreach (DataRow rdrPrd in tableProduct.Tables[0].Rows) {

					
					 recCount = Convert.ToInt32(rdrPrd[0].ToString());
					
				}
				 return recCount;   
				}
			}
			catch (Exception ex)
			{			
				throw ex;
			}


		}

		public DataSet FetchAllProductList()
		{
			

			try
			{
				DataSet tableProduct = null;

				 
					StringBuilder strSQL = new StringBuilder();
					
					strSQL.Append(" SELECT DISTINCT ");
					strSQL.Append(" PROD_INFO_MST.PROD_DESC AS PRODUCT_DESC ");
					strSQL.Append(" FROM PROD_INFO_MST ");

					tableProduct = OleDbHelper.ExecuteNonQueryDataSet(strSQL.ToString());          

					return tableProduct;

			}
			catch (Exception ex)
			{			
				throw ex;
			}

		}

		/// <summary>
		/// Looks up the family abbreviation by exact equality with PROD_SN_PREFIX, so the argument
		/// must equal a stored prefix. A longer serial number containing the prefix won't match.
		/// </summary>
		public string FetchProductFamilyForSerialNo(string strSerialNo)
		{
			string fetchProdAbbr = "";
			try
			{
				StringBuilder sbQuery = new StringBuilder();
				sbQuery.Append(" SELECT PROD_MODEL_PRODUCT_MST.PROD_ABBR ");
				sbQuery.Append(" FROM PROD_MODEL_PRODUCT_MST ");
				sbQuery.Append(" WHERE PROD_MODEL_PRODUCT_MST.PROD_SN_PREFIX = '");
				sbQuery.Append(SqlText.Escape(strSerialNo));
				sbQuery.Append("'");
				
				fetchProdAbbr = (string)OleDbHelper.ExecuteScaler(sbQuery.ToString());
				
				return fetchProdAbbr;
				
			}
			catch(Exception ex)
			{
				throw ex;
			}
		}
	}
}
