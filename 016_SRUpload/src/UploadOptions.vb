' Holds the upload utility's user settings and the layout of its report-list columns, and stores
' both in Config.xml under the common application data path. The constructor first sets defaults
' with Clear and fills the shared header-name strings in modConstants from resources. It then
' builds the column collection from those names, overlays whatever LoadSettings reads from the
' file, and computes IsCustomColumnSet. SaveSettings writes the settings block and one DISPLAY
' element per column back to the same file, then recomputes that flag. Between a load and a save,
' the rest of the program reads and changes values through the public properties.
Option Explicit On 

Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Imports System.Xml

''' <summary>
''' Creating an instance reads Config.xml from disk inside the constructor. Any load failure is
''' swallowed, and every value not read keeps the default set by Clear.
''' </summary>
Public Class UploadOptions

#Region "Constants"
    ''' <summary>
    ''' Widened to the Int32 folder-list width by Clear. It stays in effect when there is no file or
    ''' when FOLDERLISTWIDTH is empty.
    ''' </summary>
    Private Const DEFAULT_FOLDERLIST_WIDTH As Int16 = 250
    Private Const REG_KEY_LOCATION As String = "SOFTWARE\Example Machinery Co\SIMS DBS Upload Utility"
    Private Const REG_LEFT As String = "PosLeft"
    Private Const REG_TOP As String = "PosTop"
    Private Const REG_WIDTH As String = "Width"
    Private Const REG_HEIGHT As String = "Height"
    Private Const REG_DSN As String = "DSN"
    Private Const REG_UID As String = "UID"
    Private Const REG_SIMS As String = "UploadSIMS"
    Private Const REG_NOTES As String = "Notes"
    Private Const REG_NOTESAPPLY As String = "NotesApply"
    Private Const REG_SMU As String = "SMU"
    Private Const REG_LABOR As String = "Labor"
    Private Const REG_MOVERPT As String = "MoveReport"
    Private Const REG_MOVELOCATION As String = "MoveLocation"
    Private Const REG_DEBUG As String = "Debug"
    Private Const REG_DEFAULTPATH As String = "DefaultPath"
    Private Const REG_LOCATION As String = "Location"
    ''' <summary>
    ''' Only the file name. LoadSettings and SaveSettings both join it to
    ''' modParseText.GetCommonApplicationDataPath() with a backslash, so loading and saving target
    ''' the same path.
    ''' </summary>
    Private Const m_FileName As String = "Config.xml"
#End Region

#Region "Enums"
    ''' <summary>
    ''' This and the other two-valued upload switches are saved as their integer values, 0 for the
    ''' "No" member and 1 for the upload member. Renumbering a member changes the meaning of files
    ''' already on disk.
    ''' </summary>
    Public Enum DBSSIMSUpload
        DBSNoSIMS
        DBSUploadSIMS
    End Enum

    ''' <summary>
    ''' Saved under NOTES as 0 to 3 in the order declared here, so inserting a member shifts the
    ''' stored values.
    ''' </summary>
    Public Enum DBSNotesUpload
        DBSNoNotes
        DBSNotesBoth
        DBSNotesExternal
        DBSNotesInternal
    End Enum

    ''' <summary>
    ''' Unlike the other setting enums this one starts at 1, so DBSNotesWorkOrder is 1 and
    ''' DBSNotesSegment is 2. NOTESAPPLY must hold 1 or 2 to map onto a named member, because the
    ''' loaded number is cast without a range check.
    ''' </summary>
    Public Enum DBSNotesLocation
        DBSNotesWorkOrder = 1
        DBSNotesSegment
    End Enum

    Public Enum DBSSMUUpload
        DBSNoSMU
        DBSUploadSMU
    End Enum

    Public Enum DBSLaborUpload
        DBSNoLabor
        DBSUploadlabor
    End Enum

    Public Enum DBSMiscUpload
        DBSNoMisc
        DBSUploadMisc
    End Enum

    Public Enum DBSMileageUpload
        DBSNoMileage
        DBSUploadMileage
    End Enum

    ''' <summary>
    ''' The values run from 1 to 24 and equal each column's position and string key in m_Columns.
    ''' For example, HeaderColumn.WorkOrder (4) selects the fourth ReportColumn. LoadSettings
    ''' accepts DISPLAY IDs only in this range.
    ''' </summary>
    Public Enum HeaderColumn As Integer
        Name = 1
        Size = 2
        Modified = 3
        WorkOrder = 4
        EmployeeId = 5
        Customer = 6
        DealerCode = 7
        Manufacturer = 8
        ServiceDate = 9
        Model = 10
        CustomerEqNo = 11
        SerialNo = 12
        SMU = 13
        EquipmentLoc = 14
        InDate = 15
        PromiseDate = 16
        OutDate = 17
        Instructions = 18
        VIN = 19
        CabType = 20
        VehicleConfig = 21
        SMUUnit = 22
        IsJobCompleted = 23
        IsThereAdditionalService = 24
    End Enum

#End Region

