' Routes events from the serial ports and the OPOS devices (PIN pad form, MICR, magstripe reader,
' PIN pad, printer, barcode scanner, scale, cash drawer) into the control's shared state and its
' raised events. Serial ports either hand off to p_OnCommHandheld or pass received text to
' p_Receive. On line errors, they copy each device's armed flag into that port's error flag. PIN
' pad form and keypad events read lmOposPinPadFormNumber to decide what a key means, set the
' transaction type and cashback, and then advance the PIN pad through p_OposPinPadStateTransition.
' Check, card, barcode and scale data are normalized and then passed to p_ReceiveMicr or
' p_ReceiveBarcode, or raised as events.
#Const DEBUG = True

Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports Microsoft.VisualBasic

Imports CATEnumLib

Partial Public Class retCatapult20
  Inherits CodeArchitects.VB6Library.VB6UserControl


#Region "X Event Handlers"

''' <summary>
''' Handles one event on serial port Index. A port whose input device type is 9 skips all event
''' decoding and goes to p_OnCommHandheld. Received text is read once from Input and given to
''' p_Receive. Any exception is swallowed, so a failing port never raises out of the handler.
''' </summary>
Private Sub Comm_OnComm(ByRef Index As Short)
  Try
    If (tmCOM(Index).lInputDevType = 9) Then
      p_OnCommHandheld((Index))
      Exit Sub
    End If

    Select Case Comm(Index).CommEvent
      Case comEvReceive
        Call p_Receive(Index, (Comm(Index).Input))

      Case comEventFrame       'framing error
        Call p_LogMsg("3ret20.Comm(" & Index & ")_OnComm", "-------- Framing Error:        Port = COM" & Index & ", imSelected = " & imSelected)
        ' On framing, overrun and overflow errors the error flag takes the current armed value, so
        ' it becomes True only while that device is armed and is set False otherwise.
        tmBarcode(Index).bRxBarcodeError = bmBarcodeArmed
        tmMagstripe(Index).bRxMagstripeError = bmMagstripeArmed
      Case comEventOverrun     'overflow error
        Call p_LogMsg("3ret20.Comm(" & Index & ")_OnComm", "-------- Overrun Error:        Port = COM" & Index & ", imSelected = " & imSelected)
        tmBarcode(Index).bRxBarcodeError = bmBarcodeArmed
        tmMagstripe(Index).bRxMagstripeError = bmMagstripeArmed
      Case comEventRxOver      'input overflow
        Call p_LogMsg("3ret20.Comm(" & Index & ")_OnComm", "-------- Input Overflow Error: Port = COM" & Index & ", imSelected = " & imSelected)
        tmBarcode(Index).bRxBarcodeError = bmBarcodeArmed
        tmMagstripe(Index).bRxMagstripeError = bmMagstripeArmed

      ' Modem line changes are only logged, together with the handshaking mode; they change no
      ' state.
      Case comEvCTS
        Call p_LogMsg("3ret20.Comm(" & Index & ")_OnComm", "-------- CTS status change: " & TimeOfDay & ": CTS = " & Comm(Index).CTSHolding & " -------")
        Call p_LogMsg("3ret20.Comm(" & Index & ")_OnComm", "-------- Comm(Index).Handshaking = " & Comm(Index).Handshaking & " --------")
      Case comEvDSR
        Call p_LogMsg("3ret20.Comm(" & Index & ")_OnComm", "-------- DSR status change: " & TimeOfDay & ": DSR = " & Comm(Index).DSRHolding & " -------")
        Call p_LogMsg("3ret20.Comm(" & Index & ")_OnComm", "-------- Comm(Index).Handshaking = " & Comm(Index).Handshaking & " --------")
    End Select
  Catch ex As Exception
  End Try
End Sub

''' <summary>
''' Interprets one key or status code according to which PIN pad form is showing. lProcessed only
''' decides whether "Event not handled." is logged.
''' </summary>
Private Sub IVICMForm_DataEvent(ByVal Status As Integer) Handles IVICMForm.DataEvent
  Dim lProcessed As Boolean

  lProcessed = False

  Call p_LogMsg("IVICMForm_DataEvent", "Status = " & Status)

  Select Case lmOposPinPadFormNumber

    ' Forms 3 to 5 choose the card type. A sets type 2 and state 4, B sets type 1 and state 3, G
    ' sets type 3 and state 10. Codes 58, 60, 61 and 63 just redisplay the form without counting
    ' as processed, and any other code goes to state 9.
    Case 3, 4, 5
      Select Case Status
        Case VK_A 'credit
          lmOposPinPadTransType = 2
          Call p_OposPinPadStateTransition(4)
          lProcessed = True
        Case VK_B 'debit
          lmOposPinPadTransType = 1
          Call p_OposPinPadStateTransition(3)
          lProcessed = True
        Case VK_G
          lmOposPinPadTransType = 3
          Call p_OposPinPadStateTransition(10)
          lProcessed = True
        Case 58, 60, 61, 63
          Call p_OposPinpadDisplayForm()
        Case Else
          Call p_OposPinPadStateTransition(9)
          lProcessed = True
      End Select

    ' Form 6 has no action, so every status on it is logged as not handled.
    Case 6
    Case 7, 8, 9
      ' Cashback is reset first, so B (state 2), O (state 5) and unknown keys (state 9) leave it
      ' at 0. The preset keys G through L set 500 up to 8000; for example, H sets 1000 and moves
      ' to state 1.
      smOposPinPadCashBack = 0
      Select Case Status
        Case VK_B
          Call p_OposPinPadStateTransition(2)
        Case VK_G
          smOposPinPadCashBack = 500
          Call p_OposPinPadStateTransition(1)
        Case VK_H
          smOposPinPadCashBack = 1000
          Call p_OposPinPadStateTransition(1)
        Case VK_I
          smOposPinPadCashBack = 1500
          Call p_OposPinPadStateTransition(1)
        Case VK_J
          smOposPinPadCashBack = 2000
          Call p_OposPinPadStateTransition(1)
        Case VK_K
          smOposPinPadCashBack = 4000
          Call p_OposPinPadStateTransition(1)
        Case VK_L
          smOposPinPadCashBack = 8000
          Call p_OposPinPadStateTransition(1)
        Case VK_O
          Call p_OposPinPadStateTransition(5)
        Case Else
          Call p_OposPinPadStateTransition(9)
      End Select
      lProcessed = True
    ' Form 10 accepts typed cashback: status 0 takes the keypad text as the amount and moves to
    ' state 1; any other status goes to state 9.
    Case 10
      If Status = 0 Then
        smOposPinPadCashBack = IVICMForm.KeyPadBoardText
        Call p_OposPinPadStateTransition(1)
      Else
        Call p_OposPinPadStateTransition(9)
      End If
      lProcessed = True
    ' Form 11 is a yes/no prompt: 58 or 64 moves to state 1, and 59 or 66 to state 9. Other codes
    ' also go to state 9 but are logged as not handled.
    Case 11
      Select Case Status
        Case 58, 64 'yes
          Call p_OposPinPadStateTransition(1)
          lProcessed = True
        Case 59, 66    'no
          Call p_OposPinPadStateTransition(9)
          lProcessed = True
        Case Else
          Call p_OposPinPadStateTransition(9)
      End Select
    ' On form 12, code 58 accepts a signature only when QuerySignatureBoxData returns 0. The point
    ' data is stored and the state moves to 7 before PinPadSignatureData is raised. Any other
    ' result redisplays the form so the customer can sign again.
    Case 12
      Select Case Status
        Case 58
          If IVICMForm.QuerySignatureBoxData() = 0 Then
            Call p_LogMsg("IVICMForm_DataEvent", "Got signature")
            smOposSignature = IVICMForm.PointArray
            Call p_OposPinPadStateTransition(7)
            RaiseEvent PinPadSignatureData(smOposSignature)
          Else
            Call p_LogMsg("IVICMForm_DataEvent", "OK Pressed with no signature")
            Call p_OposPinpadDisplayForm()
          End If
          lProcessed = True
        Case 8
          Call p_OposPinpadDisplayForm()
          lProcessed = True
        Case Else
          Call p_OposPinPadStateTransition(9)
          lProcessed = True
      End Select
  End Select

  If lProcessed = False Then
    Call p_LogMsg("IVICMForm_DataEvent", "Event not handled.")
  End If
  Exit Sub

  frmError.Warning("retCatapult20.IVICMForm_DataEvent", Err.Number, "Oops!")
  Resume PROC_EXIT
PROC_EXIT:
End Sub

''' <summary>
''' Direct IO, error and status events from the PIN pad form are logged only.
''' </summary>
Private Sub IVICMForm_DirectIOEvent(ByVal EventNumber As Integer, ByRef pData As Integer, ByRef pString As String) Handles IVICMForm.DirectIOEvent
  Call p_LogMsg("IVICMForm_DirectIOEvent", "EventNumber = " & EventNumber)
