Imports System.Runtime.InteropServices
Imports CodeArchitects.VB6Library

Partial Public Class retCatapult20
	Inherits CodeArchitects.VB6Library.VB6UserControl

	'----------------------------------------------------------------------------
	' -- Event Delegates
	'----------------------------------------------------------------------------
	Public Delegate Sub DoCustDispWriteEventHandler(ByRef sLine As String, ByRef sSubTotal As String)
	''' <summary>
	''' bHandled is the only ByRef parameter, and it is how the handler's answer gets back to the
	''' raiser.
	''' </summary>
	Public Delegate Sub HandheldStatusEventHandler(ByVal lStatus As egREThhStatusCodes, ByRef bHandled As Boolean)
	Public Delegate Sub DoErrorEventHandler(ByRef sRoutine As String, ByRef lErrCode As eretErrCode, ByRef sErrDesc As String)
	Public Delegate Sub PrinterStalledEventHandler(ByRef lDevType As eretDevType, ByRef sDevName As String)
	Public Delegate Sub PinPadClearToSend2EventHandler(ByRef bClearToSend As Boolean, ByRef sMessage As String)
	''' <summary>
	''' All four values are ByRef, so the weight, unit, gross or net flag and motion state a handler
	''' leaves behind are what the raiser reads back.
	''' </summary>
	Public Delegate Sub ScaleReceived2EventHandler(ByRef sData As String, ByRef sUOM As String, ByRef ssGrossNet As String, ByRef bInMotion As Boolean)
	''' <summary>
	''' Only sBarcode is ByRef. The expiry date, serial number and coupon ID go in by value, so the
	''' barcode is the only change the caller sees.
	''' </summary>
	Public Delegate Sub CpnFormatBarcodeEventHandler(ByRef sBarcode As String, ByVal qExpDate As Int32, ByVal sSerNum As String, ByVal sCpnID As String)
	Public Delegate Sub MagstripeTrackDataEventHandler(ByRef sTrack1 As String, ByRef sTrack2 As String, ByRef sTrack3 As String)
	Public Delegate Sub MagstripeErrorEventHandler(ByRef sMsg As String, ByRef bHandled As Boolean)
	Public Delegate Sub PinPadDownRevEventHandler(ByRef sCurrentProgramLevel As String, ByRef sCurrentParameterLevel As String, ByRef sLoadedProgramLevel As String, ByRef sLoadedParameterLevel As String, ByRef bDoDownload As Boolean)
	Public Delegate Sub PinPadDownloadEventEventHandler(ByVal bComplete As Boolean, ByVal sMessage As String)
	Public Delegate Sub PinPadInputFieldEventEventHandler(ByVal lStatus As Int32, ByVal sValue As String)
	Public Delegate Sub DoGetSignatureEventHandler(ByVal sGuid As String, ByRef sSignature As String, ByRef bIsReasonCode As Boolean)  ' called when we need an OPOS signature.  Should call the OPOS SetSignature method when the signature is acquired
	''' <summary>
	''' The value comes first and the option second. Both are ByRef, so the handler fills sValue for
	''' the option named in lOption.
	''' </summary>
	Public Delegate Sub DoGetOptionSettingEventHandler(ByRef sValue As String, ByRef lOption As lib_3enum10.egOPT88_E4W)
	''' <summary>
	''' Every argument is ByRef, so the handler can return bNeedUpdate along with lengths and CRCs
	''' for both the contactless and the contact file.
	''' </summary>
	Public Delegate Sub DoPinpadEmvFileCheckEventHandler(ByRef bNeedUpdate As Boolean, ByRef lLenEmvClessFile As Int32, ByRef sCRCEmvClessFile As String, ByRef lLenEmvContactFile As Int32, ByRef sCrcEmvContactFile As String)
	Public Delegate Sub DoGetOposSignatureEventHandler(ByVal sGuid As String, ByVal lSigType As Int32, ByVal lSigSequence As Int32, _
	                         ByVal sCustomer As String, ByVal qInvoiceDate As Int32, ByVal sTransTotal As String, _
	                         ByRef sSignature As String, ByRef bIsReasonCode As Boolean, ByRef sAcquiredFrom As String, _
	                         ByRef sSignatureName As String, ByRef lArchiveRevision As Int32, ByRef bSigIsBitmap As Boolean)  ' called when we need an OPOS signature.  Should call the OPOS SetSignature method when the signature is acquired

	'----------------------------------------------------------------------------
	' -- Event Dispatchers
	'----------------------------------------------------------------------------
	Partial Public Class DoGetSignatureEventDispatcher
		Inherits CodeArchitects.VB6Library.Events.VB6EventDispatcherBase

		''' <summary>
		''' Slot positions here must stay in step with the arrays built in EventHandler and Raise: 0
		''' is sGuid, 1 sSignature, 2 bIsReasonCode. Reordering one without the others hands values
		''' to the wrong parameter or throws in CStr or CBool.
		''' </summary>
		Public Overrides Sub Dispatch(ByVal _handler As System.Delegate, ByVal _index As Short, ByVal ParamArray _args() As Object)
			Dim sGuid As String = CStr(_args(0))
			Dim sSignature As String = CStr(_args(1))
			Dim bIsReasonCode As Boolean = CBool(_args(2))
			' A negative index means the event came from a single control. Zero or more means a
			' member of a control array, whose handler takes the index as an extra first argument.
			If _index < 0 Then
				CType(_handler, DoGetSignatureEventHandler).Invoke(sGuid, sSignature, bIsReasonCode)
			Else
				CType(_handler, ArrayEventHandler).Invoke(_index, sGuid, sSignature, bIsReasonCode)
			End If
			' Only the ByRef values are copied back into the shared array. sGuid in slot 0 stays
			' as passed, so a handler that changes it has no effect on the caller.
			_args(1) = sSignature
			_args(2) = bIsReasonCode
		End Sub

		Public Sub EventHandler(ByVal sGuid As String, ByRef sSignature As String, ByRef bIsReasonCode As Boolean)
			Dim args() As Object = {sGuid, sSignature, bIsReasonCode}
			' The interceptor works on this same array object, so the values read back below are
			' the ones Dispatch wrote into it.
			Interceptor.DispatchEvent(args)
			sSignature = CStr(args(1))
			bIsReasonCode = CBool(args(2))
		End Sub

		Public Shared Sub Raise(ByVal sender As CodeArchitects.VB6Library.IVB6Component, ByVal eventName As String, ByVal sGuid As String, ByRef sSignature As String, ByRef bIsReasonCode As Boolean)
			Dim args() As Object = {sGuid, sSignature, bIsReasonCode}
			' The ByRef results reach the caller only through the array slots copied out below.
			' Assigning the parameters inside a handler alone does not carry them back.
			CodeArchitects.VB6Library.VB6Utils.DispatchEvent(sender, eventName, args)
			sSignature = CStr(args(1))
			bIsReasonCode = CBool(args(2))
		End Sub

		''' <summary>
		''' The array form takes _index ahead of the event's own parameters, matching the second
		''' branch of Dispatch.
		''' </summary>
		Public Delegate Sub ArrayEventHandler(ByRef _index As Short, ByVal sGuid As String, ByRef sSignature As String, ByRef bIsReasonCode As Boolean)
	End Class

	''' <summary>
	''' This carries the twelve-argument signature request between the control and its host. The
	''' first six arguments are read-only inputs and the last six are results.
	''' </summary>
	Public Class DoGetOposSignatureEventDispatcher
		Inherits CodeArchitects.VB6Library.Events.VB6EventDispatcherBase

		''' <summary>
		''' There are twelve slots in fixed order: 0 sGuid, 1 lSigType, 2 lSigSequence, 3 sCustomer,
		''' 4 qInvoiceDate, 5 sTransTotal, 6 sSignature, 7 bIsReasonCode, 8 sAcquiredFrom, 9
		''' sSignatureName, 10 lArchiveRevision, 11 bSigIsBitmap. EventHandler, Raise and both
		''' delegates depend on this order.
		''' </summary>
		Public Overrides Sub Dispatch(ByVal _handler As System.Delegate, ByVal _index As Short, ByVal ParamArray _args() As Object)
			Dim sGuid As String = CStr(_args(0))
			Dim lSigType As Int32 = CInt(_args(1))
			Dim lSigSequence As Int32 = CInt(_args(2))
			Dim sCustomer As String = CStr(_args(3))
			Dim qInvoiceDate As Int32 = CInt(_args(4))
			Dim sTransTotal As String = CStr(_args(5))
			Dim sSignature As String = CStr(_args(6))
			Dim bIsReasonCode As Boolean = CBool(_args(7))
			Dim sAcquiredFrom As String = CStr(_args(8))
			Dim sSignatureName As String = CStr(_args(9))
			' CInt throws if the slot holds text that is not numeric, so whatever lands in slot 10
			' must convert to Int32.
			Dim lArchiveRevision As Int32 = CInt(_args(10))
			Dim bSigIsBitmap As Boolean = CBool(_args(11))
			If _index < 0 Then
				CType(_handler, DoGetOposSignatureEventHandler).Invoke(sGuid, lSigType, lSigSequence, sCustomer, qInvoiceDate, sTransTotal, sSignature, bIsReasonCode, sAcquiredFrom, sSignatureName, lArchiveRevision, bSigIsBitmap)
			Else
				CType(_handler, ArrayEventHandler).Invoke(_index, sGuid, lSigType, lSigSequence, sCustomer, qInvoiceDate, sTransTotal, sSignature, bIsReasonCode, sAcquiredFrom, sSignatureName, lArchiveRevision, bSigIsBitmap)
			End If
			' Slots 0 to 5 are inputs and are never copied back. Only 6 through 11 carry results
			' to the caller.
			_args(6) = sSignature
			_args(7) = bIsReasonCode
			_args(8) = sAcquiredFrom
			_args(9) = sSignatureName
			_args(10) = lArchiveRevision
			_args(11) = bSigIsBitmap
		End Sub

		Public Sub EventHandler(ByVal sGuid As String, ByVal lSigType As Int32, ByVal lSigSequence As Int32, ByVal sCustomer As String, ByVal qInvoiceDate As Int32, ByVal sTransTotal As String, ByRef sSignature As String, ByRef bIsReasonCode As Boolean, ByRef sAcquiredFrom As String, ByRef sSignatureName As String, ByRef lArchiveRevision As Int32, ByRef bSigIsBitmap As Boolean)
			Dim args() As Object = {sGuid, lSigType, lSigSequence, sCustomer, qInvoiceDate, sTransTotal, sSignature, bIsReasonCode, sAcquiredFrom, sSignatureName, lArchiveRevision, bSigIsBitmap}
			Interceptor.DispatchEvent(args)
			sSignature = CStr(args(6))
			bIsReasonCode = CBool(args(7))
			sAcquiredFrom = CStr(args(8))
			sSignatureName = CStr(args(9))
			lArchiveRevision = CInt(args(10))
			bSigIsBitmap = CBool(args(11))
		End Sub

		Public Shared Sub Raise(ByVal sender As CodeArchitects.VB6Library.IVB6Component, ByVal eventName As String, ByVal sGuid As String, ByVal lSigType As Int32, ByVal lSigSequence As Int32, ByVal sCustomer As String, ByVal qInvoiceDate As Int32, ByVal sTransTotal As String, ByRef sSignature As String, ByRef bIsReasonCode As Boolean, ByRef sAcquiredFrom As String, ByRef sSignatureName As String, ByRef lArchiveRevision As Int32, ByRef bSigIsBitmap As Boolean)
			Dim args() As Object = {sGuid, lSigType, lSigSequence, sCustomer, qInvoiceDate, sTransTotal, sSignature, bIsReasonCode, sAcquiredFrom, sSignatureName, lArchiveRevision, bSigIsBitmap}
			CodeArchitects.VB6Library.VB6Utils.DispatchEvent(sender, eventName, args)
			sSignature = CStr(args(6))
			bIsReasonCode = CBool(args(7))
			sAcquiredFrom = CStr(args(8))
			sSignatureName = CStr(args(9))
			lArchiveRevision = CInt(args(10))
			bSigIsBitmap = CBool(args(11))
		End Sub

		Public Delegate Sub ArrayEventHandler(ByRef _index As Short, ByVal sGuid As String, ByVal lSigType As Int32, ByVal lSigSequence As Int32, ByVal sCustomer As String, ByVal qInvoiceDate As Int32, ByVal sTransTotal As String, ByRef sSignature As String, ByRef bIsReasonCode As Boolean, ByRef sAcquiredFrom As String, ByRef sSignatureName As String, ByRef lArchiveRevision As Int32, ByRef bSigIsBitmap As Boolean)
	End Class

	''' <summary>
	''' This carries the pin pad EMV file check, where all five arguments go both ways.
	''' </summary>
	Public Class DoPinpadEmvFileCheckEventDispatcher
		Inherits CodeArchitects.VB6Library.Events.VB6EventDispatcherBase

		''' <summary>
		''' The slot order is 0 bNeedUpdate, 1 contactless file length, 2 its CRC, 3 contact file
		''' length, 4 its CRC. The lengths go through CInt and the CRCs stay text.
		''' </summary>
		Public Overrides Sub Dispatch(ByVal _handler As System.Delegate, ByVal _index As Short, ByVal ParamArray _args() As Object)
			Dim bNeedUpdate As Boolean = CBool(_args(0))
			Dim lLenEmvClessFile As Int32 = CInt(_args(1))
			Dim sCRCEmvClessFile As String = CStr(_args(2))
			Dim lLenEmvContactFile As Int32 = CInt(_args(3))
			Dim sCrcEmvContactFile As String = CStr(_args(4))
			If _index < 0 Then
				CType(_handler, DoPinpadEmvFileCheckEventHandler).Invoke(bNeedUpdate, lLenEmvClessFile, sCRCEmvClessFile, lLenEmvContactFile, sCrcEmvContactFile)
			Else
				CType(_handler, ArrayEventHandler).Invoke(_index, bNeedUpdate, lLenEmvClessFile, sCRCEmvClessFile, lLenEmvContactFile, sCrcEmvContactFile)
			End If
			' Every parameter of this event is ByRef, so all five slots are written back,
			' including bNeedUpdate in slot 0.
			_args(0) = bNeedUpdate
			_args(1) = lLenEmvClessFile
			_args(2) = sCRCEmvClessFile
			_args(3) = lLenEmvContactFile
			_args(4) = sCrcEmvContactFile
		End Sub

		Public Sub EventHandler(ByRef bNeedUpdate As Boolean, ByRef lLenEmvClessFile As Int32, ByRef sCRCEmvClessFile As String, ByRef lLenEmvContactFile As Int32, ByRef sCrcEmvContactFile As String)
			Dim args() As Object = {bNeedUpdate, lLenEmvClessFile, sCRCEmvClessFile, lLenEmvContactFile, sCrcEmvContactFile}
			Interceptor.DispatchEvent(args)
			bNeedUpdate = CBool(args(0))
			lLenEmvClessFile = CInt(args(1))
			sCRCEmvClessFile = CStr(args(2))
			lLenEmvContactFile = CInt(args(3))
			sCrcEmvContactFile = CStr(args(4))
		End Sub

		Public Shared Sub Raise(ByVal sender As CodeArchitects.VB6Library.IVB6Component, ByVal eventName As String, ByRef bNeedUpdate As Boolean, ByRef lLenEmvClessFile As Int32, ByRef sCRCEmvClessFile As String, ByRef lLenEmvContactFile As Int32, ByRef sCrcEmvContactFile As String)
			Dim args() As Object = {bNeedUpdate, lLenEmvClessFile, sCRCEmvClessFile, lLenEmvContactFile, sCrcEmvContactFile}
			CodeArchitects.VB6Library.VB6Utils.DispatchEvent(sender, eventName, args)
			bNeedUpdate = CBool(args(0))
			lLenEmvClessFile = CInt(args(1))
			sCRCEmvClessFile = CStr(args(2))
			lLenEmvContactFile = CInt(args(3))
			sCrcEmvContactFile = CStr(args(4))
		End Sub

		Public Delegate Sub ArrayEventHandler(ByRef _index As Short, ByRef bNeedUpdate As Boolean, ByRef lLenEmvClessFile As Int32, ByRef sCRCEmvClessFile As String, ByRef lLenEmvContactFile As Int32, ByRef sCrcEmvContactFile As String)
	End Class

	'----------------------------------------------------------------------------
	' -- Structures
	'----------------------------------------------------------------------------
	Friend Structure P_IBMEFT_QUEUE_T
		Dim sData As String
	End Structure

	Friend Structure P_PINPAD_FIELD_T
		Dim lFieldNum As Int32
		Dim sFieldType As String
		Dim sMaskChar As String
		Dim lMinLen As Int32
		Dim lMaxLen As Int32
		Dim sFormat As String
		Dim sPrompt As String
		Dim lPromptID As Int32
		Dim lFormatID As Int32
	End Structure

	Friend Structure P_PIN_PAD_T
		' this is TRUE if we have been initialized 
		<MarshalAs(UnmanagedType.VariantBool)> Dim bIinitialized As Boolean
		Dim lIntType As Int32
		Dim lPort As Int32
		<MarshalAs(UnmanagedType.VariantBool)> Dim bConsumerDisplay As Boolean
		<MarshalAs(UnmanagedType.VariantBool)> Dim bSignature As Boolean
		<MarshalAs(UnmanagedType.VariantBool)> Dim bOfflineMode As Boolean
		Dim sCashBackLimit As String
		<MarshalAs(UnmanagedType.VariantBool)> Dim bDebitSteering As Boolean       ' send command for steering
		<MarshalAs(UnmanagedType.VariantBool)> Dim bDebitSteeringSent As Boolean   ' this is set when we sent the parameter
		<MarshalAs(UnmanagedType.VariantBool)> Dim bSwipeFirst As Boolean          ' send command for debit pin pad swipe first pin second
		<MarshalAs(UnmanagedType.VariantBool)> Dim bSwipeFirstSent As Boolean      ' this is set when we sent the parameter
		' these get sent up to the pin pad server from the pin pad.  
		Dim sProgramLevel As String
		Dim sParameterLevel As String
		<MarshalAs(UnmanagedType.VariantBool)> Dim bSkipVersionCheck As Boolean
		<MarshalAs(UnmanagedType.VariantBool)> Dim bSkipDeviceIdCheck As Boolean
		Dim sSigDisclaimer As String
		Dim lCustDispLen As Int32
		Dim sName As String ' this is the name found in the registry
		Dim sOPOSdescription As String
		Dim lTransTypes As Int32
		Dim lOposFontTypeface As Int32
		Dim sDeviceNames As String         ' this shows models of PAD that this supports separate by ;  Example "PAD4;SHREWSBURY"
		Dim lLangsSupported As Int32
		<MarshalAs(UnmanagedType.VariantBool)> Dim bBinLookup As Boolean
		Dim sVerifyAmountParm As String
		Dim sBinLookup As String
		Dim sBinLookupEbt As String
		Dim sBinLookupFsa As String
		Dim lBinLookupVer As Int32
		<MarshalAs(UnmanagedType.VariantBool)> Dim bEmvSupport As Boolean
		<MarshalAs(UnmanagedType.VariantBool)> Dim bEmvExternalAid As Boolean
		<MarshalAs(UnmanagedType.VariantBool)> Dim bEmvQuickChip As Boolean
		<MarshalAs(UnmanagedType.VariantBool)> Dim bP2peSupport As Boolean
		<MarshalAs(UnmanagedType.VariantBool)> Dim bManualEntry As Boolean
		<MarshalAs(UnmanagedType.VariantBool)> Dim bContactlessEnabled As Boolean
		<MarshalAs(UnmanagedType.VariantBool)> Dim bDisableDebit As Boolean            'Sometimes, we get a report from USAT that debit is not available for a certain source. In this instance, we disable debit for the current transaction. 
		<MarshalAs(UnmanagedType.VariantBool)> Dim bmEmvAllowTechnicalFallback As Boolean          ' Default to false, since our device fallbacks internally based on CVM, fall back is occuring at a card level and not entry mode
		Dim sMinSignAmt As String
		Dim sswUpdateMethod As String
	End Structure

	Friend Structure P_EPSON_ESCPOS_T
		<MarshalAs(UnmanagedType.VariantBool)> Dim bErrorDontWrite As Boolean  ' set when off-line and we can't write to the printer
		<MarshalAs(UnmanagedType.VariantBool)> Dim bReceivingMicrData As Boolean	' receiving MICR data from the check scanner
		<MarshalAs(UnmanagedType.VariantBool)> Dim bReceivingStatus As Boolean
		Dim sStatus As String
		<MarshalAs(UnmanagedType.VariantBool)> Dim bCoverOpen As Boolean 'Adding values for additional status bytes
		<MarshalAs(UnmanagedType.VariantBool)> Dim bOutOfPaper As Boolean 'Adding values for additional status bytes
		<MarshalAs(UnmanagedType.VariantBool)> Dim bLowPaper As Boolean 'Adding values for additional status bytes

		'FOR epson mobile printers
		<MarshalAs(UnmanagedType.VariantBool)> Dim bReceivingInkStatus As Boolean
		Dim sInkStatus As String
		<MarshalAs(UnmanagedType.VariantBool)> Dim bOutOfInk1 As Boolean
		<MarshalAs(UnmanagedType.VariantBool)> Dim bInkMissing1 As Boolean
		<MarshalAs(UnmanagedType.VariantBool)> Dim bLowInk1 As Boolean
		<MarshalAs(UnmanagedType.VariantBool)> Dim bOutOfInk2 As Boolean
		<MarshalAs(UnmanagedType.VariantBool)> Dim bInkMissing2 As Boolean
		<MarshalAs(UnmanagedType.VariantBool)> Dim bLowInk2 As Boolean
	End Structure

	Friend Structure P_CUSTDISP_T
		Dim lIntType As Int32   ' can be com, lpt, or usb
		Dim lPort As Int32
		Dim sBot As String
		Dim sEot As String
		<MarshalAs(UnmanagedType.VariantBool)> Dim bFullScreen As Boolean
		Dim sDevPath As String ' this our key to our unique usb connection
		Dim hUsb As Int32        ' usb handle of previously opened NCR cust display returned by MSR reader
		Dim sName As String     ' this is the name found in the registry
		Dim sOPOSdescription As String
	End Structure

	Friend Structure P_SLVPTR_T
		Dim lIntType As Int32
		Dim lPort As Int32
		Dim sName As String ' this is the name found in the registry
	End Structure

	' this is used for the Telxon handhelds.
	Friend Structure P_HANDHELD_T
		Dim lIntType As Int32
		Dim lPort As Int32
		Dim sFileName As String
		Dim iFD As Int16
		Dim lHandheldType As egHandheldType
		Dim lBytesReceived As Int32     ' for LDT Handhelds, this is the byte count downloaded so far
		<MarshalAs(UnmanagedType.VariantBool)> Dim bOpen As Boolean            ' set when the Telxon file is open.
		<MarshalAs(UnmanagedType.VariantBool)> Dim bUploading As Boolean       ' user is performing an upload
		<MarshalAs(UnmanagedType.VariantBool)> Dim bUploadComplete As Boolean  ' user has uploaded
		Dim sBuffer As String           ' used to build up a line of the file
		<MarshalAs(UnmanagedType.VariantBool)> Dim bIgnoreFramingError As Boolean ' set when BH code ignored framing errors from the Checkout on the last download
	End Structure

	Friend Structure P_PAC_T
		Dim lDataPort As Int32
		Dim lCmdPort As Int32
	End Structure

	Friend Structure P_SOUND_T
		Dim lIntType As Int32   ' can be linux or java
		Dim lBonkCnt As Int32
	End Structure

	Friend Structure P_LPT_T ' used on Window95/98/ME and linux
		Dim lPort As Int32    ' Lpt 1
		Dim iFD As Int16
		Dim sPortName As String ' should be zero terminated. 
		<MarshalAs(UnmanagedType.VariantBool)> Dim bOpened As Boolean
	End Structure

	Friend Structure P_MSCOM_T
		<MarshalAs(UnmanagedType.VariantBool)> Dim bMScommLoaded As Boolean
		Dim lCommPort As Int32
		Dim sPortSettings As String
		Dim lInputDevType As Int32        ' use this to identify what device this is attached to
		Dim lHandshaking As Int32
		<MarshalAs(UnmanagedType.VariantBool)> Dim bDTRenable As Boolean
		<MarshalAs(UnmanagedType.VariantBool)> Dim bIsTxEmptyWarn As Boolean   ' set in Port Settings. set this when we need to be notified when the transmit is empty. 
	End Structure

	Friend Structure P_COM_T
		''' <summary>
		''' This has the same fields as P_MSCOM_T apart from the loaded flag.
		''' </summary>
		<MarshalAs(UnmanagedType.VariantBool)> Dim bPDQcommLoaded As Boolean
		Dim lCommPort As Int32
		Dim sPortSettings As String
		Dim lInputDevType As Int32        ' use this to identify what device this is attached to
		Dim lHandshaking As Int32
		<MarshalAs(UnmanagedType.VariantBool)> Dim bDTRenable As Boolean
		<MarshalAs(UnmanagedType.VariantBool)> Dim bIsTxEmptyWarn As Boolean   ' set in Port Settings. set this when we need to be notified when the transmit is empty. 
	End Structure

	Friend Structure p_QUEUE_T
		Dim lIntType As Int32
		Dim lPort As Int32
		Dim lDevType As Int32
		Dim iPacSelect As Int16
		Dim sData As String
	End Structure

	Friend Structure P_SCALE_T
		Dim lIntType As Int32   ' can be com, lpt, or usb
		Dim sName As String     ' this is the name found in the registry
		Dim sOPOSdescription As String
		Dim lPort As Int32
		' these are our strings that decide if we need to send a zero command
		' to the scale.
		Dim sGetWeightCmd As String
		Dim sZeroCmd As String
		Dim lTruckScaleType As Int32
		Dim sReceiveBuffer As String ' this is our buffer 
		Dim sLastMessage As String ' used to see if this is a duplicate message
		Dim sWeight As String ' this is the only data value that counts
		Dim sUOM As String ' this is the only data value that counts, like lb =blank,KG. 
		Dim sGrossNet As String   ' N has been blanked, B=negative value (GROSS-NET given to us. 
		<MarshalAs(UnmanagedType.VariantBool)> Dim bInMotion As Boolean
		''' <summary>
		''' An Int32 tick count turns negative after 2147483647 milliseconds, about 24.8 days of
		''' uptime, so elapsed time has to be taken as a difference rather than compared against a
		''' deadline. Ten seconds is 10000 ticks.
		''' </summary>
		Dim lTimeOutTickCount As Int32  ' ten seconds to tickcount
		Dim lArmedTickCount As Int32   ' when we have a zero and gross/net be careful
		<MarshalAs(UnmanagedType.VariantBool)> Dim bAsyncMode As Boolean ' this could change
	End Structure

	Friend Structure P_SIGCAp_T
		Dim lIntType As Int32
		<MarshalAs(UnmanagedType.VariantBool)> Dim bConfigured As Boolean
		<MarshalAs(UnmanagedType.VariantBool)> Dim bSigIsMouse As Boolean
		<MarshalAs(UnmanagedType.VariantBool)> Dim bSigIsTopaz As Boolean
		<MarshalAs(UnmanagedType.VariantBool)> Dim bSigIs4600g As Boolean
		<MarshalAs(UnmanagedType.VariantBool)> Dim bSigIsBarcode As Boolean
		Dim l4600gSigState As Int32
		Dim l4600gport As Int32
		Dim sName As String ' this is the name found in the registry
		Dim sOPOSdescription As String
		Dim sSigBoxGraphic As String
	End Structure

	' this is for our 4800
	Friend Structure P_MAGSTRIPE_T
		Dim lIntType As Int32
		Dim lPort As Int32
		Dim sName As String ' this is the name found in the registry
		Dim sOPOSdescription As String
		Dim sRxMagstripe As String
		<MarshalAs(UnmanagedType.VariantBool)> Dim bRxMagstripeError As Boolean
		Dim lShift As Int32
		Dim lKeycode As Int32
	End Structure

	' this is for our 4800
	Friend Structure P_BARCODE_T
		Dim lIntType As Int32
		Dim lPort As Int32
		Dim sName As String ' this is the name found in the registry
		Dim sRxBarcode As String
		<MarshalAs(UnmanagedType.VariantBool)> Dim bRxBarcodeError As Boolean
		Dim lShift As Int32
		Dim lKeycode As Int32
		Dim sRxSuffix As String
		Dim sOPOSdescription As String
		<MarshalAs(UnmanagedType.VariantBool)> Dim bIs4600g As Boolean
		<MarshalAs(UnmanagedType.VariantBool)> Dim bDecodeData As Boolean ' the decoding was advertised to me.
		<MarshalAs(UnmanagedType.VariantBool)> Dim bDebitPadInitialized As Boolean
	End Structure

	' this is for our MICR
	Friend Structure P_MICR_T
		Dim lIntType As Int32
		Dim lPort As Int32
		Dim sName As String
		Dim sInitialize As String
		Dim sEnableSequence As String   ' sent to the device to enable to MICR to read checks.
		Dim sDisableSequence As String  ' sent to the device to stop reading checks.
		Dim sReadCheck As String
		Dim sEjectCheck As String
		Dim sData As String             ' this is what was read from a check.
		<MarshalAs(UnmanagedType.VariantBool)> Dim bDataReady As Boolean       ' this is set when data is ready for the application to read.
		Dim sStatus As String           ' This was usually left blank.  Until the OCX was built
		Dim sOPOSdescription As String  ' Name in the registry
	End Structure

	Friend Structure P_BINFILE_T
		Dim sBinLen As String
		Dim sBin As String
		Dim sFiller As String
		Dim sLf As String
	End Structure
	''' <summary>
	''' This describes a BIN range from sBinLow to sBinHi with a type and PAN length. P_BINFILE_T
	''' instead holds a single BIN with its length.
	''' </summary>
	Friend Structure P_BINFILE_V2_T
		Dim sBinLow As String
		Dim sBinHi As String
		Dim sType As String
		Dim sPanLen As String
		Dim sFiller As String
		Dim sLf As String
	End Structure

	Friend Structure P_CVM_DEFAULTS_T
		Dim sAid As String
		Dim sCvmDefault As String
	End Structure

	Friend Structure W40_CODES_TYPE
		Dim sCrLf As String
		Dim sOpenGate As String
		Dim sCloseGate As String
		Dim sCutPaper As String
		Dim sFastEject As String
		Dim sDblWideChrs As String
		Dim sSngWideChrs As String
		Dim sSlowEject As String
		Dim sBlankSpacing As String
		Dim sPrimaryColor As String
		Dim sAlternateColor As String
		Dim sInitialize As String
	End Structure

	Friend Structure BOT_EOT_TYPE
		Dim lTransType As Int32
		Dim lReceiptType As Int32
		Dim sText As String
	End Structure

	Friend Structure p_EMV_FALLBACK_T
		Dim sCardName As String
		Dim lBinLenght As String
		Dim sBinStart As String
		Dim sBinEnd As String
		<MarshalAs(UnmanagedType.VariantBool)> Dim bAllowed As Boolean
	End Structure

