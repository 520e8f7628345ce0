/*
 * A WinForms user control that lists the segments and operations of a Segment business object and
 * lets the user add, rename and delete them through prompt dialogs. Assigning the Segment property
 * binds the list to that object's SegmentOperationTable. Selecting a row passes its segment and
 * operation numbers back through SetCurrentSegmentAndOperation, and the later add, rename and
 * delete calls act on that current item. Each button handler disables all four buttons while it
 * runs and restores them in a finally block; rename and delete also detach the selection handler
 * until they finish. A mouse-move handler shows a tooltip with the full text of any row wider than
 * the list.
 */
using System;
using System.Drawing;
using System.Data;
using System.Windows.Forms;
using System.Reflection;
using Bellatec.ServiceReport.Forms;
using Bellatec.ServiceReport.Utility;
using Bellatec.ServiceReport.BusinessLayer;
using Bellatec.ServiceReport.Exceptions;

namespace Bellatec.ServiceReport.UserControls
{
	/// <summary>
	/// Summary description for SegmentManangerUC
	/// </summary>
	internal class SegmentManagerUC : System.Windows.Forms.UserControl
	{
		#region Private Members
		/// <summary>
		/// Disposed in Dispose only when it is not null.
		/// </summary>
		private System.ComponentModel.Container components;
        private FrmCustomButton btnDelete;
        /// <summary>
        /// Internal rather than private, so other classes in the same assembly can reach the list
        /// directly.
        /// </summary>
        internal System.Windows.Forms.ListBox lstSegments;
		private System.Windows.Forms.Label lblSegments;
        private FrmCustomButton btnAddSegment;
        private FrmCustomButton btnRename;
		private System.Windows.Forms.HelpProvider helpProvider;
        private FrmCustomButton btnAddOperation;
        private System.Windows.Forms.Panel pnlButtons;
        /// <summary>
        /// Created in the Load handler, so it is null until Load has run; lstSegments_MouseLeave
        /// checks for that.
        /// </summary>
        private System.Windows.Forms.ToolTip tt;
		

		/// <summary>
		/// The object the list is bound to and that every button handler calls. The handlers use it
		/// without a null check, so Segment must be set before any button is clicked.
		/// </summary>
		private Segment mSegment; // Business Layer
		#endregion

		#region Private Constants
		/// <summary>
		/// Keys with the "str-" prefix are resolved to text by LanguageManager when labels and
		/// prompts are built.
		/// </summary>
		private const String TXT_SEGMENTS = "str-SEGMENTS";
		private const String TXT_ADDSEGMENT = "str-ADDSEGMENT";
        private const String TXT_ADDOPERATION = "str-ADDOPERATION";
		private const String TXT_DELETESEGMENT = "str-DELETESEGMENT";
		private const String TXT_RENAMESEGMENT = "str-RENAMESEGMENT";
		private const String TXT_ENTER_SEG_NAME = "Enter segment name";
		private const String TXT_SEG_NAME = "Segment Name";
		/// <summary>
		/// Tokens in the delete-confirmation templates. They are replaced with the displayed
		/// segment or operation number before the question is shown.
		/// </summary>
		private const String MSG_REPSTR_SEGNO = "|SEGNO|";
        private const String MSG_REPSTR_OPNO = "|OPNO|";
		/// <summary>
		/// Message keys passed directly to MsgBox.Show when validation fails or a name already
		/// exists.
		/// </summary>
		private const String ERR_MSG_DUPLICATESEGMENT = "str-10700";
		private const String ERR_MSG_ADDSEGMENT = "str-10701";
		private const String ERR_MSG_DELLASTSEGMENT = "str-10702";
		private const String ERR_MSG_DELSEGMENT = "str-11005";
		private const String LBL_ENTER_SEG_NAME = "str-10703";
		private const String LBL_MSG_TITLE = "str-722";
        private const String ERR_MSG_INVALIDSEGNAME = "str-9230";
        private const String LBL_ENTER_NEW_SEG_NAME = "str-9244";
        private const String LBL_ENTER_NEW_OP_NAME = "str-9245";
        private const String LBL_TITLE_SEGMENT = "str-9246";
        private const String LBL_TITLE_OPERATION = "str-9247";
        private const String LBL_ADD_SEGMENT = "str-9248";
        private const String LBL_ADD_OPERATION = "str-9249";
        private const String LBL_DEL_OPERATION = "str-9250";
        private const String ERR_MSG_INVALIDOPNAME = "str-9251";
        private const String ERR_MSG_ADD_SEGMENT_EXISTS = "str-9253";
        private const String ERR_MSG_ADD_OPERATION_EXISTS = "str-9254";
        private const String ERR_MSG_RENAME_SEGMENT_EXISTS = "str-9255";
        private const String ERR_MSG_RENAME_OPERATION_EXISTS = "str-9256";
        //toolTip position
        private int m_xPos;
        private int m_yPos;
		#endregion       
        /// <summary>
        /// Replacing this through CurrentLanguage runs SetLabelName again. SetLabelName itself
        /// reads labels from LanguageManager, not from this field.
        /// </summary>
        private Language mCurrentLanguage = new Language("English", "09", "0009", true);

