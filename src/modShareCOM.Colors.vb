' Chooses a color scheme string from the theme constants, from the touch flag, or from the system
' INI file. It splits that string into pipe-separated segments and stores the colors and texture
' bitmaps in module-level fields. The other routines mark labels as hot (clickable) or cold by
' rewriting each control's Tag as a color tag plus an optional "|tip" segment, and by setting its
' tooltip, pointer, underline and forecolor. The hot and cold routines pass the tip to each other
' through the Tag and the tooltip prefix. The field routines wrap the control routines, and
' COMcolorFieldHot reads lgColorHotField, so COMcolorLoad should run first.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports VB = Microsoft.VisualBasic

Imports CodeArchitects.VB6Library
Imports CodeArchitects.VB6Library.VB6Methods

Partial Module modShareCOM

    '---Variables that need updated in the dll share copy
    
    Public Sub COMcolorLoad()
        '----------------------------------------------
        '- Retrieve the available UX Color from the
        '- [Current] option in CATSYS.INI.
        '----------------------------------------------
        Dim bok As Short
        Dim sColorNum As String = ""
        On Error GoTo ERROR_HANDLER

        '------------------------
        'Determine the color ---
        '------------------------
        If VisualBasic6_Support.lib_3libbase_clsBaseCONST_DefInstance.bgBASE_IS_WINGSPAN_ONLY Then
            ' The Wingspan string has seven segments: the name, the theme backcolor twice, the
            ' warning color, the ribbon color and the hot color twice. Segments 8 to 10, which the
            ' texture loads below read, are not in it.
            sColorNum = "Wingspan|" & VisualBasic6_Support.lib_3libbase_clsBaseThemes_DefInstance.lTHEMEcolorBackcolor & "|" & VisualBasic6_Support.lib_3libbase_clsBaseThemes_DefInstance.lTHEMEcolorBackcolor & "|" & _
                            VisualBasic6_Support.lib_3libbase_clsBaseEDNCONST_DefInstance.lgEDN_FRM_COLOR_WARNING & "|" & VisualBasic6_Support.lib_3libbase_clsBaseThemes_DefInstance.lTHEMEcolorRibbonBackcolor & "|" & VisualBasic6_Support.lib_3libbase_clsBaseEDNCONST_DefInstance.lgEDN_FRM_COLOR_HOT & "|" & VisualBasic6_Support.lib_3libbase_clsBaseEDNCONST_DefInstance.lgEDN_FRM_COLOR_HOT
            bgCOMvisualFacelift = True

        ElseIf bgCOMtouchEnabled Then
            ' This touch branch leaves bgCOMvisualFacelift unchanged, unlike the other two
            ' branches.
            sColorNum = VisualBasic6_Support.lib_3enum10_clsCOMconst_DefInstance.sgCOM_COLORS2_SILVER_GLOSS

        Else
            bgCOMvisualFacelift = VisualBasic6_Support.lib_3libbase_clsBaseINI_DefInstance.bINIsysGetPreference("NewUX", False)

            If bgCOMvisualFacelift Then
                ' A CurrentNewUX value of 1 to 5 picks a preset, and 6 reads a custom scheme
                ' string from the Current key. A missing key reads as 1, and any other number also
                ' falls back to Silver Gloss.
                Select Case VisualBasic6_Support.lib_3libbase_clsBaseINI_DefInstance.lINIsysReadLong(VisualBasic6_Support.lib_3enum10_clsINIconst_DefInstance.sgSYSINI_COLORS, "CurrentNewUX", 1)
                    Case 1
                        sColorNum = VisualBasic6_Support.lib_3enum10_clsCOMconst_DefInstance.sgCOM_COLORS2_SILVER_GLOSS
                    Case 2
                        sColorNum = VisualBasic6_Support.lib_3enum10_clsCOMconst_DefInstance.sgCOM_COLORS2_SMOOTH_SLATE
                    Case 3
                        sColorNum = VisualBasic6_Support.lib_3enum10_clsCOMconst_DefInstance.sgCOM_COLORS2_BLUE_GLASS
                    Case 4
                        sColorNum = VisualBasic6_Support.lib_3enum10_clsCOMconst_DefInstance.sgCOM_COLORS2_AZURE_PLATEAU
                    Case 5
                        sColorNum = VisualBasic6_Support.lib_3enum10_clsCOMconst_DefInstance.sgCOM_COLORS2_COFFEE_CREAM
                    Case 6
                        sColorNum = VisualBasic6_Support.lib_3libbase_clsBaseINI_DefInstance.sINIsysReadString(VisualBasic6_Support.lib_3enum10_clsINIconst_DefInstance.sgSYSINI_COLORS, "Current", VisualBasic6_Support.lib_3enum10_clsCOMconst_DefInstance.sgCOM_COLORS2_SILVER_GLOSS)
                    Case Else '- Silver Gloss by default
                        sColorNum = VisualBasic6_Support.lib_3enum10_clsCOMconst_DefInstance.sgCOM_COLORS2_SILVER_GLOSS
                End Select
            Else
                ' Without the new UX, the Current key holds the full scheme string, and its
                ' default is the Windows scheme.
                sColorNum = VisualBasic6_Support.lib_3libbase_clsBaseINI_DefInstance.sINIsysReadString(VisualBasic6_Support.lib_3enum10_clsINIconst_DefInstance.sgSYSINI_COLORS, "Current", VisualBasic6_Support.lib_3enum10_clsCOMconst_DefInstance.sgCOM_COLORS1_WINDOWS)
            End If
        End If

        ' The segment calls below read from this parse, so no other parse may run between them.
        bok = iCOMstringSegmentParse(sColorNum)
        ' Val turns a missing or non-numeric segment into 0, and 0 selects the fallback below. A
        ' value beyond the Integer range makes CInt overflow, which jumps to the handler with the
        ' later fields not yet updated.
        lmColor1 = CInt(Val(sCOMstringSegmentGet(2)))
        If lmColor1 = 0 Then
            lmColor1 = -2147483633
        End If

        lmColor2 = CInt(Val(sCOMstringSegmentGet(3)))
        If lmColor2 = 0 Then
            lmColor2 = -2147483633
        End If

        ' Warning and hot-field colors fall back to the EDN form constants rather than to the
        ' fixed value used for the other three colors.
        lgColorWarn = CInt(Val(sCOMstringSegmentGet(4)))
        If lgColorWarn = 0 Then
            lgColorWarn = VisualBasic6_Support.lib_3libbase_clsBaseEDNCONST_DefInstance.lgEDN_FRM_COLOR_WARNING
        End If

        lgColorToolbar = CInt(Val(sCOMstringSegmentGet(5)))
        If lgColorToolbar = 0 Then
            lgColorToolbar = -2147483633
        End If

        lgColorHotField = CInt(Val(sCOMstringSegmentGet(6)))
        If lgColorHotField = 0 Then
            lgColorHotField = VisualBasic6_Support.lib_3libbase_clsBaseEDNCONST_DefInstance.lgEDN_FRM_COLOR_HOT
        End If

        '- Create the master background textures
        smTexture1 = p_sColorLoadBitmap("A" & sCOMstringSegmentGet(8), "")
        ' The "A" prefix loads the master texture for a segment.
        sgTextureBack = smTexture1

        smTexture2 = p_sColorLoadBitmap("A" & sCOMstringSegmentGet(9), "")
        sgTextureToolbar = p_sColorLoadBitmap("A" & sCOMstringSegmentGet(10), "")

        '- Create the master background tiles
        smTexture1Tile = p_sColorLoadBitmap("B" & sCOMstringSegmentGet(8), smTexture1)
        smTextureBackTile = smTexture1Tile

        smTexture2Tile = p_sColorLoadBitmap("B" & sCOMstringSegmentGet(9), smTexture2)
        smTextureToolbarTile = p_sColorLoadBitmap("B" & sCOMstringSegmentGet(10), sgTextureToolbar)

        '-----------------------------
        'Load Special Training Logo -
        '-----------------------------
        smTextureTraining = VisualBasic6_Support.lib_3libbase_clsBaseFILE_DefInstance.sCOMfileImage("TAxTrain.bmp")
        smTextureTrainingTile = VisualBasic6_Support.lib_3libbase_clsBaseFILE_DefInstance.sCOMfileImage("TBxTrain.bmp")

        smTextureOffline = VisualBasic6_Support.lib_3libbase_clsBaseFILE_DefInstance.sCOMfileImage("TAxOff.bmp")
        smTextureOfflineTile = VisualBasic6_Support.lib_3libbase_clsBaseFILE_DefInstance.sCOMfileImage("TBxOff.bmp")

        smTextureAlternate = VisualBasic6_Support.lib_3libbase_clsBaseFILE_DefInstance.sCOMfileImage("TAxAlt.bmp")
        smTextureAlternateTile = VisualBasic6_Support.lib_3libbase_clsBaseFILE_DefInstance.sCOMfileImage("TBxAlt.bmp")

        smTexturePPP = VisualBasic6_Support.lib_3libbase_clsBaseFILE_DefInstance.sCOMfileImage("TAxPPP.bmp")
        smTexturePPPTile = VisualBasic6_Support.lib_3libbase_clsBaseFILE_DefInstance.sCOMfileImage("TBxPPP.bmp")

        smTexturePosTraining = VisualBasic6_Support.lib_3libbase_clsBaseFILE_DefInstance.sCOMfileImage("TAxPOS-T.bmp")
        smTexturePosTrainingTile = VisualBasic6_Support.lib_3libbase_clsBaseFILE_DefInstance.sCOMfileImage("TBxPOS-T.bmp")


        smTextureArchiveManager = VisualBasic6_Support.lib_3libbase_clsBaseFILE_DefInstance.sCOMfileImage("TAxArc.bmp")
        smTextureArchiveManagerTile = VisualBasic6_Support.lib_3libbase_clsBaseFILE_DefInstance.sCOMfileImage("TBxArc.bmp")

        Exit Sub


