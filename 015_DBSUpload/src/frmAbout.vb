''' <summary>
''' About box (Help > About): product name, version, OK and System Info.
''' </summary>
Friend Class frmAbout
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The controls are created in code rather than by a designer. The constructor lays them out
    ''' with SetBounds, and the handlers below attach through WithEvents.
    ''' </summary>
    Friend WithEvents lblTitle As New Label
    Friend WithEvents lblVersion As New Label
    Friend WithEvents cmdOK As New Button
    Friend WithEvents cmdSysInfo As New Button

    Public Sub New()
        MyBase.New()
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(360, 130)
        lblTitle.SetBounds(12, 12, 336, 20)
        ' This keeps the form's current font and changes only its style to bold.
        lblTitle.Font = New Font(Font, FontStyle.Bold)
        lblVersion.SetBounds(12, 40, 336, 20)
        cmdOK.SetBounds(268, 92, 80, 26)
        cmdSysInfo.SetBounds(172, 92, 90, 26)
        Controls.AddRange(New Control() {lblTitle, lblVersion, cmdOK, cmdSysInfo})
        ' Enter and Escape both go to OK, so either key closes the box.
        AcceptButton = cmdOK
        CancelButton = cmdOK

        Text = My.Resources.frmAbout_Caption
        lblTitle.Text = My.Resources.frmAbout_lblTitle_Text
        ' The label is the resource text, a space, then the assembly version, for example 1.0.0.0.
        lblVersion.Text = My.Resources.frmAbout_lblVersion_Text & " " & My.Application.Info.Version.ToString
        cmdOK.Text = My.Resources.frmAbout_cmdOK_Text
        cmdSysInfo.Text = My.Resources.frmAbout_cmdSysInfo_Text
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        Me.Close()
    End Sub

    Private Sub cmdSysInfo_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdSysInfo.Click
        Try
            ' If the system information tool cannot start, the user sees an informational message
            ' and no exception escapes.
            Process.Start("msinfo32.exe")
        Catch ex As Exception
            MessageBox.Show(My.Resources.frmAbout_RES_SYSINFO_NA, Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub
End Class
