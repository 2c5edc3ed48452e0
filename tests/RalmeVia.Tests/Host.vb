Imports RalmeVia.Example

' Starts the example's host form (retCatapult20 on a form, bAppIsPos and bPinPadApp, then Enabled) on the UI thread,
' with the shipped configuration changed by the given settings (see TestConfig.Use).
Public NotInheritable Class Host
    Public Shared Function Start(ByVal ParamArray settings As String()) As HostForm
        TestConfig.Use(settings)
        Return Ui.Run(Function()
                          Dim f As New HostForm()
                          f.Show()
                          Return f
                      End Function)
    End Function

    Public Shared Sub [Stop](ByVal f As HostForm)
        If Not f.IsDisposed Then Ui.Run(Sub() f.Execute("quit"))
    End Sub

    ' The arguments of each event of that name, in order.
    Public Shared Function Raised(ByVal f As HostForm, ByVal name As String) As List(Of Object())
        Return Ui.Run(Function() f.Events.Where(Function(e) CStr(e(0)) = name).Select(Function(e) e.Skip(1).ToArray()).ToList())
    End Function

    Public Shared Function Call_(ByVal f As HostForm, ByVal line As String) As String
        Return Ui.Run(Function() f.Execute(line))
    End Function
End Class
