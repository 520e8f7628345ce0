' Holds MiscRecord objects in a VB Collection, keyed or unkeyed, and checks their field widths
' against the MCM_ limits. Add returns a new empty record, already stored, for the caller to fill.
' Item takes a key or a 1-based index, and Remove and For Each likewise go to the Collection.
' Validate goes through every record, logs each failure to the ErrorLog and returns False if any
' occurred.
Imports System
Imports System.Collections
Imports System.Collections.Generic
Public Class MiscRecords
    Implements IEnumerable
    Private mCol As New Collection

    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        GetEnumerator = mCol.GetEnumerator
    End Function

    ''' <summary>
    ''' A key already in use makes Collection.Add throw before anything is stored.
    ''' </summary>
    Public Function Add(Optional ByRef sKey As String = "") As MiscRecord
        Dim objNewMember As New MiscRecord
        If sKey.Length = 0 Then
            mCol.Add(objNewMember)
        Else
            mCol.Add(objNewMember, sKey)
        End If

        Add = objNewMember
        objNewMember = Nothing
    End Function

    Public Default ReadOnly Property Item(ByVal vntIndexKey As Object) As MiscRecord
        Get
            Item = CType(mCol.Item(vntIndexKey), MiscRecord)
        End Get
    End Property

    Public ReadOnly Property Count() As Integer
        Get
            Count = mCol.Count()
        End Get
    End Property

    Public Sub Remove(ByRef vntIndexKey As Object)
        mCol.Remove(vntIndexKey)
    End Sub

    Public Sub New()
        mCol = New Collection
    End Sub

    ''' <summary>
    ''' Employee ID and charge code must match their lengths exactly, while quantity and cost may
    ''' not exceed theirs. Strings left as Nothing by a failed setRecord would throw on .Length.
    ''' </summary>
    Friend Function Validate(ByRef ErrorLog As ErrorLog) As Boolean
        Dim Misc As MiscRecord
        Dim fSuccess As Boolean = True
        Dim s As String

        For Each Misc In mCol
            With Misc

                s = .EmployeeId
                If s.Length <> MCM_EMPID_LENGTH Then
                    fSuccess = False
                    ErrorLog.WriteValidateMessage(My.Resources.RES_EMPID_SIZE_INVALID & Space(1) & _
                                                   My.Resources.RES_EMPID_SIZE, My.Resources.modConstants_HC_EMPLOYEEID, s)
                End If

                s = .MiscDate.ToString
                If s.Length <= 0 Then
                    fSuccess = False
                    ErrorLog.WriteValidateMessage(My.Resources.RES_MLG_DATE_MISSING, My.Resources.RES_CHARGE_CODE, .ChargeCode)
                End If

                s = .ChargeCode
                If s.Length <> MCM_CHRGCODE_LENGTH Then
                    fSuccess = False
                    ErrorLog.WriteValidateMessage(My.Resources.RES_CRG_SIZE_INVALID & Space(1) & My.Resources.RES_CRG_SIZE, My.Resources.RES_CHARGE_CODE, s)
                End If

                ' Quantity is measured as its text, so a minus sign counts: -12 is 3 characters.
                s = .Quantity.ToString
                If s.Length > MCM_QTY_LENGTH Then
                    fSuccess = False
                    ErrorLog.WriteValidateMessage(My.Resources.RES_MSC_QTY_SIZE_INVALID & Space(1) & My.Resources.RES_MSC_QTY_SIZE, My.Resources.RES_QUANTITY, s)
                End If

                ' Cost is measured as its current-culture text, including the decimal separator
                ' and any decimal places it kept. A cost parsed from "1234.50" gives "1234.50",
                ' which is 7 characters.
                s = .Cost.ToString
                If s.Length > MCM_COST_LENGTH Then
                    fSuccess = False
                    ErrorLog.WriteValidateMessage(My.Resources.RES_MSC_COST_SIZE_INVALID & Space(1) & My.Resources.RES_MSC_COST_SIZE, My.Resources.RES_COST, s)
                End If

            End With
        Next

        Validate = fSuccess
    End Function
End Class
