/*
 * Edits one truck record in a WinForms user control by binding text boxes, a cab-type combo box, a
 * delivery-date picker and a checkbox to columns of the assigned Truck's TruckTable. Assigning
 * Truck first removes all old bindings and Validated handlers and then adds new ones, so switching
 * records never stacks duplicate handlers. Whenever a bound control raises Validated, its value is
 * committed to the table through EndEdit. Labels and the cab-type list are localized through
 * LanguageManager on Load and whenever CurrentLanguage is set. The delivery-date checkbox switches
 * between the date picker and a read-only placeholder box.
 */
#region

using System.Data;
using System.Windows.Forms;
using AxWSPELLLib;
using Bellatec.ServiceReport.BusinessLayer;
using Bellatec.ServiceReport.Utility;

#endregion

namespace Bellatec.ServiceReport.UserControls
{
    internal class TruckUC : BaseUserCtrl
    {
        #region Constants

        private const string LBL_TRUCKINFO = "str-TRUCKINFO";
        private const string LBL_VIN = "str-VIN";
        private const string LBL_CABTYPE = "str-CABTYPE";
        private const string LBL_VEHICLECONFIG = "str-VEHICLECONFIG";
        private const string LBL_DELIVERYDATE = "str-DELIVERYDATE";
        private const string LBL_MANUFACTURER = "str-TRUCKMAKE";
        private const string LBL_MODEL = "str-TRUCKMODEL";
        private const string LBL_NOTINSERVICE = "str-NOTINSERVICE";
        private const string LBL_CABTYPE_SC = "str-CABTYPE_SC";
        private const string LBL_CABTYPE_MC = "str-CABTYPE_MC";
        private const string LBL_CABTYPE_BU = "str-CABTYPE_BU";
        private const string LBL_CABTYPE_CO = "str-CABTYPE_CO";
        private const string LBL_CABTYPE_SP = "str-CABTYPE_SP";
        private const string LBL_CABTYPE_CV = "str-CABTYPE_CV";
        private const string LBL_CABTYPE_MH = "str-CABTYPE_MH";
        private const string LBL_CABTYPE_RV = "str-CABTYPE_RV";

        private const int SPELL_CHECKER_CANCEL = -17;

        #endregion

        #region Instance Fields

        private FrmTextBoxCustom txtVehicleConfig;
        private Label lblVehicleConfig;
        private Label lblCabType;
        private FrmTextBoxCustom txtVIN;
        private Label lblVIN;
        private DateTimePicker dtpDeliveryDate;
        private Label lblDeliveryDate;
        private FrmTextBoxCustom txtManufacturer;
        private FrmTextBoxCustom txtModel;
        private Label lblManufacturer;
        private Label lblModel;
        private ComboBox cboCabType;
        private CheckBox checkBoxDeliveryDate;
        private TextBox txtDeliveryDate;
        private System.ComponentModel.IContainer components;

        private Truck mTruck;
        /// <summary>
        /// SetLabelNames reads its labels through LanguageManager and never reads this field.
        /// </summary>
        private Language mCurrentLanguage = new Language("English", "09", "0009", true);

        #endregion

        #region Constructors

        public TruckUC()
        {
            InitializeComponent();
        }

        #endregion

        #region Finalizers

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #endregion

        #region Event Handlers

        /// <summary>
        /// If label setup throws, the exception is written to the database log and not rethrown, so
        /// the control still shows its designer-time English text.
        /// </summary>
        private void TruckCtrl_Load(object sender, System.EventArgs e)
        {
            try
            {
                SetLabelNames();
            }
            catch (System.Exception ex)
            {
                ExceptionWriter.WriteToDBLog(2020, 3008, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message);
            }
        }

        #endregion

        #region Instance Properties

