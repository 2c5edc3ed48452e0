Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.Net
Imports System.Net.Sockets
Imports CodeArchitects.VB6Library
Imports lib_3libbase

Partial Public Class retCatapult20 ' 3RET20 - Hardware communication methods
    Inherits CodeArchitects.VB6Library.VB6UserControl

#Region "INSTANTIATED OBJECTS"

    ' Comm contains local copies of the object so they can be instantiated at runtime

#End Region

#Region "TRIAD VARIABLES"

    '*******************************************************************
    '*  TRIAD VARIABLES - One entry in these tables for each COM port  *
    '*******************************************************************

#Region "Com Control Handle"

    'TMCOM holds the com (serial) port handles

#End Region

#Region "Check Draw Stuff"

#End Region

#Region "Rec Printer Stuff"

#End Region

#Region "Customer Display Stuff"

#End Region

#End Region

#Region "APP CONSTANTS"

    'App Type Constants
#End Region

#Region "TCP RECMON CONSTANTS"

    Private Const smTCP_STATE_CONNECTING As String = "connecting"
    Private Const smTCP_STATE_IDLE As String = "idle"
    Private Const smTCP_STATE_SENDING As String = "sending"
    Private Const smTCP_STATE_DISCONNECTED As String = "disconnected"

#End Region

