/*
 * Keeps the segment and operation rows of one work order in a DataTable read from the SegmentInfo
 * table, and moves them between the database, an imported table and XML. RetrieveFromDB loads rows
 * by WOID through Data.DataAccess. SetData replaces the rows from an imported table, while the
 * delete and rename methods edit rows in place. SaveToDB stamps the work order ID, writes the
 * changes back and reloads. A current segment and operation, held in fields, filter the table's
 * default view, fill SegmentNo and OperationNo on rows added while the RowChanged handler is
 * attached, and pick the row GetXML writes. That handler marks the object dirty, so loading,
 * importing and XML generation detach it first and attach it again afterwards.
 */
#region Using Directives
using System;
using System.Collections.Generic;
using System.Text;
using System.Data;
using System.Xml;
using System.Xml.Serialization;
using System.Reflection;
using Bellatec.ServiceReport.Utility;

#endregion Using Directives

namespace Bellatec.ServiceReport.BusinessLayer
{
    /// <summary>
    /// Uses IsDirty, MarkDirty and MarkClean from BusinessBase.
    /// </summary>
    internal class SegmentInfo : BusinessBase
    {
        #region Constant Declaration

        private const string ERR_SAVE_REPBKG_01 = "Error in saving Segment Info data.\n";
        private const string ERR_SAVE_REPBKG_02 = "WOID:";
        private const string ERR_SAVE_REPBKG_03 = " SEG: ";
        private const string ERR_SAVE_REPBKG_04 = "\n";
        private const string ERR_SAVE_REPBKG_05 = "|";

        /// <summary>
        /// CreateSelectQuery appends the integer work order ID, which is why the string ends with
        /// "WOID = ".
        /// </summary>
        private const string QUERY_SELECT = "SELECT ID, WOID, SegmentNo, JobCode, JobDesc, ComponentCode, ComponentDesc, WOStartDate, WOEndDate, Instruction, OperationNo FROM SegmentInfo WHERE WOID = ";
        #endregion Constant Declaration

        #region Event

        /// <summary>
        /// Raised at the end of every SetCurrentSegmentAndOperation call, so also by
        /// SetCurrentSegment, both rename methods and SaveToDB.
        /// </summary>
        public event EventHandler CurrentSegmentChanged;

        protected virtual void OnCurrentSegmentChanged()
        {
            // Skips raising when there are no subscribers.
            if (CurrentSegmentChanged != null)
            {
                CurrentSegmentChanged(this, EventArgs.Empty);
            }
        }

        #endregion Event

        #region Class Variables

        /// <summary>
        /// Runs as a field initializer before the constructor body, so the location is read once
        /// per instance and reused by every DataAccess that RetrieveFromDB creates.
        /// </summary>
        String strDBLoc = RegHelper.GetDBLocation();
        Data.DataAccess mDataAccess;
        private DataTable mDataTable;
        /// <summary>
        /// Used as the row filter value and stamped onto new rows by mDataTable_RowChanged, so it
        /// must be set before a caller adds a row.
        /// </summary>
        private String mstrCurrentSegment = String.Empty;
        /// <summary>
        /// The description fields are only stored; nothing here writes them into the table or the
        /// XML.
        /// </summary>
        private String mstrCurrentSegmentDesc = String.Empty;
        private String mstrCurrentOperation = String.Empty;
        private String mstrCurrentOperationDesc = String.Empty;
        Utility.Preferences preferences;

        /// <summary>
        /// Used in the select query and copied into every live row by SaveToDB.
        /// </summary>
        private int m_nWOID;
        /// <summary>
        /// Reset to false at the start of SetData, GetXML and SaveToDB, and set to true only when
        /// that call finishes without an exception.
        /// </summary>
        private bool fileOperationSucceeded;
        #endregion Class Variables

        #region Constructor
        /// <summary>
        /// Constructor
        /// </summary>
        public SegmentInfo()
        {
            preferences = Utility.Preferences.Instance;
            // m_nWOID is still 0 here, so this loads the rows whose WOID is 0. Setting WOID later
            // does not reload; only the next RetrieveFromDB call uses the new value.
            RetrieveFromDB();
        }

        #endregion Constructor

        #region Property

        #region WOID

