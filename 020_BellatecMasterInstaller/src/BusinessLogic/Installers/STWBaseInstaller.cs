/*
 * Installs, repairs or uninstalls one application package. Each concrete installer first sets its
 * configuration properties. Init then reads the setup version from the media, finds the install
 * path in the registry, compares the installed and source versions to set CurrentState, and loads
 * the advertisement and EULA text for the UI culture. StartInstall builds the command line, copies
 * network media to a temp folder if needed, starts the process, and polls eventHandled until
 * myProcess_Exited sets it or a silent run times out. CatETInstaller finds its product code
 * through an upgrade-code registry key and, before a silent upgrade, runs the old uninstaller with
 * a generated response file. Init must run before StartInstall, because InitializeSettings sets
 * SourcePath.
 */
using System;
using System.Collections;
using System.Windows.Forms;
using System.Text;
using System.Diagnostics;
using System.IO;
using System.Security;
using System.Threading;
using System.Drawing;
using Microsoft.Win32;

using Bellatec.MasterInstaller.MSI;
using Bellatec.MasterInstaller.Logger;
using Bellatec.MasterInstaller.Properties;

namespace Bellatec.MasterInstaller.BusinessLogic.Installers
{
    /// <summary>
    /// Subclasses implement IsRunning and set the configuration properties (registry location,
    /// setup folder, executable, file formats) in their constructor, before Init reads them.
    /// </summary>
    abstract class BaseInstaller : ISTWAppInstaller
    {
        #region Protected Variables

        /// <summary>
        /// The log that all progress and error lines of this installer are added to.
        /// </summary>
        protected LogString logger = LogString.GetLogString();
        /// <summary>
        /// The setup or uninstall process of the current run. StartInstall and UninstallOldET
        /// replace it, and SetupExitCode and the Exited handler read it, so it is only meaningful
        /// after Start.
        /// </summary>
        protected Process myProcess = null;

        /// <summary>
        /// Set by myProcess_Exited, which runs when the process ends. The polling loops in
        /// StartInstall and UninstallOldET wait on this flag, and each of them clears it before
        /// starting a process.
        /// </summary>
        protected bool eventHandled;
        /// <summary>
        /// Milliseconds counted by the polling loops. It adds SleepAmount on each pass rather than
        /// measuring the clock, so it is an estimate of the wait.
        /// </summary>
        protected int elapsedTime;

        #endregion

        #region Private Variables

        private string myGUID;
        private string myName;
        private string mySourcePath;
        private Version myInstalledVersion = new Version();
        private Version mySourceVersion = new Version();
        private string myInstallerAppFile;
        private string myInstallerMSI;
        private STWInstallStates myCurrentState;
        private STWInstallerState myInstallingState;

        private STWInstallActions action;
        private Image applicationIcon;
        private Image bannerImage;
        private string applicationDescription = ""; // Mono's RichTextBox.Rtf does not take null
        private string applicationEULA;
        private String installPath;
        /// <summary>
        /// Poll interval in milliseconds. It is also the amount added to elapsedTime on each pass
        /// of the wait loop.
        /// </summary>
        private int sleepAmount = 500; 
        /// <summary>
        /// Timeout in milliseconds for silent installs only: 1000000 ms is about 16.7 minutes
        /// unless a subclass sets SleepMax.
        /// </summary>
        private int sleepMax = 1000000;
        private string currentEXE;
        private string currentRegLoc;
        private string currentRegValue;
        private string setupLocation;
        private bool useCustomInstallLocation;
        private string commandInstructions;
        private string advertisementFile;
        /// <summary>
        /// Format string: {0} becomes the UI culture name in SetEULA, so "en-US" gives
        /// "STW_EULA_en-US.rtf".
        /// </summary>
        private string eulaFile = "STW_EULA_{0}.rtf";
        #endregion

        /// <summary>
        /// Subclasses report whether the target application is running.
        /// </summary>
        public abstract bool IsRunning();

        /// <summary>
        /// The setup's exit code. A Unix exit status keeps only its low 8 bits, so Windows Installer's
        /// 3010 (success, restart required) arrives as 194 here and is read back as 3010.
        /// </summary>
        protected int SetupExitCode
        {
            get { return Environment.OSVersion.Platform == PlatformID.Unix && myProcess.ExitCode == (3010 & 0xFF) ? 3010 : myProcess.ExitCode; }
        }

        #region Public Accessors
        public string GUID
        {
            get { return myGUID; }
            set { myGUID = value; }
        }

        public string Name
        {
            get { return myName; }
            set { myName = value; }
        }

        public string SourcePath
        {
            get { return mySourcePath; }
            set { mySourcePath = value; }
        }

        public Version InstalledVersion
        {
            get { return myInstalledVersion; }
            set { myInstalledVersion = value; }
        }

        public Version SourceVersion
        {
            get { return mySourceVersion; }
            set { mySourceVersion = value; }
        }

        public string InstallerApp
        {
            get { return myInstallerAppFile; }
            set { myInstallerAppFile = value; }
        }

        public string InstallerMSI
        {
            get { return myInstallerMSI; }
            set { myInstallerMSI = value; }
        }

        public STWInstallStates CurrentState
        {
            get { return myCurrentState; }
            set { myCurrentState = value; }
        }

        public STWInstallerState InstallingState
        {
            get { return myInstallingState; }
            set { myInstallingState = value; }
        }

        public STWInstallActions Action
        {
            get { return action; }
            set { action = value; }
        }

        public Image ApplicationIcon
        {
            set { this.applicationIcon = value; }
            get { return this.applicationIcon; }
        }

