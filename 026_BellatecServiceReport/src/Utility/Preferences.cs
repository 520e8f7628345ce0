/*
 * Holds the user's preferences in one shared instance, created on first use, and stores them with
 * several code lists as XML files whose paths come from RegHelper. Preferences come in through
 * ReadPreferenceXML, which resets everything with SetDefaultPreferences and then lays the file's
 * values over those defaults. They go out through SavePreferencesToFile, which writes the same
 * element names back, so the two methods must stay in step. CurrentView chooses which of the two
 * ViewOptions sets CurrentViewOptions returns. Labor and charge codes are flat lists, while job
 * and component codes are code/description pairs held in keyed DataTables; AddJobCode and
 * AddComponentCode extend those pairs one at a time.
 */
using System;
using System.Data;
using System.IO;
using System.Security;
using System.Xml;
using Bellatec.ServiceReport.BusinessLayer;
using System.Reflection;



namespace Bellatec.ServiceReport.Utility
{
	public partial class Preferences
	{
		/// <summary>
		/// Created on the first read of Instance and reused for every later read.
		/// </summary>
		private static Preferences instance = null;
		/// <summary>
		/// Guards the creation in Instance so concurrent first calls build only one object.
		/// </summary>
		private static readonly object lockObject = new object();
		private const string			DS_LABORCODES	= "LABORCODES";
		/// <summary>
		/// DataTable names and column names shared by the loaders and savers. The TC_ column names
		/// are also the XML tag names searched for in the code files, so renaming one changes the
		/// file format.
		/// </summary>
		public  const string			DT_LABORCODE	="LABORCODE";
		public const string			DT_JOBCODE		="JOBCODE";
		public const string			DT_COMPONENTCODE="COMPONENTCODE";
		public const string			DT_CHARGECODE="CHARGECODE";
		public const string			TC_CHARGE_CODE	="ChargeCode";


		//Charge Codes  
		private const string			DS_CHARGECODES	= "CHARGECODES";

		private const string			ERR_LABORCODE_NF = "Labor Code file not found";
		private const string			ERR_JOBCODE_NF = "Job Code file not found";
		private const string			ERR_COMPONENTCODE_NF = "Component Code file not found";
		public  const string			TC_LABOR_CODE	="LaborCode";

		/// <summary>
		/// TC_JOB and TC_COMPONENT name the per-entry wrapper elements in the job and component
		/// files. They are also the table names DataSet.ReadXml infers from those files, which
		/// AddJobCode and AddComponentCode look up.
		/// </summary>
		public const string			TC_JOB			="Job";
		public const string			TC_COMPONENT			="Component";
		public const string			TC_JOB_CODE		="JobCode";
		public const string			TC_JOB_DESC		="JobDesc";
		public const string			TC_JOB_CODEDESC	="JobCodeDesc";
		public const string			TC_COMPONENT_CODE		="ComponentCode";
		public const string			TC_COMPONENT_DESC		="ComponentDesc";
		public const string			TC_COMPONENT_CODEDESC		="ComponentCodeDesc";



		
		/// <summary>
		/// Neither the constructor nor SetDefaultPreferences sets this, so it holds the enum's
		/// default value until CurrentView is assigned.
		/// </summary>
		ReportView				m_enmCurrentView;//Current view as report or customer report

		/// <summary>
		/// Used when CurrentView is ServiceReport; the next field serves CustomerReport. Both
		/// objects last as long as the instance, and SetDefaultPreferences and SetViewOptions fill
		/// them in place rather than replacing them.
		/// </summary>
		ViewOptions				m_objServiceReportOptions = new ViewOptions();
		ViewOptions				m_objCustomerReportOptions = new ViewOptions();
		/// <summary>
		/// Language codes in the four-hex-digit form produced by GetCurrentOSLanguage. They stay
		/// empty until SetDefaultPreferences or ReadPreferenceXML runs.
		/// </summary>
		string					m_strReportLanguage = "";
		string					m_strSTWLanguage = "";//Shop Talk Window language
		string					m_strPrintLanguage = "";//PrintForm language
		/// <summary>
		/// Looked up once, when the instance is constructed, in whatever language LanguageManager
		/// uses at that moment. SetDefaultPreferences leaves it unchanged, and ReadPreferenceXML
		/// overwrites it from the file.
		/// </summary>
		string					m_strCustomerReportTitle = LanguageManager.GetCurrentLanguageLabel("str-CUSTOMERREPORT");
		/// <summary>
		/// Holds the raw stored value; the DefaultSegmentNumber getter validates it on every read.
		/// </summary>
		string					m_strDefaultSegmentNumber = "01";
		string					m_strDefaultSegmentName = "";
		string					defaultSaveLocation = String.Empty;
		string					defaultExportLocation = String.Empty;
		/// <summary>
		/// Both flags are false after SetDefaultPreferences, and also when the file lacks the
		/// matching element.
		/// </summary>
		bool					useDefaultSaveLocation;
		bool					useDefaultExportLocation;

		/// <summary>
		/// Empty after SetDefaultPreferences, and also when the UserInfo elements are missing from
		/// the file.
		/// </summary>
		string defaultEmployeeID = String.Empty;
		string defaultDealerCode = String.Empty;

		/// <summary>
		/// Defaults to true both in SetDefaultPreferences and when the file has no
		/// HeaderInfo/ImportSIS element.
		/// </summary>
		bool					importSISHeaderInfo;

		/// <summary>
		/// Private, so Instance is the only way to obtain the object.
		/// </summary>
		private Preferences()
		{
		}
		/// <summary>
		/// Takes the lock on every read, not just the first, so a thread can never see a half-set
		/// field and two threads can never both construct an instance.
		/// </summary>
		public static Preferences Instance
		{
			get
			{
				lock(lockObject)
				{
					if(Preferences.instance == null)
					{
						Preferences.instance = new Preferences();
					}
					return Preferences.instance;
				}
			}
		}


		public ReportView CurrentView
		{
			get
			{
				return m_enmCurrentView;
			}
			set
			{
				m_enmCurrentView = value;
			}
		
		}


		/// <summary>
		/// Picks the option set for the current view. Any view other than ServiceReport or CustomerReport
		/// throws.
		/// </summary>
		public ViewOptions CurrentViewOptions
		{
			get
			{
				// Returns the live object, so changes made through it alter the stored preferences
				// and are written by the next SavePreferencesToFile.
				if (m_enmCurrentView == ReportView.ServiceReport)
					return m_objServiceReportOptions;
				else if (m_enmCurrentView == ReportView.CustomerReport)
					return m_objCustomerReportOptions;
				else
					throw new Exception("Illegal view option for the report");


			}
		}
		
