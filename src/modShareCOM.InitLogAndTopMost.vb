' Sets up module-wide settings at startup and offers helpers for logging, string splitting, colour
' lookup, window z-order and detecting the state of a development IDE window. COMinit reads INI
' values and preferences into shared globals: server name, PPP mode, application title,
' SKU/line/part mode, long customer ID, store presentation and the titlebar option. It calls the
' colour, preference and font-scale helpers first, and reads bgInIDE only after
' p_InDevelopmentEnvironment has run. lCOMgetStateOfIDEByThread enumerates a thread's windows with
' lCOMenumThreadWindowsLookingForIDE as the callback, and the two communicate only through the
' shared lmStateOfIDE field.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports VB6 = CodeArchitects.VB6Library
Imports CodeArchitects.VB6Library
Imports lib_3enum10
Imports System.Windows.Forms
Partial Module modShareCOM






    ''' <summary>
    ''' Any exception stops initialisation at the failing step and shows a warning, so every setting
    ''' after that step keeps whatever value it already had.
    ''' </summary>
    Public Sub COMinit(Optional ByRef hWnd As Integer = 0)
        Dim iLoop As Integer
        Dim sIncludeList As String
        Dim sHostIP As String
        Dim sFont As String


        sIncludeList = ""
        sHostIP = ""
        sFont = ""

        Try

            ' Seeds the VB random generator from the system timer, so later Rnd calls give
            ' different sequences on each run.
            Randomize()

            sgComboMagicSpecialCharacter = "."        'or "~" for tilda
            sgComboMagicNameCharacter = "="

            ' The numeric server mode is turned into a display name in sgServer, and a value not
            ' in the list keeps its number, e.g. 7 gives "Unknown? (7)".
            lgServer = VisualBasic6_Support.lib_3libbase_clsBaseINI_DefInstance.lINIsysReadLong("Mode", "Server", egSERVER.eSERVER_Eagle)
            If lgServer = egSERVER.eSERVER_Eagle Then
                sgServer = "Eagle"
            ElseIf lgServer = egSERVER.eSERVER_Falcon Then
                sgServer = "Falcon"
            ElseIf lgServer = egSERVER.eSERVER_Gemini Then
                sgServer = "Gemini"
            ElseIf lgServer = egSERVER.eSERVER_IMS Then
                sgServer = "IMS"
            ElseIf lgServer = 500 Then
                sgServer = "PACE"
            ElseIf lgServer = 900 Then
                sgServer = "Prism"
            Else
                sgServer = "Unknown? (" & CStr(lgServer) & ")"
            End If

            ' These helpers run before any of the bgInIDE checks further down.
            p_InDevelopmentEnvironment()
            COMcolorLoad()  'subroutine

            p_PreferenceRead()

            p_ComputeFontScale()

            ' When this flag is set, nothing more than a debug line happens here.
            bgForBill = VisualBasic6_Support.lib_3libbase_clsBaseINI_DefInstance.bINIsysReadBoolean("Mode", "ForWW", False)
            If bgForBill Then
                Debug.WriteLine("With special options for Pat Sample ON!")
            End If


            ' CBool turns the preference text into a Boolean, so text such as "True", "False" or a
            ' number works, but other text throws and is caught by the outer Catch, which ends
            ' initialisation.
            If VisualBasic6_Support.lib_3libbase_clsBaseCONST_DefInstance.bgBASE_IS_DOT_NET() Then
                If CBool(VisualBasic6_Support.lib_3libbase_clsBaseINI_DefInstance.sINIsysGetPreferenceNSeries("ForceSingleProcessor", CStr(False))) Then
                    Try
                        ' An affinity mask of 1 has only bit 0 set, which pins the process to the
                        ' first processor; a failure is only logged and does not stop
                        ' initialisation.
                        Process.GetCurrentProcess.ProcessorAffinity = 1
                        Call COMlogApp("ForceSingleProcessor succeeded", False)
                    Catch ex As System.Exception
                        Call COMlogApp("ForceSingleProcessor Failed (" & ex.Message & ")", False)
                    End Try
                End If
            End If

            ' One fixed host value always turns PPP mode on. Any other non-empty host must appear
            ' in the comma-wrapped list built from SupportList and SupportList1 to SupportList9. A
            ' non-empty host that is not in that list leaves bmModePPP unchanged.
            sHostIP = VB.UCase(VisualBasic6_Support.lib_3libbase_clsBaseINI_DefInstance.sINIsysReadString("TCPIP", "HostIP", ""))
            If sHostIP = "192.168.239.1" Then
                'VIRTUAL PORT
                bmModePPP = True
            ElseIf VB6Methods.Len6(sHostIP) Then
                'TCPIP PORT
                sIncludeList = "," & VB.UCase(VisualBasic6_Support.lib_3libbase_clsBaseINI_DefInstance.sINIsysReadString("TCPIP", "SupportList", "")) & ","
                ' Example: SupportList "A,B" and SupportList1 "C", with the rest empty, build
                ' ",A,B,C," followed by eight more commas, so host "C" matches ",C,".
                For iLoop = 1 To 9
                    sIncludeList = sIncludeList & VB.UCase(VisualBasic6_Support.lib_3libbase_clsBaseINI_DefInstance.sINIsysReadString("TCPIP", "SupportList" & CStr(iLoop), "")) & ","
                Next iLoop
                If InStr(sIncludeList, "," & sHostIP & ",") Then
                    bmModePPP = True
                End If
            Else
                bmModePPP = False
            End If

            ' In the IDE, the IDE-specific preference overrides the general one and falls back to
            ' it when unset; the title changes only when the exe name is POS, compared
            ' case-insensitively.
            bgCOMorderEntryInsteadOfPOS = VisualBasic6_Support.lib_3libbase_clsBaseINI_DefInstance.bINIsysGetPreference("OrderEntry", False)
            sgCOMapplicationTitle = My.Application.Info.Title
            If bgInIDE Then
                bgCOMorderEntryInsteadOfPOS = VisualBasic6_Support.lib_3libbase_clsBaseINI_DefInstance.bINIsysGetPreference("OrderEntryInIDE", bgCOMorderEntryInsteadOfPOS)
            End If
            If bgCOMorderEntryInsteadOfPOS Then
                If VB.UCase(VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.sCOMappExeName()) = "POS" Then
                    sgCOMapplicationTitle = "Order Entry"
                End If
            End If

            ' The IDE-specific value is tried first, then the general one; anything that does not
            ' give 1 to 3 falls back to the default mode, e.g. "5" gives the default.
            If bgInIDE Then
                lgCOMmodeSkuLinePart = VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(VisualBasic6_Support.lib_3libbase_clsBaseINI_DefInstance.sINIsysGetPreference("IDE_SkuLinePart_Mode", ""))
            End If
            If lgCOMmodeSkuLinePart < 1 Then
                lgCOMmodeSkuLinePart = VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(VisualBasic6_Support.lib_3libbase_clsBaseINI_DefInstance.sINIsysGetPreference("SkuLinePart_Mode", ""))
            End If
            If lgCOMmodeSkuLinePart < 1 Or _
                lgCOMmodeSkuLinePart > 3 Then
                lgCOMmodeSkuLinePart = egCOM_MODE_SKU_LINE_PART.eMODE_SKU_Default
            End If

            ' sFont is only reused here as a scratch string for text preferences. An empty value
            ' means False; otherwise bCOMcbool converts it.
            sFont = ""
            If bgInIDE Then
                sFont = VisualBasic6_Support.lib_3libbase_clsBaseINI_DefInstance.sINIsysGetPreference("IDE_CustIdLong_Mode", "")
            End If
            If VB6Methods.Len6(sFont) < 1 Then
                sFont = VisualBasic6_Support.lib_3libbase_clsBaseINI_DefInstance.sINIsysGetPreference("CustIdLong_Mode", "")
            End If
            If VB6Methods.Len6(sFont) < 1 Then
                bgCOMmodeLongCustomerID = False
            Else
                bgCOMmodeLongCustomerID = VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.bCOMcbool(sFont)
            End If

            ' Letters B to H pick a presentation. Empty text, any other letter, and lowercase
            ' letters, since Select Case compares exactly, all give the standard presentation.
            sFont = ""
            If bgInIDE Then
                sFont = VisualBasic6_Support.lib_3libbase_clsBaseINI_DefInstance.sINIsysGetPreference("IDE_StorePresentation_Mode", "")
            End If
            If VB6Methods.Len6(sFont) < 1 Then
                sFont = VisualBasic6_Support.lib_3libbase_clsBaseINI_DefInstance.sINIsysGetPreference("StorePresentation_Mode", "")
            End If
            If VB6Methods.Len6(sFont) < 1 Then
                lgCOMstorePresentation = egCOM_STORE_PRESENTATION.ePres_Std_Rgt
            Else
                Select Case sFont
                    Case "B"
                        lgCOMstorePresentation = egCOM_STORE_PRESENTATION.ePres_OrderCustId_Left
                    Case "C"
                        lgCOMstorePresentation = egCOM_STORE_PRESENTATION.ePres_OrderCustId_Rgt
                    Case "D"
                        lgCOMstorePresentation = egCOM_STORE_PRESENTATION.ePres_Search_Prefix_Left
                    Case "E"
                        lgCOMstorePresentation = egCOM_STORE_PRESENTATION.ePres_Search_Prefix_BuyBtn
                    Case "F"
                        lgCOMstorePresentation = egCOM_STORE_PRESENTATION.ePres_Search_Prefix_CnclBtn
                    Case "G"
                        lgCOMstorePresentation = egCOM_STORE_PRESENTATION.ePres_Search_Numeric_Left
                    Case "H"
                        lgCOMstorePresentation = egCOM_STORE_PRESENTATION.ePres_Search_Numeric_OrdBtn
                    Case Else
                        lgCOMstorePresentation = egCOM_STORE_PRESENTATION.ePres_Std_Rgt
                End Select
            End If

            ' The IDE variant overrides the general preference, using it as its default.
            bmPosCustInTitlebarOption = VisualBasic6_Support.lib_3libbase_clsBaseINI_DefInstance.bINIsysGetPreference("PosCustInTitlebar", False)
            If bgInIDE Then
                bmPosCustInTitlebarOption = VisualBasic6_Support.lib_3libbase_clsBaseINI_DefInstance.bINIsysGetPreference("PosCustInTitlebarIDE", bmPosCustInTitlebarOption)
            End If

            smHotFieldTooltipDefault = "Click here"
            smHotFieldTooltipPrefix = "Click here to "

            Exit Sub

        Catch ex As System.Exception
            frmError.Warning("COMinit", Err.Number, "A problem occurred during standard initialization. Please report this to " & VisualBasic6_Support.App6.CompanyName & ".")
        End Try
    End Sub

    ''' <summary>
    ''' Before the first write, an empty smLogFile triggers COMlogAppInit with an empty path.
    ''' bContinue chooses the continuing writer instead of the normal one. A failure shows a warning
    ''' that quotes the message rather than raising an error.
    ''' </summary>
    Public Sub COMlogApp(ByRef sMessage As String, Optional ByRef bContinue As Boolean = False)
        Dim sLogPath As String


        Try

            If 1 > VB6Methods.Len6(smLogFile) Then
                sLogPath = ""
                COMlogAppInit(sLogPath)
            End If

            If bContinue Then
                p_LogMessageContinues(smLogFile, sMessage)
            Else
                p_LogMessage(smLogFile, sMessage)
            End If

            Exit Sub

        Catch ex As System.Exception
            frmError.Warning("COMlogApp", Err.Number, "Unable to log the message '" & sMessage & "'.")
        End Try
    End Sub


    ''' <summary>
    ''' Splits the trimmed text on "|" into smSegment, 1-based, and returns the count. A "|" is
    ''' added at the end so the last piece is stored. Example: "a| b |c" gives "a", "b" and "c" and
    ''' returns 3. Empty input gives one empty segment, and "||" gives an empty segment between.
    ''' </summary>
    Public Function iCOMstringSegmentParse(ByRef sString As String) As Short
        Dim iLoop As Integer
        Dim iLen As Integer
        Dim sChar As String
        Dim sSegStr As String
        Dim sTempSegment As String


        'CLEAR PREVIOUS SEGMENTS PARSED
        sSegStr = Trim(sString) & "|"
        iLen = VB6Methods.Len6(sSegStr)
        sChar = ""
        sTempSegment = ""
        ' The array only grows and never shrinks, so slots above lmSegmentsUsed can still hold
        ' segments from an earlier call.
        lmSegmentsUsed = 0


        iCOMstringSegmentParse = CShort(lmSegmentsUsed)

        'PARSE
        If 1 > iLen Then
        Else

            sTempSegment = ""
            For iLoop = 1 To iLen
                sChar = Mid(sSegStr, iLoop, 1)

                If sChar = "|" Then
                    lmSegmentsUsed = lmSegmentsUsed + 1
                    ' Growing to lmSegments + 1 keeps the index lmSegmentsUsed valid and leaves
                    ' one spare slot.
                    If lmSegmentsUsed > lmSegments Then
                        lmSegments = lmSegmentsUsed
                        ReDim Preserve smSegment(lmSegments + 1)
                    End If

                    smSegment(lmSegmentsUsed) = Trim(sTempSegment)
                    sTempSegment = ""
                Else
                    'STORE DATA IN SEGMENT CACHE
                    sTempSegment = sTempSegment & sChar
                End If
            Next iLoop

            ' CShort throws if there are more than 32767 segments, and this function has no
            ' handler.
            iCOMstringSegmentParse = CShort(lmSegmentsUsed)
        End If

        Exit Function
    End Function

    ''' <summary>
    ''' Training mode, and after it offline mode, replace every colour except the warning colour
    ''' with a fixed value of their own. Otherwise each enum maps to its stored colour and unknown
    ''' values give 0. After an exception, a warning is shown and the result stays 0.
    ''' </summary>
    Public Function lCOMcolorValue(ByRef lColor As egCOM_COLOR) As Integer

        Try

            If bCOMmodeTraining Then
                If lColor = egCOM_COLOR.eCOLOR_Warning Then
                    lCOMcolorValue = lgColorWarn
                Else
                    lCOMcolorValue = 255
                End If
            ElseIf bCOMmodeOffline() Then
                If lColor = egCOM_COLOR.eCOLOR_Warning Then
                    lCOMcolorValue = lgColorWarn
                Else
                    lCOMcolorValue = 65280
                End If
            Else
                Select Case lColor
                    Case egCOM_COLOR.eCOLOR_Main1
                        lCOMcolorValue = lmColor1
                    Case egCOM_COLOR.eCOLOR_Main2
                        lCOMcolorValue = lmColor2
                    Case egCOM_COLOR.eCOLOR_Warning
                        lCOMcolorValue = lgColorWarn
                    Case egCOM_COLOR.eCOLOR_Toolbar
                        lCOMcolorValue = lgColorToolbar
                    Case egCOM_COLOR.eCOLOR_HotField
                        lCOMcolorValue = lgColorHotField
                    Case egCOM_COLOR.eCOLOR_Background
                        lCOMcolorValue = VisualBasic6_Support.lib_3libbase_clsBaseEDNCONST_DefInstance.lgEDN_FRM_THEME_1_BACKCOLOR_FORM()
                    Case Else
                        lCOMcolorValue = 0
                End Select
            End If

        Catch ex As System.Exception
            frmError.Warning("lCOMcolorValue", Err.Number, "Oops!")
        End Try
    End Function

    ''' <summary>
    ''' The window is made topmost, so it stays above non-topmost windows even when inactive.
    ''' SWP_NOSIZE and SWP_NOMOVE make SetWindowPos ignore the zero position and size, so only the
    ''' z-order changes. p_FormInit runs first whenever tmScreen.Right is still 0.
    ''' </summary>
    Public Sub COMformOnTopMost(ByRef frm As VB6Form)
        If tmScreen.Right = 0 Then
            p_FormInit()
        End If
        Call VisualBasic6_Support.lib_3enum10_clsNativeMethodsUser32_DefInstance.SetWindowPos(frm.hWnd, VisualBasic6_Support.lib_3enum10_clsNativeMethodsUser32_DefInstance.HWND_TOPMOST(), 0, 0, 0, 0, VisualBasic6_Support.lib_3enum10_clsNativeMethodsUser32_DefInstance.SWP_NOSIZE() Or VisualBasic6_Support.lib_3enum10_clsNativeMethodsUser32_DefInstance.SWP_NOMOVE())
    End Sub

    ''' <summary>
    ''' Same as COMformOnTopMost but uses HWND_TOP, which raises the window within its group without
    ''' making it topmost.
    ''' </summary>
    Public Sub COMformOnTop(ByRef frm As VB6Form)
        If tmScreen.Right = 0 Then
            p_FormInit()
        End If
        Call VisualBasic6_Support.lib_3enum10_clsNativeMethodsUser32_DefInstance.SetWindowPos(frm.hWnd, VisualBasic6_Support.lib_3enum10_clsNativeMethodsUser32_DefInstance.HWND_TOP(), 0, 0, 0, 0, VisualBasic6_Support.lib_3enum10_clsNativeMethodsUser32_DefInstance.SWP_NOSIZE() Or VisualBasic6_Support.lib_3enum10_clsNativeMethodsUser32_DefInstance.SWP_NOMOVE())
    End Sub

    ''' <summary>
    ''' Callback for EnumThreadWindows. It returns 1 so enumeration continues; after an exception it
    ''' returns 0, which stops enumeration. Each window whose class matches, compared
    ''' case-insensitively, overwrites lmStateOfIDE, so the last matching window decides: "[break]"
    ''' first, then "[design]", otherwise the bogus state.
    ''' </summary>
    Public Function lCOMenumThreadWindowsLookingForIDE(ByVal hWnd As Integer, ByVal lParam As Integer) As Integer
        Dim iTextSize As Integer
        Dim sClassName As String
        Dim sText As String


        sClassName = ""
        sText = ""

        Try

            ' GetClassName fills at most 255 characters and returns the length copied, which is
            ' used to cut off the padding.
            sClassName = Space(255)
            iTextSize = VisualBasic6_Support.lib_3enum10_clsNativeMethodsUser32_DefInstance.GetClassName(hWnd, sClassName, 255)
            sClassName = VB.Left(sClassName, iTextSize)

            If LCase(sClassName) = LCase(smCOM_VB6_IDE_CLASSNAME) Then
                iTextSize = VisualBasic6_Support.lib_3enum10_clsNativeMethodsUser32_DefInstance.GetWindowTextLength(hWnd)

                If iTextSize > 0 Then
                    'READ WINDOW CAPTION
                    sText = VB6Methods.String6(iTextSize + 1, 0)
                    iTextSize = VisualBasic6_Support.lib_3enum10_clsNativeMethodsUser32_DefInstance.GetWindowText(hWnd, sText, iTextSize + 1)
                    sText = VB.Left(sText, iTextSize)
                End If

                If InStr(sText, "[break]") Then
                    lmStateOfIDE = egCOM_VB6_IDE_STATE.eCOM_VB6_IDE_BREAK
                ElseIf InStr(sText, "[design]") Then
                    lmStateOfIDE = egCOM_VB6_IDE_STATE.eCOM_VB6_IDE_DESIGN
                Else
                    lmStateOfIDE = egCOM_VB6_IDE_STATE.eCOM_VB6_IDE_BOGUS
                End If

            End If

            lCOMenumThreadWindowsLookingForIDE = 1

            Exit Function

        Catch ex As System.Exception
            frmError.Warning("modShareCOM.lCOMenumThreadWindowsLookingForIDE", Err.Number, "Oops!")
        End Try
    End Function

    ''' <summary>
    ''' The state is reset to CLEARED before enumerating, so a thread with no matching window
    ''' returns CLEARED. Enumeration is skipped only when the state is already CLEARED and lThread
    ''' equals lmLastThread.
    ''' </summary>
    Public Function lCOMgetStateOfIDEByThread(ByRef lThread As Integer) As egCOM_VB6_IDE_STATE
        Try

            If lmStateOfIDE = egCOM_VB6_IDE_STATE.eCOM_VB6_IDE_CLEARED And lmLastThread = lThread Then
            Else
                lmStateOfIDE = egCOM_VB6_IDE_STATE.eCOM_VB6_IDE_CLEARED
                EnumThreadWindows(lThread, AddressOf lCOMenumThreadWindowsLookingForIDE, 0)
                lCOMgetStateOfIDEByThread = lmStateOfIDE
            End If

            Exit Function

        Catch ex As System.Exception
            frmError.Warning("modShareCOM.lCOMgetStateOfIDEByThread", Err.Number, "Oops!")
        End Try
    End Function


    ''' <summary>
    ''' Walks the tree depth-first and customises children before their container, so each container
    ''' is handled after all of its descendants.
    ''' </summary>
    Private Sub p_CustomPromptCustomizeControls(ByRef oControl As Control, ByVal bAutoSizeLabels As Boolean)
        Dim c As Object

        If oControl.HasChildren Then
            For Each c In oControl.Controls
                p_CustomPromptCustomizeControls(c, bAutoSizeLabels)
            Next
        End If

        p_CustomPromptCustomizeControl(oControl, bAutoSizeLabels)
    End Sub

End Module
