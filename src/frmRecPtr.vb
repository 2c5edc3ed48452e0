''' <summary>
''' Shows text output that is appended piece by piece, and lets the user clear it or save the window
''' size under a fixed name. On first load the window is sized from settings stored under that same
''' name. Resizing stretches the text box to fill the form, or grows the form back to a minimum
''' size.
''' </summary>
Friend Class frmRecPtr
    Private Const smMY_NAME As String = "V-RECEIPT"

    Private bmInitialized As Boolean

    Shared Sub New()
        VisualBasic6_Support.EnsureVB6LibraryInitialization()
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub InitializeComponents()
        Me.ObjectIsInitializing = True
        InitializeComponent()
        Me.ObjectIsInitializing = False
    End Sub

    Public Sub Output(ByVal sData As String)
        Dim bFlag As Boolean

        Try
            With txtOutput
                ' Records whether the caret sat at the end before appending, so the view follows
                ' new text only then and a user scrolled up to read is not moved.
                bFlag = (txtOutput.SelStart = CodeArchitects.VB6Library.VB6Methods.Len6(txtOutput.Text))
                .Text = .Text & sData
                'make sure the last line is always showing
                If bFlag Then txtOutput.SelStart = CodeArchitects.VB6Library.VB6Methods.Len6(txtOutput.Text)
            End With
        Catch ex As Exception
            My.Forms.frmError.Warning("frmRecPtr.Output", Err.Number, "Oops!")
        End Try
    End Sub

    Private Sub p_Init()
        modShareCOM.COMformSize(Me, lib_3enum10.egCOM_SCREEN_SIZE.SCREEN_SIZE_SMALL, smMY_NAME)

        bmInitialized = True
    End Sub
    Private Sub cmdclear_Click() Handles cmdClear.Click
        Me.txtOutput.Text = ""
    End Sub
    Private Sub cmdSaveMe_Click() Handles cmdSaveMe.Click
        modShareCOM.COMformSizeSave(Me, smMY_NAME)
    End Sub
    Private Sub Form_Load() Handles MyBase.Load
        If Not bmInitialized Then p_Init()
    End Sub

    Private Sub Form_Resize() Handles MyBase.Resize
        With Me
            ' The minimum is the clear button's width and the text box top plus two button
            ' heights.
            If .Width > cmdClear.Width And .Height > txtOutput.Top + 2 * cmdClear.Height Then
                txtOutput.Move(txtOutput.Left, txtOutput.Top, Me.ScaleWidth - 2 * txtOutput.Left, .ScaleHeight - txtOutput.Top - txtOutput.Left)
                ' Right-align the save button unless that would overlap the clear button; then
                ' place it just past clear, using txtOutput.Left as the gap.
                If (Me.ScaleWidth - (cmdSaveMe.Width + txtOutput.Left)) > (cmdClear.Left + cmdClear.Width + txtOutput.Left) Then
                    cmdSaveMe.Move(Me.ScaleWidth - (cmdSaveMe.Width + txtOutput.Left))
                Else
                    cmdSaveMe.Move(cmdClear.Left + cmdClear.Width + txtOutput.Left)
                End If
            Else
                If .Width < cmdClear.Width Then
                    .Width = cmdClear.Width
                End If
                If .Height < txtOutput.Top + 2 * cmdClear.Height Then
                    .Height = txtOutput.Top + 2 * cmdClear.Height
                End If
            End If
        End With
    End Sub

End Class
