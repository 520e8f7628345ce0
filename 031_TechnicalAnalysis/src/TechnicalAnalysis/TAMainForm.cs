#region

using System;
using System.Windows.Forms;
using System.Reflection;
using System.IO;
using Bellatec.TA.BusinessLayer;
using System.Drawing;

#endregion

namespace TechnicalAnalysis
{
    /// <summary>
    /// This will act as the container for the Technical Analysis (TA) form.  This form will be the main form for the
    /// Technical Analysis (TA) application.  It will contain the majority of the user interface controls that will define 
    /// the navigation and the logic of the application.
    /// </summary>
    public class TAMainForm : System.Windows.Forms.Form
    {
        #region Windows Form Designer generated code

        private System.ComponentModel.IContainer components;

        /// <summary>
        /// This control holds the loaded inspection. File, search, report and service report
        /// actions on this form are all delegated to it.
        /// </summary>
        private TAHeaderInformation taHeaderInformation1;
        private System.Windows.Forms.MenuStrip menuStrip1;
        private System.Windows.Forms.ToolStripMenuItem mnuFile;
        private System.Windows.Forms.ToolStripMenuItem mnuAddToServiceReport;
        private System.Windows.Forms.ToolStripMenuItem mnuExit;
        private System.Windows.Forms.ToolStrip toolStrip1;
        private System.Windows.Forms.StatusStrip statusStrip1;
        private System.Windows.Forms.ToolStripMenuItem mnuOpen;
        private System.Windows.Forms.ToolStripMenuItem mnuSave;
        private System.Windows.Forms.ToolStripMenuItem mnuSaveAs;
        private System.Windows.Forms.ToolStripMenuItem mnuSaveAsTemplate;
        private System.Windows.Forms.ToolStripMenuItem mnuSearch;
        private System.Windows.Forms.ToolStripMenuItem viewToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem mnuPreferences;
        private System.Windows.Forms.ToolStripMenuItem reportsToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem helpToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem mnuTA1;
        private System.Windows.Forms.ToolStripMenuItem mnuTA1_SystemStatusSummary;
        private System.Windows.Forms.ToolStripMenuItem mnuTA1_DetailedInspection;
        private System.Windows.Forms.ToolStripMenuItem mnuTA1_DetailedInspectionWithoutSC;
        private System.Windows.Forms.ToolStripMenuItem mnuTA1_BlankPaperInspection;
        private System.Windows.Forms.ToolStripMenuItem mnuTA1_ActionRepairSummary;
        private System.Windows.Forms.ToolStripMenuItem mnuTA1_ActionRepairSummaryWithoutSC;
        private System.Windows.Forms.ToolStripMenuItem mnuTA2;
        private System.Windows.Forms.ToolStripMenuItem mnuTA2_SystemStatusSummary;
        private System.Windows.Forms.ToolStripMenuItem mnuTA2_DetailedInspection;
        private System.Windows.Forms.ToolStripMenuItem mnuTA2_DetailedInspectionWithoutSC;
        private System.Windows.Forms.ToolStripMenuItem mnuTA2_BlankPaperInspection;
        private System.Windows.Forms.ToolStripMenuItem mnuTA2_ActionRepairSummary;
        private System.Windows.Forms.ToolStripMenuItem mnuTA2_ActionRepairSummaryWithoutSC;
        private System.Windows.Forms.ToolStripMenuItem mnuDaily;
        private System.Windows.Forms.ToolStripMenuItem mnuDaily_DetailedInspection;
        private System.Windows.Forms.ToolStripMenuItem mnuDaily_DetailedInspectionWithoutSC;
        private System.Windows.Forms.ToolStripMenuItem mnuDaily_BlankPaperInspection;
        private System.Windows.Forms.ToolStripMenuItem mnuDaily_ActionRepairSummary;
        private System.Windows.Forms.ToolStripMenuItem mnuDaily_ActionRepairSummaryWithoutSC;
        private System.Windows.Forms.ToolStripMenuItem mnuPM;
        private System.Windows.Forms.ToolStripMenuItem mnuPM_DetailedInspection;
        private System.Windows.Forms.ToolStripMenuItem mnuPM_DetailedInspectionWithoutSC;
        private System.Windows.Forms.ToolStripMenuItem mnuPM_BlankPaperInspection;
        private System.Windows.Forms.ToolStripMenuItem mnuPM_ActionRepairSummary;
        private System.Windows.Forms.ToolStripMenuItem mnuPM_ActionRepairSummaryWithoutSC;
        private System.Windows.Forms.ToolStripMenuItem mnuHelpContents;
        private System.Windows.Forms.ToolStripMenuItem mnuReleaseNotes;
        private System.Windows.Forms.ToolStripMenuItem mnuHelpDesk;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator1;
        private System.Windows.Forms.ToolStripMenuItem mnuAboutTA;
        private System.Windows.Forms.ToolStripButton tbOpen;
        private System.Windows.Forms.ToolStripButton tbSave;
        private System.Windows.Forms.ToolStripButton tbSearch;
        private System.Windows.Forms.ToolStripButton tbAddToSR;
        private System.Windows.Forms.ToolStripButton tbHelp;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator4;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator3;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator2;

        /// <summary>
        /// Clean up any resources being used
        /// </summary>
        /// <remarks>
        /// The system calls this function when the main form is destroyed.
        /// </remarks>
        protected override void Dispose(bool disposing)
        {
            // The components container is disposed only on an explicit Dispose, not from the
            // finalizer.
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }

            // The base call must always run so the form releases its window handle and child
            // controls.
            base.Dispose(disposing);
        }

