using System;
using System.Data;
using System.Xml;
using System.Globalization;
using System.Reflection;
using Bellatec.ServiceReport.Utility;
using Bellatec.ServiceReport.Data;

namespace Bellatec.ServiceReport.BusinessLayer
{
    /// <summary>
    /// This class encapsulates all the behavior regarding the Report Header.
    /// </summary>
    class ReportHeader : BusinessBase
    {

        #region Constants

        /// <summary>
        /// SQL statement for Selecting Report Header Data.
        /// </summary>
        private const string QUERY_SELECT =
        @"SELECT ID, SessionID, DealerCode, WorkOrder, ServiceDate, EmployeeId, Customer, EquipmentNo, Model, SerialNumber, SMU, SMUUnit, Manufacturer, EquipmentLocation, Instructions, InDate, OutDate, PromiseDate, InDateIsSet, OutDateIsSet, PromiseDateIsSet FROM WorkOrder ";

        /// <summary>
        /// First WHERE CLAUSE of SQL statement for Selecting Report Header Data.
        /// </summary>
        private const string QUERY_SELECT_WHERE_CLAUSE_01 =
                    @" WHERE SessionID = ";

        /// <summary>
        /// Second WHERE CLAUSE of SQL statement for Selecting Report Header Data.
        /// </summary>
        private const string QUERY_SELECT_WHERE_CLAUSE_02 =
                    @" WHERE ID = ";

        /// <summary>
        /// Fixed error string, when the STW Information XML does not contain Session Data.
        /// </summary>
        private const string ERR_SESSION_ID = "STW Session Information XML does not contain session data";

        #endregion Constants

        #region private vars

        /// <summary>
        /// Data Object for Report Header Information.
        /// </summary>
        private DataTable mDataTable;

        /// <summary>
        /// Object of Data Access Layer.
        /// </summary>
        private DataAccess mDataAccess;

        /// <summary>
        /// Session ID.
        /// </summary>
        private int mintSessionID;

        /// <summary>
        /// Work Order ID.
        /// </summary>
        private int mintWOID;

        /// <summary>
        /// Location of the DB.
        /// </summary>
        private string strDBLoc = Bellatec.ServiceReport.Utility.RegHelper.GetDBLocation();

        private Preferences preferences;

        private bool fileOperationSucceeded=false;

        #endregion private vars

        #region Constructor

        /// <summary>
        /// Initializes a new instance of the <see cref="ReportHeader"/> class.
        /// </summary>
        public ReportHeader()
        {
            // The preferences must be set before RetrieveFromDB runs, because a new blank row
            // takes its default employee ID and dealer code from them.
            preferences = Preferences.Instance;
            // Both IDs are still 0 here, so the first load asks for WHERE ID = 0 and normally ends
            // up with the blank default row.
            RetrieveFromDB();
        }

        #endregion Constructor

        #region Getters

        /// <summary>
        /// Gets the report header table.
        /// This will be also named as WorkOrder.
        /// </summary>
        /// <value>The report header table.</value>
        public DataTable ReportHeaderTable
        {
            get
            {
                return mDataTable;
            }
        }

        /// <summary>
        /// Gets or sets the WOID.
        /// </summary>
        /// <value>The WOID.</value>
        public int WOID
        {
            get
            {
                return mintWOID;
            }
            set
            {
                mintWOID = value;
            }
        }

        /// <summary>
        /// Gets or sets the session ID.
        /// </summary>
        /// <value>The session ID.</value>
        public int SessionID
        {
            get
            {
                return mintSessionID;
            }
            set
            {
                mintSessionID = value;
           }
        }
        /// <summary>
        /// Gets or sets a value indicating whether [file operation succeeded].
        /// </summary>
        /// <value>
        /// 	<c>true</c> if [file operation succeeded]; otherwise, <c>false</c>.
        /// </value>
        public bool FileOperationSucceeded
        {
            get { return fileOperationSucceeded; }
            set { fileOperationSucceeded = value; }
        }

