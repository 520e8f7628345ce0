' Each SIMSRecord holds one part entry read from an XML node by setRecord, which trims and
' upper-cases each child element's text, keeps one character of the primary code and up to two of
' the secondary, and maps PRODUCTINOPERABLE to Y or N. SIMSRecords keeps these records in a VB
' Collection, reachable by position, by key or by enumeration. Add returns an empty record, and
' its string fields stay Nothing until setRecord fills them. Validate needs every record filled
' first, because it reads each field's Length. It then checks each record against the SIM_ length
' constants and writes one ErrorLog message per broken rule.
Option Explicit On 
Imports System
Imports System.Reflection

' This class holds a single SIMS record. 
Public Class SIMSRecord
	Private m_PartNum As String
    Private m_PartName As String
	Private m_Qty As Double
	Private m_PriCode As String
	Private m_SecCode As String
	Private m_GroupNo As String
	Private m_GroupName As String
	Private m_Inoperable As String
	Private m_Comment As String
   Public ReadOnly Property PartNo() As String
      Get
         PartNo = m_PartNum
      End Get
   End Property
   Public ReadOnly Property PartName() As String
      Get
         PartName = m_PartName
      End Get
   End Property
   Public ReadOnly Property Quantity() As Double
      Get
         Quantity = m_Qty
      End Get
   End Property
   Public ReadOnly Property PrimaryCode() As String
      Get
         PrimaryCode = m_PriCode
      End Get
   End Property
   Public ReadOnly Property SecondaryCode() As String
      Get
         SecondaryCode = m_SecCode
      End Get
   End Property
   Public ReadOnly Property GroupNo() As String
      Get
         GroupNo = m_GroupNo
      End Get
   End Property
   Public ReadOnly Property GroupName() As String
      Get
         GroupName = m_GroupName
      End Get
   End Property
   Public ReadOnly Property Inoperable() As String
      Get
         Inoperable = m_Inoperable
      End Get
   End Property
   Public ReadOnly Property Comment() As String
      Get
         Comment = m_Comment
      End Get
   End Property
   ''' <summary>
   ''' Gives the secondary code when it is non-empty and the primary code otherwise; for example,
   ''' primary "A" with secondary "" gives "A", and primary "A" with secondary "BC" gives "BC".
   ''' </summary>
   Public ReadOnly Property PPDC() As String
      Get
         If m_SecCode = "" Then
            PPDC = m_PriCode.ToUpper
         Else
            PPDC = m_SecCode.ToUpper
         End If
      End Get
   End Property

   ' This function reads SIMS records.
   Friend Function setRecord(ByRef oNode As Xml.XmlNode) As Boolean
      Try
			' Item returns the first child element with that name; if it is absent, InnerText
			' throws and the Catch returns False, leaving any fields already set in place.
			m_PartNum = UCase(Trim(oNode.Item("PARTNUMBER").InnerText))
         m_PartName = UCase(Trim(oNode.Item("PARTNAME").InnerText))
			' Val reads only the leading numeric part, so "12abc" becomes 12 and "abc" becomes 0
			' rather than raising an error.
			m_Qty = Val(Trim(oNode.Item("QTY").InnerText))
			' Only the first character is kept, so " ab " becomes "A".
			m_PriCode = Left(UCase(Trim(oNode.Item("PRIMARY").InnerText)), 1)
			' The outer Trim drops a space that Left can leave behind, so "X YZ" becomes "X " and
			' then "X".
			m_SecCode = Trim(Left(UCase(Trim(oNode.Item("SECONDARY").InnerText)), 2))
         m_GroupNo = UCase(Trim(oNode.Item("GROUPNUMBER").InnerText))
         m_GroupName = UCase(Trim(oNode.Item("GROUPNAME").InnerText))
         m_Comment = UCase(Trim(oNode.Item("PARTFAILURECOMMENTS").InnerText))
			' Any value other than YES or NO leaves an empty flag, which Validate then rejects
			' because it does not start with n or y.
			Select Case UCase(Trim(oNode.Item("PRODUCTINOPERABLE").InnerText))
				Case "NO"
					m_Inoperable = "N"
				Case "YES"
					m_Inoperable = "Y"
				Case Else
					m_Inoperable = ""
			End Select
         setRecord = True
		Catch ex As Exception
			setRecord = False
		End Try
	End Function

End Class

