Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports lib_3libbase
Imports lib_3enum10
Imports System.Math
Imports PdqcommLib
Imports MSCommLib

Partial Module modShareCOM
	
    ''' <summary>
    ''' True from COMkeybufMsgBoxUp until COMkeybufMsgBoxDown.
    ''' </summary>
    Public bgInModalDialog As Boolean '***1.10.02
    '//////////////////////////////////////////////////////////////////////////////
    'INTERNAL KEY BUFFERING CODE - BEGIN
    '///////////////////////////////////////////////////////////////////////////----=

    'buffer mode
    Private bmBufferArmed As Boolean, omBufferObj As Object, bmBufferOn As Boolean
    ''' <summary>
    ''' Owner of the current buffering. Holds NONE when buffering is off.
    ''' </summary>
    Private lmKeyBufferID As Integer

    'save key id to store when modal diag opened
    Private lmSavedKeyBufferID As Integer

    'enablers for chacking the various types
    Private bmBufferEnable As Boolean
    Private bmBufferOnTcp As Boolean
    Private bmBufferOnBusy As Boolean
    Private bmBufferManual As Boolean
    Public bgCOMallowBusyOverride As Boolean

    ''' <summary>
    ''' Every key defaults to True when missing from the INI. On an error the remaining settings
    ''' keep their earlier values.
    ''' </summary>
    Private Sub p_GetKeyBufferSettings()

        On Error GoTo ERROR_ON_INIFILE
        bmBufferEnable = VisualBasic6_Support.lib_3libbase_clsBaseINI_DefInstance.bINIsysReadBoolean("KEYBOARD", "KeyBuffer", True)
        If bmBufferEnable Then Debug.WriteLine("Key Buffering Enabled On System")

        bmBufferOnTcp = VisualBasic6_Support.lib_3libbase_clsBaseINI_DefInstance.bINIsysReadBoolean("KEYBOARD", "KeyBufferTCP", True)
        If bmBufferOnTcp Then Debug.WriteLine("TCP Key Buffering Enabled On System")

        bmBufferOnBusy = VisualBasic6_Support.lib_3libbase_clsBaseINI_DefInstance.bINIsysReadBoolean("KEYBOARD", "KeyBufferBusy", True)
        If bmBufferOnBusy Then Debug.WriteLine("Busy Key Buffering Enabled On System")

        bmBufferManual = VisualBasic6_Support.lib_3libbase_clsBaseINI_DefInstance.bINIsysReadBoolean("KEYBOARD", "KeyBufferManual", True)
        If bmBufferManual Then Debug.WriteLine("Manual Key Buffering Enabled On System")

        bgCOMallowBusyOverride = VisualBasic6_Support.lib_3libbase_clsBaseINI_DefInstance.bINIsysReadBoolean("KEYBOARD", "KeyBufferBusyOverride", True)
        If bgCOMallowBusyOverride Then Debug.WriteLine("Allow Busy Buffer Override")

        Exit Sub
ERROR_ON_INIFILE:   'Just Ignore Errors

    End Sub
    ''' <summary>
    ''' Only one owner at a time and no nesting count. While buffering is on, later calls are
    ''' ignored even with a different id. Ids other than TCP, BUSY and MANUAL skip the config check.
    ''' </summary>
    Public Sub COMkeybufOn(ByRef lKeyBufferId As egKEYBUF_ID)

        On Error GoTo ERROR_ON_KEYBUFON
        'If COM or testudo is not armed then just get out
        If Not bmBufferArmed Then Exit Sub

        'If we are already busy bufferring then just get out
        If bmBufferOn Then Exit Sub

        If lKeyBufferId = egKEYBUF_ID.lgKEYBUF_NONE Then Exit Sub

        'Check if we are configured for this type of bufferring.
        Select Case lKeyBufferId
            Case egKEYBUF_ID.lgKEYBUF_TCP
                If Not bmBufferOnTcp Then Exit Sub
            Case egKEYBUF_ID.lgKEYBUF_BUSY
                If Not bmBufferOnBusy Then Exit Sub
            Case egKEYBUF_ID.lgKEYBUF_MANUAL
                If Not bmBufferManual Then Exit Sub
        End Select

        'Passed the tests...Now lets turn it on.
        lmKeyBufferID = lKeyBufferId
        ' The flags are set before BufferOn is called. If that call raises, they stay set, and
        ' COMkeybufOff with the same id is still needed to clear them.
        bmBufferOn = True
        'New COM method for buffering
        omBufferObj.BufferOn()
        Exit Sub

