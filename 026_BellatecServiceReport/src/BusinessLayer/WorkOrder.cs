/*
 * Combines the sections of one service report (header, truck, segment, closing, additional
 * opportunities, application data and attachments) and moves them as one unit between the
 * database, report XML and an STW session file. Loading starts with the header, which is found by
 * session ID. Its WOID is then handed to every other section before that section loads or saves,
 * so the header must always come first. XML output and input go through each section's GetXML or
 * SetData, and success is reported through FileOperationSucceeded flags that are reset before the
 * pass and checked after it. STW session data arrives through SetSTWInformation, which may reload
 * or recreate the sections, and header changes rewrite the STW file through an event handler.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Reflection;
using System.Text;
using System.Xml;
using Bellatec.ServiceReport.Utility;
using Bellatec.ServiceReport.Data;
using Bellatec.ServiceReport.Exceptions;

namespace Bellatec.ServiceReport.BusinessLayer
{
	internal class WorkOrder
	{
		#region Constants

		/// <summary>
		/// DeleteOldSessionData joins these around a single OLE DB placeholder. The statement
		/// removes every work order whose session is neither 0 nor the current one, and keeps rows
		/// whose SessionID is null.
		/// </summary>
		private const string DELETE_QRY_1 = "DELETE FROM Workorder WHERE SessionID IS NOT NULL AND SessionID NOT IN (0, ";
		private const string DELETE_QRY_2 = ")";
		#endregion

		#region Members

		/// <summary>
		/// Report dataset that the file-name constructor reads from an XML file.
		/// </summary>
		private System.Data.DataSet    mdsReportData;
        /// <summary>
        /// Copy of the STW session dataset passed to SetSTWInformation. WriteSTWInformation reads
        /// the first rows of its SESSION and USER tables, and GetSTWInformation returns it as XML.
        /// </summary>
        private System.Data.DataSet mdsSTWData;

		private int                    mintSessionID;
		private bool                   mblnIsDirty;
		private ReportHeader           mReportHeader;
        private Truck           mTruck;
		private WorkOrderClosing       mWorkOrderClosing;
		private AdditionalOpportunities   mAdditionalOpportunities;
		/// <summary>
		/// Path of the STW session file. It stays empty until SetSTWInformation runs, and while it
		/// is empty WriteSTWInformation skips both the session check and the save.
		/// </summary>
		private string                 mstrSTWInfoFile = "";
		public ApplicationData         mAppData;
		/// <summary>
		/// Jet OLE DB connection to the database file whose path the registry helper returns; only
		/// DeleteOldSessionData uses it.
		/// </summary>
		private string mConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;User ID=Admin;Mode=Share Deny None;Data Source="+ RegHelper.GetDBLocation();
		private Attachments            mAttachments;
		public Segment				  mSegment;

		#endregion
		
		#region Constructors
		/// <summary>
		/// Creates the sections before the datasets. Sections may load from the database in their
		/// own constructors; WorkOrderClosing does, with WOID 0.
		/// </summary>
		public WorkOrder()
		{
			CreateBusinessObjects();
            mdsReportData = new System.Data.DataSet();
            mdsSTWData = new System.Data.DataSet();
		}

		

		/// <summary>
		/// Replaces every section, application data included, with a new instance and subscribes to
		/// the new header's IsDirtyChanged. SetSTWInformation calls it again to drop the sections
		/// of a previous session. Failures are logged and rethrown with the inner message appended.
		/// </summary>
		private void CreateBusinessObjects()
		{
			try
			{
				mReportHeader = new ReportHeader();
                mTruck = new Truck();
				mWorkOrderClosing = new WorkOrderClosing();
				mAdditionalOpportunities = new AdditionalOpportunities();
				mAppData = new ApplicationData();
				mAttachments = new Attachments();
				mSegment = new Segment();

				mReportHeader.IsDirtyChanged += new EventHandler(mReportHeader_IsDirtyChanged);
			}
			catch (Exception exp)
			{
                ExceptionWriter.WriteToDBLog(ModuleId.WorkOrderBObj, ErrorCode.ConstructorError, MethodBase.GetCurrentMethod().Name, exp.Message);
				throw new Exception(exp.Message + " | " + (exp.InnerException != null ? exp.InnerException.Message : string.Empty));
			}
		}
		
		/// <summary>
		/// Loads only the report dataset; the sections and the STW dataset stay null, so members
		/// that use them need the parameterless constructor. A missing file leaves the dataset
		/// empty instead of failing.
		/// </summary>
		public WorkOrder(string strXmlFileName)
		{
			try
			{
				mdsReportData = new System.Data.DataSet();

				if (File.Exists(strXmlFileName))
				{
					mdsReportData.ReadXml(strXmlFileName);
				}
			}
			catch (Exception exp)
			{
                ExceptionWriter.WriteToDBLog(ModuleId.WorkOrderBObj, ErrorCode.ConstructorError, MethodBase.GetCurrentMethod().Name, exp.Message);
				throw new Exception(exp.Message + " | " + (exp.InnerException != null ? exp.InnerException.Message : string.Empty));
			}
		}

		#endregion

		#region Properties

		/// <summary>
		/// Recomputed on every read from the sections' own dirty flags, so it turns true as soon as
		/// any one of them reports a change.
		/// </summary>
		public bool IsDirty
		{
			get
			{

				if( mReportHeader.IsDirty ||
				mTruck.IsDirty ||
				mAdditionalOpportunities.IsDirty ||
				mSegment.IsDirty ||
                
				mWorkOrderClosing.IsDirty ||
				mAttachments.IsDirty ||
				ApplicationData.IsDirty)

				{
					return true;
				}
				return false;
			}
			set
			{
				mblnIsDirty = value;
			}

		}
		
		/// <summary>
		/// Setting the session also pushes it to the header, which RetrieveFromDB uses to find the
		/// work order.
		/// </summary>
		public int Session
		{
			get{return mintSessionID;}
			set
			{
				mintSessionID = value;
				mReportHeader.SessionID = value;

			}
		}
		

		

		#endregion

		#region Methods
        private bool fileOperationSucceeded = false;
        /// <summary>
        /// Reading combines six section flags with this object's own flag, so a single failed
        /// section makes the whole operation fail. Writing sets all seven to the same value.
        /// </summary>
        public bool FileOperationSucceeded
        {
            get
            {
                return (mReportHeader.FileOperationSucceeded && mTruck.FileOperationSucceeded && mAdditionalOpportunities.FileOperationSucceeded && mSegment.FileOperationSucceeded
                && mWorkOrderClosing.FileOperationSucceeded && mAttachments.FileOperationSucceeded && fileOperationSucceeded);
            }
            set
            {
                fileOperationSucceeded = value;
                mReportHeader.FileOperationSucceeded = value;
                mTruck.FileOperationSucceeded = value;
                mAdditionalOpportunities.FileOperationSucceeded = value;
                mSegment.FileOperationSucceeded = value;
                mWorkOrderClosing.FileOperationSucceeded = value;
                mAttachments.FileOperationSucceeded = value;
            }
        }

        /// <summary>
        /// Header and truck go inside REPHEADER, and closing and additional opportunities go inside
        /// WORKORDERCLOSING. The segment sits between those two blocks, with application data and
        /// attachments after them. Sections return fragments without their own wrapper
        /// (WorkOrderClosing returns InnerXml), which is why the tags are written here. On an
        /// exception the error is logged and the partial string is returned with the root element
        /// unclosed, so callers must check FileOperationSucceeded.
        /// </summary>
        public string GetReportData(bool forPrint)
        {
            // The modified attribute starts empty and DBSUPLOADED starts as False. The version
            // attributes come from the version methods at the end of the class.
            StringBuilder objStringBuilder = new StringBuilder("<STWSERVICEREPORT version=\"" + this.GenerateReportFileVersion() + "\" softwareversion=\""
                        + this.GenerateApplicationVersion() + "\" build=\"" + this.GenerateBuildNumber() + "\" language=\"" + LanguageManager.CurrentLanguage.FileSuffix
                        +"\" modified=\"\" DBSUPLOADED=\"False\" SessionID=\"" + mintSessionID + "\">");
            try
            {
                // Sets every section flag true and then clears only the own flag, so the combined
                // value stays false until the last append succeeds. Each section's GetXML can
                // still lower its own flag.
                FileOperationSucceeded = true;
                fileOperationSucceeded = false;
                
                objStringBuilder.Append("<REPHEADER>");
                
                objStringBuilder.Append(mReportHeader.GetXML(forPrint));
                objStringBuilder.Append(mTruck.GetXML(forPrint));

                objStringBuilder.Append("</REPHEADER>");
                objStringBuilder.Append(mSegment.GetXML(forPrint));
                objStringBuilder.Append("<WORKORDERCLOSING>");

                objStringBuilder.Append(mWorkOrderClosing.GetXML(forPrint));
                objStringBuilder.Append(mAdditionalOpportunities.GetXML(forPrint));
                
                objStringBuilder.Append("</WORKORDERCLOSING>");
                objStringBuilder.Append(mAppData.GetXML(forPrint));
                objStringBuilder.Append(mAttachments.GetXML(forPrint));
                objStringBuilder.Append("</STWSERVICEREPORT>");
                
                fileOperationSucceeded = true;
            }
            catch (Exception exp)
            {
                ExceptionWriter.WriteToDBLog(ModuleId.WorkOrderBObj, ErrorCode.DataGenError, MethodBase.GetCurrentMethod().Name, exp.Message);
                
            }
            
            return objStringBuilder.ToString();
        }

        /// <summary>
        /// REPHEADER feeds both header and truck, WORKORDERCLOSING feeds closing and additional
        /// opportunities, and ATTACHMENT feeds attachments; each is skipped when its table is
        /// absent. Application data receives the whole dataset as XML, and the segment receives the
        /// whole dataset. Any failure, whether caught here or flagged by a section, ends in
        /// DataReadingException; otherwise the method returns true.
        /// </summary>
        public bool SetReportData(System.Data.DataSet dsReportData, int ExecutionMode)
        {
            try
            {
                // Same reset as in GetReportData: the sections start true and may clear their own
                // flags in SetData.
                FileOperationSucceeded = true;
                fileOperationSucceeded = false;
                if (dsReportData.Tables["REPHEADER"] != null)
                {
                    mReportHeader.SetData(dsReportData.Tables["REPHEADER"]);

                }
                if (dsReportData.Tables["REPHEADER"] != null)
                {
                    mTruck.SetData(dsReportData.Tables["REPHEADER"]);
                }
                if (dsReportData.Tables["WORKORDERCLOSING"] != null)
                {
                    mWorkOrderClosing.SetData(dsReportData.Tables["WORKORDERCLOSING"]);
                }
                if (dsReportData.Tables["WORKORDERCLOSING"] != null)
                {
                    mAdditionalOpportunities.SetData(dsReportData.Tables["WORKORDERCLOSING"]);
                }

                if (dsReportData.Tables["ATTACHMENT"] != null)
                {
                    mAttachments.SetData(dsReportData.Tables["ATTACHMENT"]);

                }

                mAppData.SetData(dsReportData.GetXml());
                mSegment.SetData(dsReportData);

                fileOperationSucceeded = true;
            }
            catch (Exception exp)
            {
                ExceptionWriter.WriteToDBLog(ModuleId.WorkOrderBObj, ErrorCode.DataReadError, MethodBase.GetCurrentMethod().Name, exp.Message);
            }
            // Checked after the catch so that a section which logged its own failure without
            // throwing still stops the load.
            if (!FileOperationSucceeded)
            {
                throw new DataReadingException("An error occurred while intepreting the XML for this report");
            }
            

            return true;
        }

        /// <summary>
        /// The header loads first by session ID, and its WOID then selects the rows of each other
        /// section, so this order must be kept. Any exception is logged and rethrown with a short
        /// prefix.
        /// </summary>
        public void RetrieveFromDB()
        {
            try
            {
                mReportHeader.SessionID = mintSessionID;
                mReportHeader.RetrieveFromDB();


       
                mTruck.WOID = mReportHeader.WOID;
                mTruck.RetrieveFromDB();
                   
                mWorkOrderClosing.WOID = mReportHeader.WOID;
                mWorkOrderClosing.RetrieveFromDB();
                

         
                mAdditionalOpportunities.WorkOrderID = mReportHeader.WOID;
                mAdditionalOpportunities.RetrieveFromDB();


                
                mAttachments.WorkOrderID = mReportHeader.WOID;
                mAttachments.RetrieveFromDB();


                mAppData.WorkOrderID = mReportHeader.WOID;
                mAppData.RetrieveFromDB();



                mSegment.WOID = mReportHeader.WOID;
                mSegment.RetrieveFromDB();
            }
            catch (Exception exp)
            {
                ExceptionWriter.WriteToDBLog(ModuleId.WorkOrderBObj, ErrorCode.ConstructorError, MethodBase.GetCurrentMethod().Name, exp.Message);
                throw new Exception("Error while retrieving the report:\n" + exp.Message);
            }
        }


        /// <summary>
        /// The header saves first so that its WOID, as it stands after the save, is copied to the
        /// other sections before they save.
        /// </summary>
        public void SaveToDB()
        {
            try
            {
                mReportHeader.SaveToDB();

               
                
                mTruck.WOID = mReportHeader.WOID;
                mTruck.SaveToDB();

                mWorkOrderClosing.WOID = mReportHeader.WOID;
                mWorkOrderClosing.SaveToDB();


                mAdditionalOpportunities.WorkOrderID = mReportHeader.WOID;
                mAdditionalOpportunities.SaveToDB();

                mAttachments.WorkOrderID = mReportHeader.WOID;
                mAttachments.SaveToDB();



                mAppData.WorkOrderID = mReportHeader.WOID;
                mAppData.SaveToDB();


                mSegment.WOID = mReportHeader.WOID;
                mSegment.SaveToDB();

                // These sections log a failed save and clear their flag instead of throwing.
                if (!mTruck.FileOperationSucceeded || !mAdditionalOpportunities.FileOperationSucceeded || !mWorkOrderClosing.FileOperationSucceeded
                    || !mAttachments.FileOperationSucceeded || !mAppData.FileOperationSucceeded)
                    throw new Exception("A section could not be saved");
            }
            catch (Exception exp)
            {
                ExceptionWriter.WriteToDBLog(ModuleId.WorkOrderBObj, ErrorCode.SaveErrorToDB, MethodBase.GetCurrentMethod().Name, exp.Message);
                throw new Exception("Error while saving the report:\n" + exp.Message);
            }
        }

        /// <summary>
        /// The generated string is parsed again with XmlDocument before writing. If GetReportData
        /// failed, its root element is unclosed, so parsing throws instead of writing a broken
        /// file. The flag check afterwards catches failures that still produced well-formed XML.
        /// </summary>
        public void SaveAsXML(string strXmlFileName)
        {
            try
            {
                string strReportData = GetReportData(false);
                XmlWriterSettings objXmlWriterSettings = new XmlWriterSettings();
                // The file is written before the flag check, so a generation failure that yields
                // well-formed XML still overwrites the target file.
                objXmlWriterSettings.Indent = true;
                XmlWriter objXmlWriter = null;
                objXmlWriter = XmlWriter.Create(strXmlFileName, objXmlWriterSettings);

                XmlDocument objXmlDocument = new XmlDocument();
                objXmlDocument.LoadXml(strReportData.ToString());
                objXmlDocument.WriteContentTo(objXmlWriter);
                
                objXmlWriter.Flush();
                objXmlWriter.Close();
                if (!FileOperationSucceeded)
                {
                    throw new DataGenerationException("An error occurred while generating the XML for this report");
                }
            }
            catch (Exception exp)
            {
                ExceptionWriter.WriteToDBLog(ModuleId.WorkOrderBObj, ErrorCode.DataGenError, MethodBase.GetCurrentMethod().Name, exp.Message);
                throw exp;
            }
        }

        /// <summary>
        /// Stores the STW file path and a copy of its dataset and lines the work order up with the
        /// STW session. It then passes the session data to the header and the employee ID to the
        /// labor, misc costs and mileage sections.
        /// </summary>
        public void SetSTWInformation(System.Data.DataSet dsSTWInformation, string strFileName)
        {
            //Copy the XMLFile name to a member variable
            mstrSTWInfoFile = strFileName;
            //Copy the STW dataset to mdsSTWData
            try
            {
                //Clear the mdsSTWData and create copy of dsSTWInformation
                mdsSTWData.Clear();
                mdsSTWData = dsSTWInformation.Copy();

                //Identify the SessionID
                int nTempSessionId = 0;
                // An empty SESSIONID keeps the temporary ID at 0. A missing SESSION table or row
                // throws, and the error is logged and rethrown.
                if (dsSTWInformation.Tables["SESSION"].Rows[0]["SESSIONID"].ToString() != "")
                {
                    nTempSessionId = Convert.ToInt32(dsSTWInformation.Tables["SESSION"].Rows[0]["SESSIONID"].ToString());
                }

                //If in Workorder Scope, set the Workorder Scope Session ID
                if ((mintSessionID == 0) || (mintSessionID != nTempSessionId))
                {
                    if (mintSessionID != 0 && mintSessionID != nTempSessionId)
                    {
                        // New sections replace the data of the previous session before the new ID
                        // is stored.
                        CreateBusinessObjects();
                        mintSessionID = nTempSessionId;
                    }
                    else if (mintSessionID == 0 && mintSessionID != nTempSessionId)
                    {
                        mintSessionID = nTempSessionId;
                        // The handler is detached before loading so that header changes during
                        // RetrieveFromDB don't call WriteSTWInformation. It is attached again
                        // after the header update below.
                        mReportHeader.IsDirtyChanged -= new EventHandler(mReportHeader_IsDirtyChanged);
                        RetrieveFromDB();
                    }

                }


                // Runs on every call, whichever branch ran above, removing work orders of other
                // sessions.
                DeleteOldSessionData(mintSessionID.ToString());

                //Set Report Header Information
                mReportHeader.IsDirtyChanged -= new EventHandler(mReportHeader_IsDirtyChanged);
                // The handler is off only around this call, so the header's own updates from the
                // STW data don't rewrite the STW file.
                mReportHeader.SetSTWInformation(dsSTWInformation);
                mReportHeader.IsDirtyChanged += new EventHandler(mReportHeader_IsDirtyChanged);

                

                // The employee ID comes from the first USER row; a missing table or row throws.
                mSegment.LaborSection.EmployeeID = dsSTWInformation.Tables["USER"].Rows[0]["EMPLOYEEID"].ToString();
                mSegment.MiscCostsSection.EmployeeID = dsSTWInformation.Tables["USER"].Rows[0]["EMPLOYEEID"].ToString();
                mSegment.MileageSection.EmployeeID = dsSTWInformation.Tables["USER"].Rows[0]["EMPLOYEEID"].ToString();
            }
            catch (Exception exp)
            {
                ExceptionWriter.WriteToDBLog(ModuleId.WorkOrderBObj, ErrorCode.ConstructorError, MethodBase.GetCurrentMethod().Name, exp.Message);
                throw new Exception(exp.Message + " | " + exp.StackTrace);
            }
        }


        /// <summary>
        /// This method writes the SERVICEREPORTINFORMATION node in the XML file.
        /// This node is used by STW to store the STW specific information
        /// The node has the following STW information
        /// - SessionID
        /// - WorkOrder
        /// - SMU
        /// - SMUUnit
        /// - ServiceDateTime
        /// - DealerCode
        /// - EmployeeID
        /// - DealerName (retrieved from STW session XML file)
        /// - UserID (retrieved from STW session XML file)
        /// - UserName (retrieved from STW session XML file)
        /// - CustomerName
        /// - Model
        /// - SerialNumber
        /// - ProblemNo (retrieved from STW session XML file)
        /// - ProblemDesc (retrieved from STW session XML file)
        /// - LanguageID (retrieved from STW session XML file)
        /// </summary>
        public void WriteSTWInformation()
        {

            // Both keep these defaults when no STW file is set, and the serial-number check
            // further down compares against them.
            int nSessionID=0;
            string strSerialNo="";
            // With an STW file set, the file is read again, and nothing is written when its
            // session differs from the current one, so the file of another session is left as it
            // is.
            if(mstrSTWInfoFile!="")
            {
                System.Data.DataSet dsSTW = new System.Data.DataSet();
                dsSTW.ReadXml(mstrSTWInfoFile);
                if (dsSTW.Tables["SESSION"].Rows[0]["SESSIONID"].ToString() != "")
                {
                    nSessionID = Convert.ToInt32(dsSTW.Tables["SESSION"].Rows[0]["SESSIONID"].ToString());
                }
                strSerialNo = dsSTW.Tables["PRODUCT"].Rows[0]["SERIALNO"].ToString();
                if(nSessionID!=this.mintSessionID)
                {
                    return;
                }


            }
            System.Data.DataRow objDataRow, objDataRow1; 
            // Uses the header's first row. This method has no outer try, so an exception here
            // reaches the caller or the code that raised IsDirtyChanged.
            System.Data.DataRow objReportHeaderRow = mReportHeader.ReportHeaderTable.Rows[0];

            XmlDocument objXmlDocument = new XmlDocument();

            XMLHelper.AddDocumentElement2XmlDoc(ref objXmlDocument, "SERVICEREPORTINFORMATION");

            XmlElement objXmlElementSession = XMLHelper.AddElement2XmlDocumentElement(ref objXmlDocument, "SESSION");
            XMLHelper.AddChildElement2XmlElement(ref objXmlElementSession, "SESSIONID", mintSessionID.ToString());
            XMLHelper.AddChildElement2XmlElement(ref objXmlElementSession, "WORKORDER", objReportHeaderRow["WorkOrder"].ToString());
            XMLHelper.AddChildElement2XmlElement(ref objXmlElementSession, "SMU", objReportHeaderRow["SMU"].ToString());
            XMLHelper.AddChildElement2XmlElement(ref objXmlElementSession, "SMUUNIT", DBHelper.GetColumnValueAtRow(objReportHeaderRow, "SMUUnit", true, string.Empty).ToString());
            XMLHelper.AddChildElement2XmlElement(ref objXmlElementSession, "SERVICEDATETIME", DBHelper.FormatDate(objReportHeaderRow["ServiceDate"]));
            // Problem fields come from the stored STW copy, not the file read above, and are
            // written only when its SESSION table has a row.
            if (mdsSTWData.Tables.Contains("SESSION") && mdsSTWData.Tables["SESSION"].Rows.Count > 0)
            {
                objDataRow = mdsSTWData.Tables["SESSION"].Rows[0];
                XMLHelper.AddChildElement2XmlElement(ref objXmlElementSession, "PROBLEMNO", DBHelper.GetColumnValueAtRow(objDataRow, "PROBLEMNO", true, string.Empty).ToString());
                XMLHelper.AddChildElement2XmlElement(ref objXmlElementSession, "PROBLEMDESC", DBHelper.GetColumnValueAtRow(objDataRow, "PROBLEMDESC", true, string.Empty).ToString());
            }

            XmlElement objXmlElementUser = XMLHelper.AddElement2XmlDocumentElement(ref objXmlDocument, "USER");
            XMLHelper.AddChildElement2XmlElement(ref objXmlElementUser, "DEALERCODE", objReportHeaderRow["DealerCode"].ToString());
            XMLHelper.AddChildElement2XmlElement(ref objXmlElementUser, "EMPLOYEEID", objReportHeaderRow["EmployeeID"].ToString());
            if (mdsSTWData.Tables.Contains("USER") && mdsSTWData.Tables["USER"].Rows.Count > 0)
            {
                objDataRow1 = mdsSTWData.Tables["USER"].Rows[0];
                XMLHelper.AddChildElement2XmlElement(ref objXmlElementUser, "DEALERNAME", DBHelper.GetColumnValueAtRow(objDataRow1, "DEALERNAME", true, string.Empty).ToString());
                XMLHelper.AddChildElement2XmlElement(ref objXmlElementUser, "USERID", DBHelper.GetColumnValueAtRow(objDataRow1, "USERID", true, string.Empty).ToString());
                XMLHelper.AddChildElement2XmlElement(ref objXmlElementUser, "USERNAME", DBHelper.GetColumnValueAtRow(objDataRow1, "USERNAME", true, string.Empty).ToString());
                XMLHelper.AddChildElement2XmlElement(ref objXmlElementUser, "LANGUAGEID", DBHelper.GetColumnValueAtRow(objDataRow1, "LANGUAGEID", true, string.Empty).ToString());

            }

            XmlElement objXmlElementProduct = XMLHelper.AddElement2XmlDocumentElement(ref objXmlDocument, "PRODUCT");
            XMLHelper.AddChildElement2XmlElement(ref objXmlElementProduct, "CUSTOMERNAME", objReportHeaderRow["Customer"].ToString());
            XMLHelper.AddChildElement2XmlElement(ref objXmlElementProduct, "MODEL", objReportHeaderRow["Model"].ToString());
            // Stops before SERIALNO and the save when the session matches but the header's serial
            // number differs from the file's. With no STW file both values are defaults, so for
            // session 0 any non-empty serial number returns here.
            if (nSessionID == this.mintSessionID && objReportHeaderRow["SerialNumber"].ToString() != strSerialNo)
            {
                return;
            }
            XMLHelper.AddChildElement2XmlElement(ref objXmlElementProduct, "SERIALNO", objReportHeaderRow["SerialNumber"].ToString());

            // Reached only when nothing above returned; copies the header's employee ID to the
            // three cost sections.
            mSegment.LaborSection.EmployeeID = objReportHeaderRow["EmployeeID"].ToString();
            mSegment.MiscCostsSection.EmployeeID = objReportHeaderRow["EmployeeID"].ToString();
            mSegment.MileageSection.EmployeeID = objReportHeaderRow["EmployeeID"].ToString();


            // Without an STW file, the document built above is discarded.
            if (mstrSTWInfoFile != "")
            {
                try
                {
                    //Save the XML File
                    objXmlDocument.Save(mstrSTWInfoFile);
                }
                catch (Exception exp)
                {
                    ExceptionWriter.WriteToDBLog(ModuleId.WorkOrderBObj, ErrorCode.ConstructorError, MethodBase.GetCurrentMethod().Name, exp.Message);
                    throw new Exception("Error in updating STW session information");
                }
            }
        }
        
        /// <summary>
        /// Each change of the header's dirty state rewrites the STW session file through
        /// WriteSTWInformation.
        /// </summary>
        private void mReportHeader_IsDirtyChanged(object sender, System.EventArgs e)
        {
            WriteSTWInformation();
        }

        /// <summary>
        /// This method returns the STWSessionInfo dataset in an XML format
        /// </summary>
        /// <returns> the XML string of mdsSTWData</returns>
        public string GetSTWInformation()
        {
            // Null only after the file-name constructor, in which case an empty string is
            // returned.
            if (mdsSTWData != null)
            {
                return mdsSTWData.GetXml();
            }

            return "";
        }

        private void DeleteOldSessionData(string CurrentSessionID)
        {
            // Example: session 42 runs "... NOT IN (0, ?)" with 42 bound to the placeholder.
            // Errors, including a non-numeric ID rejected by Convert.ToInt32, are logged and
            // swallowed, so the caller carries on.
            string strQuery = DELETE_QRY_1 + "?" + DELETE_QRY_2;
            try
            {
                System.Data.OleDb.OleDbParameter[] parameters = new System.Data.OleDb.OleDbParameter[]
                {
                    new System.Data.OleDb.OleDbParameter("@SessionID", Convert.ToInt32(CurrentSessionID))
                };
                OleDbHelper.ExecuteNonQuery(this.mConnectionString, System.Data.CommandType.Text, strQuery, parameters);
            }
            catch (Exception exp)
            {
                ExceptionWriter.WriteToDBLog(ModuleId.WorkOrderBObj, ErrorCode.SaveErrorToDB, MethodBase.GetCurrentMethod().Name, exp.Message);
            }
        }

		#endregion

		#region Properties

		public ReportHeader ReportHeader
		{
			get { return this.mReportHeader;}
		}

        public Truck Truck
        {
            get { return this.mTruck; }
        }

		public WorkOrderClosing WorkOrderClosing
		{
			get { return this.mWorkOrderClosing;}
		}

		/// <summary>
		/// RepairBackground and SegmentInfo are passed through from the segment rather than held
		/// here.
		/// </summary>
		public RepairBackground RepairBackground
		{
			get { return mSegment.RepairBackgroundSection;}
		}

		public SegmentInfo SegmentInfo
		{
			get { return mSegment.SegmentInfoSection;}
		}

        public AdditionalOpportunities AdditionalOpportunities
        {
            get { return mAdditionalOpportunities; }
        }
		public Attachments Attachments
		{
			get { return mAttachments;}
		}
		public Segment Segment
		{
			get { return mSegment;}
		}
		public ApplicationData ApplicationData
		{
			get { return mAppData;}
		}

		#endregion

		#region Version Information Methods

		/// <summary>
		/// To generate the report structure version
		/// </summary>
		/// <returns>String of Report Generation version</returns>
		public string GenerateReportFileVersion()
		{
            // Constant written into the version attribute of the report root.
            return "2008A";
		}

		/// <summary>
		/// Generates the Application version
		/// </summary>
		/// <returns>Application version - Encoded 5 Char String</returns>
		public string GenerateApplicationVersion()
		{
			// Example: product version 8.1 gives 2008 plus A, that is "2008A". Version 2010.2
			// keeps 2010, and any minor part other than 1 gives B, making "2010B".
			StringBuilder strbldApplicationVersion = new StringBuilder("",5);
            string strMinorVersion;
          
			int nMajorVersion = FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly().Location).ProductMajorPart ;
			
			 if (nMajorVersion < 2000)
			{
				nMajorVersion = nMajorVersion + 2000;
			}
			string strMajorVersion = nMajorVersion.ToString();

            //Encode the minor versions
			strbldApplicationVersion.Append(strMajorVersion);
			if (FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly().Location).ProductMinorPart == 1)
			{
                strMinorVersion = "A";
			}
			else 
				strMinorVersion = "B";
            return strbldApplicationVersion.Append(strMinorVersion).ToString();

		}

        /// <summary>
        /// Build part of the executing assembly's product version, written into the build attribute
        /// of the report root.
        /// </summary>
        public string GenerateBuildNumber()
        {
            return FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly().Location).ProductBuildPart.ToString();
        }

        /// <summary>
        /// Clears the dirty flags of every section, the segment through its own
        /// MarkAllSectionsClean, and always returns true.
        /// </summary>
        public bool MarkAllSectionsClean()
        {
            mReportHeader.MarkClean();
            mTruck.MarkClean();
            mAdditionalOpportunities.MarkClean();
            mWorkOrderClosing.MarkClean();
            mAttachments.MarkClean();
	    ApplicationData.MarkClean();
            mSegment.MarkAllSectionsClean();

            return true;
        }
		#endregion
	}
}
