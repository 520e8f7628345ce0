/*
 * Sets up BaseInstaller for one application and replaces three of its steps: installing, detecting
 * the installed state and checking for running processes. StartInstall writes an embedded response
 * file into a temp folder and picks setup.exe or MSIExec arguments for the requested action. It
 * then starts the process and polls eventHandled until it turns true or the summed sleep time
 * passes SleepMax. Exit codes 0 and 3010 count as Completed. DetectCurrentState reads the major
 * version found by CheckOldInstall: majors above 2008 count as Newer and the rest as Upgradeable.
 */
using System;
using System.IO;
using System.Diagnostics;
using System.Threading;
using System.Windows.Forms;
using Microsoft.Win32;
using System.Security.Principal;
using Bellatec.MasterInstaller.BusinessLogic;

namespace Bellatec.MasterInstaller.BusinessLogic.Installers
{
    internal class DataTechInstaller : BaseInstaller
    {
        private const string GUID_APP = "{B7326A8A-65FB-4A66-81DF-62B865B30FBA}";
        private const string APP_NAME = "Cat Data Technician";
        private const string REG_APP_PATH = @"SOFTWARE\Bellatec Inc.\DataTechnician";
        private const string REG_EXE_LOCATION = "InstallFolder";
        private const string EXE_FILE_LOC = "";
        private const string EXE_FILE_NAME = "DataTechnician.exe";
        private const string SETUP_FILE_LOC = "Data Technician";
        private const string SETUP_FILE_APP = "setup.exe";
        private const int SLEEP_AMOUNT = 500;
        private const int SLEEP_MAX = 1000000;
        private const string DEFAULT_PATH = @"Bellatec\DataTechnician";
        private const string PROCESS_NAME = "DataTechnician";
        private const string PROCESS_NAME2 = "DATATE~1";
        private const string APP_ADVERTISEMENT = "DT_{0}.rtf";

        public DataTechInstaller()
            : base()
        {
            GUID = GUID_APP;
            Name = APP_NAME;
            ApplicationIcon = MasterInstaller.Properties.Resources.DataTech;
            BannerImage = MasterInstaller.Properties.Resources.DataTech;
            InstallPath = System.IO.Path.Combine(
                Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles),
                DEFAULT_PATH);
            InstallerApp = SETUP_FILE_APP;
            SleepAmount = SLEEP_AMOUNT;
            SleepMax = SLEEP_MAX;
            CurrentRegLoc = REG_APP_PATH;
            CurrentRegValue = REG_EXE_LOCATION;
            CurrentEXE = System.IO.Path.Combine(EXE_FILE_LOC, EXE_FILE_NAME);
            SetupLocation = SETUP_FILE_LOC;
            AdvertisementFile = APP_ADVERTISEMENT;
            logger.Add("Constructor: Cat Data Technician GUID: " + GUID_APP);
        }