        #endregion Getters

        #region Public

        /// <summary>
        /// Returns DataTable that contains Report Header Data in Tabular Form.
        /// </summary>
        /// <returns></returns>
        public System.Data.DataTable GetData()
        {
            return mDataTable;
        }

        /// <summary>
        /// Get Report Header Information Store In Report Header Datatable.
        /// </summary> 
        /// <param name="dtReportHeader"></param>
        public void SetData(DataTable dtReportHeader)
        {
            // This stays false unless the whole row below is built and added. Callers can read it
            // to tell a failed import from a good one.
            fileOperationSucceeded = false;
            //Un-register DataTable Events First
            mDataTable.RowChanged -= new DataRowChangeEventHandler(mDataTable_RowChanged);
            mDataTable.ColumnChanged -= new DataColumnChangeEventHandler(mDataTable_ColumnChanged);
            try
            {
                DataRow newRow = mDataTable.NewRow();
                // Only the first row of the input table is used. Any further rows are ignored.
                DataRow drConvert = dtReportHeader.Rows[0];

                newRow.BeginEdit();
                newRow["DealerCode"] = DBHelper.GetColumnValueAtRow(drConvert, "DEALERCODE", true, DBNull.Value);
                newRow["WorkOrder"] = DBHelper.GetColumnValueAtRow(drConvert, "WORKORDER", true, DBNull.Value);
                newRow["Manufacturer"] = DBHelper.GetColumnValueAtRow(drConvert, "MANUFACTURER", true, DBNull.Value);
                // Every date starts as today with its IsSet flag false. The flag, not the date
                // value, records whether the input really supplied that date.
                newRow["ServiceDate"] = DateTime.Today;
                newRow["InDate"] = DateTime.Today;
                newRow["OutDate"] = DateTime.Today;
                newRow["PromiseDate"] = DateTime.Today;
                newRow["InDateIsSet"] = false;
                newRow["OutDateIsSet"] = false;
                newRow["PromiseDateIsSet"] = false;

                String strDate;
                // A date that is missing or cannot be parsed is logged and left at today. It does
                // not abort the rest of the import.
                try         //This is to sanitize bad input data and arrange the DataTable accordingly
                {
                    // A DBNull value turns into an empty string here, so an empty column counts
                    // the same as a missing one.
                    strDate = DBHelper.GetColumnValueAtRow(drConvert, "SERVICEDATE", true, DBNull.Value).ToString();
                    if (strDate.Length > 0)
                        newRow["ServiceDate"] = DateTime.Parse(strDate);
                }
                catch (Exception ex)
                {
                    ExceptionWriter.WriteToDBLog(1012, 3009, MethodBase.GetCurrentMethod().Name, ex.Message);
                }
                try         //This is to sanitize bad input data and arrange the DataTable accordingly
                {
                    strDate = DBHelper.GetColumnValueAtRow(drConvert, "INDATE", true, DBNull.Value).ToString();
                    if (strDate.Length > 0)
                    {
                        newRow["InDate"] = DateTime.Parse(strDate);
                        // The flag is set only after Parse succeeds. A bad date therefore keeps
                        // both today's value and a false flag.
                        newRow["InDateIsSet"] = true;
                    }
                }
                catch (Exception ex)
                {
                    ExceptionWriter.WriteToDBLog(1012, 3009, MethodBase.GetCurrentMethod().Name, ex.Message);
                }
                try         //This is to sanitize bad input data and arrange the DataTable accordingly
                {
                    strDate = DBHelper.GetColumnValueAtRow(drConvert, "OUTDATE", true, DBNull.Value).ToString();
                    if (strDate.Length > 0)
                    {
                        newRow["OutDate"] = DateTime.Parse(strDate);
                        newRow["OutDateIsSet"] = true;
                    }
                }
                catch (Exception ex)
                {
                    ExceptionWriter.WriteToDBLog(1012, 3009, MethodBase.GetCurrentMethod().Name, ex.Message);
                }
                try         //This is to sanitize bad input data and arrange the DataTable accordingly
                {
                    strDate = DBHelper.GetColumnValueAtRow(drConvert, "PROMISEDATE", true, DBNull.Value).ToString();
                    if (strDate.Length > 0)
                    {
                        newRow["PromiseDate"] = DateTime.Parse(strDate);
                        newRow["PromiseDateIsSet"] = true;
                    }
                }
                catch (Exception ex)
                {
                    ExceptionWriter.WriteToDBLog(1012, 3009, MethodBase.GetCurrentMethod().Name, ex.Message);
                }
                //ensure that promise date and out date are not more than in date
                if ((DateTime)newRow["OutDate"] < (DateTime)newRow["InDate"])
                    newRow["OutDate"] = newRow["InDate"];
                if ((DateTime)newRow["PromiseDate"] < (DateTime)newRow["InDate"])
                    newRow["PromiseDate"] = newRow["InDate"];
                newRow["EmployeeID"] = DBHelper.GetColumnValueAtRow(drConvert, "EMPLOYEEID", true, DBNull.Value);
                newRow["Model"] = DBHelper.GetColumnValueAtRow(drConvert, "MODEL", true, DBNull.Value);
                newRow["EquipmentNo"] = DBHelper.GetColumnValueAtRow(drConvert, "CUSTEQUIPNUM", true, DBNull.Value);
                newRow["Customer"] = DBHelper.GetColumnValueAtRow(drConvert, "CUSTOMER", true, DBNull.Value);
                newRow["SerialNumber"] = DBHelper.GetColumnValueAtRow(drConvert, "SERIALNUMBER", true, DBNull.Value);
                // SMU is parsed with the invariant culture, so "1234.5" reads as 1234.5 whatever
                // the machine's locale. A non-numeric value throws, and that fails the whole
                // import.
                object smu1 = DBHelper.GetColumnValueAtRow(drConvert, "SMU", true, DBNull.Value);
                if (smu1 != DBNull.Value)
                {
                    Double smu2 = Convert.ToDouble(smu1, CultureInfo.InvariantCulture);
                    newRow["SMU"] = smu2;
                }
                else
                {
                    newRow["SMU"] = DBNull.Value;
                }
                // ToString on DBNull gives an empty string, so the unit is never null. It is
                // trimmed of padding.
                newRow["SMUUnit"] = DBHelper.GetColumnValueAtRow(drConvert, "SMUUNIT", true, DBNull.Value).ToString().Trim();
                newRow["EquipmentLocation"] = DBHelper.GetColumnValueAtRow(drConvert, "EQUIPMENTLOCATION", true, DBNull.Value);
                newRow["Instructions"] = DBHelper.GetColumnValueAtRow(drConvert, "INSTRUCTIONS", true, DBNull.Value);
                // The row belongs to whatever session is current on this object. The input table
                // does not supply it.
                newRow["SessionID"] = mintSessionID;
                newRow.EndEdit();
                // The old row is marked Deleted only once the new one is built, so an input with
                // no rows or a bad SMU is logged and leaves the old row in place.
                for (int i = mDataTable.Rows.Count - 1; i >= 0; i--)
                {
                    if (mDataTable.Rows[i].RowState != DataRowState.Deleted)
                        mDataTable.Rows[i].Delete();
                }
                // The row is added only after EndEdit, so a failure partway through leaves no
                // half-filled row in the table. It goes first, ahead of the deleted old row.
                mDataTable.Rows.InsertAt(newRow, 0);
                fileOperationSucceeded = true;
            }
            catch (Exception ex)
            {
                ExceptionWriter.WriteToDBLog(1012, 3009, MethodBase.GetCurrentMethod().Name, ex.Message);
            }
            //Re register DataTable Events
            mDataTable.RowChanged += new DataRowChangeEventHandler(mDataTable_RowChanged);
            mDataTable.ColumnChanged += new DataColumnChangeEventHandler(mDataTable_ColumnChanged);
        }

