' Stand-in for the VB6 migration support library CodeArchitects.VB6Library (not available here).
' The VB6 intrinsic controls used by src/, each the Windows Forms control it names plus the VB6
' members the designers and code use (positions and sizes in twips, 15 to a pixel at 96 DPI;
' Caption is Text).
Option Strict Off
Option Explicit On

Imports System.ComponentModel

Friend Module VB6ControlHelpers
    ''' <summary>Sets a tool tip through the form's ToolTip1, or a private provider.</summary>
    Friend Sub SetToolTip(ByVal c As Control, ByRef own As ToolTip, ByVal text As String)
        Dim f As VB6Form = TryCast(c.FindForm(), VB6Form)
        If f IsNot Nothing Then
            f.ToolTip1.SetToolTip(c, text)
        Else
            If own Is Nothing Then own = New ToolTip()
            own.SetToolTip(c, text)
        End If
    End Sub

    Friend Function GetToolTip(ByVal c As Control, ByVal own As ToolTip) As String
        Dim f As VB6Form = TryCast(c.FindForm(), VB6Form)
        If f IsNot Nothing Then Return f.ToolTip1.GetToolTip(c)
        If own IsNot Nothing Then Return own.GetToolTip(c)
        Return ""
    End Function

    Friend Function ToContentAlignment(ByVal value As VBRUN.AlignmentConstants) As ContentAlignment
        Select Case value
            Case VBRUN.AlignmentConstants.vbRightJustify : Return ContentAlignment.TopRight
            Case VBRUN.AlignmentConstants.vbCenter : Return ContentAlignment.TopCenter
            Case Else : Return ContentAlignment.TopLeft
        End Select
    End Function

    Friend Function FromContentAlignment(ByVal value As ContentAlignment) As VBRUN.AlignmentConstants
        Select Case value
            Case ContentAlignment.TopRight, ContentAlignment.MiddleRight, ContentAlignment.BottomRight : Return VBRUN.AlignmentConstants.vbRightJustify
            Case ContentAlignment.TopCenter, ContentAlignment.MiddleCenter, ContentAlignment.BottomCenter : Return VBRUN.AlignmentConstants.vbCenter
            Case Else : Return VBRUN.AlignmentConstants.vbLeftJustify
        End Select
    End Function
End Module

''' <summary>VB6 Label.</summary>
Public Class VB6Label
    Inherits Label
    Implements IVB6Component

    Private m_ToolTip As ToolTip
    Private m_BackStyle As VB6BackStyleConstants = VB6BackStyleConstants.Opaque
    Private m_OpaqueColor As Color = SystemColors.Control

    ''' <summary>VB6 DblClick.</summary>
    Public Event DblClick As EventHandler

    Public Sub New()
        MyBase.New()
        SetStyle(ControlStyles.SupportsTransparentBackColor, True)
    End Sub

    Public Property Caption As String
        Get
            Return Text
        End Get
        Set(ByVal value As String)
            Text = value
        End Set
    End Property

    Public Property Alignment As VBRUN.AlignmentConstants
        Get
            Return FromContentAlignment(TextAlign)
        End Get
        Set(ByVal value As VBRUN.AlignmentConstants)
            TextAlign = ToContentAlignment(value)
        End Set
    End Property

    Private m_Appearance As VB6AppearanceConstants = VB6AppearanceConstants.ThreeD
    ''' <summary>Flat or 3D; a 3D label with a border gets a sunken border.</summary>
    Public Property Appearance As VB6AppearanceConstants
        Get
            Return m_Appearance
        End Get
        Set(ByVal value As VB6AppearanceConstants)
            m_Appearance = value
            If MyBase.BorderStyle <> Windows.Forms.BorderStyle.None Then
                MyBase.BorderStyle = If(value = VB6AppearanceConstants.ThreeD, Windows.Forms.BorderStyle.Fixed3D, Windows.Forms.BorderStyle.FixedSingle)
            End If
        End Set
    End Property

    Public Shadows Property BorderStyle As VB6BorderStyleConstants
        Get
            Return If(MyBase.BorderStyle = Windows.Forms.BorderStyle.None, VB6BorderStyleConstants.vbBSNone, VB6BorderStyleConstants.vbFixedSingle)
        End Get
        Set(ByVal value As VB6BorderStyleConstants)
            If value = VB6BorderStyleConstants.vbBSNone Then
                MyBase.BorderStyle = Windows.Forms.BorderStyle.None
            ElseIf m_Appearance = VB6AppearanceConstants.ThreeD Then
                MyBase.BorderStyle = Windows.Forms.BorderStyle.Fixed3D
            Else
                MyBase.BorderStyle = Windows.Forms.BorderStyle.FixedSingle
            End If
        End Set
    End Property

    ''' <summary>Transparent shows the container through the label; Opaque paints BackColor.</summary>
    Public Property BackStyle As VB6BackStyleConstants
        Get
            Return m_BackStyle
        End Get
        Set(ByVal value As VB6BackStyleConstants)
            If value = m_BackStyle Then Return
            If value = VB6BackStyleConstants.Transparent Then
                m_OpaqueColor = BackColor
                m_BackStyle = value
                MyBase.BackColor = Color.Transparent
            Else
                m_BackStyle = value
                MyBase.BackColor = m_OpaqueColor
            End If
        End Set
    End Property

    ''' <summary>While transparent, a colour set is kept for when the label becomes opaque.</summary>
    Public Overrides Property BackColor As Color
        Get
            Return If(m_BackStyle = VB6BackStyleConstants.Transparent, m_OpaqueColor, MyBase.BackColor)
        End Get
        Set(ByVal value As Color)
            If m_BackStyle = VB6BackStyleConstants.Transparent Then
                m_OpaqueColor = value
            Else
                MyBase.BackColor = value
            End If
        End Set
    End Property

    ''' <summary>VB6 WordWrap: with AutoSize, grow downwards instead of sideways.</summary>
    Public Property WordWrap As Boolean
        Get
            Return MaximumSize.Width > 0
        End Get
        Set(ByVal value As Boolean)
            MaximumSize = If(value, New Size(MyBase.Width, 0), Size.Empty)
        End Set
    End Property

    Public Property ToolTipText As String
        Get
            Return GetToolTip(Me, m_ToolTip)
        End Get
        Set(ByVal value As String)
            SetToolTip(Me, m_ToolTip, value)
        End Set
    End Property

    Protected Overrides Sub OnDoubleClick(ByVal e As EventArgs)
        MyBase.OnDoubleClick(e)
        RaiseEvent DblClick(Me, e)
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso m_ToolTip IsNot Nothing Then m_ToolTip.Dispose()
        MyBase.Dispose(disposing)
    End Sub

#Region "VB6 members shared by every control (twips, Move, hWnd, Index, Font*)"
    ''' <summary>Left edge in twips.</summary>
    Public Shadows Property Left As Single
        Get
            ' The conversion is always from screen twips, whatever the ScaleMode of the container;
            ' in VB6 a control's Left, Top, Width, Height and Move use the units of its
            ' container's ScaleMode. The same holds for these members on every other control in
            ' this file.
            Return MyBase.Left * VB6Twips.PerPixelX
        End Get
        Set(ByVal value As Single)
            MyBase.Left = VB6Twips.ToPixelsX(value)
        End Set
    End Property

    ''' <summary>Top edge in twips.</summary>
    Public Shadows Property Top As Single
        Get
            Return MyBase.Top * VB6Twips.PerPixelY
        End Get
        Set(ByVal value As Single)
            MyBase.Top = VB6Twips.ToPixelsY(value)
        End Set
    End Property

    ''' <summary>Width in twips.</summary>
    Public Shadows Property Width As Single
        Get
            Return MyBase.Width * VB6Twips.PerPixelX
        End Get
        Set(ByVal value As Single)
            MyBase.Width = VB6Twips.ToPixelsX(value)
        End Set
    End Property

    ''' <summary>Height in twips.</summary>
    Public Shadows Property Height As Single
        Get
            Return MyBase.Height * VB6Twips.PerPixelY
        End Get
        Set(ByVal value As Single)
            MyBase.Height = VB6Twips.ToPixelsY(value)
        End Set
    End Property

    ''' <summary>VB6 Move in twips; omitted arguments keep their value.</summary>
    Public Shadows Sub Move(ByVal left As Single, Optional ByVal top As Object = Nothing, Optional ByVal width As Object = Nothing, Optional ByVal height As Object = Nothing)
        SetBounds(VB6Twips.ToPixelsX(left), If(top Is Nothing, MyBase.Top, VB6Twips.ToPixelsY(CSng(top))), If(width Is Nothing, MyBase.Width, VB6Twips.ToPixelsX(CSng(width))), If(height Is Nothing, MyBase.Height, VB6Twips.ToPixelsY(CSng(height))))
    End Sub

    ''' <summary>The window handle as a VB6 Long.</summary>
    Public ReadOnly Property hWnd As Integer
        Get
            Return VB6Twips.HandleToInt(Handle)
        End Get
    End Property

    ''' <summary>Index in its control array; -1 when not in one.</summary>
    Public Property Index As Short = -1

    ''' <summary>The VB6 name of the control.</summary>
    Public Property Name6 As String
        Get
            Return Name
        End Get
        Set(ByVal value As String)
            Name = value
        End Set
    End Property

    Private Property IVB6Component_Name As String Implements IVB6Component.Name
        Get
            Return Name
        End Get
        Set(ByVal value As String)
            Name = value
        End Set
    End Property

    Public Property FontBold As Boolean
        Get
            Return Font.Bold
        End Get
        Set(ByVal value As Boolean)
            Font = VB6Twips.ChangeFont(Font, FontStyle.Bold, value)
        End Set
    End Property

    Public Property FontItalic As Boolean
        Get
            Return Font.Italic
        End Get
        Set(ByVal value As Boolean)
            Font = VB6Twips.ChangeFont(Font, FontStyle.Italic, value)
        End Set
    End Property

    Public Property FontUnderline As Boolean
        Get
            Return Font.Underline
        End Get
        Set(ByVal value As Boolean)
            Font = VB6Twips.ChangeFont(Font, FontStyle.Underline, value)
        End Set
    End Property

    Public Property FontName As String
        Get
            Return Font.Name
        End Get
        Set(ByVal value As String)
            Font = New Font(value, Font.Size, Font.Style)
        End Set
    End Property

    Public Property FontSize As Single
        Get
            Return Font.SizeInPoints
        End Get
        Set(ByVal value As Single)
            Font = New Font(Font.FontFamily, value, Font.Style, GraphicsUnit.Point)
        End Set
    End Property
#End Region
End Class

''' <summary>VB6 TextBox.</summary>
Public Class VB6TextBox
    Inherits TextBox
    Implements IVB6Component

    Public Property Alignment As VBRUN.AlignmentConstants
        Get
            Select Case TextAlign
                Case HorizontalAlignment.Right : Return VBRUN.AlignmentConstants.vbRightJustify
                Case HorizontalAlignment.Center : Return VBRUN.AlignmentConstants.vbCenter
                Case Else : Return VBRUN.AlignmentConstants.vbLeftJustify
            End Select
        End Get
        Set(ByVal value As VBRUN.AlignmentConstants)
            Select Case value
                Case VBRUN.AlignmentConstants.vbRightJustify : TextAlign = HorizontalAlignment.Right
                Case VBRUN.AlignmentConstants.vbCenter : TextAlign = HorizontalAlignment.Center
                Case Else : TextAlign = HorizontalAlignment.Left
            End Select
        End Set
    End Property

    ''' <summary>
    ''' The setter works at any time in this stub, whereas in VB6 the ScrollBars property of a
    ''' TextBox is read-only at run time.
    ''' </summary>
    Public Shadows Property ScrollBars As VBRUN.ScrollBarConstants
        Get
            Return CType(CInt(MyBase.ScrollBars), VBRUN.ScrollBarConstants)
        End Get
        Set(ByVal value As VBRUN.ScrollBarConstants)
            ' The WinForms values are the VB6 ones: None 0, Horizontal 1, Vertical 2, Both 3.
            MyBase.ScrollBars = CType(CInt(value), Windows.Forms.ScrollBars)
            If value = VBRUN.ScrollBarConstants.vbHorizontal OrElse value = VBRUN.ScrollBarConstants.vbBoth Then WordWrap = False
        End Set
    End Property

    Public Property SelStart As Integer
        Get
            Return SelectionStart
        End Get
        Set(ByVal value As Integer)
            ' Assigning SelectionStart keeps the current selection length, while setting VB6
            ' SelStart collapses the selection to an insertion point with SelLength 0.
            SelectionStart = value
        End Set
    End Property

