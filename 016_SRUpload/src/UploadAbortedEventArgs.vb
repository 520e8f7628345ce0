''' <summary>
''' Event Args for UploadAbortedEvent
''' </summary>
Public Class UploadAbortedEventArgs
    Inherits EventArgs

    'Member Variables
    Private m_Message As String

    'Public Variables/Properties
    Public Property Message() As String
        Get
            Return m_Message
        End Get
        Set(ByVal value As String)
            m_Message = value
        End Set
    End Property

    ''' <summary>
    ''' The reason is kept as passed; Nothing or an empty string is accepted, so handlers must allow
    ''' for it.
    ''' </summary>
    Public Sub New(ByVal message As String)
        Me.Message = message
    End Sub

End Class
