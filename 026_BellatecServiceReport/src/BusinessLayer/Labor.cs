/*
 * Keeps the labor entries of one work order in a DataTable loaded from the database, filtered by
 * segment and operation for display, and moves them in and out as XML and imported tables.
 * RetrieveFromDB loads rows for WorkOrderID, SetData replaces them from an imported table, and
 * GetXML writes one segment and operation back out. SaveToDB stamps the work order ID on the rows,
 * pushes changes through the data access object and reloads after a successful update. Row event
 * handlers stamp new rows with the current segment and operation and mark the object dirty, and
 * they are detached while loads and imports run so those rows keep their own values. A second
 * table collects the distinct labor codes seen in preferences and in loaded or imported rows.
 */
using System;
using System.Data;
using System.Data.Sql;
using System.Xml;
using System.Reflection;
using System.Windows.Forms;
using System.Globalization;

using Bellatec.ServiceReport.Utility;
using Bellatec.ServiceReport.Data;

namespace Bellatec.ServiceReport.BusinessLayer
{
    /// <summary>
    /// Derives from BusinessBase, whose MarkDirty is called from the row-change handler whenever
    /// the labor table is edited.
    /// </summary>
    internal class Labor : BusinessBase
    {
        /// <summary>
        /// Selects every labor column for one work order; CreateSelectQuery appends the ID at the
        /// end, so the string must keep ending in "WOID = ".
        /// </summary>
        private const string QUERY = "SELECT ID, WOID, SegmentNo, EmployeeID, LaborDate, OverTimeIndicator, LaborCode,StartTime"
                                     + ", EndTime, Shift, ManHours, OperationNo From Labor WHERE WOID = ";
        /// <summary>
        /// Set as the RowError of a row whose columns carry error text, in the RowChanging handler.
        /// </summary>
        private const string LABOR_RECORD_ERR = "The labor record has some errors";

        private const string LBL_OTI_REGULAR = "str-OTIREGULAR";
        private const string LBL_OTI_OVERTIME = "str-OTIOVERTIME";
        private const string LBL_OTI_PREMIUM = "str-OTIPREMIUM";

        #region Data Members
        //To store in the database
        DataTable mDataTable;
        /// <summary>
        /// Created anew by every RetrieveFromDB; SaveToDB pushes changes through whichever instance
        /// loaded the current table.
        /// </summary>
        DataAccess mDataAccess;
        /// <summary>
        /// Stays 0 until WorkOrderID is set, so the constructor's load uses WOID 0; SaveToDB writes
        /// this value into every live row.
        /// </summary>
        int mintWorkOrderID;
        /// <summary>
        /// One string column that is also the primary key, so each labor code appears once; filled
        /// from preferences and from the LaborCode of loaded or imported rows.
        /// </summary>
        DataTable mLaborCodesTable;
        Preferences preferences;

        //private members
        string mstrCurrentSegment;
        /// <summary>
        /// Cleared at the start of GetXML, SetData and SaveToDB and set only when the whole
        /// operation finishes without an exception.
        /// </summary>
        bool fileOperationSucceeded;
        /// <summary>
        /// Read once when the object is created; every RetrieveFromDB uses this location.
        /// </summary>
        string strDBLoc = RegHelper.GetDBLocation();
        string mEmployeeID = "";
        /// <summary>
        /// Starts empty while the current segment starts null; both go into the row filter and are
        /// stamped on rows added through the table.
        /// </summary>
        string mstrCurrentOperation = string.Empty;

      
        #endregion Data Members

        #region Methods and Properties

        /// <summary>
        /// Order matters: the code table must exist before preference codes are read, and both come
        /// before RetrieveFromDB, which adds the codes of loaded rows to that table.
        /// </summary>
        public Labor()
        {
            preferences = Preferences.Instance;
            InitializeLaborCodeTable();
            ReadLaborCodesFromPreferences();
            // WorkOrderID is still 0 here, so this first load reads only rows stored with WOID 0.
            RetrieveFromDB();
        }

        /// <summary>
        /// Get/Sets ID of the current work order
        /// </summary>
        public int WorkOrderID
        {
            get { return mintWorkOrderID; }
            set { mintWorkOrderID = value; }
        }

        /// <summary>
        /// Get/Sets the employeeID of the technician
        /// </summary>
        public string EmployeeID
        {
            get { return mEmployeeID; }
            set { mEmployeeID = value; }
        }

