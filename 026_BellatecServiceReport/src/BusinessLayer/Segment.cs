using System;
using System.Data;
using System.Data.SqlClient;
using System.Text;
using Bellatec.ServiceReport.Data;
using Bellatec.ServiceReport.Utility;
using Bellatec.ServiceReport.Exceptions;


namespace Bellatec.ServiceReport.BusinessLayer
{
	/// <summary>
	/// Business object holding the segments and operations of a service report.
	/// </summary>
	internal class Segment : BusinessBase
	{
		#region Local Declarations

		private const string QUERY_SELECT	= @"SELECT WOID, SegmentNo, SegmentDesc, OperationNo, OperationDesc From Segment Where WOID = ";
		private const string VIEW_SORT_DIRECTION = @" ASC";
		private const int SEGMENT_DESCRIPTION_LENGTH = 50;

		private DataTable						mDataTable;
		private DataAccess						mDataAccess;
		private int								mintWOID;
		private string							mstrCurrentSegment;
		private string							mstrCurrentOperation;
		private Preferences						preferences;
		private string							strDBLoc = RegHelper.GetDBLocation();
		
		private Labor mLabor;
		private Parts mParts;
		private PartCausingFailure  mPCF;
		private RepairBackground mRepairBackground;
		private SegmentInfo mSegmentInfo;
		private MiscCosts mMiscCosts;
		private Mileage mMileage;
		private bool fileOperationSucceeded;
		


		#endregion

		#region Constructors

		/// <summary>
		/// <h4 class="dtH4"><font face="Verdana" color="#0000FF" size="4" style="FONT-WEIGHT: normal">Creates a Segment BO.</font></h4>
		/// </summary>
		public Segment()
		{
			try
			{
				mLabor = new Labor();
				mParts = new Parts();
				mPCF = new PartCausingFailure();
				mRepairBackground = new RepairBackground();
				mSegmentInfo = new SegmentInfo();
				mMiscCosts = new MiscCosts();
				mMileage = new Mileage();
				preferences = Preferences.Instance;

				
				// Create the data access object and sql queries
				string strDB		 = RegHelper.GetDBLocation();
				string strSelQuery	 = CreateSelectQuery();
				
				mDataAccess			 = new DataAccess(strDB, strSelQuery, "");
				mDataTable			 = mDataAccess.DataTable;
				mDataTable.TableName = "Segment"; 
				mDataTable.Columns.Add(new DataColumn("SegmentDisplayDesc", typeof(string)));
				
				SetDataTableSorting();
					
				AddDefaultSegment();

			}
			catch (Exception ex)
			{
                //add logs
                ExceptionWriter.WriteToDBLog(ApplicationID.Segment,
                    ErrorTypes.ERR_WINDOWSFORM,
                    System.Reflection.MethodBase.GetCurrentMethod().Name,
                    ex.Message);
				throw new Exception(ex.Message + " | " + (ex.InnerException != null ? ex.InnerException.Message : string.Empty));
			}
		}

        

		#endregion

		#region Properties

		/// <summary>
		/// <h4 class="dtH4">The id of the work order for this report.</h4>
		/// </summary>
		public int WOID
		{
			get{return mintWOID;}
			set{mintWOID = value;}
		}

		/// <summary>
		/// <h4 class="dtH4">Gets the name of the current segment as seen in the UI.</h4>
		/// </summary>
		/// <example>
		/// SEG
		/// </example>
		public string CurrentSegment
		{
			get{return mstrCurrentSegment;}
		}

		/// <summary>
		/// <h4 class="dtH4">Gets the name of the current operation as seen in the UI.</h4>
		/// </summary>
		/// <example>
		/// OP0
		/// </example>
		public string CurrentOperation
		{
			get{return mstrCurrentOperation;}
		}

		/// <summary>
		/// <h4 class="dtH4">Gets the display name for the current selection.</h4>
		/// </summary>
		/// <example>
		/// SEG -> SEG-Description
		/// 
		///		OP0 -> OP0-Description		
		/// </example>
		public string CurrentSelection
		{
			get{ return FormatSegmentOperationForDisplay(this.CurrentSegment, this.GetSegmentDesc(this.CurrentSegment), this.CurrentOperation, this.GetOperationDesc(this.CurrentSegment, this.CurrentOperation));}
		}

		/// <summary>
		/// <h4 class="dtH4">Checks whether the Current Selection is an operation.</h4>
		/// </summary>
		public bool OperationIsSelected
		{
			// An empty operation name marks a segment row, so any non-empty operation means an
			// operation is selected.
			get{return (CurrentOperation != string.Empty);}
		}


		/// <summary>
		/// <h4 class="dtH4">Checks whether the Current Selection is a Segment</h4>
		/// </summary>
		public bool SegmentIsSelected
		{
			// A segment counts as selected only when no operation is selected, so the two flags
			// are never both true.
			get{return (CurrentSegment != string.Empty && CurrentOperation == string.Empty);}
		}

		/// <summary>
		/// <h4 class="dtH4">Gets the number of both Segment and Operations.</h4>
		/// </summary>

		public int NumberOfSegmentsAndOperations
		{
			// This count also includes rows marked deleted that have not yet been written to the
			// database.
			get{return this.SegmentOperationTable.Rows.Count;}
		}

        
		/// <summary>
		/// <h4 class="dtH4">Gets the number of unique Segments (no operations specified).</h4>
		/// </summary>
		public int NumberOfSegments
		{
			get{
				int iSegCount = 0;
				// Rows marked deleted stay in the table until the next update and are skipped
				// here; touching their columns would throw.
				foreach(DataRow row in this.SegmentOperationTable.Rows)
				{
					if(row.RowState != DataRowState.Deleted)
					{
						// Segment rows carry an empty OperationNo, so only those are counted and
						// operations are left out.
						if(row["OperationNo"].ToString() == string.Empty)
							iSegCount++;
					}
				}

				return iSegCount;
			}
		}

        

		/// <summary>
		/// <h4 class="dtH4">Gets a reference to the labor business object.</h4>
		/// </summary>
		public Labor LaborSection
		{
			get
			{
				return mLabor;
			}
		}

		/// <summary>
		/// <h4 class="dtH4">Gets a reference to the Parts business object.</h4>
		/// </summary>
		public Parts PartsSection
		{
			get
			{
				return mParts;
			}
		}

		/// <summary>
		/// <h4 class="dtH4">Gets a reference to the Part Causing Failure business object.</h4>
		/// </summary>
		public PartCausingFailure PCFSection
		{
			get
			{
				return mPCF;
			}
		}

		/// <summary>
		/// <h4 class="dtH4">Gets a reference to the Repair Background business object.</h4>
		/// </summary>
		public RepairBackground RepairBackgroundSection
		{
			get
			{
				return mRepairBackground;
			}
		}
	
		/// <summary>
		/// <h4 class="dtH4">Gets a reference to the SegmentInfo business object.</h4>
		/// </summary>
		public SegmentInfo SegmentInfoSection
		{
			get
			{
				return mSegmentInfo;
			}
		}