#Region "CASH DRAWER FUNCTIONS"

    '***************************************************************
    '*  TCP/IP CASH DRAWER STUFF                                   *
    '***************************************************************

    'Purpose  : Open connection to the cash drawer controller box
    'Inputs   :
    '           lDrawerNumber - Cash drawer to connect
    'Outputs  : True if connect occurs
    'Called by: p_TcpipCashDrawer
    Private Function p_bTcpCashDrawerConnect(ByRef lDrawerNumber As Integer) As Boolean
        Dim tcpCashDrawer As Object
        Static lConnectStart As Integer
        Try
            p_bTcpCashDrawerConnect = False
            ' Only TCP/IP drawers are reached over TCP. Every other type returns False without
            ' connecting.
            If tmCashDrawer(lDrawerNumber).lIntType <> lmINT_TCPIP Then
            Else
                Call p_LogMsg("p_bTcpCashDrawerConnect", "Connecting to cash drawer #" & lDrawerNumber)
                ' Pending events are pumped before the socket is reused, so earlier events are
                ' handled first.
                VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.COMdoEvents(1)
                If lDrawerNumber = 1 Then
                    tcpCashDrawer = TcpCash1
                Else
                    tcpCashDrawer = TcpCash2
                End If
                tcpCashDrawer.RemotePort = tmCashDrawer(lDrawerNumber).sPort
                tmCashDrawer(lDrawerNumber).sTcpState = smTCP_STATE_CONNECTING
                tcpCashDrawer.Connect(tmCashDrawer(lDrawerNumber).sIpAddress)
                lConnectStart = GetTickCount()
                ' The loop ends only when sTcpState leaves connecting. If it is still connecting
                ' after lTcpConnectDelay ms, it is forced to disconnected and the socket is
                ' closed, so the function returns False.
                Do While tmCashDrawer(lDrawerNumber).sTcpState = smTCP_STATE_CONNECTING
                    If GetTickCount() > lConnectStart + tmCashDrawer(lDrawerNumber).lTcpConnectDelay Then
                        tmCashDrawer(lDrawerNumber).sTcpState = smTCP_STATE_DISCONNECTED
                        tcpCashDrawer.Close(True)
                    Else
                        VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.COMdoEvents(1)
                    End If
                Loop
                ' True only when the connection reached idle. A timeout or any other state gives
                ' False.
                p_bTcpCashDrawerConnect = (tmCashDrawer(lDrawerNumber).sTcpState = smTCP_STATE_IDLE)
                Call p_LogMsg("p_bTcpCashDrawerConnect", "Connect = " & VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.sCOMcstrFromBool(p_bTcpCashDrawerConnect))
            End If
        Catch ex As Exception
            Call frmError.Warning("retCatapult20.p_bTcpCashDrawerConnect", Err.Number, "Oops!") ' We shouldn't get any errors.
            ' but we'll leave this here in case we
            ' do (we will log them).
        End Try
    End Function

    'Purpose  : Init TCP/IP cash drawer
    'Inputs   :
    '           lDrawerNumber - Drawer number (1 or 2)
    'Outputs  :
    'Called by: p_OpenCashDrawer
    Private Sub p_TcpipCashDrawerInit(ByVal lDrawerNumber As Integer)
        Dim sMsg As String = ""
        Try
            Call p_LogMsg("p_OpenCashDrawerTcpip", "Opening cash drawer #" & lDrawerNumber)
            ' The buzzer setting is sent once per connect, and the connection is closed straight
            ' after. No drawer connection is held open between calls.
            If p_bTcpCashDrawerConnect(lDrawerNumber) Then
                If tmCashDrawer(lDrawerNumber).bBuzzEnabled Then
                    sMsg = tmCashDrawer(lDrawerNumber).sBuzzEnable
                Else
                    sMsg = tmCashDrawer(lDrawerNumber).sBuzzKill
                End If
                p_TcpCashDrawerSend(lDrawerNumber, sMsg)
                p_TcpCashDrawerDisconnect(lDrawerNumber)
            End If
        Catch ex As Exception
            Call frmError.Warning("retCatapult20.p_TcpipCashDrawerInit", Err.Number, "Oops!") ' We shouldn't get any errors.
            ' but we'll leave this here in case we
            ' do (we will log them).
        End Try
    End Sub

    'Purpose  : Close connection to the cash drawer controller box
    'Inputs   :
    '           lDrawerNumber - Cash drawer to connect
    'Outputs  :
    'Called by: p_TcpipCashDrawer
    '           p_OpenCashDrawer
    Private Sub p_TcpCashDrawerDisconnect(ByRef lDrawerNumber As Integer)
        Try
            If tmCashDrawer(lDrawerNumber).lIntType <> lmINT_TCPIP Then
            Else
                Call p_LogMsg("p_TcpCashDrawerDisconnect", "Disconnecting drawer #" & lDrawerNumber)
                ' A drawer whose connect timed out was already closed there, so Close is not
                ' called twice.
                If tmCashDrawer(lDrawerNumber).sTcpState <> smTCP_STATE_DISCONNECTED Then

                    If lDrawerNumber = 1 Then
                        TcpCash1.Close()
                    Else
                        TcpCash2.Close()
                    End If
                    VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.COMdoEvents(1)
                    ' The state is forced to disconnected after closing, so a later connect starts
                    ' from a known state.
                    tmCashDrawer(lDrawerNumber).sTcpState = smTCP_STATE_DISCONNECTED
                End If
            End If
        Catch ex As Exception
            Call frmError.Warning("retCatapult20.p_TcpRecMonDisconnect", Err.Number, "Oops!") ' We shouldn't get any errors.
            ' but we'll leave this here in case we
            ' do (we will log them).
        End Try
    End Sub

    'Purpose  : Send a string to an TCP/IP cash drawer
    'Inputs   :
    '           lDrawerNumber - Cash drawer number (1 or 2)
    '           sMsg - string to be sent
    'Outputs  :
    'Called by: p_TcpipCashDrawerInit
    Private Sub p_TcpCashDrawerSend(ByRef lDrawerNumber As Integer, ByVal sMsg As String)
        Dim lSendStart As Integer

        Try
            ' A message is sent only when the drawer is idle. A drawer that is disconnected or
            ' still sending silently drops it.
            If tmCashDrawer(lDrawerNumber).lIntType <> lmINT_TCPIP Then
            ElseIf tmCashDrawer(lDrawerNumber).sTcpState <> smTCP_STATE_IDLE Then
            Else
                Call p_LogMsg("p_TcpCashDrawersend", "Sending tp drawer #" & lDrawerNumber & ": " & sMsg)

                lSendStart = GetTickCount()

                tmCashDrawer(lDrawerNumber).sTcpState = smTCP_STATE_SENDING
                If lDrawerNumber = 1 Then
                    CObj(TcpCash1).SendNoResponse(sMsg)
                Else
                    CObj(TcpCash2).SendNoResponse(sMsg)
                End If

                ' Waits up to 5000 ms for the state to leave sending. For example, with lSendStart
                ' = 1000 it gives up once the tick count passes 6000. It then resets to idle so
                ' later sends are not blocked.
                Do While tmCashDrawer(lDrawerNumber).sTcpState = smTCP_STATE_SENDING
                    If GetTickCount() > lSendStart + 5000 Then
                        tmCashDrawer(lDrawerNumber).sTcpState = smTCP_STATE_IDLE
                    Else
                        VB6Methods.DoEvents6()
                    End If
                Loop

            End If
        Catch ex As Exception
            Call frmError.Warning("retCatapult20.p_TcpRecMonDisconnect", Err.Number, "Oops!") ' We shouldn't get any errors.
            ' but we'll leave this here in case we
            ' do (we will log them).
        End Try

    End Sub

