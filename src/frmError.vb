' Presents a modal error dialog and turns remote service status codes into user messages.
' Continue, Warning, Logic and Fatal each store the routine, error number, description and a
' severity class in form fields and write a log line. They then call p_CommonError, which logs the
' running count, builds the caption, verdict, key options and technical details, and shows the
' form modally unless INI settings suppress it. A recursion flag is set by each entry point and
' cleared only at the end of p_CommonError, so a report raised while the dialog is up returns at
' once. bServiceErrorOK either reports success, asks about continuing a long search and rewrites
' the status, or escalates to Warning or Fatal; key presses on the shown form drive its actions,
' with bmBusy blocking re-entry.
Option Strict Off
Option Explicit On

Friend Class frmError
	Inherits Thermal.Utility.VB6Form2

    Dim smNotice As String              '- User friendly notice
    Dim smVerdict As String             '- User friendly verdict error / program exit
    Dim smDetails As String             '- User friendly details to go with verdict error / program exit
    Dim smRoutine As String             '- Routine where error occured
    Dim smErrorDescription As String    '- Description of error

    Dim lmErrorCode As Integer            '- Error code
    Dim smErrorClass As String          '- Classification of error

    Dim bmCanContinue As Boolean        '- Whether program can continue
    Dim bmCanExit As Boolean            '- Whether program can exit
    Dim bmBusy As Boolean               '- Feedback protection mechanism
    ''' <summary>
    ''' Display-formatted time stamp taken in p_CommonError and printed in the "When" line of the
    ''' technical details.
    ''' </summary>
    Dim smDateTime As String

    ''' <summary>
    ''' Set by each public entry point before it calls p_CommonError and cleared at the end of
    ''' p_CommonError, so a second report raised during display or logging exits at once.
    ''' </summary>
    Dim bmRecursiveError As Boolean

    Public bRunningAsWindowsServiceExitOnError As Boolean

    Private Const smERROR_CONTINUE As String = "Something May Not Work"
    Private Const smERROR_IDE_FATAL As String = "A Fatal Error Occurred"
    Private Const smERROR_IDE_LOGIC As String = "A Logic Error Occurred"
    Private Const smERROR_IDE_WARNING As String = "A Warning Occurred"
    Private Const smERROR_STANDARD As String = "A Program Error Occurred"
    ''' <summary>
    ''' Default sDesc for every entry point; an entry point compares sDesc against this exact text
    ''' to choose its generic details and log wording, so passing "Oops!" explicitly, as
    ''' p_CopyToClipboard does, behaves like omitting it.
    ''' </summary>
    Private Const smERROR_DEFAULT As String = "Oops!"

    Private Const smVERDICT_CONTINUE_1 As String = "It is possible for "
    Private Const smVERDICT_CONTINUE_2A As String = " to continue, but it may be unstable."
    Private Const smVERDICT_CONTINUE_2B As String = " to continue, however some features may be disabled or unavailable. Everything else will work correctly."
    Private Const smVERDICT_CANNOT_CONTINUE As String = " cannot continue. The program will be closed."
    ''' <summary>
    ''' Choice strings for numeric mode; the exit line has the program name appended by
    ''' p_CommonError.
    ''' </summary>
    Private Const smCHOICE_1 As String = "- Press 1 to exit "
    Private Const smCHOICE_2 As String = "- Press 2 to try and continue"
    Private Const smCHOICE_3 As String = "- Press 3 to add notes to the log"
    Private Const smCHOICE_4 As String = "- Press 4 full technical details"
    Private Const smCHOICE_9 As String = "- Press 9 to copy to clipboard"

    ''' <summary>
    ''' Letter-mode equivalents, chosen when bgErrorNumericMode is False; the keys match the ASCII
    ''' codes tested in Form_KeyPress.
    ''' </summary>
    Private Const smCHOICE_E As String = "- Press E to exit "
    Private Const smCHOICE_C As String = "- Press C to try and continue"
    Private Const smCHOICE_N As String = "- Press N to add notes to the log"
    Private Const smCHOICE_T As String = "- Press T full technical details"
    Private Const smCHOICE_B As String = "- Press B to copy to clipboard"

    ''' <summary>
    ''' Runs once for the class, before the first instance is created.
    ''' </summary>
    Shared Sub New()
        VisualBasic6_Support.EnsureVB6LibraryInitialization()
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub InitializeComponents()
        Me.ObjectIsInitializing = True
        InitializeComponent()
        Me.ObjectIsInitializing = False
    End Sub
    '
    '- - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    ' FUNCTION:     bServiceErrorOK
    '
    ' PURPOSE:      Determine the meaning of a service error status and return
    '               an appropriate message to the user.
    '
    ' PARAMETERS:   sService - string; name of service
    '               sRoutine - string; name of routine returning error
    '               sClientVersion - string; version of client calling service
    '               sStatus - string; returned status
    '               sQuery - string; data request
    '               sResult - string; data reply
    '               bIterateContinually - boolean; reset flag used when
    '                   searching. if iterations are found by using 3remote32
    '                   bGetServiceString, this is the mechanism for saving
    '                   the user preference.
    '
    ' RETURNS:      boolean; success flag
    '- - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    '
    Public Function bServiceErrorOK(ByRef sService As String, ByRef sRoutine As String, ByRef sClientVersion As String, ByRef sStatus As String, ByRef sQuery As String, ByRef sResult As String, Optional ByRef bIterateContinually As Boolean = False) As Boolean

        Dim iReturn As Short        '- value user reply
        Dim sRequest As String      '- for isolating error request
        Dim sComment As String      '- service error comment
        Dim sServiceRoutine As String

        sRequest = ""
        sServiceRoutine = ""
        sComment = ""

        ' Any failure below is written to the debug output and execution resumes at the next
        ' statement, so the check itself never raises.
        On Error GoTo Exception

        ' Only the Case Else branch sets True; every recognised status leaves the result False.
        bServiceErrorOK = False

        '- get request number as string
        '
        If Len(sQuery) >= 3 Then
            sRequest = Mid(sQuery, 3, 3)
        Else
            sRequest = sQuery
        End If

        sServiceRoutine = sService & " " & sRoutine

        '- examine the returned status
        '
        Select Case sStatus

            Case "BD" : sComment = "had a problem processing your request."
            Case "CC" : sComment = "cannot continue. Most likely it has reached end-of-file."
            Case "PK" : sComment = "encountered a record with an invalid date."
            Case "KY" : sComment = "was asked to read with an invalid key."
            Case "UN" : sComment = "has never heard of the request '" & sRequest & "' and cannot process it."
            Case "VN"
                ' The client version and the first 80 characters of the reply, trimmed, are added
                ' to the message only when bgInIDE is True.
                If bgInIDE Then
                    sComment = "is incompatible with this program. Client: " & sClientVersion & " " & Trim(Mid(sResult, 1, 80))
                Else
                    sComment = "is incompatible with this program."
                End If
            Case "TO" : sComment = "has timed out on the request '" & sRequest & "'."

            'Invalid - Database has more records that match then Maximum Count set at the PCO in question...
            '
            'Can occur in:
            'GetString on Credit References, Pausing Find on EmpName & Abrv fld #s & Company Name, InvGetHist,
            'InvItemGetSynHist, InvGetAcctInvHist, Wildcard SDE street names, lib_3invnum.clsInvnumGetCustomerTransactions_Request_
            'and who know where else outside of a 'map'
            '
            Case "MC", "RG"
                ' Once the user has chosen not to be asked again, the status becomes "R2" with no
                ' prompt, and the flag is kept True for the caller.
                If bIterateContinually Then
                    sStatus = "R2"
                    bServiceErrorOK = False
                    bIterateContinually = True
                Else

                    '- must iterate continually, show user error
                    '
                    sComment = "Maximum Search Count (E4W0115) Reached in (" & sServiceRoutine & ") request (" & sRequest & ")"
                    modShareCOM.COMlogApp(sComment, False)
                    sComment = "Many records have been read for this search without a match." & vbCrLf & vbCrLf & "Do you want to be notified again?" & vbCrLf & vbCrLf & vbTab & "YES" & vbTab & "= Keep searching and continue notifying me" & vbCrLf & vbTab & "NO" & vbTab & "= Keep searching and don't notify me again" & vbCrLf & vbTab & "CANCEL" & vbTab & "= Stop searching"
                    ' OkCancel (1) Or AbortRetryIgnore (2) combine to style 3, which is
                    ' YesNoCancel, plus the Question icon, so the Yes/No/Cancel cases below are
                    ' the possible replies.
                    iReturn = CShort(CodeArchitects.VB6Library.VB6Methods.MsgBox6(sComment, MsgBoxStyle.OkCancel Or MsgBoxStyle.AbortRetryIgnore Or MsgBoxStyle.Question, "Maximum Search Count (E4W0115) Reached"))
                    Select Case iReturn

                        Case MsgBoxResult.Yes
                            ' "R1" means keep going and prompt again next time; "R2" keeps going
                            ' silently and sets the by-ref flag; "EF" stops the search.
                            sStatus = "R1"
                            bServiceErrorOK = False
                            modShareCOM.COMlogApp("Answer = YES - Continue and notify me again.", False)
                        Case MsgBoxResult.No
                            sStatus = "R2"
                            bServiceErrorOK = False
                            bIterateContinually = True
                            modShareCOM.COMlogApp("Answer = NO - Continue without asking again.", False)
                        Case MsgBoxResult.Cancel
                            sStatus = "EF"
                            bServiceErrorOK = False
                            modShareCOM.COMlogApp("Answer = CANCEL - Do not continue.", False)
                    End Select
                End If

                ' The search-count case returns here without Warning or Fatal; the caller acts on
                ' the rewritten sStatus instead.
                Exit Function

                '- Success. No error.
                '
            Case Else : bServiceErrorOK = True
                Exit Function

        End Select

        '- error occured. If in IDE, throw a warning, not a fatal error
        '
        If bgInIDE Then
            Warning(sServiceRoutine, -1, "The server program '" & sService & "' " & sComment & " Status Returned = " & sStatus)
        Else
            Fatal(sServiceRoutine, -1, sComment & " Status Returned = " & sStatus)
        End If

        Exit Function

