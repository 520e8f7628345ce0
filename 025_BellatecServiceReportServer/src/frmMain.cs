/*
 * Builds the main window around a single ParentUC editor and routes each menu command either to
 * that editor or to the form's own file, print, preferences and help handlers. Every menu item is
 * made by Item, which wraps its handler so an exception is logged and shown instead of leaving the
 * click. The report and attachment named on the command line are parsed in the constructor but
 * applied only once the window is shown. New, Open and closing first go through AskToSave, and the
 * save and open paths keep the editor's CurrentSaveFileName and the window title in step. Printing
 * happens in two steps: Print loads generated HTML into a hidden browser, and that browser's
 * DocumentCompleted handler then prints or previews it.
 */
namespace Bellatec.ServiceReportServer
{
    using System;
    using System.Diagnostics;
    using System.Drawing;
    using System.IO;
    using System.Windows.Forms;
    using Bellatec.ServiceReport.UserControls;
    using Bellatec.ServiceReport.Utility;
    using Bellatec.ServiceReportServer.Utility;
    using R = Bellatec.ServiceReportServer.Resources.Resx.ServiceReportServer;

    /// <summary>
    /// Main window: the report editor (ParentUC of servicereport.dll) under the File, Edit, View
    /// and Help menus, whose commands call the editor.
    /// </summary>
    internal class frmMain : Form
    {
        /// <summary>
        /// Internal, so it is visible to the rest of the assembly; every menu command in this form
        /// acts on this one editor.
        /// </summary>
        internal readonly ParentUC parentUC;
        /// <summary>
        /// Never shown: it only loads the print HTML so that its own print and preview commands can
        /// be used.
        /// </summary>
        private readonly WebBrowser printBrowser = new WebBrowser();
        /// <summary>
        /// Filled by Program.ParseArguments; frmMain_Shown reads Length on both fields, so an
        /// absent file must come back as an empty string, not null.
        /// </summary>
        private readonly string startReportFile;
        private readonly string startAttachmentFile;
        /// <summary>
        /// Carries the mode chosen in Print over to printBrowser_DocumentCompleted, which runs
        /// later, once the page has loaded.
        /// </summary>
        private bool printPreview;

