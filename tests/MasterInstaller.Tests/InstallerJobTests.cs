/*
 * Runs the master installer end to end against a scratch media folder that the Media helper
 * builds. Each test declares products on the media and products already installed, then either
 * inspects the InstallTool from media.Tool() or drives MainForm and its dialogs through Ui.Run.
 * Ui.Run takes a form factory, a callback for the main form and a callback for every other dialog
 * that opens. It returns the names of the dialogs seen, so a test can assert which ones appeared
 * and in what order. Media.Install runs an install pass and returns the ids of the threads it
 * used.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using Bellatec.MasterInstaller.BusinessLogic;
using Bellatec.MasterInstaller.BusinessLogic.Installers;
using Bellatec.MasterInstaller.GUI;
using Xunit;

namespace MasterInstaller.Tests
{
    public class InstallerJobTests : IDisposable
    {
        /// <summary>
        /// These identifiers are passed to media.Product and media.Installed, and looked up again
        /// through media.InstalledProduct. The *Upgrade constants go in the sixth argument of
        /// Product and the third of Installed. An installed entry under another code that shares
        /// that value is then taken as an earlier release of the product, as the Detect and upgrade
        /// tests show.
        /// </summary>
        const string Launchpad = "{E68E4DC3-EDEC-415F-B24A-1C86C3E16B9F}", Cbt = "{F8B92A31-A52D-49C2-B228-A793FF6A8FD8}",
            Ta = "{95CF0B25-DF61-4D34-B68E-004FAC24CE0B}", Sis = "{FB60CA06-8A5C-4866-96ED-C9E40DB0D733}",
            Et = "{5DEE1B81-A9B4-4857-B747-A07B8B23D976}", EtUpgrade = "{04A89CC6-3AD1-40B3-B764-7B1CF0662ED7}",
            EtOld = "{6CE72A93-3CA5-4151-9A18-B1DB5310D752}", EtOldUpgrade = "{E1211199-40C4-4C4C-AD8E-32548C5BCE2B}",
            Upload = "{9E68A6CA-8ECA-415D-A18B-C93298D35030}", UploadUpgrade = "{CBF44D6F-7B6F-4965-B461-FE3F802DF417}",
            DataTech = "{B7326A8A-65FB-4A66-81DF-62B865B30FBA}";
        /// <summary>
        /// xUnit creates a new instance of this class for each test and calls Dispose after it, so
        /// each test starts with its own empty media.
        /// </summary>
        readonly Media media = new Media();

        public void Dispose() { media.Dispose(); }

        string LaunchpadMedia(params string[] rows)
        {
            return media.Product("STW Launchpad", "Setup.exe", "STW Launchpad.msi", Launchpad, "10.1.0.0", "", rows);
        }

        void EtMedia()
        {
            media.Product("ET", "Setup.exe", "ET.msi", Et, "10.1.0.0", EtUpgrade);
        }

        [Fact]
        public void Start_MainShowsTheProductsOnTheMedia()
        {
            LaunchpadMedia();
            string row = null;
            // The main callback reads the first row and closes the form. The dialog callback
            // closes anything else, so the run cannot hang on an unexpected dialog.
            Ui.Run(null, f =>
            {
                ListViewItem item = Ui.Find<ListView>(f, "listViewApps").Items[0];
                // Name, check state, action column and Next button state are packed into one
                // string so that a single assertion checks all four.
                row = item.Text + "|" + item.Checked + "|" + item.SubItems[1].Text + "|" + Ui.Find<Button>(f, "buttonNext").Enabled;
                f.Close();
            }, d => d.Close());
            Assert.Equal("STW Launchpad|True|Install|True", row);
        }

        [Fact]
        public void Detect_ComparesMediaWithInstalledVersions()
        {
            LaunchpadMedia();
            media.Product("CBT", "Setup.exe", "CBT.msi", Cbt, "10.1.0.0", "");
            media.Product("TA", "setup.exe", "Technical Analysis.msi", Ta, "10.1.0.0", "");
            media.Product("SIS", "setup.exe", "Service Information System.msi", Sis, "2010.1.0.0", "");
            media.Product("Upload Utility", "Setup.exe", "DBS Upload Utility.msi", Upload, "10.1.0.0", UploadUpgrade);
            // Worked cases: CBT is installed at the media's own 10.1 and so is Existing. TA is
            // installed at 11.0, above the media's 10.1, and so is Newer. SIS is installed at
            // 2009.5, below 2010.1, and so is Upgradeable. The last entry uses another code but
            // carries UploadUpgrade, which makes the Upload Utility Upgradeable.
            media.Installed(Cbt, "10.1.0.0", "");
            media.Installed(Ta, "11.0.0.0", "");
            media.Installed(Sis, "2009.5.0.0", "");
            media.Installed("{11111111-2222-3333-4444-555555555555}", "9.0.0.0", UploadUpgrade);

            InstallTool tool = media.Tool();

            // Apps are looked up by the tool's display names, which differ from the media folder
            // names given above, for example CBT and SIS DVD.
            Assert.Equal(STWInstallStates.NotInstalled, Media.App(tool, "STW Launchpad").CurrentState);
            Assert.Equal(STWInstallStates.Existing, Media.App(tool, "Component Based Troubleshooting (CBT)").CurrentState);
            Assert.Equal(STWInstallStates.Newer, Media.App(tool, "Technical Analysis").CurrentState);
            ISTWAppInstaller sis = Media.App(tool, "SIS DVD");
            Assert.Equal(STWInstallStates.Upgradeable, sis.CurrentState);
            Assert.Equal(new Version(10, 1, 0, 0), sis.SourceVersion);
            Assert.Equal(STWInstallStates.Upgradeable, Media.App(tool, "DBS Upload Utility").CurrentState);
            // There is one application per product on the media, five in all.
            Assert.Equal(5, tool.Applications.Count);
        }

        [Fact]
        public void OutOfDate_ProductStopsTheInstaller()
        {
            EtMedia();
            // An installed ET at 4.7 under the upgrade value makes the only dialog an
            // InvalidAppsForm, and the version appears in its message.
            media.Installed("{22222222-2222-3333-4444-555555555555}", "4.7.0.0", EtUpgrade);
            string message = null;
            var seen = Ui.Run(() => new MainForm(), f => f.Close(), d =>
            {
                message = ((InvalidAppsForm)d).textMessage.Text;
                Ui.Click(d, "OK");
            });
            Assert.Equal(new[] { "InvalidAppsForm" }, seen);
            Assert.Contains("Electronic Technician version 4.7", message);
        }

        [Fact]
        public void RunningProduct_MustBeClosedThenIsDetectedAgain()
        {
            LaunchpadMedia();
            // Copying /bin/sleep under the product's executable name and running it for 120
            // seconds gives a process that the installer sees as the running product.
            string fake = Path.Combine(media.Dir, "STWLaunchpad");
            File.Copy("/bin/sleep", fake, true);
            Process running = Process.Start(fake, "120");
            try
            {
                bool ready = false;
                // The main callback records whether Next is enabled once the dialog has been dealt
                // with.
                var seen = Ui.Run(() => new MainForm(), f => { ready = Ui.Find<Button>(f, "buttonNext").Enabled; f.Close(); }, d =>
                {
                    // The process is ended before Retry is clicked, so the second detection finds
                    // nothing running and the main form becomes ready.
                    if (!running.HasExited) running.Kill();
                    running.WaitForExit();
                    Ui.Click(d, "Retry");
                });
                Assert.Equal(new[] { "AppStartedForm" }, seen);
                Assert.True(ready);
            }
            finally
            {
                // This kill runs only if the test failed before the dialog callback ended the
                // process.
                if (!running.HasExited) running.Kill();
                File.Delete(fake);
            }
        }

        [Fact]
        public void Choose_CheckAndRepairSetTheActions()
        {
            media.Product("CBT", "Setup.exe", "CBT.msi", Cbt, "10.1.0.0", "");
            media.Installed(Cbt, "10.1.0.0", "");
            // The trailing underscore is needed because unchecked is a C# keyword.
            STWInstallActions repair = 0, unchecked_ = 0;
            bool repairEnabled = false, installEnabled = true;
            Ui.Run(() => new MainForm(), f =>
            {
                ISTWAppInstaller app = (ISTWAppInstaller)Ui.Tool(f).Applications[0];
                ListView list = Ui.Find<ListView>(f, "listViewApps");
                CheckBox box = Ui.Find<CheckBox>(f, "checkBoxRepair");
                // The row is focused first, then the repair box is read. For a product installed
                // at the media's version that box is expected to be enabled.
                list.Items[0].Focused = true;
                repairEnabled = box.Enabled;
                box.Checked = true;
                repair = app.Action;
                // Unchecking the only row sets its action to Ignore, and Next is expected to turn
                // off because nothing is left to do.
                list.Items[0].Checked = false;
                unchecked_ = app.Action;
                installEnabled = Ui.Find<Button>(f, "buttonNext").Enabled;
                f.Close();
            }, d => d.Close());
            Assert.True(repairEnabled);
            Assert.Equal(STWInstallActions.Repair, repair);
            Assert.Equal(STWInstallActions.Ignore, unchecked_);
            Assert.False(installEnabled);
        }

        [Fact]
        public void Details_ShowAdvertisementVersionsAndFolder()
        {
            LaunchpadMedia();
            // The advertisement file follows the Advertisements/STW_en-US.rtf pattern, and its
            // text must appear in the only RichTextBox on the main form.
            File.WriteAllText(Path.Combine(media.Dir, "Advertisements", "STW_en-US.rtf"), @"{\rtf1\ansi The launchpad of all tools.\par}");
            string text = null, available = null, installed = null;
            Ui.Run(() => new MainForm(), f =>
            {
                text = Ui.All(f).OfType<RichTextBox>().Single().Text;
                available = Ui.Find<Label>(f, "labelAvailableVersion").Text;
                installed = Ui.Find<Label>(f, "labelInstalledVersion").Text;
                f.Close();
            }, d => d.Close());
            Assert.Contains("The launchpad of all tools.", text);
            Assert.Contains("10.1.0.0", available);
            Assert.Contains("Not installed", installed);
        }

        [Fact]
        public void Licence_NoticeThenAgreementAndDecliningInstallsNothing()
        {
            // ET 9.0 is installed under EtUpgrade, so pressing Next offers an upgrade. This shows
            // an upgrade notice and then the EULA read from EULA/ET_EULA_en-US.rtf.
            EtMedia();
            File.WriteAllText(Path.Combine(media.Dir, "EULA", "ET_EULA_en-US.rtf"), @"{\rtf1\ansi ET licence terms.\par}");
            media.Installed("{33333333-2222-3333-4444-555555555555}", "9.0.0.0", EtUpgrade);
            string eula = null;
            bool okBeforeAccepting = true;
            var seen = Ui.Run(() => new MainForm(), f =>
            {
                Ui.Find<Button>(f, "buttonNext").PerformClick();
                f.Close();
            }, d =>
            {
                // The dialog callback tells the two licence forms apart by type. It reads the EULA
                // text and the state of the OK button, then declines.
                if (d is LicenseUpgradeForm) Ui.Click(d, "OK");
                else if (d is LicenseAgreementForm)
                {
                    eula = Ui.All(d).OfType<RichTextBox>().Single().Text;
                    okBeforeAccepting = Ui.All(d).OfType<Button>().Single(b => b.Text == "OK").Enabled;
                    Ui.Click(d, "Cancel");
                }
                else d.Close();
            });
            Assert.Equal(new[] { "LicenseUpgradeForm", "LicenseAgreementForm" }, seen);
            Assert.Contains("ET licence terms.", eula);
            Assert.False(okBeforeAccepting);
            // Declining must leave the old 9.0 entry as it was and install no ET 10.1.
            Assert.Equal("9.0.0.0", media.InstalledProduct("{33333333-2222-3333-4444-555555555555}")[1]);
            Assert.Null(media.InstalledProduct(Et));
        }

        [Fact]
        public void Install_RunsOnABackgroundThreadAndLogs()
        {
            LaunchpadMedia();
            InstallTool tool = media.Tool();
            Media.App(tool, "STW Launchpad").Action = STWInstallActions.NewInstall;
            // The start time is moved back one second so that a log written in the same second
            // still counts despite coarse file timestamps.
            DateTime start = DateTime.Now.AddSeconds(-1);

            var threads = Media.Install(tool);

            // The calling thread must not be among the threads the install used.
            Assert.DoesNotContain(Thread.CurrentThread.ManagedThreadId, threads);
            Assert.Equal(STWInstallerState.Completed, Media.App(tool, "STW Launchpad").InstallingState);
            Assert.Equal("10.1.0.0", media.InstalledProduct(Launchpad)[1]);
            string logs = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Bellatec", "Installer");
            // Only logs written since the test began are counted, so a log left by an earlier run
            // cannot satisfy the check.
            Assert.Contains(Directory.GetFiles(logs, "STW Launchpad*.log"), l => File.GetLastWriteTime(l) >= start
                && File.ReadAllText(l).Contains("Installation completed successfully"));
            Assert.Contains("Master Installer Process Completed", File.ReadAllText(Path.Combine(logs, "Installer.log")));
        }

        [Fact]
        public void Uninstall_LeavesTheProductFolderOnTheMedia()
        {
            // path is the Launchpad folder on the media. It is checked after the uninstall.
            string path = LaunchpadMedia();
            media.Installed(Launchpad, "10.1.0.0", "");
            InstallTool tool = media.Tool();
            Media.App(tool, "STW Launchpad").Action = STWInstallActions.Uninstall;

            Media.Install(tool);

            Assert.Null(media.InstalledProduct(Launchpad));
            Assert.True(File.Exists(Path.Combine(path, "Setup.exe")));
        }

        [Fact]
        public void EtUpgrade_RemovesTheOldStandaloneEtFirst()
        {
            EtMedia();
            // Two earlier ETs are installed: a 9.0 under EtUpgrade and an old standalone 4.9 under
            // EtOld/EtOldUpgrade. An InstallShield product folder carries the old package, and the
            // registry UninstallString points at its Setup.exe with remove-only switches.
            media.Installed("{44444444-2222-3333-4444-555555555555}", "9.0.0.0", EtUpgrade);
            media.Installed(EtOld, "4.9.0.0", EtOldUpgrade);
            string uninstaller = media.Product("InstallShield Installation Information", "Setup.exe", "ETOld.msi", EtOld, "4.9.0.0", EtOldUpgrade);
            media.Key(@"SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall\InstallShield_" + EtOld, "UninstallString",
                Path.Combine(uninstaller, "Setup.exe") + " -runfromtemp -l0x0409 -removeonly");
            InstallTool tool = media.Tool();
            Media.App(tool, "Electronic Technician").Action = STWInstallActions.Upgrade;

            Media.Install(tool);

            Assert.Null(media.InstalledProduct(EtOld));
            Assert.Null(media.InstalledProduct("{44444444-2222-3333-4444-555555555555}"));
            Assert.Equal("10.1.0.0", media.InstalledProduct(Et)[1]);
        }

        [Fact]
        public void UploadUpgrade_KeepsTheUsersConfigXml()
        {
            // A real Config.xml under CommonApplicationData would be overwritten here. Any
            // existing one is copied to a .test file first and restored in finally.
            string folder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Bellatec", "SIMS DBS Upload Utility");
            string config = Path.Combine(folder, "Config.xml"), saved = config + ".test";
            Directory.CreateDirectory(folder);
            Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData));
            if (File.Exists(config)) File.Copy(config, saved, true);
            try
            {
                // The tab-separated File row has the package install its Config.xml into that
                // common folder, with the default content written next to the package.
                string path = media.Product("Upload Utility", "Setup.exe", "DBS Upload Utility.msi", Upload, "10.1.0.0", UploadUpgrade,
                    @"File	[CommonAppDataFolder]Bellatec\SIMS DBS Upload Utility\Config.xml	Config.xml");
                File.WriteAllText(Path.Combine(path, "Config.xml"), "<Config>default</Config>");
                File.WriteAllText(config, "<Config>user's settings</Config>");
                media.Installed("{55555555-2222-3333-4444-555555555555}", "9.0.0.0", UploadUpgrade);
                InstallTool tool = media.Tool();
                Media.App(tool, "DBS Upload Utility").Action = STWInstallActions.Upgrade;

                Media.Install(tool);

                Assert.Equal("10.1.0.0", media.InstalledProduct(Upload)[1]);
                // After the upgrade the user's content must survive in place of the package
                // default.
                Assert.Equal("<Config>user's settings</Config>", File.ReadAllText(config));
            }
            finally
            {
                // The backup is first moved aside to a .restore name, the test's file is then
                // deleted and the backup moved back. When there was no backup, the test's config
                // is simply deleted.
                if (File.Exists(saved)) File.Move(saved, config + ".restore");
                File.Delete(config);
                if (File.Exists(config + ".restore")) File.Move(config + ".restore", config);
            }
        }

        [Fact]
        public void Results_FailureIsReportedAndRestartIsRequested()
        {
            // The ScheduleReboot row makes the Launchpad install request a restart. The CBT
            // package is then overwritten with a one-row table file so that its install fails.
            LaunchpadMedia("InstallExecuteSequence\tScheduleReboot");
            string cbt = media.Product("CBT", "Setup.exe", "CBT.msi", Cbt, "10.1.0.0", "");
            File.WriteAllText(Path.Combine(cbt, "CBT.msi"), "Property\tProductName\tbroken package\n");
            string results = null;
            Form main = null;
            // The main callback starts the install with Next. Dialogs are answered by type: the
            // licence is accepted, the results are read on the restart prompt, and every other
            // dialog except the status form gets OK.
            var seen = Ui.Run(() => main = new MainForm(), f => Ui.Find<Button>(f, "buttonNext").PerformClick(), d =>
            {
                if (d is LicenseAgreementForm)
                {
                    Ui.All(d).OfType<CheckBox>().Single().Checked = true;
                    Ui.Click(d, "OK");
                }
                else if (d is SuccessRestartForm)
                {
                    ListView list = Ui.Find<ListView>(main, "listViewApps");
                    results = string.Join(",", list.Items.Cast<ListViewItem>().Select(i => i.Text + "=" + i.SubItems[1].Text));
                    Ui.Click(d, "Yes");
                }
                else if (!(d is InstallStatusForm)) Ui.Click(d, "OK");
            });
            // Only the form names, minus the message box, must follow this exact order. The
            // message box is checked separately because it appears along the way.
            Assert.Equal(new[] { "LicenseAgreementForm", "InstallStatusForm", "SuccessRestartForm" }, seen.Where(s => s.EndsWith("Form") && s != "MessageBoxForm"));
            Assert.Contains("MessageBoxForm", seen);
            Assert.Equal("STW Launchpad=Installed,Component Based Troubleshooting (CBT)=Failed", results);
            // The shutdown log is polled for up to 300 × 100 ms = 30 s, because the restart
            // request is written asynchronously.
            for (int i = 0; i < 300 && !File.Exists(media.ShutdownLog); i++) Thread.Sleep(100);
            // The shutdown command must end with the -r restart switch.
            Assert.EndsWith(" -r", File.ReadAllText(media.ShutdownLog).Trim());
        }

        [Fact]
        public void Abort_StopsTheInstallThread()
        {
            string path = LaunchpadMedia();
            InstallTool tool = media.Tool();
            Media.App(tool, "STW Launchpad").Action = STWInstallActions.NewInstall;
            // A setup that runs until it is stopped.
            string pid = Path.Combine(media.Dir, "setup.pid");
            // Setup.exe becomes a shell script that records its pid and then execs sleep. Because
            // exec keeps the same pid, the recorded pid is the sleeping process killed in finally.
            File.WriteAllText(Path.Combine(path, "Setup.exe"), "#!/bin/sh\necho $$ > '" + pid + "'\nexec sleep 60\n");
            Process.Start("chmod", "+x '" + Path.Combine(path, "Setup.exe") + "'").WaitForExit();
            ManualResetEvent started = new ManualResetEvent(false);
            bool completed = false;
            // The event lets the form callback wait until the installer has really started, and
            // the flag records whether completion was ever reported.
            tool.InstallerStart += (s, e) => started.Set();
            tool.InstallerCompleted += (s, e) => completed = true;
            InstallStatusForm status = new InstallStatusForm { AppInstaller = tool };
            try
            {
                Ui.Run(() => status, f =>
                {
                    // The test waits at most 60 s for the start before clicking Abort.
                    Assert.True(started.WaitOne(60000));
                    Ui.Click(f, "Abort");
                    f.Close(); // run here without an owner: the Abort button ends a modal dialog only
                }, d => d.Close());
                ISTWAppInstaller app = Media.App(tool, "STW Launchpad");
                // The state is polled for up to 30 s while it still reads Installing, because the
                // abort ends the install thread asynchronously.
                for (int i = 0; i < 300 && app.InstallingState == STWInstallerState.Installing; i++) Thread.Sleep(100);
                Assert.True(status.InstallCancelled);
                Assert.Equal(STWInstallerState.Failed, app.InstallingState);
                Assert.False(completed);
                Assert.Null(media.InstalledProduct(Launchpad));
            }
            finally
            {
                // The sleeper is killed by its recorded pid in case the abort left it running.
                if (File.Exists(pid)) Process.Start("kill", File.ReadAllText(pid).Trim()).WaitForExit();
                File.Delete(pid);
            }
        }

        [Fact]
        public void DataTechnician_IsOfferedAndInstalledWithItsResponseFile()
        {
            media.Product("Data Technician", "setup.exe", "Data Technician.msi", DataTech, "10.1.0.0", "");
            InstallTool tool = media.Tool();
            // A product put on the media as Data Technician is offered under the display name Cat
            // Data Technician.
            ISTWAppInstaller app = Media.App(tool, "Cat Data Technician");
            Assert.Equal(STWInstallStates.NotInstalled, app.CurrentState);
            app.Action = STWInstallActions.NewInstall;

            Media.Install(tool);

            Assert.Equal(STWInstallerState.Completed, app.InstallingState);
            // The other tests compare the second field of the installed entry with the version.
            // Here the fifth field is compared with the install folder.
            Assert.Equal(@"C:\Program Files\Bellatec\DataTechnician", media.InstalledProduct(DataTech)[4]);
        }
    }
}
