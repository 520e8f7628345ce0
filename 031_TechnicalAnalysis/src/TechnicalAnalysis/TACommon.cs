/*
 * Holds application-wide state and helpers as static members: datasets, paths read from the
 * machine registry, the XML settings object and many fixed strings used elsewhere.
 * ReadRegistryKeys is the only instance method, yet it writes only static fields. The help,
 * release-notes, log-retention and dealer-logo helpers build their paths from strLocation,
 * strLogPath, nLogNum and strLogos, so they need ReadRegistryKeys to have run first. The config
 * path is built in a chain: GetCommonPath feeds GetConfigPath, which feeds
 * GetConfigFullyQualifiedName. Several helpers catch exceptions and log them instead of throwing.
 */
using System;
using System.ComponentModel;
using System.Data;
using System.Data.SqlClient;
using System.Diagnostics;
using System.IO;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using XMLSettings;
using Microsoft.Win32;
using TechnicalAnalysis;
using Bellatec.TA.BusinessLayer;
using ExceptionHandler = Bellatec.TA.BusinessLayer.ExceptionHandler;

namespace TechnicalAnalysis
{
	/// <summary>
	/// Summary description for TACommon.
	/// </summary>
	public class TACommon
	{
		public TACommon()
		{
		}
		/// <summary>
		/// The DataSet, flag and string fields below are plain static state shared by every caller.
		/// Nothing in this class resets them, so a value stays until some other code assigns a new
		/// one.
		/// </summary>
		public static DataSet dsTA = null;
		
		public static DataSet dsTABookmark = null;
        public static bool blnNewSessionByUser = false;
        public static bool blnSerialNoMatch = false;
        public static bool blnRetainHistoryData = false;
        public static bool blnProductFamilyMatch = false;
        public static bool blnUseOldFileAsTemplate = false;

		public static DataSet dsParts = null;
		public static DataSet dsInspections = null;
		/// <summary>
		/// These start as empty strings rather than null, so string methods can be called on them
		/// before anything assigns them.
		/// </summary>
		public static string strLastSerialNoDBCall = "";
		public static string strLastSegmentDBCall = "";
		public static string strLastSerialNoPopulate = "";

		public static DataSet dsUnits = null;
				
		public static string strLocation = "";
		public static string strReportXMLLocation = "";
		public static string strLanguageXMLLocation = "";
		public static string strImages = "";
		public static string strAuthoredXMLLocation = "";
		public static string strLastSaveFilePath = "";
		public static string strServiceReport = "";

		public static string strLogPath = "";
		public static string strConfigPath = "";
		public static string strConfigFullName = "";
		/// <summary>
		/// Key path inside the XML settings file. ReadRegistryKeys writes this key only when the
		/// config file does not yet exist. strUnitsXML and strUseLogoXML are sibling keys under the
		/// same parent.
		/// </summary>
		public static string strRegKeyXMLLoc = "xmllocation/path";
		public static string strUnitsXML = "xmllocation/units";
		public static string strUseLogoXML = "xmllocation/logo";
		public static string strUnitsSetting = "";
		public static string strUseLogoSetting = "";
		public static string strMetricUnits = "Metric";
		public static string strUSUnits = "US";
		public static XMLSettings.Settings settings;
		/// <summary>
		/// Filled from the registry value Log_MaxLogNum, or 0 if that value is absent.
		/// CheckLogRetention compares it with a log file's age measured in whole 30-day periods.
		/// </summary>
		public static int nLogNum;
		public static int intProductFamilyOpened = 0;  
		public static string searchFile;
		public static int nProgressResult;
        public static bool blnFromReport = false;
        
		
		/// <summary>
		/// Holds the key opened by ReadRegistryKeys. It stays null if that method has not run or if
		/// the subkey does not exist.
		/// </summary>
		public static RegistryKey regTA = null;
				
