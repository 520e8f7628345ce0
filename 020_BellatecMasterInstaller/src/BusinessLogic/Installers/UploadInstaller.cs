/*
 * Sets up BaseInstaller for one application and changes its MSI lookup, state detection and
 * installation. CheckMSIInstalled reads the product code registered under a fixed Windows
 * Installer upgrade-code key, stores the unpacked code in GUID and then runs the base check.
 * DetectCurrentState marks major versions of 8 and lower as OutOfDate. StartInstall copies
 * Config.xml aside before an upgrade from major 10 or lower, runs the base install and copies the
 * file back, warning the user if the restore fails.
 */
using System;
using System.IO;
using System.Diagnostics;
using System.Windows.Forms;
using System.Media;
using Microsoft.Win32;
using Bellatec.MasterInstaller.BusinessLogic;

namespace Bellatec.MasterInstaller.BusinessLogic.Installers
{
    internal class UploadInstaller : BaseInstaller
    {
        private const string GUID_APP = "{9E68A6CA-8ECA-415D-A18B-C93298D35030}";
        public const string APP_NAME = @"DBS Upload Utility";
        private const string REG_APP_PATH = @"SOFTWARE\Bellatec Inc.\SIMS DBS Upload Utility";
        private const string REG_EXE_LOCATION = "Location";
        private const string EXE_FILE_LOC = "";
        private const string EXE_FILE_NAME = "STWTODBS.exe";
        private const string SETUP_FILE_LOC = "Upload Utility";
        private const string SETUP_FILE_APP = "Setup.exe";
        private const string MSI_FILE_APP = "DBS Upload Utility.msi";
        private const int SLEEP_AMOUNT = 500;
        private const int SLEEP_MAX = 1000000;
        private const string DEFAULT_PATH = @"Bellatec\DBS Upload Utility";
        private const string PROCESS_NAME = "STWTODBS";
        private const string APP_ADVERTISEMENT = "UU_{0}.rtf";
        private const string APP_EULA = "STW_EULA_{0}.rtf";
        /// <summary>
        /// Under an UpgradeCodes key, each value name is the packed form of an installed product
        /// code that belongs to this upgrade code.
        /// </summary>
        private const string REG_UPGRADE_CODE = @"SOFTWARE\Microsoft\Windows\CurrentVersion\Installer\UpgradeCodes\F6D44FBCF6B756944B16EFF308D24F71";
        public UploadInstaller()
            : base()
        {
            GUID = GUID_APP;
            Name = APP_NAME;
            ApplicationIcon = MasterInstaller.Properties.Resources.UploadUtility;
            BannerImage = MasterInstaller.Properties.Resources.UploadUtility;
            InstallPath = System.IO.Path.Combine(
                Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles),
                DEFAULT_PATH);
            InstallerApp = SETUP_FILE_APP;
            InstallerMSI = MSI_FILE_APP;
            SleepAmount = SLEEP_AMOUNT;
            SleepMax = SLEEP_MAX;
            CurrentRegLoc = REG_APP_PATH;
            CurrentRegValue = REG_EXE_LOCATION;
            CurrentEXE = System.IO.Path.Combine(EXE_FILE_LOC, EXE_FILE_NAME);
            SetupLocation = SETUP_FILE_LOC;
            AdvertisementFile = APP_ADVERTISEMENT;
            EULAFile = APP_EULA;
            logger.Add("Constructor: DBS Upload Utility GUID: " + GUID_APP);
        }

        public override bool IsRunning()
        {
            Process[] p;
            p = Process.GetProcessesByName(PROCESS_NAME);
            if (p.Length > 0)
            {
                return true;
            }
            return false;
        }

        protected override STWInstallStates DetectCurrentState()
        {
            STWInstallStates retVal = base.DetectCurrentState();
            switch (retVal)
            {
                case STWInstallStates.NotInstalled:
                    return retVal;
                case STWInstallStates.Newer:
                    return retVal;
                case STWInstallStates.Existing:
                    return retVal;
                default:
                    break;
            }
            // Unlike the SIS check, 8 itself counts here: 8.x becomes OutOfDate, while 9.0 keeps
            // the base state.
            if (InstalledVersion.Major <= 8)
            {
                CurrentState = STWInstallStates.OutOfDate;
            }

            logger.Add(string.Format("[{0}] Version State Final: {1}", Name, CurrentState));
            return CurrentState;
        }