        /// <summary>
        /// WOID
        /// </summary>
        public int WOID
        {
            get { return m_nWOID; }
            set { m_nWOID = value; }

        }

        #endregion WOID

        #region CurrentSegmentDesc

        /// <summary>
        /// Current segment
        /// </summary>
        public String CurrentSegmentDesc
        {
            get
            {
                return mstrCurrentSegmentDesc;
            }
            set
            {
                mstrCurrentSegmentDesc = value;
            }
        }

        #endregion CurrentSegmentDesc

        #region CurrentOperationDesc

        /// <summary>
        /// Current Operation
        /// </summary>
        public String CurrentOperationDesc
        {
            get
            {
                return mstrCurrentOperationDesc;
            }
            set
            {
                mstrCurrentOperationDesc = value;
            }
        }

        #endregion CurrentSegmentDesc

        #region CurrentSegment

        /// <summary>
        /// Current segment
        /// </summary>
        public String CurrentSegment
        {
            get
            {
                return mstrCurrentSegment;
            }
        }

        #endregion CurrentSegment

        #region CurrentOperation

        /// <summary>
        /// Current Operation
        /// </summary>
        public String CurrentOperation
        {
            get
            {
                return mstrCurrentOperation;
            }
        }

        #endregion CurrentSegment

        #region SegmentInfoTable

        /// <summary>
        /// Segment Info Table
        /// </summary>
        public DataTable SegmentInfoTable
        {
            get
            {
                return mDataTable;
            }
        }

        #endregion SegmentInfoTable

        #region CurrentRow

        /// <summary>
        /// Current Row
        /// </summary>
        public DataRow CurrentRow
        {
            get
            {
                DataRow workRow = null;
                // Matches on SegmentNo only. With two operations in one segment, the first live
                // row found wins, whatever its OperationNo.
                foreach (DataRow row in mDataTable.Rows)
                {
                    if (row.RowState == DataRowState.Deleted)
                        continue;
                    if (row["SegmentNo"].Equals(mstrCurrentSegment))
                    {
                        workRow = row;
                        break;
                    }
                }

                // With no match, this returns a detached new row. Values written to it do not
                // reach the table unless the caller adds the row.
                if (workRow == null)
                    return mDataTable.NewRow();

                return workRow;
            }
        }

        #endregion CurrentRow

        #region FileOperationSucceeded

        /// <summary>
        /// Gets or sets the Value for FileOperationSucceeded
        /// </summary>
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

        #endregion FileOperationSucceeded
        #endregion Property

        #region Methods

        #region SetCurrentSegmentAndOperation

        /// <summary>
        /// SetCurrentSegmentAndOperation
        /// </summary>
        public void SetCurrentSegmentAndOperation(String segmentNo, String operationNo)
        {
            mstrCurrentSegment = segmentNo;
            mstrCurrentOperation = operationNo;

            DataView mDataView = mDataTable.DefaultView;
            // For segment "A" and operation "" the filter is SegmentNo = 'A' and OperationNo = '',
            // so the segment-level row is shown, not its operation rows.
            mDataView.RowFilter = "SegmentNo = '" + mstrCurrentSegment + "' and OperationNo = '" + mstrCurrentOperation + "'";
            // Read before a placeholder row may be added. Adding that row fires RowChanged and
            // MarkDirty, and this saved flag lets the object return to clean afterwards.
            bool bIsDirty = IsDirty;

            // When nothing matches, an empty row is added. The RowChanged handler, if attached,
            // fills its WOID, SegmentNo and OperationNo from the fields set above, so the row then
            // matches the filter.
            if (mDataTable.DefaultView.Count == 0)
            {
                DataRow row = mDataTable.NewRow();
                mDataTable.Rows.Add(row);
                row.EndEdit(); // Setting the row's changeflag to false.
            }

            // Keeps the placeholder row from counting as a user change, while leaving an object
            // that was already dirty as it was.
            if (!bIsDirty)
                MarkClean();

            OnCurrentSegmentChanged();
        }

        /// <summary>
        /// SetCurrentSegment
        /// </summary>
        public void SetCurrentSegment(String segmentNo)
        {
            // Passing an empty operation selects the segment-level row, which is the one GetXML
            // writes under SEGMENTINFO.
            SetCurrentSegmentAndOperation(segmentNo, String.Empty);

        }

