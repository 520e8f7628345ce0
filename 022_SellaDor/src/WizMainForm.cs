using System;
using System.Collections;
using System.IO;
using System.Windows.Forms;
using Ionic.Zip;

namespace SellaDor
{
    /// <summary>
    /// The wizard frame: the welcome page, then the log picker; Finish zips the checked logs and
    /// e-mails them to the support address.
    /// </summary>
    public class WizMainForm : Form
    {
        const string ZIP_FILE_NAME = "BRIDEMEXLogs.zip";

        private WizFirstStep m_FirstStep = new WizFirstStep();
        private WizSecondStep m_SecondStep = new WizSecondStep();
        private Panel PagePanel = new Panel();
        private Button BackBtn, NextBtn, FinishBtn, CancelBtn;
        private bool m_Finished;

        public WizMainForm()
        {
            Text = Program.ResourceMGR.GetString("RC_WIZARD_TITLE_BAR");
            ClientSize = new System.Drawing.Size(580, 390);
            StartPosition = FormStartPosition.CenterScreen;
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;

            PagePanel.SetBounds(10, 10, 560, 330);
            m_FirstStep.Dock = DockStyle.Fill;
            m_SecondStep.Dock = DockStyle.Fill;
            m_SecondStep.Visible = false;
            PagePanel.Controls.Add(m_FirstStep);
            PagePanel.Controls.Add(m_SecondStep);
            Controls.Add(PagePanel);

            BackBtn = AddButton("BackBtn", "RC_BACK", 230, delegate { ShowPage(false); });
            NextBtn = AddButton("NextBtn", "RC_NEXT", 315, delegate { ShowPage(true); });
            FinishBtn = AddButton("FinishBtn", "RC_FINISH", 400, FinishBtn_Click);
            CancelBtn = AddButton("CancelBtn", "RC_CANCEL", 485, delegate { Close(); });
            CancelButton = CancelBtn;
            ShowPage(false);

            HelpRequested += delegate { Help.ShowHelp(this, Program.HelpFile); };
            FormClosing += WizMainForm_FormClosing;
        }

        private Button AddButton(string name, string text, int x, EventHandler click)
        {
            Button button = new Button();
            button.Name = name;
            button.Text = Program.ResourceMGR.GetString(text);
            button.SetBounds(x, 352, 80, 26);
            button.Click += click;
            Controls.Add(button);
            return button;
        }

        private void ShowPage(bool second)
        {
            m_FirstStep.Visible = !second;
            m_SecondStep.Visible = second;
            BackBtn.Enabled = second;
            NextBtn.Enabled = !second;
            FinishBtn.Enabled = second;
        }

        private void FinishBtn_Click(object sender, EventArgs e)
        {
            ArrayList logFiles = m_SecondStep.GetCheckedLogFiles();
            if (logFiles.Count == 0)
            {
                MessageBox.Show(this, Program.ResourceMGR.GetString("RC_SELECT_ATLEAST_ONE_LOG_FILE"), Text);
                return;
            }
            try
            {
                string zipFile = Path.Combine(Path.GetTempPath(), ZIP_FILE_NAME);
                using (ZipFile zip = new ZipFile())
                {
                    foreach (string logFile in logFiles)
                        zip.AddFile(logFile, "");
                    zip.Save(zipFile);
                }

                if (!SimpleMAPI.MapiMail.Send(Program.BRIDEMEXSupportEmailAddress, Program.ResourceMGR.GetString("RC_EMAIL_SUBJECT"), "", new string[] { zipFile }))
                {
                    string message = String.Format(Program.ResourceMGR.GetString("RC_MSG_IF_NO_SETUP_MAIL_FOUND"), Program.BRIDEMEXSupportEmailAddress)
                        + "\n\n" + Program.ResourceMGR.GetString("RC_ZIP_FILE_LOCATION");
                    Program.ShowCustomMsgBox(this, Text, message, zipFile);
                }
                m_Finished = true;
                Close();
            }
            catch (Exception ex)
            {
                Program.ShowError(ex);
            }
        }

        private void WizMainForm_FormClosing(object sender, FormClosingEventArgs e)
        {
            if (m_Finished || e.CloseReason != CloseReason.UserClosing)
                return;
            string question = Program.ResourceMGR.GetString("RC_EXIT_WIZARD_TEXT1") + "\n\n" + Program.ResourceMGR.GetString("RC_EXIT_WIZARD_TEXT2");
            e.Cancel = MessageBox.Show(this, question, Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) != DialogResult.Yes;
        }
    }
}
