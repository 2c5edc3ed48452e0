Imports CodeArchitects.VB6Library
Imports lib_3libbase

Partial Public Class retCatapult20
    Inherits VB6UserControl

    'This is used to capture the Subtotal for the Pin Pad

    'Manage the older pinpad where the version needed to be checked.  We need to send a Device ID request

    'EMV 2.0 requires files to be checked for changes and downloaded to the device

    'When dealing with newer pin pads we need to send a 00.0000 message before sending the full versioon of the 27.

    Private Sub p_IbmEftSendParm(ByRef lAppNum As Integer, ByRef lFileNum As Integer, ByRef lRecordNum As Integer, ByRef lClassNum As Integer, ByVal sValue As String)

        ' Exits without sending anything and swallows any exception, so callers get no error back.
        ' The message layout depends on the file-system level the pad reported.
        Try

            'This sub isn't needed with the older style pin pad
            If tmPinPad.lIntType = 4 Then
                ' Interface type 4 is excluded here, as it is in p_IbmEftTransmit, so no parameter
                ' message is built for it.
                Exit Sub
            End If

            'Some pin pad's don't have a valid file system
            If lmIbmEftFileSystemLevel = 1 Then
                ' At file-system level 1 the parameter goes out as a "99." message: application,
                ' file, record and class numbers are zero-padded to widths 5, 5, 3 and 3, and
                ' every field, including the value, is followed by FS_ASC. For example, app 1,
                ' file 2, record 3 and class 4 give "99.00001", "00002", "003", "004", then the
                ' value.
                p_IbmEftSend("99." & Format(lAppNum, "00000") & Chr(FS_ASC) & Format(lFileNum, "00000") & Chr(FS_ASC) & Format(lRecordNum, "000") & Chr(FS_ASC) & Format(lClassNum, "000") & Chr(FS_ASC) & sValue & Chr(FS_ASC), False)
            Else
                ' Every other level uses the "60." form. It carries only the file number, the
                ' unpadded record number and the value, separated by Chr(29). The application and
                ' class numbers are not sent in this form.
                p_IbmEftSend("60." & lib_3libbase_clsBaseCOM_DefInstance.sCOMcstrFromLng(lFileNum) & Chr(29) & lib_3libbase_clsBaseCOM_DefInstance.sCOMcstrFromLng(lRecordNum) & Chr(29) & sValue, False)
            End If

        Catch ex As Exception
            ' Unlike the other methods in this file, this one drops the error without calling
            ' frmError.Warning.
            GoTo ExitSub
        End Try

        Exit Sub

