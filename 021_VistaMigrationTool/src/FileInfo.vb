Imports System.IO
''' <summary>
''' Shares its name with System.IO.FileInfo, which is why DeleteOld spells the framework type out in
''' full.
''' </summary>
Public Class FileInfo

    Private fPath As String
    Private fInclude As Boolean
    Private fDestinationFolder As String
    Private fCopied As Boolean
    Private fRemoved As Boolean
    Private fCopyErrorMsg As String

    Public Sub New(Optional ByVal path As String = "", Optional ByVal include As Boolean = True, Optional ByVal destination As String = "")
        fPath = path
        fInclude = include
        fDestinationFolder = destination
        fCopied = False
        fRemoved = False
        fCopyErrorMsg = String.Empty
    End Sub

    Public ReadOnly Property WasCopied() As Boolean
        Get
            Return fCopied
        End Get
    End Property

    Public ReadOnly Property WasRemoved() As Boolean
        Get
            Return fRemoved
        End Get
    End Property

    Public Property Path() As String
        Get
            Return fPath
        End Get
        Set(ByVal value As String)
            fPath = value
        End Set
    End Property

    Public Property Included() As Boolean
        Get
            Return fInclude
        End Get
        Set(ByVal value As Boolean)
            fInclude = value
        End Set
    End Property

    Public Property DestinationFolder() As String
        Get
            Return fDestinationFolder
        End Get
        Set(ByVal value As String)
            fDestinationFolder = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the last segment after the path separator, e.g. "C:\Data\a.xml" gives "a.xml"; a
    ''' path ending in the separator gives "".
    ''' </summary>
    Public ReadOnly Property ShortName() As String
        Get
            If fPath <> "" Then
                Dim x() As String = Split(fPath, System.IO.Path.DirectorySeparatorChar)
                Return x(x.Length - 1)
            Else
                Return ""
            End If
        End Get
    End Property

    ''' <summary>
    ''' this property will hold the details if any of the file 
    ''' copy process will fail
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property FileCopyErrorMessage() As String
        Get
            Return fCopyErrorMsg
        End Get
    End Property

    Public Sub Copy()

        Try
            ' An empty path is a no-op that leaves fCopied False with no error text.
            If fPath <> "" Then
                ' CreateDirectory also creates any missing parent folders, so a nested destination
                ' needs no prior setup.
                If Not Directory.Exists(fDestinationFolder) Then
                    Directory.CreateDirectory(fDestinationFolder)
                End If
                ' Overwrite is on, so an existing file of the same name in the destination is
                ' replaced.
                File.Copy(fPath, System.IO.Path.Combine(fDestinationFolder, ShortName), True)
                fCopied = True
            End If
        Catch ex As Exception

            ' mark the copy process as failed and keep the reason
            ' so it can be reported to the user
            fCopyErrorMsg = ex.Message

            fCopied = False

        End Try

    End Sub

    Public Sub DeleteOld()

        Dim destinationFile As String

        ' Built the same way as the copy target in Copy, so both point at the same file.
        destinationFile = System.IO.Path.Combine(fDestinationFolder, ShortName)

        Try

            ' Is it copied in the first place and does the old file exist?
            If Me.fCopied Then

                Dim sourceFileInfo As System.IO.FileInfo
                Dim destFileInfo As System.IO.FileInfo

                ' check whether the file at the old path still exists. If it does then delete it.
                sourceFileInfo = New System.IO.FileInfo(Me.fPath)
                ' A source that is already gone is not an error; the file just stays marked as not
                ' removed.
                If sourceFileInfo.Exists Then
                    ' now we need to check if new file and old file are same in terms of size
                    Dim sourceFileSize As Long
                    Dim destFileSize As Long

                    ' Size is the only check that the copy is complete. Different sizes keep the
                    ' original without recording an error.
                    sourceFileSize = sourceFileInfo.Length

                    destFileInfo = New System.IO.FileInfo(destinationFile)
                    ' Throws FileNotFoundException if the copy is missing, and the Catch records
                    ' that as the error.
                    destFileSize = destFileInfo.Length

                    ' both file are same so we should delete the file
                    If sourceFileSize = destFileSize Then
                        ' Delete old file
                        sourceFileInfo.Delete()
                        ' Mark the file as removed.
                        Me.fRemoved = True
                    End If
                End If

            End If
        Catch ex As Exception
            ' exception occured, we should mark the operation of deletion failed
            ' the copy process on the other hand is vital
            fRemoved = False
            ' The copy has succeeded by this point, so overwriting its message loses nothing.
            fCopyErrorMsg = ex.Message
        End Try

    End Sub

End Class
