' Stand-in for the TCP socket control ITCP (and its TcpFactory) that retCatapult20 creates from the
' wrapper assembly ocxw_pttcp32 (ActiveX driver). It connects, sends and receives through
' System.Net.Sockets and raises OnConnect, OnRecv, OnSend and OnException on the UI thread.
Option Strict Off
Option Explicit On

Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports DeviceStandIns

Namespace ocxw_pttcp32

    ''' <summary>The socket control as the designer and the code see it.</summary>
    Public Interface ITCP
        Property Name As String
        Property Location As Point
        Property Font As Font
        ''' <summary>Local address to bind; "" for any.</summary>
        Property LocalDotAddr As String
        Property RemotePort As Integer
        Sub Connect(ByVal Host As String)
        Sub Close(Optional ByVal Force As Boolean = False)
        Event OnConnect(ByVal sRemoteDotAddr As String, ByVal sSessionDotAddr As String, ByVal nSessionPort As Integer, ByVal sLocalName As String)
        Event OnException(ByVal nErrorCode As Short, ByVal sErrorDesc As String)
        Event OnRecv(ByVal vRecvData As Object)
        Event OnSend(ByVal nDataTag As Integer)
    End Interface

    Public NotInheritable Class TcpFactory
        Private Sub New()
        End Sub

        Public Shared Function CreateTcp() As ITCP
            Return New VB6TcpSocket()
        End Function
    End Class

    ''' <summary>A TCP client socket. Data is text, one character per byte.</summary>
    Public Class VB6TcpSocket
        Inherits DeviceControl
        Implements ITCP

        Private Shared ReadOnly s_Latin1 As System.Text.Encoding = System.Text.Encoding.GetEncoding(28591)

        Private m_Client As TcpClient
        Private m_SendTag As Integer

        Public Event OnConnect(ByVal sRemoteDotAddr As String, ByVal sSessionDotAddr As String, ByVal nSessionPort As Integer, ByVal sLocalName As String) Implements ITCP.OnConnect
        Public Event OnException(ByVal nErrorCode As Short, ByVal sErrorDesc As String) Implements ITCP.OnException
        Public Event OnRecv(ByVal vRecvData As Object) Implements ITCP.OnRecv
        Public Event OnSend(ByVal nDataTag As Integer) Implements ITCP.OnSend

        Public Property LocalDotAddr As String = "" Implements ITCP.LocalDotAddr
        Public Property RemotePort As Integer Implements ITCP.RemotePort

        Private Property ITCP_Name As String Implements ITCP.Name
            Get
                Return Name
            End Get
            Set(ByVal value As String)
                Name = value
            End Set
        End Property

        Private Property ITCP_Location As Point Implements ITCP.Location
            Get
                Return Location
            End Get
            Set(ByVal value As Point)
                Location = value
            End Set
        End Property

        Private Property ITCP_Font As Font Implements ITCP.Font
            Get
                Return Font
            End Get
            Set(ByVal value As Font)
                Font = value
            End Set
        End Property

        ''' <summary>Starts connecting to Host:RemotePort; OnConnect or OnException follows.</summary>
        Public Sub Connect(ByVal Host As String) Implements ITCP.Connect
            Close(True)
            Dim client As TcpClient
            Try
                If String.IsNullOrEmpty(LocalDotAddr) Then
                    client = New TcpClient()
                Else
                    client = New TcpClient(New IPEndPoint(IPAddress.Parse(LocalDotAddr), 0))
                End If
            Catch ex As Exception
                PostException(ex)
                Return
            End Try
            m_Client = client
            Dim port As Integer = RemotePort
            Dim t As New Thread(Sub() Run(client, Host, port))
            t.IsBackground = True
            t.Start()
        End Sub

        ''' <summary>Connects, reports it, then reads until the connection ends.</summary>
        Private Sub Run(ByVal client As TcpClient, ByVal host As String, ByVal port As Integer)
            Try
                client.Connect(host, port)
                Dim remote As IPEndPoint = CType(client.Client.RemoteEndPoint, IPEndPoint)
                Dim local As IPEndPoint = CType(client.Client.LocalEndPoint, IPEndPoint)
                Dim localName As String = Dns.GetHostName()
                Post(Sub()
                         If m_Client Is client Then RaiseEvent OnConnect(remote.Address.ToString(), local.Address.ToString(), local.Port, localName)
                     End Sub)
                Dim stream As NetworkStream = client.GetStream()
                Dim buf(4095) As Byte
                Do
                    Dim n As Integer = stream.Read(buf, 0, buf.Length)
                    If n <= 0 Then Throw New SocketException(CInt(SocketError.ConnectionReset))
                    Dim data As String = s_Latin1.GetString(buf, 0, n)
                    Post(Sub()
                             If m_Client Is client Then RaiseEvent OnRecv(data)
                         End Sub)
                Loop
            Catch ex As Exception
                If m_Client Is client Then PostException(ex, client)
            End Try
        End Sub

        Private Sub PostException(ByVal ex As Exception, Optional ByVal client As TcpClient = Nothing)
            Dim code As Integer = -1
            Dim se As SocketException = TryCast(If(TryCast(ex, SocketException), ex.InnerException), SocketException)
            If se IsNot Nothing Then code = se.ErrorCode
            If code < Short.MinValue OrElse code > Short.MaxValue Then code = -1
            Dim message As String = ex.Message
            Post(Sub()
                     If m_Client Is client Then RaiseEvent OnException(CShort(code), message)
                 End Sub)
        End Sub

        ''' <summary>Sends Data (one byte per character); OnSend follows, or OnException.</summary>
        Public Sub SendNoResponse(ByVal Data As String)
            Dim client As TcpClient = m_Client
            If client Is Nothing OrElse Not client.Connected Then
                PostException(New SocketException(CInt(SocketError.NotConnected)), client)
                Return
            End If
            Try
                Dim bytes() As Byte = s_Latin1.GetBytes(If(Data, ""))
                client.GetStream().Write(bytes, 0, bytes.Length)
            Catch ex As Exception
                PostException(ex, client)
                Return
            End Try
            m_SendTag += 1
            Dim tag As Integer = m_SendTag
            Post(Sub()
                     If m_Client Is client Then RaiseEvent OnSend(tag)
                 End Sub)
        End Sub

        ''' <summary>Closes the connection; events still queued for it are dropped. May be called from
        ''' inside this control's own event handlers.</summary>
        Public Sub Close(Optional ByVal Force As Boolean = False) Implements ITCP.Close
            Dim client As TcpClient = Interlocked.Exchange(m_Client, Nothing)
            If client Is Nothing Then Return
            Try
                If Force Then client.Client.LingerState = New LingerOption(True, 0)
            Catch ex As Exception
                ' Not connected yet.
            End Try
            client.Close()
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then Close(True)
            MyBase.Dispose(disposing)
        End Sub
    End Class
End Namespace
