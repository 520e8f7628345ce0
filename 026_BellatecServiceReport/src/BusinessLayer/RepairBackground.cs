using System;
using System.Reflection;
using System.Text;
using System.Data;
using System.Xml;
using Bellatec.ServiceReport.Data;
using Bellatec.ServiceReport.Utility;

namespace Bellatec.ServiceReport.BusinessLayer
{
	/// <summary>
	/// Represents a business rule for Repair Background.
	/// </summary>
	internal class RepairBackground : BusinessBase
	{
		private string strDBLoc = RegHelper.GetDBLocation();
		private string mstrCurrentSegment = "";
        private string mstrCurrentOperation = string.Empty;

		private DataTable mDataTable = null;
		private DataAccess mDataAccess = null;
		private Preferences preferences = null; 
		private int m_nWOID; // work order number

		private bool fileOperationSucceeded; // tells whether a file operation has been succeeded

		#region Local Variables and Constants

		#region Local Exception Error Constants
		private const string ERR_SAVE_REPBKG_01	= "Error in saving Repair Background data.\n"; 
		private const string ERR_SAVE_REPBKG_02 = "WOID:";
		private const string ERR_SAVE_REPBKG_03 = " SEG: ";
		private const string ERR_SAVE_REPBKG_04 = "\n";
		private const string ERR_SAVE_REPBKG_05 = "|";

		#endregion

		#region Local Query Constants

		private const string QUERY_SELECT = "SELECT ID, WOID, " +
			"SegmentNo, CustomerComplaint, CauseOfFailure, ResultantDamage, " +
            "RepairProcessComments, OperationNo " +
			"FROM RepairBackground WHERE WOID = ";
		#endregion

		public event EventHandler CurrentSegmentChanged;
		
		protected virtual void OnCurrentSegmentChanged( )
		{
			if ( CurrentSegmentChanged != null )
			{
				CurrentSegmentChanged( this, EventArgs.Empty );
			}
		}

		#region Initialization
		public RepairBackground()
		{
			preferences = Preferences.Instance;
			RetrieveFromDB();
		}
		public RepairBackground( string strFileName )
		{
		}
		public RepairBackground(System.Data.DataSet dsRepairBGCtrl) 
		{
		}
		#endregion // Initialization

		#endregion // Local Variables and Constants


		#region Public Properties

		public int WOID
		{
			get{ return m_nWOID; }
			set{ m_nWOID = value; }
		}

		public string CurrentSegment
		{
			get{ return mstrCurrentSegment; }
		}

        public string CurrentOperation
        {
            get { return mstrCurrentOperation; }
        }

		public DataTable RepairBackgroundTable
		{
			get{ return mDataTable; }
		}

		public DataRow CurrentRow
		{
			get
			{
				// Rows are matched by SegmentNo and OperationNo, so the first live row of the
				// current segment and operation is returned.
				foreach(DataRow drRow in mDataTable.Rows)
				{
					if(drRow.RowState != DataRowState.Deleted 
						&& drRow["SegmentNo"].Equals(mstrCurrentSegment)
						&& drRow["OperationNo"].ToString() == mstrCurrentOperation)
					{
						return drRow;
					}
				}
				// When nothing matches, a new detached row is returned. It is not added to the
				// table, so values written to it are not saved.
				return mDataTable.NewRow();
			}
		}

		/// <summary>
		/// Get and Set whether any File Operation has been failed
		/// </summary>
		public bool FileOperationSucceeded
		{
			get{ return this.fileOperationSucceeded; }
			set{ this.fileOperationSucceeded = value; }
		}

        #endregion // Public Properties


        /// <summary>
		/// Sets the current segment and operation to show the current data for that segment.
		/// Also adds new row in data set if corresponding row is not there in dataset.
		/// </summary>
		/// <param name="segmentNo">Segment No</param>
		/// <param name="operationNo">Operation</param>
		public void SetCurrentSegmentAndOperation(string segmentNo, string operationNo)
	{
		try
		{
			mstrCurrentSegment = segmentNo;	
			mstrCurrentOperation = operationNo;
			// The filter is built from text, so any single quote in a segment or operation name is
			// doubled here; otherwise a name such as O'Brien would end the literal early and the
			// filter expression would fail to parse.
			mDataTable.DefaultView.RowFilter = "SegmentNo = '" + EscapeFilterValue(mstrCurrentSegment) + "' and OperationNo = '" + EscapeFilterValue(mstrCurrentOperation) + "'";
			if( mDataTable.DefaultView.Count == 0 )
			{	
				// Adding the placeholder row fires RowChanged, which calls MarkDirty. The earlier
				// dirty state is saved here so that simply viewing an empty segment does not count
				// as an unsaved change.
				bool dirtyStatus = IsDirty;
				DataRow row = mDataTable.NewRow();
				// The current segment and operation are set before this Add because the RowChanged
				// handler fills WOID, SegmentNo and OperationNo of the new row from those fields.
				mDataTable.Rows.Add(row);
				row.EndEdit();
				// The object is marked clean again only if it was clean before; an object that was
				// already dirty stays dirty.
				if(!dirtyStatus)
					this.MarkClean();
			}
			OnCurrentSegmentChanged();
		} 
		catch(Exception ex)
		{
			ExceptionWriter.WriteToDBLog(1011,3002,System.Reflection.MethodInfo.GetCurrentMethod().Name,ex.Message);
			throw(ex);
		}
    }

