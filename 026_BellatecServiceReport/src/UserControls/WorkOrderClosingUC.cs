/*
 * Shows six drop-downs on a work order closing, each offering a localized Yes, No or No Answer
 * choice, and binds each one's selected value to a column of the closing record's table. Loading
 * the control runs SetLabelNames. SetLabelNames localizes the labels, sets up help, drops the
 * bindings, gives each combo a fresh localized list and rebinds if a closing record is present.
 * Assigning WorkOrderClosing rebinds, and assigning CurrentLanguage runs the same
 * relabel-and-rebind sequence again. EndEdit commits pending selections into the bound table.
 */
using System;
using System.ComponentModel;
using System.Data;
using System.Data.SqlClient;
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;
using AxWSPELLLib;
using Bellatec.ServiceReport.BusinessLayer;
using Bellatec.ServiceReport.Utility;

namespace Bellatec.ServiceReport.UserControls
{
	/// <summary>
	/// Summary description for WorkOrderClosingUC.
	/// </summary>
	internal class WorkOrderClosingUC : BaseUserCtrl
	{
		#region constants
		/// <summary>
		/// Keys passed to LanguageManager to fetch the label texts in the current language.
		/// </summary>
		private const string LBL_JOB_COMPLETED = "str-JOBCOMPLETED";
		private const string LBL_PARTS_STOCKED = "str-PARTSSTOCKED";
		private const string LBL_REMAN = "str-REMAN";
		private const string LBL_WARRANTY = "str-WARRANTY";			
		private const string LBL_TOOLS = "str-TOOLS";	
		private const string LBL_SIMS = "str-SIMS";	
		private const string LBL_SECTION = "str-WORKORDERCLOSE";

		private const string LBL_YES = "str-YES";	
		private const string LBL_NO = "str-NO";
		private const string LBL_NO_ANSWER = "str-NOANSWER";
		#endregion

		#region  Instance variables
		private System.Windows.Forms.Label lblIsJobCompleted;
		private System.Windows.Forms.Label lblsPartRestocked;
		private System.Windows.Forms.Label lblIsRemanReturned;
		private System.Windows.Forms.Label lblIsWarrantyReturned;
		private System.Windows.Forms.Label lblIsToolsReturned;
		private System.Windows.Forms.Label lblIsSIMSEntered;
		private System.Windows.Forms.ComboBox cboIsToolsReturned;

		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components = null;
		private System.Windows.Forms.ComboBox cboIsJobCompleted;
		private System.Windows.Forms.ComboBox cboIsPartsRestocked;
		private System.Windows.Forms.ComboBox cboIsRemanCoreReturned;
		private System.Windows.Forms.ComboBox cboIsPartsReturned;
		private System.Windows.Forms.ComboBox cboIsSimsEntered;	
		/// <summary>
		/// Source of all bindings; while null, the combos show their lists but are bound to
		/// nothing.
		/// </summary>
		private WorkOrderClosing mWOClosing;
		/// <summary>
		/// Setting CurrentLanguage replaces this and relabels the control; the label lookups
		/// themselves go through LanguageManager.
		/// </summary>
		private Language mCurrentLanguage = new Language("English", "09", "0009", true);
		#endregion

		#region public methods
		public WorkOrderClosingUC()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();			
		}