End Sub

Private Sub IVICMForm_ErrorEvent(ByVal ResultCode As Integer, ByVal ResultCodeExtended As Integer, ByVal ErrorLocus As Integer, ByRef pErrorResponse As Integer) Handles IVICMForm.ErrorEvent
  Call p_LogMsg("IVICMForm_ErrorEvent", "ResultCode = " & ResultCode & "     ResultCodeExtended = " & ResultCodeExtended)
End Sub

Private Sub IVICMForm_StatusUpdateEvent(ByVal Data As Integer) Handles IVICMForm.StatusUpdateEvent
  Call p_LogMsg("IVICMForm_StatusUpdateEvent", "Data = " & Data)
End Sub

''' <summary>
''' Mirrors Comm_OnComm for the MSComm array and tmMSCOM types. Its error cases write to the same
''' tmBarcode and tmMagstripe slots, indexed by Index.
''' </summary>
Private Sub MsComm_OnComm(ByRef Index As Short)
  Try
    If (tmMSCOM(Index).lInputDevType = 9) Then
      p_OnCommHandheld((Index))
      Exit Sub
    End If

    Select Case MSComm(Index).CommEvent
      Case comEvReceive
        Call p_Receive(Index, (MSComm(Index).Input))

      Case comEventFrame       'framing error
        Call p_LogMsg("3ret20.MsComm(" & Index & ")_OnComm", "-------- Framing Error:        Port = COM" & Index & ", imSelected = " & imSelected)
        tmBarcode(Index).bRxBarcodeError = bmBarcodeArmed
        tmMagstripe(Index).bRxMagstripeError = bmMagstripeArmed
      Case comEventOverrun     'overflow error
        Call p_LogMsg("3ret20.MsComm(" & Index & ")_OnComm", "-------- Overrun Error:        Port = COM" & Index & ", imSelected = " & imSelected)
        tmBarcode(Index).bRxBarcodeError = bmBarcodeArmed
        tmMagstripe(Index).bRxMagstripeError = bmMagstripeArmed
      Case comEventRxOver      'input overflow
        Call p_LogMsg("3ret20.MsComm(" & Index & ")_OnComm", "-------- Input Overflow Error: Port = COM" & Index & ", imSelected = " & imSelected)
        tmBarcode(Index).bRxBarcodeError = bmBarcodeArmed
        tmMagstripe(Index).bRxMagstripeError = bmMagstripeArmed

      Case comEvCTS
        Call p_LogMsg("3ret20.MsComm(" & Index & ")_OnComm", "-------- CTS status change: " & TimeOfDay & ": CTS = " & MSComm(Index).CTSHolding & " -------")
        Call p_LogMsg("3ret20.MsComm(" & Index & ")_OnComm", "-------- MsComm(Index).Handshaking = " & MSComm(Index).Handshaking & " --------")
      Case comEvDSR
        Call p_LogMsg("3ret20.MsComm(" & Index & ")_OnComm", "-------- DSR status change: " & TimeOfDay & ": DSR = " & MSComm(Index).DSRHolding & " -------")
        Call p_LogMsg("3ret20.MsComm(" & Index & ")_OnComm", "-------- MsComm(Index).Handshaking = " & MSComm(Index).Handshaking & " --------")
    End Select
  Catch ex As Exception
  End Try
