using System;
using System.Drawing;
using System.Windows.Forms;
using System.Data;
using Microsoft.WindowsCE.Forms;

namespace TechnicalAnalysis
{
	/// <summary>
	/// Summary description for EditTestDaily.
	/// </summary>
	public class EditTestDaily : System.Windows.Forms.Form
	{
		private Microsoft.WindowsCE.Forms.InputPanel ipnlDaily;
		#region Variable declarations

		private System.Windows.Forms.MainMenu mainMenu1;
		private System.Windows.Forms.ComboBox cboTestsDescription;
		#endregion
		public System.Windows.Forms.ComboBox cboStatus;
		private System.Windows.Forms.Button cmdSave;
		private System.Windows.Forms.Label lblRepairrecommendation;
		private System.Windows.Forms.Label lblComments;
		private System.Windows.Forms.Label lblDescription;
		private System.Windows.Forms.Label lblStatus;
		private System.Windows.Forms.Label lblEditTest;
		private System.Windows.Forms.Panel pnlDaily;
		private System.Windows.Forms.Panel pnlTechTip;
		private System.Windows.Forms.Panel pnlEditTest;
		private System.Windows.Forms.Label rtbTechTipDescription;
		private System.Windows.Forms.Label rtbTechTip;
		public System.Windows.Forms.TextBox txtRepairrecommendation;
		public System.Windows.Forms.TextBox txtComments;
		public System.Windows.Forms.TextBox txtDescription;
		private System.Windows.Forms.VScrollBar vsbDaily;

		/// <summary>
		/// These static fields are shared by all instances of the form and keep the last values
		/// after it closes.
		/// </summary>
		public static string strStatusCombo , strDescription , strComments , strRepairrecommendation;
		
		public static string strStatusComboForNewRow , strDescriptionForNewRow , strCommentsForNewRow , strRepairrecommendationForNewRow;

		public int intId , intSelectedIndexRefresh ;

		public static int intIdValue;
		
		//bool variable for tracking if combobox item has been selected and specific index of combobox selected index has been changed
         

		public bool blnSelectedIndexChanged = false ;

		public string strTechtip;

        /// <summary>
        /// This index is static, so it carries over into the next form instance. ShowTechTip in
        /// Load reads it before any selection in add mode.
        /// </summary>
        public static int  intTestNumber;

		public int intNumberOfUpdates = 0;

		public string strPara;

		 
		public string strSISSearchCriteria;

		public string strSISSearchManual;
		
		public bool bIsSavedDaily = false;
		public bool bIsSaveButtonClicked = false;


		/// <summary>
		/// create instance of TALanguage class for language functionality
		/// </summary>
		TALanguage oTALanguage = new TALanguage();

		public EditTestDaily()
		{
			InitializeComponent();
		}

