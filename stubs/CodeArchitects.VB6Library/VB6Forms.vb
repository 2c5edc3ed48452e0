' Stand-in for the VB6 migration support library CodeArchitects.VB6Library (not available here).
' Base classes of migrated forms and user controls on top of Windows Forms, with the VB6 members
' src/ overrides or calls (twips coordinates, Caption, Show/Load/Unload, VB6 life-cycle hooks).
Option Strict Off
Option Explicit On

Imports System.ComponentModel

''' <summary>A migrated VB6 form.</summary>
Public Class VB6Form
    Inherits Form
    Implements IVB6Component

    Private m_ObjectIsInitializing As Boolean
    Private m_Loaded As Boolean
    Private m_Unloading As Boolean
    Private ReadOnly m_ToolTip As New ToolTip()

    ''' <summary>VB6 Unload event; a handler setting Cancel to non-zero keeps the form.</summary>
    Public Event Unload(ByRef Cancel As Short)

    ''' <summary>The parameterless constructor of a form; it does not call InitializeComponents.</summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>Builds the form's controls; the derived form calls it from its constructor.</summary>
    Protected Overridable Sub InitializeComponents()
    End Sub

    ''' <summary>True while the designer code builds the form.</summary>
    Public Property ObjectIsInitializing As Boolean
        Get
            Return m_ObjectIsInitializing
        End Get
        Set(ByVal value As Boolean)
            m_ObjectIsInitializing = value
        End Set
    End Property

    ''' <summary>The form's tool tip provider (used by the designer code as ToolTip1).</summary>
    Public ReadOnly Property ToolTip1 As ToolTip
        Get
            Return m_ToolTip
        End Get
    End Property

    Public Property Caption As String
        Get
            Return Text
        End Get
        Set(ByVal value As String)
            Text = value
        End Set
    End Property

    ''' <summary>VB6 BorderStyle, mapped to FormBorderStyle.</summary>
    Public Property BorderStyle As VBRUN.FormBorderStyleConstants
        Get
            Select Case FormBorderStyle
                Case FormBorderStyle.None : Return VBRUN.FormBorderStyleConstants.vbBSNone
                Case FormBorderStyle.FixedSingle, FormBorderStyle.Fixed3D : Return VBRUN.FormBorderStyleConstants.vbFixedSingle
                Case FormBorderStyle.FixedDialog : Return VBRUN.FormBorderStyleConstants.vbFixedDouble
                Case FormBorderStyle.FixedToolWindow : Return VBRUN.FormBorderStyleConstants.vbFixedToolWindow
                Case FormBorderStyle.SizableToolWindow : Return VBRUN.FormBorderStyleConstants.vbSizableToolWindow
                Case Else : Return VBRUN.FormBorderStyleConstants.vbSizable
            End Select
        End Get
        Set(ByVal value As VBRUN.FormBorderStyleConstants)
            Select Case value
                Case VBRUN.FormBorderStyleConstants.vbBSNone : FormBorderStyle = FormBorderStyle.None
                Case VBRUN.FormBorderStyleConstants.vbFixedSingle : FormBorderStyle = FormBorderStyle.FixedSingle
                Case VBRUN.FormBorderStyleConstants.vbFixedDouble : FormBorderStyle = FormBorderStyle.FixedDialog
                Case VBRUN.FormBorderStyleConstants.vbFixedToolWindow : FormBorderStyle = FormBorderStyle.FixedToolWindow
                Case VBRUN.FormBorderStyleConstants.vbSizableToolWindow : FormBorderStyle = FormBorderStyle.SizableToolWindow
                Case Else : FormBorderStyle = FormBorderStyle.Sizable
            End Select
        End Set
    End Property

    Public Property MaxButton As Boolean
        Get
            Return MaximizeBox
        End Get
        Set(ByVal value As Boolean)
            MaximizeBox = value
        End Set
    End Property

    Public Property MinButton As Boolean
        Get
            Return MinimizeBox
        End Get
        Set(ByVal value As Boolean)
            MinimizeBox = value
        End Set
    End Property

    Public Property StartUpPosition As VBRUN.StartUpPositionConstants
        Get
            Select Case StartPosition
                Case FormStartPosition.Manual : Return VBRUN.StartUpPositionConstants.vbStartUpManual
                Case FormStartPosition.CenterParent : Return VBRUN.StartUpPositionConstants.vbStartUpOwner
                Case FormStartPosition.CenterScreen : Return VBRUN.StartUpPositionConstants.vbStartUpScreen
                Case Else : Return VBRUN.StartUpPositionConstants.vbStartUpWindowsDefault
            End Select
        End Get
        Set(ByVal value As VBRUN.StartUpPositionConstants)
            Select Case value
                Case VBRUN.StartUpPositionConstants.vbStartUpManual : StartPosition = FormStartPosition.Manual
                Case VBRUN.StartUpPositionConstants.vbStartUpOwner : StartPosition = FormStartPosition.CenterParent
                Case VBRUN.StartUpPositionConstants.vbStartUpScreen : StartPosition = FormStartPosition.CenterScreen
                Case Else : StartPosition = FormStartPosition.WindowsDefaultLocation
            End Select
        End Set
    End Property

    ''' <summary>Client width in twips (ScaleMode is always twips).</summary>
    Public ReadOnly Property ScaleWidth As Single
        Get
            Return ClientSize.Width * VB6Twips.PerPixelX
        End Get
    End Property

    ''' <summary>Client height in twips.</summary>
    Public ReadOnly Property ScaleHeight As Single
        Get
            Return ClientSize.Height * VB6Twips.PerPixelY
        End Get
    End Property

    ''' <summary>1 = vbTwips.</summary>
    Public ReadOnly Property ScaleMode As Short
        Get
            Return 1
        End Get
    End Property

    ''' <summary>VB6 Picture: the background image.</summary>
    Public Property Picture As Image
        Get
            Return BackgroundImage
        End Get
        Set(ByVal value As Image)
            BackgroundImage = value
            BackgroundImageLayout = ImageLayout.None
        End Set
    End Property

    ''' <summary>VB6 ActiveControl: the focused control, typed Object for late-bound VB6 members.</summary>
    Public Shadows ReadOnly Property ActiveControl As Object
        Get
            Dim c As Control = MyBase.ActiveControl
            Do While TypeOf c Is ContainerControl AndAlso DirectCast(c, ContainerControl).ActiveControl IsNot Nothing
                c = DirectCast(c, ContainerControl).ActiveControl
            Loop
            Return c
        End Get
    End Property

    ''' <summary>VB6 Controls: every control on the form, nested ones included, from index 0.</summary>
    Public ReadOnly Property Controls6 As ArrayList
        Get
            Dim list As New ArrayList
            AddControls(Me, list)
            Return list
        End Get
    End Property

    Private Shared Sub AddControls(ByVal parent As Control, ByVal list As ArrayList)
        For Each c As Control In parent.Controls
            list.Add(c)
            AddControls(c, list)
        Next
    End Sub

    ''' <summary>VB6 SetFocus: activates the form.</summary>
    Public Sub SetFocus()
        Activate()
        Focus()
    End Sub

    ''' <summary>VB6 PrintForm: prints an image of the client area on the default printer.</summary>
    Public Sub PrintForm()
        Dim bmp As New Bitmap(ClientSize.Width, ClientSize.Height)
        DrawToBitmap(bmp, New Rectangle(Point.Empty, ClientSize))
        Using doc As New Drawing.Printing.PrintDocument()
            AddHandler doc.PrintPage, Sub(s As Object, e As Drawing.Printing.PrintPageEventArgs) e.Graphics.DrawImage(bmp, e.MarginBounds.Location)
            doc.Print()
        End Using
        bmp.Dispose()
    End Sub

    ''' <summary>VB6 Show: 1 (vbModal) shows the form modally, 0 modeless.</summary>
    Public Shadows Sub Show(Optional ByVal modal As Object = 0, Optional ByVal owner As Object = Nothing)
        Dim ownerWindow As IWin32Window = TryCast(owner, IWin32Window)
        If CInt(If(modal, 0)) <> 0 Then
            If Visible Then Visible = False
            Try
                ShowDialog(ownerWindow)
            Finally
                If DisposeAfterDialog AndAlso Not IsDisposed Then
                    Dispose()
                    VB6Methods.ResetDefaultInstance(Me)
                End If
            End Try
        ElseIf ownerWindow IsNot Nothing Then
            MyBase.Show(ownerWindow)
        Else
            MyBase.Show()
        End If
    End Sub

    ''' <summary>Set by Unload6 on a modal form, which is disposed when its dialog ends.</summary>
    Friend Property DisposeAfterDialog As Boolean

    ''' <summary>VB6 Load: creates the window and raises Load once, without showing the form.</summary>
    Friend Sub LoadVB6()
        If Not IsHandleCreated Then CreateHandle()
        If Not m_Loaded Then OnLoad(EventArgs.Empty)
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        If m_Loaded Then Return
        m_Loaded = True
        MyBase.OnLoad(e)
    End Sub

    ''' <summary>Raises Unload; False when a handler cancelled it.</summary>
    Friend Function UnloadVB6() As Boolean
        If m_Unloading Then Return True
        Dim cancel As Short = 0
        RaiseEvent Unload(cancel)
        If cancel <> 0 Then Return False
        m_Unloading = True
        Return True
    End Function

    ''' <summary>Mono's ShowDialog disables every open form, this one too when VB6 Load opened it
    ''' before Show vbModal: a modal form enables itself again when it comes up.</summary>
    Protected Overrides Sub OnShown(ByVal e As EventArgs)
        If Modal AndAlso Not Enabled Then Enabled = True
        MyBase.OnShown(e)
    End Sub

    Protected Overrides Sub OnFormClosing(ByVal e As FormClosingEventArgs)
        If Not m_Unloading Then
            Dim cancel As Short = 0
            RaiseEvent Unload(cancel)
            If cancel <> 0 Then
                e.Cancel = True
                Return
            End If
            m_Unloading = True
        End If
        MyBase.OnFormClosing(e)
        If e.Cancel Then m_Unloading = False
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then m_ToolTip.Dispose()
        MyBase.Dispose(disposing)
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

