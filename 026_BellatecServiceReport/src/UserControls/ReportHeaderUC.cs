/*
 * Displays and edits the header of a service report: each field is bound to a column of the
 * ReportHeaderTable held by a ReportHeader business object, and every label is localized through
 * LanguageManager. Assigning the ReportHeader property first clears the old bindings and Validated
 * handlers, then binds each control to its column. It also hooks every control's Validated event
 * to EndEdit, so a value reaches the row as soon as its field passes validation. Leave and CloseUp
 * handlers copy the work order, employee id, customer, serial number and service date into
 * properties that raise PropertyChanged for outside listeners. CheckSpelling and
 * ReceiveNewHeaderInfoFromSIS commit pending edits first and then change the table rows directly.
 */
#region Using Directives

using System;
using System.Data;
using System.Runtime.Serialization;
using System.ComponentModel;
using System.Windows.Forms;

using Bellatec.ServiceReport.BusinessLayer;
using Bellatec.ServiceReport.Utility;
using Bellatec.ServiceReport.Forms;

using AxWSPELLLib;

#endregion

namespace Bellatec.ServiceReport.UserControls
{
	/// <summary>
	/// Summary description for ReportHeaderCtrl.
	/// </summary>
	internal class ReportHeaderUC : BaseUserCtrl 
	{
		#region Defines

		/// <summary>
		/// Keys given to LanguageManager.GetCurrentLanguageLabel in SetLabelNames; the text shown
		/// comes from the current language, not from these strings.
		/// </summary>
		private const string LBL_REPHEADERINFO = "str-REPHEADERINFO";
		private const string LBL_DEALER_CODE = "str-DEALERCODE";
		private const string LBL_WORK_ORDER = "str-WORKORDER";
		private const string LBL_EQUIPMENT_LOCATION = "str-EQUIPMENTLOCATION";
		private const string LBL_SERVICE_DATE = "str-SERVICEDATE";
		private const string LBL_EMPLOYEE_ID = "str-EMPLOYEEID";
		private const string LBL_MANUFACTURER = "str-MANUFACTURER";
		private const string LBL_CUST_EQUIP_NUM = "str-CUSTEQUIPNUM";
		private const string LBL_CUSTOMER = "str-CUSTOMER";
		private const string LBL_MODEL = "str-MODEL";
		private const string LBL_SMU = "str-SMU";
		private const string LBL_SERIAL_NUM = "str-SERIALNUMBER";
		private const string LBL_INSTRUCTIONS = "str-INSTRUCTIONS";
		/// <summary>
		/// These three keys give the display names of the SMU unit choices, while the stored values
		/// stay the fixed English words set in SetLabelNames.
		/// </summary>
		private const string LBL_KM = "str-KILOMETERS";
		private const string LBL_MILES = "str-MILES";
		private const string LBL_HOURS = "str-HOURS";
        private const string LBL_INDATE = "str-INDATE";
        private const string LBL_PROMISEDATE = "str-PROMISEDATE";
        private const string LBL_OUTDATE = "str-OUTDATE";
		private const string LBL_TRUCK = "str-TRUCK";

		/// <summary>
		/// CheckSpelling compares the result of SpellCheck.CheckSpelling with this code to detect a
		/// cancel, and passes it back to its own caller unchanged.
		/// </summary>
		private const int SPELL_CHECKER_CANCEL = -17;
		/// <summary>
		/// Message keys passed to MsgBox.Show when the SMU or alphanumeric validation rejects a
		/// field.
		/// </summary>
		private const string ERR_MSG_VALIDNUM = "str-10600";
		private const string ERR_MSG_VALIDALPHANUM = "str-10601";

		/// <summary>
		/// Property names sent with PropertyChanged; PRP_WORKORDER and PRP_SERVICEDATE are also
		/// used as column names in SetDataBinding, so renaming them changes the bindings too.
		/// </summary>
		private const string PRP_WORKORDER = "WorkOrder";
		private const string PRP_SERIALNUMBER = "SerialNumber";
		private const string PRP_SERVICEDATE = "ServiceDate";
		private const string PRP_EMPLOYEEID = "EmployeeId";
		private const string PRP_CUSTOMERNAME = "Customer";
		#endregion

		#region Events

		/// <summary>
		/// The field target puts NonSerialized on the event's backing field, so subscribers are not
		/// serialized along with the control.
		/// </summary>
		[field:NonSerialized]
		public event PropertyChangedEventHandler PropertyChanged;
		#endregion

		#region Variables and Objects

		private System.Windows.Forms.Label lblServiceDate;
		private System.Windows.Forms.Label lblDealerCode;
        private System.Windows.Forms.Label lblSMU;
        private System.Windows.Forms.Label lblInstructions;
        private FrmTextBoxCustom txtDealerCode;
        private FrmTextBoxCustom txtCustomerEqptNumber;
        private FrmTextBoxCustom txtSMU;
        private FrmCustomMultiLineTB txtInstructions;
        private System.Windows.Forms.DateTimePicker dtpServiceDate;
		private System.Windows.Forms.Label lblWorkOrder;
		private System.Windows.Forms.Label lblEmployeeID;
		private System.Windows.Forms.Label lblCustomer;
		private System.Windows.Forms.Label lblEquipmentLocation;
        private FrmTextBoxCustom txtWorkOrder;
        private FrmTextBoxCustom txtEmployeeID;
        private FrmTextBoxCustom txtCustomer;
        private FrmTextBoxCustom txtEquipLocation;
		private System.Windows.Forms.Label lblManuFacturer;
		private System.Windows.Forms.Label lblModel;
		private System.Windows.Forms.Label lblSerialNumber;
        private FrmTextBoxCustom txtManufacturer;
		
		private System.ComponentModel.IContainer components;
		/// <summary>
		/// Source of the table every binding points at; it is null until the ReportHeader setter
		/// runs, and CheckSpelling and ReceiveNewHeaderInfoFromSIS use it without a null test, so
		/// it must be set before they are called.
		/// </summary>
		private Bellatec.ServiceReport.BusinessLayer.ReportHeader mReportHeader;

		/// <summary>
		/// Language held until CurrentLanguage is assigned; assigning it re-reads the labels.
		/// </summary>
		private Bellatec.ServiceReport.BusinessLayer.Language mCurrentLanguage = new Bellatec.ServiceReport.BusinessLayer.Language("English","09","0009",true);
        private FrmTextBoxCustom txtModel;
        public FrmTextBoxCustom txtSerialNumber;
        private ComboBox cboSMUUnit;
        /// <summary>
        /// Backing fields of the PropertyChanged properties; only the Leave and CloseUp handlers
        /// fill them, so they can differ from the bound row until the user leaves a field.
        /// </summary>
        private string workorder;
        private string serialnumber;
        private string servicedate;
        private string employeeid;
        private string customer;
        private DateTimePicker dtpInDate;
        private DateTimePicker dtpOutDate;
        private Label lblOutDate;
        private DateTimePicker dtpPromiseDate;
        private Label lblPromiseDate;
        private Label lblInDate;
        private CheckBox checkBoxOutDate;
        private CheckBox checkBoxPromiseDate;
        private CheckBox checkBoxInDate;
        private Label lblCustomerEqptNumber;
		#endregion