        protected override bool CheckMSIInstalled()
        {
            logger.Add(string.Format("[{0}] Upgrade Code found on PC: {1}", Name, REG_UPGRADE_CODE));
            RegistryKey reg = Registry.LocalMachine;
            reg = reg.OpenSubKey(REG_UPGRADE_CODE);
            if (reg != null)
            {
                logger.Add(string.Format("[{0}] Upgrade Code found on PC", Name));
                string[] names = reg.GetValueNames();
                // Only the first value name is used. A key with no values returns false without
                // running the base check.
                string ProductCode = names.Length > 0 ? names[0] : "";  //Should only be one value.
                if (ProductCode.Length > 0 )
                {
                    string MSIProductCode = GetUnPackedGuid(ProductCode);   //Unpack guid
                    logger.Add(string.Format("[{0}] Product Code: {1}", Name, MSIProductCode));
                    // GUID is replaced with the product code found on this PC, so the base check
                    // at the end runs with that code and not with GUID_APP.
                    GUID = MSIProductCode;
                }
                else
                {
                    return false;   //No installed version found.
                }
            }
            else
            {
                logger.Add(string.Format("[{0}] Upgrade Code not found on PC", Name));
                return false;
            }
            return base.CheckMSIInstalled();
        }

        public override int StartInstall(bool Silent)
        {
            InstallingState = STWInstallerState.Installing;
            elapsedTime = 0;
            bool archiveConfig = false;
            string tempConfig = "";
            string configLocFile = "";
            // Archiving happens only for an upgrade whose installed major version is 10 or lower;
            // for example 9.2 qualifies and 11.0 does not.
            if (Action == STWInstallActions.Upgrade && InstalledVersion.Major <= 10)    //Save Config.xml if we are upgrading
            {
                logger.Add(string.Format("[{0}] Archiving Config.xml", Name));
                archiveConfig = true;
                // The live file sits under the common application data folder, and the copy goes
                // to the local application data folder as tempConfig.xml.
                configLocFile = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + @"\Bellatec\SIMS DBS Upload Utility\Config.xml";
                tempConfig = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) + @"\tempConfig.xml";
                logger.Add(string.Format("[{0}] Checking for file {1}", Name, configLocFile));
                // If Config.xml is missing, nothing is copied, and the install goes ahead anyway.
                if (File.Exists(configLocFile))
                {
                    logger.Add(string.Format("[{0}] Copying Config.xml to new location: {1}", Name, tempConfig));
                    // The overwrite flag replaces any tempConfig.xml left from an earlier run.
                    File.Copy(configLocFile, tempConfig, true);
                }
            }
            // The base install's return value is passed back unchanged, whatever happens during
            // the restore.
            int retVal = base.StartInstall(Silent);
            try
            {   //See if we need to restore the config
                // The restore runs whether the install succeeded or failed, and it overwrites the
                // Config.xml the new install put in place.
                if (archiveConfig == true)
                {
                    logger.Add("Upload Utility:  Restoring Config.xml");
                    if (File.Exists(tempConfig))
                    {
                        logger.Add(string.Format("[{0}] Copying From {1} to {2}", Name, tempConfig, configLocFile));
                        File.Copy(tempConfig, configLocFile, true);
                    }
                }
            }
            catch (Exception ex)
            {
                // Only the restore is guarded. An exception from the archive copy before the
                // install is not caught here and propagates to the caller.
                logger.Add(string.Format("[{0}] Restoring Config.xml failed: {1}", Name, ex.Message));
                // Shown in the silent pass too: the master installer's own window is still up.
                MessageBox.Show(string.Format("The saved configuration could not be restored to {0}. A copy is kept at {1}.", configLocFile, tempConfig), APP_NAME, MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
            return retVal;
        }

        private void CopyConfig()
        {
        }
    }
}
