Imports RalmeVia.Example
Imports Xunit

' Reconfigure, and settings that stop or hinder Enabled.
<Collection("UI")>
Public Class EnableErrorTests
    ''' <summary>
    ''' Reads the Visible flag of a named control anywhere inside the open frmVirtual, on the UI
    ''' thread. First throws when no such control exists, so a missing control fails the test.
    ''' </summary>
    Private Shared Function Panel(ByVal name As String) As Boolean
        Return Ui.Run(Function() Application.OpenForms("frmVirtual").Controls.Find(name, True).First().Visible)
    End Function

    <Fact>
    Public Sub ReconfigureReopensTheWindowsWithTheChangedSettings()
        ' Magstripe1 starts as a keyboard-wedge reader, so frmVirtual shows no frmMagstripe panel
        ' for it until the setting is changed below.
        Dim f = Host.Start("Devices:Magstripe1|Interface=Wedge")
        Try
            Assert.False(Panel("frmMagstripe"))
            Dim before = Ui.OpenForm("frmVirtual")
            ' Only the system INI file changes here, so Reconfigure must reread it. The assertions
            ' that follow show frmVirtual reopened as a different instance, with the reader now on
            ' screen.
            TestConfig.SetKey(lib_3libbase.clsBaseINI.sINIsysFileName, "Devices", "Magstripe1|Interface", "MultipleMonitor")
            Assert.Equal("= Nothing", Host.Call_(f, "Reconfigure"))
            Assert.Equal("= True", Host.Call_(f, "Enabled"))
            Assert.NotSame(before, Ui.OpenForm("frmVirtual"))
            Assert.True(Panel("frmMagstripe"))
            Dim shift, key As Integer
            ' Once on screen, the reader no longer reports itself as a wedge, yet a click on its
            ' panel still delivers exactly one swipe.
            Assert.False(Ui.Run(Function() f.Catapult.bWedgeMagstripe(shift, key)))
            Host.Call_(f, "bMagstripeArmed True")
            Ui.Run(Sub() CType(Application.OpenForms("frmVirtual").Controls.Find("cmdMagstripe", True).First(), Button).PerformClick())
            Assert.Single(Host.Raised(f, "MagstripeReceived"))
            Assert.Empty(Host.Raised(f, "DoError"))
        Finally
            Host.Stop(f)
        End Try
        Assert.Null(Ui.OpenForm("frmVirtual"))
    End Sub

    <Fact>
    Public Sub AnUnopenablePortFileStopsEnabledWithDoError()
        ' The port path lies in a folder that does not exist, so opening the slip printer's port
        ' file fails during Enabled.
        Dim f = Host.Start("Devices:SlipPtr|ShortName=VSLP0001", "Devices:SlipPtr|Interface=LPT",
                           "Devices:SlipPtr|z.lpt.port|s.lpt.port=/nonexistent/LPT1")
        Try
            ' The single DoError carries the source 3ret20, the number 76 and a message naming the
            ' path. Enabled still reads True, but frmVirtual never opens and arming the scanner
            ' leaves it unarmed.
            Dim err = Host.Raised(f, "DoError").Single()
            Assert.Equal("3ret20", err(0))
            Assert.Equal(76, CInt(err(1)))
            Assert.Contains("/nonexistent/LPT1", CStr(err(2)))
            Assert.Equal("= True", Host.Call_(f, "Enabled"))
            Assert.Null(Ui.OpenForm("frmVirtual"))
            Assert.Equal("ok", Host.Call_(f, "bBarcodeArmed True"))
            Assert.Equal("= False", Host.Call_(f, "bBarcodeArmed"))
        Finally
            Host.Stop(f)
        End Try
    End Sub
End Class
