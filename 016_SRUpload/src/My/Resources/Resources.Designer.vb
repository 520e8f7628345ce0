Option Strict On
Option Explicit On


Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "2.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources
        
        Private resourceMan As Global.System.Resources.ResourceManager
        
        Private resourceCulture As Global.System.Globalization.CultureInfo
        
        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("SRUpload.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        Friend ReadOnly Property modConstants_HC_CABTYPE() As String
            Get
                Return ResourceManager.GetString("modConstants_HC_CABTYPE", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property modConstants_HC_CUSTOMER() As String
            Get
                Return ResourceManager.GetString("modConstants_HC_CUSTOMER", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property modConstants_HC_CUSTOMEREQNO() As String
            Get
                Return ResourceManager.GetString("modConstants_HC_CUSTOMEREQNO", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property modConstants_HC_DEALERCODE() As String
            Get
                Return ResourceManager.GetString("modConstants_HC_DEALERCODE", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property modConstants_HC_EMPLOYEEID() As String
            Get
                Return ResourceManager.GetString("modConstants_HC_EMPLOYEEID", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property modConstants_HC_EQUIPMENTLOC() As String
            Get
                Return ResourceManager.GetString("modConstants_HC_EQUIPMENTLOC", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property modConstants_HC_INDATE() As String
            Get
                Return ResourceManager.GetString("modConstants_HC_INDATE", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property modConstants_HC_INSTRUCTIONS() As String
            Get
                Return ResourceManager.GetString("modConstants_HC_INSTRUCTIONS", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property modConstants_HC_ISJOBCOMPLETED() As String
            Get
                Return ResourceManager.GetString("modConstants_HC_ISJOBCOMPLETED", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property modConstants_HC_ISTHEREADDITIONALSERVICE() As String
            Get
                Return ResourceManager.GetString("modConstants_HC_ISTHEREADDITIONALSERVICE", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property modConstants_HC_MANUFACTURER() As String
            Get
                Return ResourceManager.GetString("modConstants_HC_MANUFACTURER", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property modConstants_HC_MODEL() As String
            Get
                Return ResourceManager.GetString("modConstants_HC_MODEL", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property modConstants_HC_MODIFIED() As String
            Get
                Return ResourceManager.GetString("modConstants_HC_MODIFIED", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property modConstants_HC_NAME() As String
            Get
                Return ResourceManager.GetString("modConstants_HC_NAME", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property modConstants_HC_OUTDATE() As String
            Get
                Return ResourceManager.GetString("modConstants_HC_OUTDATE", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property modConstants_HC_PROMISEDATE() As String
            Get
                Return ResourceManager.GetString("modConstants_HC_PROMISEDATE", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property modConstants_HC_SERIALNO() As String
            Get
                Return ResourceManager.GetString("modConstants_HC_SERIALNO", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property modConstants_HC_SERVICEDATE() As String
            Get
                Return ResourceManager.GetString("modConstants_HC_SERVICEDATE", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property modConstants_HC_SIZE() As String
            Get
                Return ResourceManager.GetString("modConstants_HC_SIZE", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property modConstants_HC_SMU() As String
            Get
                Return ResourceManager.GetString("modConstants_HC_SMU", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property modConstants_HC_SMUUNIT() As String
            Get
                Return ResourceManager.GetString("modConstants_HC_SMUUNIT", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property modConstants_HC_VEHICLECONFIG() As String
            Get
                Return ResourceManager.GetString("modConstants_HC_VEHICLECONFIG", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property modConstants_HC_VIN() As String
            Get
                Return ResourceManager.GetString("modConstants_HC_VIN", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property modConstants_HC_WORKORDER() As String
            Get
                Return ResourceManager.GetString("modConstants_HC_WORKORDER", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_APP_CANCELLED_UPLOAD() As String
            Get
                Return ResourceManager.GetString("RES_APP_CANCELLED_UPLOAD", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_APP_NAME() As String
            Get
                Return ResourceManager.GetString("RES_APP_NAME", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_CHARGE_CODE() As String
            Get
                Return ResourceManager.GetString("RES_CHARGE_CODE", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_CHECK_USER_PASSWD() As String
            Get
                Return ResourceManager.GetString("RES_CHECK_USER_PASSWD", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_CONTACT_DCS() As String
            Get
                Return ResourceManager.GetString("RES_CONTACT_DCS", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_CONTACT_IT() As String
            Get
                Return ResourceManager.GetString("RES_CONTACT_IT", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_COST() As String
            Get
                Return ResourceManager.GetString("RES_COST", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_CRG_COMBINATION_NOT_FOUND() As String
            Get
                Return ResourceManager.GetString("RES_CRG_COMBINATION_NOT_FOUND", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_CRG_COMBINATION_VALIDATING() As String
            Get
                Return ResourceManager.GetString("RES_CRG_COMBINATION_VALIDATING", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_CRG_NOT_FOUND() As String
            Get
                Return ResourceManager.GetString("RES_CRG_NOT_FOUND", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_CRG_SIZE() As String
            Get
                Return ResourceManager.GetString("RES_CRG_SIZE", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_CRG_SIZE_INVALID() As String
            Get
                Return ResourceManager.GetString("RES_CRG_SIZE_INVALID", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_CRG_VALIDATING() As String
            Get
                Return ResourceManager.GetString("RES_CRG_VALIDATING", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_DBS_CHECK_SETTINGS() As String
            Get
                Return ResourceManager.GetString("RES_DBS_CHECK_SETTINGS", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_DBS_COMMITED() As String
            Get
                Return ResourceManager.GetString("RES_DBS_COMMITED", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_DBS_CONNECT_ERROR() As String
            Get
                Return ResourceManager.GetString("RES_DBS_CONNECT_ERROR", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_DBS_CONNECTING() As String
            Get
                Return ResourceManager.GetString("RES_DBS_CONNECTING", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_DBS_CONNECTION_SUCCESS() As String
            Get
                Return ResourceManager.GetString("RES_DBS_CONNECTION_SUCCESS", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_DBS_INCORRECT_ODBC() As String
            Get
                Return ResourceManager.GetString("RES_DBS_INCORRECT_ODBC", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_DBS_INVALID_DATABASE() As String
            Get
                Return ResourceManager.GetString("RES_DBS_INVALID_DATABASE", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_DBS_INVALID_LIBRARY() As String
            Get
                Return ResourceManager.GetString("RES_DBS_INVALID_LIBRARY", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_DBS_NO_DATABASE() As String
            Get
                Return ResourceManager.GetString("RES_DBS_NO_DATABASE", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_DBS_REVIEW() As String
            Get
                Return ResourceManager.GetString("RES_DBS_REVIEW", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_DBS_SETTINGS_ERROR() As String
            Get
                Return ResourceManager.GetString("RES_DBS_SETTINGS_ERROR", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_DBS_TRANSACTION_ABORTED() As String
            Get
                Return ResourceManager.GetString("RES_DBS_TRANSACTION_ABORTED", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_DBS_UNEXPECTED_ERROR() As String
            Get
                Return ResourceManager.GetString("RES_DBS_UNEXPECTED_ERROR", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_DBS_UPLOAD_BEGIN() As String
            Get
                Return ResourceManager.GetString("RES_DBS_UPLOAD_BEGIN", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_DBS_VERIFY_SR() As String
            Get
                Return ResourceManager.GetString("RES_DBS_VERIFY_SR", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_DEBUG_INFO() As String
            Get
                Return ResourceManager.GetString("RES_DEBUG_INFO", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_DISTANCE() As String
            Get
                Return ResourceManager.GetString("RES_DISTANCE", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_DLR_RETRIEVEEND() As String
            Get
                Return ResourceManager.GetString("RES_DLR_RETRIEVEEND", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_DLR_RETRIEVEERROR() As String
            Get
                Return ResourceManager.GetString("RES_DLR_RETRIEVEERROR", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_DLR_RETRIEVESTART() As String
            Get
                Return ResourceManager.GetString("RES_DLR_RETRIEVESTART", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_DOWNLOAD_CANCELLED() As String
            Get
                Return ResourceManager.GetString("RES_DOWNLOAD_CANCELLED", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_EMP_DONOT_MATCH() As String
            Get
                Return ResourceManager.GetString("RES_EMP_DONOT_MATCH", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_EMP_GETTING() As String
            Get
                Return ResourceManager.GetString("RES_EMP_GETTING", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_EMP_VALIDATING() As String
            Get
                Return ResourceManager.GetString("RES_EMP_VALIDATING", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_EMPID_BLANK() As String
            Get
                Return ResourceManager.GetString("RES_EMPID_BLANK", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_EMPID_LENGTH_INVALID() As String
            Get
                Return ResourceManager.GetString("RES_EMPID_LENGTH_INVALID", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_EMPID_NOT_FOUND() As String
            Get
                Return ResourceManager.GetString("RES_EMPID_NOT_FOUND", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_EMPID_SIZE() As String
            Get
                Return ResourceManager.GetString("RES_EMPID_SIZE", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_EMPID_SIZE_INVALID() As String
            Get
                Return ResourceManager.GetString("RES_EMPID_SIZE_INVALID", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_EMPID_VALIDATED() As String
            Get
                Return ResourceManager.GetString("RES_EMPID_VALIDATED", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_ERROR() As String
            Get
                Return ResourceManager.GetString("RES_ERROR", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_GROUPNO() As String
            Get
                Return ResourceManager.GetString("RES_GROUPNO", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_GROUPNO_INVALID() As String
            Get
                Return ResourceManager.GetString("RES_GROUPNO_INVALID", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_GROUPNO_NULL() As String
            Get
                Return ResourceManager.GetString("RES_GROUPNO_NULL", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_HDR_NOTES_SUCCESS() As String
            Get
                Return ResourceManager.GetString("RES_HDR_NOTES_SUCCESS", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_HDR_NOTES_UPDATE() As String
            Get
                Return ResourceManager.GetString("RES_HDR_NOTES_UPDATE", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_HDR_TOTAL_ERROR() As String
            Get
                Return ResourceManager.GetString("RES_HDR_TOTAL_ERROR", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_HDR_VALIDATING() As String
            Get
                Return ResourceManager.GetString("RES_HDR_VALIDATING", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_INS_DOWNLOAD_BEGIN() As String
            Get
                Return ResourceManager.GetString("RES_INS_DOWNLOAD_BEGIN", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_INS_DOWNLOAD_ERROR() As String
            Get
                Return ResourceManager.GetString("RES_INS_DOWNLOAD_ERROR", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_INS_DOWNLOAD_SUCCESS() As String
            Get
                Return ResourceManager.GetString("RES_INS_DOWNLOAD_SUCCESS", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_LABOR_CODE() As String
            Get
                Return ResourceManager.GetString("RES_LABOR_CODE", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_LBR_APPR_INFO() As String
            Get
                Return ResourceManager.GetString("RES_LBR_APPR_INFO", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_LBR_APPROVAL_MUST_SET() As String
            Get
                Return ResourceManager.GetString("RES_LBR_APPROVAL_MUST_SET", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_LBR_APPROVAL_NOT_SET() As String
            Get
                Return ResourceManager.GetString("RES_LBR_APPROVAL_NOT_SET", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_LBR_BEGIN() As String
            Get
                Return ResourceManager.GetString("RES_LBR_BEGIN", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_LBR_COUNT() As String
            Get
                Return ResourceManager.GetString("RES_LBR_COUNT", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_LBR_DEALER_STORE_NOT_SET() As String
            Get
                Return ResourceManager.GetString("RES_LBR_DEALER_STORE_NOT_SET", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_LBR_DESELECT() As String
            Get
                Return ResourceManager.GetString("RES_LBR_DESELECT", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_LBR_DONOT_EXIST() As String
            Get
                Return ResourceManager.GetString("RES_LBR_DONOT_EXIST", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_LBR_EMP_NOT_APPROVER() As String
            Get
                Return ResourceManager.GetString("RES_LBR_EMP_NOT_APPROVER", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_LBR_EMP_NOT_SET() As String
            Get
                Return ResourceManager.GetString("RES_LBR_EMP_NOT_SET", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_LBR_ERROR() As String
            Get
                Return ResourceManager.GetString("RES_LBR_ERROR", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_LBR_MANHOURS() As String
            Get
                Return ResourceManager.GetString("RES_LBR_MANHOURS", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_LBR_MANHOURS_INVALID() As String
            Get
                Return ResourceManager.GetString("RES_LBR_MANHOURS_INVALID", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_LBR_MANHOURS_MAX() As String
            Get
                Return ResourceManager.GetString("RES_LBR_MANHOURS_MAX", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_LBR_MORE_HELP() As String
            Get
                Return ResourceManager.GetString("RES_LBR_MORE_HELP", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_LBR_NULL() As String
            Get
                Return ResourceManager.GetString("RES_LBR_NULL", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_LBR_OT_SIZE_INVALID() As String
            Get
                Return ResourceManager.GetString("RES_LBR_OT_SIZE_INVALID", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_LBR_SEQ_BEGIN() As String
            Get
                Return ResourceManager.GetString("RES_LBR_SEQ_BEGIN", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_LBR_SIZE_INVALID() As String
            Get
                Return ResourceManager.GetString("RES_LBR_SIZE_INVALID", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_LBR_SKIP() As String
            Get
                Return ResourceManager.GetString("RES_LBR_SKIP", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_LBR_START_END_SAME() As String
            Get
                Return ResourceManager.GetString("RES_LBR_START_END_SAME", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_LBR_SUCCESS() As String
            Get
                Return ResourceManager.GetString("RES_LBR_SUCCESS", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_LBR_UPLOADED() As String
            Get
                Return ResourceManager.GetString("RES_LBR_UPLOADED", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_LBR_VALIDATED() As String
            Get
                Return ResourceManager.GetString("RES_LBR_VALIDATED", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_LBR_VALIDATING() As String
            Get
                Return ResourceManager.GetString("RES_LBR_VALIDATING", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_LBR_VALIDATING_CODE() As String
            Get
                Return ResourceManager.GetString("RES_LBR_VALIDATING_CODE", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_LBR_WOSTNO_USED() As String
            Get
                Return ResourceManager.GetString("RES_LBR_WOSTNO_USED", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_LOGGING_ERROR() As String
            Get
                Return ResourceManager.GetString("RES_LOGGING_ERROR", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_LOGGING_FAILED() As String
            Get
                Return ResourceManager.GetString("RES_LOGGING_FAILED", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_LOGGING_FAILED2() As String
            Get
                Return ResourceManager.GetString("RES_LOGGING_FAILED2", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_LOGGING_FAILED3() As String
            Get
                Return ResourceManager.GetString("RES_LOGGING_FAILED3", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_MLD_VALIDATING() As String
            Get
                Return ResourceManager.GetString("RES_MLD_VALIDATING", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_MLG_BEGIN() As String
            Get
                Return ResourceManager.GetString("RES_MLG_BEGIN", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_MLG_DATE_MISSING() As String
            Get
                Return ResourceManager.GetString("RES_MLG_DATE_MISSING", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_MLG_DISTANCE_SIZE() As String
            Get
                Return ResourceManager.GetString("RES_MLG_DISTANCE_SIZE", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_MLG_DISTANCE_SIZE_INVALID() As String
            Get
                Return ResourceManager.GetString("RES_MLG_DISTANCE_SIZE_INVALID", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_MLG_ERROR() As String
            Get
                Return ResourceManager.GetString("RES_MLG_ERROR", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_MLG_NO_RECORDS() As String
            Get
                Return ResourceManager.GetString("RES_MLG_NO_RECORDS", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_MLG_SUCCESS() As String
            Get
                Return ResourceManager.GetString("RES_MLG_SUCCESS", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_MLG_VALIDATED() As String
            Get
                Return ResourceManager.GetString("RES_MLG_VALIDATED", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_MLG_VEHICLE_SIZE() As String
            Get
                Return ResourceManager.GetString("RES_MLG_VEHICLE_SIZE", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_MLG_VEHICLE_SIZE_INVALID() As String
            Get
                Return ResourceManager.GetString("RES_MLG_VEHICLE_SIZE_INVALID", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_MSC_BEGIN() As String
            Get
                Return ResourceManager.GetString("RES_MSC_BEGIN", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_MSC_COST_SIZE() As String
            Get
                Return ResourceManager.GetString("RES_MSC_COST_SIZE", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_MSC_COST_SIZE_INVALID() As String
            Get
                Return ResourceManager.GetString("RES_MSC_COST_SIZE_INVALID", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_MSC_ERROR() As String
            Get
                Return ResourceManager.GetString("RES_MSC_ERROR", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_MSC_NO_RECORDS() As String
            Get
                Return ResourceManager.GetString("RES_MSC_NO_RECORDS", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_MSC_QTY_SIZE() As String
            Get
                Return ResourceManager.GetString("RES_MSC_QTY_SIZE", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_MSC_QTY_SIZE_INVALID() As String
            Get
                Return ResourceManager.GetString("RES_MSC_QTY_SIZE_INVALID", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_MSC_SUCCESS() As String
            Get
                Return ResourceManager.GetString("RES_MSC_SUCCESS", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_MSC_VALIDATED() As String
            Get
                Return ResourceManager.GetString("RES_MSC_VALIDATED", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_MSC_VALIDATING() As String
            Get
                Return ResourceManager.GetString("RES_MSC_VALIDATING", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_NEW_LOG() As String
            Get
                Return ResourceManager.GetString("RES_NEW_LOG", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_NOTES_BEGIN_UPLOAD() As String
            Get
                Return ResourceManager.GetString("RES_NOTES_BEGIN_UPLOAD", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_NOTES_COUNT() As String
            Get
                Return ResourceManager.GetString("RES_NOTES_COUNT", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_NOTES_ERROR() As String
            Get
                Return ResourceManager.GetString("RES_NOTES_ERROR", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_NOTES_FOR_OP() As String
            Get
                Return ResourceManager.GetString("RES_NOTES_FOR_OP", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_NOTES_FOR_SEG() As String
            Get
                Return ResourceManager.GetString("RES_NOTES_FOR_SEG", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_NOTES_LENGTH() As String
            Get
                Return ResourceManager.GetString("RES_NOTES_LENGTH", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_NOTES_LINES_MAX() As String
            Get
                Return ResourceManager.GetString("RES_NOTES_LINES_MAX", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_NOTES_NOT_FOUND() As String
            Get
                Return ResourceManager.GetString("RES_NOTES_NOT_FOUND", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_NOTES_OP_LIMITATION() As String
            Get
                Return ResourceManager.GetString("RES_NOTES_OP_LIMITATION", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_NOTES_OP_NO() As String
            Get
                Return ResourceManager.GetString("RES_NOTES_OP_NO", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_NOTES_SEG_LIMITATION() As String
            Get
                Return ResourceManager.GetString("RES_NOTES_SEG_LIMITATION", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_NOTES_SEG_NO() As String
            Get
                Return ResourceManager.GetString("RES_NOTES_SEG_NO", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_NOTES_STARTING() As String
            Get
                Return ResourceManager.GetString("RES_NOTES_STARTING", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_NOTES_SUCCESS() As String
            Get
                Return ResourceManager.GetString("RES_NOTES_SUCCESS", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_NOTES_WO_LIMITATION() As String
            Get
                Return ResourceManager.GetString("RES_NOTES_WO_LIMITATION", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_ONE_ENTRY_REQUIRED() As String
            Get
                Return ResourceManager.GetString("RES_ONE_ENTRY_REQUIRED", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_OP_CHECKING() As String
            Get
                Return ResourceManager.GetString("RES_OP_CHECKING", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_OP_DOWNLOAD_BEGIN() As String
            Get
                Return ResourceManager.GetString("RES_OP_DOWNLOAD_BEGIN", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_OP_DOWNLOAD_SUCCESS() As String
            Get
                Return ResourceManager.GetString("RES_OP_DOWNLOAD_SUCCESS", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_OP_LBR_VALIDATED() As String
            Get
                Return ResourceManager.GetString("RES_OP_LBR_VALIDATED", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_OP_LENGTH_INVALID() As String
            Get
                Return ResourceManager.GetString("RES_OP_LENGTH_INVALID", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_OP_MLG_VALIDATED() As String
            Get
                Return ResourceManager.GetString("RES_OP_MLG_VALIDATED", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_OP_MSC_VALIDATED() As String
            Get
                Return ResourceManager.GetString("RES_OP_MSC_VALIDATED", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_OP_NO_LBR_FOUND() As String
            Get
                Return ResourceManager.GetString("RES_OP_NO_LBR_FOUND", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_OP_NO_MLG_FOUND() As String
            Get
                Return ResourceManager.GetString("RES_OP_NO_MLG_FOUND", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_OP_NO_MSC_FOUND() As String
            Get
                Return ResourceManager.GetString("RES_OP_NO_MSC_FOUND", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_OP_NO_NOTES_FOUND() As String
            Get
                Return ResourceManager.GetString("RES_OP_NO_NOTES_FOUND", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_OP_NOT_FOUND() As String
            Get
                Return ResourceManager.GetString("RES_OP_NOT_FOUND", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_OP_SKIPPED() As String
            Get
                Return ResourceManager.GetString("RES_OP_SKIPPED", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_OP_VALIDATING() As String
            Get
                Return ResourceManager.GetString("RES_OP_VALIDATING", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_OPERATION() As String
            Get
                Return ResourceManager.GetString("RES_OPERATION", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_OPR_INVALID() As String
            Get
                Return ResourceManager.GetString("RES_OPR_INVALID", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_OVERTIME_INDICATOR() As String
            Get
                Return ResourceManager.GetString("RES_OVERTIME_INDICATOR", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_PARTNO() As String
            Get
                Return ResourceManager.GetString("RES_PARTNO", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_PARTNO_INVALID() As String
            Get
                Return ResourceManager.GetString("RES_PARTNO_INVALID", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_PARTNO_NULL() As String
            Get
                Return ResourceManager.GetString("RES_PARTNO_NULL", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_PARTS_DOWNLOAD_ERROR() As String
            Get
                Return ResourceManager.GetString("RES_PARTS_DOWNLOAD_ERROR", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_PCF_COMMENT_INVALID() As String
            Get
                Return ResourceManager.GetString("RES_PCF_COMMENT_INVALID", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_PERFORMING_MAINTENANCE() As String
            Get
                Return ResourceManager.GetString("RES_PERFORMING_MAINTENANCE", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_PRDIOP_INVALID() As String
            Get
                Return ResourceManager.GetString("RES_PRDIOP_INVALID", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_PRDIOP_NULL() As String
            Get
                Return ResourceManager.GetString("RES_PRDIOP_NULL", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_PRI_SEC_BLANK() As String
            Get
                Return ResourceManager.GetString("RES_PRI_SEC_BLANK", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_PRICD_INVALID() As String
            Get
                Return ResourceManager.GetString("RES_PRICD_INVALID", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_PRIMARY() As String
            Get
                Return ResourceManager.GetString("RES_PRIMARY", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_PRODUCT_INOPERABLE() As String
            Get
                Return ResourceManager.GetString("RES_PRODUCT_INOPERABLE", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_QTY_INVALID() As String
            Get
                Return ResourceManager.GetString("RES_QTY_INVALID", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_QTY_NOT_INTEGER() As String
            Get
                Return ResourceManager.GetString("RES_QTY_NOT_INTEGER", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_QTY_NULL() As String
            Get
                Return ResourceManager.GetString("RES_QTY_NULL", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_QUANTITY() As String
            Get
                Return ResourceManager.GetString("RES_QUANTITY", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_RB_CAUSE_OF_FAILURE() As String
            Get
                Return ResourceManager.GetString("RES_RB_CAUSE_OF_FAILURE", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_RB_CUSTOMER_COMPLAINT() As String
            Get
                Return ResourceManager.GetString("RES_RB_CUSTOMER_COMPLAINT", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_RB_REPAIR_PROCESS_COMMENTS() As String
            Get
                Return ResourceManager.GetString("RES_RB_REPAIR_PROCESS_COMMENTS", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_RB_RESULTANT_DAMAGE() As String
            Get
                Return ResourceManager.GetString("RES_RB_RESULTANT_DAMAGE", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_REINSTALL_SW() As String
            Get
                Return ResourceManager.GetString("RES_REINSTALL_SW", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_RQD_YESNO() As String
            Get
                Return ResourceManager.GetString("RES_RQD_YESNO", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_SECCD_INVALID() As String
            Get
                Return ResourceManager.GetString("RES_SECCD_INVALID", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_SECONDARY() As String
            Get
                Return ResourceManager.GetString("RES_SECONDARY", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_SEG_CHECKING() As String
            Get
                Return ResourceManager.GetString("RES_SEG_CHECKING", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_SEG_DOWNLOAD_BEGIN() As String
            Get
                Return ResourceManager.GetString("RES_SEG_DOWNLOAD_BEGIN", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_SEG_DOWNLOAD_ERROR() As String
            Get
                Return ResourceManager.GetString("RES_SEG_DOWNLOAD_ERROR", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_SEG_DOWNLOAD_SUCCESS() As String
            Get
                Return ResourceManager.GetString("RES_SEG_DOWNLOAD_SUCCESS", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_SEG_INVALID() As String
            Get
                Return ResourceManager.GetString("RES_SEG_INVALID", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_SEG_LENGTH_INVALID() As String
            Get
                Return ResourceManager.GetString("RES_SEG_LENGTH_INVALID", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_SEG_NO_LBR_FOUND() As String
            Get
                Return ResourceManager.GetString("RES_SEG_NO_LBR_FOUND", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_SEG_NO_MLG_FOUND() As String
            Get
                Return ResourceManager.GetString("RES_SEG_NO_MLG_FOUND", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_SEG_NO_MSC_FOUND() As String
            Get
                Return ResourceManager.GetString("RES_SEG_NO_MSC_FOUND", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_SEG_NO_NOTES_FOUND() As String
            Get
                Return ResourceManager.GetString("RES_SEG_NO_NOTES_FOUND", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_SEG_NO_SEG_NUMBER_FOUND() As String
            Get
                Return ResourceManager.GetString("RES_SEG_NO_SEG_NUMBER_FOUND", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_SEG_NO_SIMS_FOUND() As String
            Get
                Return ResourceManager.GetString("RES_SEG_NO_SIMS_FOUND", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_SEG_NOT_FOUND() As String
            Get
                Return ResourceManager.GetString("RES_SEG_NOT_FOUND", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_SEG_SKIPPED() As String
            Get
                Return ResourceManager.GetString("RES_SEG_SKIPPED", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_SEG_TOTAL_ERROR() As String
            Get
                Return ResourceManager.GetString("RES_SEG_TOTAL_ERROR", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_SEG_TOTAL_SUCCESS() As String
            Get
                Return ResourceManager.GetString("RES_SEG_TOTAL_SUCCESS", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_SEG_TOTAL_UPDATE() As String
            Get
                Return ResourceManager.GetString("RES_SEG_TOTAL_UPDATE", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_SEG_VALIDATING() As String
            Get
                Return ResourceManager.GetString("RES_SEG_VALIDATING", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_SEGMENT() As String
            Get
                Return ResourceManager.GetString("RES_SEGMENT", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_SEGS_VALIDATING() As String
            Get
                Return ResourceManager.GetString("RES_SEGS_VALIDATING", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_SERVICE_DATE_INVALID() As String
            Get
                Return ResourceManager.GetString("RES_SERVICE_DATE_INVALID", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_SIMS_BEGIN() As String
            Get
                Return ResourceManager.GetString("RES_SIMS_BEGIN", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_SIMS_ERROR() As String
            Get
                Return ResourceManager.GetString("RES_SIMS_ERROR", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_SIMS_GETTING_COUNT() As String
            Get
                Return ResourceManager.GetString("RES_SIMS_GETTING_COUNT", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_SIMS_MAX_ERR() As String
            Get
                Return ResourceManager.GetString("RES_SIMS_MAX_ERR", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_SIMS_SUCCESS() As String
            Get
                Return ResourceManager.GetString("RES_SIMS_SUCCESS", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_SIMS_UPLOADED() As String
            Get
                Return ResourceManager.GetString("RES_SIMS_UPLOADED", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_SIMS_UPLOADING() As String
            Get
                Return ResourceManager.GetString("RES_SIMS_UPLOADING", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_SIMS_VALIDATED() As String
            Get
                Return ResourceManager.GetString("RES_SIMS_VALIDATED", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_SIMS_VALIDATING() As String
            Get
                Return ResourceManager.GetString("RES_SIMS_VALIDATING", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_SMU() As String
            Get
                Return ResourceManager.GetString("RES_SMU", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_SMU_BEGIN() As String
            Get
                Return ResourceManager.GetString("RES_SMU_BEGIN", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_SMU_BLANK() As String
            Get
                Return ResourceManager.GetString("RES_SMU_BLANK", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_SMU_DBS_EXPECTS() As String
            Get
                Return ResourceManager.GetString("RES_SMU_DBS_EXPECTS", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_SMU_EQ_FOUND() As String
            Get
                Return ResourceManager.GetString("RES_SMU_EQ_FOUND", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_SMU_EQ_GETTING() As String
            Get
                Return ResourceManager.GetString("RES_SMU_EQ_GETTING", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_SMU_EQ_NOT_FOUND() As String
            Get
                Return ResourceManager.GetString("RES_SMU_EQ_NOT_FOUND", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_SMU_ERROR() As String
            Get
                Return ResourceManager.GetString("RES_SMU_ERROR", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_SMU_IGNORED() As String
            Get
                Return ResourceManager.GetString("RES_SMU_IGNORED", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_SMU_REC_FOUND_IN_PMP() As String
            Get
                Return ResourceManager.GetString("RES_SMU_REC_FOUND_IN_PMP", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_SMU_REC_NOT_FOUND_IN_PMP() As String
            Get
                Return ResourceManager.GetString("RES_SMU_REC_NOT_FOUND_IN_PMP", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_SMU_RESUME() As String
            Get
                Return ResourceManager.GetString("RES_SMU_RESUME", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_SMU_SIZE() As String
            Get
                Return ResourceManager.GetString("RES_SMU_SIZE", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_SMU_SIZE_INVALID() As String
            Get
                Return ResourceManager.GetString("RES_SMU_SIZE_INVALID", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_SMU_SR_CONTAINS() As String
            Get
                Return ResourceManager.GetString("RES_SMU_SR_CONTAINS", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_SMU_SUCCESS() As String
            Get
                Return ResourceManager.GetString("RES_SMU_SUCCESS", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_SMU_UNIT_DONOT_MATCH() As String
            Get
                Return ResourceManager.GetString("RES_SMU_UNIT_DONOT_MATCH", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_SMU_UNIT_MATCH() As String
            Get
                Return ResourceManager.GetString("RES_SMU_UNIT_MATCH", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_SMU_ZERO() As String
            Get
                Return ResourceManager.GetString("RES_SMU_ZERO", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_SR_CHANGE_REPORT() As String
            Get
                Return ResourceManager.GetString("RES_SR_CHANGE_REPORT", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_SR_CHECK_DBS() As String
            Get
                Return ResourceManager.GetString("RES_SR_CHECK_DBS", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_SR_CHECK_FORMAT() As String
            Get
                Return ResourceManager.GetString("RES_SR_CHECK_FORMAT", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_SR_CREATING() As String
            Get
                Return ResourceManager.GetString("RES_SR_CREATING", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_SR_INVALID_NO_SEG() As String
            Get
                Return ResourceManager.GetString("RES_SR_INVALID_NO_SEG", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_SR_LOCKED() As String
            Get
                Return ResourceManager.GetString("RES_SR_LOCKED", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_SR_NEED_ONE_SEG() As String
            Get
                Return ResourceManager.GetString("RES_SR_NEED_ONE_SEG", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_SR_NOT_STWSR() As String
            Get
                Return ResourceManager.GetString("RES_SR_NOT_STWSR", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_SR_OPEN_SUCCESS() As String
            Get
                Return ResourceManager.GetString("RES_SR_OPEN_SUCCESS", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_SR_OPENING() As String
            Get
                Return ResourceManager.GetString("RES_SR_OPENING", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_SR_READONLY() As String
            Get
                Return ResourceManager.GetString("RES_SR_READONLY", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_SR_REVIEW() As String
            Get
                Return ResourceManager.GetString("RES_SR_REVIEW", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_SR_SAVE_FAILED() As String
            Get
                Return ResourceManager.GetString("RES_SR_SAVE_FAILED", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_SR_SAVED() As String
            Get
                Return ResourceManager.GetString("RES_SR_SAVED", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_SR_UPLOADED_PREVIOUSLY() As String
            Get
                Return ResourceManager.GetString("RES_SR_UPLOADED_PREVIOUSLY", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_SR_VALIDATING() As String
            Get
                Return ResourceManager.GetString("RES_SR_VALIDATING", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_SR_VERSION() As String
            Get
                Return ResourceManager.GetString("RES_SR_VERSION", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_SR_VERSION_INVALID() As String
            Get
                Return ResourceManager.GetString("RES_SR_VERSION_INVALID", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_STORE_EMPTY() As String
            Get
                Return ResourceManager.GetString("RES_STORE_EMPTY", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_STORE_NOT_FOUND() As String
            Get
                Return ResourceManager.GetString("RES_STORE_NOT_FOUND", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_STORE_VALIDATED() As String
            Get
                Return ResourceManager.GetString("RES_STORE_VALIDATED", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_UNEXPECTED_ERROR() As String
            Get
                Return ResourceManager.GetString("RES_UNEXPECTED_ERROR", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_UPLOAD_CANCELLED() As String
            Get
                Return ResourceManager.GetString("RES_UPLOAD_CANCELLED", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_UPLOAD_CONTINUE() As String
            Get
                Return ResourceManager.GetString("RES_UPLOAD_CONTINUE", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_UPLOAD_STATUS_FAILED() As String
            Get
                Return ResourceManager.GetString("RES_UPLOAD_STATUS_FAILED", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_UPLOAD_USER_CANCELLED() As String
            Get
                Return ResourceManager.GetString("RES_UPLOAD_USER_CANCELLED", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_VALIDATION_ERROR() As String
            Get
                Return ResourceManager.GetString("RES_VALIDATION_ERROR", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_VALIDATION_SUCCESS() As String
            Get
                Return ResourceManager.GetString("RES_VALIDATION_SUCCESS", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_VALUE_SIZE() As String
            Get
                Return ResourceManager.GetString("RES_VALUE_SIZE", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_VALUE_SIZE_EQUALORLESS() As String
            Get
                Return ResourceManager.GetString("RES_VALUE_SIZE_EQUALORLESS", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_VEHICLE() As String
            Get
                Return ResourceManager.GetString("RES_VEHICLE", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_WO_BLANK() As String
            Get
                Return ResourceManager.GetString("RES_WO_BLANK", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_WO_BRANCH_NOT_ASSIGNED() As String
            Get
                Return ResourceManager.GetString("RES_WO_BRANCH_NOT_ASSIGNED", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_WO_BRANCH_SHOULDBE_ASSIGNED() As String
            Get
                Return ResourceManager.GetString("RES_WO_BRANCH_SHOULDBE_ASSIGNED", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_WO_DOWNLOAD_BEGIN() As String
            Get
                Return ResourceManager.GetString("RES_WO_DOWNLOAD_BEGIN", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_WO_DOWNLOAD_ERROR() As String
            Get
                Return ResourceManager.GetString("RES_WO_DOWNLOAD_ERROR", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_WO_DOWNLOAD_INVOICED() As String
            Get
                Return ResourceManager.GetString("RES_WO_DOWNLOAD_INVOICED", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_WO_DOWNLOAD_SUCCESS() As String
            Get
                Return ResourceManager.GetString("RES_WO_DOWNLOAD_SUCCESS", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_WO_INVOICED() As String
            Get
                Return ResourceManager.GetString("RES_WO_INVOICED", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_WO_LENGTH_INVALID() As String
            Get
                Return ResourceManager.GetString("RES_WO_LENGTH_INVALID", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_WO_NOT_FOUND() As String
            Get
                Return ResourceManager.GetString("RES_WO_NOT_FOUND", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_WO_NOT_FOUND_DBS() As String
            Get
                Return ResourceManager.GetString("RES_WO_NOT_FOUND_DBS", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_WO_VALIDATED() As String
            Get
                Return ResourceManager.GetString("RES_WO_VALIDATED", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RES_WO_VALIDATING() As String
            Get
                Return ResourceManager.GetString("RES_WO_VALIDATING", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
