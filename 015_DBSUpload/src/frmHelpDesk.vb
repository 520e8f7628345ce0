''' <summary>
''' Shows a help desk contact dialog whose captions come from localized resources at construction
''' and which closes when OK is clicked.
''' </summary>
Friend Class frmHelpDesk
    Inherits System.Windows.Forms.Form

    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        Me.Close()
    End Sub

    Private Sub frmHelpDesk_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub AssignCurrentCulture()
        Me.Text = My.Resources.frmHelpDesk_Caption
        cmdOK.Text = My.Resources.frmHelpDesk_cmdOK_Text
        lblTimeZone.Text = My.Resources.frmHelpDesk_lblTimeZone_Text
        lblTime.Text = My.Resources.frmHelpDesk_lblTime_Text
        ' The four field labels get a colon and space appended, while the value labels below are
        ' shown exactly as stored.
        lblHours.Text = My.Resources.frmHelpDesk_lblHours_Text & ": "
        lblEmail.Text = My.Resources.frmHelpDesk_lblEmail_Text & ": "
        lblFax.Text = My.Resources.frmHelpDesk_lblFax_Text & ": "
        lblVoice.Text = My.Resources.frmHelpDesk_lblVoice_Text & ": "
        lblSupportCenter.Text = My.Resources.frmHelpDesk_lblSupportCenter_Text
        lblExternalMailId.Text = My.Resources.frmHelpDesk_lblExternalMailId_Text
        lblFaxNo.Text = My.Resources.frmHelpDesk_lblFaxNo_Text
        lblVoiceNo.Text = My.Resources.frmHelpDesk_lblVoiceNo_Text
    End Sub

    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Must follow InitializeComponent, since the controls must already exist; it overwrites
        ' any designer-set text.
        Call AssignCurrentCulture()

    End Sub
End Class
