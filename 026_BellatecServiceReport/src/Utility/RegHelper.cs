/*
 * Resolves configuration values and file-system locations for the report application from the
 * Windows registry and well-known folders. Machine-wide values such as the install directory and
 * the XML paths are read from HKEY_LOCAL_MACHINE. Per-user remembered paths, the log number and
 * the file-locking switch are read from and written to HKEY_CURRENT_USER. Folder getters build
 * paths by joining backslash-terminated segments under either the install directory or the common
 * application data folder, and most then check that the file or folder exists, logging and
 * throwing when it does not. Getters for remembered values swallow registry errors and return an
 * empty string, zero or false, and the public Set methods ignore write failures.
 */
using System;
using System.IO;
using System.Globalization;
using System.Reflection;
using Microsoft.Win32;
using Bellatec.ServiceReport;
using Bellatec.ServiceReport.Utility;
namespace Bellatec.ServiceReport.Utility
{
	/// <summary>
	/// All methods are static, and the only mutable state is the cached install directory in
	/// strApplicationRootFolder.
	/// </summary>
	public class RegHelper
	{
		//Application Root
		private const string APP_ROOT = @"SOFTWARE\Bellatec\Service Report\";
		/// <summary>
		/// This is the same key text as APP_ROOT but is opened under HKEY_CURRENT_USER. The
		/// trailing backslash lets callers append a subkey name directly, so CURRENT_USER plus
		/// "Attachments" gives ...\Service Report\Attachments.
		/// </summary>
		private const string CURRENT_USER = @"SOFTWARE\Bellatec\Service Report\";
		/// <summary>
		/// This value name is read from the APP_ROOT key itself, with an empty subkey, to get the
		/// install directory used by GetAppLocation.
		/// </summary>
		private const string APP_PATH = "Directory";
        
		//Application Help File Settings
		private const string APP_HELP_FILE = "ServiceReportHelp_";
		/// <summary>
		/// GetHelpFilePath joins APP_HELP_FILE, the current OS language string from Preferences and
		/// this extension, so a language string L yields ServiceReportHelp_L.chm inside the install
		/// Help folder.
		/// </summary>
		private const string APP_HELP_EXT = ".chm";
        
		//Attachments Settings
		private const string APP_ATTACH_KEY = "Attachments";
		/// <summary>
		/// These value names live under HKEY_CURRENT_USER in CURRENT_USER plus APP_ATTACH_KEY and
		/// remember one last-used folder for each attachment kind.
		/// </summary>
		private const string APP_ATTACH_LASTPATH = "LastPath";
		private const string APP_ATTACH_LASTPATH_SIS = "LastSISPath";
		private const string APP_ATTACH_LASTPATH_APPDATA = "LastAppDataPath";
		private const string APP_ATTACH_LASTPATH_GENERIC = "LastGenericPath";

		//File Saving Settings
		private const string APP_REPORTFILESAVE_KEY = "ReportFileSave";
		/// <summary>
		/// These value names sit under CURRENT_USER plus APP_REPORTFILESAVE_KEY and are handled by
		/// the methods in the Record region.
		/// </summary>
		private const string APP_REPORTFILESAVE_SAVEFILEPATH = "SaveFilePath";
		private const string APP_REPORTFILESAVE_SAVEFILEEXTENSION = "SaveFileExtension";
		private const string APP_REPORTFILESAVE_OPENFILEPATH = "OpenFilePath";
		private const string APP_REPORTFILESAVE_EXPORTFILEPATH = "ExportFilePath";
        
		//Logging Setting 
		private const string APP_LOGGING_KEY = "Logging";
		/// <summary>
		/// This integer value is read by GetLogNumber and written by SetLogNumber, and it reads
		/// back as 0 when it is missing.
		/// </summary>
		private const string APP_LOGGING_SERVICEREPORT_NO = "ServiceReportNumber";
        
		//File Locking Settings
		private const string APP_FILELOCKING_KEY = "FileLocking";
		/// <summary>
		/// GetDisableFileLockingOption treats only an integer value of exactly 1 here as disabled.
		/// </summary>
		private const string APP_FILELOCKING_DISABLE = "Disable";

		//SIS Settings
		private const string APP_SIS_INSTALL_PATH = "InstLocation";
		private const string APP_SIS_PARTSXML = "XMLLLocation";
		private const string APP_SIS_ROOT = @"SOFTWARE\Bellatec Inc.\STW\APP_0C\";
		private const string APP_SIS_KEY = @"General";
		private const string APP_SIS_FILE_NAME = @"PartsXML.xml";

		//Application Data Settings
		private const string APP_APPDATA_XML_ROOT = @"SOFTWARE\Bellatec Inc.\STW\General\AppXML\";
		private const string APP_APPDATA_XSL_ROOT = @"SOFTWARE\Bellatec Inc.\Service Report\ReportXML\";
		
