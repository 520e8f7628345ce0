using System;
using System.Diagnostics;
using System.IO;
using System.Windows.Forms;
using Microsoft.Win32;

using Bellatec.MasterInstaller.Properties;

namespace Bellatec.MasterInstaller.BusinessLogic.Installers
{
    /// <summary>
    /// Service Report module. It overrides the common detection so that installs with major version
    /// 8 or lower count as out of date, and it finds the MSI product code through its upgrade code.
    /// </summary>
    internal class ServiceReportInstaller : BaseInstaller
    {

        private const string GUID_APP = "{6643F670-9051-4A6E-B0B6-19D363E6EFBC}";
        public const string APP_NAME = "STW Service Report";
        private const string REG_APP_PATH = @"SOFTWARE\Bellatec\Service Report";
        private const string REG_EXE_LOCATION = "Directory";

        private const string EXE_FILE_LOC = "Executables";
        private const string EXE_FILE_NAME = "RptServer.exe";

        private const string SETUP_FILE_LOC = @"Service Report";
        private const string SETUP_FILE_APP = "Setup.exe";

        private const int SLEEP_AMOUNT = 100;
        private const int SLEEP_MAX = 1800000;

        #region "Default Install Path(s)"

        private const string DEFAULT_PATH = @"Bellatec\Service Report";

        #endregion

        private const string PROCESS_NAME = "RptServer";

        private const string MSI_FILE_APP = "Service Report.msi";

        private const string APP_ADVERTISEMENT = "SR_{0}.rtf";
        private const string APP_EULA = "STW_EULA_{0}.rtf";

        //upgrade code is the registry key for the uni-code version of SR.
        private const string REG_UPGRADE_CODE = @"SOFTWARE\Microsoft\Windows\CurrentVersion\Installer\UpgradeCodes\E37FDF6EFB3D3C542949CB2CCB516EC7";
        
        #region Constructors

        public ServiceReportInstaller()
        {
            GUID = GUID_APP;
            Name = APP_NAME;

            ApplicationIcon = Resources.ServiceReport;
            BannerImage = Resources.ServiceReport;
            
            // A 32-bit process on 64-bit Windows gets the x86 Program Files folder here.
            InstallPath = Path.Combine(Environment.GetFolderPath(
                                           Environment.SpecialFolder.ProgramFiles), DEFAULT_PATH);
            InstallerApp = SETUP_FILE_APP;
            
            InstallerMSI = MSI_FILE_APP;

            SleepAmount = SLEEP_AMOUNT;
            SleepMax = SLEEP_MAX;

            CurrentRegLoc = REG_APP_PATH;
            CurrentRegValue = REG_EXE_LOCATION;
            // Relative path, appended later to the registry's Directory value, e.g. "C:\X" gives
            // "C:\X\Executables\RptServer.exe".
            CurrentEXE = Path.Combine(EXE_FILE_LOC, EXE_FILE_NAME);
            SetupLocation = SETUP_FILE_LOC;

            AdvertisementFile = APP_ADVERTISEMENT;
            EULAFile = APP_EULA;
            
            logger.Add("Constructor: STW Service Report GUID: " + GUID_APP);

        }

        #endregion Constructors

        #region "Service Report Overrides"

        /************************************
         *  Service Report Specific Methods *
       ************************************/