        public frmMain(string[] args)
        {
            // Only parses the arguments here; the files are not opened until frmMain_Shown, when
            // the editor exists and the window is on screen.
            Program.ParseArguments(args, out startReportFile, out startAttachmentFile);
            this.Text = R.srsrv_frmMain_applicationTitle;
            this.Size = new Size(Constants.defaultWindowWidth, Constants.defaultWindowHeight);
            this.MinimumSize = new Size(Constants.minimumWindowWidth, Constants.minimumWindowHeight);

            parentUC = new ParentUC();
            parentUC.Dock = DockStyle.Fill;
            // Brings this window to the front whenever the editor reports that an attachment
            // arrived.
            parentUC.ReceivedAttachment += new EventHandler(parentUC_ReceivedAttachment);
            printBrowser.Visible = false;
            printBrowser.DocumentCompleted += new WebBrowserDocumentCompletedEventHandler(printBrowser_DocumentCompleted);

            MenuStrip menu = new MenuStrip();
            // Menu nests items, as in the Send To submenu holding the PDF and report mail
            // commands; each leaf comes from Item and so gets its error handling.
            menu.Items.Add(Menu(R.srsrv_frmMain_fileToolStripMenuItem,
                Item(R.srsrv_frmMain_newToolStripMenuItem, NewReport),
                Item(R.srsrv_frmMain_openToolStripMenuItem, OpenReport),
                Item(R.srsrv_frmMain_saveToolStripMenuItem, delegate { SaveReport(false); }),
                Item(R.srsrv_frmMain_saveAsToolStripMenuItem, delegate { SaveReport(true); }),
                Item(R.srsrv_frmMain_exportToolStripMenuItem, CreatePDF),
                Item(R.srsrv_frmMain_printToolStripMenuItem, delegate { Print(false); }),
                Item(R.srsrv_frmMain_printPreviewToolStripMenuItem, delegate { Print(true); }),
                Menu(R.srsrv_frmMain_sendToToolStripMenuItem,
                    Item(R.srsrv_frmMain_sendMailPDFToolStripMenuItem, delegate { parentUC.SendAsPDF(); }),
                    Item(R.srsrv_frmMain_sendMailReportToolStripMenuItem, delegate { parentUC.SendAsXML(); })),
                Item(R.srsrv_frmMain_searchReportsToolStripMenuItem, SearchReports),
                Item(R.srsrv_frmMain_exitToolStripMenuItem, delegate { Close(); })));
            menu.Items.Add(Menu(R.srsrv_frmMain_editToolStripMenuItem,
                Item(R.srsrv_frmMain_spellCheckCurrenttoolStripMenuItem, delegate { parentUC.CheckSpelling(); }),
                Item(R.srsrv_frmMain_spellChecktoolStripMenuItem, delegate { parentUC.CheckSpellingCurrentSegment(); }),
                Item(R.srsrv_frmMain_languageTemplateToolStripMenuItem, delegate { parentUC.ShowLanguageTemplate(); }),
                Item(R.srsrv_frmMain_addAttachmentToolStripMenuItem, delegate { parentUC.AddAttachment(); }),
                Item(R.srsrv_frmMain_preferencesToolStripMenuItem, ShowPreferences)));
            menu.Items.Add(Menu(R.srsrv_frmMain_viewtoolStripMenuItem,
                Item(R.srsrv_frmMain_expandAllToolStripMenuItem, delegate { parentUC.ExpandAll(); }),
                Item(R.srsrv_frmMain_collapseAllToolStripMenuItem, delegate { parentUC.CollapseAll(); }),
                Item(R.srsrv_frmMain_switchReportServiceToolStripMenuItem, delegate { parentUC.ChangeReportType(0); }),
                Item(R.srsrv_frmMain_switchReportCustomerToolStripMenuItem, delegate { parentUC.ChangeReportType(1); })));
            menu.Items.Add(Menu(R.srsrv_frmMain_helpToolStripMenuItem,
                Item(R.srsrv_frmMain_contentsToolStripMenuItem, ShowHelpContents),
                Item(R.srsrv_frmMain_helpDeskToolStripMenuItem, ShowHelpDesk),
                Item("System Information...", delegate { parentUC.ShowSystemInfo(); }),
                Item(R.srsrv_frmMain_aboutToolStripMenuItem, ShowAbout)));

            // parentUC is added before the menu strip, so under WinForms docking the strip keeps
            // the top edge and the Fill-docked editor takes the space left below it.
            this.Controls.Add(parentUC);
            this.Controls.Add(printBrowser);
            this.Controls.Add(menu);
            this.MainMenuStrip = menu;
            // Applying the start files on Shown means an attachment error message appears over a
            // visible main window.
            this.Shown += new EventHandler(frmMain_Shown);
            this.FormClosing += new FormClosingEventHandler(frmMain_FormClosing);
        }

        /// <summary>
        /// Creates a menu or submenu holding the given items in the order passed; it has no click
        /// handler of its own.
        /// </summary>
        private static ToolStripMenuItem Menu(string text, params ToolStripItem[] items)
        {
            ToolStripMenuItem menu = new ToolStripMenuItem(text);
            menu.DropDownItems.AddRange(items);
            return menu;
        }