		/// <summary>
		/// <h4 class="dtH4">Gets a reference to the misc costs business object.</h4>
		/// </summary>
		public MiscCosts MiscCostsSection
		{
			get
			{
				return mMiscCosts;
			}
		}



		/// <summary>
		/// <h4 class="dtH4">Gets a reference to the Mileage business object.</h4>
		/// </summary>
		public Mileage MileageSection
		{
			get
			{
				return mMileage;
			}
		}

		/// <summary>
		/// <h4 class="dtH4">Gets the Segment & Operation Table.</h4>
		/// </summary>
		public DataTable SegmentOperationTable
		{
			get
			{
				return this.mDataTable;
			}
		}

		/// <summary>
		/// <h4 class="dtH4">Gets the Segment & Operation View.</h4>
		/// </summary>
		public DataView SegmentTableView
		{
			get
			{
				DataView dataView = new DataView(this.mDataTable); 
				// Shows only segment rows, read-only, ordered by segment name; a fresh view is
				// built on every call.
				dataView.RowFilter = "OperationNo = ''";
				dataView.Sort = "SegmentNo ASC";
				dataView.AllowDelete = false;
				dataView.AllowEdit = false;
				dataView.AllowNew = false;

				return dataView;
			}
		}


		/// <summary>
		/// <h4 class="dtH4">Gets the IsDirty Status.</h4>
		/// </summary> 
		public override bool IsDirty
		{
			get
			{
				if(mLabor.IsDirty || mMiscCosts.IsDirty || mMileage.IsDirty ||
					mPCF.IsDirty || mRepairBackground.IsDirty || mSegmentInfo.IsDirty || mParts.IsDirty || base.IsDirty)
					return true;
				
				return false;
			}
		}

		/// <summary>
		/// <h4 class="dtH4">Gets whether the SaveToFile() or LoadFromFile() method finished successfully.</h4>
		/// </summary>
		public bool FileOperationSucceeded
		{
			get
			{
				// The combined flag is true only when this object and every section report
				// success; a failure in any single section makes it false.
				if(!mLabor.FileOperationSucceeded || !mMiscCosts.FileOperationSucceeded || 
					!mMileage.FileOperationSucceeded || !mPCF.FileOperationSucceeded ||
					!mRepairBackground.FileOperationSucceeded || !mSegmentInfo.FileOperationSucceeded 
					|| !mParts.FileOperationSucceeded || !fileOperationSucceeded)
					return false;
				else
					return true;
			}
			// RepairBackground's flag is not set here, so its earlier state still counts in the
			// getter.
			set
			{
				fileOperationSucceeded = value;
				mLabor.FileOperationSucceeded = value;
				mMiscCosts.FileOperationSucceeded = value;
				mMileage.FileOperationSucceeded = value;
				mPCF.FileOperationSucceeded = value;
				mSegmentInfo.FileOperationSucceeded = value;
				mParts.FileOperationSucceeded = value;
			}
		}
		#endregion

		#region Class Methods

		/// <summary>
		/// <h4 class="dtH4">Set the Segment and Operation as the current selection in the UI.</h4>
		/// </summary>
		/// <param name="segmentNo">The segment name.</param>
		/// <param name="operationNo">The operation name, empty for the segment itself.</param>
		public void SetCurrentSegmentAndOperation(string segmentNo, string operationNo)
		{
			try
			{
				// check for changes in current sgement/operation
				// and then update the display
				if(mDataTable.Rows.Contains(new object[]{this.WOID, segmentNo, operationNo}) == false)
					throw new Exception("Invalid Segment/Operation Name... Cannot change the current segment/operation");

				mstrCurrentSegment = segmentNo;
				mstrCurrentOperation = operationNo;
				mLabor.SetCurrentSegmentAndOperation(mstrCurrentSegment, mstrCurrentOperation);
				mRepairBackground.SetCurrentSegmentAndOperation(mstrCurrentSegment, mstrCurrentOperation);
				// The descriptions are set on SegmentInfo before its selection changes, so it
				// already holds them when the new selection is applied.
				mSegmentInfo.CurrentSegmentDesc = GetSegmentDesc(mstrCurrentSegment);
				mSegmentInfo.CurrentOperationDesc = GetOperationDesc(mstrCurrentSegment, mstrCurrentOperation);
				mSegmentInfo.SetCurrentSegmentAndOperation(mstrCurrentSegment, mstrCurrentOperation);
				mMiscCosts.SetCurrentSegmentAndOperation(mstrCurrentSegment, mstrCurrentOperation);
				mMileage.SetCurrentSegmentAndOperation(mstrCurrentSegment, mstrCurrentOperation);
				// Failed parts and order parts are kept per segment only, so they receive just the
				// segment name.
				mPCF.CurrentSegment = mstrCurrentSegment;
				mParts.CurrentSegment = mstrCurrentSegment;
				// Sorting is reapplied after every selection so the default view stays ordered by
				// segment and then operation.
				SetDataTableSorting();

			}
			catch(Exception ex)
			{
                //add logs
                ExceptionWriter.WriteToDBLog(ApplicationID.Segment,
                    ErrorTypes.ERR_WINDOWSFORM,
                    System.Reflection.MethodBase.GetCurrentMethod().Name,
                    ex.Message);

                throw ex;
			}
		}
			
		/// <summary>
		/// <h4 class="dtH4">Sets the current segment to the one specified.</h4>
		/// </summary>
		/// <param name="segmentNo">the segment name</param>
		public void SetCurrentSegment(string segmentNo)
		{
			SetCurrentSegmentAndOperation(segmentNo, string.Empty);
		}

		/// <summary>
		/// <h4 class="dtH4">Gets the Description of a Segment.</h4>
		/// </summary>
		/// <param name="SelectedSegment">The name of the selected segment</param>
		public string GetSegmentDesc(string SelectedSegment)
		{
			string segmentDesc = "";
			
			// Find relies on the (WOID, SegmentNo, OperationNo) key; a segment that is not found
			// gives an empty description rather than null.
			if(mDataTable.Rows.Count >= 1)
			{
				// Uses an empty operation name to reach the segment row, not one of its
				// operations.
				DataRow row = mDataTable.Rows.Find(new object[]{this.WOID, SelectedSegment, string.Empty});

				if(row != null)
				{
					segmentDesc = row["SegmentDesc"].ToString();
				}
			}

			return segmentDesc;
		}

		/// <summary>
		/// <h4 class="dtH4">Gets the Description of an Operation in a Segment.</h4>
		/// </summary>
		/// <param name="SelectedSegment">The name of the selected segment</param>
		/// <param name="SelectedOperation">The name of the selected operation</param>
		public string GetOperationDesc(string SelectedSegment, string SelectedOperation)
		{
			string segmentDesc = "";

			if(mDataTable.Rows.Count >= 1)
			{
				DataRow row = mDataTable.Rows.Find(new object[]{this.WOID, SelectedSegment, SelectedOperation});
				
				if(row != null)
				{
					segmentDesc = row["OperationDesc"].ToString();
				}
			}

			return segmentDesc;
		}


