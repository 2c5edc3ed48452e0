Imports CodeArchitects.VB6Library.VB6Methods
Imports CodeArchitects.VB6Library.VB6VariantMethods
Imports CodeArchitects.VB6Library.VB6ArrayMethods
Imports lib_3enum10
Imports lib_3libbase

Partial Public Class retCatapult20
    Inherits CodeArchitects.VB6Library.VB6UserControl

#Region " Local Variables and Types "
    'local type and memory variable for pin pad messages
    'local type and memory variable for current receipt printer location
    'local type and memory variables for spool IBMEFT response file processing
    'OPOS Pin Pad Track data
#End Region

#Region " Functions "
    Private Function p_sExtractCardNumFromMsg23(ByVal sMsg23 As String) As String
        Dim iPos As Integer
        Dim oStringParse As StringParse
        Dim sData As String = ""

        Try
            ' The result and the track buffers are reset first, so an early exit leaves no card
            ' data from a previous message.
            p_sExtractCardNumFromMsg23 = ""
            smOposPinPadTrack1Data = ""
            smOposPinPadTrack2Data = ""
            smOposPinPadTrack3Data = ""

            'step 1: make sure this is a type 23 (expanded status)
            If InStr(sMsg23, "23.0") <> 2 Then
                Exit Function
            End If

            'step 2: make sure it is long enough to hold the extra stuff.
            If Len6(sMsg23) < 8 Then
                Exit Function
            End If

            ' must use this technique because of parse limitations
            oStringParse = New StringParse
            oStringParse.sSeparator = Chr6(28)
            ' Skips the first five characters and drops the last one; for a 20-character message,
            ' characters 6 to 19 are parsed.
            oStringParse.sFullString = Mid(sMsg23, 6, Len6(sMsg23) - 6)
            If oStringParse.lCount = 1 Then
                ' decode magstripe ....
                sData = oStringParse.sGetSegment(1) & "^"
                If bmPinpadMagstripeWholeTrack Then
                    ' decode it like it is like a msr
                    iPos = InStr(sData, "^")
                    If iPos > 2 Then
                        If Strings.Left(sData, 1) = "A" Or Strings.Left(sData, 1) = "B" Then
                            p_sExtractCardNumFromMsg23 = "%" & sData & "?"
                        Else
                            ' Any other first character is treated as a bare number and wrapped as
                            ' track 2, with the fixed field shown here after "=".
                            p_sExtractCardNumFromMsg23 = ";" & Mid(sData, 1, iPos - 1) & "=491200000000000?"
                        End If
                    End If
                Else
                    ' just the card number
                    iPos = InStr(sData, "^")
                    If iPos > 2 Then
                        If Strings.Left(sData, 1) = "A" Or Strings.Left(sData, 1) = "B" Then
                            ' A leading "A" or "B" is dropped: "B1234^X" gives iPos 6 and the
                            ' number "1234".
                            p_sExtractCardNumFromMsg23 = Mid(sData, 2, iPos - 2)
                        Else
                            p_sExtractCardNumFromMsg23 = Mid(sData, 1, iPos - 1)
                        End If
                    End If
                End If
            Else
                ' With more than one segment, segment 2 is used. It is returned whole between ";"
                ' and "?", or cut at the first "=".
                If bmPinpadMagstripeWholeTrack Then
                    p_sExtractCardNumFromMsg23 = ";" & oStringParse.sGetSegment(2) & "?"
                Else
                    ' Appending "=" keeps the whole segment when it has no "="; an empty segment
                    ' gives iPos 1 and an empty result.
                    sData = oStringParse.sGetSegment(2) & "="
                    iPos = InStr(sData, "=")
                    If iPos > 1 Then
                        p_sExtractCardNumFromMsg23 = Strings.Left(sData, iPos - 1)
                    End If
                End If
            End If
            ' The raw segments are kept for later track reads even when no card number was found.
            smOposPinPadTrack1Data = oStringParse.sGetSegment(1)
            smOposPinPadTrack2Data = oStringParse.sGetSegment(2)
            smOposPinPadTrack3Data = oStringParse.sGetSegment(3)

            oStringParse = Nothing
        Catch ex As Exception
            frmError.Warning("retCatapult20.p_sExtractCardNumFromMsg23", Err.Number, "Oops!")
        End Try
    End Function

    Private Function p_sGetBarcodeEscape(ByVal sDocument As String, ByVal sStore As String) As String

        Dim sCommand            As String
        Dim sReturn             As String = ""
        Dim iReturn             As Integer

        Try
            sCommand = ""

            ' The document is left-padded with spaces or cut to exactly 6 characters, e.g. "123"
            ' becomes "   123".
            If Len6(sDocument) < 6 Then
                sDocument = Space(6 - Len6(sDocument)) & sDocument
            End If
            If Len6(sDocument) > 6 Then
                sDocument = Strings.Left(sDocument, 6)
            End If
            ' An empty store defaults to "1"; longer values keep only their first character.
            If Len6(sStore) < 1 Then sStore = "1"
            If Len6(sStore) > 1 Then sStore = Strings.Left(sStore, 1)
            ' A store code outside 1-9 and A-Z is replaced by its character code as 3 hex digits,
            ' e.g. "0" (code 48) becomes "030". Document plus store is therefore 7 or 9
            ' characters.
            If sStore >= "1" And sStore <= "9" Then
            ElseIf sStore >= "A" And sStore <= "Z" Then
            Else
                sStore = Hex(Asc(Strings.Left(sStore, 1)))
                sStore = Strings.Right("000" & sStore, 3)
            End If

            ' Type 4 printers print the barcode through OPOS here, and the function returns "".
            ' Other types get back an escape sequence for the caller to send; a control language
            ' not listed also gives "".
            Select Case tmRecPtr.lIntType
                Case 4

                    sReturn = "." & sDocument & sStore

                    If tmRecPtr.lBarcodeSymbology = PTR_BCS_Code128_Parsed Then
                        ' Parsed Code 128 data carries a code set prefix, here code set B.
                        sReturn = "{B" & sReturn
                    End If

                    'execute the command
                    OPOSPrinter.MapMode = tmRecPtr.lBarcodeMapMode
                    p_FlushPtrSpool()
                    iReturn = OPOSPrinter.PrintBarCode(PTR_S_RECEIPT, sReturn, tmRecPtr.lBarcodeSymbology, tmRecPtr.lBarcodeHeight, tmRecPtr.lBarcodeWidth, -2, -11)
                    If iReturn <> OPOS_SUCCESS Then
                        p_OposPrinterError(OPOSPrinter.ResultCode, OPOSPrinter.ResultCodeExtended)
                    End If

                Case Else

                    Select Case tmRecPtr.sControlLanguage
                        Case "EpsonESCPOS", "EpsonESCPOS_H6000"

                            'this generates a barcode rather than an OPOS control
                            'inquiry command
                            sReturn = sDocument & sStore
                            If Len6(sReturn) > 14 Then sReturn = Strings.Left(sReturn, 14)

                            ' ESC a 1 centers the barcode, GS h sets its height to 40 dots and GS
                            ' w the module width to 2. ESC a 0 restores left alignment afterwards.
                            sCommand = Chr(&H1B) & "a1"
                            sCommand = sCommand & Chr6(&H1D) & "h" & Chr(40)
                            sCommand = sCommand & Chr6(&H1D) & "w" & Chr(2)
                            ' The length byte counts the two-byte code set prefix (character 123
                            ' then "B"), the "." and the data. With a 6-character document and a
                            ' 1-character store it is 6 + 1 + 3 = 10, and 12 for a 3-character
                            ' store.
                            sCommand = sCommand & Chr6(&H1D) & "k" & "I" & Chr6(Len6(sDocument) + Len6(sStore) + 3) _
                                       & Chr6(PTR_BCS_Code128_Parsed) & Chr6(&H42) _
                                       & "." & sDocument & sStore
                            sCommand = sCommand & Chr(&H1B) & "a0"

                        Case "PcOS"

                            'this generates a barcode rather than an OPOS control
                            'inquiry command
                            sReturn = "." & sDocument & sStore
                            If Len6(sReturn) > 14 Then sReturn = Strings.Left(sReturn, 14)

                            'sCommand defines the symbol parameters
                            sCommand = Chr6(&H1B) & Chr6(&H19) & "B" & Chr(2)
                            sCommand = sCommand & Chr6(&H1B) & Chr6(&H19) & "J" & Chr(1)

                            'sCommand and sReturn define the symbol data itself
                            sCommand = sCommand & Chr6(&H1B) & "b" & Chr(2) & Chr(135) & sReturn & Chr(&H3)

                        Case "StarSCP700"

                            'this generates a barcode rather than an OPOS control
                            'inquiry command
                            sReturn = "." & sDocument & sStore
                            If Len6(sReturn) > 14 Then sReturn = Strings.Left(sReturn, 14)

                            'sCommand and sReturn define the symbol data itself
                            sCommand = Space(10) & Chr6(&H1B) _
                                       & "b6128" & sReturn & Chr6(&H1E)

                    End Select

            End Select

        Catch ex As Exception
            frmError.Warning("retCatapult20.p_sGetBarcodeEscape", Err.Number, "Oops!")
        End Try

        p_sGetBarcodeEscape = sCommand

    End Function

    Private Function p_sGetBarcodeEscape2(ByVal sBarcodeData As String) As String

        Dim sCommand            As String
        Dim iReturn             As Integer

        Try
            sCommand = ""

            Select Case tmRecPtr.lIntType
                Case 4

                    If tmRecPtr.lBarcodeSymbology = PTR_BCS_Code128_Parsed Then
                        sBarcodeData = "{B" & sBarcodeData
                    End If

                    'execute the command
                    OPOSPrinter.MapMode = tmRecPtr.lBarcodeMapMode
                    p_FlushPtrSpool()
                    iReturn = OPOSPrinter.PrintBarCode(PTR_S_RECEIPT, sBarcodeData, tmRecPtr.lBarcodeSymbology, tmRecPtr.lBarcodeHeight, tmRecPtr.lBarcodeWidth, -2, -11)
                    If iReturn <> OPOS_SUCCESS Then
                        p_OposPrinterError(OPOSPrinter.ResultCode, OPOSPrinter.ResultCodeExtended)
                    End If

                Case Else

                    ' As in p_sGetBarcodeEscape, type 4 prints at once and returns "". Among other
                    ' languages only ESC/POS yields a command, and the data is used unchanged.
                    Select Case tmRecPtr.sControlLanguage
                        Case "EpsonESCPOS", "EpsonESCPOS_H6000"

                            'this generates a barcode rather than an OPOS control
                            'inquiry command
                            sCommand = Chr(&H1B) & "a1"
                            sCommand = sCommand & Chr6(&H1D) & "h" & Chr(40)
                            sCommand = sCommand & Chr6(&H1D) & "w" & Chr(2)
                            ' The length byte counts the two-byte code set prefix plus the data,
                            ' e.g. "12345" gives 5 + 2 = 7.
                            sCommand = sCommand & Chr6(&H1D) & "k" & "I" & Chr6(Len6(sBarcodeData) + 2) _
                                       & Chr6(PTR_BCS_Code128_Parsed) & Chr6(&H42) _
                                       & sBarcodeData
                            sCommand = sCommand & Chr(&H1B) & "a0"

                    End Select

            End Select

        Catch ex As Exception
            frmError.Warning("retCatapult20.p_sGetBarcodeEscape2", Err.Number, "Oops!")
        End Try

        p_sGetBarcodeEscape2 = sCommand

    End Function

    Private Function p_sGetBotString(ByVal sData As String) As String
        'this function scans the BOT string array for an element
        'associated with the input transaction and report type.
        'it is modelled after the other locating functions within
        'SPOOLHND.BAS and POSHND.BAS. it might be that it would be
        'more efficient to parse all codes into an integer variable
        'on printer INI load and then to simply store it in the
        'object to display.

        Dim i As Integer
        Dim iTransType As Integer
        Dim iReceiptType As Integer
        Dim iReturn As Integer
        Dim sReturn As String
        Dim oSp As StringParse

        Try
            sReturn = ""

            oSp = New StringParse

            'find the trans/rept codes
            oSp.sFullString = Mid(sData, 6)
            ' The codes are read from the sixth character of sData on: segment 1 is the
            ' transaction type, segment 2 the receipt type.
            iTransType = oSp.lGetSegment(1)
            iReceiptType = oSp.lGetSegment(2)

            ' Lookup order is exact trans and receipt type, then the trans type with receipt type
            ' 0, then trans type 0 with the receipt type, then 0 and 0; 0 means "all". The first
            ' match in index order wins, element 0 is never searched, and no match gives "".
            iReturn = UBound6(tmBotStrings, 1)

            'try for a BOT element with the specific trans and report types
            For i = 1 To iReturn
                If tmBotStrings(i).lTransType = iTransType And tmBotStrings(i).lReceiptType = iReceiptType Then
                    sReturn = tmBotStrings(i).sText
                    GoTo Exit_p_sGetBotString
                End If
            Next i

            iReturn = UBound6(tmBotStrings, 1)

            'there isn't an element with the trans and report types. look for
            'an element with the trans type and the all report type
            For i = 1 To iReturn
                If tmBotStrings(i).lTransType = iTransType And tmBotStrings(i).lReceiptType = 0 Then
                    sReturn = tmBotStrings(i).sText
                    GoTo Exit_p_sGetBotString
                End If
            Next i

            'there isn't an element with the trans type. look for an
            'element with the all trans type and the rept type
            For i = 1 To iReturn
                If tmBotStrings(i).lTransType = 0 And tmBotStrings(i).lReceiptType = iReceiptType Then
                    sReturn = tmBotStrings(i).sText
                    GoTo Exit_p_sGetBotString
                End If
            Next i

            iReturn = UBound6(tmBotStrings, 1)

            'there isn't an element with the specific transaction or specific report.
            'look for an element with the all transaction or all report
            For i = 1 To iReturn
                If tmBotStrings(i).lTransType = 0 And tmBotStrings(i).lReceiptType = 0 Then
                    sReturn = tmBotStrings(i).sText
                    GoTo Exit_p_sGetBotString
                End If
            Next i

        Catch ex As Exception
            frmError.Warning("retCatapult20.p_sGetBotString", Err.Number, "Oops!")
        End Try

