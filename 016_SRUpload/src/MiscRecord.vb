' Carries one miscellaneous charge: employee, date, charge code, quantity, description, cost and
' comment. setRecord copies each child element of an XML node into the fields, trimming and
' upper-casing text and parsing the numbers. It answers False rather than throwing if any element
' is absent or fails to convert. The public properties expose and overwrite the fields after that.
Imports System.Xml
Public Class MiscRecord
    Private m_EmpId As String
    Private m_Date As Date
    Private m_ChargeCode As String
    Private m_Quantity As Integer
    Private m_Description As String
    Private m_Cost As Decimal
    Private m_Comment As String
#Region "External"

#End Region

    Public Property EmployeeId() As String
        Get
            Return m_EmpId
        End Get
        Set(ByVal Value As String)
            m_EmpId = Value
        End Set
    End Property

    Public Property MiscDate() As Date
        Get
            Return m_Date
        End Get
        Set(ByVal Value As Date)
            m_Date = Value
        End Set
    End Property

    Public Property ChargeCode() As String
        Get
            Return m_ChargeCode
        End Get
        Set(ByVal Value As String)
            m_ChargeCode = Value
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

    Public Property Description() As String
        Get
            Return m_Description
        End Get
        Set(ByVal Value As String)
            m_Description = Value
        End Set
    End Property

    Public Property Cost() As Decimal
        Get
            Return m_Cost
        End Get
        Set(ByVal Value As Decimal)
            m_Cost = Value
        End Set
    End Property

    Public Property Comment() As String
        Get
            Return m_Comment
        End Get
        Set(ByVal Value As String)
            m_Comment = Value
        End Set
    End Property

#Region "Internal"
    Friend Function setRecord(ByRef oNode As XmlNode) As Boolean
        Try
            Dim ci As New System.Globalization.CultureInfo("en-US", False)

            m_EmpId = UCase(Trim(oNode.Item("EMPLOYEEID").InnerText))
            If Not IsNothing(UCase(Trim(oNode.Item("DATE").InnerText))) Then
                ' DATE is parsed as en-US (month/day) whatever the machine culture, so the same
                ' text gives the same date under any regional settings.
                m_Date = Convert.ToDateTime(UCase(Trim(oNode.Item("DATE").InnerText)), ci)
            End If
            m_ChargeCode = (oNode.Item("CHARGECODE").InnerText.Trim.ToUpper)
            ' QTY has no blank check here, so an empty QTY makes CLng throw and the whole record
            ' is rejected. CLng reads the current culture and rounds halves to even. A value
            ' outside the Integer range overflows on assignment.
            m_Quantity = CLng((oNode.Item("QTY")).InnerText.Trim)
            m_Description = (oNode.Item("DESCRIPTION").InnerText.Trim.ToUpper)
            ' COST is read with en-US rules, so "1234.50" becomes 1234.50 with the point as the
            ' decimal separator on any machine; the decimal keeps its two places.
            m_Cost = Convert.ToDecimal((oNode.Item("COST")).InnerText.Trim, ci)
            m_Comment = (oNode.Item("COMMENTS").InnerText.Trim.ToUpper)

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
#End Region
End Class
