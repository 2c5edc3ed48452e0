Option Strict Off
Option Explicit On

Imports CodeArchitects.VB6Library
Imports lib_3enum10
Imports lib_3libbase

Partial Module modShareCOM

    Public Sub COMcontrolArrayUnload(ByRef oControlArray As Object, _
                                    ByVal lControlIndex As Integer)
        ' The call is late-bound, so the object must expose Unload at run time.
        oControlArray.Unload(lControlIndex)
    End Sub
    Public Function bCOMfileCopyConfirm(ByRef sFrom As String, _
                                        ByRef sTo As String) As Boolean
        '************************************************************************************
        ' Purpose: Copies one file to another overwriting any existing file after confirming
        '      if the target file exists.
        '  Inputs: sFrom = Full path/filename to copy from
        '          sTo = Full path/filename to copy to
        ' Outputs: bCOMfileCopyConfirm = TRUE if successful, FALSE if cancelled or error
        ' Strategy: Make sure from exists
        '           If to exists, ask the user before overwriting it.
        '*************************************************************************************
        Dim sSubPrompt As String = ""
        Dim lResult As Integer
        Dim sTarget As String = ""
        Dim sInfo As String = ""
        Dim iError As Short
        Dim sError As String
        On Error GoTo bCOMfileCopyConfirm_Error

        Debug.WriteLine("bCOMfileCopyConfirm: Copy from " & sFrom & " to " & sTo & " with confirmation.")

        'Make sure from exists
        If Len(Dir6(sFrom)) = 0 Then
            ' Err.Raise jumps to the handler, which reports error 53 to the user. Resume Next then
            ' returns to the line below, so a missing source is both shown and returned as False.
            Err.Raise(53) 'File not found
            bCOMfileCopyConfirm = False
            Exit Function
        End If
        bCOMfileCopyConfirm = True

        If Len(Dir6(sTo)) > 0 Then
            If bCOMfileCopyConfirm Then
                ' The size is grouped with thousands separators, e.g. 1234567 bytes shows as
                ' "1,234,567". An empty file shows "0".
                sSubPrompt = "   Date: " + Format6(FileDateTime6(sFrom), " mmm dd, yyyy   hh:nn:ss") + "   Size: " + Format6(FileLen(sFrom), "###,###,##0") + " bytes"
                sTarget = "   Date: " + Format6(FileDateTime6(sTo), " mmm dd, yyyy   hh:nn:ss") + "   Size: " + Format6(FileLen(sTo), "###,###,##0") + " bytes"
                sInfo = _
                        "Copy" + vbCr + _
                        "   " + sFrom + vbCr + _
                        sSubPrompt + vbCr + vbCr + _
                        "Over" + vbCr + _
                        "   " + sTo + vbCr + _
                        sTarget
                lResult = lib_3enum10_clsNativeMethodsUser32_DefInstance.MessageBeep(lib_3enum10_clsCOMconst_DefInstance.MB_ICONQUESTION)
                ' MB_DEFBUTTON2 makes Cancel the default, so pressing Enter does not overwrite.
                ' Only an explicit Cancel clears the flag; any other return lets the copy go
                ' ahead.
                If iMSGbx(sInfo, CType(lib_3enum10_clsCOMconst_DefInstance.MB_OKCANCEL Or lib_3enum10_clsCOMconst_DefInstance.MB_ICONQUESTION Or lib_3enum10_clsCOMconst_DefInstance.MB_DEFBUTTON2, lib_3enum10.egMSG_INPUT), "Are you sure?") = egIDCANCEL Then
                    bCOMfileCopyConfirm = False
                End If
            End If
        End If

        If bCOMfileCopyConfirm Then 'Successful copy
            ' This runs only after the source was found and any overwrite was confirmed. An
            ' existing target is replaced.
            FileCopy(sFrom, sTo)
        End If
        Exit Function