' There is no Resume, so the routine ends here, and the fields assigned before the error keep
' their new values.
ERROR_HANDLER:
        frmError.Warning("modShareCOM.COMcolorLoad", Err.Number, "Oops!")

    End Sub

    ''' <summary>
    ''' Because ctl is late-bound, any control with ToolTipText, Tag and MousePointer works; a
    ''' missing property raises an error that the handler reports.
    ''' </summary>
    Public Sub COMcolorControlCold(ByRef ctl As Object)
        '----------------------------------------------
        '- IMPORTANT:  USE this call if you want to make
        '-            the color cold in a CCT
        '----------------------------------------------
        Dim s As String = ""
        Dim sTip As String = ""


        On Error GoTo ERROR_HANDLER

        With ctl

            '------------------------------
            '- Is there an extended prompt
            '------------------------------
            sTip = .ToolTipText

            ' This default tip is what COMcolorControlHot sets when it has no text, so it is
            ' dropped rather than stored as a real tip.
            If sTip = smHotFieldTooltipDefault Then
                sTip = ""

            Else
                ' An empty tooltip means the tip may still sit in segment 2 of a tag written
                ' earlier, as "HOT|tip".
                If Len6(sTip) < 1 Then
                    s = .Tag
                    iCOMstringSegmentParse(s)
                    sTip = sCOMstringSegmentGet(2)
                End If

                ' The prefix is removed from the tip so that only the bare text is stored.
                ' COMcolorControlHot adds the prefix again, and without this step the prefix would
                ' be stored and then doubled.
                VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.COMstringGSub(smHotFieldTooltipPrefix, "", sTip)
            End If

            ' With Option Strict Off, a nonzero length counts as True.
            If Len6(sTip) Then
                s = VisualBasic6_Support.lib_3enum10_clsCOMconst_DefInstance.sgCOM_COLOR_TAG_COLD & "|" & sTip
            Else
                s = VisualBasic6_Support.lib_3enum10_clsCOMconst_DefInstance.sgCOM_COLOR_TAG_COLD
            End If

            '---------------------------------------------
            '- Reset the MousePointer property
            '---------------------------------------------

            .MousePointer = CodeArchitects.VB6Library.VBRUN.MousePointerConstants.vbDefault

            '-------------
            '- Set tag and tooltip
            '-------------
            .Tag = s
            ' The tooltip is cleared, so the tip now lives only in segment 2 of the Tag, where
            ' COMcolorControlHot looks for it.
            .ToolTipText = ""

        End With

        Exit Sub

