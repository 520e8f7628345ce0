/*
 * Lets the user pick a product family, builds a two-level tree of inspection types and their
 * systems, and shows the chosen system's tests in a DataGrid. Grid edits pass from the bound
 * DataTable through its ColumnChanged event into the matching test row of TACommon.dsTA, and set
 * TAHeaderInformation's dirty flag. Tech tips for the current row come from the same data set.
 * TAHeaderInformation drives the control through its public fields, then calls
 * PopulateProductCombo and PopulateInspectionTreeView. A selection made inside
 * PopulateProductCombo does not rebuild the tree, because blnPopulating silences the change
 * handler.
 */
using System;
using System.Data;
using System.Drawing;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using DataGridCorrected;

namespace TechnicalAnalysis
{
	/// <summary>
	/// Lower part of the main window: the product family combo, the inspection tree (inspection
	/// type, then system) and the test grid of the selected system with its tech tip. Edits in the
	/// grid go straight into TACommon.dsTA, the checklist that Save writes.
	/// </summary>
	public class TAInspectionNavigationUI : System.Windows.Forms.UserControl
	{
		#region Controls
		private System.Windows.Forms.Panel pnlProduct;
		private System.Windows.Forms.Label lblProductFamily;
		public System.Windows.Forms.ComboBox cboProductTypes;
		private System.Windows.Forms.TreeView tvwInspections;
		private System.Windows.Forms.Splitter splNavigation;
		private System.Windows.Forms.DataGrid dgrTests;
		private System.Windows.Forms.Label lblSelectSystem;
		public System.Windows.Forms.RichTextBox rtbTechTip;
		#endregion

		#region State read and set by TAHeaderInformation
		/// <summary>TACommon.strNew, or TACommon.strOpen while a file is being loaded.</summary>
		public string strStatus = TACommon.strNew;
		/// <summary>
		/// Read by PopulateInspectionTreeView only while strStatus is strOpen.
		/// </summary>
		public string strFileOpenPath = "";
		/// <summary>Where a product family selection comes from (TACommon.strFromFileopen during a file load).</summary>
		public string strSelectedIndex = TACommon.strFromNew;
		/// <summary>
		/// Written only by CheckProductFamilyComboStatus.
		/// </summary>
		public bool blnCheckComboData = false;
		/// <summary>
		/// False skips the save prompt when the family changes.
		/// </summary>
		public bool blnShowMessage = true;
		/// <summary>
		/// True makes DataGrid_ValidateRowChange accept any row.
		/// </summary>
		public bool blnClosing = false;
		#endregion

		private TALanguage oTALanguage = new TALanguage();
		private TANavigation oTANavigation = new TANavigation();
		private TAProductFamily oTAProductFamily = new TAProductFamily();
		/// <summary>
		/// Table bound to the grid; ShowGrid moves the ColumnChanged handler to each new table, so
		/// only the shown table feeds the checklist.
		/// </summary>
		private DataTable dtTests = null;
		/// <summary>
		/// True only while PopulateProductCombo runs.
		/// </summary>
		private bool blnPopulating = false;

		public TAInspectionNavigationUI()
		{
			InitializeComponent();
		}

