' Lists service report files in a folder browser, uploads the selected ones to the database
' through the upload controller, and downloads a single work order as a report that is saved,
' opened or emailed. The constructor fixes the thread culture and loads localized text. Load then
' restores the folder, window placement and grid columns from the shared upload options. Closing
' writes them back. Uploads queue the selected files and run each through status, error and
' results dialogs. A report that fails the first time is moved to the back of the queue and
' handled again later with its error log.
Imports System.ComponentModel
Imports System.Globalization
Imports System.Threading

Public Class frmMain

    ''' <summary>
    ''' Replaced with a new controller on every upload run and every download. The event handlers
    ''' and UploadFiles read the report through this field, so they always see the latest
    ''' controller.
    ''' </summary>
    Dim mController As SRUpload.UploadController
    ''' <summary>
    ''' Results window for the current upload run. It is recreated in ProcessFiles and filled by
    ''' UploadFiles and the controller event handlers before it is shown.
    ''' </summary>
    Private frmRS As frmResults

    ''' <summary>
    ''' Tab indexes. INDEX_UPLOAD_REPORT, which is 0, is also passed as the column position argument
    ''' in the grid's name and width calls.
    ''' </summary>
    Private Const INDEX_UPLOAD_REPORT As Short = 0
    Private Const INDEX_DOWNLOAD_REPORT As Short = 1

    ''' <summary>
    ''' The upload options object is created here, before Load runs, because Load,
    ''' CreateReportColumns and the grid event handlers all read g_UploadOptions.
    ''' </summary>
    Sub New()

        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()


        ' Lets the folder tree and the file grid refresh on their own when the underlying folders
        ' change.
        gridSR.AutoUpdate = True
        dirFolderList.AutoUpdate = True
        g_UploadOptions = New SRUpload.UploadOptions

        ' Verify that a valid culture iss setup for the current thread.  If not,
        ' use en-US as the default culture.
        Dim cInfo As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentUICulture
        ' A neutral culture names only a language, with no region. It is swapped for en-US so that
        ' formatting and UI culture both get a specific culture.
        If cInfo.IsNeutralCulture Then cInfo = New System.Globalization.CultureInfo("en-US")
        Thread.CurrentThread.CurrentCulture = cInfo
        Thread.CurrentThread.CurrentUICulture = cInfo

        ' Runs after the culture is set so that every resource string, and the column header names
        ' derived from them, come out in the chosen language.
        AssignCurrentCulture()

    End Sub

    ''' <summary>
    ''' Entry point for an upload from the button or the File menu. It needs a grid selection and
    ''' valid settings, builds a queue from the selection, runs UploadFiles, and then shows the
    ''' results dialog.
    ''' </summary>
    Public Sub ProcessFiles()


        Dim lstItem As LogicNP.FileViewControl.ListItem

        ' Switches to the upload tab first so the grid whose selection is read is the one on
        ' screen.
        TabControl1.SelectedIndex = frmMain.INDEX_UPLOAD_REPORT
        If gridSR.FirstSelectedItem Is Nothing Then

            MessageBox.Show(My.Resources.frmMain_RES_SELECT_TO_UPLOAD, Me.Text, _
                MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        Cursor = Cursors.WaitCursor
        ' CheckSettings may open the settings dialog. If the user cancels there, the upload is
        ' dropped and the wait cursor is undone.
        If CheckSettings() = False Then
            Cursor = Cursors.Arrow
            Return
        End If

        ' instantiate an UploadController and start the upload process - send the list of
        ' of service reports to process
        mController = New SRUpload.UploadController
        ' The controller shares the global options object, so settings changed later through the
        ' dialog affect this controller too.
        mController.Options = g_UploadOptions

        ' A fresh results form per run, so messages from an earlier run are not carried over.
        frmRS = New frmResults
        ' The handlers are attached to the controller created just above. Each handler writes the
        ' controller's current work order number into the results window.
        AddHandler mController.UploadEvent, AddressOf HandleUploadEvent
        AddHandler mController.UploadCancelled, AddressOf HandleUploadCancelled
        AddHandler mController.UploadCompleted, AddressOf HandleUploadCompleted
        AddHandler mController.UploadAborted, AddressOf HandleUploadAborted

        ' Every selected file starts with an empty error path and not deferred. UploadFiles relies
        ' on the empty error path to tell a first failure from a repeat.
        Dim uploadQ As New UploadQueue
        Dim ur As UploadRecord

        ' Load all the selected service report into the Upload Queue 
        lstItem = gridSR.FirstSelectedItem
        ' Walks the multi-selection with FirstSelectedItem and NextSelectedItem until the grid
        ' returns Nothing.
        While lstItem IsNot Nothing
            ur.errorPath = ""
            ur.reportPath = lstItem.Path
            uploadQ.Enqueue(ur)
            lstItem = gridSR.NextSelectedItem()
        End While

        ' The returned value is not used. The results dialog opens whether the run finished or was
        ' cancelled.
        UploadFiles(uploadQ)

        Cursor = Cursors.Arrow
        ' Shown modally with this form as owner, after the cursor has been restored.
        frmRS.ShowDialog(Me)


    End Sub
    ''' <summary>
    ''' Drains the queue one report at a time. A report's first failure defers it to the back of the
    ''' queue instead of stopping the run. A deferred report is later reopened with its saved error
    ''' log and goes straight to the error dialog. Returns False when the user cancels in either
    ''' dialog.
    ''' </summary>
    Private Function UploadFiles(ByVal uploadQ As UploadQueue) As Boolean

        Dim ur As UploadRecord
        Dim statusDialogResult As DialogResult
        Dim frm As frmStatus
        Dim bReportDone As Boolean

        ' One error dialog is reused for every report. ClearLog is called before each use so that
        ' log text from an earlier report does not remain.
        Dim errDialog As New frmErrors
        bReportDone = False

        ' setup counters to keep track of the number of files that fail, succeed and
        ' are still pending
        Dim iPending As Integer = uploadQ.Count
        ' iPending and iFailures are recomputed for each dequeued report. Only iSuccess carries
        ' across reports.
        Dim iFailures As Integer = 0
        Dim iSuccess As Integer = 0

        ' Monitor the upload queue and process the next file until the queue is
        ' empty or the user chooses to cancel the upload process
        While uploadQ.Count > 0

            ' Reset for each report so the inner loop runs at least once.
            bReportDone = False

            ' get the next service report
            ur = CType(uploadQ.Dequeue(), UploadRecord)

            ' setup the number of pending uploads
            iPending = 1
            ' iPending starts at 1 for the report just dequeued, then grows by each non-deferred
            ' report still queued. Deferred ones count as failures instead. For a queue A, B, C:
            ' taking A gives 3 pending and 0 failures. If A is then deferred, taking B leaves C
            ' and the deferred A, giving 2 pending and 1 failure.
            iFailures = 0

            ' loop through the uploadQ to count the total number of uploads 
            ' remaining and the number of failures
            For Each temp As UploadRecord In uploadQ
                ' Check if the service report was previously deferred
                If temp.bDeferred Then
                    ' A deferred report already failed once, so the status dialog shows it as a
                    ' failure rather than as pending work.
                    iFailures += 1

                Else : iPending += 1
                End If
            Next

            ' Process a service report until user initiates a Cancel action or 
            ' until the service report is successfully uploaded.
            While (Not bReportDone)


                ' Any exception while handling this report is written to the results window, and
                ' the run moves on to the next queued report.
                Try

                    ' A non-deferred report is uploaded through the status dialog, which receives
                    ' the controller, the file and the three counters.
                    If ur.bDeferred = False Then

                        frm = New frmStatus
                        frm.Controller = mController
                        frm.ServiceReportFile = ur.reportPath
                        frm.UploadCount = iPending
                        frm.UploadFailures = iFailures
                        frm.UploadSuccess = iSuccess
                        statusDialogResult = frm.ShowDialog(Me)


                        ' An abort with no saved error path is a first failure. It is turned into
                        ' Ignore, which defers the report. After a Resubmit the error path is set,
                        ' so a second abort reaches the error dialog directly.
                        If (statusDialogResult = DialogResult.Abort And ur.errorPath.Length = 0) Then
                            statusDialogResult = DialogResult.Ignore
                        End If

                    Else
                        ' A deferred report skips the status dialog. The controller's error log is
                        ' pointed back at the log saved when it first failed, and the file is
                        ' reopened so that SR again holds this report. The Abort result then sends
                        ' it into the error dialog.
                        mController.Options.ErrorLog.XmlLogFileName = ur.errorPath
                        mController.SR.OpenFile(ur.reportPath, False)
                        statusDialogResult = DialogResult.Abort
                        ' Cleared so that a Resubmit from the error dialog goes back through the
                        ' status dialog instead of this branch.
                        ur.bDeferred = False
                    End If
                    ' Execute the users response from the upload status
                    ' dialog box.
                    ' If the user choose "Close" or ignore then remove the service report
                    ' from the queue and add the file to the list of ignored files 
                    Select Case statusDialogResult
                        Case DialogResult.OK
                            ' Move the Service Report file to indicated Movefile
                            If g_UploadOptions.MoveServiceReport = True Then
                                ' Only a successful upload moves the file. The destination keeps
                                ' the file's own name inside the configured folder, and
                                ' MoveReportFile's result is written to the results window.
                                frmRS.WriteLine(modMain.MoveReportFile( _
                                             mController.SR.getFile.Path, g_UploadOptions.MoveServiceReportLocation _
                                             & "\" & mController.SR.getFile.Name), frmResults.MessageType.Message)
                            End If
                            bReportDone = True
                            iSuccess += 1

                        ' Cancel ends the whole run at once. Reports still in the queue are left
                        ' unprocessed.
                        Case DialogResult.Cancel

                            Cursor = Cursors.Arrow
                            Return False

                        ' The error dialog chooses among Ignore, which drops the report, Cancel,
                        ' which ends the run, and Resubmit, which retries this same report in the
                        ' inner loop.
                        Case DialogResult.Abort

                            ' The log path comes from the controller, which for a deferred report
                            ' was set from ur.errorPath above.
                            errDialog.ClearLog()
                            errDialog.ErrorLogFile = mController.GetErrorLogFile()
                            errDialog.ServiceReport = ur.reportPath
                            errDialog.ShowDialog(Me)
                            Select Case errDialog.Response
                                Case frmErrors.ErrorStatus.Ignore


                                    frmRS.WriteLine(mController.SR.WorkOrderNumber, frmResults.MessageType.Ignored)
                                    bReportDone = True
                                Case frmErrors.ErrorStatus.Cancel

                                    Cursor = Cursors.Arrow
                                    Return False
                                Case frmErrors.ErrorStatus.Resubmit

                                    ' Leaving bReportDone False repeats the inner loop for the
                                    ' same record. Because bDeferred is now False, the status
                                    ' dialog opens again.
                                    frmRS.WriteLine(mController.SR.WorkOrderNumber, frmResults.MessageType.Resubmitted)
                                    bReportDone = False
                            End Select


                        ' Reached from a first-time abort, or when the status dialog itself
                        ' returns Ignore. Either way the record keeps its error log path and goes
                        ' to the back of the queue.
                        Case DialogResult.Ignore

                            ' Saving the log path now lets the deferred pass reopen the same error
                            ' log after other reports have reused the controller.
                            ur.errorPath = mController.GetErrorLogFile
                            ur.bDeferred = True
                            uploadQ.Enqueue(ur)

                            bReportDone = True

                    End Select


                Catch ex As Exception
                    frmRS.WriteLine(ur.reportPath & ": " & ex.Message, frmResults.MessageType.Failed)
                    ' The report is recorded as failed and the inner loop ends.
                    bReportDone = True
                End Try

            End While
            ' Refreshes the file list after each report, because a successful upload may have
            ' moved the file out of the folder.
            gridSR.RefreshView()
        End While

    End Function
    ''' <summary>
    ''' Settings count as incomplete when the DSN is empty or the "(None)" placeholder, when the
    ''' user name or password is empty, or when all six upload categories are set to their "no"
    ''' value. In that case the settings dialog decides the result. Otherwise the result is True.
    ''' </summary>
    Private Function CheckSettings() As Boolean
        ' Verify that the user has setup all the upload settings
        ' check to see if the DSN, UserName and Password values 
        ' are set

        With g_UploadOptions

            ' All six category tests must be "no" for the grouped clause to hold. Enabling any one
            ' category is enough to pass.
            If .DSN.Length = 0 Or .DSN = "DSN=(None);" _
                Or .UserName.Length = 0 _
                Or .Password.Length = 0 _
                Or (.SIMSSetting = SRUpload.UploadOptions.DBSSIMSUpload.DBSNoSIMS _
                And .NotesSetting = SRUpload.UploadOptions.DBSNotesUpload.DBSNoNotes _
                And .SMUSetting = SRUpload.UploadOptions.DBSSMUUpload.DBSNoSMU _
                And .LaborSetting = SRUpload.UploadOptions.DBSLaborUpload.DBSNoLabor _
                And .MiscellaneousUpload = SRUpload.UploadOptions.DBSMiscUpload.DBSNoMisc _
                And .MileageUpload = SRUpload.UploadOptions.DBSMileageUpload.DBSNoMileage) Then

                ' The settings are not rechecked after the dialog closes. Pressing OK is accepted
                ' as is.
                Return ShowSettings()
            End If
        End With

        Return True

    End Function
    ''' <summary>
    ''' Opens the logon and settings dialog. Returns False on Cancel or on any exception, and True
    ''' otherwise. When the language or the displayed columns changed, the texts and grid columns
    ''' are rebuilt.
    ''' </summary>
    Private Function ShowSettings() As Boolean

        Try
            Dim odbcDialog As New frmODBCLogon
            ' Cancel leaves the options and grid columns untouched.
            If odbcDialog.ShowDialog(Me) = DialogResult.Cancel Then
                Cursor = Cursors.Arrow
                Return False
            End If

            Cursor = Cursors.WaitCursor
            ' The culture is reapplied first, so that the rebuilt columns use the new header
            ' names.
            If odbcDialog.IsCultureChanged Or odbcDialog.ModifiedDisplay Then
                If odbcDialog.IsCultureChanged Then AssignCurrentCulture()
                ' Custom columns are removed before CreateReportColumns adds the currently visible
                ' ones again, so that columns are not duplicated.
                gridSR.DeleteCustomColumn("")

                CreateReportColumns()
            End If

            odbcDialog = Nothing
            Cursor = Cursors.Arrow
            Return True

        Catch ex As Exception

            Cursor = Cursors.Arrow
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Turns the process and view buttons and the Process menu item on or off together.
    ''' </summary>
    Private Sub EnableSelection(ByRef bVal As Boolean)

        cmdProcess.Enabled = bVal
        cmdView.Enabled = bVal
        mnuFile_Process.Enabled = bVal

    End Sub
    ''' <summary>
    ''' Builds the grid's columns from the options. Visible custom columns are appended from
    ''' STARTING_CUSTOM_COLUMN on. The built-in columns are then renamed to the localized headers
    ''' and given their saved widths. A hidden Name column is collapsed to zero width, since it
    ''' cannot be removed.
    ''' </summary>
    Private Sub CreateReportColumns()

        Dim i As Integer
        With g_UploadOptions

            If .IsCustomColumnSet Then
                ' Custom columns are added only when a custom column set is enabled. Otherwise the
                ' grid keeps just its built-in columns.
                For i = STARTING_CUSTOM_COLUMN To (.Columns.Count())

                    If .Columns(i).Visible Then

                        gridSR.AddCustomColumn(.Columns(i).Name, _
                                        LogicNP.FileViewControl.ColumnTextJustificationStyles.Left, .Columns(i).Width)
                    End If
                Next
            End If


            ' The grid adds its built-in columns under its own names, such as "Name", "Size" and
            ' "Modified". These calls relabel them with the localized HC_ headers.
            gridSR.SetColumnName("Name", frmMain.INDEX_UPLOAD_REPORT, HC_NAME)
            gridSR.SetColumnName("Size", 1, HC_SIZE)
            gridSR.SetColumnName("Modified", 2, HC_MODIFIED)


            ' Set the column width
            gridSR.SetColumnWidth(HC_NAME, frmMain.INDEX_UPLOAD_REPORT, CInt(.Columns(HeaderColumn.Name).Width))
            gridSR.SetColumnWidth(HC_SIZE, frmMain.INDEX_UPLOAD_REPORT, CInt(.Columns(HeaderColumn.Size).Width))
            gridSR.SetColumnWidth(HC_MODIFIED, frmMain.INDEX_UPLOAD_REPORT, CInt(.Columns(HeaderColumn.Modified).Width))
            ' The grid may show the date column as either Modified or Date Modified. Both names
            ' take the single width stored for the Modified option column.
            gridSR.SetColumnWidth(HC_DATEMODIFIED, frmMain.INDEX_UPLOAD_REPORT, CInt(.Columns(HeaderColumn.Modified).Width))

            'Handle the cases to hide the Name Column
            If Not .Columns(HeaderColumn.Name).Visible Then gridSR.SetColumnWidth(HC_NAME, frmMain.INDEX_UPLOAD_REPORT, 0)

            gridSR.RefreshView()

        End With

    End Sub
    ''' <summary>
    ''' Copies the on-screen state into g_UploadOptions and persists it on close: the width of each
    ''' visible column, the selected folder, the window bounds, the folder pane width and the window
    ''' state.
    ''' </summary>
    Private Sub SaveSettings()

        Dim iColumnWidth As Integer

        With g_UploadOptions

            ' Get the column widths from the file listings and save them
            ' Add the Custom Column
            For i As Integer = 1 To .Columns.Count()
                ' Widths are looked up by the column's localized name. That name is current
                ' because AssignCurrentCulture renamed the option columns.
                If CBool(.Columns(i).Visible) Then
                    iColumnWidth = gridSR.GetColumnWidth(CStr(.Columns(i).Name), frmMain.INDEX_UPLOAD_REPORT)
                    If .Columns(i).Name = HC_MODIFIED Then
                        ' A negative width means no column is found under the Modified name. The
                        ' Date Modified column's width is then saved in its place.
                        .Columns(i).Width = IIf(iColumnWidth < 0, gridSR.GetColumnWidth(HC_DATEMODIFIED, frmMain.INDEX_UPLOAD_REPORT), iColumnWidth)
                    Else
                        .Columns(i).Width = iColumnWidth
                    End If
                End If
            Next

            ' Record the currently selected folder
            .StickyPath = dirFolderList.SelectedNode.Path

            ' Save the current window's position
            If WindowState = FormWindowState.Normal Then
                ' Bounds are stored only in the Normal state, so a maximized or minimized window
                ' does not overwrite the last normal size and position.
                .PositionLeft = Left
                .PositionTop = Top
                .Height = Height
                .Width = Width
            End If

            ' Restored in Load only when the saved value is greater than zero.
            .FolderListWidth = dirFolderList.Width

            ' Store the last state of the form.  Change to "normal"
            ' if the last state was "minimized"
            .WindowState = CInt(IIf(WindowState = FormWindowState.Minimized, FormWindowState.Normal, WindowState))

        End With

        ' Save the settings
        g_UploadOptions.SaveSettings()

    End Sub
    ''' <summary>
    ''' A work order made only of spaces counts as empty. Focus moves to the box before the warning
    ''' so the user can type right away.
    ''' </summary>
    Private Function ValidateWorkOrderEntry() As Boolean

        If txtWorkOrder.Text.Trim.Length = 0 Then

            txtWorkOrder.Focus()
            MessageBox.Show(My.Resources.frmMain_RES_ENTER_WO, My.Resources.frmMain_RES_ERROR, _
                MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        Return True

    End Function
    ''' <summary>
    ''' Sets the localized text of every menu, tab, button and label. It then reloads the HC_ header
    ''' names and renames the option columns to match. Those names are the keys used for grid
    ''' lookups, so this must run before CreateReportColumns and before any width is read.
    ''' </summary>
    Private Sub AssignCurrentCulture()

        ' This function is used to explicitly assign string resource in the
        ' current user interface for all forms

        ' for Form frmMain
        ' on MainMenu1
        MenuItem1.Text = My.Resources.frmMain_MenuItem1_Text
        mnuFile_Process.Text = My.Resources.frmMain_mnuFile_Process_Text
        mnuFile_UploadSettings.Text = My.Resources.frmMain_mnuFile_UploadSettings_Text
        mnuFile_Exit.Text = My.Resources.frmMain_mnuFile_Exit_Text
        MenuItem2.Text = My.Resources.frmMain_MenuItem2_Text
        mnuHelp_Contents.Text = My.Resources.frmMain_mnuHelp_Contents_Text
        mnu_HelpDesk.Text = My.Resources.frmMain_mnu_HelpDesk_Text
        mnuHelp_About.Text = My.Resources.frmMain_mnuHelp_About_Text
        ' on TabPage tpUpload
        tpUpload.Text = My.Resources.frmMain_tpUpload_Text
        cmdView.Text = My.Resources.frmMain_cmdView_Text
        cmdProcess.Text = My.Resources.frmMain_cmdProcess_Text
        cmdExit.Text = My.Resources.frmMain_cmdExit_Text
        ' on TabPage tpDownload
        tpDownload.Text = My.Resources.frmMain_tpDownload_Text
        cmdSaveReport.Text = My.Resources.frmMain_cmdSaveReport_Text
        cmdOpenReport.Text = My.Resources.frmMain_cmdOpenReport_Text
        lblWorkOrder.Text = My.Resources.frmMain_lblWorkOrder_Text
        cmdExit2.Text = My.Resources.frmMain_cmdExit2_Text
        lblSaveReport.Text = My.Resources.frmMain_lblSaveReport_Text
        lblOpenReport.Text = My.Resources.frmMain_lblOpenReport_Text
        lblEmailReport.Text = My.Resources.frmMain_lblEmailReport_Text
        cmdEmail.Text = My.Resources.frmMain_btn_EmailReport
        'Form caption
        Me.Text = My.Resources.frmMain_Caption

        ' Modules and Classes
        ' for Module modConstants
        HC_NAME = My.Resources.modConstants_HC_NAME
        ' The HC_ values are shared header names. The grid event handlers compare against them and
        ' look columns up by them.
        HC_SIZE = My.Resources.modConstants_HC_SIZE
        HC_MODIFIED = My.Resources.modConstants_HC_MODIFIED
        HC_DATEMODIFIED = My.Resources.modConstants_HC_DATEMODIFIED
        HC_TYPE = My.Resources.modConstants_HC_TYPE
        HC_WORKORDER = My.Resources.modConstants_HC_WORKORDER
        HC_EMPLOYEEID = My.Resources.modConstants_HC_EMPLOYEEID
        HC_CUSTOMER = My.Resources.modConstants_HC_CUSTOMER
        HC_DEALERCODE = My.Resources.modConstants_HC_DEALERCODE
        HC_MANUFACTURER = My.Resources.modConstants_HC_MANUFACTURER
        HC_SERVICEDATE = My.Resources.modConstants_HC_SERVICEDATE
        HC_MODEL = My.Resources.modConstants_HC_MODEL
        HC_CUSTOMEREQNO = My.Resources.modConstants_HC_CUSTOMEREQNO
        HC_SERIALNO = My.Resources.modConstants_HC_SERIALNO
        HC_SMU = My.Resources.modConstants_HC_SMU
        HC_EQUIPMENTLOC = My.Resources.modConstants_HC_EQUIPMENTLOC
        HC_INDATE = My.Resources.modConstants_HC_INDATE
        HC_PROMISEDATE = My.Resources.modConstants_HC_PROMISEDATE
        HC_OUTDATE = My.Resources.modConstants_HC_OUTDATE
        HC_INSTRUCTIONS = My.Resources.modConstants_HC_INSTRUCTIONS
        HC_VIN = My.Resources.modConstants_HC_VIN
        HC_CABTYPE = My.Resources.modConstants_HC_CABTYPE
        HC_VEHICLECONFIG = My.Resources.modConstants_HC_VEHICLECONFIG
        HC_SMUUNIT = My.Resources.modConstants_HC_SMUUNIT
        HC_ISJOBCOMPLETED = My.Resources.modConstants_HC_ISJOBCOMPLETED
        HC_ISTHEREADDITIONALSERVICE = My.Resources.modConstants_HC_ISTHEREADDITIONALSERVICE

        ' Reset the custom column
        With g_UploadOptions
            ' Keeps each option column's stored name equal to the localized header, so
            ' GetColumnWidth and SetColumnText find the grid columns after a language change.
            .Columns(HeaderColumn.Name).Name = HC_NAME
            .Columns(HeaderColumn.Size).Name = HC_SIZE
            .Columns(HeaderColumn.Modified).Name = HC_MODIFIED
            .Columns(HeaderColumn.WorkOrder).Name = HC_WORKORDER
            .Columns(HeaderColumn.EmployeeId).Name = HC_EMPLOYEEID
            .Columns(HeaderColumn.Customer).Name = HC_CUSTOMER
            .Columns(HeaderColumn.DealerCode).Name = HC_DEALERCODE
            .Columns(HeaderColumn.Manufacturer).Name = HC_MANUFACTURER
            .Columns(HeaderColumn.ServiceDate).Name = HC_SERVICEDATE
            .Columns(HeaderColumn.Model).Name = HC_MODEL
            .Columns(HeaderColumn.CustomerEqNo).Name = HC_CUSTOMEREQNO
            .Columns(HeaderColumn.SerialNo).Name = HC_SERIALNO
            .Columns(HeaderColumn.SMU).Name = HC_SMU
            .Columns(HeaderColumn.EquipmentLoc).Name = HC_EQUIPMENTLOC
            .Columns(HeaderColumn.InDate).Name = HC_INDATE
            .Columns(HeaderColumn.PromiseDate).Name = HC_PROMISEDATE
            .Columns(HeaderColumn.OutDate).Name = HC_OUTDATE
            .Columns(HeaderColumn.Instructions).Name = HC_INSTRUCTIONS
            .Columns(HeaderColumn.VIN).Name = HC_VIN
            .Columns(HeaderColumn.CabType).Name = HC_CABTYPE
            .Columns(HeaderColumn.VehicleConfig).Name = HC_VEHICLECONFIG
            .Columns(HeaderColumn.SMUUnit).Name = HC_SMUUNIT
            .Columns(HeaderColumn.IsJobCompleted).Name = HC_ISJOBCOMPLETED
            .Columns(HeaderColumn.IsThereAdditionalService).Name = HC_ISTHEREADDITIONALSERVICE

        End With

    End Sub
    ''' <summary>
    ''' Subscribed in ProcessFiles, but takes no action.
    ''' </summary>
    Public Sub HandleUploadEvent(ByVal sender As Object, ByVal e As SRUpload.UploadEventArgs)
        ' Handle the upload event 

    End Sub
    ''' <summary>
    ''' Each outcome handler writes the work order number of the report currently loaded in the
    ''' controller, tagged with the matching result type.
    ''' </summary>
    Private Sub HandleUploadCancelled(ByVal sender As Object, ByVal e As SRUpload.UploadEventArgs)
        ' Handle the upload event 

        frmRS.WriteLine(mController.SR.WorkOrderNumber, frmResults.MessageType.Cancelled)

    End Sub
    Private Sub HandleUploadCompleted(ByVal sender As Object, ByVal e As SRUpload.UploadEventArgs)
        ' Handle the upload event 
        frmRS.WriteLine(mController.SR.WorkOrderNumber, frmResults.MessageType.Success)
    End Sub
    Private Sub HandleUploadAborted(ByVal sender As Object, ByVal e As SRUpload.UploadEventArgs)
        ' Handle the upload event 
        frmRS.WriteLine(mController.SR.WorkOrderNumber, frmResults.MessageType.Failed)

    End Sub
    ''' <summary>
    ''' The button, the File menu's Process click and its Popup all lead to ProcessFiles.
    ''' </summary>
    Private Sub cmdProcess_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdProcess.Click
        ProcessFiles()
    End Sub
    ''' <summary>
    ''' Opens each selected report in turn. After each one that opens, the user is asked whether to
    ''' continue while more are selected. Reports that fail to open are skipped without a prompt.
    ''' Any exception ends the loop with an error message.
    ''' </summary>
    Private Sub cmdView_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdView.Click

        Dim lstItem As LogicNP.FileViewControl.ListItem
        Dim iResponse As MsgBoxResult

        Try
            ' check to ? are they selected
            If gridSR.FirstSelectedItem Is Nothing Then
                MessageBox.Show(My.Resources.frmMain_RES_SELECT_TO_VIEW, Me.Text, _
                MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If

            ' The grid's selection cursor is advanced on both branches, so the loop always reaches
            ' the end of the selection or a No answer.
            lstItem = gridSR.FirstSelectedItem
            Do While lstItem IsNot Nothing
                ' Check to see if the selected file was loaded
                ' before you load it again
                If OpenInsideServiceReport(lstItem.Path, False) Then
                    ' for each service report
                    lstItem = gridSR.NextSelectedItem
                    ' No prompt follows the last selected report, since nothing remains to open.
                    If lstItem IsNot Nothing Then
                        ' Ask the user if they want to view all the others
                        iResponse = MessageBox.Show(Me, My.Resources.frmMain_RES_OPEN_NEXT_REPORT, My.Resources.frmMain_RES_VIEW_REPORTS, MessageBoxButtons.YesNo)
                        If iResponse = MsgBoxResult.No Then
                            Return
                        End If
                    End If
                Else
                    ' A report that did not open moves on to the next without asking.
                    lstItem = gridSR.NextSelectedItem
                End If
            Loop
        Catch ex As Exception
            MessageBox.Show(Me, My.Resources.frmMain_RES_ERROR_ON_VIEW & ": " & ex.Message, _
                My.Resources.frmMain_RES_VIEW_REPORTS, MessageBoxButtons.OK)
            Return

        End Try


    End Sub
    ''' <summary>
    ''' Lays out the browser panel and links the folder combo, tree and grid. It filters the grid to
    ''' report files, selects the default or remembered folder, restores the window placement, and
    ''' builds the columns.
    ''' </summary>
    Private Sub frmMain_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        ' Errors in the layout steps are ignored one by one. The handler switched on further down
        ' then covers folder selection, window placement and column creation.
        On Error Resume Next

        ShComboBox1.Dock = DockStyle.Top
        dirFolderList.Dock = DockStyle.Left
        Splitter1.Dock = DockStyle.Left
        Splitter1.MinExtra = SPLITTER_DEFAULT_MIN_EXTRA
        Splitter1.MinSize = SPLITTER_DEFAULT_MIN_SIZE
        gridSR.Dock = DockStyle.Fill
        txtWorkOrder.MaxLength = DBS_WORKORDER_LENGTH

        ' Added as a group so that docking resolves within Frame2. The grid fills whatever space
        ' the combo, tree and splitter leave.
        Frame2.Controls.AddRange(New Control() {Me.gridSR, Me.Splitter1, Me.dirFolderList, Me.ShComboBox1})
        ' Mono does not reorder controls that are already children, so the grid is put first here.
        gridSR.BringToFront()
        ' Chains the controls: a folder picked in the combo drives the tree, and the tree's folder
        ' drives the grid's file list.
        ShComboBox1.FolderView = dirFolderList
        dirFolderList.FileView = gridSR

        ShComboBox1.ShowFullPath = True
        ' Only files matching these two patterns are listed. Running files from the grid is turned
        ' off, so opening a report goes through this form's handlers.
        gridSR.FilePattern = "*.xml;*.stw"
        gridSR.AllowFileExecution = False

        gridSR.ViewStyle = LogicNP.FileViewControl.ViewStyles.Details
        gridSR.ShowFolders = False

        ' Load up the previously selected folder

        On Error GoTo SetFolderError
        ' first handle the case when they specify a start up location
        If g_UploadOptions.EnableDefaultReportLocation Then
            ' An enabled default report location takes precedence over the folder remembered at
            ' the last close.
            dirFolderList.SelectNode(g_UploadOptions.DefaultReportLocation, dirFolderList.StartingPIDL, True)
        Else
            dirFolderList.SelectNode(g_UploadOptions.StickyPath, dirFolderList.StartingPIDL, True)
        End If

        Me.MinimumSize = New System.Drawing.Size(WINDOW_DEFAULT_WIDTH, WINDOW_DEFAULT_HEIGHT)
        With g_UploadOptions
            ' The saved state is applied before the bounds. Bounds are restored only for Normal,
            ' because SaveSettings never stores a minimized state.
            WindowState = .WindowState
            ' Only resize the window if the
            ' user saved the previous state as normal.  Otherwise,
            ' open the window using its previous state and dont
            ' set the size and location explicitly.
            If .WindowState = FormWindowState.Normal Then
                ' Clamped so the window is never placed at a negative position or sized below the
                ' default minimum. For example, a saved width of 300 with a default width of 640
                ' opens at 640.
                Left = Math.Max(0, .PositionLeft)
                Top = Math.Max(0, .PositionTop)
                Width = Math.Max(WINDOW_DEFAULT_WIDTH, .Width)
                Height = Math.Max(WINDOW_DEFAULT_HEIGHT, .Height)
            End If
            If .FolderListWidth > 0 Then dirFolderList.Width = .FolderListWidth
        End With

        ' Columns are built after AssignCurrentCulture, which the constructor already ran, so
        ' their headers and widths use the localized names.
        CreateReportColumns()

        Exit Sub
' Reached when an error occurs after the folder selection handler is switched on. Any steps that
' follow the failing one are skipped.
SetFolderError:

    End Sub
    Private Sub cmdExit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdExit.Click
        Me.Close()
    End Sub
    Private Sub ShComboBox1_Enter(ByVal sender As Object, ByVal e As EventArgs) Handles ShComboBox1.Enter
        ' Turn off the UseMnemonic setting so that Alt-Key combinations
        ' will not invoke the button Click
        cmdProcess.UseMnemonic = False
        cmdExit.UseMnemonic = False
        cmdView.UseMnemonic = False
    End Sub
    Private Sub ShComboBox1_Leave(ByVal sender As Object, ByVal e As EventArgs) _
            Handles ShComboBox1.Leave

        ' Restore the ability for Alt-Key combinations to invoke the Click Event
        ' the buttons
        cmdProcess.UseMnemonic = True
        cmdExit.UseMnemonic = True
        cmdView.UseMnemonic = True
    End Sub
    Private Sub gridSR_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles gridSR.DoubleClick
        If gridSR.FirstSelectedItem IsNot Nothing Then
            OpenInsideServiceReport(gridSR.FirstSelectedItem.Path, False)
        End If


    End Sub
    ''' <summary>
    ''' The help desk item opens the same dialog from either its Popup or its Click event.
    ''' </summary>
    Public Sub mnu_HelpDesk_Popup(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles mnu_HelpDesk.Popup
        mnu_HelpDesk_Click(eventSender, eventArgs)
    End Sub
    Public Sub mnu_HelpDesk_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles mnu_HelpDesk.Click

        Dim frm As New frmHelpDesk
        frm.ShowDialog()
    End Sub
    Public Sub mnuFile_Exit_Popup(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles mnuFile_Exit.Popup
        mnuFile_Exit_Click(eventSender, eventArgs)
    End Sub
    Public Sub mnuFile_Exit_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles mnuFile_Exit.Click
        Me.Close()
    End Sub
    ''' <summary>
    ''' The settings dialog can be opened from the menu item's Popup or Click. The Boolean result is
    ''' ignored here.
    ''' </summary>
    Private Sub mnuFile_UploadSettings_Popup(ByVal sender As Object, ByVal e As EventArgs) Handles mnuFile_UploadSettings.Popup
        ShowSettings()

    End Sub
    Private Sub mnuFile_UploadSettings_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuFile_UploadSettings.Click
        ShowSettings()
    End Sub
    ''' <summary>
    ''' Both menu events start the same upload flow as the Process button.
    ''' </summary>
    Public Sub mnuFile_Process_Popup(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles mnuFile_Process.Popup
        ProcessFiles()
    End Sub
    Public Sub mnuFile_Process_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles mnuFile_Process.Click
        ProcessFiles()
    End Sub
    Public Sub mnuHelp_About_Popup(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles mnuHelp_About.Popup
        mnuHelp_About_Click(eventSender, eventArgs)
    End Sub
    Public Sub mnuHelp_About_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles mnuHelp_About.Click
        Dim frm As New frmAbout
        frm.ShowDialog()
    End Sub
    Public Sub mnuHelp_Contents_Popup(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles mnuHelp_Contents.Popup
        mnuHelp_Contents_Click(eventSender, eventArgs)
    End Sub
    Public Sub mnuHelp_Contents_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles mnuHelp_Contents.Click
        OpenHelpContents()
    End Sub
    ''' <summary>
    ''' Settings are saved on every close, whichever button or menu item started it.
    ''' </summary>
    Private Sub frmMain_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        SaveSettings()
    End Sub
    ''' <summary>
    ''' F1 help is sent to the localized help file, and the base handler is not called.
    ''' </summary>
    Protected Overrides Sub OnHelpRequested(ByVal hevent As System.Windows.Forms.HelpEventArgs)
        OpenHelpContents()
    End Sub
    ''' <summary>
    ''' Builds the help file name from the UI language's two-letter code. For example, fr-FR gives
    ''' DBSUPLOADHELP_fr.chm in the help folder next to the program folder. If that file is missing,
    ''' the English file is used. If neither exists, nothing is shown. The result is always True.
    ''' </summary>
    Private Function OpenHelpContents() As Boolean

        Dim sFileName As String
        Dim sDefaultFileName As String
        Dim cultInfo As System.Globalization.CultureInfo
        cultInfo = System.Threading.Thread.CurrentThread.CurrentUICulture
        If cultInfo.IsNeutralCulture Then cultInfo = New System.Globalization.CultureInfo("en-US")

        ' A neutral UI culture has been replaced by en-US at this point, so its code is "en".
        sFileName = Application.StartupPath + "\..\help\DBSUPLOADHELP_" & cultInfo.TwoLetterISOLanguageName & ".chm"
        sDefaultFileName = Application.StartupPath + "\..\help\DBSUPLOADHELP_en.chm"

        If System.IO.File.Exists(sFileName) Then
            Help.ShowHelp(Me, sFileName)
        ElseIf System.IO.File.Exists(sDefaultFileName) Then
            Help.ShowHelp(Me, sDefaultFileName)
        End If

        Return True

    End Function
    ''' <summary>
    ''' Runs for each file the grid adds. When a custom column set is enabled, it opens the report
    ''' and fills the visible custom columns from the report's fields, by header name. Files that
    ''' fail to open are removed from the list. Locked files get a marker after their name.
    ''' </summary>
    Private Sub gridSR_AfterItemAdd(ByVal sender As System.Object, ByVal e As LogicNP.FileViewControl.FileViewEventArgs) Handles gridSR.AfterItemAdd

        Dim sr As New SRUpload.ServiceReport
        ' Handle the After Item Add event
        ' Make sure that only Custom Columns data are loaded
        ' if Custom Columns are set
        If Not g_UploadOptions.IsCustomColumnSet Then Return
        ' Empty paths, missing files and names not ending in xml or stw are left as plain file
        ' entries without custom data.
        If e.Item.Path.Length() = 0 Then Return
        ' Make sure that the file exists
        If Not System.IO.File.Exists(e.Item.Path) Then Return
        ' Verify that the file specified is either a stw or XML file
        If (e.Item.Path.ToLower.EndsWith("xml") Or e.Item.Path.ToLower.EndsWith("stw")) = False Then Return
        ' Open the file
        If sr.OpenFile(e.Item.Path, True) = False Then
            ' A report that cannot be opened is removed from the grid, so it cannot be selected
            ' for upload.
            e.Item.Delete()
            Return
        End If
        ' Add the Custom Column
        If sr.IsOpen Then

            ' If the file was able to be opened and the file is locked then
            ' add a description to the filename
            If sr.IsFileLocked Then
                ' The locked marker is written into the Name column, at position 0, without
                ' changing the file itself.
                e.Item.SetColumnText("", frmMain.INDEX_UPLOAD_REPORT, " [" & My.Resources.frmMain_RES_FILE_LOCKED & "]")
            End If
            With g_UploadOptions
                ' Column position -1 makes the grid find each custom column by its header name.
                ' Hidden columns were never added, so they are skipped.
                If .Columns(HeaderColumn.WorkOrder).Visible Then e.Item.SetColumnText(HC_WORKORDER, -1, sr.WorkOrderNumber)
                If .Columns(HeaderColumn.EmployeeId).Visible Then e.Item.SetColumnText(HC_EMPLOYEEID, -1, sr.EmployeeId)
                If .Columns(HeaderColumn.Customer).Visible Then e.Item.SetColumnText(HC_CUSTOMER, -1, sr.Customer)
                If .Columns(HeaderColumn.DealerCode).Visible Then e.Item.SetColumnText(HC_DEALERCODE, -1, sr.DealerCode)
                If .Columns(HeaderColumn.ServiceDate).Visible Then e.Item.SetColumnText(HC_SERVICEDATE, -1, CStr(sr.ServiceDate))
                If .Columns(HeaderColumn.Manufacturer).Visible Then e.Item.SetColumnText(HC_MANUFACTURER, -1, sr.Manufacturer)
                If .Columns(HeaderColumn.Model).Visible Then e.Item.SetColumnText(HC_MODEL, -1, sr.Model)
                If .Columns(HeaderColumn.CustomerEqNo).Visible Then e.Item.SetColumnText(HC_CUSTOMEREQNO, -1, sr.CustomerEqNo)
                If .Columns(HeaderColumn.SerialNo).Visible Then e.Item.SetColumnText(HC_SERIALNO, -1, sr.SerialNo)
                If .Columns(HeaderColumn.EquipmentLoc).Visible Then e.Item.SetColumnText(HC_EQUIPMENTLOC, -1, sr.EquipmentLocation)
                If .Columns(HeaderColumn.SMU).Visible Then e.Item.SetColumnText(HC_SMU, -1, sr.MeterValue)
                If .Columns(HeaderColumn.InDate).Visible Then e.Item.SetColumnText(HC_INDATE, -1, CStr(sr.InDate))
                If .Columns(HeaderColumn.PromiseDate).Visible Then e.Item.SetColumnText(HC_PROMISEDATE, -1, CStr(sr.PromiseDate))
                If .Columns(HeaderColumn.OutDate).Visible Then e.Item.SetColumnText(HC_OUTDATE, -1, CStr(sr.OutDate))
                If .Columns(HeaderColumn.Instructions).Visible Then e.Item.SetColumnText(HC_INSTRUCTIONS, -1, sr.Instructions)
                If .Columns(HeaderColumn.VIN).Visible Then e.Item.SetColumnText(HC_VIN, -1, sr.VIN)
                If .Columns(HeaderColumn.CabType).Visible Then e.Item.SetColumnText(HC_CABTYPE, -1, sr.CabType)
                If .Columns(HeaderColumn.VehicleConfig).Visible Then e.Item.SetColumnText(HC_VEHICLECONFIG, -1, sr.VehicleConfig)
                If .Columns(HeaderColumn.SMUUnit).Visible Then e.Item.SetColumnText(HC_SMUUNIT, -1, sr.SMUUnit)
                If .Columns(HeaderColumn.IsJobCompleted).Visible Then e.Item.SetColumnText(HC_ISJOBCOMPLETED, -1, sr.IsJobCompleted)
                If .Columns(HeaderColumn.IsThereAdditionalService).Visible Then e.Item.SetColumnText(HC_ISTHEREADDITIONALSERVICE, -1, sr.IsThereAdditionalService)
            End With
        End If

    End Sub
    ''' <summary>
    ''' Decides which built-in columns the grid may add. Size and the date column follow their
    ''' visibility options, and Type is always refused. Each name is matched in both localized and
    ''' English form, because the grid may add a column under either name.
    ''' </summary>
    Private Sub gridSR_BeforeColumnAdd(ByVal sender As System.Object, ByVal e As LogicNP.FileViewControl.ColumnAddEventArgs) Handles gridSR.BeforeColumnAdd

        With g_UploadOptions
            ' Modified and Date Modified both follow the single Modified option, matching how
            ' their widths are stored.
            If e.ColumnName = HC_SIZE Or e.ColumnName = "Size" Then
                e.Cancel = Not .Columns(HeaderColumn.Size).Visible
            ElseIf e.ColumnName = HC_MODIFIED Or e.ColumnName = "Modified" Then
                e.Cancel = Not .Columns(HeaderColumn.Modified).Visible
            ElseIf e.ColumnName = HC_DATEMODIFIED Or e.ColumnName = "Date Modified" Then
                e.Cancel = Not .Columns(HeaderColumn.Modified).Visible
            ElseIf e.ColumnName = HC_TYPE Or e.ColumnName = "Type" Then
                e.Cancel = True
            End If
        End With

    End Sub
    ''' <summary>
    ''' Reapplies the localized header names after every grid fill, and collapses the Name column
    ''' again when it is hidden, since a fill can recreate the columns under their English names.
    ''' </summary>
    Private Sub gridSR_AfterFill(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles gridSR.AfterFill

        ' set column names
        gridSR.SetColumnName("Name", frmMain.INDEX_UPLOAD_REPORT, HC_NAME)
        gridSR.SetColumnName("Size", frmMain.INDEX_UPLOAD_REPORT, HC_SIZE)
        gridSR.SetColumnName("Modified", frmMain.INDEX_UPLOAD_REPORT, HC_MODIFIED)
        gridSR.SetColumnName("Date Modified", frmMain.INDEX_UPLOAD_REPORT, HC_DATEMODIFIED)
        'Handle the cases to hide the Name Column
        If Not g_UploadOptions.Columns(HeaderColumn.Name).Visible Then gridSR.SetColumnWidth(HC_NAME, frmMain.INDEX_UPLOAD_REPORT, 0)

    End Sub
    ''' <summary>
    ''' The three download buttons differ only in their flags: save to a file, open in the viewer,
    ''' or email.
    ''' </summary>
    Private Sub cmdSaveReport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSaveReport.Click
        DownloadWorkOrder(False, False)
    End Sub
    Private Sub cmdExit2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExit2.Click
        Me.Close()
    End Sub
    Private Sub cmdOpenReport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOpenReport.Click
        DownloadWorkOrder(True, False)
    End Sub
    Private Sub cmdEmail_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEmail.Click
        DownloadWorkOrder(False, True)
    End Sub
    ''' <summary>
    ''' Lets only letters, digits and control keys such as Backspace reach the work order box. Every
    ''' other key press is marked handled and dropped.
    ''' </summary>
    Private Sub txtWorkOrder_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtWorkOrder.KeyPress


        If Char.IsLetter(e.KeyChar) Or Char.IsNumber(e.KeyChar) Or _
            Char.IsControl(e.KeyChar) Then
            e.Handled = False
        Else
            e.Handled = True
        End If

    End Sub
    ''' <summary>
    ''' Downloads one work order into a file named after the work order and today's date, with the
    ''' .stw extension. Plain saves use the default download folder or a Save dialog. Viewing and
    ''' emailing write to the temp folder. The file is then opened or emailed on success. Otherwise,
    ''' or after a plain save, the download error dialog reports the log.
    ''' </summary>
    Private Sub DownloadWorkOrder(ByVal bShowReport As Boolean, ByVal bEmailReport As Boolean)
        Dim sFilePath As String
        Dim bSucceed As Boolean
        Dim dgRes As DialogResult
        Dim sFileName As String
        Dim bDefaultFilePath As Boolean
        Dim dlg As New SaveFileDialog
        Dim sFileErrorPath As String
        Dim downloadErrDialog As frmDownloadErrors

        ' Check to make sure the user entered a Work Order number
        If ValidateWorkOrderEntry() = False Then Return

        ' Verify that the settings are all in place.   If they are not ask the user
        ' if they want to setup their setting again
        If CheckSettings() = False Then
            Cursor = Cursors.Arrow
            Return
        End If

        bDefaultFilePath = False
        ' Check to see if a default file path is setup

        sFileName = txtWorkOrder.Text.Trim & "_" & Format(Now.Date, "MM-dd-yy")
        ' For work order A123 the name is A123 followed by an underscore, the date as two-digit
        ' month-day-year, and ".stw".
        sFilePath = sFileName & ".stw"

        ' Only a plain save asks where to put the file. Viewing and emailing write to the temp
        ' folder.
        If Not bEmailReport And Not bShowReport Then

            ' The default folder is used only when it is enabled, not empty, and still exists. If
            ' it is enabled but missing, the user is warned and then gets the Save dialog.
            If g_UploadOptions.EnableDefaultDownloadLocation And g_UploadOptions.DefaultDownloadLocation.Length > 0 Then
                ' Verify that the path still exist.  If invalid data the remove it
                If System.IO.Directory.Exists(g_UploadOptions.DefaultDownloadLocation) Then
                    sFilePath = g_UploadOptions.DefaultDownloadLocation & "\" & sFileName & ".stw"
                    bDefaultFilePath = True
                Else
                    ' Notify the user that the DefaultDownload location is no longer valid
                    ' file path and ask them to reset it.
                    MessageBox.Show(My.Resources.frmMain_RES_INVALID_DOWNLOAD_PATH, My.Resources.frmMain_RES_ERROR, MessageBoxButtons.OK, MessageBoxIcon.Warning)

                End If
            End If
            ' The dialog is prefilled with the generated name. Cancelling it, or returning an
            ' empty name, ends the download before anything is fetched.
            If Not bDefaultFilePath Then
                dlg.FileName = sFileName
                dlg.DefaultExt = "STW"
                dlg.Filter = "Service Report files (*.stw)|*.stw|All files (*.*)|*.*"
                dlg.Title = My.Resources.frmMain_RES_SAVE_SR_AS
                dgRes = dlg.ShowDialog()
                If dgRes = DialogResult.Cancel Or dlg.FileName = "" Then Return
                sFilePath = dlg.FileName
            End If
        Else
            ' Save the file to a temperary location and then delete after emailing the
            ' the service report
            sFilePath = System.IO.Path.GetTempPath() & sFilePath
        End If

        ' A new controller is created for the download, so the field no longer refers to the one
        ' used by the last upload run.
        Cursor = Cursors.WaitCursor
        ' create an instance of the upload controller object
        mController = New SRUpload.UploadController
        mController.Options = g_UploadOptions
        ' Repaints the form, with its wait cursor, before the download call.
        Refresh()

        ' The error log path is read even on success, because the download error dialog also
        ' reports successful downloads.
        bSucceed = mController.Download(txtWorkOrder.Text.Trim, sFilePath)
        sFileErrorPath = mController.GetErrorLogFile()

        ' An email is sent only after a successful download. An attach or send failure shows its
        ' own warning and returns early, so the cursor is restored on each of those paths.
        If bEmailReport And bSucceed Then
            Dim Email As New Bellatec.ServiceReport.Utility.Email
            Email.Subject = sFileName & ".stw"
            If Email.Attach(sFilePath) = False Then
                MessageBox.Show(My.Resources.frmMain_RES_MSG_EMAILATTACH, My.Resources.frmMain_RES_ERROR, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Cursor = Cursors.Arrow
                Return
            End If
            If Email.Send() = False Then
                MessageBox.Show(My.Resources.frmMain_RES_MSG_EMAILSEND, My.Resources.frmMain_RES_ERROR, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Cursor = Cursors.Arrow
                Return
            End If

        Else

            ' A failed download, in any mode, and a successful plain save both end in the download
            ' error dialog, with the success flag passed along.
            If bSucceed And bShowReport Then

                OpenInsideServiceReport(sFilePath, True)

            Else
                downloadErrDialog = New frmDownloadErrors
                downloadErrDialog.setErrLog(sFileErrorPath, bSucceed)
                downloadErrDialog.ShowDialog()

            End If
        End If

        Cursor = Cursors.Arrow
    End Sub
    ''' <summary>
    ''' Centers the download group box within its tab page. For example, a page 600 wide with a box
    ''' 400 wide gives a left of 100.
    ''' </summary>
    Private Sub frmMain_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize

        Dim iLeft As Integer = CInt((tpDownload.Width - grbDownload.Width) / 2)
        Dim iTop As Integer = CInt((tpDownload.Height - grbDownload.Height) / 2)

        ' The box is moved only when both offsets are positive, so a page smaller than the box
        ' leaves it where it was.
        If iLeft > 0 And iTop > 0 Then

            grbDownload.Left = iLeft
            grbDownload.Top = iTop
        End If

    End Sub
End Class
