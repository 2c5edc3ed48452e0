' Provides the receipt-printer, slave-printer, wedge-input, pin-pad query and device-name members
' of the control, all working on module-level device records such as tmRecPtr, tmSlvPtr, tmPAC,
' tmBarcode and tmMagstripe that the rest of the class fills. Receipt output first passes through
' p_bW40xlateCC. It then either builds up in tmRecPtr.sSpooledData until p_FlushPtrSpool runs, or
' goes straight to p_RecPtrQueue. Slave-printer output goes to p_QueueAdd with a port chosen by
' interface type. Transmit timeout checks need p_XmitTimeoutInit to stamp fmXmitTimeStamp and arm
' bmFirstTimeout before p_bXmitTimedOut is polled. The printing and wedge members return quietly
' when their enabled or armed flags are off, and errors are either reported through
' frmError.Warning or the DoError event or simply swallowed by an exit.
Option Strict Off
Option Explicit On
Imports PdqcommLib
Imports MSCommLib
Imports CodeArchitects.VB6Library
Imports System.ComponentModel
Imports VB = Microsoft.VisualBasic

Partial Public Class retCatapult20
    Inherits CodeArchitects.VB6Library.VB6UserControl

#Region " IBM EFT Mag Pin Pad "

#Region "Module Level Declarations"

    'local variable(s) to hold property value(s)

#End Region

#End Region

    'SharedDevices data

#Region " IBM Web 40 Receipt Printers "

#Region "W40 Module level declarations"

    'Controls/variables for the slave PTR

#End Region

#End Region

    ''' <summary>
    ''' Polls whether the transmission of tQueItem has been outstanding too long, measured from the
    ''' fmXmitTimeStamp set by p_XmitTimeoutInit. The first expiry never returns True: it triggers a
    ''' PAC channel reselect and clears bmFirstTimeout, so True comes only once the longer window
    ''' also runs out from the same, unchanged stamp.
    ''' </summary>
    Private Function p_bXmitTimedOut(ByRef tQueItem As p_QUEUE_T) As Boolean
        ' Seconds since midnight, so the value wraps back to zero each day. The adjustment below
        ' pulls the stamp negative after midnight: a stamp of 86399 and a current time of 1 become
        ' -1 and 1, an elapsed time of 2 seconds.
        Dim fNow As Single = VisualBasic6_Support.lib_3libbase_clsTIME_DefInstance.fTIMEsecSinceMidnight()

        p_bXmitTimedOut = False

        ' handle the wrap at midnight
        If fmXmitTimeStamp > fNow Then fmXmitTimeStamp = fmXmitTimeStamp - 86400.0

        ' The window is 2 seconds before the first timeout and 5 seconds after it. With a stamp of
        ' 100, a poll at 101 returns False, a poll at 102.5 reselects and returns False, and later
        ' polls keep returning False until the time passes 105, when True is returned.
        If bmFirstTimeout Then
            If fNow <= fmXmitTimeStamp + 2.0 Then Exit Function
        Else
            If fNow <= fmXmitTimeStamp + 5.0 Then Exit Function
        End If

        p_LogMsg("p_bXmitTimedOut", "lPort = " & tQueItem.lPort & ", iSelected = " & tQueItem.iPacSelect & ", TIMEOUT DETECTED!!!")

        If bmFirstTimeout Then
            ' The reselect applies only when the item goes out on the PAC data port; items on
            ' other ports spend their first timeout here with no retry action.
            If tQueItem.lPort = tmPAC.lDataPort Then
                modShareCOM.COMlogApp("Trying to reselect PAC channel in order to get good connection to device " & tQueItem.iPacSelect, False)
                p_LogMsg("p_bXmitTimedOut", "Trying to reselect PAC channel in order to get good connection to device " & tQueItem.iPacSelect)

                ' With no command port the channel is chosen through PACId, which is called a
                ' second time when p_bPacMultipleSelects says so. Otherwise the channel is written
                ' to the command port as one character whose code is iPacSelect.
                If tmPAC.lCmdPort = 0 Then
                    VisualBasic6_Support.lib_3enum10_clsNativeMethods3hpac32_DefInstance.PACId(tQueItem.iPacSelect)
                    If p_bPacMultipleSelects() Then VisualBasic6_Support.lib_3enum10_clsNativeMethods3hpac32_DefInstance.PACId(tQueItem.iPacSelect)
                Else
                    Comm(tmPAC.lCmdPort).Output = CodeArchitects.VB6Library.VB6VariantMethods.Chr6(tQueItem.iPacSelect)
                End If
            End If

            ' Cleared on both paths so the next poll uses the 5-second window; it stays False
            ' until p_XmitTimeoutInit runs again.
            bmFirstTimeout = False
        Else
            p_bXmitTimedOut = True
        End If
    End Function

    ''' <summary>
    ''' Call this when a transmission starts and before p_bXmitTimedOut is polled; it stamps the
    ''' start time and rearms the first, shorter timeout.
    ''' </summary>
    Private Sub p_XmitTimeoutInit()
        fmXmitTimeStamp = VisualBasic6_Support.lib_3libbase_clsTIME_DefInstance.fTIMEsecSinceMidnight()
        bmFirstTimeout = True
    End Sub