		private void InitializeComponent()
		{
			this.pnlProduct = new System.Windows.Forms.Panel();
			this.lblProductFamily = new System.Windows.Forms.Label();
			this.cboProductTypes = new System.Windows.Forms.ComboBox();
			this.tvwInspections = new System.Windows.Forms.TreeView();
			this.splNavigation = new System.Windows.Forms.Splitter();
			this.dgrTests = new System.Windows.Forms.DataGrid();
			this.lblSelectSystem = new System.Windows.Forms.Label();
			this.rtbTechTip = new System.Windows.Forms.RichTextBox();
			((System.ComponentModel.ISupportInitialize)(this.dgrTests)).BeginInit();
			this.pnlProduct.SuspendLayout();
			this.SuspendLayout();
			// pnlProduct
			this.pnlProduct.Controls.Add(this.cboProductTypes);
			this.pnlProduct.Controls.Add(this.lblProductFamily);
			this.pnlProduct.Dock = System.Windows.Forms.DockStyle.Top;
			this.pnlProduct.Height = 32;
			this.pnlProduct.Name = "pnlProduct";
			// lblProductFamily
			this.lblProductFamily.Font = new System.Drawing.Font("Arial", 9F);
			this.lblProductFamily.Location = new System.Drawing.Point(8, 8);
			this.lblProductFamily.Name = "lblProductFamily";
			this.lblProductFamily.Size = new System.Drawing.Size(160, 18);
			this.lblProductFamily.Text = "Select Product Family";
			// cboProductTypes
			this.cboProductTypes.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboProductTypes.Font = new System.Drawing.Font("Arial", 9F);
			this.cboProductTypes.Location = new System.Drawing.Point(172, 5);
			this.cboProductTypes.Name = "cboProductTypes";
			this.cboProductTypes.Size = new System.Drawing.Size(240, 23);
			this.cboProductTypes.TabIndex = 0;
			this.cboProductTypes.SelectedIndexChanged += new System.EventHandler(this.cboProductTypes_SelectedIndexChanged);
			// tvwInspections
			this.tvwInspections.Dock = System.Windows.Forms.DockStyle.Left;
			this.tvwInspections.Font = new System.Drawing.Font("Arial", 9F);
			this.tvwInspections.HideSelection = false;
			this.tvwInspections.Name = "tvwInspections";
			this.tvwInspections.Width = 220;
			this.tvwInspections.TabIndex = 1;
			this.tvwInspections.AfterSelect += new System.Windows.Forms.TreeViewEventHandler(this.tvwInspections_AfterSelect);
			// splNavigation
			this.splNavigation.Dock = System.Windows.Forms.DockStyle.Left;
			this.splNavigation.Name = "splNavigation";
			// rtbTechTip
			this.rtbTechTip.Dock = System.Windows.Forms.DockStyle.Bottom;
			this.rtbTechTip.Font = new System.Drawing.Font("Arial", 9F);
			this.rtbTechTip.Height = 100;
			this.rtbTechTip.Name = "rtbTechTip";
			this.rtbTechTip.ReadOnly = true;
			this.rtbTechTip.TabStop = false;
			// dgrTests
			this.dgrTests.CaptionVisible = false;
			this.dgrTests.DataMember = "";
			this.dgrTests.Dock = System.Windows.Forms.DockStyle.Fill;
			this.dgrTests.Font = new System.Drawing.Font("Arial", 9F);
			this.dgrTests.HeaderForeColor = System.Drawing.SystemColors.ControlText;
			this.dgrTests.Name = "dgrTests";
			this.dgrTests.TabIndex = 2;
			this.dgrTests.Visible = false;
			this.dgrTests.CurrentCellChanged += new System.EventHandler(this.dgrTests_CurrentCellChanged);
			// lblSelectSystem
			this.lblSelectSystem.Dock = System.Windows.Forms.DockStyle.Fill;
			this.lblSelectSystem.Font = new System.Drawing.Font("Arial", 9F);
			this.lblSelectSystem.Name = "lblSelectSystem";
			this.lblSelectSystem.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// TAInspectionNavigationUI
			this.Controls.Add(this.dgrTests);
			this.Controls.Add(this.lblSelectSystem);
			this.Controls.Add(this.rtbTechTip);
			this.Controls.Add(this.splNavigation);
			this.Controls.Add(this.tvwInspections);
			this.Controls.Add(this.pnlProduct);
			this.Name = "TAInspectionNavigationUI";
			this.Load += new System.EventHandler(this.TAInspectionNavigationUI_Load);
			((System.ComponentModel.ISupportInitialize)(this.dgrTests)).EndInit();
			this.pnlProduct.ResumeLayout(false);
			this.ResumeLayout(false);
		}

		private void TAInspectionNavigationUI_Load(object sender, EventArgs e)
		{
			lblProductFamily.Text = oTALanguage.RetrieveCaption(TACommonLangString.strSelectPF);
			lblSelectSystem.Text = oTALanguage.RetrieveCaption(TACommonLangString.strMsgClickInsp);
		}

