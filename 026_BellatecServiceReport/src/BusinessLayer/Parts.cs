using System;
using System.Data;
using System.Text;
using System.Xml;
using System.Collections;
using System.Windows.Forms;
using System.Reflection;
using System.Globalization;

using Bellatec.ServiceReport.Data;
using Bellatec.ServiceReport.Utility;

namespace Bellatec.ServiceReport.BusinessLayer
{
    /// <summary>
    /// Handles the Parts tab for all its functionality
    /// </summary>
    internal class Parts: BusinessBase
	{
		#region Private Member Variables

		private DataSet m_dsOrderAndParts = null;
		private DataTable mOrderTable = null;
		private DataTable mPartsTable = null;
		private DataRelation mOrderPartsRelation = null;
		private DataAccess mOrdersAccess;
		private DataAccess mPartsAccess;
        private Utility.Preferences preferences;

		#endregion Private Member Variables

		#region Events

		public event System.EventHandler CurrentSegmentChanged;

		protected virtual void OnCurrentSegmentChanged() 
		{
			if( CurrentSegmentChanged != null ) 
			{
				CurrentSegmentChanged(this, EventArgs.Empty);
			}
		}

		#endregion Events

		#region Public Member Variables
		private string strDBLoc	= RegHelper.GetDBLocation();
        private int m_nWOID		= -1;
		private string m_strCurrentSegment = "";
		#endregion Public Member Variables

		/// <summary>
		/// Constructor, default
		/// </summary>
		public Parts() 
		{
            preferences = Utility.Preferences.Instance;
            RetrieveFromDB();
		}

		#region Properties

		/// <summary>
		/// Gets/Sets WOID for which the Parts are handled
		/// </summary>
		public int WOID 
		{
			get 
			{
				return m_nWOID;
			}
			set
			{
				m_nWOID = value;
			}
		}

		/// <summary>
		/// Gets/Sets the current segment on the UI
		/// </summary>
		// Have to take more care when saving due to segment changes
		public string CurrentSegment
		{
			get
			{
				return m_strCurrentSegment;	
			}
			set 
			{
				m_strCurrentSegment = value;
				// Filter shown based on new segment
				mOrderTable.DefaultView.RowFilter = "SegmentNo = '" + m_strCurrentSegment + "'";
                OnCurrentSegmentChanged();
			}
		}

		/// <summary>
		/// Gets the whole dataset to which the parts and parts details belongs
		/// </summary>
		public DataSet PartsData
		{
			get
			{
				return m_dsOrderAndParts;
			}
		}

		/// <summary>
		/// Gets the table containing information present at the Parts sub-tab in the Parts section
		/// </summary>
		public DataTable PartsTable
		{
			get
			{
				return mOrderTable;
			}
		}

		/// <summary>
		/// Gets the table containing information present at the Details sub-tab(MTS) in the Parts section
		/// </summary>
		public DataTable DetailsTable
		{
			get
			{
				return mPartsTable;
			}
		}

        public DataRelation PartsDetailRelation
        {
            get
            {
                return mOrderPartsRelation;
            }
        }

        private bool fileOperationSucceeded;

        public bool FileOperationSucceeded
        {
            get
            {
                return fileOperationSucceeded;
            }
            set
            {
                this.fileOperationSucceeded = value;
            }
        }

        #endregion Properties

        /// <summary>
        /// Delete all the rows whose segment no = parameter passed
        /// </summary>
        /// <param name="strSegmentName"></param>
        public void DeleteSegment( string strSegmentName )
        {
            // The loop runs backwards because Rows.Remove shifts later rows down. Added rows have
            // never been saved, so they are dropped outright. Other rows are marked deleted so the
            // next save removes them from the database.
            for (int ctr = mOrderTable.Rows.Count - 1; ctr >= 0; ctr--)
            {
                DataRow row = mOrderTable.Rows[ctr];

                if (row.RowState != DataRowState.Deleted &&
                    row["SegmentNo"].ToString() == strSegmentName)
                {
                    if (row.RowState == DataRowState.Added)
                        mOrderTable.Rows.Remove(row);
                    else
                        row.Delete();
                }
            }
        }

