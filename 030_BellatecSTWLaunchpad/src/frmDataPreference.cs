/*
 * Shows a fixed dialog for viewing and editing three path settings kept in STWSettings.xml under
 * the common application data folder. The constructor builds the controls and sets localized
 * captions for the current UI culture. The Load handler then builds the folder path and reads the
 * XML into a DataSet, copying the matching rows into the text boxes. Ok writes the trimmed text
 * back into those same rows and saves the file, so the DataSet read at Load must still be held
 * when Ok is pressed. Errors from localization, reading or writing are passed to the exception
 * policy named LaunchpadPolicy.
 */
using System;
using System.Windows.Forms;
using System.Globalization;
using System.Threading;
using System.Resources;
using System.Reflection;
using Microsoft.Practices.EnterpriseLibrary.ExceptionHandling;
using System.Security.Cryptography;
using System.Data;

namespace Bellatec.STWLaunchpad
{
    public class frmDataPreference : System.Windows.Forms.Form
    {
        /// <summary>
        /// Resource keys read in SetLabelNames; each value equals its constant's name, so renaming
        /// a key in the resource file needs the same change here.
        /// </summary>
        private const string stwl_frmDataPreference_lblCBTWebPath = "stwl_frmDataPreference_lblCBTWebPath";
        private const string stwl_frmDataPreference_lblSISNWPath = "stwl_frmDataPreference_lblSISNWPath";
        private const string stwl_frmDataPreference_lblSISWebPath = "stwl_frmDataPreference_lblSISWebPath";
        private const string stwl_frmDataPreference_UpdateXMLMsg = "stwl_frmDataPreference_UpdateXMLMsg";
        private const string stwl_frmDataPreference_ReadXMLMsg = "stwl_frmDataPreference_ReadXMLMsg";
        private const string stwl_frmDataPreference_btnCancel = "stwl_frmDataPreference_btnCancel";
        private const string stwl_frmDataPreference_btnOk = "stwl_frmDataPreference_btnOk";
        private const string stwl_frmMain_STWSettings = "stwl_frmMain_STWSettings";

        /// <summary>
        /// Folder shared by all users; the Load handler appends the Bellatec\STW subfolder to it.
        /// </summary>
        string AllUserProfileFolder = Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData);
        /// <summary>
        /// Stays empty until Load runs, and both the read and the save append the file name to it,
        /// so neither works correctly before Load.
        /// </summary>
        string prefXMLFilePath = string.Empty;
        /// <summary>
        /// Holds the parsed settings from the read at Load until the save; it is set to null after
        /// a successful write.
        /// </summary>
        DataSet dsPrefXMLFile;
        private ResourceManager rm;
        private CultureInfo ci;

        /// <summary>
        /// Constructor for Preferences form
        /// </summary>
        public frmDataPreference()
        {
            //Required for Windows Form Designer support
            InitializeComponent();

            // Must follow InitializeComponent, because SetLabelNames writes to controls created
            // there.
            AssignCurrentCulture();
        }

        #region Event Methods
        private void frm_DataPreference_Load(object sender, System.EventArgs e)
        {
            // The trailing backslash is needed because "STWSettings.xml" is appended directly,
            // giving <common folder>\Bellatec\STW\STWSettings.xml.
            prefXMLFilePath = AllUserProfileFolder + "\\Bellatec\\STW\\";
            ReadValuesfromXMLFile();
        }

        private void btnCancel_Click(object sender, System.EventArgs e)
        {
            this.Close();
        }

        private void btnOk_Click(object sender, System.EventArgs e)
        {
            // The dialog closes only when the save succeeds; if it fails, the exception goes to
            // the policy and the form stays open.
            UpdatePrefXMLFile();
        }
        #endregion

        #region Private Methods
        /// <summary>
        /// Method to set the culture info for Data Preference Form.
        /// </summary>
        private void AssignCurrentCulture()
        {
            // Uses the UI culture to pick the resource language, while frmHelp uses
            // CurrentCulture.
            ci = Thread.CurrentThread.CurrentUICulture;
            // The base name must match the embedded resource name in this assembly, or every
            // GetString call throws.
            rm = new ResourceManager("Bellatec.STWLaunchpad.Resources.STWLaunchpad", Assembly.GetExecutingAssembly());
            SetLabelNames();

        }

