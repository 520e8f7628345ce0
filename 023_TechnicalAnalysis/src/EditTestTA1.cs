using System;
using System.Drawing;
using System.Windows.Forms;
using System.Data;
using Microsoft.WindowsCE.Forms;

namespace TechnicalAnalysis
{
    /// <summary>
    /// Used to display the information of the body for the test.
    /// </summary>
    public class EditTestTA1 : System.Windows.Forms.Form
    {
        // Construct the Screen objects
        private Microsoft.WindowsCE.Forms.InputPanel ipnlTA1;
        private System.Windows.Forms.MainMenu mainMenu1;
        private System.Windows.Forms.ComboBox cboTestsDescription;
        public System.Windows.Forms.ComboBox cboStatus;
        private System.Windows.Forms.Button cmdSave;
        private System.Windows.Forms.Label lblRepairrecommendation;
        private System.Windows.Forms.Label lblComments;
        private System.Windows.Forms.Label lblDescription;
        private System.Windows.Forms.Label lblStatus;
        private System.Windows.Forms.Label lblEditTest;
        private System.Windows.Forms.Panel pnlTA1;
        private System.Windows.Forms.Panel pnlTechTip;
        private System.Windows.Forms.Panel pnlEditTest;
        private System.Windows.Forms.Label rtbTechTipDescription;
        private System.Windows.Forms.Label rtbTechTip;
        public System.Windows.Forms.TextBox txtRepairrecommendation;
        public System.Windows.Forms.TextBox txtComments;
        public System.Windows.Forms.TextBox txtDescription;
        private System.Windows.Forms.VScrollBar vsbTA1;

        public static string strStatusCombo;
        public static string strDescription;
        public static string strComments;
        public static string strRepairrecommendation;
        public static string strStatusComboForNewRow;
        public static string strDescriptionForNewRow;
        public static string strCommentsForNewRow;
        public static string strRepairrecommendationForNewRow;
        public int intId;
        public int intSelectedIndexRefresh;
        public static int intIdValue;
        public static int intTestNumber;
        public string strTechtip;
        public string strPara;
        public string strSISSearchCriteria;
        public string strSISSearchManual;
        public bool blnSelectedIndexChanged = false;
        public int intNumberOfUpdates = 0;
        public bool bIsSavedTA1 = false; /// To check whether the database is saved or not after an update
        public bool bIsSaveButtonClicked = false;
        private TALanguage oTALanguage = new TALanguage();


        #region constructor and destructor
        /// <summary>
        /// Constructor. Initializes the Screen
        /// </summary>
        public EditTestTA1()
        {
            InitializeComponent();

        }
        ///<summary>
        ///To Dispose the memory occupied by the screen after closing the screen
        ///</summary>
        protected override void Dispose(bool disposing)
        {
            base.Dispose(disposing);
        }
        #endregion

