''' <summary>
''' Holds the fixed tables that say which registry values and user files the migration gathers, as
''' three public string arrays for other code to read. Each InputDataKeys entry has the four fields
''' that Key.parseLine splits. A path starting with the debrand token becomes the local-machine root
''' plus DebrandRegistryDirectoryPath; any other path splits at its first backslash into root and
''' hive. The last field goes through Val into Key.xml_target, so 1 gives Client_Settings, 2 gives
''' Common_Settings, and 0 or text gives Unknown. For example, the ComPortNum entry yields root
''' HKEY_LOCAL_MACHINE, hive SOFTWARE\Offboard Information Products, section Common and target
''' Common_Settings, while the empty-section ShowDecimalMismatchWarning entry makes FullPath stop at
''' root and hive.
''' </summary>
Module InputData

    ''' Structure - Each entry to the list below should follow this format:
    '''     {KeyPath}|{KeySection}|{KeyName}|{KeyXMLPositionFlag}
    '''     Flag    Description
    '''     1       This key destinates to the Client XML file
    '''     2       This key destinates to the Common XML file
    ''' ** notice that wildcards "*" may be used anywhere to indicate a collective inclusion of all variables in the
    ''' place where it appears in the String
    '''
    ''' Purpose: Lists all the registry entries that need to get read for automigration to occur. NOTE: Sections and/or
    '''          Keys can be represented by wildcards if more than one location in the registry have the same name and
    '''          the entire group needs to be collectively migrated. Any specific spot in the registry including wildcards
    '''          will override the whole wildcard entry.
    '''

    Public InputDataKeys() As String = New String() { _
       "_DEBRAND_REG_DIR_PATH_||ShowDecimalMismatchWarning|1", _
       "_DEBRAND_REG_DIR_PATH_|CalInjectorTrim|Feedback|1", _
       "_DEBRAND_REG_DIR_PATH_|CalInjectorTrim|ShowSuccessDialog|1", _
       "_DEBRAND_REG_DIR_PATH_|CalPrechamber|UserItemEcmType1|1", _
       "_DEBRAND_REG_DIR_PATH_|CalPrechamber|UserItemEcmType1_Ess|1", _
       "_DEBRAND_REG_DIR_PATH_|CalPrechamber|UserItemParm1|1", _
       "_DEBRAND_REG_DIR_PATH_|CalPrechamber|UserItemParm1_Ess|1", _
       "_DEBRAND_REG_DIR_PATH_|Configuration|ShowNotFoundPdfReaderDialog|1", _
       "_DEBRAND_REG_DIR_PATH_|CustomerFlash|Flash Directory|1", _
       "_DEBRAND_REG_DIR_PATH_|CylinderCutout|CylinderCutoutResultsFormAutoLoadFile|1", _
       "_DEBRAND_REG_DIR_PATH_|CylinderCutout|CylinderCutoutResultsFormFile|1", _
       "_DEBRAND_REG_DIR_PATH_|CylinderCutout|CylinderCutoutResultsStartup|1", _
       "_DEBRAND_REG_DIR_PATH_|DatalogViewer|FILE|1", _
       "_DEBRAND_REG_DIR_PATH_|DatalogViewer|NumCursors|1", _
       "_DEBRAND_REG_DIR_PATH_|Driver Reward Settings\Long Haul Settings|Min Score For Bonus|1", _
       "_DEBRAND_REG_DIR_PATH_|Driver Reward Settings\Long Haul Settings|Min Bonus|1", _
       "_DEBRAND_REG_DIR_PATH_|Driver Reward Settings\Long Haul Settings|Max Bonus|1", _
       "_DEBRAND_REG_DIR_PATH_|Driver Reward Settings\Long Haul Settings|Averaging Period|1", _
       "_DEBRAND_REG_DIR_PATH_|Driver Reward Settings\Long Haul Settings|Ave Engine Speed|1", _
       "_DEBRAND_REG_DIR_PATH_|Driver Reward Settings\Long Haul Settings|Ave Driving Speed|1", _
       "_DEBRAND_REG_DIR_PATH_|Driver Reward Settings\Long Haul Settings|Ave Accel Demand|1", _
       "_DEBRAND_REG_DIR_PATH_|Driver Reward Settings\Long Haul Settings|Percent Idle|1", _
       "_DEBRAND_REG_DIR_PATH_|Driver Reward Settings\Long Haul Settings|Shift Engine Speed|1", _
       "_DEBRAND_REG_DIR_PATH_|Driver Reward Settings\Long Haul Settings|Ave Engine Speed WF|1", _
       "_DEBRAND_REG_DIR_PATH_|Driver Reward Settings\Long Haul Settings|Ave Driving Speed WF|1", _
       "_DEBRAND_REG_DIR_PATH_|Driver Reward Settings\Long Haul Settings|Ave Accel Demand WF|1", _
       "_DEBRAND_REG_DIR_PATH_|Driver Reward Settings\Long Haul Settings|Percent Idle WF|1", _
       "_DEBRAND_REG_DIR_PATH_|Driver Reward Settings\Long Haul Settings|Shift Engine Speed WF|1", _
       "_DEBRAND_REG_DIR_PATH_|Driver Reward Settings\Short Haul Settings|Min Score For Bonus|1", _
       "_DEBRAND_REG_DIR_PATH_|Driver Reward Settings\Short Haul Settings|Min Bonus|1", _
       "_DEBRAND_REG_DIR_PATH_|Driver Reward Settings\Short Haul Settings|Max Bonus|1", _
       "_DEBRAND_REG_DIR_PATH_|Driver Reward Settings\Short Haul Settings|Averaging Period|1", _
       "_DEBRAND_REG_DIR_PATH_|Driver Reward Settings\Short Haul Settings|Ave Engine Speed|1", _
       "_DEBRAND_REG_DIR_PATH_|Driver Reward Settings\Short Haul Settings|Ave Driving Speed|1", _
       "_DEBRAND_REG_DIR_PATH_|Driver Reward Settings\Short Haul Settings|Ave Accel Demand|1", _
       "_DEBRAND_REG_DIR_PATH_|Driver Reward Settings\Short Haul Settings|Percent Idle|1", _
       "_DEBRAND_REG_DIR_PATH_|Driver Reward Settings\Short Haul Settings|Shift Engine Speed|1", _
       "_DEBRAND_REG_DIR_PATH_|Driver Reward Settings\Short Haul Settings|Ave Engine Speed WF|1", _
       "_DEBRAND_REG_DIR_PATH_|Driver Reward Settings\Short Haul Settings|Ave Driving Speed WF|1", _
       "_DEBRAND_REG_DIR_PATH_|Driver Reward Settings\Short Haul Settings|Ave Accel Demand WF|1", _
       "_DEBRAND_REG_DIR_PATH_|Driver Reward Settings\Short Haul Settings|Percent Idle WF|1", _
       "_DEBRAND_REG_DIR_PATH_|Driver Reward Settings\Short Haul Settings|Shift Engine Speed WF|1", _
       "_DEBRAND_REG_DIR_PATH_|ECMReplacement|LastFileSaved|1", _
       "_DEBRAND_REG_DIR_PATH_|EngineTuning|DisplayType|1", _
       "_DEBRAND_REG_DIR_PATH_|EngineTuning\{CurrentFeature}|_ALL_KEYS_|1", _
       "_DEBRAND_REG_DIR_PATH_|FLASH|Customer Quick Help|1", _
       "_DEBRAND_REG_DIR_PATH_|FLASH|Flash Directory|1", _
       "_DEBRAND_REG_DIR_PATH_|FLASH|Quick Help|1", _
       "_DEBRAND_REG_DIR_PATH_|FleetConfiguration|LastFileSaved|1", _
       "_DEBRAND_REG_DIR_PATH_|FleetKeyConfiguration|LastFileSaved|1", _
       "_DEBRAND_REG_DIR_PATH_|FPS|LastFileSaved|1", _
       "_DEBRAND_REG_DIR_PATH_|FunctionKeys|F2|1", _
       "_DEBRAND_REG_DIR_PATH_|FunctionKeys|F3|1", _
       "_DEBRAND_REG_DIR_PATH_|FunctionKeys|F4|1", _
       "_DEBRAND_REG_DIR_PATH_|FunctionKeys|F5|1", _
       "_DEBRAND_REG_DIR_PATH_|FunctionKeys|F6|1", _
       "_DEBRAND_REG_DIR_PATH_|FunctionKeys|F7|1", _
       "_DEBRAND_REG_DIR_PATH_|FunctionKeys|F10|1", _
       "_DEBRAND_REG_DIR_PATH_|FunctionKeys|F11|1", _
       "_DEBRAND_REG_DIR_PATH_|FunctionKeys|F12|1", _
       "_DEBRAND_REG_DIR_PATH_|Languages|Language|1", _
       "_DEBRAND_REG_DIR_PATH_|MisfireSettings|ShowGrid|1", _
       "_DEBRAND_REG_DIR_PATH_|MisfireSettings|XAxisPosition|1", _
       "_DEBRAND_REG_DIR_PATH_|MisfireSettings|YAxisPosition|1", _
       "_DEBRAND_REG_DIR_PATH_|ModStrings|PATH|1", _
       "_DEBRAND_REG_DIR_PATH_|OffboardFiles|LastFileSaved|1", _
       "_DEBRAND_REG_DIR_PATH_|ProductLink|Dealer Code|1", _
       "_DEBRAND_REG_DIR_PATH_|ProductLink|EmailAddress|1", _
       "_DEBRAND_REG_DIR_PATH_|RTG|ShowGrid|1", _
       "_DEBRAND_REG_DIR_PATH_|RTG|ShowSym|1", _
       "_DEBRAND_REG_DIR_PATH_|RTG|XAxisRange|1", _
       "_DEBRAND_REG_DIR_PATH_|SeaTrial|GenInfoFormFile|1", _
       "_DEBRAND_REG_DIR_PATH_|SeaTrial|GenInfoStartup|1", _
       "_DEBRAND_REG_DIR_PATH_|Settings|ChangeParam|1", _
       "_DEBRAND_REG_DIR_PATH_|Settings|Dealer Code|1", _
       "_DEBRAND_REG_DIR_PATH_|Settings|Dealer Name|1", _
       "_DEBRAND_REG_DIR_PATH_|Settings|DefaultFeature|1", _
       "_DEBRAND_REG_DIR_PATH_|Settings|Diagnose|1", _
       "_DEBRAND_REG_DIR_PATH_|Settings|ETrimFiles|1", _
       "_DEBRAND_REG_DIR_PATH_|Settings|ETWhatsNew|1", _
       "_DEBRAND_REG_DIR_PATH_|Settings|Exit|1", _
       "_DEBRAND_REG_DIR_PATH_|Settings|FirstRun|1", _
       "_DEBRAND_REG_DIR_PATH_|Settings|IncludeAllEcm|1", _
       "_DEBRAND_REG_DIR_PATH_|Settings|LockUnlockParam|1", _
       "_DEBRAND_REG_DIR_PATH_|Settings|MapAdjustment|1", _
       "_DEBRAND_REG_DIR_PATH_|Settings|Operator|1", _
       "_DEBRAND_REG_DIR_PATH_|Settings|PrintToDefault|1", _
       "_DEBRAND_REG_DIR_PATH_|Settings|ReportFiles|1", _
       "_DEBRAND_REG_DIR_PATH_|Settings|ShowCodeDetails|1", _
       "_DEBRAND_REG_DIR_PATH_|Settings|ShowEtdDlg|1", _
       "_DEBRAND_REG_DIR_PATH_|Settings|ShowPrintComments|1", _
       "_DEBRAND_REG_DIR_PATH_|Settings|StartTest|1", _
       "_DEBRAND_REG_DIR_PATH_|Settings|StatusGroupFiles|1", _
       "_DEBRAND_REG_DIR_PATH_|Settings|SubsystemModuleProgrammingFiles|1", _
       "_DEBRAND_REG_DIR_PATH_|Settings|WarrantyReport|1", _
       "_DEBRAND_REG_DIR_PATH_|Settings|WindowMax|1", _
       "_DEBRAND_REG_DIR_PATH_|Settings|WindowSizeX|1", _
       "_DEBRAND_REG_DIR_PATH_|Settings|WindowSizeY|1", _
       "_DEBRAND_REG_DIR_PATH_|Settings|WindowTopX|1", _
       "_DEBRAND_REG_DIR_PATH_|Settings|WindowTopY|1", _
       "_DEBRAND_REG_DIR_PATH_|SnapshotViewer|LastFileSaved|1", _
       "_DEBRAND_REG_DIR_PATH_|SplashScreen|Whats New Splash Dialog|1", _
       "_DEBRAND_REG_DIR_PATH_|SteadyState|BrowseLocation|1", _
       "_DEBRAND_REG_DIR_PATH_|Themes|WhatsNewAvailable|1", _
       "_DEBRAND_REG_DIR_PATH_|Toolbar|_ALL_KEYS_|1", _
       "_DEBRAND_REG_DIR_PATH_|Warranty|CatDealerCode|1", _
       "_DEBRAND_REG_DIR_PATH_|Warranty|RepDealerCode|1", _
       "_DEBRAND_REG_DIR_PATH_|Warranty|Startup|1", _
       "_DEBRAND_REG_DIR_PATH_|Warranty|TechnicianNames|1", _
       "_DEBRAND_REG_DIR_PATH_|Warranty|UploadHistoryShowOption|1", _
       "_DEBRAND_REG_DIR_PATH_|Warranty|UploadHistoryShowSuccessRecords|1", _
       "_DEBRAND_REG_DIR_PATH_|Warranty|UploadHistorySortingOption|1", _
       "_DEBRAND_REG_DIR_PATH_|Warranty|UploadHistorySortingOrder|1", _
       "_DEBRAND_REG_DIR_PATH_|WBToolbar|_ALL_KEYS_|1", _
       "_DEBRAND_REG_DIR_PATH_|WiggleTest|ActiveCodesSoundEnable|1", _
       "HKEY_LOCAL_MACHINE\SOFTWARE\Offboard Information Products|Common|AutoConnectToFavoriteRadio|2", _
       "HKEY_LOCAL_MACHINE\SOFTWARE\Offboard Information Products|Common|ComAdaptType|2", _
       "HKEY_LOCAL_MACHINE\SOFTWARE\Offboard Information Products|Common|ComPortNum|2", _
       "HKEY_LOCAL_MACHINE\SOFTWARE\Offboard Information Products|Common|DetectOnATA|2", _
       "HKEY_LOCAL_MACHINE\SOFTWARE\Offboard Information Products|Common|DetectOnCDL|2", _
       "HKEY_LOCAL_MACHINE\SOFTWARE\Offboard Information Products|Common|DetectOnJ1939|2", _
       "HKEY_LOCAL_MACHINE\SOFTWARE\Offboard Information Products|Common|DualDataLinkServiceEnabled|2", _
       "HKEY_LOCAL_MACHINE\SOFTWARE\Offboard Information Products|Common|FlashOnATA|2", _
       "HKEY_LOCAL_MACHINE\SOFTWARE\Offboard Information Products|Common|FlashOnCDL|2", _
       "HKEY_LOCAL_MACHINE\SOFTWARE\Offboard Information Products|Common|FlashOnJ1939|2", _
       "HKEY_LOCAL_MACHINE\SOFTWARE\Offboard Information Products|Common|J1939DetectionType|2", _
       "HKEY_LOCAL_MACHINE\SOFTWARE\Offboard Information Products|Common|Language|2", _
       "HKEY_LOCAL_MACHINE\SOFTWARE\Offboard Information Products|Common|LastDataLinkType|2", _
       "HKEY_LOCAL_MACHINE\SOFTWARE\Offboard Information Products|Common|MeasurementSystemDatalinkUnits|2", _
       "HKEY_LOCAL_MACHINE\SOFTWARE\Offboard Information Products|Common|RP1210DataLinks|2", _
       "HKEY_LOCAL_MACHINE\SOFTWARE\Offboard Information Products|Common|TrainerActive|2" _
      }

    ''' <summary>
    ''' Each entry pairs a source folder with a destination folder, followed by a comma-and-space
    ''' separated list of file patterns and a final 0 or 1. Destinations are written with
    ''' placeholder tokens such as _DEFAULT_ALLUSERDATA_, _DEFAULT_APPLICATIONDATA_ and
    ''' _DEBRAND_APP_DIR_PATH_ rather than literal paths. The entries that copy a named subfolder
    ''' with *.* into a same-named destination subfolder end in 1. The top-level entry, the Data
    ''' entry and the COMET entry each list specific patterns, land in a parent folder and end in 0.
    ''' These entries use the same bar layout as InputDataKeys, but their third field is a pattern
    ''' list, not a key name.
    ''' </summary>
    Public InputDataFiles() As String = New String() { _
       "_DEBRAND_REG_DIR_PATH_|_DEFAULT_ALLUSERDATA_\_DEBRAND_APP_DIR_PATH_|*.mpd, *.fls, *.etrim, *.trm, *.smp, *.grp|0", _
       "_DEBRAND_REG_DIR_PATH_\Sea Trial|_DEFAULT_ALLUSERDATA_\_DEBRAND_APP_DIR_PATH_\Sea Trial|*.*|1", _
       "_DEBRAND_REG_DIR_PATH_\Datalog|_DEFAULT_ALLUSERDATA_\_DEBRAND_APP_DIR_PATH_\Datalog|*.*|1", _
       "_DEBRAND_REG_DIR_PATH_\Cylinder Cutout|_DEFAULT_ALLUSERDATA_\_DEBRAND_APP_DIR_PATH_\Cylinder Cutout|*.*|1", _
       "_DEBRAND_REG_DIR_PATH_\Data|_DEFAULT_APPLICATIONDATA_\_DEBRAND_APP_DIR_PATH_|STPLUser*.ocd|0", _
       "_DEBRAND_REG_DIR_PATH_\Files|_DEFAULT_ALLUSERDATA_\_DEBRAND_APP_DIR_PATH_\Files|*.*|1", _
       "_DEBRAND_REG_DIR_PATH_\Downloads|_DEFAULT_ALLUSERDATA_\_DEBRAND_APP_DIR_PATH_\Downloads|*.*|1", _
       "_DEFAULT_COMET_DATA_PATH_|_DEFAULT_APPLICATIONDATA_\Offboard Information Products|CometUser*.ocd|0" _
      }

    ''' <summary>
    ''' Each name is the last segment of a source path in InputDataFiles, but this list is kept by
    ''' hand. Adding a subfolder entry to InputDataFiles therefore does not add it here. Data is the
    ''' one name whose InputDataFiles entry copies into the application-data folder itself rather
    ''' than into a same-named subfolder, and that entry takes only its STPLUser*.ocd files.
    ''' </summary>
    Public UserDataFolders() As String = New String() {"Sea Trial", "Datalog", "Cylinder Cutout", "Data", "Files", "Downloads"}

End Module
