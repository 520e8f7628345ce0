using System;
using System.Windows.Forms;
using System.Data;
using System.Xml;
using System.Reflection;
using System.Globalization;

using Bellatec.ServiceReport.Data;
using Bellatec.ServiceReport.Utility;

namespace Bellatec.ServiceReport.BusinessLayer
{
	/// <summary>
	/// Business layer code for Part Causing Failure node.
	/// </summary>
	internal class PartCausingFailure : BusinessBase
	{
        #region CONSTANTS
        private const string QUERY_SELECT   = "SELECT ID, WOID, SegmentNo, OperationNo, PartNumber , PartName, [Quantity], PrimaryReason, SecondaryReason, GroupNumber, GroupName, SMCS, PartFailureComments, ProductInoperable, CAT from PartCausingFailure WHERE WOID = ";
        private const string LBL_YES        = "str-YES";
        private const string LBL_NO         = "str-NO";
        private const string STR_PRIMARY    = "Primary";
        private const string STR_SECONDARY  = "Secondary";
        #endregion

        #region STATE VARIABLES
		private DataTable			mDataTable;			        // Data for Part Causing Failure node
		private DataAccess			mDataAccess;		        // Data Access object for retrieving/saving Part Causing Failure node data.
		private int					mintWorkOrderID;	
        private DataTable           mdtSISTable;                // Table containing parts related information from SIS.
        private DataTable           mdtUserEnteredPartNumbers;  // Table containing all part numbers that user has ever entered in PCF
        private DataTable           mdtUserEnteredPartNames;    // Table containing all part names that user has ever entered in PCF
        private DataTable           mdtAllPartNumbers;          // Table containing all part numbers entered as well as SIS part numbers
        private DataTable           mdtAllPartNames;            // Table containing all part names entered as well as SIS part names
		private Preferences			preferences;
		private string				strDBLoc = RegHelper.GetDBLocation();
        private string              m_strCurrentSegment;        // For bidirectional linkage, current segment is to be maintained at this level.
        private bool                fileOperationSucceeded;
		#endregion

		/// <summary>
		/// Constructor of the object.
		/// </summary>
		public PartCausingFailure()
		{
            // Set a reference to the preferences object
            preferences = Preferences.Instance;
 
            // Initialize SIS Table
            InitializeSISTable();

            // build and execute the select query
            RetrieveFromDB();
        }

        #region METHODS
        /// <summary>
        /// Method to initialize the DataTable containing data from SIS. 
        /// </summary>
        private void InitializeSISTable()
        {
            try
            {
                mdtSISTable = new DataTable();
                // m_strCurrentSegment is still null here because the constructor calls this before
                // any segment is set, so the filter matches no rows until CurrentSegment is
                // assigned.
                mdtSISTable.Columns.Add("SegmentNo");
                mdtSISTable.Columns.Add("PartNumber");
                mdtSISTable.Columns.Add("PartName");
                mdtSISTable.Columns.Add("Quantity");
                mdtSISTable.Columns.Add("GroupNumber");
                mdtSISTable.Columns.Add("SMCS");
                mdtSISTable.Columns.Add("GroupName");               
                mdtSISTable.Columns.Add("PartNumberName");
                           
                // Set the filter expression on the SIS Table
                mdtSISTable.DefaultView.RowFilter = "SegmentNo = '" + m_strCurrentSegment + "'";

                #region INITIALIZE tables with 0 rows each
                mdtUserEnteredPartNames = new DataTable();
                mdtUserEnteredPartNames.Columns.Add("PartName");
                mdtUserEnteredPartNames.PrimaryKey = new DataColumn[] { mdtUserEnteredPartNames.Columns[0] };

                mdtUserEnteredPartNumbers = new DataTable();
                mdtUserEnteredPartNumbers.Columns.Add("PartNumber");
                mdtUserEnteredPartNumbers.PrimaryKey = new DataColumn[] { mdtUserEnteredPartNumbers.Columns[0] };

                mdtAllPartNames = new DataTable();
                mdtAllPartNames.Columns.Add("PartName");
                mdtAllPartNames.PrimaryKey = new DataColumn[] { mdtAllPartNames.Columns[0] };

                mdtAllPartNumbers = new DataTable();
                mdtAllPartNumbers.Columns.Add("PartNumber");
                mdtAllPartNumbers.PrimaryKey = new DataColumn[] { mdtAllPartNumbers.Columns[0] };

                #endregion
            }
            catch (Exception ex)
            {
                ExceptionWriter.WriteToDBLog(1009, 
                                                   3008,
                                                    MethodBase.GetCurrentMethod().Name, 
                                                    ex.Message);
            }
        }

