' Handles the control's device traffic: it decodes receipt-printer status bytes, parses scale
' replies, captures handheld file uploads and routes outgoing receipt-printer data to the
' configured interface. Scale data collects in tmScale.sReceiveBuffer across calls, so a reply
' split over several chunks is parsed only once its framing is complete. p_ReceiveScale appends
' each chunk and hands truck-scale types to p_ReceiveScaleTruck, which parses the same buffer.
' Handheld upload state lives in tmHandheld and carries over between chunks, with STX opening and
' ETX closing the output file. Results leave through the ScaleReceived, ScaleReceived2,
' ScaleError, DoStatusMessage and HandheldStatus events, and caught errors go to frmError.Warning.
#Region " Imports "

Option Strict Off
Option Explicit On

Imports System.Math
Imports CodeArchitects.VB6Library
Imports CodeArchitects.VB6Library.Internals.VB6API
Imports PdqcommLib

#End Region

Partial Public Class retCatapult20
    Inherits CodeArchitects.VB6Library.VB6UserControl

#Region " Class Variables "

    '--- Sync Serial

    '--- private references to various objecs - use getter methods

#End Region

#Region " Private 'oTCP_RecvData' methods "

    ''' <summary>
    ''' Decodes a receipt-printer status reply for the Epson ESC/POS control languages only,
    ''' updating the stored cover state and the PAC cash drawer status, and raises DoStatusMessage
    ''' when there is text to show.
    ''' </summary>
    Private Sub p_ReceiveRecPtrStatus(ByVal sStatus As String)

        Dim bOn As Boolean
        Dim iPort As Integer
        Dim sMsg As String = ""

        Try

            sMsg = ""

            ' Any other control language matches no case, so nothing is decoded and sMsg stays
            ' empty.
            Select Case tmRecPtr.sControlLanguage

                Case "EpsonESCPOS", "EpsonESCPOS_U675", "EpsonESCPOS_H6000"

                    p_LogMsg("p_ReceiveRecPtrStatus", "Epson ESCPOS Status msg: " & p_sGetHexEquivalent(sStatus))

                    ' Asc(...) And 32 gives 0 or 32, and any nonzero value becomes True in the
                    ' Boolean. An empty status string makes Asc raise, which ends in the Catch.
                    bOn = Asc(Mid(sStatus, 1, 1)) And 32

                    ' Acting only when the bit differs from tmEpsonESCPOS.bCoverOpen means the
                    ' cover message is raised once, as the cover opens, and not on every status
                    ' poll while it stays open.
                    If bOn <> tmEpsonESCPOS.bCoverOpen Then
                        tmEpsonESCPOS.bCoverOpen = bOn
                        If bOn And Len(sMsg) = 0 Then sMsg = "The receipt printer's cover is open."
                    End If

                    ' Bit 4 of the first byte is copied into the status of whichever cash drawer
                    ' is wired through the PAC.
                    bOn = (Asc(Mid(sStatus, 1, 1)) And 4) = 4
                    ' Drawer 1 is checked before drawer 2. If neither is a PAC drawer with its
                    ' flag set, iPort stays 0 and no drawer status changes.
                    If tmCashDrawer(1).lIntType = eDeviceInterfaceType.ePacCash And bmPacCashOne Then
                        iPort = 1
                    ElseIf tmCashDrawer(2).lIntType = eDeviceInterfaceType.ePacCash And bmPacCashTwo Then
                        iPort = 2
                    Else
                        iPort = 0
                    End If
                    If bOn Then
                        If iPort > 0 Then tmCashDrawer(iPort).lStatus = 1
                    Else
                        If iPort > 0 Then tmCashDrawer(iPort).lStatus = 0
                    End If

                    bOn = (Asc(Mid(sStatus, 3, 1)) And 12) = 12

            End Select

            ' Len(sMsg) is nonzero only when the cover has just been found open.
            If Len(sMsg) Then RaiseEvent DoStatusMessage(sMsg)

        Catch
            frmError.Warning("retCatapult20.p_ReceiveRecPtrStatus", Err.Number, "Oops!")
        End Try

    End Sub

    ''' <summary>
    ''' Appends each chunk to the shared scale buffer. Truck scales are passed on to
    ''' p_ReceiveScaleTruck. Other scales are parsed once the buffer ends in ETX: hardware faults
    ''' raise warnings, the motion, zero and capacity states raise ScaleError, and the weight is
    ''' sent only when none of these occur.
    ''' </summary>
    Private Sub p_ReceiveScale(ByVal sData As String)
        '-----------------------------------------------
        'Assume we have a valid Cardkey/Emery format...
        'lStatus:     2=in motion, 1=at zero, 0=OK
        'sValue:      weight, capacity error code
        'sUOM:        "L"=pounds, "K"=kgs, ""=invalid value
        'sGrossNet:   "G"=gross, "N"=net, ""=invalid value
        '-----------------------------------------------
        'Capacity Error Codes:
        '============================
        '0=+ Under Capacity
        '1=+ Over Capacity
        '2=+ Capacity ( Dxx.L ) 
        '3=+ Capacity ( Dxx.K ) 
        '============================
        '-----------------------------------------------
        'IMPORTANT!  If all fields are not zero, then the
        'scale is not working properly!
        '-----------------------------------------------
        '
        'DJSt3      Dead/Live Flag     First byte in message
        '           Under Capacity     Status of weight
        '           Over Capacity      Not used
        '           At Zero            If displayed weight is zero
        '           In Motion          Status weight not stable
        '           BFC (Blank screen, even bytes in LCD test)
        '           
        'DJSt4      Out of Calibration Status of initial zero error
        '           Zero Error         Status of power on zero range
        '           EEPROM Error       Status of EEPROM write/read check 
        '           ROM Error          Status of EPROM sum check
        '           RAM Error          Status of RAM read/write test
        '           Not used
        '           Not Used
        '           Last byte in message
        '
        'DJSCT      Scale Type         Only sent as result of command code request.

        Dim sWeight As String = ""
        Dim sStatus As String = ""

        Try
            '-----------------------------
            'Read all received byte
            '-----------------------------
            tmScale.sReceiveBuffer = tmScale.sReceiveBuffer + sData
            p_LogMsg("3ret20.p_ReceiveScale", p_sIbmEftFormatForLog(tmScale.sReceiveBuffer))

            ' p_ReceiveScaleTruck reads tmScale.sReceiveBuffer, which already holds sData, so the
            ' chunk is not appended twice.
            If tmScale.lTruckScaleType Then
                p_ReceiveScaleTruck(sData)
                Exit Sub
            End If

            ' Until the last byte received is ETX (3), the message is treated as incomplete and
            ' the buffer is left to collect more data.
            If Asc(Strings.Right(tmScale.sReceiveBuffer, 1)) = 3 Then

                '-------------------------------------------------------------
                'Under Cardkey, strings of ï¿½BFyyy, ï¿½Czyyy is returned.
                'Under Emery, strings of ï¿½zzzyyy? or ï¿½zzzyyy? is returned.
                '
                '     zzz = weight data
                '     yyy = status word
                '
                'Under JadeGlobal, a DEC, weight, DEVICE result is returned,
                '  where DEC indicates split message.
                'Under Avery, an ACK, weight, ACK, status, ACK result is returned.
                '
                'Typically, we are receiving one string of data and parsing it.
                'If we are just starting up, or have missed a complete message
                'the data will seem to be misaligned.  This filter will time
                'out after 10 Ds and try to reestablish.
                '
                'NOTE:  only Emery supported for now.
                '-------------------------------------------------------------
                Dim oStr As New lib_3libbase.StringParse
                ' Splitting on LF separates the weight line from the status line. The CR and ETX
                ' that still trail each part are stripped further down.
                oStr.sSeparator = vbLf
                oStr.sFullString = tmScale.sReceiveBuffer
                ' This exact four-byte reply is the scale's answer to a command it did not
                ' recognise, so there is no status to decode.
                If tmScale.sReceiveBuffer = vbLf & "?" & vbCr & Chr(3) Then
                    RaiseEvent ScaleError("Scale reports unrecognized command.", False)
                    Exit Sub
                End If

                ' Two segments mean a status with no weight, and three mean weight then status.
                ' Any other count leaves both empty, and Asc on the empty status then raises into
                ' the Catch.
                If oStr.lCount = 2 Then
                    sWeight = ""
                    sStatus = oStr.sGetSegment(2)
                ElseIf oStr.lCount = 3 Then
                    sWeight = oStr.sGetSegment(2)
                    sStatus = oStr.sGetSegment(3)
                End If

                'this was added for Retalix Delta 5810 truck scale
                VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.COMstringGSub(vbCr, "", sWeight)
                VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.COMstringGSub(Chr(3), "", sWeight)
                VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.COMstringGSub(vbCr, "", sStatus)
                VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.COMstringGSub(Chr(3), "", sStatus)

                ' bScaleError first records hardware faults. While it is still False, the motion,
                ' zero and capacity checks run, and any of them also sets it to keep the weight
                ' from being reported.
                Dim bScaleError = False

                ' The status must hold at least two characters. Bytes 3 and 4 are optional and
                ' count as 0 when missing, so their fault bits read as clear.
                Dim iStatusB2 As Integer = Asc(Mid(sStatus, 2, 1))
                Dim iStatusB3 As Integer
                Dim iStatusB4 As Integer
                If Len(sStatus) > 2 Then
                    iStatusB3 = Asc(Mid(sStatus, 3, 1))
                Else
                    iStatusB3 = &H0
                End If
                If Len(sStatus) > 3 Then
                    iStatusB4 = Asc(Mid(sStatus, 4, 1))
                Else
                    iStatusB4 = &H0
                End If

                ' Each hardware fault bit is tested on its own, so one reply can produce several
                ' warnings. For example, byte 2 = &H0C sets both &H4 and &H8 and reports the RAM
                ' and EEPROM errors.
                If (iStatusB2 And &H4) Then
                    frmError.Warning("retCatapult20.p_ReceiveScale", -1, "Scale detected RAM error.")
                    bScaleError = True
                End If
                If (iStatusB2 And &H8) Then
                    frmError.Warning("retCatapult20.p_ReceiveScale", -1, "Scale detected EEPROM error.")
                    bScaleError = True
                End If

                If (iStatusB3 And &H4) Then
                    frmError.Warning("retCatapult20.p_ReceiveScale", -1, "Scale detected ROM error.")
                    bScaleError = True
                End If
                If (iStatusB3 And &H8) Then
                    frmError.Warning("retCatapult20.p_ReceiveScale", -1, "Scale detected faulty calibration.")
                    bScaleError = True
                End If

                If (iStatusB4 And &H8) Then
                    frmError.Warning("retCatapult20.p_ReceiveScale", -1, "Scale detected initial zero error.")
                    bScaleError = True
                End If

                '--------------------------------------------
                'Only check last received scale status...
                '--------------------------------------------
                If Not bScaleError Then
                    ' Byte 2 bit &H1 means in motion and &H2 means at zero. Both are ignored when
                    ' the last command sent was the zero command, so in that case the weight can
                    ' still be reported. A byte of "0" (&H30) has none of the tested bits set.
                    If (iStatusB2 And &H1) = &H1 Then
                        'This prevents a problem with a scale that wouldn't let
                        'the cashier press Decrement while Zero button on scale.
                        'This is for CardKey scale only.
                        If tmScale.sLastMessage <> tmScale.sZeroCmd Then
                            RaiseEvent ScaleError("Scale in motion.", False)
                            bScaleError = True
                        End If
                    End If

                    If (iStatusB2 And &H2) = &H2 Then
                        'This prevents a problem with a scale that wouldn't let
                        'the cashier press Decrement while Zero button on scale.
                        'This is for CardKey scale only.
                        If tmScale.sLastMessage <> tmScale.sZeroCmd Then
                            RaiseEvent ScaleError("Scale at zero.", False)
                            bScaleError = True
                        End If
                    End If

                    ' Byte 3 bit &H1 is under capacity and &H2 is over capacity. Every state that
                    ' is set raises its own ScaleError.
                    If (iStatusB3 And &H1) = &H1 Then
                        RaiseEvent ScaleError("Scale under capacity.", False)
                        bScaleError = True
                    End If

                    If (iStatusB3 And &H2) = &H2 Then
                        RaiseEvent ScaleError("Scale over capacity.", False)
                        bScaleError = True
                    End If

                    ' A status-only reply has an empty sWeight, so it raises nothing even when all
                    ' status checks pass.
                    If (Not bScaleError) And Len(sWeight) Then
                        RaiseEvent ScaleReceived(sWeight)
                    End If
                End If

            End If

        Catch
            frmError.Warning("retCatapult20.p_ReceiveScale", Err.Number, "Oops!")
        End Try

    End Sub

    ''' <summary>
    ''' Parses tmScale.sReceiveBuffer by the format of tmScale.lTruckScaleType. Each format first
    ''' drops any bytes before STX so it can fall back into step after noise or a partial message.
    ''' </summary>
    Private Sub p_ReceiveScaleTruck(ByVal sData As String)

        Dim iVal As Integer
        Dim i As Integer
        Dim J As Integer
        Dim sValue As String = ""
        Dim sChar As String = ""

        Try

            Select Case tmScale.lTruckScaleType

                Case eScaleType.eAvery

                    '--- 12345678901      \r    !!NOTE - there is no '\n'
                    'STX 11 byte Message  CR    !!NOTE - Assuming this format
                    'STX 700             12345678901 CR

                    iVal = InStr(tmScale.sReceiveBuffer, Chr(2))
                    ' With no STX at all the buffer is discarded. With STX later than position 1,
                    ' the bytes before it are cut off.
                    If iVal = 0 Then tmScale.sReceiveBuffer = ""
                    If iVal > 1 Then tmScale.sReceiveBuffer = Mid(tmScale.sReceiveBuffer, iVal)
                    If Len(tmScale.sReceiveBuffer) = 0 Then Exit Sub

                    ' An Avery frame is accepted when it has at least 17 characters, STX first and
                    ' CR LF at positions 16-17. Otherwise the buffer is kept to collect more data.
                    If Len(tmScale.sReceiveBuffer) >= 17 Then
                        If Strings.Left(tmScale.sReceiveBuffer, 1) = Chr(2) And Mid(tmScale.sReceiveBuffer, 16, 2) = vbCrLf Then
                            ' The weight is the 11 characters after STX. Characters 13-15 are not
                            ' used, so for example STX "     1234.5" "abc" CR LF gives "1234.5"
                            ' once the spaces are removed.
                            sValue = Mid(tmScale.sReceiveBuffer, 2, 11)
                            VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.COMstringGSub(" ", "", sValue)
                            ' A weight field that was all spaces is sent as "0" rather than as an
                            ' empty string.
                            If Len(sValue) = 0 Then sValue = "0"
                            tmScale.sReceiveBuffer = ""
                            RaiseEvent ScaleReceived(sValue)
                        End If
                    End If

                Case eScaleType.ePennSpecial

                    '--- All messages are 12 bytes...
                    'STX 2 U @ SM SX   weight   CR
                    'STX 2 ? @ SM SX   weight   CR
                    'STX 2 U @ ?  S<   weight   CR
                    'STX @   DD ??        CR
                    'STX 2 @ @ ?? ??     weight  CR
                    'STX 2 @ @ @  A?     weight  CR
                    'STX 2 @ @ ??    A?  12345678 CR
                    'STX @   ?   A?  A? A?  100  CR

                    iVal = InStr(tmScale.sReceiveBuffer, Chr(2))
                    If iVal = 0 Then tmScale.sReceiveBuffer = ""
                    If iVal > 1 Then tmScale.sReceiveBuffer = Mid(tmScale.sReceiveBuffer, iVal)
                    If Len(tmScale.sReceiveBuffer) = 0 Then Exit Sub

                    ' Only frames that start with STX "2UC" and have CR at position 13 carry a
                    ' weight, taken from the eight characters at positions 5-12.
                    If Len(tmScale.sReceiveBuffer) >= 13 Then
                        If Strings.Left(tmScale.sReceiveBuffer, 4) = Chr(2) & "2UC" And Mid(tmScale.sReceiveBuffer, 13, 1) = vbCr Then
                            sValue = Mid(tmScale.sReceiveBuffer, 5, 8)
                            VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.COMstringGSub(" ", "", sValue)
                            If Len(sValue) = 0 Then sValue = "0"
                            tmScale.sReceiveBuffer = ""
                            RaiseEvent ScaleReceived(sValue)
                        End If
                    Else
                        ' A message shorter than 13 characters that already ends in CR cannot be a
                        ' weight frame, so it is thrown away.
                        If Strings.Right(tmScale.sReceiveBuffer, 1) = vbCr Then
                            tmScale.sReceiveBuffer = ""
                        End If
                    End If

                Case eScaleType.eSeyba

                    ' Unlike the other formats, a buffer with no STX is kept here and judged by
                    ' where its CR falls.
                    iVal = InStr(tmScale.sReceiveBuffer, Chr(2))
                    If iVal > 1 Then tmScale.sReceiveBuffer = Mid(tmScale.sReceiveBuffer, iVal)

                    iVal = InStr(tmScale.sReceiveBuffer, vbCr)
                    If iVal = 0 Then Exit Sub
                    ' A valid Seyba frame has its CR at position 13, right after STX plus 11
                    ' characters. A frame of any other length is cut off up to its CR and ignored.
                    If iVal <> 13 Then
                        tmScale.sReceiveBuffer = Mid(tmScale.sReceiveBuffer, iVal + 1)
                        Exit Sub
                    End If

                    ' The weight is taken from character 2 on, has its spaces removed, and is then
                    ' cut at its first character that is not a digit, "+" or "-". For example, STX
                    ' " 001250 LG " CR gives "001250LG" plus CR, which is cut at "L" to "001250".
                    ' A decimal point also stops the scan.
                    tmScale.sWeight = Mid(tmScale.sReceiveBuffer, 2)
                    VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.COMstringGSub(" ", "", tmScale.sWeight)

                    '--- trap non-digit characters...
                    J = Len(tmScale.sWeight)
                    For i = 1 To J Step 1
                        sChar = Mid(tmScale.sWeight, i, 1)
                        If sChar >= "0" And sChar <= "9" Then
                        ElseIf sChar = "-" Then
                        ElseIf sChar = "+" Then
                        Else
                            If i = 1 Then
                                tmScale.sWeight = ""
                            Else
                                tmScale.sWeight = Strings.Left(tmScale.sWeight, i - 1)
                            End If
                            Exit For
                        End If
                    Next

                    ' The unit, gross/net and motion flags come from letters found anywhere in the
                    ' buffer, without regard to case. L means pounds, or else kilograms. G means
                    ' gross, or else net. Any M marks the weight as in motion.
                    If VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.bCOMisNumeric(tmScale.sWeight) Then
                        If InStr(UCase(tmScale.sReceiveBuffer), "L") > 0 Then
                            tmScale.sUOM = "L"
                        Else
                            tmScale.sUOM = "K"
                        End If

                        If InStr(UCase(tmScale.sReceiveBuffer), "G") > 0 Then
                            tmScale.sGrossNet = "G"
                        Else
                            tmScale.sGrossNet = "N"
                        End If

                        tmScale.bInMotion = InStr(UCase(tmScale.sReceiveBuffer), "M") > 0

                    Else
                        tmScale.sWeight = ""
                        tmScale.sUOM = ""
                        tmScale.sGrossNet = ""
                        tmScale.bInMotion = False
                    End If

                    ' Only the bytes up to and including the first CR are consumed, so any later
                    ' data stays for the next call.
                    iVal = InStr(tmScale.sReceiveBuffer, vbCr)
                    If iVal > 0 Then
                        tmScale.sReceiveBuffer = Mid(tmScale.sReceiveBuffer, iVal + 1)
                    Else
                        tmScale.sReceiveBuffer = ""
                    End If

                    ' Readings are delivered only while bScaleArmed is set and the armed tick
                    ' count (GetTickCount / 10) has passed. A weight in motion is held until
                    ' lTimeOutTickCount passes. Delivering clears the arm, so each arming yields
                    ' at most one ScaleReceived2.
                    If bScaleArmed Then
                        If tmScale.lArmedTickCount < modShareAPI.GetTickCount() / 10 Then
                            If Not tmScale.bInMotion Or tmScale.lTimeOutTickCount < modShareAPI.GetTickCount() / 10 Then
                                If Len(tmScale.sWeight) > 0 Then
                                    tmScale.lTimeOutTickCount = 0
                                    RaiseEvent ScaleReceived2(tmScale.sWeight, tmScale.sUOM, tmScale.sGrossNet, tmScale.bInMotion)
                                    bScaleArmed = False
                                End If
                            End If
                        End If
                    End If

                Case Else
                    ' Truck scale types with no parser here have their data discarded so the
                    ' buffer cannot grow without limit.
                    tmScale.sReceiveBuffer = ""

            End Select

        Catch
            frmError.Warning("retCatapult20.p_ReceiveScaleTruck", Err.Number, "Oops!")
        End Try

    End Sub

    ''' <summary>
    ''' Processes handheld upload data one character at a time. STX asks the host for a file name
    ''' and opens the output file, each CR or LF writes the current line, and ETX closes the file
    ''' and reports completion.
    ''' </summary>
    Private Sub p_ReceiveTelxon(ByRef sData As String)

        Dim bTx As Boolean
        Dim i As Integer
        Dim iLen As Integer
        Dim sChar As String = ""

        Try
            p_LogMsg("p_ReceiveTelxon", "sData = """ & sData & """")

            iLen = Len(sData)
            For i = 1 To iLen
                sChar = Mid(sData, i, 1)
                Select Case sChar
                    ' Lines are written only while an upload is open. Blank lines are skipped, and
                    ' the line buffer is cleared only in that case.
                    Case vbCr, vbLf
                        If tmHandheld.bUploading Then
                            If Len(tmHandheld.sBuffer) > 0 Then
                                VB6FileMethods.FilePrintLine6(tmHandheld.iFD, tmHandheld.sBuffer)
                            End If
                            tmHandheld.sBuffer = ""
                        End If

                    ' bTx starts False, and the upload begins only if it is True after the
                    ' GET_FILE_NAME event, which is expected to supply tmHandheld.sFileName. A
                    ' file still open from an earlier upload is closed before the new one opens.
                    Case Chr(2)
                        bTx = False
                        RaiseEvent HandheldStatus(egREThhStatusCodes.lgRET_HH_STATUS_HH2PC_GET_FILE_NAME, bTx)
                        If bTx Then
                            If tmHandheld.bUploading Then VB6FileMethods.FileClose6(tmHandheld.iFD)
                            tmHandheld.bUploading = True
                            tmHandheld.bUploadComplete = False
                            tmHandheld.lBytesReceived = 0
                            tmHandheld.iFD = VB6FileMethods.FreeFile6()
                            VB6FileMethods.FileOpen6(tmHandheld.iFD, tmHandheld.sFileName, OpenMode.Output)
                        End If

                    ' ETX ends the upload and raises COMPLETED only if a file was open. The byte
                    ' count is reset either way.
                    Case Chr(3)
                        tmHandheld.bUploadComplete = True
                        If tmHandheld.bUploading Then
                            VB6FileMethods.FileClose6(tmHandheld.iFD)
                            tmHandheld.bUploading = False
                            If tmHandheld.bUploadComplete Then
                                RaiseEvent HandheldStatus(egREThhStatusCodes.lgRET_HH_STATUS_HH2PC_COMPLETED, bTx)
                            End If
                        End If
                        tmHandheld.lBytesReceived = 0

                    Case Else
                        ' Control characters below space are dropped. The second test adds
                        ' nothing, since any character above "~" is also at least " ".
                        If sChar >= " " Or sChar > "~" Then
                            tmHandheld.sBuffer = tmHandheld.sBuffer + sChar
                        End If
                End Select

            Next

            ' The whole chunk length is added after the loop, even when STX or ETX reset the count
            ' partway through, so the count can include bytes from before the reset.
            tmHandheld.lBytesReceived = tmHandheld.lBytesReceived + iLen
            If tmHandheld.bUploading Then
                RaiseEvent HandheldStatus(egREThhStatusCodes.lgRET_HH_STATUS_HH2PC_BYTE_COUNT, bTx)
            End If

        Catch
            frmError.Warning("retCatapult20.p_ReceiveTelxon", Err.Number, "Oops!")
            ' On any error, the open upload file is closed and status code 0 is raised, so the
            ' next STX starts a fresh upload.
            If tmHandheld.bUploading Then VB6FileMethods.FileClose6(tmHandheld.iFD)
            tmHandheld.bUploading = False
            RaiseEvent HandheldStatus(0, bTx)

        End Try

    End Sub

    ''' <summary>
    ''' Sends receipt-printer output through the path for tmRecPtr.lIntType. Nothing is sent unless
    ''' both bmEnabled and bW40Enabled are set.
    ''' </summary>
    Private Sub p_RecPtrQueue(ByVal sData As String)

        Dim tQueue As New p_QUEUE_T

        Try

            '--- don't allow access to printer unless the app is up and running
            If Not bmEnabled Then Exit Sub
            If Not bW40Enabled Then Exit Sub

            Dim iStart As Integer
            Dim iLen As Integer
            Dim iLenSend As Integer

            ' Every block that passes the enabled checks is handed to p_TcpRecMonWrite before
            ' routing, whatever the interface type.
            p_TcpRecMonWrite(sData)

            'allow for Windows spooler flush to be called by clerk operation/server class
            Select Case tmRecPtr.lIntType
                Case eDeviceInterfaceType.ePac
                    p_QueueAdd(eDeviceInterfaceType.ePac, tmPAC.lDataPort, eVirtualCommInterfaceType.eMTI, eControlCodeType.eNoBaud, sData)

                Case eDeviceInterfaceType.eComm
                    iLen = Len(sData)

                    ' Serial data longer than 500 characters is queued in 500-character pieces,
                    ' and Mid trims the last piece. For example, 1200 characters go out as 500,
                    ' 500 and 200, after which iStart = 1501 ends the loop.
                    If iLen > 500 Then
                        iStart = 1
                        While iStart <= iLen
                            If iLen > 500 Then
                                iLenSend = 500
                            Else
                                iLenSend = iLen
                            End If
                            p_QueueAdd(eDeviceInterfaceType.eComm, tmRecPtr.lPort, eVirtualCommInterfaceType.eMTI, eControlCodeType.eNoLrc, Mid(sData, iStart, iLenSend))
                            iStart = iStart + iLenSend
                        End While
                    Else
                        p_QueueAdd(eDeviceInterfaceType.eComm, tmRecPtr.lPort, eVirtualCommInterfaceType.eMTI, eControlCodeType.eNoLrc, sData)
                    End If

                ' The eComm1 path splits data exactly as eComm does, but queues it under the
                ' eComm1 interface type.
                Case eDeviceInterfaceType.eComm1
                    iLen = Len(sData)

                    If iLen > 500 Then
                        iStart = 1
                        While iStart <= iLen
                            If iLen > 500 Then
                                iLenSend = 500
                            Else
                                iLenSend = iLen
                            End If
                            p_QueueAdd(eDeviceInterfaceType.eComm1, tmRecPtr.lPort, eVirtualCommInterfaceType.eMTI, eControlCodeType.eNoLrc, Mid(sData, iStart, iLenSend))
                            iStart = iStart + iLenSend
                        End While
                    Else
                        p_QueueAdd(eDeviceInterfaceType.eComm1, tmRecPtr.lPort, eVirtualCommInterfaceType.eMTI, eControlCodeType.eNoLrc, sData)
                    End If

                Case eDeviceInterfaceType.eKeyboardWedge
                    p_QueueAdd(eDeviceInterfaceType.eKeyboardWedge, tmRecPtr.lPort, eVirtualCommInterfaceType.eMTI, eControlCodeType.eNoLrc, sData)

                Case eDeviceInterfaceType.eDataLogic30
                    ' DataLogic output skips the queue and goes straight to frmRecPtr.
                    frmRecPtr.Output(sData)

                Case eDeviceInterfaceType.eOpos
                    ' OPOS output is wrapped in a p_QUEUE_T, and only its sData is filled in here.
                    tQueue.sData = sData
                    p_SendDataToOpos(tQueue)

                Case eDeviceInterfaceType.eWindowsSpooler
                    ' For the Windows spooler, data builds up in tmRecPtr.sSpooledData until the
                    ' flush marker arrives, and that marker calls p_RecPtrWindowsSpool instead of
                    ' being stored.
                    If sData = smRECPTR_WINDOWS_SPOOLER_FLUSH Then
                        Call p_RecPtrWindowsSpool()
                    Else
                        tmRecPtr.sSpooledData = tmRecPtr.sSpooledData & sData
                    End If

                Case eDeviceInterfaceType.eTelxon
                    p_QueueAdd(eDeviceInterfaceType.eTelxon, tmRecPtr.lPort, eVirtualCommInterfaceType.eMTI, eControlCodeType.eNoLrc, sData)

                Case eDeviceInterfaceType.eText  'we do this so there's no unknown error when we use oTCP

                Case Else
                    ' Unsupported interface types only write a debug line, and the data is not
                    ' sent anywhere.
                    Debug.WriteLine("W40Print: " & tmRecPtr.lIntType & ": Interface type not supported.")

            End Select

        Catch
            frmError.Warning("retCatapult20.p_RecPtrQueue", Err.Number, "Oops!")
        End Try

    End Sub

#End Region

#Region " Private Misc "
#End Region

End Class
