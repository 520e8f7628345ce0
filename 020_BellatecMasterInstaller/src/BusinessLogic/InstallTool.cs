/*
 * Discovers the installable applications, logs the runtime environment, and runs the chosen
 * installs on a background thread, reporting progress through events. Init must run first: it
 * fetches the shared logger and fills the application and maintenance lists that GetRunningApps
 * and InstallApplications read. InstallApplications drops ignored apps and hands the rest to
 * InstallProcess. InstallProcess runs a silent pass, then a maintenance pass, then retries the
 * failures with the installer's UI. Return code 0 counts as success and 3010 as success needing a
 * reboot, which sets RestartRequired; any other code or an exception is a failure. Static helpers
 * cover install locations, the actions allowed per install state, and directory copying.
 */
using System;
using System.Collections;
using System.Diagnostics;
using System.IO;
using System.Threading;
using System.Windows.Forms;
using Bellatec.MasterInstaller.BusinessLogic.Installers;
using Bellatec.MasterInstaller.Logger;

namespace Bellatec.MasterInstaller.BusinessLogic
{
    public class InstallTool
    {
        /// <summary>
        /// Apps handled in the maintenance pass after the main installs; SetMaintenanceApps
        /// replaces it with an empty list during Init.
        /// </summary>
        private ArrayList maintenanceApps;

        /// <summary>
        /// Installers whose Init returned 0, in the fixed order GetAvailableApps adds them; that
        /// order is also the order InstallProcess installs them in.
        /// </summary>
        private ArrayList apps;

        /// <summary>
        /// Set by the install thread when any installer returns 3010; nothing in this class resets
        /// it except the public setter, so it stays true for later runs.
        /// </summary>
        private bool restartRequired;

        private LogString logger;   // logger
        /// <summary>
        /// Holds only the thread from the most recent InstallApplications call; AbortInstall acts
        /// on this one.
        /// </summary>
        private Thread threadInstall;   // install thread


        /// <summary>
        /// Returns the collection of maintenance
        /// type apps
        /// </summary>
        public ArrayList MaintenanceApps
        {
            get
            {
                return this.maintenanceApps;
            }
            set
            {
                this.maintenanceApps = value;
            }

        }


        /// <summary>
        /// Returns the collection of installer apps
        /// </summary>
        public ArrayList Applications
        {
            get
            {
                return this.apps;
            }
            set
            {
                this.apps = value;
            }
        }

        /// <summary>
        /// Returns the status of the Reboot flag
        /// </summary>
        public bool RestartRequired
        {
            get
            {
                return this.restartRequired;
            }
            set
            {
                this.restartRequired = value; 
            }
        }

        public InstallTool()
        {
        }

        /// <summary>
        /// Called by the main UI to kick things off
        /// </summary>
        public void Init()
        {
            // write some beginning info on our environment
            logger = LogString.GetLogString();

            // Environment details go to the log first, so every run records product, OS and
            // runtime versions before any installer is touched.
            logger.Add(String.Format("Master Installer: Version = {0}", System.Windows.Forms.Application.ProductVersion));
            logger.Add(String.Format("OS Version: Version = {0}", Environment.OSVersion.VersionString));
            logger.Add(String.Format("OS Version: {0}.{1}.{2}", Environment.OSVersion.Version.Major, Environment.OSVersion.Version.Minor, Environment.OSVersion.Version.Build));
            logger.Add(String.Format("OS Revisions: {0}.{1}", Environment.OSVersion.Version.MajorRevision, Environment.OSVersion.Version.MinorRevision));

            logger.Add(String.Format("Current Directory = {0}", Environment.CurrentDirectory));
            logger.Add(String.Format("Dot Net Ver = {0}", Environment.Version.ToString()));


            logger.Add("Master Installer: Initializing Applications");
            // Applications must be set here before any call to GetRunningApps or
            // InstallApplications, which enumerate these lists without null checks.
            this.Applications = GetAvailableApps();
            SetMaintenanceApps();


            // For a ClickOnce deployment the update location is logged, since GetInstallLocations
            // derives the installer folder from its local path; otherwise the current directory
            // plays that role.
            if(System.Deployment.Application.ApplicationDeployment.IsNetworkDeployed)
            {
                System.Deployment.Application.ApplicationDeployment ad;
                ad = System.Deployment.Application.ApplicationDeployment.CurrentDeployment;

                logger.Add("UpdateLocation="+ad.UpdateLocation.ToString());
                logger.Add("UpdateLocation.AbsolutePath=" + ad.UpdateLocation.AbsolutePath);
                logger.Add("UpdateLocation.AbsoluteUri=" + ad.UpdateLocation.AbsoluteUri);
                logger.Add("UpdateLocation.LocalPath=" + ad.UpdateLocation.LocalPath);

                logger.Add(String.Format("UpdateLocation.DataDirectory = {0}", ad.DataDirectory));
                logger.Add(String.Format("UpdateLocation.ActivationUri = {0}", ad.ActivationUri));
            }
            else
            {
                logger.Add("Not Network Deployed"); 
                logger.Add(System.IO.Directory.GetCurrentDirectory());
            }
        }

