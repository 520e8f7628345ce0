/*
 * Lists a report's attachments in a grid bound through a BindingSource to the attachments table,
 * previews the current row in an embedded web browser, and lets the user open, add, delete and
 * save attachment files. Assigning the Attachments property rebinds the grid, and from then on a
 * change of current cell writes a preview HTML file through the attachments object and navigates
 * the browser to it, skipping the write while the same attachment stays current. The button
 * handlers read the current DataRowView from the binding source, disable every button while they
 * run and re-enable them afterwards, and fetch file contents from the database by the row's
 * AttachmentOID. Adding stores the file in the database first and only then appends a grid row,
 * while deleting only marks the row Deleted and flags the collection dirty. Callers can commit
 * pending grid edits with EndEdit and run a spell check over the Description and Title of each row
 * that is not deleted.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using System.Data;
using System.Diagnostics;
using System.IO;

using Bellatec.ServiceReport.Forms;
using Bellatec.ServiceReport.Utility;
using Bellatec.ServiceReport.BusinessLayer;


namespace Bellatec.ServiceReport.UserControls
{
	/// <summary>
	/// Summary description for AttachmentsUC.
	/// </summary>
	internal class AttachmentsUC : BaseUserCtrl
	{
		#region Private Variables  and Instantiations

		/// <summary>
		/// Sits between the grid and the attachments table; every handler reads the selected row
		/// from its Current rather than from the grid itself.
		/// </summary>
		private BindingSource bindingSource = new BindingSource();
		/// <summary>
		/// Stays null until the Attachments property is set; DisplayCurrentFile and the button
		/// handlers call into it once the binding source has a data source.
		/// </summary>
		private Attachments mAttachments = null;
		/// <summary>
		/// OID of the attachment now shown in the preview, compared in DisplayCurrentFile so moving
		/// between cells of the same row does not rewrite the preview file.
		/// </summary>
		private string mCurrentlyDisplayedAttachmentOID = "";
		/// <summary>
		/// CurrentLanguage compares new values against this with Equals, so labels are only
		/// reloaded when the language really changes.
		/// </summary>
		private Language mCurrentLanguage = new Language("English", "09", "0009", true);

		/// <summary>
		/// CheckSpelling compares each spell checker result with this value and hands it back to
		/// its caller, so a cancelled check can be told apart from an error count.
		/// </summary>
		private const int SPELL_CHECKER_CANCEL = -17; // When user pressed Cancel, spell checker returns -17.

		#endregion

		#region Language Labels/Field names constants

		/// <summary>
		/// These are lookup keys passed to LanguageManager in SetLabelNames, not display text.
		/// </summary>
		private const string LBL_VIEW = "str-VIEW";
		private const string LBL_ADD = "str-ADD";
		private const string LBL_DELETE = "str-DELETE";
		private const string LBL_SAVEAS = "str-SAVEAS";
		private const string LBL_SAVEALL = "str-SAVEALL";
        private const string LBL_SECTION = "str-ATTACHMENTS";
		private const string COL_NAME = "str-NAME";
		private const string COL_SIZE = "str-SIZE";
		private const string COL_MODIFIED = "str-MODIFIED";
		private const string COL_DESCRIPTION = "str-DESCRIPTION";
		private const string COL_TITLE = "str-TITLE";

		#endregion

		#region Error Messages constants

		/// <summary>
		/// Message keys for MsgBox.Show; ERR_MSG_ATTACH_FILE is resolved through
		/// GetBaseLanguageLabel instead so the failing file path can be appended to it.
		/// </summary>
		private const string ERR_MSG_AREYOUSURE = "str-10201";
		private const string ERR_MSG_ATTACH_FILE = "str-9266";
		private const string ERR_MSG_DETACHFILE = "str-9221";

		#endregion
 	
		#region ReportLanguageLabels

		/// <summary>
		/// Keys for dialog titles and text, resolved with GetBaseLanguageLabel; FILE_DIALOG_FILTER
		/// is a literal filter string shared by the open and save dialogs.
		/// </summary>
		private const string ADD_ATTACH_TITLE		= "str-9222";
		private const string SAVE_ATTACH_TITLE		= "str-9223";
		private const string SAVE_ALL_ATTACH_TITLE	= "str-9224";
		private const string SAVE_ALL_ATTACH_TEXT	= "str-9225";
		private const string FILES_ATTACHED			= "str-9227";
		private const string FILES_DETACHED			= "str-9229";
		private const string FILE_DIALOG_FILTER		= "All files (*.*)|*.*";

		#endregion

		#region Windows Form Designer Variables
		private Bellatec.ServiceReport.UserControls.FrmCustomButton btnView;
		private Bellatec.ServiceReport.UserControls.FrmCustomButton btnAdd;
		private Bellatec.ServiceReport.UserControls.FrmCustomButton btnDelete;
		private Bellatec.ServiceReport.UserControls.FrmCustomButton btnSaveAs;
		private Bellatec.ServiceReport.UserControls.FrmCustomButton btnSaveAll;
		private System.Windows.Forms.DataGridView dgvAttachments;
		private System.Windows.Forms.DataGridViewTextBoxColumn gtcName;
		private System.Windows.Forms.DataGridViewTextBoxColumn gtcSize;
		private System.Windows.Forms.DataGridViewTextBoxColumn gtcModified;
		private System.Windows.Forms.DataGridViewTextBoxColumn gtcDescription;
		private System.Windows.Forms.DataGridViewTextBoxColumn gtcTitle;
		private System.ComponentModel.IContainer components = null;
		#endregion
		/// <summary>
		/// Docked to the top of the group and holds the grid and the five buttons.
		/// </summary>
		private System.Windows.Forms.Panel panel1;
		/// <summary>
		/// Fills the space below the button panel and displays the preview HTML file written by the
		/// attachments object.
		/// </summary>
		private System.Windows.Forms.WebBrowser webBrowser1;

		#region Constructor/Destructor
		/// <summary>
		/// Constructor
		/// </summary>
		internal AttachmentsUC()
		{
			InitializeComponent();
		}

		/// <summary>
		/// A failure while applying labels is logged instead of thrown, so the control still
		/// finishes loading.
		/// </summary>
		private void AttachmentsUC_Load(object sender, System.EventArgs e)
		{
			try
			{
				SetLabelNames();
			}
			catch(Exception ex)
			{
                ExceptionWriter.WriteToDBLog((int)ErrorType.UICTRL, (int)ErrorSubType.ATTACH_UserCtrl, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message);
			}

		}

		/// <summary>
		/// Overrides the parent dispose definition
		/// </summary>
		protected override void Dispose( bool disposing )
		{
            // Placed outside the disposing check, so the attachments object's cleanup also runs
            // when Dispose is reached with disposing false.
            if (mAttachments != null)
            {
                mAttachments.CleanUpAttachmentObjectsTable();
            }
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
		/// Called on Load and whenever CurrentLanguage changes; each label is read with an "as
		/// string" cast, so a label that is not a string leaves the text null.
		/// </summary>
		private void SetLabelNames()
		{
			//set form control's labels
			this.btnView.Text = (LanguageManager.GetCurrentLanguageLabel(LBL_VIEW) as string);
			this.btnAdd.Text = (LanguageManager.GetCurrentLanguageLabel(LBL_ADD) as string);
			this.btnDelete.Text = (LanguageManager.GetCurrentLanguageLabel(LBL_DELETE) as string);
			this.btnSaveAs.Text = (LanguageManager.GetCurrentLanguageLabel(LBL_SAVEAS) as string);
			this.btnSaveAll.Text = (LanguageManager.GetCurrentLanguageLabel(LBL_SAVEALL) as string);
			this.lblSectionTitle.Text = (LanguageManager.GetCurrentLanguageLabel(LBL_SECTION) as string);
			this.gtcName.HeaderText = (LanguageManager.GetCurrentLanguageLabel(COL_NAME) as string);
			this.gtcSize.HeaderText = (LanguageManager.GetCurrentLanguageLabel(COL_SIZE) as string);
			this.gtcModified.HeaderText = (LanguageManager.GetCurrentLanguageLabel(COL_MODIFIED) as string);
			this.gtcDescription.HeaderText = (LanguageManager.GetCurrentLanguageLabel(COL_DESCRIPTION) as string);
			this.gtcTitle.HeaderText = (LanguageManager.GetCurrentLanguageLabel(COL_TITLE) as string);
	
			// Help is wired only when a help file path is registered; with an empty path the help
			// provider is left as it was.
			string helpfile_path = RegHelper.GetHelpFilePath();
			if (helpfile_path != string.Empty)
			{
				// Help opens on the file's index at the given keyword, for the group container and
				// for the control itself.
				this.helpProvider.HelpNamespace = RegHelper.GetHelpFilePath();
				this.helpProvider.SetHelpKeyword(this.grpContainer, "1200");			
				this.helpProvider.SetHelpNavigator(this.grpContainer, System.Windows.Forms.HelpNavigator.Index);
				this.helpProvider.SetShowHelp(this.grpContainer, true);
				this.helpProvider.SetShowHelp(this, true);
			}
		}

		#endregion

		#region Properties
		/// <summary>
		/// Indicates what performance report language should be used on the UI
		/// </summary>
		public Language CurrentLanguage
		{
			get{return mCurrentLanguage;}
			set
			{
				// Assigning an equal language does nothing, so SetLabelNames is not run again.
				if(!mCurrentLanguage.Equals(value))
				{
					mCurrentLanguage = value;
					SetLabelNames();
				}
			}
		}

        ///<summary>
        /// Summary description Attachments
        ///</summary>
        public Attachments Attachments
        {
            get { return mAttachments; }
            set
            {
                // The field is assigned before binding because SetDataBinding reads its
                // AttachmentTable.
                this.mAttachments = value;
                ClearBinding();
                // Assigning null only clears the grid's property bindings and binds nothing new.
                if (this.mAttachments != null)
	            {
                    // Reset so the first row of the new table gets a preview even if its OID
                    // matches the one shown before.
                    mCurrentlyDisplayedAttachmentOID = "";
		            SetDataBinding();
	            }
            }
        }
	
		/// <summary>
		/// Overrides parent class function
		/// </summary>
		protected override UserInterface UserInterfaceModule
		{
			// Tells the base control which module this user control stands for.
			get{return UserInterface.Attachments;}
		}
		#endregion

		#region Component Designer generated code
		/// <summary>
		/// Initializes the components on the form
		/// </summary>
		private void InitializeComponent()
		{
			System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle1 = new System.Windows.Forms.DataGridViewCellStyle();
			this.dgvAttachments = new System.Windows.Forms.DataGridView();
			this.gtcName = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.gtcSize = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.gtcModified = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.gtcDescription = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.gtcTitle = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.btnView = new Bellatec.ServiceReport.UserControls.FrmCustomButton();
			this.btnAdd = new Bellatec.ServiceReport.UserControls.FrmCustomButton();
			this.btnDelete = new Bellatec.ServiceReport.UserControls.FrmCustomButton();
			this.btnSaveAs = new Bellatec.ServiceReport.UserControls.FrmCustomButton();
			this.btnSaveAll = new Bellatec.ServiceReport.UserControls.FrmCustomButton();
			this.panel1 = new System.Windows.Forms.Panel();
			this.webBrowser1 = new System.Windows.Forms.WebBrowser();
			this.grpContainer.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.dgvAttachments)).BeginInit();
			this.panel1.SuspendLayout();
			this.SuspendLayout();
			// 
			// grpContainer
			// 
			this.grpContainer.Controls.Add(this.webBrowser1);
			this.grpContainer.Controls.Add(this.panel1);
			this.grpContainer.Size = new System.Drawing.Size(885, 841);
			// 
			// lblSectionTitle
			// 
			this.lblSectionTitle.Text = "      Attachments";
			// 
			// dgvAttachments
			// 
			this.dgvAttachments.Location = new System.Drawing.Point(10, 24);
			this.dgvAttachments.Name = "dgvAttachments";
			this.dgvAttachments.Size = new System.Drawing.Size(845, 150);
			this.dgvAttachments.TabIndex = 1;
			this.dgvAttachments.ColumnHeadersDefaultCellStyle.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
            System.Windows.Forms.DataGridViewColumnCollection dataGridViewColumns1 = this.dgvAttachments.Columns;
            System.Windows.Forms.DataGridViewColumn[] dataGridViewColumnArray1 = new System.Windows.Forms.DataGridViewColumn[] {
            this.gtcName,
            this.gtcSize,
            this.gtcModified,
            this.gtcTitle,
            this.gtcDescription};
            dataGridViewColumns1.AddRange(dataGridViewColumnArray1);
			this.dgvAttachments.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.RowHeaderSelect;
			this.dgvAttachments.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnKeystrokeOrF2;
			this.dgvAttachments.MultiSelect = false;
			this.dgvAttachments.AutoGenerateColumns = false;
			this.dgvAttachments.CellValidated += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvAttachments_CellValidated);
			this.dgvAttachments.DataError += new System.Windows.Forms.DataGridViewDataErrorEventHandler(this.dgvAttachments_DataError);
			this.dgvAttachments.CurrentCellChanged += new System.EventHandler(this.dgvAttachments_CurrentCellChanged);
			this.dgvAttachments.AllowUserToDeleteRows = false;
			this.dgvAttachments.AllowUserToAddRows = false;
			// 
			// gtcName
			// 
			this.gtcName.DataPropertyName = "Filename";
			this.gtcName.Name = "Filename";
			this.gtcName.ReadOnly = true;
			this.gtcName.Width = 150;
			// 
			// gtcSize
			// 
			this.gtcSize.DataPropertyName = "FileSize";
			this.gtcSize.Name = "FileSize";
			this.gtcSize.DefaultCellStyle.Alignment = System.Windows.Forms.DataGridViewContentAlignment.TopRight;
			this.gtcSize.DefaultCellStyle.Format = "n0";
			this.gtcSize.ReadOnly = true;
			this.gtcSize.Width = 65;
			// 
			// gtcModified
			// 
			this.gtcModified.DataPropertyName = "ModifiedTime";
			this.gtcModified.Name = "ModifiedTime";
			this.gtcModified.ReadOnly = true;
			this.gtcModified.Width = 65;
			// 
			// gtcDescription
			// 
			this.gtcDescription.DataPropertyName = "Description";
			this.gtcDescription.Name = "Description";
			this.gtcDescription.Width = 306;
			//set attributes to handle max allowable length
			this.gtcDescription.MaxInputLength = 255;	//set maximum length
			// 
			// gtcTitle
			// 
			this.gtcTitle.DataPropertyName = "Title";
			this.gtcTitle.Name = "Title";
			this.gtcTitle.Width = 200;
			//set attributes to handle max allowable length
			this.gtcTitle.MaxInputLength = 255;	//set maximum length
			// 
			// btnView
			// 
			this.btnView.BackColor = System.Drawing.SystemColors.Control;
			this.btnView.Location = new System.Drawing.Point(156, 186);
			this.btnView.Name = "btnView";
			this.btnView.Size = new System.Drawing.Size(75, 23);
			this.btnView.TabIndex = 2;
			this.btnView.Text = "View";
			this.btnView.UseVisualStyleBackColor = false;
			this.btnView.Click += new System.EventHandler(this.btnView_Click);
			this.btnView.AutoSize = true;
			// 
			// btnAdd
			// 
			this.btnAdd.BackColor = System.Drawing.SystemColors.Control;
			this.btnAdd.Location = new System.Drawing.Point(256, 186);
			this.btnAdd.Name = "btnAdd";
			this.btnAdd.Size = new System.Drawing.Size(75, 23);
			this.btnAdd.TabIndex = 3;
			this.btnAdd.Text = "Add";
			this.btnAdd.UseVisualStyleBackColor = false;
			this.btnAdd.Click += new System.EventHandler(this.btnAdd_Click);
			this.btnAdd.AutoSize = true;
			// 
			// btnDelete
			// 
			this.btnDelete.BackColor = System.Drawing.SystemColors.Control;
			this.btnDelete.Location = new System.Drawing.Point(356, 186);
			this.btnDelete.Name = "btnDelete";
			this.btnDelete.Size = new System.Drawing.Size(75, 23);
			this.btnDelete.TabIndex = 4;
			this.btnDelete.Text = "Delete";
			this.btnDelete.UseVisualStyleBackColor = false;
			this.btnDelete.Click += new System.EventHandler(this.btnDelete_Click);
			this.btnDelete.AutoSize = true;
			// 
			// btnSaveAs
			// 
			this.btnSaveAs.BackColor = System.Drawing.SystemColors.Control;
			this.btnSaveAs.Location = new System.Drawing.Point(456, 186);
			this.btnSaveAs.Name = "btnSaveAs";
			this.btnSaveAs.Size = new System.Drawing.Size(75, 23);
			this.btnSaveAs.TabIndex = 5;
			this.btnSaveAs.Text = "Save As";
			this.btnSaveAs.UseVisualStyleBackColor = false;
			this.btnSaveAs.Click += new System.EventHandler(this.btnSaveAs_Click);
			this.btnSaveAs.AutoSize = true;
			// 
			// btnSaveAll
			// 
			this.btnSaveAll.BackColor = System.Drawing.SystemColors.Control;
			this.btnSaveAll.Location = new System.Drawing.Point(556, 186);
			this.btnSaveAll.Name = "btnSaveAll";
			this.btnSaveAll.Size = new System.Drawing.Size(75, 23);
			this.btnSaveAll.TabIndex = 6;
			this.btnSaveAll.Text = "Save All";
			this.btnSaveAll.UseVisualStyleBackColor = false;
			this.btnSaveAll.Click += new System.EventHandler(this.btnSaveAll_Click);
			this.btnSaveAll.AutoSize = true;
			// 
			// panel1
			// 
			this.panel1.Controls.Add(this.btnDelete);
			this.panel1.Controls.Add(this.btnSaveAll);
			this.panel1.Controls.Add(this.btnAdd);
			this.panel1.Controls.Add(this.btnView);
			this.panel1.Controls.Add(this.dgvAttachments);
			this.panel1.Controls.Add(this.btnSaveAs);
			this.panel1.Dock = System.Windows.Forms.DockStyle.Top;
			this.panel1.Location = new System.Drawing.Point(3, 17);
			this.panel1.Name = "panel1";
			this.panel1.Size = new System.Drawing.Size(879, 216);
			this.panel1.TabIndex = 7;
			// 
			// webBrowser1
			// 
			this.webBrowser1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.webBrowser1.Location = new System.Drawing.Point(3, 223);
			this.webBrowser1.MinimumSize = new System.Drawing.Size(20, 20);
			this.webBrowser1.Name = "webBrowser1";
			this.webBrowser1.Size = new System.Drawing.Size(879, 615);
			this.webBrowser1.TabIndex = 8;
			//prevent files from being dropped onto the webbrowser and prevent right mouse click
			this.webBrowser1.AllowWebBrowserDrop = false;
			this.webBrowser1.IsWebBrowserContextMenuEnabled = false;			
			// 
			// AttachmentsUC
			// 
			this.Name = "AttachmentsUC";
			this.Size = new System.Drawing.Size(885, 873);
			this.Load += new System.EventHandler(this.AttachmentsUC_Load);
			this.grpContainer.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.dgvAttachments)).EndInit();
			this.panel1.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion

		#region Private Methods and Event Handlers


		/// <summary>
		/// The grid has AutoGenerateColumns false, so only the five designer columns appear, each
		/// matched to a table column by DataPropertyName; AllowNew stays false except during
		/// AddAttachmentFile.
		/// </summary>
		private void SetDataBinding()
		{
			//set datagridview data source to our collection object
			this.bindingSource.DataSource = this.mAttachments.AttachmentTable;
			this.dgvAttachments.DataSource = bindingSource;
			this.bindingSource.AllowNew = false;
			this.dgvAttachments.Refresh();
		}

		/// <summary>
		/// Only the grid's property bindings are cleared; the DataSource is replaced the next time
		/// SetDataBinding runs.
		/// </summary>
		private void ClearBinding()
		{
			//clear the data binding
			this.dgvAttachments.DataBindings.Clear();
		}

		private void btnView_Click(object sender, System.EventArgs e)
		{
			//disable all the buttons so that they can't press mltiple buttons at a time and the code in webbrowser doesn't work
			if (dgvAttachments.CurrentRow == null)
			{
				return;
			}
			// The null-row check comes before any button is disabled, so the early return never
			// leaves buttons disabled.
			this.btnAdd.Enabled = false;
			this.btnDelete.Enabled = false;
			this.btnSaveAs.Enabled = false;
			this.btnSaveAll.Enabled = false;
			this.btnView.Enabled = false;
			lblSectionTitle.Focus();
			try
			{
				if (bindingSource.DataSource != null)
				{
					DataRowView tmpDataRow = (DataRowView)bindingSource.Current;
					if (tmpDataRow != null)
					{
						//get an available temp file
						string tmp_file_path = Path.GetTempFileName();
						
						//make tmp file extension same as the attached file
						FileInfo attmnt_attach_info = new FileInfo(tmpDataRow["Filename"].ToString());	//attchment fileinfo object
						FileInfo tmp_attch_info = new FileInfo(tmp_file_path);	//tmp fileinfo object
						// Example: a temp path ending in "tmp1A2.tmp" with extension ".tmp" (4
						// characters) loses those 4 characters and gains the attachment's ".pdf",
						// giving "tmp1A2.pdf" in the same folder, so the shell picks the program
						// by the right extension.
						string attmnt_file_path = tmp_file_path.Substring(0, tmp_file_path.Length-tmp_attch_info.Extension.Length) + attmnt_attach_info.Extension;
							
						//get attachment from Database into temp file
						int attach_OID = System.Convert.ToInt32(tmpDataRow["AttachmentOID"].ToString());
						// Launching only happens when the fetch returns true; unlike Save As, a
						// false result shows no message here.
						if(mAttachments.GetAttachmentFromDB(attmnt_file_path, attach_OID))
						{
							ProcessStartInfo startInfo = new ProcessStartInfo();
							startInfo.FileName = attmnt_file_path;
							startInfo.WindowStyle = ProcessWindowStyle.Normal;
							// With ErrorDialog set, the system shows its own error dialog when the
							// file cannot be opened, for example when no program is associated
							// with its extension.
							startInfo.ErrorDialog = true;
							// Mono's shell opens no documents: the desktop's opener is given the file.
							if (Environment.OSVersion.Platform == PlatformID.Unix)
							{
								// The path is quoted so a path containing spaces reaches the
								// opener as one argument.
								startInfo.Arguments = "\"" + attmnt_file_path + "\"";
								startInfo.FileName = "xdg-open";
							}
							
							Process.Start(startInfo);
						}
					}
				}
			}
			catch(Exception ex)
			{
                // Every exception is logged and swallowed so the code below always re-enables the
                // buttons.
                ExceptionWriter.WriteToDBLog((int)ErrorType.UICTRL, (int)ErrorSubType.ATTACH_UserCtrl, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message);
			}
			//enable all the buttons
			this.btnAdd.Enabled = true;
			this.btnDelete.Enabled = true;
			this.btnSaveAs.Enabled = true;
			this.btnSaveAll.Enabled = true;
			this.btnView.Enabled = true;
		}

		private void btnAdd_Click(object sender, System.EventArgs e)
		{
			//call the funtion to add a new attachment
			ShowAddAttachmentDialog();
		}

		/// <summary>
		/// Deletion only sets the current row's state to Deleted and marks the collection dirty
		/// after a Yes answer; nothing is removed from the database here.
		/// </summary>
		private void btnDelete_Click(object sender, System.EventArgs e)
		{
			//disable all the buttons so that they can't press mltiple buttons at a time and the code in datagridview doesn't work
			if (dgvAttachments.CurrentRow == null)
			{
				return;
			}
			this.btnAdd.Enabled = false;
			this.btnDelete.Enabled = false;
			this.btnSaveAs.Enabled = false;
			this.btnSaveAll.Enabled = false;
			this.btnView.Enabled = false;
			lblSectionTitle.Focus();
			if(MsgBox.Show(ERR_MSG_AREYOUSURE,MsgBoxButtons.YesNo) == DialogResult.Yes)
			{
				try
				{
					if (bindingSource.DataSource != null)
					{
						DataRowView tmpDataRow = (DataRowView)bindingSource.Current;
						if (tmpDataRow != null)
						{
							// Committing pending edits first means Delete acts on the row as last
							// edited rather than in the middle of an edit.
							tmpDataRow.EndEdit();	//end Edits to current row
							tmpDataRow.Delete();    //to set the datastate of current row to deleted
							// Tells the attachments object that its table now has a change to
							// persist.
							mAttachments.MarkDirty();
						}
					}
				}
				catch(Exception ex)
				{
                    ExceptionWriter.WriteToDBLog((int)ErrorType.UICTRL, (int)ErrorSubType.ATTACH_UserCtrl, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message);
				}
			}
			//enable all the buttons
			this.btnAdd.Enabled = true;
			this.btnDelete.Enabled = true;
			this.btnSaveAs.Enabled = true;
			this.btnSaveAll.Enabled = true;
			this.btnView.Enabled = true;
		}

		/// <summary>
		/// The save dialog proposes the attachment's own file name and extension and starts in the
		/// last folder used for attachments.
		/// </summary>
		private void btnSaveAs_Click(object sender, System.EventArgs e)
		{
			//diable all the buttons so that they can't press mltiple buttons at a time and the code in datagridview doesn't work
			if (dgvAttachments.CurrentRow == null)
			{
				return;
			}
			this.btnAdd.Enabled = false;
			this.btnDelete.Enabled = false;
			this.btnSaveAs.Enabled = false;
			this.btnSaveAll.Enabled = false;
			this.btnView.Enabled = false;
			lblSectionTitle.Focus();
			try
			{
				if (bindingSource.DataSource != null)
				{
					DataRowView tmpDataRow = (DataRowView)bindingSource.Current;
					if (tmpDataRow != null)
					{
						//use the save file dialog to get the file destination
						SaveFileDialog sfd = new SaveFileDialog();
						//make ext of saved file to be same as attached file
						FileInfo file_info = new FileInfo(tmpDataRow["Filename"].ToString());	//attchment fileinfo object
						sfd.DefaultExt = file_info.Extension;
						sfd.AddExtension = true;
						sfd.Filter = FILE_DIALOG_FILTER;
						sfd.FileName = tmpDataRow["Filename"].ToString();	
						sfd.FilterIndex = 1 ;
						sfd.RestoreDirectory = true ;
                        sfd.Title = LanguageManager.GetBaseLanguageLabel(SAVE_ATTACH_TITLE);
						sfd.InitialDirectory = RegHelper.GetLastFileAttachPath();
						if(sfd.ShowDialog() == DialogResult.OK)
						{
							FileInfo file_info_dest = new FileInfo(sfd.FileName);
							// The folder is remembered before the fetch, so even a failed fetch
							// updates the last used path.
							RegHelper.SetLastFileAttachPath(file_info_dest.DirectoryName);
							int attach_OID = System.Convert.ToInt32(tmpDataRow["AttachmentOID"].ToString());
							// The fetch writes the stored contents to the path picked in the
							// dialog; a false result shows the detach error message.
							if(!mAttachments.GetAttachmentFromDB(sfd.FileName, attach_OID))
							{
								MsgBox.Show(ERR_MSG_DETACHFILE,MsgBoxButtons.OK);
							}
						}
					}
				}
			}
			catch(Exception ex)
			{
                ExceptionWriter.WriteToDBLog((int)ErrorType.UICTRL, (int)ErrorSubType.ATTACH_UserCtrl, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message);
			}
			//enable all the buttons
			this.btnAdd.Enabled = true;
			this.btnDelete.Enabled = true;
			this.btnSaveAs.Enabled = true;
			this.btnSaveAll.Enabled = true;
			this.btnView.Enabled = true;
		}

		/// <summary>
		/// Save All checks the row count instead of CurrentRow because it works on every row, not
		/// only the selected one.
		/// </summary>
		private void btnSaveAll_Click(object sender, System.EventArgs e)
		{
			//disable all the buttons so that they can't press mltiple buttons at a time and the code in datagridview doesn't work
			if (bindingSource.Count < 1)
			{
				return;
			}
			this.btnAdd.Enabled = false;
			this.btnDelete.Enabled = false;
			this.btnSaveAs.Enabled = false;
			this.btnSaveAll.Enabled = false;
			this.btnView.Enabled = false;
			lblSectionTitle.Focus();
			try
			{
				if (bindingSource.DataSource != null)
				{
					FolderBrowserDialog fbd = new FolderBrowserDialog();
					fbd.Description = LanguageManager.GetBaseLanguageLabel(SAVE_ALL_ATTACH_TEXT);
					fbd.SelectedPath = RegHelper.GetLastFileAttachPath();
					if(fbd.ShowDialog() == DialogResult.OK)
					{
						//remember the selected directory path in the registry
						RegHelper.SetLastFileAttachPath(fbd.SelectedPath);

						string complete_path;
						// Example: folder "D:\Out" and Filename "report.pdf" give
						// "D:\Out\report.pdf"; two rows with the same Filename map to the same
						// path, the later row being fetched after the earlier.
						foreach (DataRowView row in bindingSource)
						{
							// Rows already marked Deleted are skipped, so files are written only
							// for attachments still in the report.
							if (row.Row.RowState != DataRowState.Deleted)	//if record not deleted
							{
								complete_path = fbd.SelectedPath + @"\" + row["Filename"].ToString();
								int attach_OID = System.Convert.ToInt32(row["AttachmentOID"].ToString());
								if(!mAttachments.GetAttachmentFromDB(complete_path,  attach_OID))
								{
									// One message is shown per failed file and the loop carries on
									// with the remaining rows.
									MsgBox.Show(ERR_MSG_DETACHFILE,MsgBoxButtons.OK);
								}
							}
						}
					}
				}
			}
			catch(Exception ex)
			{
                ExceptionWriter.WriteToDBLog((int)ErrorType.UICTRL, (int)ErrorSubType.ATTACH_UserCtrl, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message);
			}
			//enable all the buttons
			this.btnAdd.Enabled = true;
			this.btnDelete.Enabled = true;
			this.btnSaveAs.Enabled = true;
			this.btnSaveAll.Enabled = true;
			this.btnView.Enabled = true;
		}

		/// <summary>
		/// Grid data errors, such as a value that cannot be formatted, are handed to the shared
		/// handler in the base control.
		/// </summary>
		private void dgvAttachments_DataError(object sender, System.Windows.Forms.DataGridViewDataErrorEventArgs anError)
		{
			//to handle data error
			HandleDataGridViewError(sender, anError);
		}

		/// <summary>
		/// Once a cell passes validation, any error text left on its row is cleared.
		/// </summary>
		private void dgvAttachments_CellValidated(object sender, System.Windows.Forms.DataGridViewCellEventArgs e)
		{
			//clearing error message 
			this.dgvAttachments.Rows[e.RowIndex].ErrorText = string.Empty;
		}
        /// <summary>
        /// The handler is detached while AddAttachmentFile fills a new row, so it does not fire for
        /// a row without an OID.
        /// </summary>
        private void dgvAttachments_CurrentCellChanged(object sender, System.EventArgs e)
        {
            // Mono's grid raises this while it binds, also before the report's attachments are
            // set; a failure there would leave the grid unable to bind its columns.
            if (mAttachments != null)
            {
                DisplayCurrentFile();
            }
        }
        #endregion

        /// <summary>
        /// Example: moving from the Title to the Description cell of the row with OID "12" keeps
        /// the OID, so nothing is rewritten; moving to the row with OID "13" writes and shows a new
        /// preview, and with no current row the preview is cleared and the cleared file shown.
        /// </summary>
        private void DisplayCurrentFile()
		{
            DataRowView tmpDataRow = (DataRowView)bindingSource.Current;
		    if (tmpDataRow != null)
		    {
                string oid = tmpDataRow["AttachmentOID"].ToString();
                if (oid != mCurrentlyDisplayedAttachmentOID)
			    {
                    mCurrentlyDisplayedAttachmentOID = oid;
                    //write HTML to temp file (use control's width and height)
                    this.mAttachments.WritePreviewHTML(tmpDataRow, this.webBrowser1.Width, this.webBrowser1.Height);
                    //display in the webBrowser
                    this.ShowHTML();
			    }
            }
            else
            {
                this.mAttachments.ClearPreviewHTML();
                this.ShowHTML();
            }
        }

        /// <summary>
        /// Displays the hmlfile in the UI
        /// </summary>
        public bool ShowHTML()
        {
            // Always returns true; the attachments object supplies the preview file path, written
            // or cleared just before this call.
            webBrowser1.Navigate(this.mAttachments.PreviewHTMLFilePath);
            return true;
        }

        /// <summary>
        /// Shows the OpenFileDialog to let user select files one at a time to be added to the attachments collection or database
        /// </summary>
        public bool ShowAddAttachmentDialog()
        {
            //use file dialog to allow selection of file
            OpenFileDialog ofd = new OpenFileDialog();
            ofd.InitialDirectory = RegHelper.GetLastFileAttachPath();
            ofd.Filter = FILE_DIALOG_FILTER;
            ofd.FilterIndex = 1 ;
            ofd.RestoreDirectory = true;
            // Several files may be chosen; each one is added on its own, so a failure for one file
            // does not stop the others.
            ofd.Multiselect = true;
            ofd.Title = LanguageManager.GetBaseLanguageLabel(ADD_ATTACH_TITLE);
            if (ofd.ShowDialog() == DialogResult.OK)
            {
                //display wait cursor in case this takes a while
                Cursor.Current = Cursors.WaitCursor;
                foreach (string file_path in ofd.FileNames)
                {
                    // The remembered folder is updated after each successful file, so after the
                    // loop it holds the folder of the last file that was added.
                    if (AddAttachmentFile(file_path))
                    {
                        FileInfo file_info = new FileInfo(file_path);
                        RegHelper.SetLastFileAttachPath(file_info.DirectoryName);
                    }
                    else
                    {
                        string errorMsg = LanguageManager.GetBaseLanguageLabel(ERR_MSG_ATTACH_FILE);
                        errorMsg += file_path;
                        // Returns true below whenever the dialog was confirmed, even if some files
                        // failed; false only when it was cancelled.
                        MsgBox.Show(errorMsg, "Service Report", MsgBoxButtons.OK);
                    }
                }
                //put cursor on last added row and start editing
                try
                {
                    // Moves to the Description cell of the grid's last row and opens it for
                    // editing; with no rows the index is -1, the access throws, and the exception
                    // is logged and ignored.
                    this.dgvAttachments.CurrentCell = this.dgvAttachments["Description", this.dgvAttachments.Rows.Count - 1];
                    this.dgvAttachments.BeginEdit(false);
                }
                catch (Exception ex)
                {
                    ExceptionWriter.WriteToDBLog((int)ErrorType.UICTRL, 3006, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message);
                    //eat it because this extra step isn't to crucial
                }

                //restore cursor
                Cursor.Current = Cursors.Default;

                return true;
            }
            return false;
        }

        /// <summary>
        /// Adds the input file to the attachments database and adds a record to this collection so it shows in the form
        /// </summary>
        /// <param name="filePath">the full path of the file to add to attachments datatable</param>
        public bool AddAttachmentFile(string filePath)
        {
            ExceptionWriter.WriteInfoToDBLog((int)ErrorType.UICTRL, "Adding the following attachment file: " + filePath); 
            // With no data source bound nothing is added and true is returned; false comes only
            // from a missing file or a failed database insert.
            if (bindingSource.DataSource != null)
            {
                if (!File.Exists(filePath))
                {
                    return false;
                }
                int attach_OID;
                // The file is stored in the database first, and the OID it returns is written into
                // the new row so View and Save As can fetch the contents later.
                if (!mAttachments.AddAttachmentToDB(filePath, out attach_OID))
                {
                    return false;
                }
                //temporarily disable event handler until row is added to keep from raising this event as soon as row added
                this.dgvAttachments.CurrentCellChanged -= new System.EventHandler(this.dgvAttachments_CurrentCellChanged);
                //Allow row to be added to binding source
                bindingSource.AllowNew = true;
                // AddNew only works while AllowNew is true; it is set back to false below so the
                // grid itself can never create rows.
                DataRowView row = (DataRowView)bindingSource.AddNew();
                row.BeginEdit();
                try
                {
                    FileInfo file_info = new FileInfo(filePath);
                    // Only size, name, modified time and OID are filled; Description and Title
                    // stay empty for the user to type in afterwards.
                    row["FileSize"] = file_info.Length;
                    row["Filename"] = file_info.Name;
                    row["ModifiedTime"] = file_info.LastWriteTime;
                    row["AttachmentOID"] = attach_OID;
                    row.EndEdit();
                }
                catch (Exception ex)
                {
                    // If any field assignment throws, CancelEdit discards the new row and the
                    // method still returns true.
                    row.CancelEdit();
                    ExceptionWriter.WriteToDBLog((int)ErrorType.UICTRL, 3007, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message);
                }
                
                //go back to not allow adding new rows
                bindingSource.AllowNew = false;
                //reenable current cell changed event
                this.dgvAttachments.CurrentCellChanged += new System.EventHandler(this.dgvAttachments_CurrentCellChanged);
            }
            return true;
        }

        /// <summary>
        /// Method called to complete any last minute edits
        /// </summary>
        public void EndEdit()
        {
            // Commits a pending edit of the current row, such as text still being typed into a
            // Description or Title cell.
            if (bindingSource != null && bindingSource.DataSource != null)
            {
                bindingSource.EndEdit();
            }
        }

        /// <summary>
        /// Each non-deleted row's Description and then its Title are passed by reference to the
        /// spell checker and the returned text is written back; the count returned is always 0
        /// unless the user cancels.
        /// </summary>
        public int CheckSpelling(AxWSPELLLib.AxWSpell objAxWSpell)
        {
            string textValue;
            int errorCount = 0;
            foreach (DataRowView row in this.bindingSource)
            {
                if (row.Row.RowState != DataRowState.Deleted)	//if record not deleted
                {
                    row.BeginEdit();

                    #region CHECK SPELLING FOR DESCRIPTION COLUMN

                    textValue = row["Description"].ToString();
                    // Example: cancelling at the second row's Title leaves the first row fully
                    // corrected and the second row's Description already written back, and
                    // SPELL_CHECKER_CANCEL is returned with that row's edit committed.
                    if (SpellCheck.CheckSpelling(ref textValue, ref objAxWSpell) == SPELL_CHECKER_CANCEL)
                    {
                        //If user hit the cancle button, end edits and return cancelled value to calling function
                        row.EndEdit();
                        return SPELL_CHECKER_CANCEL;
                    }

                    row["Description"] = textValue;

                    #endregion

                    #region CHECK SPELLING FOR TITLE COLUMN

                    textValue = row["Title"].ToString();
                    if (SpellCheck.CheckSpelling(ref textValue, ref objAxWSpell) == SPELL_CHECKER_CANCEL)
                    {
                        //If user hit the cancle button, end edits and return cancelled value to calling function
                        row.EndEdit();
                        return SPELL_CHECKER_CANCEL;
                    }

                    row["Title"] = textValue;

                    #endregion

                    row.EndEdit();   //end edits
                }
            }
            return errorCount; //no error hence returning 0
        }
        
	}
}
