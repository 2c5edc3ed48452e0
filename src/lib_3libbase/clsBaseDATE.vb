Option Explicit On
Imports System.Globalization
Imports System.Text

Namespace Global.lib_3libbase

    ''' <summary>
    ''' Dates as whole-day serial numbers (days since 30 Dec 1899, the OLE date base; 0 = no date), so
    ''' day arithmetic is plain subtraction and addition.
    ''' </summary>
    Public Class clsBaseDATE
        ''' <summary>
        ''' Serial 1 is 31 Dec 1899, one day after the base date. Any time of day is always zero.
        ''' </summary>
        Friend Shared Function dtFromSerial(ByVal q As Integer) As DateTime
            Return DateTime.FromOADate(q)
        End Function

        Friend Shared Function qToSerial(ByVal dt As DateTime) As Integer
            ' Takes the date alone, so a time of 18:00 still gives that day's whole serial, never
            ' the next day's.
            Return CInt(Math.Floor(dt.Date.ToOADate()))
        End Function

        Public Shared Function qDATEnow() As Integer
            Return qToSerial(DateTime.Now)
        End Function

        Public Shared Function bDATEisDate(ByVal q As Integer) As Boolean
            ' A serial must be positive and below the fixed upper bound. The part and format
            ' methods return 0 or "" for anything else.
            Return q > 0 AndAlso q < 2958466
        End Function

        Public Shared Function lDATEdiffDays(ByVal qFrom As Integer, ByVal qTo As Integer) As Integer
            ' Plain subtraction, so the result is negative when qTo is earlier than qFrom.
            Return qTo - qFrom
        End Function

        Public Shared Function qDATEaddDays(ByVal q As Integer, ByVal lDays As Integer) As Integer
            ' The result is not checked; callers can test it with bDATEisDate.
            Return q + lDays
        End Function

        Public Shared Function lDATEpartDay(ByVal q As Integer) As Integer
            If Not bDATEisDate(q) Then Return 0
            Return dtFromSerial(q).Day
        End Function

        Public Shared Function lDATEpartMonth(ByVal q As Integer) As Integer
            If Not bDATEisDate(q) Then Return 0
            Return dtFromSerial(q).Month
        End Function

        Public Shared Function lDATEpartYear(ByVal q As Integer) As Integer
            If Not bDATEisDate(q) Then Return 0
            Return dtFromSerial(q).Year
        End Function

        Private Shared Function qMake(ByVal lYear As Integer, ByVal lMonth As Integer, ByVal lDay As Integer) As Integer
            ' Two-digit years use a window: 0-49 become 2000-2049 and 50-99 become 1950-1999, so
            ' 24 becomes 2024 and 75 becomes 1975.
            If lYear < 100 Then lYear += If(lYear < 50, 2000, 1900)
            ' After the window is applied, years 100-1899 are rejected.
            If lYear < 1900 OrElse lYear > 9999 OrElse lMonth < 1 OrElse lMonth > 12 Then Return 0
            ' The day is checked against the real month length, so 29 Feb 2023 gives 0 instead of
            ' making the DateTime constructor throw.
            If lDay < 1 OrElse lDay > DateTime.DaysInMonth(lYear, lMonth) Then Return 0
            Return qToSerial(New DateTime(lYear, lMonth, lDay))
        End Function

        ''' <summary>Reads a date in any usual form: YYYYMMDD, MMDDYY, MMDDYYYY, YYYY-MM-DD, MM/DD/YY(YY). 0 when it is not a date.</summary>
        Public Shared Function qDATEparseUnknown(ByVal sDate As String) As Integer
            Dim s As String = If(sDate, "").Trim()
            If s.Length = 0 Then Return 0
            Dim asParts As String() = s.Split(New Char() {"/"c, "-"c, "."c, " "c}, StringSplitOptions.RemoveEmptyEntries)
            Dim l(2) As Integer
            If asParts.Length = 3 Then
                For i As Integer = 0 To 2
                    If Not Integer.TryParse(asParts(i), l(i)) Then Return 0
                Next
                ' A four-character first part means year-month-day; otherwise the parts are month,
                ' day, year. "2024-03-15" and "3/15/24" both give 15 Mar 2024.
                If asParts(0).Length = 4 Then Return qMake(l(0), l(1), l(2))
                Return qMake(l(2), l(0), l(1))
            End If
            ' Without separators the text must be one token made only of digits.
            If asParts.Length <> 1 OrElse Not IsAllDigits(s) Then Return 0
            Select Case s.Length
                Case 6
                    ' MMDDYY: "031524" gives month 3, day 15 and year 24, which becomes 2024.
                    Return qMake(CInt(s.Substring(4, 2)), CInt(s.Substring(0, 2)), CInt(s.Substring(2, 2)))
                Case 8
                    ' Eight digits are tried as YYYYMMDD first. "20240315" succeeds; "03152024"
                    ' reads year 315, which qMake rejects, so the MMDDYYYY reading below is used.
                    Dim q As Integer = qMake(CInt(s.Substring(0, 4)), CInt(s.Substring(4, 2)), CInt(s.Substring(6, 2)))
                    ' The year test stops a leading value such as 0012 from being windowed into
                    ' 2012 by qMake.
                    If q <> 0 AndAlso CInt(s.Substring(0, 4)) >= 1900 Then Return q
                    Return qMake(CInt(s.Substring(4, 4)), CInt(s.Substring(0, 2)), CInt(s.Substring(2, 2)))
            End Select
            Return 0
        End Function

        ''' <summary>The short form typed at the register: MMDDYY or MM/DD/YY (also with a four-digit year).</summary>
        Public Shared Function qDATEparseEagle(ByVal sDate As String) As Integer
            Dim s As String = If(sDate, "").Trim()
            ' Four digits are MMYY: "0326" gives 31 Mar 2026. The year is always 2000 plus YY.
            If s.Length = 4 AndAlso IsAllDigits(s) Then
                ' MMYY, as printed on cards: the last day of the month
                Dim lYear As Integer = 2000 + CInt(s.Substring(2, 2))
                Dim lMonth As Integer = CInt(s.Substring(0, 2))
                If lMonth < 1 OrElse lMonth > 12 Then Return 0
                Return qMake(lYear, lMonth, DateTime.DaysInMonth(lYear, lMonth))
            End If
            ' Eight digits are read only as MMDDYYYY here, so "20240315" gives month 20 and
            ' returns 0.
            If s.Length = 8 AndAlso IsAllDigits(s) Then Return qMake(CInt(s.Substring(4, 4)), CInt(s.Substring(0, 2)), CInt(s.Substring(2, 2)))
            Return qDATEparseUnknown(s)
        End Function

        Private Shared Function IsAllDigits(ByVal s As String) As Boolean
            For Each c As Char In s
                If Not Char.IsDigit(c) Then Return False
            Next
            ' An empty string does not count as all digits.
            Return s.Length > 0
        End Function

        ''' <summary>
        ''' Formats with case-blind tokens: YYYY, YY, MM (month; minutes right after HH), DD, D (day without
        ''' leading zero), HH, NN, SS, AMPM (HH then counts 1-12). Other characters are copied.
        ''' </summary>
        Friend Shared Function sFormat(ByVal dt As DateTime, ByVal bHasDate As Boolean, ByVal sFmt As String) As String
            ' Tokens are matched on an upper-cased copy, but other characters are copied from sFmt
            ' at the same index, so they keep their case.
            Dim sUp As String = If(sFmt, "").ToUpperInvariant()
            ' "AMPM" anywhere in the format switches every HH to 12-hour.
            Dim b12 As Boolean = sUp.Contains("AMPM")
            Dim sb As New StringBuilder
            ' The first MM after an HH gives minutes, whatever lies between them. "MM/DD/YYYY
            ' HH:MM" works because the date's MM comes before any HH.
            Dim bAfterHour As Boolean = False
            Dim i As Integer = 0
            While i < sUp.Length
                Dim sRest As String = sUp.Substring(i)
                ' Check order matters: YYYY before YY, DD before D, and AMPM before MM so that its
                ' M is not read as a month.
                If sRest.StartsWith("YYYY") Then
                    ' Date tokens write nothing when bHasDate is False, so a time-only value gives
                    ' no date digits.
                    sb.Append(If(bHasDate, dt.Year.ToString("0000"), "")) : i += 4
                ElseIf sRest.StartsWith("YY") Then
                    sb.Append(If(bHasDate, (dt.Year Mod 100).ToString("00"), "")) : i += 2
                ElseIf sRest.StartsWith("AMPM") Then
                    sb.Append(If(dt.Hour < 12, "AM", "PM")) : i += 4
                ElseIf sRest.StartsWith("HH") Then
                    Dim lHour As Integer = dt.Hour
                    ' Hour 0 shows as 12 and hour 13 as 01.
                    If b12 Then lHour = If(lHour Mod 12 = 0, 12, lHour Mod 12)
                    sb.Append(lHour.ToString("00")) : i += 2 : bAfterHour = True
                ElseIf sRest.StartsWith("NN") OrElse (sRest.StartsWith("MM") AndAlso bAfterHour) Then
                    sb.Append(dt.Minute.ToString("00")) : i += 2 : bAfterHour = False
                ElseIf sRest.StartsWith("MM") Then
                    sb.Append(If(bHasDate, dt.Month.ToString("00"), "")) : i += 2
                ElseIf sRest.StartsWith("SS") Then
                    sb.Append(dt.Second.ToString("00")) : i += 2
                ElseIf sRest.StartsWith("DD") Then
                    sb.Append(If(bHasDate, dt.Day.ToString("00"), "")) : i += 2
                ElseIf sRest.StartsWith("D") Then
                    ' A single D writes the day without a leading zero: 5, not 05.
                    sb.Append(If(bHasDate, dt.Day.ToString(), "")) : i += 1
                Else
                    sb.Append(sFmt(i)) : i += 1
                End If
            End While
            Return sb.ToString()
        End Function

        Public Shared Function sDATEformatSpecific(ByVal q As Integer, ByVal sFmt As String) As String
            If Not bDATEisDate(q) Then Return ""
            Return sFormat(dtFromSerial(q), True, sFmt)
        End Function

        ''' <summary>MM/DD/YYYY (bLong: the month written out, e.g. "March 15, 2024").</summary>
        Public Shared Function sDATEformatDisplay(ByVal q As Integer, Optional ByVal bLong As Boolean = False) As String
            If Not bDATEisDate(q) Then Return ""
            If bLong Then Return dtFromSerial(q).ToString("MMMM d, yyyy", CultureInfo.InvariantCulture)
            Return sDATEformatSpecific(q, "MM/DD/YYYY")
        End Function

        ''' <summary>Storage form YYYYMMDD, read back by qDATEparseUnknown.</summary>
        Public Shared Function sDATEformatInternal(ByVal q As Integer) As String
            If Not bDATEisDate(q) Then Return ""
            Return sDATEformatSpecific(q, "YYYYMMDD")
        End Function
    End Class

    ''' <summary>Times of day as seconds since midnight.</summary>
    Public Class clsTIME
        Public Shared Function fTIMEsecSinceMidnight() As Single
            ' A Single near 86400 resolves to about 1/128 of a second.
            Return CSng(DateTime.Now.TimeOfDay.TotalSeconds)
        End Function

        Public Shared Function lTIMEnow() As Integer
            Return CInt(Math.Floor(DateTime.Now.TimeOfDay.TotalSeconds))
        End Function

        Private Shared Function dtOf(ByVal lTime As Integer) As DateTime
            ' Wraps any value into 0-86399: -60 gives 86340 (23:59:00) and 90000 gives 3600. The
            ' date part is not shown because the formatters pass bHasDate False.
            Return DateTime.Today.AddSeconds(((lTime Mod 86400) + 86400) Mod 86400)
        End Function

        Public Shared Function sTIMEformatSpecific(ByVal lTime As Integer, ByVal sFmt As String) As String
            Return clsBaseDATE.sFormat(dtOf(lTime), False, sFmt)
        End Function

        ''' <summary>hh:mm:ss AM/PM.</summary>
        Public Shared Function sTIMEformatDisplay(ByVal lTime As Integer) As String
            Return sTIMEformatSpecific(lTime, "HH:MM:SS AMPM")
        End Function

        ''' <summary>Reads "H:MM[:SS] [AM|PM]" or "HHMM[SS]"; 0 when not a time.</summary>
        Public Shared Function lTIMEparseDisplay(ByVal sTime As String) As Integer
            Dim s As String = If(sTime, "").Trim().ToUpperInvariant()
            ' A trailing AM or PM is noted and removed, so "3:05 PM" is read as "3:05".
            Dim bPm As Boolean = s.EndsWith("PM"), bAm As Boolean = s.EndsWith("AM")
            If bPm OrElse bAm Then s = s.Substring(0, s.Length - 2).Trim()
            Dim asParts As String()
            If s.Contains(":") Then
                asParts = s.Split(":"c)
            ElseIf s.Length = 4 OrElse s.Length = 6 Then
                ' Without colons only fixed widths are read: "0930" or "093015".
                asParts = If(s.Length = 4, New String() {s.Substring(0, 2), s.Substring(2, 2)}, New String() {s.Substring(0, 2), s.Substring(2, 2), s.Substring(4, 2)})
            Else
                Return 0
            End If
            Dim l(2) As Integer
            ' At most three parts are read. Missing parts stay 0, so "7:30" has 0 seconds.
            For i As Integer = 0 To Math.Min(2, asParts.Length - 1)
                If Not Integer.TryParse(asParts(i), l(i)) Then Return 0
            Next
            ' 12 PM stays 12 and 1 PM becomes 13; 12 AM becomes 0.
            If bPm AndAlso l(0) < 12 Then l(0) += 12
            If bAm AndAlso l(0) = 12 Then l(0) = 0
            If l(0) > 23 OrElse l(1) > 59 OrElse l(2) > 59 Then Return 0
            ' Example: "3:05:09 PM" gives 15*3600 + 5*60 + 9 = 54309.
            Return l(0) * 3600 + l(1) * 60 + l(2)
        End Function
    End Class

    ''' <summary>Date and time together (RalmeVia.DATE_TIME: day serial and seconds since midnight).</summary>
    Public Class clsBaseDATETIME
        Private Shared Function tOf(ByVal dt As DateTime) As RalmeVia.DATE_TIME
            Dim t As New RalmeVia.DATE_TIME
            t.qDate = clsBaseDATE.qToSerial(dt)
            ' Fractions of a second are dropped.
            t.lTime = CInt(Math.Floor(dt.TimeOfDay.TotalSeconds))
            Return t
        End Function

        Private Shared Function dtOf(ByVal t As RalmeVia.DATE_TIME) As DateTime
            ' A serial of 0 gives the base date, 30 Dec 1899, plus the time.
            Return clsBaseDATE.dtFromSerial(t.qDate).AddSeconds(t.lTime)
        End Function

        Public Shared Function tDATETIMEnow() As RalmeVia.DATE_TIME
            Return tOf(DateTime.Now)
        End Function

        ''' <summary>Last write time of a file; an empty DATE_TIME when the file is missing.</summary>
        Public Shared Function tDATETIMEfileDateTime(ByVal sFile As String, Optional ByVal bX As Boolean = False) As RalmeVia.DATE_TIME
            If Not clsBaseFILE.bCOMfileExists(sFile) Then Return New RalmeVia.DATE_TIME
            ' The path goes through sLocalPath before the file time is read.
            Return tOf(IO.File.GetLastWriteTime(clsBaseINI.sLocalPath(sFile)))
        End Function

        Public Shared Function lDATETIMEdiffSeconds(ByVal tFrom As RalmeVia.DATE_TIME, ByVal tTo As RalmeVia.DATE_TIME) As Integer
            ' Whole days count as 86400 seconds. Example: from 86000 s on day q to 400 s on day
            ' q+1 gives 86400 + (400 - 86000) = 800.
            Return (tTo.qDate - tFrom.qDate) * 86400 + (tTo.lTime - tFrom.lTime)
        End Function

        Public Shared Function sDATETIMEformatSpecific(ByVal t As RalmeVia.DATE_TIME, ByVal sFmt As String) As String
            ' Date tokens are left blank when qDate is not a date, so a time-only value still
            ' shows its time.
            Return clsBaseDATE.sFormat(dtOf(t), clsBaseDATE.bDATEisDate(t.qDate), sFmt)
        End Function

        Public Shared Function sDATETIMEformatDisplay(ByVal t As RalmeVia.DATE_TIME) As String
            Return sDATETIMEformatSpecific(t, "MM/DD/YYYY HH:MM:SS AMPM")
        End Function
    End Class

End Namespace