ExitSub:
    End Sub

    'Read the Spin the bin message and determine if a debit transaction was done
    Private Sub p_IbmEftSpinTheBin(ByVal sMessage As String)

        ' lFsStart holds the position of the first FS_ASC separator, which marks where the account
        ' number ends.
        Dim lFsStart As Integer, bError As Boolean
        Dim sAcctType As String, sTransType As String, sTokenId As String, bDebitOk As Boolean

        Try

            bError = False

            ' Anything shorter than 5 characters has no account-type character, so the message is
            ' ignored and no steering reply is sent.
            If Len(sMessage) < 5 Then
                bError = True
                GoTo ExitSub
            End If

            'Check the account type
            sAcctType = Mid(sMessage, 5, 1)
            ' H and D are accepted in either case, while X and T must be upper case. Any other
            ' type ends the method with no reply to the pad.
            If UCase(sAcctType) = "H" Or UCase(sAcctType) = "D" Or sAcctType = "X" Or sAcctType = "T" Then
            Else
                bError = True
            End If

            If bError Then
                GoTo ExitSub
            End If

            'Find the Marker for the end of the message
            lFsStart = InStr(sMessage, Chr(FS_ASC))
            ' When no separator is present, the message length is used as the end marker instead.
            If lFsStart = 0 Then
                lFsStart = Len(sMessage)
            End If

            'Parse out the message
            smSpinTheBinRequestCounter = Mid(sMessage, 9, 4)
            ' The request counter is at positions 9 to 12 and the account number runs from 13 to
            ' just before the separator. For example, a separator at 30 gives Mid(sMessage, 13,
            ' 17), which is positions 13 to 29. Both fields are echoed in every "19." reply.
            smSpinTheBinAccountNumber = Mid(sMessage, 13, lFsStart - 13)

            ' The token id is the single character after the separator. It is only examined when
            ' the pad supports EMV and data follows the separator.
            If lFsStart < Len(sMessage) And tmPinPad.bEmvSupport Then
                sTokenId = Mid(sMessage, lFsStart + 1, 1)
                ' An H, D or B card with token 2 or 6 is treated as a technical fallback. Any
                ' other combination resets the fallback state.
                If (sAcctType = "H" Or sAcctType = "D" Or sAcctType = "B") And (sTokenId = "2" Or sTokenId = "6") Then
                    'Technical Fallback transaction
                    If Not (bmEmvFallback) Then
                        ' When fallback is not active, the reply is "19.-" with the counter and
                        ' account, the error bell sounds, and steering never runs.
                        p_IbmEftSend("19.-" & smSpinTheBinRequestCounter & smSpinTheBinAccountNumber, False)
                        p_IbmEftErrorBell()
                        Exit Sub
                    Else
                        ' With fallback active, p_bEmvFallbackAllowed decides for this account. A
                        ' refusal sends "19.-" without the bell.
                        If Not (p_bEmvFallbackAllowed(smSpinTheBinAccountNumber)) Then
                            p_IbmEftSend("19.-" & smSpinTheBinRequestCounter & smSpinTheBinAccountNumber, False)
                            Exit Sub
                        End If
                    End If
                Else
                    p_EmvResetTechnicalFallback()
                End If
            End If

            'If offline then send the A to the pin pad
            If tmPinPad.bOfflineMode Then
                ' Offline mode and the no-bin-lookup case both pass False to the steering
                ' dispatcher and return early. On these paths bmSteeredOnce is left unchanged.
                p_IbmEftSteerToDebit(False)
                Exit Sub
            End If

            'If we don't have bin lookup then always steer to credit
            If Not (tmPinPad.bBinLookup) Then
                p_IbmEftSteerToDebit(False)
                Exit Sub
            End If

            'Find the Marker for the end of the message
            lFsStart = InStr(sMessage, Chr(FS_ASC))
            ' sMessage has not changed, so this second parse yields the same counter and account
            ' as the first.
            If lFsStart = 0 Then
                lFsStart = Len(sMessage)
            End If

            'Parse out the message
            smSpinTheBinRequestCounter = Mid(sMessage, 9, 4)
            smSpinTheBinAccountNumber = Mid(sMessage, 13, lFsStart - 13)

            'Use bin lookup to see if this card is debit
            If tmPinPad.bBinLookup And Not (bmResetReceived) Then
                ' A real bin lookup happens only before a reset has been received. Its result
                ' becomes the debit flag passed to the steering dispatcher.
                bDebitOk = p_bBinLookup(smSpinTheBinAccountNumber)
            Else
                ' After a reset, the configured debit-steering value is used and the lookup flags
                ' are forced to debit only. Both steering versions later clear their choices again
                ' when a reset was received with bin lookup on.
                bDebitOk = tmPinPad.bDebitSteering
                bmBinLookupDebit = True
                bmBinLookupEbt = False
                bmBinLookupFsa = False
            End If
            ' bmSteeredOnce is set only after this full path completes, not on the early exits
            ' above.
            p_IbmEftSteerToDebit(bDebitOk)

            'Let the engine know that the bin lookup has been done once
            bmSteeredOnce = True

        Catch ex As Exception
            ' The warning reports the method name and Err.Number, then the routine ends.
            frmError.Warning("retCatapult20.p_IbmEftSpinTheBin", Err.Number, "Oops!")
            GoTo ExitSub
        End Try

        Exit Sub

ExitSub:
    End Sub

    ''' <summary>
    ''' Dispatches on lBinLookupVer. Any value other than 1 or 2 sends nothing, so the pad receives
    ''' no steering reply.
    ''' </summary>
    Private Sub p_IbmEftSteerToDebit(ByVal bDebitCard As Boolean)
        'This sub takes the calling parameters and translates
        'them into the correct message for the pin pad
        '
        'This sub should be called after a type 3 message is read
        'to prompt the cashier to ask/swipe the card
        Try

            Select Case tmPinPad.lBinLookupVer
                Case 1
                    p_IbmEftSteerToDebitVer1(bDebitCard)
                Case 2
                    p_IbmEftSteerToDebitVer2(bDebitCard)
            End Select

        Catch ex As Exception
            frmError.Warning("retCatapult20.p_IbmEftSteerToDebit", Err.Number, "Oops!")
            GoTo ExitSub
        End Try

        Exit Sub

