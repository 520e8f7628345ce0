/*
 * Windows Forms panel that shows a service report's part orders in one grid and the parts of the
 * selected order in a second grid, lets the user delete a row from either grid, and imports parts
 * from SIS parts files. Assigning the Parts property binds the orders grid to its PartsTable and
 * the parts grid to its DetailsTable, whose default view is re-filtered to the current order each
 * time the orders grid's current cell changes. An import runs from the Add button through a file
 * dialog to AddAttachmentFile and AddSISPartsFile, which read the file into a DataSet, show the
 * SISInformation dialog for the Segment, push the ordered parts to the PCF and raise
 * PartsDataAddedEvent with the work order, model and serial number. A deletion also pushes the
 * parts to the PCF and marks the parts dirty. Parts and PCF must both be set before
 * AddPartsDataToPCF runs.
 */
using System;
using System.Reflection;
using System.Windows.Forms;
using System.Data;
using System.IO;
using System.Xml;
using Bellatec.ServiceReport.BusinessLayer;
using Bellatec.ServiceReport.Forms;
using Bellatec.ServiceReport.Utility;

namespace Bellatec.ServiceReport.UserControls
{
    /// <summary>
    /// Summary description for PartsCtrl.
    /// </summary>
    internal class PartsUC : BaseUserCtrl
    {
        #region Declarations
        private Label lblPartsList;
        private Label lblOrderInfo;
        private FrmCustomButton btnDelete;
        private FrmCustomButton btnAdd;
        private DataGridView dgvParts;
        private DataGridView dgvOrders;
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components;
        private DataGridViewTextBoxColumn gtcOrderID;
        private DataGridViewTextBoxColumn gtcWorkOrder;
        private DataGridViewTextBoxColumn gtcOperation;
        private DataGridViewTextBoxColumn gtcNotes;
        private DataGridViewTextBoxColumn gtcPartNo;
        private DataGridViewTextBoxColumn gtcQty;
        private DataGridViewTextBoxColumn gtcSMCS;
        private DataGridViewTextBoxColumn gtcName;
        private DataGridViewTextBoxColumn gtcNote;
        private DataGridViewTextBoxColumn gtcGroupName;
        private DataGridViewTextBoxColumn gtcGrpPart;
        /// <summary>
        /// Source of both grids' tables; the setter rebinds the grids and subscribes to its segment
        /// changes.
        /// </summary>
        private Parts mParts;
        /// <summary>
        /// Receives the ordered parts table in AddPartsDataToPCF after each import or deletion.
        /// </summary>
        private PartCausingFailure mPCF;
        /// <summary>
        /// Handed to the SISInformation dialog as its report segment during an import.
        /// </summary>
        private Segment mSegment;

        private Language mCurrentLanguage = new Language("English", "09", "0009", true);  // set it to English by default
        /// <summary>
        /// PartsUC_Enter is wired to both the control's Enter and the parts grid's Enter, so
        /// focusing the control as a whole also resets this to the parts grid.
        /// </summary>
        private bool blnPartsDG = true;  // this flag indicate the DG that gets focus last, True - PartsDG, False - OrderDG

        #region language labels
        private const string LBL_SECTION = "str-PARTS";
        private const string LBL_ORDERINFO = "str-ORDERINFO";
        private const string LBL_PARTLIST = "str-PARTLIST";
        private const string COL_ORDER_ID = "str-ORDERID";
        private const string COL_WORKORDER = "str-WORKORDER";
        private const string COL_OPERATION = "str-OPERATION";
        private const string COL_ADDITIONALNOTES = "str-ADDITIONALNOTES";
        private const string COL_PARTNUMBER = "str-PARTNUMBER";
        private const string COL_QTY = "str-QTY";
        private const string COL_TYPE = "str-TYPE";
        private const string COL_SMCS = "str-SMCS";
        private const string COL_NAME = "str-NAME";
        private const string COL_GROUPNUM = "str-GROUPNUMBER";
        private const string COL_GROUPNAME = "str-GROUPNAME";
        private const string COL_NOTE = "str-NOTE";
        private const string TXT_DELETE = "str-DELETE";
        private const string ERR_MSG_AREYOUSURE = "str-10201";
        #endregion


        #region Dialog Label IDs
        /// <summary>
        /// Uses the OpenFileDialog "description|pattern" form, so the dialog lists only files with
        /// this extension.
        /// </summary>
        private const string FILE_DIALOG_FILTER = "SIS parts files (*.sis-to-servicereport)|*.sis-to-servicereport";
        #endregion

