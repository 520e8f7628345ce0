/*
 * About box that fills its captions from the language strings when it loads and adds the running
 * assembly's version to the version label. OK closes it with DialogResult.OK.
 */
using System;
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;

namespace TechnicalAnalysis
{
	/// <summary>Program name, version and copyright.</summary>
	public class frmAboutTA : System.Windows.Forms.Form
	{
		private System.Windows.Forms.PictureBox picTA;
		private System.Windows.Forms.Label lblProduct;
		private System.Windows.Forms.Label lblVersion;
		private System.Windows.Forms.Label lblCopyright;
		private System.Windows.Forms.Button btnOK;
		private TALanguage oTALanguage = new TALanguage();

		public frmAboutTA()
		{
			InitializeComponent();
		}

		private void InitializeComponent()
		{
			this.picTA = new System.Windows.Forms.PictureBox();
			this.lblProduct = new System.Windows.Forms.Label();
			this.lblVersion = new System.Windows.Forms.Label();
			this.lblCopyright = new System.Windows.Forms.Label();
			this.btnOK = new System.Windows.Forms.Button();
			this.SuspendLayout();
			this.picTA.Image = global::TA.Properties.Resources.TA_bmp;
			this.picTA.Location = new System.Drawing.Point(12, 12);
			this.picTA.Size = new System.Drawing.Size(32, 32);
			this.lblProduct.Font = new System.Drawing.Font("Arial", 10F, System.Drawing.FontStyle.Bold);
			this.lblProduct.Location = new System.Drawing.Point(56, 12);
			this.lblProduct.Size = new System.Drawing.Size(260, 20);
			this.lblProduct.Name = "lblProduct";
			this.lblVersion.Location = new System.Drawing.Point(56, 36);
			this.lblVersion.Size = new System.Drawing.Size(260, 20);
			this.lblVersion.Name = "lblVersion";
			this.lblCopyright.Location = new System.Drawing.Point(56, 60);
			this.lblCopyright.Size = new System.Drawing.Size(260, 20);
			this.lblCopyright.Name = "lblCopyright";
			this.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.btnOK.Location = new System.Drawing.Point(240, 92);
			this.AcceptButton = this.btnOK;
			this.ClientSize = new System.Drawing.Size(328, 128);
			this.Controls.AddRange(new System.Windows.Forms.Control[] { this.picTA, this.lblProduct, this.lblVersion, this.lblCopyright, this.btnOK });
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "frmAboutTA";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Load += new System.EventHandler(this.frmAboutTA_Load);
			this.ResumeLayout(false);
		}

		private void frmAboutTA_Load(object sender, EventArgs e)
		{
			this.Text = oTALanguage.RetrieveCaption(TACommonLangString.strAboutTA);
			lblProduct.Text = oTALanguage.RetrieveCaption(TACommonLangString.strTA);
			// The number comes from the executing assembly's metadata, so it follows the build
			// rather than any language string.
			lblVersion.Text = oTALanguage.RetrieveCaption(TACommonLangString.strTAVer) + " " + Assembly.GetExecutingAssembly().GetName().Version;
			lblCopyright.Text = oTALanguage.RetrieveCaption(TACommonLangString.strCopyRight);
			btnOK.Text = oTALanguage.RetrieveCaption(TACommonLangString.strOK);
		}
	}
}