''' <summary>A migrated VB6 MDI form.</summary>
Public Class VB6MdiForm
    Inherits VB6Form

    Public Sub New()
        MyBase.New()
        IsMdiContainer = True
    End Sub
End Class

''' <summary>VB6 PropertyBag: the persisted properties of a user control.</summary>
Public Class VB6PropertyBag
    Private ReadOnly m_Values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

    Public Function ReadProperty(ByVal name As String, Optional ByVal defaultValue As Object = Nothing) As Object
        Dim v As Object = Nothing
        If m_Values.TryGetValue(name, v) Then Return v
        Return defaultValue
    End Function

    ''' <summary>Stores a value; a value equal to the default is not persisted (VB6).</summary>
    Public Sub WriteProperty(ByVal name As String, ByVal value As Object, Optional ByVal defaultValue As Object = Nothing)
        If defaultValue IsNot Nothing AndAlso Object.Equals(value, defaultValue) Then
            m_Values.Remove(name)
        Else
            m_Values(name) = value
        End If
    End Sub

    Friend ReadOnly Property IsEmpty As Boolean
        Get
            Return m_Values.Count = 0
        End Get
    End Property
End Class

''' <summary>VB6 Ambient object of a user control.</summary>
Public Class VB6AmbientProperties
    Private ReadOnly m_Owner As VB6UserControl

    Friend Sub New(ByVal owner As VB6UserControl)
        m_Owner = owner
    End Sub

    ''' <summary>True at run time, False in a designer.</summary>
    Public ReadOnly Property UserMode As Boolean
        Get
            Return Not m_Owner.IsInDesignMode
        End Get
    End Property
End Class

''' <summary>
''' A migrated VB6 user control. The VB6 life-cycle hooks are called when VB6 would call them:
''' UserControl_Initialize_VB6 once the control is built, InitProperties/ReadProperties when it
''' is first sited on a parent, Terminate_VB6 when it is disposed.
''' Building: if the derived constructor calls InitializeComponents (which sets ObjectIsInitializing
''' True and back to False), Initialize runs at its end. If only the designer's InitializeComponent
''' ran (the compiler-made constructor of a DesignerGenerated class), the control arrays it would
''' have built are assembled from the fields named &lt;Array&gt;_NNN, so no child is created twice,
''' and then Initialize runs; this happens at the first layout (the designer ends with PerformLayout)
''' or at the latest when the control is created or sited.
''' </summary>
Public Class VB6UserControl
    Inherits UserControl
    Implements IVB6Component

    Private m_ObjectIsInitializing As Boolean
    Private m_Initialized As Boolean
    Private m_Sited As Boolean
    Private m_Terminated As Boolean
    Private ReadOnly m_BaseReady As Boolean
    Private m_Ambient As VB6AmbientProperties
    Private ReadOnly m_PropBag As New VB6PropertyBag()

    Public Sub New()
        MyBase.New()
        m_BaseReady = True
    End Sub

    Protected Overridable Sub InitializeComponents()
    End Sub

    Protected Overridable Sub UserControl_Initialize_VB6()
    End Sub

    Protected Overridable Sub UserControl_InitProperties()
    End Sub

    Protected Overridable Sub UserControl_ReadProperties(ByRef PropBag As VB6PropertyBag)
    End Sub

    Protected Overridable Sub UserControl_WriteProperties(ByRef PropBag As VB6PropertyBag)
    End Sub

    Protected Overridable Sub UserControl_Terminate_VB6()
    End Sub

    ''' <summary>True while InitializeComponents builds the control; its end runs Initialize.</summary>
    Public Property ObjectIsInitializing As Boolean
        Get
            Return m_ObjectIsInitializing
        End Get
        Set(ByVal value As Boolean)
            Dim wasOn As Boolean = m_ObjectIsInitializing
            m_ObjectIsInitializing = value
            If wasOn AndAlso Not value Then EnsureInitialized()
        End Set
    End Property

    Friend ReadOnly Property IsInDesignMode As Boolean
        Get
            Return DesignMode OrElse LicenseManager.UsageMode = LicenseUsageMode.Designtime
        End Get
    End Property

    Public ReadOnly Property Ambient As VB6AmbientProperties
        Get
            If m_Ambient Is Nothing Then m_Ambient = New VB6AmbientProperties(Me)
            Return m_Ambient
        End Get
    End Property

    ''' <summary>The control as its host sees it (Name, ...).</summary>
    Public ReadOnly Property Extender As Object
        Get
            Return Me
        End Get
    End Property

    Private m_InvisibleAtRuntime As Boolean
    ''' <summary>True hides the control at run time.</summary>
    Public Property InvisibleAtRuntime As Boolean
        Get
            Return m_InvisibleAtRuntime
        End Get
        Set(ByVal value As Boolean)
            m_InvisibleAtRuntime = value
            If value AndAlso Not IsInDesignMode Then Visible = False
        End Set
    End Property

    Public Property Picture As Image
        Get
            Return BackgroundImage
        End Get
        Set(ByVal value As Image)
            BackgroundImage = value
        End Set
    End Property

    Public Property WidthTwips As Single
        Get
            Return MyBase.Width * VB6Twips.PerPixelX
        End Get
        Set(ByVal value As Single)
            MyBase.Width = VB6Twips.ToPixelsX(value)
        End Set
    End Property

    Public Property HeightTwips As Single
        Get
            Return MyBase.Height * VB6Twips.PerPixelY
        End Get
        Set(ByVal value As Single)
            MyBase.Height = VB6Twips.ToPixelsY(value)
        End Set
    End Property

    ''' <summary>The window handle as a VB6 Long.</summary>
    Public ReadOnly Property hWnd As Integer
        Get
            Return VB6Twips.HandleToInt(Handle)
        End Get
    End Property

    Private Property IVB6Component_Name As String Implements IVB6Component.Name
        Get
            Return Name
        End Get
        Set(ByVal value As String)
            Name = value
        End Set
    End Property

    ''' <summary>Runs the VB6 Initialize event once, after the control is built.</summary>
    Private Sub EnsureInitialized()
        If m_Initialized OrElse Not m_BaseReady OrElse m_ObjectIsInitializing Then Return
        m_Initialized = True
        UserControl_Initialize_VB6()
    End Sub

    Protected Overrides Sub OnCreateControl()
        EnsureInitialized()
        MyBase.OnCreateControl()
    End Sub

    ''' <summary>First siting: InitProperties for a new instance, else ReadProperties.</summary>
    Protected Overrides Sub OnParentChanged(ByVal e As EventArgs)
        MyBase.OnParentChanged(e)
        If Parent Is Nothing OrElse m_Sited Then Return
        EnsureInitialized()
        m_Sited = True
        If m_PropBag.IsEmpty Then
            UserControl_InitProperties()
        Else
            Dim bag As VB6PropertyBag = m_PropBag
            UserControl_ReadProperties(bag)
        End If
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not m_Terminated Then
            m_Terminated = True
            If m_Initialized Then UserControl_Terminate_VB6()
        End If
        MyBase.Dispose(disposing)
    End Sub
End Class