        public Image BannerImage
        {
            set { this.bannerImage = value; }
            get { return this.bannerImage; }
        }

        public string ApplicationDescription
        {
            set { this.applicationDescription = value; }
            get { return this.applicationDescription; }
        }

        public string ApplicationEULA
        {
            set { this.applicationEULA = value; }
            get { return this.applicationEULA; }
        }

        public string InstallPath
        {
            set { this.installPath = value; }
            get { return this.installPath; }
        }

        /// <summary>
        /// Both the sleep between polls and the increment of elapsedTime, so the silent timeout is
        /// measured in these steps.
        /// </summary>
        public int SleepAmount
        {
            set { this.sleepAmount = value; }
            get { return this.sleepAmount; }
        }

        public int SleepMax
        {
            set { this.sleepMax = value; }
            get { return this.sleepMax; }
        }

        public string CurrentEXE
        {
            set { this.currentEXE = value; }
            get { return this.currentEXE; }
        }

        public string CurrentRegLoc
        {
            set { this.currentRegLoc = value; }
            get { return this.currentRegLoc; }
        }

        public string CurrentRegValue
        {
            set { this.currentRegValue = value; }
            get { return this.currentRegValue; }
        }

        public string SetupLocation
        {
            set { this.setupLocation = value; }
            get { return this.setupLocation; }
        }

        /// <summary>
        /// When true, the default branch of StartInstall appends INSTALLDIR with InstallPath to
        /// MSICommandInstructions.
        /// </summary>
        public bool UseCustomInstallPath
        {
            set { this.useCustomInstallLocation = value; }
            get { return this.useCustomInstallLocation; }
        }

        /// <summary>
        /// Extra property text placed inside the quoted /v argument in repair (silent only) and
        /// install runs. StartInstall appends INSTALLDIR to it in place.
        /// </summary>
        public string MSICommandInstructions
        {
            set { this.commandInstructions = value; }
            get { return this.commandInstructions; }
        }

        public string AdvertisementFile
        {
            set { this.advertisementFile = value; }
            get { return this.advertisementFile; }
        }

        public string EULAFile
        {
            set { this.eulaFile = value; }
            get { return this.eulaFile; }
        }

        #endregion

        #region Public Methods

        /// <summary>
        /// The order matters: InitializeSettings sets SourcePath, SourceVersion and InstallPath,
        /// which DetectCurrentState reads. The return value is only InitializeSettings' 0 or -1,
        /// and state detection and text loading still run when the media folder is missing.
        /// </summary>
        public virtual int Init()
        {
            int ret = -1;
            ret = InitializeSettings();
            DetectCurrentState();
            SetAdvertisement();
            SetEULA();
            return ret;
        }