		public string ReportLanguage
		{
			get
			{
				return m_strReportLanguage;
			}
			set
			{
				m_strReportLanguage = value;
			}
		}


		public string STWLanguage
		{
			get
			{
				return m_strSTWLanguage;
			}
			set
			{
				m_strSTWLanguage = value;
			}
		}

		public string PrintLanguage
		{
			get
			{
				return m_strPrintLanguage;
			}
			set
			{
				m_strPrintLanguage = value;
			}
		}

		public string CustomerReportTitle
		{
			get
			{
				return m_strCustomerReportTitle;
			}
			set
			{
				m_strCustomerReportTitle = value;
			}
		}

		public string DefaultSegmentNumber
		{
			get
			{
				// Each read passes the stored value through ValidationHelper.MakeValidSegmentName.
				// When that yields an empty string, the fixed default "01" is returned instead.
				string strSegmentOut=ValidationHelper.MakeValidSegmentName(m_strDefaultSegmentNumber);
				if (strSegmentOut.Length == 0)
				{
					strSegmentOut = "01";
				}
				return strSegmentOut;
			}
			set
			{
				// The setter stores the value without validation; only the getter validates it.
				m_strDefaultSegmentNumber = value;
			}
		}

		public string DefaultSegmentName
		{
			get
			{
				return m_strDefaultSegmentName;
			}
			set
			{
				m_strDefaultSegmentName = value;
			}
		}

		public string DefaultSaveLocation
		{
			get
			{
				return defaultSaveLocation;
			}
			set
			{
				defaultSaveLocation = value;
			}
		}

		public string DefaultExportLocation
		{
			get
			{
				return defaultExportLocation;
			}
			set
			{
				defaultExportLocation = value;
			}
		}

		public bool UseDefaultSaveLocation
		{
			get
			{
				return useDefaultSaveLocation;
			}
			set
			{
				useDefaultSaveLocation = value;
			}
		}

		public bool UseDefaultExportLocation
		{
			get
			{
				return useDefaultExportLocation;
			}
			set
			{
				useDefaultExportLocation = value;
			}
		}

		/// <summary>
		/// Returns the service report set no matter what CurrentView is. SavePreferencesToFile
		/// reads both sets through these two properties.
		/// </summary>
		public ViewOptions ServiceReportViewOptions
		{
			get
			{
				return m_objServiceReportOptions;
			}
		}

		public ViewOptions CustomerReportViewOptions
		{
			get
			{
				return m_objCustomerReportOptions;
			}
		}


		public string DefaultEmployeeID
		{
			get
			{
				return defaultEmployeeID;
			}
			set
			{
				defaultEmployeeID = value;
			}
		}

		public string DefaultDealerCode
		{
			get
			{
				return defaultDealerCode;
			}
			set
			{
				defaultDealerCode = value;
			}
		}
		
		public bool ImportSISHeaderInfo
		{
		    get
		    {
		        return importSISHeaderInfo;
		    }
		    set
		    {
		        importSISHeaderInfo = value;
		    }
		}

		/// <summary>
		/// Reads the file named by RegHelper.GetUserPreferenceFileName(1). SavePreferencesToFile
		/// chooses its file from the ExecutionMode it is given, so this method reads a save back
		/// only if that mode selects the same file.
		/// </summary>
		public void LoadPreferencesFromFile()
		{
			string strFileName = RegHelper.GetUserPreferenceFileName(1);

			ReadPreferenceXML(strFileName);
		}