        /// <summary>
        /// Required method for Windows Form Designer support - do NO modify the contents of this method
        /// otherwise form modifications that are made by the designer may be lost.
        /// </summary>
        /// <remarks>
        /// This function will perform initialization processing that will setup the objects required for
        /// the TAMainForm object operation.
        /// </remarks>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(TAMainForm));
            this.menuStrip1 = new System.Windows.Forms.MenuStrip();
            this.mnuFile = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuOpen = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator4 = new System.Windows.Forms.ToolStripSeparator();
            this.mnuSave = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuSaveAs = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuSaveAsTemplate = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator3 = new System.Windows.Forms.ToolStripSeparator();
            this.mnuSearch = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuAddToServiceReport = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator2 = new System.Windows.Forms.ToolStripSeparator();
            this.mnuExit = new System.Windows.Forms.ToolStripMenuItem();
            this.viewToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuPreferences = new System.Windows.Forms.ToolStripMenuItem();
            this.reportsToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuTA1 = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuTA1_SystemStatusSummary = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuTA1_DetailedInspection = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuTA1_DetailedInspectionWithoutSC = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuTA1_BlankPaperInspection = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuTA1_ActionRepairSummary = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuTA1_ActionRepairSummaryWithoutSC = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuTA2 = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuTA2_SystemStatusSummary = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuTA2_DetailedInspection = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuTA2_DetailedInspectionWithoutSC = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuTA2_BlankPaperInspection = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuTA2_ActionRepairSummary = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuTA2_ActionRepairSummaryWithoutSC = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuDaily = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuDaily_DetailedInspection = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuDaily_DetailedInspectionWithoutSC = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuDaily_BlankPaperInspection = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuDaily_ActionRepairSummary = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuDaily_ActionRepairSummaryWithoutSC = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuPM = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuPM_DetailedInspection = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuPM_DetailedInspectionWithoutSC = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuPM_BlankPaperInspection = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuPM_ActionRepairSummary = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuPM_ActionRepairSummaryWithoutSC = new System.Windows.Forms.ToolStripMenuItem();
            this.helpToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuHelpContents = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuReleaseNotes = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuHelpDesk = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.mnuAboutTA = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStrip1 = new System.Windows.Forms.ToolStrip();
            this.tbOpen = new System.Windows.Forms.ToolStripButton();
            this.tbSave = new System.Windows.Forms.ToolStripButton();
            this.tbSearch = new System.Windows.Forms.ToolStripButton();
            this.tbAddToSR = new System.Windows.Forms.ToolStripButton();
            this.tbHelp = new System.Windows.Forms.ToolStripButton();
            this.statusStrip1 = new System.Windows.Forms.StatusStrip();
            this.taHeaderInformation1 = new TAHeaderInformation();
            this.menuStrip1.SuspendLayout();
            this.toolStrip1.SuspendLayout();
            this.SuspendLayout();
            // 
            // menuStrip1
            // 
            this.menuStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mnuFile,
            this.viewToolStripMenuItem,
            this.reportsToolStripMenuItem,
            this.helpToolStripMenuItem});
            this.menuStrip1.Location = new System.Drawing.Point(0, 0);
            this.menuStrip1.Name = "menuStrip1";
            this.menuStrip1.Size = new System.Drawing.Size(1016, 24);
            this.menuStrip1.TabIndex = 0;
            this.menuStrip1.Text = "menuStrip1";
            // 
            // mnuFile
            // 
            this.mnuFile.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mnuOpen,
            this.toolStripSeparator4,
            this.mnuSave,
            this.mnuSaveAs,
            this.mnuSaveAsTemplate,
            this.toolStripSeparator3,
            this.mnuSearch,
            this.mnuAddToServiceReport,
            this.toolStripSeparator2,
            this.mnuExit});
            this.mnuFile.Name = "mnuFile";
            this.mnuFile.Size = new System.Drawing.Size(35, 20);
            this.mnuFile.Text = "File";
            // 
            // mnuOpen
            // 
            this.mnuOpen.Name = "mnuOpen";
            this.mnuOpen.Size = new System.Drawing.Size(186, 22);
            this.mnuOpen.Text = "Open...";
            this.mnuOpen.Click += new System.EventHandler(this.mnuOpen_Click);
            // 
            // toolStripSeparator4
            // 
            this.toolStripSeparator4.Name = "toolStripSeparator4";
            this.toolStripSeparator4.Size = new System.Drawing.Size(183, 6);
            // 
            // mnuSave
            // 
            this.mnuSave.Name = "mnuSave";
            this.mnuSave.Size = new System.Drawing.Size(186, 22);
            this.mnuSave.Text = "Save";
            this.mnuSave.Click += new System.EventHandler(this.mnuSave_Click);
            // 
            // mnuSaveAs
            // 
            this.mnuSaveAs.Name = "mnuSaveAs";
            this.mnuSaveAs.Size = new System.Drawing.Size(186, 22);
            this.mnuSaveAs.Text = "Save As...";
            this.mnuSaveAs.Click += new System.EventHandler(this.mnuSaveAs_Click);
            // 
            // mnuSaveAsTemplate
            // 
            this.mnuSaveAsTemplate.Name = "mnuSaveAsTemplate";
            this.mnuSaveAsTemplate.Size = new System.Drawing.Size(186, 22);
            this.mnuSaveAsTemplate.Text = "Save As Template...";
            this.mnuSaveAsTemplate.Click += new System.EventHandler(this.mnuSaveAsTemplate_Click);
            // 
            // toolStripSeparator3
            // 
            this.toolStripSeparator3.Name = "toolStripSeparator3";
            this.toolStripSeparator3.Size = new System.Drawing.Size(183, 6);
            // 
            // mnuSearch
            // 
            this.mnuSearch.Name = "mnuSearch";
            this.mnuSearch.Size = new System.Drawing.Size(186, 22);
            this.mnuSearch.Text = "Search...";
            this.mnuSearch.Click += new System.EventHandler(this.mnuSearch_Click);
            // 
            // mnuAddToServiceReport
            // 
            this.mnuAddToServiceReport.Name = "mnuAddToServiceReport";
            this.mnuAddToServiceReport.Size = new System.Drawing.Size(186, 22);
            this.mnuAddToServiceReport.Text = "Add To Service Report";
            this.mnuAddToServiceReport.Click += new System.EventHandler(this.mnuAddToServiceReport_Click);
            // 
            // toolStripSeparator2
            // 
            this.toolStripSeparator2.Name = "toolStripSeparator2";
            this.toolStripSeparator2.Size = new System.Drawing.Size(183, 6);
            // 
            // mnuExit
            // 
            this.mnuExit.Name = "mnuExit";
            this.mnuExit.Size = new System.Drawing.Size(186, 22);
            this.mnuExit.Text = "Exit";
            this.mnuExit.Click += new System.EventHandler(this.mnuExit_Click);
            // 
            // viewToolStripMenuItem
            // 
            this.viewToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mnuPreferences});
            this.viewToolStripMenuItem.Name = "viewToolStripMenuItem";
            this.viewToolStripMenuItem.Size = new System.Drawing.Size(42, 20);
            this.viewToolStripMenuItem.Text = "View";
            // 
            // mnuPreferences
            // 
            this.mnuPreferences.Name = "mnuPreferences";
            this.mnuPreferences.Size = new System.Drawing.Size(143, 22);
            this.mnuPreferences.Text = "Preferences...";
            this.mnuPreferences.Click += new System.EventHandler(this.mnuPreferences_Click);
            // 
            // reportsToolStripMenuItem
            // 
            this.reportsToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mnuTA1,
            this.mnuTA2,
            this.mnuDaily,
            this.mnuPM});
            this.reportsToolStripMenuItem.Name = "reportsToolStripMenuItem";
            this.reportsToolStripMenuItem.Size = new System.Drawing.Size(56, 20);
            this.reportsToolStripMenuItem.Text = "Reports";
            // 
            // mnuTA1
            // 
            this.mnuTA1.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mnuTA1_SystemStatusSummary,
            this.mnuTA1_DetailedInspection,
            this.mnuTA1_DetailedInspectionWithoutSC,
            this.mnuTA1_BlankPaperInspection,
            this.mnuTA1_ActionRepairSummary,
            this.mnuTA1_ActionRepairSummaryWithoutSC});
            this.mnuTA1.Name = "mnuTA1";
            this.mnuTA1.Size = new System.Drawing.Size(181, 22);
            this.mnuTA1.Text = "TA1";
            // 
            // mnuTA1_SystemStatusSummary
            // 
            this.mnuTA1_SystemStatusSummary.Name = "mnuTA1_SystemStatusSummary";
            this.mnuTA1_SystemStatusSummary.Size = new System.Drawing.Size(267, 22);
            this.mnuTA1_SystemStatusSummary.Text = "System Status Summary";
            this.mnuTA1_SystemStatusSummary.Click += new System.EventHandler(this.mnuTA1_SystemStatusSummary_Click);
            // 
            // mnuTA1_DetailedInspection
            // 
            this.mnuTA1_DetailedInspection.Name = "mnuTA1_DetailedInspection";
            this.mnuTA1_DetailedInspection.Size = new System.Drawing.Size(267, 22);
            this.mnuTA1_DetailedInspection.Text = "Detailed Inspection";
            this.mnuTA1_DetailedInspection.Click += new System.EventHandler(this.mnuTA1_DetailedInspection_Click);
            // 
            // mnuTA1_DetailedInspectionWithoutSC
            // 
            this.mnuTA1_DetailedInspectionWithoutSC.Name = "mnuTA1_DetailedInspectionWithoutSC";
            this.mnuTA1_DetailedInspectionWithoutSC.Size = new System.Drawing.Size(267, 22);
            this.mnuTA1_DetailedInspectionWithoutSC.Text = "Detailed Inspection without S/C";
            this.mnuTA1_DetailedInspectionWithoutSC.Click += new System.EventHandler(this.mnuTA1_DetailedInspectionWithoutSC_Click);
            // 
            // mnuTA1_BlankPaperInspection
            // 
            this.mnuTA1_BlankPaperInspection.Name = "mnuTA1_BlankPaperInspection";
            this.mnuTA1_BlankPaperInspection.Size = new System.Drawing.Size(267, 22);
            this.mnuTA1_BlankPaperInspection.Text = "Blank Paper Inspection";
            this.mnuTA1_BlankPaperInspection.Click += new System.EventHandler(this.mnuTA1_BlankPaperInspection_Click);
            // 
            // mnuTA1_ActionRepairSummary
            // 
            this.mnuTA1_ActionRepairSummary.Name = "mnuTA1_ActionRepairSummary";
            this.mnuTA1_ActionRepairSummary.Size = new System.Drawing.Size(267, 22);
            this.mnuTA1_ActionRepairSummary.Text = "Action and Repair Summary";
            this.mnuTA1_ActionRepairSummary.Click += new System.EventHandler(this.mnuTA1_ActionRepairSummary_Click);
            // 
            // mnuTA1_ActionRepairSummaryWithoutSC
            // 
            this.mnuTA1_ActionRepairSummaryWithoutSC.Name = "mnuTA1_ActionRepairSummaryWithoutSC";
            this.mnuTA1_ActionRepairSummaryWithoutSC.Size = new System.Drawing.Size(267, 22);
            this.mnuTA1_ActionRepairSummaryWithoutSC.Text = "Action and Repair Summary without S/C";
            this.mnuTA1_ActionRepairSummaryWithoutSC.Click += new System.EventHandler(this.mnuTA1_ActionRepairSummaryWithoutSC_Click);
            // 
            // mnuTA2
            // 
            this.mnuTA2.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mnuTA2_SystemStatusSummary,
            this.mnuTA2_DetailedInspection,
            this.mnuTA2_DetailedInspectionWithoutSC,
            this.mnuTA2_BlankPaperInspection,
            this.mnuTA2_ActionRepairSummary,
            this.mnuTA2_ActionRepairSummaryWithoutSC});
            this.mnuTA2.Name = "mnuTA2";
            this.mnuTA2.Size = new System.Drawing.Size(181, 22);
            this.mnuTA2.Text = "TA2";
            // 
            // mnuTA2_SystemStatusSummary
            // 
            this.mnuTA2_SystemStatusSummary.Name = "mnuTA2_SystemStatusSummary";
            this.mnuTA2_SystemStatusSummary.Size = new System.Drawing.Size(267, 22);
            this.mnuTA2_SystemStatusSummary.Text = "System Status Summary";
            this.mnuTA2_SystemStatusSummary.Click += new System.EventHandler(this.mnuTA2_SystemStatusSummary_Click);
            // 
            // mnuTA2_DetailedInspection
            // 
            this.mnuTA2_DetailedInspection.Name = "mnuTA2_DetailedInspection";
            this.mnuTA2_DetailedInspection.Size = new System.Drawing.Size(267, 22);
            this.mnuTA2_DetailedInspection.Text = "Detailed Inspection";
            this.mnuTA2_DetailedInspection.Click += new System.EventHandler(this.mnuTA2_DetailedInspection_Click);
            // 
            // mnuTA2_DetailedInspectionWithoutSC
            // 
            this.mnuTA2_DetailedInspectionWithoutSC.Name = "mnuTA2_DetailedInspectionWithoutSC";
            this.mnuTA2_DetailedInspectionWithoutSC.Size = new System.Drawing.Size(267, 22);
            this.mnuTA2_DetailedInspectionWithoutSC.Text = "Detailed Inspection without S/C";
            this.mnuTA2_DetailedInspectionWithoutSC.Click += new System.EventHandler(this.mnuTA2_DetailedInspectionWithoutSC_Click);
            // 
            // mnuTA2_BlankPaperInspection
            // 
            this.mnuTA2_BlankPaperInspection.Name = "mnuTA2_BlankPaperInspection";
            this.mnuTA2_BlankPaperInspection.Size = new System.Drawing.Size(267, 22);
            this.mnuTA2_BlankPaperInspection.Text = "Blank Paper Inspection";
            this.mnuTA2_BlankPaperInspection.Click += new System.EventHandler(this.mnuTA2_BlankPaperInspection_Click);
            // 
            // mnuTA2_ActionRepairSummary
            // 
            this.mnuTA2_ActionRepairSummary.Name = "mnuTA2_ActionRepairSummary";
            this.mnuTA2_ActionRepairSummary.Size = new System.Drawing.Size(267, 22);
            this.mnuTA2_ActionRepairSummary.Text = "Action and Repair Summary";
            this.mnuTA2_ActionRepairSummary.Click += new System.EventHandler(this.mnuTA2_ActionRepairSummary_Click);
            // 
            // mnuTA2_ActionRepairSummaryWithoutSC
            // 
            this.mnuTA2_ActionRepairSummaryWithoutSC.Name = "mnuTA2_ActionRepairSummaryWithoutSC";
            this.mnuTA2_ActionRepairSummaryWithoutSC.Size = new System.Drawing.Size(267, 22);
            this.mnuTA2_ActionRepairSummaryWithoutSC.Text = "Action and Repair Summary without S/C";
            this.mnuTA2_ActionRepairSummaryWithoutSC.Click += new System.EventHandler(this.mnuTA2_ActionRepairSummaryWithoutSC_Click);
            // 
            // mnuDaily
            // 
            this.mnuDaily.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mnuDaily_DetailedInspection,
            this.mnuDaily_DetailedInspectionWithoutSC,
            this.mnuDaily_BlankPaperInspection,
            this.mnuDaily_ActionRepairSummary,
            this.mnuDaily_ActionRepairSummaryWithoutSC});
            this.mnuDaily.Name = "mnuDaily";
            this.mnuDaily.Size = new System.Drawing.Size(181, 22);
            this.mnuDaily.Text = "Daily Inspections";
            // 
            // mnuDaily_DetailedInspection
            // 
            this.mnuDaily_DetailedInspection.Name = "mnuDaily_DetailedInspection";
            this.mnuDaily_DetailedInspection.Size = new System.Drawing.Size(267, 22);
            this.mnuDaily_DetailedInspection.Text = "Detailed Inspection";
            this.mnuDaily_DetailedInspection.Click += new System.EventHandler(this.mnuDaily_DetailedInspection_Click);
            // 
            // mnuDaily_DetailedInspectionWithoutSC
            // 
            this.mnuDaily_DetailedInspectionWithoutSC.Name = "mnuDaily_DetailedInspectionWithoutSC";
            this.mnuDaily_DetailedInspectionWithoutSC.Size = new System.Drawing.Size(267, 22);
            this.mnuDaily_DetailedInspectionWithoutSC.Text = "Detailed Inspection without S/C";
            this.mnuDaily_DetailedInspectionWithoutSC.Click += new System.EventHandler(this.mnuDaily_DetailedInspectionWithoutSC_Click);
            // 
            // mnuDaily_BlankPaperInspection
            // 
            this.mnuDaily_BlankPaperInspection.Name = "mnuDaily_BlankPaperInspection";
            this.mnuDaily_BlankPaperInspection.Size = new System.Drawing.Size(267, 22);
            this.mnuDaily_BlankPaperInspection.Text = "Blank Paper Inspection";
            this.mnuDaily_BlankPaperInspection.Click += new System.EventHandler(this.mnuDaily_BlankPaperInspection_Click);
            // 
            // mnuDaily_ActionRepairSummary
            // 
            this.mnuDaily_ActionRepairSummary.Name = "mnuDaily_ActionRepairSummary";
            this.mnuDaily_ActionRepairSummary.Size = new System.Drawing.Size(267, 22);
            this.mnuDaily_ActionRepairSummary.Text = "Action and Repair Summary";
            this.mnuDaily_ActionRepairSummary.Click += new System.EventHandler(this.mnuDaily_ActionRepairSummary_Click);
            // 
            // mnuDaily_ActionRepairSummaryWithoutSC
            // 
            this.mnuDaily_ActionRepairSummaryWithoutSC.Name = "mnuDaily_ActionRepairSummaryWithoutSC";
            this.mnuDaily_ActionRepairSummaryWithoutSC.Size = new System.Drawing.Size(267, 22);
            this.mnuDaily_ActionRepairSummaryWithoutSC.Text = "Action and Repair Summary without S/C";
            this.mnuDaily_ActionRepairSummaryWithoutSC.Click += new System.EventHandler(this.mnuDaily_ActionRepairSummaryWithoutSC_Click);
            // 
            // mnuPM
            // 
            this.mnuPM.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mnuPM_DetailedInspection,
            this.mnuPM_DetailedInspectionWithoutSC,
            this.mnuPM_BlankPaperInspection,
            this.mnuPM_ActionRepairSummary,
            this.mnuPM_ActionRepairSummaryWithoutSC});
            this.mnuPM.Name = "mnuPM";
            this.mnuPM.Size = new System.Drawing.Size(181, 22);
            this.mnuPM.Text = "Planned Maintenance";
            // 
            // mnuPM_DetailedInspection
            // 
            this.mnuPM_DetailedInspection.Name = "mnuPM_DetailedInspection";
            this.mnuPM_DetailedInspection.Size = new System.Drawing.Size(267, 22);
            this.mnuPM_DetailedInspection.Text = "Detailed Inspection";
            this.mnuPM_DetailedInspection.Click += new System.EventHandler(this.mnuPM_DetailedInspection_Click);
            // 
            // mnuPM_DetailedInspectionWithoutSC
            // 
            this.mnuPM_DetailedInspectionWithoutSC.Name = "mnuPM_DetailedInspectionWithoutSC";
            this.mnuPM_DetailedInspectionWithoutSC.Size = new System.Drawing.Size(267, 22);
            this.mnuPM_DetailedInspectionWithoutSC.Text = "Detailed Inspection without S/C";
            this.mnuPM_DetailedInspectionWithoutSC.Click += new System.EventHandler(this.mnuPM_DetailedInspectionWithoutSC_Click);
            // 
            // mnuPM_BlankPaperInspection
            // 
            this.mnuPM_BlankPaperInspection.Name = "mnuPM_BlankPaperInspection";
            this.mnuPM_BlankPaperInspection.Size = new System.Drawing.Size(267, 22);
            this.mnuPM_BlankPaperInspection.Text = "Blank Paper Inspection";
            this.mnuPM_BlankPaperInspection.Click += new System.EventHandler(this.mnuPM_BlankPaperInspection_Click);
            // 
            // mnuPM_ActionRepairSummary
            // 
            this.mnuPM_ActionRepairSummary.Name = "mnuPM_ActionRepairSummary";
            this.mnuPM_ActionRepairSummary.Size = new System.Drawing.Size(267, 22);
            this.mnuPM_ActionRepairSummary.Text = "Action and Repair Summary";
            this.mnuPM_ActionRepairSummary.Click += new System.EventHandler(this.mnuPM_ActionRepairSummary_Click);
            // 
            // mnuPM_ActionRepairSummaryWithoutSC
            // 
            this.mnuPM_ActionRepairSummaryWithoutSC.Name = "mnuPM_ActionRepairSummaryWithoutSC";
            this.mnuPM_ActionRepairSummaryWithoutSC.Size = new System.Drawing.Size(267, 22);
            this.mnuPM_ActionRepairSummaryWithoutSC.Text = "Action and Repair Summary without S/C";
            this.mnuPM_ActionRepairSummaryWithoutSC.Click += new System.EventHandler(this.mnuPM_ActionRepairSummaryWithoutSC_Click);
            // 
            // helpToolStripMenuItem
            // 
            this.helpToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mnuHelpContents,
            this.mnuReleaseNotes,
            this.mnuHelpDesk,
            this.toolStripSeparator1,
            this.mnuAboutTA});
            this.helpToolStripMenuItem.Name = "helpToolStripMenuItem";
            this.helpToolStripMenuItem.Size = new System.Drawing.Size(41, 20);
            this.helpToolStripMenuItem.Text = "Help";
            // 
            // mnuHelpContents
            // 
            this.mnuHelpContents.Name = "mnuHelpContents";
            this.mnuHelpContents.ShortcutKeys = System.Windows.Forms.Keys.F1;
            this.mnuHelpContents.Size = new System.Drawing.Size(152, 22);
            this.mnuHelpContents.Text = "Contents";
            this.mnuHelpContents.Click += new System.EventHandler(this.mnuHelpContents_Click);
            // 
            // mnuReleaseNotes
            // 
            this.mnuReleaseNotes.Name = "mnuReleaseNotes";
            this.mnuReleaseNotes.Size = new System.Drawing.Size(152, 22);
            this.mnuReleaseNotes.Text = "Release Notes";
            this.mnuReleaseNotes.Click += new System.EventHandler(this.mnuReleaseNotes_Click);
            // 
            // mnuHelpDesk
            // 
            this.mnuHelpDesk.Name = "mnuHelpDesk";
            this.mnuHelpDesk.Size = new System.Drawing.Size(152, 22);
            this.mnuHelpDesk.Text = "Help Desk";
            this.mnuHelpDesk.Click += new System.EventHandler(this.mnuHelpDesk_Click);
            // 
            // toolStripSeparator1
            // 
            this.toolStripSeparator1.Name = "toolStripSeparator1";
            this.toolStripSeparator1.Size = new System.Drawing.Size(149, 6);
            // 
            // mnuAboutTA
            // 
            this.mnuAboutTA.Name = "mnuAboutTA";
            this.mnuAboutTA.Size = new System.Drawing.Size(152, 22);
            this.mnuAboutTA.Text = "About TA";
            this.mnuAboutTA.Click += new System.EventHandler(this.mnuAboutTA_Click);
            // 
            // toolStrip1
            // 
            this.toolStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tbOpen,
            this.tbSave,
            this.tbSearch,
            this.tbAddToSR,
            this.tbHelp});
            this.toolStrip1.Location = new System.Drawing.Point(0, 24);
            this.toolStrip1.Name = "toolStrip1";
            this.toolStrip1.Size = new System.Drawing.Size(1016, 25);
            this.toolStrip1.TabIndex = 1;
            this.toolStrip1.Text = "toolStrip1";
            // 
            // tbOpen
            // 
            this.tbOpen.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.tbOpen.Image = global::TA.Properties.Resources.open;
            this.tbOpen.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tbOpen.Name = "tbOpen";
            this.tbOpen.Size = new System.Drawing.Size(23, 22);
            this.tbOpen.Text = "toolStripButton1";
            this.tbOpen.Click += new System.EventHandler(this.tbOpen_Click);
            // 
            // tbSave
            // 
            this.tbSave.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.tbSave.Image = global::TA.Properties.Resources.save;
            this.tbSave.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tbSave.Name = "tbSave";
            this.tbSave.Size = new System.Drawing.Size(23, 22);
            this.tbSave.Text = "toolStripButton2";
            this.tbSave.Click += new System.EventHandler(this.tbSave_Click);
            // 
            // tbSearch
            // 
            this.tbSearch.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.tbSearch.Image = global::TA.Properties.Resources.Search;
            this.tbSearch.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tbSearch.Name = "tbSearch";
            this.tbSearch.Size = new System.Drawing.Size(23, 22);
            this.tbSearch.Text = "toolStripButton3";
            this.tbSearch.Click += new System.EventHandler(this.tbSearch_Click);
            // 
            // tbAddToSR
            // 
            this.tbAddToSR.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.tbAddToSR.Image = global::TA.Properties.Resources.addtoSR;
            this.tbAddToSR.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tbAddToSR.Name = "tbAddToSR";
            this.tbAddToSR.Size = new System.Drawing.Size(23, 22);
            this.tbAddToSR.Text = "toolStripButton4";
            this.tbAddToSR.Click += new System.EventHandler(this.tbAddToSR_Click);
            // 
            // tbHelp
            // 
            this.tbHelp.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.tbHelp.Image = ((System.Drawing.Image)(resources.GetObject("tbHelp.Image")));
            this.tbHelp.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tbHelp.Name = "tbHelp";
            this.tbHelp.Size = new System.Drawing.Size(23, 22);
            this.tbHelp.Text = "toolStripButton5";
            this.tbHelp.Click += new System.EventHandler(this.tbHelp_Click);
            // 
            // statusStrip1
            // 
            this.statusStrip1.Location = new System.Drawing.Point(0, 719);
            this.statusStrip1.Name = "statusStrip1";
            this.statusStrip1.Size = new System.Drawing.Size(1016, 22);
            this.statusStrip1.TabIndex = 2;
            this.statusStrip1.Text = "statusStrip1";
            // 
            // taHeaderInformation1
            // 
            this.taHeaderInformation1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.taHeaderInformation1.BackColor = System.Drawing.Color.White;
            this.taHeaderInformation1.Location = new System.Drawing.Point(0, 52);
            this.taHeaderInformation1.Name = "taHeaderInformation1";
            this.taHeaderInformation1.Size = new System.Drawing.Size(1016, 664);
            this.taHeaderInformation1.TabIndex = 3;
            // 
            // TAMainForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(1016, 741);
            this.Controls.Add(this.taHeaderInformation1);
            this.Controls.Add(this.statusStrip1);
            this.Controls.Add(this.toolStrip1);
            this.Controls.Add(this.menuStrip1);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MainMenuStrip = this.menuStrip1;
            this.MinimumSize = new System.Drawing.Size(760, 570);
            this.Name = "TAMainForm";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Technical Analysis";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.TAMainForm_FormClosing);
            this.Load += new System.EventHandler(this.TAMainForm_Load);
            this.menuStrip1.ResumeLayout(false);
            this.menuStrip1.PerformLayout();
            this.toolStrip1.ResumeLayout(false);
            this.toolStrip1.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion Windows Form Designer generated code

        #region Local variables

        /// <summary>
        /// These are created as field initializers, before the constructor body runs. This makes
        /// them available to CheckForSave and TAMainForm_Load.
        /// </summary>
        TALanguage oTALanguage = new TALanguage();
        TACommon oTACommon = new TACommon();

        #endregion Local variables

        #region Local methods

        /// <summary>
        /// This function performs the initialization of the user interface for the main form of the application.
        /// </summary>
        public TAMainForm(string[] args)
        {
            //
            // Try to initiate the system
            //

            try
            {
                //
                // Setup the user interface
                //

                InitializeComponent();
            }
            catch (Exception e)
            {
                //
                // Log the failure and notify the user that the application will not function
                //

                ExceptionWriter.WriteToLog(2001, 3005, MethodBase.GetCurrentMethod().Name, e.Message);
                // The user is told the application cannot run, and the form is disposed. The early
                // return then skips reading registry keys, the launch log entry, log retention and
                // opening a command-line file.
                MessageBox.Show(this, "Runtime files required for TA cannot be found.  These files must be in the same folder as the TA executable.", "TA", System.Windows.Forms.MessageBoxButtons.OK);
                Dispose();
                return;
            }

            // Registry keys are read before the launch log entry, log retention and any
            // command-line file. Moving it later would run those steps before the keys are loaded.
            oTACommon.ReadRegistryKeys();

            //
            // Log inital application startup
            //

            ExceptionWriter.WriteToLog(2001, 3005, MethodBase.GetCurrentMethod().Name, "TA Launched");

            //
            // Perform the log retention
            //

            TACommon.CheckLogRetention();

            //
            // Check to see if a file was placed on the command line and open it
            //

            if (args.Length > 0)
            {
                // Only the first argument is used, and any others are ignored. The file is loaded
                // here in the constructor, before TAMainForm_Load restores the window and applies
                // captions.
                taHeaderInformation1.PopulateDataFileOpen(args[0]);
            }
        }

        /// <summary>
        /// This function will handle the <see cref="Preferences"/> menu option which will show the user the
        /// different available options that are available to configure the application.
        /// </summary>
        private void mnuPreferences_Click(object sender, System.EventArgs e)
        {
            //
            // Log the request to show the User "Preferences" dialog to the user
            //

            ExceptionWriter.WriteToLog(2001, 3005, MethodBase.GetCurrentMethod().Name, "Launch Preferences");

            //
            // Load the user "Preferences" dialog
            //

            frmPreferences formPreferences = new frmPreferences();

            //
            // Show the "Preferences" dialog modally
            //

            formPreferences.ShowDialog();
        }

        /// <summary>
        /// This fucntion will handle the <see cref="mnuAddToServiceReport_Click"/> event.  This will export the
        /// inspection information loaded on the form so that it can be imported by the service report program.
        /// </summary>
        /// <param name="sender">
        /// This parameter indicates the sender of the event.  This will be an object that 
        /// represents the control or object that raised the event.
        /// </param>
        /// <param name="e">
        /// This paramater indicates the event arguements associated with the event.
        /// </param>
        /// <remarks>
        /// This form will be called by the .NET Framework whenever the "File -> Add To Service Report"
        /// menu item is selected.
        /// </remarks>
        private void mnuAddToServiceReport_Click(object sender, System.EventArgs e)
        {
            //
            // Log the request to export the data to the service report
            //

            ExceptionWriter.WriteToLog(2001, 3005, MethodBase.GetCurrentMethod().Name, "Send to Service Report");

            //
            // Export the data to the service report
            //

            taHeaderInformation1.LoadServiceReport();
        }

        /// <summary>
        /// This function will handle the <see cref="mnuAboutTA_Click"/> event.  This will show the "About TA"
        /// dialog box.  This dialog box will provide version information as well as various legal information
        /// about the TA program.
        /// </summary>
        /// <param name="sender">
        /// This parameter indicates the sender of the event.  This will be an object that 
        /// represents the control or object that raised the event.
        /// </param>
        /// <param name="e">
        /// This paramater indicates the event arguements associated with the event.
        /// </param>
        /// <remarks>
        /// This form will be called by the .NET Framework whenever the "Help -> About TA" menu
        /// item is selected.  THe code will simply instantiate the form and display it modally.
        /// </remarks>
        private void mnuAboutTA_Click(object sender, System.EventArgs e)
        {
            //
            // Wrap everything up in a single try block to catch and log any failures that
            // might occur
            //

            try
            {
                //
                // Instantiate the dialog
                //

                frmAboutTA formAboutTA = new frmAboutTA();

                //
                // Diaply the "About TA" dialog modallly
                //

                formAboutTA.ShowDialog();
            }
            catch (Exception execpt)
            {
                //
                // Log the failure
                //

                ExceptionWriter.WriteToLog(2001, 3005, MethodBase.GetCurrentMethod().Name, execpt.Message);
            }
        }

        /// <summary>
        /// This function will handle the <see cref="mnuHelpContents_Click"/> event.  This will show the
        /// help file that is available for the TA applicaiton.
        /// </summary>
        /// <param name="sender">
        /// This parameter indicates the sender of the event.  This will be an object that 
        /// represents the control or object that raised the event.
        /// </param>
        /// <param name="e">
        /// This paramater indicates the event arguements associated with the event.
        /// </param>
        /// <remarks>
        /// This form will be called by the .NET Framework whenever the "Help -> Contents"
        /// menu item is selected.
        /// </remarks>
        private void mnuHelpContents_Click(object sender, System.EventArgs e)
        {
            //
            // Log the request to open the help file
            //

            ExceptionWriter.WriteToLog(2001, 3005, MethodBase.GetCurrentMethod().Name, "Display Help");

            // This is the same call as the toolbar Help button.
            TACommon.DisplayHelp(-1);
        }

        /// <summary>
        /// This function will handle the <see cref="mnuHelpDesk_Click"/> event.  This will show the
        /// contact information for the TA help desk.  This is a dialog box that is used to provide the
        /// help desk phone number, e-mail address, and geographical coverage infromation for the 
        /// TA help desk.
        /// </summary>
        /// <param name="sender">
        /// This parameter indicates the sender of the event.  This will be an object that 
        /// represents the control or object that raised the event.
        /// </param>
        /// <param name="e">
        /// This paramater indicates the event arguements associated with the event.
        /// </param>
        /// <remarks>
        /// This form will be called by the .NET Framework whenever the "Help -> Help Desk"
        /// menu item is selected.  The code will simply instantiate the form and display it
        /// modally.
        /// </remarks>
        private void mnuHelpDesk_Click(object sender, System.EventArgs e)
        {
            //
            // Wrap everything up in a single try/catch block to capture and log
            // any failures that might occur.
            //

            try
            {
                //
                // Load the help desk dialog
                //

                frmHelpDesk formHelpDesk = new frmHelpDesk();

                //
                // Show the help desk dialog modally
                //

                formHelpDesk.ShowDialog();
            }
            catch (Exception execpt)
            {
                //
                // Log the failure
                //

                ExceptionWriter.WriteToLog(2001, 3005, MethodBase.GetCurrentMethod().Name, execpt.Message);
            }
        }

        /// <summary>
        /// This function will handle the <see cref="OpenFile"/> event.  This event will open a TA inspection file
        /// and load it into memory for editing and or review.
        /// </summary>
        private void mnuOpen_Click(object sender, System.EventArgs e)
        {
            //
            // Log the request to open the file
            //

            ExceptionWriter.WriteToLog(2001, 3005, MethodBase.GetCurrentMethod().Name, "Open a File");

            //
            // Open a file
            //

            taHeaderInformation1.OpenFile();
        }

        /// <summary>
        /// This function will handle the <see cref="mnuSave_Click"/> event.  This event will
        /// save the the data that is currently visible in the user interface to a TA inspection
        /// file.
        /// </summary>
        /// <param name="sender">
        /// This parameter indicates the sender of the event.  This will be an object that 
        /// represents the control or object that raised the event.
        /// </param>
        /// <param name="e">
        /// This paramater indicates the event arguements associated with the event.
        /// </param>
        private void mnuSave_Click(System.Object sender, System.EventArgs e)
        {
            //
            // Log the request to save the data
            //

            ExceptionWriter.WriteToLog(2001, 3005, MethodBase.GetCurrentMethod().Name, "Save");

            //
            // Save the data
            //
            taHeaderInformation1.SaveTAFile();
        }

        /// <summary>
        /// This function will handle the <see cref="OnClick"/> event.  This event will perform the "Save As"
        /// event which will allow the user to save the TA inspection data as a file.
        /// </summary>
        /// <param name="sender">
        /// This parameter indicates the sender of the event.  This will be an object that 
        /// represents the control or object that raised the event.
        /// </param>
        /// <param name="e">
        /// This paramater indicates the event arguements associated with the event.
        /// </param>
        private void mnuSaveAs_Click(System.Object sender, System.EventArgs e)
        {
            //
            // Log the request to save the data
            //

            ExceptionWriter.WriteToLog(2001, 3005, MethodBase.GetCurrentMethod().Name, "Send As");

            //
            // Save the data
            //

            taHeaderInformation1.SaveAs(SaveFileTypes.TAInspection);
        }

        /// <summary>
        /// This function will handle the <see cref="OnClick"/> event.  This event will perform the "Save
        /// As Template" operation that will save the information in the form as a TA template.
        /// </summary>
        /// <param name="sender">
        /// This parameter indicates the sender of the event.  This will be an object that 
        /// represents the control or object that raised the event.
        /// </param>
        /// <param name="e">
        /// This paramater indicates the event arguements associated with the event.
        /// </param>
        private void mnuSaveAsTemplate_Click(System.Object sender, System.EventArgs e)
        {
            //
            // Log the request
            //

            ExceptionWriter.WriteToLog(2001, 3005, MethodBase.GetCurrentMethod().Name, "Save As Template");

            //
            // Save the file
            //

            taHeaderInformation1.SaveAs(SaveFileTypes.TATemplate);
        }

        /// <summary>
        /// This stores the window state, size and position in user settings, for TAMainForm_Load to
        /// read at the next start. It is called from both Exit and FormClosing.
        /// </summary>
        private void SaveScreenSettings()
        {
            // The state is stored as its enum name, not its number, because TAMainForm_Load reads
            // it back with Enum.Parse.
            TA.Properties.Settings.Default.WindowState = Enum.GetName(typeof(FormWindowState), this.WindowState);
            if (this.WindowState == FormWindowState.Normal)
            {
                TA.Properties.Settings.Default.WindowSize = this.Size;
                TA.Properties.Settings.Default.WindowLocation = this.Location;
            }
            else
            {
                // When maximized or minimized, Size and Location give the current bounds, not the
                // normal ones. RestoreBounds keeps the un-maximized size and position, so a window
                // saved while maximized can later be restored to its earlier normal size.
                TA.Properties.Settings.Default.WindowSize = this.RestoreBounds.Size;
                TA.Properties.Settings.Default.WindowLocation = RestoreBounds.Location;
            }
            // Without this call the new values only last until the process ends.
            TA.Properties.Settings.Default.Save();
        }

        /// <summary>
        /// This function will handle the <see cref="OnClick"/> event.  This event will perform the "Exit"
        /// event which will close the TA application.
        /// </summary>
        /// <param name="sender">
        /// This parameter indicates the sender of the event.  This will be an object that 
        /// represents the control or object that raised the event.
        /// </param>
        /// <param name="e">
        /// This paramater indicates the event arguements associated with the event.
        /// </param>
        private void mnuExit_Click(System.Object sender, System.EventArgs e)
        {
            // Window settings are written before the save prompt, so they are stored even when the
            // user then chooses Cancel and the application stays open.
            SaveScreenSettings();

            // CheckForSave returns false only when the user chooses Cancel, and then the
            // application is left running. The application is ended with Dispose after the prompt
            // has already been shown here.
            if (CheckForSave())
            {
                //
                // Log the request
                //

                ExceptionWriter.WriteToLog(2001, 3005, MethodBase.GetCurrentMethod().Name, "TA Closing");

                //
                // Exit the application
                //

                Dispose();
            }
        }

        /// <summary>
        /// This function will handle the <see cref="FormClose"/> event.  This event will will perform the close
        /// event for the application which will close the TA application.
        /// </summary>
        /// <param name="sender">
        /// This parameter indicates the sender of the event.  This will be an object that 
        /// represents the control or object that raised the event.
        /// </param>
        /// <param name="e">
        /// This paramater indicates the event arguements associated with the event.
        /// </param>
        private void TAMainForm_FormClosing(object sender, FormClosingEventArgs e)
        {
            //
            // Check to see if changes has been made and save the data
            //

            SaveScreenSettings();

            // Window settings were already stored above. When CheckForSave returns false, setting
            // e.Cancel keeps the form open with its data still loaded.
            if (CheckForSave())
            {
                //
                // Log the request
                //

                ExceptionWriter.WriteToLog(2001, 3005, MethodBase.GetCurrentMethod().Name, "TA Closing");
            }
            else
            {
                //
                // If the user cancelled, then do not close the form
                //

                e.Cancel = true;
            }
        }

        /// <summary>
        /// This will check to determine if the TA form has changes and it needs to prompt the user
        /// about saving the information in the form.  If the information in the form has been
        /// changed in any way, such as loading a new file or editing it, then it will cause the 
        /// dialog to be displayed "Do you want to save the changes?".  This function will return
        /// true if the changes were saved or did not have to be saved.  It will return false if the
        /// user has selected "Cancel" from the dialog which would mean that the operation is not to
        /// be continued.
        /// </summary>
        public bool CheckForSave()
        {
            //
            // Check to see if there have been any changes
            //

            if (taHeaderInformation1.IsDirty())
            {
                //
                // Ask the user
                //

                string saveDataTxt = oTALanguage.RetrieveCaption(TACommonLangString.strMsgSaveData);
                // Yes saves and then continues. No continues without saving, so the changes are
                // dropped. Cancel is the only answer that stops the caller.
                DialogResult userSaveResponse = MessageBox.Show(this, saveDataTxt, oTALanguage.RetrieveCaption(TACommonLangString.strTA), MessageBoxButtons.YesNoCancel);

                if (userSaveResponse == DialogResult.Yes)
                {
                    //
                    // Save the file
                    //
                    taHeaderInformation1.SaveTAFile();
                }
                else if (userSaveResponse == DialogResult.Cancel)
                {
                    // Callers treat false as a request to abandon the exit or close.
                    return false;
                }
            }

            //
            // Return with indication that the operation is complete
            //

            return true;
        }

        /// <summary>
        /// This function will handle the <see cref="OnClick"/> event.  This event will launch the
        /// System Status Summary Report.
        /// </summary>
        /// <param name="sender">
        /// This parameter indicates the sender of the event.  This will be an object that 
        /// represents the control or object that raised the event.
        /// </param>
        /// <param name="e">
        /// This paramater indicates the event arguements associated with the event.
        /// </param>
        private void mnuTA1_SystemStatusSummary_Click(System.Object sender, System.EventArgs e)
        {
            //
            // Call the system status summary report
            //

            taHeaderInformation1.LoadReport("System Status Summary Report", "TA1");
        }

        /// <summary>
        /// Each report handler passes a literal report name and an inspection type to LoadReport,
        /// and the text is passed exactly as written. Daily and PM have no System Status Summary
        /// entry.
        /// </summary>
        private void mnuTA1_DetailedInspection_Click(System.Object sender, System.EventArgs e)
        {
            //
            // Call the detailed inspection report
            //

            taHeaderInformation1.LoadReport("Detailed Inspection Report", "TA1");
        }

        private void mnuTA1_DetailedInspectionWithoutSC_Click(System.Object sender, System.EventArgs e)
        {
            //
            // Call the detailed inspection report without specs and comments
            //

            taHeaderInformation1.LoadReport("Detailed Inspection Report Without Specs & Comments", "TA1");
        }

        private void mnuTA1_BlankPaperInspection_Click(System.Object sender, System.EventArgs e)
        {
            //
            // Call the blank paper inspection report
            //

            taHeaderInformation1.LoadReport("Blank Paper Inspection Report", "TA1");
        }

        private void mnuTA1_ActionRepairSummary_Click(System.Object sender, System.EventArgs e)
        {
            //
            // Call the action and repair summary report
            //

            taHeaderInformation1.LoadReport("Action and Repair Summary Report", "TA1");
        }

        private void mnuTA1_ActionRepairSummaryWithoutSC_Click(System.Object sender, System.EventArgs e)
        {
            //
            // Call the action and repair summary report without specs and comments
            //

            taHeaderInformation1.LoadReport("Action and Repair Summary Report without Specs & Comments", "TA1");
        }

        /// <summary>
        /// This is the same report set as TA1. Only the type argument differs.
        /// </summary>
        private void mnuTA2_SystemStatusSummary_Click(System.Object sender, System.EventArgs e)
        {
            //
            // Call the system status summary report
            //

            taHeaderInformation1.LoadReport("System Status Summary Report", "TA2");
        }

        private void mnuTA2_DetailedInspection_Click(System.Object sender, System.EventArgs e)
        {
            //
            // Call the detailed inspection report
            //

            taHeaderInformation1.LoadReport("Detailed Inspection Report", "TA2");
        }

        private void mnuTA2_DetailedInspectionWithoutSC_Click(System.Object sender, System.EventArgs e)
        {
            //
            // Call the detailed inspection report without specs and comments
            //

            taHeaderInformation1.LoadReport("Detailed Inspection Report Without Specs & Comments", "TA2");
        }

        private void mnuTA2_BlankPaperInspection_Click(System.Object sender, System.EventArgs e)
        {
            //
            // Call the blank paper inspection report
            //

            taHeaderInformation1.LoadReport("Blank Paper Inspection Report", "TA2");
        }

        private void mnuTA2_ActionRepairSummary_Click(System.Object sender, System.EventArgs e)
        {
            //
            // Call the action and repair summary report
            //

            taHeaderInformation1.LoadReport("Action and Repair Summary Report", "TA2");
        }

        private void mnuTA2_ActionRepairSummaryWithoutSC_Click(System.Object sender, System.EventArgs e)
        {
            //
            // Call the action and repair summary report without specs and comments
            //

            taHeaderInformation1.LoadReport("Action and Repair Summary Report without Specs & Comments", "TA2");
        }

        /// <summary>
        /// The Daily menu has five reports and no System Status Summary.
        /// </summary>
        private void mnuDaily_DetailedInspection_Click(System.Object sender, System.EventArgs e)
        {
            //
            // Call the detailed inspection report
            //

            taHeaderInformation1.LoadReport("Detailed Inspection Report", "Daily");
        }

        private void mnuDaily_DetailedInspectionWithoutSC_Click(System.Object sender, System.EventArgs e)
        {
            //
            // Call the detailed inspection report without specs and comments
            //

            taHeaderInformation1.LoadReport("Detailed Inspection Report Without Specs & Comments", "Daily");
        }

        private void mnuDaily_BlankPaperInspection_Click(System.Object sender, System.EventArgs e)
        {
            //
            // Call the blank paper inspection report
            //

            taHeaderInformation1.LoadReport("Blank Paper Inspection Report", "Daily");
        }

        private void mnuDaily_ActionRepairSummary_Click(System.Object sender, System.EventArgs e)
        {
            //
            // Call the action and repair summary report
            //

            taHeaderInformation1.LoadReport("Action and Repair Summary Report", "Daily");
        }

        private void mnuDaily_ActionRepairSummaryWithoutSC_Click(System.Object sender, System.EventArgs e)
        {
            //
            // Call the action and repair summary report without specs and comments
            //

            taHeaderInformation1.LoadReport("Action and Repair Summary Report without Specs & Comments", "Daily");
        }

        /// <summary>
        /// The PM menu has the same five reports as Daily.
        /// </summary>
        private void mnuPM_DetailedInspection_Click(System.Object sender, System.EventArgs e)
        {
            //
            // Call the detailed inspection report
            //

            taHeaderInformation1.LoadReport("Detailed Inspection Report", "PM");
        }

        private void mnuPM_DetailedInspectionWithoutSC_Click(System.Object sender, System.EventArgs e)
        {
            //
            // Call the detailed inspection report without specs and comments
            //

            taHeaderInformation1.LoadReport("Detailed Inspection Report Without Specs & Comments", "PM");
        }

        private void mnuPM_BlankPaperInspection_Click(System.Object sender, System.EventArgs e)
        {
            //
            // Call the blank paper inspection report
            //

            taHeaderInformation1.LoadReport("Blank Paper Inspection Report", "PM");
        }

        private void mnuPM_ActionRepairSummary_Click(System.Object sender, System.EventArgs e)
        {
            //
            // Call the action and repair summary report
            //

            taHeaderInformation1.LoadReport("Action and Repair Summary Report", "PM");
        }

        private void mnuPM_ActionRepairSummaryWithoutSC_Click(System.Object sender, System.EventArgs e)
        {
            //
            // Call the action and repair summary report without specs and comments
            //

            taHeaderInformation1.LoadReport("Action and Repair Summary Report without Specs & Comments", "PM");
        }

        /// <summary>
        /// The toolbar handlers call the same methods as their menu items but write no log entry.
        /// </summary>
        private void tbOpen_Click(object sender, EventArgs e)
        {
            // Opening from the toolbar skips the log entry written by the Open menu item.
            taHeaderInformation1.OpenFile();
        }

        /// <summary>
        /// Unlike Exit and closing the form, this saves straight away without asking the user.
        /// </summary>
        private void tbSave_Click(object sender, EventArgs e)
        {
            taHeaderInformation1.SaveTAFile();
        }

        private void tbSearch_Click(object sender, EventArgs e)
        {
            taHeaderInformation1.LoadSearchDialog();
        }

        /// <summary>
        /// This is the same export as File, Add To Service Report, without the log entry. It is
        /// disabled in TAMainForm_Load together with the menu item.
        /// </summary>
        private void tbAddToSR_Click(object sender, EventArgs e)
        {
            taHeaderInformation1.LoadServiceReport();
        }

        /// <summary>
        /// This is the same help call as Help, Contents.
        /// </summary>
        private void tbHelp_Click(object sender, EventArgs e)
        {
            TACommon.DisplayHelp(-1);
        }

        private void TAMainForm_Load(object sender, EventArgs e)
        {
            Size windowSize = TA.Properties.Settings.Default.WindowSize;
            // The size is applied before the bounds checks below, because they use this.Width,
            // this.Height and Size.
            this.Size = TA.Properties.Settings.Default.WindowSize;
            Point windowLocation = TA.Properties.Settings.Default.WindowLocation;
            this.Location = TA.Properties.Settings.Default.WindowLocation;
            //
            // Make sure that the position and size is still within the bounds of the screen if
            // something has changed
            //
            if (Location.X < Screen.PrimaryScreen.Bounds.Left)
            { Location = new Point(0, Location.Y); }
            // The top is compared with the working area, so a title bar saved above the taskbar or
            // off screen is reset to the top edge.
            if (Location.Y < Screen.PrimaryScreen.WorkingArea.Top)
            { Location = new Point(Location.X, 0); }
            // Worked example with a working area 1280 wide and a window 1016 wide at X 600: 600 +
            // 1016 = 1616 is more than 1280 and the width fits, so X becomes 1280 - 1016 = 264. A
            // window 1400 wide is narrowed to 1280 and moved to X 0.
            if (Location.X + this.Width > Screen.PrimaryScreen.WorkingArea.Width)
            {
                if (Size.Width > Screen.PrimaryScreen.WorkingArea.Width)
                {
                    // The form's MinimumSize of 760 by 570 still applies, so a working area
                    // narrower than that leaves the window at 760 wide.
                    Size = new Size(Screen.PrimaryScreen.WorkingArea.Width, this.Size.Height);
                    Location = new Point(0, Location.Y);
                }
                else
                {
                    Location = new Point(Screen.PrimaryScreen.WorkingArea.Width - this.Size.Width, Location.Y);
                }
            }
            // The same rule is used vertically. With a working area 1000 high, a window 741 high
            // at Y 400 gives 400 + 741 = 1141, so Y becomes 1000 - 741 = 259.
            if (Location.Y + this.Height > Screen.PrimaryScreen.WorkingArea.Height)
            {
                if (Size.Height > Screen.PrimaryScreen.WorkingArea.Height)
                {
                    Size = new Size(this.Size.Width, Screen.PrimaryScreen.WorkingArea.Height);
                    Location = new Point(Location.X, 0);
                }
                else
                {
                    Location = new Point(Location.X, Screen.PrimaryScreen.WorkingArea.Height - this.Size.Height);
                }
            }

            // A null setting skips the restore, so the window keeps the state set by the designer.
            if (TA.Properties.Settings.Default.WindowState != null)
            {
                // A stored Minimized state comes back as Normal, so the application never opens as
                // a minimized window. Maximized and Normal are restored as saved. The stored text
                // must be a FormWindowState name for Enum.Parse, which is the form
                // SaveScreenSettings writes through Enum.GetName.
                if ((FormWindowState)Enum.Parse(typeof(FormWindowState), TA.Properties.Settings.Default.WindowState) == FormWindowState.Minimized)
                {
                    WindowState = FormWindowState.Normal;
                }
                else
                {
                    WindowState = (FormWindowState)Enum.Parse(typeof(FormWindowState), TA.Properties.Settings.Default.WindowState);
                }
            }

            //
            // Peform service report intergation
            //
            if (!TACommon.ServiceReportIsInstalled())
            {
                // Both entry points to the service report export are disabled together, so neither
                // the menu nor the toolbar can start an export when ServiceReportIsInstalled
                // returns false.
                mnuAddToServiceReport.Enabled = false;
                tbAddToSR.Enabled = false;
            }

            //
            // Set the languages
            //
            mnuFile.Text = oTALanguage.RetrieveCaption(TACommonLangString.strFile);
            // The designer captions are replaced with localized text in Load, before the form is
            // first shown. Any menu item added later needs its own line here, or it keeps its
            // designer text.
            mnuOpen.Text = oTALanguage.RetrieveCaption(TACommonLangString.strOpen);
            mnuSave.Text = oTALanguage.RetrieveCaption(TACommonLangString.strSave);
            mnuSaveAs.Text = oTALanguage.RetrieveCaption(TACommonLangString.strSaveAs);
            mnuSaveAsTemplate.Text = oTALanguage.RetrieveCaption(TACommonLangString.strSaveAsTemplate);
            mnuSearch.Text = oTALanguage.RetrieveCaption(TACommonLangString.strSearch);
            // This menu item takes its caption from the service report tooltip string, so the menu
            // and toolbar texts stay the same.
            mnuAddToServiceReport.Text = oTALanguage.RetrieveCaption(TACommonLangString.strSendToServiceReportToolTip);
            mnuExit.Text = oTALanguage.RetrieveCaption(TACommonLangString.strExit);
            viewToolStripMenuItem.Text = oTALanguage.RetrieveCaption(TACommonLangString.strView);
            mnuPreferences.Text = oTALanguage.RetrieveCaption(TACommonLangString.strPreferences);
            reportsToolStripMenuItem.Text = oTALanguage.RetrieveCaption(TACommonLangString.strTAReports);

            // The four report submenus share the same caption IDs, so changing one of these
            // strings relabels the matching item under TA1, TA2, Daily and PM.
            mnuTA1.Text = oTALanguage.RetrieveCaption(TACommonLangString.strTA1);
            mnuTA1_SystemStatusSummary.Text = oTALanguage.RetrieveCaption(TACommonLangString.strSSS);
            mnuTA1_DetailedInspection.Text = oTALanguage.RetrieveCaption(TACommonLangString.strDI);
            mnuTA1_DetailedInspectionWithoutSC.Text = oTALanguage.RetrieveCaption(TACommonLangString.strDI_WSAC);
            mnuTA1_BlankPaperInspection.Text = oTALanguage.RetrieveCaption(TACommonLangString.strBPI); ;
            mnuTA1_ActionRepairSummary.Text = oTALanguage.RetrieveCaption(TACommonLangString.strAARS);
            mnuTA1_ActionRepairSummaryWithoutSC.Text = oTALanguage.RetrieveCaption(TACommonLangString.strAARS_WSAC);
            mnuTA2.Text = oTALanguage.RetrieveCaption(TACommonLangString.strTA2);
            mnuTA2_SystemStatusSummary.Text = oTALanguage.RetrieveCaption(TACommonLangString.strSSS);
            mnuTA2_DetailedInspection.Text = oTALanguage.RetrieveCaption(TACommonLangString.strDI);
            mnuTA2_DetailedInspectionWithoutSC.Text = oTALanguage.RetrieveCaption(TACommonLangString.strDI_WSAC);
            mnuTA2_BlankPaperInspection.Text = oTALanguage.RetrieveCaption(TACommonLangString.strBPI); ;
            mnuTA2_ActionRepairSummary.Text = oTALanguage.RetrieveCaption(TACommonLangString.strAARS);
            mnuTA2_ActionRepairSummaryWithoutSC.Text = oTALanguage.RetrieveCaption(TACommonLangString.strAARS_WSAC);
            mnuDaily.Text = oTALanguage.RetrieveCaption(TACommonLangString.strDaily);
            mnuDaily_DetailedInspection.Text = oTALanguage.RetrieveCaption(TACommonLangString.strDI);
            mnuDaily_DetailedInspectionWithoutSC.Text = oTALanguage.RetrieveCaption(TACommonLangString.strDI_WSAC);
            mnuDaily_BlankPaperInspection.Text = oTALanguage.RetrieveCaption(TACommonLangString.strBPI); ;
            mnuDaily_ActionRepairSummary.Text = oTALanguage.RetrieveCaption(TACommonLangString.strAARS);
            mnuDaily_ActionRepairSummaryWithoutSC.Text = oTALanguage.RetrieveCaption(TACommonLangString.strAARS_WSAC);
            mnuPM.Text = oTALanguage.RetrieveCaption(TACommonLangString.strPM);
            mnuPM_DetailedInspection.Text = oTALanguage.RetrieveCaption(TACommonLangString.strDI);
            mnuPM_DetailedInspectionWithoutSC.Text = oTALanguage.RetrieveCaption(TACommonLangString.strDI_WSAC);
            mnuPM_BlankPaperInspection.Text = oTALanguage.RetrieveCaption(TACommonLangString.strBPI); ;
            mnuPM_ActionRepairSummary.Text = oTALanguage.RetrieveCaption(TACommonLangString.strAARS);
            mnuPM_ActionRepairSummaryWithoutSC.Text = oTALanguage.RetrieveCaption(TACommonLangString.strAARS_WSAC);
            // The Help menu uses the help tooltip string as its caption, the same one as tbHelp.
            helpToolStripMenuItem.Text = oTALanguage.RetrieveCaption(TACommonLangString.strHelpToolTip);
            mnuHelpContents.Text = oTALanguage.RetrieveCaption(TACommonLangString.strContents);
            mnuReleaseNotes.Text = oTALanguage.RetrieveCaption(TACommonLangString.strReleaseNotes);
            mnuHelpDesk.Text = oTALanguage.RetrieveCaption(TACommonLangString.strHelpDesk);
            mnuAboutTA.Text = oTALanguage.RetrieveCaption(TACommonLangString.strAboutTA);

            // The designer leaves placeholder Text values on these image-only buttons. Setting
            // ToolTipText makes the tooltip show the localized caption instead of that
            // placeholder.
            tbOpen.ToolTipText = oTALanguage.RetrieveCaption(TACommonLangString.strOpenToolTip);
            tbSave.ToolTipText = oTALanguage.RetrieveCaption(TACommonLangString.strSaveToolTip);
            tbHelp.ToolTipText = oTALanguage.RetrieveCaption(TACommonLangString.strHelpToolTip);
            tbSearch.ToolTipText = oTALanguage.RetrieveCaption(TACommonLangString.strSearchToolTip);
            tbAddToSR.ToolTipText = oTALanguage.RetrieveCaption(TACommonLangString.strSendToServiceReportToolTip);
        }

        /// <summary>
        /// This opens the same dialog as the toolbar Search button. Neither route writes a log
        /// entry.
        /// </summary>
        private void mnuSearch_Click(object sender, EventArgs e)
        {
            taHeaderInformation1.LoadSearchDialog();
        }

        /// <summary>
        /// This handler writes no log entry, unlike the other Help menu handlers.
        /// </summary>
        private void mnuReleaseNotes_Click(object sender, EventArgs e)
        {
            TACommon.DisplayReleaseNotes();
        }
        #endregion Local methods
    }
}