        #endregion SetCurrentSegmentAndOperation

        #region Get/Set data from/to controls

        /// <summary>
        /// Get Data
        /// </summary>
        public DataTable GetData()
        {
            // Returns the live table, not a copy. The reference goes stale once RetrieveFromDB
            // swaps in a new table.
            return mDataTable;
        }

        /// <summary>
        /// Set Data
        /// </summary>
        /// <param name="dtSegmentInfoCtrl"></param>
        public void SetData(DataTable dtSegmentInfoCtrl)
        {
            fileOperationSucceeded = false; //Set if the object gets the update without errors
            // Detached so that neither the deletions nor the new rows set WOID, SegmentNo or
            // OperationNo from the current fields, and so MarkDirty is not called for them.
            mDataTable.RowChanging -= new DataRowChangeEventHandler(mDataTable_RowChanging);
            mDataTable.RowChanged -= new DataRowChangeEventHandler(mDataTable_RowChanged);
            // The import replaces everything. Rows already in the database are marked Deleted,
            // so the next Update removes them.
            for (int i = mDataTable.Rows.Count - 1; i >= 0; i--)
            {
                // Deleting an Added row drops it from the collection, so the loop runs backwards
                // to keep the remaining indices valid.
                if (mDataTable.Rows[i].RowState != DataRowState.Deleted)
                    mDataTable.Rows[i].Delete();
            }

            try
            {
                DataRow row, workRow;
                String strSegment, strOperation, strJobCode, strJobDesc, strComponentCode, strComponentDesc;

                foreach (DataRow sourceRow in dtSegmentInfoCtrl.Rows)
                {
                    // Source rows already marked Deleted are skipped, because their values can no
                    // longer be read in the usual way.
                    if (sourceRow.RowState != DataRowState.Deleted)
                    {
                        row = mDataTable.NewRow();
                        // Segment Name must begin a letter between A-Z
                        strSegment = DBHelper.GetColumnValueAtRow(sourceRow, "SEGMENT", true, preferences.DefaultSegmentNumber).ToString();
                        // The raw value, which falls back to the preferences' default segment
                        // number, is passed through MakeValidSegmentName before it is stored.
                        strSegment = ValidationHelper.MakeValidSegmentName(strSegment, true);
                        row["SegmentNo"] = strSegment;

                        strOperation = DBHelper.GetColumnValueAtRow(sourceRow, "OPERATION", true, "").ToString();
                        // The operation has an empty fallback, so a source row without an
                        // operation becomes a segment-level row.
                        strOperation = ValidationHelper.MakeValidOperationName(strOperation, false);
                        row["OperationNo"] = strOperation;

                        // Concatenating with "" turns DBNull into an empty string, so these
                        // columns hold "" rather than DBNull.
                        strJobCode = "" + DBHelper.GetColumnValueAtRow(sourceRow, "JOBCODE", true, DBNull.Value);
                        strJobDesc = "" + DBHelper.GetColumnValueAtRow(sourceRow, "JOBDESC", true, DBNull.Value);
                        // The description returned by AddJobCode is what gets stored; the
                        // component code and description below follow the same steps.
                        strJobDesc = preferences.AddJobCode(strJobCode, strJobDesc);
                        row["JobCode"] = strJobCode;
                        row["JobDesc"] = strJobDesc;

                        strComponentCode = "" + DBHelper.GetColumnValueAtRow(sourceRow, "COMPONENTCODE", true, DBNull.Value);
                        strComponentDesc = "" + DBHelper.GetColumnValueAtRow(sourceRow, "COMPONENTDESC", true, DBNull.Value);
                        strComponentDesc = preferences.AddComponentCode(strComponentCode, strComponentDesc);
                        row["ComponentCode"] = strComponentCode;
                        row["ComponentDesc"] = strComponentDesc;

                        // Defaults to today so that a missing or empty WOSTARTDATE still yields a
                        // date.
                        row["WOStartDate"] = DateTime.Today;
                        try
                        {
                            string strTemp = DBHelper.GetColumnValueAtRow(sourceRow, "WOSTARTDATE", true, DBNull.Value).ToString();
                            if (strTemp.Length > 0)
                            {
                                // DateTime.Parse uses the current culture. A value that fails to
                                // parse is logged and today's date stays.
                                row["WOStartDate"] = DateTime.Parse(strTemp);
                            }
                        }
                        catch (Exception ex)
                        {
                            // Only the date is lost on a parse error; the row is still added.
                            ExceptionWriter.WriteToDBLog(1017, 3009, MethodBase.GetCurrentMethod().Name, ex.Message);
                        }

                        row["WOEndDate"] = DateTime.Today;
                        try
                        {
                            string strTemp = DBHelper.GetColumnValueAtRow(sourceRow, "WOENDDATE", true, DBNull.Value).ToString();
                            if (strTemp.Length > 0)
                            {
                                row["WOEndDate"] = DateTime.Parse(strTemp);
                            }
                        }
                        catch (Exception ex)
                        {
                            ExceptionWriter.WriteToDBLog(1017, 3009, MethodBase.GetCurrentMethod().Name, ex.Message);
                        }

                        // Unlike the code and description columns, Instruction keeps DBNull when
                        // the value is missing.
                        row["Instruction"] = DBHelper.GetColumnValueAtRow(sourceRow, "INSTRUCTION", true, DBNull.Value);

                        // Added while the handler is detached, so WOID stays unset here until
                        // SaveToDB stamps it.
                        mDataTable.Rows.Add(row);
                    }
                }

                // Reached only when every source row converted. An exception jumps to the catch
                // below and the flag stays false.
                fileOperationSucceeded = true; //Data is updated without any error

            }
            catch (Exception e)
            {
                // Returns at once after logging, so the handler lines below are skipped on this
                // path.
                ExceptionWriter.WriteToDBLog(1017, 3009, MethodBase.GetCurrentMethod().Name, e.Message);

                return;
            }

            // Attached again only after a successful import, so user edits from now on set the
            // current-field values on new rows and mark the object dirty.
            mDataTable.RowChanging += new DataRowChangeEventHandler(mDataTable_RowChanging);
            mDataTable.RowChanged += new DataRowChangeEventHandler(mDataTable_RowChanged);
        }