        /// <summary>
        /// Sets the STW information.
        /// </summary>
        /// <param name="dsSTWInformation">Dataset holding the imported STW Information. This dataset has multiple tables defining details of the import.</param>
        /// <exception cref="Exception"></exception>
        public void SetSTWInformation(DataSet dsSTWInformation)
        {
            try
            {
                #region variables and check validity of call
                // Only SESSION is required. USER and PRODUCT are optional, and the fields they
                // supply keep their current values when they are missing.
                DataRow drSession = null;
                DataRow drUser = null;
                DataRow drProduct = null;
                if (dsSTWInformation.Tables.Contains("SESSION"))
                    if (dsSTWInformation.Tables["SESSION"].Rows.Count > 0)
                        drSession = dsSTWInformation.Tables["SESSION"].Rows[0];
                    else
                    {
                        // An empty or missing SESSION table is logged and the method returns
                        // without changing anything. Only errors after this point are rethrown.
                        ExceptionWriter.WriteToDBLog(1012, 3008, MethodBase.GetCurrentMethod().Name, ERR_SESSION_ID);
                        return;
                    }
                else
                {
                    ExceptionWriter.WriteToDBLog(1012, 3008, MethodBase.GetCurrentMethod().Name, ERR_SESSION_ID);
                    return;
                }
                if (dsSTWInformation.Tables.Contains("USER"))
                    if (dsSTWInformation.Tables["USER"].Rows.Count > 0)
                        drUser = dsSTWInformation.Tables["USER"].Rows[0];

                if (dsSTWInformation.Tables.Contains("PRODUCT"))
                    if (dsSTWInformation.Tables["PRODUCT"].Rows.Count > 0)
                        drProduct = dsSTWInformation.Tables["PRODUCT"].Rows[0];
                // A missing or non-numeric SESSIONID throws, and the catch below wraps it for the
                // caller.
                int sessionID = Convert.ToInt32(drSession["SESSIONID"].ToString());
                #endregion variables and check validity of call

                DataRow newRow;
                bool isNew = false;
                // Re-importing the same session updates the existing row in place and keeps its
                // database ID. A different session replaces the row.
                if (mDataTable.Rows.Count > 0 && sessionID == mintSessionID)
                {
                    newRow = mDataTable.Rows[0];
                    newRow.BeginEdit();
                    // This keeps WOID in step with the row being edited.
                    mintWOID = Convert.ToInt32(newRow["ID"].ToString());
                }
                else
                {
                    // For a new session, WOID goes back to 0 because the new row has no database
                    // ID yet.
                    mDataTable.Rows.Clear();
                    newRow = mDataTable.NewRow();
                    isNew = true;
                    newRow.BeginEdit();
                    mintWOID = 0;
                    mintSessionID = sessionID;
                }
                newRow["SessionID"] = mintSessionID;
                newRow["WorkOrder"] = DBHelper.GetColumnValueAtRow(drSession, "WORKORDER", true, String.Empty);
                newRow["SMUUnit"] = DBHelper.GetColumnValueAtRow(drSession, "SMUUNIT", true, String.Empty);
                // When the session has no SMU, an empty string is written. Here the column is
                // given whatever the session supplies, with no culture parsing as in SetData.
                newRow["SMU"] = DBHelper.GetColumnValueAtRow(drSession, "SMU", true, String.Empty);
                // The service date falls back to today when the session has none.
                newRow["ServiceDate"] = DBHelper.GetColumnValueAtRow(drSession, "SERVICEDATETIME", true, DateTime.Today);
                if (drUser != null)
                {
                    newRow["EmployeeID"] = drUser["EMPLOYEEID"];
                    newRow["DealerCode"] = drUser["DEALERCODE"];
                }
                if (drProduct != null)
                {
                    newRow["Model"] = drProduct["MODEL"];
                    newRow["SerialNumber"] = drProduct["SERIALNO"];
                    newRow["Customer"] = drProduct["CUSTOMERNAME"];
                }
                // A new row must be added to the table, while a reused row is already in it. The
                // add happens before EndEdit.
                if (isNew)
                    mDataTable.Rows.Add(newRow);
                newRow.EndEdit();
            }
            catch (Exception e)
            {
                ExceptionWriter.WriteToDBLog(1012, 3008, MethodBase.GetCurrentMethod().Name, e.Message);
                // Unlike SetData, this method rethrows, so a failed import here reaches the
                // caller.
                throw new Exception("Error in setting STW information" , e);
            }
        }