        /// <summary>
        /// The click runs handler inside a try block; any exception is written to the server log
        /// with the item's text and the full exception, then shown to the user with only
        /// ex.Message, and the application keeps running. It is an instance method because the
        /// message box uses this.Text as its caption.
        /// </summary>
        private ToolStripMenuItem Item(string text, EventHandler handler)
        {
            ToolStripMenuItem item = new ToolStripMenuItem(text);
            item.Click += delegate(object sender, EventArgs e)
            {
                try
                {
                    handler(sender, e);
                }
                catch (Exception ex)
                {
                    ServerLog.Write(ServiceReportModules.frmMain, text + ": " + ex);
                    MessageBox.Show(string.Format(R.srsrv_genericException, text, ex.Message), this.Text);
                }
            };
            return item;
        }

        /// <summary>Opens the report and adds the attachment given on the command line.</summary>
        private void frmMain_Shown(object sender, EventArgs e)
        {
            // The file name and title are recorded only if OpenReport returns true, so a failed
            // open leaves the window with its plain title.
            if (startReportFile.Length > 0 && parentUC.OpenReport(startReportFile))
            {
                parentUC.CurrentSaveFileName = startReportFile;
                UpdateTitle();
            }
            // Handled independently of the report: the attachment is added to whatever report the
            // editor holds, even when no report path was given or opening it failed.
            if (startAttachmentFile.Length > 0)
            {
                if (File.Exists(startAttachmentFile))
                {
                    parentUC.AddAttachmentFile(startAttachmentFile);
                }
                else
                {
                    MessageBox.Show(string.Format(R.srsrv_frmMain_promptAttachError, startAttachmentFile), this.Text);
                }
            }
        }

        private void parentUC_ReceivedAttachment(object sender, EventArgs e)
        {
            this.Activate();
        }

        /// <summary>
        /// With a file name, the title is Helper.GetFileNameWithoutExtension of it, then " - ",
        /// then the application title; a null or empty name gives the bare application title.
        /// </summary>
        private void UpdateTitle()
        {
            string name = parentUC.CurrentSaveFileName;
            this.Text = string.IsNullOrEmpty(name) ? R.srsrv_frmMain_applicationTitle
                : Helper.GetFileNameWithoutExtension(name) + " - " + R.srsrv_frmMain_applicationTitle;
        }

        /// <summary>Asks to save a changed report; false when the user cancels.</summary>
        internal bool AskToSave()
        {
            // An unchanged report needs no prompt, so callers go ahead.
            if (!parentUC.IsDirty())
            {
                return true;
            }
            // The prompt names the current file, or the editor's default name for a report that
            // has never been saved.
            string name = string.IsNullOrEmpty(parentUC.CurrentSaveFileName) ? parentUC.GetDefaultFileName() : parentUC.CurrentSaveFileName;
            // Yes returns SaveReport's result, so cancelling its file dialog or a failed save also
            // stops the caller; No lets the caller go on and drop the changes; Cancel or closing
            // the box returns false.
            switch (MessageBox.Show(string.Format(R.srsrv_frmMain_promptWantToSave, name), this.Text, MessageBoxButtons.YesNoCancel))
            {
                case DialogResult.Yes:
                    return SaveReport(false);
                case DialogResult.No:
                    return true;
                default:
                    return false;
            }
        }

        private void NewReport(object sender, EventArgs e)
        {
            // The file name and title are reset only when the prompt allowed it and CreateReport
            // succeeded; the empty name makes the next Save ask for a file.
            if (AskToSave() && parentUC.CreateReport())
            {
                parentUC.CurrentSaveFileName = string.Empty;
                UpdateTitle();
            }
        }

        private void OpenReport(object sender, EventArgs e)
        {
            // The save prompt runs before the file dialog, so a save may already have happened
            // even if the user then cancels the dialog.
            if (!AskToSave())
            {
                return;
            }
            using (OpenFileDialog dialog = new OpenFileDialog())
            {
                dialog.Filter = Constants.OpenFileDialogFilter;
                // Starts in the folder stored by the last save; opening a file does not update
                // that folder.
                dialog.InitialDirectory = RegHelper.GetLastSavePath();
                // Cancelling the dialog, or OpenReport returning false, leaves the current file
                // name and title unchanged.
                if (dialog.ShowDialog(this) == DialogResult.OK && parentUC.OpenReport(dialog.FileName))
                {
                    parentUC.CurrentSaveFileName = dialog.FileName;
                    UpdateTitle();
                }
            }
        }