        /// <summary>
        /// Method to set the label names for Data Preference Form.
        /// </summary>
        private void SetLabelNames()
        {
            // An exception from any lookup skips the remaining assignments, so later captions keep
            // their designer defaults.
            try
            {
                lblSISWebPath.Text = rm.GetString(stwl_frmDataPreference_lblSISWebPath, ci);
                lblSISNWPath.Text = rm.GetString(stwl_frmDataPreference_lblSISNWPath, ci);
                lblCBTWebPath.Text = rm.GetString(stwl_frmDataPreference_lblCBTWebPath, ci);
                btnCancel.Text = rm.GetString(stwl_frmDataPreference_btnCancel, ci);
                btnOk.Text = rm.GetString(stwl_frmDataPreference_btnOk, ci);
                this.Text = rm.GetString(stwl_frmMain_STWSettings, ci);
            }
            catch (System.Exception ex)
            {
                ExceptionPolicy.HandleException(ex, "LaunchpadPolicy");
            }
        }

        /// <summary>
        /// Method to read the values from STWSettings.xml file.
        /// </summary>
        private void ReadValuesfromXMLFile()
        {
            try
            {
                // A fresh DataSet on each read, so rows from an earlier read are never merged in.
                dsPrefXMLFile = new DataSet();

                // If the file is missing or malformed, ReadXml throws and the text boxes stay
                // blank.
                dsPrefXMLFile.ReadXml(prefXMLFilePath + "STWSettings.xml");
                // Expects Setting elements that DataSet inference turns into a "Setting" table;
                // without them the table lookup yields null and the loop throws.
                foreach (DataRow dr in dsPrefXMLFile.Tables["Setting"].Rows)
                {
                    // Column 0 is taken as the setting name and column 1 as its value, relying on
                    // the column order inferred from the XML. Unknown names are ignored, and for a
                    // duplicate name the last row wins.
                    if (dr.ItemArray[0].ToString() == "SISWebPath")
                    {
                        txtSISWebPath.Text = dr.ItemArray[1].ToString().Trim();
                    }
                    else if (dr.ItemArray[0].ToString() == "SISNetworkPath")
                    {
                        txtSISNWPath.Text = dr.ItemArray[1].ToString().Trim();
                    }
                    else if (dr.ItemArray[0].ToString() == "CBTWebPath")
                    {
                        txtCBTWebPath.Text = dr.ItemArray[1].ToString().Trim();
                    }
                }
            }
            catch (System.Exception ex)
            {
                ExceptionPolicy.HandleException(ex, "LaunchpadPolicy");
            }

        }

        /// <summary>
        /// Method to update values of STWSettings.xml file.
        /// </summary>
        private void UpdatePrefXMLFile()
        {
            try
            {
                // If the read at Load failed, the table is absent, so this throws and nothing is
                // written.
                foreach (DataRow dr in dsPrefXMLFile.Tables["Setting"].Rows)
                {
                    if (dr.ItemArray[0].ToString() == "SISWebPath")
                    {
                        // Writes by the column name "value" but reads by index 1, so that column
                        // must sit second. Duplicate rows for a name all receive the same text.
                        dr["value"] = txtSISWebPath.Text.Trim();
                    }
                    else if (dr.ItemArray[0].ToString() == "SISNetworkPath")
                    {
                        dr["value"] = txtSISNWPath.Text.Trim();
                    }
                    else if (dr.ItemArray[0].ToString() == "CBTWebPath")
                    {
                        dr["value"] = txtCBTWebPath.Text.Trim();
                    }
                }
                // Overwrites the whole file with the DataSet contents, including rows this form
                // does not recognize.
                dsPrefXMLFile.WriteXml(prefXMLFilePath + "STWSettings.xml");
                dsPrefXMLFile = null;
                this.Close();
            }
            catch (System.Exception ex)
            {
                ExceptionPolicy.HandleException(ex, "LaunchpadPolicy");
            }
        }
        #endregion

