namespace Bellatec.SR.IntegratorApp
{
    partial class frmSRIntegrator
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
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle1 = new System.Windows.Forms.DataGridViewCellStyle();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmSRIntegrator));
            this.btn_Ok = new System.Windows.Forms.Button();
            this.lbl_Header = new System.Windows.Forms.Label();
            this.pnl_Container = new System.Windows.Forms.Panel();
            this.rdb_Openreport = new System.Windows.Forms.RadioButton();
            this.pnlRunningSR = new System.Windows.Forms.Panel();
            this.dgv_SRRunning = new System.Windows.Forms.DataGridView();
            this.panel1 = new System.Windows.Forms.Panel();
            this.txt_filename = new System.Windows.Forms.TextBox();
            this.pnl_Split2 = new System.Windows.Forms.Panel();
            this.pnl_Split1 = new System.Windows.Forms.Panel();
            this.btn_Browse = new System.Windows.Forms.Button();
            this.rdb_NewReport = new System.Windows.Forms.RadioButton();
            this.rdb_Existingreport = new System.Windows.Forms.RadioButton();
            this.btn_Cancel = new System.Windows.Forms.Button();
            this.openFileDialog_ExistingRt = new System.Windows.Forms.OpenFileDialog();
            this.pnl_Container.SuspendLayout();
            this.pnlRunningSR.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgv_SRRunning)).BeginInit();
            this.SuspendLayout();
            // 
            // btn_Ok
            // 
            this.btn_Ok.Enabled = false;
            this.btn_Ok.Location = new System.Drawing.Point(554, 458);
            this.btn_Ok.Name = "btn_Ok";
            this.btn_Ok.Size = new System.Drawing.Size(87, 27);
            this.btn_Ok.TabIndex = 2;
            this.btn_Ok.Text = "Ok";
            this.btn_Ok.UseVisualStyleBackColor = true;
            this.btn_Ok.Click += new System.EventHandler(this.btnOk_Click);
            // 
            // lbl_Header
            // 
            this.lbl_Header.AutoSize = true;
            this.lbl_Header.Location = new System.Drawing.Point(30, 16);
            this.lbl_Header.Name = "lbl_Header";
            this.lbl_Header.Size = new System.Drawing.Size(294, 15);
            this.lbl_Header.TabIndex = 0;
            this.lbl_Header.Text = "Select which service report to add this information to:";
            // 
            // pnl_Container
            // 
            this.pnl_Container.Controls.Add(this.rdb_Openreport);
            this.pnl_Container.Controls.Add(this.pnlRunningSR);
            this.pnl_Container.Controls.Add(this.panel1);
            this.pnl_Container.Controls.Add(this.txt_filename);
            this.pnl_Container.Controls.Add(this.pnl_Split2);
            this.pnl_Container.Controls.Add(this.pnl_Split1);
            this.pnl_Container.Controls.Add(this.btn_Browse);
            this.pnl_Container.Controls.Add(this.rdb_NewReport);
            this.pnl_Container.Controls.Add(this.rdb_Existingreport);
            this.pnl_Container.Location = new System.Drawing.Point(26, 41);
            this.pnl_Container.Name = "pnl_Container";
            this.pnl_Container.Size = new System.Drawing.Size(751, 411);
            this.pnl_Container.TabIndex = 1;
            // 
            // rdb_Openreport
            // 
            this.rdb_Openreport.AutoSize = true;
            this.rdb_Openreport.Location = new System.Drawing.Point(4, 3);
            this.rdb_Openreport.Name = "rdb_Openreport";
            this.rdb_Openreport.Size = new System.Drawing.Size(342, 19);
            this.rdb_Openreport.TabIndex = 0;
            this.rdb_Openreport.Text = "Use a service report that is currently open on this machine";
            this.rdb_Openreport.UseVisualStyleBackColor = true;
            this.rdb_Openreport.CheckedChanged += new System.EventHandler(this.rdb_Openreport_CheckedChanged);
            // 
            // pnlRunningSR
            // 
            this.pnlRunningSR.Controls.Add(this.dgv_SRRunning);
            this.pnlRunningSR.Location = new System.Drawing.Point(13, 23);
            this.pnlRunningSR.Name = "pnlRunningSR";
            this.pnlRunningSR.Size = new System.Drawing.Size(727, 226);
            this.pnlRunningSR.TabIndex = 9;
            this.pnlRunningSR.Click += new System.EventHandler(this.pnlRunningSR_Click);
            // 
            // dgv_SRRunning
            // 
            this.dgv_SRRunning.AllowUserToAddRows = false;
            this.dgv_SRRunning.AllowUserToDeleteRows = false;
            this.dgv_SRRunning.AllowUserToResizeRows = false;
            this.dgv_SRRunning.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCellsExceptHeaders;
            this.dgv_SRRunning.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            dataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Window;
            dataGridViewCellStyle1.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.ControlText;
            dataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dgv_SRRunning.DefaultCellStyle = dataGridViewCellStyle1;
            this.dgv_SRRunning.Location = new System.Drawing.Point(19, 3);
            this.dgv_SRRunning.Name = "dgv_SRRunning";
            this.dgv_SRRunning.ReadOnly = true;
            this.dgv_SRRunning.RowHeadersVisible = false;
            this.dgv_SRRunning.RowTemplate.DefaultCellStyle.Alignment = System.Windows.Forms.DataGridViewContentAlignment.TopLeft;
            this.dgv_SRRunning.RowTemplate.DefaultCellStyle.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dgv_SRRunning.RowTemplate.Height = 20;
            this.dgv_SRRunning.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
            this.dgv_SRRunning.ShowEditingIcon = false;
            this.dgv_SRRunning.Size = new System.Drawing.Size(697, 216);
            this.dgv_SRRunning.TabIndex = 3;
            this.dgv_SRRunning.RowEnter += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgv_SRRunning_RowEnter);
            this.dgv_SRRunning.SelectionChanged += new System.EventHandler(this.dgv_SRRunning_SelectionChanged);
            // 
            // panel1
            // 
            this.panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.panel1.Location = new System.Drawing.Point(13, 404);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(716, 4);
            this.panel1.TabIndex = 8;
            // 
            // txt_filename
            // 
            this.txt_filename.BackColor = System.Drawing.SystemColors.InactiveBorder;
            this.txt_filename.Location = new System.Drawing.Point(143, 310);
            this.txt_filename.Name = "txt_filename";
            this.txt_filename.ReadOnly = true;
            this.txt_filename.Size = new System.Drawing.Size(586, 21);
            this.txt_filename.TabIndex = 6;
            this.txt_filename.TabStop = false;
            // 
            // pnl_Split2
            // 
            this.pnl_Split2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.pnl_Split2.Location = new System.Drawing.Point(13, 348);
            this.pnl_Split2.Name = "pnl_Split2";
            this.pnl_Split2.Size = new System.Drawing.Size(716, 4);
            this.pnl_Split2.TabIndex = 7;
            // 
            // pnl_Split1
            // 
            this.pnl_Split1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.pnl_Split1.Location = new System.Drawing.Point(13, 266);
            this.pnl_Split1.Name = "pnl_Split1";
            this.pnl_Split1.Size = new System.Drawing.Size(716, 4);
            this.pnl_Split1.TabIndex = 4;
            // 
            // btn_Browse
            // 
            this.btn_Browse.Location = new System.Drawing.Point(32, 308);
            this.btn_Browse.Name = "btn_Browse";
            this.btn_Browse.Size = new System.Drawing.Size(75, 23);
            this.btn_Browse.TabIndex = 5;
            this.btn_Browse.Text = "Browse...";
            this.btn_Browse.UseVisualStyleBackColor = true;
            this.btn_Browse.Click += new System.EventHandler(this.btn_Browse_Click);
            // 
            // rdb_NewReport
            // 
            this.rdb_NewReport.AutoSize = true;
            this.rdb_NewReport.Location = new System.Drawing.Point(4, 367);
            this.rdb_NewReport.Name = "rdb_NewReport";
            this.rdb_NewReport.Size = new System.Drawing.Size(121, 19);
            this.rdb_NewReport.TabIndex = 2;
            this.rdb_NewReport.Text = "Start a new report";
            this.rdb_NewReport.UseVisualStyleBackColor = true;
            this.rdb_NewReport.CheckedChanged += new System.EventHandler(this.rdb_NewReport_CheckedChanged);
            // 
            // rdb_Existingreport
            // 
            this.rdb_Existingreport.AutoSize = true;
            this.rdb_Existingreport.Location = new System.Drawing.Point(5, 283);
            this.rdb_Existingreport.Name = "rdb_Existingreport";
            this.rdb_Existingreport.Size = new System.Drawing.Size(249, 19);
            this.rdb_Existingreport.TabIndex = 1;
            this.rdb_Existingreport.Text = "Use a previously-saved service report file";
            this.rdb_Existingreport.UseVisualStyleBackColor = true;
            this.rdb_Existingreport.CheckedChanged += new System.EventHandler(this.rdb_Existingreport_CheckedChanged);
            // 
            // btn_Cancel
            // 
            this.btn_Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btn_Cancel.Location = new System.Drawing.Point(688, 458);
            this.btn_Cancel.Name = "btn_Cancel";
            this.btn_Cancel.Size = new System.Drawing.Size(87, 27);
            this.btn_Cancel.TabIndex = 3;
            this.btn_Cancel.Text = "Cancel";
            this.btn_Cancel.UseVisualStyleBackColor = true;
            this.btn_Cancel.Click += new System.EventHandler(this.btn_Cancel_Click);
            // 
            // frmSRIntegrator
            // 
            this.AcceptButton = this.btn_Ok;
            this.AutoScaleDimensions = new System.Drawing.SizeF(7F, 15F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.btn_Cancel;
            this.ClientSize = new System.Drawing.Size(794, 494);
            this.Controls.Add(this.btn_Cancel);
            this.Controls.Add(this.pnl_Container);
            this.Controls.Add(this.lbl_Header);
            this.Controls.Add(this.btn_Ok);
            this.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.Name = "frmSRIntegrator";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Select a service report";
            this.Shown += new System.EventHandler(this.frmSRIntegrator_Shown);
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.frmSRIntegrator_FormClosing);
            this.Load += new System.EventHandler(this.frmSRIntegrator_Load);
            this.pnl_Container.ResumeLayout(false);
            this.pnl_Container.PerformLayout();
            this.pnlRunningSR.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dgv_SRRunning)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.Button btn_Ok;
        private System.Windows.Forms.Label lbl_Header;
        private System.Windows.Forms.Panel pnl_Container;
        private System.Windows.Forms.Button btn_Browse;
        private System.Windows.Forms.DataGridView dgv_SRRunning;
        private System.Windows.Forms.RadioButton rdb_NewReport;
        private System.Windows.Forms.RadioButton rdb_Existingreport;
        private System.Windows.Forms.RadioButton rdb_Openreport;
        private System.Windows.Forms.Button btn_Cancel;
        private System.Windows.Forms.OpenFileDialog openFileDialog_ExistingRt;
        private System.Windows.Forms.Panel pnl_Split2;
        private System.Windows.Forms.Panel pnl_Split1;
        private System.Windows.Forms.TextBox txt_filename;
        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.Panel pnlRunningSR;
    }
}