        /// <summary>Saves to the report's file, or asks for one (Save As, or a report not yet saved).</summary>
        internal bool SaveReport(bool saveAs)
        {
            string fileName = parentUC.CurrentSaveFileName;
            // A report that already has a file name is written straight back to it unless saveAs
            // is set; otherwise the user picks a file first.
            if (saveAs || string.IsNullOrEmpty(fileName))
            {
                using (SaveFileDialog dialog = new SaveFileDialog())
                {
                    Preferences preferences = Preferences.Instance;
                    dialog.Filter = Constants.SaveFileDialogFilter;
                    // Preselects the filter matching the extension stored at the last save; any
                    // stored value other than the XML extension selects the STW filter.
                    dialog.FilterIndex = RegHelper.GetLastSaveExtension() == Constants.FileExtensionXML ? Constants.SaveFileDialogFilterIndexXML : Constants.SaveFileDialogFilterIndexSTW;
                    // The default save folder from preferences is used when enabled; otherwise the
                    // folder of the last save.
                    dialog.InitialDirectory = preferences.UseDefaultSaveLocation ? preferences.DefaultSaveLocation : RegHelper.GetLastSavePath();
                    dialog.FileName = parentUC.GetDefaultFileName();
                    if (dialog.ShowDialog(this) != DialogResult.OK)
                    {
                        // This false passes back through AskToSave and stops New, Open or closing.
                        return false;
                    }
                    fileName = dialog.FileName;
                    // The folder and filter are stored before writing, so they are remembered even
                    // if SaveAsXML then fails.
                    RegHelper.SetLastSavePath(Path.GetDirectoryName(fileName));
                    RegHelper.SetLastSaveExtension(dialog.FilterIndex == Constants.SaveFileDialogFilterIndexXML ? Constants.FileExtensionXML : Constants.FileExtensionSTW);
                }
            }
            // The report is written with SaveAsXML whichever filter was picked; only a successful
            // write records the file name and updates the title.
            if (!parentUC.SaveAsXML(fileName))
            {
                return false;
            }
            parentUC.CurrentSaveFileName = fileName;
            UpdateTitle();
            return true;
        }

        /// <summary>
        /// Exports a PDF copy without touching CurrentSaveFileName or the title; the export file
        /// name and the last export folder are stored only after SaveAsPDF succeeds.
        /// </summary>
        private void CreatePDF(object sender, EventArgs e)
        {
            using (SaveFileDialog dialog = new SaveFileDialog())
            {
                Preferences preferences = Preferences.Instance;
                dialog.Filter = Constants.ExportFileDialogFilter;
                dialog.DefaultExt = Constants.FileExtensionPDF;
                dialog.InitialDirectory = preferences.UseDefaultExportLocation ? preferences.DefaultExportLocation : RegHelper.GetLastExportPath();
                dialog.FileName = parentUC.GetDefaultFileName();
                if (dialog.ShowDialog(this) == DialogResult.OK && parentUC.SaveAsPDF(dialog.FileName))
                {
                    parentUC.CurrentExportFileName = dialog.FileName;
                    RegHelper.SetLastExportPath(Path.GetDirectoryName(dialog.FileName));
                }
            }
        }

        /// <summary>
        /// Prints the report through its HTML view (ServiceReport.xsl) in a browser control; the
        /// HTML file is written to the Temp folder.
        /// </summary>
        internal bool Print(bool preview)
        {
            string htmlFile = RegHelper.GetTemporaryPrintHTMLFile();
            // If the HTML cannot be generated, nothing is loaded and false is returned, so no
            // print or preview dialog appears.
            if (!parentUC.GenerateHTMLForPrinting(htmlFile))
            {
                return false;
            }
            // Set before Navigate so the completion handler sees this call's mode; a second Print
            // before the page finishes loading replaces it.
            printPreview = preview;
            printBrowser.Navigate(htmlFile);
            return true;
        }

