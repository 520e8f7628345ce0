namespace Bellatec.CBT.Common
{
    /// <summary>
    /// This class holds messages used in CBT application
    /// </summary>
    public static class CBTMessages
    {
        /// <summary>
        /// Defines the text to display when not able to open reference picklist via Cross Reference link from STW.
        /// </summary>
        public const string UnableToLoadCBT = "Unable to load Component Based Troubleshooting";

        /// <summary>
        /// Message displayed when a serial number not covered message is displayed.
        /// </summary>
        public const string SerialNoNotCovered = "The specified Serial Number is not covered in CBT";

        /// <summary>
        /// Text for CBT navigation success, but navig to pick list failed due to data MisMatch.
        /// </summary>
        public const string MDBAndXMLMismatch = @"Succeeded and navigated 
							to CBT picklist page but there is some mis-match between cbt.mdb 
							covered prefix & Libvolum.xml file created by EMD process.";

        /// <summary>
        /// Text to Indicate that CBT Preferences form got loaded
        /// </summary>
        public const string CBTPrefFormLoaded = "CBT Preferences form loaded";

        /// <summary>
        /// Defines the text to display when not able to locate SIS CBT Data.
        /// </summary>
        public const string DVDNotFound = "Please insert the SIS DVD \n\n -{0} \n\n in one of the following locations: {1}";

        /// <summary>
        /// Message to indicate code not found for selected engine
        /// </summary>
        public const string CodeNotFound = "Code {0} not found for selected configuration";

        /// <summary>
        /// Text to indicate that the cbtdata expansion process failed.
        /// </summary>
        public const string CBTDataExpProcessFailed = "CBTData expansion process failed";

        /// <summary>
        /// Text to indicate there is not sufficient space
        /// to perform cbtdata expansion to hard disk.
        /// </summary>
        public const string InsufficientSpaceForExp = "There is insufficient space to expand CBT data";

        /// <summary>
        /// Text to indicate cbtdata.exe in install appfiles folder
        /// </summary>
        public const string CBTDataEXEININotFound = "Please install SIS Library or specify correct SIS DVD Application files path in Edit Menu -> Preferences.";

        /// <summary>
        /// Text to indicate cbtdata.exe in appfiles folder
        /// </summary>
        public const string CBTDataEXENotFound = "CBTData.exe not found. Please copy this file to {0} folder and then restart CBT.";

        /// <summary>
        /// To indicate cbtdada.ini in appfiles
        /// </summary>
        public const string CBTDataININotFound = "CBTData.ini file not found. Please copy this file to {0} folder and then restart CBT.";

        /// <summary>
        /// This message is used indicate failure in 
        /// generating tag file name.
        /// </summary>
        public const string TagFileNameNotGenerated = "Failure generating tag file name for DVD volume {0}";

        /// <summary>
        /// This message is used to indicate database file not found.
        /// </summary>
        public const string DatabaseFileNotFound = "Database file {0} not found";

        /// <summary>
        /// To indicate SIS Config file not found message
        /// </summary>
        public const string SISConfigFileNotFound = "SIS Config file {0} not found";

        /// <summary>
        /// To indiacte the Cbtdata ini file is not found when trying to get unsupported prefixes.
        /// </summary>
        public const string CBTDataINIFileNotFound = "CBT Data INI file {0} not found";

        /// <summary>
        /// To indicate the lib volum file not found message.
        /// </summary>
        public const string LibVolumXMLFileNotFound = "LibVolum XML file {0} not found";

        /// <summary>
        /// This message is displayed when CBT DVD details for
        /// the specified serial number are not found.
        /// </summary>
        public const string DVDDetailsForSNPNotFound = "Required DVD Details for Serial No. Prefix {0} not found in {1}";

        /// <summary>
        /// This is to indicate SIS DVD not installed message
        /// Used when Program Files folder not found etc.
        /// </summary>
        public const string SISDVDNotInstalled = "SIS DVD not installed on this machine.";

        /// <summary>
        /// This message is to indicate Common Application Data folder specified not found
        /// </summary>
        public const string CommonAppDataFldrNotFound = "Common Application Data folder {0} not found";

        /// <summary>
        /// Message to indicate SIS Web URL not found
        /// </summary>
        public const string SISWebURLNotFound = "SIS Web URL not found. Please specify correct URL in Edit Menu -> Preferences";

        /// <summary>
        /// Message to indicate CBT Web URL not found
        /// </summary>
        public const string CBTWebURLNotFound = "CBT Web URL not found. Please specify correct URL in Edit Menu -> Preferences";

        /// <summary>
        /// Message indicating that CBT Data path is not valid
        /// </summary>
        public const string CBTNetworkDataPathNotFound = "CBT Network Data Path not found. Please specify correct path in Edit Menu -> Preferences";
        
        /// <summary>
        /// Message indicating SIS Network URL not found
        /// </summary>
        public const string SISNetworkURLNotFound = "SIS Network URL not found. Please specify correct URL in Edit Menu -> Preferences";

        /// <summary>
        /// Message indicating SIS DVD Application Files Path not found.
        /// </summary>
        public const string SISDVDAppFilesPathNotFound = "SIS DVD Application Files Path not found. Please install SIS Library or specify correct path in Edit Menu -> Preferences";

        /// <summary>
        /// Message indicate that SIS Library is not installed.
        /// </summary>
        public const string SISLibraryNotInstalled = "Please install SIS Library or specify correct SIS DVD Application files path in Edit Menu -> Preferences";

        /// <summary>
        /// Message that indicates path of CBT Network Application Files is not found.
        /// </summary>
        public const string CBTNetworkAppFilesPathNotFound = "CBT Network Application Files not found. Please install SIS Library or specify correct path in Edit Menu -> Preferences";

        /// <summary>
        /// This message is displayed when write access denied on file.
        /// </summary>
        public const string FileWriteAccessDenied = "Write Access denied on file {0}";

        /// <summary>
        /// Message to indicate that file is read-only
        /// </summary>
        public const string ReadOnlyFile = "failure writing to read-only file {0}";

        /// <summary>
        /// This message is to indicate invalid path.
        /// </summary>
        public const string InvalidPath = "Specified path {0} does not exist or access is denied.";

        /// <summary>
        /// This message is to indicate DVD mode Application problem.
        /// </summary>
        public const string DVDModeApplnProb = "Application may not work properly in DVD Mode.";

        /// <summary>
        /// To indicate SIS data location tag not found.
        /// </summary>
        public const string SISDataLocNotFound = "SIS Data Location not included in {0}";

        /// <summary>
        /// To indicate registry key not found
        /// </summary>
        public const string RegistryKeyNotFound = "Registry key not found";

        /// <summary>
        ///  Message to indicate that "Web Data source" preference set and the same is not a match with CBT executable that has been launched
        /// </summary>
        public const string WebModeSetting = "The 'Data Source' preference has been set to 'Web'. The setting does not match the type of CBT launched. Please use CBT Web (https://cbt.example) to access web information. \n\nLocal version of CBT will be executed in DVD mode.";

        /// <summary>
        /// Indicates when CBT cannot connect server 
        /// </summary>
        public const string PageNotFound = "Cannot navigate to :{0} \n Referer = {1}   \n IE Version = {2} \n Object for Scripting = {3} \n Script Errors suppressed = {4}";
    }
}
