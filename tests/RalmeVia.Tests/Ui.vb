Imports System.Threading

' One UI thread with a message loop for the whole test run, as a host program has; tests hand their form work to it.
Public NotInheritable Class Ui
    Private Shared ReadOnly marshal As Control = StartLoop()

    Private Shared Function StartLoop() As Control
        Dim ready As New ManualResetEvent(False)
        Dim c As Control = Nothing
        Dim t As New Thread(Sub()
                                c = New Control()
                                c.CreateControl()
                                ready.Set()
                                Application.Run()
                            End Sub) With {.IsBackground = True, .Name = "UI"}
        t.SetApartmentState(ApartmentState.STA)
        t.Start()
        ready.WaitOne()
        Return c
    End Function

    ' The work runs in the UI thread's own context, not the caller's (the forms' default instances live there).
    Public Shared Function Run(Of T)(ByVal f As Func(Of T)) As T
        Using ExecutionContext.SuppressFlow()
            Return CType(marshal.Invoke(f), T)
        End Using
    End Function

    Public Shared Sub Run(ByVal a As Action)
        Using ExecutionContext.SuppressFlow()
            marshal.Invoke(a)
        End Using
    End Sub

    ' Queues work without waiting for it: for calls that open a modal window.
    Public Shared Sub Post(ByVal a As Action)
        Using ExecutionContext.SuppressFlow()
            marshal.BeginInvoke(a)
        End Using
    End Sub

    ' Waits until the condition, checked on the UI thread, holds; False when it did not within the time.
    Public Shared Function WaitFor(ByVal cond As Func(Of Boolean), Optional ByVal ms As Integer = 5000) As Boolean
        Dim until = DateTime.UtcNow.AddMilliseconds(ms)
        Do
            If Run(cond) Then Return True
            If DateTime.UtcNow > until Then Return False
            Thread.Sleep(25)
        Loop
    End Function

    Public Shared Function OpenForm(ByVal name As String) As Form
        Return Run(Function() Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Name = name OrElse f.GetType().Name = name))
    End Function
End Class