		/// <summary>
		/// Builds the whole document in memory, with an STWPreference root and one child per group,
		/// then writes it over the file for ExecutionMode. Booleans are written as
		/// bool.ToString().ToUpper(), which gives "TRUE" or "FALSE"; Convert.ToBoolean in
		/// ReadPreferenceXML parses these without regard to case. STWLanguage is not written, and
		/// on reload it is taken from BaseLanguage, which holds ReportLanguage.
		/// </summary>
		public void SavePreferencesToFile(int ExecutionMode) 
		{
			XmlDocument doc = new XmlDocument();
			XMLHelper.AddDocumentElement2XmlDoc(ref doc, "STWPreference");
			XmlElement prefRoot00 = XMLHelper.AddElement2XmlDocumentElement(ref doc, "ServiceReport");
			// These element names, spelling included, must match the names SetViewOptions looks
			// up. If a name differs, loading throws instead of falling back to a default.
			XMLHelper.AddChildElement2XmlElement(ref prefRoot00, "ReportHeader", ServiceReportViewOptions.ShowReportHeader.ToString().ToUpper());
			XMLHelper.AddChildElement2XmlElement(ref prefRoot00, "Truck", ServiceReportViewOptions.ShowTruck.ToString().ToUpper());
			XMLHelper.AddChildElement2XmlElement(ref prefRoot00, "SegmentInfo", ServiceReportViewOptions.ShowSegmentInfo.ToString().ToUpper());
			XMLHelper.AddChildElement2XmlElement(ref prefRoot00, "PartCausingFailure", ServiceReportViewOptions.ShowPartsCausingFailure.ToString().ToUpper());
			XMLHelper.AddChildElement2XmlElement(ref prefRoot00, "Labor", ServiceReportViewOptions.ShowLabor.ToString().ToUpper());
			XMLHelper.AddChildElement2XmlElement(ref prefRoot00, "LaborInOutTime", ServiceReportViewOptions.ShowLaborInOut.ToString().ToUpper());
			XMLHelper.AddChildElement2XmlElement(ref prefRoot00, "MiscCosts", ServiceReportViewOptions.ShowMiscCosts.ToString().ToUpper());
			XMLHelper.AddChildElement2XmlElement(ref prefRoot00, "Mileage", ServiceReportViewOptions.ShowMileage.ToString().ToUpper());
			XMLHelper.AddChildElement2XmlElement(ref prefRoot00, "RepairBackground", ServiceReportViewOptions.ShowRepairBackground.ToString().ToUpper());
			XMLHelper.AddChildElement2XmlElement(ref prefRoot00, "WorkOrderClosingRequirments", ServiceReportViewOptions.ShowWorkOrderClosing.ToString().ToUpper());
			XMLHelper.AddChildElement2XmlElement(ref prefRoot00, "AdditionalOpportunites", ServiceReportViewOptions.ShowAdditionalOpportunities.ToString().ToUpper());
			XMLHelper.AddChildElement2XmlElement(ref prefRoot00, "Parts", ServiceReportViewOptions.ShowParts.ToString().ToUpper());
			XMLHelper.AddChildElement2XmlElement(ref prefRoot00, "ApplicationData", ServiceReportViewOptions.ShowApplicationData.ToString().ToUpper());
            XMLHelper.AddChildElement2XmlElement(ref prefRoot00, "Attachments", ServiceReportViewOptions.ShowAttachments.ToString().ToUpper());

			XmlElement prefRoot01 = XMLHelper.AddElement2XmlDocumentElement(ref doc, "CustomerReport");
			XMLHelper.AddChildElement2XmlElement(ref prefRoot01, "ReportHeader", CustomerReportViewOptions.ShowReportHeader.ToString().ToUpper());
			XMLHelper.AddChildElement2XmlElement(ref prefRoot01, "Truck", CustomerReportViewOptions.ShowTruck.ToString().ToUpper());
			XMLHelper.AddChildElement2XmlElement(ref prefRoot01, "SegmentInfo", CustomerReportViewOptions.ShowSegmentInfo.ToString().ToUpper());
			XMLHelper.AddChildElement2XmlElement(ref prefRoot01, "PartCausingFailure", CustomerReportViewOptions.ShowPartsCausingFailure.ToString().ToUpper());
			XMLHelper.AddChildElement2XmlElement(ref prefRoot01, "Labor", CustomerReportViewOptions.ShowLabor.ToString().ToUpper());
			XMLHelper.AddChildElement2XmlElement(ref prefRoot01, "LaborInOutTime", CustomerReportViewOptions.ShowLaborInOut.ToString().ToUpper());
			XMLHelper.AddChildElement2XmlElement(ref prefRoot01, "MiscCosts", CustomerReportViewOptions.ShowMiscCosts.ToString().ToUpper());
			XMLHelper.AddChildElement2XmlElement(ref prefRoot01, "Mileage", CustomerReportViewOptions.ShowMileage.ToString().ToUpper());
			XMLHelper.AddChildElement2XmlElement(ref prefRoot01, "RepairBackground", CustomerReportViewOptions.ShowRepairBackground.ToString().ToUpper());
			XMLHelper.AddChildElement2XmlElement(ref prefRoot01, "WorkOrderClosingRequirments", CustomerReportViewOptions.ShowWorkOrderClosing.ToString().ToUpper());
			XMLHelper.AddChildElement2XmlElement(ref prefRoot01, "AdditionalOpportunites", CustomerReportViewOptions.ShowAdditionalOpportunities.ToString().ToUpper());
			XMLHelper.AddChildElement2XmlElement(ref prefRoot01, "Parts", CustomerReportViewOptions.ShowParts.ToString().ToUpper());
			XMLHelper.AddChildElement2XmlElement(ref prefRoot01, "ApplicationData", CustomerReportViewOptions.ShowApplicationData.ToString().ToUpper());
            XMLHelper.AddChildElement2XmlElement(ref prefRoot01, "Attachments", CustomerReportViewOptions.ShowAttachments.ToString().ToUpper());

			// ReadPreferenceXML reads ReportTitle and Language without checking for null, so
			// loading throws if either element is left out of this document.
			XmlElement prefRoot1 = XMLHelper.AddElement2XmlDocumentElement(ref doc, "ReportTitle");
			XMLHelper.AddChildElement2XmlElement(ref prefRoot1, "TitleName", CustomerReportTitle);

			XmlElement prefRoot2 = XMLHelper.AddElement2XmlDocumentElement(ref doc, "Language");
			// ReadPreferenceXML reads PrintLanguage only when Language has more than one child, so
			// PrintLanguage must sit beside BaseLanguage.
			XMLHelper.AddChildElement2XmlElement(ref prefRoot2, "BaseLanguage", ReportLanguage);
			XMLHelper.AddChildElement2XmlElement(ref prefRoot2, "PrintLanguage", PrintLanguage);

			XmlElement prefRoot3 = XMLHelper.AddElement2XmlDocumentElement(ref doc, "DefaultSaveLoc");
			XMLHelper.AddChildElement2XmlElement(ref prefRoot3, "UseDefaultSaveLoc", UseDefaultSaveLocation.ToString().ToUpper());
			XMLHelper.AddChildElement2XmlElement(ref prefRoot3, "DefaultSavePath", DefaultSaveLocation);
			XMLHelper.AddChildElement2XmlElement(ref prefRoot3, "UseDefaultExportLoc", UseDefaultExportLocation.ToString().ToUpper());
			XMLHelper.AddChildElement2XmlElement(ref prefRoot3, "DefaultExportPath", DefaultExportLocation);

			XmlElement prefRoot4 = XMLHelper.AddElement2XmlDocumentElement(ref doc, "DefaultSegment");
			// Written through the getter, so the file stores the validated number, or "01" when
			// validation leaves an empty string.
			XMLHelper.AddChildElement2XmlElement(ref prefRoot4, "SegmentNumber", DefaultSegmentNumber);
			XMLHelper.AddChildElement2XmlElement(ref prefRoot4, "SegmentName", DefaultSegmentName);

			XmlElement prefRoot5 = XMLHelper.AddElement2XmlDocumentElement(ref doc, "UserInfo");
			XMLHelper.AddChildElement2XmlElement(ref prefRoot5, "EmployeeID", DefaultEmployeeID);
			XMLHelper.AddChildElement2XmlElement(ref prefRoot5, "DealerCode", DefaultDealerCode);

            XmlElement prefRoot6 = XMLHelper.AddElement2XmlDocumentElement(ref doc, "HeaderInfo");
            XMLHelper.AddChildElement2XmlElement(ref prefRoot6, "ImportSIS", ImportSISHeaderInfo.ToString().ToUpper());


			//save to file
 			string strPath = RegHelper.GetUserPreferencesFolder();
			// Creates the preferences folder on the first save, because StreamWriter throws
			// DirectoryNotFoundException when the target folder does not exist.
			if(!Directory.Exists(strPath))
				Directory.CreateDirectory(strPath);

			// the file of the execution mode the report runs in
			string strPrefFileName = RegHelper.GetUserPreferenceFileName(ExecutionMode);
			// The single-argument StreamWriter constructor replaces an existing file rather than
			// appending to it.
			StreamWriter strWri = new StreamWriter(strPrefFileName);
			strWri.Write(doc.OuterXml);
			strWri.Flush();
			strWri.Close();
		}
		

