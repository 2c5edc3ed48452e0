Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports VB6 = VisualBasic6_Support
Imports System.Runtime.InteropServices
Imports CodeArchitects.VB6Library
Imports VB_Val = CodeArchitects.VB6Library.VB6Conversion
Imports VB_Hex = CodeArchitects.VB6Library.VB6Conversion
Partial Public Class retCatapult20
	Inherits CodeArchitects.VB6Library.VB6UserControl
	
    '+++VB9+++
    Private Function p_bOpenCommPort(ByRef lPort As Integer) As Object
        '+++VB9+++
        '-----------------------------------------------------------------------------------------------------
        Dim tDCB As lib_3enum10.DCB
        Dim lReturn As Object 'Integer
        Dim sMsg As String
        Dim iAttempts As Short
        Dim pCtl As ocxw_pdqcom32.VB6PDQComm
        Dim sSource As String, sDescription As String
        Dim ex As Exception

        sMsg = ""

        Try

            ' ASSUME NOTHING.
            lReturn = False

            '------------------------------------------------------------------------------------------------------
            ' ONE-TIME ROUTINE:
            ' Initialize the type. Note that the ports must be configured first,  so that the software
            ' can match on the port number.
            '------------------------------------------------------------------------------------------------------
            If lPort <> tmCOM(lPort).lCommPort Then
                ' This only logs a mismatch and then carries on opening the port. The table must
                ' hold each port's settings at the index equal to its port number. For example,
                ' tmCOM(3).lCommPort must be 3.
                frmError.Logic("3ret20.p_bOpenCommPort", -1, "Oops!")
            End If 'If lPort <> tmCOM(lPort).lCommPort Then
            '------------------------------------------------------------------------------------------------------
            ' Set the current control.
            '------------------------------------------------------------------------------------------------------
            pCtl = Comm(lPort)
            With pCtl
                ' PORT NUMBER, SETTINGS, AND FLAGS MAY CHANGE,
                ' NOT JUST BETWEEN OPEN AND CLOSE, BUT BETWEEN CONFIGURE AND OPEN.
                ' SO SET EVERYTHING AGAIN HERE.
                .CommPort = CShort(lPort)
                ' SET DTR ACCORDING TO SETTING.
                .DTREnable = tmCOM(lPort).bDTRenable
                .Settings = tmCOM(lPort).sPortSettings
                ' ADDED FOR NEW VERSION 28.1005.41.1820:
                '  Unconditional bug fix.
                Select Case tmCOM(lPort).lHandshaking
                    ' Codes 0 to 5 are the handshaking settings from tmCOM. Any code outside that
                    ' range falls to Case Else and opens with no handshaking. It raises no error.
                    Case 0
                        ' DON'T JUST SET .Handshaking=none. THIS THROWS 380 ON THE PRINTER PORT AT OPEN.
                        .Handshaking = PdqcommLib.enumHandType.pdqNone
                        ' Codes 0 to 3 also set SThreshold to 2, so a send event fires when fewer
                        ' than two characters remain in the output buffer. Codes 4, 5 and unknown
                        ' codes leave SThreshold at whatever the control already holds.
                        .SThreshold = 2
                    Case 1
                        .Handshaking = PdqcommLib.enumHandType.pdqXOnXOff
                        .SThreshold = 2
                    Case 2
                        .SThreshold = 2
                        .Handshaking = PdqcommLib.enumHandType.pdqRTSCTS
                        .RTSEnable = True
                    Case 3
                        .RTSEnable = True
                        .SThreshold = 2
                        .Handshaking = PdqcommLib.enumHandType.pdqRTSCTSXOnXOff
                    Case 4
                        ' Handshaking code 4 means RTS/CTS only on the PAC command or data port.
                        ' On any other port it means no handshaking. An lCmdPort of 0 means no PAC
                        ' ports are set, so then every port gets pdqNone.
                        If tmPAC.lCmdPort <> 0 And (lPort = tmPAC.lCmdPort Or lPort = tmPAC.lDataPort) Then
                            .Handshaking = PdqcommLib.enumHandType.pdqRTSCTS
                        Else
                            .Handshaking = PdqcommLib.enumHandType.pdqNone
                        End If
                    Case 5
                        .Handshaking = PdqcommLib.enumHandType.pdqNone
                    Case Else
                        .Handshaking = PdqcommLib.enumHandType.pdqNone
                End Select
                ' OPEN THE PORT:
                ' BE SURE TO SET THE RTS FLAG BEFORE THE .PortOpen=.TRUE.
                .PortOpen = True

                ' The result is whatever PortOpen reports after the open. It stays False if the
                ' open raised an error, because the Catch leaves lReturn untouched.
                lReturn = .PortOpen

                If CBool(lReturn) Then
                    ' E-PORT 6
                    If tmPAC.lCmdPort <> 0 And (lPort = tmPAC.lCmdPort Or lPort = tmPAC.lDataPort) Then
                        ' TURN ON NT_SETCOMPORT_1_OUTPUT_BINARY (0x1000).
                        ' THIS SETS BINARY MODE.
                        ' IT'S OFF SO THAT EOF CHARACTERS DON'T SCREW UP DATA TRANSMITION
                        ' (THEY'RE JUST TRANSMITTED LIKE ANY OTHER BYTE).
                        ' MICROSOFT CALLS TURNING OFF THIS FLAG "TRANSMIT BINARY DATA."
                        ' ANY PORT CONNECTED TO THE CAT IS EFFECTIVELY TO BE IN BINARY MODE.
                        ' THIS IS BECAUSE WE CAN'T RISK THE SOFTWARE MISUING DATA FROM HIM.
                        ' ALSO, TURN ON NT_SETCOMPORT_1_INPUT_NO_NULL_CHECK (0x0800).
                        ' WHY?
                        ' BECAUSE THE CAT SENDS BINARY COMMANDS INTO US.
                        ' ON OUR END WE TREAT "NCTYPE C" PRINTER ACKS NAKS IN BINARY, DISAPLYING THEM IN BINARY.
                        ' THE END RESULT IN PARTICULAR IS THAT THE CAT FW IS IN BINARY MODE.
                        ' IF WE'RE NON-BINARY AND WE RECEIVE A NULL, WINDOWS WON'T TELL US ABOUT IT.
                        ' NORMALLY THIS BEHAVIOR IS DESIRABLE.  IT DISCARDS TRAILING NULLS ON PURE STRING MESSAGES.
                        ' HOWEVER, OUR PROTOCOL IS BINARY, AND SUCH MESSAGES CAN INCLUDE NULLS AT ANY POINT.
                        ' WE WANT THOSE NULLS!  WE DON'T WANT WINDOWS TO CUT THEM.
                        ' SO WE WANT AND NEED TO TURN OFF THIS FLAG.
                        ' THE ONLY WAY WE CAN OVERSEE OUR OWN DESTINY IS TO DO BOTH.
                        ' BE AWARE, NULLS *ARE* NORMALLY CONSIDERED WHITESPACE BY COM,
                        ' SO THIS ISN'T A MATTER OF SCHEME OR AESTHETICS BUT INTRINSIC CORRECTNESS.
                        If VB6.lib_3enum10_clsNativeMethodsKernel32_DefInstance.GetCommState(Comm(lPort).CommID, tDCB) = 0 Then
                            ' BUG 3139. ADDED INLINE COM ERROR PRINTING TO THE DEBUG FILE.
                            frmError.Warning("p_bOpenCommPort", -1, "Can't set up PAC port: " & VB6.lib_3enum10_clsNativeMethodsKernel32_DefInstance.GetLastError())
                        End If 'If GetCommState(...) = 0 Then
                        ' This sets fBinary (&H1) and clears fNull (&H800), so null bytes are kept
                        ' and the RTS control field stays as the open set it. Every other DCB field
                        ' goes back as GetCommState returned it; the comment above explains why
                        ' the binary protocol on the PAC ports needs both.
                        tDCB.Bits1 = (tDCB.Bits1 Or &H1) And Not &H800
                        If VB6.lib_3enum10_clsNativeMethodsKernel32_DefInstance.SetCommState(Comm(lPort).CommID, tDCB) = 0 Then
                            frmError.Warning("p_bOpenCommPort", -1, "Can't set up PAC port: " & VB6.lib_3enum10_clsNativeMethodsKernel32_DefInstance.GetLastError())
                        End If
                    End If
                End If 'If CBool(lReturn) Then

            End With 'pCtl
            pCtl = Nothing
            '-----------------------------------------------------------------------------------------------------

        Catch ex
            ' The open failed, so lReturn is still False. The numbers map to comm-control error
            ' texts for the log. Any unlisted number is logged as "Oops!".
            Select Case Err.Number
                Case 8000
                    sMsg = "Operation not valid while the port is opened"
                Case 8002
                    sMsg = "Invalid Port Number"
                Case 8005
                    sMsg = "Port already open"
                Case 8007
                    sMsg = "The Device 's baud rate is unsupported"
                Case 8008
                    sMsg = "The specified byte size is invalid"
                Case 8010
                    sMsg = "The hardware is not available (locked by another device)"
                Case 8012
                    sMsg = "The device is not open"
                Case 8013
                    sMsg = "The device is already open"
                Case 8019
                    sMsg = "Device busy"
                Case 8020
                    sMsg = "Error reading comm device"
                Case Else
                    sMsg = "Oops!"
            End Select 'Select Case
            'NOTE IF THIS IS COMMENTED, REMOVE sMsg, TOO!
            frmError.Warning("retCatapult20.p_bOpenCommPort", Err.Number, sMsg)
        End Try

        Return lReturn
        '~~~
    End Function

    '+++VB9+++
    Private Function p_bOpenMsCommPort(ByRef lPort As Integer) As Object
        '+++VB9+++
        '-----------------------------------------------------------------------------------------------------
        Dim tDCB As lib_3enum10.DCB
        Dim lReturn As Object 'Integer
        Dim sMsg As String
        Dim iAttempts As Short
        Dim pCtl As CodeArchitects.VB6Library.VB6MSComm
        Dim sSource As String, sDescription As String
        Dim ex As Exception

        sMsg = ""

        Try

            ' ASSUME NOTHING.
            lReturn = False

            '------------------------------------------------------------------------------------------------------
            ' ONE-TIME ROUTINE:
            ' Initialize the type. Note that the ports must be configured first,  so that the software
            ' can match on the port number.
            '------------------------------------------------------------------------------------------------------
            If lPort <> tmMSCOM(lPort).lCommPort Then
                ' The same rule for tmMSCOM. The entry for port n is read from index n, and a
                ' mismatch is logged but does not stop the open.
                frmError.Logic("3ret20.p_bOpenMsCommPort", -1, "Oops!")
            End If 'If lPort <> tmMSCOM(lPort).lCommPort Then
            '------------------------------------------------------------------------------------------------------
            ' Set the current control.
            '------------------------------------------------------------------------------------------------------
            pCtl = MSComm(lPort)
            With pCtl
                ' PORT NUMBER, SETTINGS, AND FLAGS MAY CHANGE,
                ' NOT JUST BETWEEN OPEN AND CLOSE, BUT BETWEEN CONFIGURE AND OPEN.
                ' SO SET EVERYTHING AGAIN HERE.
                .CommPort = CShort(lPort)
                ' SET DTR ACCORDING TO SETTING.
                .DTREnable = tmMSCOM(lPort).bDTRenable
                .Settings = tmMSCOM(lPort).sPortSettings
                ' ADDED FOR NEW VERSION 28.1005.41.1820:
                '  Unconditional bug fix.
                Select Case tmMSCOM(lPort).lHandshaking
                    ' The codes map as for PDQComm: 0 none, 1 XOn/XOff, 2 RTS, 3 RTS plus
                    ' XOn/XOff, 4 per PAC port, 5 and others none.
                    Case 0
                        ' DON'T JUST SET .Handshaking=none. THIS THROWS 380 ON THE PRINTER PORT AT OPEN.
                        .Handshaking = MSCommLib.HandshakeConstants.comNone
                        .SThreshold = 2
                    Case 1
                        .Handshaking = MSCommLib.HandshakeConstants.comXOnXoff
                        .SThreshold = 2
                    Case 2
                        .SThreshold = 2
                        .Handshaking = MSCommLib.HandshakeConstants.comRTS
                        .RTSEnable = True
                    Case 3
                        .RTSEnable = True
                        .SThreshold = 2
                        .Handshaking = MSCommLib.HandshakeConstants.comRTSXOnXOff
                    Case 4
                        ' Same rule as the PDQComm routine. Code 4 gives comRTS only when lCmdPort
                        ' is nonzero and this port is the PAC command or data port. Otherwise it
                        ' gives comNone.
                        If tmPAC.lCmdPort <> 0 And (lPort = tmPAC.lCmdPort Or lPort = tmPAC.lDataPort) Then
                            .Handshaking = MSCommLib.HandshakeConstants.comRTS
                        Else
                            .Handshaking = MSCommLib.HandshakeConstants.comNone
                        End If
                    Case 5
                        .Handshaking = MSCommLib.HandshakeConstants.comNone
                    Case Else
                        .Handshaking = MSCommLib.HandshakeConstants.comNone
                End Select
                ' Only the MSComm path sets RThreshold. At 1 the control raises a receive event
                ' for every character that arrives. Without it, incoming bytes would raise no
                ' receive event.
                .RThreshold = 1
                ' OPEN THE PORT:
                ' BE SURE TO SET THE RTS FLAG BEFORE THE .PortOpen=.TRUE.
                .PortOpen = True

                ' Returns the port's open state, boxed in an Object. Callers get False when the
                ' open failed or threw.
                lReturn = .PortOpen

                If CBool(lReturn) Then
                    ' E-PORT 6
                    If tmPAC.lCmdPort <> 0 And (lPort = tmPAC.lCmdPort Or lPort = tmPAC.lDataPort) Then
                        ' TURN ON NT_SETCOMPORT_1_OUTPUT_BINARY (0x1000).
                        ' THIS SETS BINARY MODE.
                        ' IT'S OFF SO THAT EOF CHARACTERS DON'T SCREW UP DATA TRANSMITION
                        ' (THEY'RE JUST TRANSMITTED LIKE ANY OTHER BYTE).
                        ' MICROSOFT CALLS TURNING OFF THIS FLAG "TRANSMIT BINARY DATA."
                        ' ANY PORT CONNECTED TO THE CAT IS EFFECTIVELY TO BE IN BINARY MODE.
                        ' THIS IS BECAUSE WE CAN'T RISK THE SOFTWARE MISUING DATA FROM HIM.
                        ' ALSO, TURN ON NT_SETCOMPORT_1_INPUT_NO_NULL_CHECK (0x0800).
                        ' WHY?
                        ' BECAUSE THE CAT SENDS BINARY COMMANDS INTO US.
                        ' ON OUR END WE TREAT "NCTYPE C" PRINTER ACKS NAKS IN BINARY, DISAPLYING THEM IN BINARY.
                        ' THE END RESULT IN PARTICULAR IS THAT THE CAT FW IS IN BINARY MODE.
                        ' IF WE'RE NON-BINARY AND WE RECEIVE A NULL, WINDOWS WON'T TELL US ABOUT IT.
                        ' NORMALLY THIS BEHAVIOR IS DESIRABLE.  IT DISCARDS TRAILING NULLS ON PURE STRING MESSAGES.
                        ' HOWEVER, OUR PROTOCOL IS BINARY, AND SUCH MESSAGES CAN INCLUDE NULLS AT ANY POINT.
                        ' WE WANT THOSE NULLS!  WE DON'T WANT WINDOWS TO CUT THEM.
                        ' SO WE WANT AND NEED TO TURN OFF THIS FLAG.
                        ' THE ONLY WAY WE CAN OVERSEE OUR OWN DESTINY IS TO DO BOTH.
                        ' BE AWARE, NULLS *ARE* NORMALLY CONSIDERED WHITESPACE BY COM,
                        ' SO THIS ISN'T A MATTER OF SCHEME OR AESTHETICS BUT INTRINSIC CORRECTNESS.
                        If VB6.lib_3enum10_clsNativeMethodsKernel32_DefInstance.GetCommState(MSComm(lPort).CommID, tDCB) = 0 Then
                            ' BUG 3139. ADDED INLINE COM ERROR PRINTING TO THE DEBUG FILE.
                            frmError.Warning("p_bOpenMsCommPort", -1, "Can't set up PAC port: " & VB6.lib_3enum10_clsNativeMethodsKernel32_DefInstance.GetLastError())
                        End If 'If GetCommState(...) = 0 Then
                        ' This sets fBinary (&H1) and clears fNull (&H800), so null bytes are kept
                        ' and the RTS control field stays as the open set it. Every other DCB field
                        ' goes back as GetCommState returned it. Keep the two routines in step when
                        ' either one changes.
                        tDCB.Bits1 = (tDCB.Bits1 Or &H1) And Not &H800
                        If VB6.lib_3enum10_clsNativeMethodsKernel32_DefInstance.SetCommState(MSComm(lPort).CommID, tDCB) = 0 Then
                            frmError.Warning("p_bOpenMsCommPort", -1, "Can't set up PAC port: " & VB6.lib_3enum10_clsNativeMethodsKernel32_DefInstance.GetLastError())
                        End If
                    End If
                End If 'If CBool(lReturn) Then

            End With 'pCtl
            pCtl = Nothing
            '-----------------------------------------------------------------------------------------------------

        Catch ex
            ' Same mapping as the PDQComm routine. An error here is only logged, and the function
            ' returns False.
            Select Case Err.Number
                Case 8000
                    sMsg = "Operation not valid while the port is opened"
                Case 8002
                    sMsg = "Invalid Port Number"
                Case 8005
                    sMsg = "Port already open"
                Case 8007
                    sMsg = "The Device 's baud rate is unsupported"
                Case 8008
                    sMsg = "The specified byte size is invalid"
                Case 8010
                    sMsg = "The hardware is not available (locked by another device)"
                Case 8012
                    sMsg = "The device is not open"
                Case 8013
                    sMsg = "The device is already open"
                Case 8019
                    sMsg = "Device busy"
                Case 8020
                    sMsg = "Error reading comm device"
                Case Else
                    sMsg = "Oops!"
            End Select 'Select Case
            'NOTE IF THIS IS COMMENTED, REMOVE sMsg, TOO!
            frmError.Warning("retCatapult20.p_bOpenMsCommPort", Err.Number, sMsg)
        End Try

        Return lReturn
        '~~~
    End Function

    '+++VB9+++
    Private Function p_bOposClaim(ByVal ctl As Object,
                   ByVal sDesc As String) As Boolean
        '+++VB9+++
        '---------------------------------------------------------------------------
        Dim bx As Boolean
        Dim iRet As Integer
        Dim nxErr As Short
        Dim ex As Exception

        Try
            bx = False

            ' Waits up to 2000 ms for exclusive access. Result codes other than the three listed
            ' return False with no warning logged.
            iRet = ctl.Claim(2000)

            Select Case iRet
                Case OPOS_SUCCESS
                    bx = True
                Case OPOS_E_ILLEGAL
                    frmError.Warning("retCatapult20.p_bOposClaim", iRet, "The OPOS " & sDesc & " cannot be claimed for exclusive access.")
                Case OPOS_E_TIMEOUT
                    frmError.Warning("retCatapult20.p_bOposClaim", iRet, "The OPOS " & sDesc & " is already claimed by another application.")
            End Select 'Select Case iRet

        Catch ex
            nxErr = VB.Err.Number
            frmError.Warning("retCatapult20.p_bOposClaim",
        nxErr, "Oops!")
        End Try

        Return bx
    End Function

    '+++VB9+++
    Private Function p_bOposClose(ByVal ctl As Object,
                   ByVal sDesc As String) As Boolean
        '+++VB9+++
        '---------------------------------------------------------------------------
        Dim bx As Boolean
        Dim iRet As Integer
        Dim nxErr As Short
        Dim ex As Exception

        Try
            bx = False

            ' Only OPOS_SUCCESS returns True. Any other result code returns False with nothing
            ' logged.
            iRet = ctl.Close

            Select Case iRet
                Case OPOS_SUCCESS
                    bx = True
            End Select 'Select Case iRet

        Catch ex
            nxErr = VB.Err.Number
            frmError.Warning("retCatapult20.p_bOposClose",
        nxErr, "Oops!")
        End Try

        Return bx
    End Function

    '+++VB9+++
    Private Function p_bOposGraphicDownload(ByVal sGraphicName As String, ByVal sGraphicFile As String, ByRef sErrorMessage As String) As Boolean
        '+++VB9+++
        '----------------------------------------------------------------------------------------------------------------------------
        ' PURPOSE: TO DOWNLOAD THE HEADER OR FOOTER LOGO INTO THE OPOS PRINTER.
        '----------------------------------------------------------------------------------------------------------------------------
        Dim n As Integer
        Dim lConstant As Integer
        Dim ex As Exception

        Try
            ' ASSUME NOTHING.
            p_bOposGraphicDownload = False

            ' BAIL IF DEVICE CANNOT DOWNLOAD LOGOS.
            If Not OPOSPrinter.CapRecBitmap Then
                ' A printer without receipt bitmap support returns False, so callers must not
                ' treat False as a download error only.
                GoTo pExit
            End If 'If Not OPOSPrinter.CapRecBitmap Then
            ' DETERMINE WHICH GRAPHIC THIS IS.
            Select Case sGraphicName
                ' Only these two names are accepted, and they map to bitmap numbers 1 and 2. Any
                ' other name returns False without touching the printer.
                Case "ReceiptLogo1"
                    lConstant = 1
                Case "ReceiptLogo2"
                    lConstant = 2
                Case Else
                    GoTo pExit
            End Select 'Select Case sGraphicName
            ' BAIL IF THIS GRAPHIC HAS ALREADY BEEN DOWNLOADED.
            If tmRecPtr.bBitmapsAreSet(lConstant) Then
                ' A slot flagged as set is never downloaded again. A later call for the same slot
                ' with a different file still returns True and keeps the old bitmap.
                p_bOposGraphicDownload = True
                GoTo pExit
            End If 'If tmRecPtr.bBitmapsAreSet(lConstant) Then
            ' ATTEMPT TO SET THE GRAPHIC.
            n = OPOSPrinter.SetBitmap(lConstant, PTR_S_RECEIPT, sGraphicFile, PTR_BM_ASIS, PTR_BM_CENTER)
            ' BAIL IF THE BITMAP COULD NOT BE SET.
            If n <> OPOS_SUCCESS Then
                ' GET THE ERROR.
                p_OposPrinterError(OPOSPrinter.ResultCode, OPOSPrinter.ResultCodeExtended)
                ' The flag stays clear on failure, so the next call for this slot retries the
                ' download.
                p_bOposGraphicDownload = False
                GoTo pExit
            End If 'If n <> OPOS_SUCCESS Then
            ' SET FLAG.
            tmRecPtr.bBitmapsAreSet(lConstant) = True
            ' RETURN TRUE IF WE ARRIVED HERE.
            p_bOposGraphicDownload = True
            ' EXIT STAGE LEFT.
