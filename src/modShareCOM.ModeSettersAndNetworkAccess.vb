Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports VB6 = CodeArchitects.VB6Library
Imports lib_3enum10

Partial Module modShareCOM

#Region " "

    ' *********************************************************************************
    ' Module:       modShareCOM
    ' Description:  This module will include routines that all (or at least
    '               a number of) applications can COMfortably share.
    ' *********************************************************************************
    '   Date    By  Reason
    ' 03/31/02      3.7T - 3.7GH

    ' Public variables

#End Region

#Region " Procedures "

    ''' <summary>
    ''' Logs only when the multi-session flag actually changes. Calling with no argument turns the
    ''' mode on.
    ''' </summary>
    Public Sub COMmodeAlternate(Optional ByRef bAlternate As Boolean = True)
        ' *********************************************************************************
        ' Name: COMmodeAlternate
        '
        ' Description: Set a flag indicating we are running in Alternate (multi-session)
        '
        ' Parameters:	bAlternate - boolean
        '
        ' Output: none
        '
        ' Called by:
        '
        ' Calls:
        '
        ' Created: 09/20/14
        ' *********************************************************************************
        '   Date    By  Reason
        ' *********************************************************************************

        Try
            ' No release notes for this module will be kept.
            ' Code will be completely separate and commented out for
            '	easy removal at a later date by searching for Alternate.
            ' We could remove some if statements if this run on all stations.

            Dim sNoteText As String

            ' An unchanged value exits before logging, so repeated calls with the same setting add
            ' no log lines.
            If bAlternate = bmModeAlternate Then Exit Sub
            bmModeAlternate = bAlternate

            If bAlternate Then
                sNoteText = My.Application.Info.Title & " is running Alternate (multi-session)"
                COMlogApp(sNoteText, False)
            Else
                sNoteText = My.Application.Info.Title & " is NOT running Alternate (multi-session)"
                COMlogApp(sNoteText, False)
            End If

        Catch ex As Exception
            frmError.Warning("COMmodeAlternate", Err.Number, "Oops!")
        End Try

    End Sub

    ''' <summary>
    ''' Logs only when the offline flag actually changes. Calling with no argument turns the mode
    ''' on.
    ''' </summary>
    Public Sub COMmodeOffline(Optional ByRef bOffline As Boolean = True)
        ' *********************************************************************************
        ' Name: COMmodeOffline
        '
        ' Description: Set a flag indicating we are running in Offline mode
        '
        ' Parameters:	bOffline - boolean
        '
        ' Output: none
        '
        ' Called by:
        '
        ' Calls:
        '
        ' Created:
        ' *********************************************************************************
        '   Date    By  Reason
        ' *********************************************************************************

        Try
            ' No release notes for this module will be kept.
            ' Code will be completely separate and commented out for
            '	easy removal at a later date by searching for Offline.
            ' We could remove some if statements if this run on all stations.

            Dim sNoteText As String

            If bOffline = bmModeOffline Then Exit Sub
            bmModeOffline = bOffline

            If bOffline Then
                sNoteText = My.Application.Info.Title & " is running Offline"
                COMlogApp(sNoteText, False)
            Else
                sNoteText = My.Application.Info.Title & " is NOT running Offline"
                COMlogApp(sNoteText, False)
            End If

        Catch ex As Exception
            frmError.Warning("COMmodeOffline", Err.Number, "Oops!")
        End Try

    End Sub

    ''' <summary>
    ''' Logs only when the training flag actually changes. Calling with no argument turns the mode
    ''' on.
    ''' </summary>
    Public Sub COMmodeTraining(Optional ByRef bTraining As Boolean = True)
        ' *********************************************************************************
        ' Name: COMmodeTraining
        '
        ' Description: Set a flag indicating we are running in Training (aka Play)
        '
        ' Parameters:	bTraining - boolean
        '
        ' Output: none
        '
        ' Called by:
        '
        ' Calls:
        '
        ' Created:
        ' *********************************************************************************
        '   Date    By  Reason
        ' *********************************************************************************

        Try
            ' No release notes for this module will be kept.
            ' Code will be completely separate and commented out for
            '	easy removal at a later date by searching for Training.
            ' We could remove some if statements if this run on all stations.

            Dim sNoteText As String

            If bTraining = bmModeTraining Then Exit Sub
            bmModeTraining = bTraining

            If bTraining Then
                sNoteText = My.Application.Info.Title & " is in Training Mode"
                COMlogApp(sNoteText, False)
            Else
                sNoteText = My.Application.Info.Title & " is NOT in Training Mode"
                COMlogApp(sNoteText, False)
            End If

        Catch ex As Exception
            frmError.Warning("COMmodeTraining", Err.Number, "Oops!")
        End Try

    End Sub

    ''' <summary>
    ''' Sets lmNetworkStatus and bgNetworkFilesOK from the first character of [Setup] Netsetup. For
    ''' a client whose master is reachable over UNC, it also points the catalog image settings at
    ''' the master. Errors are passed to frmError.Warning and not rethrown, so both values may be
    ''' left partly set.
    ''' </summary>
    Public Sub COMnetworkFileAccessInit(Optional ByRef bNoUI As Boolean = False)
        ' *********************************************************************************
        ' Name: COMnetworkFileAccessInit
        '
        ' Description:  Check the [Setup] Netsetup indicator.
        '	If running as a Master indicator subsequent lookups for other files.
        '   The grand plan was to set [Setup] Netsetup:
        '       M=Running as the Network Master
        '       Y=Yes, running as a Network Client
        '       N=No, no network access for file access at all.
        '       <any other character or none=Not running on the network
        '   We may or may not flow into SMAC moving forward.
        ' Sometimes network file access is unavailable when all local workstations
        '   that access those files + the main workstation are local servers
        '   that boot from local PCs and come up before a network connection is available.
        '
        ' Unless you search for it, you won't find a reference to this procedure in the
        '	module containing the import/export menus.  This allows us to install with
        '	exporting off then providing it should we want to for a few weeks for testing.
        '
        ' Parameters:	bNoUI - no user interface available
        '
        ' Output: none
        '
        ' Called by:    frmMenu.mnuNIT0wmim_Click
        '
        ' Created:  12/14/01
        ' *********************************************************************************
        '   Date    By  Reason
        ' 05/07/02      3.7T - 3.7GH  Increase the wait loop from 5 seconds to 10.
        ' ---------------------------------------------------------------------------------
        ' In Windows NT mode in VB, faster CPUs can cycle through a 10-second wait loop in
        '   less than a tenth of a second.  Add a Microsoft call to ensure enough time
        '   for slower network servers etc.  This was undetected on slower systems that were
        '   detected by our 5-second wait loop.  Extending this may break some procedures
        '   that consider this an error condition.  The error message screen when no user
        '   accesses the error screen (just turns it off as is successful) may have some users
        '   blame it for making them late.  (That's what error messages were designed for,
        '   letting users live through an automated error correcting session.)
        '   We can fine tune the wait loop to be less excessive after we better
        '   understand how the various layers of gateway +'s servers and network transmission
        '   times add up.
        ' *********************************************************************************

        Dim sDirectory As String = ""   ' Network master directory
        Dim sFileName As String = ""    ' 3setup.INI
        Dim sNetwork As String = ""     ' Network status
        Dim sFileImage As String = ""   ' Catalog image library entry name
        Dim sAppID As String = ""
        Dim sQuestion As String = ""    ' Catalog image sequence read from the Master's 3setup.ini
        Dim sText As String
        Dim iChar As Integer
        Dim iNum As Integer
        Dim iOldTicks As Integer    ' Get tick count to wait for network
        Dim iNewTicks As Integer    ' Get the new tick count when retrying
        Dim iElapsed As Integer     ' How long the network has been retried

        Try

            ' The trailing space makes Left always return one character. An empty or missing
            ' Netsetup becomes " " and falls to Case Else. Only the first character counts, so
            ' "Yes" acts like "Y".
            sNetwork = UCase(Left(lib_3libbase_clsBaseINI_DefInstance.sINIsysReadString("Setup", "Netsetup", "") & " ", 1))
            Select Case sNetwork
                Case "M" '   This IS the Network Master.  Files are always available
                    lmNetworkStatus = emCOM_NETWORK_STATUS.lmCOM_NETWORK_MASTER

                    '   If it's not there when we run, an error should be generated
                    '       like any other read-only file.
                    '   This procedure should be called after the Network Master's
                    '       UNC ([Install] Docdirectory=) is populated so there's no need
                    '       for another entry in the ini for the master to see itself.
                    bgNetworkFilesOK = p_bNetworkCheckLevel(bNoUI)

                Case "Y" '   Network Client, look for files
                    sDirectory = lib_3libbase_clsBaseINI_DefInstance.sINIsysGetDirectory("Install", False, False)
                    sFileName = lib_3libbase_clsBaseFILE_DefInstance.sCOMfileAddPath(sDirectory, "3setup.ini", "\", False)

                    ' Cleared before the loop, so every path out except a passing
                    ' p_bNetworkCheckLevel leaves it False.
                    bgNetworkFilesOK = False
                    Do
                        ' The start tick is taken again on each pass, so iElapsed measures only
                        ' the one existence check below. A check that fails within 10 seconds is
                        ' treated as 3setup.ini missing from a reachable directory. A check that
                        ' takes longer is treated as the directory being unreachable.
                        iOldTicks = GetTickCount()
                        If Not lib_3libbase_clsBaseFILE_DefInstance.bCOMfileExists(sFileName) Then
                            iNewTicks = GetTickCount()
                            iElapsed = iNewTicks - iOldTicks
                            If iElapsed > 10000 Then
                                If bNoUI = False Then
                                    lib_3enum10_clsNativeMethodsUser32_DefInstance.MessageBeep(clsNativeMethodsUser32.MessageBeepTypes.Question)
                                    ' Only Retry or Cancel can come back. Retry goes round the
                                    ' loop again with no limit, for as long as the user keeps
                                    ' choosing it.
                                    iNum = iMSGbx("The Network Master directory, '" & sDirectory & "' is not available. Do you want to skip Network file access? Some features will not work." & vbCr & vbCr & "Cancel" & vbTab & "= Skip Network file access in " & My.Application.Info.Title & "." & vbCr & "Retry" & vbTab & "= Retry connecting to the Network Master", emCANCEL_RETRY + emQUESTION, "Unable To Connect To Network Master")
                                    Select Case iNum
                                        Case emRETRY
                                            '   Leave in ini spooling log.
                                            sText = "Network Master directory, '" & sDirectory & "' not available. User asked to retry."
                                            COMlogApp(sText, False)
                                        Case emCANCEL
                                            lmNetworkStatus = emCOM_NETWORK_STATUS.lmCOM_NETWORK_CLIENT_DOWN
                                            sText = "Network Master directory, '" & sDirectory & "' not available. User asked to skip Network file access."
                                            COMlogApp(sText, False)
                                            ' Leaves the whole routine with bgNetworkFilesOK still
                                            ' False, and the catalog entries are not touched.
                                            Exit Sub
                                    End Select
                                Else
                                    sText = "Network Master directory, '" & sDirectory & "' not available. No User interface available (OCX/DLL)."
                                    COMlogApp(sText, False)
                                    lmNetworkStatus = emCOM_NETWORK_STATUS.lmCOM_NETWORK_CLIENT_DOWN
                                    ' Without a UI there is no retry. The loop ends and
                                    ' bgNetworkFilesOK stays False.
                                    Exit Do
                                End If
                            Else
                                If bNoUI = False Then
                                    ' This message activated 2/27/02
                                    lib_3enum10_clsNativeMethodsUser32_DefInstance.MessageBeep(clsNativeMethodsUser32.MessageBeepTypes.Information)
                                    sText = "The file '" & sFileName & "' is missing from the Network Master directory. This file is required for this station to run as a Network Client." & vbCr & _
                                            vbCr & _
                                            "This Network Client will not be able to access the Network Master files and any features they support until this fixed."
                                    Call MSGbx(sText, emOK + emEXCLAMATION, "Network Configuration File Missing")
                                    sText = "File '" & sFileName & "' missing from Network Master directory.  Network file access skipped."
                                    COMlogApp(sText, False)
                                    lmNetworkStatus = emCOM_NETWORK_STATUS.lmCOM_NETWORK_CLIENT_DOWN
                                Else
                                    sText = "File '" & sFileName & "' missing from Network Master directory.  Network file access skipped. No User interface available (OCX/DLL)"
                                    COMlogApp(sText, False)
                                    lmNetworkStatus = emCOM_NETWORK_STATUS.lmCOM_NETWORK_CLIENT_DOWN
                                End If
                                ' A missing file is not retried, with or without a UI.
                                Exit Do
                            End If
                        Else
                            '   If it's not there when we run, an error should be generated
                            '       like any other read-only file.
                            '   This procedure should be called after the Network Master's
                            '       UNC ([Install] Docdirectory=) is populated so there's no need
                            '       for another entry in the ini for the master to see itself.
                            lmNetworkStatus = emCOM_NETWORK_STATUS.lmCOM_NETWORK_CLIENT_UP
                            ' Status is set to up before the level check, so the check runs with
                            ' the client marked up. If the check fails, the status goes back to
                            ' down.
                            bgNetworkFilesOK = p_bNetworkCheckLevel(bNoUI)
                            If bgNetworkFilesOK = False Then
                                lmNetworkStatus = emCOM_NETWORK_STATUS.lmCOM_NETWORK_CLIENT_DOWN
                                ' A failed level check returns before the catalog entries are
                                ' rewritten, so local settings are left as they were.
                                Exit Sub
                            End If

                            ' Change the UNCs for the Syscat files to the Master's directory without
                            ' converting those entries to alternate drive/path.
                            ' If it's a UNC, we will:
                            '   sDirectory: The Catalog base directory.
                            '   sFileImage: Launch #s are used to finalize it,
                            '   sDirectory is also the base to build the Xref entries from 3apps.ini
                            sDirectory = lib_3libbase_clsBaseINI_DefInstance.sINIsysGetDirectory("Catalog", True, False)
                            ' Only a catalog directory that starts with "\\" is rewritten. A
                            ' drive-letter path, or one of 2 characters or fewer, leaves all the
                            ' catalog settings alone.
                            If VB6.VB6Methods.Len6(sDirectory) > 2 Then
                                If Left(sDirectory, 2) = "\\" Then
                                    ' This is a UNC - so the catalog is on the file server
                                    For iChar = 1 To 6
                                        ' Takes the 2-character pairs of the string in order. For
                                        ' example, iChar = 3 gives Mid at position 5, which is
                                        ' "EM". Six pairs times ten letters gives 60 library
                                        ' entries.
                                        sAppID = Mid("ACDBEMHARGTS", iChar * 2 - 1, 2)
                                        For iNum = 1 To 10
                                            ' The names run from "CatalogImageLibrary" & sAppID &
                                            ' "A" through & "J". sFileName still holds the
                                            ' master's 3setup.ini path here.
                                            sFileImage = "CatalogImageLibrary" & sAppID & Mid("ABCDEFGHIJ", iNum, 1)
                                            Call p_Update3appsCatalogEntry(sDirectory, sFileImage, sFileName)
                                        Next iNum
                                        ' The sequence is read from the master's 3setup.ini, not
                                        ' the local one.
                                        sQuestion = lib_3libbase_clsBaseINI_DefInstance.sINIgenReadString("Catalog", "CatalogImageSequence" & sAppID, sFileName, "")
                                        If VB6.VB6Methods.Len6(sQuestion) <> 0 Then
                                            ' Mirrors the master. A value there is copied to the
                                            ' local ini, and a missing or empty value deletes the
                                            ' local key, so no old local sequence survives.
                                            lib_3libbase_clsBaseINI_DefInstance.INIsysWriteString("Catalog", "CatalogImageSequence" & sAppID, sQuestion)
                                        Else
                                            lib_3libbase_clsBaseINI_DefInstance.INIsysDeleteString("Catalog", "CatalogImageSequence" & sAppID)
                                        End If
                                    Next iChar
                                End If
                            End If
                            Exit Do
                        End If
                    Loop

                Case "N" '   Network client but asked to skip Network file access
                    lmNetworkStatus = emCOM_NETWORK_STATUS.lmCOM_NETWORK_CLIENT_DOWN
                    bgNetworkFilesOK = False

                ' Not running on the network is reported as files OK. "N" reports False instead.
                Case Else '  Not running on the network
                    lmNetworkStatus = emCOM_NETWORK_STATUS.lmCOM_NETWORK_NONE
                    bgNetworkFilesOK = True

            End Select

        Catch ex As Exception
            frmError.Warning("COMnetworkFileAccessInit", Err.Number, "Oops!")
        End Try

    End Sub

    ''' <summary>
    ''' Writes four tgComPref Booleans to the system ini through CStr, so they are stored as "True"
    ''' or "False". Errors go to frmError.Warning.
    ''' </summary>
    Public Sub COMpreferenceWrite()
        ' *********************************************************************************
        ' Name: COMpreferenceWrite
        '
        ' Description:  Writes user selected options Input/Edit/Output Retail.
        '
        ' Parameters:	None
        '
        ' Output:	Values are set in the INI immediately
        '
        ' Called by:    p_AssignEditPreferences from frmMain.mnuOPT0uin_Click
        '
        '				INIloadUserPreferencess
        '
        ' Created:          9/16/98
        ' *********************************************************************************
        '   Date    By  Reason
        ' *********************************************************************************

        Try
            ' Save any flags that were changed and the program relies on being
            '   consistent for any operator.
            lib_3libbase_clsBaseINI_DefInstance.INIsysSetPreference("BloxMessagesNoBeep", CStr(tgComPref.bBloxMessagesNoBeep))
            lib_3libbase_clsBaseINI_DefInstance.INIsysSetPreference("EditAssumeNoDecimals", CStr(tgComPref.bEditAssumeNoDecimals))
            lib_3libbase_clsBaseINI_DefInstance.INIsysSetPreference("EditAssumeNoDecimalsPOS", CStr(tgComPref.bEditAssumeNoDecimalsPOS))
            ' The ini key is KeybufAllowNumLockOff while the field is bKeybufObeyNumLock. Whatever
            ' reads this setting must use the key name as written here.
            lib_3libbase_clsBaseINI_DefInstance.INIsysSetPreference("KeybufAllowNumLockOff", CStr(tgComPref.bKeybufObeyNumLock))

        Catch ex As Exception
            frmError.Warning("COMpreferenceWrite", Err.Number, "Oops!")
        End Try

    End Sub
    ' QAS#: 1708 TTP#: 6026 Moved from POS class & made Shared
    Public Sub COMimageResize(ByRef img As VB6.VB6Image, Optional ByRef bShow As Boolean = True, Optional ByRef lAlignment As VB6.VBRUN.AlignmentConstants = VB6.VBRUN.AlignmentConstants.vbCenter, Optional ByRef bAllowEnlargement As Boolean = True)
        ' *********************************************************************************
        ' Name:         ImageResize
        '
        ' Description:  Resize an image to fit in the frame's window.  This is done by
        '               setting the width and height.  The VB6 Image object does not
        '               have a Stretch property.
        '
        ' Parameters:	img - the image to resize
        '	bShow - show the image when done
        '	lAlignment - horizontal alignment in the saved area
        '	bAllowEnlargement - allow the image to grow larger than its size
        '
        ' Output:	none
        '
        ' Called by:
        '
        ' Created:      3/31/97
        ' *********************************************************************************
        '   Date    By  Reason
        ' *********************************************************************************
        Dim fHeightRatio As Single
        Dim fWidthRatio As Single
        Dim iLeft As Integer    ' Hold the left coordinate of the picture from the frmMain
        Dim iWidth As Integer   ' Hold the width of the picture from the frmMain
        Dim iTop As Integer     ' Hold the top coordinate of the picture from the frmMain
        Dim iHeight As Integer  ' Hold the height of the picture from the frmMain
        Dim iNewWidth As Integer
        Dim iNewHeight As Integer
        Dim fNewWidth As Single
        Dim fNewHeight As Single

        Try
            With img
                ' Reads the Tag written by COMimageSaveSize: four 6-character fields, each a
                ' leading "1" followed by 5 digits. Mid at positions 2, 8, 14 and 20 takes the 5
                ' digits and skips each "1". For example, "100120" gives 120. A Tag in any other
                ' layout yields wrong values.
                iLeft = lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(Mid(CStr(CType(img, Control).Tag), 2, 5))
                iTop = lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(Mid(CStr(CType(img, Control).Tag), 8, 5))
                iHeight = lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(Mid(CStr(CType(img, Control).Tag), 14, 5))
                iWidth = lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(Mid(CStr(CType(img, Control).Tag), 20, 5))

                fNewHeight = .Height
                fNewWidth = .Width
                ' Stretch must be on so the picture scales to the Width and Height set below, not
                ' its natural size.
                .Stretch = True

                ' A zero height or width would divide by zero in the ratios below, so such an
                ' image is left unchanged.
                If fNewHeight > 0 And fNewWidth > 0 Then
                    ' Padding is the design issue here, not this API code.
                    If Not bAllowEnlargement And (fNewHeight < iHeight) And (fNewWidth < iWidth) Then
                        fHeightRatio = 1
                        fWidthRatio = 1
                    Else
                        fHeightRatio = iHeight / fNewHeight
                        fWidthRatio = iWidth / fNewWidth
                    End If

                    ' The smaller ratio is used for both sides, so the aspect ratio is kept and
                    ' neither side overflows the area. Example: an area of 3000 wide by 2000 high
                    ' and an image of 500 by 1000 give ratios 6 and 2. With 2, the image becomes
                    ' 1000 by 2000.
                    If fHeightRatio < fWidthRatio Then
                        iNewHeight = CInt(fNewHeight * fHeightRatio)
                        iNewWidth = CInt(fNewWidth * fHeightRatio)
                    Else
                        iNewHeight = CInt(fNewHeight * fWidthRatio)
                        iNewWidth = CInt(fNewWidth * fWidthRatio)
                    End If

                    ' Resize the picture
                    .Width = iNewWidth
                    .Height = iNewHeight

                    ' Set the left edge
                    If lAlignment = VB6.VBRUN.AlignmentConstants.vbCenter Then
                        ' Integer division centres the image. In the example above, Left is iLeft
                        ' + (3000 - 1000) \ 2 = iLeft + 1000.
                        .Left = iLeft + (iWidth - iNewWidth) \ 2
                    ElseIf lAlignment = VB6.VBRUN.AlignmentConstants.vbRightJustify Then
                        .Left = iLeft + (iWidth - iNewWidth)
                    ElseIf lAlignment = VB6.VBRUN.AlignmentConstants.vbLeftJustify Then
                        ' Any other alignment value leaves Left where it was.
                        .Left = iLeft
                    End If

                    ' Vertical placement is always centred, whatever lAlignment says.
                    .Top = iTop + (iHeight - iNewHeight) \ 2

                    ' Show the image
                    If bShow = True Then .Visible = True
                Else
                    ' Debug.WriteLine writes only in debug builds, so in release this case is
                    ' silent.
                    Debug.WriteLine("COMimageResize: Image too small; size is zero.  Height: " & CStr(fNewHeight) & "  Width: " & CStr(fNewWidth))
                    Exit Sub
                End If
            End With

        Catch ex As Exception
            frmError.Warning("COMimageResize", Err.Number, "Oops!")
        End Try

    End Sub

    ' QAS#: 1708 TTP#: 6026 Moved from POS class & made Shared
    Public Sub COMimageSaveSize(ByRef img As VB6.VB6Image)
        ' *********************************************************************************
        ' Name:         ImageSaveSize
        '
        ' Description:  Save the original size of a image so that when images are loaded
        '               that need to fit in a given area, another routine can be called
        '               to resize the image as needed.
        '               Expected format for the tag is "1AAAAA1BBBBB1CCCCC1DDDDD"
        '               with A as left, B as top, C as height, and D as width.
        '
        ' Parameters:	img the object to get properites from
        '
        ' Output:	none
        '
        ' Called by:
        '
        ' Created:      12/21/95
        ' *********************************************************************************
        '   Date    By  Reason
        ' *********************************************************************************
        Dim iLeft As Integer
        Dim iTop As Integer
        Dim iHeight As Integer
        Dim iWidth As Integer

        Try
            With img
                ' Hiding and turning Stretch off happen before the Tag check, so they apply even
                ' when a size is already saved.
                .Visible = False
                .Stretch = False
                ' Any existing Tag, even one set for another purpose, stops the save. This means
                ' the first recorded area is kept, and later calls after a resize do not overwrite
                ' it with the resized bounds.
                If VB6.VB6Methods.Len6(CType(img, Control).Tag) <> 0 Then Exit Sub

                ' Adding 100000 gives a 6-digit field with a leading "1" when the value is 0 to
                ' 99999. For example, Left = 120 becomes "100120". A negative value or one of
                ' 100000 or more changes the field width and shifts the positions COMimageResize
                ' reads.
                iLeft = CInt(100000.0F + .Left)
                iTop = CInt(100000.0F + .Top)
                iHeight = CInt(100000.0F + .Height)
                iWidth = CInt(100000.0F + .Width)
                CType(img, Control).Tag = CStr(iLeft) & CStr(iTop) & CStr(iHeight) & CStr(iWidth)
            End With

        Catch ex As Exception
            frmError.Warning("COMimageSaveSize", Err.Number, "Oops!")
        End Try

    End Sub


#End Region

End Module