		/// <summary>
		/// Resets every stored preference except CustomerReportTitle and CurrentView, and always
		/// returns true. The service report shows every section, while the customer report shows
		/// only five: header, misc costs, mileage, repair background and attachments. Fields are
		/// set directly rather than through the properties, so the segment number is stored raw.
		/// </summary>
		public bool SetDefaultPreferences() 
		{
			m_objServiceReportOptions.m_blnShowReportHeader = true;
			m_objServiceReportOptions.m_blnShowTruck = true;
			m_objServiceReportOptions.m_blnShowSegmentInfo = true;
			m_objServiceReportOptions.m_blnShowPartsCausingFailure = true;
			m_objServiceReportOptions.m_blnShowLabor = true;
			m_objServiceReportOptions.m_blnShowLaborInOut = true;
			m_objServiceReportOptions.m_blnShowMiscCosts = true;
			m_objServiceReportOptions.m_blnShowMileage = true;
			m_objServiceReportOptions.m_blnShowRepairBackground = true;
			m_objServiceReportOptions.m_blnShowWorkOrderClosing = true;
			m_objServiceReportOptions.m_blnShowAdditionalOpportunities = true;
			m_objServiceReportOptions.m_blnShowParts = true;
			m_objServiceReportOptions.m_blnShowApplicationData = true;
            m_objServiceReportOptions.m_blnShowAttachments = true;

		    	
		    m_objCustomerReportOptions.m_blnShowReportHeader = true;
			m_objCustomerReportOptions.m_blnShowTruck = false;
			m_objCustomerReportOptions.m_blnShowSegmentInfo = false;
			m_objCustomerReportOptions.m_blnShowPartsCausingFailure = false;
			m_objCustomerReportOptions.m_blnShowLabor = false;
			m_objCustomerReportOptions.m_blnShowLaborInOut = false;
			m_objCustomerReportOptions.m_blnShowMiscCosts = true;
			m_objCustomerReportOptions.m_blnShowMileage = true;
			m_objCustomerReportOptions.m_blnShowRepairBackground = true;
			m_objCustomerReportOptions.m_blnShowWorkOrderClosing = false;
			m_objCustomerReportOptions.m_blnShowAdditionalOpportunities = false;
			m_objCustomerReportOptions.m_blnShowParts = false;
			m_objCustomerReportOptions.m_blnShowApplicationData = false;
            m_objCustomerReportOptions.m_blnShowAttachments = true;

            useDefaultSaveLocation = false;
			defaultSaveLocation = String.Empty;
			useDefaultExportLocation = false;
			defaultExportLocation = String.Empty;
			m_strDefaultSegmentNumber = "01";
			m_strDefaultSegmentName = "";
			// All three languages start as the OS UI language if a label file exists for it, and
			// otherwise as the fixed fallback code. GetCurrentOSLanguageSupported runs once per
			// field, so the file check is repeated three times.
			m_strPrintLanguage = GetCurrentOSLanguageSupported();
			m_strSTWLanguage = GetCurrentOSLanguageSupported();
			m_strReportLanguage = GetCurrentOSLanguageSupported();

			defaultEmployeeID = String.Empty;
			defaultDealerCode = String.Empty;

            // Unlike the location flags, ImportSIS defaults to on. ReadPreferenceXML uses the same
            // default when the element is missing.
            importSISHeaderInfo = true;
			return true;
		}
		
		/// <summary>
		/// Takes the calling thread's UI culture, replaces a specific culture with its neutral
		/// parent, and formats the LCID as four uppercase hex digits. For example, de-DE becomes
		/// its parent de, whose LCID 7 formats as "0007". A culture that is already neutral is used
		/// as it is.
		/// </summary>
		public string GetCurrentOSLanguage() 
		{
			System.Globalization.CultureInfo cul = System.Threading.Thread.CurrentThread.CurrentUICulture;
			if (!cul.IsNeutralCulture)
				cul = cul.Parent;
			return cul.LCID.ToString("X4");
			
		}
		
		/// <summary>
		/// Returns the OS language code only when LanguageManager.GetLabelFileName names an
		/// existing file for it. Otherwise it returns the fixed code "0009", the same fallback
		/// ReadPreferenceXML uses.
		/// </summary>
		public string GetCurrentOSLanguageSupported() 
		{
			string strReturn = GetCurrentOSLanguage();
			string labelFileName = LanguageManager.GetLabelFileName(strReturn);
			
			if (File.Exists(labelFileName))
				return strReturn;

			return "0009";

		}