        /// <summary>
        /// This methond checks to see if any apps that we
        /// are dealing with (install, upgrade or uninstall)
        /// have been instantiated already.  If so, those instances
        /// need to be closed before the install can proceed
        /// </summary>
        /// <returns></returns>
        public ArrayList GetRunningApps()
        {
            ArrayList list = new ArrayList();

            // Both lists must already be set by Init, or the foreach throws on null. The result
            // holds the installer objects themselves, applications first, then maintenance apps.
            foreach (ISTWAppInstaller app in this.apps)
            {
                if (app.IsRunning())
                {
                    list.Add(app); 
                }
            }

            foreach (ISTWAppInstaller app2 in this.maintenanceApps)
            {
                if (app2.IsRunning())
                {
                    list.Add(app2);
                }
            }
            return list; 
        }

        /// <summary>
        /// Called from the main UI to kick off the install
        /// 
        /// for each app in our collection, create an INSTALL
        /// thread that will be a self-contained installer
        /// </summary>
        public void InstallApplications()
        {
            // Only references are copied, so state changes made by the install thread are also
            // visible through Applications.
            ArrayList appList = new ArrayList();    // create a copy

            logger.Add("**Adding Install Items**");
            foreach (ISTWAppInstaller app in this.apps)
            {
                logger.Add("[" + app.Name + "] Action: " + app.Action.ToString());
                // Ignored apps never reach the install thread; marking them Ignored here still
                // gives them a final state.
                if (app.Action != STWInstallActions.Ignore)
                {
                    appList.Add(app);
                }
                else
                {
                    app.InstallingState = STWInstallerState.Ignored;
                }
            }

            // if the count > 0, kick off the installation
            if (appList.Count == 0)
                return;

            // Reaching here means at least one app was selected; with none, the method has already
            // returned and no events fire, not even InstallerCompleted.
            this.threadInstall = new Thread(new ParameterizedThreadStart(InstallProcess));
            // The worker copies the caller's UI culture and culture so installer text and
            // formatted values match the calling thread.
            this.threadInstall.CurrentUICulture = System.Globalization.CultureInfo.CurrentUICulture;
            this.threadInstall.CurrentCulture = System.Globalization.CultureInfo.CurrentCulture;
            // Events from InstallProcess are raised on this worker thread, so UI handlers must
            // marshal to their own thread before touching controls.
            this.threadInstall.Start(appList);
        }