        #endregion Get/Set data from/to controls

        #region DeleteSegment

        /// <summary>
        /// Delete segment and all its operations in Segment Info table
        /// </summary>
        /// <param name="strSegmentName"></param>
        public void DeleteSegment(String strSegmentName)
        {
            // Runs backwards because removing rows shifts the indices of later rows.
            for (int i = mDataTable.Rows.Count - 1; i >= 0; i--)
            {
                DataRow row = mDataTable.Rows[i];
                // Rows added since the last load are removed outright, since no database row
                // exists for them. Loaded rows are marked Deleted so that Update issues a delete.
                if (row.RowState != DataRowState.Deleted &&
                    row["SegmentNo"].ToString() == strSegmentName)
                    if (row.RowState == DataRowState.Added)
                        mDataTable.Rows.Remove(row);
                    else
                        row.Delete();
            }
        }
        /// <summary>
        /// Delete an operation in Segment Info table
        /// </summary>
        /// <param name="strSegmentName"></param>
        public void DeleteOperation(String strSegmentName, String strOperationName)
        {
            // Same pattern as DeleteSegment, but a row must match both the segment and the
            // operation, so the segment-level row (empty operation) survives unless
            // strOperationName is "".
            for (int i = mDataTable.Rows.Count - 1; i >= 0; i--)
            {
                DataRow row = mDataTable.Rows[i];
                if (row.RowState != DataRowState.Deleted &&
                    row["SegmentNo"].ToString() == strSegmentName &&
                    row["OperationNo"].ToString() == strOperationName)
                    if (row.RowState == DataRowState.Added)
                        mDataTable.Rows.Remove(row);
                    else
                        row.Delete();
            }
        }

        #endregion DeleteSegment

        #region RenameCurrentSegment