Exception:
        Debug.WriteLine("CheckSvcError: " & Err.Description)
        ' Resume Next continues after the failing statement, so logging or message errors do not
        ' abort the caller's work.
        Resume Next

    End Function
    ''' <summary>
    ''' Reports a non-fatal problem; [Continue] is bracketed because Continue is a keyword. It
    ''' stores the data in fields, logs it and hands display to p_CommonError.
    ''' </summary>
    Public Sub [Continue](ByRef sRoutine As String, Optional ByVal lErrorNumber As Integer = -1, Optional ByRef sDesc As String = smERROR_DEFAULT)

        ' Read before the On Error statement, since executing On Error resets the Err object and
        ' would lose the caller's description.
        smErrorDescription = Err.Description
        On Error GoTo Exception
        ' While another report is still in p_CommonError, this call does nothing at all, not even
        ' logging.
        If bmRecursiveError Then Exit Sub
        bmRecursiveError = True

        ' Passing no description gives generic details; otherwise the caller's text follows a line
        ' break.
        If sDesc = smERROR_DEFAULT Then
            smDetails = "The program reports a problem. Some features may be disabled or inaccessable"
        Else
            smDetails = "The program reports: " & vbCr & sDesc
        End If

        smRoutine = sRoutine
        lmErrorCode = lErrorNumber

        bmCanContinue = True
        bmCanExit = False

        smNotice = smERROR_CONTINUE
        smErrorClass = "Continue"

        If sDesc = smERROR_DEFAULT Then
            modShareCOM.COMlogApp("A non-fatal problem", False)
        Else
            modShareCOM.COMlogApp("A non-fatal problem: " & sDesc, False)
        End If

        p_CommonError()

        Exit Sub

