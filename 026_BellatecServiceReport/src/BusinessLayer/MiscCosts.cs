/*
 * Keeps the miscellaneous cost rows of one work order in a DataTable filled from the MiscCosts
 * table through DataAccess. It also offers per-segment and per-operation views, renames and
 * deletions over those rows, import from another table (SetData) and XML export (GetXML). A
 * separate one-column table gathers the distinct charge codes seen in preferences, loaded rows and
 * imported rows. Row event handlers stamp new rows with the current segment and operation and call
 * MarkDirty. The handlers are detached during bulk loads and imports so those rows keep their own
 * values. The constructor loads with WorkOrderID still 0, so callers set WorkOrderID and call
 * RetrieveFromDB to load a real work order.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Xml;
using System.Reflection;
using System.Text;
using Bellatec.ServiceReport.Data;
using Bellatec.ServiceReport.BusinessLayer;
using Bellatec.ServiceReport.Utility;

namespace Bellatec.ServiceReport.BusinessLayer
{
    class MiscCosts:BusinessBase
    {
        /// <summary>
        /// Reassigned from a new DataAccess on every RetrieveFromDB, including the one inside
        /// SaveToDB, so a reference taken earlier through MiscCostTable may no longer be the
        /// current table.
        /// </summary>
        private DataTable mDataTable = null;
        private DataAccess mDataAccess;
        /// <summary>
        /// Read once when the object is created and reused by every RetrieveFromDB.
        /// </summary>
        string strDBLoc = RegHelper.GetDBLocation();
        /// <summary>
        /// Defaults to 0 until set; CreateSelectQuery appends it to the query, and SaveToDB writes
        /// it into every live row.
        /// </summary>
        private int mintWorkOrderID;
        private string mEmployeeID = "";
        /// <summary>
        /// Distinct charge codes keyed by a primary key; codes are only ever added, so codes from
        /// earlier loads or imports remain.
        /// </summary>
        private DataTable mChargeCodesTable = null;
        private Preferences preferences = null;
        /// <summary>
        /// Null until a segment is set; RowChanged copies it into every added row.
        /// </summary>
        private string mstrCurrentSegment;
        private string mstrCurrentOperation = String.Empty;
        /// <summary>
        /// Reports the outcome of the last GetXML, SetData or SaveToDB call; each of them clears it
        /// first and sets it only on reaching the end.
        /// </summary>
        private bool fileOperationSucceeded;        

        /// <summary>
        /// The work order id is appended directly after "WOID = ", so the text must keep ending
        /// there.
        /// </summary>
        private const string QUERY = "SELECT ID, WOID, SegmentNo, EmployeeID, ExpenseDate, ChargeCode, Quantity, Description, Cost, Comments, OperationNo From MiscCosts WHERE WOID = ";
        private const string MISCCOSTS_RECORD_ERR = "The miscellaneous costs record has some errors";

        /// <summary>
        /// The order matters: the charge code table must exist before the next two calls fill it,
        /// because AddRowToChargeCodeTable silently skips when it is null, and preferences must be
        /// set before reading charge codes.
        /// </summary>
        public MiscCosts()
        {
            preferences = Preferences.Instance;
            InitializeChargeCodeTable();
            ReadChargeCodesFromPreferences();
            RetrieveFromDB(); 
        }

        public int WorkOrderID
        {
            get { return mintWorkOrderID; }
            set { mintWorkOrderID = value; }
        }

        public string EmployeeID
        {
            get { return mEmployeeID; }
            set { mEmployeeID = value;   }
        }

        public string CurrentSegment
        {
            get { return mstrCurrentSegment; }
        }

        public string CurrentOperation
        {
            get { return mstrCurrentOperation; }
        }

        public DataTable MiscCostTable
        {
            get { return mDataTable; }
        }

        public DataTable ChargeCodesTable
        {
            get { return mChargeCodesTable; }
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
        /// Set current segment and filter the "selected segment" table
        /// </summary>
        /// <param name="segmentNo"></param>
        public void SetCurrentSegmentAndOperation(string segmentNo, string operationNo)
        {
            mstrCurrentSegment = segmentNo;
            mstrCurrentOperation = operationNo;
            // Restricts DefaultView, not the rows themselves; for example segment "10" and
            // operation "" give "SegmentNo = '10' and OperationNo = ''".
            mDataTable.DefaultView.RowFilter = "SegmentNo = '" + mstrCurrentSegment +
                                                "' and OperationNo = '" + mstrCurrentOperation + "'";
        }

        public void SetCurrentSegment(string segmentNo)
        {
            // Resets the operation to empty, so the view then shows only rows of that segment with
            // an empty OperationNo.
            SetCurrentSegmentAndOperation(segmentNo, String.Empty);
        }

        /// <summary>
        /// Create and return xml for the current segment
        /// </summary>
        /// <param name="segmentNo"></param>
        /// <returns></returns>
        public string GetXML(string segmentNo, string operationNo, bool forPrint)
        {
            string retXml;
            // Walks Rows rather than DefaultView, so the output does not depend on the current
            // filter. Deleted rows are skipped because their current values cannot be read.
            try
            {
                fileOperationSucceeded = false;
                XmlDocument xmldoc = new XmlDocument();
                XMLHelper.AddDocumentElement2XmlDoc(ref xmldoc, "MISCCOST");
                foreach (DataRow dr in mDataTable.Rows)
                {
                    // ToString on DBNull gives "", so rows with no OperationNo match an empty
                    // operationNo.
                    if (dr.RowState != DataRowState.Deleted && dr["SegmentNo"].ToString() == segmentNo
                        && dr["OperationNo"].ToString() == operationNo)
                    {
                        XmlElement xmlElement = XMLHelper.AddElement2XmlDocumentElement(ref xmldoc, "MISCCOSTSREC");
                        XMLHelper.AddChildElement2XmlElement(ref xmlElement, "EMPLOYEEID", dr["EmployeeID"].ToString());
                        // forPrint selects the Local variants of the date and cost formatters;
                        // other values are written as their plain ToString text.
                        if (forPrint)
                            XMLHelper.AddChildElement2XmlElement(ref xmlElement, "DATE", DBHelper.FormatDateLocal(dr["ExpenseDate"]));
                        else
                            XMLHelper.AddChildElement2XmlElement(ref xmlElement, "DATE", DBHelper.FormatDate(dr["ExpenseDate"]));
                        XMLHelper.AddChildElement2XmlElement(ref xmlElement, "CHARGECODE", dr["ChargeCode"].ToString());
                        XMLHelper.AddChildElement2XmlElement(ref xmlElement, "QTY", dr["Quantity"].ToString());
                        XMLHelper.AddChildElement2XmlElement(ref xmlElement, "DESCRIPTION", dr["Description"].ToString());
                        if (forPrint)
                            XMLHelper.AddChildElement2XmlElement(ref xmlElement, "COST", DBHelper.FormatFloatLocal(dr["Cost"].ToString()));
                        else
                            XMLHelper.AddChildElement2XmlElement(ref xmlElement, "COST", DBHelper.FormatFloat(dr["Cost"].ToString()));
                        XMLHelper.AddChildElement2XmlElement(ref xmlElement, "COMMENTS", dr["Comments"].ToString());
                    }
                }
                fileOperationSucceeded = true;
                retXml = xmldoc.InnerXml;
            }
            catch (Exception ex)
            {
                ExceptionWriter.WriteToDBLog(ExceptionWriter.Severity.Error,
                                            ExceptionWriter.ExceptionScope.XmlProcessing,
                                            MethodBase.GetCurrentMethod().Name, ex.Message);
                // Any failure yields an empty string and leaves FileOperationSucceeded false; a
                // run with no matching rows still succeeds with just the MISCCOST root.
                retXml = String.Empty;
            }

            return retXml;
        }

        public string GetXML(string segmentNo, bool forPrint)
        {
            // Exports only the segment's rows whose OperationNo is empty or DBNull.
            return GetXML(segmentNo, String.Empty, forPrint);
        }

        /// <summary>
        /// Load the given misc costs into the table
        /// </summary>
        /// <param name="dtMiscCosts"></param>
        public void SetData(DataTable dtMiscCosts)
        {
            // Handlers are detached so RowChanged neither overwrites each imported row's own
            // SegmentNo and OperationNo with the current ones nor calls MarkDirty. As a result,
            // nothing in this import marks the object dirty.
            fileOperationSucceeded = false;
            mDataTable.RowChanging -= new DataRowChangeEventHandler(mDataTable_RowChanging);
            mDataTable.RowChanged -= new DataRowChangeEventHandler(mDataTable_RowChanged);
            mDataTable.ColumnChanged -= new DataColumnChangeEventHandler(mDataTable_ColumnChanged);

            try
            {
                // Importing replaces every existing row. Rows loaded from the database are marked
                // Deleted, so the next Update removes them.
                for (int i = mDataTable.Rows.Count - 1; i >= 0; i--)
                {
                    if (mDataTable.Rows[i].RowState != DataRowState.Deleted)
                        mDataTable.Rows[i].Delete();
                }

                // Input columns use the upper-case XML names (SEGMENT, QTY, and so on); each is
                // mapped onto the database column of the same meaning.
                foreach (DataRow dr in dtMiscCosts.Rows)
                {
                    if (dr.RowState != DataRowState.Deleted)
                    {
                        DataRow newDR = mDataTable.NewRow();

                        // A missing segment falls back to the preferences default before
                        // validation; a missing operation falls back to "".
                        string segmentName = DBHelper.GetColumnValueAtRow(dr, "SEGMENT", true, preferences.DefaultSegmentNumber).ToString();
                        segmentName = ValidationHelper.MakeValidSegmentName(segmentName, true);
                        newDR["SegmentNo"] = segmentName;

                        string operationName = DBHelper.GetColumnValueAtRow(dr, "OPERATION", true, "").ToString();                        
                        operationName = ValidationHelper.MakeValidOperationName(operationName, false);                       
                        newDR["OperationNo"] = operationName;

                        newDR["EmployeeID"] = DBHelper.GetColumnValueAtRow(dr, "EMPLOYEEID", true, DBNull.Value);

                        // If the date cannot be stored in ExpenseDate, the error is swallowed and
                        // the field keeps the new row's default, so one bad date does not stop the
                        // import.
                        try 
                        {
                            newDR["ExpenseDate"] = DBHelper.GetColumnValueAtRow(dr, "DATE", true, DBNull.Value);
                        }
                        catch{}
                        
                        newDR["ChargeCode"] = DBHelper.GetColumnValueAtRow(dr, "CHARGECODE", true, DBNull.Value);
                        newDR["Quantity"] = DBHelper.GetColumnValueAtRow(dr, "QTY", true, DBNull.Value);
                        newDR["Description"] = DBHelper.GetColumnValueAtRow(dr, "DESCRIPTION", true, DBNull.Value);
                        
                        object objCost = DBHelper.GetColumnValueAtRow(dr, "COST", true, DBNull.Value);
                        if (objCost != DBNull.Value)
                        {
                            // The invariant culture makes "12.5" read as 12.5 on any machine
                            // locale. A non-numeric cost throws to the outer catch, leaving the
                            // rows added so far and the earlier deletions in place, with the flag
                            // false.
                            float costValue = Convert.ToSingle(objCost, System.Globalization.CultureInfo.InvariantCulture);
                            newDR["Cost"] = costValue;
                        }
                        else
                            newDR["Cost"] = DBNull.Value;

                        newDR["Comments"] = DBHelper.GetColumnValueAtRow(dr, "COMMENTS", true, DBNull.Value);

                        mDataTable.Rows.Add(newDR);

                        // The same CHARGECODE value is looked up again so imported codes join the
                        // charge code list.
                        object chargeCode = DBHelper.GetColumnValueAtRow(dr, "CHARGECODE", true, DBNull.Value);
                        AddRowToChargeCodeTable(chargeCode);
                    }
                }
                fileOperationSucceeded = true;
            }
            catch (Exception ex)
            {
                ExceptionWriter.WriteToDBLog(ExceptionWriter.Severity.Error,
                                           ExceptionWriter.ExceptionScope.BusinessLogic,
                                           MethodBase.GetCurrentMethod().Name, ex.Message);
            }

            // These lines sit outside the try, so the handlers are reattached even when the import
            // failed.
            mDataTable.RowChanging += new DataRowChangeEventHandler(mDataTable_RowChanging);
            mDataTable.RowChanged += new DataRowChangeEventHandler(mDataTable_RowChanged);
            mDataTable.ColumnChanged += new DataColumnChangeEventHandler(mDataTable_ColumnChanged);
        }

        /// <summary>
        /// Delete all misc costs for the given segment number
        /// </summary>
        /// <param name="strSegmentName"></param>
        public void DeleteSegment(string strSegmentName)
        {
            // Runs backwards because Remove shrinks Rows. Added rows have no database counterpart
            // and are removed outright; other rows are marked Deleted so the next Update deletes
            // them.
            for (int rc = mDataTable.Rows.Count - 1; rc >= 0; rc--)
            {
                DataRow dr = mDataTable.Rows[rc];
                if (dr.RowState != DataRowState.Deleted)
                {
                    if (dr["SegmentNo"].ToString() == strSegmentName)
                    {
                        if (dr.RowState == DataRowState.Added)
                            mDataTable.Rows.Remove(dr);
                        else
                            dr.Delete();
                    }
                }
            }
        }

        /// <summary>
        /// Same as DeleteSegment but matches both names; an empty operation name also matches rows
        /// whose OperationNo is DBNull.
        /// </summary>
        public void DeleteOperation(string strSegmentName, string strOperationName)
        {
            for (int rc = mDataTable.Rows.Count - 1; rc >= 0; rc--)
            {
                DataRow dr = mDataTable.Rows[rc];
                if (dr.RowState != DataRowState.Deleted)
                {
                    if (dr["SegmentNo"].ToString() == strSegmentName && dr["OperationNo"].ToString() == strOperationName)
                    {
                        if (dr.RowState == DataRowState.Added)
                            mDataTable.Rows.Remove(dr);
                        else
                            dr.Delete();                        
                    }
                }
            }
        }

        /// <summary>
        /// Rename the current segment to the new name. This method would be used in the
        /// context of when a segment is being renamed
        /// </summary>
        /// <param name="newSegmentName"></param>
        public void RenameCurrentSegment(string newSegmentName)
        {
            try
            {
                // Rows are edited in place and none are removed, so a forward loop is enough. Each
                // EndEdit raises the row events with a Change action, which calls MarkDirty.
                for (int rc = 0; rc < mDataTable.Rows.Count; rc++)
                {
                    DataRow dr = mDataTable.Rows[rc];
                    if (dr.RowState != DataRowState.Deleted)
                    {
                        if (dr["SegmentNo"].ToString() == CurrentSegment)
                        {
                            dr.BeginEdit();
                            dr["SegmentNo"] = newSegmentName;
                            dr.EndEdit();
                        }
                    }
                }

                // Keeps the view on the renamed segment. SetCurrentSegment also clears the current
                // operation, so for a rename from "10" to "20" the view becomes "SegmentNo = '20'
                // and OperationNo = ''".
                SetCurrentSegment(newSegmentName);
            }
            catch (Exception exp)
            {
                ExceptionWriter.WriteToDBLog(ExceptionWriter.Severity.Error,
                                            ExceptionWriter.ExceptionScope.BusinessLogic,
                                            MethodBase.GetCurrentMethod().Name, exp.Message);
                // Unlike the other methods here, which only log, this logs and rethrows wrapped,
                // so the caller must handle it; rows renamed before the failure stay renamed.
                throw new Exception("Error in renaming segment in MiscCosts", exp);
            }
        }

        public void RenameCurrentOperation(string newOperationName)
        {
            try
            {
                for (int rc = 0; rc < mDataTable.Rows.Count; rc++)
                {
                    DataRow dr = mDataTable.Rows[rc];
                    if (dr.RowState != DataRowState.Deleted)
                    {
                        if (dr["SegmentNo"].ToString() == CurrentSegment && dr["OperationNo"].ToString() == CurrentOperation)
                        {
                            dr.BeginEdit();                            
                            dr["OperationNo"] = newOperationName;
                            dr.EndEdit();
                        }
                    }
                }
                // Keeps the segment and moves the view to the renamed operation.
                SetCurrentSegmentAndOperation(CurrentSegment, newOperationName);
            }
            catch (Exception exp)
            {
                ExceptionWriter.WriteToDBLog(ExceptionWriter.Severity.Error,
                                            ExceptionWriter.ExceptionScope.BusinessLogic,
                                            MethodBase.GetCurrentMethod().Name, exp.Message);
                throw new Exception("Error in renaming operation in MiscCosts", exp);
            }
        }
        #region DB Operations
        public void RetrieveFromDB()
        {
            try
            {
                string strSQL = CreateSelectQuery();
                // A new DataAccess replaces the previous one, so any unsaved changes in the old
                // table are dropped.
                mDataAccess = new DataAccess(strDBLoc, strSQL, "");

                mDataTable = mDataAccess.DataTable;
                mDataTable.TableName = "MiscCosts";

                // Handlers stay off while rows are filled in, so loaded rows keep their stored
                // SegmentNo and OperationNo and do not mark the object dirty.
                mDataTable.RowChanging -= new DataRowChangeEventHandler(mDataTable_RowChanging);
                mDataTable.RowChanged -= new DataRowChangeEventHandler(mDataTable_RowChanged);
                mDataTable.ColumnChanged -= new DataColumnChangeEventHandler(mDataTable_ColumnChanged);

                mDataAccess.Retrieve();

                mDataTable.RowChanging += new DataRowChangeEventHandler(mDataTable_RowChanging);
                mDataTable.RowChanged += new DataRowChangeEventHandler(mDataTable_RowChanged);
                mDataTable.ColumnChanged += new DataColumnChangeEventHandler(mDataTable_ColumnChanged);
                if (mDataTable != null)
                {
                    // Adds every loaded charge code to the lookup; codes already present are
                    // skipped.
                    foreach (DataRow dr in mDataTable.Rows)
                    {
                        if (dr.RowState != DataRowState.Deleted)
                        {
                            object chargeCode = DBHelper.GetColumnValueAtRow(dr, "CHARGECODE", true, DBNull.Value);
                            AddRowToChargeCodeTable(chargeCode);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // Errors are only logged; callers have no flag from this method to see that the
                // load failed.
                ExceptionWriter.WriteToDBLog(ExceptionWriter.Severity.Error,
                                            ExceptionWriter.ExceptionScope.DataRetrieval,
                                            MethodBase.GetCurrentMethod().Name, ex.Message);
            }

        }
   
        /// <summary>
        /// Save the current datatable to the database
        /// </summary>
        public void SaveToDB()
        {
            fileOperationSucceeded = false;
            try
            {
                // Stamps the current work order id onto every live row, including rows imported or
                // added before WorkOrderID was set.
                foreach (DataRow dr in mDataTable.Rows)
                {
                    if (dr.RowState != DataRowState.Deleted)
                        dr["WOID"] = mintWorkOrderID;
                }

                mDataAccess.Update();
                
                // NOTE: it is required to get back the last inserted row id
                RetrieveFromDB();
                // RetrieveFromDB catches its own errors, so this flag turns true even if the
                // re-read after a successful Update failed.
                fileOperationSucceeded = true;
            }
            catch(Exception ex)
            {
                ExceptionWriter.WriteToDBLog(ExceptionWriter.Severity.Error,
                                            ExceptionWriter.ExceptionScope.DataAccess,
                                            MethodBase.GetCurrentMethod().Name, ex.Message);
            }

            // The reloaded table's DefaultView has no filter, so the segment and operation filter
            // is applied again; this runs even after a failed save.
            SetCurrentSegmentAndOperation(mstrCurrentSegment, mstrCurrentOperation);
        }
        public string CreateSelectQuery()
        {
            StringBuilder sb = new StringBuilder("");
            // For work order 42 this gives "... WHERE WOID = 42"; the id is an int, so no quoting
            // is needed.
            sb.Append(QUERY + mintWorkOrderID);
            return sb.ToString();
        }

        #endregion
        /// <summary>
        /// This method initializes the charge code table with one column "ChargeCode" of type string
        /// </summary>
        private void InitializeChargeCodeTable()
        {
            // Only the first call creates the table; the primary key on ChargeCode lets Rows.Find
            // look codes up by value.
            if (mChargeCodesTable == null)
            {
                mChargeCodesTable = new DataTable("CHARGECODE");
                mChargeCodesTable.Columns.Add("ChargeCode", typeof(System.String));
                mChargeCodesTable.PrimaryKey = new DataColumn [] { mChargeCodesTable.Columns[0] };
            }
        }

        /// <summary>
        /// This method is used to add the chargecode to the table
        /// </summary>
        public void AddRowToChargeCodeTable(object chargeCode)
        {
            // Skips DBNull and codes already present, so adding "A1" twice leaves one row; it does
            // nothing while the table has not been created.
            if (mChargeCodesTable != null && chargeCode != DBNull.Value && mChargeCodesTable.Rows.Find(chargeCode) == null)
                mChargeCodesTable.Rows.Add(new Object [] { chargeCode });

        }

        /// <summary>
        ///this method will load the data from charge code preferences and set this  
        /// </summary>
        public void ReadChargeCodesFromPreferences()
        {
            try
            {
                // Only the first column of each preference row is read, as the charge code.
                DataTable dt = preferences.GetChargeCodeTable();
                if (dt != null)
                {
                    foreach (DataRow dr in dt.Rows)
                    {
                        if(dr.RowState != DataRowState.Deleted)
                            AddRowToChargeCodeTable(dr[0]);
                    }
                }
            }
            catch (Exception ex)
            {
                ExceptionWriter.WriteToDBLog(ExceptionWriter.Severity.Error,
                                            ExceptionWriter.ExceptionScope.Preferences,
                                            MethodBase.GetCurrentMethod().Name, ex.Message);
            }
        }

        private void mDataTable_RowChanged(object sender, DataRowChangeEventArgs e)
        {
            DataRowAction drAction = e.Action;
            // Rows added through the filtered view land in the selected segment and operation. The
            // assignments raise further row events with a Change action, which only call MarkDirty
            // again, so they do not loop.
            if (drAction == DataRowAction.Add)
            {
                e.Row["SegmentNo"] = mstrCurrentSegment;
                e.Row["OperationNo"] = mstrCurrentOperation;
            }
            // Every row change, addition or deletion that reaches this handler marks the object
            // dirty.
            MarkDirty();
        }

        private void mDataTable_RowChanging(object sender, DataRowChangeEventArgs e)
        {
            switch (e.Action)
            {
                case DataRowAction.Change:
                case DataRowAction.Add:
                    // On Add or Change, a row that already has errors gets this generic error text
                    // in place of its own; a row without errors has its row and column errors
                    // cleared. Other actions are left untouched.
                    if (e.Row.HasErrors)
                    {
                        e.Row.RowError = MISCCOSTS_RECORD_ERR;
                    }
                    else
                    {
                        e.Row.ClearErrors();
                    }
                    break;
            }
        }

        /// <summary>
        /// Attached and detached together with the two row handlers, but its body is empty, so
        /// column edits trigger no action here.
        /// </summary>
        private void mDataTable_ColumnChanged(object sender, DataColumnChangeEventArgs e)
        {
        }

    }
}
