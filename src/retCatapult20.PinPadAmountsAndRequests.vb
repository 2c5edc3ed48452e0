' Public entry points through which the host drives a PIN pad: sending the amount due and balance
' inquiries, cancelling prompts, switching the landing pad, configuring BIN lookup, passing card
' data, pharmacy prompts, status polls, reset and the session key. Most commands go out as text
' messages with a "NN." prefix through p_IbmEftSend, while pads with tmPinPad.lIntType 4 are
' driven through p_OposPinPadStateSet instead. The methods share module fields: flags set in one
' method steer another, such as bmIbmEftPharmInputInProgress choosing the branch in
' PinPadInputFieldCancel and bmEmvResendTransType being consumed in PinPadAmountDue2. The amount,
' balance and reset calls return at once unless bmPinPadApp and bmPinPadArmed are both set.
Imports System.ComponentModel.Design
Imports VB = Microsoft.VisualBasic
Imports System.Drawing.Design
Imports System.Windows.Forms.Design

Partial Public Class retCatapult20
    Inherits CodeArchitects.VB6Library.VB6UserControl

    ''' <summary>
    ''' Only stores the timeout value in lmIbmEftInputtFieldTimout; nothing is sent to the pad here.
    ''' </summary>
    Public Sub PinPadInputFieldTimeout(ByVal lInputtFieldTimout As Integer)

        Try

            lmIbmEftInputtFieldTimout = lInputtFieldTimout

        Catch ex As Exception
            frmError.Warning("retCatapult20.PinPadInputFieldTimeout", Err.Number, "Oops!")

        End Try
    End Sub

    Public Sub PinPadInputFieldCancel(ByVal lFieldId As Integer)

        Dim lTrace As Integer
        Dim sErrorMessage As String
        Dim sFunctionName As String

        sFunctionName = ""
        sErrorMessage = ""

        Try
            ' Cleared before any branch, so even the early exits in the last branch leave no
            ' pending prompt ID.
            lmIbmEftInputFieldPendingPromptID = 0

            ' The in-progress flags are tested in a fixed priority (donation, loyalty, pharmacy,
            ' then a plain input field); only the first set flag is cancelled, and each branch
            ' sends the same "15.6" message and clears just its own flag.
            If bmIbmEftDonationInProgress = True Then
                If bmEmvCardInReader = True Then
                    ' With an EMV card still inserted, a resume deadline is set 300 units ahead on
                    ' GetTickCount/10, which counts hundredths of a second, so about 3 seconds
                    ' later; for example a tick of 1,000,000 ms gives 100000 + 300 = 100300.
                    ' bmEmvResendTransType makes PinPadAmountDue2 resend the "14." transaction
                    ' type before its next amount.
                    lmIbmEftResumeTransTick = CInt(GetTickCount() / 10 + 300)
                    bmEmvResendTransType = True
                End If

                p_IbmEftSend("15.6", False)
                lmIbmEftInputFieldPendingPromptID = 0
                bmIbmEftDonationInProgress = False

            ElseIf bmIbmEftLoyalityConfirmationInProgress = True Then
                If bmEmvCardInReader = True Then
                    lmIbmEftResumeTransTick = CInt(GetTickCount() / 10 + 300)
                    bmEmvResendTransType = True
                End If

                p_IbmEftSend("15.6", False)
                bmIbmEftLoyalityConfirmationInProgress = False

            ElseIf bmIbmEftPharmInputInProgress = True Then
                If bmEmvCardInReader = True Then
                    lmIbmEftResumeTransTick = CInt(GetTickCount() / 10 + 300)
                    bmEmvResendTransType = True
                End If

                p_IbmEftSend("15.6", False)
                bmIbmEftPharmInputInProgress = False
        
            Else
                ' A plain field is cancelled only if the pad has at least one field and an input
                ' field is actually pending; otherwise nothing is sent.
                If p_lPinpadFieldsCnt() < 1 Then Exit Sub
                If bmIbmEftInputFieldPending = False Then Exit Sub

                If bmEmvCardInReader = True Then
                    lmIbmEftResumeTransTick = CInt(GetTickCount() / 10 + 300)
                    bmEmvResendTransType = True
                End If

                p_IbmEftSend("15.6", False)
                bmIbmEftInputFieldPending = False
                ' Zeroing the timeout tick stops any timeout countdown for the field just
                ' cancelled.
                lmIbmEftInputtFieldTimoutTick = 0

            End If

        Catch ex As Exception
            frmError.Warning("retCatapult20.PinPadInputFieldCancel", Err.Number, "Oops!")

        End Try
    End Sub
    Public Sub pinPadInputLandingPad(ByRef bEnabled As Boolean)

        Try
            ' Requires an armed pad at file system level 2 or higher; below that the call returns
            ' without changing bmIbmEftInputLandingPad.
            If bmPinPadArmed = False Then Exit Sub

            If lmIbmEftFileSystemLevel < 2 Then Exit Sub

            If bEnabled = True Then
                'Turn on Landing Pad
                p_IbmEftSend("30.1", False)
            Else

                ' Disabling depends on the current state: if the landing pad is on, "10." turns it
                ' off; otherwise a pending input field is cancelled with "15.6" and its timer,
                ' pending flag and prompt ID are cleared.
                If bmIbmEftInputLandingPad = True Then
                    'turn off trackdataentry
                    p_IbmEftSend("10.", False)

                Else
                    p_IbmEftSend("15.6", False)
                    lmIbmEftInputFieldTimer = 0
                    bmIbmEftInputFieldPending = False
                    lmIbmEftInputFieldPendingPromptID = 0
                End If
            End If
            ' Records the requested state only after the message is sent, so the next disable call
            ' picks the right branch.
            bmIbmEftInputLandingPad = bEnabled
        Catch ex As Exception
            frmError.Warning("retCatapult20.pinPadInputLandingPad", Err.Number, "Oops!")
        End Try

    End Sub
    ''' <summary>
    ''' Thin wrapper over tmPinPad.bOfflineMode; errors are reported through frmError.Warning
    ''' instead of being raised to the caller.
    ''' </summary>
    Public Property PinPadOfflineMode() As Boolean
        Get
            Try
                PinPadOfflineMode = tmPinPad.bOfflineMode
                

            Catch ex As Exception
                frmError.Warning("PinPadOfflineMode", Err.Number, "Oops!")

            End Try
        End Get
        Set(ByVal Value As Boolean)
            Try
                tmPinPad.bOfflineMode = Value
            Catch ex As Exception
                frmError.Warning("PinPadOfflineMode", Err.Number, "Oops!")

            End Try
        End Set
    End Property

    Public Sub PinPadAmountDue(ByRef sAmountDue As String)

        If bmPinPadApp = False Then Exit Sub

        If bmPinPadArmed = False Then Exit Sub
        ' Blank amounts are ignored, and an amount equal to the last one sent (after trimming)
        ' sends nothing, so repeated calls with the same total do not flood the pad.
        If Trim(sAmountDue) = "" Then Exit Sub
        If Trim(sAmountDue) <> smIbmEftAmountDue Then
            ' OPOS pads only store the amount and, when form 13 is showing, move to state 4; no
            ' message is sent to them here.
            If tmPinPad.lIntType = 4 Then
                bmIbmEftBalanceInquiry = False
                smIbmEftAmountDue = Trim(sAmountDue)

                If lmOposPinPadFormNumber = 13 Then
                    p_OposPinPadStateSet(4)
                End If
            Else
                smIbmEftAmountDue = Trim(sAmountDue)
                'Don't send the amount hack if you are a 3rd Party 1.5 till
                If (lmIbmEftFileSystemLevel > 1) Or (VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(smIbmEftProgramLevel) <> 1000) And _
                    (VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(smIbmEftProgramLevel) <> 1002) Then
                    ' And binds tighter than Or, so the extended form is used at file system level
                    ' above 1 or when the program level is neither 1000 nor 1002. It adds 90% and
                    ' 80% of the amount after Chr(28) separators: if lCOMclng gives 1000, the
                    ' message is "13.1000", Chr(28), "900", Chr(28), "800".
                    smIbmEftAmountDueMessage = "13." & smIbmEftAmountDue & Chr(28) & VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.sCOMcstrFromLng(CInt(VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(smIbmEftAmountDue) * 0.9)) & Chr(28) & VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.sCOMcstrFromLng(CInt(VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(smIbmEftAmountDue) * 0.8))
                Else
                    smIbmEftAmountDueMessage = "13." & smIbmEftAmountDue
                End If
                ' This method sends no food stamp amount, so the stored one is cleared.
                smIbmEftAmountDueFoodstamp = ""
                p_IbmEftSend(smIbmEftAmountDueMessage, False)
            End If
        End If

        ' A poll countdown is started only for non-OPOS pads and only if none is already running,
        ' so an active countdown is not restarted.
        If tmPinPad.lIntType = 4 Then Exit Sub
        If lmIbmEftPollTickCount = 0 Then lmIbmEftPollTickCount = lmIBM_EFT_POLL_AMOUNT_DUE

    End Sub
    Public Sub PinPadAmountDue2(ByRef sAmountDue As String, ByRef sAmountDueFoodstamp As String, ByRef sAmountDueHealthCard As String)

        If bmPinPadApp = False Then Exit Sub

        If bmPinPadArmed = False Then Exit Sub
        If Trim(sAmountDue) = "" Then Exit Sub
        Dim sTemp As String

        ' Unlike PinPadAmountDue there is no check for an unchanged amount; instead nothing is
        ' stored or sent while an authorization is being processed by the host, but the poll
        ' countdown below is still started.
        If bmIbmEFTAuthRequestHostProcessing = False Then
            If tmPinPad.lIntType = 4 Then
                bmIbmEftBalanceInquiry = False
                smIbmEftAmountDue = Trim(sAmountDue)

                If lmOposPinPadFormNumber = 13 Then
                    p_OposPinPadStateSet(4)
                End If
            Else

                ' When debit was below threshold, steering to debit is sent again before the new
                ' amount.
                If bmIbmEftDebitBelowThreshold = True Then      'OCF-116   'Sends debit to GP again
                    p_IbmEftSteerToDebit(True)
                End If

                smIbmEftAmountDue = Trim(sAmountDue)
                If bmExtAidSteerWhenTotalReceived = True Then
                    p_ExtAidSteer()
                End If
                smIbmEftAmountDueMessage = "13." & smIbmEftAmountDue
                'Don't send the amount hack if you are a 3rd Party 1.5 till
                If (lmIbmEftFileSystemLevel > 1) Or _
                    ((VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(smIbmEftProgramLevel) <> 1000) And (VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(smIbmEftProgramLevel) <> 1002)) Then
                    ' Unless the EmvContactlessSingleBalance preference is on, the food stamp and
                    ' health card amounts follow the total after Chr(28) separators, with blanks
                    ' sent as 0; for example "2500" with both blank gives "13.2500", Chr(28), "0",
                    ' Chr(28), "0".
                    If VisualBasic6_Support.lib_3libbase_clsBaseINI_DefInstance.bINIsysGetPreference("EmvContactlessSingleBalance", False) = False Then
                        smIbmEftAmountDueFoodstamp = Trim(sAmountDueFoodstamp)
                        If Len(smIbmEftAmountDueFoodstamp) = 0 Then smIbmEftAmountDueFoodstamp = 0
                        smIbmEftAmountDueMessage = smIbmEftAmountDueMessage & Chr(28) & smIbmEftAmountDueFoodstamp
                        smIbmEftAmountDueHealthCard = Trim(sAmountDueHealthCard)
                        If Len(smIbmEftAmountDueHealthCard) = 0 Then smIbmEftAmountDueHealthCard = 0
                        smIbmEftAmountDueMessage = smIbmEftAmountDueMessage & Chr(28) & smIbmEftAmountDueHealthCard
                    End If
                End If

                ' When bmEmvNoBalanceMsgsDuringAuth is set, the amount is stored but not sent.
                If bmEmvNoBalanceMsgsDuringAuth = False Then
                    ' Consumes the flag set by PinPadInputFieldCancel: the transaction type is
                    ' resent only if the card is still in the reader, but the flag is cleared
                    ' either way.
                    If bmEmvResendTransType = True Then
                        If bmEmvCardInReader = True Then
                            p_IbmEftSend("14." & smEmvTransType, False)
                        End If
                        bmEmvResendTransType = False
                    End If
                    ' During an EMV authorization the T9F03 value from omEmvStr is appended after
                    ' a Chr(29) separator, converted through lCOMclng and sCOMcstr.
                    If bmEmvAuthInProgress = True Then
                        sTemp = omEmvStr.sGetEmvValue("T9F03")
                        p_IbmEftSend(smIbmEftAmountDueMessage & Chr(29) & VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.sCOMcstr(VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(sTemp)), False)
                    Else
                        p_IbmEftSend(smIbmEftAmountDueMessage, False)
                    End If
                End If
            End If
        End If

        If tmPinPad.lIntType = 4 Then Exit Sub
        If lmIbmEftPollTickCount = 0 Then lmIbmEftPollTickCount = lmIBM_EFT_POLL_AMOUNT_DUE

    End Sub
    Public Sub PinPadBalanceInquiry()

        If bmPinPadApp = False Then Exit Sub

        If bmPinPadArmed = False Then Exit Sub
        ' Skipped entirely while the host is processing an authorization.
        If bmIbmEFTAuthRequestHostProcessing = False Then
            If tmPinPad.lIntType = 4 Then
                bmIbmEftBalanceInquiry = True
                smIbmEftAmountDue = ""
                If lmOposPinPadFormNumber = 13 Then
                    ' For an OPOS pad on form 13 the balance inquiry becomes an authorization
                    ' request: the message is built, the waiting and host-processing flags are
                    ' set, tmrDoEvents is started at a 1 ms interval and the pad moves to state 3.
                    ' The stored amount is cleared and bmIbmEftBalanceInquiry is set first.
                    p_OposPinPadBuildAuthMsg()
                    bmIbmEFTAuthRequestWaiting = True
                    bmIbmEFTAuthRequestHostProcessing = True
                    tmrDoEvents.Interval = 1
                    tmrDoEvents.Enabled = True
                    p_OposPinPadStateSet(3)
                End If
            Else
                ' Other pads get an amount due of zero as the balance inquiry request.
                smIbmEftAmountDueMessage = "13.0"
                p_IbmEftSend(smIbmEftAmountDueMessage, False)
            End If
        End If

        If tmPinPad.lIntType = 4 Then Exit Sub
        If lmIbmEftPollTickCount = 0 Then lmIbmEftPollTickCount = lmIBM_EFT_POLL_AMOUNT_DUE

    End Sub

    Public Sub PinPadBinLookup(ByVal bBinLookup As Boolean)

        Try
            ' Version 1 setup: sBinLookup is always "Y" whatever bBinLookup is, EBT and FSA are
            ' off, and debit steering is marked as not yet sent.
            tmPinPad.bBinLookup = bBinLookup
            tmPinPad.lBinLookupVer = 1
            tmPinPad.sBinLookup = "Y"
            tmPinPad.sBinLookupEbt = "N"
            tmPinPad.sBinLookupFsa = "N"
            tmPinPad.bDebitSteeringSent = False

        Catch ex As Exception
            frmError.Warning("retCatapult20.PinPadBinLookup", Err.Number, "Oops!")
        End Try

    End Sub

    Public Sub PinPadBinLookupVer2(ByVal sBinLookup As String, ByVal sBinLookupEbt As String, ByVal sBinLookupFsa As String)

        Dim sFilespec As String
        Dim sErrorMessage As String
        Dim sFunctionName As String

        sFunctionName = ""
        sErrorMessage = ""

        Try
            ' Any value other than "N" turns BIN lookup on, but the codes start at "N" and version
            ' 1.
            tmPinPad.bBinLookup = sBinLookup <> "N"
            tmPinPad.sBinLookup = "N"
            tmPinPad.sBinLookupEbt = "N"
            tmPinPad.sBinLookupFsa = "N"
            tmPinPad.lBinLookupVer = 1
            ' Only "E" can reach version 2, and only when the V2 BIN file exists in the data
            ' directory; then the three codes are passed through as given. "E" with the file
            ' missing falls back to "Y", and any other value, including "Y", leaves sBinLookup at
            ' "N".
            If sBinLookup = "E" Then
                sFilespec = VisualBasic6_Support.lib_3libbase_clsBaseFILE_DefInstance.sCOMfileAddPath(VisualBasic6_Support.lib_3libbase_clsBaseINI_DefInstance.sINIsysGetDirectory(VisualBasic6_Support.lib_3enum10_clsINIconst_DefInstance.sgINIDIR_DATA(), False, False), smBIN_FILE_LOCAL_NAME_V2, "\", False)
                If VisualBasic6_Support.lib_3libbase_clsBaseFILE_DefInstance.bCOMfileExists(sFilespec) = True Then
                    tmPinPad.sBinLookup = sBinLookup
                    tmPinPad.sBinLookupEbt = sBinLookupEbt
                    tmPinPad.sBinLookupFsa = sBinLookupFsa
                    tmPinPad.lBinLookupVer = 2
                Else
                    If tmPinPad.bBinLookup = True Then
                        tmPinPad.sBinLookup = "Y"
                    End If
                End If
            End If

            ' Reset on every call so steering is sent again for the next card.
            tmPinPad.bDebitSteeringSent = False

        Catch ex As Exception
            frmError.Warning("PinPadBinLookupVer2", Err.Number, "Oops!")
        End Try

    End Sub

    Public Sub PinPadCardInfo(ByRef lCardType As Integer, Optional ByRef sAcctNum As String = "", Optional ByRef sExpDate As String = "")

        Try
            ' Not sent to OPOS pads or to program levels 1000 and 1002.
            If tmPinPad.lIntType = 4 Then Exit Sub
            If VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(smIbmEftProgramLevel) = 1000 Then Exit Sub
            If VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(smIbmEftProgramLevel) = 1002 Then Exit Sub

            ' Card types 1 to 4 map to "04.0A" to "04.0D"; any other value sends no card type,
            ' though account data may still follow.
            Select Case lCardType
                Case 1
                    p_IbmEftSend("04.0A", False)

                Case 2
                    p_IbmEftSend("04.0B", False)

                Case 3
                    p_IbmEftSend("04.0C", False)

                Case 4
                    p_IbmEftSend("04.0D", False)
            End Select

            ' Account data goes only when both parts are present, as "12." & account & "=" &
            ' expiry; for example "1234" and "2612" give "12.1234=2612".
            If Len(sAcctNum) > 0 And Len(sExpDate) > 0 Then
                p_IbmEftSend("12." & sAcctNum & "=" & sExpDate, False)
            End If

        Catch ex As Exception
            frmError.Warning("retCatapult20.PinPadCardInfo", Err.Number, "Oops!")

        End Try

    End Sub


    Public Sub PinPadPharmacyInput(ByVal sTypeOfInput As String, Optional ByRef sPatientName As String = "", Optional ByRef sRelationshipList As String = "", Optional ByRef bWithMore As Boolean = False)

        Dim lTempCnt As Integer
        Dim lBtnCnt As Integer
        Dim oStrParse As lib_3libbase.StringParse
        Dim sMessage As String

        sMessage = ""
        Try

            Select Case sTypeOfInput
                Case "Relationship"
                    ' An empty patient name is replaced with "Patient"; since the parameter is
                    ' ByRef, the caller's variable changes too.
                    If Len(sPatientName) = 0 Then sPatientName = "Patient"
                    sMessage = "24.pharm_rel.k3z" & Chr(28) & "TPROMPTLINE1," & "Relationship  to  " & sPatientName
                    oStrParse = New lib_3libbase.StringParse
                    oStrParse.sFullString = sRelationshipList
                    lTempCnt = oStrParse.lCount
                    ' At most five relationships get buttons; with seven segments in the list only
                    ' the first five are shown.
                    If lTempCnt > 5 Then lTempCnt = 5

                    For lBtnCnt = 1 To lTempCnt
                        ' Each button gets two fields: its label from the list segment and a
                        ' second "S" entry.
                        sMessage = sMessage & Chr(28) & "Bbtn" & lBtnCnt & "," & oStrParse.sGetSegment(lBtnCnt)
                        sMessage = sMessage & Chr(28) & "Bbtn" & lBtnCnt & ",S"
                    Next lBtnCnt
                    oStrParse = Nothing

                    ' Button 6 is added only as an "S" entry without a label from the list.
                    If bWithMore = True Then        'OCF-235
                        'OCF-235
                        sMessage = sMessage & Chr(28)
                        sMessage = sMessage & "Bbtn6,S"
                        
                    End If
                    p_IbmEftSend(sMessage, False)
                    ' Setting this flag makes PinPadInputFieldCancel cancel this prompt through
                    ' its pharmacy branch.
                    bmIbmEftPharmInputInProgress = True

                Case "Consult"
                    p_IbmEftSend("24.pharm_yn.k3z" & Chr(28) & "TPROMPTLINE1," & "Do you want a Consultation?", False)
                    bmIbmEftPharmInputInProgress = True

                Case "Safety Caps"
                    p_IbmEftSend("24.pharm_yn.k3z" & Chr(28) & "TPROMPTLINE1," & "Do you want Safety Caps?", False)
                    bmIbmEftPharmInputInProgress = True

                Case Else
                    ' An unknown input type sends nothing and clears the flag, so a later cancel
                    ' no longer takes the pharmacy branch.
                    bmIbmEftPharmInputInProgress = False
            End Select

        Catch ex As Exception
            frmError.Warning("retCatapult20.PinPadDonation", Err.Number, "Oops!")

        End Try

    End Sub

    Public Sub PinPadRequestStatus()

        If bmPinPadApp = False Then Exit Sub

        ' OPOS pads are not polled; other pads get "11." and then "29.10000712".
        If tmPinPad.lIntType = 4 Then Exit Sub
        'Poll
        p_IbmEftSend("11.", False)
        p_IbmEftSend("29.10000712", False)

    End Sub


    Public Sub PinPadReset()

        Try
            If bmPinPadApp = False Then Exit Sub
            If bmPinPadArmed = False Then Exit Sub

            ' Clears the amount so the next PinPadAmountDue sends even the same total again, and
            ' stops polling and host processing.
            smIbmEftAmountDue = ""
            lmIbmEftPollTickCount = 0
            bmIbmEFTAuthRequestHostProcessing = False
            bmIbmEFTEmvAuthRequestHostProcessing = False        'ocf-122
            bmIbmEftDebitBelowThreshold = False
            lmIbmEftInputFieldPendingPromptID = 0

            If tmPinPad.lIntType = 4 Then
                bmIbmEftBalanceInquiry = False
                ' OPOS pads are reset through state -1; no messages go to them.
                p_OposPinPadStateSet(-1)
            ElseIf tmPinPad.lIntType = 1 Or tmPinPad.lIntType = 12 Then

                p_IbmEftSend("10.", False)      'turn off trackdataentry, ocf-87

                ' The idle sequence is skipped while tmPinPad.bSignature is set.
                If tmPinPad.bSignature = False Then

                    p_IbmEftSend("01.00000000", False)
                    If tmPinPad.bEmvSupport = True AndAlso bmEmvCardInReader = True Then
                        ' The EMV transaction type is resent only if EMV is supported and a card
                        ' is still in the reader.
                        p_IbmEftSend("14." & smEmvTransType, False)
                    End If
                    If tmPinPad.lTransTypes = 1 Then
                        ' Goes through PinPadCardInfo, so card type 2 ("04.0B") is sent only when
                        ' that method's own level checks allow.
                        PinPadCardInfo(2)
                    End If
                End If

                ' Program levels above 2100 get the "28.90000104     " message, sent twice.
                If VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(smIbmEftProgramLevel) > 2100 Then
                    p_IbmEftSend("28.90000104     ", False)
                    p_IbmEftSend("28.90000104     ", False)
                End If
            End If

        Catch ex As Exception
            frmError.Warning("retCatapult20.PinPadReset", Err.Number, "Oops!")

        End Try

    End Sub
    Public Sub PinPadSessionKey(ByVal sSessionKey As String)
        Dim lLen As Integer
        If bmPinPadApp = False Then Exit Sub
        ' The key is padded with spaces or cut to exactly 16 characters; for example "ABC" becomes
        ' "ABC" followed by 13 spaces. The parameter is ByVal, so the caller's string is
        ' unchanged.
        lLen = Len(sSessionKey)
        If lLen < 16 Then
            sSessionKey = sSessionKey + Space(16 - lLen)
        ElseIf lLen > 16 Then
            sSessionKey = Strings.Left(sSessionKey, 16)
        End If
        ' OPOS pads take no session key, so nothing is sent for them.
        If tmPinPad.lIntType = 4 Then Exit Sub
        p_IbmEftSend("03." & sSessionKey, False)

    End Sub

End Class