        /// <summary>
        /// Rename all the rows to be in the new segment
        /// </summary>
        /// <param name="newSegmentName"></param>
		public void RenameCurrentSegment(string newSegmentName) 
		{
            try
            {
                for (int ctr = 0; ctr < mOrderTable.Rows.Count; ctr++)
                {
                    DataRow row = mOrderTable.Rows[ctr];

                    // Rows already marked deleted are skipped because reading their values throws.
                    if (row.RowState != DataRowState.Deleted &&
                        row["SegmentNo"].ToString() == CurrentSegment )
                    {
                        row.BeginEdit();
                        row["SegmentNo"] = newSegmentName;
                        row.EndEdit();
                    }
                }

                // This goes through the property so the view filter follows the renamed rows and
                // listeners are told.
                CurrentSegment = newSegmentName;
            }
            catch (Exception ex)
            {
                ExceptionWriter.WriteToDBLog(ExceptionWriter.Modules.ServiceReport, ExceptionWriter.ProductAreas.Parts, MethodBase.GetCurrentMethod().Name, ex.Message);
                throw new System.Exception("Error in renaming segment in Parts", ex);
            }
		}

        /// <summary>
        /// Gets the XML representing the data in the parts tab. For every part order in the
        /// segment, a PARTORDERREC node is created with its attributes. The childnodes
        /// PART holds part number, quantity, smcs, note, part name, group id and name
        /// </summary>
        /// <param name="segmentNo">segment for which Parts tab xml to be generated</param>
        /// <param name="forPrint">Whether to design XML for print</param>
        /// <returns>XML string</returns>
        public string GetXML(string segmentNo, bool forPrint)
		{
            // On any failure the result is an empty string and FileOperationSucceeded stays false.
            // Callers must check the flag, because an empty segment also gives a valid document
            // with no records.
            fileOperationSucceeded = false;
			try 
			{
				XmlDocument xmlDoc = new XmlDocument();
				XMLHelper.AddDocumentElement2XmlDoc(ref xmlDoc, "PARTORDERRECS");
				 
				foreach (DataRow parRow in PartsTable.Rows)
				{
                    if(parRow.RowState != DataRowState.Deleted && parRow["SegmentNo"].ToString() == segmentNo)
                    {
                        XmlElement xmlElem = XMLHelper.AddElement2XmlDocumentElement(ref xmlDoc, "PARTORDERREC");
                        XMLHelper.AddChildElement2XmlElement(ref xmlElem, "ORDERID", parRow["OrderID"].ToString());
                        XMLHelper.AddChildElement2XmlElement(ref xmlElem, "WORKORDER", parRow["WOCustomerNo"].ToString());
                        XMLHelper.AddChildElement2XmlElement(ref xmlElem, "OPERATION", parRow["Operation"].ToString());
                        XMLHelper.AddChildElement2XmlElement(ref xmlElem, "ADDNOTES", parRow["AdditionalNotes"].ToString());
					
                        DataRow [] childRows = parRow.GetChildRows( mOrderPartsRelation );
                        foreach ( DataRow partsRow in childRows )
                        {
                            if( partsRow.RowState != DataRowState.Deleted ) 
                            {
                                XmlElement childElem = XMLHelper.AddChildElement2XmlElement(ref xmlElem, "PART");
                                XMLHelper.AddChildElement2XmlElement(ref childElem, "PARTNUMBER", partsRow["PartNo"].ToString());
                                
                                
                                // The print form uses local number formatting. The saved form must
                                // stay readable by SetData, which parses QUANTITY with the
                                // invariant culture.
                                if (forPrint)
                                {
                                    XMLHelper.AddChildElement2XmlElement(ref childElem, "QUANTITY", DBHelper.FormatFloatLocal(partsRow["Qty"].ToString()));
                                }
                                else
                                {
                                    XMLHelper.AddChildElement2XmlElement(ref childElem, "QUANTITY", DBHelper.FormatFloat(partsRow["Qty"].ToString()));                                    
                                }
                                
                                XMLHelper.AddChildElement2XmlElement(ref childElem, "SMCS", partsRow["SMCS"].ToString());
                                XMLHelper.AddChildElement2XmlElement(ref childElem, "NOTE", partsRow["PartNote"].ToString());
                                XMLHelper.AddChildElement2XmlElement(ref childElem, "NAME", partsRow["PartName"].ToString());
                                // GROUPID is written from GroupName and GROUPNAME from
                                // GroupNumber. SetData reads them back crossed the same way, so a
                                // save and reload keeps each value in its column.
                                XMLHelper.AddChildElement2XmlElement(ref childElem, "GROUPID", partsRow["GroupName"].ToString());
                                XMLHelper.AddChildElement2XmlElement(ref childElem, "GROUPNAME", partsRow["GroupNumber"].ToString());
                            }
                        }
					}
                }
                fileOperationSucceeded = true;
				return xmlDoc.InnerXml;
			}
			catch (Exception ex) 
			{
                ExceptionWriter.WriteToDBLog(ExceptionWriter.Modules.ServiceReport, ExceptionWriter.ProductAreas.Parts, MethodBase.GetCurrentMethod().Name, ex.Message);
                                    
				return string.Empty;
			}
		}

