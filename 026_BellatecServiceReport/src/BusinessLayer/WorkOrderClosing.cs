/*
 * Keeps the single row of job-closing answers for one work order and moves it between the
 * WorkorderClosing table, report XML and the WorkOrder aggregate. RetrieveFromDB loads the rows
 * for the current WOID through DataAccess and adds a blank row when none exist, so SetData can
 * always write to row 0. After loading, row edits mark the object dirty. SaveToDB stamps the WOID,
 * updates and reloads. SetData, GetXML and SaveToDB log failures and report them through
 * FileOperationSucceeded instead of throwing.
 */
using System;
using System.Data;
using System.Data.OleDb;

using Bellatec.ServiceReport.Utility;
using Bellatec.ServiceReport.Data;
using System.Xml;
using System.Reflection;



namespace Bellatec.ServiceReport.BusinessLayer
{
	internal class WorkOrderClosing : BusinessBase
	{
		#region Auto Property Definitions

        /// <summary>
        /// Field initializers run before the constructor body, so the database location is ready
        /// when the constructor calls RetrieveFromDB.
        /// </summary>
        string strDBLoc = RegHelper.GetDBLocation();
		#endregion 
		#region Constants
		
		private const string QUERY_SELECT = " SELECT ID, WOID, JobCompleted, PartsRestocked, RemanReturned, WarantyPartsReturned, ToolsReturned, SIMSUpdated FROM WorkorderClosing "
											+ " WHERE WOID = ";

		

		#endregion



		#region Members

		private DataTable				mDataTable;
		private DataAccess				mDataAccess;
        private int						m_nWOID;

		#endregion
		#region Constructors

		/// <summary>
		/// Loads immediately with WOID still 0, so the table starts with whatever rows match WOID
		/// 0, or with one blank row.
		/// </summary>
		public WorkOrderClosing()
		{
			RetrieveFromDB();
		}

		#endregion

		#region Properties
        public int WOID
        {
            get { return m_nWOID; }
            set { m_nWOID = value; }
        }

        public DataTable WorkOrderClosingTable
        {
            get { return mDataTable; }
        }

        #endregion

        #region Methods

        private bool fileOperationSucceeded = false;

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

        public DataTable GetData()
        {
            return mDataTable;
        }

        /// <summary>
        /// Copies each non-deleted input row into the single business row, so with several input
        /// rows the last one wins, and "No Answer" is passed as the fallback value. XML names map
        /// to columns: PARTS to PartsRestocked, REMAN to RemanReturned, WARRANTY to
        /// WarantyPartsReturned, TOOLS to ToolsReturned and SIMS to SIMSUpdated.
        /// </summary>
        public void SetData(System.Data.DataTable dtWorkOrderClosing)
        {
            fileOperationSucceeded = false;
            try
            {
                

               

                //If a row is not deleted, then fill the only row in the businessobject table
                foreach (DataRow dr in dtWorkOrderClosing.Rows)
                {
                    if (dr.RowState != DataRowState.Deleted)
                    {
                        DataRow drWorkOrderClosing = mDataTable.Rows[0];
                        drWorkOrderClosing["JobCompleted"] = DBHelper.GetColumnValueAtRow(dr, "JOBCOMPLETED", true, "No Answer");
                        drWorkOrderClosing["PartsRestocked"] = DBHelper.GetColumnValueAtRow(dr, "PARTS", true, "No Answer");
                        drWorkOrderClosing["RemanReturned"] = DBHelper.GetColumnValueAtRow(dr, "REMAN", true, "No Answer");
                        drWorkOrderClosing["WarantyPartsReturned"] = DBHelper.GetColumnValueAtRow(dr, "WARRANTY", true, "No Answer");
                        drWorkOrderClosing["ToolsReturned"] = DBHelper.GetColumnValueAtRow(dr, "TOOLS", true, "No Answer");
                        drWorkOrderClosing["SIMSUpdated"] = DBHelper.GetColumnValueAtRow(dr, "SIMS", true, "No Answer");
                    }


                }
                fileOperationSucceeded = true;
            }
            catch (Exception exp)
            {
                ExceptionWriter.WriteToDBLog(ModuleId.WorkOrderClosingBObj, ErrorCode.DataReadError, MethodBase.GetCurrentMethod().Name, exp.Message);
            }
        }

