' Decides which EMV application identifier (AID) the PIN pad is told to use, by one of three
' routes: steering to the lowest-priority AID of card type "A" or "B", asking the cardholder
' through a two-button prompt, or sending a 33.12 reply with no AID. It also reads a contactless
' magstripe device type from a device message, builds the 33.07 CVM message for the card's AID,
' resets technical-fallback state, sends the balance due and pushes the common-debit parameters.
' The AID routes share the class fields lmExtAidCount, smExtAidCardTypes, lmExtAidPriorities,
' smExtAidAids and the debit and credit counts. They also share the flags bmSteeredOnce,
' bmExtAidManualSelectionInProcess and bmExtAidSteerWhenTotalReceived. p_ExtAidManualSelection
' sends the prompt and sets the in-process flag, and the cardholder's reply must then go to
' p_ExtAidManualSelectionReadComplete, which clears it and either steers or falls back to the
' plain reply.
Imports CodeArchitects.VB6Library

Partial Public Class retCatapult20
    Inherits VB6UserControl

    '4C
    Private Sub p_ExtAidSteer()
        Dim sMessage As String = ""

        Try
            bmExtAidSteerWhenTotalReceived = False
            ' Default reply: a 33.12 message of two fields, each ended by Chr(28) (the ASCII field
            ' separator), with no AID tag; every branch that does not steer sends exactly this.
            sMessage = "33.12.0000" & VB6VariantMethods.Chr6(28S) & "0" & VB6VariantMethods.Chr6(28S)

            ' The loop body runs once, because every branch and the final Exit Do leave it; its
            ' only purpose is to let the first matching rule end the search.
            Do 'Nothing more than a block we can exit from
                ' With no AIDs read from the card there is nothing to steer to, so the plain reply
                ' goes out.
                If lmExtAidCount = 0 Then
                    p_IbmEftSend3312(sMessage)
                    Exit Do
                End If

                ' Transaction type "03" or a negative amount due zeroes the debit count, so the
                ' next test steers straight to type "B".
                If smPinPadTransType = "03" Then
                    lmExtAidDebitCnt = 0
                End If
                If VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(smIbmEftAmountDue) < 0 Then
                    lmExtAidDebitCnt = 0
                End If

                If lmExtAidDebitCnt = 0 Then
                    p_ExtAidSteerToType("B")
                    Exit Do
                End If

                ' Debit AIDs exist but no credit ones, so there is no choice to make and the plain
                ' reply is sent.
                If lmExtAidCreditCnt = 0 Then
                    p_IbmEftSend3312(sMessage)
                    Exit Do
                End If

                If p_sOptGet(5499) = "N" Then
                    p_ExtAidSteerToType("B")
                    Exit Do
                End If

                ' Options 5127 and 5129 select manual selection unless both allow automatic
                ' steering; only 5127 values "Y" or "E" together with 5129 = "Y" reach the rule
                ' block below.
                If p_sOptGet(5127) = "N" Then
                    p_ExtAidManualSelection()
                    Exit Do
                End If

                If p_sOptGet(5127) = "Y" And p_sOptGet(5129) = "N" Then
                    p_ExtAidManualSelection()
                    Exit Do
                End If

                If p_sOptGet(5127) = "E" And p_sOptGet(5129) = "N" Then
                    p_ExtAidManualSelection()
                    Exit Do
                End If

                'KNOWN CASE BIPAY
                If p_sOptGet(5127) = "Y" And p_sOptGet(5129) = "Y" Or _
                   p_sOptGet(5127) = "E" And p_sOptGet(5129) = "Y" Then
                    'if we have a debit and a credit, do we prompt for the card type?  No.
                    If lmExtAidDebitCnt > 0 And lmExtAidCreditCnt > 0 Then
                        ' ibin starts at 0 and goes out with the DoGetCurrentBLox event; the
                        ' amount-due branch below is taken only when it reads 1 afterwards.
                        Dim ibin As Integer
                        CodeArchitects.VB6Library.Events.VB6OLECompleteDragEventDispatcher.Raise(Me, "DoGetCurrentBLox", ibin)
                        ' bmSteeredOnce is set by p_ExtAidSteerToType after a successful steer, so
                        ' a second pass over the same card lets the cardholder choose instead.
                        If bmSteeredOnce = True Then 'If we have already steered once, do the manual selection
                            p_ExtAidManualSelection()
                        ElseIf ibin = 1 And _
                        VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(smIbmEftAmountDue) > 0 Then 'bin,subject to storemultiples
                            'this case covers uneven multiples determined at the register
                            If VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(smIbmEftAmountDue) >= (VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(smPinPadBinThreshold) * 100) Then
                                p_ExtAidSteerToType("A")
                            Else
                                p_ExtAidSteerToType("B")
                            End If
                        ElseIf VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(smPinPadSubtotal) >= (VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(smPinPadBinThreshold) * 100) Then  'If we're above the bin threshold, go debit
                            p_ExtAidSteerToType("A")
                        Else
                            If tmPinPad.bEmvQuickChip = True Then
                                p_ExtAidSteerToType("A")
                            Else
                                ' No message is sent here; the flag, cleared at the top of this
                                ' method, records that steering waits until the total is received.
                                bmExtAidSteerWhenTotalReceived = True
                            End If
                        End If
                        'if we only have a debit
                    ElseIf lmExtAidDebitCnt > 0 Then
                        ' Only debit AIDs remain, so the debit type "A" is chosen.
                        p_ExtAidSteerToType("A")
                    ElseIf lmExtAidDebitCnt > 0 Then
                        p_ExtAidSteerToType("B")
                    Else
                        p_IbmEftSend3312(sMessage)
                    End If
                Else
                    p_IbmEftSend3312(sMessage)
                End If

                Exit Do
            Loop

        Catch ex As Exception
            frmError.Warning("retCatapult20.p_EmvExternalAid", Err.Number, "Oops!")
        End Try
    End Sub


    '4L
    Private Sub p_ExtAidManualSelection()
        Dim sMessage As String

        sMessage = ""

        Try
            ' Marks the prompt as outstanding; p_ExtAidManualSelectionReadComplete clears it when
            ' the reply is handled.
            bmExtAidManualSelectionInProcess = True

            sMessage = "24.epay.k3z"
            ' Button a gets suffix S when debit AIDs exist and H when there are none; button b
            ' does the same for credit AIDs.
            If lmExtAidDebitCnt > 0 Then
                sMessage = sMessage & VB6VariantMethods.Chr6(28S) & "Bbtna,S"
            Else
                sMessage = sMessage & VB6VariantMethods.Chr6(28S) & "Bbtna,H"
            End If

            If lmExtAidCreditCnt > 0 Then
                sMessage = sMessage & VB6VariantMethods.Chr6(28S) & "Bbtnb,S"
            Else
                sMessage = sMessage & VB6VariantMethods.Chr6(28S) & "Bbtnb,H"
            End If
            p_IbmEftSend(sMessage, False)

        Catch ex As Exception
            frmError.Warning("retCatapult20.p_ExtAidManualSelection", Err.Number, "Oops!")
        End Try
    End Sub

    '4M
    Private Sub p_ExtAidManualSelectionReadComplete(ByVal sMessage As String)
        Dim sByteOne As String
        Dim sByteTwo As String

        Try
            ' Cleared first, so the prompt counts as answered even if the reply is not usable.
            bmExtAidManualSelectionInProcess = False
            ' A usable reply has "0" at position 5 and "A" or "B" at position 6, and that type
            ' must have at least one AID; for example "A" with a debit count of 0 falls through.
            sByteOne = Mid(sMessage, 5, 1)

            If sByteOne = "0" Then
                sByteTwo = Mid(sMessage, 6, 1)
                If sByteTwo = "A" Then              'CHG1A
                    If lmExtAidDebitCnt > 0 Then    'CHG1B
                        p_ExtAidSteerToType("A")    'CHG1D
                        Exit Sub                    'CHG1C
                    End If
                Else
                    If sByteTwo = "B" Then          'CHG1A
                        If lmExtAidCreditCnt > 0 Then     'CHG1B
                            p_ExtAidSteerToType("B")  'CHG1D
                            Exit Sub                'CHG1C
                        End If
                    End If
                End If
            End If

            ' Every reply that does not lead to a steer ends here with the plain 33.12 message, so
            ' the device always gets an answer.
            p_IbmEftSend3312("33.12.0000" & VB6VariantMethods.Chr6(28S) & "0" & VB6VariantMethods.Chr6(28S))

        Catch ex As Exception
            frmError.Warning("retCatapult20.p_ExtAidManualSelectionReadComplete", Err.Number, "Oops!")
        End Try
    End Sub

    Private Sub p_ExtAidSteerToType(ByVal sType As String)
        Dim lAid As Integer
        Dim lAidReturned As Integer
        Dim iPriorityFound As Integer
        Dim sMessage As String

        sMessage = ""
        Try
            'Locate lowest priority aid, that we support, that matches sType
            lAidReturned = 0
            ' Lower numbers win; starting at 9999 means an AID whose priority is 9999 or more is
            ' never picked.
            iPriorityFound = 9999
            For lAid = 1 To lmExtAidCount
                ' The strict greater-than keeps the first of several AIDs that share the lowest
                ' priority; indexes run from 1 to lmExtAidCount.
                If smExtAidCardTypes(lAid) = sType _
                        And iPriorityFound > lmExtAidPriorities(lAid) Then
                    iPriorityFound = lmExtAidPriorities(lAid)
                    lAidReturned = lAid
                End If
            Next lAid

            If lAidReturned > 0 Then
                ' The T4F field holds the AID as hex text, preceded by its byte count (half the
                ' character count) as two digits: "A0000000031010" has 14 characters, so its
                ' length field is "07".
                p_IbmEftSend3312("33.12.0000" _
                        & VB6VariantMethods.Chr6(28S) & "0" _
                        & VB6VariantMethods.Chr6(28S) & "T4F" & ":" & VB6Methods.Format6(VB6Methods.Len6(smExtAidAids(lAidReturned)) \ 2, "00") _
                        & ":h" & smExtAidAids(lAidReturned) & VB6VariantMethods.Chr6(28S))
                bmSteeredOnce = True                ' We have successfully steered the card at that point.

            Else
                ' No AID of the requested type exists, so the plain reply is sent and
                ' bmSteeredOnce stays unchanged.
                p_IbmEftSend3312("33.12.0000" & VB6VariantMethods.Chr6(28S) & "0" & VB6VariantMethods.Chr6(28S))
            End If

        Catch ex As Exception
            frmError.Warning("retCatapult20.p_ExtAidSteerToType", Err.Number, "Oops!")
        End Try
    End Sub

    Private Sub p_ExtractContactlessMagstripeDeviceType(ByVal sMessage As String)
        Const iDEVICE_TYPE As Integer = 1           ' Device type mode
        Const iCONFIG_TYPE As Integer = 2           ' mag stripe contactless type low order digit
        Const lSTART As Integer = 20                ' S.B. position 20
        Dim lX As Integer
        Dim lIndex As Integer
        Dim lXX As Integer                      ' Temp variables
        Dim lConfigType As Integer
        Try
            ' STX and ETX characters are passed with an empty replacement, so that the position
            ' counts below start at the message body.
            VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.COMstringGSub(VB6VariantMethods.Chr6(2S), "", sMessage)
            VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.COMstringGSub(VB6VariantMethods.Chr6(3S), "", sMessage)
            ' Thirty zeros of padding keep each Mid read below inside the string, even for a short
            ' message.
            sMessage = sMessage & "000000000000000000000000000000"          ' Add on zeros

            ' Only messages with "2" at position 4 and "0056" at positions 12–15 are parsed; any
            ' other message leaves lmContactlessMagstripeDeviceType unchanged.
            If Mid(sMessage, 4, 1) <> "2" Then
                Exit Sub
            End If

            If Mid(sMessage, 12, 4) <> "0056" Then
                Exit Sub
            End If

            ' The digit at position 17 must be 7 or less, or parsing stops.
            lConfigType = VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(Mid(sMessage, iCONFIG_TYPE + 2 + 13, 1))
            If lConfigType > 7 Then
                Exit Sub
            End If

            lXX = lSTART
            lConfigType = 0

            ' The two characters from position 17 give how many hex pairs to read, capped at 2; a
            ' count of 0 stores 0.
            lX = VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(Mid(sMessage, iDEVICE_TYPE + 1 + 15, 2))

            If lX > 2 Then
                lX = 2
            End If
            For lIndex = 0 To lX - 1
                lConfigType = lConfigType * 10
                ' Each pair at position 20, 22 is read as a hex character code, and that character
                ' is taken as a decimal digit: pairs "31" and "32" give "1" then "2", so the
                ' result is 12.
                lConfigType = lConfigType + VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(VB6VariantMethods.Chr6("&H" & Mid(sMessage, lXX + lIndex * 2, 2)))
            Next
            lmContactlessMagstripeDeviceType = lConfigType

        Catch ex As Exception
            frmError.Warning("retCatapult20.p_ExtractContactlessMagstripeDeviceType", Err.Number, "Oops!")
        End Try
    End Sub

    Private Sub p_EmvModifyCvm()
        Dim lCvm As Integer
        Dim lLen As Integer
        Dim sMessage As String = ""
        Dim sAid As String
        sAid = ""
        Try
            ' Default CVM message, used when no entry in omCvmDefaults matches the card's AID.
            sMessage = "33.07.0000" & VB6VariantMethods.Chr6(28S) _
            & "T9F33:0003:hE0F8C8" & VB6VariantMethods.Chr6(28S)

            sAid = omEmvStr.sGetEmvValue("T84")
            ' Reloads omCvmDefaults before the search, which starts at index 1.
            p_InitCvmDefaults()

            For lCvm = 1 To VB6ArrayMethods.UBound6(omCvmDefaults, 1)
                lLen = VB6Methods.Len6(omCvmDefaults(lCvm).sAid)
                ' The AID is space-padded before Left takes lLen characters, so a short AID
                ' compares as unequal instead of failing; the first matching entry wins.
                If Strings.Left(sAid + Space(lLen), lLen) = omCvmDefaults(lCvm).sAid Then
                    sMessage = "33.07.0000" & VB6VariantMethods.Chr6(28S) _
                    & omCvmDefaults(lCvm).sCvmDefault & VB6VariantMethods.Chr6(28S)
                    Exit For
                End If
            Next lCvm
            'Fix for UL CVM we shouldn't allow UL CVM when QuickPay is enabled for US Debit cards
            If bmEmvQuickPay And VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.cCOMccur(smIbmEftAmountDue) < VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.cCOMccur(tmPinPad.sMinSignAmt) Then
                ' For the four listed AID prefixes the message is replaced outright, even when a
                ' defaults entry has already matched.
                If Strings.Left(sAid + Space(12), 14) = "A0000000031010" Then
                    sMessage = "33.07.0000" & VB6VariantMethods.Chr6(28S) & "T9F33:0003:hE008C8" & VB6VariantMethods.Chr6(28S)
                ElseIf Strings.Left(sAid + Space(12), 14) = "A0000000041010" Then
                    sMessage = "33.07.0000" & VB6VariantMethods.Chr6(28S) & "T9F33:0003:hE008C8" & VB6VariantMethods.Chr6(28S)
                ElseIf Strings.Left(sAid + Space(12), 12) = "A00000002501" Then
                    sMessage = "33.07.0000" & VB6VariantMethods.Chr6(28S) & "T9F33:0003:hE008C8" & VB6VariantMethods.Chr6(28S)
                ElseIf Strings.Left(sAid + Space(12), 14) = "A0000001523010" Then
                    sMessage = "33.07.0000" & VB6VariantMethods.Chr6(28S) & "T9F33:0003:hE008C8" & VB6VariantMethods.Chr6(28S)
                End If
            End If
            ' This check runs last, so when bit value 2 of lTransTypes is clear, its override for
            ' this AID holds over every earlier choice.
            If (tmPinPad.lTransTypes And 2) = 0 Then
                If Strings.Left(sAid + Space(12), 14) = "A0000000980840" Then
                    sMessage = "33.07.0000" & VB6VariantMethods.Chr6(28S) & "T9F33:0003:hE008C8" & VB6VariantMethods.Chr6(28S)
                End If
            End If

            p_IbmEftSend(sMessage, False)

        Catch ex As Exception
            frmError.Warning("retCatapult20.p_EmvModifyCvm", Err.Number, "Oops!")
        End Try
    End Sub
    Private Sub p_EmvResetTechnicalFallback()
        Try
            ' Clears the fallback flag and counter, then sends the fallback prompts again so the
            ' device matches the reset state.
            bmEmvFallback = False
            lmEmvFallbackCidvCount = 0
            p_EmvSetPromptsForFallback()

        Catch ex As Exception
            frmError.Warning("retCatapult20.p_EmvResetTechnicalFallback", Err.Number, "Oops!")
        End Try
    End Sub

    Private Sub p_EmvSendBalanceDue()
        Try
            ' Nothing is sent without EMV support or an EMV data object.
            If tmPinPad.bEmvSupport = False Then Exit Sub
            If omEmvStr Is Nothing Then Exit Sub

            Dim lAmtAuthorized As Integer
            Dim lAmtOther As Integer
            lAmtAuthorized = omEmvStr.lGetEmvValue("T9F02")
            lAmtOther = omEmvStr.lGetEmvValue("T9F03")

            ' With an authorized amount the message is "13." plus the authorized and other amounts
            ' added together (for example 1000 + 500 gives "13.1500"); otherwise the stored
            ' amount-due message is sent.
            If lAmtAuthorized > 0 Then
                p_IbmEftSend("13." & VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.sCOMcstrFromLng(lAmtAuthorized + lAmtOther), False)
            Else
                p_IbmEftSend(smIbmEftAmountDueMessage, False)
            End If

        Catch ex As Exception
            frmError.Warning("retCatapult20.p_EmvSendBalanceDue", Err.Number, "Oops!")
        End Try
    End Sub

    'We send the setting MC and Visa debit preference as soon as possible
    Private Sub p_EmvSendCommonDebitPreference()
        Dim sState As String = ""

        Try
            If tmPinPad.bEmvSupport = False Then Exit Sub

            ' On page 18, in the file system level section up top right there is
            ' a data value that says either 58 or 67.
            ' Changed 58 to 7, 67 to 8 and added 9.
            Select Case lmIbmEftFileSystemLevel

                ' Only file system levels 7, 8 and 9 get these parameters; at any other level
                ' nothing is sent.
                Case 7, 8, 9
                    ' The state is "1" only in online mode, without external AID steering and with
                    ' the INI flag set; otherwise "0".
                    sState = "0"
                    If tmPinPad.bOfflineMode = False And tmPinPad.bEmvExternalAid = False Then
                        If VisualBasic6_Support.lib_3libbase_clsBaseINI_DefInstance.bINIsysReadBoolean(smINI_RETAIL_DEVICES, "EmvUsCommonDebitOpt1671", False) = True Then
                            sState = "1"
                        End If
                    End If

                    'EMV US Common Debit: ON/OFF
                    p_IbmEftSendParm(0, 2, 10, 0, sState)

                    'MC and Visa PIN Debit Selection for message
                    p_IbmEftSendParm(0, 22, 1, 0, sState)

                    'MC and Visa PIN Debit Selection for response message
                    p_IbmEftSendParm(0, 22, 2, 0, sState)

                    'MC and Visa PIN Debit Selection for capture
                    p_IbmEftSendParm(0, 22, 3, 0, sState)

                    'MC and Visa PIN Debit Selection for completion message
                    p_IbmEftSendParm(0, 22, 4, 0, sState)

                    'MC and Visa PIN Debit Selection for refund message
                    p_IbmEftSendParm(0, 22, 5, 0, sState)

                    'MC and Visa PIN Debit Selection for response message
                    p_IbmEftSendParm(0, 22, 6, 0, sState)
            End Select

        Catch ex As Exception
            frmError.Warning("retCatapult20.p_EmvSendCommonDebitPreference", Err.Number, "Oops!")
        End Try
    End Sub

End Class
