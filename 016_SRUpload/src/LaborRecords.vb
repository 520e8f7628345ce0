' Keeps an ordered, optionally keyed set of LaborRecord objects in a VB Collection and checks them
' against length and size limits. Add creates an empty record, stores it and hands it back for the
' caller to fill. Item, Remove and For Each go straight to the Collection. Validate then walks
' every record and writes one ErrorLog message per broken rule.
Imports System.Collections.Generic
Public Class LaborRecords
    Implements IEnumerable

    Private mCol As New Collection
#Region "External"
    ''' <summary>
    ''' An empty key adds the record unkeyed. A key already in use makes Collection.Add throw, so
    ''' nothing is stored. Item later accepts either that key or a 1-based position.
    ''' </summary>
    Public Function Add(Optional ByRef sKey As String = "") As LaborRecord

        Dim objNewMember As New LaborRecord
        If sKey.Length = 0 Then
            mCol.Add(objNewMember)
        Else
            mCol.Add(objNewMember, sKey)
        End If

        Add = objNewMember
        objNewMember = Nothing

    End Function

    Public Default ReadOnly Property Item(ByVal vntIndexKey As Object) As LaborRecord
        Get
            Item = CType(mCol.Item(vntIndexKey), LaborRecord)
        End Get
    End Property

    Public ReadOnly Property Count() As Integer
        Get
            Count = mCol.Count()
        End Get
    End Property

    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        GetEnumerator = mCol.GetEnumerator
    End Function

    Public Sub Remove(ByRef vntIndexKey As Object)
        mCol.Remove(vntIndexKey)
    End Sub

    Public Sub New()
        mCol = New Collection
    End Sub
#End Region
#Region "Internal"

    ''' <summary>
    ''' Checks every record rather than stopping at the first fault, so one call logs all problems;
    ''' the result is False if any rule failed. A record whose string fields were never set by
    ''' setRecord holds Nothing there, and reading .Length would throw.
    ''' </summary>
    Friend Function Validate(ByRef ErrorLog As ErrorLog) As Boolean
        Dim Labor As LaborRecord
        Dim fSuccess As Boolean = True

        For Each Labor In mCol
            With Labor

                'check employee size
                If .EmployeeId.Length <> LBR_EMP_LENGTH Then
                    fSuccess = False
                    ErrorLog.WriteValidateMessage(My.Resources.RES_EMPID_SIZE_INVALID & Space(1) & My.Resources.RES_EMPID_SIZE, My.Resources.modConstants_HC_EMPLOYEEID, .EmployeeId)
                End If

                'check labor code size
                If .Code.Length > LBR_CODE_LENGTH Then
                    fSuccess = False
                    ErrorLog.WriteValidateMessage(My.Resources.RES_LBR_SIZE_INVALID & Space(1) & (String.Format(My.Resources.RES_VALUE_SIZE, LBR_CODE_LENGTH)), My.Resources.RES_LABOR_CODE, .Code)
                End If
                'check labor code size
                If .Code.Length = 0 Then
                    ' Because an empty code is logged here apart from an over-long one, a code
                    ' must be 1 to LBR_CODE_LENGTH characters long to pass.
                    fSuccess = False
                    ErrorLog.WriteValidateMessage(My.Resources.RES_LBR_NULL & Space(1) & (String.Format(My.Resources.RES_VALUE_SIZE, LBR_CODE_LENGTH)), My.Resources.RES_LABOR_CODE, .Code)
                End If

                'check overtime indicator size
                If .OvertimeIndicator.Length > 1 Then
                    fSuccess = False
                    ErrorLog.WriteValidateMessage(My.Resources.RES_LBR_OT_SIZE_INVALID & Space(1) & (String.Format(My.Resources.RES_VALUE_SIZE, LBR_OTI_LENGTH)), My.Resources.RES_OVERTIME_INDICATOR, .OvertimeIndicator)
                End If

                'check man hours size
                If .ManHours > LBR_MAX_MANHOURS Then
                    fSuccess = False
                    ErrorLog.WriteValidateMessage(My.Resources.RES_LBR_MANHOURS_INVALID & Space(1) & (String.Format(My.Resources.RES_LBR_MANHOURS_MAX, LBR_MAX_MANHOURS)), My.Resources.RES_LBR_MANHOURS, CStr(.ManHours))
                End If
            End With
        Next

        Validate = fSuccess

    End Function
#End Region
End Class
