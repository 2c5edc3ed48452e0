' Drives an OPOS PIN pad through a card transaction as a state machine, and adds helpers for
' receipt printer errors, handheld transfer errors and HID device handles in the retCatapult20
' control. The state lives in the shared field lmOposPinPadFormNumber, which holds the form now on
' the device. p_OposPinPadStateSet enters a state by choosing that form and calling
' p_OposPinpadDisplayForm. p_OposPinPadStateTransition reacts to a device event according to the
' current form, and then either shows another form or enters a new state, so the two routines call
' each other. p_OposPinpadDisplayForm draws the form and turns on only the inputs that form
' answers with. The printer, handheld and HID routines stand alone and report failures through
' frmError.Warning or a raised event.
Option Strict Off
Option Explicit On

Imports CodeArchitects.VB6Library
Partial Public Class retCatapult20
    Inherits CodeArchitects.VB6Library.VB6UserControl

    ''' <summary>
    ''' Shows the form whose number is in lmOposPinPadFormNumber, then enables only the inputs that
    ''' form expects, so callers must set that field before calling. Any exception is caught and
    ''' reported through frmError.Warning instead of reaching the state machine that called it.
    ''' </summary>
    Private Sub p_OposPinpadDisplayForm()
        'Purpose - Display a form on the PinPad
        Dim lResultCode As Integer
        Dim bRetry As Boolean
        Dim sPit As String
        Dim lRet As Integer
        Dim lDirectIorc As Integer

        Dim lDirectIOCommand As Integer
        Dim lDirectIOData As Integer
        Dim sDirectIOData As String
        Dim sScreenText As String
        Dim sCaptureText As String
        Dim sDisplayForm As String
        Dim sMessage As String
        Dim sFunction As String
        Dim lBuff As Integer

        Dim sWork As String

        ' These start empty, so when logging is on, a form number outside 1 to 16 logs "Displaying
        ' form." with no name.
        sScreenText = ""
        sPit = ""
        sDisplayForm = ""
        Try
            ' Only a pin pad of interface type 4 is driven through the IVICMForm device. For any
            ' other type, or when the device is not claimed, the method returns without touching
            ' any device.
            If tmPinPad.lIntType <> 4 Then GoTo ExitProc
            If Not IVICMForm.Claimed Then GoTo ExitProc

            If bmPacLogging Then
                Select Case lmOposPinPadFormNumber
                    Case 1 : sDisplayForm = "Offline"
                    Case 2 : sDisplayForm = "Swipe"
                    Case 3, 4, 5 : sDisplayForm = "Choose Transaction"
                    Case 6 : sDisplayForm = "Enter PIN"
                    Case 7 : sDisplayForm = "Cash Back (S)"
                    Case 8 : sDisplayForm = "Cash Back (M)"
                    Case 9 : sDisplayForm = "Cash Back (L)"
                    Case 10 : sDisplayForm = "Cash Back (O)"
                    Case 11 : sDisplayForm = "Amount OK"
                    Case 12 : sDisplayForm = "Sign"
                    Case 13 : sDisplayForm = "Wait for Cashier"
                    Case 14 : sDisplayForm = "Authorizing"
                    Case 15 : sDisplayForm = "Approved"
                    Case 16 : sDisplayForm = "Declined"
                    Case Else
                End Select
                p_LogMsg("p_OposPinpadDisplayForm", "Displaying " & sDisplayForm & " form.")
            End If

            ' Every input is switched off before the form changes, so a swipe or key press meant
            ' for the previous form cannot arrive while the new one is drawn. The Select below
            ' turns back on only what the new form uses, which leaves the card reader live only on
            ' form 2 and the PIN device only on form 6.
            OPOSMSR.DataEventEnabled = False
            OPOSMSR.DeviceEnabled = False
            OPOSPinPad.DeviceEnabled = False
            IVICMForm.DataEventEnabled = False

            ' The device is asked to draw a form only when a name is configured for this number.
            ' With an empty name, the input setup below still runs against whatever the device is
            ' already showing.
            If Len6(smOposPinPadFormNames(lmOposPinPadFormNumber)) > 0 Then
                ' At most two attempts are made. After the first failure the pin pad is closed and
                ' reopened and the loop runs again. A second failure, or a reopen that does not
                ' claim the device, warns and leaves the method, skipping the input setup. If the
                ' first attempt returns 0, bRetry stays False and the loop ends at once.
                bRetry = False
                Do
                    lResultCode = IVICMForm.DisplayFormOnDevice(lmOposPinPadFormNumber, smOposPinPadFormNames(lmOposPinPadFormNumber))
                    If lResultCode <> 0 Then
                        p_LogMsg("p_OposPinpadDisplayForm", "DisplayFormOnDevice failed, error code " & IVICMForm.ResultCode & ": Opos PinPad error")
                        p_OposClosePinPad()
                        If bRetry Then
                            frmError.Warning("retCatapult20.p_OposPinpadDisplayForm", IVICMForm.ResultCode, "Can't display form, giving up on PinPad device.")
                            GoTo ExitProc
                        End If
                        bRetry = True
                        p_OposOpenPinPad()
                        ' p_OposOpenPinPad is expected to claim the device again, and the retry
                        ' only goes ahead if that claim is in place.
                        If Not IVICMForm.Claimed Then
                            frmError.Warning("retCatapult20.p_OposPinpadDisplayForm", IVICMForm.ResultCode, "Can't reopen for retry, giving up on PinPad device")
                            GoTo ExitProc
                        End If
                    End If
                Loop While bRetry And lResultCode <> 0

                ' Clears input the device has already buffered, so keys pressed before this form
                ' appeared are not taken as answers to it.
                IVICMForm.ClearInput()
            End If

            ' Form numbers without a case here, such as 13 to 16, leave every input disabled, so
            ' those forms only show a message and cannot raise events.
            Select Case lmOposPinPadFormNumber
                Case 1          'Offline message
                    IVICMForm.DataEventEnabled = False

                Case 2          'Swipe
                    OPOSMSR.DeviceEnabled = True
                    OPOSMSR.DataEventEnabled = True
                    IVICMForm.DataEventEnabled = True

                Case 3, 4, 5
                    IVICMForm.DataEventEnabled = True   'get default talk function soft keys 

                Case 6          'PinPad entry
                    ' The PIN device is enabled and loaded with the account and track data held
                    ' from earlier in the transaction. The amount comes from the amount-due
                    ' string, converted through lCOMclng.
                    OPOSPinPad.DeviceEnabled = True
                    OPOSPinPad.AccountNumber = smOposPinPadAccountNumber
                    OPOSPinPad.Track1Data = smOposPinPadTrack1Data
                    OPOSPinPad.Track2Data = smOposPinPadTrack2Data
                    OPOSPinPad.Track3Data = smOposPinPadTrack3Data
                    OPOSPinPad.Amount = lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(smIbmEftAmountDue)
                    OPOSPinPad.MerchantID = ""          'set on the device?
                    OPOSPinPad.TerminalID = "1"
                    ' Credit and balance inquiry map to the same device transaction type. Any
                    ' other type, including None, leaves the TransactionType property as it was.
                    Select Case lmOposPinPadTransType
                        Case egREToposPinPadTransTypes.lgREToposPinPadTransType_Credit
                            OPOSPinPad.TransactionType = 2
                        Case egREToposPinPadTransTypes.lgREToposPinPadTransType_DebitOrFoodStamp
                            OPOSPinPad.TransactionType = 1
                        Case egREToposPinPadTransTypes.lgREToposPinPadTransType_BalanceInquiry
                            OPOSPinPad.TransactionType = 2
                        Case Else
                    End Select

                    ' The EFT transaction must be begun before EnablePINEntry. Data events are
                    ' enabled before entry starts, so the entered PIN can be delivered as soon as
                    ' the customer finishes.
                    OPOSPinPad.UpdateKey(0, "")    'KeyNum, Key
                    OPOSPinPad.BeginEFTTransaction("DUKPT", 0)
                    OPOSPinPad.DataEventEnabled = True
                    OPOSPinPad.EnablePINEntry()

                Case 7, 8, 9
                    IVICMForm.DataEventEnabled = True

                Case 10         'cash back (other amount)
                    ' this is an odd one, we interact with the device instead of just displaying text
                    ' The rest of these forms contain actions mapped back and forth through the state table
                    IVICMForm.KeyPadBoardPrompt1 = "Enter Cash Back"
                    ' The keypad prompt is set first, then the device-specific DirectIO request is
                    ' sent with this format string exactly as written. The keyed text is read back
                    ' right after with QueryKeyPadBoardText.
                    sDirectIOData = "%m0%M6%o %h,%o %s$%o0%f.%o00"
                    lDirectIOCommand = 7
                    lDirectIOData = 0

                    lDirectIorc = IVICMForm.DirectIO(lDirectIOCommand, lDirectIOData, sDirectIOData)

                    'Get the text that was entered
                    sCaptureText = IVICMForm.QueryKeyPadBoardText()
                    IVICMForm.DataEventEnabled = True

                Case 11     'Check the total
                    sWork = "Total due $"
                    ' The total shown is the amount due plus the cash back. Both are kept as
                    ' strings and are converted with dCOMcdbl before they are added.
                    sScreenText = sWork & p_sOposPinPadFormatDollar(lib_3libbase_clsBaseCOM_DefInstance.dCOMcdbl(smIbmEftAmountDue) + lib_3libbase_clsBaseCOM_DefInstance.dCOMcdbl(smOposPinPadCashBack))
                    'center the text
                    If Len6(sScreenText) < 39 Then
                        sScreenText = Space((40 - Len6(sScreenText)) / 2) & sScreenText
                    End If
                    'clear the screen
                    p_OposPinpadDisplayText("       ", 0)
                    p_OposPinpadDisplayText("       ", 0)
                    p_OposPinpadDisplayText("       ", 0)
                    p_OposPinpadDisplayText(sScreenText, 0)
                    IVICMForm.DataEventEnabled = True

                Case 12
                    IVICMForm.DataEventEnabled = True
                Case Else
            End Select

ExitProc:
            Exit Sub

        Catch excp As Exception
            frmError.Warning("retCatapult20.p_OposPinpadDisplayForm", Err.Number, "Oops!")
        End Try
    End Sub
    ''' <summary>
    ''' Writes one line of text to the form device, under the same interface type and claim checks
    ''' as p_OposPinpadDisplayForm. Every failure is logged, but the warning dialog appears only on
    ''' the first failure, because mbShowMsgBox is set then and nothing in this method clears it.
    ''' </summary>
    Private Sub p_OposPinpadDisplayText(ByVal sText As String, ByVal lAttr As Integer)
        'Purpose - display text on the PinPad
        Dim lResultCode As Integer

        Try
            If tmPinPad.lIntType <> 4 Then GoTo ExitProc
            If Not IVICMForm.Claimed Then GoTo ExitProc

            lResultCode = IVICMForm.DisplayText(sText, lAttr)
            If lResultCode <> 0 Then
                p_LogMsg("p_OposPinpadDisplayText", "DisplayText failed, error code " & IVICMForm.ResultCode & ": Opos PinPad error")
                If Not mbShowMsgBox Then
                    mbShowMsgBox = True
                    frmError.Warning("retCatapult20.p_OposPinpadDisplayText", IVICMForm.ResultCode, "Oops!")
                End If
            End If
