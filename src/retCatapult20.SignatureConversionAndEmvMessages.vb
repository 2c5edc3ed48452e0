Imports CodeArchitects.VB6Library.VB6Methods
Imports CodeArchitects.VB6Library.VB6VariantMethods
Imports CodeArchitects.VB6Library.VB6ArrayMethods

Partial Public Class retCatapult20
  Inherits CodeArchitects.VB6Library.VB6UserControl

  Private Sub p_CustDispShowWindow()
'********************************************************************************
' Description:  Shows the consumer display window - caters for full screen and
'               normal displays
'********************************************************************************

  Try
    'Full screen displays the CDP on a second monitor
    If tmCustDisp.bFullScreen = True Then
      ' In full-screen mode nothing is shown unless the monitor is licensed. The licence flag, the
      ' four profiles, the timers and the messages are all set before MeShow.
      If bmMonitorLicensed = True Then
        frmCDD.bLicensed = bmMonitorLicensed
        frmCDD.SetPosSignedOnStatus(True)
        frmCDD.SetCddProf(0, smCddProfs(0)) 'Scorpion v2
        frmCDD.SetCddProf(1, smCddProfs(1)) 'Scorpion v2
        frmCDD.SetCddProf(2, smCddProfs(2)) 'Scorpion v2
        frmCDD.SetCddProf(3, smCddProfs(3)) 'Scorpion v2
        frmCDD.SetCddTimers(smCddTimers)    'Scorpion v2
        frmCDD.SetCustDispMsg(smCustDispMsg)
        frmCDD.SetCddYouSaved(bmCddYouSaved)
        frmCDD.MeShow(False)
      End If
    Else
      frmCustDisp.Show(0, Nothing)
    End If

  Catch ex As Exception
    frmError.Warning("retCatapult20.p_CustDispShowWindow", Err.Number, "Oops!")
  End Try
  Exit Sub
End Sub
  Private Sub p_CustDispUnloadWindow()
'********************************************************************************
' Description:  Unloads the consumer display window - caters for full screen and
'               normal displays
'
' Parameters:   n/a
'
' Returns:      n/a
'********************************************************************************

  Try
    ' The form to unload is picked by the same bFullScreen flag used at show time. If the flag
    ' changes in between, the shown form stays loaded.
    If tmCustDisp.bFullScreen = True Then
      'Unload the full screen display
      Unload6(frmCDD)
    Else
      Unload6(frmCustDisp)
    End If

  Catch ex As Exception
    frmError.Warning("retCatapult20.p_CustDispUnloadWindow", Err.Number, "Oops!")
  End Try
  Exit Sub
End Sub
  Private Sub p_CvtIniEntries()
'*******************************************************************************
' Description:  Checks whether the INI file entries have already been converted
'               for the current release.
'
' Parameters:   n/a
'
' Returns:      n/a
'*******************************************************************************

  'If the INI file has already been converted, get out!
  If VisualBasic6_Support.lib_3libbase_clsBaseINI_DefInstance.bINIsysReadBoolean(smINI_RETAIL_DEVICES, "Converted", False) = True And _
      VisualBasic6_Support.lib_3libbase_clsBaseINI_DefInstance.lINIsysReadLong(smINI_RETAIL_DEVICES, "RetailLevel", 0) > 1 Then
    Exit Sub
  End If
End Sub
  Private Sub p_CvtSigToOpos(ByVal sData As String)
'*******************************************************************************
' Description   Takes the incoming RS232 string of signature data and 
'               converts it to decimal coordinates. The coordinates are then
'               transformed into a string with 2 bytes for the X coordinate,
'               and 2 bytes for the Y coordinate. The final string also
'               contains a dummy X and Y coordinate (0xFFFF) at the end of
'               each line.
'
' Parameters    sData - string of data in secltd format
'
' Returns:      n/a
'*******************************************************************************

  Try
    ' File-system levels below 4 use the Rev1 relative-move rules. Level 4 and above use the
    ' 11-bit Rev2 rules. Both rebuild smOposSignature from empty.
    If lmIbmEftFileSystemLevel < 4 Then
      p_CvtSigToOposRev1(sData)
    Else
      p_CvtSigToOposRev2(sData)
    End If
    
 Catch ex As Exception
    frmError.Warning("retCatapult20.p_CvtSigToOpos", Err.Number, "Oops!")
 End Try
 Exit Sub
