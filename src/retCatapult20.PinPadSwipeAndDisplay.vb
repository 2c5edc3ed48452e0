' Drives a PIN pad from the register control: signature-capture shutdown, disclaimer text,
' subtotal and debit steering, swipe-first and verify-amount settings, transaction types and
' languages, customer-display text, framing of inbound device data and EMV tag lookup.
' Customer-display text normally enters through PinPadWriteCustDisp2, which builds, dedups and
' lays out the text and then calls PinPadWriteCustDisp. That method sends the text to the device
' when armed, or queues it in smPinPadCustDispMsgs otherwise. State lives in the shared tmPinPad
' record and module fields, and interface type 4 skips most EFT messages. Most methods report
' exceptions through frmError.Warning.
Option Strict Off
Option Explicit On

Imports CodeArchitects.VB6Library

Partial Public Class retCatapult20
    Inherits CodeArchitects.VB6Library.VB6UserControl

    ''' <summary>
    ''' Does nothing unless the pad is armed and not on interface type 4. With an EMV card in the
    ''' reader it flags the transaction type for resending and sets a resume tick 300 units ahead on
    ''' GetTickCount/10, so a tick of 50000 gives 5300.
    ''' </summary>
    Public Sub PinpadSigCaptureDisable()
        Try
            If Not bmPinPadArmed Then Exit Sub
            If tmPinPad.lIntType = 4 Then Exit Sub

            bmIbmEftSigCapPending = False
            smIbmEftSignatureMsg = ""
            If bmEmvCardInReader Then
                bmEmvResendTransType = True
                lmIbmEftResumeTransTick = CInt(GetTickCount() / 10 + 300)
            End If

            ' The input-field prompt ID is cleared only after the "15.6" message is sent.
            p_IbmEftSend("15.6", False)
            lmIbmEftInputFieldPendingPromptID = 0
        Catch ex As Exception
            frmError.Warning("retCatapult20.PinpadSigCaptureDisable", Err.Number, "Oops!")
        End Try
    End Sub

    Public Sub PinPadSigDisclaimer(ByVal sSigDisclaimer As String)
        Try
            ' Padding with 160 spaces means every Left/Mid slice below returns full length, even
            ' for a short or empty disclaimer.
            sSigDisclaimer = sSigDisclaimer & Space(160)
            'Capture first 40 characters for first line
            tmPinPad.sSigDisclaimer = Strings.Left(sSigDisclaimer, tmPinPad.lCustDispLen)
            'Capture second 40 characters for second line
            tmPinPad.sSigDisclaimer = tmPinPad.sSigDisclaimer & Mid(sSigDisclaimer, 41, tmPinPad.lCustDispLen)
            'Capture third 40 characters for third line
            tmPinPad.sSigDisclaimer = tmPinPad.sSigDisclaimer & Mid(sSigDisclaimer, 81, tmPinPad.lCustDispLen)
            'Capture fourth 40 characters for fourth line
            tmPinPad.sSigDisclaimer = tmPinPad.sSigDisclaimer & Mid(sSigDisclaimer, 121, tmPinPad.lCustDispLen)
        Catch ex As Exception
            frmError.Warning("retCatapult20.PinPadSigDisclaimer", Err.Number, "Oops!")
        End Try
    End Sub

    Public Sub PinPadSubtotal(ByVal sSubTotal As String, ByVal sBinThreshold As String)
        Try
            smPinPadSubtotal = sSubTotal
            smPinPadBinThreshold = sBinThreshold

            ' Steering to debit needs the below-threshold flag and a threshold whose lCOMclng
            ' value is above zero; otherwise the values are only stored.
            If bmIbmEftDebitBelowThreshold And VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(smPinPadBinThreshold) > 0 Then
                p_IbmEftSteerToDebit(True)
            End If
        Catch ex As Exception
            frmError.Warning("retCatapult20.PinPadSubtotal", Err.Number, "Oops!")
        End Try
    End Sub

    Public Sub PinPadSwipeFirst(ByVal bSwipeFirst As Boolean)
        Try
            ' Clearing bSwipeFirstSent makes code that reads it treat the new setting as not yet
            ' sent.
            tmPinPad.bSwipeFirst = bSwipeFirst
            tmPinPad.bSwipeFirstSent = False
        Catch ex As Exception
            frmError.Warning("retCatapult20.PinPadSwipeFirst", Err.Number, "Oops!")
        End Try
    End Sub

    Public Sub PinPadSwipeFirst2(ByVal bSwipeFirst As Boolean, ByVal bVerifyAmount As Boolean)
        Try
            tmPinPad.bSwipeFirst = bSwipeFirst
            tmPinPad.bSwipeFirstSent = False

            If bVerifyAmount = True Then
                tmPinPad.sVerifyAmountParm = "1"
            Else
                tmPinPad.sVerifyAmountParm = "2"               'do not ask if the amounts are correct
            End If
        Catch ex As Exception
            frmError.Warning("retCatapult20.PinPadSwipeFirst2", Err.Number, "Oops!")
        End Try
    End Sub


    Public Sub PinPadTransType(ByVal sTransType As String)
        ' Unlike its neighbours this method has no exception handler, so errors reach the caller.
        If Not bmPinPadApp Then Exit Sub

        smPinPadTransType = sTransType
        'info needed also to recreate cpp transaction objects on promptresult after todd box
        If tmPinPad.lIntType = 4 Then Exit Sub
        ' On interface type 4 only smPinPadTransType is kept; other interfaces also record the EMV
        ' type and send "14." plus the type.
        smEmvTransType = sTransType
        p_IbmEftSend("14." & sTransType, False)
    End Sub


    Public Sub PinPadTransTypes(ByVal sTransTypes As String)
        Dim SubscribtionCheck As Integer

        Try
            ' Builds a bit mask, where D, G, E and H add 2, 4, 8 and 16 only when "C" is also
            ' present; "CDH" gives 19, while "DH" stays 1.
            tmPinPad.lTransTypes = 1                        'always subscribed to credit card transaction
            If InStr(sTransTypes, "C") > 0 Then
                If InStr(sTransTypes, "D") > 0 Then
                    tmPinPad.lTransTypes = tmPinPad.lTransTypes + 2
                End If
                If InStr(sTransTypes, "G") > 0 Then
                    tmPinPad.lTransTypes = tmPinPad.lTransTypes + 4
                End If
                If InStr(sTransTypes, "E") > 0 Then
                    tmPinPad.lTransTypes = tmPinPad.lTransTypes + 8
                End If
                If InStr(sTransTypes, "H") > 0 Then
                    tmPinPad.lTransTypes = tmPinPad.lTransTypes + 16
                End If
            End If

            ' Snapshot of the language count, used below to detect whether a digit in sTransTypes
            ' changed it.
            SubscribtionCheck = tmPinPad.lLangsSupported
            ' The digit checks run in order 3, 2, 1, 0, so the last matching one wins. "3" and "2"
            ' only apply when the current count is at least that high, while "1" and "0" always
            ' set 1. A count of 3 with "C2" becomes 2.
            If InStr(sTransTypes, "3") > 0 And tmPinPad.lLangsSupported >= 3 Then          'display prompts in French, English and Spanish
                tmPinPad.lLangsSupported = 3
            End If
            If InStr(sTransTypes, "2") > 0 And tmPinPad.lLangsSupported >= 2 Then          'display prompts in French and English only
                tmPinPad.lLangsSupported = 2
            End If
            If InStr(sTransTypes, "1") > 0 And tmPinPad.lLangsSupported >= 0 Then          'display all prompts in English only
                tmPinPad.lLangsSupported = 1
            End If
            If InStr(sTransTypes, "0") > 0 And tmPinPad.lLangsSupported >= 0 Then          'display prompts in English only. No subscription form
                tmPinPad.lLangsSupported = 1
            End If
            If Not (SubscribtionCheck = tmPinPad.lLangsSupported) And lmIbmEftFileSystemLevel > 1 Then             'failed subscription check; PINPad should display prompts in English only
                ' Sends the new language count only when it changed and the file-system level is
                ' above 1.
                p_IbmEftSendParm(0, 7, 3, 0, VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.sCOMcstrFromLng(tmPinPad.lLangsSupported))
            End If
        Catch ex As Exception
            frmError.Warning("retCatapult20.PinPadTransTypes", Err.Number, "Oops!")
        End Try
    End Sub


    Public Sub PinPadWriteCustDisp(ByRef sData As String)
        Dim sNewMsg As String = ""
        Dim iMsgLen As Integer
        Dim iMsgCtr As Integer

        Try
            If Not bmPacPinPad Then Exit Sub
            If Not tmPinPad.bConsumerDisplay Then Exit Sub

            If tmPinPad.lIntType = 4 Then
                ' For type 4 with text at least the display length, each run of spaces is
                ' collapsed to its last space once the remaining text can no longer fit, and the
                ' final character is always appended. "AB      CDEFG" on a 10-wide display becomes
                ' "AB CDEFG". Text with no double spaces passes through at full length.
                If Len6(sData) >= tmPinPad.lCustDispLen Then
                    sNewMsg = ""
                    iMsgLen = Len6(sData)
                    For iMsgCtr = 1 To iMsgLen - 1
                        If Len6(sNewMsg) + (iMsgLen - iMsgCtr) < (tmPinPad.lCustDispLen - 1) Then
                            sNewMsg &= Mid(sData, iMsgCtr, 1)
                        Else
                            If Mid(sData, iMsgCtr, 1) = " " And Mid(sData, iMsgCtr + 1, 1) = " " Then

                            Else
                                sNewMsg &= Mid(sData, iMsgCtr, 1)
                            End If
                        End If
                    Next
                    sNewMsg &= Strings.Right(sData, 1)
                Else
                    sNewMsg = sData
                End If
            Else
                sNewMsg = sData
            End If

            ' Armed pads get the text at once, through OPOS for type 4 or otherwise through a
            ' "28." message whose prefix depends on p_bPinPadOriginalProtocol.
            If bmPinPadArmed Then
                If tmPinPad.lIntType = 4 Then
                    p_OposPinpadDisplayText(sNewMsg, 0)
                ElseIf p_bPinPadOriginalProtocol() Then
                    p_IbmEftSend("28.10000104" & sNewMsg, False)
                Else
                    'For t-batteries must find out what the plug-in is
                    'For this rxm500 must be used
                    p_IbmEftSend("28.90000104" & sNewMsg, False)
                End If
            Else
                ' Unarmed text is queued from index 1 when the count starts at 0. Type 4 keeps a
                ' single slot that later messages overwrite, while other types append.
                If tmPinPad.lIntType <> 4 Or lmPinPadCustDispMsgCnt = 0 Then
                    lmPinPadCustDispMsgCnt = lmPinPadCustDispMsgCnt + 1
                    ReDim Preserve smPinPadCustDispMsgs(0 To lmPinPadCustDispMsgCnt)
                End If
                smPinPadCustDispMsgs(lmPinPadCustDispMsgCnt) = sNewMsg
            End If
        Catch ex As Exception
            frmError.Warning("retCatapult20.PinPadWriteCustDisp", Err.Number, "Oops!")
        End Try
    End Sub

    Public Sub PinPadWriteCustDisp2(ByVal sLine1 As String, ByVal sLine2 As String)
        ' These Static locals persist between calls. smSaveDispFull holds the first non-blank
        ' message, and it is not changed again here.
        Static smSaveDispFull As String
        Static smSaveDispCenter As String
        Static bmSaveDispRepeat As Boolean
        Dim oSp As lib_3libbase.StringParse
        Dim s160 As String = ""
        Dim sAbbrMsg As String = ""

        Try
            If Not bmPacPinPad Then Exit Sub
            If Not tmPinPad.bConsumerDisplay Then Exit Sub

            If Len6(sLine2) Then
                s160 = Strings.Left(sLine1 & Space(20), 20) & sLine2
            Else
                s160 = sLine1
            End If

            If Len6(smSaveDispFull) = 0 Then
                If Len6(Trim(s160)) > 0 Then
                    smSaveDispFull = s160
                    oSp = New lib_3libbase.StringParse
                    oSp.sSeparator = " "
                    oSp.bRemoveNullSegments = True
                    oSp.sFullString = s160
                    smSaveDispCenter = Trim(oSp.sFullString)
                    ' Centres the space-parsed text in 40 columns, so 10 characters get 15 leading
                    ' spaces.
                    smSaveDispCenter = Space((40 - Len6(smSaveDispCenter)) \ 2) & smSaveDispCenter
                    oSp = Nothing
                End If
            Else
                ' A repeat of the saved message is drawn once and then blanked on the next
                ' consecutive repeat until some other message resets the flag. The first message
                ' itself is shown centred, because it matches the value just saved.
                If smSaveDispFull = RTrim(s160) Then
                    If bmSaveDispRepeat Then
                        s160 = ""
                    Else
                        bmSaveDispRepeat = True
                    End If
                End If
            End If

            If Len6(RTrim(s160)) > 0 Then
                If Len6(smSaveDispFull) > 0 Then
                    If smSaveDispFull = s160 Then
                        PinPadCustDispClear()
                        If tmPinPad.lCustDispLen >= 40 Then
                            PinPadWriteCustDisp(smSaveDispCenter)
                        Else
                            ' Uses "/" rather than "\", so the Double is rounded on conversion.
                            ' With a width of 32 and 9 characters, 5.5 + 6 = 11.5 rounds to 12
                            ' spaces.
                            sLine1 = Trim(sLine1)
                            sLine1 = Space(((20 - Len6(sLine1)) / 2) +
                                           ((tmPinPad.lCustDispLen - 20) / 2)) & sLine1
                            sLine2 = Trim(sLine2)
                            sLine2 = Space(((20 - Len6(sLine2)) / 2) +
                                           ((tmPinPad.lCustDispLen - 20) / 2)) & sLine2
                            PinPadWriteCustDisp(sLine1)
                            PinPadWriteCustDisp(sLine2)
                        End If
                        bmSaveDispRepeat = True
                    Else
                        ' The squeezed form is only measured to decide whether the text fits; s160
                        ' or the line pieces are what is written.
                        sAbbrMsg = p_sSquishPinPadCustDispMsg(s160)
                        If tmPinPad.lCustDispLen >= 40 Or Len6(sAbbrMsg) < tmPinPad.lCustDispLen Then
                            ' A second line starting with "Change" or "Tax " is written as its own
                            ' message: the first 20 characters, then those 6 characters, a space,
                            ' and the rest from position 27.
                            If Mid(s160, 21, 6) = "Change" Or Mid(s160, 21, 4) = "Tax " Then
                                PinPadWriteCustDisp(Strings.Left(s160, 20))
                                PinPadWriteCustDisp(Mid(s160, 21, 6) & " " & Mid(s160, 27))
                            Else
                                PinPadWriteCustDisp(s160)
                            End If
                        Else
                            sLine1 = Trim(sLine1)
                            sLine2 = " " & Trim(sLine2)
                            If (Len6(sLine1) + Len6(sLine2)) > tmPinPad.lCustDispLen Then
                                sLine1 = Strings.Left(sLine1, tmPinPad.lCustDispLen - Len6(sLine2))
                                PinPadWriteCustDisp(sLine1 & sLine2)
                            Else
                                sLine1 = Trim(sLine1)
                                sLine2 = Trim(sLine2)
                                sLine2 = Space(tmPinPad.lCustDispLen - Len6(sLine2)) & sLine2
                                PinPadWriteCustDisp(sLine1)
                                PinPadWriteCustDisp(sLine2)
                            End If
                        End If
                        bmSaveDispRepeat = False
                    End If
                End If
            End If

            ' Compared after any repeat blanking, so a suppressed repeat of "Register Closed" does
            ' not disarm.
            If s160 = "Register Closed" Then bPinPadArmed = False
        Catch ex As Exception
            frmError.Warning("retCatapult20.PinPadWriteCustDisp2", Err.Number, "Oops!")
        End Try
    End Sub

    Public Sub DataFromPinpad(ByVal sData As String)
        Try
            If Len6(sData) = 0 Then Exit Sub

            ' Only the first character is tested: ACK (6) and NAK (21) go to p_IbmEftReceive
            ' unchanged.
            If Asc(sData) = 6 Then                          'handle the ACK character immediately (do nothing here)
                'DO NOTHING
            ElseIf Asc(sData) = 21 Then                     'NAK character is passed on as is
            Else
                ' Other data is framed with STX (2) and ETX (3), then followed by the LRC that
                ' p_lGetIbmEftLrc computes over the framed string.
                sData = Chr6(2) & sData & Chr6(3)
                sData = sData & Chr6(p_lGetIbmEftLrc(sData))
            End If

            p_IbmEftReceive(0, sData)
        Catch ex As Exception
            frmError.Warning("retCatapult20.DataFromPinpad", Err.Number, "Oops!")
        End Try
    End Sub

    Public Function sEmvGetValue(ByVal sEmvTag As String) As String
        Try
            ' Returns "" when EMV is unsupported, when there is no EMV store, or when the lookup
            ' throws.
            sEmvGetValue = ""
            If Not tmPinPad.bEmvSupport Then Exit Function
            If omEmvStr Is Nothing Then Exit Function

            sEmvGetValue = omEmvStr.sGetEmvValue(sEmvTag)
        Catch ex As Exception
            frmError.Warning("retCatapult20.sEmvGetValue", Err.Number, "Oops!")
        End Try
    End Function

    Public Sub EmvClear()
        Try
            ' Clearing happens only with EMV support and an existing store; otherwise the call
            ' does nothing.
            If tmPinPad.bEmvSupport Then
                If Not omEmvStr Is Nothing Then
                    omEmvStr.Clear()
                End If
            End If
        Catch ex As Exception
            frmError.Warning("retCatapult20.EmvClear", Err.Number, "Oops!")
        End Try
    End Sub

End Class