        #region Button label IDs
        private const string TXT_ADD = "str-ADD";
        #endregion
        #endregion

        #region Dialog language label IDs
        private const string ADD_ATTACH_TITLE = "str-9222";
        private const string ERR_MSG_ATTACH_FILE = "str-9266";
        #endregion

        #region Parts Data Added Event Declarations

        /// <summary>
        /// Signature of PartsDataAddedEvent; the args carry the trimmed work order, model and
        /// serial number read from the imported file.
        /// </summary>
        public delegate void PartsDataAddedEventDelegate(	object sender,
                                                          PartsDataAddedEventArgs e);

        #endregion

        public PartsUC()
        {
            InitializeComponent();
        }

        private void PartsCtrl_Load(object sender, EventArgs e)
        {
            // Failures while labelling are logged rather than thrown, so the control still loads
            // with its designer texts.
            try
            {

                SetLabelName();  // set to BaseLanguage

            }
            catch (Exception ex)
            {
                ExceptionWriter.WriteToDBLog((int)ExceptionLogType.Error, 3008, MethodBase.GetCurrentMethod().Name, ex.Message);
            }
        }

        /// <summary>
        /// Set labels to base language
        /// </summary>
        private void SetLabelName()
        {
            lblSectionTitle.Text = LanguageManager.GetCurrentLanguageLabel(LBL_SECTION);
            lblOrderInfo.Text = LanguageManager.GetCurrentLanguageLabel(LBL_ORDERINFO);
            lblPartsList.Text = LanguageManager.GetCurrentLanguageLabel(LBL_PARTLIST);

            gtcOrderID.HeaderText = LanguageManager.GetCurrentLanguageLabel(COL_ORDER_ID);
            gtcWorkOrder.HeaderText = LanguageManager.GetCurrentLanguageLabel(COL_WORKORDER);
            gtcOperation.HeaderText = LanguageManager.GetCurrentLanguageLabel(COL_OPERATION);
            gtcNotes.HeaderText = LanguageManager.GetCurrentLanguageLabel(COL_NOTE);
            gtcNote.HeaderText = LanguageManager.GetCurrentLanguageLabel(COL_ADDITIONALNOTES);
            gtcPartNo.HeaderText = LanguageManager.GetCurrentLanguageLabel(COL_PARTNUMBER);
            gtcQty.HeaderText = LanguageManager.GetCurrentLanguageLabel(COL_QTY);
            gtcSMCS.HeaderText = LanguageManager.GetCurrentLanguageLabel(COL_SMCS);
            gtcName.HeaderText = LanguageManager.GetCurrentLanguageLabel(COL_NAME);
            gtcGroupName.HeaderText = LanguageManager.GetCurrentLanguageLabel(COL_GROUPNAME);
            gtcGrpPart.HeaderText = LanguageManager.GetCurrentLanguageLabel(COL_GROUPNUM);
            btnDelete.Text = LanguageManager.GetCurrentLanguageLabel(TXT_DELETE);
            btnAdd.Text = LanguageManager.GetCurrentLanguageLabel(TXT_ADD);

            // if help file doesn't exist disable help.
            string strHelpFile = RegHelper.GetHelpFilePath();
            // Help is set up only when a help file path is configured; otherwise the help provider
            // keeps its defaults and no help is shown for this control.
            if (strHelpFile != string.Empty)
            {
                helpProvider.HelpNamespace = RegHelper.GetHelpFilePath();
                helpProvider.SetHelpKeyword(grpContainer, "1200");
                helpProvider.SetHelpNavigator(grpContainer, HelpNavigator.Index);
                helpProvider.SetShowHelp(grpContainer, true);
                helpProvider.SetShowHelp(this, true);
            }

        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            dgvParts = new DataGridView();
            gtcPartNo = new DataGridViewTextBoxColumn();
            gtcQty = new DataGridViewTextBoxColumn();
            gtcSMCS = new DataGridViewTextBoxColumn();
            gtcName = new DataGridViewTextBoxColumn();
            gtcNote = new DataGridViewTextBoxColumn();
            gtcGrpPart = new DataGridViewTextBoxColumn();
            gtcGroupName = new DataGridViewTextBoxColumn();
            dgvOrders = new DataGridView();
            gtcOrderID = new DataGridViewTextBoxColumn();
            gtcWorkOrder = new DataGridViewTextBoxColumn();
            gtcOperation = new DataGridViewTextBoxColumn();
            gtcNotes = new DataGridViewTextBoxColumn();
            btnDelete = new FrmCustomButton();
            btnAdd = new FrmCustomButton();
            lblPartsList = new Label();
            lblOrderInfo = new Label();
            grpContainer.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)dgvParts).BeginInit();
            ((System.ComponentModel.ISupportInitialize)dgvOrders).BeginInit();
            SuspendLayout();
            // 
            // grpContainer
            // 
            grpContainer.Controls.Add(lblOrderInfo);
            grpContainer.Controls.Add(lblPartsList);
            grpContainer.Controls.Add(dgvOrders);
            grpContainer.Controls.Add(btnDelete);
            grpContainer.Controls.Add(btnAdd);
            grpContainer.Controls.Add(dgvParts);
            grpContainer.Name = "grpContainer";
            grpContainer.Size = new System.Drawing.Size(885, 400);
            // 
            // lblSectionTitle
            // 
            lblSectionTitle.Name = "lblSectionTitle";
            lblSectionTitle.Text = "      Parts";
            // 
            // dgvParts
            // 
            dgvParts.Location = new System.Drawing.Point(10, 172);
            dgvParts.Name = "dgvParts";
            dgvParts.ReadOnly = true;
            dgvParts.Size = new System.Drawing.Size(845, 157);
            dgvParts.TabIndex = 6;
            dgvParts.Columns.AddRange(new DataGridViewColumn[] { this.gtcPartNo,
            this.gtcQty,
            this.gtcSMCS,
            this.gtcName,
            this.gtcGrpPart,
            this.gtcGroupName,
            this.gtcNote});
            dgvParts.SelectionMode = DataGridViewSelectionMode.RowHeaderSelect;
            dgvParts.MultiSelect = false;
            dgvParts.AutoGenerateColumns = false;
            dgvParts.ColumnHeadersDefaultCellStyle.WrapMode = DataGridViewTriState.False;
            dgvParts.AllowUserToDeleteRows = false;
            dgvParts.AllowUserToAddRows = false;
            dgvParts.Enter += new System.EventHandler(PartsUC_Enter);
            dgvParts.DataError += new DataGridViewDataErrorEventHandler(dgvParts_DataError);
            dgvParts.CellValidated += new DataGridViewCellEventHandler(dgvParts_CellValidated);
            // 
            // gtcPartNo
            // 
            gtcPartNo.HeaderText = "Part No";
            gtcPartNo.DataPropertyName = "PartNo";
            gtcPartNo.Width = 75;
            // 
            // gtcQty
            // 
            gtcQty.HeaderText = "Qty";
            gtcQty.DataPropertyName = "Qty";
            gtcQty.Width = 50;
            // 
            // gtcSMCS
            // 
            gtcSMCS.HeaderText = "SMCS";
            gtcSMCS.DataPropertyName = "SMCS";
            gtcSMCS.Width = 40;
            // 
            // gtcName
            // 
            gtcName.HeaderText = "Name";
            gtcName.DataPropertyName = "PartName";
            gtcName.Width = 173;
            // 
            // gtcNote
            // 
            gtcNote.HeaderText = "Note";
            gtcNote.DataPropertyName = "PartNote";
            gtcNote.Width = 125;