		#region Product family
		/// <summary>
		/// Fills the family combo: for the configured manufacturer and a serial number the families
		/// of its prefix and range, otherwise all families. While a file loads, the file's family
		/// is selected; for a new session a single matching family is selected at once.
		/// </summary>
		public void PopulateProductCombo()
		{
			blnPopulating = true;
			try
			{
				string strSN = TAHeader.strSerialNo.Trim();
				DataTable dtFamilies;
				// With the configured manufacturer and at least three characters, the first three
				// are the prefix and the rest is parsed as a number, e.g. "ABC01234" gives "ABC"
				// and 1234, and "ABC" gives 1. A non-numeric rest throws before the combo is
				// cleared, so the old items stay.
				if (TAHeader.strCboManufacturer == TACommon.strManufacturer && strSN.Length >= 3)
					dtFamilies = oTAProductFamily.PopulateProductFamily(TAHeader.strCboManufacturer, strSN.Substring(0, 3),
						strSN.Length > 3 ? Convert.ToInt32(strSN.Substring(3)) : 1);
				else
					dtFamilies = oTAProductFamily.PopulateProductFamily();

				cboProductTypes.Items.Clear();
				if (dtFamilies != null)
					foreach (DataRow drFamily in dtFamilies.Rows)
						cboProductTypes.Items.Add(drFamily[0].ToString());

				if (strStatus == TACommon.strOpen && TACommon.dsTA != null)
				{
					// The opened file's family comes from its analysis row and is added if the
					// filtered list lacks it, so it can still be selected.
					string strFamily = TACommon.dsTA.Tables[TACommonDBString.strTblAnalysis].Rows[0][TACommonDBString.strFldPD].ToString();
					if (!cboProductTypes.Items.Contains(strFamily))
						cboProductTypes.Items.Add(strFamily);
					cboProductTypes.SelectedItem = strFamily;
				}
				else if (cboProductTypes.Items.Count == 1)
				{
					cboProductTypes.SelectedIndex = 0;
				}
			}
			catch (Exception ex)
			{
				ExceptionWriter.WriteToLog(2002, 3004, MethodBase.GetCurrentMethod().Name, ex.Message);
			}
			finally
			{
				// Reset even after a failure, so later user choices reach the change handler.
				blnPopulating = false;
			}
		}

		private void cboProductTypes_SelectedIndexChanged(object sender, EventArgs e)
		{
			// Ignores selections made by code, both during population and during a file load.
			if (blnPopulating || strSelectedIndex == TACommon.strFromFileopen)
				return;
			// With unsaved changes and prompts allowed, Yes saves through the parent
			// TAHeaderInformation; either way the tree is rebuilt from the new family.
			if (TAHeaderInformation.blnIsDirtyFlag && blnShowMessage &&
				oTALanguage.ShowMessage(TACommonLangString.strMsgSaveData, MessageBoxButtons.YesNo) == DialogResult.Yes)
			{
				TAHeaderInformation header = Parent as TAHeaderInformation;
				if (header != null) header.SaveTAFile();
			}
			PopulateInspectionTreeView();
		}

		/// <summary>Sets blnCheckComboData: a family is selected and its checklist is loaded.</summary>
		public void CheckProductFamilyComboStatus()
		{
			blnCheckComboData = cboProductTypes.SelectedIndex != -1 && TACommon.dsTA != null;
		}

		public void SetFocusToProductFamilyComboBox()
		{
			cboProductTypes.Focus();
		}
		#endregion

