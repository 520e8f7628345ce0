Imports System.IO
Imports System.Windows.Forms
Imports Microsoft.Win32

''' <summary>
''' One migration rule: a source folder, a destination folder and file-name patterns, plus the files
''' found for them and each file's outcome.
''' </summary>
Public Class FileDirectory

    Private source_folder As String = String.Empty
    Private destination_folder As String = String.Empty
    Private filterList As New List(Of String)
    Private delete_old_files As Boolean = True
    Private files As List(Of FileInfo) = New List(Of FileInfo)
    Private search_subdirectories_too As Boolean = False

    Default Public Property File(ByVal index As Integer) As FileInfo
        Get
            Return files(index)
        End Get
        Set(ByVal value As FileInfo)
            files(index) = value
        End Set
    End Property

    ''' <summary>
    ''' An empty line leaves every field at its default, and the caller can then set the properties
    ''' directly.
    ''' </summary>
    Public Sub New(Optional ByVal line As String = Constants.EMPTY_STRING)

        If Not String.IsNullOrEmpty(line) Then
            ParseLine(line)
        End If
    End Sub

    Public Sub ParseLine(ByVal x As String)

        ' Fields are pipe-separated: source|destination|filter|subdirectory flag. Missing trailing
        ' fields keep their current values, e.g. "C:\Old|C:\New" leaves the filter list empty.
        Dim lineArray() As String = Split(x, "|")

        ' NOTE: The ParseLine is now smart and tries to determine
        ' automatically whether the values is a registry key, or 
        ' it is a file path. If we find that it is a registry
        ' location then we use the registry setting to find where
        ' the file is pointing else set to the specified condition

        ' parse the line 
        If lineArray.Length > 0 Then

            ' source file
            SourceFolder = lineArray(0)

            ' Added support to paths with Registry as part of Path
            If (SourceFolder.StartsWith("_DEBRAND_REG_DIR_PATH_", System.StringComparison.CurrentCultureIgnoreCase)) Then

                ' open the registry key
                Dim subDirRegistryKey As RegistryKey
                ' The key is opened read-only under HKLM. If the key or its Path value is absent,
                ' the placeholder stays in SourceFolder unchanged.
                subDirRegistryKey = Registry.LocalMachine.OpenSubKey( _
                    DebrandRegistryDirectoryPath)

                ' get the value from the registry
                If (Not subDirRegistryKey Is Nothing) Then

                    ' read the "Path" value from the registry
                    Dim registryPath As String
                    registryPath = subDirRegistryKey.GetValue("Path", Constants.EMPTY_STRING)

                    ' check to make sure that the path is present
                    If (Not String.IsNullOrEmpty(registryPath)) Then
                        ' get the directory path
                        Dim registryPathOnly As String
                        ' The Path value is taken as a file path and only its folder is used, e.g.
                        ' "C:\App\bin\app.exe" becomes "C:\App\bin".
                        registryPathOnly = Path.GetDirectoryName(registryPath)

                        ' replace the _DEBRAND_REG_DIR_PATH_ with the actual path
                        SourceFolder = SourceFolder.Replace("_DEBRAND_REG_DIR_PATH_", registryPathOnly)
                    End If

                    subDirRegistryKey.Close()
                End If

            ElseIf (SourceFolder.StartsWith("_DEFAULT_COMET_DATA_PATH_", System.StringComparison.CurrentCultureIgnoreCase)) Then

                Const COMET_DATA_FOLDER_KEY As String = "SOFTWARE\Offboard Information Products\Comet"

                ' open the registry folder
                Dim comet_data_key As RegistryKey
                ' DataDirectory is already a folder, so it replaces the placeholder exactly as
                ' read.
                comet_data_key = Registry.LocalMachine.OpenSubKey(COMET_DATA_FOLDER_KEY)

                If (Not comet_data_key Is Nothing) Then

                    ' read the DataDirectory value from the registry
                    Dim registryPath As String
                    registryPath = comet_data_key.GetValue("DataDirectory", Constants.EMPTY_STRING)

                    ' check to make sure that the path is present
                    If (Not String.IsNullOrEmpty(registryPath)) Then

                        ' replace the _DEFAULT_COMET_DATA_PATH_ with the actual path
                        SourceFolder = SourceFolder.Replace("_DEFAULT_COMET_DATA_PATH_", registryPath)
                    End If

                    comet_data_key.Close()
                End If

            End If

        End If

        ' check for destination path
        If lineArray.Length > 1 Then
            ' check for folder destination
            DestinationFolder = lineArray(1)

            ' Get the all user AppData or UserData folder based on the os version, if the destination folder contains _DEFAULT_APPLICATIONDATA_
            If (DestinationFolder.StartsWith("_DEFAULT_APPLICATIONDATA_", System.StringComparison.CurrentCultureIgnoreCase)) Then

                ' As with the source placeholders, an empty result leaves the placeholder text in
                ' place.
                Dim allUserApplicationDataPath As String = GetAllUserApplicationDataPath()
                ' check to make sure that the path is present
                If (Not String.IsNullOrEmpty(allUserApplicationDataPath)) Then

                    ' replace the _DEFAULT_APPLICATIONDATA_ with the actual path
                    DestinationFolder = DestinationFolder.Replace("_DEFAULT_APPLICATIONDATA_", allUserApplicationDataPath)
                End If

            ElseIf (DestinationFolder.StartsWith("_DEFAULT_ALLUSERDATA_", System.StringComparison.CurrentCultureIgnoreCase)) Then

                Dim allUserDataSharedPath As String = GetAllUserDataSharedPath()

                ' check to make sure that the path is present
                If (Not String.IsNullOrEmpty(allUserDataSharedPath)) Then

                    ' replace the _DEFAULT_ALLUSERDATA_ with the actual path
                    DestinationFolder = DestinationFolder.Replace("_DEFAULT_ALLUSERDATA_", allUserDataSharedPath)
                End If

            End If

            ' This is checked with Contains rather than StartsWith, so the token may follow one of
            ' the placeholders replaced above.
            If (DestinationFolder.Contains("_DEBRAND_APP_DIR_PATH_")) Then

                If String.IsNullOrEmpty(ApplicationClientPath) Then
                    ' The fallback is also stored in ApplicationClientPath, so later lines reuse it.
                    ApplicationClientPath = MIGRATION_RESULTS_FOLDER
                End If
                ' replace the _DEBRAND_APP_DIR_PATH_ with the actual path
                DestinationFolder = DestinationFolder.Replace("_DEBRAND_APP_DIR_PATH_", ApplicationClientPath)
            End If
        End If
        ' The rules are written with "\"; on other systems the folders take their own separator.
        SourceFolder = SourceFolder.Replace("\"c, Path.DirectorySeparatorChar)
        DestinationFolder = DestinationFolder.Replace("\"c, Path.DirectorySeparatorChar)

        If lineArray.Length > 2 Then
            'check for filter
            Filter = lineArray(2)
        End If

        ' Only the exact text "1" turns the flag on; anything else, including " 1" or "true",
        ' turns it off.
        If lineArray.Length > 3 Then

            'check for subdirectories flag
            If lineArray(3) = "1" Then
                search_subdirectories_too = True
            Else
                search_subdirectories_too = False
            End If

        End If

    End Sub

    Public Property SourceFolder() As String
        Get
            Return source_folder
        End Get
        Set(ByVal Value As String)
            source_folder = Value
        End Set
    End Property

    Public Property DestinationFolder() As String
        Get
            Return destination_folder
        End Get
        Set(ByVal Value As String)
            destination_folder = Value
            'Set destination folder on children files
            For i As Integer = 0 To files.Count - 1
                files(i).DestinationFolder = Value
            Next
        End Set
    End Property

    Public Property Filter() As String
        Get
            Return Join(filterList.ToArray, ", ")
        End Get
        Set(ByVal Value As String)
            ' Patterns are comma-separated and trimmed, e.g. "*.xml, *.ini" gives two patterns;
            ' the getter joins them back with ", ".
            Dim X() As String = Split(Value, ",")
            filterList.Clear()
            For Each item As String In X
                filterList.Add(Trim(item))
            Next
        End Set
    End Property

    Public Property DeleteOldFiles() As Boolean
        Get
            Return delete_old_files
        End Get
        Set(ByVal Value As Boolean)
            delete_old_files = Value
        End Set
    End Property

    Public Property SearchSubdirectories() As Boolean
        Get
            Return search_subdirectories_too
        End Get
        Set(ByVal Value As Boolean)
            search_subdirectories_too = Value
        End Set
    End Property

    Public ReadOnly Property FileCount() As Int32
        Get
            Return files.Count
        End Get
    End Property

    Public Sub GetList()

        ' Replaces the list, so the results and outcomes of an earlier call are dropped. Each file
        ' takes the destination folder as it is at this moment.
        files = New List(Of FileInfo)

        For i As Integer = 0 To filterList.Count - 1

            Dim results() As String
            ' Only the top folder is searched. Directory.GetFiles throws if the source folder does
            ' not exist, and a file matched by two patterns is listed twice.
            results = Directory.GetFiles(source_folder, filterList(i), SearchOption.TopDirectoryOnly)

            For j As Integer = 0 To results.Length - 1
                files.Add(New FileInfo(results(j), True, destination_folder))
            Next

        Next

    End Sub

    ''' <summary>
    ''' Copies every included file, then deletes the original when DeleteOldFiles is set; each file
    ''' records its own outcome.
    ''' </summary>
    Public Sub MoveAll(Optional ByRef progress As ProgressBar = Nothing)

        If Not progress Is Nothing Then
            progress.Maximum = files.Count
        End If

        For i As Integer = 0 To files.Count - 1

            If files(i).Included Then

                'We will copy the files
                files(i).Copy()

                'Delete only if the copy is successful
                If delete_old_files Then
                    ' DeleteOld does nothing unless Copy succeeded and the two sizes match.
                    files(i).DeleteOld()
                End If
            End If

            If Not progress Is Nothing Then
                ' The bar also advances for excluded files, so it reaches Maximum after the last
                ' file.
                progress.Value = i + 1
            End If

        Next

    End Sub

    Public Function ToHTMLReport(ByVal sFont As String) As String

        ' With no files, the report is a single sentence naming the filters instead of a table.
        If files.Count = 0 Then
            Return "No files matched the input filter (" + Filter + ")."
        End If

        Dim s As String = "<table border=1>"
        s = s & vbCrLf & "<tr><th><font face=" & sFont & " size=2>No.</font></th><th><font face=" & sFont & " size=2>Old Path</font></th><th><font face=" & sFont & " size=2>New Path</font></th><th><font face=" & sFont & " size=2>Result</font></th></tr>"

        For i As Integer = 0 To files.Count - 1
            s = s & vbCrLf & "<tr>"
            s = s & vbCrLf & "<td><font face=" & sFont & " size=1>" & i + 1 & "</font></td>"
            s = s & vbCrLf & "<td><font face=" & sFont & " size=1>" & files(i).Path & "</font></td>"
            s = s & vbCrLf & "<td><font face=" & sFont & " size=1>" & files(i).DestinationFolder & "\" & files(i).ShortName & "</font></td>"

            Dim sztext As String = ""
            Dim colour As String = ""

            ' Branch order matters: the first matching state decides the text and colour. A file
            ' that was copied but kept while DeleteOldFiles is on lands in the red branch below,
            ' whether the sizes differed or the delete threw.
            If files(i).WasCopied And files(i).WasRemoved Then

                sztext = "Moved"
                colour = "#2080FF"

            ElseIf files(i).WasCopied And Not files(i).WasRemoved And delete_old_files Then

                ' Holds the delete error from DeleteOld, since the copy itself succeeded. It is
                ' empty when the sizes differed or no delete was tried.
                Dim fileCopyError As String = files(i).FileCopyErrorMessage
                sztext = "Copied file, Unable to delete source file" & vbCrLf
                If String.IsNullOrEmpty(fileCopyError) Then
                    sztext = sztext & "Error: Unable to delete " + files(i).Path
                Else
                    sztext = sztext & "Error: " & fileCopyError
                End If

                colour = "#FF0000"

            ElseIf files(i).WasCopied Then

                sztext = "Copied"
                colour = "#8020FF"

            ElseIf files(i).WasRemoved Then

                sztext = "Deleted"
                colour = "#FF0000"

            ElseIf Not files(i).Included Then

                sztext = "Not included"
                colour = "#000000"

            ElseIf Not files(i).WasCopied Then

                ' This is empty when Copy returned without trying, which happens when the file
                ' path is empty.
                Dim fileCopyError As String = files(i).FileCopyErrorMessage
                If String.IsNullOrEmpty(fileCopyError) Then
                    sztext = "Error: could not copy or move file"
                Else
                    sztext = "Error could not copy: " & fileCopyError
                End If

                colour = "#FF0000"
            Else
                sztext = "No change"
                colour = "#000000"
            End If

            s = s & vbCrLf & "<td><font face=" & sFont & " size=1 color=" & colour & ">" & sztext & "</font></td>"

            s = s & vbCrLf & "</tr>"
        Next

        s = s & vbCrLf & "</table>"

        Return s

    End Function

End Class
