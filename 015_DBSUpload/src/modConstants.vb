' Holds the shared text and numbers for the upload utility: list column header text, registry key
' and value names, the application name, culture names, list and window sizing values, and the
' names of the log stylesheet and HTML files. The upload and viewer helpers in modMain read the
' registry and log file constants. Everything here is a Const except the HC_ header strings.
Imports System.Resources.ResourceManager

Module modConstants

#Region " Global Variables "

  ''' <summary>
  ''' These header texts are Public variables rather than constants, so any code can reassign them
  ''' at run time. The first five start with the same text as the HC_ENGLISH_ constants.
  ''' </summary>
  Public HC_NAME As String = "Name"
  Public HC_SIZE As String = "Size"
  Public HC_MODIFIED As String = "Modified"
  Public HC_DATEMODIFIED As String = "Date Modified"
  Public HC_TYPE As String = "Type"
  Public HC_WORKORDER As String = "Work Order"
  Public HC_EMPLOYEEID As String = "Employee ID"
  Public HC_CUSTOMER As String = "Customer"
  Public HC_DEALERCODE As String = "Dealer Code"
  Public HC_MANUFACTURER As String = "Manufacturer"
  Public HC_SERVICEDATE As String = "Service Date"
  Public HC_MODEL As String = "Model"
  Public HC_CUSTOMEREQNO As String = "Customer Equipment No"
  Public HC_SERIALNO As String = "Serial Number"
  Public HC_SMU As String = "SMU Value"
  Public HC_EQUIPMENTLOC As String = "Equipment Location"
  Public HC_INDATE As String = "In Date"
  Public HC_PROMISEDATE As String = "Promise Date"
  Public HC_OUTDATE As String = "Out Date"
  Public HC_INSTRUCTIONS As String = "Instructions"
  Public HC_VIN As String = "VIN"
  Public HC_CABTYPE As String = "Cab Type"
  Public HC_VEHICLECONFIG As String = "Vehicle Config"
  Public HC_SMUUNIT As String = "SMU Unit"
  Public HC_ISJOBCOMPLETED As String = "Is Job Completed"
  Public HC_ISTHEREADDITIONALSERVICE As String = "Is There Additional Service"
#End Region

#Region " Registry Constants "

  ''' <summary>
  ''' RptUtilityLoc opens this subkey read-only under LocalMachine and reads the REG_SR_LOCATION
  ''' value. It then appends "Executables" to that value to get the folder that holds the report
  ''' viewer.
  ''' </summary>
  Public Const REG_SRUTIL_KEY As String = "SOFTWARE\Bellatec\Service Report"
  Public Const REG_SR_LOCATION As String = "Directory"
  Public Const REG_PATH As String = "DefaultPath"
  ''' <summary>
  ''' OpenInsideServiceReport spells out this same executable name directly instead of using the
  ''' constant.
  ''' </summary>
  Public Const REG_SR_NAME As String = "RptServer.exe"

  Public Const REG_HELP_PATH As String = "help"
  Public Const REG_HELP_FILE As String = "DBSUpload.HLP"
  Public Const REG_HELP_FILE_CHM1 As String = "DBSUPLOADHELP_"
  Public Const REG_HELP_FILE_CHM2 As String = ".chm"

#End Region

#Region " Application Name/Default Path Constants "

  Public Const STR_APP_NAME As String = "SIMS DBS Upload Utility"
  Public Const STR_APP_DESC As String = "Utility used to upload the SIMS records from the Service " & _
      "Technician Workbench into DBS."

  Public Const STR_BELLATEC As String = "Bellatec"
#End Region

#Region " File Constants "
  Public Const COLON_SPACE As String = ": "
  Public Const LEFT_BRACKET As String = " ("
  Public Const RIGHT_BRACKET As String = ") "

  Public Const DBS_UPLOAD_NONE As String = "(NONE)"
  Public Const DBS_WORKORDER_LENGTH As Short = 10

#End Region

#Region " Culture information "

  Public Const CULTURE_NAME_ENGLISH As String = "en-US"
  Public Const CULTURE_NAME_FRENCH As String = "fr-FR"
  Public Const CULTURE_NAME_GERMAN As String = "de-DE"
  Public Const CULTURE_NAME_ITALIAN As String = "it-IT"
  Public Const CULTURE_NAME_PORTUGUESE As String = "pt-PT"
  Public Const CULTURE_NAME_SPANISH As String = "es-ES"

  'Header Column constants
  Public Const HC_ENGLISH_NAME As String = "Name"
  Public Const HC_ENGLISH_SIZE As String = "Size"
  Public Const HC_ENGLISH_MODIFIED As String = "Modified"
  Public Const HC_ENGLISH_DATEMODIFIED As String = "Date Modified"
  Public Const HC_ENGLISH_TYPE As String = "Type"
#End Region

#Region " FlexList constants "
  Public Const MIN_COL_WIDTH As Short = 100
  ''' <summary>
  ''' Equals HeaderColumn.WorkOrder (4), because the Name, Size and Modified columns take positions
  ''' 1 to 3.
  ''' </summary>
  Public Const STARTING_CUSTOM_COLUMN As Short = 4

#End Region

#Region " FlexList tree constants "
  'Default positions and size.
  Public Const WINDOW_DEFAULT_POS_LEFT As Short = 0
  Public Const WINDOW_DEFAULT_POS_TOP As Short = 0
  Public Const WINDOW_DEFAULT_WIDTH As Short = 500
  Public Const WINDOW_DEFAULT_HEIGHT As Short = 425

  Public Const SPLITTER_DEFAULT_MIN_SIZE As Short = 75
  Public Const SPLITTER_DEFAULT_MIN_EXTRA As Short = 100

#End Region

#Region " Transaltion constants "

  ''' <summary>
  ''' CopyResourceToApplicationDataPath copies the XSL and CSS files from manifest resources named
  ''' "DBSUpload." plus these names. It copies each one only when the file is missing from the
  ''' common application data folder. The HTML names are not copied.
  ''' </summary>
  Public Const UPLOAD_LOG_XSL_FILE As String = "UploadLog.xsl"
  Public Const UPLOAD_LOG_HTML_FILE As String = "UPLOADLOG.HTML"
  Public Const UPLOAD_LOG_CSS_FILE As String = "uploadlog.css"
  Public Const DOWNLOAD_LOG_XSL_FILE As String = "DownloadLog.xsl"
  Public Const DOWNLOAD_LOG_HTML_FILE As String = "DOWNLOADLOG.HTML"
  Public Const DOWNLOAD_LOG_CSS_FILE As String = "downloadlog.css"

#End Region

End Module
