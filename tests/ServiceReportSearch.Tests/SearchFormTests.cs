/*
 * Drives the real SearchForm from the test thread through Window, which creates each form on one
 * shared UI thread, finds its controls by designer name and marshals every read and write with
 * Invoke. Clicks go through BeginInvoke, so a click that opens a modal message box returns at once
 * and CloseMessageBox can then find and close that box. The tests run one at a time because they
 * share that thread, the settings the form keeps between windows, and the system service used when
 * a report is opened. The last test runs ProcessSearch directly to check cancellation.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.ServiceProcess;
using System.Threading;
using System.Windows.Forms;
using Bellatec.ServiceReportSearch;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace ServiceReportSearch.Tests
{
    /// <summary>
    /// The search window that Main runs, on one UI thread kept for all tests (Mono's WinForms posts the
    /// BackgroundWorker's events to the first UI thread); the test drives it through Invoke.
    /// </summary>
    sealed class Window : IDisposable
    {
        /// <summary>
        /// Static, so the thread and its message loop start once, on first use of Window, and then
        /// serve every test.
        /// </summary>
        static readonly Control ui = StartUi();
        public SearchForm Form;

        static Control StartUi()
        {
            Control control = null;
            var ready = new ManualResetEvent(false);
            // The control's handle exists before ready is set, so Invoke on it works as soon as
            // StartUi returns; Application.Run then pumps messages for the life of the thread.
            var thread = new Thread(() => { control = new Control(); control.CreateControl(); ready.Set(); Application.Run(); });
            thread.SetApartmentState(ApartmentState.STA);
            // A background thread, so its endless message loop does not keep the test process
            // alive.
            thread.IsBackground = true;
            thread.Start();
            ready.WaitOne();
            return control;
        }

        public Window()
        {
            // The form is created on the UI thread, which then owns it, so Form.Invoke below
            // reaches that same thread.
            ui.Invoke(new Action(() => { Form = new SearchForm(); Form.Show(); }));
        }

        public T Do<T>(Func<T> f) { return (T)Form.Invoke(f); }
        public void Do(Action a) { Form.Invoke(a); }
        public T Get<T>(string name) where T : Control { return (T)Form.Controls.Find(name, true)[0]; }

        public void Click(string button) { Form.BeginInvoke(new Action(() => Get<Button>(button).PerformClick())); }

        /// <summary>Waits for the message box the window shows, returns its caption and closes it.</summary>
        public string CloseMessageBox()
        {
            Form box = null;
            // Any visible open form other than the search window counts as the box. It is polled
            // through Invoke for up to 30 seconds.
            Assert.True(SpinWait.SpinUntil(() => (box = Do(() => Application.OpenForms.Cast<Form>().FirstOrDefault(f => f != Form && f.Visible))) != null, 30000));
            string caption = Do(() => box.Text);
            // Closing the box ends its modal loop, so the click that Click queued can finish.
            Do(() => box.Close());
            return caption;
        }

        public string[][] Search(string folder, string workOrder)
        {
            Do(() => { Get<TextBox>("txtSearchFolder").Text = folder; Get<TextBox>("txtWorkOrder").Text = workOrder; });
            Click("btnSearch");
            // The search is done once the status label reads "Found …", which the form shows with
            // the result count.
            Assert.True(SpinWait.SpinUntil(() => Do(() => Get<Label>("lblStatus").Text.StartsWith("Found")), 30000));
            return Rows();
        }

        public string[][] Rows()
        {
            return Do(() => Get<ListView>("lvResults").Items.Cast<ListViewItem>()
                .Select(i => i.SubItems.Cast<ListViewItem.ListViewSubItem>().Select(s => s.Text).ToArray()).ToArray());
        }

        public void ColumnClick(int column)
        {
            // OnColumnClick is protected, so it is called by reflection to act as a click on the
            // column header.
            Do(() => typeof(ListView).GetMethod("OnColumnClick", BindingFlags.NonPublic | BindingFlags.Instance)
                .Invoke(Get<ListView>("lvResults"), new object[] { new ColumnClickEventArgs(column) }));
        }

        public void Dispose()
        {
            Do(() => Form.Close());
        }
    }

    public class SearchFormTests
    {
        static string Tree()
        {
            string root = Path.Combine(Path.GetTempPath(), "srsform_" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(Path.Combine(root, "sub"));
            // The work orders are WO-77, WO-71 and WO-12: "wo-7" matches the first two, and A.STW
            // is still found despite its upper-case extension.
            File.WriteAllText(Path.Combine(root, "m.stw"), "<STWSERVICEREPORT><REPHEADER><WORKORDER>WO-77</WORKORDER></REPHEADER></STWSERVICEREPORT>");
            File.WriteAllText(Path.Combine(root, "sub", "A.STW"), "<STWSERVICEREPORT><REPHEADER><WORKORDER>WO-71</WORKORDER></REPHEADER></STWSERVICEREPORT>");
            File.WriteAllText(Path.Combine(root, "z.stw"), "<STWSERVICEREPORT><REPHEADER><WORKORDER>WO-12</WORKORDER></REPHEADER></STWSERVICEREPORT>");
            // m.stw gets the oldest write time and A.STW a later one, while z.stw keeps the time
            // it was written. By date, the order is m.stw, A.STW, z.stw.
            File.SetLastWriteTime(Path.Combine(root, "m.stw"), new DateTime(2020, 1, 5));
            File.SetLastWriteTime(Path.Combine(root, "sub", "A.STW"), new DateTime(2021, 1, 5));
            return root;
        }

        [Fact]
        public void StartsWithItsStringsAndRefusesASearchWithNoFolder()
        {
            using (var w = new Window())
            {
                Assert.Equal("Service Report Search", w.Do(() => w.Form.Text));
                Assert.Equal("&Search", w.Do(() => w.Get<Button>("btnSearch").Text));
                // A folder made only of whitespace counts as no folder.
                w.Do(() => w.Get<TextBox>("txtSearchFolder").Text = " ");
                w.Click("btnSearch");
                Assert.Equal("Service Report Search", w.CloseMessageBox());
                // The label is still empty because no search was started.
                Assert.Equal("", w.Do(() => w.Get<Label>("lblStatus").Text));
            }
        }

        [Fact]
        public void FindsReportsByTheFieldsInTheWholeTreeAndSortsThemByColumn()
        {
            string root = Tree();
            using (var w = new Window())
            {
                var rows = w.Search(root, "wo-7");
                // Sorted here, because only the set of results is checked, not their order.
                Assert.Equal(new[] { "A.STW", "m.stw" }, rows.Select(r => r[0]).OrderBy(n => n).ToArray());
                Assert.Equal("Found 2 result(s)", w.Do(() => w.Get<Label>("lblStatus").Text));

                w.Search(root, "");
                // A first click on the name column sorts in ascending order, and a second click on
                // the same column reverses it.
                w.ColumnClick(0);
                Assert.Equal(new[] { "A.STW", "m.stw", "z.stw" }, w.Rows().Select(r => r[0]).ToArray());
                w.ColumnClick(0);
                Assert.Equal(new[] { "z.stw", "m.stw", "A.STW" }, w.Rows().Select(r => r[0]).ToArray());
                // Moving to column 2 sorts in ascending order again, which matches the order of
                // the write times set in Tree.
                w.ColumnClick(2);
                Assert.Equal(new[] { "m.stw", "A.STW", "z.stw" }, w.Rows().Select(r => r[0]).ToArray());
            }
        }

        [Fact]
        public void KeepsTheLastFolderAndFileType()
        {
            string root = Tree();
            using (var w = new Window())
            {
                // The folder and the file type are set and a search is run before the window
                // closes.
                w.Do(() => w.Get<ComboBox>("cboFileTypes").SelectedIndex = 1);
                w.Search(root, "");
            }
            // This is a new form, so the values checked below must come from what the first window
            // stored.
            using (var w = new Window())
            {
                Assert.Equal(root, w.Do(() => w.Get<TextBox>("txtSearchFolder").Text));
                Assert.Equal(1, w.Do(() => w.Get<ComboBox>("cboFileTypes").SelectedIndex));
            }
        }

        [Fact]
        public void OpensTheSelectedReportInRptServer()
        {
            string root = Tree();
            string report = Path.Combine(root, "sub", "A.STW");
            using (var w = new Window())
            {
                w.Search(root, "WO-71");
                // With no row selected, Open shows a message box instead of opening anything.
                w.Click("btnOpen");
                Assert.Equal("Service Report Search", w.CloseMessageBox());

                // RptServer joins the SR Integrator service (it starts it when stopped): it is stopped again
                // at the end if it was not running.
                var service = new ServiceController("SRIntegratorService");
                // Recorded so the finally block can leave the service in the state it was found
                // in.
                bool serviceWasRunning = service.Status == ServiceControllerStatus.Running;
                w.Do(() => w.Get<ListView>("lvResults").Items[0].Selected = true);
                w.Click("btnOpen");
                // RptServer runs with the report's full path as its argument and opens it (its log says so).
                int pid = 0;
                string log = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Bellatec", "Service Report", "Log");
                try
                {
                    // Scans /proc for a process whose command line has the program name followed
                    // by the report's full path, each argument ending in a NUL character.
                    // Non-numeric entries are skipped, and a result of 0 means none has been found
                    // yet, so the wait goes on.
                    Assert.True(SpinWait.SpinUntil(() => (pid = Directory.GetDirectories("/proc").Select(d => Path.GetFileName(d))
                        .Where(d => d.All(char.IsDigit)).Select(int.Parse).FirstOrDefault(p => CommandLine(p).Contains("RptServer.exe\0" + report + "\0"))) != 0, 30000));
                    Assert.True(SpinWait.SpinUntil(() => Directory.GetFiles(log, "ServiceReportLog*.log").Any(f => LogSays(f, "A service report is being opened: " + report)), 60000));
                }
                finally
                {
                    // If no process was found, pid is 0 and the lookup throws; that exception is
                    // ignored, as is a process that ended by itself.
                    try { Process.GetProcessById(pid).Kill(); } catch (Exception) { }
                    // The service is stopped only when this test caused it to run.
                    if (!serviceWasRunning && service.Status == ServiceControllerStatus.Running) service.Stop();
                }
            }
        }

        /// <summary>Whether the log file holds the text (RptServer's logs come and go as it rotates them).</summary>
        static bool LogSays(string file, string text)
        {
            // An IOException, such as a file removed between listing and reading, counts as the
            // text not being there.
            try { return File.ReadAllText(file).Contains(text); } catch (IOException) { return false; }
        }

        static string CommandLine(int pid)
        {
            // Any failure, such as a process that has already ended, gives an empty line, which
            // matches nothing.
            try { return File.ReadAllText("/proc/" + pid + "/cmdline"); } catch { return ""; }
        }

        [Fact]
        public void ACancelledSearchStopsWalkingTheTree()
        {
            string root = Tree();
            var worker = new BackgroundWorker { WorkerReportsProgress = true, WorkerSupportsCancellation = true };
            ArrayList results = null;
            var done = new ManualResetEvent(false);
            bool cancelled = false;
            // DoWork handlers run in the order they were added, so cancellation is already pending
            // when bgWorker_DoWork starts.
            worker.DoWork += (s, e) => worker.CancelAsync();
            worker.DoWork += new ProcessSearch().bgWorker_DoWork;
            // The 0 % report carries the results list even when the search is cancelled.
            worker.ProgressChanged += (s, e) => { if (e.ProgressPercentage == 0) results = (ArrayList)e.UserState; };
            // e.Cancelled is true only when the DoWork handler sets e.Cancel, so this shows that
            // the search noticed the request.
            worker.RunWorkerCompleted += (s, e) => { cancelled = e.Cancelled; done.Set(); };
            worker.RunWorkerAsync(ProcessSearchTests.Criteria(root));
            Assert.True(done.WaitOne(30000));
            // The progress report is waited for apart from completion, so the test does not rely
            // on the order in which the two events are handled.
            Assert.True(SpinWait.SpinUntil(() => results != null, 30000));
            Assert.True(cancelled);
            Assert.Empty(results);
        }
    }
}