End Sub

''' <summary>
''' Every scanner error is answered with OPOS_ER_CLEAR, so buffered input is discarded rather than
''' retried.
''' </summary>
Private Sub OPOSBarcode_ErrorEvent(ByVal ResultCode As Integer, ByVal ResultCodeExtended As Integer, ByVal ErrorLocus As Integer, ByRef pErrorResponse As Integer) Handles OPOSBarcode.ErrorEvent
  pErrorResponse = OPOS_ER_CLEAR
End Sub

''' <summary>
''' Cash drawer status is only written to debug output.
''' </summary>
Private Sub OPOSCashDrawer_StatusUpdateEvent(ByRef Index As Short, ByVal Data As Integer)
  Debug.WriteLine(Data)
End Sub

''' <summary>
''' Check data is dropped unless bmMicrArmed is set. When armed, t, o, a and - become T, O, A and D,
''' so "t12o-3" becomes "T12OD3". A CRLF is then appended before the text is passed to
''' p_ReceiveMicr.
''' </summary>
Private Sub OPOSmicr_DataEvent(ByVal Status As Integer) Handles OPOSMICR.DataEvent
  Dim sNewData As String

  sNewData = ""
  If bmMicrArmed = True Then
    tmMicr.sData = ""
    sNewData = OPOSMICR.RawData
    Call lib_3libbase_clsBaseCOM_DefInstance.COMstringGSub("t", "T", sNewData)     'convert the lowercasse string "t" to the uppercase string "T"
    Call lib_3libbase_clsBaseCOM_DefInstance.COMstringGSub("o", "O", sNewData)     'convert the lowercasse string "o" to the uppercase string "O"
    Call lib_3libbase_clsBaseCOM_DefInstance.COMstringGSub("a", "A", sNewData)     'convert the lowercasse String "a" to the uppercase string "A"
    Call lib_3libbase_clsBaseCOM_DefInstance.COMstringGSub("-", "D", sNewData)     'convert the dash to the uppercase "D"
    Call p_ReceiveMicr(sNewData & vbCrLf)
  End If