        /// <summary>
        /// RenameCurrentSegment
        /// </summary>
        public void RenameCurrentSegment(String newSegmentName, String newSegmentDesc)
        {
            // Stored before the loop, so it stays changed even if the rename throws.
            mstrCurrentSegmentDesc = newSegmentDesc;

            try
            {
                // Compares with CurrentSegment, which still holds the old name until
                // SetCurrentSegment runs after the loop. Every row of the segment, including its
                // operation rows, is renamed.
                for (int i = 0; i < mDataTable.Rows.Count; i++)
                {
                    DataRow row = mDataTable.Rows[i];
                    if (row.RowState != DataRowState.Deleted &&
                        row["SegmentNo"].ToString() == CurrentSegment)
                    {
                        // Each edit raises RowChanged with a Change action, which marks the object
                        // dirty.
                        row.BeginEdit();
                        row["SegmentNo"] = newSegmentName;
                        row.EndEdit();
                    }
                }
                // SetCurrentSegment clears the current operation, so after a rename the
                // segment-level row is current.
                SetCurrentSegment(newSegmentName);
            }
            catch (Exception e)
            {
                ExceptionWriter.WriteToDBLog(1017, 3008, MethodBase.GetCurrentMethod().Name, e.Message);
                // Logged and then rethrown wrapped, unlike the I/O methods, which only log.
                throw new Exception("Error in renaming segment in Segment Info", e);
            }
        }

        /// <summary>
        /// RenameCurrentOperation
        /// </summary>
        public void RenameCurrentOperation(String newOperationName, String newOperationDesc)
        {
            // As in the segment rename, the description is kept even if the loop throws.
            mstrCurrentOperationDesc = newOperationDesc;

            try
            {
                for (int i = 0; i < mDataTable.Rows.Count; i++)
                {
                    DataRow row = mDataTable.Rows[i];
                    if (row.RowState != DataRowState.Deleted &&
                        row["SegmentNo"].ToString() == CurrentSegment &&
                        row["OperationNo"].ToString() == CurrentOperation)
                    {
                        row.BeginEdit();
                        row["OperationNo"] = newOperationName;
                        row.EndEdit();
                    }
                }
                // Keeps the segment and moves the current operation to its new name, so the view
                // filter follows the renamed rows.
                SetCurrentSegmentAndOperation(CurrentSegment, newOperationName);
            }
            catch (Exception e)
            {
                ExceptionWriter.WriteToDBLog(1017, 3008, MethodBase.GetCurrentMethod().Name, e.Message);
                throw new Exception("Error in renaming operation in Segment Info", e);
            }
        }

        #endregion RenameCurrentSegment

        #region I/O Methods

        #region GetXML