Exit_p_sGetBotString:

        p_sGetBotString = sReturn

    End Function

    Private Function p_sGetEotString(ByVal sData As String) As String
        'this function scans the EOT string array for an element
        'associated with the input transaction and report type.
        'it is modelled after the other locating functions within
        'SPOOLHND.BAS and POSHND.BAS. it might be that it would be
        'more efficient to parse all codes into an integer variable
        'on printer INI load and then to simply store it in the
        'object to display.

        Dim i As Integer
        Dim iTransType As Integer
        Dim iReceiptType As Integer
        Dim iReturn As Integer
        Dim sReturn As String
        Dim oSp As StringParse

        Try
            sReturn = ""

            oSp = New StringParse

            'find the trans/rept codes
            oSp.sFullString = Mid(sData, 6)
            iTransType = oSp.lGetSegment(1)
            iReceiptType = oSp.lGetSegment(2)

            ' Same four-step lookup as p_sGetBotString, on the EOT table.
            iReturn = UBound6(tmEotStrings, 1)

            'try for an EOT element with the specific trans and report types
            For i = 1 To iReturn
                If tmEotStrings(i).lTransType = iTransType And tmEotStrings(i).lReceiptType = iReceiptType Then
                    sReturn = tmEotStrings(i).sText
                    GoTo Exit_p_sGetEotString
                End If
            Next i

            iReturn = UBound6(tmEotStrings, 1)

            'there isn't an element with the trans and report types. look for
            'an element with the trans type and the all report type
            For i = 1 To iReturn
                If tmEotStrings(i).lTransType = iTransType And tmEotStrings(i).lReceiptType = 0 Then
                    sReturn = tmEotStrings(i).sText
                    GoTo Exit_p_sGetEotString
                End If
            Next i

            'there isn't an element with the trans type. look for an
            'element with the all trans type and the rept type
            For i = 1 To iReturn
                If tmEotStrings(i).lTransType = 0 And tmEotStrings(i).lReceiptType = iReceiptType Then
                    sReturn = tmEotStrings(i).sText
                    GoTo Exit_p_sGetEotString
                End If
            Next i

            iReturn = UBound6(tmEotStrings, 1)

            'there isn't an element with the specific transaction or specific report.
            'look for an element with the all transaction or all report
            For i = 1 To iReturn
                If tmEotStrings(i).lTransType = 0 And tmEotStrings(i).lReceiptType = 0 Then
                    sReturn = tmEotStrings(i).sText
                    GoTo Exit_p_sGetEotString
                End If
            Next i

        Catch ex As Exception
            frmError.Warning("retCatapult20.p_sGetEotString", Err.Number, "Oops!")
        End Try

