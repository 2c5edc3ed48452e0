Imports RalmeVia.eretErrCode
Imports CodeArchitects.VB6Library

Partial Public Class retCatapult20
    Inherits CodeArchitects.VB6Library.VB6UserControl

#Region "Receipt Printer Procedures..."

    Private Sub p_RecPtrWindowsSpool()
        Const FSMod As String = "retCatapult20.p_RecPtrWindowsSpool"

        Dim hPrinter As Integer

        Dim tDocInfo As tgAPI_DOC_INFO_1
        Dim tPrinterDefaults As tgAPI_PRINTER_DEFAULTS

        Dim sPrinterName As String
        Dim lFunctionReturnValue As Integer
        Dim lOutputByteCount As Integer

        sPrinterName = ""

        Try
            If Len6(tmRecPtr.sSpooledData) = 0 Then Exit Sub

            sPrinterName = tmRecPtr.sName
            tPrinterDefaults.pDatatype = Nothing
            tPrinterDefaults.pDevMode = Nothing
            tPrinterDefaults.DesiredAccess = Nothing
            lFunctionReturnValue = VisualBasic6_Support.lib_3enum10_clsNativeMethodsWinspool_DefInstance.OpenPrinter(sPrinterName, hPrinter, tPrinterDefaults)
            If Not CBool(lFunctionReturnValue) Then
                lFunctionReturnValue = VisualBasic6_Support.lib_3enum10_clsNativeMethodsKernel32_DefInstance.GetLastError()
                frmError.Warning(FSMod, lFunctionReturnValue, "OpenPrinter failed.")
                Exit Sub
            End If
            tDocInfo.pDocName = "Receipt id"
            tDocInfo.pOutputFile = Nothing
            tDocInfo.pDatatype = Nothing
            lFunctionReturnValue = VisualBasic6_Support.lib_3enum10_clsNativeMethodsWinspool_DefInstance.StartDocPrinter(hPrinter, 1, tDocInfo)
            If Not CBool(lFunctionReturnValue) Then
                lFunctionReturnValue = VisualBasic6_Support.lib_3enum10_clsNativeMethodsKernel32_DefInstance.GetLastError()
                VisualBasic6_Support.lib_3enum10_clsNativeMethodsWinspool_DefInstance.ClosePrinter(hPrinter)
                frmError.Warning(FSMod, lFunctionReturnValue, "StartDocPrinter failed.")
                Exit Sub
            End If
            lFunctionReturnValue = VisualBasic6_Support.lib_3enum10_clsNativeMethodsWinspool_DefInstance.WritePrinter(hPrinter, tmRecPtr.sSpooledData, Len6(tmRecPtr.sSpooledData), lOutputByteCount)
            If Not CBool(lFunctionReturnValue) Then
                lFunctionReturnValue = VisualBasic6_Support.lib_3enum10_clsNativeMethodsKernel32_DefInstance.GetLastError()
                VisualBasic6_Support.lib_3enum10_clsNativeMethodsWinspool_DefInstance.EndPagePrinter(hPrinter)
                VisualBasic6_Support.lib_3enum10_clsNativeMethodsWinspool_DefInstance.EndDocPrinter(hPrinter)
                VisualBasic6_Support.lib_3enum10_clsNativeMethodsWinspool_DefInstance.ClosePrinter(hPrinter)
                frmError.Warning(FSMod, lFunctionReturnValue, "WritePrinter failed.")
                Exit Sub
            End If
            tmRecPtr.sSpooledData = ""
            lFunctionReturnValue = VisualBasic6_Support.lib_3enum10_clsNativeMethodsWinspool_DefInstance.EndPagePrinter(hPrinter)
            If Not CBool(lFunctionReturnValue) Then
                lFunctionReturnValue = VisualBasic6_Support.lib_3enum10_clsNativeMethodsKernel32_DefInstance.GetLastError()
                VisualBasic6_Support.lib_3enum10_clsNativeMethodsWinspool_DefInstance.EndDocPrinter(hPrinter)
                VisualBasic6_Support.lib_3enum10_clsNativeMethodsWinspool_DefInstance.ClosePrinter(hPrinter)
                frmError.Warning(FSMod, lFunctionReturnValue, "EndPagePrinter failed.")
                Exit Sub
            End If
            lFunctionReturnValue = VisualBasic6_Support.lib_3enum10_clsNativeMethodsWinspool_DefInstance.EndDocPrinter(hPrinter)
            If Not CBool(lFunctionReturnValue) Then
                lFunctionReturnValue = VisualBasic6_Support.lib_3enum10_clsNativeMethodsKernel32_DefInstance.GetLastError()
                VisualBasic6_Support.lib_3enum10_clsNativeMethodsWinspool_DefInstance.ClosePrinter(hPrinter)
                frmError.Warning(FSMod, lFunctionReturnValue, "EndDocPrinter failed.")
                Exit Sub
            End If
            lFunctionReturnValue = VisualBasic6_Support.lib_3enum10_clsNativeMethodsWinspool_DefInstance.ClosePrinter(hPrinter)
            If Not CBool(lFunctionReturnValue) Then
                lFunctionReturnValue = VisualBasic6_Support.lib_3enum10_clsNativeMethodsKernel32_DefInstance.GetLastError()
                frmError.Warning(FSMod, lFunctionReturnValue, "ClosePrinter failed.")
            End If

        Catch ex As Exception
            frmError.Warning(FSMod, Err.Number, "Oops!")
            Exit Sub
        End Try
    End Sub

