' Sends EMV settings and prompts to a chip card PIN pad through the ibmeft message channel
' (p_IbmEftSend, p_IbmEftSendParm), reacts to its status and date reports, turns on barcode ports,
' and encrypts sensitive payloads in log lines. The methods share control state: tmPinPad
' capabilities, the bmEmv* flags, the omEmvStr EMV data object and lmIbmEftFileSystemLevel, which
' picks message formats. Status handling clears the card-removal polling flags, records the
' confirm message and arms tmrDoEvents. Date checking keeps bmEmvVerifyingDate set until a
' reported pinpad date is found within range and reset. Most methods report errors through
' frmError.Warning and return; p_EnableBarcode raises DoError to the host instead.
Option Strict Off
Option Explicit On

Imports lib_3libbase.clsBaseCOM
Imports lib_3libbase.clsBaseCONVERT
Imports lib_3libbase.clsBaseDATE
Imports lib_3libbase.clsBaseDATETIME
Imports lib_3libbase.clsBaseINI
Imports PdqcommLib                                          'TRIAD WEIGHT SCALE
Imports VB = Microsoft.VisualBasic
Imports VB6 = CodeArchitects.VB6Library
Imports VB6Ctl = CodeArchitects.VB6Library

Partial Public Class retCatapult20
  Inherits CodeArchitects.VB6Library.VB6UserControl

  'g7ob related object controls

  'm7ts constants for retail object

  'g6ts global control variables

  'g8rd related UDTs

  'm5iv local variables

  'm5iv fields supplied by ibmeft

  Private Sub p_EmvSendPinBypassSetting()
    Dim sOption As String = ""
    Dim oWkIni As lib_3libbase.clsBaseINI

    On Error GoTo DoError
    ' set up the emv pinpad bypass setting in the chip card pinpad.
    ' this only applies to PINpads with EmvSupport

    If Not tmPinPad.bEmvSupport Then

      Exit Sub

    End If

    ' Levels 7, 8 and 9 each send the same ten application records in parameter group 21, at
    ' indexes 1 to 9 and 11. Level 8 adds a trailing 0 field, and level 9 adds 0 plus the bypass
    ' flag again. Any other level sends nothing.
    Select Case lmIbmEftFileSystemLevel

      Case 7
        sOption = "0"
        oWkIni = lib_3libbase_clsBaseINI_DefInstance
        With oWkIni
          ' The INI flag defaults to False, so a missing key leaves the bypass field at "0". With
          ' the flag True at level 9, index 1 is sent as "A0000000031010   55 1 02 0 1 0 1".
          If .bINIsysReadBoolean(smINI_RETAIL_DEVICES, "EmvPinBypassOpt1670", False) Then
            sOption = "1"
          End If
        End With

        Call p_IbmEftSendParm(0, 21, 1, 0, "A0000000031010   55 " & sOption & " 02 0 1")
        Call p_IbmEftSendParm(0, 21, 2, 0, "A0000000041010   55 " & sOption & " 01 0 0")
        Call p_IbmEftSendParm(0, 21, 3, 0, "A0000002771010   55 " & sOption & " 03 0 1")
        Call p_IbmEftSendParm(0, 21, 4, 0, "A0000000032010   55 " & sOption & " 02 0 0")
        Call p_IbmEftSendParm(0, 21, 5, 0, "A00000002501     55 " & sOption & " 04 0 0")
        Call p_IbmEftSendParm(0, 21, 6, 0, "A0000001523010   55 " & sOption & " 05 0 0")
        Call p_IbmEftSendParm(0, 21, 7, 0, "A0000000980840   55 " & sOption & " 02 1 0")
        Call p_IbmEftSendParm(0, 21, 8, 0, "A0000000042203   55 " & sOption & " 04 1 0")
        Call p_IbmEftSendParm(0, 21, 9, 0, "A0000001524010   55 " & sOption & " 05 1 0")
        Call p_IbmEftSendParm(0, 21, 11, 0, "A0000000043060   55 " & sOption & " 01 0 0")

      Case 8
        sOption = "0"
        oWkIni = lib_3libbase_clsBaseINI_DefInstance
        With oWkIni
          If .bINIsysReadBoolean(smINI_RETAIL_DEVICES, "EmvPinBypassOpt1670", False) Then
            sOption = "1"
          End If
        End With

        Call p_IbmEftSendParm(0, 21, 1, 0, "A0000000031010   55 " & sOption & " 02 0 1 0")
        Call p_IbmEftSendParm(0, 21, 2, 0, "A0000000041010   55 " & sOption & " 01 0 0 0")
        Call p_IbmEftSendParm(0, 21, 3, 0, "A0000002771010   55 " & sOption & " 03 0 1 0")
        Call p_IbmEftSendParm(0, 21, 4, 0, "A0000000032010   55 " & sOption & " 02 0 0 0")
        Call p_IbmEftSendParm(0, 21, 5, 0, "A00000002501     55 " & sOption & " 04 0 0 0")
        Call p_IbmEftSendParm(0, 21, 6, 0, "A0000001523010   55 " & sOption & " 05 0 0 0")
        Call p_IbmEftSendParm(0, 21, 7, 0, "A0000000980840   55 " & sOption & " 02 1 0 0")
        Call p_IbmEftSendParm(0, 21, 8, 0, "A0000000042203   55 " & sOption & " 04 1 0 0")
        Call p_IbmEftSendParm(0, 21, 9, 0, "A0000001524010   55 " & sOption & " 05 1 0 0")
        Call p_IbmEftSendParm(0, 21, 11, 0, "A0000000043060   55 " & sOption & " 01 0 0 0")

      Case 9
        sOption = "0"
        oWkIni = lib_3libbase_clsBaseINI_DefInstance
        With oWkIni
          If .bINIsysReadBoolean(smINI_RETAIL_DEVICES, "EmvPinBypassOpt1670", False) Then
            sOption = "1"
          End If
        End With

        Call p_IbmEftSendParm(0, 21, 1, 0, "A0000000031010   55 " & sOption & " 02 0 1 0 " & sOption)
        Call p_IbmEftSendParm(0, 21, 2, 0, "A0000000041010   55 " & sOption & " 01 0 0 0 " & sOption)
        Call p_IbmEftSendParm(0, 21, 3, 0, "A0000002771010   55 " & sOption & " 03 0 1 0 " & sOption)
        Call p_IbmEftSendParm(0, 21, 4, 0, "A0000000032010   55 " & sOption & " 02 0 0 0 " & sOption)
        Call p_IbmEftSendParm(0, 21, 5, 0, "A00000002501     55 " & sOption & " 04 0 0 0 " & sOption)
        Call p_IbmEftSendParm(0, 21, 6, 0, "A0000001523010   55 " & sOption & " 05 0 0 0 " & sOption)
        Call p_IbmEftSendParm(0, 21, 7, 0, "A0000000980840   55 " & sOption & " 02 1 0 0 " & sOption)
        Call p_IbmEftSendParm(0, 21, 8, 0, "A0000000042203   55 " & sOption & " 04 1 0 0 " & sOption)
        Call p_IbmEftSendParm(0, 21, 9, 0, "A0000001524010   55 " & sOption & " 05 1 0 0 " & sOption)
        Call p_IbmEftSendParm(0, 21, 11, 0, "A0000000043060   55 " & sOption & " 01 0 0 0 " & sOption)

    End Select

    Exit Sub