#End Region

#Region "TCP/IP REC MON FUNCTIONS"

    Private Sub p_TcpRecMonConnectCallBack(ByVal ar As IAsyncResult)
        ' BeginConnect runs this callback on a thread-pool thread. The state it sets is what the
        ' polling loop in p_TcpRecMonConnect waits on.
        If omSocket.Connected Then
            'Confirm that Connect has Completed
            Try
                omSocket.EndConnect(ar)
                smTcpRecMonState = smTCP_STATE_IDLE
                bmTcpRecMonOpen = True
            Catch ex As System.Exception
                smTcpRecMonState = smTCP_STATE_DISCONNECTED
                bmTcpRecMonOpen = False
            End Try

        Else
            smTcpRecMonState = smTCP_STATE_DISCONNECTED
            bmTcpRecMonOpen = False
        End If

    End Sub


    ''' <summary>
    ''' UTF-8 encoding means any non-ASCII character is sent as more than one byte.
    ''' </summary>
    Private Function StrToByteArray(ByVal str As String) As Byte()

        Dim encoding As New System.Text.UTF8Encoding()
        Return encoding.GetBytes(str)
    End Function

    'Purpose  : TCP/IP connect to the receipt monitor
    'Outputs  :
    'Called by: p_TcpRecMonWrite
    Private Sub p_TcpRecMonConnect()
        Static lRecMonConnectStart As Integer
        Try
            If Not bmTcpRecMon Then
            Else
                VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.COMdoEvents(1)
                If VisualBasic6_Support.lib_3libbase_clsBaseCONST_DefInstance.bgBASE_IS_DOT_NET() Then
                    Try
                        smTcpRecMonState = smTCP_STATE_CONNECTING
                        ' smTcpRecMonHost must be a literal IP address. A host name makes Parse
                        ' throw, and the second Catch turns that into the disconnected state.
                        Dim oIpAddress As IPAddress = System.Net.IPAddress.Parse(smTcpRecMonHost)
                        Dim remoteEP As New IPEndPoint(oIpAddress, lmTcpRecMonPort)
                        omSocket = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)

                        omSocket.BeginConnect(remoteEP, New AsyncCallback(AddressOf p_TcpRecMonConnectCallBack), omSocket)

                    Catch ex As SocketException
                        smTcpRecMonState = smTCP_STATE_DISCONNECTED
                        bmTcpRecMonOpen = False
                    Catch ex As Exception
                        smTcpRecMonState = smTCP_STATE_DISCONNECTED
                        bmTcpRecMonOpen = False
                    End Try
                Else
                    TCP.RemotePort = lmTcpRecMonPort
                    smTcpRecMonState = smTCP_STATE_CONNECTING
                    TCP.Connect(smTcpRecMonHost)
                End If


                lRecMonConnectStart = GetTickCount()
                ' Waits at most 250 ms for the state to leave connecting. After that the monitor
                ' is treated as unreachable for this attempt, and the pending socket is closed.
                Do While smTcpRecMonState = smTCP_STATE_CONNECTING
                    If GetTickCount() > lRecMonConnectStart + 250 Then
                        smTcpRecMonState = smTCP_STATE_DISCONNECTED
                        If omSocket IsNot Nothing Then omSocket.Close()
                    Else
                        VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.COMdoEvents(1)
                    End If
                Loop

                ' Open only when the monitor is enabled and the connect ended in idle. A timeout
                ' or failure leaves it closed.
                bmTcpRecMonOpen = (bmTcpRecMon And (smTcpRecMonState = smTCP_STATE_IDLE))
            End If
        Catch ex As Exception
            Call frmError.Warning("retCatapult20.p_TcpRecMonConnect", Err.Number, "Oops!") ' We shouldn't get any errors.
            ' but we'll leave this here in case we
            ' do (we will log them).
        End Try
    End Sub

    'Purpose  : TCP/IP disconnect from the receipt monitor
    'Outputs  :
    'Called by: p_TcpRecMonWrite
    Private Sub p_TcpRecMonDisconnect()
        Try
            If Not bmTcpRecMon Then
            Else
                If VisualBasic6_Support.lib_3libbase_clsBaseCONST_DefInstance.bgBASE_IS_DOT_NET() Then
                    Try
                        ' No socket exists until the first connect attempt has run.
                        If omSocket Is Nothing Then
                            Exit Sub
                        End If

                        ' Shutdown before Close lets pending data go out. A socket that never
                        ' connected is only closed.
                        If omSocket.Connected Then omSocket.Shutdown(SocketShutdown.Both)
                        omSocket.Close()
                        smTcpRecMonState = smTCP_STATE_DISCONNECTED
                        bmTcpRecMonOpen = False
                    Catch ex As Exception
                        smTcpRecMonState = smTCP_STATE_DISCONNECTED
                        bmTcpRecMonOpen = False
                    End Try

                Else

                    TCP.Close()


                End If
                bmTcpRecMonOpen = False

            End If
        Catch ex As Exception
            Call frmError.Warning("retCatapult20.p_TcpRecMonDisconnect", Err.Number, "Oops!") ' We shouldn't get any errors.
            ' but we'll leave this here in case we
            ' do (we will log them).
        End Try
    End Sub

    'Purpose  : Send data to a TCP/IP receipt monitor
    'Inputs   :
    '           sData - Data string to be written to printer
    'Outputs  :
    'Called by: Main
    Private Sub p_TcpRecMonWrite(ByVal sData As String)
        Try
            Dim lLineNo, lLineCount As Integer
            Dim lRealStart As Integer
            Dim sRealStr As String = ""
            Dim oParse As StringParse
            If Not bmTcpRecMon Then
            Else
                If Not bmTcpRecMonOpen Then
                    ' A closed monitor connection is reopened only for data containing "bot=". Any
                    ' other write made while it is closed is dropped.
                    If InStr(sData, "bot=") > 0 Then
                        p_TcpRecMonConnect()
                    End If
                    If Not bmTcpRecMonOpen Then
                        Exit Sub
                    End If
                End If

                ' Lines are sent with CR LF appended below, so line ends are reduced to a single
                ' CR before splitting.
                Call VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.COMstringGSub(vbCrLf, vbCr, sData)
                oParse = New StringParse
                oParse.sSeparator = vbCr
                ' Blank segments are kept so empty receipt lines still reach the monitor as blank
                ' lines.
                oParse.bTrimSegments = False
                oParse.bTrimNullSegments = False

                oParse.sFullString = sData
                lLineCount = oParse.lCount
                For lLineNo = 1 To lLineCount
                    ' The 40 trailing spaces keep the fixed-column Left and Mid calls from running
                    ' off short lines. That padding is also sent to the monitor.
                    sRealStr = oParse.sGetSegment(lLineNo) & Space(40)

                    If Strings.Left(sRealStr, 10) = "CARD #   :" Then
                        ' Keeps the 10-character label, replaces columns 11 to 22 with 12 X's and
                        ' keeps everything from column 23. A 16-digit number "1234567890123456" is
                        ' sent as "XXXXXXXXXXXX3456".
                        sRealStr = "CARD #   :XXXXXXXXXXXX" & Mid(sRealStr, 23)
                    ElseIf Strings.Left(sRealStr, 10) = "BK CARD#: " Then
                        sRealStr = "BK CARD#: XXXXXXXXXXXX" & Mid(sRealStr, 23)
                    Else
                        ' EXPR:XXXX
                        lRealStart = InStr(sRealStr, "EXPR:")
                        ' Only an "EXPR:" starting at columns 21 to 34 is masked, and only the
                        ' first one. The 5-character tag and the 4 characters after it are
                        ' replaced. With the tag at 25, columns 1-24 are kept, 25-33 become
                        ' "EXPR:XXXX" and the rest follows from 34.
                        If lRealStart > 20 And lRealStart < 35 Then
                            sRealStr = Strings.Left(sRealStr, lRealStart - 1) & "EXPR:XXXX" & Mid(sRealStr, lRealStart + 9)
                        End If

                    End If

                    ' Debug.WriteLine is compiled only into debug builds, and it receives the
                    ' masked text.
                    Debug.WriteLine(sRealStr)

                    VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.COMdoEvents(1)
                    If VisualBasic6_Support.lib_3libbase_clsBaseCONST_DefInstance.bgBASE_IS_DOT_NET() Then

                        Dim sendMsg() As [Byte] = Nothing
                        Dim bSend As Boolean = False

                        Try
                            sendMsg = StrToByteArray(sRealStr & vbCrLf)
                            ' A failed send marks the monitor closed so the next "bot=" write
                            ' reconnects. The remaining lines of this call are still tried and
                            ' fail the same way.
                            omSocket.Send(sendMsg)

                        Catch ex As System.Exception
                            smTcpRecMonState = smTCP_STATE_DISCONNECTED
                            bmTcpRecMonOpen = False
                        End Try

                    End If
                Next
                oParse = Nothing
            End If
        Catch ex As Exception
            Call frmError.Warning("retCatapult20.p_TcpRecMonWrite", Err.Number, "Oops!") ' We shouldn't get any errors.
            ' but we'll leave this here in case we
            ' do (we will log them).
        End Try
    End Sub

#End Region

#Region "USB HID FUNCTIONS"

#Region "USB READ / WRITE"

    Private Sub p_UsbCloseCashDrawer(ByRef lDrawerNumber As Integer)

        Try
            If tmCashDrawer(lDrawerNumber).bHid Then
                ' The extra parentheses pass a copy, so the ByRef drawer number cannot be changed
                ' by the callee.
                p_HidCloseCashDrawer((lDrawerNumber))
            End If

        Catch ex As Exception
            Call frmError.Warning("retCatapult20.p_UsbCloseCashDrawer", Err.Number, "Oops!") ' We shouldn't get any errors.
            ' but we'll leave this here in case we
            ' do (we will log them).
        End Try

    End Sub

    Private Sub p_UsbCloseCustDisp()

        Try
            ' The USB customer display is used only when the display is type 7 and the receipt
            ' printer is type 5.
            If tmCustDisp.lIntType = 7 And tmRecPtr.lIntType = 5 Then
                ' -1 marks a closed handle. Resetting it after close makes a repeated close do
                ' nothing.
                If tmCustDisp.hUsb <> -1 Then
                    TMUSBClose(tmCustDisp.hUsb)
                    tmCustDisp.hUsb = -1
                End If

            End If
        Catch ex As Exception
            Call frmError.Warning("retCatapult20.p_UsbCloseCustDisp", Err.Number, "Oops!") ' We shouldn't get any errors.
            ' but we'll leave this here in case we
            ' do (we will log them).
        End Try

    End Sub

    Private Sub p_UsbClosePrinter()

        Try
            If tmRecPtr.lIntType = 5 Then
                If tmRecPtr.bHid Then
                Else
                    If tmRecPtr.hUsb <> -1 Then
                        TMUSBClose(tmRecPtr.hUsb)
                        tmRecPtr.hUsb = -1
                    End If
                End If
            End If
        Catch ex As Exception
            Call frmError.Warning("retCatapult20.p_UsbClosePrinter", Err.Number, "Oops!") ' We shouldn't get any errors.
            ' but we'll leave this here in case we
            ' do (we will log them).
        End Try

    End Sub

    Private Sub p_UsbOpenCashDrawer(ByVal lDrawerNumber As Integer)

        Try
            If tmCashDrawer(lDrawerNumber).bHid Then
                If Not tmrDoEvents.Enabled Then
                    tmrDoEvents.Interval = 1000
                    tmrDoEvents.Enabled = True
                End If
            End If

        Catch ex As Exception
            Call frmError.Warning("retCatapult20.p_UsbOpenCashDrawer", Err.Number, "Oops!") ' We shouldn't get any errors.
            ' but we'll leave this here in case we
            ' do (we will log them).
        End Try
    End Sub

    Private Sub p_UsbOpenCustDisp()
        Dim uaQueue As p_QUEUE_T
        Dim sPathList As String = ""
        Dim sPath As String = ""
        Try
            If tmCustDisp.lIntType <> 7 Then
            ElseIf tmRecPtr.lIntType <> 5 Then
            Else
                sPath = Space(260)
                If TMUSBEnum(0, sPath) = 0 Then
                Else
                    ' Both the display ("\DM") and the printer ("\TM") are opened on the first
                    ' enumerated device, index 0. The path is cut at the first null character of
                    ' the 260-character buffer.
                    sPathList = Strings.Left(sPath, InStr(sPath, vbNullChar) - 1) & "\DM"
                    tmCustDisp.sDevPath = sPathList
                    tmCustDisp.hUsb = modShareAPI.TMUSBOpen(sPathList)
                    If tmCustDisp.hUsb = -1 Then
                        Call frmError.Warning("retCatapult20.p_UsbOpenCustDisp", -1, "Can't open customer display")
                    Else

                    End If
                End If
            End If
        Catch ex As Exception
            Call frmError.Warning("retCatapult20.p_UsbOpenCustDisp", Err.Number, "Oops!") ' We shouldn't get any errors.
            ' but we'll leave this here in case we
            ' do (we will log them).
        End Try
    End Sub

    Private Sub p_UsbOpenPrinter()
        Dim uaQueue As p_QUEUE_T
        Dim sPathList As String = ""
        Dim sPath As String = ""
        ' A failed open sets this Static flag, and the printer is not tried again for the life of
        ' this control instance.
        Static bPrinterOpenFailed As Boolean
        Try
            If tmRecPtr.lIntType <> 5 Then
            ElseIf bPrinterOpenFailed Then
            ElseIf tmRecPtr.bHid Then
            Else
                sPath = Space(260)
                If TMUSBEnum(0, sPath) = 0 Then
                Else
                    sPathList = Strings.Left(sPath, InStr(sPath, vbNullChar) - 1) & "\TM"
                    tmRecPtr.sDevPath = sPathList
                    tmRecPtr.hUsb = modShareAPI.TMUSBOpen(sPathList)
                    If tmRecPtr.hUsb = -1 Then
                        Call frmError.Warning("retCatapult20.p_UsbOpenPrinter", -1, "Can't open receipt printer")
                        bPrinterOpenFailed = True
                    Else
                        ' The 1000 ms timer is started only if not already running, so the drawer
                        ' and printer opens share one timer.
                        If Not tmrDoEvents.Enabled Then
                            tmrDoEvents.Interval = 1000
                            tmrDoEvents.Enabled = True
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            Call frmError.Warning("retCatapult20.p_UsbOpenPrinter", Err.Number, "Oops!") ' We shouldn't get any errors.
            ' but we'll leave this here in case we
            ' do (we will log them).
        End Try
    End Sub

    Private Sub p_UsbReadCashDrawer(ByVal lDrawerNumber As Integer)

        Try
            If tmCashDrawer(lDrawerNumber).bHid Then
                p_HidReadCashDrawer(lDrawerNumber)
            End If
        Catch ex As Exception
            Call frmError.Warning("retCatapult20.p_UsbReadCashDrawer", Err.Number, "Oops!") ' We shouldn't get any errors.
            ' but we'll leave this here in case we
            ' do (we will log them).
        End Try

    End Sub

    Private Sub p_UsbReadPrinter()

        Dim sMyData As String = ""
        Dim sDebug As String = ""
        Dim lRet As Integer
        Dim lNumBytes As Integer
        Dim lCtr As Integer
        Dim lVal As Integer
        Try
            If tmRecPtr.hUsb = -1 Then
            Else
                sMyData = Space(1024)
                ' Only the first lNumBytes characters of the 1024-character buffer are passed on.
                lRet = TMUSBRead(tmRecPtr.hUsb, sMyData, 1024, lNumBytes)
                sDebug = "3ret20.p_UsbReadPrinter: Read " & lNumBytes & " bytes: "
                For lCtr = 1 To lNumBytes
                    lVal = Asc(Mid(sMyData, lCtr, 1))
                    sDebug = sDebug & Hex(lVal) & " "
                Next

                If lNumBytes > 0 Then
                    Call p_ReceiveRecPtr(Strings.Left(sMyData, lNumBytes))
                End If
            End If
        Catch ex As Exception
            Call frmError.Warning("retCatapult20.p_UsbReadPrinter", Err.Number, "Oops!") ' We shouldn't get any errors.
            ' but we'll leave this here in case we
            ' do (we will log them).
        End Try

    End Sub

#End Region

#End Region

#Region "TRIAD ROUTINES"

    'Purpose   : Return the busy/ready status of the triad modem
    'Inputs    : lPort - port number of triad modem (1..lmMAX_COM_PORTS)
    'Outputs   : Returns True if the triad modem port is busy and False otherwise
    Private Function p_bTriadBusy(ByRef lPort As Integer) As Boolean
        Try
            p_bTriadBusy = False
            ' Handshake mode 4 reports busy while DSR is low, and mode 5 while CTS is low. Any
            ' other mode never reports busy.
            Select Case tmCOM(lPort).lHandshaking
                Case 4 'DSR
                    p_bTriadBusy = Not Comm(lPort).DSRHolding
                Case 5 'CTS
                    p_bTriadBusy = Not Comm(lPort).CTSHolding
            End Select
        Catch ex As Exception
            Call frmError.Warning("retCatapult20.p_bTriadBusy", Err.Number, "Oops!") ' We shouldn't get any errors.
            ' but we'll leave this here in case we
            ' do (we will log them).
        End Try
    End Function

#End Region

End Class
