namespace TechnicalAnalysis
{
    partial class frmHelpDesk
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmHelpDesk));
            this.btnOK = new System.Windows.Forms.Button();
            this.lblDDSSupportCenter = new System.Windows.Forms.Label();
            this.lblVoiceLabel = new System.Windows.Forms.Label();
            this.lblFaxLabel = new System.Windows.Forms.Label();
            this.lblFaxNumber = new System.Windows.Forms.Label();
            this.lblEmailLabel = new System.Windows.Forms.Label();
            this.lblEmailAddress = new System.Windows.Forms.Label();
            this.lblTollFreePhone = new System.Windows.Forms.Label();
            this.lblNonTollFreePhone = new System.Windows.Forms.Label();
            this.lblTimeZone = new System.Windows.Forms.Label();
            this.lblHours = new System.Windows.Forms.Label();
            this.lblHoursLabel = new System.Windows.Forms.Label();
            this.SuspendLayout();
            // 
            // btnOK
            // 
            this.btnOK.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            this.btnOK.Location = new System.Drawing.Point(158, 205);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(73, 27);
            this.btnOK.TabIndex = 1;
            this.btnOK.Text = "OK";
            this.btnOK.UseVisualStyleBackColor = true;
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // lblDDSSupportCenter
            // 
            this.lblDDSSupportCenter.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblDDSSupportCenter.Location = new System.Drawing.Point(12, 23);
            this.lblDDSSupportCenter.Name = "lblDDSSupportCenter";
            this.lblDDSSupportCenter.Size = new System.Drawing.Size(376, 37);
            this.lblDDSSupportCenter.TabIndex = 2;
            this.lblDDSSupportCenter.Text = "Example Help Desk Support:";
            // 
            // lblVoiceLabel
            // 
            this.lblVoiceLabel.AutoSize = true;
            this.lblVoiceLabel.Location = new System.Drawing.Point(33, 64);
            this.lblVoiceLabel.Name = "lblVoiceLabel";
            this.lblVoiceLabel.Size = new System.Drawing.Size(37, 13);
            this.lblVoiceLabel.TabIndex = 3;
            this.lblVoiceLabel.Text = "Voice:";
            // 
            // lblFaxLabel
            // 
            this.lblFaxLabel.AutoSize = true;
            this.lblFaxLabel.Location = new System.Drawing.Point(33, 106);
            this.lblFaxLabel.Name = "lblFaxLabel";
            this.lblFaxLabel.Size = new System.Drawing.Size(27, 13);
            this.lblFaxLabel.TabIndex = 4;
            this.lblFaxLabel.Text = "Fax:";
            // 
            // lblFaxNumber
            // 
            this.lblFaxNumber.AutoSize = true;
            this.lblFaxNumber.Location = new System.Drawing.Point(85, 106);
            this.lblFaxNumber.Name = "lblFaxNumber";
            this.lblFaxNumber.Size = new System.Drawing.Size(79, 13);
            this.lblFaxNumber.TabIndex = 5;
            this.lblFaxNumber.Text = "(555) 010-0102";
            // 
            // lblEmailLabel
            // 
            this.lblEmailLabel.AutoSize = true;
            this.lblEmailLabel.Location = new System.Drawing.Point(33, 131);
            this.lblEmailLabel.Name = "lblEmailLabel";
            this.lblEmailLabel.Size = new System.Drawing.Size(35, 13);
            this.lblEmailLabel.TabIndex = 6;
            this.lblEmailLabel.Text = "Email:";
            // 
            // lblEmailAddress
            // 
            this.lblEmailAddress.AutoSize = true;
            this.lblEmailAddress.Location = new System.Drawing.Point(83, 131);
            this.lblEmailAddress.Name = "lblEmailAddress";
            this.lblEmailAddress.Size = new System.Drawing.Size(161, 13);
            this.lblEmailAddress.TabIndex = 7;
            this.lblEmailAddress.Text = "support@helpdesk.example";
            // 
            // lblTollFreePhone
            // 
            this.lblTollFreePhone.AutoSize = true;
            this.lblTollFreePhone.Location = new System.Drawing.Point(85, 64);
            this.lblTollFreePhone.Name = "lblTollFreePhone";
            this.lblTollFreePhone.Size = new System.Drawing.Size(79, 13);
            this.lblTollFreePhone.TabIndex = 8;
            this.lblTollFreePhone.Text = "(555) 010-0100";
            // 
            // lblNonTollFreePhone
            // 
            this.lblNonTollFreePhone.AutoSize = true;
            this.lblNonTollFreePhone.Location = new System.Drawing.Point(85, 77);
            this.lblNonTollFreePhone.Name = "lblNonTollFreePhone";
            this.lblNonTollFreePhone.Size = new System.Drawing.Size(79, 13);
            this.lblNonTollFreePhone.TabIndex = 9;
            this.lblNonTollFreePhone.Text = "(555) 010-0101";
            // 
            // lblTimeZone
            // 
            this.lblTimeZone.AutoSize = true;
            this.lblTimeZone.Location = new System.Drawing.Point(83, 170);
            this.lblTimeZone.Name = "lblTimeZone";
            this.lblTimeZone.Size = new System.Drawing.Size(148, 13);
            this.lblTimeZone.TabIndex = 13;
            this.lblTimeZone.Text = "(North American Central Time)";
            // 
            // lblHours
            // 
            this.lblHours.AutoSize = true;
            this.lblHours.Location = new System.Drawing.Point(83, 157);
            this.lblHours.Name = "lblHours";
            this.lblHours.Size = new System.Drawing.Size(170, 13);
            this.lblHours.TabIndex = 12;
            this.lblHours.Text = "6:00am - 6:00pm (Monday - Friday)";
            // 
            // lblHoursLabel
            // 
            this.lblHoursLabel.AutoSize = true;
            this.lblHoursLabel.Location = new System.Drawing.Point(33, 157);
            this.lblHoursLabel.Name = "lblHoursLabel";
            this.lblHoursLabel.Size = new System.Drawing.Size(38, 13);
            this.lblHoursLabel.TabIndex = 11;
            this.lblHoursLabel.Text = "Hours:";
            // 
            // frmHelpDesk
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(387, 244);
            this.Controls.Add(this.lblTimeZone);
            this.Controls.Add(this.lblHours);
            this.Controls.Add(this.lblHoursLabel);
            this.Controls.Add(this.lblNonTollFreePhone);
            this.Controls.Add(this.lblTollFreePhone);
            this.Controls.Add(this.lblEmailAddress);
            this.Controls.Add(this.lblEmailLabel);
            this.Controls.Add(this.lblFaxNumber);
            this.Controls.Add(this.lblFaxLabel);
            this.Controls.Add(this.lblVoiceLabel);
            this.Controls.Add(this.lblDDSSupportCenter);
            this.Controls.Add(this.btnOK);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Name = "frmHelpDesk";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "TA - Help Desk";
            this.Load += new System.EventHandler(this.frmHelpDesk_Load);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.Button btnOK;
        private System.Windows.Forms.Label lblDDSSupportCenter;
        private System.Windows.Forms.Label lblVoiceLabel;
        private System.Windows.Forms.Label lblFaxLabel;
        private System.Windows.Forms.Label lblFaxNumber;
        private System.Windows.Forms.Label lblEmailLabel;
        private System.Windows.Forms.Label lblEmailAddress;
        private System.Windows.Forms.Label lblTollFreePhone;
        private System.Windows.Forms.Label lblNonTollFreePhone;
        private System.Windows.Forms.Label lblTimeZone;
        private System.Windows.Forms.Label lblHours;
        private System.Windows.Forms.Label lblHoursLabel;
    }
}
