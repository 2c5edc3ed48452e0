' Lets the module customise label prompts, read details of the focused form and control, and write
' an application log. A label's caption and tooltip are rewritten through the prompt replacement
' and substitution calls, and each change can be logged. Any control then gets appearance
' customisation when a custom screen is in use. COMlogAppInit sets the log path and a fixed-width
' application prefix, and sCOMlogFileName calls it when no path is set yet. COMlogAppStart records
' the start time that COMlogAppEnd uses for elapsed seconds, and each message is split on line
' feeds and appended with retries.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports CodeArchitects.VB6Library
Imports lib_3enum10
Imports lib_3libbase
Partial Module modShareCOM

    'local variable(s) to hold property value(s)


    '------------------------------------------------------------------------------
    ' Private Calls
    '------------------------------------------------------------------------------
    Private Sub p_CustomPromptCustomizeControl(ByRef oControl As Object, Optional ByVal bAutoSizeLabels As Boolean = True)
        ' Holds whichever rewritten text is currently being compared with the Caption or the
        ' ToolTipText.
        Dim sCompare As String = ""
        Dim sLogMsg As String
        Dim oTempLabel As Object
        '
        On Error GoTo p_CustomPromptCustomizeControlError
        '
        If TypeName(oControl) = "Label" Then
            ' Only labels are reworked; oTempLabel is a second reference used to read Name and Tag
            ' and to set AutoSize.
            oTempLabel = oControl
            'Caption
            '  AppStarting
            '  Ready
            '  *FIELDNAME
            '  *UPPER(FIELDNAME))
            sCompare = sCOMcustomPromptReplace(Trim(oControl.Caption))
            ' The comparison uses the trimmed caption, so a caption that differs from the
            ' replacement only by surrounding spaces counts as unchanged and keeps its spaces.
            If Not Trim(oControl.Caption) = sCompare Then
                If bmCustomPromptLogChanges Then
                    ' The log line is built before the assignment, so "From" still shows the old
                    ' caption.
                    sLogMsg = "Field: " & oTempLabel.Name & ".Caption From: " & oControl.Caption & " To: " & sCompare
                    COMlogApp(sLogMsg, True)
                End If
                'SR-12034
                oControl.Caption = sCompare
                'SR-12034
                If bAutoSizeLabels Then
                    ' AutoSize is switched on only when the caption was actually replaced and all
                    ' four tests hold: not centred, no border, no word wrap, and a Tag other than
                    ' the no-resize tag.
                    If oControl.Alignment <> VBRUN.AlignmentConstants.vbCenter And _
                                    oControl.BorderStyle = VBRUN.FormBorderStyleConstants.vbBSNone And _
                                    oControl.WordWrap = False And _
                                    oTempLabel.Tag <> lib_3enum10_clsCOMconst_DefInstance.sgCOM_CUSTOM_PROMPT_TAG_NO_RESIZE() Then
                        oTempLabel.AutoSize = True
                    End If
                End If
            Else
                If bmCustomPromptLogChanges Then
                    ' When replacement leaves the caption alone, substitution (with False) is run
                    ' only to report a possible change; its result is logged but never assigned.
                    sCompare = sCOMcustomPromptGSub(oControl.Caption, False)
                    If oControl.Caption <> sCompare Then
                        sLogMsg = "Field: " & oTempLabel.Name & ".Caption could be changed with sCOMcustomPromptGSub From: " & oControl.Caption & " To: " & sCompare
                        COMlogApp(sLogMsg, True)
                    End If
                End If
            End If
            '
            'ToolTipText
            sCompare = sCOMcustomPromptGSub(oControl.ToolTipText, True)
            If oControl.ToolTipText <> sCompare Then
                If bmCustomPromptLogChanges Then
                    sLogMsg = "Field: " & oTempLabel.Name & ".ToolTipText From: " & oControl.ToolTipText & " To: " & sCompare
                    COMlogApp(sLogMsg, True)
                End If
                'SR-12034
                oControl.ToolTipText = sCompare
                'SR-12034
            End If
            oTempLabel = Nothing
        End If
        '
        If bmCustomScreenInUse Then
            p_CustomPromptCustomizeAppearance(oControl)
        End If
        Exit Sub
        '