		#region Constructor
		public SegmentManagerUC()
		{
			InitializeComponent();		         
		}
		#endregion

		#region Dispose
		/// <summary>
		/// Standard dispose pattern: managed components are released only when disposing is true,
		/// and the base class is always called.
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
		#endregion		

		#region Event Handling

		/// <summary>
		/// Event handler for control load event
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void SegmentManagerUC_Load(object sender, System.EventArgs e)
		{
		    // Errors here are logged and not rethrown. If label lookup fails, the control still
		    // appears with its designer text, but MouseMove and the tooltip are then not set up.
		    try
            {
                SetLabelName();
                lstSegments.MouseMove += new MouseEventHandler(lstSegments_MouseMove);
                tt = new ToolTip();
            }
			catch(Exception exp)
			{
				ExceptionWriter.WriteToDBLog((int)TraceId.TC_ERROR, (int)SpringAndChiveControlID.SPRING_SEGMENTMANAGER,
					MethodBase.GetCurrentMethod().Name, exp.Message );
			}
		}

		/// <summary>
		/// Set the label names according to current language
		/// </summary>
		private void SetLabelName()
		{						
			// Button and header captions use the current-language labels. The prompt dialogs in
			// the click handlers use GetBaseLanguageLabel instead.
			lblSegments.Text = LanguageManager.GetCurrentLanguageLabel(TXT_SEGMENTS);			
			btnAddSegment.Text = LanguageManager.GetCurrentLanguageLabel(TXT_ADDSEGMENT);
			btnDelete.Text = LanguageManager.GetCurrentLanguageLabel(TXT_DELETESEGMENT);
			btnRename.Text = LanguageManager.GetCurrentLanguageLabel(TXT_RENAMESEGMENT);
            btnAddOperation.Text = LanguageManager.GetCurrentLanguageLabel(TXT_ADDOPERATION);

			// Get help file path from registry
			String helpFile = RegHelper.GetHelpFilePath();
			// The help provider is only wired up when the registry gives a non-empty path.
			// Otherwise F1 help for this control is left unchanged.
			if (helpFile != String.Empty)
			{
				helpProvider.HelpNamespace = helpFile;
				helpProvider.SetShowHelp(this, true);
			}			
		}
		
        /// <summary>
        /// The setter always clears the list's DataBindings and rebinds only for a non-null value.
        /// Assigning null leaves DataSource pointing at the previous table.
        /// </summary>
        public Segment Segment
		{
			get 
			{
				return mSegment;
			}
			set
			{
				mSegment = value; 

				ClearDataBinding();

				if (mSegment != null)
				{
					SetDataBinding();
				}
			}
        }

