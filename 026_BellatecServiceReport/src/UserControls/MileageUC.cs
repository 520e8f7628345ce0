/*
 * Shows the mileage section: a grid bound through a BindingSource to the Mileage object's
 * MileageTable, with a charge-code combo column fed by its ChargeCodesTable, plus New, Delete and
 * Copy buttons. Assigning the Mileage property tears down the old bindings and, for a non-null
 * value, builds new ones. Labels and column headers are looked up by key at load and again
 * whenever CurrentLanguage changes to a different value. The button handlers switch
 * BindingSource.AllowNew on only around their own AddNew calls. Charge codes typed into the grid
 * are added to the charge-code table while the cell validates.
 */
using System;
using System.Windows.Forms;
using System.Data;
using AxWSPELLLib;
using Bellatec.ServiceReport.BusinessLayer;
using Bellatec.ServiceReport.Forms;
using Bellatec.ServiceReport.Utility;

namespace Bellatec.ServiceReport.UserControls
{
	/// <summary>
	/// Derives from BaseUserCtrl, which supplies grpContainer, lblSectionTitle, helpProvider and
	/// HandleDataGridViewError, since none of them is declared here.
	/// </summary>
	internal class MileageUC : BaseUserCtrl
	{
		#region Constants

		/// <summary>
		/// Label keys passed to LanguageManager.GetCurrentLanguageLabel in SetLabelNames; the shown
		/// text comes from the current language, not from these strings.
		/// </summary>
		private const string LBL_NEW = "str-NEW";
		private const string LBL_DELETE = "str-DELETE";
		private const string LBL_COPY = "str-COPY";

		private const string LBL_SECTION = "str-MILEAGE";
		private const string COL_EMP_ID = "str-EMPLOYEEID";
		private const string COL_EXP_DATE = "str-DATE";
		private const string COL_CHARGE_CODE = "str-CHARGECODE";
		private const string COL_QTY = "str-DISTANCE";
		private const string COL_VEHICLE = "str-VEHICLE";
        private const string LBL_ARE_YOU_SURE = "str-AREYOUSURE";

		/// <summary>
		/// Message keys; ERR_MSG_AREYOUSURE is the one shown by btnDelete_Click.
		/// </summary>
		private const string ERR_MSG_VALIDNUM = "str-10600";
		private const string ERR_MSG_POSITIVENUM = "str-10501";
		private const string ERR_MSG_ADDNEWROW = "str-10300";
		private const string ERR_MSG_INVALIDNUM = "str-10600";
        private const string ERR_MSG_AREYOUSURE = "str-10201";
        #endregion

        #region - Controls -

        private FrmCustomButton btnCopy;
        private FrmCustomButton btnDelete;
        private DataGridViewCustom dgvMileage;
        private FrmCustomButton btnNew;

        #endregion - Controls -

        #region Class Variables

        /// <summary>
        /// Sits between the grid and MileageTable. AllowNew stays false except inside btnNew_Click
        /// and btnCopy_Click.
        /// </summary>
        private BindingSource bindingSource = new BindingSource();
        /// <summary>
        /// Stays null until the Mileage property is set. The button handlers test
        /// bindingSource.DataSource rather than this field.
        /// </summary>
        private Mileage mMileage = null;
        private System.ComponentModel.IContainer components;
		/// <summary>
		/// The CurrentLanguage setter compares against this with Equals, so assigning an equal
		/// language does not relabel the control.
		/// </summary>
		private Bellatec.ServiceReport.BusinessLayer.Language mCurrentLanguage = new Bellatec.ServiceReport.BusinessLayer.Language("English", "09", "0009", true);

		#endregion
        /// <summary>
        /// Each column binds by DataPropertyName to a MileageTable column. With AutoGenerateColumns
        /// off, the grid shows only these five columns.
        /// </summary>
        private DataGridViewTextBoxColumn gtcEmployeeID;
        private DataGridViewTextBoxColumn gtcVehicle;
        private CalendarColumn gtcExpenseDate;
        private DataGridViewComboBoxColumn gccChargeCode;
        private DataGridViewTextBoxColumn gtcQuantity;
        #region Methods