ERROR_ON_KEYBUFON:
        'If a error occurred then we can not buffer right now! Just move on
    End Sub
    ''' <summary>
    ''' Only the id that started buffering can stop it. Any other id is silently ignored.
    ''' </summary>
    Public Sub COMkeybufOff(ByRef lKeyBufferId As egKEYBUF_ID)

        On Error GoTo ERROR_ON_KEYBUFOFF
        'If COM or testudo is not armed then just get out
        If Not bmBufferArmed Then Exit Sub

        'If we are not busy bufferring then just get out
        If Not bmBufferOn Then Exit Sub

        'Check if the caller is authorized to stop bufferring
        If lKeyBufferId <> lmKeyBufferID Then Exit Sub

        'Passed all of the tests...so stop bufferring
        lmKeyBufferID = egKEYBUF_ID.lgKEYBUF_NONE
        ' bmBufferOn is cleared only after BufferOff returns. If BufferOff raises, the flag stays
        ' True while the id is already NONE.
        omBufferObj.BufferOff()
        bmBufferOn = False
        Exit Sub

ERROR_ON_KEYBUFOFF:
        'If a error occurred then we can not buffer right now! Just move on
    End Sub
    ''' <summary>
    ''' Stops buffering whatever id started it. The flags are cleared before the object call, so
    ''' state reads as off even if the call fails under Resume Next.
    ''' </summary>
    Public Sub COMkeybufStop(ByRef bPlayBackKeys As Boolean)
        On Error Resume Next

        'If COM or testudo is not armed then just get out
        If Not bmBufferArmed Then Exit Sub

        'If we are not busy bufferring then just get out
        If Not bmBufferOn Then Exit Sub

        'Passed all of the tests...so stop bufferring
        lmKeyBufferID = egKEYBUF_ID.lgKEYBUF_NONE
        bmBufferOn = False

        ' True replays the held keys through BufferOff. False discards them through BufferAbort.
        If bPlayBackKeys Then
            'Stop and send any keys
            omBufferObj.BufferOff()
            Debug.WriteLine("Key Bufferring Stopped with Playback")
        Else
            'Stop Send no Keys
            omBufferObj.BufferAbort()
            Debug.WriteLine("Key Bufferring Stopped with No Playback")
        End If

    End Sub
    ''' <summary>
    ''' The id must be saved before COMkeybufStop, because Stop resets lmKeyBufferID to NONE.
    ''' </summary>
    Public Sub COMkeybufMsgBoxUp()
        'save buffer id
        lmSavedKeyBufferID = lmKeyBufferID
        'Turn the key buffer off inside the dialog so that other keys are not buffered on
        'top of the dialog.
        bgInModalDialog = True
        ' Playback is True so keys typed before the dialog are replayed, not thrown away.
        COMkeybufStop(True)
    End Sub
    ''' <summary>
    ''' Not nestable. A second COMkeybufMsgBoxUp before this call saves NONE, because COMkeybufStop
    ''' already cleared the id. The outer Down then restores no buffering, and the inner Down clears
    ''' bgInModalDialog while the outer dialog is still up.
    ''' </summary>
    Public Sub COMkeybufMsgBoxDown()
        ' Buffering resumes only if the saved id is not NONE and COMkeybufOn's armed and config
        ' checks still pass.
        COMkeybufOn(lmSavedKeyBufferID)
        'Returning from the dialog...clear the dialog flag
        bgInModalDialog = False
    End Sub
    '/////////////////////////////////////////////////////////////////////////---=
    'INTERNAL KEY BUFFERING CODE - END
    '///////////////////////////////////////////////////////////////////////////----=
    Private Function p_lFormHeightInTwips(ByRef lSize As egCOM_SCREEN_SIZE, ByRef lScreenHeightInTwips As Integer) As Integer
        ' The result depends only on lSize. Keep the cases in step with p_lFormWidthInTwips so a
        ' form never mixes sizes.
        Select Case lSize
            Case egCOM_SCREEN_SIZE.lgCOM_SCREEN_SIZE_640x480_FULL
                p_lFormHeightInTwips = VisualBasic6_Support.lib_3libbase_clsBaseEDNCONST_DefInstance.lgEDN_FRM_640X480_HEIGHT_TWIPS
            Case egCOM_SCREEN_SIZE.lgCOM_SCREEN_SIZE_640x480_HALF
                p_lFormHeightInTwips = VisualBasic6_Support.lib_3libbase_clsBaseEDNCONST_DefInstance.lgEDN_FRM_640X480_HALF_HEIGHT_TWIPS
            Case egCOM_SCREEN_SIZE.lgCOM_SCREEN_SIZE_640x480_POPUP
                p_lFormHeightInTwips = VisualBasic6_Support.lib_3libbase_clsBaseEDNCONST_DefInstance.lgEDN_FRM_640X480_POPUP_HEIGHT_TWIPS
            Case egCOM_SCREEN_SIZE.lgCOM_SCREEN_SIZE_800x600_FULL
                p_lFormHeightInTwips = VisualBasic6_Support.lib_3libbase_clsBaseEDNCONST_DefInstance.lgEDN_FRM_800X600_HEIGHT_TWIPS
            Case egCOM_SCREEN_SIZE.lgCOM_SCREEN_SIZE_800x600_HALF
                p_lFormHeightInTwips = VisualBasic6_Support.lib_3libbase_clsBaseEDNCONST_DefInstance.lgEDN_FRM_800X600_HALF_HEIGHT_TWIPS
            Case egCOM_SCREEN_SIZE.lgCOM_SCREEN_SIZE_800x600_POPUP
                p_lFormHeightInTwips = VisualBasic6_Support.lib_3libbase_clsBaseEDNCONST_DefInstance.lgEDN_FRM_800X600_POPUP_HEIGHT_TWIPS
            Case egCOM_SCREEN_SIZE.lgCOM_SCREEN_SIZE_1024x768_FULL
                p_lFormHeightInTwips = VisualBasic6_Support.lib_3libbase_clsBaseEDNCONST_DefInstance.lgEDN_FRM_1024X768_HEIGHT_TWIPS
            Case egCOM_SCREEN_SIZE.lgCOM_SCREEN_SIZE_1024x768_POPUP
                p_lFormHeightInTwips = VisualBasic6_Support.lib_3libbase_clsBaseEDNCONST_DefInstance.lgEDN_FRM_1024X768_POPUP_HEIGHT_TWIPS
            Case egCOM_SCREEN_SIZE.lgCOM_SCREEN_SIZE_1280x1024_FULL
                p_lFormHeightInTwips = VisualBasic6_Support.lib_3libbase_clsBaseEDNCONST_DefInstance.lgEDN_FRM_1280X1024_HEIGHT_TWIPS
            Case egCOM_SCREEN_SIZE.lgCOM_SCREEN_SIZE_1366x768_FULL
                p_lFormHeightInTwips = VisualBasic6_Support.lib_3libbase_clsBaseEDNCONST_DefInstance.lgEDN_FRM_1366X768_HEIGHT_TWIPS
            Case egCOM_SCREEN_SIZE.lgCOM_SCREEN_SIZE_1440x900_FULL
                p_lFormHeightInTwips = VisualBasic6_Support.lib_3libbase_clsBaseEDNCONST_DefInstance.lgEDN_FRM_1440X900_HEIGHT_TWIPS
            Case egCOM_SCREEN_SIZE.lgCOM_SCREEN_SIZE_1920x1080_FULL
                p_lFormHeightInTwips = VisualBasic6_Support.lib_3libbase_clsBaseEDNCONST_DefInstance.lgEDN_FRM_1920X1080_HEIGHT_TWIPS
            ' Any size not listed, including HALF or POPUP for sizes that lack them, falls back to
            ' full 640x480.
            Case Else
                p_lFormHeightInTwips = VisualBasic6_Support.lib_3libbase_clsBaseEDNCONST_DefInstance.lgEDN_FRM_640X480_HEIGHT_TWIPS
        End Select
    End Function

    Private Function p_lFormWidthInTwips(ByRef lSize As egCOM_SCREEN_SIZE, ByRef lScreenWidthInTwips As Integer) As Integer
        Select Case lSize
            Case egCOM_SCREEN_SIZE.lgCOM_SCREEN_SIZE_640x480_FULL
                p_lFormWidthInTwips = VisualBasic6_Support.lib_3libbase_clsBaseEDNCONST_DefInstance.lgEDN_FRM_640X480_WIDTH_TWIPS
            Case egCOM_SCREEN_SIZE.lgCOM_SCREEN_SIZE_640x480_HALF
                p_lFormWidthInTwips = VisualBasic6_Support.lib_3libbase_clsBaseEDNCONST_DefInstance.lgEDN_FRM_640X480_HALF_WIDTH_TWIPS
            Case egCOM_SCREEN_SIZE.lgCOM_SCREEN_SIZE_640x480_POPUP
                p_lFormWidthInTwips = VisualBasic6_Support.lib_3libbase_clsBaseEDNCONST_DefInstance.lgEDN_FRM_640X480_POPUP_WIDTH_TWIPS
            Case egCOM_SCREEN_SIZE.lgCOM_SCREEN_SIZE_800x600_FULL
                p_lFormWidthInTwips = VisualBasic6_Support.lib_3libbase_clsBaseEDNCONST_DefInstance.lgEDN_FRM_800X600_WIDTH_TWIPS
            Case egCOM_SCREEN_SIZE.lgCOM_SCREEN_SIZE_800x600_HALF
                p_lFormWidthInTwips = VisualBasic6_Support.lib_3libbase_clsBaseEDNCONST_DefInstance.lgEDN_FRM_800X600_HALF_WIDTH_TWIPS
            Case egCOM_SCREEN_SIZE.lgCOM_SCREEN_SIZE_800x600_POPUP
                p_lFormWidthInTwips = VisualBasic6_Support.lib_3libbase_clsBaseEDNCONST_DefInstance.lgEDN_FRM_800X600_POPUP_WIDTH_TWIPS
            Case egCOM_SCREEN_SIZE.lgCOM_SCREEN_SIZE_1024x768_FULL
                p_lFormWidthInTwips = VisualBasic6_Support.lib_3libbase_clsBaseEDNCONST_DefInstance.lgEDN_FRM_1024X768_WIDTH_TWIPS
            Case egCOM_SCREEN_SIZE.lgCOM_SCREEN_SIZE_1024x768_POPUP
                p_lFormWidthInTwips = VisualBasic6_Support.lib_3libbase_clsBaseEDNCONST_DefInstance.lgEDN_FRM_1024X768_POPUP_WIDTH_TWIPS
            Case egCOM_SCREEN_SIZE.lgCOM_SCREEN_SIZE_1280x1024_FULL
                p_lFormWidthInTwips = VisualBasic6_Support.lib_3libbase_clsBaseEDNCONST_DefInstance.lgEDN_FRM_1280X1024_WIDTH_TWIPS
            Case egCOM_SCREEN_SIZE.lgCOM_SCREEN_SIZE_1366x768_FULL
                p_lFormWidthInTwips = VisualBasic6_Support.lib_3libbase_clsBaseEDNCONST_DefInstance.lgEDN_FRM_1366X768_WIDTH_TWIPS
            Case egCOM_SCREEN_SIZE.lgCOM_SCREEN_SIZE_1440x900_FULL
                p_lFormWidthInTwips = VisualBasic6_Support.lib_3libbase_clsBaseEDNCONST_DefInstance.lgEDN_FRM_1440X900_WIDTH_TWIPS
            Case egCOM_SCREEN_SIZE.lgCOM_SCREEN_SIZE_1920x1080_FULL
                p_lFormWidthInTwips = VisualBasic6_Support.lib_3libbase_clsBaseEDNCONST_DefInstance.lgEDN_FRM_1920X1080_WIDTH_TWIPS
            ' Same fallback as the height function: full 640x480.
            Case Else
                p_lFormWidthInTwips = VisualBasic6_Support.lib_3libbase_clsBaseEDNCONST_DefInstance.lgEDN_FRM_640X480_WIDTH_TWIPS
        End Select
    End Function
    Private bmModeTraining As Boolean
    ''' <summary>
    ''' True only when training mode is set and the exe name is "POS", compared without regard to
    ''' case.
    ''' </summary>
    Public Function bCOMposInTraining() As Boolean
        On Error GoTo ERROR_ON_INICHECK
        'Training mode applies only to POS.
        bCOMposInTraining = (bmModeTraining And UCase(VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.sCOMappExeName) = "POS")
        Exit Function

ERROR_ON_INICHECK:
        ' After the warning the function returns False.
        frmError.Warning("modShareCOM.bCOMposInTraining", Err.Number, "Oops!")
        Exit Function
    End Function
    Friend Enum emCOM_NETWORK_STATUS
        lmCOM_NETWORK_NONE = 0
        lmCOM_NETWORK_MASTER = 1
        lmCOM_NETWORK_CLIENT_UP = 2
        lmCOM_NETWORK_CLIENT_DOWN = 3
    End Enum
    Friend Structure tmCUSTOM_PROMPT
        ''' <summary>
        ''' VariantBool marshals this field as a 2-byte VARIANT_BOOL (-1 or 0) for COM.
        ''' </summary>
        <MarshalAs(UnmanagedType.VariantBool)> Dim bReplaced As Boolean
        Dim lResourceID As Integer
        Dim lResourceReplace As Integer
        Dim sIDString As String
        Dim sReplaceString As String
        Dim sKeywordInINI As String
        Dim sStandardPrompt As String
        Dim sStandardShortPrompt As String
    End Structure