End Sub

''' <summary>
''' Only extended errors raise DoStatusMessage. An extended code not listed raises it with empty
''' text. ClearInput runs for every error, whatever its code.
''' </summary>
Private Sub OPOSmicr_ErrorEvent(ByVal ResultCode As Integer, ByVal ResultCodeExtended As Integer, ByVal ErrorLocus As Integer, ByRef pErrorResponse As Integer) Handles OPOSMICR.ErrorEvent
  Dim sNewData As String

  sNewData = ""
  Select Case ResultCode
    Case OPOS_E_EXTENDED
      Select Case ResultCodeExtended
        Case OPOS_EPTR_COVER_OPEN
          sNewData = "No Check in MICR reader."
        Case OPOS_EPTR_JRN_EMPTY
          sNewData = "No Check in MICR reader."
        Case OPOS_EPTR_REC_EMPTY
          sNewData = "Bad data read by MICR reader."
        Case OPOS_EPTR_SLP_EMPTY
          sNewData = "No data read by MICR reader."
        Case 2057
          sNewData = "Bad size of MICR data."
        Case 2067
          sNewData = "MICR reader jam."
        Case 207
          sNewData = "Bad checkdigit in MICR data."
        Case 2087
          sNewData = "MICR reader cover is open."
      End Select

      RaiseEvent DoStatusMessage(sNewData)
  End Select

  OPOSMICR.ClearInput()
End Sub

