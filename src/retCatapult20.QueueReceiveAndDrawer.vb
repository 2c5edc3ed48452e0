Option Strict Off
Option Explicit On

Imports CodeArchitects.VB6Library
Imports CodeArchitects.VB6Library.Events
Imports CatEnum

' The control's own routines that the other parts call: the output queue drained by
' tmrQueueTimer, serial receive dispatch, barcode/magstripe hand-off, cash drawer open and
' status, BIN lookup and the pin pad download file.
Partial Public Class retCatapult20
    Inherits CodeArchitects.VB6Library.VB6UserControl

    ' Set after the first failed pin pad DisplayText warning, so a dead display is only logged after that.
    Private mbShowMsgBox As Boolean

    ' ESC/POS print commands for the graphics that p_ESCPOSgraphicDownloadFromMemory stores: the signature
    ' as a download graphic (key "  "), the receipt logos as NV graphics (keys "  " and "!!").
    Private Const ucESCPOSSignatureGraphic As String = ChrW(29) & "(L" & ChrW(6) & ChrW(0) & "0U  " & ChrW(1) & ChrW(1)
    Private Const ucESCPOSReceiptLogo1Graphic As String = ChrW(29) & "(L" & ChrW(6) & ChrW(0) & "0E  " & ChrW(1) & ChrW(1)
    Private Const ucESCPOSReceiptLogo2Graphic As String = ChrW(29) & "(L" & ChrW(6) & ChrW(0) & "0E!!" & ChrW(1) & ChrW(1)

    ' Raw bytes read per "62." download block (sent Base64 encoded, so each line stays text).
    Private Const lmPINPAD_DOWNLOAD_BLOCK As Integer = 512
    ' Record lengths of the version 1 and version 2 BIN files (see P_BINFILE_IO_T / P_BINFILE_V2_IO_T).
    Private Const lmBIN_V1_RECLEN As Integer = 42
    Private Const lmBIN_V2_RECLEN As Integer = 64

#Region " Output queue "

    ''' <summary>
    ''' Appends one item at the end of tmQueue (1-based; slot 0 unused) and starts the queue timer.
    ''' tmrQueueTimer_Timer takes the items off again through p_QueueRemove, first in first out.
    ''' </summary>
    Private Sub p_QueueAdd(ByVal lIntType As Integer, ByVal lPort As Integer, ByVal lDevType As Integer, ByVal iPacSelect As Short, ByVal sData As String)
        Try
            bmQueueBusy = True
            lmQueueCount = lmQueueCount + 1
            If tmQueue Is Nothing Then
                ReDim tmQueue(lmQueueCount)
            ElseIf UBound(tmQueue) < lmQueueCount Then
                ReDim Preserve tmQueue(lmQueueCount)
            End If
            With tmQueue(lmQueueCount)
                .lIntType = lIntType
                .lPort = lPort
                .lDevType = lDevType
                .iPacSelect = iPacSelect
                .sData = sData
            End With
            bmQueueBusy = False
            p_QueueTimerStart(1)
        Catch ex As Exception
            bmQueueBusy = False
            frmError.Warning("retCatapult20.p_QueueAdd", Err.Number, "Oops!")
        End Try
    End Sub

    ''' <summary>
    ''' Takes the next item off the queue into tQd. A pending cash drawer open (bmOpenCashDrawer,
    ''' set by p_OpenCashDrawer) goes first, ahead of everything queued. With nothing to take, tQd
    ''' comes back empty (lIntType 0), which the drain loop sends nowhere.
    ''' </summary>
    Private Sub p_QueueRemove(ByRef tQd As p_QUEUE_T)
        Dim lIdx As Integer
        Try
            tQd = New p_QUEUE_T
            tQd.sData = ""
            If bmOpenCashDrawer Then
                bmOpenCashDrawer = False
                tQd = tmOpenDrawerItem
                p_LogMsg("p_QueueRemove", "Opening cash drawer #" & imCashDrawerNumber)
                Exit Sub
            End If
            If lmQueueCount <= 0 Or tmQueue Is Nothing Then
                lmQueueCount = 0
                Exit Sub
            End If
            bmQueueBusy = True
            tQd = tmQueue(1)
            For lIdx = 1 To lmQueueCount - 1
                tmQueue(lIdx) = tmQueue(lIdx + 1)
            Next lIdx
            tmQueue(lmQueueCount) = New p_QUEUE_T
            lmQueueCount = lmQueueCount - 1
            bmQueueBusy = False
        Catch ex As Exception
            bmQueueBusy = False
            frmError.Warning("retCatapult20.p_QueueRemove", Err.Number, "Oops!")
        End Try
    End Sub

    ''' <summary>
    ''' Runs the queue timer every lInterval ms (at least 1: a VB6 timer with interval 0 never
    ''' fires). The flow simulation uses it to stretch the interval, so a running timer takes the
    ''' new value too.
    ''' </summary>
    Private Sub p_QueueTimerStart(ByVal lInterval As Integer)
        Try
            If lInterval < 1 Then lInterval = 1
            If tmrQueueTimer.Interval <> lInterval Then tmrQueueTimer.Interval = lInterval
            If Not tmrQueueTimer.Enabled Then tmrQueueTimer.Enabled = True
        Catch ex As Exception
            frmError.Warning("retCatapult20.p_QueueTimerStart", Err.Number, "Oops!")
        End Try
    End Sub

    Private Sub p_QueueTimerStop()
        Try
            tmrQueueTimer.Enabled = False
        Catch ex As Exception
            frmError.Warning("retCatapult20.p_QueueTimerStop", Err.Number, "Oops!")
        End Try
    End Sub

