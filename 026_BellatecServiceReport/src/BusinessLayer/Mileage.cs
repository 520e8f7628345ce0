/*
 * Holds the mileage rows of one work order in a DataTable loaded from the Mileage table and ties
 * them to a current segment and operation. The table's default view is filtered to that segment
 * and operation, and rows added while the change handlers are attached get stamped with them.
 * SetData replaces the rows from an imported table with the handlers detached, so imported segment
 * and operation values are kept. GetXML serializes the rows of one segment and operation, and
 * SaveToDB stamps the work order ID, pushes the changes through DataAccess, reloads the rows and
 * reapplies the filter. A separate table gathers the distinct charge codes from preferences and
 * from the mileage rows.
 */
using System;
using System.Xml;
using System.Text;
using System.Data;
using Bellatec.ServiceReport;
using Bellatec.ServiceReport.Utility;
using Bellatec.ServiceReport.Data;
using System.Reflection;

namespace Bellatec.ServiceReport.BusinessLayer
{
	// The Mileage class inherits from the BusinessBase class.
	internal class Mileage : BusinessBase
	{
        /// <summary>
        /// Database location read once, when the object is created; every DataAccess this instance
        /// builds uses it.
        /// </summary>
        private String strDBLoc = RegHelper.GetDBLocation();

		//const for constructing the sql query 
		const string QUERY = "SELECT ID, WOID, SegmentNo, EmployeeID, Vehicle, ExpenseDate, ChargeCode, Quantity, OperationNo From Mileage WHERE WOID = ";

		/// <summary>
		/// Text placed on a row's RowError when it already has errors as it is added or changed.
		/// </summary>
		const string MILEAGE_RECORD_ERR = "The mileage record has some errors";

		private DataTable mDataTable;
		private DataAccess mDataAccess;
		/// <summary>
		/// Used in the select query and stamped into WOID on save; setting it does not reload
		/// anything by itself.
		/// </summary>
		private int mintWorkOrderID;
        private DataTable mChargeCodesTable;
        private String mEmployeeID = "";
		private Preferences preferences;
		private string mstrCurrentSegment;
        /// <summary>
        /// Starts empty, which is also the operation value used in segment-only mode.
        /// </summary>
        private string mstrCurrentOperation = String.Empty;
       
        //////////////////
        /// File Operation Bool.
        private Boolean fileOperationSucceeded;

		// The Mileage default constructor.
		public Mileage()
		{
			// The order matters: preferences must be set before charge codes are read from them,
			// and the charge code table must exist before RetrieveFromDB adds codes to it. At this
			// point WorkOrderID is still 0, so the first load queries WOID = 0; a caller must set
			// WorkOrderID and call RetrieveFromDB again to load a real order.
			preferences = Preferences.Instance;
            InitializeChargeCodeTable();
            ReadChargeCodesFromPreferences();
			RetrieveFromDB();
		}

		
		public int WorkOrderID
		{
			get	
			{
				return mintWorkOrderID;
			}
			set
			{
				this.mintWorkOrderID = value;
			}
		}

        public String EmployeeID
        {
            get
            {
                return mEmployeeID;
            }
            set
            {
                mEmployeeID = value;
            }
        }
        
		
		public string CurrentSegment
		{
			get
			{
				return mstrCurrentSegment;
			}
        }
        public string CurrentOperation
        {
            get
            {
                return this.mstrCurrentOperation;
            }
        }
		
		public DataTable MileageTable
		{
			get
			{
				return mDataTable;
			}
		}

        public DataTable ChargeCodesTable
        {
            get
            {
                return mChargeCodesTable;
            }
        }
        /// <summary>
        ///File Operation Bool
        /// </summary>
        public Boolean FileOperationSucceeded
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

        public void SetCurrentSegmentAndOperation(string segmentNo, string operationNo)
        {
            mstrCurrentSegment = segmentNo;
            mstrCurrentOperation = operationNo;
            // Only the DefaultView is filtered; mDataTable.Rows still holds the rows of every
            // segment and operation.
            DataView dw = mDataTable.DefaultView;
            // Single quotes are doubled for the filter syntax; for example, a segment named O'B
            // becomes 'O''B'.
            dw.RowFilter = "SegmentNo = '" + EscapeFilterValue(mstrCurrentSegment) + "' and OperationNo = '" + EscapeFilterValue(mstrCurrentOperation) +"'";
        }