pExit:
            Exit Function
            '----------------------------------------------------------------------------------------------------------------------------
        Catch ex
            frmError.Warning("retCatapult20.p_bOposGraphicDownload", Err.Number, "Oops!")
        End Try

    End Function

    ' MICR EJECTION SUPPORTS LOGIC TO SEAM OVER MICR NOISE AS STMP CONTROL AND OPOS FIRMWARE DO NOT FORWARD COMMANDS REC'D AT MICR ALONG TO PRINTER.
    '+++VB9+++
    Private Function p_bOposMicrEject() As Boolean
        '+++VB9+++
        '--------------------------------------------------------------------------------------
        ' PURPOSE: EJECT THE CHECK.
        '--------------------------------------------------------------------------------------
        Dim i As Integer
        Dim ex As Exception

        Try
            p_bOposMicrEject = False

            ' DON'T PERFORM A REMOVAL IF TRUE.
            If OPOSPrinter.CapSlpEmptySensor And OPOSPrinter.SlpEmpty Then
                ' If the printer can sense an empty slip station and it is empty, there is nothing
                ' to eject, and this counts as success.
                p_bOposMicrEject = True
                GoTo pExit
            End If 'If OPOSPrinter.CapSlpEmptySensor Then

            i = OPOS_E_BUSY

            '-----------------
            ' BEGIN REMOVAL.
            '-----------------
            ' DON'T CHECK EmptySensor. [WITH CURRENT SOFTOWRE, IT DOESN'T REFLECT REMOVAL.]
            '  IF WE DON'T HAVE EmptySensor, THEN THIS MIGHT FAIL,
            ' BUT NOT MUCH WE CAN DO ABOUT THAT.
            i = OPOSMICR.BeginRemoval(5000)
            ' EndRemoval is called whatever BeginRemoval returned. The result reported is
            ' BeginRemoval's, with a 5000 ms wait.
            OPOSMICR.EndRemoval()

            ' True only when BeginRemoval succeeded.
            p_bOposMicrEject = (i = OPOS_SUCCESS)

pExit:
            Exit Function

        Catch ex
            frmError.Warning("retCatapult20.p_bOposMicrEject", Err.Number, "Oops!")
        End Try
        '--------------------------------------------------------------------------------------
    End Function

    ' MICR INSERTION SUPPORTS LOGIC TO SEAM OVER MICR NOISE AS STMP CONTROL AND OPOS FIRMWARE DO NOT FORWARD COMMANDS REC'D AT MICR ALONG TO PRINTER.
    '+++VB9+++
    Private Function p_bOposMicrInsert() As Boolean
        '+++VB9+++
        '--------------------------------------------------------------------------------------
        ' PURPOSE: BEGIN READING FOR A CHECK IN THE MICR.
        '--------------------------------------------------------------------------------------
        Dim i As Integer
        Dim ex As Exception

        Try
            p_bOposMicrInsert = False

            ' DON'T PERFORM AN INSERTION IF CHECKING INTERFERENCE REMOVED FOR SECOND SHIFT ALREADY TSRY.
            If OPOSPrinter.CapSlpEmptySensor And OPOSPrinter.SlpEmpty Then
                ' Unlike the eject routine, an empty slip station here returns False, because no
                ' check is present to read.
                GoTo pExit
            End If 'If OPOSPrinter.CapSlpEmptySensor Then

            ' The MICR must be enabled and have data events on before insertion starts, or the
            ' read during insertion raises no DataEvent.
            OPOSMICR.DeviceEnabled = True
            OPOSMICR.DataEventEnabled = True

            i = OPOS_E_BUSY

            '-----------------
            ' BEGIN insertion.
            '-----------------
            ' DON'T CHECK EmptySensor. [WITH CURRENT SOFTOWRE, IT DOESN'T REFLECT removal.]
            '  IF WE DON'T HAVE EmptySensor, THEN THIS MIGHT FAIL,
            ' BUT NOT MUCH WE CAN DO ABOUT THAT.
            i = OPOSMICR.BeginInsertion(3000)
            ' BeginInsertion's result in i is not used. Success depends only on EndInsertion.
            p_bOposMicrInsert = (OPOSMICR.EndInsertion() = OPOS_SUCCESS)
            ' OPOS turns DataEventEnabled off after each DataEvent, so it is set again to catch
            ' the next read.
            OPOSMICR.DataEventEnabled = True
pExit:
            Exit Function

        Catch ex
            frmError.Warning("retCatapult20.p_bOposMicrInsert", Err.Number, "Oops!")
        End Try
        '--------------------------------------------------------------------------------------
    End Function

    '+++VB9+++
    Private Function p_bOposOpen(ByVal ctl As Object,
                   ByVal sDevice As String,
                   ByVal sDesc As String) As Boolean
        '+++VB9+++
        '---------------------------------------------------------------------------
        Dim bx As Boolean
        Dim iRet As Integer
        Dim nxErr As Short
        Dim ex As Exception

        Try
            bx = False

            ' sDevice is the OPOS device name handed to Open. OPOS_E_ILLEGAL is logged as a logic
            ' error because it means this control is already open. Other unlisted codes return
            ' False silently.
            iRet = ctl.Open(sDevice)
            Select Case iRet
                Case OPOS_SUCCESS
                    bx = True
                Case OPOS_E_ILLEGAL
                    frmError.Logic("retCatapult20.p_bOposOpen", iRet, "The OPOS " & sDesc & " control is already open.")
                Case OPOS_E_NOEXIST
                    frmError.Warning("retCatapult20.p_bOposOpen", iRet, "The OPOS " & sDesc & " named " & sDevice & " could not be found.")
                Case OPOS_E_NOSERVICE
                    frmError.Warning("retCatapult20.p_bOposOpen", iRet, "Couldn't connect to OPOS " & sDesc & " service object.")
            End Select 'Select Case iRet

        Catch ex
            nxErr = VB.Err.Number
            frmError.Warning("retCatapult20.p_bOposOpen",
        nxErr, "Oops!")
        End Try

        Return bx
    End Function

    '+++VB9+++
    Private Function p_bOposPtrSlipInsert() As Boolean
        '+++VB9+++
        '-----------------------------------------------------------------------
        ' PURPOSE: BEGIN reading for a check in the MICR.
        '-----------------------------------------------------------------------
        Dim bOn As Boolean
        Dim i As Integer
        Dim ex As Exception

        Try
            p_bOposPtrSlipInsert = False
            bOn = False

            ' On an epson/hewlett-packard, this will blow up for offline because the
            ' Slip present sense circuit isn't working.
            If Not OPOSPrinter.CapSlpPresent Then GoTo pExit

            '-----------------
            ' BEGIN insertion.
            '-----------------
            ' LOOP UNTIL insertion STARTS.
            ' IF WE DON'T HAVE EmptySensor, THEN THIS MIGHT FAIL,
            ' BUT NOT MUCH WE CAN DO ABOUT THAT.
            ' FIX REBOOT <SPAD HANDLING> WHERE THE SERVER GOES THROUGH SEPPUKU.
            p_OposWaitForPrinter()
            ' Exits only when EndInsertion succeeds or by pExit on a hard error. Timeouts and an
            ' empty slip station loop again with no limit. A failed EndInsertion restarts from
            ' BeginInsertion.
            Do
                ' PREVENT INPUT FROM STUCK INPUT TRAY,
                ' IF PART OF THE FIX [WHICH IS ALREADY PRESCENT IN OPOS] WASN'T INSTALLED.
                If OPOSPrinter.CapSlpEmptySensor And OPOSPrinter.SlpEmpty Then
                    ' RETURN TO WAIT STATE, UNTIL INSERTED OR CANCELLATION.
                    i = OPOS_E_TIMEOUT
                Else
                    ' PREVENT STUCK RETURN [OUTSIDE OF INSERTION]
                    i = OPOSPrinter.BeginInsertion(1000)
                End If

                Select Case i
                    Case OPOS_SUCCESS
                    Case OPOS_E_TIMEOUT
                        ' NO CODE ACTUALLY REALLY REQUIRED HERE.
                    Case OPOS_E_BUSY
                        ' bOn allows one ClearOutput per call. A second busy after clearing gives
                        ' up. Clearing happens only when the printer's OutputID equals the last
                        ' completed one; otherwise the routine waits for the printer and retries.
                        If bOn Then
                            frmError.Warning("retCatapult20.p_bOposPtrSlipInsert", i,
                                    "The slip printer failed to enter insertion mode (" _
                                    & i & ", " & OPOSPrinter.ResultCodeExtended & ").")
                            GoTo pExit
                        ElseIf tmRecPtr.lLastCompletedOutputID = OPOSPrinter.OutputID Then
                            ' CLEAR THE OUTPUT AND TRY AGAIN.
                            OPOSPrinter.ClearOutput()
                            bOn = True
                        Else
                            p_OposWaitForPrinter()
                        End If
                    Case Else
                        frmError.Warning("retCatapult20.p_bOposPtrSlipInsert", i,
                                "The slip printer failed to enter insertion mode (" _
                                & i & ", " & OPOSPrinter.ResultCodeExtended & ").")
                        GoTo pExit
                End Select

                ' COMPLETE pending insertion:
                If i = OPOS_SUCCESS Then
                    ' Insertion ends only after BeginInsertion succeeds. Its result decides
                    ' whether the loop repeats.
                    i = OPOSPrinter.EndInsertion()
                End If 'If i = OPOS_SUCCESS Then

            Loop While i <> OPOS_SUCCESS
            ' SET STATE OF RECEIPT.
            tmRecPtr.lOposDest = 4
            ' SIGNAL OKAY.
            p_bOposPtrSlipInsert = True

pExit:
            Exit Function

        Catch ex
            frmError.Warning("retCatapult20.p_bOposPtrSlipInsert", Err.Number, "Oops!")
        End Try
        '-----------------------------------------------------------------------
    End Function

    '+++VB9+++
    Private Function p_bOposPtrSlipRemove() As Boolean
        '+++VB9+++
        '-----------------------------------------------------------------------------------------------
        ' PURPOSE: BEGIN REMOVAL OF THE CHECK.
        '-----------------------------------------------------------------------------------------------
        Dim bOn As Boolean
        Dim i As Integer
        Dim ex As Exception

        Try
            p_bOposPtrSlipRemove = False
            bOn = False

            ' FIX REBOOT <SPAD HANDLING> WHERE THE SERVER GOES THROUGH SEPPUKU.
            p_OposWaitForPrinter()

            ' CR 2519, MQ3986: HW of new printer does not support sensor.
            If Not OPOSPrinter.CapSlpPresent Then
                ' A printer without slip presence sensing returns False here, before any removal
                ' is tried.
                GoTo pExit
            End If 'If Not OPOSPrinter.CapSlpPresent Then

            ' DON'T PERFORM A REMOVAL IF TRUE.
            If OPOSPrinter.CapSlpEmptySensor And OPOSPrinter.SlpEmpty Then
                ' An empty slip station is treated as already removed and returns True. lOposDest
                ' is left unchanged.
                p_bOposPtrSlipRemove = True
                GoTo pExit
            End If 'If OPOSPrinter.CapSlpEmptySensor Then

            '-----------------
            ' BEGIN REMOVAL.
            '-----------------
            ' DON'T CHECK EmptySensor. [WITH CURRENT SOFTOWRE, IT DOESN'T REFLECT REMOVAL.]
            ' LOOP UNTIL REMOVAL STARTS.
            '  IF WE DON'T HAVE EmptySensor, THEN THIS MIGHT FAIL,
            ' BUT NOT MUCH WE CAN DO ABOUT THAT.
            Do
                ' Each attempt waits up to 5000 ms. A timeout loops again with no limit, so this
                ' returns only on success or on a busy or other error.
                i = OPOSPrinter.BeginRemoval(5000)
                Select Case i
                    Case OPOS_SUCCESS
                    Case OPOS_E_TIMEOUT
                        ' NO CODE ACTUALLY REALLY REQUIRED HERE.
                    Case OPOS_E_BUSY
                        If bOn Then
                            frmError.Warning("retCatapult20.p_bOposPtrSlipRemove", i,
                                    "The slip printer failed to enter removal mode (" _
                                    & i & ", " & OPOSPrinter.ResultCodeExtended & ").")
                            GoTo pExit
                        ElseIf tmRecPtr.lLastCompletedOutputID = OPOSPrinter.OutputID Then
                            ' CLEAR THE OUTPUT AND TRY AGAIN.
                            OPOSPrinter.ClearOutput()
                            bOn = True
                        Else
                            p_OposWaitForPrinter()
                        End If
                    Case Else
                        frmError.Warning("retCatapult20.p_bOposPtrSlipRemove", i,
                                "The slip printer failed to enter removal mode (" _
                                & i & ", " & OPOSPrinter.ResultCodeExtended & ").")
                        GoTo pExit
                End Select
            Loop While i <> OPOS_SUCCESS

            '--------------------------------------------------------------------------------------------------
            ' FIX BUG 1964. PRINT THAT PERFORMS REMOVAL BUT IS COMPILED SO A RECEIPT PRINTS PRECEDING REMOVAL
            ' COMMAND WINDS UP STUCK IN INSERTION MODE. THIS IS DUE TO THE FACT THAT THE ANALYTIC PROCESSING
            ' DETERMINES CHECK INSERTION STATUS AS INSERTED. LEAVE REMOVAL CODE AS IS, BUT PERFORM A REMOVAL.
            ' IF THIS IS BEGUN WHILE IN INSERTION MODE, IT FAILS!
            '--------------------------------------------------------------------------------------------------
            bOn = False
            ' Removal must be ended in its own loop only after BeginRemoval has succeeded. bOn is
            ' reset first, so this loop also gets one ClearOutput of its own.
            Do
                ' COMPLETE REMOVAL PENDING.
                i = OPOSPrinter.EndRemoval()
                ' This loop has no timeout case. A timeout from EndRemoval falls to Case Else and
                ' the routine returns False.
                Select Case i
                    Case OPOS_SUCCESS
                    Case OPOS_E_BUSY
                        If bOn Then
                            frmError.Warning("retCatapult20.p_bOposPtrSlipRemove", i,
                                    "The slip printer failed to exit insertion mode (" _
                                    & i & ", " & OPOSPrinter.ResultCodeExtended & ").")
                            GoTo pExit
                        ElseIf tmRecPtr.lLastCompletedOutputID = OPOSPrinter.OutputID Then
                            ' CLEAR THE OUTPUT AND TRY AGAIN.
                            OPOSPrinter.ClearOutput()
                            bOn = True
                        Else
                            p_OposWaitForPrinter()
                        End If
                    Case Else
                        frmError.Warning("retCatapult20.p_bOposPtrSlipRemove", i,
                                "The slip printer failed to exit insertion mode (" _
                                & i & ", " & OPOSPrinter.ResultCodeExtended & ").")
                        GoTo pExit
                End Select
            Loop While i <> OPOS_SUCCESS

            '--------------------------------------------------------------------------------------------------
            ' SET STATE OF RECEIPT.
            tmRecPtr.lOposDest = 2
            ' SIGNAL OKAY.
            p_bOposPtrSlipRemove = True

pExit:
            Exit Function

        Catch ex
            frmError.Warning("retCatapult20.p_bOposPtrSlipRemove", Err.Number, "Oops!")
        End Try
        '-----------------------------------------------------------------------------------------------
    End Function

End Class
