namespace BDTManager
{
    partial class BDTRecords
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
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle1 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle2 = new System.Windows.Forms.DataGridViewCellStyle();
            this.grpBDTFiles = new System.Windows.Forms.GroupBox();
            this.btnAddBDT = new System.Windows.Forms.Button();
            this.dgvBDTFiles = new System.Windows.Forms.DataGridView();
            this.dgvtxtBDTRecord = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.dgvbtnEdit = new Common.GUI.DataGridViewExtendedButtonColumn();
            this.dgvbtnDeleteBDT = new Common.GUI.DataGridViewExtendedButtonColumn();
            this.cBDTRecordBindingSource = new System.Windows.Forms.BindingSource(this.components);
            this.dataGridViewTextBoxColumn1 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.dataGridViewExtendedButtonColumn1 = new Common.GUI.DataGridViewExtendedButtonColumn();
            this.dataGridViewExtendedButtonColumn2 = new Common.GUI.DataGridViewExtendedButtonColumn();
            this.grpBDTFiles.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvBDTFiles)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.cBDTRecordBindingSource)).BeginInit();
            this.SuspendLayout();
            // 
            // grpBDTFiles
            // 
            this.grpBDTFiles.Controls.Add(this.btnAddBDT);
            this.grpBDTFiles.Controls.Add(this.dgvBDTFiles);
            this.grpBDTFiles.Location = new System.Drawing.Point(12, 12);
            this.grpBDTFiles.Name = "grpBDTFiles";
            this.grpBDTFiles.Size = new System.Drawing.Size(641, 436);
            this.grpBDTFiles.TabIndex = 0;
            this.grpBDTFiles.TabStop = false;
            this.grpBDTFiles.Text = "BDT Files";
            // 
            // btnAddBDT
            // 
            this.btnAddBDT.Location = new System.Drawing.Point(233, 390);
            this.btnAddBDT.Name = "btnAddBDT";
            this.btnAddBDT.Size = new System.Drawing.Size(139, 23);
            this.btnAddBDT.TabIndex = 1;
            this.btnAddBDT.Text = "Add BDT File";
            this.btnAddBDT.UseVisualStyleBackColor = true;
            this.btnAddBDT.Click += new System.EventHandler(this.btnAddBDT_Click);
            // 
            // dgvBDTFiles
            // 
            this.dgvBDTFiles.AllowUserToAddRows = false;
            this.dgvBDTFiles.AllowUserToDeleteRows = false;
            this.dgvBDTFiles.AllowUserToResizeColumns = false;
            this.dgvBDTFiles.AllowUserToResizeRows = false;
            this.dgvBDTFiles.AutoGenerateColumns = false;
            this.dgvBDTFiles.BackgroundColor = System.Drawing.SystemColors.Window;
            this.dgvBDTFiles.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.Raised;
            this.dgvBDTFiles.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvBDTFiles.ColumnHeadersVisible = false;
            this.dgvBDTFiles.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.dgvtxtBDTRecord,
            this.dgvbtnEdit,
            this.dgvbtnDeleteBDT});
            this.dgvBDTFiles.DataSource = this.cBDTRecordBindingSource;
            this.dgvBDTFiles.GridColor = System.Drawing.SystemColors.Window;
            this.dgvBDTFiles.Location = new System.Drawing.Point(6, 19);
            this.dgvBDTFiles.Name = "dgvBDTFiles";
            this.dgvBDTFiles.ReadOnly = true;
            this.dgvBDTFiles.Size = new System.Drawing.Size(629, 347);
            this.dgvBDTFiles.TabIndex = 0;
            this.dgvBDTFiles.CellFormatting += new System.Windows.Forms.DataGridViewCellFormattingEventHandler(this.dgvBDTFiles_CellFormatting);
            this.dgvBDTFiles.CellContentClick += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvBDTFiles_CellContentClick);
            // 
            // dgvtxtBDTRecord
            // 
            this.dgvtxtBDTRecord.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.dgvtxtBDTRecord.DataPropertyName = "BDTRecord";
            dataGridViewCellStyle1.BackColor = System.Drawing.Color.White;
            dataGridViewCellStyle1.ForeColor = System.Drawing.Color.Black;
            dataGridViewCellStyle1.SelectionBackColor = System.Drawing.Color.White;
            dataGridViewCellStyle1.SelectionForeColor = System.Drawing.Color.Black;
            dataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dgvtxtBDTRecord.DefaultCellStyle = dataGridViewCellStyle1;
            this.dgvtxtBDTRecord.DividerWidth = 3;
            this.dgvtxtBDTRecord.FillWeight = 80F;
            this.dgvtxtBDTRecord.HeaderText = "BDTRecord";
            this.dgvtxtBDTRecord.Name = "dgvtxtBDTRecord";
            this.dgvtxtBDTRecord.ReadOnly = true;
            this.dgvtxtBDTRecord.Resizable = System.Windows.Forms.DataGridViewTriState.False;
            this.dgvtxtBDTRecord.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable;
            // 
            // dgvbtnEdit
            // 
            this.dgvbtnEdit.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.dgvbtnEdit.DividerWidth = 3;
            this.dgvbtnEdit.FillWeight = 5F;
            this.dgvbtnEdit.HeaderText = "Edit BDT File";
            this.dgvbtnEdit.Image = null;
            this.dgvbtnEdit.Name = "dgvbtnEdit";
            this.dgvbtnEdit.ReadOnly = true;
            this.dgvbtnEdit.Resizable = System.Windows.Forms.DataGridViewTriState.False;
            this.dgvbtnEdit.ToolTipText = "Edit File";
            // 
            // dgvbtnDeleteBDT
            // 
            this.dgvbtnDeleteBDT.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.dgvbtnDeleteBDT.FillWeight = 5F;
            this.dgvbtnDeleteBDT.HeaderText = "Delete BDT";
            this.dgvbtnDeleteBDT.Image = null;
            this.dgvbtnDeleteBDT.Name = "dgvbtnDeleteBDT";
            this.dgvbtnDeleteBDT.ReadOnly = true;
            this.dgvbtnDeleteBDT.Resizable = System.Windows.Forms.DataGridViewTriState.False;
            this.dgvbtnDeleteBDT.ToolTipText = "Delete File";
            // 
            // cBDTRecordBindingSource
            // 
            this.cBDTRecordBindingSource.DataSource = typeof(BDTManager.CBDTRecord);
            // 
            // dataGridViewTextBoxColumn1
            // 
            this.dataGridViewTextBoxColumn1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.dataGridViewTextBoxColumn1.DataPropertyName = "BDTRecord";
            dataGridViewCellStyle2.BackColor = System.Drawing.Color.White;
            dataGridViewCellStyle2.ForeColor = System.Drawing.Color.Black;
            dataGridViewCellStyle2.SelectionBackColor = System.Drawing.Color.White;
            dataGridViewCellStyle2.SelectionForeColor = System.Drawing.Color.Black;
            dataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dataGridViewTextBoxColumn1.DefaultCellStyle = dataGridViewCellStyle2;
            this.dataGridViewTextBoxColumn1.DividerWidth = 3;
            this.dataGridViewTextBoxColumn1.FillWeight = 80F;
            this.dataGridViewTextBoxColumn1.HeaderText = "BDTRecord";
            this.dataGridViewTextBoxColumn1.Name = "dataGridViewTextBoxColumn1";
            this.dataGridViewTextBoxColumn1.Resizable = System.Windows.Forms.DataGridViewTriState.False;
            this.dataGridViewTextBoxColumn1.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable;
            // 
            // dataGridViewExtendedButtonColumn1
            // 
            this.dataGridViewExtendedButtonColumn1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.dataGridViewExtendedButtonColumn1.DividerWidth = 3;
            this.dataGridViewExtendedButtonColumn1.FillWeight = 5F;
            this.dataGridViewExtendedButtonColumn1.HeaderText = "Edit BDT File";
            this.dataGridViewExtendedButtonColumn1.Image = null;
            this.dataGridViewExtendedButtonColumn1.Name = "dataGridViewExtendedButtonColumn1";
            this.dataGridViewExtendedButtonColumn1.Resizable = System.Windows.Forms.DataGridViewTriState.False;
            this.dataGridViewExtendedButtonColumn1.ToolTipText = "Edit File";
            // 
            // dataGridViewExtendedButtonColumn2
            // 
            this.dataGridViewExtendedButtonColumn2.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.dataGridViewExtendedButtonColumn2.FillWeight = 5F;
            this.dataGridViewExtendedButtonColumn2.HeaderText = "Delete BDT";
            this.dataGridViewExtendedButtonColumn2.Image = null;
            this.dataGridViewExtendedButtonColumn2.Name = "dataGridViewExtendedButtonColumn2";
            this.dataGridViewExtendedButtonColumn2.Resizable = System.Windows.Forms.DataGridViewTriState.False;
            this.dataGridViewExtendedButtonColumn2.ToolTipText = "Delete File";
            // 
            // BDTRecords
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(665, 460);
            this.Controls.Add(this.grpBDTFiles);
            this.Name = "BDTRecords";
            this.Text = "BDTRecords";
            this.grpBDTFiles.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dgvBDTFiles)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.cBDTRecordBindingSource)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.GroupBox grpBDTFiles;
        private System.Windows.Forms.DataGridView dgvBDTFiles;
        private System.Windows.Forms.Button btnAddBDT;
        private System.Windows.Forms.BindingSource cBDTRecordBindingSource;
        private System.Windows.Forms.DataGridViewTextBoxColumn dgvtxtBDTRecord;
        private Common.GUI.DataGridViewExtendedButtonColumn dgvbtnEdit;
        private Common.GUI.DataGridViewExtendedButtonColumn dgvbtnDeleteBDT;
        private System.Windows.Forms.DataGridViewTextBoxColumn dataGridViewTextBoxColumn1;
        private Common.GUI.DataGridViewExtendedButtonColumn dataGridViewExtendedButtonColumn1;
        private Common.GUI.DataGridViewExtendedButtonColumn dataGridViewExtendedButtonColumn2;
    }
}
