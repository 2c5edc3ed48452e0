' Drives the serial exchange with the PIN pad. p_IbmEftSend frames each outgoing message with STX,
' ETX and an LRC byte, queues it and starts the poll timer. p_IbmEftPoll, run from that timer,
' sends the next queued message or retransmits the one still waiting for an ACK. p_IbmEftReceive
' splits incoming bytes into framed messages, ACKs and NAKs, and an ACK advances the queue through
' p_IbmEftQueueCountDecrement. They share bmIbmEftSent (a message awaits acknowledgement),
' smIbmEftTransmitBlock (the block that gets resent) and lmIbmEftRetryCount, and each method in
' effect does nothing when tmPinPad.lIntType is 4.
Imports CodeArchitects.VB6Library

Partial Public Class retCatapult20
    Inherits CodeArchitects.VB6Library.VB6UserControl

    ''' <summary>
    ''' Runs one poll tick. Several guards can end it early: the EMV final-message wait, a pending
    ''' poll delay, and the total being computed. After them, one outbound action at most is taken:
    ''' an illegal-offline reply, a new send, a repeat of the online request, a timed resend, or
    ''' discarding the stuck message.
    ''' </summary>
    Private Sub p_IbmEftPoll()
        Dim lNow_TickCount As Integer
        Dim sAmountDue As String
        Dim sAck As String

        sAmountDue = ""
        sAck = ""

        If Not bmPinPadApp Then     'Must be configured for IBM pinPad
            Exit Sub
        End If

        If tmPinPad.lIntType = 4 Then
            Exit Sub
        End If

        'PARSE: Entering function p_IbmEftPoll
        If bmEmvWaitForFinalMsg Then
            ' Timers here are in tens of milliseconds (GetTickCount / 10). For example, with the
            ' timer at 1000 and GetTickCount at 10010, 1001 is past 1000, so the wait ends and
            ' polling goes on in this same call.
            If lmEmvWaitForFinalTimer < GetTickCount / 10 Then
                p_LogMsg("p_IbmEftPoll", "timer done: " & GetTickCount & ": " & GetTickCount / 10)
                bmEmvWaitForFinalMsg = False
            End If
            If bmEmvWaitForFinalMsg Then
                Exit Sub
            End If
        End If
        If Not p_bPinPadOriginalProtocol() Then
            If lmIbmEftPollDelayTime > 0 Then
                'Delay this poll?
                lNow_TickCount = GetTickCount
                ' The delay works in raw milliseconds and is honoured only inside the window
                ' [delay, delay + 500]. With a delay of 20000, a tick of 20300 keeps it and the
                ' poll returns; a tick of 20600 or 19000 clears it and the poll continues.
                If lNow_TickCount < lmIbmEftPollDelayTime Or lNow_TickCount > lmIbmEftPollDelayTime + 500 Then
                    'Timer from the past?  Reset it.
                    lmIbmEftPollDelayTime = 0
                End If
            End If
            If lmIbmEftPollDelayTime > 0 Then
                Exit Sub
            End If
        End If

        If bmPinPadDownRevRequestProcessing Then        'Don't do anything if computing total
            Exit Sub
        End If

        ' Down-counter that reloads with lmIBM_EFT_POLL_AMOUNT_DUE each time it reaches zero, so
        ' it cycles as long as polls keep arriving.
        If lmIbmEftPollTickCount > 0 Then
            lmIbmEftPollTickCount = lmIbmEftPollTickCount - 1
            If lmIbmEftPollTickCount = 0 Then
                If Not p_bPinPadOriginalProtocol() And (Len6(smIbmEftReceiveBuf) > 0 Or lmIbmEftQueueCount > 0) Then
                Else
                End If
                lmIbmEftPollTickCount = lmIBM_EFT_POLL_AMOUNT_DUE
            End If
        End If

        ' Same cycle as above, reloading with lmIBM_EFT_POLL_SIG_CAP.
        If lmIbmEftSigCapTickCount > 0 Then
            lmIbmEftSigCapTickCount = lmIbmEftSigCapTickCount - 1
            If lmIbmEftSigCapTickCount = 0 Then
                If Not p_bPinPadOriginalProtocol() And (Len6(smIbmEftReceiveBuf) > 0 Or lmIbmEftQueueCount > 0) Then
                Else
                    'Nop
                End If
                lmIbmEftSigCapTickCount = lmIBM_EFT_POLL_SIG_CAP
            End If
        End If

        'Process any illegal offline transaction
        If bmIbmEftIllegalOfflineReceived Then
            ' The illegal-offline reply bypasses the queue. It clears any expected response and
            ' sends its own framed block with its LRC straight to the transmitter, so the queue is
            ' left untouched on this tick.
            bmIbmEftIllegalOfflineReceived = False
            smIbmEftResponseToCome = ""
            sAck = Chr6(STX) & "01.00000000" & Chr6(ETX)
            p_IbmEftTransmit(sAck & Chr6(p_lGetIbmEftLrc(sAck)))
        Else

            'If queue is empty, there is nothing more to do
            If p_lGetIbmEftQueueCount() = 0 Then Exit Sub

            ' With nothing waiting for an ACK, the order of choice is: the pending priority
            ' message, then a repeat of an outstanding online request, then the next queued
            ' message.
            If Not bmIbmEftSent Then
                If bmIbmEftPriorityMsgWaiting Then
                    bmIbmEftPriorityMsgWaiting = False
                    p_IbmEftTransmit(smIbmEftPriorityMsg)
                ElseIf bmIbmEftSentOnlineRequest Then
                    ' The online request is repeated only when the program level, converted to a
                    ' number, exceeds 1700, and then at most every 500 units of ten ms. If it was
                    ' sent at 1000 (GetTickCount 10000), it is repeated once GetTickCount / 10
                    ' passes 1500.
                    If VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(smIbmEftProgramLevel) > 1700 Then
                        If lmIbmEftSentOnlneTime + 500 < GetTickCount / 10 Then
                            p_IbmEftTransmit(smIbmEftOnlineMessage)
                            lmIbmEftSentOnlneTime = CInt(GetTickCount / 10)
                        End If
                    End If
                Else
                    sAmountDue = p_sGetIbmEftMessage() 'This is the normal place where Transaction data is obtained from global queue
                    If lmIbmEftResumeTransTick > 0 And Len6(sAmountDue) > 0 And InStr(sAmountDue, "14.01") > 0 Or InStr(sAmountDue, "20.") > 0 Then
                        ' Until the clock passes lmIbmEftResumeTransTick, the fetched message is
                        ' blanked, so nothing is transmitted on this tick.
                        If lmIbmEftResumeTransTick <> 0 And lmIbmEftResumeTransTick > GetTickCount / 10 Then
                            'Waiting on timer
                            sAmountDue = ""
                        Else
                            'Timer is done or cancelled
                            If lmIbmEftResumeTransTick < GetTickCount / 10 + 3000 Then
                                'Done
                                lmIbmEftResumeTransTick = 0
                            End If
                            If lmIbmEftResumeTransTick > 0 Then
                                sAmountDue = ""
                            End If
                        End If
                    End If

                    If Len6(sAmountDue) > 0 Then
                        'If this is an online request then update status
                        If Mid$(sAmountDue, 2, 11) = "01.00000000" Then
                            ' Records the send time and the full block so that the branch above
                            ' can repeat this request while bmIbmEftSentOnlineRequest stays set.
                            bmIbmEftSentOnlineRequest = True
                            lmIbmEftSentOnlneTime = CInt(GetTickCount / 10)
                            smIbmEftOnlineMessage = sAmountDue
                        End If
                        p_IbmEftTransmit(sAmountDue)
                    End If
                End If
            Else
                'No ACK.  Should we still hold on and wait for that transaction to finish before timing out and sending another one?
                'Retry transmission
                If lmIbmEftRetryCount > 0 Then
                    ' Each poll without an ACK uses up one count. A resend happens only when the
                    ' count lands on a multiple of lmIBM_EFT_RETRY_COUNT. With that constant at 3
                    ' and the count at 9, resends occur at 6, 3 and 0.
                    lmIbmEftRetryCount = lmIbmEftRetryCount - 1
                    'Note: we're using lmIBM_EFT_RETRY_COUNT, and making that loop as universal reset time for all pinpad functions
                    If lmIbmEftRetryCount Mod lmIBM_EFT_RETRY_COUNT = 0 Then
                        If Len6(smIbmEftResponseToCome) > 0 Then
                            ' When a reply is also expected, its timer restarts in raw
                            ' milliseconds with each resend.
                            lmIbmEftResponseTimer = GetTickCount
                        End If

                        ' For lIntType 10 the resend is only logged; nothing is written to the
                        ' port.
                        If tmPinPad.lIntType <> 10 Then
                            p_PinPadCommOutput = smIbmEftTransmitBlock
                        End If
                        p_LogMsg("p_IbmEftPoll", "Resending message: " & p_sIbmEftFormatForLog(smIbmEftTransmitBlock))
                    End If
                Else

                    'Out of retries, kill next (and only) queued message
                    lmIbmEftRetryCount = lmIbmEftRetryCount - 1
                    ' Past zero the count keeps falling, and the message is dropped once the count
                    ' goes below the negative of the constant. With the constant at 3, that
                    ' happens four polls after the last resend, at -4. Clearing both flags lets
                    ' the next queued message go out.
                    If lmIbmEftRetryCount < -lmIBM_EFT_RETRY_COUNT Then
                        p_LogMsg("p_IbmEftPoll", "Too many retries, tossing message: " & smIbmEftTransmitBlock)
                        p_IbmEftQueueCountDecrement()
                        bmIbmEftSent = False
                        bmIbmEftSentOnlineRequest = False
                    End If
                End If
            End If
        End If
        'PARSE: Exiting function p_IbmEftPoll
    End Sub


    ''' <summary>
    ''' If the timer is already running, the interval can only be shortened, never lengthened. A
    ''' running 100 ms timer asked for 1 becomes 1, but asked for 200 it stays at 100. A stopped
    ''' timer takes the given interval and is enabled. lInterval itself is not changed.
    ''' </summary>
    Private Sub p_IbmEftPollTimerStart(ByRef lInterval As Integer)

        Try

            If tmPinPad.lIntType = 4 Then
                Exit Sub
            End If

            If tmrIbmEftPoll.Enabled Then
                If lInterval < tmrIbmEftPoll.Interval Then
                    tmrIbmEftPoll.Interval = lInterval
                End If
            Else
                p_LogMsg("p_IbmEftPollTimerStart", "Firing up the IbmEft polling timer.")
                tmrIbmEftPoll.Interval = lInterval
                tmrIbmEftPoll.Enabled = True
            End If
        Catch ex As Exception
            frmError.Warning("retCatapult20.p_IbmEftPollTimerStart", Err.Number, "Oops!")
            Exit Sub
        End Try
    End Sub

    Private Sub p_IbmEftPollTimerStop()

        Try

            If tmPinPad.lIntType = 4 Then
                Exit Sub
            End If

            ' The timer keeps running while an EMV final message is awaited, so that p_IbmEftPoll
            ' can still see that wait expire.
            If bmEmvWaitForFinalMsg Then
                Exit Sub
            End If

            p_LogMsg("p_IbmEftPollTimerStop", "Stopping the IbmEft polling timer.")
            tmrIbmEftPoll.Enabled = False
        Catch ex As Exception
            frmError.Warning("retCatapult20.p_IbmEftPollTimerStop", Err.Number, "Oops!")
            Exit Sub
        End Try
    End Sub


    ''' <summary>
    ''' Picks the messages by file system level. Level 3 queues one "24." message carrying the
    ''' amount due. Levels 4 and 5 queue a "19.9" message with the request counter and account
    ''' number, then the "24." message, in that order. Any other level queues nothing and returns
    ''' False. The Boolean result comes back boxed as Object.
    ''' </summary>
    Private Function p_bIbmEftPopupPay2() As Object
        Dim bReturn As Boolean
        Dim sMessage As String
        Try

            bReturn = False
            If tmPinPad.lIntType = 4 Then
                Return bReturn
            End If

            Select Case lmIbmEftFileSystemLevel
                Case 3
                    sMessage = "24.pay2.icg" & Chr6(FS) & smIbmEftAmountDue
                    p_IbmEftSend(sMessage)
                    bReturn = True
                Case 4, 5
                    sMessage = "19.9" & smSpinTheBinRequestCounter & smSpinTheBinAccountNumber
                    p_IbmEftSend(sMessage)

                    sMessage = "24.pay2.k3z" & Chr6(FS) & smIbmEftAmountDue
                    p_IbmEftSend(sMessage)
                    bReturn = True
            End Select
        Catch ex As Exception
            frmError.Warning("retCatapult20.p_bIbmEftPopupPay2", Err.Number, "Oops!")
        End Try
        Return bReturn

    End Function

    ''' <summary>
    ''' Lowers the count of the queue that belongs to the current phase: the version-check queue
    ''' until bmIbmEftVersionCheckComplete is set, the main queue after. Neither count goes below
    ''' zero.
    ''' </summary>
    Private Sub p_IbmEftQueueCountDecrement()

        Try

            If tmPinPad.lIntType = 4 Then
                Exit Sub
            End If

            If bmIbmEftVersionCheckComplete Then
                If lmIbmEftQueueCount > 0 Then
                    lmIbmEftQueueCount = lmIbmEftQueueCount - 1
                End If
            Else
                If lmIbmEftVersionCheckQueueCount > 0 Then
                    lmIbmEftVersionCheckQueueCount = lmIbmEftVersionCheckQueueCount - 1
                End If
            End If
        Catch ex As Exception
            frmError.Warning("retCatapult20.p_IbmEftQueueCountDecrement", Err.Number, "Oops!")
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Appends the new bytes to smIbmEftReceiveBuf, then consumes from its front one unit per pass.
    ''' A unit is a framed message, an ACK, a NAK or a stray byte. An incomplete frame stays in the
    ''' buffer until a later call completes it.
    ''' </summary>
    Private Sub p_IbmEftReceive(ByRef iPort As Short, ByVal sData As String)

        ' the Pos is calling this routine because the status of the serial port has 
        ' changed

        ' Need to know if this is an ACK or a NAK.  Based on ack or nak,
        ' need to send two way messages.

        ' If we know that we are in two way communications, then, set a time.  If we don't
        ' hear from the pinpad within the perimied time frame, send another alert.

        Dim sMessage As String = ""
        ' Set to True only when bytes remain after a unit has been consumed, which keeps the loop
        ' going until the buffer is empty or holds only a partial frame.
        Dim bSpinForCompleteMessage As Boolean
        Dim sReceived As String = ""
        Dim lpos As Integer
        Dim lLRC As Integer

        Try

            If Not bmPinPadApp Then     'Must be configured for IBM pinPad
                Exit Sub
            End If

            If tmPinPad.lIntType = 4 Then
                Exit Sub
            End If

            '*** Set pinpadReceiveBuf to contain contents of pinPad receive buffer ****

            smIbmEftReceiveBuf = smIbmEftReceiveBuf & sData

            'Examine any received pinPad characters
            bSpinForCompleteMessage = True
            While bSpinForCompleteMessage

                bSpinForCompleteMessage = False

                'If received STX (May be valid message)
                If Asc(Strings.Left(smIbmEftReceiveBuf, 1)) = STX Then
                    'Does message containg ETX
                    lpos = InStr(smIbmEftReceiveBuf, Chr6(ETX))
                    'If a partial EFT Message has been received & there is more stuff after the ETX
                    If (lpos > 0) And (lpos < Len6(smIbmEftReceiveBuf)) Then
                        ' A frame is taken only when at least one byte follows ETX, because that
                        ' byte is the LRC. For the buffer STX "A" ETX L, lpos is 3 and the length
                        ' is 4. sReceived becomes the first three characters, the LRC comes from
                        ' the fourth, and the buffer becomes empty.
                        sReceived = Mid$(smIbmEftReceiveBuf, 1, lpos)
                        lLRC = Asc(Mid$(smIbmEftReceiveBuf, lpos + 1, 1))
                        smIbmEftReceiveBuf = Mid$(smIbmEftReceiveBuf, lpos + 2)
                        'Lrc matchs
                        If lLRC = p_lGetIbmEftLrc(sReceived) Then
                            'Response good send ack
                            If tmPinPad.lIntType <> 10 Then
                                p_PinPadCommOutput = Chr6(ACK)
                            End If
                            ' Outside the original protocol, a frame whose text after STX starts
                            ' with smIbmEftResponseToCome ends the wait. Clearing bmIbmEftSent
                            ' lets p_IbmEftPoll send the next queued message.
                            If Not p_bPinPadOriginalProtocol() And Len6(smIbmEftResponseToCome) > 0 Then
                                If Mid$(sReceived, 2, Len6(smIbmEftResponseToCome)) = smIbmEftResponseToCome Then
                                    smIbmEftResponseToCome = ""
                                    bmIbmEftSent = False
                                End If
                            End If
                            p_LogMsg("p_IbmEftReceive", "Got good message: " & p_sIbmEftFormatForLog(sReceived))
                            p_IbmEftParseMessage(sReceived)
                        Else
                            'Response bad send nak
                            If tmPinPad.lIntType <> 10 Then
                                p_PinPadCommOutput = Chr6(NAK)
                            End If
                            p_LogMsg("p_IbmEft_receive", "Bad LRC on received data: " & p_sIbmEftFormatForLog(sReceived))
                        End If
                        ' A bad LRC still consumes the frame, so the loop never re-examines it.
                        bSpinForCompleteMessage = Len6(smIbmEftReceiveBuf) > 0
                    Else
                        'else message does not contain an ETX or there is nothing after the ETX
                        'Find first STX or NAK or ACK after STX
                        lpos = InStr(smIbmEftReceiveBuf, Chr6(ACK))
                        If lpos < 1 Then
                            lpos = InStr(smIbmEftReceiveBuf, Chr6(NAK))
                        End If

                        'Is partial message being held & more data after STX,NAK,ACK following STX
                        If (lpos > 0) And (lpos < Len6(smIbmEftReceiveBuf)) Then  'can not use last char
                            'toss out message following STX to last STX, NAK, ACK, before last STX
                            p_LogMsg("p_IbmEftReceive", "Tossing a poorly formed message: " & p_sIbmEftFormatForLog(Mid(smIbmEftReceiveBuf, 1, lpos - 1)))
                            smIbmEftReceiveBuf = Mid$(smIbmEftReceiveBuf, lpos)
                        End If
                    End If
                ElseIf Asc(Strings.Left(smIbmEftReceiveBuf, 1)) = ACK Then
                    ' The ACK byte is always consumed, but it acts only if a message was
                    ' outstanding.
                    smIbmEftReceiveBuf = Mid$(smIbmEftReceiveBuf, 2)
                    If bmIbmEftSent Then
                        ' During a fast download, each ACK of a "62." block reads the next line of
                        ' the open file, queues it, advances the progress display, and sets the
                        ' queue timer to 1 ms.
                        If Mid$(smIbmEftTransmitBlock, 2, 3) = "62." Then
                            If bmPinpadFastDownloadInPtogress Then  'Next block if from parameter file already totally transmitted
                                If Not omFileBinaryReader.bEOF Then
                                    sMessage = omFileBinaryReader.sFileLineInput
                                    p_IbmEftSend(sMessage)
                                    lmPinpadDownloadBLockCurr = lmPinpadDownloadBLockCurr + 1
                                    frmPinPadDownload.StatusUpdate(lmPinpadDownloadBLockCurr, Me)
                                    tmrQueueTimer.Interval = 1
                                End If
                            End If
                        End If

                        If lmIbmEftFileSystemLevel > 3 Then
                            If Mid$(smIbmEftTransmitBlock, 2, 3) = "01." Then
                                ' At file system level 4 or higher, an ACK of a "01." block whose
                                ' next eight characters are not all zeros closes the port and
                                ' schedules a reopen 300 units later. At GetTickCount 50000, the
                                ' reopen tick is 5000 + 300 = 5300.
                                If Not Mid$(smIbmEftTransmitBlock, 5, 8) = "00000000" Then 'Don't want to change ports on startup
                                    p_LogMsg("p_IbmEftReceive", "Closing pinPad port.")
                                    p_PinPadCommPortOpen = False
                                    lmIbmEftDoReopenPortTick = CInt(GetTickCount() / 10 + 300)
                                    bmIbmEftDoReopenPort = True 'trace a REopen port
                                    ' Caps the queue timer at 100 ms so that it fires soon after
                                    ' the port closes.
                                    If tmrQueueTimer.Interval > 100 Then
                                        tmrQueueTimer.Interval = 100
                                    End If
                                End If
                            End If
                        End If

                        p_LogMsg("p_IbmEftReceive", "Received an ACK for message: " & p_sIbmEftFormatForLog(smIbmEftTransmitBlock))
                        bSpinForCompleteMessage = Len6(smIbmEftReceiveBuf) > 0
                        ' The ACK advances the queue. Under the newer protocol, bmIbmEftSent stays
                        ' True while a response is still expected, and receiving that response
                        ' clears it.
                        p_IbmEftQueueCountDecrement()
                        If p_bPinPadOriginalProtocol() Then
                            bmIbmEftSent = False
                        Else
                            bmIbmEftSent = Len6(smIbmEftResponseToCome) > 0
                        End If
                        If bmIbmEftDownloadingParameterFile Then
                            p_IbmEftDownloadParameter()
                        End If
                    End If
                ElseIf Asc(Strings.Left(smIbmEftReceiveBuf, 1)) = NAK Then
                    smIbmEftReceiveBuf = Mid$(smIbmEftReceiveBuf, 2)
                    If bmIbmEftSent Then
                        p_LogMsg("p_IbmEftReceive", "Received a NAK for message: " & p_sIbmEftFormatForLog(smIbmEftTransmitBlock))

                        ' A NAK rounds the retry count down to a multiple of
                        ' lmIBM_EFT_RETRY_COUNT, so the resend happens now instead of at the next
                        ' poll multiple. With the constant at 3, 8 becomes 6 and is resent, while
                        ' 2 becomes 0 and the message is discarded. A negative count such as -1
                        ' also becomes 0, because \ truncates toward zero.
                        lmIbmEftRetryCount = (lmIbmEftRetryCount \ lmIBM_EFT_RETRY_COUNT) * lmIBM_EFT_RETRY_COUNT
                        If lmIbmEftRetryCount > 0 Then
                            If Len6(smIbmEftResponseToCome) > 0 Then
                                lmIbmEftResetTimer = GetTickCount
                            End If
                            If tmPinPad.lIntType <> 10 Then
                                p_PinPadCommOutput = smIbmEftTransmitBlock
                            End If
                        Else
                            p_LogMsg("p_IbmEftReceive", "Too many retries, tossing message: " & smIbmEftTransmitBlock)
                            p_IbmEftQueueCountDecrement()
                            bmIbmEftSent = False
                            bmIbmEftSentOnlineRequest = False
                        End If
                    End If
                    bSpinForCompleteMessage = Len6(smIbmEftReceiveBuf) > 0
                Else
                    'Unkown character tossit out
                    p_LogMsg("p_IbmEftReceive", "Received non-protocol character: " & p_sIbmEftFormatForLog(Strings.Left(smIbmEftReceiveBuf, 1)))
                    ' The loop flag is set here, so characters after the discarded one are
                    ' examined in the same pass.
                    smIbmEftReceiveBuf = Mid$(smIbmEftReceiveBuf, 2)
                    bSpinForCompleteMessage = Len6(smIbmEftReceiveBuf) > 0
                End If
            End While

            ' Starts the queue timer at 1 ms whenever messages are still queued after this input.
            If p_lGetIbmEftQueueCount() > 0 Then
                p_QueueTimerStart(1)
            End If
        Catch ex As Exception
            frmError.Warning("retCatapult20.p_IbmEftReceive", Err.Number, "Oops!")
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Builds the frame STX + text + ETX, followed by the LRC computed over that whole frame
    ''' including STX and ETX. bVersionCheck routes the frame to the separate version-check queue.
    ''' </summary>
    Private Sub p_IbmEftSend(ByVal sData As String, Optional ByRef bVersionCheck As Boolean = False)
        'Queue IbmPinPad message
        Dim bPriorityMessage As Boolean
        Dim l As Integer

        If tmPinPad.lIntType = 4 Then
            Exit Sub
        End If

        ' Padding with ten spaces lets texts shorter than ten characters be compared without
        ' error.
        bPriorityMessage = Strings.Left(sData & Space(10), 10) = "33.07.0000"
        sData = Chr6(STX) & sData & Chr6(ETX)
        sData = sData & Chr6(p_lGetIbmEftLrc(sData))

        p_LogMsg("p_IbmEftSend", "Waiting for Queue")
        ' Waits, while pumping events, for any other caller that is in the middle of changing a
        ' queue; the busy flag is cleared again once the frame is stored.
        While bmIbmEftQueueBusy
            DoEvents6()
        End While
        p_LogMsg("p_IbmEftSend", "Got Queue")
        bmIbmEftQueueBusy = True


        If bVersionCheck Then
            If lmIbmEftVersionCheckQueueCount > 0 Then
                ' The queues are filled from index 1. An empty queue is re-dimensioned to 1, and
                ' each later frame goes at UBound + 1, so the second frame lands at index 2.
                l = UBound6(smIbmEftVersionCheckQueue, 1) + 1
            Else
                l = 1
            End If
            ReDim Preserve smIbmEftVersionCheckQueue(l)
            lmIbmEftVersionCheckQueueCount = lmIbmEftVersionCheckQueueCount + 1
            smIbmEftVersionCheckQueue(l) = sData
        Else
            ' A priority frame takes the single priority slot only while the main queue is
            ' non-empty; otherwise it is queued like any other frame. A second priority frame
            ' overwrites the first if the first has not been sent yet.
            If lmIbmEftQueueCount > 0 And bPriorityMessage Then
                bmIbmEftPriorityMsgWaiting = True
                smIbmEftPriorityMsg = sData
            Else
                If lmIbmEftQueueCount > 0 Then
                    l = UBound6(tmIbmEftQueue, 1) + 1
                Else
                    l = 1
                End If
                ReDim Preserve tmIbmEftQueue(l)
                lmIbmEftQueueCount = lmIbmEftQueueCount + 1
                tmIbmEftQueue(l).sData = sData
            End If
        End If

        bmIbmEftQueueBusy = False
        p_LogMsg("p_IbmEftSend", "Queued message = """ & p_sIbmEftFormatForLog(sData) & """")

        ' Asks for a 1 ms poll so the frame is picked up promptly. If the timer is already
        ' running, this only shortens its interval.
        p_IbmEftPollTimerStart(1)

    End Sub

    ''' <summary>
    ''' Queues the fixed "33.09.0000" block (fields separated by FS and carrying "R") first, then
    ''' the given message. The queue keeps that order on transmission.
    ''' </summary>
    Private Sub p_IbmEftSend3312(ByVal sMessage As String)
        'Send IBM EFT file system with Eft path

        Try

            p_IbmEftSend("33.09.0000" & Chr6(FS) & "R" & Chr6(FS) & Chr6(FS))
            p_IbmEftSend(sMessage)

        Catch ex As Exception
            frmError.Warning("retCatapult20.p_iBMeFTsEND3312", Err.Number, "Oops!")
            Exit Sub
        End Try
    End Sub

End Class
