' Loads, stores and converts customer display settings: position and size values kept in the
' Devices section of the system INI, a table of four built-in screen layouts, and schedule-driven
' display schemes. p_Init runs once per bInitialized cycle, reading the INI values into the public
' globals, flagging a saved position that falls outside the screen reported by Screen6, and
' parsing the four layout strings into ogCDDLayouts; CDDinit can force it to run again.
' CDDlayoutResize scales a parsed layout to a target size, CDDsaveLocation writes the globals
' back, and CDDschemeParse and sCDDschemeToProf convert a scheme between its text form and
' CDD_SCHEME_T. Each routine traps its own errors and reports them through frmError.Warning
' instead of raising them.
Option Strict Off
Option Explicit On

Imports lib_3libbase
Imports CodeArchitects.VB6Library

Module modShareCDD
    '#See Also: modShareDD090
    '#See Also: StringParse
    ' Handles Retail?.INI CustDisp| parsing

    ' CDD_SCHEME_ENTRY_T    None.  Defined in modShare
    ' CDD_SCHEME_T          None.  Defined in modShare

    Private bInitialized As Boolean
    ''' <summary>
    ''' Each layout string holds 33 pipe-separated fields read in order by CDDlayoutParse:
    ''' description, layout width and height, image area count, then top, left, width, height, font
    ''' name and font size for the receipt and totals areas, the same six for the marquee plus its
    ''' style, delay and scroll amount, and top, left, width, height for two image areas.
    ''' </summary>
    Private Const smLAYOUT_FS2I As String = "Square (4:3) Monitor w/2 Image Areas|1024|768|2|0|0|520|520|Courier New|15.36|520|0|520|200|MS Sans Serif|17.92|710|0|1028|48|MS Sans Serif|25.|1|30|3|0|520|504|378|378|520|504|342"
    Private Const smLAYOUT_WS1I As String = "Widescreen (8:5) Monitor w/1 Image Area|1440|900|1|0|0|469|666|Courier New|14.4|666|0|469|180|MS Sans Serif|16.8|846|0|1440|54|MS Sans Serif|24|1|30|3|0|469|931|846|282|981|0|0"
    Private Const smLAYOUT_FS1I As String = "Square (4:3) Monitor w/1 Image Area|1024|768|1|0|0|520|520|Courier New|15.36|520|0|520|200|MS Sans Serif|17.92|710|0|1028|48|MS Sans Serif|25.|1|30|3|0|520|504|710|222|335|0|0"
    Private Const smLAYOUT_xS1I As String = "Widescreen (16:9) Monitor w/1 Image Area|1920|1080|1|0|0|563|818|Courier New|16|818|0|563|216|MS Sans Serif|20|1024|0|1920|64|MS Sans Serif|28|1|30|3|0|564|1355|1024|282|981|0|0"
    ''' <summary>
    ''' Bounds are 0 to 4; p_Init fills only indexes 1 through 4, matching the lgCDD_LAYOUT_*_IDX
    ''' constants, so index 0 stays at its default value.
    ''' </summary>
    Public ogCDDLayouts() As CDD_LAYOUT_T = VB6ArrayMethods.CreateArray6(Of CDD_LAYOUT_T)(0, 4)
            ' the above and below values map to ogCDD_LAYOUT_? definitions below

    Public Const lgCDD_LAYOUT_FS2I_IDX As Int32 = 1
            '4:3 screen, 2 image areas
    Public Const lgCDD_LAYOUT_WS1I_IDX As Int32 = 2
            '8:5 screen, 1 image area
    Public Const lgCDD_LAYOUT_FS1I_IDX As Int32 = 3
            '4:3 screen, 1 image area
    Public Const lgCDD_LAYOUT_xS1I_IDX As Int16 = 4
            '16:9 screen, 1 image area
    Public Const lgCDD_LAYOUT_CNT As Int16 = 4

    ''' <summary>
    ''' Image area size strings are read from and written back to the INI as text; nothing in this
    ''' module parses them.
    ''' </summary>
    Public sgCDDImageAreaOneSize As String = ""
    Public sgCDDImageAreaTwoSize As String = ""

    ''' <summary>
    ''' True when the saved top or left is negative or lies past the screen's pixel height or width;
    ''' set by p_Init and recomputed by CDDsaveLocation.
    ''' </summary>
    Public bgCDDisLocated As Boolean

    ''' <summary>
    ''' Index into ogCDDLayouts, with 0 meaning none chosen; p_Init replaces 0 with
    ''' lgCDD_LAYOUT_FS2I_IDX when the saved position is off screen.
    ''' </summary>
    Public lgCDDlayout As Int32
    Public lgCDDtop As Int32
    Public lgCDDleft As Int32
    Public lgCDDwidth As Int32
    Public lgCDDheight As Int32
    ' these items retrieved from INI at formLoad()
    ' they are not always valid, always check Screen_X for
    ' max width/heigth before using!


    Private Sub p_Init()

        On Error GoTo UI_ERROR

        ' Later calls return at once; CDDinit clears the flag to force a fresh read. The flag is
        ' set only at the end, so a run that hits an error is retried on the next call.
        If bInitialized Then Exit Sub

        ' Saved values are read only when a customer display short name is configured; otherwise
        ' every global is reset to zero or empty so values from an earlier read do not survive a
        ' re-read.
        If Len6(lib_3libbase_clsBaseINI_DefInstance.sINIsysReadString("Devices", "CustDisp|ShortName", "")) > 0 Then
            lgCDDlayout = lib_3libbase_clsBaseINI_DefInstance.lINIsysReadLong("Devices", "CustDisp|s.CddLayout", 0)
            lgCDDtop = lib_3libbase_clsBaseINI_DefInstance.lINIsysReadLong("Devices", "CustDisp|s.CddTop", 0)
            lgCDDleft = lib_3libbase_clsBaseINI_DefInstance.lINIsysReadLong("Devices", "CustDisp|s.CddLeft", 0)
            lgCDDwidth = lib_3libbase_clsBaseINI_DefInstance.lINIsysReadLong("Devices", "CustDisp|s.CddWidth", 0)
            lgCDDheight = lib_3libbase_clsBaseINI_DefInstance.lINIsysReadLong("Devices", "CustDisp|s.CddHeight", 0)
            sgCDDImageAreaOneSize = lib_3libbase_clsBaseINI_DefInstance.sINIsysReadString("Devices", "CustDisp|s.CddImageAreaOneSize", "")
            sgCDDImageAreaTwoSize = lib_3libbase_clsBaseINI_DefInstance.sINIsysReadString("Devices", "CustDisp|s.CddImageAreaTwoSize", "")
        Else
            lgCDDlayout = 0
            lgCDDtop = 0
            lgCDDleft = 0
            lgCDDwidth = 0
            lgCDDheight = 0
            sgCDDImageAreaOneSize = ""
            sgCDDImageAreaTwoSize = ""
        End If

        bgCDDisLocated = False
        If lgCDDtop < 0 Then bgCDDisLocated = True
        ' Screen6 sizes are in twips, so dividing by twips per pixel gives pixels to compare with
        ' the saved coordinates. Example: on a 1024 by 768 pixel screen, a saved top of 768 or
        ' more, or a left of 1024 or more, marks the window as off screen.
        If lgCDDtop >= Screen6.Height \ Screen6.TwipsPerPixelY Then bgCDDisLocated = True
        If lgCDDleft < 0 Then bgCDDisLocated = True
        If lgCDDleft >= Screen6.Width \ Screen6.TwipsPerPixelX Then bgCDDisLocated = True
        ' An off-screen window with no saved layout falls back to the 4:3 two-image layout.
        If bgCDDisLocated And lgCDDlayout = 0 Then lgCDDlayout = lgCDD_LAYOUT_FS2I_IDX

        ' Re-parsing the constants on each full run of p_Init restores unscaled values if a caller
        ' has resized one of these table entries in place.
        CDDlayoutParse(smLAYOUT_FS2I, ogCDDLayouts(lgCDD_LAYOUT_FS2I_IDX))
        CDDlayoutParse(smLAYOUT_WS1I, ogCDDLayouts(lgCDD_LAYOUT_WS1I_IDX))
        CDDlayoutParse(smLAYOUT_FS1I, ogCDDLayouts(lgCDD_LAYOUT_FS1I_IDX))
        CDDlayoutParse(smLAYOUT_xS1I, ogCDDLayouts(lgCDD_LAYOUT_xS1I_IDX))

        bInitialized = True

        Exit Sub
