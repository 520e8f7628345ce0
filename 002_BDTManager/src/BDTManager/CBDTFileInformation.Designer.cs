namespace BDTManager
{
    partial class CBDTFileInformation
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
            this.btnCancel = new System.Windows.Forms.Button();
            this.btnOK = new System.Windows.Forms.Button();
            this.txtBDTFile = new System.Windows.Forms.TextBox();
            this.txtBlockID = new System.Windows.Forms.TextBox();
            this.txtIndex = new System.Windows.Forms.TextBox();
            this.lblBlockID = new System.Windows.Forms.Label();
            this.lblIndex = new System.Windows.Forms.Label();
            this.SuspendLayout();
            // 
            // btnCancel
            // 
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Location = new System.Drawing.Point(323, 238);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(75, 23);
            this.btnCancel.TabIndex = 0;
            this.btnCancel.Text = "Cancel";
            this.btnCancel.UseVisualStyleBackColor = true;
            // 
            // btnOK
            // 
            this.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.btnOK.Location = new System.Drawing.Point(172, 238);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(75, 23);
            this.btnOK.TabIndex = 1;
            this.btnOK.Text = "OK";
            this.btnOK.UseVisualStyleBackColor = true;
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // txtBDTFile
            // 
            this.txtBDTFile.Location = new System.Drawing.Point(12, 38);
            this.txtBDTFile.MaxLength = 200000;
            this.txtBDTFile.Multiline = true;
            this.txtBDTFile.Name = "txtBDTFile";
            this.txtBDTFile.ScrollBars = System.Windows.Forms.ScrollBars.Both;
            this.txtBDTFile.Size = new System.Drawing.Size(561, 194);
            this.txtBDTFile.TabIndex = 2;
            this.txtBDTFile.TextChanged += new System.EventHandler(this.txtBDTFile_TextChanged);
            // 
            // txtBlockID
            // 
            this.txtBlockID.Location = new System.Drawing.Point(147, 12);
            this.txtBlockID.Name = "txtBlockID";
            this.txtBlockID.Size = new System.Drawing.Size(100, 20);
            this.txtBlockID.TabIndex = 3;
            this.txtBlockID.TextChanged += new System.EventHandler(this.txtBlockID_TextChanged);
            // 
            // txtIndex
            // 
            this.txtIndex.Location = new System.Drawing.Point(323, 12);
            this.txtIndex.Name = "txtIndex";
            this.txtIndex.ReadOnly = true;
            this.txtIndex.Size = new System.Drawing.Size(172, 20);
            this.txtIndex.TabIndex = 4;
            // 
            // lblBlockID
            // 
            this.lblBlockID.AutoSize = true;
            this.lblBlockID.Location = new System.Drawing.Point(96, 15);
            this.lblBlockID.Name = "lblBlockID";
            this.lblBlockID.Size = new System.Drawing.Size(45, 13);
            this.lblBlockID.TabIndex = 5;
            this.lblBlockID.Text = "BlockID";
            // 
            // lblIndex
            // 
            this.lblIndex.AutoSize = true;
            this.lblIndex.Location = new System.Drawing.Point(282, 15);
            this.lblIndex.Name = "lblIndex";
            this.lblIndex.Size = new System.Drawing.Size(33, 13);
            this.lblIndex.TabIndex = 6;
            this.lblIndex.Text = "Index";
            // 
            // CBDTFileInformation
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(585, 273);
            this.Controls.Add(this.lblIndex);
            this.Controls.Add(this.lblBlockID);
            this.Controls.Add(this.txtIndex);
            this.Controls.Add(this.txtBlockID);
            this.Controls.Add(this.txtBDTFile);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.btnCancel);
            this.Name = "CBDTFileInformation";
            this.Text = "BDTFile";
            this.Load += new System.EventHandler(this.CBDTFileInformation_Load);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.Button btnOK;
        private System.Windows.Forms.TextBox txtBDTFile;
        private System.Windows.Forms.TextBox txtBlockID;
        private System.Windows.Forms.TextBox txtIndex;
        private System.Windows.Forms.Label lblBlockID;
        private System.Windows.Forms.Label lblIndex;
    }
}