		/// <summary>
		/// <h4 class="dtH4">Builds the XML of all segments with their operations and sections.</h4>
		/// </summary>
		/// <param name="forPrint">Whether the XML is built for printing.</param>
		/// <returns>The segments XML, or an empty string on error.</returns>
		public string GetXML(bool forPrint)
		{
			StringBuilder segmentXML=new StringBuilder("");
			string strSegment,strSegmentDesc;
	
			try
			{
				// Stays false until the whole XML has been built, so an exception leaves the flag
				// false and an empty string is returned.
				fileOperationSucceeded = false;
				
				/*<SEGMENTS 
					SEGMENTNO  = 
					SEGMENTDESC =
				>

					<OPERATION
					<PARTFAILEDREC
					<LABORDETAILSREC
					<MISCCOSTSREC
					<MILEAGEREC
					<REPAIRBKG
					<SEGMENTINFO
				</SEGMENTS>
				*/
				segmentXML.Append("<SEGMENTS>");

				foreach(System.Data.DataRow row in this.mDataTable.Rows)
				{
					if(row.RowState != DataRowState.Deleted)
					{
						// Each SEGMENT element is written once, from its segment row; its
						// operations are written inside it by GetOperationXML.
						if(row["OperationNo"].ToString() == string.Empty)
						{
							strSegment = row["SegmentNo"].ToString();
							strSegmentDesc = row["SegmentDesc"].ToString();
							if(row.RowState != System.Data.DataRowState.Deleted && strSegment.Length >0)
							{
								// Only descriptions go through PrepareXMLData; segment names are
								// written as they stand and rely on having been validated when
								// they were added.
								segmentXML.Append("<SEGMENT SEGMENTNO=\"" + strSegment +"\" SEGMENTDESC=\""+ XMLHelper.PrepareXMLData(strSegmentDesc) +"\">");
								segmentXML.Append(this.GetOperationXML(strSegment,forPrint));
								segmentXML.Append(this.mPCF.GetXML(strSegment,forPrint));
								segmentXML.Append(this.mLabor.GetXML(strSegment,forPrint));
								segmentXML.Append(this.mMiscCosts.GetXML(strSegment,forPrint));
								segmentXML.Append(this.mMileage.GetXML(strSegment,forPrint));
								segmentXML.Append(this.mRepairBackground.GetXML(strSegment,forPrint));
								segmentXML.Append(this.mSegmentInfo.GetXML(strSegment,forPrint));
								// Parts are written at segment level only, and after the other
								// sections, so their element comes last inside SEGMENT.
								segmentXML.Append(this.mParts.GetXML(strSegment,forPrint));
								segmentXML.Append("</SEGMENT>");
							}
						}
					}
				}

				segmentXML.Append("</SEGMENTS>");
			}
			catch(Exception ex)
			{
                //add logs
                ExceptionWriter.WriteToDBLog(ApplicationID.Segment,
                    ErrorTypes.ERR_XMLPROCESSING,
                    System.Reflection.MethodBase.GetCurrentMethod().Name,
                    ex.Message);

				return string.Empty;
			}
			fileOperationSucceeded = true;
			return segmentXML.ToString();
		}

		/// <summary>
		/// <h4 class="dtH4">Builds the XML of the operations of a segment.</h4>
		/// </summary>
		/// <param name="segmentNo">The segment whose operations are written.</param>
		/// <param name="forPrint">Whether the XML is built for printing.</param>
		/// <returns>The operations XML, or an empty string on error.</returns>
		public string GetOperationXML(string segmentNo,bool forPrint)
		{
			StringBuilder operationXML=new StringBuilder("");
			string  strOprNo,strOprDesc;
	
			try
			{
				/*<OPERATIONS 
					OPERATIONNO  = 
					OPERATIONDESC =
				>

				<OPERATION
				<LABORDETAILSREC
				<MISCCOSTSREC
				<MILEAGEREC
				<REPAIRBKG
				<SEGMENTINFO>
				
				</OPERATIONS>
				*/
				operationXML.Append("<OPERATIONS>");

				foreach(System.Data.DataRow row in this.mDataTable.Rows)
				{
					if(row.RowState != DataRowState.Deleted)
					{
						// Matches this segment's operation rows; the segment row itself has an
						// empty OperationNo and is left out.
						if( (row["SegmentNo"].ToString() == segmentNo) && (row["OperationNo"].ToString() != string.Empty))
						{
							strOprNo = row["OperationNo"].ToString();
							strOprDesc = row["OperationDesc"].ToString();
							if(row.RowState != System.Data.DataRowState.Deleted )
							{
								// The failed-part and parts sections have no operation-level XML,
								// so only five sections are written for each operation.
								operationXML.Append("<OPERATION OPERATIONNO=\"" + strOprNo +"\" OPERATIONDESC=\""+ XMLHelper.PrepareXMLData(strOprDesc) +"\">");
								operationXML.Append(this.mLabor.GetXML(segmentNo, strOprNo, forPrint));
								operationXML.Append(this.mMiscCosts.GetXML(segmentNo, strOprNo, forPrint));
								operationXML.Append(this.mMileage.GetXML(segmentNo, strOprNo, forPrint));
								operationXML.Append(this.mRepairBackground.GetXML(segmentNo, strOprNo, forPrint));
								operationXML.Append(this.mSegmentInfo.GetXML(segmentNo, strOprNo,forPrint));
								operationXML.Append("</OPERATION>");
							}
						}
					}
				}

				operationXML.Append("</OPERATIONS>");
			}
			catch(Exception ex)
			{
                //add logs
                ExceptionWriter.WriteToDBLog(ApplicationID.Segment,
                    ErrorTypes.ERR_XMLPROCESSING,
                    System.Reflection.MethodBase.GetCurrentMethod().Name,
                    ex.Message);

				return string.Empty;
			}
			
			return operationXML.ToString();
		}

