/*
 * Dialog that shows the dealer logo file at TACommon.GetTADealerImagePath and lets the user
 * replace or remove it. Browse passes a chosen picture to SetDealerLogo, which re-encodes it as
 * JPEG at that path, and Remove deletes the file. Both then call ShowLogo to reload the preview,
 * which is left blank when no file exists.
 */
using System;
using System.Drawing;
using System.IO;
using System.Reflection;
using System.Windows.Forms;

namespace TechnicalAnalysis
{
	/// <summary>
	/// Shows the dealer logo that reports carry (Logos\Dealer.jpg) and lets the user replace it
	/// with another picture or remove it.
	/// </summary>
	public class frmDealerLogoDlg : System.Windows.Forms.Form
	{
		private System.Windows.Forms.PictureBox picLogo;
		private System.Windows.Forms.Button btnBrowse;
		private System.Windows.Forms.Button btnRemove;
		private System.Windows.Forms.Button btnClose;
		private TALanguage oTALanguage = new TALanguage();

		public frmDealerLogoDlg()
		{
			InitializeComponent();
		}

		private void InitializeComponent()
		{
			this.picLogo = new System.Windows.Forms.PictureBox();
			this.btnBrowse = new System.Windows.Forms.Button();
			this.btnRemove = new System.Windows.Forms.Button();
			this.btnClose = new System.Windows.Forms.Button();
			this.SuspendLayout();
			this.picLogo.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.picLogo.Location = new System.Drawing.Point(12, 12);
			this.picLogo.Size = new System.Drawing.Size(200, 100);
			this.picLogo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom;
			this.btnBrowse.Location = new System.Drawing.Point(224, 12);
			this.btnBrowse.Click += new System.EventHandler(this.btnBrowse_Click);
			this.btnRemove.Location = new System.Drawing.Point(224, 42);
			this.btnRemove.Text = "Remove";
			this.btnRemove.Click += new System.EventHandler(this.btnRemove_Click);
			this.btnClose.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.btnClose.Location = new System.Drawing.Point(224, 88);
			this.CancelButton = this.btnClose;
			this.ClientSize = new System.Drawing.Size(312, 124);
			this.Controls.AddRange(new System.Windows.Forms.Control[] { this.picLogo, this.btnBrowse, this.btnRemove, this.btnClose });
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "frmDealerLogoDlg";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Load += new System.EventHandler(this.frmDealerLogoDlg_Load);
			this.ResumeLayout(false);
		}

		private void frmDealerLogoDlg_Load(object sender, EventArgs e)
		{
			this.Text = oTALanguage.RetrieveCaption(TACommonLangString.strDealerLogo);
			btnBrowse.Text = oTALanguage.RetrieveCaption(TACommonLangString.strBrowse);
			btnClose.Text = oTALanguage.RetrieveCaption(TACommonLangString.strClose);
			ShowLogo();
		}

		private void ShowLogo()
		{
			string strLogo = TACommon.GetTADealerImagePath();
			// Read through a copy so the file is not held open and can be replaced or removed.
			picLogo.Image = File.Exists(strLogo) ? Image.FromStream(new MemoryStream(File.ReadAllBytes(strLogo))) : null;
		}

		/// <summary>Makes strImageFile the dealer logo.</summary>
		public void SetDealerLogo(string strImageFile)
		{
			try
			{
				string strLogo = TACommon.GetTADealerImagePath();
				// Creates the logo folder when it is missing, since saving into it would fail
				// otherwise.
				Directory.CreateDirectory(Path.GetDirectoryName(strLogo));
				// The source is read into memory first, so the file is not locked and any of the
				// filtered formats (bmp, gif, png) is converted to JPEG. A failure here or while
				// saving is only logged, and the preview is not refreshed.
				using (Image imgLogo = Image.FromStream(new MemoryStream(File.ReadAllBytes(strImageFile))))
					imgLogo.Save(strLogo, System.Drawing.Imaging.ImageFormat.Jpeg);
				ShowLogo();
			}
			catch (Exception ex)
			{
				ExceptionWriter.WriteToLog(2001, 3002, MethodBase.GetCurrentMethod().Name, ex.Message);
			}
		}

		private void btnBrowse_Click(object sender, EventArgs e)
		{
			using (OpenFileDialog dlgOpen = new OpenFileDialog())
			{
				dlgOpen.Filter = "Images (*.jpg;*.bmp;*.gif;*.png)|*.jpg;*.bmp;*.gif;*.png";
				if (dlgOpen.ShowDialog(this) == DialogResult.OK)
					SetDealerLogo(dlgOpen.FileName);
			}
		}

		private void btnRemove_Click(object sender, EventArgs e)
		{
			TACommon.DeleteFile(TACommon.GetTADealerImagePath());
			ShowLogo();
		}
	}
}
