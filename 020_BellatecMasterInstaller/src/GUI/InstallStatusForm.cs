/*
 * Builds the install progress dialog on a MessageDialog base. When shown, it makes one row for
 * each product that has an action, subscribes to the InstallTool's events and starts the install.
 * Start, success and failure events share one handler that rereads every product's state.
 * Completion sets OK and closes the form. Every update goes to the UI thread through Post, and the
 * subscriptions end in OnFormClosed.
 */
using System;
using System.Windows.Forms;
using Bellatec.MasterInstaller.BusinessLogic;
using Bellatec.MasterInstaller.BusinessLogic.Installers;

namespace Bellatec.MasterInstaller.GUI
{
    /// <summary>
    /// Runs AppInstaller.InstallApplications when shown and follows its events (raised on the install
    /// thread) with a status list and a progress bar; closes when the install completes. Abort stops
    /// the install thread and sets InstallCancelled.
    /// </summary>
    public class InstallStatusForm : MessageDialog
    {
        private readonly ListView listStatus = new ListView();
        private readonly ProgressBar progress = new ProgressBar();

        /// <summary>
        /// Must be set before the form is shown, because OnShown, OnFormClosed and the Abort
        /// handler use it without a null check.
        /// </summary>
        public InstallTool AppInstaller { get; set; }
        public bool InstallCancelled { get; private set; }

        public InstallStatusForm()
            : base("Installing", "")
        {
            ClientSize = new System.Drawing.Size(420, 260);
            // With no close box, the dialog ends through completion or Abort; Esc also clicks
            // Abort, since AddButton makes it the CancelButton.
            ControlBox = false;
            labelMessage.Height = 20;
            listStatus.SetBounds(12, 36, 396, 150);
            listStatus.View = View.Details;
            listStatus.Columns.Add(MasterInstaller.MainForm_ApplicationLabel, 250);
            listStatus.Columns.Add(MasterInstaller.MainForm_Result, 130);
            progress.SetBounds(12, 192, 396, 18);
            Controls.Add(listStatus);
            Controls.Add(progress);
            AddButton("Abort", DialogResult.Cancel).Click += delegate
            {
                AppInstaller.AbortInstall();
                InstallCancelled = true;
            };
        }

        protected override void OnShown(EventArgs e)
        {
            base.OnShown(e);
            // The form subscribes here, after AppInstaller is set, and unsubscribes in
            // OnFormClosed, so a closed form stays off the InstallTool's events.
            AppInstaller.InstallerStart += OnInstallEvent;
            AppInstaller.InstallerSuccess += OnInstallEvent;
            AppInstaller.InstallerFailed += OnInstallEvent;
            AppInstaller.InstallerCompleted += OnInstallerCompleted;
            // Ignored products get no row, and Tag keeps each installer so OnInstallEvent can read
            // its InstallingState.
            foreach (ISTWAppInstaller app in AppInstaller.Applications)
                if (app.Action != STWInstallActions.Ignore)
                {
                    ListViewItem item = listStatus.Items.Add(app.Name);
                    item.SubItems.Add("");
                    item.Tag = app;
                }
            // Maximum is at least 1, so zero rows still give a valid bar with Maximum 1 and Value
            // 0.
            progress.Maximum = Math.Max(1, listStatus.Items.Count);
            AppInstaller.InstallApplications();
            // With no rows there is nothing to follow, so the form closes once InstallApplications
            // returns.
            if (listStatus.Items.Count == 0)
                Close();
        }

        protected override void OnFormClosed(FormClosedEventArgs e)
        {
            AppInstaller.InstallerStart -= OnInstallEvent;
            AppInstaller.InstallerSuccess -= OnInstallEvent;
            AppInstaller.InstallerFailed -= OnInstallEvent;
            AppInstaller.InstallerCompleted -= OnInstallerCompleted;
            base.OnFormClosed(e);
        }

        private void OnInstallEvent(object sender, InstallEventsArgs e)
        {
            // Each event recounts the rows instead of counting events, and a product is done once
            // its state leaves Installing; with three rows in Completed, Failed and Installing,
            // done is 2 and the bar shows 2 of 3.
            Post(delegate
            {
                labelMessage.Text = e.Message;
                int done = 0;
                foreach (ListViewItem item in listStatus.Items)
                {
                    ISTWAppInstaller app = (ISTWAppInstaller)item.Tag;
                    item.SubItems[1].Text = app.InstallingState.ToString();
                    if (app.InstallingState != STWInstallerState.Installing) done++;
                }
                progress.Value = Math.Min(done, progress.Maximum);
            });
        }

        private void OnInstallerCompleted(object sender, InstallEventsArgs e)
        {
            // OK tells the caller the run completed, while a close through Abort leaves Cancel.
            Post(delegate { DialogResult = DialogResult.OK; Close(); });
        }

        // The install thread may still report while the form closes after an abort.
        private void Post(MethodInvoker update)
        {
            // BeginInvoke hands the update to the UI thread, and IsDisposed skips updates that
            // arrive after the form is gone; the InvalidOperationException that BeginInvoke raises
            // once the window handle no longer exists is ignored.
            try { BeginInvoke((MethodInvoker)delegate { if (!IsDisposed) update(); }); }
            catch (InvalidOperationException) { }
        }
    }
}