        /// <summary>
        /// Returns XML version of Report Header Datatable.
        /// </summary>
        /// <returns></returns>
        public string GetXML(bool forPrint)
        {
            try
            {
                // This is reset at the start so that a failure leaves it false.
                fileOperationSucceeded = false;
                //Un-register DataTable Events First
                mDataTable.RowChanged -= new DataRowChangeEventHandler(mDataTable_RowChanged);
                mDataTable.ColumnChanged -= new DataColumnChangeEventHandler(mDataTable_ColumnChanged);

                XmlDocument xmlReportHeaderDoc = new XmlDocument();
                XMLHelper.AddDocumentElement2XmlDoc(ref xmlReportHeaderDoc, "REPHEADER");

                // The header always uses the first row. RetrieveFromDB guarantees that one exists
                // after loading.
                DataRow row = mDataTable.Rows[0];
                XMLHelper.AddElement2XmlDocumentElement(ref xmlReportHeaderDoc, "DEALERCODE", row["DealerCode"].ToString());
                XMLHelper.AddElement2XmlDocumentElement(ref xmlReportHeaderDoc, "WORKORDER", row["WorkOrder"].ToString());
                // An empty service date is filled with today, and the value is stored in the row,
                // not only in the XML.
                if (row["ServiceDate"] == DBNull.Value) row["ServiceDate"] = DateTime.Today;
                // Print output uses the local date and number formats. Stored output uses the
                // formats from FormatDate and FormatFloat, so the data can be read back regardless
                // of locale.
                if (forPrint)
                    XMLHelper.AddElement2XmlDocumentElement(ref xmlReportHeaderDoc, "SERVICEDATE", DBHelper.FormatDateLocal(row["ServiceDate"]));
                else
                    XMLHelper.AddElement2XmlDocumentElement(ref xmlReportHeaderDoc, "SERVICEDATE", DBHelper.FormatDate(row["ServiceDate"]));

                // An unset or null flag gives an empty element. In that case the stored date is
                // only a placeholder and is never written out.
                if (row["InDateIsSet"] == DBNull.Value || !(Boolean)row["InDateIsSet"])
                    XMLHelper.AddElement2XmlDocumentElement(ref xmlReportHeaderDoc, "INDATE", "");
                else
                    if (forPrint)
                        XMLHelper.AddElement2XmlDocumentElement(ref xmlReportHeaderDoc, "INDATE", DBHelper.FormatDateLocal(row["InDate"]));
                    else
                        XMLHelper.AddElement2XmlDocumentElement(ref xmlReportHeaderDoc, "INDATE", DBHelper.FormatDate(row["InDate"]));
                if (row["OutDateIsSet"] == DBNull.Value || !(Boolean)row["OutDateIsSet"])
                    XMLHelper.AddElement2XmlDocumentElement(ref xmlReportHeaderDoc, "OUTDATE", "");
                else
                    if(forPrint) 
                        XMLHelper.AddElement2XmlDocumentElement(ref xmlReportHeaderDoc, "OUTDATE", DBHelper.FormatDateLocal(row["OutDate"]));
                    else
                    XMLHelper.AddElement2XmlDocumentElement(ref xmlReportHeaderDoc, "OUTDATE", DBHelper.FormatDate(row["OutDate"]));
                if (row["PromiseDateIsSet"] == DBNull.Value || !(Boolean)row["PromiseDateIsSet"])
                    XMLHelper.AddElement2XmlDocumentElement(ref xmlReportHeaderDoc, "PROMISEDATE", "");
                else
                    if (forPrint)
                        XMLHelper.AddElement2XmlDocumentElement(ref xmlReportHeaderDoc, "PROMISEDATE", DBHelper.FormatDateLocal(row["PromiseDate"]));
                    else
                        XMLHelper.AddElement2XmlDocumentElement(ref xmlReportHeaderDoc, "PROMISEDATE", DBHelper.FormatDate(row["PromiseDate"]));
                XMLHelper.AddElement2XmlDocumentElement(ref xmlReportHeaderDoc, "EMPLOYEEID", row["EmployeeID"].ToString());
                XMLHelper.AddElement2XmlDocumentElement(ref xmlReportHeaderDoc, "CUSTOMER", row["Customer"].ToString());
                XMLHelper.AddElement2XmlDocumentElement(ref xmlReportHeaderDoc, "CUSTEQUIPNUM", row["EquipmentNo"].ToString());
                XMLHelper.AddElement2XmlDocumentElement(ref xmlReportHeaderDoc, "MANUFACTURER", row["Manufacturer"].ToString());
                XMLHelper.AddElement2XmlDocumentElement(ref xmlReportHeaderDoc, "MODEL", row["Model"].ToString());
                XMLHelper.AddElement2XmlDocumentElement(ref xmlReportHeaderDoc, "SERIALNUMBER", row["SerialNumber"].ToString());

                // SMU is passed as text. A DBNull SMU reaches the formatter as an empty string.
                if (forPrint)
                    XMLHelper.AddElement2XmlDocumentElement(ref xmlReportHeaderDoc, "SMU", DBHelper.FormatFloatLocal(row["SMU"].ToString()));
                else
                    XMLHelper.AddElement2XmlDocumentElement(ref xmlReportHeaderDoc, "SMU", DBHelper.FormatFloat(row["SMU"].ToString()));
                XMLHelper.AddElement2XmlDocumentElement(ref xmlReportHeaderDoc, "SMUUNIT", row["SMUUnit"].ToString());
                XMLHelper.AddElement2XmlDocumentElement(ref xmlReportHeaderDoc, "EQUIPMENTLOCATION", row["EquipmentLocation"].ToString());
                XMLHelper.AddElement2XmlDocumentElement(ref xmlReportHeaderDoc, "INSTRUCTIONS", row["Instructions"].ToString());

                //Re register DataTable Events
                mDataTable.RowChanged += new DataRowChangeEventHandler(mDataTable_RowChanged);
                mDataTable.ColumnChanged += new DataColumnChangeEventHandler(mDataTable_ColumnChanged);
                fileOperationSucceeded = true;
                // Only the child elements are returned, without the REPHEADER wrapper, so the
                // caller can embed them in a larger document.
                return xmlReportHeaderDoc.DocumentElement.InnerXml;
            }
            catch (Exception ex)
            {
                ExceptionWriter.WriteToDBLog(1012, 3004, MethodBase.GetCurrentMethod().Name, ex.Message);
                // On failure, callers get an empty string and FileOperationSucceeded stays false.
                return String.Empty;
            }
        }