        private static string EscapeFilterValue(string value)
        {
            // Null passes through, and concatenating null into the filter gives an empty quoted
            // value.
            return value == null ? null : value.Replace("'", "''");
        }

        public void SetCurrentSegment(string segmentNo)
        {
            // Uses an empty operation, so the view shows only the rows stored with an empty
            // operation number.
            SetCurrentSegmentAndOperation(segmentNo, String.Empty);
        }

        
        /// <summary>
        /// Builds a MILEAGE document with one MILEAGEREC per matching live row. forPrint chooses
        /// the local date format over the standard one. On any exception it logs the error, returns
        /// an empty string and leaves FileOperationSucceeded false.
        /// </summary>
        public String GetXML(string segmentNo, string operationNo, bool forPrint)
        {
            ///////////////Initializations
            XmlDocument xmlDocument;
            XmlElement xmlElement;
            string xmlString;

            try
            {
                //////////Assign Initial value for Success
                fileOperationSucceeded = false;

                xmlDocument = new XmlDocument();
                XMLHelper.AddDocumentElement2XmlDoc(ref xmlDocument, "MILEAGE");
                foreach (DataRow dr in mDataTable.Rows)
                {
                    // Columns are compared through ToString, so a DBNull operation becomes "" and
                    // matches an operationNo of "".
                    if (dr.RowState != DataRowState.Deleted && dr["SegmentNo"].ToString()== segmentNo &&
                        dr["OperationNo"].ToString()== operationNo)
                    {
                        xmlElement = XMLHelper.AddElement2XmlDocumentElement(ref xmlDocument, "MILEAGEREC");
                        XMLHelper.AddChildElement2XmlElement(ref xmlElement, "EMPLOYEEID", dr["EmployeeID"].ToString());
                        XMLHelper.AddChildElement2XmlElement(ref xmlElement, "VEHICLE", dr["Vehicle"].ToString());
                        if (forPrint)
                        {
                            XMLHelper.AddChildElement2XmlElement(ref xmlElement, "DATE", DBHelper.FormatDateLocal(dr["ExpenseDate"]));
                        }
                        else
                        {
                            XMLHelper.AddChildElement2XmlElement(ref xmlElement, "DATE", DBHelper.FormatDate(dr["ExpenseDate"]));
                        }
                        XMLHelper.AddChildElement2XmlElement(ref xmlElement, "CHARGECODE", dr["ChargeCode"].ToString());
                        XMLHelper.AddChildElement2XmlElement(ref xmlElement, "QTY", dr["Quantity"].ToString());
                    }
                }
                ////////Assign Final value for Success
                fileOperationSucceeded = true;
                
                // InnerXml returns the markup without an XML declaration.
                xmlString = xmlDocument.InnerXml;
            }
            catch(Exception e)
            {
                /////////////////////log
                ExceptionWriter.WriteToDBLog(1018,
                    3004,
                    MethodBase.GetCurrentMethod().Name, e.Message);

                xmlString=string.Empty;
            }
            return xmlString;
        }
		
		public string GetXML(string segmentNo, bool forPrint)
		{
			// Segment-level overload that selects the rows stored with an empty operation.
			return GetXML(segmentNo, String.Empty, forPrint);
		}
		