#Region " IBM Pos for Windows MICR Device "

#End Region

#Region " IBM EFT Mag Pin Pad "

#End Region

#Region " IBM Pos for Windows MICR Device "

#End Region

#Region " IBM EFT Mag Pin Pad "

    ''' <summary>
    ''' Copies the point-to-point encryption data captured from the IBM EFT pin pad into its ByRef
    ''' arguments.
    ''' </summary>
    Public Sub GetP2peInfo(ByRef bIsEncrypted As Boolean, ByRef sPan As String, ByRef sStbPan As String, ByRef sEtb As String)
        On Error GoTo ERROR_GetP2peInfo

        ' The outputs are cleared first, so callers get False and empty strings when the pin pad
        ' lacks P2PE support or an error is raised partway through.
        bIsEncrypted = False
        sPan = ""
        sStbPan = ""
        sEtb = ""

        If Not tmPinPad.bP2peSupport Then Exit Sub

        bIsEncrypted = bmIbmEftIfPanEnctypted
        sPan = smIbmEftencryptedpan
        sStbPan = smSpinTheBinAccountNumber
        sEtb = smIbmEftP2peEtb
        Exit Sub
ERROR_GetP2peInfo: 

        frmError.Warning("retCatapult20.GetP2peInfo", Err.Number, "Oops!")
        Exit Sub
    End Sub
    ''' <summary>
    ''' Works like GetP2peInfo with the magstripe expiration date added. The date is filled before
    ''' the P2PE support check, so it is returned even when the other outputs stay empty.
    ''' </summary>
    Public Sub GetP2peInfo2(ByRef bIsEncrypted As Boolean, ByRef sPan As String, ByRef sStbPan As String, ByRef sEtb As String, ByRef sExpr As String)
        On Error GoTo ERROR_GetP2peInfo

        bIsEncrypted = False
        sPan = ""
        sStbPan = ""
        sEtb = ""
        sExpr = smMagstripeExpirationDate

        If Not tmPinPad.bP2peSupport Then Exit Sub

        bIsEncrypted = bmIbmEftIfPanEnctypted
        sPan = smIbmEftencryptedpan
        sStbPan = smSpinTheBinAccountNumber
        sEtb = smIbmEftP2peEtb
        Exit Sub
ERROR_GetP2peInfo: 

        frmError.Warning("retCatapult20.GetP2peInfo", Err.Number, "Oops!")
        Exit Sub
    End Sub

#End Region
    ''' <summary>
    ''' Passes straight through to the handheld device record; on an error the getter shows a
    ''' warning and returns an empty string.
    ''' </summary>
    Public Property sHandheldFileName() As String
        Get
            On Error GoTo ERROR_sHandheldFileName

            sHandheldFileName = tmHandheld.sFileName

            Exit Property

