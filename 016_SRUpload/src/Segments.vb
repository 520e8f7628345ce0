''' <summary>
''' Holds one repair segment or operation read from an XML request, with its notes and its SIMS,
''' labor, miscellaneous, mileage and part-order record collections, and writes its job details and
''' parts back into an XML node. SetSegmentWithXML fills the object from a node and rebuilds every
''' record collection. Validate then checks the number length and, depending on the upload options,
''' each record group, logging to the options' error log. CopySegmentToXML or CopyOperationToXML
''' writes the job and part data out. An empty m_OperationNumber marks the object as a segment and
''' anything else as an operation, and most checks pick their wording by that test; Segments keeps
''' the objects in a Visual Basic Collection and validates them together.
''' </summary>
Public Class Segment


    ''' <summary>
    ''' Segment number, stored upper-cased and trimmed by SetSegmentWithXML. Loading an operation
    ''' from XML leaves it unchanged, and it is written both as SEGMENTNO and as the WORKORDER of
    ''' each new part order.
    ''' </summary>
    Private m_Number As String
    Private m_LaborRecs As LaborRecords
    ''' <summary>
    ''' Failed-part records, filled from PARTFAILED/PARTFAILEDREC.
    ''' </summary>
    Private m_SIMSRecs As SIMSRecords
    ''' <summary>
    ''' The four notes fields come from the REPAIRBKG children and stay Nothing when that element
    ''' has no children.
    ''' </summary>
    Private m_Complaint As String
    Private m_Cause As String
    Private m_Damage As String
    Private m_Repair As String
    Private m_MiscRecs As MiscRecords
    Private m_MileageRecs As MileageRecords
    ''' <summary>
    ''' These three start as empty strings rather than Nothing, so a caller reading them before any
    ''' assignment gets a usable string.
    ''' </summary>
    Private m_CostCenter As String = String.Empty
    Private m_StoreNo As String = String.Empty
    Private m_MiscCustomerClass As String = String.Empty

