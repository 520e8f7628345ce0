using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using System.Data;
using System.Xml;
using System.IO;
using System.Runtime.InteropServices;
using TechnicalAnalysis.Literals;
using Microsoft.WindowsCE.Forms;
using TimePickerControlSample;
using OpenNetCF.Samples;
using System.Globalization; 

namespace TechnicalAnalysis
{
	/// <summary>
	/// Description : This class constructs all the screen members of the Technical Analysis application and also handles the necessary events on the screen.
	/// </summary>
	public class TALaunch : System.Windows.Forms.Form
	{
		#region Variable declarations
		/// <summary>
		/// A variable named m_TimePicker of DTPicker type is declared to support Time format.
		/// </summary>
		private DTPicker m_TimePicker;
		/// <summary>
		/// A variable named m_DateTimePicker of DTPicker type is declared to support Date format.
		/// </summary>
		private DTPicker m_DateTimePicker;	

		#region Declaration of General variables

		/// <summary>
		/// A variable named blnFocus of Boolean type is declared and initialised to false. This is set to true when the messagebox is displayed,
		/// to enable focus setting to serial number
		/// </summary>
		private bool blnFocus = false;

		/// <summary>
		/// A variable named blnTemporaryTableCreated of Boolean type is declared and initialised to false. This is set to true when 
		/// the temporary tables are created.
		/// </summary>
		public bool blnTemporaryTableCreated = false;
        	
		/// <summary>
		/// A variable named blnAddTest of Boolean Type is declared to know wheteher the AddNewTest button is clicked
		/// </summary>
		public static bool blnAddTest ;
				
		/// <summary>
		/// A variable named blnShowMessage of boolean type is declared to display the save changes message box only after populating data into the xml file.
		/// </summary>
		public bool blnShowMessage = false;

		/// <summary>
		/// A variable named blnIsExpanded of boolean type is declared to display whether a node is expanded or not.
		/// </summary>
		public bool blnIsExpanded = false;

		/// <summary>
		/// A variable named blnOpenMenuClicked is declared and initialised to false. This is set to true on clicking the menu.Open item.
		/// </summary>
		public bool blnOpenMenuClicked = false;

		
		/// <summary>
		/// A variable named blnPopulateProductCombo is declared and initialised to false.This is set to true on populating the data into the productcombo after searching the file and is set to false on clicking the combo box.
		/// </summary>
		public static bool blnPopulateProductCombo ;

		/// <summary>
		/// Variable blnResize of type bool is declared and initialised to false.
		/// </summary>
		public bool blnResize = false;

		/// <summary>
		/// A variable named bActivate is declared to activate(enable) either of the control based on the selection of combo.
		/// </summary>
		public bool bActivate = false;

		/// <summary>
		/// Variable blnMenuClicked of type bool is declared and initialised to false.
		/// </summary>
		public bool blnMenuClicked;

		/// <summary>
		/// A variable named blnTA1Clicked is declared and initialised to false. This is set to true on clicking a node under TA1.
		/// </summary>
		public static bool blnTA1Clicked ;

		/// <summary>
		/// A variable named blnTA2Clicked is declared and initialised to false. This is set to true on clicking a node under TA2.
		/// </summary>
		public static bool blnTA2Clicked ;

		/// <summary>
		/// A variable named blnDailyClicked is declared and initialised to false. This is set to true on clicking a node under Daily.
		/// </summary>
		public static bool blnDailyClicked ;

		/// <summary>
		/// A variable named blnPMClicked is declared and initialised to false. This is set to true on clicking a node under PM.
		/// </summary>
		public static bool blnPMClicked;

		/// <summary>
		/// A variable named blnOverallSystemClicked is declared and initialised to false. This is set to true on clicking a node named Overall System Status.
		/// </summary>
		public bool blnOverallSystemClicked;

		/// <summary>
		/// Variable intCurrentRowNumber declared as int and initialised to 0.
		/// </summary>
		public static int intCurrentRowNumber;

		/// <summary>
		/// Variable intNumberOfUpdates is declared and initialised to 0.This variable refers to the number of changes made in a ta file in the current session.
		/// </summary>
		public int intNumberOfUpdates = 0;

		/// <summary>
		/// Variable intCount declared as int and initialised to 1.
		/// </summary>
		public int intCount = 1;

		/// <summary>
		/// A variable named intInspectionId is declared as int and initialised to 0 to store a selected inspection id.
		/// </summary>
		public static int intInspectionId ;

		/// <summary>
		/// A variable named intSystemID is declared as int and initialised to 0 to store a selected system id.
		/// </summary>
		public static int intSystemID ;

		/// <summary>
		/// A variable named intSystemIDTemp is declared as int and initialised to 0 to store a selected system id.
		/// </summary>
		public int intSystemIDTemp ;
		
		/// <summary>
		/// Variable strXMLFileName of string variable is declared.
		/// </summary>
		public string strXMLFileName ;

		/// <summary>
		/// A variable named strRegistryXMLLocation is declared to store the registry file path.
		/// </summary>
		public string strRegistryXMLLocation;

		/// <summary>
		/// A variable named strStatus is declared as string and initialised as NEW.
		/// </summary>
		public string strStatus;

		/// <summary>
		///  A variable named strFileOpenPath is declared as string and initialised as string.empty.
		/// </summary>
		public string strFileOpenPath;

		/// <summary>
		/// A variable named strSerialNumber is declared as string and initialised as NEW to store a selected serial number.
		/// </summary>
		public string strSerialNumber;

		/// <summary>
		/// Variable strSelectedIndex of string variable is declared.
		/// </summary>
		public string strSelectedIndex;

		#endregion

		#region Declaration of variables from the XML classes

		/// <summary>
		/// Variable oTALanguage of type TALanguage is declared for accessing it from TALanguage class.
		/// </summary>
		TALanguage oTALanguage = new TALanguage();

		/// <summary>
		/// Variable oTAXMLAccess of type TAXMLAccess is declared for accessing it from TAXMLAccess class.
		/// </summary>
		TAXMLAccess oTAXMLAccess = new TAXMLAccess();

		/// <summary>
		/// Declare references for the xml classes.
		/// </summary>
		TACommon oTACommon = new TACommon();
		TANavigation oTANavigation = new TANavigation();
		TAProductFamily oTAProductFamily = new TAProductFamily();
		TAInspection oTAInspection = new TAInspection();
		TAMain oTAMain = new TAMain();
		TAHeader oTAHeader = new TAHeader();

		#endregion

		#region Declaration of variables that will have associated member variables.
		/// <summary>
		/// dsTemporary  of type DataSet is declared as static so that it can be shared across all instances.
		/// </summary>
		public static DataSet dsTemporary=new DataSet();
		/// <summary>
        ///  dtTemporaryTA1 of type DataTable is declared as static so that it can be shared across all instances.
		/// </summary>
		public static DataTable dtTemporaryTA1 = new DataTable();
		/// <summary>
		/// dtTemporaryTA2 of type DataTable is declared as static so that it can be shared across all instances.
		/// </summary>
		public static DataTable dtTemporaryTA2 = new DataTable();

		/// <summary>
		/// dtTemporaryDaily of type DataTable is declared as static so that it can be shared across all instances.
		/// </summary>
		public static DataTable dtTemporaryDaily = new DataTable();

		/// <summary>
		/// dtTemporaryPM of type DataTable is declared as static so that it can be shared across all instances.
		/// </summary>
		public static DataTable dtTemporaryPM = new DataTable();
		
		/// <summary>
		/// dsRegistryXML of DataSet type is declared as static so that its value can be accessed across all instances
		/// </summary>
		public static DataSet dsRegistryXML = new DataSet();
		
		/// <summary>
		/// Variable strStatusValueForTA1TestsEdit of string variable is declared as static
		/// </summary>
		public static string strStatusValueForTA1TestsEdit;
		/// <summary>
		///  Variable strDescriptionValueForTA1TestsEdit of string variable is declared as static
		/// </summary>
		public static string strDescriptionValueForTA1TestsEdit;
		/// <summary>
		/// Variable strCommentsValueForTA1TestsEdit of string variable is declared as static.
		/// </summary>
		public static string strCommentsValueForTA1TestsEdit;
		/// <summary>
		/// Variable strRepairrecommendationValueForTA1TestsEdit of string variable is declared as static.
		/// </summary>
		public static string strRepairrecommendationValueForTA1TestsEdit;

		/// <summary>
		/// Variable strStatusValueForTA2TestsEdit of string variable is declared as static.
		/// </summary>
		public static string strStatusValueForTA2TestsEdit;
		/// <summary>
		/// Variable strDescriptionValueForTA2TestsEdit of string variable is declared as static.
		/// </summary>
		public static string strDescriptionValueForTA2TestsEdit;
		/// <summary>
		/// Variable strCommentsValueForTA2TestsEdit of string variable is declared as static.
		/// </summary>
		public static string strCommentsValueForTA2TestsEdit;
		/// <summary>
		/// Variable strRepairrecommendationValueForTA2TestsEdit of string variable is declared as static.
		/// </summary>
		public static string strRepairrecommendationValueForTA2TestsEdit;
		/// <summary>
		/// Variable strTypeValueForTA2TestsEdit of string variable is declared as static.
		/// </summary>
		public static string strTypeValueForTA2TestsEdit;
		/// <summary>
		/// Variable strUnitsValueForTA2TestsEdit of string variable is declared as static.
		/// </summary>
		public static string strUnitsValueForTA2TestsEdit;
		/// <summary>
		/// Variable decSpecsValueForTA2TestsEdit of decimal variable is declared as static.
		/// </summary>
		public static decimal decSpecsValueForTA2TestsEdit;
		/// <summary>
		/// Variable decObserValueForTA2TestsEdit of decimal variable is declared as static.
		/// </summary>
		public static decimal decObserValueForTA2TestsEdit;
		/// <summary>
		/// Variable decPositiveToleranceForTA2TestsEdit of decimal variable is declared as static.
		/// </summary>
		public static decimal decPositiveToleranceForTA2TestsEdit;
		/// <summary>
		/// Variable decNegativeToleranceForTA2TestsEdit of decimal variable is declared as static.
		/// </summary>
		public static decimal decNegativeToleranceForTA2TestsEdit;
		/// <summary>
		/// Variable strStatusValueForDailyTestsEdit of string variable is declared as static.
		/// </summary>
		public static string strStatusValueForDailyTestsEdit;
		/// <summary>
		/// Variable strDescriptionValueForDailyTestsEdit of string variable is declared as static.
		/// </summary>
		public static string strDescriptionValueForDailyTestsEdit;
		/// <summary>
		/// Variable strCommentsValueForDailyTestsEdit of string variable is declared as static.
		/// </summary>
		public static string strCommentsValueForDailyTestsEdit;
		/// <summary>
		/// Variable strRepairrecommendationValueForDailyTestsEdit of string variable is declared as static.
		/// </summary>
		public static string strRepairrecommendationValueForDailyTestsEdit;

		/// <summary>
		/// Variable strStatusValueForPMTestsEdit of string variable is declared as static.
		/// </summary>
		public static string strStatusValueForPMTestsEdit;
		/// <summary>
		/// Variable strDescriptionValueForPMTestsEdit of string variable is declared as static.
		/// </summary>
		public static string strDescriptionValueForPMTestsEdit;
		/// <summary>
		/// Variable strCommentsValueForPMTestsEdit of string variable is declared as static.
		/// </summary>
		public static string strCommentsValueForPMTestsEdit;
		/// <summary>
		/// Variable strRepairrecommendationValueForPMTestsEdit of string variable is declared as static.
		/// </summary>
		public static string strRepairrecommendationValueForPMTestsEdit;

		/// <summary>
		/// A variable named dtHeader is declared as static of DataTable type so that it can be accessed from other classes.
		/// </summary>
		public static DataTable dtHeader;

		/// <summary>
		/// dtTestsData of DataTable type is declared as static so that it can be accessed across all instances.
		/// </summary>
		public static DataTable dtTestsData;
		
		/// <summary>
		/// dtDescription of DataTable type is declared to store the test data of AnalyticalTempNew table.
		/// </summary>
		public static DataTable dtDescription;

		/// <summary>
		/// Variable blnIsDirtyFlag of boolean variable is declared as static.
		/// </summary>
		public static bool blnIsDirtyFlag = false;

		/// <summary>
		/// Variable  blnClosed of boolean variable is declared as static.
		/// </summary>
		public static bool blnClosed = true;

		/// <summary>
		///  Variable blnHeaderTabClicked of boolean variable is declared as static.
		/// </summary>
		public static bool blnHeaderTabClicked = true;

		/// <summary>
		/// Variable strLastSavePath of string variable is declared as static.
		/// </summary>
		public static string strLastSavePath = string.Empty;

		/// <summary>
		/// Variable strDefaultFileName of string variable is declared as static.
		/// </summary>
		public static string strDefaultFileName = string.Empty;

		/// <summary>
		/// Variable blnIndexChange of boolean variable is declared as static.
		/// </summary>
		private static bool blnIndexChange = false;

		#endregion
		
		#region Declaration of Menus

		/// <summary>
		/// Variable mnuExit  of MenuItem type is declared for Exit menu item.
		/// </summary>
		private System.Windows.Forms.MenuItem mnuExit;

		/// <summary>
		/// Variable mnuView of MenuItem type is declared for View menu item.
		/// </summary>
		private System.Windows.Forms.MenuItem mnuView;

		/// <summary>
		///  Variable mnuPreferences of MenuItem type is declared for Help menu item.
		/// </summary>
		private System.Windows.Forms.MenuItem mnuPreferences;

		/// <summary>
		/// Variable mnuHelp of MenuItem type is declared for Help menu item.
		/// </summary>
		private System.Windows.Forms.MenuItem mnuHelp;

		/// <summary>
		/// Variable mnuContents of MenuItem type is declared for Contents menu item.
		/// </summary>
		private System.Windows.Forms.MenuItem mnuContents;
		
		/// <summary>
		/// Variable mnuSeparator  of MenuItem type is declared for Separator menu item.
		/// </summary>
		private System.Windows.Forms.MenuItem mnuSeparator;

		/// <summary>
		///  Variable mnuSaveAs of MenuItem type is declared for Save As menu item.
		/// </summary>
		private System.Windows.Forms.MenuItem mnuSaveAs;
		
		#endregion
	
		#region Declaration of tabcontrol

		/// <summary>
		/// Variable vsbLaunch of VSBLaunch type is declared for a vertical scroll.
		/// </summary>
		private System.Windows.Forms.VScrollBar vsbLaunch;

		/// <summary>
		/// Variable pnlHeaderDescription of pnlHeaderDescription type is declared for headerdescription panel.
		/// </summary>
		private System.Windows.Forms.Panel pnlHeaderDescription;

		/// <summary>
		/// Variable lblHeaderDescription  of Label type is declared for a label control.
		/// </summary>
		private System.Windows.Forms.Label lblHeaderDescription;

		/// <summary>
		/// Variable mainMenu1 of MainMenu type is declared to determine the menu type.
		/// </summary>
		private System.Windows.Forms.MainMenu mainMenu1;

		/// <summary>
		/// Variable mnuFile of MenuItem type is declared for File menu item.
		/// </summary>
		private System.Windows.Forms.MenuItem mnuFile;

		/// <summary>
		/// Variable mnuOpen of MenuItem type is declared for Open menu item.
		/// </summary>
		private System.Windows.Forms.MenuItem mnuOpen;

		/// <summary>
		/// Variable mnuSave of MenuItem type is declared for Save menu item.
		/// </summary>
		private System.Windows.Forms.MenuItem mnuSave;

		/// <summary>
		/// Variable tabTAControl of TabControl type is declared for tabTAControl.
		/// </summary>
		private System.Windows.Forms.TabControl tabTAControl;

		/// <summary>
		/// Variable tabpageHeader of TabPage type is declared for headers tab page.
		/// </summary>
		private System.Windows.Forms.TabPage tabpageHeader;

		/// <summary>
		/// Variable tabpageTestsNavigation of TabPage type is declared for tests navigation tab page.
		/// </summary>
		private System.Windows.Forms.TabPage tabpageTestsNavigation;

		/// <summary>
		/// Variable pnlHeader of Panel type is declared for headers panel.
		/// </summary>
		private System.Windows.Forms.Panel pnlHeader;

		/// <summary>
		/// Variable cboUnits of ComboBox type is declared for temperature units.
		/// </summary>
		private System.Windows.Forms.ComboBox cboUnits;

		/// <summary>
		/// Variable lblDate of Label type is declared for date label control.
		/// </summary>
		private System.Windows.Forms.Label lblDate;

		/// <summary>
		/// Variable lblTime of Label type is declared for time label control.
		/// </summary>
		private System.Windows.Forms.Label lblTime;

		/// <summary>
		/// Variable txtTemperature of TextBox type is declared for temperature text box.
		/// </summary>
		private System.Windows.Forms.TextBox txtTemperature;

		/// <summary>
		/// Variable txtCustomer of TextBox type is declared for customer text box.
		/// </summary>
		private System.Windows.Forms.TextBox txtCustomer;

		/// <summary>
		/// Variable lblCustomer of Label type is declared for customer label control.
		/// </summary>
		private System.Windows.Forms.Label lblCustomer;

		/// <summary>
		/// Variable txtDealerCode of TextBox type is declared for dealer code text box.
		/// </summary>
		private System.Windows.Forms.TextBox txtDealerCode;

		/// <summary>
		/// Variable lblDealerCode of Label type is declared for dealer code label control.
		/// </summary>
		private System.Windows.Forms.Label lblDealerCode;

		/// <summary>
		/// Variable txtModel of TextBox type is declared for model text box.
		/// </summary>
		private System.Windows.Forms.TextBox txtModel;

		/// <summary>
		/// Variable lblModel of Label type is declared for model label control.
		/// </summary>
		private System.Windows.Forms.Label lblModel;

		/// <summary>
		/// Variable txtSerialNumber of TextBox type is declared for serial number text box.
		/// </summary>
		private System.Windows.Forms.TextBox txtSerialNumber;

		/// <summary>
		/// Variable lblSerialNumber of Label type is declared for serial number label control.
		/// </summary>
		private System.Windows.Forms.Label lblSerialNumber;

		/// <summary>
		/// Variable pnlInspection of Panel type is declared for inspection panel.
		/// </summary>
		private System.Windows.Forms.Panel pnlInspection;

		/// <summary>
		/// Variable tvwInspections of TreeView type is declared for tree view.
		/// </summary>
		private System.Windows.Forms.TreeView tvwInspections;

		/// <summary>
		/// Variable cboProductFamily of ComboBox type is declared for Product Family combo box.
		/// </summary>
		public System.Windows.Forms.ComboBox cboProductFamily ;

		/// <summary>
		/// Variable pnlTests of Panel type is declared for tests panel.
		/// </summary>
		private System.Windows.Forms.Panel pnlTests;

		/// <summary>
		/// Variable lblDefaultFormDescription  of Label type is declared for a label control.
		/// </summary>
		private System.Windows.Forms.Label lblDefaultFormDescription;

		/// <summary>
		/// Variable dgrTests of DataGrid type is declared for data grid.
		/// </summary>
		public System.Windows.Forms.DataGrid dgrTests ;

		/// <summary>
		/// Variable txtInspector of TextBox type is declared for inspector text box.
		/// </summary>
		private System.Windows.Forms.TextBox txtInspector;

		/// <summary>
		/// Variable lblInspector of Label type is declared for inspector label control.
		/// </summary>
		private System.Windows.Forms.Label lblInspector;

		/// <summary>
		/// Variable txtWorkOrder of TextBox type is declared for Work Order text box.
		/// </summary>
		private System.Windows.Forms.TextBox txtWorkOrder;

		/// <summary>
		/// Variable lblWorkOrder of Label type is declared for Work Order label control.
		/// </summary>
		private System.Windows.Forms.Label lblWorkOrder;

		/// <summary>
		/// Variable lblTemperature of Label type is declared for temperature label control.
		/// </summary>
		private System.Windows.Forms.Label lblTemperature;

		/// <summary>
		/// Variable pnlDefaultForm of Panel type is declared for default panel.
		/// </summary>
		private System.Windows.Forms.Panel pnlDefaultForm;

		/// <summary>
		/// Variable lblDefaultForm of Label type is declared for default form label control.
		/// </summary>
		private System.Windows.Forms.Label lblDefaultForm;

		/// <summary>
		/// Variable lblBeginusingTA of Label type is declared for begin using TA label control.
		/// </summary>
		private System.Windows.Forms.Label lblBeginusingTA;

		/// <summary>
		/// Variable btnAddNewtest of Button type is declared for add new test button.
		/// </summary>
		private System.Windows.Forms.Button btnAddNewtest;

		/// <summary>
		/// Declaration of the input panel control.
		/// </summary>
		private Microsoft.WindowsCE.Forms.InputPanel ipnlLaunch;
		#endregion

		#region Declaration of methods, member variables and objects

		/// <summary>
		/// Variable handler of DataGridEvenOddHandler is declared to set the cell backcolor.
		/// </summary>
		private DataGridEvenOddHandler handler;

		/// <summary>
		/// Variable bindingManager of System.Windows.Forms.BindingManagerBase type  is declared.
		/// </summary>
		private System.Windows.Forms.BindingManagerBase bindingManager;

        private Label lbTime;
        private Label lbDate;
        private Label lblSMU;
        private TextBox txtSMU;
        private ComboBox cboSMUOption;
        private Label lblManufacturer;
        private Label lblSpecifyOther;
        private ComboBox cboManufacturer;
        private TextBox txtSpecifyOther;
        private ImageList ImageListControl;

		#endregion

		#endregion

		#region Constructor

		/// <summary>
		/// This is the constructor of TALaunch class which is called first when an object is created
		/// for this class. That inturn result in calling InitializeComponent method.
		/// </summary>
		public TALaunch()
		{
			// These defaults must be set before InitializeComponent. Control events raised while
			// the form is built, and later in Load, test strStatus for NEW and strSelectedIndex
			// for "FROM NEW".
			strStatus="NEW";
			dsRegistryXML = new DataSet();
			strSelectedIndex="FROM NEW";
			strXMLFileName=string.Empty;
			blnShowMessage = false;
			intCount=0;
			intInspectionId=0;

			InitializeComponent();
			// The pickers wrap the date and time labels, so those labels must already exist from
			// InitializeComponent.
			m_DateTimePicker=new DTPicker (lbDate,DTPickerFormat.DatePicker);
			m_TimePicker=new DTPicker (lbTime,DTPickerFormat.TimePicker);
			m_TimePicker.Click += new EventHandler(m_TimePicker_Click); 
			handler=new DataGridEvenOddHandler(dgrTests);
            tvwInspections.ImageList = ImageListControl;
		}
		
		#endregion

		#region Dispose method

		/// <summary>
		/// This is the implementation of dispose method.
		/// </summary>
		/// <param name="disposing"></param>
		protected override void Dispose( bool disposing )
		{
			base.Dispose( disposing );
		}

		#endregion

		#region Windows Form Designer generated code
		
