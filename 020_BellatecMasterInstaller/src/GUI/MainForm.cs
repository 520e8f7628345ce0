/*
 * Shows the main installer window, which lists every application known to an InstallTool, lets the
 * user pick what to install, upgrade or repair, and then runs the installs. Items in listViewApps
 * are added in the same order as AppInstaller.Applications, so most methods pair an application
 * and its row by index. On load, InitializeInstallers fills the list and chooses default check
 * states, and SetInstallerAction turns each check state and install state into an action. Checking
 * a row, selecting a row or toggling the repair box updates the actions, the details panel and
 * whether Next is enabled. Next runs StartInstallations, which shows a series of modal dialogs,
 * hands AppInstaller to the status form and then writes each result back into the list.
 */
using System;
using System.Collections;
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Text;
using System.Windows.Forms;

using Bellatec.MasterInstaller.BusinessLogic;
using Bellatec.MasterInstaller.BusinessLogic.Installers;
using Dotnetrix.Controls;
using Bellatec.MasterInstaller.Properties;


namespace Bellatec.MasterInstaller.GUI
{
	/// <summary>
	/// Main window. The one rule every handler relies on is that row i of listViewApps describes
	/// element i of AppInstaller.Applications, until ShowETWarning reorders that list just before
	/// installing.
	/// </summary>
	public class MainForm : System.Windows.Forms.Form
	{
        // The collection of running applications (CrypKeyServer)
        private ArrayList AppsRunning;

        // this installer class will carry all data about what we can install, whether its ok to install, etc.
        private InstallTool AppInstaller = new InstallTool();
        // this is the textbox that displays the advertisements
        private RichTextBox rtfAdvertisement = new RichTextBox();
		/// <summary>
		/// Used as the end colour of the background gradient, the selected tab colour and the
		/// column header fill.
		/// </summary>
		private System.Drawing.Color CatYellow = System.Drawing.Color.FromArgb(255, 205, 17);
		/// <summary>
		/// Background colour for the Cancel, Next and Browse buttons, set again in MainForm_Load.
		/// </summary>
		private System.Drawing.Color MidYellow = System.Drawing.Color.FromArgb(255, 243, 202); 

        /// <summary>
        /// Null until the first call to ShowProductInfo builds it; the null test is what makes that
        /// build happen only once.
        /// </summary>
        private Dotnetrix.Controls.TabControl tabControl;
        private TabPage tabDesc;
        private TabPage tabAdvanced;
        /// <summary>
        /// Set once the install status dialog closes, whatever its outcome; afterwards
        /// SetSelectedItem keeps the repair box disabled.
        /// </summary>
        private bool InstallCompleted = false;

		#region designer stuff

		private System.ComponentModel.IContainer components;
		private System.Windows.Forms.Panel panel1;
		private System.Windows.Forms.FolderBrowserDialog folderBrowserDialog1;
		private System.Windows.Forms.Label labelInstallLocation;
		private System.Windows.Forms.Panel panel3;
		private System.Windows.Forms.Button buttonCancel;
		private System.Windows.Forms.Button buttonNext;
		private System.Windows.Forms.ListView listViewApps;
		private System.Windows.Forms.ColumnHeader columnHeader1;
		private System.Windows.Forms.ColumnHeader columnHeader2;
		private System.Windows.Forms.Panel groupBoxDetails;
        private System.Windows.Forms.Panel panel2;
		private System.Windows.Forms.Label labelLocation;
		private System.Windows.Forms.Button buttonBrowse;
		private System.Windows.Forms.TextBox textBoxLocation;
		private System.Windows.Forms.CheckBox checkBoxRepair;
		private System.Windows.Forms.Label labelInstruction;
        private Label labelAvailableVersion;
        private Label labelInstalledVersion;
		#endregion

		/// <summary>
		/// AssignCurrentCulture replaces the texts the designer applied with localized resource
		/// strings. MainForm_Load calls it again.
		/// </summary>
		public MainForm()
		{
			InitializeComponent();
			
			AssignCurrentCulture();
		}