		#region Hard coded values
		public static string strAction = "Action";
		public static string strMonitor = "Monitor";
		public static string strNormal = "Normal";
		public static string strResolved = "Resolved";
		/// <summary>
		/// Const fields are copied into every referencing assembly at compile time, so changing one
		/// means rebuilding those callers. The static strings around them can instead be reassigned
		/// at runtime.
		/// </summary>
		public const string strTADealerImage = "Dealer.jpg";
		public const string strTA1 = "TA1";
		public const string strTA2 = "TA2";
		public const string strDI = "Daily";
		public const string strPM = "PM";
		public const string strSSSR = "System Status Summary Report";
		public const string strDIR = "Detailed Inspection Report";
		public const string strDIR_WSAC = "Detailed Inspection Report Without Specs & Comments";
		public const string strAARSR = "Action and Repair Summary Report";
		public const string strAARSR_WSAC = "Action and Repair Summary Report without Specs & Comments";
		public const string strBPIR = "Blank Paper Inspection Report";
		public const int MAX_LEN_CAT = 8;
		public const int MAX_LEN_NONCAT = 20;
		public static string strSysNameOSS = "Overall System Status";
		public static string strBookMark = "BOOKMARK";
		public static string strReportXSl = "Report.xsl";
		public static string strReportSSSR = "SSSR";
		public static string strReportDIR = "DIR";
		public static string strReportBIR = "BIR";
		public static string strReportAARS = "AARS";
		public static string strMainSection = "MainSection";
		public static string strTechTipsSection = "TechTipsSection";
		public static string strDefault = "Default";
		/// <summary>
		/// These single letters match the initials of strNormal, strMonitor, strAction and
		/// strResolved.
		/// </summary>
		public static string strCharN = "N";
		public static string strCharM = "M";
		public static string strCharA = "A";
		public static string strCharR = "R";
		public static string strItemNo = "Item #";
		public static string strAdditComments = "Additional Comments";
		public static string strTechTips = "Tech Tips";
		/// <summary>
		/// ReadRegistryKeys opens this subkey under HKEY_LOCAL_MACHINE. strSTWRegGen is a separate
		/// subkey that this class never reads.
		/// </summary>
		public static string strTARegGen = @"SOFTWARE\Bellatec Inc.\STW\APP_0D\General";
		public static string strSTWRegGen = @"SOFTWARE\ExampleMaker\STW\General";
		public static string strXMLExt = ".xml";
		public static string strTALangPreStr = "TA:";
		public static string strTARegLoc = "Location";
		public static string strTAInspectionXML = "TAInspectionXML"; 
		public static string strTARegLangLoc = "LangXMLLocation";
		public static string strTARegCurLang = "CurrentLanguage";
		/// <summary>
		/// strTALangFilePreStr + "en" + strXMLExt gives "TA_LANG_en.xml", the same value as
		/// strTAEngLangFile.
		/// </summary>
		public static string strTALangFilePreStr = "TA_LANG_"; 
		public static string strFontType = "Arial";
		public static float fFontSizeText = 9;
		public static float fFontSizeHeader = 10;
		public static string strNew = "NEW";
		public static string strOpen = "FILEOPEN";
		public static string strBMopen = "BOOKMARKOPEN";
		public static string strBulletClGif = "bullet_close2.gif";
		public static string strBulletOpGif = "bullet_open2.gif";
		public static string strBulletGif = "bullet.gif";
		public static string strAboutBlank = "about:blank";
		/// <summary>
		/// Formats a byte as two lowercase hex digits; for example, 10 becomes "0a".
		/// </summary>
		public static string strHexFormat = "{0:x2}";
		public static string strEndQuote = "'";
		public static string strPFXMLFile = "ProductFamily.xml";
		public static string strCLSID = "CLSID\\";
		public static string strB = "B";
		public static string strRegKeyCtrl = "Control";
		public static string strRegKeyMS = "MiscStatus";
		public static string strRegValMS = "131457";
		public static string strRegTypeLib = "TypeLib";
		public static string strVersion = "Version";
		/// <summary>
		/// Formatting 1 and 1 with this pattern gives "1.1", which equals strVer1_1.
		/// </summary>
		public static string strVer0_1 = "{0}.{1}";
		public static string strVer0_0 = "0.0";
		public static string strVer1_1 = "1.1";
		public static string strC = "C";
		public static string strAmp = "&";
		/// <summary>
		/// XML-escaped form of strAmp.
		/// </summary>
		public static string strXMlAmp = "&amp;";
		public static string str0 = "0";
		public static string strFromFileopen = "FROM FILEOPEN";
		/// <summary>
		/// Unlike strTANew, this value ends with a tab, so the two strings never compare equal.
		/// </summary>
		public static string strFromNew = "FROM NEW\t";
		public static string strFrombookmarkOpen = "FROM BOOKMARKOPEN";
		public static string strSystemString = "System.String";
		public static string strSystemDecimal = "System.Decimal";
		public static string strSystemDateTime = "System.DateTime";
		public static string strDot = ".";
		public static string strDownArrowGif = "down_arrow.gif";
		public static string strExpanded = "Expanded";
		public static string strRightArrowGif = "right_arrow.gif";
		public static string strCollapsed = "Collapsed";
		public static string strModified = "MODIFIED";
		public static string strXMLFilter = "XML Files|*.xml";
        public static string strSaveIntoXML = "Save into an XML File";
        public static string strEnglish = "en";
		public static string strTA2DefaultVal = "0.00";
		/// <summary>
		/// With this pattern, 1234.5 formats as "1,234.50" and 0 formats as "0.00".
		/// </summary>
		public static string strObsSpecFormat = "###,###0.00";
		public static string strTA2ColsFormat = "#,###0.00";
		/// <summary>
		/// The second section is applied to negative numbers and contains no minus sign, so -1.5
		/// and 1.5 both format as "1.50".
		/// </summary>
		public static string strTolFormat = "###,###0.00;###,###0.00";
		public static string strFontTypeArial = "Arial";
		public static float fFontSize9 = 9;
		public static string strTATechTipsNL = "TA Technical Tips:\n";
		public static string strSISSearchCritNL = "\nSIS Search Criteria:\n";
		public static string strSISSearchManLN = "\nSIS Search Manual:\n";
		public static string strTATechTips = "TA Technical Tips:"; 
		public static string strSISSearchCrit = "SIS Search Criteria:"; 
		public static string strSISSearchMan = "SIS Search Manual:"; 
		public static string strReportXMLFile = "Report.xml";
		
