' Loads peripheral device settings from the RETINI store into module-level records such as
' tmScale, tmSigCap and tmSlvPtr. It also handles comm port events for handheld units. p_GetConfig
' resets the device flags and then calls one p_Get*Config reader per device section. Each reader
' exits early when the section has no ShortName; otherwise it sets its record's interface type and
' port and clears bmNoDevices. The p_OnComm* handlers route incoming serial events to either the
' LDT Xmodem path or the Telxon path. Every failure ends in frmError.Warning, and the comm
' handlers also raise a HandheldStatus event with code 0.
Option Strict Off
Option Explicit On

Imports CodeArchitects.VB6Library
Imports lib_3libbase
Imports lib_3enum10

Partial Public Class retCatapult20
    Inherits CodeArchitects.VB6Library.VB6UserControl

#Region "Form Level Storage Variables"

    ' *********************************  D e v i c e   s t a t e ************************************

    ' *********************************  L o c a l   F l a g s **************************************

    ' Size flags

    ' *********************************  D e v i c e   f l a g s ************************************


    ' *********************************  H a n d h e l d   s p e c i f i c *************************
    ' mode or Transfer mode or neither.

    ' Variables for LDT Standard Xmodem
#End Region

    ''' <summary>
    ''' Rebuilds the whole device configuration from scratch, so it is safe to call again after the
    ''' INI changes. Every flag it depends on is reset here before any reader runs.
    ''' </summary>
    Private Sub p_GetConfig()
        Try
            ' Check and Init the RETINI component and read the general section.
            If lmRETmode <> egRETmode.lgRETmodeHandheld Then
                p_CvtIniEntries() ' If we are a pos, we need to convert the ini entries to the new format.
            End If
            ' The conversion above runs before this reinit, so entries converted for a POS are
            ' already in place when RETINI is reinitialised and the device sections are read.
            VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.RETINIreinit()

            ' Initialize local flags
            bmNoDevices = True
            ' These flags are only ever set to True by the device readers below, so they must
            ' start False on each pass. Otherwise a device removed from the INI would still look
            ' present.
            bmW40Enabled = False
            bmW80Enabled = False
            bmPacMagstripe = False ' penpad magreader
            bmPacMicr = False
            bmPacBarcode = False
            bmPacBarcodeExists = False
            bmPacCashOne = False
            bmPacCashTwo = False
            bmPacCustDisp = False
            bmPacPinPad = False
            ReDim tmMagstripe(1) ' p_GetMagstripeConfig fills slot 1 only while it is empty
            W80port = 2 ' The default slave port.

            ' This one should alter the Barcode entries
            'r26.1002- select appropriate port from INI
            p_GetBarcodeConfig(VisualBasic6_Support.lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_DEV_BARCODE1)
            ' Only the first barcode section is read in every mode; every other device, including
            ' the second barcode, is read only when bmAppIsPos is set.
            If bmAppIsPos Then
                p_GetBarcodeConfig(VisualBasic6_Support.lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_DEV_BARCODE2)
                p_GetCustDispConfig(VisualBasic6_Support.lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_DEV_CUST_DISP)
                p_GetPinPadConfig(VisualBasic6_Support.lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_DEV_DEBIT_PAD)
                p_GetHandheldConfig(VisualBasic6_Support.lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_DEV_HANDHELD)
                ' p_GetBarcodeConfig has already run by this point. That order matters because
                ' p_GetSigCaptureConfig takes its 4600g port from tmBarcode(1) and tmBarcode(2).
                p_GetMagstripeConfig(VisualBasic6_Support.lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_DEV_MAGSTRIPE1)
                p_GetMicrConfig(VisualBasic6_Support.lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_DEV_MICR)

                p_GetPacConfig(VisualBasic6_Support.lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_DEV_CUSTOM)

                p_GetRecPtrConfig(VisualBasic6_Support.lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_DEV_RECPTR)

                p_GetSlvPtrConfig(VisualBasic6_Support.lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_DEV_SLVPTR)

                p_GetSoundConfig(VisualBasic6_Support.lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_DEV_SOUND)

                ' Both cash drawer sections go through the same reader, which tells them apart by
                ' the device key it is passed.
                p_GetCashDrawerConfig(VisualBasic6_Support.lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_DEV_CASH_DRAWER1)
                p_GetCashDrawerConfig(VisualBasic6_Support.lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_DEV_CASH_DRAWER2)

                p_GetScaleConfig(VisualBasic6_Support.lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_DEV_SCALE)

                ' The two signature sections share one reader. It picks slot 1 or 2 of tmSigCap
                ' from the last character of the key.
                p_GetSigCaptureConfig(VisualBasic6_Support.lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_DEV_SIGNATURE)
                p_GetSigCaptureConfig(VisualBasic6_Support.lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_DEV_SIGNATURE2)
            End If
        Catch ex As Exception
            ' Any exception stops the remaining readers, so devices later in the list keep the
            ' values they were reset to above.
            frmError.Warning("retCatapult20.p_GetConfig", Err.Number, "Oops!")
        End Try
    End Sub

    ''' <summary>
    ''' Fills tmScale from one device section and marks a scale as present. The ShortName decides
    ''' the truck scale type, and the Interface entry decides how the scale is reached.
    ''' </summary>
    Private Sub p_GetScaleConfig(ByVal sDevice As String)
        Dim sShortName As String = VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "ShortName", False)
        Dim sType As String = ""

        ' An empty ShortName means the scale is not configured. tmScale is then left untouched,
        ' and bmPacScale and bmNoDevices keep their earlier values.
        If VB6Methods.Len6(sShortName) = 0 Then Exit Sub

        ' The type is reset to 0 first, so any ShortName other than the three listed gives type 0.
        ' For example, SCAL0005 gives type 2.
        tmScale.lTruckScaleType = 0
        If sShortName = "SCAL0004" Then
            tmScale.lTruckScaleType = 1
        End If
        If sShortName = "SCAL0005" Then
            tmScale.lTruckScaleType = 2
        End If
        If sShortName = "SCAL0007" Then
            tmScale.lTruckScaleType = 3
        End If


        ' The command strings are passed through p_sGetCodedSequence before they are stored, so
        ' tmScale holds the decoded sequence rather than the raw INI text.
        tmScale.sGetWeightCmd = p_sGetCodedSequence(VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "s.get.weight.cmd", True))
        tmScale.sZeroCmd = p_sGetCodedSequence(VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "s.zero.cmd", True))
        tmScale.bAsyncMode = CBool(VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "b.async.mode", True))

        ' COM maps to interface type 1, OPOS to 4 and multiple monitor to 10. Any other interface
        ' value leaves lIntType and lPort as they were.
        sType = VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "Interface", True)
        Select Case sType
            Case VisualBasic6_Support.lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_INT_COM
                tmScale.lIntType = 1
                ' Mid$ from position 4 drops the first three characters of the port value, so
                ' "COM3" gives port 3 and "COM12" gives 12. CInt throws if no digits follow.
                tmScale.lPort = CInt(Mid$(VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "z.com.port|s.com.port", True), 4))
                p_GetComConfig(sDevice, "z.com.port", tmScale.lPort)
            Case VisualBasic6_Support.lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_INT_OPOS
                tmScale.lIntType = 4
                ' The OPOS device name comes from "z.opos" or "s.device.name", the same pattern of
                ' alternative keys used for the port lookups.
                tmScale.sName = VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "z.opos|s.device.name", True)
                tmScale.sOPOSdescription = "Scale"

            Case VisualBasic6_Support.lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_INT_MULTIPLE_MONITOR
                tmScale.lIntType = 10
        End Select


        ' The scale counts as present whenever a ShortName exists, even if the Interface matched
        ' none of the cases.
        bmPacScale = True
        bmNoDevices = False
        p_LogMsg("p_GetScaleConfig", sShortName & ": Scale configured")
        Exit Sub
        frmError.Warning("retCatapult20.p_GetScaleConfig", Err.Number, "Oops!")
        Resume L1
