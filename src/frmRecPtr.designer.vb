<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmRecPtr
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

    Public WithEvents cmdSaveMe As Thermal.Utility.VB6CommandButtonFlat
    Public WithEvents txtOutput As Thermal.Utility.VB6NoBalloonTextBox
    Public WithEvents cmdClear As Thermal.Utility.VB6CommandButtonFlat

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.cmdSaveMe = New Thermal.Utility.VB6CommandButtonFlat()
        Me.txtOutput = New Thermal.Utility.VB6NoBalloonTextBox()
        Me.cmdClear = New Thermal.Utility.VB6CommandButtonFlat()
        Me.SuspendLayout()
        '
        'cmdSaveMe
        '
        Me.cmdSaveMe.Name = "cmdSaveMe"
        Me.cmdSaveMe.Size = New System.Drawing.Size(89, 25)
        Me.cmdSaveMe.Location = New System.Drawing.Point(112, 4)
        Me.cmdSaveMe.Caption = "Save Window"
        Me.cmdSaveMe.TabIndex = 2
        Me.ToolTip1.SetToolTip(Me.cmdSaveMe, "Save the window size and location.")
        Me.cmdSaveMe.Font = New System.Drawing.Font("Calibri", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdSaveMe.BackColor = System.Drawing.SystemColors.Control
        Me.cmdSaveMe.ForeColor = System.Drawing.SystemColors.ControlText
        '
        'txtOutput
        '
        Me.txtOutput.Name = "txtOutput"
        Me.txtOutput.Size = New System.Drawing.Size(281, 289)
        Me.txtOutput.Location = New System.Drawing.Point(8, 32)
        Me.txtOutput.Multiline = True
        Me.txtOutput.ScrollBars = CodeArchitects.VB6Library.VBRUN.ScrollBarConstants.vbBoth
        Me.txtOutput.TabIndex = 1
        Me.txtOutput.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        '
        'cmdClear
        '
        Me.cmdClear.Name = "cmdClear"
        Me.cmdClear.Size = New System.Drawing.Size(97, 25)
        Me.cmdClear.Location = New System.Drawing.Point(8, 4)
        Me.CancelButton = Me.cmdClear
        Me.cmdClear.Caption = "Clear"
        Me.cmdClear.TabIndex = 0
        Me.cmdClear.Font = New System.Drawing.Font("Calibri", 16.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdClear.BackColor = System.Drawing.SystemColors.Control
        Me.cmdClear.ForeColor = System.Drawing.SystemColors.ControlText
        '
        'frmRecPtr
        '
        Me.Name = "frmRecPtr"
        Me.BorderStyle = CodeArchitects.VB6Library.VBRUN.FormBorderStyleConstants.vbSizableToolWindow
        Me.Caption = "Virtual Receipt Printer - Null Printer"
        Me.MaxButton = False
        Me.MinButton = False
        Me.StartUpPosition = CodeArchitects.VB6Library.VBRUN.StartUpPositionConstants.vbStartUpManual
        Me.Font = New System.Drawing.Font("Calibri", 11!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Location = New System.Drawing.Point(3, 12)
        Me.ClientSize = New System.Drawing.Size(298, 608)
        Me.Controls.Add(Me.cmdSaveMe)
        Me.Controls.Add(Me.txtOutput)
        Me.Controls.Add(Me.cmdClear)
        Me.ResumeLayout(False)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.PerformLayout()

    End Sub
End Class