		//ET Settings
		private const string APP_ET_XML_KEY = "ETXMLFile";
		private const string APP_ET_XSL_KEY = "ETXSLFile";
		
		//DT Settings
		private const string APP_DT_XML_KEY = "DTXMLFile";
		private const string APP_DT_XSL_KEY = "DTXSLFile";
		
		//TA Settings
		private const string APP_TA_XML_KEY = "TAXMLFile";
		private const string APP_TA_XSL_KEY = "TAXSLFile";
		
		//Files And Folders
		private const string APP_DATA_COMPANY = "Bellatec"; 
		/// <summary>
		/// Together with APP_DATA_COMPANY, these form the two nested folder levels appended to
		/// CommonApplicationData and ApplicationData. The other APP_DATA_ names are subfolders
		/// below that.
		/// </summary>
		private const string APP_DATA_APPLICATION = "Service Report"; 
		private const string APP_DATA_DATABASE = "Database";
		private const string APP_DATA_IMAGES = "Images";
		private const string APP_DATA_LABELXML = "LabelXML";
		private const string APP_DATA_LANGNAMEXML = "LangNameXML";
		private const string APP_DATA_LANGXML = "LangXML";
		private const string APP_DATA_PREFERENCES = "Preferences";
		private const string APP_DATA_SPELLCHECK = "SpellCheck";
		private const string APP_DATA_TEMP = "Temp";
		private const string APP_DATA_THEMES = "Themes";
		private const string APP_DATA_LOGOS = "Logos";
		private const string APP_DATA_LOGS = "Log";

		/// <summary>
		/// These are subfolders of the install directory returned by GetAppLocation, not of the
		/// application data folder.
		/// </summary>
		private const string PROGRAM_FILES_HELP = "Help";
		private const string PROGRAM_FILES_RPTXML = "Rptxml";
		private const string PROGRAM_FILES_EXECUTABLES = "Executables";
    
		/// <summary>
		/// These are plain file names, appended to folders that already end in a backslash.
		/// </summary>
		private const string FILENAME_STW_PREF_FILE = "ReportUserPref.xml";
		private const string FILENAME_RS_PREF_FILE = "ReportStandAlonePref.xml";
		private const string FILENAME_LABORCODE_FILE = "LaborCodes.xml";
		private const string FILENAME_JOBCODE_FILE = "JobCodes.xml";
		private const string FILENAME_COMPONENTCODE_FILE = "ComponentCodes.xml";
		private const string FILENAME_CHARGECODE_FILE = "ChargeCodes.xml";
		private const string FILENAME_DEBRAND_INI = "debrand.ini";
		private const string FILENAME_PRIMARYSECONDARY="SERVICE_REPORT_REL.xml";
		private const string FILENAME_DB_FILE = "ServiceReport.mdb";
		private const string FILENAME_TA_XSL = "TAData.xsl";
		private const string FILENAME_DT_XSL = "DTData.xsl";
		private const string FILENAME_ET_XSL = "ETScreenCapture.xsl";
		private const string FILENAME_SERVICE_REPORT_PRINT = "ServiceReportPrint.html";

		/// <summary>
		/// This is the cache for GetAppLocation, where an empty string means the registry has not
		/// been read yet. Because the field is static, the cached value is shared across the whole
		/// process.
		/// </summary>
		private static string strApplicationRootFolder = "";
        
		public RegHelper()
		{
		}

		/// <summary>
		/// Reads the TA XML path directly from HKEY_LOCAL_MACHINE at APP_APPDATA_XML_ROOT, and
		/// returns null when the key exists but the value does not.
		/// </summary>
		public static string GetTAXMLPath()
		{
			string strValue;

			try
			{
				// If the key is absent, OpenSubKey returns null and the GetValue call throws. The
				// catch then logs and returns an empty string, so callers see "" for a missing key
				// but null for a missing value.
				RegistryKey MyReg = 
					Registry.LocalMachine.OpenSubKey(APP_APPDATA_XML_ROOT);
				strValue = (string) MyReg.GetValue(APP_TA_XML_KEY);
				return(strValue);
			}
			catch(Exception err)
			{
				ExceptionWriter.WriteToDBLog(ExceptionCategories.CONFIGURATION_EXE,ExceptionTypes.RPT_CONFIG_RegHelper,System.Reflection.MethodBase.GetCurrentMethod().Name,err.Message);
				return "";
			}

		}
		
		/// <summary>
		/// Resolves the TA stylesheet inside the install Rptxml folder. It throws a logged
		/// DirectoryNotFoundException or FileNotFoundException when the folder or the file is
		/// missing.
		/// </summary>
		public static string GetTAXSLPath()
		{
			string strFile = GetProgramFilesRptXMLFolder() + FILENAME_TA_XSL;
			return CheckFileExists(strFile);
		}
		