		public void SetData(DataTable dtMileage)
		{

            //////////Assign Initial value for Success
            fileOperationSucceeded = false;

            // The handlers are detached so the RowChanged Add case does not overwrite the imported
            // segment and operation with the current ones. MarkDirty is also not called for these
            // rows.
            mDataTable.RowChanging -= new DataRowChangeEventHandler(mDataTable_RowChanging);
            mDataTable.RowChanged -= new DataRowChangeEventHandler(mDataTable_RowChanged);
            mDataTable.ColumnChanged -= new DataColumnChangeEventHandler(mDataTable_ColumnChanged);
    		try
			{
                // The loop runs backwards because Delete on an Added row removes it from the
                // collection and shifts the later indexes. Rows loaded from the database stay in
                // the table marked Deleted, so a later Update removes them.
                for (int i = mDataTable.Rows.Count - 1; i >= 0; i--)
                {
                    if (mDataTable.Rows[i].RowState != DataRowState.Deleted)
                        mDataTable.Rows[i].Delete();
                }
                DataRow row;
                String strSegmentName,strOperationName;

				foreach(DataRow dr in dtMileage.Rows)
				{
					if(dr.RowState != DataRowState.Deleted)
					{
                        row = mDataTable.NewRow();

                        // A missing segment falls back to the default segment number from
                        // preferences before it is validated.
                        strSegmentName = DBHelper.GetColumnValueAtRow(dr, "SEGMENT", true, preferences.DefaultSegmentNumber).ToString();;
                        strSegmentName = ValidationHelper.MakeValidSegmentName(strSegmentName,true);
                        row["SegmentNo"] = strSegmentName;

                        strOperationName = DBHelper.GetColumnValueAtRow(dr, "OPERATION", true, "").ToString();
                        strOperationName = ValidationHelper.MakeValidOperationName(strOperationName, false);
                        row["OperationNo"] = strOperationName;

                        row["EmployeeID"] = DBHelper.GetColumnValueAtRow(dr, "EMPLOYEEID", true, System.DBNull.Value);
						row["Vehicle"] = DBHelper.GetColumnValueAtRow(dr,"VEHICLE", true, System.DBNull.Value);

                        // A date value that cannot be stored is swallowed, leaving ExpenseDate at
                        // the new row's default while the rest of the row is still imported.
                        try
                        {
                            row["ExpenseDate"] = DBHelper.GetColumnValueAtRow(dr, "DATE", true, System.DBNull.Value);
                        }
					    catch
                        {}
						row["ChargeCode"] = DBHelper.GetColumnValueAtRow(dr, "CHARGECODE", true, System.DBNull.Value);
						row["Quantity"] = DBHelper.GetColumnValueAtRow(dr, "QTY", true, System.DBNull.Value);
					
                        mDataTable.Rows.Add(row);
                      
						// Imported charge codes are added to the code list so they can be chosen
						// later.
						AddRowToChargeCodeTable(DBHelper.GetColumnValueAtRow(dr, "CHARGECODE", true, System.DBNull.Value));
                    }				
				}

                ////////Assign Final value for Success
                fileOperationSucceeded = true;
			}
			catch(Exception e)
			{
                //////////////////////log
                ExceptionWriter.WriteToDBLog(1018,
                    3008,
                    MethodBase.GetCurrentMethod().Name, e.Message);
			}
            // The handlers are reattached after the catch block, so they are restored even when
            // the import fails part way.
            mDataTable.RowChanging +=new DataRowChangeEventHandler(mDataTable_RowChanging);
            mDataTable.RowChanged +=new DataRowChangeEventHandler(mDataTable_RowChanged);
            mDataTable.ColumnChanged +=new DataColumnChangeEventHandler(mDataTable_ColumnChanged);
		}
	
		/// <summary>
		/// Rows added since the last load are removed outright because there is nothing to delete
		/// in the database; other rows are marked Deleted so Update deletes them. The loop runs
		/// backwards because Remove shifts the later indexes.
		/// </summary>
		public void DeleteSegment(string strSegmentName)
		{
			for(int i=mDataTable.Rows.Count-1; i>=0; i--)
			{
                DataRow row = mDataTable.Rows[i];
				if(row.RowState != DataRowState.Deleted)
				{
					if(row["SegmentNo"].ToString() == strSegmentName)
					{
						if(row.RowState == DataRowState.Added)
						{
							mDataTable.Rows.Remove(row);
						}
						else
						{
							row.Delete();
						}
					}
				}
			}

        }


        /// <summary>
        /// Same removal rule as DeleteSegment, limited to one operation of the segment.
        /// </summary>
        public void DeleteOperation(string strSegmentName, string strOperationName)
        {
            for (int i = mDataTable.Rows.Count - 1; i >= 0; i--)
            {
                DataRow row = mDataTable.Rows[i];
                if (row.RowState != DataRowState.Deleted)
                {
                    if (row["SegmentNo"].ToString() == strSegmentName)
                    {
                        if (row["OperationNo"].ToString() == strOperationName)
                        {
                            if(row.RowState == DataRowState.Added)
                                mDataTable.Rows.Remove(row);
                            else
                                row.Delete();
                        }
                    }
                }
            }
        }

