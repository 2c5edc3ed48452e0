Option Strict Off
Option Explicit On

Partial Public Class retCatapult20
    Inherits CodeArchitects.VB6Library.VB6UserControl
    '************************************************************************************
    '       Module:     3ret20.ctl
    '       $Archive: /3_PROJECTS/3RD_PARTY_SCRAP/CATAPULT/retCatapult/3ret20.ctl $
    '
    '  Description:  Thi ActiveX control provides an interface to the retCatapult
    '                server.  ie: The retCatapult provides the Hardware abstract code and
    '                this controls provides the interface to the program.  This control
    '                handles all serial communications with the device PAC, Precision
    '                Cash Drawers, Printers, Ect.)
    '
    '                It also provides timers for the Customer Display and Scale reading and
    '                for Fixed prices keys.
    '
    '   Parameters: None
    '      Returns: None
    '************************************************************************************

    '''Customer display ads flag'''

    ''' <summary>
    ''' Base signature size in device dots, before any OPOS scaling.
    ''' </summary>
    Private Const lmSIGNATURE_BITMAP_WIDTH As Integer = 450

    Private Const lmSIGNATURE_BITMAP_HEIGHT As Integer = 96
    Private Sub p_PrintSigBox(ByVal sSigBoxFile As String)
        '*************************************************************
        ' sSigBoxFile is Full Path Filename of Signature Box File
        'Borrowed from p_PrintSignature
        '*************************************************************

        Dim oGraphic As P_MY_BITMAP_T
        Dim sEsc As String
        Dim sText As String

        Dim dRatio As Double
        Dim iChanDesignator As Short

        Dim lHeight As Integer 'height and width of signature image
        Dim lWidth As Integer

        sEsc = ""
        sText = ""

        Try

            'The signature pad does not conform to above.  It DOES  support StarScp700, however.
            '=========================================================================================
            If tmRecPtr.sControlLanguage <> "EpsonESCPOS" And tmRecPtr.sControlLanguage <> "EpsonESCPOS_H6000" And tmRecPtr.sControlLanguage <> "StarSCP700" And tmRecPtr.lIntType <> VB6.Enums.eRecPTRtypes.rpOPOS Then Exit Sub

            lHeight = lmSIGNATURE_BITMAP_HEIGHT 'height of signature image in device dots
            lWidth = lmSIGNATURE_BITMAP_WIDTH 'width of signature image in device dots

            ' Same scaling rule as p_PrintSignature. Epson and Star printers use the fixed 450x96
            ' size.
            If tmRecPtr.lIntType = VB6.Enums.eRecPTRtypes.rpOPOS And Not (tmRecPtr.sControlLanguage = "EpsonESCPOS" Or tmRecPtr.sControlLanguage = "EpsonESCPOS_H6000") Then
                OPOSPrinter.MapMode = ocxw_oposposprinter.MapMode.Dots
                If tmRecPtr.bBitmapsDoubleDot Then
                    dRatio = ((OPOSPrinter.RecLineWidth / 2) / lWidth) * 0.9
                Else
                    dRatio = ((OPOSPrinter.RecLineWidth) / lWidth) * 0.9
                End If


                lHeight = lHeight * dRatio 'height in printer dots
                lWidth = lWidth * dRatio 'width in printer dots
            End If


            ' 2. Load SIG bitmap file into a memory bitmap structure.
            '-------------------------------------------------------
            If Not p_bLoadBitmapFileIntoMemory("SigBitmap", sSigBoxFile, oGraphic) Then
                Exit Sub
            End If


            '3. Download, save and print graphics
            '-------------------------------------------------------

            If tmRecPtr.sControlLanguage = "EpsonESCPOS" Or
                tmRecPtr.sControlLanguage = "EpsonESCPOS_H6000" Then

                tmRecPtr.bUsbWriteFailed = False
                p_ESCPOSgraphicDownloadFromMemory("Signature", oGraphic, False)

                If Not tmRecPtr.bUsbWriteFailed Then
                    sEsc = p_sRecPtrGraphicPrint("Signature")
                    If tmRecPtr.lIntType = VB6.Enums.eRecPTRtypes.rpOPOS Then
                        sEsc = Chr(ESC) & "|" & Len6(sEsc) & "E" & sEsc
                    End If
                    Call p_RecPtrQueue(sEsc)
                End If
            ElseIf tmRecPtr.sControlLanguage = "StarSCP700" Then
                Call p_RecPtrQueue(p_sStarSCP700graphicsPrint(oGraphic))
            ElseIf tmRecPtr.lIntType = VB6.Enums.eRecPTRtypes.rpOPOS Then
                ' The signature box waits for the OPOS printer before printing the bitmap. The
                ' signature path calls p_SignaturePrintOpos without waiting.
                Call p_OposWaitForPrinter()
                Call p_SignaturePrintOpos(oGraphic)
            End If

        Catch ex As Exception

            frmError.Warning("retCatapult20.p_PrintSigBox", Err.Number, "Oops!")

        End Try

    End Sub

    Private Sub p_PrintSignature(ByVal sGuid As String, ByVal sCustomer As String, ByVal qInvoiceDate As Integer, ByVal sTransTotal As String, ByVal lRevision As Integer, ByVal lSigType As Integer, ByVal lSigSequence As Integer)

        'This routine is called indirectly from P_PRNT.POS point to print
        'Sales Order Copy without Customer Name.
        ' The initial need was to avoid printing Customer ID on the signature portion of the Sales Order.

        Dim sBmpFileName As String = ""

        Dim lTest1 As Boolean
        Dim lHeight As Integer 'height and width of signature image
        Dim lWidth As Integer
        Dim lCtr As Integer
        Dim iHandle As Short

        Dim oGraphic As P_MY_BITMAP_T

        Dim dRatio As Double
        Dim sJunk As String = ""
        Dim bHaveC7File As Boolean 'if true, mimage load good
        Dim bCreateC7 As Boolean 'if so, create C7 file
        Dim sBmpFileName2 As String = ""
        Dim sEsc As String = ""

        Dim byUserInput() As Byte
        Dim sUnformString As String = ""
        Try
            ' 0. Expect to an ESCPOS printer.  In any case this subroutine is not called for non-signature printers.
            '----------------------------------------------------------------------------------------------------
            'The signature pad does not conform to above.  It DOES  support StarScp700, however.
            '=========================================================================================
            If tmRecPtr.sControlLanguage <> "EpsonESCPOS" And tmRecPtr.sControlLanguage <> "EpsonESCPOS_H6000" And tmRecPtr.sControlLanguage <> "StarSCP700" And tmRecPtr.lIntType <> VB6.Enums.eRecPTRtypes.rpOPOS Then Exit Sub

            ' 1. Get the image from retPosSale to print
            '-------------------------------------------------------------------------------------------
            RaiseEvent DoGetOposSignature(sGuid, lSigType, lSigSequence, sCustomer, qInvoiceDate, sTransTotal, sUnformString, bHaveC7File, sJunk, sBmpFileName2, lRevision, bCreateC7)

            ' what if there is no C7?
            If Len6(sUnformString) = 0 Then Exit Sub


            lHeight = lmSIGNATURE_BITMAP_HEIGHT 'height of signature image in device dots
            lWidth = lmSIGNATURE_BITMAP_WIDTH 'width of signature image in device dots

            ' Only OPOS printers without an Epson control language are resized. Epson and Star
            ' output keeps the fixed 450x96 size.
            If tmRecPtr.lIntType = VB6.Enums.eRecPTRtypes.rpOPOS And Not (tmRecPtr.sControlLanguage = "EpsonESCPOS" Or tmRecPtr.sControlLanguage = "EpsonESCPOS_H6000") Then
                OPOSPrinter.MapMode = ocxw_oposposprinter.MapMode.Dots
                If tmRecPtr.bBitmapsDoubleDot Then
                    ' Scales the 450x96 signature to 90% of the receipt line, halving the usable
                    ' width when bitmaps print double-dot. With RecLineWidth 512 and no
                    ' double-dot, the ratio is 512 / 450 * 0.9 = 1.024, so the image becomes 461 x
                    ' 98 dots. With double-dot it is 0.512, giving 230 x 49.
                    dRatio = ((OPOSPrinter.RecLineWidth / 2) / lWidth) * 0.9
                Else
                    dRatio = ((OPOSPrinter.RecLineWidth) / lWidth) * 0.9
                End If


                lHeight = lHeight * dRatio 'height in printer dots
                lWidth = lWidth * dRatio 'width in printer dots
            End If


            ' 2. if existing C7 push it into memory.  For non-OPOS
            ' Otherwise make the C7 file

            If bHaveC7File = False Then

                ' When bCreateC7 is True, sUnformString already holds the bytes of a BMP file.
                ' Otherwise it is painted into a blank in-memory bitmap.
                If bCreateC7 Then 'always except if doing Diebold, for which the sig.bmp is already saved
                    'create bmp from text and save in temp file
                    sBmpFileName = VisualBasic6_Support.lib_3libbase_clsBaseFILE_DefInstance.sCOMgetTempFileName("Sig", "bmp", False)

                    iHandle = FreeFile6(0)
                    Call FileOpen6(iHandle, sBmpFileName, OpenMode.Binary)
                    Call FilePut6(iHandle, sUnformString)
                    Call FileClose6(iHandle)


                    'create memory image and do not save it
                    lTest1 = p_bLoadBitmapFileIntoMemory("SigBitmap", sBmpFileName, oGraphic)
                    ' The temp file is deleted before the load result is checked, so it never
                    ' outlives this call, even when loading fails.
                    VisualBasic6_Support.lib_3libbase_clsBaseFILE_DefInstance.bCOMfileDelete(sBmpFileName, False)
                    If Not lTest1 Then Exit Sub
                Else 'create the memory bmp from the string.
                    'Create the C7 and the file here.
                    oGraphic.oBMIH.lBiSize = 40
                    oGraphic.oBMIH.lBiWidth = lWidth ' Or 450
                    oGraphic.oBMIH.lBiHeight = lHeight
                    oGraphic.oBMIH.iBiPlanes = 1
                    oGraphic.oBMIH.lBiCompression = BI_RGB
                    oGraphic.oBMIH.lBiXPelsPerMeter = 0
                    oGraphic.oBMIH.lBiYPelsPerMeter = 0
                    oGraphic.oBMIH.lBiClrUsed = 0
                    oGraphic.oBMIH.lBiClrImportant = 0
                    If tmRecPtr.lIntType = VB6.Enums.eRecPTRtypes.rpOPOS And Not (tmRecPtr.sControlLanguage = "EpsonESCPOS" Or tmRecPtr.sControlLanguage = "EpsonESCPOS_H6000") Then
                        oGraphic.oBMIH.iBiBitCount = 1
                        'padded row length = 4 byte aligned:
                        oGraphic.lPaddedRowLen = ((((oGraphic.oBMIH.lBiWidth + 7) \ 8) + 3) And &HFFFFFFFC)
                        'TotLength = Padded row length * height
                        oGraphic.oBMIH.lBiSizeImage = oGraphic.lPaddedRowLen * oGraphic.oBMIH.lBiHeight
                    Else
                        oGraphic.oBMIH.iBiBitCount = 24
                        'padded row length = 4 byte aligned:
                        oGraphic.lPaddedRowLen = ((((oGraphic.oBMIH.lBiWidth * 3) + 3) And &HFFFFFFFC))
                        'TotLength = Padded row length * height
                        oGraphic.oBMIH.lBiSizeImage = oGraphic.lPaddedRowLen * oGraphic.oBMIH.lBiHeight
                    End If
                    If oGraphic.oBMIH.iBiBitCount = 1 Then
                        ' Entry 1 of the palette is black and entry 2 is white. Entry 0 keeps its
                        ' default values.
                        ReDim oGraphic.oRGBquad(2) '0,1,2 colors
                        oGraphic.oRGBquad(1).xRgbBlue = 0
                        oGraphic.oRGBquad(1).xRgbRed = 0
                        oGraphic.oRGBquad(1).xRgbGreen = 0
                        oGraphic.oRGBquad(2).xRgbBlue = 255
                        oGraphic.oRGBquad(2).xRgbRed = 255
                        oGraphic.oRGBquad(2).xRgbGreen = 255
                    End If

                    ReDim oGraphic.xPixels(oGraphic.oBMIH.lBiSizeImage)

                    ' Every byte from 1 to lBiSizeImage starts at 255, so the canvas is all ones
                    ' before the signature is painted over it.
                    For lCtr = 1 To oGraphic.oBMIH.lBiSizeImage
                        oGraphic.xPixels(lCtr) = 255
                    Next
                    ' The count passed is one quarter of the string length, so 400 characters give
                    ' 100. The painting is limited horizontally by 30 and lBiWidth - 30, and
                    ' vertically by the full height.
                    p_BitmapPaintOposSignature(oGraphic, sUnformString, Len6(sUnformString) \ 4, 30, 0, oGraphic.oBMIH.lBiWidth - 30, oGraphic.oBMIH.lBiHeight)
                End If

                '3. Download, save and print graphics
                '-------------------------------------------------------

                If tmRecPtr.sControlLanguage = "EpsonESCPOS" Or
                    tmRecPtr.sControlLanguage = "EpsonESCPOS_H6000" Then

                    ' The flag is cleared first so that only a failure during this download
                    ' suppresses the print command queued below.
                    tmRecPtr.bUsbWriteFailed = False
                    p_ESCPOSgraphicDownloadFromMemory("Signature", oGraphic, False)

                    If Not tmRecPtr.bUsbWriteFailed Then
                        sEsc = p_sRecPtrGraphicPrint("Signature")
                        If tmRecPtr.lIntType = VB6.Enums.eRecPTRtypes.rpOPOS Then
                            ' On an OPOS printer the raw ESC/POS bytes are wrapped in the
                            ' pass-through sequence ESC|nE, where n is the byte count, so the
                            ' driver forwards them unchanged.
                            sEsc = Chr(ESC) & "|" & Len6(sEsc) & "E" & sEsc
                        End If
                        Call p_RecPtrQueue(sEsc)
                    End If

                ElseIf tmRecPtr.sControlLanguage = "StarSCP700" Then
                    Call p_RecPtrQueue(p_sStarSCP700graphicsPrint(oGraphic))
                ElseIf tmRecPtr.lIntType = VB6.Enums.eRecPTRtypes.rpOPOS Then
                    Call p_SignaturePrintOpos(oGraphic)

                End If

                ReDim byUserInput(1)

            Else
                ' else do text no C7
                If tmRecPtr.bSpool Then
                    ' bSpoolTouching stays True while the spool buffer is appended. The 250 ms
                    ' timer triggers a later flush, and the buffer is flushed at once when it
                    ' passes 500 characters.
                    tmRecPtr.bSpoolTouching = True
                    tmRecPtr.sSpooledData = tmRecPtr.sSpooledData & "     " & sUnformString & vbCrLf
                    tmrDoEvents.Interval = 250
                    tmrDoEvents.Enabled = True
                    If Len6(tmRecPtr.sSpooledData) > 500 Then Call p_FlushPtrSpool()
                    tmRecPtr.bSpoolTouching = False
                Else
                    p_RecPtrQueue("     " & sUnformString & vbCrLf)
                End If



            End If

        Catch ex As Exception

            frmError.Warning("retCatapult20.p_PrintSignature", Err.Number, "Oops!")

        End Try

    End Sub

    Private Sub p_SignaturePrintOpos(ByRef oBitmap As P_MY_BITMAP_T)


        Dim iRetCode As Integer
        Dim sBmpFileName As String = ""

        Try

            ' A printer that cannot print receipt bitmaps skips the signature silently.
            If OPOSPrinter.CapRecBitmap = False Then
                Exit Sub
            End If

            ' PrintBitmap takes a file name, so the memory bitmap is written to a temp file that
            ' is deleted once printing returns.
            sBmpFileName = VisualBasic6_Support.lib_3libbase_clsBaseFILE_DefInstance.sCOMgetTempFileName("Sig", "tmp", False)
            Call p_bWriteMemoryBitmapToFile(sBmpFileName, oBitmap)
            ' The bitmap is printed at its own width, centered on the receipt station.
            iRetCode = OPOSPrinter.PrintBitmap(ocxw_oposposprinter.PrinterStation.Receipt, sBmpFileName, ocxw_oposposprinter.BitmapPrintWidth.AsIs, ocxw_oposposprinter.BitmapAlignment.Center)
            If iRetCode <> OposErrorCodes.Success Then
                Call p_OposPrinterError(OPOSPrinter.ResultCode, OPOSPrinter.ResultCodeExtended)
            End If

            VisualBasic6_Support.lib_3libbase_clsBaseFILE_DefInstance.bCOMfileDelete(sBmpFileName, False)

        Catch ex As Exception

            frmError.Warning("retCatapult20.p_SignaturePrintOpos", Err.Number, "Oops!")

        End Try

    End Sub

    Public Sub ReceiveScaleVirtual(ByVal sWeight As String)

        ' Early coding experimentation mocking up an event driven scale read
        '-------------------------------------------------------

        If tmScale.lIntType <> VB6.Enums.ScaleDevice.sdEMULATOR_HID Then Exit Sub ' NOTE use config.ini to make any change

        RaiseEvent ScaleReceived(sWeight)

    End Sub

    ' Early coding experimentation mocking up an event driven scale read
    ' This routine can help clean the: glitch in the matrix, some scales send 0000 pounds immediately after a scale off.
    '-------------------------------------------------------


    ' Updated signatures for POS.Init asking for more scale values

    Public Sub ReceiveScaleVirtual2(ByVal sWeight As String, ByRef sUOM As String, ByRef sGrossNet As String, ByRef bInMotion As Boolean)


        If tmScale.lIntType <> VB6.Enums.ScaleDevice.sdEMULATOR_HID Then Exit Sub ' NOTE use config.ini to make any change

        ' Resetting the tick count restarts the scale timeout on every injected reading.
        tmScale.lTimeOutTickCount = 0
        RaiseEvent ScaleReceived2(sWeight, sUOM, sGrossNet, bInMotion)

    End Sub

    Public Sub Reconfigure()
        '********************************************************************************************
        'Description:  Clear and Reset the device configuration.
        'Parameters:
        'Returns:
        '********************************************************************************************
        Try
            'Disable everything
            Enabled = False
            'Re-get the configuration
            p_GetConfig()
            'Re-enable everything
            Enabled = True
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Both parameters are ByRef, so an out-of-range value is also replaced in the caller's
    ''' variable, with 174 or 2 respectively.
    ''' </summary>
    Private Sub RingBell(Optional ByRef lTone As Integer = 174, Optional ByRef lDuration As Integer = 2)
        'control to pac (bell will sound for a certain AMOUNT of time

        On Error Resume Next

        If Not bmEnabled Then Exit Sub

        If lTone < 1 Or lTone > 255 Then
            RaiseEvent DoError(smCTL_NAME, eretErrCode.lgErrInvalidParm, "RingBell: lTone ( " & lTone & " ) invalid parameter.")
            lTone = 174
        End If
        If lDuration < 1 Or lDuration > 255 Then
            RaiseEvent DoError(smCTL_NAME, eretErrCode.lgErrInvalidParm, "RingBell: lDuration ( " & lDuration & " ) invalid parameter.")
            lDuration = 2
        End If

        ' Only a PAC sound device rings here. Every other type does nothing in this routine.
        Select Case tmSound.lIntType  ' 3= PAC, 0 done in app.(dll) other = no sound
            Case VB6.Enums.SoundType.soPAC
                ' The PAC is given 7000 - 23 * lTone and lDuration * 50. The defaults, 174 and 2,
                ' give 2998 and 100. The tone range 1..255 maps to 6977 down to 1135.
                VisualBasic6_Support.lib_3enum10_clsNativeMethods3hpac32_DefInstance.PACBell(7000 - 23 * lTone, lDuration * 50)
        End Select

        'if a barcode is armed, zap the bell by toggling dtrenable.
        If bmBarcodeArmed Then
            'Verix keeps losing background signal when a bill is scanned in background.  toggle the DTR to try again.
            If tmPAC.lDataPort Then
                p_LogMsg("3ret20.RingBell", "Bell was rung, turning DTREnable off and back on.")
                ' DTREnable is turned off and then back on. Leaving it False would keep DTR
                ' dropped on that port.
                Comm(tmPAC.lDataPort).DTREnable = False
                Comm(tmPAC.lDataPort).DTREnable = True
            End If
        End If

    End Sub

    Public Sub ScaleZero()

        'resend the zero posn command to the scale PAC, RS232, emulator through request from Utility Option.
        On Error GoTo Err_


        If Not bmEnabled Then Exit Sub
        ' Zeroing is sent only to a scale connected through the PAC. For any other scale the call
        ' does nothing.
        If bmPacScale = False Then Exit Sub
        p_ScaleQueue(tmScale.sZeroCmd) ' only works for LCD scales. 

        Exit Sub
Err_:
        frmError.Warning("retCatapult20.ScaleZero", Err.Number, "Oops!")
        ' After the warning, execution resumes at the next statement and reaches Exit Sub.
        Resume Next

    End Sub

    '****************************************************************************************
    'Method:        sCPNformatBarcode(expdate, sernum, cid)
    'Parameters:    qExpDate
    '               sSerNum
    '               sCpnID
    'Returns:       s  formated barcode
    'Description:
    '****************************************************************************************
    Public Function sCPNformatBarcode(ByVal qExpDate As Integer, ByVal sSerNum As String, ByVal sCpnID As String) As String

        Try
            sCPNformatBarcode = ""
            Dim sBarCodeFormatted As String = ""

            ' The handler writes the barcode into sBarCodeFormatted. With no handler, or on error,
            ' the result is an empty string.
            RaiseEvent CpnFormatBarcode(sBarCodeFormatted, qExpDate, sSerNum, sCpnID)
            sCPNformatBarcode = sBarCodeFormatted
            Exit Function

        Catch ex As Exception
            frmError.Warning("retCatapult20.sCPNformatBarcode", Err.Number, "Oops!")
        End Try

    End Function

    Public Sub SetCddYouSaved(ByVal bCddYouSave As Boolean)

        Try

            'TRUE to display the "You Saved XX.XX" cust disp ad
            bmCddYouSaved = bCddYouSave

        Catch ex As Exception
            frmError.Warning("retCatapult20.SetCddYouSaved", Err.Number, "Oops!")

        End Try

    End Sub

    Public Sub SetCddProf(ByVal lIdx As Integer, ByVal sProf As String)

        Try

            If lIdx < 0 Then Exit Sub
            ' An index above the array bound is ignored, not grown into.
            If lIdx > UBound6(smCddProfs) Then Exit Sub
            smCddProfs(lIdx) = sProf


        Catch ex As Exception
            frmError.Warning("retCatapult20.SetCddProf", Err.Number, "Oops!")

        End Try


    End Sub

    Public Sub SetCddTimers(ByVal sTimers As String)

        Try

            smCddTimers = sTimers


        Catch ex As Exception
            frmError.Warning("retCatapult20.SetCddTimers", Err.Number, "Oops!")

        End Try

    End Sub
    Public Sub SetCustDispMsg(ByVal sCustDispMsg As String)
        ' Line displays of the customer display type mix programmable messages and an amount function.
        ' They are able to scroll arbitrary messages on line one, and insert a 12 character amount on line 2

        Try

            smCustDispMsg = sCustDispMsg


        Catch ex As Exception
            frmError.Warning("retCatapult20.SetCustDispMsg", Err.Number, "Oops!")

        End Try

    End Sub
    Public Sub SetMinimumBalanceForCashBack(ByVal sMinimumBalanceForCashBack As String)

        Try

            smMinimumBalanceForCashBack = sMinimumBalanceForCashBack

            ' Stored in cents as a string, so "12.50" becomes "1250". The raw value assigned just
            ' above is always overwritten.
            smMinimumBalanceForCashBack = VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.sCOMcstrFromLng(VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.cCOMccur(smMinimumBalanceForCashBack) * 100)

        Catch ex As Exception
            frmError.Warning("retCatapult20.SetMinimumBalanceForCashBack", Err.Number, "Oops!")

        End Try

    End Sub
    Public Sub SetMonitorLocateMode(ByRef bLocateMode As Boolean)

        '''             1 True before printing (cust disp BINGOs are the locate promps)
        '''             0 False when printing done.  NON scrolling promps stay on customer display

        Try

        Catch ex As Exception
            frmError.Warning("retCatapult20.SetMonitorLocateMode", Err.Number, "Oops!")

        End Try

    End Sub
    Public Sub SetPosSignonSatus(ByVal bPosIsSignedOn As Boolean)

        Try
            ' The sign-on status is stored and shown only for a full-screen customer display.
            ' Otherwise the value is dropped.
            If tmCustDisp.bFullScreen Then

                bmPosIsSignedOn = bPosIsSignedOn
                If bmEnabled Then
                    frmCDD.SetPosSignedOnStatus(bmPosIsSignedOn)
                    frmCDD.MeShow(False)
                End If

            End If
        Catch ex As Exception
            frmError.Warning("retCatapult20.SetPosSignonSatus", Err.Number, "Oops!")

        End Try

    End Sub

    Public Sub WriteCustomerDisplay(ByRef sData As String)

        Dim sOut As String = ""

        Try

            ' Both flags gate every device type, not only the PAC display.
            If Not bmEnabled Or Not bmPacCustDisp Then Exit Sub

            p_LogMsg("WriteCustomerDisplay", "sData = """ & sData & """")

            ' Only the PAC, TMU220 and RS232 cases send the sBot/sEot-framed text. The
            ' full-screen, label and OPOS cases use sData unframed.
            sOut = tmCustDisp.sBot & sData & tmCustDisp.sEot

            Select Case tmCustDisp.lIntType  ' 3= PAC, 1, 2  & 4 = serial, 0 done in app.(dll) other = none

                Case VB6.Enums.eCustDispDevice.cdPAC
                    p_QueueAdd(VB6.Enums.eCommDevices.cdDev_PAC, tmPAC.lDataPort, 5, 6, sOut)

                Case VB6.Enums.eCustDispDevice.cdTMU220
                    'sOut now = the original sData sent into this function.
                    W40PrintRaw(sOut)

                Case VB6.Enums.eCustDispDevice.cdCddFS
                    If tmCustDisp.bFullScreen Then
                        frmCDD.WriteCustDisp(sData, "", False)
                    Else
                        'UPGRADE_WARNING: Couldn't resolve default property of object frmCustDisp.lblLine().Caption.
                        CType(frmCustDisp.lblLine(Item:=1), CodeArchitects.VB6Library.VB6Label).Caption = Strings.Left(sData, 20) & "     "
                        'UPGRADE_WARNING: Couldn't resolve default property of object frmCustDisp.lblLine().Caption.
                        CType(frmCustDisp.lblLine(Item:=2), CodeArchitects.VB6Library.VB6Label).Caption = Mid(sData, 21, 20) & "      "
                    End If

                Case VB6.Enums.eCustDispDevice.cdRS232D
                    p_QueueAdd(VB6.Enums.eCommDevices.cdDev_RS232, tmCustDisp.lPort, 5, 0, sOut)

                Case VB6.Enums.eCustDispDevice.cdOPOS

                    ' Clearing first keeps shorter text from leaving old characters on the
                    ' display.
                    OPOSCustDisp.ClearText()
                    OPOSCustDisp.DisplayText(sData, ocxw_oposlinedisplay.DisplayText.Normal)
                    Select Case OPOSCustDisp.ResultCode
                        Case ocxw_oposlinedisplay.OposConsts.Success
                            Exit Sub
                        Case Else ' Write errors for failed attempts
                            ' A failed OPOS write is reported once and not retried.
                            frmError.Warning("retCatapult20.WriteCustomerDisplay", -1, CStr(OPOSCustDisp.ResultCode) & ": " & CStr(OPOSCustDisp.ResultCodeExtended) & ": error writing to " & tmCustDisp.sOPOSdescription)
                            Exit Sub
                    End Select

                Case VB6.Enums.eCustDispDevice.cdIS20

                    ' An IS20 display receives nothing from this routine.
                    Exit Sub

                Case Else


            End Select


        Catch ex As Exception
        End Try

    End Sub 'WriteCustomerDisplay(sData)

    Public Sub WriteCustomerDisplay2(ByRef sData As String, ByVal sSubTotal As String)
        ' The control should draw a SubTotal at bottom of Post Bingo Line 2 
        ' Suppress the CDD Touch event is QUERY reporting a duplicate of the SUB TOTAL amount.

        Dim sOut As String = ""

        Try
            ' Always writes with the duplicate check enabled.
            WriteCustomerDisplay3(sData, sSubTotal, False)

        Catch ex As Exception
        End Try

    End Sub

    Public Sub WriteCustomerDisplay3(ByRef sData As String, ByVal sSubTotal As String, ByVal bSkipDupCheck As Boolean)
        ' The control should draw a SubTotal at bottom of Post Bingo Line 2 
        ' Suppress the CDD Touch event is QUERY reporting a duplicate of the SUB TOTAL amount.

        Dim sOut As String = ""

        Try
            If Not bmEnabled Then Exit Sub
            If Not bmPacCustDisp Then Exit Sub

            p_LogMsg("WriteCustomerDisplay3", "sData = """ & sData & """")

            sOut = tmCustDisp.sBot & sData & tmCustDisp.sEot

            Select Case tmCustDisp.lIntType  ' 3= PAC, 1, 2  & 4 = serial, 0 done in app.(dll)

                Case VB6.Enums.eCustDispDevice.cdPAC
                    p_QueueAdd(VB6.Enums.eCommDevices.cdDev_PAC, tmPAC.lDataPort, 5, 6, sOut)

                Case VB6.Enums.eCustDispDevice.cdTMU220

                    'sOut now = the original sData sent into this function.
                    W40PrintRaw(sOut)

                Case VB6.Enums.eCustDispDevice.cdCddFS
                    If tmCustDisp.bFullScreen Then
                        ' Only the full-screen display uses sSubTotal and bSkipDupCheck. All other
                        ' devices ignore both.
                        frmCDD.WriteCustDisp(sData, sSubTotal, bSkipDupCheck)
                    Else
                        'UPGRADE_WARNING: Couldn't resolve default property of object frmCustDisp.lblLine().Caption.
                        CType(frmCustDisp.lblLine(Item:=1), CodeArchitects.VB6Library.VB6Label).Caption = Strings.Left(sData, 20) & "     "
                        'UPGRADE_WARNING: Couldn't resolve default property of object frmCustDisp.lblLine().Caption.
                        CType(frmCustDisp.lblLine(Item:=2), CodeArchitects.VB6Library.VB6Label).Caption = Mid(sData, 21, 20) & "      "
                    End If

                Case VB6.Enums.eCustDispDevice.cdRS232D
                    p_QueueAdd(VB6.Enums.eCommDevices.cdDev_RS232, tmCustDisp.lPort, 5, 0, sOut)


                Case VB6.Enums.eCustDispDevice.cdOPOS
                    ' Use this API to overwrite a display with data
                    ' Default devise is one line
                    OPOSCustDisp.ClearText()
                    OPOSCustDisp.DisplayText(sData, ocxw_oposlinedisplay.DisplayText.Normal)
                    Select Case OPOSCustDisp.ResultCode
                        Case ocxw_oposlinedisplay.OposConsts.Success
                            Exit Sub
                        Case Else ' Write errors for failed attempts
                            frmError.Warning("retCatapult20.WriteCustomerDisplay3", -1, CStr(OPOSCustDisp.ResultCode) & ": " & CStr(OPOSCustDisp.ResultCodeExtended) & ": error writing to " & tmCustDisp.sOPOSdescription)
                            Exit Sub
                    End Select

                Case VB6.Enums.eCustDispDevice.cdIS20

                    Exit Sub

                Case Else


            End Select


        Catch ex As Exception
        End Try

    End Sub 'WriteCustomerDisplay3(sData, sSubTotal, bSkipDupCheck)

End Class