		/// <summary>
		/// Performs the same lookup as GetTAXMLPath, using the ET value name.
		/// </summary>
		public static string GetETXMLPath()
		{
			string strValue;

			try
			{
				RegistryKey MyReg = 
					Registry.LocalMachine.OpenSubKey(APP_APPDATA_XML_ROOT);
				strValue = (string) MyReg.GetValue(APP_ET_XML_KEY);
				return(strValue);
			}
			catch(Exception err)
			{
				ExceptionWriter.WriteToDBLog(ExceptionCategories.CONFIGURATION_EXE,ExceptionTypes.RPT_CONFIG_RegHelper,System.Reflection.MethodBase.GetCurrentMethod().Name,err.Message);
				return "";
			}
		}

		/// <summary>
		/// Works the same way as GetTAXSLPath, using the ET stylesheet name.
		/// </summary>
		public static string GetETXSLPath()
		{
			string strFile = GetProgramFilesRptXMLFolder() + FILENAME_ET_XSL;
			return CheckFileExists(strFile);
		}

		/// <summary>
		/// Builds the parts XML path from two machine-wide registry values, and any registry
		/// failure yields an empty string instead of an exception.
		/// </summary>
		public static string GetSISFileName()
		{
			string strRegistryValue = string.Empty;
			string strSISLocation = string.Empty;
			string strSISFileName;

			try
			{
				// The install location is made backslash-terminated first so the relative XML
				// folder can be appended. For example, C:\App and Data give C:\App\Data\, and then
				// C:\App\Data\PartsXML.xml.
				strRegistryValue = GetRegistryString(APP_SIS_ROOT, APP_SIS_KEY, APP_SIS_INSTALL_PATH);
				strSISLocation = AppendBackslash(strRegistryValue);
				strRegistryValue = GetRegistryString(APP_SIS_ROOT, APP_SIS_KEY, APP_SIS_PARTSXML);
				strSISLocation = AppendBackslash(strSISLocation + strRegistryValue);
			}
			catch
			{
				// GetRegistryString has already logged the failure before rethrowing, so nothing
				// more is logged here.
				return string.Empty;
			}
			
			strSISFileName = strSISLocation + APP_SIS_FILE_NAME;
			return strSISFileName;
		}

		/// <summary>
		/// Performs the same lookup as GetTAXMLPath, using the DT value name.
		/// </summary>
		public static string GetDTXMLPath()
		{
			string strValue;

			try
			{
				RegistryKey MyReg = 
					Registry.LocalMachine.OpenSubKey(APP_APPDATA_XML_ROOT);
				strValue = (string) MyReg.GetValue(APP_DT_XML_KEY);
				return(strValue);
			}
			catch(Exception err)
			{
				ExceptionWriter.WriteToDBLog(ExceptionCategories.CONFIGURATION_EXE,ExceptionTypes.RPT_CONFIG_RegHelper,System.Reflection.MethodBase.GetCurrentMethod().Name,err.Message);
				return "";
			}
		}
		
		/// <summary>
		/// Works the same way as GetTAXSLPath, using the DT stylesheet name.
		/// </summary>
		public static string GetDTXSLPath()
		{
			string strFile = GetProgramFilesRptXMLFolder() + FILENAME_DT_XSL;
			return CheckFileExists(strFile);
		}

		/// <summary>
		/// Returns the remembered attachment folder. A missing key is logged and gives "", while a
		/// missing value under an existing key gives null.
		/// </summary>
		public static string GetLastFileAttachPath()
		{
			try
			{
				string strPath;
				strPath = GetCurrentUserRegistryString(CURRENT_USER, APP_ATTACH_KEY, APP_ATTACH_LASTPATH);
				return strPath;
			}
			catch(Exception err)
			{
				ExceptionWriter.WriteToDBLog(ExceptionCategories.CONFIGURATION_EXE,ExceptionTypes.RPT_CONFIG_RegHelper,System.Reflection.MethodBase.GetCurrentMethod().Name,err.Message);
				return "";
			}
		}
        
		/// <summary>
		/// Follows the same pattern as GetLastFileAttachPath, for the application-data attachment
		/// value.
		/// </summary>
		public static string GetLastAppDataAttachPath()
		{
			try
			{
				string strPath;
				strPath = GetCurrentUserRegistryString(CURRENT_USER, APP_ATTACH_KEY, APP_ATTACH_LASTPATH_APPDATA);
				return strPath;
			}
			catch(Exception err)
			{
				ExceptionWriter.WriteToDBLog(ExceptionCategories.CONFIGURATION_EXE,ExceptionTypes.RPT_CONFIG_RegHelper,System.Reflection.MethodBase.GetCurrentMethod().Name,err.Message);
				return "";
			}
		}
        
