Imports ocxw_flp32x20, ocxw_pdqcom32

Partial Class retCatapult20
   Inherits CodeArchitects.VB6Library.VB6UserControl

   Public MSComm As CodeArchitects.VB6Library.VB6ControlArray(Of CodeArchitects.VB6Library.VB6MSComm)
   Public Comm As CodeArchitects.VB6Library.VB6ControlArray(Of ocxw_pdqcom32.VB6PDQComm)
   Public OPOSCashDrawer As CodeArchitects.VB6Library.VB6ControlArray(Of ocxw_oposcashdrawer.VB6OPOSCashDrawer)

   'Required by the Windows Form Designer
   Private components As System.ComponentModel.IContainer

    Private WithEvents IVICMForm As ocxw_ivicmform.VB6IVICMForm
    Private WithEvents SigPlus1 As ocxw_sigplus.VB6SigPlus
    Private WithEvents MSComm_001 As CodeArchitects.VB6Library.VB6MSComm
    Private WithEvents tmrIbmEftPoll As CodeArchitects.VB6Library.VB6Timer
    Private WithEvents pic As CodeArchitects.VB6Library.VB6PictureBox
    Private WithEvents tmrDoEvents As CodeArchitects.VB6Library.VB6Timer
    Private WithEvents Comm_001 As ocxw_pdqcom32.VB6PDQComm
    Private WithEvents tmrQueueTimer As CodeArchitects.VB6Library.VB6Timer
    Private WithEvents TcpCash2 As ocxw_pttcp32.ITCP
    Private WithEvents TcpCash1 As ocxw_pttcp32.ITCP
    Private WithEvents TCP As ocxw_pttcp32.ITCP
    Private WithEvents OPOSCashDrawer_002 As ocxw_oposcashdrawer.VB6OPOSCashDrawer
    Private WithEvents OPOSCashDrawer_001 As ocxw_oposcashdrawer.VB6OPOSCashDrawer
    Private WithEvents OPOSMSR As ocxw_oposmsr.VB6OPOSMSR
    Private WithEvents OPOSPinPad As ocxw_opospinpad.VB6OPOSPINPad
    Private WithEvents imgOK As CodeArchitects.VB6Library.VB6Image
    Private WithEvents imgSign As CodeArchitects.VB6Library.VB6Image
    Private WithEvents imgClear As CodeArchitects.VB6Library.VB6Image
    Private WithEvents OPOSScale As ocxw_oposscale.VB6OPOSScale
    Private WithEvents OPOSMICR As ocxw_oposmicr.VB6OPOSMICR
    Private WithEvents OPOSCustDisp As ocxw_oposlinedisplay.VB6OPOSLineDisplay
    Private WithEvents OPOSBarcode As ocxw_oposscanner.VB6OPOSScanner
    Private WithEvents OPOSPrinter As ocxw_oposposprinter.VB6OPOSPOSPrinter

   Shared Sub New()
      VisualBasic6_Support.EnsureVB6LibraryInitialization()
   End Sub

   <System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
      MyBase.New()
      InitializeComponents()
   End Sub

   'NOTE: The following procedure is required by the Windows Form Designer
   'It can be modified using the Windows Form Designer.  
   'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub InitializeComponents()
        ObjectIsInitializing = True

        InitializeComponent()

        MSComm = New CodeArchitects.VB6Library.VB6ControlArray(Of CodeArchitects.VB6Library.VB6MSComm)(New CodeArchitects.VB6Library.VB6MSComm() {MSComm_001})
        Comm = New CodeArchitects.VB6Library.VB6ControlArray(Of ocxw_pdqcom32.VB6PDQComm)(New ocxw_pdqcom32.VB6PDQComm() {Comm_001})
        OPOSCashDrawer = New CodeArchitects.VB6Library.VB6ControlArray(Of ocxw_oposcashdrawer.VB6OPOSCashDrawer)(New ocxw_oposcashdrawer.VB6OPOSCashDrawer() {OPOSCashDrawer_002, OPOSCashDrawer_001})
        AddHandler MSComm.ItemEvent, Sub(i, n, a) If n = "OnComm" Then MsComm_OnComm(i)
        AddHandler Comm.ItemEvent, Sub(i, n, a) If n = "OnComm" Then Comm_OnComm(i)
        AddHandler OPOSCashDrawer.ItemEvent, Sub(i, n, a) If n = "StatusUpdateEvent" Then OPOSCashDrawer_StatusUpdateEvent(i, a(0))

        ObjectIsInitializing = False
    End Sub

   'UserControl overrides dispose to clean up the component list.
   <System.Diagnostics.DebuggerNonUserCode()> _
   Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
      Try
         If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
         End If
      Finally
         MyBase.Dispose(disposing)
      End Try
   End Sub

End Class