Private Sub OPOSMsr_DataEvent(ByVal Status As Integer) Handles OPOSMSR.DataEvent
  Dim sSC As String
  Dim bAbort As Boolean

  sSC = ""
  ' Magstripe slot 1 with interface type 4 reads the reader directly. If either track reads
  ' "[ERROR]" in any letter case, MagstripeError is raised; otherwise the track 2 data is raised
  ' through MagstripeReceived.
  Select Case tmMagstripe(1).lIntType
    Case 4
      smTrack1Data = OPOSMSR.Track1Data
      smMagstripe = OPOSMSR.Track2Data

      If UCase(smTrack1Data) = "[ERROR]" Or UCase(smMagstripe) = "[ERROR]" Then
        Call p_LogMsg("3ret20.OPOSMsr_DataEvent", "Magstripe error, resetting smRxMagstripe")
        RaiseEvent MagstripeError("Bad card swipe.", bAbort)
      Else
        Call p_LogMsg("3ret20.OPOSMsr_DataEvent", "Magstripe error, resetting smRxMagstripe")
        RaiseEvent MagstripeReceived(smMagstripe)
      End If
      ' The reader is disabled and the armed flag cleared after both success and error, so one
      ' swipe yields at most one event.
      OPOSMSR.DeviceEnabled = False             'clean up so data isn't read repeatedly
      bMagstripeArmed = False

    Case Else
      ' Without interface type 4, swipes are acted on only while PIN pad form 2 is showing.
      Select Case lmOposPinPadFormNumber
        Case 2
          smOposPinPadTrack1Data = OPOSMSR.Track1Data
          smOposPinPadTrack2Data = OPOSMSR.Track2Data
          smOposPinPadTrack3Data = OPOSMSR.Track3Data
          smOposPinPadAccountNumber = OPOSMSR.AccountNumber

          ' A failed read redisplays the form with two blank lines and a retry prompt, then clears
          ' the three tracks. The account number is kept.
          If UCase(smOposPinPadTrack1Data) = "[ERROR]" Or UCase(smOposPinPadTrack2Data) = "[ERROR]" Then
            Call p_OposPinpadDisplayForm()
            Call p_OposPinpadDisplayText(" ", 0)
            Call p_OposPinpadDisplayText(" ", 0)
            Call p_OposPinpadDisplayText("Card swipe failed.", 0)
            Call p_OposPinpadDisplayText("Please try again.", 0)
            smOposPinPadTrack1Data = ""
            smOposPinPadTrack2Data = ""
            smOposPinPadTrack3Data = ""
          Else

            ' When armed, a message-23 style string is built for p_sExtractCardNumFromMsg23. Track
            ' 1 is used if present; otherwise an FS and track 2 are used. If both are empty, the
            ' form is redisplayed, sSC stays empty and no event is raised.
            If bmPinpadMagstripeArmed = True Then
              sSC = ""
              If (Len(smOposPinPadTrack1Data) > 0) Then
                  sSC = " 23.0" & smOposPinPadTrack1Data

                  '** Extract the card number from the message.
                  sSC = p_sExtractCardNumFromMsg23(sSC)
              ElseIf (Len(smOposPinPadTrack2Data) > 0) Then
                  sSC = " 23.0" & Chr(FS_) & smOposPinPadTrack2Data

                  '** Extract the card number from the message.
                  sSC = p_sExtractCardNumFromMsg23(sSC)
              Else
                  Call p_OposPinpadDisplayForm()
              End If

              If Len(sSC) > 0 Then
                RaiseEvent MagstripeReceived(sSC)
              End If

            Else
              ' If the PIN pad magstripe is not armed, the tracks stay stored and the state moves
              ' to 6.
              Call p_OposPinPadStateTransition(6)
            End If

          End If
      End Select
  End Select
End Sub

''' <summary>
''' With interface type 4, every reader error raises MagstripeError. Otherwise only form 2 with
''' extended code 111 shows the retry text, which is written without redisplaying the form.
''' </summary>
Private Sub OPOSMsr_ErrorEvent(ByVal ResultCode As Integer, ByVal ResultCodeExtended As Integer, ByVal ErrorLocus As Integer, ByRef pErrorResponse As Integer) Handles OPOSMSR.ErrorEvent
  Dim bAbort As Boolean

  DebugPrintLine6("OPOSMSR_ErrorEvent: ResultCode         = ", ResultCode)
  DebugPrintLine6("OPOSMSR_ErrorEvent: ResultCodeExtended = ", ResultCodeExtended)

  Select Case tmMagstripe(1).lIntType
    Case 4
        Call p_LogMsg("3ret20.OPOSMsr_DataEvent", "Magstripe error, resetting smRxMagstripe")
        RaiseEvent MagstripeError("Bad card swipe.", bAbort)
    Case Else
      Select Case lmOposPinPadFormNumber
        Case 2
          If ResultCodeExtended = 111 Then
            Call p_OposPinpadDisplayText(" ", 0)
            Call p_OposPinpadDisplayText(" ", 0)
            Call p_OposPinpadDisplayText("Card swipe failed.", 0)
            Call p_OposPinpadDisplayText("Please try again.", 0)
          End If
        Case Else
      End Select
  End Select

End Sub

''' <summary>
''' Status 1 stores the encrypted PIN and its security data before moving to state 8. Status 2 and
''' any other status go to state 9.
''' </summary>
Private Sub OPOSPinPad_DataEvent(ByVal Status As Integer) Handles OPOSPinPad.DataEvent
  Select Case Status
    Case 2  'cancel
      Call p_OposPinPadStateTransition(9)
    Case 1  'enter/ok
      smOposPinPadEncryptedPIN = OPOSPinPad.EncryptedPIN
      smOposPinPadAdditionalSecturitInfo = OPOSPinPad.AdditionalSecurityInformation
      Call p_OposPinPadStateTransition(8)
    Case Else
      Call p_OposPinPadStateTransition(9)
  End Select
End Sub