L1:
    End Sub

    ''' <summary>
    ''' Sets up one of the two tmSigCap slots from a signature device section. When the pad is
    ''' flagged as a TOPAZ device, it also programs the SigPlus1 control with tablet geometry.
    ''' </summary>
    Private Sub p_GetSigCaptureConfig(ByVal sDevice As String)
        Dim lIndex As Integer
        Dim sInterface As String = ""
        Dim sShortName As String = ""
        ' The slot comes from the device key's last character. A key whose last character converts
        ' to 2 uses slot 2, and any other result, including 0, falls back to slot 1.
        lIndex = VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(Strings.Right(sDevice, 1))
        If lIndex <> 2 Then lIndex = 1
        ' The slot is reset before the ShortName check, so an unconfigured section still leaves
        ' bConfigured and all device-kind flags False.
        tmSigCap(lIndex).bConfigured = False
        tmSigCap(lIndex).bSigIsMouse = False    'v33.1005- establish default value
        tmSigCap(lIndex).bSigIsTopaz = False
        tmSigCap(lIndex).bSigIsBarcode = False
        tmSigCap(lIndex).bSigIs4600g = False

        'v27-  need to grab device information all at once, then configure from info acquired
        sShortName = VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "ShortName", False)
        ' With no ShortName the slot stays reset, and neither bmPacSigCapture nor bmNoDevices is
        ' touched.
        If VB6Methods.Len6(sShortName) = 0 Then Exit Sub

        sInterface = VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "Interface", True)
        ' Only OPOS sets an interface type here. For any other Interface value, lIntType keeps
        ' whatever the slot held before.
        Select Case sInterface
            Case VisualBasic6_Support.lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_INT_OPOS
                tmSigCap(lIndex).lIntType = 4
                tmSigCap(lIndex).sName = VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "z.opos|s.device.name", True)
                tmSigCap(lIndex).sOPOSdescription = "Signature caputure (Barcode scanner)"
        End Select

        '.sName will be from ini file, so let it be the device table index
        bmPacSigCapture = True      'v19.4x
        ' Each device-kind flag is read through bCOMcbool, so a missing or empty INI entry must
        ' come back as False for the slot to stay in its default state.
        tmSigCap(lIndex).bSigIsMouse = CBool(VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.bCOMcbool(VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "b.is.mouse", True)))
        tmSigCap(lIndex).bSigIsTopaz = CBool(VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.bCOMcbool(VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "b.is.topaz", True)))
        tmSigCap(lIndex).bSigIs4600g = CBool(VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.bCOMcbool(VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "b.is.4600g", True)))
        tmSigCap(lIndex).bSigIsBarcode = CBool(VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.bCOMcbool(VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "b.is.barcode", True)))
        ' The name is read again for every interface, so this value replaces the one set in the
        ' OPOS case above. It is also what the TOPAZ_1x5 test below compares against.
        tmSigCap(lIndex).sName = VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "z.opos|s.device.name", True)
        tmSigCap(lIndex).sSigBoxGraphic = VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "s.sig.box.graphic", True)

        ' A 4600g pad takes its port from whichever barcode slot is also flagged 4600g. If both
        ' are flagged, slot 2 wins because it is checked last, and if neither is, the port stays
        ' 0.
        If tmSigCap(lIndex).bSigIs4600g = True Then
            tmSigCap(lIndex).l4600gport = 0
            If tmBarcode(1).bIs4600g = True Then
                tmSigCap(lIndex).l4600gport = tmBarcode(1).lPort
            End If
            If tmBarcode(2).bIs4600g = True Then
                tmSigCap(lIndex).l4600gport = tmBarcode(2).lPort
            End If

        Else
            ' The SigPlus1 setup runs only for a TOPAZ pad that is not also marked 4600g, since
            ' the 4600g branch is tested first.
            If tmSigCap(lIndex).bSigIsTopaz = True Then
                ' Each logical size equals its stop minus its start. In this branch that gives
                ' 2400 − 400 = 2000 across and 1050 − 350 = 700 down.
                If tmSigCap(lIndex).sName = "TOPAZ_1x5" Then
                    SigPlus1.ClearTablet()
                    SigPlus1.TabletComPort = 0  ' the comm port
                    SigPlus1.TabletType = 6  ' it's 1x5
                    SigPlus1.TabletLCDMode = False                  ' no LCD on 1x5
                    SigPlus1.TabletXStart = 400
                    SigPlus1.TabletXStop = 2400
                    SigPlus1.TabletYStart = 350
                    SigPlus1.TabletYStop = 1050
                    SigPlus1.TabletLogicalXSize = 2000  ' tablet is 2.5" wide
                    SigPlus1.TabletLogicalYSize = 700   ' tablet is 0.8" high
                    SigPlus1.TabletFilterPoints = 4
                    SigPlus1.TabletTimingAdvance = 4
                    SigPlus1.TabletBaudRate = 19200
                    SigPlus1.TabletResolution = 410 ' (range is 0-1023 where 1023 is most)

                Else
                    ' The other TOPAZ model uses a larger window, 2650 − 500 = 2150 by 2100 − 400
                    ' = 1700. Unlike the 1x5 branch, it does not call ClearTablet first.
                    SigPlus1.TabletComPort = 0  ' the comm port
                    SigPlus1.TabletType = 6
                    SigPlus1.TabletLCDMode = False
                    SigPlus1.TabletXStart = 500
                    SigPlus1.TabletXStop = 2650
                    SigPlus1.TabletYStart = 400
                    SigPlus1.TabletYStop = 2100
                    SigPlus1.TabletLogicalXSize = 2150
                    SigPlus1.TabletLogicalYSize = 1700
                    SigPlus1.TabletFilterPoints = 4
                    SigPlus1.TabletTimingAdvance = 4
                    SigPlus1.TabletBaudRate = 19200
                    SigPlus1.TabletResolution = 410

                End If
            End If
        End If
        ' bConfigured is set only after every field and the tablet settings are in place. A
        ' failure part way through leaves it False.
        tmSigCap(lIndex).bConfigured = True      'v19.4x
        bmNoDevices = False
        p_LogMsg("p_GetSigCaptureConfig", sShortName & ": Signature Capture configured")
        Exit Sub
        frmError.Warning("retCatapult20.p_GetSigCaptureConfig", Err.Number, "Oops!")
        Resume L1