Exit_p_sGetEotString:

        p_sGetEotString = sReturn

    End Function

    Private Function p_sGetHexEquivalent(ByVal sData As String) As String

        Dim iChr As Integer
        Dim iLen As Integer
        Dim iPos As Integer
        Dim sReturn As String

        Try
            sReturn = ""
            iLen = Len6(sData)
            For iPos = 1 To iLen
                iChr = Asc(Mid(sData, iPos, 1))
                ' Each character becomes one bracketed hex code, e.g. "A1" gives "[&H41][&H31]".
                sReturn = sReturn & "[&H" & Hex(iChr) & "]"
            Next iPos
        Catch ex As Exception
            frmError.Warning("retCatapult20.p_sGetHexEquivalent", Err.Number, "Oops!")
        End Try

        p_sGetHexEquivalent = sReturn

    End Function

    Private Function p_sGetIbmEftMessage() As String

        Dim iIndex          As Integer
        Dim sMsg            As String

        Try
            sMsg = ""

            ' Type 4 pin pads get no message from these queues; the result is "".
            If tmPinPad.lIntType = 4 Then
            Else
                ' Until the version check completes only the version check queue is read, and the
                ' main queue waits.
                If bmIbmEftVersionCheckComplete Then
                    If lmIbmEftQueueCount <> 0 Then
                        ' p_sGetIbmEftMessage reads the unread messages as the last
                        ' lmIbmEftQueueCount entries and returns the oldest of them: with UBound 5
                        ' and a count of 2, entry 4. Counts are not changed here, so repeated
                        ' calls return the same message.
                        iIndex = UBound6(tmIbmEftQueue, 1) - lmIbmEftQueueCount + 1
                        sMsg = tmIbmEftQueue(iIndex).sData
                    End If
                Else
                    If lmIbmEftVersionCheckQueueCount <> 0 Then
                        iIndex = UBound6(smIbmEftVersionCheckQueue, 1) - lmIbmEftVersionCheckQueueCount + 1
                        sMsg = smIbmEftVersionCheckQueue(iIndex)
                    End If
                End If
            End If
        Catch ex As Exception
            frmError.Warning("retCatapult20.p_sGetIbmEftMessage", Err.Number, "Oops!")
        End Try

        p_sGetIbmEftMessage = sMsg

    End Function

    Private Function p_sGetCodedSequence(ByRef sCodedString As String) As String
        'this function returns the input string after substituting
        'the comma separated numbers in the input string with the
        'characters of those character codes
        '
        'example:
        '    input:    "65,66"
        '    return:   "AB"

        Dim oSp As StringParse
        Dim iTmp As Integer
        Dim iCount As Integer
        Dim sRet As String

        ' There is no error handler here, so any error from parsing or Chr6 reaches the caller.
        ' The input is not changed despite ByRef.
        oSp = New StringParse
        sRet = ""
        oSp.sSeparator = ","
        oSp.sFullString = sCodedString
        iCount = oSp.lCount
        For iTmp = 1 To iCount
            sRet = sRet & Chr6(oSp.lGetSegment(iTmp))
        Next iTmp

        p_sGetCodedSequence = sRet

    End Function

    Private Function p_sGetLogFileName() As String

        Dim iTemp As Integer
        Dim sTemp As String = ""
        Dim sDir As String = ""

        Try
            p_sGetLogFileName = ""

            'get the temp directory
            sDir = VisualBasic6_Support.lib_3libbase_clsBaseINI_DefInstance.sINIsysGetDirectory(VisualBasic6_Support.lib_3enum10_clsINIconst_DefInstance.sgINIDIR_TEMP(), False, False)
            ' A trailing backslash is added so the file name joins the directory as a path.
            If Strings.Right(sDir, 1) <> "\" Then sDir = sDir & "\"

            'search the temp directory for the first PAC#.log that
            'does not exist yet, from PAC1.log up to PAC9000.log
            For iTemp = 1 To 9000
                sTemp = sDir & "PAC" & iTemp & ".log"
                If VisualBasic6_Support.lib_3libbase_clsBaseFILE_DefInstance.bCOMfileExists(sTemp) Then
                Else
                    GoTo GOT_NEXT_FILENAME
                End If
            Next iTemp

            'no filename found, return a blank string
            sTemp = ""

        Catch ex As Exception

            Dim iERROR_NUMBER As Short

            iERROR_NUMBER = Err.Number

        End Try

