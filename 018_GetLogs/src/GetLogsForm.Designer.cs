namespace GetLogs
{
    partial class GetLogsForm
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(GetLogsForm));
            this.buttonEmailLogs = new System.Windows.Forms.Button();
            this.buttonSaveLogs = new System.Windows.Forms.Button();
            this.checkBoxInstall = new System.Windows.Forms.CheckBox();
            this.checkBoxSTW = new System.Windows.Forms.CheckBox();
            this.checkBoxSR = new System.Windows.Forms.CheckBox();
            this.checkBoxTA = new System.Windows.Forms.CheckBox();
            this.checkBoxCBT = new System.Windows.Forms.CheckBox();
            this.checkBoxUpload = new System.Windows.Forms.CheckBox();
            this.buttonSelectAll = new System.Windows.Forms.Button();
            this.buttonSelectNone = new System.Windows.Forms.Button();
            this.labelDate = new System.Windows.Forms.Label();
            this.SuspendLayout();
            // 
            // buttonEmailLogs
            // 
            this.buttonEmailLogs.Location = new System.Drawing.Point(229, 54);
            this.buttonEmailLogs.Name = "buttonEmailLogs";
            this.buttonEmailLogs.Size = new System.Drawing.Size(144, 23);
            this.buttonEmailLogs.TabIndex = 0;
            this.buttonEmailLogs.Text = "Save and Email Logs";
            this.buttonEmailLogs.UseVisualStyleBackColor = true;
            this.buttonEmailLogs.Click += new System.EventHandler(this.buttonEmailLogs_Click);
            // 
            // buttonSaveLogs
            // 
            this.buttonSaveLogs.Location = new System.Drawing.Point(229, 14);
            this.buttonSaveLogs.Name = "buttonSaveLogs";
            this.buttonSaveLogs.Size = new System.Drawing.Size(144, 23);
            this.buttonSaveLogs.TabIndex = 1;
            this.buttonSaveLogs.Text = "Save Logs";
            this.buttonSaveLogs.UseVisualStyleBackColor = true;
            this.buttonSaveLogs.Click += new System.EventHandler(this.buttonSaveLogs_Click);
            // 
            // checkBoxInstall
            // 
            this.checkBoxInstall.AutoSize = true;
            this.checkBoxInstall.Checked = true;
            this.checkBoxInstall.CheckState = System.Windows.Forms.CheckState.Checked;
            this.checkBoxInstall.Location = new System.Drawing.Point(40, 133);
            this.checkBoxInstall.Name = "checkBoxInstall";
            this.checkBoxInstall.Size = new System.Drawing.Size(98, 17);
            this.checkBoxInstall.TabIndex = 2;
            this.checkBoxInstall.Text = "Installation logs";
            this.checkBoxInstall.UseVisualStyleBackColor = true;
            // 
            // checkBoxSTW
            // 
            this.checkBoxSTW.AutoSize = true;
            this.checkBoxSTW.Checked = true;
            this.checkBoxSTW.CheckState = System.Windows.Forms.CheckState.Checked;
            this.checkBoxSTW.Location = new System.Drawing.Point(40, 18);
            this.checkBoxSTW.Name = "checkBoxSTW";
            this.checkBoxSTW.Size = new System.Drawing.Size(127, 17);
            this.checkBoxSTW.TabIndex = 3;
            this.checkBoxSTW.Text = "STWLaunchpad logs";
            this.checkBoxSTW.UseVisualStyleBackColor = true;
            // 
            // checkBoxSR
            // 
            this.checkBoxSR.AutoSize = true;
            this.checkBoxSR.Checked = true;
            this.checkBoxSR.CheckState = System.Windows.Forms.CheckState.Checked;
            this.checkBoxSR.Location = new System.Drawing.Point(40, 41);
            this.checkBoxSR.Name = "checkBoxSR";
            this.checkBoxSR.Size = new System.Drawing.Size(119, 17);
            this.checkBoxSR.TabIndex = 6;
            this.checkBoxSR.Text = "Service Report logs";
            this.checkBoxSR.UseVisualStyleBackColor = true;
            // 
            // checkBoxTA
            // 
            this.checkBoxTA.AutoSize = true;
            this.checkBoxTA.Checked = true;
            this.checkBoxTA.CheckState = System.Windows.Forms.CheckState.Checked;
            this.checkBoxTA.Location = new System.Drawing.Point(40, 87);
            this.checkBoxTA.Name = "checkBoxTA";
            this.checkBoxTA.Size = new System.Drawing.Size(62, 17);
            this.checkBoxTA.TabIndex = 7;
            this.checkBoxTA.Text = "TA logs";
            this.checkBoxTA.UseVisualStyleBackColor = true;
            // 
            // checkBoxCBT
            // 
            this.checkBoxCBT.AutoSize = true;
            this.checkBoxCBT.Checked = true;
            this.checkBoxCBT.CheckState = System.Windows.Forms.CheckState.Checked;
            this.checkBoxCBT.Location = new System.Drawing.Point(40, 110);
            this.checkBoxCBT.Name = "checkBoxCBT";
            this.checkBoxCBT.Size = new System.Drawing.Size(69, 17);
            this.checkBoxCBT.TabIndex = 8;
            this.checkBoxCBT.Text = "CBT logs";
            this.checkBoxCBT.UseVisualStyleBackColor = true;
            // 
            // checkBoxUpload
            // 
            this.checkBoxUpload.AutoSize = true;
            this.checkBoxUpload.Checked = true;
            this.checkBoxUpload.CheckState = System.Windows.Forms.CheckState.Checked;
            this.checkBoxUpload.Location = new System.Drawing.Point(40, 64);
            this.checkBoxUpload.Name = "checkBoxUpload";
            this.checkBoxUpload.Size = new System.Drawing.Size(110, 17);
            this.checkBoxUpload.TabIndex = 9;
            this.checkBoxUpload.Text = "Upload Utility logs";
            this.checkBoxUpload.UseVisualStyleBackColor = true;
            // 
            // buttonSelectAll
            // 
            this.buttonSelectAll.Location = new System.Drawing.Point(31, 171);
            this.buttonSelectAll.Name = "buttonSelectAll";
            this.buttonSelectAll.Size = new System.Drawing.Size(75, 23);
            this.buttonSelectAll.TabIndex = 11;
            this.buttonSelectAll.Text = "Select All";
            this.buttonSelectAll.UseVisualStyleBackColor = true;
            this.buttonSelectAll.Click += new System.EventHandler(this.buttonSelectAll_Click);
            // 
            // buttonSelectNone
            // 
            this.buttonSelectNone.Location = new System.Drawing.Point(125, 171);
            this.buttonSelectNone.Name = "buttonSelectNone";
            this.buttonSelectNone.Size = new System.Drawing.Size(75, 23);
            this.buttonSelectNone.TabIndex = 12;
            this.buttonSelectNone.Text = "Select None";
            this.buttonSelectNone.UseVisualStyleBackColor = true;
            this.buttonSelectNone.Click += new System.EventHandler(this.buttonSelectNone_Click);
            // 
            // labelDate
            // 
            this.labelDate.AutoSize = true;
            this.labelDate.Location = new System.Drawing.Point(262, 181);
            this.labelDate.Name = "labelDate";
            this.labelDate.Size = new System.Drawing.Size(89, 13);
            this.labelDate.TabIndex = 13;
            this.labelDate.Text = "Released  2009B";
            // 
            // GetLogsForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(393, 209);
            this.Controls.Add(this.labelDate);
            this.Controls.Add(this.buttonSelectNone);
            this.Controls.Add(this.buttonSelectAll);
            this.Controls.Add(this.checkBoxUpload);
            this.Controls.Add(this.checkBoxCBT);
            this.Controls.Add(this.checkBoxTA);
            this.Controls.Add(this.checkBoxSR);
            this.Controls.Add(this.checkBoxSTW);
            this.Controls.Add(this.checkBoxInstall);
            this.Controls.Add(this.buttonSaveLogs);
            this.Controls.Add(this.buttonEmailLogs);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Name = "GetLogsForm";
            this.Text = "STW Log Utility";
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.Button buttonEmailLogs;
        private System.Windows.Forms.Button buttonSaveLogs;
        private System.Windows.Forms.CheckBox checkBoxInstall;
        private System.Windows.Forms.CheckBox checkBoxSTW;
        private System.Windows.Forms.CheckBox checkBoxSR;
        private System.Windows.Forms.CheckBox checkBoxTA;
        private System.Windows.Forms.CheckBox checkBoxCBT;
        private System.Windows.Forms.CheckBox checkBoxUpload;
        private System.Windows.Forms.Button buttonSelectAll;
        private System.Windows.Forms.Button buttonSelectNone;
        private System.Windows.Forms.Label labelDate;
    }
}