End Sub
  Private Sub p_CvtSigToOposRev1(ByVal sData As String)
'*******************************************************************************
' Description:  Takes the incoming RS232 string of signature data and converts
'               it to decimal coordinates. A start byte sets the base position
'               of a sub-signature, an EOF byte (112) ends a line. Moves are
'               relative to the previous coordinate, negative results are
'               forced to 0 and Y is flipped against the largest Y found.
'*******************************************************************************
Dim bFirstPoint As Boolean = True
Dim iX As Integer
Dim iY As Integer
Dim iNdx As Integer
Dim iTemp1 As Integer
Dim iTemp2 As Integer
Dim iYmax As Integer
Dim iSigStartByteX As Integer
Dim iSigStartByteY As Integer
Dim iLastX As Integer
Dim iLastY As Integer
Dim iLoByte As Integer
Dim iHiByte As Integer

  Try
    'Clear global data that will hold the new coordinates
    smOposSignature = ""

    'Data comes in as 3 bytes per coordinate. Convert to 4 bytes - X then Y
    iYmax = 0
    ' The loop advances iNdx by itself to consume a triplet. If the data ends in the middle of a
    ' triplet, Asc on the empty Mid result fails and the catch reports it. The Y flip below is
    ' then skipped.
    For iNdx = 1 To Len6(sData)
      iTemp1 = Asc(Mid(sData, iNdx, 1))
      If iTemp1 >= 96 And iTemp1 <= 111 Then
        'It's a start byte, so 1st data is offset
        iSigStartByteX = CInt(((iTemp1 And &HC) / 4) * 512)
        iSigStartByteY = CInt(((iTemp1) And &H3) * 512)
        iLastX = 0
        iLastY = 0
        bFirstPoint = True
      ElseIf iTemp1 = 112 Then
        ' Line-end marker. The flip loops skip any 4-byte entry whose Y bytes are both FF.
        smOposSignature = smOposSignature & Chr6(&HFF) & Chr6(&HFF) & Chr6(&HFF) & Chr6(&HFF)
      Else
        'First byte holds the high part of X
        iTemp1 = iTemp1 - 32
        ' Each point is three bytes, each offset by 32. Bytes 40, 36 and 53 give X 8*8 + (21 And
        ' &H38)/8 = 66 and Y 4*8 + (21 And 7) = 37.
        iX = iTemp1 * 8

        'Second byte holds the high part of Y
        iNdx = iNdx + 1
        iTemp1 = Asc(Mid(sData, iNdx, 1)) - 32
        iY = iTemp1 * 8

        'Third byte holds the low parts of X and Y
        iNdx = iNdx + 1
        iTemp1 = Asc(Mid(sData, iNdx, 1)) - 32
        iX = iX + (iTemp1 And &H38) / 8
        iY = iY + (iTemp1 And &H7)

        ' Only the first point after a start byte is absolute and gets the start-byte base.
        If bFirstPoint Then
          'Justify the coordinates
          iX = iX + iSigStartByteX
          iY = iY + iSigStartByteY
          bFirstPoint = False
        Else
          If (iX And &H100) = &H100 Then
            ' A set 0x100 bit marks a negative 9-bit move. Xor with 0x1FF plus 1 gives its size:
            ' 0x1F0 becomes 16, so X moves 16 left of the last point.
            iX = (iX Xor &H1FF) + 1
            iX = iLastX - iX
          Else
            iX = iLastX + iX
          End If

          If (iY And &H100) = &H100 Then
            iY = (iY Xor &H1FF) + 1
            iY = iLastY - iY
          Else
            iY = iLastY + iY
          End If
        End If

        'Push back the negative values
        If iX < 0 Then iX = 0
        If iY < 0 Then iY = 0

        'Save the current coords
        iLastX = iX
        iLastY = iY

        'Save the ymax
        If iY > iYmax Then iYmax = iY

        'Append the values to the global variables - X then Y
        smOposSignature = smOposSignature & Chr6(iX And &HFF) _
            & Chr6((iX And &HFFFFFF00) / 256) _
            & Chr6(iY And &HFF) _
            & Chr6((iY And &HFFFFFF00) / 256)
      End If

    Next iNdx

    'Flip the Y coordinates against the ymax
    iTemp2 = Len6(smOposSignature)
    ' The flip has to run after every point is read, because iYmax is only known then. With iYmax
    ' 900, a Y of 100 becomes 800. Results are never negative.
    For iNdx = 1 To iTemp2 Step 4
      'Get the Y bytes
      iLoByte = Asc(Mid(smOposSignature, iNdx + 2, 1))
      iHiByte = Asc(Mid(smOposSignature, iNdx + 3, 1))
      'If both values are 255, this is the marker at the end of a
      'sig string, not a real movement coordinate message
      If iLoByte = &HFF And iHiByte = &HFF Then Continue For

      'Save the Y
      iY = (iHiByte * 256) + iLoByte
      'Calculate the new coordinate
      iY = iYmax - iY

      'Save the new coordinate
      Mid(smOposSignature, iNdx + 2, 1) = Chr6(iY Mod 256)
      Mid(smOposSignature, iNdx + 3, 1) = Chr6(iY \ 256)
    Next iNdx

 Catch ex As Exception
    frmError.Warning("retCatapult20.p_CvtSigToOposRev1", Err.Number, "Oops!")
 End Try
 Exit Sub
