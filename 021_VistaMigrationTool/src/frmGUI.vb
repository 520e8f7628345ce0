''' <summary>
''' Form class whose Load handler runs no code.
''' </summary>
Public Class frmGUI

    Private Sub frmGUI_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
End Class