        #region Windows Form Designer generated code
        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmDataPreference));
            this.lblSISWebPath = new System.Windows.Forms.Label();
            this.lblSISNWPath = new System.Windows.Forms.Label();
            this.lblCBTWebPath = new System.Windows.Forms.Label();
            this.txtSISWebPath = new System.Windows.Forms.TextBox();
            this.txtSISNWPath = new System.Windows.Forms.TextBox();
            this.txtCBTWebPath = new System.Windows.Forms.TextBox();
            this.btnOk = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // lblSISWebPath
            // 
            this.lblSISWebPath.AutoSize = true;
            this.lblSISWebPath.Location = new System.Drawing.Point(0, 18);
            this.lblSISWebPath.Name = "lblSISWebPath";
            this.lblSISWebPath.Size = new System.Drawing.Size(76, 15);
            this.lblSISWebPath.TabIndex = 0;
            this.lblSISWebPath.Text = "SISWebPath";
            // 
            // lblSISNWPath
            // 
            this.lblSISNWPath.AutoSize = true;
            this.lblSISNWPath.Location = new System.Drawing.Point(-1, 55);
            this.lblSISNWPath.Name = "lblSISNWPath";
            this.lblSISNWPath.Size = new System.Drawing.Size(96, 15);
            this.lblSISNWPath.TabIndex = 1;
            this.lblSISNWPath.Text = "SISNetworkPath";
            // 
            // lblCBTWebPath
            // 
            this.lblCBTWebPath.AutoSize = true;
            this.lblCBTWebPath.Location = new System.Drawing.Point(0, 91);
            this.lblCBTWebPath.Name = "lblCBTWebPath";
            this.lblCBTWebPath.Size = new System.Drawing.Size(81, 15);
            this.lblCBTWebPath.TabIndex = 2;
            this.lblCBTWebPath.Text = "CBTWebPath";
            // 
            // txtSISWebPath
            // 
            this.txtSISWebPath.Location = new System.Drawing.Point(162, 15);
            this.txtSISWebPath.Name = "txtSISWebPath";
            this.txtSISWebPath.Size = new System.Drawing.Size(166, 21);
            this.txtSISWebPath.TabIndex = 3;
            // 
            // txtSISNWPath
            // 
            this.txtSISNWPath.Location = new System.Drawing.Point(162, 52);
            this.txtSISNWPath.Name = "txtSISNWPath";
            this.txtSISNWPath.Size = new System.Drawing.Size(166, 21);
            this.txtSISNWPath.TabIndex = 4;
            // 
            // txtCBTWebPath
            // 
            this.txtCBTWebPath.Location = new System.Drawing.Point(162, 88);
            this.txtCBTWebPath.Name = "txtCBTWebPath";
            this.txtCBTWebPath.Size = new System.Drawing.Size(166, 21);
            this.txtCBTWebPath.TabIndex = 5;
            // 
            // btnOk
            // 
            this.btnOk.Location = new System.Drawing.Point(146, 131);
            this.btnOk.Name = "btnOk";
            this.btnOk.Size = new System.Drawing.Size(88, 27);
            this.btnOk.TabIndex = 6;
            this.btnOk.Text = "Ok";
            this.btnOk.Click += new System.EventHandler(this.btnOk_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.Location = new System.Drawing.Point(240, 131);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(88, 27);
            this.btnCancel.TabIndex = 7;
            this.btnCancel.Text = "Cancel";
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // frmDataPreference
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(7F, 15F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(340, 170);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.btnOk);
            this.Controls.Add(this.txtCBTWebPath);
            this.Controls.Add(this.txtSISNWPath);
            this.Controls.Add(this.txtSISWebPath);
            this.Controls.Add(this.lblCBTWebPath);
            this.Controls.Add(this.lblSISNWPath);
            this.Controls.Add(this.lblSISWebPath);
            this.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmDataPreference";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "STW Settings";
            this.Load += new System.EventHandler(this.frm_DataPreference_Load);
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion
        #region Local Variables
        /// <summary>
        /// Never assigned in InitializeComponent, so the null check in Dispose skips it.
        /// </summary>
        private System.ComponentModel.IContainer components = null;
        private System.Windows.Forms.Label lblSISWebPath;
        private System.Windows.Forms.Label lblSISNWPath;
        private System.Windows.Forms.Label lblCBTWebPath;
        private System.Windows.Forms.TextBox txtSISWebPath;
        private System.Windows.Forms.TextBox txtSISNWPath;
        private System.Windows.Forms.TextBox txtCBTWebPath;
        private System.Windows.Forms.Button btnOk;
        private System.Windows.Forms.Button btnCancel;
        #endregion

    }
}
