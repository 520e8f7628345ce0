using System;
using System.Data;
using System.Drawing;
using System.IO;
using System.Xml;
using System.Text;
using System.Reflection;
using Bellatec.ServiceReport.Data;
using Bellatec.ServiceReport.Utility;

namespace Bellatec.ServiceReport.BusinessLayer
{
	/// <summary>
	/// Summary description for ApplicationData.
	/// </summary>
	internal class ApplicationData : BusinessBase
	{
		// SQL statements
		private const string QUERY = "SELECT ID, WOID, Application, ReportName, CreateTime, AttachmentOID, ApplicationID, ReportType From ApplicationData WHERE WOID = ";
		
		// Error messages
		private const string APPLICATIONDATA_RECORD_ERR		= "The Application Data record has some errors";
		
		// Instance members
		// ************************************
		// common
		private DataTable mDataTable;
		/// <summary>
		/// Owns the table and the blob access. RetrieveFromDB replaces it each time, so mDataTable
		/// always belongs to the latest instance.
		/// </summary>
		private DataAccess mDataAccess;
		/// <summary>
		/// Appended to the SELECT query and written into WOID by SaveToDB. Changing it does not
		/// reload the rows until RetrieveFromDB runs.
		/// </summary>
		private int mintWorkOrderID;
		/// <summary>
		/// Compared with the session attribute of each exchange file. Only files with an equal
		/// value are imported.
		/// </summary>
		private string mstrSession = "";
		
		/// <summary>
		/// Truncated by ClearPreviewHTML and overwritten by each WritePreviewHTML call. Callers
		/// read it through PreviewHTMLFilePath.
		/// </summary>
		private string strPreviewHTMLPath = "";
		
		// number of images
		private int imageIndex; 

		/// <summary>
		/// Set to false when SetData, SaveToDB and GetXML start, and set to true only if they reach
		/// their end. Callers read it afterwards, because those methods log errors instead of
		/// throwing.
		/// </summary>
		private bool fileOperationSucceeded; 
		
		/// <summary>
		/// Field initializers run before the constructor body, so the database location is already
		/// set when the constructor calls RetrieveFromDB.
		/// </summary>
		private string strDBLoc = RegHelper.GetDBLocation();
		
		#region class constructor and destructor
		/// <summary>
		/// Each new instance loads the rows for work order 0 and empties the shared preview file.
		/// </summary>
		public ApplicationData()
		{
			mintWorkOrderID = 0;
			
			// Every instance uses the same file name in the temporary HTML folder.
			strPreviewHTMLPath = RegHelper.GetTemporaryHTMLFolder() + "AppData.html";
			
			// With the ID still 0, the query matches only rows whose WOID is 0.
			RetrieveFromDB();
			
			// Empties any preview left by an earlier instance, so a stale report is not shown.
			ClearPreviewHTML();
		}
		
		~ApplicationData()
		{
		}
		#endregion
		#region Get and Set functions
		
		public int WorkOrderID
		{
			// Only stores the value. SaveToDB and the next RetrieveFromDB use it.
			set{mintWorkOrderID = value;}
			get{return mintWorkOrderID;}
		}

		public DataTable ApplicationDataTable
		{
			// The table is assigned from a new DataAccess by RetrieveFromDB, which SaveToDB also
			// calls. A reference obtained before then no longer reflects this object's rows.
			get{return mDataTable;}
		}
		
		public string Session
		{
			get
			{
				return mstrSession;
			}
			set
			{
				// read ET,TA,DT XML and generate data(s) into wo.appdata 
				mstrSession = value;
				// Assigning a session imports the matching exchange files at once, and deletes
				// each file it imports.
				CheckForAppData();
				
			}
		}
        public string PreviewHTMLFilePath
        {
            get { return strPreviewHTMLPath; }
        }
		
		public bool FileOperationSucceeded
		{
			get{return fileOperationSucceeded;}
			set{fileOperationSucceeded = value;}
		}

		#endregion
		
