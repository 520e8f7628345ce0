''' <summary>
''' Collects timestamped log lines and titled HTML sections in memory and writes them out as one
''' HTML page. Turning Logging on and off records start and end times. Write then emits a header
''' with the run time, puts the log first and follows it with the added sections in order. The
''' expected order is Logging on, AddToLog and AddSection calls, Logging off, then Write and
''' optionally Launch.
''' </summary>
Public Class HTMLReport


    'Operates a log file in HTML

    'Sections contain pairs of header and text information
    Private sections As New List(Of String)
    Private filePath As String = System.AppDomain.CurrentDomain.BaseDirectory & "\report.html"
    Private logData As String = ""
    Private startTime As Integer = 0
    Private endTime As Integer = 0
    Private currentlyLogging As Boolean = False
    Private htmlTitle As String = "Report"
    ''' <summary>
    ''' Stored with its quotes so it can go straight into font face= attributes.
    ''' </summary>
    Private fontFace As String = """Arial"""

    Public Property FontName() As String

        Get
            Return fontFace
        End Get

        Set(ByVal newValue As String)
            ' Adds any missing quote at either end, so Arial becomes "Arial" and an already quoted
            ' name is kept.
            If Left(newValue, 1) <> """" Then newValue = """" & newValue
            If Right(newValue, 1) <> """" Then newValue = newValue & """"
            fontFace = newValue
        End Set
    End Property

    Public Property Path() As String
        'What file to write information to

        Get
            Return filePath
        End Get

        Set(ByVal newPath As String)
            Dim newDir As String = System.IO.Path.GetDirectoryName(newPath)
            ' A bare file name has an empty directory part and is used as is; a missing folder is
            ' created before the path is stored.
            If newDir = "" OrElse System.IO.Directory.Exists(newDir) Then
                filePath = newPath
            Else
                System.IO.Directory.CreateDirectory(newDir)
                filePath = newPath
            End If
        End Set
    End Property

    Public Property Title() As String
        Get
            Return htmlTitle
        End Get
        Set(ByVal newTitle As String)
            htmlTitle = newTitle
        End Set
    End Property

    Public Sub New()

    End Sub


    Public Property Logging() As Boolean
        'Boolean flag to indicate if this report is logging events.
        'Set to true to start and false to end
        Get
            Return currentlyLogging
        End Get

        Set(ByVal b As Boolean)
            'Start logging
            If b = True And currentlyLogging = False Then
                AddToLog("Process started.")
                startTime = GetCurrentMS()

                'End logging
            ElseIf b = False And currentlyLogging = True Then
                AddToLog("Process complete.")
                endTime = GetCurrentMS()
            End If

            currentlyLogging = b
        End Set

    End Property


    Public Sub AddToLog(ByVal x As String)
        logData &= Date.Now & " - " & x & "<br>"
    End Sub


    Public Sub AddSection(ByVal title As String, ByVal text As String, Optional ByVal index As Integer = -1)
        'Add a section of the report, by title and text
        Dim section As String = "<p><h4><font face=" & fontFace & ">" & title & "</font></h4>"

        ' Any text containing Error, including a log with an error entry, raises the global
        ' MigrationError flag and is shown in red.
        If text.Contains("Error") Then
            ExecutionModule.MigrationError = True
            section &= vbNewLine & "<font face=" & fontFace & " size=1 color=#FF0000>"
        Else
            section &= vbNewLine & "<font face=" & fontFace & " size=1 color=#000000>"
        End If

        section &= vbNewLine & text

        section &= vbNewLine & "</font></p>"

        ' A non-negative index must lie between 0 and the section count, as List.Insert requires.
        If index < 0 Then
            sections.Add(section)
        Else
            sections.Insert(index, section)
        End If
    End Sub

    Public Sub Write(Optional ByVal append As Boolean = False)
        Dim orig As String = System.IO.Path.GetDirectoryName(filePath)

        If orig <> "" AndAlso System.IO.Directory.Exists(orig) = False Then
            System.IO.Directory.CreateDirectory(orig)
        End If

        ' With append True a second full HTML document is added after the existing content.
        Dim sw As New System.IO.StreamWriter(filePath, append)

        sw.AutoFlush = True
        sw.WriteLine("<html><head><title>" & htmlTitle & "</title></head>")
        sw.WriteLine("<body>")
        sw.WriteLine("<h2><font face=" & fontFace & ">" & htmlTitle & "</font></h2>")
        sw.WriteLine("<p><font face=" & fontFace & " size=1>Created at: " & Date.Now & "<br>Created by: " & System.Environment.GetCommandLineArgs()(0) & "<br>")
        sw.WriteLine("Total run time: " & ElapsedTime() & "</font></p>")
        sw.WriteLine()

        'Loop through sections
        AddSection("Log of Events", logData, 0)
        For i = 0 To sections.Count - 1
            sw.WriteLine(sections(i))
            sw.WriteLine("<br>")
        Next
        sections.RemoveAt(0)

        sw.WriteLine("</body></html>")

        sw.Close()


    End Sub

    Public Sub Launch()
        'Launches the report in the default web browser
        If System.IO.File.Exists(filePath) Then
            System.Diagnostics.Process.Start(filePath)
        Else
            MsgBox("File does not exist: " & filePath, MsgBoxStyle.Critical, "Migration Tool")
        End If
    End Sub

    Private Function ElapsedTime() As String
        ' While still logging, the current time is used as the end, so a mid-run write shows the
        ' time so far.
        If currentlyLogging Then endTime = GetCurrentMS()
        Dim intRun As Integer = endTime - startTime
        ' A negative difference means the clock passed midnight, so one day is added back.
        If intRun < 0 Then intRun += 24 * MINUTES_PER_HOUR * SECONDS_PER_MINUTE * MILLISECONDS_PER_SECOND
        ' Above 999 the value is shown as seconds with one decimal, otherwise as whole
        ' milliseconds.
        If intRun > 999 Then
            Return Format(intRun / MILLISECONDS_PER_SECOND, "#.#") & " s"
        Else
            Return intRun & " ms"
        End If
    End Function

    ''' <summary>
    ''' Milliseconds since local midnight, so the count restarts at zero each day.
    ''' </summary>
    Private Function GetCurrentMS() As Long
        Dim now As Date = Date.Now
        Dim retVal As Long = now.Millisecond
        retVal += now.Second * MILLISECONDS_PER_SECOND
        retVal += now.Minute * SECONDS_PER_MINUTE * MILLISECONDS_PER_SECOND
        retVal += now.Hour * MINUTES_PER_HOUR * SECONDS_PER_MINUTE * MILLISECONDS_PER_SECOND

        Return retVal
    End Function

End Class
