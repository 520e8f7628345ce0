using System;
using System.IO;
using System.Linq;
using System.ServiceProcess;
using System.Threading;
using System.Threading.Tasks;
using System.Windows.Forms;
using Bellatec.ServiceReport.UserControls;
using Bellatec.ServiceReportServer;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace ServiceReport.Tests
{
    /// <summary>All tests share one RptServer window: WinForms under Mono (libgdiplus) allows one UI thread.</summary>
    [CollectionDefinition("RptServer")]
    public class RptServerCollection : ICollectionFixture<RptServerFixture>
    {
    }

    /// <summary>
    /// RptServer's main window, started as the SR Integrator starts it (a report file and /a:"attachment"),
    /// with the SR Integrator service running (started here as the README starts it, and stopped at the end
    /// if it was not running before), on its own UI thread with a message loop. Tests run its jobs on that
    /// thread and answer its dialogs.
    /// </summary>
    public class RptServerFixture : IDisposable
    {
        public readonly string Dir = Path.Combine(Path.GetTempPath(), "sr-tests-" + Guid.NewGuid().ToString("N"));
        public readonly string StartReport, StartAttachment;
        internal frmMain Main;
        private System.Globalization.CultureInfo uiCulture;
        /// <summary>What the window showed once started: the opened report's work order, the attachments.</summary>
        public string StartWorkOrder, StartAttachmentName;
        public int StartAttachments;
        private readonly bool serviceWasRunning = new ServiceController("SRIntegratorService").Status == ServiceControllerStatus.Running;
        private readonly Thread uiThread;

        /// <summary>A report as RptServer saves it (work order WO-ARGS, model C15, serial ABC123).</summary>
        public const string ReportXml = "<STWSERVICEREPORT version=\"2008A\" language=\"0009\" modified=\"\" DBSUPLOADED=\"False\" SessionID=\"0\"><REPHEADER><DEALERCODE></DEALERCODE><WORKORDER>WO-ARGS</WORKORDER><SERVICEDATE>2026-12-15</SERVICEDATE><INDATE></INDATE><OUTDATE></OUTDATE><PROMISEDATE></PROMISEDATE><EMPLOYEEID></EMPLOYEEID><CUSTOMER></CUSTOMER><CUSTEQUIPNUM></CUSTEQUIPNUM><MANUFACTURER>Bellatec Inc.</MANUFACTURER><MODEL>C15</MODEL><SERIALNUMBER>ABC123</SERIALNUMBER><SMU>0</SMU><SMUUNIT></SMUUNIT><EQUIPMENTLOCATION></EQUIPMENTLOCATION><INSTRUCTIONS></INSTRUCTIONS><DELIVERYDATE></DELIVERYDATE><VIN></VIN><CABTYPE></CABTYPE><VEHICLECONFIG></VEHICLECONFIG><TRUCKMAKE></TRUCKMAKE><TRUCKMODEL></TRUCKMODEL></REPHEADER><SEGMENTS><SEGMENT SEGMENTNO=\"01\" SEGMENTDESC=\"\"><OPERATIONS></OPERATIONS><PARTFAILED /><LABORDETAILS /><MISCCOST /><MILEAGE /><REPAIRBKG><CUSTOMERCOMPLAINT></CUSTOMERCOMPLAINT><FAILURECAUSE></FAILURECAUSE><DAMAGE></DAMAGE><COMMENTS></COMMENTS></REPAIRBKG><SEGMENTINFO><JOBCODE></JOBCODE><JOBDESC></JOBDESC><COMPONENTCODE></COMPONENTCODE><COMPONENTDESC></COMPONENTDESC><WOSTARTDATE>2026-12-15</WOSTARTDATE><WOENDDATE>2026-12-15</WOENDDATE><INSTRUCTION></INSTRUCTION></SEGMENTINFO><PARTORDERRECS /></SEGMENT></SEGMENTS><WORKORDERCLOSING><JOBCOMPLETED></JOBCOMPLETED><PARTS></PARTS><REMAN></REMAN><WARRANTY></WARRANTY><TOOLS></TOOLS><SIMS></SIMS><ADDITIONALSERVICE></ADDITIONALSERVICE><QUOTEAS></QUOTEAS><PSSR></PSSR><COMMENTS></COMMENTS></WORKORDERCLOSING><SERVICETOOLINFO /><ATTACHMENTS /></STWSERVICEREPORT>";

        public ParentUC Editor { get { return Main.parentUC; } }

        public RptServerFixture()
        {
            if (!serviceWasRunning) new ServiceController("SRIntegratorService").Start();
            Directory.CreateDirectory(Dir);
            StartReport = Path.Combine(Dir, "start.stw");
            File.WriteAllText(StartReport, ReportXml);
            StartAttachment = Path.Combine(Dir, "notes.txt");
            File.WriteAllText(StartAttachment, "attached notes");
            var shown = new ManualResetEventSlim();
            Exception failure = null;
            uiThread = new Thread(() =>
            {
                try
                {
                    // The arguments exactly as the SR Integrator (027) quotes them.
                    Main = Program.CreateMainWindow(new[] { StartReport + " ", "/a:" + StartAttachment + " " });
                    uiCulture = Thread.CurrentThread.CurrentCulture;
                    Main.Shown += delegate
                    {
                        StartWorkOrder = Find<TextBox>(Main, "txtWorkOrder").Text;
                        DataGridView attachments = Find<DataGridView>(Main, "dgvAttachments");
                        StartAttachments = attachments.Rows.Count;
                        StartAttachmentName = StartAttachments == 0 ? null : attachments.Rows[0].Cells["Filename"].Value as string;
                        shown.Set();
                    };
                    Application.Run(Main);
                }
                catch (Exception e)
                {
                    failure = e;
                    shown.Set();
                }
            });
            uiThread.SetApartmentState(ApartmentState.STA);
            uiThread.IsBackground = true;
            uiThread.Start();
            Assert.True(shown.Wait(TimeSpan.FromMinutes(2)), "RptServer's window did not show");
            if (failure != null) throw failure;
        }

        /// <summary>Runs the job on the UI thread and returns its result.</summary>
        public T Ui<T>(Func<T> job)
        {
            // An invoke runs with the caller's culture (it flows with the execution context); the
            // window's own events run with the culture RptServer set on its thread.
            IAsyncResult r = Main.BeginInvoke((Func<T>)(() => { Thread.CurrentThread.CurrentCulture = uiCulture; return job(); }));
            if (!r.AsyncWaitHandle.WaitOne(TimeSpan.FromMinutes(2)))
            {
                string open = string.Join(" | ", Application.OpenForms.Cast<Form>().Where(f => f != Main)
                    .Select(f => f.GetType().Name + ": " + string.Join(" ", f.Controls.Cast<Control>().Select(c => c.Text))));
                Assert.True(false, "the job did not end; open dialogs: " + open);
            }
            return (T)Main.EndInvoke(r);
        }

        public void Ui(Action job)
        {
            Ui<object>(() => { job(); return null; });
        }

        /// <summary>Waits for a dialog of the given class to show and acts on it (on the UI thread).</summary>
        public Task Answer(string formClass, Action<Form> act)
        {
            return Task.Run(() =>
            {
                DateTime end = DateTime.Now.AddMinutes(1);
                while (DateTime.Now < end)
                {
                    Form dialog = null;
                    Main.Invoke((Action)(() => dialog = Application.OpenForms.Cast<Form>()
                        .LastOrDefault(f => f != Main && f.Visible && f.GetType().Name == formClass)));
                    if (dialog != null)
                    {
                        dialog.Invoke((Action)(() => { Thread.CurrentThread.CurrentCulture = uiCulture; act(dialog); }));
                        return;
                    }
                    Thread.Sleep(100);
                }
                throw new TimeoutException(formClass + " did not show");
            });
        }

        /// <summary>Answers a dialog by clicking the button with that text.</summary>
        public Task Click(string formClass, string button)
        {
            return Answer(formClass, f => Find<Button>(f, b => b.Text.Replace("&", "") == button).PerformClick());
        }

        public static T Find<T>(Control root, Func<T, bool> match) where T : Control
        {
            foreach (Control c in root.Controls)
            {
                T hit = c as T;
                if (hit != null && match(hit)) return hit;
                hit = Find(c, match);
                if (hit != null) return hit;
            }
            return null;
        }

        public static T Find<T>(Control root, string name) where T : Control
        {
            return Find<T>(root, c => c.Name == name);
        }

        public static T Section<T>(Control root, string section, string name) where T : Control
        {
            return Find<T>(Find<Control>(root, section), name);
        }

        public void Dispose()
        {
            try { Main.Invoke((Action)(() => { Main.parentUC.ServerClosing(); Application.ExitThread(); })); } catch (Exception) { }
            try { Directory.Delete(Dir, true); } catch (Exception) { }
            if (!serviceWasRunning) new ServiceController("SRIntegratorService").Stop();
        }
    }
}
