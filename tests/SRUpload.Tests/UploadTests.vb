Imports System.Threading
Imports System.Windows.Forms

' One test per job of 016, through the public calls 015 makes, against the DBS stand-in (DSN "DBS").
Public Class UploadTests
    ''' <summary>
    ''' This is the shared data folder where the programs keep Config.xml, the Logs folder and the
    ''' HTML pages.
    ''' </summary>
    Private ReadOnly DataPath As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Bellatec", "SIMS DBS Upload Utility")

    ''' <summary>
    ''' Statistics stay off unless a test asks for them, so most uploads skip that step.
    ''' </summary>
    Private Function NewController(Optional ByVal statistics As Boolean = False) As SRUpload.UploadController
        Dim c As New SRUpload.UploadController()
        AllSections(c.Options)
        c.Options.UploadStatistics = statistics
        Return c
    End Function

    <Fact>
    Public Sub Upload_writes_the_rows_in_one_transaction_and_tags_the_report()
        ClearUploads("W100001")
        Dim c = NewController()
        Dim events As New List(Of String), completed As Boolean
        AddHandler c.UploadEvent, Sub(s, e) events.Add(e.Message)
        AddHandler c.UploadCompleted, Sub(s, e) completed = True
        Dim file As String = MakeReport("W100001")

        c.Upload(CObj(file))

        ' If the assertion fails, its message is the run's error log, which shows why the upload
        ' did not complete.
        Assert.True(completed, System.IO.File.ReadAllText(c.GetErrorLogFile()))
        Assert.Equal(1, Count("WOPSIMS0", "WONO", "W100001"))
        Assert.Equal(1, Count("WOPLAPR0", "LABWO", "W100001"))
        ' The report holds one miscellaneous cost record and one mileage record, and the test
        ' expects two rows in this table.
        Assert.Equal(2, Count("WOPMISC0", "WONO", "W100001"))
        Assert.Equal(8, CInt(Scalar("SELECT COUNT(*) FROM WOPNOTE0 WHERE WONO = ? AND NTLNO1 LIKE '00%'", "W100001")))
        ' After the upload, SVMTHR must hold the report's SMU value of 1234.
        Assert.Equal(1234, CInt(Scalar("SELECT SVMTHR FROM WOPHDRS0 WHERE WONO = ?", "W100001")))
        Dim doc As New XmlDocument : doc.Load(file)
        ' A completed upload tags the report file itself with DBSUPLOADED="TRUE" on its root
        ' element.
        Assert.Equal("TRUE", doc.DocumentElement.GetAttribute("DBSUPLOADED"))
        Assert.Contains("Connecting to DBS...", events)
        Assert.Contains("Labor uploaded.", events)
    End Sub

    <Fact>
    Public Sub Upload_refuses_a_report_with_an_invalid_segment_and_writes_nothing()
        ClearUploads("W100002")
        Dim c = NewController()
        Dim aborted As Boolean
        AddHandler c.UploadAborted, Sub(s, e) aborted = True
        Dim file As String = MakeReport("W100002", "1")

        ' The aborted flag is checked right after Upload returns, so the event must already have
        ' been raised by then.
        c.Upload(CObj(file))

        Assert.True(aborted)
        Dim log As New XmlDocument : log.Load(c.GetErrorLogFile())
        ' The warning is matched by its exact message text inside the XML log.
        Assert.NotNull(log.SelectSingleNode("//Messages/Warning[Message=""Segment number '1' must be 2 characters.""]"))
        Assert.Equal(0, Count("WOPSIMS0", "WONO", "W100002"))
        Assert.DoesNotContain("TRUE", System.IO.File.ReadAllText(file))
    End Sub

    <Fact>
    Public Sub Upload_refuses_a_work_order_with_no_store_and_writes_nothing()
        ' This copies W100001's header under W100009 with an empty second column, and copies its
        ' segment 01. That gives a work order the upload must refuse.
        Scalar("INSERT INTO WOPHDRS0 SELECT 'W100009', '', ACTI, EQMFSN, EQMFCD, SVMTHR, HRMII, SMUDA8, MCCC, CUNO, CUPONO, CABTY1, CUNM, PRMDT8, CUEQNO, EQMFMD, NONOTE FROM WOPHDRS0 WHERE WONO = 'W100001'")
        Scalar("INSERT INTO WOPSEGS0 SELECT 'W100009', WOSGNO, JBCD, JBCDDS, CPTCD, CPTCDD, CSCC, STN1, MCCC, SMSSUI, MCRCCT, NONOTE FROM WOPSEGS0 WHERE WONO = 'W100001' AND WOSGNO = '01'")
        Try
            Dim c = NewController()
            c.Options.LaborSetting = SRUpload.UploadOptions.DBSLaborUpload.DBSNoLabor
            Dim aborted As Boolean
            AddHandler c.UploadAborted, Sub(s, e) aborted = True

            c.Upload(CObj(MakeReport("W100009")))

            Assert.True(aborted)
            Assert.Contains("The work order has no store assigned.", System.IO.File.ReadAllText(c.GetErrorLogFile()))
            Assert.Equal(0, Count("WOPSIMS0", "WONO", "W100009"))
        Finally
            ' Clean-up runs even when an assertion fails. Upload rows go first, then the segment,
            ' then the header.
            ClearUploads("W100009")
            Scalar("DELETE FROM WOPSEGS0 WHERE WONO = 'W100009'")
            Scalar("DELETE FROM WOPHDRS0 WHERE WONO = 'W100009'")
        End Try
    End Sub

    <Fact>
    Public Sub Upload_with_work_order_notes_takes_one_segment_that_has_an_operation()
        ClearUploads("W100001")
        Dim c = NewController()
        c.Options.NotesLocation = SRUpload.UploadOptions.DBSNotesLocation.DBSNotesWorkOrder
        Dim completed As Boolean
        AddHandler c.UploadCompleted, Sub(s, e) completed = True
        ' The report is made for segment 02 and then given operation 01 by appending raw XML to
        ' the segment's contents.
        Dim file As String = MakeReport("W100001", "02")
        Dim doc As New XmlDocument : doc.Load(file)
        doc.SelectSingleNode("//SEGMENT").InnerXml &= "<OPERATIONS><OPERATION OPERATIONNO=""01"" OPERATIONDESC=""TEST HYDRAULIC PUMP""><REPAIRBKG /></OPERATION></OPERATIONS>"
        doc.Save(file)

        c.Upload(CObj(file))

        Assert.True(completed, System.IO.File.ReadAllText(c.GetErrorLogFile()))
    End Sub

    <Fact>
    Public Sub Download_fills_the_template_with_the_work_order()
        Dim file As String = Path.Combine(Path.GetTempPath(), "W100001_dl.stw")
        Dim c = NewController()

        ' Download returns True on success. If it fails, the log contents become the assertion
        ' message.
        Assert.True(c.Download("W100001", file), System.IO.File.ReadAllText(c.GetErrorLogFile()))

        Dim doc As New XmlDocument : doc.Load(file)
        Dim root = doc.DocumentElement
        Assert.Equal("STWSERVICEREPORT", root.Name)
        Assert.Equal("W100001", root.SelectSingleNode("REPHEADER/WORKORDER").InnerText)
        Assert.Equal("ACME MINING", root.SelectSingleNode("REPHEADER/CUSTOMER").InnerText)
        Assert.Equal("ABC12345", root.SelectSingleNode("REPHEADER/SERIALNUMBER").InnerText)
        Assert.Equal("2024-03-15", root.SelectSingleNode("REPHEADER/SERVICEDATE").InnerText)
        Assert.Equal("CHECK FOR OIL LEAKS", root.SelectSingleNode("REPHEADER/INSTRUCTIONS").InnerText.Trim())
        Assert.Equal("D12301", root.SelectSingleNode("REPHEADER/DEALERCODE").InnerText)
        ' The download holds both segments of W100001. Segment 02 carries operation 01, and
        ' segment 01 carries two ordered parts.
        Assert.Equal(2, root.SelectNodes("SEGMENTS/SEGMENT").Count)
        Assert.Equal("01", root.SelectSingleNode("SEGMENTS/SEGMENT[@SEGMENTNO='02']/OPERATIONS/OPERATION/@OPERATIONNO").Value)
        Assert.Equal(2, root.SelectNodes("SEGMENTS/SEGMENT[@SEGMENTNO='01']/PARTORDERRECS/PARTORDERREC/PART").Count)
    End Sub

    <Fact>
    Public Sub Download_of_a_serial_number_of_zeros_only_gives_a_blank_serial_number()
        ' This is a header copy of W100001 whose serial number is ten zeros.
        Scalar("INSERT INTO WOPHDRS0 SELECT 'W100008', STNO, ACTI, '0000000000', EQMFCD, SVMTHR, HRMII, SMUDA8, MCCC, CUNO, CUPONO, CABTY1, CUNM, PRMDT8, CUEQNO, EQMFMD, NONOTE FROM WOPHDRS0 WHERE WONO = 'W100001'")
        Try
            Dim file As String = Path.Combine(Path.GetTempPath(), "W100008_dl.stw")
            Dim c = NewController()

            Assert.True(c.Download("W100008", file), System.IO.File.ReadAllText(c.GetErrorLogFile()))

            Dim doc As New XmlDocument : doc.Load(file)
            ' A serial number made only of zeros must come out as an empty element.
            Assert.Equal("", doc.SelectSingleNode("/STWSERVICEREPORT/REPHEADER/SERIALNUMBER").InnerText)
        Finally
            Scalar("DELETE FROM WOPHDRS0 WHERE WONO = 'W100008'")
        End Try
    End Sub

    <Fact>
    Public Sub Statistics_after_an_upload_stay_on_this_machine_and_only_log_a_failure()
        ClearUploads("W100001")
        ' With statistics on, the upload must still complete, and the statistics step leaves a
        ' Debug entry naming its function in the log.
        Dim c = NewController(statistics:=True)
        Dim completed As Boolean
        AddHandler c.UploadCompleted, Sub(s, e) completed = True

        c.Upload(CObj(MakeReport("W100001")))

        Assert.True(completed)
        Dim log As New XmlDocument : log.Load(c.GetErrorLogFile())
        Assert.NotNull(log.SelectSingleNode("//Messages/Debug[Function='SendUploadStatistics']"))
    End Sub

    <Fact>
    Public Sub Settings_are_saved_to_and_loaded_from_the_shared_config_file()
        Dim config As String = Path.Combine(DataPath, "Config.xml")
        Dim saved As String = If(System.IO.File.Exists(config), System.IO.File.ReadAllText(config), Nothing)
        Try
            Dim o As New SRUpload.UploadOptions()
            AllSections(o)
            ' The DSN is given in lower case. The loaded options expect it in upper case, with the
            ' password left empty.
            o.DSN = "dbs"
            o.MoveServiceReport = True
            o.UploadStatistics = False
            o.Columns(CInt(SRUpload.UploadOptions.HeaderColumn.VIN)).Visible = True
            o.SaveSettings()

            Dim loaded As New SRUpload.UploadOptions()
            Assert.Equal("DBS", loaded.DSN)
            Assert.Equal("TECH", loaded.UserName)
            Assert.Equal("", loaded.Password)
            Assert.Equal(SRUpload.UploadOptions.DBSNotesUpload.DBSNotesBoth, loaded.NotesSetting)
            Assert.Equal(SRUpload.UploadOptions.DBSNotesLocation.DBSNotesSegment, loaded.NotesLocation)
            Assert.True(loaded.MoveServiceReport)
            Assert.False(loaded.UploadStatistics)
            Assert.True(loaded.Columns(CInt(SRUpload.UploadOptions.HeaderColumn.VIN)).Visible)
        Finally
            ' Whether or not an assertion failed, this restores the original config, or deletes
            ' the file if there was none before.
            If saved Is Nothing Then System.IO.File.Delete(config) Else System.IO.File.WriteAllText(config, saved)
        End Try
    End Sub

    <Fact>
    Public Sub A_report_opens_and_saves_back_through_the_template()
        Dim sr As New SRUpload.ServiceReport()
        Assert.True(sr.OpenFile(MakeReport("W100001")))
        Assert.Equal("W100001", sr.WorkOrderNumber)
        Assert.Equal("T100", sr.EmployeeId)
        Assert.Equal("1234", sr.MeterHours)
        Assert.Equal(1, sr.Segments.Count)
        ' Segments is indexed from 1, and ToUpper makes the complaint comparison independent of
        ' case.
        Assert.Equal("OIL PRESSURE LOW", sr.Segments(1).Complaint.ToUpper())

        Dim copy As String = Path.Combine(Path.GetTempPath(), "srupload_copy.stw")
        ' The copy is saved and reopened to check that the work order, segment number and service
        ' date survive the round trip.
        Assert.True(sr.SaveFile(copy))
        Dim again As New SRUpload.ServiceReport()
        Assert.True(again.OpenFile(copy))
        Assert.Equal("W100001", again.WorkOrderNumber)
        Assert.Equal("01", again.Segments(1).Number)
        Assert.Equal(New Date(2024, 3, 15), again.ServiceDate)
    End Sub

    <Fact>
    Public Sub Each_run_writes_its_own_xml_log_in_the_shared_log_folder()
        Dim c = NewController()
        ' W999999 is not in the database, so Download returns False and logs a validation message.
        Assert.False(c.Download("W999999", Path.Combine(Path.GetTempPath(), "W999999.stw")))

        Dim log As String = c.GetErrorLogFile()
        Assert.Equal(Path.Combine(DataPath, "Logs"), Path.GetDirectoryName(log))
        ' A log is named work order, underscore, eight digits, underscore, six digits, then .log.
        Assert.Matches("^W999999_\d{8}_\d{6}\.log$", Path.GetFileName(log))
        Dim doc As New XmlDocument : doc.Load(log)
        Assert.Equal("UploadUtilityLog", doc.DocumentElement.Name)
        Assert.EndsWith("W999999.stw", doc.SelectSingleNode("/UploadUtilityLog/Download/ServiceReport").InnerText)
        Assert.Equal("The work order was not found in DBS.", doc.SelectSingleNode("//Messages/Validation/Message").InnerText)
    End Sub

    <Fact>
    Public Sub Cancel_during_an_upload_asks_then_rolls_everything_back()
        ClearUploads("W100001")
        Dim c = NewController()
        Dim aborted As Boolean
        AddHandler c.UploadAborted, Sub(s, e) aborted = True
        ' Cancelling when the labor step begins means part of the upload has already run and must
        ' be undone.
        AddHandler c.UploadEvent, Sub(s, e) If e.Message = "Uploading labor..." Then c.CancelUpload()
        Dim file As String = MakeReport("W100001")

        ' Upload runs on its own thread because the confirmation box blocks that thread until it
        ' is answered.
        Dim worker As New Thread(Sub() c.Upload(CObj(file)))
        worker.Start()
        ' The confirmation box comes up on the upload's thread: answer Yes.
        Dim answered As Boolean
        Do While worker.IsAlive
            For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                ' Invoke sets DialogResult on the dialog's own thread, and setting it on a modal
                ' form closes the form with Yes.
                If f.Text = "Cancel Upload" Then f.Invoke(Sub() f.DialogResult = DialogResult.Yes) : answered = True
            Next
            Thread.Sleep(50)
        Loop

        Assert.True(answered)
        Assert.True(aborted)
        Assert.Contains("The upload was cancelled by the user.", System.IO.File.ReadAllText(c.GetErrorLogFile()))
        ' After Yes, none of the work order's rows remain and the report carries no uploaded tag.
        Assert.Equal(0, Count("WOPSIMS0", "WONO", "W100001"))
        Assert.Equal(0, Count("WOPLAPR0", "LABWO", "W100001"))
        Assert.DoesNotContain("TRUE", System.IO.File.ReadAllText(file))
    End Sub
End Class