#Region "Member Variables"
    'DBS upload
    Private m_DBSUpload As Boolean
    'DSN
    Private m_DSN As String
    'User Name
    Private m_UserName As String
    'Password
    Private m_Password As String
    'DBS SIMS Upload setting
    Private m_SIMSSetting As DBSSIMSUpload
    'DBS Notes Upload Setting
    Private m_NotesSetting As DBSNotesUpload
    'DBS Notes Location Setting
    Private m_NotesLocation As DBSNotesLocation
    'DBS SMU Upload Setting
    Private m_SMUSetting As DBSSMUUpload
    'DBS Labor Upload Setting
    Private m_LaborSetting As DBSLaborUpload
    'DBS Micellaneous Upload Setting
    Private m_MiscellaneousUpload As DBSMiscUpload
    'DBS Milegae Upload Setting
    Private m_MileageUpload As DBSMileageUpload
    'Error log object
    Private m_ErrorLog As ErrorLog
    'Debug mode
    Private m_IsDebug As Boolean
    'Move service report
    Private m_MoveServiceReport As Boolean
    'Move Service Report Location
    Private m_MoveServiceReportLocation As String
    'Sticky Path
    Private m_StickyPath As String
    'Height
    Private m_Height As Int32
    'Width
    Private m_Width As Int32
    'LEFT
    Private m_PositionLeft As Int32
    'TOP
    Private m_PositionTop As Int32
    'Enable Default Location
    Private m_EnableDefaultReportLocation As Boolean
    'Default Report Location
    Private m_DefaultReportLocation As String
    'Window State
    Private m_WindowState As FormWindowState
    'Folder List Width
    Private m_FolderListWidth As Int32
    'Is Custom Column Set
    Private m_IsCustomColumnSet As Boolean
    'Upate Statistics
    Private m_UploadStatistics As Boolean
    'Culture datetime name
    Private m_CurrentUICulture As String
    'Enable Default Download Location
    Private m_EnableDefaultDownloadLocation As Boolean
    'Default Download Location
    Private m_DefaultDownloadLocation As String
    'Collection of display items (columns)
    Private m_Columns As Collection

#End Region