p_CustomPromptCustomizeControlError:
        ' Any runtime error above shows a warning and abandons the remaining steps for this
        ' control.
        frmError.Warning("p_CustomPromptCustomizeControl", Err.Number, "Oops!")
        Exit Sub
    End Sub

    '------------------------------------------------------------------------------
    ' Public Calls
    '------------------------------------------------------------------------------
    Public Sub COMsetFocus(ByRef oControl As Object)
        ' Errors are swallowed silently; focus is only requested for a control that is both
        ' visible and enabled.
        On Error GoTo COMsetFocusError
        If oControl.Visible Then
            If oControl.Enabled Then
                oControl.SetFocus()
            End If
        End If
        Exit Sub
        '
COMsetFocusError:
        Exit Sub
    End Sub

    ''' <summary>
    ''' Returns 0 when the form or its active control is missing, so callers treat 0 as "no handle".
    ''' </summary>
    Public Function lCOMformActiveControlHwnd(ByRef oForm As VB6Form) As Integer
        Dim lReturn As Integer
        lReturn = 0
        If Not (oForm Is Nothing) Then
            If Not (oForm.ActiveControl Is Nothing) Then
                lReturn = oForm.ActiveControl.hWnd
            Else
                'No Active Control in Active Form
            End If
        Else
            'No Active Form
        End If
        lCOMformActiveControlHwnd = lReturn
    End Function

    ''' <summary>
    ''' Screen-wide variant that reads the application's active control rather than a given form's;
    ''' 0 when none.
    ''' </summary>
    Public Function lCOMscreenActiveControlHwnd() As Integer
        Dim lReturn As Integer
        lReturn = 0
        If Not (Screen6.ActiveControl Is Nothing) Then
            lReturn = Screen6.ActiveControl.hWnd
        Else
            'No Active Control
        End If
        lCOMscreenActiveControlHwnd = lReturn
    End Function

    ''' <summary>
    ''' Handle of the application's active form, or 0 when no form is active.
    ''' </summary>
    Public Function lCOMscreenActiveFormHwnd() As Integer
        Dim lReturn As Integer
        lReturn = 0
        If Not (Screen6.ActiveForm Is Nothing) Then
            lReturn = Screen6.ActiveForm.hWnd
        Else
            'No Active Form
        End If
        lCOMscreenActiveFormHwnd = lReturn
    End Function

    ''' <summary>
    ''' Uses -1, not 0, as the "no active control" result, because 0 is a valid index.
    ''' </summary>
    Public Function lCOMformActiveControlIndex(ByRef oForm As VB6Form) As Integer
        Dim lReturn As Integer
        lReturn = -1
        If Not (oForm Is Nothing) Then
            If Not (oForm.ActiveControl Is Nothing) Then
                lReturn = oForm.ActiveControl.Index
            Else
                'No Active Control in Active Form
            End If
        Else
            'No Active Form
        End If
        lCOMformActiveControlIndex = lReturn
    End Function

    ''' <summary>
    ''' Empty string when there is no form or no active control.
    ''' </summary>
    Public Function sCOMformActiveControlName(ByRef oForm As VB6Form) As String
        Dim sReturn As String
        sReturn = ""
        If Not (oForm Is Nothing) Then
            If Not (oForm.ActiveControl Is Nothing) Then
                sReturn = oForm.ActiveControl.Name
            Else
                'No Active Control in Active Form
            End If
        Else
            'No Active Form
        End If
        sCOMformActiveControlName = sReturn
    End Function

    ''' <summary>
    ''' Empty string when there is no form or no active control; otherwise the control's Text.
    ''' </summary>
    Public Function sCOMformActiveControlText(ByRef oForm As VB6Form) As String
        Dim sReturn As String
        sReturn = ""
        If Not (oForm Is Nothing) Then
            If Not (oForm.ActiveControl Is Nothing) Then
                sReturn = oForm.ActiveControl.Text
            Else
                'No Active Control in Active Form
            End If
        Else
            'No Active Form
        End If
        sCOMformActiveControlText = sReturn
    End Function

    ''' <summary>
    ''' The Tag is passed through sCOMcstr before being returned; empty string when nothing has
    ''' focus.
    ''' </summary>
    Public Function sCOMscreenActiveControlTag() As String
        Dim sReturn As String
        sReturn = ""
        If Not (Screen6.ActiveControl Is Nothing) Then
            sReturn = lib_3libbase_clsBaseCOM_DefInstance.sCOMcstr(Screen6.ActiveControl.Tag)
        Else
            'No Active Control in Active Form
        End If
        sCOMscreenActiveControlTag = sReturn
    End Function

    Public Function sCOMscreenActiveFormName() As String
        Dim sReturn As String
        sReturn = ""
        If Not (Screen6.ActiveForm Is Nothing) Then
            sReturn = lib_3libbase_clsBaseCOM_DefInstance.sCOMcstr(Screen6.ActiveForm.Name)
        Else
            'No Active Form
        End If
        sCOMscreenActiveFormName = sReturn
    End Function

    Public Function sCOMscreenActiveFormTag() As String
        Dim sReturn As String
        sReturn = ""
        If Not (Screen6.ActiveForm Is Nothing) Then
            sReturn = lib_3libbase_clsBaseCOM_DefInstance.sCOMcstr(Screen6.ActiveForm.Tag)
        Else
            'No Active Form
        End If
        sCOMscreenActiveFormTag = sReturn
    End Function
    '
    '
    Public Sub COMlogAppEnd()
        ' Elapsed seconds run from tmStartDateTime, so COMlogAppStart must have been called first
        ' for the figure to mean anything.
        COMlogApp("====   Ended " & p_sLogAppID & _
                    "==== Elapsed seconds = " & lib_3libbase_clsBaseDATETIME_DefInstance.lDATETIMEdiffSeconds(tmStartDateTime, lib_3libbase_clsBaseDATETIME_DefInstance.tDATETIMEnow()), False)
    End Sub

    Public Sub COMlogAppStart()
        ' The start moment is stored before the start line is written, together with the cleaned
        ' command-line arguments.
        tmStartDateTime = lib_3libbase_clsBaseDATETIME_DefInstance.tDATETIMEnow()
        COMlogApp("==== Started " & p_sLogAppID & _
                    "==== " & lib_3libbase_clsLOGTERM_DefInstance.sLOGTERMcleanCommandArguments(Command), False)
    End Sub

    Public Function sCOMlogFileName() As String
        'returns the path and file specific to the file being used for logging.
        Dim sReturn As String
        sReturn = ""
        ' Lazy setup: an empty path makes COMlogAppInit choose the default file.
        If Len(smLogFile) < 1 Then
            Call COMlogAppInit()
        End If
        sReturn = smLogFile
        sCOMlogFileName = sReturn
    End Function

    Private Sub p_LogMessage(ByRef sFileName As String, ByRef sMessage As String)
        'sMessage returns the first line of sMessage
        'sFileText returns the rest of sMessage
        Dim lPos As Short
        Dim sFileText As String
        '
        sFileText = ""
        ' Example: "A" & vbLf & "B" & vbLf gives lPos 2, so "A" is written stamped and "B" & vbLf
        ' remains; in the loop lPos 2 equals the length, so "B" is written and the remainder
        ' empties. A vbCr before each vbLf stays at the line end. Because sMessage is ByRef, the
        ' caller's variable ends up holding the last line written.
        lPos = InStr(sMessage, vbLf)
        If lPos > 0 Then
            If lPos < Len(sMessage) Then
                sFileText = Mid(sMessage, lPos + 1)
            Else
                sFileText = ""
            End If
            If lPos > 1 Then
                sMessage = Left(sMessage, lPos - 1)
            Else
                sMessage = ""
            End If
        Else
            sFileText = ""
        End If
        ' Only the first line gets the date and time stamp.
        Call p_AppendMessageToFile(sFileName, sMessage, False)
        '
        DebugPrintLine6("3LOG.LOG: ", sMessage)
        '
        Do While Len(sFileText) > 0
            sMessage = sFileText
            lPos = InStr(sMessage, vbLf)
            If lPos > 0 Then
                If lPos < Len(sMessage) Then
                    sFileText = Mid(sMessage, lPos + 1)
                Else
                    sFileText = ""
                End If
                If lPos > 1 Then
                    sMessage = Left(sMessage, lPos - 1)
                Else
                    sMessage = ""
                End If
            Else
                sFileText = ""
            End If
            Call p_LogMessageContinues(sFileName, sMessage)
        Loop
    End Sub

    Private Sub p_LogMessageContinues(ByRef sFileName As String, ByRef sMessage As String)
        '
        On Error GoTo p_LogMessageContinuesError
        Call p_AppendMessageToFile(sFileName, sMessage, True)
        DebugPrintLine6("3LOG.LOG: ", sMessage)
        '
        Exit Sub
        '
p_LogMessageContinuesError:
        frmError.Warning("modShareCOM.p_LogMessageContinues", Err.Number, "Oops!")
        Exit Sub
    End Sub

    ''' <summary>
    ''' Each attempt opens the file in append mode, writes one line and closes it. There are at most
    ''' four attempts, with sleeps of 1000, 2000 and 3000 ms after the first three failures, so up
    ''' to six seconds pass before giving up.
    ''' </summary>
    Private Sub p_AppendMessageToFile(ByRef sFileName As String, ByRef sMessage As String, ByRef bContinues As Boolean)
        Dim bAppended As Boolean
        Dim bTryAgain As Boolean
        Dim lAttempts As Integer
        Dim sError As String
        Dim iFileNbr As Short
        '
        sError = ""
        'Initialize Retry System
        On Error GoTo p_AppendMessageToFileError
        bTryAgain = True
        lAttempts = 1
        Do While bTryAgain
            sError = ""
            ' Resume Next lets each step's Err.Number be checked in turn, so the failing step can
            ' be named in sError.
            On Error Resume Next
            iFileNbr = FreeFile6()
            If Err.Number = 0 Then
                'Open/Append
                FileOpen6(iFileNbr, sFileName, OpenMode.Append)
                If Err.Number = 0 Then
                    'Append
                    If bContinues Then
                        ' The 20 spaces match the width of the stamp: 8 for mm/dd/yy, 1 space, 8
                        ' for the time and 3 for " - ", so continuation text lines up with the
                        ' first line.
                        FilePrintLine6(iFileNbr, smLogApplication & "                    " & sMessage)
                    Else
                        FilePrintLine6(iFileNbr, smLogApplication & lib_3libbase_clsBaseDATE_DefInstance.sDATEformatSpecific(lib_3libbase_clsBaseDATE_DefInstance.qDATEnow(), "mm/dd/yy") & " " & TimeString & " - " & sMessage)
                    End If
                    If Err.Number = 0 Then
                        'Close
                        FileClose6(iFileNbr)
                        If Err.Number = 0 Then
                            bAppended = True
                            bTryAgain = False
                        Else
                            sError = "Could not close the log file"
                            ' The file is closed again after a failed step so the file number is
                            ' not left open before the next attempt.
                            FileClose6(iFileNbr)
                        End If
                    Else
                        sError = "Could not write to the log file"
                        FileClose6(iFileNbr)
                    End If
                Else
                    sError = "Could not open the log file"
                End If
            Else
                'Failed initialization
                sError = "Could not get a free file number"
            End If
            If bTryAgain Then
                If lAttempts < 4 Then
                    lib_3libbase_clsBaseCOM_DefInstance.COMsleep(1000 * lAttempts)
                    lAttempts = lAttempts + 1
                Else
                    bTryAgain = False
                End If
            End If
        Loop
        ' After the last failed attempt, control falls through into the handler, which reports the
        ' last step's error and the file name.
        If bAppended Then
            Exit Sub
        End If
        '