		internal MileageUC()
		{
			InitializeComponent();
		}

		/// <summary>
		/// A failure while setting labels is logged as a warning, so the control still shows with
		/// its designer text.
		/// </summary>
		private void MileageUC_Load(object sender, System.EventArgs e)
		{
			try
			{
				SetLabelNames();
			}
			catch(Exception ex)
			{
				ExceptionWriter.WriteToDBLog((int)UserInterface.Mileage, (int)ErrorLevel.Warning,
					System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message);
			}
		}

		/// <summary>
		/// Runs at load and from the CurrentLanguage setter. Help is wired only when RegHelper
		/// returns a non-empty path, and that path is read a second time for HelpNamespace.
		/// </summary>
		private void SetLabelNames()
		{

			//buttons
			this.btnNew.Text = LanguageManager.GetCurrentLanguageLabel(LBL_NEW);
			this.btnDelete.Text = LanguageManager.GetCurrentLanguageLabel(LBL_DELETE);
			this.btnCopy.Text = LanguageManager.GetCurrentLanguageLabel(LBL_COPY);


			//section
			this.lblSectionTitle.Text = LanguageManager.GetCurrentLanguageLabel(LBL_SECTION);

			//columns
			this.gtcEmployeeID.HeaderText = LanguageManager.GetCurrentLanguageLabel(COL_EMP_ID);
			this.gtcVehicle.HeaderText = LanguageManager.GetCurrentLanguageLabel(COL_VEHICLE);
			this.gtcExpenseDate.HeaderText = LanguageManager.GetCurrentLanguageLabel(COL_EXP_DATE);
			this.gccChargeCode.HeaderText = LanguageManager.GetCurrentLanguageLabel(COL_CHARGE_CODE);
			this.gtcQuantity.HeaderText = LanguageManager.GetCurrentLanguageLabel(COL_QTY);
			
			// F1 help..
			string str = RegHelper.GetHelpFilePath();
			if (str != String.Empty)
			{
				this.helpProvider.HelpNamespace = RegHelper.GetHelpFilePath();
				this.helpProvider.SetHelpKeyword(this.grpContainer , "1200");
				this.helpProvider.SetHelpNavigator(this.grpContainer, HelpNavigator.Index);//sets help file to a topic on the Index page on the help file
				this.helpProvider.SetShowHelp(this.grpContainer, true);
				this.helpProvider.SetShowHelp(this,true);
			}
		}

