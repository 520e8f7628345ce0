Imports System.Threading

' One test per job of the upload utility (STWTODBS.exe), through its windows and their buttons.
Public Class UtilityTests
    Inherits UtilityTest

    ''' <summary>
    ''' This is today's date as month-day-two-digit-year, the form used in downloaded report names:
    ''' work order, underscore, Stamp, .stw.
    ''' </summary>
    Private ReadOnly Stamp As String = Format(Now.Date, "MM-dd-yy")

    <Fact>
    Public Sub Start_lists_the_reports_of_the_folder_with_their_work_orders()
        MakeReport("W200001") : MakeReport("W200002")
        Dim f = ShowMain()

        Pump(Function() f.gridSR.Items.Count = 2)
        ' The column is found by its header text, so the test does not depend on the column's
        ' position.
        Dim wo As Integer = f.gridSR.Columns.Cast(Of ColumnHeader)().First(Function(c) c.Text = "Work Order").Index
        Assert.Equal({"W200001", "W200002"}, f.gridSR.Items.Cast(Of ListViewItem)().Select(Function(i) i.SubItems(wo).Text).ToArray())
        Assert.Equal(Folder, f.ShComboBox1.Text)

        ' A report written after the window is open must show up as the third item without any
        ' user action.
        MakeReport("W200003")
        Pump(Function() f.gridSR.Items.Count = 3)
        Assert.Equal("W200003", f.gridSR.Items(2).SubItems(wo).Text)
    End Sub

    <Fact>
    Public Sub Upload_shows_progress_asks_about_the_failed_report_and_moves_the_uploaded_ones()
        ' All three work orders are cleared so the row counts below start from the seed rows.
        ClearUploads("W200001") : ClearUploads("W200002") : ClearUploads("W200003")
        ' The middle report has a one-character segment number that fails validation, so only that
        ' report should reach the error dialog.
        Dim good = MakeReport("W200001"), bad = MakeReport("W200002", "1"), good2 = MakeReport("W200003")
        Dim done As String = Directory.CreateDirectory(Path.Combine(Folder, "done")).FullName
        Dim f = ShowMain()
        ' ShowMain does not set the move options, so they are switched on here, before the upload
        ' runs.
        DBSUpload.g_UploadOptions.MoveServiceReport = True
        DBSUpload.g_UploadOptions.MoveServiceReportLocation = done
        Pump(Function() f.gridSR.Items.Count = 3)
        ' Selecting every listed report makes ProcessFiles work on all three.
        For Each i As ListViewItem In f.gridSR.Items : i.Selected = True : Next
        Dim progress As String = "", results As String = ""

        WithDialogs(Sub(d)
                        ' The status text is captured as the status form closes, because the form
                        ' is gone by the time ProcessFiles returns.
                        If TypeOf d Is DBSUpload.frmStatus Then AddHandler d.FormClosing, Sub() progress &= CType(d, DBSUpload.frmStatus).TextBox1.Text
                        ' Ignore skips the failed report and lets the run go on to the next one.
                        If TypeOf d Is DBSUpload.frmErrors Then CType(d, DBSUpload.frmErrors).cmdIgnore.PerformClick()
                        If TypeOf d Is DBSUpload.frmResults Then results = CType(d, DBSUpload.frmResults).txtLog.Text : d.Close()
                    End Sub, AddressOf f.ProcessFiles)

        Assert.Contains("Connecting to DBS...", progress)
        Assert.Contains("W200001: Successfully uploaded to DBS.", results)
        Assert.Contains("Report moved", results)
        Assert.Contains("W200002: The user ignored the upload.", results)
        Assert.Contains("W200003: Successfully uploaded to DBS.", results)
        ' Uploaded reports end up in the done folder and leave the source folder. The ignored
        ' report stays where it was and adds no labor rows.
        Assert.True(File.Exists(Path.Combine(done, Path.GetFileName(good))))
        Assert.False(File.Exists(good))
        Assert.True(File.Exists(bad))
        Assert.False(File.Exists(good2))
        For Each wo As String In {"W200001", "W200003"}
            Assert.Equal(1, Scalar("SELECT COUNT(*) FROM WOPLAPR0 WHERE LABWO = ?", wo))
            Assert.Equal(1, Scalar("SELECT COUNT(*) FROM WOPSIMS0 WHERE WONO = ?", wo))
        Next
        Assert.Equal(0, Scalar("SELECT COUNT(*) FROM WOPLAPR0 WHERE LABWO = ?", "W200002"))
    End Sub

    <Fact>
    Public Sub View_opens_the_selected_report_in_the_service_report_viewer()
        Dim report = MakeReport("W200001")
        Dim restore As Action = Nothing
        ' The fake viewer is set up before the window opens. restore runs in Finally, so the
        ' registry is put back even if Pump times out.
        Dim args = FakeReportViewer(restore)
        Try
            Dim f = ShowMain()
            Pump(Function() f.gridSR.Items.Count = 1)
            f.gridSR.Items(0).Selected = True
            f.cmdView.PerformClick()
            Pump(Function() File.Exists(args))
        Finally
            restore()
        End Try
        ' The viewer must receive exactly the report's full path and nothing else.
        Assert.Equal(report, File.ReadAllText(args).Trim())
    End Sub

    <Fact>
    Public Sub Settings_dialog_lists_the_odbc_data_sources_and_saves_the_choices()
        ' A fresh options object clears whatever earlier tests left in the global.
        DBSUpload.g_UploadOptions = New SRUpload.UploadOptions()
        Dim d As New DBSUpload.frmODBCLogon()
        d.Show()
        ' Waiting for more than one entry makes sure the list has been filled from the data
        ' sources before the test selects one.
        Pump(Function() d.cboDSNList.Items.Count > 1)
        Assert.Contains("DBS", d.cboDSNList.Items.Cast(Of String)())
        Assert.Equal("&DSN: ", d.lblDsn.Text)

        d.cboDSNList.SelectedItem = "DBS"
        ' The user name is typed in lower case. The assertions expect it saved in upper case and
        ' the password not saved at all.
        d.txtUID.Text = "tech" : d.txtPWD.Text = "secret"
        d.chkSIMS.Checked = True : d.chkLabor.Checked = True
        d.cmdOK.PerformClick()

        Assert.Equal(DialogResult.OK, d.DialogResult)
        ' A new UploadOptions reads back what OK persisted. SMU was left unchecked, so DBSNoSMU is
        ' expected.
        Dim saved As New SRUpload.UploadOptions()
        Assert.Equal("DBS", saved.DSN)
        Assert.Equal("TECH", saved.UserName)
        Assert.Equal("", saved.Password)
        Assert.Equal(SRUpload.UploadOptions.DBSSIMSUpload.DBSUploadSIMS, saved.SIMSSetting)
        Assert.Equal(SRUpload.UploadOptions.DBSLaborUpload.DBSUploadlabor, saved.LaborSetting)
        Assert.Equal(SRUpload.UploadOptions.DBSSMUUpload.DBSNoSMU, saved.SMUSetting)
    End Sub

    <Fact>
    Public Sub ODBC_button_starts_the_administrator_and_reloads_the_list_when_it_closes()
        DBSUpload.g_UploadOptions = New SRUpload.UploadOptions()
        Dim d As New DBSUpload.frmODBCLogon()
        d.Show()
        Pump(Function() d.cboDSNList.Items.Count > 1)
        ' The list is emptied, so the data source showing up again proves the list was reloaded
        ' after the administrator exits.
        d.cboDSNList.Items.Clear()

        d.ButtonODBC.PerformClick()
        Dim admin As Process = Nothing
        Pump(Function()
                 admin = Process.GetProcesses().FirstOrDefault(Function(p) CommandLine(p.Id).Contains("odbcad32.exe"))
                 Return admin IsNot Nothing
             End Function)
        ' Killing the administrator process plays the part of the user closing it.
        admin.Kill()

        Pump(Function() d.cboDSNList.Items.Contains("DBS"))
    End Sub

    Private Shared Function CommandLine(ByVal pid As Integer) As String
        Try
            ' /proc/pid/cmdline holds the arguments separated by NUL characters, and Contains
            ' still finds the program name. A process that has exited or cannot be read returns ""
            ' and is passed over.
            Return File.ReadAllText("/proc/" & pid & "/cmdline")
        Catch ex As Exception
            Return ""
        End Try
    End Function

    <Fact>
    Public Sub Download_saves_the_work_order_as_a_new_report_in_the_default_folder()
        Dim f = ShowMain()
        DBSUpload.g_UploadOptions.EnableDefaultDownloadLocation = True
        DBSUpload.g_UploadOptions.DefaultDownloadLocation = Folder
        ' Index 1 selects the download tab, which holds the work order box and the save, open and
        ' email buttons.
        f.TabControl1.SelectedIndex = 1
        f.txtWorkOrder.Text = "W200001"
        Dim title As String = ""

        WithDialogs(Sub(d)
                        ' The title is recorded and the dialog closed, so that PerformClick can
                        ' return.
                        title = d.Text
                        d.Close()
                    End Sub, AddressOf f.cmdSaveReport.PerformClick)

        Assert.Equal("Service Report Downloaded", title)
        ' The report is saved in the default download folder as work order, underscore, Stamp. A
        ' download log page is written to the shared data folder.
        Dim doc As New XmlDocument : doc.Load(Path.Combine(Folder, "W200001_" & Stamp & ".stw"))
        Assert.Equal("W200001", doc.SelectSingleNode("/STWSERVICEREPORT/REPHEADER/WORKORDER").InnerText)
        Assert.True(File.Exists(Path.Combine(DataPath, "DOWNLOADLOG.HTML")))
    End Sub

    <Fact>
    Public Sub Download_and_open_hands_a_temporary_report_to_the_viewer()
        Dim restore As Action = Nothing
        Dim args = FakeReportViewer(restore)
        Try
            Dim f = ShowMain()
            f.TabControl1.SelectedIndex = 1
        f.txtWorkOrder.Text = "W200001"
            f.cmdOpenReport.PerformClick()
            Pump(Function() File.Exists(args))
        Finally
            restore()
        End Try
        Dim temp As String = Path.Combine(Path.GetTempPath(), "W200001_" & Stamp & ".stw")
        ' The viewer receives the temporary report's path followed by " /t".
        Assert.Equal(temp & " /t", File.ReadAllText(args).Trim())
        Assert.Contains("<WORKORDER>W200001</WORKORDER>", File.ReadAllText(temp))
    End Sub

    <Fact>
    Public Sub Download_and_email_puts_the_report_in_a_message_in_the_outbox()
        Dim outbox As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "Outbox")
        ' Files already in the outbox are remembered, so Single below finds the one message this
        ' click creates. Single throws if there are none or several.
        Dim before As New HashSet(Of String)(If(Directory.Exists(outbox), Directory.GetFiles(outbox), {}))
        Dim f = ShowMain()
        f.TabControl1.SelectedIndex = 1
        f.txtWorkOrder.Text = "W200001"

        f.cmdEmail.PerformClick()

        Dim mail As String = Directory.GetFiles(outbox).Single(Function(m) Not before.Contains(m))
        Dim text As String = File.ReadAllText(mail)
        Assert.Contains("Subject: W200001_" & Stamp & ".stw", text)
        ' "Subject:" is 8 characters, so IndexOf + 10 starts just past "Subject: W". That cuts the
        ' subject's own copy of the name, so the name must appear again further on in the message.
        Assert.Contains("W200001_" & Stamp & ".stw", text.Substring(text.IndexOf("Subject:") + 10))
    End Sub

    <Fact>
    Public Sub Error_dialog_shows_the_upload_log_as_html_and_more_on_request()
        ClearUploads("W200002")
        Dim c As New SRUpload.UploadController()
        c.Options.DSN = "DBS" : c.Options.UploadStatistics = False
        ' Uploading a report with segment "1" fails validation and leaves a log for the error
        ' dialog to show.
        c.Upload(CObj(MakeReport("W200002", "1")))
        Dim d As New DBSUpload.frmErrors()
        d.ErrorLogFile = c.GetErrorLogFile()
        d.ServiceReport = "W200002_1.stw"
        Dim page As String = Path.Combine(DataPath, "UPLOADLOG.HTML")

        d.Show()
        ' The page is read right after Show to get the short view. More Info then rewrites the
        ' same file with the detailed entries.
        Dim brief As String = File.ReadAllText(page)
        d.cmdMoreInfo.PerformClick()
        Dim more As String = File.ReadAllText(page)

        Assert.Contains("Segment number '1' must be 2 characters.", brief)
        Assert.DoesNotContain("Opening the service report.", brief)
        Assert.Contains("Opening the service report.", more)
        ' The page's stylesheet is written next to it in the data folder.
        Assert.True(File.Exists(Path.Combine(DataPath, "uploadlog.css")))
    End Sub

    <Fact>
    Public Sub Help_desk_shows_the_support_contacts()
        Dim f = ShowMain()
        Dim voice As String = Nothing
        WithDialogs(Sub(d)
                        ' The dialog is cast directly, so any other modal form opening during the
                        ' click would throw here.
                        voice = CType(d, DBSUpload.frmHelpDesk).lblVoiceNo.Text
                        CType(d, DBSUpload.frmHelpDesk).cmdOK.PerformClick()
                    End Sub, AddressOf f.mnu_HelpDesk.PerformClick)
        Assert.Equal("(800) 555-0100 or (555) 010-0100", voice)
    End Sub

    <Fact>
    Public Sub About_shows_the_product_and_its_version()
        Dim f = ShowMain()
        Dim text As String = Nothing
        WithDialogs(Sub(d)
                        Dim a = CType(d, DBSUpload.frmAbout)
                        ' Title and version are joined with a space, so one comparison checks the
                        ' product name and the assembly version together.
                        text = a.lblTitle.Text & " " & a.lblVersion.Text
                        a.cmdOK.PerformClick()
                    End Sub, AddressOf f.mnuHelp_About.PerformClick)
        Assert.Equal("SIMS DBS Upload Utility Version 1.0.0.0", text)
    End Sub

    <Fact>
    Public Sub Exit_saves_the_folder_and_the_column_widths()
        Dim f = ShowMain()
        Dim wo = f.gridSR.Columns.Cast(Of ColumnHeader)().First(Function(c) c.Text = "Work Order")
        ' The width is changed before Exit, so the saved value shows whether Exit picks up the
        ' current width.
        wo.Width = 140

        f.cmdExit.PerformClick()

        Dim saved As New SRUpload.UploadOptions()
        Assert.Equal(Folder, saved.StickyPath)
        ' Saved column settings are indexed by the HeaderColumn enumeration value.
        Assert.Equal(140, saved.Columns(CInt(SRUpload.UploadOptions.HeaderColumn.WorkOrder)).Width)
    End Sub
End Class
