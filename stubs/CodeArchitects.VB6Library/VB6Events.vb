' Stand-in for the VB6 migration support library CodeArchitects.VB6Library (not available here).
' Event plumbing: the delegate types of migrated VB6 events and the dispatchers that raise an
' event by name on a component and copy ByRef arguments back, written from the callers in src/.
Option Strict Off
Option Explicit On

Imports System.Reflection

''' <summary>Anything that can raise migrated VB6 events (user controls, forms, controls).</summary>
Public Interface IVB6Component
    Property Name As String
End Interface

Public NotInheritable Class VB6Utils
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Raises the event eventName of sender: every handler of the compiler's backing field
    ''' "&lt;eventName&gt;Event" is invoked with args; ByRef results are left in args.
    ''' </summary>
    Public Shared Sub DispatchEvent(ByVal sender As IVB6Component, ByVal eventName As String, ByVal args As Object())
        If sender Is Nothing Then Return
        Dim d As [Delegate] = FindEventDelegate(sender, eventName)
        If d Is Nothing Then Return
        For Each h As [Delegate] In d.GetInvocationList()
            Try
                h.DynamicInvoke(args)
            Catch ex As TargetInvocationException
                If ex.InnerException IsNot Nothing Then
                    Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(ex.InnerException).Throw()
                End If
                Throw
            End Try
        Next
    End Sub

    Private Shared Function FindEventDelegate(ByVal sender As Object, ByVal eventName As String) As [Delegate]
        Dim t As Type = sender.GetType()
        Do While t IsNot Nothing
            For Each f As FieldInfo In t.GetFields(BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.DeclaredOnly)
                If String.Equals(f.Name, eventName & "Event", StringComparison.OrdinalIgnoreCase) AndAlso GetType([Delegate]).IsAssignableFrom(f.FieldType) Then
                    Return DirectCast(f.GetValue(sender), [Delegate])
                End If
            Next
            t = t.BaseType
        Loop
        Return Nothing
    End Function
End Class

Public Delegate Sub VB6EventHandler()
Public Delegate Sub VB6StringEventHandler(ByVal value As String)
Public Delegate Sub VB6ByrefStringEventHandler(ByRef value As String)
Public Delegate Sub VB6CancelEventHandler(ByRef cancel As Boolean)
Public Delegate Sub VB6BooleanEventHandler(ByVal value As Boolean)
Public Delegate Sub VB6DTPickerFormatEventHandler(ByVal callbackField As String, ByRef formattedString As String)
Public Delegate Sub VB6OLECompleteDragEventHandler(ByRef effect As Integer)

Namespace Events

    ''' <summary>
    ''' Base of the per-event dispatcher classes. Dispatch invokes one handler with the event's
    ''' arguments (index &lt; 0: a single control; otherwise the member of a control array).
    ''' </summary>
    Public MustInherit Class VB6EventDispatcherBase
        Private ReadOnly m_Handlers As New List(Of KeyValuePair(Of [Delegate], Short))
        Private m_Interceptor As VB6EventInterceptor

        Public MustOverride Sub Dispatch(ByVal _handler As [Delegate], ByVal _index As Short, ByVal ParamArray _args() As Object)

        ''' <summary>Registers a handler; index -1 for a single control.</summary>
        Public Sub AddEventHandler(ByVal handler As [Delegate], Optional ByVal index As Short = -1)
            m_Handlers.Add(New KeyValuePair(Of [Delegate], Short)(handler, index))
        End Sub

        ''' <summary>Sends the arguments of an incoming event to every registered handler.</summary>
        Protected ReadOnly Property Interceptor As VB6EventInterceptor
            Get
                If m_Interceptor Is Nothing Then m_Interceptor = New VB6EventInterceptor(Me)
                Return m_Interceptor
            End Get
        End Property

        Public NotInheritable Class VB6EventInterceptor
            Private ReadOnly m_Owner As VB6EventDispatcherBase

            Friend Sub New(ByVal owner As VB6EventDispatcherBase)
                m_Owner = owner
            End Sub

            Public Sub DispatchEvent(ByVal args As Object())
                For Each h As KeyValuePair(Of [Delegate], Short) In m_Owner.m_Handlers.ToArray()
                    m_Owner.Dispatch(h.Key, h.Value, args)
                Next
            End Sub
        End Class
    End Class

    Public NotInheritable Class VB6EventDispatcher
        Private Sub New()
        End Sub
        Public Shared Sub Raise(ByVal sender As IVB6Component, ByVal eventName As String)
            VB6Utils.DispatchEvent(sender, eventName, New Object() {})
        End Sub
    End Class

    Public NotInheritable Class VB6StringEventDispatcher
        Private Sub New()
        End Sub
        Public Shared Sub Raise(ByVal sender As IVB6Component, ByVal eventName As String, ByVal value As String)
            VB6Utils.DispatchEvent(sender, eventName, New Object() {value})
        End Sub
    End Class

    Public NotInheritable Class VB6ByrefStringEventDispatcher
        Private Sub New()
        End Sub
        Public Shared Sub Raise(ByVal sender As IVB6Component, ByVal eventName As String, ByRef value As String)
            Dim args() As Object = {value}
            VB6Utils.DispatchEvent(sender, eventName, args)
            value = CStr(args(0))
        End Sub
    End Class

    Public NotInheritable Class VB6CancelEventDispatcher
        Private Sub New()
        End Sub
        Public Shared Sub Raise(ByVal sender As IVB6Component, ByVal eventName As String, ByRef cancel As Boolean)
            Dim args() As Object = {cancel}
            VB6Utils.DispatchEvent(sender, eventName, args)
            cancel = CBool(args(0))
        End Sub
    End Class

    Public NotInheritable Class VB6BooleanEventDispatcher
        Private Sub New()
        End Sub
        Public Shared Sub Raise(ByVal sender As IVB6Component, ByVal eventName As String, ByVal value As Boolean)
            VB6Utils.DispatchEvent(sender, eventName, New Object() {value})
        End Sub
    End Class

    Public NotInheritable Class VB6DTPickerFormatEventDispatcher
        Private Sub New()
        End Sub
        Public Shared Sub Raise(ByVal sender As IVB6Component, ByVal eventName As String, ByVal callbackField As String, ByRef formattedString As String)
            Dim args() As Object = {callbackField, formattedString}
            VB6Utils.DispatchEvent(sender, eventName, args)
            formattedString = CStr(args(1))
        End Sub
    End Class

    Public NotInheritable Class VB6OLECompleteDragEventDispatcher
        Private Sub New()
        End Sub
        Public Shared Sub Raise(ByVal sender As IVB6Component, ByVal eventName As String, ByRef effect As Integer)
            Dim args() As Object = {effect}
            VB6Utils.DispatchEvent(sender, eventName, args)
            effect = CInt(args(0))
        End Sub
    End Class
End Namespace