		#region Inspection tree
		/// <summary>
		/// Builds the checklist and the tree: from the file being opened, or for a new session from
		/// the family's authored template (AUTHXMLLocation\&lt;family&gt;.xml) merged with the
		/// database segments of the serial number.
		/// </summary>
		public void PopulateInspectionTreeView()
		{
			try
			{
				// Cleared first so an early return leaves no stale tree or grid.
				tvwInspections.Nodes.Clear();
				ShowGrid(null);
				if (cboProductTypes.SelectedIndex == -1)
					return;

				DataTable dtSystems;
				if (strStatus == TACommon.strOpen)
				{
					dtSystems = oTANavigation.GetTA(strFileOpenPath);
					// One-shot: the next family change builds from the template, not the file.
					strStatus = TACommon.strNew;
				}
				else
				{
					string strSN = TAHeader.strSerialNo.Trim();
					if (strSN == "")
					{
						oTALanguage.ShowMessage(TACommonLangString.strMsgNavigEnterSN);
						return;
					}
					string strFamily = cboProductTypes.SelectedItem.ToString();
					// e.g. family F gives strAuthoredXMLLocation, a separator, then F plus
					// strXMLExt.
					string strTemplate = TACommon.strAuthoredXMLLocation + Path.DirectorySeparatorChar + strFamily + TACommon.strXMLExt;
					dtSystems = oTANavigation.GetTA(strTemplate, strFamily, TAHeader.strCboManufacturer, strSN);
					// A freshly built checklist starts with no unsaved changes.
					TAHeaderInformation.blnIsDirtyFlag = false;
					TAHeaderInformation.blnIsRefreshed = true;
				}
				if (dtSystems == null)
					return;

				// Rows are grouped by type: the first row of a type creates its node, tagged with
				// that row's inspection ID, and every row adds a system child tagged with its
				// system ID. For example, rows (TA1,S1), (TA2,S2), (TA1,S3) give TA1 with S1 and
				// S3, and TA2 with S2.
				foreach (DataRow drSystem in dtSystems.Rows)
				{
					string strType = drSystem[TACommonDBString.strColType].ToString();
					TreeNode tnInspection = null;
					foreach (TreeNode tn in tvwInspections.Nodes)
						if (tn.Text == strType) tnInspection = tn;
					if (tnInspection == null)
					{
						tnInspection = tvwInspections.Nodes.Add(strType);
						tnInspection.Tag = drSystem[TACommonDBString.strInspectionID].ToString();
					}
					TreeNode tnSystem = tnInspection.Nodes.Add(drSystem[TACommonDBString.strColname].ToString());
					tnSystem.Tag = drSystem[TACommonDBString.strColSysID].ToString();
				}
				tvwInspections.ExpandAll();
			}
			catch (Exception ex)
			{
				ExceptionWriter.WriteToLog(2002, 3006, MethodBase.GetCurrentMethod().Name, ex.Message);
			}
		}

		private void tvwInspections_AfterSelect(object sender, TreeViewEventArgs e)
		{
			try
			{
				// Commits a pending cell edit of the previous system before the grid is rebound.
				BeforeSave();
				// Inspection-type nodes have no tests of their own, so the grid is hidden.
				if (e.Node.Parent == null)
				{
					ShowGrid(null);
					return;
				}
				TAInspection oTAInspection = new TAInspection();
				// The tags hold the IDs stored as strings when the tree was built.
				DataTable dtSelected = oTAInspection.GetTests(int.Parse(e.Node.Parent.Tag.ToString()), int.Parse(e.Node.Tag.ToString()),
					cboProductTypes.Text, TAHeader.strSerialNo, e.Node.Parent.Text, e.Node.Text);
				ShowGrid(dtSelected);
			}
			catch (Exception ex)
			{
				ExceptionWriter.WriteToLog(2002, 3006, MethodBase.GetCurrentMethod().Name, ex.Message);
			}
		}
		#endregion

		#region Test grid
		private void ShowGrid(DataTable dtSelected)
		{
			// Detaching first keeps the handler from being attached twice to a table that is shown
			// again.
			if (dtTests != null)
				dtTests.ColumnChanged -= new DataColumnChangeEventHandler(dtTests_ColumnChanged);
			dtTests = dtSelected;
			rtbTechTip.Clear();
			dgrTests.TableStyles.Clear();
			if (dtTests == null)
			{
				dgrTests.DataSource = null;
				dgrTests.Visible = false;
				lblSelectSystem.Visible = true;
				return;
			}
			// Hides the grid's new-row line, so tests cannot be added from the grid.
			dtTests.DefaultView.AllowNew = false;
			dtTests.ColumnChanged += new DataColumnChangeEventHandler(dtTests_ColumnChanged);
			dgrTests.TableStyles.Add(CreateTableStyle(dtTests));
			dgrTests.DataSource = dtTests;
			lblSelectSystem.Visible = false;
			dgrTests.Visible = true;
			ShowTechTip();
		}

