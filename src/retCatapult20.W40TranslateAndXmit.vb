' Turns receipt-printer lines from the host into printer escape sequences, sends queued output to
' serial ports, builds an EMV authorization reply and saves an in-memory bitmap to a file. Each
' receipt line goes through p_bW40xlateCC, which passes begin records to p_bW40xlateBot, handles
' end records and "0TAG=" lines, then maps marker characters and applies a colour range. Logo
' state (bmHeaderLogoPrinted, bmNoEOTsinceLogoPrint), the colour columns and the signature-skip
' flag carry over from one line to the next. p_Xmit sends byte by byte when the port's handshaking
' is 4 or 5 and otherwise hands off to p_XmitNonTriad. Both park unsent data in tmTimedOutData,
' set bmTimedOutData and set tmrQueueTimer's interval for a later retry.
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports PdqcommLib.PdqcommCtlLib
Imports VB = Microsoft.VisualBasic
Imports lib_3enum10.clsNativeMethodsKernel32
Imports lib_3libbase.clsBaseDATE
Imports lib_3libbase.clsBaseFILE
Imports lib_3libbase.clsFINISdat
Imports lib_3libbase.clsTIME
Imports ocxw_pdqcom32.PdqResponses
Imports ocxw_pdqcom32.VB6PDQComm
Imports Thermal.Utility
Imports System.Drawing
Imports CodeArchitects.VB6Library
Imports CodeArchitects.VB6Library.VB6Methods
Imports CodeArchitects.VB6Library.VB6VariantMethods
Imports CodeArchitects.VB6Library.VB6ArrayMethods
Imports CodeArchitects.VB6Library.VB6FileMethods
Imports CodeArchitects.VB6Library.Events

Partial Public Class retCatapult20
    Inherits CodeArchitects.VB6Library.VB6UserControl

