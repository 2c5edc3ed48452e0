Imports RalmeVia.lib_3enum10.ModuleConst
Imports RalmeVia.lib_3enum10.clsINTconst
Imports RalmeVia.lib_3enum10.clsINIconst
Imports RalmeVia.lib_3enum10.clsDATconst
Imports RalmeVia.lib_3enum10.clsRETINIconst
Imports RalmeVia.lib_3enum10.clsSTRconst
Imports RalmeVia.lib_3enum10.clsWINBMPconstFILE
Imports RalmeVia.lib_3enum10.clsFAXTXLOGconst
Imports RalmeVia.lib_3enum10.clsWINBMPconst
Imports RalmeVia.lib_3enum10.clsOPOSconst
Imports RalmeVia.lib_3enum10.clsLOGconst
Imports RalmeVia.lib_3enum10.clsBARconst

Imports RalmeVia.lib_3libbase.clsBaseARR
Imports RalmeVia.lib_3libbase.clsBaseCONV
Imports RalmeVia.lib_3libbase.clsBaseCOM
Imports RalmeVia.lib_3libbase.clsBaseDATE
Imports RalmeVia.lib_3libbase.clsBaseDIR
Imports RalmeVia.lib_3libbase.clsBaseINI
Imports RalmeVia.lib_3libbase.clsBaseFILE
Imports RalmeVia.lib_3libbase.clsBaseNUM
Imports RalmeVia.lib_3libbase.clsBaseSTR
Imports RalmeVia.lib_3libbase.clsRETINI
Imports RalmeVia.lib_3libbase.clsBaseRET

Imports CodeArchitects.VB6Library
Imports CodeArchitects.VB6Library.VB6Methods
Imports CodeArchitects.VB6Library.VB6VariantMethods


Partial Public Class retCatapult20
    Inherits CodeArchitects.VB6Library.VB6UserControl

    '##MODULE_ID(retCatapult20)
    '##MODULE_NAME("retCatapult20")
    '##MODULE_DATE("20140612")
    '##MODULE_REL_NO("27.1013.64.0")


#Region "Const"

#End Region 'Const

#Region "Private Properties"

#End Region 'Private Properties