ERROR_sHandheldFileName: 

            frmError.Warning("sHandheldFileName", Err.Number, "Oops!")
            Exit Property
        End Get
        Set(ByVal Value As String)
            On Error GoTo ERROR_sHandheldFileName

            tmHandheld.sFileName = Value

            Exit Property

ERROR_sHandheldFileName: 

            frmError.Warning("sHandheldFileName", Err.Number, "Oops!")
            Exit Property
        End Set
    End Property

#Region " IBM HID Device Specific code "

#End Region

#Region " IBM Pos for Windows Cash Drawer "

    ''' <summary>
    ''' Returns the HID device name at index lDeviceNum for cash drawer one or two. The result is an
    ''' empty string when sDevice names neither drawer, the drawer is not HID, or the index is out
    ''' of range.
    ''' </summary>
    Public ReadOnly Property sHidDeviceName(ByVal sDevice As String, ByVal lDeviceNum As Integer) As String
        Get
            On Error GoTo ERROR_sHidDevice

            sHidDeviceName = ""

            Select Case sDevice
                Case VisualBasic6_Support.lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_DEV_CASH_DRAWER1()
                    If Not tmCashDrawer(1).bHid Then Exit Property
                    ' Accepted indexes run from 0 through lDeviceCnt inclusive, so a count of 2
                    ' allows 0, 1 and 2.
                    If lDeviceNum >= 0 And lDeviceNum <= tmCashDrawer(1).oHid.lDeviceCnt Then
                        sHidDeviceName = tmCashDrawer(1).oHid.sDeviceList(lDeviceNum)
                    End If
                Case VisualBasic6_Support.lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_DEV_CASH_DRAWER2()
                    If Not tmCashDrawer(2).bHid Then Exit Property
                    If lDeviceNum >= 0 And lDeviceNum <= tmCashDrawer(2).oHid.lDeviceCnt Then
                        sHidDeviceName = tmCashDrawer(2).oHid.sDeviceList(lDeviceNum)
                    End If
            End Select

            Exit Property
ERROR_sHidDevice: 

            frmError.Warning("retCatapult20.sHidDeviceName", Err.Number, "Oops!")
            Exit Property
        End Get
    End Property

#End Region

#Region " Long names of devices "

    ''' <summary>
    ''' Reads the LONGNAME key from the device's RETINI section. The section is chosen from the
    ''' device type and, for signature capture and barcode, from lWhichOne.
    ''' </summary>
    Public ReadOnly Property sLongName(ByVal lDevice As eretDevType, Optional ByVal lWhichOne As Integer = 0) As String
        Get
            Dim sTemp As String = ""

            On Error GoTo ERROR_sLongName

            sLongName = ""

            Select Case lDevice

                Case eretDevType.lgCashDrawerOne
                    sTemp = VisualBasic6_Support.lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_DEV_CASH_DRAWER1()

                Case eretDevType.lgCashDrawerTwo
                    sTemp = VisualBasic6_Support.lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_DEV_CASH_DRAWER2()

                Case eretDevType.lgReceiptPrinter
                    sTemp = VisualBasic6_Support.lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_DEV_RECPTR()

                Case eretDevType.lgSlavePrinter
                    sTemp = VisualBasic6_Support.lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_DEV_SLVPTR()

                Case eretDevType.lgCustomerDisplay
                    sTemp = VisualBasic6_Support.lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_DEV_CUST_DISP()

                Case eretDevType.lgCreditAuth
                    sTemp = VisualBasic6_Support.lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_DEV_CREDIT_AUTH()

                Case eretDevType.lgMagstripe
                    sTemp = VisualBasic6_Support.lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_DEV_MAGSTRIPE1()

                Case eretDevType.lgHandheld
                    sTemp = VisualBasic6_Support.lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_DEV_HANDHELD()

                Case eretDevType.lgSignatureCapture
                    ' An lWhichOne of 2 picks the second signature device; any other value,
                    ' including the default 0, picks the first.
                    If lWhichOne = 2 Then
                        sTemp = VisualBasic6_Support.lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_DEV_SIGNATURE2()
                    Else
                        sTemp = VisualBasic6_Support.lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_DEV_SIGNATURE()
                    End If

                Case eretDevType.lgBarcode
                    ' Barcode has no default unit: lWhichOne must be 1 or 2, otherwise the result
                    ' stays empty and no lookup is made.
                    If lWhichOne = 1 Then
                        sTemp = VisualBasic6_Support.lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_DEV_BARCODE1()
                    ElseIf lWhichOne = 2 Then
                        sTemp = VisualBasic6_Support.lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_DEV_BARCODE2()
                    Else
                        Exit Property
                    End If
            End Select

            sLongName = VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sTemp, "LONGNAME", True)

            Exit Property

ERROR_sLongName: 

            frmError.Warning("3ret20.sLongName", Err.Number, "Oops!")
            Exit Property
        End Get
    End Property

#End Region

#Region " IBM EFT Mag Pin Pad "

    ''' <summary>
    ''' Returns the account name held in smIbmEftAccountName from the pin pad; an error yields an
    ''' empty string after a warning.
    ''' </summary>
    Public Function sPinPadGetAccountName() As String
        Dim sAcctName As String

        On Error GoTo ERROR_sPinPadGetAccountName

        sAcctName = smIbmEftAccountName

        sPinPadGetAccountName = sAcctName
        Exit Function

ERROR_sPinPadGetAccountName: 

        frmError.Warning("retCatapult20.sPinPadGetAccountName", Err.Number, "Oops!")
        Exit Function
    End Function

#End Region
    ''' <summary>
    ''' Mirrors sLongName, with the same section selection and lWhichOne rules, but reads the
    ''' SHORTNAME key.
    ''' </summary>
    Public ReadOnly Property sShortName(ByVal lDevice As eretDevType, Optional ByVal lWhichOne As Integer = 0) As String
        Get
            Dim sTemp As String = ""

            On Error GoTo ERROR_sShortName

            sShortName = ""

            Select Case lDevice
                Case eretDevType.lgCashDrawerOne
                    sTemp = VisualBasic6_Support.lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_DEV_CASH_DRAWER1()

                Case eretDevType.lgCashDrawerTwo
                    sTemp = VisualBasic6_Support.lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_DEV_CASH_DRAWER2()

                Case eretDevType.lgReceiptPrinter
                    sTemp = VisualBasic6_Support.lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_DEV_RECPTR()

                Case eretDevType.lgSlavePrinter
                    sTemp = VisualBasic6_Support.lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_DEV_SLVPTR()

                Case eretDevType.lgCustomerDisplay
                    sTemp = VisualBasic6_Support.lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_DEV_CUST_DISP()

                Case eretDevType.lgCreditAuth
                    sTemp = VisualBasic6_Support.lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_DEV_CREDIT_AUTH()

                Case eretDevType.lgMagstripe
                    sTemp = VisualBasic6_Support.lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_DEV_MAGSTRIPE1()

                Case eretDevType.lgHandheld
                    sTemp = VisualBasic6_Support.lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_DEV_HANDHELD()

                Case eretDevType.lgSignatureCapture
                    If lWhichOne = 2 Then
                        sTemp = VisualBasic6_Support.lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_DEV_SIGNATURE2()
                    Else
                        sTemp = VisualBasic6_Support.lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_DEV_SIGNATURE()
                    End If

                Case eretDevType.lgBarcode
                    If lWhichOne = 1 Then
                        sTemp = VisualBasic6_Support.lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_DEV_BARCODE1()
                    ElseIf lWhichOne = 2 Then
                        sTemp = VisualBasic6_Support.lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_DEV_BARCODE2()
                    Else
                        Exit Property
                    End If

            End Select

            sShortName = VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sTemp, "SHORTNAME", True)

            Exit Property

ERROR_sShortName: 

            frmError.Warning("3ret20.sShortName", Err.Number, "Oops!")
            Exit Property
        End Get
    End Property

#Region " IBM Pos for Windows MICR Device "

#End Region

#Region " IBM EFT Mag Pin Pad "

    ''' <summary>
    ''' Forwards sMessage to the container as a DoStatusMessage event, so status text reaches the
    ''' host through its event handler rather than a return value.
    ''' </summary>
    Public Sub StatusMessage(ByVal sMessage As String)

        On Error GoTo ERROR_StatusMessa

        CodeArchitects.VB6Library.Events.VB6StringEventDispatcher.Raise(Me, "DoStatusMessage", sMessage)

        Exit Sub

ERROR_StatusMessa: 

        frmError.Warning("retCatapult20.StatusMessage", Err.Number, "Oops!")
        Exit Sub

    End Sub

#End Region

#Region " IBM Web 40 Receipt Printers "

    ''' <summary>
    ''' Sends the configured close-gate code through the receipt printer queue. Both the control and
    ''' the W40 printer must be enabled, and nothing is sent when the printer defines no such code.
    ''' </summary>
    Public Sub W40CloseGate()

        ' make sure the object has been enabled
        If Not (bmEnabled And bW40Enabled) Then
            Exit Sub
        End If

        If CodeArchitects.VB6Library.VB6Methods.Len6(tmRecPtrCodes.sCloseGate) > 0 Then
            p_RecPtrQueue(tmRecPtrCodes.sCloseGate)
        End If

        Exit Sub

    End Sub

    ''' <summary>
    ''' Advances the receipt paper by lNumLines lines.
    ''' </summary>
    Public Sub W40FastEject(Optional ByRef lNumLines As Integer = 1)
        Dim sTemp As String = ""
        Dim lIdx As Integer

        ' make sure the object has been enabled
        If Not (bmEnabled And bW40Enabled) Then
            Exit Sub
        End If

        ' Out-of-range counts raise DoError and then fall back to 1. Since lNumLines is ByRef, the
        ' caller's variable is also changed to 1.
        If lNumLines < 1 Or lNumLines > 126 Then
            DoErrorEventDispatcher.Raise(Me, "DoError", smCTL_NAME, eretErrCode.lgErrInvalidParm, "W40FastEject: lNumLines ( " & lNumLines & " ) is invalid.")
            lNumLines = 1
        End If

        ' With a fast-eject code, the count is sent as one character after it: 3 becomes the code
        ' followed by Chr(3). Without one, the printer's line-end sequence is repeated instead,
        ' three times for 3.
        If CodeArchitects.VB6Library.VB6Methods.Len6(tmRecPtrCodes.sFastEject) > 0 Then
            p_RecPtrQueue(tmRecPtrCodes.sFastEject & CodeArchitects.VB6Library.VB6VariantMethods.Chr6(lNumLines))

        Else
            sTemp = ""
            For lIdx = 1 To lNumLines Step 1
                sTemp = sTemp & tmRecPtrCodes.sCrLf
            Next lIdx

            p_RecPtrQueue(sTemp)

        End If

        Exit Sub

    End Sub

    ''' <summary>
    ''' Counterpart of W40CloseGate using the open-gate code, under the same enabled and empty-code
    ''' rules.
    ''' </summary>
    Public Sub W40OpenGate()

        ' make sure the object has been enabled
        If Not (bmEnabled And bW40Enabled) Then
            Exit Sub
        End If

        If CodeArchitects.VB6Library.VB6Methods.Len6(tmRecPtrCodes.sOpenGate) > 0 Then
            p_RecPtrQueue(tmRecPtrCodes.sOpenGate)

        End If

        Exit Sub

    End Sub

    ''' <summary>
    ''' Prints one line on the W40 receipt printer. It translates control codes, then spools or
    ''' queues the result with a line end, and then blocks until bmWaitForIOcomplete clears. Errors
    ''' are swallowed and the method just returns.
    ''' </summary>
    Public Sub W40Print(ByRef sData As String)
        Dim sOutput As String = ""
        Dim sCode As String = ""

        Dim bTrailingOption As Boolean

        Dim sCrLf As String = ""

        On Error GoTo ERROR_W40Print

        If Not (bmEnabled And bW40Enabled) Then Exit Sub

        'ignore data that's not needed on new cash drawers
        If tmRecPtr.sShortName = "RECP0010" Then
            ' Padding to five characters lets short lines be compared safely; a line " CLK:12" is
            ' sent as "CLK:12".
            If VB.Left(sData & Space(5), 5) = " CLK:" Then sData = Mid(sData, 2)
        End If

        p_LogMsg("W40Print", "sData = """ & sData & """")

        ' The printer's own line end is used when defined; vbCrLf is used only when the printer
        ' defines none.
        If CodeArchitects.VB6Library.VB6Methods.Len6(tmRecPtrCodes.sCrLf) > 0 Then
            sCrLf = tmRecPtrCodes.sCrLf
        Else
            sCrLf = vbCrLf
        End If

        ' Characters 2 to 4 of the line, upper-cased and padded, hold a command word: "@eot" gives
        ' "EOT". Lines whose command is EOT or BOT are not trailing options and force an immediate
        ' spool flush.
        sCode = UCase(Mid(sData & "       ", 2, 3))
        bTrailingOption = (sCode <> "EOT") And (sCode <> "BOT")

        sOutput = sData
        ' p_bW40xlateCC rewrites sOutput in place; a False result drops the line without printing
        ' or waiting.
        If Not p_bW40xlateCC(sOutput) Then
            Exit Sub
        End If

        ' When spooling, bSpoolTouching is set while the line is appended and a flush may happen.
        ' tmrDoEvents is restarted at 250 ms on each line.
        If tmRecPtr.bSpool Then
            tmRecPtr.bSpoolTouching = True

            tmRecPtr.sSpooledData = tmRecPtr.sSpooledData & sOutput & sCrLf

            tmrDoEvents.Interval = 250
            tmrDoEvents.Enabled = True

            ' p_FlushPtrSpool sends the buffer on an EOT or BOT line or once it reaches 500
            ' characters; otherwise the buffer keeps growing across calls.
            If (Not bTrailingOption) Or CodeArchitects.VB6Library.VB6Methods.Len6(tmRecPtr.sSpooledData) >= 500 Then
                ' flush the buffer
                p_FlushPtrSpool()
            End If

            tmRecPtr.bSpoolTouching = False
        Else

            p_RecPtrQueue(sOutput & sCrLf)

            'BBL
            'If we are using a BBL thermal printer controlled
            'via IJK, it appears that sending a EOF, and then
            'a QUERY to get the status is required to complete the
            'low level print command.
            If tmRecPtr.lIntType = 13 Then
                If sCode = "EOT" Then p_RecPtrQueue(smRECPTR_WINDOWS_SPOOLER_FLUSH)
            End If

        End If

        p_LogMsg("W40Print", "Wait for I/O complete")
        ' Waits with DoEvents, so other events such as timer ticks keep running, and returns only
        ' once the I/O flag is False.
        Do While bmWaitForIOcomplete
            CodeArchitects.VB6Library.VB6Methods.DoEvents6()
        Loop

        p_LogMsg("W40Print", "I/O complete")
        Exit Sub

ERROR_W40Print: 

        Exit Sub

    End Sub

    ''' <summary>
    ''' Like W40Print but sends the data as given after control-code translation. No line end is
    ''' appended, no EOT/BOT check or follow-up flush runs, and there is no wait for I/O completion.
    ''' </summary>
    Public Sub W40PrintRaw(ByVal sData As String)

        On Error GoTo ERROR_W40PrintRaw

        If Not (bmEnabled And bW40Enabled) Then Exit Sub

        p_LogMsg("W40PrintRaw", "sData = """ & sData & """")

        If Not p_bW40xlateCC(sData) Then
            Exit Sub
        End If

        If tmRecPtr.bSpool Then
            tmRecPtr.bSpoolTouching = True

            ' spool the data
            tmRecPtr.sSpooledData = tmRecPtr.sSpooledData & sData

            ' Only the 500-character limit triggers a flush here, so raw data can stay in the
            ' buffer until a later call flushes it.
            If CodeArchitects.VB6Library.VB6Methods.Len6(tmRecPtr.sSpooledData) >= 500 Then
                ' flush the buffer
                p_FlushPtrSpool()
            End If

            tmRecPtr.bSpoolTouching = False
        Else
            p_RecPtrQueue(sData)
        End If

        Exit Sub

ERROR_W40PrintRaw: 

        Exit Sub

    End Sub


    ''' <summary>
    ''' Acts only for receipt printers with interface type 4 and returns at once for all others.
    ''' </summary>
    Public Sub W40PrintSignature(ByVal sSignature As String)
        Dim sTemp As String = ""

        On Error GoTo ERROR_W40PrintSignature

        If tmRecPtr.lIntType <> 4 Then Exit Sub

        If tmRecPtr.bSignature Then
        End If

        Exit Sub