		#region public functions
		// to check if there are any attachments created by current applications 
		// i.e. ET, TA and DataTech
		public bool CheckForAppData()
		{
			// One document object is reused for all three files. Each Load replaces what the
			// previous file put in it.
			XmlDocument doc = new XmlDocument();
			doc.XmlResolver = null;
			string  strETFileName = RegHelper.GetETXMLPath();
			string  strTAFileName = RegHelper.GetTAXMLPath();				
			string  strDTFileName = RegHelper.GetDTXMLPath();
		

			// ET
			try
			{
				// Each application has its own try block. A missing root or attribute in one file
				// is logged and does not stop the other two files being checked.
				if(File.Exists(strETFileName))
				{	
					doc.Load(strETFileName); 
					XmlNode root = doc.SelectSingleNode("XMLData");

					// If the root or the SessionID attribute is absent, the exception is logged
					// and the file stays on disk.
					string strSessionID = root.Attributes["SessionID"].Value;
					// A file written for another session is left untouched for that session.
					if (strSessionID.Equals(Session))
					{
						XmlNodeList nl = root.SelectNodes("Reports/Report");

						foreach (XmlNode reportnode in nl)
						{
							AddETReportRow(reportnode, "ET", "STANDARD"); // always standard report type for ET
						}

						// Deleted only after all of its reports have been passed to
						// AddETReportRow, so a matching file is imported once.
						File.Delete(strETFileName);		
					}	
				}	
			}
			catch (Exception ex)
			{
				ExceptionWriter.WriteToDBLog(ConstHelper.INT_MIDDLE_TIER, ERR_CODES.CANNOT_FIND_DATA, MethodBase.GetCurrentMethod().Name, ex.Message);
			}
			
			// TA
			try
			{
				if(File.Exists(strTAFileName))
				{	
					doc.Load(strTAFileName); 
					// TA files use an "analysis" root and a lower-case "sessionID" attribute,
					// unlike ET and DT.
					XmlNode root = doc.SelectSingleNode("analysis");

					string strSessionID = root.Attributes["sessionID"].Value;
					if (strSessionID.Equals(Session))
					{
						XmlNodeList nl = root.SelectNodes("TAReport");

						foreach (XmlNode reportnode in nl)
						{
							AddTAReportRow(reportnode,  "TA", "STANDARD"); // always standard report type for TA
						}

						File.Delete(strTAFileName);		
					}			
			
				}	
			}
			catch (Exception ex)
			{
				ExceptionWriter.WriteToDBLog(ConstHelper.INT_MIDDLE_TIER, ERR_CODES.CANNOT_FIND_DATA, MethodBase.GetCurrentMethod().Name, ex.Message);
			}
			
			//DT
			try
			{
				if(File.Exists(strDTFileName))
				{	
					doc.Load(strDTFileName); 
					// DT shares the XMLData root and SessionID attribute with ET, but its
					// DT_Record elements sit directly under the root.
					XmlNode root = doc.SelectSingleNode("XMLData");

					string strSessionID = root.Attributes["SessionID"].Value;
					if (strSessionID.Equals(Session))
					{
						// get all machine nodes
						XmlNodeList nl = root.SelectNodes("DT_Record");

						foreach (XmlNode reportnode in nl)
						{
							AddDTReportRow(reportnode,  "DT", "STANDARD"); // always standard report type for DT
						}

						File.Delete(strDTFileName);		
					}			
			
				}	
			}
			catch (Exception ex)
			{
				ExceptionWriter.WriteToDBLog(ConstHelper.INT_MIDDLE_TIER, ERR_CODES.CANNOT_FIND_DATA, MethodBase.GetCurrentMethod().Name, ex.Message);
			}
			
			// Returns true whatever happened. Failures only appear in the log.
			return true;
		}

		// To add attachment when the application file is "dropped" over the application table
		public bool AddAttachmentFile(string strAttachmentFile)
		{
			try
			{
				// A missing file returns false before MarkDirty is reached.
				if (!File.Exists(strAttachmentFile))
					return false;
				FileInfo fi = new FileInfo(strAttachmentFile);
				bool retVal = false;
				
				// Extension includes the dot, and ToLower makes the match case-insensitive. For
				// example, "x.ET-To-ServiceReport" goes to the ET import.
				switch(fi.Extension.ToLower())
				{
					case ".et-to-servicereport":
						retVal = this.AddETAttachmentFile(strAttachmentFile);
						break;
					case ".ta-to-servicereport":
						retVal = this.AddTAAttachmentFile(strAttachmentFile);
						break;
					case ".dt-to-servicereport":
						retVal = this.AddDTAttachmentFile(strAttachmentFile);
						break;
					default:
						retVal = false;
						break;
				}
				// Runs for every existing file, including one with an unknown extension that
				// returned false.
				MarkDirty();
				return retVal;
			}
			catch (Exception ex)
			{
				ExceptionWriter.WriteToDBLog(ConstHelper.INT_MIDDLE_TIER, ERR_CODES.CANNOT_FIND_DATA, MethodBase.GetCurrentMethod().Name, ex.Message);
				return false;
			}
		}
		
		// to read in an ET XML file and add a row to the table
		private bool AddETAttachmentFile(string strETXMLPath)
		{
			XmlDocument doc;
			XmlNode root;
			XmlNodeList reports;

			try
			{
				doc = new XmlDocument();
				doc.XmlResolver = null;
				// Unlike CheckForAppData, a dropped file gets no session check and is not deleted.
				doc.Load(strETXMLPath);	
				// get the root node  
				root = doc.SelectSingleNode("XMLData");

				// If the XMLData root is absent, root is null here, and the exception is logged
				// and returns false.
				reports = root.SelectNodes("Reports/Report");
				
				foreach (XmlNode reportnode in reports)
				{
					AddETReportRow(reportnode, "ET", "STANDARD");
				}
			}
			catch (Exception ex)
			{
				ExceptionWriter.WriteToDBLog(ConstHelper.INT_MIDDLE_TIER, ERR_CODES.CANNOT_FIND_DATA, MethodBase.GetCurrentMethod().Name, ex.Message);
				return false;
			}
			
			return true;
			
		}	
		
