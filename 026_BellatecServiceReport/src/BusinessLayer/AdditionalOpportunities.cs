/*
 * Loads the AdditionalOpportunities rows of one work order through DataAccess into a DataTable,
 * turns them into an XML fragment, copies edited values back in from another table, and saves
 * them. A RowChanged handler marks the object dirty through BusinessBase; it is detached while the
 * table is filled or overwritten by SetData, so those writes do not count as edits. The
 * constructor loads with WorkOrderID still 0, so loading a given work order means setting
 * WorkOrderID and calling RetrieveFromDB again.
 */
using System;
using System.Text;
using System.Data;
using System.Xml;
using Bellatec.ServiceReport.Data;
using Bellatec.ServiceReport.Utility;
using System.Reflection;

namespace Bellatec.ServiceReport.BusinessLayer
{
    class AdditionalOpportunities : BusinessBase
    {
        private DataTable mDataTable;
        private DataAccess mDataAccess;
        private int mintWorkOrderID;
        /// <summary>
        /// Database location is read once, when the instance is created.
        /// </summary>
        private string strDBLoc = RegHelper.GetDBLocation();

        /// <summary>
        /// GetXML, SetData and SaveToDB set this false first and true only if they finish without
        /// an exception. Their exceptions are logged, not thrown, so callers must check this flag.
        /// </summary>
        private bool fileOperationSucceeded;


        /// <summary>
        /// The query ends at "WOID = " so CreateSelectQuery can append the integer work order ID,
        /// e.g. 42 gives "... WHERE WOID = 42".
        /// </summary>
        public const string QUERY = " SELECT ID,WOID,AdditionalServiceReqd, CustRequestForQuote,CustRequestPSSRToContact,Comments" +
                                    " FROM  AdditionalOpportunities WHERE WOID = ";

        public AdditionalOpportunities()
        {
            RetrieveFromDB();
        }

        public int WorkOrderID
        {
            get { return mintWorkOrderID; }
            set { mintWorkOrderID = value; }
        }

        public DataTable AdditionalOpportunitiesTable
        {
            get
            {
                return mDataTable;
            }
        }
        public bool FileOperationSucceeded
        {
            get
            {
                return fileOperationSucceeded;
            }
            set 
            {
                 fileOperationSucceeded = value;
            }
        }
        /// <summary>
        /// Adds four elements per live row under a temporary WORKORDERCLOSING root and returns only
        /// the root's inner XML. On failure it logs and returns an empty string.
        /// </summary>
        public string GetXML(bool forPrint)
        {
            try
            {
                fileOperationSucceeded = false;

                XmlDocument xdReturnDoc = new XmlDocument();

                XMLHelper.AddDocumentElement2XmlDoc(ref xdReturnDoc, "WORKORDERCLOSING");

                foreach (DataRow dr in mDataTable.Rows)
                {
                    // Deleted rows are skipped because their current values cannot be read.
                    if (dr.RowState != DataRowState.Deleted)
                    {
                        XMLHelper.AddElement2XmlDocumentElement(ref xdReturnDoc, "ADDITIONALSERVICE", dr["AdditionalServiceReqd"].ToString());
                        XMLHelper.AddElement2XmlDocumentElement(ref xdReturnDoc, "QUOTEAS", dr["CustRequestForQuote"].ToString());
                        XMLHelper.AddElement2XmlDocumentElement(ref xdReturnDoc, "PSSR", dr["CustRequestPSSRToContact"].ToString());
                        XMLHelper.AddElement2XmlDocumentElement(ref xdReturnDoc, "COMMENTS", dr["Comments"].ToString());
                    }
                }
                fileOperationSucceeded = true;
                return xdReturnDoc.DocumentElement.InnerXml;

            }
            catch (Exception ex)
            {
                ExceptionWriter.WriteToDBLog(1001, 3004, MethodBase.GetCurrentMethod().Name, ex.Message);
            }
            return string.Empty;
        }

