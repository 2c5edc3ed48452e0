' Loads the receipt printer settings for one device section of the RET ini into state shared
' across the control: tmRecPtr, tmRecPtrCodes, the tmBotStrings and tmEotStrings tables, and
' several module flags. The method first requires a short name, then resets the printer fields to
' defaults. An interface-specific branch follows, which may hand off to p_GetComConfig,
' p_GetLptConfig or p_GetMscomConfig or enumerate HID devices. Every interface then reads the
' control language, graphics and control code sequences, the tear message tables and the TCP
' monitor preferences. The defaults must be set before the branch so that it only overrides what
' is configured.
Imports ARDdb.ARDtables
Imports ARDdb.ARDDBMisc
Imports ARDdb.ARDEvents
Imports CardClass
Imports CATDB
Imports RalmeVia.RECPRT
Imports ConfigIniDB.CONFIGINIDB
Imports CRDRECDB.CRDRECMisc
Imports CreditBatchDB.CREDITBATCHMisc
Imports CurrencyDB.CURRENCYMisc
Imports EFTCRECMisc.EFTX20DB
Imports EFTDB.EFTDB
Imports FIManagerDB.FI_MANAGERMisc
Imports FIPartnerDB.FIPARTNERMisc
Imports GLAccountCodeDb.GLACCTCODE
Imports GlMasterDb.GLMASTERMisc
Imports JobTitleDB.JOBTITLEDB
Imports LocationDB.LocationDB
Imports LogonClassDB.clsLogon
Imports LogonHistoryDB.LOGONHISTORYDB
Imports LogonPolicyDB.LOGONPOLICYDB
Imports LogonRuleDB.LOGONRULEDB
Imports MedaSpec
Imports OfficeDB.OFFICEDB
Imports TellerTransDB.TELLERTRANSMisc

