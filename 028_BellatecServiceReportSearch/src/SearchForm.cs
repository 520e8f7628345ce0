/*
 * Collects a folder, a file type, an optional date range and text fields into a SearchCriteria,
 * and remembers the folder and file type through RegistryHelper. It then hands the criteria to a
 * BackgroundWorker whose DoWork is ProcessSearch.bgWorker_DoWork. Each progress report carries the
 * ArrayList of SearchResult found so far, and the form appends only the entries it has not yet
 * listed. Completion restores the buttons and status text. Open starts RptServer.exe from the
 * install folder named in HKLM, passing the selected result's file.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Diagnostics;
using System.IO;
using System.Windows.Forms;
using Microsoft.Win32;
using Res = Bellatec.ServiceReportSearch.Resources.ServiceReportSearch;

namespace Bellatec.ServiceReportSearch
{
	/// <summary>
	/// The search window: sets every SearchCriteria field, runs ProcessSearch on a BackgroundWorker,
	/// lists the results sorted by ListViewColumnSorter and opens the chosen report in RptServer.
	/// </summary>
	public class SearchForm : Form
	{
		TextBox txtSearchFolder, txtDealerCode, txtWorkOrder, txtEmployeeId, txtSerialNumber, txtModel, txtCustomer, txtEquipmentLocation;
		ComboBox cboFileTypes = new ComboBox();
		DateTimePicker dtpFrom = new DateTimePicker(), dtpTo = new DateTimePicker();
		ListView lvResults = new ListView();
		Label lblStatus = new Label();
		Button btnSearch, btnCancel;
		/// <summary>
		/// Used as the list's ListViewItemSorter; lvResults_ColumnClick changes its column and
		/// order and then re-sorts.
		/// </summary>
		ListViewColumnSorter lvwColumnSorter = new ListViewColumnSorter();
		/// <summary>
		/// One worker serves every search, and RunWorkerAsync throws while it is busy, so btnSearch
		/// stays disabled from start until RunWorkerCompleted.
		/// </summary>
		BackgroundWorker bgWorker = new BackgroundWorker();

		public SearchForm()
		{
			Text = Res.SRS_App_Name;
			ClientSize = new System.Drawing.Size(640, 600);
			AddLabel(Res.SRS_lblInstructions, 10, 8, 620, 60);
			AddLabel(Res.SRS_lblSearchFolder, 10, 76, 120, 20);
			txtSearchFolder = AddText("txtSearchFolder", 135, 74, 400);
			AddButton("btnBrowse", Res.SRS_btnBrowse, 545, 72, btnBrowse_Click);
			AddLabel(Res.SRS_lblFileTypes, 10, 106, 120, 20);
			cboFileTypes.SetBounds(135, 104, 400, 21);
			cboFileTypes.Name = "cboFileTypes";
			cboFileTypes.DropDownStyle = ComboBoxStyle.DropDownList;
			// Item order is part of the contract: btnSearch_Click reads index 0 as STW only, 1 as
			// both, 2 as XML only, and this index is what the registry stores.
			cboFileTypes.Items.AddRange(new object[] { AppConstants.FILE_TYPE_STW, AppConstants.FILE_TYPE_STW_XML, AppConstants.FILE_TYPE_XML });
			Controls.Add(cboFileTypes);
			AddLabel(Res.SRS_lblDateFrom, 10, 136, 120, 20);
			AddLabel(Res.SRS_lblDateTo, 330, 136, 40, 20);
			dtpFrom.Name = "dtpFrom"; dtpTo.Name = "dtpTo";
			foreach (DateTimePicker dtp in new[] { dtpFrom, dtpTo })
			{
				// Unchecked pickers leave the date range open (MinValue..MaxValue).
				dtp.ShowCheckBox = true;
				dtp.Checked = false;
				dtp.Format = DateTimePickerFormat.Short;
				Controls.Add(dtp);
			}
			dtpFrom.SetBounds(135, 134, 180, 21);
			dtpTo.SetBounds(375, 134, 160, 21);
			txtDealerCode = AddField("txtDealerCode", Res.SRS_lblDealerCode, 10, 166);
			txtWorkOrder = AddField("txtWorkOrder", Res.SRS_lblWorkOrder, 330, 166);
			txtEmployeeId = AddField("txtEmployeeId", Res.SRS_lblEmployeeId, 10, 196);
			txtSerialNumber = AddField("txtSerialNumber", Res.SRS_lblSerialNumber, 330, 196);
			txtModel = AddField("txtModel", Res.SRS_lblModel, 10, 226);
			txtCustomer = AddField("txtCustomer", Res.SRS_lblCustomer, 330, 226);
			txtEquipmentLocation = AddField("txtEquipmentLocation", Res.SRS_lblEquipmentLocation, 10, 256);
			btnSearch = AddButton("btnSearch", Res.SRS_btnSearch, 355, 290, btnSearch_Click);
			// Only requests cancellation; the search stops, and e.Cancelled is reported, only if
			// ProcessSearch checks CancellationPending.
			btnCancel = AddButton("btnCancel", Res.SRS_btnCancel, 450, 290, delegate { bgWorker.CancelAsync(); });
			btnCancel.Enabled = false;
			AddButton("btnClear", Res.SRS_btnClear, 545, 290, btnClear_Click);
			AddLabel(Res.SRS_SearchResult, 10, 322, 300, 20);
			lvResults.Name = "lvResults";
			lvResults.SetBounds(10, 344, 620, 200);
			lvResults.View = View.Details;
			lvResults.FullRowSelect = true;
			lvResults.MultiSelect = false;
			lvResults.Columns.Add(Res.SRS_FileName, 150);
			lvResults.Columns.Add(Res.SRS_FileLocation, 300);
			lvResults.Columns.Add(Res.SRS_DateModified, 150);
			lvResults.ListViewItemSorter = lvwColumnSorter;
			lvResults.ColumnClick += lvResults_ColumnClick;
			Controls.Add(lvResults);
			lblStatus.Name = "lblStatus";
			lblStatus.SetBounds(10, 560, 320, 20);
			Controls.Add(lblStatus);
			AddButton("btnOpen", Res.SRS_btnOpen, 355, 556, btnOpen_Click);
			AddButton("btnHelp", Res.SRS_btnHelp, 450, 556, btnHelp_Click);
			AddButton("btnClose", Res.SRS_btnClose, 545, 556, delegate { Close(); });

			txtSearchFolder.Text = RegistryHelper.GetSearchPath();
			int fileType = RegistryHelper.GetFileExtension();
			// A stored index outside the list falls back to the first type, e.g. a stored 5 or -1
			// with three items selects index 0.
			cboFileTypes.SelectedIndex = fileType >= 0 && fileType < cboFileTypes.Items.Count ? fileType : 0;

			// DoWork runs on a worker thread; the list and status are touched only in
			// ProgressChanged and RunWorkerCompleted, which run on the UI thread that started the
			// worker.
			ProcessSearch processSearch = new ProcessSearch();
			// Both flags are required, otherwise ReportProgress and CancelAsync throw
			// InvalidOperationException.
			bgWorker.WorkerReportsProgress = true;
			bgWorker.WorkerSupportsCancellation = true;
			bgWorker.DoWork += processSearch.bgWorker_DoWork;
			bgWorker.ProgressChanged += bgWorker_ProgressChanged;
			bgWorker.RunWorkerCompleted += bgWorker_RunWorkerCompleted;
		}

		void AddLabel(string text, int x, int y, int w, int h)
		{
			Label label = new Label();
			label.Text = text;
			label.SetBounds(x, y, w, h);
			Controls.Add(label);
		}

		TextBox AddText(string name, int x, int y, int w)
		{
			TextBox textBox = new TextBox();
			textBox.Name = name;
			textBox.SetBounds(x, y, w, 21);
			Controls.Add(textBox);
			return textBox;
		}

		/// <summary>
		/// Places the label at x and the 165-wide box 125 pixels to its right, e.g. x = 330 gives a
		/// box from 455 to 620.
		/// </summary>
		TextBox AddField(string name, string label, int x, int y)
		{
			AddLabel(label, x, y + 2, 125, 20);
			return AddText(name, x + 125, y, 165);
		}

		Button AddButton(string name, string text, int x, int y, EventHandler click)
		{
			Button button = new Button();
			button.Name = name;
			button.Text = text;
			button.SetBounds(x, y, 85, 25);
			button.Click += click;
			Controls.Add(button);
			return button;
		}

		void btnBrowse_Click(object sender, EventArgs e)
		{
			using (FolderBrowserDialog dlg = new FolderBrowserDialog())
			{
				dlg.Description = Res.SRS_MsgChooseAFolder;
				dlg.SelectedPath = txtSearchFolder.Text;
				if (dlg.ShowDialog(this) == DialogResult.OK)
					txtSearchFolder.Text = dlg.SelectedPath;
			}
		}

		void btnSearch_Click(object sender, EventArgs e)
		{
			string folder = txtSearchFolder.Text.Trim();
			if (folder.Length == 0)
			{
				MessageBox.Show(this, Res.SRS_MsgProvideFolderToSearch, Res.SRS_App_Name);
				return;
			}
			if (!Directory.Exists(folder))
			{
				MessageBox.Show(this, string.Format(Res.SRS_MsgInvalidFolder, folder), Res.SRS_App_Name);
				return;
			}
			try
			{
				// Listing the folder once checks that it can be read, so a folder without read
				// permission is refused here instead of failing inside the worker.
				Directory.GetFiles(folder);
			}
			catch (UnauthorizedAccessException)
			{
				MessageBox.Show(this, string.Format(Res.SRS_MsgAccessDenied, folder), Res.SRS_App_Name);
				return;
			}
			// Saved only after every check passes, so a rejected folder never replaces the
			// remembered one.
			RegistryHelper.SetSearchPath(folder);
			RegistryHelper.SetFileExtension(cboFileTypes.SelectedIndex);

			SearchCriteria criteria = new SearchCriteria();
			criteria.Path = folder;
			// From starts at midnight of its day; To is pushed to the last tick of its day so that
			// whole day is included, e.g. To of day D gives D 23:59:59.9999999. Unchecked pickers
			// give MinValue and MaxValue.
			criteria.StartDate = dtpFrom.Checked ? dtpFrom.Value.Date : DateTime.MinValue;
			criteria.EndDate = dtpTo.Checked ? dtpTo.Value.Date.AddDays(1).AddTicks(-1) : DateTime.MaxValue;
			criteria.DealerCode = txtDealerCode.Text;
			criteria.WorkOrder = txtWorkOrder.Text;
			criteria.EmployeeId = txtEmployeeId.Text;
			criteria.SerialNumber = txtSerialNumber.Text;
			criteria.Model = txtModel.Text;
			criteria.Customer = txtCustomer.Text;
			criteria.EquipmentLocation = txtEquipmentLocation.Text;
			// Index 0 gives STW true and XML false, 1 gives both true, 2 gives STW false and XML
			// true.
			criteria.FileTypeSTW = cboFileTypes.SelectedIndex != 2;
			criteria.FileTypeXML = cboFileTypes.SelectedIndex != 0;

			btnSearch.Enabled = false;
			btnCancel.Enabled = true;
			lblStatus.Text = Res.SRS_Searching;
			bgWorker.RunWorkerAsync(criteria);
		}

		void bgWorker_ProgressChanged(object sender, ProgressChangedEventArgs e)
		{
			ArrayList results = (ArrayList)e.UserState;
			// Percentage 0 marks the first report of a new search, so the previous results are
			// cleared.
			if (e.ProgressPercentage == 0)
				lvResults.Items.Clear();
			// The list only grows while the search runs: add what arrived since the last report.
			int count = results.Count;
			// Starts at the number of items already shown, e.g. 3 shown and 7 in results adds
			// entries 3 to 6. This relies on results only being appended.
			for (int i = lvResults.Items.Count; i < count; i++)
			{
				SearchResult sr = (SearchResult)results[i];
				ListViewItem item = new ListViewItem(new string[] { sr.FileName, sr.FilePath, sr.DateModified });
				// Tag keeps the SearchResult, so Open finds the right file whatever the sort
				// order.
				item.Tag = sr;
				lvResults.Items.Add(item);
			}
		}

		void bgWorker_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
		{
			btnSearch.Enabled = true;
			btnCancel.Enabled = false;
			lblStatus.Text = e.Cancelled ? Res.SRS_Cancelled : string.Format(Res.SRS_FoundXResults, lvResults.Items.Count);
		}

		void lvResults_ColumnClick(object sender, ColumnClickEventArgs e)
		{
			// Clicking the sorted column flips the order; a different column starts ascending.
			// Sort then reapplies the comparer.
			if (e.Column == lvwColumnSorter.SortColumn)
				lvwColumnSorter.Order = lvwColumnSorter.Order == SortOrder.Ascending ? SortOrder.Descending : SortOrder.Ascending;
			else
			{
				lvwColumnSorter.SortColumn = e.Column;
				lvwColumnSorter.Order = SortOrder.Ascending;
			}
			lvResults.Sort();
		}

		void btnClear_Click(object sender, EventArgs e)
		{
			// Clears only the criteria fields, dates and results; the folder and file type are
			// kept.
			if (MessageBox.Show(this, Res.SRS_MsgClearAllFields, Res.SRS_App_Name, MessageBoxButtons.YesNo) != DialogResult.Yes)
				return;
			foreach (TextBox textBox in new[] { txtDealerCode, txtWorkOrder, txtEmployeeId, txtSerialNumber, txtModel, txtCustomer, txtEquipmentLocation })
				textBox.Text = "";
			dtpFrom.Checked = dtpTo.Checked = false;
			lvResults.Items.Clear();
			lblStatus.Text = "";
		}

		/// <summary>The Service Report install folder (HKLM SOFTWARE\Bellatec\Service Report, Directory).</summary>
		static string ServiceReportDirectory()
		{
			using (RegistryKey key = Registry.LocalMachine.OpenSubKey(@"SOFTWARE\Bellatec\Service Report"))
				return key == null ? "" : key.GetValue("Directory", "").ToString();
		}

		void btnOpen_Click(object sender, EventArgs e)
		{
			if (lvResults.SelectedItems.Count == 0)
			{
				MessageBox.Show(this, Res.SRS_MsgNoFileSelected, Res.SRS_App_Name);
				return;
			}
			SearchResult sr = (SearchResult)lvResults.SelectedItems[0].Tag;
			// The file path is wrapped in quotes so a path with spaces arrives as one argument.
			ProcessStartInfo startInfo = new ProcessStartInfo(Path.Combine(ServiceReportDirectory(), "Executables", "RptServer.exe"), "\"" + sr.FilePathName + "\"");
			// Starts the executable directly instead of through the shell.
			startInfo.UseShellExecute = false;
			Process.Start(startInfo);
		}

		void btnHelp_Click(object sender, EventArgs e)
		{
			Help.ShowHelp(this, Path.Combine(ServiceReportDirectory(), "Help", "ServiceReportHelp_0009.chm"));
		}
	}
}
