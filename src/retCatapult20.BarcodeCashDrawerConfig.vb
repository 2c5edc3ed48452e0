' Keeps a diagnostic snapshot of the transmit and EFT queue state, written at most every five
' seconds or on demand while the queue timer is stopped. Spooled receipt-printer text is pushed
' into the printer queue here, and scanner and cash-drawer settings are read from configuration
' sections into the tmBarcode, tmCashDrawer and tmCOM arrays. Both config readers clear
' bmNoDevices once a section with a ShortName is found, and they set the presence flags that the
' rest of the class reads. The logger remembers the head of the EFT queue in
' smFiveSecondIbmEftMsgWaiting, so a message still waiting at the next snapshot gets extra state
' logged.
Partial Public Class retCatapult20
    Inherits CodeArchitects.VB6Library.VB6UserControl

    Private Sub p_FiveSecondLogging(Optional sLogName As String = "", Optional ByRef bNotFromTimer As Boolean = False)
        ' Static, so it keeps its value between calls and blocks re-entry; every path after it is
        ' set, including the tick resync and the Catch block, clears it again.
        Static bmBusy As Boolean
        Dim bFiveSecond As Boolean
        Dim lNow As Integer
        Dim iSearchIndex As Integer
        Try
            If bmBusy Then
                Exit Sub
            End If
            bmBusy = True
            If Len(sLogName) = 0 Then
                sLogName = "p_FiveSecondLogging"
            End If
            ' On the caller path the tick test is skipped, and a snapshot is written only when
            ' tmrQueueTimer is disabled; the five-second mark is left alone.
            If bNotFromTimer Then
                bFiveSecond = Not (tmrQueueTimer.Enabled)
            Else
                lNow = GetTickCount
                ' A tick count below the stored mark (for example after GetTickCount wraps) would
                ' give a negative interval, so the baseline is reset and this round is skipped.
                If lNow < lmFiveSecondMills Then
                    lmFiveSecondMills = lNow
                    bmBusy = False
                    Exit Sub
                End If
                ' Example: mark 10000 and now 15001 give 5001 > 5000, so a snapshot is taken and
                ' the mark becomes 15001; now 15000 gives false and keeps the old mark, so the
                ' interval is always measured from the last snapshot.
                bFiveSecond = (lNow - lmFiveSecondMills > 5000)
                If bFiveSecond Then
                    lmFiveSecondMills = lNow
                End If
            End If
            If bFiveSecond Then
                p_LogMsg(sLogName, "bmQueueBusy = " & bmQueueBusy & ", bmQueueRecursion = " & bmQueueRecursion & ", bmXmitting = " & bmXmitting)
                If lmIbmEftQueueCount > 0 Then
                    ' The queue fills the last lmIbmEftQueueCount slots of tmIbmEftQueue, so with
                    ' UBound 10 and a count of 3 the head is slot 8.
                    iSearchIndex = UBound(tmIbmEftQueue) - lmIbmEftQueueCount + 1
                    ' The same head data as at the previous snapshot means the message has waited
                    ' at least one interval, so the EFT flags are logged; otherwise the new head
                    ' is remembered for the next comparison.
                    If tmIbmEftQueue(iSearchIndex).sData = smFiveSecondIbmEftMsgWaiting Then
                        p_LogMsg(sLogName, "bmPinPadApp = " & bmPinPadApp & ", bmPinPadDownRevRequestProcessing = " & bmPinPadDownRevRequestProcessing & ", bmIbmEftSent = " & bmIbmEftSent & ", bmIbmEftSentOnlineRequest = " & bmIbmEftSentOnlineRequest & ", lmIbmEftQueueCount = " & lmIbmEftQueueCount)
                    Else
                        smFiveSecondIbmEftMsgWaiting = tmIbmEftQueue(iSearchIndex).sData
                    End If
                Else
                    ' An empty queue drops the remembered message, so a later message is never
                    ' matched against stale data.
                    smFiveSecondIbmEftMsgWaiting = ""
                End If
                If Len(smIbmEftReceiveBuf) > 0 Then
                    p_LogMsg(sLogName, "Data is waiting in the IbmEft receive buffer: " & p_sIbmEftFormatForLog(smIbmEftReceiveBuf))
                End If
                p_LogMsg(sLogName, "tmrQueueTimer.Enabled = " & tmrQueueTimer.Enabled & ", tmrQueueTimer.Interval = " & tmrQueueTimer.Interval)
            End If
            ' Runs on every call, snapshot or not; once the head changes, the memory is cleared,
            ' so the extra logging fires only for a message that stays at the head between two
            ' snapshots.
            If lmIbmEftQueueCount > 0 Then
                iSearchIndex = UBound(tmIbmEftQueue) - lmIbmEftQueueCount + 1
                If tmIbmEftQueue(iSearchIndex).sData = smFiveSecondIbmEftMsgWaiting Then
                Else
                    smFiveSecondIbmEftMsgWaiting = ""
                End If
            End If
            bmBusy = False
        Catch ex As Exception
            bmBusy = False
            frmError.Warning("retCatapult20.p_FiveSecondLogging", Err.Number, "Oops!")
        End Try
    End Sub

    Private Sub p_FlushPtrSpool()
        Dim bSave As Boolean
        Try
            ' With no receipt-printer interface configured there is nothing to flush.
            If tmRecPtr.lIntType = lib_3enum10.InterfaceType.None_Renamed Then
                Exit Sub
            End If
            ' bSpoolTouching is forced True during the hand-off and then restored to its earlier
            ' value rather than to False, so a caller that already had it set keeps it.
            bSave = tmRecPtr.bSpoolTouching
            tmRecPtr.bSpoolTouching = True
            p_RecPtrQueue(tmRecPtr.sSpooledData)
            ' Cleared only after p_RecPtrQueue returns, so the same text is not queued twice on
            ' the next flush.
            tmRecPtr.sSpooledData = ""
            tmRecPtr.bSpoolTouching = bSave
        Catch ex As Exception
            frmError.Warning("retCatapult20.p_FlushPtrSpool", Err.Number, "Oops!")
        End Try
    End Sub

    Private Sub p_GetBarcodeConfig(sDevice As String)
        Dim sIntType As String
        Dim bBcIsPac As Boolean
        Dim lBC As Integer
        Dim sShortName As String
        On Error GoTo Err_Renamed
        ' A section without a ShortName counts as not configured, and the method returns before
        ' touching any array or flag.
        sShortName = VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "ShortName", False)
        sIntType = ""
        If Len(sShortName) = 0 Then
            Exit Sub
        End If
        ' The slot is the last character of the section name, so a section ending in 2 fills
        ' tmBarcode(2); only digits 0 to 9 fit, and a non-digit raises an error that goes to the
        ' handler.
        lBC = CInt(Strings.Right(sDevice, 1))
        sIntType = VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "Interface", True)
        tmBarcode(lBC).bIs4600g = VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.bCOMcbool(VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "b.is.4600g", True))
        tmBarcode(lBC).bDecodeData = VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.bCOMcbool(VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "b.decode.data", True))
        Select Case sIntType
            Case VisualBasic6_Support.lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_INT_COM()
                tmBarcode(lBC).lIntType = lib_3enum10.InterfaceType.COM_Renamed
                ' Mid from position 4 drops the first three characters of the port value, so
                ' "COM3" gives port 3, which also indexes tmCOM.
                tmBarcode(lBC).lPort = CInt(Mid(VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "z.com.port|s.com.port", True), 4))
                p_GetComConfig(sDevice, "z.com.port", tmBarcode(lBC).lPort)
                ' Tags the COM slot for this port as a barcode input device.
                tmCOM(tmBarcode(lBC).lPort).lInputDevType = lib_3enum10.DeviceType.Barcode_Renamed
                tmBarcode(lBC).sRxSuffix = p_sGetCodedSequence(VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "s.rx.suffix", True))
            Case VisualBasic6_Support.lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_INT_DEBIT_PAD()
                tmBarcode(lBC).lIntType = lib_3enum10.InterfaceType.DebitPad
                tmBarcode(lBC).bDebitPadInitialized = False
            Case VisualBasic6_Support.lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_INT_PAC()
                ' The PAC choice is read from the custom-device section, not the scanner's own;
                ' when it is false, the scanner uses the custom section's COM port and serial
                ' settings.
                bBcIsPac = VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.bCOMcbool(VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(VisualBasic6_Support.lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_DEV_CUSTOM(), "b.is.pac", True))
                If bBcIsPac Then
                    tmBarcode(lBC).lIntType = lib_3enum10.InterfaceType.PacBarcode
                Else
                    tmBarcode(lBC).lIntType = lib_3enum10.InterfaceType.COM_Renamed
                    tmBarcode(lBC).lPort = CInt(Mid(VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(VisualBasic6_Support.lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_DEV_CUSTOM(), "z.com.port|s.com.port", True), 4))
                    p_GetComConfig(VisualBasic6_Support.lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_DEV_CUSTOM(), "z.com.port", tmBarcode(lBC).lPort)
                    tmCOM(tmBarcode(lBC).lPort).lInputDevType = lib_3enum10.DeviceType.Barcode_Renamed
                End If
                ' In both PAC sub-cases the receive suffix still comes from the scanner's own
                ' section.
                tmBarcode(lBC).sRxSuffix = p_sGetCodedSequence(VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "s.rx.suffix", True))
            Case VisualBasic6_Support.lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_INT_WEDGE()
                tmBarcode(lBC).lIntType = lib_3enum10.InterfaceType.Keyboard_Renamed
                tmBarcode(lBC).lShift = CInt(VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "z.keyboard.wedge|l.shift", True))
                tmBarcode(lBC).lKeycode = CInt(VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "z.keyboard.wedge|l.keycode", True))
            Case VisualBasic6_Support.lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_INT_OPOS()
                tmBarcode(lBC).lIntType = lib_3enum10.InterfaceType.OPOS_Renamed
                tmBarcode(lBC).sName = VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "z.opos|s.device.name", True)
                tmBarcode(lBC).sOPOSdescription = "Barcode scanner"
            Case VisualBasic6_Support.lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_INT_MULTIPLE_MONITOR()
                tmBarcode(lBC).lIntType = lib_3enum10.InterfaceType.SerialMultipleMonitor
        End Select
        ' Applies after every interface branch, including an unmatched interface string (which
        ' leaves lIntType as it was): a blank suffix defaults to vbCrLf.
        If Len(tmBarcode(lBC).sRxSuffix) = 0 Then
            tmBarcode(lBC).sRxSuffix = vbCrLf
        End If
        ' Set for any configured scanner, whatever its interface type.
        bmPacBarcodeExists = True
        bmNoDevices = False
        Exit Sub