        /// <summary>
        /// Stores the segment to operate incase the user selects another segment.
        /// </summary>
        public string CurrentSegment
        {
            // Has no setter; it changes only through SetCurrentSegmentAndOperation and the methods
            // that call it.
            get { return mstrCurrentSegment; }
        }

        public string CurrentOperation
        {
            get { return mstrCurrentOperation; }
        }

        /// <summary>
        /// Table which holds the labor details
        /// </summary>
        public DataTable LaborTable
        {
            // Only the DefaultView is filtered; Rows still holds every row of the work order,
            // including Deleted ones.
            get { return mDataTable; }
        }

        /// <summary>
        /// Table which holds the labor code details
        /// </summary>
        public DataTable LaborCodesTable
        {
            get { return mLaborCodesTable; }
        }

        public bool FileOperationSucceeded
        {
            get { return fileOperationSucceeded; }
            set { fileOperationSucceeded = value; }
        }

        /// <summary>
        /// Method to Set the segment number and filter to current segment 
        /// </summary>
        /// <param name="segmentNo"></param>
        public void SetCurrentSegmentAndOperation(string segmentNo, string operationNo)
        {
            // A null segment is concatenated as empty text, so the filter then matches SegmentNo =
            // ''.
            mstrCurrentSegment = segmentNo;
            mstrCurrentOperation = operationNo;

            // Example: segment "2" and operation "10" give the filter SegmentNo = '2' and
            // OperationNo = '10'; both values are placed between single quotes unchanged.
            mDataTable.DefaultView.RowFilter =
                "SegmentNo = '" + mstrCurrentSegment + "' and OperationNo = '" + mstrCurrentOperation + "'";
        }

        public void SetCurrentSegment(string segmentNo)
        {
            // Passes an empty operation, so afterwards the view shows only rows of that segment
            // whose OperationNo is the empty string.
            SetCurrentSegmentAndOperation(segmentNo, string.Empty);
        }

        public string GetXML(string segmentNo, string operationNo, bool forPrint)
        {
            try
            {
                // Stays false if anything below throws, which callers can read through
                // FileOperationSucceeded.
                fileOperationSucceeded = false;
                // Create document
                XmlDocument laborDetails = new XmlDocument();
                XMLHelper.AddDocumentElement2XmlDoc(ref laborDetails, "LABORDETAILS");
                string strdate = string.Empty;

                // Walks Rows rather than the filtered view, so the output depends only on the
                // arguments and not on the segment being shown; Deleted rows are skipped because
                // reading their current values throws.
                foreach (DataRow labordetailsrow in mDataTable.Rows)
                {
                    if (labordetailsrow.RowState != DataRowState.Deleted 
                        &&
                        labordetailsrow["SegmentNo"].ToString() == segmentNo
                        && labordetailsrow["OperationNo"].ToString() == operationNo )
                    {
                        XmlElement strlabordetailsrow =
                            XMLHelper.AddElement2XmlDocumentElement(ref laborDetails, "LABORDETAILSREC");

                        XMLHelper.AddChildElement2XmlElement(ref strlabordetailsrow, 
                            "EMPLOYEEID", labordetailsrow["EmployeeID"].ToString());
                        
                        // forPrint chooses the DBHelper formatters with a Local suffix for the
                        // date, times and man hours; otherwise the plain formatters are used, so
                        // the same row can give different text in the two modes.
                        if (forPrint)
                        {
                            strdate = DBHelper.FormatDateLocal(labordetailsrow["LaborDate"]);
                            XMLHelper.AddChildElement2XmlElement(ref strlabordetailsrow, 
                                "DATE", strdate);
                        }
                        else
                        {
                            strdate = DBHelper.FormatDate(labordetailsrow["LaborDate"]);
                            XMLHelper.AddChildElement2XmlElement(ref strlabordetailsrow,
                                "DATE", strdate);
                        }
                        //get the overtimeindicator 
                        XMLHelper.AddChildElement2XmlElement(ref strlabordetailsrow, 
                            "OVERTIMEINDICATOR", labordetailsrow["OvertimeIndicator"].ToString());

                        XMLHelper.AddChildElement2XmlElement(ref strlabordetailsrow, 
                            "LABORCODE", labordetailsrow["LaborCode"].ToString());

                        if (forPrint)
                        {
                            string strStartTime;
                            string strEndTime;
                            strStartTime = DBHelper.FormatTimeLocal(labordetailsrow["StartTime"]);
                            XMLHelper.AddChildElement2XmlElement(ref strlabordetailsrow, 
                                "STARTTIME", strStartTime);

                            strEndTime = DBHelper.FormatTimeLocal(labordetailsrow["EndTime"]);
                            XMLHelper.AddChildElement2XmlElement(ref strlabordetailsrow, 
                                "ENDTIME", strEndTime);

                            string strManHours;
                            strManHours = DBHelper.FormatFloatLocal(labordetailsrow["ManHours"]);
                            XMLHelper.AddChildElement2XmlElement(ref strlabordetailsrow, 
                                "MANHOURS", strManHours);
                        }
                        else
                        {
                            string strStartTime;
                            string strEndTime;
                            strStartTime = DBHelper.FormatTime(labordetailsrow["StartTime"]);
                            XMLHelper.AddChildElement2XmlElement(ref strlabordetailsrow, 
                                "STARTTIME", strStartTime);

                            strEndTime = DBHelper.FormatTime(labordetailsrow["EndTime"]);
                            XMLHelper.AddChildElement2XmlElement(ref strlabordetailsrow, 
                                "ENDTIME", strEndTime);

                            string strManHours;
                            strManHours = DBHelper.FormatFloat(labordetailsrow["ManHours"]);
                            XMLHelper.AddChildElement2XmlElement(ref strlabordetailsrow, 
                                "MANHOURS", strManHours);
                        }

                        XMLHelper.AddChildElement2XmlElement(ref strlabordetailsrow, 
                            "SHIFT", labordetailsrow["Shift"].ToString());

                    }
                }
                // A call that matches no rows still succeeds and returns a document with no
                // LABORDETAILSREC records.
                fileOperationSucceeded = true;
                return laborDetails.InnerXml;
            }
            catch (Exception exp)
            {
                ExceptionWriter.WriteToDBLog(
                    Modules.BUSINESS_LAYER,
                    ErrorLevel.XML_ERROR,
                    MethodBase.GetCurrentMethod().Name,
                    exp.Message);

                // On failure the error is logged and an empty string comes back instead of partial
                // XML.
                return string.Empty;
            }
        }  //end of getxml()

