Imports Xunit

' Enable, disable and Reconfigure with the on-screen devices of the shipped configuration.
Public Class EnableTests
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
        Finally
            Host.Stop(f)
        End Try
        For Each name In Screens
            Assert.True(Ui.OpenForm(name) Is Nothing, name & " is still open")
        Next
    End Sub
End Class