        #endregion Public

        #region Data

        /// <summary>
        /// Saves the current Report Header Data into Database.
        /// </summary>
        public void SaveToDB()
        {
            // The ID is read back after Update, so a newly saved row supplies its ID to WOID.
            mDataAccess.Update();
            mintWOID = (Int32)mDataTable.Rows[0]["ID"];
        }

        /// <summary>
        /// Retrieves current Report Header data from Database.
        /// </summary>
        public void RetrieveFromDB()
        {
            // The query is built from the current SessionID or WOID. Set those before calling this
            // method to load a different header.
            string strSelectQuery = CreateSelectQuery();
            // A new DataAccess and table replace the old ones each time. Anything unsaved in the
            // old table is dropped.
            mDataAccess = new DataAccess(strDBLoc, strSelectQuery, "ID");
            mDataTable = mDataAccess.DataTable;
            mDataTable.TableName = "WorkOrder";
            //Un-register DataTable Events
            mDataTable.RowChanged -= new DataRowChangeEventHandler(mDataTable_RowChanged);
            mDataTable.ColumnChanged -= new DataColumnChangeEventHandler(mDataTable_ColumnChanged);
            
            mDataAccess.Retrieve();
            // When nothing matches, a blank row with defaults is created, so the rest of the class
            // can always use Rows[0].
            if (mDataTable.Rows.Count == 0)//Create New Row
            {
                mDataTable.Rows.Add(mDataTable.NewRow());
                // The new row's dates are today with all IsSet flags false, so the XML shows them
                // as empty until real dates are given.
                mDataTable.Rows[0]["SMU"] = "0";
                mDataTable.Rows[0]["Manufacturer"] = "Bellatec Inc.";
                mDataTable.Rows[0]["InDateIsSet"] = false;
                mDataTable.Rows[0]["OutDateIsSet"] = false;
                mDataTable.Rows[0]["PromiseDateIsSet"] = false;
                mDataTable.Rows[0]["InDate"] = DateTime.Today;
                mDataTable.Rows[0]["OutDate"] = DateTime.Today;
                mDataTable.Rows[0]["PromiseDate"] = DateTime.Today;
                mDataTable.Rows[0]["EmployeeID"] = preferences.DefaultEmployeeID;
                mDataTable.Rows[0]["DealerCode"] = preferences.DefaultDealerCode;
            }
            // For a new unsaved row, ID may still be null. Convert.ToInt32 turns null into 0 but
            // throws on DBNull, depending on what the column holds.
            mintWOID = Convert.ToInt32(mDataTable.Rows[0]["ID"]);

            //Re register DataTable Events
            mDataTable.RowChanged += new DataRowChangeEventHandler(mDataTable_RowChanged);
            mDataTable.ColumnChanged += new DataColumnChangeEventHandler(mDataTable_ColumnChanged);
        }

