/*
 * A Windows Forms user control that edits the failure-part rows of a PartCausingFailure object in
 * a grid with New, Delete and Copy buttons. Assigning PCF binds the grid to the object's
 * PartCausingFailureTable and fills the part number and part name combo columns from its lookup
 * tables. On Load, and again whenever CurrentLanguage changes, the labels, the yes/no list and the
 * primary and secondary failure-code lists are rebuilt from language resources and an XML file.
 * While a cell is edited, handlers hooked per cell keep the row consistent: picking a part copies
 * its data from the SIS table into the row, and the primary and secondary reason columns constrain
 * each other. Almost every handler logs exceptions to the database log instead of letting them
 * reach the user.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Data;
using Bellatec.ServiceReport.BusinessLayer;
using Bellatec.ServiceReport.Utility;
using Bellatec.ServiceReport.Forms;
using System.Reflection;

namespace Bellatec.ServiceReport.UserControls
{
    /// <summary>
    /// Summary description for PartCausingFailure.
    /// </summary>
    internal class PartCausingFailureUC : BaseUserCtrl
    {
        #region Constants

        /// <summary>
        /// Name of the table in the failure-code XML file that holds the primary reasons.
        /// </summary>
        private const string STR_PRIMARY = "Primary";
        /// <summary>
        /// Name of the table in the failure-code XML file that holds the secondary reasons, each
        /// carrying Filter1 and Filter2 columns.
        /// </summary>
        private const string STR_SECONDARY = "Secondary";
        private const string STR_STRINGS = "Strings";
        private const string STR_RELATIONS = "Relations";
        private const string STR_DEFAULT_ROW_FILTER = "Filter2 = 'str-X'";
        /// <summary>
        /// Filter key used when the row has no primary reason, so the secondary list is narrowed to
        /// rows tagged with it.
        /// </summary>
        private const string STR_X = "str-X";
        /// <summary>
        /// Pieces of the secondary-list filter; with key str-B they join to "Filter1 = 'str-B' or
        /// Filter2 = 'str-B'".
        /// </summary>
        private const string STR_FILTER1 = "Filter1 = '";
        private const string STR_FILTER2 = "' or Filter2 = '";
        private const string STR_QUOTE = "'";
        private const string T_DROPDOWNVALUES = "DropDownValues";

        /// <summary>
        /// The "NEW" label resource key, which corresponds to a string resource in the properties files.
        /// </summary>
        private const string LBL_NEW = "str-NEW";
        /// <summary>
        /// The "DELETE" label resource key, which corresponds to a string resource in the properties files.
        /// </summary>
        private const string LBL_DELETE = "str-DELETE";
        /// <summary>
        /// The "COPY" label resource key, which corresponds to a string resource in the properties files.
        /// </summary>
        private const string LBL_COPY = "str-COPY";
        /// <summary>
        /// The section title label resource key, which corresponds to a string resource in the properties files.
        /// </summary>
        private const string LBL_SECTION = "str-PARTCAUSING";
        /// <summary>
        /// The "SEGMENT ID" label resource key, which corresponds to a string resource in the properties files.
        /// </summary>
        private const string COL_SEGMENTID = "str-SEGMENTID";
        /// <summary>
        /// The "PART NUMBER" label resource key, which corresponds to a string resource in the properties files.
        /// </summary>
        private const string COL_PARTNUMBER = "str-PARTNUMBER";
        /// <summary>
        /// The "PART NAME" label resource key, which corresponds to a string resource in the properties files.
        /// </summary>
        private const string COL_PARTNAME = "str-PARTNAME";
        /// <summary>
        /// The "QUANTITY" label resource key, which corresponds to a string resource in the properties files.
        /// </summary>
        private const string COL_QTY = "str-QTY";
        /// <summary>
        /// The "PRIMARY" label resource key, which corresponds to a string resource in the properties files.
        /// </summary>
        private const string COL_PRIMARY = "str-PRIMARY";
        /// <summary>
        /// The "SECONDARY" label resource key, which corresponds to a string resource in the properties files.
        /// </summary>
        private const string COL_SECONDARY = "str-SECONDARY";
        /// <summary>
        /// The "GROUP NUMBER" label resource key, which corresponds to a string resource in the properties files.
        /// </summary>
        private const string COL_GROUPNUMBER = "str-GROUPNUMBER";
        /// <summary>
        /// The "GROUP NAME" label resource key, which corresponds to a string resource in the properties files.
        /// </summary>
        private const string COL_GROUPNAME = "str-GROUPNAME";
        /// <summary>
        /// The "SMCS" label resource key, which corresponds to a string resource in the properties files.
        /// </summary>
        private const string COL_SMCS = "str-SMCS";
        /// <summary>
        /// The "PRODUCT INOPERABLE" label resource key, which corresponds to a string resource in the properties files.
        /// </summary>
        private const string COL_PRODINOPERABLE = "str-PRODUCTINOPERABLE";
        /// <summary>
        /// The "CAT PART" label resource key, which corresponds to a string resource in the properties files.
        /// </summary>
        private const string COL_CAT = "str-CAT";
        /// <summary>
        /// The "COMMENTS" label resource key, which corresponds to a string resource in the properties files.
        /// </summary>
        private const string COL_COMMENTS = "str-COMMENTS";
        /// <summary>
        /// The "YES" label resource key, which corresponds to a string resource in the properties files.
        /// </summary>
        private const string LBL_YES = "str-YES";
        /// <summary>
        /// The "NO" label resource key, which corresponds to a string resource in the properties files.
        /// </summary>
        private const string LBL_NO = "str-NO";
        /// <summary>
        /// Warning message when the user tries to remove a row in the Part Causing Failure section.
        /// </summary>
        private const string LBL_ARE_YOU_SURE = "str-AREYOUSURE";
        /// <summary>
        /// Error message when the value in the Quantity cell is blank or not a valid integer.
        /// </summary>
        private const string ERR_MSG_VALIDNUM = "str-10600";
        /// <summary>
        /// Error message when the value in the Quantity cell is not a positive integer.
        /// </summary>
        private const string ERR_MSG_POSITIVENUM = "str-10501";
        /// <summary>
        /// Error message on a message box.
        /// </summary>
        private const string ERR_MSG_AREYOUSURE = "str-10201";
        /// <summary>
        /// The key prefix associated with label names.
        /// </summary>
        private const string STR_PREFIX = "str-";
        #endregion Constants

        #region Member Variables
        private DataGridViewCustom dgvPartCausingFailure;
        private FrmCustomButton btnNew;
        private FrmCustomButton btnDelete;
        private FrmCustomButton btnCopy;
        private System.Windows.Forms.DataGridViewTextBoxColumn gtcQuantity;
        private System.Windows.Forms.DataGridViewTextBoxColumn gtcGroupNumber;
        private System.Windows.Forms.DataGridViewTextBoxColumn gtcGroupName;
        private System.Windows.Forms.DataGridViewTextBoxColumn gtcSMCS;
        private System.Windows.Forms.DataGridViewTextBoxColumn gtcComments;

        //Field names defined in the class PartFailed (a table containing information for part that caused Failure
        private DataGridViewComboBoxColumn gccPartNumber;
        private DataGridViewComboBoxColumn gccPartName;
        private DataGridViewComboBoxColumn gccPrimary;
        private DataGridViewComboBoxColumn gccSecondary;
        private DataGridViewComboBoxColumn gccProdInoperable;
        private DataGridViewCheckBoxColumn gccCAT;
        private System.ComponentModel.IContainer components;

        /// <summary>
        /// The business object being edited; null until PCF is assigned, and most handlers
        /// dereference it without a null check.
        /// </summary>
        private PartCausingFailure mPartFailed;
        /// <summary>
        /// Primary reasons from the XML file, sorted by Name; searched by ID when a secondary
        /// reason implies its primary.
        /// </summary>
        readonly BindingSource bindingSourcePrimary = new BindingSource();
        /// <summary>
        /// Full, unfiltered secondary reasons; the secondary column shows this list except while
        /// one of its cells is being edited.
        /// </summary>
        readonly BindingSource bindingSourceSecondary = new BindingSource();
        /// <summary>
        /// Secondary reasons seen through a separate DataView, so filtering it leaves
        /// bindingSourceSecondary's list whole.
        /// </summary>
        readonly BindingSource bindingSourceSecondaryFiltered = new BindingSource();
        /// <summary>
        /// Binds the grid to PartCausingFailureTable; its Current row is the row every button and
        /// handler works on.
        /// </summary>
        readonly BindingSource bindingSource = new BindingSource();
        /// <summary>
        /// Part lookup rows that the part combos switch to on drop-down and that
        /// SelectionChangeCommitted indexes into.
        /// </summary>
        readonly BindingSource bindingSourceSISTable = new BindingSource();
        readonly BindingSource bindingSourceAllPartNumbersTable = new BindingSource();
        readonly BindingSource bindingSourceAllPartNamesTable = new BindingSource();
        /// <summary>
        /// Starts as English; the CurrentLanguage setter compares with Equals, so assigning an
        /// equal language does not reload anything.
        /// </summary>
        private Language mCurrentLanguage = new Language("English", "09", "0009", true);
        #endregion Member Variables

        #region Constructors

        public PartCausingFailureUC()
        {
            //This call is required by the Windows.Forms Designer.
            InitializeComponent();
        }
        #endregion Constructors

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // Releases designer components only on an explicit Dispose, not from the finalizer
            // path.
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }


        /// <summary>
        /// Runs once when the control loads; the steps depend on LanguageManager's current
        /// language.
        /// </summary>
        private void PartCausingFailureUC_Load(object sender, System.EventArgs e)
        {
            try
            {
                // Any exception from these three steps is logged and the remaining steps are
                // skipped, leaving those labels or lists unset.
                SetLabelNames();
                PopulateProductInoperableCombo();
                LoadFailureCodes();
            }
            catch (Exception ex)
            {
                ExceptionWriter.WriteToDBLog((int)SRApplicationModule.PartCausingFailureManager, (int)Errors.GeneralError, MethodBase.GetCurrentMethod().Name, ex.Message);
            }
        }

        /// <summary>
        /// Assigns new labels to the buttons and column headers. 
        /// </summary>
        private void SetLabelNames()
        {
            // Every text here is looked up by resource key, so calling this again after a language
            // change replaces all labels.
            lblSectionTitle.Text = LanguageManager.GetCurrentLanguageLabel(LBL_SECTION);

            btnNew.Text = LanguageManager.GetCurrentLanguageLabel(LBL_NEW);
            btnDelete.Text = LanguageManager.GetCurrentLanguageLabel(LBL_DELETE);
            btnCopy.Text = LanguageManager.GetCurrentLanguageLabel(LBL_COPY);

            
            gccPartNumber.HeaderText = LanguageManager.GetCurrentLanguageLabel(COL_PARTNUMBER);
            gccPartName.HeaderText = LanguageManager.GetCurrentLanguageLabel(COL_PARTNAME);
            gtcQuantity.HeaderText = LanguageManager.GetCurrentLanguageLabel(COL_QTY);
            gccPrimary.HeaderText = LanguageManager.GetCurrentLanguageLabel(COL_PRIMARY);
            gccSecondary.HeaderText = LanguageManager.GetCurrentLanguageLabel(COL_SECONDARY);
            gtcGroupNumber.HeaderText = LanguageManager.GetCurrentLanguageLabel(COL_GROUPNUMBER);
            gtcGroupName.HeaderText = LanguageManager.GetCurrentLanguageLabel(COL_GROUPNAME);
            gtcSMCS.HeaderText = LanguageManager.GetCurrentLanguageLabel(COL_SMCS);
            gccProdInoperable.HeaderText = LanguageManager.GetCurrentLanguageLabel(COL_PRODINOPERABLE);
            gccCAT.HeaderText = LanguageManager.GetCurrentLanguageLabel(COL_CAT);
            gtcComments.HeaderText = LanguageManager.GetCurrentLanguageLabel(COL_COMMENTS);

            // Set help path
            string helpPath = RegHelper.GetHelpFilePath();
            // Help is wired to the container and the control only when a help file path is
            // configured; with an empty path F1 help stays off.
            if (helpPath != string.Empty)
            {
                helpProvider.HelpNamespace = RegHelper.GetHelpFilePath();
                helpProvider.SetHelpKeyword(grpContainer, "1200");
                helpProvider.SetHelpNavigator(grpContainer, HelpNavigator.Index);
                helpProvider.SetShowHelp(grpContainer, true);
                helpProvider.SetShowHelp(this, true);
            }
        }

        #region Component Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.dgvPartCausingFailure = new DataGridViewCustom();
            this.gccPartNumber = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.gccPartName = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.gccPrimary = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.gccSecondary = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.gccProdInoperable = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.gtcQuantity = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.gtcComments = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.gtcGroupNumber = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.gtcGroupName = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.gtcSMCS = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.gccCAT = new System.Windows.Forms.DataGridViewCheckBoxColumn();
            this.btnNew = new FrmCustomButton();
            this.btnDelete = new FrmCustomButton();
            this.btnCopy = new FrmCustomButton();
            this.grpContainer.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvPartCausingFailure)).BeginInit();
            // 
            // grpContainer
            // 
            this.grpContainer.Controls.Add(this.btnCopy);
            this.grpContainer.Controls.Add(this.btnDelete);
            this.grpContainer.Controls.Add(this.btnNew);
            this.grpContainer.Controls.Add(this.dgvPartCausingFailure);
            this.grpContainer.Name = "grpContainer";
            this.grpContainer.Size = new System.Drawing.Size(885, 220);
            // 
            // lblSectionTitle
            // 
            this.lblSectionTitle.Name = "lblSectionTitle";
            this.lblSectionTitle.Text = "      Part Causing Failure";
            // 
            // dgvPartCausingFailure
            // 
            this.dgvPartCausingFailure.Location = new System.Drawing.Point(10, 24);
            this.dgvPartCausingFailure.Name = "dgvPartCausingFailure";
            this.dgvPartCausingFailure.Size = new System.Drawing.Size(845, 150);
            this.dgvPartCausingFailure.TabIndex = 0;
            this.dgvPartCausingFailure.SelectionMode = DataGridViewSelectionMode.RowHeaderSelect;
            this.dgvPartCausingFailure.EditMode = DataGridViewEditMode.EditOnKeystrokeOrF2;
            this.dgvPartCausingFailure.MultiSelect = false;
            this.dgvPartCausingFailure.AutoGenerateColumns = false;
            dgvPartCausingFailure.ColumnHeadersDefaultCellStyle.WrapMode = DataGridViewTriState.False;
            this.dgvPartCausingFailure.DataError += new System.Windows.Forms.DataGridViewDataErrorEventHandler(this.dgvPartCausingFailure_DataError);
            this.dgvPartCausingFailure.EditingControlShowing += new System.Windows.Forms.DataGridViewEditingControlShowingEventHandler(this.dgvPartCausingFailure_EditingControlShowing);
            this.dgvPartCausingFailure.CellEndEdit += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvPartCausingFailure_CellEndEdit);
            this.dgvPartCausingFailure.CellBeginEdit += new System.Windows.Forms.DataGridViewCellCancelEventHandler(this.dgvPartCausingFailure_CellBeginEdit);
            this.dgvPartCausingFailure.CellValidating += new System.Windows.Forms.DataGridViewCellValidatingEventHandler(this.dgvPartCausingFailure_CellValidating);
            this.dgvPartCausingFailure.CellValidated += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvPartCausingFailure_CellValidated);
            this.dgvPartCausingFailure.AllowUserToDeleteRows = false;
            this.dgvPartCausingFailure.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
                this.gccPartNumber,
                this.gccPartName,
                this.gtcQuantity,
                this.gtcSMCS,
                this.gccPrimary,
                this.gccSecondary,
                this.gtcGroupNumber,
                this.gtcGroupName,
                this.gccProdInoperable,
                this.gccCAT,
                this.gtcComments
            });

            gccPartNumber.DataPropertyName = "PartNumber";
            gccPartNumber.Width = 85;
            gccPartNumber.DropDownWidth = 250;
            gccPartNumber.AutoComplete = false;

            gccPartName.DataPropertyName = "PartName";
            gccPartName.Width = 85;
            gccPartName.DropDownWidth = 250;
            gccPartName.AutoComplete = false;

            gtcQuantity.DataPropertyName = "Quantity";
            gtcQuantity.Width = 35;
            gtcQuantity.MaxInputLength = 10;
            gccPrimary.DataPropertyName = "PrimaryReason";
            gccPrimary.Width = 92;
            gccPrimary.DropDownWidth = 200;
            gccSecondary.DataPropertyName = "SecondaryReason";
            gccSecondary.Width = 92;
            gccSecondary.DropDownWidth = 200;
            gtcGroupNumber.DataPropertyName = "GroupNumber";
            gtcGroupNumber.Width = 80;
            gtcGroupNumber.MaxInputLength = 50;
            gtcGroupName.DataPropertyName = "GroupName";
            gtcGroupName.Width = 80;
            gtcGroupName.MaxInputLength = 50;
            gtcSMCS.DataPropertyName = "SMCS";
            gtcSMCS.Width = 50;
            gtcSMCS.MaxInputLength = 4;
            gccProdInoperable.DataPropertyName = "ProductInoperable";
            gccProdInoperable.Width = 60;
            gccCAT.DataPropertyName = "CAT";
            gccCAT.Width = 60;
            gtcComments.DataPropertyName = "PartFailureComments";
            gtcComments.Width = 83;
            gtcComments.MaxInputLength = 20;

            // 
            // btnNew
            // 
            this.btnNew.BackColor = SystemColors.Control;
            this.btnNew.Location = new System.Drawing.Point(356, 186);
            this.btnNew.Name = "btnNew";
            this.btnNew.TabIndex = 1;
            this.btnNew.Text = "New";
            this.btnNew.Click += new System.EventHandler(this.btnNew_Click);
            // 
            // btnDelete
            // 
            this.btnDelete.BackColor = SystemColors.Control;
            this.btnDelete.Location = new System.Drawing.Point(456, 186);
            this.btnDelete.Name = "btnDelete";
            this.btnDelete.TabIndex = 2;
            this.btnDelete.Text = "Delete";
            this.btnDelete.Click += new System.EventHandler(this.btnDelete_Click);
            // 
            // btnCopy
            // 
            this.btnCopy.BackColor = SystemColors.Control;
            this.btnCopy.Location = new System.Drawing.Point(556, 186);
            this.btnCopy.Name = "btnCopy";
            this.btnCopy.TabIndex = 3;
            this.btnCopy.Text = "Copy";
            this.btnCopy.Click += new System.EventHandler(this.btnCopy_Click);
            // 
            // PartCausingFailureUC
            // 
            this.Name = "PartCausingFailureUC";
            this.Size = new System.Drawing.Size(885, 252);
            this.Load += new System.EventHandler(this.PartCausingFailureUC_Load);
            this.grpContainer.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dgvPartCausingFailure)).EndInit();
        }
        #endregion

        #region Properties
        /// <summary>
        /// Current language of the control; setting a different one rebuilds the labels, the yes/no
        /// list and the failure-code lists in the same order as Load does.
        /// </summary>
        public Language CurrentLanguage
        {
            get
            {
                return mCurrentLanguage;
            }
            set
            {
                if (!mCurrentLanguage.Equals(value))
                {
                    mCurrentLanguage = value;
                    SetLabelNames();
                    PopulateProductInoperableCombo();
                    LoadFailureCodes();
                }
            }
        }

        protected override UserInterface UserInterfaceModule
        {
            get
            {
                return UserInterface.PartCausingFailure;
            }
        }

        /// <summary>
        /// The business object shown in the grid; setting it always clears the old combo bindings
        /// and rebinds only when the new value is not null.
        /// </summary>
        public PartCausingFailure PCF
        {
            get
            {
                return mPartFailed;
            }
            set
            {
                mPartFailed = value;
                ClearDataBinding();
                if (mPartFailed != null)
                {
                    SetDataBinding();
                }
            }
        }
        #endregion properties

        #region Data Binding Methods

        /// <summary>
        /// Called only from the PCF setter with mPartFailed known to be non-null.
        /// </summary>
        private void SetDataBinding()
        {
            bindingSourceSISTable.DataSource = mPartFailed.SISTable;
            bindingSourceAllPartNumbersTable.DataSource = mPartFailed.AllPartNumbersTable;
            bindingSourceAllPartNamesTable.DataSource = mPartFailed.AllPartNamesTable;

            // The part combo columns get their lists before the grid is bound, so existing
            // PartNumber and PartName values can be matched against items when the rows appear.
            gccPartNumber.DataSource = bindingSourceAllPartNumbersTable;
            gccPartNumber.DisplayMember = "PartNumber";
            gccPartNumber.ValueMember = "PartNumber";

            gccPartName.DataSource = bindingSourceAllPartNamesTable;
            gccPartName.DisplayMember = "PartName";
            gccPartName.ValueMember = "PartName";

            bindingSource.DataSource = mPartFailed.PartCausingFailureTable;
            // Mono's binding source clears the view's filter when it takes the table: the
            // current segment's filter is set again.
            mPartFailed.CurrentSegment = mPartFailed.CurrentSegment;
            dgvPartCausingFailure.DataSource = bindingSource;

            // With AllowNew false the grid shows no blank new-row line; rows are only added
            // through the New and Copy buttons.
            bindingSource.AllowNew = false;
        }

        /// <summary>
        /// Removes the combo lists from the part columns; the grid's own DataSource is set again by
        /// SetDataBinding when a new object arrives.
        /// </summary>
        private void ClearDataBinding()
        {
            dgvPartCausingFailure.DataBindings.Clear();
            gccPartNumber.DataSource = null;
            gccPartName.DataSource = null;
        }
        #endregion db Methods

        #region Button Event Handlers



        /// <summary>
        /// Adds a new row with Quantity 1 and CAT checked; does nothing when no table is bound yet.
        /// </summary>
        private void btnNew_Click(object sender, System.EventArgs e)
        {
            if (bindingSource.DataSource != null)
            {
                // BindingSource.AddNew throws while AllowNew is false, so it is opened just for
                // this call and closed again in finally.
                bindingSource.AllowNew = true;
                DataRowView drv = (DataRowView)bindingSource.AddNew();
                try
                {
                    drv["Quantity"] = 1;    // default to 1
                    drv["CAT"] = true;      // default to true
                    // EndEdit commits the row to the table; if setting either default fails,
                    // CancelEdit discards the half-built row instead.
                    drv.EndEdit();
                }
                catch (Exception exError)
                {
                    drv.CancelEdit();
                    ExceptionWriter.WriteToDBLog((int)SRApplicationModule.PartCausingFailureManager, (int)Errors.ControlDataBindingError, MethodBase.GetCurrentMethod().Name, exError.Message);
                }
                finally
                {
                    bindingSource.AllowNew = false;
                }
            }
        }

        /// <summary>
        /// Deletes the current row after a yes/no confirmation; with no current row it returns
        /// without asking.
        /// </summary>
        private void btnDelete_Click(object sender, System.EventArgs e)
        {
            if (dgvPartCausingFailure.CurrentRow == null)
                return;

            // The buttons stay disabled while the confirmation box is open and are enabled again
            // whether the user answers yes or no.
            btnCopy.Enabled = false;
            btnDelete.Enabled = false;
            btnNew.Enabled = false;

            //Display a message saying "Are you sure you want to delete this record?" when the user hits on the Delete button
            DialogResult result = MsgBox.Show(ERR_MSG_AREYOUSURE, MsgBoxButtons.YesNo);
            if (result == System.Windows.Forms.DialogResult.Yes)
            {
                try
                {
                    //if result is yes, we are allowing the users to delte the row from the data grid, so that it will not be saved in db
                    if (bindingSource.DataSource != null)
                    {
                        DataRowView drv = (DataRowView)bindingSource.Current;
                        if (drv != null)
                        {
                            // Committing pending edits first lets Delete act on the committed row;
                            // MarkDirty then flags the business object as changed, since a
                            // deletion alone may not do that.
                            drv.EndEdit();
                            drv.Delete();
                            mPartFailed.MarkDirty();
                        }
                    }
                }
                catch (Exception exError)
                {
                    ExceptionWriter.WriteToDBLog((int)SRApplicationModule.PartCausingFailureManager, (int)Errors.GeneralError, MethodBase.GetCurrentMethod().Name, exError.Message);
                }
            }

            btnCopy.Enabled = true;
            btnDelete.Enabled = true;
            btnNew.Enabled = true;

        }

        /// <summary>
        /// Duplicates the current row into a new row of the same table.
        /// </summary>
        private void btnCopy_Click(object sender, System.EventArgs e)
        {
            if (dgvPartCausingFailure.CurrentRow == null)
                return;

            if (bindingSource.DataSource != null)
            {
                try
                {
                    DataRowView sourceRow = (DataRowView)bindingSource.Current;
                    if (sourceRow != null)
                    {
                        // The source row is committed first so the copy takes values the user has
                        // typed but not yet committed.
                        sourceRow.EndEdit();

                        bindingSource.AllowNew = true;
                        DataRowView destRow = (DataRowView)bindingSource.AddNew();
                        destRow.BeginEdit();
                        // Starts at 1, so column 0 of the new row keeps whatever AddNew gave it;
                        // every other column is copied by position, e.g. a 10-column table copies
                        // columns 1 to 9.
                        for (int i = 1; i < sourceRow.Row.ItemArray.Length; i++)
                        {
                            destRow[i] = sourceRow.Row[i];
                        }
                        // New rows are closed off again before EndEdit, matching btnNew_Click.
                        bindingSource.AllowNew = false;
                        destRow.EndEdit();
                    }
                }
                catch (Exception exError)
                {
                    ExceptionWriter.WriteToDBLog((int)SRApplicationModule.PartCausingFailureManager, (int)Errors.GeneralError, MethodBase.GetCurrentMethod().Name, exError.Message);
                }
            }
        }

        #endregion

        #region Event Handlers


        private void dgvPartCausingFailure_DataError(object sender, System.Windows.Forms.DataGridViewDataErrorEventArgs anError)
        {
            // Passes grid data errors, such as a combo value not found in its list, to the shared
            // handler instead of the default error dialog.
            HandleDataGridViewError(sender, anError);
        }

        private void dgvPartCausingFailure_CellValidated(object sender, DataGridViewCellEventArgs e)
        {
            // Clears the row error text once a cell passes validation.
            dgvPartCausingFailure.Rows[e.RowIndex].ErrorText = string.Empty;
        }

        /// <summary>
        /// Undoes what CellBeginEdit did for the secondary column: the cell goes back to the full
        /// list and the filter is dropped, so values in other rows still resolve against all
        /// secondary reasons.
        /// </summary>
        private void dgvPartCausingFailure_CellEndEdit(object sender, DataGridViewCellEventArgs e)
        {
            try
            {
                if (e.ColumnIndex == gccSecondary.Index)
                {
                    DataGridViewComboBoxCell dgvComboBoxCell = (DataGridViewComboBoxCell)dgvPartCausingFailure[e.ColumnIndex, e.RowIndex];
                    dgvComboBoxCell.DataSource = bindingSourceSecondary;
                    bindingSourceSecondaryFiltered.RemoveFilter();
                }
            }
            catch (Exception exError)
            {
                ExceptionWriter.WriteToDBLog((int)SRApplicationModule.PartCausingFailureManager, (int)Errors.GeneralError, MethodBase.GetCurrentMethod().Name, exError.Message);
            }
        }

        /// <summary>
        /// For the secondary column, narrows the cell's list to the secondary reasons that match
        /// the row's primary reason.
        /// </summary>
        private void dgvPartCausingFailure_CellBeginEdit(object sender, DataGridViewCellCancelEventArgs e)
        {
            try
            {
                if (e.ColumnIndex == gccSecondary.Index)
                {
                    DataGridViewComboBoxCell dgvComboBoxCell = (DataGridViewComboBoxCell)dgvPartCausingFailure[e.ColumnIndex, e.RowIndex];

                    DataRowView drv = (DataRowView)bindingSource.Current;
                    if (drv != null)
                    {
                        string primaryFilter = drv["PrimaryReason"].ToString();
                        string filter;
                        if (primaryFilter.Length > 0)
                        {
                            // The key is the prefix plus the first character of the primary name:
                            // a primary starting with B gives str-B and the filter "Filter1 =
                            // 'str-B' or Filter2 = 'str-B'"; an empty primary gives str-X.
                            filter = STR_PREFIX + primaryFilter.Substring(0, 1);
                        }
                        else
                        {
                            filter = STR_X;
                        }

                        string filterString = STR_FILTER1 + filter + STR_FILTER2 + filter + STR_QUOTE;
                        bindingSourceSecondaryFiltered.Filter = filterString;

                        // If the row's current secondary reason is not in the narrowed list it is
                        // cleared, so the cell does not hold a value its new list cannot show.
                        if (bindingSourceSecondaryFiltered.Find("Name", drv["SecondaryReason"]) <= -1)
                        {
                            drv["SecondaryReason"] = string.Empty;
                        }

                        // The filtered list takes effect only for this cell while it is edited;
                        // CellEndEdit restores the full list.
                        dgvComboBoxCell.DataSource = bindingSourceSecondaryFiltered;
                    }
                }
            }
            catch (Exception exError)
            {
                ExceptionWriter.WriteToDBLog((int)SRApplicationModule.PartCausingFailureManager, (int)Errors.GeneralError, MethodBase.GetCurrentMethod().Name, exError.Message);
            }
        }

        /// <summary>
        /// Attaches handlers to the editing control for the column being edited; the grid reuses
        /// editing controls across cells, so all handlers are detached first, which is a no-op for
        /// any that are not attached.
        /// </summary>
        private void dgvPartCausingFailure_EditingControlShowing(object sender, DataGridViewEditingControlShowingEventArgs e)
        {
            try
            {
                // Enable hook as appropriate
                // remove/add them per edit to prevent event stacking

                if (e.Control != null)
                {
                    // combo is null when the editor is a text box and tb is null when it is a
                    // combo, so each column block below must only match columns of the right kind.
                    ComboBox combo = e.Control as ComboBox;
                    TextBox tb = e.Control as TextBox;
                    e.Control.KeyPress -= new KeyPressEventHandler(textboxNumeric_KeyPress);
                    e.Control.Validating -= new CancelEventHandler(textboxNumeric_Validating);
                    e.Control.KeyPress -= new KeyPressEventHandler(textboxAlphanumeric_KeyPress);
                    e.Control.Validating -= new CancelEventHandler(textboxAlphanumeric_Validating);
                    if (combo != null)
                    {
                        combo.SelectionChangeCommitted -= new EventHandler(gccPartNameOrNumber_SelectionChangeCommitted);
                        combo.SelectionChangeCommitted -= new EventHandler(gccSecondary_SelectionChangeCommitted);
                        combo.SelectionChangeCommitted -= new EventHandler(gccPrimary_SelectionChangeCommitted);
                        combo.KeyDown -= new KeyEventHandler(gccPartNameOrNumber_KeyDown);
                    
                        combo.DropDown -= new EventHandler(gccPartName_DropDown);
                        combo.DropDown -= new EventHandler(gccPartNumber_DropDown);
                    }

                    // CurrentCellAddress.X is a column index compared against DisplayIndex, so
                    // these checks match the right column only while columns keep the order they
                    // were added in InitializeComponent.
                    if (dgvPartCausingFailure.CurrentCellAddress.X == gccPartName.DisplayIndex) // hook events for part name
                    {
                        combo.DropDown += new EventHandler(gccPartName_DropDown);
                        combo.KeyDown += new KeyEventHandler(gccPartNameOrNumber_KeyDown);
                        // DropDown style lets the user type a part name not in the list;
                        // CellValidating then adds the typed text to the object's part list.
                        combo.DropDownStyle = ComboBoxStyle.DropDown;
                        combo.MaxLength = 50;
                        combo.SelectionChangeCommitted += new EventHandler(gccPartNameOrNumber_SelectionChangeCommitted);
                    }
                    
                    if (dgvPartCausingFailure.CurrentCellAddress.X == gccPartNumber.DisplayIndex) // hook events for part number
                    {
                        combo.DropDown += new EventHandler(gccPartNumber_DropDown);
                        combo.KeyDown += new KeyEventHandler(gccPartNameOrNumber_KeyDown);
                        combo.DropDownStyle = ComboBoxStyle.DropDown;
                        combo.MaxLength = 50;
                        combo.SelectionChangeCommitted += new EventHandler(gccPartNameOrNumber_SelectionChangeCommitted);
                    }

                    if (dgvPartCausingFailure.CurrentCellAddress.X == gccSecondary.DisplayIndex)
                    {
                        combo.SelectionChangeCommitted += new EventHandler(gccSecondary_SelectionChangeCommitted);
                    }
                    if (dgvPartCausingFailure.CurrentCellAddress.X == gccPrimary.DisplayIndex)
                    {
                        combo.SelectionChangeCommitted += new EventHandler(gccPrimary_SelectionChangeCommitted);
                    }

                    // Quantity and SMCS text boxes get key and validation handlers of their own;
                    // the Validating handler can cancel leaving the cell.
                    if (dgvPartCausingFailure.CurrentCellAddress.X == gtcQuantity.DisplayIndex)
                    {
                        tb.KeyPress += new KeyPressEventHandler(textboxNumeric_KeyPress);
                        tb.Validating += new CancelEventHandler(textboxNumeric_Validating);

                    }

                    if (dgvPartCausingFailure.CurrentCellAddress.X == gtcSMCS.DisplayIndex)
                    {
                        tb.KeyPress += new KeyPressEventHandler(textboxAlphanumeric_KeyPress);
                        tb.Validating += new CancelEventHandler(textboxAlphanumeric_Validating);

                    }
                }
            }
            catch (Exception exError)
            {
                ExceptionWriter.WriteToDBLog((int)SRApplicationModule.PartCausingFailureManager, (int)Errors.ControlDataBindingError, MethodBase.GetCurrentMethod().Name, exError.Message);
            }
        }

        /// <summary>
        /// Swallows Up and Down while the part combo list is closed, so the arrow keys cannot step
        /// through items without the list being open.
        /// </summary>
        private void gccPartNameOrNumber_KeyDown(object Sender, KeyEventArgs e)
        {
            ComboBox combo = Sender as ComboBox;
            if (combo != null && e.Alt == false && e.Control == false)
            {
                if (e.KeyCode == Keys.Up || e.KeyCode == Keys.Down)
                {
                    if (combo.DroppedDown == false)
                    {
                        e.Handled = true;
                    }
                }
            }
        }

        /// <summary>
        /// On opening, the part name combo switches to the SIS table, showing the combined
        /// number-and-name text while its value stays the part name.
        /// </summary>
        private void gccPartName_DropDown(object Sender, EventArgs e)
        {
            ComboBox combo = Sender as ComboBox;
            if (combo != null)
            {
                combo.DataSource = bindingSourceSISTable;
                combo.DisplayMember = "PartNumberName";
                combo.ValueMember = "PartName";
            }
        }

        /// <summary>
        /// Same as the part name drop-down, but the value taken from the SIS row is the part
        /// number.
        /// </summary>
        private void gccPartNumber_DropDown(object Sender, EventArgs e)
        {
            ComboBox combo = Sender as ComboBox;
            if (combo != null)
            {
                combo.DataSource = bindingSourceSISTable;
                combo.DisplayMember = "PartNumberName";
                combo.ValueMember = "PartNumber";
            }

        }

        /// <summary>
        /// Fills the current row from the SIS row the user picked, in either part column.
        /// </summary>
        private void gccPartNameOrNumber_SelectionChangeCommitted(object sender, EventArgs e)
        {
            try
            {
                ComboBox combo = (ComboBox)sender;
                int nSelectedIndex = combo.SelectedIndex;
                // The index is valid in bindingSourceSISTable only because the drop-down handlers
                // bound the combo to that source; out-of-range indexes, including -1 for no
                // selection, skip the copy.
                if (nSelectedIndex >= 0 && nSelectedIndex < bindingSourceSISTable.Count)
                {
                    DataRowView drvPartCausingFailureTable = (DataRowView)bindingSource.Current;
                    DataRowView drvSISTable = (DataRowView)bindingSourceSISTable[nSelectedIndex];

                    drvPartCausingFailureTable.BeginEdit();
                    // The row is stamped with the object's current segment along with the part
                    // number, name, quantity, group number, group name and SMCS from the SIS row.
                    drvPartCausingFailureTable["SegmentNo"] = mPartFailed.CurrentSegment;
                    drvPartCausingFailureTable["PartNumber"] = drvSISTable["PartNumber"];
                    drvPartCausingFailureTable["PartName"] = drvSISTable["PARTNAME"];
                    drvPartCausingFailureTable["Quantity"] = drvSISTable["QUANTITY"];
                    drvPartCausingFailureTable["GroupNumber"] = drvSISTable["GroupNumber"];
                    drvPartCausingFailureTable["GroupName"] = drvSISTable["GroupName"];
                    drvPartCausingFailureTable["SMCS"] = drvSISTable["SMCS"];
                    drvPartCausingFailureTable.EndEdit();
                }
                // Ending the grid edit right away commits the picked value instead of waiting for
                // the user to leave the cell.
                dgvPartCausingFailure.EndEdit();
            }
            catch (Exception exError)
            {
                ExceptionWriter.WriteToDBLog((int)SRApplicationModule.PartCausingFailureManager, (int)Errors.GeneralError, MethodBase.GetCurrentMethod().Name, exError.Message);
            }

        }

        /// <summary>
        /// When a secondary reason is picked, sets the row's primary reason to the one the
        /// secondary belongs to.
        /// </summary>
        private void gccSecondary_SelectionChangeCommitted(object sender, System.EventArgs e)
        {
            try
            {
                ComboBox combo = (ComboBox)sender;
                int nSelectedIndex = combo.SelectedIndex;

                if (nSelectedIndex >= 0)
                {
                    string name = combo.Text;
                    // The secondary row is found by its displayed name; its Filter1 value is then
                    // looked up as an ID in the primary list, e.g. Filter1 str-B finds the primary
                    // whose ID is str-B and writes that primary's localized Name.
                    int rowRef = bindingSourceSecondary.Find("Name", name);
                    if (rowRef > -1)
                    {
                        DataRowView dRow = (DataRowView)bindingSourceSecondary[rowRef];
                        string filter = dRow["Filter1"].ToString();
                        int indexPrimary = bindingSourcePrimary.Find("ID", filter);
                        if (indexPrimary > -1)
                        {
                            DataRowView drv = (DataRowView)bindingSource.Current;
                            if (drv != null)
                            {
                                // BeginEdit only when the row is not already being edited, so an
                                // edit in progress is not restarted.
                                if (!drv.IsEdit)
                                {
                                    drv.BeginEdit();
                                }
                                DataRowView drv1 = (DataRowView)bindingSourcePrimary[indexPrimary];
                                if (drv1 != null)
                                {
                                    drv["PrimaryReason"] = drv1["Name"].ToString();
                                }
                                // Refresh repaints the grid so the new primary shows while the
                                // secondary cell is still in edit mode.
                                dgvPartCausingFailure.Refresh();
                            }
                        }
                    }
                }
            }
            catch (Exception exError)
            {
                ExceptionWriter.WriteToDBLog((int)SRApplicationModule.PartCausingFailureManager, (int)Errors.GeneralError, MethodBase.GetCurrentMethod().Name, exError.Message);
            }

        }

        /// <summary>
        /// A newly picked primary reason clears the row's secondary reason, which may not match the
        /// new primary.
        /// </summary>
        private void gccPrimary_SelectionChangeCommitted(object sender, System.EventArgs e)
        {
            try
            {
                if (bindingSource.DataSource != null)
                {
                    DataRowView drv = (DataRowView)bindingSource.Current;
                    if (drv != null)
                    {
                        if (!drv.IsEdit)
                        {
                            drv.BeginEdit();
                        }
                        dgvPartCausingFailure.CurrentRow.Cells[gccSecondary.Index].Value = string.Empty;
                    }
                }
            }
            catch (Exception exError)
            {
                ExceptionWriter.WriteToDBLog((int)SRApplicationModule.PartCausingFailureManager, (int)Errors.GeneralError, MethodBase.GetCurrentMethod().Name, exError.Message);
            }
        }

        /// <summary>
        /// Writes typed text straight into the cell value before validation finishes, so free-typed
        /// values survive leaving the cell.
        /// </summary>
        private void dgvPartCausingFailure_CellValidating(object sender, DataGridViewCellValidatingEventArgs e)
        {
            try
            {
                if (e != null)
                {
                    // Typed part names and numbers are first added to the object's lists through
                    // AddUserEntered..., so the combo cell can hold a value that was not in its
                    // items.
                    if (e.ColumnIndex == gccPartName.DisplayIndex) // hook events for part name
                    {
                        string val = (string)dgvPartCausingFailure.CurrentCell.EditedFormattedValue;
                        mPartFailed.AddUserEnteredPartName(val);
                        dgvPartCausingFailure.CurrentCell.Value = val;
                    }

                    if (e.ColumnIndex == gccPartNumber.DisplayIndex) // hook events for part num
                    {
                        string val = (string)dgvPartCausingFailure.CurrentCell.EditedFormattedValue;
                        mPartFailed.AddUserEnteredPartNumber(val);
                        dgvPartCausingFailure.CurrentCell.Value = val;

                    }
                    // The secondary cell takes the text shown in its editor as its value.
                    if (e.ColumnIndex == gccSecondary.DisplayIndex)
                    {
                        dgvPartCausingFailure.CurrentCell.Value = dgvPartCausingFailure.CurrentCell.EditedFormattedValue;
                    }
                }
            }
            catch (Exception exError)
            {
                ExceptionWriter.WriteToDBLog((int)SRApplicationModule.PartCausingFailureManager, (int)Errors.ControlDataBindingError, MethodBase.GetCurrentMethod().Name, exError.Message);

            }
        }

        /// <summary>
        /// Loads the Primary and Secondary Failure Codes from the system XML file. 
        /// </summary>
        private void LoadFailureCodes()
        {
            // The XML file is read again on each call, so every language change gives a fresh
            // DataSet.
            try
            {
                string primarySecondaryPath = RegHelper.GetPrimarySecondaryFile();
                DataSet primarySecondaryData = new DataSet();
                primarySecondaryData.ReadXml(primarySecondaryPath);

                // Name is overwritten with the label whose resource key is the row's ID, so
                // displayed and stored reason values are in the current language, while ID stays
                // fixed.
                foreach (DataRow dr in primarySecondaryData.Tables[STR_PRIMARY].Rows)
                {
                    if (dr.RowState != DataRowState.Deleted)
                    {
                        dr["Name"] = LanguageManager.GetCurrentLanguageLabel(dr["ID"].ToString());
                    }
                }
                foreach (DataRow dr in primarySecondaryData.Tables[STR_SECONDARY].Rows)
                {
                    if (dr.RowState != DataRowState.Deleted)
                    {
                        dr["Name"] = LanguageManager.GetCurrentLanguageLabel(dr["ID"].ToString());
                    }
                }

                DataTable primaryData = primarySecondaryData.Tables[STR_PRIMARY];
                bindingSourcePrimary.DataSource = primaryData;
                gccPrimary.DataSource = bindingSourcePrimary;
                // Name serves as both value and display text, so the row's PrimaryReason and
                // SecondaryReason hold the localized name, not the ID.
                gccPrimary.ValueMember = "Name";
                gccPrimary.DisplayMember = "Name";
                // Sorting by Name sorts the table's default view; bindingSourcePrimary.Find("ID")
                // still works on it.
                bindingSourcePrimary.Sort = "Name";

                DataTable secondaryData = primarySecondaryData.Tables[STR_SECONDARY];
                bindingSourceSecondary.DataSource = secondaryData;
                gccSecondary.DataSource = bindingSourceSecondary;
                gccSecondary.ValueMember = "Name";
                gccSecondary.DisplayMember = "Name";

                // A separate DataView keeps the filter set in CellBeginEdit from narrowing the
                // table's default view, which the full secondary list shows.
                DataView dv = new DataView(secondaryData);
                bindingSourceSecondaryFiltered.DataSource = dv;
                bindingSourceSecondaryFiltered.Sort = "Name";
            }
            catch (Exception exError)
            {
                ExceptionWriter.WriteToDBLog((int)SRApplicationModule.PartCausingFailureManager, (int)Errors.GeneralError, MethodBase.GetCurrentMethod().Name, exError.Message);
            }
        }

        #endregion Event Handlers

        #region Missing Methods
		/// <summary>
		/// Rebuilt on each language change so the Yes and No texts follow the current language.
		/// </summary>
		private void PopulateProductInoperableCombo()
		{
            gccProdInoperable.DataSource = CreateYesNoList() as NameValueList;
            gccProdInoperable.DisplayMember = "Name";
            gccProdInoperable.ValueMember = "Value";
		}

        /// <summary>
        /// The first entry has empty name and value so a cell can hold no answer; the stored values
        /// are the fixed strings Yes and No, while the shown names are localized.
        /// </summary>
        private NameValueList CreateYesNoList()
        {
            NameValueList valueList = new NameValueList();
            valueList.Add(new NameValuePair(string.Empty, string.Empty));
            valueList.Add(new NameValuePair(LanguageManager.GetCurrentLanguageLabel(LBL_YES), "Yes"));
            valueList.Add(new NameValuePair(LanguageManager.GetCurrentLanguageLabel(LBL_NO), "No"));

            return valueList;
        }

        /// <summary>
        /// Commits any pending row edit to PartCausingFailureTable; does nothing when no object or
        /// table is bound.
        /// </summary>
        public void EndEdit()
        {
            if (mPartFailed != null && mPartFailed.PartCausingFailureTable != null)
                bindingSource.EndEdit();
        }

        public int CheckSpelling(AxWSPELLLib.AxWSpell objAxWSpell, bool checkAll)
        {
            return 0;
        }

        #endregion Missing Methods

    }
}
