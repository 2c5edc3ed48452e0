' Sends a pin pad's start-up configuration through p_IbmEftSendParm and p_IbmEftSend, at most once
' for each state of the control's flags. The order is: EMV settings for file system levels above
' 5, then the contactless value, then the debit steering or swipe-first and signature settings,
' then the group 11 records chosen by lmIbmEftFileSystemLevel. The choices come from tmPinPad,
' lmIbmEftFileSystemLevel, smIbmEftProgramLevel and the DebitPad INI section. The flags
' bmIbmEftInitStringsSent, tmPinPad.bDebitSteeringSent and tmPinPad.bSwipeFirstSent record what
' has already gone out, so callers can call it repeatedly without resending.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports lib_3libbase.clsBaseCOM
Imports CodeArchitects.VB6Library
Imports Thermal.Utility
Imports OPOSPOSPRINTERLib
Imports DebitPadModule
Imports System.Drawing.Printing

Imports ocxw_ivicmform.sc_PrinterAlignment
Imports ocxw_ivicmform.sc_MicrJustification
Imports ocxw_ivicmform.sc_MicrFontSelect
Imports System.IO
Imports System.Runtime.InteropServices

Partial Public Class retCatapult20
    Inherits VB6UserControl


#Region "Private Data"



#End Region

