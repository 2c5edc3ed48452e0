' Drives the control's device lifecycle and the input arming that depends on it. Setting Enabled
' to True resets the IBM EFT message state, starts the log, reads configuration, and then opens
' serial, MSComm, LPT, USB, OPOS and form-based devices according to each device's interface type
' code. Setting it to False disarms inputs, closes ports and OPOS devices, unloads the forms and
' clears the per-device flags. The magstripe, MICR and printer properties only act while bmEnabled
' is set and their own flag is on. Each arming setter dispatches on the device's lIntType, and
' failures are reported through the DoError event or frmError.Warning rather than being thrown.
Option Strict Off
Option Explicit On

Imports CodeArchitects.VB6Library
Imports System.ComponentModel

Partial Public Class retCatapult20
    Inherits VB6UserControl

    'enable/disable control
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
    Public Property [Enabled]() As Boolean
		Get
			' The getter returns the cached flag only and never queries any device.
			[Enabled] = bmEnabled
		End Get
		Set(ByVal bNewValue As Boolean)
			Dim e As Integer
			Dim iError As Integer
			Dim sResp As String = ""
			Dim o As Integer
			Dim ex As Exception
			
			Try
			
				' At design time the setter raises error 394, which the Catch turns into a DoError
				' event, so no device is touched outside user mode.
				If Not Ambient.UserMode Then
					Err.Raise(394)
				End If
				
				' Assigning the current value again is a no-op, so a repeated enable does not
				' reopen ports that are already held.
				If bNewValue = bmEnabled Then Exit Property
				
				If bNewValue = True Then
	                ' The preference is read again on every enable, with True as the default when
	                ' it is absent.
	                bmTossDuplicateBalanceMsgs = lib_3libbase_clsBaseINI_DefInstance.bINIsysGetPreference("TossDuplicateBalanceMsgs", True)
	                ' The EFT waiting message, queue count, sent flags, transmit block, expected
	                ' response and retry count are all reset, so a new session starts with an
	                ' empty EFT exchange.
	                smFiveSecondIbmEftMsgWaiting = ""
	                lmIbmEftQueueCount = 0
	                bmIbmEftSent = False
	                smIbmEftTransmitBlock = ""
	                smIbmEftResponseToCome = ""
	                lmIbmEftRetryCount = 0

	                ' Logging starts before configuration and port opening so that the p_LogMsg
	                ' calls below have a log to write to; p_LogClose at the end of the disable
	                ' path mirrors it.
	                p_LogInit()

	                p_InitOsVersionInfo()

	                'Check preferences.ini for default values
	                p_GetConfig()
	                bmIbmEftOfflineSent = False

	                ' Set before any port is opened. Any exception later in this sequence lands in
	                ' the Catch, which leaves it True so a later disable can close what was opened.
	                bmEnabled = True
	                ' The loops run from index 1, so element 0 of each port array is never opened.
	                ' A configured port whose index equals the handheld's port is skipped. A port
	                ' that fails to open is only logged, and enabling continues with the remaining
	                ' devices.
	                e = UBound6(tmCOM)
	                For o = 1 To e
	                    If tmCOM(o).lCommPort Then
	                        If tmHandheld.lPort <> o Then
	                            If Not p_bOpenCommPort(o) Then
	                                p_LogMsg("3ret20.Enabled", "Could not open COM" & o)
	                            End If
	                        End If
	                    End If
	                Next
	                ' The tick and debt counters are cleared before any MSComm port is opened.
	                lmMscomTicks = 0
	                lmMscomDebt = 0
	                e = UBound6(tmMSCOM)
	                For o = 1 To e
	                    If tmMSCOM(o).lCommPort Then
	                        If tmHandheld.lPort <> o Then
	                            If Not p_bOpenMsCommPort(o) Then
	                                p_LogMsg("3ret20.Enabled", "Could not open COM" & o)
	                            End If
	                        End If
	                    End If
	                Next

	                'Open UNKNOWN devices
	                e = UBound6(tmLPT)
	                For o = 1 To e
	                    If tmLPT(o).lPort Then
	                        ' Each configured LPT device gets a free file number and is opened in
	                        ' binary mode with record length 1; bOpened records that the handle is
	                        ' now held.
	                        tmLPT(o).iFD = FreeFile6()
	                        FileOpen6(tmLPT(o).iFD, tmLPT(o).sPortName, OpenMode.Binary, OpenAccess.Default, OpenShare.Default, 1)
	                        tmLPT(o).bOpened = True
	                    End If
	                Next

	                'Open Printer
	                If tmRecPtr.lIntType = 5 Then
	                    p_UsbOpenPrinter()
	                End If
	                ' Any spooled receipt data is discarded on enable, whatever the printer type.
	                tmRecPtr.sSpooledData = ""
	                If tmCustDisp.lIntType = 4 Then
	                    p_OposOpenCustDisp()
	                End If

	                'Open OPOS Printer
	                If tmRecPtr.lIntType = 4 Then
	                    p_OposOpenPrinter()
	                End If
	                ' Only the first magstripe element is checked for OPOS here, although the
	                ' arming loop walks every element.
	                If tmMagstripe(1).lIntType = 4 Then
	                    p_OposOpenMagstripe()
	                End If
	                If tmMicr.lIntType = 4 Then
	                    p_OposOpenMicr()
	                End If
	                ' Barcode scanners open only when bmPacBarcode is set. The second scanner is
	                ' opened only when the array's upper bound is above 1.
	                If bmPacBarcode Then
	                    If tmBarcode(1).lIntType = 4 Then
	                        p_OposOpenBarcode(1)
	                    End If

	                    If UBound6(tmBarcode) > 1 Then
	                        If tmBarcode(2).lIntType = 4 Then
	                            p_OposOpenBarcode(2)
	                        End If
	                    End If
	                End If

	                ' Both signature capture slots are checked at fixed indices 1 and 2.
	                If tmSigCap(1).lIntType = 4 Then
	                    p_OposOpenSigCap(1)
	                End If

	                If tmSigCap(2).lIntType = 4 Then
	                    p_OposOpenSigCap(2)
	                End If

					If tmScale.lIntType = 4 Then
						p_OposOpenScale()
					End If
					If tmPinPad.lIntType = 4 Then
						p_OposOpenPinPad()
					End If

					'currently only supports 7P but may need to incorporate mag swipe
					If tmPAC.lDataPort <> 0 Then
	                    ' A nonzero PAC data port is handed to the native methods object before
	                    ' any input is armed.
	                    lib_3enum10_clsNativeMethods3hpac32_DefInstance.SetPACPort(tmPAC.lDataPort) 'tell thermal dll which port we will be using
					End If

	                If tmCustDisp.lIntType = 10 Then
	                    p_CustDispShowWindow()
	                End If

	                '*************************************************************************************

	                If tmRecPtr.lIntType = 10 Then
	                    frmRecPtr.Show(0)
	                End If
	                If tmScale.lIntType = 10 Then
	                    frmScale.Show(0)
	                End If
	                If tmPinPad.lIntType = 10 Then
	                    frmVirtPP.MeShow(Me)
	                End If
	                ' One shared form serves all type-10 input devices and is shown once if any of
	                ' them uses type 10; the flags tell it which panels apply. Example: if only
	                ' cash drawer 2 is type 10, the fourth argument is True and all the others are
	                ' False.
	                If tmBarcode(1).lIntType = 10 Or tmBarcode(2).lIntType = 10 Or
	                   tmMagstripe(1).lIntType = 10 Or
	                   tmCashDrawer(1).lIntType = 10 Or tmCashDrawer(2).lIntType = 10 Or
	                   tmMicr.lIntType = 10 Then
	                    frmVirtual.MeShow(Me, tmBarcode(1).lIntType = 10, tmBarcode(2).lIntType = 10, tmMagstripe(1).lIntType = 10, tmCashDrawer(1).lIntType = 10 Or tmCashDrawer(2).lIntType = 10, tmMicr.lIntType = 10)
	                End If
	                '*************************************************************************************

	                If bmPinPadApp Then
	                    p_PinPadVersionCheck()
	                End If

	                'Initialize device
	                If Len6(tmRecPtrCodes.sInitialize) > 0 Then
	                    p_RecPtrQueue(tmRecPtrCodes.sInitialize)
	                End If
	                If Len6(tmMicr.sInitialize) > 0 Then
	                    p_MicrWrite(tmMicr.sInitialize)
	                End If

					' For cash drawer 1, USB type 5 and OPOS type 4 are both checked; drawer 2 is
					' checked only for OPOS and TCP/IP.
					If tmCashDrawer(1).lIntType = 5 Then
						p_UsbOpenCashDrawer(1)
					End If
	                If tmCashDrawer(1).lIntType = 4 Then
	                    p_OposOpenCashDrawer(1)
	                End If
	                If tmCashDrawer(2).lIntType = 4 Then
	                    p_OposOpenCashDrawer(2)
	                End If
	                ' TCP/IP cash drawers get their buzzer setting.
	                If tmCashDrawer(1).lIntType = lmINT_TCPIP Then
	                    p_TcpipCashDrawerInit(1)
	                End If

	                If tmCashDrawer(2).lIntType = lmINT_TCPIP Then
	                    p_TcpipCashDrawerInit(2)
	                End If

	                If bmAppIsPos = True Then
	                    p_TcpRecMonConnect()
	                End If

	            Else
	                'Disable control
	                If bmBarcodeArmed Then
	                    bBarcodeArmed = False
	                End If
	                If bmMagstripeArmed Then
	                    bMagstripeArmed = False
	                End If
	                If bmMicrArmed Then
	                    bMicrArmed = False
	                End If
	                ' With a PAC command port configured, the pending queue count and the
	                ' selected-device marker are reset before the ports close.
	                If tmPAC.lCmdPort > 0 Then
	                    lmQueueCount = 0
	                    imSelected = 0
	                End If
	                ' Ports close before the OPOS and form devices are shut down.
	                p_ClosePorts()

	                If tmRecPtr.lIntType = 4 Then
	                    p_OposClosePrinter()
	                End If
	                If tmMicr.lIntType = 4 Then
	                    p_OposCloseMicr()
	                End If
	                If tmMagstripe(1).lIntType = 4 Then
	                    p_OposCloseMagstripe()
	                End If
	                If tmBarcode(1).lIntType = 4 Then
	                    p_OposCloseBarcode(1)
	                End If
	                If UBound6(tmBarcode) > 1 Then
	                    If tmBarcode(2).lIntType = 4 Then
	                        p_OposCloseBarcode(2)
	                    End If
	                End If
	                If tmCustDisp.lIntType = 4 Then
	                    p_OposCloseCustDisp()
	                End If
	                If tmScale.lIntType = 4 Then
	                    p_OposCloseScale()
	                End If
	                If tmPinPad.lIntType = 4 Then
	                    p_OposClosePinPad()
	                End If

	                If tmCustDisp.lIntType = 10 Then
	                    p_CustDispUnloadWindow()
	                End If

	                If tmRecPtr.lIntType = 10 Then
	                    Unload6(frmRecPtr)
	                End If
	                If tmScale.lIntType = 10 Then
	                    Unload6(frmScale)
	                End If
	                If tmPinPad.lIntType = 10 Then
	                    ' The poll timer would otherwise go on writing to the unloaded pad.
	                    tmrIbmEftPoll.Enabled = False
	                    Unload6(frmVirtPP)
	                End If
	                ' This uses the same condition as the show step on enable, so the shared form
	                ' is unloaded exactly when it was shown.
	                If tmBarcode(1).lIntType = 10 Or tmBarcode(2).lIntType = 10 Or
	                   tmMagstripe(1).lIntType = 10 Or
	                   tmCashDrawer(1).lIntType = 10 Or tmCashDrawer(2).lIntType = 10 Or
	                   tmMicr.lIntType = 10 Then
	                    Unload6(frmVirtual)
	                End If

	                If tmCashDrawer(1).lIntType = 4 Then
	                    p_OposCloseCashDrawer(1)
	                End If
	                If tmCashDrawer(2).lIntType = 4 Then
	                    p_OposCloseCashDrawer(2)
	                End If

	                If bmAppIsPos = True Then
	                    p_TcpRecMonDisconnect()
	                End If

	                ' With bmNoDevices True, every *Enabled getter in this class returns False.
	                ' The per-device flags are also cleared, so after a re-enable each device must
	                ' be switched on again.
	                bmNoDevices = True
	                bmW40Enabled = False
	                bmW80Enabled = False
	                bmPacMagstripe = False
	                bmPacMicr = False
	                bmPacBarcode = False
	                bmPacCashOne = False
	                bmPacCashTwo = False
	                bmPacCustDisp = False

	                ' The log closes and the flag clears last, so anything logged during shutdown
	                ' still reaches the log.
	                p_LogClose()
	                bmEnabled = False
	            End If

	        Catch ex
	            ' When a disable fails partway, the flag is still forced to False. A failed enable
	            ' keeps it True, as described above.
	            If bNewValue = False Then bmEnabled = False
	            iError = Err.Number
	            sResp = Err.Description
	            ' Error numbers 8005 and 8002 are replaced with operator-readable text; any other
	            ' error keeps its own description.
	            If iError = 8005 Then
	                sResp = "Retail device port is already open." & vbCrLf & "Check for another application running on that port."
	            ElseIf iError = 8002 Then
	                sResp = "Invalid retail device port is defined." & vbCrLf & "Check your retail device settings."
	            End If
				' The number is passed to DoError as an eretErrCode together with the control
				' name, so handlers see the same codes whichever path failed.
				Dim prevValue_iError As eretErrCode = iError
				DoErrorEventDispatcher.Raise(Me, "DoError", smCTL_NAME, prevValue_iError, sResp)
				iError = prevValue_iError
			End Try
        End Set
    End Property

    Public Property bMagstripeArmed() As Boolean 'arm magstripe device
        Get
            bMagstripeArmed = bmMagstripeArmed
        End Get
        Set(ByVal bNewArming As Boolean)


            Dim e As Integer
            Dim n As Integer
            Dim ex As Exception
            Try

                ' While the control is disabled, arming and disarming have no effect.
                If bmEnabled = False Then
                    Exit Property
                End If

                ' Arming the magstripe first disarms the barcode scanner. This happens even when
                ' the magstripe itself is disabled, because it comes before the bmPacMagstripe
                ' check.
                If bNewArming = True AndAlso bBarcodeArmed Then bBarcodeArmed = False

                If bmPacMagstripe = False Then
                    Exit Property
                End If

                ' Repeating the current value is a no-op, so no device command is sent twice.
                If bmMagstripeArmed = bNewArming Then Exit Property 'are we arming to the same value?

                ' The flag is stored before the device calls. If one of them throws, the flag
                ' keeps the new value and the error goes to DoError.
                bmMagstripeArmed = bNewArming 'assign new value to global semaphore
                If bmMagstripeArmed Then 'is it being armed?
                    e = UBound6(tmMagstripe)
                    For n = 1 To e 'loop thru magstripe devices (probably just one, but could be 2 some day)
                        ' Type 1 raises DTR on the serial port, type 3 queues a PAC command, type
                        ' 4 drives the OPOS reader, type 6 does nothing and type 10 arms the form.
                        Select Case tmMagstripe(n).lIntType
                            Case 1
                                Comm(tmMagstripe(n).lPort).DTREnable = True
                            Case 3
                                p_QueueAdd(3, tmPAC.lDataPort, 7, 8, "")
                            Case 4
                                OPOSMSR.TransmitSentinels = True
                                OPOSMSR.DeviceEnabled = True
                                ' Buffered input is cleared before data events are enabled, so a
                                ' swipe left from before arming does not fire an event.
                                OPOSMSR.ClearInput()
                                OPOSMSR.DataEventEnabled = True
                            Case 6
                            Case 10
                                frmVirtual.ArmMagstripe()

                        End Select
                    Next

                Else 'disarm it
                    e = UBound6(tmMagstripe)
                    For n = 1 To e
                        Select Case tmMagstripe(n).lIntType
                            Case 1
                                Comm(tmMagstripe(n).lPort).DTREnable = False
                            Case 3
                                ' The PAC disarm is queued only when imSelected is 8, the same
                                ' value passed as the fourth argument when arming.
                                If imSelected = 8 Then
                                    p_QueueAdd(3, tmPAC.lDataPort, 3, 4, "")
                                End If
                            Case 4
                                ' The OPOS reader is disarmed in the reverse order of arming: data
                                ' events stop first, then the device is disabled.
                                OPOSMSR.DataEventEnabled = False
                                OPOSMSR.DeviceEnabled = False
                            Case 6
                            Case 10
                                frmVirtual.DisarmMagstripe()
                        End Select
                    Next
                End If

            Catch ex
                ' The error number is captured before the event is raised and written back
                ' afterwards, so Err.Number is the same after the handler runs.
                Dim prevValue_Number As eretErrCode = Err.Number
                DoErrorEventDispatcher.Raise(Me, "DoError", smCTL_NAME, prevValue_Number, "bMagstripeArmed: " & Err.Description)
                Err.Number = prevValue_Number
            End Try
        End Set
    End Property
	
	'enable/disable control
	Public Property bMagstripeEnabled() As Boolean
        Get
            ' The getter returns True only when the flag is set and bmNoDevices is False. Example:
            ' bmPacMagstripe True with bmNoDevices True reads as False.
            bMagstripeEnabled = bmPacMagstripe And bmNoDevices = False
        End Get
        Set(ByVal bNewEnabled As Boolean)
            If bNewEnabled = False Then
                ' The device is disarmed while bmPacMagstripe is still True, because the arming
                ' setter exits early once that flag is False.
                bMagstripeArmed = False
            End If
            bmPacMagstripe = bNewEnabled
        End Set
    End Property
	
	'enable/disable control
    Public Property bMicrArmed() As Boolean
        Get
            bMicrArmed = bmMicrArmed
        End Get
        Set(ByVal bNewArming As Boolean)
            Try

                If bmEnabled = False Then
                    Exit Property
                End If

                If bmPacMicr = False Then
                    Exit Property
                End If

                ' As with the magstripe, the control must be enabled, MICR must be on, and the
                ' value must change before anything is sent.
                If bmMicrArmed = bNewArming Then Exit Property

                bmMicrArmed = bNewArming
                'Arm port
                If bmMicrArmed Then

                    ' For OPOS MICR, arming makes no OPOS call here. It sets bmMicrOposInsert and
                    ' starts tmrDoEvents at 1000 ms.
                    If tmMicr.lIntType = 4 Then
                        bmMicrArmed = True
                        bmMicrOposInsert = True
                        tmrDoEvents.Interval = 1000
                        tmrDoEvents.Enabled = True

                    Else

                        ' With bmMicrWin7Fix set, the serial port is closed unless this is the
                        ' first arm, and a reopen is scheduled. Example: if GetTickCount returns
                        ' 10000, lmMicrComOpenTime becomes 10250 and the timer ticks every 250 ms.
                        If bmMicrWin7Fix Then
                            If bmMicrFirstArm = False Then
                                Comm(tmMicr.lPort).PortOpen = False
                            End If

                            bmMicrComOpen = True
                            lmMicrComOpenTime = GetTickCount() + 250
                            tmrDoEvents.Interval = 250
                            tmrDoEvents.Enabled = True

                        Else
                            If tmMicr.lIntType = 10 Then
                                frmVirtual.ArmMicr()
                            Else
                                ' All other MICR types are armed by writing the configured enable
                                ' sequence.
                                p_MicrWrite(tmMicr.sEnableSequence)
                            End If
                        End If

                    End If

                    'Disarm port
                Else

                    If tmMicr.lIntType = 4 Then
                        ' For OPOS disarm, the insert flag is cleared and the remove flag set; the
                        ' timer again runs at 1000 ms.
                        bmMicrOposInsert = False
                        bmMicrOposRemove = True
                        tmrDoEvents.Interval = 1000
                        tmrDoEvents.Enabled = True

                    Else
                        If tmMicr.lIntType = 10 Then
                            frmVirtual.DisarmMicr()
                        Else
                            ' The check is ejected before the disable sequence is sent, so the
                            ' reader gets the eject command while still enabled.
                            p_MicrWrite(tmMicr.sEjectCheck)
                            p_MicrWrite(tmMicr.sDisableSequence)
                        End If
                    End If
                End If

            Catch ex As Exception
                Dim prevValue_Number As eretErrCode = Err.Number
                DoErrorEventDispatcher.Raise(Me, "DoError", smCTL_NAME, prevValue_Number, "bMicrArmed: " & Err.Description)
                Err.Number = prevValue_Number
            End Try
        End Set
    End Property

    Public Property bMicrEnabled() As Boolean
        Get
            ' Like bMagstripeEnabled, this reads False while bmNoDevices is True, whatever
            ' bmPacMicr holds.
            bMicrEnabled = bmPacMicr And bmNoDevices = False
        End Get
        Set(ByVal bNewEnabled As Boolean)
            If bNewEnabled = False Then
                ' The device is disarmed before bmPacMicr is cleared, because bMicrArmed exits
                ' early once that flag is False.
                bMicrArmed = False
            End If
            bmPacMicr = bNewEnabled
        End Set
    End Property
	
    Public Function bW40graphicDownload(ByVal sGraphicName As String, ByVal sGraphicFile As String, ByRef sErrorMessage As String) As Boolean
        Dim ex As Exception

        Try

            ' The result defaults to False. Only the Epson ESC/POS languages, or OPOS interface
            ' type 4, can produce True. The language check wins even when lIntType is 4, and any
            ' other combination returns False with sErrorMessage left untouched.
            bW40graphicDownload = False

			Select Case tmRecPtr.sControlLanguage
				Case "EpsonESCPOS", "EpsonESCPOS_H6000"
	                bW40graphicDownload = p_bESCPOSgraphicDownload(sGraphicName, sGraphicFile, sErrorMessage)
				Case Else
	                If tmRecPtr.lIntType = 4 Then
						bW40graphicDownload = p_bOposGraphicDownload(sGraphicName, sGraphicFile, sErrorMessage)
						Exit Function
					End If
			End Select

        Catch ex
            ' An exception is shown as a warning, and the function returns the False set above.
            frmError.Warning("retCatapult20.bW40graphicDownload", Err.Number, "Oops!")
        End Try

    End Function
	
	'enable/disable control
	Public Property bW40Enabled() As Boolean
        Get
            bW40Enabled = bmW40Enabled And bmNoDevices = False
        End Get
        Set(ByVal bNewEnabled As Boolean)
            ' Changes are ignored while the control is disabled, and the getter also reads False
            ' while bmNoDevices is True.
            If bmEnabled = False Then Exit Property
            bmW40Enabled = bNewEnabled
        End Set
    End Property
	
    Public Sub Bonk()
        Dim ex As Exception

        Try

            ' Type 3 rings the bell four times, alternating two values; type 8 queues a command;
            ' type 9 raises DoSound with "DeviceBonk" for the host to play. Any other type is
            ' silent.
            Select Case tmSound.lIntType
                Case 3
                    RingBell(43, 1)
                    RingBell(50, 1)
                    RingBell(43, 1)
                    RingBell(50, 1)
                Case 8
                    p_QueueAdd(8, -1, 4, 0, 0)
                Case 9
                    CodeArchitects.VB6Library.Events.VB6StringEventDispatcher.Raise(Me, "DoSound", "DeviceBonk")
            End Select

        Catch ex
            Dim prevValue_Number As eretErrCode = Err.Number
            DoErrorEventDispatcher.Raise(Me, "DoError", smCTL_NAME, prevValue_Number, "Bonk: " & Err.Description)
            Err.Number = prevValue_Number
        End Try
    End Sub
	
    'enable/disable control
	Public Property bW80Enabled() As Boolean
        Get
            bW80Enabled = bmW80Enabled And bmNoDevices = False
        End Get
        Set(ByVal bNewEnabled As Boolean)
            If bmEnabled = False Then Exit Property
            bmW80Enabled = bNewEnabled
        End Set
    End Property
	
	
    Private Sub FlushBuffers()
        ' The comm/POS queue is emptied directly. The PAC queue is only flagged for flushing, and
        ' only while a transmission is in progress.
        lmQueueCount = 0 'flush comm or pos queue
        If bmXmitting Then bmFlushBuffers = True 'flush pac queue
    End Sub
	
    Public Sub HandheldCancel()
		Dim bDummy As Boolean
		Dim ex As Exception
		
		Try
		
			' Nothing happens unless an upload is running. The flag is cleared first, then the
			' file is closed, its handle zeroed, and HandheldStatus raised with the cancelled
			' code.
			If tmHandheld.bUploading Then
				tmHandheld.bUploading = False
	            Dim Filenumbers(0) As Integer
	            Filenumbers(0) = tmHandheld.iFD
	            FileClose6(Filenumbers)
				tmHandheld.iFD = 0
	            HandheldStatusEventDispatcher.Raise(Me, "HandheldStatus", egREThhStatusCodes.lgRET_HH_STATUS_HH2PC_CANCELLED, bDummy)
			End If
		
		Catch ex
			frmError.Warning("retCatapult20.HandheldCancel", Err.Number, "Oops!")
		End Try
	End Sub
	
    Public Function lContactlessMagstripeDeviceType() As Integer

        Try

            ' The cached device type is returned as stored; it is not re-read from configuration
            ' here.
            lContactlessMagstripeDeviceType = lmContactlessMagstripeDeviceType

        Catch ex As Exception
            frmError.Warning("retCatapult20.lContactlessMagstripeDeviceType", Err.Number, "Oops!")
        End Try

    End Function

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
    Public ReadOnly Property lHandheldBytesReceived() As Integer
        Get
            Try

				' The count comes from the handheld state record and reflects whatever the
				' transfer code last stored.
				lHandheldBytesReceived = tmHandheld.lBytesReceived
			
			Catch ex As Exception
	            frmError.Warning("3ret20.lHandheldBytesReceived", Err.Number, "Oops!")
			End Try
		End Get
	End Property
	
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
	Public ReadOnly Property lHandheldType() As Integer
        Get
            Try

                lHandheldType = tmHandheld.lHandheldType

            Catch ex As Exception
                frmError.Warning("3ret20.lHandheldType", Err.Number, "Oops!")
            End Try
        End Get
    End Property
	
    Public ReadOnly Property lHidDeviceCnt(ByVal sDevice As String) As Integer
        Get

            Dim ex As Exception
            Try

                ' Unknown device names, and devices that are not HID, report 0.
                lHidDeviceCnt = 0

                Select Case sDevice

                    Case lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_DEV_RECPTR()
                        If tmRecPtr.bHid Then lHidDeviceCnt = tmRecPtr.oHid.lDeviceCnt
                    Case lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_DEV_CASH_DRAWER1()
                        If tmCashDrawer(1).bHid Then lHidDeviceCnt = tmCashDrawer(1).oHid.lDeviceCnt
                    Case lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_DEV_CASH_DRAWER2()
                        If tmCashDrawer(2).bHid Then lHidDeviceCnt = tmCashDrawer(2).oHid.lDeviceCnt
                End Select

            Catch ex
                frmError.Warning("retCatapult20.lHidDeviceCnt", Err.Number, "Oops!")
            End Try
        End Get
    End Property

    Public WriteOnly Property lHidDeviceOverride(ByVal sDevice As String) As Integer
        Set(ByVal lDeviceNum As Integer)
            Dim ex As Exception
            Try

                Select Case sDevice
                    Case lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_DEV_CASH_DRAWER1()
                        ' Only values from 0 up to the device count inclusive are accepted.
                        ' Example: with a count of 2, values 0, 1 and 2 set the override, while 3
                        ' or -1 are ignored without any error.
                        If tmCashDrawer(1).bHid And lDeviceNum >= 0 And tmCashDrawer(1).oHid.lDeviceCnt >= lDeviceNum Then tmCashDrawer(1).oHid.lDeviceOverride = lDeviceNum
                    Case lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_DEV_CASH_DRAWER2()
                        If tmCashDrawer(2).bHid And lDeviceNum >= 0 And tmCashDrawer(2).oHid.lDeviceCnt >= lDeviceNum Then tmCashDrawer(2).oHid.lDeviceOverride = lDeviceNum
                    Case lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_DEV_RECPTR()
                        If tmRecPtr.bHid And lDeviceNum >= 0 And tmRecPtr.oHid.lDeviceCnt >= lDeviceNum Then tmRecPtr.oHid.lDeviceOverride = lDeviceNum
                End Select

            Catch ex
                frmError.Warning("retCatapult20.HidDeviceOverride", Err.Number, "Oops!")
            End Try
        End Set

    End Property

End Class