        /// <summary>
        /// GetXML of Segment Info Table
        /// </summary>
        /// <param name="segmentNo"></param>
        /// <returns>XML</returns>
        public string GetXML(String segmentNo, String operationNo, bool forPrint)
        {
            try
            {
                fileOperationSucceeded = false; //Set if the XML Data is successfully generated 
                // Detached because default dates may be written into the row below; that write
                // should not call MarkDirty.
                mDataTable.RowChanging -= new DataRowChangeEventHandler(mDataTable_RowChanging);
                mDataTable.RowChanged -= new DataRowChangeEventHandler(mDataTable_RowChanged);

                XmlDocument xmlDoc = new XmlDocument();
                // An empty operation means the segment-level row is wanted, written under
                // SEGMENTINFO; any other value is written under OPERATIONINFO.
                if (operationNo == String.Empty)
                {
                    XMLHelper.AddDocumentElement2XmlDoc(ref xmlDoc, "SEGMENTINFO");
                }
                else
                {
                    XMLHelper.AddDocumentElement2XmlDoc(ref xmlDoc, "OPERATIONINFO");
                }

                foreach (DataRow row in mDataTable.Rows)
                {
                    if (row.RowState == DataRowState.Deleted)
                        continue;

                    // ToString turns DBNull into "", so a row whose OperationNo is DBNull matches
                    // an empty operationNo.
                    if (row["SegmentNo"].ToString() == segmentNo
                        && row["OperationNo"].ToString() == operationNo)
                    {
                        XMLHelper.AddElement2XmlDocumentElement(ref xmlDoc, "JOBCODE", row["JobCode"].ToString());
                        DataTable dataTable = preferences.GetJobCodeTable();
                        // The primary key is set on the returned table so that Rows.Find can look
                        // up the code.
                        dataTable.PrimaryKey = new DataColumn[] { dataTable.Columns["JobCode"] };
                        String strJobDesc = "";
                        // The lookup result is used only when the row's own description is empty.
                        if (dataTable.Rows.Find(row["JobCode"].ToString()) != null)
                        {
                            DataRow savedRow = dataTable.Rows.Find(row["JobCode"].ToString());
                            strJobDesc = "" + savedRow["JobDesc"];
                        }

                        // For a row with JobCode "X1" and empty JobDesc, the JobDesc from the
                        // preferences row keyed "X1" is written, or "" if there is none.
                        if (row["JobDesc"].ToString() != "")
                            XMLHelper.AddElement2XmlDocumentElement(ref xmlDoc, "JOBDESC", row["JobDesc"].ToString());
                        else
                            XMLHelper.AddElement2XmlDocumentElement(ref xmlDoc, "JOBDESC", strJobDesc);

                        XMLHelper.AddElement2XmlDocumentElement(ref xmlDoc, "COMPONENTCODE", row["ComponentCode"].ToString());
                        dataTable = preferences.GetComponentCodeTable();
                        dataTable.PrimaryKey = new DataColumn[] { dataTable.Columns["ComponentCode"] };
                        String strComponentDesc = "";
                        if (dataTable.Rows.Find(row["ComponentCode"].ToString()) != null)
                        {
                            DataRow savedRow = dataTable.Rows.Find(row["ComponentCode"].ToString());
                            strComponentDesc = "" + savedRow["ComponentDesc"];
                        }
                        if (row["ComponentDesc"].ToString() != "")
                            XMLHelper.AddElement2XmlDocumentElement(ref xmlDoc, "COMPONENTDESC", row["ComponentDesc"].ToString());
                        else
                            XMLHelper.AddElement2XmlDocumentElement(ref xmlDoc, "COMPONENTDESC", strComponentDesc);

                        // Fills missing dates in the row itself, not only in the XML. That changes
                        // the row state, so the next SaveToDB writes these dates.
                        if (row["WOStartDate"] == DBNull.Value)
                            row["WOStartDate"] = DateTime.Today;
                        if (row["WOEndDate"] == DBNull.Value)
                            row["WOEndDate"] = DateTime.Today;

                        // FormatDateLocal is used for printing and FormatDate for other output;
                        // both receive the same stored value.
                        if (forPrint)
                        {
                            XMLHelper.AddElement2XmlDocumentElement(ref xmlDoc, "WOSTARTDATE", DBHelper.FormatDateLocal(row["WOStartDate"]));
                            XMLHelper.AddElement2XmlDocumentElement(ref xmlDoc, "WOENDDATE", DBHelper.FormatDateLocal(row["WOEndDate"]));
                        }
                        else
                        {
                            XMLHelper.AddElement2XmlDocumentElement(ref xmlDoc, "WOSTARTDATE", DBHelper.FormatDate(row["WOStartDate"]));
                            XMLHelper.AddElement2XmlDocumentElement(ref xmlDoc, "WOENDDATE", DBHelper.FormatDate(row["WOEndDate"]));
                        }

                        XMLHelper.AddElement2XmlDocumentElement(ref xmlDoc, "INSTRUCTION", row["Instruction"].ToString());
                        // Only the first matching row is written. With no match the result holds
                        // just the root element.
                        break;
                    }
                }

                mDataTable.RowChanging += new DataRowChangeEventHandler(mDataTable_RowChanging);
                mDataTable.RowChanged += new DataRowChangeEventHandler(mDataTable_RowChanged);

                fileOperationSucceeded = true; //XML Data generated without any error

                // OuterXml includes the root element, unlike Truck.GetXML, which returns the
                // root's inner XML.
                return xmlDoc.OuterXml;
            }
            catch (Exception e)
            {
                ExceptionWriter.WriteToDBLog(1017, 3008, MethodBase.GetCurrentMethod().Name, e.Message);

                // On failure the caller gets an empty string and FileOperationSucceeded is false.
                return string.Empty;
            }
        }

        /// <summary>
        /// GetXML of Segment Info Table for a particular segment
        /// </summary>
        /// <param name="segmentNo"></param>
        /// <returns>XML</returns>
        public string GetXML(String segmentNo, bool forPrint)
        {
            // Passes an empty operation, so the segment-level row is written under SEGMENTINFO.
            return GetXML(segmentNo, String.Empty, forPrint);
        }

