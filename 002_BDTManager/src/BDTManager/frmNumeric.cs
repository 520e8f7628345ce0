/*
 * Asks for one double: the text box starts with the given number, and OK closes the dialog only
 * once the text parses, leaving the parsed number in Value.
 */
using System;
using System.Windows.Forms;

namespace BDTManager
{
    /// <summary>
    /// Small dialog that asks for one number. Value holds the entry after OK; text that is not a
    /// number keeps the dialog open.
    /// </summary>
    public class frmNumeric : Form
    {
        private TextBox txtValue;
        private Button btnOK;
        private Button btnCancel;
        private double m_Value;

        public frmNumeric()
            : this(0.0)
        {
        }

        public frmNumeric(double Value)
        {
            this.txtValue = new TextBox();
            this.btnOK = new Button();
            this.btnCancel = new Button();
            this.txtValue.SetBounds(12, 12, 160, 20);
            this.btnOK.SetBounds(12, 44, 75, 23);
            this.btnOK.Text = "OK";
            // btnOK has no DialogResult of its own, so only its click handler decides whether the
            // dialog closes.
            this.btnOK.Click += new EventHandler(this.btnOK_Click);
            this.btnCancel.SetBounds(97, 44, 75, 23);
            this.btnCancel.Text = "Cancel";
            this.btnCancel.DialogResult = DialogResult.Cancel;
            this.Controls.AddRange(new Control[] { this.txtValue, this.btnOK, this.btnCancel });
            // Enter in the text box presses OK, and Escape presses Cancel.
            this.AcceptButton = this.btnOK;
            this.CancelButton = this.btnCancel;
            this.ClientSize = new System.Drawing.Size(184, 79);
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.StartPosition = FormStartPosition.CenterParent;
            this.Text = "Value";

            this.m_Value = Value;
            this.txtValue.Text = Value.ToString();
        }

        public double Value
        {
            get { return this.m_Value; }
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            // TryParse writes straight into m_Value. For example, 12 closes the dialog with Value
            // 12, while abc leaves it open.
            if (double.TryParse(this.txtValue.Text, out this.m_Value))
            {
                this.DialogResult = DialogResult.OK;
            }
        }
    }
}
