' Turns custom-prompt IDs into display text, swaps custom words into free text, and places and
' sizes forms on the screen. The prompt functions share the module table tmCustomPrompt and its
' flags. sCOMcustomPrompt and sCOMcustomPromptGSub fill the table through p_bCustomPromptInit on
' first use. sCOMcustomPromptReplace does not, so it depends on one of those having run first. The
' form routines share tmScreen and the saved center point: COMformMark records a form's center,
' COMformOnMark centers another form on it, and both build tmScreen through p_FormInit the first
' time.
Option Strict Off
Option Explicit On

Imports CodeArchitects.VB6Library

Partial Module modShareCOM

    ''' <summary>
    ''' Finds the prompt by a linear search of tmCustomPrompt on lResourceID, picks the long or
    ''' short standard text, and passes it through p_sCustomPromptByLabel. An unknown ID returns "#"
    ''' plus the number, so ID 7 gives "#7", and a warning is logged. If initialization fails, the
    ''' result is an empty string.
    ''' </summary>
    Function sCOMcustomPrompt(ByVal lCustomPromptID As lib_3enum10.egCOM_CUSTOM_PROMPT, Optional ByVal bShortPrompt As Boolean = False) As String
        Dim lIndex As Integer
        Dim sCustomPrompt As String
        sCustomPrompt = ""
        Try
            sCOMcustomPrompt = ""
            If Not bmCustomPromptInitialized Then
                If Not p_bCustomPromptInit() Then
                    Exit Function
                End If
            End If
            ' After Exit For, lIndex keeps the matching slot. If the loop runs to the end, lIndex
            ' finishes at UBound6 + 1, and the test below relies on that.
            For lIndex = 0 To UBound6(tmCustomPrompt, 1)
                If lCustomPromptID = tmCustomPrompt(lIndex).lResourceID Then
                    If bShortPrompt Then
                        sCustomPrompt = tmCustomPrompt(lIndex).sStandardShortPrompt
                    Else
                        sCustomPrompt = tmCustomPrompt(lIndex).sStandardPrompt
                    End If
                    Exit For
                End If
            Next lIndex
            If lIndex > UBound6(tmCustomPrompt, 1) Then
                sCOMcustomPrompt = "#" & CStr(lCustomPromptID)
                Call frmError.Warning("sCOMcustomPrompt", -1, "No matching prompt found for ID " & CStr(lCustomPromptID) & ". Using '" & sCOMcustomPrompt & "'.")
            Else
                sCOMcustomPrompt = p_sCustomPromptByLabel(lCustomPromptID, sCustomPrompt)
            End If
        Catch ex As Exception
            Call frmError.Warning("modShareCOM.sCOMcustomPrompt", Err.Number, "Oops!")
        End Try
    End Function

    ''' <summary>
    ''' Replaces whole-word matches of each replaced entry's search terms with that entry's
    ''' replacement terms. The input comes back unchanged when custom prompts are not in use, when
    ''' it is empty, or when nothing matched.
    ''' </summary>
    Function sCOMcustomPromptGSub(ByVal sString As String, Optional ByVal bIgnoreCase As Boolean = False) As String
        Dim sSearchStrings() As String
        Dim sReplaceStrings() As String
        Dim lLocation As Integer
        Dim lSubIndex As Integer
        Dim lResourceIndex As Integer
        Dim bWordsReplaced As Boolean
        Dim hlCompare As Integer
        Try
            sCOMcustomPromptGSub = sString
            If Not bmCustomPromptInitialized Then
                If Not p_bCustomPromptInit() Then
                    Exit Function
                End If
            End If
            If Not bmCustomPromptsInUse Then
                Exit Function
            End If
            If Len6(sString) > 0 Then
                ' Wrapping the text in pipes puts a delimiter before the first character and after
                ' the last. A match at either end then passes the boundary checks, and Mid never
                ' reads position 0; the pipes are stripped again at the end.
                sString = "|" & sString & "|"
                If bIgnoreCase Then
                    hlCompare = vbTextCompare
                Else
                    hlCompare = vbBinaryCompare
                End If
                For lResourceIndex = 0 To UBound6(tmCustomPrompt, 1)
                    If tmCustomPrompt(lResourceIndex).bReplaced Then
                        ' Only elements from index 1 upward are searched, so any text before the
                        ' first pipe in sIDString is ignored.
                        sSearchStrings = Split6(tmCustomPrompt(lResourceIndex).sIDString, "|", -1, hlCompare)
                        sReplaceStrings = Split6(tmCustomPrompt(lResourceIndex).sReplaceString, "|", -1, hlCompare)
                        For lSubIndex = 1 To UBound6(sSearchStrings, 1)
                            If Len6(sSearchStrings(lSubIndex)) <> 0 Then
                                lLocation = 0
                                Do
                                    ' Each search restarts just past the previous match or
                                    ' replacement, so replacement text is not scanned again for
                                    ' the same term.
                                    lLocation = InStr(lLocation + 1, sString, sSearchStrings(lSubIndex), hlCompare)
                                    If lLocation > 0 Then
                                        ' A hit counts only when the characters on both sides come
                                        ' from this punctuation-and-space set. For example,
                                        ' "Store" inside "|Stores|" is skipped because the
                                        ' following "s" is not in the set.
                                        If InStr(1, " ."",_|()`'~!@#$%^&*+=-*/\?><:", Mid(sString, lLocation - 1, 1), hlCompare) Then
                                            If InStr(1, " ."",_|()`'~!@#$%^&*+=-*/\?><:", Mid(sString, lLocation + Len6(sSearchStrings(lSubIndex)), 1), hlCompare) Then
                                                ' When sReplaceString has fewer terms than
                                                ' sIDString, every extra search term falls back to
                                                ' replacement 1. With sIDString "|Store|Shop" and
                                                ' sReplaceString "|Branch", both words become
                                                ' "Branch".
                                                If UBound6(sReplaceStrings, 1) < lSubIndex Then
                                                    ' Replace with a start position returns only the
                                                    ' text from lLocation on, with one substitution
                                                    ' made. The untouched prefix is prepended to rebuild
                                                    ' the whole string.
                                                    sString = Left(sString, lLocation - 1) & Replace(sString, sSearchStrings(lSubIndex), sReplaceStrings(1), lLocation, 1, hlCompare)
                                                    lLocation = lLocation + Len6(sReplaceStrings(1))
                                                Else
                                                    sString = Left(sString, lLocation - 1) & Replace(sString, sSearchStrings(lSubIndex), sReplaceStrings(lSubIndex), lLocation, 1, hlCompare)
                                                    lLocation = lLocation + Len6(sReplaceStrings(lSubIndex))
                                                End If
                                                bWordsReplaced = True
                                            End If
                                        End If
                                    End If
                                Loop While lLocation <> 0
                            End If
                        Next lSubIndex
                    End If
                Next lResourceIndex
            End If
            ' The padded working copy is returned only when a word was replaced; otherwise the
            ' caller gets the original argument set at the start.
            If bWordsReplaced Then
                sCOMcustomPromptGSub = Mid(sString, 2, Len6(sString) - 2)
            End If
        Catch ex As Exception
            Call frmError.Warning("modShareCOM.sCOMcustomPromptGSub", Err.Number, "Oops!")
        End Try
    End Function

    ''' <summary>
    ''' For each replaced entry, asks p_sCustomPromptByLabel to rewrite the whole string. The first
    ''' result that is non-empty and differs from the input is returned, so table order decides
    ''' which entry wins. The bReplaced flags come from initialization this function does not
    ''' trigger.
    ''' </summary>
    Function sCOMcustomPromptReplace(ByVal sString As String) As String
        Dim lIndex As Integer
        Dim sCustomPrompt As String
        sCustomPrompt = ""
        Try
            sCOMcustomPromptReplace = sString
            If Len6(sString) > 0 Then
                For lIndex = 0 To UBound6(tmCustomPrompt, 1)
                    If tmCustomPrompt(lIndex).bReplaced Then
                        sCustomPrompt = p_sCustomPromptByLabel(tmCustomPrompt(lIndex).lResourceID, sString)
                        If Len6(sCustomPrompt) > 0 Then
                            If sString <> sCustomPrompt Then
                                sCOMcustomPromptReplace = sCustomPrompt
                                Exit Function
                            End If
                        End If
                    End If
                Next lIndex
            End If
        Catch ex As Exception
            Call frmError.Warning("modShareCOM.sCOMcustomPromptReplace", Err.Number, "Oops!")
        End Try
    End Function

    ''' <summary>
    ''' Returns the slot holding lCustomPromptID, or -1 when no slot matches. The special ID -1
    ''' always maps to slot 0.
    ''' </summary>
    Private Function p_lCustomPromptArrayIndex(ByVal lCustomPromptID As lib_3enum10.egCOM_CUSTOM_PROMPT) As Integer
        Dim lIndex As Integer
        Try
            p_lCustomPromptArrayIndex = -1
            If lCustomPromptID = -1 Then
                p_lCustomPromptArrayIndex = 0
                Exit Function
            End If
            For lIndex = 0 To UBound6(tmCustomPrompt, 1)
                If tmCustomPrompt(lIndex).lResourceID = lCustomPromptID Then
                    p_lCustomPromptArrayIndex = lIndex
                    Exit For
                End If
            Next lIndex
        Catch ex As Exception
            Call frmError.Warning("modShareCOM.p_lCustomPromptArrayIndex", Err.Number, "Oops!")
        End Try
    End Function


    ''' <summary>
    ''' Counts non-overlapping, case-sensitive occurrences, because each search resumes after the
    ''' whole match. "aaaa" with "aa" gives 2. An empty substring gives 0.
    ''' </summary>
    Public Function lCOMstringCountOccurance(ByRef sString As String, ByRef sSubString As String) As Integer
        Dim lSubStringLen As Integer
        Dim lOccurance As Integer
        Dim lIndex As Integer
        Const hlCompare As CompareMethod = vbBinaryCompare
        Try
            lCOMstringCountOccurance = 0
            lSubStringLen = Len6(sSubString)
            If lSubStringLen > 0 Then
                lIndex = InStr(sString, sSubString, hlCompare)
                ' Integer used as a Boolean: any non-zero position means a match was found.
                If lIndex Then
                    lOccurance = 0
                    Do While lIndex
                        lOccurance = lOccurance + 1
                        lIndex = lIndex + lSubStringLen
                        lIndex = InStr(lIndex, sString, sSubString, hlCompare)
                    Loop
                    lCOMstringCountOccurance = lOccurance
                End If
            End If
        Catch ex As Exception
            Call frmError.Warning("lCOMstringCountOccurance", Err.Number, "Oops!")
        End Try
    End Function


    ''' <summary>
    ''' Copies the control's font onto the form, then measures the pixel extent of "1" with GDI on
    ''' the form's device context. The pixel height is multiplied by Screen6.TwipsPerPixelX, and the
    ''' form's font stays changed afterwards.
    ''' </summary>
    Public Function lCOMtextHeight(ByRef frm As VB6Form, ByRef ctl As Object) As Integer
        Dim j As Integer
        Dim hDisplay As Integer
        Dim hResult As Integer
        Dim tTextSize As lib_3enum10.SIZEAPI
        frm.FontBold = ctl.FontBold
        frm.FontItalic = ctl.FontItalic
        frm.FontName = ctl.FontName
        frm.FontSize = ctl.FontSize
        j = frm.hWnd
        ' The device context obtained here is handed back with ReleaseDC right after the
        ' measurement.
        hDisplay = VisualBasic6_Support.lib_3enum10_clsNativeMethodsUser32_DefInstance.GetDC(j)
        hResult = VisualBasic6_Support.lib_3enum10_clsNativeMethodsGdi32_DefInstance.GetTextExtentPoint32(hDisplay, "1", 1, tTextSize)
        hResult = VisualBasic6_Support.lib_3enum10_clsNativeMethodsUser32_DefInstance.ReleaseDC(j, hDisplay)
        lCOMtextHeight = tTextSize.Y * VisualBasic6_Support.Screen6.TwipsPerPixelX
    End Function

    ''' <summary>
    ''' One-time setup of the custom-prompt table. Demonstration screen overrides are read from
    ''' preferences only in the IDE or when bgForBill is set. Each override that is set is logged
    ''' and turns on both in-use flags. The initialized flag is set last, so an exception leaves it
    ''' False and the next call tries again.
    ''' </summary>
    Private Function p_bCustomPromptInit() As Boolean
        Dim sCustomPromptName As String
        Try
            If bmCustomPromptInitialized Then
                p_bCustomPromptInit = True
                Exit Function
            End If
            p_bCustomPromptInit = False
            bmCustomPromptsInUse = False
            bmCustomScreenInUse = False
            If bgInIDE Or bgForBill Then
                'If we're running from the Basic IDE or bgForBill is set,
                'enable the testing of custom prompts..
                bmCustomPromptLogChanges = VisualBasic6_Support.lib_3libbase_clsBaseINI_DefInstance.bINIsysGetPreference("CustomPromptLogChanges", False)
                'Now, test for a custom screen font name, font size, field
                'appearance and border style..
                smCustomScreenFontName = VisualBasic6_Support.lib_3libbase_clsBaseINI_DefInstance.sINIsysGetPreference("CustomScreenFontName", "")
                ' Any non-empty font name counts as an override.
                If Len6(smCustomScreenFontName) Then
                    sCustomPromptName = "Custom Screen Font Name for Demonstration Only = " & smCustomScreenFontName
                    Call COMlogApp(sCustomPromptName, False)
                    bmCustomPromptsInUse = True
                    bmCustomScreenInUse = True
                End If
                ' Any non-zero converted size counts as an override.
                fmCustomScreenFontSize = VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.dCOMcdbl(VisualBasic6_Support.lib_3libbase_clsBaseINI_DefInstance.sINIsysGetPreference("CustomScreenFontSize", ""))
                If fmCustomScreenFontSize Then
                    sCustomPromptName = "Custom Screen Font Size for Demonstration Only = " & fmCustomScreenFontSize
                    Call COMlogApp(sCustomPromptName, False)
                    bmCustomPromptsInUse = True
                    bmCustomScreenInUse = True
                End If
                ' -1 is the "not configured" value for appearance and border style.
                lmCustomScreenFieldAppearance = VisualBasic6_Support.lib_3libbase_clsBaseINI_DefInstance.lINIsysGetPreference("CustomScreenFieldAppearance", -1)
                If lmCustomScreenFieldAppearance <> -1 Then
                    sCustomPromptName = "Custom Screen Field Appearance for Demonstration Only = " & lmCustomScreenFieldAppearance
                    Call COMlogApp(sCustomPromptName, False)
                    bmCustomPromptsInUse = True
                    bmCustomScreenInUse = True
                End If
                lmCustomScreenFieldBorderStyle = VisualBasic6_Support.lib_3libbase_clsBaseINI_DefInstance.lINIsysGetPreference("CustomScreenFieldBorderStyle", -1)
                If lmCustomScreenFieldBorderStyle <> -1 Then
                    sCustomPromptName = "Custom Screen Field Border Style for Demonstration Only = " & lmCustomScreenFieldBorderStyle
                    Call COMlogApp(sCustomPromptName, False)
                    bmCustomPromptsInUse = True
                    bmCustomScreenInUse = True
                End If
            Else
                'otherwise, totally disable this feature..
                bmCustomPromptLogChanges = False
                ' These match the "not configured" values tested above, so code reading them sees
                ' no override.
                smCustomScreenFontName = ""
                fmCustomScreenFontSize = 0
                lmCustomScreenFieldAppearance = -1
                lmCustomScreenFieldBorderStyle = -1
            End If
            ' Fills fixed slots 0 to 4 with ID, preference key, long prompt and short prompt.
            ' sCOMcustomPromptGSub and sCOMcustomPromptReplace walk the slots in this order, so
            ' earlier entries are applied first.
            Call p_CustomPromptConfigure(tmCustomPrompt(0), lib_3enum10.egCOM_CUSTOM_PROMPT.CUSTOM_PROMPT_STORE, VisualBasic6_Support.lib_3enum10_clsCOMconst_DefInstance.sgCOM_CUSTOM_PROMPT_INI_STORE(), "Store", "St")
            Call p_CustomPromptConfigure(tmCustomPrompt(1), lib_3enum10.egCOM_CUSTOM_PROMPT.CUSTOM_PROMPT_CLERK, VisualBasic6_Support.lib_3enum10_clsCOMconst_DefInstance.sgCOM_CUSTOM_PROMPT_INI_CLERK(), "Clerk", "Clk")
            Call p_CustomPromptConfigure(tmCustomPrompt(2), lib_3enum10.egCOM_CUSTOM_PROMPT.CUSTOM_PROMPT_CLASS, VisualBasic6_Support.lib_3enum10_clsCOMconst_DefInstance.sgCOM_CUSTOM_PROMPT_INI_CLASS(), "Class", "Cls")
            Call p_CustomPromptConfigure(tmCustomPrompt(3), lib_3enum10.egCOM_CUSTOM_PROMPT.CUSTOM_PROMPT_FINELINE, VisualBasic6_Support.lib_3enum10_clsCOMconst_DefInstance.sgCOM_CUSTOM_PROMPT_INI_FINELINE(), "Fineline", "F/L")
            Call p_CustomPromptConfigure(tmCustomPrompt(4), lib_3enum10.egCOM_CUSTOM_PROMPT.CUSTOM_PROMPT_ITEM, VisualBasic6_Support.lib_3enum10_clsCOMconst_DefInstance.sgCOM_CUSTOM_PROMPT_INI_ITEM_SKU(), "Item (SKU)", "SKU")
            bmCustomPromptInitialized = True
            p_bCustomPromptInit = True
        Catch ex As Exception
            Call frmError.Warning("modShareCOM.p_bCustomPromptInit", Err.Number, "Oops!")
        End Try
    End Function


    ''' <summary>
    ''' Centers a form on the point saved by COMformMark. The left edge is center minus half the
    ''' width: center 6000 and width 4000 give left 4000. Unless bOverrideScreenChecks is set, a
    ''' form running past Screen6's right or bottom edge is pulled back. With a 9000-wide screen,
    ''' center 8000 gives 6000, which is then moved to 5000. Negative positions are always clamped
    ''' to 0.
    ''' </summary>
    Public Sub COMformOnMark(ByRef frm As VB6Form, Optional ByVal bOverrideScreenChecks As Boolean = False)
        Dim lFormHeight As Integer
        Dim lFormLeft As Integer
        Dim lFormTop As Integer
        Dim lFormWidth As Integer
        ' A zero right edge is the marker that tmScreen has not been built yet.
        If tmScreen.Right = 0 Then
            'not initialized
            Call p_FormInit()
        End If
        ' Minimized or maximized forms are left where they are.
        If frm.WindowState <> FormWindowState.Normal Then
            Exit Sub
        End If
        lFormWidth = CInt(frm.Width)
        lFormLeft = CInt(lmCenterLeft - lFormWidth / 2)
        If Not bOverrideScreenChecks Then
            If VisualBasic6_Support.Screen6.Width < lFormLeft + lFormWidth Then
                lFormLeft = CInt(VisualBasic6_Support.Screen6.Width - lFormWidth)
            End If
        End If
        If lFormLeft < 0 Then
            lFormLeft = 0
        End If
        lFormHeight = CInt(frm.Height)
        lFormTop = CInt(lmCenterTop - lFormHeight / 2)
        If Not bOverrideScreenChecks Then
            If VisualBasic6_Support.Screen6.Height < lFormTop + lFormHeight Then
                lFormTop = CInt(VisualBasic6_Support.Screen6.Height - lFormHeight)
            End If
        End If
        If lFormTop < 0 Then
            lFormTop = 0
        End If
        frm.Move(lFormLeft, lFormTop)
    End Sub


    ''' <summary>
    ''' Saves the form's center in twips for a later COMformOnMark. A minimized form is skipped so
    ''' its position is not recorded.
    ''' </summary>
    Public Sub COMformMark(ByRef frm As VB6Form)
        If tmScreen.Right = 0 Then
            'not initialized
            Call p_FormInit()
        End If
        If frm.WindowState = FormWindowState.Minimized Then
            'If minimized, bail..
            Exit Sub
        End If
        lmCenterTop = CInt(frm.Top + (frm.Height / 2))
        lmCenterLeft = CInt(frm.Left + (frm.Width / 2))
    End Sub


    ''' <summary>
    ''' Starts tmScreen at the full Screen6 size, then finds the taskbar window by its class name.
    ''' Its pixel rectangle is converted to twips and clipped to the screen, and the docked side is
    ''' cut out of tmScreen.
    ''' </summary>
    Private Sub p_FormInit()
        Dim lTaskBar As Integer
        Dim lResult As Integer
        On Error GoTo ErrHandler
        With tmScreen
            .Top = 0
            .Left = 0
            .Right = CInt(VisualBasic6_Support.Screen6.Width)
            .Bottom = CInt(VisualBasic6_Support.Screen6.Height)
        End With

        ' A zero handle means no taskbar was found, and tmScreen stays at full screen.
        lTaskBar = VisualBasic6_Support.lib_3enum10_clsNativeMethodsUser32_DefInstance.FindWindow("Shell_TrayWnd", vbNullString)
        If lTaskBar Then
            bmTaskBar = True
            lResult = VisualBasic6_Support.lib_3enum10_clsNativeMethodsUser32_DefInstance.GetWindowRect(lTaskBar, tmTaskbar)
            tmTaskbar.Top = CInt(tmTaskbar.Top * VisualBasic6_Support.Screen6.TwipsPerPixelY)
            tmTaskbar.Left = CInt(tmTaskbar.Left * VisualBasic6_Support.Screen6.TwipsPerPixelX)
            tmTaskbar.Right = CInt(tmTaskbar.Right * VisualBasic6_Support.Screen6.TwipsPerPixelX)
            tmTaskbar.Bottom = CInt(tmTaskbar.Bottom * VisualBasic6_Support.Screen6.TwipsPerPixelY)
            'make sure taskbar is within the screen
            If tmTaskbar.Top < tmScreen.Top Then tmTaskbar.Top = tmScreen.Top
            If tmTaskbar.Left < tmScreen.Left Then tmTaskbar.Left = tmScreen.Left
            If tmTaskbar.Right > tmScreen.Right Then tmTaskbar.Right = tmScreen.Right
            If tmTaskbar.Bottom > tmScreen.Bottom Then tmTaskbar.Bottom = tmScreen.Bottom
            ' Dock side is inferred from the clipped rectangle. A non-zero top means bottom
            ' docking. Top 0 with a non-zero left means right docking. Top 0 and left 0 spanning
            ' the full width means top docking; otherwise it is left docking. For a 768-pixel-high
            ' screen at 15 twips per pixel with the bar starting at pixel 728, Top is 10920, so
            ' Bottom becomes 10919.
            If tmTaskbar.Top = 0 Then
                If tmTaskbar.Left = 0 Then
                    If tmTaskbar.Right = tmScreen.Right Then
                        tmScreen.Top = tmTaskbar.Bottom + 1
                    Else
                        'vertical docking on the left
                        tmScreen.Left = tmTaskbar.Right + 1
                    End If
                Else
                    'vertical docking on the right
                    tmScreen.Right = tmTaskbar.Left - 1
                End If
            Else
                'horizontal docking on the bottom
                tmScreen.Bottom = tmTaskbar.Top - 1
            End If
        Else
            'no taskbar
            bmTaskBar = False
        End If
        Exit Sub