        // initialize the applications associated with the installer.
        private void InitializeInstallers()
        {
            // InitializeInstallers can run several times (see the running-apps loop in
            // MainForm_Load). Clear removes columns as well as items, which is why both columns
            // are added again below.
            AppInstaller.Init();

            listViewApps.Clear();
            listViewApps.View = System.Windows.Forms.View.Details;
            listViewApps.LabelEdit = false;
            // Column 0 holds the application name and column 1 the action text that
            // SetInstallerAction writes into SubItems[1].
            listViewApps.Columns.Add(MasterInstaller.MainForm_ApplicationLabel, 175, HorizontalAlignment.Left);
            listViewApps.Columns.Add(MasterInstaller.MainForm_ActionLabel, 117, HorizontalAlignment.Center);
            listViewApps.AllowColumnReorder = false;
            listViewApps.FullRowSelect = true;
            // New image lists are built on each call. Image i is the icon of application i, which
            // matches the image index given to each ListViewItem below.
            ImageList icons = new ImageList();
            ImageList banners = new ImageList();

            ArrayList apps = AppInstaller.Applications;

            // Get running applications (CrypKeyServer)
            AppsRunning = new ArrayList();

            // Temporarily remove ItemChecked handler so the initial status application doesn't trigger action
            listViewApps.ItemChecked -= new ItemCheckedEventHandler(listViewApps_ItemChecked);

            // First pass: this stays true only if every application is NotInstalled, which means a
            // fresh machine. It is also true for an empty list.
            bool bAllNotInstalled = true;
            for (int i = 0; i < apps.Count; i++)
            {
                ISTWAppInstaller app = (ISTWAppInstaller)apps[i];
                if (app.CurrentState != STWInstallStates.NotInstalled)
                {
                    bAllNotInstalled = false;
                    break;
                }
            }
            
            for (int i = 0; i < apps.Count; i++)
            {
                ISTWAppInstaller app = (ISTWAppInstaller)apps[i];
                icons.Images.Add(app.ApplicationIcon);
                banners.Images.Add(app.BannerImage);
                ListViewItem item = new ListViewItem(app.Name, i);
                // Default check states. On a fresh machine every NotInstalled row starts checked.
                // If even one application is installed, NotInstalled rows start unchecked, while
                // Upgradeable, Newer and Existing rows start checked.
                switch (app.CurrentState)
                {
                    case STWInstallStates.NotInstalled:
                        if (bAllNotInstalled)
                            item.Checked = true;
                        else
                            item.Checked = false;
                        break;
                    case STWInstallStates.Upgradeable:
                        item.Checked = true;
                        break;
                    case STWInstallStates.Newer:
                        item.Checked = true;
                        break;
                    case STWInstallStates.OutOfDate:
                        item.Checked = false;
                        break;
                    case STWInstallStates.Unknown:
                        item.Checked = false;
                        break;
                    case STWInstallStates.Existing:
                        item.Checked = true;
                        break;
                }
                // Compares the full runtime type name as a string, so renaming or moving that
                // installer class quietly stops this special case from applying.
                if( bAllNotInstalled && app.GetType().ToString().CompareTo( "Bellatec.MasterInstaller.BusinessLogic.Installers.UploadInstaller" ) == 0 )//Upload has to be manually selected on new installs
                {
                    item.Checked = false;
                }
                listViewApps.Items.Add(item);
            }

            // MainForm_Load reads this list right after calling InitializeInstallers to decide
            // whether to show the running-applications dialog.
            AppsRunning = AppInstaller.GetRunningApps();

            listViewApps.LargeImageList = banners;
            listViewApps.SmallImageList = icons;

            // Runs while ItemChecked is detached. That way the setup does not trigger
            // SetSelectedItem and SetInstallEnable for every row.
            SetInstallerAction();

            // ReEnable ItemChecked handler
            listViewApps.ItemChecked += new ItemCheckedEventHandler(listViewApps_ItemChecked);
        }

        // Set the actions of all the applications according to what is checked, and the status of the application
        private void SetInstallerAction()
        {
            // Walks the applications and rows by the same index, so both collections must have the
            // same length and order.
            ArrayList apps = AppInstaller.Applications;
            for (int i = 0; i < apps.Count; i++)
            {
                ISTWAppInstaller app = (ISTWAppInstaller)apps[i];
                ListViewItem item = listViewApps.Items[i];

                // The action column is added lazily, only the first time, so that SubItems[1]
                // exists for the code below and for UpdatePostInstall.
                if (item.SubItems.Count == 1)
                    item.SubItems.Add("");

                // Only NotInstalled and Upgradeable produce a real action. A checked Newer,
                // OutOfDate or Unknown row still maps to Ignore and only gets a tooltip that
                // explains why.
                if (item.Checked)
                {
                    switch (app.CurrentState)
                    {
                        case STWInstallStates.NotInstalled:
                            app.Action = STWInstallActions.NewInstall;
                            item.SubItems[1].Text = MasterInstaller.MainForm_NewInstall;
                            item.ToolTipText = MasterInstaller.MainForm_NewInstallTip;
                            break;
                        case STWInstallStates.Upgradeable:
                            app.Action = STWInstallActions.Upgrade;
                            item.SubItems[1].Text = MasterInstaller.MainForm_Upgrade;
                            item.ToolTipText = MasterInstaller.MainForm_UpgradeTip;
                            break;
                        case STWInstallStates.Newer:
                            app.Action = STWInstallActions.Ignore;
                            item.SubItems[1].Text = MasterInstaller.MainForm_Ignore;
                            item.ToolTipText = MasterInstaller.MainForm_IgnoreTip;
                            break;
                        case STWInstallStates.Existing:
                            // A Repair chosen through checkBoxRepair_CheckedChanged is kept,
                            // together with the text and tooltip that handler wrote. Any other
                            // action on an Existing application becomes Ignore.
                            if (app.Action != STWInstallActions.Repair)
                            {
                                item.SubItems[1].Text = MasterInstaller.MainForm_Ignore;
                                item.ToolTipText = MasterInstaller.MainForm_CurrentTip;
                                app.Action = STWInstallActions.Ignore;
                            }
                            break;
                        case STWInstallStates.OutOfDate:
                            app.Action = STWInstallActions.Ignore;
                            item.SubItems[1].Text = MasterInstaller.MainForm_Ignore;
                            item.ToolTipText = MasterInstaller.MainForm_OutofdateTip;
                            break;
                        case STWInstallStates.Unknown:
                            app.Action = STWInstallActions.Ignore;
                            item.SubItems[1].Text = MasterInstaller.MainForm_Ignore;
                            item.ToolTipText = MasterInstaller.MainForm_UnknownVersion;
                            break;
                    }
                }
                else
                {
                    // Unchecking a row resets any action to Ignore, including Repair.
                    app.Action = STWInstallActions.Ignore;
                    item.SubItems[1].Text = MasterInstaller.MainForm_Ignore;
                    item.ToolTipText = MasterInstaller.MainForm_IgnoreTip;
                }

                // The font reflects the final action, so an upgrade shows in bold.
                item.Font = GetListItemFontByAction(app.Action);
            }
        }

