<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCDD
    Inherits Thermal.Utility.VB6Form2

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    Public WithEvents txtReceipt As Thermal.Utility.VB6NoBalloonTextBox
    Public WithEvents lblTotals As Thermal.Utility.VB6SmoothLabel
    Public WithEvents lblMarquee As Thermal.Utility.VB6SmoothLabel
    Public WithEvents picImage1 As System.Windows.Forms.PictureBox
    Public WithEvents picImage2 As System.Windows.Forms.PictureBox
    Private WithEvents tmrMarquee As CodeArchitects.VB6Library.VB6Timer
    Private WithEvents tmrRotate As CodeArchitects.VB6Library.VB6Timer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.txtReceipt = New Thermal.Utility.VB6NoBalloonTextBox()
        Me.lblTotals = New Thermal.Utility.VB6SmoothLabel()
        Me.lblMarquee = New Thermal.Utility.VB6SmoothLabel()
        Me.picImage1 = New System.Windows.Forms.PictureBox()
        Me.picImage2 = New System.Windows.Forms.PictureBox()
        Me.tmrMarquee = New CodeArchitects.VB6Library.VB6Timer(Me.components)
        Me.tmrRotate = New CodeArchitects.VB6Library.VB6Timer(Me.components)
        Me.SuspendLayout()
        '
        'txtReceipt
        '
        Me.txtReceipt.Name = "txtReceipt"
        Me.txtReceipt.Size = New System.Drawing.Size(520, 520)
        Me.txtReceipt.Location = New System.Drawing.Point(0, 0)
        Me.txtReceipt.Multiline = True
        Me.txtReceipt.TabStop = False
        Me.txtReceipt.Text = ""
        Me.txtReceipt.Font = New System.Drawing.Font("Courier New", 15.36!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtReceipt.BackColor = System.Drawing.Color.White
        Me.txtReceipt.ForeColor = System.Drawing.Color.Black
        '
        'lblTotals
        '
        Me.lblTotals.Name = "lblTotals"
        Me.lblTotals.Size = New System.Drawing.Size(520, 200)
        Me.lblTotals.Location = New System.Drawing.Point(0, 520)
        Me.lblTotals.Caption = ""
        Me.lblTotals.UseMnemonic = False
        Me.lblTotals.Font = New System.Drawing.Font("Microsoft Sans Serif", 17.92!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTotals.BackColor = System.Drawing.Color.Navy
        Me.lblTotals.ForeColor = System.Drawing.Color.White
        '
        'lblMarquee
        '
        Me.lblMarquee.Name = "lblMarquee"
        Me.lblMarquee.Size = New System.Drawing.Size(1024, 48)
        Me.lblMarquee.Location = New System.Drawing.Point(0, 710)
        Me.lblMarquee.Caption = ""
        Me.lblMarquee.UseMnemonic = False
        Me.lblMarquee.Font = New System.Drawing.Font("Microsoft Sans Serif", 25.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMarquee.BackColor = System.Drawing.Color.Black
        Me.lblMarquee.ForeColor = System.Drawing.Color.Yellow
        '
        'picImage1
        '
        Me.picImage1.Name = "picImage1"
        Me.picImage1.Size = New System.Drawing.Size(504, 378)
        Me.picImage1.Location = New System.Drawing.Point(520, 0)
        Me.picImage1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        '
        'picImage2
        '
        Me.picImage2.Name = "picImage2"
        Me.picImage2.Size = New System.Drawing.Size(504, 342)
        Me.picImage2.Location = New System.Drawing.Point(520, 378)
        Me.picImage2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        '
        'tmrMarquee
        '
        Me.tmrMarquee.Name = "tmrMarquee"
        Me.tmrMarquee.ParentForm = Me
        Me.tmrMarquee.Name6 = "tmrMarquee"
        Me.tmrMarquee.Enabled = False
        Me.tmrMarquee.Interval = 30
        '
        'tmrRotate
        '
        Me.tmrRotate.Name = "tmrRotate"
        Me.tmrRotate.ParentForm = Me
        Me.tmrRotate.Name6 = "tmrRotate"
        Me.tmrRotate.Enabled = False
        Me.tmrRotate.Interval = 10000
        '
        'frmCDD
        '
        Me.Name = "frmCDD"
        Me.BorderStyle = CodeArchitects.VB6Library.VBRUN.FormBorderStyleConstants.vbBSNone
        Me.Caption = "Customer Display"
        Me.MaxButton = False
        Me.MinButton = False
        Me.ShowInTaskbar = False
        Me.StartUpPosition = CodeArchitects.VB6Library.VBRUN.StartUpPositionConstants.vbStartUpManual
        Me.BackColor = System.Drawing.Color.Black
        Me.Location = New System.Drawing.Point(0, 0)
        Me.ClientSize = New System.Drawing.Size(1024, 768)
        Me.Controls.Add(Me.txtReceipt)
        Me.Controls.Add(Me.lblTotals)
        Me.Controls.Add(Me.lblMarquee)
        Me.Controls.Add(Me.picImage1)
        Me.Controls.Add(Me.picImage2)
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

End Class