        /// <summary>
        /// Escapes a value for use inside a quoted row filter expression.
        /// </summary>
        private static string EscapeFilterValue(string value)
        {
            // Null passes through unchanged and, joined into the filter string, gives an empty
            // literal.
            return value == null ? null : value.Replace("'", "''");
        }
        #endregion

        #region PUBLIC PROPERTIES
        public int WorkOrderID
		{
			get { return mintWorkOrderID;}
			set { mintWorkOrderID = value;}
		}

        /// <summary>
        /// For Bi-directional linkage current segment is maintained in each business layer object.
        /// </summary>
        public string CurrentSegment
        {
            get { return m_strCurrentSegment; }
            set 
            { 
                m_strCurrentSegment = value;
                // Quotes are doubled so a segment name holding an apostrophe stays one literal;
                // for example, O'Brien becomes 'O''Brien' in the filter. mDataTable must already
                // be loaded, because this line touches it without a null check.
                mDataTable.DefaultView.RowFilter = "SegmentNo = '" + EscapeFilterValue(m_strCurrentSegment) + "'";
                // The event is raised only when the SIS table exists, so listeners get no notice
                // of a segment change while it is null.
                if (mdtSISTable != null)
                {
                    // Set the filter expression on the SIS Table
                    mdtSISTable.DefaultView.RowFilter = "SegmentNo = '" + EscapeFilterValue(m_strCurrentSegment) + "'";
                    OnCurrentSegmentChanged();
                }
            }
        }

        /// <summary>
        /// Returns the data table related to SIS data.
        /// </summary>
        public DataTable SISTable
        {
            get { return mdtSISTable; }
            set { mdtSISTable = value; }
        }

        /// <summary>
        /// Returns the data table containing all the part numbers.
        /// </summary>
        public DataTable AllPartNumbersTable
        {
            get { return mdtAllPartNumbers; }
            set { mdtAllPartNumbers = value; }
        }

        /// <summary>
        /// Returns the data table containing all the part names.
        /// </summary>
        public DataTable AllPartNamesTable
        {
            get { return mdtAllPartNames; }
            set { mdtAllPartNames = value; }
        }

        public DataTable PartCausingFailureTable
        {
            get { return mDataTable; }
        }

        ///<summary>
        /// Indicates whether the last load or export operation succeeded.
        ///</summary>         
        public bool FileOperationSucceeded
        {
            get { return fileOperationSucceeded; }
            set { fileOperationSucceeded = value; }
        }
		#endregion

        #region EVENTS
        /// <summary>
        /// Current segment has changed
        /// </summary>
        public event EventHandler CurrentSegmentChanged;

        protected virtual void OnCurrentSegmentChanged()
        {
            if (CurrentSegmentChanged != null)
            {
                CurrentSegmentChanged(this, EventArgs.Empty);
            }

        }
        #endregion
        
