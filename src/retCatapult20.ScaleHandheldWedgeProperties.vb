Imports PDQCOMMLib

Partial Public Class retCatapult20
	Inherits CodeArchitects.VB6Library.VB6UserControl

    Public Property bPinpadMagstripeArmed() As Boolean
        Get

            bPinpadMagstripeArmed = bmPinpadMagstripeArmed

        End Get
        Set(ByVal bArmed As Boolean)
            Try
                'check to see if this control is disabled, flush the queue so no escape sequence queues up
                If Not bmEnabled Then

                    'bail since this is disabled
                    Exit Property

                End If

                'extra magstripe armed false to clear barcode
                If bArmed AndAlso bBarcodeArmed Then

                    'remove the barcode armed
                    bBarcodeArmed = False

                End If

                'logic fix for shared disables #s
                If Not bPinPadEnabled Then
                    Exit Property
                End If

                'check if this is a state change
                If bmPinpadMagstripeArmed <> bArmed Then

                    'set the Armed state
                    bmPinpadMagstripeArmed = bArmed

                    'reset the whole track flag
                    bmPinpadMagstripeWholeTrack = False

                    'if this is a new one, arm it
                    If bmPinpadMagstripeArmed Then
                        If tmPinPad.lIntType = egPinPadType.lgPINPAD_VERIFONE_OPOS Then
                            p_OposPinPadStateSet(1) 'active
                        Else
                            'send to the pinpad to display a sign
                            smIbmEftMessage23 = ""   'if not barcode, maybe clear screen for PIN entry
                            If lmIbmEftFileSystemLevel >= 7 Then
                                If tmPinPad.bContactlessEnabled Then 'contactless is turned on
                                    ' The contactless message goes out before message 23 so both
                                    ' reach the pinpad in that order.
                                    p_IbmEftSend("13.000", False)
                                    ' Chr(28) is the ASCII file separator, used here as a field
                                    ' delimiter.
                                    smIbmEftMessage23Parms = Chr(28) & Chr(28) & Chr(28) & "CM"
                                Else
                                    smIbmEftMessage23Parms = Chr(28) & Chr(28) & Chr(28) & "M"
                                End If
                            Else
                                smIbmEftMessage23Parms = ""
                            End If

                            ' Uses smPinpadMagstripeMessage, so PinpadMagstripeMessage should be
                            ' called before arming.
                            p_IbmEftSend("23." & smPinpadMagstripeMessage & "." & smIbmEftMessage23Parms, False)
                        End If
                    Else
                        ' After an offline send the device is idled and the flag cleared;
                        ' otherwise the screen is cleared and the pending prompt ID reset.
                        If bmIbmEftOfflineSent Then
                            If tmPinPad.lIntType = egPinPadType.lgPINPAD_VERIFONE_OPOS Then
                                p_OposPinPadStateSet(0) 'disabled
                            Else
                                'idle the bfp
                                bmIbmEftOfflineSent = False
                                p_IbmEftSend("00.0000", False)
                            End If
                        Else
                            If tmPinPad.lIntType = egPinPadType.lgPINPAD_VERIFONE_OPOS Then
                                p_OposPinPadStateSet(0) 'disabled
                            Else
                                'force clear of screen
                                p_IbmEftSend("15.6", False)
                                'reset to see if this message has already been sent
                                lmIbmEftInputFieldPendingPromptID = 0
                            End If
                        End If
                    End If
                End If

            Catch ex As Exception
                'show the error message
                RaiseEvent DoError(smCTL_NAME, Err.Number, "bPinpadMagstripeArmed: " & Err.Description)
            End Try

        End Set

    End Property

    Public Property bPinpadManualArmed() As Boolean
        Get

            ' Manual and magstripe arming share bmPinpadMagstripeArmed, so arming one reads back
            ' as the other armed, and setting the same value through either is a no-op.
            bPinpadManualArmed = bmPinpadMagstripeArmed

        End Get
        Set(ByVal bArmed As Boolean)
            Try
                'check to see if this control is disabled, flush the queue so no escape sequence queues up
                If Not bmEnabled Then

                    'bail since this is disabled
                    Exit Property

                End If

                'extra magstripe armed false to clear barcode
                If bArmed AndAlso bBarcodeArmed Then

                    'remove the barcode armed
                    bBarcodeArmed = False

                End If

                'logic fix for shared disables #s
                If Not bPinPadEnabled Then
                    Exit Property
                End If

                'check if this is a state change
                If bmPinpadMagstripeArmed <> bArmed Then

                    'set the Armed state
                    bmPinpadMagstripeArmed = bArmed

                    'reset the whole track flag
                    bmPinpadMagstripeWholeTrack = False

                    'if this is a new one, arm it
                    If bmPinpadMagstripeArmed Then
                        ' The OPOS pinpad gets no state change for manual entry, unlike the
                        ' magstripe path.
                        If tmPinPad.lIntType = egPinPadType.lgPINPAD_VERIFONE_OPOS Then
                        Else
                            'send to the pinpad to display a sign
                            smIbmEftMessage23 = ""
                            If lmIbmEftFileSystemLevel >= 7 Then
                                If tmPinPad.bContactlessEnabled Then 'contactless is turned on
                                    p_IbmEftSend("13.000", False)
                                End If
                                ' Unlike the magstripe prompt, these parameters do not depend on
                                ' contactless.
                                smIbmEftMessage23Parms = Chr(28) & Chr(28) & Chr(28) & "H"
                            Else
                                smIbmEftMessage23Parms = ""
                            End If

                            p_IbmEftSend("23." & smPinpadMagstripeMessage & "." & smIbmEftMessage23Parms, False)
                        End If
                    Else
                        If bmIbmEftOfflineSent Then
                            If tmPinPad.lIntType = egPinPadType.lgPINPAD_VERIFONE_OPOS Then
                            Else
                                'idle the bfp
                                bmIbmEftOfflineSent = False
                                p_IbmEftSend("00.0000", False)
                            End If
                        Else
                            If tmPinPad.lIntType = egPinPadType.lgPINPAD_VERIFONE_OPOS Then
                            Else
                                'force clear of screen
                                p_IbmEftSend("15.6", False)
                                'reset to see if this message has already been sent
                                lmIbmEftInputFieldPendingPromptID = 0
                            End If
                        End If
                    End If
                End If

            Catch ex As Exception
                'show the error message
                RaiseEvent DoError(smCTL_NAME, Err.Number, "bPinpadManualArmed: " & Err.Description)
            End Try

        End Set

    End Property

	Public Sub PinPadLoyaltyConfirmation(ByVal sMessage As String)
		Try
			' sMessage goes into the field list unescaped, so a Chr(28) in it would start a new
			' field.
			p_IbmEftSend("24.donate1.k3z" & Chr(28) & "TPROMPTLINE1," & sMessage & Chr(28) & "Bbtn3,H", False)
			' Set only after the send returns; if the send raises, the flag stays as it was.
			bmIbmEftLoyalityConfirmationInProgress = True
		Catch ex As Exception
			frmError.Warning("retCatapult20.PinPadDonation", Err.Number, "Oops!")
		End Try
	End Sub
	
	Public Sub PinpadMagstripeMessage(ByVal sPinpadMagstripeMessage As String)
		
		On Error GoTo PROC_ERR
		
		' Empty text selects a default that depends on the contactless setting at the time of this
		' call.
		If Len(sPinpadMagstripeMessage) Then
			smPinpadMagstripeMessage = sPinpadMagstripeMessage
		Else
			'use the default message
			If tmPinPad.bContactlessEnabled Then
				smPinpadMagstripeMessage = "Please slide or tap card"
			Else
				smPinpadMagstripeMessage = "Please swipe card"
			End If
		End If
		
