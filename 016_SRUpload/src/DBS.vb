' Uploads a parsed service report into a work-order database over ODBC, and can also download a
' work order into a service report. Upload checks the report, opens or reuses the connection,
' starts a transaction held in m_Trans, and checks the work order, employee, segments and
' operations. It then runs each enabled section in a fixed order: SIMS, labor, notes, SMU, misc
' and mileage. Last it refreshes the note and misc counters and looks up the dealer code. Every
' command builder in the SQL region attaches m_Trans, so all reads and writes of one upload share
' that transaction. The header read must come first, because it fills the store number, customer,
' purchase order and equipment fields that the later sections use.
Option Strict Off
Option Explicit On

Imports System.Data.Odbc
Imports SRUpload.modConstants
Imports SRUpload.modParseText

''' <summary>
''' Holds one ODBC connection and one transaction for as long as the instance lives. UploadOptions
''' must be supplied through setOptions or the second constructor before any other member runs,
''' because every method logs through m_UploadOptions.ErrorLog and reads its DSN and section
''' switches from it. The parameterless constructor leaves that field unset.
''' </summary>
Friend Class DBS
    '------------------------------------------------------------------------------------------------------------------------------------------
    'Constants
    '------------------------------------------------------------------------------------------------------------------------------------------
    Const SINGLE_SPACE As String = " "
    ''' <summary>
    ''' A two-space value, written as the segment or operation key when a row belongs to no segment
    ''' or no operation. It keys work-order-level notes and segment rows that have no operation
    ''' number, and header queries match on it.
    ''' </summary>
    Const DOUBLE_SPACE As String = "  "

    '------------------------------------------------------------------------------------------------------------------------------------------
    'Public connection object
    '------------------------------------------------------------------------------------------------------------------------------------------
    Public m_cn As OdbcConnection

    '------------------------------------------------------------------------------------------------------------------------------------------
    'Primary Private Instantiating of the UploadOptions Class
    '------------------------------------------------------------------------------------------------------------------------------------------
    Private m_UploadOptions As UploadOptions

    '------------------------------------------------------------------------------------------------------------------------------------------
    'Update the Options values
    '------------------------------------------------------------------------------------------------------------------------------------------
    Public Sub setOptions(ByRef UploadOption As UploadOptions)
        ' The field keeps a reference to the caller's object. Later changes the caller makes to
        ' the options are seen here without another call.
        m_UploadOptions = UploadOption
    End Sub

    '------------------------------------------------------------------------------------------------------------------------------------------
    'Stategic fields that are used often.
    '------------------------------------------------------------------------------------------------------------------------------------------
    Private m_StoreNum As String
    ''' <summary>
    ''' Empty until Upload or Download reads the work-order header. After that it holds the header's
    ''' STNO left-padded with "0" to DBS_STNO_LENGTH. Labor, misc and mileage rows use it as the
    ''' branch or store, and FindDealerCode looks the dealer up by it.
    ''' </summary>
    Public ReadOnly Property StoreNumber() As String
        Get
            StoreNumber = m_StoreNum
        End Get
    End Property

    Private m_DealerCode As String
    ''' <summary>
    ''' Set by FindDealerCode, which Upload calls after a successful run and Download calls after a
    ''' successful read. It is cleared to empty at the start of each lookup, so a failed lookup
    ''' leaves it empty.
    ''' </summary>
    Public ReadOnly Property DealerCode() As String
        Get
            DealerCode = m_DealerCode
        End Get
    End Property

    Private m_NotesCount As Integer
    ''' <summary>
    ''' A running total of note lines that UploadNotes wrote. Only the constructors zero it. Upload
    ''' does not reset it, so an instance reused for several reports keeps adding to the same total.
    ''' </summary>
    Public ReadOnly Property NotesCount() As Integer
        Get
            NotesCount = m_NotesCount
        End Get
    End Property

    ''' <summary>
    ''' These four fields and m_ManufacturerCode are filled by Upload from the work-order header
    ''' row. The customer class is the fallback in GetStoreDetails, the customer and purchase order
    ''' numbers go into every misc and mileage row, and the serial and manufacturer code key the
    ''' equipment lookups in uploadSMU. Download does not set them. A null header column leaves
    ''' whatever an earlier Upload on this instance stored.
    ''' </summary>
    Private m_MiscCustomerClass As String
    Private m_CustomerNo As String
    Private m_PurchaseOrderNo As String
    Private m_ManufacturerSerialNumber As String
    Private m_ManufacturerCode As String

    '------------------------------------------------------------------------------------------------------------------------------------------
    'Class Constructors
    '------------------------------------------------------------------------------------------------------------------------------------------
    Public Sub New()
        ' The cancel flag, store number, dealer code and note total start cleared. m_UploadOptions
        ' stays unset until setOptions is called.
        MyBase.New()
        m_IsCancelled = False
        m_StoreNum = String.Empty
        m_DealerCode = String.Empty
        m_NotesCount = 0
    End Sub

    ''' <summary>
    ''' Same starting state as the parameterless constructor, plus the options reference, so the
    ''' instance can be used at once.
    ''' </summary>
    Public Sub New(ByRef UploadOption As UploadOptions)
        MyBase.New()

        m_IsCancelled = False
        m_UploadOptions = UploadOption
        m_StoreNum = String.Empty
        m_DealerCode = String.Empty
        m_NotesCount = 0
    End Sub


    '------------------------------------------------------------------------------------------------------------------------------------------
    'Event to raise when a DBS Event Occures.
    '------------------------------------------------------------------------------------------------------------------------------------------
    Public Event DBSUploadEvent(ByVal sender As Object, ByVal e As DBSUploadEventArgs)

    '------------------------------------------------------------------------------------------------------------------------------------------
    'Employee structure used for data return.
    '------------------------------------------------------------------------------------------------------------------------------------------
    Private Structure DBSEmployee
        Dim EmpID As String
        Dim Badge As String
        Dim Branch As String
        Dim APG As String
        Dim EmpName As String
    End Structure

    '------------------------------------------------------------------------------------------------------------------------------------------
    'Connect to the Database
    '------------------------------------------------------------------------------------------------------------------------------------------
    Private Function ConnectToDBS() As Boolean
        ' Returns True when an open connection is ready on m_cn, and False after logging when none
        ' can be opened. No exception leaves this method.
        Dim ConnString As String
        Try
            'Create the connection object as a networked connection.
            m_UploadOptions.ErrorLog.WriteDebugMessage("Checking Connection", System.Reflection.MethodBase.GetCurrentMethod.Name)
            ' An existing connection that is still open is reused as it is. This keeps the
            ' transaction begun on it usable across calls. A connection that exists but is not
            ' open is replaced by a new object further down.
            If IsNothing(m_cn) = False Then
                If m_cn.State = ConnectionState.Open Then
                    m_UploadOptions.ErrorLog.WriteDebugMessage("Connection Open", System.Reflection.MethodBase.GetCurrentMethod.Name)
                    Return True
                End If
            End If

            ' A blank DSN ends the attempt before any connection object is built. Callers such as
            ' Upload and Download check the DSN themselves first, so this is a second guard.
            If m_UploadOptions.DSN = "" Then
                m_UploadOptions.ErrorLog.WriteDebugMessage("Blank Connection String", System.Reflection.MethodBase.GetCurrentMethod.Name)
                Return False
            End If
            ' The ODBC string is assembled from the DSN, UserName and Password exactly as the
            ' options hold them. A value containing ";" would therefore split into extra keywords.
            ConnString = "DSN=" & m_UploadOptions.DSN & ";UID=" & m_UploadOptions.UserName & ";PWD=" & m_UploadOptions.Password

            m_cn = New OdbcConnection(ConnString)
            m_cn.Open()

            m_UploadOptions.ErrorLog.WriteDebugMessage("Connection to DBS is successful", System.Reflection.MethodBase.GetCurrentMethod.Name)
            Return True
        Catch ex As Exception
            m_UploadOptions.ErrorLog.WriteDebugMessage("Error on Upload", System.Reflection.MethodBase.GetCurrentMethod.Name)
            ' The general connect failure and the credentials hint are logged first on every
            ' failure. The specific guidance below is added only for two known error numbers.
            m_UploadOptions.ErrorLog.WriteErrorMessage(My.Resources.RES_DBS_CONNECT_ERROR & Space(1) & _
                My.Resources.RES_CHECK_USER_PASSWD, System.Reflection.MethodBase.GetCurrentMethod.Name, String.Empty)

            ' In a Visual Basic Catch block the Err object carries the caught exception's number.
            ' Each of these two numbers adds its own first message, then the same settings and
            ' cancelled messages. Any other number gets only the general messages and the
            ' exception text.
            If Err.Number = -2147467259 Then
                m_UploadOptions.ErrorLog.WriteInformationMessage(My.Resources.RES_DBS_INVALID_DATABASE)
                m_UploadOptions.ErrorLog.WriteInformationMessage(My.Resources.RES_DBS_CHECK_SETTINGS)
                m_UploadOptions.ErrorLog.WriteInformationMessage(My.Resources.RES_APP_CANCELLED_UPLOAD)
            ElseIf Err.Number = -2147217865 Then
                m_UploadOptions.ErrorLog.WriteInformationMessage(My.Resources.RES_DBS_INVALID_LIBRARY)
                m_UploadOptions.ErrorLog.WriteInformationMessage(My.Resources.RES_DBS_CHECK_SETTINGS)
                m_UploadOptions.ErrorLog.WriteInformationMessage(My.Resources.RES_APP_CANCELLED_UPLOAD)
            End If
            m_UploadOptions.ErrorLog.WriteErrorMessage(ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.StackTrace)
            Return False
        End Try

    End Function

    '------------------------------------------------------------------------------------------------------------------------------------------
    'Begin Transaction
    '------------------------------------------------------------------------------------------------------------------------------------------
    Friend Function BeginTransaction() As Boolean
        ' Starts a transaction on m_cn only when there is none yet, or when the one held has
        ' ended. Otherwise it keeps the current one and returns True. The connection must already
        ' be open: on a closed one BeginTransaction throws, and the method logs and returns False.
        Try
            m_UploadOptions.ErrorLog.WriteDebugMessage("Beginning Transaction", System.Reflection.MethodBase.GetCurrentMethod.Name)
            If IsNothing(m_cn) Then
                m_UploadOptions.ErrorLog.WriteDebugMessage("Connection Object not set", System.Reflection.MethodBase.GetCurrentMethod.Name)
                Return False
            End If

            ' m_Trans is never cleared after a commit or rollback. The next branch tells a
            ' finished transaction apart from a live one.
            If IsNothing(m_Trans) Then
                m_UploadOptions.ErrorLog.WriteDebugMessage("Transaction Object not set", System.Reflection.MethodBase.GetCurrentMethod.Name)
                m_Trans = m_cn.BeginTransaction
                m_UploadOptions.ErrorLog.WriteDebugMessage("Connection Created, State is Open", System.Reflection.MethodBase.GetCurrentMethod.Name)
                Return True
            Else
                ' A committed or rolled-back OdbcTransaction reports Nothing for Connection, so
                ' this branch replaces a finished transaction with a new one. A live transaction
                ' falls through to the final Return True and is kept.
                If IsNothing(m_Trans.Connection) Then
                    m_UploadOptions.ErrorLog.WriteDebugMessage("Transaction Connection Object Closed", System.Reflection.MethodBase.GetCurrentMethod.Name)
                    m_Trans = m_cn.BeginTransaction
                    m_UploadOptions.ErrorLog.WriteDebugMessage("Connection Created, State is Open", System.Reflection.MethodBase.GetCurrentMethod.Name)
                    Return True
                End If
            End If
        Catch ex As Exception
            m_UploadOptions.ErrorLog.WriteInformationMessage(My.Resources.RES_DBS_UNEXPECTED_ERROR)
            m_UploadOptions.ErrorLog.WriteErrorMessage(ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.StackTrace)
            Return False
        End Try

        Return True
    End Function

    '------------------------------------------------------------------------------------------------------------------------------------------
    'Commit Transaction
    '------------------------------------------------------------------------------------------------------------------------------------------
    Friend Function Commit() As Boolean
        ' Commits the transaction Upload began and returns True. It returns False when there is no
        ' connection or no transaction object, or when the commit throws.
        Try
            m_UploadOptions.ErrorLog.WriteDebugMessage("Beginning Commit", System.Reflection.MethodBase.GetCurrentMethod.Name)
            If IsNothing(m_cn) Then
                m_UploadOptions.ErrorLog.WriteDebugMessage("Connection Object not set", System.Reflection.MethodBase.GetCurrentMethod.Name)
                Return False
            End If

            If IsNothing(m_Trans) Then
                m_UploadOptions.ErrorLog.WriteDebugMessage("Transaction Object not set", System.Reflection.MethodBase.GetCurrentMethod.Name)
                Return False
            Else
                ' After a commit or rollback the transaction's Connection is Nothing, so reading
                ' State throws. A second Commit on the same transaction therefore ends in the
                ' Catch and returns False.
                If m_Trans.Connection.State = ConnectionState.Open Then
                    m_Trans.Commit()
                    m_UploadOptions.ErrorLog.WriteDebugMessage("Commit completed Successfully", System.Reflection.MethodBase.GetCurrentMethod.Name)
                    Return True
                End If
            End If
        Catch ex As Exception
            m_UploadOptions.ErrorLog.WriteInformationMessage(My.Resources.RES_DBS_UNEXPECTED_ERROR)
            m_UploadOptions.ErrorLog.WriteErrorMessage(ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.StackTrace)
            Return False
        End Try

        Return True
    End Function

    '------------------------------------------------------------------------------------------------------------------------------------------
    'Rollback Transaction
    '------------------------------------------------------------------------------------------------------------------------------------------
    Friend Function Rollback() As Boolean
        ' Undoes everything written since BeginTransaction. It returns True only when an open,
        ' live transaction was rolled back.
        Try
            m_UploadOptions.ErrorLog.WriteDebugMessage("Beginning Rollback", System.Reflection.MethodBase.GetCurrentMethod.Name)
            If IsNothing(m_cn) Then
                m_UploadOptions.ErrorLog.WriteDebugMessage("Connection Object not set", System.Reflection.MethodBase.GetCurrentMethod.Name)
                Return False
            End If

            If IsNothing(m_Trans) Then
                m_UploadOptions.ErrorLog.WriteDebugMessage("Transaction Object not set", System.Reflection.MethodBase.GetCurrentMethod.Name)
                Return False
            Else
                ' A transaction that was already committed or rolled back has no Connection, so it
                ' is reported as unset and nothing is attempted.
                If IsNothing(m_Trans.Connection) Then
                    m_UploadOptions.ErrorLog.WriteDebugMessage("Transaction Object not set", System.Reflection.MethodBase.GetCurrentMethod.Name)
                    Return False
                Else
                    ' When the connection is not open, nothing is rolled back. Execution then
                    ' reaches End Function with no Return, and the function yields its default,
                    ' False.
                    If m_Trans.Connection.State = ConnectionState.Open Then
                        m_Trans.Rollback()
                        m_UploadOptions.ErrorLog.WriteDebugMessage("Rollback Completed Successfully", System.Reflection.MethodBase.GetCurrentMethod.Name)
                        Return True
                    End If
                End If
            End If
        Catch ex As Exception
            m_UploadOptions.ErrorLog.WriteInformationMessage(My.Resources.RES_DBS_UNEXPECTED_ERROR)
            m_UploadOptions.ErrorLog.WriteErrorMessage(ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.StackTrace)
            Return False
        End Try

    End Function

    '------------------------------------------------------------------------------------------------------------------------------------------
    'Call the Database to validate the Employee Record
    '------------------------------------------------------------------------------------------------------------------------------------------
    Private Function getEmployee(ByRef emp As DBSEmployee, ByRef EmpID As String) As Boolean

        ' Looks up one employee by EmpID and writes the fields into the caller's structure through
        ' ByRef. It returns True when a row exists. With no row, or with a connection that is not
        ' open, it returns False; the closed case comes from the default return value.
        Try
            ' Only the first row is read. Columns that are DBNull leave the matching field of emp
            ' as it was before the call.
            If m_cn.State = ConnectionState.Open Then
                m_UploadOptions.ErrorLog.WriteDebugMessage("Creating Employee Data Adapter", System.Reflection.MethodBase.GetCurrentMethod.Name)
                Dim EmpCommand As OdbcCommand = CreateEmployeeSelectCommand()
                EmpCommand.Parameters("@EMPID").Value = EmpID

                Dim oDataReader As OdbcDataReader = EmpCommand.ExecuteReader

                'if nothing is returned, we fail
                If oDataReader.HasRows = False Then
                    If oDataReader.IsClosed = False Then
                        oDataReader.Close()
                    End If
                    m_UploadOptions.ErrorLog.WriteDebugMessage("Employee Count is 0", System.Reflection.MethodBase.GetCurrentMethod.Name)
                    Return False
                Else
                    'Otherwise grab the fields.
                    emp.EmpID = EmpID
                    If oDataReader.Read Then
                        If Not IsDBNull(oDataReader("EMPNM")) Then
                            emp.EmpName = oDataReader("EMPNM").ToString.Trim
                        End If

                        If Not IsDBNull(oDataReader("EMPBRN")) Then
                            ' The branch is left-padded with "0" to two characters, so a stored
                            ' "5" becomes "05". UploadLabor compares this value directly with
                            ' m_StoreNum, so both must use the same padding for a match.
                            emp.Branch = oDataReader("EMPBRN").ToString.Trim.PadLeft(2, "0")
                        End If

                        If Not IsDBNull(oDataReader("EMPBAD")) Then
                            emp.Badge = oDataReader("EMPBAD").ToString.Trim
                        End If

                        If Not IsDBNull(oDataReader("EMPAGP")) Then
                            emp.APG = oDataReader("EMPAGP").ToString.Trim
                        End If
                    End If

                    If oDataReader.IsClosed = False Then
                        oDataReader.Close()
                    End If
                    m_UploadOptions.ErrorLog.WriteDebugMessage("Employee Created", System.Reflection.MethodBase.GetCurrentMethod.Name)
                    Return True

                End If

            End If

        Catch ex As Exception
            m_UploadOptions.ErrorLog.WriteErrorMessage(ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.StackTrace)
            Return False
        End Try

    End Function

    '------------------------------------------------------------------------------------------------------------------------------------------
    'Call the Database to return a Labor Approval
    '------------------------------------------------------------------------------------------------------------------------------------------
    Private Function validateLaborApproval(ByRef retVal As String) As Boolean
        ' Reads the store's labor approval flag into retVal for the store in m_StoreNum. It
        ' returns True when the store row exists and False when it is missing or an error occurs.
        ' A DBNull flag leaves retVal unchanged; UploadLabor passes an empty string, so a null
        ' flag reads as "not set" there.
        Try

            If Not m_cn.State = ConnectionState.Open Then
                Return False
            End If

            m_UploadOptions.ErrorLog.WriteDebugMessage("Creating Store Data Adapter", System.Reflection.MethodBase.GetCurrentMethod.Name)
            ' m_StoreNum must already come from the work-order header. Upload does that before any
            ' section runs, so this check depends on that order.
            Dim Command As OdbcCommand = CreateStoreSelectCommand()
            Command.Parameters("@STNO").Value = m_StoreNum

            Dim Reader As OdbcDataReader = Command.ExecuteReader

            'nothing returned, we fail
            If Reader.HasRows = False Then
                Reader.Close()
                m_UploadOptions.ErrorLog.WriteDebugMessage(My.Resources.RES_STORE_NOT_FOUND, System.Reflection.MethodBase.GetCurrentMethod.Name)
                Return False
            End If

            If Reader.Read Then
                If Not IsDBNull(Reader("LBRAPV")) Then
                    retVal = Reader("LBRAPV").ToString.Trim
                End If

                Reader.Close()
            End If

            Return True
        Catch ex As Exception
            m_UploadOptions.ErrorLog.WriteErrorMessage(ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.StackTrace)
            Return False
        End Try

    End Function

    '------------------------------------------------------------------------------------------------------------------------------------------
    'Call the Database to validate the Work Order Segment
    '------------------------------------------------------------------------------------------------------------------------------------------
    Private Function validateSegment(ByRef wo As String, ByRef seg As String) As Boolean
        ' Returns True when the work order has the given segment. The count query uses GROUP BY
        ' with HAVING, so an unknown segment returns no row at all, not a zero.
        Dim SegmentCount As Integer
        Dim SegmentCommand As OdbcCommand
        Dim SegmentObjectCount As Object

        Try
            m_UploadOptions.ErrorLog.WriteDebugMessage(String.Format(My.Resources.RES_SEG_CHECKING, seg), System.Reflection.MethodBase.GetCurrentMethod.Name)

            SegmentCommand = CreateSegmentCountCommand()
            With SegmentCommand.Parameters("@WONO")
                .Value = wo
            End With

            With SegmentCommand.Parameters("@WOSGNO")
                .Value = seg
            End With
            ' With no matching group, ExecuteScalar returns Nothing, and Convert.ToInt32(Nothing)
            ' yields 0. Both that case and DBNull therefore end as a count of 0 and a False
            ' result.
            SegmentObjectCount = SegmentCommand.ExecuteScalar()
            If IsDBNull(SegmentObjectCount) Then
                SegmentCount = 0
            Else
                SegmentCount = Convert.ToInt32(SegmentObjectCount)
            End If

            'Was there even 1 returned record?
            If SegmentCount <= 0 Then
                m_UploadOptions.ErrorLog.WriteDebugMessage(String.Format(My.Resources.RES_SEG_NOT_FOUND, seg), System.Reflection.MethodBase.GetCurrentMethod.Name)
                Return False
            End If
            Return True
        Catch ex As Exception
            m_UploadOptions.ErrorLog.WriteErrorMessage(ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.StackTrace)
            Return False
        End Try
    End Function

    '------------------------------------------------------------------------------------------------------------------------------------------
    'Call the Database to validate the Work Order Operation Exists
    '------------------------------------------------------------------------------------------------------------------------------------------
    Private Function validateOperation(ByRef WorkOrder As String, ByRef SegmentNo As String, ByRef OperationNo As String) As Boolean
        ' Same pattern as validateSegment, keyed on work order, segment and operation. A missing
        ' operation gives no row, then Nothing, then a count of 0, then False.
        Dim OpCount As Integer
        Try
            m_UploadOptions.ErrorLog.WriteDebugMessage(String.Format(My.Resources.RES_OP_CHECKING, OperationNo), System.Reflection.MethodBase.GetCurrentMethod.Name)

            Dim OpCommand As OdbcCommand = CreateOperationCountCommand()
            With OpCommand.Parameters("@WONO")
                .Value = WorkOrder
            End With

            With OpCommand.Parameters("@WOSGNO")
                .Value = SegmentNo
            End With

            With OpCommand.Parameters("@WOOPNO")
                .Value = OperationNo
            End With

            Dim OpObjectCount As Object = OpCommand.ExecuteScalar()
            If IsDBNull(OpObjectCount) Then
                OpCount = 0
            Else
                OpCount = Convert.ToInt32(OpObjectCount)
            End If

            'Was there even 1 returned record?
            If OpCount <= 0 Then
                ' The log line names the segment as well as the operation. Operation numbers
                ' repeat across segments, so the segment is needed to find the entry.
                m_UploadOptions.ErrorLog.WriteDebugMessage(My.Resources.RES_SEGMENT & ": " & SegmentNo & _
                    Space(1) & String.Format(My.Resources.RES_OP_NOT_FOUND, OperationNo), System.Reflection.MethodBase.GetCurrentMethod.Name)
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            m_UploadOptions.ErrorLog.WriteErrorMessage(ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.StackTrace)
            Return False
        End Try

    End Function

    '------------------------------------------------------------------------------------------------------------------------------------------
    'Call the Database to Validate the Labor Code
    '------------------------------------------------------------------------------------------------------------------------------------------
    Private Function validateLaborCode(ByRef code As String) As Boolean
        ' Checks that a labor code exists by asking for it with SELECT DISTINCT; having any row
        ' means valid. When the connection is not open, nothing runs and the function returns its
        ' default, False.
        m_UploadOptions.ErrorLog.WriteDebugMessage(My.Resources.RES_LBR_VALIDATING_CODE & ": " & code, System.Reflection.MethodBase.GetCurrentMethod.Name)

        Try
            If m_cn.State = ConnectionState.Open Then

                Dim oCode As OdbcCommand = CreateLaborCodeSelectCommand()

                oCode.Parameters("@CGCD").Value = code

                Dim oReader As OdbcDataReader = oCode.ExecuteReader

                If oReader.HasRows = False Then
                    If oReader.IsClosed = False Then
                        oReader.Close()
                    End If

                    m_UploadOptions.ErrorLog.WriteDebugMessage(String.Format(My.Resources.RES_LBR_DONOT_EXIST, code), System.Reflection.MethodBase.GetCurrentMethod.Name)
                    Return False
                Else
                    If oReader.IsClosed = False Then
                        oReader.Close()
                    End If

                    Return True
                End If

            End If

        Catch ex As Exception
            m_UploadOptions.ErrorLog.WriteErrorMessage(ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.StackTrace)
            Return False
        End Try

    End Function


    '------------------------------------------------------------------------------------------------------------------------------------------
    'Validate Charge Code
    '------------------------------------------------------------------------------------------------------------------------------------------
    Private Function ValidateChargeCode(ByRef ChargeCode As String) As Boolean
        ' The first of two charge-code checks for misc and mileage records. It confirms only that
        ' the code appears somewhere in the charge table, whatever the cost center, store or
        ' customer class.
        m_UploadOptions.ErrorLog.WriteDebugMessage(My.Resources.RES_CRG_VALIDATING & ": " & ChargeCode, System.Reflection.MethodBase.GetCurrentMethod.Name)

        Dim ChargeCodeCount As Integer
        Try

            Dim oCode As OdbcCommand = CreateChargeCodeCountCommand()

            oCode.Parameters("@CGCD").Value = ChargeCode

            Dim oChargeCodeObject As Object = oCode.ExecuteScalar()

            If IsDBNull(oChargeCodeObject) Then
                ChargeCodeCount = 0
            Else
                ChargeCodeCount = Convert.ToInt32(oChargeCodeObject)
            End If

            'Was there even 1 returned record?
            If ChargeCodeCount <= 0 Then
                m_UploadOptions.ErrorLog.WriteDebugMessage(String.Format(My.Resources.RES_CRG_NOT_FOUND, ChargeCode), System.Reflection.MethodBase.GetCurrentMethod.Name)
                Return False
            Else
                Return True
            End If

        Catch ex As Exception
            m_UploadOptions.ErrorLog.WriteErrorMessage(ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.StackTrace)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Returns True when the charge table has a row for this code whose cost center, store and
    ''' customer class each match. A value matches exactly, by its first character plus the
    ''' ChrW(159) marker, or through a row holding two markers. The "Or" strings built below supply
    ''' the middle case.
    ''' </summary>
    Private Function ValidateChargeCode(ByRef ChargeCode As String, ByRef CostCenter As String, ByRef StoreNo As String, ByRef CustomerClass As String) As Boolean
        Dim CostCenterOr As String
        Dim StoreNoOr As String
        Dim CustomerClassOr As String
        Dim ChargeCodeCount As Integer
        m_UploadOptions.ErrorLog.WriteDebugMessage(String.Format(My.Resources.RES_CRG_COMBINATION_VALIDATING, ChargeCode, CostCenter, StoreNo, CustomerClass), System.Reflection.MethodBase.GetCurrentMethod.Name)

        Try
            Dim oCode As OdbcCommand = CreateValidateChargeCodeCriteriaCommand()

            ' For a store number "4B" the two parameters become "4B" and "4" followed by the
            ' marker. A table row with "4"+marker then matches any store starting with "4". The
            ' same rule applies to cost center and customer class.
            If StoreNo.Length > 0 Then
                StoreNoOr = StoreNo.Substring(0, 1) & ChrW(159)
            Else
                ' An empty value gets two markers as its "Or" form. That equals the literal
                ' already in the SQL, so only rows holding two markers, or the empty value itself,
                ' can match.
                StoreNoOr = ChrW(159) & ChrW(159)
            End If

            If CostCenter.Length > 0 Then
                CostCenterOr = CostCenter.Substring(0, 1) & ChrW(159)
            Else
                CostCenterOr = ChrW(159) & ChrW(159)
            End If

            If CustomerClass.Length > 0 Then
                CustomerClassOr = CustomerClass.Substring(0, 1) & ChrW(159)
            Else
                CustomerClassOr = ChrW(159) & ChrW(159)
            End If

            ' The parameters must be filled in the order of the "?" markers: code, then each value
            ' followed by its "Or" form.
            oCode.Parameters("@CGCD").Value = ChargeCode
            oCode.Parameters("@CSCC").Value = CostCenter
            oCode.Parameters("@CSCCOR").Value = CostCenterOr
            oCode.Parameters("@STN1").Value = StoreNo
            oCode.Parameters("@STN1OR").Value = StoreNoOr
            oCode.Parameters("@MCCC").Value = CustomerClass
            oCode.Parameters("@MCCCOR").Value = CustomerClassOr

            Dim oChargeCodeObject As Object = oCode.ExecuteScalar()

            If IsDBNull(oChargeCodeObject) Then
                ChargeCodeCount = 0
            Else
                ChargeCodeCount = Convert.ToInt32(oChargeCodeObject)
            End If

            'Was there even 1 returned record?
            If ChargeCodeCount <= 0 Then
                m_UploadOptions.ErrorLog.WriteDebugMessage(String.Format(My.Resources.RES_CRG_COMBINATION_NOT_FOUND, ChargeCode, CostCenter, StoreNo, CustomerClass), System.Reflection.MethodBase.GetCurrentMethod.Name)
                Return False
            Else
                Return True
            End If


        Catch ex As Exception
            m_UploadOptions.ErrorLog.WriteErrorMessage(ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.StackTrace)
            Return False
        End Try

    End Function


    '------------------------------------------------------------------------------------------------------------------------------------------
    'Perform the Upload
    '------------------------------------------------------------------------------------------------------------------------------------------
    Public Function Upload(ByVal SR As ServiceReport) As Boolean

        ' Runs the whole upload and returns True when every enabled section succeeded. Failures
        ' set Upload to False and jump to ExitFunction. A cancellation throws
        ' UploadCancelException, which the surrounding Catch blocks handle. No commit or rollback
        ' happens here; the transaction in m_Trans stays open for Commit or Rollback.
        Try
            ' Cancellation is checked before each costly step. IsCancelled may show a confirmation
            ' box, so a "No" answer lets the upload go on.
            If IsCancelled() = True Then
                Throw New UploadCancelException(My.Resources.RES_UPLOAD_USER_CANCELLED)
            End If

            m_UploadOptions.ErrorLog.WriteInformationMessage(My.Resources.RES_DBS_UPLOAD_BEGIN)


            'Step 1
            'Validate the service report itself
            If SR.IsOpen = False Then
                ' A report that is not open ends the upload quietly, with no message logged here.
                Upload = False
                GoTo ExitFunction
            End If

            'see if validate fails
            If SR.Validate(m_UploadOptions) = False Then
                Upload = False
                GoTo ExitFunction
            End If

            'Get the Work Order Database.
            If m_UploadOptions.DSN = "" Then
                m_UploadOptions.ErrorLog.WriteValidateMessage(My.Resources.RES_DBS_NO_DATABASE & Space(1) & _
                    My.Resources.RES_DBS_CHECK_SETTINGS, String.Empty, String.Empty)
                Upload = False
                GoTo ExitFunction
            End If

            'Connect to DBS Database.
            If IsCancelled() = True Then
                Throw New UploadCancelException(My.Resources.RES_UPLOAD_USER_CANCELLED)
            End If

            ' The connection is opened only after the report passed its own checks, so a bad
            ' report never touches the database.
            RaiseEvent DBSUploadEvent(Me, New DBSUploadEventArgs(My.Resources.RES_DBS_CONNECTING, 1))

            If ConnectToDBS() = False Then
                Upload = False
                GoTo ExitFunction
            End If

            If IsCancelled() = True Then
                Throw New UploadCancelException(My.Resources.RES_UPLOAD_USER_CANCELLED)
            End If

            ' The transaction must start after the connection opens and before any builder runs,
            ' because each builder copies m_Trans into its command when it is created.
            If BeginTransaction() = False Then
                Upload = False
                GoTo ExitFunction
            End If

            m_UploadOptions.ErrorLog.WriteInformationMessage(My.Resources.RES_DBS_CONNECTION_SUCCESS)

            'Validate the work order.
            Dim woReader As OdbcDataReader = Nothing
            ' This inner block covers the header, employee and segment checks. A cancellation
            ' thrown in here is caught by the inner Catch. That Catch closes the reader and logs
            ' the message as an error, instead of the outer "transaction aborted" message.
            Try

                RaiseEvent DBSUploadEvent(Me, New DBSUploadEventArgs(My.Resources.RES_WO_VALIDATING, 1))
                Dim Command As OdbcCommand = CreateWorkOrderSelectCommand()

                Command.Parameters("@WONO").Value = SR.WorkOrderNumber

                woReader = Command.ExecuteReader

                'see if anything was returned
                If woReader.Read = False Then
                    woReader.Close()
                    m_UploadOptions.ErrorLog.WriteValidateMessage(My.Resources.RES_WO_NOT_FOUND, My.Resources.modConstants_HC_WORKORDER, SR.WorkOrderNumber)
                    m_UploadOptions.ErrorLog.WriteInformationMessage(My.Resources.RES_DBS_VERIFY_SR)
                    m_UploadOptions.ErrorLog.WriteInformationMessage(My.Resources.RES_DBS_INCORRECT_ODBC)
                    Upload = False
                    GoTo ExitFunction
                End If

                m_UploadOptions.ErrorLog.WriteInformationMessage(My.Resources.RES_WO_VALIDATED)

                If IsCancelled() = True Then
                    Throw New UploadCancelException(My.Resources.RES_UPLOAD_USER_CANCELLED)
                End If

                ' Only a header status of exactly "O", after trimming, lets the upload go on. Any
                ' other value is reported with the invoiced-work-order message.
                If woReader.Item("ACTI").ToString.Trim <> "O" Then
                    woReader.Close()
                    m_UploadOptions.ErrorLog.WriteValidateMessage(My.Resources.RES_WO_INVOICED, My.Resources.modConstants_HC_WORKORDER, SR.WorkOrderNumber)
                    m_UploadOptions.ErrorLog.WriteInformationMessage(My.Resources.RES_DBS_VERIFY_SR)
                    Upload = False
                    GoTo ExitFunction
                End If

                'Pad out the store num with a "0"
                m_StoreNum = woReader.Item("STNO").ToString.Trim.PadLeft(DBS_STNO_LENGTH, "0")

                If woReader.Item("STNO").ToString.Trim = "" Then
                    woReader.Close()
                    m_UploadOptions.ErrorLog.WriteValidateMessage(My.Resources.RES_WO_BRANCH_NOT_ASSIGNED & Space(1) & _
                        My.Resources.RES_WO_BRANCH_SHOULDBE_ASSIGNED, String.Empty, String.Empty)

                    Upload = False
                    GoTo ExitFunction
                End If

                m_UploadOptions.ErrorLog.WriteInformationMessage(My.Resources.RES_STORE_VALIDATED)

                ' The header values below feed later sections: the class is a fallback for misc
                ' checks, customer and purchase order go into misc rows, and serial and
                ' manufacturer code drive the SMU lookups.
                If Not IsDBNull(woReader.Item("MCCC")) Then
                    m_MiscCustomerClass = woReader.Item("MCCC").ToString.Trim
                End If

                If Not IsDBNull(woReader.Item("CUNO")) Then
                    m_CustomerNo = woReader.Item("CUNO").ToString.Trim
                End If

                If Not IsDBNull(woReader.Item("CUPONO")) Then
                    m_PurchaseOrderNo = woReader.Item("CUPONO").ToString.Trim
                End If

                If Not IsDBNull(woReader.Item("EQMFSN")) Then
                    m_ManufacturerSerialNumber = woReader.Item("EQMFSN").ToString.Trim
                End If

                If Not IsDBNull(woReader.Item("EQMFCD")) Then
                    m_ManufacturerCode = woReader.Item("EQMFCD").ToString.Trim
                End If
                ' The header reader is closed before any further command runs on the same
                ' connection.
                woReader.Close()

                RaiseEvent DBSUploadEvent(Me, New DBSUploadEventArgs(My.Resources.RES_EMP_VALIDATING, 1))
                Dim empCommand As OdbcCommand = CreateEmployeeSelectCountCommand()
                ' The employee on the report is checked by count in the employee list table. This
                ' is a different table from the one getEmployee reads for labor records.
                empCommand.Parameters("@EPIDNO").Value = SR.EmployeeId

                ' COUNT with no GROUP BY returns one row, so this is a number. The DBNull branch
                ' is only a guard.
                Dim CountObject As Object = empCommand.ExecuteScalar()
                Dim CountVal As Integer
                If IsDBNull(CountObject) Then
                    CountVal = 0
                Else
                    CountVal = Convert.ToInt32(CountObject)
                End If

                If CountVal <= 0 Then
                    m_UploadOptions.ErrorLog.WriteValidateMessage(My.Resources.RES_EMPID_NOT_FOUND, My.Resources.modConstants_HC_EMPLOYEEID, SR.EmployeeId)
                    m_UploadOptions.ErrorLog.WriteInformationMessage(My.Resources.RES_DBS_VERIFY_SR)
                    Upload = False
                    GoTo ExitFunction
                Else
                    m_UploadOptions.ErrorLog.WriteInformationMessage(My.Resources.RES_EMPID_VALIDATED)
                End If

                If IsCancelled() = True Then
                    Throw New UploadCancelException(My.Resources.RES_UPLOAD_USER_CANCELLED)
                End If


                'Validate that all of the segments and operations of the work order exist.
                RaiseEvent DBSUploadEvent(Me, New DBSUploadEventArgs(My.Resources.RES_SEGS_VALIDATING, 1))

                ' An entry with an empty OperationNumber is a segment, and any other entry is an
                ' operation under the segment with the same Number. DownloadSegments builds
                ' SR.Segments in this shape. Each entry is checked at its own level, and the first
                ' missing one stops the upload.
                For Each oSeg As Segment In SR.Segments

                    If oSeg.OperationNumber = String.Empty Then
                        If validateSegment(SR.WorkOrderNumber, oSeg.Number) = False Then
                            m_UploadOptions.ErrorLog.WriteValidateMessage(String.Format(My.Resources.RES_SEG_NOT_FOUND, oSeg.Number), My.Resources.RES_SEGMENT, oSeg.Number)
                            Upload = False
                            GoTo ExitFunction
                        End If
                        If IsCancelled() = True Then
                            Throw New UploadCancelException(My.Resources.RES_UPLOAD_USER_CANCELLED)
                        End If
                    Else
                        If validateOperation(SR.WorkOrderNumber, oSeg.Number, oSeg.OperationNumber) = False Then
                            m_UploadOptions.ErrorLog.WriteValidateMessage(My.Resources.RES_SEGMENT & ": " & oSeg.Number & _
                                Space(1) & String.Format(My.Resources.RES_OP_NOT_FOUND, oSeg.OperationNumber), My.Resources.RES_OPERATION, oSeg.OperationNumber)
                            Upload = False
                            GoTo ExitFunction
                        End If
                        If IsCancelled() = True Then
                            Throw New UploadCancelException(My.Resources.RES_UPLOAD_USER_CANCELLED)
                        End If
                    End If

                Next

            Catch ex As Exception
                If Not woReader Is Nothing AndAlso woReader.IsClosed = False Then
                    woReader.Close()
                End If
                m_UploadOptions.ErrorLog.WriteErrorMessage(ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.StackTrace)
                Upload = False
                GoTo ExitFunction
            End Try

            ' The sections run in this fixed order, each only when its option enables it. Any
            ' failure stops the rest. Rows already written by earlier sections stay in the open
            ' transaction.
            If m_UploadOptions.SIMSSetting = UploadOptions.DBSSIMSUpload.DBSUploadSIMS Then
                RaiseEvent DBSUploadEvent(Me, New DBSUploadEventArgs(My.Resources.RES_SIMS_BEGIN, 1))
                If UploadSIMS(SR) = False Then
                    Upload = False
                    GoTo ExitFunction
                Else
                    RaiseEvent DBSUploadEvent(Me, New DBSUploadEventArgs(My.Resources.RES_SIMS_SUCCESS, 0))
                End If
            End If

            ' Labor must be enabled explicitly. The other sections are skipped only when their
            ' option equals its "no upload" value.
            If m_UploadOptions.LaborSetting = UploadOptions.DBSLaborUpload.DBSUploadlabor Then
                RaiseEvent DBSUploadEvent(Me, New DBSUploadEventArgs(My.Resources.RES_LBR_BEGIN, 1))
                'Start the labor upload.
                If UploadLabor(SR) = False Then
                    Upload = False
                    GoTo ExitFunction
                Else
                    RaiseEvent DBSUploadEvent(Me, New DBSUploadEventArgs(My.Resources.RES_LBR_SUCCESS, 0))
                End If
            End If

            If m_UploadOptions.NotesSetting <> UploadOptions.DBSNotesUpload.DBSNoNotes Then
                RaiseEvent DBSUploadEvent(Me, New DBSUploadEventArgs(My.Resources.RES_NOTES_BEGIN_UPLOAD, 1))
                'Start Notes Upload
                If UploadNotes(SR) = False Then
                    Upload = False
                    GoTo ExitFunction
                Else
                    RaiseEvent DBSUploadEvent(Me, New DBSUploadEventArgs(My.Resources.RES_NOTES_SUCCESS, 0))
                End If
            End If
            If m_UploadOptions.SMUSetting <> UploadOptions.DBSSMUUpload.DBSNoSMU Then
                RaiseEvent DBSUploadEvent(Me, New DBSUploadEventArgs(My.Resources.RES_SMU_BEGIN, 1))
                If uploadSMU(SR) = False Then
                    Upload = False
                    GoTo ExitFunction
                Else
                    RaiseEvent DBSUploadEvent(Me, New DBSUploadEventArgs(My.Resources.RES_SMU_SUCCESS, 0))
                End If
            End If

            'Upload the misc records
            If m_UploadOptions.MiscellaneousUpload <> UploadOptions.DBSMiscUpload.DBSNoMisc Then
                RaiseEvent DBSUploadEvent(Me, New DBSUploadEventArgs(My.Resources.RES_MSC_BEGIN, 1))
                If UploadMisc(SR) = False Then
                    Upload = False
                    GoTo ExitFunction
                Else
                    RaiseEvent DBSUploadEvent(Me, New DBSUploadEventArgs(My.Resources.RES_MSC_SUCCESS, 0))
                End If
            End If

            If m_UploadOptions.MileageUpload <> UploadOptions.DBSMileageUpload.DBSNoMileage Then
                RaiseEvent DBSUploadEvent(Me, New DBSUploadEventArgs(My.Resources.RES_MLG_BEGIN, 1))
                If UploadMileage(SR) = False Then
                    Upload = False
                    GoTo ExitFunction
                Else
                    RaiseEvent DBSUploadEvent(Me, New DBSUploadEventArgs(My.Resources.RES_MLG_SUCCESS, 0))
                End If
            End If

            RaiseEvent DBSUploadEvent(Me, New DBSUploadEventArgs(My.Resources.RES_PERFORMING_MAINTENANCE, 1))
            ' The segment and operation counters are refreshed when mileage, misc or notes were
            ' uploaded, since those sections add rows that the counters reflect. AndAlso keeps
            ' UpdateSegmentTotals from running when none of them was enabled.
            If ((m_UploadOptions.MileageUpload <> UploadOptions.DBSMileageUpload.DBSNoMileage) Or _
                   (m_UploadOptions.MiscellaneousUpload <> UploadOptions.DBSMiscUpload.DBSNoMisc) Or _
                   (m_UploadOptions.NotesSetting <> UploadOptions.DBSNotesUpload.DBSNoNotes)) _
                   AndAlso UpdateSegmentTotals(SR) = False Then
                Upload = False
                GoTo ExitFunction
            Else

                'update the total notes
                If (m_UploadOptions.NotesSetting <> UploadOptions.DBSNotesUpload.DBSNoNotes) AndAlso _
                    UpdateHeaderTotals(SR) = False Then
                    Upload = False
                    GoTo ExitFunction
                End If
            End If

            ' The result is not checked: a missing dealer row leaves DealerCode empty without
            ' failing the upload.
            FindDealerCode()

            m_UploadOptions.ErrorLog.WriteInformationMessage(My.Resources.RES_DBS_COMMITED)
            Upload = True
        Catch ex As Exception
            'Cancel the transaction
            m_UploadOptions.ErrorLog.WriteInformationMessage(My.Resources.RES_DBS_TRANSACTION_ABORTED)
            m_UploadOptions.ErrorLog.WriteErrorMessage(ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.StackTrace)
            Upload = False
        End Try
