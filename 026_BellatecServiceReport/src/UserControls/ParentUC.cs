/*
 * Hosts the report editor: a heading, a segment list and a scrolling panel of section controls,
 * each bound to one section object of the current work order that a WorkOrderManager holds.
 * Creating, opening, saving and exporting all go through that work order: EndEdit first commits
 * what is still in an editor, SaveToDB writes it to the database, and stylesheet transforms turn
 * it into XML, HTML or PDF. While a report file is open, reportFileStream keeps it open, and with
 * file locking on, other processes may read it but not write it; the stream is closed before the
 * file is rewritten or another report is loaded. A small data structure with work order, serial
 * number, employee, customer, service date and file name is joined once to the integrator
 * subscription and updated after header changes, opens and saves. Attachments pushed by the
 * integrator come back on the UI thread. The execution mode (0 or 1) selects the preference file,
 * which decides the visible sections, the labels and the report title.
 */
using System;
using System.IO;
using System.ComponentModel;
using System.Drawing;
using System.Data;
using System.Windows.Forms;
using System.Diagnostics;
using System.Text;
using System.Xml;
using System.Reflection;
using System.Runtime.CompilerServices;
using Bellatec.ServiceReport.Forms;
using Bellatec.ServiceReport.BusinessLayer;
using Microsoft.Win32;
using Bellatec.ServiceReport.Exceptions;
using Bellatec.ServiceReport.Utility;
using Bellatec.SR.IntegratorApp;

namespace Bellatec.ServiceReport.UserControls
{
    #region Constants

    /// <summary>
    /// User control registered for COM through ComRegister and ComUnregister under the CLSID given
    /// by this GUID; it owns the section controls, the open report file stream and the integrator
    /// subscription, and handles one current work order at a time.
    /// </summary>
    [System.Runtime.InteropServices.Guid("B0D536E0-DB9C-429f-A5A0-B52A6BE921A1")]
	public class ParentUC : UserControl
	{
		// attach file types
		private const string TXT_ADD = "str-ADD";
		/// <summary>
		/// Label key for the title of the Add Attachment file dialog, resolved with
		/// GetBaseLanguageLabel in ShowAddAttachmentDialog.
		/// </summary>
		private const string ADD_ATTACH_TITLE = "str-9222";

		// file dialog dialog strings string
        private const string FILE_DIALOG_FILTER = "All files (*.*)|*.*|" +
            "SIS parts files (*.sis-to-servicereport)|*.sis-to-servicereport";

		// Language label constants
		private const string STR_MODEL = "str-MODEL";
		/// <summary>
		/// Label keys that SetReportHeading puts before the model, serial number and work order
		/// values, read in the current language.
		/// </summary>
		private const string STR_SERIALNO = "str-SERIALNUMBER";
		private const string STR_WORKORDER = "str-WORKORDER";
		/// <summary>
		/// Label key for the default heading title, used by SetReportView for the service view and
		/// by SetUCLanguage on every language change.
		/// </summary>
		private const string STR_SERVICEREPORT = "str-SERVICEREPORT";

		// XML file name constants
		private const string XML_TEMP_RPT = "TempRpt.xml";
		/// <summary>
		/// Stylesheet that GenerateHTMLForPrinting applies to the print XML to produce the HTML
		/// file; read from the program files report XML folder.
		/// </summary>
		private const string XML_PRINT_XSL = "ServiceReport.xsl";
		/// <summary>
		/// Temporary print XML for HTML output, rewritten on each call in the temporary XML folder.
		/// </summary>
		private const string XML_HTML_TEMP_XML = "RptHtmlTemp.xml";
		/// <summary>
		/// Temporary print XML for PDF output, which SaveAsPDF transforms with FO.xsl.
		/// </summary>
		private const string XML_PDF_TEMP_XML = "RptPdfTemp.xml";
		/// <summary>
		/// Stylesheet that turns the print XML into XSL-FO, which the PDF driver then renders.
		/// </summary>
		private const string XML_PDF_XSL_FO = "FO.xsl";

		// XML transformation routine constants
		private const string XML_CONVERT_2004A = "Convert2004A.xsl";
		/// <summary>
		/// Used both by ConvertReport for files of version 2006B to 2009A and by
		/// GenerateXMLForPrinting on the database XML, so a report read back from the database goes
		/// through the same stylesheet as a current file.
		/// </summary>
		private const string XML_CONVERT_2006B = "Convert2006B.xsl";

		// General error message constants
		private const string ERR_MSG_CREATENEWFILE = "str-10400";
		/// <summary>
		/// Message keys: some are passed straight to MsgBox.Show, others are first resolved with
		/// GetBaseLanguageLabel so that a file name or version can be added to the text.
		/// </summary>
		private const string ERR_MSG_FILENOTFOUND = "str-10401";
		private const string ERR_MSG_INVALIDFILEFORMAT = "str-10402";
		private const string ERR_MSG_FILEOPEN = "str-10403";
		private const string ERR_MSG_SETTINGREPDATA = "str-10404";
		private const string ERR_MSG_SETTINGSTWDATA = "str-10405";
		private const string ERR_MSG_WRITINGSTWINFO = "str-10406";
		private const string ERR_MSG_SETTINGPREF = "str-10407";
		private const string ERR_MSG_SAVEXML = "str-10408";
		private const string ERR_MSG_EXPANDALL = "str-10409";
		private const string ERR_MSG_COLLAPSEALL = "str-10410";
		private const string ERR_MSG_GETREPXML = "str-10411";
		private const string ERR_MSG_CREATEBOOKMARK = "str-10412";
		private const string ERR_MSG_LOADBOOKMARK = "str-10413";
		private const string ERR_MSG_LANGTEMPFUNC = "str-10414";
		private const string SUCC_MSG_SPELLCHECK = "str-7135";
		private const string ERR_MSG_FILESAVE = "str-10602";
		private const string ERR_MSG_FILESAVE2 = "str-10603";
		private const string ERR_MSG_EMAILSEND = "str-9209";
		private const string ERR_MSG_EMAILSAVE = "str-9210";
		private const string EMAIL_PREFIX = "str-9211";
		private const string ERR_MSG_EMAILATTACH = "str-9212";
		private const string ERR_MSG_REPORTSAVE = "str-9252";
		private const string ERR_MSG_FILELOCKED = "str-9257";
		private const string ERR_MSG_FILELOCKFAILED = "str-9258";
		private const string ERR_MSG_INVALID_VERSION = "str-9259";
		private const string ERR_MSG_CORRUPTXMLFILE = "str-9263";
		private const string ERR_MSG_FILESAVE_XMLGENERATION = "str-9264";
		private const string ERR_MSG_FILELOAD_XMLREADING = "str-9265";
        private const string ERR_MSG_ATTACH_FILE = "str-9266";
        // spelling check success message (all)
        private const string SUCC_MSG_SPELLCHECK_ALL = "str-9270";
        // spelling check success message (current operation only)
        private const string SUCC_MSG_SPELLCHECK_CURRENT = "str-9271";

        // logging database errors
        private const string ERR_MSG_LOGGING = "str-10415";

		// Messages
        private const string ERR_MSG_EMAILABORT = "str-9272";

		/// <summary>
		/// Plain English texts used in thrown exceptions and log entries, not looked up as labels.
		/// </summary>
		private const string ERR_SETTING_CTRL_LANG = "Error in setting control language\n";
        /// <summary>
        /// CheckReportFormat appends the file name to this when the root element is not
        /// STWSERVICEREPORT.
        /// </summary>
        private const string ERR_NOT_A_REPORT = "The xml file is not a Service Report file. ";
		/// <summary>
		/// Logged by ConvertReport when the version matches no case; the user sees the
		/// ERR_MSG_INVALID_VERSION text instead.
		/// </summary>
		private const string ERR_UNSUPPORTED_VERSION = "Report version is not supported";
		// message reference handle string for versions
		private const string MSG_REPSTR_VER = "|VER|";
        // property handle constants
        private const string PRP_WORKORDER = "WorkOrder";
        /// <summary>
        /// These names serve twice: as the PropertyChanged names matched in UpdateHeaderRptService
        /// and as the column names read from row 0 of the report header table in
        /// SetUCBusinessObjects and GetDefaultFileName.
        /// </summary>
        private const string PRP_SERIALNUMBER = "SerialNumber";
        private const string PRP_SERVICEDATE = "ServiceDate";
        private const string PRP_EMPLOYEEID = "EmployeeId";
        private const string PRP_CUSTOMERNAME = "Customer";
        /// <summary>
        /// Service date format for the integrator: two-digit month and day and a four-digit year;
        /// in a custom format string the slash is replaced by the current culture's date separator.
        /// </summary>
        private const string PRP_DATEFORMAT = "MM/dd/yyyy";
        /// <summary>
        /// Compared with the ToString of the service date cell; a DBNull cell converts to empty
        /// text and so counts as having no date.
        /// </summary>
        private const string PRP_NULL = "";

        // spell checker return value when the user cancels
        private const int SPELL_CHECKER_CANCEL = -17;

        #endregion

        #region Member Variables

		/// <summary>
		/// Disposed in Dispose(bool) only when not null; InitializeComponent leaves it null.
		/// </summary>
		private System.ComponentModel.Container components = null;
        /// <summary>
        /// Backing delegate of the ReceivedAttachment event, invoked from
        /// subscribeService_ReceiveAttachment on the UI thread.
        /// </summary>
        private System.EventHandler receivedAttachmentHandler;

        /// <summary>
        /// Owner of the current work order; CreateReport always replaces it, and OpenReport
        /// replaces it when the current work order has session 0.
        /// </summary>
        private Bellatec.ServiceReport.BusinessLayer.WorkOrderManager mWorkOrderManager;
        /// <summary>
        /// Shared Preferences.Instance; its current view and view options decide which sections are
        /// shown and which visibility flags go into the print XML.
        /// </summary>
        private Utility.Preferences mReportPreferences;
        /// <summary>
        /// Selected view, changed only through ChangeReportType and then passed to SetReportView.
        /// </summary>
        private Bellatec.ServiceReport.Utility.ReportView mReportView;

		/// <summary>
		/// Stream on the current report file, kept open from OpenReport or SaveAsXML until the next
		/// close. Close is called on it without setting it to null; a later Close on an already
		/// closed FileStream does nothing.
		/// </summary>
		private System.IO.FileStream reportFileStream = null;
        /// <summary>
        /// Report summary sent to the integrator with Join and Update; SRUniqueID is set once in
        /// the constructor, Filename on each open and save, the header values in
        /// SetUCBusinessObjects and UpdateHeaderRptService.
        /// </summary>
        private Bellatec.SR.ServiceReportDataStructures.ServiceReport currentSRdataStructure;
        /// <summary>
        /// Integrator subscription: connected in the constructor, joined once, updated after
        /// changes and left in ServerClosing.
        /// </summary>
        private Bellatec.SR.IntegratorApp.SubscribeService subscribeService;
        /// <summary>
        /// False until the first Join; CreateReport joins on its first call and sends Update on
        /// later ones.
        /// </summary>
        private bool serviceJoined;
		private SegmentManagerUC mSegmentManagerUC;
		private AdditionalOppurtunitiesUC mAdditionalOpportunitiesUC;
		private AttachmentsUC mAttachmentsUC;
		private ApplicationDataUC mApplicationDataUC;
		private PartsUC mPartsUC;
		private WorkOrderClosingUC mWorkOrderClosingUC;
		private RepairBackgroundUC mRepairBackgroundUC;
		private MiscCostsUC mMiscCostsUC;
		private MileageUC mMileageUC;
		private LaborUC mLaborUC;
		private PartCausingFailureUC mPartCausingFailureUC;
		private SegmentInfoUC msegmentInfoUC;
		private ReportHeaderUC mReportHeaderUC;
		private TruckUC mTruckUC;
		private ReportHeadingUC mReportHeadingUC;
		/// <summary>
		/// Zero-height label 850 pixels wide at the top left of the sections panel; with AutoScroll
		/// on it keeps the scroll area at least that wide, so a narrower panel (642 wide in the
		/// designer) shows a horizontal scrollbar.
		/// </summary>
		private System.Windows.Forms.Label labelToForceHorizontalScrollbar;
		/// <summary>
		/// Spell-checker ActiveX control; CheckSpelling loads its dictionaries and hands it to each
		/// section in turn.
		/// </summary>
		private AxWSPELLLib.AxWSpell mAxWSpell;


        /// <summary>
        /// Path of the last STW XML file given to SetSTWInformation.
        /// </summary>
        private string strSTWFileName = "";
        private int mExecutionMode = -1; // unknown execution mode - force set of preferences on first execution mode change
		/// <summary>
		/// Designer splitter between the segment list docked left and the sections panel that fills
		/// the rest.
		/// </summary>
		private System.Windows.Forms.Splitter splitter1;
        /// <summary>
        /// Scrolling panel that holds the section controls; ProcessCmdKey moves its vertical scroll
        /// value.
        /// </summary>
        private System.Windows.Forms.Panel mSectionsPanel;
        /// <summary>
        /// Paths kept for the host through CurrentSaveFileName and CurrentExportFileName; no other
        /// method here reads or sets them.
        /// </summary>
        private string currentSaveFilename;
        private string currentExportFilename;

        /// <summary>
        /// True while the language template dialog is open, so a nested call of
        /// ShowLanguageTemplate does not open a second one.
        /// </summary>
        private bool blnLangTemplateVisible;

        #endregion

