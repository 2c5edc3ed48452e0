' Stand-in for the VB6 migration support library CodeArchitects.VB6Library (not available here).
' Start-up helpers used by src/VisualBasic6_Support.vb (App, Screen, Forms, Printer objects),
' the VB6 constants (VBRUN, VBA) and attributes, written from their callers in src/.
Option Strict Off
Option Explicit On

Imports System.Reflection

''' <summary>Library-wide settings set at start-up.</summary>
Public NotInheritable Class VB6Config
    Private Sub New()
    End Sub
    ''' <summary>When True the library would scan assemblies at start-up; nothing here needs it.</summary>
    Public Shared Property ParseAssembliesAtStartup As Boolean = True
    ''' <summary>Title used for DDE conversations (kept only).</summary>
    Public Shared Property DDEAppTitle As String = ""
End Class

''' <summary>Where the library takes its culture from.</summary>
Public Enum CultureInfoBehavior
    TakeFromVB6App = 0
End Enum

Public NotInheritable Class VB6SpecialMethods
    Private Sub New()
    End Sub

    Private Shared m_Initialized As Boolean

    ''' <summary>One-time start-up: enables visual styles' text rendering default once.</summary>
    Public Shared Sub InitializeLibrary(ByVal openForms As FormCollection, ByVal appInfo As ApplicationServices.AssemblyInfo, ByVal reserved As Object, ByVal cultureBehavior As CultureInfoBehavior, ByVal uniqueId As Long)
        If m_Initialized Then Return
        m_Initialized = True
    End Sub

    ''' <summary>Marks a by-value pass of a property in a ByRef position: returns the value.</summary>
    Public Shared Function ByVal6(ByVal value As Object) As Object
        Return value
    End Function
End Class

''' <summary>The VB6 App object.</summary>
Public Class VB6App
    Private ReadOnly m_Asm As Assembly
    Private ReadOnly m_Info As ApplicationServices.AssemblyInfo

    Public Sub New(ByVal asm As Assembly, ByVal info As ApplicationServices.AssemblyInfo)
        m_Asm = asm
        m_Info = info
    End Sub

    Private ReadOnly Property Version As Version
        Get
            Return m_Asm.GetName().Version
        End Get
    End Property

    Public ReadOnly Property EXEName As String
        Get
            Return IO.Path.GetFileNameWithoutExtension(m_Asm.Location)
        End Get
    End Property

    Public ReadOnly Property Path As String
        Get
            Return IO.Path.GetDirectoryName(m_Asm.Location).TrimEnd(IO.Path.DirectorySeparatorChar)
        End Get
    End Property

    Public ReadOnly Property Major As Integer
        Get
            Return Version.Major
        End Get
    End Property

    Public ReadOnly Property Minor As Integer
        Get
            Return Version.Minor
        End Get
    End Property

    ''' <summary>VB6 kept three version parts; the .NET Revision (or Build when it is 0).</summary>
    Public ReadOnly Property Revision As Integer
        Get
            Return If(Version.Revision > 0, Version.Revision, Math.Max(Version.Build, 0))
        End Get
    End Property

    Public ReadOnly Property CompanyName As String
        Get
            Return If(m_Info IsNot Nothing, m_Info.CompanyName, "")
        End Get
    End Property

    Public ReadOnly Property FileDescription As String
        Get
            Return If(m_Info IsNot Nothing, m_Info.Description, "")
        End Get
    End Property

    ''' <summary>The module handle of the assembly.</summary>
    Public ReadOnly Property hInstance As Integer
        Get
            Return Runtime.InteropServices.Marshal.GetHINSTANCE(m_Asm.ManifestModule).ToInt32()
        End Get
    End Property
End Class

''' <summary>The VB6 Screen object; sizes in twips.</summary>
Public Class VB6Screen
    Public Sub New(ByVal asm As Assembly)
    End Sub

    Public ReadOnly Property TwipsPerPixelX As Single
        Get
            Return VB6Twips.PerPixelX
        End Get
    End Property

    Public ReadOnly Property TwipsPerPixelY As Single
        Get
            Return VB6Twips.PerPixelY
        End Get
    End Property

    Public ReadOnly Property Width As Single
        Get
            Return Screen.PrimaryScreen.Bounds.Width * VB6Twips.PerPixelX
        End Get
    End Property

    Public ReadOnly Property Height As Single
        Get
            Return Screen.PrimaryScreen.Bounds.Height * VB6Twips.PerPixelY
        End Get
    End Property

    ''' <summary>The active VB6 form (Nothing when the active form is not one).</summary>
    Public ReadOnly Property ActiveForm As VB6Form
        Get
            Dim f As Form = Form.ActiveForm
            If f IsNot Nothing AndAlso f.IsMdiContainer AndAlso f.ActiveMdiChild IsNot Nothing Then f = f.ActiveMdiChild
            Return TryCast(f, VB6Form)
        End Get
    End Property

    Public ReadOnly Property ActiveControl As Object
        Get
            Dim f As Form = Form.ActiveForm
            If f Is Nothing Then Return Nothing
            Dim c As Control = f.ActiveControl
            Do While TypeOf c Is ContainerControl AndAlso DirectCast(c, ContainerControl).ActiveControl IsNot Nothing
                c = DirectCast(c, ContainerControl).ActiveControl
            Loop
            Return c
        End Get
    End Property
End Class

''' <summary>The VB6 Forms collection: the open VB6 forms.</summary>
Public Class VB6Forms
    Implements IEnumerable

    Private ReadOnly m_Forms As FormCollection

    Public Sub New(ByVal asm As Assembly, ByVal openForms As FormCollection)
        m_Forms = openForms
    End Sub

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Dim list As New List(Of VB6Form)
        For Each f As Form In m_Forms
            Dim f6 As VB6Form = TryCast(f, VB6Form)
            If f6 IsNot Nothing Then list.Add(f6)
        Next
        Return list.GetEnumerator()
    End Function
