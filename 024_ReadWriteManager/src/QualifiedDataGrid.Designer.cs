namespace ReadWriteManager
{
    partial class QualifiedDataGrid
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
        /// Required method for Designer support.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.grpQualifiedData = new System.Windows.Forms.GroupBox();
            this.dgvQualifiedData = new System.Windows.Forms.DataGridView();
            this.pIDQualifiedBindingSource = new System.Windows.Forms.BindingSource(this.components);
            this.btnOkay = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.dgvQualifiedDataType = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.dgvQualifiedDataData = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.grpQualifiedData.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvQualifiedData)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pIDQualifiedBindingSource)).BeginInit();
            this.SuspendLayout();
            // 
            // grpQualifiedData
            // 
            this.grpQualifiedData.Controls.Add(this.dgvQualifiedData);
            this.grpQualifiedData.Location = new System.Drawing.Point(12, 12);
            this.grpQualifiedData.Name = "grpQualifiedData";
            this.grpQualifiedData.Size = new System.Drawing.Size(563, 144);
            this.grpQualifiedData.TabIndex = 0;
            this.grpQualifiedData.TabStop = false;
            this.grpQualifiedData.Text = "Qualified Data";
            // 
            // dgvQualifiedData
            // 
            this.dgvQualifiedData.AutoGenerateColumns = false;
            this.dgvQualifiedData.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvQualifiedData.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.dgvQualifiedDataType,
            this.dgvQualifiedDataData});
            this.dgvQualifiedData.DataSource = this.pIDQualifiedBindingSource;
            this.dgvQualifiedData.Location = new System.Drawing.Point(6, 19);
            this.dgvQualifiedData.Name = "dgvQualifiedData";
            this.dgvQualifiedData.Size = new System.Drawing.Size(551, 119);
            this.dgvQualifiedData.TabIndex = 0;
            this.dgvQualifiedData.DefaultValuesNeeded += new System.Windows.Forms.DataGridViewRowEventHandler(this.dgvQualifiedData_DefaultValuesNeeded);
            // 
            // pIDQualifiedBindingSource
            // 
            this.pIDQualifiedBindingSource.DataSource = typeof(ReadWriteManager.QualifiedDataGrid.CQualifiedDataRow);
            // 
            // btnOkay
            // 
            this.btnOkay.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.btnOkay.Location = new System.Drawing.Point(144, 180);
            this.btnOkay.Name = "btnOkay";
            this.btnOkay.Size = new System.Drawing.Size(120, 23);
            this.btnOkay.TabIndex = 1;
            this.btnOkay.Text = "Ok";
            this.btnOkay.UseVisualStyleBackColor = true;
            this.btnOkay.Click += new System.EventHandler(this.btnOkay_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Location = new System.Drawing.Point(322, 180);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(116, 23);
            this.btnCancel.TabIndex = 2;
            this.btnCancel.Text = "Cancel";
            this.btnCancel.UseVisualStyleBackColor = true;
            // 
            // dgvQualifiedDataType
            // 
            this.dgvQualifiedDataType.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.dgvQualifiedDataType.DataPropertyName = "DataType";
            this.dgvQualifiedDataType.FillWeight = 35F;
            this.dgvQualifiedDataType.HeaderText = "DataType";
            this.dgvQualifiedDataType.Name = "dgvQualifiedDataType";
            this.dgvQualifiedDataType.Resizable = System.Windows.Forms.DataGridViewTriState.False;
            this.dgvQualifiedDataType.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            // 
            // dgvQualifiedDataData
            // 
            this.dgvQualifiedDataData.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.dgvQualifiedDataData.DataPropertyName = "QualifiedData";
            this.dgvQualifiedDataData.FillWeight = 65F;
            this.dgvQualifiedDataData.HeaderText = "QualifiedData";
            this.dgvQualifiedDataData.Name = "dgvQualifiedDataData";
            this.dgvQualifiedDataData.Resizable = System.Windows.Forms.DataGridViewTriState.False;
            this.dgvQualifiedDataData.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable;
            // 
            // QualifiedDataGrid
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(587, 226);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.btnOkay);
            this.Controls.Add(this.grpQualifiedData);
            this.Name = "QualifiedDataGrid";
            this.Text = "QualifiedDataGrid";
            this.grpQualifiedData.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dgvQualifiedData)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pIDQualifiedBindingSource)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.GroupBox grpQualifiedData;
        private System.Windows.Forms.Button btnOkay;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.DataGridView dgvQualifiedData;
        private System.Windows.Forms.BindingSource pIDQualifiedBindingSource;
        private System.Windows.Forms.DataGridViewComboBoxColumn dgvQualifiedDataType;
        private System.Windows.Forms.DataGridViewTextBoxColumn dgvQualifiedDataData;
    }
}