End Sub
  Private Sub p_CvtSigToOposRev2(ByVal sData As String)
'*******************************************************************************
' Description:  Takes the incoming RS232 string of signature data and converts
'               it to decimal coordinates (v2 of the secure services signature
'               file system). A start byte sets the base position of a
'               sub-signature, an EOF byte (112) ends a line. Moves are relative
'               to the previous coordinate and limited to 11 bits, negative
'               results are forced to 0 and Y is flipped against the largest Y
'               found.
'*******************************************************************************
Dim iX As Integer
Dim iY As Integer
Dim iNdx As Integer
Dim iTemp1 As Integer
Dim iTemp2 As Integer
Dim iYmax As Integer
Dim iSigStartByteX As Integer
Dim iSigStartByteY As Integer
Dim iLastX As Integer
Dim iLastY As Integer
Dim iLoByte As Integer
Dim iHiByte As Integer

  Try
    'Clear global data that will hold the new coordinates
    smOposSignature = ""

    'Data comes in as 3 bytes per coordinate. Convert to 4 bytes - X then Y
    iYmax = 0
    For iNdx = 1 To Len6(sData)
      iTemp1 = Asc(Mid(sData, iNdx, 1))
      If iTemp1 >= 96 And iTemp1 <= 111 Then
        'It's a start byte
        iSigStartByteX = CInt(((iTemp1 And &HC) / 4) * 512)
        iSigStartByteY = CInt(((iTemp1) And &H3) * 512)
        iLastX = 0
        iLastY = 0
      ElseIf iTemp1 = 112 Then
        smOposSignature = smOposSignature & Chr6(&HFF) & Chr6(&HFF) & Chr6(&HFF) & Chr6(&HFF)
      Else
        'First byte holds the high part of X
        iTemp1 = iTemp1 - 32
        iX = iTemp1 * 8

        'Second byte holds the high part of Y
        iNdx = iNdx + 1
        iTemp1 = Asc(Mid(sData, iNdx, 1)) - 32
        iY = iTemp1 * 8

        'Third byte holds the low parts of X and Y
        iNdx = iNdx + 1
        iTemp1 = Asc(Mid(sData, iNdx, 1)) - 32
        iX = iX + (iTemp1 And &H38) / 8
        iY = iY + (iTemp1 And &H7)

        ' A start byte clears both last values, so its base becomes the origin of the first move.
        ' A point that lands exactly on (0,0) re-applies the current base.
        If iLastX = 0 And iLastY = 0 Then
          iLastX = iSigStartByteX
          iLastY = iSigStartByteY
        End If
        'Justify the coordinates
        If (iX And &H100) = &H100 Then
          ' If the last X is 0, a negative move is not applied. The raw value 256-511 is kept as
          ' an absolute X.
          If iLastX > 0 Then
            ' Adding 1536 sign-extends the 9-bit move to 11 bits, and the mask below wraps it.
            ' With X 496 (0x1F0) and last X 600, 496 + 1536 + 600 = 2632, and 2632 And 2047 = 584,
            ' which is 16 to the left.
            iX = iX + 1536
            iX = iLastX + iX
          End If
        Else
          iX = iLastX + iX
        End If
        If (iY And &H100) = &H100 Then
          If iLastY > 0 Then
            iY = iY + 1536
            iY = iLastY + iY
          End If
        Else
          iY = iLastY + iY
        End If
        ' This keeps both coordinates in 0-2047, so a real point can never be encoded as the FF FF
        ' line marker.
        iY = iY And 2047
        iX = iX And 2047

        'Push back the negative values
        If iX < 0 Then iX = 0
        If iY < 0 Then iY = 0

        'Save the current coords
        iLastX = iX
        iLastY = iY

        'Save the ymax
        If iY > iYmax Then iYmax = iY

        'Append the values to the global variables - X then Y
        smOposSignature = smOposSignature & Chr6(iX And &HFF) _
            & Chr6((iX And &HFFFFFF00) / 256) _
            & Chr6(iY And &HFF) _
            & Chr6((iY And &HFFFFFF00) / 256)
      End If
    Next iNdx

    'Flip the Y coordinates against the ymax
    iTemp2 = Len6(smOposSignature)
    For iNdx = 1 To iTemp2 Step 4
      'Get the Y bytes
      iLoByte = Asc(Mid(smOposSignature, iNdx + 2, 1))
      iHiByte = Asc(Mid(smOposSignature, iNdx + 3, 1))
      'If both values are 255, this is the marker at the end of a
      'sig string, not a real movement coordinate message
      If iLoByte = &HFF And iHiByte = &HFF Then Continue For

      'Save the Y
      iY = (iHiByte * 256) + iLoByte
      'Calculate the new coordinate
      iY = iYmax - iY

      'Save the new coordinate
      Mid(smOposSignature, iNdx + 2, 1) = Chr6(iY Mod 256)
      Mid(smOposSignature, iNdx + 3, 1) = Chr6(iY \ 256)
    Next iNdx

 Catch ex As Exception
    frmError.Warning("retCatapult20.p_CvtSigToOposRev2", Err.Number, "Oops!")
 End Try
 Exit Sub
