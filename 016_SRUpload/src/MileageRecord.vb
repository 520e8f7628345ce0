' Carries one mileage entry: employee, date, charge code, distance and vehicle. setRecord fills it
' from an XML node's child elements, trimming and upper-casing the text. It returns False instead
' of throwing when an element is missing or a value will not convert. The public properties let
' callers read or overwrite each field afterwards.
Imports System.Xml
Public Class MileageRecord
    Private m_EmpId As String 'EMPLOYEEID
    Private m_Date As Date ' DATE
    Private m_ChargeCode As String 'CHARGECODE
    Private m_Distance As Integer ' QTY which is Distance
    Private m_Vehicle As String 'VEHICLE

    Public Property EmployeeId() As String
        Get
            Return m_EmpId
        End Get
        Set(ByVal Value As String)
            m_EmpId = Value
        End Set
    End Property

    Public Property MileageDate() As Date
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

    Public Property Distance() As Integer
        Get
            Return m_Distance
        End Get
        Set(ByVal Value As Integer)
            m_Distance = Value
        End Set
    End Property

    Public Property Vehicle() As String
        Get
            Return m_Vehicle
        End Get
        Set(ByVal Value As String)
            m_Vehicle = Value
        End Set
    End Property
#Region "Internal"

    Friend Function setRecord(ByRef oNode As XmlNode) As Boolean
        Try
            Dim ci As New System.Globalization.CultureInfo("en-US", False)
            m_EmpId = oNode.Item("EMPLOYEEID").InnerText.Trim.ToUpper()
            If Not IsNothing(oNode.Item("DATE").InnerText.Trim.ToUpper) Then
                ' DATE is parsed as en-US (month/day) whatever the machine culture.
                m_Date = Convert.ToDateTime(oNode.Item("DATE").InnerText.Trim.ToUpper, ci)
            End If
            m_ChargeCode = oNode.Item("CHARGECODE").InnerText.Trim.ToUpper()
            ' A blank QTY leaves Distance as it was, which is 0 on a new record. Otherwise CLng
            ' parses with the current culture and rounds halves to even, so "12.5" gives 12 and
            ' "13.5" gives 14. A value outside the Integer range overflows on assignment, and the
            ' function returns False.
            If (oNode.Item("QTY")).InnerText.Trim.Length > 0 Then
                m_Distance = CLng((oNode.Item("QTY")).InnerText.Trim)
            End If
            m_Vehicle = oNode.Item("VEHICLE").InnerText.Trim.ToUpper()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
#End Region
End Class