#Region "ECS Code"

    ' codes
    Private m_JobCode As String
    ''' <summary>
    ''' Job and component codes, descriptions and the instruction are not read from XML here; they
    ''' are set through the properties. The Copy methods call Trim on them, so they must be set
    ''' before copying, or the copy throws and returns False.
    ''' </summary>
    Private m_JobDescription As String
    Private m_ComponentCode As String
    Private m_ComponentDescription As String
    Private m_Instruction As String
    ''' <summary>
    ''' Starts empty so a new object counts as a segment and the Length checks in the validators
    ''' work before any XML is loaded. A non-empty value turns the object into an operation.
    ''' </summary>
    Private m_OperationNumber As String = String.Empty
    ''' <summary>
    ''' Part-order records, filled from PARTORDERRECS/PARTORDERREC and written back by
    ''' CopySegmentToXML, grouped by order id.
    ''' </summary>
    Private m_PartRecs As PartRecords

#End Region

    ''' <summary>
    ''' Validates the values of the segment. 
    ''' Returning True if the segment is OK and False if there is any problem with it.
    ''' </summary>
    ''' <param name="objOptions">The Upload Options.</param>
    ''' <returns>Returns True if the segment is VALID or False otherwise.</returns>
    Friend Function Validate(ByRef objOptions As SRUpload.UploadOptions) As Boolean
        ' Starts True and is only ever cleared, so every check below still runs and logs after an
        ' earlier one fails. The caller gets one pass over all problems.
        Dim bAns As Boolean = True

        ' Segments are checked against DBS_SEGMENT_LENGTH and operations against
        ' DBS_OPERATION_LENGTH. The length must match exactly, so a number even one character
        ' short or long fails.
        If m_OperationNumber.Length = 0 Then

            objOptions.ErrorLog.WriteInformationMessage(My.Resources.Resources.RES_SEG_VALIDATING & ": " & m_Number)

            If Number.Length <> DBS_SEGMENT_LENGTH Then
                bAns = False
                objOptions.ErrorLog.WriteWarningMessage(String.Format(My.Resources.Resources.RES_SEG_LENGTH_INVALID, Number))
            End If

        Else

            objOptions.ErrorLog.WriteInformationMessage(My.Resources.Resources.RES_OP_VALIDATING & ": " & m_OperationNumber)

            If m_OperationNumber.Length <> DBS_OPERATION_LENGTH Then
                bAns = False
                objOptions.ErrorLog.WriteWarningMessage(String.Format(My.Resources.Resources.RES_OP_LENGTH_INVALID, m_OperationNumber))
            End If

        End If


        ' Each record group is checked only when its upload setting is not the matching "no
        ' upload" value. The helpers read the fields directly, so the record collections must
        ' already exist, as created by SetSegmentWithXML or the property getters.
        If objOptions.NotesSetting <> UploadOptions.DBSNotesUpload.DBSNoNotes Then
            ' ValidateNotes always returns True, so notes can only add warnings and never fail the
            ' segment.
            If ValidateNotes(objOptions.ErrorLog) = False Then bAns = False
        End If


        If objOptions.SIMSSetting <> UploadOptions.DBSSIMSUpload.DBSNoSIMS Then
            If ValidateSIMS(objOptions.ErrorLog) = False Then bAns = False
        End If


        If objOptions.LaborSetting <> UploadOptions.DBSLaborUpload.DBSNoLabor Then
            If ValidateLabor(objOptions.ErrorLog) = False Then bAns = False
        End If


        If objOptions.MiscellaneousUpload <> UploadOptions.DBSMiscUpload.DBSNoMisc Then
            If ValidateMisc(objOptions.ErrorLog) = False Then bAns = False
        End If


        If objOptions.MileageUpload <> UploadOptions.DBSMileageUpload.DBSNoMileage Then
            If ValidateMileage(objOptions.ErrorLog) = False Then bAns = False
        End If

        Return bAns

    End Function

    ''' <summary>
    ''' Returns True when there are no failed-part records, after logging a warning and a continue
    ''' notice, or when SIMSRecords.Validate passes. Only a failed collection check returns False.
    ''' Unlike the other helpers, it always reports by segment number, even for an operation.
    ''' </summary>
    Private Function ValidateSIMS(ByRef ErrorLog As ErrorLog) As Boolean

        ErrorLog.WriteInformationMessage(My.Resources.Resources.RES_SIMS_VALIDATING)

        If m_SIMSRecs.Count = 0 Then
            ErrorLog.WriteWarningMessage(My.Resources.Resources.RES_SEG_NO_SIMS_FOUND & ": " & m_Number)
            ErrorLog.WriteWarningMessage(My.Resources.Resources.RES_UPLOAD_CONTINUE)
            Return True

        ElseIf m_SIMSRecs.Validate(ErrorLog) = False Then
            Return False
        Else
            ErrorLog.WriteInformationMessage(String.Format(My.Resources.Resources.RES_SIMS_VALIDATED, m_Number))
        End If

        Return True

    End Function

    ''' <summary>
    ''' Same pattern as ValidateSIMS: an empty labor list only warns and returns True, and a failing
    ''' LaborRecords.Validate returns False. Messages name the operation number when one is set,
    ''' otherwise the segment number.
    ''' </summary>
    Private Function ValidateLabor(ByRef ErrorLog As ErrorLog) As Boolean

        ErrorLog.WriteInformationMessage(My.Resources.Resources.RES_LBR_VALIDATING)

        If m_LaborRecs.Count = 0 Then
            If Me.m_OperationNumber.Length = 0 Then 'It's a segment
                ErrorLog.WriteWarningMessage(My.Resources.Resources.RES_SEG_NO_LBR_FOUND & ": " & m_Number)
            Else 'It's an operation
                ErrorLog.WriteWarningMessage(My.Resources.Resources.RES_OP_NO_LBR_FOUND & ": " & m_OperationNumber)
            End If
            ErrorLog.WriteWarningMessage(My.Resources.Resources.RES_UPLOAD_CONTINUE)
            Return True

        ElseIf m_LaborRecs.Validate(ErrorLog) = False Then
            Return False

        Else
            If m_OperationNumber.Length = 0 Then 'It's a segment
                ErrorLog.WriteInformationMessage(String.Format(My.Resources.Resources.RES_LBR_VALIDATED, m_Number))
            Else 'It's an operation
                ErrorLog.WriteInformationMessage(String.Format(My.Resources.Resources.RES_OP_LBR_VALIDATED, m_OperationNumber))
            End If
        End If

        Return True

    End Function

    Private Function ValidateNotes(ByRef ErrorLog As ErrorLog) As Boolean

        ' The warning fires only when all four notes are empty. With Visual Basic string
        ' comparison a Nothing field equals "", so notes never loaded from XML also count as empty
        ' here.
        If m_Complaint = "" And m_Cause = "" And m_Repair = "" And m_Damage = "" Then
            If m_OperationNumber.Length = 0 Then
                ErrorLog.WriteWarningMessage(My.Resources.Resources.RES_SEG_NO_NOTES_FOUND)
            Else
                ErrorLog.WriteWarningMessage(My.Resources.Resources.RES_OP_NO_NOTES_FOUND)
            End If

        End If

        Return True

    End Function

    ''' <summary>
    ''' Mirrors ValidateLabor for miscellaneous cost records: an empty list warns and returns True,
    ''' and only a failing MiscRecords.Validate returns False.
    ''' </summary>
    Private Function ValidateMisc(ByRef ErrorLog As ErrorLog) As Boolean

        ErrorLog.WriteInformationMessage(My.Resources.Resources.RES_MSC_VALIDATING)

        If m_MiscRecs.Count = 0 Then
            If Me.m_OperationNumber.Length = 0 Then 'It's a segment
                ErrorLog.WriteWarningMessage(My.Resources.Resources.RES_SEG_NO_MSC_FOUND & ": " & m_Number)
            Else 'It's an operation
                ErrorLog.WriteWarningMessage(My.Resources.Resources.RES_OP_NO_MSC_FOUND & ": " & m_OperationNumber)
            End If
            ErrorLog.WriteWarningMessage(My.Resources.Resources.RES_UPLOAD_CONTINUE)
            Return True

        ElseIf m_MiscRecs.Validate(ErrorLog) = False Then

            Return False

        Else
            If m_OperationNumber.Length = 0 Then 'It's a segment
                ErrorLog.WriteInformationMessage(String.Format(My.Resources.Resources.RES_MSC_VALIDATED, m_Number))
            Else  'It's an operation
                ErrorLog.WriteInformationMessage(String.Format(My.Resources.Resources.RES_OP_MSC_VALIDATED, m_OperationNumber))
            End If
        End If

        Return True

    End Function

    ''' <summary>
    ''' Mirrors ValidateLabor for mileage records: an empty list warns and returns True, and only a
    ''' failing MileageRecords.Validate returns False.
    ''' </summary>
    Private Function ValidateMileage(ByRef ErrorLog As ErrorLog) As Boolean

        ErrorLog.WriteInformationMessage(My.Resources.Resources.RES_MLD_VALIDATING)

        If m_MileageRecs.Count = 0 Then
            If Me.m_OperationNumber.Length = 0 Then 'It's a segment
                ErrorLog.WriteWarningMessage(My.Resources.Resources.RES_SEG_NO_MLG_FOUND & ": " & m_Number)
            Else 'It's an operation
                ErrorLog.WriteWarningMessage(My.Resources.Resources.RES_OP_NO_MLG_FOUND & ": " & m_OperationNumber)
            End If
            ErrorLog.WriteWarningMessage(My.Resources.Resources.RES_UPLOAD_CONTINUE)
            Return True

        ElseIf m_MileageRecs.Validate(ErrorLog) = False Then
            Return False

        Else
            If m_OperationNumber.Length = 0 Then 'It's a segment
                ErrorLog.WriteInformationMessage(String.Format(My.Resources.Resources.RES_MLG_VALIDATED, m_Number))
            Else 'It's an operation
                ErrorLog.WriteInformationMessage(String.Format(My.Resources.Resources.RES_OP_MLG_VALIDATED, m_OperationNumber))
            End If
        End If

        Return True

    End Function

    ''' <summary>
    ''' Fills the object from a segment or operation element and returns False if anything throws,
    ''' for example on a missing attribute or a missing REPAIRBKG child. Fields assigned before the
    ''' exception keep their new values.
    ''' </summary>
    Friend Function SetSegmentWithXML(ByRef oNode As Xml.XmlNode, Optional ByVal bIsOperation As Boolean = False) As Boolean

        Try

            ' A segment takes SEGMENTNO and clears the operation number. An operation takes
            ' OPERATIONNO and keeps whatever m_Number already held, such as a number set earlier
            ' through the Number property.
            If bIsOperation = False Then
                m_Number = UCase(Trim(oNode.Attributes.GetNamedItem("SEGMENTNO").InnerText))
                m_OperationNumber = String.Empty
            Else
                m_OperationNumber = UCase(Trim(oNode.Attributes.GetNamedItem("OPERATIONNO").InnerText))
            End If

            Dim oXmlNodeChild As Xml.XmlNode
            oXmlNodeChild = oNode.Item("REPAIRBKG")
            ' Notes are read only when REPAIRBKG has child nodes, and each of the four named
            ' children must then exist.
            If oXmlNodeChild.ChildNodes.Count > 0 Then
                m_Complaint = oXmlNodeChild.Item("CUSTOMERCOMPLAINT").InnerText
                m_Cause = oXmlNodeChild.Item("FAILURECAUSE").InnerText
                m_Damage = oXmlNodeChild.Item("DAMAGE").InnerText
                m_Repair = oXmlNodeChild.Item("COMMENTS").InnerText
            End If

            ' All five collections are replaced on every call, so loading a node twice does not
            ' stack records from the first load.
            m_SIMSRecs = New SIMSRecords
            m_LaborRecs = New LaborRecords
            m_MiscRecs = New MiscRecords
            m_MileageRecs = New MileageRecords
            m_PartRecs = New PartRecords

            Dim oXmlNodeList As Xml.XmlNodeList

            ' Each matched element becomes a new record through Add().setRecord. An absent
            ' container element gives an empty node list, which leaves that collection empty
            ' rather than failing.
            oXmlNodeList = oNode.SelectNodes("PARTFAILED/PARTFAILEDREC")

            For Each oXmlNodeChild In oXmlNodeList
                m_SIMSRecs.Add().setRecord(oXmlNodeChild)
            Next oXmlNodeChild

            oXmlNodeList = oNode.SelectNodes("LABORDETAILS/LABORDETAILSREC")

            For Each oXmlNodeChild In oXmlNodeList
                m_LaborRecs.Add().setRecord(oXmlNodeChild)
            Next oXmlNodeChild

            oXmlNodeList = oNode.SelectNodes("MISCCOST/MISCCOSTSREC")

            For Each oXmlNodeChild In oXmlNodeList
                m_MiscRecs.Add().setRecord(oXmlNodeChild)
            Next

            oXmlNodeList = oNode.SelectNodes("MILEAGE/MILEAGEREC")

            For Each oXmlNodeChild In oXmlNodeList
                m_MileageRecs.Add().setRecord(oXmlNodeChild)
            Next

            oXmlNodeList = oNode.SelectNodes("PARTORDERRECS/PARTORDERREC")

            For Each oXmlNodeChild In oXmlNodeList
                m_PartRecs.Add().setRecord(oXmlNodeChild)
            Next

            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Writes the segment's job details and part orders into an existing segment node whose
    ''' attributes and SEGMENTINFO and PARTORDERRECS children are already present. Returns False on
    ''' any exception, and nodes appended before it stay in the document.
    ''' </summary>
    Friend Function CopySegmentToXML(ByRef nodeSegment As Xml.XmlNode) As Boolean

        'Probably will be banished to SRUpload, since a segment will probably only have a bunch of recs
        'attached to it.

        Try


            Dim oSegInfoNode As Xml.XmlNode
            Dim oPartOrderRecsNode As Xml.XmlNode
            Dim oXmlNode As Xml.XmlNode
            Dim oXmlNewNode As Xml.XmlNode

            nodeSegment.Attributes.GetNamedItem("SEGMENTNO").InnerText = m_Number
            ' The description is the trimmed job and component descriptions joined by a space, so
            ' "Replace " and " Pump" give "Replace Pump". If either one is empty, the result has a
            ' lone leading or trailing space.
            nodeSegment.Attributes.GetNamedItem("SEGMENTDESC").InnerText = (m_JobDescription.Trim + " " + m_ComponentDescription.Trim)

            oSegInfoNode = nodeSegment.Item("SEGMENTINFO")
            ' The SEGMENTINFO children are overwritten only when that node already has children,
            ' so the five named elements must be present in the node passed in.
            If oSegInfoNode.ChildNodes.Count > 0 Then
                oSegInfoNode.Item("JOBCODE").InnerText = m_JobCode.Trim
                oSegInfoNode.Item("JOBDESC").InnerText = m_JobDescription.Trim
                oSegInfoNode.Item("COMPONENTCODE").InnerText = m_ComponentCode.Trim
                oSegInfoNode.Item("COMPONENTDESC").InnerText = m_ComponentDescription.Trim
                oSegInfoNode.Item("INSTRUCTION").InnerText = m_Instruction.Trim
            End If

            If Not m_PartRecs Is Nothing Then

                Dim oXmlNodeList As Xml.XmlNodeList
                Dim bExist As Boolean
                Dim iNodeCount As Integer
                Dim oXmlNewNode1 As Xml.XmlNode

                ' loop for each part record
                For Each _pr As PartRecord In m_PartRecs
                    ' make sure we add the appropriate part record
                    If Not _pr Is Nothing AndAlso Not _pr.OrderId Is Nothing Then

                        ' Parts with no order id are skipped. The order-id list is queried again
                        ' for every part, so orders appended earlier in this loop are found too,
                        ' and iNodeCount ends as the index of the matching ORDERID. For example,
                        ' parts with order ids 7, 7 and 9 give one order 7 holding two PART
                        ' entries and one order 9 holding one.
                        oXmlNodeList = nodeSegment.SelectNodes("PARTORDERRECS/PARTORDERREC/ORDERID")
                        iNodeCount = 0
                        bExist = False

                        For Each oXmlNodeChild As Xml.XmlNode In oXmlNodeList
                            If _pr.OrderId = oXmlNodeChild.InnerText Then
                                bExist = True
                                Exit For
                            Else
                                iNodeCount = iNodeCount + 1
                            End If
                        Next

                        oPartOrderRecsNode = nodeSegment.Item("PARTORDERRECS")

                        ' A new PARTORDERREC gets the order id, the segment number as WORKORDER,
                        ' and empty OPERATION and ADDNOTES elements. Otherwise the part goes under
                        ' the parent of the matched ORDERID.
                        If Not bExist Then
                            oXmlNode = nodeSegment.OwnerDocument.CreateElement("PARTORDERREC")
                            oXmlNewNode = nodeSegment.OwnerDocument.CreateElement("ORDERID")
                            If _pr.OrderId IsNot Nothing Then oXmlNewNode.InnerText = _pr.OrderId
                            oXmlNode.AppendChild(oXmlNewNode)
                            oXmlNewNode = nodeSegment.OwnerDocument.CreateElement("WORKORDER")
                            If m_Number IsNot Nothing Then oXmlNewNode.InnerText = m_Number
                            oXmlNode.AppendChild(oXmlNewNode)
                            oXmlNewNode = nodeSegment.OwnerDocument.CreateElement("OPERATION")
                            oXmlNode.AppendChild(oXmlNewNode)
                            oXmlNewNode = nodeSegment.OwnerDocument.CreateElement("ADDNOTES")
                            oXmlNode.AppendChild(oXmlNewNode)
                            oPartOrderRecsNode.AppendChild(oXmlNode)
                        Else
                            oXmlNode = oXmlNodeList(iNodeCount).ParentNode
                        End If

                        ' Every PART gets all seven children, so the output shape is fixed.
                        ' PARTNUMBER and NAME are filled only when set, QUANTITY only when above
                        ' zero, and the rest stay empty.
                        oXmlNewNode = nodeSegment.OwnerDocument.CreateElement("PART")
                        oXmlNewNode1 = nodeSegment.OwnerDocument.CreateElement("PARTNUMBER")
                        oXmlNewNode.AppendChild(oXmlNewNode1)
                        If _pr.PartNo IsNot Nothing Then oXmlNewNode1.InnerText = _pr.PartNo.Trim
                        oXmlNewNode1 = nodeSegment.OwnerDocument.CreateElement("NAME")
                        oXmlNewNode.AppendChild(oXmlNewNode1)
                        If _pr.PartName IsNot Nothing Then oXmlNewNode1.InnerText = _pr.PartName.Trim
                        oXmlNewNode1 = nodeSegment.OwnerDocument.CreateElement("QUANTITY")
                        oXmlNewNode.AppendChild(oXmlNewNode1)
                        If _pr.Quantity > 0 Then oXmlNewNode1.InnerText = CStr(_pr.Quantity)
                        oXmlNewNode1 = nodeSegment.OwnerDocument.CreateElement("SMCS")
                        oXmlNewNode.AppendChild(oXmlNewNode1)
                        oXmlNewNode1 = nodeSegment.OwnerDocument.CreateElement("NOTE")
                        oXmlNewNode.AppendChild(oXmlNewNode1)
                        oXmlNewNode1 = nodeSegment.OwnerDocument.CreateElement("GROUPID")
                        oXmlNewNode.AppendChild(oXmlNewNode1)
                        oXmlNewNode1 = nodeSegment.OwnerDocument.CreateElement("GROUPNAME")
                        oXmlNewNode.AppendChild(oXmlNewNode1)
                        oXmlNode.AppendChild(oXmlNewNode)

                    End If
                Next

            End If

            Return True

        Catch ex As Exception

            Return False
        End Try

    End Function

    ''' <summary>
    ''' Writes the operation number, a description built as in CopySegmentToXML, and the job details
    ''' into an operation node. It writes no part orders and returns False on any exception.
    ''' </summary>
    Friend Function CopyOperationToXML(ByRef oNode As Xml.XmlNode) As Boolean

        Try

            oNode.Attributes.GetNamedItem("OPERATIONNO").InnerText = m_OperationNumber
            oNode.Attributes.GetNamedItem("OPERATIONDESC").InnerText = (m_JobDescription.Trim + " " + m_ComponentDescription.Trim)

            Dim oXmlNodeChild As Xml.XmlNode = oNode.Item("OPERATIONINFO")
            ' As with SEGMENTINFO, the OPERATIONINFO children are overwritten only when that node
            ' already has children.
            If oXmlNodeChild.ChildNodes.Count > 0 Then
                oXmlNodeChild.Item("JOBCODE").InnerText = m_JobCode.Trim
                oXmlNodeChild.Item("JOBDESC").InnerText = m_JobDescription.Trim
                oXmlNodeChild.Item("COMPONENTCODE").InnerText = m_ComponentCode.Trim
                oXmlNodeChild.Item("COMPONENTDESC").InnerText = m_ComponentDescription.Trim
                oXmlNodeChild.Item("INSTRUCTION").InnerText = m_Instruction.Trim
            End If

            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function

#Region "Public Properties"

    Public Property Repair() As String
        Get
            Return m_Repair
        End Get
        Set(ByVal Value As String)
            m_Repair = Value
        End Set
    End Property

    Public Property Damage() As String
        Get
            Return m_Damage
        End Get
        Set(ByVal Value As String)
            m_Damage = Value
        End Set
    End Property

    Public Property Cause() As String
        Get
            Return m_Cause
        End Get
        Set(ByVal Value As String)
            m_Cause = Value
        End Set
    End Property

    Public Property Complaint() As String
        Get
            Return m_Complaint
        End Get
        Set(ByVal Value As String)
            m_Complaint = Value
        End Set
    End Property

    ''' <summary>
    ''' The collection getters create an empty collection on first read, so callers can Add without
    ''' checking for Nothing. A setter can still store Nothing, which the next read replaces with a
    ''' new empty collection.
    ''' </summary>
    Public Property SIMSRecords() As SIMSRecords
        Get
            If m_SIMSRecs Is Nothing Then
                m_SIMSRecs = New SIMSRecords
            End If
            Return m_SIMSRecs
        End Get
        Set(ByVal Value As SIMSRecords)
            m_SIMSRecs = Value
        End Set
    End Property

    Public Property LaborRecords() As LaborRecords
        Get
            If m_LaborRecs Is Nothing Then
                m_LaborRecs = New LaborRecords
            End If
            Return m_LaborRecs
        End Get
        Set(ByVal Value As LaborRecords)
            m_LaborRecs = Value
        End Set
    End Property

    Public Property MiscRecords() As MiscRecords
        Get
            If m_MiscRecs Is Nothing Then
                m_MiscRecs = New MiscRecords
            End If
            Return m_MiscRecs
        End Get
        Set(ByVal Value As MiscRecords)
            m_MiscRecs = Value
        End Set
    End Property

    Public Property MileageRecords() As MileageRecords
        Get
            If m_MileageRecs Is Nothing Then
                m_MileageRecs = New MileageRecords
            End If
            Return m_MileageRecs
        End Get
        Set(ByVal Value As MileageRecords)
            m_MileageRecs = Value
        End Set
    End Property

    Public Property PartRecords() As PartRecords
        Get
            If m_PartRecs Is Nothing Then
                m_PartRecs = New PartRecords
            End If
            Return m_PartRecs
        End Get
        Set(ByVal Value As PartRecords)
            m_PartRecs = Value
        End Set
    End Property

    Public Property Number() As String
        Get
            Return m_Number
        End Get
        Set(ByVal Value As String)
            m_Number = Value
        End Set
    End Property

    Public Property CostCenter() As String
        Get
            Return m_CostCenter
        End Get
        Set(ByVal Value As String)
            m_CostCenter = Value
        End Set
    End Property
    Public Property StoreNo() As String
        Get
            Return m_StoreNo
        End Get
        Set(ByVal Value As String)
            m_StoreNo = Value
        End Set
    End Property
    Public Property MiscCustomerClass() As String
        Get
            Return m_MiscCustomerClass
        End Get
        Set(ByVal Value As String)
            m_MiscCustomerClass = Value
        End Set
    End Property