End Sub
  Private Sub p_DeviceMessage(ByRef tQueItem As p_QUEUE_T)
  'if this is the PAC port, then set up the PAC serial port switchbox
  'by turning off register's DTR signal to the PAC port - anything
  'written to the PAC port should be ignored if the client has the port
  
Dim sOutputBuffer As String
Dim iNdx As Integer

  sOutputBuffer = ""

  'Disarm everything: card reader; barcode scanner; check reader; PIN Pad 
  'Magstripe; signature capture
  p_DisarmAll()

'hq3 fails if a 9 is passed for port selection
'instead 4 is transmitted, which
'causes check reader dtr to be disabled, which
'causes check reader to lose power, which
'causes insert check message to be displayed.
'To prevent this, 9's are changed to 4's.
'The Invenio PINpad and the IBMEFT PINpad locate
'immediately after the check reader, so it's a 4.
'In none of those cases should the check reader
'be disabled.'
  If tQueItem.iPacSelect = 9 Then
    ' tQueItem is ByRef, so the caller also sees the port selection changed to 4.
    tQueItem.iPacSelect = 4
  ElseIf tQueItem.iPacSelect = 8 Then
    'We're going to write to the mag stripe, reset the mag stripe data variable
    p_LogMsg("3ret20.p_DeviceMessage", "Selectin magstripe, resetting smRxMagstripe")
    ' Only the magstripe entries from index 1 up are cleared.
    For iNdx = 1 To UBound6(tmMagstripe, 1)
      tmMagstripe(iNdx).sRxMagstripe = ""
    Next
  End If

  'Put a stop message in the output buffer if the port selected by the application
  'is under the control of us, meaning the d-SxL commands will be used to whip
  'signals to all other devices when the multi-port PAC (or compatible non-Pac)
  'is selected.
  If tQueItem.lPort = tmPAC.lDataPort Then
    ' The switchbox is selected only for messages sent to the PAC data port. All other ports are
    ' written to directly.
    p_PacPortSelect(tQueItem.iPacSelect)
  End If

  'If message pending, get it ready, then arm the device
  If Len6(tQueItem.sData) > 0 Then
    ' Nothing is sent when the data is empty or the device type is disabled. Both the PAC and
    ' non-PAC branches call p_Xmit the same way.
    If p_bDeviceEnabled(tQueItem.lDevType) = True Then
      'Hq3 expects responses from all devices on the S port, but responds only to O port
      'Some OEM shells just aren't expecting replies, so will wait here for a timeout
      'Removed in v5.0.12 with the removal of the hq3 interface
      If tQueItem.lPort <> tmPAC.lDataPort Then
        p_Xmit(tQueItem, False)
      Else
        'Data port selected
        If tmPAC.lCmdPort = 0 Then
          'No cmd port specified in ini
          p_Xmit(tQueItem, False)
        Else
          'All devices forced to O port even when on S port, so substitute above
          'if this is bombing. Note then that BLANK should be put in Stx with pac
          p_Xmit(tQueItem, False)
        End If
      End If
    End If
  End If
