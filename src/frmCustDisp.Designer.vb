<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCustDisp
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

    ' The two display lines; lblLine(1) is the top line, lblLine(2) the bottom one.
    Public lblLine As P_LINE_ARRAY_T
    Public WithEvents lblLine_001 As Thermal.Utility.VB6SmoothLabel
    Public WithEvents lblLine_002 As Thermal.Utility.VB6SmoothLabel

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.lblLine_001 = New Thermal.Utility.VB6SmoothLabel()
        Me.lblLine_002 = New Thermal.Utility.VB6SmoothLabel()
        Me.SuspendLayout()
        '
        'lblLine_001
        '
        Me.lblLine_001.Name = "lblLine_001"
        Me.lblLine_001.Size = New System.Drawing.Size(417, 37)
        Me.lblLine_001.Location = New System.Drawing.Point(8, 8)
        Me.lblLine_001.Caption = ""
        Me.lblLine_001.TabIndex = 0
        Me.lblLine_001.UseMnemonic = False
        Me.lblLine_001.Font = New System.Drawing.Font("Courier New", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLine_001.BackColor = System.Drawing.Color.Black
        Me.lblLine_001.ForeColor = System.Drawing.Color.Lime
        '
        'lblLine_002
        '
        Me.lblLine_002.Name = "lblLine_002"
        Me.lblLine_002.Size = New System.Drawing.Size(417, 37)
        Me.lblLine_002.Location = New System.Drawing.Point(8, 48)
        Me.lblLine_002.Caption = ""
        Me.lblLine_002.TabIndex = 1
        Me.lblLine_002.UseMnemonic = False
        Me.lblLine_002.Font = New System.Drawing.Font("Courier New", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLine_002.BackColor = System.Drawing.Color.Black
        Me.lblLine_002.ForeColor = System.Drawing.Color.Lime
        '
        'frmCustDisp
        '
        Me.Name = "frmCustDisp"
        Me.BorderStyle = CodeArchitects.VB6Library.VBRUN.FormBorderStyleConstants.vbFixedToolWindow
        Me.Caption = "Customer Display"
        Me.MaxButton = False
        Me.MinButton = False
        Me.StartUpPosition = CodeArchitects.VB6Library.VBRUN.StartUpPositionConstants.vbStartUpManual
        Me.BackColor = System.Drawing.Color.Black
        Me.Font = New System.Drawing.Font("Courier New", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Location = New System.Drawing.Point(9, 18)
        Me.ClientSize = New System.Drawing.Size(433, 93)
        Me.Controls.Add(Me.lblLine_001)
        Me.Controls.Add(Me.lblLine_002)
        Me.ResumeLayout(False)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.PerformLayout()
    End Sub

End Class
