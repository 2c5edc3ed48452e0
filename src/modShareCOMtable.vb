' Applies a color scheme to a form or MDI form and to the controls on it, and adds elements to
' control arrays. Each coloring routine first gives the form a picture or a solid back color. It
' then walks the form's controls, choosing colors by type name and skipping any control whose Tag
' equals the no-color tag. Both routines read shared module-level colors (lmColor1, lmColor2,
' lgColorWarn, lgColorToolbar, lgColorHotField). Both pass COMcolorFieldHot and COMcolorFieldCold
' a flag that records whether the form itself was colored.
Option Strict Off
Option Explicit On

Imports CodeArchitects.VB6Library

Partial Module modShareCOM
	
    ''' <summary>
    ''' Colors frm and its controls for the scheme member lColorBackground, which defaults to
    ''' sgCOM_COLOR_1; errors go to the handler at the end of the routine.
    ''' </summary>
    Public Sub COMcolorSetForm(ByRef frm As Thermal.Utility.VB6Form2, Optional ByRef lColorBackground As lib_3enum10.egCOM_COLOR = lib_3enum10.egCOM_COLOR.sgCOM_COLOR_1)

        ' Set True only when the form's own Tag allows coloring; labels tagged hot or cold receive
        ' it so they know whether the form was recolored.
        Dim e As Boolean
        Dim n As Object = Nothing
        Dim o As Short
        ' Fill color for Shape controls; it starts as lmColor2 and becomes lmColor1 only for
        ' sgCOM_COLOR_2.
        Dim ah As Integer
        ' Back color for the form, CheckBox, Frame and Label controls, chosen by the Select below.
        Dim ai As Integer

        ' Receives the image path from bCOMcolorGetFile or bCOMcolorGetTile; the same variable is
        ' reused for every lookup.
        Dim aj As String = ""
        Dim ak As String = ""

        On Error GoTo ErrHandler

        ah = lmColor2
        ' Example: sgCOM_COLOR_2 gives ai = lmColor2 and ah = lmColor1, so the two module colors
        ' swap roles. sgCOM_COLOR_1 or any value not listed gives ai = lmColor1 and ah = lmColor2.
        ' Members 3 to 6 change only ai.
        Select Case lColorBackground
            Case lib_3enum10.egCOM_COLOR.sgCOM_COLOR_2
                ai = lmColor2
                ah = lmColor1
            Case lib_3enum10.egCOM_COLOR.sgCOM_COLOR_3
                ai = lgColorWarn
            Case lib_3enum10.egCOM_COLOR.sgCOM_COLOR_4
                ai = lgColorToolbar
            Case lib_3enum10.egCOM_COLOR.sgCOM_COLOR_5
                ai = lgColorHotField
            Case lib_3enum10.egCOM_COLOR.sgCOM_COLOR_6
                ai = lib_3libbase_clsBaseEDNCONST_DefInstance.lgEDN_FRM_THEME_1_BACKCOLOR_FORM
            Case Else
                ai = lmColor1
        End Select

        ' A form tagged no-color keeps its picture and color, and e stays False, but each control
        ' is still checked against its own Tag.
        If (frm.Tag <> lib_3enum10_clsCOMconst_DefInstance.sgCOM_COLOR_TAG_NO_COLOR) Then
            e = True
            ' A scheme picture takes precedence over a solid color; when one is found, the form's
            ' BackColor is left as it was.
            If bCOMcolorGetFile(lColorBackground, aj) Then
                frm.Picture = VB6Methods.LoadPicture6(aj)
            Else
                'UPGRADE_WARNING: Couldn't resolve default property of object frm.Picture. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                frm.Picture = Nothing
                ' A zero color value counts as no color and falls back to the system Control
                ' color.
                If (ai <> 0) Then
                    frm.BackColor = VB6Support.FromOleColor6(ai)
                Else
                    frm.BackColor = System.Drawing.SystemColors.Control
                End If
            End If
        Else
            e = False
        End If

        ' Controls are matched by their type-name string, so any type not listed below is left
        ' unchanged.
        For Each n In frm.Controls
            Select Case VB6Methods.TypeName6(n)
                ' barCatapult always uses the sgCOM_COLOR_4 picture whatever scheme was requested,
                ' and it gets lgColorToolbar as its back color whether or not a picture was found.
                Case "barCatapult"
                    If (n.Tag <> lib_3enum10_clsCOMconst_DefInstance.sgCOM_COLOR_TAG_NO_COLOR) Then
                        If bCOMcolorGetFile(lib_3enum10.egCOM_COLOR.sgCOM_COLOR_4, aj) Then
                            'UPGRADE_WARNING: Couldn't resolve default property of object n.BackgroundPictureFile. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                            n.BackgroundPictureFile = aj
                        Else
                            'UPGRADE_WARNING: Couldn't resolve default property of object n.BackgroundPictureFile. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                            n.BackgroundPictureFile = ""
                        End If
                        n.BackColor = VB6Support.FromOleColor6(lgColorToolbar)
                    End If
                ' CheckBox and Frame controls take the same back color as the form.
                Case "CheckBox"
                    If (n.Tag <> lib_3enum10_clsCOMconst_DefInstance.sgCOM_COLOR_TAG_NO_COLOR) Then
                        n.BackColor = VB6Support.FromOleColor6(ai)
                    End If
                Case "Frame"
                    If (n.Tag <> lib_3enum10_clsCOMconst_DefInstance.sgCOM_COLOR_TAG_NO_COLOR) Then
                        n.BackColor = VB6Support.FromOleColor6(ai)
                    End If
                Case "Label"
                    ' The Tag is copied once because it is compared several times below.
                    ak = n.Tag
                    If (ak <> lib_3enum10_clsCOMconst_DefInstance.sgCOM_COLOR_TAG_NO_COLOR) Then
                        'UPGRADE_WARNING: Couldn't resolve default property of object n.BorderStyle. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                        'UPGRADE_WARNING: Couldn't resolve default property of object n.BackStyle. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                        If (n.BackStyle <> CodeArchitects.VB6Library.VBRUN.BorderStyleConstants.BorderNone And n.BorderStyle = CodeArchitects.VB6Library.VBRUN.FormBorderStyleConstants.FixedNone) Then
                            ' The label gets a back color only when it passes the BackStyle and
                            ' BorderStyle test above; its tag handling below runs in either case.
                            n.BackColor = VB6Support.FromOleColor6(ai)
                        End If
                        ' Hot and cold tags match by prefix, the first 4 or 5 characters, so the
                        ' tag may carry a suffix; the warn, warning and title tags must match the
                        ' whole tag. The hot prefix is tested first and wins.
                        If (Left(ak, 4) = lib_3enum10_clsCOMconst_DefInstance.sgCOM_COLOR_TAG_HOT) Then
                            ' An empty string is passed along with e; what COMcolorFieldHot does
                            ' with them is decided there.
                            COMcolorFieldHot(CType(n, CodeArchitects.VB6Library.VB6Label), "", e)
                        ElseIf (Left(ak, 5) = lib_3enum10_clsCOMconst_DefInstance.sgCOM_COLOR_TAG_COLD) Then
                            'UPGRADE_WARNING: Couldn't resolve default property of object n. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                            COMcolorFieldCold(CType(n, CodeArchitects.VB6Library.VB6Label), e)
                        ElseIf (ak = lib_3enum10_clsCOMconst_DefInstance.sgCOM_COLOR_TAG_WARN) Then
                            ' The warn and warning tags both give the label lgColorWarn as its
                            ' fore color.
                            n.ForeColor = VB6Support.FromOleColor6(lgColorWarn)
                        ElseIf (ak = lib_3enum10_clsCOMconst_DefInstance.sgCOM_COLOR_TAG_WARNING) Then
                            n.ForeColor = VB6Support.FromOleColor6(lgColorWarn)
                        ElseIf (ak = lib_3enum10_clsCOMconst_DefInstance.sgCOM_COLOR_TAG_TITLE) Then
                            ' The title tag uses the hot-field color as the label's fore color.
                            n.ForeColor = VB6Support.FromOleColor6(lgColorHotField)
                        End If
                    End If
                Case "Shape"
                    If (n.Tag <> lib_3enum10_clsCOMconst_DefInstance.sgCOM_COLOR_TAG_NO_COLOR) Then
                        ' Shapes are filled with ah rather than ai, so under the default scheme
                        ' they take the opposite module color from the form.
                        n.FillColor = VB6Support.FromOleColor6(ah)
                    End If
                Case "SSPanel"
                    If (n.Tag <> lib_3enum10_clsCOMconst_DefInstance.sgCOM_COLOR_TAG_NO_COLOR) Then
                        ' Panels use a tiled image for the requested scheme, looked up with
                        ' bCOMcolorGetTile rather than bCOMcolorGetFile.
                        If (bCOMcolorGetTile(lColorBackground, aj)) Then
                            n.PictureBackgroundStyle = CodeArchitects.VB6Library.VBRUN.PictureBackgroundStyleConstants.PictureBackgroundTiled
                            n.PictureBackground = VB6Methods.LoadPicture6(aj)
                        Else
                            'UPGRADE_WARNING: Couldn't resolve default property of object n.PictureBackground. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                            n.PictureBackground = Nothing
                            ' This overwrites ai, so CheckBox, Frame and Label controls visited
                            ' after this panel use the lCOMcolorValue result instead of the color
                            ' chosen at the top.
                            ai = lCOMcolorValue(CType(lColorBackground, lib_3enum10.egCOM_COLOR))
                            If (ai <> 0) Then
                                n.BackColor = VB6Support.FromOleColor6(ai)
                            Else
                                ' A zero value here falls back to AppWorkspace, not to Control as
                                ' for the form.
                                n.BackColor = System.Drawing.SystemColors.AppWorkspace
                            End If
                        End If
                    End If
            End Select

            'UPGRADE_NOTE: Object n may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
            n = Nothing
        Next n

