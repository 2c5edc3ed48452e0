' Stand-in for the VB6 migration support library CodeArchitects.VB6Library (not available here).
' Holds only the helper modules that src/ calls; written from those callers, on top of the .NET
' Framework and Windows Forms. No Windows DLL is used.
Option Strict Off
Option Explicit On

Imports System.Globalization
Imports System.Runtime.InteropServices

''' <summary>VB6 run-time functions (Len, Format$, String$, Load, Unload, MsgBox ...).</summary>
Public Module VB6Methods

    ''' <summary>VB6 Len: characters of a string, or the byte size of a structure.</summary>
    Public Function Len6(ByVal value As Object) As Integer
        If value Is Nothing OrElse TypeOf value Is DBNull Then Return 0
        If TypeOf value Is String Then Return CStr(value).Length
        If TypeOf value Is Char Then Return 1
        Dim t As Type = value.GetType()
        If t.IsValueType AndAlso Not t.IsPrimitive AndAlso Not t.IsEnum AndAlso Not TypeOf value Is Decimal AndAlso Not TypeOf value Is Date Then
            Return VB6FileMethods.BinarySize(value)
        End If
        Return CStr(value).Length
    End Function

    ''' <summary>VB6 Format$. VB6 date patterns (m = month, n = minute) are translated.</summary>
    Public Function Format6(ByVal expression As Object, Optional ByVal style As String = "", Optional ByVal firstDayOfWeek As Integer = 0, Optional ByVal firstWeekOfYear As Integer = 0) As String
        If expression Is Nothing Then Return ""
        If TypeOf expression Is String Then
            Dim s As String = CStr(expression)
            If style = "" Then Return s
            If IsNumeric6(s) Then
                expression = CDbl6(s)
            ElseIf IsDate(s) Then
                expression = CDate(s)
            Else
                Return s
            End If
        End If
        If TypeOf expression Is Date Then
            If style = "" Then Return CDate(expression).ToString(CultureInfo.CurrentCulture)
            Return CDate(expression).ToString(VB6DatePattern(style), CultureInfo.CurrentCulture)
        End If
        If style = "" Then Return CStr(expression)
        Return Strings.Format(expression, style)
    End Function

    Private Function VB6DatePattern(ByVal style As String) As String
        Dim ampm As Boolean = style.ToUpperInvariant().Contains("AM/PM")
        Dim sb As New System.Text.StringBuilder
        For Each c As Char In style
            Select Case c
                Case "m"c, "M"c : sb.Append("M"c)
                Case "n"c, "N"c : sb.Append("m"c)
                Case "h"c, "H"c : sb.Append(If(ampm, "h"c, "H"c))
                Case "/"c, ":"c : sb.Append("\"c).Append(c)
                Case Else : sb.Append(c)
            End Select
        Next
        Return sb.ToString().Replace("AM\/PM", "tt").Replace("am\/pm", "tt")
    End Function

    ''' <summary>VB6 String$(n, char): n copies of one character.</summary>
    Public Function String6(ByVal number As Integer, ByVal character As Object) As String
        Dim c As Char
        If TypeOf character Is String Then
            c = CStr(character)(0)
        Else
            c = ChrW(CInt(character) And &HFFFF)
        End If
        Return New String(c, number)
    End Function

    ''' <summary>VB6 LoadPicture: the image in the file, or Nothing for an empty name.</summary>
    Public Function LoadPicture6(Optional ByVal fileName As String = "") As Image
        If String.IsNullOrEmpty(fileName) Then Return Nothing
        Using fs As New IO.FileStream(fileName, IO.FileMode.Open, IO.FileAccess.Read)
            Return New Bitmap(Image.FromStream(fs))
        End Using
    End Function

    ''' <summary>VB6 Split: an empty input gives an empty array (UBound -1).</summary>
    Public Function Split6(ByVal expression As String, Optional ByVal delimiter As String = " ", Optional ByVal limit As Integer = -1, Optional ByVal compare As CompareMethod = CompareMethod.Binary) As String()
        If String.IsNullOrEmpty(expression) Then Return New String() {}
        Return Strings.Split(expression, delimiter, limit, compare)
    End Function

    ''' <summary>VB6 Load: creates the form's window and raises Load without showing it.</summary>
    Public Sub Load6(ByVal form As Form)
        If form Is Nothing Then Return
        Dim f6 As VB6Form = TryCast(form, VB6Form)
        If f6 IsNot Nothing Then
            f6.LoadVB6()
        Else
            form.CreateControl()
        End If
    End Sub

    ''' <summary>VB6 Unload: raises Unload (Cancel aborts), closes and disposes the form.</summary>
    Public Sub Unload6(ByVal form As Form)
        If form Is Nothing OrElse form.IsDisposed Then Return
        Dim f6 As VB6Form = TryCast(form, VB6Form)
        If f6 IsNot Nothing AndAlso Not f6.UnloadVB6() Then Return
        If form.Modal Then
            ' A modal form is ended by its ShowDialog loop; ShowVB6 disposes it afterwards.
            If f6 IsNot Nothing Then f6.DisposeAfterDialog = True
            form.Close()
            Return
        End If
        form.Close()
        If Not form.IsDisposed Then form.Dispose()
        ResetDefaultInstance(form)
    End Sub

    ''' <summary>Sets the My.Forms default instance of a form back to Nothing, as VB6 did after Unload.</summary>
    Friend Sub ResetDefaultInstance(ByVal form As Form)
        Try
            Dim asm As Reflection.Assembly = form.GetType().Assembly
            For Each t As Type In asm.GetTypes()
                If t.Name <> "MyForms" Then Continue For
                Dim inst As Object = Nothing
                Dim p As Reflection.PropertyInfo = Nothing
                For Each mp As Type In asm.GetTypes()
                    If mp.Name = "MyProject" Then
                        p = mp.GetProperty("Forms", Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public)
                        If p IsNot Nothing Then inst = p.GetValue(Nothing, Nothing)
                    End If
                Next
                If inst Is Nothing Then Return
                Dim f As Reflection.FieldInfo = t.GetField("m_" & form.GetType().Name, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic)
                If f IsNot Nothing AndAlso f.GetValue(inst) Is form Then f.SetValue(inst, Nothing)
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>VB6 DoEvents.</summary>
    Public Sub DoEvents6()
        Application.DoEvents()
    End Sub

    ''' <summary>VB6 MsgBox: a modal message box.</summary>
    Public Function MsgBox6(ByVal prompt As Object, Optional ByVal buttons As MsgBoxStyle = MsgBoxStyle.OkOnly, Optional ByVal title As Object = Nothing) As MsgBoxResult
        Return Interaction.MsgBox(prompt, buttons, title)
    End Function

    ''' <summary>VB6 InputBox; -1 means the default position.</summary>
    Public Function InputBox6(ByVal prompt As String, Optional ByVal title As String = "", Optional ByVal defaultResponse As String = "", Optional ByVal xPos As Integer = -1, Optional ByVal yPos As Integer = -1) As String
        Return Interaction.InputBox(prompt, title, defaultResponse, xPos, yPos)
    End Function

    ''' <summary>VB6 TypeName: library controls report their VB6 class name ("Label", "TextBox" ...).</summary>
    Public Function TypeName6(ByVal obj As Object) As String
        If obj Is Nothing Then Return "Nothing"
        Dim t As Type = obj.GetType()
        Do While t IsNot Nothing
            If t.Assembly Is GetType(VB6Methods).Assembly AndAlso t.Name.StartsWith("VB6") Then Return t.Name.Substring(3)
            t = t.BaseType
        Loop
        Return Information.TypeName(obj)
    End Function

    Private m_Clipboard As VB6Clipboard
    ''' <summary>VB6 Clipboard object.</summary>
    Public ReadOnly Property Clipboard6 As VB6Clipboard
        Get
            If m_Clipboard Is Nothing Then m_Clipboard = New VB6Clipboard
            Return m_Clipboard
        End Get
    End Property

    Public Function Abs6(ByVal value As Object) As Object
        If value Is Nothing Then Return 0
        Select Case Type.GetTypeCode(value.GetType())
            Case TypeCode.Int16 : Return Math.Abs(CShort(value))
            Case TypeCode.Int32 : Return Math.Abs(CInt(value))
            Case TypeCode.Int64 : Return Math.Abs(CLng(value))
            Case TypeCode.Single : Return Math.Abs(CSng(value))
            Case TypeCode.Decimal : Return Math.Abs(CDec(value))
            Case TypeCode.Byte : Return value
            Case Else : Return Math.Abs(CDbl(value))
        End Select
    End Function

    ''' <summary>VB6 StrConv; vbUnicode turns one byte per char into text (Windows-1252/Latin-1).</summary>
    Public Function StrConv6(ByVal str As String, ByVal conversion As VBA.VbStrConv, Optional ByVal localeID As Integer = 0) As Object
        If str Is Nothing Then str = ""
        Select Case conversion
            Case VBA.VbStrConv.vbUnicode
                Dim b(str.Length - 1) As Byte
                For i As Integer = 0 To str.Length - 1
                    b(i) = CByte(AscW(str(i)) And &HFF)
                Next
                Return Text.Encoding.Default.GetString(b)
            Case VBA.VbStrConv.vbFromUnicode
                Dim b() As Byte = Text.Encoding.Default.GetBytes(str)
                Dim sb As New Text.StringBuilder(b.Length)
                For Each x As Byte In b
                    sb.Append(ChrW(x))
                Next
                Return sb.ToString()
            Case VBA.VbStrConv.vbUpperCase : Return str.ToUpper()
            Case VBA.VbStrConv.vbLowerCase : Return str.ToLower()
            Case VBA.VbStrConv.vbProperCase : Return Strings.StrConv(str, Microsoft.VisualBasic.VbStrConv.ProperCase)
        End Select
        Return str
    End Function

    Private Function Prepare(ByVal value As Object) As Object
        If TypeOf value Is String Then
            Dim s As String = CStr(value).Trim()
            If s.StartsWith("&H", StringComparison.OrdinalIgnoreCase) Then Return CLng("&H" & s.Substring(2))
            If s.StartsWith("&O", StringComparison.OrdinalIgnoreCase) Then Return CLng("&O" & s.Substring(2))
            Return s
        End If
        Return value
    End Function

    ''' <summary>VB6 IsNumeric (accepts &amp;H/&amp;O and surrounding blanks).</summary>
    Public Function IsNumeric6(ByVal expression As Object) As Boolean
        If expression Is Nothing Then Return False
        If TypeOf expression Is Boolean Then Return True
        If TypeOf expression Is String Then
            Dim s As String = CStr(expression).Trim()
            If s.Length = 0 Then Return False
            Try
                Prepare(s)
                If s.StartsWith("&") Then Return True
            Catch ex As Exception
                Return False
            End Try
            Return Information.IsNumeric(s)
        End If
        Return Information.IsNumeric(expression)
    End Function

    Public Function CBool6(ByVal value As Object) As Boolean
        Return CBool(Prepare(value))
    End Function

    Public Function CDbl6(ByVal value As Object) As Double
        Return CDbl(Prepare(value))
    End Function

    Public Function CDec6(ByVal value As Object) As Decimal
        Return CDec(Prepare(value))
    End Function

    ''' <summary>VB6 CInt: 16 bits, banker's rounding, overflow raises error 6.</summary>
    Public Function CShort6(ByVal value As Object) As Short
        Try
            Return CShort(Prepare(value))
        Catch ex As OverflowException
            Err.Raise(6)
        End Try
    End Function

    ''' <summary>VB6 CLng: 32 bits.</summary>
    Public Function CInt6(ByVal value As Object) As Integer
        Try
            Return CInt(Prepare(value))
        Catch ex As OverflowException
            Err.Raise(6)
        End Try
    End Function

    Public Function CSng6(ByVal value As Object) As Single
        Return CSng(Prepare(value))
    End Function

    ''' <summary>VB6 Debug.Print a; b (no line end).</summary>
    Public Sub DebugPrint6(ByVal ParamArray args() As Object)
        Debug.Write(JoinArgs(args))
    End Sub

    ''' <summary>VB6 Debug.Print a; b</summary>
    Public Sub DebugPrintLine6(ByVal ParamArray args() As Object)
        Debug.WriteLine(JoinArgs(args))
    End Sub

    Private Function JoinArgs(ByVal args() As Object) As String
        If args Is Nothing Then Return ""
        Dim sb As New Text.StringBuilder
        For Each a As Object In args
            If TypeOf a Is Object() Then
                sb.Append(JoinArgs(DirectCast(a, Object())))
            ElseIf a IsNot Nothing Then
                sb.Append(a.ToString())
            End If
        Next
        Return sb.ToString()
    End Function
End Module

''' <summary>The VB6 Clipboard object (Clear, SetText).</summary>
Public Class VB6Clipboard
    Public Sub Clear()
        Clipboard.Clear()
    End Sub

    Public Sub SetText(ByVal str As String, Optional ByVal format As Integer = -1)
        If String.IsNullOrEmpty(str) Then
            Clipboard.Clear()
        Else
            Clipboard.SetText(str)
        End If
    End Sub
