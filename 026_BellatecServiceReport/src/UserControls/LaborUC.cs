/*
 * Shows the labor entries of a labor business object in an editable grid, adds, copies and deletes
 * rows, and works out man hours from start and end times. Setting the Labor property clears the
 * old bindings and rebinds the grid through one BindingSource. The New, Copy and Delete buttons
 * and the man-hour calculation all act on that source's Current row. AllowNew is switched on only
 * while a button adds a row. Labels, column headers and the overtime choices are looked up for the
 * current language, and are set again when CurrentLanguage changes. Many handlers catch exceptions
 * and write them to the database log instead of rethrowing them.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using Bellatec.ServiceReport.Utility;
using AxWSPELLLib;

namespace Bellatec.ServiceReport.UserControls
{
    /// <summary>
    /// User Control for Labor
    /// </summary>
    internal class LaborUC : BaseUserCtrl
    {
        #region Constants

        /// <summary>
        /// These are label keys, not display text: each one is passed to
        /// LanguageManager.GetCurrentLanguageLabel, which returns the text shown for the current
        /// language.
        /// </summary>
        private const string LBL_SECTION = "str-LABOR";
        private const string LBL_NEW = "str-NEW";
        private const string LBL_DELETE = "str-DELETE";
        private const string LBL_COPY = "str-COPY";

        private const string LBL_EMPID = "str-EMPLOYEEID";
        private const string LBL_DATE = "str-DATE";
        private const string LBL_OT = "str-OVERTIMEINDICATOR";
        private const string LBL_LABOR_CODE = "str-LABORCODE";
        private const string LBL_START = "str-STARTTIME";
        private const string LBL_END = "str-ENDTIME";
        private const string LBL_SHIFT = "str-SHIFT";
        private const string LBL_MANHRS = "str-MANHOURS";

        private const string LBL_ARE_YOU_SURE = "str-AREYOUSURE";
        private const string LBL_OTI_REGULAR = "str-OTIREGULAR";
        private const string LBL_OTI_OVERTIME = "str-OTIOVERTIME";
        private const string LBL_OTI_PREMIUM = "str-OTIPREMIUM";
        private const int SPELL_CHECKER_CANCEL = -17;

        /// <summary>
        /// Message keys: ERR_MSG_DELRECRUSURE is passed to MsgBox.Show as the confirmation asked
        /// before a row is deleted.
        /// </summary>
        private const string ERR_MSG_ADDINGNEWROW = "str-10300";
        private const string ERR_MSG_DELRECRUSURE = "str-10201";
        private const string ERR_MSG_ADDNUMVAL = "str-10202";
        private const string ERR_MSG_MANHRSEXCEEDED = "str-10203";
        private const string ERR_MSG_MANHRSTIMEDIFF = "str-10204";
        private const string ERR_MSG_INVALIDTIME = "str-10205";

        #endregion

        #region Variables

        private FrmCustomButton btnCopy;
        private FrmCustomButton btnDelete;
        private FrmCustomButton btnNew;
        private DataGridViewCustom dgvLabor;

        #endregion

        private System.ComponentModel.IContainer components;
        /// <summary>
        /// One binding source sits between the grid and the labor table, and the buttons and
        /// SetManHours read its Current row. It is created with the field, so it is never null, but
        /// its DataSource stays null until SetDataBinding runs.
        /// </summary>
        private BindingSource bindingSource = new BindingSource();
        private DataGridViewTextBoxColumn gtcEmpID;
        private CalendarColumn gtcLaborDate;
        private DataGridViewComboBoxColumn gccOvertimeIndicator;
        private DataGridViewComboBoxColumn gccLaborCode;
        private TimeColumn gtcStartTime;
        private TimeColumn gtcEndTime;
        private DataGridViewComboBoxColumn gccShift;
        private DataGridViewTextBoxColumn gtcManHours;
        /// <summary>
        /// CurrentLanguage's setter calls Equals on this value, so it starts out set rather than
        /// null.
        /// </summary>
        private BusinessLayer.Language mCurrentLanguage = new Bellatec.ServiceReport.BusinessLayer.Language("English", "09", "0009", true);
        /// <summary>
        /// Stays null until the Labor property is set; SetDataBinding, btnNew_Click,
        /// btnDelete_Click and dgvLabor_CellValidating all use it without checking for null.
        /// </summary>
        private BusinessLayer.Labor mLabor;

        #region Constructor
        /// <summary>
        /// Constructor for Labor Usercontrol
        /// </summary>
        public LaborUC()
        {
            InitializeComponent();
        }

        #endregion

        #region Events
        /// <summary>
        /// Default Event during Labor Usercontrol Load
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void LaborUC_Load(object sender, EventArgs e)
        {
            // If the labels can't be loaded, the error is only logged, and the headers keep the
            // text set by the designer.
            try
            {
                //Call method to set the labels in the user-interface based on the current language
                SetLabelNames();
            }
            catch (Exception ex)
            {
                ExceptionWriter.WriteToDBLog(ExceptionSeverityLevel.SevNone, EventId.SENDTODBLOG_EVENT, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message);
            }
        }


        /// <summary>
        /// This method sets the label text accroding to current language
        /// </summary>
        private void SetLabelNames()
        {
            lblSectionTitle.Text = Bellatec.ServiceReport.BusinessLayer.LanguageManager.GetCurrentLanguageLabel(LBL_SECTION);
            btnNew.Text = Bellatec.ServiceReport.BusinessLayer.LanguageManager.GetCurrentLanguageLabel(LBL_NEW);
            btnDelete.Text = Bellatec.ServiceReport.BusinessLayer.LanguageManager.GetCurrentLanguageLabel(LBL_DELETE);
            btnCopy.Text = Bellatec.ServiceReport.BusinessLayer.LanguageManager.GetCurrentLanguageLabel(LBL_COPY);
            gtcEmpID.HeaderText = Bellatec.ServiceReport.BusinessLayer.LanguageManager.GetCurrentLanguageLabel(LBL_EMPID);
            gtcLaborDate.HeaderText = Bellatec.ServiceReport.BusinessLayer.LanguageManager.GetCurrentLanguageLabel(LBL_DATE);
            gccOvertimeIndicator.HeaderText = Bellatec.ServiceReport.BusinessLayer.LanguageManager.GetCurrentLanguageLabel(LBL_OT);
            gccLaborCode.HeaderText = Bellatec.ServiceReport.BusinessLayer.LanguageManager.GetCurrentLanguageLabel(LBL_LABOR_CODE);
            gtcStartTime.HeaderText = Bellatec.ServiceReport.BusinessLayer.LanguageManager.GetCurrentLanguageLabel(LBL_START);
            gtcEndTime.HeaderText = Bellatec.ServiceReport.BusinessLayer.LanguageManager.GetCurrentLanguageLabel(LBL_END);
            gccShift.HeaderText = Bellatec.ServiceReport.BusinessLayer.LanguageManager.GetCurrentLanguageLabel(LBL_SHIFT);
            gtcManHours.HeaderText = Bellatec.ServiceReport.BusinessLayer.LanguageManager.GetCurrentLanguageLabel(LBL_MANHRS);

            // Help is wired up only when the registry returns a path that is not empty; otherwise
            // the help provider is left as it is.
            string helpFilePath = RegHelper.GetHelpFilePath();
            if (helpFilePath != string.Empty)
            {
                helpProvider.HelpNamespace = RegHelper.GetHelpFilePath();
                helpProvider.SetHelpKeyword(grpContainer, "1200");
                helpProvider.SetHelpNavigator(grpContainer, System.Windows.Forms.HelpNavigator.Index);
                helpProvider.SetShowHelp(grpContainer, true);
                helpProvider.SetShowHelp(this, true);
            }

            
            // The overtime combo shows localized text but stores "0", "1" or "2". The list is
            // built again on each call, so a change of language swaps the text while stored values
            // still match. btnNew_Click puts "0" in new rows.
            NameValueList valueList = new NameValueList();
			valueList.Add(new NameValuePair(Bellatec.ServiceReport.BusinessLayer.LanguageManager.GetCurrentLanguageLabel(LBL_OTI_REGULAR), "0"));
			valueList.Add(new NameValuePair(Bellatec.ServiceReport.BusinessLayer.LanguageManager.GetCurrentLanguageLabel(LBL_OTI_OVERTIME), "1"));
			valueList.Add(new NameValuePair(Bellatec.ServiceReport.BusinessLayer.LanguageManager.GetCurrentLanguageLabel(LBL_OTI_PREMIUM), "2")); 
			gccOvertimeIndicator.DataSource = valueList;
			gccOvertimeIndicator.DisplayMember = "Name";
			gccOvertimeIndicator.ValueMember = "Value";
        }
        #endregion

        /// <summary>
        /// Overridden dispose method
        /// </summary>
        /// <param name="disposing"></param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Properties

        /// <summary>
        /// Current Language
        /// </summary>
        public BusinessLayer.Language CurrentLanguage
        {
            get
            {
                return mCurrentLanguage;
            }
            set
            {
                // Labels are set again only when the new language differs from the current one by
                // Equals; assigning an equal language does nothing.
                if (!(mCurrentLanguage.Equals(value)))
                {
                    mCurrentLanguage = value;
                    SetLabelNames();
                }

            }
        }

        /// <summary>
        /// Labor business object
        /// </summary>
        public BusinessLayer.Labor Labor
        {
            get
            {
                return mLabor;
            }
            set
            {
                // The old bindings are cleared before the new object is checked. Assigning null
                // therefore leaves the grid without its labor code list and skips binding.
                mLabor = value;
                ClearBinding();
                if (mLabor != null)
                {
                    SetDataBinding();
                }
            }
        }

        /// <summary>
        /// Overridden property of UC
        /// </summary>
        protected override UserInterface UserInterfaceModule
        {
            get
            {
                // Tells BaseUserCtrl that this control is the Labor module.
                return UserInterface.Labor;
            }
        }
        #endregion


        #region Code Generated by Windows Form Designer
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.dgvLabor = new DataGridViewCustom();
            this.gtcEmpID = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.gtcLaborDate = new CalendarColumn();
            this.gccOvertimeIndicator = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.gccLaborCode = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.gtcStartTime = new TimeColumn();
            this.gtcEndTime = new TimeColumn();
            this.gccShift = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.gtcManHours = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.btnCopy = new FrmCustomButton();
            this.btnDelete = new FrmCustomButton();
            this.btnNew = new FrmCustomButton();
            this.grpContainer.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvLabor)).BeginInit();
            // 
            // grpContainer
            // 
            this.grpContainer.Controls.Add(this.btnNew);
            this.grpContainer.Controls.Add(this.btnDelete);
            this.grpContainer.Controls.Add(this.btnCopy);
            this.grpContainer.Controls.Add(this.dgvLabor);
            this.grpContainer.Name = "grpContainer";
            this.grpContainer.Size = new System.Drawing.Size(885, 220);
            // 
            // lblSectionTitle
            //
            this.lblSectionTitle.Name = "lblSectionTitle";
            this.lblSectionTitle.Text = "      Labor";
            // 
            // dgvLabor
            // 
            this.dgvLabor.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnKeystrokeOrF2;
            this.dgvLabor.Location = new System.Drawing.Point(10, 24);
            this.dgvLabor.MultiSelect = false;
            this.dgvLabor.AutoGenerateColumns = false;
            this.dgvLabor.Name = "dgvLabor";
            this.dgvLabor.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.RowHeaderSelect;
            this.dgvLabor.Size = new System.Drawing.Size(845, 150);
            this.dgvLabor.TabIndex = 1;
            this.dgvLabor.ColumnHeadersDefaultCellStyle.WrapMode = DataGridViewTriState.False;
            this.dgvLabor.CellEndEdit += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvLabor_CellEndEdit);
            this.dgvLabor.EditingControlShowing += new System.Windows.Forms.DataGridViewEditingControlShowingEventHandler(this.dgvLabor_EditingControlShowing);
            this.dgvLabor.CellValidating += new System.Windows.Forms.DataGridViewCellValidatingEventHandler(this.dgvLabor_CellValidating);
            this.dgvLabor.DataError += new System.Windows.Forms.DataGridViewDataErrorEventHandler(this.dgvLabor_DataError);
            this.dgvLabor.CellValidated += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvLabor_CellValidated);
            this.dgvLabor.CellLeave += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvLabor_CellLeave);
            this.dgvLabor.AllowUserToDeleteRows = false;
            this.dgvLabor.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
																			   this.gtcEmpID,
																			   this.gtcLaborDate,
																			   this.gccOvertimeIndicator,
																			   this.gccLaborCode,
																			   this.gtcStartTime,
																			   this.gtcEndTime,
																			   this.gccShift,
																			   this.gtcManHours});
			// 
			// gtcEmpID
			// 
			this.gtcEmpID.HeaderText = "Employee ID";
			this.gtcEmpID.DataPropertyName = "EmployeeID";
			this.gtcEmpID.Width = 75;
			this.gtcEmpID.MaxInputLength = 50;
			// 
			// gtcLaborDate
			// 
			this.gtcLaborDate.HeaderText = "Date";
			this.gtcLaborDate.DataPropertyName = "LaborDate";
			this.gtcLaborDate.Width = 75;
			// 
			// gccOvertimeIndicator
			// 
			this.gccOvertimeIndicator.HeaderText = "Overtime Indicator";
			this.gccOvertimeIndicator.DataPropertyName = "OvertimeIndicator";
			this.gccOvertimeIndicator.Width = 105;
			// 
			// gccLaborCode
			// 
			this.gccLaborCode.HeaderText = "Labor Code";
			this.gccLaborCode.DataPropertyName = "LaborCode";
			this.gccLaborCode.Width = 100;
			// 
			// gtcStartTime
			// 
			this.gtcStartTime.HeaderText = "Start Time";
			this.gtcStartTime.DataPropertyName = "StartTime";
			this.gtcStartTime.Width = 65;
			// 
			// gtcEndTime
			// 
			this.gtcEndTime.HeaderText = "End Time";
			this.gtcEndTime.DataPropertyName = "EndTime";
			this.gtcEndTime.Width = 65;
			// 
			// gccShift
			// 
			this.gccShift.HeaderText = "Shift";
			this.gccShift.DataPropertyName = "Shift";
			this.gccShift.Width = 70;
            this.gccShift.Items.AddRange(new object[] {
                                                           "1",
                                                           "2",
                                                           "3"});
            // 
            // gtcManHours
            //

			this.gtcManHours.DefaultCellStyle.Format = "N";
			this.gtcManHours.HeaderText = "Man Hours";
			this.gtcManHours.DataPropertyName = "ManHours";
			this.gtcManHours.Width = 75;
			this.gtcManHours.MaxInputLength = 5;
			// 
			// btnCopy
			// 
			this.btnCopy.BackColor = SystemColors.Control;
			this.btnCopy.Location = new System.Drawing.Point(556, 186);
			this.btnCopy.Name = "btnCopy";
			this.btnCopy.TabIndex = 4;
			this.btnCopy.Text = "Copy";
			this.btnCopy.Click += new System.EventHandler(this.btnCopy_Click);
			// 
			// btnDelete
			// 
			this.btnDelete.BackColor = SystemColors.Control;
			this.btnDelete.Location = new System.Drawing.Point(456, 186);
			this.btnDelete.Name = "btnDelete";
			this.btnDelete.TabIndex = 3;
			this.btnDelete.Text = "Delete";
			this.btnDelete.Click += new System.EventHandler(this.btnDelete_Click);
			// 
			// btnNew
			// 
			this.btnNew.BackColor = SystemColors.Control;
			this.btnNew.Location = new System.Drawing.Point(356, 186);
			this.btnNew.Name = "btnNew";
			this.btnNew.TabIndex = 2;
			this.btnNew.Text = "New";
			this.btnNew.Click += new System.EventHandler(this.btnNew_Click);
			// 
			// LaborUC
			// 
			this.Name = "LaborUC";
			this.Size = new System.Drawing.Size(885, 252);
			this.Load += new System.EventHandler(this.LaborUC_Load);
			this.grpContainer.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.dgvLabor)).EndInit();
			
		}
		#endregion

		#region Private Methods
		/// <summary>
		/// Sets the data binding to the labor Business Entity
		/// </summary>
		private void SetDataBinding()
		{
			// The labor table is bound before the segment filter is set again and before the grid
			// is attached, so the grid first shows the filtered rows.
			bindingSource.DataSource = mLabor.LaborTable;
			// Mono's binding source clears the view's filter when it takes the table: the
			// current segment's filter is set again.
			mLabor.SetCurrentSegmentAndOperation(mLabor.CurrentSegment, mLabor.CurrentOperation);
            // The grid binds to bindingSource, not to the table itself, so rows added or deleted
            // through bindingSource show up in the grid.
            dgvLabor.DataSource = bindingSource;
			// With AllowNew off, the grid has no blank entry row of its own; rows are added only
			// by btnNew and btnCopy, which turn it on for a moment.
			bindingSource.AllowNew = false;
			gccLaborCode.DataSource = mLabor.LaborCodesTable;
			// The first column of the codes table is both the display member and the value member,
			// so the LaborCode stored in a row is the same text the user sees.
			gccLaborCode.DisplayMember = mLabor.LaborCodesTable.Columns[0].ColumnName;
			gccLaborCode.ValueMember = mLabor.LaborCodesTable.Columns[0].ColumnName;
			
			dgvLabor.Refresh();
		}

		/// <summary>
		/// Clears the bindings
		/// </summary>
		private void ClearBinding()
		{
            // Only the grid's DataBindings and the code list are dropped here; bindingSource keeps
            // whatever DataSource it had.
            dgvLabor.DataBindings.Clear();
			gccLaborCode.DataSource = null;
        }

        /// <summary>
        /// Event method when user clicks on new control
        /// adds new row to the grid
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btnNew_Click(object sender, EventArgs e)
        {
            // Does nothing until a table has been bound.
            if (bindingSource.DataSource != null)
            {
                bindingSource.AllowNew = true;
                // The source is bound to a DataTable, so AddNew returns a DataRowView, which the
                // cast relies on.
                DataRowView newRow = (DataRowView) bindingSource.AddNew();
                newRow.BeginEdit();
                try
                {
                    //Defaulting some grid items to reduce engineer interaction
                    newRow["LaborDate"]     = DateTime.Today;
                    newRow["StartTime"]     = DateTime.Today;
                    newRow["EndTime"]       = DateTime.Today;
                    newRow["OvertimeIndicator"] = "0";
                    newRow["ManHours"]      = 0;
                    // The employee ID comes from the business object, so the user doesn't have to
                    // type it in each row.
                    newRow["EmployeeID"] = mLabor.EmployeeID;
                    newRow.EndEdit();
                }
                catch (Exception ex)
                {
                    // Cancelling the edit on a row made by AddNew removes that row, so a row whose
                    // defaults failed is not kept.
                    newRow.CancelEdit();
                    ExceptionWriter.WriteToDBLog(ExceptionSeverityLevel.SevNone, EventId.NEWFORMSATLEASTONE_ITEM,
                                                 System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message);
                }
                // Runs whether or not the defaults failed, so the grid never keeps its own entry
                // row.
                bindingSource.AllowNew = false;
                dgvLabor.Refresh();
            }
        }

        /// <summary>
        /// This method deletes a row from the grid
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btnDelete_Click(object sender, EventArgs e)
        {
            // With no row selected there is nothing to delete, and no confirmation is shown.
            if (this.dgvLabor.CurrentRow == null)
            {
                return;
            }

            // The buttons are disabled while the confirmation is open. They are enabled again
            // below whether the user answers Yes or No, or an error is logged.
            btnCopy.Enabled     = false;
            btnDelete.Enabled   = false;
            btnNew.Enabled      = false;
            DialogResult result = Bellatec.ServiceReport.Forms.MsgBox.Show(ERR_MSG_DELRECRUSURE, Bellatec.ServiceReport.Forms.MsgBoxButtons.YesNo); 
			if(result == DialogResult.Yes)
			{
				try
				{
                    if (bindingSource.DataSource != null)
                    {
                        // bindingSource.Current is the row the grid has selected; deleting it
                        // through the DataRowView leaves the row marked as Deleted in the table,
                        // where ADO.NET can still track it.
                        DataRowView rowView = (DataRowView) bindingSource.Current;
                        if (rowView != null)
                    {
                            rowView.BeginEdit();
                            rowView.Delete();
                            rowView.EndEdit();
                        // A delete does not go through a cell edit, so the business object is told
                        // about the change here.
                        mLabor.MarkDirty();
                    }
                }
            }
                catch (Exception ex)
            {
                ExceptionWriter.WriteToDBLog(ExceptionSeverityLevel.SevNone, EventId.SENDTODBLOG_EVENT, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message);
            }
            }
            btnCopy.Enabled     = true;
            btnDelete.Enabled   = true;
            btnNew.Enabled      = true;
        }

        /// <summary>
        /// Copy a row in the grid
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btnCopy_Click(object sender, EventArgs e)
        {
            // Copying needs a selected row to copy from.
            if (this.dgvLabor.CurrentRow == null)
            {
                return;
            }

            if (bindingSource.DataSource != null)
            {
                DataRowView copyRowView = (DataRowView)bindingSource.Current;
                if (copyRowView != null)
                {
                    try
                    {
						// Commits any pending edit on the source row first, so the copy gets its
						// current values.
						copyRowView.EndEdit();
                        bindingSource.AllowNew = true;
                        DataRowView newRowView = (DataRowView)bindingSource.AddNew();
                        newRowView.BeginEdit();
                        // The loop starts at index 1, so column 0 of the table is not copied and
                        // keeps the new row's own value. The view and the row belong to the same
                        // table, so each index n points to the same column on both sides.
                        for (int n = 1; n < copyRowView.Row.ItemArray.Length; ++n)
                        {
                            newRowView[n] = copyRowView.Row[n];
                        }
                        //Reset the Total Man Hours
                        newRowView["StartTime"] = DateTime.Today;
                        newRowView["EndTime"] = DateTime.Today;
                        newRowView["ManHours"] = 0;
						newRowView.EndEdit();
                        bindingSource.AllowNew = false;
                    }
                    catch (Exception ex)
                    {
                        ExceptionWriter.WriteToDBLog(ExceptionSeverityLevel.SevNone, EventId.SENDTODBLOG_EVENT,
                                                     System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message);
                    }
                }
            }
        }

        /// <summary>
        /// Checks for the numeric fields in the grid and allows edit based on it
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void dgvLabor_EditingControlShowing(Object sender, DataGridViewEditingControlShowingEventArgs e)
         {
             try
             {
                 if (e.Control != null)
                 {
                     ComboBox combo = e.Control as ComboBox;
                     TextBox tbox = e.Control as TextBox;


                     // The grid reuses editing controls from one cell to the next. The numeric
                     // handlers are removed first so a reused text box doesn't keep filtering in
                     // another column, and so the handlers are never attached twice.
                     e.Control.KeyPress -= new KeyPressEventHandler(textboxNumeric_KeyPress);
                     e.Control.Validating -= new System.ComponentModel.CancelEventHandler(textboxNumeric_Validating);
                     
                     // CurrentCellAddress.X is a column index but is compared with DisplayIndex,
                     // so this check holds only while the columns stay in their designer order.
                     if (dgvLabor.CurrentCellAddress.X == gccLaborCode.DisplayIndex)
                    {
                         // DropDown style lets the user type a code that is not in the list, up to
                         // 50 characters. CellValidating then adds that code to the code table.
                         combo.DropDownStyle = ComboBoxStyle.DropDown;
                         combo.MaxLength     = 50;
                }
                     if (dgvLabor.CurrentCellAddress.X == gtcManHours.DisplayIndex)
                     {
                         tbox.KeyPress += new KeyPressEventHandler(textboxNumeric_KeyPress);
                         tbox.Validating += new System.ComponentModel.CancelEventHandler(textboxNumeric_Validating);
                     }
                 }
             }
             catch (Exception ex)
             {
                 ExceptionWriter.WriteToDBLog(ExceptionSeverityLevel.SevNone, EventId.NEWFORMSATLEASTONE_ITEM,
                                              System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message);
             }
         }


        /// <summary>
        /// This method validates the laborcodes entered is unique
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void dgvLabor_CellValidating(object sender, DataGridViewCellValidatingEventArgs e)
        {
            try
            {
                if (e != null)
                {
                    if (e.ColumnIndex == gccLaborCode.DisplayIndex)
                    {
                        // EditedFormattedValue is the text typed in the combo. It goes into the
                        // code table before it is written to the cell, so the cell's value is one
                        // of the combo's items.
                        object val = this.dgvLabor.CurrentCell.EditedFormattedValue;
                        mLabor.AddRowToLaborCodeTable(val);
                        this.dgvLabor.CurrentCell.Value = val;
                    }
                }
            }
            catch(Exception ex)
            {
                ExceptionWriter.WriteToDBLog(ExceptionSeverityLevel.SevNone, EventId.NEWFORMSATLEASTONE_ITEM, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message);
            }
        }


        /// <summary>
        /// Calculates the man hours
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
         private void dgvLabor_CellEndEdit(object sender, DataGridViewCellEventArgs e)
        {
            try
                {
                // An edit to either the start or the end time triggers the same recalculation of
                // the current row.
                if (e.ColumnIndex == gtcStartTime.DisplayIndex)
                {
                    SetManHours();
                }
                if (e.ColumnIndex == gtcEndTime.DisplayIndex)
                {
                    SetManHours();
                }
            }
            catch (Exception ex)
            {
                ExceptionWriter.WriteToDBLog(ExceptionSeverityLevel.SevNone, EventId.NEWFORMSATLEASTONE_ITEM, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message);
            }
        }

      
        /// <summary>
        /// Used to get rid off the cursor in time and date columns when
        /// the control moves to other cells
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void dgvLabor_CellLeave(object sender, DataGridViewCellEventArgs e)
        {
            // Selecting the editing panel moves focus off the custom date or time editor when the
            // cell loses focus.
            if (this.dgvLabor.EditingControl is Bellatec.ServiceReport.UserControls.CalendarEditingControl || this.dgvLabor.EditingControl is Bellatec.ServiceReport.UserControls.TimeEditingControl)
            {
                this.dgvLabor.EditingPanel.Select();
            }
        }

        #endregion
        /// <summary>
        /// Handles data errors raised by the grid
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="anError"></param>
        private void dgvLabor_DataError(object sender, DataGridViewDataErrorEventArgs anError)
        {
            // All grid data errors go to the handler shared in the base control.
            HandleDataGridViewError(sender, anError);
        }
		private void dgvLabor_CellValidated(object sender, DataGridViewCellEventArgs e)
		{
			// Once a cell passes validation, any error text shown on its row is cleared.
			dgvLabor.Rows[e.RowIndex].ErrorText = string.Empty;

		}
		private void SetManHours()
		{
            double totalsec = 0;
            try
            {
                // Works on bindingSource.Current, on the premise that this is the row whose time
                // was just edited.
                DataRowView currentView = (DataRowView)bindingSource.Current;
                currentView.BeginEdit();
                DateTime inTime = (DateTime)currentView["EndTime"];
                DateTime outTime = (DateTime)currentView["StartTime"];
                // EndTime minus StartTime in hours, dates included, rounded to two places. For
                // example, 08:00 to 16:30 on the same day gives 8.5.
                totalsec = ((inTime) - (outTime)).TotalHours;
                totalsec = Math.Round(totalsec, 2);
				// A span of zero or less is moved forward by a day so an overnight shift counts.
				// For example, 22:00 to 06:00 the same day gives -8 + 24 = 16 after rounding.
				// Equal times give 0 + 24 = 24.
				if(totalsec <= 0)
				{
				    totalsec += 24;
				}
				// Anything outside 0 to 24 hours, such as the 24 from equal times, a span of 24
				// hours or more, or one still negative after the shift, stores 0 instead.
				if(totalsec >= 0 && totalsec < 24)
                {
                    //Set the value!
                    if (currentView != null)
                        currentView["ManHours"] = totalsec;
                }
                else
				{
                    currentView["ManHours"] = 0.0d;
                }
                currentView.EndEdit();
            }
            catch (Exception ex)
            {
                ExceptionWriter.WriteToDBLog(ExceptionSeverityLevel.SevNone, EventId.NEWFORMSATLEASTONE_ITEM, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message);
            }
		}

		#region Public Methods
		/// <summary>
		/// This method loads the labor codes frpm the preferences into the table
		/// </summary>
        public void LoadLaborCodesFromPreferences()
        {
            //Read the Labor Codes from Preference
            try
            {
                // Does nothing while no labor object is bound.
                if (mLabor != null)
                {
                    mLabor.ReadLaborCodesFromPreferences();
                }
            }
            catch (Exception ex)
            {
                ExceptionWriter.WriteToDBLog(ExceptionSeverityLevel.SevNone, EventId.NEWFORMSATLEASTONE_ITEM,
                                                     System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message);
            }
        }

		/// <summary>
		/// Method to show the in time and out time columns
		/// </summary>
		/// <param name="Show"></param>
        public void ShowLaborInOutTime(bool Show)
        {
            if (Show)
            {
                gtcStartTime.DataPropertyName = "StartTime";
                gtcEndTime.DataPropertyName = "EndTime";

                gtcStartTime.Visible = true;
                gtcEndTime.Visible = true;
            }
			else
			{
				// Clearing DataPropertyName unbinds the hidden time columns, so they no longer
				// read or write StartTime and EndTime. Passing true binds them again.
				gtcStartTime.DataPropertyName = "";
                gtcEndTime.DataPropertyName = "";

                gtcStartTime.Visible = false;
                gtcEndTime.Visible = false;
			}
        }

		/// <summary>
		/// This method runs the spellcheck on the grid
		/// </summary>
		/// <param name="objAxWSpell"></param>
		/// <param name="checkAll"></param>
		/// <returns></returns>
		public int CheckSpelling(AxWSPELLLib.AxWSpell objAxWSpell, bool checkAll)
		{
			return 0;
		}

		public void EndEdit()
		{
			// Commits any pending row edit from bindingSource into the bound table, and is skipped
			// while nothing is bound.
			if (bindingSource != null && bindingSource.DataSource != null)
			{
				bindingSource.EndEdit();
			}
		}
		#endregion
    }
}