#Region "Public Properties"

    Public Property DBSUpload() As Boolean
        Get
            Return m_DBSUpload
        End Get
        Set(ByVal Value As Boolean)
            m_DBSUpload = Value
        End Set
    End Property
    ''' <summary>
    ''' The setter stores the text exactly as given; only a value read from the file gets
    ''' upper-cased.
    ''' </summary>
    Public Property DSN() As String
        Get
            Return m_DSN
        End Get
        Set(ByVal Value As String)
            m_DSN = Value
        End Set
    End Property

    Public Property UserName() As String
        Get
            Return m_UserName
        End Get
        Set(ByVal Value As String)
            m_UserName = Value
        End Set
    End Property

    ''' <summary>
    ''' Kept only in memory: Clear resets it to empty, and neither LoadSettings nor SaveSettings
    ''' reads or writes it.
    ''' </summary>
    Public Property Password() As String
        Get
            Return m_Password
        End Get
        Set(ByVal Value As String)
            m_Password = Value
        End Set
    End Property

    Public Property SIMSSetting() As DBSSIMSUpload
        Get
            Return m_SIMSSetting
        End Get
        Set(ByVal Value As DBSSIMSUpload)
            m_SIMSSetting = Value
        End Set
    End Property

    Public Property NotesSetting() As DBSNotesUpload
        Get
            Return m_NotesSetting
        End Get
        Set(ByVal Value As DBSNotesUpload)
            m_NotesSetting = Value
        End Set
    End Property

    Public Property NotesLocation() As DBSNotesLocation
        Get
            Return m_NotesLocation
        End Get
        Set(ByVal Value As DBSNotesLocation)
            m_NotesLocation = Value
        End Set
    End Property

    Public Property SMUSetting() As DBSSMUUpload
        Get
            Return m_SMUSetting
        End Get
        Set(ByVal Value As DBSSMUUpload)
            m_SMUSetting = Value
        End Set
    End Property

    Public Property LaborSetting() As DBSLaborUpload
        Get
            Return m_LaborSetting
        End Get
        Set(ByVal Value As DBSLaborUpload)
            m_LaborSetting = Value
        End Set
    End Property

    Public Property MiscellaneousUpload() As DBSMiscUpload
        Get
            Return m_MiscellaneousUpload
        End Get
        Set(ByVal Value As DBSMiscUpload)
            m_MiscellaneousUpload = Value
        End Set
    End Property

    Public Property MileageUpload() As DBSMileageUpload
        Get
            Return m_MileageUpload
        End Get
        Set(ByVal Value As DBSMileageUpload)
            m_MileageUpload = Value
        End Set
    End Property

    ''' <summary>
    ''' Clear does not touch this field, so it stays Nothing until a caller assigns a log.
    ''' </summary>
    Public Property ErrorLog() As ErrorLog
        Get
            Return m_ErrorLog
        End Get
        Set(ByVal Value As ErrorLog)
            m_ErrorLog = Value
        End Set
    End Property

    Public Property IsDebug() As Boolean
        Get
            Return m_IsDebug
        End Get
        Set(ByVal Value As Boolean)
            m_IsDebug = Value
        End Set
    End Property

    Public Property MoveServiceReport() As Boolean
        Get
            Return m_MoveServiceReport
        End Get
        Set(ByVal Value As Boolean)
            m_MoveServiceReport = Value
        End Set
    End Property
    Public Property MoveServiceReportLocation() As String
        Get
            Return m_MoveServiceReportLocation
        End Get
        Set(ByVal Value As String)
            m_MoveServiceReportLocation = Value
        End Set
    End Property

    Public Property StickyPath() As String
        Get
            Return m_StickyPath
        End Get
        Set(ByVal Value As String)
            m_StickyPath = Value
        End Set
    End Property
    ''' <summary>
    ''' Defaults to 300 in Clear. A non-numeric HEIGHT in the file makes Convert.ToInt32 throw,
    ''' which ends LoadSettings and skips every later setting.
    ''' </summary>
    Public Property Height() As Int32
        Get
            Return m_Height
        End Get
        Set(ByVal Value As Int32)
            m_Height = Value
        End Set
    End Property
    Public Property Width() As Int32
        Get
            Return m_Width
        End Get
        Set(ByVal Value As Int32)
            m_Width = Value
        End Set
    End Property
    Public Property PositionLeft() As Int32
        Get
            Return m_PositionLeft
        End Get
        Set(ByVal Value As Int32)
            m_PositionLeft = Value
        End Set
    End Property
    Public Property PositionTop() As Int32
        Get
            Return m_PositionTop
        End Get
        Set(ByVal Value As Int32)
            m_PositionTop = Value
        End Set
    End Property
    ''' <summary>
    ''' The collection is positional, holding ReportColumn objects keyed "1" to "N". SaveSettings
    ''' and CheckCustomColumnSet index it by position and treat position as the HeaderColumn value,
    ''' so a replacement must keep the same size and order.
    ''' </summary>
    Public Property Columns() As Collection
        Get
            Return m_Columns
        End Get
        Set(ByVal Value As Collection)
            m_Columns = Value
        End Set
    End Property

    Public Property EnableDefaultReportLocation() As Boolean
        Get
            Return m_EnableDefaultReportLocation
        End Get
        Set(ByVal Value As Boolean)
            m_EnableDefaultReportLocation = Value
        End Set
    End Property

    Public Property DefaultReportLocation() As String
        Get
            Return m_DefaultReportLocation
        End Get
        Set(ByVal Value As String)
            m_DefaultReportLocation = Value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to FormWindowState.Maximized and is saved as its integer value, so 2 means
    ''' Maximized and 0 means Normal.
    ''' </summary>
    Public Property WindowState() As FormWindowState
        Get
            Return m_WindowState
        End Get
        Set(ByVal Value As FormWindowState)
            m_WindowState = Value
        End Set
    End Property

    Public Property FolderListWidth() As Int32
        Get
            Return m_FolderListWidth
        End Get
        Set(ByVal Value As Int32)
            m_FolderListWidth = Value
        End Set
    End Property

    ''' <summary>
    ''' CheckCustomColumnSet recomputes this flag in the constructor and after every SaveSettings,
    ''' overwriting any value assigned here.
    ''' </summary>
    Public Property IsCustomColumnSet() As Boolean
        Get
            Return m_IsCustomColumnSet
        End Get
        Set(ByVal Value As Boolean)
            m_IsCustomColumnSet = Value
        End Set
    End Property

    Public Property UploadStatistics() As Boolean
        Get
            Return m_UploadStatistics
        End Get
        Set(ByVal Value As Boolean)
            m_UploadStatistics = Value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to "en-US" and is replaced only when the file has a non-empty CURRENTUICULTURE
    ''' element. Setting it does not reload the header names picked up by AssignCurrentCulture.
    ''' </summary>
    Public Property CurrentUICulture() As String
        Get
            Return m_CurrentUICulture
        End Get
        Set(ByVal Value As String)
            m_CurrentUICulture = Value
        End Set
    End Property

    Public Property EnableDefaultDownloadLocation() As Boolean
        Get
            Return m_EnableDefaultDownloadLocation
        End Get
        Set(ByVal Value As Boolean)
            m_EnableDefaultDownloadLocation = Value
        End Set
    End Property

    Public Property DefaultDownloadLocation() As String
        Get
            Return m_DefaultDownloadLocation
        End Get
        Set(ByVal Value As String)
            m_DefaultDownloadLocation = Value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' The order of these calls matters. Header names must be loaded before LoadDisplayObjects
    ''' copies them into columns. The collection must exist before LoadSettings applies DISPLAY
    ''' entries, or that step throws and the load returns False. The Boolean result of LoadSettings
    ''' is ignored here.
    ''' </summary>
    Public Sub New()
        'Clears all private variables
        Clear()

        'Assigns current culture specific langauge resource files
        AssignCurrentCulture()

        'Collection of items kept in the display list
        LoadDisplayObjects()

        'Loat all user defined settings
        LoadSettings()

        'Check for any custom column set
        CheckCustomColumnSet()
    End Sub

    ''' <summary>
    ''' These are the defaults that remain for anything LoadSettings does not find, or finds empty.
    ''' The column collection and the error log are not reset here.
    ''' </summary>
    Private Sub Clear()
        m_DBSUpload = False
        m_DSN = String.Empty
        m_UserName = String.Empty
        m_Password = String.Empty
        m_SIMSSetting = DBSSIMSUpload.DBSNoSIMS
        m_NotesSetting = DBSNotesUpload.DBSNoNotes
        m_NotesLocation = DBSNotesLocation.DBSNotesWorkOrder
        m_SMUSetting = DBSSMUUpload.DBSNoSMU
        m_LaborSetting = DBSLaborUpload.DBSNoLabor
        m_MiscellaneousUpload = DBSMiscUpload.DBSNoMisc
        m_MileageUpload = DBSMileageUpload.DBSNoMileage
        m_MoveServiceReport = False
        m_MoveServiceReportLocation = String.Empty
        m_IsDebug = False
        m_StickyPath = String.Empty
        m_Height = 300
        m_Width = 300
        m_PositionLeft = 0
        m_PositionTop = 0
        m_EnableDefaultReportLocation = False
        m_DefaultReportLocation = String.Empty
        m_WindowState = FormWindowState.Maximized
        m_FolderListWidth = DEFAULT_FOLDERLIST_WIDTH
        m_IsCustomColumnSet = False
        m_UploadStatistics = True
        m_CurrentUICulture = "en-US"
        m_EnableDefaultDownloadLocation = False
        m_DefaultDownloadLocation = String.Empty
    End Sub

    ''' <summary>
    ''' My.Resources looks up each string in the thread's current UI culture at the moment of the
    ''' call. The names must be in modConstants before LoadDisplayObjects runs, because each
    ''' column's Name is copied from these fields once. Reassigning a modConstants field later does
    ''' not change a column that was already named.
    ''' </summary>
    Private Sub AssignCurrentCulture()
        'Load current culture specific language resource files
        modConstants.HC_NAME = My.Resources.modConstants_HC_NAME
        modConstants.HC_SIZE = My.Resources.modConstants_HC_SIZE
        modConstants.HC_MODIFIED = My.Resources.modConstants_HC_MODIFIED
        modConstants.HC_WORKORDER = My.Resources.modConstants_HC_WORKORDER
        modConstants.HC_EMPLOYEEID = My.Resources.modConstants_HC_EMPLOYEEID
        modConstants.HC_CUSTOMER = My.Resources.modConstants_HC_CUSTOMER
        modConstants.HC_DEALERCODE = My.Resources.modConstants_HC_DEALERCODE
        modConstants.HC_MANUFACTURER = My.Resources.modConstants_HC_MANUFACTURER
        modConstants.HC_SERVICEDATE = My.Resources.modConstants_HC_SERVICEDATE
        modConstants.HC_MODEL = My.Resources.modConstants_HC_MODEL
        modConstants.HC_CUSTOMEREQNO = My.Resources.modConstants_HC_CUSTOMEREQNO
        modConstants.HC_SERIALNO = My.Resources.modConstants_HC_SERIALNO
        modConstants.HC_SMU = My.Resources.modConstants_HC_SMU
        modConstants.HC_EQUIPMENTLOC = My.Resources.modConstants_HC_EQUIPMENTLOC
        modConstants.HC_INDATE = My.Resources.modConstants_HC_INDATE
        modConstants.HC_PROMISEDATE = My.Resources.modConstants_HC_PROMISEDATE
        modConstants.HC_OUTDATE = My.Resources.modConstants_HC_OUTDATE
        modConstants.HC_INSTRUCTIONS = My.Resources.modConstants_HC_INSTRUCTIONS
        modConstants.HC_VIN = My.Resources.modConstants_HC_VIN
        modConstants.HC_CABTYPE = My.Resources.modConstants_HC_CABTYPE
        modConstants.HC_VEHICLECONFIG = My.Resources.modConstants_HC_VEHICLECONFIG
        modConstants.HC_SMUUNIT = My.Resources.modConstants_HC_SMUUNIT
        modConstants.HC_ISJOBCOMPLETED = My.Resources.modConstants_HC_ISJOBCOMPLETED
        modConstants.HC_ISTHEREADDITIONALSERVICE = My.Resources.modConstants_HC_ISTHEREADDITIONALSERVICE
    End Sub

    ''' <summary>
    ''' Returns True only when the whole file was read without an exception. It returns False when
    ''' the root element is wrong or anything throws. Fields assigned before a failure keep their
    ''' new values, so a load that breaks partway leaves a mix of file values and defaults.
    ''' </summary>
    Public Function LoadSettings() As Boolean
        Dim fileName As String
        Dim nodeValue As String
        Dim nodeList As XmlNodeList
        Dim nodeIndex As Short
        Dim bCheck As Boolean
        Dim rootElement As XmlElement
        Dim document As XmlDocument
        Dim node As XmlNode

        ' This path is built the same way as in SaveSettings, so a file saved there is found here.
        fileName = modParseText.GetCommonApplicationDataPath() & "\" & m_FileName
        ' Leaving here returns the default Boolean, False, and every field keeps the value set by
        ' Clear.
        If Not System.IO.File.Exists(fileName) Then
            Exit Function
        End If

        Try
            document = New XmlDocument
            ' With no resolver, the document does not fetch external resources such as DTDs or
            ' external entities while loading.
            document.XmlResolver = Nothing
            document.Load(fileName)

            'Verify the root
            If document.DocumentElement.Name <> "UPLOADUTILITY" Then
                ' A file whose root element is not UPLOADUTILITY is rejected before any setting
                ' changes.
                Return False : Exit Function
            End If

            'Setting - Debug
            nodeValue = document.SelectSingleNode("//DEBUG").InnerText.Trim
            ' The "//" path finds DEBUG at any depth, so the SETTINGS wrapper written by
            ' SaveSettings is not required. If the element is missing, SelectSingleNode returns
            ' Nothing and InnerText throws, which ends the load with False. Convert.ToBoolean
            ' accepts "TRUE" or "true" in any case but throws on "1" or "yes".
            If (nodeValue.Length <> 0) Then Me.m_IsDebug = Convert.ToBoolean(nodeValue)
            'Setting - Sticky path
            nodeValue = document.SelectSingleNode("//STICKYPATH").InnerText.Trim
            ' The DSN and the user ID are upper-cased on load. Paths, the culture and the download
            ' location are kept as written (file names are case-sensitive on some systems).
            If (nodeValue.Length <> 0) Then Me.m_StickyPath = nodeValue
            'Setting - DSN
            nodeValue = document.SelectSingleNode("//DSN").InnerText.Trim
            If (nodeValue.Length <> 0) Then Me.m_DSN = nodeValue.ToUpper
            'Setting - Height
            nodeValue = document.SelectSingleNode("//HEIGHT").InnerText.Trim
            If (nodeValue.Length <> 0) Then Me.m_Height = Convert.ToInt32(nodeValue)
            'Setting - Width
            nodeValue = document.SelectSingleNode("//WIDTH").InnerText.Trim
            If (nodeValue.Length <> 0) Then Me.m_Width = Convert.ToInt32(nodeValue)
            'Setting - Position Left
            nodeValue = document.SelectSingleNode("//POSLEFT").InnerText.Trim
            If (nodeValue.Length <> 0) Then Me.m_PositionLeft = Convert.ToInt32(nodeValue)
            'Setting - Position Top
            nodeValue = document.SelectSingleNode("//POSTOP").InnerText.Trim
            If (nodeValue.Length <> 0) Then Me.m_PositionTop = Convert.ToInt32(nodeValue)
            'Setting - Labor
            nodeValue = document.SelectSingleNode("//LABOR").InnerText.Trim
            ' Numeric settings pass through Convert.ToInt16 and are then cast to the enum without
            ' a check. LABOR "1" becomes DBSUploadlabor, while "abc" throws and ends the load.
            If (nodeValue.Length <> 0) Then Me.m_LaborSetting = CType(Convert.ToInt16(nodeValue), DBSLaborUpload)
            'Setting - Notes
            nodeValue = document.SelectSingleNode("//NOTES").InnerText.Trim
            If (nodeValue.Length <> 0) Then Me.m_NotesSetting = CType(Convert.ToInt16(nodeValue), DBSNotesUpload)
            'Setting - Notes Apply
            nodeValue = document.SelectSingleNode("//NOTESAPPLY").InnerText.Trim
            ' NOTESAPPLY "2" becomes DBSNotesSegment. Because this enum starts at 1, the value 0
            ' names no member.
            If (nodeValue.Length <> 0) Then Me.m_NotesLocation = CType(Convert.ToInt16(nodeValue), DBSNotesLocation)
            'Setting - SMU
            nodeValue = document.SelectSingleNode("//SMU").InnerText.Trim
            If (nodeValue.Length <> 0) Then Me.m_SMUSetting = CType(Convert.ToInt16(nodeValue), DBSSMUUpload)
            'Setting - Mileage
            nodeValue = document.SelectSingleNode("//UPLOADMILEAGE").InnerText.Trim
            If (nodeValue.Length <> 0) Then Me.m_MileageUpload = CType(Convert.ToInt16(nodeValue), DBSMileageUpload)
            'Setting - Misc
            nodeValue = document.SelectSingleNode("//UPLOADMISC").InnerText.Trim
            If (nodeValue.Length <> 0) Then Me.m_MiscellaneousUpload = CType(Convert.ToInt16(nodeValue), DBSMiscUpload)
            'Setting - SIMS
            nodeValue = document.SelectSingleNode("//UPLOADSIMS").InnerText.Trim
            If (nodeValue.Length <> 0) Then Me.m_SIMSSetting = CType(Convert.ToInt16(nodeValue), DBSSIMSUpload)
            'Setting - Move Report
            nodeValue = document.SelectSingleNode("//MOVEREPORT").InnerText.Trim
            If (nodeValue.Length <> 0) Then Me.m_MoveServiceReport = Convert.ToBoolean(nodeValue)
            'Setting - Move Report Location
            nodeValue = document.SelectSingleNode("//MOVELOCATION").InnerText.Trim
            If (nodeValue.Length <> 0) Then Me.m_MoveServiceReportLocation = nodeValue
            'Setting - UserName
            nodeValue = document.SelectSingleNode("//USERID").InnerText.Trim
            If (nodeValue.Length <> 0) Then Me.m_UserName = nodeValue.ToUpper
            'Setting - Enable Default Report Location
            nodeValue = document.SelectSingleNode("//ENABLEDEFAULTREPORTLOCATION").InnerText.Trim
            If (nodeValue.Length <> 0) Then Me.m_EnableDefaultReportLocation = Convert.ToBoolean(nodeValue)
            'Setting Default Report Location
            nodeValue = document.SelectSingleNode("//DEFAULTREPORTLOCATION").InnerText.Trim
            If (nodeValue.Length <> 0) Then Me.m_DefaultReportLocation = nodeValue
            'Setting - Window State
            nodeValue = document.SelectSingleNode("//WINDOWSTATE").InnerText.Trim
            ' WINDOWSTATE "0" gives Normal and "2" gives Maximized, matching the integer written
            ' by SaveSettings.
            If (nodeValue.Length <> 0) Then Me.m_WindowState = CType(Convert.ToInt16(nodeValue), Windows.Forms.FormWindowState)
            'Setting - Folder List Width
            nodeValue = document.SelectSingleNode("//FOLDERLISTWIDTH").InnerText.Trim
            If (nodeValue.Length <> 0) Then Me.m_FolderListWidth = Convert.ToInt32(nodeValue)
            'Setting - Upate Statistics
            nodeValue = document.SelectSingleNode("//UPLOADSTATS").InnerText.Trim
            If (nodeValue.Length <> 0) Then Me.m_UploadStatistics = Convert.ToBoolean(nodeValue)
            'Setting - Current UI Culture
            If (document.GetElementsByTagName("CURRENTUICULTURE").Count > 0) Then
                ' The last three settings are guarded by a count check, so a file without them
                ' still loads completely. That differs from the settings above, where a missing
                ' element aborts the load.
                nodeValue = document.SelectSingleNode("//CURRENTUICULTURE").InnerText.Trim
                If (nodeValue.Length <> 0) Then Me.m_CurrentUICulture = nodeValue
            End If
            'Setting - Enable default download location
            If (document.GetElementsByTagName("ENABLEDEFAULTDOWNLOADLOCATION").Count > 0) Then
                nodeValue = document.SelectSingleNode("//ENABLEDEFAULTDOWNLOADLOCATION").InnerText.Trim
                ' SaveSettings writes this one through CStr, giving "True" or "False" instead of
                ' upper case, and Convert.ToBoolean reads both forms.
                If (nodeValue.Length <> 0) Then Me.m_EnableDefaultDownloadLocation = Convert.ToBoolean(nodeValue)
            End If
            'Setting - Default Doenload location
            If (document.GetElementsByTagName("DEFAULTDOWNLOADLOCATION").Count > 0) Then
                nodeValue = document.SelectSingleNode("//DEFAULTDOWNLOADLOCATION").InnerText.Trim
                If (nodeValue.Length <> 0) Then Me.m_DefaultDownloadLocation = nodeValue
            End If

            'Load the display settings
            rootElement = document.DocumentElement
            ' The absolute path matches only DISPLAY elements that sit directly under the root,
            ' which is where SaveSettings writes them.
            nodeList = rootElement.SelectNodes("/UPLOADUTILITY/DISPLAY")
            For Each node In nodeList
                ' node("ID") returns the first child element named ID, or Nothing if there is
                ' none, and Nothing makes the next InnerText throw and ends the whole load. VB
                ' treats a Nothing string as empty in this comparison, so an entry with an empty
                ' ID is skipped.
                If node("ID").InnerText.Trim <> Nothing Then
                    'Verify valid id
                    nodeIndex = Convert.ToInt16(node("ID").InnerText.Trim)
                    ' IDs outside 1 to 24 are skipped without error, while a value too large for
                    ' Int16, such as "40000", throws. For an accepted ID, each non-empty VISIBLE,
                    ' ORDER or WIDTH is applied late-bound to the column at that position. For
                    ' example, ID 5 with VISIBLE FALSE hides the EmployeeId column.
                    If nodeIndex > 0 And nodeIndex <= 24 Then
                        'VISIBLE
                        If node("VISIBLE").InnerText.Trim <> Nothing Then m_Columns.Item(CInt(nodeIndex)).Visible = Convert.ToBoolean(node("VISIBLE").InnerText.Trim)
                        'ORDER
                        If node("ORDER").InnerText.Trim <> Nothing Then m_Columns.Item(CInt(nodeIndex)).Order = Convert.ToInt16(node("ORDER").InnerText.Trim)
                        'WIDTH
                        If node("WIDTH").InnerText.Trim <> Nothing Then m_Columns.Item(CInt(nodeIndex)).Width = Convert.ToInt32(node("WIDTH").InnerText.Trim)
                    End If
                End If
            Next

            'Finally return true
            bCheck = True
        Catch ex As Exception
            ' Every failure above lands here, including missing elements, bad number or Boolean
            ' text, and overflow. Values already applied are not rolled back.
            bCheck = False
        End Try

        Return bCheck
    End Function

    ''' <summary>
    ''' Overwrites the file on every call. The work is not wrapped in a Try, so an I/O error such as
    ''' missing write access reaches the caller. The output is a SETTINGS element followed by
    ''' DISPLAY elements placed directly under UPLOADUTILITY, the shapes that LoadSettings queries.
    ''' </summary>
    Public Sub SaveSettings()
        Dim intCount As Short
        Dim fileName As String
        Dim writer As XmlTextWriter

        fileName = modParseText.GetCommonApplicationDataPath() & "\" & m_FileName
        ' Passing Nothing as the encoding makes the writer produce UTF-8.
        writer = New XmlTextWriter(fileName, Nothing)
        With writer
            .Indentation = 4
            .IndentChar = CChar(" ")
            .Formatting = System.Xml.Formatting.Indented
            .WriteStartDocument()
            .WriteStartElement("UPLOADUTILITY")
            'Write the settings
            .WriteStartElement("SETTINGS")
            ' IIf evaluates both branches and returns Object, hence the CType back to String.
            ' Booleans are written as "TRUE" or "FALSE".
            .WriteElementString("DEBUG", CType(IIf(Me.m_IsDebug, "TRUE", "FALSE"), String))
            .WriteElementString("DSN", Me.m_DSN)
            .WriteElementString("USERID", Me.m_UserName)
            ' Enum settings are written as integer text, for example "1" for DBSUploadlabor, which
            ' is the form LoadSettings parses back with Convert.ToInt16.
            .WriteElementString("LABOR", CType(Me.m_LaborSetting, Integer).ToString)
            .WriteElementString("SMU", CType(Me.m_SMUSetting, Integer).ToString)
            .WriteElementString("UPLOADMILEAGE", CType(Me.m_MileageUpload, Integer).ToString)
            .WriteElementString("UPLOADMISC", CType(Me.m_MiscellaneousUpload, Integer).ToString)
            .WriteElementString("UPLOADSIMS", CType(Me.m_SIMSSetting, Integer).ToString)
            .WriteElementString("NOTES", CType(Me.m_NotesSetting, Integer).ToString)
            .WriteElementString("NOTESAPPLY", CType(Me.m_NotesLocation, Integer).ToString)
            .WriteElementString("MOVELOCATION", Me.m_MoveServiceReportLocation)
            .WriteElementString("MOVEREPORT", CType(IIf(Me.m_MoveServiceReport, "TRUE", "FALSE"), String))
            .WriteElementString("ENABLEDEFAULTREPORTLOCATION", CType(IIf(Me.m_EnableDefaultReportLocation, "TRUE", "FALSE"), String))
            .WriteElementString("DEFAULTREPORTLOCATION", Me.m_DefaultReportLocation)
            .WriteElementString("STICKYPATH", Me.m_StickyPath)
            .WriteElementString("HEIGHT", Me.m_Height.ToString)
            .WriteElementString("WIDTH", Me.m_Width.ToString)
            .WriteElementString("POSLEFT", Me.m_PositionLeft.ToString)
            .WriteElementString("POSTOP", Me.m_PositionTop.ToString)
            .WriteElementString("WINDOWSTATE", CType(Me.m_WindowState, Integer).ToString)
            .WriteElementString("FOLDERLISTWIDTH", Me.m_FolderListWidth.ToString)
            .WriteElementString("UPLOADSTATS", CType(IIf(Me.m_UploadStatistics, "TRUE", "FALSE"), String))
            .WriteElementString("ENABLEDEFAULTDOWNLOADLOCATION", CStr(Me.m_EnableDefaultDownloadLocation))
            .WriteElementString("DEFAULTDOWNLOADLOCATION", Me.m_DefaultDownloadLocation)
            .WriteEndElement()

            ' The loop counter is both the collection position and the written ID, so each ID
            ' equals the HeaderColumn value that LoadSettings checks against 1 to 24.
            For intCount = 1 To TOTAL_HEADER_COLUMNS
                .WriteStartElement("DISPLAY")
                .WriteElementString("ID", intCount.ToString)
                ' NAME is written, but LoadSettings never reads it back; column names always come
                ' from the resources.
                .WriteElementString("NAME", CStr(Me.m_Columns(intCount).Name))
                .WriteElementString("VISIBLE", CType(IIf(Me.m_Columns.Item(intCount).Visible, "TRUE", "FALSE"), String))
                .WriteElementString("ORDER", Me.m_Columns.Item(intCount).Order.ToString)
                .WriteElementString("WIDTH", Me.m_Columns.Item(intCount).Width.ToString)
                .WriteEndElement()
            Next

            .WriteEndElement()
            .WriteEndDocument()
            .Flush()
            ' Closing releases the file, so a later LoadSettings or SaveSettings can open it
            ' again.
            .Close()
        End With
        ' After the file is closed, CheckCustomColumnSet recomputes the flag from the columns just
        ' written.
        writer = Nothing

        'Check for the custom columns after resaving the changes
        CheckCustomColumnSet()
    End Sub

    ''' <summary>
    ''' Builds a new collection each time, discarding any earlier one. Items are added in order, so
    ''' position i carries the key CStr(i) and HeaderColumn values can be used directly as
    ''' positions.
    ''' </summary>
    Private Sub LoadDisplayObjects()
        Dim intCount As Int16
        m_Columns = New Collection
        For intCount = 1 To TOTAL_HEADER_COLUMNS
            m_Columns.Add(New ReportColumn, CStr(intCount))
        Next

        ' Six columns are made visible by default, with Order 1 to 6: WorkOrder, EmployeeId and
        ' Customer first, then Name, Size and Modified. LoadSettings may then override visibility,
        ' order and width from DISPLAY entries.
        m_Columns.Item(HeaderColumn.WorkOrder).Name = modConstants.HC_WORKORDER
        m_Columns.Item(HeaderColumn.WorkOrder).Order = 1
        m_Columns.Item(HeaderColumn.WorkOrder).Visible = True

        m_Columns.Item(HeaderColumn.EmployeeId).Name = modConstants.HC_EMPLOYEEID
        m_Columns.Item(HeaderColumn.EmployeeId).Order = 2
        m_Columns.Item(HeaderColumn.EmployeeId).Visible = True

        m_Columns.Item(HeaderColumn.Customer).Name = modConstants.HC_CUSTOMER
        m_Columns.Item(HeaderColumn.Customer).Order = 3
        m_Columns.Item(HeaderColumn.Customer).Visible = True

        m_Columns.Item(HeaderColumn.Name).Name = modConstants.HC_NAME
        m_Columns.Item(HeaderColumn.Name).Order = 4
        m_Columns.Item(HeaderColumn.Name).Visible = True

        m_Columns.Item(HeaderColumn.Size).Name = modConstants.HC_SIZE
        m_Columns.Item(HeaderColumn.Size).Order = 5
        m_Columns.Item(HeaderColumn.Size).Visible = True

        m_Columns.Item(HeaderColumn.Modified).Name = modConstants.HC_MODIFIED
        m_Columns.Item(HeaderColumn.Modified).Order = 6
        m_Columns.Item(HeaderColumn.Modified).Visible = True

        ' These remaining columns only get a name here. Their Order, Visible and Width stay
        ' whatever a new ReportColumn holds until LoadSettings applies saved values.
        m_Columns.Item(HeaderColumn.DealerCode).Name = modConstants.HC_DEALERCODE
        m_Columns.Item(HeaderColumn.Manufacturer).Name = modConstants.HC_MANUFACTURER
        m_Columns.Item(HeaderColumn.ServiceDate).Name = modConstants.HC_SERVICEDATE
        m_Columns.Item(HeaderColumn.Model).Name = modConstants.HC_MODEL
        m_Columns.Item(HeaderColumn.CustomerEqNo).Name = modConstants.HC_CUSTOMEREQNO
        m_Columns.Item(HeaderColumn.SerialNo).Name = modConstants.HC_SERIALNO
        m_Columns.Item(HeaderColumn.SMU).Name = modConstants.HC_SMU
        m_Columns.Item(HeaderColumn.EquipmentLoc).Name = modConstants.HC_EQUIPMENTLOC
        m_Columns.Item(HeaderColumn.InDate).Name = modConstants.HC_INDATE
        m_Columns.Item(HeaderColumn.PromiseDate).Name = modConstants.HC_PROMISEDATE
        m_Columns.Item(HeaderColumn.OutDate).Name = modConstants.HC_OUTDATE
        m_Columns.Item(HeaderColumn.Instructions).Name = modConstants.HC_INSTRUCTIONS
        m_Columns.Item(HeaderColumn.VIN).Name = modConstants.HC_VIN
        m_Columns.Item(HeaderColumn.CabType).Name = modConstants.HC_CABTYPE
        m_Columns.Item(HeaderColumn.VehicleConfig).Name = modConstants.HC_VEHICLECONFIG
        m_Columns.Item(HeaderColumn.SMUUnit).Name = modConstants.HC_SMUUNIT
        m_Columns.Item(HeaderColumn.IsJobCompleted).Name = modConstants.HC_ISJOBCOMPLETED
        m_Columns.Item(HeaderColumn.IsThereAdditionalService).Name = modConstants.HC_ISTHEREADDITIONALSERVICE
    End Sub

    ''' <summary>
    ''' Positions 1 to 3 are Name, Size and Modified, and the flag becomes True as soon as any
    ''' column from position 4 onward is visible. With the defaults, WorkOrder at position 4 is
    ''' visible, so the flag is True. It is False only when every column from 4 to Count is hidden,
    ''' for example when only Name, Size and Modified are shown.
    ''' </summary>
    Private Sub CheckCustomColumnSet()
        Dim intIndex As Integer

        ' Reset before scanning, so a True left from an earlier check cannot survive once every
        ' column from position 4 onward is hidden.
        m_IsCustomColumnSet = False
        For intIndex = 4 To m_Columns.Count
            If m_Columns.Item(intIndex).Visible = True Then
                m_IsCustomColumnSet = True
                Exit For
            End If
        Next
    End Sub

End Class
