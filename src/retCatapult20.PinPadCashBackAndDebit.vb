' Drives the PIN pad side of the retCatapult20 control: cash back limits, debit options, donation
' and partial-tender prompts, clearing the customer display, file downloads and serial port
' access. Each public method writes its settings into the shared tmPinPad record and module flags.
' Depending on the interface type, smIbmEftProgramLevel and lmIbmEftFileSystemLevel, it then sends
' text commands through p_IbmEftSend or p_IbmEftSendParm, or through the OPOS display call.
' Donation, partial tender and download leave in-progress flags and values on the control. The
' private properties route serial port access to the Comm or MSComm array entry selected by
' tmPinPad.lPort. Each routine catches its own exceptions, reports them through frmError.Warning
' with its name and Err.Number, and returns without rethrowing.
Imports CodeArchitects.VB6Library

Partial Public Class retCatapult20
    Inherits CodeArchitects.VB6Library.VB6UserControl

#Region " Control array support... Don't modify or remove.... "

    ' Support for:
    '      MSComm
    '      Comm

#End Region

    ''' <summary>
    ''' Sets the cash back limit for the pad and turns cash back on or off. A positive value enables
    ''' it, while zero, empty or non-numeric text (Val returns 0) takes the disable branch. The
    ''' argument is ByRef and is cleared to an empty string after a positive limit is sent, so
    ''' callers must not rely on its value afterwards.
    ''' </summary>
    Public Sub PinPadCashBackLimit(ByRef sCashBackLimit As String)

        Dim lPeriod As Integer

        Try

            'Any 1 ASCII character (Digit,period or $).
            lPeriod = InStr(sCashBackLimit, ".")
            If lPeriod = 0 Then
                tmPinPad.sCashBackLimit = sCashBackLimit & ".00"
            End If

            'EMV needs 0 for verify amount since the sign-here screen sends the amount in back to PRISM
            If tmPinPad.bEmvQuickChip = True Then
                ' Set before any command is built, because the level 3 and higher command strings
                ' below embed sVerifyAmountParm.
                tmPinPad.sVerifyAmountParm = "0"
            End If

            ' The stored limit is now the caller's raw text; it is reformatted below only when the
            ' pad is initialized and the limit is positive.
            tmPinPad.sCashBackLimit = sCashBackLimit

            ' Interface type 4 is the one PinPadCustDispClear drives through
            ' p_OposPinpadDisplayText; here it only keeps the stored limit and sends no command.
            If tmPinPad.lIntType = 4 Then
                Exit Sub
            End If

            'True if PinPad is armed.
            If tmPinPad.bIinitialized = False Then
                Exit Sub
            End If

            '5.2.12 Adjustments for PAC PINPAD if CHV or AVS is ON

            If Val(sCashBackLimit) > 0 Then

                ' Only a value containing a period is scaled to cents: "40.00" gives Val 40, and
                ' 40 times 100 formatted with "0" is "4000", while "40" is left as "40".
                lPeriod = InStr(sCashBackLimit, ".")
                If lPeriod > 0 Then
                    tmPinPad.sCashBackLimit = VB6Methods.Format6(Val(sCashBackLimit) * 100, "0")
                End If

                ' With signature capture on, the enabling command 167 is sent only for program
                ' level 1000 or 1002 together with file system level 1; without signature, command
                ' 52 group 2 is sent instead.
                If tmPinPad.bSignature = True Then
                    If (VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(smIbmEftProgramLevel) = 1000 Or VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(smIbmEftProgramLevel) = 1002) And (lmIbmEftFileSystemLevel = 1) Then
                        p_IbmEftSendParm(1, 167, 1, 0, "1") 'take cash back - prompt for amount
                    End If
                Else
                    p_IbmEftSendParm(1, 52, 2, 0, "1") 'turn on who knows
                End If

                ' Program levels 1000 and 1002 take the limit as is through command 52; all other
                ' program levels build one text command whose layout depends on
                ' lmIbmEftFileSystemLevel.
                If (VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(smIbmEftProgramLevel) = 1000 Or VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(smIbmEftProgramLevel) = 1002) Then
                    p_IbmEftSendParm(1, 52, 1, 0, tmPinPad.sCashBackLimit)
                Else
                    If lmIbmEftFileSystemLevel = 1 Then 'ieSystemLevel1
                        ' Caps the limit so it fits the five-digit "00000" field: "12345.67"
                        ' becomes "1234567", seven characters, so "99999" is sent instead.
                        If VB6Methods.Len6(tmPinPad.sCashBackLimit) > 5 Then tmPinPad.sCashBackLimit = "99999"
                        '                                               f1, command,  cg, ln3, text                  , cg,com,line,activatecommand with default,verifyamount,verifierror,timetowait,processautoentryandcomplete
                        p_IbmEftSendParm(1, 300, 1, 0, "1 0 2 0  13 " & VB6Methods.Format6(VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(tmPinPad.sCashBackLimit), "00000") & " 1 1 1 0 301")
                    Else
                        If VB6Methods.Len6(tmPinPad.sCashBackLimit) > 5 Then tmPinPad.sCashBackLimit = "99999"
                        ' Levels 2 to 9 share command 11 with first argument 0. From level 3 on,
                        ' the verify amount parameter is inserted; level 5 appends "0 0 002",
                        ' level 6 "0 0 882", and levels 7 to 9 send the same "0 0 882 1" string.
                        ' Any level outside 2 to 9 sends nothing here.
                        If lmIbmEftFileSystemLevel = 2 Then 'ieSystemLevel2
                            '                                   f1, command,  cg, ln1, text                  , cg, com,line,activatecommand with default,verifyamount,verifierror,timetowait,processautoentryandcomplete
                            p_IbmEftSendParm(0, 11, 1, 0, "1 0 2 0  13 " & VB6Methods.Format6(VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(tmPinPad.sCashBackLimit), "00000") & " 1 1 1 0 130")
                        ElseIf lmIbmEftFileSystemLevel = 3 Then 'ieSystemLevel3
                            p_IbmEftSendParm(0, 11, 1, 0, "1 0 2 0  13 " & VB6Methods.Format6(VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(tmPinPad.sCashBackLimit), "00000") & " 0 1 " & tmPinPad.sVerifyAmountParm & " 0      0 130 0 1 0 D")
                        ElseIf lmIbmEftFileSystemLevel = 4 Then 'ieSystemLevel4
                            p_IbmEftSendParm(0, 11, 1, 0, "1 0 2  0  14 " & VB6Methods.Format6(VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(tmPinPad.sCashBackLimit), "00000") & " 1 1 " & tmPinPad.sVerifyAmountParm & " 0      0 130 0 1 0 D")
                        ElseIf lmIbmEftFileSystemLevel = 5 Then 'ieSystemLevel5
                            p_IbmEftSendParm(0, 11, 1, 0, "1 0 2  0  14 " & VB6Methods.Format6(VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(tmPinPad.sCashBackLimit), "00000") & " 1 1 " & tmPinPad.sVerifyAmountParm & " 0      0 130 0 1 0 D 0 0 002")
                        ElseIf lmIbmEftFileSystemLevel = 6 Then 'ieSystemLevel6
                            p_IbmEftSendParm(0, 11, 1, 0, "1 0 2  0  14 " & VB6Methods.Format6(VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(tmPinPad.sCashBackLimit), "00000") & " 1 1 " & tmPinPad.sVerifyAmountParm & " 0      0 130 0 1 0 D 0 0 882")
                        ElseIf lmIbmEftFileSystemLevel = 7 Then 'ieSystemLevel7
                            p_IbmEftSendParm(0, 11, 1, 0, "1 0 2  0  14 " & VB6Methods.Format6(VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(tmPinPad.sCashBackLimit), "00000") & " 1 1 " & tmPinPad.sVerifyAmountParm & " 0      0 130 0 1 0 D 0 0 882 1")
                        ElseIf lmIbmEftFileSystemLevel = 8 Then 'ieSystemLevel8
                            p_IbmEftSendParm(0, 11, 1, 0, "1 0 2  0  14 " & VB6Methods.Format6(VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(tmPinPad.sCashBackLimit), "00000") & " 1 1 " & tmPinPad.sVerifyAmountParm & " 0      0 130 0 1 0 D 0 0 882 1")
                        ElseIf lmIbmEftFileSystemLevel = 9 Then 'ieSystemLevel9
                            p_IbmEftSendParm(0, 11, 1, 0, "1 0 2  0  14 " & VB6Methods.Format6(VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(tmPinPad.sCashBackLimit), "00000") & " 1 1 " & tmPinPad.sVerifyAmountParm & " 0      0 130 0 1 0 D 0 0 882 1")
                        End If
                    End If
                End If

                ' Keeps the caller's original text, e.g. "40.00" rather than the "4000" sent to
                ' the pad, before the ByRef argument is blanked.
                smIbmEftCashBackLimit = sCashBackLimit 'KeepThis
                sCashBackLimit = ""
            Else
                ' The disable branch checks program level 1000/1002 first, whatever the file
                ' system level, and otherwise sends the level's command with the five-digit amount
                ' replaced by a blank-padded 0.
                If tmPinPad.bSignature = True Then
                    If (VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(smIbmEftProgramLevel) = 1000 Or VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(smIbmEftProgramLevel) = 1002) Then
                        p_IbmEftSendParm(1, 167, 1, 0, "0") 'DO NOT take cash back - prompt for amount
                    ElseIf lmIbmEftFileSystemLevel = 1 Then 'ieSystemLevel1
                        '                                               f1, command,  cg, ln3, text                  , cg,com,line,activatecommand with default,verifyamount,verifierror,timetowait,processautoentryandcomplete
                        p_IbmEftSendParm(1, 300, 1, 0, "1 0 2 0  13     0 1 1 1 0 301")
                    ElseIf lmIbmEftFileSystemLevel = 2 Then 'ieSystemLevel2
                        '                  f1, command,  cg, ln1, text                  , cg, com,line,activatecommand with default,verifyamount,verifierror,timetowait,processautoentryandcomplete
                        p_IbmEftSendParm(1, 11, 1, 0, "1 0 2 0  13     0 1 1 1 0 130")
                    ElseIf lmIbmEftFileSystemLevel = 3 Then 'ieSystemLevel3  This is for new PinPads
                        p_IbmEftSendParm(1, 11, 1, 0, "1 0 2 0  13     0 0 1 " & tmPinPad.sVerifyAmountParm & " 0      0 130 0 1 0 D")
                    ElseIf lmIbmEftFileSystemLevel = 4 Then 'ieSystemLevel4  This is for new PinPads
                        p_IbmEftSendParm(1, 11, 1, 0, "1 0 2  0  14     0 1 1 " & tmPinPad.sVerifyAmountParm & " 0      0 130 0 1 0 D")
                    ElseIf lmIbmEftFileSystemLevel = 5 Then 'ieSystemLevel5  This is for new PinPads
                        p_IbmEftSendParm(1, 11, 1, 0, "1 0 2  0  14     0 1 1 " & tmPinPad.sVerifyAmountParm & " 0      0 130 0 1 0 D 0 0 002")
                    ElseIf lmIbmEftFileSystemLevel = 6 Then 'ieSystemLevel6  This is for new PinPads
                        p_IbmEftSendParm(1, 11, 1, 0, "1 0 2  0  14     0 1 1 " & tmPinPad.sVerifyAmountParm & " 0      0 130 0 1 0 D 0 0 882")
                    ElseIf lmIbmEftFileSystemLevel = 7 Then 'ieSystemLevel7  This is for new PinPads
                        p_IbmEftSendParm(1, 11, 1, 0, "1 0 2  0  14     0 1 1 " & tmPinPad.sVerifyAmountParm & " 0      0 130 0 1 0 D 0 0 882 1")
                    ElseIf lmIbmEftFileSystemLevel = 8 Then 'ieSystemLevel8  This is for new PinPads
                        p_IbmEftSendParm(1, 11, 1, 0, "1 0 2  0  14     0 1 1 " & tmPinPad.sVerifyAmountParm & " 0      0 130 0 1 0 D 0 0 882 1")
                    ElseIf lmIbmEftFileSystemLevel = 9 Then 'ieSystemLevel9  This is for new PinPads
                        p_IbmEftSendParm(1, 11, 1, 0, "1 0 2  0  14     0 1 1 " & tmPinPad.sVerifyAmountParm & " 0      0 130 0 1 0 D 0 0 882 1")
                    End If
                Else
                    ' Without signature capture, disabling reuses the same command 52 group 2 that
                    ' enables cash back, with "0" in place of "1".
                    p_IbmEftSendParm(1, 52, 2, 0, "0") 'turn off who knows
                End If
            End If

        Catch Ex As Exception

            ' Errors are reported, not rethrown, so after a failed send tmPinPad.sCashBackLimit
            ' and the ByRef argument stay in whatever state they had reached.
            frmError.Warning("retCatapult20.PinPadCashBackLimit", Err.Number, "Oops!")

            Exit Sub

        End Try

    End Sub

    ''' <summary>
    ''' Blanks the consumer display, but only when bmPacPinPad and tmPinPad.bConsumerDisplay are
    ''' both set. Non-OPOS pads at file system level 2 or higher get the end-donation command
    ''' instead of blank lines. The OPOS type and levels below 2 get five 40-space lines.
    ''' </summary>
    Public Sub PinPadCustDispClear()

        Dim iLoopCounter As Integer
        Dim sDisplayField As String = ""

        Try

            If bmPacPinPad = False Then Exit Sub

            If tmPinPad.bConsumerDisplay = False Then
                Exit Sub
            End If

            If (tmPinPad.lIntType <> 4) And (lmIbmEftFileSystemLevel >= 2) Then

                'end donation
                p_IbmEftSend("15.8", False)
                ' Above program level 2100, the 28.9 display message with a blank five-character
                ' tail is sent twice after ending the donation.
                If VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(smIbmEftProgramLevel) > 2100 Then

                    p_IbmEftSend("28.90000104     ", False)
                    p_IbmEftSend("28.90000104     ", False)

                End If

            Else

                sDisplayField = "                                        "
                ' Five writes of the same 40-space field; for non-OPOS pads,
                ' p_bPinPadOriginalProtocol chooses the 28.1 or 28.9 prefix on each write.
                For iLoopCounter = 1 To 5

                    If (tmPinPad.lIntType = 4) Then
                        p_OposPinpadDisplayText(sDisplayField, 0)
                    Else
                        If p_bPinPadOriginalProtocol() Then
                            p_IbmEftSend("28.10000104" & sDisplayField, False)
                        Else
                            p_IbmEftSend("28.90000104" & sDisplayField, False)
                        End If
                    End If

                Next

            End If

        Catch Ex As Exception

            frmError.Warning("retCatapult20.PinPadCustDispClear", Err.Number, "Oops!")

            Exit Sub

        End Try


    End Sub

    ''' <summary>
    ''' Stores the debit steering choice and clears bDebitSteeringSent every time, even when the
    ''' value is unchanged; no command is sent from here.
    ''' </summary>
    Public Sub PinPadDebitSteering(bDebitSteering As Boolean)

        Try

            tmPinPad.bDebitSteering = bDebitSteering
            tmPinPad.bDebitSteeringSent = False

        Catch Ex As Exception

            frmError.Warning("retCatapult20.PinPadDebitSteering", Err.Number, "Oops!")

            Exit Sub

        End Try

    End Sub

    ''' <summary>
    ''' Stores the debit disable flag and resends the transaction types. When bmPinPadArmed is set,
    ''' it also sends the "10." cancel command.
    ''' </summary>
    Public Sub PinPadDisableDebit(bDisableDebit As Boolean)

        Try

            ' The flag is stored before p_PinpadSendTransTypes runs, so that call works from the
            ' new value.
            tmPinPad.bDisableDebit = bDisableDebit

            'Pass on the transaction types to the pin controller.
            p_PinpadSendTransTypes()

            'True if PinPad is armed.
            If bmPinPadArmed = True Then

                'Cancel - this should take you to main menu if at who knows
                p_IbmEftSend("10.", False)

            End If

        Catch Ex As Exception

            frmError.Warning("retCatapult20.PinPadDisableDebit", Err.Number, "Oops!")

            Exit Sub

        End Try

    End Sub

    ''' <summary>
    ''' Shows a donation prompt chosen by sDonationOnSystem. "R" asks to donate the change and shows
    ''' the amount followed by a cent sign, so "37" reads "(37¢)". "S" asks for a donation with no
    ''' amount and no button field. Any other code, including empty, sends nothing and clears
    ''' bmIbmEftDonationInProgress.
    ''' </summary>
    Public Sub PinPadDonation(sDonationOnSystem As String,
                              sDonationOrgName As String,
                              ByRef sDonationAmount As String)

        Try

            Select Case sDonationOnSystem

                Case "R" 'donation with change sign-on
                    ' Chr6(28) is the ASCII field separator placed between the form name, the
                    ' prompt line text and the button definition.
                    p_IbmEftSend("24.donate1.k3z" & VB6VariantMethods.Chr6(28S) & "TPROMPTLINE1," & "Would you like to donate your change (" & sDonationAmount & "¢) to  " & sDonationOrgName & "?" & VB6VariantMethods.Chr6(28S) & "Bbtn3,S", False)
                    bmIbmEftDonationInProgress = True


                Case "S" 'donation without change sign-on
                    ' 28 and 28S give the same separator character; this prompt carries only the
                    ' text field.
                    p_IbmEftSend("24.donate2.k3z" & VB6VariantMethods.Chr6(28) & "TPROMPTLINE1," & "Would you like to donate to  " & sDonationOrgName & "?", False)
                    bmIbmEftDonationInProgress = True

                Case Else

                    bmIbmEftDonationInProgress = False

            End Select

        Catch Ex As Exception

            frmError.Warning("retCatapult20.PinPadDonation", Err.Number, "Oops!")

            Exit Sub

        End Try


    End Sub

    ''' <summary>
    ''' Starts an EMV partial tender approval prompt and does nothing unless tmPinPad.bEmvSupport is
    ''' set. The amount is kept both in smEmvPartialTenderAmount and in omEmvStr, which is created
    ''' on first use.
    ''' </summary>
    Public Sub PinPadEmvPartialender(sAmount As String)

        Try

            If tmPinPad.bEmvSupport = False Then Exit Sub

            bmEmvPartialTenderInProcess = True
            smEmvPartialTenderAmount = sAmount
            If omEmvStr Is Nothing Then
                omEmvStr = New clsEmvStr
            End If

            omEmvStr.SetVariableValue("PartialTenderAmount", sAmount)
            ' Reset before the prompt is sent, so the stored response is empty each time a new
            ' partial tender starts.
            omEmvStr.SetVariableValue("PartialTenderResponse", "")

            ' The amount is inserted after a dollar sign exactly as given, with no formatting, so
            ' "12.50" shows as "$12.50?".
            p_IbmEftSend("24.donate1.k3z" & VB6VariantMethods.Chr6(28S) & "TPROMPTLINE1," & "Approve partial payment = $" & smEmvPartialTenderAmount & "?" & VB6VariantMethods.Chr6(28S) & "Bbtn3,H", False)

        Catch Ex As Exception

            frmError.Warning("retCatapult20.PinPadEmvPartialender", Err.Number, "Oops!")

            Exit Sub

        End Try

    End Sub

    ''' <summary>
    ''' Queues files for download to a PAC pin pad at file system level 4 or higher; nothing is
    ''' transmitted here. p_bPinpadCreateDownloadFile prepares the data from both arrays. The
    ''' in-progress flags are set and the timer started only when that call succeeds.
    ''' </summary>
    Public Sub PinPadDownloadFiles(ByRef sInFiles() As String,
                                   ByRef sFileNames() As String)

        'sInFiles - array of strings containing full qualified path.  
        'sFileNames - array of strings containing just the nake file name.

        Dim sTempString As String = ""

        '/*....................................................................
        '!
        '!	task:	This routine is send files to a PAC PINPAD
        '!		        file is placed on the buffer for output later.
        '!
        '!	parms:	Filename - full qualified path of file
        '!           Filename - for pos system display
        '!
        '!	return:	nothing = none.
        '!
        '!
        '!................................................................../

        Try

            If bmPacPinPad = False Then Exit Sub

            'False if PinPad is not used for downloads.
            'hyper pinpad needs to use opos, not text compare for downloads.
            If lmIbmEftFileSystemLevel < 4 Then
                Exit Sub
            End If

            If p_bPinpadCreateDownloadFile(sInFiles, sFileNames, False, False) = False Then
                Exit Sub
            End If

            bmPinpadDownloadInPtogress = True
            bmPinpadFastDownloadInPtogress = False
            bmIbmEftPinPadDownloadFiles = True
            ' The due time is 100 ms from now on the GetTickCount millisecond clock, and
            ' tmrDoEvents is enabled at a 1 ms interval right after.
            lmIbmEftPinPadDownloadFilesTime = GetTickCount + 100
            tmrDoEvents.Interval = 1
            tmrDoEvents.Enabled = True

            Exit Sub

        Catch Ex As Exception

            frmError.Warning("retCatapult20.PinPadDownloadFiles", Err.Number, "Oops!")

            Exit Sub

        End Try


    End Sub

    ''' <summary>
    ''' Sets the port number on the serial control for the pad: the Comm array entry for interface
    ''' type 1 or the MSComm entry for type 12, both indexed by tmPinPad.lPort. Other types only
    ''' log. CShort throws for values over 32767, and that error is caught and reported.
    ''' </summary>
    <System.ComponentModel.Browsable(False)>
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
    Private WriteOnly Property p_PinPadCommCommPort() As Integer
        Set(value As Integer)

            '/*....................................................................
            '!
            '!	task:	This routine sets the comm port for pinpad.
            '!
            '!	parms:	lvalue=	combination Com Port ID.
            '!
            '!	return:	nothing
            '!
            '!................................................................../

            Try

                ' The port is logged before the type check, so it is logged even for interface
                ' types that ignore it.
                p_LogMsg("p_PinPadCommCommPort", "Setting CommPort = " & VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.sCOMcstrFromLng(value))

                Select Case tmPinPad.lIntType

                    'True if connected through Com 1.
                    Case 1

                        Comm.Item(tmPinPad.lPort).CommPort = CShort(value)

                        'True if connected through MSComm.
                    Case 12

                        MSComm.Item(tmPinPad.lPort).CommPort = CShort(value)

                End Select

            Catch Ex As Exception

                frmError.Warning("retCatapult20.p_PinPadCommCommPort", Err.Number, "Oops!")

                Exit Property

            End Try


        End Set
    End Property


    ''' <summary>
    ''' Reads the DSR line from the control chosen by interface type. For types other than 1 and 12,
    ''' the property keeps its default False, and that is the value logged and returned.
    ''' </summary>
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
    <System.ComponentModel.Browsable(False)>
    Private ReadOnly Property p_PinPadCommDSRHolding() As Boolean
        Get

            '/*....................................................................
            '!
            '!	task:	This routine returns the status of the DSR.
            '!
            '!	parms:	none
            '!
            '!	return:	DSRHolding state.
            '!................................................................../

            Try

                Select Case tmPinPad.lIntType

                    'True if connected through Com 1.
                    Case 1

                        p_PinPadCommDSRHolding = Comm.Item(tmPinPad.lPort).DSRHolding

                    Case 12

                        p_PinPadCommDSRHolding = MSComm.Item(tmPinPad.lPort).DSRHolding


                End Select

                p_LogMsg("p_PinPadCommp_PinPadCommDSRHolding", "DSRHolding = " & p_PinPadCommDSRHolding)


            Catch Ex As Exception

                frmError.Warning("retCatapult20.p_PinPadCommDp_PinPadCommDSRHolding", Err.Number, "Oops!")

                Exit Property

            End Try


        End Get
    End Property


    ''' <summary>
    ''' Returns the last CommEvent of the selected control, or 0 explicitly for any other interface
    ''' type, and logs the value before returning.
    ''' </summary>
    <System.ComponentModel.Browsable(False)>
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
    Private ReadOnly Property p_PinPadCommCommEvent() As Integer
        Get

            '/*....................................................................
            '!
            '!	task:	This routine returns the CommEvent.
            '!
            '!	parms:	none
            '!
            '!	return:	CommEvent
            '!................................................................../

            Try

                Select Case tmPinPad.lIntType

                    'True if connected through Com 1.
                    Case 1

                        p_PinPadCommCommEvent = Comm.Item(tmPinPad.lPort).CommEvent

                    Case 12

                        p_PinPadCommCommEvent = MSComm.Item(tmPinPad.lPort).CommEvent

                    Case Else
                        p_PinPadCommCommEvent = 0

                End Select

                p_LogMsg("p_PinPadCommCommEvent", "CommEvent = " & p_PinPadCommCommEvent)

            Catch Ex As Exception

                frmError.Warning("retCatapult20.p_PinPadCommCommEvent", Err.Number, "Oops!")

                Exit Property

            End Try

        End Get
    End Property

End Class