#End Region


#Region "Scale Procedures..."

    Private Sub p_ScaleQueue(ByVal sData As String)

        If Not bmEnabled Then Exit Sub

        If Not bmPacScale Then Exit Sub

        tmScale.sReceiveBuffer = ""
        tmScale.sLastMessage = sData
        Select Case tmScale.lIntType
            Case 1
                p_QueueAdd(1, tmScale.lPort, 13, 0, sData)
        End Select
        Exit Sub

FSErr:
        frmError.Warning("retCatapult20.p_ScaleQueue", Err.Number, "Oops!")
        Resume L1
L1:
    End Sub

#End Region


#Region "Interface Device Data Transmission Procedures..."

    Private Sub p_SendDataToLpt(ByRef tQueItem As p_QUEUE_T)
        ' 11/29/2005 -- The new Windows XP theme breaks the
        '  bOpenLpt function which attempts an API Write to the
        '  LPT port.
        ' Therfore we have changed that procedure to use the
        '  standard VB Print # command.
        Dim i As Integer
        Dim lBusy As Integer
        Dim bCancel As Boolean
        Dim sOutBuf As String
        Dim sMsg As String
        Dim lDataLen As Integer

        lDataLen = Len6(tQueItem.sData)

        p_LogMsg("p_SendDataToLpt", "Entering")

        bmXmitting = True

        ' Loop so we can DoEvents after each character.
        '   -- We (probably) can DoEvents after each Segment.
        For i = 1 To lDataLen
            DoEvents6()

            ' Get the busy status.
            If tQueItem.lPort = 1 Then
                lBusy = &H90

                '  Wait until printer can accept more data.
                While ((lBusy And &H20) = &H20 Or ((lBusy And &H10) = 0 Or (lBusy And &H80) = 0))
                    If ((lBusy And &H80) = 0) Then DoEvents6() ' EPSON_BUSY

                    If ((lBusy And &H20) = &H20) Or ((lBusy And &H10) = 0) Then
                        ' Paper out of LPT port is generally a head cabling
                        '  issue.

                        ' Call the DoBusyCheck event and let the PCATPoller
                        '  Form process any waiting or stored events as we wait.
                        bCancel = False
                        CodeArchitects.VB6Library.Events.VB6CancelEventDispatcher.Raise(Me, "DoBusyCheck", bCancel)

                        ' bCancel = True stops the wait.
                        If bCancel Then
                            ' If the busy check is terminated we assume the printer is
                            '  timed out or powered down.
                            sMsg = "System is busy and device LPT" & tQueItem.lPort & " is stalled, waiting for unbusy."
                            COMlogApp(sMsg, False)

                            ' Report this also to the CashRegApp.exe data collection
                            '  file that gets backed-up nightly.
                            p_LogMsg("3ret20.p_SendDataToLpt", "System is busy and device LPT" & tQueItem.lPort & " is stalled, waiting for unbusy.")

                            ' So that we can print elsewhere until we are caught
                            '  up, set the tmTimedOutData.
                            tmTimedOutData = tQueItem
                            tmTimedOutData.sData = Mid(tQueItem.sData, i)

                            p_LogMsg("p_SendDataToLpt", "Application busy, timing out, sData = """ & tmTimedOutData.sData & """")

                            bmTimedOutData = True

                            tmrQueueTimer.Interval = 100

                            Exit While
                        Else
                            p_RaiseDeviceStalledEvent(tQueItem)

                            ' Give up if the device is disabled.
                            If Not p_bDeviceEnabled(tQueItem.lDevType) Then
                                Exit While
                            End If
                        End If
                    End If

                    lBusy = VisualBasic6_Support.lib_3enum10_clsNativeMethods3hpac32_DefInstance.PACgetLptStatus(tQueItem.lPort)
                End While
            End If

            If bCancel Then
                Exit For
            End If
            If Not bmEnabled Then
                Exit For
            End If
            If Not p_bDeviceEnabled(tQueItem.lDevType) Then
                Exit For
            End If

            sOutBuf = Mid(tQueItem.sData, i, 1)
            FilePut6(tmLPT(tQueItem.lPort).iFD, sOutBuf, -1, Nothing)
        Next i

        If bmWaitForIOcomplete Then
            ' Hack to attempt to flush the printer output by
            '  closing and re-opening the file.
            '  See TFS AP-35096.

            FileClose6(tmLPT(tQueItem.lPort).iFD)
            tmLPT(tQueItem.lPort).bOpened = False

            tmLPT(tQueItem.lPort).iFD = CShort(FreeFile6(0))

            ' Answer to known VB bug - Local ports (other than 1st) -
            '  The PC has to buffer during the W and F instants,
            '   Microsoft always had this problem (no fix).
            FileOpen6(tmLPT(tQueItem.lPort).iFD, tmLPT(tQueItem.lPort).sPortName, OpenMode.Binary, OpenAccess.Default, OpenShare.Default, 1)
            tmLPT(tQueItem.lPort).bOpened = True

            bmWaitForIOcomplete = False
        End If

        bmXmitting = False

        p_LogMsg("p_SendDataToLpt", "Exiting")

    End Sub

    Private Sub p_SendDataToOpos(ByRef oQue As p_QUEUE_T)
        'Purpose:
        '   Formats and sends a tQue.sData to the OPOS printer device.
        'Caller:
        '   Private p_ProcessOposData()

        Const FSMod As String = "retCatapult20.p_SendDataToOpos"

        Dim lOposDest As Integer
        Dim lCount As Integer
        Dim i As Integer
        Dim sQueData As String
        Dim sPaddedData As String
        Dim lFunctionReturnValue As Integer
        Dim tStringParse As lib_3libbase.StringParse

        sQueData = ""
        sPaddedData = ""

        Try
            If tmRecPtr.lIntType <> 4 Then Exit Sub

            ' Send it...
            If OPOSPrinter.Claimed And OPOSPrinter.DeviceEnabled Then
                sQueData = oQue.sData

                lOposDest = p_lOposNextPtrDest(sQueData)
                If (OPOSPrinter.ValidateData(tmRecPtr.lOposDest, sQueData) = 111) Then
                    frmError.Warning(FSMod, 111, "Invalid data being sent to printer.")
                End If

                Select Case tmRecPtr.lOposDest
                    Case 4
                        If (OPOSPrinter.CapSlpPresent And Not OPOSPrinter.SlpEmpty) Then
                            ' Make sure all <CRLF>'s are a single \r
                            VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.COMstringGSub(vbCrLf, vbCr, sQueData)

                            ' Create StringParse object containing the output data in line by line format.
                            tStringParse = New lib_3libbase.StringParse
                            With tStringParse
                                .sSeparator = vbCr
                                .bTrimSegments = False
                                .sFullString = sQueData
                                ' Hack for dual-journal printers, put the first 200 horizontal pixels on the blank side of the receipt.
                                ' We need to shift every line over on the blank side as well.
                                For i = 1 To .lCount
                                    sPaddedData = ""
                                    If tmRecPtr.lSlpLineChars > 0 Then
                                        If tmRecPtr.lSlpLineChars > 40 Then
                                            sPaddedData = Space(tmRecPtr.lSlpLineChars - 40)
                                        End If
                                    ElseIf tmRecPtr.lSlpLineChars < 0 Then
                                        If OPOSPrinter.SlpLineChars > 40 Then
                                            sPaddedData = Space(OPOSPrinter.SlpLineChars - 40)
                                        End If
                                    ElseIf (tmRecPtr.sControlLanguage = "EpsonESCPOS") Or (tmRecPtr.sControlLanguage = "EpsonESCPOS_H6000") Then
                                        sPaddedData = "                " ' 16 chars, 200 pixels /(Inch / 72).
                                    Else
                                        sPaddedData = "   " ' 3 chars moves it over 19 pixels.
                                    End If
                                    .SetSegment(i, sPaddedData & .sGetSegment(i))
                                Next
                                sQueData = .sFullString
                            End With

                            VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.COMstringGSub(vbCr, vbCrLf, sQueData)
                            lFunctionReturnValue = OPOSPrinter.PrintNormal(tmRecPtr.lOposDest, sQueData)
                        End If
                    Case 2 ' Receipt.
                        If tmRecPtr.lRecLineChars <> 0 Then
                            ' Make sure all <CRLF>'s are a single \r
                            VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.COMstringGSub(vbCrLf, vbCr, sQueData)

                            ' Create StringParse object containing the output data in line by line format.
                            tStringParse = New lib_3libbase.StringParse
                            With tStringParse
                                .sSeparator = vbCr
                                .bTrimSegments = False
                                .sFullString = sQueData
                                ' Hack for dual-journal printers, put the first 200 horizontal pixels on the blank side of the receipt.
                                ' We need to shift every line over on the blank side as well.
                                For i = 1 To .lCount
                                    sPaddedData = ""
                                    If tmRecPtr.lRecLineChars > 0 Then
                                        If tmRecPtr.lRecLineChars > 40 Then
                                            sPaddedData = Space((tmRecPtr.lRecLineChars - 40) \ 2)
                                        End If
                                    ElseIf tmRecPtr.lRecLineChars < 0 Then
                                        If OPOSPrinter.RecLineChars > 40 Then
                                            sPaddedData = Space((OPOSPrinter.RecLineChars - 40) \ 2)
                                        End If
                                    End If
                                    .SetSegment(i, sPaddedData & .sGetSegment(i))
                                Next
                                sQueData = .sFullString
                            End With
                            VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.COMstringGSub(vbCr, vbCrLf, sQueData)
                            lFunctionReturnValue = OPOSPrinter.PrintNormal(tmRecPtr.lOposDest, sQueData)
                        Else
                            lFunctionReturnValue = OPOSPrinter.PrintNormal(tmRecPtr.lOposDest, sQueData)
                        End If
                    Case Else
                        lFunctionReturnValue = OPOSPrinter.PrintNormal(tmRecPtr.lOposDest, sQueData)
                End Select

                ' Notify the user (why?).
                If lFunctionReturnValue Then
                    p_OposPrinterError(OPOSPrinter.ResultCode, OPOSPrinter.ResultCodeExtended)
                End If

                ' If we printed to a different destination, make the
                '  necessary adjustments.
                If tmRecPtr.lOposDest <> lOposDest Then
                    Select Case lOposDest
                        Case 4 ' At this print destination.
                            If OPOSPrinter.CapSlpPresent Then
                                p_bOposPtrSlipInsert()
                                tmRecPtr.lOposDest = lOposDest
                            End If
                        Case 2 ' At this print destination.
                            If OPOSPrinter.CapSlpPresent Then
                                p_bOposPtrSlipRemove()
                                tmRecPtr.lOposDest = lOposDest
                            End If
                    End Select
                End If
            End If

        Catch ex As Exception
            frmError.Warning(FSMod, Err.Number, "Oops!")
            Exit Sub
        End Try
    End Sub

    Private Sub p_SendDataToUsb(ByRef oQue As p_QUEUE_T)
        ' 05/29/2015 - modified to output directly (part of TFS AM-5725)
        Dim lRC As Integer
        Dim i As Integer
        Dim lSlept As Integer
        Dim lWriteCnt As Integer
        Dim lTotalWriteCnt As Integer
        Dim sString As String

        Try
            If Not bmEnabled Then Exit Sub

            ' New code to write directly (05/14/2015)
            If tmRecPtr.bHid Then
                p_SendDataToUsbHid(oQue)
            Else
                If tmRecPtr.hUsb = -1 Then
                    Call p_UsbOpenPrinter()
                End If

                If tmRecPtr.hUsb = -1 Then
                    Exit Sub
                End If

                ' Output the string
                lRC = TMUSBWrite(tmRecPtr.hUsb, oQue.sData, Len6(oQue.sData), lWriteCnt)
                If lWriteCnt < Len6(oQue.sData) Then
                    p_LogMsg("p_SendDataToUsb", "lWriteCnt = " & lWriteCnt & ": len(oQue.sData) = " & Len6(oQue.sData))
                    p_LogMsg("p_SendDataToUsb", "Beginning wait/resend loop.")

                    lTotalWriteCnt = lWriteCnt
                    For i = 1 To 6
                        ' Sleep so that printer can process.
                        VisualBasic6_Support.lib_3enum10_clsNativeMethodsKernel32_DefInstance.Sleep(250)
                        DoEvents6()

                        lRC = TMUSBWrite(tmRecPtr.hUsb, Mid(oQue.sData, lTotalWriteCnt + 1), Len6(oQue.sData) - lTotalWriteCnt, lWriteCnt)

                        ' Save total characters sent.
                        lTotalWriteCnt = lTotalWriteCnt + lWriteCnt
                        p_LogMsg("p_SendDataToUsb", "After resend: lWriteCnt = " & lWriteCnt & ", lTotalWriteCnt = " & lTotalWriteCnt & ", data len = " & Len6(oQue.sData))

                        If lTotalWriteCnt >= Len6(oQue.sData) Then
                            Exit For
                        End If
                    Next

                    If i > 6 Then
                        ' Failed to write after 6 tries (1.5 seconds or so)...
                        DoErrorEventDispatcher.Raise(Me, "DoError", "p_SendDataToUsb", lgErrTooMuchRx, "Write to receipt printer failed.")
                        Call p_UsbClosePrinter()
                        Call p_UsbOpenPrinter()
                    End If

                Else
                    Call p_UsbClosePrinter()
                    Call p_UsbOpenPrinter()
                End If
            End If

        Catch ex As Exception
            ' This function is called from within a timer which may be
            '  disabled when this function returns (like we timed-out).
            ' We use a flag to determine if we should try to send data again.
            ' See routine p_SendReceiptData() in the WEBcat project.
            tmRecPtr.bUsbWriteFailed = True

            frmError.Warning("retCatapult20.p_SendDataToUsb", Err.Number, "Oops!")
            Exit Sub
        End Try

    End Sub

    Private Sub p_SendDataToUsbHid(ByRef oQue As p_QUEUE_T)
        ' 05/14/2015 - created as part of TFS AM-5725.

        Const FSMod As String = "retCatapult20.p_SendDataToUsbHid"

        Dim lWriteCnt As Integer
        Dim i As Integer
        Dim b As Integer
        Dim lFunctionReturnValue As Integer
        Dim sOutBuf As String
        Dim sData As String

        sOutBuf = ""
        sData = ""

        Try
            ' This function only applies to HID devices.
            If Not tmRecPtr.bHid Then Exit Sub

            ' Output the data in chunks as needed
            If p_bHidOpen(tmRecPtr.oHid) Then

                b = 0
                sData = Chr(2) & oQue.sData

                ' Get device capabilities
                p_HidGetDeviceCapabilities(tmRecPtr.oHid)

                'Write data
                Do While b < Len6(sData)
                    sOutBuf = ""

                    If Len6(sData) - b > tmRecPtr.oHid.oCapabilities.OutputReportByteLength Then
                        For i = 1 To tmRecPtr.oHid.oCapabilities.OutputReportByteLength
                            sOutBuf = sOutBuf & Mid(sData, b + i, 1)
                        Next i
                    Else
                        For i = 1 To Len6(sData) - b
                            sOutBuf = sOutBuf & Mid(sData, b + i, 1)
                        Next i
                        For i = i To tmRecPtr.oHid.oCapabilities.OutputReportByteLength
                            'filling the rest of the array with x00
                            sOutBuf = sOutBuf & Chr(0)
                        Next i
                    End If

                    'Call WriteFile to write the buffer to the device
                    lFunctionReturnValue = VisualBasic6_Support.lib_3enum10_clsNativeMethodsKernel32_DefInstance.WriteFile(tmRecPtr.oHid.lHandle, sOutBuf, tmRecPtr.oHid.oCapabilities.OutputReportByteLength, lWriteCnt, 0)

                    ' For whatever reason, we could not write the entire data.
                    If lWriteCnt < tmRecPtr.oHid.oCapabilities.OutputReportByteLength Then
                        Exit Do
                    End If

                    b = b + lWriteCnt
                Loop

                p_HidClose(tmRecPtr.oHid)
            End If

        Catch ex As Exception
            frmError.Warning(FSMod, Err.Number, "Oops!")
            Exit Sub
        End Try
    End Sub

#End Region


#Region "ESC/POS Printer Procedures..."

    Private Function p_sESCPOSgraphicPrint(ByRef sGraphicName As String) As String
        ' Purpose:
        '   To be called (only) from p_ProcessPtr* type procedures from
        '    within this file.
        Dim sOut As String

        Try
            sOut = ""

            Select Case sGraphicName
                Case "Signature"
                Case Else
                    If Not VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.bCOMcbool(VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(VisualBasic6_Support.lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_DEV_RECPTR(), sGraphicName & "|Enabled", False)) Then
                        Return sOut
                    End If
            End Select

            If (tmRecPtr.sControlLanguage = "EpsonESCPOS") Or (tmRecPtr.sControlLanguage = "EpsonESCPOS_H6000") Then
                Select Case sGraphicName
                    Case "Signature"
                        ' This returns a string of the ASCII code for the signature "invisible" graphic.
                        ' Turn the printer char sets stuff back to original.
                        If tmRecPtr.sControlLanguage = "EpsonESCPOS_H6000" Then
                            sOut = Chr(27) & "a" & Chr(1) ' Center the Slip Graphic.
                            sOut = sOut & Chr(29) & "(L" & Chr(2) & Chr(0) & "02"
                            sOut = sOut & Chr(27) & "a" & Chr(0)
                        Else
                            sOut = Chr(27) & "a" & Chr(1) ' Center the print line.
                            sOut = sOut & ucESCPOSSignatureGraphic
                            sOut = sOut & Chr(27) & "a" & Chr(0)
                        End If
                    Case "ReceiptLogo1"
                        sOut = Chr(27) & "a" & Chr(1) ' Center the print line.
                        sOut = sOut & ucESCPOSReceiptLogo1Graphic
                        sOut = sOut & Chr(13) & Chr(10) & Chr(13) & Chr(10)
                        sOut = sOut & Chr(27) & "a" & Chr(0)
                    Case "ReceiptLogo2"
                        sOut = Chr(27) & "a" & Chr(1) ' Center the print line.
                        sOut = sOut & Chr(13) & Chr(10)
                        sOut = sOut & ucESCPOSReceiptLogo2Graphic
                        sOut = sOut & Chr(27) & "a" & Chr(0)
                End Select
            End If

        Catch ex As Exception
            frmError.Warning("retCatapult20.p_sESCPOSgraphicPrint", Err.Number, "Oops!")
            Return sOut
        End Try

        Return sOut
    End Function

    Private Sub p_SetBitmapPixel(ByRef oBitmap As P_MY_BITMAP_T, lX As Integer, lY As Integer, lRGB As Integer)
        Dim lPtr As Integer

        Try
            'This subroutine assumes that lY is in graphic coordinate numbering such
            ' that lY = 1 is the top row of the bitmap.

            lY = oBitmap.oBMIH.lBiHeight - lY

            Select Case oBitmap.oBMIH.iBiBitCount
                Case 1
                    ' Monochrome bitmap. In this format, the Bits in each byte goes from
                    '  Most Significant =  128 to
                    '  Least Significant = 1,
                    ' with the bytes being filled from left to right.

                    ' When setting pixel values, we assume White means OFF, and therefore
                    '  we only turn pixels ON or OFF, (pixels can not be turned OFF).
                    If (lY < 1) Or (lX < 1) Then Exit Sub
                    ' Because each row of the bitmap output data is padded to a 4 byte boundary,
                    '  we have to calculate this case with at least the padded row length in mind.
                    lPtr = ((lY - 1) * oBitmap.lPaddedRowLen) + ((lX - 1) \ 8)
                    Select Case (lX - 1) Mod 8
                        Case 0
                            oBitmap.xPixels(lPtr) = oBitmap.xPixels(lPtr) And &H7F ' Turn off bit 10000000.
                        Case 1
                            oBitmap.xPixels(lPtr) = oBitmap.xPixels(lPtr) And &HBF ' Turn off bit 01000000.
                        Case 2
                            oBitmap.xPixels(lPtr) = oBitmap.xPixels(lPtr) And &HDF ' Turn off bit 00100000.
                        Case 3
                            oBitmap.xPixels(lPtr) = oBitmap.xPixels(lPtr) And &HEF ' Turn off bit 00010000.
                        Case 4
                            oBitmap.xPixels(lPtr) = oBitmap.xPixels(lPtr) And &HF7 ' Turn off bit 00001000.
                        Case 5
                            oBitmap.xPixels(lPtr) = oBitmap.xPixels(lPtr) And &HFB ' Turn off bit 00000100.
                        Case 6
                            oBitmap.xPixels(lPtr) = oBitmap.xPixels(lPtr) And &HFD ' Turn off bit 00000010.
                        Case 7
                            oBitmap.xPixels(lPtr) = oBitmap.xPixels(lPtr) And &HFE ' Turn off bit 00000001.
                    End Select
                Case 24
                    ' 24 bit color bitmaps store color in bytes, 3 bytes per pixel, in horizontal
                    '  rows then vertical columns.
                    ' In the bytes, the colors start with a base of the lower 24 bits of RGB, set
                    '  as follows:
                    '   B = &H000000FF,
                    '   G = &H0000FF00,
                    '   R = &H00FF0000,
                    '   X = &HFF000000 for 24-bit color (unused).
                    ' So, for the 2 bits for red primary color offset is +2 from bit 1.
                    ' For the 1 byte for the bits for green primary color offset is +1 from bit 0.
                    ' For the 0 bits for blue primary color ,offset is +0 from bit 0 of 3 sequence.
                    lPtr = ((lY - 1) * oBitmap.lPaddedRowLen) + (((lX - 1) * 3) + 1)
                    If (lPtr < 0) Or (lPtr + 2 > UBound6(oBitmap.xPixels, 1)) Then Exit Sub

                    oBitmap.xPixels(lPtr + 0) = 0
                    oBitmap.xPixels(lPtr + 1) = 0
                    oBitmap.xPixels(lPtr + 2) = 0
            End Select

        Catch ex As Exception
            frmError.Warning("retCatapult20.p_SetBitmapPixel", Err.Number, "Oops!")
            Exit Sub
        End Try
    End Sub


#End Region
End Class