        /// <summary>
        /// Replaces the designer's fixed text with localized labels and rebuilds the cab-type list
        /// so its display names match the current language. The help file is registered only when
        /// the registry returns a non-empty path.
        /// </summary>
        public void SetLabelNames()
        {
            lblSectionTitle.Text = LanguageManager.GetCurrentLanguageLabel(LBL_TRUCKINFO);
            lblVIN.Text = LanguageManager.GetCurrentLanguageLabel(LBL_VIN);
            lblCabType.Text = LanguageManager.GetCurrentLanguageLabel(LBL_CABTYPE);
            lblVehicleConfig.Text = LanguageManager.GetCurrentLanguageLabel(LBL_VEHICLECONFIG);
            lblDeliveryDate.Text = LanguageManager.GetCurrentLanguageLabel(LBL_DELIVERYDATE);
            lblManufacturer.Text = LanguageManager.GetCurrentLanguageLabel(LBL_MANUFACTURER);
            lblModel.Text = LanguageManager.GetCurrentLanguageLabel(LBL_MODEL);
            txtDeliveryDate.Text = LanguageManager.GetCurrentLanguageLabel(LBL_NOTINSERVICE);

            SetCabTypeDataSource();

            var helpFilePath = RegHelper.GetHelpFilePath();
            if (helpFilePath != string.Empty)
            {
                helpProvider.HelpNamespace = RegHelper.GetHelpFilePath();
                helpProvider.SetHelpKeyword(grpContainer, "1200");
                helpProvider.SetHelpNavigator(grpContainer, HelpNavigator.Index);
                helpProvider.SetShowHelp(grpContainer, true);
                helpProvider.SetShowHelp(this, true);
            }
        }

        /// <summary>
        /// The setter always clears the old bindings before binding again. Assigning null leaves
        /// every control unbound.
        /// </summary>
        public Truck Truck
        {
		    get
		    {
		        return mTruck;
		    }
		    set
		    {
		        mTruck = value;
		        ClearDataBinding();
                if (mTruck != null)
                {
                    SetDataBinding();
                }
            }
        }


        /// <summary>
        /// Identifies this control to the base class as the truck section.
        /// </summary>
        protected override UserInterface UserInterfaceModule
		{
            get
		    {
                return UserInterface.Truck;
		    }
		}

        /// <summary>
        /// Setting the language relabels the control at once, including the cab-type list.
        /// </summary>
        public Language CurrentLanguage
        {
		    get
		    {
		        return mCurrentLanguage;
		    }
		    set
		    {
		        mCurrentLanguage = value;
                SetLabelNames();
		    }
		}
        #endregion

        #region Methods