#Region "VB6 members shared by every control (twips, Move, hWnd, Index, Font*)"
    ''' <summary>Left edge in twips.</summary>
    Public Shadows Property Left As Single
        Get
            Return MyBase.Left * VB6Twips.PerPixelX
        End Get
        Set(ByVal value As Single)
            MyBase.Left = VB6Twips.ToPixelsX(value)
        End Set
    End Property

    ''' <summary>Top edge in twips.</summary>
    Public Shadows Property Top As Single
        Get
            Return MyBase.Top * VB6Twips.PerPixelY
        End Get
        Set(ByVal value As Single)
            MyBase.Top = VB6Twips.ToPixelsY(value)
        End Set
    End Property

    ''' <summary>Width in twips.</summary>
    Public Shadows Property Width As Single
        Get
            Return MyBase.Width * VB6Twips.PerPixelX
        End Get
        Set(ByVal value As Single)
            MyBase.Width = VB6Twips.ToPixelsX(value)
        End Set
    End Property

    ''' <summary>Height in twips.</summary>
    Public Shadows Property Height As Single
        Get
            Return MyBase.Height * VB6Twips.PerPixelY
        End Get
        Set(ByVal value As Single)
            MyBase.Height = VB6Twips.ToPixelsY(value)
        End Set
    End Property

    ''' <summary>VB6 Move in twips; omitted arguments keep their value.</summary>
    Public Shadows Sub Move(ByVal left As Single, Optional ByVal top As Object = Nothing, Optional ByVal width As Object = Nothing, Optional ByVal height As Object = Nothing)
        SetBounds(VB6Twips.ToPixelsX(left), If(top Is Nothing, MyBase.Top, VB6Twips.ToPixelsY(CSng(top))), If(width Is Nothing, MyBase.Width, VB6Twips.ToPixelsX(CSng(width))), If(height Is Nothing, MyBase.Height, VB6Twips.ToPixelsY(CSng(height))))
    End Sub

    ''' <summary>The window handle as a VB6 Long.</summary>
    Public ReadOnly Property hWnd As Integer
        Get
            Return VB6Twips.HandleToInt(Handle)
        End Get
    End Property

    ''' <summary>Index in its control array; -1 when not in one.</summary>
    Public Property Index As Short = -1

    ''' <summary>The VB6 name of the control.</summary>
    Public Property Name6 As String
        Get
            Return Name
        End Get
        Set(ByVal value As String)
            Name = value
        End Set
    End Property

    Private Property IVB6Component_Name As String Implements IVB6Component.Name
        Get
            Return Name
        End Get
        Set(ByVal value As String)
            Name = value
        End Set
    End Property

    Public Property FontBold As Boolean
        Get
            Return Font.Bold
        End Get
        Set(ByVal value As Boolean)
            Font = VB6Twips.ChangeFont(Font, FontStyle.Bold, value)
        End Set
    End Property

    Public Property FontItalic As Boolean
        Get
            Return Font.Italic
        End Get
        Set(ByVal value As Boolean)
            Font = VB6Twips.ChangeFont(Font, FontStyle.Italic, value)
        End Set
    End Property

    Public Property FontUnderline As Boolean
        Get
            Return Font.Underline
        End Get
        Set(ByVal value As Boolean)
            Font = VB6Twips.ChangeFont(Font, FontStyle.Underline, value)
        End Set
    End Property

    Public Property FontName As String
        Get
            Return Font.Name
        End Get
        Set(ByVal value As String)
            Font = New Font(value, Font.Size, Font.Style)
        End Set
    End Property

    Public Property FontSize As Single
        Get
            Return Font.SizeInPoints
        End Get
        Set(ByVal value As Single)
            Font = New Font(Font.FontFamily, value, Font.Style, GraphicsUnit.Point)
        End Set
    End Property