UI_ERROR:
        ' Errors are reported but not raised, leaving bInitialized False.
        Call frmError.Warning("CDD.p_Init", Err.Number, "Oops!")
    End Sub


    ''' <summary>
    ''' True forces a fresh INI read and layout parse; the default False only initializes if that
    ''' has not happened yet.
    ''' </summary>
    Public Sub CDDinit(Optional ByRef bReRead As Boolean = False)

        On Error GoTo UI_ERROR

        If bReRead Then bInitialized = False
        Call p_Init()

        Exit Sub
UI_ERROR:
        Call frmError.Warning("CDD.CDDinit", Err.Number, "Oops!")
    End Sub


    ''' <summary>
    ''' Fills oLayout in place from a 33-field layout string by fixed position, taking text fields
    ''' with sGetSegment and numeric fields with lGetSegment. Image area 2 fields are read even for
    ''' one-image layouts.
    ''' </summary>
    Public Sub CDDlayoutParse(ByRef sLayout As String, ByRef oLayout As CDD_LAYOUT_T)

        On Error GoTo UI_ERROR

        Dim oParse As New StringParse

        oParse.sFullString = sLayout
        oLayout.sDescription = oParse.sGetSegment(1)
        oLayout.lLayoutWidth = oParse.lGetSegment(2)
        oLayout.lLayoutHeight = oParse.lGetSegment(3)
        oLayout.lImageAreaCnt = oParse.lGetSegment(4)
        oLayout.lReceiptTop = oParse.lGetSegment(5)
        oLayout.lReceiptLeft = oParse.lGetSegment(6)
        oLayout.lReceiptWidth = oParse.lGetSegment(7)
        oLayout.lReceiptHeight = oParse.lGetSegment(8)
        oLayout.sReceiptFontName = oParse.sGetSegment(9)
        oLayout.lReceiptFontSize = oParse.lGetSegment(10)
        oLayout.lTotalsTop = oParse.lGetSegment(11)
        oLayout.lTotalsLeft = oParse.lGetSegment(12)
        oLayout.lTotalsWidth = oParse.lGetSegment(13)
        oLayout.lTotalsHeight = oParse.lGetSegment(14)
        oLayout.sTotalsFontName = oParse.sGetSegment(15)
        oLayout.lTotalsFontSize = oParse.lGetSegment(16)
        oLayout.lMarqueeTop = oParse.lGetSegment(17)
        oLayout.lMarqueeLeft = oParse.lGetSegment(18)
        oLayout.lMarqueeWidth = oParse.lGetSegment(19)
        oLayout.lMarqueeHeight = oParse.lGetSegment(20)
        oLayout.sMarqueeFontName = oParse.sGetSegment(21)
        oLayout.lMarqueeFontSize = oParse.lGetSegment(22)
        oLayout.lMarqueeStyle = oParse.lGetSegment(23)
        oLayout.lMarqueeDelay = oParse.lGetSegment(24)
        oLayout.lMarqueeScrollAmount = oParse.lGetSegment(25)
        oLayout.lImageTop(1) = oParse.lGetSegment(26)
        oLayout.lImageLeft(1) = oParse.lGetSegment(27)
        oLayout.lImageWidth(1) = oParse.lGetSegment(28)
        oLayout.lImageHeight(1) = oParse.lGetSegment(29)
        oLayout.lImageTop(2) = oParse.lGetSegment(30)
        oLayout.lImageLeft(2) = oParse.lGetSegment(31)
        oLayout.lImageWidth(2) = oParse.lGetSegment(32)
        oLayout.lImageHeight(2) = oParse.lGetSegment(33)

        ' Ratio of the unscaled layout size, e.g. 1024/768 gives about 1.333 and 1920/1080 about
        ' 1.778.
        oLayout.dmAspectRation = oLayout.lLayoutWidth / oLayout.lLayoutHeight
        oParse = Nothing

        Exit Sub
UI_ERROR:
        Call frmError.Warning("DDPARSE.CDDlayoutParse", Err.Number, "Oops!")
    End Sub

    Public Sub CDDlayoutResize(ByRef oLayout As CDD_LAYOUT_T, ByVal lWidth As Int32, ByVal lHeight As Int32)
        'used to resize oLayout values to lWidth and lHeight
        'layout values are maintain in ARC 1024 x 768 structure
        'all callers must know difference between ARC and Actual
        ' dimensions are not resized

        On Error GoTo UI_ERROR

        Dim dmScaleFactor As Double

        ' A zero or negative target leaves the layout untouched.
        If lWidth <= 0 Or lHeight <= 0 Then Exit Sub

        ' The smaller of the width and height ratios is used so the scaled layout fits inside the
        ' target without distortion. Example: the 1024 by 768 layout into 1920 by 1080 gives 1.875
        ' for width and 1.40625 for height, so 1.40625 applies and a receipt width of 520 becomes
        ' CInt(731.25) = 731.
        dmScaleFactor = CDbl(lWidth) / CDbl(oLayout.lLayoutWidth)
        If dmScaleFactor > CDbl(lHeight) / CDbl(oLayout.lLayoutHeight) Then
            dmScaleFactor = CDbl(lHeight) / CDbl(oLayout.lLayoutHeight)
        End If

        ' CInt rounds to the nearest whole number, halves going to the even value. lLayoutWidth,
        ' lLayoutHeight and the marquee timing values are not changed, so resizing the same record
        ' twice applies the factor twice.
        oLayout.lReceiptTop = CInt(oLayout.lReceiptTop * dmScaleFactor)
        oLayout.lReceiptLeft = CInt(oLayout.lReceiptLeft * dmScaleFactor)
        oLayout.lReceiptWidth = CInt(oLayout.lReceiptWidth * dmScaleFactor)
        oLayout.lReceiptHeight = CInt(oLayout.lReceiptHeight * dmScaleFactor)
        oLayout.lReceiptFontSize = CInt(oLayout.lReceiptFontSize * dmScaleFactor)
        oLayout.lTotalsTop = CInt(oLayout.lTotalsTop * dmScaleFactor)
        oLayout.lTotalsLeft = CInt(oLayout.lTotalsLeft * dmScaleFactor)
        oLayout.lTotalsWidth = CInt(oLayout.lTotalsWidth * dmScaleFactor)
        oLayout.lTotalsHeight = CInt(oLayout.lTotalsHeight * dmScaleFactor)
        oLayout.lTotalsFontSize = CInt(oLayout.lTotalsFontSize * dmScaleFactor)
        oLayout.lMarqueeTop = CInt(oLayout.lMarqueeTop * dmScaleFactor)
        oLayout.lMarqueeLeft = CInt(oLayout.lMarqueeLeft * dmScaleFactor)
        oLayout.lMarqueeWidth = CInt(oLayout.lMarqueeWidth * dmScaleFactor)
        oLayout.lMarqueeHeight = CInt(oLayout.lMarqueeHeight * dmScaleFactor)
        oLayout.lMarqueeFontSize = CInt(oLayout.lMarqueeFontSize * dmScaleFactor)
        ' Image areas beyond lImageAreaCnt keep their parsed values.
        If oLayout.lImageAreaCnt > 0 Then
            oLayout.lImageTop(1) = CInt(oLayout.lImageTop(1) * dmScaleFactor)
            oLayout.lImageLeft(1) = CInt(oLayout.lImageLeft(1) * dmScaleFactor)
            oLayout.lImageWidth(1) = CInt(oLayout.lImageWidth(1) * dmScaleFactor)
            oLayout.lImageHeight(1) = CInt(oLayout.lImageHeight(1) * dmScaleFactor)
        End If
        If oLayout.lImageAreaCnt > 1 Then
            oLayout.lImageTop(2) = CInt(oLayout.lImageTop(2) * dmScaleFactor)
            oLayout.lImageLeft(2) = CInt(oLayout.lImageLeft(2) * dmScaleFactor)
            oLayout.lImageWidth(2) = CInt(oLayout.lImageWidth(2) * dmScaleFactor)
            oLayout.lImageHeight(2) = CInt(oLayout.lImageHeight(2) * dmScaleFactor)
        End If

        Exit Sub
UI_ERROR:
        Call frmError.Warning("DDPARSE.CDDlayoutResize", Err.Number, "Oops!")
    End Sub

    ''' <summary>
    ''' Writes the layout, position and size globals to the Devices section, recomputes
    ''' bgCDDisLocated against the current screen, then writes the image area size strings.
    ''' </summary>
    Public Sub CDDsaveLocation()

        On Error GoTo UI_ERROR

        Call lib_3libbase_clsBaseINI_DefInstance.INIsysWriteLong("Devices", "CustDisp|s.CddLayout", lgCDDlayout)
        Call lib_3libbase_clsBaseINI_DefInstance.INIsysWriteLong("Devices", "CustDisp|s.CddTop", lgCDDtop)
        Call lib_3libbase_clsBaseINI_DefInstance.INIsysWriteLong("Devices", "CustDisp|s.CddLeft", lgCDDleft)
        Call lib_3libbase_clsBaseINI_DefInstance.INIsysWriteLong("Devices", "CustDisp|s.CddWidth", lgCDDwidth)
        Call lib_3libbase_clsBaseINI_DefInstance.INIsysWriteLong("Devices", "CustDisp|s.CddHeight", lgCDDheight)


        bgCDDisLocated = False
        If lgCDDtop < 0 Then bgCDDisLocated = True
        If lgCDDtop > Screen6.Height \ Screen6.TwipsPerPixelY Then bgCDDisLocated = True
        If lgCDDleft < 0 Then bgCDDisLocated = True
        If lgCDDleft > Screen6.Width \ Screen6.TwipsPerPixelX Then bgCDDisLocated = True

        Call lib_3libbase_clsBaseINI_DefInstance.INIsysWriteString("Devices", "CustDisp|s.CddImageAreaOneSize", sgCDDImageAreaOneSize)
        Call lib_3libbase_clsBaseINI_DefInstance.INIsysWriteString("Devices", "CustDisp|s.CddImageAreaTwoSize", sgCDDImageAreaTwoSize)

        Exit Sub
UI_ERROR:
        Call frmError.Warning("CDD.CDDsaveLocation", Err.Number, "Oops!")
    End Sub

    ''' <summary>
    ''' Fills oScheme from a profile string whose entries are split with the StringParse default
    ''' separator and whose fields within an entry are split on ^. An H entry sets the scheme type
    ''' and marquee settings, each D entry appends one schedule entry, and entries with any other
    ''' tag or only one field are ignored.
    ''' </summary>
    Public Sub CDDschemeParse(ByRef oScheme As CDD_SCHEME_T, ByRef sScheme As String)

        On Error GoTo UI_ERROR

        Dim lIdx As Int32
        Dim lCnt As Int32
        Dim oPSmain As StringParse
        Dim oPSentries As StringParse

        Call p_Init()

        oScheme.sProf = sScheme
        ' The count is reset but oEntries is not cleared; ReDim Preserve below resizes it as
        ' entries arrive, so entries occupy indexes 1 through lEntryCnt and index 0 is unused.
        oScheme.lEntryCnt = 0

        oPSmain = New StringParse
        oPSentries = New StringParse
        oPSentries.sSeparator = "^"
        oPSmain.sFullString = sScheme
        lCnt = oPSmain.lCount
        For lIdx = 1 To lCnt
            oPSentries.sFullString = oPSmain.sGetSegment(lIdx)
            ' If several H entries appear, the last one wins.
            If oPSentries.sGetSegment(1) = "H" And oPSentries.lCount > 1 Then
                oScheme.sType = oPSentries.sGetSegment(2)
                oScheme.lMarqueeStyle = oPSentries.lGetSegment(3)
                oScheme.lMarqueeDelay = oPSentries.lGetSegment(4)
                oScheme.lMarqueeScrollAmount = oPSentries.lGetSegment(5)
                ' The font name is fixed here rather than read, although sCDDschemeToProf writes
                ' it as a sixth header field.
                oScheme.sMarqueeFontName = "MS Sans Serif"

            ElseIf oPSentries.sGetSegment(1) = "D" And oPSentries.lCount > 1 Then
                oScheme.lEntryCnt = oScheme.lEntryCnt + 1
                ReDim Preserve oScheme.oEntries(oScheme.lEntryCnt)
                With oScheme.oEntries(oScheme.lEntryCnt)
                    ' Field 2 of a D entry is skipped; sCDDschemeToProf writes it empty. Dates go
                    ' through qDATEparseUnknown, times through lTIMEparseDisplay, and fields 9 to
                    ' 15 are the Monday to Sunday flags.
                    .sType = oPSentries.sGetSegment(3)
                    .sValue = oPSentries.sGetSegment(4)
                    .qEffectiveDate = lib_3libbase_clsBaseDATE_DefInstance.qDATEparseUnknown(oPSentries.sGetSegment(5))
                    .qExpirationDate = lib_3libbase_clsBaseDATE_DefInstance.qDATEparseUnknown(oPSentries.sGetSegment(6))
                    .lStartTime = lib_3libbase_clsTIME_DefInstance.lTIMEparseDisplay(oPSentries.sGetSegment(7))
                    .lEndTime = lib_3libbase_clsTIME_DefInstance.lTIMEparseDisplay(oPSentries.sGetSegment(8))
                    .bMonday = oPSentries.bGetSegment(9)
                    .bTueday = oPSentries.bGetSegment(10)
                    .bWednesday = oPSentries.bGetSegment(11)
                    .bThursday = oPSentries.bGetSegment(12)
                    .bFriday = oPSentries.bGetSegment(13)
                    .bSaturday = oPSentries.bGetSegment(14)
                    .bSunday = oPSentries.bGetSegment(15)
                End With
            End If

        Next

        oPSmain = Nothing
        oPSentries = Nothing

        Exit Sub
UI_ERROR:
        Call frmError.Warning("CDD.CDDschemeParse", Err.Number, "Oops!")
    End Sub

    ''' <summary>
    ''' Builds the text form read by CDDschemeParse: one H entry, then one D entry per item in
    ''' oEntries from 1 to lEntryCnt, with fields joined by ^ inside each entry and entries joined
    ''' by the StringParse default separator. Dates use the internal date format and times the
    ''' HHMMSS format.
    ''' </summary>
    Public Function sCDDschemeToProf(ByRef oScheme As CDD_SCHEME_T) As String

        On Error GoTo UI_ERROR

        Dim lIdx As Int32
        Dim lCnt As Int32
        Dim oPSmain As StringParse
        Dim oPSentries As StringParse

        Call p_Init()

        ' Stays empty if an error is trapped, since the result is assigned only at the end.
        sCDDschemeToProf = ""

        oPSmain = New StringParse
        oPSentries = New StringParse

        oPSmain.sSeparator = "^"
        oPSmain.AddSegment("H")
        oPSmain.AddSegment(oScheme.sType)
        oPSmain.AddSegment(CStr(oScheme.lMarqueeStyle))
        oPSmain.AddSegment(CStr(oScheme.lMarqueeDelay))
        oPSmain.AddSegment(CStr(oScheme.lMarqueeScrollAmount))
        oPSmain.AddSegment(oScheme.sMarqueeFontName)
        oPSentries.AddSegment(oPSmain.sFullString)

        ' With lEntryCnt of 0 the result holds only the H entry.
        For lIdx = 1 To oScheme.lEntryCnt
            With oScheme.oEntries(lIdx)
                ' oPSmain is reused for each D entry, so it is cleared first to drop the previous
                ' entry's fields.
                oPSmain.Clear()
                oPSmain.AddSegment("D")
                oPSmain.AddSegment("")
                oPSmain.AddSegment(.sType)
                oPSmain.AddSegment(.sValue)
                oPSmain.AddSegment(lib_3libbase_clsBaseDATE_DefInstance.sDATEformatInternal(.qEffectiveDate))
                oPSmain.AddSegment(lib_3libbase_clsBaseDATE_DefInstance.sDATEformatInternal(.qExpirationDate))
                oPSmain.AddSegment(lib_3libbase_clsTIME_DefInstance.sTIMEformatSpecific(.lStartTime, lib_3libbase_clsBaseCOM_DefInstance.sgFORMAT_TIME_HHMMSS))
                oPSmain.AddSegment(lib_3libbase_clsTIME_DefInstance.sTIMEformatSpecific(.lEndTime, lib_3libbase_clsBaseCOM_DefInstance.sgFORMAT_TIME_HHMMSS))
                oPSmain.AddSegment(lib_3libbase_clsBaseCOM_DefInstance.sCOMcstrFromBool(.bMonday))
                oPSmain.AddSegment(lib_3libbase_clsBaseCOM_DefInstance.sCOMcstrFromBool(.bTueday))
                oPSmain.AddSegment(lib_3libbase_clsBaseCOM_DefInstance.sCOMcstrFromBool(.bWednesday))
                oPSmain.AddSegment(lib_3libbase_clsBaseCOM_DefInstance.sCOMcstrFromBool(.bThursday))
                oPSmain.AddSegment(lib_3libbase_clsBaseCOM_DefInstance.sCOMcstrFromBool(.bFriday))
                oPSmain.AddSegment(lib_3libbase_clsBaseCOM_DefInstance.sCOMcstrFromBool(.bSaturday))
                oPSmain.AddSegment(lib_3libbase_clsBaseCOM_DefInstance.sCOMcstrFromBool(.bSunday))
                oPSentries.AddSegment(oPSmain.sFullString)
            End With
        Next

        sCDDschemeToProf = oPSentries.sFullString

        Exit Function
UI_ERROR:
        Call frmError.Warning("CDD.sCDDschemeToProf", Err.Number, "Oops!")
    End Function

End Module
