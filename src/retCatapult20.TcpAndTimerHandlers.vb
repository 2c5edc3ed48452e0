' Event handlers for a user control: a signature-pad pen-down handler, connect/send/exception
' handlers for three TCP sockets, and three timers. The socket handlers move shared state strings
' between CONNECTING, IDLE and DISCONNECTED. The queue timer drains the shared output queue and
' dispatches each entry by its lIntType to serial, LPT, OPOS, USB or beep output. An entry that
' cannot be sent yet is parked in tmTimedOutData for retry, and the timer then re-arms or stops
' itself. The EFT poll timer and the DoEvents timer each run pending work flagged in module fields
' and shut themselves off once nothing is left.
#Region " Imports "

Imports CodeArchitects.VB6Library
Imports CodeArchitects.VB6Library.Events
Imports Utility
Imports RET.Utility

#End Region

Partial Public Class retCatapult20
    Inherits CodeArchitects.VB6Library.VB6UserControl

    '************************************************************************
    ' Events
    '************************************************************************

    Private Sub SigPlus1_PenDown() Handles SigPlus1.PenDown
        ' When hotspot 0 reports a touch, the signature is fetched. A non-empty result ends the
        ' capture; an empty one redraws the prompt and button images so the customer can sign
        ' again.
        If SigPlus1.KeyPadQueryHotSpot(0) > 0 Then 'clear
            SigPlus1.ClearSigWindow(1)
            SigPlus1.LCDRefresh(1, OPOS_EPTR_JRN_HEAD_CLEANING, 3, 14, 14)
            smOposSignature = p_sGetTopazOPOSsignature()
            If Len6(smOposSignature) > 0 Then
                ' The display is blanked, the hotspots are dropped and the pending flag is cleared
                ' before the event is raised, so any handler run by the event already sees the
                ' capture as finished.
                SigPlus1.LCDSetWindow(0, 0, 0, 0)
                SigPlus1.LCDRefresh(0, 0, 0, 240, 64)
                SigPlus1.KeyPadClearHotSpotList()
                bmIbmEftSigCapPending = False
                VB6StringEventDispatcher.Raise(Me, "PinPadSignatureData", smOposSignature)
            Else
                SigPlus1.ClearTablet()
                ' The prompt fills a 240x44 area from row 20, and the OK and Clear images sit in
                ' the strip above it.
                SigPlus1.LCDWriteBitmap(0, 2, 0, 20, 240, 44, VB6Support.GetPictureHandle6(imgSign.Picture))
                SigPlus1.LCDWriteBitmap(0, 2, 207, 4, 21, 11, VB6Support.GetPictureHandle6(imgOK.Picture))
                SigPlus1.LCDWriteBitmap(0, 2, 15, 4, 37, 11, VB6Support.GetPictureHandle6(imgClear.Picture))
            End If
        End If

        ' Hotspot 1 only wipes the ink and redraws the prompt. No signature is read.
        If SigPlus1.KeyPadQueryHotSpot(1) > 0 Then 'reset
            SigPlus1.ClearSigWindow(1)
            SigPlus1.LCDRefresh(1, 10&, 0, 53, 17)
            SigPlus1.LCDWriteBitmap(0, 2, 0, 20, 240, 44, VB6Support.GetPictureHandle6(imgSign.Picture))
            SigPlus1.LCDRefresh(1, 10&, 0, 53, 17)
            SigPlus1.ClearTablet()
        End If

        ' Runs after both checks, whether or not a hotspot was touched, so the ink window is
        ' cleared and the event mask is set again on every pen-down.
        SigPlus1.ClearSigWindow(1)
        SigPlus1.SetEventEnableMask(1)
    End Sub

    Private Sub TCP_OnConnect(ByVal sRemoteDotAddr As String, ByVal sSessionDotAddr As String, ByVal nSessionPort As Integer, ByVal sLocalName As String) Handles TCP.OnConnect
        ' A connect or a finished send returns the receipt-monitor socket to IDLE. An exception
        ' marks it DISCONNECTED and clears the open flag.
        smTcpRecMonState = smTCP_STATE_IDLE
    End Sub

    Private Sub TCP_OnException(ByVal nErrorCode As Short, ByVal sErrorDesc As String) Handles TCP.OnException
        smTcpRecMonState = smTCP_STATE_DISCONNECTED
        bmTcpRecMonOpen = False
        p_LogMsg("TCP_OnException", "Code = " & CStr(nErrorCode) & ": " & sErrorDesc)
    End Sub

    Private Sub TCP_OnSend(ByVal nDataTag As Integer) Handles TCP.OnSend
        smTcpRecMonState = smTCP_STATE_IDLE
    End Sub

    Private Sub TcpCash1_OnConnect(ByVal sRemoteDotAddr As String, ByVal sSessionDotAddr As String, ByVal nSessionPort As Integer, ByVal sLocalName As String) Handles TcpCash1.OnConnect
        ' Only a socket in CONNECTING moves to IDLE. A connect seen in any other state, such as
        ' DISCONNECTED after an exception, is ignored.
        If tmCashDrawer(1).sTcpState <> smTCP_STATE_CONNECTING Then Exit Sub
        tmCashDrawer(1).sTcpState = smTCP_STATE_IDLE
        p_LogMsg("TcpCash1_OnConnect", "Connnect!")
    End Sub

    Private Sub TcpCash1_OnException(ByVal nErrorCode As Short, ByVal sErrorDesc As String) Handles TcpCash1.OnException
        ' Drawer 1 is marked DISCONNECTED and its socket is force-closed.
        tmCashDrawer(1).sTcpState = smTCP_STATE_DISCONNECTED
        p_LogMsg("TcpCash1_OnException", "Exception: " & sErrorDesc)
        TcpCash1.Close(True)
    End Sub

    Private Sub TcpCash1_OnRecv(ByVal vRecvData As Object) Handles TcpCash1.OnRecv
        ' Received data counts as completion of the send only when bgBASE_IS_DOT_NET is true;
        ' otherwise the drawer stays busy until OnSend.
        If lib_3libbase_clsBaseCONST_DefInstance.bgBASE_IS_DOT_NET() Then
            tmCashDrawer(1).sTcpState = smTCP_STATE_IDLE
            p_LogMsg("TcpCash1_OnRecv", "Sent!")
        End If

    End Sub

    Private Sub TcpCash1_OnSend(ByVal nDataTag As Integer) Handles TcpCash1.OnSend
        tmCashDrawer(1).sTcpState = smTCP_STATE_IDLE
        p_LogMsg("TcpCash1_OnSend", "Sent!")
    End Sub

    Private Sub TcpCash2_OnConnect(ByVal sRemoteDotAddr As String, ByVal sSessionDotAddr As String, ByVal nSessionPort As Integer, ByVal sLocalName As String) Handles TcpCash2.OnConnect
        ' Same state handling as the TcpCash1 handlers, applied to tmCashDrawer(2).
        If tmCashDrawer(2).sTcpState <> smTCP_STATE_CONNECTING Then Exit Sub
        tmCashDrawer(2).sTcpState = smTCP_STATE_IDLE
        p_LogMsg("TcpCash2_OnConnect", "Connnect!")
    End Sub

    Private Sub TcpCash2_OnException(ByVal nErrorCode As Short, ByVal sErrorDesc As String) Handles TcpCash2.OnException
        tmCashDrawer(2).sTcpState = smTCP_STATE_DISCONNECTED
        p_LogMsg("TcpCash2_OnException", "Exception: " & sErrorDesc)
        TcpCash2.Close(True)
    End Sub

    Private Sub TcpCash2_OnRecv(ByVal vRecvData As Object) Handles TcpCash2.OnRecv
        If lib_3libbase_clsBaseCONST_DefInstance.bgBASE_IS_DOT_NET() Then
            tmCashDrawer(2).sTcpState = smTCP_STATE_IDLE
            p_LogMsg("TcpCash2_OnRecv", "Sent!")
        End If

    End Sub

    Private Sub TcpCash2_OnSend(ByVal nDataTag As Integer) Handles TcpCash2.OnSend
        tmCashDrawer(2).sTcpState = smTCP_STATE_IDLE
        p_LogMsg("TcpCash2_OnSend", "Sent!")
    End Sub

    Private Sub tmrIbmEftPoll_Timer() Handles tmrIbmEftPoll.Timer

        ' Deadlines here are GetTickCount / 10, in hundredths of a second. A received input field
        ' is raised once its timer is zero or already passed.
        If bmIbmEftInputFieldReceived Then
            If lmIbmEftInputFieldTimer = 0 Or lmIbmEftInputFieldTimer <= GetTickCount / 10 Then
                bmIbmEftInputFieldReceived = False
                PinPadInputFieldEventEventDispatcher.Raise(Me, "PinPadInputFieldEvent", lmIbmEftInputFieldStatus, smIbmEftInputFieldValue)
            End If
        End If

        If bmEmvPollForCardRemoval Then
            If lmEmvlPollForCardRemovalTimer < GetTickCount / 10 Then
                ' Sends the card-removal poll at most once per 100 units. Example: at GetTickCount
                ' 123450 the next deadline is 12345 + 100 = 12445, one second later.
                p_IbmEftSend("33.01.0000" & Chr(28) & Chr(28) & Chr(28) & Chr(28), False)
                lmEmvlPollForCardRemovalTimer = GetTickCount / 10 + 100
            End If
        End If

        ' An lIntType of 10 is always polled. Any other type is polled only when a port number is
        ' set and the port is open.
        If tmPinPad.lIntType = 10 Then
            p_IbmEftPoll()
        ElseIf tmPinPad.lPort > 0 Then
            If p_PinPadCommPortOpen Then
                p_IbmEftPoll()
            End If
        End If

        If bmWaitForIOcomplete Then
            ' The wait flag clears only when the queue is empty and nothing is transmitting.
            If lmQueueCount > 0 Or bmXmitting Then
            Else
                bmWaitForIOcomplete = False
            End If
        End If

        If bmPinPadDownloadWaitForReboot Then p_PinpadWaitForReboot()
        ' The timer stops itself only when none of these six conditions holds. Any one of them
        ' keeps it running.
        If lmIbmEftPollTickCount > 0 Or lmIbmEftSigCapTickCount > 0 Or p_lGetIbmEftQueueCount > 0 Or bmWaitForIOcomplete Or bmDoSyncScaleRead Or bmPinPadDownloadWaitForReboot Then
        Else
            p_IbmEftPollTimerStop()
        End If
    End Sub

    Private Sub tmrQueueTimer_Timer() Handles tmrQueueTimer.Timer
        Dim tQd As p_QUEUE_T
        Dim lTickCount As Integer

        Try

            If bmIbmEftDoReopenPort Then p_IbmEftDoReopenport()

            ' Flow simulation tracks a debt. Sent bytes add to it, and each elapsed millisecond
            ' between ticks removes one. Example: a debt of 500 with 200 ms elapsed leaves 300. If
            ' the tick count has wrapped below the last value, the last value is reset to 1.
            If bmMscomFlowSim Then
                lTickCount = GetTickCount
                If lmMscomTicks > 0 Then
                    If lTickCount < lmMscomTicks Then lmMscomTicks = 1
                    lmMscomDebt = lmMscomDebt - (lTickCount - lmMscomTicks)
                    If lmMscomDebt < 0 Then lmMscomDebt = 0
                End If
                lmMscomTicks = lTickCount
                ' Over the limit, the low-water amount is taken off and the queue sleeps for debt
                ' \ lmMscomSleepFactor ms. Example: debt 1200, low water 400 and factor 4 give an
                ' 800 debt and a 200 ms interval.
                If lmMscomDebt > lmMscomDebtLimit Then
                    lmMscomDebt = lmMscomDebt - lmMscomDebtLowWater
                    tmrQueueTimer.Interval = lmMscomDebt \ lmMscomSleepFactor
                    p_QueueTimerStart(lmMscomDebt \ lmMscomSleepFactor)
                    Exit Sub
                End If
            End If

            ' Re-entry guard. Once bmQueueRecursion is set below, every Exit Sub clears it first,
            ' and a new exit that did not would stall the queue for good.
            If bmQueueBusy Or bmQueueRecursion Or bmXmitting Then Exit Sub

            '****************************************************************
            ' E X I T S   l o o k   f o r   a   r e t u r n

            bmQueueRecursion = True

            ' Retry of the parked entry. It stays parked while p_bIsOkToSend refuses it.
            If bmTimedOutData Then
                If Not p_bIsOkToSend(tmTimedOutData) Then
                    bmQueueRecursion = False
                    Exit Sub
                End If

                bmTimedOutData = False
                Select Case tmTimedOutData.lIntType
                    ' Serial types wait until both PAC ports have emptied their transmit buffers;
                    ' until then the entry is re-parked.
                    Case 1, 3, 12
                        If tmPAC.lDataPort Then
                            If Not p_bIsTxEmpty(tmPAC.lDataPort) Then
                                p_LogMsg("tmrQueueTimer_Timer", "Delaying port select, we're still tranmitting data.")
                                bmQueueRecursion = False
                                bmTimedOutData = True
                                Exit Sub
                            End If
                        End If
                        If tmPAC.lCmdPort Then
                            If Not p_bIsTxEmpty(tmPAC.lCmdPort) Then
                                p_LogMsg("tmrQueueTimer_Timer", "Delaying transmission select, we're still tranmitting PAC command.")
                                bmQueueRecursion = False
                                bmTimedOutData = True
                                Exit Sub
                            End If
                        End If
                        p_Xmit(tmTimedOutData, True)
                    Case 2
                        p_LogMsg("tmrQueueTimer_Timer", "Restarting Application , timing out, sData = """ & tmTimedOutData.sData & """")
                        p_SendDataToLpt(tmTimedOutData)
                    Case 4
                        p_LogMsg("tmrQueueTimer_Timer", "Restarting Application , timing out, sData = """ & tmTimedOutData.sData & """")
                        p_SendDataToOpos(tmTimedOutData)
                    Case 5
                        p_LogMsg("tmrQueueTimer_Timer", "Restarting Application , timing out, sData = """ & tmTimedOutData.sData & """")
                        p_SendDataToUsb(tmTimedOutData)
                    ' Beep retries. The count is 1 after the first beep at dequeue, and each retry
                    ' adds one and re-parks while it is below 4. That gives four beeps about 25 ms
                    ' apart.
                    Case 8
                        Call lib_3enum10_clsNativeMethodsUser32_DefInstance.MessageBeep(-1)
                        tmSound.lBonkCnt = tmSound.lBonkCnt + 1
                        If tmSound.lBonkCnt < 4 Then
                            bmTimedOutData = True
                            tmrQueueTimer.Interval = 25 '2022.03.18
                            bmQueueRecursion = False
                            Exit Sub
                        End If
                End Select

                ' After a retry the queue runs fast again. If bmTimedOutData is still set after
                ' the send, the pass ends here.
                tmrQueueTimer.Interval = 1 '2022.03.17
                If bmTimedOutData Then
                    bmQueueRecursion = False
                    Exit Sub
                End If
            End If

            ' While a select is in progress, nothing further is drained.
            If bmSelecting Then
                bmQueueRecursion = False
                Exit Sub
            End If

            ' Loops while entries remain or a cash-drawer open is pending. Before each dequeue,
            ' any open PAC port must have drained.
            Do While lmQueueCount > 0 Or bmOpenCashDrawer

                If tmPAC.lDataPort Then
                    If Comm(tmPAC.lDataPort).PortOpen Then
                        If Not p_bIsTxEmpty(tmPAC.lDataPort) Then
                            p_LogMsg("tmrQueueTimer_Timer", "Delaying port select, we're still tranmitting data.")
                            bmQueueRecursion = False
                            Exit Sub
                        End If
                    End If
                End If
                If tmPAC.lCmdPort Then
                    If Comm(tmPAC.lCmdPort).PortOpen Then
                        If Not p_bIsTxEmpty(tmPAC.lCmdPort) Then
                            p_LogMsg("tmrQueueTimer_Timer", "Delaying transmission select, we're still tranmitting PAC command.")
                            bmQueueRecursion = False
                            Exit Sub
                        End If
                    End If
                End If

                ' The entry is already off the queue, so one refused by p_bIsOkToSend is parked
                ' rather than lost and retried after 100 ms.
                p_QueueRemove(tQd)
                If Not p_bIsOkToSend(tQd) Then
                    tmTimedOutData = tQd
                    bmTimedOutData = True
                    tmrQueueTimer.Interval = 100
                    bmQueueRecursion = False
                    Exit Sub
                End If
                Select Case tQd.lIntType
                    Case 1, 3
                        p_DeviceMessage(tQd)
                    Case 12
                        ' Written straight to the MSComm port. Under flow simulation a line over
                        ' 70 characters adds its length to the debt (a 120-character line adds
                        ' 120), and a shorter line adds the flat lmMscomLineDebt.
                        If MSComm(tQd.lPort).PortOpen And Len6(tQd.sData) > 0 Then
                            If bmMscomFlowSim Then
                                If Len6(tQd.sData) > 70 Then
                                    lmMscomDebt = lmMscomDebt + Len6(tQd.sData)
                                Else
                                    lmMscomDebt = lmMscomDebt + lmMscomLineDebt
                                End If
                            End If
                            MSComm(tQd.lPort).Output = tQd.sData
                        End If
                    Case 2
                        p_SendDataToLpt(tQd)
                    Case 4
                        p_SendDataToOpos(tQd)
                    Case 5
                        p_SendDataToUsb(tQd)
                    ' The first beep parks its own entry so the retry branch above repeats it. The
                    ' bmTimedOutData check below then ends the pass.
                    Case 8
                        Call lib_3enum10_clsNativeMethodsUser32_DefInstance.MessageBeep(-1)
                        tmSound.lBonkCnt = 1
                        tmTimedOutData = tQd
                        bmTimedOutData = True
                        tmrQueueTimer.Interval = 25 '2022.03.18
                End Select

                ' An armed barcode reader stops the drain after one entry so the select below can
                ' be sent.
                If bBarcodeArmed Then Exit Do

                If bmTimedOutData Then
                    bmQueueRecursion = False
                    Exit Sub
                End If

                ' Leaves the loop when the debt exceeds the limit so the throttled restart below
                ' applies.
                If bmMscomFlowSim And lmMscomDebt > lmMscomDebtLimit Then Exit Do
            Loop

            ' tQd holds the last dequeued entry. If the loop did not run, tQd keeps its default
            ' lPort and this matches only when lDataPort is 0. The select values for barcode (9/8)
            ' and magstripe (8/7) go out with empty data.
            If tQd.lPort = tmPAC.lDataPort And Not bmSelecting Then
                If bBarcodeArmed Then
                    tQd.iPacSelect = 9
                    tQd.lDevType = 8
                    tQd.sData = ""
                    p_DeviceMessage(tQd)
                ElseIf bMagstripeArmed Then
                    tQd.iPacSelect = 8
                    tQd.lDevType = 7
                    tQd.sData = ""
                    p_DeviceMessage(tQd)
                End If
            End If

            ' The timer keeps running while queue or EFT work remains, at the throttled interval
            ' when the debt is too high and at 1 ms otherwise.
            If lmQueueCount > 0 Or p_lGetIbmEftQueueCount > 0 Or lmIbmEftPollTickCount > 0 Or lmIbmEftSigCapTickCount > 0 Then
                If bmMscomFlowSim And lmMscomDebt > lmMscomDebtLimit Then
                    lmMscomDebt = lmMscomDebt - lmMscomDebtLowWater
                    tmrQueueTimer.Interval = lmMscomDebt \ lmMscomSleepFactor
                    p_QueueTimerStart(lmMscomDebt \ lmMscomSleepFactor)
                Else
                    p_QueueTimerStart(1)
                End If
            Else
                p_QueueTimerStop()
            End If


            bmQueueRecursion = False

        Catch exc As Exception
            ' Errors are reported through DoError, and the guard is cleared so the next tick can
            ' run.
            DoErrorEventDispatcher.Raise(Me, "DoError", smCTL_NAME, Err.Number, "tmrQueueTimer_Timer: " & Err.Description)
            bmQueueRecursion = False

        End Try
    End Sub

    ''' <summary>
    ''' bTimerTickActionPending stays True only if no section below leaves work waiting. In that
    ''' case the timer disables itself at the end.
    ''' </summary>
    Private Sub tmrDoEvents_Timer() Handles tmrDoEvents.Timer
        Dim bXmitting As Boolean
        Dim bTooBusy As Boolean
        Dim bTimerTickActionPending As Boolean = True
        Dim iData As Integer
        Dim sXXX As String = ""

        If lmIbmEftInputtFieldTimoutTick > 0 Then
            ' Once the deadline passes while an input field is pending, the field is cancelled.
            ' Otherwise the timer stays alive.
            If bmIbmEftInputFieldPending And (GetTickCount / 10) > lmIbmEftInputtFieldTimoutTick Then
                lmIbmEftInputtFieldTimout = 0
                Call PinPadInputFieldCancel(0)
            Else
                bTimerTickActionPending = False
            End If
        End If

        If lmIbmEftErrorBellCount > 0 Then
            ' The bell count moves up once per 100 units and wraps to 0 past 2, sending "51.33"
            ' each time. Starting from 1, this gives two sends one second apart.
            If lmIbmEftErrorBellTime < (GetTickCount / 10) Then
                lmIbmEftErrorBellCount = lmIbmEftErrorBellCount + 1
                If lmIbmEftErrorBellCount > 2 Then
                    lmIbmEftErrorBellCount = 0
                End If
                p_IbmEftSend("51.33", False)
                lmIbmEftErrorBellTime = (GetTickCount / 10) + 100
            End If
            If lmIbmEftErrorBellCount > 0 Then bTimerTickActionPending = False
        End If

        If bmEmvPollForCardRemoval Then
            If lmEmvlPollForCardRemovalTimer < (GetTickCount / 10) Then
                p_IbmEftSend("33.01.0000" & Chr(28) & Chr(28) & Chr(28) & Chr(28), False)
                lmEmvlPollForCardRemovalTimer = (GetTickCount / 10) + 100
            End If
            bTimerTickActionPending = False
        End If

        If bmEmvWaitingForTotal Then
            ' Confirmation is raised only once an amount-due message has arrived.
            If Len6(smIbmEftAmountDueMessage) > 0 Then
                bmEmvWaitingForTotal = False
                p_EmvAuthConfirmRaise()
            End If
            bTimerTickActionPending = False
        End If

        If bmIbmEFTEmvAuthRequestHostProcessing Then
            bTooBusy = False
            sXXX = ""
            ' A False bTooBusy from the host defers the EMV message and logs sXXX as the reason. A
            ' "33.05" message is also deferred while a card is in the reader.
            PinPadClearToSend2EventDispatcher.Raise(Me, "PinPadClearToSend2", bTooBusy, sXXX)
            If Not bTooBusy Then
                p_LogWhyNot("tmrDoEvents_Timer", sXXX, False)
                bTimerTickActionPending = False
            ElseIf InStr(smIbmEftEmvMessage, "33.05") > 0 And bmEmvCardInReader Then
                bTimerTickActionPending = False
                p_LogWhyNot("tmrDoEvents_Timer", "Card in Reader", False)
                Debug.WriteLine("Deferring EMV message, app busy.")
            Else
                ' Raised only when the busy check reports no transmission. bmEmvInTweak is True
                ' only for the duration of the raise.
                VB6CancelEventDispatcher.Raise(Me, "DoBusyCheck", bXmitting)
                If Not bXmitting Then
                    bmIbmEFTEmvAuthRequestHostProcessing = False
                    p_LogMsg("tmrDoEvents.Timer", "smIbmEftEmvMessage = " & p_sIbmEftFormatForLog(smIbmEftEmvMessage))
                    bmEmvInTweak = True
                    VB6StringEventDispatcher.Raise(Me, "PinPadEMVMessageReceived", smIbmEftEmvMessage) 'raise it!
                    bmEmvInTweak = False
                    ' The no-balance flag is cleared by any message without "33.03".
                    If (InStr(smIbmEftEmvMessage, "33.03") < 1) Then bmEmvNoBalanceMsgsDuringAuth = False
                Else
                    bTimerTickActionPending = False
                    Debug.WriteLine("Deferring EMV message, app busy.")
                End If
            End If
        End If

        If bmDoSyncScaleRead Then
            If lmSyncScaleReadTime < (GetTickCount / 10) Then
                ' The weight is read with a 10000 ms timeout. The flag is cleared before the read
                ' is handed to the data-event handler.
                OPOSScale.ReadWeight(iData, 10000)
                bmDoSyncScaleRead = False
                OPOSScale_DataEvent(iData)
            Else
                bTimerTickActionPending = False
            End If
        End If

        If bmIbmEftPinPadDownloadFiles Then
            ' This deadline is compared in raw GetTickCount milliseconds, not the /10 units used
            ' elsewhere.
            If lmIbmEftPinPadDownloadFilesTime < GetTickCount Then
                bmIbmEftPinPadDownloadFiles = False
                p_PinPadDownloadFiles()
            Else
                bTimerTickActionPending = False
            End If
        End If

        If bmIbmEFTmessage23Waiting Then
            ' Each one-shot flag is cleared before its event is raised, so a nested tick cannot
            ' raise it twice.
            bmIbmEFTmessage23Waiting = False
            p_RaiseMagstripeReceived()
        End If

        If bmIbmEFTAuthRequestWaiting Then
            bmIbmEFTAuthRequestWaiting = False
            VB6DTPickerFormatEventDispatcher.Raise(Me, "PinPadAuthorizationRequest", smAuthMessage, smTrack1Data)
        End If

        If bmPinPadDownRevRequestWaiting Then
            bmPinPadDownRevRequestProcessing = True
            ' The port is flagged closed and messages are pumped while the app decides. A True
            ' bTooBusy resends the level strings; a False one marks the version check complete and
            ' sends the init strings.
            p_PinPadCommPortOpen = False
            Call DoEvents6()
            bmPinPadDownRevWarningIssued = True
            bTooBusy = False
            PinPadDownRevEventDispatcher.Raise(Me, "PinPadDownRev", tmPinPad.sProgramLevel, tmPinPad.sParameterLevel, smIbmEftProgramLevel, smIbmEftParameterLevel, bTooBusy)
            p_PinPadCommPortOpen = True
            bmPinPadDownRevRequestWaiting = False
            bmPinPadDownRevRequestProcessing = False
            bmIbmEftSentOnlineRequest = False
            If bTooBusy Then
                p_IbmEftSend("00.0000", True)
                p_IbmEftSend("01." & tmPinPad.sProgramLevel & tmPinPad.sParameterLevel, True)
            Else
                bmIbmEftVersionCheckComplete = True
                p_IbmEftSendInitStrings()
            End If
        End If

        If lmIbmEftResetTimer > 0 Then
            ' Counts ticks, not time. For example, a value of 3 resets the pin pad on the third
            ' tick.
            lmIbmEftResetTimer = lmIbmEftResetTimer - 1
            bTimerTickActionPending = False
            If lmIbmEftResetTimer = 0 Then
               Call Me.PinPadReset()
            End If
        End If

        If tmMicr.bDataReady Then
            tmMicr.bDataReady = False
            ' The two-space pad lets Right work on data shorter than two characters. A trailing
            ' CRLF is stripped.
            If Strings.Right("  " & tmMicr.sData, 2) = vbCrLf Then tmMicr.sData = Strings.Left(tmMicr.sData, Len6(tmMicr.sData) - 2)
            If Strings.Left(tmMicr.sData, 1) = Chr(Asc("7")) Then ' amount specified ?
                ' For data starting with "7", bit 32 of the fourth character selects the error
                ' text. Otherwise the text from the ninth character is raised. Data with any other
                ' first character is raised from the fourth character.
                If (Asc(Mid(tmMicr.sData, 4, 1)) And 32) = 32 Then
                    VB6ByrefStringEventDispatcher.Raise(Me, "MicrReceived", "*** Error Reading MICR ***")
                Else
                    VB6ByrefStringEventDispatcher.Raise(Me, "MicrReceived", Mid(tmMicr.sData, 9))
                End If
            Else
                VB6ByrefStringEventDispatcher.Raise(Me, "MicrReceived", Mid(tmMicr.sData, 4))
            End If
        End If

        ' USB devices are read on every tick. When nothing else is pending, the interval slows to
        ' 1000 ms instead of the timer being disabled, so reading continues.
        If tmRecPtr.lIntType = 5 Then
            p_UsbReadPrinter()
            If bTimerTickActionPending Then
                tmrDoEvents.Interval = 1000
                bTimerTickActionPending = False
            End If
        End If

        If tmCashDrawer(1).lIntType = 5 Then
            p_UsbReadCashDrawer(1)
            If bTimerTickActionPending Then
                tmrDoEvents.Interval = 1000 '2022.02.01
                bTimerTickActionPending = False
            End If
        End If

        If bmMicrOposInsert Then
            ' Insert and eject are retried each tick until they succeed. A successful eject on an
            ' lIntType 4 device raises the stored data and then clears it.
            If p_bOposMicrInsert Then
                bmMicrOposInsert = False
            Else
                bTimerTickActionPending = False
            End If
        End If

        If bmMicrOposRemove Then
            If p_bOposMicrEject Then
                bmMicrOposRemove = False
                If tmMicr.lIntType = 4 Then
                    bmMicrOposRemove = False
                    VB6ByrefStringEventDispatcher.Raise(Me, "MicrReceived", tmMicr.sData)
                    tmMicr.sData = "" 'flag no card
                End If
            Else
                bTimerTickActionPending = False
            End If
        End If

        If bmMicrComOpen Then
            ' An open port is closed first and reopened 250 ms later (raw ticks). A failed open is
            ' logged and retried on the next tick.
            If lmMicrComOpenTime < GetTickCount Then
                If Comm(tmMicr.lPort).PortOpen Then
                    Comm(tmMicr.lPort).PortOpen = False
                    lmMicrComOpenTime = GetTickCount + 250
                    bTimerTickActionPending = False
                Else
                    If p_bOpenCommPort(tmMicr.lPort) Then
                        Call p_MicrWrite(tmMicr.sEnableSequence)
                        bmMicrComOpen = False
                    Else
                        Call COMlogApp("Can't open MICR port (COM" & tmMicr.lPort & ").", False)
                        bTimerTickActionPending = False
                    End If
                End If
            Else
                bTimerTickActionPending = False
            End If
        End If

        If tmRecPtr.bSpool And Len6(tmRecPtr.sSpooledData) > 0 Then
            If Not tmRecPtr.bSpoolTouching Then
                p_FlushPtrSpool()
            Else
                ' While the spool is being written to, the flush waits and the interval is capped
                ' at 250 ms.
                If tmrDoEvents.Interval > 250 Then
                    tmrDoEvents.Interval = 250
                End If
                bTimerTickActionPending = False
            End If
        End If

        If bmScaleArmed And tmScale.lTimeOutTickCount > 0 Then
            If GetTickCount / 10 > tmScale.lTimeOutTickCount Then
                ' The deadline is zeroed so the timeout, sent as empty fields with True, is raised
                ' only once.
                tmScale.lTimeOutTickCount = 0
                ScaleReceived2EventDispatcher.Raise(Me, "ScaleReceived2", "", "", "", True)
            Else
                bTimerTickActionPending = False
            End If
        End If

        If bTimerTickActionPending Then tmrDoEvents.Enabled = False
    End Sub

End Class