        /// <summary>
        /// Returns -1 for Ignore or when the process cannot start, -2 on a silent timeout, and
        /// otherwise the setup's exit code; InstallingState records the outcome.
        /// </summary>
        public virtual int StartInstall(bool Silent)
        {
            bool EmptyMedia = false;

            InstallingState = STWInstallerState.Installing;
            elapsedTime = 0;

            logger.Add(string.Format("--------------Calling Installation: {0}--------------", Name));

            //Start a new process for the upgrade
            myProcess = new Process();
            // The handler is attached before the process starts so that its exit cannot be missed.
            // Events are only raised once EnableRaisingEvents is set below.
            myProcess.Exited += new EventHandler(myProcess_Exited);
            eventHandled = false;

            if (Action == STWInstallActions.Ignore)
            {
                InstallingState = STWInstallerState.Ignored;
                return -1;
            }

            // This may replace SourcePath with a temp copy, so it must run before the FileName
            // values below are built from SourcePath.
            EmptyMedia = CopyInstallLocally();
            //create the process info
            ProcessStartInfo MyProcStart = new ProcessStartInfo();
            MyProcStart.FileName = SourcePath + InstallerApp;
            MyProcStart.CreateNoWindow = true;
            MyProcStart.UseShellExecute = true;

            //Programatic parameters for the MSI
            MyProcStart.FileName = "MSIExec.exe";

            // The tick count makes the log name differ per run: Name "App" at tick 123456 gives
            // "...\Installer\App123456.log".
            string MSILog = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + "\\" +
                            "Bellatec\\Installer\\" + this.Name + Environment.TickCount.ToString() + ".log";
            logger.Add("MSI Logger: " + MSILog);
            // Every argument below uses this form, with backslashes doubled. Only the log line
            // above shows the plain path.
            MSILog = MSILog.Replace("\\", "\\\\");

            switch (Action)
            {
                case STWInstallActions.Uninstall:
                    if (Silent)
                    {
                        // /x removes the product whose code is in GUID, /qn suppresses the UI, and
                        // /L*v writes a verbose log.
                        MyProcStart.Arguments = "/x " + GUID + " /qn /L*v \"" + MSILog + "\"";
                    }
                    else
                    {
                        MyProcStart.Arguments = "/x " + GUID + " /L*v \"" + MSILog + "\"";
                    }
                    break;
                case STWInstallActions.Repair:
                    if (Silent)
                    {
                        MyProcStart.FileName = Path.Combine(SourcePath, InstallerApp);

                        // With " RebootYesNo=No Reboot=ReallySuppress " this gives /s /v"/qn
                        // RebootYesNo=No Reboot=ReallySuppress  /L*v \"...log\"". The inner quotes
                        // are escaped because they sit inside the quoted /v argument. The
                        // interactive repair below passes only the log option.
                        MyProcStart.Arguments = String.Format(
                            "/s /v\"/qn {0} /L*v \\\"{1}\\\"\"",
                            MSICommandInstructions,
                            MSILog);
                    }
                    else
                    {
                        MyProcStart.FileName = Path.Combine(SourcePath, InstallerApp);

                        MyProcStart.Arguments = String.Format(
                            "/v\"/L*v \\\"{0}\\\"\"",
                            MSILog);
                    }
                    break;
                case STWInstallActions.Ignore:
                    break;
                default:
                    if (UseCustomInstallPath)
                    {
                        // The path is doubled and wrapped in escaped quotes for the same nested
                        // quoting as the log path. C:\Apps becomes INSTALLDIR=\"C:\\Apps\".
                        MSICommandInstructions += " INSTALLDIR=\\\"" + InstallPath.Replace("\\", "\\\\") + "\\\"";
                    }
                    if (Silent)
                    {
                        MyProcStart.FileName = Path.Combine(SourcePath, InstallerApp);
                    
                        MyProcStart.Arguments = String.Format(
                            "/s /v\"/qn {0} /L*v \\\"{1}\\\"\"",
                            MSICommandInstructions,
                            MSILog);
                    }
                    else
                    {
                        MyProcStart.FileName = Path.Combine(SourcePath, InstallerApp);

                        MyProcStart.Arguments = String.Format(
                            "/v\"{0} /L*v \\\"{1}\\\"\"",
                            MSICommandInstructions,
                            MSILog); ;
                    }
                    break;
            }

            try
            {
                // Without this, Exited is never raised, eventHandled stays false and the wait loop
                // below never ends for interactive runs.
                myProcess.EnableRaisingEvents = true;
                logger.Add(string.Format("Calling Installation: {0} {1}", MyProcStart.FileName, MyProcStart.Arguments));
                MyProcStart.ErrorDialog = true;
                myProcess.StartInfo = MyProcStart;
                myProcess.Start();
                logger.Add(string.Format("Install Process Started"));
            }
            catch(Exception ex)
            {
                logger.Add(string.Format("An error occurred trying to print \"{0}\"\n", ex.Message));
                // A start failure, such as a missing setup file, ends the run as Failed without
                // waiting.
                InstallingState = STWInstallerState.Failed;
                return -1;
            }

            logger.Add("");

            // Each pass adds SleepAmount before the check and then sleeps, and only silent runs
            // time out. With SleepAmount 500 and SleepMax 1800000, pass 3601 makes elapsedTime
            // 1800500 > 1800000, after 3600 sleeps (30 minutes).
            while (!eventHandled)
            {
                logger.AppendToLine(".");
                elapsedTime += SleepAmount;

                if (Silent && elapsedTime > SleepMax)
                {
                    logger.Add("Quitting Install Process (Timeout)");
                    // The process is killed and the method returns at once, so InstallingState
                    // stays Installing and the temp copy is kept.
                    myProcess.Kill();
                    return -2;
                }

                Thread.Sleep(SleepAmount);
            }

            // A new delegate removes the earlier one because delegates compare equal by target and
            // method.
            myProcess.Exited -= new EventHandler(myProcess_Exited);

            logger.Add("Install Completed");

            // 0 and 3010 (success, restart required) both count as Completed; any other code is
            // Failed.
            if (SetupExitCode == 0 || SetupExitCode == 3010)
            {
                InstallingState = STWInstallerState.Completed;
            }
            else
            {
                InstallingState = STWInstallerState.Failed;
            }
            // EmptyMedia is true only when the media was copied to a temp folder. After a
            // successful run SourcePath is deleted, and delete errors are ignored so they cannot
            // change the result.
            if (EmptyMedia && InstallingState == STWInstallerState.Completed)
            {
                logger.Add("Deleting the local directory: " + SourcePath);
                try
                {
                    Directory.Delete(SourcePath, true);
                }
                catch (Exception)
                { }
            }

            // The raw code is returned even for failures, so callers can tell failure causes
            // apart.
            return SetupExitCode;
        }

        public virtual ArrayList GetInstallActions()
        {
            // The actions offered depend only on CurrentState.
            return STWInstallUtility.ActionsByState(CurrentState);
        }

        #endregion

        #region Protected Methods

        protected virtual int InitializeSettings()
        {
            // The media folder is the utility's install-locations root joined with SetupLocation
            // (for example "ET").
            SourcePath = Path.Combine(STWInstallUtility.GetInstallLocations(), setupLocation);
            // Runs before the media check, so InstallPath is read from the registry even when the
            // media is missing.
            SetInstallPath();

            if (!Directory.Exists(SourcePath))
            {
                logger.Add(string.Format("[{0}] Application Install not found on the media: {1}", Name, SourcePath));
                return -1;
            }
            logger.Add(string.Format("[{0}] Application Install found: {1}", Name, SourcePath));

            // Reads the version from the setup executable's FileVersion string. A string that is
            // not dotted numbers makes the Version constructor below throw, and Init does not
            // catch it.
            FileVersionInfo thisVersion = FileVersionInfo.GetVersionInfo(Path.Combine(SourcePath,InstallerApp));

            //Change the format to three numbers Major.Minor.Build            
            //so this copmares with the registry checks
            Version tempVersion = new Version(thisVersion.FileVersion);
            // Missing Version parts are -1 and MinorRevision is the low 16 bits of Revision, so
            // Math.Max clamps them. "4.8.1" gives Revision -1 and MinorRevision -1, and is stored
            // as 4.8.1.0.
            SourceVersion = new Version(tempVersion.Major, Math.Max(0, tempVersion.Minor), Math.Max(0, tempVersion.Build), Math.Max(0, (int)tempVersion.MinorRevision));

            return 0;
        }

