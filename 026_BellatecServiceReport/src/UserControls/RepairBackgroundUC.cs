/*
 * A WinForms user control that shows four multi-line text boxes for a repair record's background
 * text and binds them to the columns of a DataTable exposed by a RepairBackground object.
 * Assigning the RepairBackground property rebinds the boxes and subscribes to its segment change
 * event, and the event handler moves the shared binding position to the row for the new segment.
 * Label and section texts come from LanguageManager on Load and whenever CurrentLanguage is set.
 * CheckSpelling runs an external spell checker over the bound columns and writes the corrected
 * text back into the table rows.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Data;
using AxWSPELLLib;
using Bellatec.ServiceReport.BusinessLayer;
using Bellatec.ServiceReport.Utility;
using System.Reflection;

namespace Bellatec.ServiceReport.UserControls
{
	/// <summary>
	/// Summary description for RepairBackground.
	/// </summary>
	internal class RepairBackgroundUC : UserControls.BaseUserCtrl
	{
		private System.Windows.Forms.Label lblCustComplaint;
		private FrmCustomMultiLineTB txtCustomerComplaint;
		private System.Windows.Forms.Label lblCauseOFFailure;
		private FrmCustomMultiLineTB txtCauseOfFailure;
		private System.Windows.Forms.Label lblResultantDamage;
		private FrmCustomMultiLineTB txtResultantDamage;
		private FrmCustomMultiLineTB txtRepairProcessComments;

		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components;
		private System.Windows.Forms.Label lblRepairProcComments;

		/// <summary>
		/// Resource keys passed to LanguageManager.GetCurrentLanguageLabel in SetLabelNames; the
		/// designer texts are only defaults until then.
		/// </summary>
		private string LBL_CUST_COMPLAINT = "str-CUSTOMERCOMPLAINT";
		private string LBL_CAUSE_OF_FAILURE = "str-FAILURECAUSE";
		private string LBL_RESULTANT_DAMAGE = "str-DAMAGE";
		private string LBL_REPAIR_PROC_COMMENTS = "str-REPAIRCOMMENTS";
		private string LBL_SECTION = "str-REPAIR";
		#region Spell Checker
		/// <summary>
		/// Compared against each SpellCheck.CheckSpelling result, and returned unchanged by
		/// CheckSpelling so callers can detect a cancel.
		/// </summary>
		private int SPELL_CHECKER_CANCEL = -17;
		#endregion
		/// <summary>
		/// Source of the bound DataTable; null until the RepairBackground property is assigned, and
		/// EndEdit and Resize check for that.
		/// </summary>
		private RepairBackground mRepairBackground;
		private Language mCurrentLanguage = new Language("English","09","0009",true);
		public RepairBackgroundUC()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();

		}

		/// <summary>
		/// Failures while setting labels are written to the database log and not rethrown, so the
		/// control still loads with its designer texts.
		/// </summary>
		private void RepairBackgroundUC_Load(object sender, System.EventArgs e)
		{
			try
			{
				SetLabelNames();
			}
			catch (Exception ex)
			{
				ExceptionWriter.WriteToDBLog(2011, 3008, MethodInfo.GetCurrentMethod().Name, ex.Message);
			}
		}

		/// <summary>
		/// The help provider is set up only when the registry gives a non-empty help path;
		/// otherwise help stays unset for the control.
		/// </summary>
		public void SetLabelNames()
		{
			lblCustComplaint.Text = LanguageManager.GetCurrentLanguageLabel(LBL_CUST_COMPLAINT);
			lblCauseOFFailure.Text = LanguageManager.GetCurrentLanguageLabel(LBL_CAUSE_OF_FAILURE);
			lblResultantDamage.Text = LanguageManager.GetCurrentLanguageLabel(LBL_RESULTANT_DAMAGE);
			lblRepairProcComments.Text = LanguageManager.GetCurrentLanguageLabel(LBL_REPAIR_PROC_COMMENTS);
			lblSectionTitle.Text = LanguageManager.GetCurrentLanguageLabel(LBL_SECTION);

			// Setting help namespace path from registry
			if(Bellatec.ServiceReport.Utility.RegHelper.GetHelpFilePath() != string.Empty) 
			{
				helpProvider.HelpNamespace = Bellatec.ServiceReport.Utility.RegHelper.GetHelpFilePath();
				helpProvider.SetHelpKeyword(this.grpContainer, "1200");
				helpProvider.SetHelpNavigator(this.grpContainer, HelpNavigator.Index);
				helpProvider.SetShowHelp(this.grpContainer, true);
				// Show help on all included controls
				helpProvider.SetShowHelp(this, true);
			}
		}

		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		public RepairBackground RepairBackground
		{
			get {return mRepairBackground;}
			set
			{
				mRepairBackground = value;
				// Bindings are cleared before rebinding because DataBindings.Add throws when the
				// Text property is already bound, and so that a null value leaves the boxes
				// unbound.
				ClearDataBinding();
				if (mRepairBackground != null)
				{
					mRepairBackground.CurrentSegmentChanged += new EventHandler(mRepairBackground_CurrentSegmentChanged);
					SetDataBinding();
				}
			}
		}

		protected override UserControls.UserInterface UserInterfaceModule
		{
			get
			{
				return UserControls.UserInterface.RepairBackground;
			}
		}

		public Language CurrentLanguage
		{
			get{return mCurrentLanguage;}
			// The stored value is not passed to SetLabelNames, which reads its texts through
			// LanguageManager.
			set
			{
				mCurrentLanguage = value;
				SetLabelNames();
			}
		}

		#region Component Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.lblCustComplaint = new System.Windows.Forms.Label();
			this.txtCustomerComplaint = new Bellatec.ServiceReport.UserControls.FrmCustomMultiLineTB();
			this.lblCauseOFFailure = new System.Windows.Forms.Label();
			this.txtCauseOfFailure = new Bellatec.ServiceReport.UserControls.FrmCustomMultiLineTB();
			this.lblResultantDamage = new System.Windows.Forms.Label();
			this.txtResultantDamage = new Bellatec.ServiceReport.UserControls.FrmCustomMultiLineTB();
			this.lblRepairProcComments = new System.Windows.Forms.Label();
			this.txtRepairProcessComments = new Bellatec.ServiceReport.UserControls.FrmCustomMultiLineTB();
			this.grpContainer.SuspendLayout();
			// 
			// grpContainer
			// 
			this.grpContainer.Controls.Add(this.txtRepairProcessComments);
			this.grpContainer.Controls.Add(this.lblRepairProcComments);
			this.grpContainer.Controls.Add(this.txtResultantDamage);
			this.grpContainer.Controls.Add(this.lblResultantDamage);
			this.grpContainer.Controls.Add(this.txtCauseOfFailure);
			this.grpContainer.Controls.Add(this.lblCauseOFFailure);
			this.grpContainer.Controls.Add(this.txtCustomerComplaint);
			this.grpContainer.Controls.Add(this.lblCustComplaint);
			this.grpContainer.Name = "grpContainer";
			this.grpContainer.Size = new System.Drawing.Size(885, 440);
			// 
			// lblSectionTitle
			// 
			this.lblSectionTitle.Name = "lblSectionTitle";
			this.lblSectionTitle.Text = "      Repair Background";
			// 
			// lblCustComplaint
			// 
			this.lblCustComplaint.Location = new System.Drawing.Point(8, 16);
			this.lblCustComplaint.Name = "lblCustComplaint";
			this.lblCustComplaint.Size = new System.Drawing.Size(112, 55);
			this.lblCustComplaint.TabIndex = 0;
			this.lblCustComplaint.Text = "Customer Complaint";
			this.lblCustComplaint.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// txtCustomerComplaint
			// 
			this.txtCustomerComplaint.AcceptsReturn = true;
			this.txtCustomerComplaint.Location = new System.Drawing.Point(120, 16);
			this.txtCustomerComplaint.MaxLength = 64000;
			this.txtCustomerComplaint.Multiline = true;
			this.txtCustomerComplaint.Name = "txtCustomerComplaint";
			this.txtCustomerComplaint.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
			this.txtCustomerComplaint.Size = new System.Drawing.Size(735, 104);
			this.txtCustomerComplaint.TabIndex = 1;
			this.txtCustomerComplaint.Text = "";
			// 
			// lblCauseOFFailure
			// 
			this.lblCauseOFFailure.Location = new System.Drawing.Point(8, 120);
			this.lblCauseOFFailure.Name = "lblCauseOFFailure";
			this.lblCauseOFFailure.Size = new System.Drawing.Size(112, 55);
			this.lblCauseOFFailure.TabIndex = 2;
			this.lblCauseOFFailure.Text = "Cause of Failure";
			this.lblCauseOFFailure.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// txtCauseOfFailure
			// 
			this.txtCauseOfFailure.AcceptsReturn = true;
			this.txtCauseOfFailure.Location = new System.Drawing.Point(120, 120);
			this.txtCauseOfFailure.MaxLength = 64000;
			this.txtCauseOfFailure.Multiline = true;
			this.txtCauseOfFailure.Name = "txtCauseOfFailure";
			this.txtCauseOfFailure.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
			this.txtCauseOfFailure.Size = new System.Drawing.Size(735, 104);
			this.txtCauseOfFailure.TabIndex = 3;
			this.txtCauseOfFailure.Text = "";
			// 
			// lblResultantDamage
			// 
			this.lblResultantDamage.Location = new System.Drawing.Point(8, 224);
			this.lblResultantDamage.Name = "lblResultantDamage";
			this.lblResultantDamage.Size = new System.Drawing.Size(112, 55);
			this.lblResultantDamage.TabIndex = 4;
			this.lblResultantDamage.Text = "Resultant Damage";
			this.lblResultantDamage.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// txtResultantDamage
			// 
			this.txtResultantDamage.AcceptsReturn = true;
			this.txtResultantDamage.Location = new System.Drawing.Point(120, 224);
			this.txtResultantDamage.MaxLength = 64000;
			this.txtResultantDamage.Multiline = true;
			this.txtResultantDamage.Name = "txtResultantDamage";
			this.txtResultantDamage.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
			this.txtResultantDamage.Size = new System.Drawing.Size(735, 104);
			this.txtResultantDamage.TabIndex = 5;
			this.txtResultantDamage.Text = "";
			// 
			// lblRepairProcComments
			// 
			this.lblRepairProcComments.Location = new System.Drawing.Point(8, 328);
			this.lblRepairProcComments.Name = "lblRepairProcComments";
			this.lblRepairProcComments.Size = new System.Drawing.Size(112, 104);
			this.lblRepairProcComments.TabIndex = 6;
			this.lblRepairProcComments.Text = "Repair Process Comments";
			this.lblRepairProcComments.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// txtRepairProcessComments
			// 
			this.txtRepairProcessComments.AcceptsReturn = true;
			this.txtRepairProcessComments.Location = new System.Drawing.Point(120, 328);
			this.txtRepairProcessComments.MaxLength = 64000;
			this.txtRepairProcessComments.Multiline = true;
			this.txtRepairProcessComments.Name = "txtRepairProcessComments";
			this.txtRepairProcessComments.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
			this.txtRepairProcessComments.Size = new System.Drawing.Size(735, 104);
			this.txtRepairProcessComments.TabIndex = 7;
			this.txtRepairProcessComments.Text = "";
			// 
			// RepairBackgroundUC
			// 
			this.Name = "RepairBackgroundUC";
			this.Size = new System.Drawing.Size(885, 472);
			this.Resize += new System.EventHandler(this.RepairBackgroundUC_Resize);
			this.Load += new System.EventHandler(this.RepairBackgroundUC_Load);
			this.grpContainer.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// All four boxes bind to the same table, so they share one BindingContext entry and show
		/// the same row when its Position changes.
		/// </summary>
		private void SetDataBinding()
		{
			DataTable dtblDependent = mRepairBackground.RepairBackgroundTable;
			txtCustomerComplaint.DataBindings.Add("Text", dtblDependent, "CustomerComplaint");
			txtCauseOfFailure.DataBindings.Add("Text", dtblDependent, "CauseOfFailure");
			txtResultantDamage.DataBindings.Add("Text", dtblDependent, "ResultantDamage");
			txtRepairProcessComments.DataBindings.Add("Text", dtblDependent, "RepairProcessComments");
		}

		private void ClearDataBinding()
		{
			txtCustomerComplaint.DataBindings.Clear();
			txtCauseOfFailure.DataBindings.Clear();
			txtResultantDamage.DataBindings.Clear();
			txtRepairProcessComments.DataBindings.Clear();
		}

		/// <summary>
		/// Commits text still being typed in a box into the current row; call it before reading or
		/// saving the table.
		/// </summary>
		public void EndEdit()
		{
			if (mRepairBackground != null && mRepairBackground.RepairBackgroundTable != null)
			{
				BindingContext[mRepairBackground.RepairBackgroundTable].EndCurrentEdit();
			}
		}

		/// <summary>
		/// The pending edit is committed first so typed text lands in the row being left. The loop
		/// skips deleted and detached rows and keeps the last row whose SegmentNo matches: for
		/// SegmentNo values "1", "2", "2" and CurrentSegment "2", Position ends at 2. With no
		/// match, Position is unchanged.
		/// </summary>
		private void mRepairBackground_CurrentSegmentChanged(object sender, EventArgs e)
		{
			DataTable dtblRepairBackground = mRepairBackground.RepairBackgroundTable;
			BindingContext[dtblRepairBackground].EndCurrentEdit();
			for (int rowIndex = 0; rowIndex < dtblRepairBackground.Rows.Count; rowIndex ++)
			{
				if (dtblRepairBackground.Rows[rowIndex].RowState != DataRowState.Deleted &&
					dtblRepairBackground.Rows[rowIndex].RowState != DataRowState.Detached && 
					dtblRepairBackground.Rows[rowIndex]["SegmentNo"].ToString() == mRepairBackground.CurrentSegment)
				{
					BindingContext[dtblRepairBackground].Position = rowIndex;
				}
			}
		}

		/// <summary>
		/// Resizing commits any pending edit, in the same way as EndEdit.
		/// </summary>
		private void RepairBackgroundUC_Resize(object sender, EventArgs e)
		{
			if (mRepairBackground != null && mRepairBackground.RepairBackgroundTable != null)
			{
				BindingContext[mRepairBackground.RepairBackgroundTable].EndCurrentEdit();
			}
		}

		#region Spell Checker
		/// <summary>
		/// Requires RepairBackground to be set, since this first line runs outside the try. Each
		/// non-deleted row is checked when checkAll is true; otherwise only rows matching both the
		/// current segment and operation. The four columns are checked in order, and a cancel
		/// returns at once, so fields checked earlier in that row keep their corrections. On
		/// completion or a logged exception the result is writeBackFlag, which stays 0.
		/// </summary>
		public int CheckSpelling(AxWSPELLLib.AxWSpell objAxWSpell, bool checkAll)
		{
			BindingContext[mRepairBackground.RepairBackgroundTable].EndCurrentEdit();
			DataTable dtbl = mRepairBackground.RepairBackgroundTable;
			DataRow currentRow;
			String spellCheckString;
			int writeBackFlag = 0;

			try
			{
				for (int row = 0; row < dtbl.Rows.Count; row ++)
				{
					currentRow = dtbl.Rows[row];
					if (currentRow.RowState != DataRowState.Deleted)
					{
						if (checkAll ||
							(currentRow["SegmentNo"].ToString() == mRepairBackground.CurrentSegment 
							&& currentRow["OperationNo"].ToString() == mRepairBackground.CurrentOperation))
						{
							// BeginEdit groups the four writes to this row until the matching
							// EndEdit, including on the cancel paths.
							currentRow.BeginEdit();
							spellCheckString = currentRow["CustomerComplaint"].ToString();
							if (SpellCheck.CheckSpelling(ref spellCheckString, ref objAxWSpell) == SPELL_CHECKER_CANCEL )
							{
								currentRow.EndEdit();
								return SPELL_CHECKER_CANCEL;
							}
							mRepairBackground.RepairBackgroundTable.Rows[row]["CustomerComplaint"] = spellCheckString;

							spellCheckString = currentRow["CauseOfFailure"].ToString();
							if (SpellCheck.CheckSpelling(ref spellCheckString, ref objAxWSpell) == SPELL_CHECKER_CANCEL )
							{
								currentRow.EndEdit();
								return SPELL_CHECKER_CANCEL;
							}
							mRepairBackground.RepairBackgroundTable.Rows[row]["CauseOfFailure"] = spellCheckString;

							spellCheckString = currentRow["ResultantDamage"].ToString();
							if (SpellCheck.CheckSpelling(ref spellCheckString, ref objAxWSpell) == SPELL_CHECKER_CANCEL )
							{
								currentRow.EndEdit();
								return SPELL_CHECKER_CANCEL;
							}
							mRepairBackground.RepairBackgroundTable.Rows[row]["ResultantDamage"] = spellCheckString;

							spellCheckString = currentRow["RepairProcessComments"].ToString();
							if (SpellCheck.CheckSpelling(ref spellCheckString, ref objAxWSpell) == SPELL_CHECKER_CANCEL )
							{
								currentRow.EndEdit();
								return SPELL_CHECKER_CANCEL;
							}
							mRepairBackground.RepairBackgroundTable.Rows[row]["RepairProcessComments"] = spellCheckString;
							currentRow.EndEdit();
						}
					}
				}
			}
			catch( Exception ex) 
			{
				ExceptionWriter.WriteToDBLog(2011, 3008, MethodInfo.GetCurrentMethod().Name, ex.Message);
			}
				// Restoring the cursor position after spell check
			finally
			{
				// Runs on every exit, including a cancel return, and moves each box's caret to the
				// start with no selection.
				txtResultantDamage.Select(0,0);
				txtCauseOfFailure.Select(0,0);
				txtCustomerComplaint.Select(0,0);
				txtRepairProcessComments.Select(0,0);
			}
			return writeBackFlag;
		}
		#endregion

	}
}
