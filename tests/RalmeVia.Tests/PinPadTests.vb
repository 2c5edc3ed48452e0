Imports System.IO
Imports RalmeVia.Example
Imports Xunit

' The pin pad jobs with the on-screen pad (DebitPad Interface=MultipleMonitor, frmVirtPP). What the control sends to
' the pad is read back from its PAC log (Preference PacLogging), one "Setting Output" line per block sent.
Public Class PinPadTests
    ''' <summary>
    ''' ASCII 28, the field separator inside pad blocks; the tests concatenate it into expected
    ''' blocks and into the blocks they feed in.
    ''' </summary>
    Private Shared ReadOnly FS As String = ChrW(28)

    Private Shared Function Start(ByVal ParamArray settings As String()) As HostForm
        ' PacLogging=True goes first so that every test has a PAC log for Sent to read; the test's
        ' own settings follow it in the array.
        Return Host.Start({"Preferences:PacLogging=True"}.Concat(settings).ToArray())
    End Function

    Private Shared ReadOnly Property ConfigDir As String
        Get
            ' The folder of the INI file the control reads. When TestConfig.Use has run, this is
            ' the fresh temporary copy, so the PAC logs and the Data files written by the tests
            ' are searched for there.
            Return Path.GetDirectoryName(lib_3libbase.clsBaseINI.sINIsysFileName)
        End Get
    End Property

    ' The blocks sent to the pad so far, without STX, ETX and LRC.
    Private Shared Function Sent() As List(Of String)
        ' Every call rereads all logs from their start, so the result grows over a test and is
        ' never cleared; blocks come in file order, then line order.
        Dim blocks As New List(Of String)
        Const mark As String = "p_PinPadCommOutput: Setting Output = "
        For Each log In Directory.GetFiles(ConfigDir, "PAC*.log", SearchOption.AllDirectories)
            ' FileShare.ReadWrite lets the file be read while the control still holds it open for
            ' writing. Code page 28591 (Latin-1) maps each byte to the char of the same code, so
            ' control characters such as FS survive as written.
            Using r As New StreamReader(New FileStream(log, FileMode.Open, FileAccess.Read, FileShare.ReadWrite), Text.Encoding.GetEncoding(28591))
                ' Splitting on CRLF first, then LF, handles either line ending.
                For Each line In r.ReadToEnd().Split({vbCrLf, vbLf}, StringSplitOptions.None)
                    Dim at = line.IndexOf(mark)
                    If at < 0 Then Continue For
                    Dim block = line.Substring(at + mark.Length)
                    ' Drops the leading STX and everything from the last ETX on, which removes the
                    ' LRC after it. For STX "07." ETX LRC, ETX is at 4, so Substring(1, 3) gives
                    ' "07.". A block with STX but no ETX is kept whole.
                    If block.StartsWith(ChrW(2)) AndAlso block.LastIndexOf(ChrW(3)) > 0 Then block = block.Substring(1, block.LastIndexOf(ChrW(3)) - 1)
                    blocks.Add(block)
                Next
            End Using
        Next
        Return blocks
    End Function

    Private Shared Sub AssertSent(ByVal block As String)
        ' Contains on the list needs an exact block, not a substring. The failure message lists
        ' every block sent, separated by " | ".
        Assert.True(Ui.WaitFor(Function() Sent().Contains(block)), block & " not among " & String.Join(" | ", Sent()))
    End Sub

    ' The pad's control of that name; on the UI thread.
    Private Shared Function OnPad(ByVal name As String) As Control
        ' Throws when no form named frmVirtPP is open (First) or when no control has that name
        ' (index 0 of an empty array); Find searches nested controls as well.
        Return Application.OpenForms.Cast(Of Form)().First(Function(x) x.Name = "frmVirtPP").Controls.Find(name, True)(0)
    End Function

    ' On the UI thread: how many events of that name arrived, and whether a form of that type is open.
    Private Shared Function Count(ByVal f As HostForm, ByVal name As String) As Integer
        ' Matches on the first element of each recorded event.
        Return f.Events.Where(Function(e) CStr(e(0)) = name).Count()
    End Function

    Private Shared Function IsOpen(ByVal type As String) As Boolean
        ' Matches the runtime type name, whereas OnPad matches the form's Name property.
        Return Application.OpenForms.Cast(Of Form)().Any(Function(x) x.GetType().Name = type)
    End Function

    Private Shared Function PadText(ByVal name As String) As String
        ' Wrapped in Ui.Run so that it can be called from the test thread.
        Return Ui.Run(Function() OnPad(name).Text)
    End Function

    ' Arms the pad and waits until the card prompts (70.), which the pad's online reply queues last, have been sent:
    ' while a queued message is still waiting, the pad's ACK of it would move a download the test starts on by a block.
    Private Shared Sub Arm(ByVal f As HostForm)
        ' A block starting "60.114" shows that the session has reached its init strings.
        Assert.True(Ui.WaitFor(Function() f.Catapult.bPinPadEnabled AndAlso Sent().Any(Function(s) s.StartsWith("60.114"))), "the session did not start")
        ' The 70. blocks are counted before arming, because blocks from earlier in the session
        ' would already satisfy a plain Any check.
        Dim prompts = Sent().Where(Function(s) s.StartsWith("70.")).Count()
        ' Host.Call_ answers "ok" for this property set.
        Assert.Equal("ok", Host.Call_(f, "bPinPadArmed True"))
        Assert.True(Ui.WaitFor(Function() OnPad("lblStatus").Text = "Online"), "the pad did not go online")
        Assert.True(Ui.WaitFor(Function() Sent().Where(Function(s) s.StartsWith("70.")).Count() > prompts), "the card prompts were not sent")
    End Sub

    Private Shared Sub FromPad(ByVal f As HostForm, ByVal block As String)
        ' Runs on the UI thread as if the block had come in from the pad, without its STX, ETX and
        ' LRC.
        Ui.Run(Sub() f.Catapult.DataFromPinpad(block))
    End Sub

    ' Picks a card and a transaction type on the pad and presses Authorization.
    Private Shared Sub Authorize(ByVal card As Integer, ByVal type As String)
        Ui.Run(Sub()
                   CType(OnPad("lstCard"), ListBox).SelectedIndex = card
                   Dim types = CType(OnPad("lstTransType"), ListBox)
                   ' IndexOf gives -1 for an unknown type, which clears the selection and can
                   ' leave Authorization disabled.
                   types.SelectedIndex = types.Items.IndexOf(type)
                   Dim auth = CType(OnPad("cmdAuth"), Button)
                   ' The Assert runs on the UI thread; Control.Invoke rethrows its failure on the
                   ' test thread.
                   Assert.True(auth.Enabled, "Authorization is disabled for card " & card)
                   auth.PerformClick()
               End Sub)
    End Sub

    <Fact>
    Public Sub SessionOpensOfflineWithTheCardsAndGoesOnlineWhenArmed()
        Dim f = Start()
        Try
            Assert.True(Ui.OpenForm("frmVirtPP") IsNot Nothing, "frmVirtPP is not open")
            ' The three cards appear in this order in the shipped configuration.
            Assert.Equal({"VISA Credit", "MasterCard Debit", "Gift Card"}, Ui.Run(Function() CType(OnPad("lstCard"), ListBox).Items.Cast(Of String)().ToArray()))
            Assert.Equal(6, Ui.Run(Function() CType(OnPad("lstTransType"), ListBox).Items.Count))
            ' "07." goes out when the session starts, before arming, while the pad still shows
            ' Offline.
            AssertSent("07.")
            Assert.Equal("Offline", PadText("lblStatus"))
            Arm(f)
            ' With the shipped program level, no PinPadDownRev is raised; the test that sets
            ' s.program.level=0002 checks the opposite.
            Assert.Empty(Host.Raised(f, "PinPadDownRev"))
            Host.Call_(f, "PinPadRequestStatus")
            ' A status request sends two blocks, and both must appear.
            AssertSent("11.") : AssertSent("29.10000712")
            Host.Call_(f, "bPinPadArmed False")
            Assert.True(Ui.WaitFor(Function() OnPad("lblStatus").Text = "Offline"))
            Assert.Empty(Host.Raised(f, "DoError"))
        Finally
            Host.Stop(f)
        End Try
    End Sub

    <Fact>
    Public Sub AmountCardAndAuthorizationRunTheRequestChainForEveryCard()
        Dim f = Start()
        Try
            Arm(f)
            ' Amounts are in cents: 1000 shows as "10.00".
            Host.Call_(f, "PinPadAmountDue 1000")
            Assert.True(Ui.WaitFor(Function() OnPad("lblTotal1").Text = "10.00"))
            Assert.Equal({"9.00", "8.00"}, {PadText("lblTotal2"), PadText("lblTotal3")})
            ' The doubled quotes inside the VB literal pass an empty quoted third argument.
            Host.Call_(f, "PinPadAmountDue2 2500 300 """"")
            Assert.True(Ui.WaitFor(Function() OnPad("lblTotal1").Text = "25.00"))
            Assert.Equal({"3.00", "0.00"}, {PadText("lblTotal2"), PadText("lblTotal3")})

            Authorize(0, "Credit")
            Assert.True(Ui.WaitFor(Function() Count(f, "PinPadAuthorizationRequest") = 1), "no authorization request")
            Dim request = Host.Raised(f, "PinPadAuthorizationRequest")(0)
            ' The request's first element carries the card code "02" for VISA Credit and the track
            ' data, ended by FS.
            Assert.Contains("02" & "00000000100001@4111111111111111=30121010000000000000" & FS, CStr(request(0)))
            ' The amount due from PinPadAmountDue2, 2500, stands between two separators.
            Assert.Contains(FS & "2500" & FS, CStr(request(0)))
            Assert.Equal("%B4111111111111111^TEST/CARD^30121010000000000000?%", request(1))
            Assert.Equal("= ""TEST/CARD""", Host.Call_(f, "sPinPadGetAccountName"))

            ' Builds "000" plus 25 zeros, 28 characters, then the message and FS; the pad is
            ' expected to show only the message.
            Host.Call_(f, "PinPadAuthResp """ & "000" & New String("0"c, 25) & "APPROVED 123456" & FS & """")
            Assert.True(Ui.WaitFor(Function() OnPad("lblMessage").Text = "APPROVED 123456"), "the reply is not on the pad")

            ' Index 2 is Gift Card, the last card in the list.
            Authorize(2, "Gift")
            Assert.True(Ui.WaitFor(Function() Count(f, "PinPadAuthorizationRequest") = 2), "no request for the last card")
            request = Host.Raised(f, "PinPadAuthorizationRequest")(1)
            Assert.Contains("07" & "00000000100001@6035710000000001=30120000000000000" & FS, CStr(request(0)))
            ' "%?%" is what the second element holds for the gift card.
            Assert.Equal("%?%", request(1))
        Finally
            Host.Stop(f)
        End Try
    End Sub

    <Fact>
    Public Sub PromptsAndInputFieldsReachThePadAndTheAnswerComesBack()
        ' Turns on the consumer display option that the PinPadWriteCustDisp calls use.
        Dim f = Start("Devices:DebitPad|b.consumer.display=True")
        ' Written after Start but before the first PinPadInputField call. Field 1 is numeric, with
        ' mask *, Min 1, Max 5 and the prompt "Enter ZIP".
        File.WriteAllLines(Path.Combine(ConfigDir, "Data", "PinpadFields.csv"), {"Field,Type,Mask,Min,Max,Format,Prompt,PromptId,FormatId", "1,N,*,1,5,,Enter ZIP,0,0"})
        Try
            Arm(f)
            Host.Call_(f, "PinPadWriteCustDisp HELLO")
            ' In Like, "?" accepts any single character after "28.".
            Assert.True(Ui.WaitFor(Function() Sent().Any(Function(s) s Like "28.?0000104HELLO")), "the text is not on the pad")
            Host.Call_(f, "PinPadWriteCustDisp2 TOTAL 12.50")
            ' The expected block has 14 spaces before "TOTAL 12.50".
            Assert.True(Ui.WaitFor(Function() Sent().Any(Function(s) s Like "28.?0000104" & Space(14) & "TOTAL 12.50")), "the two lines are not on the pad")

            Host.Call_(f, "PinPadInputField 1")
            ' Traced from the CSV row: mask "*", Min 1 and Max 5 as "01" and "05", then the
            ' prompt, two separators and "input.icg".
            AssertSent("21.*0105Enter ZIP" & FS & FS & "input.icg")
            Host.Call_(f, "PinPadInputFieldCancel 1")
            ' A cancelled field sends "15.6".
            AssertSent("15.6")
            Host.Call_(f, "PinPadInputField 1")
            ' The pad's answer: the character after "21." becomes the event's first argument, 0,
            ' and the rest, "12345", the entered text.
            FromPad(f, "21.012345")
            Assert.True(Ui.WaitFor(Function() Count(f, "PinPadInputFieldEvent") = 1), "no input field event")
            Assert.Equal({CObj(0), "12345"}, Host.Raised(f, "PinPadInputFieldEvent")(0))
        Finally
            Host.Stop(f)
        End Try
    End Sub

    <Fact>
    Public Sub SignatureCaptureRequestsTheBlocksAndRaisesTheSignature()
        ' A signature device routed through the debit pad interface.
        Dim f = Start("Devices:Signature1|ShortName=VSIG0001", "Devices:Signature1|Interface=DebitPad")
        Try
            Arm(f)
            Host.Call_(f, "PinPadCaptureSignature 12.50")
            ' The capture request starts with 20. and carries the amount in its text.
            Assert.True(Ui.WaitFor(Function() Sent().Any(Function(s) s.StartsWith("20.") AndAlso s.Contains("Total amount:  12.50"))), "no capture request")
            ' Each pad reply here must be answered by the next control block before the next reply
            ' is fed in.
            FromPad(f, "20.")
            AssertSent("29.10000712")
            FromPad(f, "29.200007121")
            AssertSent("29.10000700")
            ' A start byte (base 0,0), one point (x 9, y 9) and the end of the stroke; y is flipped against the largest y.
            FromPad(f, "29.20000700" & "`!!)p")
            Assert.True(Ui.WaitFor(Function() Count(f, "PinPadSignatureData") = 1), "no signature")
            Assert.Equal(Chr(9) & Chr(0) & Chr(0) & Chr(0) & New String(Chr(255), 4), Host.Raised(f, "PinPadSignatureData")(0)(0))
            ' This pad block ends the capture with a second, empty PinPadSignatureData event.
            FromPad(f, "29.30000700")
            Assert.True(Ui.WaitFor(Function() Count(f, "PinPadSignatureData") = 2))
            Assert.Equal("", Host.Raised(f, "PinPadSignatureData")(1)(0))
        Finally
            Host.Stop(f)
        End Try
    End Sub

    <Fact>
    Public Sub DownloadFilesShowsTheProgressAndEndsOnThePadsAcknowledgements()
        ' Sets the pad's file system level used by the download.
        Dim f = Start("Devices:DebitPad|l.file.system.level=4")
        Dim data = Path.Combine(ConfigDir, "Data", "FORM01.K3Z")
        ' A ten-byte file holding bytes 0 to 9, placed in the Data folder.
        File.WriteAllBytes(data, Enumerable.Range(0, 10).Select(Function(i) CByte(i)).ToArray())
        Try
            Arm(f)
            ' Passes the source path and the name the file gets on the pad.
            Ui.Run(Sub() f.Catapult.PinPadDownloadFiles({data}, {"FORM01.K3Z"}))
            Assert.True(Ui.WaitFor(Function() IsOpen("frmPinPadDownload")), "no download window")
            Assert.True(Ui.WaitFor(Function() Sent().Any(Function(s) s.StartsWith("62.0FORM01.K3Z" & FS))), "no file block")
            Assert.Equal("Downloading file.", Ui.Run(Function() Application.OpenForms.Cast(Of Form)().First(Function(x) x.GetType().Name = "frmPinPadDownload").Controls.Find("lblTitle", True)(0).Text))
            ' The pad's acknowledgement of the file block ends the download: one event (True, "")
            ' and the window closes.
            FromPad(f, "62.0")
            Assert.True(Ui.WaitFor(Function() Count(f, "PinPadDownloadEvent") = 1), "no download event")
            Assert.Equal({CObj(True), ""}, Host.Raised(f, "PinPadDownloadEvent")(0))
            Assert.True(Ui.WaitFor(Function() Not IsOpen("frmPinPadDownload")), "the window stays open")
        Finally
            Host.Stop(f)
        End Try
    End Sub

    <Fact>
    Public Sub HandheldWithoutAPortEndsInTheReportedError()
        ' COM87 is a port expected not to open, so bHandheldOpen reports an error.
        Dim f = Start("Devices:Handheld|ShortName=VHHT0001", "Devices:Handheld|Interface=COM", "Devices:Handheld|s.handheld.type=IST",
                      "Devices:Handheld|z.com.port|s.com.port=COM87", "Devices:Handheld|z.com.port|s.baud=9600", "Devices:Handheld|z.com.port|s.parity=None",
                      "Devices:Handheld|z.com.port|s.data.bits=8", "Devices:Handheld|z.com.port|s.stop.bits=1", "Devices:Handheld|z.com.port|s.handshake=None",
                      "Devices:Handheld|z.com.port|b.DTRenable=False")
        Try
            Dim opened As Boolean? = Nothing
            ' Post rather than Run: bHandheldOpen shows the modal frmError and would not return
            ' before the dialog is closed, so its result arrives later through the nullable.
            Ui.Post(Sub() opened = f.Catapult.bHandheldOpen(0))
            Assert.True(Ui.WaitFor(Function() IsOpen("frmError")), "no error reported")
            Dim details = Ui.Run(Function() Application.OpenForms.Cast(Of Form)().First(Function(x) x.GetType().Name = "frmError").Controls.Find("lblTechnicalDetails", True)(0).Text)
            Assert.Contains("Routine = retCatapult20.p_bOpenCommPort", details)
            Assert.Contains("Error = 8002", details)
            ' Ends the modal dialog (its Continue button is disabled under Mono, see the report).
            Ui.Run(Sub() Application.OpenForms.Cast(Of Form)().First(Function(x) x.GetType().Name = "frmError").DialogResult = DialogResult.Cancel)
            ' The call returns only once the dialog set above has closed.
            Assert.True(Ui.WaitFor(Function() opened.HasValue), "bHandheldOpen did not return")
            Assert.False(opened.Value)
            Assert.False(Ui.Run(Function() f.Catapult.bHandheldClose()))
        Finally
            Host.Stop(f)
        End Try
    End Sub
    ' The rules the jobs rest on.

    <Fact>
    Public Sub APadBehindTheConfiguredLevelRaisesDownRevAndInboundDataIsFramed()
        ' A configured program level of 0002 against the pad's reported 0001 raises PinPadDownRev.
        Dim f = Start("Devices:DebitPad|s.program.level=0002")
        Try
            Assert.True(Ui.WaitFor(Function() Count(f, "PinPadDownRev") = 1), "no PinPadDownRev")
            ' The event carries the configured level, the three values reported back and False.
            Assert.Equal({CObj("0002"), "0001", "0001", "0001", False}, Host.Raised(f, "PinPadDownRev")(0))
            ' Left without a download, the session goes on to the init strings.
            Assert.True(Ui.WaitFor(Function() Sent().Any(Function(s) s.StartsWith("60.114"))), "no init strings")
            ' The pad's reset key, framed with STX, ETX and LRC on the way in.
            FromPad(f, "10.")
            ' A reset event proves that DataFromPinpad accepted the block.
            Assert.True(Ui.WaitFor(Function() Count(f, "PinPadResetEvent") = 1), "the framed message was not accepted")
        Finally
            Host.Stop(f)
        End Try
    End Sub

    <Fact>
    Public Sub PadRequestedDownloadsNameTheFileKindTheySend()
        ' Names the files that the pad's own download requests send from the Drivers folder.
        Dim f = Start("Devices:DebitPad|s.program.file=prog.dat", "Devices:DebitPad|s.parameter.file=parm.dat")
        Dim drivers = Path.Combine(ConfigDir, "Drivers")
        Directory.CreateDirectory(drivers)
        ' Two program lines give "1 of 2" below, and three parameter lines give "1 of 3".
        File.WriteAllLines(Path.Combine(drivers, "prog.dat"), {"P1", "P2"})
        File.WriteAllLines(Path.Combine(drivers, "parm.dat"), {"61.A", "61.B", "61.C"})
        ' The download window as the pad's request leaves it: {title, progress message}, or Nothing when closed.
        Dim request = Function(block As String) Ui.Run(Function()
                                                           f.Catapult.DataFromPinpad(block)
                                                           Dim w = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(x) x.GetType().Name = "frmPinPadDownload")
                                                           ' Nothing when the request left no download window
                                                           ' open.
                                                           If w Is Nothing Then Return Nothing
                                                           Return {w.Controls.Find("lblTitle", True)(0).Text, w.Controls.Find("lblProgressMsg", True)(0).Text}
                                                       End Function)
        Try
            Arm(f)
            ' A "02." request opens the program download window at block 1 of 2.
            Assert.Equal({"Updating PinPad programs", "Downloading program block 1 of 2"}, request("02."))
            ' After the second "02." the window is closed.
            Assert.Null(request("02."))

            Assert.Equal({"Updating PinPad displays and logos", "Downloading parameter block 1 of 3"}, request("59.000000001"))
            ' A repeated "59." request moves the parameter download on by one block: 1 of 3, then
            ' 2 of 3.
            Assert.Equal({"Updating PinPad displays and logos", "Downloading parameter block 2 of 3"}, request("59.000000001"))
        Finally
            Host.Stop(f)
        End Try
    End Sub

    <Fact>
    Public Sub EmvValuesAreParsedFromThePadsMessageAndCleared()
        ' EMV capture and EMV handling must both be on for the tags to be kept.
        Dim f = Start("Devices:DebitPad|b.cap.emv=True", "Devices:DebitPad|b.emv.enabled=True")
        Try
            ' Each tag is T name, length, then a one-letter marker before the value.
            ' "T9F02:06:a000000001000" yields "000000001000", and the colon in "12:34" stays part
            ' of the value.
            FromPad(f, "33.03.0000" & FS & "T9F02:06:a000000001000" & FS & "T84:07:hA0000000031010" & FS & "TFF20:02:a12:34")
            Assert.Equal("= ""000000001000""", Host.Call_(f, "sEmvGetValue T9F02"))
            Assert.Equal("= ""A0000000031010""", Host.Call_(f, "sEmvGetValue T84"))
            Assert.Equal("= ""12:34""", Host.Call_(f, "sEmvGetValue TFF20"))
            ' An absent tag returns an empty string, not an error.
            Assert.Equal("= """"", Host.Call_(f, "sEmvGetValue T5A"))
            ' EmvClear drops every stored value.
            Host.Call_(f, "EmvClear")
            Assert.Equal("= """"", Host.Call_(f, "sEmvGetValue T9F02"))
        Finally
            Host.Stop(f)
        End Try
    End Sub

    <Fact>
    Public Sub ArchivedSignatureConvertsToAnRle8Bitmap()
        Dim f = Start()
        Try
            Dim rle As String = Nothing
            ' An empty archive string still yields a complete bitmap in the ByRef argument.
            Ui.Run(Sub() f.Catapult.CvtArchiveSigToQs1Rle("", rle))
            ' One byte per character, as the bitmap is handed back in a string.
            Dim b = rle.Select(Function(c) CByte(AscW(c))).ToArray()
            Assert.Equal("BM", rle.Substring(0, 2))
            Assert.Equal(rle.Length, BitConverter.ToInt32(b, 2))
            ' Pixel data starts after the 14-byte file header, the 40-byte info header and the
            ' 256-entry, 4-byte palette: 1078.
            Assert.Equal(14 + 40 + 4 * 256, BitConverter.ToInt32(b, 10))
            ' Width and height at header offsets 18 and 22: 512 by 120.
            Assert.Equal({512, 120}, {BitConverter.ToInt32(b, 18), BitConverter.ToInt32(b, 22)})
            ' 8 bits per pixel at offset 28; compression 1 at offset 30 is BMP's RLE8.
            Assert.Equal({CShort(8), CShort(1)}, {BitConverter.ToInt16(b, 28), CShort(BitConverter.ToInt32(b, 30))})
            ' The image size at offset 34 is the total length less the 1078 header bytes.
            Assert.Equal(rle.Length - (14 + 40 + 4 * 256), BitConverter.ToInt32(b, 34))
            ' Each of the 120 rows ends with 0,0 and the image with 0,1.
            Assert.Equal({CByte(0), CByte(0), CByte(0), CByte(1)}, b.Skip(b.Length - 4).ToArray())
        Finally
            Host.Stop(f)
        End Try
    End Sub
End Class