ERROR_W40PrintSignature: 

        frmError.Warning("retCatapult20.W40PrintSignature", Err.Number, "Oops!")
        Exit Sub

    End Sub

#Region "W40 Controlled W80 codeC0de"

#End Region

    ''' <summary>
    ''' Holds the port number used for the W80 slave printer.
    ''' </summary>
    Public Property W80port() As Integer
        Set(ByVal Value As Integer)

            ' And binds tighter than Or, so 1 and 2 are always accepted while 0 is accepted only
            ' when the W80 printer is disabled. Any other value raises DoError and keeps the old
            ' value.
            If Value = 1 Or Value = 2 Or _
            Value = 0 And Not bW80Enabled Then

                lmW80port = Value
            Else
                DoErrorEventDispatcher.Raise(Me, "DoError", "W80port", eretErrCode.lgErrInvalidParm, "lW80port ( " & Value & " ) is invalid.")
            End If
        End Set
        Get
            W80port = lmW80port
        End Get
    End Property

    ''' <summary>
    ''' Sends one line, with vbCrLf appended, to the W80 slave printer when it is enabled.
    ''' </summary>
    Public Sub W80Print(ByRef sData As String)

        Dim sFramedData As String

        sFramedData = ""

        On Error GoTo ERROR_W80Print:

        ' make sure the object has been enabled
        If Not (bW80Enabled) Then
            Exit Sub
        End If

        p_LogMsg("W80Print", "sData = """ & sData & """")

        sFramedData = sData & vbCrLf

        ' The route depends on the slave printer's interface type. Type 3 goes out through the PAC
        ' data port, types 1 and 2 through the slave printer's own port.
        Select Case tmSlvPtr.lIntType
            Case 3
                p_QueueAdd(3, tmPAC.lDataPort, 4, 5, sFramedData)

            Case 1
                p_QueueAdd(1, tmSlvPtr.lPort, 4, 0, sFramedData)

            Case 2
                p_QueueAdd(2, tmSlvPtr.lPort, 4, 0, sFramedData)

            ' Unsupported interface types drop the data and write only a debug message.
            Case Else
                Debug.WriteLine("W40Print: " & tmRecPtr.lIntType & ": Interface type not supported.")

        End Select

        Exit Sub

ERROR_W80Print: 

        Exit Sub

    End Sub

    ''' <summary>
    ''' Sends data to the slave printer over the same routes as W80Print but without a line end;
    ''' other interface types drop the data silently.
    ''' </summary>
    Public Sub W80PrintRaw(ByVal sData As String)

        Dim sFramedData As String

        sFramedData = ""

        On Error GoTo ERROR_W40PrintRaw:

        ' make sure the object has been enabled
        If Not (bW80Enabled) Then
            Exit Sub
        End If

        p_LogMsg("W80PrintRaw", "sData = """ & sData & """")

        sFramedData = sData & vbCrLf

        Select Case tmSlvPtr.lIntType
            Case 3
                p_QueueAdd(3, tmPAC.lDataPort, 4, 5, sData)
            Case 1, 2
                p_QueueAdd(tmSlvPtr.lIntType, tmSlvPtr.lPort, 4, 0, sData)
        End Select

        Exit Sub

ERROR_W40PrintRaw: 

        Exit Sub

    End Sub

#End Region

    ''' <summary>
    ''' Passes barcode data delivered to the control from outside to p_ReceiveBarcode, as long as
    ''' barcode input is armed.
    ''' </summary>
    Public Sub WedgeBarcode(ByVal sData As String)
        Dim lIndx As Integer

        Dim lCount As Integer

        On Error GoTo ERROR_WedgeBarcode

        'Exit if the bar code device is not active
        If Not (bmBarcodeArmed) Then
            Exit Sub
        End If

        ' Unit records are scanned from index 1 to the array's upper bound, so index 0 is never
        ' used. Only the first unit with interface type 6 or 10 receives the data, and nothing
        ' happens when no unit has either type.
        lCount = CodeArchitects.VB6Library.VB6ArrayMethods.UBound6(tmBarcode, 1)
        For lIndx = 1 To lCount Step 1
            If tmBarcode(lIndx).lIntType = 6 Or tmBarcode(lIndx).lIntType = 10 Then
                'Process the redirected data

                p_ReceiveBarcode(lIndx, sData)
                Exit For

            End If

        Next lIndx

        Exit Sub

ERROR_WedgeBarcode: 
        ' Errors here reach the host as DoError events carrying the error description rather than
        ' as warnings.
        DoErrorEventDispatcher.Raise(Me, "DoError", smCTL_NAME, Err.Number, "WedgeBarcode: " & Err.Description)
        Exit Sub
    End Sub

    ''' <summary>
    ''' Magstripe counterpart of WedgeBarcode, with the same first-match rule over tmMagstripe,
    ''' gated by bmMagstripeArmed.
    ''' </summary>
    Public Sub WedgeMagstripe(ByVal sData As String)
        Dim lIndx As Integer

        Dim lCount As Integer

        On Error GoTo ERROR_WedgeMagstripe

        'Exit if the magstripe reader is not active
        If Not (bmMagstripeArmed) Then
            Exit Sub
        End If

        lCount = CodeArchitects.VB6Library.VB6ArrayMethods.UBound6(tmMagstripe, 1)
        For lIndx = 1 To lCount Step 1
            If tmMagstripe(lIndx).lIntType = 6 Or tmMagstripe(lIndx).lIntType = 10 Then
                'Process the redirected data

                p_ReceiveMagstripe(lIndx, sData)
                Exit For

            End If

        Next lIndx

        Exit Sub

ERROR_WedgeMagstripe: 
        DoErrorEventDispatcher.Raise(Me, "DoError", smCTL_NAME, Err.Number, "WedgeMagstripe: " & Err.Description)
        Exit Sub
    End Sub

#Region " IBM Pos for Windows Quick Serve Receipt Printers "

#Region "W40 Event -> Class Wrappers"

#End Region


#End Region

    ''' <summary>
    ''' Passes externally supplied MICR data to p_ReceiveMicr, but only when MICR capture is armed
    ''' and the single MICR device uses interface type 10.
    ''' </summary>
    Public Sub WedgeMicr(ByRef sMicr As String)

        On Error GoTo ERROR_WedgeMicr

        'Exit no capture device is active
        If Not (bmMicrArmed) Then
            Exit Sub
        End If

        If tmMicr.lIntType = 10 Then
            p_ReceiveMicr(sMicr)
        End If

        Exit Sub

ERROR_WedgeMicr: 

        frmError.Warning("retCatapult20.WedgeMicr", Err.Number, "Oops!")
        Exit Sub

    End Sub


End Class