        public string GetXML(string segmentNo, bool forPrint)
        {
            // Uses an empty operation, so only rows whose OperationNo is the empty string are
            // written.
            return GetXML(segmentNo, string.Empty, forPrint);
        }

        /// <summary>
        /// Set Labor table data
        /// </summary>
        /// <param name="dtLabor"></param>
        public void SetData(DataTable dtLabor)
        {
            // The row handlers are detached for the import so that RowChanged neither overwrites
            // each imported row's SegmentNo and OperationNo with the current ones nor calls
            // MarkDirty for it.
            fileOperationSucceeded = false;

            //------------
            mDataTable.RowChanging -= new DataRowChangeEventHandler(mDataTable_RowChanging);
            mDataTable.RowChanged -= new DataRowChangeEventHandler(mDataTable_RowChanged);
            mDataTable.ColumnChanged -= new DataColumnChangeEventHandler(mDataTable_ColumnChanged);

            // Runs before the try block, so the old rows are removed or marked deleted even if
            // the import fails partway.
            for (int i = mDataTable.Rows.Count - 1; i >= 0; i--)
            {
                if (mDataTable.Rows[i].RowState != DataRowState.Deleted)
                {
                    mDataTable.Rows[i].Delete();
                }
            }

            try 
            {
                
                DataRow newLaborRow;

                // Deleted rows of the source table are skipped; every other row becomes one new
                // labor row.
                foreach (DataRow dr in dtLabor.Rows)
                {
                    if (dr.RowState != DataRowState.Deleted)
                    {
                        newLaborRow = mDataTable.NewRow();

                        //get the segmentname and validate it
                        string strSegName =
                            DBHelper.GetColumnValueAtRow(dr, "SEGMENT", true, preferences.DefaultSegmentNumber).ToString();
                        // A missing SEGMENT value falls back to the preferences' default segment
                        // number before being made valid; OPERATION falls back to an empty string.
                        strSegName = ValidationHelper.MakeValidSegmentName(strSegName, true);
                        newLaborRow["SegmentNo"] = strSegName;

                        //get the operation name and validate it
                        string strOperationName =
                            DBHelper.GetColumnValueAtRow(dr, "OPERATION", true, "").ToString();
                        strOperationName = ValidationHelper.MakeValidOperationName(strOperationName, false);
                        newLaborRow["OperationNo"] = strOperationName;

                        // EmployeeID, overtime indicator, labor code and shift fall back to DBNull
                        // when absent; the overtime indicator is then turned into text, so DBNull
                        // becomes an empty string.
                        newLaborRow["EmployeeID"] = DBHelper.GetColumnValueAtRow(dr, "EMPLOYEEID", true, System.DBNull.Value);

                        // A DATE that cannot be stored in the LaborDate column makes the
                        // assignment throw; the catch puts in today's date instead of ending the
                        // import.
                        try //set today by default if the value is blank
                        { 
                                newLaborRow["LaborDate"] = DBHelper.GetColumnValueAtRow(dr, "DATE", true, DateTime.Today); 
                        }
                        catch (Exception) {newLaborRow["LaborDate"] = DateTime.Today;}

                        newLaborRow["OvertimeIndicator"] =
                            DBHelper.GetColumnValueAtRow(dr, "OVERTIMEINDICATOR",
                            true, System.DBNull.Value).ToString();
                        newLaborRow["LaborCode"] =
                            DBHelper.GetColumnValueAtRow(dr, "LABORCODE", true, System.DBNull.Value);

                        newLaborRow["Shift"] =
                            DBHelper.GetColumnValueAtRow(dr, "SHIFT", true, System.DBNull.Value);

                        newLaborRow["StartTime"] =
                            DBHelper.GetColumnValueAtRow(dr, "STARTTIME", true, DateTime.Today);
                        // The default covers a missing column, and this check also replaces a
                        // DBNull value with today's date, so the import leaves neither StartTime
                        // nor EndTime as DBNull.
                        if (newLaborRow["StartTime"] == DBNull.Value)
                        {
                            newLaborRow["StartTime"] = DateTime.Today;
                        }

                        newLaborRow["EndTime"] =
                            DBHelper.GetColumnValueAtRow(dr, "ENDTIME", true, DateTime.Today);
                        if (newLaborRow["EndTime"] == DBNull.Value)
                        {
                            newLaborRow["EndTime"] = DateTime.Today;
                        }

                        // ManHours stays DBNull when absent; otherwise it is converted to float.
                        object objManHours = DBHelper.GetColumnValueAtRow(dr, "MANHOURS", true, System.DBNull.Value);
                        if (objManHours != System.DBNull.Value)
                        {
                            //the decimal symbol is ( . ), so the invariant culture is used to convert
                            //the string that represents man hours to the ManHours value.
                            float fManHours;
                            // Example: the text "7.5" becomes 7.5 whatever the machine's culture;
                            // a value that cannot be converted throws and ends the import.
                            fManHours = Convert.ToSingle(objManHours, System.Globalization.CultureInfo.InvariantCulture);
                            newLaborRow["ManHours"] = fManHours;

                        }
                        else
                        {
                            newLaborRow["ManHours"] = System.DBNull.Value;
                        }

                        // Added while the handlers are detached, so the row keeps the segment and
                        // operation set above.
                        mDataTable.Rows.Add(newLaborRow);

                        // Each imported labor code is also offered to the code table, which
                        // ignores DBNull and codes already present.
                        AddRowToLaborCodeTable(DBHelper.GetColumnValueAtRow(dr, "LABORCODE", true, System.DBNull.Value));
                    
                    }
                }//end of foreach 
                // Reached only if every row imported; an exception stops the loop with the earlier
                // rows already added and the old rows already deleted.
                fileOperationSucceeded = true;
            } 
            catch (Exception Ex)
            {
                // The error is logged, not rethrown; the handlers are reattached after this either
                // way, so later edits are stamped and marked dirty again.
                ExceptionWriter.WriteToDBLog(
                    Modules.BUSINESS_LAYER,
                    ErrorLevel.DATA_ERROR,
                    MethodBase.GetCurrentMethod().Name,
                    Ex.Message);
            }
            //---
            mDataTable.RowChanging += new DataRowChangeEventHandler(mDataTable_RowChanging);
            mDataTable.RowChanged += new DataRowChangeEventHandler(mDataTable_RowChanged);
            mDataTable.ColumnChanged += new DataColumnChangeEventHandler(mDataTable_ColumnChanged);

        }//end of setdata() 