        /// <summary>
        /// Checks the current install of the application compared to this installer
        /// version and supplies the results in the CurrentState and VersionCompare members.
        /// </summary>
        protected virtual STWInstallStates DetectCurrentState()
        {
            //Check for MSI install, if MSI Install not present check older install
            if (CheckMSIInstalled())
            {
                logger.Add(string.Format("[{0}] DetectCurrentState: Found MSI Install", Name));
            }
            else if (CheckOldInstall())
            {
                logger.Add(string.Format("[{0}] DetectCurrentState: Found Old Install", Name));
            }
            else
            {
                logger.Add(string.Format("[{0}] DetectCurrentState:  Version not found", Name));
                // Neither an installer-registered product nor the executable was found, so the
                // version comparison is skipped.
                CurrentState = STWInstallStates.NotInstalled;

                return CurrentState;
            }

            // The logged versions are taken before the 2000 adjustment below.
            logger.Add(string.Format("[{0}] Version Detected on the PC: {1}.{2}.{3}.{4}", Name,
                InstalledVersion.Major, InstalledVersion.Minor, InstalledVersion.Build, Math.Max(0, (int)InstalledVersion.MinorRevision)));
            logger.Add(string.Format("[{0}] Version Detected on the Media: {1}.{2}.{3}.{4}", Name,
                SourceVersion.Major, SourceVersion.Minor, SourceVersion.Build, Math.Max(0, (int)SourceVersion.MinorRevision)));
            
            if (InstalledVersion.Major > 2000)
            {
                Version tempVersion = new Version(InstalledVersion.Major - 2000, InstalledVersion.Minor, InstalledVersion.Build, InstalledVersion.MinorRevision);
                InstalledVersion = tempVersion;
            }

            if (SourceVersion.Major > 2000)
            {
                Version tempVersion = new Version(SourceVersion.Major - 2000, SourceVersion.Minor, SourceVersion.Build, SourceVersion.MinorRevision);
                SourceVersion = tempVersion;
            }

            if (InstalledVersion.Major > SourceVersion.Major)
            {
                CurrentState = STWInstallStates.Newer;
            }
            else if (InstalledVersion.Major < SourceVersion.Major)
            {
                CurrentState = STWInstallStates.Upgradeable;
            }
            else if (SourceVersion.Minor > InstalledVersion.Minor)
            {
                CurrentState = STWInstallStates.Upgradeable;
            }
            else if (SourceVersion.Minor < InstalledVersion.Minor)
            {
                CurrentState = STWInstallStates.Newer;
            }
            else if (SourceVersion.Build > InstalledVersion.Build)
            {
                CurrentState = STWInstallStates.Upgradeable;
            }
            else if (SourceVersion.Build < InstalledVersion.Build)
            {
                CurrentState = STWInstallStates.Newer;
            }
            else if (SourceVersion.MinorRevision > InstalledVersion.MinorRevision)
            {
                CurrentState = STWInstallStates.Upgradeable;
            }
            else if (SourceVersion.MinorRevision < InstalledVersion.MinorRevision)
            {
                CurrentState = STWInstallStates.Newer;
            }
            else
            {
                CurrentState = STWInstallStates.Existing;
            }

            logger.Add(string.Format("[{0}] DetectCurrentState: End State = {1}", Name, CurrentState.ToString()));

            return CurrentState;
        }

        /// <summary>
        /// Only the InstallState.Default result counts as installed. Any other state returns false
        /// and leaves InstalledVersion unchanged.
        /// </summary>
        protected virtual bool CheckMSIInstalled()
        {
            bool bMSIInstalled = false;
            Version TempVersion;
            InstallState installedState;

            installedState = Installer.QueryProductState(GUID);
            if (installedState == Bellatec.MasterInstaller.MSI.InstallState.Default)
            {
                //Installed, check version
                string ProductVersion = Installer.GetProductInfo(GUID, "VersionString");

                TempVersion = new Version(ProductVersion);
                // Normalised the same way as SourceVersion so the field-by-field comparison treats
                // both alike.
                InstalledVersion = new Version(TempVersion.Major, Math.Max(0, TempVersion.Minor), Math.Max(0, TempVersion.Build), Math.Max(0, (int)TempVersion.MinorRevision));
                bMSIInstalled = true;
            }

            return bMSIInstalled;
        }

        /// <summary>
        /// Converts a braced GUID to the 32-character packed form: the first three groups are
        /// reversed character by character and the last 16 digits are swapped in pairs.
        /// "{12345678-ABCD-EF01-2345-6789ABCDEF01}" gives "87654321DCBA10FE32547698BADCFE10". Input
        /// that is not 36 characters after the braces are trimmed returns "".
        /// </summary>
        protected string GetPackedGuid(string GUID)
        {
            GUID = GUID.TrimStart('{');

            GUID = GUID.TrimEnd('}');

            if (GUID.Length == 36)
            {
                string PackedGUID = "";
                for (int i = 7; i >= 0; i--)
                    PackedGUID += GUID[i];

                for (int i = 12; i >= 9; i--)
                    PackedGUID += GUID[i];

                for (int i = 17; i >= 14; i--)
                    PackedGUID += GUID[i];

                // The fourth group, at indexes 19–22, is swapped pairwise: "2345" becomes "3254".
                for (int i = 19; i <= 22; i += 2)
                {
                    PackedGUID += GUID[i + 1];
                    PackedGUID += GUID[i];
                }

                // The last group, at indexes 24–35, is swapped pairwise: "6789ABCDEF01" becomes
                // "7698BADCFE10".
                for (int i = 24; i <= 35; i += 2)
                {
                    PackedGUID += GUID[i + 1];
                    PackedGUID += GUID[i];
                }

                return PackedGUID;
            }
            return "";
        }

