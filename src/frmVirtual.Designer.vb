<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmVirtual
	Inherits Thermal.Utility.VB6Form2
#Region "Windows Form Designer generated code "
	Shared Sub New()
		VisualBasic6_Support.EnsureVB6LibraryInitialization()
	End Sub
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()

		MyBase.New()
		InitializeComponents()
	End Sub
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overrides Sub InitializeComponents()
		Me.ObjectIsInitializing = True
		InitializeComponent()
		Me.ObjectIsInitializing = False
	End Sub
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		Try
			If Disposing Then
				If Not components Is Nothing Then
					components.Dispose()
				End If
			End If
		Finally
			MyBase.Dispose(Disposing)
		End Try
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public WithEvents frmMicr As CodeArchitects.VB6Library.VB6Frame
	Public WithEvents cmbMicr As CodeArchitects.VB6Library.VB6ComboBox
	Public WithEvents cmdMicr As Thermal.Utility.VB6CommandButtonFlat
	Public WithEvents lblMicrColor As Thermal.Utility.VB6SmoothLabel
	Public WithEvents lblMicrStatus As Thermal.Utility.VB6SmoothLabel
	Public WithEvents lblMicrFile As Thermal.Utility.VB6SmoothLabel
	Public WithEvents cmdSaveMe As Thermal.Utility.VB6CommandButtonFlat
	Public WithEvents frmCashDrawer As CodeArchitects.VB6Library.VB6Frame
	Public WithEvents cmdCashDrawer As Thermal.Utility.VB6CommandButtonFlat
	Public WithEvents lblCashDrawerstatus As Thermal.Utility.VB6SmoothLabel
	Public WithEvents frmMagstripe As CodeArchitects.VB6Library.VB6Frame
	Public WithEvents cmdMagstripe As Thermal.Utility.VB6CommandButtonFlat
	Public WithEvents cmbMagstripe As CodeArchitects.VB6Library.VB6ComboBox
	Public WithEvents lblMagstripeFile As Thermal.Utility.VB6SmoothLabel
	Public WithEvents lblMagstripeStatus As Thermal.Utility.VB6SmoothLabel
	Public WithEvents lblMagstripeColor As Thermal.Utility.VB6SmoothLabel
	Public WithEvents frmBarcode As CodeArchitects.VB6Library.VB6Frame
	Public WithEvents txtExpiration As Thermal.Utility.VB6NoBalloonTextBox
	Public WithEvents txtSerial As Thermal.Utility.VB6NoBalloonTextBox
	Public WithEvents txtCoupon As Thermal.Utility.VB6NoBalloonTextBox
	Public WithEvents cmdCoupon As Thermal.Utility.VB6CommandButtonFlat
	Public WithEvents cmdBarcode As Thermal.Utility.VB6CommandButtonFlat
	Public WithEvents cmbBarcode As CodeArchitects.VB6Library.VB6ComboBox
	Public WithEvents lblExpiration As Thermal.Utility.VB6SmoothLabel
	Public WithEvents lblSerial As Thermal.Utility.VB6SmoothLabel
	Public WithEvents lblCoupon As Thermal.Utility.VB6SmoothLabel
	Public WithEvents lblBarcodeFile As Thermal.Utility.VB6SmoothLabel
	Public WithEvents lblBarcodeStatus As Thermal.Utility.VB6SmoothLabel
	Public WithEvents lblBarcodeColor As Thermal.Utility.VB6SmoothLabel
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.frmMicr = New CodeArchitects.VB6Library.VB6Frame
        Me.cmbMicr = New CodeArchitects.VB6Library.VB6ComboBox
        Me.cmdMicr = New Thermal.Utility.VB6CommandButtonFlat
        Me.lblMicrColor = New Thermal.Utility.VB6SmoothLabel
        Me.lblMicrStatus = New Thermal.Utility.VB6SmoothLabel
        Me.lblMicrFile = New Thermal.Utility.VB6SmoothLabel
        Me.cmdSaveMe = New Thermal.Utility.VB6CommandButtonFlat
        Me.frmCashDrawer = New CodeArchitects.VB6Library.VB6Frame
        Me.cmdCashDrawer = New Thermal.Utility.VB6CommandButtonFlat
        Me.lblCashDrawerstatus = New Thermal.Utility.VB6SmoothLabel
        Me.frmMagstripe = New CodeArchitects.VB6Library.VB6Frame
        Me.cmdMagstripe = New Thermal.Utility.VB6CommandButtonFlat
        Me.cmbMagstripe = New CodeArchitects.VB6Library.VB6ComboBox
        Me.lblMagstripeFile = New Thermal.Utility.VB6SmoothLabel
        Me.lblMagstripeStatus = New Thermal.Utility.VB6SmoothLabel
        Me.lblMagstripeColor = New Thermal.Utility.VB6SmoothLabel
        Me.frmBarcode = New CodeArchitects.VB6Library.VB6Frame
        Me.txtExpiration = New Thermal.Utility.VB6NoBalloonTextBox
        Me.txtSerial = New Thermal.Utility.VB6NoBalloonTextBox
        Me.txtCoupon = New Thermal.Utility.VB6NoBalloonTextBox
        Me.cmdCoupon = New Thermal.Utility.VB6CommandButtonFlat
        Me.cmdBarcode = New Thermal.Utility.VB6CommandButtonFlat
        Me.cmbBarcode = New CodeArchitects.VB6Library.VB6ComboBox
        Me.lblExpiration = New Thermal.Utility.VB6SmoothLabel
        Me.lblSerial = New Thermal.Utility.VB6SmoothLabel
        Me.lblCoupon = New Thermal.Utility.VB6SmoothLabel
        Me.lblBarcodeFile = New Thermal.Utility.VB6SmoothLabel
        Me.lblBarcodeStatus = New Thermal.Utility.VB6SmoothLabel
        Me.lblBarcodeColor = New Thermal.Utility.VB6SmoothLabel
        Me.frmMicr.SuspendLayout()
        Me.frmCashDrawer.SuspendLayout()
        Me.frmMagstripe.SuspendLayout()
        Me.frmBarcode.SuspendLayout()
        Me.SuspendLayout()
        '
        'frmMicr
        '
        Me.frmMicr.Name = "frmMicr"
        Me.frmMicr.Size = New System.Drawing.Size(361, 113)
        Me.frmMicr.Location = New System.Drawing.Point(16, 464)
        Me.frmMicr.Caption = "Micr Reader"
        Me.frmMicr.TabIndex = 23
        Me.frmMicr.Font = New System.Drawing.Font("Calibri", 16!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.frmMicr.BackColor = System.Drawing.SystemColors.Control
        Me.frmMicr.ForeColor = System.Drawing.SystemColors.ControlText
        '
        'cmbMicr
        '
        Me.cmbMicr.Name = "cmbMicr"
        Me.cmbMicr.Size = New System.Drawing.Size(241, 32)
        Me.cmbMicr.Location = New System.Drawing.Point(112, 56)
        Me.cmbMicr.TabIndex = 25
        Me.cmbMicr.Font = New System.Drawing.Font("Calibri", 16!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        '
        'cmdMicr
        '
        Me.cmdMicr.Name = "cmdMicr"
        Me.cmdMicr.Size = New System.Drawing.Size(97, 33)
        Me.cmdMicr.Location = New System.Drawing.Point(8, 56)
        Me.cmdMicr.Caption = "Swipe"
        Me.cmdMicr.TabIndex = 24
        Me.cmdMicr.Font = New System.Drawing.Font("Calibri", 16!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdMicr.BackColor = System.Drawing.SystemColors.Control
        Me.cmdMicr.ForeColor = System.Drawing.SystemColors.ControlText
        '
        'lblMicrColor
        '
        Me.lblMicrColor.Name = "lblMicrColor"
        Me.lblMicrColor.Size = New System.Drawing.Size(89, 9)
        Me.lblMicrColor.Location = New System.Drawing.Point(16, 32)
        Me.lblMicrColor.BackColor = CodeArchitects.VB6Library.VB6Support.FromOleColor6(192)
        Me.lblMicrColor.TabIndex = 28
        Me.lblMicrColor.Font = New System.Drawing.Font("Calibri", 11!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMicrColor.AutoSize = False
        Me.lblMicrColor.ForeColor = System.Drawing.SystemColors.ControlText
        '
        'lblMicrStatus
        '
        Me.lblMicrStatus.Name = "lblMicrStatus"
        Me.lblMicrStatus.Size = New System.Drawing.Size(91, 24)
        Me.lblMicrStatus.Location = New System.Drawing.Point(112, 24)
        Me.lblMicrStatus.AutoSize = True
        Me.lblMicrStatus.Caption = "Micr Status"
        Me.lblMicrStatus.TabIndex = 27
        Me.lblMicrStatus.Font = New System.Drawing.Font("Calibri", 16!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMicrStatus.BackColor = System.Drawing.SystemColors.Control
        Me.lblMicrStatus.ForeColor = System.Drawing.SystemColors.ControlText
        '
        'lblMicrFile
        '
        Me.lblMicrFile.Name = "lblMicrFile"
        Me.lblMicrFile.Size = New System.Drawing.Size(145, 13)
        Me.lblMicrFile.Location = New System.Drawing.Point(8, 92)
        Me.lblMicrFile.AutoSize = True
        Me.lblMicrFile.Caption = "path to micr test data"
        Me.lblMicrFile.TabIndex = 26
        Me.lblMicrFile.Font = New System.Drawing.Font("Calibri", 11!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMicrFile.BackColor = System.Drawing.SystemColors.Control
        Me.lblMicrFile.ForeColor = System.Drawing.SystemColors.ControlText
        '
        'cmdSaveMe
        '
        Me.cmdSaveMe.Name = "cmdSaveMe"
        Me.cmdSaveMe.Size = New System.Drawing.Size(89, 21)
        Me.cmdSaveMe.Location = New System.Drawing.Point(280, 4)
        Me.cmdSaveMe.Caption = "Save Window"
        Me.cmdSaveMe.TabIndex = 13
        Me.ToolTip1.SetToolTip(Me.cmdSaveMe, "Save the window size and location.")
        Me.cmdSaveMe.Font = New System.Drawing.Font("Calibri", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdSaveMe.BackColor = System.Drawing.SystemColors.Control
        Me.cmdSaveMe.ForeColor = System.Drawing.SystemColors.ControlText
        '
        'frmCashDrawer
        '
        Me.frmCashDrawer.Name = "frmCashDrawer"
        Me.frmCashDrawer.Size = New System.Drawing.Size(361, 69)
        Me.frmCashDrawer.Location = New System.Drawing.Point(8, 384)
        Me.frmCashDrawer.Caption = "Cash Drawer"
        Me.frmCashDrawer.TabIndex = 2
        Me.frmCashDrawer.Font = New System.Drawing.Font("Calibri", 16!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.frmCashDrawer.BackColor = System.Drawing.SystemColors.Control
        Me.frmCashDrawer.ForeColor = System.Drawing.SystemColors.ControlText
        '
        'cmdCashDrawer
        '
        Me.cmdCashDrawer.Name = "cmdCashDrawer"
        Me.cmdCashDrawer.Size = New System.Drawing.Size(97, 33)
        Me.cmdCashDrawer.Location = New System.Drawing.Point(8, 28)
        Me.cmdCashDrawer.Caption = "Close"
        Me.cmdCashDrawer.TabIndex = 12
        Me.cmdCashDrawer.Font = New System.Drawing.Font("Calibri", 16!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCashDrawer.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCashDrawer.ForeColor = System.Drawing.SystemColors.ControlText
        '
        'lblCashDrawerstatus
        '
        Me.lblCashDrawerstatus.Name = "lblCashDrawerstatus"
        Me.lblCashDrawerstatus.Size = New System.Drawing.Size(163, 24)
        Me.lblCashDrawerstatus.Location = New System.Drawing.Point(112, 32)
        Me.lblCashDrawerstatus.AutoSize = True
        Me.lblCashDrawerstatus.Caption = "Cash Drawer Status"
        Me.lblCashDrawerstatus.TabIndex = 11
        Me.lblCashDrawerstatus.Font = New System.Drawing.Font("Calibri", 16!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCashDrawerstatus.BackColor = System.Drawing.SystemColors.Control
        Me.lblCashDrawerstatus.ForeColor = System.Drawing.SystemColors.ControlText
        '
        'frmMagstripe
        '
        Me.frmMagstripe.Name = "frmMagstripe"
        Me.frmMagstripe.Size = New System.Drawing.Size(361, 113)
        Me.frmMagstripe.Location = New System.Drawing.Point(8, 268)
        Me.frmMagstripe.Caption = "Magstripe Reader"
        Me.frmMagstripe.TabIndex = 1
        Me.frmMagstripe.Font = New System.Drawing.Font("Calibri", 16!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.frmMagstripe.BackColor = System.Drawing.SystemColors.Control
        Me.frmMagstripe.ForeColor = System.Drawing.SystemColors.ControlText
        '
        'cmdMagstripe
        '
        Me.cmdMagstripe.Name = "cmdMagstripe"
        Me.cmdMagstripe.Size = New System.Drawing.Size(97, 33)
        Me.cmdMagstripe.Location = New System.Drawing.Point(8, 56)
        Me.cmdMagstripe.Caption = "Swipe"
        Me.cmdMagstripe.TabIndex = 6
        Me.cmdMagstripe.Font = New System.Drawing.Font("Calibri", 16!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdMagstripe.BackColor = System.Drawing.SystemColors.Control
        Me.cmdMagstripe.ForeColor = System.Drawing.SystemColors.ControlText
        '
        'cmbMagstripe
        '
        Me.cmbMagstripe.Name = "cmbMagstripe"
        Me.cmbMagstripe.Size = New System.Drawing.Size(241, 32)
        Me.cmbMagstripe.Location = New System.Drawing.Point(112, 56)
        Me.cmbMagstripe.TabIndex = 4
        Me.cmbMagstripe.Font = New System.Drawing.Font("Calibri", 16!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        '
        'lblMagstripeFile
        '
        Me.lblMagstripeFile.Name = "lblMagstripeFile"
        Me.lblMagstripeFile.Size = New System.Drawing.Size(165, 17)
        Me.lblMagstripeFile.Location = New System.Drawing.Point(8, 92)
        Me.lblMagstripeFile.AutoSize = True
        Me.lblMagstripeFile.Caption = "path to 3magstripe test data"
        Me.lblMagstripeFile.TabIndex = 15
        Me.lblMagstripeFile.Font = New System.Drawing.Font("Calibri", 11!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMagstripeFile.BackColor = System.Drawing.SystemColors.Control
        Me.lblMagstripeFile.ForeColor = System.Drawing.SystemColors.ControlText
        '
        'lblMagstripeStatus
        '
        Me.lblMagstripeStatus.Name = "lblMagstripeStatus"
        Me.lblMagstripeStatus.Size = New System.Drawing.Size(137, 24)
        Me.lblMagstripeStatus.Location = New System.Drawing.Point(112, 24)
        Me.lblMagstripeStatus.AutoSize = True
        Me.lblMagstripeStatus.Caption = "Magstripe Status"
        Me.lblMagstripeStatus.TabIndex = 10
        Me.lblMagstripeStatus.Font = New System.Drawing.Font("Calibri", 16!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMagstripeStatus.BackColor = System.Drawing.SystemColors.Control
        Me.lblMagstripeStatus.ForeColor = System.Drawing.SystemColors.ControlText
        '
        'lblMagstripeColor
        '
        Me.lblMagstripeColor.Name = "lblMagstripeColor"
        Me.lblMagstripeColor.Size = New System.Drawing.Size(89, 9)
        Me.lblMagstripeColor.Location = New System.Drawing.Point(16, 32)
        Me.lblMagstripeColor.BackColor = CodeArchitects.VB6Library.VB6Support.FromOleColor6(192)
        Me.lblMagstripeColor.TabIndex = 8
        Me.lblMagstripeColor.Font = New System.Drawing.Font("Calibri", 11!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMagstripeColor.AutoSize = False
        Me.lblMagstripeColor.ForeColor = System.Drawing.SystemColors.ControlText
        '
        'frmBarcode
        '
        Me.frmBarcode.Name = "frmBarcode"
        Me.frmBarcode.Size = New System.Drawing.Size(361, 233)
        Me.frmBarcode.Location = New System.Drawing.Point(8, 32)
        Me.frmBarcode.Caption = "Barcode"
        Me.frmBarcode.TabIndex = 0
        Me.frmBarcode.Font = New System.Drawing.Font("Calibri", 16!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.frmBarcode.BackColor = System.Drawing.SystemColors.Control
        Me.frmBarcode.ForeColor = System.Drawing.SystemColors.ControlText
        '
        'txtExpiration
        '
        Me.txtExpiration.Name = "txtExpiration"
        Me.txtExpiration.Size = New System.Drawing.Size(145, 33)
        Me.txtExpiration.Location = New System.Drawing.Point(208, 192)
        Me.txtExpiration.MaxLength = 10
        Me.txtExpiration.TabIndex = 21
        Me.txtExpiration.Text = "12/31/2012"
        Me.txtExpiration.Font = New System.Drawing.Font("Calibri", 16!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        '
        'txtSerial
        '
        Me.txtSerial.Name = "txtSerial"
        Me.txtSerial.Size = New System.Drawing.Size(145, 33)
        Me.txtSerial.Location = New System.Drawing.Point(208, 152)
        Me.txtSerial.MaxLength = 10
        Me.txtSerial.TabIndex = 19
        Me.txtSerial.Text = "12345678"
        Me.txtSerial.Font = New System.Drawing.Font("Calibri", 16!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        '
        'txtCoupon
        '
        Me.txtCoupon.Name = "txtCoupon"
        Me.txtCoupon.Size = New System.Drawing.Size(145, 33)
        Me.txtCoupon.Location = New System.Drawing.Point(208, 112)
        Me.txtCoupon.MaxLength = 7
        Me.txtCoupon.TabIndex = 17
        Me.txtCoupon.Text = "COUPON"
        Me.txtCoupon.Font = New System.Drawing.Font("Calibri", 16!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        '
        'cmdCoupon
        '
        Me.cmdCoupon.Name = "cmdCoupon"
        Me.cmdCoupon.Size = New System.Drawing.Size(97, 33)
        Me.cmdCoupon.Location = New System.Drawing.Point(8, 112)
        Me.cmdCoupon.Caption = "Scan Coupon"
        Me.cmdCoupon.TabIndex = 14
        Me.cmdCoupon.Font = New System.Drawing.Font("Calibri", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCoupon.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCoupon.ForeColor = System.Drawing.SystemColors.ControlText
        '
        'cmdBarcode
        '
        Me.cmdBarcode.Name = "cmdBarcode"
        Me.cmdBarcode.Size = New System.Drawing.Size(97, 33)
        Me.cmdBarcode.Location = New System.Drawing.Point(8, 56)
        Me.cmdBarcode.Caption = "Scan"
        Me.cmdBarcode.TabIndex = 5
        Me.cmdBarcode.Font = New System.Drawing.Font("Calibri", 16!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdBarcode.BackColor = System.Drawing.SystemColors.Control
        Me.cmdBarcode.ForeColor = System.Drawing.SystemColors.ControlText
        '
        'cmbBarcode
        '
        Me.cmbBarcode.Name = "cmbBarcode"
        Me.cmbBarcode.Size = New System.Drawing.Size(241, 32)
        Me.cmbBarcode.Location = New System.Drawing.Point(112, 56)
        Me.cmbBarcode.TabIndex = 3
        Me.cmbBarcode.Font = New System.Drawing.Font("Calibri", 16!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        '
        'lblExpiration
        '
        Me.lblExpiration.Name = "lblExpiration"
        Me.lblExpiration.Size = New System.Drawing.Size(84, 24)
        Me.lblExpiration.Location = New System.Drawing.Point(112, 196)
        Me.lblExpiration.AutoSize = True
        Me.lblExpiration.Caption = "Expiration"
        Me.lblExpiration.TabIndex = 22
        Me.lblExpiration.Font = New System.Drawing.Font("Calibri", 16!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblExpiration.BackColor = System.Drawing.SystemColors.Control
        Me.lblExpiration.ForeColor = System.Drawing.SystemColors.ControlText
        '
        'lblSerial
        '
        Me.lblSerial.Name = "lblSerial"
        Me.lblSerial.Size = New System.Drawing.Size(82, 24)
        Me.lblSerial.Location = New System.Drawing.Point(112, 156)
        Me.lblSerial.AutoSize = True
        Me.lblSerial.Caption = "Serial No."
        Me.lblSerial.TabIndex = 20
        Me.lblSerial.Font = New System.Drawing.Font("Calibri", 16!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSerial.BackColor = System.Drawing.SystemColors.Control
        Me.lblSerial.ForeColor = System.Drawing.SystemColors.ControlText
        '
        'lblCoupon
        '
        Me.lblCoupon.Name = "lblCoupon"
        Me.lblCoupon.Size = New System.Drawing.Size(90, 24)
        Me.lblCoupon.Location = New System.Drawing.Point(112, 116)
        Me.lblCoupon.AutoSize = True
        Me.lblCoupon.Caption = "Coupon ID"
        Me.lblCoupon.TabIndex = 18
        Me.lblCoupon.Font = New System.Drawing.Font("Calibri", 16!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCoupon.BackColor = System.Drawing.SystemColors.Control
        Me.lblCoupon.ForeColor = System.Drawing.SystemColors.ControlText
        '
        'lblBarcodeFile
        '
        Me.lblBarcodeFile.Name = "lblBarcodeFile"
        Me.lblBarcodeFile.Size = New System.Drawing.Size(165, 17)
        Me.lblBarcodeFile.Location = New System.Drawing.Point(8, 92)
        Me.lblBarcodeFile.AutoSize = True
        Me.lblBarcodeFile.Caption = "path to barcode test data"
        Me.lblBarcodeFile.TabIndex = 16
        Me.lblBarcodeFile.Font = New System.Drawing.Font("Calibri", 11!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBarcodeFile.BackColor = System.Drawing.SystemColors.Control
        Me.lblBarcodeFile.ForeColor = System.Drawing.SystemColors.ControlText
        '
        'lblBarcodeStatus
        '
        Me.lblBarcodeStatus.Name = "lblBarcodeStatus"
        Me.lblBarcodeStatus.Size = New System.Drawing.Size(126, 24)
        Me.lblBarcodeStatus.Location = New System.Drawing.Point(112, 24)
        Me.lblBarcodeStatus.AutoSize = True
        Me.lblBarcodeStatus.Caption = "Barcode Status"
        Me.lblBarcodeStatus.TabIndex = 9
        Me.lblBarcodeStatus.Font = New System.Drawing.Font("Calibri", 16!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBarcodeStatus.BackColor = System.Drawing.SystemColors.Control
        Me.lblBarcodeStatus.ForeColor = System.Drawing.SystemColors.ControlText
        '
        'lblBarcodeColor
        '
        Me.lblBarcodeColor.Name = "lblBarcodeColor"
        Me.lblBarcodeColor.Size = New System.Drawing.Size(89, 9)
        Me.lblBarcodeColor.Location = New System.Drawing.Point(16, 32)
        Me.lblBarcodeColor.BackColor = CodeArchitects.VB6Library.VB6Support.FromOleColor6(192)
        Me.lblBarcodeColor.TabIndex = 7
        Me.lblBarcodeColor.Font = New System.Drawing.Font("Calibri", 11!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBarcodeColor.AutoSize = False
        Me.lblBarcodeColor.ForeColor = System.Drawing.SystemColors.ControlText
        '
        'frmVirtual
        '
        Me.Name = "frmVirtual"
        Me.BorderStyle = CodeArchitects.VB6Library.VBRUN.FormBorderStyleConstants.vbSizableToolWindow
        Me.Caption = "Virtual Barcode/MSR/Cash Drawer"
        Me.MaxButton = False
        Me.MinButton = False
        Me.StartUpPosition = CodeArchitects.VB6Library.VBRUN.StartUpPositionConstants.vbStartUpManual
        Me.Font = New System.Drawing.Font("Calibri", 11!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Location = New System.Drawing.Point(7, 17)
        Me.ClientSize = New System.Drawing.Size(379, 616)
        Me.Controls.Add(Me.frmMicr)
        Me.frmMicr.Controls.Add(Me.cmbMicr)
        Me.frmMicr.Controls.Add(Me.cmdMicr)
        Me.frmMicr.Controls.Add(Me.lblMicrColor)
        Me.frmMicr.Controls.Add(Me.lblMicrStatus)
        Me.frmMicr.Controls.Add(Me.lblMicrFile)
        Me.Controls.Add(Me.cmdSaveMe)
        Me.Controls.Add(Me.frmCashDrawer)
        Me.frmCashDrawer.Controls.Add(Me.cmdCashDrawer)
        Me.frmCashDrawer.Controls.Add(Me.lblCashDrawerstatus)
        Me.Controls.Add(Me.frmMagstripe)
        Me.frmMagstripe.Controls.Add(Me.cmdMagstripe)
        Me.frmMagstripe.Controls.Add(Me.cmbMagstripe)
        Me.frmMagstripe.Controls.Add(Me.lblMagstripeFile)
        Me.frmMagstripe.Controls.Add(Me.lblMagstripeStatus)
        Me.frmMagstripe.Controls.Add(Me.lblMagstripeColor)
        Me.Controls.Add(Me.frmBarcode)
        Me.frmBarcode.Controls.Add(Me.txtExpiration)
        Me.frmBarcode.Controls.Add(Me.txtSerial)
        Me.frmBarcode.Controls.Add(Me.txtCoupon)
        Me.frmBarcode.Controls.Add(Me.cmdCoupon)
        Me.frmBarcode.Controls.Add(Me.cmdBarcode)
        Me.frmBarcode.Controls.Add(Me.cmbBarcode)
        Me.frmBarcode.Controls.Add(Me.lblExpiration)
        Me.frmBarcode.Controls.Add(Me.lblSerial)
        Me.frmBarcode.Controls.Add(Me.lblCoupon)
        Me.frmBarcode.Controls.Add(Me.lblBarcodeFile)
        Me.frmBarcode.Controls.Add(Me.lblBarcodeStatus)
        Me.frmBarcode.Controls.Add(Me.lblBarcodeColor)
        Me.frmMicr.ResumeLayout(False)
        Me.frmCashDrawer.ResumeLayout(False)
        Me.frmMagstripe.ResumeLayout(False)
        Me.frmBarcode.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96!, 96!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.PerformLayout()
    End Sub
#End Region 
End Class