		/// <summary>
		/// <h4 class="dtH4">Loads the segments and all sections from a report data set.</h4>
		/// </summary>
		/// <param name="dsReport">The report data set.</param>
		public void SetData(DataSet dsReport)
		{
			this.fileOperationSucceeded = false;
			DataSet tempReportSet = new DataSet();
			try
			{
				
				// Clears existing rows so the load starts empty; if the clear throws, the data set
				// is still copied in the catch.
				mDataTable.Rows.Clear();
				// Work is done on a copy so that changes made while loading never reach the
				// caller's data set.
				tempReportSet = dsReport.Copy();
			}
			catch(Exception ex)
			{
                //add logs
                ExceptionWriter.WriteToDBLog(ApplicationID.Segment,
                    ErrorTypes.ERR_DATAPROCESSING,
                    System.Reflection.MethodBase.GetCurrentMethod().Name,
                    ex.Message);

                tempReportSet = dsReport.Copy();
			}

			
			
			try
			{
				// Make sure that the segments are there in all the tables, else add them
				if(tempReportSet.Tables["SEGMENTINFO"] != null)
				{
					// Every section table is first scanned for segment and operation names, so a
					// segment found in any section gets its own row before that section is loaded.
					GetSegmentsAndOperationsFromTable(tempReportSet.Tables["SEGMENTINFO"]);

					mSegmentInfo.SetData(tempReportSet.Tables["SEGMENTINFO"]);
				}

				if(tempReportSet.Tables["LABORDETAILSREC"] !=null)
				{
					GetSegmentsAndOperationsFromTable(tempReportSet.Tables["LABORDETAILSREC"]);
					
					mLabor.SetData(tempReportSet.Tables["LABORDETAILSREC"]);
					// Get employee ID from header
					mLabor.EmployeeID = dsReport.Tables["REPHEADER"].Rows[0]["EMPLOYEEID"].ToString();
					
				}

				if(tempReportSet.Tables["PARTFAILEDREC"]!=null)
				{
					GetSegmentsAndOperationsFromTable(tempReportSet.Tables["PARTFAILEDREC"]);

					mPCF.SetData(tempReportSet.Tables["PARTFAILEDREC"]);
				}

				if(tempReportSet.Tables["MISCCOSTSREC"]!=null)
				{
					GetSegmentsAndOperationsFromTable(tempReportSet.Tables["MISCCOSTSREC"]);
					
					mMiscCosts.SetData(tempReportSet.Tables["MISCCOSTSREC"]);
					mMiscCosts.EmployeeID = dsReport.Tables["REPHEADER"].Rows[0]["EMPLOYEEID"].ToString();
				}

				if(tempReportSet.Tables["MILEAGEREC"]!=null)
				{
					GetSegmentsAndOperationsFromTable(tempReportSet.Tables["MILEAGEREC"]);
					
					mMileage.SetData(tempReportSet.Tables["MILEAGEREC"]);
					mMileage.EmployeeID = dsReport.Tables["REPHEADER"].Rows[0]["EMPLOYEEID"].ToString();
				}

				if(tempReportSet.Tables["REPAIRBKG"]!=null)
				{
					GetSegmentsAndOperationsFromTable(tempReportSet.Tables["REPAIRBKG"]);

					mRepairBackground.SetData(tempReportSet.Tables["REPAIRBKG"]);

				}

				// The order-part table takes precedence; PARTINFO is read only when PARTORDERREC
				// is absent.
				if(tempReportSet.Tables["PARTORDERREC"] != null)
				{
					GetSegmentsAndOperationsFromTable(tempReportSet.Tables["PARTORDERREC"]);

					mParts.SetData(tempReportSet);
				}
				else if (tempReportSet.Tables["PARTINFO"]!=null)
				{
					GetSegmentsAndOperationsFromTable(tempReportSet.Tables["PARTINFO"]);

					mParts.SetOldVersionData(tempReportSet);
				}

				// If after loading all the tables, there are no segments, add a
				// default segment
				if(mDataTable.Rows.Count == 0)
					AddDefaultSegment();

				// Selects whatever is at row 0 of the table, which is in insertion order rather
				// than the sorted view's order.
				SetCurrentSegment(this.mDataTable.Rows[0]["SegmentNo"].ToString());
				// Reached only when every step succeeded; otherwise the error is logged and the
				// flag stays false.
				this.fileOperationSucceeded = true;
			}
			catch(Exception ex)
			{
                //add logs
                ExceptionWriter.WriteToDBLog(ApplicationID.Segment,
                    ErrorTypes.ERR_DATAPROCESSING,
                    System.Reflection.MethodBase.GetCurrentMethod().Name,
                    ex.Message);
			}
		}

		/// <summary>
		/// <h4 class="dtH4">Gets segments and operations from the table.</h4>
		/// </summary>
		/// <param name="dt">The table to get the operations and segments from.</param>
		private void GetSegmentsAndOperationsFromTable(DataTable dt)
		{
			try
			{
				// Add each segment/operation that is not found yet
				foreach(DataRow row in dt.Rows)
				{
					// if the row is deleted, forget it
					if(row.RowState != DataRowState.Deleted)
					{
						// Read all the operations and segments from these
						// tables and add them to our table
						string strSegName  = DBHelper.GetColumnValueAtRow(row, "SEGMENT",   true,"").ToString();
						// Names that cannot be made valid fall back to the default segment, so
						// their rows are merged into it.
						strSegName = ValidationHelper.MakeValidSegmentName(strSegName, false);
						if(strSegName == string.Empty)
						{
							strSegName = this.preferences.DefaultSegmentNumber;
							ExceptionWriter.WriteToDBLog(ApplicationID.Segment, ErrorTypes.ERR_DATAPROCESSING,
								System.Reflection.MethodBase.GetCurrentMethod().Name, "Invalid segment name encountered during load");
						}
						string strSegDesc  = DBHelper.GetColumnValueAtRow(row, "SEGMENTDESC",   true,"").ToString();
						string strOprName  = DBHelper.GetColumnValueAtRow(row, "OPERATION",   true,"").ToString();
						strOprName = ValidationHelper.MakeValidOperationName(strOprName, false);
						string strOprDesc  = DBHelper.GetColumnValueAtRow(row, "OPERATIONDESC", true,"").ToString();
					
						// Adds only pairs not already present, so the same segment repeated across
						// several tables gives a single row.
						DataRow segRow = mDataTable.Rows.Find(new object[]{this.mintWOID, strSegName, strOprName});
						if(segRow == null) 
						{
							// Add the segment
							this.AddSegmentOperation(strSegName, strSegDesc, strOprName, strOprDesc);
						}
					}

				}
			}
			catch(Exception ex)
			{
                //add logs
                ExceptionWriter.WriteToDBLog(ApplicationID.Segment,
                    ErrorTypes.ERR_DATAPROCESSING,
                    System.Reflection.MethodBase.GetCurrentMethod().Name,
                    ex.Message);
			}
		}

		/// <summary>
		/// <h4 class="dtH4">Addes a new default segment to the report.</h4>
		/// </summary>
		private void AddDefaultSegment()
		{
			try
			{
				System.Data.DataRow row = this.mDataTable.NewRow();
				row.BeginEdit();
				row["SegmentNo"]	= preferences.DefaultSegmentNumber;
				row["SegmentDesc"]	= preferences.DefaultSegmentName;
				// The display text is built before the row is added, so bound views show it at
				// once.
				row["SegmentDisplayDesc"]	= this.FormatSegmentOperationForDisplay(row["SegmentNo"].ToString(), row["SegmentDesc"].ToString(), "", "");
				row["WOID"]			= this.mintWOID;
				row["OperationNo"]	= string.Empty;
				row["OperationDesc"]= string.Empty;
			
				this.mDataTable.Rows.Add(row);
            
				// The row is selected before EndEdit because SetCurrentSegment needs the row to
				// exist in the table, and it is already there once Rows.Add has run.
				this.SetCurrentSegment(row["SegmentNo"].ToString());
				row.EndEdit();
			}
			catch(Exception ex)
			{
                //add logs
                ExceptionWriter.WriteToDBLog(ApplicationID.Segment,
                    ErrorTypes.ERR_WINDOWSFORM,
                    System.Reflection.MethodBase.GetCurrentMethod().Name,
                    ex.Message);
				throw new Exception(ex.Message + " | " + (ex.InnerException != null ? ex.InnerException.Message : string.Empty));
			}
		}

