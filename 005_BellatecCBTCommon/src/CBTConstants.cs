namespace Bellatec.CBT.Common
{
    /// <summary>
    /// This class contains constant values used in CBT.
    /// </summary>
    public static class CBTConstants
    {
        /// <summary>
        /// Constant to check in preferences for loading of help.
        /// </summary>
        public const string help = "help";

        /// <summary>
        /// Constant to indicate CBT Application's name.
        /// </summary>
        public const string ApplicationName = "Component Based Troubleshooting";

        /// <summary>
        /// Name of the applcation.
        /// </summary>
        public const string CBT = "CBT";

        /// <summary>
        /// Constant to indicate the parameter passed along with CBT.exe path to run
        /// as EXE integrated. This will indicate that CBT.exe is the entry point
        /// for CBT App.
        /// </summary>
        public const string CBTEXEIntegratedParameter = "?CBTEXE=Y";

        /// <summary>
        /// Constant used to check for CATET Integration
        /// </summary>
        public const string CATETIntegration = "&CATET=Y";

        /// <summary>
        /// Back Slash.
        /// </summary>
        public const string BackSlash = @"\";

        /// <summary>
        /// Forward Slash.
        /// </summary>
        public const string ForwardSlash = @"/";

        /// <summary>
        /// Underscore.
        /// </summary>
        public const string Underscore = "_";
        
        /// <summary>
        /// Space.
        /// </summary>
        public const string Space = " ";

        /// <summary>
        /// Equal.
        /// </summary>
        public const string Equal = "=";

        /// <summary>
        /// Hyphen.
        /// </summary>
        public const string Hyphen = "-";

        /// <summary>
        /// Semicolon.
        /// </summary>
        public const string SemiComma = ";";

        /// <summary>
        /// File name for the Dataset Index page.
        /// </summary>
        public const string DatasetIndexPage = "index.html";

        /// <summary>
        /// This indicates the key to search in local custom exception
        /// dictionary for DVD not found exception message.
        /// </summary>
        public const string DVDNotFoundExceptionData = "DVDNotFoundExceptionData";

        /// <summary>
        /// Appended to a SIS base URL, so it keeps its leading slash and no trailing one.
        /// </summary>
        public const string SISWebApplet = "/sisweb";

        /// <summary>
        /// Extension of .tag file.
        /// </summary>
        public const string TagFileExtension = ".tag";

        /// <summary>
        /// Extenstion of .html file.
        /// </summary>
        public const string HTMLFileExtension = ".html";

        /// <summary>
        /// Dash
        /// </summary>
        public const string Dash = "-";

        /// <summary>
        /// Relative path of libvolum.xml from network data root.
        /// </summary>
        public const string LibVolumXmlRelPath = @"\Indexes\libvolum.xml";

        /// <summary>
        /// Microsoft Access DB Connection string for OLEDB provider.
        /// </summary>
        public const string OLEDBDBConnStr = "Provider=Microsoft.Jet.OLEDB.4.0;User ID=Admin;Mode=Share Deny None;Data Source=";

        /// <summary>
        /// Relative Path for CBT Help
        /// </summary>
        public const string HelpFilePath = "/help/CBT.htm";

        /// <summary>
        /// Relative path of CBTSettings.xml file except drive letter, 
        /// for DVD & Network Mode.
        /// </summary>
        /// <remarks>This is expected to be used only in DVD & Network modes </remarks>
        public const string CBTSettingsXMLPath = @"\Bellatec\CBT\CBTSettings.xml";

        /// <summary>
        /// Relative path of STWSettings.xml file except drive letter, 
        /// for DVD & Network Mode.
        /// </summary>
        public const string STWSettingsXMLPath = @"\Bellatec\STW\STWSettings.xml";

        /// <summary>
        /// Relative Path for Appfiles folder
        /// </summary>
        public const string AppFilesRelativePath = @"\Bellatec\appfiles";

        /// <summary>
        /// Relative path to SIS DVD Application XML
        /// from Application Data folder.
        /// </summary>
        public const string SISDVDApplicationXML = @"\Bellatec\STW\Application XML\cat06.xml";

        /// <summary>
        /// Relative Path for cbtdata.exe
        /// </summary>
        public const string CBTDataEXE = @"\cbtdata.exe";

        /// <summary>
        /// Relative path for cbtdata.ini
        /// </summary>
        public const string CBTDataINI = @"\cbtdata.ini";

        /// <summary>
        /// Relative path for CBT.log file.
        /// </summary>
        public const string CBTLog = @"\CBT.log";

        /// <summary>
        /// CBTData folder
        /// </summary>
        public const string CBTDataFolder = @"\cbtdata";

        /// <summary>
        /// Bellatec folder
        /// </summary>
        public const string BellatecFolder = @"\Bellatec";

        /// <summary>
        /// CBT Folder
        /// </summary>
        public const string CBTFolder = @"\cbt";

        /// <summary>
        /// STW Folder
        /// </summary>
        public const string STWFolder = @"\stw";

        /// <summary>
        /// CBT.mdb file name
        /// </summary>
        public const string CBTMDB = @"\cbt.mdb";

        public const string Error = "Error";
        public const string CBTPolicy = "CBTPolicy";
        public const string DVDNotFound = "DVD not found";
        public const string Product = "product";
        public const string CBTPathColon = "CBTPath:";
        public const string Warning = "Warning";
        public const string SIS_URLParameter = "/SIS_URL";
        public const string DatasetID = "DatasetID";
        public const string prefix = "prefix";
        public const string code = "code";

        /// <summary>
        /// registry key path of SIS library
        /// </summary>
        public const string SISPathRegistryKey = @"SOFTWARE\Bellatec Inc.\SIS\Paths";

        /// <summary>
        /// Value names read under SISPathRegistryKey in HKEY_LOCAL_MACHINE.
        /// </summary>
        public const string SISRegKey_AppFilesPath = "appfiles.path";
        public const string SISRegKey_PathToConfig = "Path.to.config";

        /// <summary>
        /// registry key path for registering the log location and max number of logs to retain
        /// </summary>
        public const string CBTLoggingRegistryPath = @"SOFTWARE\Bellatec\CBT";

        /// <summary>
        /// name of the key for getting the ;location where logs are to be placed
        /// </summary>
        public const string Log_Location = "Log_Location";

        /// <summary>
        /// name of the key for getting the max number of months to keep the logs
        /// </summary>
        public const string Log_MaxLogNum = "Log_MaxLogNum";

        public const string DashedLine = "----------------------------------------";

        /// <summary>
        /// Length of a serial number prefix when no range is given.
        /// </summary>
        public const int SNPLength_WO_Range = 3;

        /// <summary>
        /// Length to split the string into when there is range of prefixes.
        /// </summary>
        public const int SplitEffectivityNumber = 2;
        
        /// <summary>
        /// Count of entries expected in SIS navigation data, matching the two values of
        /// SISNavigData.
        /// </summary>
        public const int SISNavigDataLength = 2;  // SIS Path & Parameters

        /// <summary>
        /// Count of DVD label characters kept once the revision number is left off.
        /// </summary>
        public const int DVDLabelLengthWORevisionNo = 8; // ATA0E2198GE0

        /// <summary>
        /// Offsets subtracted from the form size when sizing the browser control inside it.
        /// </summary>
        public const int BrowserFormWidthDiff = 10;
        public const int BrowserFormHeightDiff = 110;

        public const int FormInitialWidth = 800;
        public const int FormInitialHeight = 600;

        /// <summary>
        /// These base URLs carry no trailing slash, so relative paths such as HelpFilePath are
        /// appended directly.
        /// </summary>
        public const string CBTWebPath = "https://cbt.example";
        public const string SISWebPath = "https://sis.example" ;

        public const string WebDataSource = "Web Data Source";
        public const string DenyBackNavig = "&NavigBack=N";

        public const string Cannotfindserver = "Cannot find server";
    }
}
