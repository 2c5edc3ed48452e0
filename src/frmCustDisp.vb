Option Strict Off
Option Explicit On

''' <summary>
''' The on-screen customer display (Interface MultipleMonitor without b.full.screen): a two-line,
''' 20-character pole display. WriteCustomerDisplay writes lblLine(1) and lblLine(2) directly.
''' </summary>
Partial Friend Class frmCustDisp

    Shared Sub New()
        VisualBasic6_Support.EnsureVB6LibraryInitialization()
    End Sub

    Public Sub New()
        MyBase.New()
        InitializeComponents()
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub InitializeComponents()
        Me.ObjectIsInitializing = True
        InitializeComponent()
        lblLine = New P_LINE_ARRAY_T(New CodeArchitects.VB6Library.VB6ControlArray(Of Thermal.Utility.VB6SmoothLabel)(New Thermal.Utility.VB6SmoothLabel() {lblLine_001, lblLine_002}))
        Me.ObjectIsInitializing = False
    End Sub

    ''' <summary>
    ''' The lblLine control array as the callers index it, lblLine(Item:=n): a default property
    ''' whose parameter is named Item (VB6ControlArray's own Item property cannot take a parameter
    ''' of that name).
    ''' </summary>
    Friend Class P_LINE_ARRAY_T
        Private ReadOnly omLines As CodeArchitects.VB6Library.VB6ControlArray(Of Thermal.Utility.VB6SmoothLabel)

        Public Sub New(ByVal oLines As CodeArchitects.VB6Library.VB6ControlArray(Of Thermal.Utility.VB6SmoothLabel))
            omLines = oLines
        End Sub

        Default Public ReadOnly Property Line(ByVal Item As Integer) As Thermal.Utility.VB6SmoothLabel
            Get
                Return omLines(Item)
            End Get
        End Property
    End Class

End Class
