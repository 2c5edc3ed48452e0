Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports Xunit

' The output devices: receipt printer (on screen and to a file), the TCP receipt monitor, the slip printer,
' the customer display and the on-screen scale.
<Collection("UI")>
Public Class OutputDeviceTests
    ''' <summary>
    ''' Finds a control anywhere inside an open form, on the UI thread. The index (0) throws when
    ''' the control is missing.
    ''' </summary>
    Private Shared Function Box(ByVal form As String, ByVal name As String) As Control
        Return Ui.Run(Function() Ui.OpenForm(form).Controls.Find(name, True)(0))
    End Function

    Private Shared Function TextOf(ByVal c As Control) As String
        Return Ui.Run(Function() c.Text)
    End Function

    ' The bytes written so far to a file the control holds open.
    Private Shared Function FileText(ByVal file As String) As String
        ' FileShare.ReadWrite lets this read share the file while the printer still holds it open
        ' for writing. A narrower share mode would make the open fail.
        Using s As New FileStream(file, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
            Using r As New StreamReader(s)
                Return r.ReadToEnd()
            End Using
        End Using
    End Function

    Private Shared Function WaitForFile(ByVal port As String, ByVal text As String) As Boolean
        ' Polls until the port file exists and holds exactly the expected text, because LPT output
        ' reaches the file later, through a queue.
        Return Ui.WaitFor(Function() File.Exists(port) AndAlso FileText(port) = text)
    End Function

    ' The call and the look happen in one turn of the UI thread, before any timer of the control can run.
    Private Shared Function CallThenLook(ByVal f As RalmeVia.Example.HostForm, ByVal line As String, ByVal c As Control) As String
        ' Running the call and the read in a single Ui.Run lets the spool test see the box before
        ' any spool timer can flush it.
        Return Ui.Run(Function()
                          f.Execute(line)
                          Return c.Text
                      End Function)
    End Function

    Private Shared Function TempPort() As String
        ' The port number is the path's last character.
        Dim dir = Path.Combine(Path.GetTempPath(), "ralmevia-lpt-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Return Path.Combine(dir, "lpt1")
    End Function

    <Fact>
    Public Sub ReceiptPrinterOnScreenShowsWhatIsPrinted()
        ' The gate settings are character codes: 71,79 prints GO and 71,67 prints GC, which appear
        ' at the end of the expected text.
        Dim f = Host.Start("Devices:RecPtr|s.open.gate=71,79", "Devices:RecPtr|s.close.gate=71,67")
        Try
            Dim txt = Box("frmRecPtr", "txtOutput")
            Host.Call_(f, "W40Print Hello")
            Host.Call_(f, "W40PrintRaw raw")
            Host.Call_(f, "W40FastEject 2")
            Host.Call_(f, "W40OpenGate")
            Host.Call_(f, "W40CloseGate")
            ' Print adds CR LF, PrintRaw adds none, and FastEject 2 without a fast-eject setting
            ' adds two CR LF. That is why raw is followed by exactly two line ends before GOGC.
            Assert.Equal("Hello" & vbCrLf & "raw" & vbCrLf & vbCrLf & "GOGC", TextOf(txt))
            Dim clear = CType(Box("frmRecPtr", "cmdClear"), Button)
            Ui.Run(Sub() clear.PerformClick())
            Assert.Equal("", TextOf(txt))
            Assert.Empty(Host.Raised(f, "DoError"))
        Finally
            Host.Stop(f)
        End Try
    End Sub

    <Fact>
    Public Sub ReceiptPrinterOnLptWritesTheFileThroughTheQueue()
        Dim port = TempPort()
        Dim f = Host.Start("Devices:RecPtr|Interface=LPT", "Devices:RecPtr|z.lpt.port|s.lpt.port=" & port)
        Try
            ' Enabled itself creates the port file, before anything is printed.
            Assert.True(File.Exists(port), "the port file is not opened at Enabled")
            Host.Call_(f, "W40Print Hello")
            Host.Call_(f, "W40PrintRaw raw")
            ' The file ends with raw and no line end, matching what the on-screen printer shows
            ' for the same two calls.
            Assert.True(WaitForFile(port, "Hello" & vbCrLf & "raw"), FileText(port))
            Assert.Empty(Host.Raised(f, "DoError"))
        Finally
            Host.Stop(f)
        End Try
    End Sub

    <Fact>
    Public Sub StarLogoWiderThan127DotsGoesOutInBlocksOf127Columns()
        Dim port = TempPort()
        Dim f = Host.Start("Devices:RecPtr|Interface=LPT", "Devices:RecPtr|z.lpt.port|s.lpt.port=" & port, "Devices:RecPtr|s.control.language=StarSCP700",
                           "Devices:RecPtr|s.graphic.names=Logo", "Devices:RecPtr|Logo|Enabled=True")
        Try
            ' A white bitmap of 300 x 24 pixels, 24 bits a pixel: file header, 40-byte info header, rows of 900 bytes.
            Dim bmp As New List(Of Byte)(Text.Encoding.ASCII.GetBytes("BM"))
            ' The values fill the header in order: file size, the reserved word, pixel offset 54,
            ' info header size 40, width 300, height 24, then 1 plane and 24 bits a pixel packed
            ' into one 32-bit value. The 24 zero bytes finish the info header.
            For Each v In {54 + 900 * 24, 0, 54, 40, 300, 24, &H180001}
                bmp.AddRange(BitConverter.GetBytes(v))
            Next
            bmp.AddRange(New Byte(23) {})
            ' Each row is 300 pixels of 3 bytes, exactly 900 bytes. That is a multiple of four, so
            ' no row padding is needed.
            bmp.AddRange(Enumerable.Repeat(CByte(255), 900 * 24))
            Dim logos = Directory.CreateDirectory(Path.Combine(Path.GetDirectoryName(lib_3libbase.clsBaseINI.sINIsysFileName), "Logos"))
            File.WriteAllBytes(Path.Combine(logos.FullName, "Logo.bmp"), bmp.ToArray())
            Host.Call_(f, "W40Print 0TAG=LOGO,Logo")
            ' The wait ends once the file ends with ESC J followed by character 12, the last bytes
            ' of the logo output here.
            Assert.True(Ui.WaitFor(Function() File.Exists(port) AndAlso FileText(port).EndsWith(ChrW(27) & "J" & ChrW(12))), "no logo printed")
            ' Each ESC X n1 n2 block holds n1 + n2 * 256 columns.
            Dim printed = FileText(port)
            Dim blocks As New List(Of Integer)
            Dim at = printed.IndexOf(ChrW(27) & "X")
            While at >= 0
                ' The two bytes after ESC X give the column count, low byte first. The next search
                ' starts past those four bytes.
                blocks.Add(AscW(printed(at + 2)) + 256 * AscW(printed(at + 3)))
                at = printed.IndexOf(ChrW(27) & "X", at + 4)
            End While
            ' The 300 columns split as 127 + 127 + 46.
            Assert.Equal({127, 127, 46}, blocks)
        Finally
            Host.Stop(f)
        End Try
    End Sub

    <Fact>
    Public Sub OposReceiptWithALineWidthKeepsTheLineFeeds()
        Dim printed As New StringWriter()
        Dim listener As New TextWriterTraceListener(printed)
        ' The listener captures what the OPOS printer writes to the trace. It is removed in
        ' Finally so that later tests do not write into this StringWriter.
        Trace.Listeners.Add(listener)
        Dim f = Host.Start("Devices:RecPtr|Interface=OPOS", "Devices:RecPtr|z.opos|s.device.name=Printer", "Devices:RecPtr|z.opos|l.rec.line.chars=42")
        Try
            ' The \x0D\x0A escapes in the quoted argument become a real CR LF, so A and B print as
            ' two lines.
            Host.Call_(f, "W40Print ""A\x0D\x0AB""")
            listener.Flush()
            ' The stand-in printer writes each output to the trace; 42 characters a line centre 40 with one blank.
            Assert.Contains("OPOS printer station 2:  A" & vbCrLf & " B", printed.ToString())
        Finally
            Trace.Listeners.Remove(listener)
            Host.Stop(f)
        End Try
    End Sub

    <Fact>
    Public Sub ReceiptMonitorGetsEveryLineMasked()
        ' Port 0 lets the system pick a free loopback port, which is read back from LocalEndpoint
        ' and passed to the host.
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port = CType(listener.LocalEndpoint, IPEndPoint).Port
        Dim f = Host.Start("Preferences:TcpRecMon=True", "Preferences:TcpRecMonHost=127.0.0.1", "Preferences:TcpRecMonPort=" & port)
        Try
            ' Pending is already True after Start, so the monitor connects while the host enables,
            ' before anything is printed.
            Assert.True(listener.Pending(), "no connection on port " & port)
            Using client = listener.AcceptTcpClient()
                client.ReceiveTimeout = 5000
                Dim reader As New StreamReader(client.GetStream())
                ' In the 16-digit number after CARD #   : only the last four digits stay. Each
                ' received line ends in 40 blanks, and a line of 40 blanks comes between the two
                ' prints.
                Host.Call_(f, """W40Print"" ""CARD #   :1234567890123456""")
                Host.Call_(f, "W40Print """ & Space(20) & "EXPR:1225 AUTH""")
                Assert.Equal("CARD #   :XXXXXXXXXXXX3456" & Space(40), reader.ReadLine())
                Assert.Equal(Space(40), reader.ReadLine())
                ' An expiry that starts after 20 blanks becomes XXXX, while AUTH stays as printed.
                Assert.Equal(Space(20) & "EXPR:XXXX AUTH" & Space(40), reader.ReadLine())
            End Using
        Finally
            Host.Stop(f)
            listener.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub SlipPrinterWritesItsOwnPort()
        Dim slip = TempPort()
        ' The slip printer has its own LPT port and short name, and nothing it prints reaches the
        ' receipt printer's on-screen box.
        Dim f = Host.Start("Devices:SlipPtr|ShortName=VSLP0001", "Devices:SlipPtr|Interface=LPT", "Devices:SlipPtr|z.lpt.port|s.lpt.port=" & slip)
        Try
            Host.Call_(f, "W80Print Check")
            Host.Call_(f, "W80PrintRaw raw")
            Assert.True(WaitForFile(slip, "Check" & vbCrLf & "raw"), FileText(slip))
            Assert.Equal("", TextOf(Box("frmRecPtr", "txtOutput")))
            Assert.Equal("ok", Host.Call_(f, "W80port 2"))
            Assert.Equal("= 2", Host.Call_(f, "W80port"))
            Assert.Empty(Host.Raised(f, "DoError"))
            ' Ports 0 and 3 are each refused with a DoError whose first argument is W80port, and
            ' the port stays at 2.
            Host.Call_(f, "W80port 0")
            Host.Call_(f, "W80port 3")
            Assert.Equal("= 2", Host.Call_(f, "W80port"))
            Assert.Equal(2, Host.Raised(f, "DoError").Count)
            Assert.Equal("W80port", Host.Raised(f, "DoError")(0)(0))
        Finally
            Host.Stop(f)
        End Try
    End Sub

    <Fact>
    Public Sub CustomerDisplayShowsTwentyCharactersALine()
        Dim f = Host.Start()
        Try
            Host.Call_(f, "WriteCustomerDisplay ABCDEFGHIJKLMNOPQRSTUVWXYZ0123456789")
            Assert.Equal("ABCDEFGHIJKLMNOPQRST     ", TextOf(Box("frmCustDisp", "lblLine_001")))
            Assert.Equal("UVWXYZ0123456789      ", TextOf(Box("frmCustDisp", "lblLine_002")))
            ' WriteCustomerDisplay2 replaces both lines, and the second line becomes only blanks.
            Host.Call_(f, "WriteCustomerDisplay2 TOTAL 9.99")
            Assert.Equal("TOTAL     ", TextOf(Box("frmCustDisp", "lblLine_001")))
            Assert.Equal("      ", TextOf(Box("frmCustDisp", "lblLine_002")))
            Host.Call_(f, "WriteCustomerDisplay3 ""THANK YOU"" 0 True")
            Assert.Equal("THANK YOU     ", TextOf(Box("frmCustDisp", "lblLine_001")))
            ' CddClearReceipt returns Nothing and leaves the display lines as they were.
            Assert.Equal("= Nothing", Host.Call_(f, "CddClearReceipt"))
            Assert.Equal("THANK YOU     ", TextOf(Box("frmCustDisp", "lblLine_001")))
            Assert.Empty(Host.Raised(f, "DoError"))
        Finally
            Host.Stop(f)
        End Try
    End Sub

    <Fact>
    Public Sub ScaleOnScreenSendsTheTypedWeight()
        Dim f = Host.Start()
        Try
            Dim ok = CType(Box("frmScale", "cmdOK"), Button)
            Assert.False(Ui.Run(Function() ok.Enabled))
            Assert.Equal("ok", Host.Call_(f, "bScaleArmed True"))
            Assert.True(Ui.Run(Function() ok.Enabled))
            ' The typed weight 553 is padded to six digits and followed by the gross/net and unit
            ' letters, giving 000553GK. The unit, the gross/net letter and the in-motion flag are
            ' also passed separately.
            Dim weight = Box("frmScale", "txtWeight"), grossNet = Box("frmScale", "txtGrossNet"), uom = Box("frmScale", "txtUOM")
            Dim inMotion As Object = Box("frmScale", "optInMotion")
            Ui.Run(Sub()
                       weight.Text = "553"
                       grossNet.Text = "G"
                       uom.Text = "K"
                       inMotion.Value = True
                       ok.PerformClick()
                   End Sub)
            Dim got = Host.Raised(f, "ScaleReceived2")
            Assert.Equal(1, got.Count)
            Assert.Equal(New Object() {"000553GK", "K", "G", True}, got(0))
            Host.Call_(f, "bScaleArmed False")
            Assert.False(Ui.Run(Function() ok.Enabled))
            ' ReceiveScaleVirtual hands its text to ScaleReceived unchanged, even while the scale
            ' is disarmed.
            Host.Call_(f, "ReceiveScaleVirtual 1.25")
            Assert.Equal(New Object() {"1.25"}, Host.Raised(f, "ScaleReceived").Single())
            Assert.Equal("= Nothing", Host.Call_(f, "ScaleZero"))
            Assert.Empty(Host.Raised(f, "DoError"))
        Finally
            Host.Stop(f)
        End Try
    End Sub
    <Fact>
    Public Sub SpoolFlushesOnEndOfTearOnFiveHundredCharactersAndOnTheTimer()
        Dim f = Host.Start("Devices:RecPtr|b.spool=True")
        Try
            Dim txt = Box("frmRecPtr", "txtOutput")
            ' With spooling on, a printed line stays hidden until the line  EOT, with its leading
            ' blank, is printed, and that flushes both lines at once.
            Assert.Equal("", CallThenLook(f, "W40Print one", txt))
            Assert.Equal("one" & vbCrLf & " EOT" & vbCrLf, CallThenLook(f, "W40Print "" EOT""", txt))
            Ui.Run(Sub() txt.Text = "")
            ' 499 characters stay in the spool, and the 500th flushes all 500 at once.
            Assert.Equal("", CallThenLook(f, "W40PrintRaw " & New String("x"c, 499), txt))
            Assert.Equal(New String("x"c, 500), CallThenLook(f, "W40PrintRaw x", txt))
            Ui.Run(Sub() txt.Text = "")
            Assert.Equal("", CallThenLook(f, "W40Print two", txt))
            ' A line left in the spool is flushed by the timer within two seconds.
            Assert.True(Ui.WaitFor(Function() txt.Text = "two" & vbCrLf, 2000), TextOf(txt))
        Finally
            Host.Stop(f)
        End Try
    End Sub

    <Fact>
    Public Sub FastEjectOutOfRangeIsReportedAndEjectsOneLine()
        ' With a fast-eject setting of 27,100, the eject goes out as ESC d followed by the line
        ' count as a character.
        Dim f = Host.Start("Devices:RecPtr|s.fast.eject=27,100")
        Try
            Dim txt = Box("frmRecPtr", "txtOutput")
            Host.Call_(f, "W40FastEject 126")
            ' A count of 126 lines is accepted without error.
            Assert.Equal(ChrW(27) & "d" & ChrW(126), TextOf(txt))
            Assert.Empty(Host.Raised(f, "DoError"))
            Ui.Run(Sub() txt.Text = "")
            ' Counts of 127 and 0 are each reported with DoError number 1001 and a message naming
            ' the value. Each still ejects one line.
            Host.Call_(f, "W40FastEject 127")
            Host.Call_(f, "W40FastEject 0")
            Assert.Equal(ChrW(27) & "d" & ChrW(1) & ChrW(27) & "d" & ChrW(1), TextOf(txt))
            Dim errs = Host.Raised(f, "DoError")
            Assert.Equal(2, errs.Count)
            Assert.Equal(1001, CInt(errs(0)(1)))
            Assert.Equal("W40FastEject: lNumLines ( 127 ) is invalid.", errs(0)(2))
            Assert.Equal("W40FastEject: lNumLines ( 0 ) is invalid.", errs(1)(2))
        Finally
            Host.Stop(f)
        End Try
    End Sub

    <Fact>
    Public Sub ReceiptMonitorMasksOnlyCardLinesAndExpiryInItsColumns()
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port = CType(listener.LocalEndpoint, IPEndPoint).Port
        Dim f = Host.Start("Preferences:TcpRecMon=True", "Preferences:TcpRecMonHost=127.0.0.1", "Preferences:TcpRecMonPort=" & port)
        Try
            Using client = listener.AcceptTcpClient()
                client.ReceiveTimeout = 5000
                Dim reader As New StreamReader(client.GetStream())
                ' CARD # : with a single blank is not masked, although CARD #   : with three
                ' blanks was masked in the other monitor test.
                Dim lines = {"BK CARD#: 9876543210987654", "CARD # :1234567890123456", "EXPR:1225", Space(33) & "EXPR:1225", Space(34) & "EXPR:1225"}
                ' The five lines go out in one PrintRaw joined by CR LF, and they reach the
                ' monitor as five separate lines.
                Host.Call_(f, "W40PrintRaw """ & String.Join(vbCrLf, lines) & """")
                Assert.Equal("BK CARD#: XXXXXXXXXXXX7654", reader.ReadLine().TrimEnd())
                Assert.Equal(lines(1), reader.ReadLine().TrimEnd())
                Assert.Equal(lines(2), reader.ReadLine().TrimEnd())
                ' EXPR: is masked after 33 blanks, but not at the start of the line and not after
                ' 34 blanks.
                Assert.Equal(Space(33) & "EXPR:XXXX", reader.ReadLine().TrimEnd())
                Assert.Equal(lines(4), reader.ReadLine().TrimEnd())
                ' The printer itself gets the card number unmasked.
                Assert.StartsWith("BK CARD#: 9876543210987654", TextOf(Box("frmRecPtr", "txtOutput")))
            End Using
        Finally
            Host.Stop(f)
            listener.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub ReceiptMonitorThatIsNotListeningLeavesThePrinterWorking()
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port = CType(listener.LocalEndpoint, IPEndPoint).Port
        ' Stopping the listener leaves a port where nothing listens, so the monitor's connection
        ' cannot succeed.
        listener.Stop()
        Dim f = Host.Start("Preferences:TcpRecMon=True", "Preferences:TcpRecMonHost=127.0.0.1", "Preferences:TcpRecMonPort=" & port)
        Try
            Assert.Equal("= True", Host.Call_(f, "Enabled"))
            Host.Call_(f, "W40Print Hello")
            ' The failed monitor raises no DoError and opens no frmError, and printing still
            ' reaches the screen.
            Assert.Equal("Hello" & vbCrLf, TextOf(Box("frmRecPtr", "txtOutput")))
            Assert.Empty(Host.Raised(f, "DoError"))
            Assert.Null(Ui.OpenForm("frmError"))
        Finally
            Host.Stop(f)
        End Try
    End Sub

    <Fact>
    Public Sub FullScreenCustomerDisplayStaysClosedWithoutAMonitorLicence()
        ' A full-screen display without a monitor licence keeps both display windows closed, even
        ' after the text, sign-on and clear calls.
        Dim f = Host.Start("Devices:CustDisp|b.full.screen=True")
        Try
            Host.Call_(f, "WriteCustomerDisplay HELLO")
            Host.Call_(f, "SetPosSignonSatus True")
            Host.Call_(f, "CddClearReceipt")
            Assert.Null(Ui.OpenForm("frmCustDisp"))
            Assert.False(Ui.Run(Function() Application.OpenForms.Cast(Of Form)().Any(Function(w) w.Name = "frmCDD" AndAlso w.Visible)))
            Assert.Equal("= False", Host.Call_(f, "bMonitorLicensed"))
            Assert.Empty(Host.Raised(f, "DoError"))
        Finally
            Host.Stop(f)
        End Try
    End Sub
End Class
