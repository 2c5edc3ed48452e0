' Holds process-wide settings and display state as module fields, plus helpers that read them. The
' numeric and boolean conversion wrappers first pass their text through TrimSpaceAfterSign, so a
' sign separated from its digits by spaces still converts. The texture lookups choose a background
' file or tile from the mode flags, with the toolbar color bypassing every mode, and
' bCOMcolorSpecialBackground reports whether such a mode is in force. bCOMdisplayImage loads a
' picture into a late-bound image control and, when the file cannot be found, shows a captioned
' label over it instead. The word-replacement routines rewrite whole-word matches in place, and
' the POS-to-OE variant runs only while bgCOMorderEntryInsteadOfPOS is set.
Option Explicit On
Imports lib_3libbase
Imports lib_3enum10
Imports CodeArchitects.VB6Library

Partial Module modShareCOM
    Public bgCOMtouchEnabled As Boolean
    Public lgTerminal As Integer
    Public bgInIDE As Boolean
    Public bgCOMvisualFacelift As Boolean
    Public bgCOMdisableKeyRemapping As Boolean
    Public lgCOMmodeSkuLinePart As egCOM_MODE_SKU_LINE_PART
    Public bgCOMmodeLongCustomerID As Boolean
    Public lgCOMstorePresentation As egCOM_STORE_PRESENTATION
    Public lgCOMxltStNoMaxStores As Integer
    Public lgToolbarMode As Integer
    Public bgCOMeagleServicesInProcess As Boolean
    Public bgCOMeagleServicesFailOnBusy As Boolean
    Public lgServer As egSERVER
    Public bgForBill As Boolean
    Public lgErrorCount As Integer
    Public bgErrorNumericMode As Boolean
    Public bgCOMapplicationIsPOS As Boolean
    Public tgComPref As tgCOM_CATAPULT_PREFERENCES
    Private smSegment() As String
    Private lmSegments As Integer
    Private lmSegmentsUsed As Integer
    Private lmCenterTop As Integer
    Private lmCenterLeft As Integer
    Private bmTaskBar As Boolean
    Private tmTaskbar As RECT
    Private tmScreen As RECT
    Private bmPosCustInTitlebarOption As Boolean
    Private lmLastHandle As Integer
    Private lmLastThread As Integer
    Private lmStateOfIDE As egCOM_VB6_IDE_STATE
    Private Const smCOM_VB6_IDE_CLASSNAME As String = "wndclass_desked_gsk"
    Private lmColor1 As Integer
    Private lmColor2 As Integer
    Public lgColorWarn As Integer
    Public lgColorToolbar As Integer
    Public lgColorHotField As Integer
    Private bmColorsAvailableChecked As Boolean
    Public lgCOMscaleNumerator As Integer
    Public bgCOMtcpModeLocal As Boolean
    ''' <summary>
    ''' Mode flags read by bCOMcolorGetFile, bCOMcolorGetTile and bCOMcolorSpecialBackground; in the
    ''' lookups PPP outranks the archive executable check, which outranks training, offline and
    ''' alternate.
    ''' </summary>
    Private bmModeOffline As Boolean
    Private bmModeAlternate As Boolean
    Private bmModePPP As Boolean
    Private bmModeArchiveManager As Boolean
    Public lgCOMprocessID As Integer
    Public bgCOMinPasswordField As Boolean
    Public bgCOMinEncryptLogField As Boolean
    Public bgCOMwindowsShutdown As Boolean
    Private lmNetworkStatus As emCOM_NETWORK_STATUS
    ''' <summary>
    ''' Read by bCOMdisplayImage when a UNC image is missing: True selects the
    ''' network-file-not-found caption, False the no-network caption.
    ''' </summary>
    Public bgNetworkFilesOK As Boolean
    Private bmCustomPromptInitialized As Boolean
    Private bmCustomPromptsInUse As Boolean
    Private bmCustomPromptLogChanges As Boolean
    Private fmCustomScreenFontSize As Single
    Private lmCustomScreenFieldAppearance As egCOM_FIELD_APPEARANCE
    Private lmCustomScreenFieldBorderStyle As egCOM_FIELD_BORDER_STYLE
    Private bmCustomScreenInUse As Boolean
    ''' <summary>
    ''' When True, COMstringReplacePOSwithOE rewrites text; when False it leaves the string
    ''' untouched.
    ''' </summary>
    Public bgCOMorderEntryInsteadOfPOS As Boolean
    ''' <summary>
    ''' Exposed read-only through bCOMisApplicationExiting.
    ''' </summary>
    Private bmIsApplicationExiting As Boolean
    Private tmStartDateTime As DATE_TIME
    Public sgComboMagicSpecialCharacter As String = ""
    Public sgComboMagicNameCharacter As String = ""
    Public sgServer As String = ""
    Private smLogFile As String = ""
    Private smLogApplication As String = ""
    ''' <summary>
    ''' Texture names come in pairs, a file and a matching tile entry; bCOMcolorGetFile reads the
    ''' file members and bCOMcolorGetTile the tile members, using the same mode precedence.
    ''' </summary>
    Private smTexture1 As String = ""
    Public sgTextureBack As String = ""
    Private smTexture1Tile As String = ""
    Private smTextureBackTile As String = ""
    Private smTexture2 As String = ""
    Private smTexture2Tile As String = ""
    Public sgTextureToolbar As String = ""
    Private smTextureToolbarTile As String = ""
    Private smTextureTraining As String = ""
    Private smTextureTrainingTile As String = ""
    Private smTextureOffline As String = ""
    Private smTextureOfflineTile As String = ""
    Private smTextureAlternate As String = ""
    Private smTextureAlternateTile As String = ""
    Private smTexturePPP As String = ""
    Private smTexturePPPTile As String = ""
    Private smTexturePosTraining As String = ""
    Private smTexturePosTrainingTile As String = ""
    Private smTextureArchiveManager As String = ""
    Private smTextureArchiveManagerTile As String = ""
    Private smHotFieldTooltipDefault As String = ""
    Private smHotFieldTooltipPrefix As String = ""
    Private smCaptionStore As String = ""
    Private smCaptionTerminal As String = ""
    Private smCaptionUser As String = ""
    Private smCaptionCustomer As String = ""
    Public sgCOMtcpHost As String = ""
    Private smCustomScreenFontName As String = ""
    ''' <summary>
    ''' Declared with upper bound 5, so the array holds six entries, indexes 0 to 5.
    ''' </summary>
    Private tmCustomPrompt(5) As tmCUSTOM_PROMPT
    Public sgCOMapplicationTitle As String = ""

    ''' <summary>
    ''' Each conversion wrapper hands the text to the VB6Methods function of the same name only
    ''' after TrimSpaceAfterSign, so " - 5" is converted as "-5", and null or empty input arrives as
    ''' an empty string.
    ''' </summary>
    Public Function IsNumeric6(ByVal value As String) As Boolean
        Return VB6Methods.IsNumeric6(TrimSpaceAfterSign(value))
    End Function
    Public Function CBool6(ByVal value As String) As Boolean
        Return VB6Methods.CBool6(TrimSpaceAfterSign(value))
    End Function
    Public Function CDbl6(ByVal value As String) As Double
        Return VB6Methods.CDbl6(TrimSpaceAfterSign(value))
    End Function
    Public Function CDec6(ByVal value As String) As Decimal
        Return VB6Methods.CDec6(TrimSpaceAfterSign(value))
    End Function
    Public Function CShort6(ByVal value As String) As Short
        Return VB6Methods.CShort6(TrimSpaceAfterSign(value))
    End Function
    Public Function CInt6(ByVal value As String) As Integer
        Return VB6Methods.CInt6(TrimSpaceAfterSign(value))
    End Function
    Public Function CSng6(ByVal value As String) As Single
        Return VB6Methods.CSng6(TrimSpaceAfterSign(value))
    End Function
    ''' <summary>
    ''' Matches optional leading whitespace, one plus or minus sign, any whitespace after it, then
    ''' at least one more character; because . stops at a line break, the char group holds only the
    ''' rest of the first line.
    ''' </summary>
    Private ReadOnly reTrimSpaceAfterSign As New System.Text.RegularExpressions.Regex("^\s*(?<sign>\+|-)(?<space>\s*)(?<char>.+)", System.Text.RegularExpressions.RegexOptions.Compiled)
    ''' <summary>
    ''' Rebuilds the text as sign plus remainder, dropping whitespace before and after the sign: for
    ''' "  +  42" the groups are "+" and "42", giving "+42". Text without a leading sign, or a lone
    ''' sign such as "-", comes back unchanged; null or empty becomes String.Empty.
    ''' </summary>
    Public Function TrimSpaceAfterSign(ByVal text As String) As String
        If String.IsNullOrEmpty(text) Then Return String.Empty
        Dim m As System.Text.RegularExpressions.Match = reTrimSpaceAfterSign.Match(text)
        If m.Success Then Return m.Groups("sign").Value & m.Groups("char").Value
        Return text
    End Function

    Public Function bCOMisApplicationExiting() As Boolean
        Return bmIsApplicationExiting
    End Function

    ''' <summary>
    ''' Picks the background texture file for a color from the current mode and reports whether one
    ''' was found; sFile is always reset first, so the caller never sees a stale name.
    ''' </summary>
    Public Function bCOMcolorGetFile(ByRef lColor As egCOM_COLOR, ByRef sFile As String) As Boolean
        Try
            ' The result stays False until the final length check, so an exception caught below
            ' also yields False, even if sFile already holds a path.
            bCOMcolorGetFile = False
            sFile = ""
            ' The toolbar color ignores every mode flag and always takes sgTextureToolbar.
            If lColor = egCOM_COLOR.egCOM_COLOR_TOOLBAR Then
                sFile = sgTextureToolbar
            Else
                ' For any non-toolbar color the first matching mode wins, whatever color was asked
                ' for: with bmModePPP and bmModeOffline both set, the PPP texture is returned;
                ' training splits by executable so the POS executable gets its own training
                ' texture.
                If bmModePPP Then
                    sFile = smTexturePPP
                ElseIf UCase(VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.sCOMappExeName()) = "3ARCHIVE" Then
                    sFile = smTextureArchiveManager
                ElseIf bmModeTraining Then
                    If UCase(VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.sCOMappExeName()) = "POS" Then
                        sFile = smTexturePosTraining
                    Else
                        sFile = smTextureTraining
                    End If
                ElseIf bmModeOffline Then
                    sFile = smTextureOffline
                ElseIf bmModeAlternate Then
                    sFile = smTextureAlternate
                Else
                    ' Only with no mode active does the requested color matter: color 1 and color
                    ' 2 map to their own textures, and any other value gives an empty name and a
                    ' False result.
                    Select Case lColor
                        Case egCOM_COLOR.egCOM_COLOR_1
                            sFile = smTexture1
                        Case egCOM_COLOR.egCOM_COLOR_2
                            sFile = smTexture2
                        Case Else
                            sFile = ""
                    End Select
                End If
            End If
            If Len(sFile) <> 0 Then bCOMcolorGetFile = True
        Catch ex As Exception
            frmError.Warning("modShareCOM.bCOMcolorGetFile", Err.Number, "Oops!")
        End Try
    End Function

    ''' <summary>
    ''' Tile counterpart of bCOMcolorGetFile, with the same precedence and reset rules but returning
    ''' the tile entries.
    ''' </summary>
    Public Function bCOMcolorGetTile(ByRef lColor As egCOM_COLOR, ByRef sFile As String) As Boolean
        Try
            bCOMcolorGetTile = False
            sFile = ""
            If lColor = egCOM_COLOR.egCOM_COLOR_TOOLBAR Then
                sFile = smTextureToolbarTile
            Else
                If bmModePPP Then
                    sFile = smTexturePPPTile
                ElseIf UCase(VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.sCOMappExeName()) = "3ARCHIVE" Then
                    sFile = smTextureArchiveManagerTile
                ElseIf bmModeTraining Then
                    If UCase(VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.sCOMappExeName()) = "POS" Then
                        sFile = smTexturePosTrainingTile
                    Else
                        sFile = smTextureTrainingTile
                    End If
                ElseIf bmModeOffline Then
                    sFile = smTextureOfflineTile
                ElseIf bmModeAlternate Then
                    sFile = smTextureAlternateTile
                Else
                    Select Case lColor
                        Case egCOM_COLOR.egCOM_COLOR_1
                            sFile = smTexture1Tile
                        Case egCOM_COLOR.egCOM_COLOR_2
                            sFile = smTexture2Tile
                        Case Else
                            sFile = ""
                    End Select
                End If
            End If
            If Len(sFile) <> 0 Then bCOMcolorGetTile = True
        Catch ex As Exception
            frmError.Warning("modShareCOM.bCOMcolorGetTile", Err.Number, "Oops!")
        End Try
    End Function

    ''' <summary>
    ''' True when any mode that replaces the normal background is active, or when the executable is
    ''' 3ARCHIVE, matching the cases in which the texture lookups skip the per-color textures.
    ''' </summary>
    Public Function bCOMcolorSpecialBackground() As Boolean
        Try
            bCOMcolorSpecialBackground = False
            ' Or evaluates all four flags; any one set is enough to return True at once.
            If bmModePPP Or bmModeTraining Or bmModeOffline Or bmModeAlternate Then
                bCOMcolorSpecialBackground = True
                Exit Function
            End If
            If UCase(VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.sCOMappExeName()) = "3ARCHIVE" Then
                bCOMcolorSpecialBackground = True
                Exit Function
            End If
        Catch ex As Exception
            frmError.Warning("bCOMcolorSpecialBackground", Err.Number, "Oops!")
        End Try
    End Function

    ''' <summary>
    ''' Returns True only when the picture file was found and loaded; otherwise the image is left
    ''' empty and, if a label is supplied, the label explains why.
    ''' </summary>
    Public Function bCOMdisplayImage(ByRef sImageFullPath As String, ByRef img As Object, Optional ByRef lbl As VB6Label = Nothing, Optional ByRef lAlignment As VBRUN.AlignmentConstants = VBRUN.AlignmentConstants.vbCenter, Optional ByRef bAllowEnlargement As Boolean = True) As Boolean
        Try
            bCOMdisplayImage = False
            ' The picture is cleared and COMimageSaveSize called before any load, so every path
            ' below starts from an empty image.
            img.Picture = Nothing
            COMimageSaveSize(img)
            ' Paths beginning with two backslashes are UNC paths and are checked with
            ' bCOMnetworkFileExists; all others use bCOMfileExists.
            If Left(sImageFullPath, 2) = "\\" Then
                If bCOMnetworkFileExists(sImageFullPath) Then
                    img.Picture = VB6Methods.LoadPicture6(sImageFullPath)
                    COMimageResize(img, True, lAlignment, bAllowEnlargement)
                    bCOMdisplayImage = True
                    Exit Function
                End If
                ' Without a label the function just returns False, having already cleared the
                ' picture.
                If Not lbl Is Nothing Then
                    ' The image is resized with False and enlargement allowed before the label is
                    ' positioned, so the label placement below uses the image size this call
                    ' leaves.
                    COMimageResize(img, False, lAlignment, True)
                    img.Picture = Nothing
                    img.Visible = True
                    lbl.Visible = False
                    ' lbl.Height is read after AutoSize and the caption are set, and Move keeps
                    ' that height.
                    lbl.AutoSize = True
                    ' bgNetworkFilesOK decides whether the message blames the file or the network;
                    ' both show the file's base name in quotes on a second line.
                    If bgNetworkFilesOK Then
                        lbl.Caption = VisualBasic6_Support.lib_3enum10_clsCOMconst_DefInstance.sgCOM_IMAGE_NETWORK_FILE_NOT_FOUND() & ": " & vbCr & """" & VisualBasic6_Support.lib_3libbase_clsBaseFILE_DefInstance.sCOMfileBaseName(sImageFullPath, "\") & """"
                    Else
                        lbl.Caption = VisualBasic6_Support.lib_3enum10_clsCOMconst_DefInstance.sgCOM_IMAGE_NO_NETWORK() & ": " & vbCr & """" & VisualBasic6_Support.lib_3libbase_clsBaseFILE_DefInstance.sCOMfileBaseName(sImageFullPath, "\") & """"
                    End If
                    ' Puts the label at the image's left edge, a third of the way down, as wide as
                    ' the image: with top 600 and height 900 the label's top is 900, since \ is
                    ' integer division.
                    lbl.Move(CSng(img.left), CSng(img.top + img.height \ 3), CSng(img.width), lbl.Height)
                    lbl.Visible = True
                End If
            Else
                If VisualBasic6_Support.lib_3libbase_clsBaseFILE_DefInstance.bCOMfileExists(sImageFullPath) Then
                    img.Picture = VB6Methods.LoadPicture6(sImageFullPath)
                    COMimageResize(img, True, lAlignment, bAllowEnlargement)
                    bCOMdisplayImage = True
                    Exit Function
                End If
                If Not lbl Is Nothing Then
                    COMimageResize(img, False, lAlignment, True)
                    img.Picture = Nothing
                    img.Visible = True
                    lbl.Visible = False
                    lbl.AutoSize = True
                    ' An empty path gets the no-image message without a file name; a non-empty one
                    ' gets the not-found message with the base name.
                    If Len(sImageFullPath) <> 0 Then
                        lbl.Caption = VisualBasic6_Support.lib_3enum10_clsCOMconst_DefInstance.sgCOM_IMAGE_NOT_FOUND() & ": " & vbCr & """" & VisualBasic6_Support.lib_3libbase_clsBaseFILE_DefInstance.sCOMfileBaseName(sImageFullPath, "\") & """"
                    Else
                        lbl.Caption = VisualBasic6_Support.lib_3enum10_clsCOMconst_DefInstance.sgCOM_IMAGE_NO_IMAGE()
                    End If
                    lbl.Move(CSng(img.left), CSng(img.top + img.height \ 3), CSng(img.width), lbl.Height)
                    lbl.Visible = True
                    img.Visible = True
                End If
            End If
        Catch ex As Exception
            frmError.Warning("modShareCOM.bCOMdisplayImage", Err.Number, "Oops!")
        End Try
    End Function

    ''' <summary>
    ''' Runs the three whole-word rewrites in order, "pos" first, then "point of sale" and
    ''' "point-of-sale", each becoming "OE" or "Order Entry".
    ''' </summary>
    Public Sub COMstringReplacePOSwithOE(ByRef sInThisString As String)
        Try
            If bgCOMorderEntryInsteadOfPOS Then
                COMstringReplaceWord("pos", "OE", sInThisString, "point of sale", "Order Entry", "point-of-sale", "Order Entry")
            End If
        Catch ex As Exception
            frmError.Warning("modShareCOM.COMstringReplacePOSwithOE", Err.Number, "Oops!")
        End Try
    End Sub

    ''' <summary>
    ''' Replaces whole-word, case-insensitive matches of up to three search strings in place; the
    ''' passes run one after another, each on the text left by the previous pass, and the
    ''' replacement text is inserted with its own casing.
    ''' </summary>
    Public Sub COMstringReplaceWord(ByRef sFindThis As String, ByRef sReplaceWith As String, ByRef sInThisString As String, Optional ByRef sFindThis2 As String = "", Optional ByRef sReplaceWith2 As String = "", Optional ByRef sFindThis3 As String = "", Optional ByRef sReplaceWith3 As String = "")
        Dim bOK As Boolean
        Dim iPos As Integer
        Dim iLenAfter As Integer
        Dim iLenFind As Integer
        Try
            ' CompareMethod.Text makes the search ignore case, so "POS", "Pos" and "pos" all
            ' match.
            iPos = InStr(1, sInThisString, sFindThis, CompareMethod.Text)
            iLenFind = Len(sFindThis)
            While iPos
                bOK = True
                ' A match counts only if the character before it is one of the listed delimiters
                ' or the match starts the string, so "epos" is skipped.
                If iPos > 1 Then
                    If InStr(" ."",_|()`'~!@#$%^&*+=-*/\?><", Mid$(sInThisString, iPos - 1, 1)) < 1 Then
                        bOK = False
                    End If
                End If
                If bOK Then
                    iLenAfter = Len(sInThisString)
                    ' The character after the match must also be a delimiter, unless the match
                    ' ends the string: "POSTAL" fails on "T", while "POS." passes on the period.
                    If (iPos + iLenFind) <= iLenAfter Then
                        If InStr(" ."",_|()`'~!@#$%^&*+=-*/\?><", Mid$(sInThisString, iPos + iLenFind, 1)) < 1 Then
                            bOK = False
                        End If
                    End If
                End If
                If bOK Then
                    ' At position 1 the match either is the whole string, which is replaced
                    ' outright and ends the pass, or is followed by more text, which is kept after
                    ' the replacement.
                    If iPos = 1 Then
                        If iLenAfter = iLenFind Then
                            sInThisString = sReplaceWith
                            Exit While
                        Else
                            sInThisString = sReplaceWith & Mid$(sInThisString, iLenFind + 1)
                        End If
                    ElseIf (iPos + iLenFind) > iLenAfter Then
                        sInThisString = Left$(sInThisString, iLenAfter - iLenFind) & sReplaceWith
                    Else
                        sInThisString = Left$(sInThisString, iPos - 1) & sReplaceWith & Mid$(sInThisString, iPos + iLenFind)
                    End If
                End If
                ' The next search starts at iPos plus the replacement's length, past the inserted
                ' text, so a replacement that contains the search word is not matched again.
                iPos = InStr(iPos + Len(sReplaceWith), sInThisString, sFindThis, CompareMethod.Text)
            End While
            ' Runs only when a second search string was given; same delimiter rules as the first
            ' pass.
            If Len(sFindThis2) Then
                iPos = InStr(1, sInThisString, sFindThis2, CompareMethod.Text)
                iLenFind = Len(sFindThis2)
                While iPos
                    bOK = True
                    If iPos > 1 Then
                        If InStr(" ."",_|()`'~!@#$%^&*+=-*/\?><", Mid$(sInThisString, iPos - 1, 1)) < 1 Then
                            bOK = False
                        End If
                    End If
                    If bOK Then
                        iLenAfter = Len(sInThisString)
                        If (iPos + iLenFind) <= iLenAfter Then
                            If InStr(" ."",_|()`'~!@#$%^&*+=-*/\?><", Mid$(sInThisString, iPos + iLenFind, 1)) < 1 Then
                                bOK = False
                            End If
                        End If
                    End If
                    If bOK Then
                        If iPos = 1 Then
                            If iLenAfter = iLenFind Then
                                sInThisString = sReplaceWith2
                                Exit While
                            Else
                                sInThisString = sReplaceWith2 & Mid$(sInThisString, iLenFind + 1)
                            End If
                        ElseIf (iPos + iLenFind) > iLenAfter Then
                            sInThisString = Left$(sInThisString, iLenAfter - iLenFind) & sReplaceWith2
                        Else
                            sInThisString = Left$(sInThisString, iPos - 1) & sReplaceWith2 & Mid$(sInThisString, iPos + iLenFind)
                        End If
                    End If
                    iPos = InStr(iPos + Len(sReplaceWith2), sInThisString, sFindThis2, CompareMethod.Text)
                End While
            End If
            ' Third pass, also skipped when its search string is empty.
            If Len(sFindThis3) Then
                iPos = InStr(1, sInThisString, sFindThis3, CompareMethod.Text)
                iLenFind = Len(sFindThis3)
                While iPos
                    bOK = True
                    If iPos > 1 Then
                        If InStr(" ."",_|()`'~!@#$%^&*+=-*/\?><", Mid$(sInThisString, iPos - 1, 1)) < 1 Then
                            bOK = False
                        End If
                    End If
                    If bOK Then
                        iLenAfter = Len(sInThisString)
                        If (iPos + iLenFind) <= iLenAfter Then
                            If InStr(" ."",_|()`'~!@#$%^&*+=-*/\?><", Mid$(sInThisString, iPos + iLenFind, 1)) < 1 Then
                                bOK = False
                            End If
                        End If
                    End If
                    If bOK Then
                        If iPos = 1 Then
                            If iLenAfter = iLenFind Then
                                sInThisString = sReplaceWith3
                                Exit While
                            Else
                                sInThisString = sReplaceWith3 & Mid$(sInThisString, iLenFind + 1)
                            End If
                        ElseIf (iPos + iLenFind) > iLenAfter Then
                            sInThisString = Left$(sInThisString, iLenAfter - iLenFind) & sReplaceWith3
                        Else
                            sInThisString = Left$(sInThisString, iPos - 1) & sReplaceWith3 & Mid$(sInThisString, iPos + iLenFind)
                        End If
                    End If
                    iPos = InStr(iPos + Len(sReplaceWith3), sInThisString, sFindThis3, CompareMethod.Text)
                End While
            End If
        Catch ex As Exception
            frmError.Warning("modShareCOM.COMstringReplaceWord", Err.Number, "Oops!")
        End Try
    End Sub

End Module