		// to read in an DT XML file and add a row to the table
		private bool AddDTAttachmentFile(string strDTXMLPath)
		{
			XmlDocument doc;
			XmlNode root;
			XmlNodeList reports;

			try
			{
				doc = new XmlDocument();
				doc.XmlResolver = null;
				doc.Load(strDTXMLPath);	
				// get the root node  
				root = doc.SelectSingleNode("XMLData");

				// DT records are direct children of XMLData, with no Reports wrapper as in ET.
				reports = root.SelectNodes("DT_Record");
				
				foreach (XmlNode reportnode in reports)
				{
					AddDTReportRow(reportnode, "DT", "STANDARD");
				}
			}
			catch (Exception ex)
			{
				ExceptionWriter.WriteToDBLog(ConstHelper.INT_MIDDLE_TIER, ERR_CODES.CANNOT_FIND_DATA, MethodBase.GetCurrentMethod().Name, ex.Message);
				return false;
			}
			
			return true;
			
		}	

		// to read in an TA XML file and add a row to the table
		private bool AddTAAttachmentFile(string strTAXMLPath)
		{
			XmlDocument doc;
			XmlNode root;
			XmlNodeList reports;

			try
			{
				doc = new XmlDocument();
				doc.XmlResolver = null;
				doc.Load(strTAXMLPath);	
				// get the root node  
				root = doc.SelectSingleNode("analysis");

				// TA reports are TAReport children of an "analysis" root.
				reports = root.SelectNodes("TAReport");
				
				foreach (XmlNode reportnode in reports)
				{
					AddTAReportRow(reportnode, "TA", "STANDARD");
				}
			}
			catch (Exception ex)
			{
				ExceptionWriter.WriteToDBLog(ConstHelper.INT_MIDDLE_TIER, ERR_CODES.CANNOT_FIND_DATA, MethodBase.GetCurrentMethod().Name, ex.Message);
				return false;
			}
			
			return true;
			
		}
		
		// To add dataset when retrieved xml from Integrator
		public void SetData(string strAppXML)
		{
			// Stays false if the XML cannot be parsed, so callers can tell that the table was
			// emptied but not refilled.
			fileOperationSucceeded = false;
	
			// Handlers are detached while clearing, because RowChanged calls MarkDirty on every
			// deletion.
			mDataTable.RowChanging	-= new DataRowChangeEventHandler(mDataTable_RowChanging);
			mDataTable.RowChanged	-= new DataRowChangeEventHandler(mDataTable_RowChanged);

			// Walks backwards because Delete on a newly added row removes it from the collection,
			// which would shift later indexes. Rows loaded from the database are only marked
			// Deleted and stay until Update.
			for (int i = mDataTable.Rows.Count - 1; i >= 0; i--)
			{
				// Rows that are already marked deleted are skipped.
				if (mDataTable.Rows[i].RowState != DataRowState.Deleted)
					mDataTable.Rows[i].Delete();
			}
			
			// Reattached here. AddAttachmentRow detaches them again around each new row.
			mDataTable.RowChanging	+= new DataRowChangeEventHandler(mDataTable_RowChanging);
			mDataTable.RowChanged	+= new DataRowChangeEventHandler(mDataTable_RowChanged);
						
			try
			{
				XmlDocument xDoc = new XmlDocument();
				xDoc.XmlResolver = null;
				xDoc.LoadXml(strAppXML);

				// GetElementsByTagName finds INFOREC elements at any depth, not only under the
				// document root.
				XmlNodeList infonodes = xDoc.GetElementsByTagName("INFOREC");
				
				foreach (XmlNode inforec in infonodes)
				{
					XmlNode appid		= inforec.SelectSingleNode("APPID");
					XmlNode apptype		= inforec.SelectSingleNode("TYPE");
					
					string strAppID		= "";
					string strAppType	= "";

					// A missing APPID or TYPE becomes an empty string, which matches no branch
					// except ET with an empty TYPE.
					if (appid != null)
						strAppID = appid.InnerXml;

					if (apptype != null)
						strAppType = apptype.InnerXml;
					
					// Add a row according to type and format
					if (strAppID == "ET" )
					{
						// ET accepts an empty TYPE as well as STANDARD, and passes the empty
						// string on as the row's ReportType. TA and DT need exactly STANDARD. Any
						// other record is ignored.
						if (strAppType == "STANDARD" || strAppType == "")
						{
							// GetXML puts the stored report element inside DATA, so an ET record
							// written by it is found again here as DATA/Report.
							XmlNode report		= inforec.SelectSingleNode("DATA/Report"); 

							if (report == null)
								continue;
							
							AddETReportRow(report, strAppID, strAppType);
						}
					}
					// TA
					else if (strAppID == "TA" && strAppType == "STANDARD")
					{
						XmlNode report		= inforec.SelectSingleNode("DATA/TAReport"); 	

						if (report != null)
							AddTAReportRow(report, strAppID, strAppType);
					}
					// DataTech
					else if (strAppID == "DT" && strAppType == "STANDARD")
					{
						XmlNode report		= inforec.SelectSingleNode("DATA/DT_Record"); 	

						if (report != null)
							AddDTReportRow(report, strAppID, strAppType);
					}
				} //end foreach
				
				// Reached even when single rows failed, because AddAttachmentRow logs its own
				// errors and returns false.
				fileOperationSucceeded = true;
			}
			catch (Exception ex)
			{
				ExceptionWriter.WriteToDBLog(ConstHelper.INT_MIDDLE_TIER, ERR_CODES.CANNOT_FIND_DATA, MethodBase.GetCurrentMethod().Name, ex.Message);
			}	

		}	
		