		/// <summary>
		/// <h4 class="dtH4">Adds a new segment to the report.</h4>
		/// <p>The segment is created in both the all 'tables'/'sections' in the 
		/// report, but not in the 'views'.</p>
		/// </summary>
		/// <param name="strSegmentName">The new segment name.</param>
		/// <param name="strSegmentDesc">The new segment description.</param>
		public void AddSegment(string strSegmentName, string strSegmentDesc)
		{
			AddSegmentOperation(strSegmentName, strSegmentDesc, string.Empty, string.Empty);
		}


		/// <summary>
		/// <h4 class="dtH4">Adds a new segment or operation to the report.</h4>
		/// </summary>
		/// <param name="strSegmentName">The new segment name.</param>
		/// <param name="strSegmentDesc">The new segment description.</param>
		/// <param name="strOperationNo">The new operation name, empty for a segment.</param>
		/// <param name="strOperationDesc">The new operation description.</param>
		public void AddSegmentOperation(string strSegmentName, string strSegmentDesc, string strOperationNo, string strOperationDesc)
		{
			// Only the segment name is checked here; the operation name is used as given.
			if(ValidationHelper.IsSegmentNameValid(strSegmentName) == false)
				throw new InvalidNameException("Segment/Operation Name isn't valid");
			
			// Check if this segment already exists in the table 
			DataRow row = mDataTable.Rows.Find(new object[]{this.mintWOID, strSegmentName, strOperationNo});
			if(row != null)
				throw new AlreadyExistsException("This segment/operation already exists");
							
			// Else add this new row to the table(s)
			row = mDataTable.NewRow();
			row.BeginEdit();

			try
			{
				// Descriptions longer than 50 characters are cut to 50, so a 60-character
				// description keeps its first 50.
				if(strSegmentDesc.Length > SEGMENT_DESCRIPTION_LENGTH)
					strSegmentDesc = strSegmentDesc.Substring(0, SEGMENT_DESCRIPTION_LENGTH);
				if(strOperationDesc.Length > SEGMENT_DESCRIPTION_LENGTH)
					strOperationDesc = strOperationDesc.Substring(0, SEGMENT_DESCRIPTION_LENGTH);

				row["WOID"]				= this.mintWOID;
				row["SegmentNo"]		= strSegmentName;
				row["SegmentDesc"]		= strSegmentDesc;
				row["OperationNo"]		= strOperationNo;
				row["OperationDesc"]	= strOperationDesc;
				row["SegmentDisplayDesc"]	= this.FormatSegmentOperationForDisplay(strSegmentName, strSegmentDesc, strOperationNo, strOperationDesc);
		
				mDataTable.Rows.Add(row);
				row.EndEdit();
				MarkDirty();
			}
			catch(Exception ex)
			{
				// CancelEdit leaves the row in the table if the exception came after Rows.Add.
				row.CancelEdit();
                //add logs
                ExceptionWriter.WriteToDBLog(ApplicationID.Segment,
                    ErrorTypes.ERR_WINDOWSFORM,
                    System.Reflection.MethodBase.GetCurrentMethod().Name,
                    ex.Message);
				throw ex;
			}
		}

		/// <summary>
		/// <h4 class="dtH4">Formats the Segment Name and Description or Operation Name and Description
		/// for a nice display in the UI.</h4>
		/// </summary>
		/// <param name="strSegmentName">The segment name.</param>
		/// <param name="strSegmentDesc">The segment description.</param>
		/// <param name="strOperationNo">The operation name.</param>
		/// <param name="strOperationDesc">The operation description.</param>
		/// <example>
		/// SEGMENT1 -> SEGMENT1-Scheduled (for a segment)
		///  
		/// OP0-Quarterly ->   OP0-Quarterly (for an operation)
		/// OP1 -> OP1 (if no description is given, just the operation)
		/// </example>
		/// <returns>A string containing the formatted segment name.</returns>
		public string FormatSegmentOperationForDisplay(string strSegmentName, string strSegmentDesc, string strOperationNo, string strOperationDesc)
		{
			if(strOperationNo == string.Empty)
			{
				if(strSegmentDesc.ToString() == string.Empty)
					return strSegmentName;
				else
					return strSegmentName + "-" + strSegmentDesc;
			}
			else
			{
				if(strOperationDesc.ToString() == string.Empty)
					return "    " + strOperationNo;
				else
					return "    " + strOperationNo + "-" + strOperationDesc;
			}

		}

		/// <summary>
		/// <h4 class="dtH4">Deletes the current segment from the report.</h4>
		/// </summary>
		public void DeleteCurrentSegment()
		{
			// The last remaining segment can never be deleted; NumberOfSegments counts only
			// segment rows that are not deleted.
			if(this.NumberOfSegments > 1)
			{
				try
				{
					// Sections are cleared before the table rows so none of them keeps data for a
					// segment that no longer exists.
					mLabor.DeleteSegment(this.mstrCurrentSegment);
					mMiscCosts.DeleteSegment(this.mstrCurrentSegment);
					mMileage.DeleteSegment(this.mstrCurrentSegment);
					mPCF.DeleteSegment(this.mstrCurrentSegment);
					mParts.DeleteSegment(this.mstrCurrentSegment);
					mRepairBackground.DeleteSegment(this.mstrCurrentSegment);
					mSegmentInfo.DeleteSegment(this.mstrCurrentSegment);

					// Walks backwards because Rows.Remove shifts the indexes of the rows that
					// follow.
					for (int i = this.mDataTable.Rows.Count - 1; i >= 0 ; i--)
					{
						DataRow row = this.mDataTable.Rows[i];
						if(row.RowState != DataRowState.Deleted)
						{
							if(row["SegmentNo"].ToString() == this.CurrentSegment)
							{
								// if the row was never commited back to DB, then just remove it
								// else delete it (it will be deleted when committed to DB later
								// on)
								if(row.RowState == DataRowState.Added)
									this.mDataTable.Rows.Remove(row);
								else
									row.Delete();

								// The current selection still names the deleted segment; callers
								// need to select another one afterwards.
								this.MarkDirty();
							}
						}
					}
				}
				catch(Exception e)
				{
                    //add logs
                    ExceptionWriter.WriteToDBLog(ApplicationID.Segment,
                        ErrorTypes.ERR_WINDOWSFORM,
                        System.Reflection.MethodBase.GetCurrentMethod().Name,
                        e.Message);
					
					throw new Exception("Error in deleting segment", e);
				}
			}
			else
				throw new Exception("Can not delete last segment in the report");
		}