        /// <summary>
        /// Check to see if the Service Report Application is running
        /// </summary>
        /// <returns></returns>
        public override bool IsRunning()
        {
            // GetProcessesByName matches the name without ".exe", so PROCESS_NAME leaves it off.
            Process[] processes = Process.GetProcessesByName(PROCESS_NAME);
            if (processes.Length > 0)
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// Start the EXE install process.
        /// </summary>
        /// <param name="Silent"></param>
        /// <returns></returns>
        public override int StartInstall(bool Silent)
        {
            // This must be set before the base call, which starts the setup package.
            // Reboot=ReallySuppress is the Windows Installer property that blocks any restart.
            MSICommandInstructions = " RebootYesNo=No Reboot=ReallySuppress ";
            return base.StartInstall(Silent);
        }

        /// <summary>
        /// Run through the following list of states:
        /// 1. Get the state from the common detection
        ///         (not installed, newer or existing then return)
        /// 2. If the installed major version is 8 or lower, mark it out of date
        /// </summary>
        /// <returns></returns>
        protected override STWInstallStates DetectCurrentState(){
            STWInstallStates state = base.DetectCurrentState();

            // Only states other than these three reach the major-version check below.
            switch(state){
                case STWInstallStates.NotInstalled:
                case STWInstallStates.Newer:
                case STWInstallStates.Existing:
                    return state;
                default:
                    break;
            }

            if(InstalledVersion.Major <= 8)
            {
                CurrentState = STWInstallStates.OutOfDate;
            }

            logger.Add(string.Format("[{0}] Version State Final: {1}",
                                     Name, CurrentState));
            return CurrentState;
        }

        /// <summary>
        /// Modified for Service Report.  If the upgrade code is found
        /// the product code is obtained from the registry and the common MSI Installed check is run
        /// </summary>
        /// <returns></returns>
        protected override bool CheckMSIInstalled()
        {
            logger.Add(string.Format("[{0}] Upgrade Code found on PC: {1}",
                                     Name, REG_UPGRADE_CODE));
            RegistryKey hklm = Registry.LocalMachine;
            hklm = hklm.OpenSubKey(REG_UPGRADE_CODE);
            
            
            if (hklm != null)
            {
                logger.Add(string.Format("[{0}] Upgrade Code found on PC",
                                     Name));
                //this entry has only 1 name
                String ValueName = hklm.GetValueNames().Length > 0 ? hklm.GetValueNames()[0] : "";
                // An empty value name is the key's default value, so no product code can be taken
                // from it.
                if (ValueName.Length > 0)
                {
                    // Windows Installer stores GUIDs under UpgradeCodes in packed form, with the
                    // product code in the value name rather than its data.
                    String productcode = GetUnPackedGuid(ValueName);
                    logger.Add(string.Format("[{0}] Product Code: {1}", Name, productcode));
                    // Replacing GUID makes the base check below look up this product code instead
                    // of GUID_APP.
                    GUID = productcode;
                }
                else
                {
                    return false;
                }
            }
            else
            {
                logger.Add(string.Format("[{0}] Upgrade Code not found on PC",
                                     Name));
                return false;
            }

            // This is reached only when a product code was read from the upgrade code key.
            return base.CheckMSIInstalled();
        }

        /// <summary>
        /// SR Install check 
        /// 1. Check to see if registry keys exist
        /// 2. Check to see if install directory exist
        /// 3. Check to be sure the application exist
        /// 4. Check the version
        /// </summary>
        /// <returns></returns>
        protected override bool CheckOldInstall()
        {
            RegistryKey hklm = Registry.LocalMachine;
            hklm = hklm.OpenSubKey(REG_APP_PATH);

            try
            {
                //First, check to see if there are any of the registry keys that we need.
                if (hklm == null)
                {
                    logger.Add("Service Report registry key was not found" );
                    CurrentState = STWInstallStates.NotInstalled;
                    return false;
                }

                string location = "";

                //Next, check to see if the installed path is still there
                location = (string) hklm.GetValue(REG_EXE_LOCATION);
                // If the value is absent, location is null and Length throws. The catch then sets
                // Unknown.
                if (location.Length == 0)
                {
                    logger.Add("Possible corrupted implementation of Service Report \n Location key not found in registry");
                    CurrentState = STWInstallStates.Unknown;
                    return false;
                }

                location = Path.Combine(location, CurrentEXE);

                //Third, Check to see if the application is still there.
                if (!File.Exists(location))
                {
                    logger.Add("Possible corrupted implementation of Service Report \n Executable not found in file system");
                    logger.Add(location);
                    CurrentState = STWInstallStates.Unknown;
                    return false;
                }

                //Next, get the version of the installed application
                FileVersionInfo fileInfo = FileVersionInfo.GetVersionInfo(location);

                Version fileVersion = new Version(fileInfo.FileMajorPart,
                                                  fileInfo.FileMinorPart,
                                                  fileInfo.FileBuildPart,
                                                  fileInfo.FilePrivatePart);
                InstalledVersion = fileVersion;
                
                // CurrentState is not set here; DetectCurrentState decides it from
                // InstalledVersion.
                return true;

            }
            catch (Exception ex)
            {
                logger.Add("Possible corrupted implementation of Service Report");
                logger.Add(ex.Message);
                logger.Add(ex.StackTrace);
                CurrentState = STWInstallStates.Unknown;
                return false;
            }
            finally
            {
                // This runs on every path, including the early returns, so the opened key is
                // always released.
                if (hklm != null) hklm.Close();
            }
        }

        #endregion
    }
}
