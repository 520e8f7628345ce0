/*
 * Shows the miscellaneous cost rows of a business-layer MiscCosts object in a grid and lets the
 * user add, delete and copy rows and spell-check their descriptions. Assigning the MiscCosts
 * property clears the old binding and, for a non-null value, routes MiscCostTable through a
 * BindingSource into the grid and feeds ChargeCodesTable to the charge code combo column. While a
 * cell is edited, per-column key and validation handlers are attached to the grid's editing
 * control, and a typed charge code is added to the lookup table before the cell commits. Labels
 * and header texts come from LanguageManager on Load and again whenever CurrentLanguage changes. A
 * ComboBox subclass at the end drops key-up window messages.
 */
using System;
using System.Data;
using System.Windows.Forms;
using System.Collections.Generic;
using Bellatec.ServiceReport.Forms;
using Bellatec.ServiceReport.Utility;
using Bellatec.ServiceReport.BusinessLayer;

namespace Bellatec.ServiceReport.UserControls
{
	/// <summary>
	/// container for miscellaneous costs UI
	/// </summary>
	internal class MiscCostsUC : BaseUserCtrl
	{
		#region Constants
		/// <summary>
		/// Keys looked up through LanguageManager.GetCurrentLanguageLabel, not display text; the
		/// buttons' designer captions are replaced by these on Load.
		/// </summary>
		private const string LBL_NEW            = "str-NEW";
		private const string LBL_DELETE	        = "str-DELETE";
		private const string LBL_COPY           = "str-COPY";
        private const string LBL_SECTION        = "str-MISCCOST";
        private const string COL_EMP_ID         = "str-EMPLOYEEID";
        private const string COL_EXP_DATE       = "str-DATE";
        private const string COL_CHARGE_CODE    = "str-CHARGECODE";
        private const string COL_QTY            = "str-QTY";
        private const string COL_DESC           = "str-DESCRIPTION";
        private const string COL_COST           = "str-COST";
        private const string COL_COMMENTS       = "str-COMMENTS";
        private const string LBL_ARE_YOU_SURE   = "str-AREYOUSURE";
        private const string ERR_MSG_ADDNEWROW  = "str-10300";
        private const string ERR_MSG_INVALIDNUM = "str-10600";
        /// <summary>
        /// Passed to MsgBox.Show as the yes/no confirmation shown before a row is deleted.
        /// </summary>
        private const string ERR_MSG_AREYOUSURE = "str-10201";
        private const string ERR_MSG_VALIDNUM   = "str-10600";
        private const string ERR_MSG_POSITIVENUM= "str-10501";
        /// <summary>
        /// Value SpellCheck.CheckSpelling returns when the user cancels; CheckSpelling below
        /// compares against it and passes it back to its caller unchanged.
        /// </summary>
        private const int SPELL_CHECKER_CANCEL    = -17; 
        #endregion
        #region Class Attributes
        /// <summary>
        /// Sits between MiscCostTable and the grid; its AllowNew is kept false except while New or
        /// Copy adds a row, so rows are only created through those buttons.
        /// </summary>
        private BindingSource bindingSource = new BindingSource();
        /// <summary>
        /// Null until the MiscCosts property is set; the button, validation and spell-check
        /// handlers read it without a null check.
        /// </summary>
        private Bellatec.ServiceReport.BusinessLayer.MiscCosts mMiscCosts;
        private FrmCustomButton btnNew;
        private FrmCustomButton btnDelete;
        private FrmCustomButton btnCopy;
        private DataGridViewCustom dgvMiscCosts;
		/// <summary>
		/// Starting language; the CurrentLanguage setter compares incoming values against it with
		/// Equals.
		/// </summary>
		private Language mCurrentLanguage = new Language("English", "09", "0009", true);
        private DataGridViewTextBoxColumn gtcEmployeeID;
        private CalendarColumn gtcExpenseDate;
        private DataGridViewComboBoxColumn gccChargeCode;
        private DataGridViewTextBoxColumn gtcQuantity;
        private DataGridViewTextBoxColumn gtcDescription;
        private DataGridViewTextBoxColumn gtcCost;
        private DataGridViewTextBoxColumn gtcComments;
        private System.ComponentModel.IContainer components;
        #endregion
        #region Dispose
		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing && components != null )
			{
				components.Dispose();
			}
			base.Dispose( disposing );
		}
		#endregion
        #region Component Designer generated code
        /// <summary>
        /// Required method for Designer support
        /// </summary>
        private void InitializeComponent()
        {
            this.gtcEmployeeID = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.gtcExpenseDate = new CalendarColumn();
            this.gccChargeCode = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.gtcQuantity = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.gtcDescription = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.gtcCost = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.gtcComments = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.components = new System.ComponentModel.Container();
            this.dgvMiscCosts = new DataGridViewCustom();
            this.btnNew = new FrmCustomButton();
            this.btnDelete = new FrmCustomButton();
            this.btnCopy = new FrmCustomButton();
            this.grpContainer.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvMiscCosts)).BeginInit();
            this.SuspendLayout();
            // 
            // grpContainer
            // 
            this.grpContainer.Controls.Add(this.btnCopy);
            this.grpContainer.Controls.Add(this.btnDelete);
            this.grpContainer.Controls.Add(this.btnNew);
            this.grpContainer.Controls.Add(this.dgvMiscCosts);
            this.grpContainer.Name = "grpContainer";
            this.grpContainer.Size = new System.Drawing.Size(885, 220);
            // 
            // lblSectionTitle
            // 
            this.lblSectionTitle.Text = "      Miscellaneous Costs";
            // 
            // dgvMiscCosts
            // 
            this.dgvMiscCosts.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnKeystrokeOrF2;
            this.dgvMiscCosts.Location = new System.Drawing.Point(10, 24);
            this.dgvMiscCosts.MultiSelect = false;
            this.dgvMiscCosts.AutoGenerateColumns = false;
            this.dgvMiscCosts.Name = "dgvMiscCosts";
            this.dgvMiscCosts.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.RowHeaderSelect;
            this.dgvMiscCosts.Size = new System.Drawing.Size(845, 150);
            this.dgvMiscCosts.TabIndex = 1;
            this.dgvMiscCosts.ColumnHeadersDefaultCellStyle.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
            this.dgvMiscCosts.EditingControlShowing += new System.Windows.Forms.DataGridViewEditingControlShowingEventHandler(this.dgvMiscCosts_EditingControlShowing);
            this.dgvMiscCosts.CellValidating += new System.Windows.Forms.DataGridViewCellValidatingEventHandler(this.dgvMiscCosts_CellValidating);
            this.dgvMiscCosts.DataError += new System.Windows.Forms.DataGridViewDataErrorEventHandler(this.dgvMiscCosts_DataError);
            this.dgvMiscCosts.CellValidated += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvMiscCosts_CellValidated);
            this.dgvMiscCosts.CellLeave += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvMiscCosts_CellLeave);
            this.dgvMiscCosts.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
                this.gtcEmployeeID,
                this.gtcExpenseDate,
                this.gccChargeCode,
                this.gtcQuantity,
                this.gtcDescription,
                this.gtcCost,
                this.gtcComments});
            this.dgvMiscCosts.AllowUserToDeleteRows = false;
            // 
            // gtcEmployeeID
            // 
            this.gtcEmployeeID.DataPropertyName = "EmployeeID";
            this.gtcEmployeeID.Width = 75;
            this.gtcEmployeeID.MaxInputLength = 50;
            // 
            // gtcExpenseDate
            // 
            this.gtcExpenseDate.DataPropertyName = "ExpenseDate";
            this.gtcExpenseDate.Width = 75;
            // 
            // gccChargeCode
            // 
            this.gccChargeCode.DataPropertyName = "ChargeCode";
            this.gccChargeCode.Width = 100;
            // 
            // gtcQuantity
            // 
            this.gtcQuantity.DataPropertyName = "Quantity";
            this.gtcQuantity.Width = 50;
            this.gtcQuantity.MaxInputLength = 9;
            // 
            // gtcDescription
            // 
            this.gtcDescription.DataPropertyName = "Description";
            this.gtcDescription.Width = 184;
            this.gtcDescription.MaxInputLength = 255;
            // 
            // gtcCost
            // 
            this.gtcCost.DataPropertyName = "Cost";
            this.gtcCost.Width = 65;
            this.gtcCost.MaxInputLength = 20;
            // 
            // gtcComments
            // 
            this.gtcComments.DataPropertyName = "Comments";
            this.gtcComments.Width = 237;
            this.gtcComments.MaxInputLength = 255;
            // 
            // btnNew
            // 
            this.btnNew.BackColor = System.Drawing.SystemColors.Control;
            this.btnNew.Location = new System.Drawing.Point(354, 184);
            this.btnNew.Name = "btnNew";
            this.btnNew.Size = new System.Drawing.Size(75, 23);
            this.btnNew.TabIndex = 2;
            this.btnNew.Text = "New";
            this.btnNew.UseVisualStyleBackColor = false;
            this.btnNew.Click += new System.EventHandler(this.btnNew_Click);
            // 
            // btnDelete
            // 
            this.btnDelete.BackColor = System.Drawing.SystemColors.Control;
            this.btnDelete.Location = new System.Drawing.Point(454, 184);
            this.btnDelete.Name = "btnDelete";
            this.btnDelete.Size = new System.Drawing.Size(75, 23);
            this.btnDelete.TabIndex = 3;
            this.btnDelete.Text = "Delete";
            this.btnDelete.UseVisualStyleBackColor = false;
            this.btnDelete.Click += new System.EventHandler(this.btnDelete_Click);
            // 
            // btnCopy
            // 
            this.btnCopy.BackColor = System.Drawing.SystemColors.Control;
            this.btnCopy.Location = new System.Drawing.Point(554, 184);
            this.btnCopy.Name = "btnCopy";
            this.btnCopy.Size = new System.Drawing.Size(75, 23);
            this.btnCopy.TabIndex = 4;
            this.btnCopy.Text = "Copy";
            this.btnCopy.UseVisualStyleBackColor = false;
            this.btnCopy.Click += new System.EventHandler(this.btnCopy_Click);
            // 
            // MiscCostsUC
            // 
            this.Name = "MiscCostsUC";
            this.Size = new System.Drawing.Size(885, 252);
            this.Load += new System.EventHandler(this.MiscCostsUC_Load);
            this.grpContainer.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dgvMiscCosts)).EndInit();
            this.ResumeLayout(false);
        }
        #endregion
        #region Constructors
		/// <summary>
		/// Only builds the controls; localised labels are applied later, in the Load handler or
		/// when CurrentLanguage changes.
		/// </summary>
		public MiscCostsUC()
		{
			InitializeComponent();
        }
        // SetLabelNames
        private void SetLabelNames()
        {
            btnNew.Text = LanguageManager.GetCurrentLanguageLabel(LBL_NEW);
            btnDelete.Text = LanguageManager.GetCurrentLanguageLabel(LBL_DELETE);
            btnCopy.Text = LanguageManager.GetCurrentLanguageLabel(LBL_COPY);

            lblSectionTitle.Text = LanguageManager.GetCurrentLanguageLabel(LBL_SECTION);
            gtcEmployeeID.HeaderText = LanguageManager.GetCurrentLanguageLabel(COL_EMP_ID);
            gtcExpenseDate.HeaderText = LanguageManager.GetCurrentLanguageLabel(COL_EXP_DATE);
            gccChargeCode.HeaderText=LanguageManager.GetCurrentLanguageLabel(COL_CHARGE_CODE);
            gtcQuantity.HeaderText = LanguageManager.GetCurrentLanguageLabel(COL_QTY);
            gtcDescription.HeaderText = LanguageManager.GetCurrentLanguageLabel(COL_DESC);
            gtcCost.HeaderText = LanguageManager.GetCurrentLanguageLabel(COL_COST);
            gtcComments.HeaderText = LanguageManager.GetCurrentLanguageLabel(COL_COMMENTS);

            // Set the help file
            string helpFileWithPath = RegHelper.GetHelpFilePath();
            // Help is wired only when a help file path is configured; with an empty path the group
            // box gets no F1 help.
            if (helpFileWithPath != String.Empty)
            {
                helpProvider.HelpNamespace = RegHelper.GetHelpFilePath();
                helpProvider.SetHelpKeyword(grpContainer, "1200");
                helpProvider.SetHelpNavigator(grpContainer, HelpNavigator.Index);
                helpProvider.SetShowHelp(grpContainer, true);
                helpProvider.SetShowHelp(this, true);
            }
        }
        #endregion
        #region Get and Set Methods
        public Bellatec.ServiceReport.BusinessLayer.Language CurrentLanguage
        {
            get { return mCurrentLanguage; }
            set
            {
                // Labels are reloaded only when the new language differs by Equals, so assigning
                // an equal language changes nothing.
                if (!mCurrentLanguage.Equals(value))
                {
                    mCurrentLanguage = value;
                    SetLabelNames();
                }
            }
        }
        /// <summary>
        /// Tells the base control which section of the report this control represents.
        /// </summary>
        protected override UserInterface UserInterfaceModule
        {
            get { return UserInterface.MiscCosts; }
        }
        public Bellatec.ServiceReport.BusinessLayer.MiscCosts MiscCosts
        {
            get { return mMiscCosts; }
            set
            {
                // The old binding is cleared first, so the combo column never keeps the previous
                // object's charge code table; with null only the clearing happens.
                mMiscCosts = value;
                ClearBinding();
                if (mMiscCosts != null)
                {
                    // Set the UI's datasource
                    SetDataBinding();
                }
            }
        }
        #endregion
        #region Events

        /// <summary>
        /// Failures while loading labels are logged to the database log and not rethrown, so the
        /// control still loads with its designer captions.
        /// </summary>
        private void MiscCostsUC_Load(object sender, EventArgs e)
        {
            try
            {
                // Set the labels
                SetLabelNames();
            }
            catch (Exception ex)
            {
                ExceptionWriter.WriteToDBLog(ExceptionWriter.ErrorCode.InfoForUtil, ExceptionWriter.ErrorPriority.Level08, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message);
            }
        }
        private void SetDataBinding()
        {
            // The binding source gets the table before the grid gets the binding source, and the
            // segment filter is reapplied in between, so the grid first shows the already filtered
            // view.
            bindingSource.DataSource = mMiscCosts.MiscCostTable;
            // Mono's binding source clears the view's filter when it takes the table: the
            // current segment's filter is set again.
            mMiscCosts.SetCurrentSegmentAndOperation(mMiscCosts.CurrentSegment, mMiscCosts.CurrentOperation);
            dgvMiscCosts.DataSource = bindingSource;
            // Turning AllowNew off after binding keeps the grid from offering its own new-row
            // line; New and Copy switch it on only for their own AddNew call.
            bindingSource.AllowNew = false;
            gccChargeCode.DataSource = mMiscCosts.ChargeCodesTable;
            // The first column of ChargeCodesTable is both shown and stored, so the cell value is
            // the code text itself; the table needs at least one column.
            gccChargeCode.DisplayMember = mMiscCosts.ChargeCodesTable.Columns[0].ColumnName;
            gccChargeCode.ValueMember = mMiscCosts.ChargeCodesTable.Columns[0].ColumnName;
        }
        /// <summary>
        /// Called by the MiscCosts setter before any rebind.
        /// </summary>
        private void ClearBinding()
        {
            dgvMiscCosts.DataBindings.Clear();
            // Clear datasources (tables)
            gccChargeCode.DataSource = null;
        }
        private void btnNew_Click(object sender, EventArgs e)
		{
			// Does nothing until a table is bound through the MiscCosts property.
			if (bindingSource.DataSource != null)
			{
				// Make grid read-writable
				bindingSource.AllowNew = true;

				// Create the new row
				DataRowView drv = (DataRowView)bindingSource.AddNew();
				
				// Begin row editing
				drv.BeginEdit();

				// Set the default for the newly created row
				try
				{
					// Defaults for a fresh row: the business object's employee, today's date, and
					// zero quantity and cost; if any assignment throws, CancelEdit rolls back the
					// new row's edit and the error is logged.
					drv["EmployeeID"] = mMiscCosts.EmployeeID;
					drv["ExpenseDate"] = DateTime.Today;
					drv["Quantity"] = 0;
					drv["Cost"] = 0;
				
					// End row editing
					drv.EndEdit();
				}
				catch (Exception ex)
				{
					drv.CancelEdit();
					ExceptionWriter.WriteToDBLog(ExceptionWriter.ErrorCode.InfoForUtil, ExceptionWriter.ErrorPriority.Level07, 
						System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message);
				}

				// Reset whether or not the defaults succeeded, so the grid goes back to refusing
				// user-added rows.
				bindingSource.AllowNew = false;
				
				// Refresh the grid so that the new row will appear
				dgvMiscCosts.Refresh();
			}
		}

        /// <summary>
        /// Returns before touching the buttons when there is no current row; otherwise the three
        /// buttons stay disabled while the confirmation is open and are re-enabled afterwards, on
        /// Yes, No or a logged exception.
        /// </summary>
        private void btnDelete_Click(object sender, EventArgs e)
        {
            // Check whether the grid has any rows 
            if (dgvMiscCosts.CurrentRow == null)
                return;
            // Disable buttons
            btnCopy.Enabled = false;
            btnDelete.Enabled = false;
            btnNew.Enabled = false;

            DialogResult result = MsgBox.Show(ERR_MSG_AREYOUSURE,MsgBoxButtons.YesNo);
            if (result == DialogResult.Yes)
            {
                try
                {
                    if (bindingSource.DataSource != null)
                    {
                        DataRowView drv = (DataRowView)bindingSource.Current;
                        if (drv != null)
                        {
                            // Pending edits are committed before Delete; on a DataRow that was
                            // already stored, Delete only marks it Deleted, which is why
                            // CheckSpelling skips rows in that state, and MarkDirty flags the
                            // business object as changed.
                            drv.EndEdit();
                            drv.Delete();
                            mMiscCosts.MarkDirty();
                        }
                    }
                }
                catch (Exception ex)
                {
                    ExceptionWriter.WriteToDBLog(ExceptionWriter.ErrorCode.InfoForUtil, ExceptionWriter.ErrorPriority.Level08, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message);
                }
            }

            // Enable buttons
            btnCopy.Enabled = true;
            btnDelete.Enabled = true;
            btnNew.Enabled = true;
        }

        /// <summary>
        /// Duplicates the current row after committing its pending edit; on failure the old row's
        /// edit is cancelled and the error logged.
        /// </summary>
        private void btnCopy_Click(object sender, EventArgs e)
        {
            // Check whether the grid has any rows 
            if (dgvMiscCosts.CurrentRow == null)
                return;

            if (bindingSource.DataSource != null)
            {
                DataRowView drvOld = (DataRowView)bindingSource.Current;
                if (drvOld != null)
                {
                    try
                    {
                        drvOld.EndEdit();

                        // Make grid read-writable
                        bindingSource.AllowNew = true;

                        // Create the new row
                        DataRowView drvNew = (DataRowView)bindingSource.AddNew();

                        // Copy the new row from old row
                        drvNew.BeginEdit();
                        // Starts at index 1, so column 0 is not copied: for a row with eight
                        // columns, values 1 to 7 go into the new row and column 0 keeps whatever
                        // the new row was given on creation.
                        for (int i = 1; i < drvOld.Row.ItemArray.Length; i++)
                        {
                            drvNew[i] = drvOld.Row[i];
                        }
                        drvNew.EndEdit();

                        bindingSource.AllowNew = false;

                    }
                    catch (Exception ex)
                    {
                        drvOld.CancelEdit();
                        ExceptionWriter.WriteToDBLog(ExceptionWriter.ErrorCode.InfoForUtil, ExceptionWriter.ErrorPriority.Level07, 
                            System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message);
                    }
                }
            }
        }

        /// <summary>
        /// The grid reuses editing controls across cells, so every numeric, currency and integer
        /// handler is removed first; without this, handlers from an earlier Quantity or Cost cell
        /// would pile up or fire in other columns.
        /// </summary>
        private void dgvMiscCosts_EditingControlShowing(object sender, DataGridViewEditingControlShowingEventArgs e)
        {
            try
            {
                if (e.Control != null)
                {
                    ComboBox combo = e.Control as ComboBox;
                    TextBox textbox = e.Control as TextBox;

                    // Reset the combobox and textbox
                    e.Control.KeyPress -= new KeyPressEventHandler(textboxNumeric_KeyPress);
                    e.Control.Validating -= new System.ComponentModel.CancelEventHandler(textboxNumeric_Validating);
                    e.Control.KeyPress -= new KeyPressEventHandler(textboxCurrency_KeyPress);
                    e.Control.Validating -= new System.ComponentModel.CancelEventHandler(textboxCurrency_Validating);
                    e.Control.KeyPress -= new KeyPressEventHandler(textboxInteger_KeyPress);
                    e.Control.Validating -= new System.ComponentModel.CancelEventHandler(textboxInteger_Validating);

                    // Compares the current column index with each column's DisplayIndex, which
                    // match while the columns keep the order in which they were added.
                    if ((int)dgvMiscCosts.CurrentCellAddress.X == gccChargeCode.DisplayIndex)
                    {
                        // DropDown lets the user type a charge code that is not yet in the list,
                        // up to 50 characters; CellValidating then adds it to the table.
                        combo.DropDownStyle = ComboBoxStyle.DropDown;
                        combo.MaxLength = 50;
                    }

                    if ((int)dgvMiscCosts.CurrentCellAddress.X == gtcQuantity.DisplayIndex)
                    {
                        // Quantity gets the integer key and validation handlers, Cost below gets
                        // the currency ones.
                        textbox.KeyPress += new KeyPressEventHandler(textboxInteger_KeyPress);
                        textbox.Validating += new System.ComponentModel.CancelEventHandler(textboxInteger_Validating);
                    }

                    if ((int)dgvMiscCosts.CurrentCellAddress.X == gtcCost.DisplayIndex)
                    {
                        textbox.KeyPress += new KeyPressEventHandler(textboxCurrency_KeyPress);
                        textbox.Validating += new System.ComponentModel.CancelEventHandler(textboxCurrency_Validating);
                    }
                }
            }
            catch (Exception ex)
            {
                ExceptionWriter.WriteToDBLog(ExceptionWriter.ErrorCode.InfoForUtil, ExceptionWriter.ErrorPriority.Level07, 
                    System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message);
            }
        }

        /// <summary>
        /// Mainly used for focus control of Expense Date calender & Time combobox
        /// </summary>
        private void dgvMiscCosts_CellLeave(object sender, DataGridViewCellEventArgs e)
        {
            if (dgvMiscCosts.EditingControl is CalendarEditingControl || dgvMiscCosts.EditingControl is TimeEditingControl)
                dgvMiscCosts.EditingPanel.Select(); // Set focus on editing panel after select expense date to prevent edit control getting closed
        }

        private void dgvMiscCosts_CellValidating(object sender, DataGridViewCellValidatingEventArgs e)
        {
            try
            {
                // For the charge code column the typed text is added to ChargeCodesTable and
                // written into the cell, so the value is already among the combo column's items
                // when the cell commits; other columns pass through untouched and failures are
                // only logged.
                if (e != null && e.ColumnIndex == gccChargeCode.DisplayIndex)
                {
                    object newValue = dgvMiscCosts.CurrentCell.EditedFormattedValue;
                    // Add the value to the charge code table
                    mMiscCosts.AddRowToChargeCodeTable(newValue);
                    // Assign the value to the cell
                    dgvMiscCosts.CurrentCell.Value = newValue;
                }
            }
            catch (Exception ex)
            {
                ExceptionWriter.WriteToDBLog(ExceptionWriter.ErrorCode.InfoForUtil, ExceptionWriter.ErrorPriority.Level07,
                    System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message);
            }
        }

        /// <summary>
        /// If there is any error during the editing of the gridview, show error
        /// </summary>
        private void dgvMiscCosts_DataError(object sender, DataGridViewDataErrorEventArgs anError)
        {
            // Error display is left to the shared handler of the base control.
            HandleDataGridViewError(sender, anError);
        }

        /// <summary>
        /// Remove the error icon once the cell is validated Successfully
        /// </summary>
        private void dgvMiscCosts_CellValidated(object sender, DataGridViewCellEventArgs e)
        {
            // Clears the row's error text once any of its cells validates, so an error marker left
            // by an earlier failed edit disappears.
            dgvMiscCosts.Rows[e.RowIndex].ErrorText = String.Empty; 
        }

        /// <summary>
        /// Does nothing while no MiscCosts object is set; a failure in the business layer is logged
        /// and not rethrown.
        /// </summary>
        public void LoadChargeCodesFromPreferences()
        {
            try
            {
                if (mMiscCosts != null)
                {
                    mMiscCosts.ReadChargeCodesFromPreferences();
                }
            }
            catch (Exception ex)
            {
                ExceptionWriter.WriteToDBLog(ExceptionWriter.ErrorCode.InfoForUtil, ExceptionWriter.ErrorPriority.Level07,
                    System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message);
            }
        }

        #endregion

        #region Public Methods
        /// <summary>
        /// Pushes any edit still pending in the current grid row into MiscCostTable; safe to call
        /// before a table is bound, since it then does nothing.
        /// </summary>
        public void EndEdit()
        {
            if (bindingSource != null && bindingSource.DataSource != null)
            {
                bindingSource.EndEdit();
            }
        }

        /// <summary>
        /// Do spell checking for the descriptions.
        /// </summary>
        /// <param name="objAxWSpell"></param>
        /// <param name="checkAll">If true- check all rows, else check rows of current segment and operation only</param>
        /// <returns>Returns SPELL_CHECKER_CANCEL if user clicks cancel button</returns>
        public int CheckSpelling(AxWSPELLLib.AxWSpell objAxWSpell, bool checkAll)
        {
            // Walks the rows as seen through the binding source, skipping rows marked Deleted, and
            // writes each corrected Description back inside BeginEdit and EndEdit; returns 0 when
            // every checked row was processed.
            string sTemp;
            foreach (DataRowView drv in bindingSource)
            {
                if (drv.Row.RowState != DataRowState.Deleted)
                {
                    if (checkAll)
                    {
                        drv.BeginEdit();
                        sTemp = drv["Description"].ToString();
                        // On cancel the current row's description is left unchanged but rows
                        // already corrected keep their changes, and the remaining rows are not
                        // checked.
                        if (SpellCheck.CheckSpelling(ref sTemp, ref objAxWSpell) == SPELL_CHECKER_CANCEL)
                        {
                            drv.EndEdit();
                            return SPELL_CHECKER_CANCEL;
                        }
                        drv["Description"] = sTemp;
                        drv.EndEdit();
                    }
                    else
                    {
                        // With checkAll false only rows whose SegmentNo and OperationNo, compared
                        // as strings, equal the business object's current segment and operation
                        // are checked.
                        if ((drv.Row["SegmentNo"].ToString() == mMiscCosts.CurrentSegment) && drv.Row["OperationNo"].ToString() == mMiscCosts.CurrentOperation)
                        {
                            drv.BeginEdit();
                            sTemp = drv["Description"].ToString();
                            if (SpellCheck.CheckSpelling(ref sTemp, ref objAxWSpell) == SPELL_CHECKER_CANCEL)
                            {
                                drv.EndEdit();
                                return SPELL_CHECKER_CANCEL;
                            }
                            drv["Description"] = sTemp;
                            drv.EndEdit();
                        }
                    }
                }
            }
            return 0;
        }
        #endregion
    }

    /// <summary>
    /// ComboBox that discards every key-up window message before the base class sees it, while
    /// key-down messages are still processed normally.
    /// </summary>
    public class NoKeyUpCombo : ComboBox
    {
        private const int WM_KEYUP = 0x0101;
        private const int WM_KEYDOWN = 0x0100;

        protected override void WndProc(ref System.Windows.Forms.Message m)
        {
            // Returning without calling base.WndProc is what drops the message.
            if (m.Msg == WM_KEYUP)
                return;
            base.WndProc(ref m);
        }
    }
}
