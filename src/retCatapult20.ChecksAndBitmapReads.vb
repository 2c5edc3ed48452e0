' Provides the control's small checks and decoders: a barcode check digit, printer readiness and
' graphic lookups, the EMV fallback BIN table and the signature decision, pixel reads from an
' in-memory bitmap, little-endian numbers packed in strings, a running CRC, an XOR LRC, and port
' and status tests. p_InitEmvFallbackAllowedList must fill omEmvFallbackList and
' lmEmvFallbackListCount before p_bEmvFallbackAllowed can return anything but the default.
' p_lGetInBitMapBit gets its colour from p_lGetInBitMapRGB and turns it into a printable dot. Most
' methods set a default result first, so a caught error reports through frmError.Warning and
' returns that default.
Imports lib_3libbase

Partial Public Class retCatapult20
    Inherits CodeArchitects.VB6Library.VB6UserControl

#Region " COM Constants "

#End Region

#Region " COM Private Variables "

#End Region

    ''' <summary>
    ''' Sums the digits at odd 1-based positions, triples that sum, adds the digits at even
    ''' positions, and returns the distance from the total up to the next multiple of ten. For
    ''' "1234": (1+3)*3 = 12, plus 2 gives 14, and 14 Mod 10 = 4, so the result is 6. There is no
    ''' Try here, so a non-digit in a summed position makes CInt throw to the caller.
    ''' </summary>
    Private Function p_iCalcBarcodeCrc(ByRef sBarcode As String) As Object
        'VB6 WARNING: This method takes a String
        'Return value is the calculated checksum digit '[0-9]
        Dim lOffset As Integer
        Dim lCheck As Integer
        Dim lTemp As Integer
        lCheck = 0
        ' The upper bounds Len-1 and Len-2 leave out the trailing one or two characters, depending
        ' on whether the length is odd or even.
        For lOffset = 1 To Len(sBarcode) - 1 Step 2
            lTemp = CInt(Mid$(sBarcode, lOffset, 1))
            lCheck += lTemp
        Next
        lCheck *= 3
        For lOffset = 2 To Len(sBarcode) - 2 Step 2
            lCheck += CDbl(Mid$(sBarcode, lOffset, 1))
        Next
        ' A remainder of 0 stays 0, so the digit is always between 0 and 9.
        lCheck = lCheck Mod 10
        If lCheck Then
            lCheck = 10 - lCheck
        End If
        p_iCalcBarcodeCrc = lCheck
    End Function

    Private Function p_bIsOkToSend(ByRef tQue As p_QUEUE_T) As Boolean

        Try
            ' Anything other than a forms-printer job whose receipt printer runs one of the two
            ' Epson languages passes without a status check.
            p_bIsOkToSend = True
            If tQue.lDevType <> RETAIL_DEVICE.FORMSPRINTER Then Exit Function
            If tmRecPtr.sControlLanguage <> "EpsonESCPOS" And _
               tmRecPtr.sControlLanguage <> "EpsonESCPOS_H6000" Then Exit Function
            ' Each status flag can only clear the result, so any one raised flag blocks sending.
            If tmEpsonESCPOS.bCoverOpen Then p_bIsOkToSend = False
            If tmEpsonESCPOS.bOutOfPaper Then p_bIsOkToSend = False
            If tmEpsonESCPOS.bOutOfInk1 Then p_bIsOkToSend = False
            If tmEpsonESCPOS.bOutOfInk2 Then p_bIsOkToSend = False
            If tmEpsonESCPOS.bInkMissing1 Then p_bIsOkToSend = False
            If tmEpsonESCPOS.bInkMissing2 Then p_bIsOkToSend = False
        Catch ex As Exception
            Call frmError.Warning("retCatapult20.p_bIsOkToSend", Err.Number, "Oops!")
        End Try

    End Function

    'Returns true if the receipt printer supports the named graphic
    Private Function p_bIsRecPtrGraphicSupported(ByVal sGraphicName As String) As Boolean

        Dim lUpperIdx As Integer
        Dim lLoopIdx As Integer

        Try
            p_bIsRecPtrGraphicSupported = False 'assume failure
            ' This name is accepted without consulting the printer's graphic list.
            If sGraphicName = "SigBitmap" Then
                'this is a special case which uses firmware defined graphic 1
                p_bIsRecPtrGraphicSupported = True
                Exit Function
            End If

            lUpperIdx = UBound(tmRecPtr.sGraphicNames)
            ' The search starts at index 1, so element 0 of sGraphicNames is never compared; an
            ' unallocated array makes UBound throw, which is caught and leaves False.
            For lLoopIdx = 1 To lUpperIdx
                If sGraphicName = tmRecPtr.sGraphicNames(lLoopIdx) Then
                    p_bIsRecPtrGraphicSupported = True
                    Exit Function
                End If
            Next
        Catch ex As Exception
            Call frmError.Warning("retCatapult20.p_bIsRecPtrGraphicSupported", Err.Number, "Oops!")
        End Try

    End Function

    ''' <summary>
    ''' Reads the allowed brand names from the INI, matching them without regard to case and
    ''' ignoring unknown names, then builds a ten-row BIN range table. The default key value allows
    ''' all four brands. Row order matters because p_bEmvFallbackAllowed stops at the first row
    ''' whose range holds the card prefix.
    ''' </summary>
    Private Sub p_InitEmvFallbackAllowedList()

        Dim bAmex As Boolean
        Dim bDiscover As Boolean
        Dim bMastercard As Boolean
        Dim bVisa As Boolean
        Dim lIdx As Integer
        Dim oStrParse As StringParse
        Dim sCardName As String

        Try
            bAmex = False
            bDiscover = False
            bMastercard = False
            bVisa = False
            oStrParse = New StringParse
            With oStrParse
                .sFullString = VisualBasic6_Support.lib_3libbase_clsBaseINI_DefInstance.sINIsysReadString(smINI_RETAIL_DEVICES, "EmvFallbackAllowed", "Discover|MasterCard|VISA|AMEX")
                For lIdx = 1 To .lCount
                    sCardName = UCase$(.sGetSegment(lIdx))
                    Select Case sCardName
                        Case "AMEX" : bAmex = True
                        Case "DISCOVER" : bDiscover = True
                        Case "MASTERCARD" : bMastercard = True
                        Case "VISA" : bVisa = True
                    End Select
                Next
            End With
            oStrParse = Nothing

            ' ReDim gives indexes 0 to 10; row 0 is left unused and the count of 10 matches the
            ' 1-based lookup loop.
            ReDim omEmvFallbackList(10)
            lmEmvFallbackListCount = 10

            'FYI Documentation for PANs: http://www.bincodes.com/bin/cards/
            With omEmvFallbackList(1)
                .sCardName = "Discover"
                .lBinLenght = 4
                .sBinStart = "6011"
                .sBinEnd = .sBinStart
                .bAllowed = bDiscover
            End With

            With omEmvFallbackList(2)
                .sCardName = "Discover"
                .lBinLenght = 6
                .sBinStart = "622126"
                .sBinEnd = "622925"
                .bAllowed = bDiscover
            End With

            With omEmvFallbackList(3)
                .sCardName = "Discover"
                .lBinLenght = 3
                .sBinStart = "644"
                .sBinEnd = "649"
                .bAllowed = bDiscover
            End With

            With omEmvFallbackList(4)
                .sCardName = "Discover"
                .lBinLenght = 2
                .sBinStart = "65"
                .sBinEnd = .sBinStart
                .bAllowed = bDiscover
            End With

            ' The prefixes are compared as strings of equal length, so "52" falls between "51" and
            ' "55" just as it would as a number.
            With omEmvFallbackList(5)
                .sCardName = "MasterCard"
                .lBinLenght = 2
                .sBinStart = "51"
                .sBinEnd = "55"
                .bAllowed = bMastercard
            End With

            With omEmvFallbackList(6)
                .sCardName = "VISA"
                .lBinLenght = 6
                .sBinStart = "400000"
                .sBinEnd = "433725"
                .bAllowed = bVisa
            End With

            ' A prefix of 433726 matches neither VISA row, so it reaches the Others row and is
            ' allowed.
            With omEmvFallbackList(7)
                .sCardName = "VISA"
                .lBinLenght = 6
                .sBinStart = "433727"
                .sBinEnd = "499999"
                .bAllowed = bVisa
            End With

            With omEmvFallbackList(8)
                .sCardName = "AMEX"
                .lBinLenght = 2
                .sBinStart = "34"
                .sBinEnd = .sBinStart
                .bAllowed = bAmex
            End With

            With omEmvFallbackList(9)
                .sCardName = "AMEX"
                .lBinLenght = 2
                .sBinStart = "37"
                .sBinEnd = .sBinStart
                .bAllowed = bAmex
            End With

            ' Any PAN whose first character is a digit matches this row, so brands not listed
            ' above always allow fallback.
            With omEmvFallbackList(10)
                .sCardName = "Others"
                .lBinLenght = 1
                .sBinStart = "0"
                .sBinEnd = "9"
                .bAllowed = True
            End With
        Catch ex As Exception
            Call frmError.Warning("retCatapult20.p_InitEmvFallbackAllowedList", Err.Number, "Oops!")
        End Try

    End Sub

    Private Sub p_InitOsVersionInfo()

        Try
            ' Failures are swallowed without a warning, so logging the OS version can never stop
            ' the caller.
            Call p_LogMsg("p_InitOsVersionInfo", VisualBasic6_Support.lib_3libbase_clsWINDOWS_DefInstance.sWINDOWSgetFullVersion())
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Returns 1 for a dot to print and 0 otherwise, using 1-based row and column; out-of-range
    ''' cells return 0. Mode 1 treats black or any pixel with all channels below 128 as a dot. Mode
    ''' 2 marks red-dominant pixels: R=200, G=50, B=90 gives 200 &gt; 180 and 200 &gt; 100, so it
    ''' returns 1, while mode 1 returns 0 for the same pixel. Any other mode returns 0.
    ''' </summary>
    Private Function p_lGetInBitMapBit(ByRef oBitmap As P_MY_BITMAP_T, ByRef lRowIdx As Integer, ByRef lColIdx As Integer, ByRef lColor As Integer) As Integer

        Dim lBlue As Integer
        Dim lGreen As Integer
        Dim lRed As Integer
        Dim lRGB As Integer

        Try
            p_lGetInBitMapBit = 0
            If lColIdx > oBitmap.oBMIH.lBiWidth Or lColIdx < 1 Then Exit Function
            If lRowIdx > oBitmap.oBMIH.lBiHeight Or lRowIdx < 1 Then Exit Function

            'If it's Black, Return 1
            'If it's White, Return 0
            lRGB = p_lGetInBitMapRGB(oBitmap, lRowIdx, lColIdx, lRed, lGreen, lBlue)
            Select Case lColor
                Case 1
                    If lRGB = 0 Then
                        p_lGetInBitMapBit = 1
                        Exit Function
                    End If
                    If lBlue < 128 And lGreen < 128 And lRed < 128 Then
                        p_lGetInBitMapBit = 1
                        Exit Function
                    End If
                Case 2
                    'Dark colors check
                    'If it is not white or black and one color has at least 2x
                    'the other two, it is dithered to Black so it is printable.
                    If Not (lRGB = 0 Or lRGB = 16777215) Then
                        If lRed > lBlue * 2 And lRed > lGreen * 2 Then p_lGetInBitMapBit = 1
                    End If
            End Select
        Catch ex As Exception
            Call frmError.Warning("retCatapult20.p_lGetInBitMapBit", Err.Number, "Oops!")
        End Try

    End Function

    ''' <summary>
    ''' Finds the pixel in xPixels, a 1-based byte array of rows lPaddedRowLen long, and returns its
    ''' channels through lRed, lGreen and lBlue plus a packed value. When the index passes the array
    ''' end it returns 0 and leaves the channels untouched. A bit depth not listed here packs
    ''' whatever channel values the caller passed in.
    ''' </summary>
    Private Function p_lGetInBitMapRGB(ByRef oBitmap As P_MY_BITMAP_T, ByRef lRowIdx As Integer, ByRef lColIdx As Integer, ByRef lRed As Integer, ByRef lGreen As Integer, ByRef lBlue As Integer) As Integer

        Dim lBitIdx As Integer
        Dim lByteIdx As Integer

        Try
            p_lGetInBitMapRGB = 0
            Select Case oBitmap.oBMIH.iBiBitCount
                Case 1
                    'An offset is calculated to properly address the single pixel
                    lBitIdx = ((lRowIdx - 1) * oBitmap.lPaddedRowLen) + (((lColIdx - 1) \ 8) + 1)
                    If lBitIdx > UBound(oBitmap.xPixels) Then Exit Function
                    ' The leftmost pixel of each byte sits in its most significant bit.
                    Select Case (lColIdx - 1) Mod 8
                        Case 0 : lByteIdx = 128
                        Case 1 : lByteIdx = 64
                        Case 2 : lByteIdx = 32
                        Case 3 : lByteIdx = 16
                        Case 4 : lByteIdx = 8
                        Case 5 : lByteIdx = 4
                        Case 6 : lByteIdx = 2
                        Case 7 : lByteIdx = 1
                    End Select

                    ' A set bit takes palette entry 1, a clear bit entry 0.
                    If (oBitmap.xPixels(lBitIdx) And lByteIdx) Then
                        lBlue = oBitmap.oRGBquad(1).xRgbBlue
                        lGreen = oBitmap.oRGBquad(1).xRgbGreen
                        lRed = oBitmap.oRGBquad(1).xRgbRed
                    Else
                        lBlue = oBitmap.oRGBquad(0).xRgbBlue
                        lGreen = oBitmap.oRGBquad(0).xRgbGreen
                        lRed = oBitmap.oRGBquad(0).xRgbRed
                    End If
                Case 4
                    'An offset is calculated to properly address the single pixel
                    lBitIdx = ((lRowIdx - 1) * oBitmap.lPaddedRowLen) + (((lColIdx - 1) \ 2) + 1)
                    If lBitIdx > UBound(oBitmap.xPixels) Then Exit Function
                    Select Case (lColIdx - 1) Mod 2
                        Case 0 : lByteIdx = 240
                        Case 1 : lByteIdx = 15
                    End Select
                    ' lBitIdx is reused to hold the byte and then the palette index; a byte of
                    ' &H3A gives 3 for the high nibble and 10 for the low one.
                    lBitIdx = oBitmap.xPixels(lBitIdx)
                    If lByteIdx = 240 Then
                        lBitIdx = lBitIdx \ 16
                    Else
                        lBitIdx = lBitIdx Mod 16
                    End If

                    lBlue = oBitmap.oRGBquad(lBitIdx).xRgbBlue
                    lGreen = oBitmap.oRGBquad(lBitIdx).xRgbGreen
                    lRed = oBitmap.oRGBquad(lBitIdx).xRgbRed
                Case 8
                    ' One byte per pixel, so the column is the offset within the row and the byte
                    ' is the palette index.
                    lBitIdx = ((lRowIdx - 1) * oBitmap.lPaddedRowLen) + (lColIdx)
                    If lBitIdx > UBound(oBitmap.xPixels) Then Exit Function
                    '8-bit just maps directly into the palette so this is still fast.
                    lBlue = oBitmap.oRGBquad(oBitmap.xPixels(lBitIdx)).xRgbBlue
                    lGreen = oBitmap.oRGBquad(oBitmap.xPixels(lBitIdx)).xRgbGreen
                    lRed = oBitmap.oRGBquad(oBitmap.xPixels(lBitIdx)).xRgbRed
                Case 24
                    'An offset is calculated to properly address the single pixel
                    '24-bit with pixels in BGR byte order
                    lBitIdx = ((lRowIdx - 1) * oBitmap.lPaddedRowLen) + (((lColIdx - 1) * 3) + 1)
                    If lBitIdx + 2 > UBound(oBitmap.xPixels) Then Exit Function
                    lBlue = oBitmap.xPixels(lBitIdx + 0)
                    lGreen = oBitmap.xPixels(lBitIdx + 1)
                    lRed = oBitmap.xPixels(lBitIdx + 2)
            End Select

            ' Blue goes in the high byte and red in the low one: B=255, G=0, R=0 packs to
            ' 16711680, and white packs to 16777215.
            p_lGetInBitMapRGB = lBlue * 65536 + lGreen * 256 + lRed
        Catch ex As Exception
            Call frmError.Warning("retCatapult20.p_lGetInBitMapRGB", Err.Number, "Oops!")
        End Try

    End Function

    ''' <summary>
    ''' Reads four characters from the 1-based lOffset as little-endian bytes and builds a hex
    ''' literal with the most significant byte first. Character codes 1, 2, 3 and 4 give
    ''' "&amp;H4030201". Only the first byte skips zero padding, which is harmless because it leads.
    ''' Too short a string makes Asc fail, which is caught and leaves 0.
    ''' </summary>
    Private Function p_lGetLongEmbeddedInStr(ByVal sStr As String, ByRef lOffset As Integer) As Integer

        Dim lTemp As Integer
        Dim sTemp As String

        sTemp = ""

        Try
            p_lGetLongEmbeddedInStr = 0
            sTemp = "&H"
            sTemp = sTemp & Hex$(Asc(Mid$(sStr, lOffset + 3, 1)))
            sTemp = sTemp & Strings.Right("0" & Hex$(Asc(Mid$(sStr, lOffset + 2, 1))), 2)
            sTemp = sTemp & Strings.Right("0" & Hex$(Asc(Mid$(sStr, lOffset + 1, 1))), 2)
            sTemp = sTemp & Strings.Right("0" & Hex$(Asc(Mid$(sStr, lOffset + 0, 1))), 2)
            lTemp = VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(sTemp)
            p_lGetLongEmbeddedInStr = lTemp
        Catch ex As Exception
            Call frmError.Warning("retCatapult20.p_lGetLongEmbeddedInStr", Err.Number, "Oops!")
        End Try

    End Function

    ''' <summary>
    ''' The two-character version of the same read: codes &amp;H34 then &amp;H12 give "&amp;H1234",
    ''' which is passed through lCOMclng and then iCOMcint.
    ''' </summary>
    Private Function p_iGetIntEmbeddedInStr(ByVal sStr As String, ByRef lOffset As Integer) As Short

        Dim iTemp As Short
        Dim sTemp As String

        sTemp = ""

        Try
            p_iGetIntEmbeddedInStr = 0
            sTemp = "&H"
            sTemp = sTemp & Hex$(Asc(Mid$(sStr, lOffset + 1, 1)))
            sTemp = sTemp & Strings.Right("0" & Hex$(Asc(Mid$(sStr, lOffset + 0, 1))), 2)
            iTemp = VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.iCOMcint(VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(sTemp))
            p_iGetIntEmbeddedInStr = iTemp
        Catch ex As Exception
            Call frmError.Warning("retCatapult20.p_iGetIntEmbeddedInStr", Err.Number, "Oops!")
        End Try

    End Function

    ''' <summary>
    ''' Doubles the running value per character, folds it back to 14 bits with bit 0 set when it
    ''' grows past &amp;H3FFF, then XORs in the character code. "AB" gives 65, then 130 Xor 66 =
    ''' 192. An empty string gives 0. The value stays below &amp;H4000 after each step, so doubling
    ''' never overflows. There is no Try.
    ''' </summary>
    Private Function p_lGetCRC(ByVal sData As String) As Integer

        'VB6 WARNING: This method takes a String

        Dim iCount As Integer
        Dim lLength As Integer
        Dim lReturn As Integer

        lLength = Len(sData)
        lReturn = 0
        For iCount = 1 To lLength
            'Shift crc to left 1 bit
            lReturn = lReturn * 2
            'clear bits 14 & 15
            If lReturn > &H3FFF Then
                ' Besides the masking, this also forces bit 0 on.
                lReturn = (lReturn And &H3FFF) Or (&H1)
            End If
            lReturn = lReturn Xor Asc(Mid$(sData, iCount, 1))
        Next iCount
        p_lGetCRC = lReturn

    End Function

    ''' <summary>
    ''' XORs every character code from position 2 on, so the first character is left out; a packet
    ''' of Chr(2) &amp; "AB" gives 65 Xor 66 = 3. Errors are swallowed and return 0.
    ''' </summary>
    Private Function p_lGetIbmEftLrc(ByVal sDataPacket As String) As Integer

        'VB6 WARNING: This method takes a String

        Dim lCalculatedLrc As Integer
        Dim lOffset As Integer
        Dim lUpperOffset As Integer

        Try
            p_lGetIbmEftLrc = 0

            lUpperOffset = Len(sDataPacket)
            lCalculatedLrc = 0
            For lOffset = 2 To lUpperOffset
                lCalculatedLrc = lCalculatedLrc Xor Asc(Mid$(sDataPacket, lOffset, 1))
            Next
            p_lGetIbmEftLrc = lCalculatedLrc
        Catch ex As Exception
        End Try

    End Function

    Private Function p_lGetIbmEftQueueCount() As Integer

        Try
            ' Leaving here returns the function's default of 0, the same value the next line sets.
            If tmPinPad.lIntType = RETAIL_DEVICE.EPPSERVER Then Exit Function
            p_lGetIbmEftQueueCount = 0
            ' The real queue count is used once the version check is done. Until then the
            ' version-check count is reported.
            If bmIbmEftVersionCheckComplete Then
                p_lGetIbmEftQueueCount = lmIbmEftQueueCount
                Exit Function
            End If
            p_lGetIbmEftQueueCount = lmIbmEftVersionCheckQueueCount
        Catch ex As Exception
            Call frmError.Warning("retCatapult20.p_lGetIbmEftQueueCount", Err.Number, "Oops!")
        End Try

    End Function

    'EMV Fallback flow: is fallback allowed for the card's BIN range?
    Private Function p_bEmvFallbackAllowed(ByVal sPan As String) As Boolean

        Dim lIdx As Integer
        Dim sComparison As String

        sComparison = ""

        Try
            p_bEmvFallbackAllowed = False
            ' Appending zeros ensures Left always gets a full BIN length, even for an empty or
            ' short PAN; "4" becomes "4000…" and matches the first VISA row.
            sPan = sPan & StrDup(16, "0")
            ' The first matching row decides the result: "6445…" compares "644" and hits row 3,
            ' while "6011…" hits row 1.
            For lIdx = 1 To lmEmvFallbackListCount
                sComparison = Strings.Left(sPan, omEmvFallbackList(lIdx).lBinLenght)
                If sComparison >= omEmvFallbackList(lIdx).sBinStart And sComparison <= omEmvFallbackList(lIdx).sBinEnd Then
                    p_bEmvFallbackAllowed = omEmvFallbackList(lIdx).bAllowed
                    Exit Function
                End If
            Next
            ' Reached only when no row matches, for example when the table was never built or the
            ' PAN starts with a non-digit.
            p_bEmvFallbackAllowed = True
        Catch ex As Exception
            Call frmError.Warning("retCatapult20.p_bEmvFallbackAllowed", Err.Number, "Oops!")
        End Try

    End Function

    'Will the Card Issuer Signature be required?
    Private Function p_bIfEmvRequiresSignature() As Boolean

        Dim sTerminalVerificationResults As String

        sTerminalVerificationResults = ""

        Try
            p_bIfEmvRequiresSignature = False
            If Not tmPinPad.bEmvSupport Then Exit Function
            If omEmvStr Is Nothing Then Exit Function
            ' Contactless transactions decide from the D1002 value alone and skip the tag check
            ' below.
            If bmEmvContactlessTransaction Then
                If omEmvStr.sGetEmvValue("D1002") = "1" Then
                    p_bIfEmvRequiresSignature = True
                End If
                Exit Function
            End If

            ' The value is left-padded with spaces and cut to its last six characters, so a
            ' shorter value cannot match and only these five codes set True.
            sTerminalVerificationResults = UCase$(Strings.Right(Space(6) & omEmvStr.sGetEmvValue("T9F34"), 6))
            Select Case sTerminalVerificationResults
                Case "1E0300", "1E0000", "5E0300", "5E0000" : p_bIfEmvRequiresSignature = True
                Case "030300" : p_bIfEmvRequiresSignature = True
            End Select
        Catch ex As Exception
            Call frmError.Warning("retCatapult20.p_bIfEmvRequiresSignature", Err.Number, "Oops!")
        End Try

    End Function

    Private Function p_bIfPrintSigLine(ByVal sData As String) As Boolean

        Try
            p_bIfPrintSigLine = False
            ' With SigSuppress on, which is the default, the same data twice in a row returns True
            ' and then False; with it off, every call returns True and nothing is remembered.
            If VisualBasic6_Support.lib_3libbase_clsBaseINI_DefInstance.bINIsysGetPreference("SigSuppress", True) Then
                If sData = smSigLinePrinted Then Exit Function
                smSigLinePrinted = sData
            End If
            p_bIfPrintSigLine = True
        Catch ex As Exception
            Call frmError.Warning("retCatapult20.p_bIfPrintSigLine", Err.Number, "Oops!")
        End Try

    End Function

    Private Function p_bIsBarcodePort(ByRef iPort As Short) As Boolean

        Try
            p_bIsBarcodePort = False
            ' Only barcode entries 1 and 2 are checked, each guarded by UBound; entry 0 and any
            ' entries past 2 are never compared.
            If UBound(tmBarcode) > 0 Then
                If iPort = tmBarcode(1).lPort Then
                    p_bIsBarcodePort = True
                    Exit Function
                End If
            End If
            If UBound(tmBarcode) > 1 Then
                If iPort = tmBarcode(2).lPort Then
                    p_bIsBarcodePort = True
                    Exit Function
                End If
            End If
        Catch ex As Exception
            Call frmError.Warning("retCatapult20.p_bIsBarcodePort", Err.Number, "Oops!")
        End Try

    End Function

    Private Function p_bIsMagstripeError(ByVal sData As String, ByRef sError As String) As Boolean

        Dim lError As Integer
        Dim lLoop As Integer

        ' Entries 1 onward are searched for the first one found inside sData, which is returned in
        ' sError; sError is untouched when nothing matches. There is no Try, so an unallocated
        ' list throws to the caller.
        lError = UBound(smMagstripeErrors)
        p_bIsMagstripeError = True
        For lLoop = 1 To lError
            If InStr(sData, smMagstripeErrors(lLoop)) > 0 Then
                sError = smMagstripeErrors(lLoop)
                Exit Function
            End If
        Next

        p_bIsMagstripeError = False

    End Function

    ' Returns true if the string holds digits only.
    Private Function p_bIsNumeric(ByRef sData As String) As Boolean

        Dim iLen As Integer
        Dim iValue As Short
        Dim iLoop As Integer
        Dim iHigh As Short
        Dim iLow As Short

        ' An empty string returns True, because the loop never runs.
        iLen = Len(sData)
        iLow = CShort(Asc("0"))
        iHigh = CShort(Asc("9"))
        p_bIsNumeric = False
        For iLoop = 1 To iLen
            iValue = Asc(Mid$(sData, iLoop, 1))
            If iValue < iLow Or iValue > iHigh Then Exit Function
        Next

        p_bIsNumeric = True

    End Function

    'Returns true if the transmitter has nothing left to transmit
    Private Function p_bIsTxEmpty(ByRef lPort As Integer) As Boolean

        Dim lLastErr As Integer
        Dim iStatus As Integer

        Try
            p_bIsTxEmpty = False
            ' Bytes still in the driver's output buffer mean the port is not empty, so no status
            ' read is needed.
            If Comm(lPort).OutBufferCount > 0 Then Exit Function

            ' A failed status read warns only once per port, through the bIsTxEmptyWarn flag, and
            ' the lack of a status bit then makes the result False.
            If VisualBasic6_Support.lib_3enum10_clsNativeMethodsKernel32_DefInstance.GetCommModemStatus(Comm(lPort).CommID, iStatus) = 0 Then
                lLastErr = VisualBasic6_Support.lib_3enum10_clsNativeMethodsKernel32_DefInstance.GetLastError()
                If Not (tmCOM(lPort).bIsTxEmptyWarn) Then
                    Call frmError.Warning("retCatapult20.p_bIsTxEmpty", -1, lLastErr & ": Can't get modem status.  Device on COM" & lPort & " will probably not work.")
                    tmCOM(lPort).bIsTxEmptyWarn = True
                End If
            End If

            If (iStatus And MS_TXEMPTY_ON) = 0 Then Exit Function

            p_bIsTxEmpty = True
        Catch ex As Exception
            Call frmError.Warning("retCatapult20.p_bIsTxEmpty", Err.Number, "Oops!")
        End Try

    End Function

End Class