        #endregion Data

        #region Private

        /// <summary>
        /// Creates the select query.
        /// </summary>
        /// <returns></returns>
        private string CreateSelectQuery()
        {
            string strQuery = QUERY_SELECT;
            // A nonzero session ID takes precedence over the work order ID. Both are ints, so the
            // concatenated clause holds only digits.
            if (mintSessionID != 0)
                strQuery += QUERY_SELECT_WHERE_CLAUSE_01 + mintSessionID;
            else
                strQuery += QUERY_SELECT_WHERE_CLAUSE_02 + mintWOID;
            return strQuery;
        }

        #endregion Private

        #region DataTable Events

        /// <summary>
        /// Handles the RowChanged event of the mDataTable control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="System.Data.DataRowChangeEventArgs"/> instance containing the event data.</param>
        void mDataTable_RowChanged(object sender, DataRowChangeEventArgs e)
        {
              // Every row change after loading marks the header dirty, which is why bulk loads
              // detach this handler first.
              MarkDirty();
        }

        /// <summary>
        /// Handles the ColumnChanged event of the mDataTable control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="System.Data.DataColumnChangeEventArgs"/> instance containing the event data.</param>
        void mDataTable_ColumnChanged(object sender, DataColumnChangeEventArgs e)
        {
            // we don't validate the serialnumber
            switch (e.Column.ColumnName)
            {
                // SerialNumber is left as entered on purpose. No column currently triggers any
                // validation here.
                case "SerialNumber":
                    break;
            }
        }

        #endregion
    }
}