PROC_EXIT: 
		Exit Sub
		
PROC_ERR: 
		frmError.Warning("retCatapult20.PinpadMagstripeMessage", Err.Number, "Oops!")
		GoTo PROC_EXIT
		
	End Sub
	
	
	Public Sub PinPadMinSignAmt(ByRef sMinSignAmt As String)
		
		On Error GoTo PROC_ERR
		
		Dim curMinSignAmt As Decimal
		
		curMinSignAmt = lib_3libbase_clsBaseCOM_DefInstance.cCOMccur(sMinSignAmt)
		' sMinSignAmt is ByRef, so the caller's string is replaced; for example 5 becomes "5.00"
		' before the point is removed.
		sMinSignAmt = Format(curMinSignAmt, "#0.00")
        lib_3libbase_clsBaseCOM_DefInstance.COMstringGSub(".", "", sMinSignAmt)

        tmPinPad.sMinSignAmt = sMinSignAmt
		
PROC_EXIT: 
		Exit Sub
		
PROC_ERR: 
		frmError.Warning("retCatapult20.PinPadMinSignAmt", Err.Number, "Oops!")
		GoTo PROC_EXIT
		
	End Sub
	
	Public Sub PinpadMagstripeWholeTrack()

		On Error GoTo PROC_ERR

		'check to see if this is enabled
		If Not bmEnabled Then

			'bail out
			Exit Sub

		End If

		'logic fix for shared disables #s
		If Not bPinPadEnabled Then
			Exit Sub
		End If

		' Not set when the control or pinpad is disabled; an arming state change clears it again.
		bmPinpadMagstripeWholeTrack = True

