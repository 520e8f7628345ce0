/*
 * Asks where to send an attachment whose path is the first command-line argument: to a service
 * report already running, to a saved report file, or to a new report. When the form is first
 * shown, it disables itself behind a status window, registers with the integrator service under a
 * random id and asks for the running reports. The reply arrives in IntegratorProxyEvent_Raise,
 * which fills a DataTable keyed on SRUniqueID, binds it to the grid and re-enables the form; later
 * join, leave and update notices edit that same table through IntegratorAppCallBackEvent_Raise. OK
 * either sends the attachment through the subscription and waits for the acknowledgement before
 * closing, or starts the report executable found in the registry with the file paths as arguments.
 * Closing the form tells the service this id has left.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Windows.Forms;
using System.IO;
using System.Globalization;
using System.Threading;
using Bellatec.SR.ServiceReportDataStructures;
using Bellatec.SR.IntegratorDLL;
using Bellatec.SR.IntegratorApp.BusinessLayer;
using System.Runtime.Remoting;
using Microsoft.Practices.EnterpriseLibrary.ExceptionHandling;

namespace Bellatec.SR.IntegratorApp
{
    /// <summary>
    /// This class gets the list of service reports that are running.
    /// Displays the list of service reports.
    /// Sends the attachment to selected service report.
    /// </summary>
    public partial class frmSRIntegrator : Form
    {
        #region Constants

        //Properties
        private const string PRP_SRUNIQUEID = "SRUniqueID";
        /// <summary>
        /// These column names must equal ServiceReport property names, because GenerateDataColumns
        /// names each table column after a property; a mismatch makes the row assignments and the
        /// DataBind column lookups throw.
        /// </summary>
        private const string PRP_WORKORDER = "WorkorderNumber";
        private const string PRP_SERIALNUMBER = "Serialnumber";
        private const string PRP_SERVICEDATE = "Servicedate";
        private const string PRP_EMPLOYEEID = "EmployeeId";
        private const string PRP_CUSTOMERNAME = "Customername";
        private const string PRP_FILENAME = "Filename";
        /// <summary>
        /// Grid header captions replace the property names; unlike the control texts, these are not
        /// looked up through LanguageManager.
        /// </summary>
        private const string PRP_WOHeaderText = "Work Order";
        private const string PRP_SNHeaderText = "Serial Number";
        private const string PRP_SDHeaderText = "Service Date";
        private const string PRP_EIHeaderText = "Employee ID";
        private const string PRP_CNHeaderText = "Customer Name";
        private const string PRP_FNHeaderText = "Filename";

        // Labels
        private const string LBL_HEADER = "str-HeaderInfo";

        //Radio Buttons
        private const string RDB_OPEN_RPT = "str-OpenReport";
        /// <summary>
        /// Keys passed to LanguageManager.GetBaseLanguageLabel in SetLabelNames; the text returned
        /// replaces the designer text of each control.
        /// </summary>
        private const string RDB_EXISTING_RPT = "str-ExistingReport";
        private const string RDB_NEW_REPORT = "str-NewReport";

        //Buttons
        private const string BTN_OK = "str-563";
        private const string BTN_CANCEL = "str-564";
        private const string BTN_BROWSE = "str-BtnBrowse";

        // Text String
        private const string LBL_SELECT_REPORT = "str-SelectReport";

        //MessageBox
        private const string ERR_MSG_FORMLOAD = "str-1000";
        /// <summary>
        /// Keys passed to MsgBox.Show. Several constants share a key, so all three radio-button
        /// handlers show the same message, and the missing-attachment and not-sent cases show
        /// another shared one.
        /// </summary>
        private const string ERR_MSG_SELECTIONNOTMADE = "str-1001";
        private const string ERR_MSG_SELECTSR = "str-1002";
        private const string ERR_MSG_ATTACHMENTNOTAVAIL = "str-1003";
        private const string ERR_MSG_BROWSECLICK = "str-1004";
        private const string ERR_MSG_OPENREPORTCLICK = "str-1005";
        private const string ERR_MSG_EXISTINGRPTCLICK = "str-1005";
        private const string ERR_MSG_NEWRPTCLICK = "str-1005";
        private const string ERR_MSG_GETSERVICEREPORTS = "str-1006";
        private const string ERR_MSG_ATTACHMENTNOTSENT = "str-1003";

        // Exception policy
        private const string EXCEPTION_POLICY = "SRIntegratorPolicy";
        #endregion End of Constants

        #region Private Variables

        /// <summary>
        /// Used only as an instance whose property descriptors become the table columns in
        /// GenerateDataColumns.
        /// </summary>
        private ServiceReport currentServiceReport;
        private SubscribeService integratorSubscribe;
        /// <summary>
        /// Scratch fields reused by whichever method is building a column or row; no method reads a
        /// value left behind by another.
        /// </summary>
        private DataColumn dc;
        private DataRow dr;
        /// <summary>
        /// Proxy taken from IntegratorAppProxy.GetInstance; both event handlers of this form are
        /// attached to it in EstablishCommWithService.
        /// </summary>
        IntegratorAppProxy integratorproxysingleton;
        /// <summary>
        /// Signature matching IntegratorProxyEvent_Raise, used to marshal that handler onto the UI
        /// thread with Invoke.
        /// </summary>
        private delegate void IntegratorProxySingleton_IntegratorProxyEvent_Delegate(object sender, Bellatec.SR.IntegratorDLL.IntegratorAppEventArgs e);
        /// <summary>
        /// Single table shared by the list reply and all join, leave and update notices; the grid
        /// is bound to this instance, and its columns and primary key are created on the first
        /// reply.
        /// </summary>
        DataTable dt = new DataTable();
        Random rnd;

        /// <summary>
        /// Identifies this app to the service in IntegratorAppEnter and IntegratorAppExit; it is a
        /// non-negative random integer as text, and being static it is shared by every instance of
        /// the form.
        /// </summary>
        static string IntegratorAppId;
        private bool GetServiceReportsCalled;
        /// <summary>
        /// Read only by the empty-list branch of IntegratorProxyEvent_Raise.
        /// </summary>
        private bool OpenReportSelected;
        /// <summary>
        /// Set by the first join notice and never reset; after that, ControlVisibility stops
        /// forcing the open-report option and DataBind clears the grid selection unless that option
        /// is checked.
        /// </summary>
        private bool AsynchMethodCalled;
        /// <summary>
        /// Status window; the one shown at start is closed by the list reply or by a failed
        /// request, and the "Sending..." one made by OK is closed by a failed acknowledgement or
        /// goes with the form when it closes.
        /// </summary>
        frmStatus formStatus;
        #endregion End of Private Variables

        #region Public Constructor

        /// <summary>
        /// Default constructor for initializing all the components
        /// </summary>
        public frmSRIntegrator()
        {
            // Texts are set after InitializeComponent because the controls must exist first; the
            // looked-up texts overwrite those set by the designer.
            InitializeComponent();
            SetLabelNames();
        }

        #endregion End of Public Constructor

        #region Events

        /// <summary>
        /// Form loads all the controls
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void frmSRIntegrator_Load(object sender, EventArgs e)
        {
            try
            {
                // Clears all three options so none is preselected; OK stays disabled, as set in
                // the designer, until an option handler, a file pick or a grid selection enables
                // it.
                rdb_Existingreport.Checked = false;
                rdb_Openreport.Checked = false;
                rdb_NewReport.Checked = false;
            }
            catch (Exception ex)
            {
                // In this method we are catching the exception and display's the message box.
                ExceptionPolicy.HandleException(ex, EXCEPTION_POLICY);
                MsgBox.Show(ERR_MSG_FORMLOAD, MsgBoxButtons.OK);
            }
        }

        private void frmSRIntegrator_Shown(object sender, EventArgs e)
        {
            try
            {
                // Runs once the form is visible so it can own the status window. The form stays
                // disabled until IntegratorProxyEvent_Raise or the catch in
                // GetRunningServiceReports re-enables it.
                formStatus = new frmStatus();
                formStatus.Show(this);
                this.Enabled = false;
                // Wait cursor and a repaint before the blocking calls to the service, so the
                // disabled form and status window are drawn first.
                Cursor.Current = Cursors.WaitCursor;
                this.Refresh();
                // Connection must be made before the list is requested; if it fails its own catch
                // swallows the error and GetRunningServiceReports retries once when the
                // subscription is still null.
                EstablishCommWithService();
                GetRunningServiceReports();
            }
            catch (Exception ex)
            {
                // In this method we are catching the exception and display's the message box.
                ExceptionPolicy.HandleException(ex, EXCEPTION_POLICY);
                MsgBox.Show(ERR_MSG_FORMLOAD, MsgBoxButtons.OK);
            }
        }

        /// <summary>
        /// OK button click event
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btnOk_Click(object sender, EventArgs e)
        {
            try
            {
                Cursor.Current = Cursors.WaitCursor;
                // Element 0 of GetCommandLineArgs is the program itself, so the attachment path is
                // element 1; with no argument only the not-available message is shown.
                string[] cmdLine = Environment.GetCommandLineArgs();
                // Looked up on every click; an empty string means the registry key or its
                // Directory value is missing, and only the saved-file and new-report branches
                // check it.
                string serviceReportPath = GetServiceReportExePath();
                if (cmdLine.Length > 1)
                {
                    if (rdb_Openreport.Checked == true)
                    {
                        // Sends the attachment to the first selected row's hidden SRUniqueID. The
                        // form does not close here: it waits, disabled behind the status window,
                        // for OnSendAttachmentAck to close it or report failure.
                        DataGridViewSelectedRowCollection dgvSelectedRows = dgv_SRRunning.SelectedRows;
                        if (dgvSelectedRows.Count > 0)
                        {
                            formStatus = new frmStatus();
                            formStatus.lblStatus.Text = "Sending...";
                            formStatus.Show(this);
                            this.Enabled = false;
                            string selected_SRUniqueId = dgvSelectedRows[0].Cells[PRP_SRUNIQUEID].Value.ToString();
                            integratorSubscribe.SendAttachment(selected_SRUniqueId, cmdLine[1]);
                        }
                        else
                        {
                            MsgBox.Show(ERR_MSG_SELECTIONNOTMADE, MsgBoxButtons.OK);
                        }
                    }
                    else if (rdb_Existingreport.Checked == true)
                    {
                        // Needs both a picked file and a known executable path; otherwise the
                        // select-report message is shown and the form stays open.
                        if (txt_filename.Text != "" && serviceReportPath != "")
                        {
                            bool FileOpened = false;
                            // A picked file already open in a running report is matched by an
                            // exact, case-sensitive compare with each row's Filename cell, and the
                            // attachment is sent to every matching row instead of starting the
                            // executable. The form then closes at once without waiting for an
                            // acknowledgement.
                            foreach (DataGridViewRow row in dgv_SRRunning.Rows)
                            {
                                if (row.Cells[PRP_FILENAME].Value.ToString() == txt_filename.Text.ToString())
                                {
                                    FileOpened = true;
                                    string reqUniqueId = row.Cells[PRP_SRUNIQUEID].Value.ToString();
                                    integratorSubscribe.SendAttachment(reqUniqueId, cmdLine[1]);
                                }
                            }
                            if (FileOpened == false)
                            {
                                // Example: file C:\r\a.stw and attachment C:\x.pdf give the
                                // arguments  "C:\r\a.stw "  /a:"C:\x.pdf " , each quoted path
                                // followed by a space inside its closing quote.
                                string strArgs1 = " \"" + txt_filename.Text.Trim() + " \"" + "  /a:\"" + cmdLine[1] + " \"";
                                System.Diagnostics.ProcessStartInfo startInfo1 = new System.Diagnostics.ProcessStartInfo(serviceReportPath, strArgs1);
                                // Without the shell, the process is started directly from the
                                // executable path read from the registry.
                                startInfo1.UseShellExecute = false;
                                System.Diagnostics.Process.Start(startInfo1);
                            }
                            this.Close();
                        }
                        else
                        {
                            MsgBox.Show(ERR_MSG_SELECTSR, MsgBoxButtons.OK);
                        }
                    }
                    else if (rdb_NewReport.Checked == true)
                    {
                        // With no executable path nothing happens and no message is shown, so the
                        // form simply stays open.
                        if (serviceReportPath != "")
                        {
                            // Only the attachment switch is passed, with the same quoting as the
                            // saved-file branch, so the executable opens a new report.
                            string strArgs1 = "  /a:\"" + cmdLine[1] + " \"";
                            System.Diagnostics.ProcessStartInfo startInfo1 = new System.Diagnostics.ProcessStartInfo(serviceReportPath, strArgs1);
                            startInfo1.UseShellExecute = false;
                            System.Diagnostics.Process.Start(startInfo1);
                            this.Close();
                        }
                    }
                }
                else
                {
                    MsgBox.Show(ERR_MSG_ATTACHMENTNOTAVAIL, MsgBoxButtons.OK);
                }
            }
            catch (Exception ex)
            {
                // In this method we are catching the exception and display's the message box.
                ExceptionPolicy.HandleException(ex, EXCEPTION_POLICY);
                MsgBox.Show(ERR_MSG_ATTACHMENTNOTAVAIL, MsgBoxButtons.OK);
            }
            // Reached after every branch and after a caught exception, so the wait cursor never
            // outlives the click.
            Cursor.Current = Cursors.Default;
        }

        /// <summary>
        /// Reads the Directory value under the service report key in HKEY_LOCAL_MACHINE and appends
        /// Executables\RptServer.exe; for example Directory C:\SR gives
        /// C:\SR\Executables\RptServer.exe. A missing key or an empty value returns an empty
        /// string, which callers treat as not installed.
        /// </summary>
        private string GetServiceReportExePath()
        {
            string serviceReportPath;

            Microsoft.Win32.RegistryKey hklmKey = Microsoft.Win32.Registry.LocalMachine;
            Microsoft.Win32.RegistryKey regKey = hklmKey.OpenSubKey(@"SOFTWARE\Bellatec\Service Report");
            if (regKey == null)
            {
                return string.Empty;
            }

            // Get the service report installation directory
            serviceReportPath = regKey.GetValue("Directory", string.Empty).ToString();
            if (serviceReportPath.Length == 0)
            {
                return string.Empty;
            }

            // Append the path (relative to Service Report) of where the exe can be found
            serviceReportPath = System.IO.Path.Combine(serviceReportPath, "Executables", "RptServer.exe");

            return serviceReportPath;
        }

        /// <summary>
        /// Cancel button click event
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btn_Cancel_Click(object sender, EventArgs e)
        {
            try
            {
                // Closing raises FormClosing, which signs this id out of the service.
                this.Close();
            }
            catch (Exception ex)
            {
                ExceptionPolicy.HandleException(ex, EXCEPTION_POLICY);
            }

        }

        /// <summary>
        /// Gets called when the app is closed.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void frmSRIntegrator_FormClosing(object sender, FormClosingEventArgs e)
        {
            try
            {
                // Null when the subscription was never created; otherwise the service is told this
                // id is leaving, also on the success path where OnSendAttachmentAck has already
                // done so.
                if (integratorSubscribe != null)
                {
                    integratorSubscribe.IntegratorAppExit(IntegratorAppId);
                }
            }
            catch (Exception ex)
            {
                ExceptionPolicy.HandleException(ex, EXCEPTION_POLICY);
            }
        }

        /// <summary>
        /// Opens the file dialog for service report (*.stw, *.xml) file selection.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btn_Browse_Click(object sender, EventArgs e)
        {
            try
            {
                // First filter entry, selected by default, accepts both extensions; the other two
                // narrow to one extension each.
                openFileDialog_ExistingRt.Filter = "All Service Report Files (*.stw; *.xml)|*.stw;*.xml|Service Report Files (*.stw)|*.stw|Service Report XML Files (*.xml)|*.xml||";
                // The dialog result is not checked; only a non-empty FileName decides whether the
                // text box is filled and OK enabled.
                openFileDialog_ExistingRt.ShowDialog();
                if (!string.IsNullOrEmpty(openFileDialog_ExistingRt.FileName))
                {
                    txt_filename.Text = openFileDialog_ExistingRt.FileName;
                    btn_Ok.Enabled = true;
                }
            }
            catch (Exception ex)
            {
                // In this method we are catching the exception and display's the message box.
                ExceptionPolicy.HandleException(ex, EXCEPTION_POLICY);
                MsgBox.Show(ERR_MSG_BROWSECLICK, MsgBoxButtons.OK);
            }
        }

        /// <summary>
        /// Checked changed event of Openreport radio button.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void rdb_Openreport_CheckedChanged(object sender, EventArgs e)
        {
            try
            {
                // Checking enables the grid; unchecking clears its selection, which raises
                // SelectionChanged and so disables OK until another option enables it.
                if (rdb_Openreport.Checked)
                {
                    OpenReportSelected = true;
                    dgv_SRRunning.Enabled = true;
                }
                else
                {
                    dgv_SRRunning.Enabled = false;
                    dgv_SRRunning.ClearSelection();
                }
            }
            catch (Exception ex)
            {
                // In this method we are catching the exception and display's the message box.
                ExceptionPolicy.HandleException(ex, EXCEPTION_POLICY);
                MsgBox.Show(ERR_MSG_OPENREPORTCLICK, MsgBoxButtons.OK);
            }
        }

        /// <summary>
        /// Checked changed event of Existingreport radio button.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void rdb_Existingreport_CheckedChanged(object sender, EventArgs e)
        {
            try
            {
                // OK is enabled only when a file has already been picked. Unchecking disables
                // Browse and the text box but leaves OK to the handler of the newly checked
                // option.
                if (rdb_Existingreport.Checked)
                {
                    btn_Browse.Enabled = true;
                    txt_filename.Enabled = true;
                    if (txt_filename.Text != "")
                    {
                        btn_Ok.Enabled = true;
                    }
                    else
                    {
                        btn_Ok.Enabled = false;
                    }
                }
                else
                {
                    btn_Browse.Enabled = false;
                    txt_filename.Enabled = false;
                }
            }
            catch (Exception ex)
            {
                // In this method we are catching the exception and display's the message box.
                ExceptionPolicy.HandleException(ex, EXCEPTION_POLICY);
                MsgBox.Show(ERR_MSG_EXISTINGRPTCLICK, MsgBoxButtons.OK);
            }
        }

        /// <summary>
        /// Checked changed event of NewReport radio button.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void rdb_NewReport_CheckedChanged(object sender, EventArgs e)
        {
            try
            {
                // OK is always allowed for a new report; unchecking disables it, and the newly
                // checked option's handler or a grid selection may enable it again.
                if (rdb_NewReport.Checked)
                {
                    btn_Ok.Enabled = true;
                }
                else
                {
                    btn_Ok.Enabled = false;
                }
            }
            catch (Exception ex)
            {
                // In this method we are catching the exception and display's the message box.
                ExceptionPolicy.HandleException(ex, EXCEPTION_POLICY);
                MsgBox.Show(ERR_MSG_NEWRPTCLICK, MsgBoxButtons.OK);
            }
        }

        /// <summary>
        /// Event when the selection has changed in the datagrid.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void dgv_SRRunning_SelectionChanged(object sender, EventArgs e)
        {
            // OK follows whether any grid row is selected; this also runs when binding or
            // ClearSelection changes the selection, not only on user clicks.
            if (dgv_SRRunning.SelectedRows.Count > 0)
            {
                btn_Ok.Enabled = true;
            }
            else
            {
                btn_Ok.Enabled = false;
            }
        }

        /// <summary>
        /// Event when a row of the datagrid is entered.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void dgv_SRRunning_RowEnter(object sender, DataGridViewCellEventArgs e)
        {
            // Each row entry reruns ControlVisibility, which forces the open-report option while
            // the table has rows and no join notice has arrived.
            ControlVisibility();
        }

        /// <summary>
        /// Fires when the panlel is clicked with the mouse.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void pnlRunningSR_Click(object sender, EventArgs e)
        {
            // Clicking the panel around the grid checks the open-report option, whose handler
            // enables the grid.
            rdb_Openreport.Checked = true;
        }
        #endregion Events

        #region Private Methods

        /// <summary>
        /// Establish the communication with Integrator Service.
        /// </summary>
        private void EstablishCommWithService()
        {
            try
            {
                // The id is drawn fresh on each call, so a retry from GetRunningServiceReports
                // registers under a new id.
                rnd = new Random();
                IntegratorAppId = rnd.Next().ToString();
                integratorproxysingleton = IntegratorAppProxy.GetInstance();
                integratorSubscribe = new SubscribeService(integratorproxysingleton);
                // Both handlers are attached before Connect and IntegratorAppEnter so they are in
                // place before the service can answer. Any failure is only passed to the exception
                // policy, which can leave integratorSubscribe null or created but not connected.
                integratorproxysingleton.IntegratorProxyEvent += new IntegratorAppProxy.IntegratorAppEventHandler(IntegratorProxyEvent_Raise);
                integratorproxysingleton.IntegratorProxyCallBackEvent+=new IntegratorAppProxy.IntegratorAppCallBackEventHandler(IntegratorAppCallBackEvent_Raise);
                integratorSubscribe.Connect();
                integratorSubscribe.IntegratorAppEnter(IntegratorAppId);
            }
            catch (Exception ex)
            {
                ExceptionPolicy.HandleException(ex, EXCEPTION_POLICY);
            }
        }

        /// <summary>
        /// This method gets all the running service reports.
        /// </summary>
        private void GetRunningServiceReports()
        {
            try
            {
                // A null subscription means the first connection failed before it was created; one
                // more attempt is made, and a second failure falls into the catch.
                if (integratorSubscribe != null)
                {
                    integratorSubscribe.GetServiceReports();
                }
                else
                {
                    EstablishCommWithService();
                    integratorSubscribe.GetServiceReports();
                }
            }
            catch (Exception ex)
            {
                ExceptionPolicy.HandleException(ex, EXCEPTION_POLICY);
                // No list will arrive, so the window is handed back here.
                formStatus.Close();
                this.Enabled = true;
                MsgBox.Show(ERR_MSG_GETSERVICEREPORTS, MsgBoxButtons.OK);
                // With an empty table ControlVisibility changes nothing; it acts only when rows
                // remain from an earlier fill.
                ControlVisibility();
            }
        }

        /// <summary>
        /// GetServiceReports async call is collected in this method.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void IntegratorProxyEvent_Raise(object sender, Bellatec.SR.IntegratorDLL.IntegratorAppEventArgs e)
        {
            // Receives the reply to GetServiceReports, with the running reports in e.list. The
            // call is marshalled with Invoke, which blocks the calling thread until the UI thread
            // has run the same handler through its else branch.
            try
            {
                Cursor.Current = Cursors.WaitCursor;
                if (InvokeRequired)
                {
                    IntegratorProxySingleton_IntegratorProxyEvent_Delegate integratorapp_getservicereports_del = new IntegratorProxySingleton_IntegratorProxyEvent_Delegate(IntegratorProxyEvent_Raise);
                    Invoke(integratorapp_getservicereports_del, new object[] { sender, e });
                }
                else
                {
                    // Columns and the primary key are built once, on the first reply; later
                    // replies reuse them.
                    if (dt.Columns.Count == 0)
                    {
                        GenerateDataColumns();
                    }
                    // Each reply replaces the whole table content rather than merging into it.
                    if (dt.Rows.Count > 0)
                    {
                        dt.Rows.Clear();
                    }
                    // An empty list is never bound; if the grid was bound earlier it now shows the
                    // emptied table.
                    if (e.list.Length > 0)
                    {
                        foreach (ServiceReport item in e.list)
                        {
                            dr = dt.NewRow();
                            dr[PRP_SRUNIQUEID] = item.SRUniqueID.ToString();
                            dr[PRP_WORKORDER] = item.WorkorderNumber;
                            dr[PRP_SERIALNUMBER] = item.Serialnumber;
                            dr[PRP_SERVICEDATE] = item.Servicedate;
                            dr[PRP_EMPLOYEEID] = item.EmployeeId;
                            dr[PRP_CUSTOMERNAME] = item.Customername;
                            dr[PRP_FILENAME] = item.Filename;
                            // if there is duplicate rows, dont need to add
                            if (!dt.Rows.Contains(dr[PRP_SRUNIQUEID]))
                                dt.Rows.Add(dr);
                        }
                        GetServiceReportsCalled = true;
                        this.DataBind(dt);
                    }
                    // Closes the start-up status window and re-enables the form whether or not any
                    // report was listed.
                    formStatus.Close();
                    this.Enabled = true;
                    if (e.list.Length > 0)
                    {
                        // Checking the option runs its handler, which enables the grid; focus then
                        // moves to it.
                        rdb_Openreport.Checked = true;
                        rdb_Openreport.Focus();
                    }
                    else
                    {
                        // OpenReportSelected is set only when the open-report option gets checked and
                        // is never cleared. An empty list therefore defaults to the saved-file
                        // option only if open-report was never chosen.
                        if (OpenReportSelected == false)
                        {
                            rdb_Existingreport.Checked = true;
                            // Checking the saved-file option enables Browse through its handler;
                            // the grid is disabled here because the open-report handler does not
                            // run when that option was never checked.
                            dgv_SRRunning.Enabled = false;
                            btn_Browse.Enabled = true;
                            btn_Browse.Focus();
                        }
                    }
                    Cursor.Current = Cursors.Default;
                    this.Refresh();
                }
            }
            catch (Exception exception)
            {
                ExceptionPolicy.HandleException(exception, EXCEPTION_POLICY);
            }
        }

        /// <summary>
        /// Generates column for datagrid
        /// </summary>
        private void GenerateDataColumns()
        {
            // Adds one column per public property of ServiceReport, in descriptor order, each of
            // the default string type. Keying on SRUniqueID lets Rows.Contains detect duplicates
            // in the list reply, and makes adding a second row with the same id throw.
            currentServiceReport = new ServiceReport();
            foreach (PropertyDescriptor prop in TypeDescriptor.GetProperties(currentServiceReport))
            {
                dc = new DataColumn(prop.Name);
                dt.Columns.Add(dc);
            }
            dt.PrimaryKey = new DataColumn[1] { dt.Columns[PRP_SRUNIQUEID] };
        } // End of GenerateDataColumns

        /// <summary>
        /// Bind data to datagridview
        /// </summary>
        /// <param name="dt"></param>
        private void DataBind(DataTable dt)
        {
            try
            {
                // Reassigning the same table on every change reapplies the layout. The id column
                // is hidden, display indices 1 to 6 order the visible columns from work order to
                // filename, and the widths 95+95+90+85+130+198 = 693 fit inside the grid's width
                // of 697. Only the work order column stays sortable.
                if (dt != null)
                {
                    dgv_SRRunning.DataSource = dt;
                    dgv_SRRunning.Columns[PRP_SRUNIQUEID].Visible = false;
                    dgv_SRRunning.Columns[PRP_WORKORDER].DisplayIndex = 1;
                    dgv_SRRunning.Columns[PRP_SERIALNUMBER].DisplayIndex = 2;
                    dgv_SRRunning.Columns[PRP_SERVICEDATE].DisplayIndex = 3;
                    dgv_SRRunning.Columns[PRP_EMPLOYEEID].DisplayIndex = 4;
                    dgv_SRRunning.Columns[PRP_CUSTOMERNAME].DisplayIndex = 5;
                    dgv_SRRunning.Columns[PRP_FILENAME].DisplayIndex = 6;
                    dgv_SRRunning.Columns[PRP_WORKORDER].HeaderText = PRP_WOHeaderText;
                    dgv_SRRunning.Columns[PRP_SERIALNUMBER].HeaderText = PRP_SNHeaderText;
                    dgv_SRRunning.Columns[PRP_SERVICEDATE].HeaderText = PRP_SDHeaderText;
                    dgv_SRRunning.Columns[PRP_EMPLOYEEID].HeaderText = PRP_EIHeaderText;
                    dgv_SRRunning.Columns[PRP_CUSTOMERNAME].HeaderText = PRP_CNHeaderText;
                    dgv_SRRunning.Columns[PRP_FILENAME].HeaderText = PRP_FNHeaderText;
                    dgv_SRRunning.Columns[PRP_SERIALNUMBER].SortMode = DataGridViewColumnSortMode.NotSortable;
                    dgv_SRRunning.Columns[PRP_SERVICEDATE].SortMode = DataGridViewColumnSortMode.NotSortable;
                    dgv_SRRunning.Columns[PRP_EMPLOYEEID].SortMode = DataGridViewColumnSortMode.NotSortable;
                    dgv_SRRunning.Columns[PRP_CUSTOMERNAME].SortMode = DataGridViewColumnSortMode.NotSortable;
                    dgv_SRRunning.Columns[PRP_FILENAME].SortMode = DataGridViewColumnSortMode.NotSortable;
                    dgv_SRRunning.Columns[PRP_WORKORDER].Width = 95;
                    dgv_SRRunning.Columns[PRP_SERIALNUMBER].Width = 95;
                    dgv_SRRunning.Columns[PRP_SERVICEDATE].Width = 90;
                    dgv_SRRunning.Columns[PRP_EMPLOYEEID].Width = 85;
                    dgv_SRRunning.Columns[PRP_CUSTOMERNAME].Width = 130;
                    dgv_SRRunning.Columns[PRP_FILENAME].Width = 198;
                }
                // After a join notice, any selection left by rebinding is cleared and the grid
                // disabled unless the open-report option is checked, so a report the user did not
                // choose cannot enable OK.
                if (AsynchMethodCalled == true && rdb_Openreport.Checked == false)
                {
                    this.dgv_SRRunning.ClearSelection();
                    this.dgv_SRRunning.Enabled = false;
                }
            }
            catch (Exception exception)
            {
                ExceptionPolicy.HandleException(exception, EXCEPTION_POLICY);
            }
        } // End of DataBind

        /// <summary>
        /// Callback method for AsyncMethodCalls
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void IntegratorAppCallBackEvent_Raise(object sender, IntegratorAppCallBackEventArgs e)
        {
            try
            {
                // Notices arrive on a WCF thread; the controls are touched on the UI thread.
                if (InvokeRequired)
                {
                    // BeginInvoke queues the call on the UI thread and returns at once, so the
                    // notifying thread does not wait as it does with the Invoke used for the list
                    // reply.
                    BeginInvoke(new IntegratorAppProxy.IntegratorAppCallBackEventHandler(IntegratorAppCallBackEvent_Raise), sender, e);
                    return;
                }
                Cursor.Current = Cursors.WaitCursor;
                this.Refresh();
                // Only these four notice types are handled; any other value just resets the cursor
                // and repaints.
                switch (e.integratorcallbackType)
                {
                    case IntegratorAppCallBackType.ServiceReportJoined:
                        OnServiceReportJoined(e.serviceReport);
                        break;
                    case IntegratorAppCallBackType.ServiceReportLeft:
                        OnServiceReportLeft(e.serviceReport);
                        break;
                    case IntegratorAppCallBackType.ServiceReportUpdated:
                        OnServiceReportUpdated(e.serviceReport);
                        break;
                    case IntegratorAppCallBackType.SendAttachmentAck:
                        OnSendAttachmentAck(e.returnMessage);
                        break;
                }
            }
            catch (Exception exception)
            {
                ExceptionPolicy.HandleException(exception, EXCEPTION_POLICY);
            }
            // Runs after a caught exception too, so the cursor is always restored.
            Cursor.Current = Cursors.Default;
            this.Refresh();
        }

        /// <summary>
        /// Controls the visibility and the default selection
        /// </summary>
        private void ControlVisibility()
        {
            try
            {
                // Acts only when the table has rows and no join notice has arrived: it checks
                // open-report, disables Browse and enables OK if a row is selected. In every other
                // case nothing changes.
                if (dt.Rows.Count > 0 && AsynchMethodCalled != true)
                {
                    rdb_Openreport.Checked = true;
                    btn_Browse.Enabled = false;
                    if (dgv_SRRunning.SelectedRows.Count > 0)
                    {
                        btn_Ok.Enabled = true;
                    }
                }
            }
            catch (Exception ex)
            {
                ExceptionPolicy.HandleException(ex, EXCEPTION_POLICY);
            }
        }

        /// <summary>
        /// This method sets the language for all labels
        /// </summary>
        private void SetLabelNames()
        {
            try
            {
                // A specific culture is replaced by its neutral parent, e.g. en-US becomes en,
                // whose LCID 9 is formatted as "0009". The invariant culture is not neutral and is
                // its own parent, so it yields "0127".
                CultureInfo culture = System.Threading.Thread.CurrentThread.CurrentUICulture;

                if (!( culture.IsNeutralCulture ))
                {
                   culture = culture.Parent;
                }

                string lcid = culture.LCID.ToString("D4");

                // The base language must be set before any label is read; if a lookup throws, the
                // remaining controls keep their designer text.
                LanguageManager.SetBaseLanguage(lcid);
                this.Text = LanguageManager.GetBaseLanguageLabel(LBL_SELECT_REPORT);
                lbl_Header.Text = LanguageManager.GetBaseLanguageLabel(LBL_HEADER);
                rdb_Existingreport.Text = LanguageManager.GetBaseLanguageLabel(RDB_EXISTING_RPT);
                rdb_NewReport.Text = LanguageManager.GetBaseLanguageLabel(RDB_NEW_REPORT);
                rdb_Openreport.Text = LanguageManager.GetBaseLanguageLabel(RDB_OPEN_RPT);
                btn_Browse.Text = LanguageManager.GetBaseLanguageLabel(BTN_BROWSE);
                btn_Cancel.Text = LanguageManager.GetBaseLanguageLabel(BTN_CANCEL);
                btn_Ok.Text = LanguageManager.GetBaseLanguageLabel(BTN_OK);
            }
            catch (Exception ex)
            {
                ExceptionPolicy.HandleException(ex, EXCEPTION_POLICY);
            }
        }

        #endregion Private Methods

        #region Callback methods for Asyn Methods (Integrator Service)

        public void OnServiceReportJoined(ServiceReport serviceReport)
        {
            try
            {
                // Set first, so even a join that fails below still changes how ControlVisibility
                // and DataBind behave.
                AsynchMethodCalled = true;
                dr = dt.NewRow();
                dr[PRP_SRUNIQUEID] = serviceReport.SRUniqueID.ToString();
                dr[PRP_WORKORDER] = serviceReport.WorkorderNumber;
                dr[PRP_SERIALNUMBER] = serviceReport.Serialnumber;
                dr[PRP_SERVICEDATE] = serviceReport.Servicedate;
                dr[PRP_EMPLOYEEID] = serviceReport.EmployeeId;
                dr[PRP_CUSTOMERNAME] = serviceReport.Customername;
                dr[PRP_FILENAME] = serviceReport.Filename;
                // No duplicate check here: a join for an id already in the table makes Rows.Add
                // throw a constraint error, which the catch logs, leaving the table as it was.
                dt.Rows.Add(dr);
                this.DataBind(dt);
            }
            catch (System.Exception ex)
            {
                ExceptionPolicy.HandleException(ex, EXCEPTION_POLICY);
            }
        }

        public void OnServiceReportUpdated(ServiceReport serviceReport)
        {
            try
            {
                // Replaces the row by deleting and re-adding it, so an updated report moves to the
                // end of the table. For id 42 the filter is SRUniqueID='42'; an unknown id leaves
                // Select empty, indexing it throws, and the catch drops the update.
                if (dt.Rows.Count > 0)
                {
                    dt.Rows.Remove(dt.Select(PRP_SRUNIQUEID + "='" + serviceReport.SRUniqueID + "'")[0]);
                    dr = dt.NewRow();
                    dr[PRP_SRUNIQUEID] = serviceReport.SRUniqueID.ToString();
                    dr[PRP_WORKORDER] = serviceReport.WorkorderNumber;
                    dr[PRP_SERIALNUMBER] = serviceReport.Serialnumber;
                    dr[PRP_SERVICEDATE] = serviceReport.Servicedate;
                    dr[PRP_EMPLOYEEID] = serviceReport.EmployeeId;
                    dr[PRP_CUSTOMERNAME] = serviceReport.Customername;
                    dr[PRP_FILENAME] = serviceReport.Filename;
                    dt.Rows.Add(dr);
                    this.DataBind(dt);
                }
            }
            catch (System.Exception ex)
            {
                ExceptionPolicy.HandleException(ex, EXCEPTION_POLICY);
            }
        }

        public void OnServiceReportLeft(ServiceReport serviceReport)
        {
            try
            {
                // Same filter lookup as for updates; an id not in the table, including any id when
                // the table is empty, throws on indexing and is only logged.
                dt.Rows.Remove(dt.Select(PRP_SRUNIQUEID + "='" + serviceReport.SRUniqueID + "'")[0]);
                this.DataBind(dt);
            }
            catch (Exception ex)
            {
                ExceptionPolicy.HandleException(ex, EXCEPTION_POLICY);
            }
        }

        public void OnSendAttachmentAck(bool returnMessage)
        {
            try
            {
                Cursor.Current = Cursors.WaitCursor;
                this.Refresh();
                // True means the attachment arrived: the app signs out and the form closes. False
                // closes the "Sending..." status, re-enables the form and shows the not-sent
                // message so the user can choose again.
                if (returnMessage == true)
                {
                    integratorSubscribe.IntegratorAppExit(IntegratorAppId);
                    // Mono does not close a disabled window.
                    this.Enabled = true;
                    this.Close();
                }
                else
                {
                    formStatus.Close();
                    this.Enabled = true;
                    this.Focus();
                    MsgBox.Show(ERR_MSG_ATTACHMENTNOTSENT, MsgBoxButtons.OK);
                }
            }
            catch (Exception ex)
            {
                ExceptionPolicy.HandleException(ex, EXCEPTION_POLICY);
            }
            Cursor.Current = Cursors.Default;
            this.Refresh();
        }
        #endregion

    }
}
