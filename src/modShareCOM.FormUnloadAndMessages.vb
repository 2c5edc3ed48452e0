#Region "Option Statements"

Option Strict Off
Option Explicit On

#End Region

Imports VB = Microsoft.VisualBasic
Imports VB6 = CodeArchitects.VB6Library


Partial Module modShareCOM
#Region "Windows Key Buffering ( ** Currently, by design, does not support LAN use **"
    ' These routines buffer keys that are not supported by the Visual Basic 4 KeyDown Event
    ' including Ctrl and Alt combinations, by stripping them out of the Windows keyboard buffer.
    ' Buffering is initialized with COMkeybufInit.

    '***************************************************************************************************
    '   POS 7.00
    '   Windows  basic operational environment routine to allow the display of key buffer keys
    '   with out having to spin off an invisible form for each Butfer Character Received.
    '   7.0 Had to Spin off an invisible form for every buffer Char received to display a shortcut key
    '       name. Now the routine, when requested with correct settings, directly links into VBX
    '       by default and if found it passes the Key Names and Char values to that custom VBX
    '       instead of spinning off a form. If the VBX is not found, the routine spin off a form
    '       as a fail safe.
    '***************************************************************************************************

    '7.0
#End Region
    Private Const smBLOWFISHDEFAULTKEY As String = "<BLOWFISH-DEFAULT-KEY>"

    Public Sub COMformCenter(ByRef frm As VB6.VB6Form)
        ' **********************************************************************************
        ' Description: (Custom 7.0 version #1)
        '   Purpose: To center a VB form to the screen width and height (considering the toolbars
        '            and taskbars and any other items).
        '   Centers any form based on its height and width.  All forms with
        '   BorderStyle 2 (Sizable) are sized to be 90% of screen if currently
        '   bigger than the screen.  Workaround:  See modulelevel variable:  tmScreen.Right
        '   Note: If you are trying to Center an MDI child window that is smaller
        '         than the MDI parent, use COMformCenterMDI routine instead of this
        '         routine as this one will center to the parent MDI window instead
        '         of to the screen; the way you want MDI children centered is usually
        '         not the way you want MDI parents centered.
        '   Parameters: frm - form to center on screen.
        ' **********************************************************************************
        Try
            Dim T As Integer
            Dim L As Integer
            Dim h As Integer
            Dim w As Integer
            Dim Xmargin As Integer
            Dim Ymargin As Integer

            If tmScreen.Right = 0 Then Call p_FormInit()

            'Don't center windows that the user purposely made not Normal
            If frm.WindowState <> FormWindowState.Normal Then Exit Sub      'center only normal windows...

            Xmargin = tmScreen.Right - tmScreen.Left
            Ymargin = tmScreen.Bottom - tmScreen.Top

            w = CInt(frm.Width)
            h = CInt(frm.Height)
            '7.05, Centers Fixed Window "LockREGForm" 
            If frm.BorderStyle = VB6.VBRUN.FormBorderStyleConstants.vbSizable Then
                If Xmargin < w Then w = Int(Xmargin * 0.9)
                If Ymargin < h Then h = Int(Ymargin * 0.9)
            End If

            L = tmScreen.Left + (Xmargin - w) / 2
            T = tmScreen.Top + (Ymargin - h) / 2
            If T < 0 Then T = 0 'avoid covering menu

            If frm.BorderStyle = VB6.VBRUN.FormBorderStyleConstants.vbSizable Then 'Sizable
                frm.Move(L, T, w, h)
            Else
                frm.Move(L, T)
            End If
            lmCenterTop = CInt(T + h / 2)
            lmCenterLeft = CInt(L + w / 2)
            VisualBasic6_Support.lib_3libbase_clsICON_DefInstance.ICONsetFormIcon(frm.hWnd)

        Catch ex As Exception

            frmError.Warning("modShareCOM.COMformCenter", Err.Number, "Oops!")

        End Try
    End Sub

    Public Sub COMformCenterMDI(ByRef frm As VB6.VB6MdiForm, Optional ByRef bForce800x600 As Boolean = True)
        ' **********************************************************************************
        ' Description: (Custom 7.0 version #1)
        '   Purpose: To center an MDI Form window on screen.
        '   Centers any MDI form even if not as big as the screen.
        '   Since MDI parents are typically maximized at start, this routine is used
        '   mostly for MDI parents that start out NOT maximized and also for MDI
        '   children that are NOT maximized and are not as big as the MDI parent.
        '   It centers according to the available screen size.  And in 4.0, different
        '   from earlier versions, it centers and does not resize the MDI child forms larger.
        '   Two ways to call:  Calling it like COMformCenter gets default 800x600
        '   resolution: COMformCenterMDI frm
        '   Calling and giving it the third optional parameter will center the form
        '   to its Width and Height properties:
        '   COMformCenterMDI frm, True or COMformCenterMDI frm, 0 or COMformCenterMDI frm, False
        '   Parameters: frm - MDI parent form or MDI child form to center.
        '   In 800x600, a form with 780/15 width and 560/15 Height is centered.
        ' **********************************************************************************
        Try
            Dim T As Integer
            Dim L As Integer
            Dim h As Integer
            Dim w As Integer
            Dim Xmargin As Integer
            Dim Ymargin As Integer

            If tmScreen.Right = 0 Then Call p_FormInit()

            'Don't center windows that the user purposely made not Normal
            If frm.WindowState <> FormWindowState.Normal Then Exit Sub      'center only normal windows...

            'formCenter has preventive code handling maximize first

            Xmargin = tmScreen.Right - tmScreen.Left
            Ymargin = tmScreen.Bottom - tmScreen.Top

            If bForce800x600 Then
                w = 780 * VisualBasic6_Support.Screen6.TwipsPerPixelX
                h = 560 * VisualBasic6_Support.Screen6.TwipsPerPixelY
            Else
                w = frm.Width
                h = frm.Height
            End If

            If Xmargin < w Then w = Int(Xmargin * 0.9)
            If Ymargin < h Then h = Int(Ymargin * 0.9)

            L = tmScreen.Left + (Xmargin - w) / 2
            T = tmScreen.Top + (Ymargin - h) / 2
            If T < 0 Then T = 0 'avoid covering menu
            frm.Move(L, T, w, h)

            lmCenterTop = CInt(T + h / 2)
            lmCenterLeft = CInt(L + w / 2)

        Catch ex As Exception

            frmError.Warning("COMformCenterMDI", Err.Number, "Oops!")

        End Try
    End Sub

    Public Sub COMunload(ByRef frm As VB6.VB6Form, Optional ByRef bExiting As Boolean = False)
        ' **********************************************************************************
        ' Description: (Custom 7.0 version #1)
        '   Purpose: To use a custom format to tilte a VB form, and disable closing until done.
        ' Description: (Custom 7.0 version #2)
        '      Unloads a form to make sure globals go out of scope correctly.
        '      This helps fix the problem of where VB 'holds' globals rather than
        '      letting them go out of scope when a form is unloaded.
        '      NOTE: forms must be set at Nothing or they disappear (go out of scope)
        '            one more time or when run 'as an EXE'.
        '   Parameters: frm - form to unload.
        '               bExiting - If form is being unloaded and the application is also exiting,
        '                          then disable the form so no further activity can take place
        '                          the app is exiting.
        ' **********************************************************************************
        Try
            frm.Tag = "Unloaded: " & frm.Name   'No need to unload form more than once
            If bExiting Then frm.Enabled = False

            VB6.Unload6(frm)
            frm = Nothing

        Catch ex As Exception

            frmError.Warning("modShareCOM.COMunload", Err.Number, "Oops!")

        End Try

    End Sub

    Public Function bCOMunloadForm(ByRef sTag As String) As Boolean
        ' **********************************************************************************
        '   bCOMunloadForm - Unloads a specific form if loaded
        '       Pass: sTag with value
        '       Return True if form loaded and unloaded or
        '              False if not loaded.
        '   Created: 2/6/06
        ' **********************************************************************************
        Try

            bCOMunloadForm = False

            If VB6.Len6(sTag) Then

                For Each frm As VB6.VB6Form In VisualBasic6_Support.Forms6

                    If frm.Tag = sTag Then
                        ' Found the switch to see if the report is running
                        COMunload(frm)
                        bCOMunloadForm = True
                    End If

                Next

            End If

        Catch ex As Exception

            frmError.Warning("modShareCOM.bCOMunloadForm", Err.Number, "Oops!")

        End Try
    End Function

    Public Sub COMunloadForm(ByRef sTag As String)
        ' **********************************************************************************
        '   COMunloadForm - Unloads a specific form if loaded
        '       Pass: sTag with value
        '   Created: 2/6/06
        '   Made a wrapper function for bCOMUnloadform, in case any code calls it like a sub
        ' **********************************************************************************
        bCOMunloadForm(sTag)
    End Sub

    Public Sub COMunloadAllForms(Optional ByRef bExiting As Boolean = False)
        ' **********************************************************************************
        '   COMunloadAllForms - Unloads all open forms to give free memory at task change
        '       Pass: bExiting - If all forms are being unloaded and the application is also
        '                        exiting, then disable all the form so no further activity can
        '                        take place while the app sets the last things
        '   Created: 1/05/00
        ' **********************************************************************************
        Try

            For Each frm As VB6.VB6Form In VisualBasic6_Support.Forms6

                If frm.Name <> "frmTCP" Then

                    COMunload(frm, bExiting)   'unload all forms

                End If

            Next

        Catch ex As Exception

            frmError.Warning("modShareCOM.COMunloadAllForms", Err.Number, "Oops!")

        End Try
    End Sub

    Public Sub COMmessageCannotCommunicate()
        ' **********************************************************************************
        ' Description: 
        '   Purpose: Display message when the application cannot communicate with the App Server.
        ' Parameters: none
        ' Date: 12/8/99 Updated message: IPC to SoftTCP.
        ' --------------------------------------------------------------------------------
        ' Revision: 4.20.00 8/30/02
        ' Remove The Phrase "on your Router" on System Not Available Message
        ' ***************************************************************************************
        Try

            Dim sMsg As String = ""

            sMsg = My.Application.Info.Title & " is not able to communication with the " & sgServer & " server."

            Call COMlogApp(sMsg, False)

            sMsg = sMsg & vbCr & vbCr & "Please make sure your " & sgServer & " is running and all your network connections are good." & vbCr & vbCr & My.Application.Info.Title & " will exit."

            Call MSGbx(sMsg, MsgBoxStyle.Critical, sgServer & " Not Available")

        Catch ex As Exception

            frmError.Warning("modShareCOM.COMmessageCannotCommunicate", Err.Number, "Oops!")

        End Try
    End Sub


    Public Sub COMmessageNetworkNotAvailable(ByRef sFeatureName As String)
        ' **********************************************************************************
        ' Description:
        '   Purpose: Display the fact that the Network File is not yet visible.
        ' Parameters: sFeatureName - Supply a pretty label of the problem.
        ' **********************************************************************************
        Try

            VisualBasic6_Support.lib_3enum10_clsNativeMethodsUser32_DefInstance.MessageBeep(32)

            Dim sMsg As String = "Sorry, " & sFeatureName & " will not be available until your Network Master is available."

            MSGbx(sMsg, MsgBoxStyle.Exclamation, "Network Master Not Available")

        Catch ex As Exception

            frmError.Warning("modShareCOM.COMmessageNetworkNotAvailable", Err.Number, "Oops!")

        End Try
    End Sub

    Public Sub COMmessageNotEnabled(Optional ByVal sApplication As String = "", Optional ByRef sPackage As String = "")
        ' **********************************************************************************
        ' Description:
        '   Purpose: Display the fact that the application or the package it is in has not
        '            been enabled in MSY.
        '   Parameters:
        '       sApplication - Enter the name of the 3R application not enabled in lower case with
        '                      The first letter of each word capitalized.
        '       sPackage - Enter the name of the package that has not been enabled in lower
        '                  case with the first letter of each word capitalized.
        '   If application not enabled use blank sPackageName
        ' **********************************************************************************
        Try

            Dim sMsg As String = ""

            If VB6.Len6(sApplication) < 1 Then sApplication = My.Application.Info.Title

            If VB6.Len6(sPackage) Then '14.01
                sMsg = sApplication & " is part of " & sPackage & " for Windows which has not been enabled in MSY."
            Else
                sMsg = sApplication & " for Windows has not been enabled in MSY."
            End If

            Call COMlogApp(sMsg, False)

            sMsg = sMsg & vbCr & vbCr & "Either it has not been purchased, or has not been turned on." & vbCr & vbCr & My.Application.Info.Title & " will not run until it has been enabled."

            Call MSGbx(sMsg, MsgBoxStyle.Critical, My.Application.Info.Title & " Not Enabled")

        Catch ex As Exception

            frmError.Warning("modShareCOM.COMmessageNotEnabled", Err.Number, "Oops!")

        End Try
    End Sub

    Public Function sCOMstringSentenceCase(ByRef sText As String) As String
        ' **********************************************************************************
        ' Description: (Custom 7.0 version #1)
        '   Purpose: To place the value in the parameter string in Sentence Case.
        '            Sentence case is defined as the first character of the
        '            string is capitalized and then any character directly
        '            following a period, and a space.
        '            Also, replaces the word POS with the words Order Entry.
        '   Method: Parameter can be convert without creating and referencing a new string
        '           Or convert the same string, eliminates a string object
        '   Parameters: sText - ByRef string to capitalize.  If nothing passed, function is exited.
        '   Returns: Capitalized string as the ByRef 'sText' parameter, also returned
        '            as the function's return value.
        ' **********************************************************************************
        Try

            Dim lPosition As Integer

            sCOMstringSentenceCase = ""

            sText = VB.LCase(VB.Trim(sText))
            If VB6.Len6(sText) < 1 Then Exit Function
            sText = sCOMcustomPromptGSub(sText, False)
            Call COMstringReplaceWord("sku", "SKU", sText, "", "", "", "")
            Call COMstringReplacePOSwithOE(sText)
            'Check for letters right after a period followed by a space and capitalize the first letter
            lPosition = InStr(sText, ". ")
            Do While lPosition
                lPosition = lPosition + 2
                'Find next non-space to capitalize
                Do While Mid(sText, lPosition, 1) = " "
                    lPosition = lPosition + 1
                Loop
                Mid(sText, lPosition, 1) = UCase(Mid(sText, lPosition, 1))
                lPosition = InStr(lPosition + 1, sText, ". ")
            Loop
            'capitalize the first letter of the string
            Mid(sText, 1, 1) = UCase(Left(sText, 1))

            sCOMstringSentenceCase = sText

        Catch ex As Exception

            frmError.Warning("modShareCOM.sCOMstringSentenceCase", Err.Number, "Oops!")

        End Try
    End Function

    Public Function sCOMstringTitleCase(ByVal sText As String) As String
        ' **********************************************************************************
        ' Description: (Custom 7.0 version #1)
        '   Purpose: To place the value in the parameter string in Title Case.  
        '            Title case is defined as the first character of the string is 
        '            capitalized and all other interior characters capitalized EXCEPT for
        '            the letter s if surrounded by parenthesis, which is made lower case (4.0 change).
        '            Last modified:  11/08/97
        '   Method: Parameter can be convert without creating and referencing a new string
        '           Or convert the same string, eliminates a string object.  Since before
        '           the procedure had to return the ByRef value of the parameter string, it
        '           needed a VARIANT variable to assign the string to before returning it.
        '           Now it returns the string directly as a String type.
        ' 11/08/97 Forced to spaces all underscores in the parameter string.
        '   Parameters: sText - string to capitalize.  If nothing passed, function is exited.
        ' **********************************************************************************
        Try

            Dim nIdx As Integer
            Dim nLen As Integer
            Dim LeadingChar As String = ""
            sCOMstringTitleCase = ""

            Dim CurChar As String = ""
            sText = VB.LCase(VB.Trim(sText))
            nLen = VB6.Len6(sText)
            If nLen < 1 Then Exit Function

            Call COMstringReplaceWord("sku", "SKU", sText, "", "", "", "")

            'Capitalize the first letter.
            LeadingChar = UCase(Mid(sText, 1, 1))
            Mid(sText, 1, 1) = LeadingChar
            For nIdx = 2 To nLen
                CurChar = Mid(sText, nIdx, 1)
                If LeadingChar < "A" Or LeadingChar > "Z" Then
                    Mid(sText, nIdx, 1) = UCase(CurChar)
                End If
                LeadingChar = UCase(CurChar)
            Next
            Call VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.COMstringGSub("(S)", "(s)", sText)

            sCOMstringTitleCase = sText

        Catch ex As Exception

            frmError.Warning("modShareCOM.sCOMstringTitleCase", Err.Number, "Oops!")

        End Try

    End Function

    Public Function sCOMblowfishEncrypt(ByRef sUserText As String, Optional ByRef sKey As String = "") As String
        ' ********************************************************************************************
        ' Description (OEM 5.21)
        '   Purpose:    To Encrypt a string into an 8 bit compatible Readable Text string
        ' Parameters: Pass    - sUserText      string of 96 Pritable ASCII characters to encrypt
        '             Pass    - sKey           string (1 to 24 characters) 
        '             Returns - sUnReadableText string of 8 bit Characters unreadable as Text
        ' SDI code ratings: 17, 24, 46
        ' ********************************************************************************************
        Try

            Dim sReadableText As String = ""
            Dim sStr As String = ""
            sCOMblowfishEncrypt = ""

            Dim sSwapText As String = ""
            Dim sChkSum As String = ""
            Dim sNewText As String = ""
            Dim sTwo As String
            Dim sOne As String = ""
            Dim iOffset As Integer
            Dim iInputSize As Integer
            Dim lInput As Integer
            Dim lRetVal As Integer
            Dim iMap As Integer
            Dim sTemp As String = ""

            Dim sChkSumTable As String = "bcdefghijklm-./0123456789nopqrstABCDEFGHIJKLMNOPQRSTUVWXYZuvwxyza"
            Dim sBuffer(4200) As Byte
            sOne = ""
            sTwo = ""
            sChkSum = ""
            sReadableText = Trim(sUserText)
            'If either string is empty then there may be a problem so Exit.
            If VB6.Len6(sReadableText) = 0 Then Exit Function

            'Checksumming for validation of data integrity
            '1) Prepend 4 bytes checksum to front of array of text to be enciphered
            '2) Always encipher blocks of 8 (4 byte pairs)
            '3) Must encipher null Bytes (Chr$(0)) to pad text length evenly to a multiple of 8
            '   Because blowfish encryption does not work on bytes, therefore you have to add nulls to
            '   fill in the extra byte in the pairs.  If there is room to put just one null byte at
            '   the end of the data or you already have a double byte to encode at the end of the array
            '   then pad the additional byte with a null.
            '   The Blowfish Key NEVER gets encrypted or stored.

            'Calculate a two byte numeric check sum and prepend it to the beginning of the string
            lInput = 0
            sChkSum = VB6.Format6(lInput, "0000")

            'Calculate how many characters needed to hold filler nulls starting after the password
            iInputSize = 8 * ((VB6.Len6(sReadableText) + 4 + 7) \ 8)
            sNewText = sChkSum & sReadableText & VB6.String6(iInputSize - VB6.Len6(sReadableText) - 4, 0)
            For iMap = 3 To VB6.Len6(sNewText) \ 2
                sOne = Mid(sNewText, 2 * iMap - 1)
                lInput = lInput + VB6.VB6ObsoleteMethods.AscB6(sOne) + 256 * VB6.VB6ObsoleteMethods.AscB6(Mid(sOne, 2))
            Next iMap
            sChkSum = "A" & VB6.VB6VariantMethods.Chr6((lInput Mod 830584) \ 8836 + 33) & VB6.VB6VariantMethods.Chr6((lInput Mod 8836) \ 94 + 33) & VB6.VB6VariantMethods.Chr6((lInput Mod 94) \ 1 + 33)
            sNewText = sChkSum & Mid(sNewText, 5, VB6.Len6(sNewText) - 4)

            'Set the Key, pad it to the right of the key box with the default code
            sTemp = Left(VB.Trim(sKey) & smBLOWFISHDEFAULTKEY, 56)
            Call Blowfish_Init(sBuffer(0), sTemp, VB6.Len6(sTemp))

            'Encrypt Array(1 to Bytes Text) using Key(1 to sKey)
            sSwapText = ""
            For iMap = 1 To iInputSize \ 8
                sOne = Mid(sNewText, 8 * (iMap - 1) + 1, 4)
                sTwo = Mid(sNewText, 8 * (iMap - 1) + 5, 4)
                Call Blowfish_Encrypt(sBuffer(0), sOne, sTwo)
                'accumulate encrypted text into a single text string
                sSwapText = sSwapText & sOne & sTwo
            Next iMap

            'Set where in sStr it will put the converted bytes from sSwapText
            iOffset = ((VB6.Len6(sSwapText) + 2) \ 3) * 4
            'if space not reserved it cannot hold converted bytes
            sStr = VB6.String6(iOffset, 0)
            lInput = VB6.Len6(sSwapText)
            'convert binary data to plain ASCII text
            lRetVal = encode(sStr, iOffset, sSwapText, lInput)

            If lRetVal <> 0 Then
                sCOMblowfishEncrypt = ""
            Else
                'Shift each char down 1 char size if < space char
                'this makes it nicer for monochrome screens that can't handle the extended
                'ASCII characters"
                sCOMblowfishEncrypt = ""
                While VB6.Len6(sStr)
                    iMap = Asc(sStr) - 32
                    If iMap > VB6.Len6(sChkSumTable) Or iMap < 0 Then
                        Err.Description = "Index out of bounds when converting to alternative character set"
                        Call frmError.Fatal("sCOMblowfishEncrypt", -1, "Program Logic Error Encrypting Text")
                    End If
                    sCOMblowfishEncrypt = sCOMblowfishEncrypt & Mid(sChkSumTable, iMap, 1)
                    'Pick up next char of Readable Text
                    sStr = Right(sStr, VB6.Len6(sStr) - 1)
                End While
            End If

            'reversecheck in red tag area, no longer needed in green tag, we'll test in monitoring
            If Trim(sUserText) <> sCOMblowfishDecrypt(sCOMblowfishEncrypt, sKey) Then
                Err.Description = "Unable to encrypt Text using the supplied Key"
                Call frmError.Fatal("sCOMblowfishEncrypt", -1, "Program Logic Error Encrypting Text")
            End If

        Catch ex As Exception

            frmError.Fatal("modShareCOM.sCOMblowfishEncrypt", Err.Number, "Oops!")

        End Try
    End Function

    Public Function sCOMblowfishDecrypt(ByRef sUnReadableText As String, Optional ByRef sKey As String = "") As String
        ' ********************************************************************************************
        ' Description (OEM 5.21)
        '   Purpose:    To Decrypt a String of Text containing Data that been encrypted 
        '               with the Encrypt function.  The Key and Text passed must be identical 
        '               to the key and text used to encrypt the text in the first place. 
        ' Parameters: Pass    - sUnReadableText string of 8 bit characters encrypted as an ASCII string
        '                       by the sCOMblowfishEncrypt 
        '             Pass    - sKey           string (1 to 24 characters) 
        '             Returns - sReadableText  string of 96 Printable ASCII characters as simple Text
        ' SDI code ratings: 17, 46
        ' ********************************************************************************************
        Try

            Dim sAsciiCharset As String = "!" & Chr(34) & "#$%&'()*+,-./0123456789:;<=>?@ABCDEFGHIJKLMNOPQRSTUVWXYZ[\]^_`a!" & Chr(34) & "#$%&'()*+,:;<=>?@[\]^_`"

            Dim sOne As String = ""
            Dim iOffset As Integer
            Dim iInputSize As Integer
            Dim lOutput As Integer
            Dim lRetVal As Integer
            Dim iMap As Integer
            Dim sTemp As String = ""
            Dim sUnReadableConvert As String
            Dim sOutputBuffer As String = ""
            Dim sBuffer(4200) As Byte
            Dim sUnReadableText2 As String = ""
            Dim sHalf1 As String = ""
            Dim sHalf2 As String = ""

            sUnReadableConvert = sUnReadableText

            'Shift each char up 1 char size if < space char
            'this makes it nicer for monochrome screens that can't handle
            'this" the extended ASCII characters
            sUnReadableText2 = ""
            While VB6.Len6(sUnReadableConvert)
                iMap = Asc(sUnReadableConvert) - 32
                If iMap > VB6.Len6(sAsciiCharset) Or iMap < 0 Then
                    Err.Description = "Index out of bounds when converting from alternative character set"
                    Call frmError.Fatal("sCOMblowfishDecrypt", -1, "Program Logic Error Decrypting Text")
                End If
                sUnReadableText2 = sUnReadableText2 & Mid(sAsciiCharset, iMap, 1)
                'Pick up next char of UnReadable Text
                sUnReadableConvert = Right(sUnReadableConvert, VB6.Len6(sUnReadableConvert) - 1)
            End While

            sCOMblowfishDecrypt = ""
            If VB6.Len6(sUnReadableText2) = 0 Then Exit Function

            'If the string is not of length div by 4 yield then the keys don't match
            '   so then exit
            'if the initial numeric check is invalid, yield then the keys don't match so exit
            If (VB6.Len6(sUnReadableText2) Mod 4) Then Exit Function
            If (((VB6.Len6(sUnReadableText2) \ 4) * 3) Mod 8) > 2 Then Exit Function

            'Set where in sStr it will put the converted bytes from sUnReadableText2
            iInputSize = (VB6.Len6(sUnReadableText2) * 3 \ 4)
            'if space not reserved it cannot hold converted bytes
            sUnReadableConvert = VB6.String6(iInputSize, 0)
            'convert ASCII Text into binary
            lRetVal = decode(sUnReadableConvert, iInputSize, sUnReadableText2, VB6.Len6(sUnReadableText2))

            If lRetVal <> 0 Then
                sCOMblowfishDecrypt = ""
                Exit Function
            End If

            'Set the Key, pad it to the right of the key box with the default code
            sTemp = Left(VB.Trim(sKey) & smBLOWFISHDEFAULTKEY, 56)
            Call Blowfish_Init(sBuffer(0), sTemp, VB6.Len6(sTemp))

            'Decrypt Array(1 to Bytes Text) using Key(1 to sKey)
            sOutputBuffer = ""

            For iMap = 1 To iInputSize \ 8
                sHalf1 = Mid(sUnReadableConvert, 8 * (iMap - 1) + 1, 4)
                sHalf2 = Mid(sUnReadableConvert, 8 * (iMap - 1) + 5, 4)
                Call Blowfish_Decrypt(sBuffer(0), sHalf1, sHalf2)
                sOutputBuffer = sOutputBuffer & sHalf1 & sHalf2
            Next iMap

            'Verify/Remove Numeric Check Sum
            lOutput = 0
            For iMap = 3 To VB6.Len6(sOutputBuffer) \ 2
                sHalf1 = Mid(sOutputBuffer, 2 * iMap - 1)
                'accumulate data into a numeric checksum
                lOutput = lOutput + VB6.VB6ObsoleteMethods.AscB6(sHalf1) + 256 * VB6.VB6ObsoleteMethods.AscB6(Mid(sHalf1, 2))
            Next iMap

            If Left(sOutputBuffer, 1) <> "A" Then
                sCOMblowfishDecrypt = ""
                Exit Function
            End If

            'get 3 byte checksum from begining of string and convert
            'them into a valid checksum number
            sOne = Mid(sOutputBuffer, 2, 3)
            iOffset = (Asc(Mid(sOne, 1, 1)) - 33) * 8836 + (Asc(Mid(sOne, 2, 1)) - 33) * 94 + (Asc(Mid(sOne, 3, 1)) - 33) * 1
            If (lOutput Mod 830584 = iOffset) Then
                'Since the nulls are added to the end of the string completely to fill PAD space
                'They can be trimmed out at a point past the separator between text and numerical
                'key value and the checksum.  The separator on decryption then will be a Null byte
                'that is after the password and the Null fill Chars
                iInputSize = InStr(sOutputBuffer, Chr(0)) - 5
                If iInputSize < 0 Then iInputSize = VB6.Len6(sOutputBuffer) - 4
                sCOMblowfishDecrypt = Mid(sOutputBuffer, 5, iInputSize)
            Else
                'if checksum fails, zero it out to signal not equal keys
                sCOMblowfishDecrypt = ""
            End If

        Catch ex As Exception

            frmError.Fatal("modShareCOM.sCOMblowfishDecrypt", Err.Number, "Oops!")

        End Try
    End Function

    Public Sub COMkeybufInit(ByRef oToolBar As Object)
        '+++ VB/Rig Skip +++
        ' **********************************************************************************
        ' Description: 
        '   Purpose: To initialize key buffering, you need one global:  Public wmBuff As New toolbars
        '            Note that you may currently pick 'toolbars' from the variable's auto-list.
        '            Things changed in VB 4.0 16-bit and maybe 32-bit API are:  using ToolBox object instead
        '            of toolbars and requires toolbar index.  The AttachKeyBuffers routine detaches other
        '            buffers from buffering.  So detach the keybuffers FIRST by calling this routine before
        '            loading each form and then when done with each form call COMkeybufDisarm.
        '  Syntax: COMkeybufInit(wmBuff)
        ' Compiler: 32-bit VB 5.0 (use old code rather than VBX).
        ' Note: Call this routine with the tool bar before the forms are loaded.
        ' **********************************************************************************
        Try

            Call p_GetKeyBufferSettings()

            If Not bmBufferEnable Then
                bmBufferArmed = False
                Exit Sub
            End If

            omBufferObj = oToolBar
            bmBufferArmed = True
            bmBufferOn = False
            lmKeyBufferID = 0
            lmSavedKeyBufferID = 0
            lgCOMprocessID = VisualBasic6_Support.lib_3enum10_clsNativeMethodsKernel32_DefInstance.GetCurrentProcessId()

        Catch ex As Exception

            bmBufferArmed = False

        End Try
    End Sub

End Module
