namespace LogViewer
{
    partial class Form1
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(Form1));
            this.fileSystemWatcher1 = new System.IO.FileSystemWatcher();
            this.toolStrip1 = new System.Windows.Forms.ToolStrip();
            this.toolStripLabelSelectLog = new System.Windows.Forms.ToolStripLabel();
            this.toolStripComboBoxSelectLog = new System.Windows.Forms.ToolStripComboBox();
            this.toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.toolStripLabelCurrentLog = new System.Windows.Forms.ToolStripLabel();
            this.toolStripTextBoxCurrentLog = new System.Windows.Forms.ToolStripTextBox();
            this.toolStripButtonAutoscroll = new System.Windows.Forms.ToolStripButton();
            this.textBox1 = new System.Windows.Forms.TextBox();
            ((System.ComponentModel.ISupportInitialize)(this.fileSystemWatcher1)).BeginInit();
            this.toolStrip1.SuspendLayout();
            this.SuspendLayout();
            // 
            // fileSystemWatcher1
            // 
            this.fileSystemWatcher1.EnableRaisingEvents = true;
            this.fileSystemWatcher1.NotifyFilter = System.IO.NotifyFilters.LastWrite;
            this.fileSystemWatcher1.SynchronizingObject = this;
            this.fileSystemWatcher1.Changed += new System.IO.FileSystemEventHandler(this.fileSystemWatcher1_Changed);
            // 
            // toolStrip1
            // 
            this.toolStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.toolStripLabelSelectLog,
            this.toolStripComboBoxSelectLog,
            this.toolStripSeparator1,
            this.toolStripLabelCurrentLog,
            this.toolStripTextBoxCurrentLog,
            this.toolStripButtonAutoscroll});
            this.toolStrip1.Location = new System.Drawing.Point(0, 0);
            this.toolStrip1.Name = "toolStrip1";
            this.toolStrip1.Size = new System.Drawing.Size(726, 25);
            this.toolStrip1.TabIndex = 1;
            this.toolStrip1.Text = "toolStrip1";
            // 
            // toolStripLabelSelectLog
            // 
            this.toolStripLabelSelectLog.Name = "toolStripLabelSelectLog";
            this.toolStripLabelSelectLog.Size = new System.Drawing.Size(113, 22);
            this.toolStripLabelSelectLog.Text = "Select log set to view:";
            // 
            // toolStripComboBoxSelectLog
            // 
            this.toolStripComboBoxSelectLog.DropDownHeight = 250;
            this.toolStripComboBoxSelectLog.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.toolStripComboBoxSelectLog.IntegralHeight = false;
            this.toolStripComboBoxSelectLog.Name = "toolStripComboBoxSelectLog";
            this.toolStripComboBoxSelectLog.Size = new System.Drawing.Size(200, 25);
            this.toolStripComboBoxSelectLog.Sorted = true;
            // 
            // toolStripSeparator1
            // 
            this.toolStripSeparator1.Name = "toolStripSeparator1";
            this.toolStripSeparator1.Size = new System.Drawing.Size(6, 25);
            // 
            // toolStripLabelCurrentLog
            // 
            this.toolStripLabelCurrentLog.Name = "toolStripLabelCurrentLog";
            this.toolStripLabelCurrentLog.Size = new System.Drawing.Size(64, 22);
            this.toolStripLabelCurrentLog.Text = "Current Log";
            // 
            // toolStripTextBoxCurrentLog
            // 
            this.toolStripTextBoxCurrentLog.Name = "toolStripTextBoxCurrentLog";
            this.toolStripTextBoxCurrentLog.Size = new System.Drawing.Size(180, 25);
            // 
            // toolStripButtonAutoscroll
            // 
            this.toolStripButtonAutoscroll.Checked = true;
            this.toolStripButtonAutoscroll.CheckOnClick = true;
            this.toolStripButtonAutoscroll.CheckState = System.Windows.Forms.CheckState.Checked;
            this.toolStripButtonAutoscroll.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            this.toolStripButtonAutoscroll.Image = ((System.Drawing.Image)(resources.GetObject("toolStripButtonAutoscroll.Image")));
            this.toolStripButtonAutoscroll.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolStripButtonAutoscroll.Name = "toolStripButtonAutoscroll";
            this.toolStripButtonAutoscroll.Size = new System.Drawing.Size(58, 22);
            this.toolStripButtonAutoscroll.Text = "Autoscroll";
            // 
            // textBox1
            // 
            this.textBox1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.textBox1.Location = new System.Drawing.Point(0, 25);
            this.textBox1.Multiline = true;
            this.textBox1.Name = "textBox1";
            this.textBox1.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.textBox1.Size = new System.Drawing.Size(726, 709);
            this.textBox1.TabIndex = 3;
            // 
            // Form1
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(726, 734);
            this.Controls.Add(this.textBox1);
            this.Controls.Add(this.toolStrip1);
            this.Name = "Form1";
            this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show;
            this.Text = "Log Viewer";
            this.Load += new System.EventHandler(this.Form1_Load);
            ((System.ComponentModel.ISupportInitialize)(this.fileSystemWatcher1)).EndInit();
            this.toolStrip1.ResumeLayout(false);
            this.toolStrip1.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.IO.FileSystemWatcher fileSystemWatcher1;
        private System.Windows.Forms.ToolStrip toolStrip1;
        private System.Windows.Forms.ToolStripLabel toolStripLabelSelectLog;
        private System.Windows.Forms.ToolStripComboBox toolStripComboBoxSelectLog;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator1;
        private System.Windows.Forms.ToolStripLabel toolStripLabelCurrentLog;
        private System.Windows.Forms.ToolStripTextBox toolStripTextBoxCurrentLog;
        private System.Windows.Forms.TextBox textBox1;
        private System.Windows.Forms.ToolStripButton toolStripButtonAutoscroll;
    }
}