        /// <summary>
        /// Save this instance to Database
        /// </summary>
        public void SaveToDB()
        {
            fileOperationSucceeded = false; //Set if the data is saved without errors
            try
            {
                foreach (DataRow row in mDataTable.Rows)
                {
                    // Rows added by SetData or while the handler was detached have no WOID until
                    // this point, so the stamp runs on every live row before Update.
                    if (row.RowState != DataRowState.Deleted) row["WOID"] = m_nWOID;
                }
                // If Update throws, the reload below is skipped and the table keeps its changes
                // and row states.
                mDataAccess.Update();
                //when you update, the newly added records assume new ID. Therefore, refresh
                RetrieveFromDB();
                fileOperationSucceeded = true; //Data is saved without any error
            }
            catch (Exception e)
            {
                ExceptionWriter.WriteToDBLog(1017, 3002, MethodBase.GetCurrentMethod().Name, e.Message);
            }
            // Runs after both success and failure. After a reload it sets the row filter on the
            // new table's default view and adds a placeholder row if the current selection has
            // none.
            SetCurrentSegmentAndOperation(mstrCurrentSegment, mstrCurrentOperation);
        }

        #endregion SaveToDB

        #region CreateSelectQuery

        /// <summary>
        /// Create the Query String for selecting a record
        /// </summary>  
        /// <returns>Query String</returns>
        private string CreateSelectQuery()
        {
            StringBuilder queryBuilder = new StringBuilder();
            // With WOID 42, the query ends in "WHERE WOID = 42". The value is an int, so it needs
            // no quoting.
            queryBuilder.Append(QUERY_SELECT + m_nWOID);
            return queryBuilder.ToString();
        }

        #endregion CreateSelectQuery

        #region RetrieveFromDB

        /// <summary>
        /// Retrieve this instance from Database
        /// </summary> 
        public void RetrieveFromDB()
        {
            try
            {
                string query = CreateSelectQuery();
                // Each call creates a new DataAccess and takes its table. Handlers on the old
                // table and filters on its view do not carry over.
                mDataAccess = new Data.DataAccess(strDBLoc, query, "");
                mDataTable = mDataAccess.DataTable;
                mDataTable.TableName = "SegmentInfo";
                // Removing a handler that was never attached has no effect, so this is harmless on
                // a fresh table. It ensures the loaded rows neither mark the object dirty nor have
                // their columns overwritten.
                mDataTable.RowChanging -= new DataRowChangeEventHandler(mDataTable_RowChanging);
                mDataTable.RowChanged -= new DataRowChangeEventHandler(mDataTable_RowChanged);
                // Errors are logged, not rethrown. If the failure comes before mDataTable is
                // assigned, the previous table stays, which is null on the first call.
                mDataAccess.Retrieve();
                mDataTable.RowChanging += new DataRowChangeEventHandler(mDataTable_RowChanging);
                mDataTable.RowChanged += new DataRowChangeEventHandler(mDataTable_RowChanged);
            }
            catch (Exception e)
            {
                // Callers get no sign of this failure from the return value; SaveToDB sets
                // FileOperationSucceeded true after it even if loading failed.
                ExceptionWriter.WriteToDBLog(1017, 3009, MethodBase.GetCurrentMethod().Name, e.Message);
            }
        }

        #endregion RetrieveFromDB

        #region EventHandlers

        /// <summary>
        /// mDataTable_RowChanged
        /// </summary>
        private void mDataTable_RowChanged(object sender, DataRowChangeEventArgs e)
        {
            DataRowAction action = e.Action;
            // Only added rows get their WOID, SegmentNo and OperationNo from the current fields;
            // any values the caller set on those columns are overwritten. Each assignment raises
            // RowChanged again with a Change action, which just marks dirty.
            if (action == DataRowAction.Add)
            {
                e.Row["WOID"] = m_nWOID;
                e.Row["SegmentNo"] = mstrCurrentSegment;
                e.Row["OperationNo"] = mstrCurrentOperation;
            }
            // Runs for added, changed and deleted rows alike, so any edit made while the handler
            // is attached makes IsDirty true.
            MarkDirty();

        }
        /// <summary>
        /// mDataTable_RowChanging
        /// </summary>
        private void mDataTable_RowChanging(object sender, DataRowChangeEventArgs e)
        {
        }
        #endregion EventHandlers

        #endregion I/O Methods

        #endregion Methods

    }
}
