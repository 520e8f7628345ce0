' Loads a service report XML file into header fields and a flat list of segment and operation
' entries, checks those values against upload rules, and writes them back out through an XML
' template embedded in the assembly. OpenFile first clears all state and has ErrTrapOpenFile
' confirm the file exists and has the expected root element. It then probes whether another
' process holds the file and reads the header and, unless only displaying, the segments. Validate
' works only after a successful OpenFile and sets IsValid when every check passes. SaveFile
' rebuilds a document from the template, nesting each operation entry under the segment with the
' same number, and like the other two reports failure mostly by logging and returning False.
Option Explicit On
Imports System.Xml
Imports System.IO
Imports Scripting

Public Class ServiceReport
    Dim m_WorkOrder As String
    Dim m_ServiceDate As Date
    Dim m_EmployeeID As String
    ''' <summary>
    ''' m_ProdHours and m_ProdMiles are copies of m_SMUVal. OpenFile fills m_ProdHours when the unit
    ''' is HOURS and m_ProdMiles when it is MILES or KILOMETERS, leaving the other at zero.
    ''' </summary>
    Dim m_ProdHours As Integer
    Dim m_ProdMiles As Integer
    ''' <summary>
    ''' Meter reading as a whole number; MeterValue exposes it as text.
    ''' </summary>
    Dim m_SMUVal As Integer
    Dim m_SMUUnit As String
    ''' <summary>
    ''' Flat list holding segment entries and operation entries together. An operation entry has a
    ''' non-empty OperationNumber and carries its parent segment's Number, which is how SaveFile and
    ''' SegmentEntryCount tell the two apart and regroup them.
    ''' </summary>
    Dim m_colSegs As Segments
    Dim m_Customer As String
    Dim m_DealerCode As String
    Dim m_Manufacturer As String
    Dim m_Model As String
    Dim m_CustomerEqNo As String
    Dim m_SerialNo As String
    Dim m_EquipmentLoc As String
    Dim m_InDate As Date
    Dim m_PromiseDate As Date
    Dim m_OutDate As Date
    Dim m_Instructions As String
    Dim m_VIN As String
    Dim m_CabType As String
    Dim m_VehicleConfig As String
    ''' <summary>
    ''' Kept as the upper-cased text from the WORKORDERCLOSING section, not as a Boolean; the same
    ''' holds for the additional-service flag below.
    ''' </summary>
    Dim m_IsJobCompleted As String
    Dim m_IsThereAdditionalService As String
    ''' <summary>
    ''' File object obtained by OpenFile through FileSystemObject; Clear does not reset it, so it
    ''' still refers to the last file passed to OpenFile.
    ''' </summary>
    Dim m_File As Scripting.File
    ''' <summary>
    ''' Becomes True only when OpenFile reaches its end; Validate returns False at once while it is
    ''' False.
    ''' </summary>
    Dim m_IsOpen As Boolean
    ''' <summary>
    ''' Set only by a Validate run in which every check passed; cleared by Clear and at the start of
    ''' each Validate.
    ''' </summary>
    Dim m_IsValid As Boolean
    ''' <summary>
    ''' Result of the lock probe in OpenFile: True when opening the file for read and write raised
    ''' an IOException.
    ''' </summary>
    Dim m_IsFileLocked As Boolean
    ''' <summary>
    ''' May be Nothing. Most log calls in OpenFile, ErrTrapOpenFile and SaveFile test for that and
    ''' are then skipped, while Validate logs through the options object instead.
    ''' </summary>
    Dim m_ErrorLog As ErrorLog
    ''' <summary>
    ''' Keeps the caller's log for open, save and lock messages. No field is initialized here, so
    ''' string fields and m_colSegs stay Nothing until Clear or OpenFile runs.
    ''' </summary>
    Public Sub New(ByRef ErrorLog As ErrorLog)
        m_ErrorLog = ErrorLog
    End Sub
    ''' <summary>
    ''' Builds a reader without a log; guarded messages are dropped.
    ''' </summary>
    Public Sub New()
        m_ErrorLog = Nothing
    End Sub
    ''' <summary>
    ''' Resets every report value to empty, zero or the default date and gives the report a fresh,
    ''' empty segment list, so nothing from a previous file survives a new OpenFile. The error log
    ''' and m_File are kept.
    ''' </summary>
    Public Function Clear() As Boolean
        m_WorkOrder = String.Empty
        ' Nothing for a Date is its default value, midnight of 1 January year 1, which Validate
        ' treats as no service date.
        m_ServiceDate = Nothing
        m_EmployeeID = String.Empty
        m_ProdHours = 0
        m_ProdMiles = 0
        m_SMUVal = 0
        m_SMUUnit = String.Empty
        m_Customer = String.Empty
        m_DealerCode = String.Empty
        m_Manufacturer = String.Empty
        m_Model = String.Empty
        m_CustomerEqNo = String.Empty
        m_SerialNo = String.Empty
        m_EquipmentLoc = String.Empty
        m_InDate = Nothing
        m_PromiseDate = Nothing
        m_OutDate = Nothing
        m_Instructions = String.Empty
        m_VIN = String.Empty
        m_CabType = String.Empty
        m_VehicleConfig = String.Empty
        m_IsJobCompleted = String.Empty
        m_IsThereAdditionalService = String.Empty
        m_colSegs = New Segments
        m_IsValid = False
        m_IsOpen = False
        m_IsFileLocked = False
    End Function
    ''' <summary>
    ''' Succeeds only when the file passes ErrTrapOpenFile, has a version attribute and a WORKORDER
    ''' node, and, unless ForDisplayOnly, has not been marked uploaded. With ForDisplayOnly the file
    ''' is opened read-only, the uploaded mark is ignored and segments are not loaded, so Validate
    ''' would then see an empty list.
    ''' </summary>
    Public Function OpenFile(ByRef XMLFileName As String, Optional ByVal ForDisplayOnly As Boolean = False) As Boolean
        Try
            Dim XMLDoc As XmlDocument
            Dim XMLNode As XmlNode
            Dim XMLSegNode As XmlNode
            Dim XMLSegment As Segment
            Dim XMLOperationNode As XmlNode
            Dim XMLOperation As Segment
            Dim XMLElement As XmlElement
            Dim sValue As String
            Dim XmlSegments As System.Xml.XmlNodeList
            Dim XmlOperations As System.Xml.XmlNodeList
            Dim fso As Scripting.FileSystemObject
            Dim fstrm As IO.FileStream
            ' Fixed en-US culture rather than the machine culture, so numeric date text is read
            ' month first on every machine.
            Dim ci As New System.Globalization.CultureInfo("en-US", False)
            Call Clear() ' Always start new

            fso = New Scripting.FileSystemObject
            m_File = fso.GetFile(XMLFileName)

            ' Rejects blank names, missing files, unparsable XML and files whose root is not
            ' STWSERVICEREPORT, logging its own reason, so this method only has to return False.
            If Not ErrTrapOpenFile(XMLFileName) Then
                Return False
            End If

            'Check to see if the file is open before opening it! if so then throw exception
            'and return false
            Try
                ' Lock probe: asking for read and write access while sharing read and write fails
                ' with an IOException when another process holds the file in a conflicting mode.
                ' The stream is closed at once; only the flag matters.
                fstrm = IO.File.Open(XMLFileName, FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite)
                m_IsFileLocked = False
                fstrm.Close()
            Catch ioExcept As IOException
                m_IsFileLocked = True
            Catch genExcept As Exception
                'NOTE: Dont set the file lock if dont have permission to read the file
                '      later we will send that error when the main file is tried to open
            End Try

            'Open the XML file
            fstrm = IO.File.Open(XMLFileName, FileMode.Open, CInt(IIf(ForDisplayOnly = True, FileAccess.Read, FileAccess.ReadWrite)), FileShare.ReadWrite)

            ' The real read above asks for ReadWrite access unless ForDisplayOnly, so a locked or
            ' read-only file fails a full open through the IOException or
            ' UnauthorizedAccessException handlers below.
            XMLDoc = New XmlDocument()
            ' With no resolver, external DTDs and entities referenced by the file are not fetched
            ' while loading.
            XMLDoc.XmlResolver = Nothing
            XMLDoc.Load(fstrm)
            'Grab the document root element
            XMLElement = XMLDoc.DocumentElement()
            fstrm.Close()

            'Version
            sValue = XMLElement.GetAttribute("version")
            ' The version attribute must be present and non-empty; its value is only logged, never
            ' compared.
            If sValue <> "" Then
                If Not m_ErrorLog Is Nothing Then
                    m_ErrorLog.WriteInformationMessage(My.Resources.RES_SR_VERSION + ": " + sValue)
                End If
            Else
                If Not m_ErrorLog Is Nothing Then
                    m_ErrorLog.WriteValidateMessage(My.Resources.RES_SR_VERSION_INVALID, "version", String.Empty)
                End If
                Return False
            End If

            'WorkOrderNumber
            m_WorkOrder = XMLElement.SelectSingleNode("REPHEADER/WORKORDER").InnerText.Trim.ToUpper
            ' A root attribute DBSUPLOADED equal to exactly TRUE, compared case-sensitively,
            ' blocks opening for upload; display opens skip this check.
            If Not ForDisplayOnly AndAlso XMLElement.GetAttribute("DBSUPLOADED") = "TRUE" Then
                m_ErrorLog.WriteValidateMessage(My.Resources.RES_SR_UPLOADED_PREVIOUSLY + Space(1) + My.Resources.RES_SR_CHECK_DBS, String.Empty, String.Empty)
                Return False
            End If

            'ServiceDate
            XMLNode = XMLElement.SelectSingleNode("REPHEADER/SERVICEDATE")
            ' Each date node is optional; a missing node or blank text leaves the default date set
            ' by Clear.
            If Not XMLNode Is Nothing Then
                sValue = XMLNode.InnerText.Trim
                If sValue.Length <> 0 Then
                    ' The text is parsed as en-US whatever the machine culture. Unparsable text
                    ' throws and fails the whole open through the general catch.
                    m_ServiceDate = Convert.ToDateTime(sValue, ci)
                End If
            End If

            'InDate
            XMLNode = XMLElement.SelectSingleNode("REPHEADER/INDATE")
            If Not XMLNode Is Nothing Then
                sValue = XMLNode.InnerText.Trim
                If sValue.Length <> 0 Then
                    m_InDate = Convert.ToDateTime(sValue, ci)
                End If
            End If

            'OutDate
            XMLNode = XMLElement.SelectSingleNode("REPHEADER/OUTDATE")
            If Not XMLNode Is Nothing Then
                sValue = XMLNode.InnerText.Trim
                If sValue.Length <> 0 Then
                    m_OutDate = Convert.ToDateTime(sValue, ci)
                End If
            End If

            'PromiseDate
            XMLNode = XMLElement.SelectSingleNode("REPHEADER/PROMISEDATE")
            If Not XMLNode Is Nothing Then
                sValue = XMLNode.InnerText.Trim
                If sValue.Length <> 0 Then
                    m_PromiseDate = Convert.ToDateTime(sValue, ci)
                End If
            End If

            'EmployeeId
            XMLNode = XMLElement.SelectSingleNode("REPHEADER/EMPLOYEEID")
            ' The text fields from here on are all optional and stored trimmed and upper-cased; a
            ' missing node leaves the String.Empty set by Clear.
            If Not XMLNode Is Nothing Then
                m_EmployeeID = XMLNode.InnerText.Trim.ToUpper
            End If

            'Customer
            XMLNode = XMLElement.SelectSingleNode("REPHEADER/CUSTOMER")
            If Not XMLNode Is Nothing Then
                m_Customer = XMLNode.InnerText.Trim.ToUpper
            End If

            'CustomerEqNo
            XMLNode = XMLElement.SelectSingleNode("REPHEADER/CUSTEQUIPNUM")
            If Not XMLNode Is Nothing Then
                m_CustomerEqNo = XMLNode.InnerText.Trim.ToUpper
            End If

            'Manufacturer
            XMLNode = XMLElement.SelectSingleNode("REPHEADER/MANUFACTURER")
            If Not XMLNode Is Nothing Then
                m_Manufacturer = XMLNode.InnerText.Trim.ToUpper
            End If

            'DealerCode
            XMLNode = XMLElement.SelectSingleNode("REPHEADER/DEALERCODE")
            If Not XMLNode Is Nothing Then
                m_DealerCode = XMLNode.InnerText.Trim.ToUpper
            End If

            'Model
            XMLNode = XMLElement.SelectSingleNode("REPHEADER/MODEL")
            If Not XMLNode Is Nothing Then
                m_Model = XMLNode.InnerText.Trim.ToUpper
            End If

            'SerialNumber
            XMLNode = XMLElement.SelectSingleNode("REPHEADER/SERIALNUMBER")
            If Not XMLNode Is Nothing Then
                m_SerialNo = XMLNode.InnerText.Trim.ToUpper
            End If

            'EquipmentLocation
            XMLNode = XMLElement.SelectSingleNode("REPHEADER/EQUIPMENTLOCATION")
            If Not XMLNode Is Nothing Then
                m_EquipmentLoc = XMLNode.InnerText.Trim.ToUpper
            End If

            'Instructions
            XMLNode = XMLElement.SelectSingleNode("REPHEADER/INSTRUCTIONS")
            If Not XMLNode Is Nothing Then
                m_Instructions = XMLNode.InnerText.Trim.ToUpper
            End If

            'VIN
            XMLNode = XMLElement.SelectSingleNode("REPHEADER/VIN")
            If Not XMLNode Is Nothing Then
                m_VIN = XMLNode.InnerText.Trim.ToUpper
            End If

            'CabType
            XMLNode = XMLElement.SelectSingleNode("REPHEADER/CABTYPE")
            If Not XMLNode Is Nothing Then
                m_CabType = XMLNode.InnerText.Trim.ToUpper
            End If

            'VehicleConfig
            XMLNode = XMLElement.SelectSingleNode("REPHEADER/VEHICLECONFIG")
            If Not XMLNode Is Nothing Then
                m_VehicleConfig = XMLNode.InnerText.Trim.ToUpper
            End If

            'JobCompleted
            XMLNode = XMLElement.SelectSingleNode("WORKORDERCLOSING/JOBCOMPLETED")
            If Not XMLNode Is Nothing Then
                m_IsJobCompleted = XMLNode.InnerText.Trim.ToUpper
            End If

            'AdditionalService
            XMLNode = XMLElement.SelectSingleNode("WORKORDERCLOSING/ADDITIONALSERVICE")
            If Not XMLNode Is Nothing Then
                m_IsThereAdditionalService = XMLNode.InnerText.Trim.ToUpper
            End If

            'SMU 
            XMLNode = XMLElement.SelectSingleNode("REPHEADER/SMU")
            If Not XMLNode Is Nothing Then
                ' SMU must be read before SMUUNIT, which copies this value. Val reads the leading
                ' number and stops at the first character it cannot use, and CInt rounds with
                ' halves going to even: 1234.6 hrs gives 1235, 12.5 gives 12, and text with no
                ' leading digits gives 0.
                m_SMUVal = CInt(Val(XMLNode.InnerText.Trim))
            End If

            'SMUUnit
            XMLNode = XMLElement.SelectSingleNode("REPHEADER/SMUUNIT")
            If Not XMLNode Is Nothing Then
                ' The unit is stored as written, upper-cased. Only HOURS, MILES and KILOMETERS
                ' route the reading: SMU 500 with unit KILOMETERS gives MeterMiles 500 and
                ' MeterHours 0, while a unit such as H copies the reading nowhere.
                sValue = XMLNode.InnerText.Trim.ToUpper
                'Save the SMUUnit in SMUUnitCodes
                m_SMUUnit = sValue
                If sValue = "HOURS" Then
                    m_ProdHours = m_SMUVal
                ElseIf sValue = "MILES" Or sValue = "KILOMETERS" Then
                    m_ProdMiles = m_SMUVal
                End If
            End If

            ' Display-only opens stop after the header, leaving the segment list empty.
            If Not ForDisplayOnly Then
                'ALL SEGMENTS
                XmlSegments = XMLElement.SelectNodes("SEGMENTS/SEGMENT")
                'LOOP THROUGH EACH SEGMENT
                For Each XMLSegNode In XmlSegments
                    ' Each SEGMENT becomes its own entry, and its OPERATION children follow it
                    ' directly as further entries. For a file with segment 01 holding two
                    ' operations and segment 02 holding none, the list is 01, 01-op, 01-op, 02.
                    XMLSegment = m_colSegs.Add("")
                    Call XMLSegment.SetSegmentWithXML(XMLSegNode, False)

                    'ALL OPERATIONS - Select all the nodes in the current segment and check
                    'for operations
                    XmlOperations = XMLSegNode.SelectNodes("OPERATIONS/OPERATION")
                    For Each XMLOperationNode In XmlOperations
                        XMLOperation = m_colSegs.Add("")
                        ' The operation is given its parent's Number before its own fields are
                        ' read; SaveFile later uses this Number to place the operation back under
                        ' the matching segment.
                        XMLOperation.Number = XMLSegment.Number
                        Call XMLOperation.SetSegmentWithXML(XMLOperationNode, True)
                    Next
                Next
            End If

            ' Marks the report usable by Validate; every early return above leaves it False
            ' because Clear reset it.
            m_IsOpen = True

            Return True

        Catch ioExcept As IOException
            ' Any IOException not handled earlier lands here and is reported as a locked file,
            ' including one from ErrTrapOpenFile or from the main open.
            If Not m_ErrorLog Is Nothing Then
                m_ErrorLog.WriteErrorMessage(My.Resources.RES_SR_LOCKED, System.Reflection.MethodBase.GetCurrentMethod.Name, ioExcept.Message)
            End If
            Return False
        Catch accessException As UnauthorizedAccessException
            ' Missing permission, or a read-only file opened for upload, is reported as read-only.
            If Not m_ErrorLog Is Nothing Then
                m_ErrorLog.WriteErrorMessage(My.Resources.RES_SR_READONLY, System.Reflection.MethodBase.GetCurrentMethod.Name, accessException.Message)
            End If
            Return False
        Catch ex As Exception
            ' Everything else, such as unparsable dates or a missing WORKORDER node, is logged
            ' with its stack trace.
            If Not m_ErrorLog Is Nothing Then m_ErrorLog.WriteErrorMessage(ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.StackTrace)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Runs the header, SMU and segment checks and logs each failure through objOptions.ErrorLog
    ''' rather than m_ErrorLog, so one run lists all problems; the one exception is the
    ''' work-order-notes rule, which returns at once. Returns True and sets IsValid only when
    ''' nothing failed.
    ''' </summary>
    Public Function Validate(ByVal objOptions As UploadOptions) As Boolean
        Try
            Dim XMLSegment As Segment
            Dim bValidationSuccess As Boolean

            ' Without a successful OpenFile there is nothing to check, and nothing is logged.
            If Me.m_IsOpen = False Then Return False

            bValidationSuccess = True
            ' Cleared first so a report that passed earlier does not stay valid after a failing
            ' rerun.
            m_IsValid = False

            objOptions.ErrorLog.WriteInformationMessage(My.Resources.RES_SR_VALIDATING)
            objOptions.ErrorLog.WriteInformationMessage(My.Resources.RES_HDR_VALIDATING)

            'WORK ORDER NUMBER
            If m_WorkOrder = "" Then
                bValidationSuccess = False
                objOptions.ErrorLog.WriteValidateMessage(My.Resources.RES_WO_BLANK, My.Resources.modConstants_HC_WORKORDER, m_WorkOrder)
            End If
            ' Length is measured on the value as stored: trimmed and upper-cased when read by
            ' OpenFile, as given when set through the property.
            If m_WorkOrder.Length > DBS_WORKORDER_LENGTH Then
                bValidationSuccess = False
                objOptions.ErrorLog.WriteValidateMessage(My.Resources.RES_WO_LENGTH_INVALID, My.Resources.modConstants_HC_WORKORDER, m_WorkOrder)
            End If

            'SERVICE DATE
            If IsDate(m_ServiceDate) = False Or m_ServiceDate = "12:00:00 AM" Then
                ' A service date left at its default, midnight of 1 January year 1, equals the
                ' time-only string 12:00:00 AM after conversion, so a report without SERVICEDATE
                ' fails here. A real date at midnight does not match, because its date part
                ' differs.
                bValidationSuccess = False
                objOptions.ErrorLog.WriteValidateMessage(My.Resources.RES_SERVICE_DATE_INVALID, My.Resources.modConstants_HC_SERVICEDATE, m_ServiceDate.ToString)
            End If

            ' Also catches any date before 1969; a missing date fails both checks and is logged
            ' twice.
            If Year(m_ServiceDate) < 1969 Then
                bValidationSuccess = False
                objOptions.ErrorLog.WriteValidateMessage(My.Resources.RES_SERVICE_DATE_INVALID, My.Resources.modConstants_HC_SERVICEDATE, m_ServiceDate.ToString)
            End If

            'EMPLOYEE ID
            If m_EmployeeID = "" Then
                bValidationSuccess = False
                objOptions.ErrorLog.WriteValidateMessage(My.Resources.RES_EMPID_BLANK, My.Resources.modConstants_HC_EMPLOYEEID, m_EmployeeID)
            End If
            If m_EmployeeID.Length > DBS_EMPLOYEEID_LENGTH Then
                bValidationSuccess = False
                objOptions.ErrorLog.WriteValidateMessage(My.Resources.RES_EMPID_LENGTH_INVALID, My.Resources.modConstants_HC_EMPLOYEEID, m_EmployeeID)
            End If


            'Additional Validations

            'There should be on segment if the report is updated in work order note section 
            If objOptions.NotesLocation = UploadOptions.DBSNotesLocation.DBSNotesWorkOrder And SegmentEntryCount() > 1 Then
                ' Counts only segment entries, so one segment with any number of operations
                ' passes. This rule returns immediately, before the SMU and segment checks and
                ' without the review warning.
                objOptions.ErrorLog.WriteValidateMessage(My.Resources.RES_SR_NEED_ONE_SEG + Space(1) + My.Resources.RES_SR_CHANGE_REPORT, String.Empty, String.Empty)
                Return False
            End If


            'SMU 
            If objOptions.SMUSetting = UploadOptions.DBSSMUUpload.DBSUploadSMU Or objOptions.SIMSSetting = UploadOptions.DBSSIMSUpload.DBSUploadSIMS Then
                ' SMU checks apply only when SMU or SIMS data is uploaded. The unit must be
                ' present, while a zero reading is accepted.
                If MeterUnit = "" Then
                    'blank not allowed
                    objOptions.ErrorLog.WriteValidateMessage(My.Resources.RES_SMU_BLANK, My.Resources.RES_SMU, MeterValue)
                    bValidationSuccess = False
                End If
                ' MeterValue is the integer as text, so the limit counts digits plus any minus
                ' sign: a reading of 123456 is six characters.
                If MeterValue.Length > DBS_SMU_LENGTH Then
                    objOptions.ErrorLog.WriteValidateMessage(My.Resources.RES_SMU_SIZE_INVALID + Space(1) + My.Resources.RES_SMU_SIZE, My.Resources.modConstants_HC_SMU, MeterValue)
                    bValidationSuccess = False
                End If
            End If

            'Boundary validations
            'atleast one sgment should be present
            If m_colSegs.Count = 0 Then
                ' m_colSegs.Count includes operation entries, but OpenFile only adds operations
                ' after their segment, so zero here means no segment was loaded.
                bValidationSuccess = False
                objOptions.ErrorLog.WriteValidateMessage(My.Resources.RES_SR_INVALID_NO_SEG, String.Empty, String.Empty)
            End If

            ' Operation entries are checked too; they carry their parent's Number, so a bad
            ' segment number is reported once for the segment and again for each of its
            ' operations.
            For Each XMLSegment In m_colSegs
                'segment nubmer is always numeric or blank and has 1 or 2 letter
                If XMLSegment.Number.Length > DBS_SEGMENT_LENGTH Then
                    bValidationSuccess = False
                    objOptions.ErrorLog.WriteValidateMessage(String.Format(My.Resources.RES_SEG_LENGTH_INVALID, XMLSegment.Number), My.Resources.RES_SEGMENT, XMLSegment.Number)
                End If

                'make sure there is always an segment number
                If XMLSegment.Number.Length = 0 Then
                    bValidationSuccess = False
                    objOptions.ErrorLog.WriteValidateMessage(My.Resources.RES_SEG_NO_SEG_NUMBER_FOUND, My.Resources.RES_SEGMENT, XMLSegment.Number)
                End If


                ' Each entry's own Validate runs even after earlier failures, so all problems are
                ' logged.
                If XMLSegment.Validate(objOptions) = False Then bValidationSuccess = False
            Next

            ' Any single failure collected above ends here with the review warning and IsValid
            ' still False.
            If bValidationSuccess = False Then
                objOptions.ErrorLog.WriteWarningMessage(My.Resources.RES_SR_REVIEW)
                Return False
            Else
                objOptions.ErrorLog.WriteInformationMessage(My.Resources.RES_VALIDATION_SUCCESS)
                m_IsValid = True
                Return True
            End If

        Catch ex As Exception
            ' An unexpected exception, wherever it comes from, is reported both as a format
            ' problem and with its message and stack trace.
            objOptions.ErrorLog.WriteWarningMessage(My.Resources.RES_VALIDATION_ERROR + ": " + Environment.NewLine + My.Resources.RES_SR_CHECK_FORMAT)
            objOptions.ErrorLog.WriteErrorMessage(ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.StackTrace)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Pre-check for OpenFile that parses the whole file once with read-only access and confirms
    ''' the root element. Returns False with a logged reason for blank names, missing files,
    ''' malformed XML or the wrong root; other exceptions, such as IOException or
    ''' UnauthorizedAccessException, are not caught here and reach OpenFile's handlers.
    ''' </summary>
    Private Function ErrTrapOpenFile(ByRef XMLFileName As String) As Boolean
        If Not m_ErrorLog Is Nothing Then
            ' The assembly's file version goes to the debug log at the start of every open.
            m_ErrorLog.WriteDebugMessage(FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileVersion, "SRUpload Assembly Version")
            m_ErrorLog.WriteInformationMessage(My.Resources.RES_SR_OPENING)
        End If

        Dim doc As XmlDocument = New XmlDocument
        If XMLFileName = "" Then
            If Not m_ErrorLog Is Nothing Then
                m_ErrorLog.WriteValidateMessage("Error on opening service report", "File Name", "Blank")
            End If
            Return False
        End If

        Dim fso As FileSystemObject = New FileSystemObject
        ' Existence is checked before any open so a missing file gets its own message rather than
        ' an exception.
        If Not fso.FileExists(XMLFileName) Then
            If Not m_ErrorLog Is Nothing Then
                m_ErrorLog.WriteValidateMessage("Error on opening Service Report", "Service Report", "Does not exist in the path")
            End If
            Return False
        End If

        Try
            Dim fstrm As IO.FileStream
            fstrm = IO.File.Open(XMLFileName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
            ' As in OpenFile, external DTDs and entities are not fetched.
            doc.XmlResolver = Nothing
            ' Finally closes the stream even when Load throws on bad XML, so the later opens in
            ' OpenFile do not meet this handle.
            Try
                doc.Load(fstrm)
            Finally
                fstrm.Close()
            End Try
            ' Root name comparison is exact and case-sensitive; well-formed XML of any other kind
            ' is rejected here.
            If Not doc.DocumentElement.Name = "STWSERVICEREPORT" Then
                If Not m_ErrorLog Is Nothing Then
                    m_ErrorLog.WriteValidateMessage(My.Resources.RES_SR_NOT_STWSR, "STWSERVICEREPORT", XMLFileName)
                End If
                Return False
            End If
            If Not m_ErrorLog Is Nothing Then
                m_ErrorLog.WriteInformationMessage(My.Resources.RES_SR_OPEN_SUCCESS)
            End If

            Return True

        Catch ex As XmlException
            ' Malformed XML is reported both as not a service report and with the parser's
            ' message.
            If Not m_ErrorLog Is Nothing Then
                m_ErrorLog.WriteValidateMessage(My.Resources.RES_SR_NOT_STWSR, "STWSERVICEREPORT", XMLFileName)
                m_ErrorLog.WriteErrorMessage(ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.StackTrace)
            End If
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Rebuilds the whole file from the embedded template rather than editing the loaded document,
    ''' so anything this class does not set, including the root's version and DBSUPLOADED
    ''' attributes, comes from the template. Overwrites XMLFileName. Logs and returns False on any
    ''' failure, including a template lacking one of the expected paths.
    ''' </summary>
    Public Function SaveFile(ByRef XMLFileName As String) As Boolean
        Try
            Dim newDoc As XmlDocument
            Dim newRoot As XmlElement
            Dim newNode As XmlNode
            Dim newGrandChildNode As XmlNode
            Dim oAssembly As System.Reflection.Assembly
            Dim xmlstrm As Stream
            Dim GrandChildNode As XmlNode
            Dim ChildNode As XmlNode
            Dim XmlRpt As Segment
            Dim XmlSeg As Segment
            Dim bAtleastOnceFound As Boolean

            'Init objects
            oAssembly = System.Reflection.Assembly.GetExecutingAssembly()
            ' The template is read from the assembly's manifest resources under this exact name;
            ' if no resource has that name the stream is Nothing and Load throws.
            xmlstrm = oAssembly.GetManifestResourceStream("SRUpload.ServiceReport.xml")
            newDoc = New XmlDocument()
            newDoc.Load(xmlstrm)
            ' Header values are written trimmed; dates are written as yyyy-MM-dd, so a date never
            ' read from the file appears as 0001-01-01. SMU is written from the integer, so any
            ' trailing text read past by Val is not kept.
            newRoot = newDoc.DocumentElement()

            'HEADER SECTION
            'WorkOrder
            newRoot.SelectSingleNode("REPHEADER/WORKORDER").InnerText = m_WorkOrder
            'ServiceDate
            newRoot.SelectSingleNode("REPHEADER/SERVICEDATE").InnerText = Format(m_ServiceDate, "yyyy-MM-dd")
            'InDate
            newRoot.SelectSingleNode("REPHEADER/INDATE").InnerText = Format(m_InDate, "yyyy-MM-dd")
            'OutDate
            newRoot.SelectSingleNode("REPHEADER/OUTDATE").InnerText = Format(m_OutDate, "yyyy-MM-dd")
            'PromiseDate
            newRoot.SelectSingleNode("REPHEADER/PROMISEDATE").InnerText = Format(m_PromiseDate, "yyyy-MM-dd")
            'EmployeeId
            newRoot.SelectSingleNode("REPHEADER/EMPLOYEEID").InnerText = m_EmployeeID.Trim
            'Customer
            newRoot.SelectSingleNode("REPHEADER/CUSTOMER").InnerText = m_Customer.Trim
            'CustomerEquipment Number
            newRoot.SelectSingleNode("REPHEADER/CUSTEQUIPNUM").InnerText = m_CustomerEqNo.Trim
            'Manufacturer
            newRoot.SelectSingleNode("REPHEADER/MANUFACTURER").InnerText = m_Manufacturer.Trim
            'DealerCode
            newRoot.SelectSingleNode("REPHEADER/DEALERCODE").InnerText = m_DealerCode.Trim
            'Model
            newRoot.SelectSingleNode("REPHEADER/MODEL").InnerText = m_Model.Trim
            'SerialNumber
            newRoot.SelectSingleNode("REPHEADER/SERIALNUMBER").InnerText = m_SerialNo.Trim
            'EquipmentLocation
            newRoot.SelectSingleNode("REPHEADER/EQUIPMENTLOCATION").InnerText = m_EquipmentLoc.Trim
            'Instructions
            newRoot.SelectSingleNode("REPHEADER/INSTRUCTIONS").InnerText = m_Instructions.Trim
            'VIN
            newRoot.SelectSingleNode("REPHEADER/VIN").InnerText = m_VIN.Trim
            'CabType
            newRoot.SelectSingleNode("REPHEADER/CABTYPE").InnerText = m_CabType.Trim
            'VehicleConfig
            newRoot.SelectSingleNode("REPHEADER/VEHICLECONFIG").InnerText = m_VehicleConfig.Trim
            'SMU
            newRoot.SelectSingleNode("REPHEADER/SMU").InnerText = m_SMUVal.ToString.Trim
            'SMUUnit
            newRoot.SelectSingleNode("REPHEADER/SMUUNIT").InnerText = m_SMUUnit.Trim

            'SEGMENT SECTION
            Dim ChildSegsNode As XmlNode
            Dim TempSegNode As XmlNode

            ' The code expects the template's SEGMENTS element to hold a SEGMENT containing
            ' OPERATIONS/OPERATION. That first SEGMENT is detached and kept in ChildNode only as a
            ' prototype to clone, so the saved file contains just the segments in m_colSegs.
            ChildSegsNode = newRoot.SelectSingleNode("SEGMENTS")
            ChildNode = newRoot.SelectSingleNode("SEGMENTS/SEGMENT")
            'remove all the segments'
            ChildSegsNode.RemoveChild(ChildNode)


            'To maintain reports() in the same structure order as in the original xml
            'copy the nodes based on order in segments()
            'Segments() should be always the source of information structure checking
            For Each XmlSeg In m_colSegs
                ' Only segment entries start a SEGMENT element; operation entries are skipped here
                ' and placed by the inner loop.
                If XmlSeg.OperationNumber = String.Empty Then
                    'segment node
                    TempSegNode = ChildNode.Clone
                    XmlSeg.CopySegmentToXML(TempSegNode)
                    ChildSegsNode.AppendChild(TempSegNode)

                    GrandChildNode = TempSegNode.SelectSingleNode("OPERATIONS")
                    ' Same prototype approach one level down: the clone's OPERATION is detached
                    ' and cloned once per matching operation entry.
                    newGrandChildNode = TempSegNode.SelectSingleNode("OPERATIONS/OPERATION")
                    'remove all the operations including operations heading and operation node
                    'Note: since the operations are not directly after the segemnt node repeating 
                    '      operation may be a bit slow
                    GrandChildNode.RemoveChild(newGrandChildNode)
                    'MAy not be fast, the writing starts from segment 0 and tries to get all the operations
                    'corresponding to it. This will be repeated for all the segments
                    bAtleastOnceFound = False
                    ' Scans the whole list for each segment, so cost grows with the square of the
                    ' entry count. Matching is by Number alone: the list 01, 01-op, 02 gives
                    ' SEGMENT 01 holding one OPERATION and SEGMENT 02 with its OPERATIONS element
                    ' removed. Two segments sharing a Number would each receive every operation
                    ' with that Number.
                    For Each XmlRpt In m_colSegs
                        If XmlRpt.Number = XmlSeg.Number And Not XmlRpt.OperationNumber = String.Empty Then
                            bAtleastOnceFound = True
                            newNode = newGrandChildNode.Clone
                            XmlRpt.CopyOperationToXML(newNode)
                            GrandChildNode.AppendChild(newNode)
                        End If
                    Next
                    'remove the operations header if there are no corresponding primary operation found
                    If bAtleastOnceFound = False Then TempSegNode.RemoveChild(GrandChildNode)

                End If
            Next

            'Save the file
            newDoc.Save(XMLFileName)
            ' The document has been saved straight to the given path, replacing any existing file.
            Return True
        Catch ex As Exception
            If Not m_ErrorLog Is Nothing Then
                m_ErrorLog.WriteErrorMessage(ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.StackTrace)
            End If
            Return False
        End Try
    End Function

#Region "PROPERTIES"
    Public Property WorkOrderNumber() As String
        Get
            WorkOrderNumber = m_WorkOrder
        End Get
        Set(ByVal Value As String)
            m_WorkOrder = Value
        End Set
    End Property
    Public Property ServiceDate() As Date
        Get
            ServiceDate = m_ServiceDate
        End Get
        Set(ByVal Value As Date)
            m_ServiceDate = Value
        End Set
    End Property
    Public Property EmployeeId() As String
        Get
            EmployeeId = m_EmployeeID
        End Get
        Set(ByVal Value As String)
            m_EmployeeID = Value
        End Set
    End Property

    Public Property MeterValue() As String
        Get
            ' Text form of m_SMUVal through implicit conversion, so 1500 reads back as the string
            ' 1500 with no grouping.
            MeterValue = m_SMUVal
        End Get
        Set(ByVal Value As String)
            ' CInt throws on non-numeric text and rounds decimals with halves to even, so 2.5
            ' becomes 2. MeterHours and MeterMiles are not updated from this value.
            m_SMUVal = CInt(Value)
        End Set
    End Property

    ''' <summary>
    ''' Filled from the SMU reading by OpenFile for HOURS units and independent of MeterValue
    ''' afterwards; MeterMiles below works the same way for MILES and KILOMETERS.
    ''' </summary>
    Public Property MeterHours() As String
        Get
            MeterHours = CStr(m_ProdHours)
        End Get
        Set(ByVal Value As String)
            m_ProdHours = CInt(Value)
        End Set
    End Property

    Public Property MeterMiles() As String
        Get
            MeterMiles = CStr(m_ProdMiles)
        End Get
        Set(ByVal Value As String)
            m_ProdMiles = CInt(Value)
        End Set
    End Property

    ''' <summary>
    ''' MeterUnit, MeterUnitDesc and SMUUnit all read and write the same m_SMUUnit.
    ''' </summary>
    Public Property MeterUnit() As String
        Get
            MeterUnit = m_SMUUnit
        End Get
        Set(ByVal Value As String)
            m_SMUUnit = Value
        End Set
    End Property

    Public Property MeterUnitDesc() As String
        Get
            ' Converts through SMUVals in either direction: a stored code H reads as Hours, while
            ' the full word HOURS that OpenFile stores reads as H.
            MeterUnitDesc = SMUVals(m_SMUUnit)
        End Get
        Set(ByVal Value As String)
            ' The setter stores the value unconverted.
            m_SMUUnit = Value
        End Set
    End Property

    ''' <summary>
    ''' Exposes the live list; changes made through it are what Validate checks and SaveFile writes,
    ''' and SaveFile regroups operations by Number regardless of their position.
    ''' </summary>
    Public Property Segments() As Segments
        Get
            Segments = m_colSegs
        End Get
        Set(ByVal Value As Segments)
            m_colSegs = Value
        End Set
    End Property

    ''' <summary>
    ''' Set by OpenFile before its checks, so it refers to the last named file even when the rest of
    ''' the open fails.
    ''' </summary>
    Public Property getFile() As Scripting.File
        Get
            getFile = m_File
        End Get
        Set(ByVal Value As Scripting.File)
            m_File = Value
        End Set
    End Property
    Public ReadOnly Property IsOpen() As Boolean
        Get
            IsOpen = m_IsOpen
        End Get
    End Property
    Public ReadOnly Property IsValid() As Boolean
        Get
            IsValid = m_IsValid
        End Get
    End Property
    Public Property Customer() As String
        Get
            Customer = m_Customer
        End Get
        Set(ByVal Value As String)
            m_Customer = Value
        End Set
    End Property
    Public Property DealerCode() As String
        Get
            DealerCode = m_DealerCode
        End Get
        Set(ByVal Value As String)
            m_DealerCode = Value
        End Set
    End Property
    Public Property Manufacturer() As String
        Get
            Manufacturer = m_Manufacturer
        End Get
        Set(ByVal Value As String)
            m_Manufacturer = Value
        End Set
    End Property
    Public Property Model() As String
        Get
            Model = m_Model
        End Get
        Set(ByVal Value As String)
            m_Model = Value
        End Set
    End Property
    Public Property CustomerEqNo() As String
        Get
            CustomerEqNo = m_CustomerEqNo
        End Get
        Set(ByVal Value As String)
            m_CustomerEqNo = Value
        End Set
    End Property
    Public Property SerialNo() As String
        Get
            SerialNo = m_SerialNo
        End Get
        Set(ByVal Value As String)
            m_SerialNo = Value
        End Set
    End Property
    Public Property EquipmentLocation() As String
        Get
            EquipmentLocation = m_EquipmentLoc
        End Get
        Set(ByVal Value As String)
            m_EquipmentLoc = Value
        End Set
    End Property
    Public Property InDate() As Date
        Get
            InDate = m_InDate
        End Get
        Set(ByVal Value As Date)
            m_InDate = Value
        End Set
    End Property
    Public Property PromiseDate() As Date
        Get
            PromiseDate = m_PromiseDate
        End Get
        Set(ByVal Value As Date)
            m_PromiseDate = Value
        End Set
    End Property
    Public Property OutDate() As Date
        Get
            OutDate = m_OutDate
        End Get
        Set(ByVal Value As Date)
            m_OutDate = Value
        End Set
    End Property
    Public Property Instructions() As String
        Get
            Instructions = m_Instructions
        End Get
        Set(ByVal Value As String)
            m_Instructions = Value
        End Set
    End Property
    Public Property VIN() As String
        Get
            VIN = m_VIN
        End Get
        Set(ByVal Value As String)
            m_VIN = Value
        End Set
    End Property
    Public Property CabType() As String
        Get
            CabType = m_CabType
        End Get
        Set(ByVal Value As String)
            m_CabType = Value
        End Set
    End Property
    Public Property VehicleConfig() As String
        Get
            VehicleConfig = m_VehicleConfig
        End Get
        Set(ByVal Value As String)
            m_VehicleConfig = Value
        End Set
    End Property
    Public Property SMUUnit() As String
        Get
            SMUUnit = m_SMUUnit
        End Get
        Set(ByVal Value As String)
            m_SMUUnit = Value
        End Set
    End Property
    Public Property IsJobCompleted() As String
        Get
            IsJobCompleted = m_IsJobCompleted
        End Get
        Set(ByVal Value As String)
            m_IsJobCompleted = Value
        End Set
    End Property
    Public Property IsThereAdditionalService() As String
        Get
            IsThereAdditionalService = m_IsThereAdditionalService
        End Get
        Set(ByVal Value As String)
            m_IsThereAdditionalService = Value
        End Set
    End Property
    Public ReadOnly Property IsFileLocked() As Boolean
        Get
            IsFileLocked = m_IsFileLocked
        End Get
    End Property
#End Region

#Region "PRIVATE FUNCTIONS"
    ''' <summary>
    ''' Counts only segment entries in m_colSegs, skipping operation entries.
    ''' </summary>
    Private Function SegmentEntryCount() As Integer
        Dim nCount As Integer = 0
        Dim objEntry As Segment
        For Each objEntry In m_colSegs
            ' For the list 01, 01-op, 01-op, 02 this returns 2.
            If objEntry.OperationNumber = String.Empty Then nCount += 1
        Next
        Return nCount
    End Function
    ''' <summary>
    ''' Translates between one-letter unit codes and unit words, ignoring case on input. A single
    ''' character maps h, m, k to Hours, Miles, Kilometers; longer text maps hours, miles,
    ''' kilometers to H, M, K; anything else comes back unchanged, and an empty string gives an
    ''' empty string. For example KILOMETERS gives K and k gives Kilometers.
    ''' </summary>
    Public Function SMUVals(ByRef strVal As String) As String
        SMUVals = ""
        If strVal.Length = 1 Then
            Select Case strVal.ToLower
                Case "h"
                    SMUVals = "Hours"
                Case "m"
                    SMUVals = "Miles"
                Case "k"
                    SMUVals = "Kilometers"
                Case Else
                    SMUVals = strVal
            End Select
        ElseIf strVal.Length > 1 Then
            Select Case strVal.ToLower
                Case "hours"
                    SMUVals = "H"
                Case "miles"
                    SMUVals = "M"
                Case "kilometers"
                    SMUVals = "K"
                Case Else
                    SMUVals = strVal
            End Select
        End If

    End Function
#End Region
End Class