#Region "ECS Properties"

    Public Property JobCode() As String
        Get
            Return m_JobCode
        End Get
        Set(ByVal Value As String)
            m_JobCode = Value
        End Set
    End Property

    Public Property JobDescription() As String
        Get
            Return m_JobDescription
        End Get
        Set(ByVal Value As String)
            m_JobDescription = Value
        End Set
    End Property


    Public Property ComponentCode() As String
        Get
            Return m_ComponentCode
        End Get
        Set(ByVal Value As String)
            m_ComponentCode = Value
        End Set
    End Property

    Public Property ComponentDescription() As String
        Get
            Return m_ComponentDescription
        End Get
        Set(ByVal Value As String)
            m_ComponentDescription = Value
        End Set
    End Property

    Public Property Instruction() As String
        Get
            Return m_Instruction
        End Get
        Set(ByVal Value As String)
            m_Instruction = Value
        End Set
    End Property

    ''' <summary>
    ''' Setting a non-empty value makes the object an operation for length checks and validation
    ''' messages, and setting it empty makes it a segment again.
    ''' </summary>
    Public Property OperationNumber() As String
        Get
            Return m_OperationNumber
        End Get
        Set(ByVal Value As String)
            m_OperationNumber = Value
        End Set
    End Property

#End Region

#End Region