            // 
            // gtcGrpPart
            // 
            gtcGrpPart.HeaderText = "Group Number";
            gtcGrpPart.DataPropertyName = "GroupNumber";
            gtcGrpPart.Width = 100;
            // 
            // gtcGroupName
            // 
            gtcGroupName.HeaderText = "Group Name";
            gtcGroupName.DataPropertyName = "GroupName";
            gtcGroupName.Width = 173;// 
            // 
            // dgvOrder
            // 
            dgvOrders.Location = new System.Drawing.Point(10, 44);
            dgvOrders.Name = "dgvOrders";
            dgvOrders.ReadOnly = true;
            dgvOrders.Size = new System.Drawing.Size(845, 100);
            dgvOrders.TabIndex = 4;
            dgvOrders.Columns.AddRange(new DataGridViewColumn[] { this.gtcOrderID,
            this.gtcWorkOrder,
            this.gtcOperation,
            this.gtcNotes});
            dgvOrders.SelectionMode = DataGridViewSelectionMode.RowHeaderSelect;
            dgvOrders.MultiSelect = false;

            dgvOrders.AutoGenerateColumns = false;
            dgvOrders.AllowUserToDeleteRows = false;
            dgvOrders.AllowUserToAddRows = false;
            dgvOrders.Enter += new System.EventHandler(dgOrders_Enter);
            dgvOrders.DataError += new DataGridViewDataErrorEventHandler(dgvOrders_DataError);
            dgvOrders.CellValidated += new DataGridViewCellEventHandler(dgvOrders_CellValidated);
            dgvOrders.CurrentCellChanged += new System.EventHandler(dgvOrders_CurrentCellChanged);
            // 
            // gtcOrderID
            // 
            gtcOrderID.HeaderText = "Order ID";
            gtcOrderID.DataPropertyName = "OrderID";
            gtcOrderID.Width = 85;
            // 
            // gtcWorkOrder
            // 
            gtcWorkOrder.HeaderText = "WO / Customer No";
            gtcWorkOrder.DataPropertyName = "WOCustomerNo";
            gtcWorkOrder.Width = 85;
            // 
            // gtcOperation
            // 
            gtcOperation.HeaderText = "Operation";
            gtcOperation.DataPropertyName = "Operation";
            gtcOperation.Width = 85;
            // 
            // gtcNotes
            // 
            gtcNotes.HeaderText = "Notes";
            gtcNotes.DataPropertyName = "AdditionalNotes";
            gtcNotes.Width = 531;
            // 
            // btnDelete
            // 
            btnDelete.BackColor = System.Drawing.SystemColors.Control;
            btnDelete.Enabled = false;
            btnDelete.Location = new System.Drawing.Point(554, 346);
            btnDelete.Name = "btnDelete";
            btnDelete.TabIndex = 8;
            btnDelete.Text = "Delete";
            btnDelete.Click += new System.EventHandler(btnDelete_Click);
            // 
            // btnAdd
            // 
            btnAdd.BackColor = System.Drawing.SystemColors.Control;
            btnAdd.Location = new System.Drawing.Point(454, 346);
            btnAdd.Name = "btnAdd";
            btnAdd.TabIndex = 7;
            btnAdd.Text = "Add";
            btnAdd.UseVisualStyleBackColor = false;
            btnAdd.Click += new System.EventHandler(btnAdd_Click);
            //
            // lblPartsList
            //
            lblPartsList.AutoSize = true;
            lblPartsList.Location = new System.Drawing.Point(10, 152);
            lblPartsList.Name = "lblPartsList";
            lblPartsList.Size = new System.Drawing.Size(58, 17);
            lblPartsList.TabIndex = 5;
            lblPartsList.Text = "lblPartsList";
            // 
            // lblOrderInfo
            // 
            lblOrderInfo.AutoSize = true;
            lblOrderInfo.Location = new System.Drawing.Point(12, 22);
            lblOrderInfo.Name = "lblOrderInfo";
            lblOrderInfo.Size = new System.Drawing.Size(64, 17);
            lblOrderInfo.TabIndex = 14;
            lblOrderInfo.Text = "lblOrderInfo";
            // 
            // PartsUC
            // 
            Name = "PartsUC";
            Size = new System.Drawing.Size(885, 432);
            Load += new System.EventHandler(PartsCtrl_Load);
            this.Enter += new System.EventHandler(PartsUC_Enter);
            grpContainer.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)dgvParts).EndInit();
            ((System.ComponentModel.ISupportInitialize)dgvOrders).EndInit();
            ResumeLayout(false);

        }
        #endregion

        #region Properties & Methods
        #region Language Selection
        /// <summary>
        /// Set labels based on selected language, default to English
        /// </summary>
        public Language CurrentLanguage
        {
            set
            {
                // Labels are reloaded only when Equals reports a different language, so setting
                // the same language again costs nothing.
                if (!mCurrentLanguage.Equals(value))
                {
                    mCurrentLanguage = value;

                    SetLabelName();
                }
            }
            get
            {
                return mCurrentLanguage;
            }
        }
        #endregion

        #region Overridden properties

        /// <summary>
        /// Overrides the base class's module identifier so this control reports itself as the Parts
        /// module.
        /// </summary>
        protected override UserInterface UserInterfaceModule
        {
            get
            {
                return UserInterface.Parts;
            }
        }

        #endregion

        #region Business Layer Properties

        public Parts Parts
        {
            get
            {
                return mParts;
            }
            set
            {
                mParts = value;

                // Binding is cleared even when the new value is null, so the grids never stay
                // bound to a previous Parts.
                ClearDataBinding();

                if (mParts != null)
                {
                    // Removing the handler before adding it keeps a single subscription on this
                    // object when the setter runs again with the same instance, as
                    // AddAttachmentFile does with Parts = Parts.
                    mParts.CurrentSegmentChanged -= new EventHandler(mParts_CurrentSegmentChanged);

                    SetDataBinding();

                    mParts.CurrentSegmentChanged += new EventHandler(mParts_CurrentSegmentChanged);
                }
            }
        }

        public PartCausingFailure PCF
        {
            get
            {
                return mPCF;
            }
            set
            {
                mPCF = value;
            }
        }

        public Segment Segment
        {
            get
            {
                return mSegment;
            }
            set
            {
                mSegment = value;
            }
        }
        #endregion
        #region DataBinding

        /// <summary>
        /// Binds the orders grid to PartsTable and the parts grid to DetailsTable, then applies the
        /// order filter at once instead of waiting for the first current-cell change; any failure
        /// is logged and leaves the grids partly bound.
        /// </summary>
        private void SetDataBinding()
        {
            try
            {
                dgvOrders.DataSource = mParts.PartsTable;
                
                // An empty DataMember binds the table itself, so this grid shares
                // BindingContext[PartsTable] with dgvOrders_CurrentCellChanged and EndEdit.
                dgvOrders.DataMember = string.Empty;
                // The parts grid shows the parts table filtered to the current order, not the
                // orders' "PartsAndDetail" relation: Mono's grid loses a relation's list when the
                // segment's orders are none, and then fails on the next order added.
                dgvParts.DataSource = mParts.DetailsTable;
                dgvOrders_CurrentCellChanged(dgvOrders, EventArgs.Empty);
                // Delete starts enabled only when there is at least one order row; with no orders
                // the button stays disabled until the next rebind.
                if (mParts.PartsTable.Rows.Count > 0)
                {
                    btnDelete.Enabled = true;
                }
                else
                {
                    btnDelete.Enabled = false;
                }
            }
            catch (Exception ex)
            {
                ExceptionWriter.WriteToDBLog((int)ExceptionLogType.Error, 3007, MethodBase.GetCurrentMethod().Name, ex.Message);
            }
        }

        /// <summary>
        /// Clears the property bindings on both grids and repaints the parts grid; the DataSource
        /// values are replaced later in SetDataBinding.
        /// </summary>
        private void ClearDataBinding()
        {
            dgvParts.DataBindings.Clear();
            dgvOrders.DataBindings.Clear();
            dgvParts.Refresh();
        }
        #endregion

        #region Methods

        /// <summary>
        /// Runs when the parts object switches segments, so both grids are rebound to the tables of
        /// the new segment.
        /// </summary>
        private void mParts_CurrentSegmentChanged(object sender, EventArgs e)
        {
            ClearDataBinding();

            SetDataBinding();
        }
        #endregion

        #endregion

        #region Event Handlers

        private void btnDelete_Click(object sender, EventArgs e)
        {
            DataGridView CurrentDataGrid;

            // The grid that last got focus decides what is deleted: an order row when the orders
            // grid was entered last, otherwise a part row.
            if (blnPartsDG)
            {
                CurrentDataGrid = dgvParts;    // use parts DG
            }
            else
            {
                CurrentDataGrid = dgvOrders;    // use orders DG
            }

            // Nothing happens when the chosen grid has no current row, for example when it is
            // empty.
            if (CurrentDataGrid.CurrentRow == null)
            {
                return;
            }

            // Moves focus away from the grid before the confirmation dialog opens.
            lblSectionTitle.Focus();

            DialogResult objDialogResult = MsgBox.Show(ERR_MSG_AREYOUSURE, MsgBoxButtons.YesNo);
            if (objDialogResult == DialogResult.Yes)   // yes path
            {
                // A grid bound to a DataTable lists that table's DefaultView, so the manager's
                // list is cast to DataView below; for the parts grid that view is filtered, so
                // Position counts only the current order's parts.
                CurrencyManager myCurrencyManager = (CurrencyManager)this.BindingContext[CurrentDataGrid.DataSource, CurrentDataGrid.DataMember];
                if (myCurrencyManager.Position >= 0)
                {
                    DataView myDataView = (DataView)myCurrencyManager.List;
                    // Example: with the filter showing parts 7, 9 and 12 of one order and Position
                    // 1, the row deleted is part 9, not row 1 of the whole table.
                    DataRow drTableRow = myDataView[myCurrencyManager.Position].Row;

                    try
                    {
                        drTableRow.BeginEdit();
                        drTableRow.Delete();
                        drTableRow.EndEdit();

                        // After a deletion the PCF gets the updated ordered parts table, and the
                        // parts are then marked dirty so the segment is saved with the deletion.
                        AddPartsDataToPCF();
                        // set segment dirty for deletion of the parts
                        mParts.MarkDirty();
                    }
                    catch
                    {
                        // Any failure in the deletion or in the PCF update rolls back the row edit
                        // and is not reported to the user.
                        drTableRow.CancelEdit();
                    }
                }
            }
        }

        private void btnAdd_Click(object sender, EventArgs e)
        {
            ShowAddAttachmentDialog();
        }

        #region When focus goes to a DataGrid, especially,  fire when cologn title or cell has focus.  Add the flag to indiate if it's a detail DG (parts) or Makester DG
        // When focus goes to a DataGrid, especially,  fire when cologn title or cell has focus.    
        // Add the flag to indiate this is a detail DG (parts) or Makester DG
        private void dgOrders_Enter(object sender, EventArgs e)
        {
            // Read by btnDelete_Click to pick the orders grid as the target.
            blnPartsDG = false;
        }

        private void PartsUC_Enter(object sender, EventArgs e)
        {
            blnPartsDG = true;
        }
        #endregion

        private void dgvParts_DataError(object sender, DataGridViewDataErrorEventArgs anError)
        {
            HandleDataGridViewError(sender, anError);
        }

        private void dgvParts_CellValidated(object sender, DataGridViewCellEventArgs e)
        {
            // Clears the row error that HandleDataGridViewError may have set once a cell of that
            // row validates.
            dgvParts.Rows[e.RowIndex].ErrorText = string.Empty;
        }

        private void dgvOrders_DataError(object sender, DataGridViewDataErrorEventArgs anError)
        {
            HandleDataGridViewError(sender, anError);
        }

        private void dgvOrders_CellValidated(object sender, DataGridViewCellEventArgs e)
        {
            // Same as the parts grid: a validated cell clears its row's error text.
            dgvOrders.Rows[e.RowIndex].ErrorText = string.Empty;
        }

        // Shows the parts of the current order (none without one). The grid raises this also
        // while it binds, before the report's parts are set.
        private void dgvOrders_CurrentCellChanged(object sender, EventArgs e)
        {
            if (mParts != null)
            {
                // This is the same manager the orders grid uses, because that grid is bound to
                // PartsTable with an empty DataMember.
                CurrencyManager orders = (CurrencyManager)BindingContext[mParts.PartsTable];
                // Example: if the current order row has ID 42 the filter is "PartOrderID = 42", so
                // only that order's parts show in the parts grid.
                mParts.DetailsTable.DefaultView.RowFilter = orders.Position < 0 ? "PartOrderID IS NULL"
                    : "PartOrderID = " + ((DataRowView)orders.Current)["ID"];
            }
        }

        #endregion

        /// <summary>
        /// Commits any pending edit of the current order row through its currency manager; does
        /// nothing before Parts is set.
        /// </summary>
        public void EndEdit()
        {
            if (mParts != null && mParts.PartsTable != null)
            {
                BindingContext[mParts.PartsTable].EndCurrentEdit();
            }
        }

        #region Override CheckSpelling method
        /// <summary>
        /// Both parameters are ignored and zero is returned whatever is passed.
        /// </summary>
        public int CheckSpelling(AxWSPELLLib.AxWSpell objAxWSpell, bool checkAll)
        {
            return 0;  // no spell checker in this tab
        }
        #endregion


        #region Add Attachment data from SISWeb to Parts / PCF
        public bool ShowAddAttachmentDialog()
        {
            try
            {
                // Built fresh for each call; only the selection of one or more files of the SIS
                // parts type is offered.
                OpenFileDialog df = new OpenFileDialog();

                try
                {
                    // Any failure reading the last used folder is ignored, so the dialog still
                    // opens in its default folder.
                    df.InitialDirectory = RegHelper.GetLastSISPartsAttachPath();
                }
                catch
                {
                }

                df.Filter = FILE_DIALOG_FILTER;
                df.FilterIndex = 1;
                df.RestoreDirectory = true;
                df.Multiselect = true;
                df.Title = LanguageManager.GetBaseLanguageLabel(ADD_ATTACH_TITLE);


                if (df.ShowDialog() == DialogResult.OK)
                {
                    System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;

                    // Each selected file is handled on its own: a success remembers its folder for
                    // the next dialog, a failure shows the message with the file name appended,
                    // and the loop goes on.
                    foreach (string fileName in df.FileNames)
                    {
                        if (AddAttachmentFile(fileName))  // show the SISInformation dialog for each
                        {
                            FileInfo f = new FileInfo(fileName);
                            RegHelper.SetLastSISPartsAttachPath(f.DirectoryName);
                        }
                        else
                        {
                            string strError = LanguageManager.GetBaseLanguageLabel(ERR_MSG_ATTACH_FILE);
                            strError += fileName;
                            MsgBox.Show(strError, "Service Report", MsgBoxButtons.OK);
                        }
                    }


                    System.Windows.Forms.Cursor.Current = Cursors.Default;

                    // True means the dialog was confirmed, even if every file failed; false means
                    // it was cancelled or an exception was logged.
                    return true;
                }

                return false;

            }
            // Catch All Exceptions here
            catch (Exception ex)
            {
                ExceptionWriter.WriteToDBLog((int)ExceptionLogType.FatalError, 3008, MethodBase.GetCurrentMethod().Name, ex.Message);
                return false;
            }
        }

        /// <summary>
        /// Checks that the file exists, dispatches on its extension, removes a file that RegHelper
        /// reports as being in a temporary folder once it was added, and rebinds the grids.
        /// </summary>
        public bool AddAttachmentFile(string strAttachmentFile)
        {
            try
            {
                ExceptionWriter.WriteInfoToDBLog((int)ExceptionLogType.Error, "Adding the following attachment file: " + strAttachmentFile);

                if (!File.Exists(strAttachmentFile))
                {
                    return false;
                }

                FileInfo fileattachment = new FileInfo(strAttachmentFile);
                bool blnAttachmentAdded = false;

                // The extension is lowercased first, so "Parts.SIS-TO-SERVICEREPORT" still
                // matches; every other extension returns false.
                switch (fileattachment.Extension.ToLower())
                {
                    case ".sis-to-servicereport":
                        // include the SIS parts file
                        blnAttachmentAdded = AddSISPartsFile(strAttachmentFile);
                        break;
                    default:
                        blnAttachmentAdded = false;
                        break;
                }

                if (blnAttachmentAdded)
                {
                    // this file is saved in the SIS Temp folder.  delete after saving in the SR.
                    try
                    {
                        // Only files in the folder RegHelper reports as temporary are deleted;
                        // other source files stay where they are.
                        if (RegHelper.IsFolderTemporary(strAttachmentFile))
                        {
                            File.Delete(strAttachmentFile);
                        }
                    }
                    catch (IOException)
                    {
                        // A file that is locked or in use is left in place and only logged, and
                        // the result stays true.
                        ExceptionWriter.WriteInfoToDBLog((int)ExceptionLogType.Error, "Could not clean up following attachment file: " + strAttachmentFile);
                    }
                    catch (Exception ex)
                    {
                        ExceptionWriter.WriteToDBLog((int)ExceptionLogType.CriticalError, 3008, MethodBase.GetCurrentMethod().Name, ex.Message);
                    }
                }

                // Reassigning the same object runs the setter again, which clears and rebuilds the
                // bindings so the imported rows show; this runs whether or not the file was added.
                Parts = Parts; // When attachments are added, it should refresh the Attachments DataGrid

                return blnAttachmentAdded;
            }
            // Catch All Exceptions here
            catch (Exception ex)
            {
                ExceptionWriter.WriteToDBLog((int)ExceptionLogType.CriticalError, 3008, MethodBase.GetCurrentMethod().Name, ex.Message);
                return false;
            }
        }

        private bool AddSISPartsFile(string strPartsFile)
        {
            try
            {
                // The dialog is given the segment and file name before the file is read, though it
                // is shown only if the file has a PARTDETAILS table.
                SISInformation myForm = new SISInformation();
                myForm.ReportSegment = mSegment;
                myForm.PartsFileName = strPartsFile;

                DataSet dsSIS = new DataSet();
                if (!File.Exists(strPartsFile))
                {
                    return false;
                }

                // DTDs are skipped and no external resources are resolved while the file is read
                // into the DataSet.
                XmlReaderSettings xmlSettings = new XmlReaderSettings();
                xmlSettings.DtdProcessing = DtdProcessing.Ignore;
                xmlSettings.XmlResolver = null;
                using (XmlReader xmlReader = XmlReader.Create(strPartsFile, xmlSettings))
                {
                    dsSIS.ReadXml(xmlReader);
                }

                // A file without a PARTDETAILS table still returns true, with no dialog shown, no
                // PCF update and no event raised.
                if(dsSIS.Tables["PARTDETAILS"] != null)
                {
                    // Shown modally and owned by this control; the PCF update and the event follow
                    // only after it closes.
                    myForm.ShowDialog(this);

                    AddPartsDataToPCF();

                    RaisePartsDataAddedEvent(dsSIS);
                }
            }
            // All exceptions are handled here
            catch (Exception ex)
            {
                ExceptionWriter.WriteToDBLog((int)ExceptionLogType.FatalError, 3008, MethodBase.GetCurrentMethod().Name, ex.Message);                
                return false;
            }

            return true;
        }

        /// <summary>
        /// Sends the parts table ordered for the PCF only when parts data exists; it dereferences
        /// Parts and PCF, so both must be set before a call.
        /// </summary>
        public void AddPartsDataToPCF()
        {
            if (Parts.PartsData != null)
            {
                DataTable dtPart = Parts.GetPartsOrderedForPCF();
                PCF.SetSISData(dtPart);
            }
        }

        #region Event Raised when a SIS Parts DataSet are added
        // SIS Parts, Model, Serial Number, WorkOrder Number are retrieved from DataSet
        public event PartsDataAddedEventDelegate PartsDataAddedEvent;

        /// <summary>
        /// Raise an event
        /// </summary>
        private void RaisePartsDataAddedEvent(DataSet dsSIS)
        {
            // Its fields stay null until a matching table supplies them; the checks below turn
            // null into an empty string.
            PartsDataAddedEventArgs e = new PartsDataAddedEventArgs();

            //Fill Model, Serial Number
            if (dsSIS.Tables["PARTSLIST"] != null)
            {
                // Only the first row is read; an empty PARTSLIST table throws here, and
                // AddSISPartsFile's catch then logs it and returns false.
                DataRow MasterRow = dsSIS.Tables["PARTSLIST"].Rows[0];

                if (MasterRow != null && MasterRow.RowState != DataRowState.Deleted)
                {
                    // A missing value comes back as DBNull.Value, whose ToString gives an empty
                    // string rather than null.
                    e.SerialNumber = DBHelper.GetColumnValueAtRow(MasterRow, "SerialNumber", true, DBNull.Value).ToString();
                    e.Model = DBHelper.GetColumnValueAtRow(MasterRow, "Model", true, DBNull.Value).ToString();
                }
            }

            // Fill Work Order
            if (dsSIS.Tables["HEADER"] != null)
            {
                DataRow HeaderRow = dsSIS.Tables["HEADER"].Rows[0];

                if (HeaderRow != null && HeaderRow.RowState != DataRowState.Deleted)
                {
                    // The work order is taken from the first HEADER row's WORKORDER column in the
                    // same way as the model and serial number.
                    e.WorkOrder = DBHelper.GetColumnValueAtRow(HeaderRow, "WORKORDER", true, DBNull.Value).ToString();  
                }
            }

            if (e.SerialNumber == null)
            {
                e.SerialNumber = string.Empty;
            }
            else
            {
                // Surrounding blanks are removed, so " 4ZR1234 " is passed on as "4ZR1234".
                e.SerialNumber = e.SerialNumber.Trim();
            }

            if (e.Model == null)
            {
                e.Model = string.Empty;
            }
            else
            {
                e.Model = e.Model.Trim();
            }


            if (e.WorkOrder == null)
            {
                e.WorkOrder = string.Empty;
            }
            else
            {
                e.WorkOrder = e.WorkOrder.Trim();
            }

            // Raise the event if there is at least one subscriber
            if (PartsDataAddedEvent != null)
            {
                // The work order, model and serial number reach subscribers as non-null strings
                // after the checks above.
                PartsDataAddedEvent(this, e);
            }

        }
        
        #endregion
        #endregion
    }

#region EventArgs
    /// <summary>
    /// EventArgs Class
    /// for sending SIS Parts data from the Parts USerControl to the ReportPanel
    /// </summary>
    public class PartsDataAddedEventArgs : EventArgs
    {
        /// <summary>
        /// Work order from the first HEADER row, trimmed, or empty when the file has none.
        /// </summary>
        public string WorkOrder;

        /// <summary>
        /// Model from the first PARTSLIST row, trimmed, or empty when missing.
        /// </summary>
        public string Model;

        /// <summary>
        /// Serial number from the first PARTSLIST row, trimmed, or empty when missing.
        /// </summary>
        public string SerialNumber;

        public PartsDataAddedEventArgs()
        {
        }
    }
    #endregion

}