        #region PUBLIC METHODS
		/// <summary>
		/// Gets the data of the Part Causing Failure node for the given segment as an Xml String
		/// </summary>
		/// <returns>Part Causing Failure data of the given segment as an Xml string.</returns>
		public string GetXML(string segmentNo, bool forPrint)
		{ 
			try
			{
                // The flag is cleared first so that any exception leaves it false; it is set true
                // only after every row has been written.
                fileOperationSucceeded = false;
				XmlDocument oXmlDoc = new XmlDocument(); 
			
				XMLHelper.AddDocumentElement2XmlDoc(ref oXmlDoc, "PARTFAILED");
				foreach(DataRow oRow in mDataTable.Rows)
				{
					if (oRow.RowState != DataRowState.Deleted)
					{
                        // The filter compares segment text exactly, so rows with a different case
                        // or spacing in their segment name are left out.
                        if (oRow["SegmentNo"].ToString() == segmentNo)
                        {
                            XmlElement oRecordElement = XMLHelper.AddElement2XmlDocumentElement(ref oXmlDoc, "PARTFAILEDREC");
                            XMLHelper.AddChildElement2XmlElement(ref oRecordElement, "PARTNUMBER", oRow["PartNumber"].ToString());
                            XMLHelper.AddChildElement2XmlElement(ref oRecordElement, "PARTNAME", oRow["PartName"].ToString());
                            XMLHelper.AddChildElement2XmlElement(ref oRecordElement, "PRIMARY", oRow["PrimaryReason"].ToString());
                            XMLHelper.AddChildElement2XmlElement(ref oRecordElement, "SECONDARY", oRow["SecondaryReason"].ToString());
                            if (forPrint)
                            {
                                // The print form uses the local number format and the data form
                                // the format returned by FormatFloat, so the two outputs can
                                // differ for the same quantity.
                                XMLHelper.AddChildElement2XmlElement(ref oRecordElement, "QTY", DBHelper.FormatFloatLocal(oRow["Quantity"].ToString()));
                            }
                            else
                            {
                                XMLHelper.AddChildElement2XmlElement(ref oRecordElement, "QTY", DBHelper.FormatFloat(oRow["Quantity"].ToString()));
                            }
                            XMLHelper.AddChildElement2XmlElement(ref oRecordElement, "GROUPNUMBER", oRow["GroupNumber"].ToString());
                            XMLHelper.AddChildElement2XmlElement(ref oRecordElement, "GROUPNAME", oRow["GroupName"].ToString());
                            XMLHelper.AddChildElement2XmlElement(ref oRecordElement, "PCFSMCS", oRow["SMCS"].ToString());
                            XMLHelper.AddChildElement2XmlElement(ref oRecordElement, "PRODUCTINOPERABLE", GetProductInopCode(oRow["ProductInoperable"].ToString()));
                            // The direct cast assumes CAT is never DBNull; a null value throws,
                            // the catch logs it and the whole export returns an empty string.
                            XMLHelper.AddChildElement2XmlElement(ref oRecordElement, "CAT", GetCATCode((bool)oRow["CAT"]));
                            XMLHelper.AddChildElement2XmlElement(ref oRecordElement, "PARTFAILURECOMMENTS", oRow["PartFailureComments"].ToString());
                        }
					}
				}

                fileOperationSucceeded = true;
				return oXmlDoc.InnerXml;
			}
			catch( Exception e )
			{
				ExceptionWriter.WriteToDBLog(1009, 
                                                   3004,
                                                    MethodBase.GetCurrentMethod().Name, 
                                                    e.Message);
				return string.Empty;
			}
		}

        /// <summary>
        /// Method to set the SIS Data
        /// </summary>
        /// <param name="dtParts"></param>
        public void SetSISData(DataTable dtParts)
        {
            // Clear the SIS_Table data
            mdtSISTable.Rows.Clear();
            try
            {
                #region SIS TABLE POPULATION
                // populate the table from the SIS Data
                foreach (DataRow dr in dtParts.Rows)
                {
                    if (dr.RowState != DataRowState.Deleted)
                    {
                        DataRow newRow = mdtSISTable.NewRow();
                        newRow["SegmentNo"] = dr["SEGMENT"];
                        newRow["PartNumber"] = dr["PartNo"];
                        newRow["PartName"] = dr["PartName"];
                        newRow["Quantity"] = dr["Qty"];
                        newRow["GroupNumber"] = dr["GroupNumber"];
                        newRow["SMCS"] = dr["SMCS"];
                        newRow["GroupName"] = dr["GroupName"];
                        // The combined "number - name" text is built here once per row, so bound
                        // lists can show it; for example, PartNo 123 and PartName Pump give "123 -
                        // Pump".
                        newRow["PartNumberName"] = dr["PartNo"] + " - " + dr["PartName"];
                        mdtSISTable.Rows.Add(newRow);
                    }
                }
                #endregion

                #region UPDATE ALLPARTNAMES & ALLPARTNUMBERS TABLE - FIRST PASS
                // update the AllPartNumbers table from the SIS data 
                foreach (DataRow dr in mdtSISTable.Rows)
                {
                    if (dr.RowState != DataRowState.Deleted)
                    {
                        // Find uses the primary key, so each name or number appears once in the
                        // merged lists. Empty values are skipped, and because SIS rows are merged
                        // first, the lists only ever grow and are never cleared between calls.
                        if (mdtAllPartNames.Rows.Find(dr["PartName"]) == null)
                        {
                            string strPartName = dr["PartName"].ToString();
                            if (strPartName != string.Empty)
                            {
                                DataRow drPartName = mdtAllPartNames.NewRow();
                                drPartName["PartName"] = strPartName;
                                mdtAllPartNames.Rows.Add(drPartName);
                            }
                        }
                        if (mdtAllPartNumbers.Rows.Find(dr["PartNumber"]) == null)
                        {
                            string strPartNumber = dr["PartNumber"].ToString();
                            if (strPartNumber != string.Empty)
                            {
                                DataRow drPartNumber = mdtAllPartNumbers.NewRow();
                                drPartNumber["PartNumber"] = strPartNumber;
                                mdtAllPartNumbers.Rows.Add(drPartNumber);
                            }
                        }
                    }
                }

                #endregion

                #region UPDATE ALLPARTNAMES & ALLPARTNUMBERS TABLE - SECOND PASS
                // add any user entered part names that are not in add part names...
                foreach (DataRow dr in mdtUserEnteredPartNames.Rows)
                {
                    if (dr.RowState != DataRowState.Deleted)
                    {
                        if (mdtAllPartNames.Rows.Find(dr["PartName"]) == null)
                        {
                            string strPartName = dr["PartName"].ToString();
                            if (strPartName != string.Empty)
                            {
                                DataRow drPartName = mdtAllPartNames.NewRow();
                                drPartName["PartName"] = strPartName;
                                mdtAllPartNames.Rows.Add(drPartName);
                            }
                        }
                    }
                }
                
                // add any user entered part numbers that are not in add part numbers...
                foreach (DataRow dr in mdtUserEnteredPartNumbers.Rows)
                {
                    if (dr.RowState != DataRowState.Deleted)
                    {
                        if (mdtAllPartNumbers.Rows.Find(dr["PartNumber"]) == null)
                        {
                            string strPartNumber = dr["PartNumber"].ToString();
                            if (strPartNumber != string.Empty)
                            {
                                DataRow drPartNumber = mdtAllPartNumbers.NewRow();
                                drPartNumber["PartNumber"] = strPartNumber;
                                mdtAllPartNumbers.Rows.Add(drPartNumber);
                            }
                        }
                    }
                }                
                #endregion

            }
            catch (Exception ex)
            {
                ExceptionWriter.WriteToDBLog(1009, 
                                                    3009,
                                                    MethodBase.GetCurrentMethod().Name, 
                                                    ex.Message);
                // Rethrowing with throw ex resets the stack trace to this line; callers still
                // receive the exception after it is logged.
                throw ex;
            }
        }