		//Indicates name of the columns from TA database
		public static string strStatus = "Status";
		public static string strDesc = "Description";
		public static string strComments = "Comments";
		public static string strRR = "Repair Recommendation";
		public static string strUnits = "Units";
		public static string strObserv = "Observation";
		public static string strSpec = "Specification";
		/// <summary>
		/// XMLColumnName maps these two display names explicitly. The other display names become
		/// database names by dropping spaces and lowercasing; for example, "Repair Recommendation"
		/// becomes "repairrecommendation".
		/// </summary>
		public static string strPlusTol = "(+) Tolerance";
		public static string strNegTol = "(-) Tolerance";
		public static string strSystemName = "System Name";

		public static string strTempSessionXML = "TempSessionTAData.xml"; 
		public static string strTA1RptHdr = "Visual Inspections"; 
		public static string strTA2RptHdr = "Technical Snapshot"; 
		public static string strDIRptHdr = "Daily Inspections"; 
		public static string strPMRptHdr = "Planned Maintenance"; 
		public static string strTANew = "FROM NEW";
		public static string strTADBLoc = "";
		public static string strTADB = "TA.mdb";
		public static string strBlank = "Blank";
		public static string strNone = "";
		public static string strLogos = "";
		public static string strThemes = "";
		public static string strSTWLogos = "logos";
		public static string strSTWThemes = "themes";
		public static string strDebrandFile = "";
		public static string strDealerLogo = "";
		public static string strCompanyLogo = "";
		public static string strTAEngLangFile = "TA_LANG_en.xml";
		public static string strHTMLFilter = "HTML Files|*.html";
		public static string strManufacturer = "Bellatec Inc.";
		public static string strHours = "Hours";
		public static string strNodeParts = "parts";
		public static string strNodePart = "part";
		public static string strNodePMNotes = "note";
		public static string strNodePMCompCode = "comp-code";
		public static string strNodePMJobCode = "job-code";
		public static string strNodePMModCode = "mod-code";
		public static string strNodePartNo = "part-no";
		public static string strNodePartQty = "part-qty";
		public static string strNodePartDesc = "part-desc";
		public static string strNodePartNotes = "additional-notes";
		public static string strPrefixPartNo = "Part-no: ";
		public static string strPrefixPartQty = "Part-qty: ";
		public static string strPrefixPartDesc = "Part-desc: ";
		public static string strPrefixPartNotes = "Additional-notes: ";
		/// <summary>
		/// Both fields are char values despite the str prefix: one is a pipe separator and the
		/// other is a tab separator.
		/// </summary>
		public static char strSplitCharPipe = '|';
		public static char strSplitChar = '\t';
		public static string strPrefixPMNotes = "Note: ";
		public static string strPrefixPMCompCode = "Comp-code: ";
		public static string strPrefixPMJobCode = "Job-code: ";
		public static string strPrefixPMModCode = "Mod-code: ";
		public static string strUnitsXMLFileName = "Measurement.xml";
		public static string strMiscellaneous = "miscellaneous";
		public static bool blnToZero = false;

