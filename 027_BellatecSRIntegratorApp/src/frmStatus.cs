using System.Drawing;
using System.Windows.Forms;

namespace Bellatec.SR.IntegratorApp
{
    /// <summary>
    /// Small modeless window shown while the app waits on the SR Integrator service; the caller
    /// sets lblStatus ("Sending...") and closes it.
    /// </summary>
    public class frmStatus : Form
    {
        public Label lblStatus;

        public frmStatus()
        {
            lblStatus = new Label();
            lblStatus.Dock = DockStyle.Fill;
            lblStatus.TextAlign = ContentAlignment.MiddleCenter;
            lblStatus.Text = "Connecting...";
            Controls.Add(lblStatus);
            ClientSize = new Size(220, 60);
            ControlBox = false;
            FormBorderStyle = FormBorderStyle.FixedDialog;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterParent;
            Text = "Service Report";
        }
    }
}