        // show the advanced area
        private void ShowProductInfo()
        {
            // The tab control is built only on first use. Later calls do nothing, so the sizes
            // taken here are never updated.
            if (tabControl == null)
            {
                tabControl = new Dotnetrix.Controls.TabControl();
                // The tab control takes panel2's size at creation time. The description text box
                // below likewise takes the tab page's size at that moment.
                tabControl.Size = panel2.Size;

                tabDesc = new TabPage();
                tabAdvanced = new TabPage();

                tabDesc.Text = MasterInstaller.MainForm_DescriptionTab;
                tabAdvanced.Text = MasterInstaller.MainForm_AdvancedTab;

                tabControl.TabColor = System.Drawing.Color.FromArgb(255, 229, 133);
                tabControl.UseBackColorBehindTabs = true;
                tabControl.SelectedTabColor = CatYellow;
                tabControl.Controls.Add(tabDesc);
                tabControl.Controls.Add(tabAdvanced);
                panel2.Controls.Add(tabControl);
                tabControl.BackColor = Color.Transparent;

                // add the rtf box
                RichTextBox rtf = rtfAdvertisement;
                rtf.Size = tabDesc.Size;
                rtf.BackColor = System.Drawing.Color.FromArgb(255, 229, 133);
                rtf.BorderStyle = System.Windows.Forms.BorderStyle.None;
                rtf.ReadOnly = true;
                rtf.LinkClicked += new LinkClickedEventHandler(rtf_LinkClicked);
                tabDesc.Controls.Add(rtf);

                // add the repair checkbox
                this.checkBoxRepair.Visible = true;
                // Adding a control to another container removes it from its old parent, so this
                // moves the designer-created controls out of panel2 and into the Advanced tab.
                tabAdvanced.Controls.Add(this.checkBoxRepair);

                // add the location and version controls
                tabAdvanced.Controls.Add(this.textBoxLocation);
                tabAdvanced.Controls.Add(this.buttonBrowse);
                tabAdvanced.Controls.Add(this.labelLocation);
                tabAdvanced.Controls.Add(this.labelInstalledVersion);
                tabAdvanced.Controls.Add(this.labelAvailableVersion);
            }
        }

        /// <summary>
        /// The index is used for both AppInstaller.Applications and listViewApps.Items. The method
        /// refreshes the versions, install path, description and repair box for that application.
        /// </summary>
        private void SetSelectedItem(int index)
        {
            ISTWAppInstaller app = (ISTWAppInstaller)AppInstaller.Applications[index];
            ShowProductInfo();

            // Get and setup the version numbers description
            string installedversion = app.InstalledVersion.ToString();
            if (installedversion.StartsWith("0"))
            {
                installedversion = MasterInstaller.MainForm_NotInstalled;
            }
            labelAvailableVersion.Text = string.Format(MasterInstaller.MainForm_AvailableVersion, app.SourceVersion.ToString());
            labelInstalledVersion.Text = string.Format(MasterInstaller.MainForm_InstalledVersion, installedversion);



            // setup the location text
            textBoxLocation.Text = app.InstallPath;

            // setup the app description text
            rtfAdvertisement.Rtf = app.ApplicationDescription;
            // Puts the caret at the start and scrolls there, so each newly selected description is
            // shown from the top.
            rtfAdvertisement.SelectionStart=0;
            rtfAdvertisement.ScrollToCaret();
            
            // setup the repair enabled or not.
            if (!InstallCompleted)
            {
                // Repair can be enabled only before the install has run, only for an Existing
                // application, and only while its row is checked.
                if (app.CurrentState == STWInstallStates.Existing)
                {
                    if (listViewApps.Items[index].Checked)
                    {
                        checkBoxRepair.Enabled = true;
                    }
                    else
                    {
                        checkBoxRepair.Enabled = false;
                    }
                }
                else
                {
                    checkBoxRepair.Enabled = false;
                }
            }
            else
            {
                checkBoxRepair.Enabled = false;
            }

            // setup the repair checked or not
            this.checkBoxRepair.CheckedChanged -= new System.EventHandler(this.checkBoxRepair_CheckedChanged);
            if (app.Action == STWInstallActions.Repair)
            {
                this.checkBoxRepair.Checked = true;
            }
            else
            {
                this.checkBoxRepair.Checked = false;
            }

            // An unchecked row always shows the repair box cleared, even if its action is still
            // Repair.
            if (!listViewApps.Items[index].Checked)
            {
                this.checkBoxRepair.Checked = false;
            }
            this.checkBoxRepair.CheckedChanged += new System.EventHandler(this.checkBoxRepair_CheckedChanged);
        }

        // get a list item font based on the installer action for the item
        private Font GetListItemFontByAction(STWInstallActions action)
        {
            // Starts from a regular copy of the list font. Upgrade becomes bold and Uninstall
            // becomes italic; every other action stays regular. A new Font is created on each
            // call.
            Font font = new Font(listViewApps.Font, FontStyle.Regular);
            switch (action)
            {
                case STWInstallActions.Upgrade:
                    font = new Font(font, FontStyle.Bold);
                    break;
                case STWInstallActions.Uninstall:
                    font = new Font(font, FontStyle.Italic);
                    break;
                case STWInstallActions.NewInstall:
                    break;
                case STWInstallActions.Ignore:
                    break;
            }
            return font;
        }

        // set the install button enabled by whether any of the installers are ok to install.
        void SetInstallEnable()
        {
            // Next is enabled as soon as one application has an action other than Ignore. With an
            // empty list, or with every action Ignore, it stays disabled.
            bool bEnable = false;
            foreach (ISTWAppInstaller app in AppInstaller.Applications)
            {
                if (app.Action != STWInstallActions.Ignore)
                {
                    bEnable = true;
                    break;
                }
            }
            buttonNext.Enabled = bEnable;
        }