        private void InitializeComponent()
        {
            this.txtVehicleConfig = new FrmTextBoxCustom();
            this.lblVehicleConfig = new System.Windows.Forms.Label();
            this.lblCabType = new System.Windows.Forms.Label();
            this.txtVIN = new FrmTextBoxCustom();
            this.lblVIN = new System.Windows.Forms.Label();
            this.dtpDeliveryDate = new System.Windows.Forms.DateTimePicker();
            this.lblDeliveryDate = new System.Windows.Forms.Label();
            this.txtManufacturer = new FrmTextBoxCustom();
            this.txtModel = new FrmTextBoxCustom();
            this.lblManufacturer = new System.Windows.Forms.Label();
            this.lblModel = new System.Windows.Forms.Label();
            this.cboCabType = new System.Windows.Forms.ComboBox();
            this.checkBoxDeliveryDate = new System.Windows.Forms.CheckBox();
            this.txtDeliveryDate = new System.Windows.Forms.TextBox();
            this.grpContainer.SuspendLayout();
            this.SuspendLayout();
            // 
            // grpContainer
            // 
            this.grpContainer.Controls.Add(this.checkBoxDeliveryDate);
            this.grpContainer.Controls.Add(this.cboCabType);
            this.grpContainer.Controls.Add(this.lblModel);
            this.grpContainer.Controls.Add(this.lblManufacturer);
            this.grpContainer.Controls.Add(this.txtModel);
            this.grpContainer.Controls.Add(this.txtManufacturer);
            this.grpContainer.Controls.Add(this.dtpDeliveryDate);
            this.grpContainer.Controls.Add(this.lblDeliveryDate);
            this.grpContainer.Controls.Add(this.txtVehicleConfig);
            this.grpContainer.Controls.Add(this.txtVIN);
            this.grpContainer.Controls.Add(this.lblVehicleConfig);
            this.grpContainer.Controls.Add(this.lblVIN);
            this.grpContainer.Controls.Add(this.lblCabType);
            this.grpContainer.Controls.Add(this.txtDeliveryDate);
            this.grpContainer.Size = new System.Drawing.Size(885, 168);
            // 
            // lblSectionTitle
            // 
            this.lblSectionTitle.Text = "      Truck Information";
            // 
            // txtVehicleConfig
            // 
            this.txtVehicleConfig.AcceptsReturn = true;
            this.txtVehicleConfig.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtVehicleConfig.Location = new System.Drawing.Point(120, 117);
            this.txtVehicleConfig.MaxLength = 50;
            this.txtVehicleConfig.Name = "txtVehicleConfig";
            this.txtVehicleConfig.Size = new System.Drawing.Size(200, 21);
            this.txtVehicleConfig.TabIndex = 9;
            // 
            // lblVehicleConfig
            // 
            this.lblVehicleConfig.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblVehicleConfig.Location = new System.Drawing.Point(6, 112);
            this.lblVehicleConfig.Name = "lblVehicleConfig";
            this.lblVehicleConfig.Size = new System.Drawing.Size(98, 28);
            this.lblVehicleConfig.TabIndex = 8;
            this.lblVehicleConfig.Text = "Vehicle Config";
            this.lblVehicleConfig.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // lblCabType
            // 
            this.lblCabType.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblCabType.Location = new System.Drawing.Point(368, 72);
            this.lblCabType.Name = "lblCabType";
            this.lblCabType.Size = new System.Drawing.Size(90, 32);
            this.lblCabType.TabIndex = 6;
            this.lblCabType.Text = "Cab Type";
            this.lblCabType.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // txtVIN
            // 
            this.txtVIN.AcceptsReturn = true;
            this.txtVIN.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtVIN.Location = new System.Drawing.Point(120, 77);
            this.txtVIN.MaxLength = 30;
            this.txtVIN.Name = "txtVIN";
            this.txtVIN.Size = new System.Drawing.Size(200, 21);
            this.txtVIN.TabIndex = 5;
            // 
            // lblVIN
            // 
            this.lblVIN.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblVIN.Location = new System.Drawing.Point(9, 72);
            this.lblVIN.Name = "lblVIN";
            this.lblVIN.Size = new System.Drawing.Size(95, 28);
            this.lblVIN.TabIndex = 4;
            this.lblVIN.Text = "VIN";
            this.lblVIN.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // dtpDeliveryDate
            // 
            this.dtpDeliveryDate.CustomFormat = "dd/mm/yyyy";
            this.dtpDeliveryDate.Format = System.Windows.Forms.DateTimePickerFormat.Short;
            this.dtpDeliveryDate.Location = new System.Drawing.Point(474, 116);
            this.dtpDeliveryDate.Name = "dtpDeliveryDate";
            this.dtpDeliveryDate.Size = new System.Drawing.Size(93, 21);
            this.dtpDeliveryDate.TabIndex = 13;
            // 
            // lblDeliveryDate
            // 
            this.lblDeliveryDate.Location = new System.Drawing.Point(386, 112);
            this.lblDeliveryDate.Name = "lblDeliveryDate";
            this.lblDeliveryDate.Size = new System.Drawing.Size(72, 28);
            this.lblDeliveryDate.TabIndex = 10;
            this.lblDeliveryDate.Text = "Delivery Date";
            this.lblDeliveryDate.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // txtManufacturer
            // 
            this.txtManufacturer.AcceptsReturn = true;
            this.txtManufacturer.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtManufacturer.Location = new System.Drawing.Point(120, 37);
            this.txtManufacturer.MaxLength = 50;
            this.txtManufacturer.Name = "txtManufacturer";
            this.txtManufacturer.Size = new System.Drawing.Size(200, 21);
            this.txtManufacturer.TabIndex = 1;
            // 
            // txtModel
            // 
            this.txtModel.AcceptsReturn = true;
            this.txtModel.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtModel.Location = new System.Drawing.Point(474, 37);
            this.txtModel.MaxLength = 50;
            this.txtModel.Name = "txtModel";
            this.txtModel.Size = new System.Drawing.Size(208, 21);
            this.txtModel.TabIndex = 3;
            // 
            // lblManufacturer
            // 
            this.lblManufacturer.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblManufacturer.Location = new System.Drawing.Point(12, 32);
            this.lblManufacturer.Name = "lblManufacturer";
            this.lblManufacturer.Size = new System.Drawing.Size(92, 28);
            this.lblManufacturer.TabIndex = 0;
            this.lblManufacturer.Text = "Truck Make";
            this.lblManufacturer.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // lblModel
            // 
            this.lblModel.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblModel.Location = new System.Drawing.Point(365, 32);
            this.lblModel.Name = "lblModel";
            this.lblModel.Size = new System.Drawing.Size(93, 32);
            this.lblModel.TabIndex = 2;
            this.lblModel.Text = "Truck Model";
            this.lblModel.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // cboCabType
            // 
            this.cboCabType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboCabType.FormattingEnabled = true;
            this.cboCabType.Location = new System.Drawing.Point(474, 77);
            this.cboCabType.Name = "cboCabType";
            this.cboCabType.Size = new System.Drawing.Size(167, 21);
            this.cboCabType.TabIndex = 7;
            // 
            // checkBoxDeliveryDate
            // 
            this.checkBoxDeliveryDate.AutoSize = true;
            this.checkBoxDeliveryDate.Location = new System.Drawing.Point(365, 120);
            this.checkBoxDeliveryDate.Name = "checkBoxDeliveryDate";
            this.checkBoxDeliveryDate.Size = new System.Drawing.Size(15, 14);
            this.checkBoxDeliveryDate.TabIndex = 12;
            this.checkBoxDeliveryDate.UseVisualStyleBackColor = true;
            this.checkBoxDeliveryDate.CheckedChanged += new System.EventHandler(this.checkBoxDeliveryDate_CheckedChanged);
            // 
            // txtDeliveryDate
            // 
            this.txtDeliveryDate.Location = new System.Drawing.Point(474, 116);
            this.txtDeliveryDate.Name = "txtDeliveryDate";
            this.txtDeliveryDate.ReadOnly = true;
            this.txtDeliveryDate.Size = new System.Drawing.Size(93, 21);
            this.txtDeliveryDate.TabIndex = 14;
            this.txtDeliveryDate.Text = "Not in Service";
            this.txtDeliveryDate.Visible = false;
            // 
            // TruckUC
            // 
            this.Name = "TruckUC";
            this.Size = new System.Drawing.Size(885, 200);
            this.Load += new System.EventHandler(this.TruckCtrl_Load);
            this.grpContainer.ResumeLayout(false);
            this.grpContainer.PerformLayout();
            this.ResumeLayout(false);

        }