L1:
    End Sub

    ' If the COMM port is configured for slave pointer, this
    ' code should execute
    Private Sub p_GetSlvPtrConfig(ByVal sDevice As String)
        ' bIsPac decides only the PAC case. When it is False, that case falls back to a COM setup
        ' read from the custom device section.
        Dim bIsPac As Boolean
        Dim sShortName As String = VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "ShortName", False)
        Dim sInterface As String = ""

        ' Without a ShortName the slave printer stays disabled, and bmW80Enabled keeps the False
        ' value set in p_GetConfig.
        If VB6Methods.Len6(sShortName) = 0 Then Exit Sub
        sInterface = VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "Interface", True)
        Select Case sInterface

            Case VisualBasic6_Support.lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_INT_PAC
                ' For the PAC interface, both the pac flag and the fallback COM port are read from
                ' the custom device section, not from sDevice.
                bIsPac = VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.bCOMcbool(VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(VisualBasic6_Support.lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_DEV_CUSTOM, "b.is.pac", True))

                If bIsPac Then
                    tmSlvPtr.lIntType = 3
                Else    'if not PAC, assume it is COM
                    tmSlvPtr.lIntType = 1
                    ' The same Mid$ rule applies as for the scale: "COM2" gives port 2.
                    ' tmSlvPtr.lPort is then passed on to p_GetComConfig.
                    tmSlvPtr.lPort = CInt(Mid$(VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(VisualBasic6_Support.lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_DEV_CUSTOM, "z.com.port|s.com.port", True), 4))
                    p_GetComConfig(VisualBasic6_Support.lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_DEV_CUSTOM, "z.com.port", tmSlvPtr.lPort)
                End If


            Case VisualBasic6_Support.lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_INT_LPT
                tmSlvPtr.lIntType = 2
                ' Only the final character of the LPT value is kept, so "LPT1" gives 1, and a
                ' two-digit port would keep just its last digit.
                tmSlvPtr.lPort = CInt(Strings.Right(VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "z.lpt.port|s.lpt.port", True), 1))
                p_GetLptConfig(sDevice, tmSlvPtr.lPort)


            Case VisualBasic6_Support.lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_INT_COM

                tmSlvPtr.lIntType = 1
                ' A direct COM interface reads its port from the slave printer's own section
                ' rather than the custom one.
                tmSlvPtr.lPort = CInt(Mid$(VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "z.com.port|s.com.port", True), 4))
                p_GetComConfig(sDevice, "z.com.port", tmSlvPtr.lPort)

        End Select
        ' The slave printer is enabled whenever a ShortName exists, even if the Interface matched
        ' none of the three cases.
        bmW80Enabled = True
        bmNoDevices = False
        Exit Sub
        frmError.Warning("retCatapult20.p_GetSlvPtrConfig", Err.Number, "Oops!")
        Resume L1
