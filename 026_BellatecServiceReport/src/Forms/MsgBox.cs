using Bellatec.ServiceReport.BusinessLayer;
using System;
using System.Drawing;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace Bellatec.ServiceReport.Forms
{
    /// <summary>
    /// Shows a custom message box with specifiable buttons.
    /// </summary>
    internal class MsgBox : Form
    {
        /// <summary>Message IDs for the button captions</summary>
        private const string LBL_YES = "str-12000";
        private const string LBL_NO = "str-12001";
        private const string LBL_OK = "str-12002";

        // UI Controls
        private Label lblMessage;
        private System.Windows.Forms.Button btnYes;
        private System.Windows.Forms.Button btnNo;
        private System.Windows.Forms.Button btnOK;
        private System.ComponentModel.Container components = null;

        [DllImport("user32.dll", CharSet = CharSet.Auto, CallingConvention = CallingConvention.StdCall)]
        internal static extern IntPtr GetFocus();

        /// <summary>
        /// Defaults to OK when the field is never set.
        /// </summary>
        private MsgBoxButtons buttons = MsgBoxButtons.OK;

        /// <summary>
        /// Initializes a new instance of the <see cref="MsgBox" /> class.
        /// </summary>
        public MsgBox()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">True if resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Initializes the UI components of the form.
        /// </summary>
        private void InitializeComponent()
        {
            lblMessage = new System.Windows.Forms.Label();
            btnYes = new System.Windows.Forms.Button();
            btnNo = new System.Windows.Forms.Button();
            btnOK = new System.Windows.Forms.Button();
            SuspendLayout();
            // 
            // lblMessage
            // 
            lblMessage.Anchor = System.Windows.Forms.AnchorStyles.Top;
            lblMessage.AutoSize = true;
            lblMessage.CausesValidation = false;
            lblMessage.Location = new System.Drawing.Point(60, 8);
            lblMessage.Name = "lblMessage";
            lblMessage.Size = new System.Drawing.Size(75, 17);
            lblMessage.TabIndex = 0;
            lblMessage.Text = "Are You Sure?";
            lblMessage.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            lblMessage.Resize += new System.EventHandler(this.lblMessage_Resize);
            // 
            // btnYes
            // 
            btnYes.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            btnYes.CausesValidation = false;
            btnYes.DialogResult = System.Windows.Forms.DialogResult.Yes;
            btnYes.Location = new System.Drawing.Point(23, 39);
            btnYes.Name = "btnYes";
            btnYes.Size = new System.Drawing.Size(71, 24);
            btnYes.TabIndex = 1;
            btnYes.Text = "&Yes";
            // 
            // btnNo
            // 
            btnNo.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            btnNo.CausesValidation = false;
            btnNo.DialogResult = System.Windows.Forms.DialogResult.No;
            btnNo.Location = new System.Drawing.Point(101, 39);
            btnNo.Name = "btnNo";
            btnNo.Size = new System.Drawing.Size(71, 24);
            btnNo.TabIndex = 2;
            btnNo.Text = "&No";
            // 
            // btnOK
            // 
            btnOK.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            btnOK.CausesValidation = false;
            btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
            btnOK.Location = new System.Drawing.Point(62, 39);
            btnOK.Name = "btnOK";
            btnOK.Size = new System.Drawing.Size(71, 24);
            btnOK.TabIndex = 3;
            btnOK.Text = "&OK";
            // 
            // MsgBox
            // 
            AutoScaleBaseSize = new System.Drawing.Size(5, 14);
            CancelButton = btnNo;
            CausesValidation = false;
            ClientSize = new System.Drawing.Size(194, 68);
            Controls.Add(btnNo);
            Controls.Add(btnYes);
            Controls.Add(lblMessage);
            Controls.Add(btnOK);
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            MinimumSize = new System.Drawing.Size(200, 100);
            Name = "MsgBox";
            ShowInTaskbar = false;
            StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            Text = "Service Report";
            TopMost = true;
            Load += new System.EventHandler(this.MsgBox_Load);
            ResumeLayout(false);
        }

        /// <summary>
		/// This static method creates a new instance of the MsgBox class
		/// with the specified parameters.
		/// </summary>
        /// <param name="messageID">Displayed along with the dialog box</param>
        /// <param name="msgboxButtons">Buttons that can be included in the dialog</param>
        /// <returns>DialogResult</returns>
        public static DialogResult Show(string messageID, MsgBoxButtons msgboxButtons)
        {
            Control focusedControl = null;

            // store the focused control so it can be restored and focus returned
            // to the main window.
            focusedControl = GetFocusedControl();

            MsgBox msgboxOK = new MsgBox();

            msgboxOK.Text = "Service Report";
            // The first argument is a message ID looked up as localized text, and the caption is
            // fixed.
            msgboxOK.lblMessage.Text = LanguageManager.GetBaseLanguageLabel(messageID);
            msgboxOK.btnYes.Text = LanguageManager.GetBaseLanguageLabel(LBL_YES);
            msgboxOK.btnNo.Text = LanguageManager.GetBaseLanguageLabel(LBL_NO);
            msgboxOK.btnOK.Text = LanguageManager.GetBaseLanguageLabel(LBL_OK);

            msgboxOK.buttons = msgboxButtons;

            DialogResult result = msgboxOK.ShowDialog();
            msgboxOK.Close();

            // Focus is restored only after the modal loop ends. It may be null if nothing had
            // focus or the focused window was not a .NET control.
            if (focusedControl != null)
            {
                focusedControl.Focus();
            }

            return result;
        }

        /// <summary>
        /// show dialog box
        /// </summary>
        /// <param name="owner"></param>
        /// <param name="messageID"></param>
        /// <param name="msgboxButtons"></param>
        /// <returns></returns>
        public static DialogResult Show(IWin32Window owner, string messageID, MsgBoxButtons msgboxButtons)
        {
            Control focusedControl = null;

            // store the focused control so it can be restored and focus returned
            // to the main window.
            focusedControl = GetFocusedControl();

            MsgBox msgboxOK = new MsgBox();

            msgboxOK.Text = "Service Report";
            msgboxOK.lblMessage.Text = LanguageManager.GetBaseLanguageLabel(messageID);
            msgboxOK.btnYes.Text = LanguageManager.GetBaseLanguageLabel(LBL_YES);
            msgboxOK.btnNo.Text = LanguageManager.GetBaseLanguageLabel(LBL_NO);
            msgboxOK.btnOK.Text = LanguageManager.GetBaseLanguageLabel(LBL_OK);

            msgboxOK.buttons = msgboxButtons;

            // With an owner, the dialog is modal to that window instead of the active one.
            DialogResult result = msgboxOK.ShowDialog(owner);
            msgboxOK.Close();

            if (focusedControl != null)
            {
                focusedControl.Focus();
            }

            return result;
        }

        /// <summary>
        /// This static method creates a new instance of the MsgBox class
        /// with the specified parameters.
        /// </summary>
        /// <param name="message">Displayed along with the dialog box</param>
        /// <param name="caption">Title of dialog box</param>
        /// <param name="msgboxButtons">Buttons that can be included in the dialog</param>
        /// <returns>DialogResult</returns>
        public static DialogResult Show(string message, string caption, MsgBoxButtons msgboxButtons)
        {
            Control focusedControl = null;

            // store the focused control so it can be restored and focus returned
            // to the main window.
            focusedControl = GetFocusedControl();

            MsgBox msgboxOK = new MsgBox();

            // The message and caption are used as given, without lookup; only the button captions
            // are localized.
            msgboxOK.Text = caption;
            msgboxOK.lblMessage.Text = message;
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

        /// <summary>
        /// Show the dialog in form with the specific owner (parent) window handle.
        /// </summary>
        /// <param name="owner">The window that owns the dialog box.</param>
        /// <param name="message">The message to be displayed.</param>
        /// <param name="caption">The caption for the dialog box.</param>
        /// <param name="msgboxButtons">Buttons that can be included in the dialog</param>
        /// <returns></returns>
        public static DialogResult Show(IWin32Window owner, string message, string caption, MsgBoxButtons msgboxButtons)
        {
            Control focusedControl = null;

            // store the focused control so it can be restored and focus returned
            // to the main window.
            focusedControl = GetFocusedControl();

            MsgBox msgboxOK = new MsgBox();

            msgboxOK.Text = caption;
            msgboxOK.lblMessage.Text = message;
            msgboxOK.btnYes.Text = LanguageManager.GetBaseLanguageLabel(LBL_YES);
            msgboxOK.btnNo.Text = LanguageManager.GetBaseLanguageLabel(LBL_NO);
            msgboxOK.btnOK.Text = LanguageManager.GetBaseLanguageLabel(LBL_OK);

            msgboxOK.buttons = msgboxButtons;

            DialogResult result = msgboxOK.ShowDialog(owner);
            msgboxOK.Close();

            if (focusedControl != null)
            {
                focusedControl.Focus();
            }

            return result;
        }

        /// <summary>
        /// This method hides all buttons and then sets the Visible property
        /// of the specified button collection to true.
        /// </summary>
        /// <param name="msgboxButtons">Buttons that can be included in the dialog</param>
        private void SetButtons(MsgBoxButtons msgboxButtons)
        {
            foreach (Control objControl in Controls)
            {
                // Exact type match, so only plain Button controls are hidden here; types derived
                // from Button are left as they are.
                if (objControl.GetType() == typeof(System.Windows.Forms.Button))
                {
                    if (objControl.Visible == true)
                    {
                        objControl.Visible = false;
                    }
                }
            }

            // Any value other than YesNo or OK leaves every button hidden. The user can then only
            // close the dialog from the title bar, which returns Cancel.
            switch (msgboxButtons)
            {
                case MsgBoxButtons.YesNo:
                    btnYes.Visible = true;
                    btnNo.Visible = true;
                    break;

                case MsgBoxButtons.OK:
                    btnOK.Visible = true;
                    break;
            }
        }

        /// <summary>
        /// Called when a the label resizes to either fit the message or the
        /// caption text. 
        /// </summary>
        /// <param name="sender">event source</param>
        /// <param name="e">event arguments</param>
        private void lblMessage_Resize(object sender, System.EventArgs e)
        {
            // Skips sizing while MinimumSize is still empty, so the form is only ever sized
            // against a real floor. After construction the floor is 200 x 100.
            if (this.MinimumSize.Height != 0 || this.MinimumSize.Width != 0)
            {
                // The label is AutoSize, so setting its text in Show raises this handler. A
                // 300-wide label gives a form width of Max(200, 340) = 340 and a label Left of
                // (340 - 300) / 2 = 20. A 17-high label gives a height of Max(100, 97) = 100.
                this.Width = Math.Max(this.MinimumSize.Width, this.lblMessage.Width + 40);
                this.lblMessage.Left = (this.Width - this.lblMessage.Width) / 2;

                this.Height = Math.Max(this.MinimumSize.Height, this.lblMessage.Height + 80);
            }
        }

        /// <summary>
        /// Called when a the message box is loading. The buttons that should
        /// be hidden or shown are set.
        /// </summary>
        /// <param name="sender">event source</param>
        /// <param name="e">event arguments</param>
        private void MsgBox_Load(object sender, System.EventArgs e)
        {
            // Runs at Load rather than in the constructor because Show assigns the buttons field
            // after construction and before ShowDialog.
            this.SetButtons(this.buttons);
        }

        /// <summary>
        /// This method gets the current active control.
        /// </summary>
        /// <returns>Active control</returns>
        private static Control GetFocusedControl()
        {
            Control focusedControl = null;

            try
            {
                // To get hold of the focused control:
                IntPtr focusedHandle = GetFocus();
                // GetFocus returns zero when no window attached to this thread's message queue has
                // focus.
                if (focusedHandle != IntPtr.Zero)
                {
                    // Note that if the focused Control is not a .Net control, then this will return null.
                    focusedControl = Control.FromChildHandle(focusedHandle);
                }
            }
            catch (Exception ex)
            {
                // Any failure is logged and null is returned, so Show still displays the dialog
                // and simply skips restoring focus.
                Bellatec.ServiceReport.ExceptionWriter.WriteToDBLog(4007, 3008, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message);
            }
            return focusedControl;
        }
    }
}