		// add a row of attachment into the table
		private bool AddAttachmentRow(string strAppName,
						string strCreateTime,
						string strReportName, 
						string strAppID, 
						string strType,
						string strData)
		{
			// Detached so the bulk add neither runs the RowChanging validation nor calls
			// MarkDirty. The finally block reattaches them on every path.
			mDataTable.RowChanging	-= new DataRowChangeEventHandler(this.mDataTable_RowChanging);
			mDataTable.RowChanged	-= new DataRowChangeEventHandler(this.mDataTable_RowChanged);
			try
			{
				// Save Report Attachment to the database.
				int ID;
								
				// Encoding.Unicode is UTF-16 little-endian. WritePreviewHTML and GetXML decode
				// with the same encoding.
				byte[] blobData = Encoding.Unicode.GetBytes(strData);
				// The blob is stored first to obtain the ID that goes into AttachmentOID. If the
				// row is not added afterwards, the blob has no row pointing at it, and
				// CleanUpApplicationDataObjectsTable deletes such blobs.
				if (!AddAttachmentToDB(blobData, out ID))
				{
					throw new Exception("Could not add the attachment to the database");
				}
							
				DataRow dr = mDataTable.NewRow();
				dr["Application"]		= strAppName;
				// Today's date is the fallback, used when strCreateTime is empty or cannot be
				// parsed below.
				dr["CreateTime"]		= DateTime.Today;
				dr["ReportName"]		= strReportName;
				dr["AttachmentOID"]		= ID;
				dr["ApplicationID"]		= strAppID;
				dr["ReportType"]		= strType;

				// Not able to get Create Time, use Current Date
				try
				{
					// Callers default strCreateTime to DateTime.Now.ToString() in the current
					// culture, which DateTime.Parse reads back in that same culture.
					if (strCreateTime.Length > 0)
					{
						dr["CreateTime"] = DateTime.Parse(strCreateTime);
					}
				}
				catch(Exception ex)
				{
					// A parse failure is only logged. The row is still added with today's date.
					ExceptionWriter.WriteToDBLog(ConstHelper.INT_MIDDLE_TIER, ERR_CODES.CANNOT_FIND_DATA, MethodBase.GetCurrentMethod().Name, ex.Message);
				}
				
				// WOID is left unset here. SaveToDB fills it in for every row that is not deleted.
				mDataTable.Rows.Add(dr);
			
			}
			catch (Exception ex)
			{
				ExceptionWriter.WriteToDBLog(ConstHelper.INT_MIDDLE_TIER, ERR_CODES.CANNOT_FIND_DATA, MethodBase.GetCurrentMethod().Name, ex.Message);
				return false;
			}
			finally
			{
				mDataTable.RowChanging	+= new DataRowChangeEventHandler(this.mDataTable_RowChanging);
				mDataTable.RowChanged	+= new DataRowChangeEventHandler(this.mDataTable_RowChanged);
			}

			return true;
		}

		/// <summary>
		/// Takes the tool name, feature and time from ServiceTool, Feature and DateAndTime
		/// children, and stores the whole Report element as the blob. Returns true even if
		/// AddAttachmentRow failed.
		/// </summary>
		private bool AddETReportRow(XmlNode NodeReport, string strAppID, string strReportType)
		{
			string strAppName = "";
			string strReportName = "";
			string strCreateTime = DateTime.Now.ToString();
			string strData = "";
			
			XmlNode xmlAppName		= NodeReport.SelectSingleNode("ServiceTool");
			XmlNode xmlReportName	= NodeReport.SelectSingleNode("Feature");
			XmlNode xmlCreateTime	= NodeReport.SelectSingleNode("DateAndTime");
			
			if (xmlAppName != null)
			{
				strAppName		= xmlAppName.InnerXml;
			}
			if (xmlReportName != null)
			{
				strReportName	= xmlReportName.InnerXml;
			}
			// Not able to get Create Time, use Current Date
			if (xmlCreateTime != null)
			{
				// InnerXml keeps markup escaped, so a text value "A & B" arrives as "A &amp; B".
				strCreateTime	= xmlCreateTime.InnerXml;
			}
			if (NodeReport != null)
			{
				strData			= NodeReport.OuterXml;
			}

			AddAttachmentRow(strAppName, strCreateTime, strReportName, strAppID, strReportType, strData);

			return true;
		}
		
