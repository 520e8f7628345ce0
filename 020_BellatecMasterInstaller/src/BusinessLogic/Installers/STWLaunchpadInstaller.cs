/*
 * Sets up the shared BaseInstaller machinery for one application. The constructor fills in its
 * GUID, name, images, default install path, setup and MSI file names, registry location of the
 * installed folder, executable name, advertisement and EULA patterns, and polling timings. The
 * base class does the rest, and only the running check is replaced here.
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
    internal class STWLaunchpadInstaller : BaseInstaller
    {
        private const string GUID_APP = "{E68E4DC3-EDEC-415F-B24A-1C86C3E16B9F}";
        private const string APP_NAME = @"STW Launchpad";
        private const string REG_APP_PATH = @"SOFTWARE\Bellatec\STW Launchpad";
        private const string REG_EXE_LOCATION = "Directory";
        private const string EXE_FILE_LOC = "";
        private const string EXE_FILE_NAME = "STWLaunchpad.exe";
        private const string SETUP_FILE_LOC = "STW Launchpad";
        private const string SETUP_FILE_APP = "Setup.exe";
        private const int SLEEP_AMOUNT = 500;
        private const int SLEEP_MAX = 1000000;
        private const string DEFAULT_PATH = @"Bellatec\STW Launchpad";
        private const string PROCESS_NAME = "STWLaunchpad";
        private const string MSI_FILE_APP = "STW Launchpad.msi";
        private const string APP_ADVERTISEMENT = "STW_{0}.rtf";
        private const string APP_EULA = "STW_EULA_{0}.rtf";

        public STWLaunchpadInstaller()
            : base()
        {
            GUID = GUID_APP;
            Name = APP_NAME;
            ApplicationIcon = MasterInstaller.Properties.Resources.STW;
            BannerImage = MasterInstaller.Properties.Resources.STW;
            InstallPath = System.IO.Path.Combine(
                Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles),
                DEFAULT_PATH);
            InstallerApp = SETUP_FILE_APP;
            InstallerMSI = MSI_FILE_APP;
            SleepAmount = SLEEP_AMOUNT;
            SleepMax = SLEEP_MAX;
            CurrentRegLoc = REG_APP_PATH;
            CurrentRegValue = REG_EXE_LOCATION;
            // EXE_FILE_LOC is empty, so Path.Combine returns just STWLaunchpad.exe.
            CurrentEXE = System.IO.Path.Combine(EXE_FILE_LOC, EXE_FILE_NAME);
            SetupLocation = SETUP_FILE_LOC;
            AdvertisementFile = APP_ADVERTISEMENT;
            EULAFile = APP_EULA;
            // Name has already been assigned above, so the log line shows the application name.
            logger.Add(string.Format("[{0}] Constructor: GUID={1}", Name, GUID_APP));
        }

        /// <summary>
        /// Returns true if at least one STWLaunchpad process is running.
        /// </summary>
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

    }
}