        /// <summary>
        /// Gets the data from the passed in dataset and imports it to the parts
        /// dataset to be later written to DB
        /// </summary>
        /// <param name="dsParts">dataset from where parts dataset is to e updated</param>
        public void SetData(DataSet dsParts)
        {
            fileOperationSucceeded = false;
            // The handler is detached so imported rows keep their own segment instead of taking
            // the current one. It is attached again after the import, whether the import succeeded
            // or not.
            mOrderTable.RowChanged -= new DataRowChangeEventHandler(mOrderTable_RowChanged);    // <20042004>
            if (dsParts.Tables["PARTORDERREC"] != null)
            {
                // Exception handler included for <20042004>
                try
                {
                    DataTable importTable = dsParts.Tables["PARTORDERREC"];

                    // Clear the existing part information.
                    for (int ctr = mPartsTable.Rows.Count - 1; ctr >= 0; ctr--)
                    {
                        DataRow row = mPartsTable.Rows[ctr];
                        if (row.RowState == DataRowState.Added)
                            mPartsTable.Rows.Remove(row);
                        else if (row.RowState != DataRowState.Deleted)
                            row.Delete();
                    }
                    for (int ctr = mOrderTable.Rows.Count - 1; ctr >= 0; ctr--)
                    {
                        DataRow row = mOrderTable.Rows[ctr];
                        if (row.RowState == DataRowState.Added)
                            mOrderTable.Rows.Remove(row);
                        else if (row.RowState != DataRowState.Deleted)
                            row.Delete();
                    }

                    foreach (DataRow dr in importTable.Rows)
                    {
                        if (dr.RowState != DataRowState.Deleted)
                        {
                            // Create the main table order.
                            DataRow mOrderRow = mOrderTable.NewRow();
                            // A missing SEGMENT falls back to the default segment number from
                            // preferences before it is made valid.
                            string segmentName = DBHelper.GetColumnValueAtRow(dr, "SEGMENT", true, preferences.DefaultSegmentNumber).ToString();
                            segmentName = ValidationHelper.MakeValidSegmentName(segmentName, true);
                            mOrderRow["SegmentNo"] = segmentName;

                            // Copy the rest of the info.
                            mOrderRow["WOID"]				= m_nWOID;
                            mOrderRow["OrderID"]			= DBHelper.GetColumnValueAtRow(dr, "ORDERID", true, DBNull.Value);
                            mOrderRow["WOCustomerNo"]		= DBHelper.GetColumnValueAtRow(dr, "WORKORDER", true, DBNull.Value);
                            mOrderRow["Operation"]			= DBHelper.GetColumnValueAtRow(dr, "OPERATION", true, DBNull.Value);
                            mOrderRow["AdditionalNotes"]	= DBHelper.GetColumnValueAtRow(dr, "ADDNOTES", true, DBNull.Value);

                            // Add the order row...will get a new ID.
                            mOrderTable.Rows.Add(mOrderRow);
                            // Adding the row assigns its ID. The imported ORDERID is kept only as
                            // data and is never used as the key.
                            int testID = (int)(mOrderRow["ID"]);							

                            // We have to go into this order's details and add them.
                            // Not a problem with PSR because it's a one-to-many or 0 relationship.
                            if (importTable.ChildRelations.Count > 0)
                            {
                                // The import dataset must name its order-to-part relation
                                // PARTORDERREC_PART. Any other child relation name gives no parts.
                                DataRow[] childRows = dr.GetChildRows(importTable.ChildRelations["PARTORDERREC_PART"]);

                                for (int cr = 0; cr < childRows.Length; cr++)
                                {
                                    DataRow mPartRow = mPartsTable.NewRow();

                                    // Leave the PartID field blank, it's an identity field.
                                    mPartRow["PartOrderID"] = testID;
                                    // Copy all the other info.						
                                    mPartRow["PartNo"] = DBHelper.GetColumnValueAtRow(childRows[cr], "PARTNUMBER", true, DBNull.Value);
                                    object qty = DBHelper.GetColumnValueAtRow(childRows[cr], "QUANTITY", true, DBNull.Value);

                                    if (qty != DBNull.Value)
                                    {
                                        // Quantities in the file are parsed with the invariant
                                        // culture, so "1.5" reads as 1.5 on every machine. Text
                                        // that cannot be parsed throws and ends the whole import.
                                        float newQty = Convert.ToSingle(qty, CultureInfo.InvariantCulture);
                                        mPartRow["Qty"] = newQty;
                                    }
                                    else
                                        mPartRow["Qty"] = DBNull.Value;

                                    mPartRow["SMCS"] = DBHelper.GetColumnValueAtRow(childRows[cr], "SMCS", true, DBNull.Value);

                                    // SMCS is cut to its first four characters, so "123456" is
                                    // stored as "1234". A null value gives an empty string and is
                                    // left as it is.
                                    if (mPartRow["SMCS"].ToString().Length > 4)
                                    {
                                        mPartRow["SMCS"] = mPartRow["SMCS"].ToString().Substring(0, 4);
                                    }

                                    mPartRow["PartNote"] = DBHelper.GetColumnValueAtRow(childRows[cr], "NOTE", true, DBNull.Value);
                                    mPartRow["PartName"] = DBHelper.GetColumnValueAtRow(childRows[cr], "NAME", true, DBNull.Value);
                                    mPartRow["GroupName"] = DBHelper.GetColumnValueAtRow(childRows[cr], "GROUPID", true, DBNull.Value);                                                                        
                                    mPartRow["GroupNumber"] = DBHelper.GetColumnValueAtRow(childRows[cr], "GROUPNAME", true, DBNull.Value); // GroupNumber/GroupName reverse <270804>

                                    // Now add the details row.
                                    mPartsTable.Rows.Add(mPartRow);
                                }
                            }
                        }
                    }

                    // The flag is set only when every row has been imported. A failure partway
                    // leaves the rows added so far in the tables.
                    fileOperationSucceeded = true;
                }
                catch (Exception ex)
                {
                    ExceptionWriter.WriteToDBLog(ExceptionWriter.Modules.ServiceReport, ExceptionWriter.ProductAreas.Parts, MethodBase.GetCurrentMethod().Name, ex.Message);
                }
            }
            mOrderTable.RowChanged += new DataRowChangeEventHandler(mOrderTable_RowChanged);    // <20042004>
            // The filter is applied again so the view shows only the current segment after the
            // tables have been refilled.
            mOrderTable.DefaultView.RowFilter = "SegmentNo = '" + m_strCurrentSegment + "'";
        }


