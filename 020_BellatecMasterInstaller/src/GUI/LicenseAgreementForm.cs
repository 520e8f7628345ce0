/*
 * Lists the products whose action is NewInstall or Upgrade and shows the selected product's EULA
 * beside the list; a single checkbox gates OK for all of them.
 */
using System.Windows.Forms;
using Bellatec.MasterInstaller.BusinessLogic;
using Bellatec.MasterInstaller.BusinessLogic.Installers;

namespace Bellatec.MasterInstaller.GUI
{
    /// <summary>
    /// Shows the licence agreement of each product to be installed or upgraded; OK is enabled only
    /// once the user accepts them.
    /// </summary>
    public class LicenseAgreementForm : MessageDialog
    {
        private readonly ListBox listApps = new ListBox();
        private readonly RichTextBox rtfEULA = new RichTextBox();
        private readonly CheckBox checkAccept = new CheckBox();

        public LicenseAgreementForm(InstallTool installTool)
            : base("Licence Agreement", "")
        {
            ClientSize = new System.Drawing.Size(600, 420);
            labelMessage.Visible = false;
            listApps.SetBounds(12, 12, 170, 330);
            rtfEULA.SetBounds(190, 12, 398, 330);
            rtfEULA.ReadOnly = true;
            checkAccept.SetBounds(12, 350, 576, 24);
            checkAccept.Text = "I accept the terms of the licence agreements";
            Controls.Add(listApps);
            Controls.Add(rtfEULA);
            Controls.Add(checkAccept);
            AddButton("Cancel", DialogResult.Cancel);
            Button ok = AddButton("OK", DialogResult.OK);
            // OK starts disabled, and the handler below follows the checkbox both ways, so
            // unchecking it disables OK again.
            ok.Enabled = false;
            checkAccept.CheckedChanged += delegate { ok.Enabled = checkAccept.Checked; };

            foreach (ISTWAppInstaller app in installTool.Applications)
                if (app.Action == STWInstallActions.NewInstall || app.Action == STWInstallActions.Upgrade)
                    listApps.Items.Add(app);
            // The list shows each installer's Name while Items holds the installer objects
            // themselves, which SelectedIndexChanged casts back.
            listApps.DisplayMember = "Name";
            listApps.SelectedIndexChanged += delegate
            {
                // A null EULA shows as empty; text that starts with {\rtf is loaded as RTF, and
                // anything else as plain text.
                string eula = ((ISTWAppInstaller)listApps.SelectedItem).ApplicationEULA ?? "";
                if (eula.StartsWith(@"{\rtf")) rtfEULA.Rtf = eula; else rtfEULA.Text = eula;
            };
            // Selecting the first item raises SelectedIndexChanged, so the first EULA shows on
            // opening; with an empty list nothing is selected and the cast never runs.
            if (listApps.Items.Count > 0) listApps.SelectedIndex = 0;
        }
    }
}
