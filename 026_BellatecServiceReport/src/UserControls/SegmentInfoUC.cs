/*
 * A form section that edits one table of segment rows: job and component codes, work-order start
 * and end dates, and instruction text. Assigning a SegmentInfo drops the old bindings and binds
 * the controls to its SegmentInfoTable. Its CurrentSegmentChanged event moves the shared
 * BindingContext position to the matching row and refreshes the heading. Pending edits are
 * committed through that same BindingContext before rows are read, spell-checked or repositioned.
 * The two combo lists come from Preferences tables, each with an added blank row.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Data;
using System.Reflection;

using Bellatec.ServiceReport.Utility;
using Bellatec.ServiceReport.BusinessLayer;

namespace Bellatec.ServiceReport.UserControls
{
	/// <summary>
	/// Segment and operation information section.
	/// </summary>
    internal class SegmentInfoUC : BaseUserCtrl
	{
        #region Label Name for language settings
		/// <summary>
		/// Label keys passed to LanguageManager.GetCurrentLanguageLabel by SetLabelNames.
		/// </summary>
		private string LBL_JOB_CODE	= "str-JOBCODE";
		private string LBL_COMPONENT_CODE	= "str-COMPONENTCODE";
		private string LBL_WO_START_DATE = "str-WOSTARTDATE";
		private string LBL_WO_END_DATE = "str-WOENDDATE";
		private string LBL_INSTRUCTION = "str-INSTRUCTION";
		string LBL_SEGMENTINFO = "str-SEGMENTINFO";
		string LBL_OPERATIONINFO = "str-OPERATIONINFO";


		/// <summary>
		/// Defaults used in the section title until SetLabelNames replaces them with translated
		/// text.
		/// </summary>
		private string LBL_HEADING_SEGMENT			= "      Segment Information";
		private string LBL_HEADING_OPERATION		= "      Operation Information";

		/// <summary>
		/// Value compared with the result of SpellCheck.CheckSpelling, and returned by
		/// CheckSpelling, to end the spell check early.
		/// </summary>
		private int SPELL_CHECKER_CANCEL = -17;


        #endregion

        #region User Control Members
        Preferences preferences = null;
        #endregion

		private System.ComponentModel.IContainer components = null;
		private System.Windows.Forms.Label lblJobCode;
		private System.Windows.Forms.DateTimePicker dtpWOStartDate;
		private System.Windows.Forms.ComboBox cboComponentCode;
		private System.Windows.Forms.DateTimePicker dtpWOEndDate;
		private FrmCustomMultiLineTB txtInstruction;
		private System.Windows.Forms.Label lblInstruction;
		private System.Windows.Forms.Label lblWOStartDate;
		private System.Windows.Forms.Label lblWOEndDate;
		private System.Windows.Forms.Label lblComponentCode;
		private System.Windows.Forms.ComboBox cboJobCode;

		private SegmentInfo mSegmentInfo = null;
    
		/// <summary>
		/// Stored by CurrentLanguage; SetLabelNames reads LanguageManager rather than this field.
		/// </summary>
		private Language mCurrentLanguage = new Language("English", "09", "0009",true);

		public SegmentInfoUC()
		{
			InitializeComponent();
            // Preferences must be set before the combo fillers run, because they read their tables
            // from it.
            preferences = Preferences.Instance;
            AddJobCodeToCombo();
            AddComponentCodeToCombo();

		}

        private void SegmentInfoUC_Load(object sender, System.EventArgs e)
        {

            try
            {
                // Failures are logged rather than rethrown, so the control still loads with its
                // default label text.
                SetLabelNames();
            }
            catch (Exception ex)
            {
                ExceptionWriter.WriteToDBLog((int)ErrorEvent.eObject.UI_SEGMENT_INFO, (int)ErrorEvent.eMethod.READ_INF_DB, MethodBase.GetCurrentMethod().Name, ex.Message);
            }

        }

		public void SetLabelNames()
		{
            lblJobCode.Text = LanguageManager.GetCurrentLanguageLabel(LBL_JOB_CODE);
            lblComponentCode.Text = LanguageManager.GetCurrentLanguageLabel(LBL_COMPONENT_CODE);
            lblWOStartDate.Text = LanguageManager.GetCurrentLanguageLabel(LBL_WO_START_DATE);
            lblWOEndDate.Text = LanguageManager.GetCurrentLanguageLabel(LBL_WO_END_DATE);
            lblInstruction.Text = LanguageManager.GetCurrentLanguageLabel(LBL_INSTRUCTION);
            // Overwriting the heading fields means later SetSectionTitle calls use the translated
            // headings.
            LBL_HEADING_SEGMENT = LanguageManager.GetCurrentLanguageLabel(LBL_SEGMENTINFO);
            LBL_HEADING_OPERATION = LanguageManager.GetCurrentLanguageLabel(LBL_OPERATIONINFO);

            string helpPath = RegHelper.GetHelpFilePath();
            // Help is attached only when a help file path is configured, under the index keyword
            // "1200".
            if (helpPath != string.Empty)
            {
                helpProvider.HelpNamespace = RegHelper.GetHelpFilePath();
                helpProvider.SetHelpKeyword(this.grpContainer, "1200");
                helpProvider.SetHelpNavigator(this.grpContainer, HelpNavigator.Index);
                helpProvider.SetShowHelp(this.grpContainer, true);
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
				if(components != null)
					components.Dispose();
			}
			base.Dispose( disposing );
		}

	
		public SegmentInfo SegmentInfo
		{
			set
			{
				// Bindings are cleared before rebinding because adding a second binding for the
				// same property throws; passing null leaves the controls unbound.
				mSegmentInfo = value;
				ClearDataBinding();
				if (mSegmentInfo != null)
				{


					mSegmentInfo.CurrentSegmentChanged += new EventHandler(mSegmentInfo_CurrentSegmentChanged);
					SetDataBinding();	
				}
			}
			get
			{
				return mSegmentInfo;
			}
		}

		public Language CurrentLanguage
		{
			set
			{
				// The setter refreshes every label immediately, so changing the language takes
				// effect without reloading the control.
				mCurrentLanguage = value;
				SetLabelNames();
			}
			get
			{
				return mCurrentLanguage;
			}
		}

        protected override UserInterface UserInterfaceModule
        {
            get { return UserInterface.SegmentInfo; }
        }

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.lblInstruction = new System.Windows.Forms.Label();
			this.txtInstruction = new Bellatec.ServiceReport.UserControls.FrmCustomMultiLineTB();
			this.dtpWOStartDate = new System.Windows.Forms.DateTimePicker();
			this.lblJobCode = new System.Windows.Forms.Label();
			this.lblWOStartDate = new System.Windows.Forms.Label();
			this.lblWOEndDate = new System.Windows.Forms.Label();
			this.cboJobCode = new System.Windows.Forms.ComboBox();
			this.cboComponentCode = new System.Windows.Forms.ComboBox();
			this.dtpWOEndDate = new System.Windows.Forms.DateTimePicker();
			this.lblComponentCode = new System.Windows.Forms.Label();
			this.grpContainer.SuspendLayout();
			this.SuspendLayout();
			// 
			// grpContainer
			// 
			this.grpContainer.Controls.Add(this.lblComponentCode);
			this.grpContainer.Controls.Add(this.dtpWOEndDate);
			this.grpContainer.Controls.Add(this.cboComponentCode);
			this.grpContainer.Controls.Add(this.cboJobCode);
			this.grpContainer.Controls.Add(this.lblWOEndDate);
			this.grpContainer.Controls.Add(this.lblWOStartDate);
			this.grpContainer.Controls.Add(this.lblJobCode);
			this.grpContainer.Controls.Add(this.dtpWOStartDate);
			this.grpContainer.Controls.Add(this.txtInstruction);
			this.grpContainer.Controls.Add(this.lblInstruction);
			this.grpContainer.Size = new System.Drawing.Size(885, 219);
			// 
			// lblSectionTitle
			// 
			this.lblSectionTitle.Text = "      Segment Information";
			// 
			// lblInstruction
			// 
			this.lblInstruction.Location = new System.Drawing.Point(6, 129);
			this.lblInstruction.Name = "lblInstruction";
			this.lblInstruction.Size = new System.Drawing.Size(108, 28);
			this.lblInstruction.TabIndex = 5;
			this.lblInstruction.Text = "Instructions";
			this.lblInstruction.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// txtInstruction
			// 
			this.txtInstruction.AcceptsReturn = true;
			this.txtInstruction.Location = new System.Drawing.Point(120, 134);
			this.txtInstruction.MaxLength = 255;
			this.txtInstruction.Multiline = true;
			this.txtInstruction.Name = "txtInstruction";
			this.txtInstruction.Size = new System.Drawing.Size(735, 78);
			this.txtInstruction.TabIndex = 6;
			// 
			// dtpWOStartDate
			// 
			this.dtpWOStartDate.CustomFormat = "dd/mm/yyyy";
			this.dtpWOStartDate.Format = System.Windows.Forms.DateTimePickerFormat.Short;
			this.dtpWOStartDate.Location = new System.Drawing.Point(120, 97);
			this.dtpWOStartDate.Name = "dtpWOStartDate";
			this.dtpWOStartDate.Size = new System.Drawing.Size(93, 21);
			this.dtpWOStartDate.TabIndex = 4;
			this.dtpWOStartDate.Leave += new System.EventHandler(this.dtpWOStartDate_OnLeave);
			// 
			// lblJobCode
			// 
			this.lblJobCode.Location = new System.Drawing.Point(6, 21);
			this.lblJobCode.Name = "lblJobCode";
			this.lblJobCode.Size = new System.Drawing.Size(108, 28);
			this.lblJobCode.TabIndex = 12;
			this.lblJobCode.Text = "Job Code/ Description";
			this.lblJobCode.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// lblWOStartDate
			// 
			this.lblWOStartDate.Location = new System.Drawing.Point(6, 93);
			this.lblWOStartDate.Name = "lblWOStartDate";
			this.lblWOStartDate.Size = new System.Drawing.Size(108, 28);
			this.lblWOStartDate.TabIndex = 14;
			this.lblWOStartDate.Text = "Start Date";
			this.lblWOStartDate.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// lblWOEndDate
			// 
			this.lblWOEndDate.Location = new System.Drawing.Point(262, 93);
			this.lblWOEndDate.Name = "lblWOEndDate";
			this.lblWOEndDate.Size = new System.Drawing.Size(104, 28);
			this.lblWOEndDate.TabIndex = 22;
			this.lblWOEndDate.Text = "End date";
			this.lblWOEndDate.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// cboJobCode
			// 
			this.cboJobCode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboJobCode.Location = new System.Drawing.Point(120, 26);
			this.cboJobCode.Name = "cboJobCode";
			this.cboJobCode.Size = new System.Drawing.Size(422, 21);
			this.cboJobCode.TabIndex = 0;
			// 
			// cboComponentCode
			// 
			this.cboComponentCode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboComponentCode.Location = new System.Drawing.Point(120, 62);
			this.cboComponentCode.Name = "cboComponentCode";
			this.cboComponentCode.Size = new System.Drawing.Size(422, 21);
			this.cboComponentCode.TabIndex = 2;
			// 
			// dtpWOEndDate
			// 
			this.dtpWOEndDate.CustomFormat = "dd/mm/yyyy";
			this.dtpWOEndDate.Format = System.Windows.Forms.DateTimePickerFormat.Short;
			this.dtpWOEndDate.Location = new System.Drawing.Point(372, 97);
			this.dtpWOEndDate.Name = "dtpWOEndDate";
			this.dtpWOEndDate.Size = new System.Drawing.Size(80, 21);
			this.dtpWOEndDate.TabIndex = 5;
			this.dtpWOEndDate.Enter += new System.EventHandler(this.dtpWOEndDate_OnEnter);
			this.dtpWOEndDate.Leave += new System.EventHandler(this.dtpWOEndDate_OnLeave);
			// 
			// lblComponentCode
			// 
			this.lblComponentCode.Location = new System.Drawing.Point(6, 57);
			this.lblComponentCode.Name = "lblComponentCode";
			this.lblComponentCode.Size = new System.Drawing.Size(108, 28);
			this.lblComponentCode.TabIndex = 27;
			this.lblComponentCode.Text = "Component Code/ Desc";
			this.lblComponentCode.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// SegmentInfoUC
			// 
			this.Name = "SegmentInfoUC";
			this.Size = new System.Drawing.Size(885, 251);
			this.grpContainer.ResumeLayout(false);
			this.grpContainer.PerformLayout();
			this.ResumeLayout(false);

		}
		#endregion
		
		/// <summary>
		/// Refills both combos before binding SelectedValue, so the bound codes can be matched
		/// against the current lists.
		/// </summary>
		private void SetDataBinding()
		{		
			SetSectionTitle();
			DataTable lSegmentInfoTable = mSegmentInfo.SegmentInfoTable;

            AddJobCodeToCombo();
            // Combo SelectedValue maps to the code column, not to the displayed combined text.
            cboJobCode.DataBindings.Add("SelectedValue", lSegmentInfoTable, "JobCode");
            AddComponentCodeToCombo();
            cboComponentCode.DataBindings.Add("SelectedValue", lSegmentInfoTable, "ComponentCode");

			dtpWOStartDate.DataBindings.Add("Text", lSegmentInfoTable, "WOStartDate");
			dtpWOEndDate.DataBindings.Add("Text", lSegmentInfoTable, "WOEndDate");
			txtInstruction.DataBindings.Add("Text", lSegmentInfoTable, "Instruction");
		}
		private void ClearDataBinding()
		{	
            cboJobCode.DataBindings.Clear();
            cboComponentCode.DataBindings.Clear();
			dtpWOStartDate.DataBindings.Clear();
			dtpWOEndDate.DataBindings.Clear();
			txtInstruction.DataBindings.Clear();
		}

		/// <summary>
		/// Commits in-progress typing to the current row so callers see it in SegmentInfoTable.
		/// </summary>
		public void EndEdit()
		{
			if ((mSegmentInfo != null) && (mSegmentInfo.SegmentInfoTable != null))
			{
				this.BindingContext[mSegmentInfo.SegmentInfoTable].EndCurrentEdit();
			}
		}

		private void mSegmentInfo_CurrentSegmentChanged(object sender, EventArgs e)
		{
			SetSectionTitle();
			DataTable lSegmentInfoTable = mSegmentInfo.SegmentInfoTable;
			// The edit is committed before moving, so typing is saved to the old row rather than
			// lost or written to the new one.
			this.BindingContext[lSegmentInfoTable].EndCurrentEdit();
			for (int i=0; i<lSegmentInfoTable.Rows.Count; i++)
			{
				// Deleted and detached rows are skipped because reading their values throws. The
				// loop does not break, so the last match wins: with SegmentNo values "1","2","2"
				// and current "2", Position becomes 2.
				if ((lSegmentInfoTable.Rows[i].RowState != DataRowState.Deleted) && 
					(lSegmentInfoTable.Rows[i].RowState != DataRowState.Detached) &&
					(lSegmentInfoTable.Rows[i]["SegmentNo"].ToString() == mSegmentInfo.CurrentSegment))
				{
					this.BindingContext[lSegmentInfoTable].Position = i;
				}
			}
		}

		private void SegmentInfoUC_Resize(object sender, System.EventArgs e)
		{
			if ((mSegmentInfo != null) && (mSegmentInfo.SegmentInfoTable != null))
			{
				// Commits the current edit whenever the control is resized.
				this.BindingContext[mSegmentInfo.SegmentInfoTable].EndCurrentEdit();
			}
		}

		private void dtpWOEndDate_OnEnter(object sender, System.EventArgs e)
		{
			// Stops the end date from being set earlier than the start date while the end picker
			// has focus.
			dtpWOEndDate.MinDate = Convert.ToDateTime(dtpWOStartDate.Text);
		}

		private void dtpWOEndDate_OnLeave(object sender, System.EventArgs e)
		{
			// Relaxes the limit on leaving, so rebinding to a row with an earlier end date is not
			// clamped.
			dtpWOEndDate.MinDate = Convert.ToDateTime("1/1/1900");
		}

		private void dtpWOStartDate_OnLeave(object sender, System.EventArgs e)
		{
			// Overwrite the end date with the start date, if the start date is later than the end date.
			if (dtpWOEndDate.Value < dtpWOStartDate.Value)
			{
				// The end date is copied before MinDate is raised so the new minimum never exceeds
				// the current end value.
				dtpWOEndDate.Text = dtpWOStartDate.Text;
			}
			dtpWOEndDate.MinDate = Convert.ToDateTime(dtpWOStartDate.Text);
		}

		/// <summary>
		/// Shows the operation heading when an operation is current, otherwise the segment heading.
		/// Example: no operation, segment "3", description "Pump" gives the segment heading, two
		/// spaces, then "3-Pump"; with an empty description the dash is omitted.
		/// </summary>
		private void SetSectionTitle()
		{
			if (mSegmentInfo.CurrentOperation == "")
			{
                lblSectionTitle.Text = LBL_HEADING_SEGMENT + "  " + mSegmentInfo.CurrentSegment;
				if (mSegmentInfo.CurrentSegmentDesc != "")
				{
					lblSectionTitle.Text += "-" + mSegmentInfo.CurrentSegmentDesc;
				}
			}
			else
			{
                lblSectionTitle.Text = LBL_HEADING_OPERATION + "  " + mSegmentInfo.CurrentOperation;
				if (mSegmentInfo.CurrentOperationDesc != "")
				{
					lblSectionTitle.Text += "-" + mSegmentInfo.CurrentOperationDesc;
				}
			}
		}

		/// <summary>
		/// Spell-checks the Instruction column for the current segment and operation, or every row
		/// when checkAll is true. Returns the cancel value if the user cancels, otherwise 0,
		/// including after a logged exception.
		/// </summary>
		public int CheckSpelling(AxWSPELLLib.AxWSpell objAxWSpell, bool checkAll)
		{
			// Committing first ensures the text being edited in txtInstruction is included in the
			// check.
			this.BindingContext[mSegmentInfo.SegmentInfoTable].EndCurrentEdit();
			DataTable lSegmentInfoTable = mSegmentInfo.SegmentInfoTable;
			DataRow lDataRow;
			string lSpellText;

			int lResult = 0;

			try
			{
                for (int i = 0; i < lSegmentInfoTable.Rows.Count; i++)
                {
                    lDataRow = lSegmentInfoTable.Rows[i];
                    if (lDataRow.RowState != DataRowState.Deleted)
                    {

                        // --------------------------------------
                        // Only check for the current SMCS
                        // --------------------------------------
                        if (checkAll || (lDataRow["SegmentNo"].ToString() == mSegmentInfo.CurrentSegment && lDataRow["OperationNo"].ToString() == mSegmentInfo.CurrentOperation))
                        {
                            lDataRow.BeginEdit();
                            lSpellText = lDataRow["Instruction"].ToString();

                            // On cancel the row's edit is ended and the method returns at once,
                            // leaving later rows unchecked.
                            if (SpellCheck.CheckSpelling(ref lSpellText, ref objAxWSpell) == SPELL_CHECKER_CANCEL)
                            {
                                lDataRow.EndEdit();
                                return SPELL_CHECKER_CANCEL;
                            }
                            else
                            {
                                // The checked text, possibly corrected, is written back inside
                                // BeginEdit/EndEdit, so bound controls refresh once per row.
                                mSegmentInfo.SegmentInfoTable.Rows[i]["Instruction"] = lSpellText;
                                lDataRow.EndEdit();
                            }

                        }
                    }
                }                   
			}
			catch (Exception err)
			{
				ExceptionWriter.WriteToDBLog((int)ErrorEvent.eObject.UI_SEGMENT_INFO, (int)ErrorEvent.eMethod.CHECK_SPELLING, MethodBase.GetCurrentMethod().Name, err.Message);

			}
			finally
			{
			    // Runs on every exit path, including cancel, to clear any selection the checker
			    // left in the instruction box.
			    txtInstruction.Select(0,0);
			}

            return lResult;

		}

        /// <summary>
        /// Rebinds the job code list while keeping the user's choice: the current display text is
        /// remembered and reselected by exact match after the new source is attached.
        /// </summary>
        public void AddJobCodeToCombo()
        {
            try
            {
                string selectedValue = "" + cboJobCode.Text;

                System.Data.DataTable theTable = preferences.GetJobCodeTable();
                // Sorting by JobCode places the added blank row first, giving the drop-down list
                // an empty choice.
                theTable.DefaultView.Sort = "JobCode";

                if (theTable != null)
                {
                    DataRow newRow = theTable.NewRow( );
                    newRow["JobCode"] = "";
                    newRow["JobDesc"] = "";
                    newRow["JobCodeDesc"] = "";
                    theTable.Rows.Add(newRow);
            
                    cboJobCode.DataSource = theTable.DefaultView;
                    cboJobCode.ValueMember = "JobCode";
                    cboJobCode.DisplayMember = "JobCodeDesc";
                }

                // If the remembered text is not found, for example on first fill, the selection
                // chosen by the new data source is left in place.
                int idx = cboJobCode.FindStringExact(""+selectedValue);
                if (idx >= 0)
                {
                    cboJobCode.SelectedIndex = idx;
                }
            }
            catch (Exception ex)
            {
                ExceptionWriter.WriteToDBLog((int)ErrorEvent.eObject.UI_SEGMENT_INFO, (int)ErrorEvent.eMethod.UPDATE_TABLE, MethodBase.GetCurrentMethod().Name, ex.Message);
            }
        }
        /// <summary>
        /// Mirrors AddJobCodeToCombo for component codes: remembers the current text, appends a
        /// blank row, binds the sorted view, and reselects by exact display text.
        /// </summary>
        public void AddComponentCodeToCombo()
        {
            try
            {
                string selectedValue = ""+cboComponentCode.Text;

                System.Data.DataTable theTable = preferences.GetComponentCodeTable();
                theTable.DefaultView.Sort = "ComponentCode";

                if (theTable != null)
                {
                    DataRow newRow = theTable.NewRow();
                    newRow["ComponentCode"] = "";
                    newRow["ComponentDesc"] = "";
                    newRow["ComponentCodeDesc"] = "";
                    theTable.Rows.Add(newRow);

                    cboComponentCode.DataSource = theTable.DefaultView;
                    cboComponentCode.ValueMember = "ComponentCode";
                    cboComponentCode.DisplayMember = "ComponentCodeDesc";
                }

                int idx = cboComponentCode.FindStringExact("" + selectedValue);
                if (idx >= 0)
                {
                    cboComponentCode.SelectedIndex = idx;
                }
            }
            catch (Exception ex)
            {
                ExceptionWriter.WriteToDBLog((int)ErrorEvent.eObject.UI_SEGMENT_INFO, (int)ErrorEvent.eMethod.UPDATE_TABLE, MethodBase.GetCurrentMethod().Name, ex.Message);
            }
        }

	}
}
