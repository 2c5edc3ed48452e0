' Reads per-device settings from the RETINI configuration store and fills this control's records
' for a handheld unit, magstripe readers, a MICR reader, and parallel and MSComm serial ports.
' Each device reader looks up the device's ShortName and returns at once if it is empty. Otherwise
' it branches on the Interface value to fill the matching record. For serial interfaces it hands
' the port number to a port reader, which grows the shared port array to reach that index before
' anything is written to it. After the branch, the reader sets the device's presence flag, clears
' bmNoDevices and logs the result, while any run-time error goes to frmError.Warning and ends the
' routine.
Imports CatEnum, lib_3libbase, CodeArchitects.VB6Library
Imports lib_3enum10

Partial Public Class retCatapult20
    Inherits VB6UserControl

    '****************************************************************
    ' Module data
    '****************************************************************
    Private bmPacMultipleSelectsRead As Boolean

Private Sub p_GetHandheldConfig(ByVal sDevice As String)
    Dim sShortName    As String
    Dim sInterface    As String
    Dim sHandheldType As String
    
    sShortName = ""
    sInterface = ""
    sHandheldType = ""
On Error GoTo ERROR1

    ' The type is reset before the ShortName check, so a device with no ShortName, an interface
    ' matching neither branch, or an unrecognised type string all leave the handheld marked
    ' unknown.
    tmHandheld.lHandheldType=cgDEV_UNKNOWN
    
    sShortName = lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "ShortName", False)
    ' An empty ShortName means the device is not configured; the presence flags below stay
    ' untouched.
    If VB6Methods.Len6(sShortName) = 0 Then Exit Sub
    
    sInterface = lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "Interface", True)
    Select Case sInterface
        Case lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_INT_COM
            tmHandheld.lIntType =cgINT_COM
            ' Mid$ from position 4 drops the first three characters and keeps the rest, so a value
            ' of "COM3" gives "3", which is implicitly converted to the Integer port number.
            tmHandheld.lPort = Mid$(lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "z.com.port|s.com.port", True), 4)
            tmHandheld.sBuffer = ""
            sHandheldType = lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "s.handheld.type", True)
            Select Case sHandheldType
            Case "IST"
                tmHandheld.lHandheldType = egHandheldType.lgHANDHELD_IST
            Case "LDT"
                tmHandheld.lHandheldType = egHandheldType.lgHANDHELD_LDT
            Case "Telxon"
                tmHandheld.lHandheldType = egHandheldType.lgHANDHELD_TELXON
            ' An unknown type string only raises a warning; the port is still configured and the
            ' handheld flag still set, with the type left at unknown.
            Case Else
                Call frmError.Warning("3ret20.p_GetHandheldConfig", -1, sHandheldType+": Unknown handheld type.")
            End Select

            ' The port's tmCOM entry is tagged as handheld input only after p_GetComConfig has run
            ' for that port.
            Call p_GetComConfig(sDevice, "z.com.port", tmHandheld.lPort)
            tmCOM(tmHandheld.lPort).lInputDevType = cgINDEV_HANDHELD
        Case lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_INT_MSCOM
            tmHandheld.lIntType =cgINT_MSCOM
            tmHandheld.lPort = Mid$(lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "z.mscom.port|s.com.port", True), 4)
            tmHandheld.sBuffer = ""


            sHandheldType = lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "s.handheld.type", True)
            Select Case sHandheldType
            Case "IST"
                tmHandheld.lHandheldType = egHandheldType.lgHANDHELD_IST
            Case "LDT"
                tmHandheld.lHandheldType = egHandheldType.lgHANDHELD_LDT
            Case "Telxon"
                tmHandheld.lHandheldType = egHandheldType.lgHANDHELD_TELXON
            Case Else
                Call frmError.Warning("3ret20.p_GetHandheldConfig", -1, sHandheldType+": Unknown handheld type.")
            End Select

            ' p_GetMscomConfig grows tmMSCOM to include this port, so the indexed write on the
            ' next line must come after it.
            Call p_GetMscomConfig(sDevice, "z.mscom.port", tmHandheld.lPort)
            tmMSCOM(tmHandheld.lPort).lInputDevType = cgINDEV_HANDHELD
    End Select
    ' Reached for any non-empty ShortName, even when the Interface value matched neither branch.
    bmPacHandheld = True
    bmNoDevices = False
    Call p_LogMsg("p_GetHandheldConfig", sShortName & ": Handheld configured")
    Exit Sub