		private DataGridTableStyle CreateTableStyle(DataTable dtSelected)
		{
			DataGridTableStyle style = new DataGridTableStyle();
			// The DataGrid applies this style only when MappingName equals the bound table's name.
			style.MappingName = dtSelected.TableName;

			// The status column is a combo; StatusChanged writes the picked value into the row.
			DataGridComboBoxColumn colStatus = new DataGridComboBoxColumn(new ComboValueChanged(StatusChanged));
			colStatus.ColumnComboBox.Items.AddRange(new object[] { TACommon.strAction, TACommon.strMonitor,
				TACommon.strNormal, TACommon.strResolved, TACommon.strBlank });
			AddColumn(style, colStatus, TACommonDBString.strColStatus, TACommonLangString.strStatus, 80, false);
			AddColumn(style, new DataGridTextBoxColumn(), TACommonDBString.strColDesc, TACommonLangString.strDesc, 220, true);
			// Tables with a units column get the measurement columns; others show only status,
			// description, comments and repair.
			if (dtSelected.Columns.Contains(TACommonDBString.strColUnits))
			{
				AddColumn(style, new DataGridTextBoxColumn(), TACommonDBString.strColUnitsType, TACommonDBString.strColType, 70, false);
				AddColumn(style, new DataGridTextBoxColumn(), TACommonDBString.strColUnits, TACommonLangString.strUnits, 60, false);
				AddColumn(style, new FormattingDataGridTextBoxColumn(), TACommonDBString.strColObservation, TACommonLangString.strObserv, 80, false);
				AddColumn(style, new FormattingDataGridTextBoxColumn(), TACommonDBString.strColSpecification, TACommonLangString.strSpecified, 80, false);
				AddColumn(style, new FormattingDataGridTextBoxColumn(), TACommonDBString.strColPlusTol, TACommonLangString.strPlusTol, 80, false);
				AddColumn(style, new FormattingDataGridTextBoxColumn(), TACommonDBString.strColMinusTol, TACommonLangString.strNegTol, 80, false);
			}
			AddColumn(style, new DataGridTextBoxColumn(), TACommonDBString.strColComments, TACommonLangString.strComments, 180, false);
			AddColumn(style, new DataGridTextBoxColumn(), TACommonDBString.strColRepairRec, TACommonLangString.strRR, 180, false);
			return style;
		}

		private void AddColumn(DataGridTableStyle style, DataGridTextBoxColumn column, string strMapping, string strCaptionID, int intWidth, bool blnReadOnly)
		{
			column.MappingName = strMapping;
			column.HeaderText = oTALanguage.RetrieveCaption(strCaptionID);
			column.Width = intWidth;
			column.ReadOnly = blnReadOnly;
			column.NullText = "";
			// Numeric measurement columns share the TA2 display format.
			if (column is FormattingDataGridTextBoxColumn)
				column.Format = TACommon.strTA2ColsFormat;
			style.GridColumnStyles.Add(column);
		}

		/// <summary>Status picked in the grid's combo for a row.</summary>
		private void StatusChanged(int intRowNum, string strValue)
		{
			// The row number is a position in the DefaultView; positions past its end are ignored.
			if (dtTests != null && intRowNum < dtTests.DefaultView.Count)
				dtTests.DefaultView[intRowNum][TACommonDBString.strColStatus] = strValue;
		}