        /// <summary>
        /// Removes every live row of the segment across all of its operations.
        /// </summary>
        public void DeleteSegment(string strSegmentName)
        {
            // Runs from the last row down because Remove shrinks the collection; walking forward
            // would skip the row after each removed one.
            for (int i = mDataTable.Rows.Count - 1; i >= 0; i--)
            {
                DataRow dr = mDataTable.Rows[i];

                if (dr.RowState != DataRowState.Deleted && dr["SegmentNo"].ToString() == strSegmentName)
                {
                    // An Added row has never been saved, so it is dropped outright; any other row
                    // is only marked Deleted so the deletion stays among the table's pending
                    // changes for the next save.
                    if (dr.RowState == DataRowState.Added)
                    {
                        mDataTable.Rows.Remove(dr);
                    }
                    else
                    {
                        dr.Delete();
                    }
                }
            }
        }

        /// <summary>
        /// Same as DeleteSegment but limited to rows whose segment and operation both match.
        /// </summary>
        public void DeleteOperation(string strSegmentName, string strOperationName)
        {
            for (int i = mDataTable.Rows.Count - 1; i >= 0; i--)
            {
                DataRow dr = mDataTable.Rows[i];

                if (dr.RowState != DataRowState.Deleted 
                    && dr["SegmentNo"].ToString() == strSegmentName
                    && dr["OperationNo"].ToString() == strOperationName)
                {
                    if (dr.RowState == DataRowState.Added)
                    {
                        mDataTable.Rows.Remove(dr);
                    }
                    else
                    {
                        dr.Delete();
                    }
                }
            }
        }