ExitProc:
            Exit Sub

        Catch excp As Exception
            frmError.Warning("retCatapult20.p_OposPinpadDisplayText", Err.Number, "Oops!")
        End Try
    End Sub
    ''' <summary>
    ''' Enters a pin pad state. It clears or keeps transaction data as the state requires, chooses
    ''' the form for that state in lmOposPinPadFormNumber and shows it. It may also recurse into
    ''' itself, or into p_OposPinPadStateTransition, to skip a form. Because
    ''' p_OposPinPadStateTransition calls back into this method, one device event can chain through
    ''' several states before it returns.
    ''' </summary>
    Private Sub p_OposPinPadStateSet(ByRef lState As Integer)

        Dim sState As String
        sState = ""

        Try
            If bmPacLogging Then
                Select Case lState
                    Case egREToposPinPadStates.lgREToposPinPadState_Reset : sState = "RESET"
                    Case egREToposPinPadStates.lgREToposPinPadState_Offline : sState = "Offline"
                    Case egREToposPinPadStates.lgREToposPinPadState_Online : sState = "Online"
                    Case egREToposPinPadStates.lgREToposPinPadState_SignatureStart : sState = "Signature Capture"
                    Case egREToposPinPadStates.lgREToposPinPadState_AuthStart : sState = "Authorization if progress"
                    Case egREToposPinPadStates.lgREToposPinPadState_VerifyAmount : sState = "Verify Amount"
                    Case egREToposPinPadStates.lgREToposPinPadState_AuthReturned : sState = "Authorization Received"
                    Case egREToposPinPadStates.lgREToposPinPadState_SelectTransaction : sState = "Select Transaction"
                    Case Else
                End Select
                p_LogMsg("p_OposPinPadStateSet", "Seting state to " & sState)
            End If
            Select Case lState

                ' Reset clears the cash back, transaction type, encrypted PIN, tracks 1 and 2 and
                ' the extra security info, so no card data from a previous sale carries over. In
                ' swipe-first mode the card is read before the type is chosen, so the swipe form
                ' comes first. Otherwise the method re-enters itself for SelectTransaction.
                Case egREToposPinPadStates.lgREToposPinPadState_Reset
                    smOposPinPadCashBack = 0
                    lmOposPinPadTransType = egREToposPinPadTransTypes.lgREToposPinPadTransType_None
                    smOposPinPadEncryptedPIN = ""
                    smOposPinPadTrack1Data = ""
                    smOposPinPadTrack2Data = ""
                    smOposPinPadAdditionalSecturitInfo = ""
                    If tmPinPad.bSwipeFirst Then
                        lmOposPinPadFormNumber = egREToposPinPadForms.lgREToposPinPadForm_Swipe
                        p_OposPinpadDisplayForm()        'put up the swipe message
                    Else
                        p_OposPinPadStateSet(egREToposPinPadStates.lgREToposPinPadState_SelectTransaction)
                    End If

                ' Only the cash back is reset in this state. The transaction type and the card
                ' data are left as they were.
                Case egREToposPinPadStates.lgREToposPinPadState_Offline       'we can be in this state only when entered by OPOSPOS_DIRECTIO_SET_MODE_OFFLINE
                    smOposPinPadCashBack = 0

                    lmOposPinPadFormNumber = egREToposPinPadForms.lgREToposPinPadForm_Offline
                    p_OposPinpadDisplayForm()    'put up the offline message

                ' Clears the same fields and picks the same next step as Reset.
                Case egREToposPinPadStates.lgREToposPinPadState_Online         'this is the state after a display prompt, when the pinpad is in online mode
                    smOposPinPadCashBack = 0
                    lmOposPinPadTransType = egREToposPinPadTransTypes.lgREToposPinPadTransType_None
                    smOposPinPadEncryptedPIN = ""
                    smOposPinPadTrack1Data = ""
                    smOposPinPadTrack2Data = ""
                    smOposPinPadAdditionalSecturitInfo = ""
                    If tmPinPad.bSwipeFirst Then
                        lmOposPinPadFormNumber = egREToposPinPadForms.lgREToposPinPadForm_Swipe    'this is needed as we may have returned here after an authorization attempt failure resulting in an online state
                        p_OposPinpadDisplayForm()        'put up the swipe message
                    Else
                        p_OposPinPadStateSet(egREToposPinPadStates.lgREToposPinPadState_SelectTransaction)
                    End If

                Case egREToposPinPadStates.lgREToposPinPadState_SignatureStart
                    lmOposPinPadFormNumber = egREToposPinPadForms.lgREToposPinPadForm_Sign
                    p_OposPinpadDisplayForm()

                ' Three outcomes are possible. A non-empty amount due shows the OK form so the
                ' customer confirms the total. A balance inquiry with no amount goes straight to
                ' authorization. Anything else shows the Wait form. In every path, the form number
                ' current at the end of the case is displayed once more after the If block.
                Case egREToposPinPadStates.lgREToposPinPadState_VerifyAmount        'pinpad is ready to ask for the cash back amount
                    If Len6(smIbmEftAmountDue) > 0 Then      ' walking in here beause of a cash back entry
                        lmOposPinPadFormNumber = egREToposPinPadForms.lgREToposPinPadForm_OK    'put up cash back OK form
                    Else
                        If bmIbmEftBalanceInquiry Then
                            ' This is the same start-of-authorization sequence as the Yes button
                            ' on the OK form: build the request, set both host flags, start
                            ' tmrDoEvents with a 1 ms interval, then enter AuthStart.
                            p_OposPinPadBuildAuthMsg()
                            bmIbmEFTAuthRequestWaiting = True
                            bmIbmEFTAuthRequestHostProcessing = True
                            tmrDoEvents.Interval = 1
                            tmrDoEvents.Enabled = True
                            p_OposPinPadStateSet(egREToposPinPadStates.lgREToposPinPadState_AuthStart)
                        Else
                            lmOposPinPadFormNumber = egREToposPinPadForms.lgREToposPinPadForm_Wait
                        End If

                    End If
                    p_OposPinpadDisplayForm()

                Case egREToposPinPadStates.lgREToposPinPadState_AuthStart              'the authorization is in progress
                    'Put up the authorization in progress form
                    lmOposPinPadFormNumber = egREToposPinPadForms.lgREToposPinPadForm_Approve
                    p_OposPinpadDisplayForm()        'put up the message


                Case egREToposPinPadStates.lgREToposPinPadState_AuthReturned            'xaction has been returned from host
                    ' The host response is compared as exact strings. Anything other than
                    ' "Approved" or "Declined", including an empty response, shows the Offline
                    ' form. The approved case takes its number from lmOPOS_PINPAD_FORM_APPROVED
                    ' instead of the form enumeration.
                    If smOposPinPadAuthResp = "Approved" Then            'Transaction approved?
                        lmOposPinPadFormNumber = lmOPOS_PINPAD_FORM_APPROVED
                    ElseIf smOposPinPadAuthResp = "Declined" Then
                        lmOposPinPadFormNumber = egREToposPinPadForms.lgREToposPinPadForm_Declined
                    Else
                        lmOposPinPadFormNumber = egREToposPinPadForms.lgREToposPinPadForm_Offline
                    End If
                    p_OposPinpadDisplayForm()

                Case egREToposPinPadStates.lgREToposPinPadState_SelectTransaction
                    ' The default must be set before the early exit. When the choice is skipped,
                    ' the CreditCardButton event sent below is only handled if the current form is
                    ' one of the three selection forms, which is the branch it is meant to reach
                    ' in p_OposPinPadStateTransition.
                    lmOposPinPadFormNumber = egREToposPinPadForms.lgREToposPinPadForm_TransSelect3  'set default, might get changed below
                    ' When offline, or when lTransTypes is below 2, no choice is offered. A Credit
                    ' Card Button press is simulated, and the selection form is never shown.
                    If tmPinPad.bOfflineMode Or tmPinPad.lTransTypes < 2 Then        'Already in offline mode or already know what it is? Just start the process.
                        p_OposPinPadStateTransition(egREToposPinPadEvents.lgREToposPinPadEvent_CreditCardButton)
                        GoTo ExitSelect
                    End If

                    ' For example, lTransTypes 12 falls in the second group and shows
                    ' TransSelect2. A value outside all three groups, such as 8, keeps the
                    ' TransSelect3 default.
                    Select Case tmPinPad.lTransTypes
                        Case 2, 3, 10, 11       'credit and ebt
                            lmOposPinPadFormNumber = egREToposPinPadForms.lgREToposPinPadForm_TransSelect1      'credit
                        Case 4, 5, 12, 13       'debit and ebt
                            lmOposPinPadFormNumber = egREToposPinPadForms.lgREToposPinPadForm_TransSelect2      'debit
                        Case 6, 7, 14, 15       'credit, debit and ebt
                            lmOposPinPadFormNumber = egREToposPinPadForms.lgREToposPinPadForm_TransSelect3      'credit, debit
                        Case Else
                    End Select
                    p_OposPinpadDisplayForm()        'put up the select types form


' The label sits inside the outer Select, so the GoTo above leaves only the SelectTransaction case
' and the method then returns normally.
ExitSelect:
            End Select

            Exit Sub

        Catch excp As Exception
            frmError.Warning("retCatapult20.p_OposPinPadStateSet", Err.Number, "Oops!")
        End Try

    End Sub
    ''' <summary>
    ''' Handles one pin pad event. The response depends on the pair of current form
    ''' (lmOposPinPadFormNumber) and event. Any pair not listed is ignored without changing state or
    ''' form, and that includes every event arriving while the Offline or Wait form is shown.
    ''' </summary>
    Private Sub p_OposPinPadStateTransition(ByRef lEvent As Integer)

        Dim sForm As String
        Dim sEvent As String
        sForm = ""
        sEvent = ""
        Try
            If bmPacLogging Then
                'print a message with form and event
                Select Case lmOposPinPadFormNumber
                    Case 1 : sForm = "Offline"
                    Case 2 : sForm = "Swipe"
                    Case 3, 4, 5 : sForm = "Choose Transaction"
                    Case 6 : sForm = "Enter PIN"
                    Case 7 : sForm = "Cash Back (S)"
                    Case 8 : sForm = "Cash Back (M)"
                    Case 9 : sForm = "Cash Back (L)"
                    Case 10 : sForm = "Cash Back (O)"
                    Case 11 : sForm = "Amount OK"
                    Case 12 : sForm = "Sign"
                    Case 13 : sForm = "Wait for Cashier"
                    Case 14 : sForm = "Authorizing"
                    Case 15 : sForm = "Approved"
                    Case 16 : sForm = "Declined"
                    Case Else
                End Select
                Select Case lEvent
                    Case egREToposPinPadEvents.lgREToposPinPadEvent_YesButton : sEvent = "Yes Button"
                    Case egREToposPinPadEvents.lgREToposPinPadEvent_NoButton : sEvent = "No Button"
                    Case egREToposPinPadEvents.lgREToposPinPadEvent_CreditCardButton : sEvent = "Credit Card Button"
                    Case egREToposPinPadEvents.lgREToposPinPadEvent_DebitCardButton : sEvent = "Debit Card Button"
                    Case egREToposPinPadEvents.lgREToposPinPadEvent_OtherCardButton : sEvent = "Other Button"
                    Case egREToposPinPadEvents.lgREToposPinPadEvent_CardSwiped : sEvent = "Card Swipe"
                    Case egREToposPinPadEvents.lgREToposPinPadEvent_SignatureCaptured : sEvent = "Signture Captured"
                    Case egREToposPinPadEvents.lgREToposPinPadEvent_PinCaptured : sEvent = "PIN captured"
                    Case egREToposPinPadEvents.lgREToposPinPadEvent_CancelButton : sEvent = "Cancel Button"
                    Case egREToposPinPadEvents.lgREToposPinPadEvent_GiftCardButton : sEvent = "Gift Card Button"
                    Case Else
                End Select
                p_LogMsg("p_OposPinPadStateTransition", "Form is " & sForm & ", Event is " & sEvent)
            End If

            Select Case lmOposPinPadFormNumber
                Case egREToposPinPadForms.lgREToposPinPadForm_Swipe
                    Select Case lEvent
                        Case egREToposPinPadEvents.lgREToposPinPadEvent_CardSwiped
                            ' A swipe with no type chosen yet is treated as credit. In swipe-first
                            ' mode with debit steering, that is then overwritten with
                            ' DebitOrFoodStamp and the PIN form follows. Without steering, the
                            ' customer picks the type on the selection form.
                            If lmOposPinPadTransType = egREToposPinPadTransTypes.lgREToposPinPadTransType_None Then lmOposPinPadTransType = egREToposPinPadTransTypes.lgREToposPinPadTransType_Credit
                            If tmPinPad.bSwipeFirst Then        'in swipe first mode?
                                'Nex state depends in debit steering setting
                                If tmPinPad.bDebitSteering Then
                                    lmOposPinPadTransType = egREToposPinPadTransTypes.lgREToposPinPadTransType_DebitOrFoodStamp
                                    lmOposPinPadFormNumber = egREToposPinPadForms.lgREToposPinPadForm_Pin
                                    p_OposPinpadDisplayForm()
                                Else
                                    p_OposPinPadStateSet(egREToposPinPadStates.lgREToposPinPadState_SelectTransaction)
                                End If
                            Else        'otherwise
                                ' Outside swipe-first mode, the type was already picked before the
                                ' swipe. Credit and balance inquiry need no PIN and go to amount
                                ' verification, while any other type shows the PIN form.
                                If lmOposPinPadTransType = egREToposPinPadTransTypes.lgREToposPinPadTransType_Credit _
                                Or lmOposPinPadTransType = egREToposPinPadTransTypes.lgREToposPinPadTransType_BalanceInquiry Then
                                    p_OposPinPadStateSet(egREToposPinPadStates.lgREToposPinPadState_VerifyAmount)
                                Else
                                    lmOposPinPadFormNumber = egREToposPinPadForms.lgREToposPinPadForm_Pin
                                    p_OposPinpadDisplayForm()
                                End If


                            End If
                        Case Else
                    End Select
                Case egREToposPinPadForms.lgREToposPinPadForm_TransSelect1, _
                        egREToposPinPadForms.lgREToposPinPadForm_TransSelect2, _
                        egREToposPinPadForms.lgREToposPinPadForm_TransSelect3
                    Select Case lEvent
                        ' In swipe-first mode the card is already read, so credit moves straight
                        ' on to amount verification. Otherwise the swipe form is shown next, and
                        ' the CardSwiped event continues the flow from the Swipe branch above.
                        Case egREToposPinPadEvents.lgREToposPinPadEvent_CreditCardButton
                            If tmPinPad.bSwipeFirst Then        'in swipe first mode?
                                p_OposPinPadStateSet(egREToposPinPadStates.lgREToposPinPadState_VerifyAmount)
                            Else
                                lmOposPinPadFormNumber = egREToposPinPadForms.lgREToposPinPadForm_Swipe
                                p_OposPinpadDisplayForm()
                            End If

                        ' Debit always leads to a PIN. With the card already swiped, the PIN form
                        ' follows directly. Otherwise the card is asked for first, and the Swipe
                        ' branch then sends the transaction on to PIN entry.
                        Case egREToposPinPadEvents.lgREToposPinPadEvent_DebitCardButton
                            If tmPinPad.bSwipeFirst Then        'in swipe first mode?
                                lmOposPinPadFormNumber = egREToposPinPadForms.lgREToposPinPadForm_Pin
                                p_OposPinpadDisplayForm()
                            Else
                                lmOposPinPadFormNumber = egREToposPinPadForms.lgREToposPinPadForm_Swipe
                                p_OposPinpadDisplayForm()
                            End If

                        Case egREToposPinPadEvents.lgREToposPinPadEvent_GiftCardButton
                            If tmPinPad.bSwipeFirst Then        'in swipe first mode?
                                p_OposPinPadStateSet(egREToposPinPadStates.lgREToposPinPadState_VerifyAmount)
                            Else
                                lmOposPinPadFormNumber = egREToposPinPadForms.lgREToposPinPadForm_Swipe
                                p_OposPinpadDisplayForm()
                            End If

                        ' Cancel on a selection form returns to the swipe form in either mode.
                        Case egREToposPinPadEvents.lgREToposPinPadEvent_CancelButton
                            lmOposPinPadFormNumber = egREToposPinPadForms.lgREToposPinPadForm_Swipe
                            p_OposPinpadDisplayForm()
                        Case Else
                    End Select
                Case egREToposPinPadForms.lgREToposPinPadForm_Pin    'PinPad entry
                    Select Case lEvent

                        Case egREToposPinPadEvents.lgREToposPinPadEvent_PinCaptured        ' pin entry successful
                            ' The cash back form is chosen by the configured limit, checked from
                            ' the largest threshold down. A limit of 50 is below 80 but at least
                            ' 40, so it shows CashBackM. A limit of 10 shows CashBackO. A limit of
                            ' 0, or any text lCOMclng turns into 0, skips cash back and enters
                            ' VerifyAmount. The form number current afterwards is displayed in
                            ' every case.
                            If lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(tmPinPad.sCashBackLimit) >= 80 Then
                                lmOposPinPadFormNumber = egREToposPinPadForms.lgREToposPinPadForm_CashBackL
                            ElseIf lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(tmPinPad.sCashBackLimit) >= 40 Then
                                lmOposPinPadFormNumber = egREToposPinPadForms.lgREToposPinPadForm_CashBackM
                            ElseIf lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(tmPinPad.sCashBackLimit) >= 20 Then
                                lmOposPinPadFormNumber = egREToposPinPadForms.lgREToposPinPadForm_CashBackS
                            ElseIf lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(tmPinPad.sCashBackLimit) > 0 Then
                                lmOposPinPadFormNumber = egREToposPinPadForms.lgREToposPinPadForm_CashBackO
                            Else
                                p_OposPinPadStateSet(egREToposPinPadStates.lgREToposPinPadState_VerifyAmount)
                            End If
                            p_OposPinpadDisplayForm()

                        Case egREToposPinPadEvents.lgREToposPinPadEvent_CancelButton
                            ' With debit steering, the type was forced to debit, so a cancel
                            ' reopens the selection and the customer can pick another type.
                            ' Without steering, swipe-first mode asks for the card again. The
                            ' other mode, where the card is already read, restarts the selection.
                            If tmPinPad.bDebitSteering Then        'just do it? Skip Form and don't wait for card swipe
                                p_OposPinPadStateSet(egREToposPinPadStates.lgREToposPinPadState_SelectTransaction)

                            Else            'go back to swipe form
                                If tmPinPad.bSwipeFirst Then        'in swipe first mode?
                                    lmOposPinPadFormNumber = egREToposPinPadForms.lgREToposPinPadForm_Swipe
                                    p_OposPinpadDisplayForm()    'put up the Swipe form
                                Else         'in the else mode, we have already swiped, bypass the form and restart the process
                                    p_OposPinPadStateSet(egREToposPinPadStates.lgREToposPinPadState_SelectTransaction)
                                End If
                            End If
                    End Select
                ' The three preset cash back forms handle events the same way. Yes and No both
                ' continue to amount verification, Other moves to the keyed-amount form, and
                ' Cancel returns to the swipe form. The cash back amount itself is not set
                ' anywhere in this method.
                Case egREToposPinPadForms.lgREToposPinPadForm_CashBackS     'cash back has been chosen, none, other, $20, $40, $80
                    Select Case lEvent
                        Case egREToposPinPadEvents.lgREToposPinPadEvent_YesButton      'yes was pressews, continue with cash back entry
                            p_OposPinPadStateSet(egREToposPinPadStates.lgREToposPinPadState_VerifyAmount)
                        Case egREToposPinPadEvents.lgREToposPinPadEvent_NoButton      'no pressed, cash back = 0, continue to cash back entry
                            p_OposPinPadStateSet(egREToposPinPadStates.lgREToposPinPadState_VerifyAmount)
                        Case egREToposPinPadEvents.lgREToposPinPadEvent_OtherCardButton         'other button was pressed, ask the user for other amount
                            lmOposPinPadFormNumber = egREToposPinPadForms.lgREToposPinPadForm_CashBackO
                            p_OposPinpadDisplayForm()
                        Case egREToposPinPadEvents.lgREToposPinPadEvent_CancelButton
                            lmOposPinPadFormNumber = egREToposPinPadForms.lgREToposPinPadForm_Swipe     ' back up to the swipe dialog.  This will present the options for different cards in debit steering, where cash back is required.
                            p_OposPinpadDisplayForm()
                        Case Else
                    End Select
                ' Same event handling as CashBackS; only the form on the device differs.
                Case egREToposPinPadForms.lgREToposPinPadForm_CashBackM        'cash back has been chosen, none, other, $20, $40, $80
                    Select Case lEvent
                        Case egREToposPinPadEvents.lgREToposPinPadEvent_YesButton      'yes was pressews, continue with cash back entry
                            p_OposPinPadStateSet(egREToposPinPadStates.lgREToposPinPadState_VerifyAmount)
                        Case egREToposPinPadEvents.lgREToposPinPadEvent_NoButton      'no pressed, cash back = 0, continue to cash back entry
                            p_OposPinPadStateSet(egREToposPinPadStates.lgREToposPinPadState_VerifyAmount)
                        Case egREToposPinPadEvents.lgREToposPinPadEvent_OtherCardButton         'other button was pressed, ask the user for other amount
                            lmOposPinPadFormNumber = egREToposPinPadForms.lgREToposPinPadForm_CashBackO
                            p_OposPinpadDisplayForm()
                        Case egREToposPinPadEvents.lgREToposPinPadEvent_CancelButton
                            lmOposPinPadFormNumber = egREToposPinPadForms.lgREToposPinPadForm_Swipe ' back up to the swipe dialog.  This will present the options for different cards in debit steering, where cash back is required.
                            p_OposPinpadDisplayForm()
                        Case Else
                    End Select

                Case egREToposPinPadForms.lgREToposPinPadForm_CashBackL        'cash back has been chosen, none, other, $20, $40, $80
                    Select Case lEvent
                        Case egREToposPinPadEvents.lgREToposPinPadEvent_YesButton      'yes was pressews, continue with cash back entry
                            p_OposPinPadStateSet(egREToposPinPadStates.lgREToposPinPadState_VerifyAmount)
                        Case egREToposPinPadEvents.lgREToposPinPadEvent_NoButton      'no pressed, cash back = 0, continue to cash back entry
                            p_OposPinPadStateSet(egREToposPinPadStates.lgREToposPinPadState_VerifyAmount)
                        Case egREToposPinPadEvents.lgREToposPinPadEvent_OtherCardButton         'other button was pressed, ask the user for other amount
                            lmOposPinPadFormNumber = egREToposPinPadForms.lgREToposPinPadForm_CashBackO
                            p_OposPinpadDisplayForm()
                        Case egREToposPinPadEvents.lgREToposPinPadEvent_CancelButton
                            lmOposPinPadFormNumber = egREToposPinPadForms.lgREToposPinPadForm_Swipe ' back up to the swipe dialog.  This will present the options for different cards in debit steering, where cash back is required.
                            p_OposPinpadDisplayForm()
                        Case Else
                    End Select
                ' The keyed-amount form offers no Other choice. Yes and No both continue to amount
                ' verification, and Cancel goes back to the swipe form.
                Case egREToposPinPadForms.lgREToposPinPadForm_CashBackO     'cash back has been chosen, entry has been made for other amount
                    Select Case lEvent
                        Case egREToposPinPadEvents.lgREToposPinPadEvent_YesButton      'yes was pressews, continue with cash back entry
                            p_OposPinPadStateSet(egREToposPinPadStates.lgREToposPinPadState_VerifyAmount)
                        Case egREToposPinPadEvents.lgREToposPinPadEvent_NoButton      'no pressed, cash back = 0, continue to cash back entry
                            p_OposPinPadStateSet(egREToposPinPadStates.lgREToposPinPadState_VerifyAmount)
                        Case egREToposPinPadEvents.lgREToposPinPadEvent_CancelButton
                            lmOposPinPadFormNumber = egREToposPinPadForms.lgREToposPinPadForm_Swipe
                            p_OposPinpadDisplayForm()
                        Case Else
                    End Select
                Case egREToposPinPadForms.lgREToposPinPadForm_OK
                    Select Case lEvent
                        ' Confirming the total starts authorization. The request is built first,
                        ' the two flags mark a request waiting on the host, and tmrDoEvents is
                        ' started at a 1 ms interval. AuthStart then puts up the in-progress form.
                        Case egREToposPinPadEvents.lgREToposPinPadEvent_YesButton      'yes was pressews, start authorization
                            p_OposPinPadBuildAuthMsg()
                            bmIbmEFTAuthRequestWaiting = True
                            bmIbmEFTAuthRequestHostProcessing = True
                            tmrDoEvents.Interval = 1
                            tmrDoEvents.Enabled = True
                            p_OposPinPadStateSet(egREToposPinPadStates.lgREToposPinPadState_AuthStart)
                        ' Rejecting the total abandons it. Swipe-first mode asks for a card again;
                        ' otherwise the transaction type is chosen again.
                        Case egREToposPinPadEvents.lgREToposPinPadEvent_NoButton,
                            egREToposPinPadEvents.lgREToposPinPadEvent_CancelButton
                            If tmPinPad.bSwipeFirst Then        'in swipe first mode?
                                lmOposPinPadFormNumber = egREToposPinPadForms.lgREToposPinPadForm_Swipe
                                p_OposPinpadDisplayForm()
                            Else
                                p_OposPinPadStateSet(egREToposPinPadStates.lgREToposPinPadState_SelectTransaction)
                            End If

                    End Select
                Case egREToposPinPadForms.lgREToposPinPadForm_Sign  'the CICM assures us that we will never see the approved or declined returned for this form
                    ' Any event other than Cancel moves to the swipe form. A Cancel leaves the
                    ' Sign form number unchanged, so the signature form is simply drawn again.
                    If lEvent <> egREToposPinPadEvents.lgREToposPinPadEvent_CancelButton Then
                        lmOposPinPadFormNumber = egREToposPinPadForms.lgREToposPinPadForm_Swipe
                    End If
                    p_OposPinpadDisplayForm()        'put up the Swipe form
            End Select
            Exit Sub

        Catch excp As Exception
            frmError.Warning("retCatapult20.p_OposPinPadStateTransition", Err.Number, "Oops!")
        End Try
    End Sub
    ''' <summary>
    ''' Turns an OPOS printer result code into a status text and raises DoStatusMessage with it.
    ''' Only the extended-base code looks at ResultCodeExtended. For a code not listed, or an
    ''' extended code with no text, sMsg stays empty and no event is raised.
    ''' </summary>
    Private Sub p_OposPrinterError(ByVal ResultCode As Integer, ByVal ResultCodeExtended As Integer)
        'purpose: convert printer error codes to messages for user and send to DoStatusMessage
        Dim sMsg As String
        sMsg = ""
        Try
            Select Case ResultCode
                Case egPOSPrinterErrorCodes.lgPOS_PRNT_ERROR_CLOSED        'Printer port not open'
                    sMsg = "The Receipt printer has not been opened."
                Case egPOSPrinterErrorCodes.lgPOS_PRNT_ERROR_CLAIMED        'Printer port claimed by some other process'
                    sMsg = "The Receipt printer has been claimed by another program."
                Case egPOSPrinterErrorCodes.lgPOS_PRNT_ERROR_NOTCLAIMED     'Printer port is not claimed by you'
                    sMsg = "The Receipt printer has not been claimed."
                Case egPOSPrinterErrorCodes.lgPOS_PRNT_ERROR_NOSERVICE     'Printer service object could not be started'
                    sMsg = "Cannot communicate with Receipt printer service object, usually a configuration problem."
                Case egPOSPrinterErrorCodes.lgPOS_PRNT_ERROR_DISABLE       'Printer service object is disabled'
                    sMsg = "The Receipt printer has been disabled."
                Case egPOSPrinterErrorCodes.lgPOS_PRNT_ERROR_ILLEGAL       'Printer service object cannot perform that
                    sMsg = "An illegal or unsupported operation has been attempted on the Receipt printer."
                    ' An illegal operation also clears the printer's pending output, so queued
                    ' data behind the rejected request is discarded rather than printed later.
                    OPOSPrinter.ClearOutput()
                Case egPOSPrinterErrorCodes.lgPOS_PRNT_ERROR_NOHARDWARE    'Printer not connected to system or not powered'
                    sMsg = "The Receipt printer is not connected to the system or is not powered on."
                Case egPOSPrinterErrorCodes.lgPOS_PRNT_ERROR_OFFLINE       'Printer is offline'
                    sMsg = "The Receipt printer is offline."
                Case egPOSPrinterErrorCodes.lgPOS_PRNT_ERROR_NOEXIST       'Printer file does not exist'
                    sMsg = "Receipt Printer error: The filename (or other value) does not exist."
                Case egPOSPrinterErrorCodes.lgPOS_PRNT_ERROR_EXISTS        'Printer file already exists'
                    sMsg = "Receipt Printer error: The filename (or other value) already exists."
                Case egPOSPrinterErrorCodes.lgPOS_PRNT_ERROR_FAILURE       'Hardware or software failure that requires the cart
                    sMsg = "The Receipt printer cannot perform the requested procedure."
                Case egPOSPrinterErrorCodes.lgPOS_PRNT_ERROR_TIMEOUT       'Synchronous I/O timeout'
                    sMsg = "A Receipt printer timeout has occured."
                Case egPOSPrinterErrorCodes.lgPOS_PRNT_ERROR_BUSY        'Printer service object is busy'
                    sMsg = "The Receipt printer service object is busy and cannot perform the requested operation."

                Case egPOSPrinterErrorCodes.lgPOS_PRNT_ERROR_EXTENDED_BASE           'Base error code for extended error codes.
                    Select Case ResultCodeExtended
                        Case egPOSPrinterExtendedErrorCodes.lgPOS_PRNT_ERROR_COVER_OPEN        'Cover Open
                            sMsg = "Receipt printer cover is open."
                        Case egPOSPrinterExtendedErrorCodes.lgPOS_PRNT_ERROR_JRN_EMPTY        'Printer is out of paper
                            sMsg = "Receipt printer journal is out of paper."
                        Case egPOSPrinterExtendedErrorCodes.lgPOS_PRNT_ERROR_REC_EMPTY        'RECEIPT PAPER IS OUT
                            sMsg = "Receipt printer out of paper."
                        Case egPOSPrinterExtendedErrorCodes.lgPOS_PRNT_ERROR_SLP_EMPTY        'Slip station is empty
                            sMsg = "Receipt printer slip station is empty."
                        Case egPOSPrinterExtendedErrorCodes.lgPOS_PRNT_ERROR_SLP_FAILURE        'Slip was not removed'
                            sMsg = "Receipt printer slip did not remove."
                        Case egPOSPrinterExtendedErrorCodes.lgPOS_PRNT_ERROR_TOOBIG        'Bitmap file or print command line too large.'
                        Case egPOSPrinterExtendedErrorCodes.lgPOS_PRNT_ERROR_BADFORMAT        'Bitmap file not right format for that printer'
                            sMsg = "Bitmap file not right format for receipt printer."
                        Case egPOSPrinterExtendedErrorCodes.lgPOS_PRNT_ERROR_NOJRNCARTRIDGE        'Journal Cartridge not present'
                            sMsg = "Receipt printer journal cartridge not present."
                        Case egPOSPrinterExtendedErrorCodes.lgPOS_PRNT_ERROR_EMPTYJRNCARTRIDGE        'Journal Cartridge is empty'
                            sMsg = "Receipt printer journal cartridge is emptr."
                        Case egPOSPrinterExtendedErrorCodes.lgPOS_PRNT_ERROR_JRNCARTRIDGEREMOVE        'Journal printhead is being cleaned.'
                            sMsg = "Receipt printer journal head is being cleaned."
                        Case egPOSPrinterExtendedErrorCodes.lgPOS_PRNT_ERROR_NORECCARTRIDGE        'Ink Cartridge for Receipt Printing not present.'
                            sMsg = "Receipt printer ink cartridge is not present."
                        Case egPOSPrinterExtendedErrorCodes.lgPOS_PRNT_ERROR_EMPTYRECCARTRIDGE      'Ink Cartridge for Receipt Printing is empty.'
                            sMsg = "Receipt printer ink cartridge is empty."
                        Case egPOSPrinterExtendedErrorCodes.lgPOS_PRNT_ERROR_RECCARTRIDGEREMOVE           'printhead is being cleaned.'
                            sMsg = "Receipt printer print head is being cleaned."
                        Case egPOSPrinterExtendedErrorCodes.lgPOS_PRNT_ERROR_NOSLIPCARTRIDGE         'Ink Cartridge for Slip Printing not present.'
                            sMsg = "Receipt printer slip printer ink cartridge not present."
                        Case egPOSPrinterExtendedErrorCodes.lgPOS_PRNT_ERROR_EMPTYSLIPCARTRIDGE        'Ink Cartridge for Slip Printing is empty.'
                            sMsg = "Receipt printer slip printer ink cartridge is empty."
                        Case egPOSPrinterExtendedErrorCodes.lgPOS_PRNT_ERROR_SLIPCARTRIDGEREMOVE        'printhead is being cleaned.'
                            sMsg = "Receipt printer slip printer head is being cleaned."
                    End Select
                Case Else        'no error in hardware so don't post
            End Select
            If Len6(sMsg) > 0 Then
                CodeArchitects.VB6Library.Events.VB6StringEventDispatcher.Raise(Me, "DoStatusMessage", sMsg)
            End If
ExitProc:
            Exit Sub

        Catch excp As Exception
            frmError.Warning("retCatapult20.p_OposPrinterError", Err.Number, "Oops!")
        End Try
    End Sub
    ''' <summary>
    ''' Blocks until the printer reports the latest output request as done, meaning
    ''' tmRecPtr.lLastCompletedOutputID equals OPOSPrinter.OutputID. Each pass pumps events so that
    ''' whatever updates the completed ID can run. If the two already match, it returns at once;
    ''' otherwise it gives up after about 10 seconds.
    ''' </summary>
    Private Sub p_OposWaitForPrinter()
        Dim lTime As Integer
        Dim lCurrentTime As Integer

        Try
            If tmRecPtr.lLastCompletedOutputID <> OPOSPrinter.OutputID Then
                lTime = lib_3libbase_clsTIME_DefInstance.fTIMEsecSinceMidnight()        'now
                While tmRecPtr.lLastCompletedOutputID <> OPOSPrinter.OutputID
                    lib_3libbase_clsBaseCOM_DefInstance.COMdoEvents(1)
                    lCurrentTime = lib_3libbase_clsTIME_DefInstance.fTIMEsecSinceMidnight()
                    ' Times are seconds since midnight, so the second test handles the wrap at
                    ' midnight. If the wait started at 86395, a reading of 3 is below lTime but
                    ' not above 5, so the wait continues, while a reading of 6 ends it. On the
                    ' same day, any reading above lTime + 10 ends it.
                    If lCurrentTime > lTime + 10 _
                    Or (lCurrentTime < lTime And lCurrentTime > 5) Then        'error occured? We have to exit this loop, even if printer is hung
                        ' On timeout, the current output ID is recorded as completed, so the next
                        ' call returns at once instead of waiting again on the same hung output.
                        tmRecPtr.lLastCompletedOutputID = OPOSPrinter.OutputID
                        Exit While
                    End If
                End While
            End If
        Catch excp As Exception
            frmError.Warning("retCatapult20.p_OposWaitForPrinter", Err.Number, "Oops!")
        End Try
    End Sub
    ''' <summary>
    ''' Reports a handheld transfer error only while a transfer is active. In LdtXmodem mode the LDT
    ''' state must not be idle. In Telxon mode an upload must be in progress, and this method also
    ''' ends it by clearing bUploading. Any other mode always reports. The error is logged, and
    ''' HandheldStatus is raised with the transmit-error code.
    ''' </summary>
    Private Sub p_HandheldCommError(ByVal sMsg As String)
        Dim bDummy As Boolean
        Try
            Select Case lmHandheldMode
                Case egREThhMode.lgREThhModeLdtXmodem
                    If lmLDTxmodemState = egREThhLDTstates.lgRETppLdtState_Idle Then
                        GoTo ExitProc
                    End If
                Case egREThhMode.lgREThhModeTelxon
                    If Not tmHandheld.bUploading Then
                        GoTo ExitProc
                    End If
                    tmHandheld.bUploading = False
            End Select
            p_LogMsg("p_HandheldCommError", sMsg)
            HandheldStatusEventDispatcher.Raise(Me, "HandheldStatus", egREThhStatusCodes.lgRET_HH_STATUS_XMIT_ERROR, bDummy)
ExitProc:
            Exit Sub

        Catch excp As Exception
            frmError.Warning("retCatapult20.p_HandheldCommError", Err.Number, "Oops!")
        End Try
    End Sub
    ''' <summary>
    ''' Closes a HID handle and marks it closed with -1, the value these routines treat as having no
    ''' handle. Calling it again on a closed handle does nothing.
    ''' </summary>
    Private Sub p_HidClose(ByRef oHid As P_HID_T)
        Dim lRet As Integer
        Try
            If oHid.lHandle = -1 Then GoTo ExitProc
            lRet = lib_3enum10_clsNativeMethodsKernel32_DefInstance.CloseHandle(oHid.lHandle)
            oHid.lHandle = -1
ExitProc:
            Exit Sub

        Catch excp As Exception
            frmError.Warning("retCatapult20.p_HidClose", Err.Number, "Oops!")
        End Try
    End Sub
    ''' <summary>
    ''' Closes the HID connection of one cash drawer, skipping drawers not flagged as HID. The
    ''' drawer number is used as an index without a range check, so a bad number throws and is
    ''' reported by the warning below.
    ''' </summary>
    Private Sub p_HidCloseCashDrawer(ByRef lDrawerNumber As Integer)
        Try
            If Not tmCashDrawer(lDrawerNumber).bHid Then GoTo ExitProc
            If tmCashDrawer(lDrawerNumber).oHid.lHandle <> -1 Then p_HidClose(tmCashDrawer(lDrawerNumber).oHid)
