Option Strict Off
Option Explicit On

' retCatapult20.OpenPortsAndOpos.vb says "Imports VB6 = VisualBasic6_Support". Import targets are looked up
' from the global namespace, where the project's module (RalmeVia.VisualBasic6_Support) is not,
' so this class gives the alias the one member that file uses. Code inside RalmeVia still finds
' the module first.
Namespace Global

    Friend NotInheritable Class VisualBasic6_Support
        Private Sub New()
        End Sub

        Friend Shared ReadOnly Property lib_3enum10_clsNativeMethodsKernel32_DefInstance() As lib_3enum10.clsNativeMethodsKernel32
            Get
                Return RalmeVia.VisualBasic6_Support.lib_3enum10_clsNativeMethodsKernel32_DefInstance
            End Get
        End Property
    End Class

End Namespace