        /// <summary>
        /// Moves every live row of the current segment, whatever its operation, to the new name;
        /// each edit fires the row handlers, so the object is marked dirty.
        /// </summary>
        public void RenameCurrentSegment(string newSegmentName)
        {
            try
            {
                for (int i = 0; i < mDataTable.Rows.Count; i++)
                {
                    DataRow dr = mDataTable.Rows[i];

                    if (dr.RowState != DataRowState.Deleted && dr["SegmentNo"].ToString() == CurrentSegment)
                    {
                        dr.BeginEdit();
                        dr["SegmentNo"] = newSegmentName;
                        dr.EndEdit();
                    }
                }
                // The filter then points at the renamed segment with an empty operation, so the
                // operation that was current is no longer selected.
                SetCurrentSegment(newSegmentName);
            }
            catch (Exception Ex) 
            { 
                ExceptionWriter.WriteToDBLog(
                    Modules.BUSINESS_LAYER,
                    ErrorLevel.ERROR,
                    MethodBase.GetCurrentMethod().Name,
                    Ex.Message);
                // Unlike the load and save methods, a failure here is both logged and rethrown,
                // with the original exception kept as the inner exception.
                throw new Exception("Error in renaming segment in Labor",Ex);
            }
        }

        /// <summary>
        /// Renames only rows of the current segment whose operation is the current one, then keeps
        /// the same segment selected with the new operation.
        /// </summary>
        public void RenameCurrentOperation(string newOperationName)
        {
            try
            {
                for (int i = 0; i < mDataTable.Rows.Count; i++)
                {
                    DataRow dr = mDataTable.Rows[i];

                    if ( dr.RowState != DataRowState.Deleted 
                         && dr["SegmentNo"].ToString() == CurrentSegment 
                         && dr["OperationNo"].ToString() == CurrentOperation)
                    {
                        dr.BeginEdit();
                        dr["OperationNo"] = newOperationName;
                        dr.EndEdit();
                    }
                }
                SetCurrentSegmentAndOperation(CurrentSegment, newOperationName);
            }
            catch (Exception Ex)
            {
                ExceptionWriter.WriteToDBLog(
                    Modules.BUSINESS_LAYER,
                    ErrorLevel.ERROR,
                    MethodBase.GetCurrentMethod().Name,
                    Ex.Message);
                throw new Exception("Error in renaming operation in Labor", Ex);
            }
        }

