' Stand-in for the VB6 migration support library CodeArchitects.VB6Library (not available here).
' VB6MSComm: the MSComm serial port control on System.IO.Ports.SerialPort. CommPort n is COMn on
' Windows and /dev/ttyS(n-1) elsewhere. Errors are the MSComm ones: 8002 invalid port number, 8005
' port already open, 8018 port not open, 380 invalid setting.
Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports System.IO.Ports
Imports System.Threading

Public Class VB6MSComm
    Inherits Component
    Implements IVB6Component

    Private m_Port As SerialPort
    Private m_CommPort As Short = 1
    Private m_Settings As String = "9600,N,8,1"
    Private m_Handshaking As Integer
    Private m_DTREnable As Boolean
    Private m_RTSEnable As Boolean
    Private m_RThreshold As Short
    Private m_SThreshold As Short
    Private m_CommEvent As Short
    Private m_Context As SynchronizationContext

    ''' <summary>VB6 OnComm: CommEvent tells what happened (2 = data received at RThreshold).</summary>
    Public Event OnComm As EventHandler

    Public Property Name As String Implements IVB6Component.Name

    Public Property Name6 As String
        Get
            Return Name
        End Get
        Set(ByVal value As String)
            Name = value
        End Set
    End Property

    ''' <summary>The form or user control that owns the control.</summary>
    Public Property ParentForm As Object

    ''' <summary>Index in its control array; -1 when not in one.</summary>
    Public Property Index As Short = -1

    Public Property CommPort As Short
        Get
            Return m_CommPort
        End Get
        Set(ByVal value As Short)
            If value < 1 Then Err.Raise(8002, , "Invalid port number")
            If PortOpen Then Err.Raise(8005, , "Port already open")
            m_CommPort = value
        End Set
    End Property

    ''' <summary>"baud,parity,data,stop", e.g. "9600,N,8,1".</summary>
    Public Property Settings As String
        Get
            Return m_Settings
        End Get
        Set(ByVal value As String)
            Dim baud As Integer, parity As Parity, bits As Integer, stops As StopBits
            If Not ParseSettings(value, baud, parity, bits, stops) Then Err.Raise(380, , "Invalid property value")
            m_Settings = value
            If m_Port IsNot Nothing Then ApplySettings(m_Port)
        End Set
    End Property

    ''' <summary>0 none, 1 XOn/XOff, 2 RTS/CTS, 3 both.</summary>
    Public Property Handshaking As Integer
        Get
            Return m_Handshaking
        End Get
        Set(ByVal value As Integer)
            If value < 0 OrElse value > 3 Then Err.Raise(380, , "Invalid property value")
            m_Handshaking = value
            If m_Port IsNot Nothing Then m_Port.Handshake = CType(value, Handshake)
        End Set
    End Property

    Public Property DTREnable As Boolean
        Get
            Return m_DTREnable
        End Get
        Set(ByVal value As Boolean)
            m_DTREnable = value
            If m_Port IsNot Nothing Then m_Port.DtrEnable = value
        End Set
    End Property

    Public Property RTSEnable As Boolean
        Get
            Return m_RTSEnable
        End Get
        Set(ByVal value As Boolean)
            m_RTSEnable = value
            If m_Port IsNot Nothing AndAlso m_Handshaking < 2 Then m_Port.RtsEnable = value
        End Set
    End Property

    ''' <summary>Received bytes that raise OnComm(comEvReceive); 0 = no receive events.</summary>
    Public Property RThreshold As Short
        Get
            Return m_RThreshold
        End Get
        Set(ByVal value As Short)
            m_RThreshold = value
        End Set
    End Property

    ''' <summary>Send threshold (comEvSend); kept.</summary>
    Public Property SThreshold As Short
        Get
            Return m_SThreshold
        End Get
        Set(ByVal value As Short)
            ' The value is only stored here and no code in this stub ever raises OnComm with
            ' CommEvent 1 (comEvSend), unlike MSComm, which fires that event when the transmit
            ' buffer drops below SThreshold characters.
            m_SThreshold = value
        End Set
    End Property

    Public ReadOnly Property CommEvent As Short
        Get
            Return m_CommEvent
        End Get
    End Property

    Public ReadOnly Property CTSHolding As Boolean
        Get
            Return m_Port IsNot Nothing AndAlso m_Port.IsOpen AndAlso m_Port.CtsHolding
        End Get
    End Property

    Public ReadOnly Property DSRHolding As Boolean
        Get
            Return m_Port IsNot Nothing AndAlso m_Port.IsOpen AndAlso m_Port.DsrHolding
        End Get
    End Property

    ''' <summary>The handle (file descriptor) of the open port; -1 when closed.</summary>
    Public ReadOnly Property CommID As Integer
        Get
            If Not PortOpen Then Return -1
            Dim s As Object = m_Port.BaseStream
            For Each fname As String In New String() {"fd", "_handle", "handle"}
                Dim f As Reflection.FieldInfo = s.GetType().GetField(fname, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public)
                If f Is Nothing Then Continue For
                Dim v As Object = f.GetValue(s)
                If TypeOf v Is Runtime.InteropServices.SafeHandle Then Return VB6Twips.HandleToInt(DirectCast(v, Runtime.InteropServices.SafeHandle).DangerousGetHandle())
                If TypeOf v Is IntPtr Then Return VB6Twips.HandleToInt(CType(v, IntPtr))
                If TypeOf v Is Integer Then Return CInt(v)
            Next
            Return -1
        End Get
    End Property

    ''' <summary>True opens the port (8002 no such port, 8005 already open); False closes it.</summary>
    Public Property PortOpen As Boolean
        Get
            Return m_Port IsNot Nothing AndAlso m_Port.IsOpen
        End Get
        Set(ByVal value As Boolean)
            If value Then
                OpenPort()
            Else
                ClosePort()
            End If
        End Set
    End Property

    ''' <summary>Reads and empties the receive buffer, one character per byte.</summary>
    Public ReadOnly Property Input As Object
        Get
            If Not PortOpen Then Err.Raise(8018, , "Operation valid only when the port is open")
            ' This stub always takes every waiting byte, unlike MSComm, whose Input returns at
            ' most InputLen characters when InputLen is nonzero and the whole buffer only when
            ' InputLen is 0.
            Dim n As Integer = m_Port.BytesToRead
            If n <= 0 Then Return ""
            Dim b(n - 1) As Byte
            n = m_Port.Read(b, 0, n)
            Dim sb As New Text.StringBuilder(n)
            For i As Integer = 0 To n - 1
                sb.Append(ChrW(b(i)))
            Next
            Return sb.ToString()
        End Get
    End Property

    ''' <summary>Sends a string (one byte per character) or a Byte array.</summary>
    Public WriteOnly Property Output As Object
        Set(ByVal value As Object)
            If Not PortOpen Then Err.Raise(8018, , "Operation valid only when the port is open")
            Dim b() As Byte
            If TypeOf value Is Byte() Then
                b = DirectCast(value, Byte())
            Else
                Dim s As String = If(value Is Nothing, "", CStr(value))
                ReDim b(s.Length - 1)
                For i As Integer = 0 To s.Length - 1
                    b(i) = CByte(AscW(s(i)) And &HFF)
                Next
            End If
            If b.Length > 0 Then m_Port.Write(b, 0, b.Length)
        End Set
    End Property

    Private Function DeviceName() As String
        If IO.Path.DirectorySeparatorChar = "\"c Then Return "COM" & m_CommPort
        Return "/dev/ttyS" & (m_CommPort - 1)
    End Function

    Private Sub OpenPort()
        If PortOpen Then Err.Raise(8005, , "Port already open")
        Dim dev As String = DeviceName()
        If IO.Path.DirectorySeparatorChar <> "\"c AndAlso Not IO.File.Exists(dev) Then Err.Raise(8002, , "Invalid port number")
        Dim port As New SerialPort(dev)
        ApplySettings(port)
        port.Handshake = CType(m_Handshaking, Handshake)
        port.DtrEnable = m_DTREnable
        If m_Handshaking < 2 Then port.RtsEnable = m_RTSEnable
        port.ReadTimeout = SerialPort.InfiniteTimeout
        Try
            port.Open()
        Catch ex As UnauthorizedAccessException
            port.Dispose()
            Err.Raise(8005, , "Port already open")
        Catch ex As Exception When TypeOf ex Is IO.IOException OrElse TypeOf ex Is ArgumentException OrElse TypeOf ex Is InvalidOperationException
            port.Dispose()
            Err.Raise(8002, , "Invalid port number")
        End Try
        m_Context = SynchronizationContext.Current
        m_Port = port
        AddHandler port.DataReceived, AddressOf Port_DataReceived
        AddHandler port.PinChanged, AddressOf Port_PinChanged
        AddHandler port.ErrorReceived, AddressOf Port_ErrorReceived
    End Sub

    Private Sub ClosePort()
        Dim port As SerialPort = m_Port
        m_Port = Nothing
        If port Is Nothing Then Return
        RemoveHandler port.DataReceived, AddressOf Port_DataReceived
        RemoveHandler port.PinChanged, AddressOf Port_PinChanged
        RemoveHandler port.ErrorReceived, AddressOf Port_ErrorReceived
        Try
            If port.IsOpen Then port.Close()
        Finally
            port.Dispose()
        End Try
    End Sub

    Private Sub ApplySettings(ByVal port As SerialPort)
        Dim baud As Integer, parity As Parity, bits As Integer, stops As StopBits
        ParseSettings(m_Settings, baud, parity, bits, stops)
        port.BaudRate = baud
        port.Parity = parity
        port.DataBits = bits
        port.StopBits = stops
    End Sub

    Private Shared Function ParseSettings(ByVal s As String, ByRef baud As Integer, ByRef parity As Parity, ByRef bits As Integer, ByRef stops As StopBits) As Boolean
        If s Is Nothing Then Return False
        Dim p() As String = s.Split(","c)
        If p.Length <> 4 Then Return False
        If Not Integer.TryParse(p(0).Trim(), baud) OrElse baud <= 0 Then Return False
        Select Case p(1).Trim().ToUpperInvariant()
            Case "N" : parity = Parity.None
            Case "E" : parity = Parity.Even
            Case "O" : parity = Parity.Odd
            Case "M" : parity = Parity.Mark
            Case "S" : parity = Parity.Space
            Case Else : Return False
        End Select
        If Not Integer.TryParse(p(2).Trim(), bits) OrElse bits < 4 OrElse bits > 8 Then Return False
        Select Case p(3).Trim()
            Case "1" : stops = StopBits.One
            Case "1.5" : stops = StopBits.OnePointFive
            Case "2" : stops = StopBits.Two
            Case Else : Return False
        End Select
        Return True
    End Function

    Private Sub Port_DataReceived(ByVal sender As Object, ByVal e As SerialDataReceivedEventArgs)
        If m_RThreshold <= 0 Then Return
        Dim port As SerialPort = m_Port
        If port Is Nothing OrElse Not port.IsOpen OrElse port.BytesToRead < m_RThreshold Then Return
        Raise(2)
    End Sub

    Private Sub Port_PinChanged(ByVal sender As Object, ByVal e As SerialPinChangedEventArgs)
        Select Case e.EventType
            Case SerialPinChange.CtsChanged : Raise(3)
            Case SerialPinChange.DsrChanged : Raise(4)
            Case SerialPinChange.CDChanged : Raise(5)
            Case SerialPinChange.Ring : Raise(6)
            Case SerialPinChange.Break : Raise(1001)
        End Select
    End Sub

    Private Sub Port_ErrorReceived(ByVal sender As Object, ByVal e As SerialErrorReceivedEventArgs)
        Select Case e.EventType
            Case SerialError.Frame : Raise(1004)
            Case SerialError.Overrun : Raise(1006)
            Case SerialError.RXOver : Raise(1008)
            Case SerialError.RXParity : Raise(1009)
            Case SerialError.TXFull : Raise(1010)
        End Select
    End Sub

    ''' <summary>Sets CommEvent and raises OnComm on the thread that opened the port (the UI thread).</summary>
    Private Sub Raise(ByVal commEvent As Short)
        Dim ctx As SynchronizationContext = m_Context
        Dim fire As SendOrPostCallback =
            Sub(state As Object)
                If m_Port Is Nothing Then Return
                m_CommEvent = commEvent
                RaiseEvent OnComm(Me, EventArgs.Empty)
            End Sub
        If ctx IsNot Nothing Then
            ctx.Post(fire, Nothing)
        Else
            fire(Nothing)
        End If
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then ClosePort()
        MyBase.Dispose(disposing)
    End Sub
End Class
