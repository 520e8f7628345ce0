/*
 * Drives the launchpad's main window, settings dialog and help window inside the test process.
 * Buttons are clicked with PerformClick, and the message loop is pumped wherever a click starts
 * work that finishes later. The tests change machine-wide files: the settings XML under the common
 * application data folder, and the application XML folder. Each test restores what it changed in a
 * finally block, and parallel runs are turned off for the assembly. Buttons are found by their
 * text after sorting by vertical position, and that sort is also how their order on the window is
 * checked.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using Bellatec.CBT.Common;
using Bellatec.CBT.DataLayer;
using Bellatec.STWLaunchpad;
using Xunit;

// The tests share the machine's STWSettings.xml and Application XML folder: run one at a time.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace STWLaunchpad.Tests
{
    public class LaunchpadTests
    {
        /// <summary>
        /// The settings path is built from CommonApplicationData plus a forward-slash subpath. The
        /// settings test reads the file before it starts and writes it back afterwards, so the
        /// machine's own settings survive the run.
        /// </summary>
        private static readonly string STWSettingsFile = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + "/Bellatec/STW/STWSettings.xml";
        /// <summary>
        /// This is a rooted path, so Path.Combine keeps it as the base. The launch test drops an
        /// application XML into this folder and deletes it again.
        /// </summary>
        private const string AppXmlFolder = "/Bellatec/STW/Application XML";

        /// <summary>
        /// Sorting by Top gives the buttons in the order a user sees them from top to bottom. Index
        /// 0 is the topmost button, and the last three are the fixed buttons the first test checks.
        /// </summary>
        private static List<Button> Buttons(Form form)
        {
            return form.Controls.OfType<Button>().OrderBy(b => b.Top).ToList();
        }

        /// <summary>
        /// Pumps the message loop while polling, because the work under test may need window
        /// messages to finish. It gives up silently after 20 seconds and leaves the caller's own
        /// assert to report the failure.
        /// </summary>
        private static void WaitFor(Func<bool> condition)
        {
            Stopwatch watch = Stopwatch.StartNew();
            while (!condition() && watch.Elapsed < TimeSpan.FromSeconds(20))
            {
                Application.DoEvents();
                Thread.Sleep(50);
            }
        }

        [Fact]
        public void Launchpad_OneButtonPerApplicationXmlInOrder_StartsTheApplication()
        {
            // A unique marker file in the temp folder. The launched shell command creates it, so
            // its appearance proves the Test button started the process.
            string marker = Path.Combine(Path.GetTempPath(), "stw-launch-" + Guid.NewGuid().ToString("N"));
            string appXml = Path.Combine(AppXmlFolder, "cat11.xml");
            // The launch entry runs /bin/sh with -c and an echo redirected into the marker. The
            // redirection needs the marker path to contain no space, which the temp path and a
            // GUID in N format give.
            File.WriteAllText(appXml, "<application><launch name=\"Test\" exe=\"/bin/sh\" parameters=\"-c 'echo started > " + marker + "'\" url=\"\" /></application>");
            try
            {
                using (frmMain main = new frmMain())
                {
                    List<string> texts = Buttons(main).Select(b => b.Text).ToList();
                    // TA, SIS and SR must appear in that order. The message joins all button
                    // texts, so a failure shows the full list.
                    Assert.True(texts.IndexOf("TA") < texts.IndexOf("SIS") && texts.IndexOf("SIS") < texts.IndexOf("SR"), string.Join(",", texts));
                    // The entry read from cat11.xml comes after the built-in buttons and directly
                    // before the settings and help buttons, which end the list.
                    Assert.Equal(new[] { "Test", "STW Settings", "STW Help" }, texts.Skip(texts.Count - 3));
                    // Neighbouring buttons must be 44 pixels apart, measured top to top.
                    Assert.Equal(44, Buttons(main)[1].Top - Buttons(main)[0].Top);

                    // PerformClick raises a click only on a button that can be selected, which
                    // needs the form shown.
                    main.Show();
                    Buttons(main).Single(b => b.Text == "Test").PerformClick();
                    WaitFor(() => File.Exists(marker));
                    Assert.True(File.Exists(marker));
                }
            }
            finally
            {
                // Runs even when an assert fails, so the application folder loses the extra entry.
                // File.Delete on a marker that never appeared does nothing.
                File.Delete(appXml);
                File.Delete(marker);
            }
        }

        [Fact]
        public void SettingsButton_DialogLoadsChangesAndSaves_KeysMeetCBT()
        {
            // The whole settings file is kept as text and written back in finally. This copy is
            // also what the later assert searches for the value the dialog showed on opening.
            string saved = File.ReadAllText(STWSettingsFile);
            string shownSISWeb = null, title = null;
            try
            {
                using (frmMain main = new frmMain())
                using (System.Windows.Forms.Timer timer = new System.Windows.Forms.Timer { Interval = 100 })
                {
                    main.Show();
                    // The settings dialog is modal, so the PerformClick below does not return
                    // until the dialog closes. The timer ticks on the same UI thread inside the
                    // dialog's loop; it finds the open dialog, fills it in and presses OK.
                    timer.Tick += delegate
                    {
                        frmDataPreference pref = Application.OpenForms.OfType<frmDataPreference>().FirstOrDefault();
                        if (pref == null) return;
                        // Stopped first, so a later tick cannot start the same work again while
                        // this tick still holds the dialog.
                        timer.Stop();
                        try
                        {
                            title = pref.Text;
                            shownSISWeb = pref.Controls["txtSISWebPath"].Text;
                            // The value is padded with spaces, and the check after saving expects
                            // it stored without them.
                            pref.Controls["txtSISWebPath"].Text = " https://sis.test ";
                            pref.Controls["txtSISNWPath"].Text = "https://sisnet.test";
                            pref.Controls["txtCBTWebPath"].Text = "https://cbt.test";
                            ((Button)pref.Controls["btnOk"]).PerformClick();
                        }
                        finally
                        {
                            // If OK left the dialog open, it is closed here so the modal loop ends
                            // and the test does not hang.
                            if (pref.Visible) pref.Close();
                        }
                    };
                    timer.Start();
                    Buttons(main).Single(b => b.Text == "STW Settings").PerformClick();
                }
                Assert.Equal("STW Settings", title);
                // The path shown on opening must match a value attribute in the file as it was
                // before the run, which shows that the dialog loaded from that file.
                Assert.Contains("value=\"" + shownSISWeb + "\"", saved);
                // The saved values are read back through CBTDAO rather than from the file,
                // checking that they are stored under the keys CBTDAO reads.
                Dictionary<CBTSettings, string> cbt = CBTDAO.GetSettings();
                Assert.Equal("https://sis.test", cbt[CBTSettings.SISWebPath]);
                Assert.Equal("https://sisnet.test", cbt[CBTSettings.SISNetworkPath]);
                Assert.Equal("https://cbt.test", cbt[CBTSettings.CBTWebPath]);
            }
            finally
            {
                File.WriteAllText(STWSettingsFile, saved);
            }
        }

        [Fact]
        public void SettingsDialog_WithoutSettingsFile_RefusesOkAndWritesNothing()
        {
            // The settings file is moved aside rather than deleted, so the finally block can put
            // it back.
            string moved = STWSettingsFile + ".test";
            File.Move(STWSettingsFile, moved);
            try
            {
                using (frmDataPreference pref = new frmDataPreference())
                {
                    pref.Show();
                    pref.Controls["txtSISWebPath"].Text = "https://sis.test";
                    ((Button)pref.Controls["btnOk"]).PerformClick();
                    // With no settings file, pressing OK must leave the dialog open and must not
                    // create the file.
                    Assert.True(pref.Visible);
                    Assert.False(File.Exists(STWSettingsFile));
                }
            }
            finally
            {
                // Any file the dialog wrote is removed before the original is moved back, because
                // File.Move throws when the target exists.
                File.Delete(STWSettingsFile);
                File.Move(moved, STWSettingsFile);
            }
        }

        [Fact]
        public void HelpButton_OpensHelpWindowOnTheUserManual()
        {
            using (frmMain main = new frmMain())
            {
                main.Show();
                Buttons(main).Single(b => b.Text == "STW Help").PerformClick();
                // The help window is looked up among the main window's owned forms. Single throws
                // when there is none or more than one.
                frmHelp help = main.OwnedForms.OfType<frmHelp>().Single();
                Assert.True(help.Visible);
                Assert.Equal("STW Help", help.Text);
                // The help file must be named STWHelp.htm and must mention the settings button.
                Assert.Equal("STWHelp.htm", Path.GetFileName(help.HelpFileName));
                Assert.Contains("STW Settings", File.ReadAllText(help.HelpFileName));
            }
        }
    }
}