#Region "Private Functions"

    ''' <summary>
    ''' To help logging IBM EFT level-2  communication to printlayout file.
    ''' </summary>
    Private Function p_sIbmEftFormatForLog(ByRef sPacket As String) As String

        ' Makes a packet readable in the log: each character below ASCII 32 is replaced by
        ' "[0x<hex>]" without zero padding, e.g. Chr(2) becomes "[0x2]" and Chr(28) becomes
        ' "[0x1C]". All other characters are copied as they are, and an empty packet gives an
        ' empty string.
        Dim sReturn As String
        Dim i As Integer
        Dim c As Integer
        Dim s As String = ""

        Try
            sReturn = ""

            c = Len6(sPacket)
            For i = 1 To c
                s = Mid(sPacket, i, 1)
                If Asc(s) < 32 Then
                    sReturn &= "[0x" & Hex(Asc(s)) & "]"
                Else
                    sReturn &= s
                End If
            Next i

        Catch ex As Exception
            frmError.Warning("retCatapult20.p_sIbmEftFormatForLog", Err.Number, "Oops!")

        End Try

        Return (sReturn)

    End Function

    ''' <summary>
    ''' Prints a named receipt graphic through the OPOS printer object and always returns an empty
    ''' string, because its output goes straight to the device or to p_RecPtrQueue rather than back
    ''' to the caller. Nothing is printed unless three gates pass in order: the interface type is 4,
    ''' the printer reports bitmap capability, and the INI entry "&lt;name&gt;|Enabled" for the
    ''' receipt printer reads as true.
    ''' </summary>
    Private Function p_sOposGraphicPrint(ByVal sGraphicName As String) As String

        Dim sReturn As String
        Dim i As Integer
        Dim n As Integer
        Dim sTmp1 As String
        Dim sTmp2 As String

        Dim sFilename As String = ""
        sTmp1 = ""
        sTmp2 = ""

        Try
            sReturn = ""

            If tmRecPtr.lIntType <> 4 Then Exit Try
            If OPOSPrinter.CapRecBitmap = False Then Exit Try

            If Not lib_3libbase_clsBaseCOM_DefInstance.bCOMcbool(lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_DEV_RECPTR(), (sGraphicName & "|Enabled"), False)) Then Exit Try

            ' With graphic download set, the logo is taken to be stored in the printer already and
            ' is called up by command; otherwise the .bmp file is sent with each print.
            If tmRecPtr.bGraphicDownload Then
                If tmRecPtr.sControlLanguage = "EpsonESCPOS" Or tmRecPtr.sControlLanguage = "EpsonESCPOS_H6000" Then
                    ' ESC a n is the ESC/POS justification command: n=1 centres the lines that
                    ' follow, and the sequence ends with ESC a 0 to go back to left alignment
                    ' before normal text resumes.
                    sTmp2 = Chr(27) & "a" & Chr(1)
                    If sGraphicName = "ReceiptLogo1" Then
                        sTmp2 = sTmp2 & Chr(0)
                    Else
                        sTmp2 = sTmp2 & Chr(0)
                    End If
                    sTmp2 = sTmp2 & Chr(13) & Chr(10) & Chr(13) & Chr(10)
                    sTmp2 = sTmp2 & Chr(27) & "a" & Chr(0)
                    ' Station 2 is the OPOS receipt station. The raw bytes are wrapped in the OPOS
                    ' "ESC|<count>E" pass-through escape, so the count must equal Len6 of the
                    ' payload or the service object would split the data wrongly.
                    i = OPOSPrinter.PrintNormal(2, Chr(27) & "|" & Len6(sTmp2) & "E" & sTmp2)
                    If (i <> 0) Then
                        p_OposPrinterError(OPOSPrinter.ResultCode, OPOSPrinter.ResultCodeExtended)
                    End If
                Else
                    ' Only ReceiptLogo1 and ReceiptLogo2 map to stored bitmap numbers 1 and 2; any
                    ' other name prints nothing.
                    If sGraphicName = "ReceiptLogo2" Then
                        n = 2
                    ElseIf sGraphicName = "ReceiptLogo1" Then
                        n = 1
                    Else
                        Exit Try
                    End If
                    ' A CRLF and then the OPOS "ESC|<n>B" escape, which prints stored bitmap n,
                    ' are queued instead of being printed directly.
                    p_RecPtrQueue(Chr(13) & Chr(10) & Chr(27) & "|" & CStr(n) & "B")
                End If
            Else
                ' The bitmap file is named after the graphic, e.g. "ReceiptLogo1" becomes
                ' ReceiptLogo1.bmp in the configured logos directory.
                sFilename = lib_3libbase_clsBaseFILE_DefInstance.sCOMfileAddPath(lib_3libbase_clsBaseINI_DefInstance.sINIsysGetDirectory(lib_3enum10_clsINIconst_DefInstance.sgINIDIR_LOGOS(), False, False), (sGraphicName & ".bmp"), "\", False)
                If Not lib_3libbase_clsBaseFILE_DefInstance.bCOMfileExists(sFilename) Then
                    frmError.Warning("3ret20.p_sRecPtrGraphicPrint", -1, sFilename & ": file not found")
                End If
                ' The arguments are the receipt station, the OPOS as-is width (-11) and centred
                ' alignment (-2); a non-zero result is passed to the printer error handler with
                ' the result codes.
                i = OPOSPrinter.PrintBitmap(2, sFilename, -11, -2)

                If (i <> 0) Then
                    p_OposPrinterError(OPOSPrinter.ResultCode, OPOSPrinter.ResultCodeExtended)
                End If
            End If

        Catch ex As Exception
            frmError.Warning("retCatapult20.p_sOposGraphicPrint", Err.Number, "Oops!")

        End Try

        Return (sReturn)

    End Function

    ''' <returns>String</returns>
    Private Function p_sOposPinPadFormatDollar(ByRef dValue As Double) As String

        ' Converts an amount held in cents to a dollar string with exactly two decimals and no
        ' thousands separator, e.g. 12345 gives "123.45" and 5 gives "0.05".
        Dim sReturn As String

        Try
            sReturn = ""

            sReturn = Format6((dValue / 100), "#########0.00")


        Catch ex As Exception
            frmError.Warning("retCatapult20.p_sOposPinPadFormatDollar", Err.Number, "Oops!")

        End Try

        Return (sReturn)

    End Function

    ' 2001/9/30 
    Private Function p_sPcOSgraphicPrint(ByRef sGraphicName As String) As String

        ' Builds the PcOS receipt-printer escape strings for a logo and returns them for the
        ' caller to send. It returns an empty string if the INI Enabled flag for the graphic is
        ' false or if the control language is not PcOS.
        Dim sReturn As String

        Try
            sReturn = ""

            If Not lib_3libbase_clsBaseCOM_DefInstance.bCOMcbool(lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_DEV_RECPTR(), (sGraphicName & "|Enabled"), False)) Then Exit Try
            If tmRecPtr.sControlLanguage <> "PcOS" Then Exit Try

            Select Case sGraphicName

                ' Signature falls through with no bytes, so it yields an empty string, as does any
                ' name not listed.
                Case "Signature" '2002/07/05

                Case "ReceiptLogo1" ' 1.40.15
                    'Start FramePrint Top Release 1.43.39
                    sReturn = sReturn & Chr6(27) & "]"
                    sReturn = sReturn & Chr6(27) & "]"
                    sReturn = sReturn & Chr6(27) & "]"
                    sReturn = sReturn & Chr6(27) & "]"
                    ' Each sequence ends with a NUL byte, which acts as the terminator of the name
                    ' passed after ESC 31.
                    sReturn = sReturn & Chr6(27) & Chr6(31) & "jdoe0" & Chr(0)
                    'End FramePrint Top Release 1.43.39

                Case "ReceiptLogo2" ' 1.40.15
                    'Start FramePrint Bottom Release 1.43.39
                    sReturn = sReturn & Chr6(27) & Chr6(31) & "jdoebot0" & Chr(0)
                    'End FramePrint Bottom Release 1.43.39
            End Select

        Catch ex As Exception
            frmError.Warning("retCatapult20.p_sPcOSgraphicPrint", Err.Number, "Oops!")

        End Try

        Return (sReturn)

    End Function

    '2001/06/05
    Private Function p_sRecPtrGraphicPrint(ByVal sGraphicName As String) As String

        ' Routes a graphic request to the builder for the active receipt-printer control language
        ' and returns whatever byte string that builder produces. An empty string comes back for
        ' unlisted languages, on disabled graphics, or when a bitmap cannot be loaded.
        Dim sReturn As String
        Dim oBitmap As P_MY_BITMAP_T
        Dim sFilename As String = ""
        sReturn = ""

        Try
            sReturn = ""

            ' Epson printers on interface type 4 skip the OPOS bitmap path and fall through to the
            ' ESC/POS builder below; every other type-4 printer is handled entirely by OPOS.
            If (tmRecPtr.lIntType = 4) And (tmRecPtr.sControlLanguage <> "EpsonESCPOS") And (tmRecPtr.sControlLanguage <> "EpsonESCPOS_H6000") Then
                sReturn = p_sOposGraphicPrint(sGraphicName)
                Exit Try
            End If
            Select Case tmRecPtr.sControlLanguage

                Case "PcOS"
                    sReturn = p_sPcOSgraphicPrint(sGraphicName)

                Case "EpsonESCPOS", "EpsonESCPOS_H6000"
                    sReturn = p_sESCPOSgraphicPrint(sGraphicName)

                Case "StarSCP700"
                    sFilename = lib_3libbase_clsBaseFILE_DefInstance.sCOMfileAddPath(lib_3libbase_clsBaseINI_DefInstance.sINIsysGetDirectory(lib_3enum10_clsINIconst_DefInstance.sgINIDIR_LOGOS(), False, False), (sGraphicName & ".bmp"), "\", False)
                    ' The Star path reads the .bmp into memory itself; if loading fails the result
                    ' stays empty and nothing is printed.
                    If p_bLoadBitmapFileIntoMemory(sGraphicName, sFilename, oBitmap) Then
                        sReturn = p_sStarSCP700graphicsPrint(oBitmap)
                    End If

            End Select

        Catch ex As Exception
            frmError.Warning("retCatapult20.p_sRecPtrGraphicPrint", Err.Number, "Oops!")

        End Try

        Return (sReturn)

    End Function

    ''' <summary>
    ''' Serialiseer een Integer naar een string, LSB eerst.
    ''' </summary>
    ''' <returns>String</returns>
    Private Function p_sSerializeInt(ByVal iVal As Short) As String

        Dim sTmp1 As String

        ' Hex of a Short gives up to four digits, and two's complement for negatives, so padding
        ' to four keeps the byte split fixed. E.g. 300 gives "012C", which is emitted as &H2C then
        ' &H01.
        sTmp1 = Strings.Right("0000" & Hex(iVal), 4)
        p_sSerializeInt = ""

        ' The low byte comes first (little-endian), as printer command length fields expect.
        Return Chr6("&H" & Mid(sTmp1, 3, 2)) & Chr6("&H" & Mid(sTmp1, 1, 2))

        frmError.Warning("retCatapult20.p_sSerializeInt", Err.Number, "Oops!")
        Resume L1
L1:
    End Function

    ''' <summary>
    ''' Serialiseer een Long Integer naar een string, LSB eerst.
    ''' </summary>
    ''' <returns>String</returns>
    Private Function p_sSerializeLong(ByVal lVal As Integer) As String

        Dim sTmp1 As String

        ' Same scheme over eight hex digits, e.g. 70000 gives "00011170", emitted as the bytes
        ' &H70, &H11, &H01, &H00.
        sTmp1 = Strings.Right("00000000" & Hex(lVal), 8)
        p_sSerializeLong = ""

        Return Chr6("&H" & Mid(sTmp1, 7, 2)) & Chr6("&H" & Mid(sTmp1, 5, 2)) & Chr6("&H" & Mid(sTmp1, 3, 2)) & Chr6("&H" & Mid(sTmp1, 1, 2))

        frmError.Warning("retCatapult20.p_sSerializeLong", Err.Number, "Oops!")
        Resume L1
L1:
    End Function

    ''' <summary>
    ''' Crunches a string to remove all double whitespaces.
    ''' </summary>
    ''' <param name="sMsg"></param>
    ''' <returns>String.</returns>
    Private Function p_sSquishPinPadCustDispMsg(ByVal sMsg As String) As String

        ' Trims the message and then collapses every run of spaces to a single space, e.g. "  a
        ' b  " becomes "a b". Only the space character counts: tabs and other whitespace are
        ' copied unchanged.
        Dim sReturn As String
        Dim bFound As Boolean
        Dim i As Integer
        Dim l As Integer
        Dim s As String = ""

        Try
            sReturn = ""
            bFound = False
            sMsg = Trim(sMsg)
            l = Len6(sMsg)
            For i = 1 To l
                s = Mid(sMsg, i, 1)
                If s = " " Then
                    ' bFound records that the previous character was a space, so only the first
                    ' space of a run is kept; any non-space resets it.
                    If bFound = False Then
                        sReturn = sReturn & s
                        bFound = True
                    End If
                Else
                    sReturn = sReturn & s
                    bFound = False
                End If
            Next i

        Catch ex As Exception
            frmError.Warning("retCatapult20.p_sSquishPinPadCustDispMsg", Err.Number, "Oops!")

        End Try

        Return (sReturn)

    End Function

    ''' <summary>
    ''' Assembles the escape sequence for a Bitmap.
    ''' </summary>
    ''' <param name="oBitmap"></param>
    ''' <returns>String.</returns>
    ''' <remarks>
    '''     ESC X n1 n2 [data]
    '''     Parameters     n1 + n2 * 256 = number of columns to be printed (the minimum value for n1 is 0 and maximum is 127. The value for n2 is 0 or 1)
    '''                    data = data to be printed that may be dot-density-converted
    '''     Format         ASCII ESC X n1 n2 [data]
    '''     Hex            1B 58 n1 n2 data
    '''     Decimal        27 88 n1 n2 [data]
    '''  Prints dot-density-converted data. The data sequence is [data]. Once the data area is reached, any byte (either 00 Hex to FF Hex is read as bit image data
    '''  and printed.
    '''  The number of bytes to be read as [data] is specified by n1 + n2 * 256. If the specification is greater than the line length of the printer (the number of 
    ''' dots in one line), data for one line is printed.
    '''  When [data] is specified for n1 + n2 * 256 bytes, the command execution is terminated in printing [Image Data] for one line. A line feed is executed when
    '''  the next [data] is transmitted.
    ''' 
    '''The number of bytes to be printed for one line of [data] varies depending on the model. For details, see ESC *.
    ''' </remarks>
    Private Function p_sStarSCP700graphicsPrint(ByRef oBitmap As P_MY_BITMAP_T) As String

        ' Renders the bitmap as Star bit-image commands in horizontal bands 24 rows tall, from the
        ' top row (y0 = height) downward. Each column of a band becomes three bytes, and the whole
        ' command string is returned for the caller to send.
        Dim sReturn As String
        Dim i As Integer
        Dim x As Integer
        Dim y As Integer
        Dim y0 As Integer
        Dim s As String = ""

        Try
            sReturn = ""
            If tmRecPtr.sControlLanguage <> "StarSCP700" Then Exit Try

            ' y0 is the highest row index of the current band; the band covers rows y0-23 through
            ' y0.
            y0 = oBitmap.oBMIH.lBiHeight

            ' print graphic block
            s = ""
            ' Bands continue while y0 is positive. E.g. a height of 50 gives bands at y0 = 50, 26
            ' and 2, and the last band asks for rows below 1.
            While y0 > 0

                ' setup the right line length
                x = 1
                ' The width is cut into chunks because one ESC X command carries at most 127
                ' columns (n2 stays 0 here). E.g. width 200 gives a 127-column command for columns
                ' 1-127 and then a 73-column command for columns 128-200.
                While (x <= oBitmap.oBMIH.lBiWidth)
                    i = oBitmap.oBMIH.lBiWidth - x + 1
                    If (i > 127) Then i = 127
                    s = s & Chr6(27) & "X" & Chr6(i Mod 256) & Chr6(i \ 256) ' n1 n2
                    ' copy the bit image data that now fits
                    i = x + i - 1

                    ' The For loop reuses x as its counter, so when it finishes x is i+1 and the
                    ' surrounding While picks up at the next chunk's first column.
                    For x = x To i
                        '########## 1st ########

                        y = 0
                        ' Each byte packs eight vertically adjacent pixels, with the top row of
                        ' the group as bit 0 and the lowest (y0) as bit 128. E.g. if only rows
                        ' y0-7 and y0 are set, the byte is 1+128=129.
                        If p_lGetInBitMapBit(oBitmap, y0 - 7, x, 1) Then
                            y = y + 1
                        End If

                        If p_lGetInBitMapBit(oBitmap, y0 - 6, x, 1) Then
                            y = y + 2
                        End If

                        If p_lGetInBitMapBit(oBitmap, y0 - 5, x, 1) Then
                            y = y + 4
                        End If

                        If p_lGetInBitMapBit(oBitmap, y0 - 4, x, 1) Then
                            y = y + 8
                        End If

                        If p_lGetInBitMapBit(oBitmap, y0 - 3, x, 1) Then
                            y = y + 16
                        End If

                        If p_lGetInBitMapBit(oBitmap, y0 - 2, x, 1) Then
                            y = y + 32
                        End If

                        If p_lGetInBitMapBit(oBitmap, y0 - 1, x, 1) Then
                            y = y + 64
                        End If

                        If p_lGetInBitMapBit(oBitmap, y0 - 0, x, 1) Then
                            y = y + 128
                        End If
                        s = s & Chr6(y)

                        '########## 2nd ########
                        y = 0
                        ' The second byte covers the eight rows above the first group, from y0-15
                        ' (bit 0) to y0-8 (bit 128).
                        If p_lGetInBitMapBit(oBitmap, y0 - 15, x, 1) Then
                            y = y + 1
                        End If

                        If p_lGetInBitMapBit(oBitmap, y0 - 14, x, 1) Then
                            y = y + 2
                        End If

                        If p_lGetInBitMapBit(oBitmap, y0 - 13, x, 1) Then
                            y = y + 4
                        End If

                        If p_lGetInBitMapBit(oBitmap, y0 - 12, x, 1) Then
                            y = y + 8
                        End If

                        If p_lGetInBitMapBit(oBitmap, y0 - 11, x, 1) Then
                            y = y + 16
                        End If

                        If p_lGetInBitMapBit(oBitmap, y0 - 10, x, 1) Then
                            y = y + 32
                        End If

                        If p_lGetInBitMapBit(oBitmap, y0 - 9, x, 1) Then
                            y = y + 64
                        End If

                        If p_lGetInBitMapBit(oBitmap, y0 - 8, x, 1) Then
                            y = y + 128
                        End If

                        s = s & Chr6(y)

                        '########## 3rd ########
                        y = 0
                        ' The third byte covers rows y0-23 to y0-16, which completes the 24-dot
                        ' band height for this column.
                        If p_lGetInBitMapBit(oBitmap, y0 - 23, x, 1) Then
                            y = y + 1
                        End If

                        If p_lGetInBitMapBit(oBitmap, y0 - 22, x, 1) Then
                            y = y + 2
                        End If

                        If p_lGetInBitMapBit(oBitmap, y0 - 21, x, 1) Then
                            y = y + 4
                        End If

                        If p_lGetInBitMapBit(oBitmap, y0 - 20, x, 1) Then
                            y = y + 8
                        End If

                        If p_lGetInBitMapBit(oBitmap, y0 - 19, x, 1) Then
                            y = y + 16
                        End If

                        If p_lGetInBitMapBit(oBitmap, y0 - 18, x, 1) Then
                            y = y + 32
                        End If

                        If p_lGetInBitMapBit(oBitmap, y0 - 17, x, 1) Then
                            y = y + 64
                        End If

                        If p_lGetInBitMapBit(oBitmap, y0 - 16, x, 1) Then
                            y = y + 128
                        End If
                        s = s & Chr6(y)

                    Next x
                End While

                ' print all the data and line-feed
                s = s & Chr6(27) & "J" & Chr(12)

                ' The next band starts 24 rows lower, matching the three bytes per column emitted
                ' above. The ESC J command with its fixed parameter byte closes each band before
                ' this step.
                y0 = y0 - 24
            End While

            sReturn = s


        Catch ex As Exception
            frmError.Warning("retCatapult20.p_sStarSCP700graphicsPrint", Err.Number, "Oops!")

        End Try

        Return (sReturn)

    End Function

#End Region 'Private Functions

End Class