		/// <summary>
		/// Uses a fixed application name and report name, and builds the time from header/date and
		/// header/time.
		/// </summary>
		private bool AddTAReportRow(XmlNode NodeReport, string strAppID, string strReportType)
		{
			string strAppName = "";
			string strReportName = "";
			string strCreateTime = DateTime.Now.ToString();
			string strData = "";
			
			XmlNode xmlDate	= NodeReport.SelectSingleNode("header/date");
			XmlNode xmlTime	= NodeReport.SelectSingleNode("header/time");
			
			strAppName		= "Technical Analysis";
			strReportName	= "Detailed Inspection Report";

			if (xmlDate != null)
			{
				// When both elements exist the time becomes "date time". The trailing space
				// separates the two parts.
				strCreateTime	= xmlDate.InnerText + " ";
			}
			if (xmlTime != null)
			{
				strCreateTime += xmlTime.InnerText;
			}
			
			if (NodeReport != null)
			{
				strData			= NodeReport.OuterXml;
			}

			AddAttachmentRow(strAppName, strCreateTime, strReportName, strAppID, strReportType, strData);

			return true;
		}

		/// <summary>
		/// The report name comes from header_info/ReportType. The ReportType column still receives
		/// the strReportType argument, such as STANDARD.
		/// </summary>
		private bool AddDTReportRow(XmlNode NodeReport, string strAppID, string strReportType)
		{
			string strAppName = "";
			string strReportName = "";
			string strCreateTime = DateTime.Now.ToString();
			string strData = "";

			
			XmlNode xmlReportType=NodeReport.SelectSingleNode("header_info/ReportType");
			XmlNode xmlDate		= NodeReport.SelectSingleNode("header_info/Date");
			XmlNode xmlTime		= NodeReport.SelectSingleNode("header_info/Time");  
			
			strAppName		= "DataTechnician";

			if (xmlReportType != null)
			{
				strReportName	= xmlReportType.InnerText;
			}

			if (xmlDate != null)
			{
				strCreateTime	= xmlDate.InnerText + " ";
			}
			if (xmlTime != null)
			{
				strCreateTime += xmlTime.InnerText;
			}
			
			if (NodeReport != null)
			{
				strData			= NodeReport.OuterXml;
			}

			AddAttachmentRow(strAppName, strCreateTime, strReportName, strAppID,strReportType, strData);

			return true;
		}
		#region retrieve & update for application data table
		
		// To retrieve data from database
		public void RetrieveFromDB()
		{
			try
			{
				// query
				string strQuery = CreateSelectQuery();
				
				// The query embeds the current WorkOrderID, so this reloads whichever order is set
				// at call time.
				mDataAccess = new DataAccess(strDBLoc, strQuery, "");
			
				this.mDataTable = mDataAccess.DataTable;
				this.mDataTable.TableName = "ApplicationData";
				// Removing handlers that are not attached has no effect. The removal keeps the
				// fill from triggering validation or MarkDirty if they are attached.
				this.mDataTable.RowChanging	-= new DataRowChangeEventHandler(this.mDataTable_RowChanging);
				this.mDataTable.RowChanged	-= new DataRowChangeEventHandler(this.mDataTable_RowChanged);
				
				mDataAccess.Retrieve();
				
				// Attached only after Retrieve, so a freshly loaded table does not start out
				// dirty.
				this.mDataTable.RowChanging	+= new DataRowChangeEventHandler(this.mDataTable_RowChanging);
				this.mDataTable.RowChanged	+= new DataRowChangeEventHandler(this.mDataTable_RowChanged);
			}
			catch (Exception ex)
			{
				ExceptionWriter.WriteToDBLog(ConstHelper.INT_MIDDLE_TIER, ERR_CODES.CANNOT_LOAD_FILE, MethodBase.GetCurrentMethod().Name, ex.Message);
			}	
		}
		
		// insert and delete operation of Application Data Table
		public void SaveToDB()
		{
			fileOperationSucceeded = false;
			try
			{
				// Set the WOID of application data
				foreach(DataRow dr in mDataTable.Rows)
				{
					// Values of deleted rows cannot be set, so those rows keep their old WOID and
					// are only removed by Update.
					if (dr.RowState != DataRowState.Deleted)
					{
						// Handlers are attached here, so each assignment raises RowChanged and
						// calls MarkDirty.
						dr["WOID"] = mintWorkOrderID;
					}
				}
				
				// Writes the pending inserts and deletes. An exception skips the reload and leaves
				// fileOperationSucceeded false.
				mDataAccess.Update();
				fileOperationSucceeded = true;
				
				// Reloads so the table holds the database's current rows, including their database
				// IDs, and has no pending changes.
				RetrieveFromDB();
				
			}
			catch (Exception ex)
			{
				ExceptionWriter.WriteToDBLog(ConstHelper.INT_MIDDLE_TIER, ERR_CODES.CANNOT_CREATE_FILE, MethodBase.GetCurrentMethod().Name, ex.Message);
			}	
		}

		public string CreateSelectQuery()
		{
			StringBuilder query=new StringBuilder("");
			// For example, WorkOrderID 42 gives "...FROM ApplicationData WHERE WOID = 42".
			query.Append(QUERY + mintWorkOrderID);
			return query.ToString();
		}
		