		/// <summary>
		/// <h4 class="dtH4">Deletes the operation currently being modified.</h4>
		/// </summary>
		public void DeleteCurrentOperation()
		{
			// Does nothing when no operation row matches; with an empty CurrentOperation this is
			// the segment row itself.
			DataRow row = this.mDataTable.Rows.Find(new object[]{this.WOID, this.CurrentSegment, this.CurrentOperation});
			if(row != null)
			{
				try
				{
					// Parts and failed parts are per segment, so they have no operation to delete.
					mLabor.DeleteOperation(this.CurrentSegment, this.CurrentOperation);
					mMiscCosts.DeleteOperation(this.CurrentSegment, this.CurrentOperation);
					mMileage.DeleteOperation(this.CurrentSegment, this.CurrentOperation);
					mRepairBackground.DeleteOperation(this.CurrentSegment, this.CurrentOperation);
					mSegmentInfo.DeleteOperation(this.CurrentSegment, this.CurrentOperation);

					// if the row was never commited back to DB, then just remove it
					// else delete it (it will be deleted when committed to DB later
					// on)
					if( row.RowState == DataRowState.Added)
						this.mDataTable.Rows.Remove(row);
					else
						row.Delete();

					this.MarkDirty();
				}
				catch(Exception e)
				{
                    //add logs
                    ExceptionWriter.WriteToDBLog(ApplicationID.Segment,
                        ErrorTypes.ERR_WINDOWSFORM,
                        System.Reflection.MethodBase.GetCurrentMethod().Name,
                        e.Message);
					
					throw new Exception("Error in deleting operation", e);
				}
			}
		}


		/// <summary>
		/// <h4 class="dtH4">Renames the current segment to the newSegmentName.</h4>
		/// <p>This includes the table, and any required data between the
		/// interested sections.</p>
		/// </summary>
		/// <param name="newSegmentName">The new name of the segment.</param>
		/// <param name="newSegmentDesc">The new description of the segment.</param>
		public void RenameCurrentSegment(string newSegmentName, string newSegmentDesc)
		{
			// The name is normalised first, so the comparison below uses the normalised form.
			newSegmentName = ValidationHelper.MakeValidSegmentName(newSegmentName);
			
			if(newSegmentDesc.Length > SEGMENT_DESCRIPTION_LENGTH)
				newSegmentDesc = newSegmentDesc.Substring(0, SEGMENT_DESCRIPTION_LENGTH);

			// Check if the same name is being given as new name for the segment
			// if so, then just fix the description
			try
			{
				// The same name means only the description changes, applied to the segment row and
				// to all of its operation rows.
				if(this.CurrentSegment == newSegmentName)
				{
					foreach(DataRow row in this.mDataTable.Rows)
					{
						if(row.RowState != DataRowState.Deleted)
						{
							if(row["SegmentNo"].ToString() == this.CurrentSegment)
							{
								row.BeginEdit();
								row["SegmentDesc"]		= newSegmentDesc;
								row["SegmentDisplayDesc"]	= this.FormatSegmentOperationForDisplay(row["SegmentNo"].ToString(), row["SegmentDesc"].ToString(), row["OperationNo"].ToString(), row["OperationDesc"].ToString());
								row.EndEdit();
								this.MarkDirty();
							}
						}
					}
					this.mSegmentInfo.CurrentSegmentDesc = GetSegmentDesc(this.CurrentSegment);
					this.mSegmentInfo.SetCurrentSegment(this.CurrentSegment );
					return;
				}
			}
			catch(Exception ex)
			{
                //add logs
                ExceptionWriter.WriteToDBLog(ApplicationID.Segment,
                    ErrorTypes.ERR_WINDOWSFORM,
                    System.Reflection.MethodBase.GetCurrentMethod().Name,
                    ex.Message);
				throw new Exception("Error in renaming segment", ex);
			}

			// If we are here, then the segments are different. 
			// We need to check the if the new segment being asked to rename
			// as has altedy been used. This can cause problems

			foreach(DataRow row in this.mDataTable.Rows)
			{
				if(row.RowState != DataRowState.Deleted)
				{
					if(row["SegmentNo"].ToString() == newSegmentName)
						throw new AlreadyExistsException("Error in renaming segment. New segment name already exists.");
				}
			}
			
			// All ok, continue with the renaming

			try
			{
				foreach(DataRow row in this.mDataTable.Rows)
				{
					if(row.RowState != DataRowState.Deleted)
					{
						if(row["SegmentNo"].ToString() == this.CurrentSegment && row.RowState != System.Data.DataRowState.Deleted)
						{
							row.BeginEdit();
							// Changes a key column on every row of the segment, both the segment
							// row and its operations.
							row["SegmentNo"]   = newSegmentName;
							row["SegmentDesc"]   = newSegmentDesc;
							row["SegmentDisplayDesc"]	= this.FormatSegmentOperationForDisplay(row["SegmentNo"].ToString(), row["SegmentDesc"].ToString(), row["OperationNo"].ToString(), row["OperationDesc"].ToString());
							row.EndEdit();
							this.MarkDirty();
						}
					}
				}

				this.mLabor.RenameCurrentSegment(newSegmentName);
				this.mMiscCosts.RenameCurrentSegment(newSegmentName);
				this.mMileage.RenameCurrentSegment(newSegmentName);
				this.mPCF.RenameCurrentSegment(newSegmentName);
				this.mParts.RenameCurrentSegment(newSegmentName);
				this.mRepairBackground.RenameCurrentSegment(newSegmentName);
				this.mSegmentInfo.RenameCurrentSegment(newSegmentName, newSegmentDesc);

				// Selects the new name last because the old name no longer has a matching row.
				this.SetCurrentSegment(newSegmentName);
			}
			catch(Exception ex)
			{
                //add logs
                ExceptionWriter.WriteToDBLog(ApplicationID.Segment,
                    ErrorTypes.ERR_WINDOWSFORM,
                    System.Reflection.MethodBase.GetCurrentMethod().Name,
                    ex.Message);
				throw new Exception("Error in renaming segment", ex);
			}
		}

