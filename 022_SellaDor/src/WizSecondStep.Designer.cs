namespace SellaDor
{
    partial class WizSecondStep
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

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(WizSecondStep));
            this.ECMTree = new System.Windows.Forms.TreeView();
            this.panel1 = new System.Windows.Forms.Panel();
            this.LogFileInfoGrpBox = new System.Windows.Forms.GroupBox();
            this.CreationTimeLbl = new System.Windows.Forms.Label();
            this.CreationDateLbl = new System.Windows.Forms.Label();
            this.CriticalErrLbl = new System.Windows.Forms.Label();
            this.DateRangeGroupBox = new System.Windows.Forms.GroupBox();
            this.ToDatePicker = new System.Windows.Forms.DateTimePicker();
            this.FromDatePicker = new System.Windows.Forms.DateTimePicker();
            this.ToLbl = new System.Windows.Forms.Label();
            this.FromLbl = new System.Windows.Forms.Label();
            this.SelectLogFileLbl = new System.Windows.Forms.Label();
            this.LogFilesChkListBox = new System.Windows.Forms.CheckedListBox();
            this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.panel2 = new System.Windows.Forms.Panel();
            this.EcmInfoLbl = new System.Windows.Forms.Label();
            this.errorProvider1 = new System.Windows.Forms.ErrorProvider(this.components);
            this.panel1.SuspendLayout();
            this.LogFileInfoGrpBox.SuspendLayout();
            this.DateRangeGroupBox.SuspendLayout();
            this.tableLayoutPanel1.SuspendLayout();
            this.panel2.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.errorProvider1)).BeginInit();
            this.SuspendLayout();
            // 
            // ECMTree
            // 
            resources.ApplyResources(this.ECMTree, "ECMTree");
            this.ECMTree.Name = "ECMTree";
            System.Windows.Forms.TreeNode treeNode1 = ((System.Windows.Forms.TreeNode)(resources.GetObject("ECMTree.Nodes")));
            this.ECMTree.Nodes.AddRange(new System.Windows.Forms.TreeNode[] {
            treeNode1});
            // 
            // panel1
            // 
            resources.ApplyResources(this.panel1, "panel1");
            this.panel1.Controls.Add(this.LogFileInfoGrpBox);
            this.panel1.Controls.Add(this.CriticalErrLbl);
            this.panel1.Controls.Add(this.DateRangeGroupBox);
            this.panel1.Controls.Add(this.SelectLogFileLbl);
            this.panel1.Controls.Add(this.LogFilesChkListBox);
            this.panel1.Name = "panel1";
            // 
            // LogFileInfoGrpBox
            // 
            resources.ApplyResources(this.LogFileInfoGrpBox, "LogFileInfoGrpBox");
            this.LogFileInfoGrpBox.Controls.Add(this.CreationTimeLbl);
            this.LogFileInfoGrpBox.Controls.Add(this.CreationDateLbl);
            this.LogFileInfoGrpBox.Name = "LogFileInfoGrpBox";
            this.LogFileInfoGrpBox.TabStop = false;
            // 
            // CreationTimeLbl
            // 
            resources.ApplyResources(this.CreationTimeLbl, "CreationTimeLbl");
            this.CreationTimeLbl.Name = "CreationTimeLbl";
            // 
            // CreationDateLbl
            // 
            resources.ApplyResources(this.CreationDateLbl, "CreationDateLbl");
            this.CreationDateLbl.Name = "CreationDateLbl";
            // 
            // CriticalErrLbl
            // 
            resources.ApplyResources(this.CriticalErrLbl, "CriticalErrLbl");
            this.CriticalErrLbl.ForeColor = System.Drawing.Color.Red;
            this.CriticalErrLbl.Name = "CriticalErrLbl";
            // 
            // DateRangeGroupBox
            // 
            resources.ApplyResources(this.DateRangeGroupBox, "DateRangeGroupBox");
            this.DateRangeGroupBox.Controls.Add(this.ToDatePicker);
            this.DateRangeGroupBox.Controls.Add(this.FromDatePicker);
            this.DateRangeGroupBox.Controls.Add(this.ToLbl);
            this.DateRangeGroupBox.Controls.Add(this.FromLbl);
            this.DateRangeGroupBox.Name = "DateRangeGroupBox";
            this.DateRangeGroupBox.TabStop = false;
            // 
            // ToDatePicker
            // 
            resources.ApplyResources(this.ToDatePicker, "ToDatePicker");
            this.ToDatePicker.Name = "ToDatePicker";
            this.ToDatePicker.ValueChanged += new System.EventHandler(this.ToDatePicker_ValueChanged);
            // 
            // FromDatePicker
            // 
            resources.ApplyResources(this.FromDatePicker, "FromDatePicker");
            this.FromDatePicker.Name = "FromDatePicker";
            this.FromDatePicker.ValueChanged += new System.EventHandler(this.FromDatePicker_ValueChanged);
            // 
            // ToLbl
            // 
            resources.ApplyResources(this.ToLbl, "ToLbl");
            this.ToLbl.Name = "ToLbl";
            // 
            // FromLbl
            // 
            resources.ApplyResources(this.FromLbl, "FromLbl");
            this.FromLbl.Name = "FromLbl";
            // 
            // SelectLogFileLbl
            // 
            resources.ApplyResources(this.SelectLogFileLbl, "SelectLogFileLbl");
            this.SelectLogFileLbl.Name = "SelectLogFileLbl";
            // 
            // LogFilesChkListBox
            // 
            resources.ApplyResources(this.LogFilesChkListBox, "LogFilesChkListBox");
            this.LogFilesChkListBox.CheckOnClick = true;
            this.LogFilesChkListBox.FormattingEnabled = true;
            this.LogFilesChkListBox.Name = "LogFilesChkListBox";
            this.LogFilesChkListBox.SelectedIndexChanged += new System.EventHandler(this.LogFilesChkListBox_SelectedIndexChanged);
            // 
            // tableLayoutPanel1
            // 
            resources.ApplyResources(this.tableLayoutPanel1, "tableLayoutPanel1");
            this.tableLayoutPanel1.Controls.Add(this.panel1, 0, 0);
            this.tableLayoutPanel1.Controls.Add(this.panel2, 1, 0);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            // 
            // panel2
            // 
            this.panel2.Controls.Add(this.EcmInfoLbl);
            this.panel2.Controls.Add(this.ECMTree);
            resources.ApplyResources(this.panel2, "panel2");
            this.panel2.Name = "panel2";
            // 
            // EcmInfoLbl
            // 
            resources.ApplyResources(this.EcmInfoLbl, "EcmInfoLbl");
            this.EcmInfoLbl.Name = "EcmInfoLbl";
            // 
            // errorProvider1
            // 
            this.errorProvider1.BlinkRate = 350;
            this.errorProvider1.ContainerControl = this;
            // 
            // WizSecondStep
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.tableLayoutPanel1);
            this.Name = "WizSecondStep";
            this.Load += new System.EventHandler(this.WizSecondStep_Load);
            this.panel1.ResumeLayout(false);
            this.LogFileInfoGrpBox.ResumeLayout(false);
            this.DateRangeGroupBox.ResumeLayout(false);
            this.DateRangeGroupBox.PerformLayout();
            this.tableLayoutPanel1.ResumeLayout(false);
            this.panel2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.errorProvider1)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        private System.Windows.Forms.Label SelectLogFileLbl;
        private System.Windows.Forms.DateTimePicker ToDatePicker;
        private System.Windows.Forms.Label ToLbl;
        private System.Windows.Forms.Label FromLbl;
        internal System.Windows.Forms.Panel panel1;
        public System.Windows.Forms.TreeView ECMTree;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
        public System.Windows.Forms.CheckedListBox LogFilesChkListBox;
        public System.Windows.Forms.GroupBox DateRangeGroupBox;
        public System.Windows.Forms.DateTimePicker FromDatePicker;
        private System.Windows.Forms.Label CriticalErrLbl;
        private System.Windows.Forms.ErrorProvider errorProvider1;
        private System.Windows.Forms.GroupBox LogFileInfoGrpBox;
        private System.Windows.Forms.Label CreationTimeLbl;
        private System.Windows.Forms.Label CreationDateLbl;
        private System.Windows.Forms.Panel panel2;
        private System.Windows.Forms.Label EcmInfoLbl;
    }
}
