Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

Imports CodeArchitects.VB6Library
Imports VB = Microsoft.VisualBasic

Partial Public Class retCatapult20
    Inherits CodeArchitects.VB6Library.VB6UserControl

    'See, P_PAC_T structure for PAC control
    'variables.

    'See, P_PIN_PAD_T structure for Pin Pad control
    'variables.

    'True, the pin pad needs to
    'be reprogramed with EFT software.

    'See, P_RECPTR_T for control information used when
    '   receipt printing.

    'See P_SIGCAP_T for control variables for signature
    'capture pads.

    'Program level of EFT program currently loaded into pin pad. This program
    '   is what we thought was the first version that supported the file system.
    '   A better way to determine this is to check the program directory table.

    'File system level by IBM EFT software. This is not reported by pin pad
    '   but we will check the directory tables in the pin pad and make a
    '   determination if file system is supported.

    'IBM EFT can only do this once or the last file will
    '   be lost.

    ''' <summary>
    ''' Only selections 2 through 9 are acted on. Other values are only logged. With no data port
    ''' (lDataPort = 0) nothing is logged or sent.
    ''' </summary>
    Private Sub p_PacPortSelect(ByRef iSelection As Short)
        'Look at our current selection and only change it if it is
        'not the same as the selection given.  This prevent other
        'controller cards from seing the bogous char of 1-x
        'up and down on the same port.
        On Error GoTo DoError

        If tmPAC.lDataPort = 0 Then
            Exit Sub
        End If

        p_LogMsg("p_PacPortSelect", "enter, iSelection = " & CStr(iSelection))

        If iSelection = 4 Or iSelection = 5 _
                Or iSelection = 6 Or iSelection = 7 _
                Or iSelection = 8 Or iSelection = 9 _
                Or iSelection = 2 Or iSelection = 3 Then

            ' DTR on the data port is dropped before any selection other than the barcode ports 4
            ' and 5, and raised again below only for those two ports.
            If iSelection <> 4 And iSelection <> 5 And bmBarcodeArmed And Comm(tmPAC.lDataPort).DTREnable = True Then
                p_LogMsg("3ret20.p_PacPortSelect", "Selecting a port, turning off DTR.")
                Comm(tmPAC.lDataPort).DTREnable = False
            End If

            ' Selections 2 and 3 are never stored in imSelected, so they are sent on every call. A
            ' later request for the port recorded before them is compared against that older port.
            If imSelected <> iSelection Then
                p_LogMsg("p_PacPortSelect", CStr(Now) & ", SELECTING " & CStr(iSelection))

                If tmPAC.lCmdPort = 0 Then
                    'For smart and zoom pads
                    If iSelection <> 2 And iSelection <> 3 Then
                        imSelected = iSelection
                    End If
                    VisualBasic6_Support.lib_3enum10_clsNativeMethods3hpac32_DefInstance.PACId(CByte(iSelection))

                    ' Some controllers need the select sent twice, as p_bPacMultipleSelects
                    ' reports.
                    If p_bPacMultipleSelects() Then
                        VisualBasic6_Support.lib_3enum10_clsNativeMethods3hpac32_DefInstance.PACId(CByte(iSelection))
                    End If
                Else
                    ' The selection goes out as a single byte whose value is the port number. The
                    ' code waits until the transmit buffer is empty, then 35 ms more, before
                    ' anything else uses the controller.
                    bmSelecting = True

                    If iSelection <> 2 And iSelection <> 3 Then
                        imSelected = iSelection
                    End If

                    Comm(tmPAC.lCmdPort).Output = VB6VariantMethods.Chr6(iSelection)
                    Do Until p_bIsTxEmpty(tmPAC.lCmdPort)
                        VisualBasic6_Support.lib_3enum10_clsNativeMethodsKernel32_DefInstance.Sleep(1)
                    Loop

                    'Too fast
                    VisualBasic6_Support.lib_3enum10_clsNativeMethodsKernel32_DefInstance.Sleep(35)

                    bmSelecting = False
                End If
            End If

            'Turn on the DTREnable only for the 5 port expander
            'when it is actually used, we must set it properly
            'otherwise this event function will interrupt processing
            'that has NOTHING to do with read the bar code reader
            'resulting in lost data or worse.
            If (iSelection = 4 Or iSelection = 5) And bmBarcodeArmed And Comm(tmPAC.lDataPort).DTREnable = False Then
                ' Skipped while bmRaisingEvent is set, so p_Receive is not entered from inside a
                ' raised event.
                If bmRaisingEvent = False Then
                    p_LogMsg("3ret20.p_PacPortSelect", "Port (" & CStr(iSelection) & ") selected, setting DTREnable = True")
                    Comm(tmPAC.lDataPort).DTREnable = True
                    p_Receive(CShort(tmPAC.lDataPort), "")
                End If
            End If
        End If

        p_LogMsg("p_PacPortSelect", "exit , iSelection = " & CStr(iSelection))

        Exit Sub

