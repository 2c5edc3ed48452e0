Option Explicit On
Imports System.Globalization

Namespace Global.lib_3libbase

    ''' <summary>Conversions that never throw, string helpers and small process services.</summary>
    Public Class clsBaseCOM
        ''' <summary>True when the program runs unattended: message boxes are answered by default.</summary>
        Public Shared Property bgCOMrunningAsWindowsService As Boolean = False
        ''' <summary>Time format for sTIMEformatSpecific: hours, minutes and seconds, 24-hour.</summary>
        Public Shared ReadOnly Property sgFORMAT_TIME_HHMMSS As String = "HH:MM:SS"

        ''' <summary>
        ''' Nothing and DBNull both become "", and any other value goes through CStr.
        ''' </summary>
        Private Shared Function sText(ByVal v As Object) As String
            If v Is Nothing OrElse TypeOf v Is DBNull Then Return ""
            Return CStr(v)
        End Function

        ''' <summary>Any value as a Double: numbers, numeric text (also "&amp;H" hex), True/False; anything else 0.</summary>
        Private Shared Function dValue(ByVal v As Object) As Double
            ' Checked in order: Nothing/DBNull, Boolean, String, and then every other type through
            ' Convert.
            If v Is Nothing OrElse TypeOf v Is DBNull Then Return 0
            ' True becomes -1, the Visual Basic value for True.
            If TypeOf v Is Boolean Then Return If(CBool(v), -1, 0)
            If TypeOf v Is String Then
                Dim s As String = CStr(v).Trim()
                If s.Length = 0 Then Return 0
                Dim l As Integer
                ' Hex text such as "&HFF" goes to clsBaseINI.bParseLong, and only when the text
                ' starts with &H.
                If s.StartsWith("&H", StringComparison.OrdinalIgnoreCase) AndAlso clsBaseINI.bParseLong(s, l) Then Return l
                Dim d As Double
                ' The current culture is tried first and the invariant culture second. In a
                ' culture that uses a decimal comma, "1,5" reads as 1.5; under a culture that uses
                ' a decimal point and a comma for thousands, the thousands option reads it as 15.
                If Double.TryParse(s, NumberStyles.Float Or NumberStyles.AllowThousands, CultureInfo.CurrentCulture, d) Then Return d
                If Double.TryParse(s, NumberStyles.Float Or NumberStyles.AllowThousands, CultureInfo.InvariantCulture, d) Then Return d
                Return 0
            End If
            Try
                Return Convert.ToDouble(v, CultureInfo.InvariantCulture)
            Catch ex As Exception
                Return 0
            End Try
        End Function

        Private Shared Function dClamp(ByVal d As Double, ByVal dMin As Double, ByVal dMax As Double) As Double
            ' NaN gives 0, while infinities are pulled to the nearest bound.
            If Double.IsNaN(d) Then Return 0
            Return Math.Max(dMin, Math.Min(dMax, d))
        End Function

        Public Shared Function lCOMclng(ByVal v As Object) As Integer
            ' Rounds half to even (2.5 gives 2, 3.5 gives 4) and clamps before CInt, so 1E12 gives
            ' Integer.MaxValue instead of an overflow.
            Return CInt(dClamp(Math.Round(dValue(v), MidpointRounding.ToEven), Integer.MinValue, Integer.MaxValue))
        End Function

        Public Shared Function iCOMcint(ByVal v As Object) As Short
            ' The same rules within the Short range: 40000 gives 32767.
            Return CShort(dClamp(Math.Round(dValue(v), MidpointRounding.ToEven), Short.MinValue, Short.MaxValue))
        End Function

        Public Shared Function lCOMclngFromSng(ByVal f As Single) As Integer
            Return lCOMclng(CDbl(f))
        End Function

        Public Shared Function dCOMcdbl(ByVal v As Object) As Double
            Return dValue(v)
        End Function

        Public Shared Function cCOMccur(ByVal v As Object) As Decimal
            Dim d As Double = dValue(v)
            ' Here infinity gives 0, whereas lCOMclng clamps it to a bound.
            If Double.IsNaN(d) OrElse Double.IsInfinity(d) Then Return 0D
            Return CDec(dClamp(d, -922337203685477.0, 922337203685477.0))
        End Function

        ''' <summary>True/Yes/Y/On/T and non-zero numbers are True; everything else False.</summary>
        Public Shared Function bCOMcbool(ByVal v As Object) As Boolean
            If v Is Nothing OrElse TypeOf v Is DBNull Then Return False
            If TypeOf v Is Boolean Then Return CBool(v)
            Dim b As Boolean
            ' Text is tried first through bParseBoolean. Anything it does not recognise falls
            ' through to the numeric reading, so "2" is True and "abc" (read as 0) is False.
            If clsBaseINI.bParseBoolean(sText(v), b) Then Return b
            Return dValue(v) <> 0
        End Function

        Public Shared Function bCOMisNumeric(ByVal v As Object) As Boolean
            Return Information.IsNumeric(v)
        End Function

        Public Shared Function sCOMcstr(ByVal v As Object) As String
            Return sText(v)
        End Function

        Public Shared Function sCOMcstrFromLng(ByVal l As Integer) As String
            Return l.ToString(CultureInfo.InvariantCulture)
        End Function

        Public Shared Function sCOMcstrFromInt(ByVal i As Integer) As String
            Return i.ToString(CultureInfo.InvariantCulture)
        End Function

        Public Shared Function sCOMcstrFromDbl(ByVal d As Double) As String
            ' "R" formats a Double so the text reads back to the same value, and the invariant
            ' culture always writes a decimal point.
            Return d.ToString("R", CultureInfo.InvariantCulture)
        End Function

        Public Shared Function sCOMcstrFromBool(ByVal b As Boolean) As String
            ' Fixed English words, independent of the current culture.
            Return If(b, "True", "False")
        End Function

        ''' <summary>Replaces every occurrence of sFind in sTarget (case-sensitive). An empty sFind changes nothing.</summary>
        Public Shared Sub COMstringGSub(ByVal sFind As String, ByVal sReplace As String, ByRef sTarget As String)
            ' String.Replace throws on an empty search string, so that case returns first. A null
            ' replacement deletes every match.
            If String.IsNullOrEmpty(sFind) OrElse String.IsNullOrEmpty(sTarget) Then Return
            sTarget = sTarget.Replace(sFind, If(sReplace, ""))
        End Sub

        ''' <summary>Lets queued window messages run, n times, with a short pause so wait loops do not spin.</summary>
        Public Shared Sub COMdoEvents(Optional ByVal n As Integer = 1)
            ' Runs at least once, even when n is 0 or negative.
            For i As Integer = 1 To Math.Max(1, n)
                System.Windows.Forms.Application.DoEvents()
                Threading.Thread.Sleep(1)
            Next
        End Sub

        Public Shared Sub COMsleep(ByVal lMs As Integer)
            ' Zero or negative waits do nothing.
            If lMs > 0 Then Threading.Thread.Sleep(lMs)
        End Sub

        ''' <summary>The running program's name without folder or extension.</summary>
        Public Shared ReadOnly Property sCOMappExeName() As String
            Get
                ' Takes the entry assembly's file first. When there is no entry assembly, or its
                ' Location is empty, it falls back to the process's main module, and any failure
                ' there gives "".
                Dim oAsm As Reflection.Assembly = Reflection.Assembly.GetEntryAssembly()
                Dim sPath As String = Nothing
                If oAsm IsNot Nothing Then sPath = oAsm.Location
                If String.IsNullOrEmpty(sPath) Then
                    Try
                        sPath = Process.GetCurrentProcess().MainModule.FileName
                    Catch ex As Exception
                        sPath = ""
                    End Try
                End If
                Return IO.Path.GetFileNameWithoutExtension(sPath)
            End Get
        End Property
    End Class

End Namespace
