<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmError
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

    Public WithEvents txtFocusNeedsToGoSomewhere As Thermal.Utility.VB6NoBalloonTextBox
    Public WithEvents cmdContinue As Thermal.Utility.VB6CommandButtonFlat
    Public WithEvents cmdExit As Thermal.Utility.VB6CommandButtonFlat
    Public WithEvents lblTechnicalDetails As Thermal.Utility.VB6SmoothLabel
    Public WithEvents lblDetails As Thermal.Utility.VB6SmoothLabel
    Public WithEvents lblVerdict As Thermal.Utility.VB6SmoothLabel
    Public WithEvents lblNotice As Thermal.Utility.VB6SmoothLabel
    Public WithEvents lblOptions As Thermal.Utility.VB6SmoothLabel
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.txtFocusNeedsToGoSomewhere = New Thermal.Utility.VB6NoBalloonTextBox()
        Me.cmdContinue = New Thermal.Utility.VB6CommandButtonFlat()
        Me.cmdExit = New Thermal.Utility.VB6CommandButtonFlat()
        Me.lblTechnicalDetails = New Thermal.Utility.VB6SmoothLabel()
        Me.lblDetails = New Thermal.Utility.VB6SmoothLabel()
        Me.lblVerdict = New Thermal.Utility.VB6SmoothLabel()
        Me.lblNotice = New Thermal.Utility.VB6SmoothLabel()
        Me.lblOptions = New Thermal.Utility.VB6SmoothLabel()
        Me.SuspendLayout()
        '
        'txtFocusNeedsToGoSomewhere
        '
        Me.txtFocusNeedsToGoSomewhere.Name = "txtFocusNeedsToGoSomewhere"
        Me.txtFocusNeedsToGoSomewhere.Size = New System.Drawing.Size(345, 21)
        Me.txtFocusNeedsToGoSomewhere.Location = New System.Drawing.Point(8, 404)
        Me.txtFocusNeedsToGoSomewhere.TabIndex = 7
        Me.txtFocusNeedsToGoSomewhere.Text = "This field exists so focus can land on it."
        Me.txtFocusNeedsToGoSomewhere.Font = New System.Drawing.Font("Calibri", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        '
        'cmdContinue
        '
        Me.cmdContinue.Name = "cmdContinue"
        Me.cmdContinue.Size = New System.Drawing.Size(69, 29)
        Me.cmdContinue.Location = New System.Drawing.Point(348, 332)
        Me.cmdContinue.Caption = "Continue"
        Me.cmdContinue.TabIndex = 5
        Me.cmdContinue.TabStop = False
        Me.cmdContinue.Font = New System.Drawing.Font("Calibri", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdContinue.BackColor = System.Drawing.SystemColors.Control
        Me.cmdContinue.ForeColor = System.Drawing.SystemColors.ControlText
        '
        'cmdExit
        '
        Me.cmdExit.Name = "cmdExit"
        Me.cmdExit.Size = New System.Drawing.Size(69, 29)
        Me.cmdExit.Location = New System.Drawing.Point(348, 296)
        Me.cmdExit.Caption = "Exit"
        Me.cmdExit.TabIndex = 4
        Me.cmdExit.TabStop = False
        Me.cmdExit.Font = New System.Drawing.Font("Calibri", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdExit.BackColor = System.Drawing.SystemColors.Control
        Me.cmdExit.ForeColor = System.Drawing.SystemColors.ControlText
        '
        'lblTechnicalDetails
        '
        Me.lblTechnicalDetails.Name = "lblTechnicalDetails"
        Me.lblTechnicalDetails.Size = New System.Drawing.Size(417, 137)
        Me.lblTechnicalDetails.Location = New System.Drawing.Point(4, 148)
        Me.lblTechnicalDetails.BackColor = CodeArchitects.VB6Library.VB6Support.FromOleColor6(16777215)
        Me.lblTechnicalDetails.BorderStyle = CType(1, CodeArchitects.VB6Library.VB6BorderStyleConstants)
        Me.lblTechnicalDetails.Caption = "Technical Details"
        Me.lblTechnicalDetails.TabIndex = 6
        Me.lblTechnicalDetails.UseMnemonic = False
        Me.lblTechnicalDetails.Font = New System.Drawing.Font("Calibri", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTechnicalDetails.AutoSize = False
        Me.lblTechnicalDetails.ForeColor = System.Drawing.SystemColors.ControlText
        '
        'lblDetails
        '
        Me.lblDetails.Name = "lblDetails"
        Me.lblDetails.Size = New System.Drawing.Size(417, 73)
        Me.lblDetails.Location = New System.Drawing.Point(4, 72)
        Me.lblDetails.Alignment = CType(2, CodeArchitects.VB6Library.VBRUN.AlignmentConstants)
        Me.lblDetails.BackColor = CodeArchitects.VB6Library.VB6Support.FromOleColor6(12648447)
        Me.lblDetails.BorderStyle = CType(1, CodeArchitects.VB6Library.VB6BorderStyleConstants)
        Me.lblDetails.Caption = "It is possible to continue, but things may not work correctly."
        Me.lblDetails.TabIndex = 2
        Me.lblDetails.UseMnemonic = False
        Me.lblDetails.Font = New System.Drawing.Font("Calibri", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDetails.AutoSize = False
        Me.lblDetails.ForeColor = System.Drawing.SystemColors.ControlText
        '
        'lblVerdict
        '
        Me.lblVerdict.Name = "lblVerdict"
        Me.lblVerdict.Size = New System.Drawing.Size(417, 41)
        Me.lblVerdict.Location = New System.Drawing.Point(4, 28)
        Me.lblVerdict.Alignment = CType(2, CodeArchitects.VB6Library.VBRUN.AlignmentConstants)
        Me.lblVerdict.Appearance = CType(0, CodeArchitects.VB6Library.VB6AppearanceConstants)
        Me.lblVerdict.BackColor = System.Drawing.SystemColors.Window
        Me.lblVerdict.BackStyle = CType(0, CodeArchitects.VB6Library.VB6BackStyleConstants)
        Me.lblVerdict.Caption = "It is possible to continue, but things may not work correctly and there may be co" & _
                    "mplications."
        Me.lblVerdict.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblVerdict.TabIndex = 1
        Me.lblVerdict.UseMnemonic = False
        Me.lblVerdict.Font = New System.Drawing.Font("Calibri", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblVerdict.AutoSize = False
        '
        'lblNotice
        '
        Me.lblNotice.Name = "lblNotice"
        Me.lblNotice.Size = New System.Drawing.Size(417, 21)
        Me.lblNotice.Location = New System.Drawing.Point(4, 4)
        Me.lblNotice.Alignment = CType(2, CodeArchitects.VB6Library.VBRUN.AlignmentConstants)
        Me.lblNotice.BackColor = CodeArchitects.VB6Library.VB6Support.FromOleColor6(12648447)
        Me.lblNotice.BorderStyle = CType(1, CodeArchitects.VB6Library.VB6BorderStyleConstants)
        Me.lblNotice.Caption = "A Program Error Has Occurred."
        Me.lblNotice.TabIndex = 0
        Me.lblNotice.UseMnemonic = False
        Me.lblNotice.Font = New System.Drawing.Font("Calibri", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNotice.AutoSize = False
        Me.lblNotice.ForeColor = System.Drawing.SystemColors.ControlText
        '
        'lblOptions
        '
        Me.lblOptions.Name = "lblOptions"
        Me.lblOptions.Size = New System.Drawing.Size(337, 73)
        Me.lblOptions.Location = New System.Drawing.Point(8, 292)
        Me.lblOptions.Appearance = CType(0, CodeArchitects.VB6Library.VB6AppearanceConstants)
        Me.lblOptions.BackColor = System.Drawing.SystemColors.Window
        Me.lblOptions.BackStyle = CType(0, CodeArchitects.VB6Library.VB6BackStyleConstants)
        Me.lblOptions.Caption = "Function Keys go Here"
        Me.lblOptions.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblOptions.TabIndex = 3
        Me.lblOptions.UseMnemonic = False
        Me.lblOptions.Font = New System.Drawing.Font("Calibri", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblOptions.AutoSize = False
        '
        'frmError
        '
        Me.Name = "frmError"
        Me.BorderStyle = CType(3, CodeArchitects.VB6Library.VBRUN.FormBorderStyleConstants)
        Me.Caption = "ERROR!"
        Me.ControlBox = False
        Me.ForeColor = System.Drawing.SystemColors.WindowText
        Me.KeyPreview = True
        Me.MaxButton = False
        Me.MinButton = False
        Me.ShowInTaskbar = False
        Me.StartUpPosition = CType(0, CodeArchitects.VB6Library.VBRUN.StartUpPositionConstants)
        Me.Font = New System.Drawing.Font("Calibri", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Location = New System.Drawing.Point(343, 508)
        Me.ClientSize = New System.Drawing.Size(425, 369)
        Me.Controls.Add(Me.txtFocusNeedsToGoSomewhere)
        Me.Controls.Add(Me.cmdContinue)
        Me.Controls.Add(Me.cmdExit)
        Me.Controls.Add(Me.lblTechnicalDetails)
        Me.Controls.Add(Me.lblDetails)
        Me.Controls.Add(Me.lblVerdict)
        Me.Controls.Add(Me.lblNotice)
        Me.Controls.Add(Me.lblOptions)
        Me.ResumeLayout(False)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.PerformLayout()

    End Sub


End Class
