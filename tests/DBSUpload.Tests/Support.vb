Imports System.Data.Odbc
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' What the tests of 015 share: reports made for them, a look into the DBS stand-in (DSN "DBS" of the
' setup step), the shared Config.xml set aside (each test starts without one) and put back, and a driver
' that answers the modal dialogs.
Public MustInherit Class UtilityTest
    Implements IDisposable

    ''' <summary>
    ''' The programs write Config.xml, logs and HTML pages under this common application data
    ''' folder, so every test sees the same files.
    ''' </summary>
    Protected Shared ReadOnly DataPath As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Bellatec", "SIMS DBS Upload Utility")
    Private ReadOnly config As String = Path.Combine(DataPath, "Config.xml")
    Private ReadOnly savedConfig As String
    ''' <summary>
    ''' A GUID in "N" form (32 hex digits, no hyphens) gives each test instance its own folder, so
    ''' one test's reports never appear in another's list.
    ''' </summary>
    Protected ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "dbsupload_" & Guid.NewGuid().ToString("N"))

    Protected Sub New()
        ' The current config is read before it is deleted. Nothing records that there was none,
        ' which tells Dispose to delete rather than rewrite the file.
        savedConfig = If(File.Exists(config), File.ReadAllText(config), Nothing)
        File.Delete(config)
        Directory.CreateDirectory(Folder)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' OpenForms is copied to a list first, because disposing a form removes it from that
        ' collection during the loop.
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            f.Dispose()
        Next
        ' The config is put back exactly as the constructor found it, then the test folder is
        ' removed with everything in it.
        If savedConfig Is Nothing Then File.Delete(config) Else File.WriteAllText(config, savedConfig)
        Directory.Delete(Folder, True)
    End Sub

    ' The main window on the test's folder, with the upload settings every section needs.
    Protected Function ShowMain() As DBSUpload.frmMain
        Dim f As New DBSUpload.frmMain()
        ' The options are set on the shared global after the form is constructed and before it is
        ' shown.
        With DBSUpload.g_UploadOptions
            .StickyPath = Folder
            .DSN = "DBS" : .UserName = "TECH" : .Password = "secret"
            .SIMSSetting = SRUpload.UploadOptions.DBSSIMSUpload.DBSUploadSIMS
            .SMUSetting = SRUpload.UploadOptions.DBSSMUUpload.DBSUploadSMU
            .LaborSetting = SRUpload.UploadOptions.DBSLaborUpload.DBSUploadlabor
            .MiscellaneousUpload = SRUpload.UploadOptions.DBSMiscUpload.DBSUploadMisc
            .MileageUpload = SRUpload.UploadOptions.DBSMileageUpload.DBSUploadMileage
            .NotesSetting = SRUpload.UploadOptions.DBSNotesUpload.DBSNotesBoth
            .NotesLocation = SRUpload.UploadOptions.DBSNotesLocation.DBSNotesSegment
            .UploadStatistics = False
        End With
        f.Show()
        ' ShowMain returns only once the grid has columns, so callers can look up a column by its
        ' header text straight away.
        Pump(Function() f.gridSR.Columns.Count > 0)
        Return f
    End Function

    ' Runs the UI until the condition holds (at most 60 s).
    Protected Shared Sub Pump(ByVal until As Func(Of Boolean))
        ' The condition is polled between DoEvents calls so queued UI work such as timers and list
        ' refreshes can run. The 20 ms sleep avoids spinning, and after 60 s a TimeoutException
        ' fails the test.
        Dim stop_ As Date = Date.Now.AddSeconds(60)
        Do Until until()
            If Date.Now > stop_ Then Throw New TimeoutException()
            Application.DoEvents()
            Thread.Sleep(20)
        Loop
    End Sub

    ' Calls answer each time a form opens while action runs (the modal dialogs of the program, some reused).
    Protected Shared Sub WithDialogs(ByVal answer As Action(Of Form), ByVal action As Action)
        ' A Windows Forms timer ticks on the UI thread, including inside the message loop of a
        ' modal ShowDialog, so answer runs while action is blocked in that dialog. The seen set
        ' answers each shown modal form once. A form is dropped from the set when it hides, so a
        ' reused dialog is answered again when it is shown again.
        Dim seen As New HashSet(Of Form)
        Dim timer As New System.Windows.Forms.Timer With {.Interval = 20}
        AddHandler timer.Tick, Sub()
                                   For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                       If f.Visible AndAlso f.Modal AndAlso seen.Add(f) Then
                                           AddHandler f.VisibleChanged, Sub() If Not f.Visible Then seen.Remove(f)
                                           answer(f)
                                       End If
                                   Next
                               End Sub
        timer.Start()
        Try
            action()
        Finally
            timer.Stop()
            timer.Dispose()
        End Try
    End Sub

    Protected Function MakeReport(ByVal wo As String, Optional ByVal segment As String = "01") As String
        ' The file name is the work order, an underscore and the segment, so MakeReport("W200002",
        ' "1") writes W200002_1.stw. The same segment text goes into the SEGMENTNO attribute.
        Dim file As String = Path.Combine(Folder, wo & "_" & segment & ".stw")
        System.IO.File.WriteAllText(file,
"<?xml version=""1.0""?>
<STWSERVICEREPORT version=""2008A"">
 <REPHEADER><WORKORDER>" & wo & "</WORKORDER><SERVICEDATE>2024-03-15</SERVICEDATE><EMPLOYEEID>T100</EMPLOYEEID>
  <CUSTOMER>Acme Mining</CUSTOMER><SMU>1234</SMU><SMUUNIT>HOURS</SMUUNIT></REPHEADER>
 <SEGMENTS><SEGMENT SEGMENTNO=""" & segment & """ SEGMENTDESC=""REPLACE ENGINE OIL PUMP"">
  <REPAIRBKG><CUSTOMERCOMPLAINT>Oil pressure low</CUSTOMERCOMPLAINT><FAILURECAUSE>Worn pump</FAILURECAUSE><DAMAGE>None</DAMAGE><COMMENTS>Replaced the pump</COMMENTS></REPAIRBKG>
  <PARTFAILED><PARTFAILEDREC><PARTNUMBER>1R-0750</PARTNUMBER><PARTNAME>Oil pump</PARTNAME><QTY>1</QTY><PRIMARY>1</PRIMARY><SECONDARY>2</SECONDARY>
   <GROUPNUMBER>123-4567</GROUPNUMBER><GROUPNAME>Lube</GROUPNAME><PARTFAILURECOMMENTS>Worn</PARTFAILURECOMMENTS><PRODUCTINOPERABLE>Yes</PRODUCTINOPERABLE></PARTFAILEDREC></PARTFAILED>
  <LABORDETAILS><LABORDETAILSREC><EMPLOYEEID>T100</EMPLOYEEID><DATE>2024-03-15</DATE><OVERTIMEINDICATOR>N</OVERTIMEINDICATOR><LABORCODE>100</LABORCODE>
   <STARTTIME>08:00</STARTTIME><ENDTIME>10:30</ENDTIME><MANHOURS>2.5</MANHOURS><SHIFT>1</SHIFT></LABORDETAILSREC></LABORDETAILS>
 </SEGMENT></SEGMENTS>
</STWSERVICEREPORT>")
        Return file
    End Function

    Protected Shared Function Scalar(ByVal sql As String, ByVal wo As String) As Integer
        Using cn As New OdbcConnection("DSN=DBS")
            cn.Open()
            Using cmd As New OdbcCommand(sql, cn)
                ' ODBC placeholders are positional, so this one value fills the single "?"
                ' whatever the parameter's name.
                cmd.Parameters.AddWithValue("?", wo)
                Return Convert.ToInt32(cmd.ExecuteScalar())
            End Using
        End Using
    End Function

    ' Removes what earlier runs uploaded for a work order, so each run starts from the seed rows.
    Protected Shared Sub ClearUploads(ByVal wo As String)
        ' Notes rows whose NTLNO1 is one of the four listed values are kept. Every other row of
        ' the work order in these four tables is deleted.
        For Each statement As String In {"DELETE FROM WOPSIMS0 WHERE WONO = ?", "DELETE FROM WOPLAPR0 WHERE LABWO = ?", "DELETE FROM WOPMISC0 WHERE WONO = ?",
                         "DELETE FROM WOPNOTE0 WHERE WONO = ? AND NTLNO1 NOT IN ('WWW', 'XXX', 'YYY', 'ZZZ')"}
            Scalar(statement, wo)
        Next
    End Sub

    ' Points HKLM\SOFTWARE\Bellatec\Service Report\Directory at a folder whose Executables\RptServer.exe
    ' is a script that records its arguments; returns the file it writes. Restore with the returned action.
    Protected Function FakeReportViewer(ByRef restore As Action) As String
        Dim exeDir As String = Path.Combine(Folder, "Executables")
        Directory.CreateDirectory(exeDir)
        Dim argsFile As String = Path.Combine(Folder, "rptserver-args.txt")
        ' The fake viewer writes its whole argument list to argsFile. A test can therefore wait
        ' for that file to appear and then read what the program passed.
        File.WriteAllText(Path.Combine(exeDir, "RptServer.exe"), "#!/bin/sh" & vbLf & "echo ""$@"" > """ & argsFile & """" & vbLf)
        Process.Start("chmod", "+x """ & Path.Combine(exeDir, "RptServer.exe") & """").WaitForExit()
        Dim key = Microsoft.Win32.Registry.LocalMachine.CreateSubKey("SOFTWARE\Bellatec\Service Report")
        Dim old As Object = key.GetValue("Directory")
        ' The closure captures the previous value, or Nothing if there was none, so restore can
        ' put it back or delete it. The caller must run restore, and the tests do so in Finally.
        key.SetValue("Directory", Folder)
        restore = Sub()
                      If old Is Nothing Then key.DeleteValue("Directory", False) Else key.SetValue("Directory", old)
                      key.Close()
                  End Sub
        Return argsFile
    End Function
End Class
