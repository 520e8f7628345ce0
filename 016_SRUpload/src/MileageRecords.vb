' Keeps MileageRecord objects in a VB Collection, optionally keyed, and checks them against fixed
' field widths. Add creates and stores an empty record that the caller fills. Item, Remove and
' enumeration pass through to the Collection, which is 1-based when indexed by number. Validate
' visits every record and logs each broken rule to the given ErrorLog.
Imports System
Imports System.Collections
Imports System.Collections.Generic
Public Class MileageRecords
    Implements IEnumerable

    Private mCol As New Collection

    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        GetEnumerator = mCol.GetEnumerator
    End Function

    ''' <summary>
    ''' A non-empty key that is already present makes Collection.Add throw, leaving the collection
    ''' unchanged.
    ''' </summary>
    Public Function Add(Optional ByRef sKey As String = "") As MileageRecord
        Dim objNewMember As New MileageRecord
        If sKey.Length = 0 Then
            mCol.Add(objNewMember)
        Else
            mCol.Add(objNewMember, sKey)
        End If

        Add = objNewMember
        objNewMember = Nothing
    End Function

    Public Default ReadOnly Property Item(ByVal vntIndexKey As Object) As MileageRecord
        Get
            Item = CType(mCol.Item(vntIndexKey), MileageRecord)
        End Get
    End Property

    Public ReadOnly Property Count() As Integer
        Get
            Count = mCol.Count()
        End Get
    End Property

    ''' <summary>
    ''' Throws if the key or position is not present in the Collection.
    ''' </summary>
    Public Sub Remove(ByRef vntIndexKey As Object)
        mCol.Remove(vntIndexKey)
    End Sub

    Public Sub New()
        mCol = New Collection
    End Sub

    ''' <summary>
    ''' The fixed widths are: employee ID exactly 4 characters, charge code exactly 3, and vehicle
    ''' at most 5. Every record is checked and every failure logged, so a False result comes with
    ''' the full list of problems.
    ''' </summary>
    Friend Function Validate(ByRef ErrorLog As ErrorLog) As Boolean
        Dim Mileage As MileageRecord
        Dim fSuccess As Boolean = True
        Dim s As String

        For Each Mileage In mCol
            With Mileage

                s = .EmployeeId
                If s.Length <> 4 Then
                    fSuccess = False
                    ErrorLog.WriteValidateMessage(My.Resources.RES_EMPID_SIZE_INVALID & Space(1) & _
                                                   My.Resources.RES_EMPID_SIZE, My.Resources.modConstants_HC_EMPLOYEEID, s)
                End If

                s = .MileageDate.ToString
                If s.Length <= 0 Then
                    fSuccess = False
                    ErrorLog.WriteValidateMessage(My.Resources.RES_MLG_DATE_MISSING, My.Resources.RES_CHARGE_CODE, .ChargeCode)
                End If

                s = .ChargeCode
                If s.Length <> 3 Then
                    fSuccess = False
                    ErrorLog.WriteValidateMessage(My.Resources.RES_CRG_SIZE_INVALID & Space(1) & My.Resources.RES_CRG_SIZE, My.Resources.RES_CHARGE_CODE, s)
                End If


                s = .Distance.ToString
                ' This measures the length of the decimal text, sign included, so 9999 and -999
                ' pass while 10000 and -1000 fail.
                If s.Length > 4 Then
                    fSuccess = False
                    ErrorLog.WriteValidateMessage(My.Resources.RES_MLG_DISTANCE_SIZE_INVALID & Space(1) & My.Resources.RES_MLG_DISTANCE_SIZE, My.Resources.RES_DISTANCE, s)
                End If

                s = .Vehicle
                If s.Length > 5 Then
                    fSuccess = False
                    ErrorLog.WriteValidateMessage(My.Resources.RES_MLG_VEHICLE_SIZE_INVALID & Space(1) & My.Resources.RES_MLG_VEHICLE_SIZE, My.Resources.RES_VEHICLE, s)
                End If

            End With
        Next

        Validate = fSuccess
    End Function
End Class
