''' <summary>
''' Writes a timestamped XML log file for one service report upload or download run. The constructor
''' stores the report path and process kind. StartLogging builds the file name through
''' CreateLogFileName, opens the shared writer, writes the root UploadUtilityLog header and leaves a
''' Messages element open. Each Write method then appends one timestamped entry inside Messages, and
''' StopLogging closes Messages and the root and releases the file. StartLogging must come first and
''' StopLogging last; every public step catches its own exceptions, so logging failures never reach
''' the caller.
''' </summary>
Public Class ErrorLog
    Public Enum Process As Short
        ServiceReportUpload = 0
        ServiceReportDownload = 1
    End Enum

    Private m_ServiceReportName As String
    Private m_IsDebug As Boolean
    ''' <summary>
    ''' Stays empty from the constructor until CreateLogFileName sets either the per-report path or
    ''' the fallback workorder.log path.
    ''' </summary>
    Private m_XmlLogFileName As String
    Private m_CurrentProcess As Process
    ''' <summary>
    ''' Opened by StartLogging, written by every Write method and closed by StopLogging; it is
    ''' Nothing until StartLogging reaches the writer creation.
    ''' </summary>
    Private m_XmlLogWriter As System.Xml.XmlTextWriter

    ''' <summary>
    ''' complete path of service report
    ''' </summary>
    Public Property ServiceReportName() As String
        Get
            Return m_ServiceReportName
        End Get
        Set(ByVal value As String)
            m_ServiceReportName = value
        End Set
    End Property


    Public Property XmlLogFileName() As String
        Get
            Return m_XmlLogFileName
        End Get
        Set(ByVal value As String)
            m_XmlLogFileName = value
        End Set
    End Property

    Public Property CurrentProcess() As Process
        Get
            Return m_CurrentProcess
        End Get
        Set(ByVal value As Process)
            m_CurrentProcess = value
        End Set
    End Property


    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="sServiceReportFileName"></param>
    ''' <param name="eProcess"></param>
    ''' <remarks></remarks>
    Friend Sub New(ByVal sServiceReportFileName As String, ByVal eProcess As Process)
        m_ServiceReportName = sServiceReportFileName
        m_CurrentProcess = eProcess
        ' The log file name is built later, in StartLogging, so the report name can still be
        ' changed through the property before logging starts.
        m_XmlLogFileName = String.Empty
    End Sub

    ''' <summary>
    ''' Creates a XML file appdata/Logs/ServiceReportname_currentdatetime.log (unique file name) and writes the log information.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub StartLogging()
        Try
            ' If the name is Nothing, the Length call throws instead. Either exception lands in
            ' this method's empty Catch, so the caller sees no error and the writer stays unset.
            If m_ServiceReportName.Length = 0 Then
                Throw New System.Exception("Service Report file name should be set before calling this function")
            End If

            ' create logfilename .log filename
            CreateLogFileName()

            ' create xml file
            m_XmlLogWriter = New System.Xml.XmlTextWriter(m_XmlLogFileName, Nothing)

            ' Because the encoding argument is Nothing, XmlTextWriter writes UTF-8 and omits the
            ' encoding attribute from the declaration.
            With m_XmlLogWriter
                .Indentation = 4
                .IndentChar = " "c
                .Formatting = System.Xml.Formatting.Indented
                .WriteStartDocument()
                .WriteStartElement("UploadUtilityLog")
                ' The "s" format with invariant info gives a culture-independent sortable stamp of
                ' the form yyyy-MM-ddTHH:mm:ss.
                .WriteAttributeString("Date", DateAndTime.Now.ToString("s", System.Globalization.DateTimeFormatInfo.InvariantInfo))
                If m_CurrentProcess = Process.ServiceReportUpload Then
                    .WriteStartElement("Upload")
                Else
                    .WriteStartElement("Download")
                End If
                ' WriteElementString used directly on Writer
                .WriteElementString("ServiceReport", m_ServiceReportName)
                ' This closes Upload or Download, so ServiceReport sits inside it and Messages
                ' becomes its sibling under the root.
                .WriteEndElement()

                ' Messages is left open on purpose: the Write methods add children to it, and the
                ' first WriteEndElement in StopLogging closes it.
                .WriteStartElement("Messages")
            End With
        Catch ex As System.Exception
        End Try
    End Sub

    ''' <summary>
    ''' Creates unique Log filename
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CreateLogFileName()
        Dim sLogFileName As String
        Dim fiServiceReportFileInfo As System.IO.FileInfo

        Try
            ' The Logs folder is created on first use so that the writer in StartLogging has a
            ' directory to open the file in.
            If System.IO.Directory.Exists(GetCommonApplicationDataPath() & "\Logs") = False Then
                System.IO.Directory.CreateDirectory(GetCommonApplicationDataPath() & "\Logs")
            End If

            ' get the file name from Path
            fiServiceReportFileInfo = New System.IO.FileInfo(m_ServiceReportName)
            sLogFileName = fiServiceReportFileInfo.Name
            ' This strips the extension, dot included, because the count works out to Length minus
            ' the dot index. For "SR1001.xml" (length 10, dot at 6) it removes 4 characters and
            ' leaves "SR1001". A name with no dot gives index -1, Remove throws, and the Catch
            ' below takes over.
            sLogFileName = sLogFileName.Remove(sLogFileName.LastIndexOf("."), sLogFileName.Length + 1 - (sLogFileName.LastIndexOf(".") + 1))
            ' Appending the time to the second makes the name unique per run, for example
            ' SR1001_yyyyMMdd_HHmmss.log.
            sLogFileName &= "_" & DateAndTime.Now.ToString("yyyyMMdd_HHmmss") & ".log"
            sLogFileName = GetCommonApplicationDataPath() & "\Logs\" & sLogFileName

            ' Two runs for the same report within one second produce the same name; the earlier
            ' file is deleted so the new log starts empty.
            If System.IO.File.Exists(sLogFileName) Then
                System.IO.File.Delete(sLogFileName)
            End If

            m_XmlLogFileName = sLogFileName
        Catch ex As System.Exception
            ' Any failure above, such as an unwritable folder or a name without an extension,
            ' falls back to a single shared log in the data folder.
            sLogFileName = GetCommonApplicationDataPath() & "\workorder.log"
            m_XmlLogFileName = sLogFileName
            ' The user is told which log file is used instead, with the report name in RES_NEW_LOG
            ' and the exception text.
            System.Windows.Forms.MessageBox.Show(My.Resources.RES_LOGGING_FAILED3 & System.Environment.NewLine & _
                    String.Format(My.Resources.RES_NEW_LOG, m_ServiceReportName) & System.Environment.NewLine & ": " & sLogFileName & System.Environment.NewLine & _
                    "Exception: " & ex.Message, My.Resources.RES_APP_NAME, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Asterisk)

        End Try
    End Sub

    ''' <summary>
    ''' Closes the element and document and stops writing.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub StopLogging()
        Try
            ' The state check keeps a second StopLogging call from writing to a closed writer. If
            ' StartLogging never created the writer, the null access is absorbed by the empty
            ' Catch.
            If m_XmlLogWriter.WriteState <> System.Xml.WriteState.Closed Then
                With m_XmlLogWriter
                    'close messages
                    .WriteEndElement()
                    'close UpLoadUtilityLog
                    .WriteEndElement()

                    .WriteEndDocument()
                    ' Flush pushes any buffered entries to disk before Close releases the file
                    ' handle.
                    .Flush()
                    .Close()
                End With
            End If
        Catch ex As System.Exception

        End Try

    End Sub

    ''' <summary>
    ''' Writes the Information type of log data.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub WriteInformationMessage(ByVal sMessage As String)
        Try
            With m_XmlLogWriter
                .WriteStartElement("Information")
                ' "HH" is the 24-hour clock, so 13:05 and 01:05 stay distinct.
                ' ":" is the current culture's time separator, and ffff gives four
                ' fractional digits.
                .WriteAttributeString("Time", DateAndTime.Now.ToString("HH:mm:ss:ffff"))
                ' Each entry is written as <Information
                ' Time="..."><Message>...</Message></Information>; if the writer was never opened,
                ' the empty Catch silently drops the message.
                .WriteElementString("Message", sMessage)
                .WriteEndElement()
            End With
        Catch ex As System.Exception
        End Try
    End Sub


    ''' <summary>
    ''' Writes the warning type of log data.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub WriteWarningMessage(ByVal sMessage As String)
        Try
            With m_XmlLogWriter
                .WriteStartElement("Warning")
                ' Warning entries have the same shape as Information entries and differ only in
                ' the element name.
                .WriteAttributeString("Time", DateAndTime.Now.ToString("HH:mm:ss:ffff"))
                .WriteElementString("Message", sMessage)
                .WriteEndElement()
            End With
        Catch ex As System.Exception
        End Try
    End Sub

    ''' <summary>
    ''' Writes the Validation type of log data.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub WriteValidateMessage(ByVal sMessage As String, ByVal sField As String, ByVal sValue As String)
        Try
            With m_XmlLogWriter
                .WriteStartElement("Validation")
                .WriteAttributeString("Time", DateAndTime.Now.ToString("HH:mm:ss:ffff"))
                ' The child order is Field, Value, Message, so a reader can see the rejected value
                ' next to its field.
                .WriteElementString("Field", sField)
                .WriteElementString("Value", sValue)
                .WriteElementString("Message", sMessage)
                .WriteEndElement()
            End With
        Catch ex As System.Exception
        End Try
    End Sub

    ''' <summary>
    ''' Writes the Error Condition of log data.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub WriteErrorMessage(ByVal sMessage As String, ByVal sFunctionName As String, ByVal sStackTrace As String)
        Try
            With m_XmlLogWriter
                .WriteStartElement("Error")
                .WriteAttributeString("Time", DateAndTime.Now.ToString("HH:mm:ss:ffff"))
                ' Function comes before Message and StackTrace. The stack trace text is stored as
                ' passed, and XmlTextWriter escapes any markup characters it contains.
                .WriteElementString("Function", sFunctionName)
                .WriteElementString("Message", sMessage)
                .WriteElementString("StackTrace", sStackTrace)
                .WriteEndElement()
            End With
        Catch ex As System.Exception
        End Try
    End Sub

    ''' <summary>
    ''' Writes the Debug type of Log data.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub WriteDebugMessage(ByVal sMessage As String, ByVal sFunctionName As String)
        Try
            With m_XmlLogWriter
                ' Debug entries carry the calling function name but no stack trace; whether to
                ' call this method is left to the caller.
                .WriteStartElement("Debug")
                .WriteAttributeString("Time", DateAndTime.Now.ToString("HH:mm:ss:ffff"))
                .WriteElementString("Function", sFunctionName)
                .WriteElementString("Message", sMessage)
                .WriteEndElement()
            End With
        Catch ex As System.Exception
        End Try
    End Sub

End Class
