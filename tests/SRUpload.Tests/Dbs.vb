Imports System.Data.Odbc

' Reports made for the tests and a look into the DBS stand-in (system DSN "DBS", made by the setup step).
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Module Dbs
    Public Const DSN As String = "DBS"

    ''' <summary>
    ''' Each value is bound to the next "?" in order, and ExecuteScalar's raw result is returned.
    ''' The same helper therefore serves both the DELETE statements and the counts.
    ''' </summary>
    Public Function Scalar(ByVal sql As String, ByVal ParamArray values() As Object) As Object
        Using cn As New OdbcConnection("DSN=" & DSN)
            cn.Open()
            Using cmd As New OdbcCommand(sql, cn)
                For Each v As Object In values
                    cmd.Parameters.AddWithValue("?", v)
                Next
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    ' Removes what earlier runs uploaded for a work order, so each run starts from the seed rows.
    Public Sub ClearUploads(ByVal wo As String)
        ' Each table is cleared by its own statement. In the notes table, rows whose NTLNO1 is one
        ' of the four listed values survive.
        Scalar("DELETE FROM WOPSIMS0 WHERE WONO = ?", wo)
        Scalar("DELETE FROM WOPLAPR0 WHERE LABWO = ?", wo)
        Scalar("DELETE FROM WOPMISC0 WHERE WONO = ?", wo)
        Scalar("DELETE FROM WOPNOTE0 WHERE WONO = ? AND NTLNO1 NOT IN ('WWW', 'XXX', 'YYY', 'ZZZ')", wo)
    End Sub

    Public Function Count(ByVal table As String, ByVal woColumn As String, ByVal wo As String) As Integer
        ' Table and column names are written into the SQL text, and only the work order is bound
        ' as a parameter. CInt turns the returned count into an Integer.
        Return CInt(Scalar("SELECT COUNT(*) FROM " & table & " WHERE " & woColumn & " = ?", wo))
    End Function

    ' A service report of one segment with a part failure, labor, a miscellaneous cost, mileage and notes.
    Public Function MakeReport(ByVal wo As String, Optional ByVal segment As String = "01") As String
        ' The file goes to the temp folder under a GUID name, so the name carries neither work
        ' order nor segment. This report adds a miscellaneous cost and a mileage record.
        Dim file As String = Path.Combine(Path.GetTempPath(), "srupload_" & Guid.NewGuid().ToString("N") & ".stw")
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
  <MISCCOST><MISCCOSTSREC><EMPLOYEEID>T100</EMPLOYEEID><DATE>2024-03-15</DATE><CHARGECODE>MS1</CHARGECODE><QTY>2</QTY><DESCRIPTION>Rags</DESCRIPTION>
   <COST>12.50</COST><COMMENTS /></MISCCOSTSREC></MISCCOST>
  <MILEAGE><MILEAGEREC><EMPLOYEEID>T100</EMPLOYEEID><DATE>2024-03-15</DATE><CHARGECODE>ML1</CHARGECODE><QTY>42</QTY><VEHICLE>V12</VEHICLE></MILEAGEREC></MILEAGE>
 </SEGMENT></SEGMENTS>
</STWSERVICEREPORT>")
        Return file
    End Function

    ' Upload options with every section switched on, against the stand-in DSN.
    Public Sub AllSections(ByVal o As SRUpload.UploadOptions)
        ' Along with the data source, a user name and password are set, and every section setting
        ' is set to its upload value.
        o.DSN = DSN
        o.UserName = "TECH"
        o.Password = "secret"
        o.SIMSSetting = SRUpload.UploadOptions.DBSSIMSUpload.DBSUploadSIMS
        o.SMUSetting = SRUpload.UploadOptions.DBSSMUUpload.DBSUploadSMU
        o.LaborSetting = SRUpload.UploadOptions.DBSLaborUpload.DBSUploadlabor
        o.MiscellaneousUpload = SRUpload.UploadOptions.DBSMiscUpload.DBSUploadMisc
        o.MileageUpload = SRUpload.UploadOptions.DBSMileageUpload.DBSUploadMileage
        o.NotesSetting = SRUpload.UploadOptions.DBSNotesUpload.DBSNotesBoth
        o.NotesLocation = SRUpload.UploadOptions.DBSNotesLocation.DBSNotesSegment
    End Sub
End Module
