namespace DiagnosticCodesManager
{
    partial class frmDiagnosticCodes
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        private void InitializeComponent()
        {
            this.tabControl = new System.Windows.Forms.TabControl();
            this.tabCodes = new System.Windows.Forms.TabPage();
            this.dgvCodes = new System.Windows.Forms.DataGridView();
            this.tabCIDFMI = new System.Windows.Forms.TabPage();
            this.splitCIDFMI = new System.Windows.Forms.SplitContainer();
            this.dgvCIDs = new System.Windows.Forms.DataGridView();
            this.dgvFMIs = new System.Windows.Forms.DataGridView();
            this.colCID = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colFMI = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.tabControl.SuspendLayout();
            this.tabCodes.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvCodes)).BeginInit();
            this.tabCIDFMI.SuspendLayout();
            this.splitCIDFMI.Panel1.SuspendLayout();
            this.splitCIDFMI.Panel2.SuspendLayout();
            this.splitCIDFMI.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvCIDs)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.dgvFMIs)).BeginInit();
            this.SuspendLayout();
            //
            // tabControl
            //
            this.tabControl.Controls.Add(this.tabCodes);
            this.tabControl.Controls.Add(this.tabCIDFMI);
            this.tabControl.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tabControl.Name = "tabControl";
            this.tabControl.SelectedIndex = 0;
            //
            // tabCodes
            //
            this.tabCodes.Controls.Add(this.dgvCodes);
            this.tabCodes.Name = "tabCodes";
            this.tabCodes.Text = "Diagnostic Codes";
            //
            // dgvCodes
            //
            this.dgvCodes.AllowUserToAddRows = true;
            this.dgvCodes.AllowUserToDeleteRows = true;
            this.dgvCodes.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvCodes.Dock = System.Windows.Forms.DockStyle.Fill;
            this.dgvCodes.Name = "dgvCodes";
            //
            // tabCIDFMI
            //
            this.tabCIDFMI.Controls.Add(this.splitCIDFMI);
            this.tabCIDFMI.Name = "tabCIDFMI";
            this.tabCIDFMI.Text = "CID/FMI";
            //
            // splitCIDFMI
            //
            this.splitCIDFMI.Dock = System.Windows.Forms.DockStyle.Fill;
            this.splitCIDFMI.Name = "splitCIDFMI";
            this.splitCIDFMI.Panel1.Controls.Add(this.dgvCIDs);
            this.splitCIDFMI.Panel2.Controls.Add(this.dgvFMIs);
            //
            // dgvCIDs
            //
            this.dgvCIDs.AllowUserToAddRows = false;
            this.dgvCIDs.AllowUserToDeleteRows = false;
            this.dgvCIDs.ReadOnly = true;
            this.dgvCIDs.Dock = System.Windows.Forms.DockStyle.Fill;
            this.dgvCIDs.Name = "dgvCIDs";
            this.dgvCIDs.AutoGenerateColumns = false;
            this.dgvCIDs.Columns.Add(this.colCID);
            //
            // colCID
            //
            this.colCID.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.colCID.DataPropertyName = "DisplayString";
            this.colCID.HeaderText = "CID";
            this.colCID.Name = "colCID";
            //
            // dgvFMIs
            //
            this.dgvFMIs.AllowUserToAddRows = false;
            this.dgvFMIs.AllowUserToDeleteRows = false;
            this.dgvFMIs.ReadOnly = true;
            this.dgvFMIs.Dock = System.Windows.Forms.DockStyle.Fill;
            this.dgvFMIs.Name = "dgvFMIs";
            this.dgvFMIs.AutoGenerateColumns = false;
            this.dgvFMIs.Columns.Add(this.colFMI);
            //
            // colFMI
            //
            this.colFMI.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.colFMI.DataPropertyName = "DisplayString";
            this.colFMI.HeaderText = "FMI";
            this.colFMI.Name = "colFMI";
            //
            // frmDiagnosticCodes
            //
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(760, 360);
            this.Controls.Add(this.tabControl);
            this.Name = "frmDiagnosticCodes";
            this.Text = "Diagnostic Codes";
            this.tabControl.ResumeLayout(false);
            this.tabCodes.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dgvCodes)).EndInit();
            this.tabCIDFMI.ResumeLayout(false);
            this.splitCIDFMI.Panel1.ResumeLayout(false);
            this.splitCIDFMI.Panel2.ResumeLayout(false);
            this.splitCIDFMI.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dgvCIDs)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.dgvFMIs)).EndInit();
            this.ResumeLayout(false);
        }

        #endregion

        private System.Windows.Forms.TabControl tabControl;
        private System.Windows.Forms.TabPage tabCodes;
        private System.Windows.Forms.DataGridView dgvCodes;
        private System.Windows.Forms.TabPage tabCIDFMI;
        private System.Windows.Forms.SplitContainer splitCIDFMI;
        private System.Windows.Forms.DataGridView dgvCIDs;
        private System.Windows.Forms.DataGridView dgvFMIs;
        private System.Windows.Forms.DataGridViewTextBoxColumn colCID;
        private System.Windows.Forms.DataGridViewTextBoxColumn colFMI;
    }
}