        /// <summary>
        /// Gets data from old version dataset and imports it into the Parts dataset
        /// to be written out to the DB
        /// </summary>
        /// <param name="dsParts">old version dataset from where parts is to be imported</param>
        public void SetOldVersionData(DataSet dsParts)
        {
            mOrderTable.RowChanged -= new DataRowChangeEventHandler(mOrderTable_RowChanged);	   // 220604 
            if( dsParts.Tables["PARTINFOREC"] != null ) 
            {
                // Old files hold one flat row per part. mOldChecker keeps one key per distinct
                // order, in the same order the orders are added. A key's index is therefore the
                // row index of its order among the rows added after the old ones just below.
                ArrayList mOldChecker = new ArrayList();

                // Have to look for unique WOCustomerNo/SegmentNo pairs and other info.
                DataTable oldData = dsParts.Tables["PARTINFOREC"];

                for (int ctr = mPartsTable.Rows.Count - 1; ctr >= 0; ctr--)
                {
                    DataRow row = mPartsTable.Rows[ctr];
                    if (row.RowState == DataRowState.Added)
                        mPartsTable.Rows.Remove(row);
                    else if (row.RowState != DataRowState.Deleted)
                        row.Delete();
                }
                for (int ctr = mOrderTable.Rows.Count - 1; ctr >= 0; ctr--)
                {
                    DataRow row = mOrderTable.Rows[ctr];
                    if (row.RowState == DataRowState.Added)
                        mOrderTable.Rows.Remove(row);
                    else if (row.RowState != DataRowState.Deleted)
                        row.Delete();
                }
                // Stored orders stay in the table marked Deleted, so the new orders start here.
                int firstNewOrder = mOrderTable.Rows.Count;

                foreach (DataRow dr in oldData.Rows)
                {
                    if (dr.RowState != DataRowState.Deleted)
                    {
                        try
                        {
                            // For each row in the old data, look for any pairs of information. If we have not
                            // seen them before, add them to the "Orders" table. If we have seen them, there is
                            // an entry in the Orders table. In either case, add an entry in the Details table.

                            // Pull out extracted information from the old data.
                            string oldSegment = DBHelper.GetColumnValueAtRow(dr, "SEGMENT", true, preferences.DefaultSegmentNumber).ToString();
                            oldSegment = ValidationHelper.MakeValidSegmentName(oldSegment, true);
                            string oldOrderID = DBHelper.GetColumnValueAtRow(dr, "ORDERID", true, DBNull.Value).ToString();
                            string oldWOCustNo = DBHelper.GetColumnValueAtRow(dr, "WORKORDER", true, DBNull.Value).ToString();
                            string oldOperation = DBHelper.GetColumnValueAtRow(dr, "OPERATION", true, DBNull.Value).ToString();
                            string oldAddNotes = DBHelper.GetColumnValueAtRow(dr, "ADDNOTES", true, DBNull.Value).ToString();
                            // The key joins segment, order ID, work order, operation and notes.
                            // Part rows that agree on all five share one order row.
                            string mOldCheckerString = oldSegment + oldOrderID + oldWOCustNo + oldOperation + oldAddNotes;
                            int order_id = -1;

                            // If this is a new combination, add it.
                            if (!(mOldChecker.Contains(mOldCheckerString)))
                            {
                                DataRow mOrderRow = mOrderTable.NewRow();

                                try
                                {
                                    mOrderRow["SegmentNo"] = oldSegment;
                                }
                                catch
                                {
                                    // Sometimes the DB data has invalid segment no which cannot  be stored in the DB!
                                    oldSegment = preferences.DefaultSegmentNumber;
                                    mOrderRow["SegmentNo"] = oldSegment;
                                }

                                // Leave the ID field blank, it's an identity field.
                                mOrderRow["WOID"]				= m_nWOID;
                                mOrderRow["OrderID"]			= DBHelper.GetColumnValueAtRow(dr, "ORDERID", true, DBNull.Value);
                                mOrderRow["WOCustomerNo"]		= DBHelper.GetColumnValueAtRow(dr, "WORKORDER", true, DBNull.Value);
                                mOrderRow["Operation"]			= DBHelper.GetColumnValueAtRow(dr, "OPERATION", true, DBNull.Value);
                                mOrderRow["AdditionalNotes"]	= DBHelper.GetColumnValueAtRow(dr, "ADDNOTES", true, DBNull.Value);
					
                                // Add the order row...will get a new ID.
                                mOrderTable.Rows.Add(mOrderRow);
                                order_id = (int)(mOrderRow["ID"]);

                                // Mark that we have added it already.
                                mOldChecker.Add(mOldCheckerString);
                            }
                            else
                            {
                                // This lookup relies on the index match kept by mOldChecker and
                                // the order table.
                                order_id = (int)mOrderTable.Rows[firstNewOrder + mOldChecker.IndexOf(mOldCheckerString)]["ID"];
                            }

                            // Whether or not hte parent parent is created, the child data (parts) are.
                            // the child row to be created is for the old data file but was added to store the new data therefore using the new table structure properties
                            // to reference the old data table columns as listed below
                            DataRow mPartsRow = mPartsTable.NewRow();

                            mPartsRow["PartOrderID"]	= order_id;
                            mPartsRow["PartNo"]			= DBHelper.GetColumnValueAtRow(dr, "PARTNUMBER", true, DBNull.Value);
                            mPartsRow["Qty"]			= DBHelper.GetColumnValueAtRow(dr, "QUANTITY", true, DBNull.Value);
                            mPartsRow["SMCS"]			= DBHelper.GetColumnValueAtRow(dr, "SMCS", true, DBNull.Value);
                            mPartsRow["PartNote"]		= DBHelper.GetColumnValueAtRow(dr, "NOTE", true, DBNull.Value);
                            mPartsRow["PartName"]		= DBHelper.GetColumnValueAtRow(dr, "NAME", true, DBNull.Value);
                            mPartsRow["GroupName"]		= DBHelper.GetColumnValueAtRow(dr, "GROUPID", true, DBNull.Value);
                            mPartsRow["GroupNumber"]	= DBHelper.GetColumnValueAtRow(dr, "GROUPNAME", true, DBNull.Value); // GroupNumber/GroupName reverse <270804>

                            // Now add the details row.
                            mPartsTable.Rows.Add(mPartsRow);
                        }
                        catch (Exception ex)
                        {
                            ExceptionWriter.WriteToDBLog(ExceptionWriter.Modules.ServiceReport, ExceptionWriter.ProductAreas.Parts, MethodBase.GetCurrentMethod().Name, ex.Message);
                        }
                    }
                }
            }
            mOrderTable.RowChanged += new DataRowChangeEventHandler(mOrderTable_RowChanged);	   // 220604
            mOrderTable.DefaultView.RowFilter = "SegmentNo = '" + m_strCurrentSegment + "'";
        }
		