ExitSub:
    End Sub

    ''' <summary>
    ''' Chooses debit, offline (signature collected locally) or credit and sends the matching "19."
    ''' reply. The reply is followed by the counter and account that p_IbmEftSpinTheBin stored, so
    ''' that method must run first.
    ''' </summary>
    Private Sub p_IbmEftSteerToDebitVer1(ByVal bDebitCard As Boolean)

        Dim bDebitOk As Boolean
        Dim bOfflineMode As Boolean
        Dim lAmtDue As Integer
        Dim sMsgToSend As String

        Try

            ' Both flags start False, so any path that sets neither one ends in the credit reply
            ' "19.9".
            bDebitOk = False
            bOfflineMode = False

            'check the bDebitCard
            If tmPinPad.bBinLookup Then
                If bDebitCard Then
                    'Determine the Amount Due for Debit Threshold
                    If Len(smIbmEftAmountDue) > 0 Then
                        ' The amount due takes priority over the subtotal. Either one is divided
                        ' by 100 and rounded by CInt with banker's rounding before comparing it
                        ' with the threshold. For example, "2550" gives 25.5, which rounds to 26,
                        ' so a threshold of 25 allows debit.
                        lAmtDue = CInt(lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(smIbmEftAmountDue) / 100)
                    Else
                        lAmtDue = CInt(lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(smPinPadSubtotal) / 100)
                    End If

                    'Use the minimum
                    If lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(smPinPadBinThreshold) > 0 Then
                        If lAmtDue >= lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(smPinPadBinThreshold) Then
                            bmIbmEftDebitBelowThreshold = False
                            bDebitOk = True
                        Else
                            'make this a credit card
                            bDebitOk = False
                            'if no amount output has been given to the pinpad then send a Command B message
                            If Len(smIbmEftAmountDue) = 0 Then
                                ' Below the threshold with no amount yet sent to the pad, no "19."
                                ' reply is sent at all. bmIbmEftDebitBelowThreshold records this
                                ' pending case for later code.
                                bmIbmEftDebitBelowThreshold = True
                                Exit Sub
                            End If

                            'send an amount to the pinpad because the signature will get collected locally)
                            bOfflineMode = True
                            ' Below the threshold with an amount already on the pad, the choice
                            ' becomes offline. The reply is then "19.B", or "19.2" on the older
                            ' program levels.
                            bmIbmEftDebitBelowThreshold = False
                        End If
                    Else
                        bDebitOk = True
                    End If
                Else
                    ' For a non-debit card, an online pad is steered to offline. If the pad is
                    ' already in offline mode, the choice falls through to credit.
                    If Not (tmPinPad.bOfflineMode) Then
                        bOfflineMode = True
                    End If
                End If
            Else
                ' Without bin lookup, the caller's flag decides alone and no threshold applies.
                bDebitOk = bDebitCard
            End If

            ' After a reset with bin lookup on, both choices are cleared, so the credit reply is
            ' sent.
            If tmPinPad.bBinLookup And bmResetReceived Then
                bDebitOk = False
                bOfflineMode = False
            End If


            'Turn off the newer pin pad support if the older pin pad's file system is set to 1
            If lmIbmEftFileSystemLevel = 1 Then
                ' Level-1 file systems at program levels 1000 or 1002 use the codes 1, 2 and 9,
                ' and every other case uses A, B and 9. For example, level 1 with program 1002 and
                ' debit gives "19.1", while level 2 with debit gives "19.A".
                If lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(smIbmEftProgramLevel) = 1000 Or lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(smIbmEftProgramLevel) = 1002 Then
                    If bDebitOk Then
                        sMsgToSend = "19.1"
                    ElseIf bOfflineMode Then
                        sMsgToSend = "19.2"
                    Else
                        sMsgToSend = "19.9"
                    End If
                Else
                    If bDebitOk Then
                        sMsgToSend = "19.A"
                    ElseIf bOfflineMode Then
                        sMsgToSend = "19.B"
                    Else
                        sMsgToSend = "19.9"
                    End If
                End If
            Else
                If bDebitOk Then
                    sMsgToSend = "19.A"
                ElseIf bOfflineMode Then
                    sMsgToSend = "19.B"
                Else
                    sMsgToSend = "19.9"
                End If
            End If

            p_IbmEftSend(sMsgToSend & smSpinTheBinRequestCounter & smSpinTheBinAccountNumber, False)

        Catch ex As Exception
            frmError.Warning("retCatapult20.p_IbmEftSteerToDebitVer1", Err.Number, "Oops!")
            GoTo ExitSub
        End Try

        Exit Sub

ExitSub:
    End Sub

    ''' <summary>
    ''' Version 2 adds EBT and FSA handling. When bin lookup is on, it reads the bmBinLookup flags
    ''' and ignores bDebitCard.
    ''' </summary>
    Private Sub p_IbmEftSteerToDebitVer2(ByVal bDebitCard As Boolean)

        Dim bDebitOk As Boolean
        Dim bOfflineMode As Boolean
        Dim bEbtOK As Boolean
        Dim bFsaOk As Boolean
        Dim lAmtDue As Integer
        Dim sMsgToSend As String

        Try

            bDebitOk = False
            bOfflineMode = False
            bEbtOK = False
            bFsaOk = False

            'check the bDebitCard
            If tmPinPad.bBinLookup Then
                ' The test order sets the priority: EBT first, then FSA, then debit. Only the
                ' debit branch applies the amount threshold.
                If bmBinLookupEbt Then
                    bEbtOK = True
                ElseIf bmBinLookupFsa Then
                    bFsaOk = True
                ElseIf bmBinLookupDebit Then
                    'Determine the Amount Due for Debit Threshold
                    If Len(smIbmEftAmountDue) > 0 Then
                        lAmtDue = CInt(lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(smIbmEftAmountDue) / 100)
                    Else
                        lAmtDue = CInt(lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(smPinPadSubtotal) / 100)
                    End If

                    'Use the minimum
                    If lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(smPinPadBinThreshold) > 0 Then
                        If lAmtDue >= lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(smPinPadBinThreshold) Then
                            bmIbmEftDebitBelowThreshold = False
                            bDebitOk = True
                        Else
                            'make this a credit card
                            bDebitOk = False
                            'if no amount output has been given to the pinpad then send a Command B message
                            If Len(smIbmEftAmountDue) = 0 Then
                                bmIbmEftDebitBelowThreshold = True
                                Exit Sub
                            End If

                            'send an amount to the pinpad because the signature will get collected locally)
                            bOfflineMode = True
                            bmIbmEftDebitBelowThreshold = False
                        End If
                    Else
                        bDebitOk = True
                    End If
                Else
                    ' Unlike version 1, steering to offline here also requires transaction type
                    ' "01".
                    If Not (tmPinPad.bOfflineMode) Then
                        If smPinPadTransType = "01" Then
                            bOfflineMode = True
                        End If
                    End If
                End If
            Else
                bDebitOk = bDebitCard
            End If

            If tmPinPad.bBinLookup And bmResetReceived Then
                bDebitOk = False
                bOfflineMode = False
                bEbtOK = False
                bFsaOk = False
            End If

            'Default to a credit card transaction
            sMsgToSend = "19.9"

            'Turn off the newer pin pad support if the older pin pad's file system is set to 1
            If lmIbmEftFileSystemLevel = 1 And (lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(smIbmEftProgramLevel) = 1000 Or lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(smIbmEftProgramLevel) = 1002) Then
                ' This is the same older-level rule as version 1, folded into a single condition.
                If bDebitOk Then
                    sMsgToSend = "19.1"
                ElseIf bOfflineMode Then
                    sMsgToSend = "19.2"
                Else
                    sMsgToSend = "19.9"
                End If
            Else
                'This pin pad knows what an ebt or fsa card is
                If bEbtOK Then
                    ' For EBT with sBinLookupEbt set to "Y", a True result from p_bIbmEftPopupPay2
                    ' exits without any reply. Otherwise the default "19.9" is sent, and the same
                    ' default applies to FSA when sBinLookupFsa is not "Y".
                    If tmPinPad.sBinLookupEbt = "Y" Then
                        If p_bIbmEftPopupPay2() Then
                            Exit Sub
                        End If
                    End If
                ElseIf bFsaOk Then
                    If tmPinPad.sBinLookupFsa = "Y" Then
                        sMsgToSend = "19.H"
                    End If
                ElseIf bDebitOk Then
                    sMsgToSend = "19.A"
                ElseIf bOfflineMode Then
                    sMsgToSend = "19.B"
                Else
                    sMsgToSend = "19.9"
                End If
            End If

            p_IbmEftSend(sMsgToSend & smSpinTheBinRequestCounter & smSpinTheBinAccountNumber, False)

        Catch ex As Exception
            frmError.Warning("retCatapult20.p_IbmEftSteerToDebitVer2", Err.Number, "Oops!")
            GoTo ExitSub
        End Try

        Exit Sub

ExitSub:
    End Sub

    ''' <summary>
    ''' The message code starts at position 2 of sData. Depending on that code, this method may arm
    ''' timers, record an expected response, or drop the message and decrement the queue count
    ''' instead of sending it.
    ''' </summary>
    Private Sub p_IbmEftTransmit(ByVal sData As String)

        ' This Static value survives between calls and supports duplicate balance-message
        ' detection. "14." messages never replace it.
        Static sLastMessageSent As String
        Dim sCaption As String
        Dim sMsg As String

        Try

            If tmPinPad.lIntType = 4 Then
                Exit Sub
            End If

            If Mid(sData & Space(5), 2, 3) = "21." Or Mid(sData & Space(5), 2, 3) = "27." Then
                If lmIbmEftInputtFieldTimout > 0 Then
                    ' For "21." and "27.", a positive timeout sets a deadline with both the tick
                    ' count and the timeout divided by 10. tmrDoEvents is started at a 1 ms
                    ' interval. For example, tick 50000 and timeout 3000 give 5000 + 300 = 5300.
                    lmIbmEftInputtFieldTimoutTick = (GetTickCount() / 10) + (lmIbmEftInputtFieldTimout / 10)
                    tmrDoEvents.Interval = 1
                    tmrDoEvents.Enabled = True
                End If
            End If

            If Mid(sData & Space(5), 2, 3) = "10." Then
                If lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(smIbmEftProgramLevel) > 1700 Then
                    ' Program levels above 1700 wait for a final EMV message after "10.". The
                    ' deadline is 100 scaled units, which is 1000 ticks, ahead.
                    bmEmvWaitForFinalMsg = True
                    lmEmvWaitForFinalTimer = (GetTickCount() / 10) + 100
                    p_LogMsg("p_IbmEftTransmit", "timer set for reset: " & GetTickCount() & ": " & lmEmvWaitForFinalTimer)
                End If
            End If

            If Mid(sData & Space(11), 2, 10) = "33.07.0000" Then
                If lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(smIbmEftProgramLevel) > 1700 Then
                    bmEmvWaitForFinalMsg = True
                    lmEmvWaitForFinalTimer = (GetTickCount() / 10) + 100
                    p_LogMsg("p_IbmEftTransmit", "timer set for cvm: " & GetTickCount() & ": " & lmEmvWaitForFinalTimer)
                End If
            End If

            'If we have already sent one 00.0000 message then don't send that message twice in a row
            If bmIbmEftOfflineSent Then
                If InStr(sData, "00.0000") = 2 Or InStr(sData, "10.") = 2 Then
                    p_IbmEftQueueCountDecrement()
                    Exit Sub
                End If
                bmIbmEftOfflineSent = (InStr(sData, "01.") <> 2)
            Else
                bmIbmEftOfflineSent = (InStr(sData, "00.0000") = 2)
            End If

            ' An expected-response code and its start tick are recorded only for the non-original
            ' protocol or file-system level 2 and above. For example, "11." expects "11.", while
            ' "28.10000104" expects "28.20000104".
            If Not (p_bPinPadOriginalProtocol()) Or lmIbmEftFileSystemLevel >= 2 Then

                ' Program levels 1000 and 1002 track only the "11." and "28.10000104" responses.
                If Not (smIbmEftProgramLevel = "1000" Or smIbmEftProgramLevel = "1002") Then

                    If InStr(sData, "11.") = 2 Or InStr(sData, "99.") = 2 Or InStr(sData, "60.") = 2 _
                    Or InStr(sData, "61.") = 2 Or InStr(sData, "63.") = 2 _
                    Or InStr(sData, "07.") = 2 Then

                        smIbmEftResponseToCome = Mid(sData, 2, 3)
                        lmIbmEftResponseTimer = GetTickCount()

                    ElseIf InStr(sData, "28.10000104") = 2 Then

                        smIbmEftResponseToCome = "28.20000104"
                        lmIbmEftResponseTimer = GetTickCount()

                    ElseIf InStr(sData, "33.01") = 2 Then

                        smIbmEftResponseToCome = "33.01"
                        lmIbmEftResponseTimer = GetTickCount()

                    ElseIf InStr(sData, "34.") = 2 Then

                        smIbmEftResponseToCome = "34."
                        lmIbmEftResponseTimer = GetTickCount()

                    ElseIf InStr(sData, "04.0") = 2 Then

                        smIbmEftResponseToCome = "04."
                        lmIbmEftResponseTimer = GetTickCount()

                    End If

                Else

                    If InStr(sData, "11.") = 2 Then

                        smIbmEftResponseToCome = Mid(sData, 2, 3)
                        lmIbmEftResponseTimer = GetTickCount()

                    ElseIf InStr(sData, "28.10000104") = 2 Then

                        smIbmEftResponseToCome = "28.20000104"
                        lmIbmEftResponseTimer = GetTickCount()

                    End If

                End If

            End If

            If Not (p_bPinPadOriginalProtocol()) Then
                If InStr(sData, "20.") = 2 Then
                    ' On the non-original protocol, sending "20." records the start of the poll
                    ' delay.
                    lmIbmEftPollDelayTime = GetTickCount()
                End If
            End If

            If Mid(sData, 2, 5) = "33.04" Then
                ' "33.04" arms a much longer final-message wait of 2000 scaled units, and it does
                ' so at every program level.
                bmEmvWaitForFinalMsg = True
                lmEmvWaitForFinalTimer = (GetTickCount() / 10) + 2000
            End If

            ' With duplicate tossing on, a "13." identical to the last message is dropped. So is a
            ' "14.01" right after a "13." when no EMV card is in the reader. While the card must
            ' be removed, every "13." is dropped.
            If bmTossDuplicateBalanceMsgs And Mid(sData, 2, 3) = "13." And sData = sLastMessageSent Then
                p_IbmEftQueueCountDecrement()
            ElseIf bmTossDuplicateBalanceMsgs And Mid(sData, 2, 5) = "14.01" And Mid(sLastMessageSent, 2, 3) = "13." And bmEmvCardInReader = False Then
                p_IbmEftQueueCountDecrement()
            ElseIf bmEmvMustRemoveCard And Mid(sData & Space(5), 2, 3) = "13." Then
                p_IbmEftQueueCountDecrement()
                p_LogMsg("p_IbmEftTransmit", "Must toss amount due message!!!")
            Else
                ' The message is kept as the transmit block and the retry count starts at 900.
                ' Assigning p_PinPadCommOutput is what puts the data on the line.
                smIbmEftTransmitBlock = sData
                bmIbmEftSent = True
                lmIbmEftRetryCount = 900
                If bmPinPadDownloadWaitForReboot And Mid(smIbmEftTransmitBlock & Space(10), 2, 7) = "00.0000" Then
                    ' While waiting for a reboot after a download, "00.0000" gets 20 times the
                    ' retries, which is 18000.
                    lmIbmEftRetryCount = lmIbmEftRetryCount * 20
                End If
                p_PinPadCommOutput = sData
                lmIbmEftSendMilliSeconds = GetTickCount()

                If Mid(smIbmEftTransmitBlock & Space(10), 2, 3) = "97." Then
                    ' "97." messages decrement the queue count immediately after they are sent.
                    p_IbmEftQueueCountDecrement()
                    bmIbmEftSent = True
                End If

                p_LogMsg("p_IbmEftTransmit", "Sent message: " & p_sIbmEftFormatForLog(sData))

            End If

            'This needs to happen last
            If Mid(sData, 2, 3) <> "14." Then sLastMessageSent = sData

        Catch ex As Exception
            frmError.Warning("retCatapult20.p_IbmEftTransmit", Err.Number, "Oops!")
            GoTo ExitSub
        End Try

        Exit Sub