ERROR1:
    Call frmError.Warning("retCatapult20.p_GetHandheldConfig", Err.Number, "Oops!")
    ' Resume clears the error and jumps to the end, so the routine returns normally after the
    ' warning.
    Resume L1
L1:
End Sub

''' <summary>
''' Ensures tmLPT has a slot at index lPort and records the port number and name there. For example,
''' with an upper bound of 2 and lPort 5, the array grows to 0..5 and slots 3, 4 and 5 get zeroed
''' fields, while existing slots keep their data.
''' </summary>
Private Sub p_GetLptConfig(ByVal sDevice As String, ByRef lPort As Integer)
    Dim l As Integer
    
On Error GoTo Error1
    l = VB6ArrayMethods.UBound6(tmLPT, 1)
    If lPort > l Then
        ReDim Preserve tmLPT(0 To lPort)
        While l < lPort
            l = l + 1
            tmLPT(l).iFD = 0
            tmLPT(l).lPort = 0
            tmLPT(l).bOpened = False
        End While
    End If
    tmLPT(lPort).lPort = lPort
    tmLPT(lPort).sPortName = lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "z.lpt.port|s.lpt.port", True)
    
    Exit Sub
Error1:
    Call frmError.Warning("retCatapult20.p_GetLptConfig", Err.Number, "Oops!")
End Sub

'''***********************************************************************************************
Private Sub p_GetMagstripeConfig(ByVal sDevice As String)
    Dim n            As Boolean
    Dim l As Integer
    Dim sShortName   As String
    Dim sInterface   As String
    
On Error GoTo ERROR1
    sShortName = lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "ShortName", False)
    sInterface = ""
    If VB6Methods.Len6(sShortName) = 0 Then Exit Sub

    ' Chooses the slot to fill. If slot 1 is still not configured, the current last slot is
    ' reused; otherwise the array grows by one. For example, with an upper bound of 1 and slot 1
    ' configured, it grows to 0..2 and slot 2 is filled.
    l = VB6ArrayMethods.UBound6(tmMagstripe, 1)
    If tmMagstripe(1).lIntType <> cgINT_NOT_CONFIGURED Then
        ReDim Preserve tmMagstripe(0 To l + 1)
        l = l + 1
    End If
    
    sInterface = lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "Interface", True)
    Select Case sInterface
        Case lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_INT_PAC
            ' Under the PAC interface, the b.is.pac switch is read from the custom device section
            ' rather than from sDevice.
            n  = lib_3libbase_clsBaseCOM_DefInstance.bCOMcbool(lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_DEV_CUSTOM, "b.is.pac", True))
            If n Then
                tmMagstripe(l).lIntType =cgINT_PAC
            Else 'if PdQComm isn't installed just Confuse the customer further by configuring a Com wedge
                tmMagstripe(l).lIntType =cgINT_COM
                ' The fallback takes its port and serial settings from the custom device section
                ' too, not from the magstripe's own section.
                tmMagstripe(l).lPort = Mid$(lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_DEV_CUSTOM, "z.com.port|s.com.port", True), 4)
                     Call p_GetComConfig(lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_DEV_CUSTOM, "z.com.port", tmMagstripe(l).lPort)
                     tmCOM(tmMagstripe(l).lPort).lInputDevType =cgINDEV_MAGSTRIPE
            End If
        Case lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_INT_COM
             tmMagstripe(l).lIntType =cgINT_COM
             tmMagstripe(l).lPort = Mid$(lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "z.com.port|s.com.port", True), 4)
                  Call p_GetComConfig(sDevice, "z.com.port", tmMagstripe(l).lPort)
                  tmCOM(tmMagstripe(l).lPort).lInputDevType =cgINDEV_MAGSTRIPE
        Case lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_INT_OPOS
            tmMagstripe(l).lIntType =cgINT_OPOS
            tmMagstripe(l).sName = lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "z.opos|s.device.name", True)
            tmMagstripe(l).sOPOSdescription = "Magstripe reader"
        Case lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_INT_WEDGE
            tmMagstripe(l).lIntType =cgINT_WEDGE
            ' The shift and keycode values come back as strings and are implicitly converted to
            ' the record's numeric fields.
            tmMagstripe(l).lShift = lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "z.keyboard.wedge|l.shift", True)
            tmMagstripe(l).lKeycode = lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "z.keyboard.wedge|l.keycode", True)
        ' Daisy-chain and multiple-monitor interfaces only record the interface type; no port or
        ' name is read.
        Case lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_INT_DAISY_CHAIN
            tmMagstripe(l).lIntType = cgINT_DAISY_CHAIN
        Case lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_INT_MULTIPLE_MONITOR
            tmMagstripe(l).lIntType =cgINT_MULTIPLE_MONITOR
    End Select
    bmPacMagstripe = True
    bmNoDevices = False
    Call p_LogMsg("p_GetMagstripeConfig", sShortName & ": Magstripe configured")
    Exit Sub
