Option Explicit On

Partial Friend Class frmScale

    '--- Class constants
    Private Const smMY_NAME As String = "V-SCALE"

    '--- Class Variables
    Private bmInitialized As Boolean
    Private bmArmed As Boolean  'are we waiting for input?
    Private myCtl As Object     'object to send the appropriate messages to


    Shared Sub New()
        VisualBasic6_Support.EnsureVB6LibraryInitialization()
    End Sub


    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub InitializeComponents()
        Me.ObjectIsInitializing = True
        InitializeComponent()
        Me.ObjectIsInitializing = False
    End Sub


    Public Sub Arm(ByRef ctl As Object)
    'The developer should call this routine when a scale needs to be used.
        myCtl = ctl
        bmArmed = True
        p_UpdateStatus()
    End Sub


    Public Sub Disarm()
    'Some types of scales need to be "armed", only at certain times (to prevent
    'unwanted events).  Fire this routine at the appropriate time on a "disarm".
        bmArmed = False
        p_UpdateStatus()
    End Sub


    Public Sub SetCtl(ByRef ctl As Object)
    'What control receives the message?  This is often useful when there are
    '1 or more scales on a form...
        myCtl = ctl
    End Sub


    Private Sub p_Init()
    'One time initialization procedure.
    '
        bmArmed = False

        ' Uses the same name as COMformSizeSave; keep the two calls on one key.
        COMformSize(Me, lib_3enum10.egCOM_SCREEN_SIZE.eg_OTHER, smMY_NAME)

        p_UpdateStatus()

        bmInitialized = True
    End Sub


    Private Sub p_UpdateStatus()
    'Update the screen to reflect that status of the scale
        If bmArmed Then
            lblColor.BackColor = System.Drawing.Color.Lime
            lblStatus.Caption = "The scale is armed."
            cmdOK.Enabled = True
        Else
            lblColor.BackColor = System.Drawing.Color.Red
            lblStatus.Caption = "The scale is disarmed."
            cmdOK.Enabled = False
        End If
        ' lblStatus sizes itself to its caption, so this must follow the caption change.
        lblColor.Width = lblStatus.Width
    End Sub


    Private Sub cmdOK_Click() Handles cmdOK.Click
        Dim a_string As String
        'Send the data in the form of a 6 digit string +
        '1 character for txtGrossNet + 1 character for txtUOM
        '=> "055300GL" where G -> Gross (N -> Net)
        '  & L -> the unit of measure
        a_string = VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.sCOMcstrFromLng(VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(txtWeight.Text))
        ' Right keeps only the last six characters, so 553 becomes "000553" and 1234567 becomes
        ' "234567".
        a_string = Strings.Right("000000" & a_string, 6)
        ' An empty gross/net box sends "N"; longer text is cut to its first character.
        a_string += Strings.Left(txtGrossNet.Text & "N", 1)
        ' An empty unit box sends "L".
        a_string += Strings.Left(txtUOM.Text & "L", 1)
        If bmArmed Then
            ' myCtl is late-bound, so the target must have ReceiveScaleVirtual2 or this call fails
            ' at run time.
            myCtl.ReceiveScaleVirtual2(a_string, txtUOM.Text, txtGrossNet.Text, optInMotion.Value)
        End If
    End Sub


    Private Sub cmdSaveMe_Click() Handles cmdSaveMe.Click
        COMformSizeSave(Me, smMY_NAME)
    End Sub

    Private Sub Form_Load() Handles MyBase.Load
        If Not bmInitialized Then
            p_Init()
        End If
    End Sub

End Class