		/// <summary>
		/// Applies defaults first, so a missing file leaves every default in place. If the file
		/// exists but fails to load, the failure is logged and replaced by a generic exception,
		/// with the cause kept only in the log. The ServiceReport, CustomerReport, ReportTitle and
		/// Language elements are required, and if one is missing the read throws after the earlier
		/// fields have already been overwritten.
		/// </summary>
		public void ReadPreferenceXML(string prefXMLFile)
		{
			SetDefaultPreferences();
			
			XmlDocument doc = new XmlDocument();
			if (!File.Exists(prefXMLFile)) 
				return;

			try 
			{
				doc.Load(prefXMLFile);
			} 
			catch (Exception ex) 
			{
				ExceptionWriter.WriteToDBLog(4005, 3008, MethodBase.GetCurrentMethod().Name, ex.Message);
				throw new Exception("Can not read preferences");
			}

			XmlNode rootSR = doc.DocumentElement.SelectSingleNode("ServiceReport");
			XmlNode rootCR = doc.DocumentElement.SelectSingleNode("CustomerReport");
			XmlNode root1  = doc.DocumentElement.SelectSingleNode("ReportTitle");
			XmlNode root2 = doc.DocumentElement.SelectSingleNode("Language");
			
			// Each set is filled in place, so if an option element is missing the read stops with
			// an exception partway through.
			SetViewOptions(ref m_objServiceReportOptions, rootSR);
			SetViewOptions(ref m_objCustomerReportOptions, rootCR);
			// Both the STW language and the report language come from BaseLanguage, because
			// SavePreferencesToFile stores only one language there.
			this.m_strSTWLanguage = root2.SelectSingleNode("BaseLanguage").InnerText;
			m_strReportLanguage = root2.SelectSingleNode("BaseLanguage").InnerText;

			// A file whose Language element holds only BaseLanguage keeps the PrintLanguage
			// default set by SetDefaultPreferences.
			if (root2.ChildNodes.Count > 1) 
			{
				m_strPrintLanguage = root2.SelectSingleNode("PrintLanguage").InnerText;
			}

			// Each language read from the file is kept only if its label file exists; otherwise it
			// falls back to "0009". For example, a stored "0007" with no label file is replaced by
			// "0009".
			string labelFileName = LanguageManager.GetLabelFileName(m_strSTWLanguage);
			if (!File.Exists(labelFileName))
				m_strSTWLanguage = "0009";

			labelFileName = LanguageManager.GetLabelFileName(m_strReportLanguage);
			if (!File.Exists(labelFileName))
				m_strReportLanguage = "0009";

			labelFileName = LanguageManager.GetLabelFileName(m_strPrintLanguage);
			if (!File.Exists(labelFileName))
				m_strPrintLanguage = "0009";

			m_strCustomerReportTitle = root1.SelectSingleNode("TitleName").InnerText;

			// From here on every element is optional. A missing element gets the same value
			// SetDefaultPreferences sets, except SegmentNumber, which becomes empty; the
			// DefaultSegmentNumber getter then returns "01" whenever validation leaves an empty
			// string.
			XmlNode defaultSegmentNumberNode = doc.DocumentElement.SelectSingleNode("DefaultSegment/SegmentNumber");
			if (defaultSegmentNumberNode != null)
			{
				m_strDefaultSegmentNumber = defaultSegmentNumberNode.InnerText;
			}
			else
			{
				m_strDefaultSegmentNumber = String.Empty;
			}

			XmlNode defaultSegmentNameNode = doc.DocumentElement.SelectSingleNode("DefaultSegment/SegmentName");
			if (defaultSegmentNameNode != null)
			{
				m_strDefaultSegmentName = defaultSegmentNameNode.InnerText;
			}
			else
			{
				m_strDefaultSegmentName = String.Empty;
			}

			XmlNode node = doc.DocumentElement.SelectSingleNode("DefaultSaveLoc/DefaultSavePath");
			if (node != null)
			{
				defaultSaveLocation = node.InnerText;
			}
			else
			{
				defaultSaveLocation = String.Empty;
			}

			XmlNode node1 = doc.DocumentElement.SelectSingleNode("DefaultSaveLoc/DefaultExportPath");
			if (node1 != null)
			{
				defaultExportLocation = node1.InnerText;
			}
			else
			{
				defaultExportLocation = String.Empty;
			}

			XmlNode node2 = doc.DocumentElement.SelectSingleNode("DefaultSaveLoc/UseDefaultSaveLoc");
			if (node2 != null)
			{
				// Convert.ToBoolean accepts "TRUE" or "FALSE" in any case. Other text, or an empty
				// element, throws a FormatException that is not caught here.
				useDefaultSaveLocation = Convert.ToBoolean(node2.InnerText);
			}
			else
			{
				useDefaultSaveLocation = false;
			}

			XmlNode node3 = doc.DocumentElement.SelectSingleNode("DefaultSaveLoc/UseDefaultExportLoc");
			if (node3 != null)
			{
				useDefaultExportLocation = Convert.ToBoolean(node3.InnerText);
			}
			else
			{
				useDefaultExportLocation = false;
			}



			XmlNode node10 = doc.DocumentElement.SelectSingleNode("UserInfo/EmployeeID");
			if (node10 != null)
			{
				defaultEmployeeID = node10.InnerText;
			}
			else
			{
				defaultEmployeeID = String.Empty;
			}

			XmlNode node11 = doc.DocumentElement.SelectSingleNode("UserInfo/DealerCode");
			if (node11 != null)
			{
				defaultDealerCode = node11.InnerText;
			}
			else
			{
				defaultDealerCode = String.Empty;
			}

		    XmlNode node12 = doc.DocumentElement.SelectSingleNode("HeaderInfo/ImportSIS");
		    if (node12 != null)
		    {
		        importSISHeaderInfo = Convert.ToBoolean(node12.InnerText);
		    }
		    else
		    {
		        importSISHeaderInfo = true;
		    }
		}

		/// <summary>
		/// Reads all fourteen flags by tag name, taking the first match at any depth below the
		/// given element. If the element is null, the first lookup throws. If a tag is missing, the
		/// [0] indexer returns null and reading .InnerText throws. No flag has a default of its own
		/// here.
		/// </summary>
		private void SetViewOptions(ref ViewOptions viewOption, XmlNode OptionElement)
		{
			XmlElement prefRootElement = (XmlElement)OptionElement;
			viewOption.m_blnShowAdditionalOpportunities = Convert.ToBoolean(prefRootElement.GetElementsByTagName("AdditionalOpportunites")[0].InnerText);
			viewOption.m_blnShowApplicationData = Convert.ToBoolean(prefRootElement.GetElementsByTagName("ApplicationData")[0].InnerText);
			viewOption.m_blnShowLabor = Convert.ToBoolean(prefRootElement.GetElementsByTagName("Labor")[0].InnerText);
			viewOption.m_blnShowLaborInOut = Convert.ToBoolean(prefRootElement.GetElementsByTagName("LaborInOutTime")[0].InnerText);
			viewOption.m_blnShowMiscCosts = Convert.ToBoolean(prefRootElement.GetElementsByTagName("MiscCosts")[0].InnerText);
			viewOption.m_blnShowMileage = Convert.ToBoolean(prefRootElement.GetElementsByTagName("Mileage")[0].InnerText);
			viewOption.m_blnShowParts = Convert.ToBoolean(prefRootElement.GetElementsByTagName("Parts")[0].InnerText);
			viewOption.m_blnShowPartsCausingFailure = Convert.ToBoolean(prefRootElement.GetElementsByTagName("PartCausingFailure")[0].InnerText);
			viewOption.m_blnShowRepairBackground = Convert.ToBoolean(prefRootElement.GetElementsByTagName("RepairBackground")[0].InnerText);
			viewOption.m_blnShowSegmentInfo = Convert.ToBoolean(prefRootElement.GetElementsByTagName("SegmentInfo")[0].InnerText);
			viewOption.m_blnShowReportHeader = Convert.ToBoolean(prefRootElement.GetElementsByTagName("ReportHeader")[0].InnerText);
			viewOption.m_blnShowTruck = Convert.ToBoolean(prefRootElement.GetElementsByTagName("Truck")[0].InnerText);
            viewOption.m_blnShowAttachments = Convert.ToBoolean(prefRootElement.GetElementsByTagName("Attachments")[0].InnerText);
			viewOption.m_blnShowWorkOrderClosing = Convert.ToBoolean(prefRootElement.GetElementsByTagName("WorkOrderClosingRequirments")[0].InnerText);
		}




	
		/// <summary>
		/// Builds a one-column table with a row for every LaborCode element anywhere in the file,
		/// in document order. Duplicates are kept because the table has no key. A missing file
		/// gives an empty table; any other failure, such as malformed XML, is logged and rethrown.
		/// </summary>
		public DataTable GetLaborCodeTable() 
		{
			string strLaborCodesFile = "";
			strLaborCodesFile = RegHelper.GetLaborCodeFileName();
			try 
			{
				DataTable dtLaborCodeTable = new DataTable(DT_LABORCODE);
				dtLaborCodeTable.Columns.Add(TC_LABOR_CODE, typeof(string));
				XmlDocument xmlDocFlagCodes = new XmlDocument();

				try 
				{
					xmlDocFlagCodes.Load(strLaborCodesFile);
					XmlNodeList laborCodeList = xmlDocFlagCodes.GetElementsByTagName(TC_LABOR_CODE);
					foreach (XmlNode flagEntry in laborCodeList) 
					{
						dtLaborCodeTable.Rows.Add(new object[] {flagEntry.InnerText});
					}
				} 
				catch (FileNotFoundException) 
				{
				}
				return dtLaborCodeTable;
			} 
			catch (Exception ex) 
			{
				ExceptionWriter.WriteToDBLog(4005, 3008, MethodBase.GetCurrentMethod().Name, ex.Message);
				throw ex;
			}
		}

