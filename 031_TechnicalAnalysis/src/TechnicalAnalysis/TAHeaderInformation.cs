/*
 * A Windows Forms user control that shows the header fields of one inspection above an embedded
 * inspection navigation control, and also opens and saves inspection and template XML files. Each
 * field's change handler copies its value into the static TAHeader fields. File naming, saving and
 * reporting then read those fields instead of the controls. Opening a file works the other way: it
 * assigns control texts and selections, and those same handlers refill TAHeader. Saving combines
 * TAHeader with the inspection, system and test tables of the shared TACommon.dsTA dataset. The
 * static flags blnIsDirtyFlag and blnIsRefreshed and the static strLastSavePath are shared by
 * every instance, and Save, Save As and the service report all pass through CanSave first.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using System.Diagnostics;
using System.IO;
using System.Data;
using System.Reflection;
using System.Xml;

namespace TechnicalAnalysis
{
    /// <summary>
    /// Summary description for header_control.
    /// </summary>
    [System.Runtime.InteropServices.Guid("0A6D0889-EAEA-4340-BB4A-DA66FF9E3F79")]
    public class TAHeaderInformation : System.Windows.Forms.UserControl
    {
        #region Variables

        // Necessary user "global" arguments.
        public static bool blnIsDirtyFlag = false;
        /// <summary>
        /// Static like blnIsDirtyFlag, so every instance shares it. SaveFile, SaveTemplateFile and
        /// PopulateDataFileOpen clear it. When it is true, SaveTAFile drops strCurrentFilename, so
        /// the next save asks for a file name again.
        /// </summary>
        public static bool blnIsRefreshed = false;
        /// <summary>
        /// Static table that GetHeaderInfo rebuilds from scratch on each call. The previous table
        /// is replaced, not cleared, so a reference held by a caller keeps the old row.
        /// </summary>
        public static DataTable dtHeader;
        public int intSessionCount;
        /// <summary>
        /// Static path of the last file written or opened. Both save methods set it just before
        /// writing, and PopulateDataFileOpen sets it after a load.
        /// </summary>
        public static string strLastSavePath = "";
        /// <summary>
        /// Load sets this to true just before selecting the first manufacturer. That selection then
        /// skips the serial-number checks in cboManufacturer_SelectedValueChanged, which resets the
        /// flag to false at its end.
        /// </summary>
        public bool bActivate;
        /// <summary>
        /// Path of the file this control is working on. When it is null or empty, SaveTAFile shows
        /// a save dialog. OpenFile uses it to preselect the open dialog. Cancelling either save
        /// dialog sets it to empty.
        /// </summary>
        string strCurrentFilename;
        /// <summary>
        /// Recomputed from IsTemplate on every SaveTAFile call. While it is true, each plain save
        /// shows the save dialog instead of overwriting the current file.
        /// </summary>
        bool bIsTemplate;
        #endregion

        #region PublicVariableDefinition

        /// <summary>
        /// False only while the date picker's calendar is dropped down, and true again when it
        /// closes. This file only writes it.
        /// </summary>
        public bool blnAllowLeave = true;

        /// <summary>
        /// Load fills this list with three bullet images read from the images folder.
        /// </summary>
        private System.Windows.Forms.ImageList imlHeaderImages = new ImageList();
        private System.Windows.Forms.GroupBox grpHeader;
        private System.Windows.Forms.TextBox txtSpecifyOther;
        private System.Windows.Forms.ComboBox cboManufacturer;
        private System.Windows.Forms.Label lblSMU;
        private System.Windows.Forms.TextBox txtSerialNo;
        private System.Windows.Forms.TextBox txtInspector;
        private System.Windows.Forms.TextBox txtTemperature;
        private System.Windows.Forms.ComboBox cboUnits;
        private System.Windows.Forms.TextBox txtModel;
        private System.Windows.Forms.TextBox txtWorkOrder;
        public System.Windows.Forms.DateTimePicker dtpTime;
        private System.Windows.Forms.TextBox txtDealer;
        private System.Windows.Forms.TextBox txtCustomer;
        public System.Windows.Forms.DateTimePicker dtpDate;
        private System.Windows.Forms.TextBox txtSMU;
        private System.Windows.Forms.ComboBox cboSMU;
        private System.Windows.Forms.Label lblSpecifyOther;
        private System.Windows.Forms.Label lblManufacturer;
        private System.Windows.Forms.Panel pnlDivide;
        private System.Windows.Forms.Label lblDate;
        private System.Windows.Forms.Label lblSerialNo;
        private System.Windows.Forms.Label lblModel;
        private System.Windows.Forms.Label lblDealer;
        private System.Windows.Forms.Label lblInspector;
        private System.Windows.Forms.Label lblWorkOrder;
        private System.Windows.Forms.Label lblCustomer;
        private System.Windows.Forms.Label lblTemp;
        private System.Windows.Forms.Label lblTime;
        private System.Windows.Forms.Panel pnlHeader;
        /// <summary>
        /// Clickable title bar of the header panel. Its Tag holds either the expanded or the
        /// collapsed marker string, and lnkLabelHeader_LinkClicked toggles it.
        /// </summary>
        private HeaderLinkLabel lnkLabelHeader;
        /// <summary>
        /// Embedded navigation control, docked to fill the space below the header panel.
        /// Validation, product-family checks and file loading in this class call into it.
        /// </summary>
        private TAInspectionNavigationUI TANavigationInspection;
        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.Container components;

        #endregion

        #region DataAcessHandles
        /// <summary>
        /// Supplies the localized captions for labels and dialogs, and shows the message boxes used
        /// for validation errors.
        /// </summary>
        private TALanguage oTALanguage = new TALanguage();

        /// <summary>
        /// Used only by CompareProdutFamilyForSNP, to look up a product family from a
        /// three-character serial-number prefix.
        /// </summary>
        Bellatec.TA.BusinessLayer.InspectionManager inspectionManager = new Bellatec.TA.BusinessLayer.InspectionManager();
       
        #endregion

        #region HeaderInformationDefaultConstructors

        /// <summary>
        /// Only builds the controls. Field values, images, default selections and captions are
        /// applied later, in the Load handler.
        /// </summary>
        public TAHeaderInformation()
        {
            // This call is required by the Windows.Forms Designer.
            InitializeComponent();
        }

        #endregion

        #region HeaderInformationDispose

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose( bool disposing )
        {
            // Designer components are released only on an explicit Dispose. On the finalizer path
            // (disposing false), managed objects are left alone.
            if( disposing )
            {
                if(components != null)
                {
                    components.Dispose();
                }
            }
            // The base control is disposed on both paths, which also disposes the child controls.
            base.Dispose( disposing );
        }

        #endregion

        #region HeaderInformationComponentDesigner
        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.grpHeader = new System.Windows.Forms.GroupBox();
            this.txtSpecifyOther = new System.Windows.Forms.TextBox();
            this.cboManufacturer = new System.Windows.Forms.ComboBox();
            this.lblSMU = new System.Windows.Forms.Label();
            this.txtSerialNo = new System.Windows.Forms.TextBox();
            this.txtInspector = new System.Windows.Forms.TextBox();
            this.txtTemperature = new System.Windows.Forms.TextBox();
            this.cboUnits = new System.Windows.Forms.ComboBox();
            this.txtModel = new System.Windows.Forms.TextBox();
            this.txtWorkOrder = new System.Windows.Forms.TextBox();
            this.dtpTime = new System.Windows.Forms.DateTimePicker();
            this.txtDealer = new System.Windows.Forms.TextBox();
            this.txtCustomer = new System.Windows.Forms.TextBox();
            this.dtpDate = new System.Windows.Forms.DateTimePicker();
            this.txtSMU = new System.Windows.Forms.TextBox();
            this.cboSMU = new System.Windows.Forms.ComboBox();
            this.lblSpecifyOther = new System.Windows.Forms.Label();
            this.lblManufacturer = new System.Windows.Forms.Label();
            this.pnlDivide = new System.Windows.Forms.Panel();
            this.lblDate = new System.Windows.Forms.Label();
            this.lblSerialNo = new System.Windows.Forms.Label();
            this.lblModel = new System.Windows.Forms.Label();
            this.lblDealer = new System.Windows.Forms.Label();
            this.lblInspector = new System.Windows.Forms.Label();
            this.lblWorkOrder = new System.Windows.Forms.Label();
            this.lblCustomer = new System.Windows.Forms.Label();
            this.lblTemp = new System.Windows.Forms.Label();
            this.lblTime = new System.Windows.Forms.Label();
            this.pnlHeader = new System.Windows.Forms.Panel();
            this.lnkLabelHeader = new TechnicalAnalysis.HeaderLinkLabel();
            this.TANavigationInspection = new TechnicalAnalysis.TAInspectionNavigationUI();
            this.grpHeader.SuspendLayout();
            this.pnlHeader.SuspendLayout();
            this.SuspendLayout();
            // 
            // grpHeader
            // 
            this.grpHeader.BackColor = System.Drawing.SystemColors.Control;
            this.grpHeader.Controls.Add(this.txtSpecifyOther);
            this.grpHeader.Controls.Add(this.cboManufacturer);
            this.grpHeader.Controls.Add(this.lblSMU);
            this.grpHeader.Controls.Add(this.txtSerialNo);
            this.grpHeader.Controls.Add(this.txtInspector);
            this.grpHeader.Controls.Add(this.txtTemperature);
            this.grpHeader.Controls.Add(this.cboUnits);
            this.grpHeader.Controls.Add(this.txtModel);
            this.grpHeader.Controls.Add(this.txtWorkOrder);
            this.grpHeader.Controls.Add(this.dtpTime);
            this.grpHeader.Controls.Add(this.txtDealer);
            this.grpHeader.Controls.Add(this.txtCustomer);
            this.grpHeader.Controls.Add(this.dtpDate);
            this.grpHeader.Controls.Add(this.txtSMU);
            this.grpHeader.Controls.Add(this.cboSMU);
            this.grpHeader.Controls.Add(this.lblSpecifyOther);
            this.grpHeader.Controls.Add(this.lblManufacturer);
            this.grpHeader.Controls.Add(this.pnlDivide);
            this.grpHeader.Controls.Add(this.lblDate);
            this.grpHeader.Controls.Add(this.lblSerialNo);
            this.grpHeader.Controls.Add(this.lblModel);
            this.grpHeader.Controls.Add(this.lblDealer);
            this.grpHeader.Controls.Add(this.lblInspector);
            this.grpHeader.Controls.Add(this.lblWorkOrder);
            this.grpHeader.Controls.Add(this.lblCustomer);
            this.grpHeader.Controls.Add(this.lblTemp);
            this.grpHeader.Controls.Add(this.lblTime);
            this.grpHeader.Dock = System.Windows.Forms.DockStyle.Top;
            this.grpHeader.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.grpHeader.Font = new System.Drawing.Font("Arial", 10F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
            this.grpHeader.ForeColor = System.Drawing.SystemColors.ControlText;
            this.grpHeader.Location = new System.Drawing.Point(0, 26);
            this.grpHeader.Name = "grpHeader";
            this.grpHeader.Size = new System.Drawing.Size(760, 142);
            this.grpHeader.TabIndex = 0;
            this.grpHeader.TabStop = false;
            // 
            // txtSpecifyOther
            // 
            this.txtSpecifyOther.BackColor = System.Drawing.SystemColors.Window;
            this.txtSpecifyOther.ForeColor = System.Drawing.SystemColors.WindowText;
            this.txtSpecifyOther.Location = new System.Drawing.Point(388, 100);
            this.txtSpecifyOther.Name = "txtSpecifyOther";
            this.txtSpecifyOther.Size = new System.Drawing.Size(127, 23);
            this.txtSpecifyOther.TabIndex = 12;
            this.txtSpecifyOther.TextChanged += new System.EventHandler(this.txtSpecifyOther_TextChanged);
            // 
            // cboManufacturer
            // 
            this.cboManufacturer.BackColor = System.Drawing.SystemColors.Window;
            this.cboManufacturer.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboManufacturer.ForeColor = System.Drawing.SystemColors.WindowText;
            this.cboManufacturer.Items.AddRange(new object[] {
                                                                 "Bellatec Inc.",
                                                                 "Others"});
            this.cboManufacturer.Location = new System.Drawing.Point(149, 100);
            this.cboManufacturer.Name = "cboManufacturer";
            this.cboManufacturer.Size = new System.Drawing.Size(111, 24);
            this.cboManufacturer.TabIndex = 11;
            this.cboManufacturer.SelectedIndexChanged += new System.EventHandler(this.cboManufacturer_SelectedIndexChanged);
            this.cboManufacturer.SelectedValueChanged += new System.EventHandler(this.cboManufacturer_SelectedValueChanged);
            // 
            // lblSMU
            // 
            this.lblSMU.BackColor = System.Drawing.SystemColors.Control;
            this.lblSMU.Font = new System.Drawing.Font("Arial", 9F);
            this.lblSMU.ForeColor = System.Drawing.SystemColors.ControlText;
            this.lblSMU.Location = new System.Drawing.Point(519, 103);
            this.lblSMU.Name = "lblSMU";
            this.lblSMU.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.lblSMU.Size = new System.Drawing.Size(50, 18);
            this.lblSMU.TabIndex = 0;
            this.lblSMU.Text = "SMU";
            this.lblSMU.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // txtSerialNo
            // 
            this.txtSerialNo.BackColor = System.Drawing.SystemColors.Window;
            this.txtSerialNo.Font = new System.Drawing.Font("Arial", 9F);
            this.txtSerialNo.ForeColor = System.Drawing.SystemColors.WindowText;
            this.txtSerialNo.Location = new System.Drawing.Point(149, 12);
            this.txtSerialNo.MaxLength = 20;
            this.txtSerialNo.Name = "txtSerialNo";
            this.txtSerialNo.Size = new System.Drawing.Size(111, 21);
            this.txtSerialNo.TabIndex = 1;
            this.txtSerialNo.Leave += new System.EventHandler(this.txtSerialNo_Leave);
            this.txtSerialNo.TextChanged += new System.EventHandler(this.txtSerialNo_TextChanged);
            // 
            // txtInspector
            // 
            this.txtInspector.BackColor = System.Drawing.SystemColors.Window;
            this.txtInspector.Font = new System.Drawing.Font("Arial", 9F);
            this.txtInspector.ForeColor = System.Drawing.SystemColors.WindowText;
            this.txtInspector.Location = new System.Drawing.Point(388, 12);
            this.txtInspector.Name = "txtInspector";
            this.txtInspector.Size = new System.Drawing.Size(127, 21);
            this.txtInspector.TabIndex = 2;
            this.txtInspector.TextChanged += new System.EventHandler(this.txtInspector_TextChanged);
            // 
            // txtTemperature
            // 
            this.txtTemperature.BackColor = System.Drawing.SystemColors.Window;
            this.txtTemperature.Font = new System.Drawing.Font("Arial", 9F);
            this.txtTemperature.ForeColor = System.Drawing.SystemColors.WindowText;
            this.txtTemperature.Location = new System.Drawing.Point(620, 12);
            this.txtTemperature.MaxLength = 6;
            this.txtTemperature.Name = "txtTemperature";
            this.txtTemperature.Size = new System.Drawing.Size(61, 21);
            this.txtTemperature.TabIndex = 3;
            this.txtTemperature.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txtTemp_KeyPress);
            this.txtTemperature.TextChanged += new System.EventHandler(this.txtTemp_TextChanged);
            // 
            // cboUnits
            // 
            this.cboUnits.BackColor = System.Drawing.SystemColors.Window;
            this.cboUnits.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboUnits.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
            this.cboUnits.ForeColor = System.Drawing.SystemColors.WindowText;
            this.cboUnits.ItemHeight = 15;
            this.cboUnits.Items.AddRange(new object[] {
                                                          "C",
                                                          "F"});
            this.cboUnits.Location = new System.Drawing.Point(684, 11);
            this.cboUnits.Name = "cboUnits";
            this.cboUnits.Size = new System.Drawing.Size(37, 23);
            this.cboUnits.TabIndex = 4;
            this.cboUnits.SelectedIndexChanged += new System.EventHandler(this.cboUnits_SelectedIndexChanged);
            // 
            // txtModel
            // 
            this.txtModel.BackColor = System.Drawing.SystemColors.Window;
            this.txtModel.Font = new System.Drawing.Font("Arial", 9F);
            this.txtModel.ForeColor = System.Drawing.SystemColors.WindowText;
            this.txtModel.Location = new System.Drawing.Point(149, 40);
            this.txtModel.Name = "txtModel";
            this.txtModel.Size = new System.Drawing.Size(111, 21);
            this.txtModel.TabIndex = 5;
            this.txtModel.TextChanged += new System.EventHandler(this.txtModel_TextChanged);
            // 
            // txtWorkOrder
            // 
            this.txtWorkOrder.BackColor = System.Drawing.SystemColors.Window;
            this.txtWorkOrder.Font = new System.Drawing.Font("Arial", 10F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
            this.txtWorkOrder.ForeColor = System.Drawing.SystemColors.WindowText;
            this.txtWorkOrder.Location = new System.Drawing.Point(388, 40);
            this.txtWorkOrder.Name = "txtWorkOrder";
            this.txtWorkOrder.Size = new System.Drawing.Size(127, 23);
            this.txtWorkOrder.TabIndex = 6;
            this.txtWorkOrder.TextChanged += new System.EventHandler(this.txtWorkOrder_TextChanged);
            // 
            // dtpTime
            // 
            this.dtpTime.CalendarMonthBackground = System.Drawing.SystemColors.Control;
            this.dtpTime.Font = new System.Drawing.Font("Arial", 9F);
            this.dtpTime.Format = System.Windows.Forms.DateTimePickerFormat.Time;
            this.dtpTime.Location = new System.Drawing.Point(620, 40);
            this.dtpTime.Name = "dtpTime";
            this.dtpTime.ShowUpDown = true;
            this.dtpTime.Size = new System.Drawing.Size(101, 21);
            this.dtpTime.TabIndex = 7;
            this.dtpTime.Value = new System.DateTime(2008, 8, 6, 0, 0, 0, 0);
            this.dtpTime.ValueChanged += new System.EventHandler(this.dtpTime_ValueChanged);
            // 
            // txtDealer
            // 
            this.txtDealer.BackColor = System.Drawing.SystemColors.Window;
            this.txtDealer.Font = new System.Drawing.Font("Arial", 9F);
            this.txtDealer.ForeColor = System.Drawing.SystemColors.WindowText;
            this.txtDealer.Location = new System.Drawing.Point(149, 70);
            this.txtDealer.Name = "txtDealer";
            this.txtDealer.Size = new System.Drawing.Size(111, 21);
            this.txtDealer.TabIndex = 8;
            this.txtDealer.Leave += new System.EventHandler(this.txtDealer_Leave);
            this.txtDealer.TextChanged += new System.EventHandler(this.txtDealer_TextChanged);
            // 
            // txtCustomer
            // 
            this.txtCustomer.BackColor = System.Drawing.SystemColors.Window;
            this.txtCustomer.Font = new System.Drawing.Font("Arial", 9F);
            this.txtCustomer.ForeColor = System.Drawing.SystemColors.WindowText;
            this.txtCustomer.Location = new System.Drawing.Point(388, 70);
            this.txtCustomer.Name = "txtCustomer";
            this.txtCustomer.Size = new System.Drawing.Size(127, 21);
            this.txtCustomer.TabIndex = 9;
            this.txtCustomer.TextChanged += new System.EventHandler(this.txtCustomer_TextChanged);
            // 
            // dtpDate
            // 
            this.dtpDate.CalendarMonthBackground = System.Drawing.SystemColors.Control;
            this.dtpDate.Font = new System.Drawing.Font("Arial", 9F);
            this.dtpDate.Format = System.Windows.Forms.DateTimePickerFormat.Short;
            this.dtpDate.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.dtpDate.Location = new System.Drawing.Point(620, 70);
            this.dtpDate.Name = "dtpDate";
            this.dtpDate.Size = new System.Drawing.Size(101, 21);
            this.dtpDate.TabIndex = 10;
            this.dtpDate.Value = new System.DateTime(2008, 8, 6, 0, 0, 0, 0);
            this.dtpDate.ValueChanged += new System.EventHandler(this.dtpDate_ValueChanged);
            this.dtpDate.DropDown += new System.EventHandler(this.dtpDate_DropDown);
            this.dtpDate.CloseUp += new System.EventHandler(this.dtpDate_CloseUp);
            // 
            // txtSMU
            // 
            this.txtSMU.BackColor = System.Drawing.SystemColors.Window;
            this.txtSMU.Font = new System.Drawing.Font("Arial", 9F);
            this.txtSMU.ForeColor = System.Drawing.SystemColors.WindowText;
            this.txtSMU.Location = new System.Drawing.Point(573, 101);
            this.txtSMU.MaxLength = 8;
            this.txtSMU.Name = "txtSMU";
            this.txtSMU.Size = new System.Drawing.Size(64, 21);
            this.txtSMU.TabIndex = 13;
            this.txtSMU.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txtSMU_KeyPress);
            this.txtSMU.TextChanged += new System.EventHandler(this.txtSMU_TextChanged);
            // 
            // cboSMU
            // 
            this.cboSMU.BackColor = System.Drawing.SystemColors.Window;
            this.cboSMU.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboSMU.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
            this.cboSMU.ForeColor = System.Drawing.SystemColors.WindowText;
            this.cboSMU.ItemHeight = 15;
            this.cboSMU.Items.AddRange(new object[] {
                                                        "Hours",
                                                        "Kilometers",
                                                        "Miles"});
            this.cboSMU.Location = new System.Drawing.Point(639, 100);
            this.cboSMU.Name = "cboSMU";
            this.cboSMU.Size = new System.Drawing.Size(82, 23);
            this.cboSMU.TabIndex = 14;
            this.cboSMU.Leave += new System.EventHandler(this.cboSMU_Leave);
            this.cboSMU.SelectedIndexChanged += new System.EventHandler(this.cboSMU_SelectedIndexChanged);
            // 
            // lblSpecifyOther
            // 
            this.lblSpecifyOther.BackColor = System.Drawing.SystemColors.Control;
            this.lblSpecifyOther.Font = new System.Drawing.Font("Arial", 9F);
            this.lblSpecifyOther.ForeColor = System.Drawing.SystemColors.ControlText;
            this.lblSpecifyOther.Location = new System.Drawing.Point(278, 102);
            this.lblSpecifyOther.Name = "lblSpecifyOther";
            this.lblSpecifyOther.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.lblSpecifyOther.Size = new System.Drawing.Size(107, 18);
            this.lblSpecifyOther.TabIndex = 0;
            this.lblSpecifyOther.Text = "Specify";
            this.lblSpecifyOther.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // lblManufacturer
            // 
            this.lblManufacturer.BackColor = System.Drawing.SystemColors.Control;
            this.lblManufacturer.Font = new System.Drawing.Font("Arial", 9F);
            this.lblManufacturer.ForeColor = System.Drawing.SystemColors.ControlText;
            this.lblManufacturer.Location = new System.Drawing.Point(8, 105);
            this.lblManufacturer.Name = "lblManufacturer";
            this.lblManufacturer.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.lblManufacturer.Size = new System.Drawing.Size(137, 17);
            this.lblManufacturer.TabIndex = 0;
            this.lblManufacturer.Text = "Manufacturer";
            this.lblManufacturer.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // pnlDivide
            // 
            this.pnlDivide.BackColor = System.Drawing.Color.Beige;
            this.pnlDivide.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.pnlDivide.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.pnlDivide.Font = new System.Drawing.Font("Arial", 10F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
            this.pnlDivide.ForeColor = System.Drawing.Color.Black;
            this.pnlDivide.Location = new System.Drawing.Point(3, 131);
            this.pnlDivide.Name = "pnlDivide";
            this.pnlDivide.Size = new System.Drawing.Size(754, 8);
            this.pnlDivide.TabIndex = 18;
            // 
            // lblDate
            // 
            this.lblDate.BackColor = System.Drawing.SystemColors.Control;
            this.lblDate.Font = new System.Drawing.Font("Arial", 9F);
            this.lblDate.ForeColor = System.Drawing.SystemColors.ControlText;
            this.lblDate.Location = new System.Drawing.Point(536, 74);
            this.lblDate.Name = "lblDate";
            this.lblDate.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.lblDate.Size = new System.Drawing.Size(80, 17);
            this.lblDate.TabIndex = 0;
            this.lblDate.Text = "Date";
            this.lblDate.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // lblSerialNo
            // 
            this.lblSerialNo.BackColor = System.Drawing.SystemColors.Control;
            this.lblSerialNo.Font = new System.Drawing.Font("Arial", 9F);
            this.lblSerialNo.ForeColor = System.Drawing.SystemColors.ControlText;
            this.lblSerialNo.Location = new System.Drawing.Point(11, 13);
            this.lblSerialNo.Name = "lblSerialNo";
            this.lblSerialNo.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.lblSerialNo.Size = new System.Drawing.Size(134, 17);
            this.lblSerialNo.TabIndex = 0;
            this.lblSerialNo.Text = "Serial Number";
            this.lblSerialNo.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // lblModel
            // 
            this.lblModel.BackColor = System.Drawing.SystemColors.Control;
            this.lblModel.Font = new System.Drawing.Font("Arial", 9F);
            this.lblModel.ForeColor = System.Drawing.SystemColors.ControlText;
            this.lblModel.Location = new System.Drawing.Point(8, 43);
            this.lblModel.Name = "lblModel";
            this.lblModel.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.lblModel.Size = new System.Drawing.Size(137, 17);
            this.lblModel.TabIndex = 0;
            this.lblModel.Text = "Model";
            this.lblModel.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // lblDealer
            // 
            this.lblDealer.BackColor = System.Drawing.SystemColors.Control;
            this.lblDealer.Font = new System.Drawing.Font("Arial", 9F);
            this.lblDealer.ForeColor = System.Drawing.SystemColors.ControlText;
            this.lblDealer.Location = new System.Drawing.Point(8, 74);
            this.lblDealer.Name = "lblDealer";
            this.lblDealer.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.lblDealer.Size = new System.Drawing.Size(137, 17);
            this.lblDealer.TabIndex = 0;
            this.lblDealer.Text = "Dealer Code";
            this.lblDealer.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // lblInspector
            // 
            this.lblInspector.BackColor = System.Drawing.SystemColors.Control;
            this.lblInspector.Font = new System.Drawing.Font("Arial", 9F);
            this.lblInspector.ForeColor = System.Drawing.SystemColors.ControlText;
            this.lblInspector.Location = new System.Drawing.Point(285, 14);
            this.lblInspector.Name = "lblInspector";
            this.lblInspector.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.lblInspector.Size = new System.Drawing.Size(100, 23);
            this.lblInspector.TabIndex = 0;
            this.lblInspector.Text = "Inspector";
            this.lblInspector.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // lblWorkOrder
            // 
            this.lblWorkOrder.BackColor = System.Drawing.SystemColors.Control;
            this.lblWorkOrder.Font = new System.Drawing.Font("Arial", 9F);
            this.lblWorkOrder.ForeColor = System.Drawing.SystemColors.ControlText;
            this.lblWorkOrder.Location = new System.Drawing.Point(278, 44);
            this.lblWorkOrder.Name = "lblWorkOrder";
            this.lblWorkOrder.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.lblWorkOrder.Size = new System.Drawing.Size(107, 18);
            this.lblWorkOrder.TabIndex = 0;
            this.lblWorkOrder.Text = "Work Order";
            this.lblWorkOrder.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // lblCustomer
            // 
            this.lblCustomer.BackColor = System.Drawing.SystemColors.Control;
            this.lblCustomer.Font = new System.Drawing.Font("Arial", 9F);
            this.lblCustomer.ForeColor = System.Drawing.SystemColors.ControlText;
            this.lblCustomer.Location = new System.Drawing.Point(278, 73);
            this.lblCustomer.Name = "lblCustomer";
            this.lblCustomer.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.lblCustomer.Size = new System.Drawing.Size(107, 18);
            this.lblCustomer.TabIndex = 0;
            this.lblCustomer.Text = "Customer";
            this.lblCustomer.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // lblTemp
            // 
            this.lblTemp.BackColor = System.Drawing.SystemColors.Control;
            this.lblTemp.Font = new System.Drawing.Font("Arial", 9F);
            this.lblTemp.ForeColor = System.Drawing.SystemColors.ControlText;
            this.lblTemp.Location = new System.Drawing.Point(536, 14);
            this.lblTemp.Name = "lblTemp";
            this.lblTemp.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.lblTemp.Size = new System.Drawing.Size(80, 17);
            this.lblTemp.TabIndex = 0;
            this.lblTemp.Text = "Temperature";
            this.lblTemp.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // lblTime
            // 
            this.lblTime.BackColor = System.Drawing.SystemColors.Control;
            this.lblTime.Font = new System.Drawing.Font("Arial", 9F);
            this.lblTime.ForeColor = System.Drawing.SystemColors.ControlText;
            this.lblTime.Location = new System.Drawing.Point(536, 44);
            this.lblTime.Name = "lblTime";
            this.lblTime.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.lblTime.Size = new System.Drawing.Size(80, 17);
            this.lblTime.TabIndex = 0;
            this.lblTime.Text = "Time";
            this.lblTime.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // pnlHeader
            // 
            this.pnlHeader.BackColor = System.Drawing.Color.White;
            this.pnlHeader.Controls.Add(this.grpHeader);
            this.pnlHeader.Controls.Add(this.lnkLabelHeader);
            this.pnlHeader.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlHeader.Location = new System.Drawing.Point(0, 0);
            this.pnlHeader.Name = "pnlHeader";
            this.pnlHeader.Size = new System.Drawing.Size(760, 176);
            this.pnlHeader.TabIndex = 25;
            // 
            // lnkLabelHeader
            // 
            this.lnkLabelHeader.ActiveLinkColor = System.Drawing.SystemColors.ControlText;
            this.lnkLabelHeader.BackColor = System.Drawing.SystemColors.Control;
            this.lnkLabelHeader.DisabledLinkColor = System.Drawing.SystemColors.ControlText;
            this.lnkLabelHeader.Dock = System.Windows.Forms.DockStyle.Top;
            this.lnkLabelHeader.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
            this.lnkLabelHeader.ForeColor = System.Drawing.SystemColors.ControlText;
            this.lnkLabelHeader.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.lnkLabelHeader.LinkBehavior = System.Windows.Forms.LinkBehavior.NeverUnderline;
            this.lnkLabelHeader.LinkColor = System.Drawing.SystemColors.ControlText;
            this.lnkLabelHeader.Location = new System.Drawing.Point(0, 0);
            this.lnkLabelHeader.Name = "lnkLabelHeader";
            this.lnkLabelHeader.Size = new System.Drawing.Size(760, 26);
            this.lnkLabelHeader.TabIndex = 1;
            this.lnkLabelHeader.Tag = "Expanded";
            this.lnkLabelHeader.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.lnkLabelHeader.VisitedLinkColor = System.Drawing.SystemColors.ControlText;
            this.lnkLabelHeader.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.lnkLabelHeader_LinkClicked);
            // 
            // TANavigationInspection
            // 
            this.TANavigationInspection.BackColor = System.Drawing.Color.Beige;
            this.TANavigationInspection.Dock = System.Windows.Forms.DockStyle.Fill;
            this.TANavigationInspection.Location = new System.Drawing.Point(0, 176);
            this.TANavigationInspection.Name = "TANavigationInspection";
            this.TANavigationInspection.Size = new System.Drawing.Size(760, 347);
            this.TANavigationInspection.TabIndex = 2;
            // 
            // TAHeaderInformation
            // 
            this.BackColor = System.Drawing.Color.White;
            this.Controls.Add(this.TANavigationInspection);
            this.Controls.Add(this.pnlHeader);
            this.Name = "TAHeaderInformation";
            this.Size = new System.Drawing.Size(760, 523);
            this.Load += new System.EventHandler(this.TAHeaderInformation_Load);
            this.grpHeader.ResumeLayout(false);
            this.grpHeader.PerformLayout();
            this.pnlHeader.ResumeLayout(false);
            this.ResumeLayout(false);

        }
        #endregion

        #region TA_GenerateReport

        /// <summary>
        /// Shows the report named by strReportName only when a serial number is set and the
        /// navigation control reports usable product-family data. Otherwise it shows the matching
        /// message. Exceptions are logged but not shown to the user.
        /// </summary>
        public void LoadReport(string strReportName, string ReportType)
        {
            try
            {
                // Tests TAHeader, not the text box. txtSerialNo_TextChanged stores an empty string
                // for blank or whitespace-only text, so this test also rejects a serial number
                // made only of spaces.
                if (TAHeader.strSerialNo != "".ToString())
                {
                    TANavigationInspection.CheckProductFamilyComboStatus();
                    // The report opens only when blnCheckComboData is true right after the check
                    // call above. Otherwise the user is asked to select a product family.
                    if (TANavigationInspection.blnCheckComboData == true)
                    {
                        // The report form is created with this control's current width and height.
                        frmReportDet oForm = new frmReportDet(this.Width, this.Height);
                        // Shows the wait cursor while the report is generated. The finally block
                        // restores the default cursor even if generation or the dialog throws.
                        Cursor.Current = Cursors.WaitCursor;
                        oForm.GenerateReport(strReportName, ReportType);
                        oForm.ShowDialog();
                    }
                    else
                        oTALanguage.ShowMessage(TACommonLangString.strMsgRptSelectPF);
                }
                else
                {
                    // With no serial number, the user is told to enter one and focus is moved to
                    // the serial box so it can be typed straight away.
                    oTALanguage.ShowMessage(TACommonLangString.strMsgRptEnterSN);
                   
                    SetFocusToSerialNumber();
                }

            }
            catch (Exception ex)
            {
                // Errors are only logged. The finally block still resets the cursor.
                ExceptionWriter.WriteToLog(2001, 3005, MethodBase.GetCurrentMethod().Name, ex.Message);
            }
                finally
            {
                Cursor.Current = Cursors.Default;
            }
        }

        #endregion

        #region GenerateServiceReport
         /// <summary>
         /// Builds a hand-off file for the service report program and opens it. The order is:
         /// installation check, CanSave, a modal dialog, the same serial and product-family checks
         /// as LoadReport, then writing a temporary file and opening it.
         /// </summary>
         public void LoadServiceReport()
        {
            try
            {
                // Checked first, so a missing installation stops the method before any validation
                // message or dialog appears.
                if (!TACommon.ServiceReportIsInstalled())
                {
                    oTALanguage.ShowMessage(TACommonLangString.strMsgFailSRPath);
                    return;
                }
                // CanSave already shows its own message and sets focus, so failing here just
                // returns.
                if (!CanSave()) return;
                
                // The dialog's result is read back through TACommon.strContentToServiceReport. If
                // that is empty afterwards, nothing more happens and no message is shown.
                frmSendToServiceReport oForm = new frmSendToServiceReport();
                oForm.ShowDialog();

                if (TACommon.strContentToServiceReport != "")
                {
                    // Repeats LoadReport's serial and product-family checks, but with the
                    // service-report wording for both messages.
                    if (TAHeader.strSerialNo != "".ToString())
                    {
                        TANavigationInspection.CheckProductFamilyComboStatus();
                        if (TANavigationInspection.blnCheckComboData == true)
                        {

                            // Starts as null so the inner catch can tell whether a temporary path
                            // was already built before deleting anything.
                            string strPathServiceReportTA = null;
                            try
                            {
                                // GetTempPath ends with a separator, so plain concatenation works
                                // and gives a path like <temp>\xkc2uq3p.1vz.ta-to-servicereport.
                                // OpenDocument opens it through the shell, so a program must be
                                // registered for that extension.
                                strPathServiceReportTA = Path.GetTempPath() + Path.GetRandomFileName() + ".ta-to-servicereport";

                                // A TAMain instance is created only to write the hand-off file.
                                TAMain oTAMain = new TAMain();

                                // The file is written first and then opened. If either step
                                // throws, the inner catch logs the error and removes the temporary
                                // file.
                                oTAMain.WriteServiceReport(strPathServiceReportTA);
                                TACommon.OpenDocument(strPathServiceReportTA);
                            }
                            catch (Exception ex)
                            {

                                ExceptionWriter.WriteToLog(2001, 3002, MethodBase.GetCurrentMethod().Name, ex.Message);
                                // A file is deleted only when a path was actually assigned. A
                                // failure inside Path.GetTempPath or GetRandomFileName leaves
                                // nothing to delete.
                                if (strPathServiceReportTA != null) TACommon.DeleteFile(strPathServiceReportTA);

                            }
                        }
                        else
                            oTALanguage.ShowMessage(TACommonLangString.strMsgSRSelectPF);
                    }
                    else
                    {
                        oTALanguage.ShowMessage(TACommonLangString.strMsgSREnterSN);
                        
                        SetFocusToSerialNumber();
                    }
                }
            }
            catch (Exception ex)
            {
                // Catches failures outside the file-writing block, such as in the installation
                // check, CanSave or the dialogs. They are logged under the same codes as the inner
                // catch.
                ExceptionWriter.WriteToLog(2001, 3002, MethodBase.GetCurrentMethod().Name, ex.Message);
            }
        }
        #endregion

        #region TA_ClearHeaderInformation
        /// <summary>
        /// The value goes to TAHeader first and then to the box. Assigning the trimmed text fires
        /// txtWorkOrder_TextChanged, which stores it again. For example, " WO1 " ends up as "WO1"
        /// in TAHeader. A null argument throws at the ToString call.
        /// </summary>
        public void SetWorkOrder(string strWorkOrder)
        {
            TAHeader.strWorkOrder = strWorkOrder.ToString();
            txtWorkOrder.Text = TAHeader.strWorkOrder.Trim();
        }
        #endregion

        #region TA_CompareSNProductFamily

        /// <summary>
        /// Returns true when both serial numbers resolve to the same product family. Only the first
        /// three characters of each are used. For example, "1LW00123" and "1LW00999" are both
        /// looked up as "1LW", so they give the same family string.
        /// </summary>
        public bool CompareProdutFamilyForSNP(string strPrevSerialNumber, string strSerialNumber)
        {
            bool blnEqual = false;

            string strProductFamilyLH = "";
           
            // A serial number shorter than three characters is looked up with an empty prefix
            // instead of being cut.
            strProductFamilyLH = inspectionManager.FetchProductFamilyForSerialNo((strSerialNumber.Length >= 3) ? strSerialNumber.Substring(0, 3) : "");

            string strProductFamilyRH = "";

            strProductFamilyRH = inspectionManager.FetchProductFamilyForSerialNo((strPrevSerialNumber.Length >= 3) ? strPrevSerialNumber.Substring(0, 3) : "");

            // The result is a plain string comparison of the two lookup results.
            if (strProductFamilyLH == strProductFamilyRH)
            {
                blnEqual = true;
            }
            return blnEqual;
        }
        #endregion

        #region TA_PopulateHeaderInformation
        /// <summary>
        /// inspection header information sets to headerControl
        /// </summary>
        public void PopulateHeaderInfo()
        {
            // Copies TAHeader into the controls. Each Text assignment fires that control's
            // TextChanged handler, which writes the value back to TAHeader. For example, a blank
            // model comes back as two spaces, and a blank serial number comes back as an empty
            // string.
            txtInspector.Text = TAHeader.strInspector.Trim();
            txtDealer.Text = TAHeader.strDealer.Trim();
            txtModel.Text = TAHeader.strModel.Trim();
            txtSerialNo.Text = TAHeader.strSerialNo.Trim();
            txtWorkOrder.Text = TAHeader.strWorkOrder.Trim();
            txtCustomer.Text = TAHeader.strCustomer.Trim();
            // When the stored temperature's string form is empty, the box is left empty. Otherwise
            // it shows that value converted with the current culture.
            txtTemperature.Text = TAHeader.decTemparature.ToString() == "" ? "" : Convert.ToString(TAHeader.decTemparature);
            cboUnits.Text = TAHeader.strTempOption;
            // Date and time come from the clock, not from TAHeader. The pickers' ValueChanged
            // handlers then write the clock values into TAHeader.dtInspectionDate and
            // dtInspectionTime.
            dtpDate.Value = System.DateTime.Today;
            dtpTime.Value = System.DateTime.Now;
            // Because the combo is a DropDownList, setting Text only selects a matching item. The
            // selection handlers then store the manufacturer and enable or disable the Specify
            // box.
            cboManufacturer.Text = TAHeader.strCboManufacturer;
            txtSpecifyOther.Text = TAHeader.strSpecifyOtherManufacturer.Trim();
            // The SMU value follows the same empty-or-convert rule as the temperature.
            txtSMU.Text = TAHeader.decSMU.ToString() == "" ? "" : Convert.ToString(TAHeader.decSMU);
            cboSMU.Text = TAHeader.strSMUOption;

        }
        #endregion

        /* File Handling Methods*/

        #region TA_XMLSaveFileOperation
        /// <summary>
        /// save the edited data to same xml file
        /// </summary>    
        public void SaveFile(string strXMLFilePath)
        {

            // Writes header values from TAHeader and every inspection, system and test row of
            // TACommon.dsTA to strXMLFilePath. Exceptions are logged and shown to the user, but the
            // caller gets no signal and blnIsDirtyFlag stays true.
            try
            {
                // All three tables are looked up by name in the shared dataset. The analysis table
                // must hold at least one row, because row 0 supplies the PD value below.
                DataTable dtCurrentHeader = TACommon.dsTA.Tables[TACommonDBString.strTblAnalysis];
                DataTable dtInspections = TACommon.dsTA.Tables[TACommonDBString.strTblInsp];
                DataTable dtColumns = TACommon.dsTA.Tables[TACommonDBString.strTblCols];

                XmlDocument xmlDoc = new XmlDocument();
                // The root element is built from the literal start tag, the session id and the end
                // tag. It is then parsed into the document, and a malformed result throws into the
                // catch.
                string strInitialData = TACommonXMLString.strXMLStartAlyTag + TAHeader.intSessionID + TACommonXMLString.strXMLEndAlyTag;

                xmlDoc.Load(new StringReader(strInitialData));

                // The PD element becomes the root's first child and takes its text from analysis
                // row 0.
                XmlElement ele_pd = xmlDoc.CreateElement(TACommonDBString.strFldPD);
                ele_pd.InnerText = dtCurrentHeader.Rows[0][TACommonDBString.strFldPD].ToString();
                xmlDoc.DocumentElement.AppendChild(ele_pd);
                // The header element becomes the root's second child. Later lines find it again by
                // position.
                XmlElement ele_header = xmlDoc.CreateElement(TACommonXMLString.strEleHeader);
                xmlDoc.DocumentElement.AppendChild(ele_header);

                XmlElement headerSN = xmlDoc.CreateElement(TACommonXMLString.strEleSN);
                XmlElement headerModel = xmlDoc.CreateElement(TACommonXMLString.strEleModel);
                XmlElement headerDlrCode = xmlDoc.CreateElement(TACommonXMLString.strEleDlrCode);
                XmlElement headerInspec = xmlDoc.CreateElement(TACommonXMLString.strEleInspector);
                XmlElement headerWO = xmlDoc.CreateElement(TACommonXMLString.strEleWO);
                XmlElement headerCust = xmlDoc.CreateElement(TACommonXMLString.strEleCust);
                XmlElement headerTemp = xmlDoc.CreateElement(TACommonXMLString.strEleTemp);
                XmlElement headerTempUnit = xmlDoc.CreateElement(TACommonXMLString.strEleTempUnit);
               
                XmlElement headerTime = xmlDoc.CreateElement(TACommonXMLString.strEleTime);
                // The format attribute records the current culture's long time pattern, which is
                // the layout used for the time text below. A reader can see how that text was
                // written.
                headerTime.SetAttribute(TACommonXMLString.strAttrFormat, System.Windows.Forms.Application.CurrentCulture.DateTimeFormat.LongTimePattern );

                XmlElement headerDate = xmlDoc.CreateElement(TACommonXMLString.strEleDate);
                // Same as above for the date element, using the short date pattern.
                headerDate.SetAttribute(TACommonXMLString.strAttrFormat, System.Windows.Forms.Application.CurrentCulture.DateTimeFormat.ShortDatePattern);

                XmlElement headerManufacturer = xmlDoc.CreateElement(TACommonXMLString.strEleManufacturer);
                XmlElement headerSpecifyOther = xmlDoc.CreateElement(TACommonXMLString.strEleSpecifyOther);
                XmlElement headerSMU = xmlDoc.CreateElement(TACommonXMLString.strEleSMU);
                XmlElement headerSMUOption = xmlDoc.CreateElement(TACommonXMLString.strEleSMUOptions);

                headerSN.InnerText = TAHeader.strSerialNo;
                headerModel.InnerText = TAHeader.strModel;
                headerDlrCode.InnerText = TAHeader.strDealer;
                headerInspec.InnerText = TAHeader.strInspector;
                headerWO.InnerText = TAHeader.strWorkOrder;
                headerCust.InnerText = TAHeader.strCustomer;
                // A null temperature produces an empty element. Any other value is converted with
                // the current culture, so the decimal separator depends on the machine that saves
                // the file.
                headerTemp.InnerText = TAHeader.decTemparature == null ? "" : Convert.ToString(TAHeader.decTemparature);
                headerTempUnit.InnerText = TAHeader.strTempOption;
                // Saving stamps the pickers with the current clock, so a saved file always carries
                // the save moment, not the time that was shown. The ValueChanged handlers copy
                // these values to TAHeader, and the next two lines set TAHeader directly as well.
                dtpDate.Value  = System.DateTime.Now;
                dtpTime.Value   = System.DateTime.Now;
                TAHeader.dtInspectionTime = dtpTime.Value;
                TAHeader.dtInspectionDate = dtpDate.Value;
                // Time and date are written as culture-formatted text. PopulateDataFileOpen later
                // parses them back with Convert.ToDateTime.
                headerTime.InnerText = TAHeader.dtInspectionTime.ToLongTimeString();
                headerDate.InnerText = TAHeader.dtInspectionDate.ToShortDateString();
                headerManufacturer.InnerText = TAHeader.strCboManufacturer.ToString();
                headerSpecifyOther.InnerText = TAHeader.strSpecifyOtherManufacturer;
                headerSMU.InnerText = TAHeader.decSMU == null ? "" : Convert.ToString(TAHeader.decSMU);
                headerSMUOption.InnerText = TAHeader.strSMUOption.ToString();

                // Item(1) is the header element only while the root holds exactly the PD element
                // before it. Adding any node ahead of the header would send these fields to the
                // wrong parent.
                xmlDoc.DocumentElement.ChildNodes.Item(1).AppendChild(headerSN);
                xmlDoc.DocumentElement.ChildNodes.Item(1).AppendChild(headerModel);
                xmlDoc.DocumentElement.ChildNodes.Item(1).AppendChild(headerDlrCode);
                xmlDoc.DocumentElement.ChildNodes.Item(1).AppendChild(headerInspec);
                xmlDoc.DocumentElement.ChildNodes.Item(1).AppendChild(headerWO);
                xmlDoc.DocumentElement.ChildNodes.Item(1).AppendChild(headerCust);
                xmlDoc.DocumentElement.ChildNodes.Item(1).AppendChild(headerTemp);
                xmlDoc.DocumentElement.ChildNodes.Item(1).AppendChild(headerTempUnit);
                xmlDoc.DocumentElement.ChildNodes.Item(1).AppendChild(headerTime);
                xmlDoc.DocumentElement.ChildNodes.Item(1).AppendChild(headerDate);
                xmlDoc.DocumentElement.ChildNodes.Item(1).AppendChild(headerManufacturer);
                xmlDoc.DocumentElement.ChildNodes.Item(1).AppendChild(headerSpecifyOther);
                xmlDoc.DocumentElement.ChildNodes.Item(1).AppendChild(headerSMU);
                xmlDoc.DocumentElement.ChildNodes.Item(1).AppendChild(headerSMUOption);


                // Walks the inspections by index and pairs each one with the columns-table row at
                // the same index. The two tables must therefore hold matching rows in the same
                // order.
                for (int rowCounter = 0; rowCounter < dtInspections.Rows.Count; rowCounter++)
                {
                    // The element is named after the inspections table, and the row's type value
                    // is copied into an attribute of the same name.
                    XmlElement eInspType = xmlDoc.CreateElement(TACommonDBString.strTblInsp);
                    eInspType.SetAttribute(TACommonXMLString.strAttType, dtInspections.Rows[rowCounter]
                        [TACommonXMLString.strAttType].ToString());
                    xmlDoc.DocumentElement.AppendChild(eInspType);
                    XmlElement eInspCols = xmlDoc.CreateElement(TACommonDBString.strTblCols);
                    eInspType.AppendChild(eInspCols);

                    // The column rows are found through the relation named by strFldColsCol. The
                    // list is written once per inspection and reused for every test below, so all
                    // tests under one inspection share the same columns.
                    DataRow[] drInspType = dtColumns.Rows[rowCounter].GetChildRows(TACommonDBString.strFldColsCol);
                    foreach (DataRow drCol in drInspType)
                    {
                        XmlElement eCol = xmlDoc.CreateElement(TACommonXMLString.strEleCol);
                        eCol.InnerText = drCol[0].ToString();
                        eInspCols.AppendChild(eCol);
                    }

                    // Systems come from the inspection row's child rows, and each system's name is
                    // written as an attribute.
                    DataRow[] drInspSystem = dtInspections.Rows[rowCounter].GetChildRows(TACommonDBString.strFldInspSys);
                    foreach (DataRow drSystem in drInspSystem)
                    {
                        XmlElement eInspSystem = xmlDoc.CreateElement(TACommonXMLString.strEleSystem);
                        eInspSystem.SetAttribute(TACommonDBString.strFldName, drSystem[TACommonDBString.strFldName].ToString());
                        eInspType.AppendChild(eInspSystem);

                        // Each test row becomes one test element under its system. Its cells and
                        // tech tip follow.
                        DataRow[] drInspTest = drSystem.GetChildRows(TACommonDBString.strFldSysTest);
                        foreach (DataRow drTest in drInspTest)
                        {
                            XmlElement eInspTest = xmlDoc.CreateElement(TACommonXMLString.strEleTest);
                            eInspSystem.AppendChild(eInspTest);

                            int intColNo = 0;
                            foreach (DataRow drCol in drInspType)
                            {
                                string strColName = drCol[0].ToString();
                                // XMLColumnName turns the column caption into the name used for
                                // both the element and the test-row cell. The test row must have a
                                // column with that mapped name, or the indexer throws into the
                                // catch.
                                strColName = TACommon.XMLColumnName(strColName);
                                XmlElement eCol = xmlDoc.CreateElement(strColName.ToString());
                                eCol.InnerText = drTest[strColName.ToString()].ToString();
                                // A status equal to TACommon.strBlank is written as empty, and the
                                // dataset row is changed to empty as well. Saving therefore also
                                // modifies TACommon.dsTA.
                                if ((strColName.Equals(TACommonDBString.strColStatus)) && (eCol.InnerText.Equals(TACommon.strBlank)))
                                {
                                    drTest[strColName.ToString()] = "";
                                    eCol.InnerText = drTest[strColName.ToString()].ToString();
                                }
                                eInspTest.AppendChild(eCol);
                                intColNo++;
                            }
                            // Only the first tech-tip child row is used. With no tech tip, three
                            // empty elements are written, so every test element always ends with a
                            // tech-tip element holding three children.
                            DataRow[] drTestTechTip = drTest.GetChildRows(TACommonDBString.strFldTestTechTip);
                            XmlElement eTechTip = xmlDoc.CreateElement(TACommonDBString.strFldTechTip);
                            eInspTest.AppendChild(eTechTip);

                            XmlElement eTechTipParagraph = xmlDoc.CreateElement(TACommonXMLString.strXMLParaTag);
                            XmlElement eTechTipSisscTag = xmlDoc.CreateElement(TACommonXMLString.strXMLSISSCTag);
                            XmlElement eTechTipSisspTag = xmlDoc.CreateElement(TACommonXMLString.strXMLSISSMTag);

                            if (drTestTechTip.Length > 0)
                            {
                                eTechTipParagraph.InnerText = drTestTechTip[0][TACommonXMLString.strXMLParaTag].ToString();
                                eTechTipSisscTag.InnerText = drTestTechTip[0][TACommonXMLString.strXMLSISSCTag].ToString();
                                eTechTipSisspTag.InnerText = drTestTechTip[0][TACommonXMLString.strXMLSISSMTag].ToString();
                            }
                            else
                            {
                                eTechTipParagraph.InnerText = "";
                                eTechTipSisscTag.InnerText = "";
                                eTechTipSisspTag.InnerText = "";
                            }

                            eTechTip.AppendChild(eTechTipParagraph);
                            eTechTip.AppendChild(eTechTipSisscTag);
                            eTechTip.AppendChild(eTechTipSisspTag);
                        }
                    }
                }
                
                // The path is recorded before writing. If Save throws, strLastSavePath already
                // points at the new path while both flags keep their old values.
                TAHeaderInformation.strLastSavePath = strXMLFilePath;
                
                // XmlDocument.Save replaces any existing file at this path.
                xmlDoc.Save(strXMLFilePath);
                // Both flags are cleared only after the write has succeeded.
                TAHeaderInformation.blnIsDirtyFlag = false;
                TAHeaderInformation.blnIsRefreshed = false;
            }
            catch (Exception ex)
            {
                // The log entry also includes the exception source, and the message box shows the
                // error text together with the target path.
                ExceptionWriter.WriteToLog(2001, 3005, MethodBase.GetCurrentMethod().Name, ex.Message + ex.Source);
                MessageBox.Show(this, ex.Message + ": " + strXMLFilePath, oTALanguage.RetrieveCaption(TACommonLangString.strTA), MessageBoxButtons.OK);
            }
        }
        #endregion

        #region TA_XMLOpenFileOperation
        /// <summary>
        /// Populates header information from xml file
        /// </summary>  
        public void PopulateDataFileOpen(string strXMLpath)
        {
            // Loads a saved inspection or template into the controls and the navigation control.
            // Assigning Text or a selection fires each control's change handler, and that is what
            // copies the loaded values into TAHeader. The first step that throws goes to the
            // catch, which logs and shows the error. Fields loaded before it keep their new values and the rest
            // keep the old ones.
            try
            {
                // A missing file is logged and reported, and the method returns before any control
                // is changed.
                if (!File.Exists(strXMLpath))
                {
                    ExceptionWriter.WriteToLog(2001, 3005, MethodBase.GetCurrentMethod().Name, "File not found: " + strXMLpath);
                    MessageBox.Show(this, oTALanguage.RetrieveCaption(TACommonLangString.strMsgNoFF) + ": " + strXMLpath, oTALanguage.RetrieveCaption(TACommonLangString.strTA), MessageBoxButtons.OK);
                    return;
                }
                
                DataSet dsInspections = new DataSet();
                TAXMLAccess oXMLAccess = new TAXMLAccess();
                // The code below expects the returned dataset to hold the analysis table, a header
                // table with one row, and separate time and date tables.
                dsInspections = oXMLAccess.ReadXML(strXMLpath);
                bool blnIsTemplateFile = false;
                // A file counts as a template only when the analysis table has the template
                // column. Its row 0 value is converted with Convert.ToBoolean, and a value that is
                // not boolean text throws into the catch.
                if (dsInspections.Tables[TACommonDBString.strTblAnalysis].Columns.Contains(TACommonDBString.strFldTemplate))
                    blnIsTemplateFile = Convert.ToBoolean(dsInspections.Tables[TACommonDBString.strTblAnalysis].Rows[0][TACommonDBString.strFldTemplate]);
                else
                    blnIsTemplateFile = false;


                // Each header field follows the same pattern. Non-blank text is copied untrimmed,
                // and blank text becomes empty. The control's TextChanged handler then decides
                // what TAHeader stores.
                if (dsInspections.Tables[TACommonXMLString.strEleHeader].Rows[0][TACommonXMLString.strEleSN].ToString().Trim() != "")
                {
                    txtSerialNo.Text = dsInspections.Tables[TACommonXMLString.strEleHeader].Rows[0][TACommonXMLString.strEleSN].ToString();
                }
                else 
                {
                    txtSerialNo.Text = "";
                }

                if (dsInspections.Tables[TACommonXMLString.strEleHeader].Rows[0][TACommonXMLString.strEleModel].ToString().Trim() != "")
                {
                    txtModel.Text = dsInspections.Tables[TACommonXMLString.strEleHeader].Rows[0][TACommonXMLString.strEleModel].ToString();
                }
                else
                {
                    txtModel.Text = "";
                }

                if (dsInspections.Tables[TACommonXMLString.strEleHeader].Rows[0][TACommonXMLString.strEleDlrCode].ToString().Trim() != "") 
                {                 
                    txtDealer.Text = dsInspections.Tables[TACommonXMLString.strEleHeader].Rows[0][TACommonXMLString.strEleDlrCode].ToString();
                }
                else
                {
                    txtDealer.Text = "";
                }

                if (dsInspections.Tables[TACommonXMLString.strEleHeader].Rows[0][TACommonXMLString.strEleInspector].ToString().Trim() != "") 
                {                
                    txtInspector.Text = dsInspections.Tables[TACommonXMLString.strEleHeader].Rows[0][TACommonXMLString.strEleInspector].ToString();
                }
                else
                {
                    txtInspector.Text = "";
                }

                if (dsInspections.Tables[TACommonXMLString.strEleHeader].Rows[0][TACommonXMLString.strEleWO].ToString().Trim() != "") 
                {
                    txtWorkOrder.Text = dsInspections.Tables[TACommonXMLString.strEleHeader].Rows[0][TACommonXMLString.strEleWO].ToString();
                }
                else
                {
                    txtWorkOrder.Text = "";
                }

                if (dsInspections.Tables[TACommonXMLString.strEleHeader].Rows[0][TACommonXMLString.strEleCust].ToString().Trim() != "") 
                {
                    txtCustomer.Text = dsInspections.Tables[TACommonXMLString.strEleHeader].Rows[0][TACommonXMLString.strEleCust].ToString();
                }
                else
                {
                    txtCustomer.Text = "";
                }

                if (dsInspections.Tables[TACommonXMLString.strEleHeader].Rows[0][TACommonXMLString.strEleTemp].ToString().Trim() != "") 
                {                                  
                    // The saving machine's culture wrote the separator (21.5 or 21,5), so either is
                    // read as the decimal point.
                    txtTemperature.Text = (decimal.Parse(dsInspections.Tables[TACommonXMLString.strEleHeader].Rows[0][TACommonXMLString.strEleTemp].ToString().Replace(',', '.'), System.Globalization.CultureInfo.InvariantCulture)).ToString();
                }
                else
                {
                    txtTemperature.Text = "";
                }

                // A missing temperature unit falls back to TACommon.strC.
                if (dsInspections.Tables[TACommonXMLString.strEleHeader].Rows[0][TACommonXMLString.strEleTempUnit].ToString().Trim() != "") 
                {
                    cboUnits.Text = dsInspections.Tables[TACommonXMLString.strEleHeader].Rows[0][TACommonXMLString.strEleTempUnit].ToString();
                }
                else
                {
                    cboUnits.Text = TACommon.strC;
                }

                // A saved inspection restores its recorded time and date. A template gets the
                // current clock, so each inspection started from it is dated when it is opened.
                if (blnIsTemplateFile == false)
                {
                    // The time and date are read from row 0 of their own tables and parsed with
                    // the current culture.
                    dtpTime.Value = Convert.ToDateTime(dsInspections.Tables[TACommonXMLString.strEleTime].Rows[0][TACommonDBString.strColTime].ToString());
                    dtpDate.Value = Convert.ToDateTime(dsInspections.Tables[TACommonXMLString.strEleDate].Rows[0][TACommonDBString.strColDate].ToString());
                }
                else
                {
                    dtpTime.Value = System.DateTime.Now;
                    dtpDate.Value = System.DateTime.Now;
                }
                // Setting the manufacturer fires cboManufacturer_SelectedValueChanged. That
                // handler enables or disables txtSpecifyOther and, unless bActivate is set,
                // validates the serial number already loaded above, so a validation message can
                // appear in the middle of loading.
                if (dsInspections.Tables[TACommonXMLString.strEleHeader].Rows[0][TACommonXMLString.strEleManufacturer].ToString().Trim() != "")
                {
                    cboManufacturer.Text = dsInspections.Tables[TACommonXMLString.strEleHeader].Rows[0][TACommonXMLString.strEleManufacturer].ToString();
                }
                else
                {
                    cboManufacturer.Text = TACommon.strManufacturer;
                }
                // The Specify box is filled only if the manufacturer chosen just above enabled it.
                // Otherwise it stays as the handler cleared it.
                if (txtSpecifyOther.Enabled == true)
                {

                    if (dsInspections.Tables[TACommonXMLString.strEleHeader].Rows[0][TACommonXMLString.strEleSpecifyOther].ToString().Trim() != "")
                    {

                        txtSpecifyOther.Text = dsInspections.Tables[TACommonXMLString.strEleHeader].Rows[0][TACommonXMLString.strEleSpecifyOther].ToString();
                    }
                    else
                    {
                        txtSpecifyOther.Text = "";
                    }

                }
                if (dsInspections.Tables[TACommonXMLString.strEleHeader].Rows[0][TACommonXMLString.strEleSMU].ToString().Trim() != "")
                {

                    // As with the temperature, both comma and dot are accepted as the decimal
                    // point when reading the SMU value.
                    txtSMU.Text = (decimal.Parse(dsInspections.Tables[TACommonXMLString.strEleHeader].Rows[0][TACommonXMLString.strEleSMU].ToString().Replace(',', '.'), System.Globalization.CultureInfo.InvariantCulture)).ToString(); 
                }
                else
                {
                    txtSMU.Text = "";
                }

                if (dsInspections.Tables[TACommonXMLString.strEleHeader].Rows[0][TACommonXMLString.strEleSMUOptions].ToString().Trim() != "")
                {

                    cboSMU.Text = dsInspections.Tables[TACommonXMLString.strEleHeader].Rows[0][TACommonXMLString.strEleSMUOptions].ToString();
                }
                else
                {
                    // A missing SMU unit falls back to TACommon.strHours.
                    cboSMU.Text = TACommon.strHours;
                }


                // The navigation control is told the status, the file path and that the load comes
                // from a file open. This happens before PopulateProductCombo and
                // PopulateInspectionTreeView run, and strSelectedIndex is switched back to
                // strFromNew after them.
                TANavigationInspection.strStatus = TACommon.strOpen;
                TANavigationInspection.strFileOpenPath = strXMLpath;
                TANavigationInspection.strSelectedIndex = TACommon.strFromFileopen;
                TANavigationInspection.PopulateProductCombo();
                TANavigationInspection.PopulateInspectionTreeView();
                // The serial number just loaded is remembered, so leaving the serial box without
                // editing it does not repopulate the navigation control a second time.
                TACommon.strLastSerialNoPopulate = txtSerialNo.Text.Trim();

                // Time and date are applied again after the navigation control has been
                // repopulated, so these values are the ones left in the pickers and in TAHeader.
                if (blnIsTemplateFile == false)
                {
                    dtpTime.Value = Convert.ToDateTime(dsInspections.Tables[TACommonXMLString.strEleTime].Rows[0][TACommonDBString.strColTime].ToString());
                    dtpDate.Value = Convert.ToDateTime(dsInspections.Tables[TACommonXMLString.strEleDate].Rows[0][TACommonDBString.strColDate].ToString());
                }
                else
                {
                    dtpTime.Value = System.DateTime.Now;
                    dtpDate.Value = System.DateTime.Now;
                }
                TANavigationInspection.strSelectedIndex = TACommon.strFromNew;
                // blnShowMessage is set to true once loading has finished.
                TANavigationInspection.blnShowMessage = true;
                // Only strLastSavePath is updated here. OpenFile sets strCurrentFilename itself,
                // while LoadSearchDialog leaves it unchanged.
                TAHeaderInformation.strLastSavePath = strXMLpath;
                TAHeaderInformation.blnIsRefreshed = false;
            }
            catch (Exception ex)
            {
                // Any step that throws ends the load here. Controls already assigned keep their
                // new values.
                ExceptionWriter.WriteToLog(2001, 3002, MethodBase.GetCurrentMethod().Name, ex.Message);
                MessageBox.Show(this, ex.Message + ": " + strXMLpath, oTALanguage.RetrieveCaption(TACommonLangString.strTA), MessageBoxButtons.OK);
            }
        }
        #endregion
        #region TA_XMLSaveTemplateFile
        public void SaveTemplateFile(string strXMLFilePath)
        {
            // Writes the same layout as SaveFile, but as a template. The root literal carries the
            // template attribute, and only serial number, model, time, date and manufacturer keep
            // their values. SMU is written as "0" and the other header elements are empty.
            // Failures are logged and shown to the user.
            try
            {
                DataTable dtCurrentHeader = TACommon.dsTA.Tables[TACommonDBString.strTblAnalysis];
                DataTable dtInspections = TACommon.dsTA.Tables[TACommonDBString.strTblInsp];
                DataTable dtColumns = TACommon.dsTA.Tables[TACommonDBString.strTblCols];
                XmlDocument xmlDoc = new XmlDocument();


                // The template attribute literal sits between the session id and the end tag.
                // PopulateDataFileOpen and IsTemplate later read it back as the analysis table's
                // template column.
                string strInitialData = TACommonXMLString.strXMLStartAlyTag + TAHeader.intSessionID + TACommonXMLString.strXMLTemplateAtt +
                    TACommonXMLString.strXMLEndAlyTag;

                xmlDoc.Load(new StringReader(strInitialData));

                XmlElement ele_pd = xmlDoc.CreateElement(TACommonDBString.strFldPD);
                ele_pd.InnerText = dtCurrentHeader.Rows[0][TACommonDBString.strFldPD].ToString();
                xmlDoc.DocumentElement.AppendChild(ele_pd);
                XmlElement ele_header = xmlDoc.CreateElement(TACommonXMLString.strEleHeader);
                xmlDoc.DocumentElement.AppendChild(ele_header);

                XmlElement headerSN = xmlDoc.CreateElement(TACommonXMLString.strEleSN);
                XmlElement headerModel = xmlDoc.CreateElement(TACommonXMLString.strEleModel);
                XmlElement headerDlrCode = xmlDoc.CreateElement(TACommonXMLString.strEleDlrCode);
                XmlElement headerInspec = xmlDoc.CreateElement(TACommonXMLString.strEleInspector);
                XmlElement headerWO = xmlDoc.CreateElement(TACommonXMLString.strEleWO);
                XmlElement headerCust = xmlDoc.CreateElement(TACommonXMLString.strEleCust);
                XmlElement headerTemp = xmlDoc.CreateElement(TACommonXMLString.strEleTemp);
                XmlElement headerTempUnit = xmlDoc.CreateElement(TACommonXMLString.strEleTempUnit);
                XmlElement headerTime = xmlDoc.CreateElement(TACommonXMLString.strEleTime);
                headerTime.SetAttribute(TACommonXMLString.strAttrFormat, System.Windows.Forms.Application.CurrentCulture.DateTimeFormat.LongTimePattern );

                XmlElement headerDate = xmlDoc.CreateElement(TACommonXMLString.strEleDate);
                headerDate.SetAttribute(TACommonXMLString.strAttrFormat, System.Windows.Forms.Application.CurrentCulture.DateTimeFormat.ShortDatePattern);

                XmlElement headerManufacturer = xmlDoc.CreateElement(TACommonXMLString.strEleManufacturer);
                XmlElement headerSpecifyOther = xmlDoc.CreateElement(TACommonXMLString.strEleSpecifyOther);
                XmlElement headerSMU = xmlDoc.CreateElement(TACommonXMLString.strEleSMU);
                XmlElement headerSMUOption = xmlDoc.CreateElement(TACommonXMLString.strEleSMUOptions);

                // Of the identifying fields, only the serial number and model are filled. Dealer,
                // inspector, work order, customer, temperature and its unit, Specify and SMU unit
                // are written as empty elements.
                headerSN.InnerText = TAHeader.strSerialNo;
                headerModel.InnerText = TAHeader.strModel;

                // Like SaveFile, this stamps the pickers and TAHeader with the current clock
                // before writing time and date.
                dtpDate.Value = System.DateTime.Now;
                dtpTime.Value = System.DateTime.Now;
                TAHeader.dtInspectionTime = dtpTime.Value;
                TAHeader.dtInspectionDate = dtpDate.Value;
                headerTime.InnerText = TAHeader.dtInspectionTime.ToLongTimeString();
                headerDate.InnerText = TAHeader.dtInspectionDate.ToShortDateString();
                headerManufacturer.InnerText = TAHeader.strCboManufacturer.ToString();
              
                // The SMU element always holds the literal "0", whatever the box shows.
                headerSMU.InnerText = "0";

                xmlDoc.DocumentElement.ChildNodes.Item(1).AppendChild(headerSN);
                xmlDoc.DocumentElement.ChildNodes.Item(1).AppendChild(headerModel);
                xmlDoc.DocumentElement.ChildNodes.Item(1).AppendChild(headerDlrCode);
                xmlDoc.DocumentElement.ChildNodes.Item(1).AppendChild(headerInspec);
                xmlDoc.DocumentElement.ChildNodes.Item(1).AppendChild(headerWO);
                xmlDoc.DocumentElement.ChildNodes.Item(1).AppendChild(headerCust);
                xmlDoc.DocumentElement.ChildNodes.Item(1).AppendChild(headerTemp);
                xmlDoc.DocumentElement.ChildNodes.Item(1).AppendChild(headerTempUnit);
                xmlDoc.DocumentElement.ChildNodes.Item(1).AppendChild(headerTime);
                xmlDoc.DocumentElement.ChildNodes.Item(1).AppendChild(headerDate);
                xmlDoc.DocumentElement.ChildNodes.Item(1).AppendChild(headerManufacturer);
                xmlDoc.DocumentElement.ChildNodes.Item(1).AppendChild(headerSpecifyOther);
                xmlDoc.DocumentElement.ChildNodes.Item(1).AppendChild(headerSMU);
                xmlDoc.DocumentElement.ChildNodes.Item(1).AppendChild(headerSMUOption);


                for (int rowCounter = 0; rowCounter < dtInspections.Rows.Count; rowCounter++)
                {
                    XmlElement eInspType = xmlDoc.CreateElement(TACommonDBString.strTblInsp);
                    eInspType.SetAttribute(TACommonXMLString.strAttType, dtInspections.Rows[rowCounter]
                        [TACommonXMLString.strAttType].ToString());
                    xmlDoc.DocumentElement.AppendChild(eInspType);
                    XmlElement eInspCols = xmlDoc.CreateElement(TACommonDBString.strTblCols);
                    eInspType.AppendChild(eInspCols);

                    DataRow[] drInspType = dtColumns.Rows[rowCounter].GetChildRows(TACommonDBString.strFldColsCol);
                    foreach (DataRow drCol in drInspType)
                    {
                        XmlElement eCol = xmlDoc.CreateElement(TACommonXMLString.strEleCol);
                        eCol.InnerText = drCol[0].ToString();
                        eInspCols.AppendChild(eCol);
                    }
                    
                    DataRow[] drInspSystem = dtInspections.Rows[rowCounter].GetChildRows(TACommonDBString.strFldInspSys);
                    foreach (DataRow drSystem in drInspSystem)
                    {
                        XmlElement eInspSystem = xmlDoc.CreateElement(TACommonXMLString.strEleSystem);
                        eInspSystem.SetAttribute(TACommonDBString.strFldName, drSystem[TACommonDBString.strFldName].ToString());
                        eInspType.AppendChild(eInspSystem);

                        DataRow[] drInspTest = drSystem.GetChildRows(TACommonDBString.strFldSysTest);
                        foreach (DataRow drTest in drInspTest)
                        {
                            XmlElement eInspTest = xmlDoc.CreateElement(TACommonXMLString.strEleTest);
                            eInspSystem.AppendChild(eInspTest);

                            int intColNo = 0;
                            foreach (DataRow drCol in drInspType)
                            {
                                string strColName = drCol[0].ToString();
                                strColName = TACommon.XMLColumnName(strColName);
                                XmlElement eCol = xmlDoc.CreateElement(strColName.ToString());

                                // Only the description, units type, units, specification and the
                                // two tolerance columns keep their values. Every other column,
                                // status included, is written as an empty element.
                                if ((strColName.Equals(TACommonDBString.strColDesc)) || (strColName.Equals(TACommonDBString.strColUnitsType)) ||
                                    (strColName.Equals(TACommonDBString.strColUnits)) || (strColName.Equals(TACommonDBString.strColSpecification)) ||
                                    (strColName.Equals(TACommonDBString.strColPlusTol)) || (strColName.Equals(TACommonDBString.strColMinusTol)))
                                {

                                    eCol.InnerText = drTest[strColName.ToString()].ToString();
                                }

                                eInspTest.AppendChild(eCol);
                                intColNo++;
                            }
                            // Tech tips are copied exactly as in SaveFile, including the three
                            // empty elements when a test has none.
                            DataRow[] drTestTechTip = drTest.GetChildRows(TACommonDBString.strFldTestTechTip);
                            XmlElement eTechTip = xmlDoc.CreateElement(TACommonDBString.strFldTechTip);
                            eInspTest.AppendChild(eTechTip);

                            XmlElement eTechTipParagraph = xmlDoc.CreateElement(TACommonXMLString.strXMLParaTag);
                            XmlElement eTechTipSisscTag = xmlDoc.CreateElement(TACommonXMLString.strXMLSISSCTag);
                            XmlElement eTechTipSisspTag = xmlDoc.CreateElement(TACommonXMLString.strXMLSISSMTag);

                            if (drTestTechTip.Length > 0)
                            {
                                eTechTipParagraph.InnerText = drTestTechTip[0][TACommonXMLString.strXMLParaTag].ToString();
                                eTechTipSisscTag.InnerText = drTestTechTip[0][TACommonXMLString.strXMLSISSCTag].ToString();
                                eTechTipSisspTag.InnerText = drTestTechTip[0][TACommonXMLString.strXMLSISSMTag].ToString();
                            }
                            else
                            {
                                eTechTipParagraph.InnerText = "";
                                eTechTipSisscTag.InnerText = "";
                                eTechTipSisspTag.InnerText = "";
                            }

                            eTechTip.AppendChild(eTechTipParagraph);
                            eTechTip.AppendChild(eTechTipSisscTag);
                            eTechTip.AppendChild(eTechTipSisspTag);
                        }
                    }
                }
                  // As in SaveFile, the path is recorded before the write, and the dirty and
                  // refreshed flags are cleared only after Save succeeds.
                  TAHeaderInformation.strLastSavePath = strXMLFilePath;
                
                xmlDoc.Save(strXMLFilePath);
                TAHeaderInformation.blnIsDirtyFlag = false;
                TAHeaderInformation.blnIsRefreshed = false;
            }
            catch (Exception ex)
            {
                ExceptionWriter.WriteToLog(2001, 3005, MethodBase.GetCurrentMethod().Name, ex.Message + ex.Source);
                MessageBox.Show(this, ex.Message + ": " + strXMLFilePath, oTALanguage.RetrieveCaption(TACommonLangString.strTA), MessageBoxButtons.OK);
            }
        }
        #endregion
        #region GetHeaderInfo
        /// <summary>
        /// Builds a new one-row header table from the controls, not from TAHeader, and stores it in
        /// the static dtHeader. Any exception is logged and the method returns null.
        /// MergeCurrentHeaderData is the caller that places it into TACommon.dsTA.
        /// </summary>
        public DataTable GetHeaderInfo()
        {
            try
            {
                dtHeader = new DataTable(TACommonXMLString.strEleHeader);

                // Column types are resolved from type-name strings through Type.GetType, and the
                // empty third argument means no computed expression. The serial column is keyed by
                // strEleHeaderSN, while the XML methods use strEleSN.
                DataColumn dcSN = new DataColumn(TACommonXMLString.strEleHeaderSN, Type.GetType(TACommon.strSystemString), "");
                DataColumn dcModel = new DataColumn(TACommonXMLString.strEleModel, Type.GetType(TACommon.strSystemString), "");
                DataColumn dcDlrCode = new DataColumn(TACommonXMLString.strEleDlrCode, Type.GetType(TACommon.strSystemString), "");
                DataColumn dcInspec = new DataColumn(TACommonXMLString.strEleInspector, Type.GetType(TACommon.strSystemString), "");
                DataColumn dcWO = new DataColumn(TACommonXMLString.strEleWO, Type.GetType(TACommon.strSystemString), "");
                DataColumn dcCust = new DataColumn(TACommonXMLString.strEleCust, Type.GetType(TACommon.strSystemString), "");
                // Temperature and SMU are decimal columns, and time and date are DateTime columns.
                // An empty box leaves the cell DBNull instead of storing zero.
                DataColumn dcTemp = new DataColumn(TACommonXMLString.strEleTemp, Type.GetType(TACommon.strSystemDecimal), "");
                DataColumn dcTempUnit = new DataColumn(TACommonXMLString.strEleTempUnit, Type.GetType(TACommon.strSystemString), "");
                DataColumn dcTime = new DataColumn(TACommonXMLString.strEleTime, Type.GetType(TACommon.strSystemDateTime), "");
                DataColumn dcDate = new DataColumn(TACommonXMLString.strEleDate, Type.GetType(TACommon.strSystemDateTime), "");
                DataColumn dcManufacturer = new DataColumn(TACommonXMLString.strEleManufacturer, Type.GetType(TACommon.strSystemString), "");
                DataColumn dcOtherManufacturer = new DataColumn(TACommonXMLString.strEleSpecifyOther, Type.GetType(TACommon.strSystemString), "");
                DataColumn dcSMU = new DataColumn(TACommonXMLString.strEleSMU, Type.GetType(TACommon.strSystemDecimal), "");
                DataColumn dcSMUOptions = new DataColumn(TACommonXMLString.strEleSMUOptions, Type.GetType(TACommon.strSystemString), "");


                dtHeader.Columns.Add(dcSN);
                dtHeader.Columns.Add(dcModel);
                dtHeader.Columns.Add(dcDlrCode);
                dtHeader.Columns.Add(dcInspec);
                dtHeader.Columns.Add(dcWO);
                dtHeader.Columns.Add(dcCust);
                dtHeader.Columns.Add(dcTemp);
                dtHeader.Columns.Add(dcTempUnit);
                dtHeader.Columns.Add(dcTime);
                dtHeader.Columns.Add(dcDate);
                dtHeader.Columns.Add(dcManufacturer);
                dtHeader.Columns.Add(dcOtherManufacturer);
                dtHeader.Columns.Add(dcSMU);
                dtHeader.Columns.Add(dcSMUOptions);

                DataRow drHeaderRow = dtHeader.NewRow();

                // A blank text field is stored as two spaces, not as an empty string. The same
                // rule holds for model, dealer, inspector, work order and customer below.
                if (txtSerialNo.Text.ToString().Trim() == "")
                {
                    drHeaderRow[TACommonXMLString.strEleHeaderSN] = "  ";
                }
                else
                {
                    drHeaderRow[TACommonXMLString.strEleHeaderSN] = txtSerialNo.Text.ToString();
                }
                if (txtModel.Text.ToString().Trim() == "")
                {
                    drHeaderRow[TACommonXMLString.strEleModel] = "  ";

                }
                else
                {
                    drHeaderRow[TACommonXMLString.strEleModel] = txtModel.Text.ToString();
                }

                if (txtDealer.Text.ToString().Trim() == "")
                {
                    drHeaderRow[TACommonXMLString.strEleDlrCode] = "  ";
                }
                else
                {
                    drHeaderRow[TACommonXMLString.strEleDlrCode] = txtDealer.Text.ToString();
                }


                if (txtInspector.Text.ToString().Trim() == "")
                {
                    drHeaderRow[TACommonXMLString.strEleInspector] = "  ";
                }
                else
                {
                    drHeaderRow[TACommonXMLString.strEleInspector] = txtInspector.Text.ToString();
                }

                if (txtWorkOrder.Text.ToString().Trim() == "")
                {
                    drHeaderRow[TACommonXMLString.strEleWO] = "  ";
                }
                else
                {
                    drHeaderRow[TACommonXMLString.strEleWO] = txtWorkOrder.Text.ToString();
                }

                if (txtCustomer.Text.ToString().Trim() == "")
                {
                    drHeaderRow[TACommonXMLString.strEleCust] = "  ";
                }
                else
                {
                    drHeaderRow[TACommonXMLString.strEleCust] = txtCustomer.Text.ToString();
                }

                // Only an exactly empty box leaves the temperature DBNull. Any other text goes
                // through decimal.Parse with the current culture, and a failure sends the method
                // to its catch, so it returns null.
                if (txtTemperature.Text.ToString() != "")
                {
                    drHeaderRow[TACommonXMLString.strEleTemp] = decimal.Parse(txtTemperature.Text.ToString());
                }



                // Time and date are stored as culture-formatted text, and the DateTime columns
                // convert that text when it is assigned.
                drHeaderRow[TACommonXMLString.strEleTime] = dtpTime.Value.ToLongTimeString();

                drHeaderRow[TACommonXMLString.strEleDate] = dtpDate.Value.ToShortDateString();

                // With no unit selected, the default TACommon.strC is stored.
                if (cboUnits.SelectedIndex == -1)
                    drHeaderRow[TACommonXMLString.strEleTempUnit] = TACommon.strC;
                else
                    drHeaderRow[TACommonXMLString.strEleTempUnit] = cboUnits.Text.ToString();

                // With no manufacturer selected, TACommon.strManufacturer is stored.
                if (cboManufacturer.SelectedIndex == -1)
                    drHeaderRow[TACommonXMLString.strEleManufacturer] = TACommon.strManufacturer;
                else
                    drHeaderRow[TACommonXMLString.strEleManufacturer] = cboManufacturer.Text.ToString();

                // Specify is filled only while its box is enabled, and blank text becomes one
                // space. When the box is disabled, the cell stays DBNull.
                if (txtSpecifyOther.Enabled == true)
                {
                    if (txtSpecifyOther.Text.ToString().Trim() == "")
                        drHeaderRow[TACommonXMLString.strEleSpecifyOther] = " ";
                    else
                        drHeaderRow[TACommonXMLString.strEleSpecifyOther] = txtSpecifyOther.Text.ToString();
                }
                // SMU uses a trimmed emptiness test, so whitespace-only text leaves the cell
                // DBNull instead of failing to parse.
                if (txtSMU.Text.ToString().Trim() != "")
                {
                    drHeaderRow[TACommonXMLString.strEleSMU] = decimal.Parse(txtSMU.Text.ToString());
                }

                // With no SMU unit selected, TACommon.strHours is stored.
                if (cboSMU.SelectedIndex == -1)
                    drHeaderRow[TACommonXMLString.strEleSMUOptions] = TACommon.strHours;
                else
                    drHeaderRow[TACommonXMLString.strEleSMUOptions] = cboSMU.Text.ToString();

                dtHeader.Rows.Add(drHeaderRow);
                return dtHeader;
            }
            catch (Exception ex)
            {
                ExceptionWriter.WriteToLog(2001, 3006, MethodBase.GetCurrentMethod().Name, ex.Message);
                // Callers must handle null. MergeCurrentHeaderData passes the result straight to
                // Merge, which then throws into its own catch.
                return null;
            }

        }
        #endregion

        #region TA_FileOperation_GetFileName
        /// <summary>
        /// returns ta file name based on configuration set
        /// </summary>   
        public string GetFileName(bool blnIsTemplate)
        {
            string strTempFilename = null;
            string strDefaultFileName = null;
            frmSelectProdCatDlg dlgFileConfigOption;
            // For a template, a category dialog is shown modally and its choice is read back from
            // TACommon.strTemplateProdCat. An inspection always uses the serial-number naming
            // rule.
            if (blnIsTemplate == true)
            {
                 dlgFileConfigOption = new frmSelectProdCatDlg();
                dlgFileConfigOption.ShowDialog();
                strDefaultFileName = TACommon.strTemplateProdCat;
            }
            else
            {
                strDefaultFileName = "SerialNo";
            }

            // Builds the suggested name from the chosen rule and a MMddyyyy inspection-date stamp.
            // For example, serial "1LW00123" gives "1LW00123_" followed by eight digits. No
            // extension is added, because the save dialog's filter supplies it.
            switch (strDefaultFileName)
            {
                case "Family":

                    // With no product family selected, strTempFilename stays null and the save
                    // dialog starts without a name.
                    if (!IsProductFamilyEmpty())
                    {
                        strTempFilename = TANavigationInspection.cboProductTypes.SelectedItem.ToString() + "_" +
                            TAHeader.dtInspectionDate.ToString("MMddyyyy");
                    }
                   
                    break;
                case "Model":
                    // A blank model is held in TAHeader as two spaces, so the trimmed test fails
                    // and the name falls back to the serial number.
                    if (TAHeader.strModel.ToString().Trim() != "")
                    {
                        strTempFilename = TAHeader.strModel + "_" + TAHeader.dtInspectionDate.ToString("MMddyyyy");
                    }
                    else
                    {
                        strTempFilename = TAHeader.strSerialNo + "_" + TAHeader.dtInspectionDate.ToString("MMddyyyy");
                    }
                    break;
                case "SerialNo":
                    strTempFilename = TAHeader.strSerialNo + "_" + TAHeader.dtInspectionDate.ToString("MMddyyyy");
                    break;
                default:
                    // Any category other than the three named ones gives null.
                    strTempFilename = null;
                    break;
            }

            return strTempFilename;

        }
        #endregion
           
        #region PaintScreenControls
        /// <summary>
        /// Replaces the designer's default label texts with localized captions. The title gets
        /// leading spaces so its text clears the arrow image drawn at the left.
        /// </summary>
        private void PaintScreenControls()
        {
            // Populate header information frame labels.
            lnkLabelHeader.Text = "      " + oTALanguage.RetrieveCaption(TACommonLangString.strHeaderInfo);
            lblSerialNo.Text = oTALanguage.RetrieveCaption(TACommonLangString.strSerialNumber);
            lblModel.Text = oTALanguage.RetrieveCaption(TACommonLangString.strModel);
            lblDealer.Text = oTALanguage.RetrieveCaption(TACommonLangString.strDealerCode);
            lblInspector.Text = oTALanguage.RetrieveCaption(TACommonLangString.strInspector);
            lblWorkOrder.Text = oTALanguage.RetrieveCaption(TACommonLangString.strWO);
            lblCustomer.Text = oTALanguage.RetrieveCaption(TACommonLangString.strCustomer);
            lblTemp.Text = oTALanguage.RetrieveCaption(TACommonLangString.strTemp);
            lblTime.Text = oTALanguage.RetrieveCaption(TACommonLangString.strTime);
            lblDate.Text = oTALanguage.RetrieveCaption(TACommonLangString.strDate);
            lblManufacturer.Text = oTALanguage.RetrieveCaption(TACommonLangString.strManufacturer);
            lblSpecifyOther.Text = oTALanguage.RetrieveCaption(TACommonLangString.strSpecifyOther);
            lblSMU.Text = oTALanguage.RetrieveCaption(TACommonLangString.strSMU);



        }
        #endregion

        /// <summary>
        /// Returns the raw box text, not TAHeader, so whitespace-only text comes back as it is.
        /// </summary>
        public string CurrentWorkOrder()
        {
            return txtWorkOrder.Text;
        }

        #region IsAlphaNumeric
        /// <summary>
        /// Accepts only ASCII letters and digits. "AB12" is true, "AB-12" is false, letters such as
        /// "é" are false, and an empty string is true because the loop never runs.
        /// </summary>
        public static bool IsAlphaNumeric(string strText)
        {
            foreach (char chrText in strText)
            {
                if ((chrText < 'A' || chrText > 'Z') && (chrText < 'a' || chrText > 'z') && (chrText < '0' || chrText > '9'))
                {
                    return false;
                }
            }
            return true;
        }
        #endregion

        #region TA_HEADER_Merge_CURRENT_HEADER
        /// <summary>
        /// Replaces the header table in TACommon.dsTA with a fresh one built by GetHeaderInfo. It
        /// then writes the session id into the analysis row and accepts all changes. Errors are
        /// only logged.
        /// </summary>
        private void MergeCurrentHeaderData()
        {
            try
            {
                DataTable headerDT = new DataTable();
                if (TACommon.dsTA.Tables[TACommonXMLString.strEleHeader] != null)
                {
                    // Relations and constraints that tie the header table to the date, time and
                    // analysis tables are removed first, because a DataSet will not remove a table
                    // that still takes part in them. Only header_date is checked, and the other
                    // five are removed on the assumption they exist with it.
                    if (TACommon.dsTA.Tables[TACommonXMLString.strEleHeader].ChildRelations.Contains("header_date"))
                    {
                        TACommon.dsTA.Tables[TACommonXMLString.strEleHeader].ChildRelations.Remove("header_date");
                        TACommon.dsTA.Tables[TACommonXMLString.strEleHeader].ChildRelations.Remove("header_time");
                        TACommon.dsTA.Tables[TACommonXMLString.strEleHeader].ParentRelations.Remove("analysis_header");
                        TACommon.dsTA.Tables[TACommonXMLString.strEleTime].Constraints.Remove("header_time");
                        TACommon.dsTA.Tables[TACommonXMLString.strEleDate].Constraints.Remove("header_date");
                        TACommon.dsTA.Tables[TACommonXMLString.strEleHeader].Constraints.Remove("analysis_header");
                    }
                    // The old header table is dropped only when it exists. On a first call, Merge
                    // simply adds the new one.
                    TACommon.dsTA.Tables.Remove(TACommonXMLString.strEleHeader);
                }

                headerDT = GetHeaderInfo();

                // Merging with MissingSchemaAction.Add brings the new header table and its schema
                // into the shared dataset.
                TACommon.dsTA.Merge(headerDT, true, System.Data.MissingSchemaAction.Add);

                // A missing session id column is added untyped, so it holds text. In both
                // branches, analysis row 0 receives TAHeader.intSessionID.
                if (!TACommon.dsTA.Tables[TACommonDBString.strTblAnalysis].Columns.Contains(TACommonDBString.strFldSessionID))
                {
                    TACommon.dsTA.Tables[TACommonDBString.strTblAnalysis].Columns.Add(TACommonDBString.strFldSessionID);
                    TACommon.dsTA.Tables[TACommonDBString.strTblAnalysis].Rows[0][TACommonDBString.strFldSessionID] = TAHeader.intSessionID;
                }
                else
                {
                    TACommon.dsTA.Tables[TACommonDBString.strTblAnalysis].Rows[0][TACommonDBString.strFldSessionID] = TAHeader.intSessionID;
                }
                // Marks every row in the dataset as unchanged, so change tracking starts again
                // from this point.
                TACommon.dsTA.AcceptChanges();
            }
            catch (Exception ex)
            {
                ExceptionWriter.WriteToLog(2001, 3006, MethodBase.GetCurrentMethod().Name, ex.Message);
            }
        }
        #endregion

        #region TA_InformationHeader_SerialNumber
        /// <summary>
        /// A blank or whitespace-only serial number is stored as an empty string, which is exactly
        /// what IsSerialNumberEmpty and the report checks compare against. Other text is stored
        /// untrimmed.
        /// </summary>
        private void txtSerialNo_TextChanged(object sender, System.EventArgs e)
        {
            if (txtSerialNo.Text.ToString().Trim() == "")
            {
                TAHeader.strSerialNo = "";
            }
            else
            {
                TAHeader.strSerialNo = txtSerialNo.Text.ToString();
            }
        }
        #endregion

        #region TA_InformationHeader_Inspector
        /// <summary>
        /// A blank inspector is stored as two spaces. Model, dealer and customer follow the same
        /// rule, while serial number, work order and Specify use an empty string.
        /// </summary>
        private void txtInspector_TextChanged(object sender, System.EventArgs e)
        {
            if (txtInspector.Text.ToString().Trim() == "")
            {
                TAHeader.strInspector = "  ";
            }
            else
            {
                TAHeader.strInspector = txtInspector.Text.ToString();
            }
        }
        #endregion
        #region TA_InformationHeader_Temp
        /// <summary>
        /// Lets through digits (Char.IsNumber also accepts non-ASCII digits), the TACommon.strDot
        /// character and backspace (character 8), and swallows any other key. Pasted text skips
        /// this filter and is handled by the TextChanged parse.
        /// </summary>
        private void txtTemp_KeyPress(object sender, KeyPressEventArgs e)
        {
            if (Char.IsNumber(e.KeyChar) || ((e.KeyChar.ToString()) == TACommon.strDot) || (e.KeyChar == (char)8))
            {
                e.Handled = false;
            }
            else
            {
                e.Handled = true;

            }
        }

        /// <summary>
        /// Parses the text with the current culture. If parsing fails, for example "1.2.3", the box
        /// is cleared, which fires this handler again with empty text and sets the temperature to
        /// null.
        /// </summary>
        private void txtTemp_TextChanged(object sender, System.EventArgs e)
        {
            try
            {
                if (txtTemperature.Text.ToString().Trim() != "")
                {
                    TAHeader.decTemparature = decimal.Parse(txtTemperature.Text.ToString());
                }
                else
                {
                    TAHeader.decTemparature = null;
                }
            }
           catch(Exception)
            {
                txtTemperature.Text = "";

            }
        }
        #endregion

        #region TA_InformationHeader_CboUnits
        /// <summary>
        /// An index of -1 is ignored, so clearing the selection keeps the last unit in TAHeader.
        /// </summary>
        private void cboUnits_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            if (cboUnits.SelectedIndex != -1)
            {
                TAHeader.strTempOption = cboUnits.Text.ToString();
            }
        }
        #endregion

        #region TA_InformationHeader_Model
        /// <summary>
        /// A blank model is stored as two spaces, which is why GetFileName trims it before testing.
        /// </summary>
        private void txtModel_TextChanged(object sender, System.EventArgs e)
        {
            if (txtModel.Text.ToString().Trim() == "")
            {
                TAHeader.strModel = "  ";
            }
            else
            {
                TAHeader.strModel = txtModel.Text.ToString();

            }
        }
        #endregion

        #region TA_InformationHeader_WorkOrder
        /// <summary>
        /// A blank work order is stored as an empty string.
        /// </summary>
        private void txtWorkOrder_TextChanged(object sender, System.EventArgs e)
        {
            if (txtWorkOrder.Text.ToString().Trim() == "")
            {
                TAHeader.strWorkOrder = "";
            }
            else
            {
                TAHeader.strWorkOrder = txtWorkOrder.Text.ToString();

            }
        }
        #endregion

        #region TA_InformationHeader_DatePicker

        /// <summary>
        /// Copies the time picker's full DateTime value, date part included, into TAHeader.
        /// </summary>
        private void dtpTime_ValueChanged(object sender, System.EventArgs e)
        {
            TAHeader.dtInspectionTime = dtpTime.Value;
        }
        #endregion

        #region TA_InformationHeader_Dealer
        /// <summary>
        ///Dealer code should be Alpha-Numeric. 
        /// </summary>   
        private void txtDealer_Leave(object sender, System.EventArgs e)
        {
            // Runs when focus leaves the dealer box. Empty text passes, because IsAlphaNumeric
            // returns true for it. Otherwise the user is warned, focus returns to the box and the
            // box is cleared, which stores two spaces through txtDealer_TextChanged.
            if (!IsAlphaNumeric(txtDealer.Text))
            {
                oTALanguage.ShowMessage(TACommonLangString.strMsgValidDealerCode);
                
                txtDealer.Focus();
                txtDealer.Text = "";
            }
        }


        /// <summary>
        /// A blank dealer code is stored as two spaces.
        /// </summary>
        private void txtDealer_TextChanged(object sender, System.EventArgs e)
        {
            if (txtDealer.Text.ToString().Trim() == "")
            {
                TAHeader.strDealer = "  ";

            }
            else
            {
                TAHeader.strDealer = txtDealer.Text.ToString();
            }
        }
        #endregion

        #region TA_InformationHeader_CustomerName
        /// <summary>
        /// A blank customer is stored as two spaces.
        /// </summary>
        private void txtCustomer_TextChanged(object sender, System.EventArgs e)
        {
            if (txtCustomer.Text.ToString().Trim() == "")
            {
                TAHeader.strCustomer = "  ";

            }
            else
            {
                TAHeader.strCustomer = txtCustomer.Text.ToString();

            }
        }
        #endregion

        #region TA_InformationHeader_Date
        /// <summary>
        /// Copies the date picker's value into TAHeader.dtInspectionDate.
        /// </summary>
        private void dtpDate_ValueChanged(object sender, System.EventArgs e)
        {
            TAHeader.dtInspectionDate = dtpDate.Value;

        }
        #endregion

        #region TA_InformationHeader_LoadInformation

        /// <summary>
        /// The order matters. The fields are filled from TAHeader, then images are loaded, then
        /// default combo selections are made (they replace what PopulateHeaderInfo set in the
        /// units, SMU and manufacturer boxes), then captions are applied, and focus goes to the
        /// serial number last.
        /// </summary>
        private void TAHeaderInformation_Load(object sender, System.EventArgs e)
        {
            try
            {
                lnkLabelHeader.TabStop = false;
                PopulateHeaderInfo();

                // Images are read from files in TACommon.strImages. A missing file throws, and the
                // catch skips every later step, including the defaults, captions and focus.
                imlHeaderImages.Images.Add(System.Drawing.Image.FromFile(TACommon.strImages + Path.DirectorySeparatorChar + TACommon.strBulletClGif));
                imlHeaderImages.Images.Add(System.Drawing.Image.FromFile(TACommon.strImages + Path.DirectorySeparatorChar + TACommon.strBulletOpGif));
                imlHeaderImages.Images.Add(System.Drawing.Image.FromFile(TACommon.strImages + Path.DirectorySeparatorChar + TACommon.strBulletGif));
                lnkLabelHeader.Image = System.Drawing.Image.FromFile(TACommon.strImages + Path.DirectorySeparatorChar + TACommon.strDownArrowGif);
                // The expanded height is set to 160 here, overriding the designer value. The link
                // handler toggles between 35 and 160.
                pnlHeader.Height = 160;
                lnkLabelHeader.Tag = TACommon.strExpanded;

                // Selecting index 0 fires the selection handlers, which store the first unit and
                // the first SMU option in TAHeader.
                cboUnits.SelectedIndex = 0;
                cboSMU.SelectedIndex = 0;
                // Set just before the manufacturer selection so that the startup selection runs no
                // serial-number validation on the still-empty box.
                bActivate = true;
                cboManufacturer.SelectedIndex = 0;
                // Disabled again here in case selecting index 0 did not change the selection and
                // so did not run the handler that disables it.
                txtSpecifyOther.Enabled = false;
                
                PaintScreenControls();

                // Set focus on serial number.
                SetFocusToSerialNumber();

            }
            catch (Exception ex)
            {
                ExceptionWriter.WriteToLog(2001, 3006, MethodBase.GetCurrentMethod().Name, ex.Message);
            }
        }
        #endregion

        #region TA_InformationHeader_OnlinkClick
        /// <summary>
        /// Toggles the header between expanded and collapsed. It swaps the arrow image, the Tag
        /// marker and the panel height, and resizes the tech-tip box in the navigation control.
        /// </summary>
        private void lnkLabelHeader_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
        {
            try
            {
                LinkLabel linkLabel = (LinkLabel)sender;
                // The Tag is read once. Both tests below compare this copy, so after the first
                // branch flips the Tag, the second branch does not also run in the same click.
                string strTagValue = linkLabel.Tag.ToString();

                if (strTagValue == TACommon.strExpanded)
                {
                    lnkLabelHeader.Image = System.Drawing.Image.FromFile(TACommon.strImages + Path.DirectorySeparatorChar + TACommon.strRightArrowGif);
                    lnkLabelHeader.Tag = TACommon.strCollapsed;
                    pnlHeader.Height = 35;
                    // Collapsing adds 20 to the tech-tip height, and expanding sets it back to
                    // 100. The size therefore does not keep growing over repeated toggles.
                    TANavigationInspection.rtbTechTip.Height += 20;

                }
                if (strTagValue == TACommon.strCollapsed)
                {
                    lnkLabelHeader.Image = System.Drawing.Image.FromFile(TACommon.strImages + Path.DirectorySeparatorChar + TACommon.strDownArrowGif);
                    lnkLabelHeader.Tag = TACommon.strExpanded;
                    pnlHeader.Height = 160;
                    TANavigationInspection.rtbTechTip.Height = 100;

                }
                // Places the navigation control 5 pixels below the header panel's new bottom edge.
                TANavigationInspection.Top = pnlHeader.Top + pnlHeader.Height + 5;
            }
            catch (Exception ex)
            {
                ExceptionWriter.WriteToLog(2001, 3006, MethodBase.GetCurrentMethod().Name, ex.Message);
            }
        }
        #endregion

        /// <summary>
        /// Reads the static flag, so every instance reports the same state. Within this file, only
        /// the two save methods change it, and only to false.
        /// </summary>
        public bool IsDirty()
        {
            return TAHeaderInformation.blnIsDirtyFlag;
        }

        /// <summary>
        /// blnClosing is set before Dispose, so it is already true while the child controls are
        /// being disposed.
        /// </summary>
        public void close()
        {
            TANavigationInspection.blnClosing = true;
            this.Dispose();
        }
        /// <summary>
        /// Reads the static refreshed flag that SaveTAFile checks before choosing a file name.
        /// </summary>
        public bool IsRefreshed()
        {
            return TAHeaderInformation.blnIsRefreshed;
        }
        /// <summary>
        /// Reads the template marker from analysis row 0 of TACommon.dsTA. Without the template
        /// column the data is treated as an inspection. A value that is not boolean makes
        /// Convert.ToBoolean throw.
        /// </summary>
        public bool IsTemplate()
        {
            if (TACommon.dsTA.Tables[TACommonDBString.strTblAnalysis].Columns.Contains(TACommonDBString.strFldTemplate))
                return Convert.ToBoolean(TACommon.dsTA.Tables[TACommonDBString.strTblAnalysis].Rows[0][TACommonDBString.strFldTemplate]);
            else
                return false;
        }

        #region TA_Forcefully_DateChange

        /// <summary>
        /// The calendar has closed, so leaving is allowed again.
        /// </summary>
        private void dtpDate_CloseUp(object sender, System.EventArgs e)
        {
            blnAllowLeave = true;
        }

        /// <summary>
        /// Leaving is blocked while the calendar dropdown is open.
        /// </summary>
        private void dtpDate_DropDown(object sender, System.EventArgs e)
        {
            blnAllowLeave = false;
        }

        #endregion


        /// <summary>
        /// True only when TAHeader holds exactly an empty string. The serial handler stores that
        /// for any blank or whitespace-only text.
        /// </summary>
        public bool IsSerialNumberEmpty()
        {
            bool blnIsEmpty = false;
            if (TAHeader.strSerialNo == "".ToString())
            {
                blnIsEmpty = true;
            }
            return blnIsEmpty;
        }

        /// <summary>
        /// True when no product family is selected in the navigation control's combo.
        /// </summary>
        public bool IsProductFamilyEmpty()
        {
            bool blnIsEmpty = false;
            if (TANavigationInspection.cboProductTypes.SelectedIndex == -1)
            {
                blnIsEmpty = true;
            }
            return blnIsEmpty;
        }

        public void SetFocusToSerialNumber()
        {
           txtSerialNo.Focus();
        }

        /// <summary>
        /// Validates the serial number when focus leaves the box and repopulates the navigation
        /// control if the number changed. For the manufacturer equal to TACommon.strManufacturer,
        /// the rules are strict. For any other manufacturer, only the product combo is refreshed.
        /// </summary>
        private void txtSerialNo_Leave(object sender, System.EventArgs e)
        {
            String strSN = txtSerialNo.Text.Trim();
            // SelectedItem must not be null here. Load selects index 0 before the user can reach
            // this box.
            if (cboManufacturer.SelectedItem.Equals(TACommon.strManufacturer))
            {
                if (strSN.Length == 0)
                {
                    return;
                }

                // A number of one or two characters is cleared and focus is returned. Empty text
                // has already returned above without a message.
                if (strSN.Length < 3)
                {
                    oTALanguage.ShowMessage("Serial number must have a length \nof at least three characters (Example: 1LW).");
                    
                    txtSerialNo.Text = "";
                    SetFocusToSerialNumber();
                    return;
                }
                else if (strSN.Length >= 3)             
                {
                    // An invalid number keeps its text, so the user can correct it instead of
                    // retyping it.
                    if (!IsValidCATSerialNumber(strSN))
                    {
                        oTALanguage.ShowMessage("'" + strSN + "' is not a valid Bellatec serial number.\nPlease verify the serial number or manufacturer.");
                        SetFocusToSerialNumber();
                        return;
                    }
                    else if (TACommon.strLastSerialNoPopulate != txtSerialNo.Text.Trim())
                    {
                        // The new-session flag is reset only on this branch. The
                        // other-manufacturer branch leaves it unchanged.
                        TACommon.blnNewSessionByUser = false;
                        TANavigationInspection.PopulateProductCombo();
                        TANavigationInspection.PopulateInspectionTreeView();
                        TACommon.strLastSerialNoPopulate = txtSerialNo.Text.Trim();
                    }
                }
            }
            else
            {
                if (strSN.Length == 0)
                {
                    return;
                }

                // For another manufacturer, only the product combo is refreshed and the inspection
                // tree is left as it is.
                if (TACommon.strLastSerialNoPopulate != txtSerialNo.Text.Trim())
                {
                    TANavigationInspection.PopulateProductCombo();
                    TACommon.strLastSerialNoPopulate = txtSerialNo.Text.Trim();
                }
            }
        }
        /// <summary>
        /// Three checks run in order: serial number, product family, then the navigation grid's row
        /// check. The first failure stops the rest. The first two show a message and move focus,
        /// while the grid check shows nothing from here.
        /// </summary>
        public bool CanSave()
        {
            if (IsSerialNumberEmpty())
            {
               oTALanguage.ShowMessage(TACommonLangString.strMsgSaveEnterSN);
               
               SetFocusToSerialNumber();
                
                return false;
            }
            if (IsProductFamilyEmpty())
            {
                oTALanguage.ShowMessage(TACommonLangString.strMsgEnterPF);
                

                TANavigationInspection.cboProductTypes.Focus();
                
                return false;
            }
           
          // Runs the navigation grid's row validation with true as its argument, and a false
          // result blocks the save.
          if (!TANavigationInspection.DataGrid_ValidateRowChange(true))
            {
                return false;
            }
           return true;
           
        }
        /// <summary>
        /// Only passes on to the navigation control's BeforeSave.
        /// </summary>
        public void MoveFocus()
        {
            TANavigationInspection.BeforeSave();

        }
        /// <summary>
        /// For the two message codes tested, Ctrl+C copies the whole text of the focused box,
        /// ignoring any partial selection. This covers only the six listed boxes. Base processing
        /// runs afterwards in every case.
        /// </summary>
        protected override bool ProcessCmdKey(ref Message msg, Keys keyData)
        {
            if ((msg.Msg == 256) || (msg.Msg == 260))
            {
                if ((Keys.C | Keys.Control) == keyData)
                {
                    switch (this.ActiveControl.Name.ToString())
                    {
                        case "txtSerialNo":
                            Clipboard.SetDataObject(txtSerialNo.Text.ToString());
                            break;
                        case "txtModel":
                            Clipboard.SetDataObject(txtModel.Text.ToString());
                            break;
                        case "txtInspector":
                            Clipboard.SetDataObject(txtInspector.Text.ToString());
                            break;
                        case "txtWorkOrder":
                            Clipboard.SetDataObject(txtWorkOrder.Text.ToString());
                            break;
                        case "txtDealer":
                            Clipboard.SetDataObject(txtDealer.Text.ToString());
                            break;
                        case "txtCustomer":
                            Clipboard.SetDataObject(txtCustomer.Text.ToString());
                            break;
                    }
                }
            }

            return base.ProcessCmdKey(ref msg, keyData);
        }

        /// <summary>
        /// Same key filter as the temperature box: digits, TACommon.strDot and backspace only.
        /// </summary>
        private void txtSMU_KeyPress(object sender, KeyPressEventArgs e)
        {
            if (Char.IsNumber(e.KeyChar) || ((e.KeyChar.ToString()) == TACommon.strDot) || (e.KeyChar == (char)8))
            {
                e.Handled = false;
            }
            else
            {
                e.Handled = true;

            }
        }

        #region Newly Added Methods
        /// <summary>
        /// Returns false for more than eight characters. Otherwise the first three characters must
        /// be ASCII letters or digits and every later character must be a digit. "1LW12345" is
        /// true, "1LW1234A" is false and "1-W12" is false. Callers in this file pass at least three
        /// characters.
        /// </summary>
        public bool IsValidCATSerialNumber(string strSNPfxRange)
        {
            bool blnIsValid = false;
            bool blnPrefixAlphaNum = true;
            bool blnPrefixNum = true;
            if (strSNPfxRange.Length > 8)
            {
                return false;
            }
            char[] chrSNPfxRange = strSNPfxRange.ToCharArray(0, strSNPfxRange.Length);
            // Strictly validate the prefix of SN/PIN as AlphaNumeric
            for (int intcntr = 0; intcntr < 3; intcntr++)
            {
                if ((chrSNPfxRange[intcntr] < 'A' || chrSNPfxRange[intcntr] > 'Z') && (chrSNPfxRange[intcntr] < 'a' || chrSNPfxRange[intcntr] > 'z') && (chrSNPfxRange[intcntr] < '0' || chrSNPfxRange[intcntr] > '9'))
                {
                    blnPrefixAlphaNum = false;
                }
            }
            //Strictly validate the range of SN/PIN as Numeric
            for (int intcntr = 3; intcntr < strSNPfxRange.Length; intcntr++)
            {
                // Any non-digit after the prefix marks the whole number invalid, and a number of
                // exactly three characters has no range to check.
                if (chrSNPfxRange[intcntr] < '0' || chrSNPfxRange[intcntr] > '9')
                {
                    blnPrefixNum = false;
                }
            }
            //If either the prefix or the range validation fails return False
            if ((blnPrefixAlphaNum == true) && (blnPrefixNum != false))
            {
                // Both the prefix check and the range check must pass for the number to be valid.
                blnIsValid = true;
            }
            else
            {
                blnIsValid = false;
            }
            return blnIsValid;
        }

        /// <summary>
        /// True when every character is an ASCII letter or digit, with no length limit. An empty
        /// string is true.
        /// </summary>
        public bool IsValidNonCATSerialNumber(string strSNPfxRange)
        {
            bool blnIsValid = true;
            char[] chrSNPfxRange = strSNPfxRange.ToCharArray(0, strSNPfxRange.Length);

            // Strictly validate the prefix of SN/PIN as AlphaNumeric
            for (int intcntr = 0; intcntr < strSNPfxRange.Length; intcntr++)
            {
                if ((chrSNPfxRange[intcntr] < 'A' || chrSNPfxRange[intcntr] > 'Z') && (chrSNPfxRange[intcntr] < 'a' || chrSNPfxRange[intcntr] > 'z') && (chrSNPfxRange[intcntr] < '0' || chrSNPfxRange[intcntr] > '9'))
                {
                    blnIsValid = false;
                }
            }
            return blnIsValid;
        }

        /// <summary>
        /// Runs on every manufacturer selection. Index 0 clears and disables Specify. Index 1
        /// enables it. Outside the startup selection, both cases then validate the current serial
        /// number against the new manufacturer's rule.
        /// </summary>
        private void cboManufacturer_SelectedValueChanged(object sender, System.EventArgs e)
        {
            String strSN = txtSerialNo.Text.Trim();
            // Clearing Specify fires its handler, which sets TAHeader.strSpecifyOtherManufacturer
            // to an empty string.
            if (cboManufacturer.SelectedIndex == 0)
            {
                txtSpecifyOther.Text = "";
                txtSpecifyOther.Enabled = false;

                // Unlike txtSerialNo_Leave, an empty serial number counts as too short here, so
                // switching to index 0 with an empty box shows the length message.
                if (!bActivate)
                {
                    if (strSN.Length < 3)
                    {
                        oTALanguage.ShowMessage("Serial number must have a length \nof at least three characters (Example:1LW).");
                        
                        txtSerialNo.Text = "";
                        SetFocusToSerialNumber();
                        
                    }
                    else if (strSN.Length >= 3)
                    {
                        if (!IsValidCATSerialNumber(strSN))
                        {
                            oTALanguage.ShowMessage("'" + strSN + "' is not a valid Bellatec serial number.\nPlease verify the serial number or manufacturer.");
                            SetFocusToSerialNumber();
                        }

                    }
                }
            }
            else if (cboManufacturer.SelectedIndex == 1)
            {
                // Index 1 only enables Specify and requires every serial character to be an ASCII
                // letter or digit. An empty serial number passes.
                txtSpecifyOther.Enabled = true;
                if (!bActivate)
                {

                    if (!IsValidNonCATSerialNumber(strSN))
                    {
                        oTALanguage.ShowMessage("'" + strSN + "' is not a valid Bellatec serial number.\nPlease verify the serial number or manufacturer.");
                        SetFocusToSerialNumber();
                    }

                }
            }
            // Cleared after every run, so only the first selection after Load is exempt from
            // validation.
            bActivate = false;
        }



        #endregion NewlyAddedMethods

        /// <summary>
        /// Stores the selected manufacturer in TAHeader. The serial box is limited to 8 characters
        /// for TACommon.strManufacturer, matching IsValidCATSerialNumber's limit, and to 20
        /// otherwise. MaxLength only limits new input, so longer text already in the box stays.
        /// </summary>
        private void cboManufacturer_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            if (cboManufacturer.SelectedIndex != -1)
            {
                TAHeader.strCboManufacturer = cboManufacturer.Text.ToString();
                if (TAHeader.strCboManufacturer == TACommon.strManufacturer)
                {
                    txtSerialNo.MaxLength = 8;
                }
                else
                {
                    txtSerialNo.MaxLength = 20;
                }
            }
        }

        /// <summary>
        /// Blank Specify text is stored as an empty string.
        /// </summary>
        private void txtSpecifyOther_TextChanged(object sender, System.EventArgs e)
        {
            if (txtSpecifyOther.Text.ToString().Trim() == "")
            {
                TAHeader.strSpecifyOtherManufacturer = "";
            }
            else
            {
                TAHeader.strSpecifyOtherManufacturer = txtSpecifyOther.Text.ToString();
            }
        }

        /// <summary>
        /// An empty box sets the SMU to 0, not null as the temperature does. Text that fails to
        /// parse clears the box, which fires this handler again and sets 0.
        /// </summary>
        private void txtSMU_TextChanged(object sender, System.EventArgs e)
        {
            try
            {
                if (txtSMU.Text.ToString().Trim() != "")
                {
                    if (txtSMU.Text.ToString().Trim() == "")
                    {
                        TAHeader.decSMU = null;
                    }


                    else if (txtSMU.Text.ToString().Trim() != "")
                    {
                        TAHeader.decSMU = decimal.Parse(txtSMU.Text.ToString());
                    }
                }
                else
                {
                    TAHeader.decSMU = 0;
                }
            }
            catch (Exception)
            {
                txtSMU.Text = "";
            }

        }

        /// <summary>
        /// An index of -1 is ignored, so clearing the selection keeps the last SMU unit.
        /// </summary>
        private void cboSMU_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            if (cboSMU.SelectedIndex != -1)
                TAHeader.strSMUOption = cboSMU.Text.ToString();

        }

        /// <summary>
        /// Leaving the last header field moves focus into the navigation control's product-family
        /// combo.
        /// </summary>
        private void cboSMU_Leave(object sender, System.EventArgs e)
        {
            TANavigationInspection.SetFocusToProductFamilyComboBox();

        }

        #region OpenFile
        /// <summary>
        /// opens a xml data file
        /// </summary>
        public void OpenFile()
        {
            try
            {
                // The starting folder is read from the setting strRegKeyXMLLoc, with
                // TACommon.strConfigPath passed as the second argument.
                string strDefaultFileLocation = TACommon.settings.GetSetting(TACommon.strRegKeyXMLLoc, TACommon.strConfigPath);
                // With unsaved changes, the user is offered a save first. Answering No, or
                // cancelling inside SaveTAFile, still goes on to the open dialog.
                if (IsDirty())
                {
                    string strMessageSaveData = oTALanguage.RetrieveCaption(TACommonLangString.strMsgSaveData) ;
                    if (MessageBox.Show(this, strMessageSaveData, oTALanguage.RetrieveCaption(
                        TACommonLangString.strTA), MessageBoxButtons.YesNo) ==
                        DialogResult.Yes)
                        SaveTAFile();
                }
                OpenFileDialog open_ta_file = new OpenFileDialog();
                open_ta_file.InitialDirectory = strDefaultFileLocation;
                open_ta_file.Filter = "TA files (*.ta; *.tat; *.xml)|*.ta; *.tat; *.xml|All files (*.*)|*.*";
                open_ta_file.FilterIndex = 1;
                open_ta_file.RestoreDirectory = true;
                // Preselects the current file name in the dialog.
                open_ta_file.FileName = strCurrentFilename;

                if (open_ta_file.ShowDialog() == DialogResult.OK)
                {
                    // strCurrentFilename is set before loading. PopulateDataFileOpen handles its
                    // own errors, so the folder is remembered even when the load fails.
                    strCurrentFilename = open_ta_file.FileName;
                    PopulateDataFileOpen(open_ta_file.FileName);
                    System.IO.FileInfo file = new System.IO.FileInfo(open_ta_file.FileName);
                    TACommon.settings.PutSetting(TACommon.strRegKeyXMLLoc, file.DirectoryName);
                }
            }
            catch (Exception ex)
            {
                ExceptionWriter.WriteToLog(2001, 3005, MethodBase.GetCurrentMethod().Name, ex.Message);
            }
        }
        #endregion
        #region SaveTAFile
        /// <summary>
        /// Saves the TA file
        /// </summary>
        public void SaveTAFile()
        {
            // Passing false means GetFileName uses serial-number naming and shows no category
            // dialog.
            bool blnSaveAs = false;
            // check all inputs are supplied, else return.
            if (!CanSave())
                return;

            // check for Refresh situation.
            if (IsRefreshed())
            {
                // After a refresh, the current file name is forgotten so that the save dialog
                // below is shown.
                strCurrentFilename = "";
            }

            bIsTemplate = false;
            // A template, or a session with no file name yet, always goes through the save dialog.
            // The write itself uses SaveFile, so the file written has no template attribute.
            bIsTemplate = IsTemplate();

            // Save xml file at the last saved location.
            try
            {
                string sAppPath = TACommon.settings.GetSetting(TACommon.strRegKeyXMLLoc, TACommon.strConfigPath);
                // The remembered folder is created if it is missing, because the dialog starts
                // there.
                if (!Directory.Exists(sAppPath))
                {
                    Directory.CreateDirectory(sAppPath);
                }

                // check for unsaved current file.
                if ((bIsTemplate == true) || (string.IsNullOrEmpty(strCurrentFilename)))
                {
                    // The suggested name has the form serial plus MMddyyyy date stamp, without an
                    // extension.
                    string strfilename = GetFileName(blnSaveAs);               

                    SaveFileDialog ofdlog = new SaveFileDialog();
                    ofdlog.InitialDirectory = sAppPath;
                    ofdlog.Filter = "(*.ta)|*.ta|(*.tat)|*.tat|(*.xml)|*.xml|(*.*)|*.*";
                    ofdlog.FilterIndex = 1;
                    ofdlog.RestoreDirectory = true;
                    ofdlog.FileName = strfilename;

                    // OK stores the chosen path and its folder. Cancel empties the current name
                    // and returns, so the next save asks again.
                    if (ofdlog.ShowDialog() == DialogResult.OK)
                    {
                        strCurrentFilename = ofdlog.FileName;
                        strfilename = ofdlog.FileName;
                        System.IO.FileInfo file = new System.IO.FileInfo(ofdlog.FileName);
                        sAppPath = file.DirectoryName;
                        
                    }
                    else
                    {
                        strCurrentFilename = "";
                        return;
                    }

                }
                // SaveFile handles its own errors, so the folder is stored even if the write
                // failed.
                if (!string.IsNullOrEmpty(strCurrentFilename))
                {
                    SaveFile(strCurrentFilename);
                    TACommon.settings.PutSetting(TACommon.strRegKeyXMLLoc, sAppPath);
                }
            }
            catch (Exception ex)
            {
                ExceptionWriter.WriteToLog(2001, 3005, MethodBase.GetCurrentMethod().Name, ex.Message);
            }
        }
        #endregion
        #region Save File As TA/TAT
        /// <summary>
        /// Saves the file as TA/TAT
        /// </summary>
        public void SaveAs(SaveFileTypes eType)
        {
            // Maps the requested type to the template flag used for file naming. Any value other
            // than the two named ones is named like an inspection, but the filter and writer below
            // test eType == TAInspection, so such a value is saved with SaveTemplateFile.
            bool blnIsTemplate;

            switch (eType)
            {
                case SaveFileTypes.TAInspection:
                    blnIsTemplate = false;
                    break;
                case SaveFileTypes.TATemplate:
                    blnIsTemplate = true;
                    break;
                default:
                    blnIsTemplate = false;
                    break;
            }

            // check all inputs are supplied, else return.
            if (!CanSave())
                return;

            // Save xml file at the last saved location.
            try
            {
                // Unlike SaveTAFile, this method does not create the folder if it is missing.
                string sAppPath = TACommon.settings.GetSetting(TACommon.strRegKeyXMLLoc, TACommon.strConfigPath);

                // Not necessary to validate for the directory. Because the filename is embedded with the path.
                string strfilename = GetFileName(blnIsTemplate);
                
                SaveFileDialog ofdlog = new SaveFileDialog();
                ofdlog.InitialDirectory = sAppPath;
                // A template can only be saved with the .tat filter, while an inspection offers
                // all four.
                if (eType == SaveFileTypes.TAInspection)
                    ofdlog.Filter = "(*.ta)|*.ta|(*.tat)|*.tat|(*.xml)|*.xml|(*.*)|*.*";
                else
                    ofdlog.Filter = "(*.tat)|*.tat";
                ofdlog.FilterIndex = 1;
                ofdlog.RestoreDirectory = true;
                ofdlog.FileName = strfilename;

                // OK stores the path and its folder. Cancel empties the current name and returns
                // without writing.
                if (ofdlog.ShowDialog() == DialogResult.OK)
                {
                    strCurrentFilename = ofdlog.FileName;
                    strfilename = ofdlog.FileName;
                    System.IO.FileInfo file = new System.IO.FileInfo(ofdlog.FileName);
                    sAppPath = file.DirectoryName;

                }
                else
                {
                    strCurrentFilename = "";
                    return;
                }

                if (!string.IsNullOrEmpty(strCurrentFilename))
                {
                    // An inspection is written with SaveFile and a template with SaveTemplateFile.
                    // Both handle their own errors.
                    if (eType == SaveFileTypes.TAInspection)
                        SaveFile(strCurrentFilename);
                    else
                        SaveTemplateFile(strCurrentFilename);
                    // The chosen folder becomes the default for later dialogs.
                    TACommon.settings.PutSetting(TACommon.strRegKeyXMLLoc, sAppPath);
                }
            }
            catch (Exception ex)
            {
                ExceptionWriter.WriteToLog(2001, 3005, MethodBase.GetCurrentMethod().Name, ex.Message);
            }
        }
        #endregion

        #region Load Search Dialog
        /// <summary>
        /// Call the Search Dialog and load data file.
        /// </summary>
        public void LoadSearchDialog()
        {
            // Shows the search form modally, owned by this control. Afterwards it loads the file
            // named in TACommon.searchFile, but only if that name is set and the file exists.
            try
            {
                frmSearch oForm = new frmSearch();
                
                oForm.ShowDialog(this);
                
                if (!String.IsNullOrEmpty(TACommon.searchFile) && File.Exists(TACommon.searchFile))
                    PopulateDataFileOpen(TACommon.searchFile);
            }
            catch (Exception ex)
            {
                ExceptionWriter.WriteToLog(2001, 3005, MethodBase.GetCurrentMethod().Name, ex.Message);
            }
        }
        #endregion
    }
}
