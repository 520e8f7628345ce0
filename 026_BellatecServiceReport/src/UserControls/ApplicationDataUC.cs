/*
 * Lists a report's application-data attachments in a grid and previews the selected one as HTML in
 * an embedded browser. Setting AppData binds the grid, through a BindingSource, to the
 * ApplicationData object's table. Each change of the current cell runs DisplayCurrentReport, which
 * has ApplicationData write a preview file and then points the browser at it. Adding passes each
 * file picked in a multi-select dialog to ApplicationData. Deleting asks for confirmation, marks
 * the current row deleted and flags the data dirty. Control texts come from LanguageManager keys
 * and are set on load and whenever CurrentLanguage is assigned.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;
using System.ComponentModel;
using System.Data;
using System.Diagnostics;
using System.IO;

using Bellatec.ServiceReport.BusinessLayer;
using Bellatec.ServiceReport.Forms;
using Bellatec.ServiceReport.Utility;
using Bellatec.SR.ServiceReportDataStructures;

using AxWSPELLLib;



namespace Bellatec.ServiceReport.UserControls
{
    internal class ApplicationDataUC : BaseUserCtrl
    {
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.Button btnDelete;
        private System.Windows.Forms.Button btnAdd;
        private System.Windows.Forms.DataGridView dgvApplicationData;
        private System.Windows.Forms.DataGridViewTextBoxColumn gtcApplication;
        private System.Windows.Forms.DataGridViewTextBoxColumn gtcReport;
        private System.Windows.Forms.DataGridViewTextBoxColumn gtcCreated;
        private System.Windows.Forms.WebBrowser webBrowser1;
        private System.Windows.Forms.Panel panel1;

        private string               m_strSession;             // for Trace
        /// <summary>
        /// Owns the attachment table and the preview file. It is null until AppData is set, and
        /// DisplayCurrentReport and the current-cell handler do nothing while it is null.
        /// </summary>
        private ApplicationData      mApplicationData;
        /// <summary>
        /// Sits between the grid and the table; its Current row decides which attachment is
        /// previewed or deleted.
        /// </summary>
        private BindingSource        bindingSource = new BindingSource();

        /// <summary>
        /// These constants are keys looked up through LanguageManager, not display text.
        /// </summary>
        private const string LBL_APPLICATION = "str-APPLICATION";
        private const string LBL_APPDATA = "str-APPDATA";
        private const string LBL_REPORT = "str-REPORT";
        private const string LBL_CREATED = "str-CREATED";
        private const string LBL_DELETE = "str-DELETE";
        private const string LBL_ADD = "str-ADD";
        /// <summary>
        /// Key of the confirmation message shown before a row is deleted.
        /// </summary>
        private const string ERR_MSG_AREYOUSURE = "str-10201";

        /// <summary>
        /// The first filter entry combines all three attachment extensions, and FilterIndex 1 in
        /// ShowAddAttachmentDialog selects it by default.
        /// </summary>
        private const string FILE_DIALOG_FILTER = "All application attachments (*.et-to-servicereport;*.ta-to-servicereport;*.dt-to-servicereport)|*.et-to-servicereport;*.ta-to-servicereport;*.dt-to-servicereport|ET attachments (*.et-to-servicereport)|*.et-to-servicereport|Technical Analysis attachments (*.ta-to-servicereport)|*.ta-to-servicereport|DataTech attachments (*.dt-to-servicereport)|*.dt-to-servicereport";
        private const string TXT_ADD = "str-ADD";
        private const string ADD_ATTACH_TITLE = "str-9222";
        private const string ERR_MSG_ATTACH_FILE = "str-9266";
        /// <summary>
        /// OID of the attachment whose preview is on screen. An empty value means none, so the next
        /// current row always gets its preview written.
        /// </summary>
        private string mCurrentlyDisplayedAttachmentOID = "";
        /// <summary>
        /// Replaced through CurrentLanguage, which also relabels the controls.
        /// </summary>
        private Language mCurrentLanguage = new Language("English", "09", "0009", true);

        public ApplicationDataUC()
        {
            InitializeComponent();
        }

        /** @brief Clean up any resources being used. */
        protected override void Dispose(bool disposing)
        {
            // The table cleanup runs whenever Dispose is called, whether or not disposing is true,
            // and before the base class is disposed.
            if (mApplicationData != null)
                mApplicationData.CleanUpApplicationDataObjectsTable();

            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /** @brief Initialize languages and setup help */
        private void ApplicationDataUC_Load(object sender, EventArgs e)
        {
            try
            {
                SetLabelNames();
            }
            catch (Exception ex)
            {
                // Load failures are logged to the database and then rethrown. The new message
                // joins the two texts with " | ", for example "Outer | Inner", or "Outer | " when
                // there is no inner exception.
                ExceptionWriter.WriteToDBLog((int)FUNCTION_CODE.AD_INIT_DATA_TABLE,
                    (int)MODULE_ID.MODULE_REPORT_PREPARATION, MethodBase.GetCurrentMethod().Name, ex.Message);
                throw new Exception(ex.Message + " | " + (ex.InnerException != null ? ex.InnerException.Message : string.Empty));
            }
        }

        /** @brief "SetLabelNames" will label the controls on the User Control */
        public void SetLabelNames()
        {
            btnDelete.Text         = LanguageManager.GetCurrentLanguageLabel( LBL_DELETE );
            gtcApplication.HeaderText = LanguageManager.GetCurrentLanguageLabel( LBL_APPLICATION );
            gtcCreated.HeaderText     = LanguageManager.GetCurrentLanguageLabel(LBL_CREATED );
            gtcReport.HeaderText      = LanguageManager.GetCurrentLanguageLabel( LBL_REPORT );
            btnAdd.Text            = LanguageManager.GetCurrentLanguageLabel( TXT_ADD );
            lblSectionTitle.Text   = LanguageManager.GetCurrentLanguageLabel( LBL_APPDATA );

            // Help is wired up only when the registry returns a non-empty help path. F1 on the
            // group container or on the control then opens the help index at the keyword set here.
            string helpFile = 
                RegHelper.GetHelpFilePath();
            if (helpFile != string.Empty)
            {
                this.helpProvider.HelpNamespace =
                    RegHelper.GetHelpFilePath();
                this.helpProvider.SetHelpKeyword(
                    this.grpContainer, "1200");
                this.helpProvider.SetHelpNavigator(
                    this.grpContainer, HelpNavigator.Index);
                this.helpProvider.SetShowHelp(
                    this.grpContainer, true);
                this.helpProvider.SetShowHelp(
                    this, true);
            }
        }

        /// <summary>
        /// Required method for Designer support.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ApplicationDataUC));
            this.webBrowser1 = new System.Windows.Forms.WebBrowser();
            this.panel1 = new System.Windows.Forms.Panel();
            this.btnDelete = new System.Windows.Forms.Button();
            this.btnAdd = new System.Windows.Forms.Button();
            this.dgvApplicationData = new System.Windows.Forms.DataGridView();
            this.gtcApplication = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.gtcReport = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.gtcCreated = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.grpContainer.SuspendLayout();
            this.panel1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvApplicationData)).BeginInit();
            this.SuspendLayout();
            // 
            // grpContainer
            // 
            this.grpContainer.Controls.Add(this.webBrowser1);
            this.grpContainer.Controls.Add(this.panel1);
            this.grpContainer.Size = new System.Drawing.Size(885, 804);
            // 
            // lblSectionTitle
            // 
            this.lblSectionTitle.Text = "      Application Data";
            // 
            // webBrowser1
            // 
            this.webBrowser1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.webBrowser1.Location = new System.Drawing.Point(3, 241);
            this.webBrowser1.MinimumSize = new System.Drawing.Size(20, 20);
            this.webBrowser1.Name = "webBrowser1";
            this.webBrowser1.Size = new System.Drawing.Size(879, 560);
            this.webBrowser1.TabIndex = 6;
            this.webBrowser1.AllowWebBrowserDrop = false;
            this.webBrowser1.IsWebBrowserContextMenuEnabled = false;
            // 
            // btnDelete
            // 
            this.btnDelete.BackColor = System.Drawing.SystemColors.Control;
            this.btnDelete.Location = new System.Drawing.Point(554, 184);
            this.btnDelete.Name = "btnDelete";
            this.btnDelete.Size = new System.Drawing.Size(75, 23);
            this.btnDelete.TabIndex = 5;
            this.btnDelete.Text = "Delete";
            this.btnDelete.UseVisualStyleBackColor = false;
            this.btnDelete.Click += new System.EventHandler(this.btnDelete_Click);
            // 
            // btnAdd
            // 
            this.btnAdd.BackColor = System.Drawing.SystemColors.Control;
            this.btnAdd.Location = new System.Drawing.Point(454, 184);
            this.btnAdd.Name = "btnAdd";
            this.btnAdd.Size = new System.Drawing.Size(75, 23);
            this.btnAdd.TabIndex = 4;
            this.btnAdd.Text = "Add";
            this.btnAdd.UseVisualStyleBackColor = false;
            this.btnAdd.Click += new System.EventHandler(this.btnAdd_Click);
            this.btnAdd.Visible = false;
            // 
            // dgvApplicationData
            // 
            this.dgvApplicationData.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.gtcApplication,
            this.gtcReport,
            this.gtcCreated});
            this.dgvApplicationData.Location = new System.Drawing.Point(10, 24);
            this.dgvApplicationData.Name = "dgvApplicationData";
            this.dgvApplicationData.Size = new System.Drawing.Size(845, 150);
            this.dgvApplicationData.TabIndex = 1;
            this.dgvApplicationData.ColumnHeadersDefaultCellStyle.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
            this.dgvApplicationData.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.RowHeaderSelect;
            this.dgvApplicationData.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnKeystrokeOrF2;
            this.dgvApplicationData.MultiSelect = false;
            this.dgvApplicationData.AutoGenerateColumns = false;
            this.dgvApplicationData.DataError += new System.Windows.Forms.DataGridViewDataErrorEventHandler(this.dgvApplicationData_DataError);
            this.dgvApplicationData.CurrentCellChanged += new System.EventHandler(this.dgvApplicationData_CurrentCellChanged);
            this.dgvApplicationData.AllowUserToDeleteRows = false;
            // 
            // panel1
            // 
            this.panel1.Controls.Add(this.btnAdd);
            this.panel1.Controls.Add(this.dgvApplicationData);
            this.panel1.Controls.Add(this.btnDelete);
            this.panel1.Dock = System.Windows.Forms.DockStyle.Top;
            this.panel1.Location = new System.Drawing.Point(3, 17);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(879, 230);
            // 
            // gtcApplication
            // 
            this.gtcApplication.HeaderText = "Application";
            this.gtcApplication.DataPropertyName = "Application";
            this.gtcApplication.ReadOnly = true;
            this.gtcApplication.Width = 200;
            // 
            // gtcReport
            // 
            this.gtcReport.HeaderText = "Report";
            this.gtcReport.DataPropertyName = "ReportName";
            this.gtcReport.ReadOnly = true;
            this.gtcReport.Width = 200;
            // 
            // gtcCreated
            // 
            this.gtcCreated.HeaderText = "Created";
            this.gtcCreated.DataPropertyName = "CreateTime";
            this.gtcCreated.ReadOnly = true;
            this.gtcCreated.Width = 200;
            // 
            // ApplicationDataUC
            // 
            this.Name = "ApplicationDataUC";
            this.Size = new System.Drawing.Size(885, 836);
            this.Load += new System.EventHandler(this.ApplicationDataUC_Load);
            this.grpContainer.ResumeLayout(false);
            this.panel1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dgvApplicationData)).EndInit();
            this.ResumeLayout(false);
        }

        /// <summary>
        /// Gets or sets the Session
        /// </summary>
        public string Session
        {   // for trace
            get { return m_strSession; }
            set { m_strSession = value; }
        }

        /** @brief ApplicationData specific implementation for "UserInterfaceModule" property. */
        protected override UserInterface UserInterfaceModule
        {
            get { return UserInterface.ApplicationData; }
        }

        /** @brief Sets the Application object for this class. */
        public ApplicationData AppData
        {
            set 
            { 
                mApplicationData = value;
                // Resetting the displayed OID makes sure the new data's current row rewrites the
                // preview, even when its OID matches the previous data's.
                mCurrentlyDisplayedAttachmentOID = "";
                // This clears only the grid's DataBindings collection; the grid's DataSource is
                // replaced or cleared in the next step.
                ClearBinding();
                // A null value also removes the previous DataSource from the binding source.
                if (mApplicationData != null) SetDataBinding();
                else bindingSource.DataSource = null;
            }
            get { return mApplicationData; }
        }

        /** @brief Gets and/or sets the CurrentLanguage  */
        public Language CurrentLanguage
        {
            get { return mCurrentLanguage; }
            set
            {
                mCurrentLanguage = value;
                SetLabelNames();
            }
        }

        /** @brief Get the currently selected report, transform it and write it out to an HTML file. */
        private void DisplayCurrentReport()
        {
            if (mApplicationData == null) return;

            // Current is null when the table has no rows, and the else branch below handles that
            // case.
            DataRowView currentItem =
                (DataRowView)bindingSource.Current;

            if (currentItem != null)
            {
                string attachmentOID = currentItem["AttachmentOID"].ToString();

                // Moving between cells of the same row changes the current cell but not the OID.
                // In that case the preview is neither rewritten nor reloaded.
                if (attachmentOID != mCurrentlyDisplayedAttachmentOID)
                {
                    mCurrentlyDisplayedAttachmentOID = attachmentOID;
                    mApplicationData.WritePreviewHTML(currentItem);
                    ShowHTML();
                }
            }
            else
            {
                // With no current row, the preview is cleared and the browser reloads it, so it
                // does not keep showing a removed attachment.
                mApplicationData.ClearPreviewHTML();
                ShowHTML();
            }
        }
        /** @brief Navigates to the value of the \b PreviewHTMLFilePath property. */
        public bool ShowHTML()
        {
            // Dereferences mApplicationData without a check, so callers must make sure it is set.
            // The method returns true in every case.
            this.webBrowser1.Navigate(mApplicationData.PreviewHTMLFilePath);
            return true;
        }

        /// <summary>
        /// Sets the data binding.
        /// </summary>
        private void SetDataBinding()
        {
            bindingSource.DataSource = mApplicationData.ApplicationDataTable; 
            dgvApplicationData.DataSource = bindingSource;
            // With AllowNew off, the binding source cannot add new rows through the grid.
            bindingSource.AllowNew = false;
            dgvApplicationData.Refresh();
        }

        /// <summary>
        /// Clears the binding.
        /// </summary>
        private void ClearBinding()
        {
            this.dgvApplicationData.DataBindings.Clear();
        }

        /**@brief Handles the data error event */
        private void dgvApplicationData_DataError(object sender,
            DataGridViewDataErrorEventArgs anError)
        {
            // Grid data errors are handed to the shared handler in BaseUserCtrl.
            HandleDataGridViewError(sender, anError);
        }

        /// <summary>
        /// General Cell Events
        /// </summary>
        private void dgvApplicationData_CellValidated(object sender, DataGridViewCellEventArgs e)
        {
            dgvApplicationData.Rows[e.RowIndex].ErrorText = String.Empty;
        }

        private void dgvApplicationData_CurrentCellChanged(object sender, EventArgs e)
        {
            // Mono's grid raises this while it binds, also before the report's application data
            // is set; a failure there would leave the grid unable to bind its columns.
            if (mApplicationData != null)
            {
                DisplayCurrentReport();
            }
        }

        public void EndEdit()
        {
            // Commits a pending edit, but only when a data source is bound.
            if (bindingSource != null && bindingSource.DataSource != null)
            {
                bindingSource.EndEdit();
            }
        }

        public int CheckSpelling( AxWSPELLLib.AxWSpell objAxWSpell )
        {
              return 0;
        }

        /** Shows the model dialog box for adding an attachment */
        public Boolean ShowAddAttachmentDialog()
        {
            try
            {
                OpenFileDialog openFileDialog1 = new OpenFileDialog();
                openFileDialog1.InitialDirectory = RegHelper.GetLastAppDataAttachPath();
                openFileDialog1.Filter = FILE_DIALOG_FILTER;
                openFileDialog1.FilterIndex = 1;
                openFileDialog1.RestoreDirectory = true;
                // Several files can be chosen at once. Each one is added separately, so one
                // failure does not stop the others.
                openFileDialog1.Multiselect = true;
                openFileDialog1.Title = LanguageManager.GetBaseLanguageLabel(ADD_ATTACH_TITLE);

                if (openFileDialog1.ShowDialog() == DialogResult.OK)
                {
                    Cursor.Current = Cursors.WaitCursor;
                    foreach (string fileName in openFileDialog1.FileNames)
                    {
                        // The last-used folder is saved only for files that were added; after a
                        // mixed batch it holds the folder of the last file that succeeded.
                        if (AddAttachmentFile(fileName))
                        {
                            //update the last attachment path
                            FileInfo fi = new FileInfo(fileName);
				        	RegHelper.SetLastAppDataAttachPath(fi.DirectoryName);
                        }
                        else
                        {
                            //generic error message for failed process
                            string errorMessage = LanguageManager.GetBaseLanguageLabel(ERR_MSG_ATTACH_FILE);
                            // The file path is appended straight after the localized message text.
                            errorMessage += fileName;
                            MsgBox.Show(errorMessage, "Service Report", MsgBoxButtons.OK );
                        }
                    }
                    Cursor.Current = Cursors.Default;
                    // Returns true whenever the dialog was confirmed, even if every file failed.
                    // False means it was cancelled or an exception was logged.
                    return true;
                }
                else 
                {
                    return false;
                }
            }

            catch (Exception exc)
            {
                ExceptionWriter.WriteToDBLog((int)FUNCTION_CODE.AD_ADD_FILE,
                    (int)MODULE_ID.MODULE_REPORT_PREPARATION, MethodBase.GetCurrentMethod().Name, exc.Message);
                return false;
            }
        }

        /* @brief Add the indicated file to the ApplicationData table. */
        public bool AddAttachmentFile(string filePath)
        {
            // Every attempt is logged before the add, so a failed add still leaves a trace.
            ExceptionWriter.WriteInfoToDBLog((int)FUNCTION_CODE.AD_ADD_FILE,
                "Adding the following attachment file: " + filePath);

            // ApplicationData does the real add. The source file is deleted only after a
            // successful add, and only if the registry helper reports its folder as temporary.
            bool success = mApplicationData.AddAttachmentFile(filePath);
            if (success) {
                try
                {
                    if (RegHelper.IsFolderTemporary(filePath))
                        File.Delete(filePath);
                }
                catch (Exception exc)
                {
                    // A failed delete of the temporary file is only logged and does not change the
                    // returned success.
                    ExceptionWriter.WriteToDBLog((int)FUNCTION_CODE.AD_ADD_FILE,
                        (int)MODULE_ID.MODULE_REPORT_PREPARATION, MethodBase.GetCurrentMethod().Name, exc.Message);
                }
            }

            return success;
        }

        /// <summary>
        /// "btnDelete_Click" ... Delete the currently selected row from the table
        /// </summary>
        private void btnDelete_Click(object sender, EventArgs e)
        {
            // Without a current row there is nothing to delete and no confirmation is shown.
            if (dgvApplicationData.CurrentRow == null) return;

            // Both buttons stay disabled while the confirmation is open and are re-enabled
            // afterwards, whatever the answer or outcome.
            btnDelete.Enabled = false;
            btnAdd.Enabled = false;
            lblSectionTitle.Focus();
            DialogResult dr = MsgBox.Show(ERR_MSG_AREYOUSURE, MsgBoxButtons.YesNo);
            if (dr == DialogResult.Yes)
            {
                try
                {
                    if (bindingSource.DataSource != null)
                    {
                        DataRowView dataRow = 
                            (DataRowView)bindingSource.Current;
                        if (dataRow != null)
                        {
                            // EndEdit commits any pending edit on the row before Delete. Delete
                            // removes a row that was added since the last AcceptChanges and
                            // otherwise marks it Deleted, so it can still be persisted as a
                            // deletion.
                            dataRow.EndEdit();
                            dataRow.Delete();
                            // MarkDirty flags the ApplicationData as changed, because a deleted
                            // row alone is not reported here.
                            mApplicationData.MarkDirty();
                        }
                    }
                }
                catch(Exception exc)
                {
                    // Delete failures are logged only; the user sees no message.
                    ExceptionWriter.WriteToDBLog((int)FUNCTION_CODE.AD_DELETE,
                        (int)MODULE_ID.MODULE_REPORT_PREPARATION, MethodBase.GetCurrentMethod().Name, exc.Message);
                }
            }
            btnDelete.Enabled = true;
            btnAdd.Enabled = true;
        }

        /** @brief Opens the file dialog for searching for an attachment to add to the list. */
        private void btnAdd_Click(object sender, EventArgs e)
        {
	          // The result is ignored, because the dialog reports failed files itself.
	          ShowAddAttachmentDialog();
        }
    }
}