		public void SetLabelNames()
		{
			lblIsJobCompleted.Text = LanguageManager.GetCurrentLanguageLabel(LBL_JOB_COMPLETED);
			lblsPartRestocked.Text = LanguageManager.GetCurrentLanguageLabel(LBL_PARTS_STOCKED);
			lblIsRemanReturned.Text = LanguageManager.GetCurrentLanguageLabel(LBL_REMAN);
			lblIsWarrantyReturned.Text = LanguageManager.GetCurrentLanguageLabel(LBL_WARRANTY);
			lblIsToolsReturned.Text = LanguageManager.GetCurrentLanguageLabel(LBL_TOOLS);
			lblIsSIMSEntered.Text = LanguageManager.GetCurrentLanguageLabel(LBL_SIMS);
			lblSectionTitle.Text = LanguageManager.GetCurrentLanguageLabel(LBL_SECTION);	

			// help
			string hlpPath = RegHelper.GetHelpFilePath();
			// Help is wired only when a non-empty help file path is found; otherwise the control
			// keeps no help settings.
			if(hlpPath != string.Empty)
			{
				helpProvider.HelpNamespace = RegHelper.GetHelpFilePath();
				helpProvider.SetHelpKeyword(grpContainer, "1200");			
				helpProvider.SetHelpNavigator(grpContainer, HelpNavigator.Index);
				helpProvider.SetShowHelp(grpContainer, true);
				helpProvider.SetShowHelp(this, true);
			}

			// Bindings are dropped before each combo's list is replaced and restored afterwards,
			// so the bound values are read again against the new localized items.
			ClearDataBinding();
			SetComboDataSource(cboIsJobCompleted);
			SetComboDataSource(cboIsPartsRestocked);
			SetComboDataSource(cboIsRemanCoreReturned);
			SetComboDataSource(cboIsPartsReturned);
			SetComboDataSource(cboIsSimsEntered);
			SetComboDataSource(cboIsToolsReturned);
			if(mWOClosing != null)
			{
				SetDataBinding();
			}
		}
		#endregion

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		/// <summary>
		/// Failures are logged and not rethrown, so the control still appears, keeping whatever
		/// labels were already set.
		/// </summary>
		private void WorkOrderClosingUC_Load(object sender, System.EventArgs e)
		{
			try
			{
				SetLabelNames();	
			}
			catch(Exception ex)
			{
				ExceptionWriter.WriteToDBLog(2015, 3008,
					MethodInfo.GetCurrentMethod().Name,ex.Message);		
			}
		}

		#region Properties

		public WorkOrderClosing WorkOrderClosing
		{
			get
			{
				return mWOClosing;
			}
			set
			{
				mWOClosing = value;
				// Old bindings must go first, or a second assignment would add another binding on
				// the same SelectedValue property.
				ClearDataBinding();
				if(mWOClosing != null)
				{
					SetDataBinding();
				}
			}
		}

		public Language CurrentLanguage
		{
			get
			{
				return mCurrentLanguage;
			}
			set
			{
				mCurrentLanguage = value;
				SetLabelNames();
			}
		}
		#region Implementation - Template Methods
		protected override UserInterface UserInterfaceModule
		{
			get
			{
				return UserInterface.WorkOrderClosing;
			}
		}
		#endregion
		#endregion

