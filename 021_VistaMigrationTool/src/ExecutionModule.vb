' Runs a settings migration. Main detects the OS version and builds default output paths under the
' common application data folder. ParseArgs then overrides those paths from the command line.
' Registry keys are always copied into an HTML report. When -reg, -p or -client was given, folders
' are also copied into a second report and a migration error flag is stored in ClientSettings.xml;
' otherwise the Comet user database file is moved to the common application data folder. The
' public fields act as shared single-threaded configuration, and RegKeyFromRootHive opens the keys
' that getKeyValue and keyExists read.
Imports System
Imports System.Management
Imports System.Windows.Forms
Imports System.Xml
Imports System.IO

Module ExecutionModule

    Public DELIM As String = "|"
    Public RETURN_CHAR As String = "~"

    Public appPath As String = System.AppDomain.CurrentDomain.BaseDirectory

    Public CommonSettingsTitle As String = "CommonSettings"
    Public ClientSettingsTitle As String = "ClientSettings"
    ''' <summary>
    ''' Overwritten by Main before any other work: "vista" when the OS major version is 6 or higher,
    ''' otherwise "xp". GetAllUserDataSharedPath reads it.
    ''' </summary>
    Public OperatingSystem As String = "xp"
    ''' <summary>
    ''' The -o option also sets this to True.
    ''' </summary>
    Public OverwriteExistingFiles As Boolean = True
    ''' <summary>
    ''' When True, each finished report is opened through Launch; no option in ParseArgs changes it.
    ''' </summary>
    Public ShowReportAtFinish As Boolean = False

    ' should have a static writer class, but will work for now
    ' assuming single threaded right now
    Public CommonSettingsFilePath As String = String.Empty
    Public ClientSettingsFilePath As String = String.Empty
    Public RegKeyReportPath As String = String.Empty
    Public FileReportPath As String = String.Empty
    Public ZipArchivePath As String = String.Empty
    Public ZipArchiveBackUpPath As String = String.Empty
    ''' <summary>
    ''' Base directory for every default path built in Main; Main exits if it cannot resolve this to
    ''' a location under the common application data folder.
    ''' </summary>
    Public DefaultMigrationPath As String = String.Empty
    ''' <summary>
    ''' Set by -reg to a subkey path relative to HKEY_LOCAL_MACHINE, with any leading
    ''' "HKEY_LOCAL_MACHINE\" prefix removed.
    ''' </summary>
    Public DebrandRegistryDirectoryPath As String = String.Empty
    ''' <summary>
    ''' Relative default; -p replaces it with its argument as given.
    ''' </summary>
    Public ApplicationClientPath As String = "Offboard Information Products\STPLMigrationResult"
    ''' <summary>
    ''' Starts True and is cleared by -reg, -p or -client; Main uses it to choose between the folder
    ''' copy and the Comet database move.
    ''' </summary>
    Public MigrateCometOnly As Boolean = True
    ''' <summary>
    ''' CheckForMigrationErrors reads this to decide whether the error flag it writes is "1" or "0".
    ''' </summary>
    Public MigrationError As Boolean = False

    Public Sub Main()

        Try
            Dim args() As String = Environment.GetCommandLineArgs

            Dim RegReport As New HTMLReport

            Try

                If (System.Environment.OSVersion.Version.Major >= 6) Then
                    ExecutionModule.OperatingSystem = "vista"
                Else
                    ExecutionModule.OperatingSystem = "xp"
                End If

                Dim pathCommonAppData As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
                ExecutionModule.DefaultMigrationPath = System.IO.Path.Combine(pathCommonAppData, "Offboard Information Products\STPLMigrationResult")
                ' Path.Combine returns the second argument unchanged when the first is empty, so
                ' an equal result means the common application data folder was not resolved. The
                ' tool then shows a message and exits without migrating anything.
                If (String.IsNullOrEmpty(ExecutionModule.DefaultMigrationPath)) Or
                    (String.Equals(ExecutionModule.DefaultMigrationPath, "Offboard Information Products\STPLMigrationResult")) Then
                    MsgBox("Unable to write to folder: " & pathCommonAppData, MsgBoxStyle.Information, "Migration Tool")
                    Return
                End If

                ' set the default paths for settings files and reports
                ExecutionModule.CommonSettingsFilePath = System.IO.Path.Combine(ExecutionModule.DefaultMigrationPath, "CommonSettings.xml")
                ExecutionModule.ClientSettingsFilePath = System.IO.Path.Combine(ExecutionModule.DefaultMigrationPath, "ClientSettings.xml")
                ExecutionModule.RegKeyReportPath = System.IO.Path.Combine(ExecutionModule.DefaultMigrationPath, "registrymigrationlog.html")
                ExecutionModule.FileReportPath = System.IO.Path.Combine(ExecutionModule.DefaultMigrationPath, "filemigrationlog.html")
                ExecutionModule.ZipArchivePath = System.IO.Path.Combine(ExecutionModule.DefaultMigrationPath, "olddatafiles.zip")
                ' Unlike the other defaults, this names the directory itself rather than a file
                ' inside it.
                ExecutionModule.ZipArchiveBackUpPath = ExecutionModule.DefaultMigrationPath
                ' Must run after the defaults above so that -common, -client and -rp can override
                ' them. It may also end the process after showing the usage message.
                ParseArgs(Environment.GetCommandLineArgs)

                RegReport.Path = RegKeyReportPath
                RegReport.FontName = "Verdana"
                RegReport.Title = "Registry Movement Results"
                Dim RegKeyList As New KeyList()
                ' Registry keys are copied in every run, whichever branch follows.
                RegKeyList.CopyRegistryKeys(RegReport, Nothing)
                If ShowReportAtFinish Then RegReport.Launch()
            Catch ex As Exception

                ' An empty Path means the failure came before the report was configured, so there
                ' is nowhere to log. The tool then shows the message and exits, skipping the file
                ' step.
                If (RegReport Is Nothing) Or String.IsNullOrEmpty(RegReport.Path) Then
                    MsgBox("Unhandled Exception: " + ex.Message, MsgBoxStyle.Critical, "Migration Tool")
                    Return
                End If
                ' Otherwise the message and stack trace are logged and the report is written, and
                ' execution continues with the next step.
                RegReport.AddToLog("Error : " + ex.Message)
                RegReport.AddToLog("Trace: " + ex.StackTrace)
                RegReport.Write(True)
            End Try

            ' Reached only when an option cleared MigrateCometOnly.
            If MigrateCometOnly = False Then

                Dim FileReport As New HTMLReport()
                Try

                    FileReport.Path = FileReportPath
                    FileReport.FontName = "Verdana"
                    FileReport.Title = "File Movement Results"

                    Dim FileList As New FileList()
                    FileList.CopyFolders(FileReport)
                    If ShowReportAtFinish Then FileReport.Launch()
                Catch ex As Exception
                    ' Same rule as the registry step: with no path, show the message and stop.
                    ' Otherwise only the message is logged, without a trace, and
                    ' CheckForMigrationErrors still runs.
                    If (FileReport Is Nothing) Or String.IsNullOrEmpty(FileReport.Path) Then
                        MsgBox("Unhandled Exception: " + ex.Message, MsgBoxStyle.Critical, "Migration Tool")
                        Return
                    End If
                    FileReport.AddToLog("Error : " + ex.Message)
                    FileReport.Write(True)
                End Try

                ' Any exception here is discarded and the client settings file stays as it was.
                Try

                    'After successful copy and conversion, check for migration errors
                    CheckForMigrationErrors()

                Catch ex As Exception
                    'Dont set migration status if there is any exception
                    'Application will show error message and set migration status for the exception

                End Try

            Else

                Try

                    Dim keyValue As String = String.Empty
                    Dim previousCometFilePath As String = String.Empty

                    Dim registryKey As Microsoft.Win32.RegistryKey
                    ' OpenSubKey returns Nothing for an absent key, which leaves
                    ' previousCometFilePath empty.
                    registryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Offboard Information Products\Comet")

                    If (Not registryKey Is Nothing) Then

                        keyValue = registryKey.GetValue("DataDirectory", "")
                        If (Not String.IsNullOrEmpty(keyValue)) Then
                            previousCometFilePath = keyValue
                        End If

                    End If

                    ' With no DataDirectory value, the source becomes "\CometUserDB.ocd", resolved
                    ' against the root of the current drive.
                    previousCometFilePath = previousCometFilePath + System.IO.Path.DirectorySeparatorChar + "CometUserDB.ocd"

                    ' For example, a common application data folder of "C:\ProgramData" gives
                    ' "C:\ProgramData\Offboard Information Products\CometUserDB.ocd".
                    Dim currentCometFilePath As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + System.IO.Path.DirectorySeparatorChar + "Offboard Information Products" + System.IO.Path.DirectorySeparatorChar + "CometUserDB.ocd"

                    ' File.Move throws if the source is missing or the destination already exists.
                    ' The empty Catch below discards any such failure, so this branch ends
                    ' silently either way.
                    System.IO.File.Move(previousCometFilePath, currentCometFilePath)

                Catch ex As Exception

                End Try

            End If

        Catch ex As Exception

            ' Reached for exceptions raised outside the inner handlers, for example while an error
            ' report is itself being written.
            Dim ErrorString As String = "An error was encountered while upgrading your Service Tool settings." + System.Environment.NewLine + ex.Message + System.Environment.NewLine + System.Environment.NewLine + "Please contact Customer Support"
            MsgBox(ErrorString, MsgBoxStyle.Critical, "Service Tool Migration Error")

        End Try

    End Sub
    ''' <summary>
    ''' Text and href are inserted as given, e.g. htmlLink("Log", "a.html") gives &lt;a
    ''' href="a.html"&gt;Log&lt;/a&gt;.
    ''' </summary>
    Public Function htmlLink(ByVal text As String, ByVal href As String) As String
        Return "<a href=""" & href & """>" & text & "</a>"
    End Function

    ''' <summary>
    ''' Stores MigrationError in the client settings file. If the file exists, the error element is
    ''' updated or added, the show-error element is updated if present, and the file is saved. If
    ''' the file is missing, a fresh one is written only when there was an error; otherwise nothing
    ''' happens.
    ''' </summary>
    Private Sub CheckForMigrationErrors()

        If File.Exists(ExecutionModule.ClientSettingsFilePath) Then
            Dim ClientSettings As New XmlDocument
            ClientSettings.Load(ExecutionModule.ClientSettingsFilePath)

            ' The XPath is evaluated from the document node, so it matches only when the root
            ' element is named ClientSettingsTitle.
            Dim xpath As String = ClientSettingsTitle & "/" & MIGRATION_ERROR_XML_TAG
            Dim TestNode As XmlNode = ClientSettings.SelectSingleNode(xpath)
            If TestNode Is Nothing Then
                'Node doesn't exist create it
                If MigrationError Then
                    Dim ErrorNode As XmlElement = ClientSettings.CreateElement(MIGRATION_ERROR_XML_TAG)
                    ErrorNode.InnerText = "1"
                    ClientSettings.DocumentElement.AppendChild(ErrorNode)
                End If
            Else
                'Node exists set it
                If MigrationError Then
                    TestNode.InnerText = "1"
                Else
                    TestNode.InnerText = "0"
                End If
            End If

            ' set the node in the client settings file that will tell the user if there was a migration error
            xpath = ClientSettingsTitle & "/" & SETTINGS_SHOW_MIGRATION_ERROR_XML_TAG
            TestNode = ClientSettings.SelectSingleNode(xpath)
            ' Unlike the error element, this one is never created; it is updated only when it
            ' already exists.
            If Not TestNode Is Nothing Then
                If MigrationError Then
                    TestNode.InnerText = "1"
                Else
                    TestNode.InnerText = "0"
                End If
            End If

            ClientSettings.Save(ExecutionModule.ClientSettingsFilePath)
        ElseIf MigrationError Then
            ' file doesn't exist but create a migration error file if there was a migration error. 
            Dim filePathSegment() As String = Split(ClientSettingsFilePath, Path.DirectorySeparatorChar)
            ' Strips the last path segment and keeps the trailing separator.
            ' "C:\X\ClientSettings.xml" gives "C:\X\".
            Dim filePath As String = Left(ClientSettingsFilePath, Len(ClientSettingsFilePath) - Len(filePathSegment(filePathSegment.Length - 1)))
            ' For the example above, this creates "C:\X\" so that XmlWriter.Create can open the
            ' file inside it.
            If Not System.IO.Directory.Exists(filePath) Then
                System.IO.Directory.CreateDirectory(filePath)
            End If


            Dim settings As New XmlWriterSettings()
            settings.Indent = True
            settings.NewLineOnAttributes = True
            settings.IndentChars = Microsoft.VisualBasic.ControlChars.Tab
            settings.ConformanceLevel = ConformanceLevel.Auto

            Dim writer As XmlWriter = XmlWriter.Create(ExecutionModule.ClientSettingsFilePath, settings)

            'begin writing the client settings file
            writer.WriteStartDocument()
            writer.WriteStartElement(ClientSettingsTitle)
            ' The resulting file holds only the root element with its Version attribute and a
            ' single error element set to "1".
            writer.WriteAttributeString("Version", CLIENTSETTINGS_XML_FILEVERSION)

            writer.WriteStartElement(MIGRATION_ERROR_XML_TAG)
            writer.WriteValue("1")
            writer.WriteEndElement()

            writer.WriteEndElement()
            writer.WriteEndDocument()
            writer.Close()
        End If

    End Sub

    ''' <summary>
    ''' Reads options starting at index 1, because GetCommandLineArgs puts the executable path at
    ''' index 0. Each option that takes a value advances count onto its argument. A missing
    ''' argument, an unknown option or a -reg key that cannot be opened sets doUsage, which stops
    ''' the loop and shows the usage text.
    ''' </summary>
    Private Sub ParseArgs(ByVal args() As String)
        Dim doUsage As Boolean = False
        Dim count As Integer = 1

        If (args.Length < 1) Then
            doUsage = True
        Else
            Dim localMachineString As String = Microsoft.Win32.Registry.LocalMachine.ToString()
            While (count < args.Length And Not doUsage)
                Select Case args(count)
                    Case "-reg"
                        count = count + 1
                        If (count < args.Length) Then
                            ExecutionModule.MigrateCometOnly = False
                            Dim DebrandkeyName As String = args(count)

                            ' Registry.LocalMachine.ToString() is "HKEY_LOCAL_MACHINE". InStr is
                            ' 1-based and Substring is 0-based, so the cut starts just after the
                            ' backslash: "HKEY_LOCAL_MACHINE\SOFTWARE\X" gives 19 and then
                            ' "SOFTWARE\X". Without a backslash, InStr returns 0 and the whole
                            ' string is kept.
                            If DebrandkeyName.StartsWith(localMachineString) Then
                                Dim position As Integer = InStr(DebrandkeyName, "\")
                                Dim registryKeyName As String = DebrandkeyName.Substring(position)
                                ExecutionModule.DebrandRegistryDirectoryPath = registryKeyName
                            Else
                                ExecutionModule.DebrandRegistryDirectoryPath = DebrandkeyName
                            End If

                            Dim registryKey As Microsoft.Win32.RegistryKey
                            ' The key is opened only to confirm that it exists under
                            ' HKEY_LOCAL_MACHINE; Nothing triggers the usage message.
                            registryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(ExecutionModule.DebrandRegistryDirectoryPath)
                            If (registryKey Is Nothing) Then
                                doUsage = True
                            End If
                        Else
                            doUsage = True
                        End If
                    Case "-p"
                        count = count + 1
                        If (count < args.Length) Then
                            ExecutionModule.MigrateCometOnly = False
                            ExecutionModule.ApplicationClientPath = args(count)
                        Else
                            doUsage = True
                        End If
                    ' Unlike -client, this does not clear MigrateCometOnly, so on its own it keeps
                    ' the Comet-only branch. An empty argument keeps the default path.
                    Case "-common", "-com"
                        count = count + 1
                        If (count < args.Length) Then
                            ' path to the directory that contains CommonSettings.xml.  If file name is then add that file
                            ' name. 
                            Dim commonFilePath As String = args(count)
                            If Not String.IsNullOrEmpty(commonFilePath) Then
                                ExecutionModule.CommonSettingsFilePath = System.IO.Path.Combine(commonFilePath, "CommonSettings.xml")
                            End If
                        Else
                            doUsage = True
                        End If
                    Case "-client", "-cli"
                        count = count + 1
                        If (count < args.Length) Then
                            ' path to the directory that contains ClientSettings.xml.  If file name is then add that file
                            ' name. 
                            ExecutionModule.MigrateCometOnly = False

                            Dim clientFilePath As String = args(count)
                            If Not String.IsNullOrEmpty(clientFilePath) Then
                                ExecutionModule.ClientSettingsFilePath = System.IO.Path.Combine(clientFilePath, "ClientSettings.xml")
                            End If
                        Else
                            doUsage = True
                        End If
                    Case "-rp"
                        count = count + 1
                        If (count < args.Length) Then
                            Dim rpPath = args(count)
                            ' path for reports and the ZIP archive
                            If Not System.IO.Directory.Exists(rpPath) Then
                                Dim filePathSegment() As String = Split(rpPath, Path.DirectorySeparatorChar)
                                Dim filePath As String = Left(rpPath, Len(rpPath) - Len(filePathSegment(filePathSegment.Length - 1)))
                                If Not System.IO.Directory.Exists(filePath) Then
                                    System.IO.Directory.CreateDirectory(filePath)
                                End If
                            End If
                            ' Replaces the four report and archive defaults that Main built.
                            RegKeyReportPath = System.IO.Path.Combine(rpPath, "registrymigrationlog.html")
                            FileReportPath = System.IO.Path.Combine(rpPath, "filemigrationlog.html")
                            ZipArchivePath = System.IO.Path.Combine(rpPath, "olddatafiles.zip")
                            ZipArchiveBackUpPath = rpPath
                        Else
                            doUsage = True
                        End If
                    ' Takes no value, so count advances only through the loop's own increment.
                    Case "-o"
                        ExecutionModule.OverwriteExistingFiles = True
                    Case Else
                        doUsage = True
                End Select

                count += 1
            End While
        End If

        If (doUsage) Then
            Dim messageString As String = String.Empty
            messageString = "Usage:  MigrationTool [-reg DebrandRegistryHive] [-p ClientPath] [-common dirpath] [-client dirpath] [-rp dirpath]" + Environment.NewLine + Environment.NewLine + _
                                    "Options: " + Environment.NewLine + _
                                    "   -reg DebrandRegistryHive " & vbTab & "Root registry path for the debrand" + Environment.NewLine + _
                                    "   -p ClientPath " & vbTab & vbTab & "Directory path for the debrand client" + Environment.NewLine + Environment.NewLine + _
                                    "   -common/-com dirpath " & vbTab & "Directory path to write CommonSettings.xml file." + Environment.NewLine + _
                                    "   -client/-cli dirpath " & vbTab & vbTab & "Directory path to write ClientSettings.xml file" + Environment.NewLine + _
                                    "   -rp dirpath " & vbTab & vbTab & "Directory path to write reports and ZIP archive." + Environment.NewLine


            ' The End that follows terminates the process at once, so Main never runs past
            ' ParseArgs with bad arguments.
            MessageBox.Show(messageString, "Migration Tool", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End
        End If
    End Sub

    ''' <summary>
    ''' Returns "" when the subkey cannot be opened or an error occurs; errors also show a message
    ''' box. When the subkey opens but the named value is absent, the result is Nothing. The key is
    ''' closed only after a successful open.
    ''' </summary>
    Public Function getKeyValue(ByVal root As String, ByVal hive As String, ByVal key As String) As String
        getKeyValue = ""
        Try
            Dim regKey As Microsoft.Win32.RegistryKey
            regKey = RegKeyFromRootHive(root, hive)

            If Not (regKey Is Nothing) Then
                getKeyValue = regKey.GetValue(key)
                regKey.Close()
            End If
        Catch ex As Exception
            MsgBox("Error in getKeyValue(): " + ex.Message, MsgBoxStyle.Critical, "Migration Tool")
        End Try
        Return getKeyValue
    End Function

    ''' <summary>
    ''' Tests for a named value under the subkey, not for a subkey. The result is True only when the
    ''' subkey opens and the value is not Nothing. On an error it shows a message and returns False,
    ''' because the function variable starts False.
    ''' </summary>
    Public Function keyExists(ByVal root As String, ByVal hive As String, ByVal key As String) As Boolean
        Try
            Dim regKey As Microsoft.Win32.RegistryKey
            regKey = RegKeyFromRootHive(root, hive)

            If (regKey Is Nothing) Then
                keyExists = False
            Else
                If (regKey.GetValue(key) Is Nothing) Then
                    keyExists = False
                Else
                    keyExists = True
                End If
            End If
            If (keyExists) Then
                regKey.Close()
            End If
        Catch ex As Exception
            MsgBox("Error in keyExists(): " + ex.Message, MsgBoxStyle.Critical, "Migration Tool")
        End Try
        Return keyExists
    End Function

    ''' <summary>
    ''' Leading backslashes are trimmed, so "\SOFTWARE\X" and "SOFTWARE\X" open the same key,
    ''' read-only. Unknown root names fall back to HKEY_LOCAL_MACHINE, and a missing subkey yields
    ''' Nothing. If an exception occurs before any case assigns, such as with a Nothing hive, the
    ''' ClassesRoot root key is returned.
    ''' </summary>
    Public Function RegKeyFromRootHive(ByVal root As String, ByVal hive As String) As Microsoft.Win32.RegistryKey
        Dim regKey As Microsoft.Win32.RegistryKey
        regKey = Microsoft.Win32.Registry.ClassesRoot
        Try
            hive = hive.TrimStart("\"c)
            Select Case root
                Case "HKEY_LOCAL_MACHINE"
                    regKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(hive, False)
                Case "HKEY_CURRENT_USER"
                    regKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(hive, False)
                Case "HKEY_CLASSES_ROOT"
                    regKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(hive, False)
                Case "HKEY_USERS"
                    regKey = Microsoft.Win32.Registry.Users.OpenSubKey(hive, False)
                Case "HKEY_CURRENT_CONFIG"
                    regKey = Microsoft.Win32.Registry.CurrentConfig.OpenSubKey(hive, False)
                Case Else
                    regKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(hive, False)
            End Select
        Catch ex As Exception
            MsgBox("Error in RegKeyFromRootHive(): " + ex.Message, MsgBoxStyle.Critical, "Migration Tool")
        End Try
        RegKeyFromRootHive = regKey
    End Function

    ''' <summary>
    ''' Depends on OperatingSystem as set by Main; before that, the default "xp" selects
    ''' ALLUSERSPROFILE. Returns Nothing when the chosen environment variable is not defined.
    ''' </summary>
    Public Function GetAllUserDataSharedPath() As String

        Dim allUsersSharedDataPath As String = String.Empty

        ' in Vista+ we run in the system account so we can't use ALL_USERS_PROFILE
        ' if this code runs inside of DebrandLicense privileges, then we need to use the appropriate path. 
        If ExecutionModule.OperatingSystem = "vista" Then
            allUsersSharedDataPath = System.Environment.GetEnvironmentVariable("PUBLIC")
        Else
            allUsersSharedDataPath = System.Environment.GetEnvironmentVariable("ALLUSERSPROFILE")
        End If

        Return allUsersSharedDataPath

    End Function

    ''' <summary>
    ''' This is the same folder Main uses as the base of DefaultMigrationPath.
    ''' </summary>
    Public Function GetAllUserApplicationDataPath() As String

        Return Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)

    End Function


End Module