		public static string strContentToServiceReport = "";
		public static string strSendFullTAToServRpt = "SendFullTAToServRpt";
		public static string strSendAARSToServRpt = "SendAARSToServRpt";
		#endregion

		/// <summary>
		/// Loads install paths, logging settings and the config file location into the static
		/// fields, then opens the XML settings file. Any exception is logged, and the fields not
		/// yet reached keep their previous values.
		/// </summary>
		public void ReadRegistryKeys()
		{
			try
			{
                ExceptionWriter.WriteToLog(5001, 3007, MethodBase.GetCurrentMethod().Name, "Reading registry entries...");
                // OpenSubKey with a single argument opens the key read-only and returns null when
                // the key is missing. In that case the next line throws, and the catch block logs
                // the error.
                TACommon.regTA = Registry.LocalMachine.OpenSubKey(TACommon.strTARegGen);
                // Convert.ToString(null) returns an empty string and Convert.ToInt32(null) returns
                // 0, so a missing registry value becomes "" or 0 rather than an error.
                TACommon.strLocation = Convert.ToString(TACommon.regTA.GetValue("Location"));
                TACommon.strImages = Convert.ToString(TACommon.regTA.GetValue("Images"));
                TACommon.strLanguageXMLLocation = Convert.ToString(TACommon.regTA.GetValue("LangXMLLocation"));
                TACommon.strTADBLoc = Convert.ToString(TACommon.regTA.GetValue("Database"));
                TACommon.strLogos = Convert.ToString(TACommon.regTA.GetValue("Logos"));
                TACommon.strThemes = Convert.ToString(TACommon.regTA.GetValue("Themes"));
                TACommon.strDebrandFile = Convert.ToString(TACommon.regTA.GetValue("DebrandFile"));
                TACommon.strReportXMLLocation = Convert.ToString(TACommon.regTA.GetValue("TAReportXMLLoc"));
                TACommon.strAuthoredXMLLocation = Convert.ToString(TACommon.regTA.GetValue("AUTHXMLLocation"));
                TACommon.strLogPath = Convert.ToString(TACommon.regTA.GetValue("Log_Location"));
                TACommon.nLogNum = Convert.ToInt32(regTA.GetValue("Log_MaxLogNum"));
                // The config location comes from the common application data folder, not from the
                // registry.
                TACommon.strConfigPath = GetConfigPath();
                TACommon.strConfigFullName = GetConfigFullyQualifiedName();
                // The Settings object is created before the existence check. When TA.XML is
                // absent, the xml location key is seeded with the config folder joined to
                // "TAInspectionXML".
                TACommon.settings = new Settings(strConfigFullName);
                if (!File.Exists(strConfigFullName))
                    TACommon.settings.PutSetting(TACommon.strRegKeyXMLLoc, TACommon.strConfigPath + Path.DirectorySeparatorChar + TACommon.strTAInspectionXML); 
            }
			catch(Exception exp)
            {
                ExceptionWriter.WriteToLog(5001, 3007, MethodBase.GetCurrentMethod().Name, exp.Message);
            }
		}
		/// <summary>
		/// Converts a grid display name to its XML column name. The two tolerance names need
		/// explicit cases because the default rule would turn "(+) Tolerance" into "(+)tolerance"
		/// instead of "positivetolerance".
		/// </summary>
		public static string XMLColumnName(string strDisplayName)
		{
			string strXMLName;

			switch(strDisplayName) 
			{
				case "(+) Tolerance":
					strXMLName = TACommonDBString.strColPlusTol;
					break;

				case "(-) Tolerance":
					strXMLName = TACommonDBString.strColMinusTol;
					break;

				// A null argument reaches this branch, and Replace then throws
				// NullReferenceException.
				default:
					strXMLName = strDisplayName.Replace(" ","").ToLower();
					break;
			}

			return strXMLName;
		}
		/// <summary>
		/// Deletes a file while ignoring IO and permission errors. File.Delete does not throw for a
		/// file that doesn't exist, but other exceptions, such as those for an invalid path, still
		/// reach the caller.
		/// </summary>
		public static void DeleteFile(string strFile)
		{
            try
            {
                File.Delete(strFile);
            }
            catch (IOException)
            {
            }
            catch (UnauthorizedAccessException)
            {
            }
		}
		