#End Region

#Region " Serial receive "

    ''' <summary>
    ''' All serial input (Comm_OnComm / MsComm_OnComm, and p_PacPortSelect with empty data to
    ''' pick up what is waiting on the PAC data port) lands here and goes to the device on the
    ''' port: the PAC box's selected reader, the reader named by the port's lInputDevType, then
    ''' the pin pad, scale, MICR and receipt printer by port number.
    ''' </summary>
    Private Sub p_Receive(ByRef Index As Short, ByVal sData As String)
        Dim lIdx As Integer
        Dim lInputDevType As Integer
        Try
            If Index <= 0 Then Exit Sub
            If Len(sData) = 0 Then
                If Index = tmPAC.lDataPort Then
                    If Comm(Index).PortOpen Then sData = Comm(Index).Input
                End If
                If Len(sData) = 0 Then Exit Sub
            End If
            p_LogMsg("p_Receive", "COM" & Index & " received: " & p_sIbmEftFormatForLog(sData))

            'PAC box: the data port carries whichever reader is armed (barcode goes before magstripe)
            If Index = tmPAC.lDataPort Then
                If bmMagstripeArmed Then
                    For lIdx = 1 To UBound(tmMagstripe)
                        If tmMagstripe(lIdx).lIntType = lib_3enum10.InterfaceType.PAC Then
                            p_ReceiveMagstripe(lIdx, sData)
                            Exit Sub
                        End If
                    Next lIdx
                End If
                If bmBarcodeArmed Then
                    For lIdx = 1 To UBound(tmBarcode)
                        If tmBarcode(lIdx).lIntType = lib_3enum10.InterfaceType.PacBarcode Then
                            p_ReceiveBarcode(lIdx, sData)
                            Exit Sub
                        End If
                    Next lIdx
                End If
            End If

            'the input device the port was configured for
            lInputDevType = 0
            If Not tmCOM Is Nothing Then
                If Index <= UBound(tmCOM) Then lInputDevType = tmCOM(Index).lInputDevType
            End If
            If lInputDevType = 0 And Not tmMSCOM Is Nothing Then
                If Index <= UBound(tmMSCOM) Then lInputDevType = tmMSCOM(Index).lInputDevType
            End If
            If lInputDevType = lib_3enum10.DeviceType.Barcode_Renamed Then
                For lIdx = 1 To UBound(tmBarcode)
                    If tmBarcode(lIdx).lPort = Index Then
                        p_ReceiveBarcode(lIdx, sData)
                        Exit Sub
                    End If
                Next lIdx
            ElseIf lInputDevType = cgINDEV_MAGSTRIPE Then
                For lIdx = 1 To UBound(tmMagstripe)
                    If tmMagstripe(lIdx).lPort = Index Then
                        p_ReceiveMagstripe(lIdx, sData)
                        Exit Sub
                    End If
                Next lIdx
            End If

            'output devices that answer on their own port
            If (tmPinPad.lIntType = lmINT_COM Or tmPinPad.lIntType = lmINT_MSCOM) And tmPinPad.lPort = Index Then
                p_IbmEftReceive(Index, sData)
            ElseIf tmScale.lIntType = lmINT_COM And tmScale.lPort = Index Then
                p_ReceiveScale(sData)
            ElseIf tmMicr.lIntType = lmINT_COM And tmMicr.lPort = Index Then
                p_ReceiveMicr(sData)
            ElseIf (tmRecPtr.lIntType = lmINT_COM Or tmRecPtr.lIntType = lmINT_MSCOM) And tmRecPtr.lPort = Index Then
                'status replies, and MICR data from a daisy-chained check reader
                p_ReceiveRecPtr(sData)
            Else
                p_LogMsg("p_Receive", "No device on COM" & Index & ", data dropped.")
            End If
        Catch ex As Exception
            frmError.Warning("retCatapult20.p_Receive", Err.Number, "Oops!")
        End Try
    End Sub

    ''' <summary>
    ''' Collects barcode input for reader lIndex until its suffix (s.rx.suffix, CR LF by default)
    ''' arrives, then raises BarcodeReceived with the data before the suffix. A receive error on
    ''' the port throws the scan away with a Bonk. The reader stays armed; an OPOS scanner has its
    ''' data events turned back on, since OPOS turns them off on every delivery.
    ''' </summary>
    Private Sub p_ReceiveBarcode(ByVal lIndex As Integer, ByVal sData As String)
        Dim sSuffix As String
        Dim sBarcode As String
        Dim lPos As Integer
        Try
            If lIndex < 1 Or lIndex > UBound(tmBarcode) Then Exit Sub
            With tmBarcode(lIndex)
                sSuffix = .sRxSuffix
                If Len(sSuffix) = 0 Then sSuffix = vbCrLf
                .sRxBarcode = .sRxBarcode & sData
                lPos = InStr(.sRxBarcode, sSuffix)
                If lPos = 0 Then Exit Sub

                sBarcode = Strings.Left(.sRxBarcode, lPos - 1)
                .sRxBarcode = ""
                If .bRxBarcodeError Then
                    .bRxBarcodeError = False
                    p_LogMsg("p_ReceiveBarcode", "Rx error, tossing barcode (" & sBarcode & ").")
                    Bonk()
                    Exit Sub
                End If
            End With
            smBarcode = sBarcode
            p_LogMsg("p_ReceiveBarcode", "Barcode = " & sBarcode)
            bmRaisingEvent = True
            VB6ByrefStringEventDispatcher.Raise(Me, "BarcodeReceived", smBarcode)
            bmRaisingEvent = False
            If bmBarcodeArmed And tmBarcode(lIndex).lIntType = lmINT_OPOS Then
                OPOSBarcode.DataEventEnabled = True
            End If
        Catch ex As Exception
            bmRaisingEvent = False
            DoErrorEventDispatcher.Raise(Me, "DoError", smCTL_NAME, Err.Number, "p_ReceiveBarcode: " & Err.Description)
        End Try
    End Sub

    ''' <summary>
    ''' A barcode that carries pen data rather than a label: a signature arrives as binary
    ''' (a NUL or bytes above 127) or far longer than any label a scanner reads.
    ''' </summary>
    Private Function p_bBarcodeIsSignature(ByVal sData As String) As Boolean
        Dim lIdx As Integer
        Dim lChar As Integer
        p_bBarcodeIsSignature = False
        Try
            If Len(sData) = 0 Then Exit Function
            If Len(sData) > 2000 Then
                p_bBarcodeIsSignature = True
                Exit Function
            End If
            For lIdx = 1 To Len(sData)
                lChar = AscW(Mid(sData, lIdx, 1))
                If lChar = 0 Or lChar > 127 Then
                    p_bBarcodeIsSignature = True
                    Exit Function
                End If
            Next lIdx
        Catch ex As Exception
            frmError.Warning("retCatapult20.p_bBarcodeIsSignature", Err.Number, "Oops!")
        End Try
    End Function

    ''' <summary>
    ''' Hands the card read by the pin pad (the stored "23." reply) to the host: MagstripeReceived
    ''' with the card data p_sExtractCardNumFromMsg23 makes of it, then MagstripeTrackData with the
    ''' three raw tracks. An unreadable reply asks the customer to swipe again.
    ''' </summary>
    Private Sub p_RaiseMagstripeReceived()
        Dim sCard As String
        Dim sTrack1 As String
        Dim sTrack2 As String
        Dim sTrack3 As String
        Try
            sCard = p_sExtractCardNumFromMsg23(smIbmEftMessage23)
            smIbmEftMessage23 = ""
            If Len(sCard) = 0 Then
                p_LogMsg("p_RaiseMagstripeReceived", "No card data in the pin pad read.")
                If bmPinpadMagstripeArmed Then
                    p_IbmEftSend("23.Read failed, " & LCase$(smPinpadMagstripeMessage) & " again." & smIbmEftMessage23Parms, False)
                End If
                Exit Sub
            End If
            smMagstripe = sCard
            sTrack1 = smOposPinPadTrack1Data
            sTrack2 = smOposPinPadTrack2Data
            sTrack3 = smOposPinPadTrack3Data
            bmRaisingEvent = True
            VB6ByrefStringEventDispatcher.Raise(Me, "MagstripeReceived", smMagstripe)
            MagstripeTrackDataEventDispatcher.Raise(Me, "MagstripeTrackData", sTrack1, sTrack2, sTrack3)
            bmRaisingEvent = False
        Catch ex As Exception
            bmRaisingEvent = False
            frmError.Warning("retCatapult20.p_RaiseMagstripeReceived", Err.Number, "Oops!")
        End Try
    End Sub

    ''' <summary>
    ''' Tells the host which device stopped taking output (PrinterStalled): the device type is the
    ''' queue item's lDevType, the name its configured LONGNAME, else the port.
    ''' </summary>
    Private Sub p_RaiseDeviceStalledEvent(ByRef tQueItem As p_QUEUE_T)
        Dim lDevType As eretDevType
        Dim sDevName As String
        Try
            lDevType = CType(tQueItem.lDevType, eretDevType)
            sDevName = sLongName(lDevType, 1)
            If Len(sDevName) = 0 Then
                If tQueItem.lIntType = lmINT_LPT Then
                    sDevName = "LPT" & tQueItem.lPort
                Else
                    sDevName = "COM" & tQueItem.lPort
                End If
            End If
            p_LogMsg("p_RaiseDeviceStalledEvent", sDevName & " is stalled.")
            bmRaisingEvent = True
            PrinterStalledEventDispatcher.Raise(Me, "PrinterStalled", lDevType, sDevName)
            bmRaisingEvent = False
        Catch ex As Exception
            bmRaisingEvent = False
            frmError.Warning("retCatapult20.p_RaiseDeviceStalledEvent", Err.Number, "Oops!")
        End Try
    End Sub

#End Region

#Region " Cash drawer "

    ''' <summary>
    ''' Opens cash drawer 1 or 2 through whatever interface it is configured on. Drawers other than
    ''' 1 and 2 raise DoError; a disabled control or drawer does nothing.
    ''' </summary>
    Public Sub OpenCashDrawer(Optional ByVal lDrawerNumber As Integer = 1)
        Try
            If lDrawerNumber <> 1 And lDrawerNumber <> 2 Then
                DoErrorEventDispatcher.Raise(Me, "DoError", smCTL_NAME, eretErrCode.lgErrInvalidParm, "OpenCashDrawer: lDrawerNumber ( " & CStr(lDrawerNumber) & " ) is invalid.")
                Exit Sub
            End If
            If Not bmEnabled Then Exit Sub
            If Not bCashDrawerEnabled(lDrawerNumber) Then Exit Sub
            p_OpenCashDrawer(lDrawerNumber)
        Catch ex As Exception
            DoErrorEventDispatcher.Raise(Me, "DoError", smCTL_NAME, Err.Number, "OpenCashDrawer: " & Err.Description)
        End Try
    End Sub

    ''' <summary>
    ''' On screen the frmVirtual panel shows the drawer open; TCP/IP drawers get s.open.sequence
    ''' over their own connection; OPOS drawers are told to open. Serial, PAC and USB drawers get a
    ''' queue item that jumps the queue (bmOpenCashDrawer): PAC selects the drawer port, serial
    ''' and USB send s.open.sequence. A daisy-chained drawer is kicked through the receipt printer.
    ''' </summary>
    Private Sub p_OpenCashDrawer(ByVal lDrawerNumber As Integer)
        Try
            p_LogMsg("p_OpenCashDrawer", "Opening cash drawer #" & lDrawerNumber & ", interface " & tmCashDrawer(lDrawerNumber).lIntType)
            imCashDrawerNumber = CShort(lDrawerNumber)
            tmOpenDrawerItem = New p_QUEUE_T
            With tmOpenDrawerItem
                .lDevType = lDrawerNumber
                If lDrawerNumber = 1 Then
                    .iPacSelect = imSELECT_CASH_DRAWER_ONE
                Else
                    .iPacSelect = imSELECT_CASH_DRAWER_TWO
                End If
                .sData = tmCashDrawer(lDrawerNumber).sOpenSequence
                .lPort = tmCashDrawer(lDrawerNumber).lPort
            End With

            Select Case tmCashDrawer(lDrawerNumber).lIntType
                Case lmINT_MULTIPLE_MONITOR
                    frmVirtual.OpenCashDrawer()
                    tmCashDrawer(lDrawerNumber).lStatus = lmCASH_DRAWER_OPEN_STATUS_OPEN
                Case lmINT_TCPIP
                    p_OpenCashDrawerTcpip(lDrawerNumber)
                Case lmINT_OPOS
                    CObj(OPOSCashDrawer(lDrawerNumber)).OpenDrawer()
                Case lmINT_RECPTR
                    If Len(tmOpenDrawerItem.sData) > 0 Then p_RecPtrQueue(tmOpenDrawerItem.sData)
                Case lmINT_PAC
                    tmOpenDrawerItem.lIntType = lmINT_PAC
                    tmOpenDrawerItem.lPort = tmPAC.lDataPort
                    tmOpenDrawerItem.sData = ""
                    bmOpenCashDrawer = True
                Case lmINT_COM, lmINT_USB
                    If Len(tmOpenDrawerItem.sData) = 0 Then
                        p_LogMsg("p_OpenCashDrawer", "No s.open.sequence for cash drawer #" & lDrawerNumber)
                        Exit Sub
                    End If
                    tmOpenDrawerItem.lIntType = tmCashDrawer(lDrawerNumber).lIntType
                    bmOpenCashDrawer = True
                Case Else
                    p_LogMsg("p_OpenCashDrawer", "Cash drawer #" & lDrawerNumber & " is not configured.")
            End Select
            If bmOpenCashDrawer Then p_QueueTimerStart(1)
        Catch ex As Exception
            frmError.Warning("retCatapult20.p_OpenCashDrawer", Err.Number, "Oops!")
        End Try
    End Sub

    ''' <summary>
    ''' The Close button of frmVirtual's cash drawer panel: the on-screen drawers are shut.
    ''' </summary>
    Friend Sub VirtualCashDrawerClosed()
        If tmCashDrawer(1).lIntType = lmINT_MULTIPLE_MONITOR Then tmCashDrawer(1).lStatus = lmCASH_DRAWER_OPEN_STATUS_CLOSED
        If tmCashDrawer(2).lIntType = lmINT_MULTIPLE_MONITOR Then tmCashDrawer(2).lStatus = lmCASH_DRAWER_OPEN_STATUS_CLOSED
    End Sub

    ''' <summary>
    ''' Status report of a USB (HID) drawer: the first byte after the report id (or the only
    ''' byte) has bit 0 set while the drawer is open. The status bCashDrawerOpen reports follows.
    ''' </summary>
    Private Sub p_ReceiveCashDrawer(ByVal lDrawerNumber As Integer, ByVal sData As String)
        Dim lStatus As Integer
        Dim lByte As Integer
        Try
            If lDrawerNumber <> 1 And lDrawerNumber <> 2 Then Exit Sub
            If Len(sData) = 0 Then Exit Sub
            If Len(sData) > 1 Then
                lByte = Asc(Mid(sData, 2, 1))
            Else
                lByte = Asc(sData)
            End If
            If (lByte And 1) = 1 Then
                lStatus = lmCASH_DRAWER_OPEN_STATUS_OPEN
            Else
                lStatus = lmCASH_DRAWER_OPEN_STATUS_CLOSED
            End If
            If tmCashDrawer(lDrawerNumber).lStatus <> lStatus Then
                p_LogMsg("p_ReceiveCashDrawer", "Cash drawer #" & lDrawerNumber & " status " & tmCashDrawer(lDrawerNumber).lStatus & " -> " & lStatus)
                tmCashDrawer(lDrawerNumber).lStatus = lStatus
            End If
        Catch ex As Exception
            frmError.Warning("retCatapult20.p_ReceiveCashDrawer", Err.Number, "Oops!")
        End Try
    End Sub

#End Region

#Region " BIN lookup "

    ''' <summary>
    ''' Looks the card's leading digits up in the local BIN file of the selected version and sets
    ''' bmBinLookupDebit / Ebt / Fsa. Version 1 (debit_bin) lists debit BINs only; version 2
    ''' (3bin20) lists ranges with a type, and EBT or FSA ranges count only where the host turned
    ''' them on (PinPadBinLookupVer2). True when the card matched any of them.
    ''' </summary>
    Private Function p_bBinLookup(ByVal sAccount As String) As Boolean
        Dim sFilespec As String
        Dim xFile() As Byte
        Dim lRec As Integer
        Dim lPos As Integer
        Dim lLen As Integer
        Dim sPan As String = ""
        Dim sLow As String
        Dim sHigh As String
        Dim sType As String
        Dim oIo1 As New P_BINFILE_IO_T(True)
        Dim oRec1 As P_BINFILE_T
        Dim oIo2 As New P_BINFILE_V2_IO_T(True)
        Dim oRec2 As P_BINFILE_V2_T

        p_bBinLookup = False
        Try
            bmBinLookupDebit = False
            bmBinLookupEbt = False
            bmBinLookupFsa = False

            'the account's leading digits only
            For lPos = 1 To Len(sAccount)
                If Not Char.IsDigit(Mid(sAccount, lPos, 1), 0) Then Exit For
                sPan = sPan & Mid(sAccount, lPos, 1)
            Next lPos
            If Len(sPan) = 0 Then Exit Function

            If tmPinPad.lBinLookupVer = 2 Then
                sFilespec = VisualBasic6_Support.lib_3libbase_clsBaseFILE_DefInstance.sCOMfileAddPath(VisualBasic6_Support.lib_3libbase_clsBaseINI_DefInstance.sINIsysGetDirectory(VisualBasic6_Support.lib_3enum10_clsINIconst_DefInstance.sgINIDIR_DATA(), False, False), smBIN_FILE_LOCAL_NAME_V2, "\", False)
            Else
                sFilespec = VisualBasic6_Support.lib_3libbase_clsBaseFILE_DefInstance.sCOMfileAddPath(VisualBasic6_Support.lib_3libbase_clsBaseINI_DefInstance.sINIsysGetDirectory(VisualBasic6_Support.lib_3enum10_clsINIconst_DefInstance.sgINIDIR_DATA(), False, False), smBIN_FILE_LOCAL_NAME, "\", False)
            End If
            If Not System.IO.File.Exists(sFilespec) Then
                p_LogMsg("p_bBinLookup", "BIN file not found: " & sFilespec)
                Exit Function
            End If
            xFile = System.IO.File.ReadAllBytes(sFilespec)

            If tmPinPad.lBinLookupVer = 2 Then
                For lRec = 0 To (UBound(xFile) + 1) \ lmBIN_V2_RECLEN - 1
                    lPos = lRec * lmBIN_V2_RECLEN
                    Array.Copy(xFile, lPos, oIo2.xBinLow, 0, 19)
                    Array.Copy(xFile, lPos + 19, oIo2.xBinHi, 0, 19)
                    Array.Copy(xFile, lPos + 38, oIo2.xType, 0, 3)
                    Array.Copy(xFile, lPos + 41, oIo2.xPanLen, 0, 2)
                    p_MoveBinIoToRecV2(oIo2, oRec2)
                    sLow = Trim(oRec2.sBinLow)
                    sHigh = Trim(oRec2.sBinHi)
                    If Len(sHigh) = 0 Then sHigh = sLow
                    If Len(sLow) = 0 Or Len(sPan) < Len(sLow) Then Continue For
                    If Strings.Left(sPan, Len(sLow)) < sLow Then Continue For
                    If Strings.Left(sPan, Len(sHigh)) > sHigh Then Continue For
                    lLen = Val(oRec2.sPanLen)
                    If lLen > 0 And lLen <> Len(sPan) Then Continue For
                    sType = UCase(Trim(oRec2.sType))
                    If Strings.Left(sType, 1) = "E" Then
                        If tmPinPad.sBinLookupEbt = "Y" Then bmBinLookupEbt = True
                    ElseIf Strings.Left(sType, 1) = "F" Or Strings.Left(sType, 1) = "H" Then
                        If tmPinPad.sBinLookupFsa = "Y" Then bmBinLookupFsa = True
                    Else
                        bmBinLookupDebit = True
                    End If
                Next lRec
            Else
                For lRec = 0 To (UBound(xFile) + 1) \ lmBIN_V1_RECLEN - 1
                    lPos = lRec * lmBIN_V1_RECLEN
                    Array.Copy(xFile, lPos, oIo1.xBinLen, 0, 2)
                    Array.Copy(xFile, lPos + 2, oIo1.xBin, 0, 19)
                    p_MoveBinIoToRecV1(oIo1, oRec1)
                    sLow = Trim(oRec1.sBin)
                    lLen = Val(oRec1.sBinLen)
                    If lLen <= 0 Or lLen > Len(sLow) Then lLen = Len(sLow)
                    If lLen = 0 Or Len(sPan) < lLen Then Continue For
                    If Strings.Left(sPan, lLen) = Strings.Left(sLow, lLen) Then
                        bmBinLookupDebit = True
                        Exit For
                    End If
                Next lRec
            End If

            p_bBinLookup = bmBinLookupDebit Or bmBinLookupEbt Or bmBinLookupFsa
            p_LogMsg("p_bBinLookup", "Debit = " & bmBinLookupDebit & ", EBT = " & bmBinLookupEbt & ", FSA = " & bmBinLookupFsa)
        Catch ex As Exception
            frmError.Warning("retCatapult20.p_bBinLookup", Err.Number, "Oops!")
        End Try
    End Function

#End Region

#Region " Pin pad download file "

    ''' <summary>
    ''' Builds the download file (smPinpadDownloadFile) that the "62." replies walk through, one
    ''' line per block: "62." + "1" while more blocks of the same file follow, "0" on its last
    ''' block + the name the pad stores it under + FS + the block's bytes Base64 encoded.
    ''' sFileNames(i) names sInFiles(i) on the pad (its own file name when empty). With bPgzCheck
    ''' a .pgz package must really be gzip data. Signed files go as they are; the caller ends a
    ''' signed download with "97.". Sets lmPinpadDownloadBLockCnt; False when a file is missing,
    ''' unreadable or empty, or nothing was given.
    ''' </summary>
    Private Function p_bPinpadCreateDownloadFile(ByRef sInFiles() As String, ByRef sFileNames() As String, ByVal bSignedFiles As Boolean, ByVal bPgzCheck As Boolean) As Boolean
        Dim oWriter As System.IO.StreamWriter = Nothing
        Dim xData() As Byte
        Dim lIdx As Integer
        Dim lPos As Integer
        Dim lLen As Integer
        Dim sName As String
        Dim sMore As String

        p_bPinpadCreateDownloadFile = False
        Try
            lmPinpadDownloadBLockCnt = 0
            If sInFiles Is Nothing Then Exit Function
            smPinpadDownloadFile = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "3ppdl" & CStr(GetTickCount()) & ".tmp")
            oWriter = New System.IO.StreamWriter(smPinpadDownloadFile, False, System.Text.Encoding.GetEncoding(28591))
            oWriter.NewLine = vbCrLf

            For lIdx = LBound(sInFiles) To UBound(sInFiles)
                If Len(Trim(sInFiles(lIdx))) = 0 Then Continue For
                If Not System.IO.File.Exists(sInFiles(lIdx)) Then
                    frmError.Warning("retCatapult20.p_bPinpadCreateDownloadFile", -1, "Download file not found: " & sInFiles(lIdx))
                    Exit Function
                End If
                sName = ""
                If Not sFileNames Is Nothing Then
                    If lIdx >= LBound(sFileNames) And lIdx <= UBound(sFileNames) Then sName = Trim(sFileNames(lIdx))
                End If
                If Len(sName) = 0 Then sName = System.IO.Path.GetFileName(sInFiles(lIdx))
                xData = System.IO.File.ReadAllBytes(sInFiles(lIdx))
                If xData.Length = 0 Then
                    frmError.Warning("retCatapult20.p_bPinpadCreateDownloadFile", -1, "Download file is empty: " & sInFiles(lIdx))
                    Exit Function
                End If
                If bPgzCheck And LCase(Strings.Right(sName, 4)) = ".pgz" Then
                    If xData.Length < 2 OrElse xData(0) <> &H1F OrElse xData(1) <> &H8B Then
                        frmError.Warning("retCatapult20.p_bPinpadCreateDownloadFile", -1, "Not a valid package: " & sInFiles(lIdx))
                        Exit Function
                    End If
                End If
                p_LogMsg("p_bPinpadCreateDownloadFile", "Adding " & sInFiles(lIdx) & " as " & sName & IIf(bSignedFiles, " (signed)", ""))
                lPos = 0
                Do While lPos < xData.Length
                    lLen = xData.Length - lPos
                    If lLen > lmPINPAD_DOWNLOAD_BLOCK Then lLen = lmPINPAD_DOWNLOAD_BLOCK
                    If lPos + lLen < xData.Length Then sMore = "1" Else sMore = "0"
                    oWriter.WriteLine("62." & sMore & sName & Chr(lmCC_FS) & Convert.ToBase64String(xData, lPos, lLen))
                    lmPinpadDownloadBLockCnt = lmPinpadDownloadBLockCnt + 1
                    lPos = lPos + lLen
                Loop
            Next lIdx
            oWriter.Close()
            oWriter = Nothing

            p_bPinpadCreateDownloadFile = (lmPinpadDownloadBLockCnt > 0)
        Catch ex As Exception
            frmError.Warning("retCatapult20.p_bPinpadCreateDownloadFile", Err.Number, "Oops!")
        Finally
            If Not oWriter Is Nothing Then oWriter.Close()
        End Try
    End Function

#End Region

#Region " Structure set-up "

    Partial Friend Structure P_HID_T
        Public Sub InitializeUDT()
            ReDim xOutputData(7)
            ReDim sDeviceList(1)
            sDeviceName = ""
        End Sub
    End Structure

    Partial Friend Structure P_CASH_DRAWER_T
        Public Sub InitializeUDT()
            oHid = New P_HID_T(True)
            lStatus = -1
            sName = ""
            sOpenSequence = ""
            sOPOSdescription = ""
            sIpAddress = ""
            sPort = ""
            sTcpState = "disconnected"
            sBuzzEnable = ""
            sBuzzKill = ""
        End Sub
    End Structure

    Partial Friend Structure P_RECPTR_T
        Public Sub InitializeUDT()
            oHid = New P_HID_T(True)
            ReDim sGraphicNames(0)
            ReDim bBitmapsAreSet(2)
            hUsb = -1
            sName = ""
            sDevPath = ""
            sControlLanguage = ""
            sOPOSdescription = ""
            sSpooledData = ""
            sShortName = ""
            sGraphicChars = ""
        End Sub
    End Structure

#End Region

End Class
