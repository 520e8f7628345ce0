namespace ReadWriteManager
{
    partial class frmReadGrid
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
            this.components = new System.ComponentModel.Container();
            this.grpDataSimulation = new System.Windows.Forms.GroupBox();
            this.dgvPIDs = new System.Windows.Forms.DataGridView();
            this.cmsPIDGrid = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.qualifiedDataToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.grpSecurity = new System.Windows.Forms.GroupBox();
            this.lblFPSMode = new System.Windows.Forms.Label();
            this.lblFPSReason = new System.Windows.Forms.Label();
            this.lblSecMode = new System.Windows.Forms.Label();
            this.lblSecLevel = new System.Windows.Forms.Label();
            this.cmbFPSMode = new System.Windows.Forms.ComboBox();
            this.cmbFPSReason = new System.Windows.Forms.ComboBox();
            this.cmbSecMode = new System.Windows.Forms.ComboBox();
            this.cmbSecLevel = new System.Windows.Forms.ComboBox();
            this.pGNTagDataGridViewTextBoxColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.pIDDataGridViewTextBoxColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.descriptionDataGridViewTextBoxColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.byteValueDataGridViewTextBoxColumn = new Common.GUI.DataGridViewByteTextBoxColumn();
            this.valueDataGridViewTextBoxColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.pIDRowBindingSource = new System.Windows.Forms.BindingSource(this.components);
            this.addPIDToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.grpDataSimulation.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvPIDs)).BeginInit();
            this.cmsPIDGrid.SuspendLayout();
            this.grpSecurity.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pIDRowBindingSource)).BeginInit();
            this.SuspendLayout();
            // 
            // grpDataSimulation
            // 
            this.grpDataSimulation.Controls.Add(this.dgvPIDs);
            this.grpDataSimulation.Location = new System.Drawing.Point(12, 12);
            this.grpDataSimulation.Name = "grpDataSimulation";
            this.grpDataSimulation.Size = new System.Drawing.Size(759, 184);
            this.grpDataSimulation.TabIndex = 0;
            this.grpDataSimulation.TabStop = false;
            this.grpDataSimulation.Text = "Data Simulation";
            // 
            // dgvPIDs
            // 
            this.dgvPIDs.AllowUserToAddRows = false;
            this.dgvPIDs.AllowUserToDeleteRows = false;
            this.dgvPIDs.AutoGenerateColumns = false;
            this.dgvPIDs.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvPIDs.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.pGNTagDataGridViewTextBoxColumn,
            this.pIDDataGridViewTextBoxColumn,
            this.descriptionDataGridViewTextBoxColumn,
            this.byteValueDataGridViewTextBoxColumn,
            this.valueDataGridViewTextBoxColumn});
            this.dgvPIDs.ContextMenuStrip = this.cmsPIDGrid;
            this.dgvPIDs.DataSource = this.pIDRowBindingSource;
            this.dgvPIDs.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnKeystroke;
            this.dgvPIDs.EnableHeadersVisualStyles = false;
            this.dgvPIDs.Location = new System.Drawing.Point(6, 19);
            this.dgvPIDs.Name = "dgvPIDs";
            this.dgvPIDs.Size = new System.Drawing.Size(747, 150);
            this.dgvPIDs.TabIndex = 0;
            this.dgvPIDs.MouseDown += new System.Windows.Forms.MouseEventHandler(this.dgvPIDs_MouseDown);
            // 
            // cmsPIDGrid
            // 
            this.cmsPIDGrid.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.qualifiedDataToolStripMenuItem,
            this.addPIDToolStripMenuItem});
            this.cmsPIDGrid.Name = "cmsQualifiedData";
            this.cmsPIDGrid.Size = new System.Drawing.Size(154, 70);
            this.cmsPIDGrid.Opening += new System.ComponentModel.CancelEventHandler(this.cmsQualifiedData_Opening);
            // 
            // qualifiedDataToolStripMenuItem
            // 
            this.qualifiedDataToolStripMenuItem.Name = "qualifiedDataToolStripMenuItem";
            this.qualifiedDataToolStripMenuItem.Size = new System.Drawing.Size(153, 22);
            this.qualifiedDataToolStripMenuItem.Text = "Qualified Data";
            this.qualifiedDataToolStripMenuItem.Click += new System.EventHandler(this.qualifiedDataToolStripMenuItem_Click);
            // 
            // grpSecurity
            // 
            this.grpSecurity.Controls.Add(this.lblFPSMode);
            this.grpSecurity.Controls.Add(this.lblFPSReason);
            this.grpSecurity.Controls.Add(this.lblSecMode);
            this.grpSecurity.Controls.Add(this.lblSecLevel);
            this.grpSecurity.Controls.Add(this.cmbFPSMode);
            this.grpSecurity.Controls.Add(this.cmbFPSReason);
            this.grpSecurity.Controls.Add(this.cmbSecMode);
            this.grpSecurity.Controls.Add(this.cmbSecLevel);
            this.grpSecurity.Location = new System.Drawing.Point(12, 202);
            this.grpSecurity.Name = "grpSecurity";
            this.grpSecurity.Size = new System.Drawing.Size(267, 136);
            this.grpSecurity.TabIndex = 1;
            this.grpSecurity.TabStop = false;
            this.grpSecurity.Text = "Security";
            // 
            // lblFPSMode
            // 
            this.lblFPSMode.AutoSize = true;
            this.lblFPSMode.Location = new System.Drawing.Point(6, 108);
            this.lblFPSMode.Name = "lblFPSMode";
            this.lblFPSMode.Size = new System.Drawing.Size(60, 13);
            this.lblFPSMode.TabIndex = 7;
            this.lblFPSMode.Text = "FPS Mode:";
            // 
            // lblFPSReason
            // 
            this.lblFPSReason.AutoSize = true;
            this.lblFPSReason.Location = new System.Drawing.Point(6, 81);
            this.lblFPSReason.Name = "lblFPSReason";
            this.lblFPSReason.Size = new System.Drawing.Size(70, 13);
            this.lblFPSReason.TabIndex = 6;
            this.lblFPSReason.Text = "FPS Reason:";
            // 
            // lblSecMode
            // 
            this.lblSecMode.AutoSize = true;
            this.lblSecMode.Location = new System.Drawing.Point(6, 54);
            this.lblSecMode.Name = "lblSecMode";
            this.lblSecMode.Size = new System.Drawing.Size(78, 13);
            this.lblSecMode.TabIndex = 5;
            this.lblSecMode.Text = "Security Mode:";
            // 
            // lblSecLevel
            // 
            this.lblSecLevel.AutoSize = true;
            this.lblSecLevel.Location = new System.Drawing.Point(6, 27);
            this.lblSecLevel.Name = "lblSecLevel";
            this.lblSecLevel.Size = new System.Drawing.Size(77, 13);
            this.lblSecLevel.TabIndex = 4;
            this.lblSecLevel.Text = "Security Level:";
            // 
            // cmbFPSMode
            // 
            this.cmbFPSMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbFPSMode.FormattingEnabled = true;
            this.cmbFPSMode.Location = new System.Drawing.Point(87, 105);
            this.cmbFPSMode.Name = "cmbFPSMode";
            this.cmbFPSMode.Size = new System.Drawing.Size(164, 21);
            this.cmbFPSMode.TabIndex = 3;
            // 
            // cmbFPSReason
            // 
            this.cmbFPSReason.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbFPSReason.FormattingEnabled = true;
            this.cmbFPSReason.Location = new System.Drawing.Point(87, 78);
            this.cmbFPSReason.Name = "cmbFPSReason";
            this.cmbFPSReason.Size = new System.Drawing.Size(164, 21);
            this.cmbFPSReason.TabIndex = 2;
            // 
            // cmbSecMode
            // 
            this.cmbSecMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbSecMode.FormattingEnabled = true;
            this.cmbSecMode.Location = new System.Drawing.Point(87, 51);
            this.cmbSecMode.Name = "cmbSecMode";
            this.cmbSecMode.Size = new System.Drawing.Size(164, 21);
            this.cmbSecMode.TabIndex = 1;
            // 
            // cmbSecLevel
            // 
            this.cmbSecLevel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbSecLevel.FormattingEnabled = true;
            this.cmbSecLevel.Location = new System.Drawing.Point(87, 24);
            this.cmbSecLevel.Name = "cmbSecLevel";
            this.cmbSecLevel.Size = new System.Drawing.Size(164, 21);
            this.cmbSecLevel.TabIndex = 0;
            // 
            // pGNTagDataGridViewTextBoxColumn
            // 
            this.pGNTagDataGridViewTextBoxColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.pGNTagDataGridViewTextBoxColumn.DataPropertyName = "PGNTag";
            this.pGNTagDataGridViewTextBoxColumn.FillWeight = 20F;
            this.pGNTagDataGridViewTextBoxColumn.HeaderText = "PGNTag";
            this.pGNTagDataGridViewTextBoxColumn.Name = "pGNTagDataGridViewTextBoxColumn";
            this.pGNTagDataGridViewTextBoxColumn.ReadOnly = true;
            this.pGNTagDataGridViewTextBoxColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable;
            // 
            // pIDDataGridViewTextBoxColumn
            // 
            this.pIDDataGridViewTextBoxColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.pIDDataGridViewTextBoxColumn.DataPropertyName = "PID";
            this.pIDDataGridViewTextBoxColumn.FillWeight = 20F;
            this.pIDDataGridViewTextBoxColumn.HeaderText = "PID";
            this.pIDDataGridViewTextBoxColumn.Name = "pIDDataGridViewTextBoxColumn";
            this.pIDDataGridViewTextBoxColumn.ReadOnly = true;
            this.pIDDataGridViewTextBoxColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable;
            // 
            // descriptionDataGridViewTextBoxColumn
            // 
            this.descriptionDataGridViewTextBoxColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.descriptionDataGridViewTextBoxColumn.DataPropertyName = "Description";
            this.descriptionDataGridViewTextBoxColumn.FillWeight = 20F;
            this.descriptionDataGridViewTextBoxColumn.HeaderText = "Description";
            this.descriptionDataGridViewTextBoxColumn.Name = "descriptionDataGridViewTextBoxColumn";
            this.descriptionDataGridViewTextBoxColumn.ReadOnly = true;
            this.descriptionDataGridViewTextBoxColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable;
            // 
            // byteValueDataGridViewTextBoxColumn
            // 
            this.byteValueDataGridViewTextBoxColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.byteValueDataGridViewTextBoxColumn.DataPropertyName = "ByteValue";
            this.byteValueDataGridViewTextBoxColumn.FillWeight = 20F;
            this.byteValueDataGridViewTextBoxColumn.HeaderText = "ByteValue";
            this.byteValueDataGridViewTextBoxColumn.Name = "byteValueDataGridViewTextBoxColumn";
            this.byteValueDataGridViewTextBoxColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable;
            // 
            // valueDataGridViewTextBoxColumn
            // 
            this.valueDataGridViewTextBoxColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.valueDataGridViewTextBoxColumn.DataPropertyName = "Value";
            this.valueDataGridViewTextBoxColumn.FillWeight = 20F;
            this.valueDataGridViewTextBoxColumn.HeaderText = "Value";
            this.valueDataGridViewTextBoxColumn.Name = "valueDataGridViewTextBoxColumn";
            this.valueDataGridViewTextBoxColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable;
            // 
            // pIDRowBindingSource
            // 
            this.pIDRowBindingSource.DataSource = typeof(CPIDRow);
            // 
            // addPIDToolStripMenuItem
            // 
            this.addPIDToolStripMenuItem.Name = "addPIDToolStripMenuItem";
            this.addPIDToolStripMenuItem.Size = new System.Drawing.Size(153, 22);
            this.addPIDToolStripMenuItem.Text = "Add PID";
            this.addPIDToolStripMenuItem.Click += new System.EventHandler(this.addPIDToolStripMenuItem_Click);
            // 
            // frmReadGrid
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(783, 350);
            this.Controls.Add(this.grpSecurity);
            this.Controls.Add(this.grpDataSimulation);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.Name = "frmReadGrid";
            this.Text = "Data";
            this.grpDataSimulation.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dgvPIDs)).EndInit();
            this.cmsPIDGrid.ResumeLayout(false);
            this.grpSecurity.ResumeLayout(false);
            this.grpSecurity.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pIDRowBindingSource)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.GroupBox grpDataSimulation;
        private System.Windows.Forms.DataGridView dgvPIDs;
        private System.Windows.Forms.BindingSource pIDRowBindingSource;
        private System.Windows.Forms.DataGridViewTextBoxColumn pGNTagDataGridViewTextBoxColumn;
        private System.Windows.Forms.DataGridViewTextBoxColumn pIDDataGridViewTextBoxColumn;
        private System.Windows.Forms.DataGridViewTextBoxColumn descriptionDataGridViewTextBoxColumn;
        private System.Windows.Forms.DataGridViewTextBoxColumn valueDataGridViewTextBoxColumn;
        private Common.GUI.DataGridViewByteTextBoxColumn byteValueDataGridViewTextBoxColumn;
        private System.Windows.Forms.GroupBox grpSecurity;
        private System.Windows.Forms.Label lblFPSMode;
        private System.Windows.Forms.Label lblFPSReason;
        private System.Windows.Forms.Label lblSecMode;
        private System.Windows.Forms.Label lblSecLevel;
        private System.Windows.Forms.ComboBox cmbFPSMode;
        private System.Windows.Forms.ComboBox cmbFPSReason;
        private System.Windows.Forms.ComboBox cmbSecMode;
        private System.Windows.Forms.ComboBox cmbSecLevel;
        private System.Windows.Forms.ContextMenuStrip cmsPIDGrid;
        private System.Windows.Forms.ToolStripMenuItem qualifiedDataToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem addPIDToolStripMenuItem;
    }
}