        public void RetrieveFromDB()
        {
            try
            {
                string selectquery = CreateSelectQuery();
                // A new data access object is built on each call and its table replaces
                // mDataTable; SaveToDB reapplies the segment filter after calling this.
                mDataAccess = new DataAccess(strDBLoc, selectquery, "");

                mDataTable = mDataAccess.DataTable;
                mDataTable.TableName = "Labor";

                // Handlers are removed while Retrieve fills the table so loaded rows are neither
                // restamped with the current segment and operation nor mark the object dirty;
                // removing a handler that is not attached has no effect.
                mDataTable.RowChanging -= new DataRowChangeEventHandler(mDataTable_RowChanging);
                mDataTable.RowChanged -= new DataRowChangeEventHandler(mDataTable_RowChanged);
                mDataTable.ColumnChanged -= new DataColumnChangeEventHandler(mDataTable_ColumnChanged);

                mDataAccess.Retrieve();

                mDataTable.RowChanging += new DataRowChangeEventHandler(mDataTable_RowChanging);
                mDataTable.RowChanged += new DataRowChangeEventHandler(mDataTable_RowChanged);
                mDataTable.ColumnChanged += new DataColumnChangeEventHandler(mDataTable_ColumnChanged);

                //Get the list of labor codes from the table
                if (mDataTable != null)
                {
                    // Every labor code in the loaded rows is added to the code table, after the
                    // ones read from preferences.
                    foreach (DataRow dr in mDataTable.Rows)
                    {
                        if (dr.RowState != DataRowState.Deleted)
                        {
                            AddRowToLaborCodeTable(DBHelper.GetColumnValueAtRow(dr, "LABORCODE", true, System.DBNull.Value));
                        }
                    }
                }

            }
            catch (Exception Ex)
            {
                // Load errors are logged and not rethrown.
                ExceptionWriter.WriteToDBLog(
                    Modules.BUSINESS_LAYER,
                    ErrorLevel.DATA_ERROR,
                    MethodBase.GetCurrentMethod().Name,
                    Ex.Message);
            }
        }

        public void SaveToDB()
        {
            fileOperationSucceeded = false;
            try
            {
                // Every live row, including rows imported or loaded under another work order ID,
                // is stamped with the current WorkOrderID before saving; Deleted rows cannot be
                // written to and are skipped.
                foreach (DataRow dr in mDataTable.Rows)
                {
                    if (dr.RowState != DataRowState.Deleted)
                    {
                        dr["WOID"] = mintWorkOrderID;
                    }
                }

                // If Update throws, the reload is skipped and FileOperationSucceeded stays false.
                mDataAccess.Update();
                fileOperationSucceeded = true;
                // Refresh the table,so that we are not left with extra columns used in preferences
                RetrieveFromDB();
            }
            catch (Exception Ex)
            {
                ExceptionWriter.WriteToDBLog(
                    Modules.BUSINESS_LAYER,
                    ErrorLevel.SAVE_ERROR,
                    MethodBase.GetCurrentMethod().Name,
                    Ex.Message);
            }
            // Runs after success or failure and puts the segment and operation filter back on the
            // view of the table the reload produced.
            SetCurrentSegmentAndOperation(mstrCurrentSegment, mstrCurrentOperation);
        }

        /// <summary>
        /// Creates the select query for the labor rows of the current work order
        /// </summary>
        public string CreateSelectQuery()
        {
            // Example: with WorkOrderID 42 the query ends in "WHERE WOID = 42"; with the default 0
            // it selects rows stored under WOID 0.
            string strQuery = QUERY + mintWorkOrderID;
            return strQuery;
        }

        /// <summary>
        /// Initialize the LaborCodeTable
        /// </summary>
        private void InitializeLaborCodeTable()
        {
            // Builds the table only once; later calls keep the existing codes.
            if (mLaborCodesTable == null)
            {
                mLaborCodesTable = new DataTable("LABORCODE");
                mLaborCodesTable.Columns.Add("LaborCode", typeof(string));
                // The primary key lets AddRowToLaborCodeTable look codes up with Rows.Find and
                // keeps each code unique.
                mLaborCodesTable.PrimaryKey = new DataColumn[1] { mLaborCodesTable.Columns[0] };
            }
        }

        /// <summary>
        /// Adds a new row to the Labor Code table
        /// </summary>
        /// <param name="laborCode"></param>
        public void AddRowToLaborCodeTable(object laborCode) 
        {
            try
            {
                // Adds a code only if it is not DBNull and not already present; Find ignores case
                // by default, so "AB" is not added after "ab". Errors are logged and the code is
                // skipped.
                if (mLaborCodesTable != null && laborCode != DBNull.Value && mLaborCodesTable.Rows.Find(laborCode) == null)
                {
                    mLaborCodesTable.Rows.Add(new  object[1] {laborCode} );
                }
            }
            catch (Exception Ex)
            {
                ExceptionWriter.WriteToDBLog(
                    Modules.BUSINESS_LAYER,
                    ErrorLevel.READ_ERROR,
                    MethodBase.GetCurrentMethod().Name,
                    Ex.Message);
            }
        }//end of AddRowToLaborCodeTable()

