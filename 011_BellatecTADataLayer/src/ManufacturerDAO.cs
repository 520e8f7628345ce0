/*
 * Finds the manufacturers whose product rows carry a given serial prefix, optionally narrowed to
 * rows whose serial range covers SNRange.
 */
using System;
using System.Data;
using System.Text;
using Bellatec.TA.DataHelper;


namespace Bellatec.TA.DataLayer
{
	/// <summary>
	/// Summary description for ManufacturerDAO.
	/// </summary>
	public class ManufacturerDAO
	{
		public ManufacturerDAO()
		{
		}

		public DataSet FetchManufacturer(string SNPrefix, int SNRange)
		{
			InspectionDAO inspectionDAO = new InspectionDAO();
			DataSet tableManufacturer = null;

			try
			{
				if (SNPrefix.Trim().Length != 0)
				{
					StringBuilder strSQL = new StringBuilder();
					
					strSQL.Append(" SELECT  MDL_PRODUCT.MDL_MANUFACTURER AS MANUFACTURER");
					strSQL.Append(" FROM    MDL_PRODUCT ");
					strSQL.Append(" WHERE ");

					strSQL.Append(" MDL_PRODUCT.MDL_SN_PREFIX = ");
					strSQL.Append("'");
					strSQL.Append(SqlText.Escape(SNPrefix));
					strSQL.Append("'");

					// There is no fallback here: with a nonzero SNRange, rows with NULL bounds
					// fail the comparisons and drop out. The query has no DISTINCT, so a
					// manufacturer repeats once for each matching row.
					if (SNRange != 0)
					{
						strSQL.Append(" AND MDL_PRODUCT.MDL_SN_BEGIN <= ");
						strSQL.Append(SNRange);
						strSQL.Append(" AND MDL_PRODUCT.MDL_SN_END >=  ");
						strSQL.Append(SNRange);
					}

					tableManufacturer = OleDbHelper.ExecuteNonQueryDataSet(strSQL.ToString());   				
				}
		


				return tableManufacturer;
			}
			catch (Exception ex)
			{			
				throw ex;
			}

		}
	}
}