ERROR_HANDLER:
        frmError.Warning("modShareCOM.COMcolorControlCold", Err.Number, "Oops!")

    End Sub

    ''' <summary>
    ''' If the caller gives no tip, the routine uses segment 2 of the Tag, then the current tooltip.
    ''' For example, a cold tag "COLD|edit name" gives back "edit name".
    ''' </summary>
    Public Sub COMcolorControlHot(ByRef lbl As VB6Label, Optional ByVal sToolTipAfterClickHereTo As String = "")
        '----------------------------------------------
        '- IMPORTANT:  USE this call if you want to make
        '-            the color hot in a CCT field
        '----------------------------------------------
        Dim s As String = ""
        Dim sTip As String = ""

        On Error GoTo ERROR_HANDLER

        With lbl

            If Len6(sToolTipAfterClickHereTo) < 1 Then
                s = CStr(.Tag)
                iCOMstringSegmentParse(s)
                sToolTipAfterClickHereTo = sCOMstringSegmentGet(2)
                If Len6(sToolTipAfterClickHereTo) < 1 Then
                    sToolTipAfterClickHereTo = .ToolTipText
                End If
            End If

            ' A tip taken from the tooltip may already carry the prefix, and stripping it here
            ' keeps the line at 213 from doubling it.
            VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.COMstringGSub(smHotFieldTooltipPrefix, "", sToolTipAfterClickHereTo)

            If Len6(sToolTipAfterClickHereTo) Then
                s = VisualBasic6_Support.lib_3enum10_clsCOMconst_DefInstance.sgCOM_COLOR_TAG_HOT & "|" & sToolTipAfterClickHereTo
                ' The text is translated with the prefix included, and the caption, parent form
                ' name and control name are passed along for the language lookup.
                sTip = smHotFieldTooltipPrefix & sToolTipAfterClickHereTo
                '-------------------------------------------------
                '- Put the tip within the language system
                '- Note we need the parent and name for
                '- Database Language Information
                '-------------------------------------------------
                sTip = VisualBasic6_Support.lib_3libbase_clsBaseLANG_DefInstance.sLANGtranslateToolTipText(sTip, lbl.Caption, CStr(lbl.Parent.Name), lbl.Name)
            Else
                s = VisualBasic6_Support.lib_3enum10_clsCOMconst_DefInstance.sgCOM_COLOR_TAG_HOT
                ' With no tip, a reminder is shown when running in the IDE. At run time the
                ' default text is shown, which COMcolorControlCold recognises and discards.
                If bgInIDE Then
                    sTip = smHotFieldTooltipPrefix & "-- great programmers put a tooltip here!"
                Else
                    sTip = smHotFieldTooltipDefault
                End If
            End If

            '---------------------------------------------
            '- Show the hand pointer over the field
            '---------------------------------------------

            .Cursor = System.Windows.Forms.Cursors.Hand

            '-----------------
            '- Set tag and tooltip
            '-----------------
            .Tag = s
            ' The Tag gets the hot marker, optionally followed by "|tip", which
            ' COMcolorControlCold reads back from segment 2.
            .ToolTipText = sTip

        End With

        Exit Sub