		/// <summary>
		/// Opens the compiled help file for the current language, then falls back to the English
		/// file, and finally shows a localized message box if neither exists. For a language code
		/// de, it tries &lt;strLocation&gt;/Help/TAHELP_de.CHM and then
		/// &lt;strLocation&gt;/Help/TAHELP_EN.CHM.
		/// </summary>
		public static void DisplayHelp(int intHelpID)
		{
			try 
			{
				TALanguage taLang = new TALanguage();
				String strHelpFile = strLocation + Path.DirectorySeparatorChar + "Help" + 
									Path.DirectorySeparatorChar + "TAHELP_" + taLang.GetLanguageCode() + ".CHM";
				
				if (File.Exists(strHelpFile) == true) 
				{
                    // A null parent control is passed, so the help window is not tied to any form.
                    Help.ShowHelp(null, strHelpFile);
				}
				else 
				{
                    ExceptionWriter.WriteToLog(2001, 3005, MethodBase.GetCurrentMethod().Name, "Cannot locate help file: " + strHelpFile);
					strHelpFile = strLocation + Path.DirectorySeparatorChar + "Help" + 
								Path.DirectorySeparatorChar + "TAHELP_EN.CHM";
                    ExceptionWriter.WriteToLog(2001, 3005, MethodBase.GetCurrentMethod().Name, "Attempting to launch English help file: " + strHelpFile);
					if (File.Exists(strHelpFile) == true) 
					{
                        Help.ShowHelp(null, strHelpFile);
					}
					else 
					{
                        ExceptionWriter.WriteToLog(2001, 3005, MethodBase.GetCurrentMethod().Name, "Cannot launch English help file: " + strHelpFile);
						MessageBox.Show(taLang.RetrieveCaption(TACommonLangString.strHelpNotFound), taLang.RetrieveCaption(TACommonLangString.strTA));
					}
				}
			} 
			catch(Exception exp) 
            {
                ExceptionWriter.WriteToLog(2001, 3005, MethodBase.GetCurrentMethod().Name, exp.Message);
            }
		}
		/// <summary>
		/// Opens a document in the program associated with its extension. Mono's Process.Start of a
		/// document never runs the desktop's opener, so on Unix xdg-open is started with the file.
		/// </summary>
		public static void OpenDocument(string strFile)
		{
			// The path is wrapped in double quotes so xdg-open receives it as one argument even
			// when it contains spaces.
			if (Environment.OSVersion.Platform == PlatformID.Unix)
				Process.Start("xdg-open", "\"" + strFile + "\"");
			else
				Process.Start(strFile);
		}
		/// <summary>
		/// Follows the same two-step fallback as DisplayHelp but opens a text file through
		/// OpenDocument. The English fallback uses strEnglish in lowercase,
		/// "TA_RELEASE_NOTES_en.TXT", while the help fallback uses "EN".
		/// </summary>
		public static void DisplayReleaseNotes() 
		{
			try 
			{
				TALanguage taLang = new TALanguage();
				String strReleaseNotesFile = strLocation + Path.DirectorySeparatorChar + "Help" + 
									Path.DirectorySeparatorChar + "TA_RELEASE_NOTES_" + taLang.GetLanguageCode() + ".TXT";
				if (File.Exists(strReleaseNotesFile) == true) 
				{
					OpenDocument(strReleaseNotesFile);
				}
				else 
				{
                    ExceptionWriter.WriteToLog(2001, 3005, MethodBase.GetCurrentMethod().Name, "Release Notes file not found for current language: " + strReleaseNotesFile);
					strReleaseNotesFile = strLocation + Path.DirectorySeparatorChar + "Help" + 
									Path.DirectorySeparatorChar + "TA_RELEASE_NOTES_" + strEnglish + ".TXT";
					if (File.Exists(strReleaseNotesFile) == true) 
					{
						OpenDocument(strReleaseNotesFile);
					}
					else 
					{
                        ExceptionWriter.WriteToLog(2001, 3005, MethodBase.GetCurrentMethod().Name, "Release Notes file not found for English: " + strReleaseNotesFile);
						MessageBox.Show("Release Notes are not available",
							taLang.RetrieveCaption(TACommonLangString.strTA));
					}
				
				}
			} 
			catch(Exception exp)
            {
                ExceptionWriter.WriteToLog(2001, 3005, MethodBase.GetCurrentMethod().Name, exp.Message);
            }
		}

