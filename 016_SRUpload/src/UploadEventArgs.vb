''' <summary>
''' Event Args for raising events
''' </summary>
Public Class UploadEventArgs
    Inherits EventArgs

    'Member Variables
    Private m_Message As String
    ''' <summary>
    ''' Backing value for PercentComplete, returned exactly as set; nothing in this class limits it
    ''' to 0 through 100.
    ''' </summary>
    Private m_Percent As Integer

    'Public Variables/Properties
    Public Property Message() As String
        Get
            Return m_Message
        End Get
        Set(ByVal value As String)
            m_Message = value
        End Set
    End Property
    Public Property PercentComplete() As Integer
        Get
            Return m_Percent
        End Get
        Set(ByVal value As Integer)
            m_Percent = value
        End Set
    End Property

    ''' <summary>
    ''' Sets both values through the property setters; a Nothing message or an out-of-range percent
    ''' is kept as passed.
    ''' </summary>
    Public Sub New(ByVal message As String, ByVal percent As Integer)
        Me.Message = message
        Me.PercentComplete = percent
    End Sub

End Class