''' <summary>
''' Printer errors are passed on as result and extended codes only; locus and response are not used.
''' </summary>
Private Sub OPOSPrinter_ErrorEvent(ByVal ResultCode As Integer, ByVal ResultCodeExtended As Integer, ByVal ErrorLocus As Integer, ByRef pErrorResponse As Integer) Handles OPOSPrinter.ErrorEvent
    p_OposPrinterError(ResultCode, ResultCodeExtended)
End Sub

''' <summary>
''' The ID of each finished asynchronous output is recorded in tmRecPtr; later completions overwrite
''' earlier ones.
''' </summary>
Private Sub OPOSPrinter_OutputCompleteEvent(ByVal OutputID As Integer) Handles OPOSPrinter.OutputCompleteEvent
  tmRecPtr.lLastCompletedOutputID = OutputID
End Sub

Private Sub OPOSBarcode_DataEvent(ByVal Status As Integer) Handles OPOSBarcode.DataEvent
  Dim sTemp As String
  Dim bIsSig As Boolean
  Dim bBarcodeIsSignature As Boolean

  sTemp = ""
  ' With DecodeData on, the decoded label is used; otherwise the raw scan data is used.
  If OPOSBarcode.DecodeData Then
    sTemp = OPOSBarcode.ScanDataLabel
  Else
    sTemp = OPOSBarcode.ScanData
  End If

  '****  Eliminate the first char if it's the SignatureBegin char
  '       To handle this -> **** .SigBegin = False ****
  If Len(sTemp) > 0 AndAlso Asc(Strings.Left(sTemp, 1)) = FS_ Then
    sTemp = Mid(sTemp, 2, Len(sTemp) - 1)
  End If

  ' Scans are tested as signatures only if signature slot 1 or 2 is barcode-based with interface
  ' type 4.
  bIsSig = False
  If tmSigCap(1).bSigIsBarcode And tmSigCap(1).lIntType = 4 Then bIsSig = True
  If tmSigCap(2).bSigIsBarcode And tmSigCap(2).lIntType = 4 Then bIsSig = True

  If bIsSig = True Then
    bBarcodeIsSignature = p_bBarcodeIsSignature(sTemp)
  Else
    bBarcodeIsSignature = False
  End If

  ' A signature scan is used only while a capture is pending, and the pending flag is cleared
  ' before the event is raised. Otherwise Bonk is called and data events are re-enabled so the
  ' scanner keeps delivering.
  If bBarcodeIsSignature Then
    If bmIbmEftSigCapPending Then
        bmIbmEftSigCapPending = False
        RaiseEvent PinPadSignatureData(sTemp)
    Else
        Call Bonk()
        OPOSBarcode.DataEventEnabled = True
    End If
  Else
    ' Ordinary scans are fed as port 1 input ending in CRLF, the same form p_Receive-style callers
    ' use.
    Call p_ReceiveBarcode(1, sTemp & vbCrLf)
  End If
End Sub

''' <summary>
''' Status is taken as the weight value. Grams are formatted unscaled, while kilograms, ounces and
''' pounds are divided by 1000; for example, 1250 in pounds gives "01.250LB" and 1250 in grams gives
''' "1250.000GM". Any other unit raises ScaleReceived with an empty string.
''' </summary>
Private Sub OPOSScale_DataEvent(ByVal Status As Integer) Handles OPOSScale.DataEvent
  Dim lValue As Integer
  Dim sUnit As String
  Dim sScaleWeight As String

  lValue = Status
  sScaleWeight = ""
  sUnit = ""

  Call p_LogMsg("OPOSSScale_DataEvent", "Status = " & Status & ", OPOSScale.ScaleLiveWeight = " & OPOSScale.ScaleLiveWeight)
  Call p_LogMsg("OPOSSScale_DataEvent", "OPOSScale.ResultCode = " & OPOSScale.ResultCode)
  Select Case OPOSScale.WeightUnit
    Case SCAL_WU_GRAM
      sUnit = "GM"
      sScaleWeight = Format(lValue, "00.000")
    Case SCAL_WU_KILOGRAM
      sUnit = "KG"
      sScaleWeight = Format(lValue / 1000, "00.000")
    Case SCAL_WU_OUNCE
      sUnit = "OZ"
      sScaleWeight = Format(lValue / 1000, "00.000")
    Case SCAL_WU_POUND
      sUnit = "LB"
      sScaleWeight = Format(lValue / 1000, "00.000")
  End Select

  RaiseEvent ScaleReceived(sScaleWeight & sUnit)
End Sub

#End Region

End Class