#End Region
End Class

''' <summary>VB6 CommandButton.</summary>
Public Class VB6CommandButton
    Inherits Button
    Implements IVB6Component

    Public Property Caption As String
        Get
            Return Text
        End Get
        Set(ByVal value As String)
            Text = value
        End Set
    End Property

#Region "VB6 members shared by every control (twips, Move, hWnd, Index, Font*)"
    ''' <summary>Left edge in twips.</summary>
    Public Shadows Property Left As Single
        Get
            Return MyBase.Left * VB6Twips.PerPixelX
        End Get
        Set(ByVal value As Single)
            MyBase.Left = VB6Twips.ToPixelsX(value)
        End Set
    End Property

    ''' <summary>Top edge in twips.</summary>
    Public Shadows Property Top As Single
        Get
            Return MyBase.Top * VB6Twips.PerPixelY
        End Get
        Set(ByVal value As Single)
            MyBase.Top = VB6Twips.ToPixelsY(value)
        End Set
    End Property

    ''' <summary>Width in twips.</summary>
    Public Shadows Property Width As Single
        Get
            Return MyBase.Width * VB6Twips.PerPixelX
        End Get
        Set(ByVal value As Single)
            MyBase.Width = VB6Twips.ToPixelsX(value)
        End Set
    End Property

    ''' <summary>Height in twips.</summary>
    Public Shadows Property Height As Single
        Get
            Return MyBase.Height * VB6Twips.PerPixelY
        End Get
        Set(ByVal value As Single)
            MyBase.Height = VB6Twips.ToPixelsY(value)
        End Set
    End Property

    ''' <summary>VB6 Move in twips; omitted arguments keep their value.</summary>
    Public Shadows Sub Move(ByVal left As Single, Optional ByVal top As Object = Nothing, Optional ByVal width As Object = Nothing, Optional ByVal height As Object = Nothing)
        SetBounds(VB6Twips.ToPixelsX(left), If(top Is Nothing, MyBase.Top, VB6Twips.ToPixelsY(CSng(top))), If(width Is Nothing, MyBase.Width, VB6Twips.ToPixelsX(CSng(width))), If(height Is Nothing, MyBase.Height, VB6Twips.ToPixelsY(CSng(height))))
    End Sub

    ''' <summary>The window handle as a VB6 Long.</summary>
    Public ReadOnly Property hWnd As Integer
        Get
            Return VB6Twips.HandleToInt(Handle)
        End Get
    End Property

    ''' <summary>Index in its control array; -1 when not in one.</summary>
    Public Property Index As Short = -1

    ''' <summary>The VB6 name of the control.</summary>
    Public Property Name6 As String
        Get
            Return Name
        End Get
        Set(ByVal value As String)
            Name = value
        End Set
    End Property

    Private Property IVB6Component_Name As String Implements IVB6Component.Name
        Get
            Return Name
        End Get
        Set(ByVal value As String)
            Name = value
        End Set
    End Property

    Public Property FontBold As Boolean
        Get
            Return Font.Bold
        End Get
        Set(ByVal value As Boolean)
            Font = VB6Twips.ChangeFont(Font, FontStyle.Bold, value)
        End Set
    End Property

    Public Property FontItalic As Boolean
        Get
            Return Font.Italic
        End Get
        Set(ByVal value As Boolean)
            Font = VB6Twips.ChangeFont(Font, FontStyle.Italic, value)
        End Set
    End Property

    Public Property FontUnderline As Boolean
        Get
            Return Font.Underline
        End Get
        Set(ByVal value As Boolean)
            Font = VB6Twips.ChangeFont(Font, FontStyle.Underline, value)
        End Set
    End Property

    Public Property FontName As String
        Get
            Return Font.Name
        End Get
        Set(ByVal value As String)
            Font = New Font(value, Font.Size, Font.Style)
        End Set
    End Property

    Public Property FontSize As Single
        Get
            Return Font.SizeInPoints
        End Get
        Set(ByVal value As Single)
            Font = New Font(Font.FontFamily, value, Font.Style, GraphicsUnit.Point)
        End Set
    End Property
#End Region
End Class

''' <summary>VB6 Frame.</summary>
Public Class VB6Frame
    Inherits GroupBox
    Implements IVB6Component

    Public Property Caption As String
        Get
            Return Text
        End Get
        Set(ByVal value As String)
            Text = value
        End Set
    End Property