DoError:
    ' Records already sent before an error are not undone; the handler only warns and returns.
    Call frmError.Warning("retCatapult20.p_EmvSendPinBypassSetting", VB.Err.Number, "Oops!")

    On Error GoTo 0

    Exit Sub

  End Sub

  Private Sub p_EmvSetPromptsForFallback()

    On Error GoTo DoError

    ' Each prompt message carries two TPROMPT entries separated by Chr(28). Fallback mode drops
    ' the insert option from both prompts.
    If bmEmvFallback Then

      Call p_IbmEftSend("70.TPROMPT311,Please swipe card" & VB6.Chr6(28) & "TPROMPT312,Please swipe or tap Card", False)

    Else

      Call p_IbmEftSend("70.TPROMPT311,Please swipe or insert card" & VB6.Chr6(28) & "TPROMPT312,Insert, Swipe or Tap Card", False)

    End If

    Exit Sub

DoError:
    Call frmError.Warning("retCatapult20.p_EmvSetPromptsForFallback", VB.Err.Number, "Oops!")

    On Error GoTo 0

    Exit Sub

  End Sub

  Private Sub p_EmvStatusMessageReceived(ByVal sMessage As String)

    On Error GoTo DoError


    ' While polling for card removal, only a status whose 15th character is "R" counts. Padding
    ' with spaces guarantees that position exists for short messages.
    If bmEmvPollForCardRemoval Then

      '=== since are we polling for card removal

      If Mid(sMessage & Space(20), 15, 1) = "R" Then

        ' Clearing both flags ends polling, so later status messages take the other branch.
        bmEmvPollForCardRemoval = False

        bmEmvCardInReader = False

        'if the R, then Card read complete.

        Call p_IbmEftSend("24.MSGTHICK.K3Z" & VB6.Chr6(28) & "TPROMPTLINE1,7", False)
        'deallocate keyboard
        bmIbmEFTEmvAuthRequestHostProcessing = False
        omEmvStr.SetEmvString("33.05.0000" & VB6.Chr6(28) & "D1003:01:aC", False)
        ' After the COMstringGSub call on the confirm message, that message becomes the current
        ' ibmeft EMV message.
        lib_3libbase_clsBaseCOM_DefInstance.COMstringGSub("D1003:01:aD", "D1003:01:aC", smIbmEftEmvAuthConfirmMsg)
        smIbmEftEmvMessage = smIbmEftEmvAuthConfirmMsg
        bmEmvWaitingForTotal = True
        ' manipulate screen with interval timer
        tmrDoEvents.Interval = 1
        ' A 1 ms timer makes the screen work run from the timer handler soon after this message
        ' handler returns, rather than inside it.
        tmrDoEvents.Enabled = True
      End If

    Else

      '== since we are not actively polling for cardremoval.
      'newmenu/sign if capable and signature considered card read

      If _
          Mid(sMessage & Space(50), 40, 1) = "1" And _
      Mid(sMessage & Space(50), 42, 1) = "C" Then

        ' When not polling, character 40 being "1" and character 42 being "C" hand control to
        ' p_ExtAidSteer. The 50-space padding keeps both positions defined.
        Call p_ExtAidSteer()

      End If

    End If

    On Error GoTo 0

    Exit Sub

