/*
 * Sets up BaseInstaller for one application and changes three of its steps. InitializeSettings
 * finds the setup folder on the install media, sets the install path and reads ProductVersion from
 * the MSI's Property table to set SourceVersion. StartInstall adds reinstall properties for an
 * upgrade and then hands off to the base install. DetectCurrentState keeps the base result unless
 * it is a version-comparison state, and then marks majors below 8 as OutOfDate.
 */
using System;
using System.IO;
using System.Text;
using System.Diagnostics;
using System.Media;
using Microsoft.Win32;
using Bellatec.MasterInstaller.BusinessLogic;

using Bellatec.MasterInstaller;
using Bellatec.MasterInstaller.MSI;

namespace Bellatec.MasterInstaller.BusinessLogic.Installers
{
    internal class SISDVDInstaller : BaseInstaller
    {
        private const string GUID_APP = "{FB60CA06-8A5C-4866-96ED-C9E40DB0D733}";
        private const string APP_NAME = "SIS DVD";
        private const string REG_APP_PATH = @"SOFTWARE\Bellatec Inc.\SIS\Paths";
        private const string REG_EXE_LOCATION = "root.path";
        private const string EXE_FILE_LOC = "bin";
        private const string EXE_FILE_NAME = "sis.exe";
        private const string SETUP_FILE_LOC = "SIS";
        private const string SETUP_FILE_APP = "setup.exe";
        private const int SLEEP_AMOUNT = 500;
        /// <summary>
        /// This limit is larger than the 1000000 used by the other installers and allows 3000 steps
        /// of 500.
        /// </summary>
        private const int SLEEP_MAX = 1500000;
        private const string DEFAULT_PATH = @"Bellatec\SIS";
        private const string PROCESS_NAME = "SIS";
        private const string MSI_FILE_APP = "Service Information System.msi";
        private const string APP_ADVERTISEMENT = "SIS_{0}.rtf";
        private const string APP_EULA = "SIS_EULA_{0}.rtf";

        public SISDVDInstaller()
            : base()
        {
            GUID = GUID_APP;
            Name = APP_NAME;
            ApplicationIcon = MasterInstaller.Properties.Resources.SIS;
            BannerImage = MasterInstaller.Properties.Resources.SIS;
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
            logger.Add("Constructor: SIS DVD GUID: " + GUID_APP);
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

        public override int StartInstall(bool Silent)
        {
            if (this.Action == STWInstallActions.Upgrade)
            {
                // REINSTALL=ALL with REINSTALLMODE=vamus reinstalls every feature from the source.
                // It re-caches the package, rewrites all files, rewrites machine and user registry
                // data and restores shortcuts, and Reboot=ReallySuppress prevents a restart. For
                // other actions MSICommandInstructions is left unchanged.
                MSICommandInstructions = " REINSTALL=ALL REINSTALLMODE=vamus RebootYesNo=No Reboot=ReallySuppress ";
            }
            return base.StartInstall(Silent);
        }

        protected override int InitializeSettings()
        {
            // SourcePath is the SIS folder under the location GetInstallLocations returns.
            // SetInstallPath runs before the existence check, so it runs even when the media lacks
            // the folder.
            SourcePath = System.IO.Path.Combine(STWInstallUtility.GetInstallLocations(), SetupLocation);
            SetInstallPath();
            if (!System.IO.Directory.Exists(SourcePath))
            {
                logger.Add(string.Format("[{0}] Application Install not found on the media: {1}", Name, SourcePath));
                return -1;
            }
            else
            {
                logger.Add(string.Format("[{0}] Application Install found: {1}", Name, SourcePath));
            }
            string tempAppVersion = "";
            try
            {
                // The MSI named by InstallerMSI is opened read-only, only to read one property.
                Database msiDatabase =
                        new Database(System.IO.Path.Combine(SourcePath, InstallerMSI),
                            Database.OpenMode.ReadOnly);

                // Query the ProductVersion property
                View appView = msiDatabase.OpenView("SELECT * FROM Property WHERE Property.Property = 'ProductVersion'");

                // Now execute the statement to actually open the table
                appView.Execute();

                // Fetch the first record in the view
                Record appRecord = appView.Fetch();

                // Get the product version
                tempAppVersion = appRecord.GetString(2);

                // Close the view
                appView.Close();

            }
            catch (Exception e)
            {
                // Any exception while opening or reading the MSI returns -1 and leaves
                // SourceVersion as it was.
                logger.Add(string.Format("[{0}] Invalid MSI record read: {1}", Name, SourcePath));
                logger.Add(string.Format("[{0}] Exception: {1}", Name, e.Message));
                return -1;
            }


            Version tempVer = new Version(tempAppVersion);
            // Version reports missing parts as -1, and Math.Max turns them into 0, so "8.1"
            // becomes 8.1.0.0. MinorRevision is the low 16 bits of Revision.
            SourceVersion = new Version(tempVer.Major, Math.Max(0,tempVer.Minor), Math.Max(0,tempVer.Build), Math.Max(0,(int)tempVer.MinorRevision));
            return 0;
        }

        protected override STWInstallStates DetectCurrentState()
        {
            // NotInstalled, Newer and Existing from the base pass through unchanged, and only the
            // remaining states are checked further.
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
            // A major below 8, for example 7.5, becomes OutOfDate. A major of 8 or higher keeps
            // the state the base set.
            if (InstalledVersion.Major < 8)
            {
                CurrentState = STWInstallStates.OutOfDate;
            }
            logger.Add(string.Format("[{0}] Version State Final: {1}", Name, CurrentState));
            return CurrentState;
        }

    }
}