GOT_NEXT_FILENAME:

        p_sGetLogFileName = sTemp

    End Function

    Private Function p_sGetStrFromByteArray(ByRef xByteArray() As Byte) As String

        Dim i As Integer
        Dim sRet As String

        Try
            sRet = ""
            ' One character per byte, from index 0 to the upper bound.
            For i = 0 To UBound6(xByteArray, 1)
                sRet = sRet & Chr6(xByteArray(i))
            Next i
        Catch ex As Exception
            frmError.Warning("retCatapult20.p_sGetStrFromByteArray", Err.Number, "Oops!")
        End Try

        p_sGetStrFromByteArray = sRet

    End Function

    Private Function p_sGetTopazOPOSsignature() As String
        ' Purpose : This function returns a string of bytes that represent
        ' the signature points from the signature capture device.
        ' The device returns the points in INTs (2 bytes).
        ' Signature coordinates are stored as:
        '   byte 1  low 8 bits of the x coordinate
        '   byte 2  high 8 bits of the x coordinate
        '   byte 3  low 8 bits of the y coordinate
        '   byte 4  high 8 bits of the y coordinate

        Dim i As Integer
        Dim iTotalPoints As Integer
        Dim iPointHigh As Integer
        Dim iPointLow As Integer
        Dim iPoint As Integer
        Dim sSigCoordinates As String = ""
        Dim sPoint1 As String = ""
        Dim sRet As String

        Try
            sRet = ""

            'get the total number of points.
            iTotalPoints = SigPlus1.GetOposTotalPoints()

            SigPlus1.GetOposPointArray(sSigCoordinates)

            sPoint1 = ""
            ' If the device string holds fewer than 2 × iTotalPoints characters, AscW fails on the
            ' empty Mid and the whole result is an empty string.
            For i = 1 To iTotalPoints
                ' Each point takes two characters of the coordinate string, x then y. Each
                ' character becomes a low and a high byte, so the result is 4 × iTotalPoints
                ' characters; e.g. x = 300 gives 44 then 1.
                iPoint = AscW(Mid(sSigCoordinates, ((i - 1) * 2) + 1, 1))
                If iPoint = -1 Then
                    iPointLow = 255
                    iPointHigh = 255
                Else
                    iPointLow = iPoint Mod 256
                    iPointHigh = iPoint \ 256
                End If
                sPoint1 = sPoint1 & Chr6(iPointLow) & Chr6(iPointHigh)
                iPoint = AscW(Mid(sSigCoordinates, ((i - 1) * 2) + 2, 1))
                If iPoint = -1 Then
                    iPointLow = 255
                    iPointHigh = 255
                Else
                    iPointLow = iPoint Mod 256
                    iPointHigh = iPoint \ 256
                End If
                sPoint1 = sPoint1 & Chr6(iPointLow) & Chr6(iPointHigh)
            Next i

            sRet = sPoint1
        Catch ex As Exception
            frmError.Warning("retCatapult20.p_sGetTopazOPOSsignature", Err.Number, "Oops!")
        End Try

        p_sGetTopazOPOSsignature = sRet

    End Function
#End Region

End Class