'This class holds all the dismantle records
Public Class SIMSRecords
	Implements System.Collections.IEnumerable
	''' <summary>
	''' A VB Collection is 1-based, and its string keys must be unique.
	''' </summary>
	Private mCol As New Collection
	''' <summary>
	''' Only stored and returned by the StartIndex property here.
	''' </summary>
	Dim m_StartIndex As Short

	Public Sub New()
	End Sub

	Public Sub New(ByRef ErrorLog As ErrorLog)
	End Sub

	Public Property StartIndex() As Short
		Get
			StartIndex = m_StartIndex
		End Get
		Set(ByVal Value As Short)
			m_StartIndex = Value
		End Set
	End Property

	''' <summary>
	''' An integer selects by 1-based position and a string selects by key; a missing key or an
	''' out-of-range position throws from the Collection.
	''' </summary>
	Default Public ReadOnly Property Item(ByVal vntIndexKey As Object) As SIMSRecord
		Get
			Item = mCol(vntIndexKey)
		End Get
	End Property

	' Returns number of records
	Public ReadOnly Property Count() As Integer
		Get
			Count = mCol.Count()
		End Get
	End Property

	Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
		GetEnumerator = mCol.GetEnumerator
	End Function

	' This function validates the input data
	' It validates each rec and assumes that we have multiple recs
	Friend Function Validate(ByRef ErrorLog As ErrorLog) As Boolean
		Dim Rec As SIMSRecord
		Dim iVal As Integer
		Dim sVal As String
		' Each failed rule only sets the result to False, and the loop keeps going, so every fault
		' in every record is logged in one pass.
		Validate = True
		For Each Rec In mCol
			With Rec
                ErrorLog.WriteDebugMessage(My.Resources.RES_PARTNO + ": " & Rec.PartNo + Space(1) + My.Resources.RES_GROUPNO + ": " + Rec.GroupNo, MethodBase.GetCurrentMethod.Name)

				' PARTNO (20-byte alpha) is required
				'	The rules for part numbers in SRUpload should be blank and empty not allowed, 20 maximum bytes.
				If .PartNo.Length() = 0 Then
					Validate = False
                    ErrorLog.WriteValidateMessage(My.Resources.RES_PARTNO_NULL + Space(1) + String.Format(My.Resources.RES_VALUE_SIZE_EQUALORLESS, SIM_PARTNUM_LENGTH), My.Resources.RES_PARTNO, Rec.PartNo)
                ElseIf .PartNo.Length > SIM_PARTNUM_LENGTH Then
                    Validate = False
                    ErrorLog.WriteValidateMessage(My.Resources.RES_PARTNO_INVALID + Space(1) + String.Format(My.Resources.RES_VALUE_SIZE_EQUALORLESS, SIM_PARTNUM_LENGTH), My.Resources.RES_PARTNO, Rec.PartNo)
                End If

                ' QTY, Required, numeric, must be integer
                Try
                    ' Converting a Double to Int32 rounds to the nearest integer, with halves
                    ' going to the even neighbour; so 2.5 gives 2 and 2.7 gives 3.
                    iVal = Convert.ToInt32(.Quantity)
                Catch ex As OverflowException
                    ' Out of the integer range; 0 never equals such a quantity, so it is rejected below.
                    iVal = 0
                End Try
                sVal = .Quantity.ToString
                Select Case sVal
                    Case ""
                        Validate = False
                        ErrorLog.WriteValidateMessage(My.Resources.RES_QTY_NULL, My.Resources.RES_PARTNO, Rec.PartNo)
                    Case Else
                        If Not IsNumeric(sVal) Then
                            Validate = False
                            ErrorLog.WriteValidateMessage(My.Resources.RES_QTY_INVALID, My.Resources.RES_PARTNO, Rec.PartNo)
                        ' A whole quantity such as 3.0 equals its rounded value and passes; 2.7
                        ' rounds to 3, does not match, and is reported as not an integer.
                        ElseIf .Quantity <> iVal Then
                            Validate = False
                            ErrorLog.WriteValidateMessage(My.Resources.RES_QTY_NOT_INTEGER, My.Resources.RES_PARTNO + ": " + Rec.PartNo + Space(1) + My.Resources.RES_QUANTITY, Rec.Quantity)
                        End If
                End Select

                ' PrimaryCode is 1 alpha
                If .PrimaryCode.Length > 2 Then
                    Validate = False
                    ErrorLog.WriteValidateMessage(My.Resources.RES_PRICD_INVALID + Space(1) + String.Format(My.Resources.RES_VALUE_SIZE, 2), My.Resources.RES_PARTNO + ": " + Rec.PartNo + Space(1) + My.Resources.RES_PRIMARY, Rec.PrimaryCode)
                End If
                ' Secondary code is 2 alpha
                If .SecondaryCode.Length > 2 Then
                    Validate = False
                    ErrorLog.WriteValidateMessage(My.Resources.RES_SECCD_INVALID + Space(1) + String.Format(My.Resources.RES_VALUE_SIZE, 2), My.Resources.RES_PARTNO + ": " + Rec.PartNo + Space(1) + My.Resources.RES_SECONDARY, Rec.SecondaryCode)
                End If
                ' Primary or secondary codes are required - both blank is invalid
                '   Product primary code (PRIMARY) (1 alpha) and product secondary code (SECONDARY) (2 alpha) 
                If (.PrimaryCode = "" And .SecondaryCode = "") Then
                    Validate = False
                    ErrorLog.WriteValidateMessage(My.Resources.RES_PRI_SEC_BLANK + Space(1) + My.Resources.RES_ONE_ENTRY_REQUIRED, My.Resources.RES_PARTNO, Rec.PartNo)
                End If
                ' GroupNo is required, 20
                If .GroupNo.Length = 0 Then
                    Validate = False
                    ErrorLog.WriteValidateMessage(My.Resources.RES_GROUPNO_NULL + Space(1) + String.Format(My.Resources.RES_VALUE_SIZE, SIM_GROUPNO_LENGTH), My.Resources.RES_PARTNO + ": " + Rec.PartNo + Space(1) + My.Resources.RES_GROUPNO, Rec.GroupNo)
                End If
                ' This is a separate If, so an empty group number gets only the null message,
                ' while an overlong one gets only this message.
                If .GroupNo.Length > SIM_GROUPNO_LENGTH Then
                    Validate = False
                    ErrorLog.WriteValidateMessage(My.Resources.RES_GROUPNO_INVALID + Space(1) + String.Format(My.Resources.RES_VALUE_SIZE_EQUALORLESS, SIM_GROUPNO_LENGTH), My.Resources.RES_PARTNO + ": " + Rec.PartNo + Space(1) + My.Resources.RES_GROUPNO, Rec.GroupNo)
                End If
                ' Inoperable  flag
                If .Inoperable.Length > SIM_INOPERABLE_LENGTH Then
                    Validate = False
                    ErrorLog.WriteValidateMessage(My.Resources.RES_PRDIOP_INVALID + Space(1) + String.Format(My.Resources.RES_VALUE_SIZE, SIM_INOPERABLE_LENGTH), My.Resources.RES_PARTNO + ": " + Rec.PartNo + Space(1) + My.Resources.RES_PRODUCT_INOPERABLE, Rec.Inoperable)
                End If
                ' The flag must begin with n or y in either case; an empty flag gives "" here and
                ' fails both tests.
                If Not (LCase(Left(.Inoperable, 1)) = "n") And Not (LCase(Left(.Inoperable, 1)) = "y") Then
                    Validate = False
                    ErrorLog.WriteValidateMessage(My.Resources.RES_PRDIOP_INVALID + Space(1) + My.Resources.RES_RQD_YESNO, My.Resources.RES_PARTNO + ": " + Rec.PartNo + Space(1) + My.Resources.RES_PRODUCT_INOPERABLE, Rec.Inoperable)
                End If
                ' Comment is 20 alpha not required
                If .Comment.Length > SIM_COMMENTS_LENGTH Then
                    Validate = False
                    ErrorLog.WriteValidateMessage(String.Format(My.Resources.RES_PCF_COMMENT_INVALID, SIM_COMMENTS_LENGTH), My.Resources.RES_PARTNO, Rec.PartNo)
                End If
            End With

        Next
    End Function

    ''' <summary>
    ''' An empty key adds the record unkeyed, so it can be reached only by position or enumeration;
    ''' a key already in the Collection makes Add throw.
    ''' </summary>
    Public Function Add(Optional ByRef sKey As String = "") As SIMSRecord
        ' create a new object
        Dim objNewMember As New SIMSRecord
        ' set the properties passed into the method
        If sKey.Length() = 0 Then
            mCol.Add(objNewMember)
        Else
            mCol.Add(objNewMember, sKey)
        End If
        ' return the object created
        Add = objNewMember
    End Function

    Public Sub Remove(ByRef vntIndexKey As Object)
        ' Removing by position shifts every later record down by one, so saved positions go stale
        ' after a removal.
        mCol.Remove(vntIndexKey)
    End Sub

End Class
