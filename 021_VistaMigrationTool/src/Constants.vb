''' <summary>
''' Usage text for the console; each element is printed as one line, and the empty strings give
''' blank lines.
''' </summary>
Module Constants


    ' array of strings for console output
    Public CONSOLE_COMMANDS() As String = New String() _
        {"Usage:", _
        "    MigrationTool [-reg DebrandRegistryHive] [-p ClientPath] [-common dirpath] [-client dirpath] [-rp dirpath]", "", _
        "", "    Options:", _
           "       -reg DebrandRegistryHive          Root registry path for the debrand", _
           "       -p   ClientPath                   Directory path for the debrand client", _
        "       -common/-com dirpath              Directory path to write CommonSettings.xml file.", _
        "       -client/-cli dirpath              Directory path to write ClientSettings.xml file", _
        "       -rp dirpath                       Directory path to write reports and ZIP archive."}

    ' if true, temporary files will be deleted after copying them to the
    ' the folder to be archived.
    Public Const DELETE_COPIED_FILES As Boolean = True

    ' ClientSettings file XML format version
    Public Const CLIENTSETTINGS_XML_FILEVERSION As String = "1.0"

    ' CommonSettings file XML format version
    Public Const COMMONSETTINGS_XML_FILEVERSION As String = "1.0"

    ' common application tags and variables
    Public Const APP_TITLE As String = "Migration Tool"
    ''' <summary>
    ''' Registry reads pass this as the default, so a missing value comes back empty and the
    ''' IsNullOrEmpty checks then skip the placeholder replacement.
    ''' </summary>
    Public Const EMPTY_STRING As String = ""
    Public Const PATH_DELIM As String = "\"
    ''' <summary>
    ''' The report inserts this unquoted after face=, so it must stay a single word with no spaces.
    ''' </summary>
    Public Const REPORT_FONT_FACE As String = "Verdana"
    ''' <summary>
    ''' Unit factors for durations; together one hour is 1000 * 60 * 60 = 3,600,000 ms.
    ''' </summary>
    Public Const MILLISECONDS_PER_SECOND As Integer = 1000
    Public Const SECONDS_PER_MINUTE As Integer = 60
    Public Const MINUTES_PER_HOUR As Integer = 60

    ' default filenames for client and common settings files
    Public Const CLIENT_SETTINGS_XMLFILE As String = "ClientSettings.xml"
    Public Const COMMON_SETTINGS_XMLFILE As String = "CommonSettings.xml"

    ' just a quick string to make sure we're using a common
    ' definition for "unknown"
    Public Const UNKNOWN As String = "Unknown"

    ' Filenames for the registry and file migration reports.
    Public Const REGISTRY_MIGRATION_LOG_FILENAME As String = "registrymigrationlog.html"
    Public Const FILE_MIGRATION_LOG_FILENAME As String = "filemigrationlog.html"

    ' ZIP filename
    Public Const ZIP_FILE_NAME As String = "olddatafiles.zip"

    ' Folder the migration results are written to.
    Public Const MIGRATION_RESULTS_FOLDER As String = "Offboard Information Products\TELDENIAMigrationResult"

    ' xml tag that will contain error message text
    Public Const MIGRATION_ERROR_XML_TAG As String = "ErrorDuringMigration"

    ' xml tag that tells us whether or not to show the
    ' dislay the custom message when errors occur.
    Public Const SETTINGS_SHOW_MIGRATION_ERROR_XML_TAG As String = "Settings/ShowMigrationErrorMessage"

    ' Registry path constants.
    Public Const HKLM_STRING As String = "HKEY_LOCAL_MACHINE"
    Public Const HKCU_STRING As String = "HKEY_CURRENT_USER"
    Public Const HKCR_STRING As String = "HKEY_CLASSES_ROOT"
    Public Const HKU_STRING As String = "HKEY_USERS"
    Public Const HKCC_STRING As String = "HKEY_CURRENT_CONFIG"

    ' show commands on error
    Public Const SHOW_COMMANDS_ON_ERROR As Boolean = True

    ' HTML line break
    Public Const HTML_BREAK As String = "<br>"

    ' indices to the various fields we're looking
    ' for in an INF file.
    Public Const INF_FIELD_HIVE As Integer = 0
    Public Const INF_FIELD_SECTION As Integer = 1
    Public Const INF_FIELD_NAME As Integer = 2
    Public Const INF_FIELD_TARGET As Integer = 3

    '
    ' SPECIAL SETTINGS / EXCEPTIONS:
    '
    ' HKLM 1
    Public Const SPECIAL_PARSE_ALL_KEYS As String = "_ALL_KEYS_"

    ' HKLM 2
    Public Const SPECIAL_KEY_PARSELINE As String = "SOFTWARE\Bellatec Inc.\Communication Adapter II"

    ' HKLM 3
    ' Replacement name for the key above, without the characters
    ' that cannot be used as a name.
    Public Const SPECIAL_KEY_PARSELINE_REPLACEMENT As String = "CommunicationAdapterII"

    ' HKLM 4
    ' EngineTuning subsections
    Public Const SPECIAL_KEYSECTION_2 As String = "EngineTuning\{CurrentFeature}"
    ''' <summary>
    ''' This is SPECIAL_KEYSECTION_2 without the placeholder, so it serves as a prefix for any
    ''' EngineTuning subsection.
    ''' </summary>
    Public Const SPECIAL_KEYSECTION_2B As String = "EngineTuning\"
    ''' <summary>
    ''' Equals SPECIAL_KEYHIVE_2 plus "\EngineTuning"; change the two together.
    ''' </summary>
    Public Const SPECIAL_OPENSUBKEY_2 As String = "SOFTWARE\Bellatec Inc.\STW\Bellatec Electronic Technician\EngineTuning"
    Public Const SPECIAL_KEYHIVE_2 As String = "SOFTWARE\Bellatec Inc.\STW\Bellatec Electronic Technician"
    Public Const SPECIAL_XMLDIR_2 As String = "EngineTuning\"
    ''' <summary>
    ''' Find/replace pair: ':' is not allowed in a Windows file or folder name, while '_' is.
    ''' </summary>
    Public Const SPECIAL_FIND_2 As String = ":"
    Public Const SPECIAL_REPLACE_2 As String = "_"

    Public Const REQUIRED_COMMANDLINE_ARGS_LENGTH As Integer = 1

End Module
