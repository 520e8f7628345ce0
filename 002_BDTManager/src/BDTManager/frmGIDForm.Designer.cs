using Common;
using Common.DataType;
using System;
using System.Text;
using System.Windows.Forms;

namespace BDTManager
{
    partial class frmGIDForm
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.txtGIDID = new System.Windows.Forms.TextBox();
            this.btnCancel = new System.Windows.Forms.Button();
            this.btnSave = new System.Windows.Forms.Button();
            this.grpEncoding = new System.Windows.Forms.GroupBox();
            this.cmbDataType = new System.Windows.Forms.ComboBox();
            this.lblVariableSubstructure = new System.Windows.Forms.Label();
            this.txtVariableSubstructure = new System.Windows.Forms.TextBox();
            this.lblVariableLength = new System.Windows.Forms.Label();
            this.txtVariableLength = new System.Windows.Forms.TextBox();
            this.lblDataType = new System.Windows.Forms.Label();
            this.lblDataLength = new System.Windows.Forms.Label();
            this.txtDataLength = new System.Windows.Forms.TextBox();
            this.lblVersion = new System.Windows.Forms.Label();
            this.txtVersion = new System.Windows.Forms.TextBox();
            this.lblCharacteristics = new System.Windows.Forms.Label();
            this.txtCharacteristics = new System.Windows.Forms.TextBox();
            this.lblGIDID = new System.Windows.Forms.Label();
            this.grpEncoding.SuspendLayout();
            this.SuspendLayout();
            // 
            // txtGIDID
            // 
            this.txtGIDID.Location = new System.Drawing.Point(12, 23);
            this.txtGIDID.Name = "txtGIDID";
            this.txtGIDID.Size = new System.Drawing.Size(100, 20);
            this.txtGIDID.TabIndex = 0;
            // 
            // btnCancel
            // 
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Location = new System.Drawing.Point(196, 284);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(75, 23);
            this.btnCancel.TabIndex = 76;
            this.btnCancel.Text = "Cancel";
            this.btnCancel.UseVisualStyleBackColor = true;
            // 
            // btnSave
            // 
            this.btnSave.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.btnSave.Location = new System.Drawing.Point(98, 284);
            this.btnSave.Name = "btnSave";
            this.btnSave.Size = new System.Drawing.Size(75, 23);
            this.btnSave.TabIndex = 75;
            this.btnSave.Text = "Save";
            this.btnSave.UseVisualStyleBackColor = true;
            this.btnSave.Click += new System.EventHandler(this.btnSave_Click);
            // 
            // grpEncoding
            // 
            this.grpEncoding.Controls.Add(this.cmbDataType);
            this.grpEncoding.Controls.Add(this.lblVariableSubstructure);
            this.grpEncoding.Controls.Add(this.txtVariableSubstructure);
            this.grpEncoding.Controls.Add(this.lblVariableLength);
            this.grpEncoding.Controls.Add(this.txtVariableLength);
            this.grpEncoding.Controls.Add(this.lblDataType);
            this.grpEncoding.Controls.Add(this.lblDataLength);
            this.grpEncoding.Controls.Add(this.txtDataLength);
            this.grpEncoding.Controls.Add(this.lblVersion);
            this.grpEncoding.Controls.Add(this.txtVersion);
            this.grpEncoding.Controls.Add(this.lblCharacteristics);
            this.grpEncoding.Controls.Add(this.txtCharacteristics);
            this.grpEncoding.Location = new System.Drawing.Point(12, 49);
            this.grpEncoding.Name = "grpEncoding";
            this.grpEncoding.Size = new System.Drawing.Size(346, 229);
            this.grpEncoding.TabIndex = 77;
            this.grpEncoding.TabStop = false;
            this.grpEncoding.Text = "Encoding";
            // 
            // cmbDataType
            // 
            this.cmbDataType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbDataType.FormattingEnabled = true;
            this.cmbDataType.Location = new System.Drawing.Point(9, 94);
            this.cmbDataType.Name = "cmbDataType";
            this.cmbDataType.Size = new System.Drawing.Size(313, 21);
            this.cmbDataType.TabIndex = 90;
            // 
            // lblVariableSubstructure
            // 
            this.lblVariableSubstructure.AutoSize = true;
            this.lblVariableSubstructure.Location = new System.Drawing.Point(9, 178);
            this.lblVariableSubstructure.Name = "lblVariableSubstructure";
            this.lblVariableSubstructure.Size = new System.Drawing.Size(108, 13);
            this.lblVariableSubstructure.TabIndex = 89;
            this.lblVariableSubstructure.Text = "Variable Substructure";
            // 
            // txtVariableSubstructure
            // 
            this.txtVariableSubstructure.Location = new System.Drawing.Point(9, 194);
            this.txtVariableSubstructure.Name = "txtVariableSubstructure";
            this.txtVariableSubstructure.Size = new System.Drawing.Size(313, 20);
            this.txtVariableSubstructure.TabIndex = 88;
            // 
            // lblVariableLength
            // 
            this.lblVariableLength.AutoSize = true;
            this.lblVariableLength.Location = new System.Drawing.Point(6, 138);
            this.lblVariableLength.Name = "lblVariableLength";
            this.lblVariableLength.Size = new System.Drawing.Size(144, 13);
            this.lblVariableLength.TabIndex = 87;
            this.lblVariableLength.Text = "Variable Substructure Length";
            // 
            // txtVariableLength
            // 
            this.txtVariableLength.Location = new System.Drawing.Point(9, 154);
            this.txtVariableLength.Name = "txtVariableLength";
            this.txtVariableLength.Size = new System.Drawing.Size(141, 20);
            this.txtVariableLength.TabIndex = 86;
            this.txtVariableLength.TextChanged += new System.EventHandler(this.txtVariableLength_TextChanged);
            // 
            // lblDataType
            // 
            this.lblDataType.AutoSize = true;
            this.lblDataType.Location = new System.Drawing.Point(9, 78);
            this.lblDataType.Name = "lblDataType";
            this.lblDataType.Size = new System.Drawing.Size(57, 13);
            this.lblDataType.TabIndex = 85;
            this.lblDataType.Text = "Data Type";
            // 
            // lblDataLength
            // 
            this.lblDataLength.AutoSize = true;
            this.lblDataLength.Location = new System.Drawing.Point(256, 16);
            this.lblDataLength.Name = "lblDataLength";
            this.lblDataLength.Size = new System.Drawing.Size(66, 13);
            this.lblDataLength.TabIndex = 83;
            this.lblDataLength.Text = "Data Length";
            // 
            // txtDataLength
            // 
            this.txtDataLength.Location = new System.Drawing.Point(256, 32);
            this.txtDataLength.Name = "txtDataLength";
            this.txtDataLength.Size = new System.Drawing.Size(66, 20);
            this.txtDataLength.TabIndex = 82;
            // 
            // lblVersion
            // 
            this.lblVersion.AutoSize = true;
            this.lblVersion.Location = new System.Drawing.Point(6, 16);
            this.lblVersion.Name = "lblVersion";
            this.lblVersion.Size = new System.Drawing.Size(42, 13);
            this.lblVersion.TabIndex = 81;
            this.lblVersion.Text = "Version";
            // 
            // txtVersion
            // 
            this.txtVersion.Location = new System.Drawing.Point(9, 32);
            this.txtVersion.Name = "txtVersion";
            this.txtVersion.Size = new System.Drawing.Size(39, 20);
            this.txtVersion.TabIndex = 80;
            // 
            // lblCharacteristics
            // 
            this.lblCharacteristics.AutoSize = true;
            this.lblCharacteristics.Location = new System.Drawing.Point(103, 16);
            this.lblCharacteristics.Name = "lblCharacteristics";
            this.lblCharacteristics.Size = new System.Drawing.Size(102, 13);
            this.lblCharacteristics.TabIndex = 79;
            this.lblCharacteristics.Text = "Data Characteristics";
            // 
            // txtCharacteristics
            // 
            this.txtCharacteristics.Location = new System.Drawing.Point(103, 32);
            this.txtCharacteristics.Name = "txtCharacteristics";
            this.txtCharacteristics.Size = new System.Drawing.Size(94, 20);
            this.txtCharacteristics.TabIndex = 1;
            // 
            // lblGIDID
            // 
            this.lblGIDID.AutoSize = true;
            this.lblGIDID.Location = new System.Drawing.Point(9, 9);
            this.lblGIDID.Name = "lblGIDID";
            this.lblGIDID.Size = new System.Drawing.Size(18, 13);
            this.lblGIDID.TabIndex = 78;
            this.lblGIDID.Text = "ID";
            // 
            // frmGIDForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(370, 319);
            this.Controls.Add(this.lblGIDID);
            this.Controls.Add(this.grpEncoding);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.btnSave);
            this.Controls.Add(this.txtGIDID);
            this.Name = "frmGIDForm";
            this.Text = "GIDForm";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.frmGIDForm_FormClosing);
            this.grpEncoding.ResumeLayout(false);
            this.grpEncoding.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private TextBox txtGIDID;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.Button btnSave;
        private System.Windows.Forms.GroupBox grpEncoding;
        private System.Windows.Forms.Label lblGIDID;
        private System.Windows.Forms.Label lblCharacteristics;
        private System.Windows.Forms.TextBox txtCharacteristics;
        private System.Windows.Forms.Label lblDataLength;
        private System.Windows.Forms.TextBox txtDataLength;
        private System.Windows.Forms.Label lblVersion;
        private System.Windows.Forms.Label lblVariableSubstructure;
        private System.Windows.Forms.TextBox txtVariableSubstructure;
        private Label lblVariableLength;
        private TextBox txtVariableLength;
        private Label lblDataType;
        private TextBox txtVersion;
        private ComboBox cmbDataType;
    }
}