PROC_EXIT:
		Exit Sub

PROC_ERR:
		'show the error message
		RaiseEvent DoError(smCTL_NAME, Err.Number, "PinpadMagstripeWholeTrack: " & Err.Description)
		GoTo PROC_EXIT

	End Sub

    Public Property bPrintBarcodesOnReceipts() As Boolean
		Get
			
			On Error GoTo PROC_ERR
			
			bPrintBarcodesOnReceipts = bmPrintBarcodesOnReceipts
			
PROC_EXIT: 
			Exit Property
			
PROC_ERR: 
			frmError.Warning("retCatapult20.bPrintBarcodesOnReceipts", Err.Number, "Oops!")
			GoTo PROC_EXIT
			
		End Get
        Set(ByVal bPrint As Boolean)

            On Error GoTo PROC_ERR

            bmPrintBarcodesOnReceipts = bPrint

PROC_EXIT:
            Exit Property

PROC_ERR:
            frmError.Warning("retCatapult20.bPrintBarcodesOnReceipts", Err.Number, "Oops!")
            GoTo PROC_EXIT

        End Set
	End Property


    ''' <summary>
    '''  Scale information
    ''' </summary>
    '''

	Public Property bScaleArmed() As Boolean
		Get
			
			bScaleArmed = bmScaleArmed
			
		End Get
		Set(ByVal bArmed As Boolean)
			
			Dim lError As Integer


            'check to see if this control is disabled, flush the queue so no escape sequence queues up
            If Not bmEnabled Then

                'bail
                Exit Property

            End If

            If Not bmPacScale Then
				Exit Property
			End If
			
			If bArmed Then
				
				Select Case tmScale.lIntType
					
					Case egOposScaleType.lgSCALE_INT_WESTBYNE  ' westbyne mime scale
						If Len(tmScale.sGetWeightCmd) > 0 Then
							p_ScaleQueue(tmScale.sGetWeightCmd)
						End If
						
                    Case egOposScaleType.lgSCALE_OPOS   'OPOS, hopefully
                        'make sure data event is enabled
                        OPOSScale.DataEventEnabled = True
                        If OPOSScale.AsyncMode Then
                            ' Async read with a 10000 ms timeout; the weight arrives through the
                            ' data event enabled just above.
                            OPOSScale.ReadWeight(lError, 10000)
                        Else
                            bmDoSyncScaleRead = True
                            ' GetTickCount is in milliseconds, so \ 10 gives hundredths of a
                            ' second; +50 is about 0.5 s from now and +500 about 5 s.
                            lmSyncScaleReadTime = GetTickCount \ 10 + 50
                            tmrDoEvents.Interval = 1
                            tmrDoEvents.Enabled = True
                        End If
						
                    Case egOposScaleType.lgSCALE_RUDDICK   'ruddick hanging scale driver
                        frmScale.Arm(Me)
				End Select
				
				Select Case tmScale.lTruckScaleType
					
					Case egTruckScaleType.lgTRCKSCALE_SPECIAL_V1 'same as square d with re-read if invalid data format
						'keep
					Case egTruckScaleType.lgTRCKSCALE_SQUARE_D_STD 'square D
						'enable the scale timeout event
						tmScale.lTimeOutTickCount = (GetTickCount \ 10) + 500
						' This select runs after the interface select, so for a Square D truck
						' scale on a sync OPOS scale the 100 ms interval replaces the 1 ms one.
						tmrDoEvents.Interval = 100
						tmrDoEvents.Enabled = True
					Case egTruckScaleType.lgTRCKSCALE_RUDDICK_GOLD  'ruddick gold
						'mark the arm time so we can check for the stable flag
						tmScale.lArmedTickCount = (GetTickCount \ 10) + 50
						tmScale.lTimeOutTickCount = (GetTickCount \ 10) + 500
				End Select
			Else
				Select Case tmScale.lIntType
					
					Case egOposScaleType.lgSCALE_INT_WESTBYNE  '  westbyne mime scale
						
					Case egOposScaleType.lgSCALE_OPOS
                        OPOSScale.ClearInput()
                        OPOSScale.DataEventEnabled = False
					Case egOposScaleType.lgSCALE_RUDDICK  'ruddick hanging scale driver
						frmScale.Disarm()
				End Select
			End If
			
			' Stored on both arm and disarm, but not reached when the control is disabled or
			' bmPacScale is False, so the flag keeps its old value then.
			bmScaleArmed = bArmed
			
		End Set
	End Property
	
    Public Property bScaleEnabled() As Boolean
		Get
			
			' The enable flag is stored as given, so this can read False after being set True when
			' bmNoDevices is set.
			bScaleEnabled = bmPacScale And Not bmNoDevices
			
		End Get
		Set(ByVal bEnabled As Boolean)
			' Disarm before clearing bmPacScale, because the bScaleArmed setter exits early once
			' bmPacScale is False and would leave the device armed.
			If Not bEnabled Then
				bScaleArmed = False
			End If
			bmPacScale = bEnabled
		End Set
	End Property
	
    Public Property bSigCaptureEnabled() As Boolean
		Get
			
			' The enable flag is stored as given, so this can read False after being set True when
			' bmNoDevices is set.
			bSigCaptureEnabled = bmPacSigCapture And Not bmNoDevices
			
		End Get
		Set(ByVal bEnabled As Boolean)
			bmPacSigCapture = bEnabled
		End Set
    End Property

    ''' <summary>
    ''' True if devices exist in the application
    ''' </summary>
    ''' <remarks></remarks>
    <System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property bDevicesExist() As Boolean
        Get

            bDevicesExist = Not (bmNoDevices)

        End Get
    End Property
	
	
    ''' <summary>
    '''  Beeps device.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub BeepIt()

		On Error GoTo PROC_ERR
		
		'check for a sound device
		Select Case tmSound.lIntType
			
			Case egSoundType.lgSOUND_INT_ENM  '  eucomT type also uses this one for chimes so leave it alone
				
			    'ring the bell
				RingBell(egSoundEffect.lgSOUND_TICK, 5) 'turn down volume on tone
			Case egSoundType.lgSOUND_ANSI_C
				
				'beep on the computer
				Call lib_3enum10_clsNativeMethodsUser32_DefInstance.MessageBeep(egMessageBeep.lgMB_DEFAULT)


            Case egSoundType.lgSOUND_MMAPI
                'put a message into the pipe so the java side will scan it
                RaiseEvent DoSound("DeviceBeep")
			
		End Select
		
