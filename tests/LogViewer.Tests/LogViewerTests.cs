/*
 * Exercises the log viewer form directly on the test thread. Each test appends a marked line to a
 * log file under the machine-wide data folder, chooses that file's set in the form's combo box and
 * reads the text the form shows. Writers lists the sixteen sets by display name, folder and file
 * name, and the tests index into it. Write dates each file ahead so the viewer picks it as newest.
 * Forms are only shown, not run, so the one test that waits for a change pumps messages itself.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using LogViewer;
using Xunit;

namespace LogViewer.Tests
{
    /// <summary>Each test writes log files where (and as) the writer parts write them, then views them in Form1.</summary>
    public class LogViewerTests
    {
        /// <summary>
        /// Every folder in Writers is relative to this root. Select asserts that the folder the
        /// viewer uses exists, so the viewer must resolve the same root.
        /// </summary>
        private static readonly string Data = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Bellatec");

        // The 16 log sets: the viewer's name, the writer's folder and a file named as the writer names it.
        private static readonly string[][] Writers =
        {
            new[] { "Service Report", "Service Report/Log", "ServiceReportLog99.log" },            // 026 ExceptionWriter
            new[] { "Report Server", "Service Report/Log", "RptServerLog.log" },                  // 025 ServerLog
            new[] { "TA", "TA/log", "TALOG_" + DateTime.Now.ToString("yyyyMMdd") + ".log" }, // 012 ExceptionWriter
            new[] { "STW Launchpad", "STW/STWLaunchpadLog", "STWLaunchpad.log" },                 // 030 App.config LogFile
            new[] { "Upload Utility", "SIMS DBS Upload Utility/Logs", "Test_20000101_000000.log" },// 016 ErrorLog
            new[] { "SR Integrator", "Service Report/Log", "integratorapp.log" },                 // 027 App.config LogFile
            new[] { "CBT DVD/Network", "CBT/Log", "CBTLOG_" + DateTime.Now.ToString("MM") + DateTime.Now.Year + ".log" }, // 007 ExceptionLogger
            new[] { "Master Installer", "Installer", "Installer.log" },                              // 020 LogString
            new[] { "Data Tech Installer", "Installer", "Cat Data Technician4242.log" },                // 020: installer Name + tick count
            new[] { "CBT Installer", "Installer", "Component Based Troubleshooting (CBT)4242.log" },
            new[] { "Upload Utility Installer", "Installer", "DBS Upload Utility4242.log" },
            new[] { "SIS DVD Installer", "Installer", "SIS DVD4242.log" },
            new[] { "STW Launchpad Installer", "Installer", "STW Launchpad4242.log" },
            new[] { "Service Report Installer", "Installer", "STW Service Report4242.log" },
            new[] { "TA Installer", "Installer", "Technical Analysis4242.log" },
            new[] { "Contoso ET Installer", "Installer", "Electronic Technician4242.log" },
        };

        // Appends a line; the file is dated a minute ahead so that it is the newest of its set even
        // if another program writes the folder meanwhile.
        private static string Write(string[] writer, string line)
        {
            string folder = Path.Combine(Data, writer[1]);
            // Creates the folder if it does not exist yet, so a set can be viewed on a machine
            // where its writer has never run.
            Directory.CreateDirectory(folder);
            string file = Path.Combine(folder, writer[2]);
            // Appending keeps earlier runs' lines, so tests look for a unique marker rather than
            // the whole text.
            File.AppendAllText(file, line + Environment.NewLine);
            File.SetLastWriteTime(file, DateTime.Now.AddMinutes(1));
            return file;
        }

        private static T Item<T>(Form form, string name) where T : class
        {
            // Single throws unless the form has exactly one ToolStrip. The as cast gives null when
            // the item has another type, so a wrong T surfaces later as a NullReferenceException.
            return form.Controls.OfType<ToolStrip>().Single().Items[name] as T;
        }

        private static TextBox Text(Form form)
        {
            // Searches nested controls too, and Single requires exactly one control named
            // textBox1.
            return (TextBox)form.Controls.Find("textBox1", true).Single();
        }

        // The list is sorted by name.
        private static void Select(Form form, string name)
        {
            var combo = Item<ToolStripComboBox>(form, "toolStripComboBoxSelectLog");
            // Cast throws unless every item is a LogSet. A name not in the list gives -1.
            int index = combo.Items.Cast<LogSet>().ToList().FindIndex(s => s.DisplayName == name);
            // A missing folder would show a message box: fail before it instead.
            Assert.True(name == "<<none>>" || Directory.Exists(((LogSet)combo.Items[index]).LogPath), combo.Items[index].ToString());
            // The text is read right after this, so the viewer must load the file while it handles
            // the selection change.
            combo.SelectedIndex = index;
        }

        [Fact]
        public void EachLogSet_ShowsTheNewestFileItsWriterWrote()
        {
            using (var form = new Form1())
            {
                form.Show();
                // Sixteen sets plus the none entry.
                Assert.Equal(Writers.Length + 1, Item<ToolStripComboBox>(form, "toolStripComboBoxSelectLog").Items.Count);
                for (int i = 0; i < Writers.Length; i++)
                {
                    string marker = "LogViewer test " + Guid.NewGuid();
                    // Several sets share a folder, and the file just written carries a later date
                    // than any file written before it in the loop.
                    Write(Writers[i], marker);
                    Select(form, Writers[i][0]);
                    // The tool strip shows the bare file name, without its folder.
                    Assert.Equal(Writers[i][2], Item<ToolStripTextBox>(form, "toolStripTextBoxCurrentLog").Text);
                    Assert.Contains(marker, Text(form).Text);
                }
            }
        }

        [Fact]
        public void ShownLog_FollowsLinesAppendedToIt()
        {
            // Index 6 is the set whose file name is built from the current month and year.
            string file = Write(Writers[6], "LogViewer test start");
            using (var form = new Form1())
            {
                form.Show();
                Select(form, Writers[6][0]);
                string marker = "LogViewer test appended " + Guid.NewGuid();
                File.AppendAllText(file, marker + Environment.NewLine);
                var watch = Stopwatch.StartNew();
                // Polls for up to twenty seconds. DoEvents lets any update the viewer queues on
                // this thread run between checks.
                while (!Text(form).Text.Contains(marker) && watch.Elapsed < TimeSpan.FromSeconds(20))
                {
                    Application.DoEvents();
                    Thread.Sleep(50);
                }
                Assert.Contains(marker, Text(form).Text);
            }
        }

        [Fact]
        public void Autoscroll_PutsTheCaretAtTheEnd_UntilToggledOff()
        {
            Write(Writers[6], "LogViewer test autoscroll");
            using (var form = new Form1())
            {
                form.Show();
                Select(form, Writers[6][0]);
                Assert.True(Text(form).Text.Length > 0);
                // Autoscroll starts on, which puts the caret after the last character.
                Assert.Equal(Text(form).Text.Length, Text(form).SelectionStart);

                Item<ToolStripButton>(form, "toolStripButtonAutoscroll").PerformClick();
                // Switching to the none entry and back reloads the file, so the caret position now
                // comes from a load made with autoscroll off.
                Select(form, "<<none>>");
                Select(form, Writers[6][0]);
                Assert.Equal(0, Text(form).SelectionStart);
            }
        }
    }
}