		/// <summary>
		/// <h4 class="dtH4">Renames the current operation to newOperationName.
		/// This includes the table, and any required data between the
		/// interested sections.</h4>
		/// </summary>
		/// <param name="newOperationName">The new name of the operation</param>
		/// <param name="newOperationDesc">The new description of the operation</param>
		public void RenameCurrentOperation(string newOperationName, string newOperationDesc)
		{
			newOperationName = ValidationHelper.MakeValidOperationName(newOperationName);
			if(newOperationDesc.Length > SEGMENT_DESCRIPTION_LENGTH)
				newOperationDesc = newOperationDesc.Substring(0, SEGMENT_DESCRIPTION_LENGTH);

			// An empty operation name would turn the row into a segment row, so it is rejected.
			if(newOperationName == string.Empty)
				throw new Exception("Cannot rename to an empty operation name.");

			// Check if the same name is being given as new name for the operation
			// if so, then just fix the description
			try
			{
				if(this.CurrentOperation == newOperationName)
				{
					// Find returns null when the current selection is a segment, and the next line
					// then throws, ending in "Error in renaming operation".
					DataRow row = mDataTable.Rows.Find(new object[]{this.WOID, this.CurrentSegment, this.CurrentOperation});
					row.BeginEdit();
					row["OperationDesc"] = newOperationDesc;
					row["SegmentDisplayDesc"]	= this.FormatSegmentOperationForDisplay(this.CurrentSegment, this.GetSegmentDesc(this.CurrentSegment), this.CurrentOperation, newOperationDesc);
					row.EndEdit();
					
					this.MarkDirty();
					mSegmentInfo.CurrentOperationDesc = GetOperationDesc(this.CurrentSegment, this.CurrentOperation );
					mSegmentInfo.SetCurrentSegmentAndOperation(this.CurrentSegment,this.CurrentOperation );
					return;
				}
			}
			catch(Exception ex)
			{
                //add logs
                ExceptionWriter.WriteToDBLog(ApplicationID.Segment,
                    ErrorTypes.ERR_WINDOWSFORM,
                    System.Reflection.MethodBase.GetCurrentMethod().Name,
                    ex.Message);
				throw new Exception("Error in renaming operation", ex);
			}

			// If we are here, then the operations are different. 
			// We need to check the if the new operation being asked to rename
			// as has altedy been used. This can cause problems

			foreach(DataRow row in this.mDataTable.Rows)
			{
				if(row.RowState != DataRowState.Deleted)
				{
					if(row["SegmentNo"].ToString() == this.CurrentSegment && row["OperationNo"].ToString() == newOperationName)
						throw new AlreadyExistsException("Error in renaming operation.  New operation name already exists.");
				}
			}
			// All ok, continue with the renaming
			DataRow projectRow =this.mDataTable.Rows.Find(new object[]{this.WOID, this.CurrentSegment, this.CurrentOperation});
			if(projectRow != null)
			{	
				try
				{
					// The edit stays open while the sections are renamed, so a failure in any of
					// them cancels the row change; the sections changed before the failure are not
					// rolled back.
					projectRow.BeginEdit();
					projectRow["OperationNo"] = newOperationName;
					projectRow["OperationDesc"] = newOperationDesc;
					projectRow["SegmentDisplayDesc"]	= this.FormatSegmentOperationForDisplay(this.CurrentSegment, this.GetSegmentDesc(this.CurrentSegment), newOperationName, newOperationDesc);
					
					this.mLabor.RenameCurrentOperation(newOperationName);
					this.mMiscCosts.RenameCurrentOperation(newOperationName);
					this.mMileage.RenameCurrentOperation(newOperationName);
					this.mRepairBackground.RenameCurrentOperation(newOperationName);
					this.mSegmentInfo.RenameCurrentOperation(newOperationName, newOperationDesc);

					projectRow.EndEdit();
					this.MarkDirty();
                    // Reselects using the new operation name once the row has been committed.
                    this.SetCurrentSegmentAndOperation(this.CurrentSegment, newOperationName);
				}
				catch(Exception ex)
				{
					projectRow.CancelEdit();
                    //add logs
                    ExceptionWriter.WriteToDBLog(ApplicationID.Segment,
                        ErrorTypes.ERR_WINDOWSFORM,
                        System.Reflection.MethodBase.GetCurrentMethod().Name,
                        ex.Message);
					throw new Exception("Error in renaming operation", ex);
				}
			}
		}

		/// <summary>
		/// <h4 class="dtH4">Retrieves the Segment section from the database.</h4>
		/// </summary>
		public void RetrieveFromDB()
		{
			// Retrieve from DB and add a row
			// to this table
			string strSelQuery				= CreateSelectQuery();
			// Builds a new table from the current WOID, replacing the old table and its adapter.
			mDataAccess						= new DataAccess(strDBLoc, strSelQuery, "");
			mDataTable						= mDataAccess.DataTable;
			mDataTable.TableName			= "Segment"; 
			mDataAccess.Retrieve();

			// The display column is added after Retrieve because it does not come from the query.
			mDataTable.Columns.Add(new DataColumn("SegmentDisplayDesc", typeof(string)));
			// With no stored rows the default segment is added and selected; otherwise the current
			// selection keeps its earlier values when they exist in the stored rows.
			if(mDataTable.Rows.Count <= 0)
				AddDefaultSegment();
			else
			{
				foreach(DataRow row in this.mDataTable.Rows)
				{
					if(row.RowState != DataRowState.Deleted)
					{
						row["SegmentDisplayDesc"]	= this.FormatSegmentOperationForDisplay(row["SegmentNo"].ToString(), row["SegmentDesc"].ToString(), row["OperationNo"].ToString(), row["OperationDesc"].ToString());
					}
				}
				if(mDataTable.Rows.Find(new object[]{this.WOID, this.mstrCurrentSegment, this.mstrCurrentOperation}) == null)
					SetCurrentSegment(this.mDataTable.Rows[0]["SegmentNo"].ToString());
			}

			// Call the WOID, CurrentSegment and CurrentOperation Set methods in each section
			LaborSection.WorkOrderID = mintWOID;
			LaborSection.RetrieveFromDB();
			LaborSection.SetCurrentSegmentAndOperation(this.mstrCurrentSegment, this.mstrCurrentOperation);

			MiscCostsSection.WorkOrderID = mintWOID;
			MiscCostsSection.RetrieveFromDB();
			MiscCostsSection.SetCurrentSegmentAndOperation(this.mstrCurrentSegment, this.mstrCurrentOperation);

			MileageSection.WorkOrderID = mintWOID;
			MileageSection.RetrieveFromDB();
			MileageSection.SetCurrentSegmentAndOperation(this.mstrCurrentSegment, this.mstrCurrentOperation);

			PCFSection.WorkOrderID = mintWOID;
			PCFSection.RetrieveFromDB();
			PCFSection.CurrentSegment = this.CurrentSegment;				// set current segment for PCF

			RepairBackgroundSection.WOID = mintWOID;
			RepairBackgroundSection.RetrieveFromDB();
			RepairBackgroundSection.SetCurrentSegmentAndOperation(this.mstrCurrentSegment, this.mstrCurrentOperation);

			SegmentInfoSection.WOID = mintWOID;
			SegmentInfoSection.RetrieveFromDB();
			SegmentInfoSection.SetCurrentSegmentAndOperation(this.mstrCurrentSegment, this.mstrCurrentOperation);
			
			PartsSection.WOID = this.mintWOID;
			PartsSection.RetrieveFromDB();
			PartsSection.CurrentSegment = this.CurrentSegment;
		}