        #region windows code
        /// <summary>
        /// Method to Initlaize the items in the Screen
        /// </summary>
        private void InitializeComponent()
        {
            this.cboTestsDescription = new System.Windows.Forms.ComboBox();
            this.pnlEditTest = new System.Windows.Forms.Panel();
            this.lblEditTest = new System.Windows.Forms.Label();
            this.mainMenu1 = new System.Windows.Forms.MainMenu();
            this.ipnlTA1 = new Microsoft.WindowsCE.Forms.InputPanel();
            this.pnlTA1 = new System.Windows.Forms.Panel();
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
            this.vsbTA1 = new System.Windows.Forms.VScrollBar();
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
            this.ipnlTA1.EnabledChanged += new System.EventHandler(this.ipnlTA1_EnabledChanged);
            this.pnlTA1.BackColor = System.Drawing.Color.Beige;
            this.pnlTA1.Controls.Add(this.lblStatus);
            this.pnlTA1.Controls.Add(this.cboStatus);
            this.pnlTA1.Controls.Add(this.lblDescription);
            this.pnlTA1.Controls.Add(this.txtDescription);
            this.pnlTA1.Controls.Add(this.lblComments);
            this.pnlTA1.Controls.Add(this.txtComments);
            this.pnlTA1.Controls.Add(this.lblRepairrecommendation);
            this.pnlTA1.Controls.Add(this.txtRepairrecommendation);
            this.pnlTA1.Controls.Add(this.cmdSave);
            this.pnlTA1.Controls.Add(this.pnlTechTip);
            this.pnlTA1.Location = new System.Drawing.Point(0, 41);
            this.pnlTA1.Size = new System.Drawing.Size(243, 224);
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
            this.vsbTA1.Location = new System.Drawing.Point(226, 34);
            this.vsbTA1.Maximum = 91;
            this.vsbTA1.Size = new System.Drawing.Size(14, 209);
            this.vsbTA1.Visible = false;
            this.vsbTA1.ValueChanged += new System.EventHandler(this.vsbTA1_ValueChanged);
            this.ClientSize = new System.Drawing.Size(242, 264);
            this.Controls.Add(this.cboTestsDescription);
            this.Controls.Add(this.vsbTA1);
            this.Controls.Add(this.pnlTA1);
            this.Controls.Add(this.pnlEditTest);
            this.Menu = this.mainMenu1;
            this.Text = "Technical Analysis";
            this.Load += new System.EventHandler(this.EditTestTA1_Load);
            this.Closed += new System.EventHandler(this.EditTestTA1_Closed);
        }
        #endregion
        /// <summary>
        /// used to show data in screen.
        /// </summary>
        private void EditTestTA1_Load(object sender, System.EventArgs e)
        {
           
            try
            {
                // These fixed status items are not translated, unlike the labels painted below.
                cboStatus.Items.Add("Action");
                cboStatus.Items.Add("Monitor");
                cboStatus.Items.Add("Normal");
                cboStatus.Items.Add("Resolved");
                cboStatus.Items.Add("Blank");
                cmdSave.Enabled = true;
                // This is reset so EditTestTA1_Closed adds a new test only after a save made
                // during this session.
                TALaunch.blnClosed = true;
                bIsSaveButtonClicked = false;
                // Painting the controls on the screen based on the language selected
                PaintScreenControlsEditTests();
                PopulateTestsDescriptionCombo();
                // In the case of adding a new Test.
                if (TALaunch.blnAddTest)
                {


                    // In add mode the test list is disabled and all fields start empty.
                    // EditTestTA1_Closed enables the list again.
                    cboTestsDescription.SelectedIndex = -1;
                    cboTestsDescription.Enabled = false;
                    cboStatus.SelectedIndex = -1;
                    txtDescription.Text = (string.Empty);
                    txtComments.Text = (string.Empty);
                    txtRepairrecommendation.Text = (string.Empty);
                }

                else
                {
                    cboTestsDescription.Text = TALaunch.strDescriptionValueForTA1TestsEdit;
                    // An empty stored status leaves no item selected instead of setting Text to an
                    // empty string.
                    if (TALaunch.strStatusValueForTA1TestsEdit == string.Empty)
                    {
                        cboStatus.SelectedIndex = -1;
                    }
                    else
                    {
                        cboStatus.Text = TALaunch.strStatusValueForTA1TestsEdit;
                    }
                    txtDescription.Text = TALaunch.strDescriptionValueForTA1TestsEdit;
                    txtComments.Text = TALaunch.strCommentsValueForTA1TestsEdit;
                    txtRepairrecommendation.Text = TALaunch.strRepairrecommendationValueForTA1TestsEdit;
                }
                // Method to Show the techtip data for a selected item in the test drop down.
                ShowTechTip();
                // If the keyboard is already open at load, EnabledChanged will not fire, so the
                // handler is called directly to shrink the window and show the scroll bar.
                if (ipnlTA1.Enabled)
                {
                    EventArgs e1 = new EventArgs();
                    ipnlTA1_EnabledChanged(this, e1);
                }
            }
            catch (Exception exp)
            {
                ExceptionWriter.WriteToLog(2001, 3003, string.Empty, exp.Message);
            }
        }
        /// <summary>
        /// To set the status if the user changes it in the combo box
        /// </summary>
        private void cboStatus_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            try
            {
                // A SelectedIndex of -1 is ignored, so clearing the status from code does not mark
                // the screen unsaved.
                if (cboStatus.SelectedIndex != -1)
                {
                    strStatusCombo = cboStatus.SelectedItem.ToString();
                    bIsSavedTA1 = false;
                    cmdSave.Enabled = true;
                    bIsSaveButtonClicked = false;
                }
            }
            catch (Exception exp)
            {
                ExceptionWriter.WriteToLog(2001, 3006, string.Empty, exp.Message);
            }
        }
        /// <summary>
        /// Used to set the value(if the user changes it in the description) of the text box to the test description
        /// </summary>
        private void txtDescription_TextChanged(object sender, System.EventArgs e)
        {
            try
            {
                strDescription = txtDescription.Text;
                bIsSavedTA1 = false;
                cmdSave.Enabled = true;
                bIsSaveButtonClicked = false;
            }
            catch (Exception exp)
            {
                ExceptionWriter.WriteToLog(2001, 3006, string.Empty, exp.Message);
            }
        }
        /// <summary>
        /// To set the value(if the user changes it in the comments) of the text box to the test comments
        /// </summary>
        private void txtComments_TextChanged(object sender, System.EventArgs e)
        {
            try
            {
                strComments = txtComments.Text;
                bIsSavedTA1 = false;
                cmdSave.Enabled = true;
                bIsSaveButtonClicked = false;
            }
            catch (Exception exp)
            {
                ExceptionWriter.WriteToLog(2001, 3006, string.Empty, exp.Message);
            }
        }
        /// <summary>
        /// To set the value(if the user changes it) of the text box to the test repair recommendation
        /// </summary>
        private void txtRepairrecommendation_TextChanged(object sender, System.EventArgs e)
        {
            try
            {
                strRepairrecommendation = txtRepairrecommendation.Text;
                bIsSavedTA1 = false;
                cmdSave.Enabled = true;
                bIsSaveButtonClicked = false;
            }
            catch (Exception exp)
            {
                ExceptionWriter.WriteToLog(2001, 3006, string.Empty, exp.Message);
            }
        }
        /// <summary>
        /// To write the data from the updated test drop down and its corresponding data as in status description comments and repair recommendations into the local dataset.
        /// </summary>
        private void SaveTA1SystemTestData()
        {
            
            try
            {
                // Cursor while Saving the Data
                Cursor.Current = Cursors.WaitCursor;
                // Columns are addressed by position: 0 status, 1 description, 2 comments, 3 repair
                // recommendation. intTestNumber is static, so it holds the index last chosen in
                // any instance of this form.
                if (!TALaunch.blnAddTest)
                {
                TALaunch.dtTemporaryTA1.Rows[intTestNumber][0] = cboStatus.Text;    // To save the status to local dataset.
                // The description comes from the static strDescription, which
                // txtDescription_TextChanged keeps in step with the text box. The other columns
                // read their controls directly.
                TALaunch.dtTemporaryTA1.Rows[intTestNumber][1] = strDescription;    // To save the description to local dataset.
                TALaunch.dtTemporaryTA1.Rows[intTestNumber][2] = txtComments.Text;  // To save the comments to local dataset.
                TALaunch.dtTemporaryTA1.Rows[intTestNumber][3] = txtRepairrecommendation.Text; // To save the repair recommendation to local dataset.
                }
               
                TALaunch.dtTemporaryTA1.AcceptChanges();
                // update the global test dataset with the updated values
                UpdateCommonDataset();

                // So that the value will not change again.
                intSelectedIndexRefresh = cboTestsDescription.SelectedIndex;
                // Rebinding the DataSource resets the selection, so the index is saved first and
                // put back afterwards. Setting SelectedIndex raises SelectedIndexChanged, which
                // reloads the fields from dtTemporaryTA1.
                cboTestsDescription.DataSource = TALaunch.dtTemporaryTA1;
                cboTestsDescription.DisplayMember = "description";
                cboTestsDescription.SelectedIndex = intSelectedIndexRefresh;
                // A false value tells EditTestTA1_Closed that at least one save happened. Only
                // then is a new test row added in add mode.
                TALaunch.blnClosed = false;
            }
            catch (Exception exp)
            {
                ExceptionWriter.WriteToLog(2001, 3006, string.Empty, exp.Message);
            }
            // These lines run after the try/catch, so the cursor is restored and Save is disabled
            // whether or not the save threw.
            Cursor.Current = Cursors.Default;
            cmdSave.Enabled = false;
        }