        /// <summary>
        /// Setting this re-applies every caption, so changing the language at runtime updates the
        /// control.
        /// </summary>
        public Language CurrentLanguage
        {
            get { return mCurrentLanguage; }
            set 
            { 
                mCurrentLanguage = value;
                SetLabelName();
            }
        }
		/// <summary>
		/// Designer layout. The four buttons are docked Top inside a panel docked Bottom. Because
		/// the last added control docks first, Add Segment sits at y=0, then Add Operation at 25,
		/// Rename at 50 and Delete at 75. The list's DisplayMember set here is replaced by
		/// SetDataBinding.
		/// </summary>
		private void InitializeComponent()
		{
            this.btnAddSegment = new Bellatec.ServiceReport.UserControls.FrmCustomButton();
            this.btnDelete = new Bellatec.ServiceReport.UserControls.FrmCustomButton();
            this.btnRename = new Bellatec.ServiceReport.UserControls.FrmCustomButton();
            this.lstSegments = new System.Windows.Forms.ListBox();
            this.pnlButtons = new System.Windows.Forms.Panel();
            this.btnAddOperation = new Bellatec.ServiceReport.UserControls.FrmCustomButton();
            this.lblSegments = new System.Windows.Forms.Label();
            this.helpProvider = new System.Windows.Forms.HelpProvider();
            this.pnlButtons.SuspendLayout();
            this.SuspendLayout();
            // 
            // btnAddSegment
            // 
            this.btnAddSegment.AutoEllipsis = true;
            this.btnAddSegment.BackColor = System.Drawing.SystemColors.Control;
            this.btnAddSegment.Dock = System.Windows.Forms.DockStyle.Top;
            this.btnAddSegment.Font = new System.Drawing.Font("Arial", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnAddSegment.Location = new System.Drawing.Point(0, 0);
            this.btnAddSegment.Name = "btnAddSegment";
            this.btnAddSegment.Size = new System.Drawing.Size(134, 25);
            this.btnAddSegment.TabIndex = 1;
            this.btnAddSegment.Text = "Add Segment";
            this.btnAddSegment.UseVisualStyleBackColor = false;
            this.btnAddSegment.Click += new System.EventHandler(this.btnAddSegment_Click);
            // 
            // btnDelete
            // 
            this.btnDelete.AutoEllipsis = true;
            this.btnDelete.BackColor = System.Drawing.SystemColors.Control;
            this.btnDelete.Dock = System.Windows.Forms.DockStyle.Top;
            this.btnDelete.Font = new System.Drawing.Font("Arial", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnDelete.Location = new System.Drawing.Point(0, 75);
            this.btnDelete.Name = "btnDelete";
            this.btnDelete.Size = new System.Drawing.Size(134, 25);
            this.btnDelete.TabIndex = 4;
            this.btnDelete.Text = "Delete";
            this.btnDelete.UseVisualStyleBackColor = false;
            this.btnDelete.Click += new System.EventHandler(this.btnDelete_Click);
            // 
            // btnRename
            // 
            this.btnRename.AutoEllipsis = true;
            this.btnRename.BackColor = System.Drawing.SystemColors.Control;
            this.btnRename.Dock = System.Windows.Forms.DockStyle.Top;
            this.btnRename.Font = new System.Drawing.Font("Arial", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnRename.Location = new System.Drawing.Point(0, 50);
            this.btnRename.Name = "btnRename";
            this.btnRename.Size = new System.Drawing.Size(134, 25);
            this.btnRename.TabIndex = 3;
            this.btnRename.Text = "Rename";
            this.btnRename.UseVisualStyleBackColor = false;
            this.btnRename.Click += new System.EventHandler(this.btnRename_Click);
            // 
            // lstSegments
            // 
            this.lstSegments.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.lstSegments.DisplayMember = "SegmentNo";
            this.lstSegments.Dock = System.Windows.Forms.DockStyle.Fill;
            this.lstSegments.Font = new System.Drawing.Font("Arial", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lstSegments.IntegralHeight = false;
            this.lstSegments.ItemHeight = 16;
            this.lstSegments.Location = new System.Drawing.Point(0, 32);
            this.lstSegments.Name = "lstSegments";
            this.lstSegments.Size = new System.Drawing.Size(136, 363);
            this.lstSegments.TabIndex = 0;
            this.lstSegments.ValueMember = "SegmentNo";
            this.lstSegments.Validating += new System.ComponentModel.CancelEventHandler(this.lstSegments_Validating);
            this.lstSegments.Validated += new System.EventHandler(this.lstSegments_Validated);
            this.lstSegments.Resize += new System.EventHandler(this.lstSegments_Resize);
            this.lstSegments.SelectedIndexChanged += new System.EventHandler(this.lstSegments_SelectedIndexChanged);
            // 
            // pnlButtons
            // 
            this.pnlButtons.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.pnlButtons.Controls.Add(this.btnDelete);
            this.pnlButtons.Controls.Add(this.btnRename);
            this.pnlButtons.Controls.Add(this.btnAddOperation);
            this.pnlButtons.Controls.Add(this.btnAddSegment);
            this.pnlButtons.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.pnlButtons.Location = new System.Drawing.Point(0, 395);
            this.pnlButtons.Name = "pnlButtons";
            this.pnlButtons.Size = new System.Drawing.Size(136, 101);
            this.pnlButtons.TabIndex = 0;
            this.pnlButtons.TabStop = true;
            // 
            // btnAddOperation
            // 
            this.btnAddOperation.AutoEllipsis = true;
            this.btnAddOperation.BackColor = System.Drawing.SystemColors.Control;
            this.btnAddOperation.Dock = System.Windows.Forms.DockStyle.Top;
            this.btnAddOperation.Font = new System.Drawing.Font("Arial", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnAddOperation.Location = new System.Drawing.Point(0, 25);
            this.btnAddOperation.Name = "btnAddOperation";
            this.btnAddOperation.Size = new System.Drawing.Size(134, 25);
            this.btnAddOperation.TabIndex = 2;
            this.btnAddOperation.Text = "Add Operation";
            this.btnAddOperation.UseVisualStyleBackColor = false;
            this.btnAddOperation.Click += new System.EventHandler(this.btnAddOperation_Click);
            // 
            // lblSegments
            // 
            this.lblSegments.BackColor = System.Drawing.SystemColors.MenuBar;
            this.lblSegments.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.lblSegments.Dock = System.Windows.Forms.DockStyle.Top;
            this.lblSegments.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblSegments.ForeColor = System.Drawing.Color.Black;
            this.lblSegments.Location = new System.Drawing.Point(0, 0);
            this.lblSegments.Name = "lblSegments";
            this.lblSegments.Size = new System.Drawing.Size(136, 32);
            this.lblSegments.TabIndex = 30;
            this.lblSegments.Text = "Segment";
            this.lblSegments.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // SegmentManagerUC
            // 
            this.Controls.Add(this.lstSegments);
            this.Controls.Add(this.pnlButtons);
            this.Controls.Add(this.lblSegments);
            this.Name = "SegmentManagerUC";
            this.Size = new System.Drawing.Size(136, 496);
            this.Load += new System.EventHandler(this.SegmentManagerUC_Load);
            this.pnlButtons.ResumeLayout(false);
            this.ResumeLayout(false);

		}
		#endregion

        #region Public Members
        /// <summary>
        /// Public access to the last mouse position recorded by lstSegments_MouseMove.
        /// </summary>
        public int XPos{
            get { return m_xPos; }
            set { m_xPos = value; }
            }
        public int YPos{
            get { return m_yPos; }
            set { m_yPos = value; }
            }

        #endregion

       
            #region Private Methods
		/// <summary>
		/// Set the data binding source
		/// </summary>
		private void SetDataBinding()
		{
			// The table rows are read back as DataRowView, with SegmentNo, OperationNo and
			// SegmentDisplayDesc columns, by the selection, delete and tooltip code.
			lstSegments.DataSource		= mSegment.SegmentOperationTable;
			lstSegments.DisplayMember	= "SegmentDisplayDesc";
			lstSegments.ValueMember		= "SegmentNo";
			// Restores the business object's current row as the list selection after the data
			// source is assigned.
			lstSegments.SelectedItem	= mSegment.CurrentSelection;			
		}

		/// <summary>
		/// Remove the databindings
		/// </summary>
		private void ClearDataBinding()
		{						
			// Clears only the property bindings collection. The DataSource assignment in
			// SetDataBinding is what actually rebinds the rows.
			lstSegments.DataBindings.Clear();
		}
		#endregion

		#region Event Handling

		/// <summary>
		/// Add a segment to the current list of segments
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void btnAddSegment_Click(object sender, System.EventArgs e)
		{
			// Informational log entry, written before the business object is touched.
			ExceptionWriter.WriteInfoToDBLog((int)ChiveControlID.CC_USERCONTROL, "Prompting to add a segment");

			// Get a new default segment name
			String newSegName = mSegment.GetNewAvailableSegmentName();

			// Disable all controls to avoid concurrency problems
			btnAddSegment.Enabled	= false;
			// The default name is fetched before the try, so an exception from
			// GetNewAvailableSegmentName leaves the buttons enabled and is not caught here.
			btnDelete.Enabled		= false;
			btnRename.Enabled		= false;
            btnAddOperation.Enabled = false;
			
			// The finally re-enables the buttons and refreshes the list whether the user cancels,
			// adding succeeds or adding fails.
			try
			{
				// Prompt user				
                String promptText = LanguageManager.GetBaseLanguageLabel(LBL_ENTER_NEW_SEG_NAME);
                // The prompt text and title come from base-language labels, not current-language
                // labels.
                String promptTitle = LanguageManager.GetBaseLanguageLabel(LBL_ADD_SEGMENT);
				// The dialog is prefilled with the suggested name and an empty description. The
				// result carries OK, Text and Desc.
				InputBoxResult result = InputBox.Show(promptText,
					promptTitle, newSegName, String.Empty, null);

				// Check if user clicked ok
				if (result.OK)
				{
					// An invalid name shows a message and then throws a plain Exception, so the
					// generic catch below logs it. A duplicate name raises AlreadyExistsException,
					// which gets its own message.
					try
					{
						// Make valid segment name
						String newSegname = ValidationHelper.MakeValidSegmentName(result.Text);

						// Check if the new segment name is valid
						if (newSegname != String.Empty)
						{
							// Add the new segment
                            ExceptionWriter.WriteInfoToDBLog((int)ChiveControlID.CC_USERCONTROL, "Adding a segment: [" + result.Text + "->" + newSegname + "][" + result.Desc + "]");
                            // The sanitized name is stored; the log line above records both the
                            // raw and the sanitized name.
                            mSegment.AddSegment(newSegname, result.Desc);
						}
						else
						{						
                            MsgBox.Show(ERR_MSG_INVALIDSEGNAME, MsgBoxButtons.OK);
							// Caught by the catch (Exception) a few lines below, so it never
							// leaves this method.
							throw new Exception("Invalid segment name entered.");
						}
					}
					catch(AlreadyExistsException aeExp)
					{
                        // Shown before logging, so the user sees the duplicate-name message even
                        // if logging fails.
                        MsgBox.Show(ERR_MSG_ADD_SEGMENT_EXISTS, MsgBoxButtons.OK);

						ExceptionWriter.WriteToDBLog((int)TraceId.TC_ERROR, (int)SpringAndChiveControlID.SPRING_SEGMENTMANAGER,
							MethodBase.GetCurrentMethod().Name, aeExp.Message );
					}
					catch(Exception exp)
					{
						ExceptionWriter.WriteToDBLog((int)TraceId.TC_ERROR, (int)SpringAndChiveControlID.SPRING_SEGMENTMANAGER,
							MethodBase.GetCurrentMethod().Name, exp.Message );				
					}

					// Rebinding runs after every confirmed dialog, including failed adds, so the
					// list always shows the table's current rows.
					ClearDataBinding();
					SetDataBinding();				
				}
			}
			finally
			{					
				btnAddSegment.Enabled	= true;
				btnDelete.Enabled		= true;
				btnRename.Enabled		= true;
                btnAddOperation.Enabled = true;
				
				// Runs in the finally, so the list is repainted even when the dialog is cancelled.
				lstSegments.Refresh();
				btnAddSegment.Focus();
			}		
		}

		/// <summary>
		/// Delete a segment from the list
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void btnDelete_Click(object sender, System.EventArgs e)
		{			
			// If there is only one segment left - return
			if (mSegment.SegmentIsSelected && mSegment.NumberOfSegments <= 1)
			{
                // Deleting the last segment is blocked, but only when a segment row is selected;
                // operation rows skip this check. It returns before any button is disabled, so
                // there is nothing to restore.
                MsgBox.Show(ERR_MSG_DELLASTSEGMENT, MsgBoxButtons.OK);
				return;
			}
			// Logged only after the last-segment guard has passed.
			ExceptionWriter.WriteInfoToDBLog((int)ChiveControlID.CC_USERCONTROL, "Prompting to delete a segment/operation");

			// The finally restores the buttons and re-attaches the selection handler, even when
			// the user answers No.
			try
			{
				// Disable all buttons to avoid concurrency problems
				btnAddSegment.Enabled	= false;
				btnDelete.Enabled		= false;
				btnRename.Enabled		= false;
                btnAddOperation.Enabled = false;

				// Just disable selection on this list in this method so 
				// that users are not confused when changing selections
                lstSegments.SelectedIndexChanged -= new EventHandler(lstSegments_SelectedIndexChanged);
				
				// Check what should be deleted
				String questionText;
				// The selection type decides which confirmation template is used and, later, which
				// delete call is made.
				if (mSegment.SegmentIsSelected) 
				{
					questionText = LanguageManager.GetBaseLanguageLabel(ERR_MSG_DELSEGMENT);
					// |SEGNO| becomes the list's displayed text for the selected row.
					questionText = questionText.Replace(MSG_REPSTR_SEGNO, lstSegments.Text);
				}
				else
				{
					questionText = LanguageManager.GetBaseLanguageLabel(LBL_DEL_OPERATION);
                    // The list text is trimmed for the operation number, and the segment number
                    // comes from CurrentSegment. For example, list text "  20" with CurrentSegment
                    // "10" fills |OPNO| with "20" and |SEGNO| with "10".
                    questionText = questionText.Replace(MSG_REPSTR_OPNO, lstSegments.Text.Trim());
					questionText = questionText.Replace(MSG_REPSTR_SEGNO, mSegment.CurrentSegment);
				}
								
				// Prompt user if he wants to delete the selected segment
				DialogResult delRes = MsgBox.Show(questionText, "Service Report",
					 MsgBoxButtons.YesNo);
						
				// User confirmed deletion of current segment
				if(delRes == DialogResult.Yes)
				{
					try
					{
						// SegmentIsSelected is checked again here, after the dialog, to choose
						// between deleting a segment and deleting an operation.
						if (mSegment.SegmentIsSelected)
						{
							ExceptionWriter.WriteInfoToDBLog((int)ChiveControlID.CC_USERCONTROL, "Deleting segment: " + mSegment.CurrentSegment);
							// Logged before the delete call, so the log shows the segment that was
							// targeted even if deletion throws.
							mSegment.DeleteCurrentSegment();
						}
						else
						{
							ExceptionWriter.WriteInfoToDBLog((int)ChiveControlID.CC_USERCONTROL, "Deleting operation: " + mSegment.CurrentSegment + "/" + mSegment.CurrentOperation);
							// Removes only the current operation, not the whole segment.
							mSegment.DeleteCurrentOperation();
						}
						
						// Set the current segment to the one in focus
						int newSegmentIndex = lstSegments.SelectedIndex;
						if (newSegmentIndex >= 0)
						{
							mSegment.SetCurrentSegmentAndOperation(((DataRowView)lstSegments.Items[newSegmentIndex])["SegmentNo"].ToString(),
								((DataRowView)lstSegments.Items[newSegmentIndex])["OperationNo"].ToString());
						}
					}
					catch(Exception exp)
					{
						// Delete failures are logged under a separate control id,
						// SPRING_SEGMENTDELETE, not under the segment-manager id.
						ExceptionWriter.WriteToDBLog((int)TraceId.TC_ERROR, (int)SpringAndChiveControlID.SPRING_SEGMENTDELETE,
							MethodBase.GetCurrentMethod().Name, exp.Message );
					}
				}
			}
			finally
			{
				// Enable all buttons again
				btnAddSegment.Enabled	= true;
				btnDelete.Enabled		= true;
				btnRename.Enabled		= true;
                btnAddOperation.Enabled = true;
				
				// Re-attaches the handler detached at the start. Removing with a new delegate
				// instance works because delegates compare by target and method, so exactly one
				// subscription remains.
				lstSegments.SelectedIndexChanged += new EventHandler(lstSegments_SelectedIndexChanged);				
				lstSegments.Refresh();
			}
		}

        /// <summary>
        /// Add an operation in the current list of operations
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btnAddOperation_Click(object sender, System.EventArgs e)
        {
            // Informational log entry, written before the default operation name is requested.
            ExceptionWriter.WriteInfoToDBLog((int)ChiveControlID.CC_USERCONTROL, "Prompting to add an operation");

            // Get a new default operation name
            String newOpName = mSegment.GetNewAvailableOperationName();

            // Disable all controls to avoid concurrency problems
            btnAddSegment.Enabled = false;
            // As in btnAddSegment_Click, the default name is fetched outside the try, so a failure
            // there skips the finally.
            btnDelete.Enabled = false;
            btnRename.Enabled = false;
            btnAddOperation.Enabled = false;

            // The finally re-enables the buttons, refreshes the list and focuses Add Operation
            // whatever the outcome.
            try
            {
                // Prompt user				
                String promptText = LanguageManager.GetBaseLanguageLabel(LBL_ENTER_NEW_OP_NAME);
                // The prompt text and title come from base-language labels.
                String promptTitle = LanguageManager.GetBaseLanguageLabel(LBL_ADD_OPERATION);
                // The dialog is prefilled with the suggested operation name and an empty
                // description.
                InputBoxResult result = InputBox.Show(promptText,
                    promptTitle, newOpName, String.Empty, null);

                // Check if user clicked ok
                if (result.OK)
                {
                    // Same pattern as adding a segment: an empty sanitized name shows a message
                    // and throws, and the generic catch logs it.
                    try
                    {
                        // Make valid operation name
                        String newOpname = ValidationHelper.MakeValidOperationName(result.Text);

                        // Check if the new operation name is valid
                        if (newOpname != String.Empty)
                        {
                            // Add the new operation
                            ExceptionWriter.WriteInfoToDBLog((int)ChiveControlID.CC_USERCONTROL, "Adding an operation: [" + result.Text + "->" + newOpname + "][" + result.Desc + "] to segment " + mSegment.CurrentSegment);
                            // The operation is added under the current segment. That segment's
                            // existing description is passed along with it.
                            mSegment.AddSegmentOperation(mSegment.CurrentSegment, mSegment.GetSegmentDesc(mSegment.CurrentSegment), newOpname, result.Desc);
                        }
                        else
                        {
                            MsgBox.Show(ERR_MSG_INVALIDOPNAME, MsgBoxButtons.OK);
                            // Caught by the local catch (Exception), so it never leaves this
                            // method.
                            throw new Exception("Invalid operation name entered");
                        }
                    }
                    catch (AlreadyExistsException aeExp)
                    {
                        // Shown when an operation of that name already exists under the segment.
                        MsgBox.Show(ERR_MSG_ADD_OPERATION_EXISTS, MsgBoxButtons.OK);

                        ExceptionWriter.WriteToDBLog((int)TraceId.TC_ERROR, (int)SpringAndChiveControlID.SPRING_SEGMENTMANAGER,
                            MethodBase.GetCurrentMethod().Name, aeExp.Message);
                    }
                    catch (Exception exp)
                    {
                        ExceptionWriter.WriteToDBLog((int)TraceId.TC_ERROR, (int)SpringAndChiveControlID.SPRING_SEGMENTMANAGER,
                            MethodBase.GetCurrentMethod().Name, exp.Message);
                    }

                    // Rebinding runs after every confirmed dialog, so new rows appear and failed
                    // attempts leave the list as it was.
                    ClearDataBinding();
                    SetDataBinding();
                }
            }
            finally
            {
                btnAddSegment.Enabled = true;
                btnDelete.Enabled = true;
                btnRename.Enabled = true;
                btnAddOperation.Enabled = true;

                lstSegments.Refresh();
                // Focus returns to the button that was clicked.
                btnAddOperation.Focus();
            }		
        }


		/// <summary>
		/// Segment list has change event - set new current segment
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void lstSegments_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			// SelectedIndex is -1 when nothing is selected, for example with an empty table. The
			// business object is then left unchanged.
			int itemIndex = lstSegments.SelectedIndex;
			if (itemIndex >= 0)
			{
				// Each row carries both numbers, so choosing a row selects a segment and an
				// operation together.
				String segmentno = ((DataRowView)lstSegments.Items[itemIndex])["SegmentNo"].ToString();
				String opno = ((DataRowView)lstSegments.Items[itemIndex])["OperationNo"].ToString();
                ExceptionWriter.WriteInfoToDBLog((int)ChiveControlID.CC_USERCONTROL, "Segment selected: " + segmentno + ", operation: " + opno);
				// This is the only place that updates the current item when the user changes the
				// selection; rename and delete detach this handler while they run.
				mSegment.SetCurrentSegmentAndOperation(segmentno, opno);
			
			}
		}

		/// <summary>
		/// Rename the selected item in the segment list
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void btnRename_Click(object sender, System.EventArgs e)
		{									
			// Informational log entry, written before any button is disabled.
			ExceptionWriter.WriteInfoToDBLog((int)ChiveControlID.CC_USERCONTROL, "Prompting to rename a segment/operation");

			// Disable all buttons to avoid concurrency problems
			btnAddSegment.Enabled	= false;
			// Unlike the add handlers, the buttons are disabled before the try, so the finally
			// restores them in every case.
			btnDelete.Enabled		= false;
			btnRename.Enabled		= false;
            btnAddOperation.Enabled = false;
						
			// Just disable selection on this list in this method so 
			// that users are not confused when changing selections
			lstSegments.SelectedIndexChanged -= new EventHandler(lstSegments_SelectedIndexChanged);

			int selectedIndex = lstSegments.SelectedIndex;
			// The finally re-enables buttons, re-attaches the selection handler, repaints the list
			// and focuses Rename.
			try
			{
				// Read once before the dialog. It decides both the prompt and which rename call is
				// made, even if the selection changes afterwards.
				bool renameOperation = mSegment.OperationIsSelected;

				String oldName,oldDesc;
				String questionText, questionTitle;
				if (renameOperation)
				{
					oldName = mSegment.CurrentOperation;
					// The current name and description prefill the dialog, so confirming without
					// edits submits the same values.
					oldDesc = mSegment.GetOperationDesc(mSegment.CurrentSegment, mSegment.CurrentOperation);
					questionText = LanguageManager.GetBaseLanguageLabel(LBL_ENTER_NEW_OP_NAME);
					questionTitle = LanguageManager.GetBaseLanguageLabel(LBL_TITLE_OPERATION);
				}
				else
				{
					oldName = mSegment.CurrentSegment;
					// Segment here is this control's property, which returns mSegment.
					oldDesc = mSegment.GetSegmentDesc(Segment.CurrentSegment);
					questionText = LanguageManager.GetBaseLanguageLabel(LBL_ENTER_NEW_SEG_NAME);
					questionTitle = LanguageManager.GetBaseLanguageLabel(LBL_TITLE_SEGMENT);
				}

				// Prompt user				
				InputBoxResult result = InputBox.Show(questionText, questionTitle,
						oldName, oldDesc, null);

				// Check if user clicked ok
				if (result.OK)
				{
					// Branches on the value captured before the dialog, not on the current
					// selection.
					if (renameOperation)
					{
						try
						{
							// Check if the new operation name is valid
							String newOpName = ValidationHelper.MakeValidOperationName(result.Text);
							// An empty result from MakeValidOperationName means the input could
							// not be turned into a valid name.
							if (newOpName != String.Empty)
							{
								// Logs the full segment/operation path plus the raw and sanitized
								// new name.
								ExceptionWriter.WriteInfoToDBLog((int)ChiveControlID.CC_USERCONTROL, "Renaming operation " + mSegment.CurrentSegment + "/" +
									mSegment.CurrentOperation + " to [" + result.Text + "->" + newOpName + "][" + result.Desc + "]");

								// Rename the operation
								mSegment.RenameCurrentOperation(newOpName, result.Desc);
							}
							else
							{
                                MsgBox.Show(ERR_MSG_INVALIDOPNAME, MsgBoxButtons.OK);
								// Handled by the catch (Exception) below, which logs it.
								throw new Exception("Invalid operation name entered.");
							}
						}
						catch(AlreadyExistsException aeExp)
						{
                            // Uses the rename-specific message, not the add message, for a
                            // duplicate name.
                            MsgBox.Show(ERR_MSG_RENAME_OPERATION_EXISTS, MsgBoxButtons.OK);

							ExceptionWriter.WriteToDBLog((int)TraceId.TC_ERROR, (int)SpringAndChiveControlID.SPRING_SEGMENTMANAGER,
								MethodBase.GetCurrentMethod().Name, aeExp.Message );
						}
						catch(Exception exp)
						{
							ExceptionWriter.WriteToDBLog((int)TraceId.TC_ERROR, (int)SpringAndChiveControlID.SPRING_SEGMENTMANAGER,
								MethodBase.GetCurrentMethod().Name, exp.Message );				
						}
					}
					else
					{
						// The segment branch mirrors the operation branch, using segment
						// validation and messages.
						try
						{
							// Check if the new segment name is valid
							String newSegname = ValidationHelper.MakeValidSegmentName(result.Text);
							// An empty result from MakeValidSegmentName means the input could not
							// be turned into a valid name.
							if (newSegname != String.Empty)
							{
								ExceptionWriter.WriteInfoToDBLog((int)ChiveControlID.CC_USERCONTROL, "Renaming segment " + mSegment.CurrentSegment +
									" to [" + result.Text + "->" + newSegname + "][" + result.Desc + "]");

								// Rename the segment
								mSegment.RenameCurrentSegment(newSegname, result.Desc);
							}
							else
							{
                                MsgBox.Show(ERR_MSG_INVALIDSEGNAME, MsgBoxButtons.OK);
								// Handled by the catch (Exception) below, which logs it.
								throw new Exception("Invalid segment name entered.");
							}
						}
						catch(AlreadyExistsException aeExp)
						{
                            // Shown when the new segment name collides with an existing one.
                            MsgBox.Show(ERR_MSG_RENAME_SEGMENT_EXISTS, MsgBoxButtons.OK);

							ExceptionWriter.WriteToDBLog((int)TraceId.TC_ERROR, (int)SpringAndChiveControlID.SPRING_SEGMENTMANAGER,
								MethodBase.GetCurrentMethod().Name, aeExp.Message );
						}
						catch(Exception exp)
						{
							ExceptionWriter.WriteToDBLog((int)TraceId.TC_ERROR, (int)SpringAndChiveControlID.SPRING_SEGMENTMANAGER,
								MethodBase.GetCurrentMethod().Name, exp.Message );				
						}
					}
				}
			}
			finally
			{
				// Enable all buttons again
				btnAddSegment.Enabled	= true;
				btnDelete.Enabled		= true;
				btnRename.Enabled		= true;
                btnAddOperation.Enabled = true;
				
				// Unlike the add handlers, no rebind happens after a rename; the list is only
				// repainted.
				lstSegments.SelectedIndexChanged += new EventHandler(lstSegments_SelectedIndexChanged);				
				lstSegments.Refresh();
				btnRename.Focus();
			}
		}

		/// <summary>
		/// Update the lstSegment has validated
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void lstSegments_Validated(object sender, System.EventArgs e)
		{		
			// Repaints after validation so the displayed text matches the bound rows.
			lstSegments.Refresh();
		}

		/// <summary>
		/// Refresh the segment list while it is validated
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void lstSegments_Validating(object sender, System.ComponentModel.CancelEventArgs e)
		{			
			// e.Cancel is never set here, so leaving the list is never blocked.
			lstSegments.Refresh();			
		}

		/// <summary>
		/// Refresh the segment list when it is resized
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void lstSegments_Resize(object sender, System.EventArgs e)
		{
			// Repaints the whole list on resize so no row is left partly drawn.
			lstSegments.Refresh();
		}



        /// <summary>
        /// Popup event of tooltip, takes care of the font and size of ToolTip
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        void tt_Popup(object sender, PopupEventArgs e)
        {
            // Measures with the same bold Arial font that tt_Draw uses, so the popup is exactly
            // the size of the painted text. The using block disposes the font.
            using (Font f = new Font("Arial", 9.75f, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0))))
            {
                e.ToolTipSize = TextRenderer.MeasureText(tt.GetToolTip(e.AssociatedControl), f);
            }
        }

        /// <summary>
        /// Draw even of tooltip, takes care of the color of the tooltip 
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        void tt_Draw(object sender, DrawToolTipEventArgs e)
        {
            using (Font f = new Font("Arial", 9.75f, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0))))
            {
                // The rectangle starts at the tooltip's own origin and is sized to the measured
                // text, matching the size set in tt_Popup.
                Rectangle rect = new Rectangle(new Point(0, 0),
          TextRenderer.MeasureText(e.ToolTipText, f));
                // Fills with the system tooltip background color, then draws the text in the
                // matching system text color.
                e.Graphics.FillRectangle(SystemBrushes.Info, rect);
                e.Graphics.DrawString(e.ToolTipText, f, SystemBrushes.InfoText,rect);
            }
        }