Exception:
        Debug.WriteLine("Continue Error: " & Err.Description)
        Resume Next

    End Sub
    ''' <summary>
    ''' Reports an error that the program cannot continue past, logging it and showing it through
    ''' p_CommonError.
    ''' </summary>
    Public Sub Fatal(ByRef sRoutine As String, Optional ByVal lErrorNumber As Integer = -1, Optional ByRef sDesc As String = smERROR_DEFAULT)

        ' Captured before On Error resets Err, as in the other entry points.
        smErrorDescription = Err.Description
        On Error GoTo Exception
        If bmRecursiveError Then Exit Sub
        bmRecursiveError = True

        If sDesc = smERROR_DEFAULT Then
            smDetails = "The program reports a fatal error."
        Else
            smDetails = "The program reports the fatal error: " & vbCr & sDesc
        End If

        smRoutine = sRoutine
        lmErrorCode = lErrorNumber

        bmCanContinue = False
        bmCanExit = True

        smErrorClass = "Fatal"

        ' From the IDE the notice says "Fatal"; otherwise it shows the generic program-error
        ' notice.
        If bgInIDE Then
            smNotice = smERROR_IDE_FATAL
        Else
            smNotice = smERROR_STANDARD
        End If

        If sDesc = smERROR_DEFAULT Then
            modShareCOM.COMlogApp("A fatal error occurred", False)
        Else
            modShareCOM.COMlogApp("A fatal error occurred: " & sDesc, False)
        End If

        p_CommonError()

        Exit Sub