        /// <summary>
        /// Raised on the UI thread when the integrator delivers an attachment, before the file is
        /// added to the report.
        /// </summary>
        public event EventHandler ReceivedAttachment
        {
            // Synchronized accessors lock on this instance, so handlers added or removed from
            // several threads at once are not lost.
            [MethodImpl(MethodImplOptions.Synchronized)]
            add { receivedAttachmentHandler += value; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove { receivedAttachmentHandler -= value; }
        }

        #region COM Register/Unregister methods

        // NOTE: The following functions are required by the .NET Framework when registering/unregistering COM components

        [System.Runtime.InteropServices.ComRegisterFunction]
        private static void ComRegister(Type t)
        {
            // Adds the ActiveX entries under HKEY_CLASSES_ROOT\CLSID with the GUID formatted in
            // braces by ToString("B"); the class key must already exist, because OpenSubKey
            // returns null when it does not.
            string strName = "CLSID\\" + t.GUID.ToString("B");
            using (RegistryKey hk = Registry.ClassesRoot.OpenSubKey(strName, true))
            {
                // An empty Control subkey marks the class as a control for containers that list
                // ActiveX controls.
                hk.CreateSubKey("Control").Close();
                using (RegistryKey subKey = hk.CreateSubKey("MiscStatus"))
                {
                    subKey.SetValue("", "131457");
                }
                using (RegistryKey subKey = hk.CreateSubKey("TypeLib"))
                {
                    // The TypeLib entry points at the type library GUID of the assembly that
                    // defines the type.
                    Guid libid = System.Runtime.InteropServices.Marshal
                        .GetTypeLibGuidForAssembly(t.Assembly);
                    subKey.SetValue("", libid.ToString("B"));
                }
                using (RegistryKey subKey = hk.CreateSubKey("Version"))
                {
                    Version ver = t.Assembly.GetName().Version;
                    string strVersion = String.Format("{0}.{1}",
                        ver.Major, ver.Minor);
                    if (strVersion == "0.0")
                    {
                        strVersion = "1.0";

                    }
                    subKey.SetValue("", strVersion);

                }
            }
        }

        [System.Runtime.InteropServices.ComUnregisterFunction]
        private static void ComUnregister(Type t)
        {
            // Removes the whole CLSID key, including every subkey ComRegister added.
            string strName = "CLSID\\" + t.GUID.ToString("B");
            Registry.ClassesRoot.DeleteSubKeyTree(strName);
        }
        #endregion Methods

		#region Constructor

		/// <summary>
		/// Builds the control and a first empty report. Application.ThreadException is a static
		/// event, so the handler attached below keeps this instance referenced, and each instance
		/// created adds one more handler.
		/// </summary>
		public ParentUC()
		{
			System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;
            // atempt to catch thread Exceptions
            Application.ThreadException += new System.Threading.ThreadExceptionEventHandler(this.Application_ThreadException);

            // reset site language to default
            Bellatec.ServiceReport.BusinessLayer.LanguageManager.SetCurrentLanguage("0009");
            // Creates and lays out the child controls; it must run before anything below touches a
            // section field.
            InitializeComponent();
            mReportPreferences = Preferences.Instance;

			// Because mExecutionMode starts at -1, this assignment always runs InitiatePreference,
			// so preferences, view and language are applied here, before
			// ExceptionWriter.Initialize is called.
			ExecutionMode = 1;

            // The log, the integrator data structure and the subscription are set up before the
            // first report is created, so that CreateReport logs and makes the first Join.
            if (!ExceptionWriter.Initialize())
            {
                // A failed log setup only shows a message; construction goes on.
                MsgBox.Show(ERR_MSG_LOGGING, MsgBoxButtons.OK);
            }
            currentSRdataStructure = new Bellatec.SR.ServiceReportDataStructures.ServiceReport();
            subscribeService = new SubscribeService();
            System.Random randno = new Random();
            // Random.Next returns a value from 0 to Int32.MaxValue - 1, which as text becomes this
            // instance's id in the integrator, for example "1804289383".
            currentSRdataStructure.SRUniqueID = randno.Next().ToString();

            // connect to the integrator if it is running
            subscribeService.ReceiveAttachment += new SubscribeService.ReceiveAttachmentEventHandler(subscribeService_ReceiveAttachment);
            subscribeService.Connect();
            ExceptionWriter.WriteInfoToDBLog(Bellatec.ServiceReport.Exceptions.AppID.ServiceReport, "Connected to the service with the following ID: " + currentSRdataStructure.SRUniqueID);

            // Create Report allowing the first set of preferences to be loaded
            CreateReport();

			System.Windows.Forms.Cursor.Current = Cursors.Default;

		}

		#endregion

		#region Dispose

		// Clean up resources
		protected override void Dispose(bool disposing)
		{
            try
            {
                // The spell-checker ActiveX is disposed on the dispose path only, not by the
                // finalizer, before the base control tears down its children.
                if (disposing)
                {
                    this.mAxWSpell.Dispose();
                    if (components != null)
                    {
                        components.Dispose();
                    }
                }
            }
            finally
            {
                // base.Dispose runs even if disposing the spell checker throws, so the child
                // controls are still released.
                base.Dispose(disposing);
            }
		}

        // End all edits before releasing resources
        public new void Dispose()
        {
            // Because this hides rather than overrides Component.Dispose, only a call made through
            // a ParentUC-typed reference commits pending edits first; a call through IDisposable
            // or Control goes straight to Dispose(true).
            this.EndEdit();
            Dispose(true);
        }

		#endregion

        #region Events

        /// <summary>
        /// Runs once the control is loaded: every visible section is expanded, then
        /// LoadApplicationSettings sets each section to its saved state, so a saved setting wins
        /// over the expansion. The header and parts handlers are attached here, after the
        /// constructor's first report was created.
        /// </summary>
        private void ParentUC_Load(object sender, System.EventArgs e)
        {
            Cursor.Current = Cursors.WaitCursor;
            ExceptionWriter.WriteInfoToDBLog(Bellatec.ServiceReport.Exceptions.AppID.ServiceReport, "The Service Report C# component is loading.");
            this.ExpandAll();
            mReportHeaderUC.Focus();

            // respond to properties changed events
            mReportHeaderUC.PropertyChanged += new PropertyChangedEventHandler(this.UpdateHeaderRptService);

            // respond to most recent parts for header info
            this.mPartsUC.PartsDataAddedEvent += new PartsUC.PartsDataAddedEventDelegate(ReceivePartsDataAddedEvent);

            // Load any application setting
            LoadApplicationSettings();

            Cursor.Current = Cursors.Default;
        }

        #endregion

        #region Component Designer generated code

		/// <summary>
		/// Designer layout: the sections are docked Top inside mSectionsPanel, and their Location
		/// values show the header at the top and attachments lowest, the reverse of their
		/// Controls.Add order, so a new section must be added at the matching place in that list;
		/// the spell checker is a small undocked control in the same panel whose state comes from
		/// the resource file.
		/// </summary>
		private void InitializeComponent()
		{
            System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(ParentUC));
            this.mSegmentManagerUC = new Bellatec.ServiceReport.UserControls.SegmentManagerUC();
            this.mSectionsPanel = new System.Windows.Forms.Panel();
            this.mAxWSpell = new AxWSPELLLib.AxWSpell();
            this.mAttachmentsUC = new Bellatec.ServiceReport.UserControls.AttachmentsUC();
            this.mApplicationDataUC = new Bellatec.ServiceReport.UserControls.ApplicationDataUC();
            this.mPartsUC = new Bellatec.ServiceReport.UserControls.PartsUC();
            this.mAdditionalOpportunitiesUC = new Bellatec.ServiceReport.UserControls.AdditionalOppurtunitiesUC();
            this.mWorkOrderClosingUC = new Bellatec.ServiceReport.UserControls.WorkOrderClosingUC();
            this.mRepairBackgroundUC = new Bellatec.ServiceReport.UserControls.RepairBackgroundUC();
            this.mMileageUC = new Bellatec.ServiceReport.UserControls.MileageUC();
            this.mMiscCostsUC = new Bellatec.ServiceReport.UserControls.MiscCostsUC();
            this.mLaborUC = new Bellatec.ServiceReport.UserControls.LaborUC();
            this.mPartCausingFailureUC = new Bellatec.ServiceReport.UserControls.PartCausingFailureUC();
            this.msegmentInfoUC = new Bellatec.ServiceReport.UserControls.SegmentInfoUC();
            this.mTruckUC = new Bellatec.ServiceReport.UserControls.TruckUC();
            this.mReportHeaderUC = new Bellatec.ServiceReport.UserControls.ReportHeaderUC();
            this.mReportHeadingUC = new Bellatec.ServiceReport.UserControls.ReportHeadingUC();
            this.splitter1 = new System.Windows.Forms.Splitter();
            this.labelToForceHorizontalScrollbar = new System.Windows.Forms.Label();
            this.mSectionsPanel.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.mAxWSpell)).BeginInit();
            this.SuspendLayout();
            // 
            // mSegmentManagerUC
            // 
            this.mSegmentManagerUC.AutoScroll = true;
            this.mSegmentManagerUC.Dock = System.Windows.Forms.DockStyle.Left;
            this.mSegmentManagerUC.Location = new System.Drawing.Point(0, 80);
            this.mSegmentManagerUC.Name = "mSegmentManagerUC";
            this.mSegmentManagerUC.Segment = null;
            this.mSegmentManagerUC.Size = new System.Drawing.Size(108, 470);
            this.mSegmentManagerUC.TabIndex = 14;
            // 
            // mSectionsPanel
            // 
            this.mSectionsPanel.AutoScroll = true;
            this.mSectionsPanel.AutoScrollMargin = new System.Drawing.Size(10, 10);
            this.mSectionsPanel.Controls.Add(this.mAxWSpell);
            this.mSectionsPanel.Controls.Add(this.mAttachmentsUC);
            this.mSectionsPanel.Controls.Add(this.mApplicationDataUC);
            this.mSectionsPanel.Controls.Add(this.mPartsUC);
            this.mSectionsPanel.Controls.Add(this.mAdditionalOpportunitiesUC);
            this.mSectionsPanel.Controls.Add(this.mWorkOrderClosingUC);
            this.mSectionsPanel.Controls.Add(this.mRepairBackgroundUC);
            this.mSectionsPanel.Controls.Add(this.mMileageUC);
            this.mSectionsPanel.Controls.Add(this.mMiscCostsUC);
            this.mSectionsPanel.Controls.Add(this.mLaborUC);
            this.mSectionsPanel.Controls.Add(this.mPartCausingFailureUC);
            this.mSectionsPanel.Controls.Add(this.msegmentInfoUC);
            this.mSectionsPanel.Controls.Add(this.mTruckUC);
            this.mSectionsPanel.Controls.Add(this.mReportHeaderUC);
            this.mSectionsPanel.Controls.Add(this.labelToForceHorizontalScrollbar);
            this.mSectionsPanel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mSectionsPanel.Location = new System.Drawing.Point(108, 80);
            this.mSectionsPanel.Name = "mSectionsPanel";
            this.mSectionsPanel.Size = new System.Drawing.Size(642, 470);
            this.mSectionsPanel.TabIndex = 24;
            // 
            // labelToForceHorizontalScrollbar
            // 
            this.labelToForceHorizontalScrollbar.Location = new System.Drawing.Point(0, 0);
            this.labelToForceHorizontalScrollbar.Size = new System.Drawing.Size(850, 0);
            // 
            // mAxWSpell
            // 
            this.mAxWSpell.ContainingControl = this;
            this.mAxWSpell.Enabled = true;
            this.mAxWSpell.Location = new System.Drawing.Point(396, 426);
            this.mAxWSpell.Name = "mAxWSpell";
            this.mAxWSpell.OcxState = ((System.Windows.Forms.AxHost.State)(resources.GetObject("mAxWSpell.OcxState")));
            this.mAxWSpell.Size = new System.Drawing.Size(17, 22);
            this.mAxWSpell.TabIndex = 25;
            this.mAxWSpell.TabStop = false;
            // 
            // mAttachmentsUC
            // 
            this.mAttachmentsUC.Attachments = null;
            this.mAttachmentsUC.Dock = System.Windows.Forms.DockStyle.Top;
            this.mAttachmentsUC.Expanded = false;
            this.mAttachmentsUC.Location = new System.Drawing.Point(0, 384);
            this.mAttachmentsUC.Name = "mAttachmentsUC";
            this.mAttachmentsUC.Size = new System.Drawing.Size(642, 32);
            this.mAttachmentsUC.TabIndex = 13;
            // 
            // mApplicationDataUC
            // 
            this.mApplicationDataUC.AppData = null;
            this.mApplicationDataUC.Dock = System.Windows.Forms.DockStyle.Top;
            this.mApplicationDataUC.Expanded = false;
            this.mApplicationDataUC.Location = new System.Drawing.Point(0, 352);
            this.mApplicationDataUC.Name = "mApplicationDataUC";
            this.mApplicationDataUC.Session = null;
            this.mApplicationDataUC.Size = new System.Drawing.Size(642, 32);
            this.mApplicationDataUC.TabIndex = 11;
            // 
            // mPartsUC
            // 
            this.mPartsUC.Dock = System.Windows.Forms.DockStyle.Top;
            this.mPartsUC.Expanded = false;
            this.mPartsUC.Location = new System.Drawing.Point(0, 320);
            this.mPartsUC.Name = "mPartsUC";
            this.mPartsUC.Parts = null;
            this.mPartsUC.Size = new System.Drawing.Size(642, 32);
            this.mPartsUC.TabIndex = 10;
            // 
            // mAdditionalOpportunitiesUC
            // 
            this.mAdditionalOpportunitiesUC.AdditionalOpportunities = null;
            this.mAdditionalOpportunitiesUC.Dock = System.Windows.Forms.DockStyle.Top;
            this.mAdditionalOpportunitiesUC.Expanded = false;
            this.mAdditionalOpportunitiesUC.Location = new System.Drawing.Point(0, 288);
            this.mAdditionalOpportunitiesUC.Name = "mAdditionalOppurtunitiesUC";
            this.mAdditionalOpportunitiesUC.Size = new System.Drawing.Size(642, 32);
            this.mAdditionalOpportunitiesUC.TabIndex = 9;
            // 
            // mWorkOrderClosingUC
            // 
            this.mWorkOrderClosingUC.Dock = System.Windows.Forms.DockStyle.Top;
            this.mWorkOrderClosingUC.Expanded = false;
            this.mWorkOrderClosingUC.Location = new System.Drawing.Point(0, 256);
            this.mWorkOrderClosingUC.Name = "mWorkOrderClosingUC";
            this.mWorkOrderClosingUC.Size = new System.Drawing.Size(642, 32);
            this.mWorkOrderClosingUC.TabIndex = 8;
            this.mWorkOrderClosingUC.WorkOrderClosing = null;
            // 
            // mRepairBackgroundUC
            // 
            this.mRepairBackgroundUC.Dock = System.Windows.Forms.DockStyle.Top;
            this.mRepairBackgroundUC.Expanded = false;
            this.mRepairBackgroundUC.Location = new System.Drawing.Point(0, 224);
            this.mRepairBackgroundUC.Name = "mRepairBackgroundUC";
            this.mRepairBackgroundUC.RepairBackground = null;
            this.mRepairBackgroundUC.Size = new System.Drawing.Size(642, 32);
            this.mRepairBackgroundUC.TabIndex = 7;
            // 
            // mMileageUC
            // 
            this.mMileageUC.Dock = System.Windows.Forms.DockStyle.Top;
            this.mMileageUC.Expanded = false;
            this.mMileageUC.Location = new System.Drawing.Point(0, 192);
            this.mMileageUC.Mileage = null;
            this.mMileageUC.Name = "mMileageUC";
            this.mMileageUC.Size = new System.Drawing.Size(642, 32);
            this.mMileageUC.TabIndex = 6;
            // 
            // mMiscCostsUC
            // 
            this.mMiscCostsUC.Dock = System.Windows.Forms.DockStyle.Top;
            this.mMiscCostsUC.Expanded = false;
            this.mMiscCostsUC.Location = new System.Drawing.Point(0, 160);
            this.mMiscCostsUC.MiscCosts = null;
            this.mMiscCostsUC.Name = "mMiscCostsUC";
            this.mMiscCostsUC.Size = new System.Drawing.Size(642, 32);
            this.mMiscCostsUC.TabIndex = 5;
            // 
            // mLaborUC
            // 
            this.mLaborUC.Dock = System.Windows.Forms.DockStyle.Top;
            this.mLaborUC.Expanded = false;
            this.mLaborUC.Labor = null;
            this.mLaborUC.Location = new System.Drawing.Point(0, 128);
            this.mLaborUC.Name = "mLaborUC";
            this.mLaborUC.Size = new System.Drawing.Size(642, 32);
            this.mLaborUC.TabIndex = 4;
            // 
            // mPartCausingFailureUC
            // 
            this.mPartCausingFailureUC.Dock = System.Windows.Forms.DockStyle.Top;
            this.mPartCausingFailureUC.Expanded = false;
            this.mPartCausingFailureUC.Location = new System.Drawing.Point(0, 96);
            this.mPartCausingFailureUC.Name = "mPartCausingFailureUC";
            this.mPartCausingFailureUC.PCF = null;
            this.mPartCausingFailureUC.Size = new System.Drawing.Size(642, 32);
            this.mPartCausingFailureUC.TabIndex = 3;
            // 
            // msegmentInfoUC
            // 
            this.msegmentInfoUC.Dock = System.Windows.Forms.DockStyle.Top;
            this.msegmentInfoUC.Expanded = false;
            this.msegmentInfoUC.Location = new System.Drawing.Point(0, 64);
            this.msegmentInfoUC.Name = "msegmentInfoUC";
            this.msegmentInfoUC.SegmentInfo = null;
            this.msegmentInfoUC.Size = new System.Drawing.Size(642, 32);
            this.msegmentInfoUC.TabIndex = 2;
            // 
            // mTruckUC
            // 
            this.mTruckUC.Dock = System.Windows.Forms.DockStyle.Top;
            this.mTruckUC.Expanded = false;
            this.mTruckUC.Location = new System.Drawing.Point(0, 32);
            this.mTruckUC.Name = "mTruckUC";
            this.mTruckUC.Size = new System.Drawing.Size(642, 32);
            this.mTruckUC.TabIndex = 1;
            this.mTruckUC.Truck = null;
            // 
            // mReportHeaderUC
            // 
            this.mReportHeaderUC.Dock = System.Windows.Forms.DockStyle.Top;
            this.mReportHeaderUC.Expanded = false;
            this.mReportHeaderUC.Location = new System.Drawing.Point(0, 0);
            this.mReportHeaderUC.Name = "mReportHeaderUC";
            this.mReportHeaderUC.ReportHeader = null;
            this.mReportHeaderUC.Size = new System.Drawing.Size(642, 32);
            this.mReportHeaderUC.TabIndex = 0;
            // 
            // mReportHeadingUC
            // 
            this.mReportHeadingUC.DealerName = "";
            this.mReportHeadingUC.Dock = System.Windows.Forms.DockStyle.Top;
            this.mReportHeadingUC.Location = new System.Drawing.Point(0, 0);
            this.mReportHeadingUC.Name = "mReportHeadingUC";
            this.mReportHeadingUC.ReportTitle = "";
            this.mReportHeadingUC.Size = new System.Drawing.Size(720, 80);
            this.mReportHeadingUC.TabIndex = 25;
            this.mReportHeadingUC.TabStop = false;
            // 
            // splitter1
            // 
            this.splitter1.Location = new System.Drawing.Point(108, 80);
            this.splitter1.Name = "splitter1";
            this.splitter1.Size = new System.Drawing.Size(3, 470);
            this.splitter1.TabIndex = 26;
            this.splitter1.TabStop = false;
            // 
            // ParentUC
            // 
            this.AutoScroll = true;
            this.BackColor = System.Drawing.SystemColors.AppWorkspace;
            this.Controls.Add(this.splitter1);
            this.Controls.Add(this.mSectionsPanel);
            this.Controls.Add(this.mSegmentManagerUC);
            this.Controls.Add(this.mReportHeadingUC);
            this.Name = "ParentUC";
            this.Size = new System.Drawing.Size(720, 550);
            this.Load += new System.EventHandler(this.ParentUC_Load);
            this.mSectionsPanel.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.mAxWSpell)).EndInit();
            this.ResumeLayout(false);

		}
		#endregion

        #region Public Methods

        // create report
        public bool CreateReport()
        {
            // Replaces the current work order with a new empty one, binds the sections to it,
            // joins or updates the integrator and releases the previous report file. Any exception
            // is logged and gives false, with no message to the user.
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;
            try
            {
                ExceptionWriter.WriteInfoToDBLog(Bellatec.ServiceReport.Exceptions.AppID.ServiceReport, "Creating a new report");
                // A new manager drops the previous work order; nothing in this method saves it.
                mWorkOrderManager = new WorkOrderManager();
                WorkOrder tempWorkOrder = mWorkOrderManager.CurrentWorkOrder; // this ensures that the work order is created

                // set the user control business objects
                this.SetUCBusinessObjects();

                // Join happens once per instance; every later report reuses the same subscription
                // and only sends Update.
                if (!serviceJoined)
                {
                    subscribeService.Join(currentSRdataStructure);
                    serviceJoined = true;
                }
                else
                {
                    subscribeService.Update(currentSRdataStructure);
                }


                // Closing the stream ends the hold on the previously opened file; the field still
                // refers to the closed stream afterwards.
                if (reportFileStream != null)
                {
                    reportFileStream.Close();
                }
                this.EndEdit();

                // Marked clean last, after EndEdit has committed the controls, so a new report
                // starts with IsDirty false.
                tempWorkOrder.MarkAllSectionsClean();

            }
            catch (Exception ex)
            {
                ExceptionWriter.WriteToDBLog(Bellatec.ServiceReport.Exceptions.AppID.ServiceReport, LogLevel.ERROR, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message);
                System.Windows.Forms.Cursor.Current = Cursors.Default;
                return false;
            }
            System.Windows.Forms.Cursor.Current = Cursors.Default;
			return true;
		}

		// open report
        public bool OpenReport(string strFileName)
        {
            // Opens a report file step by step, each step returning false after a message on
            // failure: check the file exists, open and keep a stream with the lock rule from the
            // registry, read and check the text, convert it to the current format in a temporary
            // file, load that into a DataSet, copy it into a work order, save it to the database
            // and publish the path to the integrator.
            ExceptionWriter.WriteInfoToDBLog(Bellatec.ServiceReport.Exceptions.AppID.ServiceReport, "A service report is being opened: " + strFileName);
            string msg;
            if (!System.IO.File.Exists(strFileName))
            {
                // The not-found text is resolved first so the path can follow it after a space.
                msg = LanguageManager.GetBaseLanguageLabel(ERR_MSG_FILENOTFOUND);
                msg += " " + strFileName;
                MsgBox.Show(msg, "Service Report", MsgBoxButtons.OK);
                return false;
            }

            Cursor.Current = Cursors.WaitCursor;
            bool fileLockingOff = false;
            // With file locking disabled in the registry, the file is opened for reading and
            // others may still read and write it; otherwise it is opened for reading and writing
            // and others may only read, so a second instance asking for write access gets a
            // sharing violation.
            fileLockingOff = RegHelper.GetDisableFileLockingOption();
            try
            {
                // A stream from the previous report is closed before the new one replaces the
                // field.
                if (reportFileStream != null)
                {
                    reportFileStream.Close();
                }
                if (fileLockingOff)
                {
                    reportFileStream = System.IO.File.Open(strFileName, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.ReadWrite);
                }
                else
                {
                    reportFileStream = System.IO.File.Open(strFileName, System.IO.FileMode.Open, System.IO.FileAccess.ReadWrite, System.IO.FileShare.Read);
                }
            }
            catch (System.UnauthorizedAccessException)
            {
                // UnauthorizedAccessException comes from asking for write access to a read-only
                // file or one without write permission; the file is then opened read-only with no
                // lock, so the report still loads.
                ExceptionWriter.WriteInfoToDBLog(Bellatec.ServiceReport.Exceptions.AppID.ServiceReport, "The service report file is read only.");
                try
                {
                    //we cannot get read/write access on the file so we will have open the report read only
                    reportFileStream = System.IO.File.Open(strFileName, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.ReadWrite);
                }
                catch (System.IO.IOException e)
                {
                    ExceptionWriter.WriteToDBLog(Bellatec.ServiceReport.Exceptions.AppID.ServiceReport, LogLevel.ERROR, System.Reflection.MethodBase.GetCurrentMethod().Name, e.Message);
                    MsgBox.Show(ERR_MSG_FILEOPEN, MsgBoxButtons.OK);
                    return false;
                }
            }
            catch (System.IO.IOException e_locked)
            {
                // Any other IOException on the first open is reported as the file being locked,
                // the case where another instance holds it for writing.
                ExceptionWriter.WriteToDBLog(Bellatec.ServiceReport.Exceptions.AppID.ServiceReport, LogLevel.ERROR, System.Reflection.MethodBase.GetCurrentMethod().Name, e_locked.Message);
                MsgBox.Show(ERR_MSG_FILELOCKED, MsgBoxButtons.OK);
                return false;
            }
            catch (System.Exception e)
            {
                ExceptionWriter.WriteToDBLog(Bellatec.ServiceReport.Exceptions.AppID.ServiceReport, LogLevel.ERROR, System.Reflection.MethodBase.GetCurrentMethod().Name, e.Message);
                MsgBox.Show(ERR_MSG_FILEOPEN, MsgBoxButtons.OK);
                return false;
            }

            
            string openedReportFile;
            try
            {
                // The text is read from the kept stream, so it is the same file that is now held
                // open.
                openedReportFile = this.ReadReportFile();
            }
            catch (System.Exception e)
            {
                ExceptionWriter.WriteToDBLog(Bellatec.ServiceReport.Exceptions.AppID.ServiceReport, LogLevel.ERROR, System.Reflection.MethodBase.GetCurrentMethod().Name, e.Message);
                MsgBox.Show(ERR_MSG_FILEOPEN, MsgBoxButtons.OK);
                return false;
            }
            // CheckReportFormat shows its own message; here the stream is only closed.
            if (!CheckReportFormat(strFileName, openedReportFile))
            {
                Cursor.Current = Cursors.Default;
                if (reportFileStream != null)
                {
                    reportFileStream.Close();
                }
                return false;
            }
            // The converted report goes to TempRpt.xml in the temporary XML folder, the same file
            // GenerateXMLForPrinting writes, and is read back from there.
            string convertedFileName = RegHelper.GetTemporaryXMLFolder() + XML_TEMP_RPT;
            DataSet tempDS = new DataSet();
            // ConvertReport shows its own message for an unknown version; an exception from its
            // transform is not caught here and reaches the caller of OpenReport.
            if (!ConvertReport(openedReportFile, convertedFileName))
            {
                return false;
            }

            // Write reports stream to an XML document
            try
            {
                // DataSet.ReadXml infers one table per repeated element, such as REPHEADER, from
                // the converted file read as UTF-8.
                StreamReader reader = new StreamReader(convertedFileName, System.Text.Encoding.UTF8);
                using (reader)
                {
                    tempDS.ReadXml(reader);
                }
            }
            catch (System.Exception e)
            {
                Cursor.Current = Cursors.Default;
                if (reportFileStream != null)
                {
                    reportFileStream.Close();
                }
                ExceptionWriter.WriteToDBLog(Bellatec.ServiceReport.Exceptions.AppID.ServiceReport, LogLevel.ERROR, System.Reflection.MethodBase.GetCurrentMethod().Name, e.Message);
                MsgBox.Show(ERR_MSG_FILEOPEN, MsgBoxButtons.OK);
                return false;
            }
            //get new WorkOrder that will not create a new serialnumber or session
            if (mWorkOrderManager.CurrentWorkOrder.Session != 0)
            {
                // LoadBookmark sets Session before calling this, which leads here and reloads that
                // work order from the database; a work order with session 0 is replaced by a new
                // manager instead.
                mWorkOrderManager.CurrentWorkOrder.RetrieveFromDB();
            }
            else
            {
                mWorkOrderManager = new WorkOrderManager();
            }
            WorkOrder tempWorkOrder = mWorkOrderManager.CurrentWorkOrder;
            try
            {
                // SetReportData receives the execution mode; the heading is then read from row 0
                // of REPHEADER, and a missing table or row lands in the general catch, which
                // closes the stream and returns false.
                tempWorkOrder.SetReportData(tempDS, mExecutionMode);
                this.SetReportHeading(tempDS.Tables["REPHEADER"].Rows[0]["MODEL"].ToString(), tempDS.Tables["REPHEADER"].Rows[0]["WORKORDER"].ToString(), tempDS.Tables["REPHEADER"].Rows[0]["SERIALNUMBER"].ToString());
            }
            catch (DataReadingException e)
            {
                // A DataReadingException only shows a message; the method goes on to save and
                // publish whatever data was set.
                ExceptionWriter.WriteToDBLog(Bellatec.ServiceReport.Exceptions.AppID.ServiceReport, LogLevel.ERROR, System.Reflection.MethodBase.GetCurrentMethod().Name, e.Message);
                MsgBox.Show(ERR_MSG_FILELOAD_XMLREADING, MsgBoxButtons.OK);
            }
            catch (System.Exception e)
            {
                Cursor.Current = Cursors.Default;
                if (reportFileStream != null)
                {
                    reportFileStream.Close();
                }
                ExceptionWriter.WriteToDBLog(Bellatec.ServiceReport.Exceptions.AppID.ServiceReport, LogLevel.ERROR, System.Reflection.MethodBase.GetCurrentMethod().Name, e.Message);
                MsgBox.Show(ERR_MSG_FILEOPEN, MsgBoxButtons.OK);
                return false;
            }

            // setup active window
            try
            {
                // SaveToDB reports failure with false instead of throwing, so the result is turned
                // into an exception to reach the shared failure handling below.
                if (!this.SaveToDB())
                {
                    throw (new Exception("Saving to the database failed"));
                }
                // The integrator learns the opened path only after the database save succeeded.
                currentSRdataStructure.Filename = strFileName;
                this.subscribeService.Update(currentSRdataStructure);
                // AddPartsDataToPCF runs before MarkAllSectionsClean, so a change it makes is
                // cleared together with the rest.
                mPartsUC.AddPartsDataToPCF();
                tempWorkOrder.MarkAllSectionsClean();
                tempDS.Dispose();
            }
            catch (System.Exception e)
            {
                Cursor.Current = Cursors.Default;
                if (reportFileStream != null)
                {
                    reportFileStream.Close();
                }
                ExceptionWriter.WriteToDBLog(Bellatec.ServiceReport.Exceptions.AppID.ServiceReport, LogLevel.ERROR, System.Reflection.MethodBase.GetCurrentMethod().Name, e.Message);
                MsgBox.Show(ERR_MSG_FILEOPEN, MsgBoxButtons.OK);
                return false;
            }
            Cursor.Current = Cursors.Default;
            return true;
        }

        /// <summary>
        /// sets the control business objects
        /// </summary>
        private void SetUCBusinessObjects()
        {
            // Binds every section control to the matching object of the current work order, so it
            // must run again whenever the work order or its sections are replaced; CreateReport,
            // SetSTWInformation and SaveToDB call it. The parts section also gets the
            // part-causing-failure section and the whole segment.
            WorkOrder tempWorkOrder = mWorkOrderManager.CurrentWorkOrder;
            this.mReportHeadingUC.RepHeader = tempWorkOrder.ReportHeader;
            this.mReportHeaderUC.ReportHeader = tempWorkOrder.ReportHeader;
            this.mTruckUC.Truck = tempWorkOrder.Truck;
            this.mSegmentManagerUC.Segment = tempWorkOrder.mSegment;
            this.mLaborUC.Labor = tempWorkOrder.mSegment.LaborSection;
            this.mMiscCostsUC.MiscCosts = tempWorkOrder.mSegment.MiscCostsSection;
            this.mMileageUC.Mileage = tempWorkOrder.mSegment.MileageSection;
            this.mRepairBackgroundUC.RepairBackground = tempWorkOrder.mSegment.RepairBackgroundSection;
            this.mPartCausingFailureUC.PCF = tempWorkOrder.mSegment.PCFSection;
            this.msegmentInfoUC.SegmentInfo = tempWorkOrder.mSegment.SegmentInfoSection;
            this.mPartsUC.Parts = tempWorkOrder.mSegment.PartsSection;
            this.mPartsUC.PCF = tempWorkOrder.mSegment.PCFSection;
            this.mPartsUC.Segment = tempWorkOrder.mSegment;
            this.mWorkOrderClosingUC.WorkOrderClosing = tempWorkOrder.WorkOrderClosing;
            this.mAdditionalOpportunitiesUC.AdditionalOpportunities = tempWorkOrder.AdditionalOpportunities;
            this.mApplicationDataUC.AppData = tempWorkOrder.mAppData;
            this.mAttachmentsUC.Attachments = tempWorkOrder.Attachments;

            //set the integration service data structure
            DataTable reportHeaderTable = this.mReportHeaderUC.ReportHeader.ReportHeaderTable;
            // Row 0 of the header table must exist; the integrator structure takes each value as
            // text.
            currentSRdataStructure.WorkorderNumber = reportHeaderTable.Rows[0][PRP_WORKORDER].ToString();
            currentSRdataStructure.Serialnumber = reportHeaderTable.Rows[0][PRP_SERIALNUMBER].ToString();
            currentSRdataStructure.EmployeeId = reportHeaderTable.Rows[0][PRP_EMPLOYEEID].ToString();
            currentSRdataStructure.Customername = reportHeaderTable.Rows[0][PRP_CUSTOMERNAME].ToString();
            // A stored date is cast to DateTime and formatted with PRP_DATEFORMAT; an empty cell
            // sends today's date instead.
            if (reportHeaderTable.Rows[0][PRP_SERVICEDATE].ToString() != PRP_NULL)
            {
                currentSRdataStructure.Servicedate = ((System.DateTime)reportHeaderTable.Rows[0][PRP_SERVICEDATE]).ToString(PRP_DATEFORMAT);
            }
            else
            {
                currentSRdataStructure.Servicedate = System.DateTime.Today.ToString(PRP_DATEFORMAT);
            }
        }

        /// <summary>
        /// 0 selects the STW mode and any other value is stored as 1. A change reloads preferences
        /// through InitiatePreference; for example, setting 5 while the mode is 1 still runs
        /// InitiatePreference, because 5 differs from the stored 1 before it is normalized.
        /// </summary>
        public int ExecutionMode
        {
            set
            {
                if (mExecutionMode != value)
                {
                    if (value==0) // STW execution mode
                    {
                        mExecutionMode = value;
                    }
                    else
                    {
                        mExecutionMode = 1; // Windows application execution mode
                    }
                    this.InitiatePreference();
                }
            }
            get { return mExecutionMode; }
		}

        /// <summary>
        /// Set execution mode
        /// </summary>
        /// <param name="nMode">The execution mode. Only valid with 0 or 1</param>
        /// <param name="strXMLFileName">The STW XML file name. Only valid when nMode is 0.</param>
        /// <returns>true if setting execution mode is successful, else returns false</returns>
        public bool SetExecutionMode(int nMode, string strXMLFileName)
        {
            // Only 0 and 1 are accepted. Mode 1 returns true without touching ExecutionMode; mode
            // 0 is switched to inside SetSTWInformation.
            if (nMode == 0 || nMode == 1)
            {
                if (nMode == 0)
                {
                    this.SetSTWInformation(strXMLFileName);
                }
                return true;
            }
            else
            {
                return false;
            }
        }

        /// <summary>
        /// Returns flag whether the report has been modified.
        /// </summary>
        /// <returns>true if the report has been modified, else false</returns>
        public bool IsDirty()
        {
            // Edits still in an editor are committed first, so a changed but unconfirmed field
            // counts as a change. An exception is logged and reported as not modified.
            try
            {
                this.EndEdit();
                return mWorkOrderManager.CurrentWorkOrder.IsDirty;
            }
            catch (System.Exception e)
            {
                ExceptionWriter.WriteToDBLog(Bellatec.ServiceReport.Exceptions.AppID.ServiceReport, LogLevel.GENERAL_ERROR, System.Reflection.MethodBase.GetCurrentMethod().Name, e.Message);
                return false;
            }
        }

        public string CurrentSaveFileName
        {
            get { return currentSaveFilename; }
            set { currentSaveFilename = value; }
        }

        public string CurrentExportFileName
        {
            get { return currentExportFilename; }
            set { currentExportFilename = value; }
        }

        /// <summary>
        /// set service tooling workbench information
        /// </summary>
        /// <param name="strXMLFileName">STW XML file name</param>
        /// <returns>true if setting is successful, else returns false</returns>
        public bool SetSTWInformation(string strXMLFileName)
        {
            // Loads STW session data from an XML file into the current work order and switches to
            // mode 0. The file must hold SESSION, USER and PRODUCT tables with SESSIONID and
            // WORKORDER, DEALERNAME, and MODEL and SERIALNO in their first rows; a missing table,
            // row or column throws and gives false.
            if (System.IO.File.Exists(strXMLFileName))
            {
                try
                {
                    System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;
                    this.EndEdit();
                    // Switching to mode 0 loads the mode 0 preference file when the mode changes.
                    this.ExecutionMode = 0;
                    strSTWFileName = strXMLFileName;
                    System.Data.DataSet dsTemp = new DataSet();

                    dsTemp.ReadXml(strXMLFileName);
                    // The file's session id is kept before the work order takes the STW data, so
                    // it can be compared with the work order's own session further down.
                    string oldsession = dsTemp.Tables["SESSION"].Rows[0]["SESSIONID"].ToString();
                    // Get Work Order Manager
                    Bellatec.ServiceReport.BusinessLayer.WorkOrder tempWorkOrder = mWorkOrderManager.CurrentWorkOrder;
                    tempWorkOrder.SetSTWInformation(dsTemp, strXMLFileName);
                    this.mReportHeadingUC.DealerName = dsTemp.Tables["USER"].Rows[0]["DEALERNAME"].ToString();
                    SetReportHeading(dsTemp.Tables["PRODUCT"].Rows[0]["MODEL"].ToString(), dsTemp.Tables["SESSION"].Rows[0]["WORKORDER"].ToString(), dsTemp.Tables["PRODUCT"].Rows[0]["SERIALNO"].ToString());
                    // Sections are rebound after the work order took the STW data and before
                    // CheckSISData changes the parts.
                    this.SetUCBusinessObjects();
                    CheckSISData();
                    // When the stored session differs from the file's, the report file still held
                    // open is released; the file's session is then stored in the application data.
                    if (tempWorkOrder.mAppData.Session != oldsession && reportFileStream != null)
                    {
                        reportFileStream.Close();
                    }
                    tempWorkOrder.mAppData.Session = oldsession;

                    // The serial number stays read-only for the rest of the run; nothing in this
                    // class sets it back.
                    mReportHeaderUC.txtSerialNumber.ReadOnly = true;

                }
                catch (System.Exception e)
                {
                    ExceptionWriter.WriteToDBLog(Bellatec.ServiceReport.Exceptions.AppID.ServiceReport, LogLevel.ERROR, System.Reflection.MethodBase.GetCurrentMethod().Name, e.Message);
                    System.Windows.Forms.Cursor.Current = Cursors.Default;
                    return false;
                }
            }
            else
            {
                return false;
            }
            System.Windows.Forms.Cursor.Current = Cursors.Default;
			return true;
		}

        // write service tooling workbench information
        /// <summary>
        /// If execution mode is 0 this function will write session information and product information to XML file.
        /// </summary>
        /// <returns></returns>
        public bool WriteSTWInformation()
        {
            // Writes back only in mode 0; in mode 1 it returns false without writing.
            if (this.ExecutionMode == 0)
            {
                // Get Work Order Manager
                try
                {
                    Bellatec.ServiceReport.BusinessLayer.WorkOrder tempWorkOrder = mWorkOrderManager.CurrentWorkOrder;
                    tempWorkOrder.WriteSTWInformation();
                }
                catch (System.Exception e)
                {
                    ExceptionWriter.WriteToDBLog(Bellatec.ServiceReport.Exceptions.AppID.ServiceReport, LogLevel.ERROR, System.Reflection.MethodBase.GetCurrentMethod().Name, e.Message);
                    return false;
                }
            }
            else
            {
                return false;
            }
			return true;
		}

        /// <summary>
        /// Imports parts handed over in the SIS parts file named in the registry. The dialog
        /// appears only when row 0 of the file's first table carries the current session id and a
        /// PARTDETAILS table exists; the file is deleted once read, matched or not, so it is not
        /// offered again.
        /// </summary>
        private void CheckSISData()
        {
            Bellatec.ServiceReport.Forms.SISInformation sisinfo = new SISInformation();
            sisinfo.ReportSegment = mWorkOrderManager.CurrentWorkOrder.mSegment;
            DataSet tempDS = new DataSet();
            string sisFileName = RegHelper.GetSISFileName();
            sisinfo.PartsFileName = sisFileName;
            if (System.IO.File.Exists(sisFileName))
            {
                tempDS.ReadXml(sisFileName);

                sisinfo.Session = mWorkOrderManager.CurrentWorkOrder.Session.ToString();
                // The session is compared as text: a work order with session 42 matches only a
                // SESSIONID of exactly "42".
                if (sisinfo.Session.Equals(tempDS.Tables[0].Rows[0]["SESSIONID"].ToString()))
                {
                    if (tempDS.Tables["PARTDETAILS"] != null)
                    {
                        sisinfo.ShowDialog();
                    }
                }
                System.IO.File.Delete(sisFileName);
            }
            // check parts data and add to pcf if needed
            mPartsUC.AddPartsDataToPCF();
            // Parts are rebound after AddPartsDataToPCF, so the section shows the parts section as
            // it now stands.
            mPartsUC.Parts = mWorkOrderManager.CurrentWorkOrder.mSegment.PartsSection;
        }

        /// <summary>
        /// Intitiate preference
        /// </summary>
		private void InitiatePreference()
		{
			// Reads the preference file of the current mode, applies the view, sets the base
			// language from the OS language and the current language from the print language, then
			// hands it to every section. Errors are only logged.
			try
			{
				mReportPreferences.ReadPreferenceXML(RegHelper.GetUserPreferenceFileName(mExecutionMode));
				SetReportView(mReportView);

                String lcid = mReportPreferences.GetCurrentOSLanguage();
                LanguageManager.SetBaseLanguage(lcid);
				LanguageManager.SetCurrentLanguage(mReportPreferences.PrintLanguage);
                SetUCLanguage();
				
			}
			catch (System.Exception e)
            {
                ExceptionWriter.WriteToDBLog(Bellatec.ServiceReport.Exceptions.AppID.ServiceReport, LogLevel.ERROR, System.Reflection.MethodBase.GetCurrentMethod().Name, e.Message);
            }
        }

        /// <summary>
        /// Sets preferences with current preference and updates the UIs
        /// </summary>
        public void RefreshPreferences()
        {
            // Reloads the current mode's preference file; the bool result of SetPreferences is
            // dropped.
            SetPreferences(RegHelper.GetUserPreferenceFileName(mExecutionMode));
        }

        /// <summary>
        /// Set preference
        /// </summary>
        /// <param name="strXMLFileName">Preference XML file name</param>
        /// <returns>true if setting preferences is successful, else returns false</returns>
        public bool SetPreferences(string strXMLFileName)
        {
            // Unlike InitiatePreference, this reloads the code lists of labor, misc costs, mileage
            // and segment info but leaves the language as it is.
            try
            {
                if (System.IO.File.Exists(strXMLFileName))
                {
                    mReportPreferences.ReadPreferenceXML(strXMLFileName);
                    this.SetReportView(mReportView);
                    mLaborUC.LoadLaborCodesFromPreferences();
                    mMiscCostsUC.LoadChargeCodesFromPreferences();
                    mMileageUC.LoadChargeCodesFromPreferences();
                    msegmentInfoUC.AddComponentCodeToCombo();
                    msegmentInfoUC.AddJobCodeToCombo();
                }
                else
                {
                    // A missing file takes the same logging path as other errors and gives false.
                    throw new System.IO.FileNotFoundException("Preference file not found: " + strXMLFileName);
                }
            }
            catch (System.Exception e)
            {
                ExceptionWriter.WriteToDBLog(Bellatec.ServiceReport.Exceptions.AppID.ServiceReport, LogLevel.ERROR, System.Reflection.MethodBase.GetCurrentMethod().Name, e.Message);
                return false;
            }
            return true;
		}

        /// <summary>
        /// Set report view
        /// </summary>
        /// <param name="rptView">Report view (available values: ServiceReport or CustomerReport)</param>
        private void SetReportView(ReportView rptView)
        {
			// Applies the view options to the sections and sets the heading title: the customer
			// title from preferences for the customer view, the service-report label otherwise.
			// Errors are logged and rethrown wrapped; ChangeReportType does not catch them, so
			// they reach its caller.
			try
			{
				mReportPreferences.CurrentView = rptView;
				this.ShowHideControls(mReportPreferences.CurrentViewOptions);
                if (mReportView == ReportView.CustomerReport)
                {
                    mReportHeadingUC.ReportTitle = mReportPreferences.CustomerReportTitle;
                }
                else
                {
                    mReportHeadingUC.ReportTitle = LanguageManager.GetCurrentLanguageLabel(STR_SERVICEREPORT);
                }
			}
			catch (System.Exception e)
            {
                ExceptionWriter.WriteToDBLog(Bellatec.ServiceReport.Exceptions.AppID.ServiceReport, LogLevel.ERROR, System.Reflection.MethodBase.GetCurrentMethod().Name, e.Message);
				throw (new Exception("Error in changing report view\n"+e.Message));
			}
		}

		/// <summary>
		/// Each section's visibility follows one flag of the view options, and the labor section
		/// also shows or hides its in and out times; ExpandAll and CollapseAll then skip the hidden
		/// sections.
		/// </summary>
		private void ShowHideControls(ViewOptions currentOptions)
		{
			try
			{
				this.mAdditionalOpportunitiesUC.Visible = currentOptions.ShowAdditionalOpportunities;
				this.mApplicationDataUC.Visible = currentOptions.ShowApplicationData;
				this.mLaborUC.Visible = currentOptions.ShowLabor;
                this.mLaborUC.ShowLaborInOutTime(currentOptions.ShowLaborInOut);
				this.mMiscCostsUC.Visible = currentOptions.ShowMiscCosts;
				this.mMileageUC.Visible = currentOptions.ShowMileage;
				this.msegmentInfoUC.Visible = currentOptions.ShowSegmentInfo;
				this.mPartCausingFailureUC.Visible = currentOptions.ShowPartsCausingFailure;
				this.mPartsUC.Visible = currentOptions.ShowParts;
				this.mRepairBackgroundUC.Visible = currentOptions.ShowRepairBackground;
				this.mReportHeaderUC.Visible = currentOptions.ShowReportHeader;
				this.mTruckUC.Visible = currentOptions.ShowTruck;
				this.mWorkOrderClosingUC.Visible = currentOptions.ShowWorkOrderClosing;
                this.mAttachmentsUC.Visible = currentOptions.ShowAttachments;
			}
			catch (System.Exception e)
            {
                ExceptionWriter.WriteToDBLog(Bellatec.ServiceReport.Exceptions.AppID.ServiceReport, LogLevel.UI_ERROR, System.Reflection.MethodBase.GetCurrentMethod().Name, e.Message);
				throw (new Exception("Error in show/hide controls\n"+e.Message));
			}
		}

		/// <summary>
		/// Copies LanguageManager.CurrentLanguage to each section and resets the heading title to
		/// the service-report label in that language. An error is logged and rethrown with
		/// ERR_SETTING_CTRL_LANG in front of its message.
		/// </summary>
		private void SetUCLanguage()
        {
			try
			{
				this.mAdditionalOpportunitiesUC.CurrentLanguage = LanguageManager.CurrentLanguage;
				this.mApplicationDataUC.CurrentLanguage = LanguageManager.CurrentLanguage;
				this.mLaborUC.CurrentLanguage = LanguageManager.CurrentLanguage;
				this.mMiscCostsUC.CurrentLanguage = LanguageManager.CurrentLanguage;
				this.mMileageUC.CurrentLanguage = LanguageManager.CurrentLanguage;
				this.msegmentInfoUC.CurrentLanguage = LanguageManager.CurrentLanguage;
				this.mPartCausingFailureUC.CurrentLanguage = LanguageManager.CurrentLanguage;
				this.mPartsUC.CurrentLanguage = LanguageManager.CurrentLanguage;
				this.mRepairBackgroundUC.CurrentLanguage = LanguageManager.CurrentLanguage;
				this.mReportHeaderUC.CurrentLanguage = LanguageManager.CurrentLanguage;
				this.mTruckUC.CurrentLanguage = LanguageManager.CurrentLanguage;
				this.mWorkOrderClosingUC.CurrentLanguage = LanguageManager.CurrentLanguage;
                this.mAttachmentsUC.CurrentLanguage = LanguageManager.CurrentLanguage;
                this.mReportHeadingUC.ReportTitle = LanguageManager.GetCurrentLanguageLabel(STR_SERVICEREPORT);
                this.mSegmentManagerUC.CurrentLanguage = LanguageManager.CurrentLanguage;
            }
            catch (System.Exception e)
            {
                ExceptionWriter.WriteToDBLog(Bellatec.ServiceReport.Exceptions.AppID.ServiceReport, LogLevel.LANGUAGE_ERROR, System.Reflection.MethodBase.GetCurrentMethod().Name, e.Message);
				throw (new Exception(ERR_SETTING_CTRL_LANG + e.Message));
			}
		}

        /// <summary>
        /// Change Report Type
        /// </summary>
        /// <param name="nType">Report type: 0: Service report, 1: Customer report</param>
        /// <returns>true if changing report type is successful, else returns false</returns>
        public bool ChangeReportType(int nType)
        {
            // 0 selects the service view and any other value the customer view, so 2 also means
            // customer. The view is reapplied only when it changes, and true is returned whenever
            // nothing throws.
            ExceptionWriter.WriteInfoToDBLog(Bellatec.ServiceReport.Exceptions.AppID.ServiceReport, "Changing the report type to " + nType.ToString());
            this.EndEdit();
            ReportView rptView;
            if (nType == 0)
            {
                rptView = ReportView.ServiceReport;
            }
            else
            {
                rptView = ReportView.CustomerReport;
            }
            if (mReportView != rptView)
            {
                mReportView = rptView;
                this.SetReportView(mReportView);
            }
			return true;
		}

		// setup save report
        public bool SaveAsXML(string strXmlFileName)
        {
            // Saves under the given path: database first, then the stream on the old file is
            // closed so the work order can write the XML, then the integrator gets the new path
            // and the sections are marked clean. Last, the new file is reopened with the same lock
            // rule as OpenReport and kept in reportFileStream.
            ExceptionWriter.WriteInfoToDBLog(Bellatec.ServiceReport.Exceptions.AppID.ServiceReport, "The service report is being saved: " + strXmlFileName);
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;

            try
            {
                this.SaveToDB();
                // close report file
                if (reportFileStream != null)
                {
                    // With file locking on, the held stream would keep the file from being
                    // rewritten when saving to the path already open, so it is closed before
                    // writing.
                    reportFileStream.Close();
                }

                // save to XML
                try
                {
                    mWorkOrderManager.CurrentWorkOrder.SaveAsXML(strXmlFileName);
                    this.currentSRdataStructure.Filename = strXmlFileName;
                    this.subscribeService.Update(currentSRdataStructure);
                    mWorkOrderManager.CurrentWorkOrder.MarkAllSectionsClean();
                }
                catch (DataGenerationException ex)
                {
                    ExceptionWriter.WriteToDBLog(Bellatec.ServiceReport.Exceptions.AppID.ServiceReport, LogLevel.ERROR, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message);
                    MsgBox.Show(ERR_MSG_FILESAVE_XMLGENERATION, MsgBoxButtons.OK);
                    System.Windows.Forms.Cursor.Current = Cursors.Default;
                    return false;
                }
                catch (System.UnauthorizedAccessException exAccess)
                {
                    ExceptionWriter.WriteToDBLog(Bellatec.ServiceReport.Exceptions.AppID.ServiceReport, LogLevel.ERROR, System.Reflection.MethodBase.GetCurrentMethod().Name, exAccess.Message);
                    // Access denied on an existing file and on a new file lead to different
                    // messages.
                    if (System.IO.File.Exists(strXmlFileName))
                    {
                        MsgBox.Show(ERR_MSG_FILESAVE, MsgBoxButtons.OK);
                    }
                    else
                    {
                        MsgBox.Show(ERR_MSG_FILESAVE2, MsgBoxButtons.OK);
                    }
                    System.Windows.Forms.Cursor.Current = Cursors.Default;
                    return false;
                }
                catch (System.IO.IOException exIO)
                {
                    ExceptionWriter.WriteToDBLog(Bellatec.ServiceReport.Exceptions.AppID.ServiceReport, LogLevel.ERROR, System.Reflection.MethodBase.GetCurrentMethod().Name, exIO.Message);
                    MsgBox.Show(ERR_MSG_FILESAVE2, MsgBoxButtons.OK);
                    System.Windows.Forms.Cursor.Current = Cursors.Default;
                    return false;
                }
                catch (System.Exception ex)
                {
                    ExceptionWriter.WriteToDBLog(Bellatec.ServiceReport.Exceptions.AppID.ServiceReport, LogLevel.ERROR, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message);
                    MsgBox.Show(ERR_MSG_REPORTSAVE, MsgBoxButtons.OK);
                    System.Windows.Forms.Cursor.Current = Cursors.Default;
                    return false;
                }

                bool fileLockingOff;
                try
                {
                    fileLockingOff = false;
                    // If this reopen fails, the XML is already written and the sections are clean,
                    // yet false is returned with the lock message.
                    fileLockingOff = RegHelper.GetDisableFileLockingOption();
                    if (fileLockingOff)
                    {
                        reportFileStream = System.IO.File.Open(strXmlFileName, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.ReadWrite);
                    }
                    else
                    {
                        reportFileStream = System.IO.File.Open(strXmlFileName, System.IO.FileMode.Open, System.IO.FileAccess.ReadWrite, System.IO.FileShare.Read);
                    }
                }
                catch (System.IO.IOException exLock)
                {
                    ExceptionWriter.WriteToDBLog(Bellatec.ServiceReport.Exceptions.AppID.ServiceReport, LogLevel.ERROR, System.Reflection.MethodBase.GetCurrentMethod().Name, exLock.Message);
                    MsgBox.Show(ERR_MSG_FILELOCKFAILED, MsgBoxButtons.OK);
                    System.Windows.Forms.Cursor.Current = Cursors.Default;
                    return false;
                }
                System.Windows.Forms.Cursor.Current = Cursors.Default;
                return true;
            }
            catch (System.Exception e)
            {
                ExceptionWriter.WriteToDBLog(Bellatec.ServiceReport.Exceptions.AppID.ServiceReport, LogLevel.ERROR, System.Reflection.MethodBase.GetCurrentMethod().Name, e.Message);
                MsgBox.Show(ERR_MSG_REPORTSAVE, MsgBoxButtons.OK);
                System.Windows.Forms.Cursor.Current = Cursors.Default;
                return false;
            }
		}

		// save work order data
        public bool SaveToDB()
        {
            // Commits pending edits and saves the work order to the database, giving false on any
            // error. The finally block rebinds the section controls in both cases.
            try
            {
                try
                {
                    ExceptionWriter.WriteInfoToDBLog(Bellatec.ServiceReport.Exceptions.AppID.ServiceReport, "Saving to the database");
                    this.EndEdit();
                    mWorkOrderManager.CurrentWorkOrder.SaveToDB();
                }
                catch (System.Exception e)
                {
                    ExceptionWriter.WriteToDBLog(Bellatec.ServiceReport.Exceptions.AppID.ServiceReport, LogLevel.DB_ERROR, System.Reflection.MethodBase.GetCurrentMethod().Name, e.Message);
                    return false;
                }
            }
            finally
            {
                SetUCBusinessObjects();		// avoids serial number lock in silent STW mode
            }
            return true;
        }

        /// <summary>
        /// Gets the default file name for saving report
        /// </summary>
        /// <returns>default file name</returns>
		public string GetDefaultFileName()
        {
            // Builds a file name from the header's work order, employee id and service date, today
            // when that cell is DBNull, leaving out empty parts. For example, work order "WO1/2"
            // and employee "77" give "WO1-2_77_" followed by the date as MM-dd-yy; with both empty
            // only the date remains, which is never empty.
            try
            {
                String strTemp = "";
                string strWO, strDate, strEmployeeID;
                DateTime tempDate = DateTime.Today;

                DataTable reportHeaderTable = mWorkOrderManager.CurrentWorkOrder.ReportHeader.ReportHeaderTable;

                strWO = reportHeaderTable.Rows[0][PRP_WORKORDER].ToString();
                // This reads "EmployeeID" while PRP_EMPLOYEEID is "EmployeeId"; a DataTable column
                // lookup by name falls back to a case-insensitive match when no exact match
                // exists.
                strEmployeeID = reportHeaderTable.Rows[0]["EmployeeID"].ToString();
                if (reportHeaderTable.Rows[0][PRP_SERVICEDATE] != System.DBNull.Value)
                {
                    tempDate = (DateTime)reportHeaderTable.Rows[0][PRP_SERVICEDATE];
                }
                strDate = tempDate.ToString("MM-dd-yy");
                if (strWO.Length > 0)
                {
                    strTemp = strWO + "_";
                }
                if (strEmployeeID.Length > 0)
                {
                    strTemp = strTemp + strEmployeeID + "_";
                }
                if (strDate.Length > 0)
                {
                    strTemp += strDate;
                }
                // A character that cannot stand in a file name, such as a slash in the work
                // order, is written as a dash.
                foreach (char invalidChar in System.IO.Path.GetInvalidFileNameChars())
                {
                    strTemp = strTemp.Replace(invalidChar, '-');
                }
                return strTemp;
            }
            catch (System.Exception e)
            {
                ExceptionWriter.WriteToDBLog(Bellatec.ServiceReport.Exceptions.AppID.ServiceReport, LogLevel.GENERAL_ERROR, System.Reflection.MethodBase.GetCurrentMethod().Name, e.Message);
                return string.Empty;
            }
		}

        /// <summary>
        /// Email the service report as PDF
        /// </summary>
        /// <returns>true if successful, else return false</returns>
        public bool SendAsPDF()
        {
            // Writes the PDF to the temp folder under the default name plus a free suffix, then
            // mails it with the subject prefix label and the default name. Email.ErrorCode 1 gets
            // its own message; any other send failure gets the general one.
            try
            {
                ExceptionWriter.WriteInfoToDBLog(Bellatec.ServiceReport.Exceptions.AppID.ServiceReport, "Sending the report as a PDF");
                // If the default name gives a file X.pdf that another program holds open, X-1.pdf
                // is tried next.
                string fileName = FindWritableFilename(System.IO.Path.GetTempPath() + this.GetDefaultFileName(), ".pdf");
                if (!SaveAsPDF(fileName))
                {
                    MsgBox.Show(ERR_MSG_EMAILSAVE, MsgBoxButtons.OK);
                    return false;
                }

                Email email = new Email();
                string subject = LanguageManager.GetBaseLanguageLabel(EMAIL_PREFIX);                                
                email.Subject = subject + " " + GetDefaultFileName();

                if (!email.Attach(fileName))
                {
                    MsgBox.Show(ERR_MSG_EMAILATTACH, MsgBoxButtons.OK);
                    return false;
                }
                if (!email.Send())
                {
                    if (email.ErrorCode == 1)
                    {
                        MsgBox.Show(ERR_MSG_EMAILABORT, MsgBoxButtons.OK);
                    }
                    else
                    {
                        MsgBox.Show(ERR_MSG_EMAILSEND, MsgBoxButtons.OK);
                    }
                    return false;
                }

                return true;
            }
            catch (System.Exception e)
            {
                ExceptionWriter.WriteToDBLog(Bellatec.ServiceReport.Exceptions.AppID.ServiceReport, LogLevel.GENERAL_ERROR, System.Reflection.MethodBase.GetCurrentMethod().Name, e.Message);
                return false;
            }
        }

        /// <summary>
        /// Email the service report as XML file
        /// </summary>
        /// <returns>true if successful, else returns false</returns>

        public bool SendAsXML()
        {
            // Same mailing flow as SendAsPDF, but the attachment is the work order's XML written
            // with an .stw extension. A failed XML save shows a message and is rethrown to the
            // outer catch, which logs it and returns false.
            try
            {
                ExceptionWriter.WriteInfoToDBLog(Bellatec.ServiceReport.Exceptions.AppID.ServiceReport, "Sending the report as an XML file");
                string fileName = FindWritableFilename(System.IO.Path.GetTempPath() + this.GetDefaultFileName(), ".stw");
                SaveToDB();

                // save to XML
                try
                {
                    mWorkOrderManager.CurrentWorkOrder.SaveAsXML(fileName);
                }
                catch (System.Exception e)
                {
                    MsgBox.Show(ERR_MSG_EMAILSAVE, MsgBoxButtons.OK);
                    throw (e);
                }

                Email email = new Email();
                string subject = LanguageManager.GetBaseLanguageLabel(EMAIL_PREFIX);                
                email.Subject = subject + " " + GetDefaultFileName();

                if (!email.Attach(fileName))
                {
                    MsgBox.Show(ERR_MSG_EMAILATTACH, MsgBoxButtons.OK);
                    return false;
                }
                if (!email.Send())
                {
                    if (email.ErrorCode == 1)
                    {
                        MsgBox.Show(ERR_MSG_EMAILABORT, MsgBoxButtons.OK);
                    }
                    else
                    {
                        MsgBox.Show(ERR_MSG_EMAILSEND, MsgBoxButtons.OK);
                    }
                    return false;
                }

                return true;
            }
            catch (System.Exception e)
            {
                ExceptionWriter.WriteToDBLog(Bellatec.ServiceReport.Exceptions.AppID.ServiceReport, LogLevel.GENERAL_ERROR, System.Reflection.MethodBase.GetCurrentMethod().Name, e.Message);
                return false;
            }
        }

        /// <summary>
        /// Generates HTML file for printing
        /// </summary>
        /// <param name="strHTMLFileName">HTML file name</param>
        /// <returns>true if generation is succeeded, else returns false</returns>
        public bool GenerateHTMLForPrinting(string strHTMLFileName)
        {
            // Builds the print XML in RptHtmlTemp.xml, then applies ServiceReport.xsl to write the
            // HTML file the caller named. Exceptions are logged and give false.
            try
            {
                ExceptionWriter.WriteInfoToDBLog(Bellatec.ServiceReport.Exceptions.AppID.ServiceReport, "Generating HTML for printing");

                string xslPath = RegHelper.GetProgramFilesRptXMLFolder() + XML_PRINT_XSL;
                string xmlPath = RegHelper.GetTemporaryXMLFolder() + XML_HTML_TEMP_XML;


                GenerateXMLForPrinting(xmlPath);

                XMLHelper.ConvertXMLFromFile(xmlPath, xslPath, strHTMLFileName);

                return true;
            }
            catch (System.Exception e)
            {
                ExceptionWriter.WriteToDBLog(Bellatec.ServiceReport.Exceptions.AppID.ServiceReport, LogLevel.ERROR, System.Reflection.MethodBase.GetCurrentMethod().Name, e.Message);
                return false;
            }
        }

        /// <summary>
        /// Save Service Report file as PDF
        /// </summary>
        /// <param name="strPdfFileName">PDF file name</param>
        /// <returns>true if successful, else returns false</returns>
		public bool SaveAsPDF(string strPdfFileName)
        {
            // Exports the current view as a PDF: save to the database, write the print XML to
            // RptPdfTemp.xml, transform it with FO.xsl into an XSL-FO string, and render that to
            // the target path. Every failure shows the same file-save message and gives false.
            ExceptionWriter.WriteInfoToDBLog(Bellatec.ServiceReport.Exceptions.AppID.ServiceReport, "The service report is being exported: " + strPdfFileName);
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;
            string pdfTemporaryXmlFileName = RegHelper.GetTemporaryXMLFolder() + XML_PDF_TEMP_XML;
            string xslpath = RegHelper.GetProgramFilesRptXMLFolder() + XML_PDF_XSL_FO;

            try
            {
                this.SaveToDB();

                // save user specified view of the report into an XML file
                if (GenerateXMLForPrinting(pdfTemporaryXmlFileName))
                {
                    // generate PDF file from an XML file
                    Chive.Apoc.ApocDriver.ProductKey = "YOUR-APOC-PRODUCT-KEY";
                    // A new driver is made for each export and set to render PDF with subset
                    // fonts.
                    Chive.Apoc.ApocDriver driver = Chive.Apoc.ApocDriver.Make();
                    driver.Renderer = Chive.Apoc.Render.RendererEngine.PDF;
                    Chive.Apoc.Render.Pdf.PdfRendererOptions options = new Chive.Apoc.Render.Pdf.PdfRendererOptions();
                    options.FontType = Chive.Apoc.Render.Pdf.FontType.Subset;
                    driver.Options = options;
                    // The transform returns the XSL-FO as a string, which Render reads directly.
                    string xslfo = Chive.Apoc.XslTransformer.Transform(pdfTemporaryXmlFileName, xslpath);
                    // This FileMode.Create stream replaces any existing PDF at that path, and is
                    // closed once the PDF is written.
                    using (System.IO.FileStream pdfStream = new System.IO.FileStream(strPdfFileName, System.IO.FileMode.Create))
                    {
                        driver.Render(xslfo, pdfStream);
                    }
                }
                else
                {
                    throw new Exception("The XML for the PDF could not be generated");
                }
            }
            catch (System.Exception e)
            {
                ExceptionWriter.WriteToDBLog(Bellatec.ServiceReport.Exceptions.AppID.ServiceReport, LogLevel.ERROR, System.Reflection.MethodBase.GetCurrentMethod().Name, e.Message);
                MsgBox.Show(ERR_MSG_FILESAVE, MsgBoxButtons.OK);
                System.Windows.Forms.Cursor.Current = Cursors.Default;
                return false;
            }

            System.Windows.Forms.Cursor.Current = Cursors.Default;

			return true;
		}

		// Generates XML for printing
		public bool GenerateXMLForPrinting(string strXMLFileName)
		{
			// Produces the XML that the print and PDF stylesheets read: the report's database XML
			// is converted with Convert2006B.xsl into TempRpt.xml, loaded again, marked with each
			// section's visibility from the current view options and stamped with title, dealer,
			// logos and label file. Visibility values come from Boolean.ToString, so they are
			// "True" or "False" and a stylesheet must compare with that capitalization.
			try
			{
				this.EndEdit();
				string strXMLFromDB = mWorkOrderManager.CurrentWorkOrder.GetReportData(true);

                XmlDocument xmlDoc = new XmlDocument();
                // This first parse only checks that the database XML is well formed, an
                // XmlException ending in false; the document is replaced by the converted file
                // further down.
                xmlDoc.LoadXml(strXMLFromDB);

				string xslPath = RegHelper.GetProgramFilesRptXMLFolder() + XML_CONVERT_2006B;
				string xmlPath = RegHelper.GetTemporaryXMLFolder() + XML_TEMP_RPT;
                XMLHelper.ConvertXMLFromString(strXMLFromDB, xslPath, xmlPath);
                xmlDoc = XMLHelper.GetXMLDocFromFile(xmlPath);
                //save user settings to as a custom service report to the temporary file
                XmlNode tempNode;

                // SelectSingleNode with a bare name finds only a direct child of the root element,
                // so a section element nested deeper gets no attribute.
                tempNode = xmlDoc.DocumentElement.SelectSingleNode("REPHEADER");
                if (tempNode != null)
                {
                    XmlAttribute visibleAttribute = xmlDoc.CreateAttribute("visible");
                    visibleAttribute.Value = mReportPreferences.CurrentViewOptions.m_blnShowReportHeader.ToString();
                    tempNode.Attributes.Append(visibleAttribute);
                    // The truck flag goes onto the header node as truckvisible.
                    XmlAttribute truckAttribute = xmlDoc.CreateAttribute("truckvisible");
                    truckAttribute.Value = mReportPreferences.CurrentViewOptions.m_blnShowTruck.ToString();
                    tempNode.Attributes.Append(truckAttribute);
                }

                tempNode = xmlDoc.DocumentElement.SelectSingleNode("PARTFAILED");
                if (tempNode != null)
                {
                    XmlAttribute visibleAttribute = xmlDoc.CreateAttribute("visible");
                    visibleAttribute.Value = mReportPreferences.CurrentViewOptions.m_blnShowPartsCausingFailure.ToString();
                    tempNode.Attributes.Append(visibleAttribute);
                }
                tempNode = xmlDoc.DocumentElement.SelectSingleNode("LABORDETAILS");
                if (tempNode != null)
                {
                    XmlAttribute visibleAttribute = xmlDoc.CreateAttribute("visible");
                    visibleAttribute.Value = mReportPreferences.CurrentViewOptions.m_blnShowLabor.ToString();
                    tempNode.Attributes.Append(visibleAttribute);
                    XmlAttribute inoutAttribute = xmlDoc.CreateAttribute("inoutvisible");
                    inoutAttribute.Value = mReportPreferences.CurrentViewOptions.m_blnShowLaborInOut.ToString();
                    tempNode.Attributes.Append(inoutAttribute);
                }
                tempNode = xmlDoc.DocumentElement.SelectSingleNode("MISCCOST");
                if (tempNode != null)
                {
                    XmlAttribute visibleAttribute = xmlDoc.CreateAttribute("visible");
                    visibleAttribute.Value = mReportPreferences.CurrentViewOptions.m_blnShowMiscCosts.ToString();
                    tempNode.Attributes.Append(visibleAttribute);
                }
                tempNode = xmlDoc.DocumentElement.SelectSingleNode("MILEAGE");
                if (tempNode != null)
                {
                    XmlAttribute visibleAttribute = xmlDoc.CreateAttribute("visible");
                    visibleAttribute.Value = mReportPreferences.CurrentViewOptions.m_blnShowMileage.ToString();
                    tempNode.Attributes.Append(visibleAttribute);
                }
                XmlNodeList nodeList;
                // REPAIRBKG and SEGMENTINFO are matched at any depth, and every match gets the
                // attribute.
                nodeList = xmlDoc.GetElementsByTagName("REPAIRBKG");
                if (nodeList != null)
                {
                    foreach (XmlNode item in nodeList)
                    {
                        XmlAttribute visibleAttribute = xmlDoc.CreateAttribute("visible");
                        visibleAttribute.Value = mReportPreferences.CurrentViewOptions.m_blnShowRepairBackground.ToString();
                        item.Attributes.Append(visibleAttribute);
                    }
                }
                nodeList = xmlDoc.GetElementsByTagName("SEGMENTINFO");
                if (nodeList != null)
                {
                    foreach (XmlNode item in nodeList)
                    {
                        XmlAttribute visibleAttribute = xmlDoc.CreateAttribute("visible");
                        visibleAttribute.Value = mReportPreferences.CurrentViewOptions.m_blnShowSegmentInfo.ToString();
                        item.Attributes.Append(visibleAttribute);
                    }
                }
                tempNode = xmlDoc.DocumentElement.SelectSingleNode("PARTORDERRECS");
                if (tempNode != null)
                {
                    XmlAttribute visibleAttribute = xmlDoc.CreateAttribute("visible");
                    visibleAttribute.Value = mReportPreferences.CurrentViewOptions.m_blnShowParts.ToString();
                    tempNode.Attributes.Append(visibleAttribute);
                }
                tempNode = xmlDoc.DocumentElement.SelectSingleNode("WORKORDERCLOSING");
                if (tempNode != null)
                {
                    // The work order closing node carries two flags, one for closing and one for
                    // additional opportunities.
                    XmlAttribute visibleAttributewo = xmlDoc.CreateAttribute("woclvisible");
                    visibleAttributewo.Value = mReportPreferences.CurrentViewOptions.m_blnShowWorkOrderClosing.ToString();
                    tempNode.Attributes.Append(visibleAttributewo);
                    XmlAttribute visibleAttributeadop = xmlDoc.CreateAttribute("adopvisible");
                    visibleAttributeadop.Value = mReportPreferences.CurrentViewOptions.m_blnShowAdditionalOpportunities.ToString();
                    tempNode.Attributes.Append(visibleAttributeadop);
                }
                tempNode = xmlDoc.DocumentElement.SelectSingleNode("SERVICETOOLINFO");
                if (tempNode != null)
                {
                    XmlAttribute visibleAttribute = xmlDoc.CreateAttribute("visible");
                    visibleAttribute.Value = mReportPreferences.CurrentViewOptions.m_blnShowApplicationData.ToString();
                    tempNode.Attributes.Append(visibleAttribute);
                }
                tempNode = xmlDoc.DocumentElement.SelectSingleNode("ATTACHMENTS");
                if (tempNode != null)
                {
                    XmlAttribute visibleAttribute = xmlDoc.CreateAttribute("visible");
                    visibleAttribute.Value = mReportPreferences.CurrentViewOptions.m_blnShowAttachments.ToString();
                    tempNode.Attributes.Append(visibleAttribute);
                }
                //add report title to the file
                XmlNode root = xmlDoc.DocumentElement;
                // Root attributes give the stylesheets the heading title and dealer name as shown
                // on screen, the logo file paths and the label file of the current language.
                XmlAttribute tempAttribute = xmlDoc.CreateAttribute("reporttitle");
                tempAttribute.Value = mReportHeadingUC.ReportTitle;
                root.Attributes.Append(tempAttribute);
                tempAttribute = xmlDoc.CreateAttribute("dealer");
                tempAttribute.Value = mReportHeadingUC.DealerName;
                root.Attributes.Append(tempAttribute);
                tempAttribute = xmlDoc.CreateAttribute("dealerlogo");
                tempAttribute.Value = mReportHeadingUC.DealerLogoFile;
                root.Attributes.Append(tempAttribute);
                tempAttribute = xmlDoc.CreateAttribute("companylogo");
                tempAttribute.Value = mReportHeadingUC.CompanyLogoFile;
                root.Attributes.Append(tempAttribute);
                tempAttribute = xmlDoc.CreateAttribute("langfilepath");
                tempAttribute.Value = LanguageManager.GetLabelFileName(LanguageManager.CurrentLanguage.FileSuffix);
                root.Attributes.Append(tempAttribute);
                XMLHelper.SaveXMLDocToFile(xmlDoc, strXMLFileName, true);
            }
            catch (System.Exception e)
            {
                ExceptionWriter.WriteToDBLog(Bellatec.ServiceReport.Exceptions.AppID.ServiceReport, LogLevel.ERROR, System.Reflection.MethodBase.GetCurrentMethod().Name, e.Message);
                return false;
            }

            return true;
        }

		// Get report as an XML file
		public bool GetReportXML (string strXMLFileName)
        {
            // Saves to the database and writes the work order XML to the given path; unlike
            // SaveAsXML it keeps the current file stream, does not update the integrator and does
            // not mark sections clean.
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;
            try
            {
                ExceptionWriter.WriteInfoToDBLog(Bellatec.ServiceReport.Exceptions.AppID.ServiceReport, "Getting report XML");
                this.SaveToDB();
                mWorkOrderManager.CurrentWorkOrder.SaveAsXML(strXMLFileName);

                System.Windows.Forms.Cursor.Current = Cursors.Default;

                return true;
            }
            catch (System.Exception e)
            {
                ExceptionWriter.WriteToDBLog(Bellatec.ServiceReport.Exceptions.AppID.ServiceReport, LogLevel.ERROR, System.Reflection.MethodBase.GetCurrentMethod().Name, e.Message);
                System.Windows.Forms.Cursor.Current = Cursors.Default;

                return false;
            }
		}

        /// <summary>
        /// Expands every visible section that is collapsed; hidden sections keep their state.
        /// EndEdit runs outside the try, but it catches and logs its own errors.
        /// </summary>
        public bool ExpandAll()
        {
            this.EndEdit();
            try
            {
                ExceptionWriter.WriteInfoToDBLog(Bellatec.ServiceReport.Exceptions.AppID.ServiceReport, "Expanding all sections");
                // Sections are visited in a fixed order; a throw in one skips the rest and gives
                // false.
                if (mReportHeaderUC.Visible)
                {

                    if (!mReportHeaderUC.Expanded)
                    {
                        mReportHeaderUC.Expanded = true;
                    }
                }
                if (mTruckUC.Visible)
                {

                    if (!mTruckUC.Expanded)
                    {
                        mTruckUC.Expanded = true;
                    }
                }
                if (msegmentInfoUC.Visible)
                {

                    if (!msegmentInfoUC.Expanded)
                    {
                        msegmentInfoUC.Expanded = true;
                    }
                }
                if (mPartCausingFailureUC.Visible)
                {

                    if (!mPartCausingFailureUC.Expanded)
                    {
                        mPartCausingFailureUC.Expanded = true;
                    }
                }
                if (mLaborUC.Visible)
                {

                    if (!mLaborUC.Expanded)
                    {
                        mLaborUC.Expanded = true;
                    }
                }
                if (mMiscCostsUC.Visible)
                {

                    if (!mMiscCostsUC.Expanded)
                    {
                        mMiscCostsUC.Expanded = true;
                    }
                }
                if (mMileageUC.Visible)
                {

                    if (!mMileageUC.Expanded)
                    {
                        mMileageUC.Expanded = true;
                    }
                }
                if (mApplicationDataUC.Visible)
                {

                    if (!mApplicationDataUC.Expanded)
                    {
                        mApplicationDataUC.Expanded = true;
                    }
                }
                if (mRepairBackgroundUC.Visible)
                {

                    if (!mRepairBackgroundUC.Expanded)
                    {
                        mRepairBackgroundUC.Expanded = true;
                    }
                }
                if (mWorkOrderClosingUC.Visible)
                {

                    if (!mWorkOrderClosingUC.Expanded)
                    {
                        mWorkOrderClosingUC.Expanded = true;
                    }
                }
                if (mPartsUC.Visible)
                {

                    if (!mPartsUC.Expanded)
                    {
                        mPartsUC.Expanded = true;
                    }
                }
                if (mAdditionalOpportunitiesUC.Visible)
                {

                    if (!mAdditionalOpportunitiesUC.Expanded)
                    {
                        mAdditionalOpportunitiesUC.Expanded = true;
                    }
                }
                if (mAttachmentsUC.Visible)
                {

                    if (!mAttachmentsUC.Expanded)
                    {
                        mAttachmentsUC.Expanded = true;
                    }
                }
            }
            catch (System.Exception e)
            {
                ExceptionWriter.WriteToDBLog(Bellatec.ServiceReport.Exceptions.AppID.ServiceReport, LogLevel.UI_ERROR, System.Reflection.MethodBase.GetCurrentMethod().Name, e.Message);
                return false;
            }
            return true;
        }

        /// <summary>
        /// Mirror of ExpandAll: collapses the visible sections that are expanded and leaves hidden
        /// ones as they are.
        /// </summary>
        public bool CollapseAll()
        {
            this.EndEdit();
            try
            {
                ExceptionWriter.WriteInfoToDBLog(Bellatec.ServiceReport.Exceptions.AppID.ServiceReport, "Collapsing all sections");
                if (mReportHeaderUC.Visible)
                {

                    if (mReportHeaderUC.Expanded)
                    {
                        mReportHeaderUC.Expanded = false;
                    }
                }
                if (mTruckUC.Visible)
                {

                    if (mTruckUC.Expanded)
                    {
                        mTruckUC.Expanded = false;
                    }
                }
                if (msegmentInfoUC.Visible)
                {

                    if (msegmentInfoUC.Expanded)
                    {
                        msegmentInfoUC.Expanded = false;
                    }
                }
                if (mPartCausingFailureUC.Visible)
                {

                    if (mPartCausingFailureUC.Expanded)
                    {
                        mPartCausingFailureUC.Expanded = false;
                    }
                }
                if (mLaborUC.Visible)
                {

                    if (mLaborUC.Expanded)
                    {
                        mLaborUC.Expanded = false;
                    }
                }
                if (mMiscCostsUC.Visible)
                {

                    if (mMiscCostsUC.Expanded)
                    {
                        mMiscCostsUC.Expanded = false;
                    }
                }
                if (mMileageUC.Visible)
                {

                    if (mMileageUC.Expanded)
                    {
                        mMileageUC.Expanded = false;
                    }
                }
                if (mApplicationDataUC.Visible)
                {

                    if (mApplicationDataUC.Expanded)
                    {
                        mApplicationDataUC.Expanded = false;
                    }
                }
                if (mRepairBackgroundUC.Visible)
                {

                    if (mRepairBackgroundUC.Expanded)
                    {
                        mRepairBackgroundUC.Expanded = false;
                    }
                }
                if (mWorkOrderClosingUC.Visible)
                {

                    if (mWorkOrderClosingUC.Expanded)
                    {
                        mWorkOrderClosingUC.Expanded = false;
                    }
                }
                if (mPartsUC.Visible)
                {

                    if (mPartsUC.Expanded)
                    {
                        mPartsUC.Expanded = false;
                    }
                }
                if (mAdditionalOpportunitiesUC.Visible)
                {

                    if (mAdditionalOpportunitiesUC.Expanded)
                    {
                        mAdditionalOpportunitiesUC.Expanded = false;
                    }
                }
                if (mAttachmentsUC.Visible)
                {

                    if (mAttachmentsUC.Expanded)
                    {
                        mAttachmentsUC.Expanded = false;
                    }
                }
            }
            catch (System.Exception e)
            {
                ExceptionWriter.WriteToDBLog(Bellatec.ServiceReport.Exceptions.AppID.ServiceReport, LogLevel.UI_ERROR, System.Reflection.MethodBase.GetCurrentMethod().Name, e.Message);
                return false;
            }

            return true;
        }

        private void Controls_Resize(object sender, System.EventArgs e)
        {
           
        }

		// Create Bookmark
		public bool CreateBookmark (string strXMLFileName)
        {
            // Saves to the database, writes the STW information whatever the execution mode, then
            // writes the report XML to the bookmark path. Any exception is logged and gives false.
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;
            try
            {
                this.SaveToDB();
                mWorkOrderManager.CurrentWorkOrder.WriteSTWInformation();
                mWorkOrderManager.CurrentWorkOrder.SaveAsXML(strXMLFileName);
                System.Windows.Forms.Cursor.Current = Cursors.Default;
                return true;
            }
            catch (System.Exception e)
            {
                ExceptionWriter.WriteToDBLog(Bellatec.ServiceReport.Exceptions.AppID.ServiceReport, LogLevel.ERROR, System.Reflection.MethodBase.GetCurrentMethod().Name, e.Message);
                System.Windows.Forms.Cursor.Current = Cursors.Default;
                return false;
            }
        }

		// Load Bookmark
        public bool LoadBookmark (int sessionID, string strXMLFileName)
        {
            // Setting Session before OpenReport sends OpenReport down its RetrieveFromDB branch,
            // so the stored work order is reused instead of a new manager. After the open, the
            // session id is written into the application data as text, the STW information is
            // written and the report saved, even when OpenReport returned false; OpenReport's
            // result is what the caller gets.
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;
            try
            {
                mWorkOrderManager.CurrentWorkOrder.Session = sessionID;
                bool blnResult = this.OpenReport(strXMLFileName);
                mWorkOrderManager.CurrentWorkOrder.mAppData.Session = sessionID.ToString();
                mWorkOrderManager.CurrentWorkOrder.WriteSTWInformation();
                this.SaveToDB();

                return blnResult;
            }
            catch (System.Exception exc)
            {
                ExceptionWriter.WriteToDBLog(Bellatec.ServiceReport.Exceptions.AppID.ServiceReport, LogLevel.ERROR, System.Reflection.MethodBase.GetCurrentMethod().Name, exc.Message);
                return false;
            }
            finally
            {
                System.Windows.Forms.Cursor.Current = Cursors.Default;
            }
        }

        /// <summary>
        /// Check Report Format
        /// </summary>
        /// <param name="strFileName">File name</param>
        /// <param name="strOpenedXMLFile">the content of XML file being opened</param>
        /// <returns></returns>
        private bool CheckReportFormat(string strFileName, string strOpenedXMLFile)
        {
            // new document version check
            XmlDocument oldRepDoc = new System.Xml.XmlDocument();
            // Parses the text and requires STWSERVICEREPORT as root. A parse error shows the
            // corrupt-file message; a wrong root, thrown as a plain exception, shows the
            // invalid-format message; both give false.
            try
            {
                oldRepDoc.LoadXml(strOpenedXMLFile);

                // Check if root is Service Report
                if (oldRepDoc.DocumentElement.Name != "STWSERVICEREPORT")
                {
                    throw (new Exception(ERR_NOT_A_REPORT + strFileName));
                }
            }
            catch (System.Xml.XmlException e)
            {
                ExceptionWriter.WriteToDBLog(Bellatec.ServiceReport.Exceptions.AppID.ServiceReport, LogLevel.ERROR, System.Reflection.MethodBase.GetCurrentMethod().Name, e.Message);
                MsgBox.Show(ERR_MSG_CORRUPTXMLFILE, MsgBoxButtons.OK);
                return false;
            }
            catch (System.Exception e)
            {
                ExceptionWriter.WriteToDBLog(Bellatec.ServiceReport.Exceptions.AppID.ServiceReport, LogLevel.ERROR, System.Reflection.MethodBase.GetCurrentMethod().Name, e.Message);
                MsgBox.Show(ERR_MSG_INVALIDFILEFORMAT, MsgBoxButtons.OK);
                return false;
            }

            return true;
        }

        /// <summary>
        /// Converts the contents of the original xml document to a more recent version
        /// </summary>
        /// <param name="OriginalXMLFile">the content of the original XML file</param>
        /// <param name="TemporaryFileName">File name to which converted report will to be written</param>
        /// <returns>true if conversion is needed and successful, else returns false</returns>
        private bool ConvertReport(string OriginalXMLFile, string TemporaryFileName)
        {
            // Picks a conversion stylesheet from the root's version and writes the converted
            // report to TemporaryFileName. The lowercase version attribute wins over VERSION, and
            // a file with neither counts as 2003B.
            XmlDocument oldRepDoc = new System.Xml.XmlDocument();
            oldRepDoc.LoadXml(OriginalXMLFile);

            // for old versions, without version property (that means 2003B is default version)
            bool hasVersion1 = oldRepDoc.DocumentElement.HasAttribute("version");
            bool hasVersion2 = oldRepDoc.DocumentElement.HasAttribute("VERSION");
            string reportVersion;
            if (hasVersion1)
            {
                reportVersion = oldRepDoc.DocumentElement.Attributes["version"].Value;
            }
            else if (hasVersion2)
            {
                reportVersion = oldRepDoc.DocumentElement.Attributes["VERSION"].Value;
            }
            else
            {
                reportVersion = "2003B";
            }
            ExceptionWriter.WriteInfoToDBLog(Bellatec.ServiceReport.Exceptions.AppID.ServiceReport, "Converting a report - file version is: " + reportVersion);
            bool blnResult = false;
            string strConvertTempPath;
            string errorMsg;
            // Matching is exact and case-sensitive: 2006B to 2009A use Convert2006B.xsl, 2004B to
            // 2006A and 2004B_PILOT use Convert2004A.xsl, 2004A and older use Convert2003.xsl, and
            // "2006b" falls to the default.
            switch (reportVersion)
            {
                case "2008A":
                case "2009A":
                case "2008B":
                case "2007B":
                case "2007A":
                case "2006B":
                    strConvertTempPath = RegHelper.GetProgramFilesRptXMLFolder() + XML_CONVERT_2006B;
                    XMLHelper.ConvertXMLFromString(oldRepDoc.InnerXml, strConvertTempPath, TemporaryFileName);
                    blnResult = true;
                    break;
                case "2006A":
                case "2005B":
                case "2005A":
                case "2004B":
                case "2004B_PILOT":
                    strConvertTempPath = RegHelper.GetProgramFilesRptXMLFolder() + XML_CONVERT_2004A;
                    XMLHelper.ConvertXMLFromString(oldRepDoc.InnerXml, strConvertTempPath, TemporaryFileName);
                    blnResult = true; break;
                case "2004A":
                case "2003B":
                    strConvertTempPath = RegHelper.GetProgramFilesRptXMLFolder() + "Convert2003.xsl";
                    XMLHelper.ConvertXMLFromString(oldRepDoc.InnerXml, strConvertTempPath, TemporaryFileName);
                    blnResult = true;
                    break;
                case "2003A":
                    strConvertTempPath = RegHelper.GetProgramFilesRptXMLFolder() + "Convert2003.xsl";
                    XMLHelper.ConvertXMLFromString(oldRepDoc.InnerXml, strConvertTempPath, TemporaryFileName);
                    blnResult = true;
                    break;
                case "2002B":
                    strConvertTempPath = RegHelper.GetProgramFilesRptXMLFolder() + "Convert2003.xsl";
                    XMLHelper.ConvertXMLFromString(oldRepDoc.InnerXml, strConvertTempPath, TemporaryFileName);
                    blnResult = true;
                    break;
                // A version attribute that is present but empty uses the 2004A stylesheet.
                case "":
                    strConvertTempPath = RegHelper.GetProgramFilesRptXMLFolder() + XML_CONVERT_2004A;
                    XMLHelper.ConvertXMLFromString(oldRepDoc.InnerXml, strConvertTempPath, TemporaryFileName);
                    blnResult = true;
                    break;
                default:
                    // An unknown version is logged, and the user's message has |VER| replaced by
                    // it, so a file of version 2010A gets a message naming 2010A.
                    ExceptionWriter.WriteToDBLog(Bellatec.ServiceReport.Exceptions.AppID.ServiceReport, LogLevel.VERSION_ERROR, System.Reflection.MethodBase.GetCurrentMethod().Name, ERR_UNSUPPORTED_VERSION);
                    errorMsg = LanguageManager.GetBaseLanguageLabel(ERR_MSG_INVALID_VERSION);
                    errorMsg = errorMsg.Replace(MSG_REPSTR_VER, reportVersion);
                    MsgBox.Show(errorMsg, "Service Report", MsgBoxButtons.OK);
                    blnResult = false;
                    break;
            }
            return blnResult;
        }

		// Show LanguageTemplate
        public bool ShowLanguageTemplate()
        {
            // Opens the language template dialog of the current mode modally; the flag is cleared
            // in finally even if the dialog throws. A call while the dialog is open returns true
            // at once.
            try
            {
                ExceptionWriter.WriteInfoToDBLog(Bellatec.ServiceReport.Exceptions.AppID.ServiceReport, "Showing the language template");
                if (!blnLangTemplateVisible)
                {
                    LanguageTemplateForm langTempFrm = new LanguageTemplateForm(mExecutionMode);
                    blnLangTemplateVisible = true;
                    try
                    {
                        langTempFrm.ShowDialog();
                    }
                    finally
                    {
                        blnLangTemplateVisible = false;
                    }

                }
                return true;

            }
            catch (System.Exception e)
            {
                ExceptionWriter.WriteToDBLog(Bellatec.ServiceReport.Exceptions.AppID.ServiceReport, LogLevel.GENERAL_ERROR, System.Reflection.MethodBase.GetCurrentMethod().Name, e.Message);
                return false;
            }
		}

		/// <summary>
		/// Checks every segment and operation and returns true even when the user cancels.
		/// </summary>
		public bool CheckSpelling()
		{
            ExceptionWriter.WriteInfoToDBLog(Bellatec.ServiceReport.Exceptions.AppID.ServiceReport, "Spell checking all segments and operations");
            this.EndEdit();
            CheckSpelling(mAxWSpell, true);
			return true;
		}

        /// <summary>
        /// Checks only the current segment and operation; the sections receive checkAll as false.
        /// </summary>
        public bool CheckSpellingCurrentSegment()
        {
            ExceptionWriter.WriteInfoToDBLog(Bellatec.ServiceReport.Exceptions.AppID.ServiceReport, "Spell checking the current segment and operation");
            this.EndEdit();
            CheckSpelling(mAxWSpell, false);
            return true;

        }

        /// <summary>
        /// Loads the dictionaries and runs the spell checker over the sections in a fixed order;
        /// the first section that returns SPELL_CHECKER_CANCEL ends the run without the success
        /// message.
        /// </summary>
        private void CheckSpelling(AxWSPELLLib.AxWSpell objAxWSpell, bool checkAll)
        {
            string UserDict = RegHelper.GetUserSpellCheckFolder();
            string Dic1 = UserDict + "userdic.tlx";
            string Dic2 = UserDict + "correct.tlx";
            // User dictionaries are cleared and both files from the user spell-check folder are
            // added again on every run.
            mAxWSpell.UserDictionaryFiles = "";
            mAxWSpell.AddUserDictionary(Dic1);
            mAxWSpell.AddUserDictionary(Dic2);
            // Main dictionaries follow the base language's file suffix, compared in upper case; a
            // suffix not listed keeps whatever MainDictionaryFiles the control already had.
            switch (Bellatec.ServiceReport.BusinessLayer.LanguageManager.BaseLanguage.FileSuffix.ToUpper())
            {
            case "000C":
                this.mAxWSpell.MainDictionaryFiles = "sscefr.tlx,sscefr2.clx";
                break;
            case "0007":
                this.mAxWSpell.MainDictionaryFiles = "sscege.tlx,sscege2.clx";
                break;
            case "0010":
                this.mAxWSpell.MainDictionaryFiles = "ssceit.tlx,ssceit2.clx";
                break;
            case "0011":
                this.mAxWSpell.MainDictionaryFiles = "ssceam.tlx,ssceam2.clx";
                break;
            case "0016":
                this.mAxWSpell.MainDictionaryFiles = "sscepo.tlx,sscepo2.clx";
                break;
            case "000A":
                this.mAxWSpell.MainDictionaryFiles = "sscesp.tlx,sscesp2.clx";
                break;
            }
            // Only the header section takes the control by reference, so it may replace the
            // mAxWSpell field itself.
            if (mReportHeaderUC.CheckSpelling(ref mAxWSpell) == SPELL_CHECKER_CANCEL)
            {
                return;
            }
            if (mTruckUC.CheckSpelling(mAxWSpell) == SPELL_CHECKER_CANCEL)
            {
                return;
            }
            if (msegmentInfoUC.CheckSpelling(mAxWSpell, checkAll) == SPELL_CHECKER_CANCEL)
            {
                return;
            }
            if (mPartCausingFailureUC.CheckSpelling(mAxWSpell, checkAll) == SPELL_CHECKER_CANCEL)
            {
                return;
            }
            if (mLaborUC.CheckSpelling(mAxWSpell, checkAll) == SPELL_CHECKER_CANCEL)
            {
                return;
            }
            if (mMiscCostsUC.CheckSpelling(mAxWSpell, checkAll) == SPELL_CHECKER_CANCEL)
            {
                return;
            }
            if (mMileageUC.CheckSpelling(mAxWSpell, checkAll) == SPELL_CHECKER_CANCEL)
            {
                return;
            }
            if (mRepairBackgroundUC.CheckSpelling(mAxWSpell, checkAll) == SPELL_CHECKER_CANCEL)
            {
                return;
            }
            if (mAdditionalOpportunitiesUC.CheckSpelling(mAxWSpell) == SPELL_CHECKER_CANCEL)
            {
                return;
            }
            if (mPartsUC.CheckSpelling(mAxWSpell, checkAll) == SPELL_CHECKER_CANCEL)
            {
                return;
            }
            if (mAttachmentsUC.CheckSpelling(mAxWSpell) == SPELL_CHECKER_CANCEL)
            {
                return;
            }
            if (mApplicationDataUC.CheckSpelling(mAxWSpell) == SPELL_CHECKER_CANCEL)
            {
                return;
            }
            if(checkAll)
            { 
                MsgBox.Show(SUCC_MSG_SPELLCHECK_ALL, MsgBoxButtons.OK);
            }
            else
            {
                MsgBox.Show(SUCC_MSG_SPELLCHECK_CURRENT, MsgBoxButtons.OK);
            }
            return;
        }

        void subscribeService_ReceiveAttachment(object sender, ReceiveAttachmentEventArgs re)
        {
            // The integrator calls back on its own thread: the attachment is added on the UI thread.
            if (this.InvokeRequired)
            {
                // BeginInvoke does not wait, so the integrator's thread returns before the
                // attachment is added; the re-entered call runs the code below.
                this.BeginInvoke(new SubscribeService.ReceiveAttachmentEventHandler(subscribeService_ReceiveAttachment), sender, re);
                return;
            }
            ExceptionWriter.WriteInfoToDBLog(Bellatec.ServiceReport.Exceptions.AppID.ServiceReport, "Receiving an attachment to the currently running report");
            // This raises ReceivedAttachment, when the host subscribed it, before adding the file.
            if (receivedAttachmentHandler != null) receivedAttachmentHandler(this,new System.EventArgs());
            // The bool result is dropped, so a rejected file is not reported to the user here.
            this.AddAttachmentFile(re.attachmentLocation);
        }

        /// <summary>
        /// Returns true whether the dialog was cancelled or files failed.
        /// </summary>
        public bool AddAttachment()
        {
            ExceptionWriter.WriteInfoToDBLog(Bellatec.ServiceReport.Exceptions.AppID.ServiceReport, "Prompting for an attachment using the general Add Attachment command");
            ShowAddAttachmentDialog();
            return true;
        }

        /// <summary>
        /// Show Model Copy File Dialogue
        /// </summary>
        private bool ShowAddAttachmentDialog()
        {
			// Lets the user pick one or more files, starting in the last folder used, and adds
			// each. An added file stores its folder as the next start folder; a failed one shows
			// the attach-error label followed directly by the path. Gives false on cancel or on an
			// exception, which is logged under the Integrator application id.
			System.IO.FileInfo fileDetails;
			string strErrorMsg;

            try
            {
                OpenFileDialog fileDlg = new OpenFileDialog();
                fileDlg.InitialDirectory = RegHelper.GetLastGenericAttachPath();
                fileDlg.Filter = FILE_DIALOG_FILTER;
                // FilterIndex is 1-based, so 1 selects "All files"; the second filter entry lists
                // only SIS parts files.
                fileDlg.FilterIndex = 1;
                // RestoreDirectory puts the process's current directory back after the dialog
                // closes.
                fileDlg.RestoreDirectory = true;
                fileDlg.Multiselect = true;
                fileDlg.Title = LanguageManager.GetBaseLanguageLabel(ADD_ATTACH_TITLE);

                if (fileDlg.ShowDialog() == DialogResult.OK)
                {
                    Cursor.Current = Cursors.WaitCursor;
                    ExceptionWriter.WriteInfoToDBLog(Bellatec.ServiceReport.Exceptions.AppID.ServiceReport, "Preparing to add " + fileDlg.FileNames.Length + " attachment files");
					foreach (string strFilename in fileDlg.FileNames)
					{
						if (AddAttachmentFile(strFilename))
						{
							fileDetails = new System.IO.FileInfo(strFilename);
							RegHelper.SetLastGenericAttachPath(fileDetails.DirectoryName);
						}
						else
						{
							strErrorMsg = LanguageManager.GetBaseLanguageLabel(ERR_MSG_ATTACH_FILE);
							strErrorMsg += strFilename;
							MsgBox.Show(strErrorMsg, "Service Report", MsgBoxButtons.OK);
						}
					}
					Cursor.Current = Cursors.Default;
					return true;
				}
                else
                {
                    return false;
                }
            }
            catch (System.Exception e)
            {
                ExceptionWriter.WriteToDBLog(Bellatec.ServiceReport.Exceptions.AppID.Integrator, LogLevel.GENERAL_ERROR, System.Reflection.MethodBase.GetCurrentMethod().Name, e.Message);
                return false;
            }
        }

        /// <summary>
        /// Routes a file by its lower-cased extension: SIS parts files to the parts section, the
        /// three other "-to-servicereport" kinds to application data, anything else to general
        /// attachments. For example "a.b.SIS-TO-SERVICEREPORT" has extension
        /// ".sis-to-servicereport" after ToLower and goes to the parts section. A missing file
        /// gives false.
        /// </summary>
        public bool AddAttachmentFile(string strAttachmentFile)
        {
            try
            {
                ExceptionWriter.WriteInfoToDBLog(Bellatec.ServiceReport.Exceptions.AppID.ServiceReport, "Adding the following attachment file: " + strAttachmentFile);
                if (!System.IO.File.Exists(strAttachmentFile))
                {
                    return false;
                }
                System.IO.FileInfo fileDetails = new System.IO.FileInfo(strAttachmentFile);

                bool blnResult = false;

                switch (fileDetails.Extension.ToLower())
                {
                case ".sis-to-servicereport":
                    blnResult = mPartsUC.AddAttachmentFile(strAttachmentFile);
                    break;
                case ".et-to-servicereport":
                case ".ta-to-servicereport":
                case ".dt-to-servicereport":
                    blnResult = mApplicationDataUC.AddAttachmentFile(strAttachmentFile);
                    break;


                default:
                    blnResult = mAttachmentsUC.AddAttachmentFile(strAttachmentFile);
                    break;
                }
                return blnResult;
            }
            catch (System.Exception e)
            {
                ExceptionWriter.WriteToDBLog(Bellatec.ServiceReport.Exceptions.AppID.Integrator, LogLevel.GENERAL_ERROR, System.Reflection.MethodBase.GetCurrentMethod().Name, e.Message);
                return false;
            }
        }

        /// <summary>
		/// gives return control to the current control on right click
		/// </summary>
        private Control GetFocusedControl()
        {
            // The focused control is the active control of the innermost container below this one
            // (user32's GetFocus is not there under Mono).
            Control focusedControl = this.ActiveControl;
            // For example, when this control's active control is the labor section, a UserControl
            // and so a ContainerControl, the loop moves to that section's own active control,
            // stopping at the first control that is not a container or has no active control.
            while (focusedControl is ContainerControl && ((ContainerControl)focusedControl).ActiveControl != null)
            {
                focusedControl = ((ContainerControl)focusedControl).ActiveControl;
            }
            return focusedControl;
        }

        /// <summary>
        /// stops edit on report sections
        /// </summary>
		private void EndEdit()
		{
			// IsDirty, SaveToDB, GenerateXMLForPrinting and the other entry points call this
			// before reading the work order, so a value still in an editor reaches its business
			// object first.
			try
            {
                Control currentControl = null;

                // Take current controll if any
                currentControl = GetFocusedControl();
                // Activating the heading and focusing back makes the focused editor validate and
                // commit its pending value, then each section ends its grid edits. Any exception
                // stops the remaining sections and is only logged.
                mReportHeadingUC.Select();
                if (currentControl != null)
                {
                    currentControl.Focus();
                }

				mReportHeaderUC.EndEdit();
                mTruckUC.EndEdit();
                msegmentInfoUC.EndEdit();
                mPartCausingFailureUC.EndEdit();
                mLaborUC.EndEdit();
                mMiscCostsUC.EndEdit();
				mMileageUC.EndEdit();
				mRepairBackgroundUC.EndEdit();
				mWorkOrderClosingUC.EndEdit();
				mAdditionalOpportunitiesUC.EndEdit();
                mPartsUC.EndEdit();
                mAttachmentsUC.EndEdit();
                mApplicationDataUC.EndEdit();
			}
			catch (System.Exception e)
            {
                ExceptionWriter.WriteToDBLog(Bellatec.ServiceReport.Exceptions.AppID.ServiceReport, LogLevel.GENERAL_ERROR, System.Reflection.MethodBase.GetCurrentMethod().Name, e.Message);
                return;
            }
		}

		/// <summary>
		/// Lets the host size the control; a failure is logged as a UI error and gives false.
		/// </summary>
		public bool SetHeightWidth (int height,int width)
		{
			try
			{
				this.Height = height;
				this.Width = width;
				return true;
			}
			catch (System.Exception e)
            {
                ExceptionWriter.WriteToDBLog(Bellatec.ServiceReport.Exceptions.AppID.ServiceReport, LogLevel.UI_ERROR, System.Reflection.MethodBase.GetCurrentMethod().Name, e.Message);
				return false;
			}
		}

        /// <summary>
        /// Set Report Heading
        /// </summary>
        /// <param name="modelNo">Model Number</param>
        /// <param name="workOrder">Work Order Number</param>
        /// <param name="serialNo">Serial Number</param>
        private void SetReportHeading(string modelNo, string workOrder, string serialNo)
        {
            // Each heading line is the current-language label, " : ", then the value; model "X5"
            // gives the model label followed by " : X5".
            this.mReportHeadingUC.ModelNumber = LanguageManager.GetCurrentLanguageLabel(STR_MODEL) + " : " +
                modelNo;
            this.mReportHeadingUC.SerialNumber = LanguageManager.GetCurrentLanguageLabel(STR_SERIALNO) +
                " : " + serialNo;
            this.mReportHeadingUC.WorkOrder = LanguageManager.GetCurrentLanguageLabel(STR_WORKORDER) +
                " : " + workOrder;
        }

        #region neighbor view pagedown/up functionality
        // After adding atleast two controls on this Parent User control section, the shortcut keys to page up/down stops working
        // And 'Next' and 'Prior' mentioned within Values of Keys represent page-down and page-up respectively.
        protected override bool ProcessCmdKey(ref Message msg, Keys keyData)
        {
            // Scrolls the sections panel by 200 for Page Down and Page Up and by 20 for two Ctrl
            // combinations, then always passes the key on to the base, so the focused control
            // still receives it.
            int nonefieldvalue = 200; // amount of smooth View on Page up and Down.
            int fieldvalue = 20; // amount of smooth view In fields.
            switch (keyData)
            {
                case (Keys.Next): // page down
                    // Page Down moves only when a full step fits: with Value 900 and Maximum 1000
                    // the step would reach 1100, so nothing scrolls.
                    if (mSectionsPanel.VerticalScroll.Value + nonefieldvalue <= mSectionsPanel.VerticalScroll.Maximum)
                    {
                        int newValue = mSectionsPanel.VerticalScroll.Value + nonefieldvalue;
                        this.mSectionsPanel.VerticalScroll.Value = newValue;  
                        this.mSectionsPanel.VerticalScroll.Value = newValue;
                    }
                    break;
                case (Keys.Prior): // page up
                    // Page Up stops at the top: from Value 150 the step would reach -50, so the
                    // value is set to 0.
                    if (mSectionsPanel.VerticalScroll.Value - nonefieldvalue >= 0)
                    {
                        int newValue = mSectionsPanel.VerticalScroll.Value - nonefieldvalue;
                        mSectionsPanel.VerticalScroll.Value = newValue;
                        mSectionsPanel.VerticalScroll.Value = newValue;
                    }
                    else
                    {
                        this.mSectionsPanel.VerticalScroll.Value = 0;
                    }
                    break;
                // The below 3 conditions are for  viewing in all the fields in the drop down fields
                case (Keys.Control | Keys.Space | Keys.RButton | Keys.MButton):  // ctrl + space + right - down
                    // Space, RButton and MButton add up to the value of Keys.Up, so this case is
                    // Ctrl+Up; it scrolls up by 20 when that stays at or above 0.
                    if (mSectionsPanel.VerticalScroll.Value - fieldvalue >= 0)
                    {
                        int newValue = mSectionsPanel.VerticalScroll.Value - fieldvalue;
                        mSectionsPanel.VerticalScroll.Value = newValue;
                        mSectionsPanel.VerticalScroll.Value = newValue;
                    }
                    break;
                case (Keys.Control | Keys.Space | Keys.Back ): // ctrl + space + Backspace
                    // Space plus Back equals Keys.Down, so this case is Ctrl+Down; it scrolls down
                    // by 20 when that stays within Maximum.
                    if (mSectionsPanel.VerticalScroll.Value + fieldvalue <= mSectionsPanel.VerticalScroll.Maximum)
                    {
                        int newValue = mSectionsPanel.VerticalScroll.Value + fieldvalue;
                        this.mSectionsPanel.VerticalScroll.Value = newValue;
                        this.mSectionsPanel.VerticalScroll.Value = newValue;
                    }
                    break;
                case (Keys.Control | Keys.Space | Keys.LButton | Keys.RButton | Keys.MButton): // ctrl + space + down
                    // LButton, RButton, MButton and Space add up to Keys.Right, so Ctrl+Right is
                    // matched here and left to the base handling.
                    break;
            }
            return base.ProcessCmdKey(ref msg, keyData);
        }
        #endregion

        /// <summary>
        /// reads named XML file
        /// </summary>
        /// <returns>returns report file(xml) contents as a string</returns>
        private string ReadReportFile()
        {
            //modify the string to remove control characters.
            string residueString;
            // The reader honours a byte order mark of another encoding, and it starts at the
            // stream's current position, the beginning right after OpenReport opened it.
            StreamReader sr = new StreamReader(this.reportFileStream, System.Text.Encoding.UTF8,true);
            // The reader is not disposed, because disposing a StreamReader closes its stream and
            // would end the hold reportFileStream keeps on the file.
            residueString = sr.ReadToEnd();
            // XML 1.0 does not allow the character with code 6, so every one is removed before the
            // text is parsed.
            residueString = residueString.Replace(Convert.ToChar(6).ToString(), string.Empty);

            return residueString;
        }

		/// <summary>
		/// Handles global exceptions in the application and writes them to the database log
		/// </summary>
		private void Application_ThreadException( object sender, System.Threading.ThreadExceptionEventArgs e )
		{
			// Logs an unhandled UI-thread exception as "source:declaring type.method" with message
			// and stack trace; handling this event keeps Windows Forms from showing its own error
			// dialog.
			System.Exception ex = e.Exception;
			string strMethodData = ex.Source +
				":" + ex.TargetSite.DeclaringType +
				"." + ex.TargetSite.Name;
			String strMessage = "Application_ThreadException: " + ex.Message + "\n" + ex.StackTrace;
            // Write to database
            ExceptionWriter.WriteToDBLog(Bellatec.ServiceReport.Exceptions.AppID.ServiceReport, LogLevel.GENERAL_ERROR, strMethodData, strMessage);
        }

        /// <summary>
        /// Find writable file name from file system
        /// </summary>
        private string FindWritableFilename(string basePath, string extension)
        {
            // Tries the plain name, then "-1", "-2" and so on until one opens exclusively; if
            // report.pdf and report-1.pdf are both held open, report-2.pdf is returned.
            string fileName = basePath + extension;

            int suffix = 0;
            bool fileIsWritable = true;
            do
            {
                string suffixString = (suffix > 0) ? "-" + suffix.ToString() : "";
                fileName = basePath + suffixString + extension;
                if (FileIsWritable(fileName))
                {
                    fileIsWritable = true;
                }
                else
                {
                    fileIsWritable = false;
                }
                suffix++;
            }
            while (fileIsWritable == false);
            return fileName;
        }

        /// <summary>
        /// Check file is writable to file system
        /// </summary>
        private bool FileIsWritable(string fileName)
        {
            // OpenOrCreate creates an empty file when none exists, so the chosen name exists on
            // disk once this returns true. Any exception, not only a sharing violation, counts as
            // not writable.
            System.IO.FileStream newStream;
            try
            {
                newStream = new System.IO.FileStream(fileName, System.IO.FileMode.OpenOrCreate, System.IO.FileAccess.ReadWrite, System.IO.FileShare.None);
            }
            catch
            {
                return false;
            }
            newStream.Close();
            return true;
        }

        /// <summary>
        /// Shows system information
        /// </summary>
        public bool ShowSystemInfo()
        {
            // Shows a support dialog with the time, install and database paths, file versions and
            // timestamps of RptServer.exe and servicereport.dll, the unsaved sections, and the UI
            // culture and OS language. A missing executable or DLL makes GetVersionInfo throw,
            // which is logged and gives false with no dialog.
            try
            {
                this.EndEdit();
                string strMessage = "";
                DateTime time = System.DateTime.Now;
                string strTime = time.ToString();
                string strAppPath = RegHelper.GetProgramFilesExecutablesFolder();
                string strXMLFile = strAppPath + "RptServer.exe";
                string strDllFile = strAppPath + "servicereport.dll";
                string strDatabaseLocation = RegHelper.GetDBLocation();
                System.Diagnostics.FileVersionInfo verInfoXML = System.Diagnostics.FileVersionInfo.GetVersionInfo(strXMLFile);
                System.Diagnostics.FileVersionInfo verInfoDll = System.Diagnostics.FileVersionInfo.GetVersionInfo(strDllFile);
                System.IO.FileInfo xmlFile = new System.IO.FileInfo(strXMLFile);
                System.IO.FileInfo dllFile = new System.IO.FileInfo(strDllFile);
                System.IO.FileInfo dbFile = new System.IO.FileInfo(strDatabaseLocation);

                string dirtysections = "Unsaved sections: ";
                if (mWorkOrderManager.CurrentWorkOrder.ReportHeader.IsDirty == true)
                {
                    dirtysections += "Report Header, ";
                }
                if (mWorkOrderManager.CurrentWorkOrder.Truck.IsDirty == true)
                {
                    dirtysections += "Truck, ";
                }
                if (mWorkOrderManager.CurrentWorkOrder.SegmentInfo.IsDirty == true)
                {
                    dirtysections += "Segment Info, ";
                }
                if (mWorkOrderManager.CurrentWorkOrder.Segment.IsDirty == true)
                {
                    dirtysections += "Segment, ";
                }
                if (mWorkOrderManager.CurrentWorkOrder.Segment.PCFSection.IsDirty == true)
                {
                    dirtysections += "Part Causing Failure, ";
                }
                if (mWorkOrderManager.CurrentWorkOrder.Segment.LaborSection.IsDirty == true)
                {
                    dirtysections += "Labor, ";
                }
                if (mWorkOrderManager.CurrentWorkOrder.Segment.MiscCostsSection.IsDirty == true)
                {
                    dirtysections += "Misc Costs, ";
                }
                if (mWorkOrderManager.CurrentWorkOrder.Segment.MileageSection.IsDirty == true)
                {
                    dirtysections += "Mileage, ";
                }
                if (mWorkOrderManager.CurrentWorkOrder.RepairBackground.IsDirty == true)
                {
                    dirtysections += "Repair Background, ";
                }
                if (mWorkOrderManager.CurrentWorkOrder.WorkOrderClosing.IsDirty == true)
                {
                    dirtysections += "Work Order Closing, ";
                }
                if (mWorkOrderManager.CurrentWorkOrder.AdditionalOpportunities.IsDirty == true)
                {
                    dirtysections += "Additional Opportunities, ";
                }
                if (mWorkOrderManager.CurrentWorkOrder.Segment.PartsSection.IsDirty == true)
                {
                    dirtysections += "Parts, ";
                }
                if (mWorkOrderManager.CurrentWorkOrder.ApplicationData.IsDirty == true)
                {
                    dirtysections += "Application Data, ";
                }
                if (mWorkOrderManager.CurrentWorkOrder.Attachments.IsDirty == true)
                {
                    dirtysections += "Attachments, ";
                }
                // The trailing separator is cut: "Unsaved sections: Labor, Parts, " becomes
                // "Unsaved sections: Labor, Parts"; with nothing unsaved the prefix stands alone.
                if (dirtysections.EndsWith(", "))
                {
                    dirtysections = dirtysections.Substring(0, dirtysections.Length - 2);
                }

                System.Globalization.CultureInfo currentCulture = System.Threading.Thread.CurrentThread.CurrentUICulture;
                string displayName = currentCulture.DisplayName;
                String lcid = mReportPreferences.GetCurrentOSLanguage();

                strMessage += "Service Report System Information:\n\n";

                strMessage += "Current time: " + strTime + "\n\n";
                strMessage += "Application location: " + RegHelper.GetAppLocation() + "\n\n";
                strMessage += "Database location: " + strDatabaseLocation + "\n";
                strMessage += "Database timestamp: " + dbFile.LastWriteTime + "\n\n";
                strMessage += "RptServer EXE version: " + verInfoXML.FileVersion + "\n";
                strMessage += "RptServer EXE timestamp: " + xmlFile.LastWriteTime + "\n\n";
                strMessage += "ServiceReport DLL version: " + verInfoDll.FileVersion + "\n";
                strMessage += "ServiceReport DLL timestamp: " + dllFile.LastWriteTime + "\n\n";
                strMessage += "File is unsaved: " + this.IsDirty().ToString() + "\n";
                strMessage += dirtysections + "\n\n";
                strMessage += "Current language is: " + displayName + "\n";
                strMessage += "LCID is: " + lcid;



                MessageBox.Show(strMessage, "Service Report",
                    MessageBoxButtons.OK, MessageBoxIcon.Information);
                return true;
            }
            catch (System.Exception e)
            {
                ExceptionWriter.WriteToDBLog(Bellatec.ServiceReport.Exceptions.AppID.ServiceReport, LogLevel.GENERAL_ERROR, System.Reflection.MethodBase.GetCurrentMethod().Name, e.Message);
                return false;
            }
        }

        /// <summary>
        /// Saves the application settings and leaves the integrator service
        /// </summary>
        public bool ServerClosing()
        {
            // Saves the section expansion states before leaving the integrator; it returns true,
            // and an exception from either call reaches the host.
            ExceptionWriter.WriteInfoToDBLog(Bellatec.ServiceReport.Exceptions.AppID.ServiceReport, "Unsubscribing from the integrator service");
            SaveApplicationSettings();
            this.subscribeService.Leave();
            return true;
        }

        // event handler for updating the integrator service
        private void UpdateHeaderRptService(object sender, PropertyChangedEventArgs e)
        {
            // Copies the changed header property into the integrator structure and sends the whole
            // structure with Update; a property name not listed still sends an Update with
            // unchanged values. Each change also writes an info line to the database log.
            ExceptionWriter.WriteInfoToDBLog(Bellatec.ServiceReport.Exceptions.AppID.ServiceReport, "Updating the integrator service with report header value changes");
            try
            {
                switch (e.PropertyName)
                {
                    case PRP_WORKORDER:
                        this.currentSRdataStructure.WorkorderNumber = this.mReportHeaderUC.WorkOrder;
                        break;
                    case PRP_SERIALNUMBER:
                        this.currentSRdataStructure.Serialnumber = this.mReportHeaderUC.Serialnumber;
                        break;
                    case PRP_SERVICEDATE:
                        this.currentSRdataStructure.Servicedate = this.mReportHeaderUC.Servicedate;
                        break;
                    case PRP_EMPLOYEEID:
                        this.currentSRdataStructure.EmployeeId = this.mReportHeaderUC.EmployeeId;
                        break;
                    case PRP_CUSTOMERNAME:
                        this.currentSRdataStructure.Customername = this.mReportHeaderUC.Customer;
                        break;
                    default:
                        break;
                }
                this.subscribeService.Update(this.currentSRdataStructure);
            }
            catch (System.Exception exc)
            {
                ExceptionWriter.WriteToDBLog(Bellatec.ServiceReport.Exceptions.AppID.ServiceReport, LogLevel.SERVICE_ERROR, System.Reflection.MethodBase.GetCurrentMethod().Name, exc.Message);
            }
        }

        // accessor for the subscription ID
        public string GetServiceReportID()
        {
            // Returns the random id set in the constructor, which stays the same across every new
            // or opened report.
            return currentSRdataStructure.SRUniqueID;
        }
        
        // respond to parts data added events
        public void ReceivePartsDataAddedEvent(object sender, Bellatec.ServiceReport.UserControls.PartsDataAddedEventArgs e)
        {
            //and the user preference is set (true by default
            if(mReportPreferences.ImportSISHeaderInfo)
            {
                // Serial number, model and work order from the added parts data reach the header
                // only when the ImportSISHeaderInfo preference is on.
                this.mReportHeaderUC.ReceiveNewHeaderInfoFromSIS(e.SerialNumber,e.Model,e.WorkOrder);
            }
        }

        /// <summary>
        /// Each section's saved state is read in its own try, so one missing or unreadable setting
        /// leaves just that section as it was.
        /// </summary>
        public void LoadApplicationSettings()
        {
            try
            {
                this.mReportHeaderUC.Expanded = Bellatec.ServiceReport.Properties.Settings.Default.SectionExpandedReportHeaderInfo;
            }
            catch (Exception)
            {
                // do nothing
            }
            try
            {
                this.mTruckUC.Expanded = Bellatec.ServiceReport.Properties.Settings.Default.SectionExpandedTruckInfo;
            }
            catch (Exception)
            {
                // do nothing
            }
            try
            {
                this.msegmentInfoUC.Expanded = Bellatec.ServiceReport.Properties.Settings.Default.SectionExpandedSegmentInfo;
            }
            catch (Exception)
            {
                // do nothing
            }
            try
            {
                this.mPartCausingFailureUC.Expanded = Bellatec.ServiceReport.Properties.Settings.Default.SectionExpandedPartCausingFailure;
            }
            catch (Exception)
            {
                // do nothing
            }
            try
            {
                this.mLaborUC.Expanded = Bellatec.ServiceReport.Properties.Settings.Default.SectionExpandedLabor;
            }
            catch (Exception)
            {
                // do nothing
            }
            try
            {
                this.mMiscCostsUC.Expanded = Bellatec.ServiceReport.Properties.Settings.Default.SectionExpandedMiscellaneousCosts;
            }
            catch (Exception)
            {
                // do nothing
            }
            try
            {
                this.mMileageUC.Expanded = Bellatec.ServiceReport.Properties.Settings.Default.SectionExpandedMileage;
            }
            catch (Exception)
            {
                // do nothing
            }
            try
            {
                this.mRepairBackgroundUC.Expanded = Bellatec.ServiceReport.Properties.Settings.Default.SectionExpandedRepairBackground;
            }
            catch (Exception)
            {
                // do nothing
            }
            try
            {
                this.mWorkOrderClosingUC.Expanded = Bellatec.ServiceReport.Properties.Settings.Default.SectionExpandedWorkorderClosing;
            }
            catch (Exception)
            {
                // do nothing
            }
            try
            {
                this.mAdditionalOpportunitiesUC.Expanded = Bellatec.ServiceReport.Properties.Settings.Default.SectionExpandedAdditionalOpportunities;
            }
            catch (Exception)
            {
                // do nothing
            }
            try
            {
                this.mPartsUC.Expanded = Bellatec.ServiceReport.Properties.Settings.Default.SectionExpandedParts;
            }
            catch (Exception)
            {
                // do nothing
            }
            try
            {
                this.mApplicationDataUC.Expanded = Bellatec.ServiceReport.Properties.Settings.Default.SectionExpandedApplicationData;
            }
            catch (Exception)
            {
                // do nothing
            }
            try
            {
                this.mAttachmentsUC.Expanded = Bellatec.ServiceReport.Properties.Settings.Default.SectionExpandedFileAttachments;
            }
            catch (Exception)
            {
                // do nothing
            }
        }

        /// <summary>
        /// Writes all 13 section states and persists them with Save, so LoadApplicationSettings
        /// finds them on the next load.
        /// </summary>
        public void SaveApplicationSettings()
        {
            Bellatec.ServiceReport.Properties.Settings.Default.SectionExpandedReportHeaderInfo = this.mReportHeaderUC.Expanded;
            Bellatec.ServiceReport.Properties.Settings.Default.SectionExpandedTruckInfo = this.mTruckUC.Expanded;
            Bellatec.ServiceReport.Properties.Settings.Default.SectionExpandedSegmentInfo = this.msegmentInfoUC.Expanded;
            Bellatec.ServiceReport.Properties.Settings.Default.SectionExpandedPartCausingFailure = this.mPartCausingFailureUC.Expanded;
            Bellatec.ServiceReport.Properties.Settings.Default.SectionExpandedLabor = this.mLaborUC.Expanded;
            Bellatec.ServiceReport.Properties.Settings.Default.SectionExpandedMiscellaneousCosts = this.mMiscCostsUC.Expanded;
            Bellatec.ServiceReport.Properties.Settings.Default.SectionExpandedMileage = this.mMileageUC.Expanded;
            Bellatec.ServiceReport.Properties.Settings.Default.SectionExpandedRepairBackground = this.mRepairBackgroundUC.Expanded;
            Bellatec.ServiceReport.Properties.Settings.Default.SectionExpandedWorkorderClosing = this.mWorkOrderClosingUC.Expanded;
            Bellatec.ServiceReport.Properties.Settings.Default.SectionExpandedAdditionalOpportunities = this.mAdditionalOpportunitiesUC.Expanded;
            Bellatec.ServiceReport.Properties.Settings.Default.SectionExpandedParts = this.mPartsUC.Expanded;
            Bellatec.ServiceReport.Properties.Settings.Default.SectionExpandedApplicationData = this.mApplicationDataUC.Expanded;
            Bellatec.ServiceReport.Properties.Settings.Default.SectionExpandedFileAttachments = this.mAttachmentsUC.Expanded;

            Bellatec.ServiceReport.Properties.Settings.Default.Save();
        }

        #endregion
    }
}
