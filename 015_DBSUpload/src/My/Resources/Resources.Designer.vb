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
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("DBSUpload.Resources", GetType(Resources).Assembly)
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

        Friend ReadOnly Property frmAbout_Caption() As String
            Get
                Return ResourceManager.GetString("frmAbout_Caption", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmAbout_cmdOK_Text() As String
            Get
                Return ResourceManager.GetString("frmAbout_cmdOK_Text", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmAbout_cmdSysInfo_Text() As String
            Get
                Return ResourceManager.GetString("frmAbout_cmdSysInfo_Text", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmAbout_lblTitle_Text() As String
            Get
                Return ResourceManager.GetString("frmAbout_lblTitle_Text", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmAbout_lblVersion_Text() As String
            Get
                Return ResourceManager.GetString("frmAbout_lblVersion_Text", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmAbout_RES_SYSINFO_NA() As String
            Get
                Return ResourceManager.GetString("frmAbout_RES_SYSINFO_NA", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmDownloadErrors_Caption() As String
            Get
                Return ResourceManager.GetString("frmDownloadErrors_Caption", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmDownloadErrors_cmdMoreInfo_Text() As String
            Get
                Return ResourceManager.GetString("frmDownloadErrors_cmdMoreInfo_Text", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmDownloadErrors_cmdOk_Text() As String
            Get
                Return ResourceManager.GetString("frmDownloadErrors_cmdOk_Text", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmDownloadErrors_lblDescription_Text() As String
            Get
                Return ResourceManager.GetString("frmDownloadErrors_lblDescription_Text", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmDownloadErrors_lblMoreInfo_Text() As String
            Get
                Return ResourceManager.GetString("frmDownloadErrors_lblMoreInfo_Text", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmDownloadErrors_RES_ERROR_READING_LOGFILE() As String
            Get
                Return ResourceManager.GetString("frmDownloadErrors_RES_ERROR_READING_LOGFILE", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmDownloadErrors_RES_INVALID_FILE() As String
            Get
                Return ResourceManager.GetString("frmDownloadErrors_RES_INVALID_FILE", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmDownloadErrors_RES_SR_DOWNLOAD_SUCCESS() As String
            Get
                Return ResourceManager.GetString("frmDownloadErrors_RES_SR_DOWNLOAD_SUCCESS", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmDownloadErrors_RES_SR_SUCCESS_DESC() As String
            Get
                Return ResourceManager.GetString("frmDownloadErrors_RES_SR_SUCCESS_DESC", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmErrors_Caption() As String
            Get
                Return ResourceManager.GetString("frmErrors_Caption", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmErrors_cmdCancel_Text() As String
            Get
                Return ResourceManager.GetString("frmErrors_cmdCancel_Text", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmErrors_cmdEdit_Text() As String
            Get
                Return ResourceManager.GetString("frmErrors_cmdEdit_Text", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmErrors_cmdIgnore_Text() As String
            Get
                Return ResourceManager.GetString("frmErrors_cmdIgnore_Text", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmErrors_cmdMoreInfo_text() As String
            Get
                Return ResourceManager.GetString("frmErrors_cmdMoreInfo_text", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmErrors_cmdSubmit_Text() As String
            Get
                Return ResourceManager.GetString("frmErrors_cmdSubmit_Text", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmErrors_lblCancel_Text() As String
            Get
                Return ResourceManager.GetString("frmErrors_lblCancel_Text", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmErrors_lblEdit_Text() As String
            Get
                Return ResourceManager.GetString("frmErrors_lblEdit_Text", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmErrors_lblFormDescription_Text() As String
            Get
                Return ResourceManager.GetString("frmErrors_lblFormDescription_Text", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmErrors_lblIgnore_Text() As String
            Get
                Return ResourceManager.GetString("frmErrors_lblIgnore_Text", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmErrors_lblMoreInfo_Text() As String
            Get
                Return ResourceManager.GetString("frmErrors_lblMoreInfo_Text", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmErrors_lblReportFileName_Text() As String
            Get
                Return ResourceManager.GetString("frmErrors_lblReportFileName_Text", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmErrors_lblResubmit_Text() As String
            Get
                Return ResourceManager.GetString("frmErrors_lblResubmit_Text", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmHelpDesk_Caption() As String
            Get
                Return ResourceManager.GetString("frmHelpDesk_Caption", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmHelpDesk_cmdOK_Text() As String
            Get
                Return ResourceManager.GetString("frmHelpDesk_cmdOK_Text", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmHelpDesk_lblEmail_Text() As String
            Get
                Return ResourceManager.GetString("frmHelpDesk_lblEmail_Text", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmHelpDesk_lblExternalMailId_Text() As String
            Get
                Return ResourceManager.GetString("frmHelpDesk_lblExternalMailId_Text", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmHelpDesk_lblFax_Text() As String
            Get
                Return ResourceManager.GetString("frmHelpDesk_lblFax_Text", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmHelpDesk_lblFaxNo_Text() As String
            Get
                Return ResourceManager.GetString("frmHelpDesk_lblFaxNo_Text", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmHelpDesk_lblHours_Text() As String
            Get
                Return ResourceManager.GetString("frmHelpDesk_lblHours_Text", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmHelpDesk_lblNotesMailId_Text() As String
            Get
                Return ResourceManager.GetString("frmHelpDesk_lblNotesMailId_Text", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmHelpDesk_lblSupportCenter_Text() As String
            Get
                Return ResourceManager.GetString("frmHelpDesk_lblSupportCenter_Text", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmHelpDesk_lblTime_Text() As String
            Get
                Return ResourceManager.GetString("frmHelpDesk_lblTime_Text", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmHelpDesk_lblTimeZone_Text() As String
            Get
                Return ResourceManager.GetString("frmHelpDesk_lblTimeZone_Text", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmHelpDesk_lblVoice_Text() As String
            Get
                Return ResourceManager.GetString("frmHelpDesk_lblVoice_Text", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmHelpDesk_lblVoiceNo_Text() As String
            Get
                Return ResourceManager.GetString("frmHelpDesk_lblVoiceNo_Text", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmMain_btn_EmailReport() As String
            Get
                Return ResourceManager.GetString("frmMain_btn_EmailReport", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmMain_Caption() As String
            Get
                Return ResourceManager.GetString("frmMain_Caption", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmMain_cmdDownLoad_Text() As String
            Get
                Return ResourceManager.GetString("frmMain_cmdDownLoad_Text", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmMain_cmdExit_Text() As String
            Get
                Return ResourceManager.GetString("frmMain_cmdExit_Text", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmMain_cmdExit2_Text() As String
            Get
                Return ResourceManager.GetString("frmMain_cmdExit2_Text", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmMain_cmdOpenReport_Text() As String
            Get
                Return ResourceManager.GetString("frmMain_cmdOpenReport_Text", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmMain_cmdProcess_Text() As String
            Get
                Return ResourceManager.GetString("frmMain_cmdProcess_Text", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmMain_cmdSaveReport_Text() As String
            Get
                Return ResourceManager.GetString("frmMain_cmdSaveReport_Text", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmMain_cmdView_Text() As String
            Get
                Return ResourceManager.GetString("frmMain_cmdView_Text", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmMain_lblEmailReport_Text() As String
            Get
                Return ResourceManager.GetString("frmMain_lblEmailReport_Text", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmMain_lblOpenReport_Text() As String
            Get
                Return ResourceManager.GetString("frmMain_lblOpenReport_Text", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmMain_lblSaveReport_Text() As String
            Get
                Return ResourceManager.GetString("frmMain_lblSaveReport_Text", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmMain_lblWorkOrder_Text() As String
            Get
                Return ResourceManager.GetString("frmMain_lblWorkOrder_Text", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmMain_MenuItem1_Text() As String
            Get
                Return ResourceManager.GetString("frmMain_MenuItem1_Text", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmMain_MenuItem2_Text() As String
            Get
                Return ResourceManager.GetString("frmMain_MenuItem2_Text", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmMain_mnu_HelpDesk_Text() As String
            Get
                Return ResourceManager.GetString("frmMain_mnu_HelpDesk_Text", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmMain_mnuFile_Exit_Text() As String
            Get
                Return ResourceManager.GetString("frmMain_mnuFile_Exit_Text", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmMain_mnuFile_Process_Text() As String
            Get
                Return ResourceManager.GetString("frmMain_mnuFile_Process_Text", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmMain_mnuFile_UploadSettings_Text() As String
            Get
                Return ResourceManager.GetString("frmMain_mnuFile_UploadSettings_Text", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmMain_mnuHelp_About_Text() As String
            Get
                Return ResourceManager.GetString("frmMain_mnuHelp_About_Text", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmMain_mnuHelp_Contents_Text() As String
            Get
                Return ResourceManager.GetString("frmMain_mnuHelp_Contents_Text", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmMain_RES_ENTER_WO() As String
            Get
                Return ResourceManager.GetString("frmMain_RES_ENTER_WO", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmMain_RES_ERROR() As String
            Get
                Return ResourceManager.GetString("frmMain_RES_ERROR", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmMain_RES_ERROR_ON_VIEW() As String
            Get
                Return ResourceManager.GetString("frmMain_RES_ERROR_ON_VIEW", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmMain_RES_FILE_LOCKED() As String
            Get
                Return ResourceManager.GetString("frmMain_RES_FILE_LOCKED", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmMain_RES_INVALID_DOWNLOAD_PATH() As String
            Get
                Return ResourceManager.GetString("frmMain_RES_INVALID_DOWNLOAD_PATH", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmMain_RES_MSG_EMAILATTACH() As String
            Get
                Return ResourceManager.GetString("frmMain_RES_MSG_EMAILATTACH", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmMain_RES_MSG_EMAILSEND() As String
            Get
                Return ResourceManager.GetString("frmMain_RES_MSG_EMAILSEND", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmMain_RES_OPEN_NEXT_REPORT() As String
            Get
                Return ResourceManager.GetString("frmMain_RES_OPEN_NEXT_REPORT", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmMain_RES_SAVE_SR_AS() As String
            Get
                Return ResourceManager.GetString("frmMain_RES_SAVE_SR_AS", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmMain_RES_SELECT_TO_UPLOAD() As String
            Get
                Return ResourceManager.GetString("frmMain_RES_SELECT_TO_UPLOAD", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmMain_RES_SELECT_TO_VIEW() As String
            Get
                Return ResourceManager.GetString("frmMain_RES_SELECT_TO_VIEW", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmMain_RES_VIEW_REPORTS() As String
            Get
                Return ResourceManager.GetString("frmMain_RES_VIEW_REPORTS", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmMain_tpDownload_Text() As String
            Get
                Return ResourceManager.GetString("frmMain_tpDownload_Text", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmMain_tpUpload_Text() As String
            Get
                Return ResourceManager.GetString("frmMain_tpUpload_Text", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmODBCLogon_Caption() As String
            Get
                Return ResourceManager.GetString("frmODBCLogon_Caption", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmODBCLogon_cboApply_Segment() As String
            Get
                Return ResourceManager.GetString("frmODBCLogon_cboApply_Segment", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmODBCLogon_cboApply_WorkOrder() As String
            Get
                Return ResourceManager.GetString("frmODBCLogon_cboApply_WorkOrder", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmODBCLogon_cboNotes_Both() As String
            Get
                Return ResourceManager.GetString("frmODBCLogon_cboNotes_Both", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmODBCLogon_cboNotes_External() As String
            Get
                Return ResourceManager.GetString("frmODBCLogon_cboNotes_External", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmODBCLogon_cboNotes_Internal() As String
            Get
                Return ResourceManager.GetString("frmODBCLogon_cboNotes_Internal", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmODBCLogon_chkBackground_Text() As String
            Get
                Return ResourceManager.GetString("frmODBCLogon_chkBackground_Text", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmODBCLogon_chkDefaultDownloadLocation_Text() As String
            Get
                Return ResourceManager.GetString("frmODBCLogon_chkDefaultDownloadLocation_Text", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmODBCLogon_chkDefaultLocation_Text() As String
            Get
                Return ResourceManager.GetString("frmODBCLogon_chkDefaultLocation_Text", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmODBCLogon_chkLabor_Text() As String
            Get
                Return ResourceManager.GetString("frmODBCLogon_chkLabor_Text", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmODBCLogon_chkMileage_Text() As String
            Get
                Return ResourceManager.GetString("frmODBCLogon_chkMileage_Text", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmODBCLogon_chkMiscellaneous_Text() As String
            Get
                Return ResourceManager.GetString("frmODBCLogon_chkMiscellaneous_Text", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmODBCLogon_chkMoveFile_Text() As String
            Get
                Return ResourceManager.GetString("frmODBCLogon_chkMoveFile_Text", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmODBCLogon_chkSIMS_Text() As String
            Get
                Return ResourceManager.GetString("frmODBCLogon_chkSIMS_Text", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmODBCLogon_chkSMU_Text() As String
            Get
                Return ResourceManager.GetString("frmODBCLogon_chkSMU_Text", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmODBCLogon_chkUploadStat_Text() As String
            Get
                Return ResourceManager.GetString("frmODBCLogon_chkUploadStat_Text", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmODBCLogon_cmdBrowse_Text() As String
            Get
                Return ResourceManager.GetString("frmODBCLogon_cmdBrowse_Text", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmODBCLogon_cmdCancel_Text() As String
            Get
                Return ResourceManager.GetString("frmODBCLogon_cmdCancel_Text", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmODBCLogon_cmdOK_Text() As String
            Get
                Return ResourceManager.GetString("frmODBCLogon_cmdOK_Text", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmODBCLogon_cmdSearch_Text() As String
            Get
                Return ResourceManager.GetString("frmODBCLogon_cmdSearch_Text", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmODBCLogon_lblApplyTo_Text() As String
            Get
                Return ResourceManager.GetString("frmODBCLogon_lblApplyTo_Text", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmODBCLogon_lblDatabaseSettings_Text() As String
            Get
                Return ResourceManager.GetString("frmODBCLogon_lblDatabaseSettings_Text", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmODBCLogon_lblDefaultDownloadLocation_Text() As String
            Get
                Return ResourceManager.GetString("frmODBCLogon_lblDefaultDownloadLocation_Text", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmODBCLogon_lblDefaultLocation_Text() As String
            Get
                Return ResourceManager.GetString("frmODBCLogon_lblDefaultLocation_Text", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmODBCLogon_lblDisplayDescription_Text() As String
            Get
                Return ResourceManager.GetString("frmODBCLogon_lblDisplayDescription_Text", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmODBCLogon_lblDisplayNote_Text() As String
            Get
                Return ResourceManager.GetString("frmODBCLogon_lblDisplayNote_Text", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmODBCLogon_lblDsn_Text() As String
            Get
                Return ResourceManager.GetString("frmODBCLogon_lblDsn_Text", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmODBCLogon_lblFileSettings_Text() As String
            Get
                Return ResourceManager.GetString("frmODBCLogon_lblFileSettings_Text", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmODBCLogon_lblLanguage_Text() As String
            Get
                Return ResourceManager.GetString("frmODBCLogon_lblLanguage_Text", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmODBCLogon_lblNotesType_Text() As String
            Get
                Return ResourceManager.GetString("frmODBCLogon_lblNotesType_Text", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmODBCLogon_lblPassword_Text() As String
            Get
                Return ResourceManager.GetString("frmODBCLogon_lblPassword_Text", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmODBCLogon_lblUploadSettings_Text() As String
            Get
                Return ResourceManager.GetString("frmODBCLogon_lblUploadSettings_Text", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmODBCLogon_lblUserName_Text() As String
            Get
                Return ResourceManager.GetString("frmODBCLogon_lblUserName_Text", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmODBCLogon_RES_COMPLETED_FOLDER_NOT_VALID() As String
            Get
                Return ResourceManager.GetString("frmODBCLogon_RES_COMPLETED_FOLDER_NOT_VALID", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmODBCLogon_RES_DBS_UPLOAD_SETTINGS() As String
            Get
                Return ResourceManager.GetString("frmODBCLogon_RES_DBS_UPLOAD_SETTINGS", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmODBCLogon_RES_DEFAULT_DOWNLOAD_LOCATION_NOT_PROVIDED() As String
            Get
                Return ResourceManager.GetString("frmODBCLogon_RES_DEFAULT_DOWNLOAD_LOCATION_NOT_PROVIDED", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmODBCLogon_RES_DEFAULT_DOWNLOAD_LOCATION_NOT_VALID() As String
            Get
                Return ResourceManager.GetString("frmODBCLogon_RES_DEFAULT_DOWNLOAD_LOCATION_NOT_VALID", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmODBCLogon_RES_DEFAULT_LOCATION_NOT_PROVIDED() As String
            Get
                Return ResourceManager.GetString("frmODBCLogon_RES_DEFAULT_LOCATION_NOT_PROVIDED", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmODBCLogon_RES_DEFAULT_LOCATION_NOT_VALID() As String
            Get
                Return ResourceManager.GetString("frmODBCLogon_RES_DEFAULT_LOCATION_NOT_VALID", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmODBCLogon_RES_ENTER_PASSWORD() As String
            Get
                Return ResourceManager.GetString("frmODBCLogon_RES_ENTER_PASSWORD", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmODBCLogon_RES_ENTER_USERID() As String
            Get
                Return ResourceManager.GetString("frmODBCLogon_RES_ENTER_USERID", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmODBCLogon_RES_ERROR_ON_SAVING() As String
            Get
                Return ResourceManager.GetString("frmODBCLogon_RES_ERROR_ON_SAVING", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmODBCLogon_RES_LANG_ENGLISH() As String
            Get
                Return ResourceManager.GetString("frmODBCLogon_RES_LANG_ENGLISH", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmODBCLogon_RES_LANG_FRENCH() As String
            Get
                Return ResourceManager.GetString("frmODBCLogon_RES_LANG_FRENCH", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmODBCLogon_RES_LANG_GERMAN() As String
            Get
                Return ResourceManager.GetString("frmODBCLogon_RES_LANG_GERMAN", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmODBCLogon_RES_LANG_ITALIAN() As String
            Get
                Return ResourceManager.GetString("frmODBCLogon_RES_LANG_ITALIAN", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmODBCLogon_RES_LANG_PORTUGUESE() As String
            Get
                Return ResourceManager.GetString("frmODBCLogon_RES_LANG_PORTUGUESE", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmODBCLogon_RES_LANG_SPANISH() As String
            Get
                Return ResourceManager.GetString("frmODBCLogon_RES_LANG_SPANISH", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmODBCLogon_RES_NO_COLUMN_SELECTED() As String
            Get
                Return ResourceManager.GetString("frmODBCLogon_RES_NO_COLUMN_SELECTED", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmODBCLogon_RES_NO_LOCATION_SELECTED() As String
            Get
                Return ResourceManager.GetString("frmODBCLogon_RES_NO_LOCATION_SELECTED", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmODBCLogon_RES_NO_SECTION_SELECTED() As String
            Get
                Return ResourceManager.GetString("frmODBCLogon_RES_NO_SECTION_SELECTED", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmODBCLogon_RES_NOTETYPE_NOT_SELECTED() As String
            Get
                Return ResourceManager.GetString("frmODBCLogon_RES_NOTETYPE_NOT_SELECTED", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmODBCLogon_RES_SELECT_DSN() As String
            Get
                Return ResourceManager.GetString("frmODBCLogon_RES_SELECT_DSN", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmODBCLogon_tabDBS_Text() As String
            Get
                Return ResourceManager.GetString("frmODBCLogon_tabDBS_Text", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmODBCLogon_tabDisplaySettings_Text() As String
            Get
                Return ResourceManager.GetString("frmODBCLogon_tabDisplaySettings_Text", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmODBCLogon_tabFileManagement_Text() As String
            Get
                Return ResourceManager.GetString("frmODBCLogon_tabFileManagement_Text", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmODBCLogon_tabInternational_Text() As String
            Get
                Return ResourceManager.GetString("frmODBCLogon_tabInternational_Text", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmResults_Caption() As String
            Get
                Return ResourceManager.GetString("frmResults_Caption", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmResults_cmdOK_Text() As String
            Get
                Return ResourceManager.GetString("frmResults_cmdOK_Text", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmResults_RES_DATE_TIME() As String
            Get
                Return ResourceManager.GetString("frmResults_RES_DATE_TIME", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmResults_RES_ERROR_ON_UPLOAD() As String
            Get
                Return ResourceManager.GetString("frmResults_RES_ERROR_ON_UPLOAD", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmResults_RES_FAILED() As String
            Get
                Return ResourceManager.GetString("frmResults_RES_FAILED", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmResults_RES_IGNORED() As String
            Get
                Return ResourceManager.GetString("frmResults_RES_IGNORED", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmResults_RES_RESUBMITTED() As String
            Get
                Return ResourceManager.GetString("frmResults_RES_RESUBMITTED", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmResults_RES_STATUS() As String
            Get
                Return ResourceManager.GetString("frmResults_RES_STATUS", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmResults_RES_SUCCESSFUL() As String
            Get
                Return ResourceManager.GetString("frmResults_RES_SUCCESSFUL", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmResults_RES_SUCCESSFULLY_UPLOADED() As String
            Get
                Return ResourceManager.GetString("frmResults_RES_SUCCESSFULLY_UPLOADED", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmResults_RES_USER_CANCELLED_UPLOAD() As String
            Get
                Return ResourceManager.GetString("frmResults_RES_USER_CANCELLED_UPLOAD", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmResults_RES_USER_IGNORED_UPLOAD() As String
            Get
                Return ResourceManager.GetString("frmResults_RES_USER_IGNORED_UPLOAD", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmResults_RES_USER_INTERRUPTION() As String
            Get
                Return ResourceManager.GetString("frmResults_RES_USER_INTERRUPTION", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmResults_RES_USER_RESUBMITTED_UPLOAD() As String
            Get
                Return ResourceManager.GetString("frmResults_RES_USER_RESUBMITTED_UPLOAD", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmResults_RES_WO_FAILED_TO_UPLOAD() As String
            Get
                Return ResourceManager.GetString("frmResults_RES_WO_FAILED_TO_UPLOAD", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property frmResults_RES_WORK_ORDER() As String
            Get
                Return ResourceManager.GetString("frmResults_RES_WORK_ORDER", resourceCulture)
            End Get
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

        Friend ReadOnly Property modConstants_HC_DATEMODIFIED() As String
            Get
                Return ResourceManager.GetString("modConstants_HC_DATEMODIFIED", resourceCulture)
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

        Friend ReadOnly Property modConstants_HC_TYPE() As String
            Get
                Return ResourceManager.GetString("modConstants_HC_TYPE", resourceCulture)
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

        Friend ReadOnly Property Module1_RES_FILE_MOVE_FAILED() As String
            Get
                Return ResourceManager.GetString("Module1_RES_FILE_MOVE_FAILED", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Module1_RES_FILE_MOVE_FAILED_VERIFY() As String
            Get
                Return ResourceManager.GetString("Module1_RES_FILE_MOVE_FAILED_VERIFY", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Module1_RES_FILE_MOVE_IGNORE() As String
            Get
                Return ResourceManager.GetString("Module1_RES_FILE_MOVE_IGNORE", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Module1_RES_FILE_MOVED() As String
            Get
                Return ResourceManager.GetString("Module1_RES_FILE_MOVED", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Module1_RES_FILE_MOVED_TO() As String
            Get
                Return ResourceManager.GetString("Module1_RES_FILE_MOVED_TO", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Module1_RES_OVERWRITE() As String
            Get
                Return ResourceManager.GetString("Module1_RES_OVERWRITE", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Module1_RES_SR_COULD_NOT_OPEN() As String
            Get
                Return ResourceManager.GetString("Module1_RES_SR_COULD_NOT_OPEN", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Module1_RES_SR_REINSTALL() As String
            Get
                Return ResourceManager.GetString("Module1_RES_SR_REINSTALL", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Module1_RES_SR_VIEW_ERROR() As String
            Get
                Return ResourceManager.GetString("Module1_RES_SR_VIEW_ERROR", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