        /// <summary>
        /// Read The Labor Codes from preferences
        /// </summary>
        public void ReadLaborCodesFromPreferences() 
        {
            try
            {
                // Takes the first column of each live row of the preferences' labor code table; a
                // null table adds nothing.
                DataTable dtLaborCode = preferences.GetLaborCodeTable();

                if (dtLaborCode != null)
                {
                    foreach (DataRow dr in dtLaborCode.Rows)
                    {
                        if (dr.RowState != DataRowState.Deleted)
                        {
                            AddRowToLaborCodeTable(dr[0]);
                        }
                    }
                }
            }
            catch (Exception Ex)
            {
                ExceptionWriter.WriteToDBLog(
                    Modules.BUSINESS_LAYER,
                    ErrorLevel.READ_ERROR,
                    MethodBase.GetCurrentMethod().Name,
                    Ex.Message);
            }
        }//end of ReadLaborCodesFromPreferences()

        /// <summary>
        /// On Add, the new row is put into the segment and operation currently selected, so a row
        /// entered while the view is filtered stays visible in it; every row change marks the
        /// object dirty.
        /// </summary>
        private void mDataTable_RowChanged(object sender, DataRowChangeEventArgs e)
        {
            DataRowAction action = e.Action;
            if (action == DataRowAction.Add)
            {
                e.Row["SegmentNo"] = mstrCurrentSegment;
                e.Row["OperationNo"] = mstrCurrentOperation;
            }
            this.MarkDirty();
        }

        /// <summary>
        /// For added or changed rows that report errors, a row whose columns carry error text gets
        /// the general labor error message; if no column has text, all errors on the row are
        /// cleared.
        /// </summary>
        private void mDataTable_RowChanging(object sender, DataRowChangeEventArgs e)
        {
            switch (e.Action)
            {
                case DataRowAction.Change: case DataRowAction.Add:
                {
                    if (e.Row.HasErrors)
                    {
                        DataColumn[] DCArray = e.Row.GetColumnsInError();
                        bool errorarised = false;
                        for (int i = 0; i < DCArray.Length; i++)
                        {
                            if ((e.Row.GetColumnError(DCArray[i])).Length > 0)
                            {   
                                errorarised = true;
                            }
                        }
                        if (errorarised)
                        {
                            e.Row.RowError = LABOR_RECORD_ERR;
                        }
                        else
                        {
                            e.Row.ClearErrors();
                        }
                    }
                    break;
                }
            }//end of switch
        }

        private void mDataTable_ColumnChanged(object sender, DataColumnChangeEventArgs e)
        {
        }

        //not used
        //set the manhours
        private void SetManHours(DataRow dr)
        {
            //check whether end time and start times are valid
            if (dr["EndTime"] != System.DBNull.Value && dr["StartTime"] != System.DBNull.Value)
            { 
                //calcuate the manhours 
                DateTime endTime = (DateTime)dr["EndTime"];
                DateTime startTime = (DateTime)dr["StartTime"];

                dr["ManHours"] = (endTime - startTime).TotalHours;
            }
            else
            {
                dr["ManHours"] = System.DBNull.Value;
            }

        }

        private bool IsValidTime(DataRow dr)
        {
            bool bValidTime = true;
            if (dr["StartTime"] != System.DBNull.Value && dr["EndTime"] != System.DBNull.Value)
            {
                bValidTime = ((DateTime) dr["StartTime"] <= (DateTime) dr["EndTime"]);
            }
            return bValidTime;
        }

        private bool IsValidManHour(DataRow dr)
        {
            if (dr["ManHours"] == System.DBNull.Value || dr["ManHours"].ToString().Length == 0) return true;
            double manHour = System.Convert.ToDouble(dr["ManHours"]);
            if (manHour >= 0 && manHour < 24) return true;
            return false;
        }
        #endregion Methods and Properties
    }//end of class Labor
}//end of namespace Bellatec.ServiceReport.BusinessLayer