        /// <summary>
        /// data from diagnostics tab is passed and the parts dataset is updated with
        /// this data
        /// </summary>
        /// <param name="dsParts">diagnostic data which need to be imported to the 
        /// parts data set for writing out to the DB</param>
        public void SetSISData(DataSet dsParts)
		{
            // This import adds to the existing rows rather than replacing them. The segment is
            // taken as read, without validation.
            mOrderTable.RowChanged -= new DataRowChangeEventHandler(mOrderTable_RowChanged);    // 220604 
			if( dsParts.Tables["PARTORDERREC"] != null ) 
			{
				   
               DataTable importTable = dsParts.Tables["PARTORDERREC"];

               foreach (DataRow dr in importTable.Rows)
               {
                   if (dr.RowState != DataRowState.Deleted)
                   {
                       // Create the main table order.
                       DataRow mOrderRow = mOrderTable.NewRow();
                       mOrderRow["SegmentNo"] = DBHelper.GetColumnValueAtRow(dr, "SEGMENT", true, preferences.DefaultSegmentNumber);

                       // Copy the rest of the info.
                       // Leave the ID field blank, it's an identity field.
                       mOrderRow["WOID"] = m_nWOID;
                       mOrderRow["OrderID"] = DBHelper.GetColumnValueAtRow(dr, "ORDERID", true, DBNull.Value);
                       mOrderRow["WOCustomerNo"] = DBHelper.GetColumnValueAtRow(dr, "WORKORDER", true, DBNull.Value);
                       mOrderRow["Operation"] = DBHelper.GetColumnValueAtRow(dr, "OPERATION", true, DBNull.Value);
                       mOrderRow["AdditionalNotes"] = DBHelper.GetColumnValueAtRow(dr, "ADDNOTES", true, DBNull.Value);

                       // Add the order row...will get a new ID.
                       mOrderTable.Rows.Add(mOrderRow);
                       int testID = (int)(mOrderRow["ID"]);

                       // We have to go into this order's details and add them.
                       // Not a problem with PSR because it's a one-to-many or 0 relationship.
                       if (importTable.ChildRelations.Count > 0)
                       {
                           DataRow[] childRows = dr.GetChildRows(importTable.ChildRelations["PARTORDERREC_PART"]);

                           for (int cr = 0; cr < childRows.Length; cr++)
                           {
                               DataRow mPartRow = mPartsTable.NewRow();

                               // Leave the PartID field blank, it's an identity field.
                               mPartRow["PartOrderID"] = testID;
                               // Copy all the other info.
                               mPartRow["PartNo"] = DBHelper.GetColumnValueAtRow(childRows[cr], "PARTNUMBER", true, DBNull.Value);
                               // The quantity is stored as read, with no culture conversion.
                               mPartRow["Qty"] = DBHelper.GetColumnValueAtRow(childRows[cr], "QUANTITY", true, DBNull.Value);
                               mPartRow["SMCS"] = DBHelper.GetColumnValueAtRow(childRows[cr], "SMCS", true, DBNull.Value);

                               if (mPartRow["SMCS"].ToString().Length > 4)
                               {
                                   mPartRow["SMCS"] = mPartRow["SMCS"].ToString().Substring(0, 4);
                               }

                               mPartRow["PartNote"] = DBHelper.GetColumnValueAtRow(childRows[cr], "NOTE", true, DBNull.Value);
                               mPartRow["PartName"] = DBHelper.GetColumnValueAtRow(childRows[cr], "NAME", true, DBNull.Value);
                               // Here GROUPNAME goes to GroupName and GROUPID to GroupNumber,
                               // straight across, unlike the crossed mapping of the report files.
                               mPartRow["GroupName"] = DBHelper.GetColumnValueAtRow(childRows[cr], "GROUPNAME", true, DBNull.Value);
                               mPartRow["GroupNumber"] = DBHelper.GetColumnValueAtRow(childRows[cr], "GROUPID", true, DBNull.Value);

                               // Now add the details row.
                               mPartsTable.Rows.Add(mPartRow);
                           }
                       }
                   }
               }
			}
            mOrderTable.RowChanged += new DataRowChangeEventHandler(mOrderTable_RowChanged);   // 220604
			// Rows were added while the handler was detached, so the object is marked dirty here
			// explicitly.
			MarkDirty();
        }

