Imports System.Text
''' <summary>
''' Collects each work order's outcome as text. The text is copied into txtLog only when the form
''' loads, so lines written after Load do not appear.
''' </summary>
Friend Class frmResults
    Inherits System.Windows.Forms.Form

#Region " Private Variables "
    Private m_strLog As StringBuilder = New StringBuilder(100)
#End Region

    ''' <summary>
    ''' Message takes plain text in sLine. Every other value takes a work order number and adds a
    ''' status line above it.
    ''' </summary>
    Public Enum MessageType As Short
        Message = 0
        Success = 1
        Failed = 2
        Cancelled = 3
        Ignored = 4
        Resubmitted = 5
    End Enum


    ''' <summary>
    ''' Replacing the builder discards every entry so far. It must run before Load to affect what
    ''' txtLog shows.
    ''' </summary>
    Function ClearLog() As Integer

        'creates a new instance of the m_strLog StringBuilder
        'this should, in theory, clear all logged data
        m_strLog = New StringBuilder(100)

    End Function

    Public Sub WriteLine(ByVal sLine As String, ByVal iMessageType As MessageType)

        'If there is already something in the log builder, then add
        'a carriage return so that the new line of information
        'does not run in with the last line of information.
        If m_strLog.Length > 0 And iMessageType <> MessageType.Message Then
            ' Plain messages are excluded, so consecutive messages sit on adjacent lines while
            ' each status entry starts after a blank line.
            m_strLog.AppendLine()
        End If

        Select Case iMessageType

            Case MessageType.Message

                'in this case the line that is passed in will be a message
                'that needs to be displayed in the log.
                m_strLog.AppendLine(sLine)

                'we have successfully uploaded this wo
                'so write the message that lets the user know
            Case MessageType.Success
                m_strLog.AppendLine(My.Resources.Resources.frmResults_RES_STATUS & ": " & My.Resources.Resources.frmResults_RES_SUCCESSFUL)
                m_strLog.AppendLine(sLine & ": " & My.Resources.Resources.frmResults_RES_SUCCESSFULLY_UPLOADED)

                'inform the user that the upload was not successful
            Case MessageType.Failed
                m_strLog.AppendLine(My.Resources.Resources.frmResults_RES_STATUS & ": " & My.Resources.Resources.frmResults_RES_FAILED)
                ' The resource is a format pattern with sLine as its argument. AppendFormat adds
                ' no line break, hence the separate AppendLine; the same holds for Ignored and
                ' Resubmitted.
                m_strLog.AppendFormat(My.Resources.Resources.frmResults_RES_WO_FAILED_TO_UPLOAD, sLine)
                m_strLog.AppendLine()

                'in this case the line that is passed in will be the workorder
                'number that the user cancelled during the upload process
            Case MessageType.Cancelled
                ' Cancelled reuses the failed status text, so a cancelled work order reads as
                ' failed.
                m_strLog.AppendLine(My.Resources.Resources.frmResults_RES_STATUS & ": " & My.Resources.Resources.frmResults_RES_FAILED)
                m_strLog.AppendLine(sLine & ": " & My.Resources.Resources.frmResults_RES_USER_CANCELLED_UPLOAD)

                'in the case the line that is passed in will be the workorder
                'number that the user has selected to ignore during the upload process
                'and therefore should not be uploaded
            Case MessageType.Ignored
                m_strLog.AppendLine(My.Resources.Resources.frmResults_RES_STATUS & ": " & My.Resources.Resources.frmResults_RES_IGNORED)
                m_strLog.AppendFormat(My.Resources.Resources.frmResults_RES_USER_IGNORED_UPLOAD, sLine)
                m_strLog.AppendLine()

                'in the case the line that is passed in will be the workorder
                'number that the user has selected to resubmit during the upload process
                'and should be uploaded
            Case MessageType.Resubmitted
                m_strLog.AppendLine(My.Resources.Resources.frmResults_RES_STATUS & ": " & My.Resources.Resources.frmResults_RES_RESUBMITTED)
                m_strLog.AppendFormat(My.Resources.Resources.frmResults_RES_USER_RESUBMITTED_UPLOAD, sLine)
                m_strLog.AppendLine()

        End Select


    End Sub


    Private Sub AssignCurrentCulture()

        Me.Text = My.Resources.Resources.frmResults_Caption
        cmdOK.Text = My.Resources.Resources.frmResults_cmdOK_Text

    End Sub


    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click

        Me.Close()

    End Sub


    Private Sub frmResults_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        ' This is a snapshot of the log at load time.
        txtLog.Text = m_strLog.ToString

    End Sub
End Class
