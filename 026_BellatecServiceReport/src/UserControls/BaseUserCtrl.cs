/*
 * Shows a collapsible section: a title button docked on top and a group box filling the rest of
 * the control. Clicking the title flips Expanded, whose setter calls Maximize or Minimize.
 * Minimize saves the full height in mintMaxHeight so that Maximize can restore it. Derived
 * controls can wire the protected handlers to text boxes for numeric, integer, alphanumeric and
 * currency entry, and to grids, where data errors mark the row and are written to the database
 * log. ProcessCmdKey hands keys for combo boxes and the custom grid on as plain key messages.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Data;
using System.Windows.Forms;



using Bellatec.ServiceReport;
using Bellatec.ServiceReport.Utility;
using Bellatec.ServiceReport.Forms;




namespace Bellatec.ServiceReport.UserControls
{
	internal partial class BaseUserCtrl : System.Windows.Forms.UserControl
	{
		//===============================================================================
		// Constants
		//===============================================================================
		private const string ERR_MSG_VALIDNUM = "str-10600";
		/// <summary>
		/// Both keys are passed to MsgBox.Show as the message; ERR_MSG_VALIDNUM is shared by the
		/// numeric, integer and currency validators.
		/// </summary>
		private const string ERR_MSG_VALIDALPHANUM = "str-10601";

		//===============================================================================
		// Member Vars
		//===============================================================================
		private int mintMaxHeight;		// The maximum height of the user control (used when minimizing and maximizing)
		/// <summary>
		/// Starts true without running the setter, so the control first appears at its designer
		/// height and mintMaxHeight stays 0 until the first Minimize.
		/// </summary>
		private bool mblnExpanded = true;

		//===============================================================================
		// User Controls
		//===============================================================================
		public System.Windows.Forms.GroupBox grpContainer;
		/// <summary>
		/// Despite its prefix this is a button; its click toggles the section, and ImageIndex 0
		/// marks it expanded while 1 marks it collapsed.
		/// </summary>
		public FrmCustomButton lblSectionTitle;
		private System.Windows.Forms.ImageList imgList;
		public System.Windows.Forms.HelpProvider helpProvider;
		private System.ComponentModel.IContainer components;

		/// <summary>
		/// Field initializers run before the constructor body, so the path is already set when
		/// InitializeComponent assigns it to helpProvider.HelpNamespace.
		/// </summary>
		private string strHelpFile = RegHelper.GetHelpFilePath();


		//===============================================================================
		// Constructor
		//===============================================================================
		public BaseUserCtrl()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
		}

		/// <summary>
		/// Clean up any resources being used.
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

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(BaseUserCtrl));
			this.grpContainer = new System.Windows.Forms.GroupBox();
			this.lblSectionTitle = new Bellatec.ServiceReport.UserControls.FrmCustomButton();
			this.imgList = new System.Windows.Forms.ImageList(this.components);
			this.helpProvider = new System.Windows.Forms.HelpProvider();
			this.SuspendLayout();
			// 
			// grpContainer
			// 
			this.grpContainer.BackColor = System.Drawing.SystemColors.Window;
			this.grpContainer.Dock = System.Windows.Forms.DockStyle.Fill;
			this.grpContainer.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.grpContainer.Location = new System.Drawing.Point(0, 32);
			this.grpContainer.Name = "grpContainer";
			this.grpContainer.Size = new System.Drawing.Size(885, 218);
			this.grpContainer.TabIndex = 1;
			this.grpContainer.TabStop = false;
			// 
			// lblSectionTitle
			// 
			this.lblSectionTitle.BackColor = System.Drawing.SystemColors.MenuBar;
			this.lblSectionTitle.Cursor = System.Windows.Forms.Cursors.Hand;
			this.lblSectionTitle.Dock = System.Windows.Forms.DockStyle.Top;
			this.lblSectionTitle.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.lblSectionTitle.Font = new System.Drawing.Font("Arial", 12F, System.Drawing.FontStyle.Bold);
			this.lblSectionTitle.ForeColor = System.Drawing.SystemColors.MenuText;
			this.lblSectionTitle.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
			this.lblSectionTitle.ImageList = this.imgList;
			this.lblSectionTitle.Location = new System.Drawing.Point(0, 0);
			this.lblSectionTitle.Name = "lblSectionTitle";
			this.lblSectionTitle.Size = new System.Drawing.Size(885, 32);
			this.lblSectionTitle.TabIndex = 0;
			this.lblSectionTitle.Text = "btnSectionTitle";
			this.lblSectionTitle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			this.lblSectionTitle.Click += new System.EventHandler(this.lblSectionTitle_Click);
			this.lblSectionTitle.TextChanged += new System.EventHandler(this.lblSectionTitle_TextChanged);
			// 
			// imgList
			// 
			this.imgList.ImageSize = new System.Drawing.Size(16, 16);
			this.imgList.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imgList.ImageStream")));
			this.imgList.TransparentColor = System.Drawing.Color.Transparent;
			// 
			// helpProvider
			// 
			this.helpProvider.HelpNamespace = this.strHelpFile;
			// 
			// BaseUserCtrl
			// 
			this.BackColor = System.Drawing.SystemColors.Window;
			this.Controls.Add(this.grpContainer);
			this.Controls.Add(this.lblSectionTitle);
			this.Name = "BaseUserCtrl";
			this.Size = new System.Drawing.Size(885, 250);
			this.ResumeLayout(false);

		}
		#endregion

		//===============================================================================
		// User Controls
		//===============================================================================
		private void lblSectionTitle_Click(object sender, System.EventArgs e)
		{
			// Goes through the property rather than the field so the setter resizes the control.
			this.Expanded = !this.Expanded;
		}


		//////////////////////////////////////////////////////////////////////
		// MAXIMIZE/MINIMIZE                                                //
		//////////////////////////////////////////////////////////////////////
		private void Minimize()
		{
			// Saves the full height only while the control is taller than the title, so a second
			// Minimize cannot overwrite it with the collapsed height; a 32 pixel title over a 218
			// pixel group box saves 250.
			if (this.Height > this.lblSectionTitle.Height)
			{
				this.mintMaxHeight = this.lblSectionTitle.Height + this.grpContainer.Height;
			}
			
			// Collapses to the title bar alone.
			this.Height = this.lblSectionTitle.Height;

			// Set the image of the tab button
			this.lblSectionTitle.ImageIndex = 1;

			// Hide the group box
			this.grpContainer.Hide();

			// Moves focus to the title when it was inside the group box that was just hidden.
			if (this.ContainsFocus == true)
			{
				this.lblSectionTitle.Focus();
			}
		}

		private void Maximize()
		{
			// Show the group box
			this.grpContainer.Show();
			
			// Set the image of the tab button
			this.lblSectionTitle.ImageIndex = 0;

			// Restore the height
			if (this.mintMaxHeight > 0)
			{
				// If Minimize has never run, mintMaxHeight is still 0 and the height is left as it
				// is.
				this.Height = this.mintMaxHeight;
			}
		}

		//////////////////////////////////////////////////////////////////////
		// PUBLIC PROPERTIES                                                //
		//////////////////////////////////////////////////////////////////////

		public bool Expanded
		{
			get
			{
				return this.mblnExpanded;
			}

			set
			{
				// No check for an unchanged value, so setting true on an expanded section just
				// shows it again and resets the image.
				this.mblnExpanded = value;

				if (this.mblnExpanded == true)
				{
					this.Maximize();
				}
				else
				{
					this.Minimize();
				}
			}
		}
	  
		//----------------------------------------------------------------------------
		private void lblSectionTitle_TextChanged(object sender, System.EventArgs e)
		{
			 // Trim removes any indent already added before the prefix goes back on, so when this
			 // assignment raises the event again the result is the same: "Parts" becomes "
			 // Parts" and stays that way.
			 this.lblSectionTitle.Text = "      " + this.lblSectionTitle.Text.Trim();		 // Indent the title text
		}

		//-----------------------------------------------------------------------------
		protected void HandleDataGridViewError(System.Object sender, 
			DataGridViewDataErrorEventArgs anError)
		{
			// The grid neither throws nor reports the error itself; everything below only marks
			// the row and logs.
			anError.Cancel = true;
			anError.ThrowException = false;

			// Any exception raised while building or writing the log, including from the grid
			// indexers and casts, is logged by the catch below instead of being rethrown.
			try
			{			

				DataGridView lclDataGridView = (DataGridView)sender;
				// Converted to one-based numbers for the message, so ColumnIndex 2 is reported as
				// column 3.
				int colNumber = anError.ColumnIndex + 1;
				int rowNumber = anError.RowIndex + 1;

				// set the error text for display around the grid..
				string err = "There is an error in row " + rowNumber.ToString() + ", column " + colNumber.ToString();

				// Build a meaningful message here to write to the log.
				string logMessage = "There is an error in row " + rowNumber.ToString() + ", column " + colNumber.ToString();
				logMessage += " of the datagrid " + lclDataGridView.Name + ".  Value is " + 
								Convert.ToString(lclDataGridView[anError.ColumnIndex, anError.RowIndex].Value);
				logMessage += ".  Context: " + anError.Context + ".  ";

				if (anError.Exception != null)
				{
					logMessage += "Message is '";
					logMessage += anError.Exception.Message;
					logMessage += "'";
				}

				// Sets the row's error text, which the grid shows on that row's header.
				lclDataGridView.Rows[anError.RowIndex].ErrorText= err;

				ExceptionWriter.WriteToDBLog((int)UserInterfaceModule, (int)Constants.ERROR_CODES.ERR_DATAGRIDVIEW, 
					(String)System.Reflection.MethodBase.GetCurrentMethod().Name, logMessage);

				object o = lclDataGridView.Columns[anError.ColumnIndex];

				// For combo box columns the allowed values are logged too, so a cell value missing
				// from the list can be traced.
				if (lclDataGridView.Columns[anError.ColumnIndex] is DataGridViewComboBoxColumn)
				{
					if (o is DataGridViewComboBoxColumn)
					{
						DataGridViewComboBoxColumn col = (DataGridViewComboBoxColumn)o;
						// A DataSource of another type makes this cast throw, and the catch then
						// logs it.
						BindingSource tbl = (BindingSource)col.DataSource;
						// An empty ValueMember is checked before a missing data source, so only
						// one of the two messages is written.
						if (col.ValueMember == "")
						{
							ExceptionWriter.WriteToDBLog((int)UserInterfaceModule, (int)Constants.ERROR_CODES.ERR_DATAGRIDVIEW, 
								(String)System.Reflection.MethodBase.GetCurrentMethod().Name, "The column's value member is not set.");
						}
						else if (tbl == null)
						{
							ExceptionWriter.WriteToDBLog((int)UserInterfaceModule, (int)Constants.ERROR_CODES.ERR_DATAGRIDVIEW, 
								(String)System.Reflection.MethodBase.GetCurrentMethod().Name, "The column's bound table is not set.");
						}
						else
						{
							string s = "";
					
							// Each item is cast to DataRowView, and rows marked deleted are
							// skipped; values 1 and 2 give "1|2|", with a bar after every value.
							foreach (DataRowView n in tbl.List)
							{
								if (n.Row.RowState != DataRowState.Deleted)
								{
									// sort out deleted rows

									s = s + n[col.ValueMember].ToString() + "|";
								}
							}

							ExceptionWriter.WriteToDBLog((int)UserInterfaceModule, (int)Constants.ERROR_CODES.ERR_DATAGRIDVIEW, 
								(String)System.Reflection.MethodBase.GetCurrentMethod().Name, "Values: " + s);
						}
					}
				}
			}
			catch (Exception e)
			{
				// Uses its own error code, so failures inside this handler can be told apart from
				// the grid errors it logs.
				ExceptionWriter.WriteToDBLog((int)UserInterfaceModule, (int)Constants.ERROR_CODES.ERR_DATAGRIDVIEW_EXCEPTION, 
					(String)System.Reflection.MethodBase.GetCurrentMethod().Name, e.Message);
			}
		}

		// allow only numerical values to be entered in the text box
		protected void textboxNumeric_Validating(object sender, CancelEventArgs e)
		{
			String strTextBox;
			TextBox txt;

			// These handlers expect a TextBox as sender; with any other control the as-cast gives
			// null and reading Text throws.
			txt = sender as TextBox;
			strTextBox = txt.Text;

			if (!ValidationHelper.IsNumeric(strTextBox))
			{
				Bellatec.ServiceReport.Forms.MsgBox.Show(BaseUserCtrl.ERR_MSG_VALIDNUM, MsgBoxButtons.OK);
				e.Cancel = true;		// Cancel navigation away from control...forcing entry of a valid numerical value
			}
		}

		protected void textboxNumeric_KeyPress(object sender, KeyPressEventArgs e)
		{
			String strTextBox;
			TextBox txt;

			txt = sender as TextBox;
			strTextBox = txt.Text;
			
			// The two flags are what set this apart from the integer handler, which passes false,
			// false, and the currency handler, which passes true, true.
			ValidationHelper.ValidateNumericKeyPress(ref strTextBox, ref e, false, true);
		}

		// allow only alphanumerical values to be entered in the text box
		protected void textboxAlphanumeric_Validating(object sender, CancelEventArgs e)
		{
			String strTextBox;
			TextBox txt;

			txt = sender as TextBox;
			strTextBox = txt.Text;

			// Same pattern as the numeric validator, but the text is checked with IsAlphaNumeric
			// and the alphanumeric message is shown.
			if (!ValidationHelper.IsAlphaNumeric(strTextBox))
			{
				Bellatec.ServiceReport.Forms.MsgBox.Show(BaseUserCtrl.ERR_MSG_VALIDALPHANUM, MsgBoxButtons.OK);
				e.Cancel = true;		// Cancel navigation away from control...forcing entry of a valid alphanumerical value
			}
		}

		protected void textboxAlphanumeric_KeyPress(object sender, KeyPressEventArgs e)
		{
			String strTextBox;
			TextBox txt;

			txt = sender as TextBox;
			strTextBox = txt.Text;
			
			// The key check is done by ValidateAlphaNumericKeyPress, which takes no flags.
			ValidationHelper.ValidateAlphaNumericKeyPress(ref strTextBox, ref e);
		}


		// Allow only integer values to be entered in the text box
		protected void textboxInteger_Validating(object sender, CancelEventArgs e)
		{
			String strTextBox;
			TextBox txt;

			txt = sender as TextBox;
			strTextBox = txt.Text;

			if (!ValidationHelper.IsInteger(strTextBox))
			{
				// Integer failures show the same message as numeric ones.
				Bellatec.ServiceReport.Forms.MsgBox.Show(BaseUserCtrl.ERR_MSG_VALIDNUM, MsgBoxButtons.OK);
				e.Cancel = true;		// Cancel navigation away from control...forcing entry of a valid numerical value
			}
		}


		protected void textboxInteger_KeyPress(object sender, KeyPressEventArgs e)
		{
			String strTextBox;
			TextBox txt;

			txt = sender as TextBox;
			strTextBox = txt.Text;

			ValidationHelper.ValidateNumericKeyPress(ref strTextBox, ref e, false, false);
		}

		// Allow only currency values to be entered in the text box
		protected void textboxCurrency_Validating(object sender, CancelEventArgs e)
		{
			String strTextBox;
			TextBox txt;

			txt = sender as TextBox;
			strTextBox = txt.Text;

			if (!ValidationHelper.IsCurrency(strTextBox))
			{
				// Currency failures also reuse the numeric message.
				Bellatec.ServiceReport.Forms.MsgBox.Show(BaseUserCtrl.ERR_MSG_VALIDNUM, MsgBoxButtons.OK);
				e.Cancel = true;		// Cancel navigation away from control...forcing entry of a valid numerical value
			}
		}


		protected void textboxCurrency_KeyPress(object sender, KeyPressEventArgs e)
		{
			String strTextBox;
			TextBox txt;

			txt = sender as TextBox;
			strTextBox = txt.Text;

			ValidationHelper.ValidateNumericKeyPress(ref strTextBox, ref e, true, true);
		}

		protected override bool ProcessCmdKey(ref Message msg, Keys keyData)
		{
			
			// Combo boxes and custom data grid views handle their own keys,
			// so they are passed on as plain key messages instead of command keys.

			if (this.ActiveControl.GetType().ToString() == "System.Windows.Forms.ComboBox"
				|| this.ActiveControl.GetType().ToString() == "System.Windows.Forms.DataGridViewComboBoxEditingControl"
				|| this.ActiveControl.GetType().ToString() == "Bellatec.ServiceReport.UserControls.DataGridViewCustom")
			{
				// The key goes to the normal key-message path, so the combo box or grid gets it
				// itself.
				base.ProcessKeyMessage(ref msg);
				return false;	// Not processed as a command key
			}
			else
			{
				// Every other active control gets the standard command-key handling.
				return base.ProcessCmdKey(ref msg, keyData);
			}
		}
	}
}