        /// <summary>
        /// Gets data from the Parts dataset to be passed to the PCF
        /// </summary>
        /// <returns>parts data in table format</returns>
        public DataTable GetPartsOrderedForPCF()
        {
            // The dataset is copied so that the extra SEGMENT column and its values never reach
            // the live tables or the database.
            DataSet mTempDataSet = PartsData.Copy();
            mTempDataSet.Tables["PartOrderItems"].Columns.Add(new DataColumn("SEGMENT", typeof(System.String)));
            foreach (DataRow dr in mTempDataSet.Tables["PartsOrdered"].Rows)
            {
                if (dr.RowState != DataRowState.Deleted)
                {
                    // Each detail row is tagged with its order's segment, because the segment is
                    // stored only on the order.
                    DataRow[] childRows = dr.GetChildRows("PartsAndDetail");

                    foreach (DataRow dr2 in childRows)
                    {
                        if (dr2.RowState != DataRowState.Deleted)
                        {
                            dr2["SEGMENT"] = dr["SegmentNo"];
                        }
                    }
                }
            }

            return mTempDataSet.Tables["PartOrderItems"];			
            
        }

        /// <summary>
        /// Update the tables in teh parts dataset to write out to the DB
        /// </summary>
        // Segment information is stored with the Order table only.
        public void SaveToDB()
        {
            // Get ready to save.
            foreach (DataRow dr in mOrderTable.Rows)
            {
                if (dr.RowState != DataRowState.Deleted)
                {
                    // Every live order takes the current WOID, so rows imported before WOID was
                    // set are saved under this work order.
                    dr["WOID"] = m_nWOID;
                    dr["OperationNo"] = string.Empty;
                }
            }

            // Without turning constraints off, this doesn't work in C#.
            try
            {
                // Constraints stay off while orders and details are written one by one, because
                // the relation can be briefly out of step between the two writes. They are turned
                // back on only on success. On an exception they stay off until RetrieveFromDB
                // builds a new dataset.
                m_dsOrderAndParts.EnforceConstraints = false;		// <170804>

                // Save each part.
                ArrayList mDRAarray = new ArrayList(mOrderTable.Rows.Count); // NSR

                // The condition below would skip (not update) if the added order row
                // also includes part informations
                for (int ctr1 = 0; ctr1 < mOrderTable.Rows.Count; ctr1++)
                {
                    // Only live orders get a child list. Deleted orders get a null slot, so their
                    // detail rows are not sent in the loop below.
                    if (mOrderTable.Rows[ctr1].RowState != DataRowState.Deleted)
                    {
                        DataView sortedOrders = new DataView(mOrderTable);
                        sortedOrders.Sort = "ID";
                        int result = sortedOrders.Find(mOrderTable.Rows[ctr1]["ID"]);
                        if (result != -1)
                        {
                            DataRowView drv = sortedOrders[result];
                            DataView partDetails = drv.CreateChildView(mOrderPartsRelation);
                            // Deleted detail rows are included on purpose, so that their deletes
                            // reach the database together with the current rows.
                            partDetails.RowStateFilter = DataViewRowState.CurrentRows | DataViewRowState.Deleted;
                            ArrayList arrayD = new ArrayList();
                            foreach (DataRowView drd in partDetails)
                            {
                                arrayD.Add(drd.Row);
                            }
                            mDRAarray.Add(arrayD.ToArray(typeof(DataRow)));
                        }
                        else
                        {
                            mDRAarray.Add(null);
                        }
                    }
                    else  // NSR
                    {
                        mDRAarray.Add(null);
                    }
                }

                // This loop relies on mDRAarray having one entry per row of mOrderTable, in the
                // same order, so that mDRAarray[ctr] belongs to mOrderTable.Rows[ctr].
                for (int ctr = 0; ctr < mOrderTable.Rows.Count; ctr++)
                {
                    DataRow row = mOrderTable.Rows[ctr];

                    // Save the main part order
                    mOrdersAccess.UpdateRow(ctr);

                    // Save the part details
                    if (mDRAarray[ctr] != null)
                    {
                        foreach (DataRow partDetails in (DataRow[])mDRAarray[ctr])
                        {
                            if (partDetails.RowState != DataRowState.Deleted)
                            {
                                // The ID is read again after UpdateRow so the details point at the
                                // ID the order holds after its own update. Deleted rows are
                                // skipped because their values can no longer be set.
                                partDetails["PartOrderID"] = mOrderTable.Rows[ctr]["ID"];
                            }
                        }
                        mPartsAccess.UpdateRows((DataRow[])mDRAarray[ctr]);
                    }
                }

                m_dsOrderAndParts.EnforceConstraints = true;		// <170804>

                // Refetch from DB to ensure everything's in sync.
                RetrieveFromDB();
                // The segment is assigned again so the row filter is applied to the new table's
                // view and CurrentSegmentChanged fires for listeners that rebind.
                CurrentSegment = m_strCurrentSegment;
            }
            catch (Exception ex)
            {
                ExceptionWriter.WriteToDBLog(ExceptionWriter.Modules.ServiceReport, ExceptionWriter.ProductAreas.Database, MethodBase.GetCurrentMethod().Name, ex.Message);
                throw new System.Exception("Error in saving Parts", ex);
            }
        }

