/*
 * Configures the shared base installer for the Technical Analysis application. The constructor
 * fills the inherited settings: product GUID, the registry key and value naming the install
 * location, the executable path, setup and MSI names, polling interval and limit, and
 * advertisement and EULA file patterns. DetectCurrentState defers to the base detection and only
 * reinterprets some of its results, while IsRunning treats either of two process names as a
 * running copy.
 */
using System;
using System.Diagnostics;
using System.IO;
using Microsoft.Win32;

using Bellatec.MasterInstaller.Properties;

namespace Bellatec.MasterInstaller.BusinessLogic.Installers
{

    internal class TAInstaller : BaseInstaller
    {

        private const string GUID_APP = "{95CF0B25-DF61-4D34-B68E-004FAC24CE0B}";
        private const string APP_NAME = "Technical Analysis";
        private const string REG_APP_PATH = @"SOFTWARE\Bellatec Inc.\STW\APP_0D\General";
        private const string REG_EXE_LOCATION = "Location";

        private const string EXE_FILE_LOC = "BIN";
        private const string EXE_FILE_NAME = "TAServer.exe";

        private const string SETUP_FILE_LOC = @"TA";
        private const string SETUP_FILE_APP = "setup.exe";
        private const string MSI_FILE_APP = "Technical Analysis.msi";

        private const int SLEEP_AMOUNT = 500;
        private const int SLEEP_MAX = 1000000;

        private const string DEFAULT_PATH = @"Bellatec\TA";
        private const string PROCESS_NAME = "TAServer";
        /// <summary>
        /// Second process name that IsRunning checks after TAServer.
        /// </summary>
        private const string PROCESS_NAMETA = "TA";

        private const string APP_ADVERTISEMENT = "TA_{0}.rtf";
        private const string APP_EULA = "TA_EULA_{0}.rtf";
        public TAInstaller()
        {
            GUID = GUID_APP;
            Name = APP_NAME;

            ApplicationIcon = Resources.TA;
            BannerImage = Resources.TA;

            InstallPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles),
                                       DEFAULT_PATH);
            InstallerApp = SETUP_FILE_APP;
            InstallerMSI = MSI_FILE_APP;

            SleepAmount = SLEEP_AMOUNT;
            SleepMax = SLEEP_MAX;

            CurrentRegLoc = REG_APP_PATH;
            CurrentRegValue = REG_EXE_LOCATION;
            // A relative path, BIN\TAServer.exe, not an absolute one.
            CurrentEXE = Path.Combine(EXE_FILE_LOC, EXE_FILE_NAME);
            SetupLocation = SETUP_FILE_LOC;
            AdvertisementFile = APP_ADVERTISEMENT;
            EULAFile = APP_EULA;
            logger.Add("Constructor: Technical Analysis GUID: " + GUID_APP);
            
        }

        /****************************************************
         * Technical Analysis Specific Methods
         ***************************************************/
        protected override STWInstallStates DetectCurrentState()
        {
            STWInstallStates state = base.DetectCurrentState();

            // NotInstalled, Newer and Existing pass through unchanged; every other state falls
            // through to the version check below.
            switch (state)
            {
                case STWInstallStates.NotInstalled:
                case STWInstallStates.Newer:
                case STWInstallStates.Existing:
                    return state;
                default:
                    break;
            }

            // A major version of exactly 2004, e.g. 2004.1.0.0, becomes Upgradeable; any other
            // major keeps whatever CurrentState already holds.
            int TAVersion = InstalledVersion.Major;
            if (TAVersion == 2004)
            {
                CurrentState = STWInstallStates.Upgradeable;
            }


            // Returns the inherited CurrentState field rather than the local state, so the value
            // reported is the one the base class stored.
            return CurrentState;
        }

        #region TA Overrides

        /// <summary>
        /// Override the normal method and now also check to see if the STW "launcher"
        /// is running as well as the old legacy "launcher"
        /// </summary>
        /// <returns></returns>
        public override bool IsRunning()
        {
            // GetProcessesByName matches names without the .exe extension.
            Process[] processes = Process.GetProcessesByName(PROCESS_NAME);
            if (processes.Length > 0)
            {
                return true;
            }
            // Reached only when no TAServer process exists; a process named TA also counts as
            // running.
            processes = Process.GetProcessesByName(PROCESS_NAMETA);
            if (processes.Length > 0)
            {
                return true;
            }


            return false;

        }


        #endregion
    }
}
