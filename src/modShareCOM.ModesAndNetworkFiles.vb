' Applies the custom prompt-screen font, appearance and border settings to a control based on its
' runtime type name. It also detects whether the program runs under a debugger or the VB6 IDE, and
' exposes the module's mode flags. It checks file and directory existence with timing, and builds
' window captions. The network checks share bgNetworkFilesOK and lmNetworkStatus: one slow lookup
' marks the network down, and later UNC lookups are then refused immediately. sCOMcaption reads
' bgInIDE, which p_InDevelopmentEnvironment sets, so the host suffix only appears once that
' detection has run.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports CodeArchitects.VB6Library

Partial Module modShareCOM

    ''' <summary>
    ''' Each setting is applied only when it is configured (non-empty name, size above zero, or a
    ''' non-null enum), so unset options leave the control's own value. Select Case runs only the
    ''' first matching Case, so a Label is handled by the first branch and never reaches the
    ''' "Frame", "Label" branch.
    ''' </summary>
    Private Sub p_CustomPromptCustomizeAppearance(ByRef oControl As Object)

        On Error GoTo ERROR1

        Dim oCtrl As Object
        Dim sCtrlType As String
        Dim sMsg As String

        oCtrl = oControl
        ' The type name string drives all dispatch below, and names not listed fall to Case Else.
        sCtrlType = VB6Methods.TypeName6(oControl)

        Select Case sCtrlType

            Case "Label"

                ' Len6 returns a number, and under Option Strict Off any nonzero length counts as
                ' True, so an empty font name is skipped.
                If VB6Methods.Len6(smCustomScreenFontName) Then
                    oCtrl.Font.Name = smCustomScreenFontName
                End If
                If fmCustomScreenFontSize > 0 Then
                    oCtrl.Font.Size = fmCustomScreenFontSize
                End If
                ' Only left-justified, borderless, non-wrapping labels are switched to AutoSize,
                ' letting them resize to fit the new font without reflowing multi-line or bordered
                ' labels.
                If oControl.Alignment = VBRUN.AlignmentConstants.vbLeftJustify And oControl.BorderStyle = VBRUN.FormBorderStyleConstants.vbBSNone And oControl.WordWrap = False Then
                    oCtrl.AutoSize = True
                End If

            Case "CheckBox", "ComboBox", "CommandButton", "Data", "DBCombo", "DBList", "DirListBox", "DriveListBox", "FileListBox", "ListBox", "OptionButton"

                If VB6Methods.Len6(smCustomScreenFontName) Then
                    oCtrl.Font.Name = smCustomScreenFontName
                End If
                If fmCustomScreenFontSize > 0 Then
                    oCtrl.Font.Size = fmCustomScreenFontSize
                End If

                If lmCustomScreenFieldAppearance <> lib_3enum10.egCOM_FIELD_APPEARANCE.lmCOM_FIELD_NULL Then
                    oControl.Appearance = lmCustomScreenFieldAppearance
                End If

            Case "Frame", "Label", "PictureBox", "Slider", "TextBox", "fpList", "VSPrinter"

                If VB6Methods.Len6(smCustomScreenFontName) Then
                    oCtrl.Font.Name = smCustomScreenFontName
                End If
                If fmCustomScreenFontSize > 0 Then
                    oCtrl.Font.Size = fmCustomScreenFontSize
                End If

                If lmCustomScreenFieldAppearance <> lib_3enum10.egCOM_FIELD_APPEARANCE.lmCOM_FIELD_NULL Then
                    oControl.Appearance = lmCustomScreenFieldAppearance
                End If
                If lmCustomScreenFieldBorderStyle <> lib_3enum10.egCOM_FIELD_BORDER_STYLE.lmCOM_FIELD_NULL Then
                    oControl.BorderStyle = lmCustomScreenFieldBorderStyle
                End If

            Case "DataGrid", "Function", "ListView", "MaskEdBox", "MonthView", "RichTextBox", "StatusBar", "TabStrip", "boxCatapult", "datCatapult", "tabCatapult", "SSCheck", "SSCommand", "SSFrame", "SSOption", "SSPanel", "SSRibbon", "SSTab", "cmbVirtual"

                If VB6Methods.Len6(smCustomScreenFontName) Then
                    oCtrl.Font.Name = smCustomScreenFontName
                End If
                If fmCustomScreenFontSize > 0 Then
                    oCtrl.Font.Size = fmCustomScreenFontSize
                End If

            ' "Function" was already matched by the previous Case, so only Line and MSChart
            ' controls run this branch.
            Case "Function", "Line", "MSChart"

                If lmCustomScreenFieldBorderStyle <> lib_3enum10.egCOM_FIELD_BORDER_STYLE.lmCOM_FIELD_NULL Then
                    oControl.BorderStyle = lmCustomScreenFieldBorderStyle
                End If

            Case "Image", "ProgressBar"

                If lmCustomScreenFieldAppearance <> lib_3enum10.egCOM_FIELD_APPEARANCE.lmCOM_FIELD_NULL Then
                    oControl.Appearance = lmCustomScreenFieldAppearance
                End If
                If lmCustomScreenFieldBorderStyle <> lib_3enum10.egCOM_FIELD_BORDER_STYLE.lmCOM_FIELD_NULL Then
                    oControl.BorderStyle = lmCustomScreenFieldBorderStyle
                End If
            Case "CommonDialog"

                If VB6Methods.Len6(smCustomScreenFontName) Then
                    ' CommonDialog takes FontName and FontSize directly rather than through a Font
                    ' object.
                    oControl.FontName = smCustomScreenFontName
                End If
                If fmCustomScreenFontSize > 0 Then
                    oControl.FontSize = fmCustomScreenFontSize
                End If

            Case "barCatapult", "Menu"
                'Appearance/BorderStyle don't apply to these objects

            Case "TCP", "Timer", "WinHook"
                'Appearance/BorderStyle don't apply to these objects
            Case "grdE4W20"
                'Appearance/BorderStyle don't apply to these objects

            Case Else
                ' An unrecognized control is left untouched and is reported only when change
                ' logging is on.
                If bmCustomPromptLogChanges Then
                    sMsg = "Control " & oCtrl.Name & " of Type: " & VB6Methods.TypeName6(oControl) & " is unrecognized. None of its properties were modified."
                    COMlogApp(sMsg, True)
                End If
        End Select

        oCtrl = Nothing

        Exit Sub

ERROR1:

        ' A late-bound property failure on a control lands here, and any settings after the
        ' failing one are not applied to that control.
        frmError.Warning("modShareCOM.p_CustomPromptCustomizeAppearance", Err.Number, "Oops!")


    End Sub

    ''' <summary>
    ''' Sets bgInIDE. Under .NET it is True when a debugger is attached; otherwise it is True when
    ''' the host executable's name ends in VB5.EXE or VB6.EXE.
    ''' </summary>
    Private Sub p_InDevelopmentEnvironment()

        Dim lLen As Integer
        Dim sName As String

        sName = ""

        On Error GoTo ERROR_p_InDevelopmentEnvironment

        If VisualBasic6_Support.lib_3libbase_clsBaseCONST_DefInstance.bgBASE_IS_DOT_NET() Then
            bgInIDE = Diagnostics.Debugger.IsAttached()
            If bgInIDE Then Debug.WriteLine("p_InDevelopmentEnvironment: We're in the Visual Studio IDE! Go kill some bugs!")
        Else
            'Is Microsoft Visual Basic running?
            '
            '1) Get module filename for the current executable. GetModuleFileName is the
            'Windows API routine that returns the filepath of the running application.
            sName = VB6Methods.String6(256, 0)
            ' The buffer is 256 null characters and 255 is passed as its size. The returned length
            ' counts the characters copied and is 0 on failure.
            lLen = VisualBasic6_Support.lib_3enum10_clsNativeMethodsKernel32_DefInstance.GetModuleFileName(VisualBasic6_Support.App6.hInstance, sName, 255)
            '2) Analyze the return value and see if the calling program is VB5.EXE or
            'VB6.EXE. If so, VB is running in the Development Environment.
            If lLen Then
                ' A name shorter than seven characters cannot end in either executable name.
                If lLen >= 7 Then
                    ' Cutting to lLen first drops the null padding, and then the last seven
                    ' characters are uppercased; for example "C:\VB98\vb6.exe" yields "VB6.EXE".
                    sName = UCase(VB.Right(VB.Left(sName, lLen), 7))
                    If sName = "VB5.EXE" Or sName = "VB6.EXE" Then
                        bgInIDE = True
                        Debug.WriteLine("p_InDevelopmentEnvironment: We're in the VB6 IDE! Don't forget to RECON!")
                    Else
                        bgInIDE = False
                    End If
                Else
                    bgInIDE = False
                End If
            Else
                bgInIDE = False
                Debug.WriteLine("p_InDevelopmentEnvironment: GetModuleFileName was unable to get the module file name.")
            End If
        End If
        Exit Sub

ERROR_p_InDevelopmentEnvironment:

        ' On error bgInIDE keeps whatever value it already had.
        frmError.Warning("modShareCOM.p_InDevelopmentEnvironment", Err.Number, "Oops!")


    End Sub

    ''' <summary>
    ''' Read-only views of the private mode flags; unlike these, training mode below also has a
    ''' setter.
    ''' </summary>
    Public Function bCOMmodeAlternate() As Boolean

        bCOMmodeAlternate = bmModeAlternate

    End Function
    Public Function bCOMmodeOffline() As Boolean

        bCOMmodeOffline = bmModeOffline

    End Function
    Public Function bCOMmodePPP() As Boolean

        bCOMmodePPP = bmModePPP

    End Function
    Public Property bCOMmodeTraining() As Boolean
        Get
            bCOMmodeTraining = bmModeTraining
        End Get
        Set(value As Boolean)
            bmModeTraining = value
        End Set
    End Property

    ''' <summary>
    ''' A UNC path is refused with False, without any network access, once network files have been
    ''' marked unusable. Local paths are always checked. A check slower than 10000 ms is treated as
    ''' a lost network.
    ''' </summary>
    Public Function bCOMnetworkFileDirExists(ByRef sDirectory As String) As Boolean

        Dim lTimeoutAt As Integer
        Dim lTickCount As Integer
        Dim lElapsedCount As Integer
        Dim sMsg As String

        On Error GoTo ERROR_bCOMnetworkFileExists

        If Not bgNetworkFilesOK Then
            '   Look for an open error...
            '   Don't allow any file access on the network if there is one
            If VB6Methods.Len6(sDirectory) > 2 Then
                If Left(sDirectory, 2) = "\\" Then
                    bCOMnetworkFileDirExists = False
                    Exit Function
                End If
            End If
        End If

        ' lTimeoutAt holds the start tick in milliseconds, and the difference below is the time
        ' the existence check took.
        lTimeoutAt = GetTickCount()
        bCOMnetworkFileDirExists = VisualBasic6_Support.lib_3libbase_clsBaseFILE_DefInstance.bCOMfileDirExists(sDirectory)
        lTickCount = GetTickCount()
        lElapsedCount = lTickCount - lTimeoutAt
        ' For example, a start of 1000 and an end of 12500 gives 11500, so the result is forced to
        ' False even if the directory exists. This applies to local paths too.
        If lElapsedCount > 10000 Then
            sMsg = "It appears that the Network Master is no longer available."
            COMlogApp(sMsg, False)
            sMsg = "Access to Network Master files is disabled."
            COMlogApp(sMsg, True)
            sMsg = "Timeout occurred trying to read '" & sDirectory & "'."
            COMlogApp(sMsg, True)
            ' Only an UP client is moved to DOWN; any other status is left as it is.
            If lmNetworkStatus = emCOM_NETWORK_STATUS.lmCOM_NETWORK_CLIENT_UP Then
                lmNetworkStatus = emCOM_NETWORK_STATUS.lmCOM_NETWORK_CLIENT_DOWN
            End If
            ' Clearing this makes later UNC lookups in both network checks return False at the
            ' guard above.
            bgNetworkFilesOK = False
            bCOMnetworkFileDirExists = False
            Exit Function
        End If

        Exit Function

ERROR_bCOMnetworkFileExists:

        ' After an error the function returns False unless a result was already assigned.
        frmError.Warning("modShareCOM.bCOMnetworkFileDirExists", Err.Number, "Oops!")

    End Function
    ''' <summary>
    ''' Same guard and timing as bCOMnetworkFileDirExists, but a file lookup is allowed only 5200
    ''' ms.
    ''' </summary>
    Public Function bCOMnetworkFileExists(ByRef sFileName As String) As Boolean

        Dim lTimeoutAt As Integer
        Dim lTickCount As Integer
        Dim lElapsedCount As Integer
        Dim sMsg As String


        On Error GoTo ERROR_bCOMnetworkFileExists

        If Not bgNetworkFilesOK Then
            '   Look for an open error...
            '   Don't allow any file access on the network if there is one
            If VB6Methods.Len6(sFileName) > 2 Then
                If Left(sFileName, 2) = "\\" Then
                    bCOMnetworkFileExists = False
                    Exit Function
                End If
            End If
        End If

        lTimeoutAt = GetTickCount()
        bCOMnetworkFileExists = VisualBasic6_Support.lib_3libbase_clsBaseFILE_DefInstance.bCOMfileExists(sFileName)
        lTickCount = GetTickCount()
        lElapsedCount = lTickCount - lTimeoutAt
        ' For example, a lookup taking 6000 ms counts as a timeout here, though the directory
        ' check would accept it.
        If lElapsedCount > 5200 Then
            sMsg = "It appears that the Network Master is no longer available."
            COMlogApp(sMsg, False)
            sMsg = "Access to Network Master files is disabled."
            COMlogApp(sMsg, True)
            sMsg = "Timeout occurred trying to read '" & sFileName & "'."
            COMlogApp(sMsg, True)
            If lmNetworkStatus = emCOM_NETWORK_STATUS.lmCOM_NETWORK_CLIENT_UP Then
                lmNetworkStatus = emCOM_NETWORK_STATUS.lmCOM_NETWORK_CLIENT_DOWN
            End If
            bgNetworkFilesOK = False
            bCOMnetworkFileExists = False
            Exit Function
        End If

        Exit Function

ERROR_bCOMnetworkFileExists:

        frmError.Warning("modShareCOM.bCOMnetworkFileExists", Err.Number, "Oops!")

    End Function


    ''' <summary>
    ''' Builds a title of the translated screen name, then store, terminal and user captions, with
    ''' the customer caption first when both the option and alternate mode are on, plus a status
    ''' suffix.
    ''' </summary>
    Public Function sCOMcaption(ByRef sScreenName As String) As String
        Dim sOffline_Renamed As String = ""
        Dim sHost As String
        Dim sName As String = ""
        Dim sLanguageString As String = ""
        Dim sTrainingStatus As String = ""

        sHost = ""
        sName = ""

        On Error GoTo ERROR_sCOMcaption

        ' Each caption part is initialised through its setter with blank arguments before first
        ' use.
        If VB6Methods.Len6(smCaptionStore) < 1 Then COMcaptionSetStore("", "")
        If VB6Methods.Len6(smCaptionTerminal) < 1 Then COMcaptionSetTerminal(0)
        If VB6Methods.Len6(smCaptionCustomer) < 1 Then COMcaptionSetCustomer("", "")

        sLanguageString = "Offline"
        sTrainingStatus = "Demonstration"
        sHost = "Host"
        sName = sScreenName

        ' The English literals are passed through the language service, so translated text appears
        ' in the caption.
        sLanguageString = VisualBasic6_Support.lib_3libbase_clsBaseLANG_DefInstance.sLANGtranslateString(sLanguageString, "", "", False)
        sTrainingStatus = VisualBasic6_Support.lib_3libbase_clsBaseLANG_DefInstance.sLANGtranslateString(sTrainingStatus, "", "", False)
        sHost = VisualBasic6_Support.lib_3libbase_clsBaseLANG_DefInstance.sLANGtranslateString(sHost, "", "", False)
        sName = VisualBasic6_Support.lib_3libbase_clsBaseLANG_DefInstance.sLANGtranslateString(sScreenName, "", "", False)

        ' Suffix priority: offline shows the translated "Offline", then local TCP mode shows
        ' "Demonstration", and only in the IDE is the host name shown; otherwise there is no
        ' suffix.
        If bCOMmodeOffline() Then
            sOffline_Renamed = "  -  " & sLanguageString
        Else
            If bgCOMtcpModeLocal = True Then
                sOffline_Renamed = "  -  " & sTrainingStatus
            Else
                If bgInIDE = True Then
                    sOffline_Renamed = "  -  " & sHost & ": " & sgCOMtcpHost
                End If
            End If
        End If

        If bmPosCustInTitlebarOption And bCOMmodeAlternate() Then
            ' RTrim removes the three spaces when the user caption is empty; for example, screen
            ' "Sales", store "S1" and terminal "T2" online outside the IDE give "Sales  -  S1
            ' T2".
            sCOMcaption = sName & "  -  " & smCaptionCustomer & "   " & smCaptionStore & "   " & smCaptionTerminal & RTrim("   " & smCaptionUser) & sOffline_Renamed
        Else
            sCOMcaption = sName & "  -  " & smCaptionStore & "   " & smCaptionTerminal & RTrim("   " & smCaptionUser) & sOffline_Renamed
        End If

        Exit Function

ERROR_sCOMcaption:

        ' After an error the caption returned is whatever was assigned before it, or nothing.
        frmError.Warning("modShareCOM.sCOMcaption", Err.Number, "Oops!")

    End Function


End Module
