' Carries one part line: order, segment, part number, name, quantity and SMCS. setRecord fills the
' fields from an XML node's child elements, trimmed and upper-cased. It returns False rather than
' throwing on a missing element or a quantity that will not convert.
Imports System.Xml
Public Class PartRecord
    Private m_OrderId As String 'ORDERID
    Private m_Segment As String ' SEGMENT
    Private m_PartNo As String 'PARTNUMBER
    Private m_PartName As String ' NAME
    Private m_Quantity As Integer 'QUANTITY
    Private m_SMCS As String ' SMCS

    ''' <summary>
    ''' Quantity is not range-checked here. A blank QUANTITY leaves it at 0 on a new record, which
    ''' the zero-or-less check in PartRecords.Validate then rejects.
    ''' </summary>
    Friend Function setRecord(ByRef oNode As XmlNode) As Boolean
        Try

            m_OrderId = oNode.Item("ORDERID").InnerText.Trim.ToUpper()
            m_Segment = oNode.Item("SEGMENT").InnerText.Trim.ToUpper()
            m_PartNo = oNode.Item("PARTNUMBER").InnerText.Trim.ToUpper()
            m_PartName = oNode.Item("NAME").InnerText.Trim.ToUpper()
            'set quantity we check for negative after validation!
            If (oNode.Item("QUANTITY")).InnerText.Trim.Length > 0 Then
                ' CLng parses with the current culture and rounds halves to even, so "2.5" gives
                ' 2. Values beyond the Integer range overflow on assignment and make the function
                ' return False.
                m_Quantity = CLng((oNode.Item("QUANTITY")).InnerText.Trim)
            End If
            m_SMCS = oNode.Item("SMCS").InnerText.Trim.ToUpper()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Property OrderId() As String
        Get
            Return m_OrderId
        End Get
        Set(ByVal Value As String)
            m_OrderId = Value
        End Set
    End Property

    Public Property Segment() As String
        Get
            Return m_Segment
        End Get
        Set(ByVal Value As String)
            m_Segment = Value
        End Set
    End Property

    Public Property PartNo() As String
        Get
            Return m_PartNo
        End Get
        Set(ByVal Value As String)
            m_PartNo = Value
        End Set
    End Property

    Public Property PartName() As String
        Get
            Return m_PartName
        End Get
        Set(ByVal Value As String)
            m_PartName = Value
        End Set
    End Property

    Public Property Quantity() As Integer
        Get
            Return m_Quantity
        End Get
        Set(ByVal Value As Integer)
            m_Quantity = Value
        End Set
    End Property

    Public Property SMCS() As String
        Get
            Return m_SMCS
        End Get
        Set(ByVal Value As String)
            m_SMCS = Value
        End Set
    End Property
End Class