        /// <summary>
        /// Inverse of GetPackedGuid: "87654321DCBA10FE32547698BADCFE10" becomes
        /// "{12345678-ABCD-EF01-2345-6789ABCDEF01}". Only the length is checked; anything but 32
        /// characters returns "".
        /// </summary>
        protected string GetUnPackedGuid(string PackedGUID)
        {
            if (PackedGUID.Length == 32)
            {
                string UnpackedGUID = "{";

                for (int i = 7; i >= 0; i--)
                    UnpackedGUID += PackedGUID[i];

                UnpackedGUID += "-";
                for (int i = 11; i >= 8; i--)
                    UnpackedGUID += PackedGUID[i];

                UnpackedGUID += "-";
                for (int i = 15; i >= 12; i--)
                    UnpackedGUID += PackedGUID[i];

                UnpackedGUID += "-";
                for (int i = 16; i <= 19; i += 2)
                {
                    UnpackedGUID += PackedGUID[i + 1];
                    UnpackedGUID += PackedGUID[i];
                }

                UnpackedGUID += "-";
                for (int i = 20; i <= 31; i += 2)
                {
                    UnpackedGUID += PackedGUID[i + 1];
                    UnpackedGUID += PackedGUID[i];
                }
                UnpackedGUID += "}";

                return UnpackedGUID;
            }
            return "";
        }

        /// <summary>
        /// Finds an install that Windows Installer does not report by looking for CurrentEXE under
        /// InstallPath, which is the registry path if SetInstallPath found one and otherwise the
        /// constructor default. An empty path returns false without touching CurrentState, and a
        /// null path throws and is caught below.
        /// </summary>
        protected virtual bool CheckOldInstall()
        {
            try
            {
                string AppLocation = InstallPath.ToString();
                if (AppLocation.Length == 0)
                {
                    return false;
                }

                AppLocation = Path.Combine(AppLocation, CurrentEXE);

                logger.Add(string.Format("[{0}] CheckOldInstall: Checking for file -> {1}", Name, AppLocation));


                if (!File.Exists(AppLocation))
                {
                    logger.Add(string.Format("[{0}] Possible corrupted implementation: Executable not found in file system", Name));
                    logger.Add(AppLocation);
                    CurrentState = STWInstallStates.Unknown;
                    return false;
                }

                FileVersionInfo versionInfo = FileVersionInfo.GetVersionInfo(AppLocation);
                // Built from the numeric version parts, so unlike the FileVersion string this
                // cannot fail to parse.
                Version tempVersion = new Version(versionInfo.FileMajorPart, versionInfo.FileMinorPart, versionInfo.FileBuildPart, versionInfo.FilePrivatePart);

                logger.Add(string.Format("[{0}] Original Version: {1}", Name, tempVersion.ToString()));

                InstalledVersion = new Version(tempVersion.Major, Math.Max(0, tempVersion.Minor), Math.Max(0, tempVersion.Build), Math.Max(0, (int)tempVersion.MinorRevision));

                return true;

            }
            catch (Exception ex)
            {
                logger.Add("Possible corrupted implementation of " + Name);
                logger.Add(ex.Message);
                logger.Add(ex.StackTrace);
                CurrentState = STWInstallStates.Unknown;
                return false;
            }
        }

        protected virtual void SetInstallPath()
        {
            // Reads the value CurrentRegValue under HKEY_LOCAL_MACHINE\CurrentRegLoc. InstallPath
            // is replaced only by a non-empty value, so otherwise the earlier value (the
            // constructor default) stays.
            RegistryKey myKey = Registry.LocalMachine;
            myKey = myKey.OpenSubKey(CurrentRegLoc);

            logger.Add(string.Format("[{0}] SetInstallPath: Openning Key - {1}\\{2}", Name, CurrentRegLoc, CurrentRegValue));

            try
            {
                if (myKey == null)
                {
                    logger.Add(string.Format("[{0}] registry key was not found", Name));
                    CurrentState = STWInstallStates.NotInstalled;
                    return;
                }

                //We found the registry key, now build the path
                StringBuilder appPath = new StringBuilder();
                // A missing value appends nothing and reaches the empty-path branch. A non-string
                // value fails the cast and is caught below.
                appPath.Append((string)myKey.GetValue(CurrentRegValue));

                if (appPath.Length == 0)
                {
                    logger.Add(string.Format("[{0}] Possible corrupted implementation: Location key not found in registry", Name));
                    CurrentState = STWInstallStates.Unknown;
                    return;
                }

                InstallPath = appPath.ToString();
                logger.Add(string.Format("[{0}] SetInstallPath Path found in registry: {1}", Name, InstallPath));
            }
            catch (Exception ex)
            {
                logger.Add(string.Format("[{0}] SetInstallPath: Error occurred: {1} {2}", Name, ex.Message, ex.StackTrace));
                return;
            }
            finally
            {
                // Runs on every path, including the early returns, so the key is always released.
                if (myKey != null)
                {
                    myKey.Close();
                }
            }
        }

