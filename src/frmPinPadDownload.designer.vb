<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPinPadDownload
    Inherits Thermal.Utility.VB6Form2

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Public WithEvents ProgressBar1 As CodeArchitects.VB6Library.VB6ProgressBar
    Public WithEvents lblTitle As Thermal.Utility.VB6SmoothLabel
    Public WithEvents lblProgressMsg As Thermal.Utility.VB6SmoothLabel
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ProgressBar1 = New CodeArchitects.VB6Library.VB6ProgressBar()
        Me.lblTitle = New Thermal.Utility.VB6SmoothLabel()
        Me.lblProgressMsg = New Thermal.Utility.VB6SmoothLabel()
        Me.SuspendLayout()
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(297, 17)
        Me.ProgressBar1.Location = New System.Drawing.Point(24, 56)
        Me.ProgressBar1.TabIndex = 1
        Me.ProgressBar1.Font = New System.Drawing.Font("Calibri", 11!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        '
        'lblTitle
        '
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(56, 24)
        Me.lblTitle.Location = New System.Drawing.Point(136, 16)
        Me.lblTitle.AutoSize = True
        Me.lblTitle.Caption = "Label1"
        Me.lblTitle.TabIndex = 2
        Me.lblTitle.Font = New System.Drawing.Font("Calibri", 13.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.BackColor = System.Drawing.SystemColors.Control
        Me.lblTitle.ForeColor = System.Drawing.SystemColors.ControlText
        '
        'lblProgressMsg
        '
        Me.lblProgressMsg.Name = "lblProgressMsg"
        Me.lblProgressMsg.Size = New System.Drawing.Size(41, 16)
        Me.lblProgressMsg.Location = New System.Drawing.Point(24, 80)
        Me.lblProgressMsg.AutoSize = True
        Me.lblProgressMsg.Caption = "Label1"
        Me.lblProgressMsg.TabIndex = 0
        Me.lblProgressMsg.Font = New System.Drawing.Font("Calibri", 9.6!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblProgressMsg.BackColor = System.Drawing.SystemColors.Control
        Me.lblProgressMsg.ForeColor = System.Drawing.SystemColors.ControlText
        '
        'frmPinPadDownload
        '
        Me.Name = "frmPinPadDownload"
        Me.BorderStyle = CodeArchitects.VB6Library.VBRUN.FormBorderStyleConstants.vbFixedDouble
        Me.Caption = "PinPad Update"
        Me.MaxButton = False
        Me.MinButton = False
        Me.ShowInTaskbar = False
        Me.StartUpPosition = CodeArchitects.VB6Library.VBRUN.StartUpPositionConstants.vbStartUpWindowsDefault
        Me.Font = New System.Drawing.Font("Calibri", 11!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Location = New System.Drawing.Point(0, 8)
        Me.ClientSize = New System.Drawing.Size(349, 118)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.lblTitle)
        Me.Controls.Add(Me.lblProgressMsg)
        Me.ResumeLayout(False)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.PerformLayout()

    End Sub
End Class
