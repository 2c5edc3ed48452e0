Friend Class frmPinPadDownload
    Private bmInitialized As Boolean
    Private bmProgramUpdate As Boolean
    Private lmBlockCount As Integer
    Private bmModal As Boolean
    Private omCtl As retCatapult20

    Shared Sub New()
        VisualBasic6_Support.EnsureVB6LibraryInitialization()
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        InitializeComponents()
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub InitializeComponents()
        Me.ObjectIsInitializing = True
        InitializeComponent()
        Me.ObjectIsInitializing = False
    End Sub

    Public Sub MeShow(ByVal sTitle As String, ByVal bProgramUpdate As Boolean, ByVal lBlockCount As Integer)
        'initialize if need be
        If Not bmInitialized Then
            p_Init()
        End If

        modShareCOM.COMformCenter(Me)

        'set up the componets we need
        ProgressBar1.Min = 0
        ProgressBar1.Max = lBlockCount
        lblTitle.Caption = sTitle
        ' A title wider than the form starts at the left edge; otherwise it is centred, e.g. (349
        ' - 149) / 2 = 100.
        If lblTitle.Width > ScaleWidth Then
            lblTitle.Left = 0
        Else
            lblTitle.Left = (ScaleWidth - lblTitle.Width) / 2
        End If
        ' Set these before StatusUpdate(0), which builds its message from them.
        bmProgramUpdate = bProgramUpdate
        lmBlockCount = lBlockCount
        StatusUpdate(0)
        ' If a modeless Show fails, the form counts as modal, and only then does StatusUpdate pass
        ' messages to the pad.
        Try
            Show(0, Nothing)
            bmModal = False
        Catch ex As Exception
            bmModal = True
        End Try

    End Sub

    Private Sub p_Init()
        Dim nErr As Short
        On Error GoTo ErrHandler
        CodeArchitects.VB6Library.VB6Methods.Load6(Me)
        bmInitialized = True
        Exit Sub
ErrHandler:
        nErr = CShort(Err.Number)
        My.Forms.frmError.Warning("frmPinPadDownload.p_Init", nErr, "Problem initializing form.")
        Resume ExitHere
ExitHere:
    End Sub

    Sub StatusUpdate(ByRef lCurrentBlock As Integer, Optional ByRef ctl As retCatapult20 = Nothing)
        Try
            If bmProgramUpdate Then
                lblProgressMsg.Caption = "Downloading program block " & lCurrentBlock & " of " & lmBlockCount
            Else
                lblProgressMsg.Caption = "Downloading parameter block " & lCurrentBlock & " of " & lmBlockCount
            End If

            ' Blocks past Max leave the bar where it is.
            If lCurrentBlock <= ProgressBar1.Max Then
                ProgressBar1.Value = lCurrentBlock
            End If
            'if we are here from the trinomial device, tell it what we are doing
            If bmModal AndAlso ctl IsNot Nothing Then
                'use the form status message so we are not flagged as busy all the time (why I tell you!?)
                ctl.StatusMessage(lblProgressMsg.Caption)
                'store the control so we can clear it out if needed
                omCtl = ctl
            End If
        Catch ex As Exception
            My.Forms.frmError.Warning("frmPinPadDownload.StatusUpdate", Err.Number, "Oops!")
        End Try
    End Sub

    'needs to clear out the status message at the dynamic link library if present (in case we omCtl as set in the last instance)
    Private Sub Form_Unload(ByRef Cancel As Short) Handles MyBase.Unload
        'clear out the status message at the pinpad device
        If omCtl IsNot Nothing Then
            ' omCtl is the last pad sent a message while modal, so its message is cleared on
            ' unload.
            omCtl.StatusMessage("")
        End If
    End Sub

End Class