ExitProc:
            Exit Sub

        Catch excp As Exception
            frmError.Warning("retCatapult20.p_HidCloseCashDrawer", Err.Number, "Oops!")
        End Try
    End Sub
    ''' <summary>
    ''' Reads the device's HID capability description into oHid.oCapabilities. Preparsed data is
    ''' fetched for the open handle, and HidP_GetCaps fills the capability structure. The input
    ''' value capabilities are then read into a local 1024-byte buffer, with the count taken from
    ''' NumberInputValueCaps. That count comes from GetCaps, so the two calls must stay in this
    ''' order.
    ''' </summary>
    Private Sub p_HidGetDeviceCapabilities(ByRef oHid As P_HID_T)
        Dim lReportLngth As Integer
        Dim lRet As Integer

        'get hid preparsed data
        Dim lPPD As Integer
        Dim alPPD(0 To 29) As Byte
        Dim alReport(0 To 1023) As Byte

        Try
            ' With no open handle, the method leaves before any native call, and lPPD stays 0.
            If oHid.lHandle = -1 Then GoTo ExitProc

            lRet = lib_3enum10_clsNativeMethodsHid_DefInstance.HidD_GetPreparsedData(oHid.lHandle, lPPD)    '14 bytes maximum.  Released in the Finally block (FreePreparsedData)
            CopyMemory(alPPD(0), lPPD, 30)
            lRet = lib_3enum10_clsNativeMethodsHid_DefInstance.HidP_GetCaps(lPPD, oHid.oCapabilities)            'Capabilities struct holds data about the buffers that need to be allocated

            lRet = lib_3enum10_clsNativeMethodsHid_DefInstance.HidP_GetValueCaps(lib_3enum10_clsNativeMethodsHid_DefInstance.HidP_Input(), alReport(0), oHid.oCapabilities.NumberInputValueCaps, lPPD)

ExitProc:
            Exit Sub

        Catch excp As Exception
            frmError.Warning("retCatapult20.p_HidGetDeviceCapabilities", Err.Number, "Oops!")
        Finally
            ' Finally runs on every exit, including the early GoTo and any exception. The zero
            ' test skips the free when no preparsed data was obtained.
            If lPPD <> 0 Then lib_3enum10_clsNativeMethodsHid_DefInstance.HidD_FreePreparsedData(lPPD)
        End Try
    End Sub
End Class
