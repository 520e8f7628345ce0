' Holds one labor entry read from an XML node and exposes it read-only, together with time strings
' produced by modParseText and an elapsed-hours figure. setRecord is the only writer. It copies
' trimmed, upper-cased child-element text into the fields and reports success as a Boolean instead
' of throwing. GetElapsedTime and the DBS properties then format the stored start and end times.
Imports SRUpload.modParseText
Imports System.Xml
Public Class LaborRecord
    Private m_EmpID As String
    Private m_Date As Date
    Private m_OT As String
    Private m_Code As String
    Private m_Start As Date
    Private m_End As Date
    Private m_Shift As String
    Private m_Manhours As Decimal

#Region "External"
    Public ReadOnly Property EmployeeId() As String
        Get

            Return m_EmpID
        End Get

    End Property

    Public ReadOnly Property LaborDate() As Date
        Get
            Return m_Date
        End Get
    End Property

    Public ReadOnly Property OvertimeIndicator() As String
        Get
            Return m_OT
        End Get
    End Property

    Public ReadOnly Property Code() As String
        Get
            Return m_Code
        End Get
    End Property

    Public ReadOnly Property StartTime() As Date
        Get
            Return m_Start
        End Get
    End Property

    Public ReadOnly Property EndTime() As Date
        Get
            Return m_End
        End Get
    End Property

    Public ReadOnly Property Shift() As String
        Get
            Return m_Shift
        End Get
    End Property

    Public ReadOnly Property ManHours() As Decimal
        Get
            Return m_Manhours
        End Get
    End Property

    ''' <summary>
    ''' Start and end pass through FormatDBSTime here. The Rounded pair below use FormatDBSNumTime,
    ''' whose output GetElapsedTime reads as numbers.
    ''' </summary>
    Public ReadOnly Property DBSStart() As String
        Get
            Return modParseText.FormatDBSTime(m_Start)
        End Get
    End Property

    Public ReadOnly Property DBSEnd() As String
        Get
            Return modParseText.FormatDBSTime(m_End)
        End Get
    End Property

    Public ReadOnly Property DBSRoundedStart() As String
        Get
            Return modParseText.FormatDBSNumTime(m_Start)
        End Get
    End Property

    Public ReadOnly Property DBSRoundedEnd() As String
        Get
            Return modParseText.FormatDBSNumTime(m_End)
        End Get
    End Property

    ''' <summary>
    ''' Subtracts the numeric forms of start and end, rounds the result to two places and writes it
    ''' with en-US digits. A zero or negative difference gets 24 added, so -2.5 becomes 21.5 and
    ''' equal times give 24. When ManHours is above zero and differs from that figure, ManHours
    ''' rounded to two places is returned instead; a ManHours of zero keeps the computed value.
    ''' </summary>
    Public Function GetElapsedTime() As String
        Dim elapsedTime As String = String.Empty
        Dim ci As New System.Globalization.CultureInfo("en-US", False)

        elapsedTime = Convert.ToString(System.Math.Round(Val(modParseText.FormatDBSNumTime(m_End)) - Val(modParseText.FormatDBSNumTime(m_Start)), 2), ci)

        If Convert.ToDouble(elapsedTime, ci) <= 0 Then
            elapsedTime = Convert.ToString(System.Math.Round(Convert.ToDouble(elapsedTime, ci) + 24, 2), ci)
        End If

        If m_Manhours <> Convert.ToDouble(elapsedTime, ci) And m_Manhours > 0 Then
            elapsedTime = Decimal.Round(m_Manhours, 2).ToString(ci)
        End If

        Return elapsedTime

    End Function
#End Region

#Region "Internal"
    ''' <summary>
    ''' If a child element is missing, Item returns Nothing and the InnerText access throws, so the
    ''' function returns False. Fields assigned before the failing one keep their new values. A
    ''' DATE, MANHOURS, STARTTIME or ENDTIME text that does not parse fails the same way.
    ''' </summary>
    Friend Function setRecord(ByRef oNode As XmlNode) As Boolean
        Try
            Dim ci As New System.Globalization.CultureInfo("en-US", False)
            m_EmpID = UCase(Trim(oNode.Item("EMPLOYEEID").InnerText))
            If Not IsNothing(UCase(Trim(oNode.Item("DATE").InnerText))) Then
                m_Date = Convert.ToDateTime(UCase(Trim(oNode.Item("DATE").InnerText)), ci)
            End If
            m_OT = UCase(Trim(oNode.Item("OVERTIMEINDICATOR").InnerText))
            ' An indicator of "0" is stored as an empty string, which passes the one-character
            ' limit in LaborRecords.Validate.
            If m_OT = "0" Then m_OT = ""
            m_Code = UCase(Trim(oNode.Item("LABORCODE").InnerText))
            ' Times parse with the current culture, while DATE above and MANHOURS below always
            ' parse as en-US.
            m_Start = CDate(UCase(Trim(oNode.Item("STARTTIME").InnerText)))
            m_End = CDate(UCase(Trim(oNode.Item("ENDTIME").InnerText)))
            m_Manhours = Convert.ToDecimal(Trim(oNode.Item("MANHOURS").InnerText), ci)
            m_Shift = UCase(Trim(oNode.Item("SHIFT").InnerText))

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
#End Region
End Class