		/// <summary>
		/// Rewrites the whole labor code file from the table: an STWServiceReport root, one
		/// LaborCodes element, and one LaborCode child per row. Deleted rows are skipped because
		/// reading their current values throws DeletedRowInaccessibleException. A null table leaves
		/// the file untouched. The method returns true either way, and write errors propagate to
		/// the caller.
		/// </summary>
		public bool SaveLaborCodesToFile(DataTable codesTable) 
		{
			string strLaborCodeFile ="";
			strLaborCodeFile = RegHelper.GetLaborCodeFileName();
			if (codesTable != null) 
			{
				XmlDocument doc = new XmlDocument();
				XMLHelper.AddDocumentElement2XmlDoc(ref doc, "STWServiceReport");
				XmlElement prefRoot = XMLHelper.AddElement2XmlDocumentElement(ref doc, "LaborCodes");

				foreach (DataRow row in codesTable.Rows) 
				{
					if (row.RowState != DataRowState.Deleted) 
					{
						string strLaborCode = row[TC_LABOR_CODE].ToString();
						XMLHelper.AddChildElement2XmlElement(ref prefRoot, TC_LABOR_CODE, strLaborCode);
					}
				}
				// Passing append: false replaces the file's previous content.
				using ( StreamWriter wr = new StreamWriter(strLaborCodeFile, false)) 
				{
					wr.Write(doc.OuterXml);
					wr.Close();
				}
			}
			return true;
		}


		//Charge Codes code
		public DataTable GetChargeCodeTable() 
		{
			// Follows the labor code scheme: every ChargeCode element becomes a row of a
			// one-column table, a missing file gives an empty table, and other load errors are
			// logged and rethrown.
			string strChargeCodesFile = "";
			strChargeCodesFile = RegHelper.GetChargeCodeFileName();
			try 
			{
				DataTable dtChargeCodeTable = new DataTable(DT_CHARGECODE);
				dtChargeCodeTable.Columns.Add(TC_CHARGE_CODE, typeof(string));
				XmlDocument xmlDocFlagCodes = new XmlDocument();

				try 
				{
					xmlDocFlagCodes.Load(strChargeCodesFile);
					XmlNodeList chargeCodeList = xmlDocFlagCodes.GetElementsByTagName(TC_CHARGE_CODE);
					foreach (XmlNode flagEntry in chargeCodeList) 
					{
						dtChargeCodeTable.Rows.Add(new object[] {flagEntry.InnerText});
					}
				} 
				catch (FileNotFoundException) 
				{
				}
				return dtChargeCodeTable;
			} 
			catch (Exception ex) 
			{
				ExceptionWriter.WriteToDBLog(4005, 3008, MethodBase.GetCurrentMethod().Name, ex.Message);
				throw ex;
			}
		}

		/// <summary>
		/// Mirrors SaveLaborCodesToFile for the ChargeCodes list: it overwrites the file, leaves
		/// out Deleted rows, and does nothing for a null table.
		/// </summary>
		public bool SaveChargeCodesToFile(DataTable codesTable) 
		{
			string strChargeCodeFile ="";
			strChargeCodeFile = RegHelper.GetChargeCodeFileName();
			if (codesTable != null) 
			{
				XmlDocument doc = new XmlDocument();
				XMLHelper.AddDocumentElement2XmlDoc(ref doc, "STWServiceReport");
				XmlElement prefRoot = XMLHelper.AddElement2XmlDocumentElement(ref doc, "ChargeCodes");

				foreach (DataRow row in codesTable.Rows) 
				{
					if (row.RowState != DataRowState.Deleted) 
					{
						string strChargeCode = row[TC_CHARGE_CODE].ToString();
						XMLHelper.AddChildElement2XmlElement(ref prefRoot, TC_CHARGE_CODE, strChargeCode);
					}
				}
				using ( StreamWriter wr = new StreamWriter(strChargeCodeFile, false)) 
				{
					wr.Write(doc.OuterXml);
					wr.Close();
				}
			}
			return true;
		}

		/// <summary>
		/// Builds a table keyed on JobCode, with JobDesc and a JobCodeDesc display column. If
		/// looking up the file name throws FileNotFoundException, that is logged and rethrown
		/// wrapped with ERR_JOBCODE_NF. If the file is missing at load time, an empty table is
		/// returned instead.
		/// </summary>
		public DataTable GetJobCodeTable() 
		{
			string strJobCodeFile = "";
			

			try
			{
				strJobCodeFile = RegHelper.GetJobCodeFileName();
			}
			catch (FileNotFoundException fex)
			{
				ExceptionWriter.WriteToDBLog(4005, 3008, MethodBase.GetCurrentMethod().Name, fex.Message);
				throw new Exception(ERR_JOBCODE_NF, fex);
			}
			
			
			try 
			{
				DataTable dtJobCodeTable = new DataTable(DT_JOBCODE);
				DataColumn[] primaryKeyColumns = new DataColumn[1];

				DataColumn jobCodeColumn = new DataColumn(TC_JOB_CODE, typeof(string));
				dtJobCodeTable.Columns.Add(jobCodeColumn);
				primaryKeyColumns[0] = jobCodeColumn;

				DataColumn jobDescColumn = new DataColumn(TC_JOB_DESC, typeof(string));
				dtJobCodeTable.Columns.Add(jobDescColumn);

				DataColumn jobCodeDescColumn = new DataColumn(TC_JOB_CODEDESC, typeof(string));
				dtJobCodeTable.Columns.Add(jobCodeDescColumn);

				// The key lets Rows.Find skip repeated codes below, so when a code appears twice
				// the first occurrence wins.
				dtJobCodeTable.PrimaryKey = primaryKeyColumns;

				XmlDocument xmlDocFlagCodes = new XmlDocument();

				try 
				{
					xmlDocFlagCodes.Load(strJobCodeFile);
					XmlNodeList jobCodeList = xmlDocFlagCodes.GetElementsByTagName(TC_JOB_CODE);
					foreach (XmlNode codeEntry in jobCodeList) 
					{
						if (dtJobCodeTable.Rows.Find(codeEntry.InnerText) == null)
						{
							DataRow newJCRow = dtJobCodeTable.NewRow();
							newJCRow[TC_JOB_CODE] = codeEntry.InnerText;
							// The description is taken from the element right after JobCode, the
							// order SaveJobCodesToFile and AddJobCode write. If nothing follows,
							// NextSibling is null and the whole load fails through the outer
							// catch.
							newJCRow[TC_JOB_DESC] = codeEntry.NextSibling.InnerText;
							// Entries with an empty code are dropped. The display text joins code
							// and description with a hyphen: code "A12" with description "Brakes"
							// gives "A12-Brakes".
							if (newJCRow[TC_JOB_CODE].ToString() != "")
							{
								newJCRow[TC_JOB_CODEDESC] = newJCRow[TC_JOB_CODE] + "-" + newJCRow[TC_JOB_DESC];
								dtJobCodeTable.Rows.Add(newJCRow);
							}
						}
					}
				} 
				catch (FileNotFoundException) 
				{
				}
			
				return dtJobCodeTable;
			} 
			catch (Exception ex) 
			{
				ExceptionWriter.WriteToDBLog(4005, 3008, MethodBase.GetCurrentMethod().Name, ex.Message);
				throw ex;
			}
		}