' Any error, including FileCopy failing, is reported and sets the result False. Resume Next then
' continues at the following line. Nothing after the flag is first set makes it True again, so a
' failure before the copy always skips it.
bCOMfileCopyConfirm_Error:

        iError = CShort(Err.Number)
        sError = "FileCopyConfirm from " & sFrom & vbCr & "to " & sTo & " failed."
        frmError.Warning("modShareCOM.bCOMfileCopyConfirm", iError, sError)
        bCOMfileCopyConfirm = False
        Resume Next

    End Function
    Private Function p_bNetworkCheckLevel(Optional ByRef bNoUI As Boolean = False) As Boolean
        '************************************************************************************
        ' Purpose: Compare local version against network version.  Be sure software is up to
        '           to level.
        '  Inputs: bNoUI = TRUE to skip the messages to the user
        'Outputs: p_bNetworkCheckLevel = false if the network software is at a lower level
        '			  than the local software, otherwise true
        '          if the local software is older, the user is offered Setup and the program exits
        '******************************************************************************************
        Dim sNennet As String = ""
        Dim sNenLocal As String = ""
        Dim sNetRev As String = ""
        Dim sLocRev As String = ""
        Dim sInfo As String = ""

        p_bNetworkCheckLevel = True

        Try
            ' Running in the IDE, with no Install directory, or with no readable 3Setup.ini there
            ' counts as up to level.
            If bgInIDE Then Exit Try

            sNennet = lib_3libbase_clsBaseINI_DefInstance.sINIsysGetDirectory("Install", True, False)
            If Len(sNennet) = 0 Then Exit Try

            sNenLocal = lib_3libbase_clsBaseFILE_DefInstance.sCOMfileAddPath(sNennet, "3Setup.ini", "\", False)
            If lib_3libbase_clsBaseFILE_DefInstance.bCOMfileExists(sNenLocal) Then
                sNetRev = lib_3libbase_clsBaseINI_DefInstance.sINIgenReadString("PCO", "BuildVersion", sNenLocal, "")
                If Len(sNetRev) Then
                    sLocRev = lib_3libbase_clsBaseINI_DefInstance.sINIsysReadString("PCO", "BuildVersion", "")
                    ' Versions are compared as text, character by character, not as numbers, so
                    ' build strings need one fixed-width layout. For example "9.1" sorts after
                    ' "10.0", and an empty local version sorts below any network version, so such
                    ' a station is treated as outdated.
                    If sLocRev < sNetRev Then
                        COMlogApp("Software needs to be updated from " & sLocRev & " to " & sNetRev & ".", False)
                        sInfo = "The Eagle for Windows software on this system must be updated before this program can run." & _
                                vbCr & "Please try again after Setup has been run to update the software."
                        sInfo = sInfo + vbCr + vbCr + _
                                "Current Version: " + sLocRev + "    New Version: " + sNetRev
                        sInfo = sInfo + vbCr + vbCr + _
                                "Would you like to run Setup now to update this station?"
                        lib_3enum10_clsNativeMethodsUser32_DefInstance.MessageBeep(1)
                        If bNoUI = False Then
                            If iMSGbx(sInfo, CType(lib_3enum10_clsCOMconst_DefInstance.MB_YESNO Or lib_3enum10_clsCOMconst_DefInstance.MB_ICONQUESTION, lib_3enum10.egMSG_INPUT), "Software Must Be Updated") = egIDYES Then
                                lib_3libbase_clsBaseEXEC_DefInstance.COMexecApp(lib_3libbase_clsBaseFILE_DefInstance.sCOMfileAddPath(sNennet, "Setup.exe", "\", False), egEXEC_WINDOW_STYLE.EXEC_NORMALOP)
                            End If
                        End If
                        ' The program shuts down whatever the user answers, and also when bNoUI is
                        ' set. Only the case where the network copy is older returns False to the
                        ' caller.
                        COMunloadAllForms(False)
                        COMexit(False)

                    ElseIf sLocRev > sNetRev Then
                        COMlogApp("NetMaster needs to be updated from " & sNetRev & " to " & sLocRev & ".", False)
                        sInfo = "The Eagle for Windows software on the NetMaster must be updated to " & sLocRev & "."
                        sInfo = sInfo + vbCr + vbCr + _
                                "Current Version: " + sLocRev + "    NetMaster Version: " + sNetRev
                        sInfo = sInfo + vbCr + vbCr + _
                                "Until this is done, NetMaster features are not available."
                        lib_3enum10_clsNativeMethodsUser32_DefInstance.MessageBeep(1)
                        If bNoUI = False Then MSGbx(sInfo, egMSG_INPUT.egMB_OK, "NetMaster Must Be Updated")
                        p_bNetworkCheckLevel = False
                    End If
                End If
            End If

        Catch ex As Exception
            ' The result keeps whatever was already set, normally True, so an unexpected failure
            ' does not block startup.
            frmError.Warning("modShareCOM.p_bNetworkCheckLevel", Err.Number, "Oops!")
        End Try

    End Function
    Private Sub p_PreferenceRead()
        Try
            'Get Preferences from 3SETUP.INI
            tgComPref.bBloxMessagesNoBeep = lib_3libbase_clsBaseINI_DefInstance.bINIsysGetPreference("BloxMessagesNoBeep", False)
            tgComPref.bEditAssumeNoDecimals = lib_3libbase_clsBaseINI_DefInstance.bINIsysGetPreference("EditAssumeNoDecimals", False)
            tgComPref.bEditAssumeNoDecimalsPOS = lib_3libbase_clsBaseINI_DefInstance.bINIsysGetPreference("EditAssumeNoDecimalsPOS", False)
            ' This field is fed from the KeybufAllowNumLockOff key.
            tgComPref.bKeybufObeyNumLock = lib_3libbase_clsBaseINI_DefInstance.bINIsysGetPreference("KeybufAllowNumLockOff", False)
            ' The preference is inverted: services fail on busy unless CompatibilityServiceFailOK
            ' is set.
            bgCOMeagleServicesFailOnBusy = Not lib_3libbase_clsBaseINI_DefInstance.bINIsysGetPreference("CompatibilityServiceFailOK", False)

        Catch ex As Exception
            frmError.Warning("modShareCOM.p_PreferenceRead", Err.Number, "Oops!")
        End Try

    End Sub
    Private Function p_sCustomPromptByLabel(ByVal lCustomPromptID As lib_3enum10.egCOM_CUSTOM_PROMPT, _
                                            ByVal sLabel As String) As String
        'given a label like "Empty" and a custom prompt resource ID, loop thru the custom prompt structure array
        'to find a match for the label and return the replacement prompt if defined.
        Dim iCount As Integer
        Dim iIndex As Integer
        Dim sIDbyLabel() As String
        Dim sStdByLabel() As String
        Dim sReplace As String = ""
        Try
            p_sCustomPromptByLabel = sLabel
            sReplace = ""
            iIndex = p_lCustomPromptArrayIndex(lCustomPromptID)
            ' The index is range-checked, so an unknown prompt ID returns the label unchanged.
            If iIndex >= 0 And iIndex <= UBound6(tmCustomPrompt) Then
                'SPLIT the ID string into an array of labels. If it's one of these labels, the corresponding label
                ' in the standard prompt array is what we want.
                sIDbyLabel = Split6(tmCustomPrompt(iIndex).sIDString, "|")  'Separate a list of possible labels. Index in this array determines standard prompt array index.
                sStdByLabel = Split6(tmCustomPrompt(iIndex).sReplaceString, "|") 'Separate a list of replacmemnt prompts
                For iCount = 0 To UBound6(sIDbyLabel)
                    If sLabel = sIDbyLabel(iCount) Then 'Found it
                        If iCount <= UBound6(sStdByLabel) Then
                            sReplace = sStdByLabel(iCount)
                            If Len(sReplace) = 0 Then sReplace = sLabel
                        Else
                            sReplace = sLabel 'no corresponding prompt defined. Use the only prompt we have.
                        End If
                        Exit For
                    End If
                Next
            End If
            If Len(sReplace) Then p_sCustomPromptByLabel = sReplace

        Catch ex As Exception
            frmError.Warning("modShareCOM.p_sCustomPromptByLabel", Err.Number, "Oops!")
        End Try

    End Function
    Private Function p_sColorLoadBitmap(ByRef sBitmap As String, _
                                        Optional ByRef sAlternate As String = "") As String
        '************************************************************************************
        ' Purpose: Return path to the txXX.bmp or xx.bmp, whichever exists, for the given bitmap
        '  Inputs: sBitmap = base name of bitmap desired (XX or to derive TxXX)
        '          sAlternate = value returned if no bitmap is found
        'Outputs: p_sColorLoadBitmap = image file path
        ' Strategy: If TxXX.bmp exists, return the image file path
        '			else if xx.bmp exists, return the image file path
        '			else return sAlternate
        '*************************************************************************************
        Dim sImage As String = ""

        Try
            p_sColorLoadBitmap = ""
            ' Names shorter than two characters skip the file search and return sAlternate.
            If Len(sBitmap) < 2 Then
                p_sColorLoadBitmap = sAlternate
                Exit Try
            End If
            ' The "Tx" variant is preferred over the plain name.
            sImage = lib_3libbase_clsBaseFILE_DefInstance.sCOMfileImage("Tx" + sBitmap + ".bmp")
            If lib_3libbase_clsBaseFILE_DefInstance.bCOMfileExists(sImage) Then p_sColorLoadBitmap = sImage : Exit Try
            sImage = lib_3libbase_clsBaseFILE_DefInstance.sCOMfileImage(sBitmap + ".bmp")
            If lib_3libbase_clsBaseFILE_DefInstance.bCOMfileExists(sImage) Then p_sColorLoadBitmap = sImage : Exit Try
            p_sColorLoadBitmap = sAlternate

        Catch ex As Exception
            ' After an exception the result stays "", not sAlternate.
            frmError.Warning("modShareCOM.p_sColorLoadBitmap", Err.Number, "There was a problem validating the bitmap '" & sBitmap & "'.")
        End Try

    End Function
    Private Sub p_ComputeFontScale()
        '************************************************************************************
        ' Purpose: Determine the scaling factor for this system from the logical pixels per inch
        '           of the desktop. Zero if it equals the standard scale denominator.
        'Outputs: lgCOMscaleNumerator
        '*************************************************************************************
        Dim lhDC As Integer
        Dim lhWND As Integer
        Dim iResult As Integer 'Dummy

        Try
            lhWND = lib_3enum10_clsNativeMethodsUser32_DefInstance.GetDesktopWindow
            ' The desktop DC is released right after reading, whatever the value. Only the X axis
            ' is read.
            lhDC = lib_3enum10_clsNativeMethodsUser32_DefInstance.GetDC(lhWND)
            lgCOMscaleNumerator = lib_3enum10_clsNativeMethodsGdi32_DefInstance.GetDeviceCaps(lhDC, lib_3enum10.egGDC_INDEX.GDC_LOGPIXELSX) 'X,Y're the same
            iResult = lib_3enum10_clsNativeMethodsUser32_DefInstance.ReleaseDC(lhWND, lhDC)
            ' 0 means standard scaling. Any other value is the raw logical pixels per inch, e.g.
            ' 120.
            If lgCOMscaleNumerator = lib_3enum10_clsCOMconst_DefInstance.lgCOM_SCALE_DENOMINATOR Then lgCOMscaleNumerator = 0

        Catch ex As Exception
            frmError.Warning("modShareCOM.p_ComputeFontScale", Err.Number, "Oops!")
        End Try

    End Sub
    Private Sub p_CustomPromptConfigure(ByRef tPrompt As tmCUSTOM_PROMPT, ByVal lPrompt As egCOM_CUSTOM_PROMPT, _
                                        ByRef sKeywordInINI As String, ByRef sStandardPrompt As String, ByRef sStandardShortPrompt As String)
        'Fill in the custom prompt structure for the given resource ID. If the INI keyword has a value, the
        'resource strings following the prompt's resource ID are searched for the replacement prompt whose
        'first character matches that value.
        Dim sKeywordValue As String
        Dim lRscIDReplace As Integer
        Dim sPromptID As String = ""
        Dim sPromptReplace As String 'Can look like "Aktuelle Belege" to replace, or "|Aktuelle Belege". No substitution if empty. Leading | indicates replacement instead of substitution.
        Dim sTest As String = "" 'temp to save from retrieving INI prompts inside the for/next loop
        Dim sTestForDemo As String = "" 'special case - for demonstration only

        Try

            ' All fields are reset first, so every early Exit Sub leaves the prompt unreplaced and
            ' using the standard prompts.
            tPrompt.lResourceID = lPrompt
            tPrompt.sIDString = ""
            tPrompt.bReplaced = False
            tPrompt.sReplaceString = ""
            tPrompt.lResourceReplace = 0

            tPrompt.sKeywordInINI = sKeywordInINI
            tPrompt.sStandardPrompt = sStandardPrompt
            tPrompt.sStandardShortPrompt = sStandardShortPrompt

            sKeywordValue = lib_3libbase_clsBaseINI_DefInstance.sINIsysGetPreference(tPrompt.sKeywordInINI, "")
            sTestForDemo = lib_3libbase_clsBaseINI_DefInstance.sINIsysGetPreference(tPrompt.sKeywordInINI & "ForDemo", "") 'special case - für Vorführzwecke
            If Len(sKeywordValue) = 0 And Len(sTestForDemo) = 0 Then Exit Sub 'Value is not set in the INI. Will use the standard prompt.

            '     if it is, get sIDString and sReplaceString from resource
            sPromptID = lib_3libbase_clsBaseRESOURCE_DefInstance.sCOMresourceLoadString(lPrompt)
            If Len(sPromptID) = 0 Then Exit Sub 'Value not defined
            '     Example resource string:
            '     "Reprint Message "|"Druckmeldung wiederholen""

            Dim vPromptComponent As String() = Split6(sPromptID, "|")
            ' The resource string needs at least two "|"-separated parts, and the second must not
            ' be empty.
            If UBound6(vPromptComponent) < 1 Then
                frmError.Warning("modShareCOM.p_CustomPromptConfigure", -1, "The resource string with id " & lib_3libbase_clsBaseCOM_DefInstance.sCOMcstrFromLng(lPrompt) & " and value """ & sPromptID & """ is constructed incorrectly.")
                Exit Sub
            End If
            '     The ID for the INI file needs to be found after the "|" sign in the resource string and pulled into sPromptID.
            '     If it is not there, there is a problemn with the resource string.
            If Len(vPromptComponent(1)) = 0 Then
                frmError.Warning("modShareCOM.p_CustomPromptConfigure", -1, "The resource string with id " & lib_3libbase_clsBaseCOM_DefInstance.sCOMcstrFromLng(lPrompt) & " and value """ & sPromptID & """ is constructed incorrectly.")
                Exit Sub
            End If
            ' The whole resource string is kept. p_sCustomPromptByLabel splits it by "|" and uses
            ' each label's position to pick the replacement.
            tPrompt.sIDString = sPromptID
            ' A ForDemo value takes precedence over the normal keyword value.
            If Len(sTestForDemo) > 0 Then 'Special case. No support is available for this. It is only to be used for demonstrations.
                COMlogApp("Using Custom Prompts for Demonstration Only = " & sTestForDemo, False)
                ' A leading "|" marks the value as a replacement rather than a substitution.
                If Left$(sTestForDemo, 1) <> "|" Then sTestForDemo = "|" & sTestForDemo 'Kann nur Replacement sein. sReplaceString hat "|" vorne um Replacement anzugeben.
                tPrompt.bReplaced = True
                tPrompt.sReplaceString = sTestForDemo
                ' -1 marks a replacement that came from the INI value instead of a resource ID.
                tPrompt.lResourceReplace = -1
                ' The flag is only ever set True in this module.
                bmCustomPromptsInUse = True
            Else
                '   If is sKeywordValue - then custom prompt is being used. The custom prompt must be within the allowed range of values (0,1,...).
                If Len(sKeywordValue) = 1 Then
                    lRscIDReplace = tPrompt.lResourceID
                    '   Loop through the resource string table following the record for the prompt to obtain the string value. Substitute the desired value for the referenced resource value.
                    Do
                        lRscIDReplace = lRscIDReplace + 1
                        sTest = lib_3libbase_clsBaseRESOURCE_DefInstance.sCOMresourceLoadString(lRscIDReplace)
                        If Len(sTest) > 0 Then
                            If UCase$(sKeywordValue) = UCase$(Left$(sTest, 1)) Then
                                tPrompt.bReplaced = True
                                tPrompt.sReplaceString = sTest
                                tPrompt.lResourceReplace = lRscIDReplace
                                bmCustomPromptsInUse = True
                                Exit Do
                            End If
                        Else
                            Exit Do
                        End If
                    Loop
                ElseIf Len(sKeywordValue) > 1 Then
                    frmError.Warning("modShareCOM.p_CustomPromptSetReplacement", -1, "The custom prompt selection value " & sKeywordValue & " for key " & sKeywordInINI & " is invalid.")
                    Exit Sub
                End If
            End If

        Catch ex As Exception
            frmError.Warning("modShareCOM.p_CustomPromptConfigure", Err.Number, "Oops!")
        End Try

    End Sub
End Module
