/*
 * Once OK is clicked, the checked radio button is mapped to one of three TACommon constants.
 * Constructing the dialog clears TACommon.strTemplateProdCat, so a caller reading it after
 * ShowDialog finds null unless OK ran. Captions come from TALanguage when the form loads, but
 * rbFamily keeps the English text set in InitializeComponent.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace TechnicalAnalysis
{
	/// <summary>
	/// Asks what a template's file name is made of (product family, model or serial number) and
	/// leaves the choice in TACommon.strTemplateProdCat; null when cancelled.
	/// </summary>
	public class frmSelectProdCatDlg : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Label lblSelect;
		private System.Windows.Forms.RadioButton rbFamily;
		private System.Windows.Forms.RadioButton rbModel;
		private System.Windows.Forms.RadioButton rbSerialNo;
		private System.Windows.Forms.Button btnOK;
		private System.Windows.Forms.Button btnCancel;
		private TALanguage oTALanguage = new TALanguage();

		public frmSelectProdCatDlg()
		{
			InitializeComponent();
			// This is cleared in the constructor rather than in OK, so a cancel leaves null and
			// never a choice from an earlier dialog. Cancel closes through the button's
			// DialogResult and runs no handler.
			TACommon.strTemplateProdCat = null;
		}

		private void InitializeComponent()
		{
			this.lblSelect = new System.Windows.Forms.Label();
			this.rbFamily = new System.Windows.Forms.RadioButton();
			this.rbModel = new System.Windows.Forms.RadioButton();
			this.rbSerialNo = new System.Windows.Forms.RadioButton();
			this.btnOK = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			this.SuspendLayout();
			this.lblSelect.Location = new System.Drawing.Point(12, 12);
			this.lblSelect.Size = new System.Drawing.Size(260, 20);
			this.lblSelect.Name = "lblSelect";
			this.rbFamily.Location = new System.Drawing.Point(24, 38);
			this.rbFamily.Size = new System.Drawing.Size(200, 22);
			this.rbFamily.Name = "rbFamily";
			this.rbFamily.Text = "Product Family";
			this.rbFamily.Checked = true;
			this.rbModel.Location = new System.Drawing.Point(24, 62);
			this.rbModel.Size = new System.Drawing.Size(200, 22);
			this.rbModel.Name = "rbModel";
			this.rbSerialNo.Location = new System.Drawing.Point(24, 86);
			this.rbSerialNo.Size = new System.Drawing.Size(200, 22);
			this.rbSerialNo.Name = "rbSerialNo";
			this.btnOK.Location = new System.Drawing.Point(112, 120);
			this.btnOK.Name = "btnOK";
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.Location = new System.Drawing.Point(196, 120);
			this.btnCancel.Name = "btnCancel";
			this.AcceptButton = this.btnOK;
			this.CancelButton = this.btnCancel;
			this.ClientSize = new System.Drawing.Size(284, 156);
			this.Controls.AddRange(new System.Windows.Forms.Control[] { this.lblSelect, this.rbFamily, this.rbModel, this.rbSerialNo, this.btnOK, this.btnCancel });
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "frmSelectProdCatDlg";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Load += new System.EventHandler(this.frmSelectProdCatDlg_Load);
			this.ResumeLayout(false);
		}

		private void frmSelectProdCatDlg_Load(object sender, EventArgs e)
		{
			this.Text = oTALanguage.RetrieveCaption(TACommonLangString.strTA);
			lblSelect.Text = oTALanguage.RetrieveCaption(TACommonLangString.strSelectFileType);
			rbModel.Text = oTALanguage.RetrieveCaption(TACommonLangString.strModel);
			rbSerialNo.Text = oTALanguage.RetrieveCaption(TACommonLangString.strSerialNumber);
			btnOK.Text = oTALanguage.RetrieveCaption(TACommonLangString.strOK);
			btnCancel.Text = oTALanguage.RetrieveCaption(TACommonLangString.strCancel);
		}

		private void btnOK_Click(object sender, EventArgs e)
		{
			// rbFamily starts checked, and the three buttons share one container, so exactly one
			// is checked. Reaching the else branch means rbSerialNo.
			if (rbFamily.Checked)
				TACommon.strTemplateProdCat = TACommon.strProdCatFamily;
			else if (rbModel.Checked)
				TACommon.strTemplateProdCat = TACommon.strProdCatModel;
			else
				TACommon.strTemplateProdCat = TACommon.strProdCatSerialNo;
			this.DialogResult = DialogResult.OK;
			this.Close();
		}
	}
}