#Region "VB6 members shared by every control (twips, Move, hWnd, Index, Font*)"
    ''' <summary>Left edge in twips.</summary>
    Public Shadows Property Left As Single
        Get
            Return MyBase.Left * VB6Twips.PerPixelX
        End Get
        Set(ByVal value As Single)
            MyBase.Left = VB6Twips.ToPixelsX(value)
        End Set
    End Property

    ''' <summary>Top edge in twips.</summary>
    Public Shadows Property Top As Single
        Get
            Return MyBase.Top * VB6Twips.PerPixelY
        End Get
        Set(ByVal value As Single)
            MyBase.Top = VB6Twips.ToPixelsY(value)
        End Set
    End Property

    ''' <summary>Width in twips.</summary>
    Public Shadows Property Width As Single
        Get
            Return MyBase.Width * VB6Twips.PerPixelX
        End Get
        Set(ByVal value As Single)
            MyBase.Width = VB6Twips.ToPixelsX(value)
        End Set
    End Property

    ''' <summary>Height in twips.</summary>
    Public Shadows Property Height As Single
        Get
            Return MyBase.Height * VB6Twips.PerPixelY
        End Get
        Set(ByVal value As Single)
            MyBase.Height = VB6Twips.ToPixelsY(value)
        End Set
    End Property

    ''' <summary>VB6 Move in twips; omitted arguments keep their value.</summary>
    Public Shadows Sub Move(ByVal left As Single, Optional ByVal top As Object = Nothing, Optional ByVal width As Object = Nothing, Optional ByVal height As Object = Nothing)
        SetBounds(VB6Twips.ToPixelsX(left), If(top Is Nothing, MyBase.Top, VB6Twips.ToPixelsY(CSng(top))), If(width Is Nothing, MyBase.Width, VB6Twips.ToPixelsX(CSng(width))), If(height Is Nothing, MyBase.Height, VB6Twips.ToPixelsY(CSng(height))))
    End Sub

    ''' <summary>The window handle as a VB6 Long.</summary>
    Public ReadOnly Property hWnd As Integer
        Get
            Return VB6Twips.HandleToInt(Handle)
        End Get
    End Property

    ''' <summary>Index in its control array; -1 when not in one.</summary>
    Public Property Index As Short = -1

    ''' <summary>The VB6 name of the control.</summary>
    Public Property Name6 As String
        Get
            Return Name
        End Get
        Set(ByVal value As String)
            Name = value
        End Set
    End Property

    Private Property IVB6Component_Name As String Implements IVB6Component.Name
        Get
            Return Name
        End Get
        Set(ByVal value As String)
            Name = value
        End Set
    End Property

    Public Property FontBold As Boolean
        Get
            Return Font.Bold
        End Get
        Set(ByVal value As Boolean)
            Font = VB6Twips.ChangeFont(Font, FontStyle.Bold, value)
        End Set
    End Property

    Public Property FontItalic As Boolean
        Get
            Return Font.Italic
        End Get
        Set(ByVal value As Boolean)
            Font = VB6Twips.ChangeFont(Font, FontStyle.Italic, value)
        End Set
    End Property

    Public Property FontUnderline As Boolean
        Get
            Return Font.Underline
        End Get
        Set(ByVal value As Boolean)
            Font = VB6Twips.ChangeFont(Font, FontStyle.Underline, value)
        End Set
    End Property

    Public Property FontName As String
        Get
            Return Font.Name
        End Get
        Set(ByVal value As String)
            Font = New Font(value, Font.Size, Font.Style)
        End Set
    End Property

    Public Property FontSize As Single
        Get
            Return Font.SizeInPoints
        End Get
        Set(ByVal value As Single)
            Font = New Font(Font.FontFamily, value, Font.Style, GraphicsUnit.Point)
        End Set
    End Property
#End Region
End Class