PROC_EXIT: 
		Exit Sub
		
PROC_ERR: 
		'show the error message
		RaiseEvent DoError(smCTL_NAME, Err.Number, "BeepIt: " & Err.Description)
		GoTo PROC_EXIT
		
	End Sub
	
    ''' <summary>
    ''' Handheld information
    ''' </summary>
    ''' <remarks></remarks>
    Public Property bHandheldArmed() As Boolean
		Get
			
			bHandheldArmed = bmHandheldArmed
			
		End Get
		Set(ByVal bArmed As Boolean)
			
			bmHandheldArmed = bArmed
			
			'set the framing error override on
			If bmHandheldArmed Then
				' Disarming does not clear this override; it stays on once set.
				tmHandheld.bIgnoreFramingError = True
			End If
			
			p_LogMsg("bHandheldArmed", "bArmed = " & bArmed)
			
		End Set
	End Property
	
	Public Function bHandheldClose() As Boolean
		
		On Error GoTo PROC_ERR
		
		'returns TRUE if closed, otherwise, returns false
		
		bHandheldClose = False
		
		'check to see if a file transfer is occurring.  If so, do not allow the close
		If tmHandheld.bUploading Then
			' Refuses to close during an upload and returns False without disarming.
			GoTo PROC_EXIT
		End If
		
		'close the com port if already open
		If tmHandheld.bOpen Then
			
			tmHandheld.bOpen = False
			Dim intTempVar(0) As Integer
			intTempVar(0) = tmHandheld.iFD
			' The data file is closed before the port, and the open flag is cleared first.
			CodeArchitects.VB6Library.VB6FileMethods.FileClose6(intTempVar)
			tmHandheld.iFD = 0
			Comm(tmHandheld.lPort).PortOpen = False
			
			bHandheldClose = True
			
		End If
		
		'turn the handheld reading off just to be sure no overriding calls re-open the port
		bmHandheldArmed = False
		
		p_LogMsg("bHandheldClose", "Handheld is closed.")
		
