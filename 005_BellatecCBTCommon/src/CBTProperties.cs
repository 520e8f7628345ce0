using Bellatec.CBT.ExceptionManagement;

namespace Bellatec.CBT.Common
{
    /// <summary>
    /// This class contains the container of all CBT properties
    /// which are read at CBT application start up.
    /// </summary>
    public static class CBTProperties
    {                      
        /// <summary>
        /// Starts as none until startup sets it; GetCurrentExecutionMode reports both none and web
        /// as dvd, so callers never see those two values from it.
        /// </summary>
        private static CBTMode intCurrentExecutionMode = CBTMode.none;                        
        /// <summary>
        /// Every string field starts empty rather than null so the Trim calls in the getters never
        /// meet a null unless a setter stores one.
        /// </summary>
        private static string strSISNetworkUNCPath = string.Empty;
        private static string strSISNetworkURL = string.Empty;
        private static string strCBTDVDAppFilesUNCPath = string.Empty;
        private static string strCBTNetworkAppFilesUNCPath = string.Empty;


        private static string strSISWebURL = string.Empty;
        private static string strCBTWebURL = string.Empty;
        private static string strCBTNetworkUNCPath = string.Empty;
        private static bool blnCATETIntegration = false;
        private static string strSNPrefix = string.Empty;
        private static string strCode = string.Empty;
        private static string strCBTMDBConnString = string.Empty;

        private static bool blnLoadCBTBlankScreen = false;
        private static bool blnRedirectToHomePage = false;

        /// <summary>
        /// Gets or sets the type of execution mode either DVD
        /// or Network in which the CBT application is running.
        /// </summary>
        public static CBTMode CurrentExecutionMode
        {
            get { return CBTProperties.intCurrentExecutionMode; }
            set { CBTProperties.intCurrentExecutionMode = value; }
        }                              
        
        /// <summary>
        /// Gets or sets the SISWeb URL.
        /// </summary>
        public static string SISWebURL
        {
            // Set at start-up from the SISWebPath setting of STWSettings.xml. The getter trims but
            // the setter stores the raw value, so a value of only spaces reads back as empty and
            // makes GetSISWebURL throw.
            get { return strSISWebURL.Trim(); }
            set { CBTProperties.strSISWebURL = value; }
        }

        /// <summary>
        /// Gets or sets the CBT Web URL.
        /// </summary>
        public static string CBTWebURL
        {
            get { return strCBTWebURL.Trim(); }
            set { CBTProperties.strCBTWebURL = value; }
        }

        /// <summary>
        /// Gets or sets the path for CBT network data.
        /// </summary>
        public static string CBTNetworkDataUNCPath
        {
            get { return strCBTNetworkUNCPath.Trim(); }
            set { CBTProperties.strCBTNetworkUNCPath = value; }
        }

        /// <summary>
        /// Gets or sets the SISWEB network URL for network mode.
        /// </summary>
        public static string SISNetworkURL
        {
            get { return strSISNetworkURL.Trim(); }
            set { CBTProperties.strSISNetworkURL = value; }
        }       
        
        /// <summary>
        /// Gets or sets the SIS DVD application files path.
        /// </summary>
        public static string SISDVDAppFilesUNCPath
        {
            // This backing field is named for CBT but holds the SIS DVD application files path,
            // which GetSISDVDAppFilesUNCPath fills in from the registry or the common data folder
            // on first use.
            get { return strCBTDVDAppFilesUNCPath.Trim(); }
            set { CBTProperties.strCBTDVDAppFilesUNCPath = value; }
        }

        /// <summary>
        /// Gets or sets the CBT network application files path.
        /// </summary>
        public static string SISNetworkAppFilesUNCPath
        {
            get { return strCBTNetworkAppFilesUNCPath.Trim(); }
            set { CBTProperties.strCBTNetworkAppFilesUNCPath = value; }
        }

        /// <summary>
        /// Gets or sets whether specified SNP & Code are to be
        /// used for navigation
        /// <remarks>True, CATET Integration,
        /// False, Manual navigation using Edit-> Preferences  </remarks>>
        /// </summary>
        public static bool IsCATETIntegration
        {
            get { return CBTProperties.blnCATETIntegration; }
            set { CBTProperties.blnCATETIntegration = value; }
        }

        /// <summary>
        /// Gets or sets the serial number prefix on which
        /// CBT navigation to picklist page is performed when
        /// there is CATET Integration.
        /// </summary>
        public static string ETSNPrefix
        {
            // Unlike the path and URL properties, this value and ETCode are returned as stored,
            // without trimming.
            get { return CBTProperties.strSNPrefix; }
            set { CBTProperties.strSNPrefix = value; }
        }

        /// <summary>
        /// Gets or sets the code value on which
        /// CBT navigation is performed when
        /// there is CATET Integration.
        /// </summary>
        public static string ETCode
        {
            get { return CBTProperties.strCode; }
            set { CBTProperties.strCode = value; }
        }

        /// <summary>
        /// Gets or sets the property that check for LoadCBTBlankScreen when launching CBT
        /// </summary>
        public static bool LoadCBTBlankScreen
        {
            get { return CBTProperties.blnLoadCBTBlankScreen; }
            set { CBTProperties.blnLoadCBTBlankScreen = value; }
        }

        /// <summary>
        /// Gets or sets the property to navigate to home page.
        /// </summary>
        public static bool RedirectToHomePage
        {
            get { return CBTProperties.blnRedirectToHomePage; }
            set { CBTProperties.blnRedirectToHomePage = value; }
        }
    }
}