''' <summary>VB6 ComboBox.</summary>
Public Class VB6ComboBox
    Inherits ComboBox
    Implements IVB6Component

    ''' <summary>Adds an item at the end, or at index.</summary>
    Public Sub AddItem(ByVal item As Object, Optional ByVal index As Integer = -1)
        If index >= 0 Then
            Items.Insert(index, item)
        Else
            Items.Add(item)
        End If
    End Sub

    Public ReadOnly Property ListCount As Integer
        Get
            Return Items.Count
        End Get
    End Property

    Public Property ListIndex As Integer
        Get
            Return SelectedIndex
        End Get
        Set(ByVal value As Integer)
            ' An index outside -1 to ListCount - 1 makes SelectedIndex throw
            ' ArgumentOutOfRangeException here, where VB6 raises error 380 (Invalid property
            ' value).
            SelectedIndex = value
        End Set
    End Property

#Region "VB6 members shared by every control (twips, Move, hWnd, Index, Font*)"
    ''' <summary>Left edge in twips.</summary>
    Public Shadows Property Left As Single
        Get
            Return MyBase.Left * VB6Twips.PerPixelX
        End Get
        Set(ByVal value As Single)
            MyBase.Left = VB6Twips.ToPixelsX(value)
        End Set
    End Property

    ''' <summary>Top edge in twips.</summary>
    Public Shadows Property Top As Single
        Get
            Return MyBase.Top * VB6Twips.PerPixelY
        End Get
        Set(ByVal value As Single)
            MyBase.Top = VB6Twips.ToPixelsY(value)
        End Set
    End Property

    ''' <summary>Width in twips.</summary>
    Public Shadows Property Width As Single
        Get
            Return MyBase.Width * VB6Twips.PerPixelX
        End Get
        Set(ByVal value As Single)
            MyBase.Width = VB6Twips.ToPixelsX(value)
        End Set
    End Property

    ''' <summary>Height in twips.</summary>
    Public Shadows Property Height As Single
        Get
            Return MyBase.Height * VB6Twips.PerPixelY
        End Get
        Set(ByVal value As Single)
            MyBase.Height = VB6Twips.ToPixelsY(value)
        End Set
    End Property

    ''' <summary>VB6 Move in twips; omitted arguments keep their value.</summary>
    Public Shadows Sub Move(ByVal left As Single, Optional ByVal top As Object = Nothing, Optional ByVal width As Object = Nothing, Optional ByVal height As Object = Nothing)
        SetBounds(VB6Twips.ToPixelsX(left), If(top Is Nothing, MyBase.Top, VB6Twips.ToPixelsY(CSng(top))), If(width Is Nothing, MyBase.Width, VB6Twips.ToPixelsX(CSng(width))), If(height Is Nothing, MyBase.Height, VB6Twips.ToPixelsY(CSng(height))))
    End Sub

    ''' <summary>The window handle as a VB6 Long.</summary>
    Public ReadOnly Property hWnd As Integer
        Get
            Return VB6Twips.HandleToInt(Handle)
        End Get
    End Property

    ''' <summary>Index in its control array; -1 when not in one.</summary>
    Public Property Index As Short = -1

    ''' <summary>The VB6 name of the control.</summary>
    Public Property Name6 As String
        Get
            Return Name
        End Get
        Set(ByVal value As String)
            Name = value
        End Set
    End Property

    Private Property IVB6Component_Name As String Implements IVB6Component.Name
        Get
            Return Name
        End Get
        Set(ByVal value As String)
            Name = value
        End Set
    End Property

    Public Property FontBold As Boolean
        Get
            Return Font.Bold
        End Get
        Set(ByVal value As Boolean)
            Font = VB6Twips.ChangeFont(Font, FontStyle.Bold, value)
        End Set
    End Property

    Public Property FontItalic As Boolean
        Get
            Return Font.Italic
        End Get
        Set(ByVal value As Boolean)
            Font = VB6Twips.ChangeFont(Font, FontStyle.Italic, value)
        End Set
    End Property

    Public Property FontUnderline As Boolean
        Get
            Return Font.Underline
        End Get
        Set(ByVal value As Boolean)
            Font = VB6Twips.ChangeFont(Font, FontStyle.Underline, value)
        End Set
    End Property

    Public Property FontName As String
        Get
            Return Font.Name
        End Get
        Set(ByVal value As String)
            Font = New Font(value, Font.Size, Font.Style)
        End Set
    End Property

    Public Property FontSize As Single
        Get
            Return Font.SizeInPoints
        End Get
        Set(ByVal value As Single)
            Font = New Font(Font.FontFamily, value, Font.Style, GraphicsUnit.Point)
        End Set
    End Property
#End Region
End Class