ERROR1:
    Call frmError.Warning("retCatapult20.p_GetMagstripeConfig", Err.Number, "Oops!")
    Resume L1
L1:
End Sub
'''***********************************************************************************************
Private Sub p_GetMicrConfig(ByVal sDevice As String)
    Dim sShortName   As String
    Dim sInterface   As String
    
    sShortName = ""
    sInterface = ""
On Error GoTo ERROR1

    ' Set before the ShortName check, so it is reset on every call, configured or not.
    bmMicrFirstArm = True      'Assume first arm of ejector event

    sShortName = lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "ShortName", False)
    If VB6Methods.Len6(sShortName) = 0 Then Exit Sub
    
    ' Clearing the port and sequences first keeps values from an earlier call from surviving into
    ' interfaces that do not set them.
    tmMicr.lPort = 0
    tmMicr.sInitialize = ""
    tmMicr.sEnableSequence = ""
    tmMicr.sDisableSequence = ""
    tmMicr.sReadCheck = ""
    tmMicr.sEjectCheck = ""
    
    sInterface = lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "Interface", True)
    Select Case sInterface
        Case lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_INT_COM
            tmMicr.lIntType =cgINT_COM
            tmMicr.lPort = Mid$(lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "z.com.port|s.com.port", True), 4)
            ' Each sequence string is passed through p_sGetCodedSequence before it is stored.
            tmMicr.sInitialize = p_sGetCodedSequence(lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "s.initialize", True))
            tmMicr.sEnableSequence = p_sGetCodedSequence(lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "s.enable.sequence", True))
            tmMicr.sDisableSequence = p_sGetCodedSequence(lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "s.disable.sequence", True))
            tmMicr.sReadCheck = p_sGetCodedSequence(lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "s.read.check", True))
            tmMicr.sEjectCheck = p_sGetCodedSequence(lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "s.eject.check", True))
                  Call p_GetComConfig(sDevice, "z.com.port", tmMicr.lPort)
        ' Daisy chain reads the same five sequences as the COM branch but sets no port and calls
        ' no port reader.
        Case lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_INT_DAISY_CHAIN
            tmMicr.lIntType = 7
            tmMicr.sInitialize = p_sGetCodedSequence(lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "s.initialize", True))
            tmMicr.sEnableSequence = p_sGetCodedSequence(lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "s.enable.sequence", True))
            tmMicr.sDisableSequence = p_sGetCodedSequence(lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "s.disable.sequence", True))
            tmMicr.sReadCheck = p_sGetCodedSequence(lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "s.read.check", True))
            tmMicr.sEjectCheck = p_sGetCodedSequence(lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "s.eject.check", True))
        Case lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_INT_OPOS
            tmMicr.lIntType =cgINT_OPOS
            tmMicr.sName = lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "z.opos|s.device.name", True)
            tmMicr.sOPOSdescription = "MICR reader"
        Case lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_INT_MULTIPLE_MONITOR
            tmMicr.lIntType =cgINT_MULTIPLE_MONITOR

    End Select
    
    ' True only when the short name is exactly "MICR0003"; any other device clears it.
    bmMicrWin7Fix = (sShortName = "MICR0003")
    bmPacMicr = True
    bmNoDevices = False
    Call p_LogMsg("p_GetMicrConfig", sShortName & ": Micr configured")
    Exit Sub
ERROR1:
    Call frmError.Warning("retCatapult20.p_GetMicrConfig", Err.Number, "Oops!")
    Resume L1
L1:
End Sub

''' <summary>
''' Prepares tmMSCOM(lCommPort) for the device. It grows the array to reach the port, loads the
''' MSComm control-array element once per port, and builds the settings string and handshake mode
''' from the device's settings.
''' </summary>
Private Sub p_GetMscomConfig(ByVal sDevice As String, ByVal sPrefix As String, ByVal lCommPort As Integer)
    Dim l As Integer
    Dim sVariable As String
    
    sVariable = ""
