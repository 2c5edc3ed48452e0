Option Strict Off
Option Explicit On
Imports CodeArchitects.VB6Library
Imports RalmeVia.modGlobals
Imports RalmeVia.modStartup
Imports RalmeVia.modItemLookupCOM
Imports RalmeVia.modSecurityCOM
Imports RalmeVia.modDimSwitch
Imports RalmeVia.modCreditCardCOM
Imports RalmeVia.modFormHelpCOM
Imports RalmeVia.modCustSearchCOM
Imports RalmeVia.modZipCityStateCOM
Imports RalmeVia.modValidationCOM
Imports RalmeVia.modCustAddrListCOM
Imports RalmeVia.modGated

Partial Module modShareCOM

    '^^SHARE:v29

    '********************************************************************************************
    'toolbar

    Public Sub COMtoolbarSetMode(ByRef frm As CodeArchitects.VB6Library.VB6Form, ByRef lMode As Integer)

        '**
        'this sub sets the toolbar to ICONS ONLY, KEY, or TEXT
        '
        'two icons stuff (Image Tag=ICON|KEY) and (Tag=IMAGENAME.bmp)
        '
        'limitations:
        'meant to be used when the form loads to initialize
        '   once set it remains set
        '   if set interactively the form width changes

        Dim sCaption As String, lPipe1 As Integer
        Dim i As Integer

        sCaption = ""

        Try

            For i = 0 To frm.Controls6.Count - 1
                ' Each cmdTB Tag holds "text|key". For example, "Save|F10" gives "Save" in text
                ' mode and "F10" in key mode.
                If frm.Controls6(i).Name = "cmdTB" Then

                    ' A mode outside the three constants changes no caption and leaves
                    ' lgToolbarMode as it was.
                    Select Case lMode

                        Case lib_3enum10_clsCOMconst_DefInstance.lgTOOLBAR_ICONS_ONLY()
                            '60402 I added this CAPTION empty string because
                            '   without it the white/grey border remains
                            ' in screens where it is not expected
                            ' For example: in LiCreditCardForm
                            frm.Controls6(i).Caption = ""

                            lgToolbarMode = lMode

                        Case lib_3enum10_clsCOMconst_DefInstance.lgTOOLBAR_TEXT()

                            sCaption = frm.Controls6(i).Tag
                            ' With no pipe InStr returns 0 and the whole Tag becomes the caption;
                            ' a leading pipe means there is no text part.
                            lPipe1 = InStr(sCaption, "|")
                            If lPipe1 > 1 Then
                                sCaption = Left(sCaption, lPipe1 - 1)
                            ElseIf lPipe1 = 1 Then
                                sCaption = ""
                            End If

                            frm.Controls6(i).Caption = sCaption

                            lgToolbarMode = lMode

                        Case lib_3enum10_clsCOMconst_DefInstance.lgTOOLBAR_KEYS()

                            sCaption = frm.Controls6(i).Tag
                            ' With no pipe lPipe1 is 0, so Mid from position 1 shows the whole
                            ' Tag; a trailing pipe, or an empty Tag, means no key and blanks the
                            ' caption.
                            lPipe1 = InStr(sCaption, "|")
                            If lPipe1 < Len6(sCaption) Then 'If key present
                                sCaption = Mid(sCaption, lPipe1 + 1)
                            ElseIf lPipe1 = Len6(sCaption) Then
                                sCaption = ""
                            End If

                            frm.Controls6(i).Caption = sCaption

                            lgToolbarMode = lMode

                    End Select

                End If

            Next i

            Exit Sub
        Catch ex As Exception
            ' Errors are reported and swallowed, so controls changed before the failure stay
            ' changed and the caller carries on.
            frmError.Warning("modShareCOM.COMtoolbarSetMode", Err.Number, "Oops!")
        End Try

    End Sub

    Public Sub COMformPrint(ByRef frm As CodeArchitects.VB6Library.VB6Form)
        '**
        'Simple Windows Form Print. Tested from OL4020
        'NOTES:
        '   For multi page handling, see TestPrintForm code in SHARE vb6 - FormHelpCOM
        '   This uses GDI (vs new reporting services stuff)
        Try

            frm.PrintForm()

            Exit Sub
        Catch ex As Exception
            ' Every exception from printing gets this printer-setup message, whatever the real
            ' cause.
            frmError.Warning("modShareCOM.COMformPrint", Err.Number, "Your printer does not seem to be set up correctly. Make sure you have a printer defined and can print to it.")
        End Try

    End Sub

    Public Sub COMformSetAsForeground(ByRef frmForm As CodeArchitects.VB6Library.VB6Form, Optional ByRef bDoSetFocusInVb6 As Boolean = False)

        Try

            ' to bring a form to the foreground if this is the active application
            If lib_3libbase_clsBaseCONST_DefInstance.bgBASE_IS_DOT_NET() Then
                If TypeOf frmForm Is Thermal.Utility.VB6MdiForm2 Then
                    ' MDI forms are raised through their own BringToFront, with no Visible check.
                    CType(frmForm, Thermal.Utility.VB6MdiForm2).BringToFront(True)
                Else
                    If frmForm.Visible Then
                        'The SetForegroundWindow does not work unless the window is twitched first.
                        lib_3enum10_clsNativeMethodsUser32_DefInstance.SetForegroundWindow(frmForm.hWnd)
                        'thus the following lines are needed - does not seem to reproduce the focus/top bug
                        '.NET seems to work as expected with out all these lines, but it does not seem to hurt now
                        CType(frmForm, System.Windows.Forms.Control).BringToFront()
                        ' Switching TopMost on and straight off lifts the form to the top of the
                        ' z-order without leaving it pinned above other windows.
                        CType(frmForm, System.Windows.Forms.Form).TopMost = True
                        CType(frmForm, System.Windows.Forms.Form).TopMost = False
                        'cited frmForm as TopMost = False
                        'https://support.microsoft.com/en-us/help/813178/-setfocus--method-does-not-set-the-focus-on-a-control-to-the-foreground
                        frmForm.SetFocus()
                    End If
                End If
            Else
                ' Outside .NET nothing is done unless the caller asks for focus.
                If bDoSetFocusInVb6 Then
                    frmForm.SetFocus()
                End If
            End If

            Exit Sub
        Catch ex As Exception
            frmError.Warning("modShareCOM.COMformSetAsForeground", Err.Number, "Oops!")
        End Try

    End Sub

    ''' <summary>
    ''' Matches by type name only: the four form class names give True, any other name gives False.
    ''' </summary>
    Private Function IsParentableForm(ByVal name As String) As Boolean

        Select Case name
            Case "VB6Form2", "VB6Form", "VB6MdiForm2", "VB6MdiForm"
                IsParentableForm = True
            Case Else
                IsParentableForm = False
        End Select

    End Function

    Public Sub COMformShowModal(ByRef frm As CodeArchitects.VB6Library.VB6Form, Optional ByRef owner As System.Windows.Forms.Form = Nothing)

        '**
        'this sub takes a responsibility off of the user from having to reset ShareCommon Flag
        'bgInModalDialog to TRUE from FALSE and then back again
        'It expects the calling form to not have BOTH Caption and Id properties set to be able
        '   to identify that forms show method was changed
        'the loss of a default just requires a change on the form show method call 1=modal 0=not modal
        'and then add Sharecommon flag lines of code

        Try

            Dim bTempInModel As Boolean
            Dim formParent As CodeArchitects.VB6Library.VB6Form

            If frm Is Nothing Then Exit Sub

            'This saves the current form active
            'NOTE: with long error stack back when a form is called with show 0
            '   you need to collapse the line down to one line so that the line number
            '   prints in the error not the last line of a XXX = (long line of code)
            formParent = Screen6.ActiveForm

            ' The active form is dropped as parent when it is the form being shown or is disabled,
            ' so focus is never handed back to it afterwards.
            If formParent IsNot Nothing Then
                If frm Is formParent Then
                    formParent = Nothing
                ElseIf (Not formParent.Enabled) Then
                    formParent = Nothing
                End If
            End If

            ' The previous flag value is kept and restored rather than set to False, so a modal
            ' form opened from another modal form leaves bgInModalDialog True until the outer one
            ' closes.
            bTempInModel = bgInModalDialog

            bgInModalDialog = True
            Try
                frm.Show(1, owner)
            Finally
                bgInModalDialog = bTempInModel
            End Try

            If formParent IsNot Nothing Then
                ' Focus goes back only if closing frm did not already reactivate the parent, and
                ' only while the parent can still take focus.
                If formParent IsNot Screen6.ActiveForm Then
                    If formParent.Visible And (formParent.Enabled) Then
                        formParent.SetFocus()
                    End If
                End If
                formParent = Nothing
            End If

            Exit Sub
        Catch ex As Exception
            frmError.Warning("modShareCOM.COMformShowModal", Err.Number, "Oops!")
        End Try

    End Sub

    Public Sub COMformSize(ByRef frm As Object, Optional ByRef lSize As lib_3enum10.egCOM_SCREEN_SIZE = lib_3enum10.egCOM_SCREEN_SIZE.egMED_SCREEN, Optional ByRef sScreenID As String = "")

        '**
        'this sub sets the size of a form based on the screen resolution of the user
        'and, the size definitions for the users screens as defined in the
        '   infra.user.screens.ID XML
        '
        'sets the size one (or everybody) by changing the XML
        'only sets size in code for one monitior resolution
        '   VGA - 640 x 480
        '
        'can set size by hand for any other resoluion and then just save form size (see set below)
        Dim sINIstring As String
        Dim lSegments As Short
        Dim lType As Integer, lLeft As Integer, lTop As Integer, lWidth As Integer, lHeight As Integer
        Dim lResWidth As Integer, lResHeight As Integer

        sINIstring = ""

        Try

            ' An empty screen ID skips the saved setting and gives the default size for lSize.
            If Len6(sScreenID) Then

                If lib_3libbase_clsBaseCONST_DefInstance.bgBASE_IS_WINGSPAN_ONLY() Then
                    sINIstring = lib_3libbase_clsBaseINI_DefInstance.sINIsysGetPreferenceNSeries("Form" & sScreenID, "")
                Else
                    sINIstring = lib_3libbase_clsBaseINI_DefInstance.sINIsysGetPreference("Form" & sScreenID, "")
                End If

                If Len6(sINIstring) Then

                    ' Saved values come from COMformSizeSave: "2" alone for maximized, or seven
                    ' segments "0|left|top|width|height|screenWidth|screenHeight".
                    lSegments = iCOMstringSegmentParse(sINIstring)
                    If lSegments = 1 Then
                        lType = lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(sCOMstringSegmentGet(1))
                        ' A single segment other than 2 falls through to the default size.
                        If lType = 2 Then 'If maximized original
                            p_FormSize(lSize, frm)
                            If lib_3libbase_clsBaseCONST_DefInstance.bgBASE_IS_DOT_NET() Then
                                frm.Visible = True
                            End If
                            frm.WindowState = System.Windows.Forms.FormWindowState.Maximized
                            Exit Sub
                        End If
                    ElseIf lSegments > 6 Then
                        lResWidth = lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(sCOMstringSegmentGet(6))  'resolution width
                        lResHeight = lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(sCOMstringSegmentGet(7))  'resolution height
                        ' A position saved at another screen size is ignored. For example,
                        ' "0|100|50|800|600|1024|768" is applied only while Screen6 reports 1024
                        ' by 768; otherwise the default size is used.
                        If lResWidth = Screen6.Width And lResHeight = Screen6.Height Then
                            lLeft = lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(sCOMstringSegmentGet(2)) 'Left
                            lTop = lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(sCOMstringSegmentGet(3)) 'Top
                            lWidth = lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(sCOMstringSegmentGet(4)) 'Width
                            lHeight = lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(sCOMstringSegmentGet(5)) 'Height
                            Call frm.Move(lLeft, lTop, lWidth, lHeight)
                            Exit Sub
                        End If
                    End If
                End If
            End If

            ' Reached whenever there is no usable saved entry.
            p_FormSize(lSize, frm)

            Exit Sub
        Catch ex As Exception
            frmError.Warning("modShareCOM.COMformSize", Err.Number, "Oops!")
        End Try

    End Sub

    Public Sub COMformSizeSave(ByRef frm As Object, ByRef sScreenID As String)

        'expects this sub to be called form Form_Unload sub and expects calling form to have
        'vb property of ScreenID set so that it can be used below to save the screen size
        'property
        '
        'uses local variables instead of sp globals everywhere to call setPref to avoid
        'problem with ever trying to totally initialize the ini metrics on this system

        Dim ssFormID As String = "", sSizeOriginal As String = "" 'SIZESAVE26 is the user setup desciption field

        Try

            ' Without an ID nothing is saved and the existing entry is left as it was.
            If Len6(sScreenID) < 1 Then
                frmError.Continue("COMformSizeSave", -1, "Unable to save screen parameters because there is no screen ID. This is a programmer error.")
                Exit Sub
            End If

            With frm
                ' A hidden form keeps its last saved size.
                If Not (.Visible) Then
                    Exit Sub
                End If
                ' The key is upper-cased here, so screen ID "cust" is saved as "FormCUST".
                ssFormID = "Form" & UCase(sScreenID)

                Select Case .WindowState
                    Case System.Windows.Forms.FormWindowState.Maximized
                        If lib_3libbase_clsBaseCONST_DefInstance.bgBASE_IS_WINGSPAN_ONLY() Then
                            Call lib_3libbase_clsBaseINI_DefInstance.INIsysSetPreferenceNSeries(ssFormID, CStr(2))
                        Else
                            Call lib_3libbase_clsBaseINI_DefInstance.INIsysSetPreference(ssFormID, CStr(2))
                        End If

                    ' FileAttribute.Normal has the value 0, the same as FormWindowState.Normal, so
                    ' this branch handles a normal window.
                    Case Microsoft.VisualBasic.FileAttribute.Normal
                        sSizeOriginal = CStr(0) & "|" & .left & "|" & .top & "|" & .width & "|" & _
                                     .height & "|" & Screen6.Width & "|" & Screen6.Height
                        If lib_3libbase_clsBaseCONST_DefInstance.bgBASE_IS_WINGSPAN_ONLY() Then
                            Call lib_3libbase_clsBaseINI_DefInstance.INIsysSetPreferenceNSeries(ssFormID, sSizeOriginal)
                        Else
                            Call lib_3libbase_clsBaseINI_DefInstance.INIsysSetPreference(ssFormID, sSizeOriginal)
                        End If

                    ' A minimized form is not saved, so the last normal or maximized entry is
                    ' kept.
                    Case Else
                        Exit Sub

                End Select

            End With

            Exit Sub
        Catch ex As Exception
            frmError.Warning("modShareCOM.COMformSizeSave", Err.Number, "Oops!")
        End Try

    End Sub

    Public Sub COMformUnloadMe(ByRef oForm As Thermal.Utility.VB6Form2)

        'here is the modal form scenario
        '1) you click on the window
        '       filter form pair with droplist
        '2) you edit the fields
        '3) you click on the window
        '       save button ... imperceptible Lost Focus
        '4) you unload
        '5) you just unloaded the frmFilterPairEdit!!!

        Try

            If lib_3libbase_clsBaseCONST_DefInstance.bgBASE_IS_DOT_NET() Then
                oForm.UnloadMe()
            Else
                Unload6(oForm)
            End If

            Exit Sub
        Catch ex As Exception
            frmError.Warning("COMformUnload", Err.Number, "Oops!")
        End Try

    End Sub

    Public Sub COMcaptionSetStore(ByRef sStoreNumber As String, ByRef sStoreName As String)

        Dim sCustomPrompt As String = ""

        Try

            sCustomPrompt = sCOMcustomPrompt(lib_3enum10.egCOM_CUSTOM_PROMPT.egCUST_PROMPT_STORE, False)
            sCustomPrompt = lib_3libbase_clsBaseLANG_DefInstance.sLANGtranslateString(sCustomPrompt, "", "", False)

            ' An empty store number shows "?". The name is added after three spaces, but only when
            ' present and bmPosCustInTitlebarOption is False.
            If Len6(sStoreNumber) Then
                If Len6(sStoreName) And (Not bmPosCustInTitlebarOption) Then
                    smCaptionStore = sCustomPrompt & ": " & lib_3libbase_clsXLTSTNO_DefInstance.sCOMxltStNoForDisplay(sStoreNumber) & "   " & sStoreName
                Else
                    smCaptionStore = sCustomPrompt & ": " & lib_3libbase_clsXLTSTNO_DefInstance.sCOMxltStNoForDisplay(sStoreNumber)
                End If
            Else
                smCaptionStore = sCustomPrompt & ": ?"
            End If

            Exit Sub
        Catch ex As Exception
            frmError.Warning("modShareCOM.COMcaptionSetStore", Err.Number, "Oops!")
        End Try

    End Sub

    Public Sub COMcaptionSetTerminal(ByVal lTerminal As Integer)

        Dim sCustomPrompt As String = ""

        Try

            sCustomPrompt = sCOMcustomPromptReplace("Terminal")
            sCustomPrompt = lib_3libbase_clsBaseLANG_DefInstance.sLANGtranslateString(sCustomPrompt, "", "", False)

            ' Any non-zero terminal, including a negative one, is shown; zero shows "?".
            If lTerminal Then
                smCaptionTerminal = sCustomPrompt & ": " & lTerminal
            Else
                smCaptionTerminal = sCustomPrompt & ": ?"
            End If

            ' lgTerminal is stored only after the caption is built, so a failure in prompt lookup
            ' or translation leaves the old terminal number.
            lgTerminal = lTerminal

            Exit Sub
        Catch ex As Exception
            frmError.Warning("modShareCOM.COMcaptionSetTerminal", Err.Number, "Oops!")
        End Try

    End Sub

    Public Sub COMcaptionSetUser(ByRef sUserID As String)

        Dim sCustomPrompt As String = ""

        Try

            sCustomPrompt = sCOMcustomPromptReplace("Signed On User")
            sCustomPrompt = lib_3libbase_clsBaseLANG_DefInstance.sLANGtranslateString(sCustomPrompt, "", "", False)

            If Len6(sUserID) Then
                smCaptionUser = sCustomPrompt & ": " & sUserID
            Else
                ' An empty user ID clears the whole part, prompt included, unlike store and
                ' terminal which show "?".
                smCaptionUser = ""
            End If

            Exit Sub
        Catch ex As Exception
            frmError.Warning("modShareCOM.COMcaptionSetUser", Err.Number, "Oops!")
        End Try

    End Sub

    Public Sub COMcaptionSetCustomer(ByRef sCustomerNumber As String, ByRef sCustomerName As String)

        Dim sCustomPrompt As String = ""

        Try

            sCustomPrompt = sCOMcustomPromptReplace("Cust")
            sCustomPrompt = lib_3libbase_clsBaseLANG_DefInstance.sLANGtranslateString(sCustomPrompt, "", "", False)

            ' The name wins over the number and is cut to 15 characters. With no number the prompt
            ' shows alone with ": ", even if a name is given.
            If Len6(sCustomerNumber) Then
                If Len6(sCustomerName) Then
                    smCaptionCustomer = sCustomPrompt & ": " & Left(sCustomerName, 15)
                Else
                    smCaptionCustomer = sCustomPrompt & ": " & sCustomerNumber
                End If
            Else
                smCaptionCustomer = sCustomPrompt & ": "
            End If

            Exit Sub
        Catch ex As Exception
            frmError.Warning("modShareCOM.COMcaptionSetCustomer", Err.Number, "Oops!")
        End Try

    End Sub

End Module