        /// <summary>
        /// Turns the list into a read-only results view: checkboxes are hidden, column 1 becomes
        /// "Result" and Cancel becomes Close.
        /// </summary>
        void UpdatePostInstall(InstallTool appInstaller)
        {
            buttonNext.Enabled = false;
            buttonCancel.Enabled = true;
            listViewApps.CheckBoxes = false;
            buttonBrowse.Enabled = false;
            checkBoxRepair.Enabled = false;
            listViewApps.Columns[1].Text = MasterInstaller.MainForm_Result;
            buttonCancel.Text = MasterInstaller.MainForm_Close;
            foreach (ListViewItem item in listViewApps.Items)
            {
                if (item.Checked)
                {
                    // Rows are matched to applications by name, not by index, because
                    // ShowETWarning may have moved an application to index 0 before the install.
                    foreach (ISTWAppInstaller app in appInstaller.Applications)
                    {
                        item.Font = new Font(item.Font, FontStyle.Bold);
                        if (item.Text == app.Name)
                        {
                            switch (app.InstallingState)
                            {
                                case STWInstallerState.Completed:
                                    item.SubItems[1].Text = MasterInstaller.MainForm_Installed;
                                    break;
                                case STWInstallerState.Failed:
                                    item.SubItems[1].Text = MasterInstaller.MainForm_Failed;
                                    break;
                                case STWInstallerState.Ignored:
                                    item.SubItems[1].Text = MasterInstaller.MainForm_Ignored;
                                    break;
                                // An application still in the Installing state when the status
                                // dialog closed gets this literal text. Any state not listed here
                                // is reported as failed.
                                case STWInstallerState.Installing:
                                    item.SubItems[1].Text = "Canceled - unknown";
                                    break;
                                default:
                                    item.SubItems[1].Text = MasterInstaller.MainForm_Failed;
                                    break;

                            }
                        }
                    }
                }
                else
                {
                    // Unchecked rows are always reported as ignored, in regular font.
                    item.Font = new Font(item.Font, FontStyle.Regular);
                    item.SubItems[1].Text = MasterInstaller.MainForm_Ignored;
                }
            }
        }

        // show the ET warning when an old ET version is upgraded on an NT 5.x system
        private void ShowETWarning()
        {
            // Only the first upgrading application whose runtime type name matches is checked. The
            // loop ends right after it, whether or not the warning was shown.
            foreach (ISTWAppInstaller app in AppInstaller.Applications)
            {
                if (app.Action == STWInstallActions.Upgrade && app.GetType().ToString().CompareTo("Bellatec.MasterInstaller.BusinessLogic.Installers.CatETInstaller") == 0)
                {
                    // The condition needs both an OS major version of 5 and an installed major
                    // version below 7. For example, an installed 6.x on OS 5.1 shows the warning,
                    // while an installed 7.0 does not.
                    if (Environment.OSVersion.Version.Major == 5 && app.InstalledVersion.Major < 7)
                    {
                        ETErrorForm otherform = new ETErrorForm();
                        otherform.ShowDialog(this);
                        // move ET to the front of the list
                        AppInstaller.Applications.Remove(app);
                        AppInstaller.Applications.Insert(0, app);
                    }
                    break;
                }
            }
        }

        // Show License form when the user is upgrading an older ET or SIS version
        private bool ShowCrypkeyLicenseWarning()
        {
			// Returns true when no license dialog is needed or the user accepts it with OK. Any
			// other result returns false, and StartInstallations then stops.
			bool bShowSISLicense = false;
            bool bShowETLicense = false;
            foreach (ISTWAppInstaller app in AppInstaller.Applications)
            {
                if (app.Action == STWInstallActions.Upgrade &&
                    app.GetType().ToString().CompareTo("Bellatec.MasterInstaller.BusinessLogic.Installers.CatETInstaller") == 0 &&
                    app.InstalledVersion.Major < 11)
                {
                    bShowETLicense = true;
                }

                // Both parts must hold. For example, an installed 2009.1 shows the dialog, while
                // 2008.5 does not, because its minor version 5 is not below 2.
                if (app.Action == STWInstallActions.Upgrade &&
                    app.GetType().ToString().CompareTo("Bellatec.MasterInstaller.BusinessLogic.Installers.SISDVDInstaller") == 0 &&
                    app.InstalledVersion.Major <= 2009 &&
                    app.InstalledVersion.Minor < 2
                    )
                {
                    bShowSISLicense = true;
                }
            }

            if (bShowETLicense || bShowSISLicense)
            {
                LicenseUpgradeForm licenseform = new LicenseUpgradeForm();
                DialogResult result = licenseform.ShowDialog();
                if (result == DialogResult.OK)
                    return true;
            }
            else
                return true;

            return false;
        }
		