		/// <summary>
		/// Uses CurrentSegment as the old name. For example, with segment "1" and operation "A"
		/// current, renaming to "2" moves every live row of segment 1 to segment 2, and the view
		/// then shows segment 2 with an empty operation, because SetCurrentSegment resets the
		/// operation.
		/// </summary>
		public void RenameCurrentSegment(string newSegmentName)
		{
			try
			{
				for(int i=0; i<mDataTable.Rows.Count; i++)
				{
                    DataRow row = mDataTable.Rows[i];
                    if (row.RowState != DataRowState.Deleted)
					{
						if(row["SegmentNo"].ToString() == CurrentSegment)
						{
							row.BeginEdit();
							row["SegmentNo"] = newSegmentName;
							row.EndEdit();
						}
					}
				}
				SetCurrentSegment(newSegmentName);
			}
			catch(Exception e)
			{
                ////////////////////log
                ExceptionWriter.WriteToDBLog(1018,
                    3008,
                    MethodBase.GetCurrentMethod().Name, e.Message);

                 throw new Exception("Error in renaming segment in Mileage",e);
			}
		}

        /// <summary>
        /// Only rows in both the current segment and the current operation are renamed; the filter
        /// then follows the new operation name.
        /// </summary>
        public void RenameCurrentOperation(string newOperationName)
        {
            try
            {
                for (int i = 0; i < mDataTable.Rows.Count; i++)
                {
                    DataRow row = mDataTable.Rows[i];
                    if (row.RowState != DataRowState.Deleted)
                    {
                        if (row["SegmentNo"].ToString() == CurrentSegment && row["OperationNo"].ToString() == CurrentOperation)
                        {
                            row.BeginEdit();
                            row["OperationNo"] = newOperationName;
                            row.EndEdit();
                        }
                    }
                }
                SetCurrentSegmentAndOperation(CurrentSegment,newOperationName);
            }
            catch (Exception e)
            {
                ///////////////log
                ExceptionWriter.WriteToDBLog(1018,
                    3008,
                    MethodBase.GetCurrentMethod().Name, e.Message);

                throw new Exception("Error in renaming operation in Mileage", e);
            }
        }

		/// <summary>
		/// Each call builds a new DataAccess and replaces mDataTable with its table, so a table
		/// obtained earlier from MileageTable no longer reflects this object. The new table's view
		/// has no filter until SetCurrentSegmentAndOperation runs.
		/// </summary>
		public void RetrieveFromDB()
		{
			//instatiate dataAccess with SQL and read from DB
			try
			{
				String strQuery = CreateSelectQuery();	
				mDataAccess = new DataAccess(strDBLoc, strQuery, "");

				mDataTable = mDataAccess.DataTable;
				mDataTable.TableName = "Mileage";
                // The handlers are detached during Retrieve so loaded rows are not stamped with
                // the current segment and operation and do not mark the object dirty.
                mDataTable.RowChanging -= new DataRowChangeEventHandler(mDataTable_RowChanging);
                mDataTable.RowChanged -= new DataRowChangeEventHandler(mDataTable_RowChanged);
                mDataTable.ColumnChanged -= new DataColumnChangeEventHandler(mDataTable_ColumnChanged);

				mDataAccess.Retrieve();

                mDataTable.RowChanging += new DataRowChangeEventHandler(mDataTable_RowChanging);
                mDataTable.RowChanged += new DataRowChangeEventHandler(mDataTable_RowChanged);
                mDataTable.ColumnChanged += new DataColumnChangeEventHandler(mDataTable_ColumnChanged);
				
                if (mDataTable != null)
				{
					foreach(DataRow dr in mDataTable.Rows)
					{
						if(dr.RowState != DataRowState.Deleted)
						{
							// Charge codes found in the loaded rows are added; the code table is
							// never cleared, so codes from earlier loads remain.
							AddRowToChargeCodeTable(DBHelper.GetColumnValueAtRow(dr,"CHARGECODE",true,System.DBNull.Value));
						}
					}
				}
                
			}
			catch(Exception e)
			{
                ////////////////////log
                ExceptionWriter.WriteToDBLog(1018,
                    3009,
                    MethodBase.GetCurrentMethod().Name, e.Message);
            }
		}