Exception:
        Debug.WriteLine("Fatal Error: " & Err.Description)
        Resume Next

    End Sub
    ''' <summary>
    ''' The button works only when continuing is allowed and no other action is running, and bmBusy
    ''' blocks a second click while the form unloads.
    ''' </summary>
    Private Sub cmdContinue_Click() Handles cmdContinue.Click

        If Not bmBusy Then
            If bmCanContinue Then
                bmBusy = True
                modShareCOM.COMlogApp(VisualBasic6_Support.App6.EXEName & " Continues", False)
                modShareCOM.COMformUnloadMe(Me)
                bmBusy = False
            End If
        End If

    End Sub
    Private Sub Form_Activate() Handles MyBase.Activated

    End Sub
    ''' <summary>
    ''' Keyboard handler for the dialog's options; each action sets bmBusy so a key pressed during
    ''' an input or message box is ignored until the action ends.
    ''' </summary>
    Private Sub Form_KeyPress(ByVal eventSender As Object, ByVal eventArgs As KeyPressEventArgs) Handles MyBase.KeyPress

        Dim KeyAscii As Short = AscW(eventArgs.KeyChar)
        Dim sNotes As String

        sNotes = ""

        If Not bmBusy Then
            ' Letters have codes of 64 or above and always pass; digit keys (48 to 57) are acted
            ' on only in numeric mode.
            If KeyAscii >= 64 Or bgErrorNumericMode Then
                Select Case KeyAscii

                    ' '2', 'C' or 'c' continue; bgForBill allows this even when bmCanContinue is
                    ' False.
                    Case 50, 67, 99
                        If bmCanContinue Or bgForBill Then
                            bmBusy = True
                            modShareCOM.COMlogApp(My.Application.Info.Title & " " & CStr(VisualBasic6_Support.App6.Major) & "." & CStr(VisualBasic6_Support.App6.Minor) & "." & CStr(VisualBasic6_Support.App6.Revision) & " Continues", False)
                            modShareCOM.COMformUnloadMe(Me)
                            bmBusy = False
                        End If

                    ' '3', 'N' or 'n' ask for notes; Len of a non-empty reply is non-zero and
                    ' counts as True, so an empty or cancelled box logs nothing.
                    Case 51, 78, 110
                        bmBusy = True
                        sNotes = CodeArchitects.VB6Library.VB6Methods.InputBox6("Enter any notes to be logged for this error. Any information about what you were doing may help us find and fix the problem. Thanks!", "Notes On Program Error", "", -1, -1)
                        If Len(sNotes) Then
                            modShareCOM.COMlogApp(" User Notes: " & sNotes, False)
                        End If
                        bmBusy = False

                    ' '4', 'T' or 't' show the verdict and technical details in a message box.
                    Case 52, 84, 116
                        bmBusy = True
                        p_TechnicalDetailsMsgBox()
                        bmBusy = False

                    ' '9', 'B' or 'b' copy the dialog text to the clipboard.
                    Case 57, 66, 98
                        bmBusy = True
                        p_CopyToClipboard()
                        bmBusy = False

                    ' '5', 'S' or 's' write a Suppress flag keyed by the current error number,
                    ' e.g. error 53 writes "Suppress53"; p_CommonError then skips showing that
                    ' number. '5' works only in numeric mode because of the code-64 rule.
                    Case 53, 83, 115 'Dont Show this again... Same keys as GUI message box
                        If bgForBill Then
                            VisualBasic6_Support.lib_3libbase_clsBaseINI_DefInstance.INIsysWriteBoolean("Mode", "Suppress" & CStr(lmErrorCode), True)
                        End If

                End Select

            End If

        End If

    End Sub

    ''' <summary>
    ''' Double-clicking the details label is a mouse shortcut for the same clipboard copy as the B
    ''' or 9 key.
    ''' </summary>
    Private Sub lblTechnicalDetails_DblClick() Handles lblTechnicalDetails.DblClick
        p_CopyToClipboard()
    End Sub
    ''' <summary>
    ''' Reports a logic error; from the IDE or with bgForBill the user may continue, otherwise not,
    ''' and exiting is always allowed.
    ''' </summary>
    Public Sub Logic(ByRef sRoutine As String, Optional ByVal lErrorNumber As Integer = -1, Optional ByRef sDesc As String = smERROR_DEFAULT)

        smErrorDescription = Err.Description
        On Error GoTo Exception
        If bmRecursiveError Then Exit Sub
        bmRecursiveError = True

        If sDesc = smERROR_DEFAULT Then
            smDetails = "The program reports a logic error."
        Else
            smDetails = "The program reports the logic error: " & vbCr & sDesc
        End If

        smRoutine = sRoutine
        lmErrorCode = lErrorNumber

        If bgInIDE Or bgForBill Then
            bmCanContinue = True
            smNotice = smERROR_IDE_LOGIC
        Else
            bmCanContinue = False
            smNotice = smERROR_STANDARD
        End If

        bmCanExit = True

        smErrorClass = "Logic"

        If sDesc = smERROR_DEFAULT Then
            modShareCOM.COMlogApp("A program logic error occurred", False)
        Else
            modShareCOM.COMlogApp("A program logic error occurred: " & sDesc, False)
        End If

        p_CommonError()

        Exit Sub

