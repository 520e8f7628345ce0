/*
 * Shows fixed help desk contact details from designer-built labels, and closes the form when OK is
 * clicked.
 */
using System;
using System.Windows.Forms;

namespace TechnicalAnalysis
{
    public partial class frmHelpDesk : Form
    {
        private TALanguage oTALanguage = new TALanguage();

        public frmHelpDesk()
        {
            InitializeComponent();
        }

        private void frmHelpDesk_Load(object sender, EventArgs e)
        {
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            this.Close();
        }
    }
}