ErrHandler:
        Call frmError.Warning("COM.p_FormInit", Err.Number, "Problem initializing form processing.")
        ' Execution continues after the failing statement, so one failed API call does not abandon
        ' the rest of the setup.
        Resume Next 'just ignore
    End Sub


    ''' <summary>
    ''' Sizes a form to the preset lSize and then centers it. The client area comes from
    ''' p_lFormWidthInTwips and p_lFormHeightInTwips for the current screen. Non-client height is
    ''' added on top: measured as Height - ScaleHeight - lBorderDelta for twip-scaled forms with a
    ''' known border, otherwise a fixed 105.
    ''' </summary>
    Private Sub p_FormSize(ByRef lSize As lib_3enum10.egCOM_SCREEN_SIZE, ByRef frm As VB6Form)
        Dim lBorderDelta As Integer
        Dim lFrameHeight As Integer
        Dim lTextHeight As Integer
        Dim lFrameWidth As Integer
        Dim lHappyScaleX As Integer
        Dim lHappyScaleY As Integer
        Try
            lHappyScaleX = CInt(VisualBasic6_Support.Screen6.TwipsPerPixelX)
            lHappyScaleY = CInt(VisualBasic6_Support.Screen6.TwipsPerPixelY)
            Select Case True
            Case TypeOf frm Is VB6MdiForm
                lBorderDelta = 405 'was 585
                lTextHeight = 105
            Case Else
                With frm
                    Select Case .BorderStyle
                    Case VBRUN.FormBorderStyleConstants.vbFixedSingle, VBRUN.FormBorderStyleConstants.vbFixedDouble
                        lBorderDelta = 375 '15 pixels
                    Case VBRUN.FormBorderStyleConstants.vbSizable
                        lBorderDelta = 405
                    Case VBRUN.FormBorderStyleConstants.vbFixedToolWindow
                        lBorderDelta = 330  '11 pixels
                    Case VBRUN.FormBorderStyleConstants.vbSizableToolWindow
                        lBorderDelta = 360  '12 pixels
                    Case Else
                        lBorderDelta = 0
                    End Select
                    ' ScaleMode 1 is twips, so Height and ScaleHeight share units and can be
                    ' subtracted.
                    If .ScaleMode = 1 And lBorderDelta > 0 Then
                        'form is using twips
                        lTextHeight = CInt(VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.lCOMclngFromSng(.Height) - VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.lCOMclngFromSng(.ScaleHeight) - lBorderDelta)
                    Else
                        lTextHeight = 105
                    End If
                End With
            End Select
            lFrameWidth = p_lFormWidthInTwips(lSize, CInt(VisualBasic6_Support.Screen6.Width))
            lFrameHeight = p_lFormHeightInTwips(lSize, CInt(VisualBasic6_Support.Screen6.Height))
            ' The optional scale uses integer division. A width of 9000 with a numerator half the
            ' denominator becomes 4500. A numerator of 0 means no scaling.
            If lgCOMscaleNumerator <> 0 Then
                lFrameWidth = lFrameWidth * lgCOMscaleNumerator \ VisualBasic6_Support.lib_3enum10_clsCOMconst_DefInstance.lgCOM_SCALE_DENOMINATOR()
                lFrameHeight = lFrameHeight * lgCOMscaleNumerator \ VisualBasic6_Support.lib_3enum10_clsCOMconst_DefInstance.lgCOM_SCALE_DENOMINATOR()
            End If
            lFrameHeight = lFrameHeight + lTextHeight
            ' The form is set back to Normal first so the new Width and Height apply to its normal
            ' bounds.
            If frm.WindowState <> FormWindowState.Normal Then
                frm.WindowState = FormWindowState.Normal
            End If
            frm.Width = lFrameWidth
            frm.Height = lFrameHeight
            If TypeOf frm Is VB6MdiForm Then
                Call COMformCenterMDI(frm, False)
            Else
                Call COMformCenter(frm)
            End If
        Catch ex As Exception
            Call frmError.Warning("COM.p_FormSize", Err.Number, "Oops!")
        End Try
    End Sub

    ''' <summary>
    ''' Pipeline: custom-word substitution, then COMstringReplacePOSwithOE, then pipes turned into
    ''' "?", then display formatting. Pipe replacement comes after substitution, so pipes in the
    ''' input still act as word delimiters during it. On an exception, the original text is
    ''' returned.
    ''' </summary>
    Function sCOMstringFixPromptOrTitle(ByVal sPromptOrTitle As String) As String
        Try
            sCOMstringFixPromptOrTitle = sPromptOrTitle
            sPromptOrTitle = sCOMcustomPromptGSub(sPromptOrTitle)
            Call COMstringReplacePOSwithOE(sPromptOrTitle)
            Call VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.COMstringGSub("|", "?", sPromptOrTitle)
            sPromptOrTitle = VisualBasic6_Support.lib_3libbase_clsFORMAT_DefInstance.sCOMformatMsgForDisplayStores(sPromptOrTitle)
            sCOMstringFixPromptOrTitle = sPromptOrTitle
        Catch ex As Exception
            Call frmError.Warning("sCOMstringFixPromptOrTitle", Err.Number, "Oops!")
        End Try
    End Function


    ''' <summary>
    ''' Trims the name and replaces each of the nine characters Windows forbids in file names with
    ''' "_". The doubled quote in the literal stands for one quote character. "a:b?.txt" becomes
    ''' "a_b_.txt".
    ''' </summary>
    Function sCOMstringFixForFileName(ByRef sString As String) As String
        Dim lIndex As Integer
        Dim lLen As Integer
        Try
            sCOMstringFixForFileName = Trim(sString)
            lLen = Len6("\/:*?""<>|")
            For lIndex = 1 To lLen
                ' The test looks at the untrimmed argument while the edit applies to the trimmed
                ' copy. This gives the same result because trimming removes only spaces.
                If InStr(sString, Mid$("\/:*?""<>|", lIndex, 1)) Then
                    sCOMstringFixForFileName = Replace(sCOMstringFixForFileName, Mid$("\/:*?""<>|", lIndex, 1), "_")
                End If
            Next lIndex
        Catch ex As Exception
            Call frmError.Warning("sCOMstringFixForFileName", Err.Number, "Oops!")
        End Try
    End Function

    ''' <summary>
    ''' Returns segment nSegment from smSegment when it lies between 1 and lmSegmentsUsed. Any other
    ''' value, including 0, returns an empty string.
    ''' </summary>
    Function sCOMstringSegmentGet(ByRef nSegment As Short) As String
        'NOTE: 20051202: Moved entire procedure from PrintMGRP
        Dim sReturn As String
        sReturn = ""
        If nSegment >= 1 And nSegment <= lmSegmentsUsed Then
            sReturn = smSegment(nSegment)
        End If
        sCOMstringSegmentGet = sReturn
    End Function
End Module