''' <summary>VB6 OptionButton.</summary>
Public Class VB6OptionButton
    Inherits RadioButton
    Implements IVB6Component

    Public Property Caption As String
        Get
            Return Text
        End Get
        Set(ByVal value As String)
            Text = value
        End Set
    End Property

    Public Property Value As Boolean
        Get
            Return Checked
        End Get
        Set(ByVal value As Boolean)
            Checked = value
        End Set
    End Property

#Region "VB6 members shared by every control (twips, Move, hWnd, Index, Font*)"
    ''' <summary>Left edge in twips.</summary>
    Public Shadows Property Left As Single
        Get
            Return MyBase.Left * VB6Twips.PerPixelX
        End Get
        Set(ByVal value As Single)
            MyBase.Left = VB6Twips.ToPixelsX(value)
        End Set
    End Property

    ''' <summary>Top edge in twips.</summary>
    Public Shadows Property Top As Single
        Get
            Return MyBase.Top * VB6Twips.PerPixelY
        End Get
        Set(ByVal value As Single)
            MyBase.Top = VB6Twips.ToPixelsY(value)
        End Set
    End Property

    ''' <summary>Width in twips.</summary>
    Public Shadows Property Width As Single
        Get
            Return MyBase.Width * VB6Twips.PerPixelX
        End Get
        Set(ByVal value As Single)
            MyBase.Width = VB6Twips.ToPixelsX(value)
        End Set
    End Property

    ''' <summary>Height in twips.</summary>
    Public Shadows Property Height As Single
        Get
            Return MyBase.Height * VB6Twips.PerPixelY
        End Get
        Set(ByVal value As Single)
            MyBase.Height = VB6Twips.ToPixelsY(value)
        End Set
    End Property

    ''' <summary>VB6 Move in twips; omitted arguments keep their value.</summary>
    Public Shadows Sub Move(ByVal left As Single, Optional ByVal top As Object = Nothing, Optional ByVal width As Object = Nothing, Optional ByVal height As Object = Nothing)
        SetBounds(VB6Twips.ToPixelsX(left), If(top Is Nothing, MyBase.Top, VB6Twips.ToPixelsY(CSng(top))), If(width Is Nothing, MyBase.Width, VB6Twips.ToPixelsX(CSng(width))), If(height Is Nothing, MyBase.Height, VB6Twips.ToPixelsY(CSng(height))))
    End Sub

    ''' <summary>The window handle as a VB6 Long.</summary>
    Public ReadOnly Property hWnd As Integer
        Get
            Return VB6Twips.HandleToInt(Handle)
        End Get
    End Property

    ''' <summary>Index in its control array; -1 when not in one.</summary>
    Public Property Index As Short = -1

    ''' <summary>The VB6 name of the control.</summary>
    Public Property Name6 As String
        Get
            Return Name
        End Get
        Set(ByVal value As String)
            Name = value
        End Set
    End Property

    Private Property IVB6Component_Name As String Implements IVB6Component.Name
        Get
            Return Name
        End Get
        Set(ByVal value As String)
            Name = value
        End Set
    End Property

    Public Property FontBold As Boolean
        Get
            Return Font.Bold
        End Get
        Set(ByVal value As Boolean)
            Font = VB6Twips.ChangeFont(Font, FontStyle.Bold, value)
        End Set
    End Property

    Public Property FontItalic As Boolean
        Get
            Return Font.Italic
        End Get
        Set(ByVal value As Boolean)
            Font = VB6Twips.ChangeFont(Font, FontStyle.Italic, value)
        End Set
    End Property

    Public Property FontUnderline As Boolean
        Get
            Return Font.Underline
        End Get
        Set(ByVal value As Boolean)
            Font = VB6Twips.ChangeFont(Font, FontStyle.Underline, value)
        End Set
    End Property

    Public Property FontName As String
        Get
            Return Font.Name
        End Get
        Set(ByVal value As String)
            Font = New Font(value, Font.Size, Font.Style)
        End Set
    End Property

    Public Property FontSize As Single
        Get
            Return Font.SizeInPoints
        End Get
        Set(ByVal value As Single)
            Font = New Font(Font.FontFamily, value, Font.Style, GraphicsUnit.Point)
        End Set
    End Property
#End Region
End Class

''' <summary>VB6 PictureBox: a container that can be drawn on.</summary>
Public Class VB6PictureBox
    Inherits UserControl
    Implements IVB6Component, ISupportInitialize

    ''' <summary>Keeps what is drawn (double buffering).</summary>
    Public Property AutoRedraw As Boolean
        Get
            ' DoubleBuffered only removes flicker while painting and keeps no persistent image, so
            ' output drawn outside Paint is lost on the next repaint; VB6 AutoRedraw keeps such
            ' drawing in a persistent bitmap.
            Return DoubleBuffered
        End Get
        Set(ByVal value As Boolean)
            DoubleBuffered = value
        End Set
    End Property

    Public Shadows Property BorderStyle As VB6BorderStyleConstants
        Get
            Return If(MyBase.BorderStyle = Windows.Forms.BorderStyle.None, VB6BorderStyleConstants.vbBSNone, VB6BorderStyleConstants.vbFixedSingle)
        End Get
        Set(ByVal value As VB6BorderStyleConstants)
            MyBase.BorderStyle = If(value = VB6BorderStyleConstants.vbBSNone, Windows.Forms.BorderStyle.None, Windows.Forms.BorderStyle.Fixed3D)
        End Set
    End Property

    ''' <summary>Pen width in pixels for drawing.</summary>
    Public Property DrawWidth As Short = 1

    Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        SuspendLayout()
    End Sub

    Public Sub EndInit() Implements ISupportInitialize.EndInit
        ResumeLayout(False)
    End Sub

#Region "VB6 members shared by every control (twips, Move, hWnd, Index, Font*)"
    ''' <summary>Left edge in twips.</summary>
    Public Shadows Property Left As Single
        Get
            Return MyBase.Left * VB6Twips.PerPixelX
        End Get
        Set(ByVal value As Single)
            MyBase.Left = VB6Twips.ToPixelsX(value)
        End Set
    End Property

    ''' <summary>Top edge in twips.</summary>
    Public Shadows Property Top As Single
        Get
            Return MyBase.Top * VB6Twips.PerPixelY
        End Get
        Set(ByVal value As Single)
            MyBase.Top = VB6Twips.ToPixelsY(value)
        End Set
    End Property

    ''' <summary>Width in twips.</summary>
    Public Shadows Property Width As Single
        Get
            Return MyBase.Width * VB6Twips.PerPixelX
        End Get
        Set(ByVal value As Single)
            MyBase.Width = VB6Twips.ToPixelsX(value)
        End Set
    End Property

    ''' <summary>Height in twips.</summary>
    Public Shadows Property Height As Single
        Get
            Return MyBase.Height * VB6Twips.PerPixelY
        End Get
        Set(ByVal value As Single)
            MyBase.Height = VB6Twips.ToPixelsY(value)
        End Set
    End Property

    ''' <summary>VB6 Move in twips; omitted arguments keep their value.</summary>
    Public Shadows Sub Move(ByVal left As Single, Optional ByVal top As Object = Nothing, Optional ByVal width As Object = Nothing, Optional ByVal height As Object = Nothing)
        SetBounds(VB6Twips.ToPixelsX(left), If(top Is Nothing, MyBase.Top, VB6Twips.ToPixelsY(CSng(top))), If(width Is Nothing, MyBase.Width, VB6Twips.ToPixelsX(CSng(width))), If(height Is Nothing, MyBase.Height, VB6Twips.ToPixelsY(CSng(height))))
    End Sub

    ''' <summary>The window handle as a VB6 Long.</summary>
    Public ReadOnly Property hWnd As Integer
        Get
            Return VB6Twips.HandleToInt(Handle)
        End Get
    End Property

    ''' <summary>Index in its control array; -1 when not in one.</summary>
    Public Property Index As Short = -1

    ''' <summary>The VB6 name of the control.</summary>
    Public Property Name6 As String
        Get
            Return Name
        End Get
        Set(ByVal value As String)
            Name = value
        End Set
    End Property

    Private Property IVB6Component_Name As String Implements IVB6Component.Name
        Get
            Return Name
        End Get
        Set(ByVal value As String)
            Name = value
        End Set
    End Property

    Public Property FontBold As Boolean
        Get
            Return Font.Bold
        End Get
        Set(ByVal value As Boolean)
            Font = VB6Twips.ChangeFont(Font, FontStyle.Bold, value)
        End Set
    End Property

    Public Property FontItalic As Boolean
        Get
            Return Font.Italic
        End Get
        Set(ByVal value As Boolean)
            Font = VB6Twips.ChangeFont(Font, FontStyle.Italic, value)
        End Set
    End Property

    Public Property FontUnderline As Boolean
        Get
            Return Font.Underline
        End Get
        Set(ByVal value As Boolean)
            Font = VB6Twips.ChangeFont(Font, FontStyle.Underline, value)
        End Set
    End Property

    Public Property FontName As String
        Get
            Return Font.Name
        End Get
        Set(ByVal value As String)
            Font = New Font(value, Font.Size, Font.Style)
        End Set
    End Property

    Public Property FontSize As Single
        Get
            Return Font.SizeInPoints
        End Get
        Set(ByVal value As Single)
            Font = New Font(Font.FontFamily, value, Font.Style, GraphicsUnit.Point)
        End Set
    End Property