        /// <summary>
        /// creates the queries and gets the data from the DB
        /// </summary>
        // Exception handler included. <20042004>
		public void RetrieveFromDB()
		{
            try
            {
                #region Parts Tab

                // The queries embed m_nWOID. While it is still -1, as when the constructor runs,
                // nothing is loaded unless rows with that WOID exist.
                string strOrdersQuery = CreatePartsSelectQuery();
                mOrdersAccess = new DataAccess(strDBLoc, strOrdersQuery, "ID");
                mOrderTable = mOrdersAccess.DataTable;
                mOrderTable.TableName = "PartsOrdered";
                // The handler is detached while rows load from the database. Otherwise every
                // loaded row would be moved to the current segment and the object would be marked
                // dirty.
                mOrderTable.RowChanged -= new DataRowChangeEventHandler(mOrderTable_RowChanged);	// 220604 
                mOrdersAccess.Retrieve();
                mOrderTable.RowChanged += new DataRowChangeEventHandler(mOrderTable_RowChanged);	// 220604 

                #endregion Parts Tab
                #region Details Tab
                string strPartsQuery = CreateDetailsQuery();
                mPartsAccess = new DataAccess(strDBLoc, strPartsQuery, "");
                mPartsTable = mPartsAccess.DataTable;
                mPartsTable.TableName = "PartOrderItems";
                mPartsAccess.Retrieve();
                #endregion Details Tab

                m_dsOrderAndParts = new DataSet("Parts");
                m_dsOrderAndParts.Tables.Add(mOrderTable);
                m_dsOrderAndParts.Tables.Add(mPartsTable);
                // The last argument creates the constraints. Cascade rules mean that deleting an
                // order or changing its ID carries over to its detail rows while constraints are
                // enforced.
                mOrderPartsRelation = new DataRelation("PartsAndDetail", mOrderTable.Columns["ID"], mPartsTable.Columns["PartOrderID"], true);
                m_dsOrderAndParts.Relations.Add(mOrderPartsRelation);
                mOrderPartsRelation.ChildKeyConstraint.UpdateRule = Rule.Cascade;
                mOrderPartsRelation.ChildKeyConstraint.DeleteRule = Rule.Cascade;
            }
            catch (Exception ex)
            {
                ExceptionWriter.WriteToDBLog(ExceptionWriter.Modules.ServiceReport, ExceptionWriter.ProductAreas.Database, MethodBase.GetCurrentMethod().Name, ex.Message);
            }
		}