End Class

''' <summary>
''' Collection of Segment objects backed by a Visual Basic Collection, whose positions are one-based
''' and whose entries may carry string keys.
''' </summary>
Public Class Segments
    Implements IEnumerable

    Private mCol As New Collection

#Region "Public Methods"

    ''' <summary>
    ''' Validates every segment without stopping at the first failure, so all their messages reach
    ''' the log. Returns False if any segment failed, and True for an empty collection.
    ''' </summary>
    Friend Function Validate(ByRef objOptions As SRUpload.UploadOptions) As Boolean

        Dim oSegment As Segment
        Dim bAns As Boolean = True

        For Each oSegment In mCol
            If oSegment.Validate(objOptions) = False Then bAns = False
        Next

        Return bAns

    End Function

    ''' <summary>
    ''' With no key the segment is added unkeyed. With a key it can later be fetched or removed by
    ''' that key, and a key already in use makes Collection.Add throw. Returns the new, empty
    ''' Segment for the caller to fill.
    ''' </summary>
    Public Function Add(Optional ByRef sKey As String = "") As Segment

        Dim oSegment = New Segment
        If sKey.Length = 0 Then
            mCol.Add(oSegment)
        Else
            mCol.Add(oSegment, sKey)
        End If

        Add = oSegment
        oSegment = Nothing

    End Function

#End Region

#Region "Public Properties"

    ''' <summary>
    ''' Accepts either a one-based position or a key string, as Collection does.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal vntIndexKey As Object) As Segment
        Get
            Item = mCol(vntIndexKey)
        End Get
    End Property

    Public ReadOnly Property Count() As Integer
        Get
            Count = mCol.Count()
        End Get
    End Property

#End Region

#Region "Enumerators"

    Public Function GetEnumerator() As System.Collections.IEnumerator Implements IEnumerable.GetEnumerator
        GetEnumerator = mCol.GetEnumerator()
    End Function

    ''' <summary>
    ''' Removes by one-based position or by key, and later items shift down one position.
    ''' </summary>
    Public Sub Remove(ByRef vntIndexKey As Object)
        mCol.Remove(vntIndexKey)
    End Sub

#End Region

End Class
