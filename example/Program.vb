Imports System.Threading

' Starts the host form; reads calls for the control from standard input, one a line, and prints the answers.
Module Program
    <STAThread>
    Sub Main(ByVal args As String())
        If args.Length > 0 Then Environment.SetEnvironmentVariable("RALMEVIA_INI", IO.Path.GetFullPath(args(0)))
        Dim host As New HostForm
        AddHandler host.EventRaised, Sub(line) Console.WriteLine(line)
        Dim reader As New Thread(
            Sub()
                ' Calls run in the UI thread's own context, where the control keeps its forms.
                Threading.ExecutionContext.SuppressFlow()
                Do
                    Dim line = Console.ReadLine()
                    If line Is Nothing Then line = "quit"
                    If line.Trim() = "" Then Continue Do
                    Console.WriteLine(CStr(host.Invoke(Function() host.Execute(line))))
                    If line.Trim().ToLowerInvariant() = "quit" Then Exit Do
                Loop
            End Sub) With {.IsBackground = True}
        AddHandler host.Shown, Sub() reader.Start()
        Application.Run(host)
    End Sub
End Module
