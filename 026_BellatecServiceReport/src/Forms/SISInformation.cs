/*
 * Imports an orders-and-parts XML file into a DataSet and assigns each order a segment of the
 * service report, then hands the converted data to the report's parts section. Load picks the
 * file, strips HEADER tags, reads it and checks its session, then MatchSISSegments fills the added
 * REPORTSEGMENT column from each order's own SEGMENT value. If IsMappingValid finds every
 * remaining order mapped, SetPartAndPCFData exports the data at once and the form closes without
 * user input. Otherwise SetDataBinding shows the orders with a segment combo so the user can map,
 * delete orders or add segments. OK repeats the same check-and-export, and OnClosing blocks any
 * non-Cancel close while an order is unmapped. PartsFileName and ReportSegment must be set before
 * the form loads.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Text;
using System.Windows.Forms;
using System.Data.Common;
using System.IO;
using System.Text.RegularExpressions;
using System.Diagnostics;
using System.Globalization;
using System.Reflection;
using Bellatec.ServiceReport;
using Bellatec.ServiceReport.Forms;
using Bellatec.ServiceReport.Utility;
using Bellatec.ServiceReport.Exceptions;
using Bellatec.ServiceReport.BusinessLayer;

namespace Bellatec.ServiceReport.Forms
{
    /// <summary>
    /// Shows SIS information and allows a user to map SIS orders to service report segments.
    /// </summary>
    internal class SISInformation : System.Windows.Forms.Form
    {
		#region Constants
        /// <summary>
        /// The LBL_ and ERR_MSG_ values are lookup keys passed to
        /// LanguageManager.GetBaseLanguageLabel or MsgBox.Show, not display text.
        /// </summary>
        private const string LBL_CAPTION = "str-10950";
        private const string LBL_ORDER_INFO = "str-10951";
        private const string LBL_DEL_ORDER = "str-12005";
        private const string LBL_NEW_SEG = "str-10953";
        private const string LBL_OK = "str-12002";
        private const string LBL_CANCEL = "str-12006";
        private const string LBL_ORDERS = "str-7138";
        private const string LBL_PARTS = "str-7139";
        private const string LBL_GRP_NAME = "str-679";
        private const string LBL_GRP_NUMBER = "str-678";
        private const string LBL_PART_NAME = "str-675";
        private const string LBL_NOTE = "str-10954";
        private const string LBL_PART_NUMBER = "str-674";
        private const string LBL_OPERATION = "str-723";
        private const string LBL_ORDER_ID = "str-697";
        private const string LBL_QTY = "str-768";
        private const string LBL_SEGMENT = "str-722";
        /// <summary>
        /// Same key as LBL_SEGMENT, so gtcSegment and gccSegment get the same header label.
        /// </summary>
        private const string LBL_RPT_SEGMENT = "str-722";
        private const string LBL_SERIAL_NO = "str-580";
        private const string LBL_SMCS = "str-701";
        private const string LBL_WORKORDER = "str-721";
        private const string ERR_MSG_ORDERMAPPING = "str-9201";
        private const string ERR_MSG_DELORDER = "str-10902";
        private const string ERR_MSG_DUPLICATESEGMENTNAME = "str-10903";
        private const string ERR_MSG_ADDSEGMENT = "str-10904";
        private const string ERR_MSG_GETTINGSISINFO = "str-10905";
        private const string ERR_MSG_SISSERVICEREPMISMATCH = "str-10906";
        private const string ERR_MSG_PARTSINFO = "str-10907";
        private const string ERR_MSG_AREYOUSURE = "str-10201";
        private const string ERR_MSG_INVALIDSEGNAME = "str-9230";
        private const string ERR_MSG_ADD_SEGMENT_EXISTS = "str-9253";
        /// <summary>
        /// TXT_ values are literal texts passed straight to InputBox without a language lookup.
        /// </summary>
        private const string TXT_ENTER_SEG_NAME = "Enter segment name";
        private const string TXT_SEG_NAME = "Segment Name";
        #endregion
		#region Data members
        /// <summary>
        /// Tables read from the file; the code expects a first table holding SESSIONID, a PARTSLIST
        /// table of orders and a PARTDETAILS table of parts linked by the relation
        /// PARTSLIST_PARTDETAILS. Load adds REPORTSEGMENT to PARTSLIST to hold the chosen report
        /// segment of each order.
        /// </summary>
        private DataSet dsSIS;
        /// <summary>
        /// Single ReportSegment column; btnNewSegment_Click adds one row per segment name it
        /// creates.
        /// </summary>
        private DataTable dtReportSegments;
        /// <summary>
        /// Session filter for the file; while it is empty, Load accepts a file with any SESSIONID.
        /// </summary>
        private StringBuilder mstrSession;
        /// <summary>
        /// The service report's segment model: it suggests and adds segments, supplies
        /// SegmentTableView for the combo column and receives the exported data through
        /// PartsSection.
        /// </summary>
        private Bellatec.ServiceReport.BusinessLayer.Segment mSegment;
        private System.ComponentModel.Container components = null;
		/// <summary>
		/// Label for parts.
		/// </summary>
        private System.Windows.Forms.Label lblParts;
		/// <summary>
		/// Label for orders.
		/// </summary>
        private System.Windows.Forms.Label lblOrders;
		/// <summary>
		/// Button for creating new segments.
		/// </summary>
        private System.Windows.Forms.Button btnNewSegment;
		/// <summary>
		/// Button for deleting orders.
		/// </summary>
        private System.Windows.Forms.Button btnDeleteOrder;
		/// <summary>
		/// OK button.
		/// </summary>
        private System.Windows.Forms.Button btnOK;
		/// <summary>
		/// Cancel button.
		/// </summary>
        private System.Windows.Forms.Button btnCancel;
		/// <summary>
		/// DataGridView that shows the orders list.
		/// </summary>
        private System.Windows.Forms.DataGridView dgvOrders;
		/// <summary>
		/// DataGridView that shows the orderdetails list.
		/// </summary>
        private System.Windows.Forms.DataGridView dgvOrderDetails;
		/// <summary>
		/// OrderID DataGridViewTextBoxColumn.
		/// </summary>
        private System.Windows.Forms.DataGridViewTextBoxColumn gtcOrderID;
		/// <summary>
		/// WorkOrder DataGridViewTextBoxColumn.
		/// </summary>
        private System.Windows.Forms.DataGridViewTextBoxColumn gtcWorkOrder;
		/// <summary>
		/// Segment DataGridViewTextBoxColumn.
		/// </summary>
        private System.Windows.Forms.DataGridViewTextBoxColumn gtcSegment;
		/// <summary>
		/// Operation DataGridViewTextBoxColumn.
		/// </summary>
        private System.Windows.Forms.DataGridViewTextBoxColumn gtcOperation;
		/// <summary>
		/// Notes DataGridViewTextBoxColumn.
		/// </summary>
        private System.Windows.Forms.DataGridViewTextBoxColumn gtcNotes;
		/// <summary>
		/// Serial DataGridViewTextBoxColumn.
		/// </summary>
        private System.Windows.Forms.DataGridViewTextBoxColumn gtcSerialNumber;
		/// <summary>
		/// ORDERREC segment DataGridViewComboBoxColumn.
		/// </summary>
        private System.Windows.Forms.DataGridViewComboBoxColumn gccSegment;
		/// <summary>
		/// PARTS Name DataGridViewTextBoxColumn.
		/// </summary>
        private System.Windows.Forms.DataGridViewTextBoxColumn gtcName;
		/// <summary>
		/// Parts group number datagridview.
		/// </summary>
        private System.Windows.Forms.DataGridViewTextBoxColumn gtcNumber;
		/// <summary>
		/// Parts qty datagridview.
		/// </summary>
        private System.Windows.Forms.DataGridViewTextBoxColumn gtcQty;
		/// <summary>
		/// Parts SMCS datagridview.
		/// </summary>
        private System.Windows.Forms.DataGridViewTextBoxColumn gtcSMCS;
		/// <summary>
		/// Parts Notes datagridview.
		/// </summary>
        private System.Windows.Forms.DataGridViewTextBoxColumn gtcNote;
		/// <summary>
		/// Parts group name datagridview.
		/// </summary>
        private System.Windows.Forms.DataGridViewTextBoxColumn gtcGroupName;
		/// <summary>
		/// Group box for labels.
		/// </summary>
        private System.Windows.Forms.GroupBox grpOrderInfo;
		/// <summary>
		/// Replacement parts group number datagridview.
		/// </summary>
        private System.Windows.Forms.DataGridViewTextBoxColumn gtcGroupNumber;
        #endregion
		#region Properties
        /// <summary>
        /// The session string
        /// </summary>
        public string Session
        {
            // Returns everything appended so far.
            get { return this.mstrSession.ToString(); }
            // Appends rather than replaces, so setting "A" and then "B" makes the getter return
            // "AB".
            set { this.mstrSession.Append(value); }
        }
        /// <summary>
        /// The reportsegment.
        /// </summary>
        public Bellatec.ServiceReport.BusinessLayer.Segment ReportSegment
        {
            // Write-only; MatchSISSegments, btnNewSegment_Click, SetDataBinding and
            // SetPartAndPCFData all dereference it, so it must be set before Load runs.
            set { mSegment = value; }
        }
        #endregion
        #region Member variables
         /// <summary>
        /// Parts file
        /// </summary>
        private string partsFileName;
        /// <summary>
        /// Created with the form so it already exists when SetDataBinding assigns its source and
        /// when HandleDataGridViewError casts the combo column's DataSource back to BindingSource.
        /// </summary>
        private System.Windows.Forms.BindingSource bindingSourceSegment = new BindingSource();
        #endregion
        #region Properties
        /// <summary>
        /// Parts file
        /// </summary>
        public string PartsFileName
        {
            // Load reads its Length, so it must be set to a non-null value; an empty string makes
            // Load use the file name from RegHelper instead.
            set { this.partsFileName = value; }
        }
        #endregion

        /// <summary>
        /// Ctor.
        /// </summary>
        public SISInformation()
        {
            //
            // Required for Windows Form Designer support
            //
            InitializeComponent();
            // Created after InitializeComponent because the designer code does not build this
            // table.
            this.dtReportSegments = new DataTable();
            // use a table to link the segments from the report with those already in SIS,
            // as they are not guaranteed to be the same
            this.dtReportSegments.Columns.Add("ReportSegment");

            // Starts empty, which disables the session check until Session is set.
            mstrSession = new StringBuilder("");
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose( bool disposing )
        {
            // Only managed components are released, and only on an explicit Dispose.
            if( disposing )
            {
                if( components != null )
                    components.Dispose();
            }
            base.Dispose( disposing );
        }

        /// <summary>
		/// Loads the xml and tries to synchronize the Orders to the Segments in the service report.
		/// </summary>
        private void SISInformation_Load(object sender, System.EventArgs e)
        {
            // Labels are set before any file handling, so they are localized even when the form
            // closes straight away.
            this.SetLabels();
            
            try
            {
                // load and read in the file containing SIS orders info
                string strCurrentFilename;
                
                // An explicitly given file wins; the registry value is only the fallback.
                if (this.partsFileName.Length > 0)
                {
                    strCurrentFilename = this.partsFileName;
                }
                else
                {
                    strCurrentFilename = RegHelper.GetSISFileName();
                }
                // A missing file is not an error: the form simply closes and nothing is imported.
                if (File.Exists(strCurrentFilename))
                {
                    this.dsSIS = new DataSet();
                    string strXMLToRead;
                    using (StreamReader strmRdr1 = new StreamReader(strCurrentFilename))
                    {
                        strXMLToRead = strmRdr1.ReadToEnd();
                    }
                    // Removing only the tags keeps their content, so the elements inside HEADER
                    // are read as direct children of HEADER's parent instead of forming a separate
                    // HEADER table.
                    strXMLToRead = strXMLToRead.Replace("<HEADER>", "");
                    strXMLToRead = strXMLToRead.Replace("</HEADER>", "");
                    // ReadXml infers the schema: columns are strings, and nested elements produce
                    // relations named Parent_Child with Parent_Id key columns, which gives names
                    // such as PARTSLIST_PARTDETAILS and PARTSLIST_Id used later.
                    this.dsSIS.ReadXml(new StringReader(strXMLToRead));

                    // The first row of the first table must carry SESSIONID; with a session set, a
                    // file from another session is not imported.
                    if (this.mstrSession.Length == 0
                        || this.dsSIS.Tables[0].Rows[0]["SESSIONID"].ToString().Equals(this.mstrSession.ToString()))
                    {
                        // all partsrecords need to have their specific segment,
                        // this will be appended later to the reporting XML
                        this.dsSIS.Tables["PARTSLIST"].Columns.Add("REPORTSEGMENT");

                        // With fewer than three tables there is no PARTDETAILS, so one is built
                        // with the columns later code renames or binds to.
                        if (dsSIS.Tables.Count < 3)
                        {
                            //For SIS 1.0 only the Orderinfo table was created and PARTDETAILS table was not created
                            //Create the PARTDETAILS table
                            this.dsSIS.Tables.Add("PARTDETAILS");
                            this.dsSIS.Tables["PARTDETAILS"].Columns.Add("PARTNAME");
                            this.dsSIS.Tables["PARTDETAILS"].Columns.Add("PARTNUMBER");
                            this.dsSIS.Tables["PARTDETAILS"].Columns.Add("PARTQTY");
                            this.dsSIS.Tables["PARTDETAILS"].Columns.Add("PARTSMCS");
                            this.dsSIS.Tables["PARTDETAILS"].Columns.Add("PARTNOTE");
                            this.dsSIS.Tables["PARTDETAILS"].Columns.Add("PARTGROUPNAME");
                            this.dsSIS.Tables["PARTDETAILS"].Columns.Add("PARTGROUPNUMBER");
                            this.dsSIS.Tables["PARTDETAILS"].Columns.Add("PARTSLIST_Id");
                        }
                        
                        //Add ORDERID column to the PARTDETAILS table of SIS.xml 1.0
                        //Note:-Just to point out how the Base machine code retrieves the 
                        //correlated orderid in case of more than one orders
                        //for a service report and without this column in part.xml it defaults to first order
                        this.dsSIS.Tables["PARTDETAILS"].Columns.Add("ORDERID");

                        // before showing edit form we must fix orders AND parts lists XML elements
                        // that had empty REPORT segment element.
                        // Old SIS-based parts lists sometimes didn't write REPORT segment element.
                        // We use SEGMENT element then.
                        this.MatchSISSegments();

                        // if every SIS orderinfo record has his report segment set
                        // we can just add parts to the service report, that's all		
                        if (this.IsMappingValid())
                        {
                            // add parts to the service report
                            this.SetPartAndPCFData();
                            // Everything was mapped automatically, so the parts are already
                            // exported and the dialog ends before it is shown; OnClosing lets this
                            // through because IsMappingValid is true.
                            this.Close();
                        }
                        else
                        {
                            // smth has no distinct mapping - entire parts list must see the user, and he must resolve contradictions
                            this.SetDataBinding();
                        }
                    }
                    else
                    {
                        // Session mismatch: the form closes without importing anything.
                        this.Close();
                    }
                }
                else
                {
                    this.Close();
                }
            }
            catch (Exception exc)
            {
                // The failure is logged and the form closed, then the exception goes on to whoever
                // opened the form.
                ExceptionWriter.WriteToDBLog(MsgSource.UI, MsgLevel.Error, MethodInfo.GetCurrentMethod().Name, exc.Message);
                this.Close();
                throw exc;
            }
        }
		/// <summary>
		/// Sets the screen labels.
		/// </summary>
        private void SetLabels()
        {
            // The caption is a literal string, not one of the label keys.
            this.Text = "Service Report";
            this.grpOrderInfo.Text = LanguageManager.GetBaseLanguageLabel(SISInformation.LBL_ORDER_INFO);
            this.btnDeleteOrder.Text = LanguageManager.GetBaseLanguageLabel(SISInformation.LBL_DEL_ORDER);
            this.btnNewSegment.Text = LanguageManager.GetBaseLanguageLabel(SISInformation.LBL_NEW_SEG);
            this.btnOK.Text = LanguageManager.GetBaseLanguageLabel(SISInformation.LBL_OK);
            
            this.btnCancel.Text = LanguageManager.GetBaseLanguageLabel(SISInformation.LBL_CANCEL);
            this.lblOrders.Text = LanguageManager.GetBaseLanguageLabel(SISInformation.LBL_ORDERS);
            this.lblParts.Text = LanguageManager.GetBaseLanguageLabel(SISInformation.LBL_PARTS);
            // gtcNotes (orders grid) and gtcNote (parts grid) share the LBL_NOTE label.
            this.gtcNotes.HeaderText = LanguageManager.GetBaseLanguageLabel(SISInformation.LBL_NOTE);
            this.gtcGroupName.HeaderText = LanguageManager.GetBaseLanguageLabel(SISInformation.LBL_GRP_NAME);
            this.gtcGroupNumber.HeaderText = LanguageManager.GetBaseLanguageLabel(SISInformation.LBL_GRP_NUMBER);
            this.gtcName.HeaderText = LanguageManager.GetBaseLanguageLabel(SISInformation.LBL_PART_NAME);
            this.gtcNote.HeaderText = LanguageManager.GetBaseLanguageLabel(SISInformation.LBL_NOTE);
            this.gtcNumber.HeaderText = LanguageManager.GetBaseLanguageLabel(SISInformation.LBL_PART_NUMBER);
            this.gtcOperation.HeaderText = LanguageManager.GetBaseLanguageLabel(SISInformation.LBL_OPERATION);
            this.gtcOrderID.HeaderText = LanguageManager.GetBaseLanguageLabel(SISInformation.LBL_ORDER_ID);
            this.gtcQty.HeaderText = LanguageManager.GetBaseLanguageLabel(SISInformation.LBL_QTY);
            this.gtcSegment.HeaderText = LanguageManager.GetBaseLanguageLabel(SISInformation.LBL_RPT_SEGMENT);
            this.gccSegment.HeaderText = LanguageManager.GetBaseLanguageLabel(SISInformation.LBL_RPT_SEGMENT);
            this.gtcSerialNumber.HeaderText = LanguageManager.GetBaseLanguageLabel(SISInformation.LBL_SERIAL_NO);
            this.gtcSMCS.HeaderText = LanguageManager.GetBaseLanguageLabel(SISInformation.LBL_SMCS);
            this.gtcWorkOrder.HeaderText = LanguageManager.GetBaseLanguageLabel(SISInformation.LBL_WORKORDER);
        }
        # region Widows Form Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(Bellatec.ServiceReport.Forms.SISInformation));
            this.dgvOrders = new System.Windows.Forms.DataGridView();
            this.gccSegment = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.gtcOrderID = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.gtcWorkOrder = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.gtcSerialNumber = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.gtcSegment = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.gtcOperation = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.gtcNotes = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.dgvOrderDetails = new System.Windows.Forms.DataGridView();
            this.gtcName = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.gtcNumber = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.gtcQty = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.gtcSMCS = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.gtcNote = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.gtcGroupName = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.gtcGroupNumber = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.btnNewSegment = new System.Windows.Forms.Button();
            this.btnDeleteOrder = new System.Windows.Forms.Button();
            this.btnOK = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.dsSIS = new System.Data.DataSet();
            this.grpOrderInfo = new System.Windows.Forms.GroupBox();
            this.lblParts = new System.Windows.Forms.Label();
            this.lblOrders = new System.Windows.Forms.Label();
            ((System.ComponentModel.ISupportInitialize)(this.dgvOrders)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.dgvOrderDetails)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.dsSIS)).BeginInit();
            this.grpOrderInfo.SuspendLayout();
            this.SuspendLayout();
            // 
            // dgvOrders
            // 
            this.dgvOrders.DataMember = "";
            this.dgvOrders.Location = new System.Drawing.Point(16, 47);
            this.dgvOrders.Name = "dgvOrders";
            this.dgvOrders.Size = new System.Drawing.Size(630, 113);
            this.dgvOrders.TabIndex = 0;
            this.dgvOrders.SelectionMode = DataGridViewSelectionMode.RowHeaderSelect;
            this.dgvOrders.ColumnHeadersDefaultCellStyle.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
            this.dgvOrders.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnKeystrokeOrF2;
            this.dgvOrders.MultiSelect = false;
            this.dgvOrders.AutoGenerateColumns = false;
            this.dgvOrders.CellValidating += new System.Windows.Forms.DataGridViewCellValidatingEventHandler(this.dgvOrders_CellValidating);
            this.dgvOrders.CellValidated += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvOrders_CellValidated);
            this.dgvOrders.DataError += new System.Windows.Forms.DataGridViewDataErrorEventHandler(this.dgvOrders_DataError);
            this.dgvOrders.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.gccSegment,
            this.gtcOrderID,
            this.gtcWorkOrder,
            this.gtcSerialNumber,
            this.gtcSegment,
            this.gtcOperation,
            this.gtcNotes});
            this.dgvOrders.AllowUserToAddRows = false;
            this.dgvOrders.AllowUserToDeleteRows = false;
            // 
            // gccSegment
            // 
            this.gccSegment.HeaderText = "Report Segment";
            this.gccSegment.DataPropertyName = "ReportSegment";
            this.gccSegment.Width = 75;
            // 
            // gtcOrderID
            // 
            this.gtcOrderID.HeaderText = "Order ID";
            this.gtcOrderID.DataPropertyName = "OrderID";
            this.gtcOrderID.ReadOnly = true;
            this.gtcOrderID.Width = 75;
            // 
            // gtcWorkOrder
            // 
            this.gtcWorkOrder.HeaderText = "Work Order";
            this.gtcWorkOrder.DataPropertyName = "WorkOrder";
            this.gtcWorkOrder.ReadOnly = true;
            this.gtcWorkOrder.Width = 75;
            // 
            // gtcSerialNumber
            // 
            this.gtcSerialNumber.HeaderText = "Serial Number";
            this.gtcSerialNumber.DataPropertyName = "SerialNumber";
            this.gtcSerialNumber.ReadOnly = true;
            this.gtcSerialNumber.Width = 75;
            // 
            // gtcSegment
            // 
            this.gtcSegment.HeaderText = "Segment";
            this.gtcSegment.DataPropertyName = "Segment";
            this.gtcSegment.ReadOnly = true;
            this.gtcSegment.Width = 75;
            // 
            // gtcOperation
            // 
            this.gtcOperation.HeaderText = "Operation";
            this.gtcOperation.DataPropertyName = "operation";
            this.gtcOperation.ReadOnly = true;
            this.gtcOperation.Width = 75;
            // 
            // gtcNotes
            // 
            this.gtcNotes.HeaderText = "Notes";
            this.gtcNotes.DataPropertyName = "Notes";
            this.gtcNotes.ReadOnly = true;
            this.gtcNotes.Width = 250;
            // 
            // dgvOrderDetails
            // 
            this.dgvOrderDetails.Location = new System.Drawing.Point(16, 191);
            this.dgvOrderDetails.Name = "dgvOrderDetails";
            this.dgvOrderDetails.ColumnHeadersDefaultCellStyle.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
            this.dgvOrderDetails.ReadOnly = true;
            this.dgvOrderDetails.Size = new System.Drawing.Size(630, 129);
            this.dgvOrderDetails.TabIndex = 1;
            this.dgvOrderDetails.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.gtcName,
            this.gtcNumber,
            this.gtcQty,
            this.gtcSMCS,
            this.gtcNote,
            this.gtcGroupName,
            this.gtcGroupNumber});
            this.dgvOrderDetails.AllowUserToAddRows = false;
            this.dgvOrderDetails.AllowUserToDeleteRows = false;
            // 
            // gtcName
            // 
            this.gtcName.HeaderText = "Name";
            this.gtcName.DataPropertyName = "PARTNAME";
            this.gtcName.ReadOnly = true;
            this.gtcName.Width = 150;
            // 
            // gtcNumber
            //
            this.gtcNumber.HeaderText = "Number";
            this.gtcNumber.DataPropertyName = "PARTNUMBER";
            this.gtcNumber.ReadOnly = true;
            this.gtcNumber.Width = 50;
            // 
            // gtcQty
            // 
            this.gtcQty.HeaderText = "Qty";
            this.gtcQty.DataPropertyName = "PARTQTY";
            this.gtcQty.ReadOnly = true;
            this.gtcQty.Width = 40;
            // 
            // gtcSMCS
            // 
            this.gtcSMCS.HeaderText = "SMCS";
            this.gtcSMCS.DataPropertyName = "PARTSMCS";
            this.gtcSMCS.ReadOnly = true;
            this.gtcSMCS.Width = 40;
            // 
            // gtcNote
            // 
            this.gtcNote.HeaderText = "Note";
            this.gtcNote.DataPropertyName = "PARTNOTE";
            this.gtcNote.ReadOnly = true;
            this.gtcNote.Width = 250;
            // 
            // gtcGroupName
            // 
            this.gtcGroupName.HeaderText = "Group Name";
            this.gtcGroupName.DataPropertyName = "PARTGROUPNAME";
            this.gtcGroupName.ReadOnly = true;
            this.gtcGroupName.Width = 75;
            // 
            // gtcGroupNumber
            // 
            this.gtcGroupNumber.HeaderText = "Group Number";
            this.gtcGroupNumber.DataPropertyName = "PARTGROUPNUMBER";
            this.gtcGroupNumber.ReadOnly = true;
            this.gtcGroupNumber.Width = 75;
            // 
            // btnNewSegment
            // 
            this.btnNewSegment.Location = new System.Drawing.Point(84, 340);
            this.btnNewSegment.Name = "btnNewSegment";
            this.btnNewSegment.Size = new System.Drawing.Size(138, 23);
            this.btnNewSegment.TabIndex = 2;
            this.btnNewSegment.Text = "New Segment";
            this.btnNewSegment.Click += new System.EventHandler(this.btnNewSegment_Click);
            // 
            // btnDeleteOrder
            // 
            this.btnDeleteOrder.Location = new System.Drawing.Point(228, 340);
            this.btnDeleteOrder.Name = "btnDeleteOrder";
            this.btnDeleteOrder.Size = new System.Drawing.Size(136, 23);
            this.btnDeleteOrder.TabIndex = 3;
            this.btnDeleteOrder.Text = "Delete Order";
            this.btnDeleteOrder.Click += new System.EventHandler(this.btnDeleteOrder_Click);
            // 
            // btnOK
            // 
            this.btnOK.Location = new System.Drawing.Point(370, 340);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(138, 23);
            this.btnOK.TabIndex = 4;
            this.btnOK.Text = "OK";
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.Location = new System.Drawing.Point(514, 340);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(138, 23);
            this.btnCancel.TabIndex = 6;
            this.btnCancel.Text = "Cancel";
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // dsSIS
            // 
            this.dsSIS.DataSetName = "SIS";
            this.dsSIS.Locale = new System.Globalization.CultureInfo("en-US");
            // 
            // grpOrderInfo
            // 
            this.grpOrderInfo.Controls.Add(this.lblParts);
            this.grpOrderInfo.Controls.Add(this.lblOrders);
            this.grpOrderInfo.Location = new System.Drawing.Point(8, 8);
            this.grpOrderInfo.Name = "grpOrderInfo";
            this.grpOrderInfo.Size = new System.Drawing.Size(644, 320);
            this.grpOrderInfo.TabIndex = 5;
            this.grpOrderInfo.TabStop = false;
            this.grpOrderInfo.Text = "Parts Order Information";
            // 
            // lblParts
            // 
            this.lblParts.AutoSize = true;
            this.lblParts.Location = new System.Drawing.Point(10, 162);
            this.lblParts.Name = "lblParts";
            this.lblParts.Size = new System.Drawing.Size(50, 17);
            this.lblParts.TabIndex = 1;
            this.lblParts.Text = "Parts List";
            // 
            // lblOrders
            // 
            this.lblOrders.AutoSize = true;
            this.lblOrders.Location = new System.Drawing.Point(10, 22);
            this.lblOrders.Name = "lblOrders";
            this.lblOrders.Size = new System.Drawing.Size(95, 17);
            this.lblOrders.TabIndex = 0;
            this.lblOrders.Text = "Order Information";
            // 
            // SISInformation
            // 
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 14);
            this.ClientSize = new System.Drawing.Size(658, 370);
            this.ControlBox = false;
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.btnDeleteOrder);
            this.Controls.Add(this.btnNewSegment);
            this.Controls.Add(this.dgvOrderDetails);
            this.Controls.Add(this.dgvOrders);
            this.Controls.Add(this.grpOrderInfo);
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "SISInformation";
            this.ShowInTaskbar = false;
            this.Text = "SISInformation";
            this.Closing += new System.ComponentModel.CancelEventHandler(this.OnClosing);
            this.Load += new System.EventHandler(this.SISInformation_Load);
            ((System.ComponentModel.ISupportInitialize)(this.dgvOrders)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.dgvOrderDetails)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.dsSIS)).EndInit();
            this.grpOrderInfo.ResumeLayout(false);
            this.ResumeLayout(false);

        }
        #endregion
		/// <summary>
		/// Commits the edited value of the report segment combo box.
		/// </summary>
        private void dgvOrders_CellValidating(object sender, System.Windows.Forms.DataGridViewCellValidatingEventArgs e)
        {
            // gccSegment is the first column in the orders grid, so its display index and column
            // index are both 0 and this matches only the segment combo.
            if (e.ColumnIndex == this.gccSegment.DisplayIndex)
            {
                // Writing the edited value into the cell pushes the chosen segment into
                // REPORTSEGMENT straight away, so IsMappingValid sees it even if the user clicks
                // OK without leaving the cell.
                this.dgvOrders.CurrentCell.Value = this.dgvOrders.CurrentCell.EditedFormattedValue;
            }
        }
		#region Event handlers
		/// <summary>
		/// DialogResult is set to OK here.
		/// </summary>
        private void btnOK_Click(object sender, System.EventArgs e)
        {
            // check if all orders have the segments mapped
            if (this.IsMappingValid())
            {
                // SetPartAndPCFData logs and rethrows; catching it here keeps the dialog open with
                // DialogResult unchanged.
                try
                {
                    this.SetPartAndPCFData();
                }
                catch (Exception)
                {
                    MsgBox.Show(SISInformation.ERR_MSG_PARTSINFO, MsgBoxButtons.OK);
                    return;
                }
                // Setting DialogResult closes the modal form, which runs OnClosing and its mapping
                // check again.
                this.DialogResult = System.Windows.Forms.DialogResult.OK;
            }
            else
            {
                // At least one remaining order has no report segment yet.
                MsgBox.Show(SISInformation.ERR_MSG_ORDERMAPPING, MsgBoxButtons.OK);
            }
        }
		/// <summary>
		/// DialogResult is set to Cancel here.
		/// </summary>
        private void btnCancel_Click(object sender, System.EventArgs e)
        {
            // OnClosing returns early for Cancel, so the user can leave with unmapped orders.
            this.DialogResult = System.Windows.Forms.DialogResult.Cancel;
        }
		/// <summary>
		/// Deletes an order from the DataSet and Grids.
		/// </summary>
        private void btnDeleteOrder_Click(object sender, System.EventArgs e)
        {
            // Both buttons need a selected order; with an empty grid they do nothing.
            if (this.dgvOrders.CurrentRow == null)
            {
                return;
            }
            DialogResult result = MsgBox.Show(ERR_MSG_AREYOUSURE, MsgBoxButtons.YesNo);
            if (result == DialogResult.Yes)
            {
                try
                {
                    // Rows.Remove takes the row out of the table instead of marking it Deleted, so
                    // IsMappingValid and the export no longer see the order.
                    this.dsSIS.Tables["PARTSLIST"].Rows.Remove(((DataRowView)this.dgvOrders.CurrentRow.DataBoundItem).Row);
                }
                catch (Exception exc)
                {
                    ExceptionWriter.WriteToDBLog(MsgSource.UI, MsgLevel.Error, MethodInfo.GetCurrentMethod().Name, exc.Message);
                    // Logged, then passed on to the WinForms event dispatcher.
                    throw exc;
                }
            }
        }
		/// <summary>
		/// Launches an InputBox to get the user input and creates the segment in this and the service report.
		/// </summary>
        private void btnNewSegment_Click(object sender, System.EventArgs e)
        {
            // A selected order is required, although the new segment is not tied to that row.
            if (this.dgvOrders.CurrentRow == null)
            {
                return;
            }

            // The name the segment model offers as the next free one, shown as the InputBox
            // default.
            string suggestedSegmentName = mSegment.GetNewAvailableSegmentName();
            InputBoxResult ibr = InputBox.Show(TXT_ENTER_SEG_NAME, TXT_SEG_NAME, suggestedSegmentName);
            if (ibr.OK)
            {
                try
                {
                    //We have to check for availability of the segment here
                    String uniqueName = ValidationHelper.MakeValidSegmentName(ibr.Text);
                    // MakeValidSegmentName returns an empty string when the input cannot become a
                    // valid segment name.
                    if (uniqueName != String.Empty)
                    {
                        // Both the typed text and its normalized form are logged, because they can
                        // differ.
                        ExceptionWriter.WriteInfoToDBLog(MsgSource.UserAction, "Adding a segment: [" + ibr.Text + "->" + uniqueName + "][" + ibr.Desc + "]");
                        // Throws AlreadyExistsException for an existing name, which jumps to the
                        // handler below and skips the row updates.
                        this.mSegment.AddSegment(uniqueName, ibr.Desc);
                        // Only unmapped orders get the new segment. With three orders where two
                        // already have segments, just the third one is set; mapped orders keep
                        // their choice.
                        foreach (DataRow rowParts in this.dsSIS.Tables["PARTSLIST"].Rows)
                        {
                            if (rowParts.RowState != DataRowState.Deleted)
                            {
                                if (rowParts["REPORTSEGMENT"].ToString() == "")
                                {
                                    rowParts["REPORTSEGMENT"] = uniqueName;
                                }
                            }
                        }
                        DataRow dr = this.dtReportSegments.NewRow();
                        dr["ReportSegment"] = uniqueName;
                        this.dtReportSegments.Rows.Add(dr);
                    }
                    else
                    {
                        MsgBox.Show(ERR_MSG_INVALIDSEGNAME, MsgBoxButtons.OK);
                        // The message is already shown; the throw only sends the case to the
                        // general handler below so it is logged.
                        throw new Exception("Invalid segment name entered.");
                    }
                }
                catch (AlreadyExistsException exc)
                {
                    // The name already exists in the report, so no order is changed.
                    MsgBox.Show(ERR_MSG_ADD_SEGMENT_EXISTS, MsgBoxButtons.OK);
                    ExceptionWriter.WriteToDBLog(MsgSource.Segment, MsgLevel.Error, MethodInfo.GetCurrentMethod().Name, exc.Message);
                }
                catch (Exception exc)
                {
                    // Other failures are only logged; the user sees nothing beyond any message
                    // already shown and the dialog stays open.
                    ExceptionWriter.WriteToDBLog(MsgSource.Segment, MsgLevel.Error, MethodInfo.GetCurrentMethod().Name, exc.Message);
                }
            }
        }
        #endregion
		/// <summary>
		/// Sets the data binding of the data grids with the DataSet.
		/// </summary>
        private void SetDataBinding()
        {
            try
            {
                // Display and value are both SegmentNo, so picking a segment stores its number
                // text in REPORTSEGMENT.
                this.bindingSourceSegment.DataSource = mSegment.SegmentTableView;
                this.gccSegment.DataSource = this.bindingSourceSegment;
                this.gccSegment.DisplayMember = "SegmentNo";
                this.gccSegment.ValueMember = "SegmentNo";

                // AutoGenerateColumns is off, so only the designer columns appear, each bound by
                // its DataPropertyName to a PARTSLIST column.
                this.dgvOrders.DataSource = this.dsSIS.Tables["PARTSLIST"];
                this.dgvOrders.DataMember = string.Empty;
                // New rows are blocked here as well as in the grid, so the only rows are the
                // orders from the file.
                this.dsSIS.Tables["PARTSLIST"].DefaultView.AllowNew = false;
                this.dsSIS.Tables["PARTSLIST"].DefaultView.AllowDelete = true;
                this.dsSIS.Tables["PARTSLIST"].DefaultView.AllowEdit = true;

                // Both grids use the same table as their data source and so share one position;
                // through the relation the parts grid shows only the parts of the order selected
                // in dgvOrders.
                this.dgvOrderDetails.DataSource = this.dsSIS.Tables["PARTSLIST"];
                this.dgvOrderDetails.DataMember = "PARTSLIST_PARTDETAILS";
            }
            catch (Exception exc)
            {
                // Binding failures are only logged; the form then shows without data.
                ExceptionWriter.WriteToDBLog(MsgSource.UI, MsgLevel.Error, MethodInfo.GetCurrentMethod().Name, exc.Message);
            }
        }
		/// <summary>
		/// Ensures that the mapping for all the orders is valid.
		/// </summary>
        private void OnClosing(object sender, System.ComponentModel.CancelEventArgs e)
        {
            // Cancel always closes, whatever the mapping.
            if (this.DialogResult == DialogResult.Cancel)
            {
                return;
            }
            // Any other close, from OK or from Load's own Close, stays blocked while an order
            // lacks a report segment.
            if (!this.IsMappingValid())
            {
                e.Cancel = true;
            }
        }
		/// <summary>
		/// Inserts the parts record in the report.
		/// </summary>
        private void SetPartAndPCFData()
        {
            try
            {
                // The renames below work on a copy, so dsSIS and the grids bound to it keep their
                // original table and column names, and a failed export leaves the form usable.
                DataSet dscopy = new DataSet("PARTORDERRECS");
                dscopy = this.dsSIS.Copy();
                // prepare for conversion to the internal XML format
                dscopy.DataSetName = "PARTORDERRECS";
                // The link from the file root to the orders and its constraint are dropped,
                // leaving orders and parts as the only related tables.
                if (dscopy.Relations.Contains("PARTSFILE_PARTSLIST"))
                {
                    dscopy.Relations.Remove("PARTSFILE_PARTSLIST");
                }
                if (dscopy.Tables["PARTSLIST"].Constraints.Contains("PARTSFILE_PARTSLIST"))
                {
                    dscopy.Tables["PARTSLIST"].Constraints.Remove("PARTSFILE_PARTSLIST");
                }
                if (dscopy.Relations.Contains("PARTSLIST_PARTDETAILS"))
                {
                    // The relation is renamed to match the new table names PARTORDERREC and PART.
                    dscopy.Relations["PARTSLIST_PARTDETAILS"].RelationName = "PARTORDERREC_PART";
                }
                // PARTSLIST becomes PARTORDERREC in the format the parts section expects.
                dscopy.Tables["PARTSLIST"].TableName = "PARTORDERREC";

                // now copy the column REPORTSEGMENT into SEGMENT (and remove the old SEGMENT)
                dscopy.Tables["PARTORDERREC"].Columns.Remove("SEGMENT");
                // The file's own SEGMENT column is removed first because a table cannot hold two
                // columns with the same name; the user's report segment then takes the name
                // SEGMENT.
                dscopy.Tables["PARTORDERREC"].Columns["REPORTSEGMENT"].ColumnName = "SEGMENT";
                // NOTES must exist in the file; if it is missing, the null reference lands in the
                // catch below and the export fails.
                dscopy.Tables["PARTORDERREC"].Columns["NOTES"].ColumnName = "ADDNOTES";

                // finalize renaming the columns into internal representation
                dscopy.Tables["PARTDETAILS"].TableName = "PART";
                dscopy.Tables["PART"].Columns["PARTNAME"].ColumnName = "NAME";
                dscopy.Tables["PART"].Columns["PARTQTY"].ColumnName = "QUANTITY";
                // Columns[name] returns null for a missing column; then an empty column named
                // PARTSMCS is added, otherwise the existing one is renamed SMCS.
                if (dscopy.Tables["PART"].Columns["PARTSMCS"] == null)
                {
                    dscopy.Tables["PART"].Columns.Add(new DataColumn("PARTSMCS", typeof(string)));
                }
                else
                {
                    dscopy.Tables["PART"].Columns["PARTSMCS"].ColumnName = "SMCS";
                }
                // These columns always exist for files without PARTDETAILS, because Load creates
                // them there.
                dscopy.Tables["PART"].Columns["PARTNOTE"].ColumnName = "NOTE";
                dscopy.Tables["PART"].Columns["PARTGROUPNUMBER"].ColumnName = "GROUPID";
                dscopy.Tables["PART"].Columns["PARTGROUPNAME"].ColumnName = "GROUPNAME";

                // parts in the external format have a constraint on ommitted segment.
                // but we already have SEGMENT stored in a part's parent. OrderInfo.segment == part.segment
                // so add SEGMENT column.
                dscopy.Tables["PART"].Columns.Add(new DataColumn("SEGMENT", typeof(string)));

                // send the parts XML to the external format
                mSegment.PartsSection.SetSISData(dscopy);
            }
            catch (Exception exc)
            {
                // Logged here and rethrown unchanged; Load and btnOK_Click decide how the user
                // hears about it.
                ExceptionWriter.WriteToDBLog(MsgSource.UI, MsgLevel.Error, MethodInfo.GetCurrentMethod().Name, exc.Message);
                throw;
            }
        }
		/// <summary>
		/// Sets the report segment of each order from its SIS segment.
		/// </summary>
        private void MatchSISSegments()
        {
            // Runs once after loading, before the mapping check, so that valid SEGMENT values need
            // no user action.
            foreach (DataRow rowParts in this.dsSIS.Tables["PARTSLIST"].Rows)
            {
                if (rowParts.RowState != DataRowState.Deleted)
                {
                    // ToString turns a missing value into an empty string.
                    string SISSegment = rowParts["SEGMENT"].ToString();
					// SEGMENT values are allowed to have *only* this format: A|d{2}
					// so make a valid segment name now
					string uniqueName = ValidationHelper.MakeValidSegmentName(SISSegment);

					// An order whose SEGMENT cannot be made valid keeps an empty REPORTSEGMENT,
					// which makes IsMappingValid fail and the grid appear.
					if (uniqueName != string.Empty)
					{
						try
						{
							// A segment that already exists in the report is reused: the exception
							// is swallowed and the order is still mapped to it, so two orders with
							// the same SEGMENT end up in one report segment.
							this.mSegment.AddSegment(uniqueName, "");
						}
						catch (AlreadyExistsException) { }
						rowParts["REPORTSEGMENT"] = uniqueName;
					}
				}
            }			
        }
		/// <summary>
		/// Checks that every order has a report segment.
		/// </summary>
        private bool IsMappingValid()
        {
            // An empty PARTSLIST counts as valid; the loop does not stop at the first unmapped
            // order, but the outcome is the same.
            bool result = true;
            foreach (DataRow rowParts in this.dsSIS.Tables["PARTSLIST"].Rows)
            {
                // Deleted rows are skipped first because reading a field of a Deleted row throws.
                if (rowParts.RowState != DataRowState.Deleted && rowParts["REPORTSEGMENT"].ToString().Length == 0)
                {
                    result = false;
                }
            }
            return result;
        }

        /// <summary>
        /// Checks whether the text holds only letters and digits.
        /// </summary>
        private bool IsAlphaNumeric(String strText)
        {
            // Only ASCII letters and digits pass: "A01" gives true, "A-01" or "Ä1" gives false,
            // and an empty string gives true.
            foreach (Char chrText in strText)
            {
                if (!((chrText >= 'A' && chrText <= 'Z') || (chrText >= 'a' && chrText <= 'z') || (chrText >= '0' && chrText <= '9')))
                {
                    return false;
                }
            }
            return true;
        }

        /// <summary>
        ///  Shows the datagridview error
        /// </summary>
        private void dgvOrders_DataError(object sender, DataGridViewDataErrorEventArgs anError)
        {
            // All orders grid data errors go through HandleDataGridViewError.
            HandleDataGridViewError(sender, anError);
        }

        /// <summary>
        /// Clears the row error text written by HandleDataGridViewError once a cell in that row
        /// validates.
        /// </summary>
        private void dgvOrders_CellValidated(object sender, DataGridViewCellEventArgs e)
        {
            dgvOrders.Rows[e.RowIndex].ErrorText = String.Empty;
        }

        /// <summary>
        /// Shows the datagridview error contents
        /// </summary>
        protected void HandleDataGridViewError(object sender, DataGridViewDataErrorEventArgs anError)
        {
            // Cancel any whining.
            anError.Cancel = true;
            // Together with Cancel, this suppresses the grid's default error dialog and keeps the
            // exception from escaping.
            anError.ThrowException = false;
            try
            {
                // See what kind of DataGridView raised this error.
                DataGridView dgrd = (DataGridView)sender;

                // Find out about this error.
                int col = anError.ColumnIndex + 1;
                // Indexes are shown 1-based: ColumnIndex 0 and RowIndex 2 read as "row 3, column
                // 1".
                int row = anError.RowIndex + 1;
                // Short text for the row's error icon; the longer text below also holds the grid
                // name, value, context and exception and goes only to the log.
                string msg = "There is an error in row " + row.ToString() +
                    ", column " + col.ToString();

                string str = "There is an error in row " + row.ToString() +
                    ", column " + col.ToString() + " of the datagrid " +
                    dgrd.Name + ".  Value is " +
                    dgrd[anError.ColumnIndex, anError.RowIndex].Value.ToString() +
                    ".  Context: " + anError.Context + ".  ";

                if (anError.Exception != null)
                {
                    str += "Message is '";
                    // There was an exception associated with this error.
                    // Append it to the error text.
                    str += anError.Exception.Message;
                    str += "'";
                }

                // Put the error text into the grid row's ErrorText,
                // in case someone goes looking for it later.
                dgrd.Rows[anError.RowIndex].ErrorText = msg;
                // Logged at Debug level, so the user only sees the row error icon.
                ExceptionWriter.WriteToDBLog(MsgSource.UI, MsgLevel.Debug, MethodInfo.GetCurrentMethod().Name, str);
                // the following section is informative for debugging, no need to comment out on release
                // it's informative only. It tells about the columns data type and datasource (if it is combo box)
                if (dgrd.Columns[anError.ColumnIndex] is DataGridViewComboBoxColumn)
                {
                    // For the segment combo, the allowed values are logged too, to compare with
                    // the value that failed.
                    DataGridViewColumn col1 = (DataGridViewComboBoxColumn)dgrd.Columns[anError.ColumnIndex];
                    if (col1 is DataGridViewComboBoxColumn)
                    {
                        DataGridViewComboBoxColumn cmb = (DataGridViewComboBoxColumn)col1;
                        // The combo columns here get a BindingSource as data source in
                        // SetDataBinding, which is what this cast relies on.
                        BindingSource dt = (BindingSource)cmb.DataSource;
                        if (cmb.ValueMember == "")
                        {
                            ExceptionWriter.WriteToDBLog(MsgSource.UI, MsgLevel.Debug, MethodInfo.GetCurrentMethod().Name, "The column's value member is not set.");
                        }
                        else if (dt == null)
                        {
                            ExceptionWriter.WriteToDBLog(MsgSource.UI, MsgLevel.Debug, MethodInfo.GetCurrentMethod().Name, "The column's bound table is not set.");
                        }
                        else
                        {
                            string values = "";
                            // Builds a list such as "A01|A02|", skipping deleted rows.
                            foreach (DataRowView dr in dt.List)
                            {
                                if (dr.Row.RowState != DataRowState.Deleted)
                                {
                                    values += dr[cmb.ValueMember].ToString() + "|";
                                }
                            }
                            ExceptionWriter.WriteToDBLog(MsgSource.UI, MsgLevel.Debug, MethodInfo.GetCurrentMethod().Name, "Values: " + values);
                        }
                    }
                }
                // end informative section
            }
            catch (Exception exc)
            {
                // Any failure while reporting is logged as a warning and not rethrown, so the
                // grid's error handling never raises an exception itself.
                ExceptionWriter.WriteToDBLog(MsgSource.UI, MsgLevel.Warning, MethodInfo.GetCurrentMethod().Name, exc.Message);
            }
        }
    }
}