		/// <summary>
		/// Follows the same pattern as GetLastFileAttachPath, for the SIS parts attachment value.
		/// </summary>
		public static string GetLastSISPartsAttachPath()
		{
			try
			{
				string strPath;
				strPath = GetCurrentUserRegistryString(CURRENT_USER, APP_ATTACH_KEY, APP_ATTACH_LASTPATH_SIS);
				return strPath;
			}
			catch(Exception err)
			{
				ExceptionWriter.WriteToDBLog(ExceptionCategories.CONFIGURATION_EXE,ExceptionTypes.RPT_CONFIG_RegHelper,System.Reflection.MethodBase.GetCurrentMethod().Name,err.Message);
				return "";
			}
		}

		/// <summary>
		/// Follows the same pattern as GetLastFileAttachPath, for the generic attachment value.
		/// </summary>
		public static string GetLastGenericAttachPath()
		{
			try
			{
				string strPath;
				strPath = GetCurrentUserRegistryString(CURRENT_USER, APP_ATTACH_KEY, APP_ATTACH_LASTPATH_GENERIC);
				return strPath;
			}
			catch(Exception err)
			{
				ExceptionWriter.WriteToDBLog(ExceptionCategories.CONFIGURATION_EXE,ExceptionTypes.RPT_CONFIG_RegHelper,System.Reflection.MethodBase.GetCurrentMethod().Name,err.Message);
				return "";
			}
		}
        
		/// <summary>
		/// Any read failure, whether a missing key, a missing value or a non-integer value, makes
		/// this return false, which reports file locking as not disabled.
		/// </summary>
		public static bool GetDisableFileLockingOption()
		{
			try
			{
				int intDisabled;
				intDisabled = GetCurrentUserRegistryInt(CURRENT_USER, APP_FILELOCKING_KEY, APP_FILELOCKING_DISABLE);
				// Only the value 1 counts, so 0, 2 or any other integer returns false. The
				// disabled state is written to the log on every call that finds it.
				if(intDisabled == 1)
				{
					ExceptionWriter.WriteInfoToDBLog(ExceptionCategories.CONFIGURATION_EXE, "File locking feature is disabled!");
					return true;
				}
				else
				{
					return false;
				}
			}
			catch(Exception)
			{
				return false;
			}
		}
        
		/// <summary>
		/// Stores the folder under HKEY_CURRENT_USER and creates the key if needed. A write failure
		/// is logged inside WriteCurrentUserRegistryString and then ignored here.
		/// </summary>
		public static void SetLastFileAttachPath(string strValue)
		{        
			try
			{
				WriteCurrentUserRegistryString(CURRENT_USER, APP_ATTACH_KEY, APP_ATTACH_LASTPATH, strValue);
			}
			catch(Exception)
			{
			}
		}
        
		public static void SetLastAppDataAttachPath(string strValue)
		{        
			try
			{
				WriteCurrentUserRegistryString(CURRENT_USER, APP_ATTACH_KEY, APP_ATTACH_LASTPATH_APPDATA, strValue);
			}
			catch(Exception)
			{
			}
		}
        
		public static void SetLastSISPartsAttachPath(string strValue)
		{        
			try
			{
				WriteCurrentUserRegistryString(CURRENT_USER, APP_ATTACH_KEY, APP_ATTACH_LASTPATH_SIS, strValue);
			}
			catch(Exception)
			{
			}
		}

		public static void SetLastGenericAttachPath(string strValue)
		{        
			try
			{
				WriteCurrentUserRegistryString(CURRENT_USER, APP_ATTACH_KEY, APP_ATTACH_LASTPATH_GENERIC, strValue);
			}
			catch(Exception)
			{
			}
		}
        
        
		/// <summary>
		/// Resolves debrand.ini in the Themes subfolder of the common application data folder, and
		/// throws a logged FileNotFoundException when the file is absent.
		/// </summary>
		public static string GetSTWConfigIniPath()
		{
			string strFile = GetCommonAppDataFolder() + AppendBackslash(APP_DATA_THEMES) + FILENAME_DEBRAND_INI;
			return CheckFileExists(strFile);
		}
        
		/// <summary>
		/// Folder getters like this one throw a logged DirectoryNotFoundException when either the
		/// application data folder or the subfolder is missing.
		/// </summary>
		public static string GetLanguageLabelPath()
		{
			string strFolder = GetCommonAppDataFolder() + AppendBackslash(APP_DATA_LABELXML);
			return CheckFolderExists(strFolder);
		}
        
		public static string GetLanguagePath()
		{
			string strFolder = GetCommonAppDataFolder() + AppendBackslash(APP_DATA_LANGXML);
			return CheckFolderExists(strFolder);
		}
        
		/// <summary>
		/// Resolves FILENAME_PRIMARYSECONDARY in the install Rptxml folder, alongside the
		/// stylesheets.
		/// </summary>
		public static string GetPrimarySecondaryFile()
		{
			string strFile= GetProgramFilesRptXMLFolder() + FILENAME_PRIMARYSECONDARY;
			return CheckFileExists(strFile);
		}
		
		public static string GetLangNamePath()
		{
			string strFolder = GetCommonAppDataFolder() +AppendBackslash(APP_DATA_LANGNAMEXML);
			return CheckFolderExists(strFolder);
		}
        