		/// <summary>
		/// These four overloads all target the objects table, moving blobs either from and to a
		/// file path or as byte arrays.
		/// </summary>
		public bool AddAttachmentToDB(string filePath, out int ID)
		{
			return mDataAccess.AddBlobRow(filePath, out ID, ConstHelper.TABLE_APPLICATIONDATAOBJECTS);
		}

		public bool AddAttachmentToDB(byte[] blobData, out int ID)
		{
			return mDataAccess.AddBlobRow(blobData, out ID, ConstHelper.TABLE_APPLICATIONDATAOBJECTS);
		}

		public bool GetAttachmentFromDB(string filePath, int ID)
		{
			return mDataAccess.GetBlobRow(filePath, ID, ConstHelper.TABLE_APPLICATIONDATAOBJECTS);
		}

		public bool GetAttachmentFromDB(out byte[] blobData, int ID)
		{
			return mDataAccess.GetBlobRow(out blobData, ID, ConstHelper.TABLE_APPLICATIONDATAOBJECTS);
		}

		// To clean up all the invalid attachment
		// ApplicationDataObjects which no longer exist in ApplicationData
		public void CleanUpApplicationDataObjectsTable()
		{
			// The LEFT JOIN keeps only blobs whose ID no ApplicationData row uses as
			// AttachmentOID, across all work orders, and deletes them.
			string strQuery = "DELETE ApplicationDataObjects.* " + 
				"FROM ApplicationDataObjects LEFT JOIN ApplicationData" +
				" ON [ApplicationDataObjects].[ID]=[ApplicationData].[AttachmentOID]" +
				" WHERE ((([ApplicationData].[AttachmentOID]) Is Null))";
			
			try
			{
				// Runs on its own OLE DB connection built from the registry database location,
				// separately from mDataAccess.
				OleDbHelper.ExecuteNonQuery("Provider=Microsoft.Jet.OLEDB.4.0;User ID=Admin;Mode=Share Deny None;Data Source=" + RegHelper.GetDBLocation(), CommandType.Text, strQuery);
			}
			catch (Exception ex)
			{
				ExceptionWriter.WriteToDBLog(ConstHelper.INT_MIDDLE_TIER, ERR_CODES.CANNOT_CREATE_FILE, MethodBase.GetCurrentMethod().Name, ex.Message);
			}
		}
		#endregion

		#endregion
		
		#region private functions
		
		// empty the preview HTML file
		public void ClearPreviewHTML()
		{
			try
			{
				// Save string to HTML File
				System.Text.Encoding enc=System.Text.Encoding.UTF8;
				// The false argument overwrites the file, leaving the preview empty.
				using (StreamWriter wt = new StreamWriter(strPreviewHTMLPath, false, enc))  
				{
					wt.Write("");
					wt.Flush();			
					wt.Close();
				}  
			}
			catch (Exception ex)
			{
				ExceptionWriter.WriteToDBLog(ConstHelper.INT_MIDDLE_TIER, ERR_CODES.CANNOT_DELETE_FILE, MethodBase.GetCurrentMethod().Name, ex.Message);
			}	

		}
		
		public void WritePreviewHTML(DataRowView drv)
		{
			try
			{
				// return if the DataTable is empty
				if (mDataTable == null || drv == null)
				{
					return ;
				}
				
				DataRow dr = drv.Row;
				
				// A deleted row's current values cannot be read, so it produces no preview and the
				// old file stays.
				if (dr.RowState != DataRowState.Deleted)
				{
					// get Attached file from BLOB field in table ApplicationDataObjects
					int ID	= Convert.ToInt32(dr[ConstHelper.COL_APPLICATIONDATA_ATTACHMENTOID].ToString());
					string appID = dr[ConstHelper.COL_APPLICATIONDATA_APPLICATIONID].ToString();
					string strStyleSheetPath	= "";

					byte[] blobData;
					
					// The ID comes from AttachmentOID, the key AddAttachmentRow received when it
					// stored the blob.
					if (!GetAttachmentFromDB(out blobData, ID))
					{
						throw new Exception("Could not get attached file out of the database");
					}

					// Reverses the UTF-16 encoding used when the blob was stored.
					string strXMLContent		= Encoding.Unicode.GetString(blobData);
					
					
					
					// Set style sheet path
					switch (appID)
					{
						// An unknown application ID throws. The catch below logs it and the
						// preview file keeps its earlier content.
						default:
							throw new Exception("Unexpected application ID: " + appID);
						case ConstHelper.STR_ET:
							strStyleSheetPath	= RegHelper.GetETXSLPath();
							// extract image
							string strETImagePath = RegHelper.GetTemporaryImagesFolder() + "ETImagePreview";
							ExtractETImages(strETImagePath, ref strXMLContent);
							break;
						case ConstHelper.STR_TA:
							// TA reports have no image extraction step.
							strStyleSheetPath	= RegHelper.GetTAXSLPath();
							break;
						case ConstHelper.STR_DT:
							strStyleSheetPath	= RegHelper.GetDTXSLPath();
							// extract image
							string strDTImagePath = RegHelper.GetTemporaryImagesFolder() + "DTImagePreview";
							ExtractDTImages(strDTImagePath, ref strXMLContent);
							break;
					}

					// Check existence of file
					if (File.Exists(strStyleSheetPath))
					{
						// Transforms the XML, with image paths already rewritten, into the preview
						// path that the constructor set up.
						XMLHelper.ConvertXMLFromString(strXMLContent, strStyleSheetPath, strPreviewHTMLPath);
					} 
					else 
					{
						throw new Exception("XSL file doesn't exist: "+strStyleSheetPath);
					}
				}
			}
			catch (Exception ex)
			{
				ExceptionWriter.WriteToDBLog(ConstHelper.INT_MIDDLE_TIER, ERR_CODES.CANNOT_DELETE_FILE, MethodBase.GetCurrentMethod().Name, ex.Message);
			}	
		}

