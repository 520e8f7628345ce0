''' <summary>
''' Shows the error log of an upload as an HTML page and records how the user wants to go on.
''' Callers set ServiceReport and ErrorLogFile before the form loads. On load, the XML log is turned
''' into UPLOADLOG.HTML in the common application data folder, using UploadLog.xsl, and shown in the
''' browser control. Submit, Ignore and Cancel each store a choice in Response and close the form,
''' so callers read Response after the form closes. Edit opens the report and leaves the form open.
''' </summary>
Friend Class frmErrors

    ''' <summary>
    ''' The value 1 is not used. A new form starts at 0 (NotAssigned), and closing the window
    ''' without a button leaves that value in place.
    ''' </summary>
    Public Enum ErrorStatus
        NotAssigned = 0
        Ignore = 2
        Resubmit = 3
        Cancel = 4
    End Enum

    Private m_Response As ErrorStatus
    Private m_ServiceReportFileName As String
    Private m_ErrorLogFileName As String

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click

        m_Response = ErrorStatus.Cancel
        Me.Close()

    End Sub

    Private Sub cmdEdit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEdit.Click

        ' This does not set Response, so the user can edit the report and then pick Submit, Ignore
        ' or Cancel.
        OpenInsideServiceReport(m_ServiceReportFileName, False)

    End Sub

    Private Sub cmdIgnore_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdIgnore.Click

        m_Response = ErrorStatus.Ignore
        Me.Close()

    End Sub

    Private Sub cmdSubmit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSubmit.Click

        m_Response = ErrorStatus.Resubmit
        Me.Close()

    End Sub

    Private Sub cmdMoreInfo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMoreInfo.Click
        Try
            ' These are the same paths Load uses, so the HTML file is rebuilt in place with the
            ' last argument True instead of False.
            Dim errFileName As String = GetCommonApplicationDataPath() & "\UPLOADLOG.HTML"
            Dim xslFileName As String = GetCommonApplicationDataPath() & "\UploadLog.xsl"

            XMLLogToHTML(m_ErrorLogFileName, errFileName, xslFileName, True)

            ' If the transform wrote no file, the browser keeps whatever page it showed before.
            If IO.File.Exists(errFileName) Then
                WebBrowser1.Navigate(errFileName)
            End If

        Catch ex As Exception
            MessageBox.Show("Message: " + ex.Message + System.Environment.NewLine + "Stack Trace: " + ex.StackTrace, "Error generating HTML", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub frmErrors_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        txtReportName.Text = String.Empty

        ' Only the log path is checked here. A missing ServiceReport still goes on to the
        ' transform and leaves the textbox empty.
        If IsNothing(m_ErrorLogFileName) Then
            txtReportName.Text = My.Resources.frmDownloadErrors_RES_INVALID_FILE
        Else
            Try
                txtReportName.Text = m_ServiceReportFileName
                ' This runs before the transform, which reads the stylesheet from that same
                ' folder.
                CopyResourceToApplicationDataPath()

                Dim fileName As String = GetCommonApplicationDataPath() & "\UPLOADLOG.HTML"
                Dim xslFileName As String = GetCommonApplicationDataPath() & "\UploadLog.xsl"

                XMLLogToHTML(m_ErrorLogFileName, fileName, xslFileName, False)

                If IO.File.Exists(fileName) Then
                    WebBrowser1.Navigate(fileName)
                End If

            Catch ex As Exception
                ' On any failure the report name is replaced by the invalid-file message, so the
                ' user can tell the log could not be shown.
                txtReportName.Text = My.Resources.frmDownloadErrors_RES_INVALID_FILE
                MessageBox.Show("Message: " + ex.Message + System.Environment.NewLine + "Stack Trace: " + ex.StackTrace, "Error generating HTML", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

        End If

    End Sub

    Public ReadOnly Property Response() As ErrorStatus
        Get
            ' This stays NotAssigned until one of the three closing buttons sets it.
            Response = m_Response
        End Get
    End Property

    Public Property ServiceReport() As String
        Get
            Return m_ServiceReportFileName
        End Get
        Set(ByVal value As String)
            m_ServiceReportFileName = value
        End Set
    End Property

    Public Property ErrorLogFile() As String
        Get
            Return m_ErrorLogFileName
        End Get
        Set(ByVal value As String)
            m_ErrorLogFileName = value
        End Set
    End Property

    ''' <summary>
    ''' ErrorLogFile is not cleared, so a reused form keeps the previous log path. The Short result
    ''' is never assigned and is always 0.
    ''' </summary>
    Function ClearLog() As Short
        m_ServiceReportFileName = String.Empty
        m_Response = ErrorStatus.NotAssigned
    End Function

    Public Sub New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' This runs after InitializeComponent so the resource captions replace the designer text.
        AssignCurrentCulture()

    End Sub

    Private Sub AssignCurrentCulture()
        Me.Text = My.Resources.frmErrors_Caption
        Me.cmdSubmit.Text = My.Resources.frmErrors_cmdSubmit_Text
        Me.cmdIgnore.Text = My.Resources.frmErrors_cmdIgnore_Text
        Me.cmdCancel.Text = My.Resources.frmErrors_cmdCancel_Text
        Me.cmdEdit.Text = My.Resources.frmErrors_cmdEdit_Text
        Me.cmdMoreInfo.Text = My.Resources.frmErrors_cmdMoreInfo_text
        Me.lblCancel.Text = My.Resources.frmErrors_lblCancel_Text
        Me.lblIgnore.Text = My.Resources.frmErrors_lblIgnore_Text
        Me.lblResubmit.Text = My.Resources.frmErrors_lblResubmit_Text
        Me.lblEdit.Text = My.Resources.frmErrors_lblEdit_Text
        Me.lblMoreInfo.Text = My.Resources.frmErrors_lblMoreInfo_Text
        Me.lblReportFileName.Text = My.Resources.frmErrors_lblReportFileName_Text
        Me.lblFormDescription.Text = My.Resources.frmErrors_lblFormDescription_Text
    End Sub

End Class
