Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports RalmeVia.Example
Imports Xunit

' Cash drawer, sounds, device information and error reporting, through the example host.
<Collection("UI")>
Public Class DrawerSoundStatusTests
    ''' <summary>
    ''' Code page 28591 (ISO-8859-1) maps each byte 0–255 to the character with the same code, so a
    ''' binary drawer sequence such as 27,112,0,25,250 decodes into characters that compare one for
    ''' one with ChrW values.
    ''' </summary>
    Private Shared ReadOnly Latin1 As Text.Encoding = Text.Encoding.GetEncoding(28591)

    ''' <summary>
    ''' The control tree is searched recursively (the True argument) and the first match is taken;
    ''' First throws when nothing matches, which fails the test. The result is returned as Object so
    ''' callers can read members such as Caption or call PerformClick late bound.
    ''' </summary>
    Private Shared Function Find(ByVal formName As String, ByVal name As String) As Object
        Dim form = Ui.OpenForm(formName)
        Return Ui.Run(Function() CObj(form.Controls.Find(name, True).First()))
    End Function

    ''' <summary>
    ''' Each raised event becomes one string: its arguments, each formatted by HostForm.Describe,
    ''' joined with "|". Tests can then match a whole event, or its leading fields with StartsWith.
    ''' </summary>
    Private Shared Function Texts(ByVal f As HostForm, ByVal eventName As String) As List(Of String)
        Return Host.Raised(f, eventName).Select(Function(a) String.Join("|", a.Select(AddressOf HostForm.Describe))).ToList()
    End Function

    ' A host started with Ui.Post, for configurations whose Enabled opens a modal frmError.
    Private Shared Function PostStart(ByVal ParamArray settings As String()) As Func(Of HostForm)
        ' The settings are installed before the form is posted, so the host built on the UI thread
        ' starts from them.
        TestConfig.Use(settings)
        Dim f As HostForm = Nothing
        ' Post returns at once, whereas a Run would not return while a modal frmError opened by
        ' Enabled is blocking Show; f stays Nothing until the posted code has run.
        Ui.Post(Sub()
                    f = New HostForm()
                    f.Show()
                End Sub)
        ' A function rather than the form is returned because f is assigned later, on the UI
        ' thread.
        Return Function() f
    End Function

    ' Continues a dialog still open, then stops the host that PostStart started.
    Private Shared Sub StopPosted(ByVal f As Func(Of HostForm))
        ' A dialog left open would keep the posted Show from finishing, so Continue is clicked
        ' first; WaitFor then makes sure f has been set before Host.Stop receives it.
        If Ui.OpenForm("frmError") IsNot Nothing Then Ui.Run(Sub() CObj(Ui.OpenForm("frmError").Controls.Find("cmdContinue", True).First()).PerformClick())
        Ui.WaitFor(Function() f() IsNot Nothing)
        Host.Stop(f())
    End Sub

    ' Everything frmError shows, as "name=text" lines.
    Private Shared Function ErrorText(ByVal er As Form) As String
        ' Only visible controls are listed, so a hidden Exit button leaves no "cmdExit" line.
        ' Lines are joined with vbLf, while lblDetails itself may contain vbCr.
        Return Ui.Run(Function() String.Join(vbLf, er.Controls.Cast(Of Control)().Where(Function(c) c.Visible).Select(Function(c) c.Name & "=" & c.Text)))
    End Function

    <Fact>
    Public Sub OpenCashDrawerShowsOpenOnScreenUntilCloseIsClicked()
        Dim f = Host.Start()
        Try
            Dim status = Find("frmVirtual", "lblCashDrawerstatus")
            Dim close = Find("frmVirtual", "cmdCashDrawer")
            Assert.Equal("CLOSED", Ui.Run(Function() CStr(status.Caption)))
            ' Call_ answers with the returned value written as "= value", e.g. "= False" or "=
            ' ""VCSH0001""".
            Assert.Equal("= False", Host.Call_(f, "bCashDrawerOpen 1"))

            Host.Call_(f, "OpenCashDrawer 1")
            Assert.Equal("OPEN", Ui.Run(Function() CStr(status.Caption)))
            Assert.True(Ui.Run(Function() CBool(close.Enabled)))
            Assert.Equal("= True", Host.Call_(f, "bCashDrawerOpen 1"))
            ' With no drawer number, the query answers True while drawer 1 is open, whereas drawer
            ' 2 is still reported shut.
            Assert.Equal("= True", Host.Call_(f, "bCashDrawerOpen"))
            Assert.Equal("= False", Host.Call_(f, "bCashDrawerOpen 2"))

            ' The drawer is reported closed again only after the on-screen close button is
            ' clicked; the button is then disabled, and no error has been raised along the way.
            Ui.Run(Sub() close.PerformClick())
            Assert.Equal("CLOSED", Ui.Run(Function() CStr(status.Caption)))
            Assert.False(Ui.Run(Function() CBool(close.Enabled)))
            Assert.Equal("= False", Host.Call_(f, "bCashDrawerOpen 1"))
            Assert.Empty(Host.Raised(f, "DoError"))
        Finally
            Host.Stop(f)
        End Try
    End Sub

    <Fact>
    Public Sub OnlyDrawersOneAndTwoAreValidAndADisabledDrawerStaysShut()
        Dim f = Host.Start()
        Try
            ' Drawer 3 is out of range. Each of the three calls raises one DoError, in call order,
            ' and the first fields are the source "3ret20" and lgErrInvalidParm.
            Assert.Equal("= False", Host.Call_(f, "bCashDrawerEnabled 3"))
            Host.Call_(f, "OpenCashDrawer 3")
            Assert.Equal("= False", Host.Call_(f, "bCashDrawerOpen 3"))
            Dim errors = Texts(f, "DoError")
            Assert.Equal(3, errors.Count)
            Assert.Contains("bCashDrawerEnabled: lDrawerNumber ( 3 ) is invalid.", errors(0))
            Assert.StartsWith("""3ret20""|lgErrInvalidParm|", errors(0))
            Assert.Contains("OpenCashDrawer: lDrawerNumber ( 3 ) is invalid.", errors(1))
            Assert.Contains("bCashDrawerOpen: lDrawerNumber ( 3 ) is invalid.", errors(2))

            ' Drawer 2 is not configured; drawer 1 switched off by the host does not open.
            Assert.Equal("= False", Host.Call_(f, "bCashDrawerEnabled 2"))
            ' Opening an unconfigured or disabled drawer raises no error: the count checked at the
            ' end is still the 3 from the drawer-3 calls.
            Host.Call_(f, "OpenCashDrawer 2")
            Host.Call_(f, "bCashDrawerEnabled 1 False")
            Host.Call_(f, "OpenCashDrawer 1")
            Dim status = Find("frmVirtual", "lblCashDrawerstatus")
            Assert.Equal("CLOSED", Ui.Run(Function() CStr(status.Caption)))
            ' Enabling drawer 1 again does not carry out the earlier open request.
            Host.Call_(f, "bCashDrawerEnabled 1 True")
            Assert.Equal("= False", Host.Call_(f, "bCashDrawerOpen 1"))
            Assert.Equal(3, Host.Raised(f, "DoError").Count)
        Finally
            Host.Stop(f)
        End Try
    End Sub

    <Fact>
    Public Sub TcpDrawerGetsItsBuzzerSettingAtEnableAndItsOpenSequenceOnOpen()
        ' Port 0 lets the system choose a free port, which is read back from LocalEndpoint.
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port = CType(listener.LocalEndpoint, IPEndPoint).Port
        ' Each connection from the drawer: everything it sent until it closed.
        Dim sessions As New Concurrent.BlockingCollection(Of String)
        ' The server takes one connection at a time and records everything it received once the
        ' drawer closed it. The loop ends at the first exception, which AcceptTcpClient throws
        ' after listener.Stop runs in the Finally block.
        Dim server As New Threading.Thread(
            Sub()
                Try
                    Do
                        Using client = listener.AcceptTcpClient(), data As New MemoryStream()
                            client.ReceiveTimeout = 3000
                            client.GetStream().CopyTo(data)
                            sessions.Add(Latin1.GetString(data.ToArray()))
                        End Using
                    Loop
                Catch ex As Exception
                    ' The listener was stopped.
                End Try
            End Sub) With {.IsBackground = True}
        ' As a background thread it cannot keep the test process alive.
        server.Start()
        Dim f As HostForm = Nothing
        Dim session As String = Nothing
        Try
            Dim watch = Stopwatch.StartNew()
            ' Byte settings are decimal codes, one character each, as the assertions show:
            ' buzz.enable 66,49 arrives as "B1", and in the open sequence 112 arrives as "p".
            f = Host.Start("Devices:CashDrawer1|Interface=TCPIP", "Devices:CashDrawer1|z.tcpip|s.ip.address=127.0.0.1",
                           "Devices:CashDrawer1|z.tcpip|s.port=" & port, "Devices:CashDrawer1|z.tcpip|l.connect.delay=3000",
                           "Devices:CashDrawer1|s.buzz.enable=66,49", "Devices:CashDrawer1|s.buzz.kill=66,48",
                           "Devices:CashDrawer1|b.buzz.enabled=True", "Devices:CashDrawer1|s.open.sequence=27,112,0,25,250")
            ' Each send ends at the drawer's OnSend, not at the 5 second timeout.
            Assert.True(watch.ElapsedMilliseconds < 4000, "Enabled took " & watch.ElapsedMilliseconds & " ms")
            ' Because buzz.enabled is True, the drawer receives the enable setting rather than
            ' buzz.kill, and it receives it while Enabled runs.
            Assert.True(sessions.TryTake(session, 3000), "the drawer was not told its buzzer setting")
            Assert.Equal("B1", session)
            Assert.Equal("= True", Host.Call_(f, "bCashDrawerEnabled 1"))

            watch.Restart()
            Host.Call_(f, "OpenCashDrawer 1")
            Assert.True(watch.ElapsedMilliseconds < 4000, "OpenCashDrawer took " & watch.ElapsedMilliseconds & " ms")
            Assert.True(sessions.TryTake(session, 3000), "the drawer was not opened")
            Assert.Equal(ChrW(27) & "p" & ChrW(0) & ChrW(25) & ChrW(250), session)
            Assert.Empty(Host.Raised(f, "DoError"))
            Assert.Null(Ui.OpenForm("frmError"))
        Finally
            ' The host is stopped first and the listener after it, so the blocked accept fails and
            ' the server thread ends; Join waits at most 3 seconds.
            If f IsNot Nothing Then Host.Stop(f)
            listener.Stop()
            server.Join(3000)
        End Try
    End Sub

    <Fact>
    Public Sub WavSoundLeavesBonkAndBeepToTheHostAndBeepSoundsItself()
        ' With the WAV interface, Bonk and BeepIt are passed on as DoSound events named DeviceBonk
        ' and DeviceBeep, in call order.
        Dim f = Host.Start("Devices:Sound|ShortName=VSND0001", "Devices:Sound|Interface=WAV")
        Try
            Host.Call_(f, "Bonk")
            Host.Call_(f, "BeepIt")
            Assert.Equal({"""DeviceBonk""", """DeviceBeep"""}, Texts(f, "DoSound"))
        Finally
            Host.Stop(f)
        End Try

        f = Host.Start("Devices:Sound|ShortName=VSND0001", "Devices:Sound|Interface=Beep")
        Try
            ' With the Beep interface, both calls return Nothing and raise neither a DoSound nor
            ' an error.
            Assert.Equal("= Nothing", Host.Call_(f, "Bonk"))
            Assert.Equal("= Nothing", Host.Call_(f, "BeepIt"))
            Threading.Thread.Sleep(300) ' the queued bonk beeps are sent by the queue timer
            Assert.Empty(Host.Raised(f, "DoSound"))
            Assert.Empty(Host.Raised(f, "DoError"))
            Assert.Null(Ui.OpenForm("frmError"))
        Finally
            Host.Stop(f)
        End Try
    End Sub

    <Fact>
    Public Sub DeviceNamesStatusMessagesAndHidCountsComeFromTheConfiguration()
        ' Only the long name is overridden; the short name VCSH0001 comes from the configuration
        ' itself.
        Dim f = Host.Start("Devices:CashDrawer1|LongName=Front cash drawer")
        Try
            Assert.Equal("= True", Host.Call_(f, "bDevicesExist"))
            Assert.Equal("= ""VCSH0001""", Host.Call_(f, "sShortName 1"))
            Assert.Equal("= ""Front cash drawer""", Host.Call_(f, "sLongName 1"))
            Assert.Equal("= """"", Host.Call_(f, "sShortName 2"))
            Assert.Equal("= """"", Host.Call_(f, "sLongName 2"))
            ' The second argument selects the device number within device type 8: number 1 is
            ' VBAR0001, while number 2 or no number gives "".
            Assert.Equal("= ""VBAR0001""", Host.Call_(f, "sShortName 8 1"))
            Assert.Equal("= """"", Host.Call_(f, "sShortName 8 2"))
            Assert.Equal("= """"", Host.Call_(f, "sShortName 8"))
            Assert.Equal("= 0", Host.Call_(f, "lHidDeviceCnt CashDrawer1"))
            Assert.Equal("= 0", Host.Call_(f, "lHidDeviceCnt RecPtr"))

            Host.Call_(f, "StatusMessage ""Drawer is open""")
            Assert.Equal({"""Drawer is open"""}, Texts(f, "DoStatusMessage"))

            ' Disabling the host makes bDevicesExist and each drawer report False, and it raises
            ' no DoError.
            Host.Call_(f, "Enabled False")
            Assert.Equal("= False", Host.Call_(f, "bDevicesExist"))
            Assert.Equal("= False", Host.Call_(f, "bCashDrawerEnabled 1"))
            Assert.Empty(Host.Raised(f, "DoError"))
        Finally
            Host.Stop(f)
        End Try
    End Sub

    <Fact>
    Public Sub AnInvalidPortIsReportedInAWarningThatContinueCloses()
        Dim f = PostStart("Devices:Barcode1|Interface=COM", "Devices:Barcode1|z.com.port|s.com.port=COM40",
                          "Devices:Barcode1|z.com.port|s.baud=9600", "Devices:Barcode1|z.com.port|s.parity=None",
                          "Devices:Barcode1|z.com.port|s.data.bits=8", "Devices:Barcode1|z.com.port|s.stop.bits=1")
        Try
            ' The warning is shown as a modal dialog while Enabled runs, which is why this host
            ' was started with PostStart.
            Assert.True(Ui.WaitFor(Function() Ui.OpenForm("frmError") IsNot Nothing), "no error dialog")
            Dim er = Ui.OpenForm("frmError")
            Dim text = ErrorText(er)
            Assert.Contains("lblNotice=A Program Error Occurred", text)
            Assert.Contains("lblDetails=The program reports the warning: " & vbCr & "Invalid Port Number", text)
            Assert.Contains("Routine = retCatapult20.p_bOpenCommPort", text)
            Assert.Contains("Error = 8002 /", text)
            Assert.Contains("cmdContinue=Continue", text)
            ' A warning offers only Continue; no visible Exit button is listed.
            Assert.DoesNotContain("cmdExit", text)

            Ui.Run(Sub() CObj(er.Controls.Find("cmdContinue", True).First()).PerformClick())
            Assert.True(Ui.WaitFor(Function() Ui.OpenForm("frmError") Is Nothing), "Continue did not close the dialog")
            ' Enabled goes on with the other devices.
            Assert.True(Ui.WaitFor(Function() Application.OpenForms("frmVirtual") IsNot Nothing), "Enabled did not finish")
            ' After Continue, Enabled still answers True, and the port warning produced no DoError
            ' event, only the dialog.
            Assert.Equal("= True", Host.Call_(f(), "Enabled"))
            Assert.Empty(Host.Raised(f(), "DoError"))
        Finally
            StopPosted(f)
        End Try
    End Sub

    <Fact>
    Public Sub ADeviceSectionThatCannotBeReadIsReported()
        ' A COM scale without a port setting: its port number can't be read.
        Dim f = PostStart("Devices:Scale|Interface=COM")
        Try
            Assert.True(Ui.WaitFor(Function() Ui.OpenForm("frmError") IsNot Nothing), "no error dialog")
            Dim er = Ui.OpenForm("frmError")
            ' A device section that cannot be read is reported from p_GetConfig; after Continue,
            ' Enabled still finishes.
            Assert.Contains("Routine = retCatapult20.p_GetConfig", ErrorText(er))
            Ui.Run(Sub() CObj(er.Controls.Find("cmdContinue", True).First()).PerformClick())
            Assert.True(Ui.WaitFor(Function() Application.OpenForms("frmVirtual") IsNot Nothing), "Enabled did not finish")
        Finally
            StopPosted(f)
        End Try
    End Sub

    <Fact>
    Public Sub TheWarningAlsoClosesWithTheContinueKey()
        ' A COM interface and a port name are enough to reach the same port warning.
        Dim f = PostStart("Devices:Barcode1|Interface=COM", "Devices:Barcode1|z.com.port|s.com.port=COM40")
        Try
            Assert.True(Ui.WaitFor(Function() Ui.OpenForm("frmError") IsNot Nothing), "no error dialog")
            Dim er = Ui.OpenForm("frmError")
            ' Digits count only in numeric mode; "c" continues.
            For Each key In {"2"c, "c"c}
                Dim k = key
                ' OnKeyPress is protected, so it is called through reflection. Posting it runs the
                ' call on the UI thread without waiting for it to return.
                Ui.Post(Sub() er.GetType().GetMethod("OnKeyPress", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic) _
                                  .Invoke(er, {New KeyPressEventArgs(k)}))
                ' "2" must leave the dialog open; the 200 ms pause gives the posted key time to be
                ' handled before the check.
                If k = "2"c Then
                    Threading.Thread.Sleep(200)
                    Assert.NotNull(Ui.OpenForm("frmError"))
                End If
            Next
            ' The "c" key is handled like a click on Continue: the dialog closes and Enabled goes
            ' on to show frmVirtual.
            Assert.True(Ui.WaitFor(Function() Ui.OpenForm("frmError") Is Nothing), "the C key did not close the dialog")
            Assert.True(Ui.WaitFor(Function() Application.OpenForms("frmVirtual") IsNot Nothing), "Enabled did not finish")
        Finally
            StopPosted(f)
        End Try
    End Sub
End Class