		/// <summary>
		/// The per-user preferences folder is not checked for existence here, so the returned name
		/// may point into a folder that does not exist yet.
		/// </summary>
		public static string GetUserPreferenceFileName(int ExecutionMode)
		{
			string strFolder = GetUserPreferencesFolder();
			string strFile;
			// Only the STW mode value selects the STW preference file, and any other integer
			// selects the standalone file.
			if(ExecutionMode == (int)Preferences.enumExecutionMode.STW)
			{
				strFile = strFolder + FILENAME_STW_PREF_FILE;
			}
			else
			{
				strFile = strFolder + FILENAME_RS_PREF_FILE;
			}
			return strFile;
		}
        
		/// <summary>
		/// The code list files sit in the common Preferences folder, which must exist, but the file
		/// itself is not checked.
		/// </summary>
		public static string GetLaborCodeFileName()
		{
			string strFile = GetCommonPreferencesFolder() + FILENAME_LABORCODE_FILE;
			return strFile;
		}
        
		public static string GetJobCodeFileName()
		{
			string strFile = GetCommonPreferencesFolder() + FILENAME_JOBCODE_FILE;
			return strFile;
		}
        
		public static string GetComponentCodeFileName()
		{
			string strFile = GetCommonPreferencesFolder() + FILENAME_COMPONENTCODE_FILE;
			return strFile;
		}
        
		public static string GetChargeCodeFileName()
		{
			string strFile = GetCommonPreferencesFolder() + FILENAME_CHARGECODE_FILE;
			return strFile;
		}
        
		/// <summary>
		/// Reads the install directory once and caches it in strApplicationRootFolder for later
		/// calls.
		/// </summary>
		public static string GetAppLocation()
		{
			//cache application path
			if(strApplicationRootFolder.Length > 0)
			{
				return strApplicationRootFolder;
			}
			// Passing an empty subkey leaves APP_ROOT unchanged as the key name. A registry
			// failure propagates from GetRegistryString, and nothing is cached in that case.
			strApplicationRootFolder = AppendBackslash(GetRegistryString(APP_ROOT, "", APP_PATH));
			return strApplicationRootFolder;
		}
		/// <summary>
		/// Returns the database file path, and first creates the database when the file is missing
		/// but its Database folder exists.
		/// </summary>
		public static string GetDBLocation()
		{
			string strFolder = GetCommonAppDataFolder() + AppendBackslash(APP_DATA_DATABASE); 
			string strFile = strFolder + FILENAME_DB_FILE;
			// Creation is skipped when the folder is missing, so the following CheckFileExists
			// then throws a logged FileNotFoundException.
			if (!File.Exists(strFile) && Directory.Exists(strFolder)) Bellatec.ServiceReport.Data.DataAccess.CreateDatabase(strFile);
			return CheckFileExists(strFile);
		}
		/// <summary>
		/// Finds the help file for the current OS language and falls back to a fixed default file.
		/// It returns an empty string when neither file exists.
		/// </summary>
		public static string GetHelpFilePath()
		{
			Preferences thePreferences = Preferences.Instance;
			string strHelpFolder = AppendBackslash(GetAppLocation()) + AppendBackslash(PROGRAM_FILES_HELP);
			// GetAppLocation already ends in a backslash, so AppendBackslash leaves it unchanged.
			string strHelpFile = strHelpFolder + APP_HELP_FILE + thePreferences.GetCurrentOSLanguage() + APP_HELP_EXT;
			string strDefaultHelpFile = strHelpFolder + "ServiceReportHelp_0009.chm";

			try
			{
				// logError is false so that a missing language-specific file is not logged before
				// the fallback is tried.
				return CheckFileExists(strHelpFile, false);
			}
			catch (FileNotFoundException)
			{
				try
				{
					return CheckFileExists(strDefaultHelpFile, false);
				}
				catch (FileNotFoundException)
				{
					return string.Empty;
				}
			}
		}
        
		/// <summary>
		/// A missing key, a missing value, or a value that is not a registry integer makes this
		/// return 0.
		/// </summary>
		public static int GetLogNumber()
		{
			try
			{
				int intValue;
				intValue = GetCurrentUserRegistryInt(CURRENT_USER, APP_LOGGING_KEY, APP_LOGGING_SERVICEREPORT_NO);
				return intValue;
			}
			catch(Exception)
			{
				return 0;
			}
		}
        
		/// <summary>
		/// Writes the integer value and creates the key if needed. Failures are ignored here, and
		/// the integer writer does not log them either.
		/// </summary>
		public static void SetLogNumber(int value)
		{        
			try
			{
				WriteCurrentUserRegistryInt(CURRENT_USER, APP_LOGGING_KEY, APP_LOGGING_SERVICEREPORT_NO, value);
			}
			catch(Exception)
			{
			}
		}
        
