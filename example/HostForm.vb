Imports System.Linq.Expressions
Imports System.Reflection

' The POS host's part: a form holding a retCatapult20. At load it sets bAppIsPos and bPinPadApp, then Enabled.
' Every event of the control is reported as one line (name and arguments); Execute makes one call on the control.
Public Class HostForm
    Inherits Form

    Public ReadOnly Catapult As RalmeVia.retCatapult20
    ' Each event as it arrived: its name first, then its arguments.
    Public ReadOnly Events As New List(Of Object())
    Public Event EventRaised(ByVal line As String)

    Public Sub New()
        Text = "RalmeVia example host"
        Catapult = New RalmeVia.retCatapult20 With {.Name = "Catapult"}
        Controls.Add(Catapult)
        Dim report As MethodInfo = GetType(HostForm).GetMethod("Report", BindingFlags.NonPublic Or BindingFlags.Instance)
        For Each ev As EventInfo In GetType(RalmeVia.retCatapult20).GetEvents(BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.DeclaredOnly)
            Dim parms = ev.EventHandlerType.GetMethod("Invoke").GetParameters().Select(Function(p) Expression.Parameter(p.ParameterType, p.Name)).ToArray()
            Dim args = Expression.NewArrayInit(GetType(Object), parms.Select(Function(p) CType(Expression.Convert(p, GetType(Object)), Expression)))
            Dim body = Expression.Call(Expression.Constant(Me), report, Expression.Constant(ev.Name), args)
            ev.AddEventHandler(Catapult, Expression.Lambda(ev.EventHandlerType, body, parms).Compile())
        Next
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        Catapult.bAppIsPos = True
        Catapult.bPinPadApp = True
        Catapult.Enabled = True
    End Sub

    Private Sub Report(ByVal name As String, ByVal args As Object())
        Dim entry As New List(Of Object) From {name}
        entry.AddRange(args)
        Events.Add(entry.ToArray())
        RaiseEvent EventRaised(name & " " & String.Join(" ", args.Select(AddressOf Describe)))
    End Sub

    Public Shared Function Describe(ByVal value As Object) As String
        If value Is Nothing Then Return "Nothing"
        If TypeOf value Is String Then
            Dim s As String = CStr(value)
            For Each c As Char In s.ToCharArray().Distinct().Where(Function(ch) AscW(ch) < 32)
                s = s.Replace(c, "\x" & Hex(AscW(c)).PadLeft(2, "0"c))
            Next
            Return """" & s & """"
        End If
        Return Convert.ToString(value, Globalization.CultureInfo.InvariantCulture)
    End Function

    ' One line from the user: "Member arg1 arg2 ...", arguments in double quotes may hold blanks; in an argument \xNN is
    ' the character of hex code NN, and {a,b,c} is a String array. A property is read when no value is given for it and
    ' set otherwise; anything else is a method call. Each argument that the call changed (ByRef) follows the answer.
    Public Function Execute(ByVal line As String) As String
        Dim words = System.Text.RegularExpressions.Regex.Matches(line, """([^""]*)""|(\S+)").Cast(Of System.Text.RegularExpressions.Match)() _
            .Select(Function(m) If(m.Groups(1).Success, m.Groups(1).Value, m.Groups(2).Value)).ToList()
        If words.Count = 0 Then Return ""
        If words(0).ToLowerInvariant() = "quit" Then
            Catapult.Enabled = False
            Close()
            Return "bye"
        End If
        Dim member = words(0)
        Dim args As Object() = words.Skip(1).Select(AddressOf Argument).ToArray()
        Dim before = CType(args.Clone(), Object())
        Dim copyBack = args.Select(Function(a) True).ToArray()
        Dim prop = GetType(RalmeVia.retCatapult20).GetProperties().FirstOrDefault(Function(p) String.Equals(p.Name, member, StringComparison.OrdinalIgnoreCase))
        Dim kind As CallType = CallType.Method
        If prop IsNot Nothing Then kind = If(args.Length > prop.GetIndexParameters().Length, CallType.Let, CallType.Get)
        Try
            If kind = CallType.Let Then
                CallByName(Catapult, member, kind, args)
                Return "ok"
            End If
            Dim answer = "= " & Describe(CompilerServices.NewLateBinding.LateGet(Catapult, Nothing, member, args, Nothing, Nothing, copyBack))
            Dim method = GetType(RalmeVia.retCatapult20).GetMethods().FirstOrDefault(Function(m) String.Equals(m.Name, member, StringComparison.OrdinalIgnoreCase) AndAlso m.GetParameters().Length >= args.Length)
            For i = 0 To args.Length - 1
                If copyBack(i) AndAlso Not Unchanged(before(i), args(i)) Then
                    answer &= vbLf & If(method Is Nothing, "argument " & (i + 1), method.GetParameters()(i).Name) & " = " & Describe(args(i))
                End If
            Next
            Return answer
        Catch ex As Exception
            Dim inner = If(TypeOf ex Is TargetInvocationException AndAlso ex.InnerException IsNot Nothing, ex.InnerException, ex)
            Return "error: " & inner.Message
        End Try
    End Function

    ' An argument as typed: {a,b,c} gives a String array, and \xNN the character of hex code NN.
    Private Shared Function Argument(ByVal word As String) As Object
        Dim text = System.Text.RegularExpressions.Regex.Replace(word, "\\x([0-9A-Fa-f]{2})", Function(m) ChrW(Convert.ToInt32(m.Groups(1).Value, 16)))
        If word.StartsWith("{") AndAlso word.EndsWith("}") Then
            Return If(text.Length = 2, New String() {}, text.Substring(1, text.Length - 2).Split(","c))
        End If
        Return text
    End Function

    Private Shared Function Unchanged(ByVal before As Object, ByVal after As Object) As Boolean
        If before Is after Then Return True
        Try
            Return Not TypeOf before Is Array AndAlso CompilerServices.Operators.ConditionalCompareObjectEqual(before, after, False)
        Catch ex As InvalidCastException
            Return False
        End Try
    End Function
End Class
