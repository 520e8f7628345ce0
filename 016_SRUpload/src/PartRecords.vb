' Holds PartRecord objects in a VB Collection, optionally keyed. Add hands back a new stored
' record for the caller to fill, and Item, Remove and enumeration pass through to the Collection.
' Validate checks every part's quantity.
Imports System
Imports System.Collections
Imports System.Collections.Generic
Public Class PartRecords
    Implements IEnumerable

    Private mCol As New Collection
    ''' <summary>
    ''' Returns False if any part has a quantity of zero or less, including parts whose blank
    ''' QUANTITY left it at 0. No error is logged, so the caller learns only that some part failed,
    ''' not which one.
    ''' </summary>
    Friend Function Validate(ByRef objOptions As UploadOptions) As Boolean
        Dim Part As PartRecord
        Dim fSuccess As Boolean = True

        For Each Part In mCol
            With Part

                If .Quantity <= 0 Then
                    fSuccess = False
                End If

            End With
        Next
        Return fSuccess
    End Function


    Public Function Add(Optional ByRef sKey As String = "") As PartRecord

        Dim objNewMember As New PartRecord
        If sKey.Length = 0 Then
            mCol.Add(objNewMember)
        Else
            mCol.Add(objNewMember, sKey)
        End If

        Add = objNewMember
        objNewMember = Nothing

    End Function

    Public Default ReadOnly Property Item(ByVal vntIndexKey As Object) As PartRecord
        Get
            Item = CType(mCol.Item(vntIndexKey), PartRecord)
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

End Class