		/// <summary>
		/// Looks up strJobCode in the job code file and returns its stored description; if the code
		/// is new, it stores the pair and returns strJobDesc. An empty code returns strJobDesc
		/// without touching the file. Any exception is logged and also answered with strJobDesc, so
		/// the return value is the same whether or not the pair was saved.
		/// </summary>
		public string AddJobCode(string strJobCode, string strJobDesc) 
		{
			if (strJobCode == "")
				return strJobDesc;

			string strJobCodeFile = "";
			
			strJobCodeFile = RegHelper.GetJobCodeFileName();
			try 
			{
				DataSet dsWorkOrder = new DataSet();

				try 
				{
					dsWorkOrder.ReadXml(strJobCodeFile);
				}
				catch (FileNotFoundException)
				{

				}
				DataTable dtJobCode = null;
				// DataSet.ReadXml infers a table from the repeated Job elements. No table means
				// the file was missing or held no Job entries.
				dtJobCode = dsWorkOrder.Tables[TC_JOB];

				if (dtJobCode == null)
				{
					// Seeds a file holding only the new pair. SecurityElement.Escape turns
					// characters such as < and & into entities, so the hand-built string stays
					// well-formed XML.
					string jobCodeXML =
						"<STWServiceReport><" + TC_JOB + "><" + TC_JOB_CODE + ">" + SecurityElement.Escape(strJobCode) +
						"</" + TC_JOB_CODE + "><" + TC_JOB_DESC + ">" + SecurityElement.Escape(strJobDesc) + "</" + TC_JOB_DESC + "></" + TC_JOB +
						"></STWServiceReport>";
					using (StreamWriter wr = new StreamWriter(strJobCodeFile, false)) 
					{
						wr.Write(jobCodeXML);
						wr.Close();
					}
				}
				// The file is always read again, so a freshly seeded file and an existing one take
				// the same path. In the seeded case the lookup below finds the code and returns
				// its description.
				dsWorkOrder = new DataSet();

				dsWorkOrder.ReadXml(strJobCodeFile);

				dtJobCode = dsWorkOrder.Tables[TC_JOB];
				DataRow keyRow = null;
				// The key is set after loading. If the file already holds the same code twice,
				// setting it throws, and the catch answers with strJobDesc.
				dtJobCode.PrimaryKey = new DataColumn[] { dtJobCode.Columns[TC_JOB_CODE] };
				if (dtJobCode.Rows.Find(strJobCode) != null)
				{
					keyRow = dtJobCode.Rows.Find(strJobCode);
					// An existing code keeps its stored description and the passed one is ignored.
					// Concatenating with "" turns a DBNull description into an empty string.
					return "" + keyRow[TC_JOB_DESC];
				}
				else
				{
					keyRow = dtJobCode.NewRow();
					keyRow[TC_JOB_CODE] = strJobCode;
					keyRow[TC_JOB_DESC] = strJobDesc;
					dtJobCode.Rows.Add(keyRow);
					// DataSet.GetXml writes the whole set, so every existing entry is rewritten
					// along with the new one.
					using (StreamWriter wr = new StreamWriter(strJobCodeFile, false))
					{
						wr.Write(dsWorkOrder.GetXml());
						wr.Close();
					}
					return strJobDesc;
				}
			} 
			catch (Exception ex) 
			{
				ExceptionWriter.WriteToDBLog(4005, 3008, MethodBase.GetCurrentMethod().Name, ex.Message);
				return strJobDesc;
			}
		}

		/// <summary>
		/// Writes one Job element per row that is not Deleted, with JobCode before JobDesc, the
		/// order GetJobCodeTable relies on through NextSibling. JobCodeDesc is not stored because
		/// it is rebuilt on load. A null table leaves the file untouched, and the method always
		/// returns true.
		/// </summary>
		public bool SaveJobCodesToFile(DataTable codesTable) 
		{
			string strJobCodeFile ="";

			strJobCodeFile = RegHelper.GetJobCodeFileName();
			if (codesTable != null) 
			{
				XmlDocument doc = new XmlDocument();
				XMLHelper.AddDocumentElement2XmlDoc(ref doc, "STWServiceReport");
				foreach (DataRow row in codesTable.Rows) 
				{
					if (row.RowState != DataRowState.Deleted) 
					{
						string strJobCode = row[TC_JOB_CODE].ToString();
						string strJobDesc = row[TC_JOB_DESC].ToString();
						XmlElement prefRoot = XMLHelper.AddElement2XmlDocumentElement(ref doc, TC_JOB);
						XMLHelper.AddChildElement2XmlElement(ref prefRoot, TC_JOB_CODE, strJobCode);
						XMLHelper.AddChildElement2XmlElement(ref prefRoot, TC_JOB_DESC, strJobDesc);
					}
				}
				using ( StreamWriter wr = new StreamWriter(strJobCodeFile, false)) 
				{
					wr.Write(doc.OuterXml);
					wr.Close();
				}
			}
			return true;
		}