DoError:
    Call frmError.Warning("retCatapult20.p_EmvStatusMessageReceived", VB.Err.Number, "Oops!")

    On Error GoTo 0

    Exit Sub

  End Sub

  Private Sub p_EmvVerifyPinpadDate(ByVal sUnitDate As String)

    ' These Static locals keep their values between calls, but each is reassigned before use on
    ' every path.
    Static iDaysInFuture As Int32
    Static lToday As Int32
    Static lPinpadDate As Int32

    On Error GoTo DoError

    If Not tmPinPad.bEmvSupport Then

      Exit Sub

    End If

    If Not bmEmvVerifyingDate Then

      Exit Sub

    End If

    ' The unit date is split into its first two, middle two and last two characters, joined with
    ' slashes, and parsed. A string shorter than six characters gives overlapping pieces.
    lPinpadDate = lib_3libbase_clsBaseDATE_DefInstance.qDATEparseUnknown(VB.Left(sUnitDate, 2) & "/" & Mid(sUnitDate, 3, 2) & "/" & VB.Right(sUnitDate, 2))

    lToday = lib_3libbase_clsBaseDATE_DefInstance.qDATEnow

    ' Positive means the pinpad date is ahead of today, negative means behind, as the branch
    ' comments below read it.
    iDaysInFuture = lib_3libbase_clsBaseDATE_DefInstance.lDATEdiffDays(lToday, lPinpadDate)


    '=== date is more than 360 days in the future
    If iDaysInFuture > 360 Then

      ' The pinpad date is moved only 360 days per call and bmEmvVerifyingDate stays set, so the
      ' next reported date is checked again. A pinpad 800 days ahead is set to 440 ahead, then
      ' later to 80 ahead. That falls into the final branch, which sets today's date and time.
      Call p_IbmEftSend("28.00000202" & lib_3libbase_clsBaseDATE_DefInstance.sDATEformatSpecific(lib_3libbase_clsBaseDATE_DefInstance.qDATEaddDays(lPinpadDate, -360), "MMDDYY"), False)

      Call p_IbmEftSend("29.00000202", False)
      '=== date is more than 360 days in the past
    ElseIf iDaysInFuture < -360 Then

      Call p_IbmEftSend("28.00000202" & lib_3libbase_clsBaseDATE_DefInstance.sDATEformatSpecific(lib_3libbase_clsBaseDATE_DefInstance.qDATEaddDays(lPinpadDate, 360), "MMDDYY"), False)

      Call p_IbmEftSend("29.00000202", False)

      '=== if the date is correct, nothing to do; otherwise set the date and time on the pinpad
    ElseIf iDaysInFuture = 0 Then
    Else

      ' Within 360 days but not equal, date and time are set to now and verification ends. An
      ' exact match sends nothing and leaves the flag set.
      Call p_IbmEftSend("28.00000202" & lib_3libbase_clsBaseDATE_DefInstance.sDATEformatSpecific(lToday, "MMDDYY"), False)

      Call p_IbmEftSend("28.00000201" & lib_3libbase_clsBaseDATETIME_DefInstance.sDATETIMEformatSpecific(lib_3libbase_clsBaseDATETIME_DefInstance.tDATETIMEnow, "HHMMSS"), False)

      bmEmvVerifyingDate = False

    End If

    On Error GoTo 0

    Exit Sub

