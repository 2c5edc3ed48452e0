<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmVirtPP
#Region "Windows Form Designer generated code "
	'Form overrides dispose to clean up the component list.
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
	Public WithEvents lstTransType As ocxw_flp32x20.IFPList
	Public WithEvents lstCard As ocxw_flp32x20.IFPList
	Public WithEvents cmdSaveWindow As Thermal.Utility.VB6CommandButtonFlat
	Public WithEvents cmdAuth As Thermal.Utility.VB6CommandButtonFlat
	Public WithEvents txtExpDate As Thermal.Utility.VB6NoBalloonTextBox
	Public WithEvents txtTotal As Thermal.Utility.VB6NoBalloonTextBox
	Public WithEvents txtCashback As Thermal.Utility.VB6NoBalloonTextBox
	Public WithEvents lblMessage As Thermal.Utility.VB6SmoothLabel
	Public WithEvents Label8 As Thermal.Utility.VB6SmoothLabel
	Public WithEvents Label13 As Thermal.Utility.VB6SmoothLabel
	Public WithEvents Label14 As Thermal.Utility.VB6SmoothLabel
	Public WithEvents Label1 As Thermal.Utility.VB6SmoothLabel
	Public WithEvents Label4 As Thermal.Utility.VB6SmoothLabel
	Public WithEvents Label5 As Thermal.Utility.VB6SmoothLabel
	Public WithEvents lblStatus As Thermal.Utility.VB6SmoothLabel
	Public WithEvents Label2 As Thermal.Utility.VB6SmoothLabel
	Public WithEvents Label3 As Thermal.Utility.VB6SmoothLabel
	Public WithEvents Label7 As Thermal.Utility.VB6SmoothLabel
	Public WithEvents Label9 As Thermal.Utility.VB6SmoothLabel
	Public WithEvents lblTotal1 As Thermal.Utility.VB6SmoothLabel
	Public WithEvents lblTotal2 As Thermal.Utility.VB6SmoothLabel
	Public WithEvents lblTotal3 As Thermal.Utility.VB6SmoothLabel
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmVirtPP))
        Me.lstTransType = ocxw_flp32x20.ListFactory.Create()
        Me.lstCard = ocxw_flp32x20.ListFactory.Create()
        Me.cmdSaveWindow = New Thermal.Utility.VB6CommandButtonFlat
        Me.cmdAuth = New Thermal.Utility.VB6CommandButtonFlat
        Me.txtExpDate = New Thermal.Utility.VB6NoBalloonTextBox
        Me.txtTotal = New Thermal.Utility.VB6NoBalloonTextBox
        Me.txtCashback = New Thermal.Utility.VB6NoBalloonTextBox
        Me.lblMessage = New Thermal.Utility.VB6SmoothLabel
        Me.Label8 = New Thermal.Utility.VB6SmoothLabel
        Me.Label13 = New Thermal.Utility.VB6SmoothLabel
        Me.Label14 = New Thermal.Utility.VB6SmoothLabel
        Me.Label1 = New Thermal.Utility.VB6SmoothLabel
        Me.Label4 = New Thermal.Utility.VB6SmoothLabel
        Me.Label5 = New Thermal.Utility.VB6SmoothLabel
        Me.lblStatus = New Thermal.Utility.VB6SmoothLabel
        Me.Label2 = New Thermal.Utility.VB6SmoothLabel
        Me.Label3 = New Thermal.Utility.VB6SmoothLabel
        Me.Label7 = New Thermal.Utility.VB6SmoothLabel
        Me.Label9 = New Thermal.Utility.VB6SmoothLabel
        Me.lblTotal1 = New Thermal.Utility.VB6SmoothLabel
        Me.lblTotal2 = New Thermal.Utility.VB6SmoothLabel
        Me.lblTotal3 = New Thermal.Utility.VB6SmoothLabel
        CType(Me.lstTransType, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lstCard, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lstTransType
        '
        DirectCast(Me.lstTransType, CodeArchitects.VB6Library.IVB6Component).Name = "lstTransType"
        Me.lstTransType.Size = New System.Drawing.Size(233, 146)
        Me.lstTransType.Location = New System.Drawing.Point(336, 144)
        Me.lstTransType.TabIndex = 20
        Me.lstTransType.BackColor = System.Drawing.SystemColors.Window
        Me.lstTransType.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lstTransType.Text = ""
        Me.lstTransType.Columns = CType(0, Short)
        Me.lstTransType.Sorted = CType(0, ocxw_flp32x20.FPListSorted)
        Me.lstTransType.SelDrawFocusRect = True
        Me.lstTransType.ColumnSeparatorChar = CType(9, Short)
        Me.lstTransType.ColumnSearch = CType(-1, Short)
        Me.lstTransType.ColumnWidthScale = 2
        Me.lstTransType.RowHeight = -1
        Me.lstTransType.MultiSelect = CType(0, ocxw_flp32x20.FPListMultiSelect)
        Me.lstTransType.WrapList = False
        Me.lstTransType.WrapWidth = 0
        Me.lstTransType.SelMax = -1
        Me.lstTransType.AutoSearch = CType(1, ocxw_flp32x20.FPListAutoSearch)
        Me.lstTransType.SearchMethod = CType(0, ocxw_flp32x20.FPListSearchMethod)
        Me.lstTransType.VirtualMode = False
        Me.lstTransType.VRowCount = 0
        Me.lstTransType.DataSync = CType(3, ocxw_flp32x20.FPListDataSync)
        Me.lstTransType.ThreeDInsideStyle = CType(0, ocxw_flp32x20.FPList3DInsideStyle)
        Me.lstTransType.ThreeDInsideHighlightColor = System.Drawing.SystemColors.Control
        Me.lstTransType.ThreeDInsideShadowColor = System.Drawing.SystemColors.WindowFrame
        Me.lstTransType.ThreeDInsideWidth = CType(1, Short)
        Me.lstTransType.ThreeDOutsideStyle = CType(0, ocxw_flp32x20.FPList3DOutsideStyle)
        Me.lstTransType.ThreeDOutsideHighlightColor = System.Drawing.Color.White
        Me.lstTransType.ThreeDOutsideShadowColor = System.Drawing.SystemColors.ControlDark
        Me.lstTransType.ThreeDOutsideWidth = CType(1, Short)
        Me.lstTransType.ThreeDFrameWidth = CType(0, Short)
        Me.lstTransType.BorderStyle = CType(1, ocxw_flp32x20.FPListBorderStyle)
        Me.lstTransType.BorderColor = System.Drawing.SystemColors.WindowFrame
        Me.lstTransType.BorderWidth = CType(1, Short)
        Me.lstTransType.ThreeDOnFocusInvert = False
        Me.lstTransType.ThreeDFrameColor = System.Drawing.SystemColors.Control
        Me.lstTransType.Appearance = CType(0, Short)
        Me.lstTransType.BorderDropShadow = CType(0, Short)
        Me.lstTransType.BorderDropShadowColor = System.Drawing.SystemColors.ControlDark
        Me.lstTransType.BorderDropShadowWidth = CType(3, Short)
        Me.lstTransType.ScrollHScale = 2
        Me.lstTransType.ScrollHInc = CType(0, Short)
        Me.lstTransType.ColsFrozen = CType(0, Short)
        Me.lstTransType.ScrollBarV = CType(1, ocxw_flp32x20.FPListScrollBar)
        Me.lstTransType.NoIntegralHeight = False
        Me.lstTransType.HighestPrecedence = CType(0, Short)
        Me.lstTransType.AllowColResize = CType(0, ocxw_flp32x20.FPListColResize)
        Me.lstTransType.AllowColDragDrop = CType(0, ocxw_flp32x20.FPListColDragDrop)
        Me.lstTransType.ReadOnly = False
        Me.lstTransType.VScrollSpecial = False
        Me.lstTransType.VScrollSpecialType = CType(0, Short)
        Me.lstTransType.EnableKeyEvents = True
        Me.lstTransType.EnableTopChangeEvent = True
        Me.lstTransType.DataAutoHeadings = True
        Me.lstTransType.DataAutoSizeCols = CType(2, ocxw_flp32x20.FPListDataAutoSizeCols)
        Me.lstTransType.SearchIgnoreCase = True
        Me.lstTransType.ScrollBarH = CType(1, ocxw_flp32x20.FPListScrollBar)
        Me.lstTransType.ColumnEdit = CType(0, Short)
        Me.lstTransType.ColumnBound = CType(0, Short)
        Me.lstTransType.Style = CType(0, Short)
        Me.lstTransType.MaxDrop = CType(0, Short)
        Me.lstTransType.ListWidth = 0
        Me.lstTransType.EditHeight = 0
        Me.lstTransType.GrayAreaColor = System.Drawing.Color.Black
        Me.lstTransType.ListLeftOffset = 0
        Me.lstTransType.ComboGap = CType(0, Short)
        Me.lstTransType.MaxEditLen = CType(0, Short)
        Me.lstTransType.VirtualPageSize = 0
        Me.lstTransType.VirtualPagesAhead = 0
        Me.lstTransType.ExtendCol = CType(0, ocxw_flp32x20.FPListExtendCol)
        Me.lstTransType.ColumnLevels = CType(1, Short)
        Me.lstTransType.ListGrayAreaColor = System.Drawing.SystemColors.InactiveBorder
        Me.lstTransType.GroupHeaderHeight = -1
        Me.lstTransType.GroupHeaderShow = False
        Me.lstTransType.AllowGrpResize = CType(0, ocxw_flp32x20.FPListColResize)
        Me.lstTransType.AllowGrpDragDrop = CType(0, ocxw_flp32x20.FPListColDragDrop)
        Me.lstTransType.MergeAdjustView = False
        Me.lstTransType.ColumnHeaderShow = False
        Me.lstTransType.ColumnHeaderHeight = -1
        Me.lstTransType.GrpsFrozen = CType(0, Short)
        Me.lstTransType.BorderGrayAreaColor = System.Drawing.SystemColors.InactiveBorder
        Me.lstTransType.ExtendRow = CType(0, ocxw_flp32x20.FPListExtendRow)
        Me.lstTransType.Font = New System.Drawing.Font("Calibri", 16.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        '
        'lstCard
        '
        DirectCast(Me.lstCard, CodeArchitects.VB6Library.IVB6Component).Name = "lstCard"
        Me.lstCard.Size = New System.Drawing.Size(241, 146)
        Me.lstCard.Location = New System.Drawing.Point(48, 144)
        Me.lstCard.TabIndex = 19
        Me.lstCard.BackColor = System.Drawing.SystemColors.Window
        Me.lstCard.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lstCard.Text = ""
        Me.lstCard.Columns = CType(0, Short)
        Me.lstCard.Sorted = CType(0, ocxw_flp32x20.FPListSorted)
        Me.lstCard.SelDrawFocusRect = True
        Me.lstCard.ColumnSeparatorChar = CType(9, Short)
        Me.lstCard.ColumnSearch = CType(-1, Short)
        Me.lstCard.ColumnWidthScale = 2
        Me.lstCard.RowHeight = -1
        Me.lstCard.MultiSelect = CType(0, ocxw_flp32x20.FPListMultiSelect)
        Me.lstCard.WrapList = False
        Me.lstCard.WrapWidth = 0
        Me.lstCard.SelMax = -1
        Me.lstCard.AutoSearch = CType(1, ocxw_flp32x20.FPListAutoSearch)
        Me.lstCard.SearchMethod = CType(0, ocxw_flp32x20.FPListSearchMethod)
        Me.lstCard.VirtualMode = False
        Me.lstCard.VRowCount = 0
        Me.lstCard.DataSync = CType(3, ocxw_flp32x20.FPListDataSync)
        Me.lstCard.ThreeDInsideStyle = CType(0, ocxw_flp32x20.FPList3DInsideStyle)
        Me.lstCard.ThreeDInsideHighlightColor = System.Drawing.SystemColors.Control
        Me.lstCard.ThreeDInsideShadowColor = System.Drawing.SystemColors.WindowFrame
        Me.lstCard.ThreeDInsideWidth = CType(1, Short)
        Me.lstCard.ThreeDOutsideStyle = CType(0, ocxw_flp32x20.FPList3DOutsideStyle)
        Me.lstCard.ThreeDOutsideHighlightColor = System.Drawing.Color.White
        Me.lstCard.ThreeDOutsideShadowColor = System.Drawing.SystemColors.ControlDark
        Me.lstCard.ThreeDOutsideWidth = CType(1, Short)
        Me.lstCard.ThreeDFrameWidth = CType(0, Short)
        Me.lstCard.BorderStyle = CType(1, ocxw_flp32x20.FPListBorderStyle)
        Me.lstCard.BorderColor = System.Drawing.SystemColors.WindowFrame
        Me.lstCard.BorderWidth = CType(1, Short)
        Me.lstCard.ThreeDOnFocusInvert = False
        Me.lstCard.ThreeDFrameColor = System.Drawing.SystemColors.Control
        Me.lstCard.Appearance = CType(0, Short)
        Me.lstCard.BorderDropShadow = CType(0, Short)
        Me.lstCard.BorderDropShadowColor = System.Drawing.SystemColors.ControlDark
        Me.lstCard.BorderDropShadowWidth = CType(3, Short)
        Me.lstCard.ScrollHScale = 2
        Me.lstCard.ScrollHInc = CType(0, Short)
        Me.lstCard.ColsFrozen = CType(0, Short)
        Me.lstCard.ScrollBarV = CType(1, ocxw_flp32x20.FPListScrollBar)
        Me.lstCard.NoIntegralHeight = False
        Me.lstCard.HighestPrecedence = CType(0, Short)
        Me.lstCard.AllowColResize = CType(0, ocxw_flp32x20.FPListColResize)
        Me.lstCard.AllowColDragDrop = CType(0, ocxw_flp32x20.FPListColDragDrop)
        Me.lstCard.ReadOnly = False
        Me.lstCard.VScrollSpecial = False
        Me.lstCard.VScrollSpecialType = CType(0, Short)
        Me.lstCard.EnableKeyEvents = True
        Me.lstCard.EnableTopChangeEvent = True
        Me.lstCard.DataAutoHeadings = True
        Me.lstCard.DataAutoSizeCols = CType(2, ocxw_flp32x20.FPListDataAutoSizeCols)
        Me.lstCard.SearchIgnoreCase = True
        Me.lstCard.ScrollBarH = CType(1, ocxw_flp32x20.FPListScrollBar)
        Me.lstCard.ColumnEdit = CType(0, Short)
        Me.lstCard.ColumnBound = CType(0, Short)
        Me.lstCard.Style = CType(0, Short)
        Me.lstCard.MaxDrop = CType(0, Short)
        Me.lstCard.ListWidth = 0
        Me.lstCard.EditHeight = 0
        Me.lstCard.GrayAreaColor = System.Drawing.Color.Black
        Me.lstCard.ListLeftOffset = 0
        Me.lstCard.ComboGap = CType(0, Short)
        Me.lstCard.MaxEditLen = CType(0, Short)
        Me.lstCard.VirtualPageSize = 0
        Me.lstCard.VirtualPagesAhead = 0
        Me.lstCard.ExtendCol = CType(0, ocxw_flp32x20.FPListExtendCol)
        Me.lstCard.ColumnLevels = CType(1, Short)
        Me.lstCard.ListGrayAreaColor = System.Drawing.SystemColors.InactiveBorder
        Me.lstCard.GroupHeaderHeight = -1
        Me.lstCard.GroupHeaderShow = False
        Me.lstCard.AllowGrpResize = CType(0, ocxw_flp32x20.FPListColResize)
        Me.lstCard.AllowGrpDragDrop = CType(0, ocxw_flp32x20.FPListColDragDrop)
        Me.lstCard.MergeAdjustView = False
        Me.lstCard.ColumnHeaderShow = False
        Me.lstCard.ColumnHeaderHeight = -1
        Me.lstCard.GrpsFrozen = CType(0, Short)
        Me.lstCard.BorderGrayAreaColor = System.Drawing.SystemColors.InactiveBorder
        Me.lstCard.ExtendRow = CType(0, ocxw_flp32x20.FPListExtendRow)
        Me.lstCard.Font = New System.Drawing.Font("Calibri", 16.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        '
        'cmdSaveWindow
        '
        DirectCast(Me.cmdSaveWindow, CodeArchitects.VB6Library.VB6CommandButton).Name = "cmdSaveWindow"
        Me.cmdSaveWindow.Size = New System.Drawing.Size(121, 25)
        Me.cmdSaveWindow.Location = New System.Drawing.Point(456, 400)
        Me.AcceptButton = Me.cmdSaveWindow
        DirectCast(Me.cmdSaveWindow, CodeArchitects.VB6Library.VB6CommandButton).Caption = "Save Window"
        Me.cmdSaveWindow.TabIndex = 18
        Me.cmdSaveWindow.Font = New System.Drawing.Font("Calibri", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DirectCast(Me.cmdSaveWindow, CodeArchitects.VB6Library.VB6CommandButton).BackColor = System.Drawing.SystemColors.Control
        Me.cmdSaveWindow.ForeColor = System.Drawing.SystemColors.ControlText
        '
        'cmdAuth
        '
        DirectCast(Me.cmdAuth, CodeArchitects.VB6Library.VB6CommandButton).Name = "cmdAuth"
        Me.cmdAuth.Size = New System.Drawing.Size(161, 33)
        Me.cmdAuth.Location = New System.Drawing.Point(416, 360)
        DirectCast(Me.cmdAuth, CodeArchitects.VB6Library.VB6CommandButton).Caption = "Authorization"
        Me.cmdAuth.TabIndex = 17
        Me.cmdAuth.Font = New System.Drawing.Font("Calibri", 16.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DirectCast(Me.cmdAuth, CodeArchitects.VB6Library.VB6CommandButton).BackColor = System.Drawing.SystemColors.Control
        Me.cmdAuth.ForeColor = System.Drawing.SystemColors.ControlText
        '
        'txtExpDate
        '
        DirectCast(Me.txtExpDate, CodeArchitects.VB6Library.VB6TextBox).Name = "txtExpDate"
        Me.txtExpDate.Size = New System.Drawing.Size(73, 32)
        Me.txtExpDate.Location = New System.Drawing.Point(224, 360)
        Me.txtExpDate.TabIndex = 13
        DirectCast(Me.txtExpDate, CodeArchitects.VB6Library.VB6TextBox).Text = "07/17"
        Me.txtExpDate.Font = New System.Drawing.Font("Calibri", 16.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        '
        'txtTotal
        '
        DirectCast(Me.txtTotal, CodeArchitects.VB6Library.VB6TextBox).Name = "txtTotal"
        Me.txtTotal.Size = New System.Drawing.Size(89, 32)
        Me.txtTotal.Location = New System.Drawing.Point(224, 312)
        DirectCast(Me.txtTotal, CodeArchitects.VB6Library.VB6TextBox).Alignment = CodeArchitects.VB6Library.VBRUN.AlignmentConstants.vbRightJustify
        Me.txtTotal.TabIndex = 12
        DirectCast(Me.txtTotal, CodeArchitects.VB6Library.VB6TextBox).Text = "100.00"
        Me.txtTotal.Font = New System.Drawing.Font("Calibri", 16.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        '
        'txtCashback
        '
        DirectCast(Me.txtCashback, CodeArchitects.VB6Library.VB6TextBox).Name = "txtCashback"
        Me.txtCashback.Size = New System.Drawing.Size(73, 32)
        Me.txtCashback.Location = New System.Drawing.Point(496, 312)
        DirectCast(Me.txtCashback, CodeArchitects.VB6Library.VB6TextBox).Alignment = CodeArchitects.VB6Library.VBRUN.AlignmentConstants.vbRightJustify
        Me.txtCashback.TabIndex = 11
        DirectCast(Me.txtCashback, CodeArchitects.VB6Library.VB6TextBox).Text = "20.00"
        Me.txtCashback.Font = New System.Drawing.Font("Calibri", 16.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        '
        'lblMessage
        '
        DirectCast(Me.lblMessage, CodeArchitects.VB6Library.VB6Label).Name = "lblMessage"
        Me.lblMessage.Size = New System.Drawing.Size(217, 25)
        Me.lblMessage.Location = New System.Drawing.Point(56, 400)
        DirectCast(Me.lblMessage, CodeArchitects.VB6Library.VB6Label).Caption = "Label6"
        Me.lblMessage.TabIndex = 21
        Me.lblMessage.Font = New System.Drawing.Font("Calibri", 16.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DirectCast(Me.lblMessage, CodeArchitects.VB6Library.VB6Label).AutoSize = False
        DirectCast(Me.lblMessage, CodeArchitects.VB6Library.VB6Label).BackColor = System.Drawing.SystemColors.Control
        Me.lblMessage.ForeColor = System.Drawing.SystemColors.ControlText
        '
        'Label8
        '
        DirectCast(Me.Label8, CodeArchitects.VB6Library.VB6Label).Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(161, 24)
        Me.Label8.Location = New System.Drawing.Point(56, 360)
        DirectCast(Me.Label8, CodeArchitects.VB6Library.VB6Label).AutoSize = True
        DirectCast(Me.Label8, CodeArchitects.VB6Library.VB6Label).Caption = "Expr Date (MM/YY)"
        Me.Label8.TabIndex = 16
        Me.Label8.Font = New System.Drawing.Font("Calibri", 16.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DirectCast(Me.Label8, CodeArchitects.VB6Library.VB6Label).BackColor = System.Drawing.SystemColors.Control
        Me.Label8.ForeColor = System.Drawing.SystemColors.ControlText
        '
        'Label13
        '
        DirectCast(Me.Label13, CodeArchitects.VB6Library.VB6Label).Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(119, 24)
        Me.Label13.Location = New System.Drawing.Point(56, 320)
        DirectCast(Me.Label13, CodeArchitects.VB6Library.VB6Label).AutoSize = True
        DirectCast(Me.Label13, CodeArchitects.VB6Library.VB6Label).Caption = "Override Total"
        Me.Label13.TabIndex = 15
        Me.Label13.Font = New System.Drawing.Font("Calibri", 16.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DirectCast(Me.Label13, CodeArchitects.VB6Library.VB6Label).BackColor = System.Drawing.SystemColors.Control
        Me.Label13.ForeColor = System.Drawing.SystemColors.ControlText
        '
        'Label14
        '
        DirectCast(Me.Label14, CodeArchitects.VB6Library.VB6Label).Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(83, 24)
        Me.Label14.Location = New System.Drawing.Point(408, 320)
        DirectCast(Me.Label14, CodeArchitects.VB6Library.VB6Label).AutoSize = True
        DirectCast(Me.Label14, CodeArchitects.VB6Library.VB6Label).Caption = "Cashback"
        Me.Label14.TabIndex = 14
        Me.Label14.Font = New System.Drawing.Font("Calibri", 16.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DirectCast(Me.Label14, CodeArchitects.VB6Library.VB6Label).BackColor = System.Drawing.SystemColors.Control
        Me.Label14.ForeColor = System.Drawing.SystemColors.ControlText
        '
        'Label1
        '
        DirectCast(Me.Label1, CodeArchitects.VB6Library.VB6Label).Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(146, 24)
        Me.Label1.Location = New System.Drawing.Point(336, 112)
        DirectCast(Me.Label1, CodeArchitects.VB6Library.VB6Label).AutoSize = True
        DirectCast(Me.Label1, CodeArchitects.VB6Library.VB6Label).Caption = "Transaction Type"
        Me.Label1.TabIndex = 10
        Me.Label1.Font = New System.Drawing.Font("Calibri", 16.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DirectCast(Me.Label1, CodeArchitects.VB6Library.VB6Label).BackColor = System.Drawing.SystemColors.Control
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        '
        'Label4
        '
        DirectCast(Me.Label4, CodeArchitects.VB6Library.VB6Label).Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(138, 24)
        Me.Label4.Location = New System.Drawing.Point(48, 112)
        DirectCast(Me.Label4, CodeArchitects.VB6Library.VB6Label).AutoSize = True
        DirectCast(Me.Label4, CodeArchitects.VB6Library.VB6Label).Caption = "Select Test Card"
        Me.Label4.TabIndex = 9
        Me.Label4.Font = New System.Drawing.Font("Calibri", 16.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DirectCast(Me.Label4, CodeArchitects.VB6Library.VB6Label).BackColor = System.Drawing.SystemColors.Control
        Me.Label4.ForeColor = System.Drawing.SystemColors.ControlText
        '
        'Label5
        '
        DirectCast(Me.Label5, CodeArchitects.VB6Library.VB6Label).Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(50, 24)
        Me.Label5.Location = New System.Drawing.Point(24, 16)
        DirectCast(Me.Label5, CodeArchitects.VB6Library.VB6Label).AutoSize = True
        DirectCast(Me.Label5, CodeArchitects.VB6Library.VB6Label).Caption = "Status"
        Me.Label5.TabIndex = 8
        Me.Label5.Font = New System.Drawing.Font("Calibri", 16.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DirectCast(Me.Label5, CodeArchitects.VB6Library.VB6Label).BackColor = System.Drawing.SystemColors.Control
        Me.Label5.ForeColor = System.Drawing.SystemColors.ControlText
        '
        'lblStatus
        '
        DirectCast(Me.lblStatus, CodeArchitects.VB6Library.VB6Label).Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(57, 24)
        Me.lblStatus.Location = New System.Drawing.Point(80, 16)
        DirectCast(Me.lblStatus, CodeArchitects.VB6Library.VB6Label).AutoSize = True
        DirectCast(Me.lblStatus, CodeArchitects.VB6Library.VB6Label).BackColor = CodeArchitects.VB6Library.VB6Support.FromOleColor6(8421631)
        DirectCast(Me.lblStatus, CodeArchitects.VB6Library.VB6Label).Caption = "Armed"
        Me.lblStatus.TabIndex = 7
        Me.lblStatus.Font = New System.Drawing.Font("Calibri", 16.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStatus.ForeColor = System.Drawing.SystemColors.ControlText
        '
        'Label2
        '
        DirectCast(Me.Label2, CodeArchitects.VB6Library.VB6Label).Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(152, 24)
        Me.Label2.Location = New System.Drawing.Point(80, 64)
        DirectCast(Me.Label2, CodeArchitects.VB6Library.VB6Label).AutoSize = True
        DirectCast(Me.Label2, CodeArchitects.VB6Library.VB6Label).Caption = "Totals from Server"
        Me.Label2.TabIndex = 6
        Me.Label2.Font = New System.Drawing.Font("Calibri", 16.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DirectCast(Me.Label2, CodeArchitects.VB6Library.VB6Label).BackColor = System.Drawing.SystemColors.Control
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        '
        'Label3
        '
        DirectCast(Me.Label3, CodeArchitects.VB6Library.VB6Label).Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(94, 24)
        Me.Label3.Location = New System.Drawing.Point(240, 24)
        DirectCast(Me.Label3, CodeArchitects.VB6Library.VB6Label).AutoSize = True
        DirectCast(Me.Label3, CodeArchitects.VB6Library.VB6Label).Caption = "Trans Total"
        Me.Label3.TabIndex = 5
        Me.Label3.Font = New System.Drawing.Font("Calibri", 16.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DirectCast(Me.Label3, CodeArchitects.VB6Library.VB6Label).BackColor = System.Drawing.SystemColors.Control
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
        '
        'Label7
        '
        DirectCast(Me.Label7, CodeArchitects.VB6Library.VB6Label).Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(100, 24)
        Me.Label7.Location = New System.Drawing.Point(472, 24)
        DirectCast(Me.Label7, CodeArchitects.VB6Library.VB6Label).AutoSize = True
        DirectCast(Me.Label7, CodeArchitects.VB6Library.VB6Label).Caption = "Health Total"
        Me.Label7.TabIndex = 4
        Me.Label7.Font = New System.Drawing.Font("Calibri", 16.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DirectCast(Me.Label7, CodeArchitects.VB6Library.VB6Label).BackColor = System.Drawing.SystemColors.Control
        Me.Label7.ForeColor = System.Drawing.SystemColors.ControlText
        '
        'Label9
        '
        DirectCast(Me.Label9, CodeArchitects.VB6Library.VB6Label).Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(91, 24)
        Me.Label9.Location = New System.Drawing.Point(360, 24)
        DirectCast(Me.Label9, CodeArchitects.VB6Library.VB6Label).AutoSize = True
        DirectCast(Me.Label9, CodeArchitects.VB6Library.VB6Label).Caption = "Food Total"
        Me.Label9.TabIndex = 3
        Me.Label9.Font = New System.Drawing.Font("Calibri", 16.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DirectCast(Me.Label9, CodeArchitects.VB6Library.VB6Label).BackColor = System.Drawing.SystemColors.Control
        Me.Label9.ForeColor = System.Drawing.SystemColors.ControlText
        '
        'lblTotal1
        '
        DirectCast(Me.lblTotal1, CodeArchitects.VB6Library.VB6Label).Name = "lblTotal1"
        Me.lblTotal1.Size = New System.Drawing.Size(94, 24)
        Me.lblTotal1.Location = New System.Drawing.Point(240, 64)
        DirectCast(Me.lblTotal1, CodeArchitects.VB6Library.VB6Label).Alignment = CodeArchitects.VB6Library.VBRUN.AlignmentConstants.vbRightJustify
        DirectCast(Me.lblTotal1, CodeArchitects.VB6Library.VB6Label).Caption = "100.00"
        Me.lblTotal1.TabIndex = 2
        Me.lblTotal1.Font = New System.Drawing.Font("Calibri", 16.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DirectCast(Me.lblTotal1, CodeArchitects.VB6Library.VB6Label).AutoSize = False
        DirectCast(Me.lblTotal1, CodeArchitects.VB6Library.VB6Label).BackColor = System.Drawing.SystemColors.Control
        Me.lblTotal1.ForeColor = System.Drawing.SystemColors.ControlText
        '
        'lblTotal2
        '
        DirectCast(Me.lblTotal2, CodeArchitects.VB6Library.VB6Label).Name = "lblTotal2"
        Me.lblTotal2.Size = New System.Drawing.Size(94, 24)
        Me.lblTotal2.Location = New System.Drawing.Point(360, 64)
        DirectCast(Me.lblTotal2, CodeArchitects.VB6Library.VB6Label).Alignment = CodeArchitects.VB6Library.VBRUN.AlignmentConstants.vbRightJustify
        DirectCast(Me.lblTotal2, CodeArchitects.VB6Library.VB6Label).Caption = "25.36"
        Me.lblTotal2.TabIndex = 1
        Me.lblTotal2.Font = New System.Drawing.Font("Calibri", 16.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DirectCast(Me.lblTotal2, CodeArchitects.VB6Library.VB6Label).AutoSize = False
        DirectCast(Me.lblTotal2, CodeArchitects.VB6Library.VB6Label).BackColor = System.Drawing.SystemColors.Control
        Me.lblTotal2.ForeColor = System.Drawing.SystemColors.ControlText
        '
        'lblTotal3
        '
        DirectCast(Me.lblTotal3, CodeArchitects.VB6Library.VB6Label).Name = "lblTotal3"
        Me.lblTotal3.Size = New System.Drawing.Size(94, 24)
        Me.lblTotal3.Location = New System.Drawing.Point(472, 64)
        DirectCast(Me.lblTotal3, CodeArchitects.VB6Library.VB6Label).Alignment = CodeArchitects.VB6Library.VBRUN.AlignmentConstants.vbRightJustify
        DirectCast(Me.lblTotal3, CodeArchitects.VB6Library.VB6Label).Caption = "47.78"
        Me.lblTotal3.TabIndex = 0
        Me.lblTotal3.Font = New System.Drawing.Font("Calibri", 16.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DirectCast(Me.lblTotal3, CodeArchitects.VB6Library.VB6Label).AutoSize = False
        DirectCast(Me.lblTotal3, CodeArchitects.VB6Library.VB6Label).BackColor = System.Drawing.SystemColors.Control
        Me.lblTotal3.ForeColor = System.Drawing.SystemColors.ControlText
        '
        'frmVirtPP
        '
        Me.Name = "frmVirtPP"
        Me.Caption = "Virtual Pin Pad"
        Me.StartUpPosition = CodeArchitects.VB6Library.VBRUN.StartUpPositionConstants.vbStartUpWindowsDefault
        Me.Font = New System.Drawing.Font("Calibri", 16.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Location = New System.Drawing.Point(-4, 10)
        Me.ClientSize = New System.Drawing.Size(591, 435)
        Me.Controls.Add(Me.lstTransType)
        Me.Controls.Add(Me.lstCard)
        Me.Controls.Add(Me.cmdSaveWindow)
        Me.Controls.Add(Me.cmdAuth)
        Me.Controls.Add(Me.txtExpDate)
        Me.Controls.Add(Me.txtTotal)
        Me.Controls.Add(Me.txtCashback)
        Me.Controls.Add(Me.lblMessage)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.Label13)
        Me.Controls.Add(Me.Label14)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.lblTotal1)
        Me.Controls.Add(Me.lblTotal2)
        Me.Controls.Add(Me.lblTotal3)
        CType(Me.lstTransType, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lstCard, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.PerformLayout()

    End Sub
#End Region
End Class
