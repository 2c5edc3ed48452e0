Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports System.Timers
Imports Thermal.Utility
Partial Public Class retCatapult20
    Inherits CodeArchitects.VB6Library.VB6UserControl

    'local variable(s) to hold property value(s)
    'Catapult Shield
    ' system level resets received

    'All devices

    'Contactless magstripe device type, -1 until the PIN Pad reports it

    'during authorization to prevent the
    'customer from scanning their card again
    'during this time.
    'SendPurchaseAuthRequest call as part of amount.
    'Values are '00'..'30' - see IBM EFT Programming Reference p 3-7

    ' will always return false

    ' pass back the magstripe data

    'pass back 2 columns, 2 rows of # from both the magstripe & mag header

    'Pass back error message and raise an error.

    ' Pass barcode to process back to frmvirtual

    Public Property bAppIsPos() As Boolean
        Get
            'No Help
            Try
                bAppIsPos = bmAppIsPos
            Catch ex As Exception
                frmError.Warning("retCatapult20.bAppIsPos", Err.Number, "Oops!")
            End Try

        End Get
        Set(ByVal Value As Boolean)
            'No Help
            Try
                bmAppIsPos = Value
            Catch ex As Exception
                frmError.Warning("retCatapult20.AppIsPos", Err.Number, "Oops!")
            End Try

        End Set
    End Property


    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property bBarcodeArmed() As Boolean
        Get

            bBarcodeArmed = bmBarcodeArmed

        End Get
        Set(ByVal Value As Boolean)
            ' These are command strings queued to 4600g scanners. PIB_ENABLE_BLACKFLASH is sent
            ' first on both arm and disarm, followed by the matching laser-align string.
            Const PIB_ENABLE_BLACKFLASH As String = "" & Chr(&H16) & "M" & Chr(13) & "trgmod0" & Chr(33)
            Const PIB_ENABLE_LASERALIGN As String = "" & Chr(&H16) & "M" & Chr(13) & "allena1" & Chr(33)
            Const PIB_DISABLE_LASERALIGN As String = "" & Chr(&H16) & "M" & Chr(13) & "allena0" & Chr(33)
            On Error GoTo DoError

            Dim lmIndex As Integer

            ' Setting this at design time raises an error, which On Error sends to DoError, so no
            ' device is touched from the designer.
            If Not Ambient.UserMode Then
                Err.Raise(394)
            End If

            ' A disabled control ignores arm and disarm requests, and bmBarcodeArmed keeps its old
            ' value.
            If Not bmEnabled Then Exit Property
            ' This runs before the bmPacBarcode check, so arming turns magstripe off even when
            ' barcode use is disabled.
            If Value = True Then
                'turn off magstripe (keyboard enter mode)
                If bMagstripeArmed Then
                    bMagstripeArmed = False
                End If
            End If
            If Not bmPacBarcode Then
                Exit Property
            End If

            ' Device commands are sent only when the state actually changes. Setting the same
            ' value twice sends nothing the second time.
            If (bmBarcodeArmed = Not Value) Then
                ' The armed flag is set before any device command goes out. If a command fails
                ' partway through the loop, DoError is raised and the flag keeps the new value
                ' even though some scanners were not switched.
                bmBarcodeArmed = Value
                If bmBarcodeArmed = True Then
                    p_LogMsg("bBarcodeArmed", "Barcode is now armed.")
                    ' tmBarcode is 1-based. When UBound is 0, the loop body never runs and nothing
                    ' is sent.
                    For lmIndex = 1 To UBound(tmBarcode)
                        Select Case tmBarcode(lmIndex).lIntType
                            Case 1 'RS232
                                If tmBarcode(lmIndex).bIs4600g Then
                                    p_QueueAdd(1, tmBarcode(lmIndex).lPort, 8, 9, PIB_ENABLE_BLACKFLASH)
                                    p_QueueAdd(1, tmBarcode(lmIndex).lPort, 8, 9, PIB_ENABLE_LASERALIGN)
                                End If
                                Comm(tmBarcode(lmIndex).lPort).DTREnable = True

                            Case 16 'IBM EFT

                                ' The four setup strings go out only on the first arm of each
                                ' scanner entry. After the flag below is set, later arms send only
                                ' the arm string.
                                If tmBarcode(lmIndex).bDebitPadInitialized = False Then
                                    p_IbmEftSend("94.300100", False)
                                    p_IbmEftSend("94.1001", False)
                                    p_IbmEftSend("94.1101", False)
                                    p_IbmEftSend("94.2001", False)
                                    tmBarcode(lmIndex).bDebitPadInitialized = True
                                End If
                                ' 94.0101 arms the IBM EFT scanner and 94.0100 disarms it; the two
                                ' strings are sent as a pair.
                                p_IbmEftSend("94.0101", False)

                            Case 3 'PIB
                                ' PIB scanners use the PAC data port, not the scanner's own lPort,
                                ' and the queued payload is empty.
                                p_QueueAdd(3, tmPAC.lDataPort, 8, 9, "")

                            Case 4 'OPOS
                                'enable OPOS barcode
                                OPOSBarcode.DeviceEnabled = True
                                OPOSBarcode.DataEventEnabled = True

                            Case 6
                                'Barcode Peek doesn't support turning it on
                            Case 10 'USB
                                frmVirtual.ArmBarcode()
                        End Select
                    Next
                Else
                    p_LogMsg("bBarcodeArmed", "Barcode is now disarmed.")
                    For lmIndex = 1 To UBound(tmBarcode)
                        Select Case tmBarcode(lmIndex).lIntType

                            Case 1 'RS232
                                p_LogMsg("3ret20.bBarcodeArmed", "Barcode scanner is disabled, setting DTR = False.")
                                Comm(tmBarcode(lmIndex).lPort).DTREnable = False
                                'disable laser alignment
                                If tmBarcode(lmIndex).bIs4600g Then
                                    p_QueueAdd(1, tmBarcode(lmIndex).lPort, 8, 9, PIB_ENABLE_BLACKFLASH)
                                    p_QueueAdd(1, tmBarcode(lmIndex).lPort, 8, 9, PIB_DISABLE_LASERALIGN)
                                End If

                            Case 16 'IBM EFT
                                p_IbmEftSend("94.0100", False)
                                'stop filling EFT debit pad

                            Case 3 'PIB
                                p_LogMsg("3ret20.bBarcodeArmed", "Barcode scanner is disabled, setting DTR = False.")
                                Comm(tmPAC.lDataPort).DTREnable = False

                            Case 4 'OPOS
                                'disable OPOS barcode
                                OPOSBarcode.DataEventEnabled = False
                                OPOSBarcode.DeviceEnabled = False

                            Case 6
                                'Barcode Peek doesn't support turning it off

                            Case 10 'USB
                                frmVirtual.DisarmBarcode()

                        End Select
                    Next
                End If
            End If
            Exit Property

