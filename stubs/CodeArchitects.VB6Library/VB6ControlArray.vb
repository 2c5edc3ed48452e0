' Stand-in for the VB6 migration support library CodeArchitects.VB6Library (not available here).
' VB6 control arrays: elements are reached by their VB6 Index (the NNN of a Name "Array_NNN"),
' new elements are made with Load(index), and every event of every element is forwarded to the
' array's ItemEvent with the element's index (VB6 handlers "Array_Event(Index As Integer, ...)").
Option Strict Off
Option Explicit On

Imports System.Linq.Expressions
Imports System.Reflection

''' <summary>An event of a control array element: its index, the event name and its arguments
''' (ByRef arguments changed in args are passed back to the element).</summary>
Public Delegate Sub VB6ControlArrayEventHandler(ByVal index As Short, ByVal eventName As String, ByVal args As Object())

Public Class VB6ControlArray(Of T)
    Private ReadOnly m_Items As New SortedDictionary(Of Integer, T)
    Private m_BaseName As String

    ''' <summary>Raised for every event of every element.</summary>
    Public Event ItemEvent As VB6ControlArrayEventHandler

    Public Sub New(ByVal items As T())
        If items Is Nothing Then Return
        Dim position As Integer = 0
        For Each item As T In items
            If item Is Nothing Then Continue For
            Dim idx As Integer = IndexOf(item, position)
            position = Math.Max(position, idx) + 1
            Add(idx, item)
        Next
    End Sub

    ''' <summary>The element with VB6 Index index; error 340 when there is none.</summary>
    Default Public ReadOnly Property Item(ByVal index As Integer) As T
        Get
            Dim value As T = Nothing
            If Not m_Items.TryGetValue(index, value) Then Err.Raise(340, , "Control array element '" & index & "' doesn't exist")
            Return value
        End Get
    End Property

    ''' <summary>VB6 Load: a new element at index, copying the settings of the lowest element.</summary>
    Public Sub Load(ByVal index As Integer)
        If m_Items.ContainsKey(index) Then Err.Raise(360, , "Object already loaded")
        Dim template As Object = Nothing
        For Each v As T In m_Items.Values
            template = v
            Exit For
        Next
        Dim item As Object = Activator.CreateInstance(If(template IsNot Nothing, template.GetType(), GetType(T)))
        If template IsNot Nothing Then CopySettings(template, item)
        If m_BaseName IsNot Nothing Then
            SetMember(item, "Name", m_BaseName & "_" & index.ToString("000"))
        End If
        Dim tc As Control = TryCast(template, Control)
        Dim ic As Control = TryCast(item, Control)
        If tc IsNot Nothing AndAlso ic IsNot Nothing AndAlso tc.Parent IsNot Nothing Then
            ic.Visible = False
            tc.Parent.Controls.Add(ic)
        End If
        Add(index, DirectCast(item, T))
    End Sub

    Private Sub Add(ByVal index As Integer, ByVal item As T)
        m_Items(index) = item
        SetMember(item, "Index", CShort(index))
        HookEvents(item, CShort(index))
    End Sub

    ''' <summary>The VB6 index: the element's Index when set, else the number after the last "_" of its name.</summary>
    Private Function IndexOf(ByVal item As Object, ByVal position As Integer) As Integer
        Dim p As PropertyInfo = item.GetType().GetProperty("Index", BindingFlags.Instance Or BindingFlags.Public)
        If p IsNot Nothing AndAlso p.CanRead AndAlso p.GetIndexParameters().Length = 0 Then
            Dim v As Object = p.GetValue(item, Nothing)
            If v IsNot Nothing AndAlso IsNumeric(v) AndAlso CInt(v) >= 0 Then Return CInt(v)
        End If
        Dim name As String = TryCast(GetMember(item, "Name"), String)
        If Not String.IsNullOrEmpty(name) Then
            Dim cut As Integer = name.LastIndexOf("_"c)
            If cut > 0 AndAlso cut < name.Length - 1 AndAlso IsNumeric(name.Substring(cut + 1)) Then
                If m_BaseName Is Nothing Then m_BaseName = name.Substring(0, cut)
                Return CInt(name.Substring(cut + 1))
            End If
        End If
        Return position
    End Function

    Private Shared Function GetMember(ByVal item As Object, ByVal name As String) As Object
        Dim p As PropertyInfo = item.GetType().GetProperty(name, BindingFlags.Instance Or BindingFlags.Public)
        If p Is Nothing OrElse Not p.CanRead OrElse p.GetIndexParameters().Length > 0 Then Return Nothing
        Return p.GetValue(item, Nothing)
    End Function

    Private Shared Sub SetMember(ByVal item As Object, ByVal name As String, ByVal value As Object)
        For Each p As PropertyInfo In item.GetType().GetProperties(BindingFlags.Instance Or BindingFlags.Public)
            If p.Name = name AndAlso p.CanWrite AndAlso p.GetIndexParameters().Length = 0 Then
                Try
                    If p.PropertyType.IsAssignableFrom(value.GetType()) Then
                        p.SetValue(item, value, Nothing)
                    ElseIf p.PropertyType.IsPrimitive Then
                        p.SetValue(item, Convert.ChangeType(value, p.PropertyType), Nothing)
                    End If
                Catch ex As Exception
                End Try
                Return
            End If
        Next
    End Sub

    ''' <summary>Copies the VB6 settings (properties declared outside the framework) of template.</summary>
    Private Shared Sub CopySettings(ByVal template As Object, ByVal item As Object)
        For Each p As PropertyInfo In template.GetType().GetProperties(BindingFlags.Instance Or BindingFlags.Public)
            ' Properties declared by the framework are not copied, apart from the Bounds and Font
            ' set just below, so settings such as ForeColor or Enabled of the lowest element do
            ' not carry over to a loaded element, whereas VB6 Load copies most property settings
            ' of the lowest element.
            If IsFrameworkType(p.DeclaringType) OrElse Not p.CanRead OrElse Not p.CanWrite OrElse p.GetIndexParameters().Length > 0 Then Continue For
            Select Case p.Name.ToUpperInvariant()
                Case "INDEX", "NAME", "NAME6", "PORTOPEN", "LEFT", "TOP", "WIDTH", "HEIGHT" : Continue For
            End Select
            Try
                p.SetValue(item, p.GetValue(template, Nothing), Nothing)
            Catch ex As Exception
            End Try
        Next
        Dim tc As Control = TryCast(template, Control)
        Dim ic As Control = TryCast(item, Control)
        If tc IsNot Nothing AndAlso ic IsNot Nothing Then
            ic.Bounds = tc.Bounds
            ic.Font = tc.Font
        End If
    End Sub

    Private Shared Function IsFrameworkType(ByVal t As Type) As Boolean
        Return t.Namespace IsNot Nothing AndAlso (t.Namespace = "System" OrElse t.Namespace.StartsWith("System.") OrElse t.Namespace.StartsWith("Microsoft."))
    End Function

    ''' <summary>Forwards each event declared outside the framework to ItemEvent.</summary>
    Private Sub HookEvents(ByVal item As Object, ByVal index As Short)
        Dim raise As MethodInfo = GetType(VB6ControlArray(Of T)).GetMethod("OnItemEvent", BindingFlags.Instance Or BindingFlags.NonPublic)
        For Each ev As EventInfo In item.GetType().GetEvents(BindingFlags.Instance Or BindingFlags.Public)
            ' Events declared in a System or Microsoft namespace, such as the Windows Forms Click,
            ' TextChanged or KeyPress, are skipped here, so only events that the VB6 control
            ' classes declare themselves (for example DblClick or Timer) reach ItemEvent; a VB6
            ' control array routes every event of every element to its handlers.
            If IsFrameworkType(ev.DeclaringType) Then Continue For
            Dim invoke As MethodInfo = ev.EventHandlerType.GetMethod("Invoke")
            If invoke.ReturnType IsNot GetType(Void) Then Continue For
            Dim pars As New List(Of ParameterExpression)
            Dim boxed As New List(Of Expression)
            For Each pi As ParameterInfo In invoke.GetParameters()
                Dim pe As ParameterExpression = Expression.Parameter(pi.ParameterType, pi.Name)
                pars.Add(pe)
                boxed.Add(Expression.Convert(pe, GetType(Object)))
            Next
            Dim argsVar As ParameterExpression = Expression.Variable(GetType(Object()), "args")
            Dim body As New List(Of Expression)
            body.Add(Expression.Assign(argsVar, Expression.NewArrayInit(GetType(Object), boxed)))
            body.Add(Expression.Call(Expression.Constant(Me), raise, Expression.Constant(index), Expression.Constant(ev.Name), argsVar))
            For i As Integer = 0 To pars.Count - 1
                If pars(i).IsByRef Then
                    body.Add(Expression.Assign(pars(i), Expression.Convert(Expression.ArrayIndex(argsVar, Expression.Constant(i)), pars(i).Type)))
                End If
            Next
            body.Add(Expression.Empty())
            Dim handler As [Delegate] = Expression.Lambda(ev.EventHandlerType, Expression.Block(New ParameterExpression() {argsVar}, body), pars).Compile()
            ev.AddEventHandler(item, handler)
        Next
    End Sub

    Private Sub OnItemEvent(ByVal index As Short, ByVal eventName As String, ByVal args As Object())
        RaiseEvent ItemEvent(index, eventName, args)
    End Sub
End Class