		/// <summary>
		/// Works like GetJobCodeTable for component codes, with one difference. A
		/// FileNotFoundException from the name lookup is only logged as information, the name stays
		/// empty, and an empty keyed table is returned instead of an error.
		/// </summary>
		public DataTable GetComponentCodeTable() 
		{
			string strCompCodeFile = "";
			try
			{
				strCompCodeFile = RegHelper.GetComponentCodeFileName();
			}
			catch(FileNotFoundException)
			{
				ExceptionWriter.WriteInfoToDBLog(4005, "Component codes file does not exist");
			}
			try 
			{
				DataTable dtCompCodeTable = new DataTable(DT_COMPONENTCODE);
				DataColumn[] primaryKeyColumns = new DataColumn[1];

				DataColumn compCodeColumn = new DataColumn(TC_COMPONENT_CODE, typeof(string));
				dtCompCodeTable.Columns.Add(compCodeColumn);
				primaryKeyColumns[0] = compCodeColumn;

				DataColumn compDescColumn = new DataColumn(TC_COMPONENT_DESC, typeof(string));
				dtCompCodeTable.Columns.Add(compDescColumn);

				DataColumn compCodeDescColumn = new DataColumn(TC_COMPONENT_CODEDESC, typeof(string));
				dtCompCodeTable.Columns.Add(compCodeDescColumn);

				dtCompCodeTable.PrimaryKey = primaryKeyColumns;
				XmlDocument xmlDocFlagCodes = new XmlDocument();
				// Also handles the lookup failure above, which leaves the file name empty.
				if (strCompCodeFile == "")
					return dtCompCodeTable;
				try 
				{
					xmlDocFlagCodes.Load(strCompCodeFile);
					XmlNodeList compCodeList = xmlDocFlagCodes.GetElementsByTagName(TC_COMPONENT_CODE);
					foreach (XmlNode codeEntry in compCodeList) 
					{
						if (dtCompCodeTable.Rows.Find(codeEntry.InnerText) == null)
						{
							DataRow newJCRow = dtCompCodeTable.NewRow();
							newJCRow[TC_COMPONENT_CODE] = codeEntry.InnerText;
							// Relies on ComponentDesc coming directly after ComponentCode, the
							// order SaveComponentCodesToFile writes.
							newJCRow[TC_COMPONENT_DESC] = codeEntry.NextSibling.InnerText;
						if (newJCRow[TC_COMPONENT_CODE].ToString() != "")
							{
								newJCRow[TC_COMPONENT_CODEDESC] = newJCRow[TC_COMPONENT_CODE] + "-" + newJCRow[TC_COMPONENT_DESC];
								dtCompCodeTable.Rows.Add(newJCRow);
							}
						}
					}
				} 
				catch (FileNotFoundException) 
				{
				}
				
				return dtCompCodeTable;
			} 
			catch (Exception ex) 
			{
				ExceptionWriter.WriteToDBLog(4005, 3008, MethodBase.GetCurrentMethod().Name, ex.Message);
				throw ex;
			}
		}

		/// <summary>
		/// Follows the same rules as AddJobCode: an empty code returns the description untouched, a
		/// known code returns its stored description, a new code is appended and the file
		/// rewritten, and any failure is logged and returns strComponentDesc. Unlike in
		/// GetComponentCodeTable, a failing file name lookup propagates to the caller, because it
		/// sits outside the try.
		/// </summary>
		public string AddComponentCode(string strComponentCode, string strComponentDesc) 
		{
			if (strComponentCode == "")
				return strComponentDesc;

			string strComponentCodeFile = "";
			
			strComponentCodeFile = RegHelper.GetComponentCodeFileName();
			try 
			{
				DataSet dsWorkOrder = new DataSet();

				try 
				{
					dsWorkOrder.ReadXml(strComponentCodeFile);
				}
				catch (FileNotFoundException)
				{

				}
				DataTable dtComponentCode = null;
				dtComponentCode = dsWorkOrder.Tables[TC_COMPONENT];

				// Seeds the file with this single pair when no Component table could be read.
				if (dtComponentCode == null)
				{
					string componentCodeXML =
						"<STWServiceReport><" + TC_COMPONENT + "><" + TC_COMPONENT_CODE + ">" + SecurityElement.Escape(strComponentCode) +
						"</" + TC_COMPONENT_CODE + "><" + TC_COMPONENT_DESC + ">" + SecurityElement.Escape(strComponentDesc) + "</" + TC_COMPONENT_DESC + "></" + TC_COMPONENT +
						"></STWServiceReport>";
					using (StreamWriter wr = new StreamWriter(strComponentCodeFile, false))
					{
						wr.Write(componentCodeXML);
						wr.Close();
					}
				}

				dsWorkOrder = new DataSet();

				dsWorkOrder.ReadXml(strComponentCodeFile);

				dtComponentCode = dsWorkOrder.Tables[TC_COMPONENT];
				

				DataRow keyRow = null;

				// The key is set after loading so Find can match the code. If the file already
				// holds duplicate codes, setting it throws into the catch below.
				dtComponentCode.PrimaryKey = new DataColumn[]{dtComponentCode.Columns[TC_COMPONENT_CODE]};

				if (dtComponentCode.Rows.Find(strComponentCode) != null)
				{
					keyRow = dtComponentCode.Rows.Find(strComponentCode);
					return "" + keyRow[TC_COMPONENT_DESC];
				}
					
				else
				{
					keyRow = dtComponentCode.NewRow();
					keyRow[TC_COMPONENT_CODE] = strComponentCode;
					keyRow[TC_COMPONENT_DESC] = strComponentDesc;
					dtComponentCode.Rows.Add(keyRow);
					using (StreamWriter wr = new StreamWriter(strComponentCodeFile, false))
					{
						wr.Write(dsWorkOrder.GetXml());
						wr.Close();
					}
					return strComponentDesc;
				}
			} 
			catch (Exception ex) 
			{
				ExceptionWriter.WriteToDBLog(4005, 3008, MethodBase.GetCurrentMethod().Name, ex.Message);
				return strComponentDesc;
			}
		}

		/// <summary>
		/// Writes one Component element per row that is not Deleted, ComponentCode before
		/// ComponentDesc, and replaces the file. ComponentCodeDesc is not saved. A null table
		/// leaves the file untouched.
		/// </summary>
		public bool SaveComponentCodesToFile(DataTable codesTable) 
		{
			string strComponentCodeFile ="";

			strComponentCodeFile = RegHelper.GetComponentCodeFileName();
			if (codesTable != null) 
			{
				XmlDocument doc = new XmlDocument();
				XMLHelper.AddDocumentElement2XmlDoc(ref doc, "STWServiceReport");
				foreach (DataRow row in codesTable.Rows) 
				{
					if (row.RowState != DataRowState.Deleted) 
					{
						string strComponentCode = row[TC_COMPONENT_CODE].ToString();
						string strComponentDesc = row[TC_COMPONENT_DESC].ToString();
						XmlElement prefRoot = XMLHelper.AddElement2XmlDocumentElement(ref doc, TC_COMPONENT);
						XMLHelper.AddChildElement2XmlElement(ref prefRoot, TC_COMPONENT_CODE, strComponentCode);
						XMLHelper.AddChildElement2XmlElement(ref prefRoot, TC_COMPONENT_DESC, strComponentDesc);
					}
				}
				using ( StreamWriter wr = new StreamWriter(strComponentCodeFile, false)) 
				{
					wr.Write(doc.OuterXml);
					wr.Close();
				}
			}
			return true;
		}
	}
}
