Option Strict Off
Option Explicit On

Imports PdqcommLib
Imports MSCommLib
Imports Thermal.Utility

Partial Public Class retCatapult20
    Inherits CodeArchitects.VB6Library.VB6UserControl

    ''' <summary>
    ''' This name is passed as the source in the DoError events raised by this control.
    ''' </summary>
    Private Const smCTL_NAME As String = "3ret20"

    '---------------------------------------------------------------------------------------
    ' Procedure   : p_ReceiveLDTxmodem
    ' DateTime    : 10/10/2008 09:37
    ' Purpose     : LDTxmodem can be used to download and upload files to the handheld by
    '               opening the applications folder as follows:
    '                   Start, Settings, Control Panel, Folder Options, View, Show All
    '                   Files, Application Data, Category Catapult, Applications, 3prnet
    '                   Peripherals
    '
    '               Put PC_FILES_DOWNLOADED.DAT in there to include this file in the
    '               download.
    '---------------------------------------------------------------------------------------
    '
    Private Sub p_ReceiveLDTxmodem(ByRef sData As String)

        Dim bIsEnabled As Boolean
        Dim lDx As Integer
        Dim lCharPos As Integer
        Dim sChar As String = ""
        Dim sBuffer As String = ""
        Dim sBaseDir As String = ""

        Try

            p_LogMsg("p_ReceiveLDTxmodem", "sData = """ & sData & """")
            lDx = Len(sData)
            ' Characters build up in tmHandheld.sBuffer until a CR arrives. Each CR hands one
            ' complete line to the state machine, and a line split across calls keeps its start in
            ' the buffer.
            For lCharPos = 1 To lDx
                sChar = Mid(sData, lCharPos, 1)
                Select Case sChar
                    Case vbCr
                        sBuffer = tmHandheld.sBuffer
                        tmHandheld.sBuffer = ""
                        p_LogMsg("p_ReceiveLDTxmodem", "sBuffer = """ & sBuffer & """")
                        Select Case lmLDTxmodemState
                            Case 0, 1, 2, 3
                                ' State 0 accepts any line. States 1 to 3 must match the preamble
                                ' entry of the same index. Any mismatch starts the preamble over
                                ' at 0.
                                If lmLDTxmodemState = 0 Or sBuffer = smLDTxmodemPreamble(lmLDTxmodemState) Then
                                    lmLDTxmodemState = lmLDTxmodemState + 1
                                Else
                                    p_LogMsg("p_ReceiveLDTxmodem", _
                                             """" & sBuffer & """: bad preamble data " & _
                                             "looking for """ & smLDTxmodemPreamble( _
                                                                lmLDTxmodemState) & """")
                                    'This is a big bummer!
                                    lmLDTxmodemState = 0
                                End If

                            Case 4
                                System.Diagnostics.Debug.WriteLine("sBuffer = """ & sBuffer & """")
                                sChar = Strings.Left(sBuffer, 1)
                                ' The state stays at 4 after a D or M request, so the next line is
                                ' read as another command.
                                If sChar = "D" Or sChar = "M" Then
                                    '
                                    ' Handheld is about to request this file by name
                                    '
                                    bmLDTxmodemMultiDownload = (sChar = "M")
                                    ' For D and M the file name starts at the fourth character of
                                    ' the line. For U it starts at the third.
                                    tmHandheld.sFileName = Mid(sBuffer, 4)
                                    ' False is the default here, and True is the default for the
                                    ' handheld-to-PC request below. A transfer starts only if
                                    ' bIsEnabled is still True after the event.
                                    bIsEnabled = False               '--  cr01972
                                    '
                                    ' Any application using his control can rename the
                                    ' PC file at this time, changing it from sFileName
                                    ' to something else entirely.  Note that we set the
                                    ' status to "not enabled" by default so that only
                                    ' an application where this control is specifically
                                    ' enabled will do this.  Don't want some major change
                                    ' to the handheld download process to abort an active
                                    ' download.
                                    '
                                    ' add bIsEnabled to be sent as part of Raise
                                    HandheldStatusEventDispatcher.Raise(Me, _
                                                    "HandheldStatus", _
                                                    egREThhStatusCodes.lgRET_HH_STATUS_PC2HH_GET_FILE_NAME, bIsEnabled)
                                    '
                                    If bIsEnabled Then
                                        '
                                        ' Start the actual file upload.  This will continue
                                        ' until the control sends an upload COMPLETE event.
                                        '
                                        bmLDTxmodemUpload = True
                                        bmLDTxmodemDownload = False
                                        ' The handheld's port number indexes the Comm control
                                        ' array. The protocol, dialog and carrier settings are
                                        ' made before Upload is assigned, since that assignment
                                        ' starts the transfer.
                                        With Comm(tmHandheld.lPort)
                                            .XferCarrierAbort = False
                                            .XferStatusDialog = pdqNoDialog
                                            .XferProtocol = pdqTextFile
                                            .Upload = tmHandheld.sFileName
                                        End With
                                    End If

                                ElseIf sChar = "U" Then
                                    '
                                    ' Handheld is about to request this file by name
                                    '
                                    sBaseDir = lib_3libbase_clsBaseINI_DefInstance.sINIsysGetDirectory( _
                                            lib_3enum10_clsINIconst_DefInstance.sgINIDIR_TRIAD(), False, False)
                                    tmHandheld.sFileName = _
                                    lib_3libbase_clsBaseFILE_DefInstance.sCOMfileAddPath( _
                                        sBaseDir, _
                                        Mid(sBuffer, 3), "\", False)
                                    '
                                    lib_3libbase_clsBaseCOM_DefInstance.COMstringGSub("/", "\", tmHandheld.sFileName)
                                    '
                                    If p_bIsInsideFolder(sBaseDir, tmHandheld.sFileName) Then
                                        '
                                        ' Start the actual file download - this will cause the
                                        ' XferDownloadComplete event to start the file being
                                        ' appended to the PC file specified here in the first
                                        ' place.
                                        '
                                        lmLDTxmodemState = lmLDTxmodemState + 1
                                    Else
                                        tmHandheld.sFileName = ""
                                        frmError.Warning("retCatapult20.p_ReceiveLDTxmodem", _
                                                         -1, _
                                                         sBuffer & ": unknown request")
                                    End If
                                    '
                                ElseIf bmLDTxmodemMultiDownload Then
                                    '
                                    ' Ignore any other stuff we're downloading
                                    '
                                    p_LogMsg("p_ReceiveLDTxmodem", sBuffer & _
                                                                   ": multidownload, ignoring unknown stuff")

                                Else
                                    frmError.Warning("retCatapult20.p_ReceiveLDTxmodem", _
                                                     -1, _
                                                     sBuffer & ": unknown request")
                                End If

                            Case 5
                                ' Any line received in state 5 triggers the download of the file
                                ' named in state 4.
                                bIsEnabled = True
                                '
                                ' Start the actual file download - this will cause the
                                ' XferDownloadComplete event to start the file being
                                ' appended to the PC file specified here in the first
                                ' place.
                                '
                                'Bools are set so we know this is a downloadable file and
                                'Not an upload with the same name because the state stuff worked.
                                ' add bIsEnabled to be sent as part of Raise

                                HandheldStatusEventDispatcher.Raise(Me, _
                                                    "HandheldStatus", _
                                                    egREThhStatusCodes.lgRET_HH_STATUS_HH2PC_GET_FILE_NAME, bIsEnabled)
                                If bIsEnabled Then
                                    '
                                    bmLDTxmodemUpload = False
                                    bmLDTxmodemDownload = True
                                    With Comm(tmHandheld.lPort)
                                        .XferCarrierAbort = False
                                        .XferStatusDialog = pdqNoDialog
                                        .XferProtocol = pdqTextFile
                                        .Download = tmHandheld.sFileName
                                    End With
                                End If
                        End Select

                    Case Else
                        If sChar >= " " Or sChar > "~" Then
                            tmHandheld.sBuffer = tmHandheld.sBuffer & sChar
                        End If
                End Select
            Next lCharPos

        Catch exception As Exception
            ' The handheld status event with code 0 is raised after bUploading is reset.
            frmError.Warning("retCatapult20.p_ReceiveLDTxmodem", Err.Number, "Oops!")
            tmHandheld.bUploading = False          '  This automagically resets transfer
            HandheldStatusEventDispatcher.Raise(Me, "HandheldStatus", 0, bIsEnabled)
        End Try

    End Sub 'p_ReceiveLDTxmodem

    Private Function p_bIsInsideFolder(ByVal sBase As String, ByVal sPath As String) As Boolean
        ' An empty base means the current directory. GetFullPath throws on invalid path
        ' characters, and the caller's Catch handles that as a failed request.
        Dim sFullBase As String = System.IO.Path.GetFullPath(If(Len(sBase) = 0, ".", sBase))
        Dim sFullPath As String = System.IO.Path.GetFullPath(sPath)
        ' The trailing separator stops a sibling folder from matching. For example, C:\Triad2\x
        ' must not pass for the base C:\Triad. A path equal to the base itself also fails.
        If Not sFullBase.EndsWith(System.IO.Path.DirectorySeparatorChar.ToString()) Then
            sFullBase = sFullBase & System.IO.Path.DirectorySeparatorChar
        End If
        ' The comparison ignores case because Windows paths are case-insensitive.
        Return sFullPath.StartsWith(sFullBase, StringComparison.OrdinalIgnoreCase)
    End Function

    '---------------------------------------------------------------------------------------
    ' Sub         : p_ReceiveMagstripe
    ' Date & Time : 3/23/2006 at 20:01
    ' Purpose     : Process magstripe data.
    '
    '
    '---------------------------------------------------------------------------------------
    '
    Private Sub p_ReceiveMagstripe(ByVal lMagstripeIdx As Integer, ByRef sData As String)

        Dim sDesc As String
        Dim sErrDesc As String = ""
        Dim bRc As Boolean
        Dim lDx As Integer
        Dim lCount As Integer
        Dim lErrNum As Integer
        Dim oStrParse As lib_3libbase.StringParse

        Try

            With tmMagstripe(lMagstripeIdx)
                .sRxMagstripe = .sRxMagstripe & sData
                p_LogMsg("3ret20.p_ReceiveMagstripe", _
                         "Magstripe sData = " & sData & "  *** smRxMagstripe = " & _
                         tmMagstripe(lMagstripeIdx).sRxMagstripe)
                ' A swipe is complete only when the buffer for this reader ends in CR LF. Partial
                ' data builds up across calls.
                If Strings.Right(tmMagstripe(lMagstripeIdx).sRxMagstripe, 2) = vbCrLf Then
                    '
                    ' We got the entire magstripe and need to process it.  We will use
                    ' the smMagstripe variable to pass the data to
                    '
                    bMagstripeArmed = False  'Global/module variable for the main control
                    ' A receive error discards the whole swipe. The reader stays disarmed, because
                    ' bMagstripeArmed was cleared above.
                    If .bRxMagstripeError Then
                        Bonk()
                        p_LogMsg("3ret20.p_ReceiveMagstripe", _
                                 "Rx error, tossing magstripe (" & smMagstripe & ").")
                        .bRxMagstripeError = False
                        .sRxMagstripe = ""
                        Exit Sub
                    ElseIf p_bIsMagstripeError(tmMagstripe(lMagstripeIdx).sRxMagstripe, _
                                               sErrDesc) Then
                        bRc = False
                        MagstripeErrorEventDispatcher.Raise(Me, "MagstripeError", _
                                                            sErrDesc, bRc)
                        ' A handler that sets bRc to True keeps the buffer as it is and leaves the
                        ' reader disarmed. Otherwise the swipe is discarded and the reader is
                        ' armed again.
                        If Not bRc Then
                            Bonk()
                            p_LogMsg("3ret20.p_ReceiveMagstripe", _
                                     "Magstripe error, resetting smRxMagstripe")
                            .sRxMagstripe = ""
                            bMagstripeArmed = True
                        End If
                        Exit Sub
                    End If
                    ' The trailing CR LF is removed before the data is raised.
                    smMagstripe = Mid(.sRxMagstripe, 1, Len(.sRxMagstripe) - 2)
                    ' This clears the partial buffer of every reader from index 1 up. One
                    ' completed swipe therefore discards what the other readers had collected so
                    ' far.
                    For lDx = 1 To UBound(tmMagstripe)
                        tmMagstripe(lDx).sRxMagstripe = ""
                    Next
                    If .lIntType = 11 Then 'cr02455
                        '
                        ' IDTech returns not only track 1 (s76), but also track 2 data,
                        ' separated by semi-colons, as seen below.
                        '      "%B4111111119991231ABCDE12345^DOE/JOHN^99123120535333?s76
                        '      ;123123123=12121200000700080023?s347"
                        '   IOW, the carriage returns need to be changed back to 13,10,
                        ' called vbCrLf.
                        '      [We have to produce this so other control users can parse
                        '       the data incoming from whatever manufacturer eventually
                        '       gets used.]
                        '
                        lib_3libbase_clsBaseCOM_DefInstance.COMstringGSub(vbCrLf, vbCr, smMagstripe)
                        ' The data is split at CR. The segment starting with "%" goes to
                        ' smMagstripe and the one starting with ";" goes to smTrack1Data. Other
                        ' segments are dropped, and smMagstripe is raised empty if there is no "%"
                        ' segment.
                        oStrParse = New lib_3libbase.StringParse()
                        oStrParse.sSeparator = Chr(13)
                        oStrParse.sFullString = smMagstripe
                        smMagstripe = ""
                        smTrack1Data = ""
                        lCount = oStrParse.lCount
                        For lDx = 1 To lCount
                            sDesc = Strings.Left(oStrParse.sGetSegment(lDx), 1)
                            Select Case sDesc
                                Case "%"
                                    smMagstripe = oStrParse.sGetSegment(lDx)
                                Case ";"
                                    smTrack1Data = oStrParse.sGetSegment(lDx)
                            End Select
                        Next lDx
                    End If
                    CodeArchitects.VB6Library.Events.VB6ByrefStringEventDispatcher.Raise(Me, "MagstripeReceived", smMagstripe)
                    '
                End If
            End With

        Catch exception As Exception
            lErrNum = Err.Number
            sDesc = Err.Description
            DoErrorEventDispatcher.Raise(Me, "DoError", smCTL_NAME, lErrNum, "p_ReceiveMagstripe: " & sDesc)

        End Try

    End Sub 'p_ReceiveMagstripe

    '---------------------------------------------------------------------------------------
    ' Sub         : p_ReceiveMicr
    ' Date & Time : 3/24/2006 at 0:11
    ' Purpose     : The incoming data must be done a bit differently than the MSR, as we
    '               don't know the length of the output string.  Side note: MICR is similar
    '               to a CRC or parity check.  We don't care about the check digit, and
    '               need to strip it out before returning the string to whatever control
    '               user wants to process it.
    '---------------------------------------------------------------------------------------
    '
    Private Sub p_ReceiveMicr(ByVal sData As String)

        Dim sDesc As String
        Dim lDx As Integer
        Dim lErrNum As Integer
        Dim lStatusIdx As Integer
        Dim sStatus As String = ""

        Try

            With tmMicr
                .sData = .sData & sData
                p_LogMsg("3ret20.p_ReceiveMicr", _
                         "MICR sData = " & sData & "  *** smRxMICR = " & .sData)
                If Strings.Right(.sData, 2) = vbCrLf Then
                    '
                    ' We got the entire MICR line and need to process it.
                    '
                    bMicrArmed = False    'Global/module variable for the main control
                    ' Text after "/" is a two-character status, and everything from the "/" on is
                    ' cut away, including the CR LF. For example, "123/07" followed by CR LF gives
                    ' a status of "07" and data of "123". The spaces added ensure Mid has two
                    ' characters to take.
                    lStatusIdx = InStr(.sData, "/")
                    If lStatusIdx > 0 Then
                        .sStatus = Trim(Mid(.sData & "   ", lStatusIdx + 1, 2))
                        .sData = Strings.Left(.sData, lStatusIdx - 1)
                    End If
                    ' The CR LF is removed here only when there was no "/". The two leading spaces
                    ' let Right work on data shorter than 2 characters.
                    If Strings.Right("  " & .sData, 2) = vbCrLf Then _
                       .sData = Strings.Left(.sData, Len(.sData) - 2)
                    ' Every "U" becomes "O" and every "-" becomes "D" before the data is raised.
                    lib_3libbase_clsBaseCOM_DefInstance.COMstringGSub("U", "O", .sData)
                    lib_3libbase_clsBaseCOM_DefInstance.COMstringGSub("-", "D", .sData)
                    '
                    ' Is this a Verifone Eclipse laser reader connected through an FIC
                    ' Cash Slot?  Then we need to read the data again.  Yuck!
                    '
                    If .lIntType = 4 Then
                        bmMicrOposInsert = False  ' Initialize
                        bmMicrOposRemove = True
                        tmrDoEvents.Interval = 1000
                        tmrDoEvents.Enabled = True
                    Else
                        CodeArchitects.VB6Library.Events.VB6ByrefStringEventDispatcher.Raise(Me, "MicrReceived", .sData)
                        ' The buffer is cleared after raising, so the next read starts empty.
                        .sData = ""
                    End If
                End If
            End With

        Catch exception As Exception
            lErrNum = Err.Number
            sDesc = Err.Description
            DoErrorEventDispatcher.Raise(Me, "DoError", smCTL_NAME, lErrNum, "p_ReceiveMicr: " & sDesc)

        End Try

    End Sub 'p_ReceiveMicr

    '---------------------------------------------------------------------------------------
    ' Sub         : p_ReceiveRecPtr
    ' Date & Time : 2/4/2013 at 21:40
    ' Purpose     : In lieu of an OPOS standard for receipt printers, OPOS_CASH_DRAWER,
    '               has been made to serve.
    '---------------------------------------------------------------------------------------
    '
    Private Sub p_ReceiveRecPtr(sData As String)
        Dim lDx As Integer

        Try
            '
            ' For debug only, these lines of code.
            ' So you have a way to see what the REALLY sent.
            DebugPrintLine6("p_ReceiveRecPtr: receipt printer sent: ", p_sGetHexEquivalent(sData)) 'cr05020
            '
            Do While Len(sData) > 0
                ' StarSCP700 data goes whole to the Star parser, which keeps its own buffer. Every
                ' other control language is parsed here as an Epson ESC/POS stream.
                Select Case tmRecPtr.sControlLanguage
                    Case "StarSCP700"
                        p_ReceiveRecPtrStar(sData)
                        sData = ""
                        Exit Sub

                    Case Else
                        ' At most one of the three receive flags is set at a time, because each is
                        ' set only from the final Else, when none is set. Each pass of the loop
                        ' either consumes bytes or sets a flag, so the loop ends.
                        If tmEpsonESCPOS.bReceivingMicrData Then
                            ' MICR data from the printer ends at a NUL. Bytes after the NUL stay
                            ' in sData and are parsed again on the next pass of the loop.
                            lDx = InStr(sData, vbNullChar)
                            If lDx > 0 Then
                                If lDx > 1 Then _
                                    tmMicr.sData = tmMicr.sData & Strings.Left(sData, lDx - 1)
                                sData = Mid(sData, lDx + 1)
                                tmEpsonESCPOS.bReceivingMicrData = False
                                bMicrArmed = False
                                ' bDataReady and the timer are set only once the NUL has arrived,
                                ' so tmMicr.sData holds the whole line by then.
                                tmMicr.bDataReady = True
                                tmrDoEvents.Interval = 1
                                tmrDoEvents.Enabled = True
                            Else
                                tmMicr.sData = tmMicr.sData & sData
                                sData = ""
                            End If

                        ElseIf tmEpsonESCPOS.bReceivingStatus Then
                            ' A status is 4 bytes long, and lDx is the number still missing. For
                            ' example, with 1 byte held and 5 arriving, 3 complete the status and
                            ' the other 2 are parsed again.
                            lDx = 4 - Len(tmEpsonESCPOS.sStatus)
                            If Len(sData) >= lDx Then
                                tmEpsonESCPOS.sStatus = tmEpsonESCPOS.sStatus & Strings.Left(sData, lDx)
                                If Len(sData) > lDx Then
                                    sData = Mid(sData, lDx + 1)
                                Else
                                    sData = ""
                                End If
                                tmEpsonESCPOS.bReceivingStatus = False
                                ' A NUL in the third status byte allows the check to be read, but
                                ' only while MICR is armed. The status is still passed on below
                                ' either way.
                                If Mid(tmEpsonESCPOS.sStatus, 3, 1) = vbNullChar Then
                                    '
                                    ' Bingo!  We can read the MICR data now
                                    '
                                    If bmMicrArmed Then
                                        p_MicrWrite(tmMicr.sReadCheck)
                                    End If
                                End If
                                p_ReceiveRecPtrStatus(tmEpsonESCPOS.sStatus)
                            Else
                                tmEpsonESCPOS.sStatus = tmEpsonESCPOS.sStatus & sData
                                sData = ""
                            End If

                        ElseIf tmEpsonESCPOS.bReceivingInkStatus Then
                            lDx = 4 - Len(tmEpsonESCPOS.sInkStatus)
                            If Len(sData) >= lDx Then
                                tmEpsonESCPOS.sInkStatus = _
                                tmEpsonESCPOS.sInkStatus & Strings.Left(sData, lDx)
                                If Len(sData) > lDx Then
                                    sData = Mid(sData, lDx + 1)
                                Else
                                    sData = ""
                                End If
                                tmEpsonESCPOS.bReceivingInkStatus = False
                                p_ReceiveRecPtrInkStatus(tmEpsonESCPOS.sInkStatus)
                            Else
                                tmEpsonESCPOS.sInkStatus = tmEpsonESCPOS.sInkStatus & sData
                                sData = ""
                            End If

                        Else
                            '
                            ' Start looking for something we might recognize
                            '
                            If Strings.Left(sData, 1) = Chr(&H37) Or _
                               Strings.Left(sData, 1) = Chr(&H5F) Then
                                tmEpsonESCPOS.bReceivingMicrData = True
                                tmMicr.sData = Strings.Left(sData, 1)

                            ElseIf (Asc(Strings.Left(sData, 1)) And &H91) = &H10 Then
                                tmEpsonESCPOS.bReceivingStatus = True
                                tmEpsonESCPOS.sStatus = Strings.Left(sData, 1)
                                If Len(sData) > 1 Then
                                    sData = Mid(sData, 2)
                                Else
                                    sData = ""
                                End If

                            ElseIf Strings.Left(sData, 1) = Chr(&H35) Then
                                tmEpsonESCPOS.bReceivingInkStatus = True
                                tmEpsonESCPOS.sInkStatus = Strings.Left(sData, 1)
                                If Len(sData) > 1 Then
                                    sData = Mid(sData, 2)
                                Else
                                    sData = ""
                                End If

                            Else
                                ' Strip one byte from the buffer
                                '
                                If Len(sData) > 0 Then sData = Mid(sData, 2)
                            End If
                        End If
                End Select
            Loop

        Catch exception As Exception
            frmError.Warning("retCatapult20.p_ReceiveRecPtr", Err.Number, "Oops!")

        End Try

    End Sub 'p_ReceiveRecPtr

    '---------------------------------------------------------------------------------------
    ' Sub         : p_ReceiveRecPtrInkStatus
    ' Date & Time : 4/16/2013 at 12:50
    ' Purpose     :
    '                       Bit-numbered Status        00 = OK
    '                        Printer    is set to     03 = Paper cover is open
    '                     One Data Transmission         05 = No paper or paper end
    '                          Method.                 07 = Paper is near end
    '                       ----------------------------------------------------------
    '
    '                         Bit 0:   Drawer kick-out  0 = Drawer kick-out connector pin
    '                         pin      connector pin          3 (high level)
    '                         3        "low" level         1 = Drawer kick-out connector pin
    '                                                          3 (low level)
    '                       ----------------------------------------------------------
    '
    '                        Bit 2:    Printing paused   0 = Printing paused
    '                                                    1 = Not printing paused
    '
    '                        Bit 3:    Paper end sensor  0 = Paper present near end sensor
    '                                                    1 = Paper not present near end
    '                                                        sensor
    '
    '                        Bit 5:    Not used          0 = Fixed
    '
    '                        Bit 6:    Offline           0 = Paper cover closed
    '                                                    1 = Paper cover open
    '
    '                        Bit 7:    Not used          0 = Fixed
    '                       ----------------------------------------------------------
    '
    '                          Bit 2:    Cover open/     0 = Paper cover closed
    '                                    close                1 = Paper cover open
    '                        Bit 3:    Paper feed button 0 = Paper feed button OFF
    '                        button                       1 = Paper feed button ON
    '
    '                        Bit 5:    Not used          0 = Fixed
    '
    '                        Bit 6:    Paper out sensor  0 = Paper present
    '                                                    1 = Paper not present
    '
    '                       ----------------------------------------------------------
    '
    '                        Bit 0:    Not used          0 = Fixed
    '
    '                        Bit 1:    Auto recover      0 = Auto recover succeeded or printer
    '                                  error                  was ready
    '                                                    1 = Auto recover failed
    '
    '                        Bit 2:    Auto cutter error 0 = Auto cutter is working properly or
    '                                                        printer was ready
    '                                                    1 = Auto cutter error occurred
    '
    '                        Bit 3:    Unrecoverable     0 = No unrecoverable error or printer
    '                                  error                  was ready
    '                                                    1 = Unrecoverable error occurred
    '
    '                        Bit 5:    Not used          0 = Fixed
    '
    '                        Bit 6:    Not used          0 = Fixed
    '
    '                       ----------------------------------------------------------
    '
    '                         Bit 0:    Presenter         0 = No error
    '                                   unrecoverable
    '                                   error            1 = Presenter unrecoverable error
    '
    '                        Bit 2:    Presenter home    0 = Presenter not returned
    '                                  sensor                 (back on the sensor)
    '                                                    1 = Presenter returned (back on the
    '                                                        sensor)
    '
    '                       ----------------------------------------------------------
    '
    ' EpsonESCPOS_H6000
    ' Status transmission (hex): 35 1b 00 04 00 0d 0a 35 00 00 00 00 10 09
    '---------------------------------------------------------------------------------------
    '
    Private Sub p_ReceiveRecPtrInkStatus(sStatus As String)
        Dim bByte As Boolean
        Dim sAlert As String = ""

        Try
            sAlert = ""
            Select Case tmRecPtr.sControlLanguage
                Case "EpsonESCPOS", _
                     "EpsonESCPOS_U675"

                Case "EpsonESCPOS_H6000"

                   '----------------------------------------------------------
                   '
                   ' Byte 2:   Bit 2:    Ink cartridge 1   0 = Inserted
                   '                                      1 = Not inserted
                   '
                   '           bit 3:    Ink cartridge 2   0 = Inserted
                   '                                      1 = Not inserted
                   '
                   '           bit 5:    Not used          0 = Fixed
                   '
                   '           bit 6:    Not used          0 = Fixed
                   '
                   '----------------------------------------------------------
                   '
                    bByte = (Asc(Mid(sStatus, 2, 1)) And &H4) = &H4

                    bByte = (Asc(Mid(sStatus, 2, 1)) And &H8) = &H8

                    '----------------------------------------------------------
                    '
                    '           Bit 3:    Ink cartridge 2   0 = Ink cartridge 2 has ink
                    '                                      1 = Ink cartridge 2 is empty
                    '
                    '----------------------------------------------------------
                    '
                    bByte = (Asc(Mid(sStatus, 2, 1)) And &H2) = &H2

                    '  Byte 3
                    bByte = (Asc(Mid(sStatus, 3, 1)) And &H2) = &H2

                    '----------------------------------------------------------
                    '
                    '           Bit 0:    Ink cartridge 1   0 = Ink cartridge 1 has ink
                    '                                      1 = Ink cartridge 1 is low
                    '----------------------------------------------------------
                    '
                    bByte = (Asc(Mid(sStatus, 2, 1)) And &H1) = &H1

                    '  Byte 3
                    bByte = (Asc(Mid(sStatus, 3, 1)) And &H1) = &H1

                Case Else
                        ' EpsonESCPOS_H6000 doesn't report either of these conditions, at least
                        ' not when we test it.
                        ' You can simulate paper out by simply removing the roll of paper.
                        ' Since I can't make ink out, I'll have to take their word for that.
            End Select
            '
            ' Are we going to display an error message?
            If Len(sAlert) > 0 Then
                CodeArchitects.VB6Library.Events.VB6StringEventDispatcher.Raise(Me, "DoStatusMessage", sAlert)
            End If

        Catch exception As Exception
            frmError.Warning("retCatapult20.p_ReceiveRecPtrInkStatus", Err.Number, "Oops!")

        End Try

    End Sub 'p_ReceiveRecPtrInkStatus

    '---------------------------------------------------------------------------------------
    ' Sub         : p_ReceiveRecPtrStar
    ' Date & Time : 3/25/2011 at 17:54
    ' Purpose     : Process status bytes for the StarSCP700 laser receipt printer.
    '
    '               Status byte(s) received are split into two halves: the high nibble
    '               and the low nibble.  Since the high nibble is used to designate what
    '               the low nibble represents, the first byte determines how many
    '               bytes we're looking for.
    '
    '               The protocol allows for up to 32 bytes of data.  The first byte tells
    '               you exactly how many bytes will be returned to you.
    '
    '               So we need to account for the number of bytes received before
    '               designating the value of what was returned to us.
    '
    ' Params      : sData - Incoming data
    '---------------------------------------------------------------------------------------
    '
    Private Sub p_ReceiveRecPtrStar(sData As String)
        Dim lStatus As Integer
        Dim lDx As Integer
        Dim lStatusLen As Integer
        Dim ltStatus() As Integer
        Dim sError As String = ""
        ' Both buffers are Static. An incomplete frame left by the Exit Do below stays in
        ' sStarBuffer and is joined to the next call's data.
        Static sStarBuffer As String
        Static sKnownError As String

        Try

            '********************************************************************
            '                    Returned Status Byte(s)
            '
            '  Transmission: DLE, DC4, 06, 10 BYTES
            '   ENQ, 10, 45, 00-7f, 00-7f, 00-7f, 00-7f,
            '                       -or-
            ' DLE, DC4, 06, 2 BYTES ENQ, 10, 46
            '********************************************************************
            '
            ' In the Star protocol, ENQ is followed by the length of the entire
            ' status (including the ENQ code) to be sent, from 3 to 32 bytes.
            ' This includes the length byte, then the string length value.
            '
            ' Values range from a minimum 3 to 32 bytes maximum.
            '
            ' NOTE THIS ONLY SUPPORTS VALUES 1 THROUGH 32!
            sStarBuffer = sStarBuffer & sData

            '
            ' Start by stripping out nonsense characters
            '
            Do While Len(sStarBuffer) > 0
                lStatus = Asc(Strings.Left(sStarBuffer, 1))
                ' Only an odd byte can start a Star status. An even byte, or an odd byte with no
                ' known length, is dropped one at a time until a valid start byte leads the
                ' buffer.
                If (lStatus Mod 2) = 1 Then
                    If lStatus = 15 Then
                        lStatusLen = 7
                    ElseIf lStatus = 35 Then
                        lStatusLen = 8
                    ElseIf lStatus >= 33 And lStatus < 47 Then
                        ' Odd bytes from 33 up to 45 give a length of (lStatus - 31) / 2 + 7.
                        ' Because lStatus is odd the division is exact: 33 gives 8, 37 gives 10,
                        ' 45 gives 14. The value 35 is caught just above and gives 8, so the
                        ' formula never runs for it.
                        lStatusLen = (lStatus - 31) / 2 + 7
                    Else
                        lStatusLen = 0
                    End If
                    If lStatusLen > 0 Then
                        If lStatusLen <= Len(sStarBuffer) Then
                            ' The array runs from 0 to lStatusLen, and element 1 holds the first
                            ' byte. The shortest length is 7, so the fixed indexes 3 to 6 below
                            ' are always in range.
                            ReDim ltStatus(lStatusLen)
                            For lDx = 1 To lStatusLen
                                ltStatus(lDx) = Asc(Mid(sStarBuffer, lDx, 1))
                            Next lDx

                            If lStatusLen < Len(sStarBuffer) Then
                                sStarBuffer = Mid(sStarBuffer, lStatusLen + 1)
                            Else
                                sStarBuffer = ""
                            End If

                            ' Only the first matching condition is reported, in this order of
                            ' priority. A frame with both the cover open and the paper empty
                            ' reports only the cover.
                            If (ltStatus(3) And &H20) <> 0 Then
                                sError = "Cover open."

                            ElseIf (ltStatus(6) And &H8) <> 0 Then
                                sError = "Paper empty."

                            ElseIf (ltStatus(4) And &H40) <> 0 Then
                                sError = "Printing stopped due to " & _
                                             "high temperature print head."

                            ElseIf (ltStatus(4) And &H8) <> 0 Then
                                sError = "Auto cutter error."

                            ElseIf (ltStatus(4) And &H4) <> 0 Then
                                sError = "Mechanical error."

                            ElseIf (ltStatus(3) And &H8) <> 0 Then
                                sError = "Offline"

                            ElseIf (ltStatus(5) And &H40) <> 0 Then
                                sError = "Buffer overflow."

                            ElseIf (ltStatus(6) And &H4) <> 0 Then
                                sError = "Paper almost out."
                            End If

                            If Len(sError) > 0 Then
                                ' sKnownError is Static and changes only when an error is found.
                                ' The same error text from later frames is therefore raised once,
                                ' and again only after a different error has been reported.
                                If sError <> sKnownError Then
                                    DoErrorEventDispatcher.Raise(Me, "DoError", "p_ReceiveRecPtrStar", eretErrCode.lgErrTooMuchRx, sError)
                                    sKnownError = sError
                                End If
                            End If

                        Else
                            ' We haven't got enough characters yet to satisfy this status
                            ' message, so we must exit and wait for enough to come in.
                            ' We'll lose everything up to this point, but that's the
                            ' best we can hope for.  We're not going to buffer up
                            ' everything received.
                            Exit Do
                        End If

                    Else
                        sStarBuffer = Strings.Right(sStarBuffer, Len(sStarBuffer) - 1)
                    End If

                Else
                    sStarBuffer = Strings.Right(sStarBuffer, Len(sStarBuffer) - 1)
                End If

            Loop

        Catch exception As Exception
            frmError.Warning("retCatapult20.p_ReceiveRecPtrStar", Err.Number, "Oops!")

        End Try

    End Sub 'p_ReceiveRecPtrStar

End Class