        /// <summary>
        /// process all request threads -- SEMI-SILENTLY if possible
        /// </summary>
        /// <param name="obj"></param>
        private void InstallProcess(object obj)
        {
            // Each InstallEventsArgs below carries the whole selected list rather than the current
            // app, so handlers find the active app through its InstallingState.
            ArrayList apps = (ArrayList)obj;

            // define a list of apps that fail silent install
            // so we can retry then as non-silent (or UI) installs
            ArrayList failedList = new ArrayList();
            LogString logger = LogString.GetLogString();
            // The path ends with a backslash so file names can be appended directly.
            string installPath = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + @"\Bellatec\Installer\";

            // CreateDirectory also creates any missing parent folders, so this works on a machine
            // where the folder tree does not exist yet.
            if (Directory.Exists(installPath) == false)
                Directory.CreateDirectory(installPath);


            logger.Add(String.Format("**Performing Installs**:  Count = {0}", apps.Count));

            foreach (ISTWAppInstaller app in apps)
            {
                // Under a debugger no installer runs: each app waits three seconds and gets a
                // simulated result.
                if (Debugger.IsAttached)
                {
                    // if the debugger is attached, just
                    // sleep and randomly get a return code
                    app.InstallingState = STWInstallerState.Installing;
                    OnInstallerStart(new InstallEventsArgs(apps, "Beginning Installation"));
                    Thread.Sleep(3000);

                    // randomly return a failure
                    Random r = new Random(Environment.TickCount);
                    // Next(10) yields 0 to 9, so 0 to 4 simulate success and 5 to 9 failure, about
                    // even odds.
                    int i = r.Next(10);

                    if (i < 5)
                    {
                        app.InstallingState = STWInstallerState.Completed;
                        app.CurrentState = STWInstallStates.Existing;
                        OnInstallerSuccess(new InstallEventsArgs(apps, "Install Success"));
                    }
                    else
                    {
                        app.InstallingState = STWInstallerState.Failed;
                        app.CurrentState = STWInstallStates.Existing;
                        OnInstallerFailure(new InstallEventsArgs(apps, "Install Failed"));
                        failedList.Add(app);
                    }
                }
                else
                {
                    // init the return value with an Failure status
                    int returnValue = -1;

                    // returnValue starts at -1 so that, if StartInstall throws, the log shows -1
                    // rather than a code the installer never returned.
                    try
                    {
                        app.InstallingState = STWInstallerState.Installing;
                        OnInstallerStart(new InstallEventsArgs(apps, "Beginning Installation"));
                        // true requests the silent install; a failure here is not final, because
                        // the app goes to failedList for a UI retry.
                        returnValue = app.StartInstall(true);

                        if (returnValue == 0)
                        {
                            // install success
                            app.CurrentState = STWInstallStates.Existing;
                            app.InstallingState = STWInstallerState.Completed;
                            OnInstallerSuccess(new InstallEventsArgs(apps, "Install Success"));
                        }
                        else if (returnValue == 3010) // restart needed
                        {
                            // 3010 is the Windows Installer code for success that needs a reboot:
                            // the app counts as installed and RestartRequired is set for the
                            // caller to check after completion.
                            app.CurrentState = STWInstallStates.Existing;
                            app.InstallingState = STWInstallerState.Completed;
                            OnInstallerSuccess(new InstallEventsArgs(apps, "Install Success"));
                            this.restartRequired = true;
                        }
                        else // for any other cases, the installer failed
                        {
                            // Any other code marks the state Unknown, and the raw code becomes the
                            // event message, e.g. a return of 1603 is sent as the text "1603".
                            app.CurrentState = STWInstallStates.Unknown;
                            app.InstallingState = STWInstallerState.Failed;
                            failedList.Add(app);
                            OnInstallerFailure(new InstallEventsArgs(apps, returnValue.ToString()));
                        }
                    }
                    catch (Exception e)
                    {
                        // An exception is handled like a failing code, so the app still gets its
                        // UI retry.
                        OnInstallerFailure(new InstallEventsArgs(apps, "Install Failed: " + e.Message));
                        app.CurrentState = STWInstallStates.Unknown;
                        app.InstallingState = STWInstallerState.Failed;
                        failedList.Add(app);
                        logger.Add(String.Format("InstallTool.InstallProcess(): An error occurred trying to print \"{0}\"\n", e.Message));
                        logger.Add(String.Format("Process Return Value: {0}", returnValue));
                    }
                }
            }

            // Maintenance runs after all selected apps, whatever their results.
            logger.Add(String.Format("**Performing Maintenance**:  Count = {0}", this.maintenanceApps.Count));
            if (this.maintenanceApps.Count > 0)
            {
                foreach (ISTWAppInstaller app in this.maintenanceApps)
                {
                    int returnValue = -1;

                    logger.Add(String.Format("**Performing Maintenance**:  Application=[{0}] Action={1}", app.Name, app.Action));

                    try
                    {
                        if (Debugger.IsAttached)
                        {

                            // Under a debugger maintenance is simulated as an immediate success.
                            returnValue = 0;
                        }
                        else
                        {
                            returnValue = app.StartInstall(true);
                        }


                        // Maintenance raises no start or success events and leaves InstallingState
                        // alone; only a failing code matters, and it sends the app to the retry
                        // list.
                        if (returnValue == 3010)
                        {
                            this.restartRequired = true;
                        }
                        else if (returnValue != 0) // for any other cases, the installer failed
                        {
                            failedList.Add(app);
                        }
                    }
                    catch (Exception e)
                    {
                        // An exception here raises InstallerFailed but does not add the app to
                        // failedList, so unlike a failing return code it gets no UI retry.
                        OnInstallerFailure(new InstallEventsArgs(apps, "Install Failed: " + e.Message));
                        logger.Add(String.Format("An error occurred trying to print \"{0}\"\n", e.Message));
                        logger.Add(String.Format("Process Return Value: {0}", returnValue));
                    }
                }
            }

            // RETRY EACH FAILED ELEMENT AS A NON-SILENT INSTALL!
            foreach (ISTWAppInstaller app in failedList)
            {
                // Each app that failed silently, plus each maintenance app with a failing code, is
                // retried once with the installer's own UI; there is no further retry.
                int returnValue = -1;

                logger.Add(String.Format("**Performing UI-Installs for Failed Apps**:  Application=[{0}] Action={1}", app.Name, app.Action));

                try
                {
                    if (Debugger.IsAttached)
                    {
                        // randomly return a failure
                        Random r = new Random(Environment.TickCount);
                        int i = r.Next(10);

                        // Simulated UI retry: values 6 to 9 fail (four in ten) and 0 to 5 succeed,
                        // with a message box that waits for OK either way.
                        if (i >= 6)
                        {
                            System.Windows.Forms.MessageBox.Show(app.Name + ": UI-based install Failed, click OK to continue");
                            returnValue = -1; // failed
                        }
                        else
                        {
                            System.Windows.Forms.MessageBox.Show(app.Name + ": UI-based install Success, click OK to continue");
                            returnValue = 0; // success
                        }
                    }
                    else
                    {
                        // false requests the non-silent install that shows the installer's UI.
                        returnValue = app.StartInstall(false);
                    }

                    if (returnValue == 0)
                    {
                        // install success
                        app.CurrentState = STWInstallStates.Existing;
                        app.InstallingState = STWInstallerState.Completed;
                        OnInstallerSuccess(new InstallEventsArgs(apps, "Install Success"));
                    }
                    else if (returnValue == 3010) // restart needed
                    {
                        app.CurrentState = STWInstallStates.Existing;
                        app.InstallingState = STWInstallerState.Completed;
                        OnInstallerSuccess(new InstallEventsArgs(apps, "Install Success"));
                        this.restartRequired = true;
                    }
                    else // for any other cases, the installer failed
                    {
                        // A second failure is final: the app keeps Failed and Unknown, and nothing
                        // adds it back to a list.
                        logger.Add(String.Format("Install failed in UI mode: {0}", returnValue));
                        app.CurrentState = STWInstallStates.Unknown;
                        app.InstallingState = STWInstallerState.Failed;
                        OnInstallerFailure(new InstallEventsArgs(apps, returnValue.ToString()));
                    }
                }
                catch (Exception e)
                {
                    // An exception on retry raises InstallerFailed but leaves the app's states as
                    // the first pass set them.
                    OnInstallerFailure(new InstallEventsArgs(apps, "Install Failed: " + e.Message));
                    logger.Add(String.Format("An error occurred trying to print \"{0}\"\n", e.Message));
                    logger.Add(String.Format("Process Return Value: {0}", returnValue));

                }
            }


            // mark this that the installation is complete
            OnInstallerCompleted(new InstallEventsArgs(null, "Install Completed"));
            // InstallerCompleted, raised just above after all three passes, carries a null list,
            // so its handlers must not read apps from the arguments.
            logger.Add("Master Installer Process Completed");

        }