		protected override void Dispose( bool disposing )
		{
			base.Dispose( disposing );
		}
		/// <summary>
		/// Method to initialize components and add controls on form
		/// </summary>
		private void InitializeComponent()
		{
			this.cboTestsDescription = new System.Windows.Forms.ComboBox();
			this.pnlEditTest = new System.Windows.Forms.Panel();
			this.lblEditTest = new System.Windows.Forms.Label();
			this.mainMenu1 = new System.Windows.Forms.MainMenu();
			this.ipnlDaily = new Microsoft.WindowsCE.Forms.InputPanel();
			this.pnlDaily = new System.Windows.Forms.Panel();
			this.lblStatus = new System.Windows.Forms.Label();
			this.cboStatus = new System.Windows.Forms.ComboBox();
			this.lblDescription = new System.Windows.Forms.Label();
			this.txtDescription = new System.Windows.Forms.TextBox();
			this.lblComments = new System.Windows.Forms.Label();
			this.txtComments = new System.Windows.Forms.TextBox();
			this.lblRepairrecommendation = new System.Windows.Forms.Label();
			this.txtRepairrecommendation = new System.Windows.Forms.TextBox();
			this.cmdSave = new System.Windows.Forms.Button();
			this.pnlTechTip = new System.Windows.Forms.Panel();
			this.rtbTechTipDescription = new System.Windows.Forms.Label();
			this.rtbTechTip = new System.Windows.Forms.Label();
			this.vsbDaily = new System.Windows.Forms.VScrollBar();
			this.cboTestsDescription.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold);
			this.cboTestsDescription.Location = new System.Drawing.Point(0, 20);
			this.cboTestsDescription.Size = new System.Drawing.Size(243, 21);
			this.cboTestsDescription.GotFocus += new System.EventHandler(this.cboTestsDescription_GotFocus);
			this.cboTestsDescription.SelectedIndexChanged += new System.EventHandler(this.cboTestsDescription_SelectedIndexChanged);
			this.pnlEditTest.BackColor = System.Drawing.Color.Gold;
			this.pnlEditTest.Controls.Add(this.lblEditTest);
			this.pnlEditTest.Size = new System.Drawing.Size(241, 21);
			this.lblEditTest.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold);
			this.lblEditTest.Location = new System.Drawing.Point(6, 2);
			this.lblEditTest.Size = new System.Drawing.Size(141, 12);
			this.ipnlDaily.EnabledChanged += new System.EventHandler(this.ipnlDaily_EnabledChanged);
			this.pnlDaily.BackColor = System.Drawing.Color.Beige;
			this.pnlDaily.Controls.Add(this.lblStatus);
			this.pnlDaily.Controls.Add(this.cboStatus);
			this.pnlDaily.Controls.Add(this.lblDescription);
			this.pnlDaily.Controls.Add(this.txtDescription);
			this.pnlDaily.Controls.Add(this.lblComments);
			this.pnlDaily.Controls.Add(this.txtComments);
			this.pnlDaily.Controls.Add(this.lblRepairrecommendation);
			this.pnlDaily.Controls.Add(this.txtRepairrecommendation);
			this.pnlDaily.Controls.Add(this.cmdSave);
			this.pnlDaily.Controls.Add(this.pnlTechTip);
			this.pnlDaily.Location = new System.Drawing.Point(0, 41);
			this.pnlDaily.Size = new System.Drawing.Size(243, 224);
			this.lblStatus.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold);
			this.lblStatus.Location = new System.Drawing.Point(2, 13);
			this.lblStatus.Size = new System.Drawing.Size(100, 16);
			this.lblStatus.Text = "Status";
			this.cboStatus.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular);
			this.cboStatus.Location = new System.Drawing.Point(106, 7);
			this.cboStatus.Size = new System.Drawing.Size(116, 21);
			this.cboStatus.SelectedIndexChanged += new System.EventHandler(this.cboStatus_SelectedIndexChanged);
			this.lblDescription.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold);
			this.lblDescription.Location = new System.Drawing.Point(2, 46);
			this.lblDescription.Size = new System.Drawing.Size(96, 16);
			this.lblDescription.Text = "Description";
			this.txtDescription.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular);
			this.txtDescription.Location = new System.Drawing.Point(106, 39);
			this.txtDescription.Size = new System.Drawing.Size(115, 21);
			this.txtDescription.Text = "";
            this.txtDescription.TextChanged += new System.EventHandler(this.txtDescription_TextChanged);
			this.lblComments.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold);
			this.lblComments.Location = new System.Drawing.Point(2, 78);
			this.lblComments.Size = new System.Drawing.Size(98, 16);
			this.lblComments.Text = "Comments";
			this.txtComments.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular);
			this.txtComments.Location = new System.Drawing.Point(106, 71);
			this.txtComments.Multiline = true;
			this.txtComments.Size = new System.Drawing.Size(114, 20);
			this.txtComments.Text = "";
            this.txtComments.TextChanged += new System.EventHandler(this.txtComments_TextChanged);
			this.lblRepairrecommendation.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold);
			this.lblRepairrecommendation.Location = new System.Drawing.Point(2, 98);
			this.lblRepairrecommendation.Size = new System.Drawing.Size(104, 27);
			this.lblRepairrecommendation.Text = "Repair Recommendation";
			this.txtRepairrecommendation.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular);
			this.txtRepairrecommendation.Location = new System.Drawing.Point(106, 103);
			this.txtRepairrecommendation.Multiline = true;
			this.txtRepairrecommendation.Size = new System.Drawing.Size(115, 20);
			this.txtRepairrecommendation.Text = "";
            this.txtRepairrecommendation.TextChanged += new System.EventHandler(this.txtRepairrecommendation_TextChanged);
			this.cmdSave.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold);
			this.cmdSave.Location = new System.Drawing.Point(85, 200);
			this.cmdSave.Size = new System.Drawing.Size(66, 20);
			this.cmdSave.Click += new System.EventHandler(this.cmdSave_Click);
			this.pnlTechTip.BackColor = System.Drawing.Color.Gold;
			this.pnlTechTip.Controls.Add(this.rtbTechTipDescription);
			this.pnlTechTip.Controls.Add(this.rtbTechTip);
			this.pnlTechTip.Location = new System.Drawing.Point(4, 134);
			this.pnlTechTip.Size = new System.Drawing.Size(218, 62);
			this.rtbTechTipDescription.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular);
			this.rtbTechTipDescription.Location = new System.Drawing.Point(0, 16);
			this.rtbTechTipDescription.Size = new System.Drawing.Size(224, 24);
			this.rtbTechTip.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold);
			this.rtbTechTip.Size = new System.Drawing.Size(228, 16);
			this.vsbDaily.Location = new System.Drawing.Point(226, 34);
			this.vsbDaily.Maximum = 91;
			this.vsbDaily.Size = new System.Drawing.Size(14, 209);
			this.vsbDaily.Visible = false;
            this.vsbDaily.ValueChanged += new System.EventHandler(this.vsbDaily_ValueChanged);
			this.ClientSize = new System.Drawing.Size(242, 264);
			this.Controls.Add(this.cboTestsDescription);
			this.Controls.Add(this.vsbDaily);
			this.Controls.Add(this.pnlDaily);
			this.Controls.Add(this.pnlEditTest);
			this.Menu = this.mainMenu1;
			this.Text = "Technical Analysis";
			this.Load += new System.EventHandler(this.EditTestDaily_Load);
			this.Closed += new System.EventHandler(EditTestDaily_Closed);

		}
		/// <summary>
		/// Method called when form loads
		/// Also paints screen controls with appropriate label
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void EditTestDaily_Load(object sender, System.EventArgs e)
		{
			try
			{
				//Add the following values to cboStatus combo box
				cboStatus.Items.Add("Action");
				// The status list order is fixed here. Stored statuses are matched by text, not by
				// index.
				cboStatus.Items.Add("Monitor");
				cboStatus.Items.Add("Normal");
				cboStatus.Items.Add("Resolved");
				cboStatus.Items.Add("Blank");
            
				//enabling save button by default
				cmdSave.Enabled = true;
            
				//setting boolean types to default value
				TALaunch.blnClosed = true;
				bIsSaveButtonClicked = false;

				//Paint screen controls
				PaintScreenControlsEditTests();

				PopulateTestsDescriptionCombo();

				if (TALaunch.blnAddTest==true)
				{
					// In add mode no existing test is chosen, and the test combo stays disabled
					// until the form closes. Clearing the text boxes raises their TextChanged
					// handlers, which mark the form unsaved.
					this.cboTestsDescription.SelectedIndex = -1;
					cboTestsDescription.Enabled = false;
					this.cboStatus.SelectedIndex = -1;
					this.txtDescription.Text = String.Empty;
					this.txtComments.Text = String.Empty;
					this.txtRepairrecommendation.Text = String.Empty;
				}
				else
				{
					// In edit mode, setting Text selects the matching description item, which
					// raises SelectedIndexChanged and loads that row's values.
					this.cboTestsDescription.Text = TALaunch.strDescriptionValueForDailyTestsEdit;

					// An empty stored status leaves no status selected, so it is not matched
					// against the list.
					if (TALaunch.strStatusValueForDailyTestsEdit==String.Empty)
					{
						this.cboStatus.SelectedIndex = -1;
					}
					else
					{
						this.cboStatus.Text = TALaunch.strStatusValueForDailyTestsEdit;
					}
					
					this.txtDescription.Text = TALaunch.strDescriptionValueForDailyTestsEdit;

					this.txtComments.Text = TALaunch.strCommentsValueForDailyTestsEdit;

					this.txtRepairrecommendation.Text = TALaunch.strRepairrecommendationValueForDailyTestsEdit;
				}
				
				ShowTechTip();
				
				// If the input panel is already up at load, EnabledChanged does not fire, so the
				// layout handler is called directly.
				if (ipnlDaily.Enabled==true)
				{
					EventArgs e1 = new EventArgs();
					ipnlDaily_EnabledChanged(this,e1);
				}

				
			}
			catch(Exception error)
			{
				//Write to error log
				ExceptionWriter.WriteToLog(2005, 3003, String.Empty, error.Message);
				
			}

			
		}
		/// <summary>
		/// Method to get status of combo selected Index and assign it to a string if combo
		/// chosen is not empty 
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void cboStatus_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			try
			{
				//if condition to check if selected index is not empty and assign it to a
				//strStatusCombo string
				if (this.cboStatus.SelectedIndex != -1)
				{
					// This runs only when an item is selected. Setting SelectedIndex to -1 leaves
					// strStatusCombo unchanged.
					strStatusCombo = this.cboStatus.SelectedItem.ToString();
					bIsSavedDaily = false;
					cmdSave.Enabled = true;
					bIsSaveButtonClicked = false;
				}
			}
			catch(Exception err)
			{
				//Write to error log
				ExceptionWriter.WriteToLog(2005, 3006, String.Empty, err.Message);
				
			}
		}

		/// <summary>
		/// Method to get description when text is changed
		/// </summary>
		private void txtDescription_TextChanged(object sender, EventArgs e)
		{
			try
			{
				//get description text when it is changed
				strDescription = this.txtDescription.Text;
				bIsSavedDaily = false;
				cmdSave.Enabled = true;
				bIsSaveButtonClicked = false;
			}
			catch(Exception err)
			{
				//Write to error log
				ExceptionWriter.WriteToLog(2005, 3006, String.Empty, err.Message);
				
			}
		}
		/// <summary>
		/// Method to get comments when text is changed
		/// </summary>
		private void txtComments_TextChanged(object sender, EventArgs e)
		{
			try
			{
				//get comments string when text is changed
				strComments = this.txtComments.Text;
				bIsSavedDaily = false;
				cmdSave.Enabled = true;
				bIsSaveButtonClicked = false;
			}
			catch(Exception err)
			{
				//Write to error log
				ExceptionWriter.WriteToLog(2005, 3006, String.Empty, err.Message);
				
			}
		}
		/// <summary>
		/// Method to get repair recommendation string when text is changed
		/// </summary>
		private void txtRepairrecommendation_TextChanged(object sender, EventArgs e)
		{
			try
			{
				//get status repair Recommendation text when it is changed
				strRepairrecommendation = this.txtRepairrecommendation.Text;
				bIsSavedDaily = false;
				cmdSave.Enabled = true;
				bIsSaveButtonClicked = false;
			}
			catch(Exception err)
			{
				//Write to error log
				ExceptionWriter.WriteToLog(2005, 3006, String.Empty, err.Message);
				
			}
		}
		/// <summary>
		/// Method to save daily test data in temporary data table
		/// </summary>
		private void SaveDailySystemTestData()
		{
			try
			{

				Cursor.Current = Cursors.WaitCursor;
				
				//Update data in table
				// In add mode the new test gets its own row when the form closes.
				if (TALaunch.blnAddTest == false)
				{
				TALaunch.dtTemporaryDaily.Rows[intTestNumber][0] = this.cboStatus.Text;
				// The description comes from the static strDescription, which only
				// txtDescription_TextChanged sets. The other columns are read straight from the
				// controls.
				TALaunch.dtTemporaryDaily.Rows[intTestNumber][1]  = strDescription;
				TALaunch.dtTemporaryDaily.Rows[intTestNumber][2]  = this.txtComments.Text;
				TALaunch.dtTemporaryDaily.Rows[intTestNumber][3]  = this.txtRepairrecommendation.Text;
				}
					
				//Set changes to acceptchanges method
				TALaunch.dtTemporaryDaily.AcceptChanges();
				
				//Update common dataset with changes made in the chlid form (EditTestDaily.cs)
				UpdateCommonDataset();


				// Rebinding DataSource resets the combo's selection, so the index is kept here and
				// restored after the rebind.
				intSelectedIndexRefresh = cboTestsDescription.SelectedIndex ;
                //Add the temporary daily data to combo in EditTestDaily.cs
                this.cboTestsDescription.DataSource = TALaunch.dtTemporaryDaily;

				//display member description for descrption combo box
				this.cboTestsDescription.DisplayMember = "description";
				
				// Restoring the index raises SelectedIndexChanged, which reloads the fields from
				// dtTemporaryDaily for that row.
				cboTestsDescription.SelectedIndex = intSelectedIndexRefresh ;
					
				//setting boolean types to default value
				TALaunch.blnClosed = false;
					

			}

			catch(Exception err)
			{
				//Write to error log
				ExceptionWriter.WriteToLog(2005, 3006, String.Empty, err.Message);
				
			}

			// These two lines run after the try block, so the cursor is restored and Save disabled
			// whichever way the save ended. The next edit enables Save again.
			Cursor.Current = Cursors.Default;
            cmdSave.Enabled = false;
		}
	/// <summary>
	/// Method to get daily test data when selected index of the description combo is changed
	/// </summary>
	/// <param name="sender"></param>
	/// <param name="e"></param>
		private void cboTestsDescription_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			try
			{
				// In add mode the list is disabled; a change from rebinding loads no test.
				if (cboTestsDescription.SelectedIndex != -1 && TALaunch.blnAddTest == false)
				{
					blnSelectedIndexChanged = true ;
					bIsSavedDaily = false;

                    // This line is overwritten below by column 1 of the temporary row.
                    txtDescription.Text = cboTestsDescription.Text ;
                    intTestNumber =  cboTestsDescription.SelectedIndex ;


					
					// An empty stored status clears the selection, since no list item is empty.
					if (TALaunch.dtTemporaryDaily.Rows[intTestNumber][0].ToString() ==  string.Empty)
					{
						this.cboStatus.SelectedIndex =-1;
					}
					else
					{
						this.cboStatus.Text = TALaunch.dtTemporaryDaily.Rows[intTestNumber][0].ToString();
					}

                    this.txtDescription.Text = TALaunch.dtTemporaryDaily.Rows[intTestNumber][1].ToString();
                    this.txtComments.Text = TALaunch.dtTemporaryDaily.Rows[intTestNumber][2].ToString();
                    this.txtRepairrecommendation.Text = TALaunch.dtTemporaryDaily.Rows[intTestNumber][3].ToString();


					//get test id for the selected combo test description
					for (int i = 0 ; i < TALaunch.dtTestsData.Rows.Count ;i++)
					{
						// The last dtTestsData row whose trimmed column 1 matches the combo text
						// sets intId. If no row matches, intId keeps its previous value.
						if (cboTestsDescription.Text.Trim() == TALaunch.dtTestsData.Rows[i][1].ToString().Trim())
						{
							intId = Convert.ToInt32(TALaunch.dtTestsData.Rows[i][("Id")] ) ;
						}
					}

                    
                    cmdSave.Enabled = true;
					rtbTechTip.Text = string.Empty;
					rtbTechTipDescription.Text = string.Empty;
					
					ShowTechTip();
				}
			}
			catch(Exception err)
			{
				//Write to error log
				ExceptionWriter.WriteToLog(2005, 3006, String.Empty, err.Message);
				
			}
		}
		/// <summary>
		/// Method to save daily test data to database when save button is clicked
		/// </summary>
		private void cmdSave_Click(object sender, System.EventArgs e)
		{
			try
			{
				bIsSaveButtonClicked = true;
				//Save daily system test data
				SaveDailySystemTestData();
			}
			catch (Exception err)
			{
				//Write to error log
				ExceptionWriter.WriteToLog(2005, 3006, String.Empty, err.Message);


			}
			// This is set after the try block, so it is true after any click on Save. It stops the
			// close prompt from appearing.
			bIsSavedDaily = true;

		}
		/// <summary>
		/// Method to position screen controls if the input panel is enabled
		/// </summary>
		private void ipnlDaily_EnabledChanged(object sender, System.EventArgs e)
		{
			if (ipnlDaily.Enabled)
			{
				// The form shrinks by the input panel's height while the panel is shown. The else
				// branch grows it back by the same amount.
				this.Height = this.Bounds.Height - ipnlDaily.Bounds.Height;

                pnlDaily.Top = -ipnlDaily.Bounds.Height;
                vsbDaily.Visible = true;
                vsbDaily.Height = this.Bounds.Height -(ipnlDaily.Bounds.Height + pnlEditTest.Bounds.Height + cboTestsDescription.Bounds.Height);

                // Jumping to Maximum (91) raises ValueChanged, which moves pnlDaily so the lower
                // fields sit above the panel.
                vsbDaily.Value = vsbDaily.Maximum;
                vsbDaily.Top = cboStatus.Bounds.Height + pnlEditTest.Bounds.Height;
			}	
			else
			{
				this.Height = this.Height + ipnlDaily.Bounds.Height;
				vsbDaily.Value = vsbDaily.Minimum;
				vsbDaily.Visible = false;
			}						
		}

		/// <summary>
		/// Method to position screen controls when vertical scrollbar is moved
		/// </summary>
		private void vsbDaily_ValueChanged(object sender, System.EventArgs e)
		{
			// The panel is offset by the scroll value below the header (pnlEditTest plus the test
			// combo). With both 21 high and a value of 91, Top = -91 + 42 = -49. With a value of
			// 0, Top = 42.
			pnlDaily.Top = -vsbDaily.Value + (pnlEditTest.Height+ cboTestsDescription.Height  );
            // The header controls are brought back on top so the scrolled panel slides under them.
            cboTestsDescription.BringToFront();
            pnlEditTest.BringToFront();

			this.Refresh();
		}
		/// <summary>
		/// Method to check if daily system test is saved, if not prompting a message
		/// </summary>
		private void EditTestDaily_Closed(object sender, EventArgs e)
		{
			try
			{
				if (bIsSavedDaily==false)
				{
					DialogResult oDialogPrompt = new DialogResult();
					
					oDialogPrompt = oTALanguage.ShowMessage("TA:TA-023",
						MessageBoxButtons.YesNo);
					
					if (oDialogPrompt == DialogResult.Yes)
					{
						SaveDailySystemTestData();
					}	
					// This is set after Yes or No, so one close asks only once.
					bIsSavedDaily = true;
				}
				
				// blnClosed is set true on load and false only after a save. A new row is added to
				// dtTemporaryDaily only when the add-mode form was saved at least once.
				if (TALaunch.blnAddTest == true && TALaunch.blnClosed==false)
				{
					//Add daily tests to the combo
					AddDailyTest();
				}

				//Reset value
				TALaunch.blnAddTest = false;
                this.cboTestsDescription.Enabled = true;

			}
			catch(Exception err)
			{
				//Write to error log
				ExceptionWriter.WriteToLog(2005, 3006, String.Empty, err.Message);

			}
		}

		/// <summary>
		/// Method to populate description combo with test description
		/// </summary>
		public void PopulateTestsDescriptionCombo()
		{
			try
			{
                // The test combo starts out bound to dtTestsData. After a save it is bound to
                // dtTemporaryDaily, so the two tables must list tests in the same order for
                // index-based lookups to agree.
				//display member description for descrption combo box
                this.cboTestsDescription.DisplayMember = "description";
                this.cboTestsDescription.DataSource = TALaunch.dtTestsData;
			}
			catch(Exception err)
			{
				//Write to error log
				ExceptionWriter.WriteToLog(2005, 3006, String.Empty, err.Message);

			}
		}
		/// <summary>
		/// Method to add daily tests to the description combo
		/// </summary>
		public void AddDailyTest()
		{
			try
			{
				//Adding new row
				DataRow rowDailyTest = TALaunch.dtTemporaryDaily.NewRow(); 

				// Status
                rowDailyTest[0] = this.cboStatus.Text;
				// The new row's values are also kept in static fields, which any later form
				// instance can read.
				strStatusComboForNewRow = rowDailyTest[0].ToString();
				//Description
				rowDailyTest[1] = this.txtDescription.Text ;
				strDescriptionForNewRow  = rowDailyTest[1].ToString();


				//Comments
				rowDailyTest[2] = this.txtComments.Text ;
				strCommentsForNewRow = rowDailyTest[2].ToString();
				//Repair Recommmendation
				rowDailyTest[3] = this.txtRepairrecommendation.Text ;
				strRepairrecommendationForNewRow = rowDailyTest[3].ToString();


				//Test ID
				rowDailyTest[4] = intIdValue;

				//Add row to datatable
				TALaunch.dtTemporaryDaily.Rows.Add(rowDailyTest);

				//Accept changes
				TALaunch.dsTemporary.AcceptChanges();

			}
			catch(Exception err)
			{
				//Write to error log
				ExceptionWriter.WriteToLog(2005, 3006, String.Empty, err.Message);
			

			}

		}
		
		/// <summary>
		/// Method to update the common dataset 
		/// </summary>
		public void UpdateCommonDataset()
		{
			try
			{
				//Get the number of rows in the test table before adding
				int rowCount = TACommon.dsTA.Tables["test"].Rows.Count;

				// Only the first save in add mode inserts a row, because intNumberOfUpdates goes
				// to 1 after it. Later saves on the same form take the update branch, which looks
				// the row up by intIdValue in add mode and by intId otherwise.
				if (TALaunch.blnAddTest==true && intNumberOfUpdates == 0 )
				{
					
					DataRow rowDailyTest = TACommon.dsTA.Tables["test"].NewRow();

					//Status
					rowDailyTest["status"] = cboStatus.Text;
					//Description
					rowDailyTest["description"] = txtDescription.Text;
					//Comments
					rowDailyTest["comments"] = txtComments.Text;
					//Repair Recommendation
					rowDailyTest["repairrecommendation"] = txtRepairrecommendation.Text;
					//Test ID
					rowDailyTest["test_Id"] = rowCount = rowCount + 1;
					
					intIdValue = Convert.ToInt32(rowDailyTest["test_Id"]);
					
					rowDailyTest["System_Id"] = TALaunch.intSystemID;

					//Add row
					TACommon.dsTA.Tables["test"].Rows.Add(rowDailyTest);

					// AcceptChanges marks the new row as unchanged, so it is not treated as a
					// pending insert.
					TACommon.dsTA.Tables["test"].AcceptChanges();
					intNumberOfUpdates++;
					
				}
				else
				{
					//update description list
			
					DataRow[] rowTestSelected = TACommon.dsTA.Tables["test"].Select("test_Id="+(TALaunch.blnAddTest ? intIdValue : intId));

					//Pass to row to update
					DataRow row = rowTestSelected[0];

					//Status
					row["status"] = cboStatus.Text;
					//Description
					row["description"] = txtDescription.Text;
					//Comments
					row["comments"] = txtComments.Text;
					//Repair Recommendation
					row["repairrecommendation"] = txtRepairrecommendation.Text;

					
					// The row and both tables are committed, so the edit is not reported as a
					// pending change.
					row.AcceptChanges();

					TACommon.dsTA.Tables["test"].AcceptChanges();
					TAInspection.dtTests.AcceptChanges();

				}
			}
			catch(Exception err)
			{
				//Write to error log
				ExceptionWriter.WriteToLog(2005, 3006, "UpdateCommonDataset", err.Message);
				

			}
		}
		/// <summary>
		/// Method to PaintScreen controls on the Edit Daily Form
		/// </summary>
		public void PaintScreenControlsEditTests()
		{
				try
				{


					lblEditTest.Text = oTALanguage.RetrieveCaption("TA:TA-015");
					lblStatus.Text = oTALanguage.RetrieveCaption("TA:TA-016");	
					lblDescription.Text = oTALanguage.RetrieveCaption("TA:TA-017");
					lblComments.Text = oTALanguage.RetrieveCaption("TA:TA-018");
					lblRepairrecommendation.Text = oTALanguage.RetrieveCaption("TA:TA-019");
					cmdSave.Text = oTALanguage.RetrieveCaption("TA:TA-020");
				}
				catch(Exception err)
				{
					//Write to error log
					ExceptionWriter.WriteToLog(2005, 3006, "UpdateCommonDataset", err.Message);
				}
		}
		/// <summary>
		/// Method to load tech tip (sis description)
		/// </summary>
		public void ShowTechTip()
		{
			try
			{
                // A tip is shown only in edit mode and only when intTestNumber is a valid row
                // position in dtTestsData.
                if (intTestNumber < TALaunch.dtTestsData.Rows.Count 
                    && TALaunch.blnAddTest == false)
                {
                    DataSet dsTech;
                    dsTech = TACommon.dsTA;

                    strPara = string.Empty;
                    strSISSearchCriteria = string.Empty;
                    strSISSearchManual = string.Empty;

                    // A DBNull Id skips the lookup, and the tip title is cleared.
                    if (!Convert.IsDBNull(TALaunch.dtTestsData.Rows[intTestNumber]["Id"]))
                    {
                        // The test's Id value is used as a row position in the techtip table, not
                        // looked up by key. An Id past the last techtip row throws
                        // IndexOutOfRangeException, which the handler below turns into an empty
                        // tip.
                        if (dsTech.Tables["techtip"].Rows[Convert.ToInt32(TALaunch.dtTestsData.Rows[intTestNumber]["Id"])]["para"].ToString().Trim() == string.Empty)
                        {
                            strPara = string.Empty;
                        }
                        else
                        {
                            strPara = dsTech.Tables["techtip"].Rows[Convert.ToInt32(TALaunch.dtTestsData.Rows[intTestNumber]["Id"])]["para"].ToString().Trim();
                        }


                        if (dsTech.Tables["techtip"].Rows[Convert.ToInt32(TALaunch.dtTestsData.Rows[intTestNumber]["Id"])]["sissearchcriteria"].ToString().Trim() == string.Empty)
                        {
                            strSISSearchCriteria = string.Empty;
                        }
                        else
                        {
                            strSISSearchCriteria = dsTech.Tables["techtip"].Rows[Convert.ToInt32(TALaunch.dtTestsData.Rows[intTestNumber]["Id"])]["sissearchcriteria"].ToString().Trim();
                        }
                        if (dsTech.Tables["techtip"].Rows[Convert.ToInt32(TALaunch.dtTestsData.Rows[intTestNumber]["Id"])]["sissearchmanual"].ToString().Trim() == string.Empty)
                        {
                            strSISSearchManual = string.Empty;
                        }
                        else
                        {
                            strSISSearchManual = dsTech.Tables["techtip"].Rows[Convert.ToInt32(TALaunch.dtTestsData.Rows[intTestNumber]["Id"])]["sissearchmanual"].ToString().Trim();
                        }


						string strSISCaption = string.Empty;
						rtbTechTip.Text = string.Empty;
						rtbTechTipDescription.Text = string.Empty;
						// The tip text is only shown for inspection id 2 and a non-empty para.
						// Otherwise both tip labels stay empty.
						if (TALaunch.intInspectionId == 2 && strPara.Trim() != string.Empty)
						{
							strSISCaption = oTALanguage.RetrieveCaption("TA:TA-036");
							rtbTechTip.Text = strSISCaption.Trim();
							rtbTechTipDescription.Text = strPara;
						}
                    }
                    else
                    {
                        rtbTechTip.Text = string.Empty;
                    }

                }
                else
                {
                    rtbTechTip.Text = string.Empty;
                }
			}
            catch (IndexOutOfRangeException)
            {
                rtbTechTip.Text = string.Empty;
                rtbTechTipDescription.Text = string.Empty;				
            }
			catch(Exception err)
			{
                
                ExceptionWriter.WriteToLog(2005, 3006, "ShowTechTip", err.Message);
			}
		}
		/// <summary>
		/// Method to check if the previous daily data is saved before loading the next test daily data
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void cboTestsDescription_GotFocus(object sender, System.EventArgs e)
		{
			// A click on Save sets bIsSaveButtonClicked, so the focus change it causes does not
			// raise the unsaved prompt.
			if (bIsSavedDaily==false && bIsSaveButtonClicked == false)
			{
				DialogResult oDialogPrompt = new DialogResult();
					
				oDialogPrompt = oTALanguage.ShowMessage("TA:TA-023",
					MessageBoxButtons.YesNo);
					
				if (oDialogPrompt == DialogResult.Yes)
				{
					SaveDailySystemTestData();
				}	
				// This is set after either answer, so the prompt is not repeated on the next
				// focus.
				bIsSavedDaily = true;
			}
			// Clearing the flag here lets the next focus change prompt again if fields were
			// edited.
			bIsSaveButtonClicked = false;
        }
    }
}