        /// <summary>
        /// This function is fired whenever we select a new test on the combo test description
        /// on selection of the combo test description we are asking for the other data of the description.
        /// </summary>
        private void cboTestsDescription_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            try
            {
                // In add mode the list is disabled; a change from rebinding loads no test.
                if (cboTestsDescription.SelectedIndex != -1 && !TALaunch.blnAddTest)
                {
                    blnSelectedIndexChanged = true;
                    bIsSavedTA1 = false; 
                    txtDescription.Text = cboTestsDescription.Text;
                    intTestNumber = cboTestsDescription.SelectedIndex;
                    // As at load, an empty status maps to no selection. Any other value must match
                    // one of the status items to select it.
                    if (TALaunch.dtTemporaryTA1.Rows[intTestNumber][0].ToString() == string.Empty)
                    {
                        cboStatus.SelectedIndex = -1;
                    }
                    else
                    {
                        cboStatus.Text = TALaunch.dtTemporaryTA1.Rows[intTestNumber][0].ToString();
                    }
                    
                    txtDescription.Text = TALaunch.dtTemporaryTA1.Rows[intTestNumber][1].ToString();
                    txtComments.Text = TALaunch.dtTemporaryTA1.Rows[intTestNumber][2].ToString();
                    txtRepairrecommendation.Text = TALaunch.dtTemporaryTA1.Rows[intTestNumber][3].ToString();
                    // The loop does not stop at the first match. When descriptions repeat, the Id
                    // of the last matching row wins. The match trims both sides.
                    for (int k = 0; k < TALaunch.dtTestsData.Rows.Count; k++)
                    {
                        if (cboTestsDescription.Text.Trim() == TALaunch.dtTestsData.Rows[k][1].ToString().Trim())
                        {
                            intId = System.Convert.ToInt32(TALaunch.dtTestsData.Rows[k]["Id"]);
                        }
                    }
                    cmdSave.Enabled = true;
                    rtbTechTip.Text = string.Empty;
                    rtbTechTipDescription.Text = (string.Empty);
                    // Method to Show the techtip data for a selected item in the test drop down.
                    ShowTechTip();
                }
            }
            catch (Exception exp)
            {
                ExceptionWriter.WriteToLog(2001, 3006, string.Empty, exp.Message);
            }
        }
        /// <summary>
        /// To save the updated or added data into a local dataset
        /// </summary>
        private void cmdSave_Click(object sender, System.EventArgs e)
        {
            try
            {
                // To write the data from the updated test drop down and its corresponding
                // data as in status description comments and repair recommendations into the local dataset.
                bIsSaveButtonClicked = true;
                SaveTA1SystemTestData();

            }
            catch (Exception exp)
            {
                ExceptionWriter.WriteToLog(2001, 3006, string.Empty, exp.Message);
            }
            // This runs after the catch, so the screen counts as saved even when
            // SaveTA1SystemTestData logged an exception.
            bIsSavedTA1 = true;
        }
        /// <summary>
        /// When the keyboard is opened/hidden and we need to open/hide the scroll bar accordingly
        /// </summary>
        private void ipnlTA1_EnabledChanged(object sender, System.EventArgs e)
        {
            if (ipnlTA1.Enabled)
            {
                //Accommodating for window for keypad
                Height = Bounds.Height - ipnlTA1.Bounds.Height;

                //Show scroll bar to see controls hidden off-window by shifting
                //window upwards
                pnlTA1.Top = -ipnlTA1.Bounds.Height;

                //Set scrollbar
                vsbTA1.Visible = true;
                vsbTA1.Height = Bounds.Height - (ipnlTA1.Bounds.Height +
                   pnlEditTest.Bounds.Height + cboTestsDescription.Bounds.Height);
                // The scroll bar starts at Maximum (91). ValueChanged then sets the panel top to
                // -91 plus the header and combo heights, which brings the lower controls and the
                // Save button into view.
                vsbTA1.Value = vsbTA1.Maximum;
               // The scroll bar sits below the header strip and the status combo, which holds the
               // same height as the test list.
               vsbTA1.Top =cboStatus.Bounds.Height+pnlEditTest.Bounds.Height;
            }
            else
            {
                //Restore old window size with keypad shown
                Height = Height + ipnlTA1.Bounds.Height;
                //Restore scroll back and hide it
                vsbTA1.Value = vsbTA1.Minimum;
                vsbTA1.Visible = false;
            }
        }
        /// <summary>
        /// keeping the scroll bar to the lower position
        /// </summary>
        private void vsbTA1_ValueChanged(object sender, System.EventArgs e)
        {
            // The Panel containing the test details need to shift in the range of VScrollbar movement

            pnlTA1.Top = (-vsbTA1.Value + (pnlEditTest.Height + cboTestsDescription.Height));
            // The panel can slide up under the header strip and test list, so those are brought
            // back to the front after every move.
            cboTestsDescription.BringToFront();
            pnlEditTest.BringToFront();
            Refresh();
        }
        /// <summary>
        /// To check if the screen has been saved or not and if not prompt for a save message prior to the screen closing so that
        /// to avoid losing out the modified data on closing the screen.
        /// </summary>
        private void EditTestTA1_Closed(object sender, System.EventArgs e)
        {
            try
            {
                // The same question is asked when the form closes. Answering No discards the edits
                // from this screen.
                if (!bIsSavedTA1)
                {
                    DialogResult res = oTALanguage.ShowMessage("TA:TA-023", System.Windows.Forms.MessageBoxButtons.YesNo);
                    if (res == DialogResult.Yes)
                    {
                        SaveTA1SystemTestData();
                    }
                    bIsSavedTA1 = true;
                }

                // Value a new row is added for a new test added, else it is not required.
                if ((TALaunch.blnAddTest && TALaunch.blnClosed != true))
                {
                    AddTA1Test();
                }

                // Default setting of blnAddTest
                TALaunch.blnAddTest = false;
                cboTestsDescription.Enabled = true;
            }
            catch (Exception exp)
            {
                ExceptionWriter.WriteToLog(2001, 3006, string.Empty, exp.Message);
            }
        }
        /// <summary>
        /// To fill the test description combo box
        /// </summary>
        public void PopulateTestsDescriptionCombo()
        {
            try
            {
                this.cboTestsDescription.DisplayMember = "description";
                this.cboTestsDescription.DataSource = TALaunch.dtTestsData;
            }
            catch (Exception exp)
            {
                ExceptionWriter.WriteToLog(2001, 3006, string.Empty, exp.Message);
            }
        }
        /// <summary>
        /// This function is used to create a new test and store it in the local data set
        /// </summary>
        public void AddTA1Test()
        {
            try
            {
                // This is the temporary row and after the inspection is modified / completed / saved to disk, The data should be stored into the Global Dataset.

                DataRow dr = TALaunch.dtTemporaryTA1.NewRow();
                dr[0] = cboStatus.Text;
                // The new row's values are also kept in static fields, so they remain readable
                // after the form closes.
                strStatusComboForNewRow = dr[0].ToString();
                dr[1] = txtDescription.Text;
                strDescriptionForNewRow = dr[1].ToString();
                dr[2] = txtComments.Text;
                strCommentsForNewRow = dr[2].ToString();
                dr[3] = txtRepairrecommendation.Text;
                strRepairrecommendationForNewRow = dr[3].ToString();

                // This is to create a value for a new test added.
                dr[4] = intIdValue; // Getting intIdValue from UpdateCommonDataset();

                TALaunch.dtTemporaryTA1.Rows.Add(dr);
                // AcceptChanges marks the added row as unchanged in the temporary data set.
                TALaunch.dsTemporary.AcceptChanges();
            }
            catch (Exception exp)
            {
                ExceptionWriter.WriteToLog(2001, 3006, string.Empty, exp.Message);
            }
        }
        /// <summary>
        /// This function is used to update and add data to the common data set with respect to the changes made in the local dataset for TA1 Tests
        /// </summary>
        public void UpdateCommonDataset()
        {
            try
            {
                int intTestRecordCount;
                intTestRecordCount = TACommon.dsTA.Tables["test"].Rows.Count;
                // In add mode only the first save inserts a row, because intNumberOfUpdates counts
                // it. Later saves take the else branch and look up the row by intIdValue in add
                // mode and by intId otherwise.
                if (TALaunch.blnAddTest && intNumberOfUpdates == 0)
                {
                    // If a new test is added, the data should be directly stored in the data set rather than the temporary dataset.

                    DataRow dr = TACommon.dsTA.Tables["test"].NewRow();
                    dr["status"] = cboStatus.Text;
                    dr["description"] = txtDescription.Text;
                    dr["comments"] = txtComments.Text;
                    dr["repairrecommendation"] = txtRepairrecommendation.Text;
                    // The new id is the row count plus one. For example, 12 existing rows give
                    // test_Id 13. intIdValue keeps it for AddTA1Test, which writes it into column
                    // 4 of the temporary row.
                    dr["test_Id"] = intTestRecordCount + 1;
                    intIdValue = System.Convert.ToInt32(dr["test_Id"]);
                    dr["System_Id"] = TALaunch.intSystemID;
                    TACommon.dsTA.Tables["test"].Rows.Add(dr);
                    // Make the changes permanent in the data set.
                    TACommon.dsTA.Tables["test"].AcceptChanges();
                    intNumberOfUpdates++;
                }
                else
                {
                    // No new value is added, the data is modified
                    DataRow[] drFound = TACommon.dsTA.Tables["test"].Select("test_Id=" + (TALaunch.blnAddTest ? intIdValue : intId));
                    DataRow dr = drFound[0];
                    dr["status"] = cboStatus.Text;
                    dr["description"] = txtDescription.Text;
                    dr["comments"] = txtComments.Text;
                    dr["repairrecommendation"] = txtRepairrecommendation.Text;
                    dr.AcceptChanges();
                    TACommon.dsTA.Tables["test"].AcceptChanges();
                    // This commits the changes in TAInspection.dtTests as well, so every shared
                    // table reads as unchanged after the save.
                    TAInspection.dtTests.AcceptChanges(); 
                }
            }
            catch (Exception exp)
            {
                ExceptionWriter.WriteToLog(2001, 3006, "UpdateCommonDataset", exp.Message);
            }
        }
        /// <summary>
        /// To update the screen for the language selected by the user with respect to Caption value for that particular language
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
            catch (Exception exp)
            {
                ExceptionWriter.WriteToLog(2001, 3006, "UpdateCommonDataset", exp.Message);
            }
        }

        /// <summary>
        /// This function will open TechTip for opened inspection(No techtip is shown for new inspection)
        /// </summary>
        public void ShowTechTip()
        {
            // This checkes whether it is a new inspection or opened inspection
            try
            {
                // In add mode, or when intTestNumber is past the end of dtTestsData, no tip is
                // looked up.
                if (intTestNumber < TALaunch.dtTestsData.Rows.Count && !TALaunch.blnAddTest)
                {
                    DataSet myDataSet = new DataSet();
                    myDataSet = TACommon.dsTA;
                    strPara = string.Empty;
                    strSISSearchCriteria = string.Empty;
                    strSISSearchManual = string.Empty;
                    if (!Convert.IsDBNull(TALaunch.dtTestsData.Rows[intTestNumber]["Id"]))
                    {
                        // Using the Id of the Test Description, we will access the other values of the description as in techtip, Para and SISSearchManual from the Techtip table
                        if ((myDataSet.Tables["techtip"].Rows[Convert.ToInt32(TALaunch.dtTestsData.Rows[intTestNumber]["Id"])]["para"]).ToString().Trim() == string.Empty)
                        {
                            strPara = string.Empty;
                        }
                        else
                        {
                            strPara = (myDataSet.Tables["techtip"].Rows[Convert.ToInt32(TALaunch.dtTestsData.Rows[intTestNumber]["Id"])]["para"]).ToString().Trim();
                        }
                        if ((myDataSet.Tables["techtip"].Rows[Convert.ToInt32(TALaunch.dtTestsData.Rows[intTestNumber]["Id"])]["sissearchcriteria"]).ToString().Trim() == string.Empty)
                        {
                            strSISSearchCriteria = string.Empty;
                        }
                        else
                        {
                            strSISSearchCriteria = (myDataSet.Tables["techtip"].Rows[Convert.ToInt32(TALaunch.dtTestsData.Rows[intTestNumber]["Id"])]["sissearchcriteria"]).ToString().Trim();
                        }
                        if ((myDataSet.Tables["techtip"].Rows[Convert.ToInt32(TALaunch.dtTestsData.Rows[intTestNumber]["Id"])]["sissearchmanual"]).ToString().Trim() == string.Empty)
                        {
                            strSISSearchManual = string.Empty;
                        }

                        else
                        {
                            strSISSearchManual = (myDataSet.Tables["techtip"].Rows[Convert.ToInt32(TALaunch.dtTestsData.Rows[intTestNumber]["Id"])]["sissearchmanual"]).ToString().Trim();
                        }
                        string strTechTipCaption = string.Empty;
                        rtbTechTip.Text = string.Empty;
                        rtbTechTipDescription.Text = string.Empty;

                        // The below code will show the TechTip and Para contents
                        if (TALaunch.intInspectionId == 0 && strPara.Trim() != string.Empty)
                        {
                            strTechTipCaption = oTALanguage.RetrieveCaption("TA:TA-036");
                            rtbTechTip.Text = strTechTipCaption.Trim();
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
            catch (Exception exp)
            {
                ExceptionWriter.WriteToLog(2001, 3006, "ShowTechTip", exp.Message);
            }
        }


        /// <summary>
        /// To check if the screen has been saved or not and if not prompt for a save message prior to the screen closing so that
        /// to avoid losing out the modified data on closing the screen.
        /// </summary>
        private void cboTestsDescription_GotFocus(object sender, System.EventArgs e)
        {
            // Focusing the test list asks about unsaved edits before the user can switch tests.
            // Saving with the button skips the prompt once, because bIsSaveButtonClicked is
            // cleared afterwards.
            if (!bIsSavedTA1 && !bIsSaveButtonClicked)
            {




                DialogResult res = oTALanguage.ShowMessage("TA:TA-023", System.Windows.Forms.MessageBoxButtons.YesNo);
                if (res == DialogResult.Yes)
                {
                    SaveTA1SystemTestData();
                }
                // After the question, the edits count as settled whether the user chose Yes or No,
                // so the prompt does not repeat.
                bIsSavedTA1 = true;
            }
            bIsSaveButtonClicked = false;
        }
    }
}