        private void app_InstallerMessageSent(object sender, EventArgs e)
        {
        }



        /// <summary>
        /// Returns the collection of available apps to be installed.
        /// 
        /// Downloading and unzipping have occured in the launchpad installer
        /// so all the work here is to return the fully populate collection
        /// of all available Bellatec apps
        /// </summary>
        /// <returns></returns>
        private ArrayList GetAvailableApps()
        {
            // Each installer is kept only when its Init returns 0; any other result drops it
            // without logging, so it never appears in Applications or the install run. The order
            // of these blocks sets the install order.
            ArrayList apps = new ArrayList();

            ISTWAppInstaller app;

            // LaunchPad Installer
            app = new STWLaunchpadInstaller();

            if (app.Init() == 0)
            {
                apps.Add(app);
            }

            // Bellatec ET (simple name)
            app = new CatETInstaller();

            if (app.Init() == 0)
            {
                apps.Add(app);
            }

            // SIS DVD (STW/DVD/SIS...)
            app = new SISDVDInstaller();

            if (app.Init() == 0)
            {
                apps.Add(app);
            }

            // Bellatec Specific Installers
            // ServiceReport (simple name)

            app = new ServiceReportInstaller();

            if (app.Init() == 0)
            {
                apps.Add(app);
            }


            // Technical Analysis
            app = new TAInstaller();

            if (app.Init() == 0)
            {
                apps.Add(app);
            }

            // Bellatec Besttoby
            app = new CBTInstaller();

            if (app.Init() == 0)
            {
                apps.Add(app);
            }
            
            // DBS Upload Utility
            app = new UploadInstaller();

            if (app.Init() == 0)
            {
                apps.Add(app);
            }

            // Data Technician
            app = new DataTechInstaller();

            if (app.Init() == 0)
            {
                apps.Add(app);
            }

            return apps;
        }