		/// <summary>
		/// <h4 class="dtH4">Save segment section to database using the Database Layer.</h4>
		/// </summary>
		public void SaveToDB()
		{
			try
			{
				//Write all the rows to DB (along with deletions)

				foreach (DataRow row in mDataTable.Rows)
				{
					if (row.RowState != DataRowState.Deleted)
					{
						// Save the WOID
						row["WOID"] = mintWOID;
					}
				}

				// The segment rows are saved before the sections, and a failure stops every later
				// section from saving.
				mDataAccess.Update();

					LaborSection.WorkOrderID = mintWOID;
					LaborSection.SaveToDB();

					MiscCostsSection.WorkOrderID = mintWOID;
					MiscCostsSection.SaveToDB();

					MileageSection.WorkOrderID = mintWOID;
					MileageSection.SaveToDB();

					PCFSection.WorkOrderID = mintWOID;					
					PCFSection.SaveToDB();

					PartsSection.WOID = this.mintWOID;
					PartsSection.SaveToDB();

					RepairBackgroundSection.WOID = mintWOID;
					RepairBackgroundSection.SaveToDB();

					SegmentInfoSection.WOID = mintWOID;
					SegmentInfoSection.SaveToDB();

				// These sections log a failed save and clear their flag instead of throwing.
				if (!MiscCostsSection.FileOperationSucceeded || !SegmentInfoSection.FileOperationSucceeded || !LaborSection.FileOperationSucceeded
					|| !MileageSection.FileOperationSucceeded || !PCFSection.FileOperationSucceeded || !RepairBackgroundSection.FileOperationSucceeded)
					throw new Exception("A section could not be saved");

				// Throws if the current selection was removed by the save; the exception is logged
				// and passed on to the caller.
				this.SetCurrentSegmentAndOperation(CurrentSegment, CurrentOperation);
			}
			catch (Exception ex)
			{
                //add logs
                ExceptionWriter.WriteToDBLog(ApplicationID.Segment,
                    ErrorTypes.ERR_DATAPROCESSING,
                    System.Reflection.MethodBase.GetCurrentMethod().Name,
                    ex.Message);
				throw;
			}
		}


		/// <summary>
		/// <h4 class="dtH4">Creates the SELECT query to be executed for this object.</h4>
		/// </summary>
		private string CreateSelectQuery()
		{
			StringBuilder strQuery = new StringBuilder("");
			// The WOID is an int, so it is written straight into the query text as a number.
			strQuery.Append(QUERY_SELECT + this.mintWOID);
			return strQuery.ToString();
		}


	

		/// <summary>
		/// <h4 class="dtH4">Sorts the Segments by SegmentNo.</h4>
		/// </summary>
		private void SetDataTableSorting()
		{
			// Unlike SegmentTableView, this default view includes operation rows, placed after
			// their segment because an empty OperationNo sorts first.
			mDataTable.DefaultView.Sort = "SegmentNo, OperationNo ASC";
		}


		/// <summary>
		/// <h4 class="dtH4">Attempts to find a new segment name that is not currently
		/// in use for this report.</h4>
		/// </summary>
		/// <returns>An available segment name.</returns>
		public string GetNewAvailableSegmentName()
		{
			// if the default segment number is not in the table,
			// then use that, else calcualte a new one
			string segName;
			try
			{
				 segName = preferences.DefaultSegmentNumber;

				 DataRow segSearch;
				// Loops until a free name turns up; this ends only if the two-character sequence
				// reaches a name that is not yet a segment of this work order.
				while(true)
				{
					// A segment row is keyed by WOID, segment name and an empty operation name, so
					// only segment rows are matched here, not operations.
					segSearch = this.mDataTable.Rows.Find(new object[] {this.WOID, segName, string.Empty});
					if(segSearch == null)
					{
						return segName;
					}
					segName = this.GetNextSegmentOperationName(segName);
				}
			}
			catch(Exception ex)
			{
                //add logs
                ExceptionWriter.WriteToDBLog(ApplicationID.Segment,
                    ErrorTypes.ERR_WINDOWSFORM,
                    System.Reflection.MethodBase.GetCurrentMethod().Name,
                    ex.Message);
				throw new Exception("Error finding a new segment name\n" + ex.Message);
			}
		}

        
		/// <summary>
		/// <h4 class="dtH4">Attempts to find a new operation name that is not currently
		/// in use for this segment.</h4>
		/// </summary>
		/// <returns>An available operation name.</returns>
		public string GetNewAvailableOperationName()
		{
			// if the first operation number is not in the table,
			// then use that, else calcualte a new one
			string strOprName;
			try
			{
				// Operation names start at "01" and go up through GetNextSegmentOperationName, so
				// with "01" and "02" taken the result is "03".
				strOprName = "01";

				DataRow oprSearch;
				while(true)
				{
					// Looks only inside the current segment, so the same operation name can exist
					// in other segments.
					oprSearch = this.mDataTable.Rows.Find(new object[] {this.WOID, this.CurrentSegment, strOprName});
					if(oprSearch == null)
					{
						return strOprName;
					}
					strOprName = this.GetNextSegmentOperationName(strOprName);
				}
			}
			catch(Exception ex)
			{
                //add logs
                ExceptionWriter.WriteToDBLog(ApplicationID.Segment,
                    ErrorTypes.ERR_WINDOWSFORM,
                    System.Reflection.MethodBase.GetCurrentMethod().Name,
                    ex.Message);
				throw new Exception("Error finding a new segment name\n" + ex.Message);
			}
		}


		/// <summary>
		/// <h4 class="dtH4">Tries to get the next valid segment name after the current one.</h4>
		/// </summary>
		/// <param name="originalName">The name to start from.</param>
		/// <returns>The next segment/operation name.</returns>
		private string GetNextSegmentOperationName(string originalName)
		{
			// An invalid start restarts the sequence from "01", so the next name returned is "02".
			if(ValidationHelper.IsSegmentNameValid(originalName) == false)
				return GetNextSegmentOperationName("01");

			// Reads exactly two characters, so a name shorter than two characters throws here;
			// names are assumed to be two characters once IsSegmentNameValid accepts them.
			char c1 = originalName[0];
			char c2 = originalName[1];

			// Steps the last character as a decimal digit; when it passes '9' it wraps to '0' and
			// carries into the first character, so "09" becomes "10" and "19" becomes "20".
			c2++;

			if(c2 > '9')
			{
				c2 = '0';
				// The first character carries through 0-9 then A-Z, so "99" becomes "A0" and "Z9"
				// wraps to "00".
				c1 = this.GetNextChar(c1);
			}

			string newName = c1.ToString() + c2.ToString();
			return newName;
		}

		/// <summary>
		/// <h4 class="dtH4">Attempts to find the next allowable character starting at a given char.</h4>
		/// </summary>
		/// <param name="currentChar">The character to start from.</param>
		/// <returns>The next allowed character (0-9, A-Z).</returns>
		private char GetNextChar(char currentChar)
		{
			// Works on character codes: 48-57 are '0'-'9' and 65-90 are 'A'-'Z'; the codes between
			// the two ranges are skipped and anything past 'Z' wraps back to '0'.
			byte intChar = Convert.ToByte(currentChar+1);
			if(intChar > 90)
				return Convert.ToChar(48);

			// Jumps from just past '9' straight to 'A', so ':' through '@' are never produced.
			if(intChar > 57 && intChar < 65)
				return Convert.ToChar(65);

			// A code below '0' is raised to '0', so the result always falls in 0-9 or A-Z.
			if(intChar < 48)
				return Convert.ToChar(48);

			return Convert.ToChar(intChar);
		}



		/// <summary>
		/// Clears the dirty flag of every section and then this object's own; it always returns
		/// true.
		/// </summary>
		public bool MarkAllSectionsClean()
		{
			mLabor.MarkClean();
			mMiscCosts.MarkClean();
			mMileage.MarkClean();
			mPCF.MarkClean();
			mRepairBackground.MarkClean();
			mSegmentInfo.MarkClean();
			mParts.MarkClean();

			this.MarkClean();
			return true;
		}

		#endregion
		
	}
}