End Sub
  Private Sub p_DisableBarcode()
'********************************************************************************
' Description:  Disables the bar code scanner as required
'
'               Setting the smBcScannerType to keypad-port causes the barcode
'               scanner data bytes to masquerade
'               as digits (config tasks). Data must always arrive when barcode
'               is scanned.
'               Setting smBcScannerType to anything which will always send data
'               but which must be disabled by this program in between scans
'               to prevent, for instance, spurious void requests from reg.dll
'               when the customer grabs the cookie jar or sneezes while the
'               scanner is armed.
'
' Paramaters:   n/a
'********************************************************************************
Dim iNDeviceNdx As Integer

  Try
    'One (or more) barcode scanners are being deployed
    For iNDeviceNdx = 1 To UBound6(tmBarcode, 1)
      ' Only interface types 1 and 3 have DTR dropped. Types 4, 6 and any other value are left
      ' alone.
      Select Case tmBarcode(iNDeviceNdx).lIntType
        Case 1
          'PC serial port - drop dtr
          Comm.Item(tmBarcode(iNDeviceNdx).lPort).DTREnable = False
        Case 3
          'Keypad port - drop dtr
          Comm.Item(tmBarcode(iNDeviceNdx).lPort).DTREnable = False
        Case 4
          'NOP
        Case 6
          'NOP
      End Select
    Next iNDeviceNdx

  Catch ex As Exception
    ' Failures are raised as a DoError event instead of showing a warning.
    DoErrorEventDispatcher.Raise(Me, "DoError", smCTL_NAME, Err.Number, "p_DisableBarcode: " & Err.Description)
  End Try
End Sub
  Private Sub p_DisarmAll()
  
  'Disarm port 0 queue devices (check, cc, pinpad)
  If tmPAC.lCmdPort > 0 Then Comm.Item(tmPAC.lDataPort).DTREnable = False

