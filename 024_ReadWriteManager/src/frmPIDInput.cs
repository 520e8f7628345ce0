using System;
using System.Windows.Forms;
using Common;

namespace ReadWriteManager
{
    /// <summary>
    /// Asks for the PID to add to the data grid (hex with "0x", or decimal); PID holds it after DialogResult.OK.
    /// </summary>
    public class frmPIDInput : Form
    {
        private TextBox txtPID = new TextBox();
        private Button btnOK = new Button();
        private Button btnCancel = new Button();
        private ulong m_PID;

        public frmPIDInput()
        {
            Text = "Add PID";
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MinimizeBox = MaximizeBox = false;
            StartPosition = FormStartPosition.CenterParent;
            ClientSize = new System.Drawing.Size(260, 70);
            txtPID.SetBounds(10, 10, 240, 20);
            txtPID.Text = "0x";
            btnOK.SetBounds(94, 40, 75, 23);
            btnOK.Text = "OK";
            btnOK.Click += btnOK_Click;
            btnCancel.SetBounds(175, 40, 75, 23);
            btnCancel.Text = "Cancel";
            btnCancel.DialogResult = DialogResult.Cancel;
            Controls.AddRange(new Control[] { txtPID, btnOK, btnCancel });
            AcceptButton = btnOK;
            CancelButton = btnCancel;
        }

        public ulong PID
        {
            get { return m_PID; }
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            // Text that is no number keeps the dialog open.
            if (CConversions.TryStringToUInt64(txtPID.Text, out m_PID))
            {
                DialogResult = DialogResult.OK;
            }
        }
    }
}
