' Routes one message received from the PIN pad by the code at characters 2 to 4 (two digits and a
' dot), updates the control's shared module-level flags, strings and counters, and often answers
' at once through p_IbmEftSend. Several exchanges run over many messages. The 09. and 33. codes
' step an EMV card through insert, authorization request and confirm. The 50. code starts a
' magstripe read that continues through a chain of 29. replies, and through 90. when the account
' data is encrypted. The 62. replies pace a file download one line at a time. Heavier work is
' handed off by setting a flag and starting tmrDoEvents or tmrIbmEftPoll with a 1 ms interval, so
' the timer handlers act after this routine returns.
Option Strict Off
Option Explicit On

Imports CodeArchitects.VB6Library
Imports CodeArchitects.VB6Library.Events
Imports lib_3enum10
Imports lib_3libbase
Imports Thermal.Utility

Partial Public Class retCatapult20
    Inherits CodeArchitects.VB6Library.VB6UserControl

    ''' <summary>
    ''' Offsets below are 1-based, and every code starts at character 2. Many fields take Mid$(s,
    ''' start, Len(s) - start), which stops one character before the end. For example, a
    ''' 10-character message read from 6 yields characters 6 to 9. Codes with no Case, and sub-codes
    ''' with no branch, change no state.
    ''' </summary>
    Private Sub p_IbmEftParseMessage(sMessage As String)

        'KEEP THIS: 
        'There won't be any error message handling built into this
        '   routine.  If a message isn't understood in this message,
        '   error handling should be built into one of the "child routines"
        '   that this routine calls.  This raises the chance that an unknown
        '   message will be understood by one of the Children, if the message
        '   is designed to be understood by the parent.  Error handling for 
        '   an unknown message that is being passed down the chain should be 
        '   in the routine that was designed to understand the message.

        Dim lMsg As Integer
        Dim oParse As StringParse
        Dim oFuncParse As StringParse
        Dim sCaption As String
        Dim sSequenceNo As String
        Dim sResponse As String
        Dim sEmvStatus As String
        Dim sPollType As String
        Dim sCardIssuerManagerResponse As String
        Dim sExpirationDate As String
        Dim sParm As String
        Dim sData As String
        Dim sResultCode As String
        Dim sDataSource As String
        Dim eMsgInput As egMSG_INPUT
        Dim sHelpFile As String
        Dim lItemCount As Integer
        Dim lCNT As Integer

        ' Both guards return before any state changes, so nothing is parsed unless the PIN pad app
        ' flag is set and the interface type is not 4.
        If Not bmPinPadApp Then Exit Sub
        If tmPinPad.lIntType = 4 Then
            Exit Sub
        End If
        ' The padding makes short messages compare as unequal instead of yielding a short
        ' substring. A message whose code is "00." sets only this flag, because no Case below
        ' matches "00.".
        If Mid$(sMessage & Space$(8), 2, 7) = "00.2000" Then
            bmIbmEftIllegalOfflineReceived = True
        End If

        sResultCode = ""
        ' The three characters include the dot, e.g. "33." from "x33.01...".
        sSequenceNo = Mid$(sMessage, 2, 3)
        Select Case sSequenceNo
            'Listed in sequence of importance/frequency High-Low

            '09	PinPad switch to EMV mode
            Case "09." 'p_IbmEftCardReadRequest
                ' The whole 09. branch is skipped unless EMV is supported. The padded read at
                ' character 11 gives a space on short messages, so no status Case matches.
                If tmPinPad.bEmvSupport Then
                    sEmvStatus = Mid$(sMessage & Space$(11), 11, 1)
                    Select Case sEmvStatus
                        ' All three flags are set together. bmEmvBadCardInReader later makes a
                        ' 33.05 confirm get logged instead of processed. bmEmvResetOnCardRemoval
                        ' makes the "R" removal path send 10.
                        Case "P" 'old card reader
                            bmEmvCardInReader = True
                            bmEmvBadCardInReader = True
                            bmEmvResetOnCardRemoval = True
                        ' Sends to the pad in a fixed order: AID screen (only with external AID),
                        ' then the 14. transaction type, then the amount message (only for quick
                        ' chip). The stored amount-due message is used when one exists; otherwise
                        ' the fixed 13.1500 is sent.
                        Case "I"
                            'new reader supports ICC card insert messages
                            bmEmvFallback = False
                            bmEmvCardInReader = True
                            If tmPinPad.bEmvExternalAid Then
                                ' AID selection screen 
                                Me.p_IbmEftSend("33.01.0000" & Chr(28) & Chr(28) & "C" & Chr(28) & Chr(28), False)
                            End If

                            'this gets changed by p_IbmEftOnlineRequest in 
                            ' the case of a return, so we set it here:
                            p_IbmEftSend("14." & smEmvTransType, False)
                            If tmPinPad.bEmvQuickChip Then
                                If Len(smIbmEftAmountDueMessage) > 0 Then
                                    Me.p_IbmEftSend(smIbmEftAmountDueMessage, False)
                                Else
                                    Me.p_IbmEftSend("13.1500", False)
                                End If
                            End If
                        ' On removal, if a magstripe read is armed, the code sends 10., clears the
                        ' stored 23. result and re-sends the 23. prompt so the customer can swipe.
                        ' Otherwise it clears the EMV card state.
                        Case "R" 'card removed
                            bmEmvMustRemoveCard = False
                            If bmPinpadMagstripeArmed Then
                                Me.p_IbmEftSend("10.", False)
                                smIbmEftMessage23 = ""
                                Me.p_IbmEftSend("23." & smPinpadMagstripeMessage & "." & smIbmEftMessage23Parms, False)
                            Else
                                bmEmvCardInReader = False
                                bmEmvNoBalanceMsgsDuringAuth = False
                                ' A pending final-message wait is simply consumed when the card
                                ' was not flagged bad. Otherwise the reset-on-removal path may
                                ' start a new wait.
                                If bmEmvWaitForFinalMsg And Not bmEmvBadCardInReader Then
                                    bmEmvWaitForFinalMsg = False
                                Else
                                    If bmEmvResetOnCardRemoval Then
                                        bmEmvResetOnCardRemoval = False
                                        ' The program level is compared as a number, e.g. "1800"
                                        ' gives 1800 > 1700. The deadline is the tick count
                                        ' divided by 10 plus 200; with GetTickCount's milliseconds
                                        ' that is about two seconds ahead.
                                        If VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(smIbmEftProgramLevel) > 1700 Then
                                            bmEmvWaitForFinalMsg = True
                                            lmEmvWaitForFinalTimer = CInt(modShareAPI.GetTickCount / 10 + 200)
                                        End If
                                        Me.p_IbmEftSend("10.", False)
                                    End If
                                    ' The amount due is re-shown only when a message is stored. An
                                    ' empty string sends nothing.
                                    If Len(smIbmEftAmountDueMessage) > 0 Then
                                        Me.p_IbmEftSend(smIbmEftAmountDueMessage, False)
                                    End If
                                End If
                                ' The stored signature prompt is re-sent only if a capture is
                                ' still pending and a prompt was saved.
                                If bmIbmEftSigCapPending And Len(smIbmEftSignatureMsg) > 0 Then
                                    Me.p_IbmEftSend(smIbmEftSignatureMsg, False)
                                End If
                            End If
                    End Select
                End If

            '95  PinPad barcode data
            Case "95."
                ' Only the 95.09909 variant is handled, and only while barcode input is armed. The
                ' Base64 text runs from character 12 to the next-to-last character; e.g. a
                ' 20-character message decodes characters 12 to 19. A CRLF is appended before
                ' passing it on.
                If Mid$(sMessage, 2, 8) = "95.09909" Then
                    If bBarcodeArmed Then
                        Me.p_ReceiveBarcode(1, VisualBasic6_Support.lib_3libbase_clsBaseENCODE_DefInstance.sCOMdecodeBase64(Mid$(sMessage, 12, Len(sMessage) - 12)) & vbCrLf)
                    End If
                End If

            Case "33." ' EMV intermediate message
                If tmPinPad.bEmvSupport Then
                    ' The EMV string object is created on first use, so the 02 and 05 sub-cases
                    ' below can read values from it even if no earlier 33. arrived.
                    If omEmvStr Is Nothing Then omEmvStr = New clsEmvStr
                    Call omEmvStr.SetEmvString(sMessage, bmEmvQuickChipTransaction)
                    ' The sub-code is characters 5 and 6, e.g. "02" from "x33.02...". Padding
                    ' gives spaces on short messages, so no sub-case runs.
                    sEmvStatus = Mid$(sMessage & Space$(10), 5, 2)
                    Select Case sEmvStatus
                        'EMV Open Complete/Status
                        Case "01" 'STAT
                            Call p_EmvStatusMessageReceived(sMessage)

                        'EMV Authorization Request
                        Case "02"
                            Call p_EmvResetTechnicalFallback()
                            ' The transaction is marked contactless exactly when no inserted card
                            ' was recorded by an earlier 09.I message.
                            bmEmvContactlessTransaction = Not bmEmvCardInReader
                            Call p_EmvSendPaymentType(sMessage)
                            ' The EMV string is captured now, but host processing runs from the
                            ' tmrDoEvents handler on its next tick, signalled by the flag set
                            ' here.
                            smIbmEftEmvMessage = omEmvStr.sGetEmvString(True)
                            bmIbmEFTEmvAuthRequestHostProcessing = True
                            tmrDoEvents.Interval = 1
                            tmrDoEvents.Enabled = True

                        Case "03"
                            Call p_EmvAuthReqMsgReceived()

                        'EMV Auth Confirm
                        Case "05" 'ACNF
                            sCardIssuerManagerResponse = omEmvStr.sGetEmvValue("D1010")
                            ' Only the issuer responses CDIV and CDIVN leave the bad-card flag as
                            ' it was. Any other value clears it, so a confirm is logged instead of
                            ' processed only for those two responses with a bad card recorded.
                            Select Case UCase(sCardIssuerManagerResponse)
                                Case "CDIV", "CDIVN"
                                Case Else
                                    bmEmvBadCardInReader = False
                            End Select
                            If bmEmvBadCardInReader Then
                                bmEmvBadCardInReader = False

                                p_LogWhyNot("p_IbmEftParseMessage", "Bad card in reader.", True)
                            Else
                                Call p_EmvAuthConfirmReceived()
                            End If

                        Case "07"
                            Call p_EmvModifyCvm()

                        Case "11"
                            Call p_EmvExternalAid(sMessage)

                        Case "12"
                            ' A status of "00" at characters 8 and 9 needs no reply. Any other
                            ' value, including a short message padded to spaces, gets the fixed
                            ' 33.12 response.
                            If Mid$(sMessage & Space$(10), 8, 2) = "00" Then
                            Else
                                p_IbmEftSend3312("33.12.0000" & Chr(28) & "0" & Chr(28))
                            End If
                    End Select
                End If
            Case "04." 'p_IbmEftBalanceDueReceived
                If tmPinPad.bEmvSupport Then
                    Call p_EmvSendBalanceDue()
                End If


            ' The poll type is characters 5 and 6. Unlisted types are ignored.
            Case "11."
                sPollType = Mid$(sMessage, 5, 2)
                Select Case sPollType

                    Case "04"
                        If Len(smIbmEftAmountDue) > 0 Then
                        End If
                        ' An "04" poll always resets the poll tick count to the amount-due
                        ' constant, whatever the amount.
                        lmIbmEftPollTickCount = lmIBM_EFT_POLL_AMOUNT_DUE

                    Case "06"
                        ' Sub-type "06" stops the signature retry and re-sends 29.10000712 but
                        ' leaves the pending flag set. Sub-type "11" also clears it, and only when
                        ' the program level is not "1000".
                        If bmIbmEftSigCapPending Then
                            ' received an ACK to a signature capture request:
                            lmIbmEftSigCapTickCount = 0 'no need for retry, we received ack
                            Me.p_IbmEftSend("29.10000712", False)
                        End If

                    Case "11"
                        If smIbmEftProgramLevel <> "1000" Then
                            If bmIbmEftSigCapPending Then
                                ' received an ACK to a signature capture request:
                                lmIbmEftSigCapTickCount = 0 'no need for retry, we received ack
                                bmIbmEftSigCapPending = False
                                Me.p_IbmEftSend("29.10000712", False)
                            End If
                        End If

                End Select


            '01	Download Terminal Type
            Case "01." 'p_IbmEftDeviceIdReceived
                ' The raw message is kept for the reboot wait logic before any fields are parsed.
                smPinpadWaitForRebootOnlineMsg = sMessage
                ' If this message follows the online request sent for an EMV tweak, that flag is
                ' consumed and the steering state is kept. Otherwise the steering flag and the
                ' fallback CIDV count start over.
                If bmEmvInTweakOnlineSent Then
                    bmEmvInTweakOnlineSent = False
                Else
                    bmSteeredOnce = False
                    lmEmvFallbackCidvCount = 0
                End If
                bmResetReceived = False
                ' Program and parameter levels are fixed 4-character fields at 5 to 8 and 9 to 12,
                ' e.g. "x01.17000123" gives program "1700" and parameter "0123".
                smIbmEftProgramLevel = Mid$(sMessage, 5, 4)
                smIbmEftParameterLevel = Mid$(sMessage, 9, 4)
                bmIbmEftSentOnlineRequest = False

                bmIbmEftVersionCheckComplete = True
                ' When the response still awaited begins with "07.", the device id is set to OPOS
                ' and the version check runs again. Otherwise the init strings are sent. The
                ' fallback prompts are set in both cases.
                If Len(smIbmEftResponseToCome) > 0 And _
                    Strings.Left(smIbmEftResponseToCome & "1234", 3) = "07." Then
                    smIbmEftDeviceId = "OPOS"
                    p_IbmEftVersionCheck()
                Else
                    p_IbmEftSendInitStrings()
                End If
                Call p_EmvSetPromptsForFallback()

            '02	Download Program
            Case "02." 'p_IbmEftDownloadProgram
                Call p_IbmEftDownloadProgram(sMessage)
            Case "59."

                ' Only a "1" at character 13 starts the parameter download. Any other value, or a
                ' message too short to reach 13, does nothing.
                If "1" = Mid$(sMessage, 13, 1) Then
                    p_IbmEftDownloadParameter()
                End If

            Case "03." 'p_IbmEftSessionKeyLoad
                ' The result code is characters 5 to 7. Val turns "000", and text with no leading
                ' digits, into 0, so only a numeric non-zero code such as "012" shows the message
                ' box.
                sResultCode = Mid$(sMessage, 5, 3)
                If Val(sResultCode) <> 0 Then
                    sCaption = "Debit Pad reports failed session key injection.  Call support."
                    eMsgInput = 0
                    sHelpFile = ""
                    Call modShareMSG.MSGbx(sCaption, eMsgInput, sHelpFile)

                End If

            'Interpret response to an Application Menu message
            Case "61." 'p_IbmEftMenuData
                'message headers are separated with 0x1C, 
                'function headers are separated with 0x1D.
                oParse = New StringParse()
                oParse.sSeparator = Chr(28)
                ' Parsing starts at character 6, past the code and the next two characters.
                oParse.sFullString = Mid$(sMessage, 6)


                ' Segments are scanned in order, and a later 14/1 segment overwrites an earlier
                ' one. For example, a segment "14", Chr(29), "1", Chr(29), "0123" sets the
                ' parameter level to "0123". If there are no segments, the loop does not run.
                For lMsg = 1 To oParse.lCount
                    oFuncParse = New StringParse()
                    oFuncParse.sSeparator = Chr(29)
                    oFuncParse.sFullString = oParse.sGetSegment(lMsg)
                    If oFuncParse.lGetSegment(1) = 14 And _
                        oFuncParse.lGetSegment(2) = 1 Then 'parameter Level
                        smIbmEftParameterLevel = oFuncParse.sGetSegment(3)

                    End If
                    oFuncParse = Nothing
                Next
                oParse = Nothing

            Case "63." 'p_IbmEftFindFileData
                oParse = New StringParse()
                oParse.sSeparator = Chr(28)
                oParse.sFullString = Mid$(sMessage, 5)


                ' Each 63. reply advances the find-file index once, so replies must arrive in the
                ' order the names were stored. Replies after the index reaches the count are
                ' parsed but otherwise ignored.
                If lmIbmEftFindFileIdx < lmIbmEftFindFileCount Then
                    lmIbmEftFindFileIdx += 1
                    Select Case smIbmEftFindFileNames(lmIbmEftFindFileIdx)
                        Case "/HOST/EMVCLESS.XML"
                            ' A first segment starting with 0 means the file was found, and the
                            ' rest of that segment is its length; -1 marks a missing file. Any
                            ' Chr(3) is stripped from the CRC.
                            If Strings.Left(oParse.sGetSegment(1), 1) = "0" Then
                                ' For example, a first segment of "0004096" gives Mid$ "004096",
                                ' and CInt stores 4096.
                                lmIbmEftLenEmvClessFile = CInt(Mid$(oParse.sGetSegment(1), 2))
                                smIbmEftCrcEmvClessFile = oParse.sGetSegment(2)
                                Call VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.COMstringGSub(Chr(3), "", smIbmEftCrcEmvClessFile)
                            Else
                                lmIbmEftLenEmvClessFile = -1 'File not found
                            End If
                        Case "/HOST/EMVCONTACT.XML"
                            If Strings.Left(oParse.sGetSegment(1), 1) = "0" Then
                                lmIbmEftLenEmvContactFile = CInt(Mid$(oParse.sGetSegment(1), 2))
                                smIbmEftCrcEmvContactFile = oParse.sGetSegment(2)
                                Call VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.COMstringGSub(Chr(3), "", smIbmEftCrcEmvContactFile)
                            Else
                                lmIbmEftLenEmvContactFile = -1 'File not found
                            End If
                        ' Names other than the two EMV files advance the index and record nothing.
                        Case Else

                    End Select
                End If

                oParse = Nothing


            '07	Display Version
            Case "07." 'p_IbmEftVersionCheck
                ' The parameter level survives into the parse only for the FileWrite update
                ' method. Otherwise it starts at "0000". The device id is always cleared first, so
                ' layouts that set no id leave it empty.
                If tmPinPad.sswUpdateMethod = "FileWrite" Then
                Else
                    smIbmEftParameterLevel = "0000"
                End If
                smIbmEftDeviceId = ""

                oParse = New StringParse()
                oParse.sSeparator = Chr(28)
                oParse.sFullString = sMessage
                ' The layout is chosen by segment count. With more than 11 segments, segment 11 is
                ' used only if it reads above zero, and the program level is taken from segment
                ' 10, falling back to segment 9 when segment 10 reads as 0. With exactly 11
                ' segments, fields 2, 10 and 11 are used as given.
                If oParse.lCount > 11 Then
                    If oParse.lGetSegment(11) > 0 Then
                        smIbmEftParameterLevel = oParse.sGetSegment(11)
                    End If
                    smIbmEftProgramLevel = Strings.Left(oParse.sGetSegment(10), 4)
                    If VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(smIbmEftProgramLevel) = 0 Then
                        smIbmEftProgramLevel = Strings.Left(oParse.sGetSegment(9), 4)
                    End If
                ElseIf oParse.lCount = 11 Then
                    smIbmEftDeviceId = oParse.sGetSegment(2)
                    smIbmEftProgramLevel = oParse.sGetSegment(10)
                    smIbmEftParameterLevel = Strings.Left(oParse.sGetSegment(11), 4)
                ElseIf Len(sMessage) > 68 Then 'The V5 changes the layout
                    smIbmEftParameterLevel = Mid$(sMessage, 61, 4)
                    smIbmEftProgramLevel = Mid$(sMessage, 65, 4)
                    smIbmEftDeviceId = Mid$(sMessage, 11, 6)
                ElseIf Len(sMessage) = 63 Then 'shorter message
                    smIbmEftParameterLevel = Mid$(sMessage, 55, 4)
                    smIbmEftProgramLevel = Mid$(sMessage, 59, 4)
                    smIbmEftDeviceId = Mid$(sMessage, 11, 6)
                End If
                p_IbmEftVersionCheck()
                ' The parameter sent is "1" only when the program level is above 1700, quick pay
                ' is on and the minimum signature amount is above zero. Otherwise it stays "0".
                sParm = "0"
                If VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(smIbmEftProgramLevel) > 1700 Then
                    If bmEmvQuickPay AndAlso VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.cCOMccur(tmPinPad.sMinSignAmt) > 0 Then sParm = "1"
                End If
                Me.p_IbmEftSendParm(0, 19, 9, 0, sParm)


            '10	PinPad Reset Button Pressed
            Case "10."
                ' The reset event is raised first. The amount-due message is re-sent only when an
                ' amount is stored, and the reset is recorded only after the transaction was
                ' steered once.
                VB6EventDispatcher.Raise(Me, "PinPadResetEvent")
                If Len(smIbmEftAmountDue) > 0 Then
                    Me.p_IbmEftSend(smIbmEftAmountDueMessage, False)
                End If
                If bmSteeredOnce Then bmResetReceived = True

            Case "19."


                p_IbmEftSpinTheBin(sMessage)

                ' After the bin lookup, if the minimum cash-back balance reads above zero, the
                ' cash-back limit is appended as five digits, e.g. a limit of "40" sends
                ' 28.1000030400040.
                If VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(smMinimumBalanceForCashBack) > 0 Then
                    Me.p_IbmEftSend("28.10000304" & VB6Methods.Format6(VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(smIbmEftCashBackLimit), "00000", 0, 0), False)
                End If

            Case "20."
                ' An acknowledgement is taken only outside the original protocol and below a
                ' program level other than "1000". Either a pending capture or an EMV signature
                ' wait triggers the same stop-retry and re-request as the 11. poll.
                If Not p_bPinPadOriginalProtocol() Then
                    If smIbmEftProgramLevel <> "1000" Then
                        If bmIbmEftSigCapPending Or bmIbmEFTEmvWaitingForSignature Then
                            ' received an ACK to a signature capture request:
                            lmIbmEftSigCapTickCount = 0 'no need for retry, we received ack
                            bmIbmEftSigCapPending = False
                            Me.p_IbmEftSend("29.10000712", False)
                        End If
                    End If
                End If

            '21	Get Single Line Input Field
            Case "21.", "27."

                ' Codes 21. and 27. share one handler. The pending prompt is cleared before the
                ' result is stored, so the poll handler sees a finished field.
                bmIbmEftInputFieldPending = False
                lmIbmEftInputFieldPendingPromptID = 0

                ' The status is the single character at 5, padded so a short message still yields
                ' a character. The value is characters 6 to Len-1, or empty when the message has 6
                ' characters or fewer.
                lmIbmEftInputFieldStatus = VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(Mid$(sMessage & Space$(5), 5, 1))

                If Len(sMessage) > 6 Then
                    smIbmEftInputFieldValue = Mid$(sMessage, 6, Len(sMessage) - 6)
                Else
                    smIbmEftInputFieldValue = ""
                End If


                bmIbmEftInputFieldReceived = True  'indicates the data is ready to retrieve
                tmrIbmEftPoll.Interval = 1      'set for immediate event
                tmrIbmEftPoll.Enabled = True  'get the data from the pinpad port

            '23	Read Track Information From Magstripe Card
            Case "23."
                ' The read result at character 5 chooses the reply. "0" keeps the whole message
                ' for later and clears the stored P2PE block. "1" re-prompts with the prompt text
                ' lowercased inside "Read failed, ... again.". "2" re-arms the original prompt.
                ' Any other value sends nothing.
                sResponse = Mid$(sMessage & Space$(5), 5, 1)
                Select Case sResponse
                    Case "0"
                        smIbmEftMessage23 = sMessage
                        smIbmEftP2peEtb = ""
                        Me.p_IbmEftSend("29.00000400", False)
                    Case "1"
                        'reload the command prompt to let the customer swipe again
                        Me.p_IbmEftSend("23.Read failed, " & LCase$(smPinpadMagstripeMessage) & " again." & smIbmEftMessage23Parms, False)
                    Case "2"
                        Me.p_IbmEftSend("23." & smPinpadMagstripeMessage & "." & smIbmEftMessage23Parms, False)
                    Case Else
                        'unknown device response
                End Select

            '24	Interrupt Data
            Case "24." ' p_IbmEftInterruptData
                ' The input timer is cleared on every 24. message, before any of the branches
                ' below.
                lmIbmEftInputFieldTimer = 0
                'process this first to prevent magstripe reads from bleeding into EMV 
                If bmExtAidManualSelectionInProcess Then
                    p_ExtAidManualSelectionReadComplete(sMessage)
                Else
                    If bmEmvCardInReader Then bmEmvResendTransType = True
                    ' During an EMV partial tender, the keyed value is handed to the EMV string as
                    ' PartialTenderResponse, and the poll timer is started with a deadline 350
                    ' units ahead. Here the value is taken without a length check, so the message
                    ' must reach at least character 6.
                    If tmPinPad.bEmvSupport And bmEmvPartialTenderInProcess Then
                        smIbmEftInputFieldValue = Mid$(sMessage, 6, Len(sMessage) - 6)
                        If omEmvStr Is Nothing Then omEmvStr = New clsEmvStr
                        Call omEmvStr.SetVariableValue("PartialTenderResponse", smIbmEftInputFieldValue)
                        bmEmvPartialTenderInProcess = False
                        bmIbmEftInputFieldReceived = True
                        lmIbmEftInputFieldTimer = CInt(modShareAPI.GetTickCount / 10 + 350)
                        tmrIbmEftPoll.Interval = 1
                        tmrIbmEftPoll.Enabled = True
                    ElseIf bmIbmEftDonationInProgress = False And bmIbmEftLoyalityConfirmationInProgress = False And bmIbmEftPharmInputInProgress = False Then
                        If Mid$(sMessage, 5, 1) = "0" Then
                            If Mid$(sMessage, 6, 1) = Chr(27) Then
                                PinPadReset()
                                If bmSteeredOnce Then bmResetReceived = True

                            Else
                                Me.p_IbmEftSend("04.0" & Mid$(sMessage, 6, 1), False)
                                Me.p_IbmEftSend("19.9" & smSpinTheBinRequestCounter & smSpinTheBinAccountNumber, False)
                            End If
                        End If
                    Else
                        ' One of the three prompts was active, so the result is stored like a 21.
                        ' reply. All three flags are cleared, so the next 24. falls to the branch
                        ' above.
                        bmIbmEftInputFieldPending = False
                        lmIbmEftInputFieldStatus = VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(Mid$(sMessage & Space$(5), 5, 1))

                        If Len(sMessage) > 6 Then
                            smIbmEftInputFieldValue = Mid$(sMessage, 6, Len(sMessage) - 6)
                        Else
                            smIbmEftInputFieldValue = ""
                        End If

                        bmIbmEftDonationInProgress = False
                        bmIbmEftLoyalityConfirmationInProgress = False
                        bmIbmEftPharmInputInProgress = False
                        bmIbmEftInputFieldReceived = True  'indicates the data is ready to retrieve
                        tmrIbmEftPoll.Interval = 1      'set for immediate event
                        tmrIbmEftPoll.Enabled = True  'get the data from the pinpad port
                    End If
                End If

            '25	Timeout/Error
            Case "25."
                ' "25.0@" is treated as the cancel of a signature capture, and it stops retries
                ' like an acknowledgement. Other 25. messages raise DoError: "0B" at characters 5
                ' and 6 gives a Declined error, and anything else gives the generic Error.
                If Mid$(sMessage, 2, 5) = "25.0@" Then
                    If bmIbmEftSigCapPending Then
                        ' received a cancel of a signature capture request:
                        lmIbmEftSigCapTickCount = 0 'no need for retry, we received cancel
                        bmIbmEftSigCapPending = False
                        Me.p_IbmEftSend("29.10000712", False)
                    End If
                Else

                    If Mid$(sMessage, 5, 2) = "0B" Then
                        DoErrorEventDispatcher.Raise(Me, "DoError", "PinpadTcError", eretErrCode.lgErrTooMuchRx, "Declined")
                    Else
                        DoErrorEventDispatcher.Raise(Me, "DoError", "PinpadTcError", eretErrCode.lgErrInvalidParm, "Error")
                    End If
                End If

            '50	Start Capture of Input Magstripe Track Data
            Case "50."
                ' The data source is the single character at 62. Only "h" or "d" mark the read as
                ' contactless, and this flag later chooses between the 0606 and 0406 requests.
                sDataSource = Mid$(sMessage, 62, 1)
                If sDataSource = "h" Or sDataSource = "d" Then
                    bmIbmEftDataSourceContactless = True
                Else
                    bmIbmEftDataSourceContactless = False
                End If
                lmContactlessMagstripeDeviceType = -1 'Disable tokenization
                If tmPinPad.bEmvSupport Then
                    If omEmvStr IsNot Nothing Then
                        ' The EMV fallback variable is set true only when fallback is active and
                        ' the issuer response is CDIV or technical fallback is allowed. The
                        ' technical fallback state is reset afterwards, so the value is captured
                        ' before it is cleared.
                        omEmvStr.SetVariableValue("fallback", VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.sCOMcstrFromBool(bmEmvFallback And (omEmvStr.sGetEmvValue("D1010") = "CDIV" Or tmPinPad.bmEmvAllowTechnicalFallback)))
                        Call p_EmvResetTechnicalFallback()
                    End If
                End If
                smIbmEftAccountName = ""
                If Not p_bPinPadOriginalProtocol() Then
                    lmIbmEftPollTickCount = 0
                End If
                ' The raw 50. message is kept as the auth message. The next request depends on
                ' P2PE support, and its reply continues the chain in the 29. branch.
                smAuthMessage = sMessage
                If tmPinPad.bP2peSupport Then
                    Me.p_IbmEftSend("29.10000414", False)
                Else
                    Me.p_IbmEftSend("29.10000402", False)
                End If


            Case "28." 'Debit card response
                ' Only this exact 11-character prefix ends the pad date check that a 29.20000202
                ' reply began.
                If "28.30000202" = Mid$(sMessage, 2, 11) Then
                    bmEmvVerifyingDate = False
                End If
            Case "29."
                ' Each 29.2 or 29.6 reply matched below sends the next 29.1 request, so a read
                ' walks 0414, 0402, then 0606 (contactless) or 0406. Because the branches are
                ' tested in order, the 11-character matches are checked before the shorter 007
                ' prefixes further down.
                If "29.20000400" = Mid$(sMessage, 2, 11) Then
                    'KEEP THIS: Format is : 29.200004004ppppPANxx/yy
                    lCNT = InStr(sMessage, Chr(3))
                    ' A Chr(3) past position 13 is required; the expiration is the text before
                    ' it, e.g. with Chr(3) at 18 it is characters 13 to 17.
                    If lCNT > 13 Then
                        sExpirationDate = Trim$(Mid$(sMessage & Space$(13), 13, lCNT - 13))
                        smMagstripeExpirationDate = sExpirationDate
                    End If
                    ' On a P2PE device the swipe is not reported yet. The next request is sent,
                    ' and its 0395 reply decides between raising the swipe and asking for the
                    ' encrypted block.
                    If tmPinPad.bP2peSupport Then
                        Me.p_IbmEftSend("29.10000395", False)
                    Else
                        Call p_RaiseMagstripeReceived()
                    End If
                ElseIf "29.20000395" = Mid$(sMessage, 2, 11) Then
                    'Test for either plain text pan or an encrypted pan from a P2PE device
                    bmIbmEftIfPanEnctypted = False
                    lCNT = InStr(sMessage, Chr(3))
                    If lCNT > 13 Then
                        ' A value before Chr(3) that reads as non-zero marks the PAN encrypted,
                        ' which asks for the 90.1 block instead of raising the swipe.
                        bmIbmEftIfPanEnctypted = (VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(Mid$(sMessage & Space$(13), 13, lCNT - 13)) <> 0)
                    End If
                    If bmIbmEftIfPanEnctypted Then
                        Call Me.p_IbmEftSend("90.1", False)
                    Else
                        ' not encrypted 
                        Call p_RaiseMagstripeReceived()
                    End If
                ElseIf "29.20000414" = Mid$(sMessage, 2, 11) Then
                    ' This records whether the PAN is encrypted and moves on to the account name
                    ' request. The 0406 branch reads the flag later.
                    lCNT = InStr(sMessage, Chr(3))
                    If lCNT > 13 Then
                        bmIbmEftIfPanEnctypted = (VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(Mid$(sMessage & Space$(13), 13, lCNT - 13)) <> 0)
                    End If
                    Me.p_IbmEftSend("29.10000402", False)

                ElseIf "29.60000414" = Mid$(sMessage, 2, 11) Then
                    Me.p_IbmEftSend("29.10000402", False)

                ElseIf "29.20000402" = Mid$(sMessage, 2, 11) Or _
                       "29.60000402" = Mid$(sMessage, 2, 11) Then
                    ' The account name is characters 13 to Len-1. The next request is 0606 for
                    ' contactless reads and 0406 otherwise, and the 0606 reply also ends in a 0406
                    ' request.
                    smIbmEftAccountName = Mid$(sMessage, 13, Len(sMessage) - 13)
                    If bmIbmEftDataSourceContactless Then
                        Me.p_IbmEftSend("29.00000606", False)
                    Else
                        Me.p_IbmEftSend("29.10000406", False)
                    End If

                ElseIf "29.20000606" = Mid$(sMessage, 2, 11) Or _
                       "29.60000606" = Mid$(sMessage, 2, 11) Then
                    p_ExtractContactlessMagstripeDeviceType(sMessage)
                    Me.p_IbmEftSend("29.10000406", False)

                ElseIf "29.20000406" = Mid$(sMessage, 2, 11) Or _
                       "29.60000406" = Mid$(sMessage, 2, 11) Then

                    ' The track text is wrapped as "%" plus the data plus "?%", e.g. data
                    ' "B123^NAME" gives "%B123^NAME?%". Encrypted P2PE reads ask for the 90.1
                    ' block, and the auth request then starts from the 90. branch. All others
                    ' start it now through tmrDoEvents.
                    smTrack1Data = "%" & Mid$(sMessage, 13, Len(sMessage) - 13) & "?%"
                    Call p_GetEncryptedPan(sMessage)
                    If tmPinPad.bP2peSupport And bmIbmEftIfPanEnctypted Then
                        smIbmEftP2peEtb = ""
                        Call p_IbmEftSend("90.1", False)
                    Else
                        bmIbmEFTAuthRequestWaiting = True
                        bmIbmEFTAuthRequestHostProcessing = True
                        tmrDoEvents.Interval = 1
                        tmrDoEvents.Enabled = True
                    End If
                ElseIf "29.20000712" = Mid$(sMessage, 2, 11) Then
                    ' SIGNATURE REQUEST
                    lmIbmEftSigBlockCnt = CInt(Mid$(sMessage, 13, 1))
                    lmIbmEftSigBlockCurr = 0
                    smIbmEftSigData = ""
                    ' Only request signature data if 1 or more blocks.
                    If lmIbmEftSigBlockCnt > 0 Then
                        Me.p_IbmEftSend("29.10000700", False)
                    End If

                ElseIf "29.200007" = Mid$(sMessage, 2, 9) Then
                    ' SIGNATURE DATA
                    lItemCount = CInt(Mid$(sMessage, 11, 2))
                    If lItemCount = lmIbmEftSigBlockCurr Then
                        smIbmEftSigData = smIbmEftSigData & Mid$(sMessage, 13, Len(sMessage) - 13)
                        ' Request next block
                        lmIbmEftSigBlockCurr += 1
                        If lmIbmEftSigBlockCurr < lmIbmEftSigBlockCnt Then
                            Me.p_IbmEftSend("29.100007" & VB6Methods.Format6(lmIbmEftSigBlockCurr, "00", 0, 0), False)
                        Else
                            ' Convert Signature to OPOS Format.
                            Call p_CvtSigToOpos(smIbmEftSigData)
                            VB6StringEventDispatcher.Raise(Me, "PinPadSignatureData", smOposSignature)
                            bmIbmEFTEmvWaitingForSignature = False
                            ' With an EMV card still inserted, the transaction type is sent again
                            ' after a delay of 300 units past the current tick.
                            If bmEmvCardInReader Then
                                bmEmvResendTransType = True
                                lmIbmEftResumeTransTick = CInt(modShareAPI.GetTickCount / 10 + 300)
                            End If
                        End If
                    End If
                ElseIf "29.300007" = Mid$(sMessage, 2, 9) Or _
                       "29.400007" = Mid$(sMessage, 2, 9) Or _
                       "29.500007" = Mid$(sMessage, 2, 9) Or _
                       "29.600007" = Mid$(sMessage, 2, 9) Then
                    ' Notify caller that no data is available if there are errors.
                    VB6StringEventDispatcher.Raise(Me, "PinPadSignatureData", "")
                ElseIf "29.20000810" = Mid$(sMessage, 2, 11) Then
                    ' Three spaces are prefixed before the last two characters are dropped, so a
                    ' short remainder cannot make the Left length negative. Trimming then removes
                    ' them. For example, a 12-character remainder keeps its first 10 characters.
                    smIbmEftIbmEftKsn = "   " & Mid$(sMessage, 13)
                    smIbmEftIbmEftKsn = Trim$(Strings.Left(smIbmEftIbmEftKsn, Len(smIbmEftIbmEftKsn) - 2))
                ElseIf "29.20000202" = Mid$(sMessage, 2, 11) Then
                    ' Characters 13 to 18 are passed as the pad's date, and the verifying flag is
                    ' set after the check is called.
                    Call p_EmvVerifyPinpadDate(Mid$(sMessage, 13, 6))
                    bmEmvVerifyingDate = True
                ElseIf "0000202" = Mid$(sMessage, 6, 7) Then
                    bmEmvVerifyingDate = False
                End If
            Case "90."
                ' The 90. reply is used only on P2PE devices. A "90.10" reply stores the encrypted
                ' block from character 7. Any 90. reply then starts either the auth request or, if
                ' a 23. read result is stored, the message-23 handling.
                If tmPinPad.bP2peSupport Then
                    If Mid$(sMessage, 2, 5) = "90.10" Then
                        smIbmEftP2peEtb = Mid$(sMessage, 7)
                    End If

                    If Len(smIbmEftMessage23) = 0 Then
                        bmIbmEFTAuthRequestWaiting = True
                        bmIbmEFTAuthRequestHostProcessing = True
                        tmrDoEvents.Interval = 1
                        tmrDoEvents.Enabled = True
                    Else
                        bmIbmEFTmessage23Waiting = True
                        tmrDoEvents.Interval = 1
                        tmrDoEvents.Enabled = True
                    End If
                End If


            '62	Download File
            Case "62."
                ' A "0" status acknowledges the last line. If more data remains, the next line is
                ' sent and the progress form is updated, so each acknowledgement pulls exactly one
                ' line.
                If "0" = Mid$(sMessage, 5, 1) Then

                    If bmPinpadDownloadInPtogress Then
                        If omFileBinaryReader.bEOF = False Then
                            ' Still data left to read from file.
                            sData = omFileBinaryReader.sFileLineInput
                            p_IbmEftSend(sData, False)

                            lmPinpadDownloadBLockCurr += 1
                            frmPinPadDownload.StatusUpdate(lmPinpadDownloadBLockCurr, Me)
                        Else
                            ' File has been sent all done
                            omFileBinaryReader.FileClose()
                            Call VisualBasic6_Support.lib_3libbase_clsBaseFILE_DefInstance.bCOMfileDelete(smPinpadDownloadFile, True)
                            bmPinpadDownloadInPtogress = False

                            ' If this is a signed file or need to wait for reboot
                            If bmPinpadDownloadSignedFile Or bmPinPadDownloadWaitForReboot Then
                                frmPinPadDownload.StatusUpdate(lmPinpadDownloadBLockCurr, Me)
                                VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.COMsleep(100)
                                p_IbmEftSend("97.", False)
                                bmPinpadDownloadSignedFile = False

                                If bmPinPadDownloadWaitForReboot = True Then
                                    lmPinpadWaitForRebootState = 1
                                    lmPinpadWaitForRebootTime = CInt(modShareAPI.GetTickCount / 10)
                                    lmPinpadWaitForRebootFailSafe = lmPinpadWaitForRebootTime

                                    tmrDoEvents.Interval = 250
                                    tmrDoEvents.Enabled = True

                                Else
                                    VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.COMsleep(500)
                                End If
                            End If
                            ' Close Form
                            VB6Methods.Unload6(frmPinPadDownload)
                            ' The success event is raised here only when no reboot wait was
                            ' started. The progress form is unloaded in both cases.
                            If Not bmPinPadDownloadWaitForReboot Then
                                PinPadDownloadEventEventDispatcher.Raise(Me, "PinPadDownloadEvent", True, "")
                            End If
                        End If
                    End If
                Else    ' Start error handling
                    ' Errors are acted on only during a download. The status digit chooses the
                    ' caption, with unknown digits mapped to "Unknown error.". The reader is
                    ' closed, the file deleted and the failure event raised with that caption.
                    If (bmPinpadDownloadInPtogress) Then
                        Select Case Mid$(sMessage, 5, 1)
                            Case "1"
                                sCaption = "Message out of order."
                            Case "2"
                                sCaption = "File I/O error."
                            Case "3"
                                sCaption = "Data error."
                            Case "9"
                                sCaption = "Abort current block."
                            Case Else
                                sCaption = "Unknown error."
                        End Select

                        ' If in a download mode close the download process and notify user.
                        omFileBinaryReader.FileClose()
                        Call VisualBasic6_Support.lib_3libbase_clsBaseFILE_DefInstance.bCOMfileDelete(smPinpadDownloadFile, True)
                        bmPinpadDownloadInPtogress = False

                        PinPadDownloadEventEventDispatcher.Raise(Me, "PinPadDownloadEvent", False, sCaption)
                    End If
                End If
            Case "99."
                ' Outside the original protocol, status digits 1 to 3 are logged with their
                ' reason. Any other value, including 0, is ignored.
                If Not p_bPinPadOriginalProtocol() Then
                    Select Case VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(Mid$(sMessage, 5, 1))
                        Case 1
                            Call p_LogMsg("p_IbmEftParseMessage", "PinPad parameter not set: Error")
                        Case 2
                            Call p_LogMsg("p_IbmEftParseMessage", "PinPad parameter not set: Insufficient memory")
                        Case 3
                            Call p_LogMsg("p_IbmEftParseMessage", "PinPad parameter not set: Set not allowed")
                    End Select
                End If

        End Select
    End Sub

End Class