ERROR_HANDLER:
        frmError.Warning("modShareCOM.COMcolorControlHot", Err.Number, "Oops!")

    End Sub

    Public Sub COMcolorFieldCold(ByRef lbl As VB6Label, Optional ByRef bSetColor As Boolean = True)
        '----------------------------------------------
        '- IMPORTANT:  USE this call if you want to make
        '-            the color cold in a ctl
        '----------------------------------------------

        On Error GoTo ERROR_HANDLER

        ' COMcolorControlCold resets the tag, tooltip and pointer, and this routine then adds the
        ' field look.
        COMcolorControlCold(lbl)

        With lbl
            .FontUnderline = False
            ' Pass False to keep the label's own forecolor, for example when the caller colors it
            ' separately.
            If bSetColor Then
                .ForeColor = System.Drawing.SystemColors.ControlText
            End If
        End With

        Exit Sub

ERROR_HANDLER:
        frmError.Warning("modShareCOM.COMcolorFieldCold", Err.Number, "Oops!")


    End Sub

    Public Sub COMcolorFieldHot(ByRef lbl As VB6Label, Optional ByVal sToolTipAfterClickHereTo As String = "", Optional ByRef bSetColor As Boolean = True)
        '----------------------------------------------
        '- IMPORTANT:  USE this call if you want to make
        '-            the color hot in a field of a form
        '----------------------------------------------
        Dim s As String

        On Error GoTo ERROR_HANDLER

        ' When translation is on, the raw tip goes through, because COMcolorControlHot translates
        ' it. When it is off, custom prompt substitution is applied instead.
        If VisualBasic6_Support.lib_3libbase_clsBaseLANG_DefInstance.bgCOMtranslationEnabled Then
            s = sToolTipAfterClickHereTo
        Else
            s = sCOMcustomPromptGSub(sToolTipAfterClickHereTo, True)
        End If

        COMcolorControlHot(lbl, s)

        With lbl
            .FontUnderline = True
            If bSetColor Then
                ' lgColorHotField holds an OLE color set by COMcolorLoad, which FromOleColor6
                ' converts to a .NET Color. Before COMcolorLoad has run, it holds whatever value
                ' it started with.
                .ForeColor = CodeArchitects.VB6Library.VB6Support.FromOleColor6(lgColorHotField)
            End If
        End With

        Exit Sub

ERROR_HANDLER:
        frmError.Warning("modShareCOM.COMcolorFieldHot", Err.Number, "Oops!")

    End Sub

End Module
