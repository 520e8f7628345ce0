/*
 * A Windows CE form for editing one test: its status, type, units, four measurements, comments and
 * repair recommendation, each mirrored into a static field by its change handler. On load it fills
 * the status list, reads types and units from an XML file into TACommon.dsUnits, then either
 * blanks the fields for a new test or fills them from TALaunch's edit values. Picking a test in
 * cboTestsDescription loads that row of TALaunch.dtTemporaryTA2, and edits mark the form unsaved.
 * Save, or a confirmed prompt on list focus or on close, writes the statics back to dtTemporaryTA2
 * and, through UpdateCommonDataset, to the "test" table of TACommon.dsTA, deriving the status from
 * the measurements. In add mode the first save creates the dsTA row, and closing the form appends
 * a matching dtTemporaryTA2 row.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using System.Data;
using TechnicalAnalysis.Literals;
using System.IO;

namespace TechnicalAnalysis
{
	/// <summary>
	/// Summary description for EditTestTA2.
	/// </summary>
	public class EditTestTA2 : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Panel pnlTechTip;
		private System.Windows.Forms.TabControl tabControl1;
		private System.Windows.Forms.TabPage EditTest;
		private System.Windows.Forms.TabPage TechTip;
		private System.Windows.Forms.Panel panel3;
		private System.Windows.Forms.Label lblTA2Description;
		private System.Windows.Forms.Label lblTA2Status;
		private System.Windows.Forms.Label lblTA2Units;
		private System.Windows.Forms.Label lblTA2Specification;
		private System.Windows.Forms.Label lblTA2PositiveTolerance;
		private System.Windows.Forms.Label lblTA2NegativeTolerance;
		private System.Windows.Forms.Label lblTA2Comments;
		private System.Windows.Forms.Label lblTA2Repairrecommendation;
		private System.Windows.Forms.Label lblTA2Observation;
		private System.Windows.Forms.Label lblEditTest;
		private System.Windows.Forms.MainMenu mainMenu1;
		private System.Windows.Forms.MenuItem menuItem1;		
		private System.Windows.Forms.Panel pnlEditTA2Form;
		private System.Windows.Forms.ComboBox cboStatus;
		private System.Windows.Forms.ComboBox cboUnits;
		private System.Windows.Forms.Button btnSave;
		private System.Windows.Forms.TextBox txtComments;
		private System.Windows.Forms.TextBox txtNegativeTolerance;		
		private System.Windows.Forms.TextBox txtPositiveTolerance;
		private System.Windows.Forms.TextBox txtSpecification;
		private System.Windows.Forms.TextBox txtObservation;
		private System.Windows.Forms.ComboBox cboTestsDescription;
		private System.Windows.Forms.TextBox txtRepairRecommendation;
		private System.Windows.Forms.TextBox txtDesc;
		/// <summary>
		/// Filled by ShowTechTip from the techtip row of the current test, and kept until the next
		/// call.
		/// </summary>
		public string strPara;
		public string strSISSearchCriteria;
		public string strSISSearchManual;
		/// <summary>
		/// Index of the selected test, used as the row index into both TALaunch.dtTemporaryTA2 and
		/// TALaunch.dtTestsData; being static, it keeps its value across instances of the form.
		/// </summary>
		public static int intTestNumber;
		/// <summary>
		/// These mirror the controls: each is set by its control's change handler, and
		/// SaveTA2SystemTestData writes them to dtTemporaryTA2. Being static, they keep the last
		/// form's values until a handler overwrites them.
		/// </summary>
		public static string strStatusCombo;
		public static string strDescription;
		public static string strComments;
		public static string strRepairrecommendation;
		public static string strUnitsCombo;
		public static string strTypeCombo;
		public static string strObservation;
		public static string strSpecification;
		public static string strLowerTolerance;
		public static string strUpperTolerance;
		/// <summary>
		/// Copies of the values AddTA2Test puts into the new dtTemporaryTA2 row, held in static
		/// fields for code outside this form.
		/// </summary>
		public static string strStatusComboForNewRow;
		public static string strDescriptionForNewRow;
		public static string strCommentsForNewRow;
		public static string strRepairrecommendationForNewRow;
		public static string strUnitForNewRow;
		public static string strTypeForNewRow;
		public static string strObservationForNewRow;
		public static string strSpecificationForNewRow;
		public static string strPositiveToleranceForNewRow;
		public static string strNegativeToleranceForNewRow;
		/// <summary>
		/// test_Id of the test picked in cboTestsDescription, found by matching descriptions;
		/// UpdateCommonDataset's edit path uses it outside add mode.
		/// </summary>
		public int intId;
		/// <summary>
		/// Holds the list selection across the rebinding in SaveTA2SystemTestData.
		/// </summary>
		private int intSelectedIndexRefresh;
		/// <summary>
		/// test_Id given to the row UpdateCommonDataset adds for a new test; AddTA2Test stores it
		/// in column 10, and later add-mode saves look the row up by it.
		/// </summary>
		public static int intIdValue;
		/// <summary>
		/// Counts rows added by UpdateCommonDataset in this form; once nonzero, later add-mode
		/// saves edit that row instead of adding another.
		/// </summary>
		public int intNumberOfUpdates;
		/// <summary>
		/// Soft input panel; its EnabledChanged event drives the panel shift and the scroll bar in
		/// ipnlTA2_EnabledChanged.
		/// </summary>
		private Microsoft.WindowsCE.Forms.InputPanel ipnlTA2;
		/// <summary>
		/// Set true once a test has been loaded from cboTestsDescription.
		/// </summary>
		public bool blnSelectedIndexChanged=false;
		private VScrollBar vsbTA2;
		private Label lblTA2TechTip;
		private TALanguage oTALanguage = new TALanguage();
		/// <summary>
		/// False after any edit, and true after Save or once the unsaved-changes prompt has been
		/// answered; EditTestTA2_Closed and cboTestsDescription_GotFocus prompt only while it is
		/// false.
		/// </summary>
		public bool bIsSavedTA2=false;
		/// <summary>
		/// True from a Save click until the next edit or the next focus of the test list, so
		/// focusing the list right after saving does not prompt.
		/// </summary>
		public bool bIsSaveButtonClicked=false;
		/// <summary>
		/// Set by cboTestsDescription_GotFocus; while it is true, loading a test with an empty
		/// status clears the status instead of reusing strStatusCombo.
		/// </summary>
		public static bool bIsNew =false;
		private Label lblTA2Type;
		private ComboBox cboType;
		public EditTestTA2()
		{
			
			// Builds the controls and wires their handlers; the lists and values are filled later
			// in EditTestTA2_Load.
			InitializeComponent();
		}

		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.tabControl1 = new System.Windows.Forms.TabControl();
			this.EditTest = new System.Windows.Forms.TabPage();
			this.cboTestsDescription = new System.Windows.Forms.ComboBox();
			this.panel3 = new System.Windows.Forms.Panel();
			this.lblEditTest = new System.Windows.Forms.Label();
			this.pnlEditTA2Form = new System.Windows.Forms.Panel();
			this.txtDesc = new System.Windows.Forms.TextBox();
			this.lblTA2Status = new System.Windows.Forms.Label();
			this.cboStatus = new System.Windows.Forms.ComboBox();
			this.lblTA2Units = new System.Windows.Forms.Label();
			this.cboUnits = new System.Windows.Forms.ComboBox();
			this.lblTA2Observation = new System.Windows.Forms.Label();
			this.txtObservation = new System.Windows.Forms.TextBox();
			this.lblTA2Specification = new System.Windows.Forms.Label();
			this.txtSpecification = new System.Windows.Forms.TextBox();
			this.lblTA2PositiveTolerance = new System.Windows.Forms.Label();
			this.txtPositiveTolerance = new System.Windows.Forms.TextBox();
			this.lblTA2NegativeTolerance = new System.Windows.Forms.Label();
			this.txtNegativeTolerance = new System.Windows.Forms.TextBox();
			this.lblTA2Comments = new System.Windows.Forms.Label();
			this.txtComments = new System.Windows.Forms.TextBox();
			this.lblTA2Repairrecommendation = new System.Windows.Forms.Label();
			this.txtRepairRecommendation = new System.Windows.Forms.TextBox();
			this.btnSave = new System.Windows.Forms.Button();
			this.lblTA2Description = new System.Windows.Forms.Label();
			this.TechTip = new System.Windows.Forms.TabPage();
			this.pnlTechTip = new System.Windows.Forms.Panel();
			this.lblTA2TechTip = new System.Windows.Forms.Label();
			this.mainMenu1 = new System.Windows.Forms.MainMenu();
			this.menuItem1 = new System.Windows.Forms.MenuItem();
			this.vsbTA2 = new System.Windows.Forms.VScrollBar();
			this.ipnlTA2 = new Microsoft.WindowsCE.Forms.InputPanel();
			this.lblTA2Type = new System.Windows.Forms.Label();
			this.cboType = new System.Windows.Forms.ComboBox();
			// 
			// tabControl1
			// 
			this.tabControl1.Controls.Add(this.EditTest);
			this.tabControl1.Controls.Add(this.TechTip);
			this.tabControl1.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold);
			this.tabControl1.SelectedIndex = 0;
			this.tabControl1.Size = new System.Drawing.Size(250, 272);
			this.tabControl1.SelectedIndexChanged += new System.EventHandler(this.tabControl1_SelectedIndexChanged);
			// 
			// EditTest
			// 
			this.EditTest.Controls.Add(this.cboTestsDescription);
			this.EditTest.Controls.Add(this.panel3);
			this.EditTest.Controls.Add(this.pnlEditTA2Form);
			this.EditTest.Location = new System.Drawing.Point(4, 4);
			this.EditTest.Size = new System.Drawing.Size(242, 246);
			this.EditTest.Text = "Edit Test";
			// 
			// cboTestsDescription
			// 
			this.cboTestsDescription.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold);
			this.cboTestsDescription.Location = new System.Drawing.Point(0, 16);
			this.cboTestsDescription.Size = new System.Drawing.Size(242, 21);
			this.cboTestsDescription.GotFocus += new System.EventHandler(this.cboTestsDescription_GotFocus);
			this.cboTestsDescription.SelectedIndexChanged += new System.EventHandler(this.cboTestsDescription_SelectedIndexChanged);
			// 
			// panel3
			// 
			this.panel3.BackColor = System.Drawing.Color.Gold;
			this.panel3.Controls.Add(this.lblEditTest);
			this.panel3.Size = new System.Drawing.Size(244, 16);
			// 
			// lblEditTest
			// 
			this.lblEditTest.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold);
			this.lblEditTest.Location = new System.Drawing.Point(6, 2);
			this.lblEditTest.Size = new System.Drawing.Size(201, 12);
			// 
			// pnlEditTA2Form
			// 
			this.pnlEditTA2Form.BackColor = System.Drawing.Color.Beige;
			this.pnlEditTA2Form.Controls.Add(lblTA2Type);
			this.pnlEditTA2Form.Controls.Add(cboType);
			this.pnlEditTA2Form.Controls.Add(this.txtDesc);
			this.pnlEditTA2Form.Controls.Add(this.lblTA2Status);
			this.pnlEditTA2Form.Controls.Add(this.cboStatus);
			this.pnlEditTA2Form.Controls.Add(this.lblTA2Units);
			this.pnlEditTA2Form.Controls.Add(this.cboUnits);
			this.pnlEditTA2Form.Controls.Add(this.lblTA2Observation);
			this.pnlEditTA2Form.Controls.Add(this.txtObservation);
			this.pnlEditTA2Form.Controls.Add(this.lblTA2Specification);
			this.pnlEditTA2Form.Controls.Add(this.txtSpecification);
			this.pnlEditTA2Form.Controls.Add(this.lblTA2PositiveTolerance);
			this.pnlEditTA2Form.Controls.Add(this.txtPositiveTolerance);
			this.pnlEditTA2Form.Controls.Add(this.lblTA2NegativeTolerance);
			this.pnlEditTA2Form.Controls.Add(this.txtNegativeTolerance);
			this.pnlEditTA2Form.Controls.Add(this.lblTA2Comments);
			this.pnlEditTA2Form.Controls.Add(this.txtComments);
			this.pnlEditTA2Form.Controls.Add(this.lblTA2Repairrecommendation);
			this.pnlEditTA2Form.Controls.Add(this.txtRepairRecommendation);
			this.pnlEditTA2Form.Controls.Add(this.btnSave);
			this.pnlEditTA2Form.Controls.Add(this.lblTA2Description);
			this.pnlEditTA2Form.Location = new System.Drawing.Point(0, 32);
			this.pnlEditTA2Form.Size = new System.Drawing.Size(244, 256);
			// 
			// txtDesc
			// 
			this.txtDesc.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular);
			this.txtDesc.Location = new System.Drawing.Point(6, 20);
			this.txtDesc.Size = new System.Drawing.Size(222, 21);
			this.txtDesc.Text = "";
			this.txtDesc.TextChanged += new System.EventHandler(this.txtDesc_TextChanged);
			// 
			// lblTA2Status
			// 
			this.lblTA2Status.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold);
			this.lblTA2Status.Location = new System.Drawing.Point(4, 44);
			this.lblTA2Status.Size = new System.Drawing.Size(68, 16);
			this.lblTA2Status.Text = "Status";
			// 
			// cboStatus
			// 
			this.cboStatus.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular);
			this.cboStatus.Location = new System.Drawing.Point(6, 60);
			this.cboStatus.Size = new System.Drawing.Size(72, 21);
			this.cboStatus.SelectedIndexChanged += new System.EventHandler(this.cboStatus_SelectedIndexChanged);
			// 
			// lblTA2Units
			// 
			this.lblTA2Units.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold);
			this.lblTA2Units.Location = new System.Drawing.Point(152, 44);
			this.lblTA2Units.Size = new System.Drawing.Size(60, 16);
			this.lblTA2Units.Text = "Units";
			// 
			// cboUnits
			// 
			this.cboUnits.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular);
			this.cboUnits.Location = new System.Drawing.Point(160, 60);
			this.cboUnits.Size = new System.Drawing.Size(68, 21);
			this.cboUnits.SelectedIndexChanged += new System.EventHandler(this.cboUnits_SelectedIndexChanged);
			// 
			// lblTA2Observation
			// 
			this.lblTA2Observation.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold);
			this.lblTA2Observation.Location = new System.Drawing.Point(16, 84);
			this.lblTA2Observation.Size = new System.Drawing.Size(38, 16);
			this.lblTA2Observation.Text = "Obsv";
			// 
			// txtObservation
			// 
			this.txtObservation.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular);
			this.txtObservation.Location = new System.Drawing.Point(16, 100);
			this.txtObservation.Size = new System.Drawing.Size(40, 21);
			this.txtObservation.Text = "";
			this.txtObservation.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txtObservation_KeyPress);
			this.txtObservation.Validating += new System.ComponentModel.CancelEventHandler(this.txtObservation_Validating);
			this.txtObservation.TextChanged += new System.EventHandler(this.txtObservation_TextChanged);
			// 
			// lblTA2Specification
			// 
			this.lblTA2Specification.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold);
			this.lblTA2Specification.Location = new System.Drawing.Point(64, 84);
			this.lblTA2Specification.Size = new System.Drawing.Size(38, 16);
			this.lblTA2Specification.Text = "Spec";
			// 
			// txtSpecification
			// 
			this.txtSpecification.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular);
			this.txtSpecification.Location = new System.Drawing.Point(72, 100);
			this.txtSpecification.Size = new System.Drawing.Size(40, 21);
			this.txtSpecification.Text = "";
			this.txtSpecification.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txtSpecification_KeyPress);
			this.txtSpecification.Validating += new System.ComponentModel.CancelEventHandler(this.txtSpecification_Validating);
			this.txtSpecification.TextChanged += new System.EventHandler(this.txtSpecification_TextChanged);
			// 
			// lblTA2PositiveTolerance
			// 
			this.lblTA2PositiveTolerance.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold);
			this.lblTA2PositiveTolerance.Location = new System.Drawing.Point(120, 84);
			this.lblTA2PositiveTolerance.Size = new System.Drawing.Size(51, 16);
			this.lblTA2PositiveTolerance.Text = "(+)Tol";
			// 
			// txtPositiveTolerance
			// 
			this.txtPositiveTolerance.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular);
			this.txtPositiveTolerance.Location = new System.Drawing.Point(128, 100);
			this.txtPositiveTolerance.Size = new System.Drawing.Size(40, 21);
			this.txtPositiveTolerance.Text = "";
			this.txtPositiveTolerance.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txtPositiveTolerance_KeyPress);
			this.txtPositiveTolerance.Validating += new System.ComponentModel.CancelEventHandler(this.txtPositiveTolerance_Validating);
			this.txtPositiveTolerance.TextChanged += new System.EventHandler(this.txtPositiveTolerance_TextChanged);
			// 
			// lblTA2NegativeTolerance
			// 
			this.lblTA2NegativeTolerance.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold);
			this.lblTA2NegativeTolerance.Location = new System.Drawing.Point(176, 84);
			this.lblTA2NegativeTolerance.Size = new System.Drawing.Size(42, 16);
			this.lblTA2NegativeTolerance.Text = "(-)Tol";
			// 
			// txtNegativeTolerance
			// 
			this.txtNegativeTolerance.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular);
			this.txtNegativeTolerance.Location = new System.Drawing.Point(184, 100);
			this.txtNegativeTolerance.Size = new System.Drawing.Size(40, 21);
			this.txtNegativeTolerance.Text = "";
			this.txtNegativeTolerance.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txtNegativeTolerance_KeyPress);
			this.txtNegativeTolerance.Validating += new System.ComponentModel.CancelEventHandler(this.txtNegativeTolerance_Validating);
			this.txtNegativeTolerance.TextChanged += new System.EventHandler(this.txtNegativeTolerance_TextChanged);
			// 
			// lblTA2Comments
			// 
			this.lblTA2Comments.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold);
			this.lblTA2Comments.Location = new System.Drawing.Point(4, 124);
			this.lblTA2Comments.Size = new System.Drawing.Size(116, 16);
			this.lblTA2Comments.Text = "Comments";
			// 
			// txtComments
			// 
			this.txtComments.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular);
			this.txtComments.Location = new System.Drawing.Point(6, 140);
			this.txtComments.Size = new System.Drawing.Size(222, 21);
			this.txtComments.Text = "";
			this.txtComments.TextChanged += new System.EventHandler(this.txtComments_TextChanged);
			// 
			// lblTA2Repairrecommendation
			// 
			this.lblTA2Repairrecommendation.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold);
			this.lblTA2Repairrecommendation.Location = new System.Drawing.Point(4, 164);
			this.lblTA2Repairrecommendation.Size = new System.Drawing.Size(212, 16);
			this.lblTA2Repairrecommendation.Text = "Repair Recommendation";
			// 
			// txtRepairRecommendation
			// 
			this.txtRepairRecommendation.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular);
			this.txtRepairRecommendation.Location = new System.Drawing.Point(6, 180);
			this.txtRepairRecommendation.Size = new System.Drawing.Size(166, 21);
			this.txtRepairRecommendation.Text = "";
			this.txtRepairRecommendation.TextChanged += new System.EventHandler(this.txtRepairRecommendation_TextChanged);
			// 
			// btnSave
			// 
			this.btnSave.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold);
			this.btnSave.Location = new System.Drawing.Point(174, 180);
			this.btnSave.Size = new System.Drawing.Size(50, 21);
			this.btnSave.Text = "Save";
			this.btnSave.Click += new System.EventHandler(this.btnSave_Click);
			// 
			// lblTA2Description
			// 
			this.lblTA2Description.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold);
			this.lblTA2Description.Location = new System.Drawing.Point(4, 4);
			this.lblTA2Description.Size = new System.Drawing.Size(188, 16);
			this.lblTA2Description.Text = "Description";
			// 
			// TechTip
			// 
			this.TechTip.Controls.Add(this.pnlTechTip);
			this.TechTip.Location = new System.Drawing.Point(4, 4);
			this.TechTip.Size = new System.Drawing.Size(242, 246);
			this.TechTip.Text = "Tech Tip";
			// 
			// pnlTechTip
			// 
			this.pnlTechTip.BackColor = System.Drawing.Color.Gold;
			this.pnlTechTip.Controls.Add(this.lblTA2TechTip);
			this.pnlTechTip.Size = new System.Drawing.Size(244, 250);
			// 
			// lblTA2TechTip
			// 
			this.lblTA2TechTip.Size = new System.Drawing.Size(240, 248);
			// 
			// mainMenu1
			// 
			this.mainMenu1.MenuItems.Add(this.menuItem1);
			// 
			// menuItem1
			// 
			this.menuItem1.Text = "";
			// 
			// vsbTA2
			// 
			this.vsbTA2.Location = new System.Drawing.Point(230, 38);
			this.vsbTA2.Maximum = 91;
			this.vsbTA2.Size = new System.Drawing.Size(14, 194);
			this.vsbTA2.Visible = false;
			this.vsbTA2.ValueChanged += new System.EventHandler(this.vsbTA2_ValueChanged);
			// 
			// ipnlTA2
			// 
			this.ipnlTA2.EnabledChanged += new System.EventHandler(this.ipnlTA2_EnabledChanged);
			// 
			// lblTA2Type
			// 
			this.lblTA2Type.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold);
			this.lblTA2Type.Location = new System.Drawing.Point(80, 44);
			this.lblTA2Type.Size = new System.Drawing.Size(60, 16);
			this.lblTA2Type.Text = "Type";
			// 
			// cboType
			// 
			this.cboType.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular);
			this.cboType.Location = new System.Drawing.Point(88, 60);
			this.cboType.Size = new System.Drawing.Size(64, 21);
			this.cboType.SelectedIndexChanged += new System.EventHandler(this.cboType_SelectedIndexChanged);
			// 
			// EditTestTA2
			// 
			this.ClientSize = new System.Drawing.Size(250, 313);
			this.Controls.Add(this.vsbTA2);
			this.Controls.Add(this.tabControl1);
			this.Menu = this.mainMenu1;
			this.Text = "Technical Analysis";
			this.Load += new System.EventHandler(this.EditTestTA2_Load);
			this.Closed += new System.EventHandler(this.EditTestTA2_Closed);

		}
		#endregion
		/// <summary>
		/// Prepares the form: fills the status, type and unit lists, sets captions and binds the
		/// test list, loads the fields for an edit or blanks them for an add, shows the tech tip,
		/// and lays the form out for the soft keyboard if it is already up. An exception is logged
		/// and the rest of the load is skipped.
		/// </summary>
		private void EditTestTA2_Load(object sender, System.EventArgs e)
		{
			try
			{
				// SaveTA2SystemTestData clears this again; EditTestTA2_Closed adds a new test only
				// after a save has cleared it.
				TALaunch.blnClosed =true;
				bIsSaveButtonClicked = false;
				btnSave.Enabled =true;
				// Fixed status choices; UpdateCommonDataset may replace the chosen one with Action
				// or Normal, based on the measurements.
				cboStatus.Items.Add("Action");
				cboStatus.Items.Add("Monitor");
				cboStatus.Items.Add("Normal");
				cboStatus.Items.Add("Resolved");
				cboStatus.Items.Add("Blank");
							

				//get units

				this.cboUnits.DisplayMember = "value";
				
		
				//Get Type
				this.cboType.DisplayMember = "value";

				// Without the measurement file, the type and unit lists stay unbound and empty.
				if(File.Exists(@"\Program Files\Pocket TA\Measurement.xml"))
				{

				
				TAXMLAccess oXml = new TAXMLAccess();

				// Loads the file into TACommon.dsUnits, whose "type" and "unit" tables are used
				// below.
				oXml.ReadUnitsXML(@"\Program Files\Pocket TA\Measurement.xml");

				if(TACommon.dsUnits!=null)
				{
					
					DataTable dt = TACommon.dsUnits.Tables["type"];
					// Adds a blank entry to the type table so the type list offers an empty
					// choice; the view is then sorted by value.
					DataRow newRow = dt.NewRow();
					newRow[1]="";
					newRow[0]=2000;
					dt.Rows.Add(newRow);
					dt.DefaultView.Sort = "value";

					// Detached so that binding the list does not run the type handler, which would
					// warn and rebind the units; it is reattached after the fields are loaded.
					this.cboType.SelectedIndexChanged -= new System.EventHandler(this.cboType_SelectedIndexChanged);
					this.cboType.DataSource = dt.DefaultView;
					// With no type for the test, the unit list gets every unit; otherwise it gets
					// only the units whose type_id matches that type.
					if(TALaunch.strTypeValueForTA2TestsEdit.ToString()=="")
					{
						this.cboUnits.SelectedIndexChanged -= new System.EventHandler(this.cboUnits_SelectedIndexChanged);
						this.cboUnits.DataSource = GetDistinctValues(TACommon.dsUnits.Tables["unit"],"unit_Text","");
					}
					else
					{
						string strDataValueUnit = TALaunch.strTypeValueForTA2TestsEdit.ToString();
						// Quotes are doubled so that a value containing ' stays a valid Select
						// filter.
						DataRow[] drarray = TACommon.dsUnits.Tables["type"].Select("value = '"+strDataValueUnit.Replace("'","''")+"'");
						if(drarray != null)
						{
							// The Select result is never null. A type that is not in the list gets
							// every unit, as a blank type does.
							string strType_ID = drarray.Length > 0 ? drarray[0]["type_id"].ToString() : "";
							this.cboUnits.SelectedIndexChanged -= new System.EventHandler(this.cboUnits_SelectedIndexChanged);
							this.cboUnits.DataSource = GetDistinctValues(TACommon.dsUnits.Tables["unit"],"unit_Text",strType_ID);
						}
					}
				}
                }
			

			PaintScreenControlsEditTests();

			// Binds the test list to TALaunch.dtTestsData with description as the shown column.
			PopulateTestsDescriptionCombo();

			// Add mode: the test list is disabled and every field is blanked, with the four
			// measurements set to Constants.ZEROSTRING. Each text assignment fires that box's
			// TextChanged handler, which copies the text into its static field.
			if(TALaunch.blnAddTest==true)
				{
					cboTestsDescription.SelectedIndex= -1;
                    cboTestsDescription.Enabled = false;
					cboStatus.SelectedIndex= -1;
					cboUnits.SelectedIndex= -1;
					cboType.SelectedIndex= -1;
					txtDesc.Text=string.Empty;
					txtComments.Text=string.Empty;
					txtRepairRecommendation.Text=string.Empty;
					txtObservation.Text=Constants.ZEROSTRING;
					txtSpecification.Text=Constants.ZEROSTRING;
					txtPositiveTolerance.Text=Constants.ZEROSTRING;
					txtNegativeTolerance.Text=Constants.ZEROSTRING;
					strStatusCombo="";

				}
			else
				{
					// Edit mode fills the fields from TALaunch's edit values; a blank status, type
					// or unit clears that list's selection instead of setting its text.
					this.cboTestsDescription.Text = TALaunch.strDescriptionValueForTA2TestsEdit;
					if(TALaunch.strStatusValueForTA2TestsEdit.ToString()=="")
					{
						cboStatus.SelectedIndex=-1;
					}
					else
					{
						this.cboStatus.Text = TALaunch.strStatusValueForTA2TestsEdit.ToString();
					}
					
					txtDesc.Text = TALaunch.strDescriptionValueForTA2TestsEdit.ToString();
					if(TALaunch.strTypeValueForTA2TestsEdit.ToString()=="")
					{
						cboType.SelectedIndex=-1;
					}
					else
					{
						cboType.Text=TALaunch.strTypeValueForTA2TestsEdit.ToString();
					}
					if(TALaunch.strUnitsValueForTA2TestsEdit.ToString()=="")
					{							
						cboUnits.SelectedIndex=-1;
					}
					else
					{
						this.cboUnits.Text=TALaunch.strUnitsValueForTA2TestsEdit.ToString();
					}
					
					// These assignments fire the TextChanged handlers, so strObservation and the
					// other statics that Save reads follow the loaded values.
					this.txtObservation.Text=TALaunch.decObserValueForTA2TestsEdit.ToString();
					this.txtSpecification.Text=TALaunch.decSpecsValueForTA2TestsEdit.ToString();
					this.txtPositiveTolerance.Text=TALaunch.decPositiveToleranceForTA2TestsEdit.ToString();
					this.txtNegativeTolerance.Text=TALaunch.decNegativeToleranceForTA2TestsEdit.ToString();
					this.txtComments.Text=TALaunch.strCommentsValueForTA2TestsEdit.ToString();
					this.txtRepairRecommendation.Text=TALaunch.strRepairrecommendationValueForTA2TestsEdit.ToString();

				}
		
				// The detached handlers did not copy the loaded type and unit, which a save writes back.
				strTypeCombo = this.cboType.Text;
				strUnitsCombo = this.cboUnits.Text;
				// Reattached only now, so setting the loaded type and unit above neither warned
				// the user nor rebound the units.
				this.cboType.SelectedIndexChanged += new System.EventHandler(this.cboType_SelectedIndexChanged);
				this.cboUnits.SelectedIndexChanged += new System.EventHandler(this.cboUnits_SelectedIndexChanged);
			
				// Fills the Tech Tip tab for the loaded test; the tab stays blank in add mode.
				ShowTechTip();

				if(ipnlTA2.Enabled) // Handles the scenario where the keyboard is visible - calls the ipnlTA2_EnabledChanged routine
				{
					EventArgs e1 = new EventArgs();
					ipnlTA2_EnabledChanged(this,e1);
				}

			}
			catch(Exception ex)
			{
				// Most handlers in the form log failures with this same call and carry on.
				ExceptionWriter.WriteToLog(2002,Constants.EM_Error_3006_SystemTest_TestEdit_Load,String.Empty,ex.Message);
			}
					   	
		}
		/// <summary>
		/// Lays the edit tab out around the soft input panel. When the panel opens, the tab control
		/// shrinks by the panel's height and the scroll bar shows on the Edit tab; when it closes,
		/// the height of 272 and the panel position are restored.
		/// </summary>
		private void ipnlTA2_EnabledChanged(object sender, EventArgs e)
		{
			if(ipnlTA2.Enabled == true)
			{
				if(tabControl1.SelectedIndex==0)
				{
					vsbTA2.Visible = true;
				}
				else
				{
					vsbTA2.Visible = false;
				}
				tabControl1.Height = tabControl1.Bounds.Height - ipnlTA2.Bounds.Height;
				// If the scroll value changes below, vsbTA2_ValueChanged recomputes Top and
				// overrides this.
				pnlEditTA2Form.Top= -ipnlTA2.Bounds.Height;
				vsbTA2.Height = this.EditTest.Height - 36;
				// Starting at Maximum scrolls to the bottom of the form panel. With the designer
				// sizes (panel3 16 high, the test list 21 high, Maximum 91), vsbTA2_ValueChanged
				// sets Top to -91 + 37 = -54.
				this.vsbTA2.Value = this.vsbTA2.Maximum;
				this.vsbTA2.Top = this.cboTestsDescription.Bounds.Height + this.panel3.Bounds.Height;
			}
			else
			{
				this.tabControl1.Height = 272;
				this.pnlEditTA2Form.Top = this.panel3.Height + this.cboTestsDescription.Height;
				// Minimum puts Top at 0 + 37 through vsbTA2_ValueChanged, the same position set
				// just above.
				this.vsbTA2.Value = this.vsbTA2.Minimum;
				vsbTA2.Visible = false;
			}
		}
		/// <summary>
		/// Scrolls the form panel: Top is the height of the header and test list minus the scroll
		/// value, so value 0 gives 37 and value 91 gives -54 with the designer sizes.
		/// </summary>
		private void vsbTA2_ValueChanged(object sender, EventArgs e)
		{
			this.pnlEditTA2Form.Top = -this.vsbTA2.Value + (this.panel3.Height + this.cboTestsDescription.Height);
			this.Refresh();
		}

		/// <summary>
		/// Loads the picked test from dtTemporaryTA2, using the list index as the row index, so
		/// that table must keep the row order of dtTestsData, which the list is bound to at load.
		/// The columns are read in the order listed in SaveTA2SystemTestData. It also finds the
		/// test's id and refreshes the tech tip.
		/// </summary>
		private void cboTestsDescription_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			try
			{
				// In add mode the list is disabled; a change from rebinding loads no test.
				if(this.cboTestsDescription.SelectedIndex!=-1 && TALaunch.blnAddTest==false)
				{
					blnSelectedIndexChanged=true;
					this.bIsSavedTA2=false;
					intTestNumber = this.cboTestsDescription.SelectedIndex;
					this.txtDesc.Text = this.cboTestsDescription.Text;

					// An empty stored status is cleared when bIsNew is set, because the list has
					// just had focus; otherwise it takes the last status chosen in cboStatus.
					if(TALaunch.dtTemporaryTA2.Rows[intTestNumber][0].ToString()==string.Empty)
					{
						if(bIsNew==true)
						{
							this.cboStatus.SelectedIndex =-1;
							strStatusCombo = "";
							bIsNew=false;
						}
						else
						{
							this.cboStatus.Text =strStatusCombo;
						}
					}
					else
					{
						this.cboStatus.Text =TALaunch.dtTemporaryTA2.Rows[intTestNumber][0].ToString();
					}
					
					this.txtDesc.Text = TALaunch.dtTemporaryTA2.Rows[intTestNumber][1].ToString();

					if(TALaunch.dtTemporaryTA2.Rows[intTestNumber][3].ToString()==string.Empty)
					{
						this.cboUnits.SelectedIndex = -1;
						// A blank type or unit also empties the matching static, so a save writes
						// an empty value back.
						strUnitsCombo ="";
					}
					else
					{
						this.cboUnits.Text = TALaunch.dtTemporaryTA2.Rows[intTestNumber][3].ToString();
					}
					if(TALaunch.dtTemporaryTA2.Rows[intTestNumber][2].ToString()==string.Empty)
					{
						this.cboType.SelectedIndex = -1;
						strTypeCombo ="";
					}
					else
					{
						this.cboType.Text = TALaunch.dtTemporaryTA2.Rows[intTestNumber][2].ToString();
					}
				
					// Setting these texts fires the TextChanged handlers, so the statics that Save
					// reads follow the loaded row.
					this.txtObservation.Text = TALaunch.dtTemporaryTA2.Rows[intTestNumber][4].ToString();
					this.txtSpecification.Text = TALaunch.dtTemporaryTA2.Rows[intTestNumber][5].ToString();
					this.txtPositiveTolerance.Text = TALaunch.dtTemporaryTA2.Rows[intTestNumber][6].ToString();
					this.txtNegativeTolerance.Text = TALaunch.dtTemporaryTA2.Rows[intTestNumber][7].ToString();
					this.txtRepairRecommendation.Text =TALaunch.dtTemporaryTA2.Rows[intTestNumber][9].ToString();
					this.txtComments.Text = TALaunch.dtTemporaryTA2.Rows[intTestNumber][8].ToString();

					// Finds the test's id by trimmed description in dtTestsData; if two tests
					// share a description, the last one wins.
					for(int intCount = 0; intCount <  TALaunch.dtTestsData.Rows.Count; intCount++)
					{
						if(this.cboTestsDescription.Text.Trim() == TALaunch.dtTestsData.Rows[intCount][1].ToString().Trim())
						{
							intId = System.Convert.ToInt32(TALaunch.dtTestsData.Rows[intCount]["Id"]);
						}
					}			
					this.btnSave.Enabled=true;
					
					ShowTechTip();
				}
				

			}
			catch(Exception ex)
			{
				ExceptionWriter.WriteToLog(2002,Constants.EM_Error_3006_SystemTest_TestEdit_Load,String.Empty,ex.Message);
			}
		}


		/// <summary>
		/// Records the chosen status for Save and marks the form unsaved; clearing the selection to
		/// -1 changes nothing.
		/// </summary>
		private void cboStatus_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			try
			{
				if(this.cboStatus.SelectedIndex!=-1)
				{
					strStatusCombo = cboStatus.SelectedItem.ToString();
					this.bIsSavedTA2=false;
					this.btnSave.Enabled=true;
					bIsSaveButtonClicked = false;
				}
			}
			catch(Exception ex)
			{
				ExceptionWriter.WriteToLog(2002,Constants.EM_Error_3006_SystemTest_TestEdit_Load,String.Empty,ex.Message);
			}
		}

		/// <summary>
		/// Records the unit text even when the selection is cleared, so btnSave_Click sees an empty
		/// unit. A real selection warns when any measurement is set and marks the form unsaved.
		/// </summary>
		private void cboUnits_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			try
			{
				strUnitsCombo = this.cboUnits.Text;
				if(this.cboUnits.SelectedIndex!=-1)
				{
					// && binds before ||, so the warning shows when any one of the four statics is
					// neither "0" nor empty. For example "12.5" warns while "0" and "" do not;
					// "0.0", and a static still null, also count as set.
					if(strUpperTolerance!="0" && strUpperTolerance!="" || strLowerTolerance !="0" && strLowerTolerance!="" || strSpecification!="0" && strSpecification!="" || strObservation !="0" && strObservation!="")
					{
						MessageBox.Show("Any current measurements will not be converted and may not be appropriate for the current Type/Unit selection");
					}
					this.bIsSavedTA2=false;
					this.btnSave.Enabled=true;
					bIsSaveButtonClicked = false;
				}
			}
			catch(Exception ex)
			{
				ExceptionWriter.WriteToLog(2002,Constants.EM_Error_3006_SystemTest_TestEdit_Load,String.Empty,ex.Message);
			}
		}
		/// <summary>
		/// Besides warning and marking the form unsaved, choosing a type rebinds the unit list to
		/// that type's units and clears the unit selection, so a unit must be picked again before
		/// measurements can be saved.
		/// </summary>
		private void cboType_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			try
			{
				strTypeCombo = this.cboType.Text;
				if(this.cboType.SelectedIndex!=-1)
				{
					if(strUpperTolerance!="0" && strUpperTolerance!="" || strLowerTolerance !="0" && strLowerTolerance!="" || strSpecification!="0" && strSpecification!="" || strObservation !="0" && strObservation!="")
					{
						MessageBox.Show("Any current measurements will not be converted and may not be appropriate for the current Type/Unit selection");
					}
					this.bIsSavedTA2=false;
					this.btnSave.Enabled=true;
					bIsSaveButtonClicked = false;
				
					// Finds the chosen type's row to get its type_id; the first match is used.
					DataRow[] drarray = TACommon.dsUnits.Tables["type"].Select("value = '"+this.cboType.Text.Replace("'","''")+"'");
					if(drarray != null)
					{
						string strType_ID = drarray[0]["type_id"].ToString();
						// Detached while rebinding so the new data source does not run the unit
						// handler.
						this.cboUnits.SelectedIndexChanged -= new System.EventHandler(this.cboUnits_SelectedIndexChanged);
						this.cboUnits.DataSource = GetDistinctValues(TACommon.dsUnits.Tables["unit"],"unit_Text",strType_ID);
						this.cboUnits.SelectedIndexChanged += new System.EventHandler(this.cboUnits_SelectedIndexChanged);
					}
					// Runs with the unit handler attached, which copies the unit text left after
					// clearing into strUnitsCombo.
					this.cboUnits.SelectedIndex = -1;
				}
			}
			catch(Exception ex)
			{
				// Unlike the other handlers, this one also shows the failure to the user.
				MessageBox.Show(ex.Message);
				ExceptionWriter.WriteToLog(2002,Constants.EM_Error_3006_SystemTest_TestEdit_Load,String.Empty,ex.Message);
			}
		}

		/// <summary>
		/// Copies the text into strObservation, which Save and the unit and type warnings read, and
		/// marks the form unsaved; the text handlers below do the same for their own statics.
		/// </summary>
		private void txtObservation_TextChanged(object sender, System.EventArgs e)
		{
			try
			{
				strObservation = this.txtObservation.Text;
				this.bIsSavedTA2=false;
				this.btnSave.Enabled=true;
				bIsSaveButtonClicked = false;
			}
			catch(Exception ex)
			{
				ExceptionWriter.WriteToLog(2002,Constants.EM_Error_3006_SystemTest_TestEdit_Load,String.Empty,ex.Message);
			}
		}

		private void txtSpecification_TextChanged(object sender, System.EventArgs e)
		{
			try
			{
				strSpecification = this.txtSpecification.Text;
				this.bIsSavedTA2=false;
				this.btnSave.Enabled=true;
				bIsSaveButtonClicked = false;

			}
			catch(Exception ex)
			{
				ExceptionWriter.WriteToLog(2002,Constants.EM_Error_3006_SystemTest_TestEdit_Load,String.Empty,ex.Message);
			}
		}

		/// <summary>
		/// strUpperTolerance holds the (+)Tol text, which Save writes to column 6.
		/// </summary>
		private void txtPositiveTolerance_TextChanged(object sender, System.EventArgs e)
		{
			try
			{
				strUpperTolerance = this.txtPositiveTolerance.Text;
				this.bIsSavedTA2=false;
				this.btnSave.Enabled=true;
				bIsSaveButtonClicked = false;
			}
			catch(Exception ex)
			{
				ExceptionWriter.WriteToLog(2002,Constants.EM_Error_3006_SystemTest_TestEdit_Load,String.Empty,ex.Message);
			}
		}

		/// <summary>
		/// strLowerTolerance holds the (-)Tol text, which Save writes to column 7.
		/// </summary>
		private void txtNegativeTolerance_TextChanged(object sender, System.EventArgs e)
		{
			try
			{
				strLowerTolerance = this.txtNegativeTolerance.Text;
				this.bIsSavedTA2=false;
				this.btnSave.Enabled=true;
				bIsSaveButtonClicked = false;
			}
			catch(Exception ex)
			{
				ExceptionWriter.WriteToLog(2002,Constants.EM_Error_3006_SystemTest_TestEdit_Load,String.Empty,ex.Message);
			}
		}

		/// <summary>
		/// strComments is kept up to date, but Save writes column 8 from the box itself.
		/// </summary>
		private void txtComments_TextChanged(object sender, System.EventArgs e)
		{
			try
			{
				strComments = this.txtComments.Text;
				this.bIsSavedTA2=false;
				this.btnSave.Enabled=true;
				bIsSaveButtonClicked = false;
			}
			catch(Exception ex)
			{
				ExceptionWriter.WriteToLog(2002,Constants.EM_Error_3006_SystemTest_TestEdit_Load,String.Empty,ex.Message);
			}
		}

		private void txtRepairRecommendation_TextChanged(object sender, System.EventArgs e)
		{
			try
			{
				strRepairrecommendation = this.txtRepairRecommendation.Text;
				this.bIsSavedTA2=false;
				this.btnSave.Enabled=true;
				bIsSaveButtonClicked = false;
			}
			catch(Exception ex)
			{
				ExceptionWriter.WriteToLog(2002,Constants.EM_Error_3006_SystemTest_TestEdit_Load,String.Empty,ex.Message);
			}
		}
		
		/// <summary>
		/// strDescription is what Save writes to column 1, which is the text the test list shows
		/// after a save.
		/// </summary>
		private void txtDesc_TextChanged(object sender, System.EventArgs e)
		{
			try
			{
				strDescription = this.txtDesc.Text;
				this.bIsSavedTA2=false;
				this.btnSave.Enabled=true;
				bIsSaveButtonClicked = false;
			}
			catch(Exception ex)
			{
				ExceptionWriter.WriteToLog(2002,Constants.EM_Error_3006_SystemTest_TestEdit_Load,String.Empty,ex.Message);
			}
		}

		/// <summary>
		/// Writes the current values to the selected dtTemporaryTA2 row (edit mode only), pushes
		/// them into TACommon.dsTA through UpdateCommonDataset, then rebinds the test list to
		/// dtTemporaryTA2 so that edited descriptions show. Save is disabled afterwards even when
		/// an exception was logged.
		/// </summary>
		private void SaveTA2SystemTestData()
		{
			try
			{
				Cursor.Current = Cursors.WaitCursor;
				// Columns of dtTemporaryTA2 as used here: 0 status, 1 description, 2 type, 3
				// units, 4 observation, 5 specification, 6 (+)Tol, 7 (-)Tol, 8 comments, 9 repair
				// recommendation, 10 test id. In add mode the new test gets its own row when the
				// form closes.
				if(TALaunch.blnAddTest==false)
				{
				TALaunch.dtTemporaryTA2.Rows[intTestNumber][0]=strStatusCombo;
				TALaunch.dtTemporaryTA2.Rows[intTestNumber][2]=strTypeCombo;
				TALaunch.dtTemporaryTA2.Rows[intTestNumber][3]=strUnitsCombo;
				// An empty measurement is stored as 0; other text goes through Convert.ToDecimal,
				// and text that does not parse throws, leaving the remaining columns unwritten.
				if(strObservation.ToString()=="")
				{
					TALaunch.dtTemporaryTA2.Rows[intTestNumber][4]=0;
				}
				else
				{
					TALaunch.dtTemporaryTA2.Rows[intTestNumber][4]=Convert.ToDecimal(strObservation.ToString());
				}
				if(strSpecification.ToString()=="")
				{
					TALaunch.dtTemporaryTA2.Rows[intTestNumber][5]=0;
				}
				else
				{
					TALaunch.dtTemporaryTA2.Rows[intTestNumber][5]=Convert.ToDecimal(strSpecification.ToString());
				}
				if(strUpperTolerance.ToString()=="")
				{
					TALaunch.dtTemporaryTA2.Rows[intTestNumber][6]= 0;
				}
				else
				{
					TALaunch.dtTemporaryTA2.Rows[intTestNumber][6]=Convert.ToDecimal(strUpperTolerance.ToString());
				}
				if(strLowerTolerance.ToString()=="")
				{
					TALaunch.dtTemporaryTA2.Rows[intTestNumber][7]=0;
				}
				else
				{
					TALaunch.dtTemporaryTA2.Rows[intTestNumber][7]= Convert.ToDecimal(strLowerTolerance.ToString());
				}
				TALaunch.dtTemporaryTA2.Rows[intTestNumber][8]=this.txtComments.Text;
				TALaunch.dtTemporaryTA2.Rows[intTestNumber][9]=this.txtRepairRecommendation.Text;
				TALaunch.dtTemporaryTA2.Rows[intTestNumber][1]=strDescription;
				}

				// This also derives the status from the measurements and writes it to cboStatus
				// and, in edit mode, to column 0.
				UpdateCommonDataset();

				// Changing the data source resets the selection, so the index is kept and then
				// restored.
				intSelectedIndexRefresh = cboTestsDescription.SelectedIndex;
				this.cboTestsDescription.DataSource = TALaunch.dtTemporaryTA2;
				this.cboTestsDescription.DisplayMember = "description";
				cboTestsDescription.SelectedIndex = intSelectedIndexRefresh;
				// Marks that a save happened, which EditTestTA2_Closed needs before it adds a new
				// test.
				TALaunch.blnClosed = false;

			}
			catch(Exception ex)
			{
				ExceptionWriter.WriteToLog(2002,Constants.EM_Error_3006_SystemTest_TestEdit_Load,String.Empty,ex.Message);
			}
			// Sits outside the try, so the cursor is restored and Save is disabled after a failure
			// too.
			Cursor.Current = Cursors.Default;
			this.btnSave.Enabled = false;	
		}

		/// <summary>
		/// Refuses to save measurements without a unit: with no unit and any measurement that is
		/// neither "0" nor empty, it asks for a unit and returns. Otherwise it saves and sets
		/// bIsSaveButtonClicked, so the next focus of the test list does not prompt.
		/// </summary>
		private void btnSave_Click(object sender, System.EventArgs e)
		{
			try
			{
				if(strUnitsCombo=="")
				{
					if(strUpperTolerance!="0" && strUpperTolerance!="" || strLowerTolerance !="0" && strLowerTolerance!="" || strSpecification!="0" && strSpecification!="" || strObservation !="0" && strObservation!="")
					{
						MessageBox.Show("Please select a Unit.");
						return;
					}
					else
					{
						bIsSaveButtonClicked = true;
						bIsNew = false;
						SaveTA2SystemTestData();

					}
				}
				else
				{
					bIsSaveButtonClicked = true;
					bIsNew = false;
					SaveTA2SystemTestData();
				}
			}
			catch(Exception ex)
			{
				ExceptionWriter.WriteToLog(2002,Constants.EM_Error_3006_SystemTest_TestEdit_Load,String.Empty,ex.Message);
			}
			// Set after a save; "Please select a Unit." returns before it, so the edits stay unsaved.
			this.bIsSavedTA2 = true;
		}
		/// <summary>
		/// On closing, asks whether to save if edits are pending. In add mode it then appends the
		/// new test to dtTemporaryTA2, but only when a save has cleared TALaunch.blnClosed. Add
		/// mode ends whether or not a test was added.
		/// </summary>
		private void EditTestTA2_Closed(object sender, EventArgs e)
		{
			try
			{
				if(this.bIsSavedTA2 == false)
				{
					// Answering No discards the edits but still marks them handled, so they are
					// not offered again.
					DialogResult dlgResult = oTALanguage.ShowMessage("TA:TA-023",MessageBoxButtons.YesNo);
					bIsNew = false;
					if(dlgResult == DialogResult.Yes)
					{
						SaveTA2SystemTestData();
					}
					this.bIsSavedTA2 =true;
				}
				if(TALaunch.blnAddTest==true && TALaunch.blnClosed==false)
				{
					AddTA2Test();
				}

				TALaunch.blnAddTest = false;
                cboTestsDescription.Enabled = true;
			}
			catch(Exception ex)
			{
				ExceptionWriter.WriteToLog(2002,Constants.EM_Error_3006_SystemTest_TestEdit_Load,String.Empty,ex.Message);
			}
		}
		
		private void txtObservation_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
		{
			HandleKeyPress(e);
		}

		private void txtSpecification_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
		{
			HandleKeyPress(e);
		}


		private void txtPositiveTolerance_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
		{
			HandleKeyPress(e);
		}


		private void txtNegativeTolerance_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
		{
			HandleKeyPress(e);
		}

		/// <summary>
		/// Lets through digits, the decimal point and backspace (character 8) and swallows every
		/// other key, so no minus sign can be typed into the four measurement boxes. Text set in
		/// code is not filtered; the Validating handlers deal with text that does not parse.
		/// </summary>
		private void HandleKeyPress(System.Windows.Forms.KeyPressEventArgs e)
		{
			if(Char.IsNumber(e.KeyChar) == true || e.KeyChar.ToString() == "." || e.KeyChar == 8)
			{
				e.Handled = false;
			}
			else
			{
				e.Handled = true;
			}
		}

		/// <summary>
		/// On leaving the box, rounds the observation to two places with Math.Round's default
		/// round-to-even rule: 2.345 becomes 2.34 and 2.355 becomes 2.36. Text that does not parse,
		/// such as empty text or "1.2.3", is logged and replaced by Constants.ZEROSTRING.
		/// </summary>
		private void txtObservation_Validating(object sender, System.ComponentModel.CancelEventArgs e)
		{
			decimal decRounded;

			try
			{
				decRounded = System.Math.Round(Convert.ToDecimal(this.txtObservation.Text),2);

				this.txtObservation.Text = decRounded.ToString();
			}
			catch(Exception ex)
			{
				ExceptionWriter.WriteToLog(2002,Constants.EM_Error_3006_SystemTest_TestEdit_Load,String.Empty,ex.Message);
				decRounded = Convert.ToDecimal(Constants.ZEROSTRING);
				this.txtObservation.Text = decRounded.ToString();
				
			}
			
		}

		/// <summary>
		/// Same rounding and fallback as for the observation, applied to the specification.
		/// </summary>
		private void txtSpecification_Validating(object sender, System.ComponentModel.CancelEventArgs e)
		{
			decimal decRounded;

			try
			{
				decRounded = System.Math.Round(Convert.ToDecimal(this.txtSpecification.Text),2);

				this.txtSpecification.Text = decRounded.ToString();
			}
			catch(Exception ex)
			{
				ExceptionWriter.WriteToLog(2002,Constants.EM_Error_3006_SystemTest_TestEdit_Load,String.Empty,ex.Message);
				decRounded = Convert.ToDecimal(Constants.ZEROSTRING);
				this.txtSpecification.Text = decRounded.ToString();
				
			}
						
		}

		/// <summary>
		/// Same rounding and fallback, applied to the (+)Tol box.
		/// </summary>
		private void txtPositiveTolerance_Validating(object sender, System.ComponentModel.CancelEventArgs e)
		{
			decimal decRounded;

			try
			{
				decRounded = System.Math.Round(Convert.ToDecimal(this.txtPositiveTolerance.Text),2);

				this.txtPositiveTolerance.Text = decRounded.ToString();
			}
			catch(Exception ex)
			{
				ExceptionWriter.WriteToLog(2002,Constants.EM_Error_3006_SystemTest_TestEdit_Load,String.Empty,ex.Message);
				decRounded = Convert.ToDecimal(Constants.ZEROSTRING);
				this.txtPositiveTolerance.Text = decRounded.ToString();
				
			}
			
		}

		/// <summary>
		/// Same rounding and fallback, applied to the (-)Tol box.
		/// </summary>
		private void txtNegativeTolerance_Validating(object sender, System.ComponentModel.CancelEventArgs e)
		{
			decimal decRounded;

			try
			{
				decRounded = System.Math.Round(Convert.ToDecimal(this.txtNegativeTolerance.Text),2);

				this.txtNegativeTolerance.Text = decRounded.ToString();
			}
			catch(Exception ex)
			{
				ExceptionWriter.WriteToLog(2002,Constants.EM_Error_3006_SystemTest_TestEdit_Load,String.Empty,ex.Message);
				decRounded = Convert.ToDecimal(Constants.ZEROSTRING);
				this.txtNegativeTolerance.Text = decRounded.ToString();
				
			}
			
		}
		
		/// <summary>
		/// Copies the form's values into the "test" table of TACommon.dsTA and sets the status from
		/// the measurements. An observation from specification minus |(-)Tol| to specification plus
		/// |(+)Tol|, inclusive, gives Normal, and one outside that band gives Action. The first
		/// save of an added test adds a row; every other save edits the existing one.
		/// </summary>
		public void UpdateCommonDataset()
		{
			try
			{
				// The new test_Id is the row count plus one: with 12 rows, the new test gets 13.
				int Test_ID = TACommon.dsTA.Tables["test"].Rows.Count;

				// A new row is created only on the first save of an added test. Later saves in the
				// same session take the edit path and look the row up by intIdValue in add mode and
				// by intId otherwise.
				if(TALaunch.blnAddTest==true && intNumberOfUpdates==0)
				{
					DataRow newRow;
					decimal specification;
					decimal observation = Convert.ToDecimal(Constants.ZEROSTRING);
					decimal negativetolerance, positivetolerance, start;
				
					decimal mergefinalnumber = 0;

					newRow = TACommon.dsTA.Tables["test"].NewRow();
	
					newRow["description"] = this.txtDesc.Text;

					newRow["comments"] = this.txtComments.Text;

					newRow["repairrecommendation"] = this.txtRepairRecommendation.Text;

					newRow["units"] = this.cboUnits.Text;
					newRow["type"] = this.cboType.Text;

					newRow["test_Id"] = ++Test_ID;
					intIdValue	=	Convert.ToInt32(newRow["test_Id"]);

					newRow["System_Id"]	= TALaunch.intSystemID;

					if(this.txtObservation.Text.Trim()=="")
					{
						observation = Convert.ToDecimal(Constants.ZEROSTRING);
						newRow["observation"] = observation;	
					}
					else
					{
						observation = Convert.ToDecimal(this.txtObservation.Text.ToString());
						newRow["observation"] = observation;	
					}
					
					if (this.txtSpecification.Text.Trim()=="")
					{
						specification = Convert.ToDecimal(Constants.ZEROSTRING);
						newRow["specification"] = specification;
					}
					else
					{
						specification = Convert.ToDecimal(this.txtSpecification.Text.ToString());
						newRow["specification"] = specification;	
					}
					
					if(this.txtPositiveTolerance.Text.Trim()=="")
					{
						positivetolerance = Convert.ToDecimal(Constants.ZEROSTRING);
						newRow["positivetolerance"] = positivetolerance;
					}
					else
					{
						positivetolerance = Convert.ToDecimal(this.txtPositiveTolerance.Text.ToString());
						newRow["positivetolerance"] = positivetolerance;	
					}
					
					if(this.txtNegativeTolerance.Text.Trim()=="")
					{
						negativetolerance = Convert.ToDecimal(Constants.ZEROSTRING);
						newRow["negativetolerance"] = negativetolerance;
					}
					else
					{
						negativetolerance = Convert.ToDecimal(this.txtNegativeTolerance.Text.ToString());
						newRow["negativetolerance"] = negativetolerance;	
					}
						// Tolerances count by size only, so -0.3 and 0.3 give the same band. With
						// specification 10, (+)Tol 0.5 and (-)Tol -0.3 the band is 9.7 to 10.5, so
						// an observation of 10.6 gives Action and 10 gives Normal.
						negativetolerance = System.Math.Abs(negativetolerance);
						positivetolerance = System.Math.Abs(positivetolerance);

						start =specification-negativetolerance;
						mergefinalnumber=specification+positivetolerance;
				
						if(observation>mergefinalnumber || observation<start)
						{
							newRow["status"] = "Action";
							// Setting cboStatus runs its handler, which copies the status into
							// strStatusCombo.
							this.cboStatus.Text = "Action";
						}
						else
							if(observation>=start && observation<=mergefinalnumber)
						{
							newRow["status"] = "Normal";
							this.cboStatus.Text = "Normal".ToString();
						}
						else
						{
							newRow["status"] = this.cboStatus.Text;
						}

					

					// AcceptChanges commits the new row at once, so it does not stay pending as an
					// added row in the DataSet.
					TACommon.dsTA.Tables["test"].Rows.Add(newRow);
					TACommon.dsTA.Tables["test"].AcceptChanges();

					intNumberOfUpdates++;

				}
				else
				{
					DataRow[] dr;
					DataRow editRow;
					decimal specification;
					decimal observation = Convert.ToDecimal(Constants.ZEROSTRING);
					decimal negativetolerance, positivetolerance, start;
				
					decimal mergefinalnumber = 0;

					// Edits find the row by intId, which is set only when a test is picked in
					// cboTestsDescription, or by intIdValue for an added test. dr[0] throws if no
					// row has that id, and the catch only logs it.
					dr = TACommon.dsTA.Tables["test"].Select("test_Id="+(TALaunch.blnAddTest ? intIdValue : intId));
					editRow = dr[0];
					editRow["description"] = this.txtDesc.Text;

					editRow["comments"] = this.txtComments.Text;

					editRow["repairrecommendation"] = this.txtRepairRecommendation.Text;

					editRow["units"] = this.cboUnits.Text;
					editRow["type"] = this.cboType.Text;

					
					if(this.txtObservation.Text.Trim()=="")
					{
						observation = Convert.ToDecimal(Constants.ZEROSTRING);
						editRow["observation"] = 0.00 ;	
					}
					else
					{
						observation = Convert.ToDecimal(this.txtObservation.Text.ToString());
						editRow["observation"] = Convert.ToDecimal(this.txtObservation.Text.ToString());	
					}
					

					if (this.txtSpecification.Text.Trim()=="")
					{
						specification = Convert.ToDecimal(Constants.ZEROSTRING);
						editRow["specification"] = 0.00;
					}
					else
					{
						specification = Convert.ToDecimal(this.txtSpecification.Text.ToString());
						editRow["specification"] = Convert.ToDecimal(this.txtSpecification.Text.ToString());	
					}

					if(this.txtPositiveTolerance.Text.Trim()=="")
					{
						positivetolerance = Convert.ToDecimal(Constants.ZEROSTRING);
						editRow["positivetolerance"] = 0.00;
					}
					else
					{
						positivetolerance = Convert.ToDecimal(this.txtPositiveTolerance.Text.ToString());
						editRow["positivetolerance"] = Convert.ToDecimal(this.txtPositiveTolerance.Text.ToString());	
					}
					
					if(this.txtNegativeTolerance.Text.Trim()=="")
					{
						negativetolerance = Convert.ToDecimal(Constants.ZEROSTRING);
						editRow["negativetolerance"] = 0.00;
					}
					else
					{
						negativetolerance = Convert.ToDecimal(this.txtNegativeTolerance.Text.ToString());
						editRow["negativetolerance"] = Convert.ToDecimal(this.txtNegativeTolerance.Text.ToString());	
					}
					negativetolerance = System.Math.Abs(negativetolerance);
					positivetolerance = System.Math.Abs(positivetolerance);

					start =specification-negativetolerance;
					mergefinalnumber=specification+positivetolerance;
				
					if(observation>mergefinalnumber || observation<start)
					{
						editRow["status"] = "Action";
						// Outside add mode, the derived status also goes into column 0 of the
						// selected dtTemporaryTA2 row, so that table matches dsTA.
						if(TALaunch.blnAddTest==false)
							TALaunch.dtTemporaryTA2.Rows[intTestNumber][0]="Action";
						this.cboStatus.Text = "Action";
					}
					else
						if(observation>=start && observation<=mergefinalnumber)
					{
						editRow["status"] = "Normal";
						if(TALaunch.blnAddTest==false)
							TALaunch.dtTemporaryTA2.Rows[intTestNumber][0]="Normal";
						this.cboStatus.Text = "Normal";
					}
					else
					{
						editRow["status"] = this.cboStatus.Text;
						if(TALaunch.blnAddTest==false)
							TALaunch.dtTemporaryTA2.Rows[intTestNumber][0]=this.cboStatus.Text;
					}
					
					editRow.AcceptChanges();

					TACommon.dsTA.Tables["test"].AcceptChanges();
					TAInspection.dtTests.AcceptChanges();
				}
			}

			catch(Exception ex)
			{
				ExceptionWriter.WriteToLog(2002,Constants.EM_Error_3006_SystemTest_TestEdit_Load,"UpdateCommonDataset",ex.Message);
			}							
		}

	/// <summary>
	/// Fills the Tech Tip tab for the selected test, in edit mode only. The test's Id from
	/// dtTestsData is used as a row index into the techtip table, so those rows must sit at the
	/// positions of their ids; an Id past the end leaves the tab blank without logging. With no
	/// inspection the label stays empty; with one, the paragraph, the search criteria and the
	/// search manual each appear under their caption, separated by blank lines.
	/// </summary>
	public void ShowTechTip()
		{
			try
			{
				// The bound check keeps the static intTestNumber inside dtTestsData.
				if(intTestNumber < TALaunch.dtTestsData.Rows.Count && TALaunch.blnAddTest==false)
					{
						DataSet ds = new DataSet();
						ds =TACommon.dsTA;


						strPara = string.Empty;
						strSISSearchCriteria = string.Empty;
						strSISSearchManual = string.Empty;
						// Cleared first, so a test without a tip shows an empty tab.
						lblTA2TechTip.Text = string.Empty;

						if(!Convert.IsDBNull(TALaunch.dtTestsData.Rows[intTestNumber]["Id"])) 
							{
								if(ds.Tables["techtip"].Rows[Convert.ToInt32(TALaunch.dtTestsData.Rows[intTestNumber]["Id"])]["para"].ToString().Trim() == string.Empty) 
									{
										strPara = string.Empty;
									}
								else
									{
										strPara = ds.Tables["techtip"].Rows[Convert.ToInt32(TALaunch.dtTestsData.Rows[intTestNumber]["Id"])]["para"].ToString().Trim();
									}
						
								if(ds.Tables["techtip"].Rows[Convert.ToInt32(TALaunch.dtTestsData.Rows[intTestNumber]["Id"])]["sissearchcriteria"].ToString().Trim() == string.Empty) 
									{
										strSISSearchCriteria = string.Empty;
									}
								else
									{
										strSISSearchCriteria = ds.Tables["techtip"].Rows[Convert.ToInt32(TALaunch.dtTestsData.Rows[intTestNumber]["Id"])]["sissearchcriteria"].ToString().Trim();
									}
						
								if(ds.Tables["techtip"].Rows[Convert.ToInt32(TALaunch.dtTestsData.Rows[intTestNumber]["Id"])]["sissearchmanual"].ToString().Trim() == string.Empty) 
									{
										strSISSearchManual = string.Empty;
									}
								else
									{
										strSISSearchManual = ds.Tables["techtip"].Rows[Convert.ToInt32(TALaunch.dtTestsData.Rows[intTestNumber]["Id"])]["sissearchmanual"].ToString().Trim();
									}
								string strTechTip = string.Empty;
								// Test Only - intInspectionId = 0
								if(TALaunch.intInspectionId == 0)
									{
										if(this.strPara.Trim() != string.Empty)
											{
												// Tip - For Only Test being performed
											}
									}
								else
									{
										string strTipsTitle = String.Empty;
										// Tips associated with a Inspection
										if(this.strPara.Trim() != string.Empty) 
											{
												strTipsTitle = this.oTALanguage.RetrieveCaption("TA:TA-036");
												// Each part is added only when present; if the
												// paragraph is empty, the text starts with the
												// blank-line separator.
												strTechTip = strTipsTitle + "\n" + this.strPara;
											}
										if(this.strSISSearchCriteria.Trim() != string.Empty) 
											{
												strTipsTitle = this.oTALanguage.RetrieveCaption("TA:TA-038");
												strTechTip = strTechTip + "\n\n" + strTipsTitle + "\n" + this.strSISSearchCriteria;
											}
										if(this.strSISSearchManual.Trim() != string.Empty) 
											{
												strTipsTitle = this.oTALanguage.RetrieveCaption("TA:TA-037");
												strTechTip = strTechTip + "\n\n" + strTipsTitle + "\n" + this.strSISSearchManual;
											}
										if(strTechTip != string.Empty)
											{
												lblTA2TechTip.Text = strTechTip;
											}
									}
							}
					}
				
			}
			catch(IndexOutOfRangeException)
			{
			}
			catch(Exception ex)
			{
				ExceptionWriter.WriteToLog(2002,Constants.EM_Error_3006_SystemTest_TestEdit_Load,"ShowTechTip",ex.Message);
			}
		}

		/// <summary>
		/// Appends the new test to dtTemporaryTA2 in the column order used by
		/// SaveTA2SystemTestData, taking values straight from the controls, and copies each value
		/// into its ForNewRow static. Column 10 gets intIdValue, the test_Id that
		/// UpdateCommonDataset gave the dsTA row, which links the two rows.
		/// </summary>
		public void AddTA2Test()
		{
			try
			{
				DataRow row = TALaunch.dtTemporaryTA2.NewRow();
				
				row[0] = this.cboStatus.Text;
				strStatusComboForNewRow = row[0].ToString();
				row[1] = this.txtDesc.Text;
				strDescriptionForNewRow = row[1].ToString();
				row[8] = this.txtComments.Text;
				strCommentsForNewRow = row[8].ToString();
				row[9] = this.txtRepairRecommendation.Text;
				strRepairrecommendationForNewRow = row[9].ToString();
				row[2] = this.cboType.Text;
				strTypeForNewRow = row[2].ToString();
				row[3] = this.cboUnits.Text;
				strUnitForNewRow = row[3].ToString();
				// The measurements go in as text, and the column types decide how they are
				// converted.
				row[4] = this.txtObservation.Text;
				strObservationForNewRow = row[4].ToString();
				row[5] = this.txtSpecification.Text;
				strSpecificationForNewRow = row[5].ToString();
				row[6] = this.txtPositiveTolerance.Text;
				strPositiveToleranceForNewRow = row[6].ToString();
				row[7] = this.txtNegativeTolerance.Text;
				strNegativeToleranceForNewRow = row[7].ToString();
				row[10] = intIdValue;

				TALaunch.dtTemporaryTA2.Rows.Add(row);

				// Commits every pending change in TALaunch.dsTemporary, not only this row.
				TALaunch.dsTemporary.AcceptChanges();
			
			}
			catch(Exception ex)
			{
				ExceptionWriter.WriteToLog(2002,Constants.EM_Error_3006_SystemTest_TestEdit_Load,String.Empty,ex.Message);
			}
		}

		/// <summary>
		/// Replaces the designer captions with ones from the language resources; the Type label and
		/// list keep their designer text.
		/// </summary>
		public void PaintScreenControlsEditTests()
		{
			try
			{
				this.lblEditTest.Text						=oTALanguage.RetrieveCaption("TA:TA-015");
				this.lblTA2Status.Text						=oTALanguage.RetrieveCaption("TA:TA-016");
				this.lblTA2Units.Text						=oTALanguage.RetrieveCaption("TA:TA-028");
				this.lblTA2Observation.Text					=oTALanguage.RetrieveCaption("TA:TA-029");
				this.lblTA2Specification.Text				=oTALanguage.RetrieveCaption("TA:TA-030");
				this.lblTA2PositiveTolerance.Text           =oTALanguage.RetrieveCaption("TA:TA-031");
				this.lblTA2NegativeTolerance.Text			=oTALanguage.RetrieveCaption("TA:TA-032");
				this.lblTA2Description.Text					=oTALanguage.RetrieveCaption("TA:TA-017");
				this.lblTA2Comments.Text					=oTALanguage.RetrieveCaption("TA:TA-018");	
				this.lblTA2Repairrecommendation.Text		=oTALanguage.RetrieveCaption("TA:TA-019");	
				this.btnSave.Text							=oTALanguage.RetrieveCaption("TA:TA-020");	
				this.EditTest.Text							=oTALanguage.RetrieveCaption("TA:TA-015");
				this.TechTip.Text							=oTALanguage.RetrieveCaption("TA:TA-035");
				

			}
			catch(Exception ex)
			{

				ExceptionWriter.WriteToLog(2002,Constants.EM_Error_3006_SystemTest_TestEdit_Load,"PaintScreenControlsEditTests",ex.Message);
			}

		}

		/// <summary>
		/// While the soft input panel is up, the scroll bar shows only on the Edit tab (index 0)
		/// and is hidden on Tech Tip (index 1); while the panel is down, its visibility is left
		/// alone.
		/// </summary>
		private void tabControl1_SelectedIndexChanged(object sender, EventArgs e)
		{
			if(this.tabControl1.SelectedIndex==0)
			{
				if(this.ipnlTA2.Enabled == true)
				{
					vsbTA2.Visible = true;
				}
				
			}
			if(this.tabControl1.SelectedIndex==1)
			{
				if(this.ipnlTA2.Enabled == true)
				{
					vsbTA2.Visible = false;
				}
			}
		}


		/// <summary>
		/// DisplayMember is set before DataSource, so the list shows descriptions as soon as it is
		/// bound.
		/// </summary>
		public void PopulateTestsDescriptionCombo()
		{
			try
			{
				this.cboTestsDescription.DisplayMember = "description";
				this.cboTestsDescription.DataSource = TALaunch.dtTestsData;
			}
			catch(Exception ex)
			{
				ExceptionWriter.WriteToLog(2002,Constants.EM_Error_3006_SystemTest_TestEdit_Load,String.Empty,ex.Message);
			}
		}

		/// <summary>
		/// Returns the distinct colName values from rows whose type_id equals strFilter (all rows
		/// when strFilter is empty), plus one empty entry, in ascending string order. For units
		/// "mm", "bar", "mm" of the wanted type it returns "", "bar", "mm". The sort compares each
		/// position with every later one and swaps, so after pass i the smallest remaining value
		/// sits at position i.
		/// </summary>
		public object[] GetDistinctValues(DataTable dtable,string colName,string strFilter)
		{
			// Store the unique values
      Hashtable hash = new Hashtable();
      // Add an empty entry so the list has a blank row
      hash.Add(String.Empty, String.Empty);
      foreach (DataRow dr in dtable.Rows)
      {
	  // Rows are matched on the type_id column, whatever colName is.
	  if(dr["type_id"].ToString()==strFilter || strFilter=="")
	  {
        // Keys are the cell objects, so equal strings collapse into one entry.
        if(!hash.ContainsKey(dr[colName]))
        {
          hash.Add(dr[colName], String.Empty);
        }
	  }
      }
      // Copy the keys to an array
      object[] array = new object[hash.Keys.Count];

      hash.Keys.CopyTo(array, 0);

      // Sort the array
      for (int i=0; i<array.Length; i++)
      {
        string min = "";
        for (int j=i+1; j<array.Length; j++)
        {
          if (array[i].ToString().CompareTo(array[j].ToString()) > 0)
          {
            // Swap variables
            min = array[i].ToString();
            array[i] = array[j].ToString();
            array[j] = min;
            
          }
        }
      }

      // Return the array
      return array;
		}

		/// <summary>
		/// Before the user switches tests, offers to save pending edits unless Save was just
		/// clicked; either answer marks the edits handled. It then sets bIsNew, so the next test
		/// loaded with an empty status starts with no status, and clears bIsSaveButtonClicked.
		/// </summary>
		private void cboTestsDescription_GotFocus(object sender, EventArgs e)
		{
			if(this.bIsSavedTA2 == false && !bIsSaveButtonClicked)
			{
				DialogResult dlgResult = oTALanguage.ShowMessage("TA:TA-023",MessageBoxButtons.YesNo);

				if(dlgResult == DialogResult.Yes)
				{
					SaveTA2SystemTestData();
				}
				bIsSavedTA2 = true;
			}
			bIsNew = true;
		
			bIsSaveButtonClicked = false;
		}

		
	}
}
