' Builds a list of registry value definitions, reads their current data from the registry, writes
' the found values into one or two XML settings files, and adds an HTML table of the outcome to a
' report. CopyRegistryKeys drives the sequence. ReadLocally parses the input definitions and
' expands wildcard entries into one Key per registry value. ReadRegistryValues fills in each Key's
' found flag and stored value, GenerateXML writes the keys for one target file, and ToHTMLReport
' summarizes them. The stages must run in that order because each reads flags set by the one
' before, and the shared currentProgress field lets one progress bar advance through all of them.
Imports System.IO
Imports System.Xml
Imports Microsoft.Win32

Public Class KeyList
    ''' <summary>
    ''' Grown by one slot per Add with ReDim Preserve, so keyCount always equals its length; it
    ''' stays Nothing until the first Add.
    ''' </summary>
    Private keyArray() As Key
    Private keyCount As Int32
    Public compareData As String = ""
    ''' <summary>
    ''' Shared by CopyRegistryKeys, ReadRegistryValues and GenerateXML and never reset here, so each
    ''' stage continues counting from where the previous one stopped.
    ''' </summary>
    Private currentProgress As Integer = 0
    Private maxProgress As Integer = 1
    ''' <summary>
    ''' Each of three stages advances the bar by keyCount: the registry read, the common settings
    ''' file and the client settings file. A file stage that skips writing still adds keyCount so
    ''' the bar stays in step.
    ''' </summary>
    Public Sub CopyRegistryKeys(ByRef report As HTMLReport, Optional ByRef progress As System.Windows.Forms.ProgressBar = Nothing)

        'Assuming that the report object was initialized and opened before calling this method, and will be closed
        'after calling this method.

        report.Logging = True

        ReadLocally()
        ' With 10 keys the maximum is 30: 10 from ReadRegistryValues and 10 from each GenerateXML
        ' call or its skipped counterpart.
        maxProgress = keyCount * 3 'because the progress bar gets updated in several steps
        If Not progress Is Nothing Then progress.Maximum = maxProgress
        report.AddToLog("Accessing registry keys.")

        ReadRegistryValues(progress) 'Look for the data which is supposed to be stored, and populate the types, values, etc.
        'Generate the XML file
        'Generate one XML file for Cometinfo values 
        Try
            ' A missing file is always written; an existing one is rewritten only when
            ' OverwriteExistingFiles is set.
            If Not File.Exists(CommonSettingsFilePath) Then
                report.AddToLog("Writing XML file " & htmlLink(CommonSettingsFilePath, CommonSettingsFilePath) & ".")
                GenerateXML(CommonSettingsFilePath, CommonSettingsTitle, Key.xml_target.Common_Settings, progress)
            Else
                If OverwriteExistingFiles Then
                    If Not File.Exists(CommonSettingsFilePath) Then
                        report.AddToLog("XML file Found Not Overwriting " & htmlLink(CommonSettingsFilePath, CommonSettingsFilePath) & ".")
                    Else
                        report.AddToLog("Overwriting XML file " & htmlLink(CommonSettingsFilePath, CommonSettingsFilePath) & ".")
                        GenerateXML(CommonSettingsFilePath, CommonSettingsTitle, Key.xml_target.Common_Settings, progress)
                    End If
                Else
                    'just increment the progress bar
                    currentProgress += keyCount
                    If Not progress Is Nothing Then progress.Value = currentProgress
                    report.AddToLog(CommonSettingsFilePath & " already exists. Run again with [-o] to overwrite.")
                End If
            End If
        Catch ex As Exception
            ' Catching here means a failure while writing the common file does not stop the client
            ' file or the report.
            report.AddToLog("Error: " & ex.Message)
        End Try
        'Generate another XML file for the rest of the "system information"
        If Not MigrateCometOnly Then
            ' Reached only when MigrateCometOnly is not set; otherwise this stage adds nothing to
            ' currentProgress.
            Try
                If Not File.Exists(ClientSettingsFilePath) Then
                    report.AddToLog("Writing XML file " & htmlLink(ClientSettingsFilePath, ClientSettingsFilePath) & ".")
                    GenerateXML(ClientSettingsFilePath, ClientSettingsTitle, Key.xml_target.Client_Settings, progress)
                Else
                    If OverwriteExistingFiles Then
                        If Not File.Exists(ClientSettingsFilePath) Then
                            report.AddToLog("XML file Found Not Overwriting " & htmlLink(ClientSettingsFilePath, ClientSettingsFilePath) & ".")
                        Else
                            report.AddToLog("Overwriting XML file " & htmlLink(ClientSettingsFilePath, ClientSettingsFilePath) & ".")
                            GenerateXML(ClientSettingsFilePath, ClientSettingsTitle, Key.xml_target.Client_Settings, progress)
                        End If
                    Else
                        'just increment the progress bar
                        currentProgress += keyCount
                        If Not progress Is Nothing Then progress.Value = currentProgress
                        report.AddToLog(ClientSettingsFilePath & " already exists. Run again with [-o] to overwrite.")
                    End If
                End If
            Catch ex As Exception
                report.AddToLog("Error: " & ex.Message)
            End Try
        End If

        ' Runs after both files so that WasWrittenToXML reflects what was actually written.
        report.AddSection("Key Operations", ToHTMLReport(report.FontName), -1)

        report.Logging = False
        report.Write(False) 'save the report

    End Sub
    ''' <summary>
    ''' Returns the internal array itself, so changing its elements changes this list's keys; the
    ''' result is Nothing while no key has been added.
    ''' </summary>
    Public Function getKeys() As Key()
        Return keyArray
    End Function
    ''' <summary>
    ''' Same array as getKeys. A later Add reallocates keyArray, so an array obtained earlier does
    ''' not show keys added afterwards.
    ''' </summary>
    Public ReadOnly Property AsArray() As Key()
        Get
            Return keyArray
        End Get
    End Property
    Public Sub New()
        keyCount = 0
    End Sub
    ''' <summary>
    ''' Each call copies the whole array into one a slot larger, so adding n keys takes time
    ''' proportional to n squared.
    ''' </summary>
    Public Sub Add(ByVal a As Key)
        ReDim Preserve keyArray(keyCount)
        keyArray(keyCount) = a
        keyCount += 1
    End Sub
    ''' <summary>
    ''' Appends to any keys already held and skips blank or whitespace-only lines; through
    ''' AddKeyToList one input line can yield zero, one or many keys.
    ''' </summary>
    Public Sub ReadLocally()
        'Takes the key definitions from InputData and loads them into the array in this class
        Dim i As Int32
        Dim thisKey As Key
        Dim thisLine As String
        For i = 0 To InputData.InputDataKeys.Length - 1
            thisLine = InputData.InputDataKeys(i)
            If Trim(thisLine) <> "" Then
                thisKey = New Key
                thisKey.parseLine(thisLine)
                AddKeyToList(thisKey)


            End If
        Next
    End Sub

    ''' <summary>
    ''' Every key advances currentProgress by one, found or not. Keys that are not found keep
    ''' whatever StoredValue they had from parsing.
    ''' </summary>
    Public Sub ReadRegistryValues(Optional ByRef progress As System.Windows.Forms.ProgressBar = Nothing)
        'resets the value, targetXML, and isfound fields to reflect the reality of the registry
        Dim i As Integer
        Dim keySection As String
        Dim firstChar As Char
        Dim storedString As String
        Dim found As Boolean
        Dim newString As String
        Dim tempString As String
        Dim j, n As Integer
        For i = 0 To keyCount - 1
            ' For example, hive "Software\App" and section "Options" give "Software\App\Options";
            ' an empty KeySection leaves the hive path alone.
            keySection = keyArray(i).KeyHive
            If keyArray(i).KeySection <> "" Then
                keySection &= "\" & keyArray(i).KeySection
            End If
            ' A key's default (unnamed) value, which _ALL_KEYS_ also lists, has no name to write as
            ' an element, so it is left out.
            keyArray(i).IsFoundInRegistry = keyArray(i).Name <> "" AndAlso ExecutionModule.keyExists(keyArray(i).KeyRoot, keySection, keyArray(i).Name)
            If keyArray(i).IsFoundInRegistry Then
                storedString = ExecutionModule.getKeyValue(keyArray(i).KeyRoot, keySection, keyArray(i).Name)
                ' XML element names cannot begin with a digit, so such names get a leading
                ' underscore. Name itself is changed, so the report shows the underscore too.
                firstChar = keyArray(i).Name(0)
                If Char.IsDigit(firstChar) Then
                    keyArray(i).Name = "_" & keyArray(i).Name
                End If
                If Not String.IsNullOrEmpty(storedString) Then
                    ' Values pointing under Program Files are redirected to the shared all-users
                    ' data path.
                    If storedString.Contains("Program Files") Then
                        found = False
                        For j = 0 To InputData.UserDataFolders.Length - 1
                            ' The leading separator prevents a match that starts partway through a
                            ' folder name: "\Data" is not found in "\MyData".
                            tempString = Path.DirectorySeparatorChar & InputData.UserDataFolders(j)
                            If storedString.Contains(tempString) Then
                                n = storedString.IndexOf(tempString)
                                ' With stored "C:\Program Files\App\Data\a.ini" and folder "Data",
                                ' n points at "\Data". The result is the shared path, a separator,
                                ' ApplicationClientPath, then "\Data\a.ini". The first matching
                                ' folder in UserDataFolders wins.
                                newString = ExecutionModule.GetAllUserDataSharedPath() & Path.DirectorySeparatorChar & ApplicationClientPath & storedString.Substring(n)
                                keyArray(i).StoredValue = newString
                                found = True
                                Exit For
                            End If
                        Next

                        'Did not find storedString in the UserDataFolders array. Default to this value:
                        If Not found Then
                            ' Keeps only the file name, so "C:\Program Files\App\Sub\a.ini"
                            ' becomes shared path, separator, ApplicationClientPath, separator,
                            ' "a.ini", and the subfolders are dropped.
                            newString = ExecutionModule.GetAllUserDataSharedPath() & Path.DirectorySeparatorChar & ApplicationClientPath & Path.DirectorySeparatorChar & Path.GetFileName(storedString)
                            keyArray(i).StoredValue = newString
                        End If
                    Else
                        keyArray(i).StoredValue = storedString
                    End If
                Else
                    ' Null and empty values both become String.Empty, which ToHTMLReport shows as
                    ' a blank cell.
                    keyArray(i).StoredValue = String.Empty
                End If
            End If
            'increment the progress bar
            currentProgress += 1
            If Not progress Is Nothing Then
                progress.Value = currentProgress
            End If
        Next i
    End Sub
    ''' <summary>
    ''' Writes one file holding only the found keys whose TargetXMLFile equals targetFile, nested in
    ''' section elements by ShortXMLDirectory. It advances currentProgress once per key in the list,
    ''' matched or not, so each call adds keyCount. Exceptions reach the caller, where
    ''' CopyRegistryKeys logs them.
    ''' </summary>
    Public Sub GenerateXML(ByVal fpath As String, ByVal title As String, ByVal targetFile As Key.xml_target, Optional ByRef progress As System.Windows.Forms.ProgressBar = Nothing)
        Dim fdir As String
        Dim lastSection As String = ""
        Dim parts() As String 'directory listing broken up into an array
        Dim thisSection As String = ""

        Dim i As Integer
        Dim settings As New XmlWriterSettings()
        settings.Indent = True
        ' Only the root's Version attribute is written, so this affects just that line.
        settings.NewLineOnAttributes = True
        settings.IndentChars = ControlChars.Tab
        settings.ConformanceLevel = ConformanceLevel.Auto
        'make sure the output directory exists
        parts = Split(fpath, Path.DirectorySeparatorChar)
        ' Strips the last path segment and keeps the trailing separator: "C:\Data\App\Common.xml"
        ' gives "C:\Data\App\".
        fdir = Left(fpath, Len(fpath) - Len(parts(parts.Length - 1)))
        ' CreateDirectory also builds any missing parent folders.
        If Not Directory.Exists(fdir) Then Directory.CreateDirectory(fdir)

        Dim xw As XmlWriter = XmlWriter.Create(fpath, settings) 'this overwrites any file that's already there
        xw.WriteStartDocument()
        xw.WriteStartElement(title)
        ' Any other target gets a root element without a Version attribute.
        If targetFile = Key.xml_target.Client_Settings Then
            xw.WriteAttributeString("Version", CLIENTSETTINGS_XML_FILEVERSION)

        ElseIf targetFile = Key.xml_target.Common_Settings Then
            xw.WriteAttributeString("Version", COMMONSETTINGS_XML_FILEVERSION)


        End If
        For i = 0 To keyCount - 1
            currentProgress += 1
            If Not progress Is Nothing Then
                progress.Value = currentProgress
            End If

            'dig out all of the keys that should go into this file
            If keyArray(i).TargetXMLFile = targetFile And keyArray(i).IsFoundInRegistry Then
                ' A section element is reused only by consecutive keys. If keys of one
                ' ShortXMLDirectory are separated by keys of another section, that section element
                ' appears twice in the file.
                thisSection = keyArray(i).ShortXMLDirectory

                'fill in the rest of the sections of that path out to the current path
                writeXMLbody(xw, thisSection, lastSection)
                lastSection = thisSection
                If keyArray(i).IsFoundInRegistry Then
                    ' Spaces are stripped because an element name cannot contain them; the value
                    ' goes in as the element's text content.
                    xw.WriteStartElement(noSpaces(keyArray(i).Name))
                    xw.WriteValue(keyArray(i).StoredValue)
                    xw.WriteEndElement()
                    ' ToHTMLReport reads this later to mark the key as written.
                    keyArray(i).WasWrittenToXML = True
                Else
                    xw.WriteStartElement(noSpaces(keyArray(i).Name))
                    xw.WriteValue("")
                    xw.WriteEndElement()
                End If

            End If
        Next

        ' Closes the innermost open element, which is the root itself when no key matched.
        ' WriteEndDocument then closes any section elements still open, together with the root.
        xw.WriteEndElement()
        xw.WriteEndDocument()
        xw.Close()

    End Sub
    ''' <summary>
    ''' Removes only space characters, so "Window Size" becomes "WindowSize"; tabs and other
    ''' characters pass through.
    ''' </summary>
    Public Shared Function noSpaces(ByVal a As String) As String
        Return Replace(a, " ", "")
    End Function
    ''' <summary>
    ''' Rows are produced only for keys found in the registry and are numbered 1, 2, 3 in array
    ''' order. The No. column therefore skips unfound keys and does not match array indexes.
    ''' </summary>
    Public Function ToHTMLReport(ByVal sFont As String) As String
        'creates an html table representing all the information from the array

        Dim thesekeys() As Key
        thesekeys = getKeys()
        Dim i As Integer
        Dim keyNumber As Integer = 0
        Dim html As String = "<table border=1>"

        html &= (vbCrLf & "<tr><th><font face=" & sFont & " size=2>No.</font></th><th><font face=" & sFont & " size=2>Location and Name</font></th>" & "<th><font face=" & sFont & " size=2>Target XML File</font></th><th><font face=" & sFont & " size=2>Result</font></th><th><font face=" & sFont & " size=2>Value</font></th></tr>")
        For i = 0 To thesekeys.Length - 1
            If thesekeys(i).IsFoundInRegistry Then
                keyNumber += 1
                html &= (vbCrLf & "<tr>")
                html &= (vbCrLf & "<td><font face=" & sFont & " size=1>" & keyNumber & "</font></td>")
                html &= (vbCrLf & "<td><font face=" & sFont & " size=1>" & thesekeys(i).FullPath & "\<b>" & thesekeys(i).Name & "</b></font></td>")
                html &= (vbCrLf & "<td><font face=" & sFont & " size=1>")
                ' The labels are fixed per target value, not taken from the configured file paths.
                Select Case thesekeys(i).TargetXMLFile
                    Case Is = Key.xml_target.Client_Settings
                        html &= "ClientSettings.xml"
                    Case Is = Key.xml_target.Common_Settings
                        html &= "CommonSettings.xml"
                    Case Else
                        html &= "Unknown"
                End Select
                html &= "</font></td>"

                html &= (vbCrLf & "<td>")
                ' A found key can be unwritten when, for example, its file already existed and was
                ' not overwritten, or its target file was never generated.
                If thesekeys(i).WasWrittenToXML Then
                    html &= "<font color=#006600 face=" & sFont & " size=1>Written to file.</font>"
                Else
                    html &= "<font color=#8020FF face=" & sFont & " size=1>"
                    html &= "Found, but not written to file"
                    ' The note appears only when overwriting is off, the case in which existing
                    ' files are skipped.
                    If Not OverwriteExistingFiles Then
                        html &= " (overwrite disabled)"
                    End If
                    html &= ".</font>"
                End If
                html &= "</td>"
                html &= (vbCrLf & "<td><font face=" & sFont & " size=1>")
                If thesekeys(i).StoredValue <> "" Then
                    html &= thesekeys(i).StoredValue
                Else
                    ' Puts a non-breaking space in the cell so it is not left empty when there is
                    ' no value.
                    html &= " &nbsp; "

                End If
                html &= "</td>"

                html &= (vbCrLf & "</tr>")
            End If
        Next
        html &= "</table>"
        Return html
    End Function
    ''' <summary>
    ''' Moves the writer from section path lastSection to thisSection, where each path has one or
    ''' two levels separated by "\". It closes the elements that differ and opens the new ones,
    ''' leaving thisSection's innermost element open for the key elements that follow. Equal paths
    ''' write nothing.
    ''' </summary>
    Private Sub writeXMLbody(ByRef xw As XmlWriter, ByVal thisSection As String, ByVal lastSection As String)
        'writes the XML structure to put everything
        Dim temp() As String
        Dim tempLast() As String

        temp = Split(thisSection, "\")
        tempLast = Split(lastSection, "\")


        If thisSection <> lastSection Then
            If lastSection <> "" Then
                ' Paths with more than two levels match none of these branches, so nothing is
                ' opened or closed for them.
                If tempLast.Length = 1 And temp.Length = 1 Then 'current section is already open
                    If temp(0) <> tempLast(0) Then
                        xw.WriteEndElement()
                        xw.WriteStartElement(temp(0))
                    End If
                ElseIf tempLast.Length = 1 And temp.Length = 2 Then
                    ' Going one level deeper: "A" to "A\B" just opens B, while "A" to "C\B" closes
                    ' A, then opens C and B.
                    If temp(0) <> tempLast(0) Then
                        xw.WriteEndElement()
                        xw.WriteStartElement(temp(0))
                        xw.WriteStartElement(temp(1))
                    Else
                        xw.WriteStartElement(temp(1))
                    End If
                ElseIf tempLast.Length = 2 And temp.Length = 1 Then
                    ' "A\B" to "A" closes only B, while "A\B" to "C" closes B and A, then opens C.
                    If temp(0) <> tempLast(0) Then
                        xw.WriteEndElement()
                        xw.WriteEndElement()
                        xw.WriteStartElement(temp(0))
                    Else
                        xw.WriteEndElement()
                    End If
                ElseIf tempLast.Length = 2 And temp.Length = 2 Then
                    ' "A\B" to "A\C" swaps B for C, while "A\B" to "D\C" closes both levels and
                    ' opens D and C.
                    If temp(0) <> tempLast(0) Then
                        xw.WriteEndElement()
                        xw.WriteEndElement()
                        xw.WriteStartElement(temp(0))
                        xw.WriteStartElement(temp(1))
                    Else
                        xw.WriteEndElement()
                        xw.WriteStartElement(temp(1))
                    End If
                End If
            Else
                ' When nothing is open yet (the first matched key), every level of thisSection is
                ' opened, whatever its depth.
                For i As Integer = 0 To temp.Length - 1
                    xw.WriteStartElement(temp(i))
                Next
            End If

        End If


    End Sub
    ''' <summary>
    ''' A plain definition is added as it is; a definition named SPECIAL_PARSE_ALL_KEYS is expanded
    ''' into one entry per registry value name found. tempKey is reused and changed for each value,
    ''' so each entry is added through getCopy to keep the entries separate.
    ''' </summary>
    Private Sub AddKeyToList(ByVal tempKey As Key)
        Dim EngineTuningAllkey As RegistryKey
        Dim subkeys() As String
        Dim i As Integer
        'corrects the xmldirectory for keys that use {CurrentFeature} that are required by CME
        If tempKey.KeySection = SPECIAL_KEYSECTION_2 And tempKey.Name = SPECIAL_PARSE_ALL_KEYS Then
            ' Opened read-only under HKEY_LOCAL_MACHINE. If this key is absent or has no subkeys,
            ' the definition adds no entries at all.
            EngineTuningAllkey = Registry.LocalMachine.OpenSubKey(SPECIAL_OPENSUBKEY_2, False)
            If Not EngineTuningAllkey Is Nothing Then
                subkeys = EngineTuningAllkey.GetSubKeyNames
                If subkeys.Length > 0 Then
                    For i = 0 To subkeys.Length - 1
                        Dim thisKeySection As String = SPECIAL_OPENSUBKEY_2 & "\" & subkeys(i)
                        Dim tempThisSubKey As RegistryKey = Registry.LocalMachine.OpenSubKey(thisKeySection, False)
                        Dim tempStringArray() As String = tempThisSubKey.GetValueNames
                        For j As Integer = 0 To tempStringArray.Length - 1
                            tempKey.KeyHive = SPECIAL_KEYHIVE_2
                            ' Each subkey becomes its own XML section: SPECIAL_XMLDIR_2 followed
                            ' by the subkey name with spaces removed and SPECIAL_FIND_2 replaced
                            ' by SPECIAL_REPLACE_2.
                            tempKey.ShortXMLDirectory = SPECIAL_XMLDIR_2 & Replace(noSpaces(subkeys(i)), SPECIAL_FIND_2, SPECIAL_REPLACE_2)
                            ' ReadRegistryValues joins KeyHive and this KeySection, so the value
                            ' is read back from this same subkey.
                            tempKey.KeySection = SPECIAL_KEYSECTION_2B & subkeys(i)
                            tempKey.Name = tempStringArray(j)

                            tempKey.WasWrittenToXML = False
                            Add(tempKey.getCopy)
                        Next
                    Next
                End If
            End If
        ElseIf tempKey.Name = SPECIAL_PARSE_ALL_KEYS Then
            Dim tempSection As String
            tempSection = tempKey.KeySection
            Dim thisKeySection As String = tempKey.KeyHive & "\" & tempSection
            ' Always opened under HKEY_LOCAL_MACHINE, whatever KeyRoot holds; TrimStart removes
            ' the leading "\" that an empty KeyHive leaves.
            Dim tempThisSubKey As RegistryKey = Registry.LocalMachine.OpenSubKey(thisKeySection.TrimStart("\"c), False)
            If Not tempThisSubKey Is Nothing Then
                Dim tempStringArray() As String = tempThisSubKey.GetValueNames
                For j As Integer = 0 To tempStringArray.Length - 1
                    ' The section with spaces removed becomes the XML path, so "Main\Display
                    ' Options" nests a DisplayOptions element inside Main.
                    tempKey.ShortXMLDirectory = noSpaces(tempSection)
                    tempKey.KeySection = tempSection
                    tempKey.Name = tempStringArray(j)

                    tempKey.WasWrittenToXML = False
                    Add(tempKey.getCopy)
                Next
            End If

        Else
            ' A copy is stored, so the list entry stays independent of the caller's Key object.
            Add(tempKey.getCopy)
        End If
    End Sub
End Class