DoError:
            ' Errors are reported through the DoError event with smCTL_NAME as the source; nothing
            ' is thrown to the caller.
            DoErrorEventDispatcher.Raise(Me, "DoError", smCTL_NAME, Err.Number, "bBarcodeArmed: " & Err.Description)
        End Set
    End Property


    Public Property bBarcodeEnabled() As Boolean
        Get
            ' Both conditions must hold: barcode use is enabled and bmNoDevices is False.
            bBarcodeEnabled = bmPacBarcode And Not bmNoDevices
            'Property to enable/disable Barcode reader
        End Get
        Set(ByVal Value As Boolean)
            ' Disarming happens before bmPacBarcode changes, because the bBarcodeArmed setter
            ' exits early once bmPacBarcode is False. This order lets the disarm commands still
            ' reach the scanners.
            If Value = False Then
                bBarcodeArmed = False
            End If
            ' With no scanner configured, Value is ignored and bmPacBarcode stays as it was.
            If bmPacBarcodeExists Then
                bmPacBarcode = Value
                If bmPacBarcode Then
                    'OPOS version does not support being Barcode and while using Swing Angle, they both need to be on the same COM port.
                    'OPOS version does not have 2nd Barcode reader support
                    If tmBarcode(1).lIntType = 4 Then
                        p_OposOpenBarcode(1)
                    End If
                    If UBound(tmBarcode) > 1 Then
                        If tmBarcode(2).lIntType = 4 Then
                            p_OposOpenBarcode(2)
                        End If
                    End If
                End If

                Dim lmMax As Integer
                Dim lmPort As Integer
                lmMax = UBound(tmCOM)
                ' Each configured COM port (lCommPort not 0) that either scanner uses is opened. A
                ' failed open is only logged, and the rest of the ports are still tried.
                For lmPort = 1 To lmMax
                    If tmCOM(lmPort).lCommPort <> 0 Then
                        If tmBarcode(1).lPort = lmPort Then
                            If Not p_bOpenCommPort(lmPort) Then p_LogMsg("3ret20.bBarcodeEnabled", "Could not open COM" & CStr(lmPort))
                        End If
                        If tmBarcode(2).lPort = lmPort Then
                            If Not p_bOpenCommPort(lmPort) Then p_LogMsg("3ret20.bBarcodeEnabled", "Could not open COM" & CStr(lmPort))
                        End If
                    End If
                Next lmPort
            End If


        End Set
    End Property

    ''' <summary>
    ''' Only drawers 1 and 2 are valid. Any other number raises DoError; the getter then returns
    ''' False and the setter stores nothing.
    ''' </summary>
    Public Property bCashDrawerEnabled(Optional ByVal lDrawerNumber As Integer = 1) As Boolean
        Get
            'Property to determine if this drawer is allowed to open if #Drawer1 property is set true next time...
            If lDrawerNumber = 1 Then
                bCashDrawerEnabled = bmPacCashOne And Not bmNoDevices
            ElseIf lDrawerNumber = 2 Then
                bCashDrawerEnabled = bmPacCashTwo And Not bmNoDevices
            Else
                bCashDrawerEnabled = False
                DoErrorEventDispatcher.Raise(Me, "DoError", smCTL_NAME, eretErrCode.lgErrInvalidParm, "bCashDrawerEnabled: lDrawerNumber ( " & CStr(lDrawerNumber) & " ) is invalid.")
            End If
        End Get
        Set(ByVal Value As Boolean)
            If lDrawerNumber = 1 Then
                bmPacCashOne = Value
            ElseIf lDrawerNumber = 2 Then
                bmPacCashTwo = Value
            Else
                DoErrorEventDispatcher.Raise(Me, "DoError", smCTL_NAME, eretErrCode.lgErrInvalidParm, "bCashDrawerEnabled: lDrawerNumber ( " & CStr(lDrawerNumber) & " ) is invalid.")
            End If
        End Set
    End Property

    ''' <summary>
    ''' The default of 0 means "either drawer". A drawer counts as open only when it is enabled and
    ''' its lStatus is 1.
    ''' </summary>
    Public ReadOnly Property bCashDrawerOpen(Optional ByVal lDrawerNumber As Integer = 0) As Boolean
        Get
            If lDrawerNumber = 1 Then
                bCashDrawerOpen = bmPacCashOne And (tmCashDrawer(1).lStatus = 1)
            ElseIf lDrawerNumber = 2 Then
                bCashDrawerOpen = bmPacCashTwo And (tmCashDrawer(2).lStatus = 1)
            ElseIf lDrawerNumber = 0 Then
                bCashDrawerOpen = bmPacCashOne And (tmCashDrawer(1).lStatus = 1)
                If Not bCashDrawerOpen Then
                    bCashDrawerOpen = bmPacCashTwo And (tmCashDrawer(2).lStatus = 1)
                End If
            Else
                bCashDrawerOpen = False
                DoErrorEventDispatcher.Raise(Me, "DoError", smCTL_NAME, eretErrCode.lgErrInvalidParm, "bCashDrawerOpen: lDrawerNumber ( " & CStr(lDrawerNumber) & " ) is invalid.")
            End If
        End Get

    End Property

    Public Property bCustDispEnabled() As Boolean
        Get
            'Special:  return true if enabled

            bCustDispEnabled = bmPacCustDisp And Not bmNoDevices

        End Get
        Set(ByVal Value As Boolean)
            'Special:  still reading property even though ret20 enabled option is missing.
            bmPacCustDisp = Value
        End Set
    End Property

    Public Property bMonitorLicensed() As Boolean
        Get
            bMonitorLicensed = bmMonitorLicensed
        End Get
        Set(ByVal Value As Boolean)
            bmMonitorLicensed = Value
        End Set
    End Property

    Public Property bPinPadApp() As Boolean
        Get
            bPinPadApp = bmPinPadApp
        End Get
        Set(ByVal Value As Boolean)
            bmPinPadApp = Value
        End Set
    End Property
    ''' <summary>
    ''' This is a write-only alias that forwards to bPinPadApp.
    ''' </summary>
    Public WriteOnly Property PinPadApp() As Boolean
        Set(ByVal Value As Boolean)
            bPinPadApp = Value
        End Set
    End Property

    Public Property bPinPadArmed() As Boolean

        Get
            'No help
            'Property to determine if the Pin Pad will respond to scanned cards next
            'time a card is scanned - Read ONLY
            'Also signifies if a pin pad request is outstanding on the backend.

            bPinPadArmed = bmPinPadArmed

        End Get
        Set(ByVal Value As Boolean)
            ' Static makes this flag last for the life of the control instance. The cash-back
            ' limit is sent on the first arm that finds it non-empty. If it is empty, later arms
            ' try again.
            Static bmExecuteCashBackOnce As Boolean
            Dim lmIndex As Integer
            Const PWD_STR As String = ""
            ' Arming clears all authorization state left from an earlier transaction. It also sets
            ' the EMV transaction type back to "01".
            If Value Then
                bmIbmEFTAuthRequestWaiting = False
                bmIbmEFTmessage23Waiting = False
                smEmvTransType = "01"
                bmIbmEFTAuthRequestHostProcessing = False
                bmIbmEFTEmvAuthRequestHostProcessing = False
                bmEmvNoBalanceMsgsDuringAuth = False

                lmContactlessMagstripeDeviceType = -1

                'Converge change
                If tmPinPad.bEmvSupport Then
                    ' omEmvStr may be Nothing even when EMV is supported, so it is cleared only if
                    ' it exists.
                    If Not omEmvStr Is Nothing Then
                        omEmvStr.Clear()
                    End If
                End If
                '*********************************************************
                tmPinPad.bIinitialized = True

                'Executed once if loaded with a value at initialization
                If bmExecuteCashBackOnce = False Then
                    If Len(tmPinPad.sCashBackLimit) > 0 Then
                        PinPadCashBackLimit(tmPinPad.sCashBackLimit)

                        bmExecuteCashBackOnce = True

                    End If

                End If
                'Set the PIN Pad to operate with the Transaction Types that we can handle
                p_PinpadSendTransTypes()
                ' Type 4 pads are driven through OPOS. Every other type uses IBM EFT message
                ' strings.
                If tmPinPad.lIntType = 4 Then
                    p_OposPinPadStateSet(1)
                Else
                    ' Init strings are sent only at file system level 2 or higher.
                    If lmIbmEftFileSystemLevel >= 2 Then
                        p_IbmEftSendInitStrings() 'fill pin pad specific info, like name, logo, return files
                    End If

                    If bmEmvInTweak = True Then
                        bmEmvInTweakOnlineSent = True
                    End If

                    p_IbmEftSend("01.00000000", False) 'connect (if debit) to ethernet host
                    ' The program level is compared as a number. For example, "2200" sends this
                    ' message twice, while "2100" sends nothing.
                    If VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(smIbmEftProgramLevel) > 2100 Then
                        p_IbmEftSend("28.90000104     ", False)
                        p_IbmEftSend("28.90000104     ", False)
                    End If

                    If tmPinPad.lTransTypes = 1 Then
                        PinPadCardInfo(2, "", "")
                    End If
                End If

                'Some screens needed special text unusual for pin pad mode like:
                '    Optional CUST_MSG_PLEASE_PRESS_ENTER = 18128
                If lmPinPadCustDispMsgCnt > 0 Then
                    For lmIndex = 1 To lmPinPadCustDispMsgCnt
                        If tmPinPad.lIntType = 4 Then
                            p_OposPinpadDisplayText(smPinPadCustDispMsgs(lmIndex), 0)
                        Else
                            'Here are the message options from the IBM EFT documentation
                            'Unsol Short Message Display . . . . . . . . . . . . . . . 28.10
                            '    1 -- Clear Display
                            '    2 -- Short Message Prompt ID
                            'Long Message Display  (no prompt ID) . . . . . . . . . . . 28.90
                            '    1 -- Clear Display
                            '    2 -- Long Message
                            If p_bPinPadOriginalProtocol() Then
                                ' The original protocol uses the short message command 28.10;
                                ' other protocols use the long message command 28.90.
                                p_IbmEftSend("28.10000104" & smPinPadCustDispMsgs(lmIndex), False)
                            Else
                                p_IbmEftSend("28.90000104" & smPinPadCustDispMsgs(lmIndex), False)
                            End If
                        End If
                    Next lmIndex
                    lmPinPadCustDispMsgCnt = 0
                End If
            Else
                smIbmEftAmountDue = PWD_STR
                bmEmvMustRemoveCard = False
                lmIbmEftPollTickCount = 0
                lmPinPadCustDispMsgCnt = 0
                bmResetReceived = False
                'Version 156 JAN 25, 2006
                bmIbmEFTAuthRequestWaiting = False
                bmIbmEFTAuthRequestHostProcessing = False
                bmIbmEFTEmvAuthRequestHostProcessing = False
                bmEmvNoBalanceMsgsDuringAuth = False
                bmIbmEftDebitBelowThreshold = False
                bmEmvCardInReader = False
                smIbmEftAmountDueMessage = PWD_STR
                If tmPinPad.lIntType = 4 Then
                    p_OposPinPadStateSet(0)
                Else
                    p_IbmEftSend("00.0000", False) 'disconnect (if debit) and go to scan card
                End If
            End If
            ' The flag changes only after every command has been sent. This setter has no error
            ' handler, so if a command throws, the exception reaches the caller and bmPinPadArmed
            ' keeps its old value.
            bmPinPadArmed = Value
        End Set

    End Property

    Public Property bPinPadEnabled() As Boolean
        Get
            'Property to determine if Pin Pad use is available
            bPinPadEnabled = bmPacPinPad And Not bmNoDevices
        End Get
        Set(ByVal Value As Boolean)
            bmPacPinPad = Value
        End Set
    End Property

    Public Function bPacPinPadEmvCardInReader() As Boolean
        'No help
        'EMV Chip Card Insertion Indicator - Read ONLY

        Try
            ' The function returns False if reading the flag throws, after the warning is shown.
            bPacPinPadEmvCardInReader = False

            bPacPinPadEmvCardInReader = bmEmvCardInReader

        Catch ex As Exception
            frmError.Warning("retCatapult20.bPacPinPadEmvCardInReader", Err.Number, "Oops!")
        End Try

    End Function


End Class
