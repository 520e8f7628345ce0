/*
 * Shows a small progress dialog that other code drives through methods forwarding to its
 * ProgressBar and label. It reports cancellation through the shared TACommon.nProgressResult. The
 * constructor resets that value to 0, and confirming the Cancel prompt sets it to -1 before
 * closing, so -1 means the user cancelled.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace TechnicalAnalysis
{
	/// <summary>
	/// Summary description for frmProgress.
	/// </summary>
	public class frmProgress : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Button btnCancel;
		private System.Windows.Forms.Label lblProgress;
		private System.Windows.Forms.ProgressBar pbProgress;
		/// <summary>
		///    Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components;

		public frmProgress()
		{
			InitializeComponent();
            TACommon.nProgressResult = 0;
		}
		
		/// <summary>
		/// The designer default is Marquee, which animates regardless of Value. Switch to Blocks or
		/// Continuous before stepping shows any progress.
		/// </summary>
		public void SetProgressBarType(ProgressBarStyle pbStyle)
		{
			pbProgress.Style = pbStyle;
		}

		public void SetProgressBarStep(int nStep)
		{
			pbProgress.Step = nStep;
		}

		public void ProgressBarUpdate()
		{
			// PerformStep adds Step to Value and stops at Maximum, so extra calls leave the bar
			// full.
			pbProgress.PerformStep();
		}

		public void SetProgressBarRange(int nLow, int nHigh)
		{
			pbProgress.Minimum = nLow;
			pbProgress.Maximum = nHigh;
		}

		public void SetLabel(string strMessage)
		{
			lblProgress.Text = strMessage;
		}
		#region cancel button
		private void btnCancel_Click(object sender, System.EventArgs e)
		{
            if (MessageBox.Show("Cancel the current operation?", "TA - Cancel", MessageBoxButtons.YesNo) == DialogResult.Yes )
			{
                TACommon.nProgressResult = -1;
                Close();
			}
		}
		#endregion

		/// <summary>
		///    Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
				if(components != null)
					components.Dispose();
			base.Dispose( disposing );
        }
        #region Windows Form Designer generated code
        private void InitializeComponent() {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmProgress));
            this.btnCancel = new System.Windows.Forms.Button();
            this.lblProgress = new System.Windows.Forms.Label();
            this.pbProgress = new System.Windows.Forms.ProgressBar();
            this.SuspendLayout();
            // 
            // btnCancel
            // 
            this.btnCancel.Location = new System.Drawing.Point(135, 112);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(75, 23);
            this.btnCancel.TabIndex = 0;
            this.btnCancel.Text = "Cancel";
            this.btnCancel.UseVisualStyleBackColor = true;
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // lblProgress
            // 
            this.lblProgress.AutoSize = true;
            this.lblProgress.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblProgress.Location = new System.Drawing.Point(12, 33);
            this.lblProgress.Name = "lblProgress";
            this.lblProgress.Size = new System.Drawing.Size(48, 16);
            this.lblProgress.TabIndex = 1;
            this.lblProgress.Text = "Status:";
            // 
            // pbProgress
            // 
            this.pbProgress.Location = new System.Drawing.Point(12, 70);
            this.pbProgress.Name = "pbProgress";
            this.pbProgress.Size = new System.Drawing.Size(302, 27);
            this.pbProgress.Style = System.Windows.Forms.ProgressBarStyle.Marquee;
            this.pbProgress.TabIndex = 2;
            // 
            // frmProgress
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(329, 147);
            this.Controls.Add(this.pbProgress);
            this.Controls.Add(this.lblProgress);
            this.Controls.Add(this.btnCancel);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Name = "frmProgress";
            this.Text = "TA - Progress";
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion
    }
}