		/// <summary>
		/// Case-insensitive prefix test against the temp and Internet cache folders (Mono has no
		/// Internet cache: its folder is ""). Throws NullReferenceException when strFile is null.
		/// </summary>
		public static bool IsFolderTemporary(string strFile)
		{
			string strTempFolder = Path.GetTempPath();
			string strInternetCacheFolder = Environment.GetFolderPath(Environment.SpecialFolder.InternetCache);

			// Path.GetTempPath ends in a directory separator, so the first test matches paths
			// inside the temp folder. The cache test is skipped when its folder path is empty,
			// because every string starts with "".
			if((strFile.StartsWith(strTempFolder, true, CultureInfo.CurrentCulture)) ||
				(strInternetCacheFolder.Length > 0 && strFile.StartsWith(strInternetCacheFolder, true, CultureInfo.CurrentCulture)))
			{
				return true;
			}
			else
			{
				return false;
			}
		}
		
		/// <summary>
		/// Normalises a folder path to end in a backslash, and returns null for null input.
		/// </summary>
		private static string AppendBackslash(string strFolder)
		{
			if (strFolder == null)
			{
				return null;
			}
			if(!strFolder.EndsWith(@"\"))
			{
				strFolder += @"\" ;
			}
			// Replace collapses each doubled backslash anywhere in the string, including a leading
			// pair. For example, Help gives Help\, and C:\Data\\ gives C:\Data\.
			strFolder = strFolder.Replace(@"\\", @"\");
			return strFolder;
		}
		
		// Reads a key from Local Machine
		public static string GetRegistryString(string rootKey, string SubKey, string stringName)
		{
			try
			{
				// rootKey ends in a backslash, so SubKey can be appended as is, and an empty
				// SubKey leaves rootKey unchanged.
				string strKeyName = rootKey + SubKey;

				RegistryKey MyReg = 
					Registry.LocalMachine.OpenSubKey(strKeyName);
					
				// A missing value gives null. A missing key leaves MyReg null so this line throws,
				// and a non-string value makes the cast throw.
				string strValue = (string) MyReg.GetValue(stringName);
				MyReg.Close();
				return strValue;
			}
			catch (Exception err)
			{
				ExceptionWriter.WriteToDBLog(ExceptionCategories.CONFIGURATION_EXE,ExceptionTypes.RPT_CONFIG_RegHelper,System.Reflection.MethodBase.GetCurrentMethod().Name,err.Message);
				// The failure is logged and then rethrown as a plain Exception naming the key and
				// the value, so callers do not see the original exception type.
				throw new Exception("Error in getting registry string- root: " + rootKey + ", subkey: " + SubKey + ", name: " + stringName + " : " + err.Message);
			}
		}
						
		/// <summary>
		/// Returns the name unchanged when the file exists. Otherwise it logs only when logError is
		/// true and throws FileNotFoundException, which GetHelpFilePath catches in order to try its
		/// fallback.
		/// </summary>
		private static string CheckFileExists(string strFileName, bool logError)
		{
			if (File.Exists(strFileName))
			{
				return strFileName;
			}
			else
			{
				string strErrorMessage = "File not found: " + strFileName;
				if (logError)
				{
					ExceptionWriter.WriteToDBLog(ExceptionCategories.CONFIGURATION_EXE,ExceptionTypes.RPT_CONFIG_RegHelper,System.Reflection.MethodBase.GetCurrentMethod().Name,strErrorMessage);
				}
				throw new FileNotFoundException(strErrorMessage);
			}
		}
		/// <summary>
		/// This default overload always logs before throwing.
		/// </summary>
		private static string CheckFileExists(string strFileName)
		{
			return CheckFileExists(strFileName, true);
		}
        
		/// <summary>
		/// Returns the folder unchanged when it exists. Otherwise it always logs and throws
		/// DirectoryNotFoundException.
		/// </summary>
		private static string CheckFolderExists(string strFolderName)
		{
			if (Directory.Exists(strFolderName))
			{
				return strFolderName;
			}
			else
			{
				string strErrorMessage = "Directory not found: " + strFolderName;
				ExceptionWriter.WriteToDBLog(ExceptionCategories.CONFIGURATION_EXE,ExceptionTypes.RPT_CONFIG_RegHelper,System.Reflection.MethodBase.GetCurrentMethod().Name,strErrorMessage);
				throw new DirectoryNotFoundException(strErrorMessage);
			}
		}
		private static string GetCommonAppDataFolder()
		{
			string strFolder = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData);
			// The result has the form CommonApplicationData\APP_DATA_COMPANY\APP_DATA_APPLICATION\
			// and must exist. Every getter built on it therefore fails when that folder tree is
			// missing.
			strFolder = AppendBackslash(strFolder) + AppendBackslash(GetAppDataCompanyName()) + AppendBackslash(GetAppDataAppName());
			return CheckFolderExists(strFolder);
		}
		/// <summary>
		/// This is the per-user counterpart under ApplicationData, and it is returned without any
		/// existence check.
		/// </summary>
		private static string GetUserAppDataFolder()
		{
			string strFolder = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData);
			strFolder = AppendBackslash(strFolder) + AppendBackslash(GetAppDataCompanyName()) + AppendBackslash(GetAppDataAppName());
			return strFolder;
		}
        
		private static string GetAppDataCompanyName()
		{
			return APP_DATA_COMPANY;
		}
        
		private static string GetAppDataAppName()
		{
			return APP_DATA_APPLICATION;
		}
        
		private static string GetCommonPreferencesFolder()
		{
			string strFolder = GetCommonAppDataFolder() + AppendBackslash(APP_DATA_PREFERENCES);
			return CheckFolderExists(strFolder);
		}
        
		public static string GetUserPreferencesFolder()
		{
			string strFolder = GetUserAppDataFolder() + AppendBackslash(APP_DATA_PREFERENCES);
			return strFolder;
		}
        
		public static string GetTemporaryImagesFolder()
		{
			string strFolder = GetCommonAppDataFolder() + AppendBackslash(APP_DATA_IMAGES);
			return CheckFolderExists(strFolder);
		}
        
		/// <summary>
		/// This method and GetTemporaryXMLFolder resolve the same Temp subfolder.
		/// </summary>
		public static string GetTemporaryHTMLFolder()
		{
			string strFolder = GetCommonAppDataFolder() + AppendBackslash(APP_DATA_TEMP);
			return CheckFolderExists(strFolder);
		}
        
		public static string GetTemporaryXMLFolder()
		{
			string strFolder = GetCommonAppDataFolder() + AppendBackslash(APP_DATA_TEMP);
			return CheckFolderExists(strFolder);
		}
		
		/// <summary>
		/// Builds the print file name in the Temp folder, where the folder must exist but the file
		/// need not.
		/// </summary>
		public static string GetTemporaryPrintHTMLFile()
		{
			string strFile = GetTemporaryHTMLFolder() + FILENAME_SERVICE_REPORT_PRINT;
			return strFile;
		}
        
		public static string GetThemesFolder()
		{
			string strFolder = GetCommonAppDataFolder() + AppendBackslash(APP_DATA_THEMES);
			return CheckFolderExists(strFolder);
		}
        
		/// <summary>
		/// Logos is nested inside Themes, so both levels must exist.
		/// </summary>
		public static string GetLogosFolder()
		{
			string strFolder = GetCommonAppDataFolder() + AppendBackslash(APP_DATA_THEMES) + AppendBackslash(APP_DATA_LOGOS);
			return CheckFolderExists(strFolder);
		}
        
		/// <summary>
		/// This is a subfolder of the install directory, so it depends on the cached GetAppLocation
		/// result.
		/// </summary>
		public static string GetProgramFilesRptXMLFolder()
		{
			string strFolder = GetAppLocation() + AppendBackslash(PROGRAM_FILES_RPTXML);
			return CheckFolderExists(strFolder);
		}
        
		public static string GetProgramFilesExecutablesFolder()
		{
			string strFolder = GetAppLocation() + AppendBackslash(PROGRAM_FILES_EXECUTABLES);
			return CheckFolderExists(strFolder);
		}
		
        
		public static string GetUserSpellCheckFolder()
		{
			string strFolder = GetCommonAppDataFolder() + AppendBackslash(APP_DATA_SPELLCHECK);
			return CheckFolderExists(strFolder);
		}
        
		public static string GetLogsFolder()
		{
			string strFolder = GetCommonAppDataFolder() + AppendBackslash(APP_DATA_LOGS);
			return CheckFolderExists(strFolder);
		}

		// Reads a key from current user	
		private static string GetCurrentUserRegistryString(string rootKey, string SubKey, string stringName)
		{
			try
			{
				// Works like GetRegistryString but reads HKEY_CURRENT_USER and does no logging.
				// Logging is left to the public getters that catch the exception.
				string strKeyName = rootKey + SubKey;

				RegistryKey MyReg = 
					Registry.CurrentUser.OpenSubKey(strKeyName);
					
				string strValue = (string) MyReg.GetValue(stringName);
				MyReg.Close();
				return strValue;
			}
			catch (Exception err)
			{
				throw new Exception("Error in getting registry string- root: " + rootKey + ", subkey: " + SubKey + ", name: " + stringName + " : " + err.Message);
			}
		}
		
		private static int GetCurrentUserRegistryInt(string rootKey, string SubKey, string stringName)
		{
			try
			{
				string strKeyName = rootKey + SubKey;

				RegistryKey MyReg = 
					Registry.CurrentUser.OpenSubKey(strKeyName);

				// The unboxing cast succeeds only for a value stored as a 32-bit integer. A
				// missing key or value, or a string value, throws here and is rethrown as a plain
				// Exception.
				int intValue = (int) MyReg.GetValue(stringName);
				MyReg.Close();
				return intValue;
			}
			catch (Exception err)
			{
				throw new Exception("Error in getting registry int- root: " + rootKey + ", subkey: " + SubKey + ", name: " + stringName + " : " + err.Message);
			}
		}

		// Write registry string	
		private static void WriteCurrentUserRegistryString(string rootKey, string SubKey, string strName, string strValue)
		{
			try 
			{
				string strKeyName = rootKey + SubKey;

				// CreateSubKey opens the key for writing and creates it and any missing parents,
				// so the first write on a new profile succeeds.
				RegistryKey MyReg = Registry.CurrentUser.CreateSubKey(strKeyName);

				MyReg.SetValue(strName, strValue);
				MyReg.Close();
			}
			catch (Exception err) 
			{
				ExceptionWriter.WriteToDBLog(ExceptionCategories.CONFIGURATION_EXE,ExceptionTypes.RPT_CONFIG_RegHelper ,System.Reflection.MethodBase.GetCurrentMethod().Name, err.Message);
				throw new Exception("Error in writing registry string\n" + err.Message);
			}
		}
		        
		/// <summary>
		/// Stores the value as a registry integer, which GetCurrentUserRegistryInt can read back.
		/// Unlike the string writer, this method does not log failures.
		/// </summary>
		private static void WriteCurrentUserRegistryInt(string rootKey, string SubKey, string strName, int value)
		{
			try
			{
				string strKeyName = rootKey + SubKey;

				RegistryKey MyReg = Registry.CurrentUser.CreateSubKey(strKeyName);

				MyReg.SetValue(strName, value);
				MyReg.Close();
			}
			catch (Exception err) 
			{
				throw new Exception("Error in writing registry int\n" + err.Message);
			}
		}
        
		#region Record

		// SaveFile, ExportFile
		public static string GetLastSavePath()
		{
			// Returns the remembered save folder, and a missing key is logged and gives an empty
			// string.
			try
			{
				string strPath;
				strPath = GetCurrentUserRegistryString(CURRENT_USER, APP_REPORTFILESAVE_KEY, APP_REPORTFILESAVE_SAVEFILEPATH);
				return strPath;
			}
			catch(Exception err)
			{
				ExceptionWriter.WriteToDBLog(ExceptionCategories.CONFIGURATION_EXE,ExceptionTypes.RPT_CONFIG_RegHelper,System.Reflection.MethodBase.GetCurrentMethod().Name,err.Message);
				return "";
			}
		}
        
		public static void SetLastSavePath(String strValue)
		{        
			try
			{
				WriteCurrentUserRegistryString(CURRENT_USER, APP_REPORTFILESAVE_KEY, APP_REPORTFILESAVE_SAVEFILEPATH, strValue);
			}
			catch(Exception)
			{
			}
		}
        
		/// <summary>
		/// Returns the remembered save file extension, which is read and written the same way as
		/// the save path.
		/// </summary>
		public static string GetLastSaveExtension()
		{
			try
			{
				string strSaveExtension;
				strSaveExtension = GetCurrentUserRegistryString(CURRENT_USER, APP_REPORTFILESAVE_KEY, APP_REPORTFILESAVE_SAVEFILEEXTENSION);
				return strSaveExtension;
			}
			catch(Exception err)
			{
				ExceptionWriter.WriteToDBLog(ExceptionCategories.CONFIGURATION_EXE,ExceptionTypes.RPT_CONFIG_RegHelper,System.Reflection.MethodBase.GetCurrentMethod().Name,err.Message);
				return "";
			}
		}
        
		public static void SetLastSaveExtension(String strValue)
		{        
			try
			{
				WriteCurrentUserRegistryString(CURRENT_USER, APP_REPORTFILESAVE_KEY, APP_REPORTFILESAVE_SAVEFILEEXTENSION, strValue);
			}
			catch(Exception)
			{
			}
		}
        
		/// <summary>
		/// Returns the remembered export folder, following the same pattern as GetLastSavePath.
		/// </summary>
		public static string GetLastExportPath()
		{
			try
			{
				string strPath;
				strPath = GetCurrentUserRegistryString(CURRENT_USER, APP_REPORTFILESAVE_KEY, APP_REPORTFILESAVE_EXPORTFILEPATH);
				return strPath;
			}
			catch(Exception err)
			{
				ExceptionWriter.WriteToDBLog(ExceptionCategories.CONFIGURATION_EXE,ExceptionTypes.RPT_CONFIG_RegHelper,System.Reflection.MethodBase.GetCurrentMethod().Name,err.Message);
				return "";
			}
		}
        
		public static void SetLastExportPath(String strValue)
		{        
			try
			{
				WriteCurrentUserRegistryString(CURRENT_USER, APP_REPORTFILESAVE_KEY, APP_REPORTFILESAVE_EXPORTFILEPATH, strValue);
			}
			catch(Exception)
			{
			}
		}
		#endregion	
	}
}
