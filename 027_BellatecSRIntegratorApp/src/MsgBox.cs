/*
 * Shows a small modal, always-on-top box whose message text and button captions are looked up by
 * label ID through LanguageManager.GetBaseLanguageLabel. The static Show fills in all the texts,
 * stores the requested button set and shows the box. The Load handler then makes only that set
 * visible, and the label's Resize handler fits the box to the message. After the box closes, focus
 * goes back to the control that held it before.
 */
using System;
using System.Windows.Forms;
using Bellatec.SR.IntegratorApp.BusinessLayer;

namespace Bellatec.SR.IntegratorApp
{
    /// <summary>Buttons a MsgBox can show.</summary>
    internal enum MsgBoxButtons
    {
        OK,
        YesNo
    }

    /// <summary>
    /// Message box whose message and button captions are label IDs looked up in the language file
    /// (the report editor's Forms/MsgBox.cs is the model; only the Show the app calls is here).
    /// </summary>
    internal class MsgBox : Form
    {
        /// <summary>Message IDs for the button captions</summary>
        private const string LBL_YES = "str-12000";
        private const string LBL_NO = "str-12001";
        private const string LBL_OK = "str-12002";

        // UI Controls
        private Label lblMessage;
        private Button btnYes;
        private Button btnNo;
        private Button btnOK;

        /// <summary>
        /// Read only in MsgBox_Load, so it has to be set before ShowDialog.
        /// </summary>
        private MsgBoxButtons buttons = MsgBoxButtons.OK;

        public MsgBox()
        {
            InitializeComponent();
        }

        private void InitializeComponent()
        {
            lblMessage = new Label();
            btnYes = new Button();
            btnNo = new Button();
            btnOK = new Button();
            SuspendLayout();
            lblMessage.Anchor = AnchorStyles.Top;
            lblMessage.AutoSize = true;
            lblMessage.CausesValidation = false;
            lblMessage.Location = new System.Drawing.Point(60, 8);
            lblMessage.Name = "lblMessage";
            lblMessage.Size = new System.Drawing.Size(75, 17);
            lblMessage.TabIndex = 0;
            lblMessage.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            lblMessage.Resize += new EventHandler(lblMessage_Resize);
            btnYes.Anchor = AnchorStyles.Bottom;
            btnYes.DialogResult = DialogResult.Yes;
            btnYes.Location = new System.Drawing.Point(23, 39);
            btnYes.Name = "btnYes";
            btnYes.Size = new System.Drawing.Size(71, 24);
            btnYes.TabIndex = 1;
            btnNo.Anchor = AnchorStyles.Bottom;
            btnNo.DialogResult = DialogResult.No;
            btnNo.Location = new System.Drawing.Point(101, 39);
            btnNo.Name = "btnNo";
            btnNo.Size = new System.Drawing.Size(71, 24);
            btnNo.TabIndex = 2;
            btnOK.Anchor = AnchorStyles.Bottom;
            btnOK.DialogResult = DialogResult.OK;
            btnOK.Location = new System.Drawing.Point(62, 39);
            btnOK.Name = "btnOK";
            btnOK.Size = new System.Drawing.Size(71, 24);
            btnOK.TabIndex = 3;
            AutoScaleBaseSize = new System.Drawing.Size(5, 14);
            CancelButton = btnNo;
            ClientSize = new System.Drawing.Size(194, 68);
            Controls.Add(btnNo);
            Controls.Add(btnYes);
            Controls.Add(lblMessage);
            Controls.Add(btnOK);
            Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            MinimumSize = new System.Drawing.Size(200, 100);
            Name = "MsgBox";
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterScreen;
            TopMost = true;
            Load += new EventHandler(MsgBox_Load);
            ResumeLayout(false);
        }

        /// <summary>
        /// Shows the message of the given label ID with the given buttons, and returns focus to
        /// the control that had it.
        /// </summary>
        public static DialogResult Show(string messageID, MsgBoxButtons msgboxButtons)
        {
            // Captured before the box opens, because once shown, the box itself is the active
            // form.
            Form active = Form.ActiveForm;
            Control focusedControl = active == null ? null : active.ActiveControl;

            MsgBox msgboxOK = new MsgBox();
            msgboxOK.Text = "Service Report";
            msgboxOK.lblMessage.Text = LanguageManager.GetBaseLanguageLabel(messageID);
            msgboxOK.btnYes.Text = LanguageManager.GetBaseLanguageLabel(LBL_YES);
            msgboxOK.btnNo.Text = LanguageManager.GetBaseLanguageLabel(LBL_NO);
            msgboxOK.btnOK.Text = LanguageManager.GetBaseLanguageLabel(LBL_OK);
            msgboxOK.buttons = msgboxButtons;

            DialogResult result = msgboxOK.ShowDialog();
            msgboxOK.Close();

            if (focusedControl != null)
            {
                focusedControl.Focus();
            }
            return result;
        }

        /// <summary>Shows only the buttons of the given set.</summary>
        private void SetButtons(MsgBoxButtons msgboxButtons)
        {
            btnYes.Visible = msgboxButtons == MsgBoxButtons.YesNo;
            btnNo.Visible = msgboxButtons == MsgBoxButtons.YesNo;
            btnOK.Visible = msgboxButtons == MsgBoxButtons.OK;
        }

        /// <summary>Sizes the box to the message once the label has its text.</summary>
        private void lblMessage_Resize(object sender, EventArgs e)
        {
            // Skips sizing while MinimumSize is still zero, as it is during InitializeComponent
            // until MinimumSize is assigned.
            if (this.MinimumSize.Height != 0 || this.MinimumSize.Width != 0)
            {
                // Example: a label 300 pixels wide gives a box 340 wide and a label Left of (340 -
                // 300) / 2 = 20. A label 120 wide gives the 200 minimum and a Left of 40.
                this.Width = Math.Max(this.MinimumSize.Width, this.lblMessage.Width + 40);
                this.lblMessage.Left = (this.Width - this.lblMessage.Width) / 2;
                this.Height = Math.Max(this.MinimumSize.Height, this.lblMessage.Height + 80);
            }
        }

        private void MsgBox_Load(object sender, EventArgs e)
        {
            this.SetButtons(this.buttons);
        }
    }
}
