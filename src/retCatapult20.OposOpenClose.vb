' Opens, claims, configures and closes the OPOS peripherals driven by this control. It also opens
' a cash drawer over TCP/IP and builds the PIN pad authorization message. Most open routines run
' the same chain: p_bOposOpen, then p_bOposClaim, then device-specific property setup, and Close
' on the device object when the claim fails. Each close routine releases a held claim and then
' calls p_bOposClose with the device's configured description. Some device objects are shared:
' OPOSMSR serves both the standalone magstripe and the PIN pad, and OPOSBarcode serves both the
' scanner and signature capture, so their open and close routines affect each other. Every routine
' catches exceptions and reports Err.Number through frmError.Warning instead of letting them
' propagate.
Option Strict Off
Option Explicit On

Imports CodeArchitects.VB6Library

Partial Public Class retCatapult20
    Inherits CodeArchitects.VB6Library.VB6UserControl

    ''' <summary>
    ''' Logs the request, connects to drawer lDrawerNumber, sends that drawer's configured
    ''' sOpenSequence and disconnects, all within one call.
    ''' </summary>
    Private Sub p_OpenCashDrawerTcpip(ByVal lDrawerNumber As Integer)
        Try
            Call p_LogMsg("p_OpenCashDrawerTcpip", "Opening cash drawer #" & CStr(lDrawerNumber))

            ' If the connection fails, the routine returns without sending anything and without
            ' calling disconnect.
            If Not p_bTcpCashDrawerConnect(lDrawerNumber) Then
                Exit Sub
            End If

            p_TcpCashDrawerSend(lDrawerNumber, tmCashDrawer(lDrawerNumber).sOpenSequence)
            p_TcpCashDrawerDisconnect(lDrawerNumber)
        Catch ex As Exception
            frmError.Warning("retCatapult20.p_OpenCashDrawerTcpip", Err.Number, "Oops!")
        End Try
    End Sub

    ''' <summary>
    ''' Only the single OPOSBarcode object exists, so lIdx only chooses which tmBarcode record
    ''' supplies the description passed to p_bOposClose.
    ''' </summary>
    Private Sub p_OposCloseBarcode(ByRef lIdx As Integer)
        Try
            ' The claim is released before closing, keeping OPOS's claim/release pairing with
            ' p_bOposClaim in the open routines.
            If OPOSBarcode.Claimed Then
                OPOSBarcode.ReleaseDevice()
            End If
            p_bOposClose(OPOSBarcode, tmBarcode(lIdx).sOPOSdescription)
        Catch ex As Exception
            frmError.Warning("retCatapult20.p_OposCloseBarcode", Err.Number, "Oops!")
        End Try
    End Sub
    ''' <summary>
    ''' Unlike the barcode, each cash drawer has its own object in OPOSCashDrawer, indexed by the
    ''' same lIdx as its tmCashDrawer record.
    ''' </summary>
    Private Sub p_OposCloseCashDrawer(ByRef lIdx As Integer)
        Try
            If OPOSCashDrawer(lIdx).Claimed Then
                OPOSCashDrawer(lIdx).ReleaseDevice()
            End If
            p_bOposClose(OPOSCashDrawer(lIdx), tmCashDrawer(lIdx).sOPOSdescription)
        Catch ex As Exception
            frmError.Warning("retCatapult20.p_OposCloseCashDrawer", Err.Number, "Oops!")
        End Try
    End Sub
    Private Sub p_OposCloseCustDisp()
        Try
            If OPOSCustDisp.Claimed Then
                OPOSCustDisp.ReleaseDevice()
            End If
            p_bOposClose(OPOSCustDisp, tmCustDisp.sOPOSdescription)
        Catch ex As Exception
            frmError.Warning("retCatapult20.p_OposCloseCustDisp", Err.Number, "Oops!")
        End Try
    End Sub
    ''' <summary>
    ''' Uses only the first tmMagstripe record. OPOSMSR is also the PIN pad's magstripe, so this
    ''' closes that device as well.
    ''' </summary>
    Private Sub p_OposCloseMagstripe()
        Try
            If OPOSMSR.Claimed Then
                OPOSMSR.ReleaseDevice()
            End If
            p_bOposClose(OPOSMSR, tmMagstripe(1).sOPOSdescription)
        Catch ex As Exception
            frmError.Warning("retCatapult20.p_OposCloseMagstripe", Err.Number, "Oops!")
        End Try
    End Sub
    Private Sub p_OposCloseMicr()
        Try
            If OPOSMICR.Claimed Then
                OPOSMICR.ReleaseDevice()
            End If
            p_bOposClose(OPOSMICR, tmMicr.sOPOSdescription)
        Catch ex As Exception
            frmError.Warning("retCatapult20.p_OposCloseMicr", Err.Number, "Oops!")
        End Try
    End Sub
    ''' <summary>
    ''' Closes the three logical devices opened by p_OposOpenPinPad: keypad, PIN pad and magstripe.
    ''' All three use tmPinPad's description. The keypad is closed without a claim check.
    ''' </summary>
    Private Sub p_OposClosePinPad()
        Try
            'KEYPAD
            p_bOposClose(IVICMForm, tmPinPad.sOPOSdescription)
            ''PIN PAD
            If OPOSPinPad.Claimed Then
                OPOSPinPad.ReleaseDevice()
            End If
            p_bOposClose(OPOSPinPad, tmPinPad.sOPOSdescription)
            'MAGSTRIPE
            If OPOSMSR.Claimed Then
                OPOSMSR.ReleaseDevice()
            End If
            ' OPOSMSR is the same object used by p_OposOpenMagstripe, so closing the PIN pad also
            ' closes a standalone magstripe opened there.
            p_bOposClose(OPOSMSR, tmPinPad.sOPOSdescription)
        Catch ex As Exception
            frmError.Warning("retCatapult20.p_OposClosePinPad", Err.Number, "Oops!")
        End Try
    End Sub
    Private Sub p_OposClosePrinter()
        Try
            If OPOSPrinter.Claimed Then
                OPOSPrinter.ReleaseDevice()
            End If
            p_bOposClose(OPOSPrinter, tmRecPtr.sOPOSdescription)
        Catch ex As Exception
            frmError.Warning("retCatapult20.p_OposClosePrinter", Err.Number, "Oops!")
        End Try
    End Sub
    Private Sub p_OposCloseScale()
        Try
            If OPOSScale.Claimed Then
                OPOSScale.ReleaseDevice()
            End If
            p_bOposClose(OPOSScale, tmScale.sOPOSdescription)
        Catch ex As Exception
            frmError.Warning("retCatapult20.p_OposCloseScale", Err.Number, "Oops!")
        End Try
    End Sub

    ''' <summary>
    ''' When either signature-capture record is flagged as a barcode device, p_OposOpenSigCap may
    ''' already have opened and claimed OPOSBarcode. In that case ilOpened starts True and the open
    ''' is skipped. For example, if tmSigCap(1).bSigIsBarcode is True and OPOSBarcode.Claimed is
    ''' True, the code goes straight to claim, DecodeData and disable. The `Or` evaluates both
    ''' operands, so records 1 and 2 must both exist.
    ''' </summary>
    Private Sub p_OposOpenBarcode(ByRef lIdx As Integer)
        Dim ilRet As Short
        Dim llErr As Integer
        Dim ilOpened As Boolean
        Try
            'Phase II device handling
            If tmSigCap(1).bSigIsBarcode Or tmSigCap(2).bSigIsBarcode Then
                ilOpened = OPOSBarcode.Claimed
            End If
            If Not ilOpened Then
                ilOpened = p_bOposOpen(OPOSBarcode, tmBarcode(lIdx).sName, tmBarcode(lIdx).sOPOSdescription)
            End If
            If ilOpened Then
                If p_bOposClaim(OPOSBarcode, tmBarcode(lIdx).sOPOSdescription) Then
                    ' DecodeData is only ever turned on here. A False setting leaves whatever
                    ' value the device already had.
                    If tmBarcode(lIdx).bDecodeData Then
                        OPOSBarcode.DecodeData = True
                    End If
                    ' The scanner is left claimed but disabled, so it delivers no data until other
                    ' code enables it.
                    OPOSBarcode.DeviceEnabled = False
                Else
                    ' A failed claim closes the device so that it is not left open but unclaimed.
                    OPOSBarcode.Close()
                End If
            End If
        Catch ex As Exception
            ilRet = Err.Number
            frmError.Warning("retCatapult20.p_OposOpenBarcode", ilRet, "Oops!")
        End Try
    End Sub
    ''' <summary>
    ''' The drawer is enabled right after the claim, so it is ready for use as soon as this returns.
    ''' </summary>
    Private Sub p_OposOpenCashDrawer(ByRef lIdx As Integer)
        Dim ilRet As Short
        Dim llErr As Integer
        Try
            If p_bOposOpen(OPOSCashDrawer(lIdx), tmCashDrawer(lIdx).sName, tmCashDrawer(lIdx).sOPOSdescription) Then
                If p_bOposClaim(OPOSCashDrawer(lIdx), tmCashDrawer(lIdx).sOPOSdescription) Then
                    OPOSCashDrawer(lIdx).DeviceEnabled = True
                Else
                    OPOSCashDrawer(lIdx).Close()
                End If
            End If
        Catch ex As Exception
            ilRet = Err.Number
            frmError.Warning("retCatapult20.p_OposOpenCashDrawer", ilRet, "Oops!")
        End Try
    End Sub
    Private Sub p_OposOpenCustDisp()
        Dim ilRet As Short
        Dim llErr As Integer
        Try
            If p_bOposOpen(OPOSCustDisp, tmCustDisp.sName, tmCustDisp.sOPOSdescription) Then
                If p_bOposClaim(OPOSCustDisp, tmCustDisp.sOPOSdescription) Then
                    OPOSCustDisp.DeviceEnabled = True
                    ' Marquee type and inter-character wait are reset to 0 after enabling, so text
                    ' written to the display starts from these settings.
                    OPOSCustDisp.MarqueeType = 0
                    OPOSCustDisp.InterCharacterWait = 0
                Else
                    OPOSCustDisp.Close()
                End If
            End If
        Catch ex As Exception
            ilRet = Err.Number
            frmError.Warning("retCatapult20.p_OposOpenCustDisp", ilRet, "Oops!")
        End Try
    End Sub
    ''' <summary>
    ''' Opens with the first tmMagstripe record and leaves the reader claimed but disabled with data
    ''' events off. Reading must be turned on elsewhere.
    ''' </summary>
    Private Sub p_OposOpenMagstripe()
        Dim ilRet As Short
        Dim llErr As Integer
        Try
            If p_bOposOpen(OPOSMSR, tmMagstripe(1).sName, tmMagstripe(1).sOPOSdescription) Then
                If p_bOposClaim(OPOSMSR, tmMagstripe(1).sOPOSdescription) Then
                    OPOSMSR.DataEventEnabled = False
                    OPOSMSR.DeviceEnabled = False
                Else
                    OPOSMSR.Close()
                End If
            End If
        Catch ex As Exception
            ilRet = Err.Number
            frmError.Warning("retCatapult20.p_OposOpenMagstripe", ilRet, "Oops!")
        End Try
    End Sub
    ''' <summary>
    ''' The MICR is claimed and left disabled, in the same way as the scanner.
    ''' </summary>
    Private Sub p_OposOpenMicr()
        Dim ilRet As Short
        Dim llErr As Integer
        Try
            If p_bOposOpen(OPOSMICR, tmMicr.sName, tmMicr.sOPOSdescription) Then
                If p_bOposClaim(OPOSMICR, tmMicr.sOPOSdescription) Then
                    OPOSMICR.DeviceEnabled = False
                Else
                    OPOSMICR.Close()
                End If
            End If
        Catch ex As Exception
            ilRet = Err.Number
            frmError.Warning("retCatapult20.p_OposOpenMicr", ilRet, "Oops!")
        End Try
    End Sub
    ''' <summary>
    ''' Opens the keypad (IVICMForm), the PIN pad and the magstripe in that order, all with
    ''' tmPinPad's name and description. A claim failure at any stage calls p_OposClosePinPad, which
    ''' closes all three, and then stops. A failed open does not stop the sequence, and the next
    ''' device is still tried.
    ''' </summary>
    Private Sub p_OposOpenPinPad()
        Dim ilRet As Short
        Dim llErr As Integer
        Try
            'KEYPAD
            If p_bOposOpen(IVICMForm, tmPinPad.sName, tmPinPad.sOPOSdescription) Then
                If p_bOposClaim(IVICMForm, tmPinPad.sOPOSdescription) Then
                    '2.30.10
                    'This is a workaround procedure to force the driver to pass
                    '   the current (predefined) TypeFace when the keypad is first enabled
                    IVICMForm.DeviceEnabled = False
                    IVICMForm.DeviceEnabled = True
                    ' The typeface is applied only after the enable toggle above.
                    IVICMForm.FontTypeface = tmPinPad.lOposFontTypeface
                Else
                    p_OposClosePinPad()
                    Exit Sub
                End If
            End If
            'PIN PAD
            If p_bOposOpen(OPOSPinPad, tmPinPad.sName, tmPinPad.sOPOSdescription) Then
                If p_bOposClaim(OPOSPinPad, tmPinPad.sOPOSdescription) Then
                    OPOSPinPad.DeviceEnabled = False
                    ' The same disable-then-enable toggle used for the keypad is applied to the
                    ' PIN pad.
                    OPOSPinPad.DeviceEnabled = True
                Else
                    p_OposClosePinPad()
                    Exit Sub
                End If
            End If
            'MAGSTRIPE
            If p_bOposOpen(OPOSMSR, tmPinPad.sName, tmPinPad.sOPOSdescription) Then
                If p_bOposClaim(OPOSMSR, tmPinPad.sOPOSdescription) Then
                    OPOSMSR.DeviceEnabled = False
                    OPOSMSR.DeviceEnabled = True
                Else
                    p_OposClosePinPad()
                    Exit Sub
                End If
            End If
        Catch ex As Exception
            ilRet = Err.Number
            frmError.Warning("retCatapult20.p_OposOpenPinPad", ilRet, "Oops!")
        End Try
    End Sub
    ''' <summary>
    ''' Opens the receipt printer, enables it in asynchronous mode, sets the slip line width by
    ''' control language and downloads up to two receipt logos. The logo work happens only after the
    ''' open and claim succeed.
    ''' </summary>
    Private Sub p_OposOpenPrinter()
        Dim ilRet As Short
        Dim llErr As Integer
        Dim slError As String
        Dim slFileSpec As String
        Dim llValue As Integer
        Dim llValue1 As Integer
        Dim llValue2 As Integer
        slFileSpec = ""
        slError = ""
        Try
            ' Both bitmap flags are cleared before the open, so they stay False if the open or
            ' claim fails.
            tmRecPtr.bBitmapsAreSet(1) = False
            tmRecPtr.bBitmapsAreSet(2) = False
            If p_bOposOpen(OPOSPrinter, tmRecPtr.sName, tmRecPtr.sOPOSdescription) Then
                If p_bOposClaim(OPOSPrinter, tmRecPtr.sOPOSdescription) Then
                    OPOSPrinter.DeviceEnabled = True
                    OPOSPrinter.AsyncMode = True

                    '2.62.01
                    If OPOSPrinter.CapSlpPresent Then
                        ' "EpsonESCPOS" gives 64 slip characters per line and "EpsonESCPOS_H6000"
                        ' gives 60. Any other language leaves SlpLineChars at the driver's value.
                        ' The setting applies only when a slip station is reported.
                        If tmRecPtr.sControlLanguage = "EpsonESCPOS" Then
                            OPOSPrinter.SlpLineChars = 64
                        ElseIf tmRecPtr.sControlLanguage = "EpsonESCPOS_H6000" Then
                            OPOSPrinter.SlpLineChars = 60
                        End If
                    End If

                    'placement of bitmap below must be delayed until both devices are "open"
                    If tmRecPtr.bGraphicDownload And OPOSPrinter.CapRecBitmap Then
                        'Note: The current TM-881 design requires both rec and slip devices to be open
                        '      at the same time (i.e., Receipt and Slip printers are the same device!)
                        If VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.bCOMcbool(VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(VisualBasic6_Support.lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_DEV_RECPTR(), "ReceiptLogo1|Enabled", False)) Then
                            ' Logo 1 is sent only when the receipt printer's
                            ' "ReceiptLogo1|Enabled" INI entry converts to True. The file path is
                            ' built from the logos directory and "ReceiptLogo1.bmp".
                            slFileSpec = VisualBasic6_Support.lib_3libbase_clsBaseFILE_DefInstance.sCOMfileAddPath(VisualBasic6_Support.lib_3libbase_clsBaseINI_DefInstance.sINIsysGetDirectory(VisualBasic6_Support.lib_3enum10_clsINIconst_DefInstance.sgINIDIR_LOGOS(), False, False), "ReceiptLogo1.bmp", "\", False)
                            ' Neither the returned Boolean nor slError is checked here, so a
                            ' failed logo download does not change the rest of the open.
                            p_bOposGraphicDownload("ReceiptLogo1", slFileSpec, slError)
                        End If
                        ' Logo 2 is controlled independently by its own INI entry and file, so
                        ' either logo can be enabled without the other.
                        If VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.bCOMcbool(VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(VisualBasic6_Support.lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_DEV_RECPTR(), "ReceiptLogo2|Enabled", False)) Then
                            slFileSpec = VisualBasic6_Support.lib_3libbase_clsBaseFILE_DefInstance.sCOMfileAddPath(VisualBasic6_Support.lib_3libbase_clsBaseINI_DefInstance.sINIsysGetDirectory(VisualBasic6_Support.lib_3enum10_clsINIconst_DefInstance.sgINIDIR_LOGOS(), False, False), "ReceiptLogo2.bmp", "\", False)
                            p_bOposGraphicDownload("ReceiptLogo2", slFileSpec, slError)
                        End If
                    End If

                Else
                    OPOSPrinter.Close()
                End If
            End If

        Catch ex As Exception
            frmError.Warning("retCatapult20.p_OposOpenPrinter", Err.Number, "Oops!")
        End Try
    End Sub
    Private Sub p_OposOpenScale()
        Dim ilRet As Short
        Dim llErr As Integer
        Try
            If p_bOposOpen(OPOSScale, tmScale.sName, tmScale.sOPOSdescription) Then
                If p_bOposClaim(OPOSScale, tmScale.sOPOSdescription) Then
                    ' StatusNotify is set while the device is still disabled. UnifiedPOS only
                    ' allows changing it when DeviceEnabled is False, so moving this line below
                    ' the enable would fail.
                    OPOSScale.StatusNotify = True
                    OPOSScale.DeviceEnabled = False
                    OPOSScale.DeviceEnabled = True
                    ' AsyncMode comes from the scale configuration and is set after the device is
                    ' enabled.
                    OPOSScale.AsyncMode = tmScale.bAsyncMode
                Else
                    OPOSScale.Close()
                End If
            End If
        Catch ex As Exception
            ilRet = Err.Number
            frmError.Warning("retCatapult20.p_OposOpenScale", ilRet, "Oops!")
        End Try
    End Sub

    ''' <summary>
    ''' Acts only when record lIdx is flagged as a barcode device. It then opens and claims the
    ''' shared OPOSBarcode under the signature-capture name, unless it is already claimed. Records
    ''' without the flag do nothing. p_OposOpenBarcode checks the same flags so it does not open the
    ''' device twice.
    ''' </summary>
    Private Sub p_OposOpenSigCap(ByRef lIdx As Integer)
        Dim ilRet As Short
        Dim llErr As Integer
        Try
            'SigIsBarcode is only variable that requires unique varibles unless
            'multiple sigcap open calls "claimed and opened" appear to be a problem.

            'build sigcap from barcode device
            If tmSigCap(lIdx).bSigIsBarcode Then
                'Phase II device handling
                If Not OPOSBarcode.Claimed Then
                    If p_bOposOpen(OPOSBarcode, tmSigCap(lIdx).sName, tmSigCap(lIdx).sOPOSdescription) Then
                        If p_bOposClaim(OPOSBarcode, tmSigCap(lIdx).sOPOSdescription) Then
                            ' As in p_OposOpenBarcode, the device is left claimed and disabled.
                            OPOSBarcode.DeviceEnabled = False
                        Else
                            OPOSBarcode.Close()
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            ilRet = Err.Number
            frmError.Warning("retCatapult20.p_OposOpenSigCap", ilRet, "Oops!")
        End Try
    End Sub
    ''' <summary>
    ''' Builds smAuthMessage from the PIN pad's track data, PIN block, security info, running
    ''' transaction number and total amount. It also sets smTrack1Data as a side effect.
    ''' </summary>
    Private Sub p_OposPinPadBuildAuthMsg()
        Dim slTrack3Data As String
        slTrack3Data = ""
        Dim slDataBatchLine1 As String
        slDataBatchLine1 = ""
        Dim slTransType As String
        slTransType = ""
        Try
            'SP20-259 Build TRACK 1 Data =========================================
            '2.40.32 allow transactions without swiped cards (keyed only)
            If VB6Methods.Len6(smOposPinPadTrack2Data) > 0 Then
                ' Track 2 takes priority over track 1. If neither was captured, as in a keyed
                ' transaction, the track field is empty.
                slTrack3Data = smOposPinPadTrack2Data
            ElseIf VB6Methods.Len6(smOposPinPadTrack1Data) > 0 Then
                slTrack3Data = smOposPinPadTrack1Data
            Else
                slTrack3Data = ""
            End If

            'Build TRACK 1 PLUS Data =========================================
            smTrack1Data = "%" & smOposPinPadTrack1Data & "?%"

            '-------------------------------------------------------------------
            'SP20-175 Build DataBatchLine1
            '-------------------------------------------------------------------
            slDataBatchLine1 = "1" & "@"

            '-------------------------------------------------------------------
            ' add TRACK2 & PIN Block AND build DataBatchLine1
            '-------------------------------------------------------------------
            If lmOposPinPadTransType = 2 Then
                ' Only transaction type 2 adds a carriage return, "1201" and the encrypted PIN
                ' block to the batch line.
                slDataBatchLine1 = slDataBatchLine1 & (vbCr & "1201")
                'SP20-257 add KEYED ENTRY meassage
                slDataBatchLine1 = slDataBatchLine1 & smOposPinPadEncryptedPIN
                '----------------------------------------
                'PIN BLOCK - Fill spaces if Keyed transaction
                If VB6Methods.Len6(smOposPinPadEncryptedPIN) < 16 Then
                    ' The PIN block is padded to 16 characters. For example, a 12-character block
                    ' gets 4 spaces, and blocks of 16 or more are appended unchanged.
                    slDataBatchLine1 = slDataBatchLine1 & Space(16 - VB6Methods.Len6(smOposPinPadEncryptedPIN))
                End If
                '----------------------------------------
            End If
            '-------------------------------------------------------------------
            'SP20-175 add additional SECURIT information
            '-------------------------------------------------------------------
            slDataBatchLine1 = slDataBatchLine1 & smOposPinPadAdditionalSecturitInfo

            ' Type 2 maps to "01". Every other value, including 0, maps to "02".
            If lmOposPinPadTransType = 2 Then
                slTransType = "01"
            Else
                slTransType = "02"
            End If
            'Increment the transaction number for each new transaction
            lmOposPinPadTransNumber = lmOposPinPadTransNumber + 1
            ' The counter is incremented before the message is built. If the amount conversion
            ' throws, the number is consumed but smAuthMessage is not updated. Format "0000" pads
            ' to four digits, so 42 becomes "0042", and it does not truncate larger values such as
            ' 12345. The frame is STX, the fixed header and type, the track data, then three
            ' FS-separated fields (batch line, amount, and an empty final field), and finally ETX.
            ' The amount is the sum of smIbmEftAmountDue and smOposPinPadCashBack as doubles; for
            ' example, 10.5 and 5 give 15.5 before string conversion.
            smAuthMessage = VB6VariantMethods.Chr6(2) & _
                            "50.1234567890123456789012345678901234567890" & slTransType & _
                            "0000000010" & _
                            VB6Methods.Format6(lmOposPinPadTransNumber, "0000", 0, 0) & _
                            "@H" & _
                            slTrack3Data & _
                            VB6VariantMethods.Chr6(28) & _
                            slDataBatchLine1 & _
                            VB6VariantMethods.Chr6(28) & _
                            VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.sCOMcstrFromDbl(VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.dCOMcdbl(smIbmEftAmountDue) + VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.dCOMcdbl(smOposPinPadCashBack)) & _
                            VB6VariantMethods.Chr6(28) & VB6VariantMethods.Chr6(3)
        Catch ex As Exception
            ' Any failure while building leaves the previous smAuthMessage in place and only
            ' raises a warning.
            frmError.Warning("retCatapult20.p_OposPinPadBuildAuthMsg", Err.Number, "Oops!")
        End Try
    End Sub

End Class