End Sub
  Private Sub p_EmvAuthConfirmRaise()
  
  Try
    ' Above program level 1700, the wait for a final message is cleared before the confirmation is
    ' raised.
    If VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(smIbmEftProgramLevel) > 1700 Then
      bmEmvWaitForFinalMsg = False
    End If
    ' Fallback handling runs before the in-progress flag is cleared. The signature requirement is
    ' then read from the resulting state.
    p_EmvCheckoutCompledtion()
    bmEmvAuthInProgress = False
    bmIbmEFTEmvWaitingForSignature = p_bIfEmvRequiresSignature()
    smIbmEftEmvMessage = smIbmEftEmvAuthConfirmMsg
    bmIbmEFTEmvAuthRequestHostProcessing = True
    
    ' An interval of 1 ms makes tmrDoEvents tick soon after this returns, so the flags set here
    ' are picked up there.
    tmrDoEvents.Interval = 1
    tmrDoEvents.Enabled = True
  Catch ex As Exception
    frmError.Warning("retCatapult20.p_EmvAuthConfirmRaise", Err.Number, "Oops!")
  End Try

End Sub
  Private Sub p_EmvAuthConfirmReceived()
Dim sBuffer As String
  
  Try
    ' A confirmation is ignored while the PIN pad magstripe is armed.
    If bmPinpadMagstripeArmed Then
      Exit Sub
    End If
    sBuffer = omEmvStr.sGetEmvValue("D1010")
    If sBuffer = "CRPRE" Then
      bmEmvQuickChipTransaction = False
      smIbmEftAmountDueMessage = ""
      smIbmEftAmountDue = ""
    ElseIf sBuffer = "CAN" Then
      bmEmvQuickChipTransaction = False
      ' A card removal is required only if a card is actually in the reader.
      bmEmvMustRemoveCard = bmEmvCardInReader
    End If
    smIbmEftEmvAuthConfirmMsg = omEmvStr.sGetEmvString(True)

    ' For quick chip, the confirmation is not raised here. The card-removal prompts are sent and
    ' polling starts instead.
    If bmEmvQuickChipTransaction Then
      omEmvStr.SetVariableValue("quickchip", _
                                VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.sCOMcstrFromBool(True))
      bmEmvWaitForFinalMsg = True
      ' GetTickCount is in milliseconds, so /10 gives 10 ms units. Adding 100 sets a 1 second
      ' deadline, and adding 200 below sets 2 seconds.
      lmEmvWaitForFinalTimer = (GetTickCount() / 10) + 100
      p_IbmEftSend("24.MSGTHICK.K3Z" & Chr6(28S) & "TPROMPTLINE1,101", False)
      p_IbmEftSend("51.33", False)
      bmEmvPollForCardRemoval = True
      lmEmvlPollForCardRemovalTimer = (GetTickCount() / 10) + 200
      tmrDoEvents.Interval = 1
      tmrDoEvents.Enabled = True
    Else
      omEmvStr.SetVariableValue("quickchip", _
                                VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.sCOMcstrFromBool(False))
      smIbmEftEmvMessage = smIbmEftEmvAuthConfirmMsg
      p_EmvAuthConfirmRaise()
    End If

  Catch ex As Exception
    frmError.Warning("retCatapult20.p_EmvAuthConfirmReceived", Err.Number, "Oops!")
  End Try

End Sub
  Private Sub p_EmvAuthReqMsgRaise()

  Try
    bmIbmEFTEmvWaitingForSignature = False
    bmIbmEFTEmvAuthRequestHostProcessing = True
    bmEmvNoBalanceMsgsDuringAuth = True
    bmEmvAuthInProgress = True
    ' The authorization counts as contactless whenever D1012 has any value.
    bmEmvContactlessAuth = Len6(omEmvStr.sGetEmvValue("D1012")) > 0
    tmrDoEvents.Interval = 1
    tmrDoEvents.Enabled = True
  Catch ex As Exception
    frmError.Warning("retCatapult20.p_EmvAuthReqMsgRaise", Err.Number, "Oops!")
  End Try