        /// <summary>
        /// Returns only the inner elements so that WorkOrder.GetReportData can wrap them in its own
        /// WORKORDERCLOSING tag. On failure it returns an empty string and leaves the flag false.
        /// </summary>
        public string GetXML(bool forPrint)
        {
            try
            {
                fileOperationSucceeded = false;
                XmlDocument objXmlDocument = new XmlDocument();
                XMLHelper.AddDocumentElement2XmlDoc(ref objXmlDocument, "WORKORDERCLOSING");

                foreach (DataRow dr in mDataTable.Rows)
                {
                    if (dr.RowState != DataRowState.Deleted)
                    {
                        XMLHelper.AddElement2XmlDocumentElement(ref objXmlDocument, "JOBCOMPLETED", dr["JobCompleted"].ToString());
                        XMLHelper.AddElement2XmlDocumentElement(ref objXmlDocument, "PARTS", dr["PartsRestocked"].ToString());
                        XMLHelper.AddElement2XmlDocumentElement(ref objXmlDocument, "REMAN", dr["RemanReturned"].ToString());
                        XMLHelper.AddElement2XmlDocumentElement(ref objXmlDocument, "WARRANTY", dr["WarantyPartsReturned"].ToString());
                        XMLHelper.AddElement2XmlDocumentElement(ref objXmlDocument, "TOOLS", dr["ToolsReturned"].ToString());
                        XMLHelper.AddElement2XmlDocumentElement(ref objXmlDocument, "SIMS", dr["SIMSUpdated"].ToString());
                    }


                }
                fileOperationSucceeded = true;
                return objXmlDocument.DocumentElement.InnerXml;
            }
            catch (Exception exp)
            {
                ExceptionWriter.WriteToDBLog(ModuleId.WorkOrderClosingBObj, ErrorCode.DataGenError, MethodBase.GetCurrentMethod().Name, exp.Message);

            }
        
            return string.Empty;
        }



        public void RetrieveFromDB()
        {
            try
            {
                string strSelectQuery = CreateSelectQuery();
				mDataAccess = new DataAccess(strDBLoc, strSelectQuery, "ID");
                mDataTable = mDataAccess.DataTable;
                
                //To avoid the exceptions if RetrieveFromDB is called multiple times
                mDataTable.RowChanged -= new DataRowChangeEventHandler(mDataTable_RowChanged);


                mDataAccess.Retrieve();
                

                // Guarantees that row 0 exists for SetData.
                if(mDataTable.Rows.Count==0)
                {
                    mDataTable.Rows.Add(mDataTable.NewRow());
                }


                mDataTable.TableName = "WorkorderClosing";

                // Attached after the retrieve and the blank row, so loading itself doesn't mark
                // the object dirty.
                this.mDataTable.RowChanged += new DataRowChangeEventHandler(mDataTable_RowChanged);
            }
            catch (Exception exp)
            {
                ExceptionWriter.WriteToDBLog(ModuleId.WorkOrderClosingBObj, ErrorCode.DataReadError, MethodBase.GetCurrentMethod().Name, exp.Message);
            }
        }

        private string CreateSelectQuery()
        {
            // The int WOID is concatenated as text; for example, WOID 15 gives "... WHERE WOID =
            // 15".
            string strQuery = QUERY_SELECT + this.m_nWOID;
            return strQuery;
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
                        // Stamps the WOID received from the header on each non-deleted row before
                        // the update.
                        dr["WOID"] = this.m_nWOID;
                    }
                }

                // Reloading after the update gets back generated IDs; a failure is logged and
                // leaves the flag false, which WorkOrder.SaveToDB checks after the last section.
                this.mDataAccess.Update();
                // Set before the reload. RetrieveFromDB logs its own errors, so a problem during
                // the reload doesn't clear the flag.
                fileOperationSucceeded = true;
                this.RetrieveFromDB();
            }
            catch (Exception exp)
            {
                ExceptionWriter.WriteToDBLog(ModuleId.WorkOrderClosingBObj, ErrorCode.SaveErrorToDB, MethodBase.GetCurrentMethod().Name, exp.Message);
            }
        }
        /// <summary>
        /// Any row change marks the object dirty through BusinessBase's MarkDirty.
        /// </summary>
        private void mDataTable_RowChanged(object sender, DataRowChangeEventArgs e)
        {
            MarkDirty();
        }

        #endregion
	}
}
