' Stand-in for the VB6PDQComm serial control (PDQComm, an MSComm-compatible serial port control with
' file transfer) that retCatapult20 creates from the wrapper assembly ocxw_pdqcom32 (ActiveX driver).
' It talks through System.IO.Ports. COM port n is COMn on Windows and /dev/ttyS(n-1) elsewhere.
' Opening fails the way the control did: error 8002 for a port that does not exist, 8005 for a port
' already open. Received bytes raise OnComm with CommEvent 2 on the UI thread.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.IO.Ports
Imports System.Threading
Imports DeviceStandIns
Imports PdqcommLib

Namespace ocxw_pdqcom32
    ' Response constants of the control that retCatapult20.W40TranslateAndXmit.vb imports; none of them is used.
    Public NotInheritable Class PdqResponses
        Private Sub New()
        End Sub
    End Class

    Public Class VB6PDQComm
        Inherits DeviceControl

        Private Const comEvReceive As Short = 2
        Private Const comEvTransfer As Short = 100
        Private Const XferStopped As Integer = 0
        Private Const XferInProgress As Integer = 2
        Private Const XferAborted As Integer = 6
        Private Const XferFinished As Integer = 7
        Private Const XferTimeOut As Integer = 9
        Private Const CtrlZ As Byte = 26
        Private Const DownloadIdleMs As Integer = 30000

        Private Shared ReadOnly s_Latin1 As System.Text.Encoding = System.Text.Encoding.GetEncoding(28591)
        Private Shared ReadOnly s_OpenPorts As New System.Collections.Generic.HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Private Shared s_LastCommID As Integer

        ''' <summary>The serial port; Nothing when closed or when the line has no modem signals (see OpenPort).</summary>
        Private m_Port As SerialPort
        ''' <summary>The byte stream of the open port; Nothing when closed.</summary>
        Private m_Stream As Stream
        Private m_PortName As String
        Private m_CommID As Integer
        Private m_CommPort As Short = 1
        Private m_Settings As String = "9600,N,8,1"
        Private m_DTREnable As Boolean
        Private m_RTSEnable As Boolean
        Private m_Handshaking As enumHandType
        ''' <summary>
        ''' Only CommEvent 2 (receive) and 100 (transfer) are ever set here, whereas MSComm-style
        ''' controls also report line errors, buffer overruns and changes of CD, CTS, DSR and ring
        ''' through OnComm.
        ''' </summary>
        Private m_CommEvent As Short
        Private ReadOnly m_Input As New System.Text.StringBuilder()
        Private m_XferStatus As Integer
        Private m_XferMessage As String = ""
        Private m_Download As FileStream
        Private m_LastByteTick As Integer
        Private m_Uploading As Boolean

        ''' <summary>Something happened: read CommEvent. Elements of the Comm array dispatch it as Comm_OnComm(Index).</summary>
        Public Event OnComm()

        ''' <summary>
        ''' SThreshold is stored and otherwise ignored, so no send event is ever raised, whereas
        ''' MSComm raises comEvSend when fewer than SThreshold characters remain in the transmit
        ''' buffer.
        ''' </summary>
        Public Property SThreshold As Integer
        Public Property XferCarrierAbort As Boolean
        Public Property XferStatusDialog As Integer
        ''' <summary>
        ''' Only the text file protocol is carried out here: any other value makes Upload and
        ''' Download report XferAborted and then XferStopped without transferring anything, unlike
        ''' the control's own file transfer protocols.
        ''' </summary>
        Public Property XferProtocol As Integer = pdqTextFile

        ''' <summary>
        ''' OutBufferSize is fixed at 4096 here and is only offered to SerialPort.WriteBufferSize,
        ''' whereas MSComm lets OutBufferSize be set while the port is closed.
        ''' </summary>
        Public ReadOnly Property OutBufferSize As Integer = 4096

        Public Property CommPort As Short
            Get
                Return m_CommPort
            End Get
            Set(ByVal value As Short)
                If m_Stream IsNot Nothing Then Err.Raise(8000, Name, "Operation not valid while the port is opened")
                If value < 1 Then Err.Raise(8002, Name, "Invalid port number")
                m_CommPort = value
            End Set
        End Property

        ''' <summary>"baud,parity,data bits,stop bits", e.g. "9600,N,8,1".</summary>
        Public Property Settings As String
            Get
                Return m_Settings
            End Get
            Set(ByVal value As String)
                Using test As New SerialPort()
                    ApplySettings(test, value)
                End Using
                m_Settings = value
                If m_Port IsNot Nothing Then ApplySettings(m_Port, value)
            End Set
        End Property

        Public Property DTREnable As Boolean
            Get
                Return m_DTREnable
            End Get
            Set(ByVal value As Boolean)
                m_DTREnable = value
                If m_Port IsNot Nothing Then ApplyLines(m_Port)
            End Set
        End Property

        Public Property RTSEnable As Boolean
            Get
                Return m_RTSEnable
            End Get
            Set(ByVal value As Boolean)
                m_RTSEnable = value
                If m_Port IsNot Nothing Then ApplyLines(m_Port)
            End Set
        End Property

        Public Property Handshaking As enumHandType
            Get
                Return m_Handshaking
            End Get
            Set(ByVal value As enumHandType)
                If value < enumHandType.pdqNone OrElse value > enumHandType.pdqRTSCTSXOnXOff Then Err.Raise(380, Name, "Invalid property value")
                m_Handshaking = value
                If m_Port IsNot Nothing Then
                    m_Port.Handshake = HandshakeOf(value)
                    ApplyLines(m_Port)
                End If
            End Set
        End Property

        Public Property PortOpen As Boolean
            Get
                Return m_Stream IsNot Nothing
            End Get
            Set(ByVal value As Boolean)
                If value Then
                    OpenPort()
                ElseIf m_Stream IsNot Nothing Then
                    ClosePort()
                End If
            End Set
        End Property

        ''' <summary>Identifier of the open port (0 when closed).</summary>
        Public ReadOnly Property CommID As Integer
            Get
                Return m_CommID
            End Get
        End Property

        Public ReadOnly Property CommEvent As Short
            Get
                Return m_CommEvent
            End Get
        End Property

        ''' <summary>Returns and removes everything received so far, one character per byte.</summary>
        Public ReadOnly Property Input As String
            Get
                SyncLock m_Input
                    Dim s As String = m_Input.ToString()
                    m_Input.Length = 0
                    Return s
                End SyncLock
            End Get
        End Property

        ''' <summary>Sends the string, one byte per character, before returning.</summary>
        Public WriteOnly Property Output As String
            Set(ByVal value As String)
                Dim port As Stream = RequireOpen()
                Dim data() As Byte = s_Latin1.GetBytes(If(value, ""))
                Try
                    port.Write(data, 0, data.Length)
                    port.Flush()
                Catch ex As TimeoutException
                    Err.Raise(8019, Name, "Device busy")
                End Try
            End Set
        End Property

        Public ReadOnly Property OutBufferCount As Integer
            Get
                If m_Port Is Nothing Then Return 0
                Try
                    Return m_Port.BytesToWrite
                Catch ex As Exception
                    Return 0
                End Try
            End Get
        End Property

        ''' <summary>Clear To Send; a line without modem signals (pseudo terminal) reads as held.</summary>
        Public ReadOnly Property CTSHolding As Boolean
            Get
                If m_Stream Is Nothing Then Return False
                If m_Port Is Nothing Then Return True
                Try
                    Return m_Port.CtsHolding
                Catch ex As Exception
                    Return True
                End Try
            End Get
        End Property

        Public ReadOnly Property DSRHolding As Boolean
            Get
                If m_Stream Is Nothing Then Return False
                If m_Port Is Nothing Then Return True
                Try
                    Return m_Port.DsrHolding
                Catch ex As Exception
                    Return True
                End Try
            End Get
        End Property

        ''' <summary>State of the file transfer, reported with CommEvent 100: 0 stopped, 2 in progress,
        ''' 6 aborted, 7 finished, 9 timed out.</summary>
        Public ReadOnly Property XferStatus As Integer
            Get
                Return m_XferStatus
            End Get
        End Property

        Public ReadOnly Property XferMessage As String
            Get
                Return m_XferMessage
            End Get
        End Property

        ''' <summary>Sends the named file (text file protocol: its bytes, then Ctrl-Z).</summary>
        Public WriteOnly Property Upload As String
            Set(ByVal value As String)
                Dim port As Stream = RequireOpen()
                If m_Uploading OrElse m_Download IsNot Nothing Then Err.Raise(8019, Name, "Device busy")
                Dim data() As Byte
                Try
                    If XferProtocol <> pdqTextFile Then Throw New NotSupportedException("Transfer protocol not supported")
                    data = File.ReadAllBytes(value)
                Catch ex As Exception
                    PostXfer(XferAborted, ex.Message)
                    PostXfer(XferStopped, "")
                    Return
                End Try
                m_Uploading = True
                PostXfer(XferInProgress, value)
                Dim t As New Thread(Sub() SendFile(port, data, value))
                t.IsBackground = True
                t.Start()
            End Set
        End Property

        ''' <summary>Receives into the named file until Ctrl-Z (text file protocol).</summary>
        Public WriteOnly Property Download As String
            Set(ByVal value As String)
                RequireOpen()
                If m_Uploading OrElse m_Download IsNot Nothing Then Err.Raise(8019, Name, "Device busy")
                Try
                    If XferProtocol <> pdqTextFile Then Throw New NotSupportedException("Transfer protocol not supported")
                    m_LastByteTick = Environment.TickCount
                    m_Download = New FileStream(value, FileMode.Create, FileAccess.Write)
                Catch ex As Exception
                    PostXfer(XferAborted, ex.Message)
                    PostXfer(XferStopped, "")
                    Return
                End Try
                PostXfer(XferInProgress, value)
            End Set
        End Property

        Private Function RequireOpen() As Stream
            Dim port As Stream = m_Stream
            If port Is Nothing Then Err.Raise(8018, Name, "Operation valid only when the port is open")
            Return port
        End Function

        ''' <summary>The device behind COM port n.</summary>
        Private Shared Function DeviceOf(ByVal n As Integer) As String
            If Environment.OSVersion.Platform = PlatformID.Win32NT Then Return "COM" & n
            Return "/dev/ttyS" & (n - 1)
        End Function

        Private Shared Sub ApplySettings(ByVal sp As SerialPort, ByVal settings As String)
            Dim f() As String = If(settings, "").Split(","c)
            Dim baud As Integer, bits As Integer
            If f.Length <> 4 OrElse Not Integer.TryParse(f(0).Trim(), baud) OrElse baud <= 0 _
               OrElse Not Integer.TryParse(f(2).Trim(), bits) OrElse bits < 4 OrElse bits > 8 Then
                Err.Raise(380, Nothing, "Invalid property value")
            End If
            Dim parity As Parity
            Select Case f(1).Trim().ToUpperInvariant()
                Case "N" : parity = Parity.None
                Case "E" : parity = Parity.Even
                Case "O" : parity = Parity.Odd
                Case "M" : parity = Parity.Mark
                Case "S" : parity = Parity.Space
                Case Else : Err.Raise(380, Nothing, "Invalid property value")
            End Select
            Dim stops As StopBits
            Select Case f(3).Trim()
                Case "1" : stops = StopBits.One
                Case "1.5" : stops = StopBits.OnePointFive
                Case "2" : stops = StopBits.Two
                Case Else : Err.Raise(380, Nothing, "Invalid property value")
            End Select
            sp.BaudRate = baud
            sp.Parity = parity
            sp.DataBits = bits
            sp.StopBits = stops
        End Sub

        Private Shared Function HandshakeOf(ByVal h As enumHandType) As Handshake
            Select Case h
                Case enumHandType.pdqXOnXOff : Return Handshake.XOnXOff
                Case enumHandType.pdqRTSCTS : Return Handshake.RequestToSend
                Case enumHandType.pdqRTSCTSXOnXOff : Return Handshake.RequestToSendXOnXOff
                Case Else : Return Handshake.None
            End Select
        End Function

        ''' <summary>Sets DTR, and RTS unless RTS/CTS handshaking drives it. A line without modem signals
        ''' (a pseudo terminal) refuses them, which is ignored.</summary>
        Private Sub ApplyLines(ByVal sp As SerialPort)
            Try
                sp.DtrEnable = m_DTREnable
                If sp.Handshake = Handshake.None OrElse sp.Handshake = Handshake.XOnXOff Then sp.RtsEnable = m_RTSEnable
            Catch ex As IOException
            End Try
        End Sub

        ''' <summary>Opens the port. Mono's SerialPort refuses a line without modem signals (a pseudo
        ''' terminal, as used to stand for a device): such a line is opened as a plain byte stream.</summary>
        Private Sub OpenPort()
            If m_Stream IsNot Nothing Then Err.Raise(8005, Name, "Port already open")
            Dim device As String = DeviceOf(m_CommPort)
            Dim windows As Boolean = Environment.OSVersion.Platform = PlatformID.Win32NT
            If Not windows AndAlso Not File.Exists(device) Then Err.Raise(8002, Name, "Invalid port number")
            SyncLock s_OpenPorts
                If s_OpenPorts.Contains(device) Then Err.Raise(8005, Name, "Port already open")
            End SyncLock
            Dim sp As New SerialPort(device)
            ApplySettings(sp, m_Settings)
            sp.Handshake = HandshakeOf(m_Handshaking)
            sp.ReadTimeout = 200
            sp.WriteTimeout = 10000
            Try
                sp.WriteBufferSize = OutBufferSize
            Catch ex As Exception
                ' Some runtimes keep their own buffer size.
            End Try
            Dim port As Stream = Nothing
            Try
                sp.Open()
                ApplyLines(sp)
                port = sp.BaseStream
            Catch ex As UnauthorizedAccessException
                Err.Raise(8005, Name, "Port already open: " & ex.Message)
            Catch ex As IOException When Not windows
                sp = Nothing
            Catch ex As Exception
                Err.Raise(8002, Name, "Invalid port number: " & ex.Message)
            End Try
            If port Is Nothing Then
                Try
                    port = New FileStream(device, FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite, 1)
                Catch ex As UnauthorizedAccessException
                    Err.Raise(8005, Name, "Port already open: " & ex.Message)
                Catch ex As Exception
                    Err.Raise(8002, Name, "Invalid port number: " & ex.Message)
                End Try
            End If
            SyncLock s_OpenPorts
                s_OpenPorts.Add(device)
            End SyncLock
            SyncLock m_Input
                m_Input.Length = 0
            End SyncLock
            m_PortName = device
            m_CommID = Interlocked.Increment(s_LastCommID)
            m_Port = sp
            m_Stream = port
            Dim reader As New Thread(Sub() ReadLoop(port))
            reader.IsBackground = True
            reader.Start()
        End Sub

        Private Sub ClosePort()
            Dim port As Stream = m_Stream
            m_Stream = Nothing
            m_Port = Nothing
            m_CommID = 0
            SyncLock s_OpenPorts
                s_OpenPorts.Remove(m_PortName)
            End SyncLock
            If EndDownload() Then
                PostXfer(XferAborted, "Port closed")
                PostXfer(XferStopped, "")
            End If
            Try
                port.Dispose()
            Catch ex As Exception
                ' Already gone.
            End Try
        End Sub

        ''' <summary>Background reader: received bytes go to the download file or to Input.</summary>
        Private Sub ReadLoop(ByVal port As Stream)
            Dim buf(4095) As Byte
            Do While m_Stream Is port
                Dim n As Integer
                Try
                    n = port.Read(buf, 0, buf.Length)
                Catch ex As TimeoutException
                    n = 0
                Catch ex As Exception
                    Exit Do
                End Try
                If m_Stream IsNot port Then Exit Do
                If m_Download IsNot Nothing Then
                    ReceiveDownload(buf, n)
                ElseIf n > 0 Then
                    SyncLock m_Input
                        m_Input.Append(s_Latin1.GetString(buf, 0, n))
                    End SyncLock
                    ' An OnComm with CommEvent 2 follows every read that brings data, and there is
                    ' no RThreshold, whereas MSComm raises receive events only when RThreshold is
                    ' above zero and at least that many characters are waiting.
                    Post(AddressOf RaiseReceive)
                End If
            Loop
        End Sub

        Private Sub RaiseReceive()
            SyncLock m_Input
                If m_Input.Length = 0 Then Return
            End SyncLock
            m_CommEvent = comEvReceive
            RaiseEvent OnComm()
        End Sub

        Private Sub ReceiveDownload(ByVal buf() As Byte, ByVal n As Integer)
            Dim fs As FileStream = m_Download
            If fs Is Nothing Then Return
            If n = 0 Then
                If Environment.TickCount - m_LastByteTick > DownloadIdleMs AndAlso EndDownload() Then
                    PostXfer(XferTimeOut, "No data for " & (DownloadIdleMs \ 1000) & " s")
                    PostXfer(XferStopped, "")
                End If
                Return
            End If
            m_LastByteTick = Environment.TickCount
            Dim eof As Integer = Array.IndexOf(buf, CtrlZ, 0, n)
            Try
                fs.Write(buf, 0, If(eof >= 0, eof, n))
            Catch ex As IOException
                If EndDownload() Then
                    PostXfer(XferAborted, ex.Message)
                    PostXfer(XferStopped, "")
                End If
                Return
            End Try
            If eof >= 0 AndAlso EndDownload() Then
                PostXfer(XferFinished, "")
                PostXfer(XferStopped, "")
            End If
        End Sub

        ''' <summary>Closes the download file; False when no download was running.</summary>
        Private Function EndDownload() As Boolean
            Dim fs As FileStream = Interlocked.Exchange(m_Download, Nothing)
            If fs Is Nothing Then Return False
            fs.Dispose()
            Return True
        End Function

        Private Sub SendFile(ByVal port As Stream, ByVal data() As Byte, ByVal fileName As String)
            Try
                port.Write(data, 0, data.Length)
                If data.Length = 0 OrElse data(data.Length - 1) <> CtrlZ Then port.Write(New Byte() {CtrlZ}, 0, 1)
                port.Flush()
                PostXfer(XferFinished, fileName)
            Catch ex As Exception
                PostXfer(XferAborted, ex.Message)
            Finally
                m_Uploading = False
            End Try
            PostXfer(XferStopped, "")
        End Sub

        ''' <summary>Reports a transfer state through OnComm (CommEvent 100) on the UI thread.</summary>
        Private Sub PostXfer(ByVal status As Integer, ByVal message As String)
            Post(Sub()
                     m_XferStatus = status
                     m_XferMessage = message
                     m_CommEvent = comEvTransfer
                     RaiseEvent OnComm()
                 End Sub)
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing AndAlso m_Stream IsNot Nothing Then ClosePort()
            MyBase.Dispose(disposing)
        End Sub
    End Class
End Namespace