		/// <summary>
		/// Order of steps: running-application check, action recompute, upgrade license dialog,
		/// license agreement, ET warning, status dialog, then results. Each earlier dialog can stop
		/// the sequence before anything is installed.
		/// </summary>
		private void StartInstallations() 
		{
            // Check for applications started and show the stop form if necessary
            AppsRunning = AppInstaller.GetRunningApps();
            // Repeats until nothing blocking is running. Each pass refreshes AppsRunning and keeps
            // the user's checks, repair choices and install paths. Cancel returns without
            // installing anything.
            while (AppsRunning.Count > 0)
            {
                AppStartedForm appform = new AppStartedForm();
                appform.RunningApplications = AppsRunning;
                DialogResult result = appform.ShowDialog(this);
                if (result == DialogResult.Cancel)
                    return;
                AppsRunning = AppInstaller.GetRunningApps();
            }

            // Actions are recomputed from the current check states.
            SetInstallerAction();

            // show the crypkey licenses for ET and SIS - must do this before license agreement
            // because if user cancels from the license agreement the CrypKey messes up the state
            if ( !ShowCrypkeyLicenseWarning() )
                return;

            // The agreement is shown only when at least one application will be newly installed or
            // upgraded. A run that only repairs skips it.
            bool bShowLicenseAgreement = false;
            foreach (ISTWAppInstaller app in AppInstaller.Applications)
            {
                if (app.Action == STWInstallActions.NewInstall || app.Action == STWInstallActions.Upgrade)
                {
                    bShowLicenseAgreement = true;
                }
            }

            if (bShowLicenseAgreement)
            {
                LicenseAgreementForm licenseForm = new LicenseAgreementForm(AppInstaller);
                DialogResult licenseResult = licenseForm.ShowDialog(this);
                if (licenseResult == DialogResult.Cancel)
                    return;
            }
            
            // show the ET warning
            ShowETWarning();

            // Next is disabled before the status dialog opens and stays disabled, because
            // UpdatePostInstall disables it again.
            buttonNext.Enabled = false;
			// show the status form, where applications are installed.
            InstallStatusForm statusform = new InstallStatusForm();
            statusform.AppInstaller = AppInstaller;
            statusform.ShowDialog(this);

            // From here on the form shows results only. SetSelectedItem and UpdatePostInstall keep
            // the repair option off.
            InstallCompleted = true;
            
            // now tell the user what we did
            UpdatePostInstall(statusform.AppInstaller);
            // The return value is not used. At most one message is shown: the cancel message, or
            // else the message for the first failed application.
            ShowErrorMessage(statusform.InstallCancelled);

            ShowSISDataMessage();

            if (statusform.AppInstaller.RestartRequired)
            {
				// On OS version 5.0 the user only gets a message asking for a restart. Every other
				// version gets SuccessRestartForm, which can start the restart itself.
				if ( Environment.OSVersion.Version.Major == 5 && Environment.OSVersion.Version.Minor == 0)
				{
					MessageBox.Show(this, MasterInstaller.MainForm_RestartWin2K, MasterInstaller.InstallStatusForm_Success, MessageBoxButtons.OK, MessageBoxIcon.Warning);
				}
				else
				{
					SuccessRestartForm restartform = new SuccessRestartForm();
					DialogResult result = restartform.ShowDialog(this);
					if (result == DialogResult.Yes)
					{
						// Runs shutdown.exe with -r to restart, then closes this window.
						System.Diagnostics.Process.Start("shutdown.exe", "-r");
						Close();
					}
				}
            }
            else
            {
                SuccessForm successForm = new SuccessForm();
                successForm.ShowDialog(this);
            }
		}