        /// <summary>
        /// Install, repair and upgrade runs from network or unknown drives copy the media to a temp
        /// folder and point SourcePath at it. Returning true tells StartInstall to delete the copy
        /// after success. Uninstall uses only the product code, so it never copies.
        /// </summary>
        protected virtual bool CopyInstallLocally()
        {
            if (Action == STWInstallActions.Ignore || Action == STWInstallActions.Uninstall)
                return false;

            DriveType mediaType;

            try
            {
                DriveInfo sourceDrive = new DriveInfo(SourcePath);
                mediaType = sourceDrive.DriveType;
            }
            catch
            {
                // A DriveInfo constructor failure, such as on a UNC share path, is treated as
                // network media.
                mediaType = DriveType.Network;
            }

            if (mediaType == DriveType.Network || mediaType == DriveType.Unknown)
            {
                string newRoot = Path.Combine(Path.GetTempPath(), "MI_" + GUID);
                try
                {
                    if (Directory.Exists(newRoot))
                    {
                        Directory.Delete(newRoot, true);
                    }
                }
                catch (Exception)
                {
                    // If a leftover folder from an earlier run cannot be deleted, a tick-count
                    // name such as "MI_123456" is used instead.
                    newRoot = Path.Combine(Path.GetTempPath(), "MI_" + Environment.TickCount.ToString());
                }

                // Creation and copy errors are not caught here and propagate out of StartInstall.
                Directory.CreateDirectory(newRoot);
                logger.Add(string.Format("Copying install from {0} to {1}", SourcePath, newRoot));
                STWInstallUtility.copyDirectory(SourcePath, newRoot);
                logger.Add("Copy Completed");
                SourcePath = newRoot;
                return true;
            }
            return false;
        }

        protected virtual void SetAdvertisement()
        {
            // Subclasses must set AdvertisementFile, because the field has no default and Length
            // is read directly. An empty format turns the lookup off.
            if (advertisementFile.Length == 0)
            {
                return;
            }

            // The full culture name is used with no fallback: "fr-FR" looks for
            // Advertisements\ET_fr-FR.rtf for CatETInstaller. A missing file leaves the
            // description unchanged.
            string cult = System.Threading.Thread.CurrentThread.CurrentUICulture.ToString();
            string filename = Path.Combine(Environment.CurrentDirectory, "Advertisements");
            filename = Path.Combine(filename, String.Format(this.AdvertisementFile, cult)); 
            if (File.Exists(filename))
            {
                ApplicationDescription = File.ReadAllText(filename);
            }
        }

        protected virtual void SetEULA()
        {
            if (eulaFile.Length == 0)
            {
                return;
            }

            // Same lookup as SetAdvertisement, but in the EULA folder under the current directory.
            // A missing file leaves ApplicationEULA unchanged.
            string cult = System.Threading.Thread.CurrentThread.CurrentUICulture.ToString();
            string filename = Path.Combine(Environment.CurrentDirectory, "EULA");
            filename = Path.Combine(filename, String.Format(this.EULAFile, cult));
            if (File.Exists(filename))
            {
                ApplicationEULA = File.ReadAllText(filename);
            }
        }

        #endregion

        #region Event Members

        /// <summary>
        /// Runs when the process exits and sets the flag the wait loops poll. The elapsed time
        /// logged is the loop's count so far.
        /// </summary>
        protected void myProcess_Exited(object sender, EventArgs e)
        {
            logger.LineTerminate = true;
            eventHandled = true;
            logger.Add(
                string.Format("Exit time:    {0}\r\nExit code:    {1}\r\nElapsed time: {2}",
                myProcess.ExitTime, myProcess.ExitCode, elapsedTime));
        }

        #endregion
    }

    /// <summary>
    /// Configures BaseInstaller through its constructor. GUID starts as GUID_APP and is replaced by
    /// the product code found under REG_UPGRADE_CODE.
    /// </summary>
    class CatETInstaller : BaseInstaller
    {
        private const string GUID_APP_OLD = "{6CE72A93-3CA5-4151-9A18-B1DB5310D752}";
        private const string GUID_APP = "{5DEE1B81-A9B4-4857-B747-A07B8B23D976}";
        private const string APP_NAME = "Electronic Technician";
        private const string REG_APP_PATH = "SOFTWARE\\Bellatec Inc.\\STW\\Bellatec Electronic Technician";
        private const string REG_EXE_LOCATION = "Path";
        private const string EXE_FILE_LOC = "";
        private const string EXE_FILE_NAME = "Etech.exe";
        private const string SETUP_FILE_LOC = "ET";
        private const string SETUP_FILE_APP = "Setup.exe";
        private const int SLEEP_AMOUNT = 500;
        /// <summary>
        /// The silent timeout is 1800000 ms, which is 30 minutes.
        /// </summary>
        private const int SLEEP_MAX = 1800000;
        private const string DEFAULT_PATH = "Bellatec\\Electronic Technician";
        private const string PROCESS_NAME = "Etech";
        private const string MSI_FILE_APP = "Bellatec Electronic Technician 2009A v1.0-C10 (Build 1070).msi";
        private const string REG_STW_UNINSTALL = "SOFTWARE\\Bellatec Inc.\\STW\\Master Install\\02";
        private const string REG_ISS_UNINSTALL = @"SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall\InstallShield_";
        private const string REG_UNINSTALL_KEY = "UninstallString";

        /// <summary>
        /// Value names under this key are packed product codes; UninstallOldET unpacks the first
        /// one.
        /// </summary>
        private const string REG_UPGRADE_CODE_OLD = @"SOFTWARE\Microsoft\Windows\CurrentVersion\Installer\UpgradeCodes\9911121E4C04C4C4DAE82345C8B5ECB2";

        private const string REG_UPGRADE_CODE = @"SOFTWARE\Microsoft\Windows\CurrentVersion\Installer\UpgradeCodes\6CC98A401DA33B047B46B7C10F66E27D";
        
        private const string APP_ADVERTISEMENT = "ET_{0}.rtf";
        private const string APP_EULA = "ET_EULA_{0}.rtf";

