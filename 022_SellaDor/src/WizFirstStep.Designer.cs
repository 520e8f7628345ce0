namespace SellaDor
{
    partial class WizFirstStep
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(WizFirstStep));
            this.WelcomeTxtBox = new System.Windows.Forms.Label();
            this.WizardMemoTxtBox = new System.Windows.Forms.RichTextBox();
            this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.tableLayoutPanel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // WelcomeTxtBox
            // 
            resources.ApplyResources(this.WelcomeTxtBox, "WelcomeTxtBox");
            this.WelcomeTxtBox.BackColor = System.Drawing.Color.Gold;
            this.WelcomeTxtBox.ForeColor = System.Drawing.Color.Black;
            this.WelcomeTxtBox.Name = "WelcomeTxtBox";
            // 
            // WizardMemoTxtBox
            // 
            this.WizardMemoTxtBox.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText;
            this.WizardMemoTxtBox.BackColor = System.Drawing.SystemColors.Control;
            this.WizardMemoTxtBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.WizardMemoTxtBox.Cursor = System.Windows.Forms.Cursors.Arrow;
            resources.ApplyResources(this.WizardMemoTxtBox, "WizardMemoTxtBox");
            this.WizardMemoTxtBox.Name = "WizardMemoTxtBox";
            this.WizardMemoTxtBox.ReadOnly = true;
            this.WizardMemoTxtBox.TabStop = false;
            // 
            // tableLayoutPanel1
            // 
            resources.ApplyResources(this.tableLayoutPanel1, "tableLayoutPanel1");
            this.tableLayoutPanel1.Controls.Add(this.WizardMemoTxtBox, 0, 1);
            this.tableLayoutPanel1.Controls.Add(this.WelcomeTxtBox, 0, 0);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            // 
            // WizFirstStep
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.SystemColors.Control;
            this.Controls.Add(this.tableLayoutPanel1);
            this.Name = "WizFirstStep";
            this.Load += new System.EventHandler(this.WizFirstStep_Load);
            this.tableLayoutPanel1.ResumeLayout(false);
            this.tableLayoutPanel1.PerformLayout();
            this.ResumeLayout(false);
        }

        private System.Windows.Forms.Label WelcomeTxtBox;
        private System.Windows.Forms.RichTextBox WizardMemoTxtBox;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
    }
}