        public override int StartInstall(bool Silent)
        {
            bool copiedToLocal = false; //Install directory is an UNC or does not allow for exe file to run.

            // The state is set to Installing first and is overwritten with Ignored just below when
            // the action is Ignore.
            InstallingState = STWInstallerState.Installing;
            elapsedTime = 0;
            logger.Add("--------------Calling Installation: " + Name + "--------------");

            myProcess = new Process();
            myProcess.Exited += new EventHandler(myProcess_Exited);
            // The polling loop below waits until this flag turns true, so it must be false before
            // the process starts, or a value left from an earlier run would end the wait at once.
            eventHandled = false;
            // Ignore returns -1 with state Ignored before any file is written or any process is
            // started.
            if (Action == STWInstallActions.Ignore)
            {
                InstallingState = STWInstallerState.Ignored;
                return -1;
            }
            // The temp folder is named after the product GUID. CreateDirectory does nothing if the
            // folder already exists.
            string InstallTempFolder = System.IO.Path.GetTempPath() + @"\" + GUID_APP;
            Directory.CreateDirectory(InstallTempFolder);
            // For a ClickOnce network deployment, CopyInstallLocally is called here as well; only
            // the result of the later call is kept.
            if (System.Deployment.Application.ApplicationDeployment.IsNetworkDeployed)
            {
                CopyInstallLocally();
            }
            // Writes the embedded DTInstall resource to DTInstall.iss. A silent default install
            // passes this file to setup through /f1 as its response file.
            string destinationFile = InstallTempFolder + @"\DTInstall.iss"; 
            logger.Add("Creating temp ISS file for uninstall: " + destinationFile);
            byte[] data = MasterInstaller.Properties.Resources.DTInstall;
            // FileMode.Create overwrites any DTInstall.iss left from an earlier run.
            using (FileStream s = new FileStream(destinationFile, FileMode.Create))
                for (int i = 0; i < data.Length; i++)
                    s.WriteByte(data[i]);
            logger.Add("Temp file created successfully");
            // copiedToLocal decides at the end whether SourcePath is deleted, and that happens
            // only after a successful run.
            copiedToLocal = CopyInstallLocally();
            {
                ProcessStartInfo startInfo = new ProcessStartInfo();
                // FileName is built from SourcePath as it stands after CopyInstallLocally. Only
                // the Uninstall branch replaces it, with MSIExec.
                startInfo.FileName = System.IO.Path.Combine(this.SourcePath, this.InstallerApp);
                startInfo.CreateNoWindow = true;
                startInfo.UseShellExecute = true;

                // The log name joins the common application data folder, Bellatec\Installer, the
                // product name and Environment.TickCount, for example Cat Data
                // Technician123456.log, so repeated runs get different files.
                string InstallLogFile = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + @"\Bellatec\Installer\" + Name + System.Environment.TickCount + ".log";
                logger.Add("MSI Logger: " + InstallLogFile);
                // Every backslash is doubled before the path goes into the argument strings, so
                // C:\ProgramData\a.log becomes C:\\ProgramData\\a.log.
                InstallLogFile = InstallLogFile.Replace(@"\", @"\\");
                switch (Action)
                {
                    // Uninstall calls msiexec /x with the product GUID and a verbose log (/L*v),
                    // and adds /qn for no UI when silent.
                    case STWInstallActions.Uninstall:
                        startInfo.FileName = "MSIExec.exe";
                        if (Silent)
                        {
                            startInfo.Arguments = "/x " + GUID + " /qn /L*v \"" + InstallLogFile + "\"";
                        }
                        else
                        {
                            startInfo.Arguments = "/x " + GUID + " /L*v \"" + InstallLogFile + "\"";
                        }
                        break;
                    // For Repair, /v hands the quoted text on to msiexec and the escaped \" marks
                    // keep the log path quoted inside it. /s and /qn make it silent.
                    case STWInstallActions.Repair:
                        if (Silent)
                        {
                            startInfo.Arguments = "/s /v\"/qn /L*v \\\"" + InstallLogFile + "\\\"\"";
                        }
                        else
                        {
                            startInfo.Arguments = "/v\"/L*v \\\"" + InstallLogFile + "\\\"\"";
                        }
                        break;
                    // Install, Upgrade and any other action take this branch. /f2 sets setup's log
                    // file, and only the silent form adds /s and the /f1 response file.
                    default:
                        if (Silent)
                        {
                            startInfo.Arguments = "/s /f1\"" + destinationFile + "\" /f2\"" + InstallLogFile + "\"";
                        }
                        else
                        {
                            startInfo.Arguments = "/f2\"" + InstallLogFile + "\""; 
                        }
                        break;
                }

                // If starting fails, for example because setup.exe is missing, the state becomes
                // Failed and -1 is returned without waiting.
                try
                {
                    // Without EnableRaisingEvents the Exited event never fires, and the loop would
                    // run until the timeout.
                    myProcess.EnableRaisingEvents = true;
                    logger.Add("Calling Installation: " + startInfo.FileName + " " + startInfo.Arguments);
                    startInfo.ErrorDialog = true;
                    myProcess.StartInfo = startInfo;
                    myProcess.Start();
                    logger.Add("Install Process Started");
                }
                catch (Exception e)
                {
                    logger.Add(string.Format("An error occurred trying to print \"{0}\"\n", e.Message));
                    InstallingState = STWInstallerState.Failed;
                    return -1;
                }
                logger.Add("");
                // Each pass adds SleepAmount before the check. With 500 and 1000000 the loop
                // breaks on the 2001st pass after 2000 sleeps, about 1000 seconds.
                while (!eventHandled)
                {
                    logger.AppendToLine(".");
                    elapsedTime += this.SleepAmount;
                    if (elapsedTime > SleepMax)
                    {
                        logger.Add("Quitting Install Process (Timeout)");
                        break;
                    }
                    Thread.Sleep(this.SleepAmount);
                }
                myProcess.Exited -= new EventHandler(myProcess_Exited);
                logger.Add("Install Completed");
                // 3010 is the Windows Installer code for success with a restart required, so it
                // counts as Completed too.
                if (SetupExitCode == 0 || SetupExitCode == 3010)
                {
                    InstallingState = STWInstallerState.Completed;
                }
                else
                {
                    InstallingState = STWInstallerState.Failed;
                }
                // The local copy is deleted only when it was made and the run completed; a failed
                // run leaves it in place.
                if (copiedToLocal && InstallingState == STWInstallerState.Completed)
                {
                    logger.Add("Deleting the local directory: " + SourcePath);
                    Directory.Delete(SourcePath, true);
                }
                return SetupExitCode;
            }

        }
        /// <summary>
        /// This does not call the base detection. InstalledVersion is read only after
        /// CheckOldInstall returns true, and otherwise the state is NotInstalled.
        /// </summary>
        protected override STWInstallStates DetectCurrentState()
        {
            if ( CheckOldInstall() )
            {
                logger.Add(string.Format("[{0}] DetectCurrentState: Found Old Install", Name));
            }
            else
            {
                logger.Add(string.Format("[{0}] DetectCurrentState:  Version not found", Name));
                CurrentState = STWInstallStates.NotInstalled;
                return CurrentState;
            }
            logger.Add(string.Format("[{0}] Version Detected on the PC: {1}.{2}.{3}.{4}", Name, InstalledVersion.Major, InstalledVersion.Minor, InstalledVersion.Build, InstalledVersion.MinorRevision));
            // The major version is compared with 2008: a major of 2009 gives Newer, and 2008 or
            // lower gives Upgradeable. No path here yields Existing.
            if (InstalledVersion.Major > 2008)
            {
                CurrentState = STWInstallStates.Newer;
            }
            else if (InstalledVersion.Major <= 2008)
            {
                CurrentState = STWInstallStates.Upgradeable;
            }
            logger.Add(string.Format("[{0}] DetectCurrentState: End State = {1}", Name, CurrentState.ToString()));
            return CurrentState;
        }
        /// <summary>
        /// Returns true if a process named DataTechnician or DATATE~1 is found.
        /// </summary>
        public override bool IsRunning()
        {
            Process[] p;

            p = Process.GetProcessesByName(PROCESS_NAME);
            if (p.Length > 0)
            {
                return true;
            }

            p = Process.GetProcessesByName(PROCESS_NAME2);
            if (p.Length > 0)
            {
                return true;
            }

            return false;
        } 
    }
}