        /// <summary>
        /// Binds each control to the current row of the truck table through the form's
        /// BindingContext. SelectedValue matches the stored codes such as "SC", which relies on
        /// SetCabTypeDataSource having set ValueMember.
        /// </summary>
        private void SetDataBinding()
        {
            DataTable table = mTruck.TruckTable;
            txtVIN.DataBindings.Add("Text", table, "VIN");

            cboCabType.DataBindings.Add("SelectedValue", table, "CabType");
            
            txtVehicleConfig.DataBindings.Add("Text", table, "VehicleConfig");

            dtpDeliveryDate.DataBindings.Add("Value", table, "DeliveryDate");

            txtManufacturer.DataBindings.Add("Text", table, "Manufacturer");

            txtModel.DataBindings.Add("Text", table, "Model");

            // Checked cannot accept DBNull, so a Format handler converts a null DeliveryDateIsSet
            // to false before the value reaches the checkbox.
            Binding binding = new Binding("Checked", table, "DeliveryDateIsSet");
            binding.Format += ConvertToBool;
            checkBoxDeliveryDate.DataBindings.Add(binding);

            txtVIN.Validated += new System.EventHandler(this.Truck_Validated);
            cboCabType.Validated += new System.EventHandler(this.Truck_Validated);
            txtVehicleConfig.Validated += new System.EventHandler(this.Truck_Validated);
            dtpDeliveryDate.Validated += new System.EventHandler(this.Truck_Validated);
            txtManufacturer.Validated += new System.EventHandler(this.Truck_Validated);
            txtModel.Validated += new System.EventHandler(this.Truck_Validated);
            checkBoxDeliveryDate.Validated += new System.EventHandler(this.Truck_Validated);
            
            // Called explicitly because binding does not raise CheckedChanged when the bound value
            // equals the current state, for example false staying false.
            ShowHideDateFields();
        }

        /// <summary>
        /// Only DBNull is replaced; any other value is left for the binding's normal conversion to
        /// Checked.
        /// </summary>
        private void ConvertToBool(object sender, ConvertEventArgs e)
        {
            if (e.Value == System.DBNull.Value)
            {
                e.Value = false;
            }
        }

