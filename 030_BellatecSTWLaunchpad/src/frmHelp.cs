/*
 * Shows a help document in an embedded browser and hands every link the user follows to the system
 * instead. The caller sets HelpFileName before the form loads. Load sets the localized title,
 * navigates to that file, and only then subscribes the Navigating handler, so the first navigation
 * is not cancelled. After that, the handler cancels all in-browser navigation, launching web links
 * and existing local files with Process.Start.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Text;
using System.Windows.Forms;
using System.Globalization;
using System.Resources;
using System.Threading;
using System.Reflection;
using System.IO;

namespace Bellatec.STWLaunchpad
{
    public class frmHelp : Form
    {
        ResourceManager rm;
        CultureInfo ci;
        /// <summary>
        /// Read by Load, so it must be set through HelpFileName before the form is shown.
        /// </summary>
        string helpFileName;
        string currentLang = System.Globalization.CultureInfo.CurrentUICulture.TwoLetterISOLanguageName;

        #region Constructor
        /// <summary>
        /// Constructor for Help form.
        /// </summary>
        public frmHelp()
        {
            InitializeComponent();
        }

        #endregion

        #region Event Methods

        void webBrowser1_Navigating(object sender, WebBrowserNavigatingEventArgs e)
        {
            string url = e.Url.ToString();
            string fileUrl = "file:///";
            if (url.StartsWith(fileUrl, StringComparison.InvariantCultureIgnoreCase))
            {
                url = url.Remove(0, fileUrl.Length);
            }
            else if (url.StartsWith("http", StringComparison.InvariantCultureIgnoreCase) ||
                url.StartsWith("https", StringComparison.InvariantCultureIgnoreCase))
            {

                // Web links open outside the form through the shell's handler for the URL.
                System.Diagnostics.Process.Start(e.Url.ToString());
            }

            if (File.Exists(url))
            {

                // Passes the original URL rather than the stripped path to the shell.
                System.Diagnostics.Process.Start(e.Url.ToString());
            }

            // Set on every path, so the browser keeps showing the help page whatever was clicked.
            e.Cancel = true;
        }

        /// <summary>
        /// Event to load htm file (User Manual) on the Web Browser Control.
        /// </summary>
        private void frmHelp_Load(object sender, EventArgs e)
        {
            AssignCurrentCulture();
            // Subscribing after Navigate keeps the handler from cancelling the load of the help
            // file itself.
            webBrowser1.Navigate(helpFileName);
            webBrowser1.Navigating += new WebBrowserNavigatingEventHandler(webBrowser1_Navigating);
        }
        #endregion

        #region Private Methods
        /// <summary>
        /// Method to set the culture info for Help Form.
        /// </summary>
        private void AssignCurrentCulture()
        {
            try
            {
                // Uses CurrentCulture rather than the UI culture used by frmDataPreference.
                ci = Thread.CurrentThread.CurrentCulture;
                rm = new ResourceManager("Bellatec.STWLaunchpad.Resources.STWLaunchpad", Assembly.GetExecutingAssembly());
                // Any failure here is ignored, and the title stays the designer's "STW Help".
                this.Text = rm.GetString("stwl_frmMain_STWHelpFile", ci);
            }
            catch (System.Exception)
            {

            }
        }
        #endregion

        #region Propoerties
        public string HelpFileName
        {
            get
            { return helpFileName; }
            set
            { helpFileName = value; }
        }
        #endregion

        #region Windows Form Designer generated code
        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmHelp));
            this.webBrowser1 = new System.Windows.Forms.WebBrowser();
            this.SuspendLayout();
            // 
            // webBrowser1
            // 
            this.webBrowser1.AllowWebBrowserDrop = false;
            this.webBrowser1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.webBrowser1.IsWebBrowserContextMenuEnabled = false;
            this.webBrowser1.Location = new System.Drawing.Point(0, 0);
            this.webBrowser1.MinimumSize = new System.Drawing.Size(20, 20);
            this.webBrowser1.Name = "webBrowser1";
            this.webBrowser1.Size = new System.Drawing.Size(472, 523);
            this.webBrowser1.TabIndex = 0;
            this.webBrowser1.WebBrowserShortcutsEnabled = false;
            // 
            // frmHelp
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(472, 523);
            this.Controls.Add(this.webBrowser1);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Name = "frmHelp";
            this.Text = "STW Help";
            this.Load += new System.EventHandler(this.frmHelp_Load);
            this.ResumeLayout(false);

        }
        #endregion

        #region Local Variables
        /// <summary>
        /// Never assigned in InitializeComponent, so Dispose skips it.
        /// </summary>
        private System.ComponentModel.IContainer components = null;
        private System.Windows.Forms.WebBrowser webBrowser1;
        #endregion

    }
}