L1:
    End Sub

    ''' <summary>
    ''' Maps the sound device's interface to a type code. PAC maps to 3, WAV to 9 and BEEP to 8.
    ''' </summary>
    Private Sub p_GetSoundConfig(ByVal sDevice As String)
        Dim sShortName As String = VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "ShortName", False)
        Dim sInterface As String = ""

        ' An empty ShortName leaves tmSound unchanged, and no log entry is written.
        If VB6Methods.Len6(sShortName) = 0 Then Exit Sub
        sInterface = VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "Interface", True)
        ' An unrecognised interface leaves tmSound.lIntType at its previous value, but the device
        ' is still logged as configured.
        Select Case sInterface
            Case VisualBasic6_Support.lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_INT_PAC
                tmSound.lIntType = 3
            Case VisualBasic6_Support.lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_INT_WAV
                tmSound.lIntType = 9
            Case VisualBasic6_Support.lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_INT_BEEP
                tmSound.lIntType = 8
        End Select

        p_LogMsg("p_GetSoundConfig", sShortName & ": Sound configured")
        Exit Sub
        frmError.Warning("retCatapult20.p_GetSoundConfig", Err.Number, "Oops!")
        Resume L1
L1:
    End Sub

    ''' <summary>
    ''' Entry point for comm events from a handheld. It passes the event to the LDT or Telxon
    ''' handler according to tmHandheld.lHandheldType.
    ''' </summary>
    Private Sub p_OnCommHandheld(ByRef Index As Short)
        Dim bReturnCode As Boolean
        Try
            ' Events that arrive while the handheld is not armed are dropped without reading the
            ' port.
            If bmHandheldArmed = False Then
                Exit Sub
            End If

            ' The IST type has an empty case, so its events are ignored here. Any other type value
            ' is ignored as well.
            Select Case tmHandheld.lHandheldType
                Case egHandheldType.lgHANDHELD_IST
                Case egHandheldType.lgHANDHELD_LDT
                    p_OnCommLDT(Index)
                Case egHandheldType.lgHANDHELD_TELXON
                    p_OnCommTelxon(Index)
            End Select
        Catch ex As Exception
            ' On failure the upload flag is cleared and a status of 0 is raised, so listeners
            ' learn that the transfer did not finish.
            frmError.Warning("retCatapult20.p_OnCommHandheld", Err.Number, "Oops!")
            tmHandheld.bUploading = False

            HandheldStatusEventDispatcher.Raise(Me, "HandheldStatus", CType(0, egREThhStatusCodes), bReturnCode)

            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Handles comm events during an LDT Xmodem transfer, feeding received data to
    ''' p_ReceiveLDTxmodem and tracking transfer status changes.
    ''' </summary>
    Private Sub p_OnCommLDT(ByRef Index As Short)

        Dim bReturnCode As Boolean
        Try
            'If we have have left this mode, and inbound information comes in on the com port,
            ' just re-direct it to the standard code.
            If lmHandheldMode <> egREThhMode.lgREThhModeLdtXmodem Then
                p_OnCommTelxon(Index)
                Exit Sub
            End If

            ' Event 2 passes the port's input to the Xmodem receiver. The 1004–1009 codes report
            ' line errors through p_HandheldCommError, and 100 signals a change in transfer
            ' status.
            Select Case Comm(Index).CommEvent
                Case 2 ' Receive
                    p_ReceiveLDTxmodem(VB6SpecialMethods.ByVal6(Comm(Index).Input))

                Case 1004 ' Framing Error
                    p_HandheldCommError("Framing Error:        Port = COM" & CStr(Index))

                Case 1006 ' Overrun Error
                    p_HandheldCommError("Overrun Error:  Port        = COM" & CStr(Index))

                Case 1008 ' Input Overflow Error
                    p_HandheldCommError("Input Overflow Error: Port = COM" & CStr(Index))

                Case 1009 ' Parity Error
                    p_HandheldCommError("Input Parity Error:   Port = COM" & CStr(Index))

                ' Completion takes two events. Status 7 only sets bmLDTxmodemFinished, and a later
                ' status 0 reports the result. An abort, lost carrier or timeout never sets the
                ' flag, so the stop after them raises no completed event.
                Case 100
                    Select Case Comm(Index).XferStatus
                        Case 0 ' comXferStopped
                            ' The Xmodem state is reset on every stop, whether or not the transfer
                            ' finished.
                            lmLDTxmodemState = 0
                            If bmLDTxmodemFinished = True Then
                                bmLDTxmodemFinished = False ' clear the finish flag
                                bReturnCode = False

                                ' Download is checked first, so if both flags are set, only the
                                ' handheld-to-PC completion is raised. If neither is set, a
                                ' warning is shown instead of an event.
                                If bmLDTxmodemDownload Then

                                    HandheldStatusEventDispatcher.Raise(Me, "HandheldStatus", egREThhStatusCodes.lgRET_HH_STATUS_HH2PC_COMPLETED, bReturnCode)

                                ElseIf bmLDTxmodemUpload Then
                                    HandheldStatusEventDispatcher.Raise(Me, "HandheldStatus", egREThhStatusCodes.lgRET_HH_STATUS_PC2HH_COMPLETED, bReturnCode)

                                Else
                                    frmError.WarningSelect("retCatapult20.p_OnCommLDT", "Not upload and not download.")
                                End If
                            End If

                        Case 1 ' comXferCompleted
                        Case 2 ' comXferInProgress
                        Case 3 ' comXferWaitingCTS
                        Case 4 ' comXferDialing
                        Case 5 ' comXferAnswering
                        ' Cases 6, 8 and 9 only log the file name and the port's message, and they
                        ' leave the finished flag alone.
                        Case 6 ' comXferAborted
                            p_LogMsg("p_OnCommLDT", "XferAbort: " & tmHandheld.sFileName & ": " & Comm(Index).XferMessage)
                        Case 7 ' comXferFinished
                            bmLDTxmodemFinished = True ' Set the finished flag
                        Case 8 ' comXferFTSCarrierLost
                            p_LogMsg("p_OnCommLDT", "XferLostCarrier: " & tmHandheld.sFileName & ": " & Comm(Index).XferMessage)
                        Case 9 ' comXferFTSTimeOut
                            p_LogMsg("p_OnCommLDT", "XMODEM Timeout: " & tmHandheld.sFileName & ": " & Comm(Index).XferMessage)
                    End Select
            End Select

        Catch ex As Exception
            frmError.Warning("retCatapult20.p_OnCommLDT", Err.Number, "Oops!")
            tmHandheld.bUploading = False

            HandheldStatusEventDispatcher.Raise(Me, "HandheldStatus", CType(0, egREThhStatusCodes), bReturnCode)
            Exit Sub
        End Try

    End Sub

    ''' <summary>
    ''' Handles handheld comm events outside Xmodem mode. It reads from the Comm control when
    ''' lIntType is 1 and from MSComm otherwise.
    ''' </summary>
    Private Sub p_OnCommTelxon(ByRef Index As Short)
        Dim lgEvent As Integer
        Dim bReturnCode As Boolean
        Try

            ' The event is read from MSComm for every type other than 1, not just for type 12.
            If tmHandheld.lIntType = 1 Then
                lgEvent = Comm(Index).CommEvent
            Else
                lgEvent = MSComm(Index).CommEvent
            End If

            Select Case lgEvent
                Case 2 ' Receive

                    ' Received data is passed on only for types 1 and 12. For any other type,
                    ' incoming data is neither read nor passed on.
                    If tmHandheld.lIntType = 1 Then
                        p_ReceiveTelxon(VB6SpecialMethods.ByVal6(Comm(Index).Input))
                    ElseIf tmHandheld.lIntType = 12 Then
                        p_ReceiveTelxon(CStr(VB6SpecialMethods.ByVal6(MSComm(Index).Input)))
                    End If

                Case 1004 ' Framing Error
                    ' bIgnoreFramingError suppresses exactly one framing error and then clears
                    ' itself, so the next framing error is reported as usual.
                    If tmHandheld.bIgnoreFramingError = True Then
                        tmHandheld.bIgnoreFramingError = False
                    Else
                        p_HandheldCommError("Framing Error:        Port = COM" & CStr(Index))
                    End If
                Case 1006 ' Overrun Error
                    p_HandheldCommError("Overrun Error:  Port        = COM" & CStr(Index))
                Case 1008 ' Input Overflow Error
                    p_HandheldCommError("Input Overflow Error: Port = COM" & CStr(Index))

                Case 1009 ' Parity Error
                    p_HandheldCommError("Input Parity Error:   Port = COM" & CStr(Index))

            End Select
        Catch ex As Exception
            ' Same recovery as the other handlers: clear the upload flag and raise status 0.
            frmError.Warning("retCatapult20.p_OnCommTelxon", Err.Number, "Oops!")
            tmHandheld.bUploading = False

            HandheldStatusEventDispatcher.Raise(Me, "HandheldStatus", CType(0, egREThhStatusCodes), bReturnCode)

            Exit Sub
        End Try

    End Sub
End Class