On Error GoTo ERROR1
    ' New slots between the old upper bound and lCommPort are given default values. That includes
    ' bMScommLoaded = False, which the load check below depends on.
    If lCommPort > VB6ArrayMethods.UBound6(tmMSCOM, 1) Then
        l = VB6ArrayMethods.UBound6(tmMSCOM, 1)
        ReDim Preserve tmMSCOM(0 To lCommPort)
        While l < lCommPort
            l = l + 1
            tmMSCOM(l).bMScommLoaded = False
            tmMSCOM(l).lCommPort = 0
            tmMSCOM(l).sPortSettings = ""
            tmMSCOM(l).lInputDevType = 0
            tmMSCOM(l).lHandshaking = 0
            tmMSCOM(l).bDTRenable = False
            tmMSCOM(l).bIsTxEmptyWarn = False
        End While
    End If
    ' The control element is loaded at most once per port, so a second device sharing the port
    ' reuses it.
    If Not tmMSCOM(lCommPort).bMScommLoaded Then
        Call COMcontrolArrayLoad(MSComm, lCommPort)
        tmMSCOM(lCommPort).bMScommLoaded = True
    End If
    tmMSCOM(lCommPort).lCommPort = lCommPort
    
    ' With the default "z.mscom.port", the keys become like "z.mscom.port|s.baud".
    sPrefix = sPrefix + "|" ' added to enable correct loading of SHP2 configurations when using clsRETINIConst_DefInstance
    
    sVariable = lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, sPrefix+"s.baud", True)
    tmMSCOM(lCommPort).sPortSettings = sVariable
    
    sVariable = lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, sPrefix+"s.parity", True)
    ' Only the first character of the parity is kept. With baud "9600", parity "None", data bits
    ' "8" and stop bits "1", the string builds up to "9600,N,8,1".
    tmMSCOM(lCommPort).sPortSettings = tmMSCOM(lCommPort).sPortSettings + "," + Strings.Left(sVariable, 1)
    
    sVariable = lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, sPrefix+"s.data.bits", True)
    tmMSCOM(lCommPort).sPortSettings = tmMSCOM(lCommPort).sPortSettings + "," + sVariable
    
    sVariable = lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, sPrefix+"s.stop.bits", True)
    tmMSCOM(lCommPort).sPortSettings = tmMSCOM(lCommPort).sPortSettings + "," + sVariable
    
    sVariable = lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, sPrefix+"s.handshake", True)
    Select Case sVariable
        Case "None"
            tmMSCOM(lCommPort).lHandshaking = cgHANDSHAKE_NONE
        Case "XON"
            tmMSCOM(lCommPort).lHandshaking = cgHANDSHAKE_XON
        Case "RTS"
            tmMSCOM(lCommPort).lHandshaking = cgHANDSHAKE_RTS
        Case "Both"
            tmMSCOM(lCommPort).lHandshaking = cgHANDSHAKE_BOTH
        Case "Triad"
            tmMSCOM(lCommPort).lHandshaking = cgHANDSHAKE_TRIAD
        Case "TriadRTS"
            tmMSCOM(lCommPort).lHandshaking = cgHANDSHAKE_TRIAD_RTS
        ' An unrecognised value is only logged; lHandshaking keeps its previous value, or 0 for a
        ' slot created by this call.
        Case Else
            Call p_LogMsg("p_GetMscomConfig", sVariable + ": unsupported value for s.handshake setting")
    End Select
    
    ' The setting is read as a string and implicitly converted to Boolean; a value that cannot be
    ' converted raises an error and goes to the handler.
    tmMSCOM(lCommPort).bDTRenable = lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, sPrefix+"b.DTRenable", True)
    
    Exit Sub
ERROR1:
    Call frmError.Warning("retCatapult20.p_GetMscomConfig", Err.Number, "Oops!")
    Resume L1
L1:
End Sub

End Class