p_AppendMessageToFileError:
        If Len(sError) = 0 Then
            sError = Err.Description
        End If
        frmError.Warning("modShareCOM.p_AppendMessageToFile", Err.Number, sError & vbNewLine & "File Name: " & sFileName)
        ' Resume clears the error state before leaving.
        Resume p_AppendMessageToFileExit
p_AppendMessageToFileExit:
        Exit Sub
    End Sub

    ''' <summary>
    ''' A non-blank argument wins. Otherwise the INI "Log" entry is used, and if that is empty,
    ''' "3log.log" in the Windows directory named in the INI.
    ''' </summary>
    Public Sub COMlogAppInit(Optional ByRef sFileName As String = "")
        If Len(Trim(sFileName)) <> 0 Then
            smLogFile = sFileName
        Else
            smLogFile = lib_3libbase_clsBaseINI_DefInstance.sINIsysGetFile("Log", False)
            If Len(smLogFile) < 1 Then
                smLogFile = lib_3libbase_clsBaseFILE_DefInstance.sCOMfileAddPath(lib_3libbase_clsBaseINI_DefInstance.sINIsysGetDirectory(lib_3enum10_clsINIconst_DefInstance.sgINIDIR_WINDOWS(), False, False), "3log.log", "\", False)
            End If
        End If
        If lib_3libbase_clsBaseCONST_DefInstance.bgBASE_IS_DOT_NET() Then
            ' The prefix is the exe name padded or cut to 8 characters plus ": ". For example,
            ' "App" becomes "app     : " (10 characters), lower case under the .NET flag and upper
            ' case otherwise.
            smLogApplication = LCase(Left(lib_3libbase_clsBaseCOM_DefInstance.sCOMappExeName() & "        ", 8)) & ": "
        Else
            smLogApplication = UCase(Left(lib_3libbase_clsBaseCOM_DefInstance.sCOMappExeName() & "        ", 8)) & ": "
        End If
    End Sub

    Private Function p_sLogAppID() As String
        Dim sAppName As String
        sAppName = ""
        If lib_3libbase_clsBaseCONST_DefInstance.bgBASE_IS_WINGSPAN_ONLY() Then
            ' Only the first occurrence of the prefix in the title is replaced.
            sAppName = Replace(My.Application.Info.Title, "E4W ", "N Series ", 1, 1)
        Else
            sAppName = My.Application.Info.Title
        End If
        ' Padded with 40 spaces and then cut to exactly 40 characters, so the start and end lines
        ' align whatever the title length.
        p_sLogAppID = Left(sAppName & " (" & lib_3libbase_clsBaseCOM_DefInstance.sCOMappExeName() & ".exe " & _
                    CStr(App6.Major) & "." & _
                    CStr(App6.Minor) & "." & _
                    CStr(App6.Revision) & ")" & _
            Space(40), 40)
    End Function

    Private Sub p_Update3appsCatalogEntry(ByRef sCatalogDirectory As String, ByRef sEntryNameInINI As String, ByRef sSetupFileINI As String)
        Dim lPos As Integer
        Dim sFile As String
        '
        On Error GoTo p_Update3appsCatalogEntryError
        '
        sFile = ""
        ' The Catalog entry is read from the setup INI, with an empty default when it is absent.
        sFile = lib_3libbase_clsBaseINI_DefInstance.sINIgenReadString("Catalog", sEntryNameInINI, sSetupFileINI, "")
        ' Example: "C:\X\Catalog\a\b.cat" gives lPos 5 (matched case-insensitively). Mid from 14
        ' skips the 9 characters of "\Catalog\" and keeps "a\b.cat", which is then rebased onto
        ' sCatalogDirectory.
        lPos = InStr(1, sFile, "\Catalog\", CompareMethod.Text)
        '
        If lPos Then
            'assume rightSide is lPos + 9...add back in
            sFile = lib_3libbase_clsBaseFILE_DefInstance.sCOMfileAddPath(sCatalogDirectory, Mid(sFile, lPos + 9), "\", False)
        Else
            'Just save filename
            sFile = lib_3libbase_clsBaseFILE_DefInstance.sCOMfileAddPath(sCatalogDirectory, sFile, "\", False)
        End If
        '
        If lib_3libbase_clsBaseFILE_DefInstance.bCOMfileExists(sFile) Then
            'Save
            lib_3libbase_clsBaseINI_DefInstance.INIsysWriteString("Files", sEntryNameInINI, sFile)
        Else
            'Remove
            lib_3libbase_clsBaseINI_DefInstance.INIsysDeleteString("Files", sEntryNameInINI)
        End If
        ' The Files entry is written only if the rebuilt file exists, and is deleted otherwise, so
        ' the INI never points at a missing file.
        Exit Sub
        '
p_Update3appsCatalogEntryError:
        frmError.Warning("modShareCOM.p_Update3appsCatalogEntry", Err.Number, "Oops!")
        Exit Sub
    End Sub

    Public Sub COMexit( _
                    Optional ByVal bSkipEnd As Boolean = False _
                    )
        '
        On Error GoTo COMexitError
        Exit Sub
        '
COMexitError:
        ' The exception text goes to the log first, so it is recorded before the current process
        ' is killed.
        COMlogApp(Err.GetException().ToString(), False)
        Call System.Diagnostics.Process.GetCurrentProcess.Kill()
        frmError.Warning("COMexit", Err.Number, "Unable to exit the current process.")
        Exit Sub
    End Sub

    ''' <summary>
    ''' Sizing, standard colours and custom prompts run in that order; an error in any step skips
    ''' the rest and shows a warning.
    ''' </summary>
    Public Sub COMformCatapult(ByRef frm As Object, Optional ByVal lSize As egCOM_SCREEN_SIZE = egCOM_SCREEN_SIZE.egSCREEN_SIZE_NONE, Optional ByVal sScreenID As String = "", Optional ByVal bAutoSizeLabels As Boolean = True)
        '
        On Error GoTo COMformCatapultError
        '
        Call COMformSize(frm, lSize, sScreenID)
        '
        Call COMcolorSetForm(frm, egCOM_COLOR.egCOM_COLOR_STANDARD)
        '
        Call COMcustomPromptForm(frm, bAutoSizeLabels)
        '
        Exit Sub
        '
COMformCatapultError:
        frmError.Warning("modShareCOM.COMformCatapult", Err.Number, "Oops!")
        Exit Sub
    End Sub
End Module