        public void SetData(DataTable dtAdditionalOpportunities)
        {
            fileOperationSucceeded = false;
            // The handler is detached so that copying values in does not mark the object dirty. It
            // is re-attached after the try/catch, so this happens even when the copy fails.
            mDataTable.RowChanged -= new DataRowChangeEventHandler(mDataTable_RowChanged);

            try
            {
                DataRow drAdditionalOpportunities;
                foreach (DataRow drAddOppor in dtAdditionalOpportunities.Rows)
                {
                    if (drAddOppor.RowState != DataRowState.Deleted)
                    {
                        // Every live source row writes into row 0, so with several source rows the
                        // last one wins. Row 0 exists because RetrieveFromDB adds a blank row when
                        // the query returns nothing.
                        drAdditionalOpportunities = mDataTable.Rows[0];
                        drAdditionalOpportunities["AdditionalServiceReqd"] = DBHelper.GetColumnValueAtRow(drAddOppor, "ADDITIONALSERVICE", true, "No Answer");
                        drAdditionalOpportunities["CustRequestForQuote"]= DBHelper.GetColumnValueAtRow(drAddOppor, "QUOTEAS", true, "No Answer");
                        drAdditionalOpportunities["CustRequestPSSRToContact"]= DBHelper.GetColumnValueAtRow(drAddOppor, "PSSR", true, "No Answer");
                        drAdditionalOpportunities["Comments"] = DBHelper.GetColumnValueAtRow(drAddOppor, "COMMENTS", true, "");
                      }
                }
                fileOperationSucceeded = true;
            }
            catch (Exception ex)
            {
                ExceptionWriter.WriteToDBLog(1001, 3009, MethodBase.GetCurrentMethod().Name, ex.Message);
            }
            mDataTable.RowChanged += new DataRowChangeEventHandler(mDataTable_RowChanged);
        }
        public void RetrieveFromDB()
        {
            try
            {
                string strQuery = CreateSelectQuery();
                // Each call builds a new DataAccess and table, replacing the previous ones.
                mDataAccess = new DataAccess(strDBLoc, strQuery, "");
                mDataTable = mDataAccess.DataTable;
                mDataTable.TableName = "AdditionalOpportunities";
                // The handler is detached before Retrieve so that filling the table does not mark
                // the object dirty.
                mDataTable.RowChanged -= new DataRowChangeEventHandler(mDataTable_RowChanged);
                mDataAccess.Retrieve();
                if (mDataTable.Rows.Count == 0)
                {
                    // A blank row is added when none is stored, so SetData always has a row 0 and
                    // a later save has a row to write.
                    DataRow row = mDataTable.NewRow();
                    mDataTable.Rows.Add(row);
                    row.EndEdit();
                }
                mDataTable.RowChanged += new DataRowChangeEventHandler(mDataTable_RowChanged);
            }
            catch (Exception ex)
            {
                ExceptionWriter.WriteToDBLog(1001, 3009, MethodBase.GetCurrentMethod().Name, ex.Message);
            }
        }

        private string CreateSelectQuery()
        {
            StringBuilder sbQuery = new StringBuilder();
            sbQuery.Append(QUERY + mintWorkOrderID);
            return sbQuery.ToString();
        }

        public void SaveToDB()
        {
            fileOperationSucceeded = false;
            try
            {
                foreach (DataRow dr in mDataTable.Rows)
                {
                    if (dr.RowState != DataRowState.Deleted)
                    {
                        // WOID is stamped on every live row before Update, including a blank row
                        // added by RetrieveFromDB.
                        dr["WOID"] = mintWorkOrderID;
                    }
                }
                mDataAccess.Update();
                // Reloads after the update so the table matches what is now stored.
                RetrieveFromDB();
                fileOperationSucceeded = true;
            }
            catch (Exception ex)
            {
                ExceptionWriter.WriteToDBLog(1001, 3002, MethodBase.GetCurrentMethod().Name, ex.Message);
            }
        }
        /// <summary>
        /// Any row change, including a new WOID set by SaveToDB, raises MarkDirty.
        /// </summary>
        private void mDataTable_RowChanged(object sender, DataRowChangeEventArgs e)
        {
            MarkDirty();
        }

    }
}