        /// <summary>
        /// Runs once the browser has loaded the HTML, so printing starts only with a complete
        /// document.
        /// </summary>
        private void printBrowser_DocumentCompleted(object sender, WebBrowserDocumentCompletedEventArgs e)
        {
            if (printPreview)
            {
                printBrowser.ShowPrintPreviewDialog();
            }
            else
            {
                printBrowser.Print();
            }
        }

        /// <summary>
        /// Modal; on OK the dialog itself saves the preferences and refreshes parentUC, so its
        /// result is not checked here.
        /// </summary>
        internal void ShowPreferences(object sender, EventArgs e)
        {
            using (frmPreferences dialog = new frmPreferences(parentUC))
            {
                dialog.ShowDialog(this);
            }
        }

        private void SearchReports(object sender, EventArgs e)
        {
            // Beside RptServer.exe in the Executables folder; the path is built with the system's
            // separator, as Mono takes the started program's folder from it.
            Process.Start(Path.Combine(Application.StartupPath, "ServiceReportSearch.exe"));
        }

        private void ShowHelpContents(object sender, EventArgs e)
        {
            // An empty path from RegHelper means there is no help file, and the command then does
            // nothing.
            string helpFile = RegHelper.GetHelpFilePath();
            if (helpFile.Length > 0)
            {
                Help.ShowHelp(this, helpFile);
            }
        }

        private void ShowHelpDesk(object sender, EventArgs e)
        {
            // The help desk details are assembled from resource strings into one plain message
            // box, with each entry on its own line.
            MessageBox.Show(R.srsrv_frmHelpDesk_labelTitle + Environment.NewLine + R.srsrv_frmHelpDesk_label1EmailInfo1 + Environment.NewLine
                + R.srsrv_frmHelpDesk_labelHours + " " + R.srsrv_frmHelpDesk_labelHoursInfo1 + Environment.NewLine + R.srsrv_frmHelpDesk_labelHoursInfo2 + Environment.NewLine
                + R.srsrv_frmHelpDesk_labelVoice + " " + R.srsrv_frmHelpDesk_labelVoiceInfo + Environment.NewLine
                + R.srsrv_frmHelpDesk_labelFax + " " + R.srsrv_frmHelpDesk_labelFaxInfo + Environment.NewLine
                + R.srsrv_frmHelpDesk_label1EmailInfo2, R.srsrv_frmHelpDesk_WindowTitle);
        }

        private void ShowAbout(object sender, EventArgs e)
        {
            MessageBox.Show(R.srsrv_frmAbout_labelVersion + " " + Helper.GenerateDisplayVersion() + Environment.NewLine
                + R.srsrv_frmAbout_labelBuild + " " + Helper.GenerateDisplayBuildNumber() + Environment.NewLine
                + R.srsrv_frmAbout_labelCopyright, R.srsrv_frmAbout_WindowTitle);
        }

        /// <summary>
        /// Mono validates every control of the window when it closes, which writes each section's
        /// unchanged values back and marks the report changed. As on Windows, only the edit pending
        /// in the focused control is taken, by the report itself when asked whether it changed.
        /// </summary>
        public override bool ValidateChildren()
        {
            // Because nothing is validated here, closing alone does not mark the report changed,
            // and AskToSave depends only on parentUC.IsDirty.
            return true;
        }

        private void frmMain_FormClosing(object sender, FormClosingEventArgs e)
        {
            // Cancelling the save prompt or the save dialog sets e.Cancel and keeps the window
            // open; otherwise the editor is told the server is closing.
            if (!AskToSave())
            {
                e.Cancel = true;
                return;
            }
            parentUC.ServerClosing();
        }
    }
}
