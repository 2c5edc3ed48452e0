Imports CodeArchitects.VB6Library

Partial Public Class retCatapult20
    Inherits VB6UserControl

    Private bmRecPtrColorRange As Boolean

    ''' <summary>
    ''' Asks frmCDD to clear its receipt, but only when the control and the customer display are
    ''' both enabled, the display's lIntType is 10 and it is set to full screen. In every other case
    ''' it does nothing.
    ''' </summary>
    Public Sub CddClearReceipt()
        Try
            If Not bmEnabled Or Not bmPacCustDisp Then
                Exit Sub
            End If
            Select Case tmCustDisp.lIntType
                Case 10
                    If tmCustDisp.bFullScreen Then frmCDD.ClearReceipt()
            End Select
        Catch ex As Exception
            frmError.Warning("retCatapult20.CddClearReceipt", Err.Number, "Oops!")
        End Try
    End Sub

    '****************************************************************
    '                       Support Functions
    '****************************************************************

    Public Sub CvtArchiveSigToQs1Rle( _
                ByVal sSignature As String, _
                ByRef sRleBitmap As String)

        ' Builds sRleBitmap as a complete bitmap file held in a String, one character per byte. It
        ' first fills oBitmap, either by painting OPOS signature data onto a blank 1-bit canvas or
        ' by parsing an embedded "BM" bitmap file. It then run-length encodes each row into
        ' oRowsPixels and serializes the file header, the info header, a 256-entry palette and the
        ' encoded bytes in that order.
        Dim iInc As Integer

        Dim nLeftByte As Integer
        Dim nRightByte As Integer
        Dim lTotByteInStr As Integer

        Dim lIdx As Integer

        Dim oBitmap As P_MY_BITMAP_T

        Dim oRgbIn(0 To 255) As P_RGBQUAD_T

        Dim oBMIH As P_BITMAPINFOHEADER_T
        Dim oBMFH As P_BITMAPFILEHEADER_T

        Dim iCurrent As Byte
        Dim iCurrentCol As Integer
        Dim iOrderCode As Integer

        Dim iRow As Integer
        Dim iRowCount As Byte
        Dim iNumBytesToAdd As Byte
        Dim oRowsPixels() As Byte
        Dim iArrayCnt As Integer

        Try
            ' Cleared up front, so an unsupported bit depth or a trapped exception before
            ' serialization leaves the caller with an empty string.
            sRleBitmap = ""

            ' Padding with two spaces lets a signature shorter than two characters be compared
            ' without error. Anything not starting with "BM" is treated as OPOS signature data.
            If (Strings.Left(sSignature & Space(2), 2) <> "BM") Then
                With oBitmap
                    '---------------------------------------------
                    '   Build 1 bit bitmap header info.
                    '   Convert OPOS signature to bitmap style.
                    '   Assign our color set.
                    '---------------------------------------------
                    .oBMIH.lBiSize = 40
                    ' The canvas for OPOS data has a fixed size of 360 by 120 pixels at 1 bit per
                    ' pixel.
                    .oBMIH.lBiWidth = 360
                    .oBMIH.lBiHeight = 120
                    .oBMIH.iBiPlanes = 1
                    .oBMIH.lBiCompression = 0
                    .oBMIH.lBiXPelsPerMeter = 0
                    .oBMIH.lBiYPelsPerMeter = 0
                    .oBMIH.lBiClrUsed = 0
                    .oBMIH.lBiClrImportant = 0
                    .oBMIH.iBiBitCount = 1
                    ' Rows are padded to a multiple of 4 bytes. For width 360: (367 \ 8) = 45,
                    ' plus 3 = 48, and masking off the low two bits leaves 48, so lBiSizeImage
                    ' becomes 48 * 120 = 5760.
                    .lPaddedRowLen = ((.oBMIH.lBiWidth + 7) \ 8 + 3) And &HFFFFFFFC
                    .oBMIH.lBiSizeImage = .lPaddedRowLen * .oBMIH.lBiHeight
                    ' Palette entry 0 is black and entry 1 is white.
                    ReDim .oRGBquad(0 To 1)
                    .oRGBquad(0).xRgbBlue = 0
                    .oRGBquad(0).xRgbRed = 0
                    .oRGBquad(0).xRgbGreen = 0
                    .oRGBquad(1).xRgbBlue = 255
                    .oRGBquad(1).xRgbRed = 255
                    .oRGBquad(1).xRgbGreen = 255

                    ' Every pixel byte starts as 255, which sets all bits to palette index 1, so
                    ' the canvas begins white before the signature is painted.
                    ReDim .xPixels(0 To .oBMIH.lBiSizeImage)
                    For lIdx = 1 To .oBMIH.lBiSizeImage
                        .xPixels(lIdx) = 255
                    Next lIdx

                    ' Passes a quarter of the signature's length together with the bounds 30, 0,
                    ' width - 30 (330) and height (120) to the painting routine, which draws into
                    ' oBitmap.
                    Call p_BitmapPaintOposSignature( _
                                oBitmap, _
                                sSignature, _
                                Len6(sSignature) \ 4, _
                                30, _
                                0, _
                                .oBMIH.lBiWidth - 30, _
                                .oBMIH.lBiHeight)

                End With
            Else

                With oBitmap

                    '------------------------------------------------------------
                    '   Bitmap header info.
                    '------------------------------------------------------------
                    .oBMIH.lBiSize = p_lGetLongEmbeddedInStr(sSignature, 15)
                    ' The header fields are read at fixed 1-based offsets that follow the standard
                    ' bitmap layout: a 14-byte file header, then the 40-byte info header starting
                    ' at character 15.
                    .oBMIH.lBiWidth = p_lGetLongEmbeddedInStr(sSignature, 19)
                    .oBMIH.lBiHeight = p_lGetLongEmbeddedInStr(sSignature, 23)
                    .oBMIH.iBiPlanes = p_iGetIntEmbeddedInStr(sSignature, 27)
                    .oBMIH.iBiBitCount = p_iGetIntEmbeddedInStr(sSignature, 29)
                    .oBMIH.lBiCompression = p_lGetLongEmbeddedInStr(sSignature, 31)
                    .oBMIH.lBiSizeImage = p_lGetLongEmbeddedInStr(sSignature, 35)
                    .oBMIH.lBiXPelsPerMeter = p_lGetLongEmbeddedInStr(sSignature, 39)
                    .oBMIH.lBiYPelsPerMeter = p_lGetLongEmbeddedInStr(sSignature, 43)
                    .oBMIH.lBiClrUsed = p_lGetLongEmbeddedInStr(sSignature, 47)
                    .oBMIH.lBiClrImportant = p_lGetLongEmbeddedInStr(sSignature, 51)

                    '------------------------------------------------------------
                    '   Get number of colors.
                    '   Compute number of bytes in the pixel array.
                    '------------------------------------------------------------
                    Select Case .oBMIH.iBiBitCount
                        ' The bit count sets how many palette entries to read and the padded row
                        ' length. For width 360: 4-bit gives (361 \ 2 + 3) And &HFFFFFFFC = 180,
                        ' 8-bit gives 363 masked to 360, and 24-bit gives 1083 masked to 1080. The
                        ' palette size comes from the bit count alone; lBiClrUsed is not
                        ' consulted.
                        Case 1      'This is monochrome
                            ReDim .oRGBquad(0 To 1)
                            iOrderCode = 2
                            .lPaddedRowLen = ((.oBMIH.lBiWidth + 7) \ 8 + 3) And &HFFFFFFFC

                        Case 4  'This is 16 colors
                            ReDim .oRGBquad(0 To 15)
                            iOrderCode = 16
                            .lPaddedRowLen = ((.oBMIH.lBiWidth + 1) \ 2 + 3) And &HFFFFFFFC

                        Case 8  'This is 256 colors
                            ReDim .oRGBquad(0 To 255)
                            iOrderCode = 256
                            .lPaddedRowLen = (.oBMIH.lBiWidth + 3) And &HFFFFFFFC

                        Case 24 'This is True Color, and has no RGB pixels.
                            iOrderCode = 0
                            .lPaddedRowLen = (.oBMIH.lBiWidth * 3 + 3) And &HFFFFFFFC

                        ' Any other bit depth ends the routine with sRleBitmap still empty.
                        Case Else
                            Exit Sub
                    End Select

                    '--------------------------------------------------
                    '   Get RGB values.
                    '   Bitmaps use BGR.
                    '--------------------------------------------------
                    For iInc = 0 To iOrderCode - 1
                        ' Each palette entry is 4 bytes in blue, green, red, reserved order,
                        ' starting at character 55 (14 + 40 + 1). For 24-bit images iOrderCode is
                        ' 0, so this loop is skipped.
                        .oRGBquad(iInc).xRgbBlue = Asc(Mid(sSignature, 55 + (iInc * 4), 1))
                        .oRGBquad(iInc).xRgbGreen = Asc(Mid(sSignature, 56 + (iInc * 4), 1))
                        .oRGBquad(iInc).xRgbRed = Asc(Mid(sSignature, 57 + (iInc * 4), 1))
                        .oRGBquad(iInc).xRgbReserved = Asc(Mid(sSignature, 58 + (iInc * 4), 1))
                    Next iInc

                    '------------------------------------------------------------------
                    '   Get pointer into embedded bitmap file structure.
                    '------------------------------------------------------------------
                    nLeftByte = p_lGetLongEmbeddedInStr(sSignature, 11)
                    ' The offset to the pixel data is taken from file-header character 11 and the
                    ' file size from character 3. The pixel data is copied from between these two
                    ' positions.
                    nRightByte = p_lGetLongEmbeddedInStr(sSignature, 3)
                    ' Example: an offset of 62 and a size of 5822 give 5759 pixels, copied from
                    ' characters 63 through 5821.
                    lTotByteInStr = nRightByte - nLeftByte - 1
                    ReDim .xPixels(0 To lTotByteInStr)
                    For iInc = 1 To lTotByteInStr
                        .xPixels(iInc) = Asc(Mid(sSignature, nLeftByte + iInc, 1))
                    Next
                End With
            End If

            '----------------------------------------------------------------
            '----------------------------------------------------------------
            '   Compute bitmap file structures.
            '----------------------------------------------------------------
            'These are the colors to be established.
            '----------------------------------------------------------------
            oRgbIn(0).xRgbBlue = 255
            ' The output palette has entry 0 as white, entry 1 as black and entries 2 to 255 as
            ' zero. The encoded runs below use only indexes 0 and 255.
            oRgbIn(0).xRgbGreen = 255
            oRgbIn(0).xRgbRed = 255
            oRgbIn(0).xRgbReserved = 255
            oRgbIn(1).xRgbBlue = 0
            oRgbIn(1).xRgbGreen = 0
            oRgbIn(1).xRgbRed = 0
            oRgbIn(1).xRgbReserved = 0
            For iArrayCnt = 2 To UBound6(oRgbIn)
                oRgbIn(iArrayCnt).xRgbBlue = 0
                oRgbIn(iArrayCnt).xRgbGreen = 0
                oRgbIn(iArrayCnt).xRgbRed = 0
                oRgbIn(iArrayCnt).xRgbReserved = 0
            Next

            '------------------------------------------------------------------------
            '   Begin building pixel arrays.
            '   NOTE: QS compression will NEVER be more than 1/2 of original size,
            '   thus we will use 30,000 bytes for holding pixels.
            '------------------------------------------------------------------------
            ReDim oRowsPixels(0 To 29999)
            ' Encoded output collects in a 30,000-byte work array. iArrayCnt is the next free
            ' position, and the array is trimmed to that length once all rows are encoded.
            iArrayCnt = 0

            Dim lWid As Integer
            Dim lHgt As Integer

            lWid = oBitmap.oBMIH.lBiWidth
            lHgt = oBitmap.oBMIH.lBiHeight

            ' Rows are walked top index to bottom. Each row is scanned over columns 1 to 512, the
            ' fixed output width, regardless of the source width.
            For iRow = 1 To lHgt

                '----------------------------------------------------------------
                '   Set counters.
                '----------------------------------------------------------------
                iRowCount = 0
                iCurrentCol = 1

                '----------------------------------------------------------------
                '   The iCurrentCol variable represents the starting point on
                '   each row.  On completion of the first pass, everything in
                '   the image has been processed either as single pixels of a
                '   given color, or groups of identically colored pixels.
                '----------------------------------------------------------------
                Do

                    ' A count of 0 means no run is open, either at the start of a row or just
                    ' after a 255-pixel run was flushed. In that case the pixel is read to start a
                    ' new run of length 1.
                    If (iRowCount = 0) Then
                        '----------------------------------------------------------------
                        '   First time through only.
                        '----------------------------------------------------------------
                        iCurrent = p_lGetInBitMapBit(oBitmap, iRow, iCurrentCol, 1)
                        '----------------------------------------------------------------
                        '   Current color.  Starting from a known color.  This woult be
                        '   at the beginning of the current row that we are sampling, or
                        '   just past the previously established color.
                        '----------------------------------------------------------------
                        iRowCount = 1
                    Else
                        ' Each pair emitted here is in the encoded-mode form of the BMP 8-bit RLE
                        ' scheme: a repeat count followed by a palette index.
                        If (iCurrent = p_lGetInBitMapBit(oBitmap, iRow, iCurrentCol, 1)) Then
                            '--------------------------------------------------------------
                            '   Next pixel is the same color as previous pixel(s).
                            '--------------------------------------------------------------
                            iRowCount = iRowCount + 1
                        Else
                            '--------------------------------------------------------------
                            '   Next pixel is a new color.  Write out the pixel count and
                            '   color index for the previous color in the row.
                            '--------------------------------------------------------------
                            oRowsPixels(iArrayCnt) = iRowCount
                            ' Source color 1 is written as index 255 and any other value as index
                            ' 0.
                            If iCurrent = 1 Then
                                oRowsPixels(iArrayCnt + 1) = 255
                            Else
                                oRowsPixels(iArrayCnt + 1) = 0
                            End If
                            iArrayCnt = iArrayCnt + 2
                            iRowCount = 1

                            '----------------------------------------------------------------
                            '   Determine current color for next iteration.
                            '----------------------------------------------------------------
                            If iCurrent = 0 Then
                                ' After a change the current color is flipped between 0 and 1
                                ' rather than re-read. The pixel that ended the run becomes the
                                ' first pixel of the new run.
                                iCurrent = 1
                            Else
                                iCurrent = 0
                            End If
                        End If
                    End If

                    ' The count is a single byte, so a run is flushed at 255. Example: 512
                    ' identical pixels are written as (255,c), (255,c) and then, after the scan,
                    ' (2,c).
                    If iRowCount >= 255 Then
                        oRowsPixels(iArrayCnt) = iRowCount
                        If iCurrent = 1 Then
                            oRowsPixels(iArrayCnt + 1) = 255
                        Else
                            oRowsPixels(iArrayCnt + 1) = 0
                        End If
                        iArrayCnt = iArrayCnt + 2
                        iRowCount = 0
                    End If

                    ' The scan stops only after column 512 has been processed.
                    iCurrentCol = iCurrentCol + 1
                Loop Until iCurrentCol > 512
                ' Writes out the run still open when the scan ends.
                If (iRowCount > 0) Then
                    '----------------------------------------------------------------
                    '   Short row.  Take care of the last block in a partial row.
                    '----------------------------------------------------------------
                    oRowsPixels(iArrayCnt) = iRowCount
                    If iCurrent = 1 Then
                        oRowsPixels(iArrayCnt + 1) = 255
                    Else
                        oRowsPixels(iArrayCnt + 1) = 0
                    End If
                    iArrayCnt = iArrayCnt + 2
                End If

                '----------------------------------------------------------------
                '   Fill rest of expanded row with zeros.
                '----------------------------------------------------------------
                Do While iCurrentCol <= 512
                    ' Pads columns not yet covered with index-0 runs of at most 255. From column
                    ' 260 on, the run is 513 - column, so the padding ends exactly at 512. For
                    ' example, column 300 gets a run of 213.
                    If iCurrentCol < 260 Then
                        iNumBytesToAdd = 255
                    Else
                        iNumBytesToAdd = 513 - iCurrentCol
                    End If
                    oRowsPixels(iArrayCnt) = iNumBytesToAdd
                    oRowsPixels(iArrayCnt + 1) = 0
                    iArrayCnt = iArrayCnt + 2
                    iCurrentCol = iCurrentCol + iNumBytesToAdd
                Loop

                '----------------------------------------------------------------
                '   End of one row.  Write eol.
                '----------------------------------------------------------------
                oRowsPixels(iArrayCnt) = 0
                ' The pair (0,0) is the RLE end-of-line marker.
                oRowsPixels(iArrayCnt + 1) = 0
                iArrayCnt = iArrayCnt + 2
            Next iRow

            '------------------------------------------------------------------------
            '   End of all bitmap rows.  Write eoi.
            '------------------------------------------------------------------------
            oRowsPixels(iArrayCnt) = 0
            ' The pair (0,1) is the RLE end-of-bitmap marker. Its two bytes are included in
            ' iArrayCnt and so in the trimmed size.
            oRowsPixels(iArrayCnt + 1) = 1
            iArrayCnt = iArrayCnt + 2

            '------------------------------------------------------------------------
            '   Get file size.
            '------------------------------------------------------------------------
            ReDim Preserve oRowsPixels(0 To 0 + (iArrayCnt - 1))

            '------------------------------------------------------------------------
            '------------------------------------------------------------------------
            '   Build bitmap file header.
            '------------------------------------------------------------------------
            With oBMFH
                ' Sets the file-type field written as the first two bytes of the output.
                .iBfType = 19778
                ' The total size is both headers, plus 1024 bytes for 256 palette entries of 4
                ' bytes each, plus the encoded data.
                .lBfSize = Len6(oBMFH) + Len6(oBMIH) + (4 * 256) + iArrayCnt
                .iBfReserved1 = 0
                .iBfReserved2 = 0
                .lBfOffBits = Len6(oBMFH) + Len6(oBMIH) + (4 * 256)     'FileHeader + InfoHeader + 256 32 bit color indexes
            End With

            '------------------------------------------------------------------------
            '   Build bitmap info header.
            '------------------------------------------------------------------------
            With oBMIH
                .lBiSize = 40
                ' The output is always 512 pixels wide with 8 bits per pixel, to match the
                ' 512-column scan. The height is copied from the source bitmap.
                .lBiWidth = 512
                .lBiHeight = oBitmap.oBMIH.lBiHeight
                .iBiPlanes = 1
                .iBiBitCount = 8
                ' Compression 1 marks the pixel data as 8-bit run-length encoded, and lBiSizeImage
                ' must then hold the encoded length rather than width times height.
                .lBiCompression = 1
                .lBiSizeImage = iArrayCnt
                .lBiXPelsPerMeter = 2560
                .lBiYPelsPerMeter = 2560
                .lBiClrUsed = 0
                .lBiClrImportant = 0
            End With

            ' Fields are serialized one by one in file order, rather than copying structures
            ' whole, so the string carries no structure padding.
            sRleBitmap = p_sSerializeInt(oBMFH.iBfType) & _
                         p_sSerializeLong(oBMFH.lBfSize) & _
                         p_sSerializeInt(oBMFH.iBfReserved1) & _
                         p_sSerializeInt(oBMFH.iBfReserved2) & _
                         p_sSerializeLong(oBMFH.lBfOffBits)

            sRleBitmap = sRleBitmap & _
                         p_sSerializeLong(oBMIH.lBiSize) & _
                         p_sSerializeLong(oBMIH.lBiWidth) & _
                         p_sSerializeLong(oBMIH.lBiHeight) & _
                         p_sSerializeInt(oBMIH.iBiPlanes) & _
                         p_sSerializeInt(oBMIH.iBiBitCount) & _
                         p_sSerializeLong(oBMIH.lBiCompression) & _
                         p_sSerializeLong(oBMIH.lBiSizeImage) & _
                         p_sSerializeLong(oBMIH.lBiXPelsPerMeter) & _
                         p_sSerializeLong(oBMIH.lBiYPelsPerMeter) & _
                         p_sSerializeLong(oBMIH.lBiClrUsed) & _
                         p_sSerializeLong(oBMIH.lBiClrImportant)

            ' All 256 palette entries are written in blue, green, red, reserved order. This
            ' matches the 4 * 256 bytes counted in lBfOffBits.
            For iArrayCnt = 0 To UBound6(oRgbIn)
                sRleBitmap = sRleBitmap & _
                Chr6(oRgbIn(iArrayCnt).xRgbBlue) & _
                Chr6(oRgbIn(iArrayCnt).xRgbGreen) & _
                Chr6(oRgbIn(iArrayCnt).xRgbRed) & _
                Chr6(oRgbIn(iArrayCnt).xRgbReserved)
            Next

            '-------------------------------------------------------------------------------------------------
            '   Add pixel array.
            '-------------------------------------------------------------------------------------------------
            For iArrayCnt = 0 To UBound6(oRowsPixels)
                ' Each encoded byte becomes one character, so the string length equals the byte
                ' count of the file.
                sRleBitmap = sRleBitmap & Chr6(oRowsPixels(iArrayCnt))
            Next

        Catch ex As Exception
            ' A trapped error leaves sRleBitmap partly built or empty.
            frmError.Warning("retCatapult20.CvtArchiveSigToQs1Rle", Err.Number, "Oops!")
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when Tag 57 data holds a PAN whose BIN passes p_bBinLookup and, if a positive
    ''' threshold is set, the whole-dollar amount meets that threshold. It returns False when EMV
    ''' data is missing, empty or malformed.
    ''' </summary>
    Private Function p_bEmvBinLookup() As Boolean
        ' This function used to determine if transaction should be routed through PinPad
        ' or run as Plain Pan.
        Dim bTmpBool As Boolean
        Dim sBinString As String = ""
        Dim iLoc As Integer
        Dim lFullDollar As Integer

        Try
            p_bEmvBinLookup = False

            ' Without an EMV data object there is nothing to inspect, so the result stays False.
            If omEmvStr Is Nothing Then
                Exit Function
            End If
            sBinString = omEmvStr.sGetEmvValue("T57")
            If Len6(sBinString) = 0 Then
                Exit Function
            End If

            ' The separator is looked for as "D", then "d", then "T". Any position below 10 counts
            ' as not found, because a PAN needs at least nine characters before it.
            iLoc = InStr(sBinString, "D")
            If iLoc < 10 Then iLoc = InStr(sBinString, "d")
            If iLoc < 10 Then iLoc = InStr(sBinString, "T") 'On average, the 'D' or 'd' will occur when 19 bytes (38 digits) of the string have been read...
            If iLoc < 10 Then Exit Function

            ' Only the digits before the separator are passed on. Example:
            ' "4111111111111111D2512..." becomes "4111111111111111".
            sBinString = Strings.Left(sBinString, iLoc - 1)        'remove 'd' and the expiration date and service code
            bTmpBool = p_bBinLookup(sBinString)             'And finally, does the BIN fall within the criteria?
            If bTmpBool = True Then
                ' A threshold of zero or less means a BIN match alone is enough to return True.
                If lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(smPinPadBinThreshold) > 0 Then
                    If Len6(smIbmEftAmountDue) > 0 Then
                        ' The amount due takes priority over the subtotal. Dividing by 100 and
                        ' storing the result in an Integer rounds it, with halves going to the
                        ' even neighbour: 2550 gives 26 and 2450 gives 24.
                        lFullDollar = lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(smIbmEftAmountDue) / 100
                    Else
                        lFullDollar = lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(smPinPadSubtotal) / 100
                    End If
                    ' Example: an amount of 2500 gives 25, which meets a threshold of 20 but not
                    ' 30.
                    If lFullDollar >= lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(smPinPadBinThreshold) Then bTmpBool = True Else bTmpBool = False
                Else
                    bTmpBool = True
                End If
            End If
            p_bEmvBinLookup = bTmpBool

        Catch ex As Exception
            frmError.Warning("retCatapult20.p_bEmvBinLookup", Err.Number, "Oops!")
        End Try
    End Function

    ''' <summary>
    ''' Reports whether a device code may be used. It is always False while bmEnabled is off.
    ''' </summary>
    Private Function p_bDeviceEnabled( _
                ByRef lDevice As Integer) As Boolean

        p_bDeviceEnabled = False
        If bmEnabled = False Then Exit Function
        ' Each listed code is checked against its own flag. A code not listed here returns True
        ' whenever bmEnabled is on.
        Select Case lDevice
            Case 5
                If bmPacCustDisp = False Then Exit Function
            Case 3
                If bmW40Enabled = False Then Exit Function
            Case 4
                If bmW80Enabled = False Then Exit Function
            Case 8
                If bmPacBarcode = False Then Exit Function
            Case 1
                If bmPacCashOne = False Then Exit Function
            Case 2
                If bmPacCashTwo = False Then Exit Function
            Case 7
                If bmPacMagstripe = False Then Exit Function
            Case 12
                If bmPacMicr = False Then Exit Function
        End Select
        p_bDeviceEnabled = True
    End Function

    ''' <summary>
    ''' Fetches the egOPT88_E4W_BLUEMESH_CREDITAZID option through the DoGetOptionSetting event and
    ''' converts it with bCOMcbool.
    ''' </summary>
    Private Function p_bGetExternalAidOption() As Boolean
        Dim a As String = ""

        Try
            p_bGetExternalAidOption = False
            ' The value is read back from the variable passed to Raise, so it stays empty unless a
            ' handler fills it in.
            DoGetOptionSettingEventDispatcher.Raise(Me, "DoGetOptionSetting", a, lib_3enum10.egOPT88_E4W.egOPT88_E4W_BLUEMESH_CREDITAZID)
            p_bGetExternalAidOption = lib_3libbase_clsBaseCOM_DefInstance.bCOMcbool(a)

        Catch ex As Exception
            frmError.Warning("retCatapult20.p_bGetExternalAidOption", Err.Number, "Oops!")
        End Try
    End Function

    ''' <summary>
    ''' Fetches any option as raw text through the DoGetOptionSetting event. The result is an empty
    ''' string when no handler supplies a value or an error is trapped.
    ''' </summary>
    Private Function p_sOptGet(ByVal lOption As Integer) As String
        Dim a As String = ""

        Try
            p_sOptGet = ""
            DoGetOptionSettingEventDispatcher.Raise(Me, "DoGetOptionSetting", a, lOption)
            p_sOptGet = a

        Catch ex As Exception
            frmError.Warning("retCatapult20.p_sOptGet", Err.Number, "Oops!")
        End Try
    End Function

    ''' <summary>
    ''' Opens or reopens the HID device described by oHid and stores the new handle back into it
    ''' through ByRef. It returns True only when CreateFile gives a valid handle.
    ''' </summary>
    Private Function p_bHidOpen(ByRef oHid As P_HID_T) As Boolean
        Dim sCmd As String = ""

        Try
            p_bHidOpen = False

            ' An already open handle is closed and marked invalid first. This way a failed reopen
            ' never leaves a stale handle in oHid.
            If oHid.lHandle <> INVALID_HANDLE_VALUE Then
                lib_3enum10_clsNativeMethodsKernel32_DefInstance.CloseHandle(oHid.lHandle)
                oHid.lHandle = INVALID_HANDLE_VALUE
            End If

            ' A device override is used only when it lies between 1 and lDeviceCnt. Otherwise the
            ' default sDeviceName is opened.
            If oHid.lDeviceOverride > 0 And oHid.lDeviceOverride <= oHid.lDeviceCnt Then
                sCmd = oHid.sDeviceList(oHid.lDeviceOverride)
            Else
                sCmd = oHid.sDeviceName
            End If

            ' Opens an existing device for read and write while sharing both, so other processes
            ' holding the device do not block the open.
            oHid.lHandle = lib_3enum10_clsNativeMethodsKernel32_DefInstance.CreateFile(sCmd, _
                GENERIC_READ Or GENERIC_WRITE, _
                FILE_SHARE_READ Or FILE_SHARE_WRITE, _
                lib_3libbase_clsBaseCOM_DefInstance.lCOMclng("0"), lib_3enum10.egFILE_CREATION_DISPOSITION.OPEN_EXISTING, 0, 0)

            p_bHidOpen = oHid.lHandle <> INVALID_HANDLE_VALUE
            If Not p_bHidOpen Then
                frmError.Warning("retCatapult20.p_bHidOpen", -1, "HID compliant device failed to open.")
            End If

        Catch ex As Exception
            frmError.Warning("retCatapult20.p_bHidOpen", Err.Number, "Oops!")
        End Try
    End Function

    Private Function p_bIbmEftIsGoodRead( _
                ByVal sTrack1 As String, _
                ByVal sTrack2 As String) As Boolean

        Dim iPtr1 As Integer
        Dim iPtr2 As Integer
        Dim sToken As String = ""

        Try
            p_bIbmEftIsGoodRead = False

            ' The "=" search starts just past "@D". If either marker is missing, the read is
            ' rejected.
            iPtr1 = InStr(sTrack1, "@D")
            iPtr2 = InStr(iPtr1 + 2, sTrack1, "=")
            If iPtr1 < 1 Or iPtr2 < 1 Then Exit Function

            ' Example: track 1 "...@D123456=..." yields the token "123456". If nothing lies
            ' between the markers, the token is empty and InStr returns 1, so the read counts as
            ' good.
            sToken = Mid(sTrack1, iPtr1 + 2, iPtr2 - iPtr1 - 2)
            iPtr1 = InStr(sTrack2, sToken)
            p_bIbmEftIsGoodRead = iPtr1 > 0

        Catch ex As Exception
            frmError.Warning("retCatapult20.p_bIbmEftIsGoodRead", Err.Number, "Oops!")
        End Try
    End Function

    ''' <summary>
    ''' Decides whether a new IBM EFT message may go out. That is never while bmIbmEftSent is set,
    ''' and otherwise only when no response is pending.
    ''' </summary>
    Private Function p_bIbmEftReadyToSend() As Boolean

        Try
            p_bIbmEftReadyToSend = False
            If bmIbmEftSent = True Then Exit Function
            If Len6(smIbmEftResponseToCome) > 0 Then
                ' A pending response is dropped when lmIbmEftResponseTimer plus 6000 is greater
                ' than GetTickCount. The result is then True only if smIbmEftResponseToCome ends
                ' up empty.
                If lmIbmEftResponseTimer + 6000 > GetTickCount() Then smIbmEftResponseToCome = ""
            End If
            p_bIbmEftReadyToSend = Len6(smIbmEftResponseToCome) = 0

        Catch ex As Exception
            frmError.Warning("retCatapult20.p_bIbmEftReadyToSend", Err.Number, "Oops!")
        End Try
    End Function

    ''' <summary>
    ''' Shuts down every port and device the control may hold: Comm ports, MSComm ports, LPT files,
    ''' the receipt printer and both cash drawers. It logs before and after the Comm ports close.
    ''' </summary>
    Private Sub p_ClosePorts()
        Dim i As Integer

        bmMicrComOpen = False
        p_LogMsg("p_ClosePorts", "Before closing com ports.")
        ' When the BluetoothCLoseHack preference is set, "00.0000" is sent to the EFT device and
        ' the routine then sleeps 5 seconds, before any port is closed.
        If lib_3libbase_clsBaseINI_DefInstance.bINIsysGetPreference("BluetoothCLoseHack", False) Then
            p_LogMsg("p_ClosePorts", "Before offline and sleep.")
            p_IbmEftSend("00.0000", False)
            lib_3libbase_clsBaseCOM_DefInstance.COMsleep(5000)
            p_LogMsg("p_ClosePorts", "After offline and sleep.")
        End If

        ' The tables are scanned from index 1. A port number of zero means the slot is unused, and
        ' a port is closed only if it reports itself open.
        For i = 1 To UBound6(tmCOM)
            If tmCOM(i).lCommPort Then
                If Comm(tmCOM(i).lCommPort).PortOpen Then
                    Comm(tmCOM(i).lCommPort).PortOpen = False
                End If
            End If
        Next
        p_LogMsg("p_ClosePorts", "After closing com ports.")

        For i = 1 To UBound6(tmMSCOM)
            If tmMSCOM(i).lCommPort Then
                If MSComm(tmMSCOM(i).lCommPort).PortOpen Then
                    MSComm(tmMSCOM(i).lCommPort).PortOpen = False
                End If
            End If
        Next

        ' An LPT slot's file is closed only when it is marked bOpened. The bOpened flag is not
        ' reset here.
        For i = 1 To UBound6(tmLPT)
            If tmLPT(i).lPort Then
                If tmLPT(i).bOpened Then FileClose6(tmLPT(i).iFD)
            End If
        Next

        ' The printer close routine is chosen by lIntType: 5 calls p_UsbClosePrinter and 4 calls
        ' p_OposClosePrinter. Any other type is left alone.
        If tmRecPtr.lIntType = 5 Then p_UsbClosePrinter()
        If tmRecPtr.lIntType = 4 Then p_OposClosePrinter()

        ' Each cash drawer slot, 1 and 2, is checked separately, and only a slot with lIntType 5
        ' is closed.
        If tmCashDrawer(1).lIntType = 5 Then p_UsbCloseCashDrawer(1)
        If tmCashDrawer(2).lIntType = 5 Then p_UsbCloseCashDrawer(2)
    End Sub

End Class