		#region Component Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.lblIsJobCompleted = new System.Windows.Forms.Label();
			this.lblsPartRestocked = new System.Windows.Forms.Label();
			this.lblIsRemanReturned = new System.Windows.Forms.Label();
			this.lblIsWarrantyReturned = new System.Windows.Forms.Label();
			this.lblIsToolsReturned = new System.Windows.Forms.Label();
			this.lblIsSIMSEntered = new System.Windows.Forms.Label();
			this.cboIsJobCompleted = new System.Windows.Forms.ComboBox();
			this.cboIsPartsRestocked = new System.Windows.Forms.ComboBox();
			this.cboIsRemanCoreReturned = new System.Windows.Forms.ComboBox();
			this.cboIsPartsReturned = new System.Windows.Forms.ComboBox();
			this.cboIsToolsReturned = new System.Windows.Forms.ComboBox();
			this.cboIsSimsEntered = new System.Windows.Forms.ComboBox();
			this.grpContainer.SuspendLayout();
			// 
			// grpContainer
			// 
			this.grpContainer.Controls.Add(this.cboIsSimsEntered);
			this.grpContainer.Controls.Add(this.cboIsToolsReturned);
			this.grpContainer.Controls.Add(this.cboIsPartsReturned);
			this.grpContainer.Controls.Add(this.cboIsRemanCoreReturned);
			this.grpContainer.Controls.Add(this.cboIsPartsRestocked);
			this.grpContainer.Controls.Add(this.cboIsJobCompleted);
			this.grpContainer.Controls.Add(this.lblIsSIMSEntered);
			this.grpContainer.Controls.Add(this.lblIsToolsReturned);
			this.grpContainer.Controls.Add(this.lblIsWarrantyReturned);
			this.grpContainer.Controls.Add(this.lblIsRemanReturned);
			this.grpContainer.Controls.Add(this.lblsPartRestocked);
			this.grpContainer.Controls.Add(this.lblIsJobCompleted);
			this.grpContainer.Name = "grpContainer";
			this.grpContainer.Size = new System.Drawing.Size(885, 152);
			// 
			// lblSectionTitle
			// 
			this.lblSectionTitle.Name = "lblSectionTitle";
			this.lblSectionTitle.Text = "      Work Order Closing";
			// 
			// lblIsJobCompleted
			// 
			this.lblIsJobCompleted.Location = new System.Drawing.Point(8, 24);
			this.lblIsJobCompleted.Name = "lblIsJobCompleted";
			this.lblIsJobCompleted.Size = new System.Drawing.Size(211, 28);
			this.lblIsJobCompleted.TabIndex = 0;
			this.lblIsJobCompleted.Text = "Is the job completed?";
			this.lblIsJobCompleted.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// lblsPartRestocked
			// 
			this.lblsPartRestocked.Location = new System.Drawing.Point(8, 68);
			this.lblsPartRestocked.Name = "lblsPartRestocked";
			this.lblsPartRestocked.Size = new System.Drawing.Size(211, 28);
			this.lblsPartRestocked.TabIndex = 1;
			this.lblsPartRestocked.Text = "Are the parts being restocked?";
			this.lblsPartRestocked.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// lblIsRemanReturned
			// 
			this.lblIsRemanReturned.Location = new System.Drawing.Point(8, 112);
			this.lblIsRemanReturned.Name = "lblIsRemanReturned";
			this.lblIsRemanReturned.Size = new System.Drawing.Size(211, 28);
			this.lblIsRemanReturned.TabIndex = 2;
			this.lblIsRemanReturned.Text = "Is the reman core being returned?";
			this.lblIsRemanReturned.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// lblIsWarrantyReturned
			// 
			this.lblIsWarrantyReturned.Location = new System.Drawing.Point(312, 24);
			this.lblIsWarrantyReturned.Name = "lblIsWarrantyReturned";
			this.lblIsWarrantyReturned.Size = new System.Drawing.Size(224, 28);
			this.lblIsWarrantyReturned.TabIndex = 3;
			this.lblIsWarrantyReturned.Text = "Are the warranty parts being returned?";
			this.lblIsWarrantyReturned.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// lblIsToolsReturned
			// 
			this.lblIsToolsReturned.Location = new System.Drawing.Point(312, 68);
			this.lblIsToolsReturned.Name = "lblIsToolsReturned";
			this.lblIsToolsReturned.Size = new System.Drawing.Size(224, 28);
			this.lblIsToolsReturned.TabIndex = 4;
			this.lblIsToolsReturned.Text = "Are the tools being returned?";
			this.lblIsToolsReturned.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// lblIsSIMSEntered
			// 
			this.lblIsSIMSEntered.Location = new System.Drawing.Point(312, 112);
			this.lblIsSIMSEntered.Name = "lblIsSIMSEntered";
			this.lblIsSIMSEntered.Size = new System.Drawing.Size(224, 28);
			this.lblIsSIMSEntered.TabIndex = 5;
			this.lblIsSIMSEntered.Text = "Has the information been entered in SIMS?";
			this.lblIsSIMSEntered.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// cboIsJobCompleted
			// 
			this.cboIsJobCompleted.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboIsJobCompleted.Location = new System.Drawing.Point(226, 26);
			this.cboIsJobCompleted.Name = "cboIsJobCompleted";
			this.cboIsJobCompleted.Size = new System.Drawing.Size(80, 21);
			this.cboIsJobCompleted.TabIndex = 6;
			// 
			// cboIsPartsRestocked
			// 
			this.cboIsPartsRestocked.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboIsPartsRestocked.Location = new System.Drawing.Point(226, 70);
			this.cboIsPartsRestocked.Name = "cboIsPartsRestocked";
			this.cboIsPartsRestocked.Size = new System.Drawing.Size(80, 21);
			this.cboIsPartsRestocked.TabIndex = 7;
			// 
			// cboIsRemanCoreReturned
			// 
			this.cboIsRemanCoreReturned.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboIsRemanCoreReturned.Location = new System.Drawing.Point(226, 114);
			this.cboIsRemanCoreReturned.Name = "cboIsRemanCoreReturned";
			this.cboIsRemanCoreReturned.Size = new System.Drawing.Size(80, 21);
			this.cboIsRemanCoreReturned.TabIndex = 8;
			// 
			// cboIsPartsReturned
			// 
			this.cboIsPartsReturned.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboIsPartsReturned.Location = new System.Drawing.Point(544, 26);
			this.cboIsPartsReturned.Name = "cboIsPartsReturned";
			this.cboIsPartsReturned.Size = new System.Drawing.Size(80, 21);
			this.cboIsPartsReturned.TabIndex = 9;
			// 
			// cboIsToolsReturned
			// 
			this.cboIsToolsReturned.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboIsToolsReturned.Location = new System.Drawing.Point(544, 70);
			this.cboIsToolsReturned.Name = "cboIsToolsReturned";
			this.cboIsToolsReturned.Size = new System.Drawing.Size(80, 21);
			this.cboIsToolsReturned.TabIndex = 10;
			// 
			// cboIsSimsEntered
			// 
			this.cboIsSimsEntered.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboIsSimsEntered.Location = new System.Drawing.Point(544, 114);
			this.cboIsSimsEntered.Name = "cboIsSimsEntered";
			this.cboIsSimsEntered.Size = new System.Drawing.Size(80, 21);
			this.cboIsSimsEntered.TabIndex = 11;
			// 
			// WorkOrderClosingUC
			// 
			this.Name = "WorkOrderClosingUC";
			this.Size = new System.Drawing.Size(885, 184);
			this.Load += new System.EventHandler(this.WorkOrderClosingUC_Load);
			this.grpContainer.ResumeLayout(false);

		}
		#endregion

		#region private methods
		private void SetDataBinding()
		{
			// Each combo's SelectedValue follows one column of the table's current row. The stored
			// values are the strings "Yes", "No" or "No Answer".
			DataTable partsBeingReturnedTable = mWOClosing.WorkOrderClosingTable;

			cboIsJobCompleted.DataBindings.Add(new Binding("SelectedValue", partsBeingReturnedTable, "JobCompleted"));
			cboIsToolsReturned.DataBindings.Add(new Binding("SelectedValue", partsBeingReturnedTable, "ToolsReturned"));
			cboIsSimsEntered.DataBindings.Add(new Binding("SelectedValue", partsBeingReturnedTable, "SIMSUpdated"));

			cboIsRemanCoreReturned.DataBindings.Add(new Binding("SelectedValue", partsBeingReturnedTable, "RemanReturned"));
			cboIsPartsReturned.DataBindings.Add(new Binding("SelectedValue", partsBeingReturnedTable, "WarantyPartsReturned"));
			cboIsPartsRestocked.DataBindings.Add(new Binding("SelectedValue", partsBeingReturnedTable, "PartsRestocked"));
		}	
	
		private void ClearDataBinding()
		{
			cboIsJobCompleted.DataBindings.Clear();
			cboIsToolsReturned.DataBindings.Clear();
			cboIsSimsEntered.DataBindings.Clear();

			cboIsPartsReturned.DataBindings.Clear();
			cboIsRemanCoreReturned.DataBindings.Clear();
			cboIsPartsRestocked.DataBindings.Clear();
		}	

		public void EndEdit()
		{
			if(mWOClosing != null && mWOClosing.WorkOrderClosingTable != null)
			{
				// Pushes the pending combo selections into the current row of the table, so a
				// choice not yet validated by leaving the combo is still written.
				BindingContext[mWOClosing.WorkOrderClosingTable].EndCurrentEdit();
			}
		}
		
		/// <summary>
		/// Builds three pairs whose display text is localized and whose values stay fixed. For
		/// example, after a language change the first item shows another word but still stores
		/// "Yes".
		/// </summary>
		private NameValueList CreateYesNoList()
		{
			NameValueList customerPartylist = new NameValueList();

			customerPartylist.Add(new NameValuePair(LanguageManager.GetCurrentLanguageLabel(LBL_YES), "Yes"));

			customerPartylist.Add(new NameValuePair(LanguageManager.GetCurrentLanguageLabel(LBL_NO), "No"));

			customerPartylist.Add(new NameValuePair(LanguageManager.GetCurrentLanguageLabel(LBL_NO_ANSWER), "No Answer"));

			return customerPartylist;
		}

		private void SetComboDataSource(ComboBox cboYesNo)
		{
			// Each combo gets its own list instance. If the combos shared one list under the same
			// binding context, choosing in one combo would move the selection in all of them.
			cboYesNo.DataSource = CreateYesNoList();
			cboYesNo.DisplayMember = "Name";
			// The values are the strings "Yes", "No", "No Answer"
			cboYesNo.ValueMember = "Value";
			cboYesNo.SelectedValue = 0;
		}
		#endregion 
		public void CheckSpelling(AxWSPELLLib.AxWSpell objAxWSpell)
		{
		}
	}
}
