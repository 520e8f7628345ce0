''' <summary>
''' One registry value to migrate: where it lives, which XML file it belongs in, and the flags
''' set while scanning and writing.
''' </summary>
Public Class Key
    'Private area

    ''' <summary>
    ''' This is the root directory of the Registry (HKEY_LOCAL_MACHINE, HKEY_CURRENT_USER...)
    ''' </summary>
    Private root As String = ""

    ''' <summary>
    ''' This is the registry Key that contains the specific section where our key is located.
    ''' </summary>
    Private hive As String = ""

    ''' <summary>
    ''' This is the long version of the section where our key is located (no modifications).
    ''' </summary>
    Private section As String = ""

    ''' <summary>
    ''' This is the name of the registry key.
    ''' </summary>
    Private keyName As String = ""
    ''' <summary>
    ''' This String represents the data that is stored inside the key.
    ''' </summary>
    Private readValue As String

    Private destinationFile As xml_target = xml_target.Unknown
    ''' <summary>
    ''' Used in KeyList.ReadRegistryValues as a temporary flag to signal if the key was found (or not) in the specified directory of the registry.
    ''' </summary>
    Private keyWasFound As Boolean

    ''' <summary>
    ''' This represents the short path to the directory where our key is located.
    ''' </summary>
    Private xmlDirectory As String

    ''' <summary>
    ''' Flags the key sucessfully moved to the appropriate XML file.
    ''' </summary>
    Private writtenToFile As Boolean

    ''' <summary>
    ''' Identifies which of the two XML files a Key can be written to (Common or Client).
    ''' </summary>
    Enum xml_target
        ''' <summary>
        ''' The numeric order is part of the line format: Unknown is 0, Client_Settings 1 and
        ''' Common_Settings 2. These match the flags in InputDataKeys and the integer ToString
        ''' writes, so reordering members would send keys to the wrong file.
        ''' </summary>
        Unknown
        Client_Settings
        Common_Settings
    End Enum

    'Public area
    ''' <summary>
    ''' Full path for the Registry root level.
    ''' </summary>
    Public Property KeyRoot() As String
        Get
            Return root
        End Get
        Set(ByVal Value As String)
            root = Value
        End Set
    End Property

    ''' <summary>
    ''' Registry Key directory where the Key is located.
    ''' </summary>
    Public Property KeyHive() As String
        Get
            Return hive
        End Get
        Set(ByVal Value As String)
            hive = Value
        End Set
    End Property

    ''' <summary>
    ''' Full section path.
    ''' </summary>
    Public Property KeySection() As String
        Get
            Return section
        End Get
        Set(ByVal Value As String)
            section = Value
        End Set
    End Property

    ''' <summary>
    ''' Name of the Key.
    ''' </summary>
    Public Property Name() As String
        Get
            Return keyName
        End Get
        Set(ByVal Value As String)
            keyName = Value
        End Set
    End Property

    ''' <summary>
    ''' Data stored in the Key.
    ''' </summary>
    Public Property StoredValue() As String
        Get
            Return readValue
        End Get
        Set(ByVal Value As String)
            readValue = Value
        End Set
    End Property

    ''' <summary>
    ''' Stores an enumeration value that denote either of the two XML files the Key can be moved to
    ''' (Client Settings file or the Common Settings file).
    ''' </summary>
    Public Property TargetXMLFile() As xml_target
        Get
            Return destinationFile
        End Get
        Set(ByVal Value As xml_target)
            destinationFile = Value
        End Set
    End Property

    ''' <summary>
    ''' Temporary flag used in KeyList.ReadRegistryValues when trying to locate a section or a key inside the registry directory specified.
    ''' </summary>
    Public Property IsFoundInRegistry() As Boolean
        Get
            Return keyWasFound
        End Get
        Set(ByVal Value As Boolean)
            keyWasFound = Value
        End Set
    End Property

    ''' <summary>
    ''' A short, space-deleted directory path for the Key's section. Used internally to verify if
    ''' the reg. key is already being listed in its target XML file.
    ''' </summary>
    Public Property ShortXMLDirectory() As String
        Get
            Return xmlDirectory
        End Get
        Set(ByVal s As String)
            xmlDirectory = s
        End Set
    End Property

    ''' <summary>
    ''' Flipped to true when key has found a home in its target XML file. It excludes all unaccounted keys
    ''' (if any) given a target file (Common/Client).
    ''' </summary>
    Public Property WasWrittenToXML() As Boolean
        Get
            Return writtenToFile
        End Get
        Set(ByVal Value As Boolean)
            writtenToFile = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns a String with the full path to the section and the key.
    ''' WARNING: If section is empty, only Root and Hive are returned.
    ''' </summary>
    Public ReadOnly Property FullPath() As String
        Get
            If KeySection <> "" Then
                Return Me.KeyRoot & "\" & Me.KeyHive & "\" & Me.KeySection
            Else
                Return Me.KeyRoot & "\" & Me.KeyHive
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns a String using simple parsing to serialize the key into an array of Strings.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim serial As String
        ' Root and hive are joined with a backslash, so parseLine splits them back at the
        ' first backslash. StoredValue, ShortXMLDirectory and both flags are not written.
        serial = Me.KeyRoot & "\" & Me.KeyHive & DELIM & Me.KeySection & DELIM & Me.Name & DELIM
        serial = serial & CInt(Me.TargetXMLFile) ' use enum as an integer
        Return serial
    End Function

    ''' <summary>
    ''' The Key object has two Strings that, if set equal to eachother, will duplicate all of the
    ''' properties it refers to, breaking all links with the 'original' object. This must only be
    ''' the reason that makes copying a Key impossible to resolve with a simple assigment. The function
    ''' merely initializes a new' Key object and creates a copy of all its previous ICs.
    ''' </summary>
    Public Function getCopy() As Key
        ' Both flags are copied too, so a copy starts in the same found and written state as
        ' its source.
        Dim new_copy As New Key
        new_copy.KeyRoot = Me.root
        new_copy.KeyHive = Me.hive
        new_copy.Name = Me.keyName
        new_copy.ShortXMLDirectory = Me.xmlDirectory
        new_copy.KeySection = Me.section
        new_copy.StoredValue = Me.readValue
        new_copy.TargetXMLFile = Me.destinationFile
        new_copy.IsFoundInRegistry = Me.keyWasFound
        new_copy.WasWrittenToXML = Me.writtenToFile
        Return new_copy
    End Function

    Public Sub parseLine(ByVal currentLine As String)
        Dim _set() As String = Split(currentLine, DELIM, , vbBinaryCompare)
        Dim field_count As Integer = UBound(_set) + 1
        ' A line without the delimiter gives a single field and leaves the Key as it was. The
        ' name and flag fields are optional, and their properties keep their defaults when
        ' absent.
        If field_count > 1 Then
            Dim firstField As String = _set(0)
            ' The match is on the start of the field, ignoring case. Any text after the token
            ' is dropped in favour of DebrandRegistryDirectoryPath.
            If firstField.StartsWith("_DEBRAND_REG_DIR_PATH_", StringComparison.CurrentCultureIgnoreCase) Then
                Me.KeyRoot = Microsoft.Win32.Registry.LocalMachine.ToString
                Me.KeyHive = DebrandRegistryDirectoryPath
            Else
                ' InStr is 1-based and splits at the first backslash only. For
                ' "HKEY_LOCAL_MACHINE\SOFTWARE\Offboard Information Products" it returns 19,
                ' giving root "HKEY_LOCAL_MACHINE" (18 characters) and hive "SOFTWARE\Offboard
                ' Information Products".
                Dim slashLoc As Integer = InStr(firstField, "\")
                ' With no backslash, root and hive keep their earlier values, which are empty
                ' on a new Key.
                If slashLoc > 0 Then
                    Me.KeyRoot = Left(_set(0), slashLoc - 1)
                    Me.KeyHive = Right(_set(0), Len(_set(0)) - slashLoc)
                End If
            End If
            ' The section may be empty, and FullPath then stops at the hive.
            Me.KeySection = _set(1)
            ' This test reads KeyHive, so it must stay after root and hive are set above. Keys
            ' in this hive all share one short directory whatever their section.
            If Me.KeyHive = SPECIAL_KEY_PARSELINE Then
                Me.ShortXMLDirectory = SPECIAL_KEY_PARSELINE_REPLACEMENT
            Else
                Me.ShortXMLDirectory = KeyList.noSpaces(_set(1))
            End If
        End If
        If field_count > 2 Then Me.Name = _set(2)
        ' Val reads the leading number of the flag field, so "1" gives Client_Settings and "2"
        ' gives Common_Settings. A field with no leading digits gives 0, which is Unknown.
        If field_count > 3 Then Me.TargetXMLFile = Val(_set(3))
    End Sub
End Class
