Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.Xml.Xsl

Module modMain

#Region " modules "

  'API Call to WinHelp
  Private Declare Function WinHelp Lib "user32" Alias "WinHelpA" (ByVal hwnd As Integer, _
      ByVal lpHelpFile As String, ByVal wCommand As Integer, ByVal dwData As Integer) As Integer

  ''' <summary>
  ''' These are wCommand values for WinHelp.
  ''' </summary>
  Private Const HELP_CONTENTS As Short = &H3S
  Private Const HELP_CONTEXT As Short = &H1S
  Private Const HELP_QUIT As Short = &H2S
  Private Const HELP_INDEX As Short = &H3S
  Private Const HELP_CONTEXTPOPUP As Int32 = &H8&
  Private Const HELP_FINDER As Int32 = &HB&
  ' Searchs for keywords
  Private Const HELP_KEY As Int16 = &H101
#End Region

  Public frmM As frmMain
  Public g_UploadOptions As SRUpload.UploadOptions

#Region " enumeration "


  ''' <summary>
  ''' Numbering starts at 1 and follows the order of the HC_ header strings. Columns from WorkOrder
  ''' onward are the custom columns.
  ''' </summary>
  Public Enum HeaderColumn
    Name = 1
    Size = 2
    Modified = 3
    WorkOrder = 4
    EmployeeId = 5
    Customer = 6
    DealerCode = 7
    Manufacturer = 8
    ServiceDate = 9
    Model = 10
    CustomerEqNo = 11
    SerialNo = 12
    SMU = 13
    EquipmentLoc = 14
    InDate = 15
    PromiseDate = 16
    OutDate = 17
    Instructions = 18
    VIN = 19
    CabType = 20
    VehicleConfig = 21
    SMUUnit = 22
    IsJobCompleted = 23
    IsThereAdditionalService = 24
  End Enum
#End Region

#Region " structure "

  Public Structure SIMSRecord
    Public WorkOrder As Short
    Public Segment As Short
    Public GroupName As String
    Public PartNumber As Short
    Public PartName As String
    Public DescCode As Single
    Public Inoperable As Boolean
  End Structure

#End Region

#Region " functions "

  ''' -----------------------------------------------------------------------------
  ''' Module	  : MoveReportFile
  ''' 
  ''' <summary>
  ''' 	Moves report file from source location to target location if specified to do so.
  ''' </summary>
  ''' 
  ''' <remarks>
  ''' </remarks>
  ''' -----------------------------------------------------------------------------
  Public Function MoveReportFile(ByRef strReport As String, ByRef strLocation As String) As String

    ' The result stays empty when source and target are the same path, so nothing is moved.
    Dim strMovedResults As String = String.Empty

    Try
      ' Paths that differ only in letter case count as the same file.
      If LCase(strReport) <> LCase(strLocation) Then
        'Check to see if file name already exists at location.  If it does, overwrite it!
        If IO.File.Exists(strLocation) Then
          ' Answering No leaves both files in place and returns the ignore message without moving
          ' anything.
          If MessageBox.Show(String.Format(My.Resources.Module1_RES_OVERWRITE, vbCrLf & g_UploadOptions.MoveServiceReportLocation), My.Resources.frmMain_Caption, MessageBoxButtons.YesNo) = DialogResult.Yes Then
            ' File.Move throws when the target already exists, so the target is removed first.
            IO.File.Delete(strLocation)
          Else
            Return My.Resources.Module1_RES_FILE_MOVE_IGNORE
          End If
        End If

        'Move file
        IO.File.Move(strReport, strLocation)
        strMovedResults = My.Resources.Module1_RES_FILE_MOVED & ": " & System.Environment.NewLine & strReport & System.Environment.NewLine & My.Resources.Module1_RES_FILE_MOVED_TO & ": " & System.Environment.NewLine & strLocation
      End If
      Return strMovedResults

    Catch ex As System.Exception
      ' Every failure becomes a returned message instead of an exception. g_UploadOptions must
      ' already be assigned, because both the prompt and this text read from it.
      strMovedResults = My.Resources.Module1_RES_FILE_MOVE_FAILED & ": " & System.Environment.NewLine & _
          String.Format(My.Resources.Module1_RES_FILE_MOVE_FAILED_VERIFY, g_UploadOptions.MoveServiceReportLocation) & System.Environment.NewLine & _
          "Exception: " & ex.Message
      Return strMovedResults
    End Try

  End Function

  ''' -----------------------------------------------------------------------------
  ''' Module	: OpenInsideServiceReport
  ''' 
  ''' <summary>
  ''' 	Open Service Report in Service Report Viewer
  ''' </summary>
  ''' 
  ''' <remarks>
  ''' </remarks>
  ''' -----------------------------------------------------------------------------
  Public Function OpenInsideServiceReport(ByRef ServiceReportFileName As String, _
  Optional ByVal isTemp As Boolean = False) As Boolean

    Dim StrUtilLoc As String = String.Empty

    Try

      StrUtilLoc = RptUtilityLoc()
      ' An empty path means the registry lookup failed. The user only sees a message when the key
      ' itself is missing.
      If StrUtilLoc.Length = 0 Then
        '   SR4 not found so return false to go to temp function which will then display message.
        Return False
      Else
        '   Else sr 4+ is available so use that to open up report.
        Dim arguments As String = """" & ServiceReportFileName & """"
        If isTemp Then
          arguments &= " /t"
        End If

        ' Process.Start throws Win32Exception when the executable cannot be started. Other
        ' exception types are not caught here.
        Process.Start(System.IO.Path.Combine(StrUtilLoc, "RptServer.exe"), arguments)
        Return True
      End If
    Catch ex As Win32Exception
      '   This catch is thrown when the report does not care to be opened internally - 
      '   which can happen if the service link that is to be opened does not exist on a machine.
      MessageBox.Show(My.Resources.Module1_RES_SR_COULD_NOT_OPEN, My.Resources.Module1_RES_SR_VIEW_ERROR, MessageBoxButtons.OK, MessageBoxIcon.Warning)
      Return False
    End Try

  End Function

  '''-----------------------------------------------------------------------------
  ''' <summary>
  ''' This Function looks up the location of the RPTServer.exe file in the registry.
  ''' </summary>
  ''' <returns>The Service Report 4.0 location.</returns>
  ''' <remarks>
  ''' </remarks>
  '''-----------------------------------------------------------------------------
  Public Function RptUtilityLoc() As String

    Dim RptKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine
    Dim Rpt4Key As Microsoft.Win32.RegistryKey = Nothing

    Try
      Rpt4Key = RptKey.OpenSubKey(REG_SRUTIL_KEY, False)
      If Rpt4Key Is Nothing Then
        MessageBox.Show(My.Resources.Module1_RES_SR_REINSTALL, My.Resources.Module1_RES_SR_VIEW_ERROR, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Return String.Empty
      Else
        ' For example, a Directory value of C:\SR gives C:\SR\Executables. If the value is
        ' missing, GetValue returns Nothing and Path.Combine throws, so the catch returns an empty
        ' string without showing a message.
        Dim ExecLoc As String = CType(Rpt4Key.GetValue(REG_SR_LOCATION), String)
        ExecLoc = System.IO.Path.Combine(ExecLoc, "Executables")
        Return ExecLoc
      End If
    Catch ex As Exception
      Return String.Empty
    Finally
      If Rpt4Key IsNot Nothing Then Rpt4Key.Close()
    End Try

  End Function

  ''' -----------------------------------------------------------------------------
  ''' <summary>
  ''' 	This procedure is for converting the XML Log to HTML.
  ''' </summary>
  ''' <param name="sXMLFile"></param>
  ''' <param name="sHtmlFile"></param>
  ''' <param name="sXSLFile"></param>
  ''' <remarks>
  ''' </remarks>
  ''' -----------------------------------------------------------------------------
  Public Sub XMLLogToHTML(ByVal sXMLFile As String, ByVal sHtmlFile As String, ByVal sXSLFile As String, ByVal bShowMoreInfo As Boolean)
    Try
      'Using statement will make sure resources are always disposed
      '  appropriately even if exception happens
      Using fsHtmlResults As FileStream = File.Open(sHtmlFile, FileMode.Create)
        Dim xslt As New System.Xml.Xsl.XslCompiledTransform
        xslt.Load(sXSLFile)

        Dim xslarg = New System.Xml.Xsl.XsltArgumentList
        ' Parameter names must match the stylesheet's xsl:param names, which have no namespace.
        ' bShowMoreInfo controls both informational entries and stack traces, and debug output is
        ' always off.
        xslarg.AddParam("showInformational", "", bShowMoreInfo)
        xslarg.AddParam("showDebug", "", False)
        xslarg.AddParam("showStackTrace", "", bShowMoreInfo)

        xslt.Transform(sXMLFile, xslarg, fsHtmlResults)
      End Using
    Catch e As Exception
      ' Errors are shown to the user and not rethrown, so the caller cannot tell whether the HTML
      ' was produced.
      MessageBox.Show("Message: " & e.Message & Environment.NewLine & _
          "Stack Trace: " & e.StackTrace, "Error in XSL Transformation", _
          MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Try
  End Sub

  ''' <summary>
  ''' Retrieves the path to the All Users\Application Data\Bellatec\SIMS DBS Upload Utility folder.
  ''' </summary>
  ''' <returns>The path to the Application Data folder as a string.</returns>
  ''' <remarks>This function will create the necessary folders if they do not exist.</remarks>
  Public Function GetCommonApplicationDataPath() As String
    Try
      ' For example, C:\ProgramData becomes C:\ProgramData\Bellatec\SIMS DBS Upload Utility.
      Dim CommonAppDataPath As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData)
      CommonAppDataPath = CommonAppDataPath & "\Bellatec\SIMS DBS Upload Utility"

      'Create dir if it doesn't already exist
      If Not Directory.Exists(CommonAppDataPath) Then
        ' CreateDirectory also creates the Bellatec parent folder when it is missing.
        Directory.CreateDirectory(CommonAppDataPath)
      End If

      Return CommonAppDataPath
    Catch ex As Exception
      Throw ex
    End Try

  End Function

  ''' -----------------------------------------------------------------------------
  ''' <summary>
  ''' 	Function: CopyResourceToApplicationDataPath
  ''' </summary>
  ''' <remarks>
  ''' 	This function will copy resources to the application data path.
  ''' </remarks>
  ''' -----------------------------------------------------------------------------
  Public Function CopyResourceToApplicationDataPath() As Boolean
    Try
      Dim ApplicationDataPath As String = GetCommonApplicationDataPath()
      Dim CurrentAssembly As Reflection.Assembly = Reflection.Assembly.GetExecutingAssembly

      ' Files are copied only when absent. An existing copy is kept, even if the embedded version
      ' has changed.
      If Not File.Exists(ApplicationDataPath & "\" & UPLOAD_LOG_XSL_FILE) Then
        WriteToFile(CurrentAssembly.GetManifestResourceStream("DBSUpload." & UPLOAD_LOG_XSL_FILE), ApplicationDataPath & "\" & UPLOAD_LOG_XSL_FILE)
      End If

      If Not File.Exists(ApplicationDataPath & "\" & UPLOAD_LOG_CSS_FILE) Then
        WriteToFile(CurrentAssembly.GetManifestResourceStream("DBSUpload." & UPLOAD_LOG_CSS_FILE), ApplicationDataPath & "\" & UPLOAD_LOG_CSS_FILE)
      End If

      If Not File.Exists(ApplicationDataPath & "\" & DOWNLOAD_LOG_XSL_FILE) Then
        WriteToFile(CurrentAssembly.GetManifestResourceStream("DBSUpload." & DOWNLOAD_LOG_XSL_FILE), ApplicationDataPath & "\" & DOWNLOAD_LOG_XSL_FILE)
      End If

      If Not File.Exists(ApplicationDataPath & "\" & DOWNLOAD_LOG_CSS_FILE) Then
        WriteToFile(CurrentAssembly.GetManifestResourceStream("DBSUpload." & DOWNLOAD_LOG_CSS_FILE), ApplicationDataPath & "\" & DOWNLOAD_LOG_CSS_FILE)
      End If

      ' The function either returns True or throws; it never returns False.
      Return True
    Catch ex As Exception
      Throw ex
    End Try

  End Function

  Private Sub WriteToFile(ByVal ReadStream As System.IO.Stream, ByVal FileName As String)
    Try
      Const buffersize As Integer = 256
      ' A bound of 256 gives 257 elements, but each Read fills at most 256 bytes.
      Dim buffer(buffersize) As Byte
      Using fstream As New IO.FileStream(FileName, IO.FileMode.Create, IO.FileAccess.Write)
      Dim bytesread As Integer = ReadStream.Read(buffer, 0, buffersize)
      ' Read returns 0 at end of stream, which ends the loop.
      Do Until bytesread <= 0
        fstream.Write(buffer, 0, bytesread)
        bytesread = ReadStream.Read(buffer, 0, buffersize)
      Loop
      ' This method closes the stream it is given, so the caller must not reuse it.
      ReadStream.Close()
      End Using
    Catch ex As Exception
      Throw ex
    End Try
  End Sub

#End Region

End Module