End Class

'============================================================================
' -- Enumerations
'============================================================================

<VB6ObjectAttribute("RalmeVia.egHandheldType")> Public Enum egHandheldType
	lgHANDHELD_IST = 1
	lgHANDHELD_LDT = 2
	lgHANDHELD_TELXON = 3
End Enum

<VB6ObjectAttribute("RalmeVia.egREThhMode")> Public Enum egREThhMode
	lgREThhModeTelxon = 1
	lgREThhModeLdtXmodem = 2
End Enum

Public Structure LUID
	''' <summary>
	''' With UsedPart first, the low 32 bits come before the high part, as in the native layout.
	''' </summary>
	Dim UsedPart As Int32
	''' <summary>
	''' Keep this even though it is unused, since it holds the record at 8 bytes to match the native
	''' LUID.
	''' </summary>
	Dim IgnoredForNowHigh32BitPart As Int32
End Structure

''' <summary>
''' This holds room for one LUID and attribute pair only, so a PrivilegeCount above 1 would describe
''' entries this record does not carry.
''' </summary>
Public Structure TOKEN_PRIVILEGES
	Dim PrivilegeCount As Int32
	Dim TheLuid As LUID
	Dim Attributes As Int32
End Structure

' CDD related typedef

Public Structure CDD_SCHEME_ENTRY_T
	Dim sType As String
	Dim sValue As String
	Dim qEffectiveDate As Int32
	Dim qExpirationDate As Int32
	Dim lStartTime As Int32
	Dim lEndTime As Int32
	<MarshalAs(UnmanagedType.VariantBool)> Dim bMonday As Boolean
	<MarshalAs(UnmanagedType.VariantBool)> Dim bTueday As Boolean
	<MarshalAs(UnmanagedType.VariantBool)> Dim bWednesday As Boolean
	<MarshalAs(UnmanagedType.VariantBool)> Dim bThursday As Boolean
	<MarshalAs(UnmanagedType.VariantBool)> Dim bFriday As Boolean
	<MarshalAs(UnmanagedType.VariantBool)> Dim bSaturday As Boolean
	<MarshalAs(UnmanagedType.VariantBool)> Dim bSunday As Boolean
End Structure

Public Structure POINTAPI
	Dim X As Int32
	Dim Y As Int32
End Structure

''' <summary>
''' The layout must match the native 52 byte record: thirteen 32-bit words, with each of the four
''' version words split into two Int16 halves.
''' </summary>
Public Structure VS_FIXEDFILEINFO
	'typedef struct
	Dim dwSignature As Int32    ' long
	''' <summary>
	''' Int16 is signed, so a half above 32767 reads back negative. For example 40000 comes out as
	''' -25536 and has to be masked with &amp;HFFFF to show as 40000.
	''' </summary>
	Dim dwStrucVersionl As Int16    ' low word long
	Dim dwStrucVersionh As Int16    ' high word long
	Dim dwFileVersionMSl As Int16    ' low word long
	Dim dwFileVersionMSh As Int16    ' high word long
	Dim dwFileVersionLSl As Int16    ' low word long
	Dim dwFileVersionLSh As Int16    ' high word long
	Dim dwProductVersionMSl As Int16    ' low word long
	Dim dwProductVersionMSh As Int16    ' high word long
	Dim dwProductVersionLSl As Int16    ' low word long
	Dim dwProductVersionLSh As Int16    ' high word long
	Dim dwFileFlagsMask As Int32
	Dim dwFileFlags As Int32
	Dim dwFileOS As Int32
	Dim dwFileType As Int32
	Dim dwFileSubtype As Int32
	Dim dwFileDateMS As Int32
	Dim dwFileDateLS As Int32
End Structure