End Sub
  Private Sub p_EmvAuthReqMsgReceived()
  
  Try
    smIbmEftEmvAuthReqMsg = omEmvStr.sGetEmvString(True)
    p_EmvInternationOfflinePinHandler()
    ' For quick chip, the request is answered to the PIN pad directly and not raised to the host.
    If bmEmvQuickChipTransaction Then
      bmEmvWaitForFinalMsg = True
      lmEmvWaitForFinalTimer = (GetTickCount() / 10) + 100
      p_IbmEftSend("33.04.0000" & Chr6(28S) & "D1004:0001:h00", False)
    Else
      smIbmEftEmvMessage = smIbmEftEmvAuthReqMsg
      p_EmvAuthReqMsgRaise()
    End If

  Catch ex As Exception
    frmError.Warning("retCatapult20.p_EmvAuthReqMsgReceived", Err.Number, "Oops!")
  End Try

End Sub
  Private Sub p_EmvCheckoutCompledtion()
  Dim sBuffer As String
  
  sBuffer = ""
  Try
    ' Only runs with EMV support and when D1003 is "E". In that case the prompts are always
    ' refreshed, whatever D1010 holds.
    If tmPinPad.bEmvSupport = False Then
      Exit Sub
    End If
    If omEmvStr.sGetEmvValue("D1003") = "E" Then
      sBuffer = omEmvStr.sGetEmvValue("D1010")
      'Increment the AC response count if necessary
      If sBuffer = "CDIV" Then
        bmEmvResetOnCardRemoval = True
        lmEmvFallbackCidvCount = lmEmvFallbackCidvCount + 1
        ' The count is not reset here. From the third CDIV on, fallback follows the
        ' technical-fallback setting.
        If lmEmvFallbackCidvCount >= 3 Then bmEmvFallback = tmPinPad.bmEmvAllowTechnicalFallback
      End If
      If sBuffer = "CDIVN" Then
        bmEmvFallback = tmPinPad.bmEmvAllowTechnicalFallback
      End If
      If sBuffer = "CNSUP" Then
        ' CNSUP enables fallback whatever the technical-fallback setting is.
        bmEmvFallback = True
      End If
      If sBuffer = "CAN" Then
        'Initial fallback to mag stripe is set only after an AC decline response
        'from the HOST or if we are removing the card after a tech decline
        p_EmvResetTechnicalFallback()
        bmEmvResetOnCardRemoval = True
      End If
      If sBuffer = "CRPRE" Then
        bmEmvResetOnCardRemoval = True
      End If
      p_EmvSetPromptsForFallback()
    End If

  Catch ex As Exception
    frmError.Warning("retCatapult20.p_EmvCheckoutCompledtion", Err.Number, "Oops!")
  End Try

End Sub
  Private Sub p_EmvExternalAid(ByRef sMessage As String)
Dim sResult As String

  sResult = ""
  Try
    p_ExtAidSelectionnMsgParse(sMessage)
  Catch ex As Exception
    frmError.Warning("retCatapult20.p_EmvExternalAid", Err.Number, "Oops!")
  End Try

End Sub
  Private Sub p_EmvInternationOfflinePinHandler()
  Dim sBuffer As String
  Dim sAppId As String
  Dim sPayType As String
  
  sBuffer = ""
  sAppId = ""
  sPayType = ""
  Try
    sPayType = omEmvStr.sGetEmvValue("paytype")
    ' Applies only to pay type "A" and only when T99 is absent, so an existing T99 is never
    ' overwritten.
    If sPayType <> "A" Then
      Exit Sub
    End If
    sBuffer = omEmvStr.sGetEmvValue("T99")
    If Len6(sBuffer) > 0 Then
      Exit Sub
    End If
    sAppId = omEmvStr.sGetEmvValue("T84")
    ' Only the first 14 characters of the application ID are compared.
    If Strings.Left(sAppId, 14) = "A0000000043060" Or _
       Strings.Left(sAppId, 14) = "A0000000033010" Then
      omEmvStr.SetEmvString("33.03.0000" & Chr6(28S) & "T99:24:aFFFFFFFFFFFFFFFF00000000000000000000", _
                            False)
    End If
  Catch ex As Exception
    frmError.Warning("retCatapult20.p_EmvInternationOfflinePinHandler", Err.Number, "Oops!")
  End Try
  
End Sub

End Class
