/*
 * Defines a fixed, centred dialog base with a message label and a bottom row of buttons, plus the
 * installer's small message forms built on it. Each subclass passes a title and message to the
 * base constructor and adds its buttons through AddButton, which also picks the Enter and Esc
 * buttons. Some subclasses put a text box or list over or below the label.
 */
using System.Drawing;
using System.Windows.Forms;

namespace Bellatec.MasterInstaller.GUI
{
    /// <summary>A fixed dialog with a message and a row of buttons, the look of the installer's small forms.</summary>
    public class MessageDialog : Form
    {
        /// <summary>
        /// The label is protected so subclasses can resize it, hide it or set its text later.
        /// </summary>
        protected readonly Label labelMessage = new Label();
        private readonly FlowLayoutPanel buttons = new FlowLayoutPanel();

        protected MessageDialog(string title, string message)
        {
            Text = title;
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterParent;
            MaximizeBox = MinimizeBox = ShowInTaskbar = false;
            ClientSize = new Size(420, 170);
            BackColor = Color.FromArgb(255, 243, 202);
            labelMessage.Text = message;
            labelMessage.SetBounds(12, 12, 396, 110);
            // With right-to-left flow, the first button added sits at the right edge and each
            // later button goes to its left.
            buttons.FlowDirection = FlowDirection.RightToLeft;
            buttons.Dock = DockStyle.Bottom;
            buttons.Height = 38;
            Controls.Add(labelMessage);
            Controls.Add(buttons);
        }

        protected Button AddButton(string text, DialogResult result)
        {
            Button button = new Button();
            button.Text = text;
            button.DialogResult = result;
            buttons.Controls.Add(button);
            // The first button added becomes AcceptButton, for Enter; any Cancel or No button
            // becomes CancelButton, for Esc, and a later one replaces an earlier one.
            if (AcceptButton == null) AcceptButton = button;
            if (result == DialogResult.Cancel || result == DialogResult.No) CancelButton = button;
            // Returns the button so callers can attach Click handlers or toggle Enabled.
            return button;
        }
    }

    /// <summary>Tells that the CrypKey licence of ET / SIS must be upgraded after the upgrade; OK goes on.</summary>
    public class LicenseUpgradeForm : MessageDialog
    {
        public LicenseUpgradeForm()
            : base("Licence upgrade", "Electronic Technician or SIS is being upgraded from a version that uses an older licence. " +
                   "After the upgrade the licence must be upgraded with a new licence key.\n\nClick OK to continue, or Cancel to stop.")
        {
            AddButton("Cancel", DialogResult.Cancel);
            AddButton("OK", DialogResult.OK);
        }
    }

    /// <summary>Warns before an old Electronic Technician is upgraded on this system.</summary>
    public class ETErrorForm : MessageDialog
    {
        public ETErrorForm()
            : base("Electronic Technician", "The installed Electronic Technician is an old version. It will be removed and the new version " +
                   "installed first; this can take several minutes.")
        {
            AddButton("OK", DialogResult.OK);
        }
    }

    /// <summary>Asks to restart the computer now (Yes) or later (No).</summary>
    public class SuccessRestartForm : MessageDialog
    {
        public SuccessRestartForm()
            : base(MasterInstaller.InstallStatusForm_Success, "The installation is complete. The computer must be restarted to finish it.\n\nRestart now?")
        {
            // No is added first, so it is both AcceptButton and CancelButton: Enter and Esc both
            // answer No, and Yes sits to the left of it.
            AddButton("No", DialogResult.No);
            AddButton("Yes", DialogResult.Yes);
        }
    }

    /// <summary>
    /// Reports that the installation is complete, with only an OK button.
    /// </summary>
    public class SuccessForm : MessageDialog
    {
        public SuccessForm()
            : base(MasterInstaller.InstallStatusForm_Success, "The installation is complete.")
        {
            AddButton("OK", DialogResult.OK);
        }
    }

    /// <summary>Names the product too old to upgrade (textMessage); the installer then ends.</summary>
    public class InvalidAppsForm : MessageDialog
    {
        /// <summary>
        /// The caller fills this public box; it covers the same bounds as labelMessage, which keeps
        /// its empty text.
        /// </summary>
        public TextBox textMessage = new TextBox();

        public InvalidAppsForm()
            : base("Master Installer", "")
        {
            textMessage.Multiline = true;
            textMessage.ReadOnly = true;
            textMessage.SetBounds(12, 12, 396, 110);
            Controls.Add(textMessage);
            AddButton("OK", DialogResult.OK);
        }
    }

    /// <summary>Lists the running products (RunningApplications) to close before going on: Retry or Cancel.</summary>
    public class AppStartedForm : MessageDialog
    {
        private readonly ListBox listApps = new ListBox();

        public AppStartedForm()
            : base("Master Installer", "Please close these applications, then click Retry:")
        {
            // The label shrinks to one line so the list fits below it, starting at y 36.
            labelMessage.Height = 20;
            listApps.SetBounds(12, 36, 396, 86);
            Controls.Add(listApps);
            AddButton("Cancel", DialogResult.Cancel);
            AddButton("Retry", DialogResult.Retry);
        }

        /// <summary>
        /// The property is write-only: each set clears the list and refills it with names only.
        /// Every element must be an ISTWAppInstaller, or the foreach cast throws.
        /// </summary>
        public System.Collections.ArrayList RunningApplications
        {
            set
            {
                listApps.Items.Clear();
                foreach (BusinessLogic.Installers.ISTWAppInstaller app in value)
                    listApps.Items.Add(app.Name);
            }
        }
    }
}