		/// <summary>Copies an edited cell into the matching test row of the checklist.</summary>
		private void dtTests_ColumnChanged(object sender, DataColumnChangeEventArgs e)
		{
			try
			{
				DataTable dtChecklistTests = TACommon.dsTA.Tables[TACommonDBString.strTblTest2];
				// The test is found by its ID; columns the checklist lacks are skipped.
				DataRow[] drTest = dtChecklistTests.Select(TACommonDBString.strTestTD2 + e.Row[TACommonDBString.strColID]);
				if (drTest.Length == 0 || !dtChecklistTests.Columns.Contains(e.Column.ColumnName))
					return;
				string strValue = Convert.ToString(e.ProposedValue);
				// Values are compared as strings, so the dirty flag is set only on a real change;
				// a null value becomes "".
				if (drTest[0][e.Column.ColumnName].ToString() != strValue)
				{
					drTest[0][e.Column.ColumnName] = strValue;
					TAHeaderInformation.blnIsDirtyFlag = true;
				}
			}
			catch (Exception ex)
			{
				ExceptionWriter.WriteToLog(2002, 3006, MethodBase.GetCurrentMethod().Name, ex.Message);
			}
		}

		private void dgrTests_CurrentCellChanged(object sender, EventArgs e)
		{
			ShowTechTip();
		}

		/// <summary>Shows the tech tip and SIS references of the current test.</summary>
		private void ShowTechTip()
		{
			rtbTechTip.Clear();
			if (dtTests == null || dtTests.DefaultView.Count == 0)
				return;
			DataTable dtTechTip = TACommon.dsTA.Tables[TACommonDBString.strFldTechTip];
			if (dtTechTip == null)
				return;
			// Tip rows are matched by the same test-ID filter as the checklist rows.
			DataRow[] drTip = dtTechTip.Select(TACommonDBString.strTestTD2 + CurrentTest()[TACommonDBString.strColID]);
			if (drTip.Length == 0)
				return;
			// Joins the tip, search criteria and manual sections under their headings; a missing
			// column gives an empty section.
			rtbTechTip.Text = TACommon.strTATechTipsNL + TipText(drTip[0], TACommonXMLString.strXMLParaTag)
				+ TACommon.strSISSearchCritNL + TipText(drTip[0], TACommonXMLString.strXMLSISSCTag)
				+ TACommon.strSISSearchManLN + TipText(drTip[0], TACommonXMLString.strXMLSISSMTag);
		}

		/// <summary>Row of the grid's current cell (the first or last when outside).</summary>
		private DataRowView CurrentTest()
		{
			// Clamps the row, e.g. -1 gives 0, and 7 with five rows gives 4.
			return dtTests.DefaultView[Math.Min(Math.Max(dgrTests.CurrentRowIndex, 0), dtTests.DefaultView.Count - 1)];
		}

		private static string TipText(DataRow drTip, string strColumn)
		{
			return drTip.Table.Columns.Contains(strColumn) ? drTip[strColumn].ToString() : "";
		}

		/// <summary>Ends the edit of the current grid cell so its value reaches the checklist.</summary>
		public void BeforeSave()
		{
			// EndCurrentEdit pushes the cell's pending value into dtTests, raising ColumnChanged,
			// which copies it into the checklist.
			if (dtTests != null && dgrTests.DataSource != null)
				BindingContext[dgrTests.DataSource].EndCurrentEdit();
		}

		/// <summary>
		/// Commits the current row and checks it: a TA2 row with an observation needs its units.
		/// Returns false (after the message, when asked) for a row that may not be left.
		/// </summary>
		public bool DataGrid_ValidateRowChange(bool blnShowMsg)
		{
			if (blnClosing || dtTests == null || dtTests.DefaultView.Count == 0)
				return true;
			BeforeSave();
			// Only tables with a units column are checked; the others always pass.
			if (!dtTests.Columns.Contains(TACommonDBString.strColUnits))
				return true;
			DataRowView drvRow = CurrentTest();
			string strObservation = drvRow[TACommonDBString.strColObservation].ToString();
			// A non-empty, non-zero observation needs units, e.g. "2.5" with blank units fails,
			// while "0" passes.
			if (strObservation != "" && Convert.ToDecimal(strObservation) != 0 && drvRow[TACommonDBString.strColUnits].ToString().Trim() == "")
			{
				if (blnShowMsg)
					oTALanguage.ShowMessage("A Unit value must be specified for numeric values for TA2 inspection.");
				return false;
			}
			return true;
		}
		#endregion
	}
}
