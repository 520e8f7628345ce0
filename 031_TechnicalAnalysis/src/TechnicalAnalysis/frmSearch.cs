/*
 * Search dialog that scans a folder and all of its subfolders for .ta, .tat and TACommon.strXMLExt
 * files. It keeps the files whose last-write day falls within the chosen range and whose text
 * contains the search words, ignoring case. Each hit shows its name and folder and carries its
 * full path in the item's Tag. Picking a hit stores that path in TACommon.searchFile, which the
 * constructor clears to null, and closes the dialog with OK, so a caller sees a path only after a
 * pick.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Reflection;
using System.Windows.Forms;

namespace TechnicalAnalysis
{
	/// <summary>
	/// Finds TA files (*.ta, *.tat, *.xml) under a folder that contain a word and, optionally, were
	/// modified between two dates. The file picked from the list is left in TACommon.searchFile
	/// for the main window to open.
	/// </summary>
	public class frmSearch : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Label lblText;
		private System.Windows.Forms.TextBox txtText;
		private System.Windows.Forms.Label lblFolder;
		private System.Windows.Forms.TextBox txtFolder;
		private System.Windows.Forms.Button btnBrowse;
		private System.Windows.Forms.CheckBox chkDateModified;
		private System.Windows.Forms.DateTimePicker dtpFrom;
		private System.Windows.Forms.DateTimePicker dtpTo;
		private System.Windows.Forms.Button btnSearch;
		private System.Windows.Forms.Button btnClear;
		private System.Windows.Forms.Button btnClose;
		private System.Windows.Forms.ListView lvResults;
		private TALanguage oTALanguage = new TALanguage();

		public frmSearch()
		{
			InitializeComponent();
			TACommon.searchFile = null;
		}

		private void InitializeComponent()
		{
			this.lblText = new System.Windows.Forms.Label();
			this.txtText = new System.Windows.Forms.TextBox();
			this.lblFolder = new System.Windows.Forms.Label();
			this.txtFolder = new System.Windows.Forms.TextBox();
			this.btnBrowse = new System.Windows.Forms.Button();
			this.chkDateModified = new System.Windows.Forms.CheckBox();
			this.dtpFrom = new System.Windows.Forms.DateTimePicker();
			this.dtpTo = new System.Windows.Forms.DateTimePicker();
			this.btnSearch = new System.Windows.Forms.Button();
			this.btnClear = new System.Windows.Forms.Button();
			this.btnClose = new System.Windows.Forms.Button();
			this.lvResults = new System.Windows.Forms.ListView();
			this.SuspendLayout();
			this.lblText.Location = new System.Drawing.Point(12, 14);
			this.lblText.Size = new System.Drawing.Size(120, 20);
			this.txtText.Location = new System.Drawing.Point(140, 12);
			this.txtText.Size = new System.Drawing.Size(300, 20);
			this.txtText.Name = "txtText";
			this.lblFolder.Location = new System.Drawing.Point(12, 42);
			this.lblFolder.Size = new System.Drawing.Size(120, 20);
			this.txtFolder.Location = new System.Drawing.Point(140, 40);
			this.txtFolder.Size = new System.Drawing.Size(300, 20);
			this.txtFolder.Name = "txtFolder";
			this.btnBrowse.Location = new System.Drawing.Point(448, 38);
			this.btnBrowse.Click += new System.EventHandler(this.btnBrowse_Click);
			this.chkDateModified.Location = new System.Drawing.Point(12, 70);
			this.chkDateModified.Size = new System.Drawing.Size(124, 20);
			this.dtpFrom.Format = System.Windows.Forms.DateTimePickerFormat.Short;
			this.dtpFrom.Location = new System.Drawing.Point(140, 68);
			this.dtpFrom.Size = new System.Drawing.Size(140, 20);
			this.dtpTo.Format = System.Windows.Forms.DateTimePickerFormat.Short;
			this.dtpTo.Location = new System.Drawing.Point(300, 68);
			this.dtpTo.Size = new System.Drawing.Size(140, 20);
			this.btnSearch.Location = new System.Drawing.Point(448, 10);
			this.btnSearch.Click += new System.EventHandler(this.btnSearch_Click);
			this.btnClear.Location = new System.Drawing.Point(448, 66);
			this.btnClear.Click += new System.EventHandler(this.btnClear_Click);
			this.lvResults.Location = new System.Drawing.Point(12, 100);
			this.lvResults.Size = new System.Drawing.Size(512, 200);
			this.lvResults.View = System.Windows.Forms.View.Details;
			this.lvResults.FullRowSelect = true;
			this.lvResults.MultiSelect = false;
			this.lvResults.Columns.Add("File Name", 180);
			this.lvResults.Columns.Add("File Location", 320);
			this.lvResults.DoubleClick += new System.EventHandler(this.lvResults_DoubleClick);
			this.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnClose.Location = new System.Drawing.Point(448, 308);
			this.CancelButton = this.btnClose;
			this.AcceptButton = this.btnSearch;
			this.ClientSize = new System.Drawing.Size(536, 340);
			this.Controls.AddRange(new System.Windows.Forms.Control[] { this.lblText, this.txtText, this.lblFolder, this.txtFolder,
				this.btnBrowse, this.chkDateModified, this.dtpFrom, this.dtpTo, this.btnSearch, this.btnClear, this.lvResults, this.btnClose });
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "frmSearch";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Load += new System.EventHandler(this.frmSearch_Load);
			this.ResumeLayout(false);
		}

		private void frmSearch_Load(object sender, EventArgs e)
		{
			this.Text = oTALanguage.RetrieveCaption(TACommonLangString.strSearchTAInspRpt);
			lblText.Text = oTALanguage.RetrieveCaption(TACommonLangString.strSearchAny);
			lblFolder.Text = oTALanguage.RetrieveCaption(TACommonLangString.strSearchIn);
			btnBrowse.Text = oTALanguage.RetrieveCaption(TACommonLangString.strBrowse);
			chkDateModified.Text = oTALanguage.RetrieveCaption(TACommonLangString.strDateModified);
			btnSearch.Text = oTALanguage.RetrieveCaption(TACommonLangString.strSearch);
			btnClear.Text = oTALanguage.RetrieveCaption(TACommonLangString.strClear);
			btnClose.Text = oTALanguage.RetrieveCaption(TACommonLangString.strClose);
			lvResults.Columns[0].Text = oTALanguage.RetrieveCaption(TACommonLangString.strFN);
			lvResults.Columns[1].Text = oTALanguage.RetrieveCaption(TACommonLangString.strFLoc);
			// Starts in the folder saved under strRegKeyXMLLoc, or in TACommon.strConfigPath when
			// no such setting exists.
			txtFolder.Text = TACommon.settings.GetSetting(TACommon.strRegKeyXMLLoc, TACommon.strConfigPath);
		}

		private void btnBrowse_Click(object sender, EventArgs e)
		{
			using (FolderBrowserDialog dlgFolder = new FolderBrowserDialog())
			{
				dlgFolder.Description = oTALanguage.RetrieveCaption(TACommonLangString.strChooseDir);
				dlgFolder.SelectedPath = txtFolder.Text;
				if (dlgFolder.ShowDialog(this) == DialogResult.OK)
					txtFolder.Text = dlgFolder.SelectedPath;
			}
		}

		private void btnSearch_Click(object sender, EventArgs e)
		{
			// Requires either search words or the date filter, because without one every TA file
			// under the folder would be listed.
			if (txtText.Text.Trim() == "" && !chkDateModified.Checked)
			{
				oTALanguage.ShowMessage(TACommonLangString.strMsgEnterCriteria);
				return;
			}
			if (!Directory.Exists(txtFolder.Text))
			{
				oTALanguage.ShowMessage(TACommonLangString.strMsgInvalidPath);
				return;
			}
			// Only the date parts are passed, so both ends of the range count as whole days and a
			// range ending on a given day still keeps files written late that day.
			Search(txtFolder.Text, txtText.Text.Trim(), chkDateModified.Checked ? (DateTime?)dtpFrom.Value.Date : null,
				chkDateModified.Checked ? (DateTime?)dtpTo.Value.Date : null);
			if (lvResults.Items.Count == 0)
				oTALanguage.ShowMessage(TACommonLangString.strMsgNoFF);
		}

		/// <summary>Lists the TA files under strFolder holding strText and modified within the dates.</summary>
		public int Search(string strFolder, string strText, DateTime? dtFrom, DateTime? dtTo)
		{
			lvResults.Items.Clear();
			try
			{
				foreach (string strFile in Directory.GetFiles(strFolder, "*.*", SearchOption.AllDirectories))
				{
					string strExt = Path.GetExtension(strFile).ToLower();
					if (strExt != ".ta" && strExt != ".tat" && strExt != TACommon.strXMLExt)
						continue;
					// Compared by day alone to match the day-only bounds. A null bound leaves that
					// side of the range open.
					DateTime dtModified = File.GetLastWriteTime(strFile).Date;
					if ((dtFrom.HasValue && dtModified < dtFrom.Value) || (dtTo.HasValue && dtModified > dtTo.Value))
						continue;
					// The text test comes last because it reads the whole file, and an empty
					// strText skips it.
					if (strText != "" && File.ReadAllText(strFile).IndexOf(strText, StringComparison.OrdinalIgnoreCase) < 0)
						continue;
					ListViewItem item = lvResults.Items.Add(Path.GetFileName(strFile));
					item.SubItems.Add(Path.GetDirectoryName(strFile));
					item.Tag = strFile;
				}
			}
			catch (Exception ex)
			{
				// An error while listing or reading a file ends the whole scan and is only logged.
				// Hits added before the error stay in the list and in the returned count.
				ExceptionWriter.WriteToLog(2001, 3002, MethodBase.GetCurrentMethod().Name, ex.Message);
			}
			return lvResults.Items.Count;
		}

		/// <summary>Picks the result in row intIndex as the file to open and closes the window.</summary>
		public void OpenResult(int intIndex)
		{
			// Tag holds the full path set in Search, so the caller does not need to rebuild it
			// from the two shown columns.
			TACommon.searchFile = lvResults.Items[intIndex].Tag.ToString();
			this.DialogResult = DialogResult.OK;
			this.Close();
		}

		private void lvResults_DoubleClick(object sender, EventArgs e)
		{
			if (lvResults.SelectedIndices.Count > 0)
				OpenResult(lvResults.SelectedIndices[0]);
		}

		private void btnClear_Click(object sender, EventArgs e)
		{
			txtText.Text = "";
			chkDateModified.Checked = false;
			// Clear keeps the folder and the picked dates, so the next search starts from the same
			// place.
			lvResults.Items.Clear();
		}
	}
}
