' Simulates point-of-sale input devices (a barcode scanner, a magstripe reader, a MICR reader and
' a cash drawer) so a controlling object can receive test input without hardware. MeShow must be
' called first: p_Init loads the form and fills three combo boxes from text files in the data
' directory, then the controlling object is stored, the device frames are laid out, and the status
' display is refreshed. The Arm, Disarm and OpenCashDrawer calls set flags and then call
' p_UpdateStatus, which enables each send button only while its device is armed or open. Button
' clicks pass the chosen value plus CR LF to the controlling object.
#Region "IMPORTS"
Imports CodeArchitects.VB6Library
Imports lib_3enum10.egCOM_SCREEN_SIZE
Imports lib_3libbase
#End Region
Friend Class frmVirtual

#Region "MEMBERS"
	''' <summary>
	''' Key passed to both COMformSize and COMformSizeSave, so the size work in p_BuildForm and the
	''' save in cmdSaveMe_Click use the same entry.
	''' </summary>
	Private Const smMY_NAME As String = "V-BARCODE"
	Private bmInitialized As Boolean
	''' <summary>
	''' Declared as Object, so WedgeBarcode, WedgeMagstripe, WedgeMicr and sCPNformatBarcode are
	''' resolved at run time; only the cash drawer handler casts it to retCatapult20. MeShow or
	''' SetCtl sets it.
	''' </summary>
	Private myCtl As Object
	'
	'These get set by controls on this dialog
	Private bmBarcodeArmed As Boolean
	Private bmMagstripeArmed As Boolean
	Private bmMicrArmed As Boolean
	Private bmCashDrawerOpened As Boolean
	'
	'These get set on properties
	Private smCardSwiptes() As String 'vis service accounts for magstripe
	Private lmCardSwiptCnt As Integer
	''' <summary>
	''' lmMicrCnt and smMicrs pair with cmbMicr the same way that lmCardSwiptCnt and smCardSwiptes
	''' pair with cmbMagstripe.
	''' </summary>
	Private lmMicrCnt As Integer 'vis services accounts for micr hp 33?
	Private smMicrs() As String
#End Region

#Region "PUBLIC method to arm barcode"

	Public Sub ArmBarcode()
		Try
			bmBarcodeArmed = True
			p_UpdateStatus()

		Catch ex As System.Exception
			frmError.Warning("frmVirtual.ArmBarcode", Err.Number, "Oops!")
		End Try
	End Sub
#End Region

#Region "PUBLIC method to arm magstripe"

	Public Sub ArmMagstripe()
		Try
			bmMagstripeArmed = True
			p_UpdateStatus()

		Catch ex As System.Exception
			frmError.Warning("frmVirtual.ArmMagstripe", Err.Number, "Oops!")
		End Try
	End Sub
#End Region

#Region "PUBLIC method to arm micr"

	Public Sub ArmMicr()
		Try
			bmMicrArmed = True
			p_UpdateStatus()

		Catch ex As System.Exception
			frmError.Warning("frmVirtual.ArmMicr", Err.Number, "Oops!")
		End Try
	End Sub
#End Region

#Region "PUBLIC method to disarm barcode"

	Public Sub DisarmBarcode()
		Try
			bmBarcodeArmed = False
			p_UpdateStatus()

		Catch ex As System.Exception
			frmError.Warning("frmVirtual.DisarmBarcode", Err.Number, "Oops!")
		End Try
	End Sub
#End Region

#Region "PUBLIC method to disarm magstripe"

	Public Sub DisarmMagstripe()
		Try
			bmMagstripeArmed = False
			p_UpdateStatus()

		Catch ex As System.Exception
			frmError.Warning("frmVirtual.DisarmMagstripe", Err.Number, "Oops!")
		End Try
	End Sub
#End Region

#Region "PUBLIC method to disarm Micr"

	Public Sub DisarmMicr()
		Try
			bmMicrArmed = False
			p_UpdateStatus()

		Catch ex As System.Exception
			frmError.Warning("frmVirtual.DisarmMicr", Err.Number, "Oops!")
		End Try
	End Sub
#End Region

#Region "PUBLIC method to show the form virtually"

	''' <summary>
	''' The five flags are ByRef but are only read. Any error goes to frmError.Fatal, and the form
	''' is not shown.
	''' </summary>
	Public Sub MeShow(ByRef ctl As Object, ByRef bBarcode1 As Boolean, ByRef bBarcode2 As Boolean, ByRef bMagstripe As Boolean, ByRef bCashDrawer As Boolean, ByRef bMicr As Boolean)
		On Error GoTo ERROR_PROBLEM

		' Runs before p_BuildForm so the form and its controls are loaded before the frames are
		' moved or hidden.
		p_Init()
		myCtl = ctl
		p_BuildForm(bBarcode1, bBarcode2, bMagstripe, bCashDrawer, bMicr)
		p_UpdateStatus()

		' The form is shown modeless, so the caller keeps running and can arm or disarm devices
		' while the form is open.
		Me.Show(VBRUN.FormShowConstants.vbModeless, Nothing)
		Exit Sub
		'
ERROR_PROBLEM:
		frmError.Fatal("frmVirtual.MeShow", Err.Number, "Problem showing form.")
		Resume EXIT_PROC
EXIT_PROC:
	End Sub
#End Region

#Region "PUBLIC method to open cash drawer"

	Public Sub OpenCashDrawer()
		Try
			bmCashDrawerOpened = True
			p_UpdateStatus()

		Catch ex As System.Exception
			frmError.Warning("frmVirtual.OpenCashDrawer", Err.Number, "Oops!")
		End Try
	End Sub
#End Region

#Region "PRIVATE method to build the form"

	''' <summary>
	''' Stacks the requested frames top to bottom with 120 between them and tracks the widest frame
	''' plus 240. For example, a barcode frame of 3000x1000 and a magstripe frame of 3500x800 give
	''' lY = 120, then 1240, then 2160, and lWid = 3240, then 3740. The form becomes 4040 wide and
	''' 2760 high. Either barcode flag shows the single barcode frame.
	''' </summary>
	Private Sub p_BuildForm(ByRef bBarcode1 As Boolean, ByRef bBarcode2 As Boolean, ByRef bMagstripe As Boolean, ByRef bCashDrawer As Boolean, ByRef bMicr As Boolean)
		Try
			Dim lWid As Integer
			Dim lY As Integer
			lWid = 0
			lY = 120
			If bBarcode1 Or bBarcode2 Then
				frmBarcode.Move(120, lY)
				lY = lY + frmBarcode.Height + 120
				If lWid < 240 + frmBarcode.Width Then
					lWid = 240 + frmBarcode.Width
				End If
			Else
				frmBarcode.Visible = False
			End If

			If bMagstripe Then
				frmMagstripe.Move(120, lY)
				lY = lY + frmMagstripe.Height + 120
				If lWid < 240 + frmMagstripe.Width Then
					lWid = 240 + frmMagstripe.Width
				End If
			Else
				frmMagstripe.Visible = False
			End If

			If bCashDrawer Then
				frmCashDrawer.Move(120, lY)
				lY = lY + frmCashDrawer.Height + 120
				If lWid < 240 + frmCashDrawer.Width Then
					lWid = 240 + frmCashDrawer.Width
				End If
			Else
				frmCashDrawer.Visible = False
			End If

			If bMicr Then
				frmMicr.Move(120, lY)
				lY = lY + frmMicr.Height + 120
				If lWid < 240 + frmMicr.Width Then
					lWid = 240 + frmMicr.Width
				End If
			Else
				frmMicr.Visible = False
			End If

			' Runs before the explicit Width and Height below, so the form ends with the computed
			' size.
			COMformSize(Me, frmSCREEN_LARGEST, smMY_NAME)

			Me.Width = lWid + 300
			Me.Height = lY + 600

		Catch ex As System.Exception
			frmError.Warning("frmVirtual.p_BuildForm", Err.Number, "Oops!")
		End Try
	End Sub
#End Region

#Region "PRIVATE method to initialize the form"

	''' <summary>
	''' Each of the three files is read line by line. Blank lines are skipped after trimming, and
	''' segment 1 of each remaining line becomes a combo item. A missing file leaves its combo empty
	''' and its count unchanged, but its label still shows the path.
	''' </summary>
	Private Sub p_Init()
		On Error GoTo ERROR_PROBLEM
		'
		Dim smData_Path As String
		Dim lo_file As FileLineReader
		Dim lo_sParse As StringParse
		Dim sFile As String
		Dim sLine As String
		'
		smData_Path = ""
		sFile = ""
		sLine = ""
		' Load6 must run before any control below is touched.
		VB6Methods.Load6(Me)
		bmInitialized = True
		lo_sParse = New StringParse
		'
		smData_Path = VisualBasic6_Support.lib_3libbase_clsBaseINI_DefInstance.sINIsysGetDirectory(VisualBasic6_Support.lib_3enum10_clsINIconst_DefInstance.sgINIDIR_DATA(), False, False)
		sFile = VisualBasic6_Support.lib_3libbase_clsBaseFILE_DefInstance.sCOMfileAddPath(smData_Path, "3barcode.txt", "\", False)
		lblBarcodeFile.Caption = sFile
		If VisualBasic6_Support.lib_3libbase_clsBaseFILE_DefInstance.bCOMfileExists(sFile) Then
			lo_file = New FileLineReader
			lo_file.FileOpen(sFile)
			Do While Not lo_file.bEOF
				sLine = lo_file.sFileLineInput
				sLine = Trim(sLine)
				If Len(sLine) > 0 Then
					lo_sParse.sFullString = sLine
					' Only segment 1 of a barcode line is used; the text shown in the combo is
					' exactly what gets sent.
					cmbBarcode.AddItem(lo_sParse.sGetSegment(1), -1)
				End If
			Loop
			If cmbBarcode.ListCount > 0 Then
				cmbBarcode.ListIndex = 0
			End If
			lo_file.FileClose()
		End If

		sFile = VisualBasic6_Support.lib_3libbase_clsBaseFILE_DefInstance.sCOMfileAddPath(smData_Path, "3magstripe.txt", "\", False)
		lblMagstripeFile.Caption = sFile
		If VisualBasic6_Support.lib_3libbase_clsBaseFILE_DefInstance.bCOMfileExists(sFile) Then
			' The count restarts at 0 so that array index i matches the i-th item added in this
			' loop.
			lmCardSwiptCnt = 0
			lo_file = New FileLineReader
			lo_file.FileOpen(sFile)
			Do While Not lo_file.bEOF
				sLine = lo_file.sFileLineInput
				sLine = Trim(sLine)
				If Len(sLine) > 0 Then
					lo_sParse.sFullString = sLine
					cmbMagstripe.AddItem(lo_sParse.sGetSegment(1), -1)
					' ReDim Preserve(n) gives indices 0..n, so the array grows by one each time.
					' On the third non-blank line, for example, the count is 2 and the array
					' becomes 0..2.
					ReDim Preserve smCardSwiptes(lmCardSwiptCnt)
					smCardSwiptes(lmCardSwiptCnt) = lo_sParse.sGetSegment(2)
					lmCardSwiptCnt = lmCardSwiptCnt + 1
				End If
			Loop
			If cmbMagstripe.ListCount > 0 Then
				cmbMagstripe.ListIndex = 0
			End If
			lo_file.FileClose()
		End If

		sFile = VisualBasic6_Support.lib_3libbase_clsBaseFILE_DefInstance.sCOMfileAddPath(smData_Path, "3micr.txt", "\", False)
		lblMicrFile.Caption = sFile
		If VisualBasic6_Support.lib_3libbase_clsBaseFILE_DefInstance.bCOMfileExists(sFile) Then
			lmMicrCnt = 0
			lo_file = New FileLineReader
			lo_file.FileOpen(sFile)
			Do While Not lo_file.bEOF
				sLine = lo_file.sFileLineInput
				sLine = Trim(sLine)
				If Len(sLine) > 0 Then
					lo_sParse.sFullString = sLine
					cmbMicr.AddItem(lo_sParse.sGetSegment(1), -1)
					ReDim Preserve smMicrs(lmMicrCnt)
					smMicrs(lmMicrCnt) = lo_sParse.sGetSegment(2)
					lmMicrCnt = lmMicrCnt + 1
				End If
			Loop
			If cmbMicr.ListCount > 0 Then
				cmbMicr.ListIndex = 0
			End If
			lo_file.FileClose()
		End If
		Exit Sub
		'
ERROR_PROBLEM:
		frmError.Fatal("frmVirtual.p_Init", Err.Number, "Problem initializing form.")
		Resume EXIT_PROC
EXIT_PROC:
	End Sub
#End Region

#Region "PRIVATE method to update form controls to the current device mode setting"

	''' <summary>
	''' Turns the three armed flags and the drawer flag into colors, captions and enabled buttons.
	''' The coupon button follows the barcode flag.
	''' </summary>
	Private Sub p_UpdateStatus()
		'
		If bmBarcodeArmed Then
			lblBarcodeColor.BackColor = System.Drawing.Color.Lime
			lblBarcodeStatus.Caption = "The barcode is armed."
			cmdBarcode.Enabled = True
			cmdCoupon.Enabled = True
		Else
			lblBarcodeColor.BackColor = System.Drawing.Color.Red
			lblBarcodeStatus.Caption = "The barcode is disarmed."
			cmdBarcode.Enabled = False
			cmdCoupon.Enabled = False
		End If

		' Keeps the colored bar the same width as its status text.
		lblBarcodeColor.Width = lblBarcodeStatus.Width
		'
		If bmMagstripeArmed Then
			lblMagstripeColor.BackColor = System.Drawing.Color.Lime
			lblMagstripeStatus.Caption = "The MSR is armed."
			cmdMagstripe.Enabled = True
		Else
			lblMagstripeColor.BackColor = System.Drawing.Color.Red
			lblMagstripeStatus.Caption = "The MSR is disarmed."
			cmdMagstripe.Enabled = False
		End If
		lblMagstripeColor.Width = lblMagstripeStatus.Width
		'
		If bmMicrArmed Then
			lblMicrColor.BackColor = System.Drawing.Color.Lime
			lblMicrStatus.Caption = "The MICR is armed."
			cmdMicr.Enabled = True
		Else
			lblMicrColor.BackColor = System.Drawing.Color.Red
			lblMicrStatus.Caption = "The MICR is disarmed."
			cmdMicr.Enabled = False
		End If
		lblMicrColor.Width = lblMicrStatus.Width
		'
		If bmCashDrawerOpened Then
			lblCashDrawerstatus.Caption = "OPEN"
			' The button is enabled only while the drawer is open, because clicking it simulates
			' closing the drawer.
			cmdCashDrawer.Enabled = True
		Else
			lblCashDrawerstatus.Caption = "CLOSED"
			cmdCashDrawer.Enabled = False
		End If
	End Sub
#End Region

#Region "PUBLIC method to set the higher level object "

	Public Sub SetCtl(ByRef ctl As Object)
		myCtl = ctl
	End Sub
#End Region

#Region "PRIVATE event to simulate a barcode scan"

	''' <summary>
	''' Sends the trimmed combo text, which may be typed in rather than picked from the list. Empty
	''' text sends nothing.
	''' </summary>
	Private Sub cmdBarcode_Click() Handles cmdBarcode.Click
		Dim sBarcode As String
		sBarcode = Trim(cmbBarcode.Text)
		If Len(sBarcode) > 0 Then
			myCtl.WedgeBarcode(sBarcode + vbCrLf)
		End If
	End Sub
#End Region

#Region "PRIVATE event to simulate cash drawer closing"

	''' <summary>
	''' Clears the flag, notifies the controller, and then refreshes the display, which disables
	''' this button again.
	''' </summary>
	Private Sub cmdCashDrawer_Click() Handles cmdCashDrawer.Click
		bmCashDrawerOpened = False
		DirectCast(myCtl, retCatapult20).VirtualCashDrawerClosed()
		p_UpdateStatus()
	End Sub
#End Region

#Region "PRIVATE event to simulate a coupon scan"

	Private Sub cmdCoupon_Click() Handles cmdCoupon.Click
		Dim lExpiration As Integer
		Dim sSerial As String
		Dim sCoupon As String
		Dim sBarcode As String
		' The expiration text is parsed and then checked with bDATEisDate. If the date fails the
		' check, a message is shown and nothing is sent.
		lExpiration = VisualBasic6_Support.lib_3libbase_clsBaseDATE_DefInstance.qDATEparseEagle(txtExpiration.Text)
		sBarcode = ""
		If VisualBasic6_Support.lib_3libbase_clsBaseDATE_DefInstance.bDATEisDate(lExpiration) = False Then
			MSGbx("Bad date Indy.", lib_3enum10.egMSG_INPUT.msgINPUT_NONE, "")
			Exit Sub
		End If
		'
		sBarcode = myCtl.sCPNformatBarcode(lExpiration, txtSerial.Text, txtCoupon.Text)
		' An empty result from sCPNformatBarcode is not sent.
		If Len(sBarcode) > 0 Then
			myCtl.WedgeBarcode(sBarcode + vbCrLf)
		End If
	End Sub
#End Region

#Region "PRIVATE event to simulate a magstripe scan"

	Private Sub cmdMagstripe_Click() Handles cmdMagstripe.Click
		Dim sSwipe As String
		sSwipe = ""
		' With no entries loaded, the click does nothing.
		If lmCardSwiptCnt = 0 Then
			'
		Else
			' Exits when the selection is past the loaded entries or when nothing is selected
			' (ListIndex -1). For example, with 3 entries, ListIndex 3 exits. Otherwise segment 2
			' is sent, not the visible item text.
			If lmCardSwiptCnt <= cmbMagstripe.ListIndex Then
				Exit Sub
			End If
			If cmbMagstripe.ListIndex < 0 Then
				Exit Sub
			End If
			sSwipe = smCardSwiptes(cmbMagstripe.ListIndex)
			If Len(sSwipe) > 0 Then
				myCtl.WedgeMagstripe(sSwipe + vbCrLf)
			End If
		End If
	End Sub
#End Region

#Region "PRIVATE event to simulate a Micr scan"

	Private Sub cmdMicr_Click() Handles cmdMicr.Click
		Dim sSwipe As String
		sSwipe = ""
		If lmMicrCnt = 0 Then
			'
		Else
			' Uses the same bounds checks as the magstripe handler, applied to lmMicrCnt and
			' cmbMicr.
			If lmMicrCnt <= cmbMicr.ListIndex Then
				Exit Sub
			End If
			If cmbMicr.ListIndex < 0 Then
				Exit Sub
			End If
			sSwipe = smMicrs(cmbMicr.ListIndex)
			If Len(sSwipe) > 0 Then
				myCtl.WedgeMicr(sSwipe + vbCrLf)
			End If
		End If
	End Sub
#End Region

#Region "PRIVATE method to save the dialog size and location on the screen"

	Private Sub cmdSaveMe_Click() Handles cmdSaveMe.Click
		' Stores the current size and location under smMY_NAME.
		COMformSizeSave(Me, smMY_NAME)
	End Sub
#End Region
End Class