		/// <summary>
		/// Returns true for cased letters and decimal digits, for example 'a', 'É' or '7'. Letters
		/// with no case and symbols such as '_' return false.
		/// </summary>
		public static bool IsAlphaNumericChar(char cChar)
		{
			if(Char.IsUpper(cChar) || Char.IsLower(cChar) ||  Char.IsDigit(cChar))
				return true;
			else
				return false;

		}

		/// <summary>
		/// Deletes top-level TALOG_*.log files in strLogPath whose age in whole 30-day periods
		/// exceeds nLogNum. If one Delete fails, the loop ends there and the exception is logged,
		/// so the remaining files are left unchecked.
		/// </summary>
		public static void CheckLogRetention()
		{
            try
            {
                ExceptionWriter.WriteToLog(2001, 3005, MethodBase.GetCurrentMethod().Name, "Checking log file retention...");

                DirectoryInfo di = new DirectoryInfo(strLogPath);
                di.GetDirectories("*", SearchOption.TopDirectoryOnly);

                foreach (FileInfo fi in di.GetFiles("TALOG_*.log",SearchOption.TopDirectoryOnly))
                {
                    // Age is measured from each file's creation time against the local clock.
                    TimeSpan timespan = DateTime.Now - fi.CreationTime;

                    // Integer division rounds down. For example, with nLogNum 2, a 95-day-old file
                    // gives 95 / 30 = 3 and is deleted, while an 89-day-old file gives 2 and is
                    // kept.
                    if (timespan.Days / 30 > nLogNum)
                    {
                        fi.Delete();
                        ExceptionWriter.WriteToLog(2001, 3005, MethodBase.GetCurrentMethod().Name, "Deleted log file (retention): " + fi.FullName);
                    }

                }
            }
            catch (Exception exp)
            {
                ExceptionWriter.WriteToLog(2001, 3005, MethodBase.GetCurrentMethod().Name, exp.Message);
            }
		}

		public const string strProdCatFamily = "Family";
		public const string strProdCatModel = "Model";  
		public const string strProdCatSerialNo = "SerialNo";
        /// <summary>
        /// This stays null until something outside this class assigns it.
        /// </summary>
        public static String strTemplateProdCat = null;
		public const string strNotApplicable = "Not Applicable";
		/// <summary>
		/// Builds the shared folder under the common application data location. GetConfigPath and
		/// GetConfigFullyQualifiedName each add one more path segment on top of this.
		/// </summary>
		public static string GetCommonPath() 
		{
			String commonPath = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
				+ Path.DirectorySeparatorChar + "ExampleMaker";

			return commonPath;
		}
		public static string GetConfigPath()
		{
			String configPath = GetCommonPath() + Path.DirectorySeparatorChar + "TA";

			return configPath;
		}
		public static string GetConfigFullyQualifiedName()
		{
			String configFullyQualifiedName = GetConfigPath() + Path.DirectorySeparatorChar + "TA.XML";

			return configFullyQualifiedName;
		}
		/// <summary>
		/// Joins strLogos with Dealer.jpg. If the registry gave no Logos value, strLogos is empty
		/// and the result is just a separator followed by Dealer.jpg.
		/// </summary>
		public static string GetTADealerImagePath()
		{
			String strTADealerImageFullPath = strLogos + Path.DirectorySeparatorChar + 
												strTADealerImage;
			return strTADealerImageFullPath;
		}
		/// <summary>
		/// Shows the dealer logo dialog modally and logs any exception instead of throwing it.
		/// </summary>
		public static void LoadDealerLogoDialog()
		{
			try 
			{
				frmDealerLogoDlg frmLogoDialog = new frmDealerLogoDlg();
				frmLogoDialog.ShowDialog();
			} 
			catch(Exception exp)
            {
                ExceptionWriter.WriteToLog(2001, 3005, MethodBase.GetCurrentMethod().Name, exp.Message);
            }
		}
		/// <summary>
		/// Reports the install as present only if a fixed XML file exists under the
		/// COMMONPROGRAMFILES folder.
		/// </summary>
		public static bool ServiceReportIsInstalled()
		{
			string strServiceReportXml;
			// If COMMONPROGRAMFILES is unset, GetEnvironmentVariable returns null, which
			// concatenates as an empty string and produces a relative path.
			strServiceReportXml = System.Environment.GetEnvironmentVariable("COMMONPROGRAMFILES") 
								+ "\\Bellatec\\STW\\Application XML" 
								+ Path.DirectorySeparatorChar + "cat01.xml";
			if(File.Exists(strServiceReportXml) == true)
				return true;
			else
				return false;
		}//End of Service Report check
	}
}