        /// <summary>
        /// Shows one warning, only once, after the first of the two named installer types that had
        /// an install, upgrade or repair action and finished in the Completed state.
        /// </summary>
        private void ShowSISDataMessage()
        {
            foreach (ISTWAppInstaller app in AppInstaller.Applications)
            {
                if (app.GetType().ToString().CompareTo("Bellatec.MasterInstaller.BusinessLogic.Installers.SISDVDInstaller") == 0 ||
                    app.GetType().ToString().CompareTo("Bellatec.MasterInstaller.BusinessLogic.Installers.CBTInstaller") == 0)
                {
                    if (app.Action == STWInstallActions.Upgrade ||
                        app.Action == STWInstallActions.NewInstall ||
                        app.Action == STWInstallActions.Repair)
                    {
                        if (app.InstallingState == STWInstallerState.Completed)
                        {
                            MessageBox.Show(MasterInstaller.MainForm_InstallSISData, System.Windows.Forms.Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                            break;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Returns true when it showed a message. Cancellation takes priority over failures.
        /// </summary>
        private bool ShowErrorMessage(bool userCancelled)
        {
            if (userCancelled)
            {
                MessageBox.Show(MasterInstaller.MainForm_CancelledInstall, System.Windows.Forms.Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error);
                return true;
            }

            foreach (ISTWAppInstaller app in AppInstaller.Applications)
            {
                if (app.InstallingState == STWInstallerState.Failed)
                {
                    MessageBox.Show( MasterInstaller.MainForm_InstallFailed, System.Windows.Forms.Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return true;
                }
            }
            return false;
        }

		// paints the background of the form.
		protected override void OnPaint(System.Windows.Forms.PaintEventArgs e)
		{
			Rectangle formArea = ClientRectangle;
			// Returns early for an empty client area, because LinearGradientBrush cannot be built
			// from a rectangle with zero width or height, which can happen for example while the
			// form is minimized.
			if (formArea.Width <= 0 || ClientRectangle.Height <= 0)
			{
				return;
			}

			Color startColor = Color.White;
			Color endColor = CatYellow;
			LinearGradientBrush gradBrush;
			// Vertical gradient from white at the top to CatYellow at the bottom, covering the
			// whole client area.
			gradBrush = new LinearGradientBrush(this.ClientRectangle, startColor, endColor, LinearGradientMode.Vertical);

			e.Graphics.FillRectangle(gradBrush, ClientRectangle);
			// Called after the fill, so that base painting and any Paint handlers draw on top of
			// the gradient.
			base.OnPaint(e);
		}


		#region Event Handlers

		/// <summary>
		/// Owner drawing and the mouse handlers are wired here rather than in the designer. Then
		/// the list is filled, the first row is shown, out-of-date installs are rejected and
		/// running applications are handled.
		/// </summary>
		private void MainForm_Load(object sender, System.EventArgs e)
		{
			AssignCurrentCulture();

            listViewApps.OwnerDraw = true;
            listViewApps.CheckBoxes = true;
			listViewApps.DrawColumnHeader += new DrawListViewColumnHeaderEventHandler(listViewApps_DrawColumnHeader);
			listViewApps.DrawItem += new DrawListViewItemEventHandler(listViewApps_DrawItem);
			listViewApps.DrawSubItem += new DrawListViewSubItemEventHandler(listViewApps_DrawSubItem);
			listViewApps.MouseMove += new MouseEventHandler(listViewApps_MouseMove);
			listViewApps.MouseUp += new MouseEventHandler(listViewApps_MouseUp);

			buttonCancel.BackColor = MidYellow;
			buttonNext.BackColor = MidYellow;
			buttonBrowse.BackColor = MidYellow;


            // initialize all the installers, and populate the list.
            InitializeInstallers();

            // With no applications the method returns here, leaving Next as the designer set it.
            if (AppInstaller.Applications.Count == 0)
            {
                return;
            }

            // SetSelectedItem(0) is called directly after selecting the first row, because
            // listViewApps_SelectedIndexChanged ignores selection changes while FocusedItem is
            // null.
            listViewApps.Items[0].Selected = true;
            listViewApps.Select();

            SetSelectedItem(0);
            foreach (ISTWAppInstaller app in AppInstaller.Applications)
            {
                // Any OutOfDate application ends the program after explaining which one it is. The
                // two names tested below get a fixed version text, and all others show
                // Major.Minor, such as 3.1.
                if (app.CurrentState == STWInstallStates.OutOfDate)
                {
                    buttonNext.Enabled = false;
                    StringBuilder str = new StringBuilder();
                    if (app.Name == "STW Service Report" || app.Name == "DBS Upload Utility")
                    {
                        str.Append(string.Format(MasterInstaller.MainForm_InvalidVersion, app.Name, "2008A or older"));
                    }
                    else
                    {
                        str.Append(string.Format(MasterInstaller.MainForm_InvalidVersion, app.Name, app.InstalledVersion.Major + "." + app.InstalledVersion.Minor));
                    }
                    InvalidAppsForm invalidForm = new InvalidAppsForm();
                    invalidForm.textMessage.Text = str.ToString();
                    invalidForm.ShowDialog(this);
                    Application.Exit();
                    return;
                }
            }
            // Check for applications started and show the stop form if necessary
            while (AppsRunning.Count > 0)
            {
                AppStartedForm appform = new AppStartedForm();
                appform.RunningApplications = AppsRunning;
                DialogResult result = appform.ShowDialog(this);
                if (result == DialogResult.Cancel)
                {
                    Application.Exit();
                    return;
                }
                InitializeInstallers();
            }

			// Enables Next according to the actions that are now set.
			SetInstallEnable();
		}


		private void listViewApps_MouseUp(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			// The hit test uses a fixed x of 5, so releasing the mouse anywhere along a row's
			// height selects and focuses that row.
			ListViewItem item = listViewApps.GetItemAt(5, e.Y);
			if (item != null)
			{
				item.Selected = true;
				item.Focused = true;
			}		
	}

		private void listViewApps_MouseMove(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			// Each row is invalidated on its first hover only. The non-null Tag marks it as done,
			// and nothing here clears it.
			ListViewItem hoverItem = listViewApps.GetItemAt(e.X, e.Y);
			if (hoverItem != null && hoverItem.Tag == null)
			{
				listViewApps.Invalidate(hoverItem.Bounds);
				hoverItem.Tag = "tagged";
			}		
		}

		private void listViewApps_DrawSubItem(object sender, DrawListViewSubItemEventArgs e)
		{

			// Text flags follow the column alignment, so the action column is drawn centred.
			// Left-aligned columns keep the default flags.
			TextFormatFlags flags = TextFormatFlags.Default;
			using (StringFormat sf = new StringFormat())
			{
				switch (e.Header.TextAlign)
				{
					case HorizontalAlignment.Center:
						sf.Alignment = StringAlignment.Center;
						flags = TextFormatFlags.HorizontalCenter;
						break;
					case HorizontalAlignment.Right:
						sf.Alignment = StringAlignment.Far;
						flags = TextFormatFlags.Right;
						break;
				}

				e.DrawText(flags);
			}
			}

		private void listViewApps_DrawItem(object sender, DrawListViewItemEventArgs e)
		{
			// Rows are drawn by the system, including checkboxes and icons. Only headers and
			// subitems get custom drawing.
			e.DrawDefault = true;
		}

		private void listViewApps_DrawColumnHeader(object sender, DrawListViewColumnHeaderEventArgs e)
		{
			// Each header is filled with CatYellow, then its text is drawn in bold 10-point
			// Helvetica with the column's alignment.
			SolidBrush brush = new SolidBrush(CatYellow);
            e.Graphics.FillRectangle(brush, e.Bounds);

			using (StringFormat sf = new StringFormat())
			{
				switch (e.Header.TextAlign)
				{
					case HorizontalAlignment.Center:
						sf.Alignment = StringAlignment.Center;
						break;
					case HorizontalAlignment.Right:
						sf.Alignment = StringAlignment.Far;
						break;
				}
				using (Font headerFont = new Font("Helvetica", 10, FontStyle.Bold ))
				{
                    e.Graphics.DrawString(e.Header.Text, headerFont, Brushes.Black, e.Bounds, sf);
				}
			}
		}

		private void listViewApps_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			// prevent this from trying to load before columns have even been setup 
			// (this would cause a null reference exception)
			// it happens because when the first app is selected, it is also checked by initilization of the listbox.
			if (listViewApps.FocusedItem == null)
				return;

			// MultiSelect is off in the designer, so SelectedItems[0] is the only selected row.
			if (listViewApps.SelectedItems.Count > 0)
			{
				SetSelectedItem(listViewApps.SelectedItems[0].Index);
			}
		}

		private void listViewApps_ItemChecked(object sender, System.Windows.Forms.ItemCheckedEventArgs e)
		{
			// Refreshes the details for the row that changed, then recomputes every action and the
			// Next button. This handler is detached while InitializeInstallers sets the initial
			// check states.
			SetSelectedItem(e.Item.Index);
			// change the appearance of the item
			SetInstallerAction();
			SetInstallEnable();
		}

		private void checkBoxRepair_CheckedChanged(object sender, System.EventArgs e)
		{
			// Works on the focused row, which MouseUp, Load and keyboard navigation keep in step
			// with the selected row shown in the details panel.
			ISTWAppInstaller app = (ISTWAppInstaller)AppInstaller.Applications[listViewApps.FocusedItem.Index];
			if (checkBoxRepair.Checked)
			{
				// Sets Repair directly. SetInstallerAction then keeps it for Existing applications
				// as long as the row stays checked.
				app.Action = STWInstallActions.Repair;
				listViewApps.FocusedItem.SubItems[1].Text = MasterInstaller.MainForm_Repair;
                listViewApps.FocusedItem.ToolTipText = MasterInstaller.MainForm_RepairTip;
			}
			else
			{
				app.Action = STWInstallActions.Ignore;
				listViewApps.FocusedItem.SubItems[1].Text = MasterInstaller.MainForm_Ignore;
                listViewApps.FocusedItem.ToolTipText = MasterInstaller.MainForm_IgnoreTip;
			}
			SetInstallEnable();
		}

		private void buttonNext_Click(object sender, System.EventArgs e)
		{
			StartInstallations();
		}

		private void buttonBrowse_Click(object sender, System.EventArgs e)
		{
			ISTWAppInstaller app = (ISTWAppInstaller)AppInstaller.Applications[listViewApps.FocusedItem.Index];
			// The dialog opens at Program Files. The path changes only on OK and only when the
			// chosen folder differs from the current text.
			folderBrowserDialog1.RootFolder = Environment.SpecialFolder.ProgramFiles;
			DialogResult result = folderBrowserDialog1.ShowDialog(this);

			// check the text box didn't really change path
			if (result == DialogResult.OK && folderBrowserDialog1.SelectedPath.CompareTo(this.textBoxLocation.Text) != 0)
			{
				this.textBoxLocation.Text = folderBrowserDialog1.SelectedPath;
				app.InstallPath = folderBrowserDialog1.SelectedPath;
				// Marks the path as chosen by the user, in addition to storing it on the
				// installer.
				app.UseCustomInstallPath = true;
			}
		}

		private void buttonCancel_Click(object sender, System.EventArgs e)
		{
			this.Close();
		}

		private void rtf_LinkClicked(object sender, LinkClickedEventArgs e)
		{
			// Opens the clicked link from the description with the shell.
			Process.Start(e.LinkText);
		}
		#endregion

		/// <summary>
		/// Sets only these six control texts. The column titles are set in InitializeInstallers and
		/// UpdatePostInstall.
		/// </summary>
		private void AssignCurrentCulture()
		{
			labelInstruction.Text = MasterInstaller.MainForm_labelInstruction ;
			labelLocation.Text = MasterInstaller.MainForm_labelLocation ;
			buttonBrowse.Text = MasterInstaller.MainForm_buttonBrowse ;
			buttonNext.Text = MasterInstaller.MainForm_commandInstall ;
			buttonCancel.Text = MasterInstaller.MainForm_commandCancel ;
			checkBoxRepair.Text = MasterInstaller.MainForm_labelRepair ;
		}
	

		#region designer stuff

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			// Disposes the designer's component container only on an explicit dispose, not when
			// called from a finalizer.
			if( disposing )
			{
				if(components != null)
					components.Dispose();
			}
			base.Dispose( disposing );
		}

		/// <summary>
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(MainForm));
			this.panel1 = new System.Windows.Forms.Panel();
			this.folderBrowserDialog1 = new System.Windows.Forms.FolderBrowserDialog();
			this.labelInstallLocation = new System.Windows.Forms.Label();
			this.panel3 = new System.Windows.Forms.Panel();
			this.buttonCancel = new System.Windows.Forms.Button();
			this.buttonNext = new System.Windows.Forms.Button();
			this.listViewApps = new System.Windows.Forms.ListView();
			this.columnHeader1 = new System.Windows.Forms.ColumnHeader();
			this.columnHeader2 = new System.Windows.Forms.ColumnHeader();
            this.groupBoxDetails = new Panel();
			this.panel2 = new System.Windows.Forms.Panel();
            this.labelAvailableVersion = new System.Windows.Forms.Label();
            this.labelInstalledVersion = new System.Windows.Forms.Label();
			this.checkBoxRepair = new System.Windows.Forms.CheckBox();
			this.labelLocation = new System.Windows.Forms.Label();
			this.buttonBrowse = new System.Windows.Forms.Button();
			this.textBoxLocation = new System.Windows.Forms.TextBox();
			this.labelInstruction = new System.Windows.Forms.Label();
			this.panel3.SuspendLayout();
			this.groupBoxDetails.SuspendLayout();
			this.panel2.SuspendLayout();
			this.SuspendLayout();
			// 
			// panel1
			// 
			this.panel1.BackColor = System.Drawing.Color.Transparent;
			this.panel1.BackgroundImage = Bellatec.MasterInstaller.Properties.Resources.Cat_logo;
			resources.ApplyResources(this.panel1, "panel1");
			this.panel1.Name = "panel1";
			// 
			// labelInstallLocation
			// 
			resources.ApplyResources(this.labelInstallLocation, "labelInstallLocation");
			this.labelInstallLocation.Name = "labelInstallLocation";
			// 
			// panel3
			// 
			this.panel3.BackColor = System.Drawing.Color.Transparent;
			this.panel3.Controls.Add(this.buttonCancel);
			this.panel3.Controls.Add(this.buttonNext);
			this.panel3.Controls.Add(this.listViewApps);
			this.panel3.Controls.Add(this.groupBoxDetails);
			this.panel3.Controls.Add(this.labelInstruction);
			resources.ApplyResources(this.panel3, "panel3");
			this.panel3.Name = "panel3";
			// 
			// buttonCancel
			// 
			this.buttonCancel.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(255)), ((System.Byte)(243)), ((System.Byte)(202)));
			this.buttonCancel.ForeColor = System.Drawing.Color.Black;
			resources.ApplyResources(this.buttonCancel, "buttonCancel");
			this.buttonCancel.Name = "buttonCancel";
			this.buttonCancel.UseVisualStyleBackColor = false;
			this.buttonCancel.Click += new System.EventHandler(this.buttonCancel_Click);
			// 
			// buttonNext
			// 
			this.buttonNext.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(255)), ((System.Byte)(243)), ((System.Byte)(202)));
			this.buttonNext.ForeColor = System.Drawing.Color.Black;
			resources.ApplyResources(this.buttonNext, "buttonNext");
			this.buttonNext.Name = "buttonNext";
			this.buttonNext.UseVisualStyleBackColor = false;
			this.buttonNext.Click += new System.EventHandler(this.buttonNext_Click);
			// 
			// listViewApps
			// 
			this.listViewApps.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.listViewApps.CheckBoxes = true;
			this.listViewApps.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeader1,
            this.columnHeader2});
			resources.ApplyResources(this.listViewApps, "listViewApps");
			this.listViewApps.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable;
			this.listViewApps.HideSelection = false;
			this.listViewApps.MultiSelect = false;
			this.listViewApps.Name = "listViewApps";
			this.listViewApps.ShowItemToolTips = true;
			this.listViewApps.UseCompatibleStateImageBehavior = false;
			this.listViewApps.ItemChecked += new System.Windows.Forms.ItemCheckedEventHandler(this.listViewApps_ItemChecked);
			this.listViewApps.SelectedIndexChanged += new System.EventHandler(this.listViewApps_SelectedIndexChanged);
			// 
			// columnHeader1
			// 
			resources.ApplyResources(this.columnHeader1, "columnHeader1");
			// 
			// columnHeader2
			// 
			resources.ApplyResources(this.columnHeader2, "columnHeader2");
			// 
			// groupBoxDetails
			// 
			this.groupBoxDetails.BackColor = System.Drawing.Color.Transparent;
			this.groupBoxDetails.Controls.Add(this.panel2);
			resources.ApplyResources(this.groupBoxDetails, "groupBoxDetails");
			this.groupBoxDetails.Name = "groupBoxDetails";
			// 
			// panel2
			// 
			this.panel2.Controls.Add(this.labelAvailableVersion);
			this.panel2.Controls.Add(this.labelInstalledVersion);
			this.panel2.Controls.Add(this.checkBoxRepair);
			this.panel2.Controls.Add(this.labelLocation);
			this.panel2.Controls.Add(this.buttonBrowse);
			this.panel2.Controls.Add(this.textBoxLocation);
			resources.ApplyResources(this.panel2, "panel2");
			this.panel2.Name = "panel2";
            // 
            // labelAvailableVersion
            // 
            resources.ApplyResources(this.labelAvailableVersion, "labelAvailableVersion");
            this.labelAvailableVersion.Name = "labelAvailableVersion";
            // 
            // labelInstalledVersion
            // 
            resources.ApplyResources(this.labelInstalledVersion, "labelInstalledVersion");
            this.labelInstalledVersion.Name = "labelInstalledVersion";
			// 
			// checkBoxRepair
			// 
			resources.ApplyResources(this.checkBoxRepair, "checkBoxRepair");
			this.checkBoxRepair.Name = "checkBoxRepair";
			this.checkBoxRepair.UseVisualStyleBackColor = true;
			this.checkBoxRepair.CheckedChanged += new System.EventHandler(this.checkBoxRepair_CheckedChanged);
			// 
			// labelLocation
			// 
			resources.ApplyResources(this.labelLocation, "labelLocation");
			this.labelLocation.Name = "labelLocation";
			// 
			// buttonBrowse
			// 
			this.buttonBrowse.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(255)), ((System.Byte)(243)), ((System.Byte)(202)));
			resources.ApplyResources(this.buttonBrowse, "buttonBrowse");
			this.buttonBrowse.Name = "buttonBrowse";
			this.buttonBrowse.UseVisualStyleBackColor = false;
			this.buttonBrowse.Click += new System.EventHandler(this.buttonBrowse_Click);
			// 
			// textBoxLocation
			// 
			this.textBoxLocation.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(255)), ((System.Byte)(205)), ((System.Byte)(17)));
			resources.ApplyResources(this.textBoxLocation, "textBoxLocation");
			this.textBoxLocation.Name = "textBoxLocation";
			this.textBoxLocation.ReadOnly = true;
			// 
			// labelInstruction
			// 
			this.labelInstruction.BackColor = System.Drawing.Color.Transparent;
			resources.ApplyResources(this.labelInstruction, "labelInstruction");
			this.labelInstruction.Name = "labelInstruction";
			// 
			// MainForm
			// 
			resources.ApplyResources(this, "$this");
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.panel3);
			this.Controls.Add(this.panel1);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
			this.MaximizeBox = false;
			this.Name = "MainForm";
			this.Load += new System.EventHandler(this.MainForm_Load);
			this.panel3.ResumeLayout(false);
			this.groupBoxDetails.ResumeLayout(false);
			this.panel2.ResumeLayout(false);
			this.panel2.PerformLayout();
			this.ResumeLayout(false);

		}

		#endregion

	}
}
