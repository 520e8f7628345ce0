/*
 * The tests write a log file into each product's folder under the common application data
 * directory, open GetLogsForm, pick folders with its buttons or check boxes, and then call its
 * private ZipLogs by reflection or click its email button. Run closes every other form that opens
 * meanwhile and returns its text, so an empty result means no message box was shown. The zip is
 * read with Ionic.Zip and its entry names are compared with the file names written. The log files
 * stay on disk, except in the test that deletes its own.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using GetLogs;
using Xunit;

namespace GetLogs.Tests
{
    /// <summary>Each test writes log files where the writer parts write them, then zips them through the form.</summary>
    public class GetLogsTests
    {
        /// <summary>
        /// This is the shared data folder; each key of the dictionary in WriteLogs is a product
        /// folder below it.
        /// </summary>
        private static readonly string Data = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Bellatec");

        // One log of each product, named as its writer names it; returns folder-less names.
        private static Dictionary<string, string> WriteLogs()
        {
            // One timestamp serves every name and line, so the dated parts of the names agree with
            // each other: seconds for the upload utility, the day for TA, the month and then the
            // four-digit year for CBT.
            DateTime now = DateTime.Now;
            var logs = new Dictionary<string, string>
            {
                { "Service Report/Log", "RptServerLog.log" },
                { "SIMS DBS Upload Utility/Logs", "GetLogsTest_" + now.ToString("yyyyMMdd_HHmmss") + ".log" },
                { "STW/STWLaunchpadLog", "STWLaunchpad.log" },
                { "TA/log", "TALOG_" + now.ToString("yyyyMMdd") + ".log" },
                { "CBT/Log", "CBTLOG_" + now.ToString("MM") + now.Year + ".log" },
                { "Installer", "Installer.log" },
            };
            foreach (var log in logs)
            {
                Directory.CreateDirectory(Path.Combine(Data, log.Key));
                // AppendAllText creates the file or adds a line to it, so a repeated run reuses a
                // log of the same name instead of failing.
                File.AppendAllText(Path.Combine(Data, log.Key, log.Value), now.ToString("s") + " GetLogs test" + Environment.NewLine);
            }
            return logs;
        }

        private static object Call(GetLogsForm form, string method, params object[] args)
        {
            // ZipLogs is a private instance method, hence the NonPublic and Instance flags; an
            // exception inside it reaches the test wrapped in a TargetInvocationException.
            return typeof(GetLogsForm).GetMethod(method, BindingFlags.Instance | BindingFlags.NonPublic).Invoke(form, args);
        }

        /// <summary>
        /// Find with true also searches nested containers, and Single fails the test if the button
        /// name is missing or appears twice.
        /// </summary>
        private static void Click(GetLogsForm form, string button)
        {
            ((Button)form.Controls.Find(button, true).Single()).PerformClick();
        }

        // Runs a job of the form; a message box it shows is closed and returned, so no test hangs on one.
        private static List<string> Run(Form form, Action job)
        {
            var shown = new List<string>();
            // A Windows Forms timer ticks on the UI thread, so it fires while a modal message box
            // runs its message loop; every 200 ms it closes any open form other than the one under
            // test.
            using (var timer = new Timer { Interval = 200 })
            {
                timer.Tick += (s, e) =>
                {
                    foreach (Form f in Application.OpenForms.Cast<Form>().Where(f => f != form).ToList())
                    {
                        // Each closed form is recorded as its caption followed by the text of its
                        // top-level controls.
                        shown.Add(f.Text + " " + string.Join(" ", f.Controls.Cast<Control>().Select(c => c.Text)));
                        f.Close();
                    }
                };
                timer.Start();
                job();
            }
            return shown;
        }

        private static IEnumerable<string> Entries(string zip)
        {
            // Entry names are cut to bare file names, so the checks go by name only; ToList reads
            // them before the zip file is disposed.
            using (var file = Ionic.Zip.ZipFile.Read(zip))
                return file.EntryFileNames.Select(Path.GetFileName).ToList();
        }

        [Fact]
        public void SelectAll_ZipsEveryProductsLogFolder_WithTheUploadFolderFoundThroughItsExe()
        {
            var logs = WriteLogs();
            string zip = Path.Combine(Path.GetTempPath(), "STWLogs-" + Guid.NewGuid().ToString("N") + ".zip");
            using (var form = new GetLogsForm())
            {
                form.Show();
                Click(form, "buttonSelectAll");
                bool ok = false;
                // ZipLogs must return true and show no message box.
                Assert.Empty(Run(form, () => ok = (bool)Call(form, "ZipLogs", zip)));
                Assert.True(ok);
            }
            // Except leaves any written log missing from the zip; extra entries are allowed.
            Assert.Empty(logs.Values.Except(Entries(zip)));
            File.Delete(zip);
        }

        [Fact]
        public void SelectNone_ThenOneBox_ZipsOnlyThatFolder()
        {
            var logs = WriteLogs();
            string zip = Path.Combine(Path.GetTempPath(), "STWLogs-" + Guid.NewGuid().ToString("N") + ".zip");
            using (var form = new GetLogsForm())
            {
                form.Show();
                Click(form, "buttonSelectAll");
                // Select all followed by select none clears every box, so only the CBT box checked
                // next is selected.
                Click(form, "buttonSelectNone");
                ((CheckBox)form.Controls.Find("checkBoxCBT", true).Single()).Checked = true;
                Assert.Empty(Run(form, () => Call(form, "ZipLogs", zip)));
            }
            var entries = Entries(zip).ToList();
            Assert.Contains(logs["CBT/Log"], entries);
            // No other product's log may appear, even though all of them were just written.
            Assert.Empty(logs.Values.Where(l => l != logs["CBT/Log"]).Intersect(entries));
            File.Delete(zip);
        }

        [Fact]
        public void EachLogStaysUnderItsFolder_SoTwoLogsOfOneNameBothGoIn()
        {
            // A new unique name gives both folders a file of the same name, and each file holds
            // its own folder name so the two can be told apart.
            string name = "same-" + Guid.NewGuid().ToString("N") + ".log";
            string[] folders = { "TA/log", "CBT/Log" };
            foreach (string folder in folders)
            {
                Directory.CreateDirectory(Path.Combine(Data, folder));
                File.WriteAllText(Path.Combine(Data, folder, name), folder);
            }
            string zip = Path.Combine(Path.GetTempPath(), "STWLogs-" + Guid.NewGuid().ToString("N") + ".zip");
            try
            {
                using (var form = new GetLogsForm())
                {
                    form.Show();
                    Click(form, "buttonSelectNone");
                    ((CheckBox)form.Controls.Find("checkBoxTA", true).Single()).Checked = true;
                    ((CheckBox)form.Controls.Find("checkBoxCBT", true).Single()).Checked = true;
                    Assert.Empty(Run(form, () => Call(form, "ZipLogs", zip)));
                }
                using (var file = Ionic.Zip.ZipFile.Read(zip))
                    foreach (string folder in folders)
                    {
                        // The entry is looked up by its full source path, so each copy must sit
                        // under its own folder in the zip rather than overwrite the other.
                        var entry = file[Path.Combine(Data, folder, name).TrimStart('/')];
                        var text = new MemoryStream();
                        entry.Extract(text);
                        Assert.Equal(folder, System.Text.Encoding.UTF8.GetString(text.ToArray()));
                    }
            }
            finally
            {
                // Runs even when an assertion fails, so neither the test files nor the zip are
                // left behind.
                foreach (string folder in folders) File.Delete(Path.Combine(Data, folder, name));
                File.Delete(zip);
            }
        }

        [Fact]
        public void EmailLogs_WritesTheMessageWithTheZipAttached()
        {
            var logs = WriteLogs();
            string outbox = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "Outbox");
            Directory.CreateDirectory(outbox);
            // Listing the .eml files first lets the new message be found by difference, and Single
            // requires exactly one new file.
            var before = Directory.GetFiles(outbox, "*.eml");
            using (var form = new GetLogsForm())
            {
                form.Show();
                Click(form, "buttonSelectAll");
                Assert.Empty(Run(form, () => Click(form, "buttonEmailLogs")));
            }
            string eml = File.ReadAllText(Directory.GetFiles(outbox, "*.eml").Except(before).Single());
            Assert.Contains("Subject: STW Support - log files", eml);
            Assert.Contains("See attached log file", eml);
            // The attachment is the zip of the logs.
            string base64 = Regex.Match(eml, "Content-Transfer-Encoding: base64\r\n.*?\r\n\r\n(.*?)\r\n--", RegexOptions.Singleline).Groups[1].Value;
            string zip = Path.GetTempFileName();
            File.WriteAllBytes(zip, Convert.FromBase64String(base64));
            Assert.Empty(logs.Values.Except(Entries(zip)));
            File.Delete(zip);
        }
    }
}