End Module

Module modShareMSG
    '
    'NOTE: This module must replace disparate code in 3rd party licensed software:
    'C:\VB3\3com\comGSub.bas    MSGbx,MSGboxGSub4,PrivateProfilexy
    Public Function iMSGbx(ByRef sMsg As String, Optional ByRef iButton As egMSG_INPUT = egMSG_INPUT.lgMB_OK, Optional ByRef sTitle As String = "") As egMSG_RESULT
        Dim iResult As egMSG_RESULT
        Dim iACCEND As Integer
        Dim sStrAction As String = ""

        ' As a Windows service no dialog is shown. A fixed answer is picked for each button set
        ' and returned at once.
        If VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.bgCOMrunningAsWindowsService Then


            'determine which button set the dialog would show
            iACCEND = iButton Mod 8
            'set both the result and string that defines the action taken, in this case a default
            Select Case iACCEND
                Case 0
                    iResult = egMSG_RESULT.lgMR_OK
                    sStrAction = "OK"
                Case 1
                    iResult = egMSG_RESULT.lgMR_CANCEL
                    sStrAction = "CANCEL"
                Case 2
                    iResult = egMSG_RESULT.lgMR_IGNORE
                    sStrAction = "IGNORE"
                Case 3
                    iResult = egMSG_RESULT.lgMR_CANCEL
                    sStrAction = "CANCEL"
                Case 4
                    iResult = egMSG_RESULT.lgMR_NO
                    sStrAction = "NO"
                Case 5
                    iResult = egMSG_RESULT.lgMR_CANCEL
                    sStrAction = "CANCEL"
                Case Else
                    iResult = egMSG_RESULT.lgMR_OK
                    sStrAction = "OK"
            End Select

            ' Each automatic answer is logged with the raw message text, before any custom prompt
            ' replacement, so unattended decisions can be traced.
            modShareCOM.COMlogApp("Unattended: " & sStrAction & " for message: " & sMsg, False)

            Return iResult
        Else
            Return CodeArchitects.VB6Library.VB6Methods.MsgBox6(modShareCOM.sCOMcustomPromptGSub(sMsg, False), iButton, modShareCOM.sCOMcustomPromptGSub(sTitle, False))
        End If

    End Function
    '------------------------------------------------------------------------------------
    Public Sub MSGbx(ByRef sMsg As String, Optional ByRef iButton As egMSG_INPUT = egMSG_INPUT.lgMB_OK, Optional ByRef sTitle As String = "")

        ' As a Windows service the message is dropped: no dialog and no log entry.
        If VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.bgCOMrunningAsWindowsService Then
        Else
            CodeArchitects.VB6Library.VB6Methods.MsgBox6(modShareCOM.sCOMcustomPromptGSub(sMsg, False), iButton, modShareCOM.sCOMcustomPromptGSub(sTitle, False))
        End If

        'NOTE: Displays a message in a dialog box and waits for user to click a button
    End Sub
    '------------------------------------------------------------------------------------
    Public Function sMSGinputBox(ByRef sPrompt As String, Optional ByRef sTitle As String = "", Optional ByRef sDefault As String = "") As String

        ' As a Windows service the caller gets sDefault back unchanged, with no log entry.
        If VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.bgCOMrunningAsWindowsService Then
            Return sDefault
        Else
            Return CodeArchitects.VB6Library.VB6Methods.InputBox6(modShareCOM.sCOMcustomPromptGSub(sPrompt, False), modShareCOM.sCOMcustomPromptGSub(sTitle, False), sDefault, -1, -1)
        End If


        'NOTE: Displays a message in a dialog box, waits for user to type text and
        '      "click" OK or Cancel, and returns with contents of text box.

    End Function
End Module