		//DataTable Enevts
		private void mDataTable_RowChanging(object sender, DataRowChangeEventArgs e)
		{
			// Only additions and edits are checked. Deletions pass through, and RowChanged still
			// fires for them.
			if(e.Action == DataRowAction.Add  || e.Action == DataRowAction.Change)
			{		
				// HasErrors is true when a row error or any column error is set. Such a row gets
				// the generic message, and any other row has its errors cleared.
				if(e.Row.HasErrors)
				{
					e.Row.RowError = APPLICATIONDATA_RECORD_ERR;
				}
				else
				{
					e.Row.ClearErrors();
				}
			}
		}

		private void mDataTable_RowChanged(object sender, DataRowChangeEventArgs e)
		{
			// Fires for every change, including deletions. The bulk operations detach this handler
			// so that loading or clearing does not mark the object dirty.
			MarkDirty();
		}

		// To get the ServiceToolInfo XML with the format of the following
		// <SERVICETOOLINFO > 
		//    <INFOREC>
		//	   <APPID>...</APPID>
		//	   <APPNAME>...</APPNAME> 
		//	   <DATA>...</DATA> 
		//	 </INFOREC>
		//   <INFOREC/> <INFOREC > 
		//     <APPID>...</APPID> 
		//     <APPNAME>...</APPNAME> 
		//     <DATA>...</DATA> 
		//   </INFOREC>
		// </SERVICETOOLINFO>
		public string GetXML(bool forPrint)
		{
			XmlDocument xd;
			XmlElement elem;
			string strAppID, strData;
			byte[] blobData;
			
			try
			{
				fileOperationSucceeded = false;
				xd = new XmlDocument();
				XMLHelper.AddDocumentElement2XmlDoc(ref xd, ConstHelper.SERVICETOOLINFO);
				// Numbering restarts on each call, so repeated calls overwrite the same files. For
				// example, two ET rows holding two and one images produce ETImage0, ETImage1 and
				// ETImage2.
				imageIndex = 0;
				foreach(DataRow dr in mDataTable.Rows)
				{
					if (dr.RowState != DataRowState.Deleted)
					{
						// Each row that is not deleted becomes one INFOREC with APPID, TYPE,
						// APPNAME, REPORTNAME, CREATETIME and DATA children.
						elem = XMLHelper.AddElement2XmlDocumentElement(ref xd, ConstHelper.INFOREC);
						
						strAppID = dr[ConstHelper.COL_APPLICATIONDATA_APPLICATIONID].ToString();
						XMLHelper.AddChildElement2XmlElement(ref elem, ConstHelper.APPID, strAppID);
						XMLHelper.AddChildElement2XmlElement(ref elem, ConstHelper.TYPE, dr[ConstHelper.COL_APPLICATIONDATA_REPORTTYPE].ToString());
						XMLHelper.AddChildElement2XmlElement(ref elem, ConstHelper.APPNAME, dr[ConstHelper.COL_APPLICATIONDATA_APPLICATION].ToString());
						XMLHelper.AddChildElement2XmlElement(ref elem, ConstHelper.REPORTNAME, dr[ConstHelper.COL_APPLICATIONDATA_REPORTNAME].ToString());
						// Fills the empty time in the row itself. With the handlers attached, this
						// also marks the object dirty.
						if (dr[ConstHelper.COL_APPLICATIONDATA_CREATETIME] == System.DBNull.Value)
						{
							dr[ConstHelper.COL_APPLICATIONDATA_CREATETIME] = System.DateTime.Today;
						}

						// forPrint picks the local date format. Otherwise DBHelper.FormatDateTime
						// is used.
						if (forPrint)
						{
							XMLHelper.AddChildElement2XmlElement(ref elem, ConstHelper.CREATETIME, DBHelper.FormatDateTimeLocal(dr[ConstHelper.COL_APPLICATIONDATA_CREATETIME].ToString()));
						} 
						else 
						{
							XMLHelper.AddChildElement2XmlElement(ref elem, ConstHelper.CREATETIME, DBHelper.FormatDateTime(dr[ConstHelper.COL_APPLICATIONDATA_CREATETIME].ToString()));
						}
						int ID		= Convert.ToInt32(dr[ConstHelper.COL_APPLICATIONDATA_ATTACHMENTOID].ToString());
						// A missing blob throws, which abandons the whole document. The method
						// then returns an empty string.
						if (!mDataAccess.GetBlobRow(out blobData, ID, ConstHelper.TABLE_APPLICATIONDATAOBJECTS))
						{
							throw new Exception("Could not get attached file out of the database");
						}

						strData		= Encoding.Unicode.GetString(blobData);
						// Only ET and DT reports carry images. The rewritten XML goes into DATA,
						// while the stored blob stays unchanged.
						if (strAppID == ConstHelper.STR_ET) 
						{
							string strETImagePath = RegHelper.GetTemporaryImagesFolder() + "ETImage";
							ExtractETImages(strETImagePath, ref strData);
						} 
						else if (strAppID == ConstHelper.STR_DT) 
						{
							string strDTImagePath = RegHelper.GetTemporaryImagesFolder() + "DTImage"; 
							ExtractDTImages(strDTImagePath, ref strData);
						}

						// SetData reads this back through DATA/Report, DATA/TAReport or
						// DATA/DT_Record.
						XMLHelper.AddXmlChildElement2XmlElement(ref elem, ConstHelper.DATA, strData);
					}
				}
				
				fileOperationSucceeded = true;
				return xd.InnerXml;
			}
			catch (Exception ex)
			{
				ExceptionWriter.WriteToDBLog(ConstHelper.INT_MIDDLE_TIER, ERR_CODES.CANNOT_DELETE_FILE, MethodBase.GetCurrentMethod().Name, ex.Message);
				// Callers get an empty string with fileOperationSucceeded left false.
				return String.Empty;
			}	
		}
		