		/// <summary>
		/// Releases the components container before the base class disposes the controls.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if( components != null )
					components.Dispose();
			}
			base.Dispose( disposing );
		}

		#endregion	//Methods

		#region properties
        public Bellatec.ServiceReport.BusinessLayer.Language CurrentLanguage
        {
            get { return mCurrentLanguage; }
            // Only a language that differs by Equals replaces the field and triggers
            // SetLabelNames.
            set
            {
                if (!mCurrentLanguage.Equals(value))
                {
                    mCurrentLanguage = value;
                    this.SetLabelNames();
                }
            }
        }
        public Mileage Mileage
		{
			get
			{
				return mMileage;
			}
			// The bindings are always cleared first, so no binding to the old table survives. A
			// null value leaves the grid unbound, which also makes New, Delete and Copy do
			// nothing.
			set
			{
				mMileage = value;

				ClearBinding();

				if (mMileage != null)
				{
					SetDataBinding();
				}
			}
		}

		protected override UserInterface UserInterfaceModule
		{
			get { return UserInterface.Mileage; }
        }

        #endregion

        #region - Initialize Component -

        /// <summary>
        /// Only the grid, its columns and the buttons are created here; grpContainer and
        /// lblSectionTitle already exist. AllowUserToDeleteRows is false, so rows can be removed
        /// only through btnDelete_Click and its confirmation.
        /// </summary>
        private void InitializeComponent()
        {
            this.gtcEmployeeID = new DataGridViewTextBoxColumn();
            this.gtcVehicle = new DataGridViewTextBoxColumn();
            this.gtcExpenseDate = new CalendarColumn();
            this.gccChargeCode = new DataGridViewComboBoxColumn();
            this.gtcQuantity = new DataGridViewTextBoxColumn();
            this.components = new System.ComponentModel.Container();
            this.dgvMileage = new DataGridViewCustom();
            this.btnNew = new FrmCustomButton();
            this.btnDelete = new FrmCustomButton();
            this.btnCopy = new FrmCustomButton();
            this.grpContainer.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvMileage)).BeginInit();
            this.SuspendLayout();
            // 
            // grpContainer
            // 
            this.grpContainer.Controls.Add(this.btnCopy);
            this.grpContainer.Controls.Add(this.btnDelete);
            this.grpContainer.Controls.Add(this.btnNew);
            this.grpContainer.Controls.Add(this.dgvMileage);
            this.grpContainer.Name = "grpContainer";
            this.grpContainer.Size = new System.Drawing.Size(885, 220);
            // 
            // lblSectionTitle
            // 
            this.lblSectionTitle.Name = "lblSectionTitle";
            this.lblSectionTitle.Text = "Mileage";
            // 
            // dgvMileage
            // 
            this.dgvMileage.Location = new System.Drawing.Point(10, 24);
            this.dgvMileage.Name = "dgvMileage";
            this.dgvMileage.Size = new System.Drawing.Size(845, 150);
            this.dgvMileage.TabIndex = 1;

            this.dgvMileage.ColumnHeadersDefaultCellStyle.WrapMode = DataGridViewTriState.False;
            this.dgvMileage.EditingControlShowing +=new DataGridViewEditingControlShowingEventHandler(dgvMileage_EditingControlShowing);
            this.dgvMileage.CellValidating +=new DataGridViewCellValidatingEventHandler(dgvMileage_CellValidating);
            this.dgvMileage.CellValidated +=new DataGridViewCellEventHandler(dgvMileage_CellValidated);
            this.dgvMileage.DataError+=new DataGridViewDataErrorEventHandler(dgvMileage_DataError);
            this.dgvMileage.CellLeave += new DataGridViewCellEventHandler(dgvMileage_CellLeave);
            this.dgvMileage.Columns.AddRange(new DataGridViewColumn[] { this.gtcEmployeeID, this.gtcVehicle, this.gtcExpenseDate, this.gccChargeCode, this.gtcQuantity });

            this.dgvMileage.SelectionMode = DataGridViewSelectionMode.RowHeaderSelect;
            this.dgvMileage.EditMode = DataGridViewEditMode.EditOnKeystrokeOrF2;
            this.dgvMileage.MultiSelect = false;
            this.dgvMileage.AutoGenerateColumns = false;
            this.dgvMileage.AllowUserToDeleteRows =  false;

            //
            //gtcEmployeeID
            //
            this.gtcEmployeeID.DataPropertyName = "EmployeeID";
            this.gtcEmployeeID.Width = 80;
            this.gtcEmployeeID.MaxInputLength = 50;
            
            //
            //gtcVehicle
            //
            this.gtcVehicle.DataPropertyName = "Vehicle";
            this.gtcVehicle.Width = 80;
            this.gtcVehicle.MaxInputLength = 5;
            //
            //gtcExpenseDate
            //
            this.gtcExpenseDate.DataPropertyName = "ExpenseDate";
            this.gtcExpenseDate.Width = 80;
            //
            //gccChargeCode
            //
            this.gccChargeCode.DataPropertyName = "ChargeCode";
            this.gccChargeCode.Width = 100;
            //
            //gtcQuantity
            //
            this.gtcQuantity.DataPropertyName = "Quantity";
            this.gtcQuantity.Width = 90;
            this.gtcQuantity.MaxInputLength = 9;
            // 
            // btnNew
            // 
            this.btnNew.BackColor = System.Drawing.SystemColors.Control;
            this.btnNew.Location = new System.Drawing.Point(354, 184);
            this.btnNew.Name = "btnNew";
            this.btnNew.TabIndex = 2;
            this.btnNew.Text = "New";
            this.btnNew.Click += new System.EventHandler(this.btnNew_Click);
            // 
            // btnDelete
            // 
            this.btnDelete.BackColor = System.Drawing.SystemColors.Control;
            this.btnDelete.Location = new System.Drawing.Point(454, 184);
            this.btnDelete.Name = "btnDelete";
            this.btnDelete.TabIndex = 3;
            this.btnDelete.Text = "Delete";
            this.btnDelete.Click += new System.EventHandler(this.btnDelete_Click);
            // 
            // btnCopy
            // 
            this.btnCopy.BackColor = System.Drawing.SystemColors.Control;
            this.btnCopy.Location = new System.Drawing.Point(554, 184);
            this.btnCopy.Name = "btnCopy";
            this.btnCopy.TabIndex = 4;
            this.btnCopy.Text = "Copy";
            this.btnCopy.Click += new System.EventHandler(this.btnCopy_Click);

            // 
            // MileageUC
            // 
            this.Name = "MileageUC";
            this.Size = new System.Drawing.Size(885, 252);
            this.Load += new System.EventHandler(this.MileageUC_Load);
            this.grpContainer.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dgvMileage)).EndInit();
            this.ResumeLayout(false);
        }

        #endregion

        #region Grid related

        /// <summary>
        /// Runs only with a non-null mMileage. The table is handed to bindingSource before the
        /// segment filter is reapplied and before the grid is bound, so the grid first sees the
        /// filtered view.
        /// </summary>
        private void SetDataBinding()
		{
			bindingSource.DataSource = mMileage.MileageTable;
			// Mono's binding source clears the view's filter when it takes the table: the
			// current segment's filter is set again.
			mMileage.SetCurrentSegmentAndOperation(mMileage.CurrentSegment, mMileage.CurrentOperation);
			this.dgvMileage.DataSource = bindingSource;
			bindingSource.AllowNew= false;

            this.gccChargeCode.DataSource = mMileage.ChargeCodesTable;
			// Display and value both use the first column, so the ChargeCode stored in a row is
			// the same text the combo shows.
			gccChargeCode.DisplayMember = mMileage.ChargeCodesTable.Columns[0].ColumnName;
			gccChargeCode.ValueMember = mMileage.ChargeCodesTable.Columns[0].ColumnName;
		}

		/// <summary>
		/// The combo column is unbound too, so its items cannot come from the previous Mileage's
		/// charge codes.
		/// </summary>
		private void ClearBinding()
		{
			this.dgvMileage.DataBindings.Clear();
			this.dgvMileage.DataSource = null;
			bindingSource.DataSource = null;
			this.gccChargeCode.DataSource = null;
		}

		
      
		/// <summary>
		/// AllowNew is switched on briefly because BindingSource.AddNew throws while it is false.
		/// The new row gets the Mileage's EmployeeID, today's date and quantity 0; Vehicle and
		/// ChargeCode are left unset.
		/// </summary>
		private void btnNew_Click(object sender, System.EventArgs e)
		{
            if (bindingSource.DataSource != null)
            {
                bindingSource.AllowNew = true;

                DataRowView drv = (DataRowView)bindingSource.AddNew();
                drv.BeginEdit();

                try
                {
                    drv["EmployeeID"] = mMileage.EmployeeID;
                    drv["ExpenseDate"] = DateTime.Today;
                    drv["Quantity"] = 0;

                    drv.EndEdit();
                }
                catch (Exception ex)
                {
                    // Discards the half-built row so no partly filled row stays in the table.
                    drv.CancelEdit();
                    ExceptionWriter.WriteToDBLog((int)UserInterface.Mileage, (int)ErrorLevel.Critical,
                      System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message);
                }
                bindingSource.AllowNew = false;

                this.dgvMileage.Refresh();
            }
		}

		/// <summary>
		/// Returns before touching the buttons when there is no current row. Otherwise all three
		/// buttons are disabled while the confirmation is open and re-enabled afterwards, whether
		/// the user answered Yes or No and whether or not the delete threw.
		/// </summary>
		private void btnDelete_Click(object sender, System.EventArgs e)
		{
            if (this.dgvMileage.CurrentRow == null) return;
            btnCopy.Enabled = false;
            btnDelete.Enabled = false;
            btnNew.Enabled = false;
            DialogResult dlgRslt = MsgBox.Show(ERR_MSG_AREYOUSURE, MsgBoxButtons.YesNo);
            if (dlgRslt == DialogResult.Yes)
            {
                try
                {
                    if (bindingSource.DataSource != null)
                    {
                        DataRowView drv = (DataRowView)bindingSource.Current;
                        if (drv != null)
                        {
                            // Commits any pending edit on the row before it is marked deleted.
                            drv.EndEdit();
                            drv.Delete();
                            // Called only after Delete succeeds.
                            mMileage.MarkDirty();
                        }
                    }
                }
                catch (Exception ex)
                {
                    ExceptionWriter.WriteToDBLog((int)UserInterface.Mileage, (int)ErrorLevel.Warning,
                       System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message);
                }
            }
            btnCopy.Enabled = true;
            btnDelete.Enabled = true;
            btnNew.Enabled = true;
		}

		/// <summary>
		/// Commits the current row's edit first, so its latest values are the ones copied into the
		/// new row added through the briefly enabled AddNew.
		/// </summary>
		private void btnCopy_Click(object sender, System.EventArgs e)
		{
			if(this.dgvMileage.CurrentRow == null) return;
            if (bindingSource.DataSource != null)
            {
                DataRowView drv = (DataRowView)bindingSource.Current;
                if (drv != null)
                {
                    try
                    {
                        drv.EndEdit();
                        bindingSource.AllowNew = true;
                        DataRowView drvNew = (DataRowView)bindingSource.AddNew();
                        drvNew.BeginEdit();
                        // Starts at index 1, so column 0 is not copied. For example, with six
                        // columns the new row takes values 1 to 5 and keeps its own value for
                        // column 0.
                        for (int i = 1; i < drv.Row.ItemArray.Length; i++)
                        {
                            drvNew[i] = drv.Row[i];
                        }
                        drvNew.EndEdit();
                        bindingSource.AllowNew = false;
                    }
                    catch (Exception ex)
                    {
                        ExceptionWriter.WriteToDBLog((int)UserInterface.Mileage, (int)ErrorLevel.Warning,
                         System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message);
                    }
                }
            }
		}

		/// <summary>
		/// The grid reuses editing controls between cells, so the integer handlers are removed
		/// every time and added back only for the quantity column. Without the removal they would
		/// pile up, or would stay attached when the same control edits another column.
		/// </summary>
		private void dgvMileage_EditingControlShowing(object sender, DataGridViewEditingControlShowingEventArgs e)
		{
            try
            {
                if (e.Control != null)
                {
                    ComboBox cb = e.Control as ComboBox;
                    TextBox tb = e.Control as TextBox;

                    //to eliminate duplicate methods of validating code in column: gccChargeCode
                    e.Control.KeyPress -= new KeyPressEventHandler(textboxInteger_KeyPress);
                    e.Control.Validating -= new System.ComponentModel.CancelEventHandler(this.textboxInteger_Validating);

                    if (this.dgvMileage.CurrentCellAddress.X == gccChargeCode.DisplayIndex)
                    {
                        // DropDown style lets the user type a charge code that is not in the list,
                        // up to 50 characters.
                        cb.DropDownStyle = ComboBoxStyle.DropDown;
                        cb.MaxLength = 50;
                    }
                    // To use numeric editing.
                    if (this.dgvMileage.CurrentCellAddress.X == gtcQuantity.DisplayIndex)
                    {
                        tb.KeyPress += new KeyPressEventHandler(textboxInteger_KeyPress);
                        tb.Validating += new System.ComponentModel.CancelEventHandler(this.textboxInteger_Validating);
                    }
                }
            }
            catch (Exception ex)
            {
                ExceptionWriter.WriteToDBLog((int)UserInterface.Mileage, (int)ErrorLevel.Critical,
                   System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message);
            }
		}

		private void dgvMileage_CellLeave(object sender, DataGridViewCellEventArgs e)
		{
            //This fully exits a date edit with time on cell leave
            if (dgvMileage.EditingControl is CalendarEditingControl || dgvMileage.EditingControl is TimeEditingControl)
            {
                // Moves focus off the calendar or time editor onto the grid's editing panel.
                dgvMileage.EditingPanel.Select();
            }
		}

		/// <summary>
		/// For the charge-code column, the typed text is added to ChargeCodesTable before it is
		/// written to the cell, so the value exists among the combo's items. Other columns pass
		/// through unchanged.
		/// </summary>
		private void dgvMileage_CellValidating(object sender, DataGridViewCellValidatingEventArgs e)
		{
            try
            {
                if (e != null)
                {
                    if (e.ColumnIndex == gccChargeCode.DisplayIndex)
                    {
                        object obj = dgvMileage.CurrentCell.EditedFormattedValue;

                        mMileage.AddRowToChargeCodeTable(obj);
                        dgvMileage.CurrentCell.Value = obj;
                    }
                }
            }
            catch (Exception ex)
            {
                ExceptionWriter.WriteToDBLog((int)UserInterface.Mileage, (int)ErrorLevel.Critical,
                   System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message);
            }
		}

		private void dgvMileage_DataError(object sender, DataGridViewDataErrorEventArgs anError)
		{
			HandleDataGridViewError(sender, anError);
        }

		/// <summary>
		/// Clears the row's error text once any cell in it passes validation.
		/// </summary>
		private void dgvMileage_CellValidated(object sender, DataGridViewCellEventArgs e)
		{
			this.dgvMileage.Rows[e.RowIndex].ErrorText = string.Empty;
		}

        #endregion

        #region Pass To BL
        /// <summary>
        /// Does nothing until a Mileage is set; failures are logged instead of thrown.
        /// </summary>
        public void LoadChargeCodesFromPreferences()
		    {
			    try
			    {
				    if( mMileage != null )
				    {
					    mMileage.ReadChargeCodesFromPreferences();
                    }
			    }
			    catch(Exception ex)
			    {
				    ExceptionWriter.WriteToDBLog((int)UserInterface.Expenses, (int)ErrorLevel.Critical,
					    System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message);
                }
		    }

        /// <summary>
        /// Commits the grid's pending row edit into MileageTable so callers read current values.
        /// Nothing happens while the control is unbound.
        /// </summary>
        public void EndEdit()
        {
            if (bindingSource != null && bindingSource.DataSource != null)
            {
                bindingSource.EndEdit();
            }
        }

        #endregion

        #region Check Spelling
        /// <summary>
		/// Entry point to check spelling, intended to be called by a higher-level object.  Returns
		/// number of words checked; this section has none to check.
		/// </summary>
		/// <returns></returns>
		public int CheckSpelling( AxWSPELLLib.AxWSpell objAxWSpell, bool checkAll )
		{
            // This section has no free text, so the spell-checker is not used.
            return 0;
		}
		#endregion CheckSpelling
	}
}