        ///<summary> 
        /// shows ToolTip when mouse pointer is on segment list in the main screen.
        /// </summary>
        private void lstSegments_MouseMove(object sender, MouseEventArgs e)
        {
            // Skips events where the mouse has not moved, so the tooltip is not rebuilt on every
            // repeated event.
            if (e.X.Equals(XPos))
            {
                if (e.Y.Equals(YPos))
                {
                    return;
                }
        }
            // Stored before any checks, so the next event at the same point returns early.
            XPos = e.X;
            YPos = e.Y;
            if (sender is ListBox)
            {
                ListBox ListBoxSegment = (ListBox)sender;
                // MouseEventArgs coordinates are relative to the list, which is what
                // IndexFromPoint expects.
                Point screenPoint = new Point(e.X, e.Y);
                // IndexFromPoint returns -1 below the last row; the range check then hides the
                // tooltip.
                int index = ListBoxSegment.IndexFromPoint(screenPoint);
                if (index >= 0 && index < ListBoxSegment.Items.Count)
                {
                    // Reads the same column the list displays, so the tooltip shows the row's full
                    // visible text.
                    string itemString = ((DataRowView)lstSegments.Items[index])["SegmentDisplayDesc"].ToString();
                        int itemWidth;
                        using (Graphics g = lstSegments.CreateGraphics())
                        {
                            // The text width is measured in the list's own font and compared with
                            // the control width, borders included.
                            itemWidth = (int)g.MeasureString(itemString, lstSegments.Font).Width;
                        }
                        // Only rows too wide for the list get a tooltip; narrower rows hide any
                        // tooltip still showing.
                        if (itemWidth > lstSegments.Width)
                        {
                            // Integer division snaps to the top of the row under the cursor. With
                            // ItemHeight 16 and e.Y 37, 37/16 = 2, so the tooltip appears at y 32.
                            int yPosn = (e.Y / this.lstSegments.ItemHeight) * this.lstSegments.ItemHeight;
                            // Shown at the list's left edge over the row, for 5000 ms.
                            tt.Show(itemString, lstSegments, 0, yPosn, 5000);
                        }
                        else
                        {
                            // Hides any tooltip left from a previously hovered wide row.
                            tt.Hide(lstSegments);
                        }
                    
                }
                else
                {
                    // Hides the tooltip when the pointer is over empty space below the rows.
                    tt.Hide(lstSegments);
                }
            }
        }

        /// <summary>
        /// Hides ToolTip when mouse leaves the segment list in the main screen.
        /// </summary>
        private void lstSegments_MouseLeave(object sender, EventArgs e)
        {
            // tt is created in the Load handler, so this check covers a mouse-leave before Load
            // has run.
            if (tt != null)
            {
                tt.Hide(lstSegments);
            }
        }

		#endregion
	}	
}