' Logs the error, then Resume LeaveFast ends the method; fields already written stay, but
' bmPacBarcodeExists and bmNoDevices are not updated.
Err_Renamed:
        frmError.Warning("retCatapult20.p_GetBarcodeConfig", Err.Number, "Oops!")
        Resume LeaveFast
LeaveFast:
    End Sub

    Private Sub p_GetCashDrawerConfig(sDevice As String)
        Dim sIntType As String
        Dim lCD As Integer
        Dim bCdIsPac As Boolean
        Dim sShortName As String
        On Error GoTo Err_Renamed
        sShortName = VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "ShortName", False)
        sIntType = ""
        If Len(sShortName) = 0 Then
            Exit Sub
        End If
        lCD = CInt(Strings.Right(sDevice, 1))
        ' Only drawers 1 and 2 have slots; a section ending in, say, 3 is logged and ignored with
        ' no flags changed.
        If Not (lCD = 1) And Not (lCD = 2) Then
            p_LogMsg("p_GetCashDrawerConfig", lCD & ": unsupported drawer number.")
            Exit Sub
        End If
        tmCashDrawer(lCD).lDrawerNum = lCD
        ' -1 is written before the interface is read, so every accepted drawer starts from the
        ' same status whatever branch follows.
        tmCashDrawer(lCD).lStatus = -1
        sIntType = VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "Interface", True)
        Select Case sIntType
            Case VisualBasic6_Support.lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_INT_PAC()
                bCdIsPac = VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.bCOMcbool(VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(VisualBasic6_Support.lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_DEV_CUSTOM(), "b.is.pac", True))
                If bCdIsPac Then
                    tmCashDrawer(lCD).lIntType = lib_3enum10.InterfaceType.PacCashDrawer
                Else
                    tmCashDrawer(lCD).lIntType = lib_3enum10.InterfaceType.COM_Renamed
                    ' As for scanners, a non-PAC drawer under the PAC interface takes its port and
                    ' serial settings from the custom-device section, while its open sequence
                    ' still comes from the drawer's own section.
                    tmCashDrawer(lCD).lPort = VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(Mid(VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(VisualBasic6_Support.lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_DEV_CUSTOM(), "z.com.port|s.com.port", True), 4))
                    tmCashDrawer(lCD).sOpenSequence = p_sGetCodedSequence(VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "s.open.sequence", True))
                    p_GetComConfig(VisualBasic6_Support.lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_DEV_CUSTOM(), "z.com.port", tmCashDrawer(lCD).lPort)
                End If
            Case VisualBasic6_Support.lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_INT_COM()
                tmCashDrawer(lCD).lIntType = lib_3enum10.InterfaceType.COM_Renamed
                tmCashDrawer(lCD).lPort = CInt(Mid(VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "z.com.port|s.com.port", True), 4))
                tmCashDrawer(lCD).sOpenSequence = p_sGetCodedSequence(VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "s.open.sequence", True))
                p_GetComConfig(sDevice, "z.com.port", tmCashDrawer(lCD).lPort)
            Case VisualBasic6_Support.lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_INT_USB()
                tmCashDrawer(lCD).lIntType = lib_3enum10.InterfaceType.USB_Renamed
                tmCashDrawer(lCD).sOpenSequence = p_sGetCodedSequence(VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "s.open.sequence", True))
                tmCashDrawer(lCD).bHid = VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.bCOMcbool(VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "z.usb|b.hid", True))
                tmCashDrawer(lCD).oHid.lVendorId = VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "z.usb|l.hid.vendor.id", True))
                tmCashDrawer(lCD).oHid.lProductId = VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "z.usb|l.hid.product.id", True))
                ' For HID drawers the configured device name is optional; when it is blank and
                ' p_lHidGetDeviceList finds devices, the first listed entry is used, e.g. with two
                ' devices found, sDeviceList(1).
                If tmCashDrawer(lCD).bHid Then
                    tmCashDrawer(lCD).oHid.sDeviceName = VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "z.usb|s.hid.device.name", False)
                    tmCashDrawer(lCD).oHid.lDeviceCnt = p_lHidGetDeviceList(tmCashDrawer(lCD).oHid, tmCashDrawer(lCD).oHid.sDeviceList)
                    If Len(tmCashDrawer(lCD).oHid.sDeviceName) = 0 And tmCashDrawer(lCD).oHid.lDeviceCnt > 0 Then
                        tmCashDrawer(lCD).oHid.sDeviceName = tmCashDrawer(lCD).oHid.sDeviceList(1)
                    End If
                Else
                    ' A non-HID USB drawer keeps a device count of zero.
                    tmCashDrawer(lCD).oHid.lDeviceCnt = 0
                End If
            Case VisualBasic6_Support.lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_INT_OPOS()
                tmCashDrawer(lCD).lIntType = lib_3enum10.InterfaceType.OPOS_Renamed
                tmCashDrawer(lCD).sName = VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "z.opos|s.device.name", True)
                tmCashDrawer(lCD).sOPOSdescription = "Cash Drawer " & lCD
                tmCashDrawer(lCD).sOpenSequence = p_sGetCodedSequence(VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "s.open.sequence", True))
            Case VisualBasic6_Support.lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_INT_DAISY_CHAIN()
                tmCashDrawer(lCD).lIntType = lib_3enum10.InterfaceType.DaisyChainDrawer
                tmCashDrawer(lCD).sOpenSequence = p_sGetCodedSequence(VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "s.open.sequence", True))
            Case VisualBasic6_Support.lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_INT_MULTIPLE_MONITOR()
                tmCashDrawer(lCD).lIntType = lib_3enum10.InterfaceType.SerialMultipleMonitor
            Case VisualBasic6_Support.lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_INT_TCTIP()
                tmCashDrawer(lCD).lIntType = lib_3enum10.InterfaceType.TCTIP
                ' The TCP/IP address and port are kept as strings, while the buzz enable and kill
                ' values go through p_sGetCodedSequence like the open sequence.
                tmCashDrawer(lCD).sIpAddress = VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "z.tcpip|s.ip.address", True)
                tmCashDrawer(lCD).sPort = VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "z.tcpip|s.port", True)
                tmCashDrawer(lCD).sOpenSequence = p_sGetCodedSequence(VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "s.open.sequence", True))
                tmCashDrawer(lCD).sBuzzEnable = p_sGetCodedSequence(VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "s.buzz.enable", True))
                tmCashDrawer(lCD).sBuzzKill = p_sGetCodedSequence(VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "s.buzz.kill", True))
                tmCashDrawer(lCD).bBuzzEnabled = VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.bCOMcbool(VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "b.buzz.enabled", True))
                tmCashDrawer(lCD).lTcpConnectDelay = VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "z.tcpip|l.connect.delay", True))
        End Select
        ' Because of the range check above, any value other than 1 here is 2.
        If lCD = 1 Then
            bmPacCashOne = True
        Else
            bmPacCashTwo = True
        End If
        bmNoDevices = False
        Exit Sub
' Logs the error and leaves through LeaveFast, so the drawer's presence flag and bmNoDevices stay
' unchanged.
Err_Renamed:
        frmError.Warning("retCatapult20.p_GetCashDrawerConfig", Err.Number, "Oops!")
        Resume LeaveFast
LeaveFast:
    End Sub

End Class
