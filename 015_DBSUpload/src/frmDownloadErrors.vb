''' <summary>
''' Shows a download log as HTML in an embedded browser. The caller constructs the form, which
''' applies the default localized texts, then calls setErrLog to record an existing XML log path and
''' optionally switch to success wording. On Load the log is transformed through an XSL sheet into
''' an HTML file under the common application data folder and displayed. More Info regenerates that
''' file with the last transform argument set to True.
''' </summary>
Public Class frmDownloadErrors

    Private m_ErrorLogFileName As String


    ''' <summary>
    ''' When strFile does not exist, this returns False and keeps the previously stored path, but
    ''' the caption change still happens. Call it before the form is shown, because Load reads the
    ''' stored path.
    ''' </summary>
    Public Function setErrLog(ByRef strFile As String, ByVal bSuccessMsg As Boolean) As Boolean

        If bSuccessMsg Then             ' the msg dialog will display success msg
            Me.Text = My.Resources.frmDownloadErrors_RES_SR_DOWNLOAD_SUCCESS
            Me.lblDescription.Text = My.Resources.frmDownloadErrors_RES_SR_SUCCESS_DESC
        End If

        If IO.File.Exists(strFile) Then
            m_ErrorLogFileName = strFile
            Return True
        Else
            Return False
        End If
    End Function


    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        Me.Close()
    End Sub

    Private Sub frmDownloadErrors_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' With no log recorded, nothing is generated and the browser stays empty.
        If IsNothing(m_ErrorLogFileName) Then Exit Sub
        Try
            CopyResourceToApplicationDataPath()
            Dim strLogFilePath As String = GetCommonApplicationDataPath() & "\DOWNLOADLOG.HTML"
            Dim strSheetPath As String = GetCommonApplicationDataPath() & "\DownloadLog.xsl"
            Call XMLLogToHTML(m_ErrorLogFileName, strLogFilePath, strSheetPath, False)
            If System.IO.File.Exists(strLogFilePath) Then
                Me.WebBrowser1.Navigate(strLogFilePath)
            End If
        Catch ex As Exception
            MessageBox.Show("Message: " & ex.Message & Environment.NewLine & "Stack Trace: " & ex.StackTrace, _
                            "Error generating HTML", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    Private Sub AssignCurrentCulture()
        Me.Text = My.Resources.frmDownloadErrors_Caption
        Me.cmdOk.Text = My.Resources.frmDownloadErrors_cmdOk_Text
        Me.lblDescription.Text = My.Resources.frmDownloadErrors_lblDescription_Text
        Me.cmdMoreInfo.Text = My.Resources.frmDownloadErrors_cmdMoreInfo_Text
    End Sub

    ''' <summary>
    ''' AssignCurrentCulture runs after InitializeComponent so that resource texts replace the
    ''' designer defaults, and a later setErrLog call can still override the caption and
    ''' description.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        AssignCurrentCulture()
    End Sub

    Private Sub cmdMoreInfo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMoreInfo.Click
        Try
            Dim strLogFilePath As String = GetCommonApplicationDataPath() & "\DOWNLOADLOG.HTML"
            Dim strSheetPath As String = GetCommonApplicationDataPath() & "\DownloadLog.xsl"
            ' This writes the same output file that Load writes, so the file is overwritten and
            ' reloaded; only the final argument differs.
            Call XMLLogToHTML(Me.m_ErrorLogFileName, strLogFilePath, strSheetPath, True)
            If System.IO.File.Exists(strLogFilePath) Then
                Me.WebBrowser1.Navigate(strLogFilePath)
            End If
        Catch ex As Exception
            MessageBox.Show("Message: " & ex.Message & Environment.NewLine & "Stack Trace: " & ex.StackTrace, _
                            "Error generating HTML", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
End Class
