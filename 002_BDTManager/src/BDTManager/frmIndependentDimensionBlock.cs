/*
 * A Windows Forms dialog that shows and edits one independent-variable block. The constructor
 * builds a default block and wraps the designer's text and combo boxes in byte-editing helpers,
 * then SetIndependentBlock copies the block into the controls. Changing the dimension type
 * switches between the minimum and width fields and an editable list of values, and the list's
 * edit buttons keep the bucket count in step through SetBucketCount. Save rebuilds
 * m_IndependentVar from the controls, and a caller reads it back through IndependentVar. The GID
 * button edits the GID in a separate dialog and holds the result in m_BaseGID until save uses it.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Text;
using System.Windows.Forms;
using Common;
using Common.DataType;
using Common.Static.Managers;
using ECMPlugin.Views.Interfaces;

namespace BDTManager
{
    public class frmIndependentDimensionBlock : Form
    {
        #region Private Data

        // Block Values
        private Common.CByteTextBox m_BlockID;
        /// <summary>
        /// Each helper wraps one designer control with a fixed byte width: two bytes for the block
        /// ID and one each for the independent ID and bucket count. All of these wrappers are
        /// created in the constructor after InitializeComponent.
        /// </summary>
        private Common.CByteTextBox m_IndependentID;
        private Common.CByteTextBox m_BucketCount;
        private Common.ByteComboBox m_DimType;
        private Common.ByteComboBox m_OverUnderFlow;
        /// <summary>
        /// Holds the GID that save writes into the new block. It is replaced on every load and on
        /// every OK from the GID dialog.
        /// </summary>
        private Common.DataType.CGID m_BaseGID;

        // Reference Data
        private CIndependentVarBlock m_IndependentVar;
        
        #endregion Private Data

        #region Constructor
        /// <summary>
        /// InitializeComponent must run first, because every wrapper is built around a designer
        /// control. The default block must exist before the combo wrappers, which read its Type and
        /// OverUnder.
        /// </summary>
        public frmIndependentDimensionBlock()
        {
            this.InitializeComponent();
            m_IndependentVar = new CIndependentVarBlock(1, 0, new System.Collections.Generic.List<byte>(), DimensionType.FixedWidth, 0);

            this.m_BlockID = new Common.CByteTextBox(this.txtHeaderID, true, 2);
            this.m_IndependentID = new Common.CByteTextBox(this.txtIndID, true, 1);
            this.m_BucketCount = new Common.CByteTextBox(this.txtBucketCount, true, 1);
            this.m_DimType = new Common.ByteComboBox(this.cmbDimtype, m_IndependentVar.Type, 1);
            this.m_OverUnderFlow = new Common.ByteComboBox(this.cmbOverUnder, m_IndependentVar.OverUnder, 1);
            // This placeholder is overwritten when SetIndependentBlock runs on the next line.
            this.m_BaseGID = new Common.DataType.CGID(0, new List<byte>(), Manager<IPluginDatabaseInterfaceV1, CBDTPluginManager>.ManagedObject);
            SetIndependentBlock(m_IndependentVar);
        }
        #endregion Constructor

        #region Public Methods

        public bool GetUnitScalingAndOffset(int Index, out double ScaleFactor, out double Offset)
        {
            ScaleFactor = 0;
            Offset = 0;

            return true;
        }
        
        public bool GetScaleFactor(int Index, out double ScaleFactor)
        {
            ScaleFactor = 0;

            return true;
        }

        #endregion Public Methods

        #region Properties

        /// <summary>
        /// The setter goes through SetIndependentBlock, so assigning a block also refreshes every
        /// control. The getter returns whichever block was loaded last or built by the last save.
        /// </summary>
        public CIndependentVarBlock IndependentVar
        {
            get { return m_IndependentVar; }
            set { SetIndependentBlock(value); }
        }       

        #endregion Properties
        #region Methods
        public void SetIndependentBlock(CIndependentVarBlock IndepBlock)
        {
            m_IndependentVar = IndepBlock;

            m_BlockID.SetValue(m_IndependentVar.BlockID);
            m_IndependentID.SetValue(m_IndependentVar.DimensionID);
            m_DimType.SetValue(m_IndependentVar.Type);
            m_BucketCount.SetValue(m_IndependentVar.BucketCount);
            this.m_OverUnderFlow.SetValue(m_IndependentVar.OverUnder);
            // NumericUpDown throws ArgumentOutOfRangeException for values outside its range, which
            // the designer sets to 0 through 10,000,000 for both fields; the minimum field's lower
            // bound is lowered to take a negative minimum.
            decimal MinimumValue = Convert.ToDecimal(m_IndependentVar.MinimumValue);
            // Math.Min only ever lowers the bound. Loading a minimum of -5 and then 3 leaves the
            // lower limit at -5.
            this.nmcMinimum.Minimum = Math.Min(this.nmcMinimum.Minimum, MinimumValue);
            this.nmcMinimum.Value = MinimumValue;
            // The width field's designer range of 0 to 10,000,000 is never widened. A negative
            // width, or one above that range, throws here.
            this.nmcWidth.Value = Convert.ToDecimal(m_IndependentVar.BucketWidth);
            // The list is cleared before it is refilled, so loading a second block does not append
            // to the first block's values.
            lstValues.Items.Clear();
            for(int i = 0; i < m_IndependentVar.DataPoints.Count;i++)
            {
                this.lstValues.Items.Add(m_IndependentVar.DataPoints[i]);
            }

            // This replaces any GID chosen in the GID dialog but not yet saved.
            this.m_BaseGID = new Common.DataType.CGID(m_IndependentVar.BaseGID);
        }

        #region Events

        /// <summary>
        /// In fixed-width mode, minimum and width are shown and the bucket count is typed by hand.
        /// Every other type shows the value list and makes the count read-only, recomputing it from
        /// the list.
        /// </summary>
        private void cmbDimtype_SelectedIndexChanged(object sender, EventArgs e)
        {
            switch ((DimensionType)cmbDimtype.SelectedItem)
            {
                case DimensionType.FixedWidth:
                    {
                        this.cmbOverUnder.Visible = true;
                        this.lblUnderOver.Visible = true;
                        this.nmcMinimum.Visible = true;
                        this.lblMinimum.Visible = true;
                        this.nmcWidth.Visible = true;
                        this.lblWidth.Visible = true;
                        this.lstValues.Visible = false;
                        this.lblValues.Visible = false;
                        this.btnAdd.Visible = false;
                        this.btnModify.Visible = false;
                        this.btnDelete.Visible = false;
                        m_BucketCount.ReadOnly = false;
                    }
                    break;
                case DimensionType.VariableWidth:
                    {
                        this.cmbOverUnder.Visible = true;
                        this.lblUnderOver.Visible = true;
                        this.nmcMinimum.Visible = false;
                        this.lblMinimum.Visible = false;
                        this.nmcWidth.Visible = false;
                        this.lblWidth.Visible = false;
                        this.lstValues.Visible = true;
                        this.lblValues.Visible = true;
                        this.btnAdd.Visible = true;
                        this.btnModify.Visible = true;
                        this.btnDelete.Visible = true;
                        m_BucketCount.ReadOnly = true;
                        // For variable width, SetBucketCount stores one less than the number of
                        // listed values.
                        SetBucketCount((byte)this.lstValues.Items.Count);
                    }
                    break;
                default:
                    {
                        // Any type other than the two named ones also hides the overflow/underflow
                        // choice, and save does not set OverUnder for VariablePoint.
                        this.cmbOverUnder.Visible = false;
                        this.lblUnderOver.Visible = false;
                        this.nmcMinimum.Visible = false;
                        this.lblMinimum.Visible = false;
                        this.nmcWidth.Visible = false;
                        this.lblWidth.Visible = false;
                        this.lstValues.Visible = true;
                        this.lblValues.Visible = true;
                        this.btnAdd.Visible = true;
                        this.btnModify.Visible = true;
                        this.btnDelete.Visible = true;
                        m_BucketCount.ReadOnly = true;
                        // Here the count equals the number of listed values.
                        SetBucketCount((byte)this.lstValues.Items.Count);
                    }
                    break;
            }
            
        }

        /// <summary>
        /// The GID dialog is seeded from the block's BaseGID, not from m_BaseGID. Reopening it
        /// after an unsaved edit therefore shows the loaded GID again.
        /// </summary>
        private void btnGID_Click(object sender, EventArgs e)
        {
            frmGIDForm GIDForm = new frmGIDForm();
            GIDForm.BaseGID = this.m_IndependentVar.BaseGID;
            if (GIDForm.ShowDialog() == System.Windows.Forms.DialogResult.OK)
            {
                this.m_BaseGID = new Common.DataType.CGID(GIDForm.BaseGID);
            }
        }

        /// <summary>
        /// Save builds a new block instead of changing the loaded one. The button's DialogResult is
        /// OK, so the form closes after this handler returns.
        /// </summary>
        private void btnSave_Click(object sender, EventArgs e)
        {

            // Set the data points
            System.Collections.Generic.List<double> DataPoints = new System.Collections.Generic.List<double>(Common.CConversions.ListToByte(m_BucketCount.ByteData));
            for (int i = 0; i < this.lstValues.Items.Count; i++)
            {
                DataPoints.Add((double)lstValues.Items[i]);
            }
            switch (((DimensionType)(this.cmbDimtype.SelectedItem)))
            {
                case DimensionType.FixedWidth:
                    {
                        // Fixed width stores a minimum and a bucket width in place of data points.
                        // The encoding comes from casting m_BaseGID to CGIDEncoding.
                        this.m_IndependentVar = new CIndependentVarBlock(CConversions.ListToByte(this.m_IndependentID.ByteData), this.m_BaseGID.GIDID, ((Common.DataType.CGIDEncoding)this.m_BaseGID).Encoding, (DimensionType)this.cmbDimtype.SelectedItem, CConversions.ListToByte(this.m_BucketCount.ByteData));
                        this.m_IndependentVar.OverUnder = (OverUnderFlow)this.cmbOverUnder.SelectedItem;
                        this.m_IndependentVar.MinimumValue = Convert.ToDouble(this.nmcMinimum.Value);
                        this.m_IndependentVar.BucketWidth = Convert.ToDouble(this.nmcWidth.Value);
                    }
                    break;
                case DimensionType.VariableWidth:
                    {
                        this.m_IndependentVar = new CIndependentVarBlock(CConversions.ListToByte(this.m_IndependentID.ByteData), this.m_BaseGID.GIDID, ((Common.DataType.CGIDEncoding)this.m_BaseGID).Encoding, (DimensionType)this.cmbDimtype.SelectedItem, CConversions.ListToByte(this.m_BucketCount.ByteData));
                        this.m_IndependentVar.OverUnder = (OverUnderFlow)this.cmbOverUnder.SelectedItem;
                        this.m_IndependentVar.SetDecodedData(DataPoints);
                    }
                    break;
                case DimensionType.VariablePoint:
                    this.m_IndependentVar = new CIndependentVarBlock(CConversions.ListToByte(this.m_IndependentID.ByteData), this.m_BaseGID.GIDID, ((Common.DataType.CGIDEncoding)this.m_BaseGID).Encoding, (DimensionType)this.cmbDimtype.SelectedItem, CConversions.ListToByte(this.m_BucketCount.ByteData));
                    this.m_IndependentVar.SetDecodedData(DataPoints);
                    break;
                // Any other type leaves m_IndependentVar as it was.
                default:
                    break;
            }
            
        }

        /// <summary>
        /// The count is recomputed whether or not the add dialog returned OK.
        /// </summary>
        private void btnAdd_Click(object sender, EventArgs e)
        {


            frmNumeric AddForm = new frmNumeric();
            if (AddForm.ShowDialog() == DialogResult.OK)
            {
                this.lstValues.Items.Add(AddForm.Value);
            }

            SetBucketCount((byte)lstValues.Items.Count);
            
        }

        private void btnModify_Click(object sender, EventArgs e)
        {
            // If nothing is selected, SelectedIndex is -1, so nothing is modified.
            if (this.lstValues.SelectedIndex >= 0 && this.lstValues.SelectedIndex < this.lstValues.Items.Count)
            {

                // The numeric dialog opens with the current value of the selected item.
                frmNumeric ModifyForm = new frmNumeric(Convert.ToDouble(this.lstValues.SelectedItem));
                if (ModifyForm.ShowDialog() == DialogResult.OK)
                {
                    this.lstValues.Items[this.lstValues.SelectedIndex] = ModifyForm.Value;
                }
                SetBucketCount((byte)lstValues.Items.Count);
            }
        }

        private void btnDelete_Click(object sender, EventArgs e)
        {
            if (this.lstValues.SelectedIndex >= 0 && this.lstValues.SelectedIndex < this.lstValues.Items.Count)
            {
                // Deleting needs a selected item; with none, the list and the count stay
                // unchanged.
                this.lstValues.Items.RemoveAt(this.lstValues.SelectedIndex);

                SetBucketCount((byte)lstValues.Items.Count);
            }
        }
        #endregion
        #endregion Events

        #region Private Methods

        /// <summary>
        /// The subtraction is done in int before clamping, so an empty list gives Math.Max(-1, 0) =
        /// 0 rather than wrapping to 255. Example: five values give 4 for fixed or variable width,
        /// and 5 for any other type. The callers' (byte) cast wraps at 256, so 256 values count as
        /// 0.
        /// </summary>
        private void SetBucketCount(byte Count)
        {
            switch ((DimensionType)cmbDimtype.SelectedItem)
            {
                case DimensionType.FixedWidth:
                case DimensionType.VariableWidth:
                    m_BucketCount.SetValue((byte)Math.Max(Count - 1, 0));
                    break;
                default:
                    m_BucketCount.SetValue(Count);
                    break;
            }

        }

        #endregion Private Methods

        #region Windows Form Designer generated code

        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// This is the designer's dispose pattern: components owned by the container are released
        /// only when disposing is true.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Both numeric fields are laid out here with 3 decimal places and a range of 0 to
        /// 10,000,000. The header ID text set here is replaced when the constructor calls SetValue.
        /// </summary>
        private void InitializeComponent()
        {
            this.txtBucketCount = new System.Windows.Forms.TextBox();
            this.lblBucketCount = new System.Windows.Forms.Label();
            this.lblDimensionID = new System.Windows.Forms.Label();
            this.lblID = new System.Windows.Forms.Label();
            this.txtIndID = new System.Windows.Forms.TextBox();
            this.txtHeaderID = new System.Windows.Forms.TextBox();
            this.btnGID = new System.Windows.Forms.Button();
            this.lblGID = new System.Windows.Forms.Label();
            this.cmbDimtype = new System.Windows.Forms.ComboBox();
            this.lblDimType = new System.Windows.Forms.Label();
            this.cmbOverUnder = new System.Windows.Forms.ComboBox();
            this.lblUnderOver = new System.Windows.Forms.Label();
            this.lblWidth = new System.Windows.Forms.Label();
            this.lblMinimum = new System.Windows.Forms.Label();
            this.grpData = new System.Windows.Forms.GroupBox();
            this.btnDelete = new System.Windows.Forms.Button();
            this.btnModify = new System.Windows.Forms.Button();
            this.btnAdd = new System.Windows.Forms.Button();
            this.lblValues = new System.Windows.Forms.Label();
            this.lstValues = new System.Windows.Forms.ListBox();
            this.btnCancel = new System.Windows.Forms.Button();
            this.btnSave = new System.Windows.Forms.Button();
            this.nmcMinimum = new System.Windows.Forms.NumericUpDown();
            this.nmcWidth = new System.Windows.Forms.NumericUpDown();
            this.grpData.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.nmcMinimum)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.nmcWidth)).BeginInit();
            this.SuspendLayout();
            // 
            // txtBucketCount
            // 
            this.txtBucketCount.Location = new System.Drawing.Point(196, 137);
            this.txtBucketCount.Name = "txtBucketCount";
            this.txtBucketCount.ReadOnly = true;
            this.txtBucketCount.Size = new System.Drawing.Size(97, 20);
            this.txtBucketCount.TabIndex = 46;
            // 
            // lblBucketCount
            // 
            this.lblBucketCount.AutoSize = true;
            this.lblBucketCount.Location = new System.Drawing.Point(193, 121);
            this.lblBucketCount.Name = "lblBucketCount";
            this.lblBucketCount.Size = new System.Drawing.Size(100, 13);
            this.lblBucketCount.TabIndex = 45;
            this.lblBucketCount.Text = "Number Of Buckets";
            // 
            // lblDimensionID
            // 
            this.lblDimensionID.AutoSize = true;
            this.lblDimensionID.Location = new System.Drawing.Point(104, 26);
            this.lblDimensionID.Name = "lblDimensionID";
            this.lblDimensionID.Size = new System.Drawing.Size(81, 13);
            this.lblDimensionID.TabIndex = 42;
            this.lblDimensionID.Text = "Independent ID";
            // 
            // lblID
            // 
            this.lblID.AutoSize = true;
            this.lblID.Location = new System.Drawing.Point(16, 27);
            this.lblID.Name = "lblID";
            this.lblID.Size = new System.Drawing.Size(34, 13);
            this.lblID.TabIndex = 41;
            this.lblID.Text = "Block";
            // 
            // txtIndID
            // 
            this.txtIndID.Location = new System.Drawing.Point(107, 45);
            this.txtIndID.Name = "txtIndID";
            this.txtIndID.ReadOnly = true;
            this.txtIndID.Size = new System.Drawing.Size(78, 20);
            this.txtIndID.TabIndex = 38;
            // 
            // txtHeaderID
            // 
            this.txtHeaderID.Location = new System.Drawing.Point(19, 46);
            this.txtHeaderID.Name = "txtHeaderID";
            this.txtHeaderID.ReadOnly = true;
            this.txtHeaderID.Size = new System.Drawing.Size(36, 20);
            this.txtHeaderID.TabIndex = 37;
            this.txtHeaderID.Text = "4120";
            // 
            // btnGID
            // 
            this.btnGID.Location = new System.Drawing.Point(236, 42);
            this.btnGID.Name = "btnGID";
            this.btnGID.Size = new System.Drawing.Size(75, 23);
            this.btnGID.TabIndex = 59;
            this.btnGID.Text = "Edit";
            this.btnGID.UseVisualStyleBackColor = true;
            this.btnGID.Click += new System.EventHandler(this.btnGID_Click);
            // 
            // lblGID
            // 
            this.lblGID.AutoSize = true;
            this.lblGID.Location = new System.Drawing.Point(233, 26);
            this.lblGID.Name = "lblGID";
            this.lblGID.Size = new System.Drawing.Size(26, 13);
            this.lblGID.TabIndex = 60;
            this.lblGID.Text = "GID";
            // 
            // cmbDimtype
            // 
            this.cmbDimtype.FormattingEnabled = true;
            this.cmbDimtype.Location = new System.Drawing.Point(368, 45);
            this.cmbDimtype.Name = "cmbDimtype";
            this.cmbDimtype.Size = new System.Drawing.Size(112, 21);
            this.cmbDimtype.TabIndex = 62;
            this.cmbDimtype.SelectedIndexChanged += new System.EventHandler(this.cmbDimtype_SelectedIndexChanged);
            // 
            // lblDimType
            // 
            this.lblDimType.AutoSize = true;
            this.lblDimType.Location = new System.Drawing.Point(365, 30);
            this.lblDimType.Name = "lblDimType";
            this.lblDimType.Size = new System.Drawing.Size(83, 13);
            this.lblDimType.TabIndex = 61;
            this.lblDimType.Text = "Dimension Type";
            // 
            // cmbOverUnder
            // 
            this.cmbOverUnder.FormattingEnabled = true;
            this.cmbOverUnder.Location = new System.Drawing.Point(9, 32);
            this.cmbOverUnder.Name = "cmbOverUnder";
            this.cmbOverUnder.Size = new System.Drawing.Size(142, 21);
            this.cmbOverUnder.TabIndex = 63;
            // 
            // lblUnderOver
            // 
            this.lblUnderOver.AutoSize = true;
            this.lblUnderOver.Location = new System.Drawing.Point(6, 16);
            this.lblUnderOver.Name = "lblUnderOver";
            this.lblUnderOver.Size = new System.Drawing.Size(108, 13);
            this.lblUnderOver.TabIndex = 64;
            this.lblUnderOver.Text = "UnderFlow/OverFlow";
            // 
            // lblWidth
            // 
            this.lblWidth.AutoSize = true;
            this.lblWidth.Location = new System.Drawing.Point(355, 16);
            this.lblWidth.Name = "lblWidth";
            this.lblWidth.Size = new System.Drawing.Size(35, 13);
            this.lblWidth.TabIndex = 65;
            this.lblWidth.Text = "Width";
            // 
            // lblMinimum
            // 
            this.lblMinimum.AutoSize = true;
            this.lblMinimum.Location = new System.Drawing.Point(183, 16);
            this.lblMinimum.Name = "lblMinimum";
            this.lblMinimum.Size = new System.Drawing.Size(48, 13);
            this.lblMinimum.TabIndex = 67;
            this.lblMinimum.Text = "Minimum";
            // 
            // grpData
            // 
            this.grpData.Controls.Add(this.nmcWidth);
            this.grpData.Controls.Add(this.nmcMinimum);
            this.grpData.Controls.Add(this.btnDelete);
            this.grpData.Controls.Add(this.btnModify);
            this.grpData.Controls.Add(this.btnAdd);
            this.grpData.Controls.Add(this.lblValues);
            this.grpData.Controls.Add(this.lstValues);
            this.grpData.Controls.Add(this.lblUnderOver);
            this.grpData.Controls.Add(this.cmbOverUnder);
            this.grpData.Controls.Add(this.lblMinimum);
            this.grpData.Controls.Add(this.lblWidth);
            this.grpData.Location = new System.Drawing.Point(19, 163);
            this.grpData.Name = "grpData";
            this.grpData.Size = new System.Drawing.Size(517, 215);
            this.grpData.TabIndex = 69;
            this.grpData.TabStop = false;
            this.grpData.Text = "Data";
            // 
            // btnDelete
            // 
            this.btnDelete.Font = new System.Drawing.Font("Microsoft Sans Serif", 7.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnDelete.Location = new System.Drawing.Point(135, 159);
            this.btnDelete.Name = "btnDelete";
            this.btnDelete.Size = new System.Drawing.Size(54, 20);
            this.btnDelete.TabIndex = 80;
            this.btnDelete.Text = "Delete";
            this.btnDelete.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            this.btnDelete.UseVisualStyleBackColor = true;
            this.btnDelete.Click += new System.EventHandler(this.btnDelete_Click);
            // 
            // btnModify
            // 
            this.btnModify.Font = new System.Drawing.Font("Microsoft Sans Serif", 7.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnModify.Location = new System.Drawing.Point(135, 108);
            this.btnModify.Name = "btnModify";
            this.btnModify.Size = new System.Drawing.Size(54, 20);
            this.btnModify.TabIndex = 79;
            this.btnModify.Text = "Modify";
            this.btnModify.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            this.btnModify.UseVisualStyleBackColor = true;
            this.btnModify.Click += new System.EventHandler(this.btnModify_Click);
            // 
            // btnAdd
            // 
            this.btnAdd.Font = new System.Drawing.Font("Microsoft Sans Serif", 7.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnAdd.Location = new System.Drawing.Point(135, 82);
            this.btnAdd.Name = "btnAdd";
            this.btnAdd.Size = new System.Drawing.Size(54, 20);
            this.btnAdd.TabIndex = 78;
            this.btnAdd.Text = "Add";
            this.btnAdd.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            this.btnAdd.UseVisualStyleBackColor = true;
            this.btnAdd.Click += new System.EventHandler(this.btnAdd_Click);
            // 
            // lblValues
            // 
            this.lblValues.AutoSize = true;
            this.lblValues.Location = new System.Drawing.Point(6, 66);
            this.lblValues.Name = "lblValues";
            this.lblValues.Size = new System.Drawing.Size(65, 13);
            this.lblValues.TabIndex = 70;
            this.lblValues.Text = "Data Values";
            // 
            // lstValues
            // 
            this.lstValues.FormattingEnabled = true;
            this.lstValues.Location = new System.Drawing.Point(9, 82);
            this.lstValues.Name = "lstValues";
            this.lstValues.Size = new System.Drawing.Size(120, 95);
            this.lstValues.TabIndex = 69;
            // 
            // btnCancel
            // 
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Location = new System.Drawing.Point(282, 404);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(75, 23);
            this.btnCancel.TabIndex = 71;
            this.btnCancel.Text = "Cancel";
            this.btnCancel.UseVisualStyleBackColor = true;
            // 
            // btnSave
            // 
            this.btnSave.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.btnSave.Location = new System.Drawing.Point(184, 404);
            this.btnSave.Name = "btnSave";
            this.btnSave.Size = new System.Drawing.Size(75, 23);
            this.btnSave.TabIndex = 70;
            this.btnSave.Text = "Save";
            this.btnSave.UseVisualStyleBackColor = true;
            this.btnSave.Click += new System.EventHandler(this.btnSave_Click);
            // 
            // nmcMinimum
            // 
            this.nmcMinimum.DecimalPlaces = 3;
            this.nmcMinimum.Location = new System.Drawing.Point(186, 32);
            this.nmcMinimum.Maximum = new decimal(new int[] {
            10000000,
            0,
            0,
            0});
            this.nmcMinimum.Name = "nmcMinimum";
            this.nmcMinimum.Size = new System.Drawing.Size(120, 20);
            this.nmcMinimum.TabIndex = 81;
            // 
            // nmcWidth
            // 
            this.nmcWidth.DecimalPlaces = 3;
            this.nmcWidth.Location = new System.Drawing.Point(358, 33);
            this.nmcWidth.Maximum = new decimal(new int[] {
            10000000,
            0,
            0,
            0});
            this.nmcWidth.Name = "nmcWidth";
            this.nmcWidth.Size = new System.Drawing.Size(120, 20);
            this.nmcWidth.TabIndex = 82;
            // 
            // frmIndependentDimensionBlock
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(548, 446);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.btnSave);
            this.Controls.Add(this.grpData);
            this.Controls.Add(this.cmbDimtype);
            this.Controls.Add(this.lblDimType);
            this.Controls.Add(this.lblGID);
            this.Controls.Add(this.btnGID);
            this.Controls.Add(this.txtBucketCount);
            this.Controls.Add(this.lblBucketCount);
            this.Controls.Add(this.lblDimensionID);
            this.Controls.Add(this.lblID);
            this.Controls.Add(this.txtIndID);
            this.Controls.Add(this.txtHeaderID);
            this.Name = "frmIndependentDimensionBlock";
            this.Text = "IndependentDimensionBlock";
            this.grpData.ResumeLayout(false);
            this.grpData.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.nmcMinimum)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.nmcWidth)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        private System.Windows.Forms.TextBox txtBucketCount;
        private System.Windows.Forms.Label lblBucketCount;
        private System.Windows.Forms.Label lblDimensionID;
        private System.Windows.Forms.Label lblID;
        private System.Windows.Forms.TextBox txtIndID;
        private System.Windows.Forms.TextBox txtHeaderID;
        private System.Windows.Forms.Button btnGID;
        private System.Windows.Forms.Label lblGID;
        private System.Windows.Forms.ComboBox cmbDimtype;
        private System.Windows.Forms.Label lblDimType;
        private System.Windows.Forms.ComboBox cmbOverUnder;
        private System.Windows.Forms.Label lblUnderOver;
        private System.Windows.Forms.Label lblWidth;
        private System.Windows.Forms.Label lblMinimum;
        private System.Windows.Forms.GroupBox grpData;
        private System.Windows.Forms.Label lblValues;
        private System.Windows.Forms.ListBox lstValues;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.Button btnSave;
        private System.Windows.Forms.Button btnDelete;
        private System.Windows.Forms.Button btnModify;
        private System.Windows.Forms.Button btnAdd;
        private System.Windows.Forms.NumericUpDown nmcWidth;
        private System.Windows.Forms.NumericUpDown nmcMinimum;

        #endregion
    }
}
