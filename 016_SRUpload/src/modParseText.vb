' Text helpers for an upload tool: wrapping text into lines, preparing values for SQL and
' fixed-width fields, and converting between dates and compact digit strings. The functions share
' no state, and PadPartNum delegates to PadString. Option Strict Off matters, since several
' functions rely on implicit number-to-text conversion.
Option Strict Off
Option Explicit On

Module modParseText

    ''' <summary>
    ''' Each counted character advances iDiff. When iDiff reaches iInterval, the line is cut after
    ''' the nearest space at or before the scan position, keeping that space, or hard cut at
    ''' iInterval characters if there is none. For example, "ab cd ef" with interval 4 gives "ab ",
    ''' "cd ", "ef". Results start at index 1 with element 0 left Nothing, and empty input returns
    ''' Nothing.
    ''' </summary>
    Public Function LineWrap(ByVal sString As String, ByRef iInterval As Short) As String()
        Dim iDiff, iCount, iPosition, iStrLen As Integer
        Dim bFound As Boolean
        Dim sStringArray() As String = Nothing
        Dim i As Integer

        iStrLen = sString.Length
        iCount = 0

        Do Until iPosition > iStrLen
            bFound = True
            If iDiff = iInterval Then
                iDiff = 0
                For i = iPosition To 0 Step -1
                    If i = 0 Then
                        bFound = 0
                        Exit For
                    End If
                    If Mid(sString, i, 1) = " " Then Exit For
                Next i

                iCount = iCount + 1
                ReDim Preserve sStringArray(iCount)
                If bFound Then
                    sStringArray(iCount) = Left(sString, i)
                    sString = Right(sString, iStrLen - i)
                Else
                    sStringArray(iCount) = Left(sString, iInterval)
                    sString = Right(sString, iStrLen - iInterval)
                End If

                iStrLen = sString.Length
                iPosition = 0
            End If

            iDiff = iDiff + 1
            If iPosition > 0 Then
                ' A CRLF or lone LF ends the line without the break characters and resets the
                ' width count.
                If Mid(sString, iPosition, 2) = vbCrLf Then
                    iCount = iCount + 1
                    ReDim Preserve sStringArray(iCount)
                    sStringArray(iCount) = Left(sString, iPosition - 1)
                    sString = Right(sString, iStrLen - (iPosition + 1))
                    iStrLen = sString.Length
                    iDiff = 0
                    iPosition = 0
                ElseIf Mid(sString, iPosition, 1) = vbLf Then
                    iCount = iCount + 1
                    ReDim Preserve sStringArray(iCount)
                    sStringArray(iCount) = Left(sString, iPosition - 1)
                    sString = Right(sString, iStrLen - (iPosition))
                    iStrLen = sString.Length
                    iDiff = 0
                    iPosition = 0
                End If
            End If
            iPosition = iPosition + 1
        Loop

        ' Whatever text remains after the scan becomes the last line.
        If sString.Length Then
            iCount = iCount + 1
            ReDim Preserve sStringArray(iCount)
            sStringArray(iCount) = sString
        End If

        Return sStringArray

    End Function


    Public Function ParseSQL(ByRef strIn As String, ByVal bHandleSingleQuotes As Boolean) As String
        Dim sOutBuf As System.Text.StringBuilder

        sOutBuf = New System.Text.StringBuilder(strIn)

        ' Typographic quotes and backticks become apostrophes first, so they are doubled too when
        ' bHandleSingleQuotes is set.
        sOutBuf.Replace("`", "'")
        sOutBuf.Replace("’", "'")
        sOutBuf.Replace("’", "'")
        sOutBuf.Replace("‘", "'")

        If bHandleSingleQuotes = True Then
            sOutBuf.Replace("'", "''")
        End If

        ParseSQL = sOutBuf.ToString
    End Function
    Public Function PadString(ByRef strIn As String, ByRef lLen As Integer, ByRef strVal As String) As String
        Dim strRet As String
        strRet = strIn
        ' Whole copies of strVal are prepended, so a multi-character pad can overshoot: "7" padded
        ' to 4 with "00" gives "00007".
        Do While strRet.Length < lLen
            strRet = strVal & strRet
        Loop
        PadString = strRet
    End Function
    Public Function PadPartNum(ByRef strIn As String, ByRef lLen As Integer, ByRef strVal As String) As String
        Dim sLabel As String
        ' The prefix is read, case-insensitively, before spaces are removed. Because strIn is
        ' ByRef, the caller's variable also loses its spaces.
        sLabel = Microsoft.VisualBasic.Left(strIn.ToUpper, 2)
        strIn = Replace(strIn, " ", "")
        If sLabel = "PS" Or sLabel = "PI" Or sLabel = "RP" Or sLabel = "SP" Then
            PadPartNum = strIn
        Else
            PadPartNum = PadString(strIn, lLen, strVal)
        End If
    End Function
    Public Function IsAlphaNumeric(ByVal sSource As String) As Boolean
        Dim Flag As Boolean = True
        Dim Code As Integer
        For Each c As Char In sSource
            ' convert the character to its integer equivalent
            Code = AscW(c)
            ' Only ASCII digits and letters pass, and an empty string returns True.
            Flag = ((Code > 47) And (Code < 58)) Or ((Code > 64) And (Code < 91)) Or ((Code > 96) And (Code < 123))
            If Flag = False Then
                Return False
            End If
        Next c
        Return Flag
    End Function
    Public Function FormatDBSDate(ByRef sDate As String) As Date
        Dim sYR As Integer
        Dim sMo As Integer
        Dim sDY As Integer

        ' Any length but eight yields today's date. Non-digit or out-of-range parts throw.
        If sDate.Length <> 8 Then
            Return Now.Date
        End If
        'yyyyMMdd
        sYR = Convert.ToInt32(sDate.Substring(0, 4))
        sMo = Convert.ToInt32(sDate.Substring(4, 2))
        sDY = Convert.ToInt32(sDate.Substring(6, 2))
        FormatDBSDate = New Date(sYR, sMo, sDY)
    End Function
    Public Function FormatDBSDate(ByRef dt As Date) As String
        Dim sDay As String
        Dim sMonth As String
        Dim sYear As String
        sYear = dt.Year
        sMonth = dt.Month
        sDay = dt.Day
        ' Month and day get a leading zero, but the year is not padded.
        If sMonth.Length = 1 Then sMonth = "0" & sMonth
        If sDay.Length = 1 Then sDay = "0" & sDay
        FormatDBSDate = sYear & sMonth & sDay
    End Function
    Public Function FormatDBSTime(ByRef dt As Date) As String
        ' Midnight is written as 2400. The unpadded "H" gives "905" for 09:05 and "030" for 00:30.
        If dt.Hour = 0 And dt.Minute = 0 Then
            Return "2400"
        End If
        Return dt.ToString("Hmm")
    End Function
    Public Function FormatDBSNumTime(ByRef dt As Date) As String
        If dt.Hour = 0 And dt.Minute = 0 Then
            Return "24.00"
        End If
        Dim myFormat As New System.Globalization.CultureInfo("en-US", False)
        ' Because one operand is numeric, "+" adds: 09:15 gives 9 + 0.25, written "9.25", and
        ' 09:20 rounds to "9.33". The en-US culture gives the fraction a period that Val can read.
        Return Convert.ToString(dt.ToString("HH") + Math.Round(Val(Convert.ToString(Minute(dt) / 60, myFormat)), 2), myFormat)
    End Function
    '*** get common application data path
    Public Function GetCommonApplicationDataPath() As String
        Try
            ' The folder sits under the machine-wide application data folder and is created when
            ' missing. Errors go back to the caller.
            Dim sCommonApplicationDataPath As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
            sCommonApplicationDataPath = sCommonApplicationDataPath + "\Bellatec\SIMS DBS Upload Utility"
            If Not System.IO.Directory.Exists(sCommonApplicationDataPath) Then
                System.IO.Directory.CreateDirectory(sCommonApplicationDataPath)
            End If
            Return sCommonApplicationDataPath
        Catch ex As Exception
            Throw ex
        End Try
    End Function
End Module