        private void SetMaintenanceApps()
        {
            logger.Add("Maintenance Queue:  No maintenance queue");

            // Replaces any list assigned through MaintenanceApps with an empty one, so after Init
            // the maintenance pass does nothing unless the property is set again.
            this.maintenanceApps = new ArrayList();
        }

        #region events
        public delegate void InstallerFailureEventHandler(object sender, InstallEventsArgs e);
        public event InstallerFailureEventHandler InstallerFailed;

        public delegate void InstallerSuccessEventHandler(object sender, InstallEventsArgs e);
        public event InstallerSuccessEventHandler InstallerSuccess;

        public delegate void InstallerMessageEventHandler(object sender, InstallEventsArgs e);
        public event InstallerMessageEventHandler InstallerMessage;

        public delegate void InstallerCancelledEventHandler(object sender, InstallEventsArgs e);
        public event InstallerCancelledEventHandler InstallerCancelled;

        public delegate void InstallerStartEventHandler(object sender, InstallEventsArgs e);
        public event InstallerStartEventHandler InstallerStart;

        public delegate void InstallerCompletedEventHandler(object sender, InstallEventsArgs e);
        public event InstallerCompletedEventHandler InstallerCompleted;


        /// <summary>
        /// Each On method checks for subscribers first, so raising an event with no handlers
        /// attached does nothing.
        /// </summary>
        protected virtual void OnInstallerFailure(InstallEventsArgs e)
        {
            if (InstallerFailed != null)
                InstallerFailed(this, e);
        }

        protected virtual void OnInstallerSuccess(InstallEventsArgs e)
        {
            if (InstallerSuccess != null)
                InstallerSuccess(this, e);
        }

        protected virtual void OnInstallerMessage(InstallEventsArgs e)
        {
            if (InstallerMessage != null)
                InstallerMessage(this, e);
        }

        protected virtual void OnInstallerCancelled(InstallEventsArgs e)
        {
            if (InstallerCancelled != null)
                InstallerCancelled(this, e);
        }

        protected virtual void OnInstallerStart(InstallEventsArgs e)
        {
            if (InstallerStart != null)
                InstallerStart(this, e);
        }

        protected virtual void OnInstallerCompleted(InstallEventsArgs e)
        {
            if (InstallerCompleted != null)
                InstallerCompleted(this, e);
        }
        #endregion


        /// <summary>
        /// Aborts the installation
        /// </summary>
        public void AbortInstall()
        {
            // Thread.Abort raises ThreadAbortException inside InstallProcess; a catch block there
            // still raises InstallerFailed, then the abort continues, so InstallerCompleted is not
            // raised. Before any install has started this does nothing.
            if (this.threadInstall != null)
                this.threadInstall.Abort();
        }
    }