		#region Constructor

        /// <summary>
        /// SMR UserControl constructor
        /// </summary>
        public ReportHeaderUC()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
		}
		#endregion
		#region Dispose

        /// <summary>
        /// Dispose off the SMR Header Info User Control
        /// </summary>
        /// <param name="disposing">Should dispose</param>
        protected override void Dispose(bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			// The base class releases its own resources after this control's components.
			base.Dispose(disposing);
		}
		#endregion

		#region UserControl Events

        /// <summary>
        /// Handler for the load event of the SMR Header Info User Control
        /// </summary>
        /// <param name="sender">Event Sender</param>
        /// <param name="e">Event Args</param>
        private void ReportHeaderCtrl_Load(object sender, System.EventArgs e)
		{
            // Localization errors at load are written to the database log and not thrown, so the
            // control still appears with its designer texts.
            try
            {
                SetLabelNames();
            }
            catch (System.Exception ex)
            {
                ExceptionWriter.WriteToDBLog((int) Module.UserInterface, (int) Module.ReportHeader, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message);
            }
		}

        /// <summary>
        /// Set the Language Specific Labels
        /// </summary>
        public void SetLabelNames()
		{
            // Runs at load and again each time CurrentLanguage is set, so every label follows
            // whatever language LanguageManager currently holds.
            lblDealerCode.Text = LanguageManager.GetCurrentLanguageLabel(LBL_DEALER_CODE);
            lblWorkOrder.Text = LanguageManager.GetCurrentLanguageLabel(LBL_WORK_ORDER);
            lblEquipmentLocation.Text = LanguageManager.GetCurrentLanguageLabel(LBL_EQUIPMENT_LOCATION);
            lblServiceDate.Text = LanguageManager.GetCurrentLanguageLabel(LBL_SERVICE_DATE);
            lblEmployeeID.Text = LanguageManager.GetCurrentLanguageLabel(LBL_EMPLOYEE_ID);
            lblManuFacturer.Text = LanguageManager.GetCurrentLanguageLabel(LBL_MANUFACTURER);
            lblCustomerEqptNumber.Text = LanguageManager.GetCurrentLanguageLabel(LBL_CUST_EQUIP_NUM);
            lblCustomer.Text = LanguageManager.GetCurrentLanguageLabel(LBL_CUSTOMER);
            lblModel.Text = LanguageManager.GetCurrentLanguageLabel(LBL_MODEL);
            lblSMU.Text = LanguageManager.GetCurrentLanguageLabel(LBL_SMU);
            lblSerialNumber.Text = LanguageManager.GetCurrentLanguageLabel(LBL_SERIAL_NUM);
            lblInstructions.Text = LanguageManager.GetCurrentLanguageLabel(LBL_INSTRUCTIONS);
            // lblSectionTitle, grpContainer and helpProvider come from BaseUserCtrl.
            lblSectionTitle.Text = LanguageManager.GetCurrentLanguageLabel(LBL_REPHEADERINFO);
            lblInDate.Text = LanguageManager.GetCurrentLanguageLabel(LBL_INDATE);
            lblPromiseDate.Text = LanguageManager.GetCurrentLanguageLabel(LBL_PROMISEDATE);
            lblOutDate.Text = LanguageManager.GetCurrentLanguageLabel(LBL_OUTDATE);

            // Help is wired only when a help file path is found; an empty path leaves F1 help
            // switched off for this control.
            string lsHelp = RegHelper.GetHelpFilePath();
            if (lsHelp != string.Empty)
            {
                helpProvider.HelpNamespace = RegHelper.GetHelpFilePath();
                // Pressing F1 inside the group opens the help file's index at this keyword.
                helpProvider.SetHelpKeyword(grpContainer, "1200");
                helpProvider.SetHelpNavigator(grpContainer, HelpNavigator.Index);
                helpProvider.SetShowHelp(grpContainer, true);
                helpProvider.SetShowHelp(this, true);
            }

            // The empty pair adds a blank choice, which is selected when the SMUUnit column holds
            // an empty string.
            Utility.NameValueList list = new Utility.NameValueList();
            list.Add(new Utility.NameValuePair("", ""));
            list.Add(new Utility.NameValuePair(LanguageManager.GetCurrentLanguageLabel(LBL_KM), "Kilometers"));
            list.Add(new Utility.NameValuePair(LanguageManager.GetCurrentLanguageLabel(LBL_MILES), "Miles"));
            list.Add(new Utility.NameValuePair(LanguageManager.GetCurrentLanguageLabel(LBL_HOURS), "Hours"));
            // The list is rebuilt on each language change, so only the display names are
            // translated; the Value members Kilometers, Miles and Hours are what the binding
            // writes into SMUUnit.
            cboSMUUnit.DataSource = list;
            cboSMUUnit.DisplayMember = "Name";
            cboSMUUnit.ValueMember = "Value";
		}

		#endregion
		#region ReportHeader BindDataSource
        /// <summary>
        /// Gets or sets the SMR Header Data
        /// </summary>
        public ReportHeader ReportHeader
		{
			get
			{
				return mReportHeader;
			}
			set
			{
				// The new object is stored first, and then the bindings to the previous table are
				// dropped; controls are rebound only when the value is not null, so assigning null
				// leaves every field unbound.
				mReportHeader = value;
				ClearDataBinding();
				if (mReportHeader != null)
				{
                    // From here on, the Out and Promise pickers accept no date earlier than 1 Jan
                    // 1900.
                    dtpOutDate.MinDate = Convert.ToDateTime("1/1/1900");
                    dtpPromiseDate.MinDate = Convert.ToDateTime("1/1/1900");
                    SetDataBinding();
				}
			}
		}
		#endregion

		#region Propery Overrides

        /// <summary>
        /// Gets the user interface module of this User Control.
        /// </summary>
		protected override UserInterface UserInterfaceModule
		{
			// Tells the base class which user interface module this control is.
			get { return UserInterface.ReportHeader; }
		}

        /// <summary>
        /// Gets or sets the current language
        /// </summary>
		public Language CurrentLanguage
		{
			get { return mCurrentLanguage;}
			set 
			{ 
				// SetLabelNames reads LanguageManager's current language and not this field, so
				// the labels change only if LanguageManager already reports the new language.
				mCurrentLanguage = value;
                SetLabelNames();
			}
		}
		#endregion

		// Added to fire custom events
		#region PropertyChanged Event Related code

        /// <summary>
        /// Holds the value of work order
        /// </summary>
        [DataMember]
		public string WorkOrder
		{
			get{ return workorder;}
			set
			{
				// Each setter raises PropertyChanged every time it runs, even when the value is
				// unchanged.
				workorder = value;
				OnPropertyChanged(PRP_WORKORDER);
			}
		}

        /// <summary>
        /// Holds the serial number
        /// </summary>
        [DataMember]
		public string Serialnumber
		{
			get{ return serialnumber;}
			set
			{
				serialnumber = value;
				OnPropertyChanged(PRP_SERIALNUMBER);
			}
		}

        /// <summary>
        /// Holds the service date
        /// </summary>
        [DataMember]
		public string Servicedate
		{
			get{ return servicedate;}
			set
			{
				servicedate = value;
				OnPropertyChanged(PRP_SERVICEDATE);
			}
		}

