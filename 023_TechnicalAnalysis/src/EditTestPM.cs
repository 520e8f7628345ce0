/*
 * Drives a Windows CE form that edits an existing test record or adds a new one, and shows a tech
 * tip for the selected test. Load fills the status choices and binds the test list to
 * TALaunch.dtTestsData, then either blanks the fields (add mode, TALaunch.blnAddTest) or fills
 * them from the TALaunch edit values. The edit handlers copy each value into a static string and
 * mark the form unsaved. Save writes the values into TALaunch.dtTemporaryPM and the "test" table
 * of TACommon.dsTA through UpdateCommonDataset. Closing asks about unsaved changes and, in add
 * mode after a save, appends the new row through AddPMTest.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Data;
using Microsoft.WindowsCE.Forms;

namespace TechnicalAnalysis
{
	/// <summary>
	/// This screen enables the user to edit an existing PM Task data 
	/// or to create a new PM Task on the system.
	/// </summary>
	public class EditTestPM : System.Windows.Forms.Form
	{
		#region EditTestPM GUI Objects
		private Microsoft.WindowsCE.Forms.InputPanel ipnlPM;
		private System.Windows.Forms.MainMenu mainMenu1;
		private System.Windows.Forms.ComboBox cboTestsDescription;
		private System.Windows.Forms.ComboBox cboStatus;
		private System.Windows.Forms.Button cmdSave;
		private System.Windows.Forms.Label lblRepairrecommendation;
		private System.Windows.Forms.Label lblComments;
		private System.Windows.Forms.Label lblDescription;
		private System.Windows.Forms.Label lblStatus;
		private System.Windows.Forms.Label lblEditTest;
		private System.Windows.Forms.Panel pnlPM;
		private System.Windows.Forms.Panel pnlTechTip;
		private System.Windows.Forms.Panel pnlEditTest;// First Tab
		private System.Windows.Forms.Label rtbTechTipDescription;
		private System.Windows.Forms.Label rtbTechTip;
		public System.Windows.Forms.TextBox txtRepairrecommendation;
		public System.Windows.Forms.TextBox txtDescription;
		private System.Windows.Forms.VScrollBar vsbPM;
		#endregion

		#region EditTestPM Global Declarations
		public static char  strSplitChar = '\t';
		private TextBox txtComments;
		/// <summary>
		/// Set true when a test is loaded from the description list; not reset by this form.
		/// </summary>
		public bool blnSelectedIndexChanged = false;//indicates that selectedindex changed					
		/// <summary>
		/// These statics are shared by every instance of the form and outlive it, so a value from
		/// an earlier opening stays until a change event overwrites it.
		/// </summary>
		public static string strStatusCombo;//this is the string variable that stores value of cboStatus.
		public static string strDescription;//this is the string variable that stores value of txtDescription.
		public static string strComments;//this is the string variable that stores value of txtComments.
		public static string strRepairrecommendation;//this is the string variable that stores value of txtRepairrecommendation
		/// <summary>
		/// The ForNewRow copies are filled by AddPMTest from the row it has just built, after each
		/// value has passed through the DataRow.
		/// </summary>
		public static string strStatusComboForNewRow;//this is the string variable that stores value of cboStatus for newly added row.
		public static string strDescriptionForNewRow;//this is the string variable that stores value of txtDescription for newly added row.
		public static string strCommentsForNewRow;//this is the string variable that stores value of txtComments for newly added row.
		public static string strRepairrecommendationForNewRow;//this is the string variable that stores value of txtRepairrecommendation for newly added row.
		/// <summary>
		/// test_Id of the dtTestsData row whose description matches the selected list text;
		/// UpdateCommonDataset uses it to find the row to update in edit mode.
		/// </summary>
		public int intId;
		/// <summary>
		/// Holds the list position while SavePMSystemTestData rebinds the list, which resets the
		/// selection.
		/// </summary>
		public int intSelectedIndexRefresh;
		/// <summary>
		/// Counts inserts into the "test" table made in add mode; once it is non-zero, later saves
		/// update that inserted row instead. It is per instance, so each new form starts at 0.
		/// </summary>
		public int intNumberOfUpdates = 0; //tells whether the Pocket PC user hits save button or whether user hits Save button more than once.
		/// <summary>
		/// test_Id given to the row inserted in add mode; later saves look the row up by it, and
		/// AddPMTest stores it as the Id of the dtTemporaryPM row.
		/// </summary>
		public static int intIdValue;
		/// <summary>
		/// Row index into dtTemporaryPM for the test being edited; ShowTechTip also uses it to
		/// index dtTestsData. Being static and not reset by Load, it keeps the last selection
		/// across openings.
		/// </summary>
		public static int intTestNumber;
		public string strTechtip;
		/// <summary>
		/// These three are filled by ShowTechTip with trimmed techtip columns, and are empty when a
		/// column is blank.
		/// </summary>
		public string strPara;
		public string strSISSearchCriteria;
		public string strSISSearchManual;
		private TabControl tabControl2;
		private TabPage tbEditTest1;
		private TabPage tbTechTip1;
		private Label lblEditTest2;
		private DataGrid dgParts;
		private Panel panel1;
		private TALanguage oTALanguage = new TALanguage();
		/// <summary>
		/// False after any edit; true after Save, or once the save prompt on focus or close has
		/// been answered either way.
		/// </summary>
		public bool bIsSavedPM = false;
		/// <summary>
		/// Set by the Save button so the next GotFocus on the test list does not prompt; any edit
		/// and each GotFocus clear it.
		/// </summary>
		public bool bIsSaveButtonClicked = false;
		#endregion

		#region EditTestPM Constructor
		/// <summary>
		/// Constructor
		/// </summary>
		public EditTestPM()
		{
			InitializeComponent();
		}
		#endregion

		#region EditTestPM Dispose
		/// <summary>
		/// Dispose method
		/// </summary>
		/// <param name="disposing"></param>
		protected override void Dispose( bool disposing ) 
		{
			base.Dispose( disposing );
		}
		#endregion

		#region EditTestPM GUI Designer Definitions
		/// <summary>
		/// Designer needed fields and methods 
		/// </summary>
		private void InitializeComponent()
		{
			this.cboTestsDescription = new System.Windows.Forms.ComboBox();
			this.pnlEditTest = new System.Windows.Forms.Panel();
			this.lblEditTest = new System.Windows.Forms.Label();
			this.mainMenu1 = new System.Windows.Forms.MainMenu();
			this.ipnlPM = new Microsoft.WindowsCE.Forms.InputPanel();
			this.pnlPM = new System.Windows.Forms.Panel();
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
			this.vsbPM = new System.Windows.Forms.VScrollBar();
			this.tabControl2 = new System.Windows.Forms.TabControl();
			this.tbEditTest1 = new System.Windows.Forms.TabPage();
			this.tbTechTip1 = new System.Windows.Forms.TabPage();
			this.lblEditTest2 = new System.Windows.Forms.Label();
			this.dgParts = new System.Windows.Forms.DataGrid();
			this.panel1 = new System.Windows.Forms.Panel();
			this.cboTestsDescription.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold);
			this.cboTestsDescription.Location = new System.Drawing.Point(0, 21);
			this.cboTestsDescription.Size = new System.Drawing.Size(239, 21);
			this.cboTestsDescription.GotFocus += new System.EventHandler(this.cboTestsDescription_GotFocus);
			this.cboTestsDescription.SelectedIndexChanged += new System.EventHandler(this.cboTestsDescription_SelectedIndexChanged);
			// 
			// pnlEditTest
			// 
			this.pnlEditTest.BackColor = System.Drawing.Color.Gold;
			this.pnlEditTest.Controls.Add(this.lblEditTest);
			this.pnlEditTest.Size = new System.Drawing.Size(241, 21);
			// 
			// lblEditTest
			// 
			this.lblEditTest.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold);
			this.lblEditTest.Location = new System.Drawing.Point(4, 4);
			this.lblEditTest.Size = new System.Drawing.Size(141, 12);
			this.lblEditTest.Text = "lblEditTest";
			// 
			// ipnlPM
			// 
			this.ipnlPM.EnabledChanged += new System.EventHandler(this.ipnlPM_EnabledChanged);
			// 
			// pnlPM
			// 
			this.pnlPM.BackColor = System.Drawing.Color.Beige;
			this.pnlPM.Controls.Add(this.lblStatus);
			this.pnlPM.Controls.Add(this.cboStatus);
			this.pnlPM.Controls.Add(this.lblDescription);
			this.pnlPM.Controls.Add(this.txtDescription);
			this.pnlPM.Controls.Add(this.lblComments);
			this.pnlPM.Controls.Add(this.txtComments);
			this.pnlPM.Controls.Add(this.lblRepairrecommendation);
			this.pnlPM.Controls.Add(this.txtRepairrecommendation);
			this.pnlPM.Controls.Add(this.cmdSave);
			this.pnlPM.Location = new System.Drawing.Point(0, 40);
			this.pnlPM.Size = new System.Drawing.Size(238, 224);
			this.pnlPM.GotFocus += new System.EventHandler(this.pnlPM_GotFocus);
			// 
			// lblStatus
			// 
			this.lblStatus.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold);
			this.lblStatus.Location = new System.Drawing.Point(2, 13);
			this.lblStatus.Size = new System.Drawing.Size(100, 16);
			this.lblStatus.Text = "Status";
			// 
			// cboStatus
			//
			this.cboStatus.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular);;
			this.cboStatus.Location = new System.Drawing.Point(106, 7);
			this.cboStatus.Size = new System.Drawing.Size(116, 21);
			this.cboStatus.SelectedIndexChanged += new System.EventHandler(this.cboStatus_SelectedIndexChanged);
			// 
			// lblDescription
			// 
			this.lblDescription.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold);
			this.lblDescription.Location = new System.Drawing.Point(2, 46);
			this.lblDescription.Size = new System.Drawing.Size(96, 16);
			this.lblDescription.Text = "Description";
			// 
			// txtDescription
			// 
			this.txtDescription.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular);
			this.txtDescription.Location = new System.Drawing.Point(106, 39);
			this.txtDescription.Size = new System.Drawing.Size(115, 21);
			this.txtDescription.Text = "";
			this.txtDescription.TextChanged += new System.EventHandler(this.txtDescription_TextChanged);
			// 
			// lblComments
			// 
			this.lblComments.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold);
			this.lblComments.Location = new System.Drawing.Point(2, 78);
			this.lblComments.Size = new System.Drawing.Size(98, 16);
			this.lblComments.Text = "Comments";
			// 
			// txtComments
			// 
			this.txtComments.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular);
			this.txtComments.Location = new System.Drawing.Point(106, 71);
			this.txtComments.Multiline = true;
			this.txtComments.Size = new System.Drawing.Size(114, 20);
			this.txtComments.Text = "";
			this.txtComments.TextChanged += new System.EventHandler(this.txtComments_TextChanged);
			// 
			// lblRepairrecommendation
			// 
			this.lblRepairrecommendation.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold);
			this.lblRepairrecommendation.Location = new System.Drawing.Point(2, 98);
			this.lblRepairrecommendation.Size = new System.Drawing.Size(104, 27);
			this.lblRepairrecommendation.Text = "Repair Recommendation";
			// 
			// txtRepairrecommendation
			// 
			this.txtRepairrecommendation.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular);
			this.txtRepairrecommendation.Location = new System.Drawing.Point(106, 103);
			this.txtRepairrecommendation.Multiline = true;
			this.txtRepairrecommendation.Size = new System.Drawing.Size(115, 20);
			this.txtRepairrecommendation.Text = "";
			this.txtRepairrecommendation.TextChanged += new System.EventHandler(this.txtRepairrecommendation_TextChanged);
			// 
			// cmdSave
			// 
			this.cmdSave.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold);
			this.cmdSave.Location = new System.Drawing.Point(85, 152);
			this.cmdSave.Size = new System.Drawing.Size(66, 20);
			this.cmdSave.Click += new System.EventHandler(this.cmdSave_Click);
			// 
			// pnlTechTip
			// 
			this.pnlTechTip.BackColor = System.Drawing.Color.Gold;
			this.pnlTechTip.Controls.Add(this.rtbTechTip);
			this.pnlTechTip.Controls.Add(this.panel1);
			this.pnlTechTip.Size = new System.Drawing.Size(242, 248);

			// 
			// rtbTechTipDescription
			// 
			this.rtbTechTipDescription.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular);
			this.rtbTechTipDescription.Location = new System.Drawing.Point(0, 16);
			this.rtbTechTipDescription.Size = new System.Drawing.Size(242, 56);
			// 
			// rtbTechTip
			// 
			this.rtbTechTip.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold);
			this.rtbTechTip.Size = new System.Drawing.Size(242, 21);
			// 
			// vsbPM
			// 
			this.vsbPM.Location = new System.Drawing.Point(226, 40);
			this.vsbPM.Maximum = 91;
			this.vsbPM.Size = new System.Drawing.Size(14, 205);
			this.vsbPM.Visible = false;
			this.vsbPM.ValueChanged += new System.EventHandler(this.vsbPM_ValueChanged);
			// 
			// tabControl2
			// 
			this.tabControl2.Controls.Add(this.tbEditTest1);
			this.tabControl2.Controls.Add(this.tbTechTip1);
			this.tabControl2.SelectedIndex = 0;
			this.tabControl2.Size = new System.Drawing.Size(242, 272);	
			this.tabControl2.SelectedIndexChanged += new System.EventHandler(this.tabControl2_SelectedIndexChanged);
			// 
			// tbEditTest1
			// 
			this.tbEditTest1.Controls.Add(this.vsbPM);
			this.tbEditTest1.Controls.Add(this.cboTestsDescription);
			this.tbEditTest1.Controls.Add(this.pnlPM);
			this.tbEditTest1.Controls.Add(this.pnlEditTest);
			this.tbEditTest1.Location = new System.Drawing.Point(4, 4);
			this.tbEditTest1.Size = new System.Drawing.Size(234, 246);
			this.tbEditTest1.Text = "Edit Test";
			// 
			// tbTechTip1
			// 
			this.tbTechTip1.Controls.Add(this.pnlTechTip);
			this.tbTechTip1.Location = new System.Drawing.Point(4, 4);
			this.tbTechTip1.Size = new System.Drawing.Size(234, 246);
			this.tbTechTip1.Text = "Tech Tip";
			// 
			// lblEditTest2
			// 
			this.lblEditTest2.Location = new System.Drawing.Point(8, 0);
			this.lblEditTest2.Text = "lblEditTest2";		
			// 
			// dgParts
			// 
			this.dgParts.GridLineColor = System.Drawing.Color.Beige;
			this.dgParts.HeaderBackColor = System.Drawing.Color.Gold;
			this.dgParts.Location = new System.Drawing.Point(0, 80);
			this.dgParts.Size = new System.Drawing.Size(232, 152);
			this.dgParts.Text = "dataGrid1";
			// 
			// panel1
			// 
			this.panel1.BackColor = System.Drawing.Color.Beige;
			this.panel1.Controls.Add(this.dgParts);
			this.panel1.Controls.Add(this.rtbTechTipDescription);
			this.panel1.Location = new System.Drawing.Point(0, 12);
			this.panel1.Size = new System.Drawing.Size(242, 236);
			// 
			// EditTestPM
			// 
			this.ClientSize = new System.Drawing.Size(242, 359);
			this.Controls.Add(this.tabControl2);
			this.Menu = this.mainMenu1;
			this.Text = "Technical Analysis";
			this.Load += new System.EventHandler(this.EditTestPM_Load);
			this.Closed += new System.EventHandler(this.EditTestPM_Closed);
		}
		#endregion

		#region EditTestPM Event Handlers
		/// <summary>
		/// Event handler for load event of the EditTestPM screen.
		/// This method displays "Action", "Monitor", "Normal", "Resolved", 
		/// "Blank" under the status combobox.
		/// If the user chooses Edit in the EditTestsList screen, the values of the cboTestsDescription, 
		/// cboStatus, txtDescription, txtComments and txtRepairrecommendation controls will be populated
		/// on the EditTestPM screen.
		/// If the user chooses Add Test in the EditTestsList screen, the EditTestPM screen will be displayed
		/// with the controls blank.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void EditTestPM_Load(object sender, System.EventArgs e)
		{
			try
			{
				// Status values are later matched by text through cboStatus.Text, so stored
				// statuses must equal one of these strings to show.
				cboStatus.Items.Add("Action");
				cboStatus.Items.Add("Monitor");
				cboStatus.Items.Add("Normal");
				cboStatus.Items.Add("Resolved");
				cboStatus.Items.Add("Blank");
				cmdSave.Enabled = true;
				// SavePMSystemTestData clears this flag; the Closed handler only appends a new row
				// in add mode once it is false, i.e. after at least one save.
				TALaunch.blnClosed = true;
				bIsSaveButtonClicked = false;
				PaintScreenControlsEditTests();
				// Binding can raise SelectedIndexChanged; in edit mode that handler loads a
				// dtTemporaryPM row, and the assignments below then set the fields from the
				// TALaunch edit values.
				PopulateTestsDescriptionCombo();		
				
				// Add mode starts with blank fields and locks the test list so the user cannot
				// switch tests; the Closed handler unlocks it.
				if (TALaunch.blnAddTest)
				{
					cboTestsDescription.SelectedIndex = -1;
					cboTestsDescription.Enabled = false;
					cboStatus.SelectedIndex = -1;
					txtDescription.Text = string.Empty;
					txtComments.Text =  string.Empty;
					txtRepairrecommendation.Text = string.Empty;
				}
				else
				{
					// Assigning Text selects the list item whose displayed description matches, if
					// there is one.
					cboTestsDescription.Text = TALaunch.strDescriptionValueForPMTestsEdit;
					// An empty stored status clears the selection instead of assigning empty text.
					if (TALaunch.strStatusValueForPMTestsEdit == string.Empty)
					{
						cboStatus.SelectedIndex = -1;
					}
					else
					{
						cboStatus.Text = TALaunch.strStatusValueForPMTestsEdit;
					}
					txtDescription.Text = TALaunch.strDescriptionValueForPMTestsEdit;
					txtComments.Text = TALaunch.strCommentsValueForPMTestsEdit;
					txtRepairrecommendation.Text = TALaunch.strRepairrecommendationValueForPMTestsEdit;
				}
				// Uses the static intTestNumber; in add mode ShowTechTip only clears the tip
				// title.
				ShowTechTip();

				// If the input panel is already open, EnabledChanged will not fire, so the handler
				// is called directly to apply the reduced layout.
				if (this.ipnlPM.Enabled == true)
				{
					EventArgs even = new EventArgs();
					ipnlPM_EnabledChanged(this, even);
				}
			}
			catch(Exception ex)
			{
				// The error is only logged; the form stays open with whatever was filled before
				// the failure.
				ExceptionWriter.WriteToLog(2006, 3003, string.Empty,ex.Message);
			}
		}


		/// <summary>
		/// Event handler for the SelectedIndexChanged event of the cboStatus
		/// This method stores the selected status and marks the test as not saved.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void cboStatus_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			try
			{		
				// Clearing the selection to -1 neither marks the form unsaved nor changes
				// strStatusCombo.
				if (cboStatus.SelectedIndex != -1 )
				{
					strStatusCombo = cboStatus.SelectedItem.ToString();
					bIsSavedPM = false;
					cmdSave.Enabled = true;
					bIsSaveButtonClicked = false;
				}
			}
			catch(Exception ex)
			{
				ExceptionWriter.WriteToLog(2006, 3006, string.Empty,ex.Message);
			}
		}

		
		/// <summary>
		/// Event handler for the txtDescription control on the EditTestPM screen
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void txtDescription_TextChanged(object sender, System.EventArgs e)
		{
			try
			{   
				// Fires for programmatic changes too, such as those made by Load or by selecting a
				// test, so those also mark the form unsaved and re-enable Save.
				strDescription = txtDescription.Text;
				bIsSavedPM = false;
				cmdSave.Enabled = true;
				bIsSaveButtonClicked = false;
			}
			catch(Exception ex)
			{
				ExceptionWriter.WriteToLog(2006, 3006, string.Empty,ex.Message);
			}
		}


		/// <summary>
		/// Event handler for the txtComments control on the EditTestPM screen
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void txtComments_TextChanged(object sender, System.EventArgs e)
		{
			try
			{
				strComments = txtComments.Text;
				bIsSavedPM = false;
				cmdSave.Enabled = true;
				bIsSaveButtonClicked = false;
			}
			catch(Exception ex)
			{
				ExceptionWriter.WriteToLog(2006, 3006, string.Empty,ex.Message);
			}
		}

		
		/// <summary>
		/// Event handler for the txtRepairrecommendation control on the EditTestPM screen
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void txtRepairrecommendation_TextChanged(object sender, System.EventArgs e)
		{
			try
			{
				strRepairrecommendation = txtRepairrecommendation.Text;
				bIsSavedPM = false;
				cmdSave.Enabled = true;
				bIsSaveButtonClicked = false;
			}
			catch(Exception ex)
			{
				ExceptionWriter.WriteToLog(2006, 3006, string.Empty,ex.Message);
			}
		}


		/// <summary>
		/// This function saves the current test values to dtTemporaryPM datatable.
		/// and disables the save button.
		/// </summary>
		private void SavePMSystemTestData()
		{
			try
			{
				System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;
				// In edit mode the values go into the dtTemporaryPM row at intTestNumber; in add
				// mode dtTemporaryPM is left untouched until AddPMTest runs on close.
				if (!TALaunch.blnAddTest)
				{
					TALaunch.dtTemporaryPM.Rows[intTestNumber][(int)DataCol_TempPM.Status] = cboStatus.Text;
					// Description comes from strDescription, the value kept by the last
					// txtDescription change, while the other columns read the controls directly.
					TALaunch.dtTemporaryPM.Rows[intTestNumber][(int)DataCol_TempPM.Description] = strDescription ;
					TALaunch.dtTemporaryPM.Rows[intTestNumber][(int)DataCol_TempPM.Comments] = txtComments.Text ;
					TALaunch.dtTemporaryPM.Rows[intTestNumber][(int)DataCol_TempPM.Repairrecommendation] = txtRepairrecommendation.Text ;
				}
				TALaunch.dtTemporaryPM.AcceptChanges();
				UpdateCommonDataset();

				// Rebinding the list to dtTemporaryPM resets its selection, so the index is saved
				// and restored; e.g. index 3 is read, the list is rebound, and SelectedIndex is
				// set back to 3, which reloads that row in edit mode.
				intSelectedIndexRefresh = cboTestsDescription.SelectedIndex;
				cboTestsDescription.DataSource = TALaunch.dtTemporaryPM;
				cboTestsDescription.DisplayMember = "description";
				cboTestsDescription.SelectedIndex = intSelectedIndexRefresh;
				// Tells the Closed handler that a save happened, so add mode will append the new
				// row.
				TALaunch.blnClosed = false;
			}
			catch(Exception ex)
			{
				ExceptionWriter.WriteToLog(2006, 
					3006, 
					string.Empty,ex.Message);
			}
			// Runs after the try/catch, so the cursor is restored and Save is disabled even when
			// the save threw.
			System.Windows.Forms.Cursor.Current = Cursors.Default;
			cmdSave.Enabled = false;
		}


		/// <summary>
		/// This function displaces the current test display values 
		/// when the user selects different tests from the Test Description drop down.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void cboTestsDescription_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			try
			{ 
				// In add mode the list is disabled; a change from rebinding loads no test.
				if ( cboTestsDescription.SelectedIndex != -1 && !TALaunch.blnAddTest)
				{
					blnSelectedIndexChanged = true;
					bIsSavedPM = false;
					// Set from the list text first, then overwritten below by the stored
					// description of the same row.
					txtDescription.Text = cboTestsDescription.Text;

					// The list position is used directly as the dtTemporaryPM row index.
					intTestNumber = cboTestsDescription.SelectedIndex;		

					if (TALaunch.dtTemporaryPM.Rows[intTestNumber][(int)DataCol_TempPM.Status].ToString() == string.Empty)
					{
						cboStatus.SelectedIndex = -1;
					}
					else
					{
						cboStatus.Text = TALaunch.dtTemporaryPM.Rows[intTestNumber][(int)DataCol_TempPM.Status].ToString();
					}

					txtDescription.Text = TALaunch.dtTemporaryPM.Rows[intTestNumber][(int)DataCol_TempPM.Description].ToString();
					txtComments.Text = TALaunch.dtTemporaryPM.Rows[intTestNumber][(int)DataCol_TempPM.Comments].ToString();
					txtRepairrecommendation.Text = TALaunch.dtTemporaryPM.Rows[intTestNumber][(int)DataCol_TempPM.Repairrecommendation].ToString();

					// Linear scan on trimmed descriptions: if several rows match, the last one
					// wins; if none match, intId keeps its previous value.
					for (int intCtr = 0; intCtr < TALaunch.dtTestsData.Rows.Count; intCtr++)
					{
						if (cboTestsDescription.Text.Trim() == TALaunch.dtTestsData.Rows[intCtr][(int)COL_TESTS.Description].ToString().Trim())
						{
							intId = Convert.ToInt32(TALaunch.dtTestsData.Rows[intCtr]["Id"]);
						}
					}
					cmdSave.Enabled = true;
					// Both tip labels are cleared first, because ShowTechTip only writes them for
					// the cases it handles.
					rtbTechTip.Text = string.Empty;
					rtbTechTipDescription.Text = string.Empty;
					ShowTechTip();
				}
			}
			catch(Exception ex)
			{
				ExceptionWriter.WriteToLog(2006, 3006, string.Empty,ex.Message);
			}
		}


		/// <summary>
		/// Event handler for Save button in the EditTestPM screen
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void cmdSave_Click(object sender, System.EventArgs e)
		{
			try
			{
				// Set before saving so that tapping the test list right after a save does not
				// raise the save prompt.
				bIsSaveButtonClicked = true;
				SavePMSystemTestData(); 				
			}
			catch (Exception ex)
			{
				ExceptionWriter.WriteToLog(2006, 3006, string.Empty,ex.Message);
			}
			// Placed after the try/catch, so the form counts as saved whether or not the save
			// succeeded.
			bIsSavedPM = true;
		}


		/// <summary>
		/// Event handler for inputpanel.(Used for sizing the EditTestsPM screen)
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void ipnlPM_EnabledChanged(object sender, System.EventArgs e)
		{
			// With the input panel up, the tab control and form shrink by its height, pnlPM moves
			// up and the scrollbar appears so the hidden fields can be reached.
			if (this.ipnlPM.Enabled == true)
			{
				this.tabControl2.Height = this.tabControl2.Bounds.Height - this.ipnlPM.Bounds.Height;
				this.Height = this.Bounds.Height - this.ipnlPM.Bounds.Height;
				
				this.pnlPM.Top = - this.ipnlPM.Bounds.Height;
				this.vsbPM.Visible = true;
				this.vsbPM.Height = this.Bounds.Height - (this.ipnlPM.Bounds.Height +this.pnlEditTest.Bounds.Height + this.cboTestsDescription.Bounds.Height);	
				// Setting Value raises ValueChanged; with Maximum 91 and the 21-pixel header and
				// list heights from the designer, pnlPM.Top becomes -91 + 42 = -49.
				this.vsbPM.Value =  this.vsbPM.Maximum;
				this.vsbPM.Top = cboStatus.Bounds.Height + this.pnlEditTest.Bounds.Height;
			}
			else
			{
				// Restores the designer height of the tab control; Value set to Minimum (0) puts
				// pnlPM.Top at 0 + 42 = 42.
				this.tabControl2.Height = 272;
				this.Height = this.Height + ipnlPM.Bounds.Height;
				this.vsbPM.Value =  this.vsbPM.Minimum;
				this.vsbPM.Visible = false;
			}
		}


		/// <summary>
		/// Event handler for Scroll bar.(Used for sizing the EditTestsPM screen)
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void vsbPM_ValueChanged(object sender, System.EventArgs e)
		{
			// Scrolling moves the panel up by the scroll value below the 42 pixels used by the
			// header and list, e.g. Value 30 gives Top 12.
			this.pnlPM.Top = - this.vsbPM.Value + (this.pnlEditTest.Height + this.cboTestsDescription.Height);
			// Keeps the header and test list in front so the panel slides under them while
			// scrolled.
			this.cboTestsDescription.BringToFront();
			this.pnlEditTest.BringToFront();
			this.Refresh();
		}


		/// <summary>
		/// This function prompts the user to save the current values, if user makes any changes.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void EditTestPM_Closed(object sender, System.EventArgs e)
		{
			try
			{ 
				// Prompts through the language message box; Yes saves, and either answer marks the
				// form saved so the prompt does not repeat.
				if (!bIsSavedPM)
				{
                    System.Windows.Forms.DialogResult msgResult = oTALanguage.ShowMessage("TA:TA-023", System.Windows.Forms.MessageBoxButtons.YesNo);
					if ( msgResult == System.Windows.Forms.DialogResult.Yes)
					{ 
						SavePMSystemTestData();
					}
					bIsSavedPM = true;
				}
				// The new row is appended only in add mode and only after a save, since
				// TALaunch.blnClosed is cleared only by SavePMSystemTestData.
				if ((TALaunch.blnAddTest) && (!TALaunch.blnClosed))
				{
					AddPMTest();
				}
				// Resets the shared add-mode flag so the next opening of the form starts in edit
				// mode.
				TALaunch.blnAddTest = false;
                cboTestsDescription.Enabled = true;
            }
			catch(Exception ex)
			{
                ExceptionWriter.WriteToLog(2006, 3006, string.Empty, ex.Message);
			}
		}

	
		/// <summary>
		/// This function populates Tests Description combo
		/// </summary>
		public void PopulateTestsDescriptionCombo()
		{
			try
			{  
				// DisplayMember is set before DataSource so the list shows the description column
				// as soon as it is bound.
				cboTestsDescription.DisplayMember = "description";
				cboTestsDescription.DataSource = TALaunch.dtTestsData;
			}
			catch(Exception ex)
			{
				ExceptionWriter.WriteToLog(2006, 
					3006, 
					string.Empty,ex.Message);
			}
		}


		/// <summary>
		/// This function adds new test
		/// </summary>
		public void AddPMTest()
		{
			try
			{ 
				// Built from the current control values; the Id comes from intIdValue, which
				// UpdateCommonDataset set on the first save in add mode.
				DataRow newDataRow = TALaunch.dtTemporaryPM.NewRow();
				newDataRow[(int)DataCol_TempPM.Status] = cboStatus.Text ;
				strStatusComboForNewRow = newDataRow[(int)DataCol_TempPM.Status].ToString();

				newDataRow[(int)DataCol_TempPM.Description] = txtDescription.Text ;
				strDescriptionForNewRow = newDataRow[(int)DataCol_TempPM.Description].ToString();

				newDataRow[(int)DataCol_TempPM.Comments] = txtComments.Text ;
				strCommentsForNewRow = newDataRow[(int)DataCol_TempPM.Comments].ToString();

				newDataRow[(int)DataCol_TempPM.Repairrecommendation] = txtRepairrecommendation.Text ;
				strRepairrecommendationForNewRow = newDataRow[(int)DataCol_TempPM.Repairrecommendation].ToString();
				newDataRow[(int)DataCol_TempPM.Id] = intIdValue;
				TALaunch.dtTemporaryPM.Rows.Add(newDataRow);

				// Commits every table in dsTemporary, not only dtTemporaryPM.
				TALaunch.dsTemporary.AcceptChanges();
			}
			catch (Exception ex)
			{
				ExceptionWriter.WriteToLog(2006, 
					3006, 
					string.Empty, ex.Message);
			}
		}

	
		/// <summary>
		/// This function updates the PM test data in the common dataset.
		/// </summary>
		public void UpdateCommonDataset()
		{
			try
			{  
				int count = TACommon.dsTA.Tables["test"].Rows.Count;
				// In add mode only the first save inserts a row. Later saves go to the update
				// branch, which looks the row up by the id just assigned in add mode and by intId
				// otherwise.
				if (TALaunch.blnAddTest && (intNumberOfUpdates == 0))
				{
					DataRow thermotestrow = TACommon.dsTA.Tables["test"].NewRow();
					thermotestrow["status"] = cboStatus.Text;
					thermotestrow["description"] = txtDescription.Text;
					thermotestrow["comments"] = txtComments.Text;
					thermotestrow["repairrecommendation"] = txtRepairrecommendation.Text;
					// The new test_Id is the row count plus one; e.g. a table of 12 rows gives
					// test_Id 13.
					thermotestrow["test_Id"] = ++count;
					intIdValue = Convert.ToInt32(thermotestrow["test_Id"]);
					thermotestrow["System_Id"] = TALaunch.intSystemID;
					TACommon.dsTA.Tables["test"].Rows.Add(thermotestrow);
					TACommon.dsTA.Tables["test"].AcceptChanges();
					intNumberOfUpdates ++;
				}
				else
				{
					// Builds a filter such as "test_Id=13"; when no row matches, foundRows[0]
					// throws and the catch logs the error.
					DataRow[] foundRows = TACommon.dsTA.Tables["test"].Select("test_Id=" + (TALaunch.blnAddTest ? intIdValue : intId));
					DataRow thermotestrow = foundRows[0];
					thermotestrow["status"] = cboStatus.Text;
					thermotestrow["description"] = txtDescription.Text;
					thermotestrow["comments"] = txtComments.Text;
					thermotestrow["repairrecommendation"] = txtRepairrecommendation.Text;
					thermotestrow.AcceptChanges();

					TACommon.dsTA.Tables["test"].AcceptChanges();
					// Also commits TAInspection.dtTests after the "test" table.
					TAInspection.dtTests.AcceptChanges();
				}

			}
            catch (Exception ex)
            {
                ExceptionWriter.WriteToLog(2006,
                    3006, "UpdateCommonDataset", ex.Message);
            }
        }


		/// <summary>
		/// This function reads caption and messages for various EditTestPM labels and controls 
		/// and writes to them.
		/// </summary>
		public void PaintScreenControlsEditTests()
		{
			try
			{
                // Each caption is looked up by key through TALanguage, so label text follows the
                // loaded language.
                lblEditTest.Text = oTALanguage.RetrieveCaption("TA:TA-015");
                lblStatus.Text = oTALanguage.RetrieveCaption("TA:TA-016");
                lblDescription.Text = oTALanguage.RetrieveCaption("TA:TA-017");
                lblComments.Text = oTALanguage.RetrieveCaption("TA:TA-018");
                lblRepairrecommendation.Text = oTALanguage.RetrieveCaption("TA:TA-019");
                cmdSave.Text = oTALanguage.RetrieveCaption("TA:TA-020");
            }

            catch (Exception ex)
            {
                ExceptionWriter.WriteToLog(2006, 3006, "UpdateCommonDataset", ex.Message);
			}
		}

		/// <summary>
		/// Fills the Tech Tip tab for the test at intTestNumber, showing the para text and, when it
		/// contains a parts section, a parts grid.
		/// </summary>
		public void ShowTechTip()
		{
			try
			{
				// Skips add mode and any intTestNumber beyond the dtTestsData rows.
				if (intTestNumber < TALaunch.dtTestsData.Rows.Count && (!TALaunch.blnAddTest))
				{
					DataSet dsTemp = new DataSet();
					// dsTemp refers to TACommon.dsTA; the DataSet created above is replaced.
					dsTemp = TACommon.dsTA;
					strPara = string.Empty;
					strSISSearchCriteria = string.Empty;
					strSISSearchManual = string.Empty;

                    // A test with a null Id gets no tip.
                    if (!Convert.IsDBNull(TALaunch.dtTestsData.Rows[intTestNumber]["Id"]))
					{
						// The techtip row is chosen by position, using the test Id as the row
						// index; an Id past the last row throws IndexOutOfRangeException, handled
						// below by clearing the labels.
						if ((dsTemp.Tables["techtip"].Rows[Convert.ToInt32(TALaunch.dtTestsData.Rows[intTestNumber]["Id"])]["para"]).ToString().Trim() == string.Empty)
						{
							strPara = string.Empty;
						}
						else
						{
							strPara = (dsTemp.Tables["techtip"].Rows[Convert.ToInt32(TALaunch.dtTestsData.Rows[intTestNumber]["Id"])]["para"]).ToString().Trim();
						}
						if ((dsTemp.Tables["techtip"].Rows[Convert.ToInt32(TALaunch.dtTestsData.Rows[intTestNumber]["Id"])]["sissearchcriteria"]).ToString().Trim() == string.Empty)
						{
							strSISSearchCriteria = string.Empty;
						}
						else
						{
							strSISSearchCriteria = (dsTemp.Tables["techtip"].Rows[Convert.ToInt32(TALaunch.dtTestsData.Rows[intTestNumber]["Id"])]["sissearchcriteria"]).ToString().Trim();
						}
						if ((dsTemp.Tables["techtip"].Rows[Convert.ToInt32(TALaunch.dtTestsData.Rows[intTestNumber]["Id"])]["sissearchmanual"]).ToString().Trim() == string.Empty)
						{
							strSISSearchManual = string.Empty;
						}
						else
						{
							strSISSearchManual = (dsTemp.Tables["techtip"].Rows[Convert.ToInt32(TALaunch.dtTestsData.Rows[intTestNumber]["Id"])]["sissearchmanual"]).ToString().Trim();
						}

						string intemptech = string.Empty;
						rtbTechTip.Text = string.Empty;
                        rtbTechTipDescription.Text = string.Empty;
                        // The tip is only shown for the stiffness-check inspection and only when
                        // para is not empty.
                        if (TALaunch.intInspectionId == (int)InspectionId.StiffnessCheck && strPara.Trim() != string.Empty)
                        {
                            intemptech = oTALanguage.RetrieveCaption("TA:TA-036").ToString();
							rtbTechTip.Text = intemptech.Trim();
							int intIndex = strPara.IndexOf(TACommon.strPrefixPartNo); //Check the index of TACommon.strPrefixPartNo
							// When the part-number prefix is missing (-1) or at position 0, the
							// whole para is shown as text with tabs turned into line breaks and
							// the grid is hidden.
							if (intIndex <= 0)
							{
								this.rtbTechTipDescription.Text = strPara.Replace('\t', '\n');
								this.dgParts.Visible = false;
							}
							else
							{
								DataTable dt = new DataTable();
								dt.Columns.Add("Part No");
								dt.Columns.Add("Part Qty");
								dt.Columns.Add("Part Desc");
								dt.Columns.Add("Additional Notes");
								this.dgParts.Visible = true;
								dt.Rows.Clear();
								// Text before the prefix is the description; e.g. a prefix at
								// index 40 shows the first 40 characters.
								this.rtbTechTipDescription.Text = strPara.Substring(0,intIndex).Replace('\t', '\n');

								// The rest has the four prefix markers removed, then is split into
								// lines and each line into cells that fill the grid columns in
								// order.
								strPara = strPara.Substring(intIndex);
								strPara = strPara.Replace(TACommon.strPrefixPartNo,"");		
								strPara = strPara.Replace(TACommon.strPrefixPartQty,"");
								strPara = strPara.Replace(TACommon.strPrefixPartDesc,"");
								strPara = strPara.Replace(TACommon.strPrefixPartNotes,"");
								string[] strArry1  = strPara.Split(TACommon.strNewLine);
								string[] strArry2;
								if (strArry1.Length > 0) 
								{ 
									for (int intIndex1 = 0; intIndex1 < strArry1.Length; intIndex1++) 
									{ 
										string s1 = strArry1[intIndex1];
										strArry2 = s1.Split(TACommon.strSplitChar); 
										if (strArry2.Length > 0) 
										{
											// A line with fewer than four fields leaves the later
											// columns null, which the grid shows as empty through
											// NullText.
											dt.Rows.Add(strArry2);
										}
									} 
								}
								// The table style is set before binding so the grid uses these
								// column widths and headers.
								AddGridStyles();
								dgParts.DataSource = dt;
							}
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
			catch (Exception ex)
			{
				ExceptionWriter.WriteToLog(2006, 
					3006, 
					"ShowTechTip", ex.Message);
			}
		}


		/// <summary>
		/// This function prompts the user to save, if the changes are not saved and the 
		/// user changes the test description combox item.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void cboTestsDescription_GotFocus(object sender, System.EventArgs e)
		{
			// Prompts when there are unsaved edits, unless Save was just clicked; focusing the
			// list is the step before switching tests.
			if ((!bIsSavedPM) && (!bIsSaveButtonClicked) )
			{
                System.Windows.Forms.DialogResult msgResult = oTALanguage.ShowMessage("TA:TA-023", System.Windows.Forms.MessageBoxButtons.YesNo);
                if ( msgResult == System.Windows.Forms.DialogResult.Yes)
				{ 
					SavePMSystemTestData();
				}
				bIsSavedPM = true;
			}
			// Cleared on every focus so a later focus with unsaved edits will prompt again.
			bIsSaveButtonClicked = false;
		}

		private void textBox1_TextChanged(object sender, System.EventArgs e)
		{		
		}

		private void tabControl2_SelectedIndexChanged(object sender, System.EventArgs e)
		{	
		}

		/// <summary>
		/// Event handler for the GotFocus event of the panel
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void pnlPM_GotFocus(object sender, System.EventArgs e)
		{	
		}

		#endregion EditTestsPM Event Handlers

		#region Add Grid Styles
		/// <summary>
		/// Column widths 45, 55, 150 and 200 add to 450 pixels, wider than the 232-pixel grid, so
		/// the grid scrolls sideways.
		/// </summary>
		private void AddGridStyles()
		{
			DataGridTableStyle ts1 = new DataGridTableStyle();
						
			DataGridTextBoxColumn ts1_col1 = new DataGridTextBoxColumn();
			ts1_col1.MappingName = "Part No";
			ts1_col1.HeaderText = "Part No";
			ts1_col1.NullText = string.Empty;
			ts1_col1.Width = 45;
			ts1.GridColumnStyles.Add(ts1_col1);

			DataGridTextBoxColumn ts1_col2 = new DataGridTextBoxColumn();
			ts1_col2.MappingName = "Part Qty";
			ts1_col2.HeaderText = "Part Qty";
			ts1_col2.NullText = string.Empty;
			ts1_col2.Width = 55;
			ts1.GridColumnStyles.Add(ts1_col2);

			DataGridTextBoxColumn ts1_col3 = new DataGridTextBoxColumn();
			ts1_col3.MappingName = "Part Desc";
			ts1_col3.HeaderText = "Part Desc";
			ts1_col3.NullText = "";
			ts1_col3.Width = 150;
			ts1.GridColumnStyles.Add(ts1_col3);

			DataGridTextBoxColumn ts1_col4 = new DataGridTextBoxColumn();
			ts1_col4.MappingName = "Additional Notes";
			ts1_col4.HeaderText ="Additional Notes";
			ts1_col4.NullText = "";
			ts1_col4.Width = 200;
			ts1.GridColumnStyles.Add(ts1_col4);

			dgParts.TableStyles.Clear();
			dgParts.TableStyles.Add(ts1);
		}
		#endregion

	}
}
