/*
 * Answers CBT lookups from the CBT database file. Each query method builds SQL text with quoted
 * values passed through EscapeSqlValue. It then gets a connection string from GetConnectionString
 * and runs the query through OleDbHelper. GetConnectionString finds the database under the SIS app
 * files path, creates it if it is absent, and throws if neither works. Serial-number inputs longer
 * than CBTConstants.SNPLength_WO_Range are split into a prefix and a numeric part, and the numeric
 * part must fall between SNLow and SNHigh. Settings come from the CBTSettings table through
 * GetCBTSetting, and each query works out its connection string again.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.IO;
using Bellatec.CBT.DataHelper;
using System.Data;
using Bellatec.CBT.ExceptionManagement;
using Bellatec.CBT.Common;

namespace Bellatec.CBT.DataLayer
{
    class DBDAO
    {
        #region Constructor

        public DBDAO()
        {

        }

        #endregion

        #region Private Members

        /// <summary>
        /// Method to generate the Connection String
        /// </summary>
        /// <returns></returns>
        private String GetConnectionString()
        {
            String strConnString;
            String strSISPath = String.Empty;
            // The database path is tied to wherever the SIS app files live, so moving that
            // location moves the database with it.
            strSISPath = CBTCommon.GetSISAppFilesUNCPath();

            // Plain concatenation: for an app files path P the result is P\cbt\cbtdata\cbt.mdb, so
            // P is expected without a trailing backslash.
            String strDBPath = strSISPath + "\\cbt\\cbtdata\\cbt.mdb";

            // cbt.mdb is an SQLite file here, created from cbt.sql when missing.
            if (File.Exists(strDBPath) || OleDbHelper.CreateDatabase(strDBPath))
            {
                // The connection string carries only the Data Source, with no other connection
                // options.
                strConnString = "Data Source=" + strDBPath;
                return strConnString;
            }

            // Reached only when the file is absent and CreateDatabase reported failure, so callers
            // get a CBTMsgException instead of an unusable connection string.
            throw new CBTMsgException(String.Format("Database file {0} not found", strDBPath));
        }

        /// <summary>
        /// Method to escape a value placed inside a quoted SQL literal
        /// </summary>
        /// <param name="strValue"></param>
        /// <returns></returns>
        private static String EscapeSqlValue(String strValue)
        {
            // Doubling single quotes keeps a value inside its literal, so ab'c becomes ab''c; a
            // null passes through, and StringBuilder appends nothing for it, which gives an empty
            // literal ''.
            return strValue == null ? null : strValue.Replace("'", "''");
        }

        #endregion

        #region Public DB Method

        /// <summary>
        /// Method to Check if SN Prefix is covered in CBT
        /// </summary>
        /// <returns></returns>
        public Boolean IsSNPrefixCoveredInCBT(String strSNPrefix)
        {
            // A full serial number is checked by its prefix (first three characters), as
            // GetDatasetIDs splits it.
            if (strSNPrefix.Length > CBTConstants.SNPLength_WO_Range)
            {
                strSNPrefix = strSNPrefix.Substring(0, CBTConstants.SNPLength_WO_Range);
            }

            StringBuilder sbSelect = new StringBuilder();

            sbSelect.Append(" SELECT Count(*) ");
            sbSelect.Append(" FROM    Datasets ");
            sbSelect.Append(" WHERE ");
            sbSelect.Append(" SNPrefix = ");
            sbSelect.Append("'");
            sbSelect.Append(EscapeSqlValue(strSNPrefix));
            sbSelect.Append("'");

            String strConnString = GetConnectionString();

            // OleDbHelper hands COUNT(*) back as Int32, so the direct cast to int works.
            int count = (int)OleDbHelper.ExecuteScaler(strConnString, sbSelect.ToString());

            // Any matching Datasets row counts as covered; duplicate rows for the prefix change
            // nothing.
            if (count > 0)
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// Method to get DatasetIDs for given SN Prefix
        /// </summary>
        /// <returns></returns>
        public List<String> GetDatasetIDs(String strSNPrefix)
        {
            List<String> listDatasetIDs;

            Boolean isSNRangePresent = false;
            String strSN = String.Empty;

            // For example, with a prefix length of 3, ABC01234 becomes the prefix ABC and the
            // serial part 01234; input of that length or shorter is used whole as the prefix, with
            // no range filter.
            if (strSNPrefix.Length > CBTConstants.SNPLength_WO_Range)
            {
                isSNRangePresent = true;
                strSN = strSNPrefix.Substring(CBTConstants.SNPLength_WO_Range);
                strSNPrefix = strSNPrefix.Substring(0, CBTConstants.SNPLength_WO_Range);
            }

            StringBuilder sbSelect = new StringBuilder();

            sbSelect.Append(" Select Distinct DatasetID ");
            sbSelect.Append(" FROM    Datasets ");
            sbSelect.Append(" WHERE ");
            sbSelect.Append(" SNPrefix = ");
            sbSelect.Append("'");
            sbSelect.Append(EscapeSqlValue(strSNPrefix));
            sbSelect.Append("'");

            if (isSNRangePresent)
            {
                sbSelect.Append(" and SNLow <= ");
                // Convert.ToInt64 turns 01234 into 1234 and throws FormatException on non-digits
                // or OverflowException on values beyond Int64; both bounds are inclusive, so a
                // serial equal to SNLow or SNHigh matches.
                sbSelect.Append(Convert.ToInt64(strSN));
                sbSelect.Append(" and SNHigh >= ");
                sbSelect.Append(Convert.ToInt64(strSN));
            }

            String strConnString = GetConnectionString();

            listDatasetIDs = new List<string>();

            // The reader is disposed once all rows have been read.
            using (IDataReader oReader = OleDbHelper.ExecuteReader(strConnString, sbSelect.ToString()))
            {
                while (oReader.Read())
                {
                    listDatasetIDs.Add(oReader["DatasetID"].ToString());
                }
            }

            // No matching rows gives null rather than an empty list, so callers must test for null
            // before using the result.
            if (listDatasetIDs.Count > 0)
            {
                return listDatasetIDs;
            }

            return null;
        }

        /// <summary>
        /// Method to get Product Family for given SN Prefix
        /// </summary>
        /// <param name="strSNPrefix"></param>
        /// <returns></returns>
        public String GetProductFamily(String strSNPrefix)
        {
            String strProductFamily;
            Boolean isSNRangePresent = false;
            String strSN = String.Empty;

            if (strSNPrefix.Length > CBTConstants.SNPLength_WO_Range)
            {
                isSNRangePresent = true;
                strSN = strSNPrefix.Substring(CBTConstants.SNPLength_WO_Range);
                strSNPrefix = strSNPrefix.Substring(0, CBTConstants.SNPLength_WO_Range);
            }

            StringBuilder sbSelect = new StringBuilder();

            sbSelect.Append(" Select DISTINCT ProdFam ");
            sbSelect.Append(" FROM    Datasets ");
            sbSelect.Append(" WHERE ");
            sbSelect.Append(" SNPrefix = ");
            sbSelect.Append("'");
            sbSelect.Append(EscapeSqlValue(strSNPrefix));
            sbSelect.Append("'");

            if (isSNRangePresent)
            {
                // Same range rule as GetDatasetIDs, so both methods agree on which Datasets rows a
                // full serial number selects.
                sbSelect.Append(" and SNLow <= ");
                sbSelect.Append(Convert.ToInt64(strSN));
                sbSelect.Append(" and SNHigh >= ");
                sbSelect.Append(Convert.ToInt64(strSN));
            }

            String strConnString = GetConnectionString();

            // Casting to String accepts a null result, but a non-string value would throw
            // InvalidCastException.
            strProductFamily = (String)OleDbHelper.ExecuteScaler(strConnString, sbSelect.ToString());


            return strProductFamily;
        }

        /// <summary>
        /// Method to get the Picklist Root
        /// </summary>
        /// <returns></returns>
        public String GetPickListRoot()
        {
            // The key is the enum member's name, so renaming a DBCBTSettings member changes which
            // CBTSettings row is read.
            return GetCBTSetting(DBCBTSettings.PicklistRoot.ToString());
        }


        /// <summary>
        /// Method to get the DVD Dataset relative root
        /// </summary>
        /// <returns></returns>
        public String GetDVDDatasetRelativeRoot()
        {
            return GetCBTSetting(DBCBTSettings.DVDDatasetRoot.ToString());
        }

        /// <summary>
        /// Method to get the Picklist Index
        /// </summary>
        /// <returns></returns>
        public String GetPickListIndex()
        {
            return GetCBTSetting(DBCBTSettings.PicklistIndex.ToString());
        }

        /// <summary>
        /// Method to get the value of a CBT setting
        /// </summary>
        /// <returns></returns>
        private String GetCBTSetting(String strDBCBTSettings)
        {
            StringBuilder sbSelect = new StringBuilder();
            sbSelect.Append(" SELECT Value ");
            sbSelect.Append(" FROM    CBTSettings ");
            sbSelect.Append(" WHERE ");
            sbSelect.Append(" Key = ");
            sbSelect.Append("'");
            sbSelect.Append(EscapeSqlValue(strDBCBTSettings));
            sbSelect.Append("'");

            String strConnString = GetConnectionString();

            object oReturn = OleDbHelper.ExecuteScaler(strConnString, sbSelect.ToString());

            // A null result means no row had this key; the caller then gets null rather than an
            // exception.
            if (oReturn != null)
            {
                return (String)oReturn;
            }

            return null;


        }

        /// <summary>
        /// Method to get the code page
        /// </summary>
        /// <param name="strDatasetID"></param>
        /// <param name="strCode"></param>
        /// <returns></returns>
        public String GetCodePage(String strDatasetID, String strCode)
        {
            String strCodePage = null;
            // The code is split on dashes so that each part can be normalised on its own.
            char[] splitSIS = "-".ToCharArray();
            String[] strCodes = strCode.Split(splitSIS);

            for (int i = 0; i < strCodes.Length; i++)
            {
                // Only one leading zero is dropped, and only from parts longer than one character:
                // 05-010-0 becomes 5-10-0, and 007 becomes 07.
                if (strCodes[i].Length > 1 && strCodes[i].Substring(0, 1) == "0")
                {
                    strCodes[i] = strCodes[i].Substring(1);
                }
            }

            String strPPFormatCode = String.Empty;
            // Rejoins the parts with dashes in their original order, giving the form the Codes
            // table is queried with.
            for (int i = 0; i < strCodes.Length; i++)
            {
                if (i != 0)
                {
                    strPPFormatCode = strPPFormatCode + "-" + strCodes[i];
                }
                else
                {
                    strPPFormatCode = strCodes[i];
                }
            }

            StringBuilder sbSelect = new StringBuilder();
            sbSelect.Append(" Select CodePage");
            sbSelect.Append(" FROM    Codes ");
            sbSelect.Append(" WHERE ");
            sbSelect.Append(" DatasetID = ");
            sbSelect.Append("'");
            sbSelect.Append(EscapeSqlValue(strDatasetID));
            sbSelect.Append("'");
            sbSelect.Append(" and Code = ");
            sbSelect.Append("'");
            sbSelect.Append(EscapeSqlValue(strPPFormatCode));
            sbSelect.Append("'");

            String strConnString = GetConnectionString();

            using (IDataReader oReader = OleDbHelper.ExecuteReader(strConnString, sbSelect.ToString()))
            {
                // If several rows match, the last one read wins; with none, null is returned.
                while (oReader.Read())
                {
                    strCodePage = oReader["CodePage"].ToString();
                }
            }

            return strCodePage;
        }

        #endregion


    }
}