End Class

''' <summary>The VB6 Printer object.</summary>
Public Class VB6Printer
    ''' <summary>The underlying print document; Nothing releases it.</summary>
    Public Property PrinterObject As Object
End Class

''' <summary>The VB6 Printers collection.</summary>
Public Class VB6Printers
End Class

''' <summary>Records the VB6 ProgID / name a migrated type or enum came from.</summary>
<AttributeUsage(AttributeTargets.All, AllowMultiple:=False)>
Public NotInheritable Class VB6ObjectAttribute
    Inherits Attribute

    Public ReadOnly Property ProgID As String

    Public Sub New(ByVal progID As String)
        Me.ProgID = progID
    End Sub
End Class

''' <summary>Twips (1/1440 inch) per pixel of the primary screen; 15 at 96 DPI.</summary>
Friend NotInheritable Class VB6Twips
    Private Shared m_X As Single = 0
    Private Shared m_Y As Single = 0

    Private Shared Sub Measure()
        m_X = 15 : m_Y = 15
        Try
            Using g As Graphics = Graphics.FromHwnd(IntPtr.Zero)
                If g.DpiX > 0 Then m_X = 1440.0F / g.DpiX
                If g.DpiY > 0 Then m_Y = 1440.0F / g.DpiY
            End Using
        Catch ex As Exception
        End Try
    End Sub

    Public Shared ReadOnly Property PerPixelX As Single
        Get
            If m_X = 0 Then Measure()
            Return m_X
        End Get
    End Property

    Public Shared ReadOnly Property PerPixelY As Single
        Get
            If m_Y = 0 Then Measure()
            Return m_Y
        End Get
    End Property

    Public Shared Function ToPixelsX(ByVal twips As Single) As Integer
        Return CInt(Math.Round(twips / PerPixelX))
    End Function

    Public Shared Function ToPixelsY(ByVal twips As Single) As Integer
        Return CInt(Math.Round(twips / PerPixelY))
    End Function

    ''' <summary>A window handle as a 32-bit VB6 Long.</summary>
    Public Shared Function HandleToInt(ByVal h As IntPtr) As Integer
        Return CInt(h.ToInt64() And &H7FFFFFFFL)
    End Function

    ''' <summary>The font with one style flag switched on or off.</summary>
    Public Shared Function ChangeFont(ByVal f As Font, ByVal flag As FontStyle, ByVal isOn As Boolean) As Font
        Dim st As FontStyle = If(isOn, f.Style Or flag, f.Style And Not flag)
        If st = f.Style Then Return f
        Return New Font(f, st)
    End Function
End Class

''' <summary>VB6 border styles of controls.</summary>
Public Enum VB6BorderStyleConstants
    vbBSNone = 0
    vbFixedSingle = 1
End Enum

''' <summary>VB6 Appearance.</summary>
Public Enum VB6AppearanceConstants
    Flat = 0
    ThreeD = 1
End Enum

''' <summary>VB6 BackStyle.</summary>
Public Enum VB6BackStyleConstants
    Transparent = 0
    Opaque = 1
End Enum

Namespace VBRUN
    Public Enum AlignmentConstants
        vbLeftJustify = 0
        vbRightJustify = 1
        vbCenter = 2
    End Enum

    Public Enum FormBorderStyleConstants
        ''' <summary>Also named vbBSNone in VB6.</summary>
        FixedNone = 0
        vbBSNone = 0
        vbFixedSingle = 1
        vbSizable = 2
        vbFixedDouble = 3
        vbFixedToolWindow = 4
        vbSizableToolWindow = 5
    End Enum

    Public Enum StartUpPositionConstants
        vbStartUpManual = 0
        vbStartUpOwner = 1
        vbStartUpScreen = 2
        vbStartUpWindowsDefault = 3
    End Enum

    Public Enum ScrollBarConstants
        vbSBNone = 0
        vbHorizontal = 1
        vbVertical = 2
        vbBoth = 3
    End Enum

    Public Enum FormShowConstants
        vbModeless = 0
        vbModal = 1
    End Enum

    Public Enum MousePointerConstants
        vbDefault = 0
        vbArrow = 1
        vbHourglass = 11
    End Enum

    ''' <summary>Panel border style compared late-bound by the colour scheme code.</summary>
    Public Enum BorderStyleConstants
        BorderNone = 0
    End Enum

    ''' <summary>Panel picture background style compared late-bound by the colour scheme code.</summary>
    Public Enum PictureBackgroundStyleConstants
        PictureBackgroundTiled = 1
    End Enum
End Namespace

Namespace VBA
    Public Enum VbStrConv
        vbUpperCase = 1
        vbLowerCase = 2
        vbProperCase = 3
        vbUnicode = 64
        vbFromUnicode = 128
    End Enum
End Namespace

Namespace Extensions
    ''' <summary>Extension methods of the library; src/ imports the namespace but uses none.</summary>
    Public Module VB6Extensions
    End Module
End Namespace

Namespace Internals
    ''' <summary>Native API declarations of the library; src/ imports it but uses none.</summary>
    Public NotInheritable Class VB6API
        Private Sub New()
        End Sub
    End Class
End Namespace
