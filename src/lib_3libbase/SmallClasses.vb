Option Explicit On
Imports System.Text

Namespace Global.lib_3libbase

    ''' <summary>Build switches.</summary>
    Public Class clsBaseCONST
        ''' <summary>True: this is the .NET build.</summary>
        Public Shared ReadOnly Property bgBASE_IS_DOT_NET As Boolean = True
        ''' <summary>False: the N Series (Wingspan) look is off.</summary>
        Public Shared ReadOnly Property bgBASE_IS_WINGSPAN_ONLY As Boolean = False
    End Class

    ''' <summary>Form sizes in twips (15 per pixel) for each screen size, colours and product names.</summary>
    Public Class clsBaseEDNCONST
        Public Shared ReadOnly Property lgEDN_FRM_640X480_WIDTH_TWIPS As Integer = 9600
        Public Shared ReadOnly Property lgEDN_FRM_640X480_HEIGHT_TWIPS As Integer = 7200
        Public Shared ReadOnly Property lgEDN_FRM_640X480_HALF_WIDTH_TWIPS As Integer = 4800
        Public Shared ReadOnly Property lgEDN_FRM_640X480_HALF_HEIGHT_TWIPS As Integer = 3600
        Public Shared ReadOnly Property lgEDN_FRM_640X480_POPUP_WIDTH_TWIPS As Integer = 7200
        Public Shared ReadOnly Property lgEDN_FRM_640X480_POPUP_HEIGHT_TWIPS As Integer = 5400
        Public Shared ReadOnly Property lgEDN_FRM_800X600_WIDTH_TWIPS As Integer = 12000
        Public Shared ReadOnly Property lgEDN_FRM_800X600_HEIGHT_TWIPS As Integer = 9000
        Public Shared ReadOnly Property lgEDN_FRM_800X600_HALF_WIDTH_TWIPS As Integer = 6000
        Public Shared ReadOnly Property lgEDN_FRM_800X600_HALF_HEIGHT_TWIPS As Integer = 4500
        Public Shared ReadOnly Property lgEDN_FRM_800X600_POPUP_WIDTH_TWIPS As Integer = 9000
        Public Shared ReadOnly Property lgEDN_FRM_800X600_POPUP_HEIGHT_TWIPS As Integer = 6750
        Public Shared ReadOnly Property lgEDN_FRM_1024X768_WIDTH_TWIPS As Integer = 15360
        Public Shared ReadOnly Property lgEDN_FRM_1024X768_HEIGHT_TWIPS As Integer = 11520
        Public Shared ReadOnly Property lgEDN_FRM_1024X768_POPUP_WIDTH_TWIPS As Integer = 11520
        Public Shared ReadOnly Property lgEDN_FRM_1024X768_POPUP_HEIGHT_TWIPS As Integer = 8640
        Public Shared ReadOnly Property lgEDN_FRM_1280X1024_WIDTH_TWIPS As Integer = 19200
        Public Shared ReadOnly Property lgEDN_FRM_1280X1024_HEIGHT_TWIPS As Integer = 15360
        Public Shared ReadOnly Property lgEDN_FRM_1366X768_WIDTH_TWIPS As Integer = 20490
        Public Shared ReadOnly Property lgEDN_FRM_1366X768_HEIGHT_TWIPS As Integer = 11520
        Public Shared ReadOnly Property lgEDN_FRM_1440X900_WIDTH_TWIPS As Integer = 21600
        Public Shared ReadOnly Property lgEDN_FRM_1440X900_HEIGHT_TWIPS As Integer = 13500
        Public Shared ReadOnly Property lgEDN_FRM_1920X1080_WIDTH_TWIPS As Integer = 28800
        Public Shared ReadOnly Property lgEDN_FRM_1920X1080_HEIGHT_TWIPS As Integer = 16200
        ''' <summary>OLE colours (&amp;H00BBGGRR): light yellow for the field with focus, red for warnings, button face for forms.</summary>
        Public Shared ReadOnly Property lgEDN_FRM_COLOR_HOT As Integer = &H80FFFF
        Public Shared ReadOnly Property lgEDN_FRM_COLOR_WARNING As Integer = &HFF
        Public Shared ReadOnly Property lgEDN_FRM_THEME_1_BACKCOLOR_FORM As Integer = &H8000000F
        Public Shared ReadOnly Property sgEDN_ANY_EAGLE_N_SERIES As String = "Eagle N Series"
        Public Shared ReadOnly Property sgEDN_ANY_EAGLE_FOR_WINDOWS As String = "Eagle for Windows"
    End Class

    ''' <summary>Theme colours of the N Series look.</summary>
    Public Class clsBaseThemes
        Public Shared ReadOnly Property lTHEMEcolorBackcolor As Integer = &HF0F0F0
        Public Shared ReadOnly Property lTHEMEcolorRibbonBackcolor As Integer = &HE8D8C8
    End Class

    ''' <summary>Translation of user texts; this build shows the texts as written.</summary>
    Public Class clsBaseLANG
        Public Shared Property bgCOMtranslationEnabled As Boolean = False

        Public Shared Function sLANGtranslateString(ByVal sText As String, Optional ByVal sContext1 As String = "", Optional ByVal sContext2 As String = "", Optional ByVal bX As Boolean = False) As String
            Return If(sText, "")
        End Function

        Public Shared Function sLANGtranslateToolTipText(ByVal sTip As String, ByVal sCaption As String, ByVal sFormName As String, ByVal sControlName As String) As String
            Return If(sTip, "")
        End Function
    End Class

    ''' <summary>Resource strings by number, kept in the [Resources] section of 3setup.ini ("" when absent).</summary>
    Public Class clsBaseRESOURCE
        Public Shared Function sCOMresourceLoadString(ByVal lId As Integer) As String
            Return clsBaseINI.sINIsysReadString("Resources", CStr(lId), "")
        End Function
    End Class

    Public Class clsBaseENCODE
        ''' <summary>Base64 text decoded to a string of byte characters (0-255); "" when the text is not Base64.</summary>
        Public Shared Function sCOMdecodeBase64(ByVal sText As String) As String
            Try
                Return Encoding.GetEncoding(28591).GetString(Convert.FromBase64String(If(sText, "").Trim()))
            Catch ex As FormatException
                Return ""
            End Try
        End Function
    End Class

    Public Class clsBaseEXEC
        ''' <summary>Starts a program (command line: program, then arguments) without waiting for it.</summary>
        Public Shared Sub COMexecApp(ByVal sCommand As String, Optional ByVal lStyle As Integer = 1)
            Dim s As String = If(sCommand, "").Trim()
            If s.Length = 0 Then Return
            Dim sExe As String = s, sArgs As String = ""
            If s.StartsWith("""") Then
                Dim i As Integer = s.IndexOf(""""c, 1)
                If i > 0 Then sExe = s.Substring(1, i - 1) : sArgs = s.Substring(i + 1).Trim()
            ElseIf Not IO.File.Exists(clsBaseINI.sLocalPath(s)) AndAlso s.Contains(" ") Then
                sExe = s.Substring(0, s.IndexOf(" "c)) : sArgs = s.Substring(s.IndexOf(" "c) + 1)
            End If
            Dim oInfo As New ProcessStartInfo(clsBaseINI.sLocalPath(sExe), sArgs)
            oInfo.UseShellExecute = False
            If lStyle = 0 Then oInfo.CreateNoWindow = True
            Process.Start(oInfo)
        End Sub
    End Class

    Public Class clsFORMAT
        ''' <summary>Message text for display; store numbers are shown as they are.</summary>
        Public Shared Function sCOMformatMsgForDisplayStores(ByVal sText As String) As String
            Return If(sText, "")
        End Function
    End Class

    Public Class clsXLTSTNO
        ''' <summary>A store number as shown to the user: trimmed, leading zeros dropped ("" stays "").</summary>
        Public Shared Function sCOMxltStNoForDisplay(ByVal sStore As String) As String
            Dim s As String = If(sStore, "").Trim()
            Dim l As Integer
            If s.Length > 0 AndAlso Integer.TryParse(s, l) Then Return l.ToString()
            Return s
        End Function
    End Class

    Public Class clsICON
        ''' <summary>Gives the window the running program's icon.</summary>
        Public Shared Sub ICONsetFormIcon(ByVal hWnd As Integer)
            Try
                Dim oForm As Form = TryCast(Control.FromHandle(New IntPtr(hWnd)), Form)
                If oForm Is Nothing Then Return
                Dim sExe As String = Process.GetCurrentProcess().MainModule.FileName
                Dim oIcon As Icon = Icon.ExtractAssociatedIcon(sExe)
                If oIcon IsNot Nothing Then oForm.Icon = oIcon
            Catch ex As Exception
            End Try
        End Sub
    End Class

    Public Class clsLOGTERM
        ''' <summary>The command line for the log, with the value after any password switch (/P, -P, /PW=, PASSWORD=) masked.</summary>
        Public Shared Function sLOGTERMcleanCommandArguments(ByVal sCommand As String) As String
            Return Text.RegularExpressions.Regex.Replace(If(sCommand, ""),
                "((?:^|\s)[/-](?:P|PW|PWD|PASSWORD)(?:[:=]|\s+)|PASSWORD=|PWD=)(""[^""]*""|\S+)", "$1****",
                Text.RegularExpressions.RegexOptions.IgnoreCase)
        End Function
    End Class

    Public Class clsWINDOWS
        Public Shared Function sWINDOWSgetFullVersion() As String
            Return Environment.OSVersion.VersionString
        End Function
    End Class

    Public Class clsAPPID
        ''' <summary>The name this program signs its messages and logs with: the program's name in capitals.</summary>
        Public Shared Function sAPPIDmyMessageName() As String
            Dim s As String = clsBaseCOM.sCOMappExeName
            If s.Length = 0 Then s = "RalmeVia"
            Return s.ToUpperInvariant()
        End Function
    End Class

    ''' <summary>Look of the list boxes of the on-screen devices: standard colours, the field with focus in the "hot" colour.</summary>
    Public Class ControlList
        Private Shared Function oControl(ByVal lst As Object) As Control
            Dim o As Control = TryCast(lst, Control)
            If o IsNot Nothing Then Return o
            Try
                Return TryCast(CallByName(lst, "Control", CallType.Get), Control)
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        Public Shared Sub VCCOMlistBoxSetup(ByVal lst As Object)
            Dim o As Control = oControl(lst)
            If o Is Nothing Then Return
            o.BackColor = SystemColors.Window
            o.ForeColor = SystemColors.WindowText
        End Sub

        Public Shared Sub VCCOMlistBoxGotFocus(ByVal lst As Object)
            Dim o As Control = oControl(lst)
            If o IsNot Nothing Then o.BackColor = ColorTranslator.FromOle(clsBaseEDNCONST.lgEDN_FRM_COLOR_HOT)
        End Sub

        Public Shared Sub VCCOMlistBoxLostFocus(ByVal lst As Object)
            Dim o As Control = oControl(lst)
            If o IsNot Nothing Then o.BackColor = SystemColors.Window
        End Sub
    End Class

End Namespace