		#region Method InitializeComponent
		/// <summary>
		/// This method contains initial construction of screen members, intialising variables and defining custom event handlers.
		/// </summary>
		private void InitializeComponent()
		{
            System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(TALaunch));
            this.mainMenu1 = new System.Windows.Forms.MainMenu();
            this.mnuFile = new System.Windows.Forms.MenuItem();
            this.mnuOpen = new System.Windows.Forms.MenuItem();
            this.mnuSave = new System.Windows.Forms.MenuItem();
            this.mnuSaveAs = new System.Windows.Forms.MenuItem();
            this.mnuSeparator = new System.Windows.Forms.MenuItem();
            this.mnuExit = new System.Windows.Forms.MenuItem();
            this.mnuView = new System.Windows.Forms.MenuItem();
            this.mnuPreferences = new System.Windows.Forms.MenuItem();
            this.mnuHelp = new System.Windows.Forms.MenuItem();
            this.mnuContents = new System.Windows.Forms.MenuItem();
            this.tabTAControl = new System.Windows.Forms.TabControl();
            this.tabpageHeader = new System.Windows.Forms.TabPage();
            this.pnlHeaderDescription = new System.Windows.Forms.Panel();
            this.lblHeaderDescription = new System.Windows.Forms.Label();
            this.vsbLaunch = new System.Windows.Forms.VScrollBar();
            this.pnlHeader = new System.Windows.Forms.Panel();
            this.txtSerialNumber = new System.Windows.Forms.TextBox();
            this.txtCustomer = new System.Windows.Forms.TextBox();
            this.txtModel = new System.Windows.Forms.TextBox();
            this.txtDealerCode = new System.Windows.Forms.TextBox();
            this.lbDate = new System.Windows.Forms.Label();
            this.lbTime = new System.Windows.Forms.Label();
            this.txtInspector = new System.Windows.Forms.TextBox();
            this.txtWorkOrder = new System.Windows.Forms.TextBox();
            this.txtTemperature = new System.Windows.Forms.TextBox();
            this.cboUnits = new System.Windows.Forms.ComboBox();
            this.txtSMU = new System.Windows.Forms.TextBox();
            this.cboSMUOption = new System.Windows.Forms.ComboBox();
            this.cboManufacturer = new System.Windows.Forms.ComboBox();
            this.txtSpecifyOther = new System.Windows.Forms.TextBox();
            this.lblSpecifyOther = new System.Windows.Forms.Label();
            this.lblManufacturer = new System.Windows.Forms.Label();
            this.lblSMU = new System.Windows.Forms.Label();
            this.lblSerialNumber = new System.Windows.Forms.Label();
            this.lblCustomer = new System.Windows.Forms.Label();
            this.lblModel = new System.Windows.Forms.Label();
            this.lblDealerCode = new System.Windows.Forms.Label();
            this.lblDate = new System.Windows.Forms.Label();
            this.lblTime = new System.Windows.Forms.Label();
            this.lblInspector = new System.Windows.Forms.Label();
            this.lblWorkOrder = new System.Windows.Forms.Label();
            this.lblTemperature = new System.Windows.Forms.Label();
            this.tabpageTestsNavigation = new System.Windows.Forms.TabPage();
            this.pnlTests = new System.Windows.Forms.Panel();
            this.lblBeginusingTA = new System.Windows.Forms.Label();
            this.btnAddNewtest = new System.Windows.Forms.Button();
            this.pnlDefaultForm = new System.Windows.Forms.Panel();
            this.lblDefaultForm = new System.Windows.Forms.Label();
            this.lblDefaultFormDescription = new System.Windows.Forms.Label();
            this.dgrTests = new System.Windows.Forms.DataGrid();
            this.pnlInspection = new System.Windows.Forms.Panel();
            this.tvwInspections = new System.Windows.Forms.TreeView();
            this.cboProductFamily = new System.Windows.Forms.ComboBox();
            this.ipnlLaunch = new Microsoft.WindowsCE.Forms.InputPanel();
            this.ImageListControl = new System.Windows.Forms.ImageList();
            this.mainMenu1.MenuItems.Add(this.mnuFile);
            this.mainMenu1.MenuItems.Add(this.mnuView);
            this.mainMenu1.MenuItems.Add(this.mnuHelp);
            this.mnuFile.MenuItems.Add(this.mnuOpen);
            this.mnuFile.MenuItems.Add(this.mnuSave);
            this.mnuFile.MenuItems.Add(this.mnuSaveAs);
            this.mnuFile.MenuItems.Add(this.mnuSeparator);
            this.mnuFile.MenuItems.Add(this.mnuExit);
            this.mnuFile.Text = "File";
            this.mnuOpen.Text = "Open";
            this.mnuOpen.Click += new System.EventHandler(this.mnuOpen_Click);
            this.mnuSave.Text = "Save";
            this.mnuSave.Click += new System.EventHandler(this.mnuSave_Click);
            this.mnuSaveAs.Text = "Save As";
            this.mnuSaveAs.Click += new System.EventHandler(this.mnuSaveAs_Click);
            this.mnuSeparator.Text = "-";
            this.mnuExit.Text = "Exit";
            this.mnuExit.Click += new System.EventHandler(this.mnuExit_Click);
            this.mnuView.MenuItems.Add(this.mnuPreferences);
            this.mnuView.Text = "View";
            this.mnuPreferences.Text = "Preferences";
            this.mnuPreferences.Click += new System.EventHandler(this.mnuPreferences_Click);
            this.mnuHelp.MenuItems.Add(this.mnuContents);
            this.mnuHelp.Text = "Help";
            this.mnuContents.Text = "Contents";
            this.mnuContents.Click += new System.EventHandler(this.mnuContents_Click);
            // 
            // tabTAControl
            // 
            this.tabTAControl.Controls.Add(this.tabpageHeader);
            this.tabTAControl.Controls.Add(this.tabpageTestsNavigation);
            this.tabTAControl.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold);
            this.tabTAControl.SelectedIndex = 0;
            this.tabTAControl.Size = new System.Drawing.Size(250, 302);
            // 
            // tabpageHeader
            // 
            this.tabpageHeader.Controls.Add(this.pnlHeaderDescription);
            this.tabpageHeader.Controls.Add(this.vsbLaunch);
            this.tabpageHeader.Controls.Add(this.pnlHeader);
            this.tabpageHeader.Location = new System.Drawing.Point(4, 4);
            this.tabpageHeader.Size = new System.Drawing.Size(242, 276);
            this.tabpageHeader.Text = "Header";
            // 
            // pnlHeaderDescription
            // 
            this.pnlHeaderDescription.BackColor = System.Drawing.Color.Gold;
            this.pnlHeaderDescription.Controls.Add(this.lblHeaderDescription);
            this.pnlHeaderDescription.Location = new System.Drawing.Point(-1, 0);
            this.pnlHeaderDescription.Size = new System.Drawing.Size(241, 20);
            // 
            // lblHeaderDescription
            // 
            this.lblHeaderDescription.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold);
            this.lblHeaderDescription.Location = new System.Drawing.Point(8, 4);
            this.lblHeaderDescription.Size = new System.Drawing.Size(224, 14);
            this.lblHeaderDescription.Text = "Header Information";
            // 
            // vsbLaunch
            // 
            this.vsbLaunch.Location = new System.Drawing.Point(226, 22);
            this.vsbLaunch.Maximum = 30;
            this.vsbLaunch.Size = new System.Drawing.Size(14, 230);
            this.vsbLaunch.ValueChanged += new System.EventHandler(this.vsbLaunch_ValueChanged);
            // 
            // pnlHeader
            // 
            this.pnlHeader.BackColor = System.Drawing.Color.Beige;
            this.pnlHeader.Controls.Add(this.txtSerialNumber);
            this.pnlHeader.Controls.Add(this.txtCustomer);
            this.pnlHeader.Controls.Add(this.txtModel);
            this.pnlHeader.Controls.Add(this.txtDealerCode);
            this.pnlHeader.Controls.Add(this.lbDate);
            this.pnlHeader.Controls.Add(this.lbTime);
            this.pnlHeader.Controls.Add(this.txtInspector);
            this.pnlHeader.Controls.Add(this.txtWorkOrder);
            this.pnlHeader.Controls.Add(this.txtTemperature);
            this.pnlHeader.Controls.Add(this.cboUnits);
            this.pnlHeader.Controls.Add(this.txtSMU);
            this.pnlHeader.Controls.Add(this.cboSMUOption);
            this.pnlHeader.Controls.Add(this.cboManufacturer);
            this.pnlHeader.Controls.Add(this.txtSpecifyOther);
            this.pnlHeader.Controls.Add(this.lblSpecifyOther);
            this.pnlHeader.Controls.Add(this.lblManufacturer);
            this.pnlHeader.Controls.Add(this.lblSMU);
            this.pnlHeader.Controls.Add(this.lblSerialNumber);
            this.pnlHeader.Controls.Add(this.lblCustomer);
            this.pnlHeader.Controls.Add(this.lblModel);
            this.pnlHeader.Controls.Add(this.lblDealerCode);
            this.pnlHeader.Controls.Add(this.lblDate);
            this.pnlHeader.Controls.Add(this.lblTime);
            this.pnlHeader.Controls.Add(this.lblInspector);
            this.pnlHeader.Controls.Add(this.lblWorkOrder);
            this.pnlHeader.Controls.Add(this.lblTemperature);
            this.pnlHeader.Location = new System.Drawing.Point(-1, 19);
            this.pnlHeader.Size = new System.Drawing.Size(244, 254);
            // 
            // txtSerialNumber
            // 
            this.txtSerialNumber.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular);
            this.txtSerialNumber.Location = new System.Drawing.Point(16, 23);
            this.txtSerialNumber.MaxLength = 8;
            this.txtSerialNumber.Size = new System.Drawing.Size(98, 21);
            this.txtSerialNumber.Text = "";
            this.txtSerialNumber.LostFocus += new System.EventHandler(this.txtSerialNumber_LostFocus);
            this.txtSerialNumber.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txtSerialNumber_KeyPress);
            this.txtSerialNumber.TextChanged += new System.EventHandler(this.txtSerialNumber_TextChanged);
            // 
            // txtCustomer
            // 
            this.txtCustomer.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular);
            this.txtCustomer.Location = new System.Drawing.Point(125, 23);
            this.txtCustomer.Size = new System.Drawing.Size(98, 21);
            this.txtCustomer.Text = "";
            this.txtCustomer.TextChanged += new System.EventHandler(this.txtCustomer_TextChanged);
            // 
            // txtModel
            // 
            this.txtModel.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular);
            this.txtModel.Location = new System.Drawing.Point(16, 63);
            this.txtModel.MaxLength = 50;
            this.txtModel.Size = new System.Drawing.Size(98, 21);
            this.txtModel.Text = "";
            this.txtModel.TextChanged += new System.EventHandler(this.txtModel_TextChanged);
            // 
            // txtDealerCode
            // 
            this.txtDealerCode.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular);
            this.txtDealerCode.Location = new System.Drawing.Point(125, 63);
            this.txtDealerCode.Size = new System.Drawing.Size(98, 21);
            this.txtDealerCode.Text = "";
            this.txtDealerCode.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txtDealerCode_KeyPress);
            this.txtDealerCode.TextChanged += new System.EventHandler(this.txtDealerCode_TextChanged);
            // 
            // lbDate
            // 
            this.lbDate.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular);
            this.lbDate.Location = new System.Drawing.Point(16, 103);
            this.lbDate.Size = new System.Drawing.Size(98, 22);
            // 
            // lbTime
            // 
            this.lbTime.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular);
            this.lbTime.Location = new System.Drawing.Point(125, 103);
            this.lbTime.Size = new System.Drawing.Size(98, 21);
            // 
            // txtInspector
            // 
            this.txtInspector.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular);
            this.txtInspector.Location = new System.Drawing.Point(16, 143);
            this.txtInspector.Size = new System.Drawing.Size(98, 21);
            this.txtInspector.Text = "";
            this.txtInspector.TextChanged += new System.EventHandler(this.txtInspector_TextChanged);
            // 
            // txtWorkOrder
            // 
            this.txtWorkOrder.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular);
            this.txtWorkOrder.Location = new System.Drawing.Point(125, 144);
            this.txtWorkOrder.Size = new System.Drawing.Size(98, 21);
            this.txtWorkOrder.Text = "";
            this.txtWorkOrder.TextChanged += new System.EventHandler(this.txtWorkOrder_TextChanged);
            // 
            // txtTemperature
            // 
            this.txtTemperature.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular);
            this.txtTemperature.Location = new System.Drawing.Point(16, 188);
            this.txtTemperature.MaxLength = 6;
            this.txtTemperature.Size = new System.Drawing.Size(56, 21);
            this.txtTemperature.Text = "";
            this.txtTemperature.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txtTemperature_KeyPress);
            this.txtTemperature.TextChanged += new System.EventHandler(this.txtTemperature_TextChanged);
            // 
            // cboUnits
            // 
            this.cboUnits.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular);
            this.cboUnits.Items.Add("C");
            this.cboUnits.Items.Add("F");
            this.cboUnits.Location = new System.Drawing.Point(74, 188);
            this.cboUnits.Size = new System.Drawing.Size(40, 21);
            this.cboUnits.SelectedIndexChanged += new System.EventHandler(this.cboUnits_SelectedIndexChanged);
            // 
            // txtSMU
            // 
            this.txtSMU.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular);
            this.txtSMU.Location = new System.Drawing.Point(125, 188);
            this.txtSMU.MaxLength = 8;
            this.txtSMU.Size = new System.Drawing.Size(56, 21);
            this.txtSMU.Text = "";
            this.txtSMU.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txtSMU_KeyPress);
            this.txtSMU.TextChanged += new System.EventHandler(this.txtSMU_TextChanged);
            // 
            // cboSMUOption
            // 
            this.cboSMUOption.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular);
            this.cboSMUOption.Items.Add("Hrs");
            this.cboSMUOption.Items.Add("Kms");
            this.cboSMUOption.Items.Add("Mi");
            this.cboSMUOption.Location = new System.Drawing.Point(184, 188);
            this.cboSMUOption.Size = new System.Drawing.Size(40, 21);
            this.cboSMUOption.SelectedIndexChanged += new System.EventHandler(this.cboSMUOption_SelectedIndexChanged);
            // 
            // cboManufacturer
            // 
            this.cboManufacturer.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular);
            this.cboManufacturer.Items.Add("Bellatec Inc.");
            this.cboManufacturer.Items.Add("Others");
            this.cboManufacturer.Location = new System.Drawing.Point(16, 228);
            this.cboManufacturer.Size = new System.Drawing.Size(98, 21);
            this.cboManufacturer.SelectedValueChanged += new System.EventHandler(this.cboManufacturer_SelectedValueChanged);
            this.cboManufacturer.SelectedIndexChanged += new System.EventHandler(this.cboManufacturer_SelectedIndexChanged);
            // 
            // txtSpecifyOther
            // 
            this.txtSpecifyOther.BackColor = System.Drawing.Color.LightGray;
            this.txtSpecifyOther.Enabled = false;
            this.txtSpecifyOther.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular);
            this.txtSpecifyOther.Location = new System.Drawing.Point(125, 228);
            this.txtSpecifyOther.Size = new System.Drawing.Size(98, 21);
            this.txtSpecifyOther.Text = "";
            this.txtSpecifyOther.TextChanged += new System.EventHandler(this.txtSpecifyOther_TextChanged);
            // 
            // lblSpecifyOther
            // 
            this.lblSpecifyOther.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold);
            this.lblSpecifyOther.Location = new System.Drawing.Point(125, 210);
            this.lblSpecifyOther.Size = new System.Drawing.Size(88, 16);
            this.lblSpecifyOther.Text = "Specify";
            // 
            // lblManufacturer
            // 
            this.lblManufacturer.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold);
            this.lblManufacturer.Location = new System.Drawing.Point(16, 210);
            this.lblManufacturer.Size = new System.Drawing.Size(87, 16);
            this.lblManufacturer.Text = "Manufacturer";
            // 
            // lblSMU
            // 
            this.lblSMU.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold);
            this.lblSMU.Location = new System.Drawing.Point(125, 167);
            this.lblSMU.Size = new System.Drawing.Size(93, 16);
            this.lblSMU.Text = "SMU";
            // 
            // lblSerialNumber
            // 
            this.lblSerialNumber.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold);
            this.lblSerialNumber.ForeColor = System.Drawing.Color.Black;
            this.lblSerialNumber.Location = new System.Drawing.Point(16, 7);
            this.lblSerialNumber.Size = new System.Drawing.Size(106, 16);
            this.lblSerialNumber.Text = "Serial Number";
            // 
            // lblCustomer
            // 
            this.lblCustomer.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold);
            this.lblCustomer.ForeColor = System.Drawing.Color.Black;
            this.lblCustomer.Location = new System.Drawing.Point(125, 7);
            this.lblCustomer.Size = new System.Drawing.Size(94, 16);
            this.lblCustomer.Text = "Customer";
            // 
            // lblModel
            // 
            this.lblModel.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold);
            this.lblModel.ForeColor = System.Drawing.Color.Black;
            this.lblModel.Location = new System.Drawing.Point(16, 47);
            this.lblModel.Size = new System.Drawing.Size(94, 16);
            this.lblModel.Text = "Model";
            // 
            // lblDealerCode
            // 
            this.lblDealerCode.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold);
            this.lblDealerCode.ForeColor = System.Drawing.Color.Black;
            this.lblDealerCode.Location = new System.Drawing.Point(125, 47);
            this.lblDealerCode.Size = new System.Drawing.Size(101, 16);
            this.lblDealerCode.Text = "Dealer Code";
            // 
            // lblDate
            // 
            this.lblDate.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold);
            this.lblDate.Location = new System.Drawing.Point(16, 87);
            this.lblDate.Size = new System.Drawing.Size(83, 11);
            this.lblDate.Text = "Date";
            // 
            // lblTime
            // 
            this.lblTime.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold);
            this.lblTime.ForeColor = System.Drawing.Color.Black;
            this.lblTime.Location = new System.Drawing.Point(125, 87);
            this.lblTime.Size = new System.Drawing.Size(86, 16);
            this.lblTime.Text = "Time";
            // 
            // lblInspector
            // 
            this.lblInspector.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold);
            this.lblInspector.ForeColor = System.Drawing.Color.Black;
            this.lblInspector.Location = new System.Drawing.Point(16, 127);
            this.lblInspector.Size = new System.Drawing.Size(84, 16);
            this.lblInspector.Text = "Inspector";
            // 
            // lblWorkOrder
            // 
            this.lblWorkOrder.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold);
            this.lblWorkOrder.ForeColor = System.Drawing.Color.Black;
            this.lblWorkOrder.Location = new System.Drawing.Point(125, 127);
            this.lblWorkOrder.Size = new System.Drawing.Size(102, 16);
            this.lblWorkOrder.Text = "Work Order";
            // 
            // lblTemperature
            // 
            this.lblTemperature.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold);
            this.lblTemperature.ForeColor = System.Drawing.Color.Black;
            this.lblTemperature.Location = new System.Drawing.Point(16, 167);
            this.lblTemperature.Size = new System.Drawing.Size(87, 16);
            this.lblTemperature.Text = "Temperature";
            // 
            // tabpageTestsNavigation
            // 
            this.tabpageTestsNavigation.Controls.Add(this.pnlTests);
            this.tabpageTestsNavigation.Controls.Add(this.pnlInspection);
            this.tabpageTestsNavigation.Location = new System.Drawing.Point(4, 4);
            this.tabpageTestsNavigation.Size = new System.Drawing.Size(242, 276);
            this.tabpageTestsNavigation.Text = "Systems";
            // 
            // pnlTests
            // 
            this.pnlTests.BackColor = System.Drawing.Color.Beige;
            this.pnlTests.Controls.Add(this.lblBeginusingTA);
            this.pnlTests.Controls.Add(this.btnAddNewtest);
            this.pnlTests.Controls.Add(this.pnlDefaultForm);
            this.pnlTests.Controls.Add(this.lblDefaultFormDescription);
            this.pnlTests.Controls.Add(this.dgrTests);
            this.pnlTests.Location = new System.Drawing.Point(0, 94);
            this.pnlTests.Size = new System.Drawing.Size(244, 156);
            // 
            // lblBeginusingTA
            // 
            this.lblBeginusingTA.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold);
            this.lblBeginusingTA.Location = new System.Drawing.Point(8, 32);
            this.lblBeginusingTA.Size = new System.Drawing.Size(224, 20);
            this.lblBeginusingTA.Text = "To Begin using TA\n  ";
            // 
            // btnAddNewtest
            // 
            this.btnAddNewtest.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold);
            this.btnAddNewtest.Location = new System.Drawing.Point(39, 136);
            this.btnAddNewtest.Size = new System.Drawing.Size(171, 24);
            this.btnAddNewtest.Text = "Add New Test ";
            this.btnAddNewtest.Visible = false;
            this.btnAddNewtest.Click += new System.EventHandler(this.btnAddNewtest_Click);
            // 
            // pnlDefaultForm
            // 
            this.pnlDefaultForm.BackColor = System.Drawing.Color.Gold;
            this.pnlDefaultForm.Controls.Add(this.lblDefaultForm);
            this.pnlDefaultForm.Size = new System.Drawing.Size(240, 15);
            // 
            // lblDefaultForm
            // 
            this.lblDefaultForm.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold);
            this.lblDefaultForm.Location = new System.Drawing.Point(7, 0);
            this.lblDefaultForm.Size = new System.Drawing.Size(224, 12);
            this.lblDefaultForm.Text = "Default Form";
            this.lblDefaultForm.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            // 
            // lblDefaultFormDescription
            // 
            this.lblDefaultFormDescription.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold);
            this.lblDefaultFormDescription.Location = new System.Drawing.Point(9, 56);
            this.lblDefaultFormDescription.Size = new System.Drawing.Size(223, 100);
            this.lblDefaultFormDescription.Text = "Select a Product Family\n  Click on Inspection\n  Click on TA1 or TA2\n  Select a Sy" +
                "stem";
            // 
            // dgrTests
            // 
            this.dgrTests.GridLineColor = System.Drawing.Color.Beige;
            this.dgrTests.HeaderBackColor = System.Drawing.Color.Gold;
            this.dgrTests.Size = new System.Drawing.Size(242, 136);
            this.dgrTests.Visible = false;
            this.dgrTests.Click += new System.EventHandler(this.dgrTests_Click);
            this.dgrTests.CurrentCellChanged += new System.EventHandler(this.dgrTests_CurrentCellChanged);
            // 
            // pnlInspection
            // 
            this.pnlInspection.BackColor = System.Drawing.Color.Beige;
            this.pnlInspection.Controls.Add(this.tvwInspections);
            this.pnlInspection.Controls.Add(this.cboProductFamily);
            this.pnlInspection.Size = new System.Drawing.Size(244, 98);
            // 
            // tvwInspections
            // 
            this.tvwInspections.ImageIndex = -1;
            this.tvwInspections.Location = new System.Drawing.Point(0, 22);
            this.tvwInspections.SelectedImageIndex = -1;
            this.tvwInspections.Size = new System.Drawing.Size(242, 70);
            this.tvwInspections.GotFocus += new System.EventHandler(this.tvwInspections_GotFocus);
            this.tvwInspections.AfterSelect += new System.Windows.Forms.TreeViewEventHandler(this.tvwInspections_AfterSelect);
            // 
            // cboProductFamily
            // 
            this.cboProductFamily.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular);
            this.cboProductFamily.Size = new System.Drawing.Size(242, 21);
            this.cboProductFamily.GotFocus += new System.EventHandler(this.cboProductFamily_GotFocus);
            this.cboProductFamily.SelectedIndexChanged += new System.EventHandler(this.cboProductFamily_SelectedIndexChanged);
            // 
            // ipnlLaunch
            // 
            this.ipnlLaunch.EnabledChanged += new System.EventHandler(this.ipnlLaunch_EnabledChanged);
            // 
            // ImageListControl
            // 
            this.ImageListControl.Images.Add(((System.Drawing.Image)(resources.GetObject("resource"))));
            this.ImageListControl.ImageSize = new System.Drawing.Size(16, 16);
            // 
            // TALaunch
            // 
            this.ClientSize = new System.Drawing.Size(250, 313);
            this.Controls.Add(this.tabTAControl);
            this.Font = new System.Drawing.Font("Tahoma", 8F, System.Drawing.FontStyle.Regular);
            this.Menu = this.mainMenu1;
            this.Text = "Technical Analysis";
            this.WindowState = System.Windows.Forms.FormWindowState.Maximized;
            this.Resize += new System.EventHandler(this.TALaunch_Resize);
            this.GotFocus += new System.EventHandler(this.TALaunch_GotFocus);
            this.Load += new System.EventHandler(this.TALaunch_Load);

        }
		#endregion

		#endregion
		#region Main Method and Event Handling
		/// <summary>
		/// This is the default entry method for the TALaunch class. 
		/// </summary>
		[STAThread]
		static void Main() 
		{
			//Creation of object for TALaunch and run its application
			Application.Run(new TALaunch());			
		}
		#endregion
		#region Methods

		/// <summary>
		/// In this method, the current datetime is set into the DateTimePicker object. 
		/// ValidateData method is called to validate the components in Header tab
		/// PaintScreenControlsHeader method is called to paint the controls in Header tab
		/// PaintScreenControlsNavigation method is called to paint the controls in navigation tab
		/// PaintScreenMenuItems method is called to paint the controls in File menu.
		/// </summary>
		private void TALaunch_Load(object sender, System.EventArgs e)
		{
			//  set initial value for the time pciker
			m_TimePicker.Value = System.DateTime.Now;
			Cursor.Current = Cursors.WaitCursor;
			txtSerialNumber.Focus();
			blnResize = false;
			try
			{
				// The column order here fixes the positional indexes used by CreateTemporaryTable
				// and dgrTests_Click. Status, description, comments, repair and id give 0 to 4.
				// For TA2, type and units come third and fourth, and comments and repair move to 8
				// and 9.
				dtTemporaryTA1.Columns.Add(TechnicalAnalysis.Literals.Constants.STRSTATUSCOLUMNVAL) ;
				dtTemporaryTA1.Columns.Add(TechnicalAnalysis.Literals.Constants.STRDESCRIPTIONCOLUMNVAL) ;
				dtTemporaryTA1.Columns.Add(TechnicalAnalysis.Literals.Constants.STRCOMMENTSCOLUMNVAL) ;
				dtTemporaryTA1.Columns.Add(TechnicalAnalysis.Literals.Constants.STRREPAIRCOLUMNVAL);
				dtTemporaryTA1.Columns.Add(TechnicalAnalysis.Literals.Constants.STRIDCOLUMNVAL);
				dsTemporary.Tables.Add(dtTemporaryTA1);

				dtTemporaryTA2.Columns.Add(TechnicalAnalysis.Literals.Constants.STRSTATUSCOLUMNVAL) ;
				dtTemporaryTA2.Columns.Add(TechnicalAnalysis.Literals.Constants.STRDESCRIPTIONCOLUMNVAL) ;
				dtTemporaryTA2.Columns.Add("type") ;
				dtTemporaryTA2.Columns.Add("units") ;
				dtTemporaryTA2.Columns.Add(TechnicalAnalysis.Literals.Constants.STROBSERVATIONCOLUMNVAL) ;
				dtTemporaryTA2.Columns.Add(TechnicalAnalysis.Literals.Constants.STRSPECIFICATIONCOLUMNVAL) ;
				dtTemporaryTA2.Columns.Add(TechnicalAnalysis.Literals.Constants.STRPOSITIVETOLERENCECOLUMNVAL) ;
				dtTemporaryTA2.Columns.Add(TechnicalAnalysis.Literals.Constants.STRNEGATIVETOLERENCECOLUMNVAL) ;
				dtTemporaryTA2.Columns.Add(TechnicalAnalysis.Literals.Constants.STRCOMMENTSCOLUMNVAL) ;
				dtTemporaryTA2.Columns.Add(TechnicalAnalysis.Literals.Constants.STRREPAIRCOLUMNVAL);
				dtTemporaryTA2.Columns.Add(TechnicalAnalysis.Literals.Constants.STRIDCOLUMNVAL);
				dsTemporary.Tables.Add(dtTemporaryTA2);

				dtTemporaryDaily.Columns.Add(TechnicalAnalysis.Literals.Constants.STRSTATUSCOLUMNVAL) ;
				dtTemporaryDaily.Columns.Add(TechnicalAnalysis.Literals.Constants.STRDESCRIPTIONCOLUMNVAL) ;
				dtTemporaryDaily.Columns.Add(TechnicalAnalysis.Literals.Constants.STRCOMMENTSCOLUMNVAL) ;
				dtTemporaryDaily.Columns.Add(TechnicalAnalysis.Literals.Constants.STRREPAIRCOLUMNVAL);
                dtTemporaryDaily.Columns.Add(TechnicalAnalysis.Literals.Constants.STRIDCOLUMNVAL);
				dsTemporary.Tables.Add(dtTemporaryDaily);

				dtTemporaryPM.Columns.Add(TechnicalAnalysis.Literals.Constants.STRSTATUSCOLUMNVAL) ;
				dtTemporaryPM.Columns.Add(TechnicalAnalysis.Literals.Constants.STRDESCRIPTIONCOLUMNVAL) ;
				dtTemporaryPM.Columns.Add(TechnicalAnalysis.Literals.Constants.STRCOMMENTSCOLUMNVAL) ;
				dtTemporaryPM.Columns.Add(TechnicalAnalysis.Literals.Constants.STRREPAIRCOLUMNVAL);
                dtTemporaryPM.Columns.Add(TechnicalAnalysis.Literals.Constants.STRIDCOLUMNVAL);
				dsTemporary.Tables.Add(dtTemporaryPM);

                cboUnits.SelectedIndex = -1;
				m_TimePicker.Font = new Font(Literals.Constants.FONTNAME, Literals.Constants.FONTSIZE, FontStyle.Regular);
				tvwInspections.Font = new Font(Literals.Constants.FONTNAME,Literals.Constants.FONTSIZE,FontStyle.Regular);
				PaintScreenControlsHeader();
				PaintScreenControlsNavigation();
				PaintScreenMenuItems();
				// Starts with an empty header and language Undefined. This also sets the
				// manufacturer default, with validation suppressed by bActivate.
				SetSessionData(string.Empty,string.Empty,(int)Language.Undefined,string.Empty,string.Empty,string.Empty,0);
				// PopulateProductCombo selects index 0, and that selection builds the inspection
				// tree for the first family.
				if (strStatus ==Literals.Constants.NEW)
				{
					PopulateProductCombo();
				}
			}
			catch(Exception oException)
			{
				ExceptionWriter.WriteToLog(Literals.Constants.MODULE_HEADERS ,Literals.Constants.ERROR_CONTEXT,string.Empty,oException.Message);
			}
			Cursor.Current = Cursors.Default;
		}

		/// <summary>
		/// This method initializes the data for the header fields.
		/// </summary>
		/// <param name="strInspector">Contains the inspector name</param>
		/// <param name="strDealerCode">Contains the dealer code</param>
		/// <param name="intLanguageID">Contains the Language ID</param>
		/// <param name="strModel">Contains the model</param>
		/// <param name="strSerialNumber">Contains the Serial number</param>
		/// <param name="strWorkOrder">Contains the Work Order</param>
		public void SetSessionData(string strInspector, string strDealerCode, int intLanguageID, string strModel, string strSerialNumber, string strWorkOrder,int intSessionID)
		{
			if(strInspector.Trim()==string.Empty)
			{
				TAHeader.strInspector=string.Empty;
			}
			else
			{
				TAHeader.strInspector=strInspector.ToString();
			}
			if(strDealerCode.Trim()==string.Empty)
			{
				TAHeader.strDealer=string.Empty;
			}
			else
			{
				TAHeader.strDealer=strDealerCode.ToString();
			}
			if(strModel.Trim()==string.Empty)
			{
				TAHeader.strModel=string.Empty;
			}
			else
			{
				TAHeader.strModel=strModel.ToString();
			}
			if(strSerialNumber.Trim()==string.Empty)
			{
				TAHeader.strSerialNo=string.Empty;
			}
			else
			{
				TAHeader.strSerialNo=strSerialNumber.ToString();
			}
			if(strWorkOrder.Trim()==string.Empty)
			{
				TAHeader.strWorkOrder=string.Empty;
			}
			else
			{
				TAHeader.strWorkOrder=strWorkOrder.ToString();
			}
			TAHeader.decTemparature = 0;
			TAHeader.strCustomer = string.Empty;
			TAHeader.strTempOption =TechnicalAnalysis.Literals.Constants.TEMPERATUREOPTION;
			TAHeader.intLanguageID = intLanguageID;
            TAHeader.decSMU = 0;
            TAHeader.strSMUOption = TechnicalAnalysis.Literals.Constants.SMUOPTION;
            // Raised before PopulateHeaderInfo sets cboManufacturer.Text, so the
            // SelectedValueChanged handler skips its serial-number validation for this
            // programmatic change.
            bActivate = true;
            TAHeader.strManufacturer = TechnicalAnalysis.Literals.Constants.BELLATECINCOPTION;
            TAHeader.strSpecifyOtherManufacturer = string.Empty;
			// Filling the controls raises their TextChanged handlers, which write the same values
			// back into TAHeader.
			PopulateHeaderInfo();
		}

		/// <summary>
		/// This method paint the data for the header fields of a new session created.
		/// </summary>
		public void PopulateHeaderInfo()
		{
			txtInspector.Text=TAHeader.strInspector.Trim();
			txtDealerCode.Text=TAHeader.strDealer.Trim();
			txtModel.Text=TAHeader.strModel.Trim();
			txtSerialNumber.Text=TAHeader.strSerialNo.Trim();
			txtWorkOrder.Text=TAHeader.strWorkOrder.Trim();
			txtCustomer.Text=TAHeader.strCustomer.Trim();
			cboUnits.Text=TAHeader.strTempOption;
			lbDate.Text=DateTime.Today.ToShortDateString();
            txtSMU.Text = Convert.ToString(TAHeader.decSMU);
            cboSMUOption.Text = TAHeader.strSMUOption;
            cboManufacturer.Text = TAHeader.strManufacturer;
            txtSpecifyOther.Text = TAHeader.strSpecifyOtherManufacturer;
		}

		/// <summary>
		/// This method paints the controls available in Header tab.
		/// </summary>
		private void PaintScreenControlsHeader()
		{
			try
			{
				lblHeaderDescription.Text=oTALanguage.RetrieveCaption(Literals.Constants.HEADERDESCRIPTION);
				lblSerialNumber.Text = oTALanguage.RetrieveCaption(Literals.Constants.SERIALNO);
				lblModel.Text = oTALanguage.RetrieveCaption("TA:TA-004");
				lblInspector.Text = oTALanguage.RetrieveCaption("TA:TA-006");
				lblDealerCode.Text = oTALanguage.RetrieveCaption("TA:TA-009");
				lblWorkOrder.Text = oTALanguage.RetrieveCaption("TA:TA-011");
				lblCustomer.Text = oTALanguage.RetrieveCaption("TA:TA-008");
				lblTemperature.Text = oTALanguage.RetrieveCaption("TA:TA-007");
				lblTime.Text = oTALanguage.RetrieveCaption("TA:TA-010");
				lblDate.Text = oTALanguage.RetrieveCaption("TA:TA-005");
				tabpageHeader.Text = oTALanguage.RetrieveCaption(Literals.Constants.HEADERLABEL);
				btnAddNewtest.Text = oTALanguage.RetrieveCaption(Literals.Constants.ADDNEWTEST);
                lblSMU.Text=oTALanguage.RetrieveCaption("TA:TA-050");
                lblManufacturer.Text = oTALanguage.RetrieveCaption("TA:TA-048");
                lblSpecifyOther.Text = oTALanguage.RetrieveCaption(Literals.Constants.SPECIFYOTHER);

			}
			catch(Exception oException)
			{
				ExceptionWriter.WriteToLog(Literals.Constants.MODULE_HEADERS,Literals.Constants.ERROR_CONTEXT_3,"PaintScreenControlsHeader",oException.Message);
			}
		}

		/// <summary>
		/// This method paints the menu items available in main tab.
		/// </summary>
		private void PaintScreenMenuItems()
		{
			try
			{
				mnuFile.Text = oTALanguage.RetrieveCaption(Literals.Constants.FILE);
				mnuOpen.Text = oTALanguage.RetrieveCaption(Literals.Constants.OPEN );
				mnuSave.Text = oTALanguage.RetrieveCaption(Literals.Constants.SAVE) ;
				mnuSaveAs.Text = oTALanguage.RetrieveCaption(Literals.Constants.SAVEAS) ;
				mnuExit.Text = oTALanguage.RetrieveCaption(Literals.Constants.EXIT) ;
				mnuView.Text = oTALanguage.RetrieveCaption(Literals.Constants.VIEW) ;
				mnuPreferences.Text = oTALanguage.RetrieveCaption(Literals.Constants.PREFERENCES) ;
				mnuHelp.Text = oTALanguage.RetrieveCaption(Literals.Constants.HELP) ;
				mnuContents.Text = oTALanguage.RetrieveCaption(Literals.Constants.CONTENT) ;
			}
			catch(Exception oException)
			{
				ExceptionWriter.WriteToLog(Literals.Constants.MODULE_HEADERS,Literals.Constants.ERROR_CONTEXT_3,"PaintScreenMenuItems",oException.Message);
			}
		}

		/// <summary>
		/// This method receives the changes made to the text box control and stores into TAHeader.
		/// </summary>
		private void txtSerialNumber_TextChanged(object sender, System.EventArgs e)
		{
			if (txtSerialNumber.Text.ToString().Trim()==string.Empty)
			{
				TAHeader.strSerialNo=string.Empty ;
			}
			else
			{
				TAHeader.strSerialNo=txtSerialNumber.Text.ToString() ;
			}
		}
		
		/// <summary>
		/// This method receives the changes made to the text box control and stores into TAHeader.
		/// </summary>
		private void txtInspector_TextChanged(object sender, System.EventArgs e)
		{
			if (txtInspector.Text.ToString().Trim()==string.Empty)
			{
				TAHeader.strInspector=string.Empty ;
			}
			else
			{
				TAHeader.strInspector=txtInspector.Text.ToString() ;
			}
		}
		
		/// <summary>
		/// This method receives the changes made to the text box control and stores into TAHeader.
		/// </summary>
		private void txtTemperature_TextChanged(object sender, System.EventArgs e)
		{
			try
			{
				if (txtTemperature.Text.ToString().Trim()!=string.Empty)
				{
					// decimal.Parse uses the current culture. When it throws, the catch clears the
					// box, which raises TextChanged again with empty text and stores 0.
					if (decimal.Parse(txtTemperature.Text.ToString())==0)
					{
						TAHeader.decTemparature=0;
					}
					else
					{
						TAHeader.decTemparature = decimal.Parse(txtTemperature.Text.ToString()) ;
					}
				}
				else
				{
					TAHeader.decTemparature = 0;
				}
			}
			catch (Exception)
			{
				txtTemperature.Text = string.Empty;
			}
		}
		
		/// <summary>
		/// This method receives the changes made to the combo box and stores into TAHeader.
		/// </summary>
		private void cboUnits_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			if(cboUnits.SelectedIndex!=-1)
			{
				TAHeader.strTempOption = cboUnits.Text.ToString() ;
			}
		}
		
		/// <summary>
		/// This method receives the changes made to the text box control and stores into TAHeader.
		/// </summary>
		private void txtModel_TextChanged(object sender, System.EventArgs e)
		{
			if (txtModel.Text.ToString().Trim()==string.Empty)
			{
				TAHeader.strModel=string.Empty ;
			}
			else
			{
				TAHeader.strModel=txtModel.Text.ToString() ;
			}
		}
		
		/// <summary>
		/// This method receives the changes made to the text box control and stores into TAHeader.
		/// </summary>
		private void txtWorkOrder_TextChanged(object sender, System.EventArgs e)
		{
			if (txtWorkOrder.Text.ToString().Trim()==string.Empty)
			{
				TAHeader.strWorkOrder=string.Empty ;
				// The work order doubles as the default file name or directory for later save
				// dialogs.
				strDefaultFileName = string.Empty;
			}
			else
			{
				TAHeader.strWorkOrder=txtWorkOrder.Text.ToString() ;
				strDefaultFileName = txtWorkOrder.Text.ToString();
			}
		}
		
		/// <summary>
		/// This method receives the changes made to the text box control and stores into TAHeader.
		/// </summary>
		private void txtTime_TextChanged(object sender, System.EventArgs e)
		{
			TAHeader.strInspectionTime = m_TimePicker.Value.ToShortTimeString();
		}
		
		/// <summary>
		/// This method receives the changes made to the text box control and stores into TAHeader.
		/// </summary>
		private void txtDealerCode_TextChanged(object sender, System.EventArgs e)
		{
			if (txtDealerCode.Text.ToString().Trim()==string.Empty)
			{
				TAHeader.strDealer=string.Empty ;
			}
			else
			{
				TAHeader.strDealer=txtDealerCode.Text.ToString() ;
			}
		}

		/// <summary>
		/// This method receives the value entered by the user as key to check whether the keystroke is valid for the control and stores into the database.
		/// </summary>
		private void txtDealerCode_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
		{
			// Only ASCII digits, upper- and lower-case letters and backspace (8) are allowed
			// through; setting Handled discards every other key.
			if ( (e.KeyChar >= 48 && e.KeyChar <= 57) || (e.KeyChar >= 65 && e.KeyChar <= 90) || (e.KeyChar >= 97 && e.KeyChar <= 122) || e.KeyChar == 8 )//ASCII for offical characters and integers and back space
				return;
			e.Handled = true;
		}
		
		/// <summary>
		/// This method receives the value entered by the user as key to check whether the keystroke is valid for the control and stores into the database.
		/// </summary>
		private void txtSerialNumber_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
		{
			if ( (e.KeyChar >= 48 && e.KeyChar <= 57) || (e.KeyChar >= 65 && e.KeyChar <= 90) || (e.KeyChar >= 97 && e.KeyChar <= 122) || e.KeyChar == 8 )//ASCII for offical characters and integers and back space
				return;
			e.Handled = true;
		}
		
		/// <summary>
		/// This method receives the changes made to the text box control and stores into TAHeader.
		/// </summary>
		private void txtCustomer_TextChanged(object sender, System.EventArgs e)
		{
			if (txtCustomer.Text.ToString().Trim()==string.Empty)
			{
				TAHeader.strCustomer=string.Empty ;
			}
			else
			{
				TAHeader.strCustomer=txtCustomer.Text.ToString() ;
			}
		}
		
		/// <summary>
		/// This method receives the changes made to the text box control and stores into TAHeader.
		/// </summary>
		private void txtDate_TextChanged(object sender, System.EventArgs e)
		{
			TAHeader.strInspectionDate = System.DateTime.Now.ToShortDateString();
		}

		/// <summary>
		/// This method comes into picture when serial number text box loses focus. In this method, the 
		/// validation for null value for serialnumber text box is done.
		/// </summary>
		private void txtSerialNumber_LostFocus(object sender, System.EventArgs e)
		{
			// blnMenuClicked suppresses validation while a menu command has moved focus away.
			// blnResize suppresses it once after a form resize, which also moves focus, and it is
			// reset at the end so the next genuine focus loss is validated.
			if(!blnMenuClicked)
			{
				if(!blnResize)
				{
					if (IsSerialNumberEmpty())
					{
						// blnFocus is raised by PopulateInspectionTreeView just before it shows
						// its own message box. That message box steals focus, so without this
						// check the empty-serial prompt would appear on top of it; the flag is
						// consumed after one use.
						if(!blnFocus)
						{
							oTALanguage.ShowMessage(TechnicalAnalysis.Literals.Constants.FILLSERIALNUMBER);
							tabTAControl.SelectedIndex=0;
							if (vsbLaunch.Visible)
                            {
                                vsbLaunch.Value = vsbLaunch.Minimum;
                            }
							txtSerialNumber.BringToFront();
							txtSerialNumber.Focus();
						}
						blnFocus=false;
					}
					else
					{
						string strSNSuffix = txtSerialNumber.Text.Trim();
						// Equals is called on the constant string, so a null SelectedItem yields
						// false and falls through to the non-manufacturer rule instead of
						// throwing.
						if(TechnicalAnalysis.Literals.Constants.BELLATECINCOPTION.Equals(cboManufacturer.SelectedItem))
						{
							if(strSNSuffix.Length<3)
							{
								MessageBox.Show("Serial number must have a length of at least three characters (Example:1LW).");
								txtSerialNumber.Text=string.Empty;
								tabTAControl.SelectedIndex=0;
								if (vsbLaunch.Visible)
                                {
                                    vsbLaunch.Value = vsbLaunch.Minimum;
                                }
                                txtSerialNumber.BringToFront();
								txtSerialNumber.Focus();
							}
							else if (strSNSuffix.Length>=3 && !IsValidCATSerialNumber(strSNSuffix))
							{
								MessageBox.Show("The serial number " + strSNSuffix +" that you entered for manufacturer Bellatec Inc., is not correct. Please verify serial number or manufacturer.");
								txtSerialNumber.Text=string.Empty;
								tabTAControl.SelectedIndex=0;
								if (vsbLaunch.Visible)
                                {
                                    vsbLaunch.Value = vsbLaunch.Minimum;
                                }
                                txtSerialNumber.BringToFront();
								txtSerialNumber.Focus();
							}
						}
						else
						{
							if (!IsValidNonCATSerialNumber(strSNSuffix))
							{
								MessageBox.Show("The serial number " + strSNSuffix + " that you entered for manufacturer other than Bellatec Inc., is not correct. Please verify serial number or manufacturer.");
								txtSerialNumber.Text=string.Empty;
								tabTAControl.SelectedIndex=0;
								if (vsbLaunch.Visible)
                                {
                                    vsbLaunch.Value = vsbLaunch.Minimum;
                                }
                                txtSerialNumber.BringToFront();
								txtSerialNumber.Focus();
							}

						}
					}
				}
				blnResize=false;
			}
		}

		/// <summary>
		/// This method resizes the header panel based on the input panel.
		/// </summary>
		private void vsbLaunch_ValueChanged(object sender, System.EventArgs e)
		{
			// Scrolling moves the header panel upward by the scroll value, offset by the height of
			// the fixed description strip. Example: with Value 40 and a strip 20 high, Top becomes
			// -20. The strip is then brought to the front so the moving panel does not cover it.
			pnlHeader.Top=-vsbLaunch.Value+pnlHeaderDescription.Height;
			pnlHeaderDescription.BringToFront();
			this.Refresh();
			
		}

		/// <summary>
		/// This method paints the header panel based on the input panel.
		/// </summary>
		private void ipnlLaunch_EnabledChanged(object sender, System.EventArgs e)
		{
			if(ipnlLaunch.Enabled)
			{
				pnlHeader.Width=225;
				// When the soft input panel opens, the tab control shrinks by its height and the
				// scroll range grows from 30 to 110 so the lower fields can still be reached. The
				// else branch restores the designer sizes of 272, 230 and 30.
				tabTAControl.Height=tabTAControl.Height-ipnlLaunch.Bounds.Height;
				vsbLaunch.Height=tabTAControl.Height-pnlHeaderDescription.Height-23+2;
				vsbLaunch.Visible=true;
				// Value is reset to Minimum before Maximum changes, so the current value can never
				// lie outside the new range.
				vsbLaunch.Value=vsbLaunch.Minimum;
				vsbLaunch.Maximum=110;
				vsbLaunch.Top=pnlHeaderDescription.Bottom;
			}
			else
			{
				pnlHeader.Width=244;
				tabTAControl.Height=272;
				pnlHeaderDescription.Width=244;
				vsbLaunch.Top=pnlHeaderDescription.Bottom;
				vsbLaunch.Value=vsbLaunch.Minimum;
				vsbLaunch.Height=230;
				vsbLaunch.Maximum=30;
				vsbLaunch.Visible=true;			}
		}

		/// <summary>
		/// This method receives the value entered by the user as key to check whether the keystroke is valid for the control and stores into the database.
		/// </summary>
		private void txtTemperature_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
		{
			// char.IsNumber also accepts non-ASCII numeric characters, and several dots can be
			// typed. Input that decimal.Parse rejects is cleared by the TextChanged handler.
			if ( char.IsNumber(e.KeyChar)  || e.KeyChar.ToString()=="." || e.KeyChar == 8)//ASCII for Numbers and dot symbol and back space
			{
				e.Handled = false;
			}
			else
			{
				e.Handled = true;
			}
		}

		/// <summary>
		/// This method comes into picture when File>Exit menu item is clicked. 
		/// This method is for validation and later on date base is also updated with the 
		/// modified data in the windows form.
		/// </summary>
		private void mnuExit_Click(object sender, System.EventArgs e)
		{
			// The stored last save path is blanked before anything else, so the next session
			// starts without a remembered file. This happens even if the save prompt below is then
			// declined.
			ReadRegistry();
			dsRegistryXML.Tables[0].Rows[0]["lastsavepath"] = "";
			dsRegistryXML.AcceptChanges();
			dsRegistryXML.WriteXml(@"\Program Files\Pocket TA\Registry.xml");
			// The save prompt appears only when there are edits and blnShowMessage is true.
			// blnShowMessage is set once a product family has been chosen or a file has been
			// opened.
			if(blnIsDirtyFlag)
			{
				if(blnShowMessage)
				{
					DialogResult oDialogResult=oTALanguage.ShowMessage(TechnicalAnalysis.Literals.Constants.SAVECHANGES,MessageBoxButtons.YesNo);
					if(oDialogResult==DialogResult.Yes)
					{
						SaveFileDialog SaveFileDialog=new SaveFileDialog();
						SaveFileDialog.Filter=TechnicalAnalysis.Literals.Constants.FILTER;	
						ReadRegistry();
						SaveFileDialog.InitialDirectory = dsRegistryXML.Tables[0].Rows[0]["lastsavepath"].ToString() ;
						// With no remembered path the dialog is shown. Otherwise the previous file
						// is overwritten silently, and the dialog's result is never checked.
						if (strLastSavePath == string.Empty)
						{
							SaveFileDialog.ShowDialog();
						}
						else
						{
							SaveFileDialog.FileName = strLastSavePath;
						}
						dsRegistryXML.Tables[0].Rows[0]["lastsavepath"] = SaveFileDialog.FileName.ToString();
						WriteRegistry();
						if(SaveFileDialog.FileName!=string.Empty)
						{
							DataTable dtblAnalysis=TACommon.dsTA.Tables[TechnicalAnalysis.Literals.Constants.ANALYSIS];
							DataTable dtblInspections=TACommon.dsTA.Tables[TechnicalAnalysis.Literals.Constants.INSPECTIONS];
							DataTable dtblColumns=TACommon.dsTA.Tables[TechnicalAnalysis.Literals.Constants.COLUMNS];
							DataRow[] drowColumnRows,drowInspRows,drowSystemRows;
							XmlDocument xdocSample=new XmlDocument();
							// The document root carries the session id as an attribute. Children
							// are appended by index: child 0 is the product description and child
							// 1 is the header, and the Item(1) calls below depend on that order.
							string strXmlText="<analysis sessionID = '" + TAHeader.intSessionID + "' > </analysis>";
							xdocSample.Load(new StringReader(strXmlText));
							XmlElement xeProductDescChild=xdocSample.CreateElement(TechnicalAnalysis.Literals.Constants.PRODUCTDESCRIPTION);
							xeProductDescChild.InnerText=((dtblAnalysis.Rows[0][TechnicalAnalysis.Literals.Constants.PRODUCTDESCRIPTION]).ToString());
							xdocSample.DocumentElement.AppendChild(xeProductDescChild);
							XmlElement xeHeaderChild=xdocSample.CreateElement(TechnicalAnalysis.Literals.Constants.HEADER);
							xdocSample.DocumentElement.AppendChild(xeHeaderChild);
							XmlElement xeSerialnumberChild=xdocSample.CreateElement(TechnicalAnalysis.Literals.Constants.SERIALNUMBER);
							XmlElement xeModelChild=xdocSample.CreateElement(TechnicalAnalysis.Literals.Constants.MODEL);
							XmlElement xeDealercodeChild=xdocSample.CreateElement(TechnicalAnalysis.Literals.Constants.DEALERCODE);
							XmlElement xeInspectorChild=xdocSample.CreateElement(TechnicalAnalysis.Literals.Constants.INSPECTOR);
							XmlElement xeWorkorderChild=xdocSample.CreateElement(TechnicalAnalysis.Literals.Constants.WORKORDER);
							XmlElement xeCustomerChild=xdocSample.CreateElement(TechnicalAnalysis.Literals.Constants.CUSTOMER);
							XmlElement xeTemperatureChild=xdocSample.CreateElement(TechnicalAnalysis.Literals.Constants.TEMPERATURE);
							XmlElement xeTempunitChild=xdocSample.CreateElement(TechnicalAnalysis.Literals.Constants.TEMPUNIT);
							XmlElement xeTimeChild=xdocSample.CreateElement(TechnicalAnalysis.Literals.Constants.TIME);
							xeTimeChild.SetAttribute(TechnicalAnalysis.Literals.Constants.FORMAT, System.Globalization.DateTimeFormatInfo.CurrentInfo.LongTimePattern);
							XmlElement xeDateChild=xdocSample.CreateElement(TechnicalAnalysis.Literals.Constants.DATE);
							xeDateChild.SetAttribute(TechnicalAnalysis.Literals.Constants.FORMAT, System.Globalization.DateTimeFormatInfo.CurrentInfo.ShortDatePattern);
							XmlElement xeSMUChild = xdocSample.CreateElement(TechnicalAnalysis.Literals.Constants.SMU);
							XmlElement xeSMUOptionChild = xdocSample.CreateElement(TechnicalAnalysis.Literals.Constants.SMUOPTIONCOLUMN);
							XmlElement xeManufacturerChild = xdocSample.CreateElement(TechnicalAnalysis.Literals.Constants.MANUFACTURER);
							XmlElement xeSpecifyChild = xdocSample.CreateElement(TechnicalAnalysis.Literals.Constants.SPECIFY);
							
							xeSerialnumberChild.InnerText=TAHeader.strSerialNo;
							xeModelChild.InnerText=TAHeader.strModel;
							xeDealercodeChild.InnerText=TAHeader.strDealer;
							xeInspectorChild.InnerText=TAHeader.strInspector;
							xeWorkorderChild.InnerText=TAHeader.strWorkOrder;
							xeCustomerChild.InnerText=TAHeader.strCustomer;
							xeTemperatureChild.InnerText=TAHeader.decTemparature.ToString();
							xeTempunitChild.InnerText=TAHeader.strTempOption;
							xeTimeChild.InnerText=TAHeader.strInspectionTime.ToString();
							xeDateChild.InnerText=TAHeader.strInspectionDate.ToString();
							xeSMUChild.InnerText = TAHeader.decSMU.ToString();
							// The on-screen SMU unit is mapped to a stored token, and
							// PopulateDataFileOpen maps the token back. An option matching none of
							// the three leaves the element empty.
							if (TAHeader.strSMUOption.Equals(TechnicalAnalysis.Literals.Constants.HOURS))
							{
								xeSMUOptionChild.InnerText = TechnicalAnalysis.Literals.Constants.GHOURS;
							}
							else if (TAHeader.strSMUOption.Equals(TechnicalAnalysis.Literals.Constants.KILOMETER))
							{
								xeSMUOptionChild.InnerText = TechnicalAnalysis.Literals.Constants.GKILO;
							}
							else if (TAHeader.strSMUOption.Equals(TechnicalAnalysis.Literals.Constants.MILE))
							{
								xeSMUOptionChild.InnerText = TechnicalAnalysis.Literals.Constants.GMILAGE;
							}
							xeManufacturerChild.InnerText = TAHeader.strManufacturer;
							xeSpecifyChild.InnerText = TAHeader.strSpecifyOtherManufacturer;

							// The order in which these elements are appended is the element order
							// in the saved file, so a reader of the file sees this order too.
							xdocSample.DocumentElement.ChildNodes.Item(1).AppendChild(xeSerialnumberChild);
							xdocSample.DocumentElement.ChildNodes.Item(1).AppendChild(xeModelChild);
							xdocSample.DocumentElement.ChildNodes.Item(1).AppendChild(xeDealercodeChild);
							xdocSample.DocumentElement.ChildNodes.Item(1).AppendChild(xeInspectorChild);
							xdocSample.DocumentElement.ChildNodes.Item(1).AppendChild(xeWorkorderChild);
							xdocSample.DocumentElement.ChildNodes.Item(1).AppendChild(xeCustomerChild);
							xdocSample.DocumentElement.ChildNodes.Item(1).AppendChild(xeTemperatureChild);
							xdocSample.DocumentElement.ChildNodes.Item(1).AppendChild(xeTempunitChild);
							xdocSample.DocumentElement.ChildNodes.Item(1).AppendChild(xeTimeChild);
							xdocSample.DocumentElement.ChildNodes.Item(1).AppendChild(xeDateChild);
							xdocSample.DocumentElement.ChildNodes.Item(1).AppendChild(xeManufacturerChild);
							xdocSample.DocumentElement.ChildNodes.Item(1).AppendChild(xeSpecifyChild);
							xdocSample.DocumentElement.ChildNodes.Item(1).AppendChild(xeSMUChild);
							xdocSample.DocumentElement.ChildNodes.Item(1).AppendChild(xeSMUOptionChild);

							for (int intCounter=0;intCounter<dtblInspections.Rows.Count;intCounter++)
							{
								XmlElement xeInspections=xdocSample.CreateElement(TechnicalAnalysis.Literals.Constants.INSPECTIONS);
								xeInspections.SetAttribute(TechnicalAnalysis.Literals.Constants.TYPEATTRIBUTE,(dtblInspections.Rows[intCounter][TechnicalAnalysis.Literals.Constants.TYPEATTRIBUTE]).ToString());
								xdocSample.DocumentElement.AppendChild(xeInspections);
                            
								XmlElement xeColumns=xdocSample.CreateElement(TechnicalAnalysis.Literals.Constants.COLUMNS);
								xeInspections.AppendChild(xeColumns);
              
								// Columns rows are read by the same position as Inspections rows,
								// which assumes both tables list the inspections in the same
								// order.
								drowColumnRows= dtblColumns.Rows[intCounter].GetChildRows(TechnicalAnalysis.Literals.Constants.COLUMNS_COLUMN);
								foreach(DataRow draColumnRow in drowColumnRows)
								{
									XmlElement xeColumn=xdocSample.CreateElement(TechnicalAnalysis.Literals.Constants.COLUMN);
									xeColumn.InnerText=((draColumnRow[0]).ToString());
									xeColumns.AppendChild(xeColumn);
								}

								drowInspRows=dtblInspections.Rows[intCounter].GetChildRows(TechnicalAnalysis.Literals.Constants.INSPECTION_SYSTEM);
								foreach(DataRow draInspRow in drowInspRows)
								{
									XmlElement xeSystem=xdocSample.CreateElement(TechnicalAnalysis.Literals.Constants.SYSTEM);
									xeSystem.SetAttribute(TechnicalAnalysis.Literals.Constants.NAME, (draInspRow[ TechnicalAnalysis.Literals.Constants.NAME]).ToString());
									xeInspections.AppendChild(xeSystem);
									drowSystemRows=draInspRow.GetChildRows(TechnicalAnalysis.Literals.Constants.SYSTEM_TEST);
									foreach(DataRow drarow in drowSystemRows)
									{
										XmlElement xeTest=xdocSample.CreateElement(TechnicalAnalysis.Literals.Constants.TEST);
										xeSystem.AppendChild(xeTest);
										int colcounter =  0;
										foreach(DataRow draColumnRow in  drowColumnRows)
										{
											string DataColumn=((draColumnRow[0]).ToString());
											// Each column header is turned into an XML element
											// name by XMLColumnName, and the same name must exist
											// as a column of the test row or the indexer throws.
											DataColumn = TACommon.XMLColumnName(DataColumn);
											XmlElement xeColionName=xdocSample.CreateElement(DataColumn.ToString()) ;
											xeColionName.InnerText= ((drarow[DataColumn.ToString()]).ToString());
											xeTest.AppendChild(xeColionName);
											colcounter++;
										}
                                    
										DataRow[] dtblTechTips = drarow.GetChildRows(Literals.Constants.TEST_TECHTIP);
                                    
										XmlElement xeTechTipChilds=xdocSample.CreateElement(Literals.Constants.TECHTIP);
										xeTest.AppendChild(xeTechTipChilds);
                                    
										XmlElement xeparaChild=xdocSample.CreateElement(Literals.Constants.PARA);
										XmlElement xesissearchCriteriaChild=xdocSample.CreateElement(Literals.Constants.SISSEARCHCRITERIA);
										XmlElement xesissearchManualChild=xdocSample.CreateElement(Literals.Constants.SISSEARCHMANUAL);
										if (dtblTechTips.Length > 0)
										{
											// The ampersand is replaced by hand, and InnerText
											// escapes it again when the document is written. A
											// single "&" therefore becomes "&amp;amp;" in the
											// file.
											xeparaChild.InnerText=((dtblTechTips[0][Literals.Constants.PARA]).ToString()).Replace("&", "&amp;");
											xesissearchCriteriaChild.InnerText=((dtblTechTips[0][Literals.Constants.SISSEARCHCRITERIA]).ToString()).Replace("&", "&amp;");
											xesissearchManualChild.InnerText=((dtblTechTips[0][Literals.Constants.SISSEARCHMANUAL]).ToString()).Replace("&", "&amp;");  
										}
										else 
										{
											xeparaChild.InnerText = string.Empty;
											xesissearchCriteriaChild.InnerText = string.Empty;
											xesissearchManualChild.InnerText = string.Empty;  
										}
										xeTechTipChilds.AppendChild(xeparaChild);
										xeTechTipChilds.AppendChild(xesissearchCriteriaChild);
										xeTechTipChilds.AppendChild(xesissearchManualChild);
									}
								}
							}
							xdocSample.Save(SaveFileDialog.FileName.ToString());
						}
					}
				}
				blnShowMessage = true;
				strLastSavePath = string.Empty;
				strDefaultFileName = txtWorkOrder.Text.ToString();
				Cursor.Current=Cursors.Default;
			}
			// The application exits whether or not the file was saved.
			Application.Exit();
		}

		/// <summary>
		/// This method comes into picture when View>Preferences menu item is clicked. 
		/// </summary>
		private void mnuPreferences_Click(object sender, System.EventArgs e)
		{
			try
			{
				blnMenuClicked=true;
				TAPreferences oTAPreferences = new TAPreferences();
				oTAPreferences.ShowDialog();	
				blnMenuClicked=false;

			}
			catch(Exception oException)
			{
				ExceptionWriter.WriteToLog(Literals.Constants.MODULE_HEADERS ,Literals.Constants.ERROR_CONTEXT,string.Empty,oException.Message);

			}
		}

		/// <summary>
		/// This method comes into picture when Help>Contents menu item is clicked. 
		/// </summary>
		private void mnuContents_Click(object sender, System.EventArgs e)
		{
			ipnlLaunch.Enabled=false;
			blnMenuClicked=true;
			ProcessInfo oProcInfo = new ProcessInfo();
			// Launches the help contents as a separate process through CreateProcess (coredll on the
			// device), so the help window runs beside this form rather than as a modal dialog.
			// blnMenuClicked is set first so the serial-number LostFocus check stays quiet while
			// focus leaves the form.
			WindowsCE.Coredll.CreateProcess(Literals.Constants.INTERNET_EXPLORER,Literals.Constants.PATH_CONTENTS,IntPtr.Zero,IntPtr.Zero, 0, 0, IntPtr.Zero, IntPtr.Zero, new byte[128], oProcInfo);			
		}

		/// <summary>
		/// This method comes into picture when the inspection tree view control comes into focus. 
		/// </summary>
		private void tvwInspections_GotFocus(object sender, System.EventArgs e)
		{
			if(IsSerialNumberEmpty())
			{
				oTALanguage.ShowMessage(TechnicalAnalysis.Literals.Constants.FILLSERIALNUMBER);
				blnMenuClicked=false;
				tabTAControl.SelectedIndex=0;
			
				txtSerialNumber.Focus();
			}
		}

		/// <summary>
		/// This method comes into picture when the product family combo box control comes into focus. 
		/// </summary>
		private void cboProductFamily_GotFocus(object sender, System.EventArgs e)
		{
			if(IsSerialNumberEmpty())
			{
				oTALanguage.ShowMessage(TechnicalAnalysis.Literals.Constants.FILLSERIALNUMBER);
				blnMenuClicked=false;
				tabTAControl.SelectedIndex=0;
			
				txtSerialNumber.Focus();
			}
		}

		/// <summary>
		/// This method resizes the screen.
		/// </summary>
		private void TALaunch_Resize(object sender, System.EventArgs e)
		{
			pnlHeader.Width=244;
			tabTAControl.Height=272;
			pnlHeaderDescription.Width=244;
			vsbLaunch.Value=vsbLaunch.Minimum;
			vsbLaunch.Visible=true;
			blnResize=true;
		}

		/// <summary>
		/// This method receives the focus and also sets the values of respective fields.
		/// </summary>
		private void TALaunch_GotFocus(object sender, System.EventArgs e)
		{
			txtSerialNumber.Focus();
			blnResize=false;
		}

		/// <summary>
		/// This method receives the changes made to the text box control and stores into TAHeader.
		/// </summary>
		private void txtSMU_TextChanged(object sender, System.EventArgs e)
		{
			try
			{
				if (txtSMU.Text.ToString().Trim()!=string.Empty)
				{
					if (decimal.Parse(txtSMU.Text.ToString())==0)
					{
						TAHeader.decSMU = 0;
					}
					else
					{
						TAHeader.decSMU = decimal.Parse(txtSMU.Text.ToString()) ;
					}
				}
				else
				{
					TAHeader.decSMU = 0;
				}
			}
			catch (Exception)
			{
				txtSMU.Text = string.Empty;
			}
		}

		/// <summary>
		/// This method receives the value entered by the user as key to check whether the keystroke is valid for the control and stores into the database.
		/// </summary>
		private void txtSMU_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
		{
			if ( char.IsNumber(e.KeyChar)  || e.KeyChar.ToString()=="." || e.KeyChar == 8)//ASCII for Numbers and dot symbol and back space
			{
				e.Handled = false;
			}
			else
			{
				e.Handled = true;
			}
		}

		/// <summary>
		/// This method receives the changes made to the combo box and stores into TAHeader.
		/// </summary>
		private void cboSMUOption_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			if(cboSMUOption.SelectedIndex!=-1)
			{
				TAHeader.strSMUOption = cboSMUOption.Text.ToString() ;
			}
		}

		/// <summary>
		/// This method receives the changes made to the combo box and stores into TAHeader.
		/// </summary>
		private void cboManufacturer_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			if(cboManufacturer.SelectedIndex!=-1)
			{
				TAHeader.strManufacturer = cboManufacturer.Text.ToString() ;
			}
		}


		/// <summary>
		/// This method helps in enabling/disabling controls based on the option in the combo box selected and also does the validations based on the selection.
		/// </summary>
		private void cboManufacturer_SelectedValueChanged(object sender, System.EventArgs e)
		{
			string strSerialnumber = txtSerialNumber.Text.Trim();
			// Index 0 is the first item added to the combo in InitializeComponent and index 1 the
			// second, so reordering those Items.Add calls changes which branch runs.
			if (cboManufacturer.SelectedIndex == 0)// Bellatec Inc. is selected in the combo box
			{
				txtSpecifyOther.Text = string.Empty;
				txtSpecifyOther.Enabled=false;
				txtSpecifyOther.BackColor=Color.LightGray;
				// bActivate is true only while SetSessionData is loading header defaults, so the
				// serial number is not validated against the manufacturer during that programmatic
				// change. It is cleared at the end, so every later user change is validated.
				if(!bActivate)
				{
					if(strSerialnumber.Length<3)
					{
						MessageBox.Show("Serial number must have a length of at least three characters (Example:1LW).");
						txtSerialNumber.Text=string.Empty;
						if (vsbLaunch.Visible)
                        {
                            vsbLaunch.Value = vsbLaunch.Minimum;
                        }
                        txtSerialNumber.Focus();
					}
					else if (strSerialnumber.Length>=3 && !IsValidCATSerialNumber(strSerialnumber))
					{
						MessageBox.Show("The serial number " + strSerialnumber +" that you entered for manufacturer Bellatec Inc., is not correct. Please verify serial number or manufacturer.");
						txtSerialNumber.Text=string.Empty;
						if (vsbLaunch.Visible)
                        {
                            vsbLaunch.Value = vsbLaunch.Minimum;
                        }
                        txtSerialNumber.Focus();
					}
				}
			}
			else if (cboManufacturer.SelectedIndex == 1)// Other manufacturer is selected in the combo box
			{
				txtSpecifyOther.Enabled=true;
				txtSpecifyOther.BackColor=Color.White;
				if (!bActivate && !IsValidNonCATSerialNumber(strSerialnumber))
				{
					MessageBox.Show("The serial number " + strSerialnumber + " that you entered for manufacturer other than Bellatec Inc., is not correct. Please verify serial number or manufacturer.");
					txtSerialNumber.Text=string.Empty;
					if (vsbLaunch.Visible)
                    {
                        vsbLaunch.Value = vsbLaunch.Minimum;
                    }
                    txtSerialNumber.Focus();
				}
			}
			bActivate = false ;
		}

		/// <summary>
		/// This method receives the changes made to the text box control and stores into TAHeader.
		/// </summary>
		private void txtSpecifyOther_TextChanged(object sender, System.EventArgs e)
		{
			if (txtSpecifyOther.Text.ToString().Trim()==string.Empty)
			{
				TAHeader.strSpecifyOtherManufacturer=string.Empty ;
			}
			else
			{
				TAHeader.strSpecifyOtherManufacturer=txtSpecifyOther.Text.ToString() ;
			}
		}

		/// <summary>
		/// This method gets the product family details and updates into the combo box.
		/// </summary>
		public void PopulateProductCombo()
		{
			try
			{
				blnPopulateProductCombo=true;
				// blnPopulateProductCombo stays set while SelectedIndex changes here, so the
				// change handler does not demand a serial number for this programmatic selection.
				if(strStatus==Literals.Constants.NEW)
				{	
					cboProductFamily.Items.Clear();
					SortComboBox();
					intCount=0;
					cboProductFamily.DropDownStyle=ComboBoxStyle.DropDownList;
					cboProductFamily.SelectedIndex=0;
				}
				else if(strStatus==Literals.Constants.FILEOPEN)
				{
					DataSet dsFileOpen=new DataSet();
					dsFileOpen=oTAXMLAccess.ReadXML(strFileOpenPath);
					if(dsFileOpen!=null)
					{
						// Selecting the saved family raises the change handler, whose template
						// branch is skipped because strSelectedIndex is "FROM FILEOPEN".
						cboProductFamily.SelectedItem=dsFileOpen.Tables[Literals.Constants.ANALYSIS].Rows[0][Literals.Constants.PRODUCTDESCRIPTION].ToString();
					}
					dgrTests.DataBindings.Clear();
					dgrTests.Refresh();
				}
			}
			catch(Exception oException)
			{
				ExceptionWriter.WriteToLog(Literals.Constants.MODULE_HEADERS ,Literals.Constants.ERROR_CONTEXT,"PopulateProductCombo",oException.Message);
			}
		}

		/// <summary>
		/// This method comes into picture when the Product Family combo box control is changed. 
		/// </summary>
		private void cboProductFamily_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			try
			{
				Cursor.Current=Cursors.WaitCursor;
				TAHeader.strInspectionTime = m_TimePicker.Value.ToLongTimeString();
				TAHeader.strInspectionDate = System.DateTime.Now.ToShortDateString();
				// This runs when the user picks a family before entering a serial number. It
				// collapses the open inspection node and clears the selection, and blnIndexChange
				// makes SetFocusToSerialNumber show the prompt. blnPopulateProductCombo skips this
				// path for programmatic fills.
				if(!blnPopulateProductCombo && !blnOpenMenuClicked && TAHeader.strSerialNo==string.Empty)
				{
					// If the tree has fewer than two root nodes, Nodes[1] throws. The outer catch
					// then clears the tree.
					if (tvwInspections.Nodes[0].IsExpanded)
					{
						tvwInspections.Nodes[0].Collapse();
					}
					else if (tvwInspections.Nodes[1].IsExpanded)
					{
						tvwInspections.Nodes[1].Collapse();
					}
					SetFocusToSerialNumber();
					blnIndexChange=true;
				}
				blnPopulateProductCombo=false;

				// A new inspection is built only when a template file for the selected family
				// exists under PATHTAE. strSelectedIndex is "FROM FILEOPEN" while a file is being
				// opened, which stops the selection change made by PopulateProductCombo from
				// resetting the form.
				if((strSelectedIndex=="FROM NEW")&&(cboProductFamily.SelectedIndex!=-1)&&(cboProductFamily.Items.Count>0)&&System.IO.File.Exists(Literals.Constants.PATHTAE+cboProductFamily.SelectedItem.ToString()+ Literals.Constants.XMLEXTENSION))	
				{
					if(strStatus!=Literals.Constants.NEW)
					{
						strStatus=Literals.Constants.NEW;
					}
					Cursor.Current=Cursors.Default;
					if(blnIsDirtyFlag && blnShowMessage)
					{
						DialogResult oDialogResult=oTALanguage.ShowMessage(TechnicalAnalysis.Literals.Constants.SAVECHANGES,MessageBoxButtons.YesNo);
						if(oDialogResult==DialogResult.Yes)
						{   
							SaveFileDialog SaveFileDialog=new SaveFileDialog();
							SaveFileDialog.Filter=TechnicalAnalysis.Literals.Constants.FILTER;
							ReadRegistry();
							SaveFileDialog.InitialDirectory = dsRegistryXML.Tables[0].Rows[0]["lastsavepath"].ToString() ;
							if (strLastSavePath == string.Empty)
							{
								SaveFileDialog.ShowDialog();
							}
							else
							{
								SaveFileDialog.FileName = strLastSavePath;
							}
							dsRegistryXML.Tables[0].Rows[0]["lastsavepath"] = SaveFileDialog.FileName.ToString();
							WriteRegistry();
							if(SaveFileDialog.FileName!=string.Empty)
							{
								Cursor.Current=Cursors.WaitCursor;
								DataTable dtblAnalysis=TACommon.dsTA.Tables[TechnicalAnalysis.Literals.Constants.ANALYSIS];
								DataTable dtblInspections=TACommon.dsTA.Tables[TechnicalAnalysis.Literals.Constants.INSPECTIONS];
								DataTable dtblColumns=TACommon.dsTA.Tables[TechnicalAnalysis.Literals.Constants.COLUMNS];
                        
								XmlDocument xdocSample=new XmlDocument();
								string strXmlText="<analysis sessionID = '" + TAHeader.intSessionID + "' > </analysis>";
                        
								xdocSample.Load(new StringReader(strXmlText));
								XmlElement xeProductDescChild=xdocSample.CreateElement(TechnicalAnalysis.Literals.Constants.PRODUCTDESCRIPTION);
								xeProductDescChild.InnerText=((dtblAnalysis.Rows[0][TechnicalAnalysis.Literals.Constants.PRODUCTDESCRIPTION]).ToString());
								xdocSample.DocumentElement.AppendChild(xeProductDescChild);
								XmlElement xeHeaderChild=xdocSample.CreateElement(TechnicalAnalysis.Literals.Constants.HEADER);
								xdocSample.DocumentElement.AppendChild(xeHeaderChild);
								XmlElement xeSerialnumberChild=xdocSample.CreateElement(TechnicalAnalysis.Literals.Constants.SERIALNUMBER);
								XmlElement xeModelChild=xdocSample.CreateElement(TechnicalAnalysis.Literals.Constants.MODEL);
								XmlElement xeDealercodeChild=xdocSample.CreateElement(TechnicalAnalysis.Literals.Constants.DEALERCODE);
								XmlElement xeInspectorChild=xdocSample.CreateElement(TechnicalAnalysis.Literals.Constants.INSPECTOR);
								XmlElement xeWorkorderChild=xdocSample.CreateElement(TechnicalAnalysis.Literals.Constants.WORKORDER);
								XmlElement xeCustomerChild=xdocSample.CreateElement(TechnicalAnalysis.Literals.Constants.CUSTOMER);
								XmlElement xeTemperatureChild=xdocSample.CreateElement(TechnicalAnalysis.Literals.Constants.TEMPERATURE);
								XmlElement xeTempunitChild=xdocSample.CreateElement(TechnicalAnalysis.Literals.Constants.TEMPUNIT);
								XmlElement xeTimeChild=xdocSample.CreateElement(TechnicalAnalysis.Literals.Constants.TIME);

								xeTimeChild.SetAttribute(TechnicalAnalysis.Literals.Constants.FORMAT, System.Globalization.DateTimeFormatInfo.CurrentInfo.LongTimePattern);

								XmlElement xeDateChild=xdocSample.CreateElement(TechnicalAnalysis.Literals.Constants.DATE);

								xeDateChild.SetAttribute(TechnicalAnalysis.Literals.Constants.FORMAT, System.Globalization.DateTimeFormatInfo.CurrentInfo.ShortDatePattern);
								XmlElement xeSMUChild = xdocSample.CreateElement(TechnicalAnalysis.Literals.Constants.SMU);
								XmlElement xeSMUOptionChild = xdocSample.CreateElement(TechnicalAnalysis.Literals.Constants.SMUOPTIONCOLUMN);
								XmlElement xeManufacturerChild = xdocSample.CreateElement(TechnicalAnalysis.Literals.Constants.MANUFACTURER);
								XmlElement xeSpecifyChild = xdocSample.CreateElement(TechnicalAnalysis.Literals.Constants.SPECIFY);

								xeSerialnumberChild.InnerText=TAHeader.strSerialNo;
								xeModelChild.InnerText=TAHeader.strModel;
								xeDealercodeChild.InnerText=TAHeader.strDealer;
								xeInspectorChild.InnerText=TAHeader.strInspector;
								xeWorkorderChild.InnerText=TAHeader.strWorkOrder;
								xeCustomerChild.InnerText=TAHeader.strCustomer;
								xeTemperatureChild.InnerText=TAHeader.decTemparature.ToString();
								xeTempunitChild.InnerText=TAHeader.strTempOption;
								xeTimeChild.InnerText=TAHeader.strInspectionTime.ToString();
								xeDateChild.InnerText=TAHeader.strInspectionDate.ToString();
								xeSMUChild.InnerText = TAHeader.decSMU.ToString();
								if (TAHeader.strSMUOption.Equals(TechnicalAnalysis.Literals.Constants.HOURS))
								{
									xeSMUOptionChild.InnerText = TechnicalAnalysis.Literals.Constants.GHOURS;
								}
								else if (TAHeader.strSMUOption.Equals(TechnicalAnalysis.Literals.Constants.KILOMETER))
								{
									xeSMUOptionChild.InnerText = TechnicalAnalysis.Literals.Constants.GKILO;
								}
								else if (TAHeader.strSMUOption.Equals(TechnicalAnalysis.Literals.Constants.MILE))
								{
									xeSMUOptionChild.InnerText = TechnicalAnalysis.Literals.Constants.GMILAGE;
								}
								xeManufacturerChild.InnerText = TAHeader.strManufacturer;
								xeSpecifyChild.InnerText = TAHeader.strSpecifyOtherManufacturer;

								xdocSample.DocumentElement.ChildNodes.Item(1).AppendChild(xeSerialnumberChild);
								xdocSample.DocumentElement.ChildNodes.Item(1).AppendChild(xeModelChild);
								xdocSample.DocumentElement.ChildNodes.Item(1).AppendChild(xeDealercodeChild);
								xdocSample.DocumentElement.ChildNodes.Item(1).AppendChild(xeInspectorChild);
								xdocSample.DocumentElement.ChildNodes.Item(1).AppendChild(xeWorkorderChild);
								xdocSample.DocumentElement.ChildNodes.Item(1).AppendChild(xeCustomerChild);
								xdocSample.DocumentElement.ChildNodes.Item(1).AppendChild(xeTemperatureChild);
								xdocSample.DocumentElement.ChildNodes.Item(1).AppendChild(xeTempunitChild);
								xdocSample.DocumentElement.ChildNodes.Item(1).AppendChild(xeTimeChild);
								xdocSample.DocumentElement.ChildNodes.Item(1).AppendChild(xeDateChild);
								xdocSample.DocumentElement.ChildNodes.Item(1).AppendChild(xeManufacturerChild);
								xdocSample.DocumentElement.ChildNodes.Item(1).AppendChild(xeSpecifyChild);
								xdocSample.DocumentElement.ChildNodes.Item(1).AppendChild(xeSMUChild);
								xdocSample.DocumentElement.ChildNodes.Item(1).AppendChild(xeSMUOptionChild);

								for (int intCounter=0;intCounter<dtblInspections.Rows.Count;intCounter++)
								{
									XmlElement xeInspections=xdocSample.CreateElement(TechnicalAnalysis.Literals.Constants.INSPECTIONS);
									xeInspections.SetAttribute(TechnicalAnalysis.Literals.Constants.TYPEATTRIBUTE,(dtblInspections.Rows[intCounter][TechnicalAnalysis.Literals.Constants.TYPEATTRIBUTE]).ToString());
									xdocSample.DocumentElement.AppendChild(xeInspections);
                            
									XmlElement xeColumns=xdocSample.CreateElement(TechnicalAnalysis.Literals.Constants.COLUMNS);
									xeInspections.AppendChild(xeColumns);
              
									DataRow[] drowColumnRows= dtblColumns.Rows[intCounter].GetChildRows(TechnicalAnalysis.Literals.Constants.COLUMNS_COLUMN);
									foreach(DataRow draColumnRow in drowColumnRows)
									{
										XmlElement xeColumn=xdocSample.CreateElement(TechnicalAnalysis.Literals.Constants.COLUMN);
										xeColumn.InnerText=((draColumnRow[0]).ToString());
										xeColumns.AppendChild(xeColumn);
									}

									DataRow[] drowInspRows=dtblInspections.Rows[intCounter].GetChildRows(TechnicalAnalysis.Literals.Constants.INSPECTION_SYSTEM);
									foreach(DataRow draInspRow in drowInspRows)
									{
										XmlElement xeSystem=xdocSample.CreateElement(TechnicalAnalysis.Literals.Constants.SYSTEM);
										xeSystem.SetAttribute(TechnicalAnalysis.Literals.Constants.NAME, (draInspRow[ TechnicalAnalysis.Literals.Constants.NAME]).ToString());
										xeInspections.AppendChild(xeSystem);
										DataRow[] drowSystemRows=draInspRow.GetChildRows(TechnicalAnalysis.Literals.Constants.SYSTEM_TEST);
										foreach(DataRow drarow in drowSystemRows)
										{
											XmlElement xeTest=xdocSample.CreateElement(TechnicalAnalysis.Literals.Constants.TEST);
											xeSystem.AppendChild(xeTest);
											int colcounter =  0;
											foreach(DataRow draColumnRow in  drowColumnRows)
											{
												string DataColumn=((draColumnRow[0]).ToString());
												DataColumn = TACommon.XMLColumnName(DataColumn);
												XmlElement xeColionName=xdocSample.CreateElement(DataColumn.ToString()) ;
												xeColionName.InnerText= ((drarow[DataColumn.ToString()]).ToString());
												xeTest.AppendChild(xeColionName);
												colcounter++;
											}
                                    
											DataRow[] dtblTechTips = drarow.GetChildRows(Literals.Constants.TEST_TECHTIP);
                                    
											XmlElement xeTechTipChilds=xdocSample.CreateElement(Literals.Constants.TECHTIP);
											xeTest.AppendChild(xeTechTipChilds);
                                    
											XmlElement xeparaChild=xdocSample.CreateElement(Literals.Constants.PARA);
											XmlElement xesissearchCriteriaChild=xdocSample.CreateElement(Literals.Constants.SISSEARCHCRITERIA);
											XmlElement xesissearchManualChild=xdocSample.CreateElement(Literals.Constants.SISSEARCHMANUAL);
											if (dtblTechTips.Length > 0)
											{
												xeparaChild.InnerText=((dtblTechTips[0][Literals.Constants.PARA]).ToString()).Replace("&", "&amp;");
												xesissearchCriteriaChild.InnerText=((dtblTechTips[0][Literals.Constants.SISSEARCHCRITERIA]).ToString()).Replace("&", "&amp;");
												xesissearchManualChild.InnerText=((dtblTechTips[0][Literals.Constants.SISSEARCHMANUAL]).ToString()).Replace("&", "&amp;");  
											}
											else 
											{
												xeparaChild.InnerText = string.Empty;
												xesissearchCriteriaChild.InnerText = string.Empty;
												xesissearchManualChild.InnerText = string.Empty;  
											}
											xeTechTipChilds.AppendChild(xeparaChild);
											xeTechTipChilds.AppendChild(xesissearchCriteriaChild);
											xeTechTipChilds.AppendChild(xesissearchManualChild);
										}
									}
								}

								xdocSample.Save(SaveFileDialog.FileName.ToString());
								Cursor.Current=Cursors.Default;
							}
						}
					}
					Cursor.Current=Cursors.WaitCursor;
					blnShowMessage = true;
					strLastSavePath = string.Empty;
					strDefaultFileName = txtWorkOrder.Text.ToString();
						if(strStatus==Literals.Constants.NEW)
						{
							PopulateInspectionTreeView();
						}
						dgrTests.SendToBack();
						dgrTests.Visible=false;
						Cursor.Current=Cursors.Default;
						tabTAControl.SelectedIndex=0;
						pnlHeader.Width=244;
						tabTAControl.Height=272;
						pnlHeaderDescription.Width=244;
						vsbLaunch.Value=vsbLaunch.Minimum;
						vsbLaunch.Visible=true;
						ipnlLaunch.Enabled=false;
						// Clearing the serial box runs its TextChanged handler, which empties
						// TAHeader.strSerialNo, so the next family change again demands a serial
						// number.
						txtSerialNumber.Text="";
						txtCustomer.Text="";
						txtModel.Text="";
						txtWorkOrder.Text="";

						txtTemperature.Text="0";
						txtSMU.Text="0";
						cboSMUOption.SelectedIndex=0;
						cboManufacturer.SelectedIndex=0;    
						txtSpecifyOther.Text="";    
						txtSpecifyOther.BackColor=Color.LightGray;
                        
						txtSerialNumber.Focus(); 					
				}
				if(strSelectedIndex!="FROM NEW")
				{
					strSelectedIndex="FROM NEW";
				}
				// Every pass, including the error-free file-open path, leaves the session marked
				// as unchanged.
				blnIsDirtyFlag = false;	
			}
			catch(Exception oException)
			{
				Cursor.Current=Cursors.Default;
				ExceptionWriter.WriteToLog(Literals.Constants.MODULE_HEADERS ,Literals.Constants.ERROR_CONTEXT,string.Empty,oException.Message);
				tvwInspections.Nodes.Clear();
				dgrTests.SendToBack();
				dgrTests.Visible=false;
				lblDefaultFormDescription.Visible=true;
			}
		}

		/// <summary>
		/// This method gets the inspection details and updates into the tree view
		/// </summary>
		public void PopulateInspectionTreeView()
		{
			// The counter is incremented before the try block, so it counts attempts to open a
			// family, including those that fail.
			TACommon.intProductFamilyOpened++;
			try
			{
				DataTable oTADataTable = new DataTable();
				if (strStatus==TechnicalAnalysis.Literals.Constants.NEW)
				{
					strXMLFileName=TechnicalAnalysis.Literals.Constants.PATHTAE+cboProductFamily.SelectedItem.ToString()+TechnicalAnalysis.Literals.Constants.XMLEXTENSION;
					oTADataTable=oTANavigation.GetTA(strXMLFileName);
				}
				else if (strStatus==TechnicalAnalysis.Literals.Constants.FILEOPEN)
				{
					strXMLFileName=strFileOpenPath;
					dgrTests.SendToBack();
					dgrTests.Visible=false;
					lblDefaultFormDescription.Visible=true;
					oTADataTable=oTANavigation.GetTA(strXMLFileName);
					blnIsDirtyFlag=false;	
				}
				if((TACommon.dsTA!=null))
				{
					// A test table with 11 or fewer columns is the older file layout without a
					// type column. The type column is added both to the column list of the TA2
					// inspection and to the test table, so the later save code finds a matching
					// field for it.
					if(TACommon.dsTA.Tables[Literals.Constants.TEST].Columns.Count<=11)
					{
						// Set before the message box so that the serial-number LostFocus caused by
						// the box does not prompt a second time.
						blnFocus=true;
						MessageBox.Show("The format of the loaded file is no longer supported, and a Unit value must be specified for numeric values for TA2 inspection.");
                        DataRow oDataRow = TACommon.dsTA.Tables[Literals.Constants.COLUMN].NewRow();
                        oDataRow[TechnicalAnalysis.Literals.Constants.COLUMN_TEXT] = TechnicalAnalysis.Literals.Constants.TYPEATTRIBUTE;
						oDataRow[TechnicalAnalysis.Literals.Constants.COLUMNS_IDATTRIBUTE] =(int)(TACommon.dsTA.Tables[Literals.Constants.COLUMNS].Select("inspections_id = "+ (int)Literals.Constants.INSPECTION_IDTA2)[0][TechnicalAnalysis.Literals.Constants.COLUMN_IDATTRIBUTE]);
						TACommon.dsTA.Tables[Literals.Constants.COLUMN].Rows.Add(oDataRow);
						TACommon.dsTA.Tables[Literals.Constants.TEST].Columns.Add(TechnicalAnalysis.Literals.Constants.TYPEATTRIBUTE);
					}
				}
				tvwInspections.Nodes.Clear();
				TreeNode tndInspectionNode=new TreeNode(Literals.Constants.INSPECTION_TEXT);
				tndInspectionNode.Tag=Literals.Constants.INSPECTION_TEXT;
				tvwInspections.Nodes.Add(tndInspectionNode);
				ArrayList arryListAdded = new ArrayList();
				ArrayList arryListIds = new ArrayList();
				// Column 0 of each row is the inspection type name and column 1 is its id. Only
				// the first id seen for each name is kept, so arryListAdded and arryListIds stay
				// aligned by index.
				DataRow[] DataRows = oTADataTable.Select();
				intCount=0;
				while (intCount <= DataRows.Length-1)
				{
					if (!arryListAdded.Contains(DataRows[intCount][0].ToString()))
					{
						arryListAdded.Add(DataRows[intCount][0].ToString());
						arryListIds.Add(DataRows[intCount][1].ToString());
					}
					intCount++;
				}
				
				intCount=0;
				intCount=0;
				TreeNode tndlocalnewnode;
				while(intCount <= arryListAdded.Count - 1)
				{
					tndlocalnewnode=new TreeNode(arryListAdded[intCount].ToString());
					tndlocalnewnode.Tag= arryListIds[intCount].ToString();
                    tndlocalnewnode.ImageIndex = -1;
					tndInspectionNode.Nodes.Add(tndlocalnewnode);
					intCount++;
				}
				intCount=0;
				foreach(DataRow localRow in oTADataTable.Rows)
				{
					TreeNode newnode=new TreeNode();
					newnode.Text=localRow[Literals.Constants.INSPECTION_NAMEATTRIBUTE].ToString();
					newnode.Tag=localRow[TechnicalAnalysis.Literals.Constants.INSPECTION_SYSTEM_ID].ToString();
                    newnode.ImageIndex = 0;
					// Each system is placed under the child node whose position matches its type
					// name in arryListAdded. A type missing from that list gives -1 and throws.
					tvwInspections.Nodes[0].Nodes[arryListAdded.IndexOf(localRow[TechnicalAnalysis.Literals.Constants.INSPECTION_TYPE].ToString())].Nodes.Add(newnode);
				}

				tvwInspections.CollapseAll();
				
				if(tvwInspections.Nodes.Count!=0)
				{
					tvwInspections.Nodes[0].Expand();
				}
				dgrTests.Refresh();
			}
			catch(Exception oException)
			{
				ExceptionWriter.WriteToLog(Literals.Constants.MODULE_HEADERS,Literals.Constants.ERROR_CONTEXT,string.Empty,oException.Message);
				tvwInspections.Nodes.Clear();
				dgrTests.SendToBack();
				dgrTests.Visible=false;
				lblDefaultFormDescription.Visible=true;
			}
		}

		/// <summary>
		/// This method gets the inspection details and updates into the tree view
		/// </summary>
		public void PopulateInspectionTreeView(DataSet dsTASystems)
		{
			TACommon.intProductFamilyOpened++;
			try
			{
				DataTable oTADataTable = new DataTable();
				strXMLFileName=strFileOpenPath;
				dgrTests.SendToBack();
				dgrTests.Visible=false;
				lblDefaultFormDescription.Visible=true;
				oTADataTable=oTANavigation.GetTA(dsTASystems);
		
				if((TACommon.dsTA!=null))
				{
					if(TACommon.dsTA.Tables[Literals.Constants.TEST].Columns.Count<=11)
					{
						//Adding new column to the TACommon.dsTA dataset
						MessageBox.Show("The format of the loaded file is no longer supported, and a Unit value must be specified for numeric values for TA2 inspection.");
						DataRow oDataRow = TACommon.dsTA.Tables[Literals.Constants.COLUMN].NewRow();
                        oDataRow[TechnicalAnalysis.Literals.Constants.COLUMN_TEXT] = TechnicalAnalysis.Literals.Constants.TYPEATTRIBUTE;
						oDataRow[TechnicalAnalysis.Literals.Constants.COLUMNS_IDATTRIBUTE] =(int)(TACommon.dsTA.Tables[Literals.Constants.COLUMNS].Select("inspections_id = "+ (int)Literals.Constants.INSPECTION_IDTA2)[0][TechnicalAnalysis.Literals.Constants.COLUMN_IDATTRIBUTE]);
						TACommon.dsTA.Tables[Literals.Constants.COLUMN].Rows.Add(oDataRow);
						TACommon.dsTA.Tables[Literals.Constants.TEST].Columns.Add(TechnicalAnalysis.Literals.Constants.TYPEATTRIBUTE);
					}
				}
				blnIsDirtyFlag=false;
				tvwInspections.Nodes.Clear();
				TreeNode tndInspectionNode=new TreeNode(Literals.Constants.INSPECTION_TEXT);
				tndInspectionNode.Tag=Literals.Constants.INSPECTION_TEXT;
				tvwInspections.Nodes.Add(tndInspectionNode);
				ArrayList arryListAdded = new ArrayList();
				ArrayList arryListIds = new ArrayList();
				DataRow[] DataRows = oTADataTable.Select();
				intCount=0;
				while (intCount <= DataRows.Length-1)
				{
					if (!arryListAdded.Contains(DataRows[intCount][0].ToString()))
					{
						arryListAdded.Add(DataRows[intCount][0].ToString());
						arryListIds.Add(DataRows[intCount][1].ToString());
					}
					intCount++;
				}
				
				intCount=0;
				intCount=0;
				TreeNode tndlocalnewnode;
				while(intCount <= arryListAdded.Count - 1)
				{
					tndlocalnewnode=new TreeNode(arryListAdded[intCount].ToString());
					tndlocalnewnode.Tag= arryListIds[intCount].ToString();
					tndInspectionNode.Nodes.Add(tndlocalnewnode);
					intCount++;
				}
				intCount=0;
				foreach(DataRow localRow in oTADataTable.Rows)
				{
					TreeNode newnode=new TreeNode();
					newnode.Text=localRow[Literals.Constants.INSPECTION_NAMEATTRIBUTE].ToString();
					newnode.Tag=localRow[TechnicalAnalysis.Literals.Constants.INSPECTION_SYSTEM_ID].ToString();
					tvwInspections.Nodes[0].Nodes[arryListAdded.IndexOf(localRow[TechnicalAnalysis.Literals.Constants.INSPECTION_TYPE].ToString())].Nodes.Add(newnode);
				}
				tvwInspections.CollapseAll();
				if(tvwInspections.Nodes.Count!=0)
				{
					tvwInspections.Nodes[0].Expand();
				}
				dgrTests.Refresh();
			}
			catch(Exception oException)
			{
				ExceptionWriter.WriteToLog(Literals.Constants.MODULE_HEADERS,Literals.Constants.ERROR_CONTEXT,string.Empty,oException.Message);
				tvwInspections.Nodes.Clear();
				dgrTests.SendToBack();
				dgrTests.Visible=false;
				lblDefaultFormDescription.Visible=true;
			}
		}

		/// <summary>
		/// This method gets the tests for the details selected and updates them in to the respective appropriate controls in the 
		/// navigation tab.
		/// </summary>
		private void tvwInspections_AfterSelect(object sender, System.Windows.Forms.TreeViewEventArgs e)
		{
			try
			{
				TAInspection  oTAInspection= new TAInspection();
				TreeNode nodeSelected=e.Node;
				// The add-test button is hidden on the root and on the four inspection-type nodes
				// and shown on system nodes. Any node whose text equals one of those captions is
				// treated the same way.
				if ((nodeSelected.Text== Literals.Constants.INSPECTION_TEXT)||(nodeSelected.Text== Literals.Constants.INSPECTION_TA1TEXT)||(nodeSelected.Text== Literals.Constants.INSPECTION_TA2TEXT)||(nodeSelected.Text== Literals.Constants.INSPECTION_DAILYTEXT)|| (nodeSelected.Text== Literals.Constants.INSPECTION_PMTEXT))
				{
					btnAddNewtest.Visible=false;
				}
				else
				{
					btnAddNewtest.Visible=true;
				}
				if(nodeSelected.Text!=Literals.Constants.INSPECTION_TEXT)
				{
					// nodeSelected.Parent is never null here, because only the root has no parent
					// and the root is excluded by the test above.
					if(nodeSelected.Parent.Text==TechnicalAnalysis.Literals.Constants.INSPECTION_TA1TEXT)
					{
						blnTA1Clicked = true;
						blnTA2Clicked = false;
						blnDailyClicked = false;
						blnPMClicked= false;
						if(nodeSelected.Text==TechnicalAnalysis.Literals.Constants.OVERALLSTATUSTEXT)
						{
							blnOverallSystemClicked=true;
						}
						else
						{
							blnOverallSystemClicked=false;
						}					
					}

					else if (nodeSelected.Parent.Text == TechnicalAnalysis.Literals.Constants.INSPECTION_TA2TEXT)
					{
						blnTA2Clicked = true;
						blnTA1Clicked = false;
						blnDailyClicked = false;
						blnPMClicked= false;
						if(nodeSelected.Text==TechnicalAnalysis.Literals.Constants.OVERALLSTATUSTEXT)
						{
							blnOverallSystemClicked=true;
						}
						else
						{
							blnOverallSystemClicked=false;
						}
					}

					else if (nodeSelected.Parent.Text==Literals.Constants.INSPECTION_DAILYTEXT)
					{
						blnTA2Clicked = false;
						blnTA1Clicked = false;
						blnDailyClicked = true;
						blnPMClicked= false;
					}

					else if (nodeSelected.Parent.Text==Literals.Constants.INSPECTION_PMTEXT)
					{
						blnTA2Clicked = false;
						blnTA1Clicked = false;
						blnDailyClicked = false;
						blnPMClicked= true;
					}

					else
					{
						blnTA1Clicked = false;
						blnTA2Clicked = false;
						blnDailyClicked = false;
						blnPMClicked= false;
						blnOverallSystemClicked=false;
					}
					
					//Prepare the DataTable to show the respective tests
					if (nodeSelected.Parent.Text!=Literals.Constants.INSPECTION_TEXT)
					{
						// Parent.Tag holds the inspection id and the node's own Tag holds the
						// system id, both set as strings when the tree was built.
						intInspectionId=int.Parse(tvwInspections.SelectedNode.Parent.Tag.ToString());
						intSystemID =int.Parse(tvwInspections.SelectedNode.Tag.ToString());
						dtTestsData=new DataTable();
						dtTestsData=oTAInspection.GetTests(intInspectionId,intSystemID);
						dtDescription=dtTestsData;
						dgrTests.BringToFront();
						dgrTests.Visible=true;
						lblDefaultFormDescription.Visible=false;
						AddGridStyles();
						dgrTests.DataSource=dtTestsData;
						bindingManager = this.BindingContext[dgrTests.DataSource];
					}
					else
					{
						dgrTests.SendToBack();
						dgrTests.Visible=false;
						lblDefaultFormDescription.Visible=true;
					}
				}
				else
				{
					dgrTests.SendToBack();
					dgrTests.Visible=false;
					lblDefaultFormDescription.Visible=true;
				}
				// The temporary edit tables are emptied only when the selected system differs from
				// the one they were last filled for in CreateTemporaryTable.
				if(intSystemID != intSystemIDTemp)
				{
					dtTemporaryTA1.Clear();
					dtTemporaryTA2.Clear();
					dtTemporaryDaily.Clear();
					dtTemporaryPM.Clear();
				}
			}
			catch(Exception oException)
			{
				ExceptionWriter.WriteToLog(Literals.Constants.MODULE_HEADERS,Literals.Constants.ERROR_CONTEXT,string.Empty,oException.Message);
			}
		}

		/// <summary>
		/// This method paints the controls in the Navigation tab.
		/// </summary>
		private void PaintScreenControlsNavigation()
		{
			try
			{
				lblDefaultForm.Text = oTALanguage.RetrieveCaption(Literals.Constants.DEFAULTFORM);
				tabpageTestsNavigation.Text = oTALanguage.RetrieveCaption(Literals.Constants.NAVIGATIONLABEL);
				lblBeginusingTA.Text = oTALanguage.RetrieveCaption(Literals.Constants.BEGINUSINGTA);
				lblDefaultFormDescription.Text = oTALanguage.RetrieveCaption(Literals.Constants.DEFAULTFORMDESCRIPTION);
			}
			catch(Exception oException)
			{
				ExceptionWriter.WriteToLog(Literals.Constants.MODULE_HEADERS,Literals.Constants.ERROR_CONTEXT,string.Empty,oException.Message);
			}
		}

		/// <summary>
		/// This method comes into picture when a cell is clicked in the data grid control. Here, a row corresponding
		/// to the cell clicked is taken, its tag value is retrieved for reading the Fieldparameters, the respective Edittest
		/// form is loaded.
		/// </summary>
		private void dgrTests_Click(object sender, System.EventArgs e)
		{
			int intCounter=0;
			blnIsDirtyFlag = true;
			// bindingManager is assigned only after a system node is selected. A click on the grid
			// before that throws a NullReferenceException outside the try block.
			DataRowView currentRow = (DataRowView)bindingManager.Current;
			dtTemporaryTA1.Clear();
			dtTemporaryTA2.Clear();
			dtTemporaryDaily.Clear();
			dtTemporaryPM.Clear();
			EditTestTA2.bIsNew=true;
			try
			{
				CreateTemporaryTable();
				DataGridCell oCurrentCell = dgrTests.CurrentCell;
				int intRowNumber = oCurrentCell.RowNumber;
				if (blnTA1Clicked || blnOverallSystemClicked)
				{ 
					// Overall status under TA2 is read with TA2 column positions: 8 and 9 hold
					// comments and repair. The TA1 layout keeps them at 2 and 3.
					if (blnTA2Clicked && blnOverallSystemClicked)
					{
						strStatusValueForTA1TestsEdit=dgrTests[intRowNumber,0].ToString();
						strDescriptionValueForTA1TestsEdit=dgrTests[intRowNumber,1].ToString();
						strCommentsValueForTA1TestsEdit=dgrTests[intRowNumber,8].ToString();
						strRepairrecommendationValueForTA1TestsEdit=dgrTests[intRowNumber,9].ToString();
					}
					else
					{
						strStatusValueForTA1TestsEdit=dgrTests[intRowNumber,0].ToString();
						strDescriptionValueForTA1TestsEdit=dgrTests[intRowNumber,1].ToString();
						strCommentsValueForTA1TestsEdit=dgrTests[intRowNumber,2].ToString();
						strRepairrecommendationValueForTA1TestsEdit=dgrTests[intRowNumber,3].ToString();
					}
					EditTestTA1 oEditTestTA1=new EditTestTA1(); 
					oEditTestTA1.ShowDialog();
					intCounter=0;
					// blnClosed is set by the edit dialog. When it is false, the dialog's copy of
					// all rows is written back position by position, so the temporary table must
					// keep the row order of dtTestsData.
					if(!blnClosed) 
					{
						foreach(DataRow oDataRowTemporary in dtTemporaryTA1.Rows)
						{
							dtTestsData.Rows[intCounter][0]=oDataRowTemporary[0];
							dtTestsData.Rows[intCounter][1]=oDataRowTemporary[1];
							dtTestsData.Rows[intCounter][2]=oDataRowTemporary[2];
							dtTestsData.Rows[intCounter][3]=oDataRowTemporary[3];
							dtTestsData.Rows[intCounter][4]=oDataRowTemporary[4];
							intCounter++;
						}
					}
				}
				else if (blnTA2Clicked)
				{
					if(!blnOverallSystemClicked)
					{
						strStatusValueForTA2TestsEdit=dgrTests[intRowNumber,0].ToString();
						strDescriptionValueForTA2TestsEdit=dgrTests[intRowNumber,1].ToString();
						strTypeValueForTA2TestsEdit=dgrTests[intRowNumber,2].ToString();
						// Trailing line breaks and tabs are stripped from the type value before
						// the edit form receives it.
						char[] chrArrayToBeTrimmed = {'\r', '\n', '\t'};
						strTypeValueForTA2TestsEdit=strTypeValueForTA2TestsEdit.TrimEnd(chrArrayToBeTrimmed);
						strUnitsValueForTA2TestsEdit=dgrTests[intRowNumber,3].ToString();
						// An empty numeric cell is sent to the edit form as zero. Non-numeric text
						// makes Convert.ToDecimal throw, and the click is then only logged.
						if(dgrTests[intRowNumber,4].ToString().Trim()=="")
						{
							decObserValueForTA2TestsEdit=Convert.ToDecimal(TechnicalAnalysis.Literals.Constants.ZEROSTRING);
						}
						else
						{
							decObserValueForTA2TestsEdit = Convert.ToDecimal(dgrTests[intRowNumber,4].ToString());
						}
						if(dgrTests[intRowNumber,5].ToString().Trim()=="")
						{
							decSpecsValueForTA2TestsEdit=Convert.ToDecimal(TechnicalAnalysis.Literals.Constants.ZEROSTRING);
						}
						else
						{
							decSpecsValueForTA2TestsEdit = Convert.ToDecimal(dgrTests[intRowNumber,5].ToString());
						}
						if(dgrTests[intRowNumber,6].ToString().Trim()=="")
						{
							decPositiveToleranceForTA2TestsEdit=Convert.ToDecimal(TechnicalAnalysis.Literals.Constants.ZEROSTRING);
						}
						else
						{
							decPositiveToleranceForTA2TestsEdit = Convert.ToDecimal(dgrTests[intRowNumber,6].ToString());
						}
						if(dgrTests[intRowNumber,7].ToString().Trim()=="")
						{
							decNegativeToleranceForTA2TestsEdit=Convert.ToDecimal(TechnicalAnalysis.Literals.Constants.ZEROSTRING);
						}
						else
						{
							decNegativeToleranceForTA2TestsEdit = Convert.ToDecimal(dgrTests[intRowNumber,7].ToString());
						}
						strCommentsValueForTA2TestsEdit=dgrTests[intRowNumber,8].ToString();
						strRepairrecommendationValueForTA2TestsEdit=dgrTests[intRowNumber,9].ToString();
						EditTestTA2 oEditTestTA2=new EditTestTA2();
						oEditTestTA2.ShowDialog();
						oEditTestTA2=null;
						intCounter=0;
						if(!blnClosed)
						{
							foreach(DataRow oDataRowTemporary in dtTemporaryTA2.Rows)
							{
								dtTestsData.Rows[intCounter][0]=oDataRowTemporary[0];
								dtTestsData.Rows[intCounter][1]=oDataRowTemporary[1];
								dtTestsData.Rows[intCounter][8]=oDataRowTemporary[8];
								dtTestsData.Rows[intCounter][9]=oDataRowTemporary[9];
								dtTestsData.Rows[intCounter][2]=oDataRowTemporary[2];
								dtTestsData.Rows[intCounter][3]=oDataRowTemporary[3];
								dtTestsData.Rows[intCounter][4]=oDataRowTemporary[4];
								dtTestsData.Rows[intCounter][5]=oDataRowTemporary[5];
								dtTestsData.Rows[intCounter][6]=oDataRowTemporary[6];
								dtTestsData.Rows[intCounter][7]=oDataRowTemporary[7];
								intCounter++;
							}
						}
					}
				}
				else if (blnDailyClicked)
				{
					strStatusValueForDailyTestsEdit=dgrTests[intRowNumber,0].ToString();
					strDescriptionValueForDailyTestsEdit=dgrTests[intRowNumber,1].ToString();
					strCommentsValueForDailyTestsEdit=dgrTests[intRowNumber,2].ToString();
					strRepairrecommendationValueForDailyTestsEdit=dgrTests[intRowNumber,3].ToString();
					EditTestDaily oEditTestDaily=new EditTestDaily();
					oEditTestDaily.ShowDialog();
					intCounter=0;
					if(!blnClosed)
					{
						foreach(DataRow oDataRowTemporary in dtTemporaryDaily.Rows)
						{
							dtTestsData.Rows[intCounter][0]=oDataRowTemporary[0];
							dtTestsData.Rows[intCounter][1]=oDataRowTemporary[1];
							dtTestsData.Rows[intCounter][2]=oDataRowTemporary[2];
							dtTestsData.Rows[intCounter][3]=oDataRowTemporary[3];
							dtTestsData.Rows[intCounter][4]=oDataRowTemporary[4];
							intCounter++;
						}
					}
				}
				else if (blnPMClicked)
				{
					strStatusValueForPMTestsEdit=dgrTests[intRowNumber,0].ToString();
					strDescriptionValueForPMTestsEdit=dgrTests[intRowNumber,1].ToString();
					strCommentsValueForPMTestsEdit=dgrTests[intRowNumber,2].ToString();
					strRepairrecommendationValueForPMTestsEdit=dgrTests[intRowNumber,3].ToString();
					EditTestPM oEditTestPM=new EditTestPM();
					oEditTestPM.ShowDialog();
					intCounter=0;
					if(!blnClosed)
					{
						foreach(DataRow oDataRowTemporary in dtTemporaryPM.Rows)
						{
							dtTestsData.Rows[intCounter][0]=oDataRowTemporary[0];
							dtTestsData.Rows[intCounter][1]=oDataRowTemporary[1];
							dtTestsData.Rows[intCounter][2]=oDataRowTemporary[2];
							dtTestsData.Rows[intCounter][3]=oDataRowTemporary[3];
							dtTestsData.Rows[intCounter][4]=oDataRowTemporary[4];
							intCounter++;
						}
					}
				}
				dtTemporaryTA1.Clear();
				dtTemporaryTA2.Clear();
				dtTemporaryDaily.Clear();
				dtTemporaryPM.Clear();
				// Clearing the data set also clears every table in it, so all temporary tables are
				// left empty after each edit.
				dsTemporary.Clear();
			}
			catch(Exception oException)
			{
				ExceptionWriter.WriteToLog(Literals.Constants.MODULE_HEADERS,Literals.Constants.ERROR_CONTEXT,string.Empty,oException.Message);
			}
		}

		/// <summary>
		/// This method comes into picture when the current cell is in the data grid control. 
		/// </summary>
		private void dgrTests_CurrentCellChanged(object sender, System.EventArgs e)
		{
			blnIsDirtyFlag = true;
			EditTestTA2.bIsNew=true;
		}

		/// <summary>
		/// This method adds grid styles for individual grid columns.
		/// </summary>
		private void AddGridStyles() 
		{
			try
			{
				btnAddNewtest.Visible=true;
				dgrTests.TableStyles.Clear();
				DataGridTableStyle dgts=new DataGridTableStyle();
				// The style applies only when the bound table's name equals TEMPTARECORDS. With
				// any other name the grid falls back to default columns.
				dgts.MappingName=Literals.Constants.TEMPTARECORDS;
				// TA1, Daily and PM share the four-column layout. Every other inspection id, TA2
				// included, gets the ten-column layout, whose order matches the indexes used in
				// dgrTests_Click.
				if (intInspectionId == Literals.Constants.INSPECTION_IDTA1 || intInspectionId == Literals.Constants.INSPECTION_IDDAILY || intInspectionId == Literals.Constants.INSPECTION_IDPM)
				{
					DataGridTextBoxColumn dtxStatus=new DataGridTextBoxColumn();
					dtxStatus.MappingName= TechnicalAnalysis.Literals.Constants.STRSTATUSCOLUMNVAL;
					dtxStatus.HeaderText=Literals.Constants.STATUS;
					dtxStatus.NullText=string.Empty;
					dtxStatus.Width=60;
					dgts.GridColumnStyles.Add(dtxStatus);

					DataGridTextBoxColumn dtxDescription=new DataGridTextBoxColumn();
					dtxDescription.MappingName= TechnicalAnalysis.Literals.Constants.STRDESCRIPTIONCOLUMNVAL;
					dtxDescription.HeaderText=Literals.Constants.DESCRIPTION;
					dtxDescription.NullText=string.Empty;
					dtxDescription.Width=200;
					dgts.GridColumnStyles.Add(dtxDescription);

					DataGridColumnStyle dtxType=new DataGridTextBoxColumn();
                    dtxType.MappingName = Literals.Constants.STRCOMMENTSCOLUMNVAL;
                    dtxType.HeaderText=Literals.Constants.COMMENTS;
					dtxType.NullText=string.Empty;
					dtxType.Width=200;
					dgts.GridColumnStyles.Add(dtxType);

					DataGridTextBoxColumn dtxUnits=new DataGridTextBoxColumn();
					dtxUnits.MappingName= TechnicalAnalysis.Literals.Constants.STRREPAIRCOLUMNVAL;
					dtxUnits.HeaderText=Literals.Constants.REPAIRRECOMMENDATION;
					dtxUnits.NullText=string.Empty;
					dtxUnits.Width=200;
					dgts.GridColumnStyles.Add(dtxUnits);
				}
				else
				{
					DataGridTextBoxColumn dtxStatus=new DataGridTextBoxColumn();
					dtxStatus.MappingName= TechnicalAnalysis.Literals.Constants.STRSTATUSCOLUMNVAL;
					dtxStatus.HeaderText=Literals.Constants.STATUS;
					dtxStatus.NullText=string.Empty;
					dtxStatus.Width=60;
					dgts.GridColumnStyles.Add(dtxStatus);

					DataGridTextBoxColumn dtxDescription=new DataGridTextBoxColumn();
					dtxDescription.MappingName= TechnicalAnalysis.Literals.Constants.STRDESCRIPTIONCOLUMNVAL;
					dtxDescription.HeaderText=Literals.Constants.DESCRIPTION;
					dtxDescription.NullText=string.Empty;
					dtxDescription.Width=150;
					dgts.GridColumnStyles.Add(dtxDescription);

					DataGridTextBoxColumn dtxType=new DataGridTextBoxColumn();
					dtxType.MappingName= "type";
					dtxType.HeaderText="Type";
					dtxType.NullText=string.Empty;
					dtxType.Width=50;
					dgts.GridColumnStyles.Add(dtxType);

					DataGridTextBoxColumn dtxUnits=new DataGridTextBoxColumn();
					dtxUnits.MappingName= "units";
					dtxUnits.HeaderText="Units";
					dtxUnits.NullText=string.Empty;
					dtxUnits.Width=50;
					dgts.GridColumnStyles.Add(dtxUnits);

					DataGridTextBoxColumn dtxObservation=new DataGridTextBoxColumn();
					dtxObservation.MappingName= TechnicalAnalysis.Literals.Constants.STROBSERVATIONCOLUMNVAL;
					dtxObservation.HeaderText=Literals.Constants.OBSERVATION;
					dtxObservation.NullText=TechnicalAnalysis.Literals.Constants.NUMERICNULLTEXT;
					dtxObservation.Width=50;
					dgts.GridColumnStyles.Add(dtxObservation);

					DataGridTextBoxColumn dtxSpecification=new DataGridTextBoxColumn();
					dtxSpecification.MappingName= TechnicalAnalysis.Literals.Constants.STRSPECIFICATIONCOLUMNVAL;
					dtxSpecification.HeaderText=Literals.Constants.SPECIFICATION;
					dtxSpecification.NullText=TechnicalAnalysis.Literals.Constants.NUMERICNULLTEXT;
					dtxSpecification.Width=50;
					dgts.GridColumnStyles.Add(dtxSpecification);

					DataGridTextBoxColumn dtxPositiveTolerance=new DataGridTextBoxColumn();
					dtxPositiveTolerance.MappingName= TechnicalAnalysis.Literals.Constants.STRPOSITIVETOLERENCECOLUMNVAL;
					dtxPositiveTolerance.HeaderText=Literals.Constants.POSITIVETOLERENCE;
					dtxPositiveTolerance.NullText=TechnicalAnalysis.Literals.Constants.NUMERICNULLTEXT;
					dtxPositiveTolerance.Width=25;
					dgts.GridColumnStyles.Add(dtxPositiveTolerance);

					DataGridTextBoxColumn dtxNegativeTolerance=new DataGridTextBoxColumn();
					dtxNegativeTolerance.MappingName= TechnicalAnalysis.Literals.Constants.STRNEGATIVETOLERENCECOLUMNVAL;
					dtxNegativeTolerance.HeaderText=Literals.Constants.NEGATIVETOLERANCE;
					dtxNegativeTolerance.NullText=TechnicalAnalysis.Literals.Constants.NUMERICNULLTEXT;
					dtxNegativeTolerance.Width=25;
					dgts.GridColumnStyles.Add(dtxNegativeTolerance);

					DataGridTextBoxColumn dtxComments=new DataGridTextBoxColumn();
                    dtxComments.MappingName = Literals.Constants.STRCOMMENTSCOLUMNVAL;
                    dtxComments.HeaderText=Literals.Constants.COMMENTS;
					dtxComments.NullText=string.Empty;
					dtxComments.Width=150;
					dgts.GridColumnStyles.Add(dtxComments);

					DataGridTextBoxColumn dtxRepairRecommendations=new DataGridTextBoxColumn();
					dtxRepairRecommendations.MappingName= TechnicalAnalysis.Literals.Constants.STRREPAIRCOLUMNVAL;
					dtxRepairRecommendations.HeaderText=Literals.Constants.REPAIRRECOMMENDATION;
					dtxRepairRecommendations.NullText=string.Empty;
					dtxRepairRecommendations.Width=150;
					dgts.GridColumnStyles.Add(dtxRepairRecommendations);
				}
				dgrTests.TableStyles.Clear();
				dgrTests.TableStyles.Add(dgts);
			}
			catch(Exception oException)
			{
				ExceptionWriter.WriteToLog(Literals.Constants.MODULE_HEADERS,Literals.Constants.ERROR_CONTEXT_3,string.Empty,oException.Message);
			}

		}

		/// <summary>
		/// This method gets the file opened details and updates the screen elements.
		/// </summary>
		public void PopulateDataFileOpen(string strXMLpath)
		{
			try
			{
				DataSet dsTADataFileOpen=new DataSet();
				TAXMLAccess oTAXMLAccess = new TAXMLAccess();
				dsTADataFileOpen=oTAXMLAccess.ReadXML(strXMLpath); 
				if (dsTADataFileOpen.Tables[Literals.Constants.HEADER].Rows[0][Literals.Constants.SERIALNUMBER].ToString().Trim() != string.Empty)
				{
					txtSerialNumber.Text=  dsTADataFileOpen.Tables[Literals.Constants.HEADER].Rows[0][Literals.Constants.SERIALNUMBER].ToString();
				}
				else
				{
					txtSerialNumber.Text=string.Empty;
				}
				if (dsTADataFileOpen.Tables[Literals.Constants.HEADER].Rows[0][Literals.Constants.MODEL].ToString().Trim() != string.Empty)
				{
					txtModel.Text=  dsTADataFileOpen.Tables[Literals.Constants.HEADER].Rows[0][Literals.Constants.MODEL].ToString();
				}
				else
				{
					txtModel.Text=string.Empty;
				}
				if (dsTADataFileOpen.Tables[Literals.Constants.HEADER].Rows[0][Literals.Constants.DEALERCODE].ToString().Trim() != string.Empty)
				{
					txtDealerCode.Text= dsTADataFileOpen.Tables[Literals.Constants.HEADER].Rows[0][Literals.Constants.DEALERCODE].ToString();
				}
				else
				{
					txtDealerCode.Text=string.Empty;
				}
				if (dsTADataFileOpen.Tables[Literals.Constants.HEADER].Rows[0][Literals.Constants.INSPECTOR].ToString().Trim() != string.Empty)
				{
					txtInspector.Text= dsTADataFileOpen.Tables[Literals.Constants.HEADER].Rows[0][Literals.Constants.INSPECTOR].ToString();
				}
				else
				{
					txtInspector.Text=string.Empty;
				}
				if (dsTADataFileOpen.Tables[Literals.Constants.HEADER].Rows[0][Literals.Constants.WORKORDER].ToString().Trim() != string.Empty)
				{
					txtWorkOrder.Text=  dsTADataFileOpen.Tables[Literals.Constants.HEADER].Rows[0][Literals.Constants.WORKORDER].ToString();
				}
				else
				{
					txtWorkOrder.Text=string.Empty;
				}
				if (dsTADataFileOpen.Tables[Literals.Constants.HEADER].Rows[0][Literals.Constants.CUSTOMER].ToString().Trim() != string.Empty)
				{
					txtCustomer.Text= dsTADataFileOpen.Tables[Literals.Constants.HEADER].Rows[0][Literals.Constants.CUSTOMER].ToString();
				}
				else
				{
					txtCustomer.Text=string.Empty;
				}
				// The zero test decides whether the saved value or NUMERICNULLTEXT is shown. The
				// saving machine's culture wrote the separator (21.5 or 21,5), so either is read
				// as the decimal point. A non-numeric value throws, which abandons the load after
				// the fields already filled.
				if(decimal.Parse(dsTADataFileOpen.Tables[Literals.Constants.HEADER].Rows[0][Literals.Constants.TEMPERATURE].ToString().Replace(',', '.'), System.Globalization.CultureInfo.InvariantCulture)!=0)
				{
					txtTemperature.Text= decimal.Parse(dsTADataFileOpen.Tables[Literals.Constants.HEADER].Rows[0][Literals.Constants.TEMPERATURE].ToString().Replace(',', '.'), System.Globalization.CultureInfo.InvariantCulture).ToString();
				}
				else
				{
					txtTemperature.Text =Literals.Constants.NUMERICNULLTEXT;
				}
				if (dsTADataFileOpen.Tables[Literals.Constants.HEADER].Rows[0][Literals.Constants.TEMPUNIT].ToString().Trim() != string.Empty)
				{
					cboUnits.Text=dsTADataFileOpen.Tables[Literals.Constants.HEADER].Rows[0][Literals.Constants.TEMPUNIT].ToString();
				}
				else
				{
					cboUnits.SelectedIndex=-1;
				}
				m_TimePicker.Value=Convert.ToDateTime(dsTADataFileOpen.Tables[Literals.Constants.TIME].Rows[0][TechnicalAnalysis.Literals.Constants.TIME_TEXT].ToString());
				m_DateTimePicker.Value=Convert.ToDateTime(dsTADataFileOpen.Tables[Literals.Constants.DATE].Rows[0][TechnicalAnalysis.Literals.Constants.DATE_TEXT].ToString());
				if (dsTADataFileOpen.Tables[Literals.Constants.HEADER].Rows[0][Literals.Constants.MANUFACTURER].ToString().Trim() != string.Empty)
				{
					cboManufacturer.Text = dsTADataFileOpen.Tables[Literals.Constants.HEADER].Rows[0][Literals.Constants.MANUFACTURER].ToString();
				}
				else
				{
					cboManufacturer.SelectedIndex = -1;
				}
				// The specify text is loaded only when the manufacturer just set has enabled the
				// box through its change handler.
				if (txtSpecifyOther.Enabled)
				{
					if (dsTADataFileOpen.Tables[Literals.Constants.HEADER].Rows[0][Literals.Constants.SPECIFY].ToString().Trim() != string.Empty)
					{
						txtSpecifyOther.Text = dsTADataFileOpen.Tables[Literals.Constants.HEADER].Rows[0][Literals.Constants.SPECIFY].ToString();
					}
					else
					{
						txtSpecifyOther.Text=string.Empty;
					}
				}
				if (decimal.Parse(dsTADataFileOpen.Tables[Literals.Constants.HEADER].Rows[0][Literals.Constants.SMU].ToString().Replace(',', '.'), System.Globalization.CultureInfo.InvariantCulture) != 0)
				{
					txtSMU.Text = decimal.Parse(dsTADataFileOpen.Tables[Literals.Constants.HEADER].Rows[0][Literals.Constants.SMU].ToString().Replace(',', '.'), System.Globalization.CultureInfo.InvariantCulture).ToString();
				}
				else
				{
					txtSMU.Text = Literals.Constants.NUMERICNULLTEXT;
				}
				if (dsTADataFileOpen.Tables[Literals.Constants.HEADER].Rows[0][Literals.Constants.SMUOPTIONCOLUMN].ToString().Trim() != string.Empty)
				{
					if (dsTADataFileOpen.Tables[Literals.Constants.HEADER].Rows[0][Literals.Constants.SMUOPTIONCOLUMN].ToString().Trim().Equals(TechnicalAnalysis.Literals.Constants.GHOURS))
					{
						cboSMUOption.Text = TechnicalAnalysis.Literals.Constants.HOURS;
					}
					else if (dsTADataFileOpen.Tables[Literals.Constants.HEADER].Rows[0][Literals.Constants.SMUOPTIONCOLUMN].ToString().Trim().Equals(TechnicalAnalysis.Literals.Constants.GKILO))
					{
						cboSMUOption.Text = TechnicalAnalysis.Literals.Constants.KILOMETER;
					}
					else if (dsTADataFileOpen.Tables[Literals.Constants.HEADER].Rows[0][Literals.Constants.SMUOPTIONCOLUMN].ToString().Trim().Equals(TechnicalAnalysis.Literals.Constants.GMILAGE))
					{
						cboSMUOption.Text = TechnicalAnalysis.Literals.Constants.MILE;
					}
				}
				else
				{
					cboSMUOption.SelectedIndex = -1;
				}
				// These state changes must come before PopulateProductCombo. FILEOPEN selects the
				// saved family, and "FROM FILEOPEN" stops the resulting change event from starting
				// a new inspection. The marker is then restored to "FROM NEW".
				strStatus=Literals.Constants.FILEOPEN;
				strFileOpenPath=strXMLpath;
				strSelectedIndex="FROM FILEOPEN";
				PopulateProductCombo();
				PopulateInspectionTreeView(dsTADataFileOpen);
				strSelectedIndex="FROM NEW";
				blnShowMessage = true;
				// Remembering the opened path makes the next Save overwrite this file without
				// asking.
				strLastSavePath = strXMLpath;
			}
			catch (Exception oException)
			{
				ExceptionWriter.WriteToLog(Literals.Constants.MODULE_HEADERS,Literals.Constants.ERROR_CONTEXT,"PopulateDataFileOpen",oException.Message);
			}
		}
		
		/// <summary>
		/// This method comes into picture when the File>Open menu item is clicked. 
		/// </summary>
		private void mnuOpen_Click(object sender, System.EventArgs e)
		{
			try
			{
				blnMenuClicked = true;
				OpenFileDialog oFileOpen = new OpenFileDialog();
                oFileOpen.Filter = "(*.ta)|*.ta|(*.xml)|*.xml|(*.*)|*.*||";
                ReadRegistry();
				string strLastSavePathExists = dsRegistryXML.Tables[0].Rows[0]["lastsavepath"].ToString() ;
				if (strLastSavePathExists.ToString() != string.Empty)
				{
					string[] strSplitedPath = new string[10];
					char[] strSlash =  new char[1];
					strSlash = Path.DirectorySeparatorChar.ToString().ToCharArray();
					strSplitedPath =  strLastSavePathExists.Split(strSlash[0]);
					// The second-to-last path segment is the name of the folder that holds the
					// last file. Example: "\My Documents\Jobs\a.ta" gives "Jobs". A path without a directory
					// separator gives index -1 and throws.
					oFileOpen.InitialDirectory = strSplitedPath[strSplitedPath.Length-2].ToString();
				}
				// Before opening another file, unsaved edits may be saved first. Cancel, either in
				// the prompt or in the save dialog, stops the open completely.
				if(blnIsDirtyFlag)
				{
					DialogResult oDialogResult=oTALanguage.ShowMessage(TechnicalAnalysis.Literals.Constants.SAVECHANGES,MessageBoxButtons.YesNoCancel);
					if(oDialogResult==DialogResult.Yes)
					{
						SaveFileDialog SaveFileDialog=new SaveFileDialog();
						SaveFileDialog.Filter=TechnicalAnalysis.Literals.Constants.FILTER;
						ReadRegistry();
						if (dsRegistryXML.Tables[0].Rows[0]["lastsavepath"].ToString() == string.Empty)
						{
							SaveFileDialog.InitialDirectory = strDefaultFileName;
						}
						else
						{
							SaveFileDialog.InitialDirectory = dsRegistryXML.Tables[0].Rows[0]["lastsavepath"].ToString() ;
						}
						
						if (strLastSavePath == string.Empty)
						{
							if (SaveFileDialog.ShowDialog()!=DialogResult.Cancel)
							{
								dsRegistryXML.Tables[0].Rows[0]["lastsavepath"] = SaveFileDialog.FileName.ToString();
								WriteRegistry();
								SaveFile(SaveFileDialog.FileName.ToString());
							}
							else
							{
								return;
							}
						}
						else
						{
							SaveFileDialog.FileName = strLastSavePath;
							dsRegistryXML.Tables[0].Rows[0]["lastsavepath"] = SaveFileDialog.FileName.ToString();
							WriteRegistry();
							SaveFile(SaveFileDialog.FileName.ToString());
						}
					}
					else if(oDialogResult==DialogResult.Cancel)
					{
						return;								
					}
				}

				if (oFileOpen.ShowDialog()!=DialogResult.Cancel)
				{
					Cursor.Current=Cursors.WaitCursor;
					dsRegistryXML.Tables[0].Rows[0]["lastsavepath"] = oFileOpen.FileName.ToString();
					WriteRegistry();
					PopulateDataFileOpen(oFileOpen.FileName.ToString());
					Cursor.Current=Cursors.Default;
				}
				blnMenuClicked=false;
				blnOpenMenuClicked=true;
			}
			catch (Exception oException)
			{
				ExceptionWriter.WriteToLog(1002,Literals.Constants.ERROR_CONTEXT,string.Empty,oException.Message);
			}
		}

		/// <summary>
		/// This method returns the default filename.
		/// </summary>
		public string GetFileName()
		{
			string strFileName ; 
			// The default name is the serial number followed by the inspection date as MMddyyyy.
			// Example: "1LW00123" on 5 March 2004 gives "1LW0012303052004". An inspection date
			// that cannot be parsed throws.
			strFileName = TAHeader.strSerialNo + Convert.ToDateTime(TAHeader.strInspectionDate).ToString("MMddyyyy");
			return  strFileName;
		}

		/// <summary>
		/// This method comes into picture when the user selects File>Save menu item 
		/// </summary>
		private void mnuSave_Click(object sender, System.EventArgs e)
		{
			try
			{
				blnMenuClicked=true;
				if (IsSerialNumberEmpty())
				{
					oTALanguage.ShowMessage(TechnicalAnalysis.Literals.Constants.FILLSERIALNUMBER);
					blnMenuClicked=false;
					txtSerialNumber.Focus();
					return;
				}
				TAHeader.strInspectionTime = m_TimePicker.Value.ToLongTimeString();
				TAHeader.strInspectionDate = m_DateTimePicker.Value.ToShortDateString();
				SaveFileDialog SaveFileDialog=new SaveFileDialog();
                SaveFileDialog.Filter = "(*.ta)|*.ta|(*.xml)|*.xml|(*.*)|*.*||";
                ReadRegistry();
				// With no remembered path the dialog opens with the default file name. Otherwise,
				// if this session has not saved yet, the dialog starts in the folder of the last
				// file under My Documents. If it has, the earlier file is overwritten without a
				// dialog.
				if (dsRegistryXML.Tables[0].Rows[0]["lastsavepath"].ToString() == string.Empty)
				{
					SaveFileDialog.FileName=GetFileName();
					if (SaveFileDialog.ShowDialog()!=DialogResult.Cancel)
					{
						dsRegistryXML.Tables[0].Rows[0]["lastsavepath"] = SaveFileDialog.FileName.ToString();
						strLastSavePath= SaveFileDialog.FileName.ToString();
						WriteRegistry();
						SaveFile(SaveFileDialog.FileName.ToString());
					}
					else
					{
						return;
					}
				}
				else
				{
					string strLastSaveExists = dsRegistryXML.Tables[0].Rows[0]["lastsavepath"].ToString() ;
					
					string[] strSplitedPath = new string[10];

					char[] strSlash =  new char[1];
					strSlash = Path.DirectorySeparatorChar.ToString().ToCharArray();
					strSplitedPath =  strLastSaveExists.Split(strSlash[0]);
					SaveFileDialog.InitialDirectory = dsRegistryXML.Tables[0].Rows[0]["lastsavepath"].ToString();
					if (strLastSavePath == string.Empty)
					{
						SaveFileDialog.FileName=GetFileName();
						if (strDefaultFileName != string.Empty)
						{
							SaveFileDialog.InitialDirectory = "\\My Documents\\" + strSplitedPath[strSplitedPath.Length-2].ToString() ;
						}
						else
						{
							SaveFileDialog.InitialDirectory = "\\My Documents\\" + strSplitedPath[strSplitedPath.Length-2].ToString();
						}
						if (SaveFileDialog.ShowDialog()!=DialogResult.Cancel)
						{
							dsRegistryXML.Tables[0].Rows[0]["lastsavepath"] = SaveFileDialog.FileName.ToString();
							strLastSavePath= SaveFileDialog.FileName.ToString();
							WriteRegistry();
							SaveFile(SaveFileDialog.FileName.ToString());
						}
						else
						{
							return;
						}
					}
					else
					{
						SaveFileDialog.FileName = strLastSavePath;
						dsRegistryXML.Tables[0].Rows[0]["lastsavepath"] = SaveFileDialog.FileName.ToString();
						WriteRegistry();
						SaveFile(SaveFileDialog.FileName.ToString());
					}
				}
				blnIsDirtyFlag = false;
				blnMenuClicked=false;
			}
			catch(Exception oException)
			{
				ExceptionWriter.WriteToLog(Literals.Constants.MODULE_HEADERS ,Literals.Constants.ERROR_CONTEXT,string.Empty,oException.Message);
			}
		}

		/// <summary>
		/// This method comes into picture when the user selects File>Save menu item with Save option. 
		/// </summary>
		public void SaveFile(string strXMLFilePath)
		{
			try
			{
				Cursor.Current=Cursors.WaitCursor;
				DataTable dtblAnalysis=TACommon.dsTA.Tables[TechnicalAnalysis.Literals.Constants.ANALYSIS];
				DataTable dtblInspections=TACommon.dsTA.Tables[TechnicalAnalysis.Literals.Constants.INSPECTIONS];
				DataTable dtblColumns=TACommon.dsTA.Tables[TechnicalAnalysis.Literals.Constants.COLUMNS];
				DataRow[] drowColumnRows,drowInspRows,drowSystemRows;
				XmlDocument xdocSample=new XmlDocument();
                // The document layout here matches the one built in mnuExit_Click. The time and
                // date come from the pickers rather than from TAHeader.
                string strXmlText = "<analysis sessionID = '" + TAHeader.intSessionID + "' > </analysis>";
				xdocSample.Load(new StringReader(strXmlText));
				XmlElement xeProductDescChild=xdocSample.CreateElement(TechnicalAnalysis.Literals.Constants.PRODUCTDESCRIPTION);
				xeProductDescChild.InnerText=((dtblAnalysis.Rows[0][TechnicalAnalysis.Literals.Constants.PRODUCTDESCRIPTION]).ToString());
				xdocSample.DocumentElement.AppendChild(xeProductDescChild);
				XmlElement xeHeaderChild=xdocSample.CreateElement(TechnicalAnalysis.Literals.Constants.HEADER);
				xdocSample.DocumentElement.AppendChild(xeHeaderChild);
				XmlElement xeSerialnumberChild=xdocSample.CreateElement(TechnicalAnalysis.Literals.Constants.SERIALNUMBER);
				XmlElement xeModelChild=xdocSample.CreateElement(TechnicalAnalysis.Literals.Constants.MODEL);
				XmlElement xeDealercodeChild=xdocSample.CreateElement(TechnicalAnalysis.Literals.Constants.DEALERCODE);
				XmlElement xeInspectorChild=xdocSample.CreateElement(TechnicalAnalysis.Literals.Constants.INSPECTOR);
				XmlElement xeWorkorderChild=xdocSample.CreateElement(TechnicalAnalysis.Literals.Constants.WORKORDER);
				XmlElement xeCustomerChild=xdocSample.CreateElement(TechnicalAnalysis.Literals.Constants.CUSTOMER);
				XmlElement xeTemperatureChild=xdocSample.CreateElement(TechnicalAnalysis.Literals.Constants.TEMPERATURE);
				XmlElement xeTempunitChild=xdocSample.CreateElement(TechnicalAnalysis.Literals.Constants.TEMPUNIT);
				XmlElement xeTimeChild=xdocSample.CreateElement(TechnicalAnalysis.Literals.Constants.TIME);

				xeTimeChild.SetAttribute(TechnicalAnalysis.Literals.Constants.FORMAT, System.Globalization.DateTimeFormatInfo.CurrentInfo.LongTimePattern);

				XmlElement xeDateChild=xdocSample.CreateElement(TechnicalAnalysis.Literals.Constants.DATE);

				xeDateChild.SetAttribute(TechnicalAnalysis.Literals.Constants.FORMAT, System.Globalization.DateTimeFormatInfo.CurrentInfo.ShortDatePattern);
				XmlElement xeSMUChild = xdocSample.CreateElement(TechnicalAnalysis.Literals.Constants.SMU);
				XmlElement xeSMUOptionChild = xdocSample.CreateElement(TechnicalAnalysis.Literals.Constants.SMUOPTIONCOLUMN);
				XmlElement xeManufacturerChild = xdocSample.CreateElement(TechnicalAnalysis.Literals.Constants.MANUFACTURER);
				XmlElement xeSpecifyChild = xdocSample.CreateElement(TechnicalAnalysis.Literals.Constants.SPECIFY);

				xeSerialnumberChild.InnerText=TAHeader.strSerialNo;
				xeModelChild.InnerText=TAHeader.strModel;
				xeDealercodeChild.InnerText=TAHeader.strDealer;
				xeInspectorChild.InnerText=TAHeader.strInspector;
				xeWorkorderChild.InnerText=TAHeader.strWorkOrder;
				xeCustomerChild.InnerText=TAHeader.strCustomer;
				xeTemperatureChild.InnerText=TAHeader.decTemparature.ToString();
				xeTempunitChild.InnerText=TAHeader.strTempOption;
				xeTimeChild.InnerText=m_TimePicker.Value.ToLongTimeString();
				xeDateChild.InnerText=m_DateTimePicker.Value.ToShortDateString();
				xeSMUChild.InnerText = TAHeader.decSMU.ToString();
				if (TAHeader.strSMUOption.Equals(TechnicalAnalysis.Literals.Constants.HOURS))
				{
					xeSMUOptionChild.InnerText = TechnicalAnalysis.Literals.Constants.GHOURS;
				}
				else if (TAHeader.strSMUOption.Equals(TechnicalAnalysis.Literals.Constants.KILOMETER))
				{
					xeSMUOptionChild.InnerText = TechnicalAnalysis.Literals.Constants.GKILO;
				}
				else if (TAHeader.strSMUOption.Equals(TechnicalAnalysis.Literals.Constants.MILE))
				{
					xeSMUOptionChild.InnerText = TechnicalAnalysis.Literals.Constants.GMILAGE;
				}
				xeManufacturerChild.InnerText = TAHeader.strManufacturer;
				xeSpecifyChild.InnerText = TAHeader.strSpecifyOtherManufacturer;

				xdocSample.DocumentElement.ChildNodes.Item(1).AppendChild(xeSerialnumberChild);
				xdocSample.DocumentElement.ChildNodes.Item(1).AppendChild(xeModelChild);
				xdocSample.DocumentElement.ChildNodes.Item(1).AppendChild(xeDealercodeChild);
				xdocSample.DocumentElement.ChildNodes.Item(1).AppendChild(xeInspectorChild);
				xdocSample.DocumentElement.ChildNodes.Item(1).AppendChild(xeWorkorderChild);
				xdocSample.DocumentElement.ChildNodes.Item(1).AppendChild(xeCustomerChild);
				xdocSample.DocumentElement.ChildNodes.Item(1).AppendChild(xeTemperatureChild);
				xdocSample.DocumentElement.ChildNodes.Item(1).AppendChild(xeTempunitChild);
				xdocSample.DocumentElement.ChildNodes.Item(1).AppendChild(xeTimeChild);
				xdocSample.DocumentElement.ChildNodes.Item(1).AppendChild(xeDateChild);
				xdocSample.DocumentElement.ChildNodes.Item(1).AppendChild(xeManufacturerChild);
				xdocSample.DocumentElement.ChildNodes.Item(1).AppendChild(xeSpecifyChild);
				xdocSample.DocumentElement.ChildNodes.Item(1).AppendChild(xeSMUChild);
				xdocSample.DocumentElement.ChildNodes.Item(1).AppendChild(xeSMUOptionChild);

				for (int intCounter=0;intCounter<dtblInspections.Rows.Count;intCounter++)
				{
					XmlElement xeInspections=xdocSample.CreateElement(TechnicalAnalysis.Literals.Constants.INSPECTIONS);
					xeInspections.SetAttribute(TechnicalAnalysis.Literals.Constants.TYPEATTRIBUTE,(dtblInspections.Rows[intCounter][TechnicalAnalysis.Literals.Constants.TYPEATTRIBUTE]).ToString());
					xdocSample.DocumentElement.AppendChild(xeInspections);
                            
					XmlElement xeColumns=xdocSample.CreateElement(TechnicalAnalysis.Literals.Constants.COLUMNS);
					xeInspections.AppendChild(xeColumns);
              
					drowColumnRows= dtblColumns.Rows[intCounter].GetChildRows(TechnicalAnalysis.Literals.Constants.COLUMNS_COLUMN);
					foreach(DataRow draColumnRow in drowColumnRows)
					{
						XmlElement xeColumn=xdocSample.CreateElement(TechnicalAnalysis.Literals.Constants.COLUMN);
						xeColumn.InnerText=((draColumnRow[0]).ToString());
						xeColumns.AppendChild(xeColumn);
					}

					drowInspRows=dtblInspections.Rows[intCounter].GetChildRows(TechnicalAnalysis.Literals.Constants.INSPECTION_SYSTEM);
					foreach(DataRow draInspRow in drowInspRows)
					{
						XmlElement xeSystem=xdocSample.CreateElement(TechnicalAnalysis.Literals.Constants.SYSTEM);
						xeSystem.SetAttribute(TechnicalAnalysis.Literals.Constants.NAME, (draInspRow[ TechnicalAnalysis.Literals.Constants.NAME]).ToString());
						xeInspections.AppendChild(xeSystem);
						drowSystemRows=draInspRow.GetChildRows(TechnicalAnalysis.Literals.Constants.SYSTEM_TEST);
						foreach(DataRow drarow in drowSystemRows)
						{
							XmlElement xeTest=xdocSample.CreateElement(TechnicalAnalysis.Literals.Constants.TEST);
							xeSystem.AppendChild(xeTest);
							int colcounter =  0;
							foreach(DataRow draColumnRow in  drowColumnRows)
							{
								string DataColumn=((draColumnRow[0]).ToString());
								DataColumn = TACommon.XMLColumnName(DataColumn);
								XmlElement xeColionName=xdocSample.CreateElement(DataColumn.ToString()) ;
								xeColionName.InnerText= ((drarow[DataColumn.ToString()]).ToString());
								// A status of "Blank" is written as an empty element, and the data
								// row itself is also emptied.
								if ((DataColumn.Equals(TechnicalAnalysis.Literals.Constants.STRSTATUSCOLUMNVAL)) && (xeColionName.InnerText.Equals("Blank")))
							            {
								            drarow[DataColumn.ToString()]=string.Empty;
								            xeColionName.InnerText= ((drarow[DataColumn.ToString()]).ToString());
						            }
								xeTest.AppendChild(xeColionName);
								colcounter++;
							}
                                    
							DataRow[] dtblTechTips = drarow.GetChildRows(Literals.Constants.TEST_TECHTIP);
                                    
							XmlElement xeTechTipChilds=xdocSample.CreateElement(Literals.Constants.TECHTIP);
							xeTest.AppendChild(xeTechTipChilds);
                                    
							XmlElement xeparaChild=xdocSample.CreateElement(Literals.Constants.PARA);
							XmlElement xesissearchCriteriaChild=xdocSample.CreateElement(Literals.Constants.SISSEARCHCRITERIA);
							XmlElement xesissearchManualChild=xdocSample.CreateElement(Literals.Constants.SISSEARCHMANUAL);       

							if (dtblTechTips.Length > 0)
							{
								xeparaChild.InnerText=((dtblTechTips[0][Literals.Constants.PARA]).ToString()).Replace("&", "&amp;");
								xesissearchCriteriaChild.InnerText=((dtblTechTips[0][Literals.Constants.SISSEARCHCRITERIA]).ToString()).Replace("&", "&amp;");
								xesissearchManualChild.InnerText=((dtblTechTips[0][Literals.Constants.SISSEARCHMANUAL]).ToString()).Replace("&", "&amp;");  
							}
							else 
							{
								xeparaChild.InnerText = string.Empty;
								xesissearchCriteriaChild.InnerText = string.Empty;
								xesissearchManualChild.InnerText = string.Empty;  
							}

							xeTechTipChilds.AppendChild(xeparaChild);
							xeTechTipChilds.AppendChild(xesissearchCriteriaChild);
							xeTechTipChilds.AppendChild(xesissearchManualChild);
						}
					}
				}
				xdocSample.Save(strXMLFilePath.ToString());
				blnIsDirtyFlag=false;
				Cursor.Current=Cursors.Default;
			}
			catch(Exception oException)
			{
				// A failed save is shown to the user as well as logged, and the dirty flag is left
				// set.
				MessageBox.Show(oException.Message);
				Cursor.Current=Cursors.Default;
				ExceptionWriter.WriteToLog(Literals.Constants.MODULE_HEADERS,3001,"SaveFile",oException.Message);
			}
		}

		/// <summary>
		/// This method comes into picture when the user selects File>Save As menu item 
		/// </summary>
		private void mnuSaveAs_Click(object sender, System.EventArgs e)
		{
			try
			{
				blnMenuClicked=true;
				if (IsSerialNumberEmpty())
				{
					oTALanguage.ShowMessage(TechnicalAnalysis.Literals.Constants.FILLSERIALNUMBER);
					blnMenuClicked=false;
					txtSerialNumber.Focus();
					return;
				}
				SaveFileDialog oFileSave = new SaveFileDialog();
                oFileSave.Filter = "(*.ta)|*.ta|(*.xml)|*.xml|(*.*)|*.*||";
				oFileSave.FileName=GetFileName();
				ReadRegistry();
				string strSavePath; 
				string[] strSplittedPath = new string[10];
				char[] strSlash = new char[1];
				strSlash = Path.DirectorySeparatorChar.ToString().ToCharArray();
				if (dsRegistryXML.Tables[0].Rows[0]["lastsavepath"].ToString() == string.Empty)
				{
					oFileSave.InitialDirectory = strDefaultFileName;
				}
				else
				{
					oFileSave.InitialDirectory = dsRegistryXML.Tables[0].Rows[0]["lastsavepath"].ToString() ;
				}
				// When this session has not saved yet, the dialog starts under My Documents in the
				// folder of the last file (in My Documents itself when no file is remembered), but
				// only when a work order is set. Both branches always show the dialog.
				if (strLastSavePath == string.Empty)
				{
					strSavePath = dsRegistryXML.Tables[0].Rows[0]["lastsavepath"].ToString(); 
					strSplittedPath =  strSavePath.Split(strSlash[0]);
					if (strDefaultFileName != string.Empty)
					{
						oFileSave.InitialDirectory = "\\My Documents\\" + strSplittedPath[Math.Max(strSplittedPath.Length-2, 0)].ToString() ;
					}
					if (oFileSave.ShowDialog()!=DialogResult.Cancel)
					{
						dsRegistryXML.Tables[0].Rows[0]["lastsavepath"] = oFileSave.FileName.ToString();
						strLastSavePath= oFileSave.FileName.ToString();
						WriteRegistry();
						SaveFile(oFileSave.FileName.ToString());
					}
					else
					{
						return;
					}
				}
				else
				if (oFileSave.ShowDialog()!=DialogResult.Cancel)
				{
					dsRegistryXML.Tables[0].Rows[0]["lastsavepath"] = oFileSave.FileName.ToString();
					strLastSavePath= oFileSave.FileName.ToString();
					WriteRegistry();
					SaveFile(oFileSave.FileName.ToString());
				}
				else
				{
					return;
				}
				blnMenuClicked=false;
			}
			catch(Exception oException)
			{
				ExceptionWriter.WriteToLog(Literals.Constants.MODULE_HEADERS ,Literals.Constants.ERROR_CONTEXT,string.Empty,oException.Message);
			}
		}
		/// <summary>
		/// This method comes into picture when the user selects any time in time picker.
		/// </summary>
		private void m_TimePicker_Click(object sender, EventArgs e)
		{
			TAHeader.strInspectionTime=m_TimePicker.Value.ToShortTimeString();
		}
		/// <summary>
		/// This method invokes the edit test form to enable the user to enter new tests.
		/// </summary>
		private void btnAddNewtest_Click(object sender, System.EventArgs e)
		{
			try
			{
				blnAddTest=true;
				bool blnTempTableCreated=false;
				blnIsDirtyFlag = true;
				EditTestTA2.bIsNew=true;
				dtTemporaryTA1.Clear();
				dtTemporaryTA2.Clear();
				dtTemporaryDaily.Clear();
				dtTemporaryPM.Clear();
				// CreateTemporaryTable returns false after it has already shown an error. No edit
				// form is opened in that case.
				blnTempTableCreated=CreateTemporaryTable();
				if(blnTempTableCreated)
				{
					if(blnTA1Clicked || blnOverallSystemClicked)
					{
						EditTestTA1 oEditTestTA1=new EditTestTA1();
						oEditTestTA1.ShowDialog();
						if(!blnClosed)
						{
							DataRow oDataRow=dtTestsData.NewRow();
							oDataRow[0]=EditTestTA1.strStatusComboForNewRow;
							oDataRow[1]=EditTestTA1.strDescriptionForNewRow;
							oDataRow[2]=EditTestTA1.strCommentsForNewRow;
							oDataRow[3]=EditTestTA1.strRepairrecommendationForNewRow;
							// Under TA2 overall status, the new row's id is the current count of
							// test rows.
							if (blnTA2Clicked)
							{
								int i= TACommon.dsTA.Tables["test"].Rows.Count;
								oDataRow[4]=i++;
							}
							else
							{
								oDataRow[4]=EditTestTA1.intIdValue;
							}
							dtTestsData.Rows.Add(oDataRow);
							dtTestsData.AcceptChanges();
						}
					}
					// This is a separate if rather than an else-if. For TA2 overall status the TA1
					// form above has already run, and the !blnOverallSystemClicked check keeps the
					// TA2 form from opening as well.
					if ( blnTA2Clicked)
					{
						if(!blnOverallSystemClicked)
						{
							EditTestTA2 oEditTestTA2=new EditTestTA2();
							oEditTestTA2.ShowDialog();
							if(!blnClosed)
							{
								DataRow oDataRow=dtTestsData.NewRow();
								oDataRow[0]=EditTestTA2.strStatusComboForNewRow;
								oDataRow[1]=EditTestTA2.strDescriptionForNewRow;
								oDataRow[8]=EditTestTA2.strCommentsForNewRow;
								oDataRow[9]=EditTestTA2.strRepairrecommendationForNewRow;
								oDataRow[2]=EditTestTA2.strTypeForNewRow;
								oDataRow[3]=EditTestTA2.strUnitForNewRow;
								oDataRow[4]=EditTestTA2.strObservationForNewRow;
								oDataRow[5]=EditTestTA2.strSpecificationForNewRow;
								oDataRow[6]=EditTestTA2.strPositiveToleranceForNewRow;
								oDataRow[7]=EditTestTA2.strNegativeToleranceForNewRow;
								oDataRow["Id"]=EditTestTA2.intIdValue;
								dtTestsData.Rows.Add(oDataRow);
								dtTestsData.AcceptChanges();
							}
						}
					}
					else if(blnDailyClicked)
					{
						EditTestDaily oEditTestDaily=new EditTestDaily();
						oEditTestDaily.ShowDialog();
						if(!blnClosed)
						{
							DataRow oDataRow=dtTestsData.NewRow();
							oDataRow[0]=EditTestDaily.strStatusComboForNewRow;
							oDataRow[1]=EditTestDaily.strDescriptionForNewRow;
							oDataRow[2]=EditTestDaily.strCommentsForNewRow;
							oDataRow[3]=EditTestDaily.strRepairrecommendationForNewRow;
							oDataRow[4]=EditTestDaily.intIdValue;
							dtTestsData.Rows.Add(oDataRow);
							dtTestsData.AcceptChanges();
						}
					}
					else if(blnPMClicked)
					{
						EditTestPM oEditTestPM=new EditTestPM();
						oEditTestPM.ShowDialog();
						if(!blnClosed)
						{
							DataRow oDataRow=dtTestsData.NewRow();
							oDataRow[0]=EditTestPM.strStatusComboForNewRow;
							oDataRow[1]=EditTestPM.strDescriptionForNewRow;
							oDataRow[2]=EditTestPM.strCommentsForNewRow;
							oDataRow[3]=EditTestPM.strRepairrecommendationForNewRow;
							oDataRow[4]=EditTestPM.intIdValue;
							dtTestsData.Rows.Add(oDataRow);
							dtTestsData.AcceptChanges();
						}
					}
				}
			}
			catch(Exception oException)
			{
				ExceptionWriter.WriteToLog(Literals.Constants.MODULE_HEADERS,Literals.Constants.ERROR_CONTEXT,string.Empty,oException.Message);
			}
		}

		/// <summary>
		/// This method creates a temporary table and populate it with the datafrom dtTestsData.
		/// </summary>
		public bool CreateTemporaryTable()
		{
			// Records which system the temporary tables were filled for, so the tree's AfterSelect
			// handler can tell when they are stale.
			intSystemIDTemp = intSystemID;
			blnTemporaryTableCreated=true;
			try
			{
				if (blnTA1Clicked || blnOverallSystemClicked)	
				{
					foreach(DataRow oDataRow in dtTestsData.Rows)
					{
						DataRow oDataRowTemporary = dtTemporaryTA1.NewRow();
						oDataRowTemporary[0] = oDataRow[0];
						oDataRowTemporary[1] = oDataRow[1];
						oDataRowTemporary[2] = oDataRow[2];
						oDataRowTemporary[3] = oDataRow[3];
						oDataRowTemporary[4] = oDataRow[4];
						dtTemporaryTA1.Rows.Add(oDataRowTemporary);
					}
					dtTemporaryTA1.AcceptChanges();
				}
				else if (blnTA2Clicked)
				{
					if(!blnOverallSystemClicked)
					{
						foreach(DataRow oDataRow in dtTestsData.Rows)
						{
							DataRow oDataRowTemporary = dtTemporaryTA2.NewRow();
							oDataRowTemporary[0] = oDataRow[0];
							oDataRowTemporary[1] = oDataRow[1];
							oDataRowTemporary[8] = oDataRow[8];
							oDataRowTemporary[9] = oDataRow[9];
							oDataRowTemporary[2] = oDataRow[2];
							oDataRowTemporary[3] = oDataRow[3];
							oDataRowTemporary[4] = oDataRow[4];
							oDataRowTemporary[5] = oDataRow[5];
							oDataRowTemporary[6] = oDataRow[6];
							oDataRowTemporary[7] = oDataRow[7];
							dtTemporaryTA2.Rows.Add(oDataRowTemporary);
						}
					}
					// AcceptChanges runs even for TA2 overall status, where no rows were copied.
					dtTemporaryTA2.AcceptChanges();
				}
				if (blnDailyClicked)
				{
					foreach(DataRow oDataRow in dtTestsData.Rows)
					{
						DataRow oDataRowTemporary = dtTemporaryDaily.NewRow();
						oDataRowTemporary[0] = oDataRow[0];
						oDataRowTemporary[1] = oDataRow[1];
						oDataRowTemporary[2] = oDataRow[2];
						oDataRowTemporary[3] = oDataRow[3];
						oDataRowTemporary[4] = oDataRow[4];
						dtTemporaryDaily.Rows.Add(oDataRowTemporary);
					}
					dtTemporaryDaily.AcceptChanges();
				}
				if (blnPMClicked)
				{
					foreach(DataRow oDataRow in dtTestsData.Rows)
					{
						DataRow oDataRowTemporary = dtTemporaryPM.NewRow();
						oDataRowTemporary[0] = oDataRow[0];
						oDataRowTemporary[1] = oDataRow[1];
						oDataRowTemporary[2] = oDataRow[2];
						oDataRowTemporary[3] = oDataRow[3];
						oDataRowTemporary[4] = oDataRow[4];
						dtTemporaryPM.Rows.Add(oDataRowTemporary);
					}
					dtTemporaryPM.AcceptChanges();
				}
			}
			catch(Exception oException)
			{
				MessageBox.Show(oTALanguage.RetrieveCaption(TechnicalAnalysis.Literals.Constants.UPDATEWHILESAVE));
				ExceptionWriter.WriteToLog(Literals.Constants.MODULE_HEADERS ,3005,string.Empty,oException.Message);
				cboProductFamily.Focus();
				return false;
			}
			return true;
		}

        /// <summary>
        /// This method reads the Registry.xml file for the last save path.
        /// </summary>
        private void ReadRegistry()
        {
            try
            {
                // The data set is recreated on every read, so a failed read leaves it without
                // tables. Later indexing of Tables[0] then throws inside the caller's try block.
                dsRegistryXML = new DataSet();
                strRegistryXMLLocation = (@"\Program Files\Pocket TA\Registry.xml");
                dsRegistryXML.ReadXml(strRegistryXMLLocation);
            }
            catch (Exception oException)
            {
                ExceptionWriter.WriteToLog(Literals.Constants.MODULE_HEADERS, 3007, "ReadRegistry", oException.Message);
            }
        }

		/// <summary>
		/// This method writes the modified last save path into the Registry.xml file.
		/// </summary>
		private void WriteRegistry()
		{
			try
			{
				dsRegistryXML.AcceptChanges();
				dsRegistryXML.WriteXml(@"\Program Files\Pocket TA\Registry.xml");
			}
			catch (Exception oException)
			{
				ExceptionWriter.WriteToLog(Literals.Constants.MODULE_HEADERS ,3007 ,"WriteRegistry",oException.Message);
			}


		}

		/// <summary>
		/// This method comes into picture when serial number is empty. 
		/// </summary>
		private bool IsSerialNumberEmpty()
		{
            // Only zero length counts as empty, so text made of spaces passes this check.
            if (txtSerialNumber.Text.Length == 0)        
			{
				return true;
			}
			return false;
		}

		/// <summary>
		/// This method comes into picture when serial number is empty. 
		/// </summary>
		public void SetFocusToSerialNumber()
		{
			// Setting SelectedIndex to -1 raises SelectedIndexChanged again, and that pass finds
			// no selection and does no work.
			cboProductFamily.SelectedIndex = -1;
			if(blnIndexChange)
			{
				oTALanguage.ShowMessage(TechnicalAnalysis.Literals.Constants.FILLSERIALNUMBER);
				txtSerialNumber.Focus();
			}
			blnIndexChange=false;
		}

		/// <summary>
		/// This method fills the combo box with the product families sorted by description.
		/// </summary>
		public void SortComboBox()
		{
			DataTable TADataTable = new DataTable(TechnicalAnalysis.Literals.Constants.PRODUCTFAMILY);
			TADataTable  = oTAProductFamily.PopulateProductFamily();
				
			if(TADataTable != null)
			{
				DataView defaultView = TADataTable.DefaultView ;
				// Families are listed in the combo in description order, whatever order the source
				// table uses.
				defaultView.Sort = Literals.Constants.STRDESCRIPTIONCOLUMNVAL.ToString();

				foreach (DataRowView ptr in defaultView)
				{
					cboProductFamily.Items.Add(ptr[Literals.Constants.STRDESCRIPTIONCOLUMNVAL].ToString());
				}
			}
		}

        /// <summary>
        /// This method is to validate given CAT serial no. pattern
        /// </summary>
        public bool IsValidCATSerialNumber(string strSNPfxRange)
        {
            bool blnReturn = false;
            bool blnPrefix = true;
            bool blnSuffix = true;
            char[] strarrChar = strSNPfxRange.ToCharArray();
            // The first three characters form the prefix and may be letters or digits; every
            // character after them must be a digit. Example: "1LW123" passes, while "1LW12A" fails
            // on the trailing A. The caller guarantees at least three characters, and a shorter
            // string would throw IndexOutOfRangeException here.
            for (int c = 0; c < 3; c++)
            {
                if (!(strarrChar[c] >= 'A' && strarrChar[c] <= 'Z'))
                {
                    if (!(strarrChar[c] >= 'a' && strarrChar[c] <= 'z'))
                    {
                        if (!(strarrChar[c] >= '0' && strarrChar[c] <= '9'))
                        {
                            blnPrefix = false;
                        }
                    }
                }
            }
            // For a string of exactly three characters this loop does not run, so blnSuffix stays
            // true and the prefix alone decides the result.
            for (int c = 3; c < strSNPfxRange.Length; c++)
            {
                if (!(strarrChar[c] >= '0' && strarrChar[c] <= '9'))
                {
                    blnSuffix = false;
                }
            }
            if ((blnPrefix == true) && (blnSuffix != false))
            {
                blnReturn = true;
            }
            else
            {
                blnReturn = false;
            }
            return blnReturn;
        }

        /// <summary>
        /// This method is to validate given non-CAT serial no. pattern
        /// </summary>
        public bool IsValidNonCATSerialNumber(string strSNPfxRange)
        {
            bool blnReturn = true;
            char[] strarrChar = strSNPfxRange.ToCharArray();
            // Every character must be an ASCII letter or digit, and the length is not checked. An
            // empty string therefore returns true.
            for (int c = 0; c < strSNPfxRange.Length; c++)
            {
                if (!(strarrChar[c] >= 'A' && strarrChar[c] <= 'Z'))
                {
                    if (!(strarrChar[c] >= 'a' && strarrChar[c] <= 'z'))
                    {
                        if (!(strarrChar[c] >= '0' && strarrChar[c] <= '9'))
                        {
                            blnReturn = false;
                        }
                    }
                }
            }
            return blnReturn;
        }
        #endregion
    }
}
