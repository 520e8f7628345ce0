' Runs service report uploads and downloads through a DBS object and logs each run to a new
' ErrorLog stored on the shared UploadOptions. An upload opens the report file and hands it to
' m_DBS.Upload. It commits on success or rolls back on any exception, then tags the report XML as
' uploaded and raises UploadCompleted. A download has m_DBS fill a cleared ServiceReport and saves
' it to disk. Each run replaces m_SR and the ErrorLog, so the statistics requests, GetErrorLogFile
' and the SR property all refer to the latest run.
Option Strict On
Option Explicit On

Imports Scripting
Imports System.Xml
Imports System.Windows.Forms
Imports Microsoft.Win32


' UploadController - Controls the upload process, and contains configurable data (Uplod Options, etc.)
Public Class UploadController
    ''' <summary>
    ''' Registry path under which ODBC data sources are looked up; GetDBSServerName appends the
    ''' configured DSN to it.
    ''' </summary>
    Const REG_KEY_ODBC_PATH As String = "SOFTWARE\ODBC\ODBC.INI"
    ''' <summary>
    ''' Name of the value read from the DSN's registry key and sent as computerAddress in both
    ''' statistics requests.
    ''' </summary>
    Const DSN_SERVER_NAME As String = "System"
    ''' <summary>
    ''' Declared WithEvents, but progress reaches UploadEvent through the AddHandler in the Object
    ''' overload of Upload.
    ''' </summary>
    Private WithEvents m_DBS As New DBS()                   ' DBS Class to communicate DBS DB
    ''' <summary>
    ''' Replaced at the start of every upload and download; the statistics methods read record and
    ''' segment counts from it.
    ''' </summary>
    Private m_SR As ServiceReport                           ' Service report object
    Private m_ErrorLogFile As String                        ' ErrorLog file name
    ''' <summary>
    ''' Its ErrorLog is replaced on each run, and m_DBS receives this same object through
    ''' setOptions.
    ''' </summary>
    Private m_UploadOptions As New UploadOptions()          ' Holds all upload Options
    ''' <summary>
    ''' Carries the message and percent complete relayed from m_DBS progress.
    ''' </summary>
    Public Event UploadEvent(ByVal sender As Object, ByVal e As UploadEventArgs)
    Public Event UploadCancelled(ByVal sender As Object, ByVal e As UploadEventArgs)
    Public Event UploadCompleted(ByVal sender As Object, ByVal e As UploadEventArgs)
    Public Event UploadAborted(ByVal sender As Object, ByVal e As UploadEventArgs)
    'Constructor
    Public Sub New()
        m_DBS = New DBS
    End Sub

    ' DBSUploadEvent - Used to raise some event (receiving progress) to the Main Form
    Public Sub DBSUploadEvent(ByVal sender As Object, ByVal e As DBSUploadEventArgs)
        RaiseEvent UploadEvent(sender, New UploadEventArgs(e.Message, e.PercentComplete))
    End Sub

    'To support multithreading
    Public Sub Upload(ByVal SRFileName As Object)
        AddHandler m_DBS.DBSUploadEvent, AddressOf DBSUploadEvent
        Upload(SRFileName.ToString())
        RemoveHandler m_DBS.DBSUploadEvent, AddressOf DBSUploadEvent
    End Sub

    ' CancelUpload - Cancels the upload process
    Public Sub CancelUpload()
        m_DBS.CancelUpload()
    End Sub

    ' Upload - Uploads the ServiceReport passed as a parameters
    Private Function Upload(ByVal SRFileName As String) As Boolean

        Try
            ' Each upload gets its own log, created from the report file name.
            m_UploadOptions.ErrorLog = New ErrorLog(SRFileName, ErrorLog.Process.ServiceReportUpload)
            m_UploadOptions.ErrorLog.StartLogging()
            m_SR = New ServiceReport(m_UploadOptions.ErrorLog)
            ' Options go to m_DBS before any work starts, so m_DBS has the new ErrorLog.
            m_DBS.setOptions(m_UploadOptions)

            ' A False result from either step becomes an exception. That sends it down the general
            ' catch path: rollback, log, UploadAborted, return False.
            If m_SR.OpenFile(SRFileName, False) = False Then
                Throw New System.Exception(My.Resources.RES_UPLOAD_CANCELLED)
            End If

            If m_DBS.Upload(m_SR) = False Then
                Throw New System.Exception(My.Resources.RES_UPLOAD_CANCELLED)
            End If

            ' Commit Upload only for: NO DBS lok and upload Ok
            CommitTrans()
            ' Statistics are sent only after the commit, and SendUploadStatistics swallows its own
            ' errors, so it cannot fail the upload.
            If m_UploadOptions.UploadStatistics = True Then
                SendUploadStatistics()
            End If

        Catch exCancel As UploadCancelException
            RollbackTrans()
            m_UploadOptions.ErrorLog.WriteErrorMessage(exCancel.Message, "", "")
            RaiseEvent UploadCancelled(Me, New UploadEventArgs(String.Empty, 0))
            Return False
        Catch ex As System.Exception
            RollbackTrans()
            m_UploadOptions.ErrorLog.WriteErrorMessage(ex.Message, "", "")
            RaiseEvent UploadAborted(Me, New UploadEventArgs(String.Empty, 0))
            Return False
        End Try

        ' Reached only after a commit. A failure here is logged as a warning, and the method still
        ' returns True.
        Try
            ' Tag SR File to say DBS upload finished and was never done before
            Dim xmlSRDoc As New XmlDocument
            xmlSRDoc.Load(m_SR.getFile.Path)
            ' The path selects the document element only when it is named STWSERVICEREPORT;
            ' otherwise rootElement is Nothing, SetAttribute throws, and the catch logs it.
            Dim rootElement As XmlElement = CType(xmlSRDoc.SelectSingleNode("STWSERVICEREPORT"), XmlElement)
            rootElement.SetAttribute("DBSUPLOADED", "TRUE")
            xmlSRDoc.Save(m_SR.getFile.Path)
        Catch ex As System.Exception
            m_UploadOptions.ErrorLog.WriteWarningMessage(My.Resources.RES_UPLOAD_STATUS_FAILED)
            m_UploadOptions.ErrorLog.WriteErrorMessage(ex.Message, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.StackTrace)
        Finally
            ' Runs whether or not tagging worked, so every committed upload stops its log and
            ' raises UploadCompleted.
            m_UploadOptions.ErrorLog.StopLogging()
            RaiseEvent UploadCompleted(Me, New UploadEventArgs(String.Empty, 0))
        End Try

        Return True
    End Function

    'Tells DBS to commitTrans
    Private Function CommitTrans() As Boolean
        Return m_DBS.Commit()
    End Function

    'Tells DBS to rollbackTrans
    Private Function RollbackTrans() As Boolean
        Return m_DBS.Rollback()
    End Function

    'Provides the path to the error log
    Public Function GetErrorLogFile() As String
        ' Stops logging before returning the file name, so calling this ends the current log. If
        ' no run has created an ErrorLog yet, the access throws and the catch handles it.
        Try
            Me.m_UploadOptions.ErrorLog.StopLogging()
            Return m_UploadOptions.ErrorLog.XmlLogFileName
        Catch ex As System.Exception
            ' Yes shows the exception details; No or Cancel shows the reinstall message instead.
            ' Either way an empty name is returned.
            If MsgBox(My.Resources.RES_LOGGING_ERROR, MsgBoxStyle.YesNoCancel, My.Resources.RES_UNEXPECTED_ERROR) = MsgBoxResult.Yes Then
                MsgBox(ex.Message() & vbCrLf & ex.StackTrace(), MsgBoxStyle.OkOnly, My.Resources.RES_DEBUG_INFO)
            Else
                MsgBox(My.Resources.RES_REINSTALL_SW, MsgBoxStyle.OkOnly, My.Resources.RES_APP_NAME)
            End If
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Reports over HTTP which data kinds this upload carried, along with dealer, store, version
    ''' and server name.
    ''' </summary>
    Private Sub SendUploadStatistics()
        Dim bSIMS As Boolean
        Dim bSMU As Boolean
        Dim bLabor As Boolean
        Dim bNotes As Boolean
        Dim bMisc As Boolean
        Dim bMileage As Boolean
        Dim sRequest As String
        Dim objReader As System.IO.Stream

        Dim iLaborCount As Integer
        Dim iMiscCount As Integer
        Dim iMileageCount As Integer
        Dim iSIMSCount As Integer

        Dim objSegment As Segment
        Try
            Dim objWebClient As New System.Net.WebClient()
            'join the parameters together, result will
            'be of the form: ?[parameterlist]
            Dim sComputerAdd As String = GetDBSServerName()
            bSIMS = Me.m_UploadOptions.SIMSSetting = UploadOptions.DBSSIMSUpload.DBSUploadSIMS
            bSMU = Me.m_UploadOptions.SMUSetting = UploadOptions.DBSSMUUpload.DBSUploadSMU
            bLabor = Me.m_UploadOptions.LaborSetting = UploadOptions.DBSLaborUpload.DBSUploadlabor
            ' Any positive NotesSetting counts as enabled.
            bNotes = Me.m_UploadOptions.NotesSetting > 0
            bMisc = Me.m_UploadOptions.MiscellaneousUpload = UploadOptions.DBSMiscUpload.DBSUploadMisc
            bMileage = Me.m_UploadOptions.MileageUpload = UploadOptions.DBSMileageUpload.DBSUploadMileage
            ' Totals each record kind across all segments of the uploaded report.
            For Each objSegment In Me.m_SR.Segments
                iLaborCount += objSegment.LaborRecords.Count
                iSIMSCount += objSegment.SIMSRecords.Count
                iMiscCount += objSegment.MiscRecords.Count
                iMileageCount += objSegment.MileageRecords.Count
            Next
            ' An indicator stays True only if its option is on and records exist. For example,
            ' with LaborSetting set to DBSUploadlabor but zero labor records in all segments,
            ' LaborIndicator is sent as False.
            If iLaborCount = 0 Then
                bLabor = False
            End If
            If iSIMSCount = 0 Then
                bSIMS = False
            End If
            If iMiscCount = 0 Then
                bMisc = False
            End If
            If iMileageCount = 0 Then
                bMileage = False
            End If
            ' Notes are counted by m_DBS rather than by the report segments.
            If Me.m_DBS.NotesCount = 0 Then
                bNotes = False
            End If

            Dim sDealerCode As String = Me.m_DBS.DealerCode
            Dim sStoreNumber As String = Me.m_DBS.StoreNumber
            Dim sVersion As String = FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileVersion
            'create the URL.
            If Debugger.IsAttached Then
                sRequest = "http://devhost.example:8080/wba/ws/uusw"
            Else
                sRequest = "https://licensing.example/wba/ws/uusw"
            End If
            ' Concatenating Booleans writes them as "True" or "False" in the query string.
            sRequest += "?computerAddress=" & sComputerAdd & "&PCFIndicator=" _
                           & bSIMS & "&SMUIndicator=" & bSMU _
                           & "&LaborIndicator=" & bLabor _
                           & "&RCIndicator=" & bNotes & "&MISCIndicator=" & bMisc & "&MileageIndicator=" _
                           & bMileage & "&dealerCode=" & sDealerCode & "&storeNumber=" _
                           & sStoreNumber & "&version=" & sVersion

            ' The response stream is only opened and closed; its content is ignored.
            objReader = objWebClient.OpenRead(sRequest)
            objReader.Close()
            objWebClient.Dispose()
        Catch exp As System.Exception

            ' Any failure is only written as a debug message.
            Me.m_UploadOptions.ErrorLog.WriteDebugMessage(exp.Message, System.Reflection.MethodInfo.GetCurrentMethod.Name)
        End Try

    End Sub
    ' Download - Downloads the ServiceReport
    Public Function Download(ByVal sWorkOrderNumber As String, ByVal sFileName As String) As Boolean
        Try
            m_UploadOptions.ErrorLog = New ErrorLog(sFileName, ErrorLog.Process.ServiceReportDownload)
            m_UploadOptions.ErrorLog.StartLogging()
            m_SR = New ServiceReport(m_UploadOptions.ErrorLog)
            ' Cleared before m_DBS.Download fills it for the given work order number.
            m_SR.Clear()
            m_DBS.setOptions(m_UploadOptions)
            If m_DBS.Download(sWorkOrderNumber, m_SR) = False Then
                Throw New System.Exception(My.Resources.RES_DOWNLOAD_CANCELLED)
            End If
            ' Begin XML file
            m_UploadOptions.ErrorLog.WriteInformationMessage(My.Resources.RES_SR_CREATING)
            If m_SR.SaveFile(sFileName) = False Then
                Throw New System.Exception(My.Resources.RES_SR_SAVE_FAILED)
            End If
            ' Finished
            m_UploadOptions.ErrorLog.WriteInformationMessage(My.Resources.RES_SR_SAVED & ": " & sFileName)
            ' Statistics are sent only after the file has been saved.
            If m_UploadOptions.UploadStatistics = True Then
                SendDownloadStatistics()
            End If
            Return True
        Catch ex As System.Exception
            m_UploadOptions.ErrorLog.WriteErrorMessage(ex.Message, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.StackTrace)
            Return False
        End Try
    End Function

    Private Sub SendDownloadStatistics()

        Dim sRequest As String
        Dim objReader As System.IO.Stream

        Try
            Dim objWebClient As New System.Net.WebClient()
            'join the parameters together, result will
            'be of the form: ?[parameterlist]
            Dim sComputerAdd As String = GetDBSServerName()
            Dim sDealerCode As String = Me.m_DBS.DealerCode
            Dim sStoreNumber As String = Me.m_DBS.StoreNumber
            ' The segment count comes from the report just downloaded.
            Dim sSegmentCount As String = CStr(Me.m_SR.Segments.Count)
            Dim sVersion As String = FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileVersion
            'create the URL.
            If Debugger.IsAttached Then
                sRequest = "https://licensing-test.example/wba/ws/dusw"
                sComputerAdd = "devServer"
                sDealerCode = "devDealerCode"
                sStoreNumber = "devStore"
                sSegmentCount = "1"
            Else
                sRequest = "https://licensing.example/wba/ws/dusw"
            End If
            sRequest += "?computerAddress=" & sComputerAdd & "&dealerCode=" _
                           & sDealerCode & "&storeNumber=" _
                           & sStoreNumber & "&segmentCount=" & sSegmentCount & "&version=" & sVersion
            objReader = objWebClient.OpenRead(sRequest)
            objReader.Close()
            objWebClient.Dispose()
        Catch exp As System.Exception
            ' Errors appear in a message box only while debugging; otherwise they are only
            ' debug-logged.
            If Debugger.IsAttached Then
                MessageBox.Show(exp.Message, "Upload Statistics", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
            Me.m_UploadOptions.ErrorLog.WriteDebugMessage("Message: " & exp.Message & " Stack Trace: " & exp.StackTrace, System.Reflection.MethodInfo.GetCurrentMethod.Name)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the "System" value from HKEY_CURRENT_USER\SOFTWARE\ODBC\ODBC.INI\&lt;DSN&gt;
    ''' read-only. It returns an empty string when the DSN is empty, the key is missing or the value
    ''' is absent.
    ''' </summary>
    Private Function GetDBSServerName() As String
        Dim regKey As RegistryKey = Registry.CurrentUser
        Dim pathKey As RegistryKey
        Dim sServerName As String = String.Empty
        If m_UploadOptions.DSN <> String.Empty Then
            pathKey = regKey.OpenSubKey(REG_KEY_ODBC_PATH & "\" & m_UploadOptions.DSN, False)
            If Not (pathKey Is Nothing) Then
                sServerName = CStr(pathKey.GetValue(DSN_SERVER_NAME, String.Empty))
                pathKey.Close()
            End If
        End If
        Return sServerName
    End Function
    ' Options - Sets/Retrieves Upload options
    Public Property Options() As UploadOptions
        Get
            Return m_UploadOptions
        End Get
        Set(ByVal Value As UploadOptions)
            m_UploadOptions = Value
        End Set
    End Property

    'SR - Sets/Retrieves the ServiceReport
    Public Property SR() As ServiceReport
        Get
            Return m_SR
        End Get
        Set(ByVal Value As ServiceReport)
            m_SR = Value
        End Set
    End Property
End Class