    #region Helpers
    static class STWInstallUtility
    {
        public static string MSIDirectoryFormat(string strPath)
        {
            // Doubles every backslash, e.g. C:\Apps\Data becomes C:\\Apps\\Data; a null path
            // throws.
            strPath = strPath.Replace(@"\", @"\\");

            return strPath;
        }

        /// <summary>
        /// Creates a collection of possible STW install
        /// actions based on the current STWInstallStates
        /// </summary>
        /// <param name="state"></param>
        /// <returns></returns>
        public static ArrayList ActionsByState(STWInstallStates state)
        {
            // States not named in the switch produce an empty list. Ignore is offered for every
            // listed state except Upgradeable.
            ArrayList           list = new ArrayList();

            // based on the state, what actions can we take?
            switch (state)
            {
                case STWInstallStates.NotInstalled:
                    // we can NewInstall or Ignore
                    list.Add(STWInstallActions.NewInstall);
                    list.Add(STWInstallActions.Ignore);
                    break;
                case STWInstallStates.Existing:
                    // existing can Ignore, Repair, or Uninstall
                    list.Add(STWInstallActions.Ignore);
                    list.Add(STWInstallActions.Repair);
                    list.Add(STWInstallActions.Uninstall); 
                    break;
                case STWInstallStates.Upgradeable:
                    // Upgradeable can Upgrade, or Uninstall
                    list.Add(STWInstallActions.Upgrade);
                    list.Add(STWInstallActions.Uninstall); 
                    break;
                case STWInstallStates.Newer:
                    // Newer version already installed can Ignore or Uninstalll
                    list.Add(STWInstallActions.Ignore);
                    list.Add(STWInstallActions.Uninstall);
                    break;
             }

            return list;
        }

        /// <summary>
        /// Returns the download locations of each of the .msis we want to install
        /// Based on a debugger being attached, or if this is launched from within PDT installer
        /// </summary>
        /// <returns></returns>
        public static string GetInstallLocations()
        {
            string strRetValue;

            if (Debugger.IsAttached)
            {
                // Debug runs read this environment variable and fall back to a fixed builds folder
                // when it is unset.
                strRetValue = Environment.GetEnvironmentVariable("PATH_TO_OUTPUT_FOLDER");

                if (strRetValue != null)
                {
                    return strRetValue;
                }

                return @"C:\Shared\Builds\";
            }
            else
            {
                strRetValue = "";

                if (System.Deployment.Application.ApplicationDeployment.IsNetworkDeployed)
                {
                    System.Deployment.Application.ApplicationDeployment ad;
                    ad = System.Deployment.Application.ApplicationDeployment.CurrentDeployment;
                    strRetValue = ad.UpdateLocation.LocalPath;
                    // Keeps the folder part including its last backslash, e.g.
                    // X:\Deploy\Setup.application gives X:\Deploy\; with no backslash LastIndexOf
                    // returns -1 and the result is empty.
                    strRetValue = strRetValue.Substring(0, strRetValue.LastIndexOf(@"\")+1);
                }
                else
                {
                    // Unlike the deployed branch, the current directory comes back without a
                    // trailing backslash, except at a drive root.
                    strRetValue = System.IO.Directory.GetCurrentDirectory();
                }

                
                return strRetValue;
            }
        }

        public static void copyDirectory(string Src, string Dst)
        {
          string[] Files;

          // Dst must be non-empty, since its last character is read; a trailing separator is added
          // so entry names can be appended directly.
          if(Dst[Dst.Length-1]!=Path.DirectorySeparatorChar) 
              Dst+=Path.DirectorySeparatorChar;
          if(!Directory.Exists(Dst)) Directory.CreateDirectory(Dst);
          // Entries include both files and subfolders; each subfolder is copied recursively into
          // the matching subfolder of Dst.
          Files=Directory.GetFileSystemEntries(Src);
          // Files named dotnetfx20.exe are skipped at every depth; other files overwrite any
          // existing copy because File.Copy is called with overwrite true.
          foreach(string Element in Files)
          {
            // Sub directories
            if (Directory.Exists(Element))
                copyDirectory(Element, Dst+Path.GetFileName(Element));
            // Files in directory
            else
            {
              // Exclude dotnetfx20.exe
              if (Path.GetFileName(Element)!="dotnetfx20.exe")
                File.Copy(Element, Dst+Path.GetFileName(Element), true);
            }
          }
        }
    }
    #endregion

}