#End Region
End Class

''' <summary>VB6 Image.</summary>
Public Class VB6Image
    Inherits PictureBox
    Implements IVB6Component

    Private m_Stretch As Boolean

    Public Property Picture As Image
        Get
            Return Image
        End Get
        Set(ByVal value As Image)
            Image = value
            If Not m_Stretch AndAlso value IsNot Nothing Then MyBase.Size = value.Size
        End Set
    End Property

    ''' <summary>True stretches the picture to the control; False sizes the control to the picture.</summary>
    Public Property Stretch As Boolean
        Get
            Return m_Stretch
        End Get
        Set(ByVal value As Boolean)
            m_Stretch = value
            SizeMode = If(value, PictureBoxSizeMode.StretchImage, PictureBoxSizeMode.Normal)
            If Not value AndAlso Image IsNot Nothing Then MyBase.Size = Image.Size
        End Set
    End Property

#Region "VB6 members shared by every control (twips, Move, hWnd, Index, Font*)"
    ''' <summary>Left edge in twips.</summary>
    Public Shadows Property Left As Single
        Get
            Return MyBase.Left * VB6Twips.PerPixelX
        End Get
        Set(ByVal value As Single)
            MyBase.Left = VB6Twips.ToPixelsX(value)
        End Set
    End Property

    ''' <summary>Top edge in twips.</summary>
    Public Shadows Property Top As Single
        Get
            Return MyBase.Top * VB6Twips.PerPixelY
        End Get
        Set(ByVal value As Single)
            MyBase.Top = VB6Twips.ToPixelsY(value)
        End Set
    End Property

    ''' <summary>Width in twips.</summary>
    Public Shadows Property Width As Single
        Get
            Return MyBase.Width * VB6Twips.PerPixelX
        End Get
        Set(ByVal value As Single)
            MyBase.Width = VB6Twips.ToPixelsX(value)
        End Set
    End Property

    ''' <summary>Height in twips.</summary>
    Public Shadows Property Height As Single
        Get
            Return MyBase.Height * VB6Twips.PerPixelY
        End Get
        Set(ByVal value As Single)
            MyBase.Height = VB6Twips.ToPixelsY(value)
        End Set
    End Property

    ''' <summary>VB6 Move in twips; omitted arguments keep their value.</summary>
    Public Shadows Sub Move(ByVal left As Single, Optional ByVal top As Object = Nothing, Optional ByVal width As Object = Nothing, Optional ByVal height As Object = Nothing)
        SetBounds(VB6Twips.ToPixelsX(left), If(top Is Nothing, MyBase.Top, VB6Twips.ToPixelsY(CSng(top))), If(width Is Nothing, MyBase.Width, VB6Twips.ToPixelsX(CSng(width))), If(height Is Nothing, MyBase.Height, VB6Twips.ToPixelsY(CSng(height))))
    End Sub

    ''' <summary>The window handle as a VB6 Long.</summary>
    Public ReadOnly Property hWnd As Integer
        Get
            Return VB6Twips.HandleToInt(Handle)
        End Get
    End Property

    ''' <summary>Index in its control array; -1 when not in one.</summary>
    Public Property Index As Short = -1

    ''' <summary>The VB6 name of the control.</summary>
    Public Property Name6 As String
        Get
            Return Name
        End Get
        Set(ByVal value As String)
            Name = value
        End Set
    End Property

    Private Property IVB6Component_Name As String Implements IVB6Component.Name
        Get
            Return Name
        End Get
        Set(ByVal value As String)
            Name = value
        End Set
    End Property

    Public Property FontBold As Boolean
        Get
            Return Font.Bold
        End Get
        Set(ByVal value As Boolean)
            Font = VB6Twips.ChangeFont(Font, FontStyle.Bold, value)
        End Set
    End Property

    Public Property FontItalic As Boolean
        Get
            Return Font.Italic
        End Get
        Set(ByVal value As Boolean)
            Font = VB6Twips.ChangeFont(Font, FontStyle.Italic, value)
        End Set
    End Property

    Public Property FontUnderline As Boolean
        Get
            Return Font.Underline
        End Get
        Set(ByVal value As Boolean)
            Font = VB6Twips.ChangeFont(Font, FontStyle.Underline, value)
        End Set
    End Property

    Public Property FontName As String
        Get
            Return Font.Name
        End Get
        Set(ByVal value As String)
            Font = New Font(value, Font.Size, Font.Style)
        End Set
    End Property

    Public Property FontSize As Single
        Get
            Return Font.SizeInPoints
        End Get
        Set(ByVal value As Single)
            Font = New Font(Font.FontFamily, value, Font.Style, GraphicsUnit.Point)
        End Set
    End Property