#Region " Declarations "

    ''' <summary>
    ''' One-based first and last columns of the translated line that print in the alternate colour.
    ''' A CRD,RED tag sets them, with 0 becoming 1 and 200, and they stay in force for later lines
    ''' and for CRDRED.
    ''' </summary>
    Private lmRecPtrColorFirstCol As Integer
    Private lmRecPtrColorLastCol As Integer
    ''' <summary>
    ''' Set when a SIG or SIGNATURE tag's line is not printed, and cleared by END or by a signature
    ''' tag whose line does print.
    ''' </summary>
    Private bmRecPtrSigLinesSkipped As Boolean

#End Region

    ''' <summary>
    ''' Returns Nothing when this is not a pin-pad application, and "" when the pin pad's interface
    ''' type is 4 or it lacks EMV support. Otherwise it returns the message prefixed with
    ''' "33.04.0000" and a Chr(28) separator.
    ''' </summary>
    Private Function p_sBuildEmvAuthResponse(ByVal sMessage As String) As String
        Dim sResult As String = Nothing
        Dim sPartialAmount As String = ""
        Dim sPartialResponse As String = ""

        If bmPinPadApp Then
            sResult = ""
            If tmPinPad.lIntType <> 4 Then
                If tmPinPad.bEmvSupport Then
                    If omEmvStr Is Nothing Then omEmvStr = New clsEmvStr
                    sPartialAmount = omEmvStr.sGetEmvValue("PartialTenderAmount")
                    sPartialResponse = omEmvStr.sGetEmvValue("PartialTenderResponse")
                    If Len6(sPartialAmount) > 0 And sPartialResponse = "O" Then
                        ' The amount goes to hundredths and then to hex, padded on the left to 8
                        ' digits. For example "12.34" becomes 1234, then "4D2", then "000004D2".
                        ' Padding only adds zeros, so a longer hex value is kept as it is.
                        sPartialAmount = Hex(CDbl(sPartialAmount) * 100)
                        If Len6(sPartialAmount) < 8 Then sPartialAmount = String6(8 - Len6(sPartialAmount), "0") & sPartialAmount
                        sMessage = sMessage & Chr6(28) & "T81:04:h" & sPartialAmount
                    End If
                    ' The prefix is added after the optional partial-tender field, so that field
                    ' ends up after the original message text.
                    sMessage = "33.04.0000" & Chr6(28) & sMessage
                    sResult = sMessage
                End If
            End If
        End If
        Return sResult
    End Function

    ''' <summary>
    ''' Replaces a Chr(1)"BOT=" record with the begin string, adding logo graphics around it as
    ''' needed. The major and minor numbers are the first two segments after the five-character
    ''' "\x01BOT=" prefix. Returns True only when there is something to send. An exception leaves
    ''' the result False and sData possibly unchanged.
    ''' </summary>
    Private Function p_bW40xlateBot(ByRef sData As String) As Boolean
        Dim bEot As Boolean
        Dim lMinor As Integer
        Dim lMajor As Integer
        Dim oParse As lib_3libbase.StringParse
        Dim sResult As String = ""

        Try
            bEot = False
            sResult = ""
            oParse = New lib_3libbase.StringParse
            oParse.sFullString = Mid(sData, 6)
            lMajor = oParse.lGetSegment(1)
            lMinor = oParse.lGetSegment(2)
            oParse = Nothing

            ' Whether the record is an end point is decided here. Major 1 counts only with minor
            ' 1, 2, 3, 5, 14 or 15; majors 8, 13 and anything outside 1–14 never count; every
            ' other major always counts.
            Select Case lMajor
                Case 1
                    If lMinor = 1 Then bEot = True
                    If lMinor = 2 Then bEot = True
                    If lMinor = 3 Then bEot = True
                    If lMinor = 5 Then bEot = True
                    If lMinor = 14 Then bEot = True
                    If lMinor = 15 Then bEot = True
                Case 2
                    bEot = True
                Case 3
                    bEot = True
                Case 4
                    bEot = True
                Case 5
                    bEot = True
                Case 6
                    bEot = True
                Case 7
                    bEot = True
                Case 8
                Case 9
                    bEot = True
                Case 10
                    bEot = True
                Case 11
                    bEot = True
                Case 12
                    bEot = True
                Case 13
                Case 14
                    bEot = True
            End Select

            ' Minor 6 cancels the end flag. The logo branch below runs only when the table gave
            ' False, so a minor 6 under a counting major prints no ReceiptLogo2.
            If bEot Then
                If lMinor = 6 Then bEot = False
            Else
                Select Case lMinor
                    Case 4
                        sResult &= p_sRecPtrGraphicPrint("ReceiptLogo2")
                        bmNoEOTsinceLogoPrint = False
                        bmHeaderLogoPrinted = False
                    Case 6
                        sResult &= p_sRecPtrGraphicPrint("ReceiptLogo2")
                        bmNoEOTsinceLogoPrint = False
                        bmHeaderLogoPrinted = False
                    Case 7
                        sResult &= p_sRecPtrGraphicPrint("ReceiptLogo2")
                        bmNoEOTsinceLogoPrint = False
                        bEot = True
                End Select
            End If

            ' The begin string is appended after any ReceiptLogo2 output, so that logo comes
            ' before it.
            sResult &= p_sGetBotString(sData)
            sData = sResult

            ' ReceiptLogo1 follows the begin string once per EOT cycle. Example: major 8, minor 7
            ' gives ReceiptLogo2, then the begin string, then ReceiptLogo1, because minor 7 both
            ' clears the flag and sets bEot.
            If bEot Then
                If Not bmNoEOTsinceLogoPrint Then
                    bmNoEOTsinceLogoPrint = True
                    sResult &= p_sRecPtrGraphicPrint("ReceiptLogo1")
                    bmHeaderLogoPrinted = True
                    sData = sResult
                End If
            End If

            p_bW40xlateBot = (Len6(sData) <> 0)
        Catch ex As Exception
            My.Forms.frmError.Warning("retCatapult20.p_bW40xlateBot", Err.Number, "Oops!")
        End Try
    End Function

    ''' <summary>
    ''' Translates one receipt line in place. It returns False for lines that should not print: most
    ''' tag lines, an empty end string, and blank lines while signatures are skipped. With printer
    ''' interface type 10 or no printer codes, it returns True and leaves the line untouched.
    ''' </summary>
    Private Function p_bW40xlateCC(ByRef sData As String) As Boolean
        Dim bCutPaper As Boolean
        Dim bBarcode As Boolean
        Dim lCode As Integer
        Dim lPos As Integer
        Dim lCount As Integer
        Dim oParse As lib_3libbase.StringParse
        Dim bResult As Boolean
        Dim sBarcode As String
        Dim sBarType As String
        Dim sBarData As String
        Dim sWork As String = ""

        sBarType = ""
        sBarData = ""
        sBarcode = ""
        bBarcode = False
        bCutPaper = False
        bResult = True

        If tmRecPtr.lIntType = 10 Then Return bResult
        If Not bmRecPtrCodes Then Return bResult

        ' Only BOT and EOT records are taken out here; other Chr(1) lines fall through to the
        ' normal translation.
        If Chr(1) = VB.Left(sData, 1) Then
            If "BOT=" = UCase(Mid(sData, 2, 4)) Then
                smSigLinePrinted = ""
                bResult = p_bW40xlateBot(sData)
                Return bResult
            End If
            If "EOT=" = UCase(Mid(sData, 2, 4)) Then
                smSigLinePrinted = ""
                ' ReceiptLogo2 is printed at EOT only when the header logo went out for this
                ' transaction. The spool is flushed before that logo is queued.
                If bmHeaderLogoPrinted Then
                    p_FlushPtrSpool()
                    p_RecPtrQueue(p_sRecPtrGraphicPrint("ReceiptLogo2"))
                End If
                bmHeaderLogoPrinted = False
                bmNoEOTsinceLogoPrint = False
                sData = p_sGetEotString(sData)
                bResult = Len6(sData) > 0
                p_LogMsg("p_bW40xlateCC", "Found EOT record using, " & sData)
                ' With a PAC command port set, or printer interface type 2, the wait flag is
                ' raised and the poll timer fires after 1 ms.
                If tmPAC.lCmdPort > 0 Or tmRecPtr.lIntType = 2 Then
                    bmWaitForIOcomplete = True
                    tmrIbmEftPoll.Interval = 1
                    tmrIbmEftPoll.Enabled = True
                End If
                Return bResult
            End If
        End If

        ' Tag lines are comma-separated, with the keyword in segment 1. The tag text itself never
        ' prints, because sData is cleared below. The result is False unless a barcode was
        ' produced.
        If "0TAG=" = UCase(VB.Left(sData, 5)) Then
            bResult = False
            oParse = New lib_3libbase.StringParse
            oParse.sSeparator = ","
            oParse.sFullString = Mid(sData, 6)
            Select Case UCase(oParse.sGetSegment(1))
                Case "CRD"
                    If UCase(oParse.sGetSegment(2)) = "RED" Then
                        bmRecPtrColorRange = True
                        ' A zero column means the field was missing or zero, so the range falls
                        ' back to columns 1 to 200.
                        lmRecPtrColorFirstCol = oParse.lGetSegment(5)
                        lmRecPtrColorLastCol = oParse.lGetSegment(6)
                        If lmRecPtrColorFirstCol = 0 Then lmRecPtrColorFirstCol = 1
                        If lmRecPtrColorLastCol = 0 Then lmRecPtrColorLastCol = 200
                    End If
                ' CRDRED turns colour on but keeps the previous first and last columns.
                Case "CRDRED"
                    bmRecPtrColorRange = True
                Case "CUT"
                    ' When no cut code is configured, CUT turns the line into an empty line.
                    bCutPaper = Len6(tmRecPtrCodes.sCutPaper) > 0
                Case "BAR"
                    ' When barcodes are turned off, BAR returns False and prints nothing. BARCODE
                    ' has no such check.
                    If bmPrintBarcodesOnReceipts Then
                        sBarType = oParse.sGetSegment(3)
                        sBarData = oParse.sGetSegment(4)
                        sBarcode = p_sGetBarcodeEscape(sBarType, sBarData)
                        bBarcode = Len6(sBarcode) > 0
                        bResult = True
                    End If
                Case "BARCODE"
                    sBarcode = p_sGetBarcodeEscape2(oParse.sGetSegment(2))
                    bBarcode = Len6(sBarcode) > 0
                    bResult = True
                Case "SIG"
                    If p_bIfPrintSigLine(sData) Then
                        bmRecPtrSigLinesSkipped = False
                        ' SIG comes in two layouts. If field 7 parses as a date, fields 2, 4, 7
                        ' and 9–12 are used. Otherwise each field from the date onward is one
                        ' position later: 8 and 10–13.
                        If VisualBasic6_Support.lib_3libbase_clsBaseDATE_DefInstance.bDATEisDate(VisualBasic6_Support.lib_3libbase_clsBaseDATE_DefInstance.qDATEparseUnknown(oParse.sGetSegment(7))) Then
                            p_PrintSignature(oParse.sGetSegment(2), oParse.sGetSegment(4), VisualBasic6_Support.lib_3libbase_clsBaseDATE_DefInstance.qDATEparseUnknown(oParse.sGetSegment(7)), oParse.sGetSegment(9), CInt(oParse.sGetSegment(10)), oParse.lGetSegment(11), oParse.lGetSegment(12))
                        Else
                            p_PrintSignature(oParse.sGetSegment(2), oParse.sGetSegment(4), VisualBasic6_Support.lib_3libbase_clsBaseDATE_DefInstance.qDATEparseUnknown(oParse.sGetSegment(8)), oParse.sGetSegment(10), CInt(oParse.sGetSegment(11)), oParse.lGetSegment(12), oParse.lGetSegment(13))
                        End If
                    Else
                        ' While this flag is set, lines starting "Name:" are dropped and blank lines
                        ' return False. This lasts until END or a SIG whose line prints.
                        bmRecPtrSigLinesSkipped = True
                    End If
                Case "SIGNATURE"
                    If p_bIfPrintSigLine(sData) Then
                        bmRecPtrSigLinesSkipped = False
                        p_PrintSignature(oParse.sGetSegment(2), oParse.sGetSegment(4), VisualBasic6_Support.lib_3libbase_clsBaseDATE_DefInstance.qDATEparseUnknown(oParse.sGetSegment(7)), oParse.sGetSegment(9), CInt(oParse.sGetSegment(10)), oParse.lGetSegment(11), oParse.lGetSegment(12))
                    Else
                        bmRecPtrSigLinesSkipped = True
                    End If
                Case "END"
                    bmRecPtrColorRange = False
                    bmRecPtrSigLinesSkipped = False
                Case "LOGO"
                    ' LOGO queues its graphic straight away instead of returning it in sData.
                    p_RecPtrQueue(p_sRecPtrGraphicPrint(oParse.sGetSegment(2)))
                Case "GRAPHIC"
                    p_PrintGraphic(oParse.sGetSegment(2))
                Case "IMAGE"
                    p_PrintImage(oParse.sGetSegment(2))
            End Select
            oParse = Nothing
            sData = ""
        End If

        If bmRecPtrSigLinesSkipped Then
            If VB.Left(sData & Space(5), 5) = "Name:" Then sData = ""
            If Len6(Trim(sData)) = 0 Then bResult = False
        End If

        ' Each character is looked up in smIthacaCodes, and its match position picks the printer
        ' code to emit. Characters that do not match are copied unchanged. A match at any position
        ' beyond 6 is dropped.
        lPos = 1
        sWork = sData
        sData = ""
        Do While lPos <= Len6(sWork)
            lCode = InStr(1, smIthacaCodes, Mid(sWork, lPos, 1), CompareMethod.Binary)
            If lCode > 0 Then
                If lCode = 1 Then
                    sData = sData & tmRecPtrCodes.sOpenGate
                ElseIf lCode = 2 Then
                    sData = sData & tmRecPtrCodes.sCloseGate
                ElseIf lCode = 3 Then
                    If Len6(tmRecPtrCodes.sFastEject) > 0 Then
                        sData = sData & tmRecPtrCodes.sFastEject
                        lPos = lPos + 1
                        sData = sData & Mid(sWork, lPos, 1)
                    Else
                        lPos = lPos + 1
                        lCount = CInt(Mid(sWork, lPos, 1))
                        Do While lCount > 0
                            lCount = lCount - 1
                            sData = sData & vbCrLf
                        Loop
                    End If
                ElseIf lCode = 4 Then
                    sData = sData & tmRecPtrCodes.sDblWideChrs
                ElseIf lCode = 5 Then
                    sData = sData & tmRecPtrCodes.sSngWideChrs
                ElseIf lCode = 6 Then
                    If Len6(tmRecPtrCodes.sSlowEject) <> 0 Then
                        sData = sData & tmRecPtrCodes.sSlowEject
                        lPos = lPos + 1
                        sData = sData & Mid(sWork, lPos, 1)
                    Else
                        lPos = lPos + 1
                        lCount = CInt(Mid(sWork, lPos, 1))
                        Do While lCount > 0
                            lCount = lCount - 1
                            sData = sData & vbCrLf
                        Loop
                    End If
                End If
                ' This skips the marker; an eject argument was already stepped over above.
                lPos = lPos + 1
            Else
                sData = sData & Mid(sWork, lPos, 1)
                lPos = lPos + 1
            End If
        Loop

        ' Colour marks the first to the last column of the already translated line, so escape bytes
        ' count as columns. Example: columns 5 to 10 on "ABCDEFGHIJKL" give "ABCD", alternate colour,
        ' "EFGHIJ", primary colour, "KL". Nothing changes unless both colour codes exist.
        If bmRecPtrColorRange Then
            If Len6(tmRecPtrCodes.sAlternateColor) > 0 And Len6(tmRecPtrCodes.sPrimaryColor) > 0 Then
                sWork = sData
                sData = ""
                If lmRecPtrColorFirstCol > 1 Then sData = Mid(sWork, 1, lmRecPtrColorFirstCol - 1)
                sData = sData & tmRecPtrCodes.sAlternateColor
                ' If the line is shorter than the first column, both colour codes are still
                ' emitted, with nothing between them.
                If Len6(sWork) >= lmRecPtrColorFirstCol Then sData = sData & Mid(sWork, lmRecPtrColorFirstCol, lmRecPtrColorLastCol - lmRecPtrColorFirstCol + 1)
                sData = sData & tmRecPtrCodes.sPrimaryColor
                If Len6(sWork) > lmRecPtrColorLastCol Then sData = sData & Mid(sWork, lmRecPtrColorLastCol + 1)
            End If
        End If

        ' Tag lines arrive here empty, so replacing sData also drops any colour codes added to
        ' them above. CUT and barcodes come from different tags, so at most one of these two
        ' applies.
        If bBarcode Then sData = sBarcode
        If bCutPaper Then sData = tmRecPtrCodes.sCutPaper

        Return bResult
    End Function

    ''' <summary>
    ''' Writes a bitmap file header, followed by the info header, palette and pixel array of
    ''' oBitmap. Any existing file at that path is deleted first. Returns True only if every write
    ''' finished; on an exception it closes the file and reports a warning.
    ''' </summary>
    Private Function p_bWriteMemoryBitmapToFile(ByVal sGraphicFile As String, ByRef oBitmap As P_MY_BITMAP_T) As Boolean
        Dim tHeader As P_BITMAPFILEHEADER_T
        Dim iFile As Short

        Try
            p_bWriteMemoryBitmapToFile = False
            If VisualBasic6_Support.lib_3libbase_clsBaseFILE_DefInstance.bCOMfileExists(sGraphicFile) Then
                VisualBasic6_Support.lib_3libbase_clsBaseFILE_DefInstance.bCOMfileDelete(sGraphicFile, False)
            End If

            iFile = CShort(FreeFile6())
            FileOpen6(iFile, sGraphicFile, OpenMode.Binary, OpenAccess.Write)

            tHeader.iBfType = 19778
            ' The size adds the header, the info header and the pixel array's upper bound. When
            ' the bit count is not 24, it also adds one entry length for each palette entry; for
            ' example, a palette upper bound of 256 adds 256 entry lengths.
            tHeader.lBfSize = Len6(tHeader) + Len6(oBitmap.oBMIH) + UBound6(oBitmap.xPixels, 1)
            If oBitmap.oBMIH.iBiBitCount <> 24 Then tHeader.lBfSize = tHeader.lBfSize + Len6(oBitmap.oRGBquad(1)) * UBound6(oBitmap.oRGBquad, 1)
            tHeader.iBfReserved1 = 0
            tHeader.iBfReserved2 = 0
            ' The pixel offset is the size minus the pixel bytes, which is the point just after
            ' the header, info header and palette.
            tHeader.lBfOffBits = tHeader.lBfSize - UBound6(oBitmap.xPixels, 1)

            FilePut6(iFile, tHeader)
            FilePut6(iFile, oBitmap.oBMIH)
            FilePut6(iFile, oBitmap.oRGBquad)
            FilePut6(iFile, oBitmap.xPixels)
            FileClose6(iFile)

            p_bWriteMemoryBitmapToFile = True
        Catch ex As Exception
            ' iFile is still 0 when the failure came before FreeFile6 returned, so there is
            ' nothing to close.
            If iFile <> 0 Then FileClose6(iFile)
            My.Forms.frmError.Warning("retCatapult20.p_bWriteMemoryBitmapToFile", Err.Number, "Oops!")
        End Try
    End Function

    ''' <summary>
    ''' Sends a queued item on its port. Handshaking 4 or 5 uses the byte-at-a-time loop below; any
    ''' other handshaking sends the whole string through p_XmitNonTriad.
    ''' </summary>
    Private Sub p_Xmit(ByRef tQueItem As p_QUEUE_T, ByVal bRestart As Boolean)
        Dim bBusy As Boolean
        Dim lIndex As Integer
        Dim lLen As Integer

        p_LogMsg("p_Xmit", "Transmitting data = " & tQueItem.sData)
        If Not (tmCOM(tQueItem.lPort).lHandshaking = 4) And Not (tmCOM(tQueItem.lPort).lHandshaking = 5) Then
            p_XmitNonTriad(tQueItem, bRestart)
        Else
            bmXmitting = True
            lLen = Len6(tQueItem.sData)
            For lIndex = 1 To lLen
                ' Bit 1 of the Y-cable option sleeps 1 ms before each byte. Otherwise, DoEvents
                ' runs unless bit 2 is set, so bit 2 alone gives neither. Bits 4 and 8 do the same
                ' inside the wait loop.
                If (p_lPacYCableOption() And 1) = 1 Then
                    VisualBasic6_Support.lib_3enum10_clsNativeMethodsKernel32_DefInstance.Sleep(1)
                ElseIf (p_lPacYCableOption() And 2) <> 2 Then
                    DoEvents6()
                End If

                ' On a restart, only the first byte skips p_XmitTimeoutInit, so it is still
                ' measured against the earlier timeout clock.
                If bRestart Then
                    bRestart = False
                Else
                    p_XmitTimeoutInit()
                End If

                ' Each byte waits until the output buffer is empty and the device is no longer
                ' busy, so at most one byte is outstanding.
                Do While Comm(tQueItem.lPort).OutBufferCount Or p_bTriadBusy(tQueItem.lPort)
                    If (p_lPacYCableOption() And 4) = 4 Then
                        VisualBasic6_Support.lib_3enum10_clsNativeMethodsKernel32_DefInstance.Sleep(1)
                    ElseIf (p_lPacYCableOption() And 8) <> 8 Then
                        DoEvents6()
                    End If

                    ' On a timeout, the DoBusyCheck handler may set bBusy through its ByRef
                    ' argument. If it is set, the unsent tail from lIndex is parked; for example
                    ' "ABCDE" stalled at byte 3 parks "CDE". If not, a stall event is raised, the
                    ' timestamp restarts and waiting goes on.
                    If p_bXmitTimedOut(tQueItem) Then
                        bBusy = False
                        VB6CancelEventDispatcher.Raise(Me, "DoBusyCheck", bBusy)
                        If bBusy Then
                            modShareCOM.COMlogApp("System is busy and device " & CStr(tQueItem.iPacSelect) & " is stalled, waiting for unbusy.", False)
                            p_LogMsg("3ret20.p_Xmit", "System is busy and device " & CStr(tQueItem.iPacSelect) & " is stalled, waiting for unbusy.")
                            tmTimedOutData = tQueItem
                            tmTimedOutData.sData = Mid(tQueItem.sData, lIndex)
                            bmTimedOutData = True
                            tmrQueueTimer.Interval = 100
                            Exit For
                        End If
                        p_RaiseDeviceStalledEvent(tQueItem)
                        fmXmitTimeStamp = VisualBasic6_Support.lib_3libbase_clsTIME_DefInstance.fTIMEsecSinceMidnight()
                        bmFirstTimeout = True
                    End If

                    ' These exits, taken from inside the wait, end the whole send and not only the
                    ' wait.
                    If Not p_bDeviceEnabled(tQueItem.lDevType) Then Exit For
                    If bmFlushBuffers Then Exit For
                Loop

                If bBusy Then Exit For
                ' A flush seen between bytes is consumed here, and the rest of the item is
                ' dropped.
                If bmFlushBuffers Then
                    bmFlushBuffers = False
                    Exit For
                End If
                If Not bmEnabled Then Exit For
                If Not p_bDeviceEnabled(tQueItem.lDevType) Then Exit For

                ' Exactly one character is written per pass.
                Comm(tQueItem.lPort).Output = Mid(tQueItem.sData, lIndex, 1)
            Next

            bmXmitting = False
            p_LogMsg("p_Xmit", "Exiting")
        End If
    End Sub

    ''' <summary>
    ''' Writes the whole item at once when the port buffer has room. Otherwise it parks the item for
    ''' a retry driven by tmrQueueTimer.
    ''' </summary>
    Private Sub p_XmitNonTriad(ByRef tQueItem As p_QUEUE_T, ByVal bRestart As Boolean)
        Dim bBusy As Boolean
        Dim lLen As Integer

        bmXmitting = True
        If Not bRestart Then p_XmitTimeoutInit()

        ' The timeout is checked once, before anything is written, not for each byte.
        If p_bXmitTimedOut(tQueItem) Then
            bBusy = False
            VB6CancelEventDispatcher.Raise(Me, "DoBusyCheck", bBusy)
            If bBusy Then
                modShareCOM.COMlogApp("System is busy and device " & CStr(tQueItem.iPacSelect) & " is stalled, waiting for unbusy.", False)
                p_LogMsg("3ret20.p_Xmit", "System is busy and device " & CStr(tQueItem.iPacSelect) & " is stalled, waiting for unbusy.")
                tmTimedOutData = tQueItem
                ' Nothing has been sent yet, so the whole item is kept for the retry.
                tmTimedOutData.sData = tQueItem.sData
                bmTimedOutData = True
                tmrQueueTimer.Interval = 100
                bmXmitting = False
                Exit Sub
            End If
            p_RaiseDeviceStalledEvent(tQueItem)
            fmXmitTimeStamp = VisualBasic6_Support.lib_3libbase_clsTIME_DefInstance.fTIMEsecSinceMidnight()
            bmFirstTimeout = True
        End If

        lLen = Len6(tQueItem.sData)
        ' The item must fit in the free buffer space with 1000 bytes to spare. For example, a size
        ' of 4096 with 2000 queued leaves 1096, so a 1200-character item is deferred without
        ' sending anything.
        If lLen < Comm(tQueItem.lPort).OutBufferSize - Comm(tQueItem.lPort).OutBufferCount - 1000 Then
            p_LogMsg("3ret20.p_XmitNonTriad", "Comm.Output = " & tQueItem.sData)
            Comm(tQueItem.lPort).Output = tQueItem.sData
        Else
            tmTimedOutData = tQueItem
            bmTimedOutData = True
            tmrQueueTimer.Interval = 100
        End If

        bmXmitting = False
    End Sub

End Class
