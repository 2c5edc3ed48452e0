' Starts signature capture on up to two configured signature devices and shows the sale total and
' any disclaimer on the pin pad. Both main routines walk slots 1 and 2 of tmSigCap. Each slot gets
' one setup, taken in this order: skipped if unconfigured, a Topaz tablet through SigPlus1, a
' 4600g through p_QueueAdd, a barcode reader, a pin pad of interface type 4, and otherwise EFT
' messages through p_IbmEftSend. After each slot they raise the shared bmIbmEftSigCapPending flag
' and, for polled pin pads, set the shared tick counters. PinPadCaptureSignature2 adds a
' terms-and-conditions message and stores each EFT message in smIbmEftSignatureMsg, while
' PinPadCaptureSignature4600 only queues a 4600g command and sets lm4600gSigState.
Imports CodeArchitects.VB6Library

Partial Public Class retCatapult20
    Inherits VB6UserControl

    ''' <summary>
    ''' sTotal is ByRef because the EFT branch may replace an empty total with "0", and the caller
    ''' then sees that value.
    ''' </summary>
    Public Sub PinPadCaptureSignature(ByRef sTotal As String)
        Dim slStr As String
        Dim llSigLoop As Integer
        Dim llLen As Integer
        Dim llPadLen As Integer
        Dim sSec As String
        ' Static, so it keeps its value across calls for the life of the control.
        ' PinPadCaptureSignature2 has its own separate copy, so each routine does its one-time
        ' parameter send independently.
        Static bmInitPinPadLine2 As Boolean
        slStr = ""
        sSec = ""
        Try
            For llSigLoop = 1 To 2
                ' An unconfigured slot gets no device setup, but it still falls through to the
                ' pending flag and the tick counter step after the branch chain.
                If tmSigCap(llSigLoop).bConfigured = False Then
                    'Do nothing
                ElseIf tmSigCap(llSigLoop).bSigIsTopaz = True Then
                    ' The name "TOPAZ_1x5" selects a 240x64 LCD map and a smaller tablet range.
                    ' Every other Topaz model gets a 240x128 map and a larger range. All the later
                    ' steps (bitmaps, hotspots, windows, event mask) are the same in both
                    ' branches.
                    If tmSigCap(llSigLoop).sName = "TOPAZ_1x5" Then
                        SigPlus1.LCDSetTabletMap(0, 240, 64, 100, 0, 1900, 700) ' used to set opaque padding for the signature box. */
                        SigPlus1.TabletXStart = 400
                        SigPlus1.TabletXStop = 2400
                        SigPlus1.TabletYStart = 350
                        SigPlus1.TabletYStop = 1050
                        SigPlus1.TabletLogicalXSize = 2000
                        SigPlus1.TabletLogicalYSize = 700
                        SigPlus1.LCDRefresh(0, 0, 0, 240, 64) ' clear backgrounds
                        SigPlus1.LCDCaptureMode = 2
                        ' The sign image fills the LCD from row 20 down. The OK and Clear images
                        ' sit in the top strip at row 4, 11 pixels high, and the two hotspots
                        ' below are placed over that strip.
                        SigPlus1.LCDWriteBitmap(0, 2, 0, 20, 240, 44, VB6Support.GetPictureHandle6(imgSign.Picture))
                        SigPlus1.LCDWriteBitmap(0, 2, 207, 4, 21, 11, VB6Support.GetPictureHandle6(imgOK.Picture))
                        SigPlus1.LCDWriteBitmap(0, 2, 15, 4, 37, 11, VB6Support.GetPictureHandle6(imgClear.Picture))
                        SigPlus1.KeyPadAddHotSpot(0, 1, 197, 5, 19, 17) ' accept
                        SigPlus1.KeyPadAddHotSpot(1, 1, 10, 5, 53, 17) ' clear
                        ' The tablet is cleared before inking is switched on, so the capture
                        ' starts with no leftover strokes.
                        SigPlus1.ClearTablet()
                        SigPlus1.TabletState = 1 ' start inking
                        ' The LCD window and the signature window both cover the 240x40 area
                        ' starting at row 22, below the button strip, so ink is shown only in the
                        ' signing area.
                        SigPlus1.LCDSetWindow(0, 22, 240, 40)
                        SigPlus1.SetSigWindow(1, 0, 22, 240, 40)
                        SigPlus1.SetEventEnableMask(1)
                    Else
                        SigPlus1.LCDSetTabletMap(0, 240, 128, 100, 200, 2000, 1300) ' used to set opaque padding for the signature box. */
                        SigPlus1.TabletXStart = 500
                        SigPlus1.TabletXStop = 2600
                        SigPlus1.TabletYStart = 400
                        SigPlus1.TabletYStop = 2100
                        SigPlus1.TabletLogicalXSize = 2150
                        SigPlus1.TabletLogicalYSize = 1700
                        SigPlus1.LCDRefresh(0, 0, 0, 240, 64) ' clear backgrounds
                        SigPlus1.LCDCaptureMode = 2
                        SigPlus1.LCDWriteBitmap(0, 2, 0, 20, 240, 44, VB6Support.GetPictureHandle6(imgSign.Picture))
                        SigPlus1.LCDWriteBitmap(0, 2, 207, 4, 21, 11, VB6Support.GetPictureHandle6(imgOK.Picture))
                        SigPlus1.LCDWriteBitmap(0, 2, 15, 4, 37, 11, VB6Support.GetPictureHandle6(imgClear.Picture))
                        SigPlus1.KeyPadAddHotSpot(0, 1, 197, 5, 19, 17) ' accept
                        SigPlus1.KeyPadAddHotSpot(1, 1, 10, 5, 53, 17) ' clear
                        SigPlus1.ClearTablet()
                        SigPlus1.TabletState = 1 ' start inking
                        SigPlus1.LCDSetWindow(0, 22, 240, 40)
                        SigPlus1.SetSigWindow(1, 0, 22, 240, 40)
                        SigPlus1.SetEventEnableMask(1)
                    End If
                ElseIf tmSigCap(llSigLoop).bSigIs4600g = True Then
                    ' A port number of zero or less means no 4600g port, so nothing is queued for
                    ' that slot.
                    If tmSigCap(llSigLoop).l4600gport > 0 Then
                        p_QueueAdd(1, tmSigCap(llSigLoop).l4600gport, 8, 9, ChrW(22) & "M" & ChrW(13) & "IMGSNP1T1B1P2L168W90%32D!")
                    End If
                ElseIf tmSigCap(llSigLoop).bSigIsBarcode = True Then
                    ' Only a barcode reader with interface type 4 is enabled. Other barcode types
                    ' get no setup here.
                    If tmSigCap(llSigLoop).lIntType = 4 Then
                        OPOSBarcode.DeviceEnabled = True
                        OPOSBarcode.DataEventEnabled = True
                    End If
                ElseIf tmPinPad.lIntType = 4 Then
                    ' The pin pad state is set before any text is written, and the five display
                    ' calls below follow it.
                    p_OposPinPadStateSet(2)
                    ' The total line is cut to 40 characters and then centred in a 40-character
                    ' row. Example: "Total amount:  12.50" is 20 characters, so it gets 10 spaces
                    ' on each side. "Total amount:  9.99" is 19 characters, so the padding is 21:
                    ' 10 spaces on the left and 11 on the right.
                    slStr = "Total amount:  " & sTotal
                    llLen = Len(slStr)
                    If llLen > 40 Then
                        slStr = Strings.Left(slStr, 40)
                    End If
                    llLen = Len(slStr)
                    llPadLen = 40 - llLen
                    If (llPadLen Mod 2) = 1 Then
                        slStr = Space$(llPadLen \ 2) & slStr & Space$((llPadLen \ 2) + 1)
                    Else
                        slStr = Space$(llPadLen \ 2) & slStr & Space$(llPadLen \ 2)
                    End If
                    ' Trim is applied here, so a disclaimer of only spaces counts as none. The EFT
                    ' branch further down tests the untrimmed length instead.
                    If Len(Trim$(tmPinPad.sSigDisclaimer)) > 0 Then
                        p_OposPinpadDisplayText(slStr, 0)
                        ' llLen is reused as a row index. The disclaimer is cut into four
                        ' 40-character slices starting at characters 1, 41, 81 and 121. Mid$
                        ' returns an empty string for a slice that starts past the end, so a short
                        ' disclaimer leaves blank rows.
                        For llLen = 0 To 3
                            p_OposPinpadDisplayText(Mid$(tmPinPad.sSigDisclaimer, (llLen * 40) + 1, 40), 0)
                        Next llLen
                    Else
                        ' With no disclaimer, five rows are still written, and the centred total
                        ' goes on the second row.
                        p_OposPinpadDisplayText("                                        ", 0)
                        p_OposPinpadDisplayText(slStr, 0)
                        p_OposPinpadDisplayText("                                        ", 0)
                        p_OposPinpadDisplayText("                                        ", 0)
                        p_OposPinpadDisplayText("                                        ", 0)
                    End If
                Else
                    ' Program level "1000" sends the bare "20." message. It skips the parameter
                    ' setup and all total formatting, so sTotal is never rewritten on this path.
                    If smIbmEftProgramLevel = "1000" Then
                        p_IbmEftSend("20.", False)
                    Else
                        ' The parameter send happens only at file system level 1, and the value
                        ' sent depends on the protocol flag. The flag is set even when the level
                        ' is not 1, so a later call never retries the send.
                        If bmInitPinPadLine2 = False Then
                            If lmIbmEftFileSystemLevel = 1 Then
                                If p_bPinPadOriginalProtocol Then
                                    p_IbmEftSendParm(1, 70, 2, 0, "0")
                                Else
                                    p_IbmEftSendParm(1, 70, 2, 0, "1")
                                End If
                            End If
                            bmInitPinPadLine2 = True
                        End If
                        If Len(sTotal) = 0 Then
                            sTotal = "0"
                        End If
                        ' CDbl raises an exception on non-numeric text, which the Catch below
                        ' handles. A total of zero leaves slStr empty, so no total row is built.
                        If CDbl(sTotal) <> 0 Then
                            slStr = "Total amount:  " & sTotal
                            llLen = Len(slStr)
                            ' The width here comes from tmPinPad.lCustDispLen, not a fixed 40.
                            ' Example: with a width of 20, "Total amount:  12.50" fits exactly and
                            ' gets no padding. A width below 15 cuts into the label itself.
                            If llLen > tmPinPad.lCustDispLen Then
                                slStr = Strings.Left(slStr, tmPinPad.lCustDispLen)
                            End If
                            llLen = Len(slStr)
                            llPadLen = tmPinPad.lCustDispLen - llLen
                            If (llPadLen Mod 2) = 1 Then
                                slStr = Space$(llPadLen \ 2) & slStr & Space$((llPadLen \ 2) + 1)
                            Else
                                slStr = Space$(llPadLen \ 2) & slStr & Space$(llPadLen \ 2)
                            End If
                        Else
                            slStr = ""
                        End If
                        If Len(tmPinPad.sSigDisclaimer) > 0 Then
                            ' The disclaimer is capped at four display rows, for example 160
                            ' characters when the width is 40. It is appended right after the
                            ' total, so with a zero total it starts on the first row.
                            slStr = slStr & Strings.Left(tmPinPad.sSigDisclaimer, (4 * tmPinPad.lCustDispLen))
                            p_IbmEftSend("20." & slStr, False)
                        Else
                            ' The fixed layout is a blank 40-space row, the total, then 120 more
                            ' spaces, so the total sits on the second row when the width is 40.
                            p_IbmEftSend("20.                                        " & slStr & _
                                    "                                                                                " & _
                                    "                                        ", False)
                        End If
                    End If
                End If
                ' Set once per slot whatever branch ran, including for unconfigured slots.
                bmIbmEftSigCapPending = True
                ' The tick counters are touched only for slots that are neither Topaz nor 4600g,
                ' and only when the pin pad is not interface type 4. Barcode and unconfigured
                ' slots still reach this step.
                If (tmSigCap(llSigLoop).bSigIsTopaz = False) And (tmSigCap(llSigLoop).bSigIs4600g = False) Then
                    If tmPinPad.lIntType = 4 Then
                        'Nothing happens here
                    Else
                        If p_bPinPadOriginalProtocol Then
                            lmIbmEftSigCapTickCount = lmIBM_EFT_POLL_SIG_CAP
                        Else
                            lmIbmEftPollTickCount = 0
                            If smIbmEftProgramLevel = "1000" Then
                                lmIbmEftSigCapTickCount = lmIBM_EFT_POLL_SIG_CAP
                            End If
                        End If
                    End If 'End If tmPinPad.lIntType = PINPAD_OPOS_INTERFACE Then
                End If 'End If (tmSigCap(llSigLoop).bSigIsTopaz = False)
            Next llSigLoop
        Catch ex As Exception
            ' The error number is reported and the routine exits, so a failure on slot 1 leaves
            ' slot 2 unprocessed.
            Call frmError.Warning("retCatapult20.PinPadCaptureSignature", Err.Number, "Oops!")
            Exit Sub
        End Try
    End Sub

    'This routine is the updated PinPadCaptureSignature routine that also displays terms and conditions
    Public Sub PinPadCaptureSignature2(ByRef sTotal As String, ByRef lTermsAndConditions As Integer)
        ' Works like PinPadCaptureSignature, but takes a terms-and-conditions number and records
        ' every EFT message in smIbmEftSignatureMsg as it is sent. It also has a mouse branch that
        ' does no setup but still reaches the pending flag and tick counter step.
        Dim slStr As String
        Dim llSigLoop As Integer
        Dim llLen As Integer
        Dim llPadLen As Integer
        Dim sSec As String
        Static bmInitPinPadLine2 As Boolean
        slStr = ""
        sSec = ""
        Try
            For llSigLoop = 1 To 2
                If tmSigCap(llSigLoop).bConfigured = False Then
                    'Do nothing
                ElseIf tmSigCap(llSigLoop).bSigIsTopaz = True Then
                    If tmSigCap(llSigLoop).sName = "TOPAZ_1x5" Then
                        SigPlus1.LCDSetTabletMap(0, 240, 64, 100, 0, 1900, 700) ' used to set opaque padding for the signature box. */
                        SigPlus1.TabletXStart = 400
                        SigPlus1.TabletXStop = 2400
                        SigPlus1.TabletYStart = 350
                        SigPlus1.TabletYStop = 1050
                        SigPlus1.TabletLogicalXSize = 2000
                        SigPlus1.TabletLogicalYSize = 700
                        SigPlus1.LCDRefresh(0, 0, 0, 240, 64) ' clear backgrounds
                        SigPlus1.LCDCaptureMode = 2
                        SigPlus1.LCDWriteBitmap(0, 2, 0, 20, 240, 44, VB6Support.GetPictureHandle6(imgSign.Picture))
                        SigPlus1.LCDWriteBitmap(0, 2, 207, 4, 21, 11, VB6Support.GetPictureHandle6(imgOK.Picture))
                        SigPlus1.LCDWriteBitmap(0, 2, 15, 4, 37, 11, VB6Support.GetPictureHandle6(imgClear.Picture))
                        SigPlus1.KeyPadAddHotSpot(0, 1, 197, 5, 19, 17) ' accept
                        SigPlus1.KeyPadAddHotSpot(1, 1, 10, 5, 53, 17) ' clear
                        SigPlus1.ClearTablet()
                        SigPlus1.TabletState = 1 ' start inking
                        SigPlus1.LCDSetWindow(0, 22, 240, 40)
                        SigPlus1.SetSigWindow(1, 0, 22, 240, 40)
                        SigPlus1.SetEventEnableMask(1)
                    Else
                        SigPlus1.LCDSetTabletMap(0, 240, 128, 100, 200, 2000, 1300) ' used to set opaque padding for the signature box. */
                        SigPlus1.TabletXStart = 500
                        SigPlus1.TabletXStop = 2600
                        SigPlus1.TabletYStart = 400
                        SigPlus1.TabletYStop = 2100
                        SigPlus1.TabletLogicalXSize = 2150
                        SigPlus1.TabletLogicalYSize = 1700
                        SigPlus1.LCDRefresh(0, 0, 0, 240, 64) ' clear backgrounds
                        SigPlus1.LCDCaptureMode = 2
                        SigPlus1.LCDWriteBitmap(0, 2, 0, 20, 240, 44, VB6Support.GetPictureHandle6(imgSign.Picture))
                        SigPlus1.LCDWriteBitmap(0, 2, 207, 4, 21, 11, VB6Support.GetPictureHandle6(imgOK.Picture))
                        SigPlus1.LCDWriteBitmap(0, 2, 15, 4, 37, 11, VB6Support.GetPictureHandle6(imgClear.Picture))
                        SigPlus1.KeyPadAddHotSpot(0, 1, 197, 5, 19, 17) ' accept
                        SigPlus1.KeyPadAddHotSpot(1, 1, 10, 5, 53, 17) ' clear
                        SigPlus1.ClearTablet()
                        SigPlus1.TabletState = 1 ' start inking
                        SigPlus1.LCDSetWindow(0, 22, 240, 40)
                        SigPlus1.SetSigWindow(1, 0, 22, 240, 40)
                        SigPlus1.SetEventEnableMask(1)
                    End If
                ElseIf tmSigCap(llSigLoop).bSigIsMouse = True Then
                ElseIf tmSigCap(llSigLoop).bSigIs4600g = True Then
                    If tmSigCap(llSigLoop).l4600gport > 0 Then
                        p_QueueAdd(1, tmSigCap(llSigLoop).l4600gport, 8, 9, ChrW(22) & "M" & ChrW(13) & "IMGSNP1T1B1P2L168W90%32D!")
                    End If
                ElseIf tmSigCap(llSigLoop).bSigIsBarcode = True Then
                    If tmSigCap(llSigLoop).lIntType = 4 Then
                        OPOSBarcode.DeviceEnabled = True
                        OPOSBarcode.DataEventEnabled = True
                    End If
                ElseIf tmPinPad.lIntType = 4 Then
                    p_OposPinPadStateSet(2)
                    ' The same 40-column centring as the first routine: the total line is
                    ' truncated to 40 characters, then split-padded, with the extra space on the
                    ' right when the padding is odd.
                    slStr = "Total amount:  " & sTotal
                    llLen = Len(slStr)
                    If llLen > 40 Then
                        slStr = Strings.Left(slStr, 40)
                    End If
                    llLen = Len(slStr)
                    llPadLen = 40 - llLen
                    If (llPadLen Mod 2) = 1 Then
                        slStr = Space$(llPadLen \ 2) & slStr & Space$((llPadLen \ 2) + 1)
                    Else
                        slStr = Space$(llPadLen \ 2) & slStr & Space$(llPadLen \ 2)
                    End If
                    ' A disclaimer of only spaces is treated as absent here too, and five rows are
                    ' always written.
                    If Len(Trim$(tmPinPad.sSigDisclaimer)) > 0 Then
                        p_OposPinpadDisplayText(slStr, 0)
                        For llLen = 0 To 3
                            p_OposPinpadDisplayText(Mid$(tmPinPad.sSigDisclaimer, (llLen * 40) + 1, 40), 0)
                        Next llLen
                    Else
                        p_OposPinpadDisplayText("                                        ", 0)
                        p_OposPinpadDisplayText(slStr, 0)
                        p_OposPinpadDisplayText("                                        ", 0)
                        p_OposPinpadDisplayText("                                        ", 0)
                        p_OposPinpadDisplayText("                                        ", 0)
                    End If
                Else
                    If smIbmEftProgramLevel = "1000" Then
                        ' The message is stored before it is sent, so the shared field holds the
                        ' same text that went to the pad.
                        smIbmEftSignatureMsg = "20."
                        p_IbmEftSend("20.", False)
                    Else
                        ' A terms number is used only when it is positive and the file system
                        ' level is 2 or higher. Example: a value of 3 sends "25.13". This path
                        ' skips the one-time parameter send and the total formatting, so sTotal is
                        ' left unchanged.
                        If (lTermsAndConditions > 0) And (lmIbmEftFileSystemLevel >= 2) Then
                            smIbmEftSignatureMsg = "25.1" & lTermsAndConditions
                            p_IbmEftSend("25.1" & lTermsAndConditions, False)
                        Else
                            If bmInitPinPadLine2 = False Then
                                If lmIbmEftFileSystemLevel = 1 Then
                                    If p_bPinPadOriginalProtocol Then
                                        p_IbmEftSendParm(1, 70, 2, 0, "0")
                                    Else
                                        p_IbmEftSendParm(1, 70, 2, 0, "1")
                                    End If
                                End If
                                bmInitPinPadLine2 = True
                            End If
                            ' Same empty-to-"0" rule as the first routine, and the change is
                            ' written back to the caller through ByRef.
                            If Len(sTotal) = 0 Then
                                sTotal = "0"
                            End If
                            ' Zero total leaves slStr empty, and a non-numeric total raises an
                            ' exception into the Catch.
                            If CDbl(sTotal) <> 0 Then
                                slStr = "Total amount:  " & sTotal
                                llLen = Len(slStr)
                                ' The total line is cut and centred to the configured display
                                ' width, the same way as in the first routine.
                                If llLen > tmPinPad.lCustDispLen Then
                                    slStr = Strings.Left(slStr, tmPinPad.lCustDispLen)
                                End If
                                llLen = Len(slStr)
                                llPadLen = tmPinPad.lCustDispLen - llLen
                                If (llPadLen Mod 2) = 1 Then
                                    slStr = Space$(llPadLen \ 2) & slStr & Space$((llPadLen \ 2) + 1)
                                Else
                                    slStr = Space$(llPadLen \ 2) & slStr & Space$(llPadLen \ 2)
                                End If
                            Else
                                slStr = ""
                            End If
                            If Len(tmPinPad.sSigDisclaimer) > 0 Then
                                slStr = slStr & Strings.Left(tmPinPad.sSigDisclaimer, (4 * tmPinPad.lCustDispLen))
                                ' RTrim drops trailing padding before sending, so the stored
                                ' message and the sent message end at the last visible character.
                                smIbmEftSignatureMsg = "20." & RTrim(slStr)
                                p_IbmEftSend("20." & RTrim(slStr), False)
                            Else
                                ' Unlike the first routine, no trailing blank rows are appended.
                                ' The message ends right after the centred total.
                                smIbmEftSignatureMsg = "20.                                        " & slStr
                                p_IbmEftSend("20.                                        " & slStr, False)
                            End If
                        End If
                    End If
                End If
                ' Set for each slot regardless of which branch ran.
                bmIbmEftSigCapPending = True
                ' The tick counter rules match the first routine: the original protocol sets the
                ' signature capture count, and otherwise the poll count is reset, with the capture
                ' count also set at program level "1000".
                If (tmSigCap(llSigLoop).bSigIsTopaz = False) And (tmSigCap(llSigLoop).bSigIs4600g = False) Then
                    If tmPinPad.lIntType = 4 Then
                        'Nothing happens here
                    Else
                        If p_bPinPadOriginalProtocol Then
                            lmIbmEftSigCapTickCount = lmIBM_EFT_POLL_SIG_CAP
                        Else
                            lmIbmEftPollTickCount = 0
                            If smIbmEftProgramLevel = "1000" Then
                                lmIbmEftSigCapTickCount = lmIBM_EFT_POLL_SIG_CAP
                            End If
                        End If
                    End If 'End If tmPinPad.lIntType = PINPAD_OPOS_INTERFACE Then
                End If 'End If (tmSigCap(llSigLoop).bSigIsTopaz = False)
            Next llSigLoop
        Catch ex As Exception
            ' The routine exits after the warning, so any slot not yet reached is skipped.
            Call frmError.Warning("retCatapult20.PinPadCaptureSignature2", Err.Number, "Oops!")
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Queues a 4600g capture command on every 4600g slot with a positive port. It sends a
    ''' different command string from the ones the two routines above queue.
    ''' </summary>
    Public Sub PinPadCaptureSignature4600()
        Dim llSigLoop As Integer
        Try
            For llSigLoop = 1 To 2
                If tmSigCap(llSigLoop).bSigIs4600g = True Then
                    If tmSigCap(llSigLoop).l4600gport > 0 Then
                        ' The state is set to 1 before the command is queued, so the shared state
                        ' already shows a capture in progress when the queued command runs.
                        lm4600gSigState = 1
                        p_QueueAdd(1, tmSigCap(llSigLoop).l4600gport, 8, 9, ChrW(22) & "M" & ChrW(13) & "imgshp180t270b160l520r1d8f75k26u!")
                    End If
                End If 'End If (tmSigCap(llSigLoop).bSigIs4600g = True)
            Next llSigLoop
        Catch ex As Exception
            ' On failure the error number is reported and any slot not yet reached gets no
            ' command.
            Call frmError.Warning("retCatapult20.PinPadCaptureSignature4600", Err.Number, "Oops!")
            Exit Sub
        End Try
    End Sub

End Class