ExitHandler: 
        Exit Sub
ErrHandler: 
        ' Error 326 resets the current control's mouse pointer and resumes at the statement after
        ' the failing one, so the loop continues. Any other error is reported through
        ' frmError.Warning with the routine name and the error number.
        Select Case Err.Number
            Case 326
                n.MousePointer = CodeArchitects.VB6Library.VBRUN.MousePointerConstants.vbDefault
                Resume Next
            Case Else
                frmError.Warning("modShareCOM.COMcolorSetForm", Err.Number, "Oops!")
        End Select
        ' Clears the error and leaves through the single exit point.
        Resume ExitHandler

    End Sub

    ''' <summary>
    ''' Applies the same coloring as COMcolorSetForm to an MDI form, but always for scheme
    ''' sgCOM_COLOR_1 with no parameter.
    ''' </summary>
    Public Sub COMcolorSetMdiForm(ByRef frm As Thermal.Utility.VB6MdiForm2)

        ' True only when the MDI form's Tag allows coloring; it is passed to the hot and cold
        ' label routines.
        Dim e As Boolean
        Dim n As Object = Nothing
        Dim o As Short
        Dim ah As Integer

        ' Unlike the form version, ai holds the scheme member here and aj holds the back color.
        Dim ai As lib_3enum10.egCOM_COLOR
        Dim aj As Integer
        Dim ak As String = ""
        Dim al As String = ""

        On Error GoTo ErrHandler

        ' With sgCOM_COLOR_1 fixed, the results match the form routine's default case: back color
        ' lmColor1 and shape fill lmColor2.
        ai = lib_3enum10.egCOM_COLOR.sgCOM_COLOR_1
        ah = lmColor2

        aj = lmColor1

        If (frm.Tag <> lib_3enum10_clsCOMconst_DefInstance.sgCOM_COLOR_TAG_NO_COLOR) Then
            e = True
            If bCOMcolorGetFile(ai, ak) Then
                frm.Picture = VB6Methods.LoadPicture6(ak)
            Else
                'UPGRADE_WARNING: Couldn't resolve default property of object frm.Picture. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                frm.Picture = Nothing
                ' A zero color falls back to the system Control color, as in the form routine.
                If (aj <> 0) Then
                    frm.BackColor = VB6Support.FromOleColor6(aj)
                Else
                    frm.BackColor = System.Drawing.SystemColors.Control
                End If
            End If
        Else
            e = False
        End If

        For Each n In frm.Controls
            Select Case VB6Methods.TypeName6(n)
                ' The toolbar picture and lgColorToolbar are used whatever scheme is in effect.
                Case "barCatapult"
                    If (n.Tag <> lib_3enum10_clsCOMconst_DefInstance.sgCOM_COLOR_TAG_NO_COLOR) Then
                        If bCOMcolorGetFile(lib_3enum10.egCOM_COLOR.sgCOM_COLOR_4, ak) Then
                            'UPGRADE_WARNING: Couldn't resolve default property of object n.BackgroundPictureFile. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                            n.BackgroundPictureFile = ak
                        Else
                            'UPGRADE_WARNING: Couldn't resolve default property of object n.BackgroundPictureFile. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                            n.BackgroundPictureFile = ""
                        End If
                        n.BackColor = VB6Support.FromOleColor6(lgColorToolbar)
                    End If
                Case "CheckBox"
                    If (n.Tag <> lib_3enum10_clsCOMconst_DefInstance.sgCOM_COLOR_TAG_NO_COLOR) Then
                        ' CheckBox and Frame controls take aj, the MDI form's back color.
                        n.BackColor = VB6Support.FromOleColor6(aj)
                    End If
                Case "Frame"
                    If (n.Tag <> lib_3enum10_clsCOMconst_DefInstance.sgCOM_COLOR_TAG_NO_COLOR) Then
                        n.BackColor = VB6Support.FromOleColor6(aj)
                    End If
                Case "Label"
                    al = n.Tag
                    If (al <> lib_3enum10_clsCOMconst_DefInstance.sgCOM_COLOR_TAG_NO_COLOR) Then
                        'UPGRADE_WARNING: Couldn't resolve default property of object n.BorderStyle. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                        'UPGRADE_WARNING: Couldn't resolve default property of object n.BackStyle. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                        If (n.BackStyle <> CodeArchitects.VB6Library.VBRUN.BorderStyleConstants.BorderNone And n.BorderStyle = CodeArchitects.VB6Library.VBRUN.FormBorderStyleConstants.FixedNone) Then
                            ' The back color is applied only when the label passes the style test
                            ' above.
                            n.BackColor = VB6Support.FromOleColor6(aj)
                        End If
                        ' Prefix rules as in COMcolorSetForm: 4 characters for hot and 5 for cold;
                        ' the hot test comes first.
                        If (Left(al, 4) = lib_3enum10_clsCOMconst_DefInstance.sgCOM_COLOR_TAG_HOT) Then
                            COMcolorFieldHot(CType(n, CodeArchitects.VB6Library.VB6Label), "", e)
                        ElseIf (Left(al, 5) = lib_3enum10_clsCOMconst_DefInstance.sgCOM_COLOR_TAG_COLD) Then
                            'UPGRADE_WARNING: Couldn't resolve default property of object n. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                            COMcolorFieldCold(CType(n, CodeArchitects.VB6Library.VB6Label), e)
                        ElseIf (al = lib_3enum10_clsCOMconst_DefInstance.sgCOM_COLOR_TAG_WARN) Then
                            ' The warn and warning tags both give lgColorWarn as the label's fore
                            ' color.
                            n.ForeColor = VB6Support.FromOleColor6(lgColorWarn)
                        ElseIf (al = lib_3enum10_clsCOMconst_DefInstance.sgCOM_COLOR_TAG_WARNING) Then
                            n.ForeColor = VB6Support.FromOleColor6(lgColorWarn)
                        ElseIf (al = lib_3enum10_clsCOMconst_DefInstance.sgCOM_COLOR_TAG_TITLE) Then
                            n.ForeColor = VB6Support.FromOleColor6(lgColorHotField)
                        End If
                    End If
                Case "Shape"
                    If (n.Tag <> lib_3enum10_clsCOMconst_DefInstance.sgCOM_COLOR_TAG_NO_COLOR) Then
                        ' Shapes are filled with ah, which is lmColor2 here.
                        n.FillColor = VB6Support.FromOleColor6(ah)
                    End If
                Case "SSPanel"
                    If (n.Tag <> lib_3enum10_clsCOMconst_DefInstance.sgCOM_COLOR_TAG_NO_COLOR) Then
                        ' The panel tile is looked up for the fixed scheme held in ai.
                        If (bCOMcolorGetTile(ai, ak)) Then
                            n.PictureBackgroundStyle = CodeArchitects.VB6Library.VBRUN.PictureBackgroundStyleConstants.PictureBackgroundTiled
                            n.PictureBackground = VB6Methods.LoadPicture6(ak)
                        Else
                            'UPGRADE_WARNING: Couldn't resolve default property of object n.PictureBackground. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                            n.PictureBackground = Nothing
                            ' This overwrites aj, so CheckBox, Frame and Label controls visited
                            ' after this panel use lCOMcolorValue(sgCOM_COLOR_1) as their back
                            ' color.
                            aj = lCOMcolorValue(ai)
                            If (aj <> 0) Then
                                n.BackColor = VB6Support.FromOleColor6(aj)
                            Else
                                ' A zero value falls back to AppWorkspace.
                                n.BackColor = System.Drawing.SystemColors.AppWorkspace
                            End If
                        End If
                    End If
            End Select

            'UPGRADE_NOTE: Object n may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
            n = Nothing
        Next n

ExitHandler: 
        Exit Sub
ErrHandler: 
        ' Same recovery as the form routine: 326 resets the current control's pointer and
        ' continues; any other error is reported under this routine's name.
        Select Case Err.Number
            Case 326
                n.MousePointer = CodeArchitects.VB6Library.VBRUN.MousePointerConstants.vbDefault
                Resume Next
            Case Else
                frmError.Warning("modShareCOM.COMcolorSetMdiForm", Err.Number, "Oops!")
        End Select
        ' Clears the error and exits.
        Resume ExitHandler

    End Sub

    ''' <summary>
    ''' Adds element lControlIndex to a control array through a late-bound Load call; there is no
    ''' handler here, so any failure reaches the caller.
    ''' </summary>
    Public Sub COMcontrolArrayLoad(ByRef oControlArray As Object, ByVal lControlIndex As Integer)
        oControlArray.Load(lControlIndex)
    End Sub
End Module