End Class

''' <summary>VB6 functions that took or returned Variants.</summary>
Public Module VB6VariantMethods
    ''' <summary>VB6 Chr$: codes 0-255 map one to one to U+0000-U+00FF so binary data round-trips.</summary>
    Public Function Chr6(ByVal charCode As Integer) As String
        If charCode < -32768 OrElse charCode > 65535 Then Err.Raise(5)
        Return ChrW(charCode And &HFFFF).ToString()
    End Function
End Module

''' <summary>VB6 byte-oriented functions.</summary>
Public Module VB6ObsoleteMethods
    ''' <summary>VB6 AscB: the low byte of the first character.</summary>
    Public Function AscB6(ByVal str As String) As Integer
        If String.IsNullOrEmpty(str) Then Err.Raise(5)
        Return AscW(str(0)) And &HFF
    End Function

    ''' <summary>VB6 LenB: bytes of a string (2 per char) or of a structure.</summary>
    Public Function LenB6(ByVal value As Object) As Integer
        If value Is Nothing Then Return 0
        If TypeOf value Is String Then Return CStr(value).Length * 2
        If value.GetType().IsValueType AndAlso Not value.GetType().IsPrimitive Then
            Try
                Return Marshal.SizeOf(value)
            Catch ex As ArgumentException
                Return VB6FileMethods.BinarySize(value)
            End Try
        End If
        Return CStr(value).Length * 2
    End Function
End Module

''' <summary>VB6 array functions.</summary>
Public Module VB6ArrayMethods
    ''' <summary>VB6 UBound; an unallocated array gives -1.</summary>
    Public Function UBound6(ByVal arr As Array, Optional ByVal dimension As Integer = 1) As Integer
        If arr Is Nothing Then Return -1
        Return arr.GetUpperBound(dimension - 1)
    End Function

    ''' <summary>ReDim Preserve; new structure elements are initialised like VB6 UDTs.</summary>
    Public Sub RedimPreserve6(Of T)(ByRef arr As T(), ByVal lowerBound As Integer, ByVal upperBound As Integer)
        Dim old As Integer = If(arr Is Nothing, 0, arr.Length)
        Array.Resize(arr, upperBound + 1)
        For i As Integer = old To upperBound
            arr(i) = NewElement(Of T)()
        Next
    End Sub

    ''' <summary>ReDim (contents discarded); structure elements are initialised.</summary>
    Public Sub Redim6(Of T)(ByRef arr As T(), ByVal lowerBound As Integer, ByVal upperBound As Integer)
        arr = CreateArray6(Of T)(lowerBound, upperBound)
    End Sub

    ''' <summary>A new array 0..upperBound with every structure element initialised.</summary>
    Public Function CreateArray6(Of T)(ByVal lowerBound As Integer, ByVal upperBound As Integer) As T()
        Dim arr(upperBound) As T
        For i As Integer = 0 To upperBound
            arr(i) = NewElement(Of T)()
        Next
        Return arr
    End Function

    ''' <summary>A structure with a Sub New(Boolean) gets it called (it sizes its fixed arrays).</summary>
    Private Function NewElement(Of T)() As T
        Dim ty As Type = GetType(T)
        If ty.IsValueType AndAlso Not ty.IsPrimitive Then
            Dim c As Reflection.ConstructorInfo = ty.GetConstructor(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic, Nothing, New Type() {GetType(Boolean)}, Nothing)
            If c IsNot Nothing Then Return DirectCast(c.Invoke(New Object() {True}), T)
        End If
        Return Nothing
    End Function
End Module

''' <summary>Conversions of VB6 values to .NET types.</summary>
Public Module VB6Support
    ''' <summary>An OLE colour (BGR, or &amp;H8000xxxx for a system colour) as a Color.</summary>
    Public Function FromOleColor6(ByVal oleColor As Integer) As Color
        Return ColorTranslator.FromOle(oleColor)
    End Function

    ''' <summary>A copy of an array (Nothing stays Nothing); deep copies cloneable elements.</summary>
    Public Function CloneArray6(Of T)(ByVal arr As T(), Optional ByVal deep As Boolean = False) As T()
        If arr Is Nothing Then Return Nothing
        Dim copy As T() = DirectCast(arr.Clone(), T())
        If deep Then
            For i As Integer = 0 To copy.Length - 1
                Dim c As ICloneable = TryCast(copy(i), ICloneable)
                If c IsNot Nothing Then copy(i) = DirectCast(c.Clone(), T)
            Next
        End If
        Return copy
    End Function

    ''' <summary>VB6 Picture.Handle: a GDI bitmap handle for the picture (0 for none).</summary>
    Public Function GetPictureHandle6(ByVal picture As Image) As Integer
        Dim bmp As Bitmap = TryCast(picture, Bitmap)
        If bmp Is Nothing Then Return 0
        Return bmp.GetHbitmap().ToInt32()
    End Function

    ''' <summary>One character per byte.</summary>
    Public Function ByteArrayToString6(ByVal bytes As Byte()) As String
        If bytes Is Nothing Then Return ""
        Dim sb As New Text.StringBuilder(bytes.Length)
        For Each b As Byte In bytes
            sb.Append(ChrW(b))
        Next
        Return sb.ToString()
    End Function
End Module

''' <summary>Home of the VB6 conversion functions; src/ only names it in Imports aliases.</summary>
Public Module VB6Conversion
End Module
