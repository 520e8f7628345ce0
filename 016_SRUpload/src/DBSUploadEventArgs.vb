''' <summary>
''' Event Args for DBS progress status
''' </summary>
Public Class DBSUploadEventArgs
    Inherits EventArgs

    'Member Variables
    Private m_Message As String
    ''' <summary>
    ''' Holds the PercentComplete value exactly as it was set; neither the setter nor the
    ''' constructor clamps it to a 0 to 100 range.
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
    ''' Assigns both arguments through the property setters, so a Nothing message or an out-of-range
    ''' percentage is stored unchanged.
    ''' </summary>
    Public Sub New(ByVal message As String, ByVal percent As Integer)
        Me.Message = message
        Me.PercentComplete = percent
    End Sub

End Class