#End Region
End Class

''' <summary>VB6 ProgressBar (Min/Max as Single).</summary>
Public Class VB6ProgressBar
    Inherits ProgressBar
    Implements IVB6Component

    Public Property Min As Single
        Get
            Return Minimum
        End Get
        Set(ByVal value As Single)
            ' CInt rounds to a whole number (0.5 gives 0, 1.5 gives 2), so fractional Min and Max
            ' values are lost here, whereas the VB6 ProgressBar keeps them as Single.
            Minimum = CInt(value)
        End Set
    End Property

    Public Property Max As Single
        Get
            Return Maximum
        End Get
        Set(ByVal value As Single)
            Maximum = CInt(value)
        End Set
    End Property

#Region "VB6 members shared by every control (twips, Move, hWnd, Index, Font*)"
    ''' <summary>Left edge in twips.</summary>
    Public Shadows Property Left As Single
        Get
            Return MyBase.Left * VB6Twips.PerPixelX
        End Get
        Set(ByVal value As Single)
            MyBase.Left = VB6Twips.ToPixelsX(value)
        End Set
    End Property

    ''' <summary>Top edge in twips.</summary>
    Public Shadows Property Top As Single
        Get
            Return MyBase.Top * VB6Twips.PerPixelY
        End Get
        Set(ByVal value As Single)
            MyBase.Top = VB6Twips.ToPixelsY(value)
        End Set
    End Property

    ''' <summary>Width in twips.</summary>
    Public Shadows Property Width As Single
        Get
            Return MyBase.Width * VB6Twips.PerPixelX
        End Get
        Set(ByVal value As Single)
            MyBase.Width = VB6Twips.ToPixelsX(value)
        End Set
    End Property

    ''' <summary>Height in twips.</summary>
    Public Shadows Property Height As Single
        Get
            Return MyBase.Height * VB6Twips.PerPixelY
        End Get
        Set(ByVal value As Single)
            MyBase.Height = VB6Twips.ToPixelsY(value)
        End Set
    End Property

    ''' <summary>VB6 Move in twips; omitted arguments keep their value.</summary>
    Public Shadows Sub Move(ByVal left As Single, Optional ByVal top As Object = Nothing, Optional ByVal width As Object = Nothing, Optional ByVal height As Object = Nothing)
        SetBounds(VB6Twips.ToPixelsX(left), If(top Is Nothing, MyBase.Top, VB6Twips.ToPixelsY(CSng(top))), If(width Is Nothing, MyBase.Width, VB6Twips.ToPixelsX(CSng(width))), If(height Is Nothing, MyBase.Height, VB6Twips.ToPixelsY(CSng(height))))
    End Sub

    ''' <summary>The window handle as a VB6 Long.</summary>
    Public ReadOnly Property hWnd As Integer
        Get
            Return VB6Twips.HandleToInt(Handle)
        End Get
    End Property

    ''' <summary>Index in its control array; -1 when not in one.</summary>
    Public Property Index As Short = -1

    ''' <summary>The VB6 name of the control.</summary>
    Public Property Name6 As String
        Get
            Return Name
        End Get
        Set(ByVal value As String)
            Name = value
        End Set
    End Property

    Private Property IVB6Component_Name As String Implements IVB6Component.Name
        Get
            Return Name
        End Get
        Set(ByVal value As String)
            Name = value
        End Set
    End Property

    Public Property FontBold As Boolean
        Get
            Return Font.Bold
        End Get
        Set(ByVal value As Boolean)
            Font = VB6Twips.ChangeFont(Font, FontStyle.Bold, value)
        End Set
    End Property

    Public Property FontItalic As Boolean
        Get
            Return Font.Italic
        End Get
        Set(ByVal value As Boolean)
            Font = VB6Twips.ChangeFont(Font, FontStyle.Italic, value)
        End Set
    End Property

    Public Property FontUnderline As Boolean
        Get
            Return Font.Underline
        End Get
        Set(ByVal value As Boolean)
            Font = VB6Twips.ChangeFont(Font, FontStyle.Underline, value)
        End Set
    End Property

    Public Property FontName As String
        Get
            Return Font.Name
        End Get
        Set(ByVal value As String)
            Font = New Font(value, Font.Size, Font.Style)
        End Set
    End Property

    Public Property FontSize As Single
        Get
            Return Font.SizeInPoints
        End Get
        Set(ByVal value As Single)
            Font = New Font(Font.FontFamily, value, Font.Style, GraphicsUnit.Point)
        End Set
    End Property
#End Region
End Class

''' <summary>VB6 Timer: raises Timer every Interval milliseconds while Enabled (Interval 0 = never).</summary>
Public Class VB6Timer
    Inherits Component
    Implements IVB6Component

    Private WithEvents m_Timer As New Timer()
    Private m_Enabled As Boolean = True
    Private m_Interval As Integer

    Public Event Timer As EventHandler

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal container As IContainer)
        Me.New()
        If container IsNot Nothing Then container.Add(Me)
    End Sub

    Public Property Name As String Implements IVB6Component.Name

    Public Property Name6 As String
        Get
            Return Name
        End Get
        Set(ByVal value As String)
            Name = value
        End Set
    End Property

    ''' <summary>The form or user control that owns the timer.</summary>
    Public Property ParentForm As Object

    Public Property Interval As Integer
        Get
            Return m_Interval
        End Get
        Set(ByVal value As Integer)
            If value < 0 OrElse value > 65535 Then Err.Raise(380, , "Invalid property value")
            m_Interval = value
            Apply()
        End Set
    End Property

    Public Property Enabled As Boolean
        Get
            Return m_Enabled
        End Get
        Set(ByVal value As Boolean)
            m_Enabled = value
            Apply()
        End Set
    End Property

    Private Sub Apply()
        m_Timer.Stop()
        If m_Enabled AndAlso m_Interval > 0 Then
            m_Timer.Interval = m_Interval
            m_Timer.Start()
        End If
    End Sub

    Private Sub m_Timer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles m_Timer.Tick
        RaiseEvent Timer(Me, EventArgs.Empty)
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then m_Timer.Dispose()
        MyBase.Dispose(disposing)
    End Sub
End Class