        /// <summary>
        /// create the select query to get the parts data for the particular WO
        /// </summary>
        /// <returns>query to get all part orders for a WO</returns>
		private string CreatePartsSelectQuery() 
		{
			StringBuilder sbQuery = new StringBuilder("");
			sbQuery.Append( QUERY_SELECT_PARTS + m_nWOID );	
			return sbQuery.ToString();
		}

        /// <summary>
        /// Create the select query to get the parts details for the particular WO
        /// </summary>
        /// <returns>query to get all parts and part detail info for a particular WO</returns>
		private string CreateDetailsQuery() 
		{
			StringBuilder sbQuery = new StringBuilder("");
			sbQuery.Append( QUERY_SELECT_PARTS_DETAILS_01 + m_nWOID + QUERY_SELECT_PARTS_DETAILS_02 );
			return sbQuery.ToString();
		}

        /// <summary>
        /// Make sure that whenever an order row gets added, the segment is updated
        /// to the current segment. Also make sure that the save is made
        /// when anything in the dataset/table changes
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
		private void mOrderTable_RowChanged(object sender, DataRowChangeEventArgs e)
		{
			// Keep the current segment updated. <050804>
			DataRowAction action = e.Action;
			// Every added order row is forced into the current segment. The import methods detach
			// this handler while they add rows, so that the segment read from the file is kept.
			if (action == DataRowAction.Add)
			{
				e.Row["SegmentNo"] = m_strCurrentSegment;
			}

			// Any change to an order row, including the SegmentNo write above, marks the object
			// dirty.
			MarkDirty();            // Call from base class (Busineaa).
		}

       		#region Constant Declarations

		private const string QUERY_SELECT_PARTS =
			"SELECT ID, WOID, OrderID, SegmentNo, OperationNo, WOCustomerNo, Operation, AdditionalNotes " +
			" FROM PartsOrdered " +
			" WHERE WOID = ";

		private const string QUERY_SELECT_PARTS_DETAILS_01 =
			"SELECT ID,PartOrderID,PartNo,Qty,SMCS,PartName,PartNote,GroupName, GroupNumber " +  // GroupNumber/GroupName reverse <270804>
			" FROM PartOrderItems" +
			" WHERE PartOrderID in" +
			" (SELECT ID" +
			" FROM PartsOrdered" +
			" WHERE WOID = ";
		private const string QUERY_SELECT_PARTS_DETAILS_02 = ")";
		#endregion Constant Declarations

	}
}