    /// <summary>
    /// Escapes single quotes in a value used inside a row filter literal.
    /// </summary>
    private static string EscapeFilterValue(string value)
    {
        return value == null ? null : value.Replace("'", "''");
    }

    public void SetCurrentSegment(string segmentNo)
    {
        SetCurrentSegmentAndOperation(segmentNo, string.Empty);
    }


		/// <summary>
		/// Returns the DataTable associated with this Repair Background business rule.
		/// </summary>
		public DataTable GetData()
		{
			return mDataTable;
		}

		/// <summary>
		/// Replaces the existing data in the RepairBackground DataTable with the new data.
		/// </summary>
		/// <param name="dtRepairBGCtrl">RepairBG DataTable contains the new data</param>
		public void SetData(DataTable dtRepairBGCtrl)
		{
			// Initialized the boolean variable
			this.fileOperationSucceeded = false;
			// The change handlers are detached during the import. Otherwise each added row would
			// be overwritten with the current segment and operation instead of the values read
			// from the spreadsheet.
			mDataTable.RowChanging -=new DataRowChangeEventHandler(mDataTable_RowChanging);
			mDataTable.RowChanged -=new DataRowChangeEventHandler(mDataTable_RowChanged);
		
			// Stored rows are marked Deleted and unsaved Added rows are removed. The imported rows
			// then replace the table contents as new Added rows.
			for( int i = mDataTable.Rows.Count - 1; i >= 0; i-- )
			{
				DataRow oldRow = mDataTable.Rows[i];
				if(oldRow.RowState == DataRowState.Added)
					mDataTable.Rows.Remove(oldRow);
				else if(oldRow.RowState != DataRowState.Deleted)
					oldRow.Delete();
			}

			try
			{
				foreach(DataRow dr in dtRepairBGCtrl.Rows)
				{
					if( dr.RowState != DataRowState.Deleted)
					{
					DataRow row = mDataTable.NewRow();
					// Segment Name
                    string strSegment = DBHelper.GetColumnValueAtRow(dr,"SEGMENT",true,preferences.DefaultSegmentNumber).ToString();
                    // A row with no SEGMENT value falls back to the default segment number from
                    // the preferences before the name is validated.
                    strSegment = ValidationHelper.MakeValidSegmentName(strSegment, true);     
					row["SegmentNo"] = strSegment;
                    // Operation
                    string strOperation = DBHelper.GetColumnValueAtRow(dr, "OPERATION", true, string.Empty).ToString();
                    strOperation = ValidationHelper.MakeValidOperationName(strOperation, false);
                    row["OperationNo"] = strOperation;

					// CustomerComplaint
					row["CustomerComplaint"] = DBHelper.GetColumnValueAtRow(dr,"CUSTOMERCOMPLAINT",true,System.DBNull.Value);
					// CauseOfFailure
					row["CauseOfFailure"] = DBHelper.GetColumnValueAtRow(dr,"FAILURECAUSE",true,System.DBNull.Value);
					// ResultantDamage
					row["ResultantDamage"] = DBHelper.GetColumnValueAtRow(dr,"DAMAGE",true,System.DBNull.Value);
					// RepairProcessComments
					row["RepairProcessComments"] = DBHelper.GetColumnValueAtRow(dr,"COMMENTS",true,System.DBNull.Value);
					mDataTable.Rows.Add(row);
					}
				}
				// This is set to true only after every row has been copied; an exception leaves it
				// false.
				this.fileOperationSucceeded = true;
			}
			catch(Exception ex)
			{
				ExceptionWriter.WriteToDBLog(1011,3009,System.Reflection.MethodInfo.GetCurrentMethod().Name,ex.Message);
				mDataTable.RowChanging+=new DataRowChangeEventHandler(mDataTable_RowChanging);
				mDataTable.RowChanged+=new DataRowChangeEventHandler(mDataTable_RowChanged);
				return;
			}

			mDataTable.RowChanging+=new DataRowChangeEventHandler(mDataTable_RowChanging);
			mDataTable.RowChanged+=new DataRowChangeEventHandler(mDataTable_RowChanged);
		}
		/// <summary>
		/// Deletes segment data from the table.
		/// </summary>
		/// <param name="strSegmentName">Segment name to be deleted</param>
		public void DeleteSegment(string strSegmentName)
		{
			// The loop runs backwards because Rows.Remove shifts the later indices down, and a
			// forward loop would skip the row after each removal.
			for( int i = mDataTable.Rows.Count -1; i >=0; i-- )
			{
				DataRow row = mDataTable.Rows[i];
				if(row.RowState != DataRowState.Deleted 
					&& row["SegmentNo"].ToString() == strSegmentName)
				{
					// An Added row was never stored, so it is dropped from the table. Any other
					// row is marked Deleted so that the next Update deletes it from the database.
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

        /// <summary>
        /// Deletes operation data from the table.
        /// </summary>
        /// <param name="strOperationName">Operation name to be deleted</param>
        public void DeleteOperation(string strSegmentName,string strOperationName)
        {
            for (int i = mDataTable.Rows.Count - 1; i >= 0; i--)
            {
                DataRow row = mDataTable.Rows[i];
                if (row.RowState != DataRowState.Deleted
                    && row["SegmentNo"].ToString() == strSegmentName && row["OperationNo"].ToString() == strOperationName)
                {
                    if (row.RowState == DataRowState.Added)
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

		/// <summary>
		/// Renames current segment with new segment name
		/// </summary>
		/// <param name="newSegmentName">New segment name to be applied</param>
		public void RenameCurrentSegment(string newSegmentName)
		{
			try
			{
				// A forward loop works here because renaming only edits rows and never removes
				// them.
				for( int i = 0; i < mDataTable.Rows.Count ; i++ )
				{
					DataRow row = mDataTable.Rows[i];
					if(row.RowState != DataRowState.Deleted 
						&& row["SegmentNo"].ToString() == this.CurrentSegment)
					{
						row.BeginEdit();
						// change segment name to new name
						row["SegmentNo"] = newSegmentName;
						row.EndEdit();
					}
				}
				// The filter is reapplied under the new name. SetCurrentSegment also resets the
				// current operation to empty.
				SetCurrentSegment( newSegmentName );
			}
			catch(Exception ex)
			{
				ExceptionWriter.WriteToDBLog(1011,3008,System.Reflection.MethodInfo.GetCurrentMethod().Name,ex.Message);
				throw new Exception("Error in renaming segment in Repair Background", ex );
			}
		}
        /// <summary>
        /// Renames current operation with new operation name
        /// </summary>
        /// <param name="newOperationName">New operation name to be applied</param>
        public void RenameCurrentOperation(string newOperationName)
        {
            try
            {
                for (int i = 0; i < mDataTable.Rows.Count; i++)
                {
                    DataRow row = mDataTable.Rows[i];
                    if (row.RowState != DataRowState.Deleted
                        && row["SegmentNo"].ToString() == this.CurrentSegment && row["OperationNo"].ToString() == this.CurrentOperation)
                    {
                        row.BeginEdit();
                        // change operation name
                        row["OperationNo"] = newOperationName;
                        row.EndEdit();
                    }
                }
                // The view is re-pointed at the renamed operation within the same segment.
                SetCurrentSegmentAndOperation(this.CurrentSegment, newOperationName);
            }
            catch (Exception ex)
            {
                ExceptionWriter.WriteToDBLog(1011, 3008, System.Reflection.MethodInfo.GetCurrentMethod().Name, ex.Message);
                throw new Exception("Error in renaming operation in Repair Background", ex);
            }
        }


		/// <summary>
		/// Returns an XML string of the repair background.
		/// </summary>
		/// <param name="segmentNo">The segmentNo to generate the XML for.</param>
        /// <param name="operationNo">The operationNo to generate the XML for.</param>
		/// <param name="forPrint">if set to <c>true</c> If the method is being called to print the data.</param>
		public string GetXML(string segmentNo, string operationNo, bool forPrint)
		{
			// Initialized the boolean variable
			this.fileOperationSucceeded = false;

			XmlDocument xmlRepairBg = new XmlDocument();
			// If no row matches, the result is a REPAIRBKG element with no children.
			XMLHelper.AddDocumentElement2XmlDoc(ref xmlRepairBg, "REPAIRBKG");
			try
			{
				foreach(DataRow row in mDataTable.Rows)
				{
					if( row.RowState != DataRowState.Deleted 
						&& row["SegmentNo"].ToString() == segmentNo && row["OperationNo"].ToString()==operationNo)
					{
						XMLHelper.AddElement2XmlDocumentElement(ref xmlRepairBg, "CUSTOMERCOMPLAINT", row["CustomerComplaint"].ToString());
						XMLHelper.AddElement2XmlDocumentElement(ref xmlRepairBg, "FAILURECAUSE", row["CauseOfFailure"].ToString());
						XMLHelper.AddElement2XmlDocumentElement(ref xmlRepairBg, "DAMAGE", row["ResultantDamage"].ToString());
						XMLHelper.AddElement2XmlDocumentElement(ref xmlRepairBg, "COMMENTS", row["RepairProcessComments"].ToString());
						// Only the first matching row is exported, so a duplicate segment and
						// operation pair adds nothing more.
						break;
					}
				}
				this.fileOperationSucceeded = true;
				return xmlRepairBg.OuterXml;
			}
			catch(Exception e)
			{
				ExceptionWriter.WriteToDBLog(1011,3008,System.Reflection.MethodInfo.GetCurrentMethod().Name,e.Message);
				return string.Empty;
			}
		}

        /// <summary>
        /// Returns an XML string of the repair background.
        /// </summary>
        /// <param name="segmentNo">The segmentNo to generate the XML for.</param>
        /// <param name="forPrint">if set to <c>true</c> If the method is being called to print the data.</param>
        public string GetXML(string segmentNo, bool forPrint)
        {
            return this.GetXML(segmentNo, string.Empty, forPrint);
        }

		/// <summary>
		///  Saves the Repair Background to the database. 
		/// </summary>
		public void SaveToDB()
		{
			this.fileOperationSucceeded = false;
			try
			{
				foreach(DataRow dr in mDataTable.Rows)
				{
					if( dr.RowState != DataRowState.Deleted)
					{
						// WOID is stamped on every live row just before Update because the work
						// order number can be set after the rows were added.
						dr["WOID"] = m_nWOID;
					}
				}
				mDataAccess.Update();
				this.fileOperationSucceeded = true;
				// Retrieve the Dataset from the DB after saving the data
				RetrieveFromDB();
			}
			catch(Exception e)
			{
				ExceptionWriter.WriteToDBLog(1011,3002,System.Reflection.MethodInfo.GetCurrentMethod().Name,e.Message);				
			}
            // This runs even when the save fails. It rebuilds the filter and, if needed, the
            // placeholder row on whichever table is current.
            this.SetCurrentSegmentAndOperation(mstrCurrentSegment, mstrCurrentOperation);
		}

		private string CreateSelectQuery()
	{
		StringBuilder sSql = new StringBuilder();
		// WOID is an int, so it is appended as a bare number. For example, 42 gives "... WHERE
		// WOID = 42".
		sSql.Append(QUERY_SELECT + m_nWOID);
		return sSql.ToString();
	}

	/// <summary>
	/// This retrieves the data corresponding to this work order and its segmentNumber,
	/// which will populate the the text boxes in the user interface.
	/// </summary>
	public void RetrieveFromDB()
	{
		try
		{
			string strRepairBGValuesSelect = CreateSelectQuery();
			// Fill the RepairBackground Dataset from the DB
			mDataAccess = new DataAccess( strDBLoc, strRepairBGValuesSelect ,"");
			mDataTable = mDataAccess.DataTable;
			mDataTable.TableName = "RepairBackground";
			// Removing handlers that were never attached does nothing. This keeps the table free
			// of duplicate subscriptions before loading.
			mDataTable.RowChanging -= new DataRowChangeEventHandler(mDataTable_RowChanging);
			mDataTable.RowChanged -= new DataRowChangeEventHandler(mDataTable_RowChanged);
			// Rows are loaded with the handlers detached, so fetched rows keep their stored keys
			// and do not mark the object dirty.
			mDataAccess.Retrieve();
			mDataTable.RowChanging	+= new DataRowChangeEventHandler(mDataTable_RowChanging);
			mDataTable.RowChanged	+= new DataRowChangeEventHandler(mDataTable_RowChanged);
		}
		catch(Exception e)
		{
			ExceptionWriter.WriteToDBLog(1011,3009,System.Reflection.MethodInfo.GetCurrentMethod().Name,e.Message);			
		}
	}
	
		#region Event Handling Methods

		/// <summary>
		/// Fills the key columns of newly added rows and marks the data as dirty.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void mDataTable_RowChanged(object sender, DataRowChangeEventArgs e)
		{
			DataRowAction action = e.Action;
			// Only newly added rows get their key columns filled from the current work order,
			// segment and operation. Edits keep their own keys.
			if(action == DataRowAction.Add)
			{
				e.Row["WOID"] = m_nWOID;
				e.Row["SegmentNo"] = mstrCurrentSegment;
                e.Row["OperationNo"] = mstrCurrentOperation;			
			}
			// Every add or edit of a row marks the object dirty.
			this.MarkDirty();
		}
		private void mDataTable_RowChanging(object sender, DataRowChangeEventArgs e)
		{
		}
		#endregion

	}
}