		/// <summary>
		/// FileOperationSucceeded becomes true right after Update. The reload that follows catches
		/// and logs its own errors, so a failed reload does not clear the flag.
		/// </summary>
		public void SaveToDB()
		{
			fileOperationSucceeded = false;
			try
			{
                foreach (DataRow row in mDataTable.Rows)
                {
                    if (row.RowState != DataRowState.Deleted)
                    {
                        // Stamping WOID on every live row gives rows that were added before
                        // WorkOrderID was set the correct work order.
                        row["WOID"] = mintWorkOrderID;
                    }
                }

				mDataAccess.Update();
				fileOperationSucceeded = true;
	
				//retrieve the data with the updated values
				RetrieveFromDB();
			}
			catch(Exception e)
			{
                ////////////////////log
                ExceptionWriter.WriteToDBLog(1018,
                    3002,
                    MethodBase.GetCurrentMethod().Name, e.Message);
            }

            // Runs whether or not the save worked, applying the current filter to the table loaded
            // by the reload.
            SetCurrentSegmentAndOperation(this.mstrCurrentSegment, this.mstrCurrentOperation);
		}

		
		public string CreateSelectQuery()
		{
			StringBuilder sbSelectQuery = new StringBuilder("");
			// The integer ID is appended directly; for example, work order 42 gives "... WHERE
			// WOID = 42".
			sbSelectQuery.Append(QUERY + this.mintWorkOrderID);
            
			return sbSelectQuery.ToString();
		}
		
        void InitializeChargeCodeTable()
        {
            // Builds the table only once; ChargeCode is its primary key so Rows.Find can detect
            // duplicates.
            if (mChargeCodesTable == null)
            {
                mChargeCodesTable = new DataTable("CHARGECODE");
                this.mChargeCodesTable.Columns.Add("ChargeCode", typeof(string));
                mChargeCodesTable.PrimaryKey = new DataColumn[1] { mChargeCodesTable.Columns[0] };
            }

        }

        public void AddRowToChargeCodeTable(object chargeCode)
        {
            // Skips DBNull values and codes already present; for example, the inputs "A", "A" and
            // DBNull leave a single row "A".
            if (mChargeCodesTable != null && chargeCode != System.DBNull.Value && this.mChargeCodesTable.Rows.Find(chargeCode) == null)
                this.mChargeCodesTable.Rows.Add(new object[1] { chargeCode });
        }

        public void ReadChargeCodesFromPreferences()
        {
            try
            {
                // Takes the first column of the preference charge code table; errors are logged,
                // not thrown, so construction continues.
                DataTable chargeCodeData = preferences.GetChargeCodeTable();
                if (chargeCodeData != null)
                {
                    foreach (DataRow row in chargeCodeData.Rows)
                    {
                        if(row.RowState != DataRowState.Deleted)
                        AddRowToChargeCodeTable(row[0]);
                    }
                }
            }
            catch(Exception e)
            {
                //////////////log
                ExceptionWriter.WriteToDBLog(1018,
                    3007,
                    MethodBase.GetCurrentMethod().Name, e.Message);
            }
		
        }

		//***********************************************
        // MileageTable Event Handlers
        //***********************************************
        private void mDataTable_RowChanged(object sender, DataRowChangeEventArgs e)
		{
			DataRowAction action = e.Action;

            switch (action)
            {

                //Add will trigger for each individual item added to database
                //Do not refresh in this case
                case DataRowAction.Add:
                    // Rows added while the handlers are attached, that is outside SetData and
                    // RetrieveFromDB, take the current segment and operation.
                    e.Row["SegmentNo"] = mstrCurrentSegment;
                    e.Row["OperationNo"] = mstrCurrentOperation;
                    break;

            } // switch

			// Any row action, including a change or a delete, marks the object dirty.
			MarkDirty();
		}
		
		private void mDataTable_RowChanging(object sender, DataRowChangeEventArgs e)
		{			
			switch(e.Action)
			{					
				case DataRowAction.Change:
				case DataRowAction.Add:
					// When a row being added or changed already has errors, its row error is set
					// to the standard message; otherwise all of its errors are cleared.
					if(e.Row.HasErrors == true)
					{
						e.Row.RowError = MILEAGE_RECORD_ERR;
					}
					else
					{
						// Clear the error if it is fixed.
						e.Row.ClearErrors();
					}
					break;
			}
		}

		private void mDataTable_ColumnChanged(object sender, DataColumnChangeEventArgs e)
		{

		}
	}
}
