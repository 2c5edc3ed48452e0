Imports System.IO
Imports RalmeVia.Example
Imports Xunit

' Barcode, coupon, magstripe and MICR input: frmVirtual's panels (on-screen devices) and the keyboard-wedge entry points.
<Collection("UI")>
Public Class InputDeviceTests
    ' Starts the host like Host.Start, with data files (name, lines) written to the configuration's Data folder first.
    Private Shared Function StartWithData(ByVal file As String, ByVal lines As String(), ByVal ParamArray settings As String()) As HostForm
        ' TestConfig.Use applies the settings and returns the configuration folder. The data file
        ' is written into its Data folder before the HostForm is made, so the file is already
        ' there when Enabled opens frmVirtual.
        IO.File.WriteAllLines(Path.Combine(TestConfig.Use(settings), "Data", file), lines)
        Return Ui.Run(Function()
                          Dim f As New HostForm()
                          f.Show()
                          Return f
                      End Function)
    End Function

    ' A control of the open frmVirtual; call on the UI thread.
    Private Shared Function Ctl(ByVal name As String) As Control
        ' The search includes child containers. First throws when the name is absent, so a renamed
        ' control fails the test at once.
        Return Application.OpenForms("frmVirtual").Controls.Find(name, True).First()
    End Function

    Private Shared Sub Click(ByVal name As String)
        Ui.Run(Sub() CType(Ctl(name), Button).PerformClick())
    End Sub

    Private Shared Function Enabled(ByVal name As String) As Boolean
        Return Ui.Run(Function() Ctl(name).Enabled)
    End Function

    <Fact>
    Public Sub BarcodePanelScansTypedAndListedBarcodesOnlyWhileArmed()
        Dim f = Host.Start()
        Try
            ' Arming is ignored until the host enables the scanner.
            Assert.Equal("ok", Host.Call_(f, "bBarcodeArmed True"))
            Assert.Equal("= False", Host.Call_(f, "bBarcodeArmed"))
            Assert.False(Enabled("cmdBarcode"))
            ' Once bBarcodeEnabled is True, the same arming call takes effect, and the button and
            ' the status label follow it.
            Assert.Equal("ok", Host.Call_(f, "bBarcodeEnabled True"))
            Assert.Equal("ok", Host.Call_(f, "bBarcodeArmed True"))
            Assert.True(Enabled("cmdBarcode"))
            Assert.Equal("The barcode is armed.", Ui.Run(Function() Ctl("lblBarcodeStatus").Text))

            ' The blanks around the typed text are trimmed before the scan, as the first
            ' BarcodeReceived value shows. The second value comes from entry 1 of the panel's
            ' list.
            Ui.Run(Sub() Ctl("cmbBarcode").Text = " 9780201379624 ")
            Click("cmdBarcode")
            Ui.Run(Sub() CType(Ctl("cmbBarcode"), ComboBox).SelectedIndex = 1)
            Click("cmdBarcode")
            ' Both clicks scanned while the scanner stayed armed, so a barcode scan, unlike a
            ' swipe, does not disarm it.
            Assert.Equal({"9780201379624", "036000291452"}, Host.Raised(f, "BarcodeReceived").Select(Function(a) CStr(a(0))))

            Assert.Equal("ok", Host.Call_(f, "bBarcodeArmed False"))
            Assert.False(Enabled("cmdBarcode"))
            Assert.Equal("The barcode is disarmed.", Ui.Run(Function() Ctl("lblBarcodeStatus").Text))
            ' Wedge keystrokes ending in CR LF are dropped while the scanner is disarmed, and the
            ' count stays at the two panel scans.
            Ui.Run(Sub() f.Catapult.WedgeBarcode("4006381333931" & vbCrLf))
            Assert.Equal(2, Host.Raised(f, "BarcodeReceived").Count)
            Assert.Empty(Host.Raised(f, "DoError"))
        Finally
            Host.Stop(f)
        End Try
    End Sub

    <Fact>
    Public Sub WedgeReadersHandOnKeyedDataAndReportTheirKeys()
        ' Each wedge reader gets its own shift and key code from its z.keyboard.wedge settings.
        ' bWedgeBarcode and bWedgeMagstripe hand these back through their ByRef arguments and
        ' return True.
        Dim f = Host.Start("Devices:Barcode1|Interface=Wedge", "Devices:Barcode1|z.keyboard.wedge|l.shift=1",
                           "Devices:Barcode1|z.keyboard.wedge|l.keycode=123", "Devices:Magstripe1|Interface=Wedge",
                           "Devices:Magstripe1|z.keyboard.wedge|l.shift=2", "Devices:Magstripe1|z.keyboard.wedge|l.keycode=45")
        Try
            Dim shift, key As Integer
            Assert.True(Ui.Run(Function() f.Catapult.bWedgeBarcode(shift, key)))
            Assert.Equal({1, 123}, {shift, key})
            Assert.True(Ui.Run(Function() f.Catapult.bWedgeMagstripe(shift, key)))
            Assert.Equal({2, 45}, {shift, key})

            Assert.Equal("ok", Host.Call_(f, "bBarcodeEnabled True"))
            ' LOST is sent while the scanner is enabled but not armed, and it is dropped rather
            ' than kept: the later scan reads ABC, not LOSTABC.
            Ui.Run(Sub() f.Catapult.WedgeBarcode("LOST" & vbCrLf))
            Assert.Equal("ok", Host.Call_(f, "bBarcodeArmed True"))
            ' Keystrokes gather until the suffix (CR LF) ends the scan.
            Ui.Run(Sub() f.Catapult.WedgeBarcode("AB"))
            Assert.Empty(Host.Raised(f, "BarcodeReceived"))
            Ui.Run(Sub() f.Catapult.WedgeBarcode("C" & vbCrLf))
            Assert.Equal("ABC", Host.Raised(f, "BarcodeReceived").Single()(0))

            ' Arming the card reader disarms the scanner.
            Assert.Equal("ok", Host.Call_(f, "bMagstripeArmed True"))
            Assert.Equal("= False", Host.Call_(f, "bBarcodeArmed"))
            ' The swipe text arrives without its CR LF and otherwise unchanged, and the completed
            ' swipe disarms the card reader.
            Ui.Run(Sub() f.Catapult.WedgeMagstripe(";4111=2512?" & vbCrLf))
            Assert.Equal(";4111=2512?", Host.Raised(f, "MagstripeReceived").Single()(0))
            Assert.Equal("= False", Host.Call_(f, "bMagstripeArmed"))
            Assert.Empty(Host.Raised(f, "DoError"))
        Finally
            Host.Stop(f)
        End Try
    End Sub

    <Fact>
    Public Sub CouponScanHandsOnWhatTheHostFormatsAndRefusesABadDate()
        Dim f = Host.Start()
        Try
            Host.Call_(f, "bBarcodeEnabled True")
            Host.Call_(f, "bBarcodeArmed True")
            Ui.Run(Sub()
                       ' The three fields are read on the click. The expiration date reaches
                       ' CpnFormatBarcode as the number 41274, and the serial and coupon ID arrive
                       ' as typed.
                       Ctl("txtExpiration").Text = "12/31/2012"
                       Ctl("txtSerial").Text = "12345678"
                       Ctl("txtCoupon").Text = "COUPON"
                   End Sub)
            ' The example host leaves sBarcode empty: nothing is scanned.
            Click("cmdCoupon")
            Assert.Equal({"", 41274, "12345678", "COUPON"}, Host.Raised(f, "CpnFormatBarcode").Single())
            Assert.Empty(Host.Raised(f, "BarcodeReceived"))
            ' The handler sets the ByRef barcode, and the panel then raises BarcodeReceived with
            ' it: 99 & COUPON & 12345678 gives 99COUPON12345678.
            Ui.Run(Sub() AddHandler f.Catapult.CpnFormatBarcode,
                       Sub(ByRef sBarcode As String, ByVal qExpDate As Integer, ByVal sSerNum As String, ByVal sCpnID As String)
                           sBarcode = "99" & sCpnID & sSerNum
                       End Sub)
            Click("cmdCoupon")
            Assert.Equal("99COUPON12345678", Host.Raised(f, "BarcodeReceived").Single()(0))

            ' A bad expiration date shows a modal message and the host is not asked.
            Ui.Run(Sub() Ctl("txtExpiration").Text = "xx")
            ' Post is used here, not Run, because the modal message box blocks the click on the UI
            ' thread until the box is closed, so Run would not return.
            Ui.Post(Sub() CType(Ctl("cmdCoupon"), Button).PerformClick())
            Dim box As Form = Nothing
            Assert.True(Ui.WaitFor(Function()
                                       ' The box is found by the name of its form type among the
                                       ' open forms. Its text is then read from a non-public field
                                       ' by reflection before the box is closed.
                                       box = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(x) x.GetType().Name = "MessageBoxForm")
                                       Return box IsNot Nothing
                                   End Function))
            Dim text = Ui.Run(Function() CStr(box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(box)))
            Ui.Run(Sub() box.Close())
            Assert.Equal("Bad date Indy.", text)
            ' CpnFormatBarcode stays at two calls and BarcodeReceived at one, so the bad date
            ' stops the click before the host is asked.
            Assert.Equal(2, Host.Raised(f, "CpnFormatBarcode").Count)
            Assert.Single(Host.Raised(f, "BarcodeReceived"))
        Finally
            Host.Stop(f)
        End Try
    End Sub

    <Fact>
    Public Sub MagstripePanelSwipesAListedCardAndReportsReaderErrors()
        ' Each line holds a label and the swipe data, split at the bar. The first entry is a full
        ' track, and the second is a read that the reader reports as an error.
        Dim f = StartWithData("3magstripe.txt", {"Visa|%B4111111111111111^DOE/J^2512?", "Bad read|%B41111 NO LRC"})
        Try
            Assert.False(Enabled("cmdMagstripe"))
            Assert.Equal("ok", Host.Call_(f, "bMagstripeArmed True"))
            Assert.True(Enabled("cmdMagstripe"))
            Click("cmdMagstripe")
            ' Only the part after the label reaches MagstripeReceived.
            Assert.Equal("%B4111111111111111^DOE/J^2512?", Host.Raised(f, "MagstripeReceived").Single()(0))
            ' A complete swipe disarms the reader.
            Assert.Equal("= False", Host.Call_(f, "bMagstripeArmed"))
            Assert.False(Enabled("cmdMagstripe"))
            Assert.Equal("The MSR is disarmed.", Ui.Run(Function() Ctl("lblMagstripeStatus").Text))

            ' A reader error goes to MagstripeError; left unhandled, the reader is armed again for another swipe.
            Host.Call_(f, "bMagstripeArmed True")
            Ui.Run(Sub() CType(Ctl("cmbMagstripe"), ComboBox).SelectedIndex = 1)
            Click("cmdMagstripe")
            ' MagstripeError gets the error text NO LRC from the listed line, with bHandled False.
            ' Since no handler sets bHandled, the reader arms itself again and the button is
            ' enabled.
            Assert.Equal({"NO LRC", False}, Host.Raised(f, "MagstripeError").Single())
            Assert.Single(Host.Raised(f, "MagstripeReceived"))
            Assert.Equal("= True", Host.Call_(f, "bMagstripeArmed"))
            Assert.True(Enabled("cmdMagstripe"))
            ' A host that handles the error keeps the reader disarmed.
            Ui.Run(Sub() AddHandler f.Catapult.MagstripeError, Sub(ByRef sMsg As String, ByRef bHandled As Boolean) bHandled = True)
            Click("cmdMagstripe")
            Assert.Equal(2, Host.Raised(f, "MagstripeError").Count)
            Assert.Equal("= False", Host.Call_(f, "bMagstripeArmed"))
            Assert.Empty(Host.Raised(f, "DoError"))
        Finally
            Host.Stop(f)
        End Try
    End Sub

    <Fact>
    Public Sub MicrPanelSwipeCutsTheStatusAndConvertsTheLine()
        ' The swipe turns - into D and U into O, and drops the /07 that follows, giving
        ' t123456789t 12D34O5o.
        Dim f = StartWithData("3micr.txt", {"Check|t123456789t 12-34U5o/07"})
        Try
            Assert.False(Enabled("cmdMicr"))
            ' The MICR is armed here through the property on the control itself, not through a
            ' host command line.
            Ui.Run(Sub() f.Catapult.bMicrArmed = True)
            Assert.True(Enabled("cmdMicr"))
            Assert.Equal("The MICR is armed.", Ui.Run(Function() Ctl("lblMicrStatus").Text))
            Click("cmdMicr")
            Assert.Equal("t123456789t 12D34O5o", Host.Raised(f, "MicrReceived").Single()(0))
            Assert.Equal("= False", Host.Call_(f, "bMicrArmed"))
            Assert.False(Enabled("cmdMicr"))
            ' A reader still armed when the control is disabled is armed again after re-enabling.
            Ui.Run(Sub() f.Catapult.bMicrArmed = True)
            Host.Call_(f, "Enabled False")
            Host.Call_(f, "Enabled True")
            Ui.Run(Sub() f.Catapult.bMicrArmed = True)
            Assert.True(Enabled("cmdMicr"))
            Assert.Empty(Host.Raised(f, "DoError"))
        Finally
            Host.Stop(f)
        End Try
    End Sub
End Class
