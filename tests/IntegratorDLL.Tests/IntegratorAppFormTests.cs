/*
 * Drives the integrator window end to end against a service restarted for this class. Each test
 * opens the form on its own STA thread, waits until it is enabled, sets its private controls
 * through reflection and clicks OK on the UI thread through Invoke. The outcome is then checked
 * from outside the form. One way is to scan /proc for the report server process the window started
 * and for the service notices that process caused. The other is to catch the AttachmentReceived
 * callback on this process's report proxy after it has joined. ShowForm must run before any other
 * helper, since it sets both the form and ui fields.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using Bellatec.SR.IntegratorApp;
using Bellatec.SR.IntegratorDLL;
using Xunit;

namespace IntegratorDLL.Tests
{
    /// <summary>
    /// The integrator app's window (027) on its own UI thread, with reports open through 008 as 026 opens
    /// them. The attachment is the program's first argument (here the test host's).
    /// </summary>
    [Collection("service")]
    public class IntegratorAppFormTests : IClassFixture<FreshService>
    {
        /// <summary>
        /// Index 1 is the first argument after the program path, and it is compared with the /a:
        /// argument and the received locations below. With no argument this initializer throws, so
        /// every test in the class fails when it is constructed.
        /// </summary>
        private readonly string attachment = Environment.GetCommandLineArgs()[1];
        /// <summary>
        /// Both are set by ShowForm. The form is assigned on the UI thread and is read from the
        /// test thread only after the Shown wait has returned.
        /// </summary>
        private frmSRIntegrator form;
        private Thread ui;

        private void ShowForm()
        {
            // Set by the Shown handler, so the wait below returns only once the form's handle
            // exists and Invoke can be used on it.
            var shown = new ManualResetEventSlim();
            ui = new Thread(() =>
            {
                form = new frmSRIntegrator();
                form.Shown += (s, e) => shown.Set();
                Application.Run(form);
            });
            // WinForms controls need a single-threaded apartment, and the apartment has to be
            // chosen before Start.
            ui.SetApartmentState(ApartmentState.STA);
            ui.Start();
            // If the form is not shown within thirty seconds the test fails here, and the UI
            // thread may still be running.
            Assert.True(shown.Wait(30000));
        }

        private T Control<T>(string name)
        {
            // Reads a private field of the form by its designer name. A wrong name makes GetField
            // return null, so the GetValue call throws a NullReferenceException. A wrong T throws
            // an InvalidCastException.
            return (T)typeof(frmSRIntegrator).GetField(name, BindingFlags.Instance | BindingFlags.NonPublic).GetValue(form);
        }

        private void OnUI(Action action)
        {
            // Invoke blocks until the action has run on the UI thread, so values a lambda writes
            // are visible to the test thread as soon as this returns.
            form.Invoke(action);
        }

        private DataGridViewRow Row(string id)
        {
            DataGridViewRow row = null;
            // Finds the row whose SRUniqueID cell equals id, or null when no row does.
            OnUI(() => row = Control<DataGridView>("dgv_SRRunning").Rows.Cast<DataGridViewRow>()
                .FirstOrDefault(r => (string)r.Cells["SRUniqueID"].Value == id));
            return row;
        }

        private bool Ready(string id)
        {
            bool enabled = false;
            OnUI(() => enabled = form.Enabled);
            // The form counts as ready only when it is enabled and the report is listed. The two
            // checks are separate Invoke calls, so the row check may see a later state than the
            // Enabled read.
            return enabled && Row(id) != null;
        }

        /// <summary>
        /// Subscribes before send so that a callback arriving during send is still caught. Returns
        /// the location, or null if Wait.For gives up after its default timeout. The finally block
        /// always removes the handler, so later tests on the same proxy do not record into this
        /// one.
        /// </summary>
        private string AttachmentReceivedBy(ServiceReportProxy report, Action send)
        {
            string received = null;
            ServiceReportProxy.ServiceReportCallBackEventHandler handler = (s, e) =>
            {
                if (e.SRcallbackType == ServiceReportCallBackType.AttachmentReceived) received = e.location;
            };
            report.SRProxyCallBackEvent += handler;
            try
            {
                send();
                Wait.For(() => received != null);
                return received;
            }
            finally
            {
                report.SRProxyCallBackEvent -= handler;
            }
        }

        private void CloseForm()
        {
            // If the UI thread has already ended, for example because the window closed itself,
            // nothing else is done. Otherwise this first wait runs its full twenty seconds, then
            // Close is invoked and the thread gets another twenty seconds to end.
            if (ui.Join(20000))
                return;
            form.Invoke(new Action(form.Close));
            Assert.True(ui.Join(20000));
        }

        /// <summary>
        /// Chooses the option (and the saved file) and OK: the RptServer.exe (HKLM Service Report Directory)
        /// that the window starts with this attachment has started and opened its report once it tells the
        /// service the notice expected. Returns its command line; the process is ended here, by its id.
        /// </summary>
        private string ChooseAndStartRptServer(string option, string savedFile, string notice)
        {
            // Counting the notices first lets the later check Skip past notices from earlier
            // tests. pid stays 0 unless the scan matches a process.
            int noticesBefore = FreshService.Notices.Count, pid = 0;
            string commandLine = null;
            ShowForm();
            try
            {
                // The options are set only after the window has enabled itself.
                Assert.True(Wait.For(() => { bool enabled = false; OnUI(() => enabled = form.Enabled); return enabled; }));
                OnUI(() =>
                {
                    // option is the designer name of a radio button, such as rdb_NewReport or
                    // rdb_Existingreport.
                    Control<RadioButton>(option).Checked = true;
                    if (savedFile != null)
                    {
                        // What Browse leaves once a file is chosen.
                        Control<TextBox>("txt_filename").Text = savedFile;
                        Control<Button>("btn_Ok").Enabled = true;
                    }
                    Control<Button>("btn_Ok").PerformClick();
                });
                // Relies on the Linux /proc layout. Each cmdline file separates arguments with NUL
                // bytes, which are turned into spaces. A directory matches only if its command
                // line names RptServer.exe, carries /a: followed by this attachment, and has a
                // numeric name. A process that exits mid-read leaves an empty line and is skipped.
                Assert.True(Wait.For(() => Directory.GetDirectories("/proc").Any(dir =>
                {
                    string line = "";
                    try { line = File.ReadAllText(dir + "/cmdline").Replace('\0', ' '); } catch (Exception) { }
                    if (!line.Contains("RptServer.exe") || !line.Contains("/a:" + attachment) || !int.TryParse(Path.GetFileName(dir), out pid))
                        return false;
                    // Keeps the command line with spaces so the saved-file test can look for its
                    // path in it.
                    commandLine = line;
                    return true;
                })));
                // Allows sixty seconds, more than the default, and looks only at notices that
                // arrived after the count taken at the start.
                Assert.True(Wait.For(() => FreshService.Notices.Skip(noticesBefore).Contains(notice), 60), "RptServer did not tell the service: " + notice);
                return commandLine;
            }
            finally
            {
                // If no process matched, pid is still 0. Any failure to find or kill the process
                // is swallowed so that CloseForm still runs.
                try { Process.GetProcessById(pid).Kill(); } catch (Exception) { }
                CloseForm();
            }
        }

        [Fact]
        public void ANewReportIsStartedWithTheAttachment()
        {
            // The new-report option must start a server that joins the service as a new report.
            Assert.NotNull(ChooseAndStartRptServer("rdb_NewReport", null, "joined"));
        }

        [Fact]
        public void ASavedReportThatIsNotOpenIsStartedWithTheAttachment()
        {
            // Wait.Id makes the file name unique to this run, and the finally block deletes the
            // file.
            string saved = "/tmp/" + Wait.Id("saved") + ".stw";
            // A report as RptServer saves it.
            File.WriteAllText(saved, "<STWSERVICEREPORT version=\"2008A\" language=\"0009\" modified=\"\" DBSUPLOADED=\"False\" SessionID=\"0\"><REPHEADER><DEALERCODE></DEALERCODE><WORKORDER>WO-ARGS</WORKORDER><SERVICEDATE>2026-12-15</SERVICEDATE><INDATE></INDATE><OUTDATE></OUTDATE><PROMISEDATE></PROMISEDATE><EMPLOYEEID></EMPLOYEEID><CUSTOMER></CUSTOMER><CUSTEQUIPNUM></CUSTEQUIPNUM><MANUFACTURER>Bellatec Inc.</MANUFACTURER><MODEL>C15</MODEL><SERIALNUMBER>ABC123</SERIALNUMBER><SMU>0</SMU><SMUUNIT></SMUUNIT><EQUIPMENTLOCATION></EQUIPMENTLOCATION><INSTRUCTIONS></INSTRUCTIONS><DELIVERYDATE></DELIVERYDATE><VIN></VIN><CABTYPE></CABTYPE><VEHICLECONFIG></VEHICLECONFIG><TRUCKMAKE></TRUCKMAKE><TRUCKMODEL></TRUCKMODEL></REPHEADER><SEGMENTS><SEGMENT SEGMENTNO=\"01\" SEGMENTDESC=\"\"><OPERATIONS></OPERATIONS><PARTFAILED /><LABORDETAILS /><MISCCOST /><MILEAGE /><REPAIRBKG><CUSTOMERCOMPLAINT></CUSTOMERCOMPLAINT><FAILURECAUSE></FAILURECAUSE><DAMAGE></DAMAGE><COMMENTS></COMMENTS></REPAIRBKG><SEGMENTINFO><JOBCODE></JOBCODE><JOBDESC></JOBDESC><COMPONENTCODE></COMPONENTCODE><COMPONENTDESC></COMPONENTDESC><WOSTARTDATE>2026-12-15</WOSTARTDATE><WOENDDATE>2026-12-15</WOENDDATE><INSTRUCTION></INSTRUCTION></SEGMENTINFO><PARTORDERRECS /></SEGMENT></SEGMENTS><WORKORDERCLOSING><JOBCOMPLETED></JOBCOMPLETED><PARTS></PARTS><REMAN></REMAN><WARRANTY></WARRANTY><TOOLS></TOOLS><SIMS></SIMS><ADDITIONALSERVICE></ADDITIONALSERVICE><QUOTEAS></QUOTEAS><PSSR></PSSR><COMMENTS></COMMENTS></WORKORDERCLOSING><SERVICETOOLINFO /><ATTACHMENTS /></STWSERVICEREPORT>");
            try
            {
                // No joined report holds this file, so the window has to start a server for it.
                // The file path must be in that server's command line, and the expected notice is
                // the update naming the file.
                Assert.Contains(saved, ChooseAndStartRptServer("rdb_Existingreport", saved, "updated " + saved));
            }
            finally
            {
                File.Delete(saved);
            }
        }

        [Fact]
        public void TheWindowListsTheOpenReportsAndSendsTheAttachmentToTheChosenOne()
        {
            // This process's report proxy joins as form-1. A second session joins as form-2 and
            // answers pings, so both reports stay registered.
            ServiceReportProxy report = ServiceReportProxy.GetInstance();
            report.Connect();
            report.Join(Wait.Report("form-1"));
            using (new OtherReport(Wait.Report("form-2"), true))
            {
                try
                {
                    ShowForm();
                    Assert.True(Wait.For(() => Ready(Wait.Id("form-1")) && Ready(Wait.Id("form-2"))));
                    // The ID column is present for lookups but hidden from the user.
                    Assert.False(Control<DataGridView>("dgv_SRRunning").Columns["SRUniqueID"].Visible);

                    string received = AttachmentReceivedBy(report, () => OnUI(() =>
                    {
                        DataGridView grid = Control<DataGridView>("dgv_SRRunning");
                        // Only form-1's row stays selected, so the attachment must reach this
                        // proxy and not the other session.
                        grid.ClearSelection();
                        grid.Rows[Row(Wait.Id("form-1")).Index].Selected = true;
                        Control<Button>("btn_Ok").PerformClick();
                    }));
                    // The location delivered must be exactly the program argument.
                    Assert.Equal(attachment, received);
                    // The acknowledgement closes the window.
                    Assert.True(ui.Join(20000));
                }
                finally
                {
                    // When the window has already closed, Join returns at once and nothing is
                    // invoked. Leave then frees the form-1 ID.
                    CloseForm();
                    report.Leave();
                }
            }
        }

        [Fact]
        public void ASavedReportThatIsOpenGetsTheAttachmentThroughTheService()
        {
            ServiceReportProxy report = ServiceReportProxy.GetInstance();
            report.Connect();
            report.Join(Wait.Report("form-3"));
            try
            {
                // form-3 is joined before the window opens, so its row is listed from the start.
                ShowForm();
                Assert.True(Wait.For(() => Ready(Wait.Id("form-3"))));
                // The typed path is the one Wait.Report gave form-3, which is how the window can
                // match the file to an open report.
                string received = AttachmentReceivedBy(report, () => OnUI(() =>
                {
                    Control<RadioButton>("rdb_Existingreport").Checked = true;
                    // What Browse leaves once a file is chosen.
                    Control<TextBox>("txt_filename").Text = "/tmp/" + Wait.Id("form-3") + ".stw";
                    Control<Button>("btn_Ok").Enabled = true;
                    Control<Button>("btn_Ok").PerformClick();
                }));
                Assert.Equal(attachment, received);
            }
            finally
            {
                CloseForm();
                report.Leave();
            }
        }
    }
}
