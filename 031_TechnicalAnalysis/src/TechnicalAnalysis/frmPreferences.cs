/*
 * Dialog that loads the units and dealer-logo choices from TACommon.settings and writes both back
 * only when OK is pressed, so Cancel leaves the stored values as they were. The logo button opens
 * the dealer logo dialog directly, so a logo change made there stays in effect even if this dialog
 * is then cancelled.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace TechnicalAnalysis
{
	/// <summary>
	/// Preferences kept in TA.XML: the units of PM checklists (US or Metric) and whether reports
	/// carry the dealer logo, which is chosen in the dealer logo dialog.
	/// </summary>
	public class frmPreferences : System.Windows.Forms.Form
	{
		private System.Windows.Forms.GroupBox grpUnits;
		private System.Windows.Forms.RadioButton rbUS;
		private System.Windows.Forms.RadioButton rbMetric;
		private System.Windows.Forms.CheckBox chkUseLogo;
		private System.Windows.Forms.Button btnDealerLogo;
		private System.Windows.Forms.Button btnOK;
		private System.Windows.Forms.Button btnCancel;
		private TALanguage oTALanguage = new TALanguage();

		public frmPreferences()
		{
			InitializeComponent();
		}

		private void InitializeComponent()
		{
			this.grpUnits = new System.Windows.Forms.GroupBox();
			this.rbUS = new System.Windows.Forms.RadioButton();
			this.rbMetric = new System.Windows.Forms.RadioButton();
			this.chkUseLogo = new System.Windows.Forms.CheckBox();
			this.btnDealerLogo = new System.Windows.Forms.Button();
			this.btnOK = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			this.SuspendLayout();
			this.rbUS.Location = new System.Drawing.Point(12, 20);
			this.rbUS.Name = "rbUS";
			this.rbUS.Text = TACommon.strUSUnits;
			this.rbMetric.Location = new System.Drawing.Point(130, 20);
			this.rbMetric.Name = "rbMetric";
			this.rbMetric.Text = TACommon.strMetricUnits;
			this.grpUnits.Controls.Add(this.rbUS);
			this.grpUnits.Controls.Add(this.rbMetric);
			this.grpUnits.Location = new System.Drawing.Point(12, 10);
			this.grpUnits.Size = new System.Drawing.Size(260, 52);
			this.chkUseLogo.Location = new System.Drawing.Point(14, 72);
			this.chkUseLogo.Name = "chkUseLogo";
			this.chkUseLogo.Size = new System.Drawing.Size(150, 22);
			this.btnDealerLogo.Location = new System.Drawing.Point(172, 70);
			this.btnDealerLogo.Size = new System.Drawing.Size(100, 24);
			this.btnDealerLogo.Name = "btnDealerLogo";
			this.btnDealerLogo.Click += new System.EventHandler(this.btnDealerLogo_Click);
			this.btnOK.Location = new System.Drawing.Point(116, 108);
			this.btnOK.Name = "btnOK";
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.Location = new System.Drawing.Point(198, 108);
			this.btnCancel.Name = "btnCancel";
			this.AcceptButton = this.btnOK;
			this.CancelButton = this.btnCancel;
			this.ClientSize = new System.Drawing.Size(284, 144);
			this.Controls.AddRange(new System.Windows.Forms.Control[] { this.grpUnits, this.chkUseLogo, this.btnDealerLogo, this.btnOK, this.btnCancel });
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "frmPreferences";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Load += new System.EventHandler(this.frmPreferences_Load);
			this.ResumeLayout(false);
		}

		private void frmPreferences_Load(object sender, EventArgs e)
		{
			this.Text = oTALanguage.RetrieveCaption(TACommonLangString.strPreferences);
			grpUnits.Text = oTALanguage.RetrieveCaption(TACommonLangString.strUnits);
			chkUseLogo.Text = oTALanguage.RetrieveCaption(TACommonLangString.strDealerLogo);
			btnDealerLogo.Text = oTALanguage.RetrieveCaption(TACommonLangString.strBrowse);
			btnOK.Text = oTALanguage.RetrieveCaption(TACommonLangString.strOK);
			btnCancel.Text = oTALanguage.RetrieveCaption(TACommonLangString.strCancel);
			// An empty setting means US units and a shown dealer logo, as the readers take it.
			string strUnits = TACommon.settings.GetSetting(TACommon.strUnitsXML, "");
			// Metric is chosen only for a non-empty value that differs from TACommon.strUSUnits,
			// ignoring case, so an unrecognised stored value also counts as Metric.
			rbMetric.Checked = strUnits.Length != 0 && strUnits.ToUpper() != TACommon.strUSUnits.ToUpper();
			rbUS.Checked = !rbMetric.Checked;
			string strLogo = TACommon.settings.GetSetting(TACommon.strUseLogoXML, "");
			// The check is on for an empty value or "true" in any case. "False", which is what OK
			// writes, or any other text turns it off.
			chkUseLogo.Checked = strLogo.Length == 0 || strLogo.ToUpper() == "TRUE";
		}

		private void btnDealerLogo_Click(object sender, EventArgs e)
		{
			TACommon.LoadDealerLogoDialog();
		}

		private void btnOK_Click(object sender, EventArgs e)
		{
			TACommon.settings.PutSetting(TACommon.strUnitsXML, rbMetric.Checked ? TACommon.strMetricUnits : TACommon.strUSUnits);
			TACommon.settings.PutSetting(TACommon.strUseLogoXML, chkUseLogo.Checked.ToString());
			this.DialogResult = DialogResult.OK;
			this.Close();
		}
	}
}
