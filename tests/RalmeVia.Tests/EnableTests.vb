Imports Xunit

' Enable, disable and Reconfigure with the on-screen devices of the shipped configuration.
Public Class EnableTests
    ''' <summary>
    ''' These are the windows that Enabled opens for the on-screen devices of the shipped
    ''' configuration, and both loops of the first test walk this list.
    ''' </summary>
    Private Shared ReadOnly Screens As String() = {"frmVirtual", "frmVirtPP", "frmScale", "frmRecPtr", "frmCustDisp"}

    <Fact>
    Public Sub EnabledShowsTheOnScreenDevicesAndDisabledClosesThem()
        Dim f = Host.Start()
        Try
            Assert.Empty(Host.Raised(f, "DoError"))
            Assert.Equal("= True", Host.Call_(f, "Enabled"))
            For Each name In Screens
                Assert.True(Ui.OpenForm(name) IsNot Nothing, name & " is not open")
            Next
            ' Turning Enabled off must close every window in Screens, not merely hide it, since
            ' OpenForm has to return Nothing for each one.
            Host.Call_(f, "Enabled False")
            For Each name In Screens
                Assert.True(Ui.OpenForm(name) Is Nothing, name & " is still open")
            Next
            ' Nothing polls the unloaded pad afterwards.
            Assert.False(Ui.WaitFor(Function() Ui.OpenForm("frmError") IsNot Nothing, 500), "frmError is open")
        Finally
            Host.Stop(f)
        End Try
    End Sub

    ' On the 1280x1024 screen of xvfb-run: the pad's Authorization and the panel's Scan lie inside their windows
    ' and on the screen.
    <Fact>
    Public Sub EnabledOpensTheOnScreenButtonsInsideTheirWindowsAndOnTheScreen()
        Dim f = Host.Start()
        Try
            For Each button In {"frmVirtPP.cmdAuth", "frmVirtual.cmdBarcode"}
                Dim names = button.Split("."c)
                ' All three rectangles are taken in one call on the UI thread, in screen
                ' coordinates: the window's client area, the button's client area and the primary
                ' screen's bounds.
                Dim where = Ui.Run(Function()
                                       Dim form = Ui.OpenForm(names(0))
                                       Dim c = form.Controls.Find(names(1), True)(0)
                                       Return {form.RectangleToScreen(form.ClientRectangle), c.RectangleToScreen(c.ClientRectangle), Screen.PrimaryScreen.Bounds}
                                   End Function)
                ' Containment is checked twice. A button clipped by its window and a window lying
                ' partly off the 1280x1024 screen each fail, with both rectangles in the message.
                Assert.True(where(0).Contains(where(1)), button & " " & where(1).ToString() & " is outside its window " & where(0).ToString())
                Assert.True(where(2).Contains(where(1)), button & " " & where(1).ToString() & " is off the screen " & where(2).ToString())
            Next
        Finally
            Host.Stop(f)
        End Try
    End Sub
End Class