DoError:
    Call frmError.Warning("retCatapult20.p_EmvVerifyPinpadDate", VB.Err.Number, "Oops!")

    On Error GoTo 0

    Exit Sub

  End Sub

  Private Sub p_EmvSendPaymentType(ByVal sEmvMessage As String)

    Dim lPort As Int32

    Dim sAID As String = ""
    Dim sPaymentType As String
    Dim sBrand As String = ""

    sPaymentType = ""

    On Error GoTo DoError

    If Not tmPinPad.bEmvSupport Then

      Exit Sub

    End If

    ' "B" is the default. Only an AID matching a listed prefix, on a pinpad with bit 2 of
    ' lTransTypes set, changes it to "A".
    sPaymentType = "B"

    If (tmPinPad.lTransTypes And 2) = 2 Then

      If Not omEmvStr Is Nothing Then

        '=== ONLY (for now) for an IBM eft system, read the AID and get set the brand
        sAID = omEmvStr.sGetEmvValue("T4F")
        ' Tag T84 is used only when tag T4F is empty.
        If VB6.Len6(sAID) = 0 Then
          sAID = omEmvStr.sGetEmvValue("T84")
        End If

        sBrand = "A0000000042203"

        ' Padding the AID to the brand length turns this into a prefix test that never fails on
        ' short values. An empty AID compares as spaces and keeps "B".
        If VB.Left(sAID & VB.Space(VB6.Len6(sBrand)), VB6.Len6(sBrand)) = sBrand Then

          sPaymentType = "A"

        End If

        sBrand = "A0000000043060"

        If VB.Left(sAID & VB.Space(VB6.Len6(sBrand)), VB6.Len6(sBrand)) = sBrand Then

          sPaymentType = "A"

        End If

        sBrand = "A0000000980840"

        If VB.Left(sAID & VB.Space(VB6.Len6(sBrand)), VB6.Len6(sBrand)) = sBrand Then

          sPaymentType = "A"

        End If

        sBrand = "A0000001524010"

        If VB.Left(sAID & VB.Space(VB6.Len6(sBrand)), VB6.Len6(sBrand)) = sBrand Then

          sPaymentType = "A"

        End If

        sBrand = "A0000000033010"

        If VB.Left(sAID & VB.Space(VB6.Len6(sBrand)), VB6.Len6(sBrand)) = sBrand Then

          sPaymentType = "A"

        End If

      End If

    End If

    If Not omEmvStr Is Nothing Then

      omEmvStr.SetVariableValue("paytype", sPaymentType)

    End If

    ' set to send overriding prompts for QC transactions
    If tmPinPad.bEmvQuickChip Then

      ' The host fills lPort through the event. Only port 4 marks a quick chip transaction.
      ' Without bEmvQuickChip, the earlier value of bmEmvQuickChipTransaction is kept.
      RaiseEvent DoGetCurrentBLox(lPort)

      bmEmvQuickChipTransaction = (lPort = 4)

    End If

    If bmEmvQuickChipTransaction Then

      Call p_IbmEftSend("33.01.0000" & VB6.Chr6(28) & VB6.Chr6(28) & "U" & VB6.Chr6(28) & VB6.Chr6(28), False)

    End If

    ' Cashback limits apply only to type "A" and only when a minimum balance above zero is
    ' configured. A due amount at or above the minimum sends the limit padded to five digits, so
    ' 4000 gives "04000". Otherwise the limit is sent as "0".
    If lmIbmEftFileSystemLevel >= 7 Then

      '=== send cashback limit parm.  Confirmed
      If lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(smMinimumBalanceForCashBack) > 0 And _
         sPaymentType = "A" Then

        If lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(smIbmEftAmountDue) >= lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(smMinimumBalanceForCashBack) Then

          Call p_IbmEftSend("28.10000304" & VB6.Format6(lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(smIbmEftCashBackLimit), "00000"), False)

        Else

          Call p_IbmEftSend("28.100003040", False)

        End If

      End If


      '=== send payment type and amount due
      'payment type confirm needed
      Call p_IbmEftSend("04.0" & sPaymentType & VB6.Format6(smIbmEftAmountDue, "000"), False)

      ' The amount due above is formatted to at least three digits, so "5" is sent as "005". Quick
      ' chip transactions also get an amount due message; the fixed "13.1500" is used when ibmeft
      ' supplied none.
      If bmEmvQuickChipTransaction Then

        '=== send amount due message, if any came from IBMEFT
        If VB6.Len6(smIbmEftAmountDueMessage) > 0 Then

          Call p_IbmEftSend(smIbmEftAmountDueMessage, False)

        Else

          Call p_IbmEftSend("13.1500", False)

        End If

      End If

    Else

      ' Below level 7, only the payment type is sent, with no amount or cashback limit.
      Call p_IbmEftSend("04.0" & sPaymentType, False)

    End If

    On Error GoTo 0

    Exit Sub

