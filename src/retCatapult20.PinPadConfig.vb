' Reads one pin pad device's settings from the RET configuration into the shared tmPinPad record
' and into module fields such as file names, the protocol flag and the OPOS form table, which the
' rest of the partial class uses. It also pulls the encrypted card number out of a pin pad
' response into smIbmEftencryptedpan. p_GetEncryptedPan checks tmPinPad.bP2peSupport, which only
' p_GetPinPadConfig sets, so configuration has to run first for P2PE parsing to happen.
Option Strict Off
Option Explicit On

Imports CodeArchitects.VB6Library
Imports lib_3libbase

Partial Public Class retCatapult20
    Inherits VB6UserControl

    'CUSTOMER SECURE V3 APPROVED RESPONSE (0150)

    'OPOS PIN PAD FORM CONSTANTS AND VARIABLES

    '********************************************************************************************
    '  Module:  p_GetPinPadConfig
    ' Purpose:  Pinpad specific tmPinpad variables
    '********************************************************************************************
    Private Sub p_GetPinPadConfig(ByVal sDevice As String)

        Dim sShortName As String
        Dim sDownDir As String
        Dim sDevPath As String
        Dim sDefaultParameterLevel As String

        sDownDir = ""
        sDevPath = ""
        sShortName = "" 'MAY 27 2010

        'THIS PINENTRY FUNCTION ONLY SETS TRUE FOR PPAD DEVICES
        'CHECK CONFIGURATION
        If Not bmPinPadApp Then
            ' Leaving here before any field is reset means tmPinPad keeps whatever values it
            ' already held when bmPinPadApp is false.
            Exit Sub
        End If

        ' The short name is the key for the default lookups and for the DEBI0001/DEBI0002 protocol
        ' test below. An empty name ends configuration and leaves bmPacPinPad and bmNoDevices
        ' unchanged.
        sShortName = VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "ShortName", False)

        If VB6Methods.Len6(sShortName) = 0 Then
            Exit Sub
        End If

        ' The capability flags are cleared before reading so a reconfiguration never keeps flags
        ' from an earlier device. Each flag stays False unless its gate below passes.
        tmPinPad.bDisableDebit = False
        tmPinPad.sswUpdateMethod = VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "s.sw.update.method", True)
        tmPinPad.bmEmvAllowTechnicalFallback = VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.bCOMcbool(VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "b.emv.allow.technical.fallback", False))
        tmPinPad.bIinitialized = False
        tmPinPad.bP2peSupport = False
        tmPinPad.bEmvSupport = False
        tmPinPad.bEmvExternalAid = False
        tmPinPad.bEmvQuickChip = False
        tmPinPad.bContactlessEnabled = False

        'P2PE enabled for Omni
        If VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.bCOMcbool(VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable("DebitPad", "b.cap.p2pe", True)) Then
            tmPinPad.bP2peSupport = VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.bCOMcbool(VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable("DebitPad", "b.p2pe.enabled", False))
        End If

        ' Manual entry has no capability gate and is read straight from the DebitPad section.
        tmPinPad.bManualEntry = VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.bCOMcbool(VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable("DebitPad", "b.manual.enabled", False))
        If VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.bCOMcbool(VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable("DebitPad", "b.cap.emv", True)) Then
            tmPinPad.bEmvSupport = VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.bCOMcbool(VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable("DebitPad", "b.emv.enabled", False))
        End If

        If VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.bCOMcbool(VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable("DebitPad", "b.cap.contactless", True)) Then
            tmPinPad.bContactlessEnabled = VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.bCOMcbool(VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable("DebitPad", "b.contactless.enabled", False))
        End If

        ' Quick chip and external AID are only considered when EMV ended up enabled. Quick chip
        ' also needs bmOpt1754QuickChip to be true.
        If tmPinPad.bEmvSupport Then
            If VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.bCOMcbool(VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable("DebitPad", "b.cap.emv.quick.chip", True)) Then
                tmPinPad.bEmvQuickChip = bmOpt1754QuickChip
            Else
                tmPinPad.bEmvQuickChip = False
            End If

            If VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.bCOMcbool(VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable("DebitPad", "b.cap.emv.external.aid", True)) Then
                tmPinPad.bEmvExternalAid = p_bGetExternalAidOption()
            End If
        End If

        ' The Interface value picks the interface type code. An interface matching no case leaves
        ' lIntType, lPort and sName as they were, because they are not reset above.
        sDevPath = VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "Interface", True)
        Select Case sDevPath

            Case VisualBasic6_Support.lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_INT_COM()
                tmPinPad.lIntType = 1
                ' The port number is everything from the fourth character on, so "COM3" gives "3"
                ' and then 3. CInt throws on text that isn't numeric, and with no handler here the
                ' exception reaches the caller.
                tmPinPad.lPort = CInt(Mid(VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "z.com.port|s.com.port", True), 4))
                p_GetComConfig(sDevice, "z.com.port", tmPinPad.lPort)

            Case VisualBasic6_Support.lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_INT_MSCOM()
                tmPinPad.lIntType = 12
                tmPinPad.lPort = CInt(Mid(VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "z.mscom.port|s.com.port", True), 4))
                p_GetMscomConfig(sDevice, "z.mscom.port", tmPinPad.lPort)

            Case VisualBasic6_Support.lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_INT_OPOS()
                tmPinPad.lIntType = 4
                tmPinPad.sName = VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "z.opos|s.device.name", True)
                tmPinPad.sOPOSdescription = "Credit/Debit pad"

            ' The multiple monitor interface sets only the type code, with no port or device name.
            Case VisualBasic6_Support.lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_INT_MULTIPLE_MONITOR()
                tmPinPad.lIntType = 10

        End Select

        ' CBool accepts only "True", "False" or numeric text, so an empty or other value here
        ' throws, unlike the bCOMcbool conversions used above.
        tmPinPad.bSignature = CBool(VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "b.signature", True))
        tmPinPad.bConsumerDisplay = CBool(VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "b.consumer.display", True))

        ' These two flags come from the system INI Preferences section, not the device section,
        ' and default to False.
        tmPinPad.bSkipVersionCheck = VisualBasic6_Support.lib_3libbase_clsBaseINI_DefInstance.bINIsysReadBoolean("Preferences", "PinPadSkipVersionCheck", False)
        tmPinPad.bSkipDeviceIdCheck = VisualBasic6_Support.lib_3libbase_clsBaseINI_DefInstance.bINIsysReadBoolean("Preferences", "PinPadSkipDeviceIdCheck", False)

        tmPinPad.sProgramLevel = VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "s.program.level", True)
        tmPinPad.sParameterLevel = VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "s.parameter.level", True)
        tmPinPad.lCustDispLen = VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "l.cust.disp.width", True))
        lmIbmEftFileSystemLevel = VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "l.file.system.level", True))
        tmPinPad.lOposFontTypeface = VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "l.opos.font.typeface", True))
        tmPinPad.sDeviceNames = VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "s.device.names", True)
        tmPinPad.lLangsSupported = VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "l.langs.supported", True))

        ' At file system level 2 or higher the original protocol routine runs.
        ' bmPinPadOriginalProtocol is then forced False, whatever that call set.
        If lmIbmEftFileSystemLevel >= 2 Then
            p_bPinPadOriginalProtocol()
            bmPinPadOriginalProtocol = False
        End If

        ' A zero language count is replaced by 2.
        If tmPinPad.lLangsSupported = 0 Then
            tmPinPad.lLangsSupported = 2
        End If

        ' The display width is fixed at 40, replacing the l.cust.disp.width value read above.
        tmPinPad.lCustDispLen = 40

        ' Only the first three characters of the configured and default parameter levels are
        ' compared. With a default of "ABC05", a configured "ABC03" is kept, but "XYZ03" is
        ' replaced by "ABC05".
        sDefaultParameterLevel = VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetDefault(sShortName, "s.parameter.level")
        If Strings.Left(sDefaultParameterLevel, 3) <> Strings.Left(tmPinPad.sParameterLevel, 3) Then
            tmPinPad.sParameterLevel = sDefaultParameterLevel
        End If

        ' The default download directory for this short name is placed under the drivers
        ' directory. The program and parameter file names themselves come from the debit pad
        ' device section.
        sDownDir = VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetDefault(sShortName, "s.download.directory")
        sDownDir = VisualBasic6_Support.lib_3libbase_clsBaseFILE_DefInstance.sCOMfileAddPath(VisualBasic6_Support.lib_3libbase_clsBaseINI_DefInstance.sINIsysGetDirectory(VisualBasic6_Support.lib_3enum10_clsINIconst_DefInstance.sgINIDIR_DRIVERS(), False, False), sDownDir, "\", False)
        smIbmEftProgramFileName = VisualBasic6_Support.lib_3libbase_clsBaseFILE_DefInstance.sCOMfileAddPath(sDownDir, VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(VisualBasic6_Support.lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_DEV_DEBIT_PAD(), "s.program.file", True), "\", False)
        smIbmEftParameterFileName = VisualBasic6_Support.lib_3libbase_clsBaseFILE_DefInstance.sCOMfileAddPath(sDownDir, VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(VisualBasic6_Support.lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_DEV_DEBIT_PAD(), "s.parameter.file", True), "\", False)

        'IBM Pinpad Only pinpad supports
        If Not (sShortName = "DEBI0001" Or sShortName = "DEBI0002") Then
            ' Any short name other than DEBI0001 or DEBI0002 runs the same protocol call, and the
            ' flag again ends False.
            p_bPinPadOriginalProtocol()
            bmPinPadOriginalProtocol = False
        End If

        ' The form table exists only for the OPOS interface. ReDim without Preserve discards
        ' earlier entries; index 0 is unused and slots 6 and 10 are left empty.
        If tmPinPad.lIntType = 4 Then

            ReDim smOposPinPadFormNames(16)
            smOposPinPadFormNames(1) = VisualBasic6_Support.lib_3libbase_clsBaseFILE_DefInstance.sCOMfileAddPath(sDownDir, "offline.icg", "\", False)
            smOposPinPadFormNames(2) = VisualBasic6_Support.lib_3libbase_clsBaseFILE_DefInstance.sCOMfileAddPath(sDownDir, "swipe.icg", "\", False)
            smOposPinPadFormNames(3) = VisualBasic6_Support.lib_3libbase_clsBaseFILE_DefInstance.sCOMfileAddPath(sDownDir, "payCD.icg", "\", False)
            smOposPinPadFormNames(4) = VisualBasic6_Support.lib_3libbase_clsBaseFILE_DefInstance.sCOMfileAddPath(sDownDir, "payCG.icg", "\", False)
            smOposPinPadFormNames(5) = VisualBasic6_Support.lib_3libbase_clsBaseFILE_DefInstance.sCOMfileAddPath(sDownDir, "payCDG.icg", "\", False)
            smOposPinPadFormNames(6) = ""
            smOposPinPadFormNames(7) = VisualBasic6_Support.lib_3libbase_clsBaseFILE_DefInstance.sCOMfileAddPath(sDownDir, "cashS.icg", "\", False)
            smOposPinPadFormNames(8) = VisualBasic6_Support.lib_3libbase_clsBaseFILE_DefInstance.sCOMfileAddPath(sDownDir, "cashM.icg", "\", False)
            smOposPinPadFormNames(9) = VisualBasic6_Support.lib_3libbase_clsBaseFILE_DefInstance.sCOMfileAddPath(sDownDir, "cashL.icg", "\", False)
            smOposPinPadFormNames(10) = ""
            smOposPinPadFormNames(11) = VisualBasic6_Support.lib_3libbase_clsBaseFILE_DefInstance.sCOMfileAddPath(sDownDir, "amtV.icg", "\", False)
            smOposPinPadFormNames(12) = VisualBasic6_Support.lib_3libbase_clsBaseFILE_DefInstance.sCOMfileAddPath(sDownDir, "sign.icg", "\", False)
            smOposPinPadFormNames(13) = VisualBasic6_Support.lib_3libbase_clsBaseFILE_DefInstance.sCOMfileAddPath(sDownDir, "waitcash.icg", "\", False)
            smOposPinPadFormNames(14) = VisualBasic6_Support.lib_3libbase_clsBaseFILE_DefInstance.sCOMfileAddPath(sDownDir, "auth.icg", "\", False)
            ' The approved form goes in the slot named by lmOPOS_PINPAD_FORM_APPROVED, while the
            ' literal indexes on the other lines skip 15.
            smOposPinPadFormNames(lmOPOS_PINPAD_FORM_APPROVED) = VisualBasic6_Support.lib_3libbase_clsBaseFILE_DefInstance.sCOMfileAddPath(sDownDir, "approved.icg", "\", False)
            smOposPinPadFormNames(16) = VisualBasic6_Support.lib_3libbase_clsBaseFILE_DefInstance.sCOMfileAddPath(sDownDir, "declined.icg", "\", False)

        End If

        ' The EMV fallback list is built only when EMV support was enabled above.
        If tmPinPad.bEmvSupport Then
            p_InitEmvFallbackAllowedList()
        End If
        ' These two flags change only when every step above has completed without an exit or
        ' exception.
        bmPacPinPad = True    'TRUE IF PAC PIN PAD

        bmNoDevices = False
        p_LogMsg("p_GetPinPadConfig", sShortName & ": Pinpad configured")

    End Sub

    '*****************************************************************************************
    '   SUBROUTINE:  p_GetEncryptedPan
    '       PURPOSE: Get the encrypted PAN from the pin pad response
    '   PARAMETERS: sMessage = pin pad response string
    '      GLOBALS: smIbmEftencryptedpan = encrypted PAN
    ' DESCRIPTIONS: Gets the encrypted pan buffer field
    ' MAINTENANCE: MAR 16 09 - CR0023 1754L IBM Encrypted v1 processing
    '        DATE: 08/22/2005
    '*****************************************************************************************
    Private Sub p_GetEncryptedPan(ByVal sMessage As String)
        Dim iPosStart As Integer
        Dim oStringParse As StringParse
        Dim smStringToParse As String = ""
        '----------------------------------------------------------------------------------
        ' BOE - CR0023 1754L IBM Encrypted v1 processing
        '----------------------------------------------------------------------------------
        Try
            ' Both outputs are cleared first, so a pad without P2PE support, or a message that
            ' fails the checks below, leaves them empty. smIbmEftP2peEtb is only cleared in this
            ' routine.
            smIbmEftencryptedpan = ""
            smIbmEftP2peEtb = ""

            If Not tmPinPad.bP2peSupport Then
                Exit Sub
            End If
            '----------------------------------------------------------------------------------
            ' EOE - CR0023 1754L IBM Encrypted v1 processing
            '----------------------------------------------------------------------------------

            If "29.60000406" = Mid(sMessage, 2, 11) Then

                smStringToParse = ""

                Select Case Mid(smAuthMessage, 62, 1)
                    Case "D", "d"
                    Case "T"
                    Case Else
                        Exit Sub
                End Select

                smStringToParse = Mid(smAuthMessage, 63)

                ' The number is the text from character 63 up to the first "=". For example,
                ' "D1234=5678" starting at character 62 gives "1234". With no "=" (position 0), or
                ' "=" as the first character (position 1), the whole remaining text is kept.
                iPosStart = InStr(smStringToParse, "=")
                If iPosStart > 1 Then
                    smStringToParse = Strings.Left(smStringToParse, iPosStart - 1)
                End If
                smIbmEftencryptedpan = smStringToParse

            Else

                oStringParse = New StringParse
                oStringParse.sSeparator = "^"
                ' The inner Mid takes characters 13 through Len-1, dropping the final character,
                ' and the outer Mid then drops character 13. For a message of 20 characters that
                ' leaves characters 14 to 19, and the first "^" segment is the encrypted number. A
                ' message shorter than 13 characters gives Mid a negative length, which it
                ' rejects, so control lands in the Catch.
                oStringParse.sFullString = Mid(Mid(sMessage, 13, VB6Methods.Len6(sMessage) - 13), 2)
                smIbmEftencryptedpan = oStringParse.sGetSegment(1)
                oStringParse = Nothing

                Exit Sub

            End If

        Catch ex As Exception
            ' Any exception is reported as a warning with Err.Number and is not rethrown. The
            ' number then keeps whatever it held when the failure occurred, which is empty unless
            ' the failure came after the assignment.
            frmError.Warning("retCatapult20.p_GetEncryptedPan", Err.Number, "Oops!")
        End Try
    End Sub

End Class