        /// <summary>
        /// Removing handlers with new delegate instances works because delegates compare equal by
        /// target and method. Removing a handler that was never attached does nothing, so the first
        /// assignment of Truck is harmless.
        /// </summary>
        private void ClearDataBinding()
        {
            txtVIN.DataBindings.Clear();
            cboCabType.DataBindings.Clear();
            txtVehicleConfig.DataBindings.Clear();
            dtpDeliveryDate.DataBindings.Clear();
            txtManufacturer.DataBindings.Clear();
            txtModel.DataBindings.Clear();
            checkBoxDeliveryDate.DataBindings.Clear();

            txtVIN.Validated -= new System.EventHandler(this.Truck_Validated);
            cboCabType.Validated -= new System.EventHandler(this.Truck_Validated);
            txtVehicleConfig.Validated -= new System.EventHandler(this.Truck_Validated);
            dtpDeliveryDate.Validated -= new System.EventHandler(this.Truck_Validated);
            txtManufacturer.Validated -= new System.EventHandler(this.Truck_Validated);
            txtModel.Validated -= new System.EventHandler(this.Truck_Validated);
            checkBoxDeliveryDate.Validated -= new System.EventHandler(this.Truck_Validated);
        }

        /// <summary>
        /// Commits the pending edit of the current row, using the same BindingContext key (the
        /// table) that the bindings were created with. Does nothing when no truck or table is set.
        /// </summary>
        public void EndEdit()
        {
            if (mTruck != null && mTruck.TruckTable != null)
            {
                BindingContext[mTruck.TruckTable].EndCurrentEdit();
            }
        }

        /// <summary>
        /// The first entry is an empty name with an empty value, so a row whose CabType is blank
        /// shows an empty selection. Each later entry shows a localized name and stores a
        /// two-letter code.
        /// </summary>
        private void SetCabTypeDataSource()
        {
            NameValueList nv = new NameValueList();
            nv.Add(new NameValuePair("", ""));
            nv.Add(new NameValuePair(LanguageManager.GetCurrentLanguageLabel(LBL_CABTYPE_SC), "SC"));
            nv.Add(new NameValuePair(LanguageManager.GetCurrentLanguageLabel(LBL_CABTYPE_MC), "MC"));
            nv.Add(new NameValuePair(LanguageManager.GetCurrentLanguageLabel(LBL_CABTYPE_BU), "BU"));
            nv.Add(new NameValuePair(LanguageManager.GetCurrentLanguageLabel(LBL_CABTYPE_CO), "CO"));
            nv.Add(new NameValuePair(LanguageManager.GetCurrentLanguageLabel(LBL_CABTYPE_SP), "SP"));
            nv.Add(new NameValuePair(LanguageManager.GetCurrentLanguageLabel(LBL_CABTYPE_CV), "CV"));
            nv.Add(new NameValuePair(LanguageManager.GetCurrentLanguageLabel(LBL_CABTYPE_MH), "MH"));
            nv.Add(new NameValuePair(LanguageManager.GetCurrentLanguageLabel(LBL_CABTYPE_RV), "RV"));

            cboCabType.DataSource = nv;
            cboCabType.DisplayMember = "Name";
            cboCabType.ValueMember = "Value";
        }

        public int CheckSpelling(AxWSpell objAxWSpell)
        {
            return 0;
        }
        #endregion

        /// <summary>
        /// Shared by all seven bound controls, so each edit is committed to the table as soon as
        /// focus leaves a control that passed validation.
        /// </summary>
        private void Truck_Validated(object sender, System.EventArgs e)
        {
            EndEdit();
        }

        private void checkBoxDeliveryDate_CheckedChanged(object sender, System.EventArgs e)
        {
            ShowHideDateFields();
        }

        /// <summary>
        /// The picker and the placeholder box share the same location and size, so only one of them
        /// is visible at a time. When the box is unchecked, the read-only "Not in Service" text
        /// replaces the picker.
        /// </summary>
        private void ShowHideDateFields()
        {
            dtpDeliveryDate.Visible = checkBoxDeliveryDate.Checked;
            txtDeliveryDate.Visible = !checkBoxDeliveryDate.Checked;
        }
    }
}