        /// <summary>
        /// Sets the loaded DataTable to the PartCausingFailure node.
        /// </summary>
        /// <param name="dtPartCausingFailure">The DataTable to be set.</param>
        public void SetData(DataTable dtPartCausingFailure)
        {
            fileOperationSucceeded = false;
            // detach the event to prevent the prog from hanging
            mDataTable.RowChanging -= new DataRowChangeEventHandler(mDataTable_RowChanging);
            mDataTable.RowChanged -= new DataRowChangeEventHandler(mDataTable_RowChanged);
            for (int i = mDataTable.Rows.Count - 1; i >= 0; i--)
            {
                if (mDataTable.Rows[i].RowState != DataRowState.Deleted)
                    mDataTable.Rows[i].Delete();
            }
            try
			{
				// Write the rows from the parameter into the base DataTable
				foreach(DataRow oRow in dtPartCausingFailure.Rows)
				{
					if (oRow.RowState != DataRowState.Deleted)
					{
						DataRow newRow = mDataTable.NewRow();

                        string strSegment = DBHelper.GetColumnValueAtRow(oRow, "SEGMENT", true, preferences.DefaultSegmentNumber).ToString();
                        // The segment defaults to the preferred segment number when the source has
                        // no SEGMENT value, then passes through the same name validation used
                        // elsewhere.
                        strSegment = ValidationHelper.MakeValidSegmentName(strSegment, true);
                        newRow["SegmentNo"]         = strSegment;
                        newRow["PartNumber"]        = DBHelper.GetColumnValueAtRow(oRow, "PARTNUMBER", true, System.DBNull.Value);
                        newRow["PartName"]          = DBHelper.GetColumnValueAtRow(oRow, "PARTNAME", true, System.DBNull.Value);

                        object strQty = DBHelper.GetColumnValueAtRow(oRow, "QTY", true, System.DBNull.Value);
                        if (strQty != System.DBNull.Value)
                        {
                            // The invariant culture makes a stored quantity such as "1.5" parse
                            // the same on every machine; a value that will not parse throws and
                            // ends the whole load.
                            float fQty =  Convert.ToSingle(strQty,CultureInfo.InvariantCulture);
                            newRow["Quantity"]      = fQty;
                        }
                        else
                        {
                            newRow["Quantity"]      = DBNull.Value;
                        }

                        newRow["PrimaryReason"]     = DBHelper.GetColumnValueAtRow(oRow, "PRIMARY", true, System.DBNull.Value);
						newRow["SecondaryReason"]   = DBHelper.GetColumnValueAtRow(oRow, "SECONDARY", true, System.DBNull.Value);
                        newRow["GroupNumber"]       = DBHelper.GetColumnValueAtRow(oRow, "GROUPNUMBER", true, System.DBNull.Value);
                        newRow["GroupName"]         = DBHelper.GetColumnValueAtRow(oRow, "GROUPNAME", true, System.DBNull.Value);
                        newRow["SMCS"]              = DBHelper.GetColumnValueAtRow(oRow, "PCFSMCS", true, System.DBNull.Value);
						// The value is stored as text (a missing value becomes an empty string),
						// and GetXML maps it back through GetProductInopCode.
						newRow["ProductInoperable"] = DBHelper.GetColumnValueAtRow(oRow, "PRODUCTINOPERABLE", true, DBNull.Value).ToString();
						newRow["CAT"]               = false;
                        // GetCATValue turns a stored "Yes" into the current language's YES label,
                        // so this only sets the flag when the incoming code maps to that label;
                        // any other value, including an empty or missing one, leaves CAT false.
                        if (GetCATValue(DBHelper.GetColumnValueAtRow(oRow, "CAT", true, DBNull.Value).ToString()) == LanguageManager.GetCurrentLanguageLabel(LBL_YES))
                        {
                            newRow["CAT"]           = true;
                        }

                        newRow["PartFailureComments"] = DBHelper.GetColumnValueAtRow(oRow, "PARTFAILURECOMMENTS", true, System.DBNull.Value);
                        mDataTable.Rows.Add(newRow);

                        // update the user entered part numbers and user entered part names tables...
                        AddUserEnteredPartName(newRow["PartName"]);
                        AddUserEnteredPartNumber(newRow["PartNumber"]);
					}
				}

                // Conversion runs after all rows are loaded, so stored reason labels from another
                // language are replaced with the labels of the current report language.
                ConvertTableToCurrentLanguage();
                fileOperationSucceeded = true;
            }
			catch (Exception ex)
			{
				ExceptionWriter.WriteToDBLog(1009, 
                                                    3009,
                                                    MethodBase.GetCurrentMethod().Name, 
                                                    ex.Message);
			}

            // now attach the row change events
            mDataTable.RowChanging += new DataRowChangeEventHandler(mDataTable_RowChanging);
            mDataTable.RowChanged += new DataRowChangeEventHandler(mDataTable_RowChanged);
        }