DoError:
        DoErrorEventDispatcher.Raise(Me, "DoError", smCTL_NAME, Err.Number, "p_PacPortSelect: " & Err.Description)
        Exit Sub
    End Sub


    'Downlod graphic to PcOs
    Private Sub p_PcOSgraphicDownloadFromMemory(ByVal sGraphicName As String, ByRef oBitmap As P_MY_BITMAP_T, Optional ByRef bColor As Boolean = False)
        'KEEP THIS ERROR INHANCER TO PREVENT AN ERROR FROM CORRUPTING
        'THE SESSION SERIAL I/O.
On Error GoTo ERROR_p_PcOSdownloadFile_FromMemory

        Exit Sub

ERROR_p_PcOSdownloadFile_FromMemory:
        frmError.Warning("retCatapult20.p_PcOSgraphicDownloadFromMemory", _
                         Err.Number, "Oops!")
        Exit Sub
    End Sub

    Private Sub p_PinpadParseFieldDefFile()
        On Error GoTo ERROR_p_PinpadParseFieldDefFile

        Dim slLine As String
        Dim slFileName As String
        Dim oParse As lib_3libbase.StringParse
        Dim olReader As lib_3libbase.FileLineReader
        Dim llRet As Integer

        ' The count is reset first, so a missing file leaves no fields loaded even if the array
        ' still holds old entries.
        lmPinpadFieldsCnt = 0

        slFileName = VisualBasic6_Support.lib_3libbase_clsBaseFILE_DefInstance.sCOMfileAddPath(VisualBasic6_Support.lib_3libbase_clsBaseINI_DefInstance.sINIsysGetDirectory(VisualBasic6_Support.lib_3enum10_clsINIconst_DefInstance.sgINIDIR_DATA(), False, False), "PinpadFields.csv", "\", False)

        If VisualBasic6_Support.lib_3libbase_clsBaseFILE_DefInstance.bCOMfileExists(slFileName) = False Then
            Exit Sub
        End If

        oParse = New lib_3libbase.StringParse
        oParse.bTrimSegments = False
        olReader = New lib_3libbase.FileLineReader

        'Open file to read
        olReader.FileOpen(slFileName)

        'Read each line of the file
        Do While olReader.bEOF = False
            slLine = olReader.sFileLineInput
            'Parse the string to load variables
            oParse.sFullStringCSV = slLine
            llRet = oParse.lGetSegment(1)  'Field/Row
            ' Lines whose first segment is not a positive field number, such as headers or blank
            ' lines, are skipped and not counted.
            If llRet > 0 Then
                lmPinpadFieldsCnt = lmPinpadFieldsCnt + 1
                ReDim Preserve omPinpadFields(0 To lmPinpadFieldsCnt)
                omPinpadFields(lmPinpadFieldsCnt).lFieldNum = llRet
                omPinpadFields(lmPinpadFieldsCnt).sFieldType = oParse.sGetSegment(2)
                omPinpadFields(lmPinpadFieldsCnt).sMaskChar = oParse.sGetSegment(3)
                omPinpadFields(lmPinpadFieldsCnt).lMinLen = oParse.lGetSegment(4)
                omPinpadFields(lmPinpadFieldsCnt).lMaxLen = oParse.lGetSegment(5)
                omPinpadFields(lmPinpadFieldsCnt).sFormat = oParse.sGetSegment(6)
                omPinpadFields(lmPinpadFieldsCnt).sPrompt = oParse.sGetSegment(7)
                omPinpadFields(lmPinpadFieldsCnt).lPromptID = oParse.lGetSegment(8)
                omPinpadFields(lmPinpadFieldsCnt).lFormatID = oParse.lGetSegment(9)
                'Check field info
                If VB6Methods.Len6(omPinpadFields(lmPinpadFieldsCnt).sMaskChar) <> 1 Then
                    omPinpadFields(lmPinpadFieldsCnt).sMaskChar = "0"
                End If
                If omPinpadFields(lmPinpadFieldsCnt).lMinLen < 0 Then
                    omPinpadFields(lmPinpadFieldsCnt).lMinLen = 0
                End If
                If omPinpadFields(lmPinpadFieldsCnt).lMaxLen > 20 Then
                    omPinpadFields(lmPinpadFieldsCnt).lMaxLen = 20
                End If
                If omPinpadFields(lmPinpadFieldsCnt).lMinLen > omPinpadFields(lmPinpadFieldsCnt).lMaxLen Then
                    omPinpadFields(lmPinpadFieldsCnt).lMinLen = omPinpadFields(lmPinpadFieldsCnt).lMaxLen
                End If
                If VB6Methods.Len6(omPinpadFields(lmPinpadFieldsCnt).sPrompt) = 0 Then
                    omPinpadFields(lmPinpadFieldsCnt).sPrompt = "Need Input"
                End If
            End If
        Loop
        olReader.FileClose()
        oParse = Nothing
        Exit Sub

ERROR_p_PinpadParseFieldDefFile:
        frmError.Warning("retCatapult20.p_PinpadParseFieldDefFile", _
                         Err.Number, "Oops!")
        Exit Sub
    End Sub

    ''' <summary>
    ''' Builds the 09 transaction type command from bits of lTransTypes: 2 allows debit (online
    ''' only, unless bDisableDebit), 8 gives "11", 4 gives "1", and 16 gives "1" only when online.
    ''' For example, online with lTransTypes = 14 and debit allowed gives 09.111100100000.
    ''' </summary>
    Private Sub p_PinpadSendTransTypes()
        Dim slCommand As String

        slCommand = ""

        On Error GoTo ERROR_p_PinpadSendTransTypes

        ' Interface type 4 gets no transaction type command in either mode.
        If tmPinPad.bOfflineMode Then
            If tmPinPad.lIntType = 4 Then
                Exit Sub
            End If

            ' Program levels 1000 and 1002 get a fixed command, and the lTransTypes bits are not
            ' used.
            If VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(smIbmEftProgramLevel) = 1000 _
                    Or VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(smIbmEftProgramLevel) = 1002 Then
                p_IbmEftSend("09.010000", False)
            Else
                slCommand = "09.01"
                If tmPinPad.lTransTypes And 8 Then
                    slCommand = slCommand & "11"
                Else
                    slCommand = slCommand & "00"
                End If
                slCommand = slCommand & "00"
                If tmPinPad.lTransTypes And 4 Then
                    slCommand = slCommand & "1"
                Else
                    slCommand = slCommand & "0"
                End If
                'Just send zero to pin pad, if we do anything we get
                'trnnrequired which we do not implement. Not even
                'sure about how to use the value anyway.
                slCommand = slCommand & "0"
                slCommand = slCommand & "0000"
                p_IbmEftSend(slCommand, False)
            End If
        Else
            If tmPinPad.lIntType = 4 Then
                Exit Sub
            End If

            If VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(smIbmEftProgramLevel) = 1000 _
                    Or VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(smIbmEftProgramLevel) = 1002 Then
                p_IbmEftSend("09.110000", False)
            Else
                If (tmPinPad.lTransTypes And 2) = 0 Or tmPinPad.bDisableDebit Then
                    slCommand = "09.01"
                Else
                    slCommand = "09.11"
                End If
                If tmPinPad.lTransTypes And 8 Then
                    slCommand = slCommand & "11"
                Else
                    slCommand = slCommand & "00"
                End If
                slCommand = slCommand & "00"
                If tmPinPad.lTransTypes And 4 Then
                    slCommand = slCommand & "1"
                Else
                    slCommand = slCommand & "0"
                End If
                If tmPinPad.lTransTypes And 16 Then
                    slCommand = slCommand & "1"
                Else
                    slCommand = slCommand & "0"
                End If
                slCommand = slCommand & "0000"
                p_IbmEftSend(slCommand, False)
            End If
        End If
        Exit Sub

ERROR_p_PinpadSendTransTypes:
        frmError.Warning("retCatapult20.p_PinpadSendTransTypes", _
                         Err.Number, "Oops!")
        Exit Sub
    End Sub

    Private Sub p_PinPadVersionCheck()
        On Error GoTo ERROR_p_PinPadVersionCheck
        If bmPacPinPad = False Then
            Exit Sub
        End If

        If tmPinPad.lIntType = 4 Then
            Exit Sub
        End If

        ' The skip branch marks the check done, so later calls send nothing. The other branch
        ' sends the same setup with its own flags and also looks for the EMV files.
        If bmIbmEftVersionCheckComplete = False Then
            If tmPinPad.bSkipVersionCheck Then
                'Have to do this to avoid any pin pad programs
                'without firmware. We should never have to check
                'for this version but we are stuggling.
                bmIbmEftVersionCheckComplete = True
                'No program download wait for reboot
                p_IbmEftSend("00.0000", False)
                'Set high capacity file sizes
                If lmIbmEftFileSystemLevel >= 5 Then
                    p_IbmEftSend("29.00000810", False)
                End If
                If tmPinPad.sswUpdateMethod = "FileWrite" Then
                    p_IbmEftSend("61.14" & VB6VariantMethods.Chr6(29S) & "1" & VB6VariantMethods.Chr6(28S), True)
                End If
                'Disable tamper detection
                p_IbmEftSend("07.", False)
            Else
                'No program download wait for reboot
                p_IbmEftSend("00.0000", True)
                'Set high capacity file sizes
                If lmIbmEftFileSystemLevel >= 5 Then
                    p_IbmEftSend("29.00000810", False)
                End If
                If tmPinPad.sswUpdateMethod = "FileWrite" Then
                    p_IbmEftSend("61.14" & VB6VariantMethods.Chr6(29S) & "1" & VB6VariantMethods.Chr6(28S), True)
                End If
                'Checking for these after a program update 2010
                If tmPinPad.bEmvSupport Then
                    If tmPinPad.bContactlessEnabled Then
                        p_IbmEftFindFile("/HOST/EMVCLESS.XML")
                    End If
                    p_IbmEftFindFile("/HOST/EMVCONTACT.XML")
                End If
                'Disable tamper detection
                p_IbmEftSend("07.", True)
            End If
        End If

        Exit Sub

ERROR_p_PinPadVersionCheck:
        frmError.Warning("retCatapult20.p_PinPadVersionCheck", _
                         Err.Number, "Oops!")
        Exit Sub
    End Sub

    ''' <summary>
    ''' Polled reboot wait, driven by lmPinpadWaitForRebootState: 1 closes the pad port, 2 reopens
    ''' it and sends 00.0000, 3 waits for DSR and sends an online request, 4 waits for the online
    ''' reply. Each stage tests the stored state and writes only llState, so at most one stage acts
    ''' per call. The new state is stored at the end.
    ''' </summary>
    Private Sub p_PinpadWaitForReboot()
        Dim blRaiseEvent As Boolean
        Dim blFailSafe As Boolean

        On Error GoTo ERROR_p_PinpadWaitForReboot

        If lmPinpadWaitForRebootState = 0 Then
            Exit Sub
        End If

        ' Only interface types 1 and 12 use the reboot wait. Both empty cases simply fall out of
        ' the Select. Any other type cancels the wait and clears the download flag.
        Select Case tmPinPad.lIntType
            Case 1
            Case 12
                'Just ignore
            Case Else
                'Changed from one of the read/write pads config
                bmPinPadDownloadWaitForReboot = False
                lmPinpadWaitForRebootState = 0
                Exit Sub
        End Select

        blRaiseEvent = False
        blFailSafe = False

        Dim llState As Integer
        llState = lmPinpadWaitForRebootState

        Dim tlTime As Integer
        ' Times here are GetTickCount milliseconds divided by 10, so 15000 is 150 seconds,
        ' lmIBM_EFT_POLL_AMOUNT_DUE of 200 is 2 seconds, and the default duration of 1000 is 10
        ' seconds.
        tlTime = CInt(GetTickCount() / 10)

        ' A stored time later than now means the tick count went back. The base is reset to zero
        ' so the comparisons below cannot wait forever.
        If tlTime < lmPinpadWaitForRebootTime Then
            lmPinpadWaitForRebootTime = 0
        End If

        If tlTime < lmPinpadWaitForRebootFailSafe Then
            lmPinpadWaitForRebootFailSafe = 0
        End If

        ' Fail-safe after 150 seconds: llState is forced to 0, so the 1000 put in the stored state
        ' only keeps the stages below from running in this call. The event is raised with True.
        If tlTime > lmPinpadWaitForRebootFailSafe + 15000 Then
            lmPinpadWaitForRebootState = 1000
            blFailSafe = True
            blRaiseEvent = True
            llState = 0
        End If

        If lmPinpadWaitForRebootState = 1 Then
            If tlTime > lmPinpadWaitForRebootTime + 200 Then
                p_LogMsg("Reboot", "Closing port")
                lmPinpadWaitForRebootTime = tlTime
                'Close all ports
                If p_PinPadCommPortOpen Then
                    ' Errors from closing the port are ignored so the wait still moves on to state
                    ' 2 and does not land in the error handler.
                    On Error Resume Next
                    p_PinPadCommPortOpen = False
                    On Error GoTo ERROR_p_PinpadWaitForReboot
                End If
                llState = 2
            End If
        End If

        If lmPinpadWaitForRebootState = 2 Then
            'Clear last message, we reboot until we get a successful
            'connect
            smPinpadWaitForRebootOnlineMsg = ""
            If lmPinpadWaitForRebootDuration = 0 Then
                lmPinpadWaitForRebootDuration = 1000
            End If
            If tlTime > lmPinpadWaitForRebootTime + lmPinpadWaitForRebootDuration Then
                p_LogMsg("Reboot", "Opening port")
                'Open all ports, lets not wait for smart to
                '   see the com port signals go down.
                If p_PinPadCommPortOpen = False Then
                    On Error Resume Next
                    p_PinPadCommPortOpen = True
                    On Error GoTo ERROR_p_PinpadWaitForReboot
                End If
                ' The state only advances once the port is really open. Otherwise the time base is
                ' not updated, so the open is tried again on every later call.
                If p_PinPadCommPortOpen Then
                    lmPinpadWaitForRebootTime = tlTime
                    llState = 3
                    p_LogMsg("Reboot", "Sending 00.0000")
                    'Set up this system to accept normal requests from smart host
                    p_IbmEftSend("00.0000", False)
                End If
            End If
        End If

        If lmPinpadWaitForRebootState = 3 Then
            If p_PinPadCommDSRHolding Then
                p_LogMsg("Reboot", "Sending online request")
                lmPinpadWaitForRebootTime = tlTime
                'Force an online request
                p_IbmEftSend("01.00000000", False)
                llState = 4
            End If
        End If

        If lmPinpadWaitForRebootState = 4 Then
            ' smPinpadWaitForRebootOnlineMsg is cleared in state 2, so any text here is a reply
            ' from the pad after the port was reopened.
            If VB6Methods.Len6(smPinpadWaitForRebootOnlineMsg) > 0 Then
                smPinpadWaitForRebootOnlineMsg = ""
                llState = 0
                bmPinPadDownloadWaitForReboot = False
                blRaiseEvent = True
            End If
        End If

        lmPinpadWaitForRebootState = llState
        If blRaiseEvent Then
            CodeArchitects.VB6Library.Events.VB6BooleanEventDispatcher.Raise(Me, "PinPadReboot", blFailSafe)
        End If
EXIT_p_PinpadWaitForReboot:
        Exit Sub

ERROR_p_PinpadWaitForReboot:
        frmError.Warning("retCatapult20.p_PinpadWaitForReboot", _
                         Err.Number, "Oops!")
        Resume EXIT_p_PinpadWaitForReboot
    End Sub

    Private Sub p_PrintGraphic(ByVal sGraphicName As String)
        Dim slBuff As String
        Dim slLine1 As String
        Dim slLine2 As String
        Dim slLine3 As String
        Dim slLine4 As String
        Dim slLine5 As String
        Dim slLine6 As String
        Dim slSigBoxGraphic As String

        On Error GoTo ERROR_p_PrintGraphic

        Dim slGraphicName As String
        slLine1 = ""
        slLine2 = ""
        slLine3 = ""
        slLine4 = ""
        slLine5 = ""
        slLine6 = ""
        slBuff = ""
        slSigBoxGraphic = ""

        slGraphicName = UCase(Trim(sGraphicName))
        ' Only SIGBOX produces output. Any other name prints nothing.
        If slGraphicName = "SIGBOX" Then
            If VB6Methods.Len6(tmSigCap(1).sSigBoxGraphic) > 0 Then
                slSigBoxGraphic = VisualBasic6_Support.lib_3libbase_clsBaseFILE_DefInstance.sCOMfileImage(tmSigCap(1).sSigBoxGraphic)
                If VisualBasic6_Support.lib_3libbase_clsBaseFILE_DefInstance.bCOMfileExists(slSigBoxGraphic) = False Then
                    slSigBoxGraphic = ""
                End If
            End If
            'Smart signature box support
            If VB6Methods.Len6(tmSigCap(2).sSigBoxGraphic) > 0 Then
                slSigBoxGraphic = VisualBasic6_Support.lib_3libbase_clsBaseFILE_DefInstance.sCOMfileImage(tmSigCap(2).sSigBoxGraphic)
                If VisualBasic6_Support.lib_3libbase_clsBaseFILE_DefInstance.bCOMfileExists(slSigBoxGraphic) = False Then
                    slSigBoxGraphic = ""
                End If
            End If
            If VB6Methods.Len6(slSigBoxGraphic) = 0 Then
                ' The fallback file name uses sGraphicName as given, not the trimmed upper case
                ' copy.
                slSigBoxGraphic = VisualBasic6_Support.lib_3libbase_clsBaseFILE_DefInstance.sCOMfileAddPath(VisualBasic6_Support.lib_3libbase_clsBaseINI_DefInstance.sINIsysGetDirectory(VisualBasic6_Support.lib_3enum10_clsINIconst_DefInstance.sgINIDIR_LOGOS(), False, False), _
                                                  sGraphicName & ".bmp", _
                                                  "\", False)
            End If
            ' Only printer interface type 4 prints the bitmap. Other printers, or a missing file,
            ' get the text box drawn below.
            If tmRecPtr.lIntType = 4 And VisualBasic6_Support.lib_3libbase_clsBaseFILE_DefInstance.bCOMfileExists(slSigBoxGraphic) Then
                p_PrintSigBox(slSigBoxGraphic)
                Exit Sub
            End If
            ' sGraphicChars is padded to six characters: 1 to 4 are the top-left, top-right,
            ' bottom-left and bottom-right corners, 5 is the horizontal edge and 6 the vertical
            ' edge. For example, "++++-|" draws a box 40 characters wide and 4 lines high.
            slLine1 = Mid(tmRecPtr.sGraphicChars & Space(6), 1, 1)
            slLine2 = Mid(tmRecPtr.sGraphicChars & Space(6), 2, 1)
            slLine3 = Mid(tmRecPtr.sGraphicChars & Space(6), 3, 1)
            slLine4 = Mid(tmRecPtr.sGraphicChars & Space(6), 4, 1)
            slLine5 = Mid(tmRecPtr.sGraphicChars & Space(6), 5, 1)
            slLine6 = Mid(tmRecPtr.sGraphicChars & Space(6), 6, 1)
            slBuff = ""

            slBuff = slBuff & slLine1 & VB6Methods.String6(38, slLine5) & slLine2 & vbCrLf
            slBuff = slBuff & slLine6 & Space(38) & slLine6 & vbCrLf
            slBuff = slBuff & slLine6 & Space(38) & slLine6 & vbCrLf
            slBuff = slBuff & slLine3 & VB6Methods.String6(38, slLine5) & slLine4 & vbCrLf

            ' While spooling, the box is added to the spooled data instead of being queued to the
            ' printer.
            If tmRecPtr.bSpool Then
                tmRecPtr.sSpooledData = tmRecPtr.sSpooledData & slBuff
            Else
                p_RecPtrQueue(slBuff)
            End If
        End If
        Exit Sub

ERROR_p_PrintGraphic:
        frmError.Warning("retCatapult20.p_PrintGraphic", _
                         Err.Number, "Oops!")
        Exit Sub
    End Sub

    Private Sub p_PrintImage(ByVal sImage As String)
        Dim slBuff As String
        Dim slLine1 As String
        Dim slLine2 As String
        Dim slLine3 As String
        Dim slLine4 As String
        Dim slLine5 As String
        Dim slLine6 As String
        Dim slPath As String

        On Error GoTo ERROR_p_PrintImage

        slLine1 = ""
        slLine2 = ""
        slLine3 = ""
        slLine4 = ""
        slLine5 = ""
        slLine6 = ""
        slBuff = ""
        slPath = ""

        'Check for this file from the logo folder,
        'we did the download to the logos folder
        'in p_IbmEftDownloadFileToPinPad
        slPath = VisualBasic6_Support.lib_3libbase_clsBaseFILE_DefInstance.sCOMfileAddPath(VisualBasic6_Support.lib_3libbase_clsBaseINI_DefInstance.sINIsysGetDirectory(VisualBasic6_Support.lib_3enum10_clsINIconst_DefInstance.sgINIDIR_USERDATA_LOGOS(), False, False), sImage, "\", False)
        'If the file is not there after all that, check the config folder.
        If VisualBasic6_Support.lib_3libbase_clsBaseFILE_DefInstance.bCOMfileExists(slPath) = False Then
            slPath = VisualBasic6_Support.lib_3libbase_clsBaseFILE_DefInstance.sCOMfileImage(sImage)
        End If
        If VisualBasic6_Support.lib_3libbase_clsBaseFILE_DefInstance.bCOMfileExists(slPath) = False Then
            Exit Sub
        End If
        p_PrintSigBox(slPath)
        Exit Sub

ERROR_p_PrintImage:
        frmError.Warning("retCatapult20.p_PrintImage", _
                         Err.Number, "Oops!")
        Exit Sub
    End Sub

End Class