Partial Public Class retCatapult20
    Inherits CodeArchitects.VB6Library.VB6UserControl

    ''' <summary>
    ''' Every control code, graphic character string and tear message text read here passes through
    ''' p_sGetCodedSequence before it is stored.
    ''' </summary>
    Private Sub p_GetRecPtrConfig(ByVal sDevice As String)
        Dim bFalseSig As Boolean
        Dim iPos As Integer
        Dim lLen As Integer
        Dim sArg As String
        Dim sText As String
        Dim oParse As StringParse
        Dim lRc As Integer
        Dim sShortName As String
        Dim sInterface As String

        ' Both tear tables are emptied before the short name check, so an early exit still clears
        ' them while tmRecPtr keeps its previous values.
        ReDim tmBotStrings(0)
        ReDim tmEotStrings(0)
        sShortName = ""
        sInterface = ""
        sArg = ""
        sShortName = lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "ShortName", False)
        ' With no ShortName the device counts as not configured, and none of the flags set at the
        ' end, such as bmRecPtrCodes or bmNoDevices, are touched.
        If CodeArchitects.VB6Library.VB6Methods.Len6(sShortName) = 0 Then
            Exit Sub
        End If
        tmRecPtr.sShortName = sShortName
        'initialize msCom Printer Flow Sim
        bmMscomFlowSim = False
        If sShortName = "RECP0029" Then
            oParse = New StringParse
            ' StringParse reads the preference by 1-based position, so the default
            ' "1|5000|1000|100|4" gives the flag from "1", a debt limit of 5000, a low water of
            ' 1000, a line debt of 100 and a sleep factor of 4.
            oParse.sFullString = lib_3libbase_clsBaseINI_DefInstance.sINIsysGetPreference("MscoomFlowSim", "1|5000|1000|100|4")
            bmMscomFlowSim = oParse.bGetSegment(1)
            lmMscomDebtLimit = oParse.lGetSegment(2)
            lmMscomDebtLowWater = oParse.lGetSegment(3)
            lmMscomLineDebt = oParse.lGetSegment(4)
            lmMscomSleepFactor = oParse.lGetSegment(5)
        End If
        'initialize new RecPtr variables
        tmRecPtr.lPort = 0
        tmRecPtr.sName = ""
        tmRecPtr.bSignature = False
        tmRecPtr.sDevPath = ""
        ' An open USB handle is closed before the reset; otherwise the USB branch below would
        ' overwrite hUsb and leave that handle open.
        If tmRecPtr.hUsb <> cnINVALID_HANDLE_VALUE Then
            p_UsbClosePrinter()
        End If
        tmRecPtr.sControlLanguage = ""
        tmRecPtr.bGraphicDownload = False
        tmRecPtr.lOposDest = 2
        ReDim tmRecPtr.sGraphicNames(0)
        tmRecPtr.bBitmapsDoubleDot = False
        tmRecPtr.lLastCompletedOutputID = 0
        tmRecPtr.bBitmapsAreSet(1) = False
        tmRecPtr.bBitmapsAreSet(2) = False
        'set for possible variables first
        tmRecPtr.bSpool = False
        tmRecPtr.bSpoolTouching = False
        tmRecPtr.sSpooledData = ""
        tmRecPtr.bOposSlipFix = False
        ' The barcode defaults are set before the interface branch because the OPOS branch
        ' replaces each one only when its configured value is above zero.
        tmRecPtr.lBarcodeSymbology = PTR_BCS_Code128_Parsed
        tmRecPtr.lBarcodeMapMode = 3 'Bug Fix #129 May 27, 2015 'barcode JPOS too large
        tmRecPtr.lBarcodeHeight = 300 'Bug Fix #129 May 27, 2015 'barcode JPOS too large
        tmRecPtr.lBarcodeWidth = 1200 'NOV 2015
        sInterface = lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "Interface", True)
        Select Case sInterface
            Case lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_INT_PAC
                ' PAC settings come from the custom device section, not from sDevice, for both the
                ' flag and the COM port.
                bFalseSig = lib_3libbase_clsBaseCOM_DefInstance.bCOMcbool(lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_DEV_CUSTOM, "b.is.pac", True))
                If bFalseSig = True Then
                    tmRecPtr.lIntType = 3
                Else
                    tmRecPtr.lIntType = 1
                    ' The port text keeps everything from its fourth character, so "COM3" becomes
                    ' "3", which is then stored in the numeric lPort.
                    tmRecPtr.lPort = Mid$(lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_DEV_CUSTOM, "z.com.port|s.com.port", True), 4)
                    Call p_GetComConfig(lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_DEV_CUSTOM, "z.com.port", tmRecPtr.lPort)
                End If
            Case lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_INT_LPT
                tmRecPtr.lIntType = 2
                ' Only the final character of the port text is kept, so "LPT1" yields port 1 and
                ' the port is always taken as one digit.
                tmRecPtr.lPort = Strings.Right(lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "z.lpt.port|s.lpt.port", True), 1)
                Call p_GetLptConfig(sDevice, tmRecPtr.lPort)
            Case lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_INT_COM
                tmRecPtr.lIntType = 1
                tmRecPtr.lPort = Mid$(lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "z.com.port|s.com.port", True), 4)
                Call p_GetComConfig(sDevice, "z.com.port", tmRecPtr.lPort)
            Case lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_INT_MSCOM
                tmRecPtr.lIntType = 12
                ' The key is read as "z.mscom.port|s.com.port", and the same Mid from the fourth
                ' character turns "COM5" into port 5.
                tmRecPtr.lPort = Mid$(lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "z.mscom.port|s.com.port", True), 4)
                Call p_GetMscomConfig(sDevice, "z.mscom.port", tmRecPtr.lPort)
            Case lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_INT_MULTIPLE_MONITOR
                tmRecPtr.lIntType = 10
                tmRecPtr.lPort = 0
            Case lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_INT_OPOS
                tmRecPtr.lIntType = 4
                tmRecPtr.lPort = 0
                ' OPOS is the only branch that reads the signature, double-dot bitmap and line
                ' width settings; the other branches keep the reset values or whatever tmRecPtr
                ' already held.
                tmRecPtr.sName = lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "z.opos|s.device.name", True)
                tmRecPtr.bSignature = lib_3libbase_clsBaseCOM_DefInstance.bCOMcbool(lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "z.opos|b.signature", True))
                tmRecPtr.bBitmapsDoubleDot = lib_3libbase_clsBaseCOM_DefInstance.bCOMcbool(lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "z.opos|b.bitmaps.doubledot", True))
                tmRecPtr.sOPOSdescription = "Receipt printer"
                tmRecPtr.lSlpLineChars = lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "z.opos|l.slip.line.chars", True))
                tmRecPtr.lRecLineChars = lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "z.opos|l.rec.line.chars", True))
                ' lRc is reused for each optional barcode setting, and a result of zero or less
                ' keeps the default assigned before the Select.
                lRc = lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "z.opos|l.barcode.symbology", True))
                If lRc > 0 Then
                    tmRecPtr.lBarcodeSymbology = lRc
                End If
                lRc = lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "z.opos|l.barcode.map.mode", True))
                If lRc > 0 Then
                    tmRecPtr.lBarcodeMapMode = lRc
                End If
                lRc = lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "z.opos|l.barcode.height", True))
                If lRc > 0 Then
                    tmRecPtr.lBarcodeHeight = lRc
                End If
                lRc = lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "z.opos|l.barcode.width", True))
                If lRc > 0 Then
                    tmRecPtr.lBarcodeWidth = lRc
                End If
            Case lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_INT_SPOOLER
                tmRecPtr.lIntType = 13
                tmRecPtr.lPort = 0
                tmRecPtr.sName = lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "z.spooler|s.device.name", True)
            Case lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_INT_LASER_PRINTER
                tmRecPtr.lIntType = 14
                tmRecPtr.lPort = 0
                tmRecPtr.sName = lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "z.laser.printer|s.device.name", True)
            Case lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_INT_USB
                tmRecPtr.lIntType = 5
                tmRecPtr.lPort = 0
                tmRecPtr.sName = ""
                tmRecPtr.bSignature = False
                ' The handle closed before the Select is marked invalid here, so the USB path
                ' starts without an open device.
                tmRecPtr.hUsb = cnINVALID_HANDLE_VALUE
                tmRecPtr.bHid = lib_3libbase_clsBaseCOM_DefInstance.bCOMcbool(lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "z.usb|b.hid", True))
                tmRecPtr.oHid.lVendorId = lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "z.usb|l.hid.vendor.id", True))
                tmRecPtr.oHid.lProductId = lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "z.usb|l.hid.product.id", True))
                If tmRecPtr.bHid = True Then
                    tmRecPtr.oHid.sDeviceName = lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "z.usb|s.hid.device.name", False)
                    ' The device count comes from p_lHidGetDeviceList, which also fills
                    ' sDeviceList; the list is treated as 1-based, because entry 1 is taken as the
                    ' default name.
                    tmRecPtr.oHid.lDeviceCnt = p_lHidGetDeviceList(tmRecPtr.oHid, tmRecPtr.oHid.sDeviceList)
                    ' A configured HID device name always wins, and the first enumerated device is
                    ' used only when the name is blank and at least one device was found.
                    If CodeArchitects.VB6Library.VB6Methods.Len6(tmRecPtr.oHid.sDeviceName) = 0 And tmRecPtr.oHid.lDeviceCnt > 0 Then
                        tmRecPtr.oHid.sDeviceName = tmRecPtr.oHid.sDeviceList(1)
                    End If
                Else
                    ' Non-HID USB printers record a device count of zero, so any older device list
                    ' is no longer counted.
                    tmRecPtr.oHid.lDeviceCnt = 0
                End If
        End Select

        ' From here on the settings apply to every interface type, including an interface value
        ' that matched none of the cases.
        tmRecPtr.sControlLanguage = lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "s.control.language", True)
        tmRecPtr.bGraphicDownload = lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "b.graphic.download", True)
        tmRecPtr.bSpool = lib_3libbase_clsBaseCOM_DefInstance.bCOMcbool(lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "b.spool", True))
        tmRecPtr.sGraphicChars = p_sGetCodedSequence(lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "s.graphic.chars", True))
        ' A blank graphic character setting falls back to the fixed six-character default.
        If CodeArchitects.VB6Library.VB6Methods.Len6(tmRecPtr.sGraphicChars) = 0 Then tmRecPtr.sGraphicChars = "++++-|"
        oParse = New StringParse
        oParse.sFullString = lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "s.graphic.names", True)
        ' With no names, the array keeps the single unused slot from the reset, so its upper bound
        ' stays 0.
        lLen = oParse.lCount
        If lLen > 0 Then
            ReDim tmRecPtr.sGraphicNames(lLen)
        End If
        sText = ""
        For iPos = 1 To lLen
            sText = oParse.sGetSegment(iPos)
            ' Each listed name is its own ini section, and a name is stored only if
            ' "<name>|Enabled" is true. If the second of three names is disabled, slot 2 stays
            ' unfilled while slots 1 and 3 hold their names.
            If lib_3libbase_clsBaseCOM_DefInstance.bCOMcbool(lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, sText & "|Enabled", True)) = True Then
                tmRecPtr.sGraphicNames(iPos) = sText
            End If
        Next iPos

        ' oParse is released here, and the remaining settings are read without it.
        oParse = Nothing
        With tmRecPtrCodes
            ' Each printer control code is read from the device section and converted the same
            ' way, so a blank setting stays blank except for sCrLf, which gets a fallback further
            ' down.
            .sCrLf = p_sGetCodedSequence(lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "s.crlf", True))
            .sOpenGate = p_sGetCodedSequence(lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "s.open.gate", True))
            .sCloseGate = p_sGetCodedSequence(lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "s.close.gate", True))
            .sCutPaper = p_sGetCodedSequence(lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "s.cut.paper", True))
            .sFastEject = p_sGetCodedSequence(lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "s.fast.eject", True))
            .sDblWideChrs = p_sGetCodedSequence(lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "s.dbl.wide", True))
            .sSngWideChrs = p_sGetCodedSequence(lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "s.sng.wide", True))
            .sSlowEject = p_sGetCodedSequence(lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "s.slow.eject", True))
            .sBlankSpacing = p_sGetCodedSequence(lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "s.blank.spacing", True))
            .sPrimaryColor = p_sGetCodedSequence(lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "s.primary.color", True))
            .sAlternateColor = p_sGetCodedSequence(lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "s.alternate.color", True))
            .sInitialize = p_sGetCodedSequence(lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "s.initialize", True))
        End With
        'Do while beginning of tear message exists
        sArg = lib_3libbase_clsRETINI_DefInstance.sRETINIgetDefaultFirst(sShortName, "z.bot|s.text")
        ' Tear messages are read by short name rather than by device section, through the
        ' First/Next iteration. Slot 0 is left unused, and each non-blank text is appended at the
        ' next index until a blank one ends the loop.
        Do While CodeArchitects.VB6Library.VB6Methods.Len6(sArg) > 0
            lLen = CodeArchitects.VB6Library.VB6ArrayMethods.UBound6(tmBotStrings, 1) + 1
            ReDim Preserve tmBotStrings(lLen)
            tmBotStrings(lLen).sText = p_sGetCodedSequence(sArg)
            sArg = lib_3libbase_clsRETINI_DefInstance.sRETINIgetDefaultNext(sShortName, "z.bot|s.text")
        Loop
        lLen = 1
        sArg = lib_3libbase_clsRETINI_DefInstance.sRETINIgetDefaultFirst(sShortName, "z.bot|s.trans.type")
        ' Transaction types are matched to the texts by position, and the loop runs once per
        ' stored text, so extra values are ignored. Val gives 0 for any non-numeric value, so with
        ' three texts and the values "2" and "x", entries 1 and 2 get 2 and 0.
        Do While lLen <= CodeArchitects.VB6Library.VB6ArrayMethods.UBound6(tmBotStrings, 1)
            tmBotStrings(lLen).lTransType = Val(sArg)
            lLen = lLen + 1
            sArg = lib_3libbase_clsRETINI_DefInstance.sRETINIgetDefaultNext(sShortName, "z.bot|s.trans.type")
        Loop
        lLen = 1
        sArg = lib_3libbase_clsRETINI_DefInstance.sRETINIgetDefaultFirst(sShortName, "z.bot|s.receipt.type")
        ' Receipt types are matched to the texts in the same positional way, restarting at index 1
        ' with its own First/Next walk.
        Do While lLen <= CodeArchitects.VB6Library.VB6ArrayMethods.UBound6(tmBotStrings, 1)
            tmBotStrings(lLen).lReceiptType = Val(sArg)
            lLen = lLen + 1
            sArg = lib_3libbase_clsRETINI_DefInstance.sRETINIgetDefaultNext(sShortName, "z.bot|s.receipt.type")
        Loop

        'Do while end of tear message exists
        sArg = lib_3libbase_clsRETINI_DefInstance.sRETINIgetDefaultFirst(sShortName, "z.eot|s.text")
        ' End-of-tear messages use the same three passes as the beginning messages, and they also
        ' start from index 1 after the reset to a single slot.
        Do While CodeArchitects.VB6Library.VB6Methods.Len6(sArg) > 0
            lLen = CodeArchitects.VB6Library.VB6ArrayMethods.UBound6(tmEotStrings, 1) + 1
            ReDim Preserve tmEotStrings(lLen)
            tmEotStrings(lLen).sText = p_sGetCodedSequence(sArg)
            sArg = lib_3libbase_clsRETINI_DefInstance.sRETINIgetDefaultNext(sShortName, "z.eot|s.text")
        Loop
        lLen = 1
        sArg = lib_3libbase_clsRETINI_DefInstance.sRETINIgetDefaultFirst(sShortName, "z.eot|s.trans.type")
        ' The number of end-of-tear texts bounds this pass, just as it does for the beginning
        ' messages.
        Do While lLen <= CodeArchitects.VB6Library.VB6ArrayMethods.UBound6(tmEotStrings, 1)
            tmEotStrings(lLen).lTransType = Val(sArg)
            lLen = lLen + 1
            sArg = lib_3libbase_clsRETINI_DefInstance.sRETINIgetDefaultNext(sShortName, "z.eot|s.trans.type")
        Loop
        lLen = 1
        sArg = lib_3libbase_clsRETINI_DefInstance.sRETINIgetDefaultFirst(sShortName, "z.eot|s.receipt.type")
        Do While lLen <= CodeArchitects.VB6Library.VB6ArrayMethods.UBound6(tmEotStrings, 1)
            tmEotStrings(lLen).lReceiptType = Val(sArg)
            lLen = lLen + 1
            sArg = lib_3libbase_clsRETINI_DefInstance.sRETINIgetDefaultNext(sShortName, "z.eot|s.receipt.type")
        Loop
        ' bmRecPtrCodes is set only when the whole method runs, so an early exit for a missing
        ' short name leaves it unchanged.
        bmRecPtrCodes = True '2.07'
        ' A blank line-end setting falls back to vbCrLf, so line output always has a terminator
        ' even when the ini leaves s.crlf empty.
        If CodeArchitects.VB6Library.VB6Methods.Len6(tmRecPtrCodes.sCrLf) = 0 Then
            tmRecPtrCodes.sCrLf = vbCrLf
        End If
        ' The TCP monitor settings are system preferences, not device settings, with defaults of
        ' off, an empty host and port 9000.
        bmTcpRecMon = lib_3libbase_clsBaseINI_DefInstance.bINIsysGetPreference("TcpRecMon", False)
        smTcpRecMonHost = lib_3libbase_clsBaseINI_DefInstance.sINIsysGetPreference("TcpRecMonHost", "")
        lmTcpRecMonPort = lib_3libbase_clsBaseINI_DefInstance.lINIsysGetPreference("TcpRecMonPort", 9000)
        'Set flag as closed
        bmTcpRecMonOpen = False
        ' These flags are set only after a successful read, which marks receipt output as enabled
        ' and devices as present.
        bmW40Enabled = True
        bmNoDevices = False

        ' The log entry names the short name, so the log shows which printer section was loaded.
        p_LogMsg("p_GetRecPtrConfig", sShortName + ": Receipt printer configured")
        Exit Sub
        Call frmError.Warning("retCatapult20.p_GetRecPtrConfig", Err.Number, "Oops!")
        Resume L1
L1:
    End Sub


End Class