        /// <summary>
        /// Method to insure that primary and secondary report causes match the target language for the report.
        /// </summary>
        private void ConvertTableToCurrentLanguage()
        {
            try {
                // GetRelationDataset returns null when it fails, and reading Tables from null
                // throws here, so the catch below logs it and leaves every row unconverted.
                DataSet dsData = GetRelationDataset();
                DataTable tblPrimary = dsData.Tables[STR_PRIMARY];
                DataTable tblSecondary = dsData.Tables[STR_SECONDARY];

                string primary, secondary, primaryCode, secondaryCode, id, name;
                foreach (DataRow row in mDataTable.Rows)
                {
                    if (row.RowState == DataRowState.Deleted) continue;
                    primary = row["PrimaryReason"].ToString();
                    secondary = row["SecondaryReason"].ToString();

                    if (primary.Length > 0)
                    {
                        // Primary reasons are matched only on their first character and secondary
                        // reasons on their first two, so the lookup relies on the reason labels
                        // keeping their code prefix in every language. If several labels share
                        // that prefix, the last match wins.
                        primaryCode = primary.Substring(0, 1);
                        foreach (DataRow drPrimary in tblPrimary.Rows)
                        {
                            id = drPrimary["Name"].ToString();
                            // An empty label in the relation file makes Substring throw, and the
                            // catch then stops converting the rest of the table.
                            name = id.Substring(0, 1);
                            if (primaryCode == name)
                            {
                                row["PrimaryReason"] = id;
                            }
                        }
                    }

                    if (secondary.Length > 0)
                    {
                        secondaryCode = secondary.Substring(0, 2);
                        foreach (DataRow drSecondary in tblSecondary.Rows)
                        {
                            id = drSecondary["Name"].ToString();
                            name = id.Substring(0, 2);
                            if (secondaryCode == name)
                            {
                                row["SecondaryReason"] = id;
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                ExceptionWriter.WriteToDBLog(1009,
                                                    3009,
                                                    MethodBase.GetCurrentMethod().Name,
                                                    ex.Message);
            }

        }

        /// <summary>
        /// Primary and Secondary cause data are delivered via xml files.  This method reads the relationship data xml 
        /// into a dataset for referece.
        /// </summary>
        /// <returns>Causes relationship data for the current language.</returns>
        private DataSet GetRelationDataset()
        {
            try {
                string primarySecondaryFilePath = RegHelper.GetPrimarySecondaryFile();
                DataSet dsData = new DataSet();
                dsData.ReadXml(primarySecondaryFilePath);

                foreach (DataRow row in dsData.Tables[STR_PRIMARY].Rows)
                {
                    if (row.RowState != DataRowState.Deleted)
                    {
                        // Each Name is rebuilt from its ID in the current language; Name is what
                        // the conversion above matches on and writes back into the rows.
                        row["Name"] = LanguageManager.GetCurrentLanguageLabel(row["ID"].ToString());
                    }
                }
                foreach (DataRow row in dsData.Tables[STR_SECONDARY].Rows)
                {
                    if (row.RowState != DataRowState.Deleted)
                    {
                        row["Name"] = LanguageManager.GetCurrentLanguageLabel(row["ID"].ToString());
                    }
                }
                return dsData;
            }
            catch (Exception ex)
            {
                ExceptionWriter.WriteToDBLog(1009,
                                                    3009,
                                                    MethodBase.GetCurrentMethod().Name,
                                                    ex.Message);
                return null;
            }
        }

        /// <summary>
        /// Casts '%(YES|NO)%' to keys for xml ('Yes','No').  If others, not expecting them, leave them.
        /// </summary>
        /// <param name="prodInopValue"></param>
        /// <returns></returns>
        private string GetProductInopCode(string prodInopValue)
        {
            string prodInopCode = prodInopValue;
            // Language labels map to the fixed "Yes" and "No" keys, so the XML does not depend on
            // the UI language. Any other text passes through unchanged.
            if (prodInopValue == LanguageManager.GetCurrentLanguageLabel(LBL_YES))
            {
                prodInopCode = "Yes";
            }
            else if (prodInopValue == LanguageManager.GetCurrentLanguageLabel(LBL_NO))
            {
                prodInopCode = "No";
            }
            return prodInopCode;
        }

        /// <summary>
        /// Casts 'Yes/No' from xml to %(YES|NO)% used in front end
        /// </summary>
        /// <param name="prodInopCode"></param>
        /// <returns></returns>
        private string GetProductInopValue(string prodInopCode)
        {
            string prodInopValue = prodInopCode;
            if (prodInopCode == "Yes")
            {
                prodInopValue = LanguageManager.GetCurrentLanguageLabel(LBL_YES);
            }
            else if (prodInopCode == "No")
            {
                prodInopValue = LanguageManager.GetCurrentLanguageLabel(LBL_NO);
            }
            return prodInopValue;
        }

        /// <summary>
        /// Dot Net stores Yes as true, No as false.  Xml needs Yes/No
        /// </summary>
        /// <param name="CATValue"></param>
        /// <returns></returns>
        private string GetCATCode(bool CATValue)
        {
            // A bool has only two values, so the result is always "Yes" or "No"; the default is
            // never returned unchanged.
            string CATCode = "Yes";
            if (CATValue)
            {
                CATCode = "Yes";
            }
            else if (!CATValue)
            {
                CATCode = "No";
            }
            return CATCode;
        }

        /// <summary>
        /// Xml stores Yes/No.  Need Yes/No for checkbox
        /// </summary>
        /// <param name="CATCode"></param>
        /// <returns></returns>
        private string GetCATValue(string CATCode)
        {
            string CATValue = CATCode;
            if (CATCode == "Yes")
            {
                CATValue = LanguageManager.GetCurrentLanguageLabel(LBL_YES);
            }
            else if (CATCode == "No")
            {
                CATValue = LanguageManager.GetCurrentLanguageLabel(LBL_NO);
            }
            return CATValue;
        }

        /// <summary>
        /// Method to delete all the rows with the given Segment name.
        /// </summary>
		/// <param name="strSegmentName"> Unique name of Segment.</param>
		public void DeleteSegment(string strSegmentName)
		{
			// The loop runs backwards because Remove shifts later rows down. Rows that were only
			// added are removed outright, because they have no database row to delete, while
			// loaded rows are marked Deleted so Update removes them from the database.
			for (int i=mDataTable.Rows.Count-1; i>=0; i--)
			{
				DataRow oRow = mDataTable.Rows[i];
				if (oRow.RowState != DataRowState.Deleted)
				{
					if (oRow["SegmentNo"].ToString() == strSegmentName)
					{
                        if (oRow.RowState == DataRowState.Added)
                        {
                            mDataTable.Rows.Remove(oRow);
                        }
                        else
                        {
						    oRow.Delete();
                        }
					}
				}
			}
        }

        /// <summary>
        /// Method to rename all the rows with the current Segment name.
        /// </summary>
        /// <param name="newSegmentName"> New unique name of Segment.</param>
        public void RenameCurrentSegment(string newSegmentName)
        {
            try
            {
                // Rename the SIS Table with new segment name.
                if (mdtSISTable != null)
                {
                    for (int i = 0; i < mdtSISTable.Rows.Count; i++)
                    {
                        DataRow drSISTable = mdtSISTable.Rows[i];
                        if (drSISTable.RowState != DataRowState.Deleted)
                        {
                            // Rows are matched against the old CurrentSegment, so that property
                            // must still hold the old name until both tables are renamed. It is
                            // updated last for this reason.
                            if (drSISTable["SegmentNo"].ToString() == CurrentSegment)
                            {
                                drSISTable.BeginEdit();
                                drSISTable["SegmentNo"] = newSegmentName;
                                drSISTable.EndEdit();
                            }
                        }

                    }
                }
                // Rename each row in the data table with new segment name.
                for (int i = 0; i < mDataTable.Rows.Count; i++)
                {
                    DataRow dr = mDataTable.Rows[i];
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
                // Finally change the current segment earlier name to new segment name.
                CurrentSegment = newSegmentName;
            }
            catch (Exception ex)
            {
                ExceptionWriter.WriteToDBLog(1009, 3008, MethodBase.GetCurrentMethod().Name, ex.Message);
                // Unlike most methods here, a rename failure is rethrown after logging, so the
                // caller can stop when the two tables may be left half renamed.
                throw new Exception("Error in renaming segment in PCF", ex);
            }
        }

        /// <summary>
		/// Retrieves data for the Part Causing Failure node from the Database and stores it in a base DataTable
		/// </summary>
		public void RetrieveFromDB()
		{
			try
			{
				// build the DB Path
				string dbPath		= RegHelper.GetDBLocation();

				// Build the Select query for retrieving data for Part Causing Failure node from the database.
                string strSelectQuery  = CreateSelectQuery();
				mDataAccess = new DataAccess(dbPath, strSelectQuery, "");
                
				// Store the base data table
				mDataTable = mDataAccess.DataTable;
				mDataTable.TableName = "PartCausingFailure";

				// Detach the row changed event so that we don't mark node dirty as soon 
				// as we load data
                mDataTable.RowChanged -= new DataRowChangeEventHandler(mDataTable_RowChanged);
				// Retrieve data
				mDataAccess.Retrieve();
                // RowChanging is added without a prior removal, so each reload after a save
                // attaches one more copy. Its body is empty, so the extra copies have no effect.
                mDataTable.RowChanging += new DataRowChangeEventHandler(mDataTable_RowChanging);

                // Attach the row changed event 
                // this event assigns the current segment to new records
                // and marks the node dirty
                mDataTable.RowChanged += new DataRowChangeEventHandler(mDataTable_RowChanged);
            }
			catch (Exception ex)
			{
				ExceptionWriter.WriteToDBLog(1009, 
                                                    3009,
                                                    MethodBase.GetCurrentMethod().Name, 
                                                    ex.Message);
			}
		}

		/// <summary>
		/// Method to save to the Underlying Database
		/// </summary>
		public void SaveToDB()
		{
			fileOperationSucceeded = false;
			try 
			{
				// Add the foreign key to the table before saving
				foreach(DataRow oRow in mDataTable.Rows)
				{
					if (oRow.RowState != DataRowState.Deleted)
					{
						oRow["WOID"] = mintWorkOrderID;
                        // Every live row gets the work order as its foreign key and an empty
                        // OperationNo before Update; rows marked Deleted are skipped because their
                        // fields cannot be written.
                        oRow["OperationNo"] = string.Empty;

                    }
				}
				mDataAccess.Update();
				fileOperationSucceeded = true;
				//After save again retrieve from table
				RetrieveFromDB();
			}
			catch(Exception ex)
			{
				ExceptionWriter.WriteToDBLog(1009, 
                                                    3002,
                                                    MethodBase.GetCurrentMethod().Name, 
                                                    ex.Message);
			}
            // On Save the current segment needs to get set back again.
            this.CurrentSegment = this.m_strCurrentSegment;
		}

		/// <summary>
		/// Creates the Data Retrieval SQL Query 
		/// </summary>
		/// <returns>Select SQL Query for retreiving data.</returns>
		private string CreateSelectQuery()
		{
			// The work order ID is an int, so appending it cannot inject SQL text. It must be set
			// before RetrieveFromDB runs, and the constructor runs that while the ID is still 0.
			string strSelectQuery = QUERY_SELECT + mintWorkOrderID;
			return strSelectQuery;
		}


		#region BASE TABLE EVENTS

		/// <summary>
		/// Assigns the current segment to a newly added record and marks the node dirty.
		/// </summary>
		/// <param name="sender">The sender of the event.</param>
		/// <param name="e">The arguments of the event.</param>
		private void mDataTable_RowChanged(object sender, DataRowChangeEventArgs e)
		{
			DataRowAction actionType = e.Action;
			if (actionType == DataRowAction.Add)
			{
				// Any newly added row is stamped with the current segment, overriding whatever
				// segment it was given; SetData detaches this handler while loading so loaded rows
				// keep their own segment.
				e.Row["SegmentNo"] = m_strCurrentSegment;
			}
            // Mark the node dirty
            MarkDirty();
		}

		private void mDataTable_RowChanging(object sender, DataRowChangeEventArgs e)
		{
        }

        /// <summary>
        /// Method to add the given part number if it was not earlier added.
        /// </summary>
        /// <param name="partNumber"></param>
        public void AddUserEnteredPartNumber(object partNumber)
        {
            try
            {
                // A null partNumber is not DBNull and passes the next check, then ToString throws
                // and the catch only logs the error.
                if (mdtUserEnteredPartNumbers == null || mdtAllPartNumbers == null) return;
                if (partNumber == System.DBNull.Value) return;
                // DBNull and empty values are ignored, so the pick lists never hold a blank entry.
                // The user list and the merged list are updated independently, so a number already
                // in one is still added to the other.
                if (partNumber.ToString() == "") return;

                if (mdtUserEnteredPartNumbers.Rows.Find(partNumber) == null)
                {
                    DataRow drPartNumber = mdtUserEnteredPartNumbers.NewRow();
                    drPartNumber["PartNumber"] = partNumber;
                    mdtUserEnteredPartNumbers.Rows.Add(drPartNumber);
                }
                if (mdtAllPartNumbers.Rows.Find(partNumber) == null)
                {
                    DataRow drPartNumber = mdtAllPartNumbers.NewRow();
                    drPartNumber["PartNumber"] = partNumber;
                    mdtAllPartNumbers.Rows.Add(drPartNumber);
                }
            }
            catch( Exception ex )
            {
                ExceptionWriter.WriteToDBLog(1009, 3008, MethodBase.GetCurrentMethod().Name, ex.Message);
            }
        }

        /// <summary>
        /// Method to add the given part name if it was not earlier added.
        /// </summary>
        /// <param name="partName"></param>
        public void AddUserEnteredPartName(object partName)
        {
            try
            {
                if (mdtUserEnteredPartNames == null || mdtAllPartNames == null) return;
                if (partName == System.DBNull.Value) return;
                if (partName.ToString() == "") return;

                if (mdtUserEnteredPartNames.Rows.Find(partName) == null)
                {
                    DataRow drPartName = mdtUserEnteredPartNames.NewRow();
                    drPartName["PartName"] = partName;
                    mdtUserEnteredPartNames.Rows.Add(drPartName);
                }
                if (mdtAllPartNames.Rows.Find(partName) == null)
                {
                    DataRow drPartName = mdtAllPartNames.NewRow();
                    drPartName["PartName"] = partName;
                    mdtAllPartNames.Rows.Add(drPartName);
                }
            }
            catch (Exception ex)
            {
                ExceptionWriter.WriteToDBLog(1009, 3008, MethodBase.GetCurrentMethod().Name, ex.Message);
            }
        }
		#endregion
        #endregion
	}
}