Exception:
        Debug.WriteLine("Logic Error: " & Err.Description)
        Resume Next

    End Sub
    ''' <summary>
    ''' Shared display path for every entry point: it logs, fills the labels, shows the form
    ''' modally, then unloads it and clears the recursion flag.
    ''' </summary>
    Private Sub p_CommonError()

        Dim sVersion As String
        Dim bShow As Boolean
        Dim bTemp As Boolean

        sVersion = ""

        On Error GoTo Exception

        ' lgErrorCount lives outside this form and counts reports across the whole run, so later
        ' captions can say "error 3".
        lgErrorCount = lgErrorCount + 1
        modShareCOM.COMlogApp("Error Count: " & CStr(lgErrorCount) & "  Routine: " & smRoutine & "  Error:" & CStr(lmErrorCode) & " " & ErrorToString(lmErrorCode), True)
        If Len(smErrorDescription) Then
            modShareCOM.COMlogApp("Error Description: " & smErrorDescription, True)
        End If
        ' When the description mentions VB.UserControl, extra log lines list controls that may be
        ' the source.
        If InStr(smErrorDescription, "VB.UserControl") > 0 Then
            modShareCOM.COMlogApp("* NOTES: VB.UserControl in the above error description refers to a VB", True)
            modShareCOM.COMlogApp("*  activeX control usually one of the following " & VisualBasic6_Support.App6.CompanyName & " created VB controls: ", True)
            modShareCOM.COMlogApp("*  3bar10.ocx, 3brow10.ocx, 3cmb10.ocx, 3dat10.ocx,", True)
            modShareCOM.COMlogApp("*  3grd20.ocx, 3ret20.ocx, 3sku11.ocx", True)
        End If

        ' Falls back to the executable name when the file description is empty.
        sVersion = VisualBasic6_Support.App6.FileDescription
        If Len(sVersion) < 1 Then
            sVersion = VisualBasic6_Support.App6.EXEName
        End If

        smDateTime = VisualBasic6_Support.lib_3libbase_clsBaseDATETIME_DefInstance.sDATETIMEformatDisplay((VisualBasic6_Support.lib_3libbase_clsBaseDATETIME_DefInstance.tDATETIMEnow()))

        '- show the error form
        CodeArchitects.VB6Library.VB6Methods.Load6(Me)
        Me.Caption = sVersion & " Error (" & CStr(VisualBasic6_Support.App6.Major) & "." & CStr(VisualBasic6_Support.App6.Minor) & "." & CStr(VisualBasic6_Support.App6.Revision) & ")"
        lblNotice.Caption = smNotice
        bmCanContinue = True

        bmCanExit = False
        If bmCanContinue Then

            If bmCanExit Then

                ' From the second report on, the verdict adds the count, e.g. a count of 3 appends
                ' " This is error 3 without exiting" and the program name.
                If (lgErrorCount > 1) Then
                    lblVerdict.Caption = smVERDICT_CONTINUE_1 & sVersion & smVERDICT_CONTINUE_2A & " This is error " & CStr(lgErrorCount) & " without exiting " & sVersion & "."
                Else
                    lblVerdict.Caption = smVERDICT_CONTINUE_1 & sVersion & smVERDICT_CONTINUE_2A
                End If

                If bgErrorNumericMode Then
                    lblOptions.Caption = smCHOICE_1 & sVersion & vbCr & smCHOICE_2 & vbCr & smCHOICE_3 & vbCr & smCHOICE_4 & vbCr & smCHOICE_9
                Else
                    lblOptions.Caption = smCHOICE_E & sVersion & vbCr & smCHOICE_C & vbCr & smCHOICE_N & vbCr & smCHOICE_T & vbCr & smCHOICE_B
                End If
            Else
                lblVerdict.Caption = smVERDICT_CONTINUE_1 & sVersion & smVERDICT_CONTINUE_2B
                If bgErrorNumericMode Then
                    lblOptions.Caption = smCHOICE_2 & vbCr & smCHOICE_3 & vbCr & smCHOICE_4 & vbCr & smCHOICE_9
                Else
                    lblOptions.Caption = smCHOICE_C & vbCr & smCHOICE_N & vbCr & smCHOICE_T & vbCr & smCHOICE_B
                End If
                cmdExit.Visible = False
            End If

            cmdContinue.Visible = True
        Else
            If lgErrorCount > 1 Then
                lblVerdict.Caption = sVersion & smVERDICT_CANNOT_CONTINUE & " This is error " & CStr(lgErrorCount) & " so " & sVersion & " may have been unstable."
            Else
                lblVerdict.Caption = sVersion & smVERDICT_CANNOT_CONTINUE
            End If
            If bgErrorNumericMode Then
                lblOptions.Caption = smCHOICE_1 & sVersion & vbCr & smCHOICE_3 & vbCr & smCHOICE_4 & vbCr & smCHOICE_9
            Else
                lblOptions.Caption = smCHOICE_E & sVersion & vbCr & smCHOICE_N & vbCr & smCHOICE_T & vbCr & smCHOICE_B
            End If

            cmdContinue.Visible = False
        End If

        '- abbreviate large message, it'll fit
        If Len(smDetails) > 144 Then
            lblDetails.FontSize = 8
        End If

        lblDetails.Caption = smDetails
        ' Technical details are built after the labels so the clipboard and message box can reuse
        ' them.
        p_TechnicalDetails()
        System.Windows.Forms.Application.UseWaitCursor = False

        modShareCOM.COMformCenter(Me)

        ' The global modal flag is saved, set while the dialog may be up, and restored afterwards,
        ' so nested dialogs keep the earlier state.
        bTemp = bgInModalDialog
        bgInModalDialog = True

        If bgForBill Then
            'Produce error... else Log message in error count only.

            bShow = True

            ' SuppressAll overrides everything; otherwise a per-number key such as "Suppress-1"
            ' for application errors hides just that number.
            If VisualBasic6_Support.lib_3libbase_clsBaseINI_DefInstance.bINIsysReadBoolean("Mode", "SuppressAll", False) Then
                bShow = False
            ElseIf VisualBasic6_Support.lib_3libbase_clsBaseINI_DefInstance.bINIsysReadBoolean("Mode", "Suppress" & CStr(lmErrorCode), False) Then
                bShow = False
            End If

            If bShow Then
                ' Show with 1 is modal, so execution waits here until the form is unloaded by a
                ' key or button.
                Show(1, Nothing) 'Allow default to be shown "focused".
            End If
        Else  'Standard program response...
            Show(1, Nothing)
        End If

        ' Unloads even when nothing was shown, so the next report starts from a fresh load.
        modShareCOM.COMformUnloadMe(Me)
        bgInModalDialog = bTemp

        ' Clears the guard last, after the dialog closes, so only then can a new report be shown.
        bmRecursiveError = False

        Exit Sub

