' Draws signature point data and line segments into an in-memory bitmap, loads bitmap files into
' that structure, enumerates and reads HID devices, parses CVM default settings and writes
' throttled log messages. The bitmap path runs from p_bLoadBitmapFileIntoMemory, which fills the
' headers, palette, padded row length and pixel bytes, to p_BitmapPaintOposSignature, which scales
' the signature points and hands each segment to p_BitmapDrawLine. The HID routines share a handle
' field in P_HID_T, and each routine expects it to be INVALID_HANDLE_VALUE when no device is open.
' Logging goes through p_LogMsg only while the preference read by p_LogInit is on.
Imports lib_3enum10
Imports lib_3libbase
Imports CodeArchitects.VB6Library

Partial Class retCatapult20
    Inherits CodeArchitects.VB6Library.VB6UserControl

    ''' <summary>
    ''' Draws a line two pixels thick by stepping one pixel at a time along the longer axis and
    ''' computing the other coordinate from the slope. Every step sets a 2x2 block to value 0, so
    ''' the line also reaches one pixel to the right of and below the exact path.
    ''' </summary>
    Private Sub p_BitmapDrawLine(ByRef oBitmap As P_MY_BITMAP_T,
                            ByVal lFromX As Integer, ByVal lFromY As Integer,
                            ByVal lToX As Integer, ByVal lToY As Integer)
        Dim fdY_dX As Single
        Dim lSwap As Integer
        Dim lRow As Integer
        Dim lCol As Integer
        Try
            ' Equal spans count as horizontal, so a zero-length line (both endpoints equal) takes
            ' this branch and draws a single 2x2 block.
            If Not (VB6Methods.Abs6(lFromX - lToX) < VB6Methods.Abs6(lFromY - lToY)) Then
                '   The line slope is more toward horizontal than vertical,
                '   step along X
                If lToX < lFromX Then
                    ' Endpoints are swapped so the For loop always counts upward; without this, a
                    ' right-to-left line would not run at all.
                    lSwap = lToX
                    lToX = lFromX
                    lFromX = lSwap
                    lSwap = lToY
                    lToY = lFromY
                    lFromY = lSwap
                End If
                ' The divisor is zero only for a single point, where the slope is forced to 0 to
                ' avoid dividing by zero.
                If lToX = lFromX Then
                    fdY_dX = 0.0
                Else
                    fdY_dX = CSng(lToY - lFromY) / CSng(lToX - lFromX)
                End If
                For lCol = lFromX To lToX
                    ' Assigning the Single to an Integer rounds it to the nearest whole number.
                    ' From (0,0) to (10,3) the slope is 0.3, so column 4 gives 1.2, which becomes
                    ' row 1.
                    lRow = lFromY + fdY_dX * (lCol - lFromX)
                    p_SetBitmapPixel(oBitmap, lCol, lRow, 0)
                    p_SetBitmapPixel(oBitmap, lCol, lRow + 1, 0)
                    p_SetBitmapPixel(oBitmap, lCol + 1, lRow, 0)
                    p_SetBitmapPixel(oBitmap, lCol + 1, lRow + 1, 0)
                Next
            Else
                ' Same swap for the steep case, so that lRow runs from top to bottom.
                If lToY < lFromY Then
                    lSwap = lToX
                    lToX = lFromX
                    lFromX = lSwap
                    lSwap = lToY
                    lToY = lFromY
                    lFromY = lSwap
                End If
                If lToY = lFromY Then
                    fdY_dX = 0.0
                Else
                    ' Here the ratio is dX/dY, reused in fdY_dX, because X is computed from Y.
                    fdY_dX = CSng(lToX - lFromX) / CSng(lToY - lFromY)
                End If
                For lRow = lFromY To lToY
                    lCol = lFromX + fdY_dX * (lRow - lFromY)
                    p_SetBitmapPixel(oBitmap, lCol, lRow, 0)
                    p_SetBitmapPixel(oBitmap, lCol + 1, lRow, 0)
                    p_SetBitmapPixel(oBitmap, lCol, lRow + 1, 0)
                    p_SetBitmapPixel(oBitmap, lCol + 1, lRow + 1, 0)
                Next
            End If
        Catch ex As Exception
            frmError.Warning("retCatapult20.p_BitmapDrawLine", Err.Number, "Oops!")
        End Try
    End Sub

    ''' <summary>
    ''' Makes two passes over the packed points: the first finds the bounding box, and the second
    ''' scales each point into the target rectangle and draws segments between consecutive pen-down
    ''' points.
    ''' </summary>
    Private Sub p_BitmapPaintOposSignature(ByRef oBitmap As P_MY_BITMAP_T,
                                    ByVal sPointArray As String,
                                    ByVal lTotalPoints As Integer,
                                    ByVal fLeft As Single, ByVal fTop As Single,
                                    ByVal fWidth As Single, ByVal fHeight As Single)
        Dim lX1 As Integer
        Dim lY1 As Integer
        Dim lX2 As Integer
        Dim lY2 As Integer
        Dim lPoint As Integer
        Dim lPointCount As Integer
        Dim bDraw As Boolean
        Dim bIs2Byte As Boolean
        Dim fScaler As Single
        Dim lXbyte As Integer
        Dim lYbyte As Integer
        Dim lXmax As Integer
        Dim lXmin As Integer
        Dim lYmax As Integer
        Dim lYmin As Integer
        Dim lXdiff As Integer
        Dim lYdiff As Integer
        ' A string of exactly two characters per point holds one character code per coordinate.
        ' Any other length is read as four characters per point, each coordinate being a low and a
        ' high byte.
        Try
            '   Support to not skip lifting of pen on intentional signature breaks.
            bIs2Byte = (Len(sPointArray) = lTotalPoints * 2)

            '   Scale it
            bDraw = True
            ' Minimums start at 32767 so that the first real point replaces them.
            lXmax = 0
            lYmax = 0
            lXmin = 32767
            lYmin = 32767
            lPointCount = lTotalPoints
            For lPoint = 1 To lPointCount
                If bIs2Byte Then
                    lX2 = AscW(Mid(sPointArray, (lPoint - 1) * 2 + 1, 1))
                    lY2 = AscW(Mid(sPointArray, (lPoint - 1) * 2 + 2, 1))
                Else
                    lXbyte = Asc(Mid(sPointArray, (lPoint - 1) * 4 + 1, 1))
                    lYbyte = Asc(Mid(sPointArray, (lPoint - 1) * 4 + 2, 1))
                    ' In the 4-byte form, a byte pair of 255,255 marks a coordinate as -1. A point
                    ' whose coordinates are both -1 is a pen-lift break.
                    If lXbyte = 255 And lYbyte = 255 Then
                        lX2 = -1
                    Else
                        lX2 = lXbyte + (lYbyte * 256)
                    End If
                    lXbyte = Asc(Mid(sPointArray, (lPoint - 1) * 4 + 3, 1))
                    lYbyte = Asc(Mid(sPointArray, (lPoint - 1) * 4 + 4, 1))
                    If lXbyte = 255 And lYbyte = 255 Then
                        lY2 = -1
                    Else
                        lY2 = lXbyte + (lYbyte * 256)
                    End If
                End If
                ' Break markers are left out of the bounding box so that they don't stretch the
                ' scale.
                If lX2 <> -1 Or lY2 <> -1 Then
                    If lXmax < lX2 Then lXmax = lX2
                    If lYmax < lY2 Then lYmax = lY2
                    If lXmin > lX2 Then lXmin = lX2
                    If lYmin > lY2 Then lYmin = lY2
                End If
            Next

            ' A span of zero, such as a perfectly straight stroke or a single point, is raised to
            ' 1 so that the scaling never divides by zero.
            lXdiff = lXmax - lXmin
            lYdiff = lYmax - lYmin
            If lXdiff = 0 Then lXdiff = 1
            If lYdiff = 0 Then lYdiff = 1

            '   Aspect ratio...
            If ((fWidth / fHeight) > (lXdiff / lYdiff)) Then
                ' The target box is wider than the signature's shape, so the width is narrowed to
                ' keep the aspect ratio. For a 200x100 box and a 400x400 span, the width becomes
                ' 100*(400/400) = 100.
                fWidth = fHeight * (lXdiff / lYdiff)
            Else
                ' The box is taller than the signature's shape, so the height shrinks and the
                ' drawing moves down by 67% of the freed space. For a 200x100 box and an 800x100
                ' span, the height becomes 25 and fTop grows by 75*0.67 = 50.25.
                If ((fWidth / fHeight) < (lXdiff / lYdiff)) Then
                    '   Adjust height
                    fScaler = fWidth * (lYdiff / lXdiff)
                    '   Adjust top
                    fTop += (fHeight - fScaler) * 0.67
                    fHeight = fScaler
                End If
            End If

            ' Starting in the lifted state means the first real point only becomes the start of a
            ' stroke and draws nothing.
            bDraw = True
            For lPoint = 1 To lPointCount
                If bIs2Byte Then
                    lX2 = AscW(Mid(sPointArray, (lPoint - 1) * 2 + 1, 1))
                    lY2 = AscW(Mid(sPointArray, (lPoint - 1) * 2 + 2, 1))
                Else
                    lXbyte = Asc(Mid(sPointArray, (lPoint - 1) * 4 + 1, 1))
                    lYbyte = Asc(Mid(sPointArray, (lPoint - 1) * 4 + 2, 1))
                    If lXbyte = 255 And lYbyte = 255 Then
                        lX2 = -1
                    Else
                        lX2 = lXbyte + (lYbyte * 256)
                    End If
                    lXbyte = Asc(Mid(sPointArray, (lPoint - 1) * 4 + 3, 1))
                    lYbyte = Asc(Mid(sPointArray, (lPoint - 1) * 4 + 4, 1))
                    If lXbyte = 255 And lYbyte = 255 Then
                        lY2 = -1
                    Else
                        lY2 = lXbyte + (lYbyte * 256)
                    End If
                End If
                ' A break marker lifts the pen, so the next real point starts a new stroke instead
                ' of joining the previous one.
                If lX2 = -1 And lY2 = -1 Then
                    bDraw = True
                Else
                    If bDraw Then
                        '   Looks like the pen was lifted off the signature pad
                        bDraw = False
                    Else
                        ' Each coordinate maps as offset + (value - min)/span * size + 1 and is
                        ' rounded by CInt. A point at min lands at fLeft+1, and a point at max
                        ' lands at fLeft+fWidth+1.
                        p_BitmapDrawLine(oBitmap,
                                           CInt(fLeft + (((lX1 - lXmin) / lXdiff) * fWidth) + 1),
                                           CInt(fTop + (((lY1 - lYmin) / lYdiff) * fHeight) + 1),
                                            CInt(fLeft + (((lX2 - lXmin) / lXdiff) * fWidth) + 1),
                                            CInt(fTop + (((lY2 - lYmin) / lYdiff) * fHeight) + 1))
                    End If
                    ' Only real points become the previous point; break markers never do.
                    lX1 = lX2
                    lY1 = lY2
                End If
            Next

        Catch ex As Exception
            frmError.Warning("retCatapult20.p_BitmapPaintOposSignature", Err.Number, "Oops!")
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only after the headers, palette (for 1, 4 and 8 bits per pixel) and pixel bytes
    ''' are all read. Every failure path returns False.
    ''' </summary>
    Private Function p_bLoadBitmapFileIntoMemory(ByVal sGraphicName As String,
                                                    ByVal sGraphicFile As String,
                                                    ByRef oBitmap As P_MY_BITMAP_T) As Boolean
        Dim oBfh As P_BITMAPFILEHEADER_T
        Dim nFile As Short
        Dim lHeaderSize As Integer
        Dim sError As String = ""
        Try
            '   Handle all the different bit-map formats
            p_bLoadBitmapFileIntoMemory = False
            sError = "Program error."
            ' When the graphic name is not supported, no branch runs, so nothing is read and the
            ' result stays False.
            If Not p_bIsRecPtrGraphicSupported(sGraphicName) Then
            ElseIf Not lib_3libbase_clsBaseFILE_DefInstance.bCOMfileExists(sGraphicFile) Then
                sError = "File does not exist."
            Else
                nFile = VB6FileMethods.FreeFile6(0)
                VB6FileMethods.FileOpen6(nFile, sGraphicFile, OpenMode.Binary, OpenAccess.Read, OpenShare.Default, -1)
                ' Position 1 reads the file header record from the start of the file.
                VB6FileMethods.FileGet6(nFile, oBfh, 1, False, False)
                ' 19778 is the type value this code accepts as a bitmap file. Any other value
                ' closes the file and fails.
                If oBfh.iBfType <> 19778 Then
                    sError = "Not a bitmap."
                    VB6FileMethods.FileClose6(nFile)
                Else
                    ' The info header starts right after the 14-byte file header, at 1-based
                    ' position 15.
                    VB6FileMethods.FileGet6(nFile, oBitmap.oBMIH, 15, False, False)
                    ' 15 is one more than the 14-byte file header;
                    ' because ReDim bounds are inclusive, xPixels then holds exactly the bytes
                    ' after the headers and palette. For example, with a 40-byte info header and 8
                    ' bits per pixel, 15 + 40 + 1024 = 1079, so xPixels(LOF - 1079) has LOF - 1078
                    ' elements.
                    lHeaderSize = 15 + oBitmap.oBMIH.lBiSize
                    ' Each case rounds the byte length of one row up to a multiple of 4 by adding
                    ' 3 and clearing the low two bits. For width 10 at 24 bits, 30+3 = 33 becomes
                    ' 32. For width 10 at 1 bit, 2+3 = 5 becomes 4.
                    Select Case oBitmap.oBMIH.iBiBitCount
                        Case 1
                            oBitmap.lPaddedRowLen = ((oBitmap.oBMIH.lBiWidth + 7) \ 8 + 3) And &HFFFFFFFC
                            ' Palettes hold 2, 16 or 256 four-byte entries, which gives 8, 64 or
                            ' 1024 header bytes. The palette is read from the end of the info
                            ' header, whatever its size.
                            lHeaderSize += 8
                            ReDim oBitmap.oRGBquad(1)
                            VB6FileMethods.FileGet6(nFile, oBitmap.oRGBquad, 15 + oBitmap.oBMIH.lBiSize, False, False)
                        Case 4
                            oBitmap.lPaddedRowLen = ((oBitmap.oBMIH.lBiWidth + 1) \ 2 + 3) And &HFFFFFFFC
                            lHeaderSize += 64
                            ReDim oBitmap.oRGBquad(15)
                            VB6FileMethods.FileGet6(nFile, oBitmap.oRGBquad, 15 + oBitmap.oBMIH.lBiSize, False, False)
                        Case 8
                            oBitmap.lPaddedRowLen = (oBitmap.oBMIH.lBiWidth + 3) And &HFFFFFFFC
                            lHeaderSize += 1024
                            ReDim oBitmap.oRGBquad(255)
                            VB6FileMethods.FileGet6(nFile, oBitmap.oRGBquad, 15 + oBitmap.oBMIH.lBiSize, False, False)
                        Case 24
                            ' A 24-bit image has no palette, so lHeaderSize stays at 15 plus the
                            ' info header size. Bit counts not listed here leave lPaddedRowLen and
                            ' the palette untouched.
                            oBitmap.lPaddedRowLen = ((oBitmap.oBMIH.lBiWidth * 3) + 3) And &HFFFFFFFC
                    End Select
                    ReDim oBitmap.xPixels(VB6FileMethods.LOF6(nFile) - lHeaderSize)
                    VB6FileMethods.FileGet6(nFile, oBitmap.xPixels, lHeaderSize, False, False)
                    VB6FileMethods.FileClose6(nFile)
                    p_bLoadBitmapFileIntoMemory = True
                End If
            End If
        Catch ex As Exception
            ' nFile is non-zero only once FreeFile6 has run, so the file is closed only if it may
            ' have been opened.
            If nFile <> 0 Then VB6FileMethods.FileClose6(nFile)
            frmError.Warning("retCatapult20.p_bLoadBitmapFileIntoMemory", Err.Number, "Oops!")
        End Try
    End Function

    ''' <summary>
    ''' Walks every present HID interface through SetupAPI and opens each device just long enough to
    ''' compare its vendor and product IDs with those stored in oHid. Returns the number of matches,
    ''' with their device paths in sDeviceList(1) to sDeviceList(count); element 0 is not filled.
    ''' </summary>
    Private Function p_lHidGetDeviceList(ByRef oHid As P_HID_T,
                                    ByRef sDeviceList() As String) As Integer
        Dim sDevicePath As String = ""
        Dim hHidDevice As Integer
        Dim oGuid As New tgGUID(True)
        Dim oDevInterfaceData As New SP_DEVICE_INTERFACE_DATA(True)
        Dim i As Integer
        Dim sBufLength As Integer
        Dim oDevInfoData As New SP_DEVINFO_DATA(True)
        Dim oDetailData As New SP_DEVICE_INTERFACE_DETAIL_DATA(True)
        Dim bDevicePathAsByteArray() As Byte
        Dim lLastError As Integer
        Dim oHidAttributes As HIDD_ATTRIBUTES
        Try
            p_lHidGetDeviceList = 0
            ' A handle left open would otherwise leak when lHandle is reused for each device
            ' below.
            If oHid.lHandle <> INVALID_HANDLE_VALUE Then
                '   This shouldn't happen, if it does clean it up
                lib_3enum10_clsNativeMethodsKernel32_DefInstance.CloseHandle(oHid.lHandle)
                oHid.lHandle = INVALID_HANDLE_VALUE
            End If
            Dim me_LastDeviceDetected As Boolean = False
            lLastError = lib_3enum10_clsNativeMethodsHid_DefInstance.HidD_GetHidGuid(oGuid)
            '   Retrieve a handle to a device information set for all HID devices
            Dim hDevInfo As Integer = lib_3enum10_clsNativeMethodsSetupapi_DefInstance.SetupDiGetClassDevs(oGuid, vbNullString, 0,
                                                    lib_3enum10_clsNativeMethodsSetupapi_DefInstance.DIGCF_PRESENT Or
                                                    lib_3enum10_clsNativeMethodsSetupapi_DefInstance.DIGCF_DEVICEINTERFACE)
            ' Interface indexes start at 0 and rise by one on every pass.
            Dim me_CurrentDeviceIndex As Integer = 0
            Do
                '   On each call, a new device is obtained from the device list
                oDevInterfaceData.cbSize = VB6ObsoleteMethods.LenB6(oDevInterfaceData)
                lLastError = lib_3enum10_clsNativeMethodsSetupapi_DefInstance.SetupDiEnumDeviceInterfaces(hDevInfo, 0, oGuid, me_CurrentDeviceIndex, oDevInterfaceData)

                ' A zero return means no interface exists at this index, which ends the loop after
                ' this pass.
                If lLastError = 0 Then me_LastDeviceDetected = True

                '   If no further devices could be obtained, cancel the loop
                If lLastError Then
                    '   Obtain default information for the detected device
                    oDevInfoData.cbSize = VB6Methods.Len6(oDevInfoData)
                    ' This first call passes no buffer and only obtains the required size in
                    ' sBufLength.
                    lLastError = lib_3enum10_clsNativeMethodsSetupapi_DefInstance.SetupDiGetDeviceInterfaceDetail(hDevInfo, oDevInterfaceData, 0, 0, sBufLength, 0)

                    '   Obtain the device path
                    i = sBufLength
                    oDetailData.cbSize = 5
                    ' This second call fills oDetailData, whose DevicePath bytes are then turned
                    ' into the path string.
                    lLastError = lib_3enum10_clsNativeMethodsSetupapi_DefInstance.SetupDiGetDeviceInterfaceDetailX(hDevInfo, oDevInterfaceData, oDetailData, i, sBufLength, 0)
                    sDevicePath = VB6Support.ByteArrayToString6(oDetailData.DevicePath)
                    sDevicePath = CStr(VB6Methods.StrConv6(sDevicePath, CodeArchitects.VB6Library.VBA.VbStrConv.vbUnicode, 0))
                    '   Looking for a specific vendor/product combination. There
                    '   may be other HIDs hanging around.
                    oHid.lHandle = lib_3enum10_clsNativeMethodsKernel32_DefInstance.CreateFile(
                                sDevicePath, GENERIC_READ Or GENERIC_WRITE, FILE_SHARE_READ Or FILE_SHARE_WRITE,
                                lib_3libbase_clsBaseCOM_DefInstance.lCOMclng("0"), egFILE_CREATION_DISPOSITION.OPEN_EXISTING, 0, 0)
                    ' Devices that cannot be opened for read and write are skipped silently.
                    If oHid.lHandle <> INVALID_HANDLE_VALUE Then
                        oHidAttributes.Size = VB6ObsoleteMethods.LenB6(oHidAttributes)
                        lLastError = lib_3enum10_clsNativeMethodsHid_DefInstance.HidD_GetAttributes(oHid.lHandle, oHidAttributes)
                        If oHidAttributes.VendorID = oHid.lVendorId And oHidAttributes.ProductID = oHid.lProductId Then
                            '   This is one of ours.
                            p_lHidGetDeviceList += 1
                            ' The array grows by one for each match, so its upper bound always
                            ' equals the count returned.
                            ReDim Preserve sDeviceList(p_lHidGetDeviceList)
                            sDeviceList(p_lHidGetDeviceList) = sDevicePath
                        End If
                        ' Every opened handle is closed here, so oHid.lHandle is
                        ' INVALID_HANDLE_VALUE when the function returns.
                        lLastError = lib_3enum10_clsNativeMethodsKernel32_DefInstance.CloseHandle(oHid.lHandle)
                        oHid.lHandle = INVALID_HANDLE_VALUE
                    End If
                End If
                me_CurrentDeviceIndex += 1            ' Call up the next list entry
            Loop While Not me_LastDeviceDetected  '   Until last entry
        Catch ex As Exception
            frmError.Warning("retCatapult20.p_lHidGetDeviceList", Err.Number, "Oops!")
        End Try
    End Function

    ''' <summary>
    ''' Reads one input report from the open HID handle, appends each byte read to sReadBuf as a
    ''' character, and returns the byte count. sReadBuf is not cleared first, so the caller's
    ''' existing text is kept.
    ''' </summary>
    Private Function p_lHidRead(ByRef oHid As P_HID_T, ByRef sReadBuf As String) As Integer
        Dim lBytesRead As Integer
        Dim i As Integer
        Dim lRet As Integer
        Dim xHidReadBuf() As Byte
        Try
            p_lHidRead = 0
            ' With no open device, the function returns 0 and leaves sReadBuf unchanged.
            If oHid.lHandle = INVALID_HANDLE_VALUE Then Exit Function
            ' The buffer has one more element than the report length, and the read starts at
            ' element 1, so the report bytes land at indexes 1 to n.
            ReDim xHidReadBuf(oHid.oCapabilities.InputReportByteLength)
            lRet = lib_3enum10_clsNativeMethodsKernel32_DefInstance.ReadFile(oHid.lHandle, xHidReadBuf(1),
                    lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(lib_3libbase_clsBaseCOM_DefInstance.sCOMcstrFromInt(oHid.oCapabilities.InputReportByteLength)),
                    lBytesRead, 0)
            ' A failed read is reported with the system error code, and the loop below still runs
            ' for whatever lBytesRead holds.
            If lRet = 0 Then
                lRet = lib_3enum10_clsNativeMethodsKernel32_DefInstance.GetLastError
                frmError.Warning("retCatapult20.p_lHidRead", lRet, "Error reading HID device.")
            End If
            For i = 1 To lBytesRead
                sReadBuf = sReadBuf & VB6VariantMethods.Chr6(xHidReadBuf(i))
            Next
            p_lHidRead = lBytesRead
        Catch ex As Exception
            frmError.Warning("retCatapult20.p_lHidRead", Err.Number, "Oops!")
        End Try
    End Function

    ''' <summary>
    ''' Builds omCvmDefaults once per control instance. Each entry is split on "^" into an AID and
    ''' its CVM default string, and one final entry with an empty AID holds a fallback default.
    ''' </summary>
    Private Sub p_InitCvmDefaults()
        ' A Static local in an instance method is kept separately for each control instance.
        Static bCvmDefaultsInited As Boolean
        Dim i As Integer
        Dim lStringCount As Integer
        Dim oSp As StringParse
        Dim oSp2 As StringParse
        Try
            If Not bCvmDefaultsInited Then
                ' The flag is set before parsing, so a failure during parsing is not retried on
                ' later calls.
                bCvmDefaultsInited = True
                oSp2 = New StringParse
                With oSp2
                    ' The system preference, if set, replaces the built-in list. Each segment must
                    ' have the form AID^default.
                    .sFullString = lib_3libbase_clsBaseINI_DefInstance.sINIsysGetPreference("CvmDefaults", "A00000002501^T9F33:0003:hE0B8C8|" & _
                                                        "A0000001523010^T9F33:0003:hE0B8C8|" & _
                                                        "A0000000980840^T9F33:0003:hE048C8|" & "A0000000042203^T9F33:0003:hE048C8|" & _
                                                        "A0000001524010^T9F33:0003:hE048C8|")
                    lStringCount = .lCount
                    ' Entries use indexes 1 to lStringCount + 1, and index 0 is not filled.
                    ReDim omCvmDefaults(lStringCount + 1)
                    oSp = New StringParse
                    oSp.sSeparator = "^"
                    For i = 1 To lStringCount
                        oSp.sFullString = .sGetSegment(i)
                        omCvmDefaults(i).sAid = oSp.sGetSegment(1)
                        omCvmDefaults(i).sCvmDefault = oSp.sGetSegment(2)
                    Next
                    ' The fallback entry always sits last, after every configured AID.
                    omCvmDefaults(lStringCount + 1).sAid = ""
                    omCvmDefaults(lStringCount + 1).sCvmDefault = "T9F33:0003:hE0F8C8"
                    oSp = Nothing
                End With
                oSp2 = Nothing
            End If
        Catch ex As Exception
            frmError.Warning("retCatapult20.p_InitCvmDefaults", Err.Number, "Oops!")
        End Try
    End Sub

    ''' <summary>
    ''' Must run before the other logging routines, since they write only while bmPacLogging is
    ''' True.
    ''' </summary>
    Private Sub p_LogInit()
        bmPacLogging = lib_3libbase_clsBaseINI_DefInstance.bINIsysGetPreference("PacLogging", False)
        If bmPacLogging Then PACLOGopen()
    End Sub

    Private Sub p_LogClose()
        If bmPacLogging Then PACLOGclose()
    End Sub

    ''' <summary>
    ''' Writes only while PacLogging is on. Otherwise the call does nothing.
    ''' </summary>
    Private Sub p_LogMsg(ByRef sRoutine As String, ByRef sMsg As String)
        If bmPacLogging Then PACLOGwriteLine(sRoutine, sMsg)
    End Sub

    ''' <summary>
    ''' Passes a message on to the log at most about once every 10 seconds, and drops calls that
    ''' come sooner. bForce always logs and restarts the interval.
    ''' </summary>
    Private Sub p_LogWhyNot(ByVal sRoutine As String, ByVal sMessage As String, Optional ByRef bForce As Boolean = False)
        Static lmLogWhyNowTick As Integer

        Dim lNow As Integer

        Try
            ' Dividing the millisecond tick count by 10 gives units of 10 ms, so the 1000-unit
            ' window below is about 10 seconds.
            lNow = CInt(GetTickCount() / 10)
            If bForce Then
                lmLogWhyNowTick = lNow
            Else
                ' Zero marks a timer that has not been set, so the first call always logs.
                If lmLogWhyNowTick = 0 Then
                    '   First time through situation, initialize everything.
                    lmLogWhyNowTick = lNow
                Else
                    ' When the tick value changes sign, the stored tick is reset and the message
                    ' logs, rather than comparing values across the wrap.
                    If lNow < 0 And lmLogWhyNowTick > 0 Or lNow > 0 And lmLogWhyNowTick < 0 Then
                        '   Zero crossing
                        lmLogWhyNowTick = lNow
                    Else
                        If lNow > 0 Then
                            ' For example, with the last log at 5000, a call at 5800 returns
                            ' without logging, and a call at 6001 logs and stores 6001.
                            If lNow > (lmLogWhyNowTick + 1000) Then
                                lmLogWhyNowTick = lNow
                            Else
                                Exit Sub
                            End If
                        Else
                            If lNow > (lmLogWhyNowTick + 1000) Then
                                lmLogWhyNowTick = lNow
                            Else
                                Exit Sub
                            End If
                        End If
                    End If
                End If
            End If
            p_LogMsg(sRoutine, sMessage)
        Catch ex As Exception
            frmError.Warning("retCatapult20.p_LogWhyNot", Err.Number, "Oops!")
        End Try
    End Sub

    ''' <summary>
    ''' Chooses the printer destination for sData. It removes embedded GS (Chr(29)) selector
    ''' sequences from the caller's string and returns 4 for "|1D", 2 for "|0D", or the receipt
    ''' printer's current destination when neither is present.
    ''' </summary>
    Private Function p_lOposNextPtrDest(ByRef sData As String) As Integer
        Dim i As Integer
        Dim lLen As Integer
        Dim lPos As Integer
        Try
            '   Default to where the request came from
            p_lOposNextPtrDest = tmRecPtr.lOposDest
            i = 1
            lLen = Len(sData)
            Do While i <= lLen
                ' The search keeps going until no marker is left, and lLen is recomputed after
                ' each removal because sData shrinks.
                lPos = InStr(i, sData & "    ", Chr(29) & "|1D", CompareMethod.Binary)
                If lPos > 0 Then
                    i = lPos + 1
                    lib_3libbase_clsBaseCOM_DefInstance.COMstringGSub(Chr(29) & "|1D", "", sData)
                    lLen = Len(sData)
                    p_lOposNextPtrDest = 4
                Else
                    i = lLen + 1
                End If
            Loop
            ' This pass runs second, so when both markers are present the result is 2.
            i = 1
            lLen = Len(sData)
            Do While i <= lLen
                lPos = InStr(i, sData & "    ", Chr(29) & "|0D", CompareMethod.Binary)
                If lPos > 0 Then
                    i = lPos
                    lib_3libbase_clsBaseCOM_DefInstance.COMstringGSub(Chr(29) & "|0D", "", sData)
                    lLen = Len(sData)
                    p_lOposNextPtrDest = 2
                Else
                    i = lLen + 1
                End If
            Loop
        Catch ex As Exception
            frmError.Warning("retCatapult20.p_lOposNextPtrDest", Err.Number, "Oops!")
        End Try
    End Function

    ''' <summary>
    ''' Routes a MICR message by interface type: type 1 is queued on the MICR port, type 7 goes
    ''' through the receipt printer queue, and any other type, including 10, sends nothing.
    ''' </summary>
    Private Sub p_MicrWrite(ByVal sMessage As String)
        Try
            Select Case tmMicr.lIntType
                Case 1
                    p_QueueAdd(1, tmMicr.lPort,
                                12,
                                0, sMessage)
                Case 7
                    Call p_RecPtrQueue(sMessage)
                Case 10
            End Select
        Catch ex As Exception
            frmError.Warning("retCatapult20.p_MicrWrite", Err.Number, "Oops!")
        End Try
    End Sub

    ''' <summary>
    ''' Copies each fixed byte field of a version 1 binary-file record into the matching string
    ''' field of the in-memory record.
    ''' </summary>
    Private Sub p_MoveBinIoToRecV1(ByRef oIoRec As P_BINFILE_IO_T, ByRef oInRec As P_BINFILE_T)
        Try
            With oInRec
                .sBinLen = p_sGetStrFromByteArray(oIoRec.xBinLen)
                .sBin = p_sGetStrFromByteArray(oIoRec.xBin)
                .sFiller = p_sGetStrFromByteArray(oIoRec.xFiller)
                .sLf = p_sGetStrFromByteArray(oIoRec.xLf)
            End With
        Catch ex As Exception
            frmError.Warning("retCatapult20.p_MoveBinIoToRecV1", Err.Number, "Oops!")
        End Try
    End Sub

    ''' <summary>
    ''' Same as the version 1 copy, for the version 2 layout with separate low and high fields, a
    ''' type and a PAN length.
    ''' </summary>
    Private Sub p_MoveBinIoToRecV2(ByRef oIoRec As P_BINFILE_V2_IO_T, ByRef oInRec As P_BINFILE_V2_T)
        Try
            With oInRec
                .sBinLow = p_sGetStrFromByteArray(oIoRec.xBinLow)
                .sBinHi = p_sGetStrFromByteArray(oIoRec.xBinHi)
                .sType = p_sGetStrFromByteArray(oIoRec.xType)
                .sPanLen = p_sGetStrFromByteArray(oIoRec.xPanLen)
                .sFiller = p_sGetStrFromByteArray(oIoRec.xFiller)
                .sLf = p_sGetStrFromByteArray(oIoRec.xLf)
            End With
        Catch ex As Exception
            frmError.Warning("retCatapult20.p_MoveBinIoToRecV2", Err.Number, "Oops!")
        End Try
    End Sub

End Class
