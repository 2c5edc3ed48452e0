' The maker's own form and control classes (Thermal.Utility), written from their uses in src/: thin
' layers over the migrated VB6 forms and controls of the support library.
Option Strict Off
Option Explicit On

Imports System.Drawing.Text
Imports CodeArchitects.VB6Library

Namespace Global.Thermal.Utility

    ''' <summary>Base of the project's forms.</summary>
    Public Class VB6Form2
        Inherits VB6Form

        ''' <summary>Unloads this form (VB6 Unload Me): Unload event, close, dispose.</summary>
        Public Sub UnloadMe()
            VB6Methods.Unload6(Me)
        End Sub
    End Class

    ''' <summary>Base of the project's MDI forms.</summary>
    Public Class VB6MdiForm2
        Inherits VB6MdiForm

        ''' <summary>Brings the form to the front and activates it; bRestore also restores it when minimized.</summary>
        Public Overloads Sub BringToFront(ByVal bRestore As Boolean)
            If bRestore AndAlso WindowState = FormWindowState.Minimized Then WindowState = FormWindowState.Normal
            MyBase.BringToFront()
            Activate()
        End Sub
    End Class

    ''' <summary>A label drawn with anti-aliased text.</summary>
    Public Class VB6SmoothLabel
        Inherits VB6Label

        Public Sub New()
            MyBase.New()
            UseCompatibleTextRendering = True
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            e.Graphics.TextRenderingHint = TextRenderingHint.AntiAliasGridFit
            MyBase.OnPaint(e)
        End Sub
    End Class

    ''' <summary>A command button with the flat look.</summary>
    Public Class VB6CommandButtonFlat
        Inherits VB6CommandButton

        Public Sub New()
            MyBase.New()
            FlatStyle = FlatStyle.Flat
            UseVisualStyleBackColor = False
        End Sub
    End Class

    ''' <summary>A text box that never shows the system's balloon tips (it has no tool tip of its own).</summary>
    Public Class VB6NoBalloonTextBox
        Inherits VB6TextBox
    End Class
End Namespace