DoError:
    Call frmError.Warning("retCatapult20.p_EmvSendPaymentType", VB.Err.Number, "Oops!")

    On Error GoTo 0

    Exit Sub

  End Sub

  Private Sub p_EnableBarcode()

    Dim x As Int32

    On Error GoTo DoError

    ' The loop starts at index 1, so element 0 of tmBarcode is never enabled.
    For x = 1 To VB6.UBound6(tmBarcode)

      Select Case tmBarcode(x).lIntType
          'rs232
        Case 1
          ' Serial scanners raise DTR on their own port, while type 3 raises it on the shared PAC
          ' data port. Types 4 and 6 need no action here.
          Comm(tmBarcode(x).lPort).DTREnable = True
          'pac/valuepoint
        Case 3
          Comm(tmPAC.lDataPort).DTREnable = True
        Case 4
        Case 6
      End Select

    Next x

    On Error GoTo 0

    Exit Sub

DoError:
    ' Errors go to the host through the DoError event rather than to frmError.
    RaiseEvent DoError(smCTL_NAME, VB.Err.Number, "p_EnableBarcode: " & VB.Err.Description)

    Exit Sub

  End Sub

  Private Sub p_EncryptLogEntry(ByRef sEntry As String)

    Dim iStart As Int32
    Dim iEnd As Int32
    Dim sBefore As String
    Dim sString2Encrypt As String
    Dim sEncrypted As String
    Dim sAfter As String
    Dim sKey As String

    sBefore = ""

    sAfter = ""

    sString2Encrypt = ""

    sEncrypted = ""

    On Error GoTo DoError

    ' Only the first matching marker is handled, and "50." is checked first. Entries with neither
    ' marker are returned unchanged.
    If VB.InStr(sEntry, "Got good message: [0x2]50.", Microsoft.VisualBasic.CompareMethod.Binary) > 0 Then

      iStart = VB.InStr(sEntry, "Got good message: [0x2]50.", Microsoft.VisualBasic.CompareMethod.Binary) + VB6.Len6("Got good message: [0x2]50.")

    ElseIf VB.InStr(sEntry, "Got good message: [0x2]29.20000406", Microsoft.VisualBasic.CompareMethod.Binary) > 0 Then

      iStart = VB.InStr(sEntry, "Got good message: [0x2]29.20000406", Microsoft.VisualBasic.CompareMethod.Binary) + VB6.Len6("Got good message: [0x2]29.20000406")

    Else

      Exit Sub

    End If

    If iStart < 1 Then

      Exit Sub

    End If

    ' The payload runs from just after the marker up to the next "[0x3]", or to the end of the
    ' entry when none follows.
    iEnd = VB.InStr(iStart, sEntry, "[0x3]", Microsoft.VisualBasic.CompareMethod.Binary)

    If iEnd < 1 Then

      iEnd = VB6.Len6(sEntry) + 1

    End If

    ' For "Got good message: [0x2]50.ABC[0x3]", the payload is "ABC", and the entry becomes "Got
    ' good message: [0x2]50.'<ciphertext>'[0x3]".
    sString2Encrypt = VB.Mid(sEntry, iStart, iEnd - iStart)

    '=== Encrypt
    sKey = "<LOG_ENCRYPTION_KEY>"

    ' The library Blowfish routine encrypts the payload with the fixed key.
    sEncrypted = sCOMblowfishEncrypt(sString2Encrypt, sKey)

    sBefore = VB.Left(sEntry, iStart - 1)

    If iEnd <= VB6.Len6(sEntry) Then

      sAfter = VB.Mid(sEntry, iEnd)

    Else

      sAfter = ""

    End If

    ' Quotes mark where the ciphertext sits. sAfter keeps the "[0x3]" marker and everything after
    ' it.
    sEntry = sBefore & "'" & sEncrypted & "'" & sAfter

    On Error GoTo 0

    Exit Sub

DoError:
    Call frmError.Warning("retCatapult20.p_EncryptLogEntry", VB.Err.Number, "Oops!")

    On Error GoTo 0

    Exit Sub

  End Sub

End Class