		// Some Image data doesn't contain CDATA, and would be treated as XML block.
		private bool ExtractETImages(string strBasePath, ref string strXML)
		{
			XmlDocument xdoc = new XmlDocument();
			xdoc.XmlResolver = null;
			// Parse errors are not caught here. They propagate to the calling method's catch,
			// which logs them.
			xdoc.LoadXml(strXML);
			
			XmlNode rootnode = xdoc.DocumentElement;
			// Finds Image elements at any depth below the report root.
			XmlNodeList imagenodes = rootnode.SelectNodes(".//Image");
			foreach (XmlNode inode in imagenodes)
			{
				string strImageExt="";
				XmlAttribute format = inode.Attributes[ConstHelper.ET_IMAGEFORMAT];
				if (format != null)
				{
					// The format attribute supplies the extension. For example, "png" gives
					// ".png", and without the attribute the file has no extension.
					strImageExt = "." + format.Value;
				}
				// For example, the base path ending in "ETImage" with imageIndex 3 and format
				// "png" gives "ETImage3.png".
				string strImageFile = strBasePath + imageIndex.ToString() + strImageExt;
				// The counter is shared across rows within one GetXML call, so every image gets a
				// distinct file name.
				imageIndex++;

				// Base64 to HBITMAP
				Bitmap bmp = Imagehelper.ConvertFromBase64(inode.InnerText);

				// save HBITMAP to file
				bmp.Save(strImageFile);

				// The filename attribute is rewritten to the saved path so the XSL can refer to
				// the file. If the attribute is absent, the resulting exception reaches the
				// caller.
				XmlAttribute attrFilename =  inode.Attributes[ConstHelper.ET_IMAGEFILENAME];
				attrFilename.Value	= strImageFile;
			}
			
			// Returns the rewritten XML through the ref argument.
			strXML = xdoc.OuterXml;
			
			return true;
		}
		// Some Image data doesn't contain CDATA, and would be treated as XML block.
		private bool ExtractDTImages(string strBasePath, ref string strXML)
		{
			XmlDocument xdoc = new XmlDocument();
			xdoc.XmlResolver = null;
			xdoc.LoadXml(strXML);
			
			XmlNode rootnode = xdoc.DocumentElement;
			// DT images are DTImage elements at any depth, with format and file name taken from
			// the DT attribute names.
			XmlNodeList imagenodes = rootnode.SelectNodes(".//DTImage");
			foreach (XmlNode inode in imagenodes)
			{
				string strImageExt="";
				XmlAttribute format = inode.Attributes[ConstHelper.DT_IMAGEFORMAT];
				if (format != null)
				{
					strImageExt = "." + format.Value;
				}
				// Shares imageIndex with ExtractETImages, so ET and DT images in one GetXML call
				// never collide on numbers.
				string strImageFile = strBasePath + imageIndex.ToString() + strImageExt;
				imageIndex++;

				// Base64 to HBITMAP
				Bitmap bmp = Imagehelper.ConvertFromBase64(inode.InnerText);

				// save HBITMAP to file
				bmp.Save(strImageFile);
				
				// As for ET, the saved path replaces the file name attribute. A missing attribute
				// throws to the caller.
				XmlAttribute attrFilename =  inode.Attributes[ConstHelper.DT_IMAGEFILENAME];
				attrFilename.Value	= strImageFile;
			}
			strXML = xdoc.OuterXml;
			return true;
		}
		#endregion

	}
}
