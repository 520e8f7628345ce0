''' <summary>
''' Each input line becomes one FileDirectory, plus one per subfolder when searching recursively.
''' All listed files go into one ZIP, then each folder's files are moved and reported.
''' </summary>
Public Class FileList
    'A class that lists, copies, archives and moves files from the source folder to the destination folder.

    Private directoryList As New List(Of FileDirectory)


    'Archives all files in this group to the zip file
    Public Sub CopyFolders(ByVal report As HTMLReport)
        report.Logging = True
        directoryList = New List(Of FileDirectory)

        report.AddToLog("Operating System: " & GetOSName())

        report.AddToLog("Loading directory listings.")

        Dim archiveList As List(Of String)

        Dim slash As Char = System.IO.Path.DirectorySeparatorChar

        'Create a list of file directories from the input data file
        For i As Integer = 0 To InputData.InputDataFiles.Length - 1
            directoryList.Add(New FileDirectory(InputData.InputDataFiles(i)))

            ' Only an existing source folder gets a file list or a subfolder scan. A missing
            ' folder still stays in directoryList and is reported during migration.
            If System.IO.Directory.Exists(directoryList(directoryList.Count - 1).SourceFolder) = True Then

                'Recursive directory search. A fourth field of "1" in the input line will activate recursive directory searching
                directoryList(directoryList.Count - 1).GetList()
                If directoryList(directoryList.Count - 1).SearchSubdirectories = True Then

                    'Start recursively adding subdirectories under the original path
                    Dim dirs() As String = System.IO.Directory.GetDirectories(directoryList(directoryList.Count - 1).SourceFolder, "*", IO.SearchOption.AllDirectories)

                    Dim ruleFields() As String = Split(InputData.InputDataFiles(i), "|")
                    ' folderPattern is the input line minus the text before the first "|", so it
                    ' starts with "|". Example: "C:\Data|D:\Out|*.txt" gives "|D:\Out|*.txt".
                    ' Every subfolder entry gets the same remaining fields.
                    Dim folderPattern As String = Right(InputData.InputDataFiles(i), Len(InputData.InputDataFiles(i)) - Len(ruleFields(0)))

                    'if the destination folder contains a backslash, save the index so the path structure may be mimiced at the destination
                    Dim lastSlashPos As Integer = InStrRev(directoryList(directoryList.Count - 1).DestinationFolder, slash)
                    Dim directoryPattern As String = String.Empty
                    Dim rootSource As String = directoryList(directoryList.Count - 1).SourceFolder

                    For j As Integer = 0 To dirs.Length - 1
                        directoryList.Add(New FileDirectory(dirs(j) & folderPattern))
                        If System.IO.Directory.Exists(directoryList(directoryList.Count - 1).SourceFolder) Then

                            'replicates the original folder structure
                            If lastSlashPos > 0 Then
                                Dim destPath As String = directoryList(directoryList.Count - 1).DestinationFolder.Substring(lastSlashPos)
                                ' This finds the last segment of the destination folder inside the
                                ' subfolder path, then keeps what follows it. Example: destination
                                ' "D:\Out" gives lastSlashPos 3 and destPath "Out". For "C:\Src\Out\A\B",
                                ' idx is 6, then 7, and Substring(11) gives "A\B".
                                Dim idx As Integer = dirs(j).IndexOf(slash & destPath)
                                ' A match at position 0 is ignored. With no match,
                                ' directoryPattern is the subfolder path relative to the
                                ' source folder.
                                If idx > 0 Then
                                    idx += 1
                                    directoryPattern = dirs(j).Substring(Math.Min(idx + 1 + destPath.Length, dirs(j).Length))
                                    If directoryPattern.StartsWith(slash) Then
                                        directoryPattern = directoryPattern.TrimStart(slash)
                                    End If
                                Else
                                    directoryPattern = dirs(j).Substring(rootSource.Length).TrimStart(slash)
                                End If
                            End If

                            'Append the folder structure to the destination path
                            directoryList(directoryList.Count - 1).DestinationFolder = System.IO.Path.Combine(directoryList(directoryList.Count - 1).DestinationFolder, directoryPattern)

                        End If

                        ' GetList runs for every subfolder entry, whether or not the existence
                        ' check passed.
                        directoryList(directoryList.Count - 1).GetList()
                    Next
                End If
            End If
        Next

        'Archive files based on the source directories and file patterns.
        archiveList = GetCompleteList()

        ' Archiving runs before any move, so the ZIP holds the files from their source folders.
        ' Moving still runs when no archive was written, including when the ZIP exists and
        ' overwrite is off.
        If archiveList.Count > 0 Then
            'Create Zip from filelist
            If Not System.IO.File.Exists(ExecutionModule.ZipArchivePath) Then
                report.AddToLog("Creating ZIP archive file " & ExecutionModule.htmlLink(ExecutionModule.ZipArchivePath, ExecutionModule.ZipArchivePath) & ".")
                report.AddSection("Archival Results", MakeZip(archiveList, ExecutionModule.ZipArchivePath, report.FontName))
            ElseIf ExecutionModule.OverwriteExistingFiles Then
                report.AddToLog("ZIP archive file creating back up " & ExecutionModule.htmlLink(ExecutionModule.ZipArchivePath, ExecutionModule.ZipArchivePath) & ".")
                ' The current archive is copied to a numbered backup name before MakeZip deletes
                ' and rewrites it.
                System.IO.File.Copy(ExecutionModule.ZipArchivePath, BackUpOldZip(ExecutionModule.ZipArchivePath))
                report.AddToLog("Zip Archive File " & ExecutionModule.htmlLink(ExecutionModule.ZipArchivePath, ExecutionModule.ZipArchivePath) & ".")
                report.AddSection("Archival Results", MakeZip(archiveList, ExecutionModule.ZipArchivePath, report.FontName))
            Else
                report.AddToLog(ExecutionModule.ZipArchivePath & " already exists. Run again with [-o] to overwrite.")
            End If
        Else
            report.AddToLog("There were no files found for ZIP archive")
        End If

        report.AddToLog("Migrating files.")

        'Move all files in this group
        For i As Integer = 0 To directoryList.Count - 1
            ' Each folder is handled separately, so one failure is logged and the loop carries on.
            Try

                If System.IO.Directory.Exists(directoryList(i).SourceFolder) Then
                    directoryList(i).MoveAll(Nothing)
                    report.AddSection("Results for Folder " & directoryList(i).SourceFolder, directoryList(i).ToHTMLReport(report.FontName))
                Else
                    report.AddSection("Results for Folder " & directoryList(i).SourceFolder, "Directory does not exist.")
                End If
            Catch ex As Exception
                report.AddToLog("Error occurred: " & ex.Message)
            End Try
        Next

        ' Turning logging off records the end time, which must happen before Write computes the
        ' run time. Write(False) overwrites the report file.
        report.Logging = False
        report.Write(False)

    End Sub

    Private Function GetCompleteList() As List(Of String)
        'Puts together a complete list of files in all folders for placement into a ZIP archive.
        Dim retVal As New List(Of String)
        For fld = 0 To directoryList.Count - 1
            For cnt = 0 To directoryList(fld).FileCount - 1
                retVal.Add(directoryList(fld)(cnt).Path)
            Next
        Next

        Return retVal
    End Function

    Private Function MakeZip(ByVal Files As List(Of String), ByVal ZipFilePath As String, ByVal ReportFontFace As String) As String
        If Files.Count <= 0 Then Return "No files to ZIP archive."
        'Adds files to the zip archive
        Dim ctr As Integer
        Dim strReply, strRet As String
        ' results(n) holds the outcome for Files(n). ctr advances once per file, whatever the
        ' outcome.
        Dim results(Files.Count - 1) As String
        ctr = 0

        'Delete any previous zip
        If System.IO.File.Exists(ZipFilePath) Then
            System.IO.File.Delete(ZipFilePath)
        End If

        Using myZip As New Ionic.Utils.Zip.ZipFile(ZipFilePath)
            For Each file As String In Files
                If System.IO.File.Exists(file) Then
                    Try
                        If Not IsFileOpen(file) Then
                            myZip.AddFile(file)
                            results(ctr) = "Added"
                        Else
                            results(ctr) = "Error: Can't Add, File is used by another process"
                        End If

                    Catch ex As Exception
                        results(ctr) = ex.Message
                    End Try
                Else
                    results(ctr) = "File not found"
                End If
                ctr += 1
            Next

            Dim sDir As String = System.IO.Path.GetDirectoryName(ZipFilePath)

            'Ensure that all directories have been created
            If Not System.IO.Directory.Exists(sDir) Then System.IO.Directory.CreateDirectory(sDir)

            Try
                myZip.Save()
            Catch ex As Exception
                strReply = "Error occurred during ZIP Archive: " & ex.Message
                ' This plain string contains "Error", so AddSection flags the run as a migration
                ' error.
                Return strReply
            End Try
        End Using

        'Create a HTML table
        strRet = "<table border=1>"
        strRet &= vbNewLine & "<tr><th><font face=" & ReportFontFace & " size=2>No.</font></th><th><font face=" & ReportFontFace & " size=2>File Name and Location</font></th><th><font face=" & ReportFontFace & " size=2>Result</font></th></tr>"
        For ctr = 0 To Files.Count - 1
            'Change details columns
            strRet &= vbNewLine & "<tr>"
            strRet &= vbNewLine & "<td><font face=" & ReportFontFace & " size=1>" & ctr + 1 & "</font></td>"
            strRet &= vbNewLine & "<td><font face=" & ReportFontFace & " size=1>" & Files(ctr) & "</font></td>"
            ' Only the exact text "Added" is shown in blue, and any exception message is shown in
            ' red. A row reading "Error: ..." also makes AddSection mark the whole section as an
            ' error.
            If results(ctr) = "Added" Then
                strRet &= vbNewLine & "<td><font face=" & ReportFontFace & " size=1 color=#2080FF>" & results(ctr) & "</font></td>"
            Else
                strRet &= vbNewLine & "<td><font face=" & ReportFontFace & " size=1 color=#FF0000>" & results(ctr) & "</font></td>"
            End If
            strRet &= vbNewLine & "</tr>"
        Next
        strRet &= vbNewLine & "</table>"

        Return strRet
    End Function

    Private Function GetOSName() As String
        Dim mySearcher As Management.ManagementObjectSearcher
        Dim myObjectQuery As Management.WqlObjectQuery

        Dim os_name As String = String.Empty

        Try
            'Get the operating system name
            myObjectQuery = New Management.WqlObjectQuery("select * from win32_OperatingSystem")

            'Execute the search of WMI records
            mySearcher = New Management.ManagementObjectSearcher(myObjectQuery)

            Dim mgtObject As Management.ManagementObject

            For Each mgtObject In mySearcher.Get
                Dim str As String = mgtObject("Name").ToString()
                ' The WMI Name value separates its fields with "|", and the first field is the
                ' readable OS name. Failures are swallowed, so the log may show an empty name.
                Dim elements() As String = Split(str, "|")
                If elements.Length > 0 Then
                    os_name = elements(0)
                End If
            Next
        Catch ex As Exception

        End Try

        Return os_name
    End Function

    Private Function IsFileOpen(ByVal filename As String) As Boolean
        'Returns True if the file is open
        Try
            ' FileShare.None fails if any other handle has the file open. Any exception, including
            ' access denied, counts as open.
            Dim fs As System.IO.FileStream = System.IO.File.Open(filename, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.None)
            If fs IsNot Nothing Then
                fs.Close()
            End If
            Return False
        Catch ex As Exception
            Return True
        End Try
    End Function

    ''' <summary>
    ''' This returns the first free name: the given path if it does not exist, else
    ''' olddatafiles1_Backup.zip, olddatafiles2_Backup.zip, and so on. It returns an empty string if
    ''' all 1000 tries exist.
    ''' </summary>
    Private Function BackUpOldZip(ByVal filename As String)
        Dim iCtr As Integer = 0
        Dim retName As String = String.Empty
        For i As Integer = 0 To 999
            If System.IO.File.Exists(filename) Then
                iCtr += 1
                filename = ExecutionModule.ZipArchiveBackUpPath & "\olddatafiles" & iCtr.ToString() & "_Backup.zip"
            Else
                retName = filename
                Exit For
            End If
        Next

        Return retName

    End Function
End Class