        public CatETInstaller()
        {
            this.GUID = CatETInstaller.GUID_APP;
            this.Name = CatETInstaller.APP_NAME;
            this.ApplicationIcon = Resources.ET;
            this.BannerImage = Resources.ET;
            // Default location used when the registry holds no install path.
            this.InstallPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles), CatETInstaller.DEFAULT_PATH);
            this.InstallerApp = CatETInstaller.SETUP_FILE_APP;
            this.SleepAmount = CatETInstaller.SLEEP_AMOUNT;
            this.SleepMax = CatETInstaller.SLEEP_MAX;
            this.CurrentRegLoc = CatETInstaller.REG_APP_PATH;
            this.CurrentRegValue = CatETInstaller.REG_EXE_LOCATION;
            // With an empty folder constant, Path.Combine yields just "Etech.exe".
            this.CurrentEXE = Path.Combine(CatETInstaller.EXE_FILE_LOC, CatETInstaller.EXE_FILE_NAME);
            this.SetupLocation = CatETInstaller.SETUP_FILE_LOC;
            this.AdvertisementFile = CatETInstaller.APP_ADVERTISEMENT;
            this.EULAFile = CatETInstaller.APP_EULA;

            logger.Add("Constructor: Electronic Technician GUID: {5DEE1B81-A9B4-4857-B747-A07B8B23D976}");

        }

        public override bool IsRunning()
        {
            // Matches process names without the ".exe" extension. Any running instance counts.
            if (Process.GetProcessesByName(PROCESS_NAME).Length > 0)
                return true;

            return false;
        }

        /// <summary>
        /// For Upgrade, silent runs first remove the old standalone product and stop on any nonzero
        /// result, while interactive upgrades skip that step. Upgrades also install into the
        /// InstallPath found earlier.
        /// </summary>
        public override int StartInstall(bool Silent)
        {
            InstallingState = STWInstallerState.Installing;
            elapsedTime = 0;
            int ret = -99;

            if (Action == STWInstallActions.Upgrade)
            {
                if (Silent)
                {
                    // Returns 0 when no old uninstall entry exists, so the upgrade continues.
                    ret = UninstallOldET();
                    if (ret != 0)
                    {
                        logger.Add("ET Uninstall Failed, stopping upgrade");
                        // FAILED.. CANNOT CONTINUE UPGRADE
                        return ret;
                    }
                }
                    
                this.UseCustomInstallPath = true;
            }

            // Reset on every call, so the INSTALLDIR text that the base appends does not pile up
            // across calls.
            this.MSICommandInstructions = " RebootYesNo=No Reboot=ReallySuppress ";

            return base.StartInstall(Silent);
        }

        protected override STWInstallStates DetectCurrentState()
        {
            // NotInstalled, Newer and Existing pass through unchanged; the remaining states go
            // through the version floor check below.
            STWInstallStates thisState = base.DetectCurrentState();

            switch (thisState)
            {
                case STWInstallStates.NotInstalled:
                case STWInstallStates.Newer:
                case STWInstallStates.Existing:
                    return thisState;
                default:
                    break;
            }

            //Versions older than 4.8 are out of date
            if (this.InstalledVersion.Major == 4 && this.InstalledVersion.Minor < 8)
            {
                this.CurrentState = STWInstallStates.OutOfDate;
            }
            else if (this.InstalledVersion.Major < 4)
            {
                this.CurrentState = STWInstallStates.OutOfDate;
            }

            logger.Add(string.Format("[{0}] Version State Final: {1}", this.Name, this.CurrentState));
            return this.CurrentState;
        }

        /// <summary>
        /// Takes the first value name under REG_UPGRADE_CODE, unpacks it into a braced product
        /// code, and stores it in GUID before the base queries Windows Installer. The replaced GUID
        /// is what a later uninstall passes to /x.
        /// </summary>
        protected override bool CheckMSIInstalled()
        {
            RegistryKey key = Registry.LocalMachine;
            key = key.OpenSubKey(REG_UPGRADE_CODE);

            if (key != null)
            {
                logger.Add(string.Format("[{0}] Upgrade Code found on PC", this.Name));
                // An empty key has no value name and counts as not installed.
                string val = key.GetValueNames().Length > 0 ? key.GetValueNames()[0] : "";
                if (val.Length > 0)
                {
                    // A value name that is not 32 characters unpacks to "", and that empty string
                    // becomes GUID.
                    string productCode = GetUnPackedGuid(val);
                    logger.Add(string.Format("[{0}] Product Code: {1}", this.Name, productCode));
                    this.GUID = productCode;
                }
                else
                {
                    return false;
                }
            }
            else
            {
                return false;
            }
            
            return base.CheckMSIInstalled();
        }

        /// <summary>
        /// Finds the old product's uninstall command: the old upgrade code gives the product code,
        /// which gives the REG_ISS_UNINSTALL entry. A command pointing at STWUnInstall.exe is
        /// replaced by the one under REG_STW_UNINSTALL. It writes a response file and runs the
        /// command silently with no timeout. Returns 0 when there is nothing to remove, -1 for
        /// non-Upgrade actions or a start failure, and otherwise the exit code.
        /// </summary>
        private int UninstallOldET()
        {
            logger.Add(string.Format("--------------Calling Uninstall: {0}--------------", this.Name));

            string UninstallString = "";
            string tempFile = "";
            string RegKey= "";
            string productCode = "";

            myProcess = new Process();    
            myProcess.Exited += new EventHandler(myProcess_Exited);
            eventHandled = false;

            //Find UninstallString
            switch (Action)
            {
                case STWInstallActions.Upgrade:

                    RegistryKey key = Registry.LocalMachine;
                    key = key.OpenSubKey(REG_UPGRADE_CODE_OLD);

                    if (key != null)
                    {
                        logger.Add("Standalone ET found");
                        RegKey = key.GetValueNames().Length > 0 ? key.GetValueNames()[0] : "";
                        if (RegKey.Length > 0)
                        {
                            productCode = GetUnPackedGuid(RegKey);
                            logger.Add("ET Product Code = " + productCode);

                            logger.Add(@"Openning Key: SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall\InstallShield_" + productCode);
                            key = Registry.LocalMachine.OpenSubKey(REG_ISS_UNINSTALL + productCode);
                            if (key != null)
                            {
                                // A missing UninstallString value makes ToString throw, and
                                // nothing in this method catches it.
                                RegKey = key.GetValue(REG_UNINSTALL_KEY).ToString();
                                logger.Add("Cat ET Uninstall Command: " + RegKey);
                            }
                            else
                                RegKey = "";
                        }
                    }

                    // Reached with an empty RegKey when any lookup failed; 0 lets the upgrade go
                    // ahead as if nothing needed removing.
                    if (RegKey.Length == 0)
                    {
                        logger.Add("Possible Corruption:  Cat ET Uninstall Key was not found in the registry");
                        return 0;
                    }

                    if (RegKey.Contains("STWUnInstall.exe"))
                    {
                        logger.Add("ET Install performed by STW Master Installer, Retrieving Key values");

                        key = Registry.LocalMachine;
                        key = key.OpenSubKey(REG_STW_UNINSTALL);
                        if (key == null)
                        {
                            logger.Add(string.Format("STW Master Key for Cat ET not found: {0}", REG_STW_UNINSTALL));
                            return 0;
                        }

                        RegKey = key.GetValue(REG_UNINSTALL_KEY).ToString();
                        key.Close();

                        if (RegKey.Length == 0)
                            return 0;
                    }

                    UninstallString = RegKey;

                    //Create temp file first
                    string path = Path.GetTempPath() + GUID_APP_OLD;
                    // GetTempPath ends with a separator, so plain concatenation gives a valid
                    // folder path.
                    if (!Directory.Exists(path)) Directory.CreateDirectory(path);

                    tempFile = path + @"\ET_Uninstall.iss";

                    logger.Add(string.Format("Creating temp ISS file for uninstall: {0}", tempFile));

                    // The embedded script is decoded as UTF-8, each "{}" placeholder gets the
                    // product code, and the text is written back as UTF-8 bytes. productCode is
                    // empty when the command came from a path without it.
                    string str = Encoding.UTF8.GetString(Resources.ETUninstall);

                    //Insert the product code into the script
                    str = str.Replace("{}", productCode);

                    byte[] newResource = Encoding.UTF8.GetBytes(str);

                    // FileMode.Create overwrites a response file left by an earlier run.
                    using (FileStream destFile = new FileStream(tempFile, FileMode.Create))
                    {
                        for (int i = 0; i < newResource.Length; i++)
                            destFile.WriteByte(newResource[i]);
                    }

                    logger.Add(string.Format("Temp file created successfully"));

                    break;
                default:
                    return -1;
            }

            //create the process info
            ProcessStartInfo MyProcStart = new ProcessStartInfo();
            MyProcStart.CreateNoWindow = true;
            MyProcStart.UseShellExecute = true;

            // Unlike StartInstall, the name has no tick count, so every run uses the same log
            // path.
            string MSILog = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + "\\" +
                            "Bellatec\\Installer\\Uninstall_" + this.Name + ".log";
            MSILog = MSILog.Replace("\\", "\\\\");
            logger.Add("MSI Logger: " + MSILog);

            switch (Action)
            {
                case STWInstallActions.Upgrade:
                    // Splits at the first ".exe", and the match is case-sensitive: C:\X\setup.exe
                    // -l0x9 gives the file C:\X\setup.exe and the arguments -l0x9. The one
                    // character after ".exe" is dropped.
                    string exeFile = UninstallString.Substring(0, UninstallString.IndexOf(".exe") + 4);
                    string exeArgs = UninstallString.Substring(UninstallString.IndexOf(".exe") + 5);

                    MyProcStart.FileName = exeFile;

                    // The response file follows /f1 and the log follows /f2, each in quotes, after
                    // the command's own arguments.
                    MyProcStart.Arguments = exeArgs + " /zstw /s /sms /f1\"" + tempFile + "\" /f2\"" + MSILog + "\"";
                    break;
                default:
                    return -1;
            }
            
            try
            {
                myProcess.EnableRaisingEvents = true;
                logger.Add(string.Format("Calling ET Uninstall: {0} {1}", MyProcStart.FileName, MyProcStart.Arguments));
                MyProcStart.ErrorDialog = true;
                myProcess.StartInfo = MyProcStart;
                myProcess.Start();
                logger.Add(string.Format("Install Process Started"));
            }
            catch(Exception ex)
            {
                logger.Add(string.Format("An error occurred trying to print \"{0}\"\n", ex.Message));
                return -1;
            }

            logger.Add("");

            // There is no timeout here. elapsedTime keeps counting, but the base StartInstall
            // resets it to 0, so the uninstall does not use up the silent install's budget.
            while (!eventHandled)
            {
                logger.AppendToLine(".");
                elapsedTime += CatETInstaller.SLEEP_AMOUNT;

                System.Threading.Thread.Sleep(CatETInstaller.SLEEP_AMOUNT);
            }

            myProcess.Exited -= new EventHandler(myProcess_Exited);

            logger.Add("ET Uninstall Completed");

            // The raw code is returned, so any nonzero value, including 3010, makes StartInstall
            // abort the upgrade.
            return myProcess.ExitCode;
        }
    }

}