#Region "NOTTUSED"

    ''' <summary>
    ''' Takes no arguments and returns nothing. It reads tmPinPad, the file system and program
    ''' levels and INI values, and it writes the sent flags and tmPinPad.sVerifyAmountParm.
    ''' </summary>
    Private Sub p_IbmEftSendInitStrings()
        Dim smContactlessVal As String = ""
        Dim smEmvVal As String = ""
        Try

            ' Later calls return at once after the first call has set the flag below.
            If bmIbmEftInitStringsSent Then Exit Sub

            ' The flag is set before anything is sent and before the pin pad type check. A call
            ' that exits early for type 4, or fails partway through, still counts as sent, and no
            ' later call retries it.
            bmIbmEftInitStringsSent = True


            'OPEN FILES WITH PIN PAD ONLY, IF NO PIN PAD JUST LEAVE
            '********************************************************
            If tmPinPad.lIntType = 4 Then Exit Sub

            '10/05/05
            'ADDED TO SEND EMV SETTING IF SDA SEND SO EMV DOESN'T EXPIRE
            With tmPinPad
                ' Only levels 6 and up get the EMV, manual entry and success message parameters.
                ' Levels 5 and below skip this whole block but still get the contactless and
                ' steering settings below.
                If lmIbmEftFileSystemLevel > 5 Then 'added 04/09/09 1000 didn't support EMV
                    ' With EMV on, the group 19 parameter 1 is set to "1", the date check flag is
                    ' raised, and the raw string, PIN bypass and common debit settings are sent in
                    ' that order.
                    If .bEmvSupport Then
                        Call p_IbmEftSendParm(0, 19, 1, 0, "1") 'SDA ON
                        bmEmvVerifyingDate = True

                        Call p_IbmEftSend("29.00000202", False) '1/11/09 - This should be sent first

                        ' Both helpers run between the raw string send and the external AID
                        ' parameter. Keep this order if more settings are added here.
                        p_EmvSendPinBypassSetting()

                        '3/30/12
                        p_EmvSendCommonDebitPreference()

                        If tmPinPad.bEmvExternalAid Then
                            Call p_IbmEftSendParm(0, 19, 20, 0, "1") 'EXTERNAL AID
                        Else
                            Call p_IbmEftSendParm(0, 19, 20, 0, "0") 'EXTERNAL AID
                        End If

                        ' Parameter 7 of group 7 uses the lmOPOS_PINPAD_FORM_APPROVED index. "1"
                        ' is sent only when quick chip is on.
                        If tmPinPad.bEmvQuickChip Then 'opos 21 and quick chip 21 (OPOS_PINPAD_FORM_APPROVED = 15)
                            Call p_IbmEftSendParm(0, 7, lmOPOS_PINPAD_FORM_APPROVED, 0, "1") 'success message flag
                        Else
                            Call p_IbmEftSendParm(0, 7, lmOPOS_PINPAD_FORM_APPROVED, 0, "0")
                        End If

                    Else
                        ' Without EMV support, only the off value is sent here. The external AID
                        ' and success flag parameters are left as they are on the device.
                        Call p_IbmEftSendParm(0, 19, 1, 0, "0") 'SDA OFF
                    End If

                    ' Manual entry picks parameter 29 value "2" with EMV and "0" without, and
                    ' turns parameter 49 on. With manual entry off, both are "0" whatever the EMV
                    ' setting.
                    If .bManualEntry Then
                        If .bEmvSupport Then
                            Call p_IbmEftSendParm(0, 7, 29, 0, "2") 'Cash key or Manual entry
                        Else
                            Call p_IbmEftSendParm(0, 7, 29, 0, "0") 'Cash key
                        End If
                        Call p_IbmEftSendParm(0, 7, 49, 0, "1") 'send the account number
                    Else
                        Call p_IbmEftSendParm(0, 7, 29, 0, "0") 'Cash key
                        Call p_IbmEftSendParm(0, 7, 49, 0, "0") 'send the account number
                    End If
                End If

                '5/22/06 - adding NFC setting
                If bCOMcbool(sRETINIgetVariable("DebitPad", "b.cap.contactless", True)) Then
                    ' The value defaults to "0" when the pad has contactless turned off. The
                    ' parameter is still sent, so the device is explicitly set off rather than
                    ' left unchanged.
                    smContactlessVal = "0"
                    If (tmPinPad.bContactlessEnabled) Then
                        'first check ini file
                        smEmvVal = sRETINIgetVariable("DebitPad", "s.emv.contactless.value", True)
                        ' An empty INI value falls back to the system preference. If both are
                        ' empty, the length test below picks "1".
                        If (smEmvVal = "") Then
                            smEmvVal = sINIsysGetPreference("EmvContactlessValue", "")
                        End If
                        ' A custom value is used only when it is non-empty and the pad supports
                        ' EMV. For example, with contactless enabled, an INI value of "3" and
                        ' bEmvSupport False, the value sent is "1".
                        If (Len(smEmvVal) > 0) And (tmPinPad.bEmvSupport = True) Then
                            smContactlessVal = smEmvVal
                        Else
                            smContactlessVal = "1"
                        End If
                    End If
                    Call p_IbmEftSendParm(0, 8, 1, 0, smContactlessVal)
                End If
            End With 'PINPAD

            ' Debit steering and swipe-first settings go out once. The flag is set after either
            ' branch, so a later call skips this whole section.
            If Not tmPinPad.bDebitSteeringSent Then

                ' Steering or BIN lookup applies only when the pad is online. In offline mode, the
                ' swipe-first branch is used even if steering is configured.
                If (tmPinPad.bDebitSteering Or tmPinPad.bBinLookup) And Not tmPinPad.bOfflineMode Then
                    ' Level 1 devices take a single group 1 parameter. Every other level takes
                    ' group 7 parameters 5 and 3 instead, with 3 carrying lLangsSupported
                    ' converted to a string.
                    If lmIbmEftFileSystemLevel = 1 Then
                        Call p_IbmEftSendParm(1, 57, 1, 0, "0")
                    Else
                        Call p_IbmEftSendParm(0, 7, 5, 0, "0")
                        Call p_IbmEftSendParm(0, 7, 3, 0, sCOMcstrFromLng(tmPinPad.lLangsSupported))
                    End If
                    With tmPinPad
                        ' With a signature at level 2 or higher, group 5 parameters 2 and 5 are
                        ' sent. Below level 2, the signature values are sent only for program
                        ' levels 1000, 1002 and 333, and other program levels send nothing here.
                        If .bSignature Then
                            If lmIbmEftFileSystemLevel >= 2 Then 'signature followup is MultiSig on 2185.
                                Call p_IbmEftSendParm(0, 5, 2, 0, "1")
                                Call p_IbmEftSendParm(0, 5, 5, 0, "50")
                            Else
                                ' smIbmEftProgramLevel is a string, so it is converted to a number
                                ' before each comparison.
                                If lCOMclng(smIbmEftProgramLevel) = 1000 Or lCOMclng(smIbmEftProgramLevel) = 1002 Or lCOMclng(smIbmEftProgramLevel) = 333 Then
                                    Call p_IbmEftSendParm(1, 114, 1, 0, "1")
                                    Call p_IbmEftSendParm(1, 114, 2, 0, "50")
                                End If
                            End If
                        Else
                            ' Without a signature, program levels 1000 and 1002 use group 1
                            ' parameter 66. Otherwise, level 1 uses group 1 parameter 114, with a
                            ' second value of "300" under BIN lookup and "50" if not.
                            If lCOMclng(smIbmEftProgramLevel) = 1000 Or lCOMclng(smIbmEftProgramLevel) = 1002 Then
                                Call p_IbmEftSendParm(1, 66, 1, 0, "1")
                            Else
                                If lmIbmEftFileSystemLevel = 1 Then
                                    Call p_IbmEftSendParm(1, 114, 1, 0, "1")
                                    If .bBinLookup Then
                                        Call p_IbmEftSendParm(1, 114, 2, 0, "300")
                                    Else
                                        Call p_IbmEftSendParm(1, 114, 2, 0, "50")
                                    End If
                                Else
                                    Call p_IbmEftSendParm(0, 5, 2, 0, "1")
                                End If
                            End If
                        End If
                    End With
                Else
                    ' Swipe-first or EMV pads get value "0" on the swipe parameter, plus parameter
                    ' 4, at levels other than 1. Pads with neither get "1" on both group 7
                    ' parameters, and parameter 3 is then a fixed "1", not the language count.
                    If tmPinPad.bSwipeFirst Or tmPinPad.bEmvSupport Then
                        If lmIbmEftFileSystemLevel = 1 Then
                            Call p_IbmEftSendParm(1, 57, 1, 0, "0")
                        Else
                            Call p_IbmEftSendParm(0, 7, 5, 0, "0")
                            Call p_IbmEftSendParm(0, 7, 3, 0, sCOMcstrFromLng(tmPinPad.lLangsSupported))
                            Call p_IbmEftSendParm(0, 7, 4, 0, "1")
                        End If
                    Else
                        If lmIbmEftFileSystemLevel = 1 Then
                            Call p_IbmEftSendParm(1, 57, 1, 0, "1")
                        Else
                            Call p_IbmEftSendParm(0, 7, 5, 0, "1")
                            Call p_IbmEftSendParm(0, 7, 3, 0, "1")
                        End If
                    End If
                    ' Only this branch marks swipe-first as sent. The steering branch above leaves
                    ' bSwipeFirstSent unchanged.
                    tmPinPad.bSwipeFirstSent = True
                    With tmPinPad
                        If .bSignature Then
                            If lmIbmEftFileSystemLevel = 1 Then
                                Call p_IbmEftSendParm(1, 114, 1, 0, "0")
                            Else
                                ' At levels other than 1, the signature value is "1" when the pad
                                ' is contactless or EMV, and "0" otherwise.
                                If (tmPinPad.bContactlessEnabled) Or (tmPinPad.bEmvSupport) Then
                                    Call p_IbmEftSendParm(0, 5, 2, 0, "1") 'Different than Touchscreen EMV does not send a pinpad signature
                                Else
                                    Call p_IbmEftSendParm(0, 5, 2, 0, "0") 'Different than Touchscreen EMV does not send a pinpad signature
                                End If
                            End If
                        Else
                            If lCOMclng(smIbmEftProgramLevel) = 1000 Or lCOMclng(smIbmEftProgramLevel) = 1002 Then
                                Call p_IbmEftSendParm(1, 66, 1, 0, "0")
                            Else
                                Call p_IbmEftSendParm(1, 114, 1, 0, "0")
                            End If
                        End If
                    End With
                End If
                    ' Set after both branches, so steering changes made later in tmPinPad are not
                    ' pushed by this method.
                    tmPinPad.bDebitSteeringSent = True
            End If

            ' The verify amount value is spliced as one character into every group 11 record
            ' below. Any other length is replaced, so "" and "10" both become "1".
            If Len(tmPinPad.sVerifyAmountParm) <> 1 Then tmPinPad.sVerifyAmountParm = "1"
            ' Quick chip overrides the stored value, so "0" is sent whatever sVerifyAmountParm
            ' held.
            If tmPinPad.bEmvQuickChip Then
                tmPinPad.sVerifyAmountParm = "0" '.. 'Pg 75 Sec 13 of the 2185 Programmers Guide states that if the signature 'OmniSure on 1500 would also ask for the amount to be verified
            End If


            ' Levels 0 to 2, and any level above 9, send no group 11 records. Levels 3 through 9
            ' each send seven records, indexes 2 to 8.
            Select Case lmIbmEftFileSystemLevel
                Case 0
                    'EMV is Setup in OPOS.SET
                Case 1
                    'EMV is Setup in OPOS.SET
                Case 2
                    'EMV is Setup in OPOS.SET
                    'Send DC Function Key 08 - EMV Terminal Configuration
                Case 3
                    ' Level 3 records have a single space after the fourth field. Levels 4 and up
                    ' use two spaces, so the records are not interchangeable between levels.
                    Call p_IbmEftSendParm(0, 11, 2, 0, "1 0 4 0   0     0 1 1 " & tmPinPad.sVerifyAmountParm & " 0      0 131 0 1 0 D")
                    Call p_IbmEftSendParm(0, 11, 3, 0, "1 0 4 0  13 10000 1 1 " & tmPinPad.sVerifyAmountParm & " 0      0 132 0 1 0 D")
                    Call p_IbmEftSendParm(0, 11, 4, 0, "1 0 4 0  13     0 1 2 " & tmPinPad.sVerifyAmountParm & " 0      0 133 0 1 0 D")
                    Call p_IbmEftSendParm(0, 11, 5, 0, "1 0 4 0   0     0 1 1 " & tmPinPad.sVerifyAmountParm & " 0      0 134 0 1 0 D")
                    Call p_IbmEftSendParm(0, 11, 6, 0, "1 0 3 0  41     0 1 1 " & tmPinPad.sVerifyAmountParm & " 0      0 138 0 1 0 D")
                    Call p_IbmEftSendParm(0, 11, 7, 0, "1 0 4 0   0     0 1 1 " & tmPinPad.sVerifyAmountParm & " 0      0 136 0 1 0 D")
                    Call p_IbmEftSendParm(0, 11, 8, 0, "1 0 4 0   0     0 1 3 " & tmPinPad.sVerifyAmountParm & " 0      0 137 0 1 0 D")
                ' Level 4 uses the same layout as level 3 except for that spacing and the changed
                ' fields in records 3, 4 and 6.
                Case 4
                    Call p_IbmEftSendParm(0, 11, 2, 0, "1 0 4  0   0     0 1 1 " & tmPinPad.sVerifyAmountParm & " 0      0 131 0 1 0 D")
                    Call p_IbmEftSendParm(0, 11, 3, 0, "1 0 4  0  14 10000 1 1 " & tmPinPad.sVerifyAmountParm & " 0      0 132 0 1 0 D")
                    Call p_IbmEftSendParm(0, 11, 4, 0, "1 0 4  0  14     0 1 2 " & tmPinPad.sVerifyAmountParm & " 0      0 133 0 1 0 D")
                    Call p_IbmEftSendParm(0, 11, 5, 0, "1 0 4  0   0     0 1 1 " & tmPinPad.sVerifyAmountParm & " 0      0 134 0 1 0 D")
                    Call p_IbmEftSendParm(0, 11, 6, 0, "1 1 4  0   0     0 1 1 " & tmPinPad.sVerifyAmountParm & " 0      0 135 0 1 0 D")
                    Call p_IbmEftSendParm(0, 11, 7, 0, "1 0 4  0   0     0 1 1 " & tmPinPad.sVerifyAmountParm & " 0      0 136 0 1 0 D")
                    Call p_IbmEftSendParm(0, 11, 8, 0, "1 0 4  0   0     0 1 3 " & tmPinPad.sVerifyAmountParm & " 0      0 137 0 1 0 D")
                Case 5
                    ' Level 5 appends the same three trailing fields to all seven level 4 records.
                    Call p_IbmEftSendParm(0, 11, 2, 0, "1 0 4  0   0     0 1 1 " & tmPinPad.sVerifyAmountParm & " 0      0 131 0 1 0 D 1 1 406")
                    Call p_IbmEftSendParm(0, 11, 3, 0, "1 0 4  0  14 10000 1 1 " & tmPinPad.sVerifyAmountParm & " 0      0 132 0 1 0 D 1 1 406")
                    Call p_IbmEftSendParm(0, 11, 4, 0, "1 0 4  0  14     0 1 2 " & tmPinPad.sVerifyAmountParm & " 0      0 133 0 1 0 D 1 1 406")
                    Call p_IbmEftSendParm(0, 11, 5, 0, "1 0 4  0   0     0 1 1 " & tmPinPad.sVerifyAmountParm & " 0      0 134 0 1 0 D 1 1 406")
                    Call p_IbmEftSendParm(0, 11, 6, 0, "1 1 4  0   0     0 1 1 " & tmPinPad.sVerifyAmountParm & " 0      0 135 0 1 0 D 1 1 406")
                    Call p_IbmEftSendParm(0, 11, 7, 0, "1 0 4  0   0     0 1 1 " & tmPinPad.sVerifyAmountParm & " 0      0 136 0 1 0 D 1 1 406")
                    Call p_IbmEftSendParm(0, 11, 8, 0, "1 0 4  0   0     0 1 3 " & tmPinPad.sVerifyAmountParm & " 0      0 137 0 1 0 D 1 1 406")
                Case 6
                    ' Level 6 varies the first two trailing fields from record to record, and
                    ' records 7 and 8 change their index fields.
                    Call p_IbmEftSendParm(0, 11, 2, 0, "1 0 4  0   0     0 1 1 " & tmPinPad.sVerifyAmountParm & " 0      0 131 0 1 0 D 1 1 C86")
                    Call p_IbmEftSendParm(0, 11, 3, 0, "1 0 4  0  14 10000 1 1 " & tmPinPad.sVerifyAmountParm & " 0      0 132 0 1 0 D 0 0 C86")
                    Call p_IbmEftSendParm(0, 11, 4, 0, "1 0 4  0  14     0 1 2 " & tmPinPad.sVerifyAmountParm & " 0      0 133 0 1 0 D 0 0 C86")
                    Call p_IbmEftSendParm(0, 11, 5, 0, "1 0 4  0   0     0 1 1 " & tmPinPad.sVerifyAmountParm & " 0      0 134 0 1 0 D 0 0 C86")
                    Call p_IbmEftSendParm(0, 11, 6, 0, "1 1 4  0   0     0 1 1 " & tmPinPad.sVerifyAmountParm & " 0      0 135 0 1 0 D 1 1 C86")
                    Call p_IbmEftSendParm(0, 11, 7, 0, "1 0 4  0   0     0 1 1 " & tmPinPad.sVerifyAmountParm & " 0      0 138 0 1 0 D 1 1 C86")
                    Call p_IbmEftSendParm(0, 11, 8, 0, "1 0 4  0   0     0 1 3 " & tmPinPad.sVerifyAmountParm & " 0      0 139 0 1 0 D 1 1 C86")
                Case 7 'Starting with 2x0_Gen2Slvr_ClsdEMV_Eng01_7v01_20171026_update_125.fwc (.fwc) 10/27/17
                    ' Level 7 adds a final field to each record and varies the last code from
                    ' record to record.
                    Call p_IbmEftSendParm(0, 11, 2, 0, "1 0 4  0   0     0 1 1 " & tmPinPad.sVerifyAmountParm & " 0      0 131 0 1 0 D 1 1 C8E 0")
                    Call p_IbmEftSendParm(0, 11, 3, 0, "1 0 4  0  14 10000 1 1 " & tmPinPad.sVerifyAmountParm & " 0      0 132 0 1 0 D 0 0 C06 0")
                    Call p_IbmEftSendParm(0, 11, 4, 0, "1 0 4  0  14     0 1 2 " & tmPinPad.sVerifyAmountParm & " 0      0 133 0 1 0 D 0 0 C06 0") 'OL 2x0 4c02 XC The Tip Amount is only necessary for (transaction type=20) which is not a transaction type used by the BASE firmware
                    Call p_IbmEftSendParm(0, 11, 5, 0, "1 0 4  0   0     0 1 1 " & tmPinPad.sVerifyAmountParm & " 0      0 134 0 1 0 D 0 0 C06 0")
                    Call p_IbmEftSendParm(0, 11, 6, 0, "1 1 4  0   0     0 1 1 " & tmPinPad.sVerifyAmountParm & " 0      0 135 0 1 0 D 1 1 C06 0")
                    Call p_IbmEftSendParm(0, 11, 7, 0, "1 0 4  0   0     0 1 1 " & tmPinPad.sVerifyAmountParm & " 0      0 138 0 1 0 D 1 1 C02 0")
                    Call p_IbmEftSendParm(0, 11, 8, 0, "1 0 4  0   0     0 1 3 " & tmPinPad.sVerifyAmountParm & " 0      0 139 0 1 0 D 1 1 C06 0")
                ' Levels 8 and 9 send exactly the same records as level 7. An edit to one of these
                ' cases should be mirrored in the other.
                Case 8, 9
                    Call p_IbmEftSendParm(0, 11, 2, 0, "1 0 4  0   0     0 1 1 " & tmPinPad.sVerifyAmountParm & " 0      0 131 0 1 0 D 1 1 C8E 0")
                    Call p_IbmEftSendParm(0, 11, 3, 0, "1 0 4  0  14 10000 1 1 " & tmPinPad.sVerifyAmountParm & " 0      0 132 0 1 0 D 0 0 C06 0")
                    Call p_IbmEftSendParm(0, 11, 4, 0, "1 0 4  0  14     0 1 2 " & tmPinPad.sVerifyAmountParm & " 0      0 133 0 1 0 D 0 0 C06 0") 'OL 2x0 4c02 XC The Tip Amount is only necessary for (transaction type=20) which is not a transaction type used by the BASE firmware
                    Call p_IbmEftSendParm(0, 11, 5, 0, "1 0 4  0   0     0 1 1 " & tmPinPad.sVerifyAmountParm & " 0      0 134 0 1 0 D 0 0 C06 0")
                    Call p_IbmEftSendParm(0, 11, 6, 0, "1 1 4  0   0     0 1 1 " & tmPinPad.sVerifyAmountParm & " 0      0 135 0 1 0 D 1 1 C06 0")
                    Call p_IbmEftSendParm(0, 11, 7, 0, "1 0 4  0   0     0 1 1 " & tmPinPad.sVerifyAmountParm & " 0      0 138 0 1 0 D 1 1 C02 0")
                    Call p_IbmEftSendParm(0, 11, 8, 0, "1 0 4  0   0     0 1 3 " & tmPinPad.sVerifyAmountParm & " 0      0 139 0 1 0 D 1 1 C06 0")
            End Select

        Catch ex As Exception
                ' Any exception is reported as a warning and the method returns normally. The sent
                ' flags already set stay set, so the remaining settings are not sent by later
                ' calls.
                frmError.Warning("retCatapult20.p_IbmEftSendInitStrings", Err.Number, "Oops!")

        End Try
    End Sub

#End Region


End Class
