<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmScale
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.cmdSaveMe = New Thermal.Utility.VB6CommandButtonFlat()
        Me.optInMotion = New CodeArchitects.VB6Library.VB6OptionButton()
        Me.txtGrossNet = New Thermal.Utility.VB6NoBalloonTextBox()
        Me.txtUOM = New Thermal.Utility.VB6NoBalloonTextBox()
        Me.cmdOK = New Thermal.Utility.VB6CommandButtonFlat()
        Me.txtWeight = New Thermal.Utility.VB6NoBalloonTextBox()
        Me.Label2 = New Thermal.Utility.VB6SmoothLabel()
        Me.UOM = New Thermal.Utility.VB6SmoothLabel()
        Me.lblColor = New Thermal.Utility.VB6SmoothLabel()
        Me.lblStatus = New Thermal.Utility.VB6SmoothLabel()
        Me.Label1 = New Thermal.Utility.VB6SmoothLabel()
        Me.SuspendLayout()
        '
        'cmdSaveMe
        '
        Me.cmdSaveMe.Name = "cmdSaveMe"
        Me.cmdSaveMe.Size = New System.Drawing.Size(89, 21)
        Me.cmdSaveMe.Location = New System.Drawing.Point(272, 8)
        Me.cmdSaveMe.Caption = "Save Window"
        Me.cmdSaveMe.TabIndex = 10
        Me.ToolTip1.SetToolTip(Me.cmdSaveMe, "Save the window size and location.")
        Me.cmdSaveMe.Font = New System.Drawing.Font("Calibri", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdSaveMe.BackColor = System.Drawing.SystemColors.Control
        Me.cmdSaveMe.ForeColor = System.Drawing.SystemColors.ControlText
        '
        'optInMotion
        '
        Me.optInMotion.Name = "optInMotion"
        Me.optInMotion.Size = New System.Drawing.Size(113, 25)
        Me.optInMotion.Location = New System.Drawing.Point(136, 200)
        Me.optInMotion.Caption = "In Motion"
        Me.optInMotion.TabIndex = 9
        Me.optInMotion.Font = New System.Drawing.Font("Calibri", 16.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optInMotion.TabStop = True
        Me.optInMotion.BackColor = System.Drawing.SystemColors.Control
        Me.optInMotion.ForeColor = System.Drawing.SystemColors.ControlText
        '
        'txtGrossNet
        '
        Me.txtGrossNet.Name = "txtGrossNet"
        Me.txtGrossNet.Size = New System.Drawing.Size(65, 33)
        Me.txtGrossNet.Location = New System.Drawing.Point(136, 160)
        Me.txtGrossNet.TabIndex = 8
        Me.txtGrossNet.Text = "G"
        Me.txtGrossNet.Font = New System.Drawing.Font("Calibri", 16.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        '
        'txtUOM
        '
        Me.txtUOM.Name = "txtUOM"
        Me.txtUOM.Size = New System.Drawing.Size(65, 33)
        Me.txtUOM.Location = New System.Drawing.Point(136, 120)
        Me.txtUOM.TabIndex = 7
        Me.txtUOM.Text = "L"
        Me.txtUOM.Font = New System.Drawing.Font("Calibri", 16.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        '
        'cmdOK
        '
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(89, 33)
        Me.cmdOK.Location = New System.Drawing.Point(272, 80)
        Me.cmdOK.Caption = "OK"
        Me.cmdOK.TabIndex = 4
        Me.cmdOK.Font = New System.Drawing.Font("Calibri", 16.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        '
        'txtWeight
        '
        Me.txtWeight.Name = "txtWeight"
        Me.txtWeight.Size = New System.Drawing.Size(129, 33)
        Me.txtWeight.Location = New System.Drawing.Point(136, 80)
        Me.txtWeight.TabIndex = 1
        Me.txtWeight.Text = "0"
        Me.txtWeight.Font = New System.Drawing.Font("Calibri", 16.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        '
        'Label2
        '
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(89, 25)
        Me.Label2.Location = New System.Drawing.Point(24, 160)
        Me.Label2.BackStyle = CodeArchitects.VB6Library.VB6BackStyleConstants.Transparent
        Me.Label2.Caption = "GrossNet"
        Me.Label2.TabIndex = 6
        Me.Label2.Font = New System.Drawing.Font("Calibri", 16.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.AutoSize = False
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        '
        'UOM
        '
        Me.UOM.Name = "UOM"
        Me.UOM.Size = New System.Drawing.Size(65, 25)
        Me.UOM.Location = New System.Drawing.Point(24, 120)
        Me.UOM.BackStyle = CodeArchitects.VB6Library.VB6BackStyleConstants.Transparent
        Me.UOM.Caption = "UOM"
        Me.UOM.TabIndex = 5
        Me.UOM.Font = New System.Drawing.Font("Calibri", 16.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UOM.AutoSize = False
        Me.UOM.BackColor = System.Drawing.SystemColors.Control
        Me.UOM.ForeColor = System.Drawing.SystemColors.ControlText
        '
        'lblColor
        '
        Me.lblColor.Name = "lblColor"
        Me.lblColor.Size = New System.Drawing.Size(81, 17)
        Me.lblColor.Location = New System.Drawing.Point(24, 16)
        Me.lblColor.BackColor = CodeArchitects.VB6Library.VB6Support.FromOleColor6(255)
        Me.lblColor.TabIndex = 3
        Me.lblColor.Font = New System.Drawing.Font("Calibri", 16.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblColor.AutoSize = False
        Me.lblColor.ForeColor = System.Drawing.SystemColors.ControlText
        '
        'lblStatus
        '
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(153, 24)
        Me.lblStatus.Location = New System.Drawing.Point(24, 40)
        Me.lblStatus.AutoSize = True
        Me.lblStatus.BackStyle = CodeArchitects.VB6Library.VB6BackStyleConstants.Transparent
        Me.lblStatus.Caption = "Scale is disarmed."
        Me.lblStatus.TabIndex = 2
        Me.lblStatus.Font = New System.Drawing.Font("Calibri", 16.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStatus.BackColor = System.Drawing.SystemColors.Control
        Me.lblStatus.ForeColor = System.Drawing.SystemColors.ControlText
        '
        'Label1
        '
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(105, 24)
        Me.Label1.Location = New System.Drawing.Point(24, 80)
        Me.Label1.AutoSize = True
        Me.Label1.BackStyle = CodeArchitects.VB6Library.VB6BackStyleConstants.Transparent
        Me.Label1.Caption = "Enter weight"
        Me.Label1.TabIndex = 0
        Me.Label1.Font = New System.Drawing.Font("Calibri", 16.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.BackColor = System.Drawing.SystemColors.Control
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        '
        'frmScale
        '
        Me.Name = "frmScale"
        Me.BorderStyle = CodeArchitects.VB6Library.VBRUN.FormBorderStyleConstants.vbSizableToolWindow
        Me.Caption = "Virtual Scale"
        Me.MaxButton = False
        Me.MinButton = False
        Me.StartUpPosition = CodeArchitects.VB6Library.VBRUN.StartUpPositionConstants.vbStartUpManual
        Me.Font = New System.Drawing.Font("Calibri", 16.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Location = New System.Drawing.Point(9, 18)
        Me.ClientSize = New System.Drawing.Size(383, 247)
        Me.Controls.Add(Me.cmdSaveMe)
        Me.Controls.Add(Me.optInMotion)
        Me.Controls.Add(Me.txtGrossNet)
        Me.Controls.Add(Me.txtUOM)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.txtWeight)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.UOM)
        Me.Controls.Add(Me.lblColor)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.Label1)
        Me.ResumeLayout(False)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.PerformLayout()
    End Sub

    Friend WithEvents cmdSaveMe As Thermal.Utility.VB6CommandButtonFlat
    Friend WithEvents optInMotion As CodeArchitects.VB6Library.VB6OptionButton
    Friend WithEvents txtGrossNet As Thermal.Utility.VB6NoBalloonTextBox
    Friend WithEvents txtUOM As Thermal.Utility.VB6NoBalloonTextBox
    Friend WithEvents cmdOK As Thermal.Utility.VB6CommandButtonFlat
    Friend WithEvents txtWeight As Thermal.Utility.VB6NoBalloonTextBox
    Friend WithEvents Label2 As Thermal.Utility.VB6SmoothLabel
    Friend WithEvents UOM As Thermal.Utility.VB6SmoothLabel
    Friend WithEvents lblColor As Thermal.Utility.VB6SmoothLabel
    Friend WithEvents lblStatus As Thermal.Utility.VB6SmoothLabel
    Friend WithEvents Label1 As Thermal.Utility.VB6SmoothLabel
End Class
