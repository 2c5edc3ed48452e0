' Polls HID cash drawers for status and feeds pin pad downloads one file line per call. A drawer
' read is throttled to once per 500 ms. It then opens the device, writes one output report, passes
' any reply to p_ReceiveCashDrawer and closes the handle again. The parameter and program
' downloads share one line reader and one pair of block counters, so only one can be in progress
' at a time. Each download counts the file's lines on its first call and then sends one line per
' call. On the last line it may set the close and reopen flags and a tick that
' p_IbmEftDoReopenport later acts on. Error bell and file lookup requests go out through
' p_IbmEftSend as well.
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.Win32
Imports CodeArchitects.VB6Library

Partial Public Class retCatapult20
    Inherits CodeArchitects.VB6Library.VB6UserControl

    '
    '
    '
    '
    '
    Private Sub p_HidReadCashDrawer(ByVal lDrawerNumber As Integer)
        '
        ' Purpose: Ask the cash drawer for status.
        '
        Static lmHidReadCDTickMin As Integer
        Dim lReportID, liInx, lNumBytesRead As Integer
        Dim lTickCount As Integer
        Dim sReceivedData As String
        Dim sHidOutput As String
        '
        sReceivedData = ""
        sHidOutput = ""
        '
        Try
            ' Only HID drawers whose stored handle is not -1 are polled; any other drawer returns
            ' at once.
            With tmCashDrawer(lDrawerNumber)
                'ok, we are hiding in the cash drawer logic, so make sure we are really hid and on
                If Not .bHid Then
                    Exit Sub
                End If
                If .oHid.lHandle = -1 Then
                    Exit Sub
                End If
                lTickCount = GetTickCount()
                ' The Static minimum starts at 0. If the tick count has dropped below it, for
                ' example after GetTickCount wraps to a negative Integer, it is reset so polling
                ' does not stall.
                If lTickCount < lmHidReadCDTickMin Then
                    lmHidReadCDTickMin = lTickCount
                End If
                ' CLng widens both sides to 64 bits, so adding 500 near the Integer maximum cannot
                ' overflow. Example: last poll at 10000 means a call at 10300 returns, while one
                ' at 10500 goes ahead and stores 10500.
                If CLng(lTickCount) < CLng(lmHidReadCDTickMin) + 500 Then
                    Exit Sub
                End If
                lmHidReadCDTickMin = lTickCount
                'open handle, remember that it is not shared so we have to take a break after closing it
                If p_bHidOpen(.oHid) Then
                    ' Capabilities are read before each write because p_HidWriteReport sizes its
                    ' buffer from OutputReportByteLength.
                    p_HidGetDeviceCapabilities(.oHid)
                    '
                    .oHid.xOutputData(1) = 0
                    .oHid.xOutputData(2) = 128
                    '
                    p_HidWriteReport(.oHid)
                    ' p_lHidRead fills sReceivedData by reference, and only a non-empty reply is
                    ' handed on to the drawer parser.
                    lNumBytesRead = p_lHidRead(.oHid, sReceivedData)
                    '
                    If Len6(sReceivedData) > 0 Then
                        p_ReceiveCashDrawer(lDrawerNumber, sReceivedData)
                    End If
                    '
                    'close the port
                    p_HidClose(.oHid)
                End If
            End With
            '
        Catch ex As Exception
            ' Any exception is reported with its Err number and the poll simply ends.
            frmError.Warning("retCatapult20.p_HidReadCashDrawer", Err.Number, "Oops!")
            Exit Sub
        End Try
        '
    End Sub
    ''' <summary>
    ''' Sends oHid.xOutputData as one output report; p_HidGetDeviceCapabilities must already have
    ''' filled oCapabilities.
    ''' </summary>
    Private Sub p_HidWriteReport(ByRef oHid As P_HID_T)
        Dim lLastError As Integer
        Dim liInx, liNumberOfBytesWritten, liNumberOfBytesIn, lReportID As Integer
        Dim sBuffer As String = ""
        '
        Try
            If oHid.lHandle = -1 Then Exit Sub
            ' The buffer starts with a null report ID and is followed by xOutputData(1) to
            ' xOutputData(length-1). For an OutputReportByteLength of 9 that gives 1 + 8 = 9
            ' characters.
            sBuffer = vbNullChar
            For liInx = 2 To oHid.oCapabilities.OutputReportByteLength
                sBuffer = sBuffer & Chr6(oHid.xOutputData(liInx - 1))
            Next liInx
            liNumberOfBytesIn = 0
            ' WriteFile's return value is stored here, and liNumberOfBytesIn receives the count it
            ' actually wrote.
            liNumberOfBytesWritten = API.WriteFile(oHid.lHandle, sBuffer, lCOMclng(sCOMcstrFromInt(oHid.oCapabilities.OutputReportByteLength)), liNumberOfBytesIn, 0)
        Catch ex As Exception
            frmError.Warning("retCatapult20.p_HidWriteReport", Err.Number, "Oops!")
            Exit Sub
        End Try
        ' A zero return means the write failed, so the Win32 last error is read at once and
        ' reported.
        If liNumberOfBytesWritten = 0 Then
            lLastError = API.GetLastError()
            frmError.Warning("retCatapult20.p_HidWriteReport", lLastError, "WriteFile failed.")
        End If
        '
