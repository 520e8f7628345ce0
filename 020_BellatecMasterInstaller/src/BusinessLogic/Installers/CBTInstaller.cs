/*
 * Sets up the shared BaseInstaller machinery for one application. The constructor fills in its
 * identity, icon and banner, default install path, setup and MSI file names, registry location of
 * the installed folder, executable path, advertisement and EULA file patterns, and polling
 * timings. Everything else is left to the base class except the running check, which this subclass
 * replaces with a test for two process names.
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
    internal class CBTInstaller : BaseInstaller
    {
        private const string GUID_APP = "{F8B92A31-A52D-49C2-B228-A793FF6A8FD8}";
        public const string APP_NAME = "Component Based Troubleshooting (CBT)";
        private const string REG_APP_PATH = @"SOFTWARE\Bellatec Inc.\STW\APP_0E\General";
        private const string REG_EXE_LOCATION = "InstLocation";
        private const string EXE_FILE_LOC = "Bin";
        private const string EXE_FILE_NAME = "CBTOleServer.exe";
        private const string SETUP_FILE_LOC = "CBT";
        private const string SETUP_FILE_APP = "Setup.exe";
        /// <summary>
        /// SLEEP_AMOUNT and SLEEP_MAX are handed to SleepAmount and SleepMax; 1000000 / 500 allows
        /// 2000 steps of the interval.
        /// </summary>
        private const int SLEEP_AMOUNT = 500;
        private const int SLEEP_MAX = 1000000;
        private const string DEFAULT_PATH = @"Bellatec\CBT";
        private const string PROCESS_NAME = "CBTOleServer";
        private const string PROCESS_NAMECBT = "CBT";
        private const string MSI_FILE_APP = "Component Based Troubleshooting (CBT).msi";
        /// <summary>
        /// Both patterns keep a {0} placeholder, which is filled in wherever AdvertisementFile and
        /// EULAFile are formatted.
        /// </summary>
        private const string APP_ADVERTISEMENT = "CBT_{0}.rtf";
        private const string APP_EULA = "CBT_EULA_{0}.rtf";
        public CBTInstaller()
            : base()
        {
            GUID = GUID_APP;
            Name = APP_NAME;
            ApplicationIcon = MasterInstaller.Properties.Resources.CBT;
            BannerImage = MasterInstaller.Properties.Resources.CBT;
            InstallPath = System.IO.Path.Combine(
                Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles),
                DEFAULT_PATH);
            InstallerApp = SETUP_FILE_APP;
            InstallerMSI = MSI_FILE_APP;
            SleepAmount = SLEEP_AMOUNT;
            SleepMax = SLEEP_MAX;
            CurrentRegLoc = REG_APP_PATH;
            CurrentRegValue = REG_EXE_LOCATION;
            // Path.Combine gives the relative path Bin\CBTOleServer.exe.
            CurrentEXE = System.IO.Path.Combine(EXE_FILE_LOC, EXE_FILE_NAME);
            SetupLocation = SETUP_FILE_LOC;
            AdvertisementFile = APP_ADVERTISEMENT;
            EULAFile = APP_EULA;
            logger.Add("Constructor: Component Based Troubleshooting (CBT) GUID: " + GUID_APP);
        }

        /// <summary>
        /// Returns true if either CBTOleServer or CBT has at least one process. GetProcessesByName
        /// matches the process name without the .exe extension.
        /// </summary>
        public override bool IsRunning()
        {
            Process[] p;
            //Special Running checkfor CBTOleServer.exe
            p = Process.GetProcessesByName(PROCESS_NAME);
            if (p.Length > 0)
            {
                return true;
            }
            //Special Running checkfor CBT.exe
            p = Process.GetProcessesByName(PROCESS_NAMECBT);
            if (p.Length > 0)
            {
                return true;
            }
            return false;
        }

    }
}