PROC_EXIT: 
		Exit Function
		
PROC_ERR: 
		frmError.Warning("retCatapult20.bHandheldClose", Err.Number, "Oops!")
		GoTo PROC_EXIT
		
	End Function
	
	Public Function bHandheldOpen(ByRef lMode As egREThhMode) As Boolean
		
		On Error GoTo PROC_ERR
		
		Dim lPortNumber As Integer
		
		bHandheldOpen = False
		
		If tmHandheld.bOpen Then
			' A second open returns False and leaves the existing port and mode untouched.
			frmError.Warning("retCatapult20.bHandheldOpen", - 1, "Handheld already open.")
			GoTo PROC_EXIT
		End If
		
		'get the com setup info 10350 for the LDT type devices --> they each have their own com port selections
		Select Case tmHandheld.lHandheldType
			
			Case egHandheldType.lgHANDHELD_LDT 'ETS, Symbol
				
				' The mode is recorded only for LDT devices.
				lmHandheldMode = lMode
				
				If lMode = egREThhMode.lgREThhModeLdtXmodem Then
					Call p_GetComConfig((lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_DEV_HANDHELD), "z.xmodem.port", tmHandheld.lPort)
				Else
					Call p_GetComConfig((lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_DEV_HANDHELD), "z.com.port", tmHandheld.lPort)
				End If
				
			Case egHandheldType.lgHANDHELD_TELXON
				
				'make sure that this runs in the telxon, as there is only one style on it
				If lMode <> egREThhMode.lgREThhModeTelxon Then
					frmError.Warning("retCatapult20.bHandheldOpen", - 1, "The Telxon only supports Telxon style transfers.")
					' lMode is ByRef, so the caller sees the mode forced to Xmodem, and the open
					' goes on.
					lMode = egREThhMode.lgREThhModeLdtXmodem
				End If
				
		End Select
		
		If Not tmHandheld.bOpen Then
			
			lPortNumber = tmHandheld.lPort
			
			Select Case lPortNumber
				' Port 0 means no port is configured; exits without changing bmHandheldArmed.
				Case 0
					'try again next time
					GoTo PROC_EXIT
				Case Else
					'open the com port
					If tmHandheld.lIntType = egOposPosPrinterType.lgREPORT_INT_OCX Then
						tmHandheld.bOpen = p_bOpenCommPort(lPortNumber)
					ElseIf tmHandheld.lIntType = egOposPosPrinterType.lgREPORT_INT_OCX_MSCOMM Then 
						tmHandheld.bOpen = p_bOpenMsCommPort(lPortNumber)
					End If
			End Select
			
			'open/create the data file if not already there
			With tmHandheld
				' The file name and byte count are reset even when the port failed to open.
				.sFileName = lib_3libbase_clsBaseFILE_DefInstance.sCOMfileAddPath(lib_3libbase_clsBaseINI_DefInstance.sINIsysGetDirectory(lib_3enum10_clsINIconst_DefInstance.sgINIDIR_TEMP(), False, False), "Handheld.dat", "\")
                .lBytesReceived = 0
			End With
			
		End If
		
		bHandheldOpen = tmHandheld.bOpen
		' Armed only when the port actually opened.
		bmHandheldArmed = bHandheldOpen
		
		p_LogMsg("bHandheldOpen", "bHandheldOpen = " & bHandheldOpen)
		
PROC_EXIT: 
		Exit Function
		
PROC_ERR: 
		frmError.Warning("retCatapult20.bHandheldOpen", Err.Number, "Oops!")
		GoTo PROC_EXIT
		
	End Function
	
    ''' <summary>
    ''' Barcode Functions
    ''' </summary>
    ''' <remarks></remarks>
    Public Function bWedgeBarcode(ByRef lShift As Integer, ByRef lKeycode As Integer) As Boolean

        Dim lIndex As Integer

        bWedgeBarcode = False
		
		'exit if no barcode device
		If Not bmPacBarcodeExists Then
			Exit Function
		End If
		
		'find the device
		For lIndex = 1 To UBound(tmBarcode)
			If tmBarcode(lIndex).lIntType = egBarcodeType.lgBAR_WEDGE Then
				lShift = tmBarcode(lIndex).lShift
				lKeycode = tmBarcode(lIndex).lKeycode
				bWedgeBarcode = True
				Exit For
			End If
		Next lIndex
		
	End Function
	
	Function bWedgeMagstripe(ByRef lShift As Integer, ByRef lKeycode As Integer) As Boolean
		
		
		Dim lIndex As Integer
		
		bWedgeMagstripe = False
		
		'exit if no mag stripe device
		If Not bmPacMagstripe Then
			Exit Function
		End If
		
		'find the device
		For lIndex = 1 To UBound(tmMagstripe)
			If tmMagstripe(lIndex).lIntType = egStripeType.lgCARD_INT_WEDGE Then
				lShift = tmMagstripe(lIndex).lShift
				lKeycode = tmMagstripe(lIndex).lKeycode
				
				bWedgeMagstripe = True
				Exit For
			End If
		Next lIndex
		
	End Function
	
    ''' <summary>
    '''  Pin Pad information
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub PassOpt1754QuickChip(ByVal sOpt1754QuickChip As String)
        On Error GoTo PROC_ERR

        bmOpt1754QuickChip = lib_3libbase_clsBaseCOM_DefInstance.bCOMcbool(sOpt1754QuickChip)

        ' Quick chip always turns EMV quick pay off; otherwise the INI value is used, defaulting
        ' to True.
        If bmOpt1754QuickChip Then
            bmEmvQuickPay = False
        Else
            bmEmvQuickPay = lib_3libbase_clsBaseINI_DefInstance.bINIsysReadBoolean(smINI_RETAIL_DEVICES, "EmvQuickPay", True)
        End If

PROC_EXIT:
        Exit Sub
PROC_ERR:
        frmError.Warning("retCatapult20.PassOpt1754QuickChip", Err.Number, "Oops!")
        GoTo PROC_EXIT
    End Sub

    Public Sub PinPadAccountMessage(ByVal sAccountNumber As String, ByVal sExpirationDate As String)
        If Not bmPinPadApp Then
            Exit Sub
        End If

        If Len(sExpirationDate) = 0 Then
            ' An empty expiry is sent as "9999" so the message keeps its account=expiry form.
            sExpirationDate = "9999"
        End If

        If tmPinPad.lIntType = egPinPadType.lgPINPAD_VERIFONE_OPOS Then
        Else
            'send the account number to the pinpad
            p_IbmEftSend("12." & sAccountNumber & "=" & sExpirationDate, False)
        End If
    End Sub

    Public Sub PinPadAuthResp(ByRef sMsg As String)
        If Not bmPinPadApp Then
            Exit Sub
        End If

        If tmPinPad.lIntType = egPinPadType.lgPINPAD_VERIFONE_OPOS Then
            'parse the pinpad auth string into smOposPinPadAuthResp

            'msg format should be:
            '"Result=DECLINED\r\nLine1=TRANSACTION DECLINED\r\n"
            'but we really only want the host authorized response,
            'ie: Line1=TRANSACTION DECLINED
            'strip out the useful info for pos display and wait condition line
            If Len(sMsg) > 30 Then
                ' Drops the first 28 characters and then the last one; a 40 character reply keeps
                ' characters 29 to 39.
                smOposPinPadAuthResp = Mid(sMsg, 29)
                'and remove the last chr(0)
                smOposPinPadAuthResp = Mid(smOposPinPadAuthResp, 1, Len(smOposPinPadAuthResp) - 1)
            ElseIf Len(sMsg) > 18 Then
                ' A 25 character reply keeps characters 17 to 24; replies of 18 characters or
                ' fewer leave smOposPinPadAuthResp at its previous value.
                smOposPinPadAuthResp = Mid(sMsg, 17)
                'and remove the last chr(0)
                smOposPinPadAuthResp = Mid(smOposPinPadAuthResp, 1, Len(smOposPinPadAuthResp) - 1)
            End If


            'verifone devices
            p_OposPinPadStateSet(5) 'RESULT
        Else
            'send the Msg to the pinpad
            bmSteeredOnce = False 'to reset steered once mode for empvt CAT e2e
            bmResetReceived = False

            lmEmvFallbackCidvCount = 0

            ' The reply is forwarded only while a host request is flagged; the flag is cleared
            ' below on every path, so a second reply is not sent.
            If bmIbmEFTAuthRequestHostProcessing Then
                p_IbmEftSend((sMsg), False)
            End If
        End If

        bmIbmEFTAuthRequestHostProcessing = False
    End Sub

    Public Sub PinPadCancelSignature()
        Dim X As Integer
        Try
            ' Cleared before the loop, so it stays cleared even if a device call below raises.
            bmIbmEFTEmvWaitingForSignature = False

            'clean up to cancel any sigs and barcode input
            For X = 1 To 2
                If tmSigCap(X).bSigIsTopaz Then
                    If tmSigCap(X).sName = "TOPAZ_1x5" Then
                        SigPlus1.LCDSetWindow(0, 0, 0, 0)
                        SigPlus1.LCDRefresh(0, 0, 0, 240, 64)
                        SigPlus1.KeyPadClearHotSpotList()
                    Else
                        SigPlus1.LCDSetWindow(0, 0, 0, 0)
                        SigPlus1.LCDRefresh(0, 0, 0, 240, 64)
                        SigPlus1.KeyPadClearHotSpotList()
                    End If
                ElseIf tmSigCap(X).bSigIs4600g Then
                    If tmBarcode(1).bIs4600g Then
                        ' stop the barcode unit from interfering
                        p_QueueAdd((1), tmBarcode(1).lPort, 8, egPOSPrinterDataCaptureType.lgDIR_HOST_PROCESS, "*" & sgCR)
                    ElseIf tmBarcode(2).bIs4600g Then
                        ' stop the barcode unit from interfering
                        p_QueueAdd((1), tmBarcode(2).lPort, 8, egPOSPrinterDataCaptureType.lgDIR_HOST_PROCESS, "*" & sgCR)
                    End If
                ElseIf tmSigCap(X).bSigIsBarcode Then
                    If tmSigCap(X).lIntType = egOposSigCapDeviceType.lgSIG_CAP_INT_OPOS_BARCODE Then
                        OPOSBarcode.DataEventEnabled = False
                        OPOSBarcode.DeviceEnabled = False
                    End If
                End If
            Next X

            ' Reached only when every device call succeeded; an exception leaves the pending flag
            ' set.
            bmIbmEftSigCapPending = False

        Catch ex As Exception
            frmError.Warning("retCatapult20.PinPadCancelSignature", Err.Number, "Oops!")
        End Try

    End Sub
	
End Class