Done:
        '
    End Sub
    '
    Private Sub p_IbmEftDoReopenport()
        '
        ' Purpose: Here we want definitely to take the chance to reopen the pinPad port.
        '
        '
        Try
            '
            If lmIbmEftDoReopenPortTick > GetTickCount() / 10 Then
                ' Tick values here are GetTickCount()/10, in 10 ms units. Nothing happens until
                ' the scheduled tick has passed.
                Exit Sub
            End If
            '
            If bmIbmEftDoClosePort = True Then
                '
                p_LogMsg("p_IbmEftDoReopenport", "Closing pinPad port.")
                '
                p_PinPadCommPortOpen = False
                ' Example: at 1,000,000 ms the stored tick becomes 100,000 + 6000, so no further
                ' action is taken for 60 seconds.
                lmIbmEftDoReopenPortTick = GetTickCount() / 10 + 6000   ' 1 Minute.
                '
                bmIbmEftDoClosePort = False
                ' The close branch clears both flags, so a later call with the close flag False
                ' takes the reopen branch.
                bmIbmEftDoReopenPort = False
                If bmIgmEftDownloadSendMsgWhenDone Then
                    ' The completion event fires only after a download that asked for it, and the
                    ' flag is cleared so it fires once.
                    RaiseEvent PinPadDownloadEvent(True, "")
                End If
                bmIgmEftDownloadSendMsgWhenDone = False
                '
            Else
                '
                p_LogMsg("p_IbmEftDoReopenport", "Reopening pinPad port.")
                '
                p_PinPadCommPortOpen = True
                bmIbmEftDoReopenPort = False
                '
            End If
            '
        Catch ex As Exception
            ' Nothing to display.
            Exit Sub
        End Try
        '
        '
    End Sub
    ''' <summary>
    ''' Must be called repeatedly: each call sends the next line of the parameter file until every
    ''' line has been sent.
    ''' </summary>
    Private Sub p_IbmEftDownloadParameter()
        '
        ' Purpose: Tell the pin pad to download a parameter file.
        '
        Dim sParameterFileLine As String = ""
        Dim sParameterData As String = ""
        '
        Try
            '
            If bmIbmEftDownloadingParameterFile = False Then
                '
                omIbmEftFileLineReader = New lib_3libbase.FileLineReader
                ' The first pass only counts lines to size the progress form and set the end test.
                ' The file is then reopened so reading starts again at its first line.
                omIbmEftFileLineReader.FileOpen(smIbmEftParameterFileName)
                '
                lmIbmEftDownloadBlockCount = 0
                lmIbmEftDownloadBlockCurrent = 0
                '
                Do While omIbmEftFileLineReader.bEOF() = False
                    sParameterFileLine = omIbmEftFileLineReader.sFileLineInput()
                    lmIbmEftDownloadBlockCount = lmIbmEftDownloadBlockCount + 1
                Loop
                omIbmEftFileLineReader.FileClose()
                '
                omIbmEftFileLineReader = New lib_3libbase.FileLineReader
                omIbmEftFileLineReader.FileOpen(smIbmEftParameterFileName)
                '
                bmIbmEftDownloadingParameterFile = True
                '
                frmPinPadDownload.MeShow("Updating PinPad displays and logos", False, lmIbmEftDownloadBlockCount)
                '
            End If
            '
            sParameterFileLine = omIbmEftFileLineReader.sFileLineInput()
            ' Parameter lines are sent exactly as read, unlike program lines, which get a header
            ' and a trailing character.
            sParameterData = sParameterFileLine
            '
            p_IbmEftSend(sParameterData, True)
            '
            lmIbmEftDownloadBlockCurrent = lmIbmEftDownloadBlockCurrent + 1
            '
            frmPinPadDownload.StatusUpdate(lmIbmEftDownloadBlockCurrent, Me)
            '
            If lmIbmEftDownloadBlockCurrent >= lmIbmEftDownloadBlockCount Then
                '   
                omIbmEftFileLineReader.FileClose()
                ' Example: with a 3-line file the third call reaches 3 >= 3 and finishes. With an
                ' empty file the count is 0, so the first call already meets the end test.
                bmIbmEftDownloadingParameterFile = False
                Unload6(frmPinPadDownload)
                '  
                smIbmEftParameterLevel = tmPinPad.sParameterLevel
                '
                '1.34
                If lmIbmEftFileSystemLevel > 3 Then
                    ' Only pin pads reporting a file system level above 3 get the port cycle. It
                    ' is scheduled 300 units (3 seconds) ahead, and the queue timer interval is
                    ' capped at 100 ms.
                    lmIbmEftDoReopenPortTick = GetTickCount() / 10 + 300
                    bmIbmEftDoClosePort = True
                    bmIbmEftDoReopenPort = True
                    bmIgmEftDownloadSendMsgWhenDone = True
                    If tmrQueueTimer.Interval > 100 Then
                        tmrQueueTimer.Interval = 100
                    End If
                End If
                '
            End If
            '
        Catch ex As Exception
            frmError.Warning("retCatapult20.p_IbmEftDownloadParameter", Err.Number, "Oops!")
            Exit Sub
        End Try
        '
    End Sub
    ''' <summary>
    ''' Works like the parameter download, one program file line per call, and shares the same
    ''' reader and counters.
    ''' </summary>
    Private Sub p_IbmEftDownloadProgram(ByVal sRequest As String)
        '
        ' Purpose: Tell the pinpad to download a program.  This doesn't take long since they are so small comparatively.
        '
        Dim sProgramFileLine As String = ""
        Dim sProgramData As String = ""
        '
        Try
            '
            If bmIbmEftDownloadingProgramFile = False Then
                '
                omIbmEftFileLineReader = New lib_3libbase.FileLineReader
                omIbmEftFileLineReader.FileOpen(smIbmEftProgramFileName)
                '
                lmIbmEftDownloadBlockCount = 0
                lmIbmEftDownloadBlockCurrent = 0
                '
                Do While omIbmEftFileLineReader.bEOF() = False
                    sProgramFileLine = omIbmEftFileLineReader.sFileLineInput()
                    lmIbmEftDownloadBlockCount = lmIbmEftDownloadBlockCount + 1
                Loop
                omIbmEftFileLineReader.FileClose()
                '
                omIbmEftFileLineReader = New lib_3libbase.FileLineReader
                omIbmEftFileLineReader.FileOpen(smIbmEftProgramFileName)
                '
                frmPinPadDownload.MeShow("Updating PinPad programs", True, lmIbmEftDownloadBlockCount)
                '
                bmIbmEftDownloadingProgramFile = True
                '
            End If
            '
            sProgramFileLine = omIbmEftFileLineReader.sFileLineInput()
            ' Each line is wrapped between the fixed "02.00000001" prefix and an ASCII 28 (file
            ' separator) character.
            sProgramData = "02.00000001" & sProgramFileLine & Chr6(28)
            '
            p_IbmEftSend(sProgramData, True)
            '
            lmIbmEftDownloadBlockCurrent = lmIbmEftDownloadBlockCurrent + 1
            '
            frmPinPadDownload.StatusUpdate(lmIbmEftDownloadBlockCurrent, Me)
            '
            If lmIbmEftDownloadBlockCurrent >= lmIbmEftDownloadBlockCount Then
                '   
                omIbmEftFileLineReader.FileClose()
                bmIbmEftDownloadingProgramFile = False
                Unload6(frmPinPadDownload)
                '  
                smIbmEftProgramLevel = tmPinPad.sProgramLevel
                '
                '1.34
                If bmIbmEftParameterDownloadExpected = False Then
                    ' When a parameter download is still expected, the port cycle is left to the
                    ' end of that download instead.
                    If lmIbmEftFileSystemLevel > 3 Then
                        lmIbmEftDoReopenPortTick = GetTickCount() / 10 + 300
                        bmIbmEftDoClosePort = True
                        bmIbmEftDoReopenPort = True
                        bmIgmEftDownloadSendMsgWhenDone = True
                        If tmrQueueTimer.Interval > 100 Then
                            tmrQueueTimer.Interval = 100
                        End If
                    End If
                End If
                '
            End If
            '
        Catch ex As Exception
            frmError.Warning("retCatapult20.p_IbmEftDownloadProgram", Err.Number, "Oops!")
            Exit Sub
        End Try
        '
    End Sub
    Private Sub p_IbmEftErrorBell()
        '
        ' Purpose: Tell the pinPad to undo the last x-offs.
        '
        Try
            '
            If lmIbmEftFileSystemLevel > 6 Then
                ' Only pin pads reporting a file system level above 6 get this request; lower
                ' levels are skipped silently.
                lmIbmEftErrorBellCount = 1
                p_IbmEftSend("51.33", False)
                tmrDoEvents.Interval = 100
                tmrDoEvents.Enabled = True
                ' The bell time is set 110 units (1.1 seconds) ahead, while tmrDoEvents is started
                ' at a 100 ms interval.
                lmIbmEftErrorBellTime = GetTickCount() / 10 + 110
            End If
            '
        Catch ex As Exception
            frmError.Warning("retCatapult20.p_IbmEftErrorBell", Err.Number, "Oops!")
            Exit Sub
        End Try
        '
    End Sub
    Private Sub p_IbmEftFindFile(ByVal sFileName As String)
        '
        ' Purpose: Tell the pinPad to report its inventory of files, so I can eventually decide whether to send some more assets to the pin pad.
        '
        ' These files are normally going to be logos and data screen.
        '
        Try
            '
            lmIbmEftFindFileCount = lmIbmEftFindFileCount + 1
            ' The name list is 1-based and grows by one per request, so index 0 is never filled
            ' and names stay in request order.
            ReDim Preserve smIbmEftFindFileNames(lmIbmEftFindFileCount)
            smIbmEftFindFileNames(lmIbmEftFindFileCount) = sFileName
            '
            p_IbmEftSend("63." & sFileName & Chr6(28) & "1", True)
            '
        Catch ex As Exception
            frmError.Warning("retCatapult20.p_IbmEftFindFile", Err.Number, "Oops!")
            Exit Sub
        End Try
        '
    End Sub
    '
End Class