        /// <summary>
        /// holds the employee id
        /// </summary>
        [DataMember]
        public string EmployeeId
		{
			get{ return employeeid;}
			set
			{
				employeeid = value;
				OnPropertyChanged(PRP_EMPLOYEEID);
			}
		}

        /// <summary>
        /// Holds the customer name
        /// </summary>
        [DataMember]
        public string Customer
		{
			get{ return customer;}
			set
			{
				customer = value;
				OnPropertyChanged(PRP_CUSTOMERNAME);
			}
		}

        /// <summary>
        /// Event handler for when the propert is changed
        /// </summary>
        /// <param name="propValue">the property that changed</param>
        protected void OnPropertyChanged(string propValue)
		{            
			// With no subscribers, nothing is raised.
			if (PropertyChanged != null)
			{
				PropertyChanged(this,new PropertyChangedEventArgs( propValue));
			}
		}
		#endregion
		#region Component Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            this.lblServiceDate = new System.Windows.Forms.Label();
            this.lblDealerCode = new System.Windows.Forms.Label();
            this.lblSMU = new System.Windows.Forms.Label();
            this.lblInstructions = new System.Windows.Forms.Label();
            this.txtDealerCode = new Bellatec.ServiceReport.UserControls.FrmTextBoxCustom();
            this.txtCustomerEqptNumber = new Bellatec.ServiceReport.UserControls.FrmTextBoxCustom();
            this.txtSMU = new Bellatec.ServiceReport.UserControls.FrmTextBoxCustom();
            this.txtInstructions = new Bellatec.ServiceReport.UserControls.FrmCustomMultiLineTB();
            this.dtpServiceDate = new System.Windows.Forms.DateTimePicker();
            this.lblWorkOrder = new System.Windows.Forms.Label();
            this.lblEmployeeID = new System.Windows.Forms.Label();
            this.lblCustomer = new System.Windows.Forms.Label();
            this.lblEquipmentLocation = new System.Windows.Forms.Label();
            this.txtWorkOrder = new Bellatec.ServiceReport.UserControls.FrmTextBoxCustom();
            this.txtEmployeeID = new Bellatec.ServiceReport.UserControls.FrmTextBoxCustom();
            this.txtCustomer = new Bellatec.ServiceReport.UserControls.FrmTextBoxCustom();
            this.txtEquipLocation = new Bellatec.ServiceReport.UserControls.FrmTextBoxCustom();
            this.lblManuFacturer = new System.Windows.Forms.Label();
            this.lblModel = new System.Windows.Forms.Label();
            this.lblSerialNumber = new System.Windows.Forms.Label();
            this.txtManufacturer = new Bellatec.ServiceReport.UserControls.FrmTextBoxCustom();
            this.txtModel = new Bellatec.ServiceReport.UserControls.FrmTextBoxCustom();
            this.txtSerialNumber = new Bellatec.ServiceReport.UserControls.FrmTextBoxCustom();
            this.cboSMUUnit = new System.Windows.Forms.ComboBox();
            this.lblCustomerEqptNumber = new System.Windows.Forms.Label();
            this.dtpOutDate = new System.Windows.Forms.DateTimePicker();
            this.lblOutDate = new System.Windows.Forms.Label();
            this.dtpPromiseDate = new System.Windows.Forms.DateTimePicker();
            this.lblPromiseDate = new System.Windows.Forms.Label();
            this.dtpInDate = new System.Windows.Forms.DateTimePicker();
            this.lblInDate = new System.Windows.Forms.Label();
            this.checkBoxInDate = new System.Windows.Forms.CheckBox();
            this.checkBoxPromiseDate = new System.Windows.Forms.CheckBox();
            this.checkBoxOutDate = new System.Windows.Forms.CheckBox();
            this.grpContainer.SuspendLayout();
            this.SuspendLayout();
            // 
            // grpContainer
            // 
            this.grpContainer.Controls.Add(this.checkBoxOutDate);
            this.grpContainer.Controls.Add(this.checkBoxPromiseDate);
            this.grpContainer.Controls.Add(this.checkBoxInDate);
            this.grpContainer.Controls.Add(this.dtpOutDate);
            this.grpContainer.Controls.Add(this.lblOutDate);
            this.grpContainer.Controls.Add(this.dtpPromiseDate);
            this.grpContainer.Controls.Add(this.lblPromiseDate);
            this.grpContainer.Controls.Add(this.dtpInDate);
            this.grpContainer.Controls.Add(this.lblInDate);
            this.grpContainer.Controls.Add(this.cboSMUUnit);
            this.grpContainer.Controls.Add(this.txtSerialNumber);
            this.grpContainer.Controls.Add(this.txtModel);
            this.grpContainer.Controls.Add(this.txtManufacturer);
            this.grpContainer.Controls.Add(this.lblSerialNumber);
            this.grpContainer.Controls.Add(this.lblModel);
            this.grpContainer.Controls.Add(this.lblManuFacturer);
            this.grpContainer.Controls.Add(this.txtEquipLocation);
            this.grpContainer.Controls.Add(this.txtCustomer);
            this.grpContainer.Controls.Add(this.txtEmployeeID);
            this.grpContainer.Controls.Add(this.txtWorkOrder);
            this.grpContainer.Controls.Add(this.lblEquipmentLocation);
            this.grpContainer.Controls.Add(this.lblCustomer);
            this.grpContainer.Controls.Add(this.lblEmployeeID);
            this.grpContainer.Controls.Add(this.lblWorkOrder);
            this.grpContainer.Controls.Add(this.dtpServiceDate);
            this.grpContainer.Controls.Add(this.txtInstructions);
            this.grpContainer.Controls.Add(this.txtSMU);
            this.grpContainer.Controls.Add(this.txtCustomerEqptNumber);
            this.grpContainer.Controls.Add(this.txtDealerCode);
            this.grpContainer.Controls.Add(this.lblInstructions);
            this.grpContainer.Controls.Add(this.lblSMU);
            this.grpContainer.Controls.Add(this.lblCustomerEqptNumber);
            this.grpContainer.Controls.Add(this.lblDealerCode);
            this.grpContainer.Controls.Add(this.lblServiceDate);
            this.grpContainer.Size = new System.Drawing.Size(885, 288);
            // 
            // lblSectionTitle
            // 
            this.lblSectionTitle.Text = "      Report Header Information";
            // 
            // lblServiceDate
            // 
            this.lblServiceDate.Location = new System.Drawing.Point(285, 58);
            this.lblServiceDate.Name = "lblServiceDate";
            this.lblServiceDate.Size = new System.Drawing.Size(108, 28);
            this.lblServiceDate.TabIndex = 1;
            this.lblServiceDate.Text = "Service Date";
            this.lblServiceDate.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // lblDealerCode
            // 
            this.lblDealerCode.Location = new System.Drawing.Point(285, 20);
            this.lblDealerCode.Name = "lblDealerCode";
            this.lblDealerCode.Size = new System.Drawing.Size(108, 28);
            this.lblDealerCode.TabIndex = 2;
            this.lblDealerCode.Text = "Dealer Code";
            this.lblDealerCode.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // lblSMU
            // 
            this.lblSMU.Location = new System.Drawing.Point(9, 122);
            this.lblSMU.Name = "lblSMU";
            this.lblSMU.Size = new System.Drawing.Size(97, 51);
            this.lblSMU.TabIndex = 4;
            this.lblSMU.Text = "SMU";
            this.lblSMU.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // lblInstructions
            // 
            this.lblInstructions.Location = new System.Drawing.Point(21, 204);
            this.lblInstructions.Name = "lblInstructions";
            this.lblInstructions.Size = new System.Drawing.Size(85, 28);
            this.lblInstructions.TabIndex = 5;
            this.lblInstructions.Text = "Instructions";
            this.lblInstructions.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // txtDealerCode
            // 
            this.txtDealerCode.AcceptsReturn = true;
            this.txtDealerCode.Location = new System.Drawing.Point(399, 21);
            this.txtDealerCode.MaxLength = 6;
            this.txtDealerCode.Name = "txtDealerCode";
            this.txtDealerCode.Size = new System.Drawing.Size(93, 21);
            this.txtDealerCode.TabIndex = 2;
            this.txtDealerCode.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txtDealerCode_KeyPress);
            this.txtDealerCode.Validating += new System.ComponentModel.CancelEventHandler(this.txtDealerCode_Validating);
            // 
            // txtCustomerEqptNumber
            // 
            this.txtCustomerEqptNumber.AcceptsReturn = true;
            this.txtCustomerEqptNumber.Location = new System.Drawing.Point(399, 98);
            this.txtCustomerEqptNumber.MaxLength = 20;
            this.txtCustomerEqptNumber.Name = "txtCustomerEqptNumber";
            this.txtCustomerEqptNumber.Size = new System.Drawing.Size(93, 21);
            this.txtCustomerEqptNumber.TabIndex = 8;
            // 
            // txtSMU
            // 
            this.txtSMU.AcceptsReturn = true;
            this.txtSMU.Location = new System.Drawing.Point(112, 137);
            this.txtSMU.MaxLength = 8;
            this.txtSMU.Name = "txtSMU";
            this.txtSMU.Size = new System.Drawing.Size(64, 21);
            this.txtSMU.TabIndex = 10;
            this.txtSMU.Text = "0";
            this.txtSMU.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txtSMU_KeyPress);
            this.txtSMU.Validating += new System.ComponentModel.CancelEventHandler(this.txtSMU_Validating);
            // 
            // txtInstructions
            // 
            this.txtInstructions.AcceptsReturn = true;
            this.txtInstructions.Location = new System.Drawing.Point(112, 204);
            this.txtInstructions.MaxLength = 255;
            this.txtInstructions.Multiline = true;
            this.txtInstructions.Name = "txtInstructions";
            this.txtInstructions.Size = new System.Drawing.Size(743, 66);
            this.txtInstructions.TabIndex = 22;
            // 
            // dtpServiceDate
            // 
            this.dtpServiceDate.CustomFormat = "dd/mm/yyyy";
            this.dtpServiceDate.Format = System.Windows.Forms.DateTimePickerFormat.Short;
            this.dtpServiceDate.Location = new System.Drawing.Point(399, 62);
            this.dtpServiceDate.Name = "dtpServiceDate";
            this.dtpServiceDate.Size = new System.Drawing.Size(93, 21);
            this.dtpServiceDate.TabIndex = 5;
            this.dtpServiceDate.CloseUp += new System.EventHandler(this.dtpServiceDate_CloseUp);
            // 
            // lblWorkOrder
            // 
            this.lblWorkOrder.Location = new System.Drawing.Point(18, 15);
            this.lblWorkOrder.Name = "lblWorkOrder";
            this.lblWorkOrder.Size = new System.Drawing.Size(88, 28);
            this.lblWorkOrder.TabIndex = 12;
            this.lblWorkOrder.Text = "Work Order";
            this.lblWorkOrder.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // lblEmployeeID
            // 
            this.lblEmployeeID.Location = new System.Drawing.Point(15, 55);
            this.lblEmployeeID.Name = "lblEmployeeID";
            this.lblEmployeeID.Size = new System.Drawing.Size(91, 28);
            this.lblEmployeeID.TabIndex = 13;
            this.lblEmployeeID.Text = "Employee ID";
            this.lblEmployeeID.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // lblCustomer
            // 
            this.lblCustomer.Location = new System.Drawing.Point(12, 94);
            this.lblCustomer.Name = "lblCustomer";
            this.lblCustomer.Size = new System.Drawing.Size(94, 28);
            this.lblCustomer.TabIndex = 14;
            this.lblCustomer.Text = "Customer";
            this.lblCustomer.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // lblEquipmentLocation
            // 
            this.lblEquipmentLocation.Location = new System.Drawing.Point(264, 132);
            this.lblEquipmentLocation.Name = "lblEquipmentLocation";
            this.lblEquipmentLocation.Size = new System.Drawing.Size(129, 28);
            this.lblEquipmentLocation.TabIndex = 15;
            this.lblEquipmentLocation.Text = "Equipment location";
            this.lblEquipmentLocation.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // txtWorkOrder
            // 
            this.txtWorkOrder.AcceptsReturn = true;
            this.txtWorkOrder.Location = new System.Drawing.Point(112, 20);
            this.txtWorkOrder.MaxLength = 20;
            this.txtWorkOrder.Name = "txtWorkOrder";
            this.txtWorkOrder.Size = new System.Drawing.Size(108, 21);
            this.txtWorkOrder.TabIndex = 1;
            this.txtWorkOrder.Leave += new System.EventHandler(this.txtWorkOrder_Leave);
            // 
            // txtEmployeeID
            // 
            this.txtEmployeeID.AcceptsReturn = true;
            this.txtEmployeeID.Location = new System.Drawing.Point(112, 59);
            this.txtEmployeeID.MaxLength = 20;
            this.txtEmployeeID.Name = "txtEmployeeID";
            this.txtEmployeeID.Size = new System.Drawing.Size(108, 21);
            this.txtEmployeeID.TabIndex = 4;
            this.txtEmployeeID.Leave += new System.EventHandler(this.txtEmployeeID_Leave);
            // 
            // txtCustomer
            // 
            this.txtCustomer.AcceptsReturn = true;
            this.txtCustomer.Location = new System.Drawing.Point(112, 98);
            this.txtCustomer.MaxLength = 30;
            this.txtCustomer.Name = "txtCustomer";
            this.txtCustomer.Size = new System.Drawing.Size(180, 21);
            this.txtCustomer.TabIndex = 7;
            this.txtCustomer.Leave += new System.EventHandler(this.txtCustomer_Leave);
            // 
            // txtEquipLocation
            // 
            this.txtEquipLocation.AcceptsReturn = true;
            this.txtEquipLocation.Location = new System.Drawing.Point(399, 137);
            this.txtEquipLocation.MaxLength = 255;
            this.txtEquipLocation.Name = "txtEquipLocation";
            this.txtEquipLocation.Size = new System.Drawing.Size(456, 21);
            this.txtEquipLocation.TabIndex = 12;
            // 
            // lblManuFacturer
            // 
            this.lblManuFacturer.Location = new System.Drawing.Point(520, 20);
            this.lblManuFacturer.Name = "lblManuFacturer";
            this.lblManuFacturer.Size = new System.Drawing.Size(144, 28);
            this.lblManuFacturer.TabIndex = 20;
            this.lblManuFacturer.Text = "Manufacturer";
            this.lblManuFacturer.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // lblModel
            // 
            this.lblModel.Location = new System.Drawing.Point(520, 54);
            this.lblModel.Name = "lblModel";
            this.lblModel.Size = new System.Drawing.Size(144, 28);
            this.lblModel.TabIndex = 21;
            this.lblModel.Text = "Model";
            this.lblModel.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // lblSerialNumber
            // 
            this.lblSerialNumber.Location = new System.Drawing.Point(517, 93);
            this.lblSerialNumber.Name = "lblSerialNumber";
            this.lblSerialNumber.Size = new System.Drawing.Size(147, 28);
            this.lblSerialNumber.TabIndex = 22;
            this.lblSerialNumber.Text = "Serial Number";
            this.lblSerialNumber.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // txtManufacturer
            // 
            this.txtManufacturer.AcceptsReturn = true;
            this.txtManufacturer.Location = new System.Drawing.Point(668, 21);
            this.txtManufacturer.MaxLength = 30;
            this.txtManufacturer.Name = "txtManufacturer";
            this.txtManufacturer.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.txtManufacturer.Size = new System.Drawing.Size(187, 21);
            this.txtManufacturer.TabIndex = 3;
            // 
            // txtModel
            // 
            this.txtModel.AcceptsReturn = true;
            this.txtModel.Location = new System.Drawing.Point(668, 60);
            this.txtModel.MaxLength = 20;
            this.txtModel.Name = "txtModel";
            this.txtModel.Size = new System.Drawing.Size(187, 21);
            this.txtModel.TabIndex = 6;

            //
            // txtSerialNumber
            //
            this.txtSerialNumber.AcceptsReturn = true;
            this.txtSerialNumber.Location = new System.Drawing.Point(668, 99);
            this.txtSerialNumber.MaxLength = 20;
            this.txtSerialNumber.Name = "txtSerialNumber";
            this.txtSerialNumber.Size = new System.Drawing.Size(137, 21);
            this.txtSerialNumber.TabIndex = 9;
            this.txtSerialNumber.Leave += new System.EventHandler(this.txtSerialNumber_Leave);
            // 
            // cboSMUUnit
            // 
            this.cboSMUUnit.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboSMUUnit.Location = new System.Drawing.Point(182, 137);
            this.cboSMUUnit.Name = "cboSMUUnit";
            this.cboSMUUnit.Size = new System.Drawing.Size(82, 21);
            this.cboSMUUnit.TabIndex = 11;
            // 
            // lblCustomerEqptNumber
            // 
            this.lblCustomerEqptNumber.Location = new System.Drawing.Point(288, 89);
            this.lblCustomerEqptNumber.Name = "lblCustomerEqptNumber";
            this.lblCustomerEqptNumber.Size = new System.Drawing.Size(105, 42);
            this.lblCustomerEqptNumber.TabIndex = 3;
            this.lblCustomerEqptNumber.Text = "Customer Equipment No.";
            this.lblCustomerEqptNumber.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // dtpOutDate
            // 
            this.dtpOutDate.CustomFormat = "dd/mm/yyyy";
            this.dtpOutDate.Format = System.Windows.Forms.DateTimePickerFormat.Short;
            this.dtpOutDate.Location = new System.Drawing.Point(668, 172);
            this.dtpOutDate.Name = "dtpOutDate";
            this.dtpOutDate.Size = new System.Drawing.Size(93, 21);
            this.dtpOutDate.TabIndex = 19;
            // 
            // lblOutDate
            // 
            this.lblOutDate.Location = new System.Drawing.Point(584, 168);
            this.lblOutDate.Name = "lblOutDate";
            this.lblOutDate.Size = new System.Drawing.Size(78, 28);
            this.lblOutDate.TabIndex = 48;
            this.lblOutDate.Text = "OUT Date";
            this.lblOutDate.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // dtpPromiseDate
            // 
            this.dtpPromiseDate.CustomFormat = "dd/mm/yyyy";
            this.dtpPromiseDate.Format = System.Windows.Forms.DateTimePickerFormat.Short;
            this.dtpPromiseDate.Location = new System.Drawing.Point(399, 172);
            this.dtpPromiseDate.Name = "dtpPromiseDate";
            this.dtpPromiseDate.Size = new System.Drawing.Size(93, 21);
            this.dtpPromiseDate.TabIndex = 17;
            // 
            // lblPromiseDate
            // 
            this.lblPromiseDate.Location = new System.Drawing.Point(309, 168);
            this.lblPromiseDate.Name = "lblPromiseDate";
            this.lblPromiseDate.Size = new System.Drawing.Size(88, 28);
            this.lblPromiseDate.TabIndex = 40;
            this.lblPromiseDate.Text = "Promise Date";
            this.lblPromiseDate.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // dtpInDate
            // 
            this.dtpInDate.CustomFormat = "dd/mm/yyyy";
            this.dtpInDate.Format = System.Windows.Forms.DateTimePickerFormat.Short;
            this.dtpInDate.Location = new System.Drawing.Point(112, 172);
            this.dtpInDate.Name = "dtpInDate";
            this.dtpInDate.Size = new System.Drawing.Size(93, 21);
            this.dtpInDate.TabIndex = 15;
            this.dtpInDate.Leave += new System.EventHandler(this.dtpInDate_OnLeave);
            // 
            // lblInDate
            // 
            this.lblInDate.Location = new System.Drawing.Point(41, 168);
            this.lblInDate.Name = "lblInDate";
            this.lblInDate.Size = new System.Drawing.Size(65, 28);
            this.lblInDate.TabIndex = 38;
            this.lblInDate.Text = "IN Date";
            this.lblInDate.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // checkBoxInDate
            // 
            this.checkBoxInDate.AutoSize = true;
            this.checkBoxInDate.Location = new System.Drawing.Point(18, 176);
            this.checkBoxInDate.Name = "checkBoxInDate";
            this.checkBoxInDate.Size = new System.Drawing.Size(15, 14);
            this.checkBoxInDate.TabIndex = 14;
            this.checkBoxInDate.UseVisualStyleBackColor = true;
            this.checkBoxInDate.CheckedChanged += new System.EventHandler(this.checkBoxInDate_CheckedChanged);
            // 
            // checkBoxPromiseDate
            // 
            this.checkBoxPromiseDate.AutoSize = true;
            this.checkBoxPromiseDate.Location = new System.Drawing.Point(288, 176);
            this.checkBoxPromiseDate.Name = "checkBoxPromiseDate";
            this.checkBoxPromiseDate.Size = new System.Drawing.Size(15, 14);
            this.checkBoxPromiseDate.TabIndex = 16;
            this.checkBoxPromiseDate.UseVisualStyleBackColor = true;
            this.checkBoxPromiseDate.CheckedChanged += new System.EventHandler(this.checkBoxPromiseDate_CheckedChanged);
            // 
            // checkBoxOutDate
            // 
            this.checkBoxOutDate.AutoSize = true;
            this.checkBoxOutDate.Location = new System.Drawing.Point(563, 176);
            this.checkBoxOutDate.Name = "checkBoxOutDate";
            this.checkBoxOutDate.Size = new System.Drawing.Size(15, 14);
            this.checkBoxOutDate.TabIndex = 18;
            this.checkBoxOutDate.UseVisualStyleBackColor = true;
            this.checkBoxOutDate.CheckedChanged += new System.EventHandler(this.checkBoxOutDate_CheckedChanged);
            // 
            // ReportHeaderUC
            // 
            this.Name = "ReportHeaderUC";
            this.Size = new System.Drawing.Size(885, 320);
            this.Load += new System.EventHandler(this.ReportHeaderCtrl_Load);
            this.grpContainer.ResumeLayout(false);
            this.grpContainer.PerformLayout();
            this.ResumeLayout(false);

		}
		#endregion
		#region Data Binding Methods
        /// <summary>
        /// Sets the Data Binding for the control
        /// </summary>
        private void SetDataBinding()
		{
			// Binding to a DataTable attaches each control to the table's current row in this
			// control's BindingContext, which EndEdit later commits.
			DataTable reportHeaderTable = mReportHeader.ReportHeaderTable;
            txtDealerCode.DataBindings.Add("Text", reportHeaderTable, "DealerCode");
            // The service date binds through Text while the other three pickers bind Value, so
            // that column is exchanged as the picker's formatted text.
            dtpServiceDate.DataBindings.Add("Text", reportHeaderTable, PRP_SERVICEDATE);
            txtCustomerEqptNumber.DataBindings.Add("Text", reportHeaderTable, "EquipmentNo");
            txtSMU.DataBindings.Add("Text", reportHeaderTable, "SMU");
            // SelectedValue matches the SMUUnit column against the Value members of the list built
            // in SetLabelNames.
            cboSMUUnit.DataBindings.Add("SelectedValue", reportHeaderTable, "SMUUnit");
            txtInstructions.DataBindings.Add("Text", reportHeaderTable, "Instructions");
            txtWorkOrder.DataBindings.Add("Text", reportHeaderTable, PRP_WORKORDER);
            txtEmployeeID.DataBindings.Add("Text", reportHeaderTable, "EmployeeID");
            txtCustomer.DataBindings.Add("Text", reportHeaderTable, "Customer");
            txtEquipLocation.DataBindings.Add("Text", reportHeaderTable, "EquipmentLocation");
            txtManufacturer.DataBindings.Add("Text", reportHeaderTable, "Manufacturer");
            txtModel.DataBindings.Add("Text", reportHeaderTable, "Model");
            txtSerialNumber.DataBindings.Add("Text", reportHeaderTable, "SerialNumber");
            dtpInDate.DataBindings.Add("Value", reportHeaderTable, "InDate");
            dtpOutDate.DataBindings.Add("Value", reportHeaderTable, "OutDate");
            dtpPromiseDate.DataBindings.Add("Value", reportHeaderTable, "PromiseDate");
            
            // Checked cannot take DBNull, so ConvertToBool turns a null IsSet column into false;
            // for example, a new row without an InDateIsSet value shows the box unchecked.
            var bindingChkIn= new Binding("Checked", reportHeaderTable, "InDateIsSet");
            bindingChkIn.Format += ConvertToBool;
            checkBoxInDate.DataBindings.Add(bindingChkIn);

            var bindingChkOut = new Binding("Checked", reportHeaderTable, "OutDateIsSet");
            bindingChkOut.Format += ConvertToBool;
            checkBoxOutDate.DataBindings.Add(bindingChkOut);

            var bindingChkPromiseDate = new Binding("Checked", reportHeaderTable, "PromiseDateIsSet");
            bindingChkPromiseDate.Format += ConvertToBool;
            checkBoxPromiseDate.DataBindings.Add(bindingChkPromiseDate);

            // ClearDataBinding has already set ReadOnly to false, and this step does the same
            // whenever the bound serial number is not empty.
            if (txtSerialNumber.Text.Length != 0)
                txtSerialNumber.ReadOnly = false;

            // Every bound control commits its value through EndEdit once it validates;
            // ClearDataBinding removes these same handlers, so reassigning the header does not
            // stack duplicate handlers.
            txtDealerCode.Validated += new System.EventHandler(this.ReportHeader_Validated);
            dtpServiceDate.Validated += new System.EventHandler(this.ReportHeader_Validated);
            txtCustomerEqptNumber.Validated += new System.EventHandler(this.ReportHeader_Validated);
            txtSMU.Validated += new System.EventHandler(this.ReportHeader_Validated);
            cboSMUUnit.Validated += new System.EventHandler(this.ReportHeader_Validated);
            txtInstructions.Validated += new System.EventHandler(this.ReportHeader_Validated);
            txtWorkOrder.Validated += new System.EventHandler(this.ReportHeader_Validated);
            txtEmployeeID.Validated += new System.EventHandler(this.ReportHeader_Validated);
            txtCustomer.Validated += new System.EventHandler(this.ReportHeader_Validated);
            txtEquipLocation.Validated += new System.EventHandler(this.ReportHeader_Validated);
            txtManufacturer.Validated += new System.EventHandler(this.ReportHeader_Validated);
            txtModel.Validated += new System.EventHandler(this.ReportHeader_Validated);
            txtSerialNumber.Validated += new System.EventHandler(this.ReportHeader_Validated);
            dtpInDate.Validated += new System.EventHandler(this.ReportHeader_Validated);
            dtpOutDate.Validated += new System.EventHandler(this.ReportHeader_Validated);
            dtpPromiseDate.Validated += new System.EventHandler(this.ReportHeader_Validated);
            checkBoxInDate.Validated += new System.EventHandler(this.ReportHeader_Validated);
            checkBoxOutDate.Validated += new System.EventHandler(this.ReportHeader_Validated);
            checkBoxPromiseDate.Validated += new System.EventHandler(this.ReportHeader_Validated);

            // Matches picker visibility to the freshly bound check boxes.
            ShowHideDateFields();
		}

        /// <summary>
        /// Format handler shared by the three IsSet bindings; values other than DBNull pass through
        /// unchanged.
        /// </summary>
        private void ConvertToBool(object sender, ConvertEventArgs e)
        {
            if (e.Value == DBNull.Value)
            {
                e.Value = false;
            }
        }

        /// <summary>
        /// Clears the Data Binding for the control
        /// </summary>
        private void ClearDataBinding()
		{
			// Must mirror SetDataBinding control for control, because adding a second binding to a
			// property that is already bound throws an ArgumentException when the header is
			// reassigned.
			txtDealerCode.DataBindings.Clear();
            dtpServiceDate.DataBindings.Clear();
            txtCustomerEqptNumber.DataBindings.Clear();
            txtSMU.DataBindings.Clear();
            cboSMUUnit.DataBindings.Clear();
            txtInstructions.DataBindings.Clear();
            txtWorkOrder.DataBindings.Clear();
            txtEmployeeID.DataBindings.Clear();
            txtCustomer.DataBindings.Clear();
            txtEquipLocation.DataBindings.Clear();
            txtManufacturer.DataBindings.Clear();
            txtModel.DataBindings.Clear();
            txtSerialNumber.DataBindings.Clear();
            txtSerialNumber.ReadOnly = false;
            dtpInDate.DataBindings.Clear();
            dtpOutDate.DataBindings.Clear();
            dtpPromiseDate.DataBindings.Clear();
            checkBoxInDate.DataBindings.Clear();
            checkBoxOutDate.DataBindings.Clear();
            checkBoxPromiseDate.DataBindings.Clear();

            // Removing with a new delegate works because delegates compare by target and method;
            // removing a handler that was never added does nothing, so the first call is harmless.
            txtDealerCode.Validated -= new System.EventHandler(this.ReportHeader_Validated);
            dtpServiceDate.Validated -= new System.EventHandler(this.ReportHeader_Validated);
            txtCustomerEqptNumber.Validated -= new System.EventHandler(this.ReportHeader_Validated);
            txtSMU.Validated -= new System.EventHandler(this.ReportHeader_Validated);
            cboSMUUnit.Validated -= new System.EventHandler(this.ReportHeader_Validated);
            txtInstructions.Validated -= new System.EventHandler(this.ReportHeader_Validated);
            txtWorkOrder.Validated -= new System.EventHandler(this.ReportHeader_Validated);
            txtEmployeeID.Validated -= new System.EventHandler(this.ReportHeader_Validated);
            txtCustomer.Validated -= new System.EventHandler(this.ReportHeader_Validated);
            txtEquipLocation.Validated -= new System.EventHandler(this.ReportHeader_Validated);
            txtManufacturer.Validated -= new System.EventHandler(this.ReportHeader_Validated);
            txtModel.Validated -= new System.EventHandler(this.ReportHeader_Validated);
            txtSerialNumber.Validated -= new System.EventHandler(this.ReportHeader_Validated);
            dtpInDate.Validated -= new System.EventHandler(this.ReportHeader_Validated);
            dtpOutDate.Validated -= new System.EventHandler(this.ReportHeader_Validated);
            dtpPromiseDate.Validated -= new System.EventHandler(this.ReportHeader_Validated);
            checkBoxInDate.Validated -= new System.EventHandler(this.ReportHeader_Validated);
            checkBoxOutDate.Validated -= new System.EventHandler(this.ReportHeader_Validated);
            checkBoxPromiseDate.Validated -= new System.EventHandler(this.ReportHeader_Validated);
		}

        /// <summary>
        /// Performs an endEdit on the data being edited
        /// </summary>
        public void EndEdit()
		{
            // Does nothing without a header or table; otherwise it pushes pending control values
            // into the current row.
            if (mReportHeader != null && mReportHeader.ReportHeaderTable != null)
			{
				BindingContext[mReportHeader.ReportHeaderTable].EndCurrentEdit();
			}
		}
		#endregion

		#region Spell Checker Method

        /// <summary>
        /// The method takes an AxWSpell control as an arguement and checks the spelling of 
        /// of the fields for spelling mistakes
        /// </summary>
        /// <param name="objAxWSpell">Spell Checker control instance</param>
        /// <returns>returns 0 when the spell checking completed, or the cancel code when it was cancelled</returns>
        public int CheckSpelling(ref AxWSpell objAxWSpell)
		{
			// Commits on-screen edits first, so the spell checker sees what the user typed.
			this.BindingContext[mReportHeader.ReportHeaderTable].EndCurrentEdit();
			DataTable data = mReportHeader.ReportHeaderTable;
			int returnValue = 0;
			try
			{
				// Every row that is not deleted is checked, with the columns taken in order:
				// Manufacturer, Customer, EquipmentLocation and Instructions.
				for(int ii=0; ii<data.Rows.Count; ii++)
				{
					DataRow row = data.Rows[ii];
					if (row.RowState != DataRowState.Deleted)
					{
						row.BeginEdit();

						String temp = row["Manufacturer"].ToString();
						// CheckSpelling may rewrite temp through ref; on cancel the row edit is
						// closed and the method returns at once, keeping any corrections already
						// written to earlier columns and rows.
						if (SpellCheck.CheckSpelling(ref temp, ref objAxWSpell) == SPELL_CHECKER_CANCEL)
						{
							row.EndEdit();
							return SPELL_CHECKER_CANCEL;
						}
						// Writing through the table's indexer reaches the same row object that
						// BeginEdit opened.
						mReportHeader.ReportHeaderTable.Rows[ii]["Manufacturer"] = temp;

						temp = row["Customer"].ToString();
						if (SpellCheck.CheckSpelling(ref temp, ref objAxWSpell) == SPELL_CHECKER_CANCEL)
						{
							row.EndEdit();
							return SPELL_CHECKER_CANCEL;
						}
						mReportHeader.ReportHeaderTable.Rows[ii]["Customer"] = temp;

						temp = row["EquipmentLocation"].ToString();
						if (SpellCheck.CheckSpelling(ref temp, ref objAxWSpell) == SPELL_CHECKER_CANCEL)
						{
							row.EndEdit();
							return SPELL_CHECKER_CANCEL;
						}
						mReportHeader.ReportHeaderTable.Rows[ii]["EquipmentLocation"] = temp;

						temp = row["Instructions"].ToString();
						if (SpellCheck.CheckSpelling(ref temp, ref objAxWSpell) == SPELL_CHECKER_CANCEL)
						{
							row.EndEdit();
							return SPELL_CHECKER_CANCEL;
						}
						mReportHeader.ReportHeaderTable.Rows[ii]["Instructions"] = temp;

						row.EndEdit();
					}
				}
			}
			catch(System.Exception ex)
			{
                // A failure is logged, and the method then returns 0, the same as a completed
                // check.
                ExceptionWriter.WriteToDBLog((int) Module.UserInterface, (int) Module.ReportHeader, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message);
			}
			finally
			{
				// Runs on cancel and on error as well, clearing the selection in the two long text
				// boxes.
				txtEquipLocation.Select(0,0);
				txtInstructions.Select(0,0);
			}
        
			// returnValue stays 0, so every path that does not return the cancel code ends here
			// with 0.
			return returnValue;
		}
		#endregion

		#region Control Events

		/// <summary>
		/// The helper receives the current text and the key event, and decides whether the key is
		/// accepted.
		/// </summary>
		private void txtSMU_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
		{
			string txt = txtSMU.Text;
			ValidationHelper.ValidateNumericKeyPress(ref txt, ref e, false);
		}

		/// <summary>
		/// Shared by every bound control, so a field that passed validation is committed to the row
		/// at once.
		/// </summary>
		private void ReportHeader_Validated(object sender, System.EventArgs e)
		{
			EndEdit();
		}

		private void txtSMU_Validating(object sender, System.ComponentModel.CancelEventArgs e)
		{
			// An empty SMU is accepted; non-numeric text such as "12a" shows the message and
			// cancels, keeping focus in the box.
			if (txtSMU.Text.Length > 0 && !ValidationHelper.IsNumeric(txtSMU.Text))
			{
				MsgBox.Show(ERR_MSG_VALIDNUM, MsgBoxButtons.OK);
				e.Cancel = true;
			}
		}

		/// <summary>
		/// Key filtering for the dealer code goes through the alphanumeric helper.
		/// </summary>
		private void txtDealerCode_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
		{
			string txt = txtDealerCode.Text;
			ValidationHelper.ValidateAlphaNumericKeyPress(ref txt, ref e);
		}

		private void txtWorkOrder_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
		{
			string txt = txtWorkOrder.Text;
			ValidationHelper.ValidateAlphaNumericKeyPress(ref txt, ref e);
		}

		private void txtWorkOrder_Validating(object sender, System.ComponentModel.CancelEventArgs e)
		{
			if (!ValidationHelper.IsAlphaNumeric(txtWorkOrder.Text))
			{
				MsgBox.Show(ERR_MSG_VALIDALPHANUM, MsgBoxButtons.OK);
				e.Cancel = true;
			}
		}

		/// <summary>
		/// Unlike the SMU check, empty text is not exempt here; whether it passes depends on
		/// IsAlphaNumeric.
		/// </summary>
		private void txtDealerCode_Validating(object sender, System.ComponentModel.CancelEventArgs e)
		{			if (!ValidationHelper.IsAlphaNumeric(txtDealerCode.Text))
			{
				MsgBox.Show(ERR_MSG_VALIDALPHANUM, MsgBoxButtons.OK);
				e.Cancel = true;
			}
		}

        /// <summary>
        /// Verifies the In date, Promised Date and Out Date are in the correct order when the
        /// In Date is changed
        /// </summary>
        /// <param name="sender">event sender</param>
        /// <param name="e">Event Arguements</param>
        private void dtpInDate_OnLeave(object sender, EventArgs e)
        {
            // Compares Value but copies Text; for example, with In on 10 Mar and Promise on 5 Mar,
            // Promise becomes 10 Mar, while an Out date of 12 Mar is left as it is. The check runs
            // only when focus leaves the In picker.
            if (dtpPromiseDate.Value < dtpInDate.Value)
            {
                dtpPromiseDate.Text = dtpInDate.Text;
            }
            
            if (dtpOutDate.Value < dtpInDate.Value)
            {
                dtpOutDate.Text = dtpInDate.Text;
            }
        }

        /// <summary>
        /// Checkbox Check change event handler
        /// </summary>
        /// <param name="sender">Event sender</param>
        /// <param name="e">Event arguments</param>
        private void checkBoxInDate_CheckedChanged(object sender, EventArgs e)
        {
            // Only hides or shows the picker; its bound date stays in the row.
            ShowHideDateFields();
        }

        /// <summary>
        /// Checkbox Check change event handler for the Promised Date
        /// </summary>
        /// <param name="sender">Event sender</param>
        /// <param name="e">Event arguments</param>
        private void checkBoxPromiseDate_CheckedChanged(object sender, EventArgs e)
        {
            ShowHideDateFields();
        }

        /// <summary>
        /// Checkbox Check change event handler for the Out Date
        /// </summary>
        /// <param name="sender">Event sender</param>
        /// <param name="e">Event arguments</param>
        private void checkBoxOutDate_CheckedChanged(object sender, EventArgs e)
        {
            ShowHideDateFields();
        }

        /// <summary>
        /// Shows/Hides the In, Out and Promised Date fields depending on whether the user wants
        /// to see
        /// </summary>
        private void ShowHideDateFields()
        {
            // Each picker is visible exactly when its own check box is checked.
            dtpInDate.Visible = checkBoxInDate.Checked;
            dtpPromiseDate.Visible = checkBoxPromiseDate.Checked;
            dtpOutDate.Visible = checkBoxOutDate.Checked;
        }

        /// <summary>
        /// Textbox leave event handler for the Work Order field
        /// </summary>
        /// <param name="sender">Event sender</param>
        /// <param name="e">Event arguments</param>
        private void txtWorkOrder_Leave(object sender, EventArgs e)
        {
            // The property gets the trimmed text, while the bound WorkOrder column keeps the text
            // as typed; Leave fires before validation, so listeners hear of the value before
            // EndEdit commits it.
            WorkOrder = txtWorkOrder.Text.Trim();
        }

        /// <summary>
        /// Textbox leave event handler for the Employee Id Field
        /// </summary>
        /// <param name="sender">Event sender</param>
        /// <param name="e">Event arguments</param>
        private void txtEmployeeID_Leave(object sender, EventArgs e)
        {
            EmployeeId = txtEmployeeID.Text.Trim();
        }

        /// <summary>
        /// Textbox leave event handler for the Customer Field
        /// </summary>
        /// <param name="sender">Event sender</param>
        /// <param name="e">Event arguments</param>
        private void txtCustomer_Leave(object sender, EventArgs e)
        {
            Customer = txtCustomer.Text.Trim();
        }

        /// <summary>
        /// Textbox leave event handler for the Serial Number Field
        /// </summary>
        /// <param name="sender">Event sender</param>
        /// <param name="e">Event arguments</param>
        private void txtSerialNumber_Leave(object sender, EventArgs e)
        {
            Serialnumber = txtSerialNumber.Text.Trim();
        }

        /// <summary>
        /// Datetimepicker closeup eventhandler for the Service Date Field
        /// </summary>
        /// <param name="sender">Event sender</param>
        /// <param name="e">Event arguments</param>
        private void dtpServiceDate_CloseUp(object sender, EventArgs e)
        {
            // CloseUp fires only when the drop-down calendar closes, so a date typed directly into
            // the picker does not update Servicedate.
            Servicedate = dtpServiceDate.Text;
        }
		#endregion

        /// <summary>
        /// Fills empty serial number, model and work order fields of the header with the given values
        /// </summary>
        /// <param name="serialNumber">The J1939 Serial Number</param>
        /// <param name="model">J1939 Model/Product ID</param>
        /// <param name="workOrder">Work Order of the report</param>
        public void ReceiveNewHeaderInfoFromSIS(string serialNumber, string model, string workOrder)
        {
            // Commits on-screen edits first, so the emptiness tests below see what the user typed.
            this.BindingContext[mReportHeader.ReportHeaderTable].EndCurrentEdit();
            
            var dataTable = mReportHeader.ReportHeaderTable;
            
            try
            {
                foreach (DataRow dataRow in dataTable.Rows)
                {
                    // Only columns that are blank after trimming are filled; for example, a
                    // SerialNumber of "  " is replaced by the trimmed argument, while a Model of
                    // "D6" is kept.
                    if (dataRow.RowState != DataRowState.Deleted)
                    {
                        dataRow.BeginEdit();
                        // Serial Number
                        if (dataRow["SerialNumber"].ToString().Trim().Length == 0)
                        {
                            // A null argument makes Trim throw; the exception is caught below, and
                            // rows already filled keep their new values.
                            dataRow["SerialNumber"] = serialNumber.Trim();
                        }

                        // Model / Product Id
                        if (dataRow["Model"].ToString().Trim().Length == 0)
                        {
                            dataRow["Model"] = model.Trim();
                        }

                        // Work Order
                        if (dataRow["WorkOrder"].ToString().Trim().Length == 0)
                        {
                            dataRow["WorkOrder"] = workOrder.Trim();
                        }
                        dataRow.EndEdit();
                    }
                }
            }
            catch (Exception ex)
            {
                // Errors are logged and not rethrown, so the caller gets no sign of failure.
                ExceptionWriter.WriteToDBLog((int)Module.UserInterface, (int)Module.ReportHeader, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message);
            }
        }
    }
}
