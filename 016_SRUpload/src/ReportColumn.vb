''' <summary>
''' Describes one report column by name, visibility, order and width, as plain settable properties
''' whose defaults are set by the constructor.
''' </summary>
Public Class ReportColumn
    Private m_Name As String = ""
    Private m_Visible As Boolean
    Private m_Order As Short
    Private m_Width As Integer

    Public Property Name() As String
        Get
            Return m_Name
        End Get
        Set(ByVal Value As String)
            m_Name = Value
        End Set
    End Property

    Public Property Visible() As Boolean
        Get
            Return m_Visible
        End Get
        Set(ByVal Value As Boolean)
            m_Visible = Value
        End Set
    End Property

    Public Property Order() As Short
        Get
            Return m_Order
        End Get
        Set(ByVal Value As Short)
            m_Order = Value
        End Set
    End Property

    Public Property Width() As Integer
        Get
            Return m_Width
        End Get
        Set(ByVal Value As Integer)
            m_Width = Value
        End Set
    End Property

    ''' <summary>
    ''' Until a caller sets them, Name is an empty string rather than Nothing, Visible is False
    ''' (Nothing converts to False for a Boolean), Order is -1 and Width is 100.
    ''' </summary>
    Public Sub New()
        m_Visible = Nothing
        m_Order = -1
        m_Width = 100
    End Sub
End Class