' Every GoTo lands here with Upload already False. The return value is whatever the function-name
' variable holds.
ExitFunction:
    End Function

    ''' <summary>
    ''' Set by CancelUpload and cleared by IsCancelled after the user answers the prompt.
    ''' </summary>
    Private m_IsCancelled As Boolean
    ''' <summary>
    ''' The transaction opened by BeginTransaction. Each command builder attaches it, so every
    ''' statement of one upload runs inside it.
    ''' </summary>
    Private m_Trans As OdbcTransaction

    '------------------------------------------------------------------------------------------------------------------------------------------
    'Cancel the current upload
    '------------------------------------------------------------------------------------------------------------------------------------------
    Public Sub CancelUpload()
        ' Only raises the flag. The upload stops at the next IsCancelled check, and only if the
        ' user confirms there.
        m_IsCancelled = True
    End Sub

    '------------------------------------------------------------------------------------------------------------------------------------------
    'Perform the Upload of the Notes Information
    '------------------------------------------------------------------------------------------------------------------------------------------
    Private Function UploadNotes(ByVal sr As ServiceReport) As Boolean
        ' For each entry, builds a note text from the complaint, cause, damage and repair fields,
        ' wraps it into lines, and appends them after the highest numbered note line already
        ' stored at that key. It returns False as soon as any key would go past NOTES_LINES_MAX.
        Try
            Dim NotesAddCommand As OdbcCommand
            Dim NotesCountVal As Integer
            Dim NewCount As Int16
            Dim SaveLocation As String
            Dim SegVal As String
            Dim OpVal As String
            Dim NoteLineVal As String
            Dim FinalNoteLine As String

            m_UploadOptions.ErrorLog.WriteDebugMessage(My.Resources.RES_NOTES_BEGIN_UPLOAD, System.Reflection.MethodBase.GetCurrentMethod.Name)
            For Each SRSegment As Segment In sr.Segments
                Dim SegNote As String = String.Empty
                ' Each non-empty part gets a resource heading, a line break, the text and a line
                ' break. The repair part gets no trailing break, since it is the last part of the
                ' note.
                If SRSegment.Complaint <> String.Empty Then
                    SegNote = My.Resources.RES_RB_CUSTOMER_COMPLAINT & vbCrLf & SRSegment.Complaint & vbCrLf
                End If

                If SRSegment.Cause <> String.Empty Then
                    SegNote = SegNote & My.Resources.RES_RB_CAUSE_OF_FAILURE & vbCrLf & SRSegment.Cause & vbCrLf
                End If

                If SRSegment.Damage <> String.Empty Then
                    SegNote = SegNote & My.Resources.RES_RB_RESULTANT_DAMAGE & vbCrLf & SRSegment.Damage & vbCrLf
                End If

                If SRSegment.Repair <> String.Empty Then
                    SegNote = SegNote & My.Resources.RES_RB_REPAIR_PROCESS_COMMENTS & vbCrLf & SRSegment.Repair
                End If


                '1. Get the Notes
                If SegNote.Length > 0 Then
                    ' The wrapped array is used from index 1 to UBound, so UBound(Lines) is the
                    ' number of note lines written. That count is added to the total and checked
                    ' against the limit.
                    Dim Lines() As String = LineWrap(SegNote, NOTES_LENGTH_MAX)
                    m_UploadOptions.ErrorLog.WriteInformationMessage(String.Format(My.Resources.RES_NOTES_LENGTH, UBound(Lines)))

                    m_NotesCount = m_NotesCount + UBound(Lines)

                    'Setup the Save Sequence
                    Select Case m_UploadOptions.NotesSetting
                        Case UploadOptions.DBSNotesUpload.DBSNotesBoth
                            SaveLocation = "B"
                        Case UploadOptions.DBSNotesUpload.DBSNotesExternal
                            SaveLocation = "E"
                        Case UploadOptions.DBSNotesUpload.DBSNotesInternal
                            SaveLocation = "I"
                        Case Else
                            SaveLocation = "I"
                    End Select

                    ' Operation notes always key on their segment. A segment's own notes key on it
                    ' only when the notes location is the segment. Otherwise they go to the
                    ' work-order level with a blank segment key, and several segments' text then
                    ' shares that level.
                    If SRSegment.OperationNumber = String.Empty Then
                        If m_UploadOptions.NotesLocation = UploadOptions.DBSNotesLocation.DBSNotesSegment Then
                            SegVal = SRSegment.Number
                        Else
                            SegVal = DOUBLE_SPACE
                        End If
                    Else
                        SegVal = SRSegment.Number
                    End If

                    m_UploadOptions.ErrorLog.WriteDebugMessage(My.Resources.RES_NOTES_COUNT, System.Reflection.MethodBase.GetCurrentMethod.Name)
                    NotesAddCommand = CreateNotesCountCommand()
                    With NotesAddCommand
                        .Parameters("@WONO").Value = sr.WorkOrderNumber
                        .Parameters("@WOSGNO").Value = SegVal.Trim
                        .Parameters("@WOOPNO").Value = IIf(SRSegment.OperationNumber = String.Empty, DOUBLE_SPACE, SRSegment.OperationNumber)
                        ' MAX(NTLNO1) returns a text line number such as "007", and Option Strict
                        ' Off converts it to 7. With no rows the grouped query returns nothing,
                        ' which becomes 0.
                        NotesCountVal = .ExecuteScalar
                    End With

                    ' Numbered lines must fit within NOTES_LINES_MAX at each key. If 7 lines exist
                    ' and 5 new ones are wrapped, 12 is compared against the limit. The message
                    ' names the level that is full: work order, segment or operation.
                    If (NotesCountVal + UBound(Lines)) > NOTES_LINES_MAX Then
                        If SRSegment.OperationNumber = String.Empty Then
                            If SegVal.TrimEnd = String.Empty Then
                                m_UploadOptions.ErrorLog.WriteValidateMessage(String.Format(My.Resources.RES_NOTES_WO_LIMITATION, sr.WorkOrderNumber), String.Empty, String.Empty)
                            Else
                                m_UploadOptions.ErrorLog.WriteValidateMessage(String.Format(My.Resources.RES_NOTES_SEG_LIMITATION, SRSegment.Number), String.Empty, String.Empty)
                            End If
                        Else
                            m_UploadOptions.ErrorLog.WriteValidateMessage(String.Format(My.Resources.RES_NOTES_OP_LIMITATION, SRSegment.OperationNumber, SRSegment.Number), String.Empty, String.Empty)
                        End If
                        m_UploadOptions.ErrorLog.WriteValidateMessage(String.Format(My.Resources.RES_NOTES_LINES_MAX, NOTES_LINES_MAX), String.Empty, String.Empty)

                        Return False
                    End If

                    '2. Get the Notes Sequence Number
                    NoteLineVal = CStr(NotesCountVal + 1)
                    NewCount = CShort(Val(NoteLineVal))
                    m_UploadOptions.ErrorLog.WriteInformationMessage(String.Format(My.Resources.RES_NOTES_STARTING, NoteLineVal))

                    NotesAddCommand = CreateNotesInsertCommand()
                    OpVal = IIf(SRSegment.OperationNumber = String.Empty, DOUBLE_SPACE, SRSegment.OperationNumber)

                    ' 3. Get the Note lines to use
                    For ctr As Integer = 1 To UBound(Lines)
                        ' The line number for text line ctr is ctr + NewCount - 1, so ctr 1 gives
                        ' the first new number. PadString brings it to three characters with "0"
                        ' to match the stored NTLNO1 format.
                        FinalNoteLine = CStr(ctr + (NewCount - 1))
                        FinalNoteLine = PadString(FinalNoteLine, 3, "0")

                        With NotesAddCommand
                            .Parameters("@WONO").Value = sr.WorkOrderNumber
                            .Parameters("@WOSGNO").Value = SegVal
                            .Parameters("@WOOPNO").Value = OpVal
                            .Parameters("@NTLNO1").Value = FinalNoteLine
                            ' Note text is stored upper-cased and passed through ParseSQL before
                            ' binding.
                            .Parameters("@NTDA").Value = ParseSQL(Lines(ctr).ToUpper, False)
                            .Parameters("@MASTRI").Value = SaveLocation
                            .ExecuteNonQuery()
                        End With
                    Next

                    If SRSegment.OperationNumber = String.Empty Then
                        m_UploadOptions.ErrorLog.WriteDebugMessage(My.Resources.RES_NOTES_FOR_SEG & ": " & SRSegment.Number, System.Reflection.MethodBase.GetCurrentMethod.Name)
                    Else
                        m_UploadOptions.ErrorLog.WriteDebugMessage(My.Resources.RES_NOTES_FOR_OP & ": " & SRSegment.OperationNumber, System.Reflection.MethodBase.GetCurrentMethod.Name)
                    End If
                Else
                    If SRSegment.OperationNumber = String.Empty Then
                        m_UploadOptions.ErrorLog.WriteInformationMessage(String.Format(My.Resources.RES_NOTES_SEG_NO, SRSegment.Number))
                    Else
                        m_UploadOptions.ErrorLog.WriteInformationMessage(String.Format(My.Resources.RES_NOTES_OP_NO, SRSegment.OperationNumber))
                    End If
                End If

                ' Cancellation is checked once per entry, after its lines are written. Lines
                ' already inserted stay in the transaction.
                If IsCancelled() = True Then
                    Throw New UploadCancelException(My.Resources.RES_UPLOAD_USER_CANCELLED)
                End If
            Next

            m_UploadOptions.ErrorLog.WriteInformationMessage(My.Resources.RES_NOTES_SUCCESS)
            Return True
        Catch ex As Exception
            m_UploadOptions.ErrorLog.WriteErrorMessage(My.Resources.RES_NOTES_ERROR, System.Reflection.MethodBase.GetCurrentMethod.Name, String.Empty)
            m_UploadOptions.ErrorLog.WriteErrorMessage(ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.StackTrace)
            Return False
        End Try

    End Function

    '------------------------------------------------------------------------------------------------------------------------------------------
    'Perform the Upload of the Segment Instruction Message System Records.
    '------------------------------------------------------------------------------------------------------------------------------------------
    Private Function UploadSIMS(ByVal sr As ServiceReport) As Boolean
        ' Works in two passes. The first computes each segment's next record index and checks the
        ' limit for every segment before anything is written. The second inserts the records and
        ' updates each segment's SMSSUI. A segment over the limit therefore stops the section
        ' before any SIMS row is added.
        Dim SIMSAddCommand As OdbcCommand
        Dim ADPMethod As OdbcParameter
        Dim SIMSCountObject As Object
        Dim SIMSStart As Integer
        Dim oADPRecord As SIMSRecord
        Dim totalSIMSCount As Int16
        Dim oSegment As Segment
        Dim PartNo As String

        'First lets see what the toal Counts are.
        For Each oSegment In sr.Segments
            totalSIMSCount += oSegment.SIMSRecords.Count
        Next oSegment

        'There's no use going forward if there are no SIMS Records
        m_UploadOptions.ErrorLog.WriteInformationMessage(String.Format(My.Resources.RES_SIMS_UPLOADING, totalSIMSCount))

        ' With no SIMS records on any entry, the section succeeds at once without touching the
        ' database.
        If totalSIMSCount = 0 Then
            Return True
        End If

        Try

            For Each oSegment In sr.Segments
                If oSegment.SIMSRecords.Count > 0 Then
                    m_UploadOptions.ErrorLog.WriteDebugMessage(My.Resources.RES_SIMS_GETTING_COUNT & ": " & oSegment.Number, System.Reflection.MethodBase.GetCurrentMethod.Name)
                    SIMSAddCommand = CreateSIMSCountCommand()

                    ADPMethod = SIMSAddCommand.Parameters("@WONO")
                    ADPMethod.Value = sr.WorkOrderNumber


                    ADPMethod = SIMSAddCommand.Parameters("@WOSGNO")
                    ADPMethod.Value = oSegment.Number

                    ' COUNT with no GROUP BY returns one row, 0 when the segment has none, so the
                    ' first new record index is the count plus one. For example, 3 existing rows
                    ' give a start of 4.
                    SIMSCountObject = SIMSAddCommand.ExecuteScalar

                    If IsDBNull(SIMSCountObject) = True Then
                        SIMSStart = 1
                    Else
                        SIMSStart = Convert.ToInt32(SIMSCountObject) + 1
                    End If

                    oSegment.SIMSRecords.StartIndex = CType(SIMSStart, Int16)

                    ' The start index plus the new count must not pass 10. With 8 rows stored and
                    ' 2 new records, the start is 9 and 9 + 2 = 11, so the upload fails. With 3
                    ' stored, 4 + 2 = 6 passes.
                    If ((oSegment.SIMSRecords.StartIndex + oSegment.SIMSRecords.Count) > 10) Then
                        m_UploadOptions.ErrorLog.WriteValidateMessage(String.Format(My.Resources.RES_SIMS_MAX_ERR, oSegment.Number, SIM_RECORD_MAX), String.Empty, String.Empty)
                        Return False
                    End If

                End If
            Next oSegment
        Catch ex As System.Exception
            m_UploadOptions.ErrorLog.WriteInformationMessage(My.Resources.RES_SIMS_ERROR)
            m_UploadOptions.ErrorLog.WriteErrorMessage(ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.StackTrace)
            Return False
        End Try

        Dim StartSIMSCountCommand As OdbcCommand

        Try

            For Each oSegment In sr.Segments

                'Insert the records enumerating the Record starting with the lowest sequence
                SIMSAddCommand = CreateSIMSInsertCommand()

                For Each oADPRecord In oSegment.SIMSRecords
                    SIMSAddCommand.Parameters("@WONO").Value = sr.WorkOrderNumber
                    SIMSAddCommand.Parameters("@WOSGNO").Value = oSegment.Number
                    ' RCDCD takes the running record index, so records of one segment get
                    ' consecutive numbers starting after the rows already stored.
                    SIMSAddCommand.Parameters("@RCDCD").Value = oSegment.SIMSRecords.StartIndex
                    SIMSAddCommand.Parameters("@DLCMCD").Value = SINGLE_SPACE
                    SIMSAddCommand.Parameters("@EPIDNO").Value = sr.EmployeeId
                    SIMSAddCommand.Parameters("@PIPDHR").Value = sr.MeterHours
                    SIMSAddCommand.Parameters("@PIPDMI").Value = sr.MeterMiles
                    SIMSAddCommand.Parameters("@DOCDT8").Value = FormatDBSDate(sr.ServiceDate)
                    SIMSAddCommand.Parameters("@RPTYP").Value = "1"
                    ' Dashes are stripped from part and group numbers before binding. The part
                    ' number is then given to PadPartNum with width 7 and a space filler.
                    PartNo = Replace(oADPRecord.PartNo, "-", "")

                    SIMSAddCommand.Parameters("@PANO20").Value = PadPartNum(PartNo, 7, " ")
                    ' The part name is cut to its first 18 characters to fit the DS18 parameter.
                    ' The comment below is right-padded to 20 to fill CMNT.
                    SIMSAddCommand.Parameters("@DS18").Value = Mid(oADPRecord.PartName, 1, 18)
                    SIMSAddCommand.Parameters("@QTY4").Value = oADPRecord.Quantity
                    SIMSAddCommand.Parameters("@PPDC").Value = oADPRecord.PPDC
                    SIMSAddCommand.Parameters("@GPAN20").Value = Replace(oADPRecord.GroupNo, "-", "")
                    SIMSAddCommand.Parameters("@IOPI").Value = oADPRecord.Inoperable

                    ADPMethod = SIMSAddCommand.Parameters("@CMNT")
                    ADPMethod.Value = ParseSQL(oADPRecord.Comment, False).PadRight(20)
                    ADPMethod.Direction = ParameterDirection.Input

                    SIMSAddCommand.Parameters("@LSMN8").Value = FormatDBSDate(Now)
                    SIMSAddCommand.Parameters("@PCSSUI").Value = SINGLE_SPACE

                    SIMSAddCommand.ExecuteScalar()

                    ' After each insert the segment's SMSSUI is set to the index just used, so
                    ' once the loop ends it holds the last record index written for that segment.
                    StartSIMSCountCommand = CreateSegmentSIMSCountUpdateCommand()

                    ADPMethod = StartSIMSCountCommand.Parameters("@WONO")
                    ADPMethod.Value = sr.WorkOrderNumber

                    ADPMethod = StartSIMSCountCommand.Parameters("@WOSGNO")
                    ADPMethod.Value = oSegment.Number

                    ADPMethod = StartSIMSCountCommand.Parameters("@SMSSUI")
                    ADPMethod.Value = oSegment.SIMSRecords.StartIndex
                    ADPMethod.Direction = ParameterDirection.Input

                    StartSIMSCountCommand.ExecuteNonQuery()
                    m_UploadOptions.ErrorLog.WriteInformationMessage(String.Format(My.Resources.RES_SIMS_UPLOADED, oADPRecord.PartNo))
                    ' The index moves on only after both statements succeeded, so the next record
                    ' takes the following number.
                    oSegment.SIMSRecords.StartIndex += 1

                    If IsCancelled() = True Then
                        Throw New UploadCancelException(My.Resources.RES_UPLOAD_USER_CANCELLED)
                    End If

                Next oADPRecord

            Next oSegment

            m_UploadOptions.ErrorLog.WriteInformationMessage(My.Resources.RES_SIMS_SUCCESS)
            Return True
        Catch ex As System.Exception
            m_UploadOptions.ErrorLog.WriteInformationMessage(My.Resources.RES_SIMS_ERROR)
            m_UploadOptions.ErrorLog.WriteErrorMessage(ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.StackTrace)
            Return False
        End Try
    End Function

    '------------------------------------------------------------------------------------------------------------------------------------------
    'Perform the Upload of the Service Meter Unit Records.
    '------------------------------------------------------------------------------------------------------------------------------------------
    Private Function uploadSMU(ByVal sr As ServiceReport) As Boolean
        ' Writes the report's meter value, unit and service date onto the work-order header. When
        ' the equipment and its meter record are found, the unit must match the one the database
        ' expects. Missing equipment or a missing meter record only warns, and the header is still
        ' updated.
        Dim uCountVal As Integer
        Dim UCountObject As Object
        Dim uReader As OdbcDataReader
        Dim uUnit As String

        m_UploadOptions.ErrorLog.WriteDebugMessage(My.Resources.RES_SMU_BEGIN, System.Reflection.MethodBase.GetCurrentMethod.Name)

        'no reason to update if there is no meter value.
        If sr.MeterValue.Trim = "" OrElse Convert.ToDouble(sr.MeterValue.Trim) = 0 Then
            m_UploadOptions.ErrorLog.WriteWarningMessage(My.Resources.RES_SMU_ZERO & Space(1) & My.Resources.RES_SMU_IGNORED)
            Return True
        End If

        Try
            uUnit = String.Empty

            m_UploadOptions.ErrorLog.WriteDebugMessage(My.Resources.RES_SMU_EQ_GETTING, System.Reflection.MethodBase.GetCurrentMethod.Name)

            ' The equipment is looked up by the serial number and manufacturer code that Upload
            ' cached from the header row.
            Dim uCommand As OdbcCommand = CreateEquipmentSelectCountCommand()

            uCommand.Parameters("@EQMFS2").Value = m_ManufacturerSerialNumber
            uCommand.Parameters("@EQMFCD").Value = m_ManufacturerCode

            UCountObject = uCommand.ExecuteScalar

            If IsCancelled() = True Then
                Throw New UploadCancelException(My.Resources.RES_UPLOAD_USER_CANCELLED)
            Else
                If IsDBNull(UCountObject) = True Then
                    uCountVal = 0
                Else
                    uCountVal = Convert.ToInt32(UCountObject)
                End If

                ' Unknown equipment is only a warning. The jump skips the unit check but still
                ' runs the header update below it.
                If uCountVal <= 0 Then
                    m_UploadOptions.ErrorLog.WriteWarningMessage(My.Resources.RES_SMU_EQ_NOT_FOUND)
                    GoTo Continue_uploadSMU
                End If

                m_UploadOptions.ErrorLog.WriteInformationMessage(My.Resources.RES_SMU_EQ_FOUND)
                'The equipment exists, so check the meter unit set up for it.

                'store the current smu units before entering the new one in the next query
                Dim uCommand2 As OdbcCommand = CreatePMPSelectCommand()

                uCommand2.Parameters("@EQMFSN").Value = m_ManufacturerSerialNumber
                uCommand2.Parameters("@EQMFCD").Value = m_ManufacturerCode

                ' The meter record gives the unit code the database expects for this equipment.
                uReader = uCommand2.ExecuteReader

                If IsCancelled() = True Then
                    Throw New UploadCancelException(My.Resources.RES_UPLOAD_USER_CANCELLED)
                Else
                    If uReader.Read = False Then
                        uReader.Close()
                        m_UploadOptions.ErrorLog.WriteWarningMessage(My.Resources.RES_SMU_REC_NOT_FOUND_IN_PMP)
                        m_UploadOptions.ErrorLog.WriteWarningMessage(My.Resources.RES_SMU_RESUME)
                        GoTo Continue_uploadSMU
                    Else
                        m_UploadOptions.ErrorLog.WriteInformationMessage(My.Resources.RES_SMU_REC_FOUND_IN_PMP)
                        If Not IsDBNull(uReader.Item("USGCDE")) Then
                            uUnit = uReader.Item("USGCDE").ToString.Trim
                        End If
                        uReader.Close()

                        ' Only the first letter of the report's unit is compared with the stored
                        ' code: a code "H" matches any MeterUnit beginning with "H". A mismatch
                        ' fails the whole upload. The message shows the expected unit through
                        ' sr.SMUVals.
                        If uUnit <> sr.MeterUnit.Substring(0, 1) Then
                            m_UploadOptions.ErrorLog.WriteValidateMessage(My.Resources.RES_SMU_UNIT_DONOT_MATCH & DOUBLE_SPACE & My.Resources.RES_SMU_DBS_EXPECTS & " '" & sr.SMUVals(uUnit) & "', " & My.Resources.RES_SMU_SR_CONTAINS & " '" & sr.MeterUnit & "'.", My.Resources.modConstants_HC_SMU, sr.MeterUnit)
                            Return False
                        Else
                            m_UploadOptions.ErrorLog.WriteInformationMessage(My.Resources.RES_SMU_UNIT_MATCH)
                        End If

                    End If
                End If

            End If

        Catch ex As Exception
            m_UploadOptions.ErrorLog.WriteErrorMessage(ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.StackTrace)
            Return False
        End Try


' Reached when the checks pass, and also by the jumps when the equipment or its meter record is
' missing.
Continue_uploadSMU:
        'Set the meter values on the work order
        Try

            Dim uCommand As OdbcCommand = CreateWorkOrderUpdateCommand()

            ' The meter value is bound as Double, and the unit is stored as its first letter only,
            ' the same letter the check above compared.
            uCommand.Parameters("@SVMTHR").Value = sr.MeterValue
            uCommand.Parameters("@HRMII").Value = sr.MeterUnit.Substring(0, 1)
            uCommand.Parameters("@SMUDA8").Value = FormatDBSDate(sr.ServiceDate)
            uCommand.Parameters("@WONO").Value = sr.WorkOrderNumber

            uCommand.ExecuteNonQuery()
            m_UploadOptions.ErrorLog.WriteInformationMessage(My.Resources.RES_SMU_SUCCESS)

            If IsCancelled() = True Then
                Throw New UploadCancelException(My.Resources.RES_UPLOAD_USER_CANCELLED)
            End If

            Return True

        Catch ex As Exception
            m_UploadOptions.ErrorLog.WriteInformationMessage(My.Resources.RES_SMU_ERROR)
            m_UploadOptions.ErrorLog.WriteErrorMessage(ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.StackTrace)
            Return False
        End Try

    End Function

    '------------------------------------------------------------------------------------------------------------------------------------------
    'Perform the Upload of the Labor Records
    '------------------------------------------------------------------------------------------------------------------------------------------
    Private Function UploadLabor(ByVal sr As ServiceReport) As Boolean
        ' Inserts one labor row per labor record, numbered from one past the work order's highest
        ' stored sequence. Before that, the store must have labor approval set to "Y". Each
        ' record's employee and labor code must exist, and the first failure stops the section.
        Dim LaborRev As String = String.Empty
        Dim DontImportLabor As Boolean
        Dim LabCommand As OdbcCommand
        Dim oEmployee As DBSEmployee
        Dim LabSeq As Integer
        Dim TotalLaborCount As Int16
        Dim LabSeqObject As Object
        Dim LabParameter As OdbcParameter

        Dim TempSPerf As String = String.Empty
        Dim SPerf As String = String.Empty
        Dim LaborAct As String = String.Empty
        Dim ActPerf As String = String.Empty
        Dim LaborR As String = String.Empty

        Try
            oEmployee.EmpID = String.Empty
            oEmployee.EmpName = String.Empty
            oEmployee.Branch = String.Empty
            oEmployee.Badge = String.Empty
            oEmployee.APG = String.Empty

            m_UploadOptions.ErrorLog.WriteDebugMessage(My.Resources.RES_LBR_BEGIN, System.Reflection.MethodBase.GetCurrentMethod.Name)


            For Each oSeg As Segment In sr.Segments
                TotalLaborCount += oSeg.LaborRecords.Count
            Next
            m_UploadOptions.ErrorLog.WriteInformationMessage(String.Format(My.Resources.RES_LBR_COUNT, TotalLaborCount))

            ' No labor records means nothing to approve or insert, so the approval check is
            ' skipped as well.
            If TotalLaborCount = 0 Then
                Return True
            End If

            'Get the labor approval setting of the store.
            If validateLaborApproval(LaborRev) = False Then
                m_UploadOptions.ErrorLog.WriteValidateMessage(My.Resources.RES_STORE_NOT_FOUND & Space(1) & _
                    My.Resources.RES_DBS_SETTINGS_ERROR, String.Empty, String.Empty)
                m_UploadOptions.ErrorLog.WriteInformationMessage(My.Resources.RES_CONTACT_IT)
                Return False
            End If

            'The labor approval must be set for the store.
            If LaborRev = "" Then
                m_UploadOptions.ErrorLog.WriteValidateMessage(My.Resources.RES_LBR_APPROVAL_NOT_SET & Space(1) & _
                    String.Format(My.Resources.RES_LBR_DEALER_STORE_NOT_SET, PadString(m_StoreNum, 2, "0")), _
                    String.Empty, String.Empty)
                m_UploadOptions.ErrorLog.WriteInformationMessage(My.Resources.RES_CONTACT_IT)
                Return False
            End If

            'The labor approval must be set to 'Y'.
            If UCase(LaborRev) <> "Y" Then
                m_UploadOptions.ErrorLog.WriteValidateMessage(My.Resources.RES_LBR_APPROVAL_MUST_SET & Space(1) & _
                                   String.Format(My.Resources.RES_LBR_DEALER_STORE_NOT_SET, PadString(m_StoreNum, 2, "0")), _
                                   String.Empty, String.Empty)
                m_UploadOptions.ErrorLog.WriteInformationMessage(My.Resources.RES_LBR_MORE_HELP)
                m_UploadOptions.ErrorLog.WriteInformationMessage(My.Resources.RES_CONTACT_IT)
                m_UploadOptions.ErrorLog.WriteInformationMessage(My.Resources.RES_LBR_DESELECT)
                Return False
            End If

            'Create the command.
            LabCommand = CreateLaborCountCommand()
            LabParameter = LabCommand.Parameters("@LABWO")
            LabParameter.Value = sr.WorkOrderNumber

            'Load the highest labor sequence of the work order and assign each labor record the next one.
            LabSeqObject = LabCommand.ExecuteScalar()

            If IsDBNull(LabSeqObject) Then
                LabSeq = 1
            Else
                LabSeq = Convert.ToInt32(LabSeqObject) + 1
            End If

            m_UploadOptions.ErrorLog.WriteInformationMessage(My.Resources.RES_LBR_SEQ_BEGIN & ": " & LabSeq)

            ' A fixed en-US culture formats and parses the decimal strings, so "." is the decimal
            ' separator whatever the machine's regional settings.
            Dim usCulture As New System.Globalization.CultureInfo( _
                    "en-US", False)
            For Each oSeg As Segment In sr.Segments

                For Each oLbr As LaborRecord In oSeg.LaborRecords
                    DontImportLabor = False

                    'Work out the times of the labor record.
                    If Val(FormatDBSNumTime(oLbr.EndTime)) - Val(FormatDBSNumTime(oLbr.StartTime)) = 0 Then
                        If oLbr.ManHours > 0 Then
                            TempSPerf = "9999"
                            SPerf = "9999"
                            LaborAct = oLbr.ManHours.ToString(usCulture)
                            ActPerf = oLbr.ManHours.ToString(usCulture)
                            LaborR = "0"
                            m_UploadOptions.ErrorLog.WriteWarningMessage(My.Resources.RES_LBR_START_END_SAME)
                        Else
                            ' A record with equal times and no man-hours is skipped with a warning
                            ' and does not use a sequence number.
                            DontImportLabor = True
                            m_UploadOptions.ErrorLog.WriteWarningMessage(My.Resources.RES_LBR_SKIP)
                        End If
                    Else
                        TempSPerf = oLbr.DBSStart
                        SPerf = oLbr.DBSEnd
                        LaborAct = oLbr.GetElapsedTime()
                        ActPerf = oLbr.DBSRoundedStart
                        LaborR = oLbr.DBSRoundedEnd
                    End If

                    If Not DontImportLabor Then
                        'Validate the Employee
                        m_UploadOptions.ErrorLog.WriteDebugMessage(My.Resources.RES_EMP_GETTING & ": " & oLbr.EmployeeId, System.Reflection.MethodBase.GetCurrentMethod.Name)
                        ' The employee is looked up again for each record, and the result is
                        ' written into the shared oEmployee. A missing employee stops the whole
                        ' section.
                        If Not getEmployee(oEmployee, oLbr.EmployeeId) Then
                            m_UploadOptions.ErrorLog.WriteValidateMessage(String.Format(My.Resources.RES_LBR_EMP_NOT_SET, oLbr.EmployeeId), String.Empty, String.Empty)
                            m_UploadOptions.ErrorLog.WriteInformationMessage(My.Resources.RES_LBR_EMP_NOT_APPROVER)
                            m_UploadOptions.ErrorLog.WriteInformationMessage(My.Resources.RES_LBR_APPR_INFO)
                            Return False
                        End If

                        ' Validate Labor Code
                        m_UploadOptions.ErrorLog.WriteDebugMessage(My.Resources.RES_LBR_VALIDATING_CODE & ": " & oLbr.Code, System.Reflection.MethodBase.GetCurrentMethod.Name)
                        If Not validateLaborCode(oLbr.Code) Then
                            m_UploadOptions.ErrorLog.WriteValidateMessage(String.Format(My.Resources.RES_LBR_DONOT_EXIST, oLbr.Code), _
                                My.Resources.RES_LABOR_CODE, oLbr.Code)
                            Return False

                        End If

                        ' A branch mismatch only warns. The row is written with the work order's
                        ' store number as LABBRN either way.
                        If oEmployee.Branch <> m_StoreNum Then
                            m_UploadOptions.ErrorLog.WriteWarningMessage(String.Format(My.Resources.RES_EMP_DONOT_MATCH, oEmployee.Badge))

                            m_UploadOptions.ErrorLog.WriteWarningMessage(String.Format(My.Resources.RES_LBR_WOSTNO_USED, PadString(m_StoreNum, 2, "0")))

                        End If

                        'Now that extra data check is complete we can add to the labor
                        m_UploadOptions.ErrorLog.WriteDebugMessage("Creating Labor Adapter", System.Reflection.MethodBase.GetCurrentMethod.Name)

                        LabCommand = CreateLaborInsertCommand()
                        LabCommand.Parameters("@LABWO").Value = sr.WorkOrderNumber
                        LabCommand.Parameters("@LABSEG").Value = oSeg.Number
                        LabCommand.Parameters("@LABOP").Value = IIf(oSeg.OperationNumber = String.Empty, DOUBLE_SPACE, oSeg.OperationNumber)
                        LabCommand.Parameters("@LABCC").Value = oLbr.Code
                        LabCommand.Parameters("@LABSEQ").Value = CStr(LabSeq)
                        LabCommand.Parameters("@LABEMP").Value = oLbr.EmployeeId
                        LabCommand.Parameters("@LABBAD").Value = oEmployee.Badge
                        LabCommand.Parameters("@LABBRN").Value = m_StoreNum
                        LabCommand.Parameters("@LABAGP").Value = oEmployee.APG
                        LabCommand.Parameters("@LABSHF").Value = oLbr.Shift
                        LabCommand.Parameters("@LABOTI").Value = oLbr.OvertimeIndicator
                        LabCommand.Parameters("@LABDA8").Value = FormatDBSDate(oLbr.LaborDate)
                        ' The time strings are parsed as en-US decimals, so "1.5" becomes 1.5,
                        ' then bound to Double parameters. A string that does not parse throws and
                        ' fails the section.
                        LabCommand.Parameters("@LABST").Value = Convert.ToDecimal(TempSPerf, usCulture)
                        LabCommand.Parameters("@LABSTP").Value = Convert.ToDecimal(SPerf, usCulture)
                        LabCommand.Parameters("@LABELT").Value = Convert.ToDecimal(LaborAct, usCulture)
                        LabCommand.Parameters("@LABRS").Value = Convert.ToDecimal(ActPerf, usCulture)
                        LabCommand.Parameters("@LABRSP").Value = Convert.ToDecimal(LaborR, usCulture)
                        LabCommand.Parameters("@LABCLK").Value = "STW"
                        LabCommand.Parameters("@LBCHGI").Value = SINGLE_SPACE
                        LabCommand.Parameters("@EMPRNR").Value = "W"
                        LabCommand.Parameters("@EMPNM").Value = oEmployee.EmpName
                        LabCommand.ExecuteScalar()

                        m_UploadOptions.ErrorLog.WriteInformationMessage(String.Format(My.Resources.RES_LBR_UPLOADED, oLbr.Code, LaborAct))
                        ' The sequence moves on only after an insert, so skipped records leave no
                        ' gaps.
                        LabSeq = LabSeq + 1
                        If IsCancelled() = True Then
                            Throw New UploadCancelException(My.Resources.RES_UPLOAD_USER_CANCELLED)
                        End If
                    End If
                Next oLbr
            Next oSeg

            m_UploadOptions.ErrorLog.WriteInformationMessage(My.Resources.RES_LBR_SUCCESS)
            Return True

        Catch ex As Exception
            m_UploadOptions.ErrorLog.WriteErrorMessage(My.Resources.RES_LBR_ERROR, System.Reflection.MethodBase.GetCurrentMethod.Name, String.Empty)
            m_UploadOptions.ErrorLog.WriteErrorMessage(ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.StackTrace)
            Return False
        End Try
    End Function

    '------------------------------------------------------------------------------------------------------------------------------------------
    'Perform the Miscellaneous Upload
    '------------------------------------------------------------------------------------------------------------------------------------------
    Private Function UploadMisc(ByVal sr As ServiceReport) As Boolean
        ' Works in two passes. The first fills store details and checks every misc record's charge
        ' code, alone and in combination, across all entries. The second inserts the rows. One bad
        ' charge code therefore stops the section before any misc row is written.
        Try
            'Misc = Misc Tab on the Form Itself.
            m_UploadOptions.ErrorLog.WriteDebugMessage(My.Resources.RES_MSC_BEGIN, System.Reflection.MethodBase.GetCurrentMethod.Name)

            Dim MiscRec As MiscRecord
            Dim oSegment As Segment
            Dim HasMiscRecords As Boolean
            Dim MiscCommand As OdbcCommand

            'Validate that Every Misc record has a Vaild Charge Code and Costcost center, store number and customer class.

            For Each SRSegment As Segment In sr.Segments
                If SRSegment.MiscRecords.Count > 0 Then
                    HasMiscRecords = True

                    'put a complete store number /cost center/ customer class combo on each segment.  And all the operations below them
                    GetStoreDetails(SRSegment, sr.WorkOrderNumber)

                    'and then put the segments values on each of the operations that come under it,
                    'this way we have data on each operation to check the misc records against.
                    If SRSegment.OperationNumber = String.Empty Then
                        ' A segment's values are copied onto its operation entries. Cost center
                        ' and store are copied only where the operation has none, while the
                        ' customer class is always overwritten.
                        For Each oSegment In sr.Segments
                            If oSegment.Number = SRSegment.Number And oSegment.OperationNumber <> String.Empty Then
                                If oSegment.CostCenter = String.Empty Then oSegment.CostCenter = SRSegment.CostCenter
                                If oSegment.StoreNo = String.Empty Then oSegment.StoreNo = SRSegment.StoreNo
                                oSegment.MiscCustomerClass = SRSegment.MiscCustomerClass
                            End If
                        Next
                    End If

                    If IsCancelled() = True Then
                        Throw New UploadCancelException(My.Resources.RES_UPLOAD_USER_CANCELLED)
                    End If

                    'lets make sure that the complete store # + costcenter + storecustclass passes
                    For Each MiscRec In SRSegment.MiscRecords

                        'Check the Charge Code by itself.
                        If ValidateChargeCode(MiscRec.ChargeCode) = False Then
                            m_UploadOptions.ErrorLog.WriteValidateMessage(String.Format(My.Resources.RES_CRG_NOT_FOUND, MiscRec.ChargeCode), _
                            My.Resources.RES_CHARGE_CODE, MiscRec.ChargeCode)
                            Return False
                        End If

                        If IsCancelled() = True Then
                            Throw New UploadCancelException(My.Resources.RES_UPLOAD_USER_CANCELLED)
                        End If

                        If ValidateChargeCode(MiscRec.ChargeCode, SRSegment.CostCenter, SRSegment.StoreNo, SRSegment.MiscCustomerClass) = False Then
                            m_UploadOptions.ErrorLog.WriteValidateMessage(String.Format(My.Resources.RES_CRG_COMBINATION_NOT_FOUND, MiscRec.ChargeCode, SRSegment.CostCenter, SRSegment.StoreNo, SRSegment.MiscCustomerClass), String.Empty, String.Empty)
                            Return False
                        End If

                        If IsCancelled() = True Then
                            Throw New UploadCancelException(My.Resources.RES_UPLOAD_USER_CANCELLED)
                        End If
                    Next
                End If
            Next

            If HasMiscRecords = False Then
                m_UploadOptions.ErrorLog.WriteDebugMessage(My.Resources.RES_MSC_NO_RECORDS, System.Reflection.MethodBase.GetCurrentMethod.Name)
                Return True
            End If

            m_UploadOptions.ErrorLog.WriteDebugMessage("Creating Misc Insert Command", System.Reflection.MethodBase.GetCurrentMethod.Name)

            Dim MiscSeqCommand As OdbcCommand
            Dim MiscSeqNoObject As Object
            Dim MiscSeqNo As Integer

            ' The next sequence number is read per entry from the highest SQNO1 stored for the
            ' segment. The query groups by segment only, so a segment and its operations share one
            ' sequence. Rows inserted earlier in this transaction are included.
            For Each SRSegment As Segment In sr.Segments
                If SRSegment.MiscRecords.Count > 0 Then
                    'Setup the next sequence number
                    MiscSeqCommand = CreateMiscSeqNoCommand()

                    With MiscSeqCommand.Parameters("@WONO")
                        .Value = sr.WorkOrderNumber
                    End With
                    With MiscSeqCommand.Parameters("@WOSGNO")
                        .Value = SRSegment.Number
                    End With

                    MiscSeqNoObject = MiscSeqCommand.ExecuteScalar
                    ' The grouped MAX returns no row for an empty segment. Nothing then becomes 0
                    ' through Convert.ToInt32, so the first row gets 1.
                    If IsDBNull(MiscSeqNoObject) Then
                        MiscSeqNo = 0
                    Else
                        MiscSeqNo = Convert.ToInt32(MiscSeqNoObject)
                    End If

                End If

                If IsCancelled() = True Then
                    Throw New UploadCancelException(My.Resources.RES_UPLOAD_USER_CANCELLED)
                End If


                For Each MiscRec In SRSegment.MiscRecords

                    MiscSeqNo = MiscSeqNo + 1
                    MiscCommand = CreateMiscCostInsertCommand()

                    MiscCommand.Parameters("@WONO").Value = sr.WorkOrderNumber
                    MiscCommand.Parameters("@WOSGNO").Value = SRSegment.Number
                    MiscCommand.Parameters("@WOOPNO").Value = IIf(SRSegment.OperationNumber = String.Empty, DOUBLE_SPACE, SRSegment.OperationNumber)
                    MiscCommand.Parameters("@CGCD").Value = MiscRec.ChargeCode
                    MiscCommand.Parameters("@SQNO1").Value = MiscSeqNo
                    MiscCommand.Parameters("@UNCS").Value = MiscRec.Cost.ToString
                    ' PROVI is "C" for a positive cost and a space otherwise.
                    MiscCommand.Parameters("@PROVI").Value = IIf(MiscRec.Cost > 0, "C", SINGLE_SPACE)
                    MiscCommand.Parameters("@CUNO").Value = m_CustomerNo
                    MiscCommand.Parameters("@EPIDNO").Value = MiscRec.EmployeeId
                    MiscCommand.Parameters("@QTY5").Value = MiscRec.Quantity.ToString
                    MiscCommand.Parameters("@PONO").Value = m_PurchaseOrderNo
                    MiscCommand.Parameters("@VHNO").Value = "    "
                    MiscCommand.Parameters("@CSCC").Value = SRSegment.CostCenter
                    ' The store column takes the header's store number, while the cost center
                    ' comes from the entry's own details.
                    MiscCommand.Parameters("@STN1").Value = m_StoreNum
                    MiscCommand.Parameters("@TRXCD").Value = "74"
                    MiscCommand.Parameters("@DOCDT8").Value = FormatDBSDate(MiscRec.MiscDate)
                    MiscCommand.Parameters("@LSMN8").Value = FormatDBSDate(Now.Date)

                    MiscCommand.ExecuteScalar()
                    If IsCancelled() = True Then
                        Throw New UploadCancelException(My.Resources.RES_UPLOAD_USER_CANCELLED)
                    End If

                Next MiscRec

            Next

            m_UploadOptions.ErrorLog.WriteDebugMessage(My.Resources.RES_MSC_SUCCESS, System.Reflection.MethodBase.GetCurrentMethod.Name)
            Return True
        Catch ex As System.Exception
            m_UploadOptions.ErrorLog.WriteErrorMessage(My.Resources.RES_MSC_ERROR, System.Reflection.MethodBase.GetCurrentMethod.Name, String.Empty)
            m_UploadOptions.ErrorLog.WriteErrorMessage(ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.StackTrace)
            Return False
        End Try
    End Function

    '------------------------------------------------------------------------------------------------------------------------------------------
    'Perform the Mileage Upload
    '------------------------------------------------------------------------------------------------------------------------------------------
    Private Function UploadMileage(ByVal sr As ServiceReport) As Boolean
        ' Same two-pass shape as UploadMisc, writing into the same misc table through the same
        ' insert and sequence commands. Mileage runs after misc, so on a segment whose highest
        ' misc sequence is 6 the first mileage row gets 7.
        Try
            m_UploadOptions.ErrorLog.WriteDebugMessage(My.Resources.RES_MLG_BEGIN, System.Reflection.MethodBase.GetCurrentMethod.Name)

            Dim MilRec As MileageRecord
            Dim oSegment As Segment
            Dim HasMileRecords As Boolean
            Dim MileCommand As OdbcCommand

            'Validate that Every Mileage record has a Vaild Charge Code and Costcost center, store number and customer class.

            For Each SRSegment As Segment In sr.Segments
                If SRSegment.MileageRecords.Count > 0 Then
                    HasMileRecords = True

                    'put a complete store number /cost center/ customer class combo on each segment.  And all the operations below them
                    GetStoreDetails(SRSegment, sr.WorkOrderNumber)

                    'and then put the segments values on each of the operations that come under it,
                    'this way we have data on each operation to check the mileage records against.
                    If SRSegment.OperationNumber = String.Empty Then
                        ' Unlike the misc pass, this copies the segment's cost center and store
                        ' onto its operations even when they already have values.
                        For Each oSegment In sr.Segments
                            If oSegment.Number = SRSegment.Number And oSegment.OperationNumber <> String.Empty Then
                                oSegment.CostCenter = SRSegment.CostCenter
                                oSegment.StoreNo = SRSegment.StoreNo
                                oSegment.MiscCustomerClass = SRSegment.MiscCustomerClass
                            End If
                        Next
                    End If

                    If IsCancelled() = True Then
                        Throw New UploadCancelException(My.Resources.RES_UPLOAD_USER_CANCELLED)
                    End If

                    'lets make sure that the complete store # + costcenter + storecustclass passes
                    For Each MilRec In SRSegment.MileageRecords

                        'Check the Charge Code by itself.
                        If ValidateChargeCode(MilRec.ChargeCode) = False Then
                            m_UploadOptions.ErrorLog.WriteValidateMessage(String.Format(My.Resources.RES_CRG_NOT_FOUND, MilRec.ChargeCode), _
                                My.Resources.RES_CHARGE_CODE, MilRec.ChargeCode)
                            Return False
                        End If

                        If IsCancelled() = True Then
                            Throw New UploadCancelException(My.Resources.RES_UPLOAD_USER_CANCELLED)
                        End If

                        If ValidateChargeCode(MilRec.ChargeCode, SRSegment.CostCenter, SRSegment.StoreNo, SRSegment.MiscCustomerClass) = False Then
                            m_UploadOptions.ErrorLog.WriteValidateMessage(String.Format(My.Resources.RES_CRG_COMBINATION_NOT_FOUND, MilRec.ChargeCode, SRSegment.CostCenter, SRSegment.StoreNo, SRSegment.MiscCustomerClass), String.Empty, String.Empty)
                            Return False
                        End If

                        If IsCancelled() = True Then
                            Throw New UploadCancelException(My.Resources.RES_UPLOAD_USER_CANCELLED)
                        End If
                    Next
                End If
            Next

            If HasMileRecords = False Then
                m_UploadOptions.ErrorLog.WriteDebugMessage(My.Resources.RES_MLG_NO_RECORDS, System.Reflection.MethodBase.GetCurrentMethod.Name)
                Return True
            End If

            m_UploadOptions.ErrorLog.WriteDebugMessage("Creating Mileage Insert Command", System.Reflection.MethodBase.GetCurrentMethod.Name)

            Dim MileSeqCommand As OdbcCommand
            Dim MileSeqNoObject As Object
            Dim MileSeqNo As Integer

            For Each SRSegment As Segment In sr.Segments
                If SRSegment.MileageRecords.Count > 0 Then
                    'Setup the next sequence number
                    MileSeqCommand = CreateMiscSeqNoCommand()

                    With MileSeqCommand.Parameters("@WONO")
                        .Value = sr.WorkOrderNumber
                    End With
                    With MileSeqCommand.Parameters("@WOSGNO")
                        .Value = SRSegment.Number
                    End With

                    MileSeqNoObject = MileSeqCommand.ExecuteScalar
                    If IsDBNull(MileSeqNoObject) Then
                        MileSeqNo = 0
                    Else
                        MileSeqNo = Convert.ToInt32(MileSeqNoObject)
                    End If

                End If

                If IsCancelled() = True Then
                    Throw New UploadCancelException(My.Resources.RES_UPLOAD_USER_CANCELLED)
                End If


                For Each MilRec In SRSegment.MileageRecords

                    MileSeqNo = MileSeqNo + 1
                    MileCommand = CreateMiscCostInsertCommand()

                    MileCommand.Parameters("@WONO").Value = sr.WorkOrderNumber
                    MileCommand.Parameters("@WOSGNO").Value = SRSegment.Number
                    MileCommand.Parameters("@WOOPNO").Value = IIf(SRSegment.OperationNumber = String.Empty, DOUBLE_SPACE, SRSegment.OperationNumber)
                    MileCommand.Parameters("@CGCD").Value = MilRec.ChargeCode
                    MileCommand.Parameters("@SQNO1").Value = MileSeqNo
                    ' Mileage rows carry no cost. The distance goes into the quantity column and
                    ' the vehicle number into VHNO.
                    MileCommand.Parameters("@UNCS").Value = 0
                    MileCommand.Parameters("@PROVI").Value = SINGLE_SPACE
                    MileCommand.Parameters("@CUNO").Value = m_CustomerNo
                    MileCommand.Parameters("@EPIDNO").Value = MilRec.EmployeeId
                    MileCommand.Parameters("@QTY5").Value = MilRec.Distance.ToString
                    MileCommand.Parameters("@PONO").Value = m_PurchaseOrderNo
                    MileCommand.Parameters("@VHNO").Value = MilRec.Vehicle
                    MileCommand.Parameters("@CSCC").Value = SRSegment.CostCenter
                    MileCommand.Parameters("@STN1").Value = m_StoreNum
                    MileCommand.Parameters("@TRXCD").Value = "74"
                    MileCommand.Parameters("@DOCDT8").Value = FormatDBSDate(MilRec.MileageDate)
                    MileCommand.Parameters("@LSMN8").Value = FormatDBSDate(Now)

                    MileCommand.ExecuteScalar()
                    If IsCancelled() = True Then
                        Throw New UploadCancelException(My.Resources.RES_UPLOAD_USER_CANCELLED)
                    End If

                Next MilRec

            Next

            m_UploadOptions.ErrorLog.WriteDebugMessage(My.Resources.RES_MLG_SUCCESS, System.Reflection.MethodBase.GetCurrentMethod.Name)
            Return True
        Catch ex As System.Exception
            m_UploadOptions.ErrorLog.WriteErrorMessage(My.Resources.RES_MLG_ERROR, System.Reflection.MethodBase.GetCurrentMethod.Name, String.Empty)
            m_UploadOptions.ErrorLog.WriteErrorMessage(ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.StackTrace)
            Return False
        End Try
    End Function

    '------------------------------------------------------------------------------------------------------------------------------------------
    'Update the Segment Totals
    '------------------------------------------------------------------------------------------------------------------------------------------
    Private Function UpdateSegmentTotals(ByVal sr As ServiceReport) As Boolean
        ' For each entry, recounts misc rows and note rows stored at exactly that segment or
        ' operation key and writes the counts into the segment or operation counter columns.
        Dim MscCommand As OdbcCommand
        Dim MscRes As Object
        Dim MscCount As Integer

        Try
            m_UploadOptions.ErrorLog.WriteDebugMessage(My.Resources.RES_SEG_TOTAL_UPDATE, System.Reflection.MethodBase.GetCurrentMethod.Name)

            For Each SRSegment As Segment In sr.Segments
                'Do the Misc Work
                If (m_UploadOptions.MileageUpload <> UploadOptions.DBSMileageUpload.DBSNoMileage) Or _
                    (m_UploadOptions.MiscellaneousUpload <> UploadOptions.DBSMiscUpload.DBSNoMisc) Then
                    ' Misc counts are refreshed when either misc or mileage was uploaded, because
                    ' both write to the misc table.
                    MscCommand = CreateMiscCountSelectCommand()
                    With MscCommand.Parameters("@WONO")
                        .Value = sr.WorkOrderNumber
                    End With
                    With MscCommand.Parameters("@WOSGNO")
                        .Value = SRSegment.Number
                    End With
                    With MscCommand.Parameters("@WOOPNO")
                        ' A segment entry counts only rows whose operation key is the blank value,
                        ' so rows filed under its operations are not added to the segment's own
                        ' counter.
                        .Value = IIf(SRSegment.OperationNumber = String.Empty, DOUBLE_SPACE, SRSegment.OperationNumber)
                    End With

                    MscRes = MscCommand.ExecuteScalar()

                    If IsDBNull(MscRes) = True Then
                        MscCount = 0
                    Else
                        MscCount = Convert.ToInt32(MscRes)
                    End If

                    'Don't care about 0 records
                    If MscCount > 0 Then
                        If SRSegment.OperationNumber = String.Empty Then
                            MscCommand = CreateSegmentMiscCountUpdateCommand()
                            With MscCommand.Parameters("@MCRCCT")
                                .Value = MscCount
                            End With
                            With MscCommand.Parameters("@WONO")
                                .Value = sr.WorkOrderNumber
                            End With
                            With MscCommand.Parameters("@WOSGNO")
                                .Value = SRSegment.Number
                            End With
                        Else
                            MscCommand = CreateOperationMiscCountUpdateCommand()
                            With MscCommand.Parameters("@MCRCCT")
                                .Value = MscCount
                            End With
                            With MscCommand.Parameters("@WONO")
                                .Value = sr.WorkOrderNumber
                            End With
                            With MscCommand.Parameters("@WOSGNO")
                                .Value = SRSegment.Number
                            End With
                            With MscCommand.Parameters("@WOOPNO")
                                .Value = SRSegment.OperationNumber
                            End With
                        End If
                        MscCommand.ExecuteNonQuery()
                    End If
                End If

                If IsCancelled() = True Then
                    Throw New UploadCancelException(My.Resources.RES_UPLOAD_USER_CANCELLED)
                End If

                'Do the Notes
                If m_UploadOptions.NotesSetting <> UploadOptions.DBSNotesUpload.DBSNoNotes Then
                    MscCommand = CreateNotesCountSelectCommand()

                    With MscCommand.Parameters("@WONO")
                        .Value = sr.WorkOrderNumber
                    End With
                    With MscCommand.Parameters("@WOSGNO")
                        .Value = SRSegment.Number
                    End With
                    With MscCommand.Parameters("@WOOPNO")
                        .Value = IIf(SRSegment.OperationNumber = String.Empty, DOUBLE_SPACE, SRSegment.OperationNumber)
                    End With

                    MscRes = MscCommand.ExecuteScalar()
                    If IsCancelled() = True Then
                        Throw New UploadCancelException(My.Resources.RES_UPLOAD_USER_CANCELLED)
                    End If

                    If IsDBNull(MscRes) = True Then
                        MscCount = 0
                    Else
                        MscCount = Convert.ToInt32(MscRes)
                    End If

                    'Don't care about 0 records
                    If MscCount > 0 Then
                        If SRSegment.OperationNumber = String.Empty Then
                            MscCommand = CreateSegmentNotesCountUpdateCommand()
                            With MscCommand.Parameters("@NONOTE")
                                .Value = MscCount
                            End With
                            With MscCommand.Parameters("@WONO")
                                .Value = sr.WorkOrderNumber
                            End With
                            With MscCommand.Parameters("@WOSGNO")
                                .Value = SRSegment.Number
                            End With
                        Else
                            MscCommand = CreateOperationNotesCountUpdateCommand()
                            With MscCommand.Parameters("@NONOTE")
                                .Value = MscCount
                            End With
                            With MscCommand.Parameters("@WONO")
                                .Value = sr.WorkOrderNumber
                            End With
                            With MscCommand.Parameters("@WOSGNO")
                                .Value = SRSegment.Number
                            End With
                            With MscCommand.Parameters("@WOOPNO")
                                .Value = SRSegment.OperationNumber
                            End With
                        End If
                        MscCommand.ExecuteNonQuery()
                    End If
                End If
            Next

            m_UploadOptions.ErrorLog.WriteDebugMessage(My.Resources.RES_SEG_TOTAL_SUCCESS, System.Reflection.MethodBase.GetCurrentMethod.Name)
            Return True

        Catch ex As Exception
            m_UploadOptions.ErrorLog.WriteErrorMessage(My.Resources.RES_SEG_TOTAL_ERROR, System.Reflection.MethodBase.GetCurrentMethod.Name, String.Empty)
            m_UploadOptions.ErrorLog.WriteErrorMessage(ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.StackTrace)
            Return False
        End Try


    End Function

    ''' <summary>
    ''' Recounts the note rows at the work-order level, with blank segment and operation keys, and
    ''' writes the count into the header's NONOTE. That includes the lettered instruction lines as
    ''' well as numbered notes.
    ''' </summary>
    Private Function UpdateHeaderTotals(ByVal sr As ServiceReport) As Boolean
        Dim MscCommand As OdbcCommand
        Dim MscRes As Object
        Dim MscCount As Integer

        Try
            m_UploadOptions.ErrorLog.WriteDebugMessage(My.Resources.RES_HDR_NOTES_UPDATE, System.Reflection.MethodBase.GetCurrentMethod.Name)

            'Do the Notes
            MscCommand = CreateNotesCountSelectCommand()
            With MscCommand.Parameters("@WONO")
                .Value = sr.WorkOrderNumber
            End With
            With MscCommand.Parameters("@WOSGNO")
                .Value = DOUBLE_SPACE
            End With
            With MscCommand.Parameters("@WOOPNO")
                .Value = DOUBLE_SPACE
            End With

            MscRes = MscCommand.ExecuteScalar()

            If IsDBNull(MscRes) = True Then
                MscCount = 0
            Else
                MscCount = Convert.ToInt32(MscRes)
            End If
            If IsCancelled() = True Then
                Throw New UploadCancelException(My.Resources.RES_UPLOAD_USER_CANCELLED)
            End If

            'Don't care about 0 records
            If MscCount > 0 Then
                MscCommand = CreateWorkOrderNotesCountUpdateCommand()
                With MscCommand.Parameters("@NONOTE")
                    .Value = MscCount
                End With
                With MscCommand.Parameters("@WONO")
                    .Value = sr.WorkOrderNumber
                End With
                MscCommand.ExecuteNonQuery()

            End If

            m_UploadOptions.ErrorLog.WriteDebugMessage(My.Resources.RES_HDR_NOTES_SUCCESS, System.Reflection.MethodBase.GetCurrentMethod.Name)
            If IsCancelled() = True Then
                Throw New UploadCancelException(My.Resources.RES_UPLOAD_USER_CANCELLED)
            End If

            Return True

        Catch ex As Exception
            m_UploadOptions.ErrorLog.WriteErrorMessage(My.Resources.RES_HDR_TOTAL_ERROR, System.Reflection.MethodBase.GetCurrentMethod.Name, String.Empty)
            m_UploadOptions.ErrorLog.WriteErrorMessage(ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.StackTrace)
            Return False
        End Try
    End Function

    '------------------------------------------------------------------------------------------------------------------------------------------
    'Check if the Import has been cancelled
    '------------------------------------------------------------------------------------------------------------------------------------------
    Private Function IsCancelled() As Boolean
        ' Asks the user to confirm only when CancelUpload raised the flag. The flag is cleared
        ' whichever answer is given, so after "No" the upload goes on and another CancelUpload is
        ' needed to ask again. With the flag down the function ends without a Return and yields
        ' False. MsgBox runs on the calling thread.
        If m_IsCancelled = True Then
            If MsgBox("Are you sure you want to cancel?", MsgBoxStyle.YesNo, "Cancel Upload") = MsgBoxResult.Yes Then
                m_IsCancelled = False
                Return True
            Else
                m_IsCancelled = False
                Return False
            End If
        End If
    End Function

    '------------------------------------------------------------------------------------------------------------------------------------------
    'Get the Store Details
    '------------------------------------------------------------------------------------------------------------------------------------------
    Private Sub GetStoreDetails(ByRef oSeg As Segment, ByVal WorkOrder As String)
        ' Fills an entry's cost center, store number and customer class. An operation with neither
        ' cost center nor store reads them from the operation table. A segment with all three
        ' empty reads them from the segment table. Afterwards a still-empty store or class falls
        ' back to the header values. Cost center has no fallback.
        Dim oCommand As OdbcCommand = Nothing
        'pulls the store number and misc charges if the segment has them, but if any of them are missing, the operation will have them all,
        ' so just overwrite everything. if all the store info is there pull it and don't overwrite anything
        Dim oReader As OdbcDataReader
        If Not oSeg.OperationNumber = String.Empty Then
            If (oSeg.CostCenter.Length = 0) And (oSeg.StoreNo.Length = 0) Then
                oCommand = CreateOperationStoreSelectCommand()
                'There is no Misc Customer Class in this table
                With oCommand.Parameters("@WONO")
                    .Value = WorkOrder
                End With
                With oCommand.Parameters("@WOSGNO")
                    .Value = oSeg.Number
                End With
                With oCommand.Parameters("@WOOPNO")
                    .Value = oSeg.OperationNumber
                End With
                oReader = oCommand.ExecuteReader
                If oReader.Read Then
                    ' Convert.ToString turns DBNull into an empty string, so null columns leave
                    ' the fields empty and the fallbacks below still apply.
                    oSeg.CostCenter = Convert.ToString(oReader("CSCC")).Trim
                    oSeg.StoreNo = Convert.ToString(oReader("STN1")).Trim
                End If
                If oReader.IsClosed = False Then
                    oReader.Close()
                End If
            End If
        Else
            'If Segment but no records from the operation table, fill With default store number and customer class (Above) also get misc charges
            If (oSeg.CostCenter.Length = 0) And (oSeg.StoreNo.Length = 0) And (oSeg.MiscCustomerClass.Length = 0) Then
                oCommand = CreateSegmentStoreSelectCommand()

                With oCommand.Parameters("@WONO")
                    .Value = WorkOrder
                End With
                With oCommand.Parameters("@WOSGNO")
                    .Value = oSeg.Number
                End With
                oReader = oCommand.ExecuteReader
                ' A segment missing from the table leaves the fields empty for the fallbacks
                ' below.
                If oReader.HasRows Then
                    If oReader.Read Then
                        If Not IsDBNull(oReader("CSCC")) Then
                            oSeg.CostCenter = oReader("CSCC").ToString.Trim
                        End If
                        If Not IsDBNull(oReader("STN1")) Then
                            oSeg.StoreNo = oReader("STN1").ToString.Trim
                        End If
                        If Not IsDBNull(oReader("MCCC")) Then
                            oSeg.MiscCustomerClass = oReader("MCCC").ToString.Trim
                        End If
                    End If
                End If
                If oReader.IsClosed = False Then
                    oReader.Close()
                End If
            End If
        End If
        'If oSeg still doesnt have all the store info give it the default of Work order level, Also give it the default misc charges
        If oSeg.StoreNo.Length = 0 Then
            oSeg.StoreNo = m_StoreNum
        End If

        If oSeg.MiscCustomerClass.Length = 0 Then
            oSeg.MiscCustomerClass = m_MiscCustomerClass
        End If
    End Sub

    '------------------------------------------------------------------------------------------------------------------------------------------
    'Download information from the DBS
    '------------------------------------------------------------------------------------------------------------------------------------------
    Public Function Download(ByVal sWorkOrderNumber As String, ByVal SR As ServiceReport) As Boolean
        ' Fills SR from an open work order: header fields, then segments and operations, then
        ' instructions, then parts, then the dealer code. It returns False when the DSN is blank,
        ' the connection fails, or the work order is missing, not open, or has no store. No
        ' transaction is started here; the commands attach whatever m_Trans holds.
        Dim woCommand As OdbcCommand = Nothing
        Dim woParameter As OdbcParameter
        Dim woReader As OdbcDataReader = Nothing

        Try
            m_UploadOptions.ErrorLog.WriteDebugMessage(My.Resources.RES_WO_DOWNLOAD_BEGIN, System.Reflection.MethodBase.GetCurrentMethod.Name)

            'Get the Work Order Database.
            If m_UploadOptions.DSN = "" Then
                m_UploadOptions.ErrorLog.WriteValidateMessage(My.Resources.RES_DBS_NO_DATABASE & Space(1) & _
                    My.Resources.RES_DBS_CHECK_SETTINGS, String.Empty, String.Empty)
                Return False
            End If

            'Connect to DBS Database.
            If ConnectToDBS() = False Then
                Return False
            End If

            m_UploadOptions.ErrorLog.WriteInformationMessage(My.Resources.RES_DBS_CONNECTION_SUCCESS)
            Try

                woCommand = CreateWorkOrderSelectCommand()
                woParameter = woCommand.Parameters("@WONO")
                woParameter.Value = sWorkOrderNumber
                ' SingleRow tells the driver that at most one header row is wanted.
                woReader = woCommand.ExecuteReader(CommandBehavior.SingleRow)

                'see if anything was returned
                If woReader.Read = False Then
                    woReader.Close()
                    m_UploadOptions.ErrorLog.WriteValidateMessage(My.Resources.RES_WO_NOT_FOUND_DBS, My.Resources.modConstants_HC_WORKORDER, sWorkOrderNumber)
                    m_UploadOptions.ErrorLog.WriteInformationMessage(My.Resources.RES_SR_CHECK_DBS)
                    m_UploadOptions.ErrorLog.WriteInformationMessage(My.Resources.RES_DBS_INCORRECT_ODBC)

                    Return False
                End If

                m_UploadOptions.ErrorLog.WriteInformationMessage(My.Resources.RES_WO_VALIDATED)
                ' The status is compared without trimming here, so only an exact "O" counts as
                ' open.
                If Convert.ToString(woReader("ACTI")) <> "O" Then
                    woReader.Close()
                    m_UploadOptions.ErrorLog.WriteValidateMessage(My.Resources.RES_WO_DOWNLOAD_INVOICED, String.Empty, String.Empty)
                    m_UploadOptions.ErrorLog.WriteWarningMessage(My.Resources.RES_SR_CHECK_DBS)

                    Return False
                End If

                m_StoreNum = Convert.ToString(woReader("STNO")).PadLeft(DBS_STNO_LENGTH, "0")

                If Convert.ToString(woReader("STNO")).Trim = String.Empty Then
                    woReader.Close()
                    m_UploadOptions.ErrorLog.WriteValidateMessage(My.Resources.RES_WO_BRANCH_NOT_ASSIGNED & Space(1) & _
                        My.Resources.RES_WO_BRANCH_SHOULDBE_ASSIGNED, String.Empty, String.Empty)

                    Return False
                End If

                m_UploadOptions.ErrorLog.WriteInformationMessage(My.Resources.RES_STORE_VALIDATED)

                SR.WorkOrderNumber = sWorkOrderNumber
                SR.CabType = Convert.ToString(woReader("CABTY1")).Trim
                SR.Customer = Convert.ToString(woReader("CUNM")).Trim
                SR.PromiseDate = modParseText.FormatDBSDate(Convert.ToString(woReader("PRMDT8")))

                SR.CustomerEqNo = Convert.ToString(woReader("CUEQNO")).Trim
                SR.Manufacturer = Convert.ToString(woReader("EQMFCD")).Trim
                ' Only the manufacturer code "AA" maps to a fixed display name. Every other code
                ' leaves the manufacturer empty.
                If SR.Manufacturer = "AA" Then
                    SR.Manufacturer = "Bellatec Inc.,"
                Else
                    SR.Manufacturer = ""
                End If

                SR.SerialNo = Convert.ToString(woReader("EQMFSN")).Trim
                Dim sSerialTemp As String
                Dim i As Integer
                ' Leading zeros are removed one at a time. Setting i to the length ends the loop
                ' at the first non-zero character. For example "000123" becomes "123", and "0000"
                ' becomes empty, since the loop allows one more pass than the string has
                ' characters.
                sSerialTemp = SR.SerialNo
                m_UploadOptions.ErrorLog.WriteDebugMessage("Serial Number: '" & SR.SerialNo & "'", "Download")
                'Strip the leading zeros from the serial number
                If sSerialTemp.Length > 0 Then
                    For i = 0 To SR.SerialNo.Length
                        If sSerialTemp.Length > 0 AndAlso sSerialTemp.Substring(0, 1) = "0" Then
                            sSerialTemp = sSerialTemp.Substring(1, sSerialTemp.Length - 1)
                        Else
                            i = SR.SerialNo.Length
                        End If
                    Next
                End If
                m_UploadOptions.ErrorLog.WriteDebugMessage("New Serial Number: '" & sSerialTemp & "'", "Download")
                SR.SerialNo = sSerialTemp
                SR.Model = Convert.ToString(woReader("EQMFMD")).Trim

                woReader.Close()
                ' The header has no separate in, out or service dates here, so all three take the
                ' promise date.
                SR.InDate = SR.PromiseDate
                SR.OutDate = SR.PromiseDate
                SR.ServiceDate = SR.PromiseDate

                ' Segments must be loaded first, because instructions and parts are attached by
                ' walking SR.Segments. The Boolean results of the three calls are not checked.
                DownloadSegments(SR)
                DownloadInstructions(SR)
                DownloadParts(SR)

                FindDealerCode()

                SR.DealerCode = m_DealerCode
            Catch ex As Exception
                If Not woReader Is Nothing Then
                    If woReader.IsClosed = False Then
                        woReader.Close()
                    End If
                End If
                m_UploadOptions.ErrorLog.WriteErrorMessage(ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.StackTrace)
                Return False
            End Try

            m_UploadOptions.ErrorLog.WriteInformationMessage(My.Resources.RES_WO_DOWNLOAD_SUCCESS)
            Return True
        Catch ex As Exception
            m_UploadOptions.ErrorLog.WriteErrorMessage(My.Resources.RES_WO_DOWNLOAD_ERROR, System.Reflection.MethodBase.GetCurrentMethod.Name, String.Empty)
            m_UploadOptions.ErrorLog.WriteErrorMessage(ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.StackTrace)
            Return False
        End Try
    End Function

    '------------------------------------------------------------------------------------------------------------------------------------------
    'Download Part Information from the DBS
    '------------------------------------------------------------------------------------------------------------------------------------------
    Private Function DownloadParts(ByVal SR As ServiceReport) As Boolean
        ' Adds each part row of the work order to the part collection of every entry whose Number
        ' equals the part's segment. Operation entries share their segment's Number, so a part is
        ' added to the segment and also to each of its operations. A work order with no parts
        ' returns False.
        Dim oCommand As OdbcCommand
        Dim oReader As OdbcDataReader = Nothing

        Try
            Dim Seg As Segment
            Dim newpartrec As PartRecord
            Dim partno As String
            Dim partname As String
            Dim segno As String
            Dim sSMCS As String
            Dim iSegment As Integer
            Dim sOrderID As String
            Dim sORQY As String
            m_UploadOptions.ErrorLog.WriteDebugMessage("Downloading Parts", System.Reflection.MethodBase.GetCurrentMethod.Name)

            oCommand = CreatePartsSelectCommand()
            oCommand.Parameters("@WONO").Value = SR.WorkOrderNumber

            oReader = oCommand.ExecuteReader
            If oReader.HasRows = False Then
                If oReader.IsClosed = False Then
                    oReader.Close()
                End If
                Return False
            Else
                ' Rows arrive ordered by segment and then by RFDCNO, so parts are added to each
                ' collection in that order.
                Do While oReader.Read

                    'get each part from the parts table
                    sOrderID = Convert.ToString(oReader.Item("RFDCNO")).Trim

                    ' Convert.ToString never returns Nothing for a column value, so every row
                    ' passes this test.
                    If sOrderID IsNot Nothing Then

                        segno = Convert.ToString(oReader.Item("WOSGNO")).Trim

                        partno = Convert.ToString(oReader.Item("PANO20")).Trim

                        partname = Convert.ToString(oReader.Item("DS18")).Trim

                        sORQY = Convert.ToString(oReader.Item("ORQY")).Trim

                        sSMCS = ""

                        ' iSegment follows Seg's 1-based position in SR.Segments, so
                        ' SR.Segments(iSegment) is the entry the For Each is on. It advances on
                        ' every pass, matched or not.
                        iSegment = 1

                        For Each Seg In SR.Segments
                            'Does the segments number match the part's segment

                            If segno = Seg.Number Then
                                'Add new part to the part collection
                                newpartrec = SR.Segments(iSegment).PartRecords.Add("")
                                'Transfer data into the part collection
                                newpartrec.OrderId = sOrderID
                                newpartrec.PartName = partname
                                newpartrec.PartNo = partno
                                newpartrec.Quantity = sORQY
                                newpartrec.SMCS = sSMCS

                            End If
                            iSegment = iSegment + 1
                        Next
                    End If

                Loop
            End If

            oReader.Close()
            m_UploadOptions.ErrorLog.WriteDebugMessage("Parts Download Success", System.Reflection.MethodBase.GetCurrentMethod.Name)
            Return True

        Catch ex As Exception
            If oReader IsNot Nothing AndAlso oReader.IsClosed = False Then
                oReader.Close()
            End If
            m_UploadOptions.ErrorLog.WriteErrorMessage(My.Resources.RES_PARTS_DOWNLOAD_ERROR, System.Reflection.MethodBase.GetCurrentMethod.Name, String.Empty)
            m_UploadOptions.ErrorLog.WriteErrorMessage(ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.StackTrace)
            Return False
        End Try
    End Function

    '------------------------------------------------------------------------------------------------------------------------------------------
    'Download table information about Segment information
    '------------------------------------------------------------------------------------------------------------------------------------------
    Private Function DownloadSegments(ByVal SR As ServiceReport) As Boolean

        ' Adds a segment entry for each valid segment row, followed at once by an entry for each
        ' valid operation of that segment. An operation entry keeps its parent's Number and sets
        ' OperationNumber. The upload methods rely on this layout to tell segments from
        ' operations.
        Dim Oscommand As OdbcCommand
        Dim oSReader As OdbcDataReader = Nothing
        Dim oReader As OdbcDataReader = Nothing
        'Get each segment for this work order number and each operation of the segment

        'Create segments
        Try
            Dim Seg As Segment
            Dim Op As Segment
            m_UploadOptions.ErrorLog.WriteDebugMessage(My.Resources.RES_SEG_DOWNLOAD_BEGIN, System.Reflection.MethodBase.GetCurrentMethod.Name)

            Oscommand = CreateSegmentSelectCommand()
            Oscommand.Parameters("@WONO").Value = SR.WorkOrderNumber

            oSReader = Oscommand.ExecuteReader
            If oSReader.HasRows = False Then
                oSReader.Close()
                Return False
            Else
                Do While oSReader.Read() = True
                    Dim sSegNo As String = Convert.ToString(oSReader.Item("WOSGNO"))
                    ' A segment number that is not alphanumeric, or whose trimmed length differs
                    ' from DBS_SEGMENT_LENGTH, is logged and skipped together with its operations.
                    If modParseText.IsAlphaNumeric(sSegNo) = False Then
                        m_UploadOptions.ErrorLog.WriteWarningMessage(String.Format(My.Resources.RES_SEG_INVALID, sSegNo))
                    ElseIf sSegNo.Trim.Length <> DBS_SEGMENT_LENGTH Then
                        m_UploadOptions.ErrorLog.WriteWarningMessage(String.Format(My.Resources.RES_SEG_SKIPPED, sSegNo.Trim))
                        m_UploadOptions.ErrorLog.WriteWarningMessage(String.Format(My.Resources.RES_SEG_LENGTH_INVALID, sSegNo.Trim))
                    Else
                        Seg = SR.Segments.Add("")

                        Seg.Number = Convert.ToString(oSReader.Item("WOSGNO")).Trim
                        Seg.JobCode = Convert.ToString(oSReader.Item("JBCD")).Trim
                        Seg.JobDescription = Convert.ToString(oSReader.Item("JBCDDS")).Trim
                        Seg.ComponentCode = Convert.ToString(oSReader.Item("CPTCD")).Trim
                        Seg.ComponentDescription = Convert.ToString(oSReader.Item("CPTCDD")).Trim

                        m_UploadOptions.ErrorLog.WriteDebugMessage(String.Format(My.Resources.RES_OP_DOWNLOAD_BEGIN, Seg.Number), System.Reflection.MethodBase.GetCurrentMethod.Name)

                        'Get operations for this segment
                        Oscommand = CreateOperationSelectCommand()
                        Oscommand.Parameters("@WONO").Value = SR.WorkOrderNumber
                        Oscommand.Parameters("@WOSGNO").Value = Seg.Number

                        ' The operation reader is opened while the segment reader is still open on
                        ' the same connection, so the ODBC driver must allow two open result sets.
                        oReader = Oscommand.ExecuteReader

                        If oReader.HasRows Then
                            Do While oReader.Read = True
                                Dim sOpNo As String = Convert.ToString(oReader.Item("WOOPNO"))
                                ' Operations are filtered the same way, with DBS_OPERATION_LENGTH
                                ' as the required length.
                                If modParseText.IsAlphaNumeric(sOpNo) = False Then
                                    m_UploadOptions.ErrorLog.WriteWarningMessage(String.Format(My.Resources.RES_OPR_INVALID, sOpNo))
                                ElseIf sOpNo.Trim.Length <> DBS_OPERATION_LENGTH Then
                                    m_UploadOptions.ErrorLog.WriteWarningMessage(String.Format(My.Resources.RES_OP_SKIPPED, sOpNo.Trim))
                                    m_UploadOptions.ErrorLog.WriteWarningMessage(String.Format(My.Resources.RES_OP_LENGTH_INVALID, sOpNo.Trim))

                                Else
                                    'the operation is added as a child of the segment that is currently being downloaded
                                    Op = SR.Segments.Add("")

                                    Op.Number = Seg.Number
                                    Op.OperationNumber = Convert.ToString(oReader.Item("WOOPNO")).Trim
                                    Op.JobCode = Convert.ToString(oReader.Item("JBCD")).Trim
                                    Op.JobDescription = Convert.ToString(oReader.Item("JBCDDS")).Trim
                                    Op.ComponentCode = Convert.ToString(oReader.Item("CPTCD")).Trim
                                    Op.ComponentDescription = Convert.ToString(oReader.Item("CPTCDD")).Trim

                                End If
                            Loop
                            m_UploadOptions.ErrorLog.WriteDebugMessage(My.Resources.RES_OP_DOWNLOAD_SUCCESS, System.Reflection.MethodBase.GetCurrentMethod.Name)
                        End If
                        oReader.Close()
                    End If
                Loop
            End If

            oSReader.Close()

            m_UploadOptions.ErrorLog.WriteDebugMessage(My.Resources.RES_SEG_DOWNLOAD_SUCCESS, System.Reflection.MethodBase.GetCurrentMethod.Name)
            Return True
        Catch ex As Exception
            If oSReader IsNot Nothing AndAlso oSReader.IsClosed = False Then
                oSReader.Close()
            End If
            m_UploadOptions.ErrorLog.WriteErrorMessage(My.Resources.RES_SEG_DOWNLOAD_ERROR, System.Reflection.MethodBase.GetCurrentMethod.Name, String.Empty)
            m_UploadOptions.ErrorLog.WriteErrorMessage(ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.StackTrace)
            Return False
        End Try

    End Function

    '------------------------------------------------------------------------------------------------------------------------------------------
    'Download Segment Instructions and Instructions for operations
    '------------------------------------------------------------------------------------------------------------------------------------------
    Private Function DownloadInstructions(ByVal SR As ServiceReport) As Boolean
        ' Reads instruction lines, the notes lettered WWW to ZZZ, first for the work order and
        ' then for each entry. The lines are joined in line-code order, each followed by a space,
        ' so a non-empty result ends with a space.
        Dim oCommand As OdbcCommand
        Dim oReader As OdbcDataReader
        Dim oSeg As Segment
        Dim sIns As String

        Try
            'Get the work order instruction from the notes table

            m_UploadOptions.ErrorLog.WriteDebugMessage(My.Resources.RES_INS_DOWNLOAD_BEGIN, System.Reflection.MethodBase.GetCurrentMethod.Name)

            oCommand = CreateNotesSelectCommand()

            oCommand.Parameters("@WONO").Value = SR.WorkOrderNumber
            ' Blank segment and operation keys select the work-order-level instructions.
            oCommand.Parameters("@WOSGNO").Value = DOUBLE_SPACE
            oCommand.Parameters("@WOOPNO").Value = DOUBLE_SPACE

            oReader = oCommand.ExecuteReader
            sIns = String.Empty
            If oReader.HasRows = True Then
                Do While oReader.Read
                    If Not IsDBNull(oReader.Item("NTDA")) Then
                        sIns = sIns & oReader.Item("NTDA").ToString.Trim & " "
                    End If
                Loop
            End If
            SR.Instructions = sIns
            If oReader.IsClosed = False Then
                oReader.Close()
            End If

            'Now get instructions for a segment
            For Each oSeg In SR.Segments
                oCommand = CreateNotesSelectCommand()
                oCommand.Parameters("@WONO").Value = SR.WorkOrderNumber
                oCommand.Parameters("@WOSGNO").Value = oSeg.Number
                ' A segment entry reads its own lines with the blank operation key, and an
                ' operation reads the lines at its own key.
                oCommand.Parameters("@WOOPNO").Value = IIf(oSeg.OperationNumber.Length = 0, DOUBLE_SPACE, oSeg.OperationNumber)

                oReader = oCommand.ExecuteReader
                sIns = String.Empty
                If oReader.HasRows = True Then
                    Do While oReader.Read
                        If Not IsDBNull(oReader.Item("NTDA")) Then
                            sIns = sIns & oReader.Item("NTDA").ToString.Trim & " "
                        End If
                    Loop
                End If
                oSeg.Instruction = sIns
                oReader.Close()
            Next
            ' Each reader is already closed inside the loop. This last check covers the header
            ' reader when SR.Segments is empty.
            If oReader.IsClosed = False Then
                oReader.Close()
            End If
            m_UploadOptions.ErrorLog.WriteDebugMessage(My.Resources.RES_INS_DOWNLOAD_SUCCESS, System.Reflection.MethodBase.GetCurrentMethod.Name)
            Return True

        Catch ex As Exception
            m_UploadOptions.ErrorLog.WriteDebugMessage(My.Resources.RES_INS_DOWNLOAD_ERROR, System.Reflection.MethodBase.GetCurrentMethod.Name)
            m_UploadOptions.ErrorLog.WriteErrorMessage(ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.StackTrace)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Looks up the dealer for the store in m_StoreNum and stores dealer number plus store suffix
    ''' in m_DealerCode. For example "D1" and "05" give "D105". It returns False when the store
    ''' number is empty, the store has no dealer row, or the query fails.
    ''' </summary>
    Private Function FindDealerCode() As Boolean
        Dim oCommand As OdbcCommand
        Dim oReader As OdbcDataReader = Nothing

        Try
            'get the dealer code of the store
            If m_StoreNum = String.Empty Then
                m_UploadOptions.ErrorLog.WriteDebugMessage(My.Resources.RES_STORE_EMPTY, System.Reflection.MethodBase.GetCurrentMethod.Name)
                Return False
            End If

            m_UploadOptions.ErrorLog.WriteDebugMessage(My.Resources.RES_DLR_RETRIEVESTART, System.Reflection.MethodBase.GetCurrentMethod.Name)
            ' Cleared before the query, so any failure below leaves an empty dealer code, not one
            ' left over from an earlier call.
            m_DealerCode = String.Empty

            oCommand = CreateDealerCodeSelectCommand()
            oCommand.Parameters("@STNO").Value = m_StoreNum
            oReader = oCommand.ExecuteReader

            If oReader.HasRows = False Then
                oReader.Close()
                Return False
            End If

            If oReader.Read Then
                m_DealerCode = Convert.ToString(oReader.Item("WPDLR")).Trim & Convert.ToString(oReader.Item("WPSTNO")).Trim
            End If

            oReader.Close()
            m_UploadOptions.ErrorLog.WriteDebugMessage(My.Resources.RES_DLR_RETRIEVEEND, System.Reflection.MethodBase.GetCurrentMethod.Name)
            Return True
        Catch ex As Exception
            If oReader IsNot Nothing AndAlso oReader.IsClosed = False Then
                oReader.Close()
            End If
            m_UploadOptions.ErrorLog.WriteDebugMessage(My.Resources.RES_DLR_RETRIEVEERROR, System.Reflection.MethodBase.GetCurrentMethod.Name)
            m_UploadOptions.ErrorLog.WriteErrorMessage(ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.StackTrace)
            Return False
        End Try
    End Function

#Region "SQL Functions"
    ' Numeric parameters are bound as Double: ODBC drivers without descriptor support (such as the
    ' SQLite one) refuse the Decimal binding.
    ''' <summary>
    ''' ODBC text commands use positional '?' markers. The parameter names are only labels, so every
    ''' builder must add its parameters in the same order as the markers in its SQL.
    ''' </summary>
    Private Function CreateWorkOrderSelectCommand() As OdbcCommand
        ' Returns at most the one header row for a work order. Upload reads the status, store,
        ' customer and equipment columns, and Download also reads the cab, customer name, promise
        ' date and model.
        Const WORKORDER_SELECT_SQL As String = "SELECT WONO, STNO, ACTI, EQMFSN, EQMFCD, SVMTHR, HRMII, SMUDA8, MCCC, CUNO, CUPONO,CABTY1,CUNM,PRMDT8,CUEQNO,EQMFMD FROM WOPHDRS0 WHERE WONO=?"
        Dim WorkOrderCommand As OdbcCommand = New OdbcCommand(WORKORDER_SELECT_SQL, m_cn)
        Dim WorkOrderParameter As OdbcParameter = WorkOrderCommand.Parameters.Add("@WONO", OdbcType.Char, 10, "WONO")
        WorkOrderParameter.Direction = ParameterDirection.Input
        WorkOrderCommand.Transaction = m_Trans
        Return WorkOrderCommand
    End Function
    Private Function CreateWorkOrderUpdateCommand() As OdbcCommand
        ' Writes the meter reading, unit letter and meter date. The parameters are added in marker
        ' order: value, unit, date, then the work-order key.
        Const WORKORDER_UPDATE_SQL As String = "UPDATE WOPHDRS0 SET SVMTHR = ?, HRMII = ?, SMUDA8 = ? WHERE WONO=?"
        Dim WorkOrderCommand As OdbcCommand = New OdbcCommand(WORKORDER_UPDATE_SQL, m_cn)
        Dim WorkOrderParameter As OdbcParameter

        WorkOrderParameter = WorkOrderCommand.Parameters.Add("@SVMTHR", OdbcType.Double, 8, "SVMTHR")
        WorkOrderParameter.Direction = ParameterDirection.Input

        WorkOrderParameter = WorkOrderCommand.Parameters.Add("@HRMII", OdbcType.Char, 1, "HRMII")
        WorkOrderParameter.Direction = ParameterDirection.Input

        WorkOrderParameter = WorkOrderCommand.Parameters.Add("@SMUDA8", OdbcType.Double, 8, "SMUDA8")
        WorkOrderParameter.Direction = ParameterDirection.Input

        WorkOrderParameter = WorkOrderCommand.Parameters.Add("@WONO", OdbcType.Char, 10, "WONO")
        WorkOrderParameter.Direction = ParameterDirection.Input

        WorkOrderCommand.Transaction = m_Trans
        Return WorkOrderCommand
    End Function
    Private Function CreateWorkOrderNotesCountUpdateCommand() As OdbcCommand
        ' The note total is bound first because its marker comes before the work-order key in the
        ' SQL.
        Const WORKORDER_UPDATE_SQL As String = "UPDATE WOPHDRS0 SET NONOTE = ? WHERE WONO=?"
        Dim WorkOrderCommand As OdbcCommand = New OdbcCommand(WORKORDER_UPDATE_SQL, m_cn)

        WorkOrderCommand.Parameters.Add("@NONOTE", OdbcType.Double, 2, "NONOTE")

        WorkOrderCommand.Parameters.Add("@WONO", OdbcType.Char, 10, "WONO")

        WorkOrderCommand.Transaction = m_Trans
        Return WorkOrderCommand
    End Function
    Private Function CreateSegmentSelectCommand() As OdbcCommand
        ' Lists the work order's segment rows with job and component codes and descriptions.
        ' Validity filtering is left to DownloadSegments.
        Const SEGMENT_SELECT_SQL As String = "SELECT WOSGNO, JBCD, JBCDDS, CPTCD, CPTCDD FROM WOPSEGS0 WHERE WONO=?"
        Dim SegCommand As OdbcCommand = New OdbcCommand(SEGMENT_SELECT_SQL, m_cn)
        SegCommand.Parameters.Add("@WONO", OdbcType.Char, 10, "WONO")
        SegCommand.Transaction = m_Trans
        Return SegCommand
    End Function
    Private Function CreateSegmentStoreSelectCommand() As OdbcCommand
        ' Gives the cost center, store and customer class stored on one segment. GetStoreDetails
        ' uses it for segment entries.
        Const SEGMENT_STORE_SQL As String = "SELECT WONO, WOSGNO, CSCC, STN1, MCCC FROM WOPSEGS0 WHERE WONO = ? AND WOSGNO = ?"
        Dim SegCommand As OdbcCommand = New OdbcCommand(SEGMENT_STORE_SQL, m_cn)
        Dim SegParameter As OdbcParameter = SegCommand.Parameters.Add("@WONO", OdbcType.Char, 10, "WONO")
        SegParameter.Direction = ParameterDirection.Input
        SegParameter = SegCommand.Parameters.Add("@WOSGNO", OdbcType.Char, 2, "WOSGNO")
        SegParameter.Direction = ParameterDirection.Input
        SegCommand.Transaction = m_Trans
        Return SegCommand
    End Function
    Private Function CreateSegmentCountCommand() As OdbcCommand
        ' GROUP BY with HAVING returns no row when the segment does not exist. The callers turn
        ' the resulting Nothing into a count of 0.
        Const SEGMENT_COUNT_SQL As String = "SELECT COUNT(WONO) FROM WOPSEGS0 GROUP BY WONO, WOSGNO HAVING WONO=? AND WOSGNO=?"
        Dim SegCommand As OdbcCommand = New OdbcCommand(SEGMENT_COUNT_SQL, m_cn)
        SegCommand.Parameters.Add("@WONO", OdbcType.Char, 10, "WONO")
        SegCommand.Parameters.Add("@WOSGNO", OdbcType.Char, 2, "WOSGNO")
        SegCommand.Transaction = m_Trans
        Return SegCommand
    End Function
    Private Function CreateSegmentSIMSCountUpdateCommand() As OdbcCommand
        ' SourceVersion matters only when a DataAdapter fills parameters from a DataRow. Here
        ' values are set directly, so it has no effect.
        Const SEGMENTSIMS_UPDATE_SQL As String = "UPDATE WOPSEGS0 SET SMSSUI = ? WHERE WONO=? AND WOSGNO=?"
        Dim SgeSimsCommand As OdbcCommand = New OdbcCommand(SEGMENTSIMS_UPDATE_SQL, m_cn)
        Dim SgeSimsParameter As OdbcParameter
        SgeSimsCommand.Parameters.Add("@SMSSUI", OdbcType.Char, 1, "SMSSUI")
        SgeSimsParameter = SgeSimsCommand.Parameters.Add("@WONO", OdbcType.Char, 10, "WONO")
        SgeSimsParameter.SourceVersion = DataRowVersion.Original
        SgeSimsParameter = SgeSimsCommand.Parameters.Add("@WOSGNO", OdbcType.Char, 2, "WOSGNO")
        SgeSimsParameter.SourceVersion = DataRowVersion.Original
        SgeSimsCommand.Transaction = m_Trans
        Return SgeSimsCommand
    End Function
    Private Function CreateSegmentMiscCountUpdateCommand() As OdbcCommand
        Const SEGMENTMISC_UPDATE_SQL As String = "UPDATE WOPSEGS0 SET MCRCCT = ? WHERE WONO=? AND WOSGNO=?"
        Dim SgeMisCommand As OdbcCommand = New OdbcCommand(SEGMENTMISC_UPDATE_SQL, m_cn)
        ' The misc count is bound to a three-character parameter, and the Integer set by
        ' UpdateSegmentTotals is converted when bound.
        SgeMisCommand.Parameters.Add("@MCRCCT", OdbcType.Char, 3, "MCRCCT")
        SgeMisCommand.Parameters.Add("@WONO", OdbcType.Char, 10, "WONO")
        SgeMisCommand.Parameters.Add("@WOSGNO", OdbcType.Char, 2, "WOSGNO")
        SgeMisCommand.Transaction = m_Trans
        Return SgeMisCommand
    End Function
    Private Function CreateSegmentNotesCountUpdateCommand() As OdbcCommand
        Const SEGMENTNOTES_UPDATE_SQL As String = "UPDATE WOPSEGS0 SET NONOTE = ? WHERE WONO=? AND WOSGNO=?"
        Dim SgeNotComm As OdbcCommand = New OdbcCommand(SEGMENTNOTES_UPDATE_SQL, m_cn)

        SgeNotComm.Parameters.Add("@NONOTE", OdbcType.Double, 2, "NONOTE")
        SgeNotComm.Parameters.Add("@WONO", OdbcType.Char, 10, "WONO")
        SgeNotComm.Parameters.Add("@WOSGNO", OdbcType.Char, 2, "WOSGNO")

        SgeNotComm.Transaction = m_Trans
        Return SgeNotComm
    End Function
    Private Function CreateOperationSelectCommand() As OdbcCommand
        ' Lists the operations of one segment for DownloadSegments.
        Const OPERATION_SELECT_SQL As String = "SELECT WOOPNO, JBCD, JBCDDS, CPTCD, CPTCDD FROM WOPOPER0 WHERE WONO=? AND WOSGNO=?"
        Dim operaCommand As OdbcCommand = New OdbcCommand(OPERATION_SELECT_SQL, m_cn)
        operaCommand.Parameters.Add("@WONO", OdbcType.Char, 10, "WONO")
        operaCommand.Parameters.Add("@WOSGNO", OdbcType.Char, 2, "WOSGNO")
        operaCommand.Transaction = m_Trans
        Return operaCommand
    End Function
    Private Function CreateOperationCountCommand() As OdbcCommand
        ' Like the segment count, this returns no row for a missing operation, which the caller
        ' reads as 0.
        Const OPERATION_COUNT_SQL As String = "SELECT COUNT(WONO) FROM WOPOPER0 GROUP BY WONO, WOSGNO, WOOPNO HAVING WONO=? AND WOSGNO=? AND WOOPNO=?"
        Dim operaCommand As OdbcCommand = New OdbcCommand(OPERATION_COUNT_SQL, m_cn)
        operaCommand.Parameters.Add("@WONO", OdbcType.Char, 10, "WONO")
        operaCommand.Parameters.Add("@WOSGNO", OdbcType.Char, 2, "WOSGNO")
        operaCommand.Parameters.Add("@WOOPNO", OdbcType.Char, 2, "WOOPNO")
        operaCommand.Transaction = m_Trans
        Return operaCommand
    End Function
    Private Function CreateOperationStoreSelectCommand() As OdbcCommand
        ' The operation table holds cost center and store but no customer class. GetStoreDetails
        ' supplies the class from the header when needed.
        Const OPERATION_STORE_SQL As String = "SELECT WONO, WOSGNO, WOOPNO, CSCC, STN1 FROM WOPOPER0 WHERE WONO = ? AND WOSGNO = ? AND WOOPNO = ?"
        Dim operaCommand As OdbcCommand = New OdbcCommand(OPERATION_STORE_SQL, m_cn)
        operaCommand.Parameters.Add("@WONO", OdbcType.Char, 10, "WONO")
        operaCommand.Parameters.Add("@WOSGNO", OdbcType.Char, 2, "WOSGNO")
        operaCommand.Parameters.Add("@WOOPNO", OdbcType.Char, 2, "WOOPNO")
        operaCommand.Transaction = m_Trans
        Return operaCommand
    End Function
    Private Function CreateOperationMiscCountUpdateCommand() As OdbcCommand
        ' Operation-level twin of the segment misc counter update, with the operation key as the
        ' last marker.
        Const OPERATIONMISC_UPDATE_SQL As String = "UPDATE WOPOPER0 SET MCRCCT = ? WHERE WONO=? AND WOSGNO=? AND WOOPNO=?"
        Dim OpMisCommand As OdbcCommand = New OdbcCommand(OPERATIONMISC_UPDATE_SQL, m_cn)
        OpMisCommand.Parameters.Add("@MCRCCT", OdbcType.Char, 3, "MCRCCT")
        OpMisCommand.Parameters.Add("@WONO", OdbcType.Char, 10, "WONO")
        OpMisCommand.Parameters.Add("@WOSGNO", OdbcType.Char, 2, "WOSGNO")
        OpMisCommand.Parameters.Add("@WOOPNO", OdbcType.Char, 2, "WOOPNO")
        OpMisCommand.Transaction = m_Trans
        Return OpMisCommand
    End Function
    Private Function CreateOperationNotesCountUpdateCommand() As OdbcCommand
        ' Operation-level twin of the segment notes counter update.
        Const OPERATIONNOTES_UPDATE_SQL As String = "UPDATE WOPOPER0 SET NONOTE = ? WHERE WONO=? AND WOSGNO=? AND WOOPNO=?"
        Dim OpeNotComm As OdbcCommand = New OdbcCommand(OPERATIONNOTES_UPDATE_SQL, m_cn)

        OpeNotComm.Parameters.Add("@NONOTE", OdbcType.Double, 2, "NONOTE")
        OpeNotComm.Parameters.Add("@WONO", OdbcType.Char, 10, "WONO")
        OpeNotComm.Parameters.Add("@WOSGNO", OdbcType.Char, 2, "WOSGNO")
        OpeNotComm.Parameters.Add("@WOOPNO", OdbcType.Char, 2, "WOOPNO")

        OpeNotComm.Transaction = m_Trans
        Return OpeNotComm
    End Function
    Private Function CreateLaborInsertCommand() As OdbcCommand
        ' The parameters follow the column list one for one. The sequence, date and time values
        ' are bound as Double, and the rest as fixed-width text.
        Const LABOR_INSERT_SQL As String = "INSERT INTO WOPLAPR0 (LABWO, LABSEG, LABOP, LABCC, LABSEQ, LABEMP, LABBAD, LABBRN, LABAGP, LABSHF, LABOTI, LABDA8, LABST, LABSTP, LABELT, LABRS, LABRSP, LABCLK, LBCHGI, EMPRNR, EMPNM) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?)"
        Dim LabCommand As OdbcCommand = New OdbcCommand(LABOR_INSERT_SQL, m_cn)
        LabCommand.Parameters.Add("@LABWO", OdbcType.Char, 10, "LABWO")
        LabCommand.Parameters.Add("@LABSEG", OdbcType.Char, 2, "LABSEG")
        LabCommand.Parameters.Add("@LABOP", OdbcType.Char, 3, "LABOP")
        LabCommand.Parameters.Add("@LABCC", OdbcType.Char, 3, "LABCC")
        LabCommand.Parameters.Add("@LABSEQ", OdbcType.Double, 5, "LABSEQ")
        LabCommand.Parameters.Add("@LABEMP", OdbcType.Char, 4, "LABEMP")
        LabCommand.Parameters.Add("@LABBAD", OdbcType.Char, 4, "LABBAD")
        LabCommand.Parameters.Add("@LABBRN", OdbcType.Char, 9, "LABBRN")
        LabCommand.Parameters.Add("@LABAGP", OdbcType.Char, 4, "LABAGP")
        LabCommand.Parameters.Add("@LABSHF", OdbcType.Char, 1, "LABSHF")
        LabCommand.Parameters.Add("@LABOTI", OdbcType.Char, 1, "LABOTI")
        LabCommand.Parameters.Add("@LABDA8", OdbcType.Double, 8, "LABDA8")
        LabCommand.Parameters.Add("@LABST", OdbcType.Double, 5, "LABST")
        LabCommand.Parameters.Add("@LABSTP", OdbcType.Double, 5, "LABSTP")
        LabCommand.Parameters.Add("@LABELT", OdbcType.Double, 5, "LABELT")
        LabCommand.Parameters.Add("@LABRS", OdbcType.Double, 5, "LABRS")
        LabCommand.Parameters.Add("@LABRSP", OdbcType.Double, 5, "LABRSP")
        LabCommand.Parameters.Add("@LABCLK", OdbcType.Char, 6, "LABCLK")
        LabCommand.Parameters.Add("@LBCHGI", OdbcType.Char, 1, "LBCHGI")
        LabCommand.Parameters.Add("@EMPRNR", OdbcType.Char, 1, "EMPRNR")
        LabCommand.Parameters.Add("@EMPNM", OdbcType.Char, 40, "EMPNM")
        LabCommand.Transaction = m_Trans
        Return LabCommand
    End Function
    Private Function CreateLaborCodeSelectCommand() As OdbcCommand
        ' Existence test for a labor code. DISTINCT keeps one row however many times the code
        ' appears.
        Const LABOR_CODE_SQL As String = "SELECT DISTINCT CGCD FROM WOPLSL10 WHERE CGCD=?"
        Dim LaborCodeCommand As OdbcCommand = New OdbcCommand(LABOR_CODE_SQL, m_cn)
        Dim LaborCodeParameter As OdbcParameter = LaborCodeCommand.Parameters.Add("@CGCD", OdbcType.Char, 3, "CGCD")
        LaborCodeParameter.Direction = ParameterDirection.Input
        LaborCodeCommand.Transaction = m_Trans
        Return LaborCodeCommand
    End Function
    Private Function CreateLaborCountCommand() As OdbcCommand
        ' Highest labor sequence stored for the work order. A work order with no labor gives no
        ' row at all.
        Const LABOR_COUNT_SQL As String = "SELECT MAX(LABSEQ) FROM WOPLAPR0 GROUP BY LABWO HAVING LABWO=?"
        Dim LaborCountPCommand As OdbcCommand = New OdbcCommand(LABOR_COUNT_SQL, m_cn)
        Dim LaborCountParameter As OdbcParameter = LaborCountPCommand.Parameters.Add("@LABWO", OdbcType.Char, 10, "LABWO")
        LaborCountParameter.Direction = ParameterDirection.Input
        LaborCountPCommand.Transaction = m_Trans
        Return LaborCountPCommand
    End Function
    Private Function CreateNotesSelectCommand() As OdbcCommand
        ' Reads only the lettered lines WWW to ZZZ. These are kept apart from the numbered lines
        ' "000" to "999" that CreateNotesCountCommand looks at, so instructions and uploaded notes
        ' do not share line numbers.
        Const NOTES_SELECT_SQL As String = "SELECT WONO, WOSGNO, WOOPNO, NTLNO1, NTDA FROM WOPNOTE0 WHERE (WONO= ? AND WOSGNO = ? AND WOOPNO = ? AND (NTLNO1 IN ('WWW', 'XXX', 'YYY', 'ZZZ'))) ORDER BY NTLNO1"
        Dim NotesSelectCommand As OdbcCommand = New OdbcCommand(NOTES_SELECT_SQL, m_cn)
        NotesSelectCommand.Parameters.Add("@WONO", OdbcType.Char, 10, "WONO")
        NotesSelectCommand.Parameters.Add("@WOSGNO", OdbcType.Char, 2, "WOSGNO")
        NotesSelectCommand.Parameters.Add("@WOOPNO", OdbcType.Char, 2, "WOOPNO")
        NotesSelectCommand.Transaction = m_Trans
        Return NotesSelectCommand
    End Function
    Private Function CreateNotesInsertCommand() As OdbcCommand
        Const NOTES_INSERT_SQL As String = "INSERT INTO WOPNOTE0 (WONO, WOSGNO, WOOPNO, NTLNO1, NTDA, MASTRI) VALUES (?, ?, ?, ?, ?, ?)"
        Dim noinsCommand As OdbcCommand = New OdbcCommand(NOTES_INSERT_SQL, m_cn)
        Dim noinsParameter As OdbcParameter
        noinsParameter = noinsCommand.Parameters.Add("@WONO", OdbcType.Char, 10, "WONO")
        noinsParameter.Direction = ParameterDirection.Input
        noinsParameter = noinsCommand.Parameters.Add("@WOSGNO", OdbcType.Char, 2, "WOSGNO")
        noinsParameter.Direction = ParameterDirection.Input
        noinsParameter = noinsCommand.Parameters.Add("@WOOPNO", OdbcType.Char, 2, "WOOPNO")
        noinsParameter.Direction = ParameterDirection.Input
        noinsParameter = noinsCommand.Parameters.Add("@NTLNO1", OdbcType.Char, 8, "NTLNO1")
        noinsParameter.Direction = ParameterDirection.Input
        noinsParameter = noinsCommand.Parameters.Add("@NTDA", OdbcType.Char, 50, "NTDA")
        noinsParameter.Direction = ParameterDirection.Input
        noinsParameter = noinsCommand.Parameters.Add("@MASTRI", OdbcType.Char, 1, "MASTRI")
        noinsParameter.Direction = ParameterDirection.Input
        noinsCommand.Transaction = m_Trans
        Return noinsCommand
    End Function
    Private Function CreateNotesCountCommand() As OdbcCommand
        ' The range filter compares NTLNO1 as text, so only the numbered lines count toward the
        ' highest line number, and the lettered instruction lines are left out.
        Const NOTES_COUNT_SQL As String = "SELECT MAX(NTLNO1) FROM WOPNOTE0 WHERE ((NTLNO1 >= '000') AND (NTLNO1 <= '999')) GROUP BY WONO, WOSGNO, WOOPNO HAVING (WONO = ? AND WOSGNO = ? AND WOOPNO = ?)"
        Dim NociCommand As OdbcCommand = New OdbcCommand(NOTES_COUNT_SQL, m_cn)
        NociCommand.Parameters.Add("@WONO", OdbcType.Char, 10, "WONO")
        NociCommand.Parameters.Add("@WOSGNO", OdbcType.Char, 2, "WOSGNO")
        NociCommand.Parameters.Add("@WOOPNO", OdbcType.Char, 2, "WOOPNO")
        NociCommand.Transaction = m_Trans
        Return NociCommand
    End Function
    Private Function CreateNotesCountSelectCommand() As OdbcCommand
        ' Counts every note line at a key without a line-number filter. UpdateSegmentTotals and
        ' UpdateHeaderTotals use it.
        Const NOTES_COUNTSELECT_SQL As String = "SELECT COUNT(WONO) FROM WOPNOTE0 WHERE WONO = ? AND WOSGNO = ? AND WOOPNO = ?"
        Dim NotesCountSelectCommand As OdbcCommand = New OdbcCommand(NOTES_COUNTSELECT_SQL, m_cn)
        Dim NotesCountSelectParameter As OdbcParameter
        NotesCountSelectParameter = NotesCountSelectCommand.Parameters.Add("@WONO", OdbcType.Char, 10, "WONO")
        NotesCountSelectParameter.Direction = ParameterDirection.Input
        NotesCountSelectParameter = NotesCountSelectCommand.Parameters.Add("@WOSGNO", OdbcType.Char, 2, "WOSGNO")
        NotesCountSelectParameter.Direction = ParameterDirection.Input
        NotesCountSelectParameter = NotesCountSelectCommand.Parameters.Add("@WOOPNO", OdbcType.Char, 2, "WOOPNO")
        NotesCountSelectParameter.Direction = ParameterDirection.Input
        NotesCountSelectCommand.Transaction = m_Trans
        Return NotesCountSelectCommand
    End Function
    Private Function CreateSIMSInsertCommand() As OdbcCommand
        ' Built by joining pieces. The column list and the "?" markers each number 18, and the
        ' parameters below are added in the same order.
        Dim SIMS_ADD_SQL As String = "INSERT INTO WOPSIMS0 ("
        SIMS_ADD_SQL = SIMS_ADD_SQL & "WONO, WOSGNO, RCDCD, "
        SIMS_ADD_SQL = SIMS_ADD_SQL & "DLCMCD, EPIDNO, PIPDHR, "
        SIMS_ADD_SQL = SIMS_ADD_SQL & "PIPDMI, DOCDT8, RPTYP, "
        SIMS_ADD_SQL = SIMS_ADD_SQL & "PANO20, DS18, QTY4, "
        SIMS_ADD_SQL = SIMS_ADD_SQL & "PPDC, GPAN20, IOPI, "
        SIMS_ADD_SQL = SIMS_ADD_SQL & "CMNT, LSMN8, PCSSUI"
        SIMS_ADD_SQL = SIMS_ADD_SQL & ") VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ? ,? ,? ,?)"

        Dim SimsCommand As OdbcCommand = New OdbcCommand(SIMS_ADD_SQL, m_cn)
        Dim SimsParameter As OdbcParameter

        SimsParameter = SimsCommand.Parameters.Add("@WONO", OdbcType.Char, 10, "WONO")
        SimsParameter.Direction = ParameterDirection.Input

        SimsParameter = SimsCommand.Parameters.Add("@WOSGNO", OdbcType.Char, 2, "WOSGNO")
        SimsParameter.Direction = ParameterDirection.Input
        SimsParameter = SimsCommand.Parameters.Add("@RCDCD", OdbcType.Char, 1, "RCDCD")
        SimsParameter.Direction = ParameterDirection.Input
        SimsParameter = SimsCommand.Parameters.Add("@DLCMCD", OdbcType.Char, 1, "DLCMCD")
        SimsParameter.Direction = ParameterDirection.Input

        SimsParameter = SimsCommand.Parameters.Add("@EPIDNO", OdbcType.Char, 4, "EPIDNO")
        SimsParameter.Direction = ParameterDirection.Input
        SimsParameter = SimsCommand.Parameters.Add("@PIPDHR", OdbcType.Double, 7, "PIPDHR")
        SimsParameter.Direction = ParameterDirection.Input
        SimsParameter = SimsCommand.Parameters.Add("@PIPDMI", OdbcType.Double, 7, "PIPDMI")
        SimsParameter.Direction = ParameterDirection.Input

        SimsParameter = SimsCommand.Parameters.Add("@DOCDT8", OdbcType.Double, 8, "DOCDT8")
        SimsParameter.Direction = ParameterDirection.Input
        SimsParameter = SimsCommand.Parameters.Add("@RPTYP", OdbcType.Char, 1, "RPTYP")
        SimsParameter.Direction = ParameterDirection.Input
        SimsParameter = SimsCommand.Parameters.Add("@PANO20", OdbcType.Char, 20, "PANO20")
        SimsParameter.Direction = ParameterDirection.Input
        SimsParameter = SimsCommand.Parameters.Add("@DS18", OdbcType.Char, 18, "DS18")
        SimsParameter.Direction = ParameterDirection.Input

        SimsParameter = SimsCommand.Parameters.Add("@QTY4", OdbcType.Double, 5, "QTY4")
        SimsParameter.Direction = ParameterDirection.Input
        SimsParameter = SimsCommand.Parameters.Add("@PPDC", OdbcType.Char, 2, "PPDC")
        SimsParameter.Direction = ParameterDirection.Input
        SimsParameter = SimsCommand.Parameters.Add("@GPAN20", OdbcType.Char, 20, "GPAN20")
        SimsParameter.Direction = ParameterDirection.Input
        SimsParameter = SimsCommand.Parameters.Add("@IOPI", OdbcType.Char, 1, "IOPI")
        SimsParameter.Direction = ParameterDirection.Input

        SimsParameter = SimsCommand.Parameters.Add("@CMNT", OdbcType.Char, 20, "CMNT")
        SimsParameter.Direction = ParameterDirection.Input
        SimsParameter = SimsCommand.Parameters.Add("@LSMN8", OdbcType.Double, 8, "LSMN8")
        SimsParameter.Direction = ParameterDirection.Input
        SimsParameter = SimsCommand.Parameters.Add("@PCSSUI", OdbcType.Char, 1, "PCSSUI")
        SimsParameter.Direction = ParameterDirection.Input

        SimsCommand.Transaction = m_Trans
        Return SimsCommand
    End Function

    Private Function CreateSIMSCountCommand() As OdbcCommand
        ' COUNT with no GROUP BY returns one row even for a segment with no SIMS records, so
        ' UploadSIMS always gets a number.
        Const SIMS_COUNT_SQL As String = "SELECT COUNT(RCDCD) FROM WOPSIMS0 WHERE WONO = ? AND WOSGNO = ?"
        Dim SimsCommand As OdbcCommand = New OdbcCommand(SIMS_COUNT_SQL, m_cn)
        Dim SimsParameter As OdbcParameter
        SimsParameter = SimsCommand.Parameters.Add("@WONO", OdbcType.Char, 10, "WONO")
        SimsParameter.Direction = ParameterDirection.Input
        SimsParameter = SimsCommand.Parameters.Add("@WOSGNO", OdbcType.Char, 2, "WOSGNO")
        SimsParameter.Direction = ParameterDirection.Input
        SimsCommand.Transaction = m_Trans
        Return SimsCommand
    End Function
    Private Function CreateMiscCostInsertCommand() As OdbcCommand
        ' The column list and markers each number 17, in the same order as the parameters below.
        ' Both misc and mileage rows are inserted through it.
        Dim MISC_COST_INSERT_SQL As String = "INSERT INTO WOPMISC0 (WONO, WOSGNO, WOOPNO, CGCD, SQNO1, UNCS, PROVI, CUNO, EPIDNO, QTY5, PONO, VHNO, CSCC, STN1, TRXCD, DOCDT8, LSMN8) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?)"
        Dim MiscCommand As OdbcCommand = New OdbcCommand(MISC_COST_INSERT_SQL, m_cn)
        Dim MiscParameter As OdbcParameter
        MiscParameter = MiscCommand.Parameters.Add("@WONO", OdbcType.Char, 10, "WONO")
        MiscParameter.Direction = ParameterDirection.Input
        MiscParameter = MiscCommand.Parameters.Add("@WOSGNO", OdbcType.Char, 2, "WOSGNO")
        MiscParameter.Direction = ParameterDirection.Input
        MiscParameter = MiscCommand.Parameters.Add("@WOOPNO", OdbcType.Char, 2, "WOOPNO")
        MiscParameter.Direction = ParameterDirection.Input
        MiscParameter = MiscCommand.Parameters.Add("@CGCD", OdbcType.Char, 3, "CGCD")
        MiscParameter.Direction = ParameterDirection.Input
        MiscParameter = MiscCommand.Parameters.Add("@SQNO1", OdbcType.Double, 3, "SQNO1")
        MiscParameter.Direction = ParameterDirection.Input
        MiscParameter = MiscCommand.Parameters.Add("@UNCS", OdbcType.Double, 7, "UNCS")
        MiscParameter.Direction = ParameterDirection.Input
        MiscParameter = MiscCommand.Parameters.Add("@PROVI", OdbcType.Char, 1, "PROVI")
        MiscParameter.Direction = ParameterDirection.Input
        MiscParameter = MiscCommand.Parameters.Add("@CUNO", OdbcType.Char, 7, "CUNO")
        MiscParameter.Direction = ParameterDirection.Input
        MiscParameter = MiscCommand.Parameters.Add("@EPIDNO", OdbcType.Char, 4, "EPIDNO")
        MiscParameter.Direction = ParameterDirection.Input
        MiscParameter = MiscCommand.Parameters.Add("@QTY5", OdbcType.Int, 4, "QTY5")
        MiscParameter.Direction = ParameterDirection.Input
        MiscParameter = MiscCommand.Parameters.Add("@PONO", OdbcType.Char, 20, "PONO")
        MiscParameter.Direction = ParameterDirection.Input
        MiscParameter = MiscCommand.Parameters.Add("@VHNO", OdbcType.Char, 5, "VHNO")
        MiscParameter.Direction = ParameterDirection.Input
        MiscParameter = MiscCommand.Parameters.Add("@CSCC", OdbcType.Char, 2, "CSCC")
        MiscParameter.Direction = ParameterDirection.Input
        MiscParameter = MiscCommand.Parameters.Add("@STN1", OdbcType.Char, 2, "STN1")
        MiscParameter.Direction = ParameterDirection.Input
        MiscParameter = MiscCommand.Parameters.Add("@TRXCD", OdbcType.Char, 2, "TRXCD")
        MiscParameter.Direction = ParameterDirection.Input
        MiscParameter = MiscCommand.Parameters.Add("@DOCDT8", OdbcType.Double, 8, "DOCDT8")
        MiscParameter.Direction = ParameterDirection.Input
        MiscParameter = MiscCommand.Parameters.Add("@LSMN8", OdbcType.Double, 8, "LSMN8")
        MiscParameter.Direction = ParameterDirection.Input
        MiscCommand.Transaction = m_Trans
        Return MiscCommand
    End Function
    Private Function CreateChargeCodeCountCommand() As OdbcCommand
        ' Counts charge-table rows for the code whatever its other columns hold.
        Const CHARGE_CODE_SQL As String = "SELECT COUNT(CGCD) FROM WOPMSL20 WHERE CGCD = ?"
        Dim CodesCommand As OdbcCommand = New OdbcCommand(CHARGE_CODE_SQL, m_cn)
        Dim CodesParameter As OdbcParameter = CodesCommand.Parameters.Add("@CGCD", OdbcType.Char, 3, "CGCD")
        CodesParameter.Direction = ParameterDirection.Input
        CodesCommand.Transaction = m_Trans
        Return CodesCommand
    End Function
    Private Function CreateValidateChargeCodeCriteriaCommand() As OdbcCommand
        ' The seven markers take the code and then each value followed by its "Or" form. The
        ' two-marker literal is written into the SQL text itself, so it matches catch-all rows
        ' without a parameter.
        Const CHARGE_CODE_Criteria_SQL As String = "SELECT COUNT(CGCD) FROM WOPMSL20 WHERE (CGCD = ?) AND ((CSCC = ?) OR (CSCC = ?) OR (CSCC = '" & ChrW(159) & ChrW(159) & "')) AND (( STN1 = ?) OR (STN1 = ?) OR (STN1 = '" & ChrW(159) & ChrW(159) & "')) AND ((MCCC = ?) OR (MCCC = ?) OR (MCCC = '" & ChrW(159) & ChrW(159) & "'))"
        Dim CodesCommand As OdbcCommand = New OdbcCommand(CHARGE_CODE_Criteria_SQL, m_cn)
        Dim CodesParameter As OdbcParameter
        CodesParameter = CodesCommand.Parameters.Add("@CGCD", OdbcType.Char, 3, "CGCD")
        CodesParameter.Direction = ParameterDirection.Input
        CodesParameter = CodesCommand.Parameters.Add("@CSCC", OdbcType.Char, 2, "CSCC")
        CodesParameter.Direction = ParameterDirection.Input
        CodesParameter = CodesCommand.Parameters.Add("@CSCCOR", OdbcType.Char, 2, "CSCC")
        CodesParameter.Direction = ParameterDirection.Input
        CodesParameter = CodesCommand.Parameters.Add("@STN1", OdbcType.Char, 2, "STN1")
        CodesParameter.Direction = ParameterDirection.Input
        CodesParameter = CodesCommand.Parameters.Add("@STN1OR", OdbcType.Char, 2, "STN1")
        CodesParameter.Direction = ParameterDirection.Input
        CodesParameter = CodesCommand.Parameters.Add("@MCCC", OdbcType.Char, 2, "MCCC")
        CodesParameter.Direction = ParameterDirection.Input
        CodesParameter = CodesCommand.Parameters.Add("@MCCCOR", OdbcType.Char, 2, "MCCC")
        CodesParameter.Direction = ParameterDirection.Input
        CodesCommand.Transaction = m_Trans
        Return CodesCommand
    End Function
    Private Function CreateMiscSeqNoCommand() As OdbcCommand
        ' Highest misc sequence for a segment across all its operations. It returns no row when
        ' the segment has none.
        Const MISC_SEQ_SQL As String = "SELECT MAX(SQNO1) FROM WOPMISC0 GROUP BY WONO, WOSGNO HAVING (WONO = ? AND WOSGNO = ?)"
        Dim MiscCommand As OdbcCommand = New OdbcCommand(MISC_SEQ_SQL, m_cn)
        Dim MiscParameter As OdbcParameter
        MiscParameter = MiscCommand.Parameters.Add("@WONO", OdbcType.Char, 10, "WONO")
        MiscParameter.Direction = ParameterDirection.Input
        MiscParameter = MiscCommand.Parameters.Add("@WOSGNO", OdbcType.Char, 2, "WOSGNO")
        MiscParameter.Direction = ParameterDirection.Input
        MiscCommand.Transaction = m_Trans
        Return MiscCommand
    End Function
    Private Function CreateMiscCountSelectCommand() As OdbcCommand
        ' Counts misc rows at one exact segment and operation key for the counter updates.
        Const MISC_COUNT_SELECT_SQL As String = "SELECT COUNT(WONO) FROM WOPMISC0 WHERE WONO = ? AND WOSGNO = ? AND WOOPNO = ?"
        Dim MiscCommand As OdbcCommand = New OdbcCommand(MISC_COUNT_SELECT_SQL, m_cn)
        Dim MiscParameter As OdbcParameter
        MiscParameter = MiscCommand.Parameters.Add("@WONO", OdbcType.Char, 10, "WONO")
        MiscParameter.Direction = ParameterDirection.Input
        MiscParameter = MiscCommand.Parameters.Add("@WOSGNO", OdbcType.Char, 2, "WOSGNO")
        MiscParameter.Direction = ParameterDirection.Input
        MiscParameter = MiscCommand.Parameters.Add("@WOOPNO", OdbcType.Char, 2, "WOOPNO")
        MiscParameter.Direction = ParameterDirection.Input
        MiscCommand.Transaction = m_Trans
        Return MiscCommand
    End Function
    Private Function CreatePartsSelectCommand() As OdbcCommand
        ' Parts come back ordered by segment and then by RFDCNO.
        Const PARTS_SELECT_SQL As String = "SELECT RFDCNO, WOSGNO, DS18, PANO20, ORQY FROM WOPPART0 WHERE WONO = ? ORDER BY WOSGNO, RFDCNO"
        Dim PartsCommand As OdbcCommand = New OdbcCommand(PARTS_SELECT_SQL, m_cn)
        Dim PartsParameter As OdbcParameter
        PartsParameter = PartsCommand.Parameters.Add("@WONO", OdbcType.Char, 10, "WONO")
        PartsParameter.Direction = ParameterDirection.Input
        PartsCommand.Transaction = m_Trans
        Return PartsCommand
    End Function
    Private Function CreateEmployeeSelectCommand() As OdbcCommand
        ' Reads the labor-employee table by EMPID. The report's main employee is checked in
        ' another table by CreateEmployeeSelectCountCommand.
        Const EMPLOYEE_SELECT_SQL As String = "SELECT EMPNM, EMPBRN, EMPBAD, EMPAGP FROM WOPLEMP0 WHERE EMPID = ?"
        Dim EmpCommand As OdbcCommand = New OdbcCommand(EMPLOYEE_SELECT_SQL, m_cn)
        Dim EmpParameter As OdbcParameter
        EmpParameter = EmpCommand.Parameters.Add("@EMPID", OdbcType.Char, 4, "EMPID")
        EmpParameter.Direction = ParameterDirection.Input
        EmpCommand.Transaction = m_Trans
        Return EmpCommand
    End Function
    Private Function CreateEmployeeSelectCountCommand() As OdbcCommand
        ' Counts the report employee in the employee list table, keyed by EPIDNO.
        Const EMPLOYEE_SELECT_COUNT_SQL As String = "SELECT COUNT(EPIDNO) FROM WOLEMPF0 WHERE EPIDNO= ?"

        Dim EmpCountCommand As OdbcCommand = New OdbcCommand(EMPLOYEE_SELECT_COUNT_SQL, m_cn)
        Dim EmpParameter As OdbcParameter
        EmpParameter = EmpCountCommand.Parameters.Add("@EPIDNO", OdbcType.Char, 4, "EPIDNO")
        EmpParameter.Direction = ParameterDirection.Input
        EmpCountCommand.Transaction = m_Trans
        Return EmpCountCommand
    End Function
    Private Function CreateStoreSelectCommand() As OdbcCommand
        ' Gives the store's labor approval flag. STNO is bound as a two-character parameter.
        Const STORE_SELECT_SQL As String = "SELECT STNO, LBRAPV FROM WOPSTPR0 WHERE STNO = ?"
        Dim StoreCommand As OdbcCommand = New OdbcCommand(STORE_SELECT_SQL, m_cn)
        Dim StoreParameter As OdbcParameter
        StoreParameter = StoreCommand.Parameters.Add("@STNO", OdbcType.Char, 2, "STNO")
        StoreParameter.Direction = ParameterDirection.Input
        StoreCommand.Transaction = m_Trans
        Return StoreCommand
    End Function
    Private Function CreateEquipmentSelectCountCommand() As OdbcCommand
        ' Existence test for the equipment, by serial number and manufacturer code.
        Const EQUIPMENT_SELECT_COUNT_SQL As String = "SELECT COUNT(EQMFS2) FROM EMPEQPD0 WHERE EQMFS2=? AND EQMFCD = ?"
        Dim EquipCommand As OdbcCommand = New OdbcCommand(EQUIPMENT_SELECT_COUNT_SQL, m_cn)
        Dim EquipParameter As OdbcParameter
        EquipParameter = EquipCommand.Parameters.Add("@EQMFS2", OdbcType.Char, 10, "EQMFS2")
        EquipParameter.Direction = ParameterDirection.Input
        EquipParameter = EquipCommand.Parameters.Add("@EQMFCD", OdbcType.Char, 2, "EQMFCD")
        EquipParameter.Direction = ParameterDirection.Input
        EquipCommand.Transaction = m_Trans
        Return EquipCommand
    End Function
    Private Function CreatePMPSelectCommand() As OdbcCommand
        ' Gives the meter unit code stored for the equipment, which uploadSMU compares with the
        ' report's unit.
        Const PMP_SELECT_SQL As String = "SELECT USGCDE FROM PMPESMC0 WHERE EQMFSN = ? AND EQMFCD = ?"
        Dim PmPCommand As OdbcCommand = New OdbcCommand(PMP_SELECT_SQL, m_cn)
        Dim PmPParameter As OdbcParameter

        PmPParameter = PmPCommand.Parameters.Add("@EQMFSN", OdbcType.Char, 20, "EQMFSN")
        PmPParameter.Direction = ParameterDirection.Input
        PmPParameter = PmPCommand.Parameters.Add("@EQMFCD", OdbcType.Char, 2, "EQMFCD")
        PmPParameter.Direction = ParameterDirection.Input
        PmPCommand.Transaction = m_Trans
        Return PmPCommand
    End Function
    Private Function CreateDealerCodeSelectCommand() As OdbcCommand
        ' Gives the dealer number and store suffix that FindDealerCode joins into the dealer code.
        Const DEALERCODE_SELECT_SQL As String = "SELECT WPDLR, WPSTNO FROM WOPSTDL0 WHERE STNO = ?"
        Dim DeaCodCommand As OdbcCommand = New OdbcCommand(DEALERCODE_SELECT_SQL, m_cn)
        Dim DeaCodParameter As OdbcParameter

        DeaCodParameter = DeaCodCommand.Parameters.Add("@STNO", OdbcType.Char, 2, "STNO")
        DeaCodParameter.Direction = ParameterDirection.Input
        DeaCodCommand.Transaction = m_Trans
        Return DeaCodCommand
    End Function

#End Region

End Class
