/*
 * The constructor blanks TACommon.strContentToServiceReport, so after the dialog closes the caller
 * finds "" unless OK stored one of two TACommon choices. Captions are looked up through TALanguage
 * when the form loads.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace TechnicalAnalysis
{
	/// <summary>
	/// Asks what goes to the Service Report: the whole TA or only the action and repair items.
	/// The choice is left in TACommon.strContentToServiceReport; "" when cancelled.
	/// </summary>
	public class frmSendToServiceReport : System.Windows.Forms.Form
	{
		private System.Windows.Forms.RadioButton rbFullTA;
		private System.Windows.Forms.RadioButton rbActionRepair;
		private System.Windows.Forms.Button btnOK;
		private System.Windows.Forms.Button btnCancel;
		private TALanguage oTALanguage = new TALanguage();

		public frmSendToServiceReport()
		{
			InitializeComponent();
			// This runs in the constructor so that a cancelled dialog leaves "" rather than an
			// earlier choice. Cancel closes through CancelButton without any handler.
			TACommon.strContentToServiceReport = "";
		}

		private void InitializeComponent()
		{
			this.rbFullTA = new System.Windows.Forms.RadioButton();
			this.rbActionRepair = new System.Windows.Forms.RadioButton();
			this.btnOK = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			this.SuspendLayout();
			this.rbFullTA.Checked = true;
			this.rbFullTA.Location = new System.Drawing.Point(16, 16);
			this.rbFullTA.Name = "rbFullTA";
			this.rbFullTA.Size = new System.Drawing.Size(300, 22);
			this.rbFullTA.Text = "Full Technical Analysis";
			this.rbActionRepair.Location = new System.Drawing.Point(16, 42);
			this.rbActionRepair.Name = "rbActionRepair";
			this.rbActionRepair.Size = new System.Drawing.Size(300, 22);
			this.btnOK.Location = new System.Drawing.Point(152, 80);
			this.btnOK.Name = "btnOK";
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.Location = new System.Drawing.Point(236, 80);
			this.btnCancel.Name = "btnCancel";
			this.AcceptButton = this.btnOK;
			this.CancelButton = this.btnCancel;
			this.ClientSize = new System.Drawing.Size(324, 116);
			this.Controls.AddRange(new System.Windows.Forms.Control[] { this.rbFullTA, this.rbActionRepair, this.btnOK, this.btnCancel });
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "frmSendToServiceReport";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Load += new System.EventHandler(this.frmSendToServiceReport_Load);
			this.ResumeLayout(false);
		}

		private void frmSendToServiceReport_Load(object sender, EventArgs e)
		{
			this.Text = oTALanguage.RetrieveCaption(TACommonLangString.strSendToServiceReportToolTip);
			rbActionRepair.Text = oTALanguage.RetrieveCaption(TACommonLangString.strAARS);
			btnOK.Text = oTALanguage.RetrieveCaption(TACommonLangString.strOK);
			btnCancel.Text = oTALanguage.RetrieveCaption(TACommonLangString.strCancel);
		}

		private void btnOK_Click(object sender, EventArgs e)
		{
			// rbFullTA starts checked, and the two buttons exclude each other, so OK always stores
			// one of the two constants.
			TACommon.strContentToServiceReport = rbFullTA.Checked ? TACommon.strSendFullTAToServRpt : TACommon.strSendAARSToServRpt;
			this.DialogResult = DialogResult.OK;
			this.Close();
		}
	}
}