Exception:
        Debug.WriteLine("Common Error: " & Err.Description)
        Resume Next

    End Sub
    ''' <summary>
    ''' Copies the caption, notice, verdict, details and technical details as one block, ending with
    ''' a dashed separator.
    ''' </summary>
    Private Sub p_CopyToClipboard()

        Try
            CodeArchitects.VB6Library.VB6Methods.Clipboard6.Clear()
            ' Labels use vbCr line breaks; these are turned into vbNewLine so the pasted text
            ' breaks lines in other programs.
            CodeArchitects.VB6Library.VB6Methods.Clipboard6.SetText(Replace((Me.Caption & " - " & lblNotice.Caption & vbCr & vbCr & lblVerdict.Caption & vbCr & vbCr & lblDetails.Caption & vbCr & vbCr & lblTechnicalDetails.Caption & vbCr & "- - - - - - - - - - - - - - - - - - - - - - - - - -"), vbCr, vbNewLine), -1)
        Catch ex As Exception
            ' While the dialog is up the recursion flag is still set, so this Warning returns
            ' without showing anything.
            Warning("frmError.p_CopyToClipboard", Err.Number, "Oops!")
        End Try

    End Sub
    ''' <summary>
    ''' Builds the multi-line technical summary from the error fields, INI settings and program
    ''' details; any failing lookup is skipped and its part stays empty.
    ''' </summary>
    Private Sub p_TechnicalDetails()

        Dim sPCO As String
        Dim sOverridePCO As String
        Dim sEaglePCO As String
        Dim sNetSetup As String
        Dim sError As String
        Dim sProduct As String
        Dim sPath As String
        Dim sTitle As String
        Dim sWindows As String

        sPCO = ""
        sOverridePCO = ""
        sEaglePCO = ""
        sNetSetup = ""
        sError = ""
        sProduct = ""
        sPath = ""
        sTitle = ""
        sWindows = ""

        On Error Resume Next

        '- if no error number, this is an application error only
        '
        If lmErrorCode = -1 Then
            sError = "Application Error"
        Else
            sError = CStr(lmErrorCode) & " / " & ErrorToString(lmErrorCode)
        End If

        sPCO = VisualBasic6_Support.lib_3libbase_clsBaseINI_DefInstance.sINIsysReadString("PCO", "BuildVersion", "")
        ' Tags are appended to the build version: " +vb" when bgInIDE, " +ww" when bgForBill.
        If bgInIDE Then sPCO = sPCO & " +vb"
        If bgForBill Then sPCO = sPCO & " +ww"

        sEaglePCO = VisualBasic6_Support.lib_3libbase_clsBaseINI_DefInstance.sINIsysReadString("PCO", "EaglePCO", "")
        sOverridePCO = VisualBasic6_Support.lib_3libbase_clsBaseINI_DefInstance.sINIsysReadString("PCO", "OVERRIDEPCO", "")
        ' A non-empty override value only adds a note; the value itself is not shown.
        If Len(sOverridePCO) Then
            sEaglePCO = sEaglePCO & " (overridden by user)"
        End If
        '- get LAN settings
        '
        sNetSetup = UCase(Strings.Left(VisualBasic6_Support.lib_3libbase_clsBaseINI_DefInstance.sINIsysReadString("Setup", "Netsetup", "") & " ", 1))
        Select Case sNetSetup

            Case "M" : sNetSetup = "(Master) "
            Case "Y" : sNetSetup = "(Client) "
            Case "Y" : sNetSetup = "(Client w/o Master) "
            Case Else : sNetSetup = ""
        End Select

        sProduct = My.Application.Info.Title & " - " & VisualBasic6_Support.App6.EXEName & " (" & CStr(VisualBasic6_Support.App6.Major) & "." & CStr(VisualBasic6_Support.App6.Minor) & "." & CStr(VisualBasic6_Support.App6.Revision) & ")"
        sPath = VisualBasic6_Support.App6.Path

        'Choose Platform
        If VisualBasic6_Support.lib_3libbase_clsBaseCONST_DefInstance.bgBASE_IS_DOT_NET() Then
            sTitle = "Technical Details - " & VisualBasic6_Support.lib_3libbase_clsBaseEDNCONST_DefInstance.sgEDN_ANY_EAGLE_N_SERIES()
        ElseIf VisualBasic6_Support.lib_3libbase_clsBaseCONST_DefInstance.bgBASE_IS_WINGSPAN_ONLY() Then
            sTitle = "Technical Details - Simulate " & VisualBasic6_Support.lib_3libbase_clsBaseEDNCONST_DefInstance.sgEDN_ANY_EAGLE_N_SERIES()
        Else
            sTitle = "Technical Details - " & VisualBasic6_Support.lib_3libbase_clsBaseEDNCONST_DefInstance.sgEDN_ANY_EAGLE_FOR_WINDOWS()
        End If

        'Show it
        sWindows = VisualBasic6_Support.lib_3libbase_clsWINDOWS_DefInstance.sWINDOWSgetFullVersion()

        ' Each detail goes on its own vbCr-separated line, the same layout the clipboard copy and
        ' details message box reuse.
        lblTechnicalDetails.Caption = sTitle & vbCr & " * Routine = " & smRoutine & vbCr & " * Error = " & sError & vbCr & " * When = " & smDateTime & ", Count = " & CStr(lgErrorCount) & ", Type = " & smErrorClass & vbCr & " * PCO = " & sNetSetup & sPCO & " / " & sEaglePCO & vbCr & " * Program = " & sProduct & vbCr & " * Path = " & sPath & vbCr & " * Windows = " & sWindows

    End Sub
    ''' <summary>
    ''' Shows the verdict and technical details in a critical message box titled with the form
    ''' caption.
    ''' </summary>
    Private Sub p_TechnicalDetailsMsgBox()

        CodeArchitects.VB6Library.VB6Methods.MsgBox6(lblVerdict.Caption & vbCr & vbCr & lblTechnicalDetails.Caption, MsgBoxStyle.Critical, Me.Caption)

    End Sub
    ''' <summary>
    ''' Sets a shared flag that picks the option text in p_CommonError and whether digit keys are
    ''' accepted in Form_KeyPress.
    ''' </summary>
    Public Sub SetNumericMode(Optional ByRef bNumericMode As Boolean = True)
        'REMARK: To use the numeric mode call this routine in the Target App.Main
        'before any forms load, with either TRUE or FALSE.
        modShareCOM.bgErrorNumericMode = bNumericMode

    End Sub
    ''' <summary>
    ''' Reports a warning that allows both continuing and exiting; the notice says "Warning" only
    ''' from the IDE.
    ''' </summary>
    Public Sub Warning(ByRef sRoutine As String, Optional ByVal lErrorNumber As Integer = -1, Optional ByRef sDesc As String = smERROR_DEFAULT)

        smErrorDescription = Err.Description
        On Error GoTo Exception
        If bmRecursiveError Then Exit Sub
        bmRecursiveError = True

        If sDesc = smERROR_DEFAULT Then
            smDetails = "The program reports a warning."
        Else
            smDetails = "The program reports the warning: " & vbCr & sDesc
        End If

        smRoutine = sRoutine
        lmErrorCode = lErrorNumber

        bmCanContinue = True
        bmCanExit = True

        smErrorClass = "Warning"

        If bgInIDE Then
            smNotice = smERROR_IDE_WARNING
        Else
            smNotice = smERROR_STANDARD
        End If

        If sDesc = smERROR_DEFAULT Then
            modShareCOM.COMlogApp("A program warning occurred", False)
        Else
            modShareCOM.COMlogApp("A program warning occurred: " & sDesc, False)
        End If

        p_CommonError()

        Exit Sub

Exception:
        Debug.WriteLine("Warning: " & Err.Description)
        Resume Next

    End Sub
    ''' <summary>
    ''' Reports an unmatched Select case as a warning with error number 0, so the details show "0"
    ''' and its system text rather than "Application Error".
    ''' </summary>
    Public Sub WarningSelect(ByRef sRoutine As String, ByVal sCase As String)

        Warning(sRoutine, 0, "Unexpected case (" & sCase & ") in Select.")

    End Sub
End Class