ExitSub:
    End Sub

    ''' <summary>
    ''' The completion flag is set on entry. Even a check that stops early, because of an ID
    ''' mismatch or a pending download, makes later calls return at once.
    ''' </summary>
    Private Sub p_IbmEftVersionCheck()

        Dim bDownRevReqd As Boolean
        Dim bDeviceIdOk As Boolean
        Dim lCount As Integer
        Dim oTempStringParse As StringParse
        Dim sTempDeviceName As String = ""

        Try

            'R-12956
            If bmIbmEftVersionCheckComplete = True Then
                Exit Sub
            Else
                bmIbmEftVersionCheckComplete = True
            End If

            'Check to make sure this pin pad is the right device
            oTempStringParse = New StringParse
            With oTempStringParse
                .sFullString = tmPinPad.sDeviceNames
                ' When no device names are configured, or the pad reported no ID, the device is
                ' accepted. Otherwise the ID must match one segment, ignoring case. The first
                ' segment is kept for the status message.
                If .lCount = 0 Or Len(smIbmEftDeviceId) = 0 Then
                    bDeviceIdOk = True
                Else
                    bDeviceIdOk = False
                    'Used to print a message
                    sTempDeviceName = .sGetSegment(1)
                    For lCount = 1 To .lCount
                        If UCase(.sGetSegment(lCount)) = UCase(smIbmEftDeviceId) Then
                            bDeviceIdOk = True
                        End If
                    Next lCount
                End If
            End With
            oTempStringParse = Nothing
            ' A mismatch raises DoStatusMessage and stops before any init strings are sent, unless
            ' bSkipDeviceIdCheck is on.
            If Not (bDeviceIdOk) And Not (tmPinPad.bSkipDeviceIdCheck) Then
                CodeArchitects.VB6Library.Events.VB6StringEventDispatcher.Raise(Me, "DoStatusMessage", "Credit/Debit pad's setting (" & sTempDeviceName & ") does not match it's ID (" & smIbmEftDeviceId & ")")
                Exit Sub
            End If

            If Not (tmPinPad.bSkipVersionCheck) Then
                ' The handler receives bDownRevReqd together with the length and CRC of the
                ' contactless and contact EMV files. bDownRevReqd starts False and is read
                ' afterwards.
                DoPinpadEmvFileCheckEventDispatcher.Raise(Me, "DoPinpadEmvFileCheck", bDownRevReqd, lmIbmEftLenEmvClessFile, smIbmEftCrcEmvClessFile, lmIbmEftLenEmvContactFile, smIbmEftCrcEmvContactFile)
            End If

            'New Style Pin Pad .enc file check
            If Not (tmPinPad.bSkipVersionCheck) Then
                ' Any difference in parameter or program level, or a required download, records
                ' which download is expected and flags a waiting request. tmrDoEvents is started,
                ' and init strings are not sent on this path.
                If Not (smIbmEftParameterLevel = tmPinPad.sParameterLevel) Or Not (smIbmEftProgramLevel = tmPinPad.sProgramLevel) Or bDownRevReqd Then
                    bmIbmEftProgramDownloadExpected = Not (smIbmEftProgramLevel = tmPinPad.sProgramLevel)
                    bmIbmEftParameterDownloadExpected = Not (smIbmEftParameterLevel = tmPinPad.sParameterLevel)
                    bmPinPadDownRevRequestWaiting = True
                    tmrDoEvents.Interval = 1
                    tmrDoEvents.Enabled = True
                    Exit Sub
                Else
                    'R-12956
                    bmIbmEftVersionCheckComplete = True
                    ' Init strings are sent only when both levels match or the version check is
                    ' skipped.
                    p_IbmEftSendInitStrings()
                End If
            Else
                'R-12956
                bmIbmEftVersionCheckComplete = True
                p_IbmEftSendInitStrings()
            End If

        Catch ex As Exception
            frmError.Warning("retCatapult20.p_IbmEftVersionCheck", Err.Number, "Oops!")
            GoTo ExitSub
        End Try

        Exit Sub

ExitSub:
    End Sub
End Class
