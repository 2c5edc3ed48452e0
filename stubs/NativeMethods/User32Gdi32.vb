' STAND-IN for the maker's lib_3enum10.clsNativeMethodsUser32 and clsNativeMethodsGdi32, wrappers of the
' Windows DLLs user32.dll and gdi32.dll, which this machine lacks. Window handles are those of WinForms
' controls (Control.Handle); a "device context" here is the handle of the window it was taken from.
Option Explicit On

Namespace Global.lib_3enum10

    Public Class clsNativeMethodsUser32
        Public Enum MessageBeepTypes As Integer
            SimpleBeep = -1
            OK = 0
            Hand = &H10
            Question = &H20
            Exclamation = &H30
            Information = &H40
        End Enum

        Public Shared ReadOnly Property HWND_TOP As Integer = 0
        Public Shared ReadOnly Property HWND_TOPMOST As Integer = -1
        Public Shared ReadOnly Property SWP_NOSIZE As Integer = 1
        Public Shared ReadOnly Property SWP_NOMOVE As Integer = 2

        Friend Shared Function oWindow(ByVal hWnd As Integer) As Control
            If hWnd = 0 Then Return Nothing
            Try
                Return Control.FromHandle(New IntPtr(hWnd))
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        ''' <summary>Plays the system sound that matches the message box type. Elsewhere than on Windows the
        ''' terminal bell rings instead: Mono's system sounds keep a thread-pool thread blocked for good
        ''' when no audio device answers.</summary>
        Public Shared Function MessageBeep(ByVal uType As Integer) As Integer
            Try
                If Environment.OSVersion.Platform <> PlatformID.Win32NT Then
                    Console.Beep()
                    Return 1
                End If
                Select Case uType
                    Case MessageBeepTypes.Hand : Media.SystemSounds.Hand.Play()
                    Case MessageBeepTypes.Question : Media.SystemSounds.Question.Play()
                    Case MessageBeepTypes.Exclamation : Media.SystemSounds.Exclamation.Play()
                    Case MessageBeepTypes.Information : Media.SystemSounds.Asterisk.Play()
                    Case Else : Media.SystemSounds.Beep.Play()
                End Select
            Catch ex As Exception
                Return 0
            End Try
            Return 1
        End Function

        ''' <summary>Only the program's own windows can be found; there is no Windows task bar ("Shell_TrayWnd").</summary>
        Public Shared Function FindWindow(ByVal sClassName As String, ByVal sWindowName As String) As Integer
            If String.IsNullOrEmpty(sWindowName) Then Return 0
            For Each oForm As Form In Application.OpenForms
                If oForm.Text = sWindowName AndAlso (String.IsNullOrEmpty(sClassName) OrElse oForm.GetType().Name = sClassName) Then Return oForm.Handle.ToInt32()
            Next
            Return 0
        End Function

        Public Shared Function GetWindowRect(ByVal hWnd As Integer, ByRef tRect As RalmeVia.RECT) As Integer
            Dim o As Control = oWindow(hWnd)
            If o Is Nothing Then Return 0
            Dim r As Rectangle = If(o.Parent Is Nothing, o.Bounds, o.RectangleToScreen(o.ClientRectangle))
            tRect.Left = r.Left : tRect.Top = r.Top : tRect.Right = r.Right : tRect.Bottom = r.Bottom
            Return 1
        End Function

        Public Shared Function GetDesktopWindow() As Integer
            Return 0
        End Function

        Public Shared Function GetDC(ByVal hWnd As Integer) As Integer
            Return hWnd
        End Function

        Public Shared Function ReleaseDC(ByVal hWnd As Integer, ByVal hDC As Integer) As Integer
            Return 1
        End Function

        ''' <summary>Places a form on top (HWND_TOPMOST lasting, HWND_TOP once), moving and sizing it unless the flags say not to.</summary>
        Public Shared Function SetWindowPos(ByVal hWnd As Integer, ByVal hWndInsertAfter As Integer, ByVal x As Integer, ByVal y As Integer,
                                            ByVal cx As Integer, ByVal cy As Integer, ByVal wFlags As Integer) As Integer
            Dim o As Control = oWindow(hWnd)
            If o Is Nothing Then Return 0
            Dim oForm As Form = TryCast(o, Form)
            If oForm IsNot Nothing Then oForm.TopMost = (hWndInsertAfter = HWND_TOPMOST)
            If hWndInsertAfter = HWND_TOP OrElse hWndInsertAfter = HWND_TOPMOST Then o.BringToFront()
            If (wFlags And SWP_NOMOVE) = 0 Then o.Location = New Point(x, y)
            If (wFlags And SWP_NOSIZE) = 0 Then o.Size = New Size(cx, cy)
            Return 1
        End Function

        Public Shared Function SetForegroundWindow(ByVal hWnd As Integer) As Integer
            Dim oForm As Form = TryCast(oWindow(hWnd), Form)
            If oForm Is Nothing Then Return 0
            oForm.Activate()
            Return 1
        End Function

        Private Shared Function lCopy(ByVal sText As String, ByRef sBuffer As String, ByVal nMaxCount As Integer) As Integer
            If nMaxCount <= 0 Then Return 0
            If sText.Length > nMaxCount - 1 Then sText = sText.Substring(0, nMaxCount - 1)
            sBuffer = sText & New String(ChrW(0), Math.Max(0, If(sBuffer, "").Length - sText.Length))
            Return sText.Length
        End Function

        ''' <summary>The class of a window: the .NET type name of the control.</summary>
        Public Shared Function GetClassName(ByVal hWnd As Integer, ByRef sClassName As String, ByVal nMaxCount As Integer) As Integer
            Dim o As Control = oWindow(hWnd)
            If o Is Nothing Then Return 0
            Return lCopy(o.GetType().Name, sClassName, nMaxCount)
        End Function

        Public Shared Function GetWindowTextLength(ByVal hWnd As Integer) As Integer
            Dim o As Control = oWindow(hWnd)
            If o Is Nothing Then Return 0
            Return o.Text.Length
        End Function

        Public Shared Function GetWindowText(ByVal hWnd As Integer, ByRef sText As String, ByVal nMaxCount As Integer) As Integer
            Dim o As Control = oWindow(hWnd)
            If o Is Nothing Then Return 0
            Return lCopy(o.Text, sText, nMaxCount)
        End Function
    End Class

    Public Class clsNativeMethodsGdi32
        ''' <summary>Screen resolution in dots per inch (LOGPIXELSX 88, LOGPIXELSY 90); 0 for other indexes.</summary>
        Public Shared Function GetDeviceCaps(ByVal hDC As Integer, ByVal nIndex As Integer) As Integer
            Try
                Using g As Graphics = Graphics.FromHwnd(IntPtr.Zero)
                    Select Case nIndex
                        Case 88 : Return CInt(Math.Round(g.DpiX))
                        Case 90 : Return CInt(Math.Round(g.DpiY))
                    End Select
                End Using
            Catch ex As Exception
                Return 96
            End Try
            Return 0
        End Function

        ''' <summary>Size in pixels of the first n characters of s in the font of the window the DC was taken from.</summary>
        Public Shared Function GetTextExtentPoint32(ByVal hDC As Integer, ByVal s As String, ByVal n As Integer, ByRef tSize As SIZEAPI) As Integer
            Dim o As Control = clsNativeMethodsUser32.oWindow(hDC)
            Dim oFont As Font = If(o IsNot Nothing, o.Font, SystemFonts.DefaultFont)
            Dim sText As String = If(s, "")
            If n >= 0 AndAlso n < sText.Length Then sText = sText.Substring(0, n)
            Dim sz As Size = TextRenderer.MeasureText(sText, oFont, New Size(Integer.MaxValue, Integer.MaxValue), TextFormatFlags.NoPadding)
            tSize.X = sz.Width
            tSize.Y = sz.Height
            Return 1
        End Function
    End Class

End Namespace
