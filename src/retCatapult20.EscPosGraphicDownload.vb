' Downloads a bitmap to an ESC/POS receipt printer as a stored graphic, and parses an extended AID
' selection message into per-AID arrays. The file routine reads the bitmap's headers, palette and
' pixel bytes into a P_MY_BITMAP_T, then passes it to the in-memory routine. That routine builds a
' GS ( L command, packs pixels eight to a byte, patches in the length bytes and queues the result
' after flushing the printer spool. Both download routines return without queuing anything unless
' the receipt printer's control language is one of the two Epson ESC/POS values. The parser resets
' and refills the module-level AID counters and arrays on each call.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports VB6 = CodeArchitects.VB6Library
Imports CodeArchitects.VB6Library
Imports Microsoft.VisualBasic.ApplicationServices
Imports lib_3libbase
Partial Public Class retCatapult20
	Inherits CodeArchitects.VB6Library.VB6UserControl
	''' <summary>
	''' Returns True only after the bitmap was read and passed on. When a check fails it returns
	''' False with sErrorMessage set; the generic text is kept when the graphic or the printer
	''' language is not supported.
	''' </summary>
	Private Function p_bESCPOSgraphicDownload(ByVal sGraphicName As String, ByVal sGraphicFile As String, ByRef sErrorMessage As String) As Object
		Dim tlBmpVar As P_MY_BITMAP_T
		Dim tlFileHdrVar As P_BITMAPFILEHEADER_T
		Dim bpRC As Object
		Dim hFile As Short
		Dim lHeaderEnd As Integer
		Try
			bpRC = False
			sErrorMessage = "Program error."
			If p_bIsRecPtrGraphicSupported(sGraphicName) = False Then GoTo eventExit
			If (tmRecPtr.sControlLanguage <> "EpsonESCPOS") And (tmRecPtr.sControlLanguage <> "EpsonESCPOS_H6000") Then
				GoTo eventExit
			End If
			If VisualBasic6_Support.lib_3libbase_clsBaseFILE_DefInstance.bCOMfileExists(sGraphicFile) = False Then
				sErrorMessage = "File does not exist."
				GoTo eventExit
			End If
			hFile = VB6FileMethods.FreeFile6(0)
			VB6FileMethods.FileOpen6(hFile, sGraphicFile, OpenMode.Binary, OpenAccess.Read, OpenShare.Default, -1)
			' Binary file positions are 1-based. The file header is read from position 1, and its
			' type field is compared with the bitmap signature value before anything else is read.
			VB6FileMethods.FileGet6(hFile, tlFileHdrVar, 1, False, False)
			If tlFileHdrVar.iBfType <> 19778 Then
				sErrorMessage = "Not a bitmap."
				VB6FileMethods.FileClose6(hFile)
				GoTo eventExit
			End If
			' The info header is read from position 15, right after the file header. lHeaderEnd
			' then points past it, and each bit depth below also moves it past the palette.
			VB6FileMethods.FileGet6(hFile, tlBmpVar.oBMIH, 15, False, False)
			lHeaderEnd = 15 + tlBmpVar.oBMIH.lBiSize
			' Each case rounds the row length up to a multiple of 4 bytes and reads a palette of
			' 4-byte entries right after the info header. For example, 1 bit per pixel with width
			' 10 gives (10+7)\8 = 2, +3 = 5, And Not 3 = 4 bytes, plus a 2-entry palette of 8
			' bytes. Any other bit count sets no row length and adds no palette.
			Select Case tlBmpVar.oBMIH.iBiBitCount
				Case 1
					tlBmpVar.lPaddedRowLen = ((tlBmpVar.oBMIH.lBiWidth + 7) \ 8 + 3) And Not 3
					lHeaderEnd = lHeaderEnd + 8
					ReDim tlBmpVar.oRGBquad(1)
					VB6FileMethods.FileGet6(hFile, tlBmpVar.oRGBquad, 15 + tlBmpVar.oBMIH.lBiSize, False, False)
				Case 4
					tlBmpVar.lPaddedRowLen = ((tlBmpVar.oBMIH.lBiWidth + 1) \ 2 + 3) And Not 3
					lHeaderEnd = lHeaderEnd + 64
					ReDim tlBmpVar.oRGBquad(15)
					VB6FileMethods.FileGet6(hFile, tlBmpVar.oRGBquad, 15 + tlBmpVar.oBMIH.lBiSize, False, False)
				Case 8
					tlBmpVar.lPaddedRowLen = (tlBmpVar.oBMIH.lBiWidth + 3) And Not 3
					lHeaderEnd = lHeaderEnd + 1024
					ReDim tlBmpVar.oRGBquad(255)
					VB6FileMethods.FileGet6(hFile, tlBmpVar.oRGBquad, 15 + tlBmpVar.oBMIH.lBiSize, False, False)
				Case 24
					' 24-bit rows have no palette; width 5 gives 15 + 3 = 18, And Not 3 = 16
					' bytes.
					tlBmpVar.lPaddedRowLen = (tlBmpVar.oBMIH.lBiWidth * 3 + 3) And Not 3
			End Select
			' Everything from lHeaderEnd to the end of the file is taken as pixel data.
			ReDim tlBmpVar.xPixels(VB6FileMethods.LOF6(hFile) - lHeaderEnd)
			VB6FileMethods.FileGet6(hFile, tlBmpVar.xPixels, lHeaderEnd, False, False)
			VB6FileMethods.FileClose6(hFile)
			' bColor is True here, so a 24-bit file is sent with a second plane.
			p_ESCPOSgraphicDownloadFromMemory(sGraphicName, tlBmpVar, True)
			bpRC = True
		Catch ex As Exception
			frmError.Warning("retCatapult20.p_bESCPOSgraphicDownload", Err.Number, "Oops!")
			' hFile stays 0 until FreeFile6 runs, so the close is attempted only when a handle was
			' obtained.
			If hFile <> 0 Then VB6FileMethods.FileClose6(hFile)
			sErrorMessage = Err.Description
		End Try
eventExit:
		p_bESCPOSgraphicDownload = bpRC
	End Function
	''' <summary>
	''' Builds the whole command in slWork and hands it to the printer queue. A failed support or
	''' language check leaves without queuing anything.
	''' </summary>
	Private Sub p_ESCPOSgraphicDownloadFromMemory(ByVal sGraphicName As String, ByRef oBitmap As P_MY_BITMAP_T, Optional ByRef bColor As Boolean = False)
		Dim slWork As String
		Dim I As Integer
		Dim x As Integer
		Dim y As Integer
		Dim iPreviousY As Integer
		Dim lWidthInBytes As Integer
		Dim lWidthInDots As Integer
		Dim lHeightInDots As Integer
		Dim bAllWhite As Byte
		Dim iVatLen As Integer
		Dim iVatHiSig As Integer
		slWork = ""
		Try
			' Signature skips the graphic support check that every other name must pass.
			Select Case sGraphicName
				Case "Signature"
					'if signature is saved b/w then we can download as looklike graphic
				Case Else
					If p_bIsRecPtrGraphicSupported(sGraphicName) = False Then GoTo eventExit
			End Select
			If (tmRecPtr.sControlLanguage <> "EpsonESCPOS") And (tmRecPtr.sControlLanguage <> "EpsonESCPOS_H6000") Then
				GoTo eventExit
			End If
			slWork = Chr(29)
			slWork = slWork & "(" & "L"
			' Positions 4 and 5 hold two zero placeholders, which are overwritten with the
			' parameter length once the command is complete.
			slWork = slWork & Chr(0) & Chr(0)
			' Each known graphic name appends its own fixed bytes. Any other name that passed the
			' support check appends none.
			Select Case sGraphicName
				Case "Signature"
					If tmRecPtr.sControlLanguage = "EpsonESCPOS_H6000" Then
						slWork = slWork & "0p0"
						slWork = slWork & Chr(1) & Chr(1)
					Else
						slWork = slWork & "0S0"
						slWork = slWork & " " & " "
					End If
				Case "ReceiptLogo1"
					slWork = slWork & "0C0"
					slWork = slWork & " " & " "
				Case "ReceiptLogo2"
					slWork = slWork & "0C0"
					slWork = slWork & "!" & "!"
			End Select
			' H6000 signatures write "1" before the size, while all others write a selector byte
			' before the size and "1" after it. Width and height follow low byte first; for
			' example, width 300 gives 44 then 1.
			If (tmRecPtr.sControlLanguage = "EpsonESCPOS_H6000") And (sGraphicName = "Signature") Then
				slWork = slWork & "1"
				slWork = slWork & VB6VariantMethods.Chr6(oBitmap.oBMIH.lBiWidth Mod 256) & VB6VariantMethods.Chr6(oBitmap.oBMIH.lBiWidth \ 256)
				slWork = slWork & VB6VariantMethods.Chr6(oBitmap.oBMIH.lBiHeight Mod 256) & VB6VariantMethods.Chr6(oBitmap.oBMIH.lBiHeight \ 256)
			Else
				If bColor And (oBitmap.oBMIH.iBiBitCount = 24) Then
					slWork = slWork & Chr(&H2)
				Else
					slWork = slWork & Chr(&H1)
				End If
				slWork = slWork & VB6VariantMethods.Chr6(oBitmap.oBMIH.lBiWidth Mod 256) & VB6VariantMethods.Chr6(oBitmap.oBMIH.lBiWidth \ 256)
				slWork = slWork & VB6VariantMethods.Chr6(oBitmap.oBMIH.lBiHeight Mod 256) & VB6VariantMethods.Chr6(oBitmap.oBMIH.lBiHeight \ 256)
				slWork = slWork & "1"
			End If
			lWidthInDots = oBitmap.oBMIH.lBiWidth
			lHeightInDots = oBitmap.oBMIH.lBiHeight
			' Rows run from y = height down to 1. Each group of pixels x to x+7 becomes one byte,
			' with pixel x in the high bit and x+7 in the low bit, so a width of 300 gives 38
			' bytes per row.
			For y = lHeightInDots To 1 Step -1
				For x = 1 To lWidthInDots Step 8
					bAllWhite = 0
					bAllWhite = bAllWhite Or p_lGetInBitMapBit(oBitmap, y, x + 7, 1) * 1
					bAllWhite = bAllWhite Or p_lGetInBitMapBit(oBitmap, y, x + 6, 1) * 2
					bAllWhite = bAllWhite Or p_lGetInBitMapBit(oBitmap, y, x + 5, 1) * 4
					bAllWhite = bAllWhite Or p_lGetInBitMapBit(oBitmap, y, x + 4, 1) * 8
					bAllWhite = bAllWhite Or p_lGetInBitMapBit(oBitmap, y, x + 3, 1) * 16
					bAllWhite = bAllWhite Or p_lGetInBitMapBit(oBitmap, y, x + 2, 1) * 32
					bAllWhite = bAllWhite Or p_lGetInBitMapBit(oBitmap, y, x + 1, 1) * 64
					bAllWhite = bAllWhite Or p_lGetInBitMapBit(oBitmap, y, x + 0, 1) * 128
					slWork = slWork & VB6VariantMethods.Chr6(bAllWhite)
				Next x
			Next y
			' Only a colour request with a 24-bit source appends a second data block. It is marked
			' "2" and built the same way with plane argument 2.
			If bColor And (oBitmap.oBMIH.iBiBitCount = 24) Then
				'[pic_data 3] = Greenish (2)
				slWork = slWork & ("2")
				For y = lHeightInDots To 1 Step -1
					For x = 1 To lWidthInDots Step 8
						bAllWhite = 0
						bAllWhite = bAllWhite Or p_lGetInBitMapBit(oBitmap, y, x + 7, 2) * 1
						bAllWhite = bAllWhite Or p_lGetInBitMapBit(oBitmap, y, x + 6, 2) * 2
						bAllWhite = bAllWhite Or p_lGetInBitMapBit(oBitmap, y, x + 5, 2) * 4
						bAllWhite = bAllWhite Or p_lGetInBitMapBit(oBitmap, y, x + 4, 2) * 8
						bAllWhite = bAllWhite Or p_lGetInBitMapBit(oBitmap, y, x + 3, 2) * 16
						bAllWhite = bAllWhite Or p_lGetInBitMapBit(oBitmap, y, x + 2, 2) * 32
						bAllWhite = bAllWhite Or p_lGetInBitMapBit(oBitmap, y, x + 1, 2) * 64
						bAllWhite = bAllWhite Or p_lGetInBitMapBit(oBitmap, y, x + 0, 2) * 128
						slWork = slWork & VB6VariantMethods.Chr6(bAllWhite)
					Next x
				Next y
			End If
			' The length counts every byte after the first five, with the low byte at position 4
			' and the high byte at position 5. A 1005-character command gives 1000, stored as 232
			' and 3.
			Mid(slWork, 3 + 1, 1) = VB6VariantMethods.Chr6((VB6Methods.Len6(slWork) - 5) Mod 256)
			iVatLen = (VB6Methods.Len6(slWork) - 5) \ 256
			' A high byte above 255 does not fit, so the graphic is rejected through the DoError
			' event and nothing is queued.
			If iVatLen > 255 Then
				DoErrorEventDispatcher.Raise(Me, "DoError", "p_ESCPOSgraphicDownloadFromMemory", CType(-1, eretErrCode), "Graphic too large.")
				GoTo eventExit
			End If
			Mid(slWork, 3 + 2, 1) = VB6VariantMethods.Chr6(iVatLen)
			' For interface type 4 the command is wrapped with an ESC "|" prefix, its decimal
			' length and "E".
			If tmRecPtr.lIntType = 4 Then
				slWork = Chr(&H1B) & "|" & VB6Methods.Len6(slWork) & "E" & slWork
			End If
			' The spool is flushed before the graphic is queued.
			p_FlushPtrSpool()
			p_RecPtrQueue(slWork)
		Catch ex As Exception
			frmError.Warning("retCatapult20.p_ESCPOSgraphicDownloadFromMemory", Err.Number, "Oops!")
		End Try
eventExit:
	End Sub
	''' <summary>
	''' Fills the extended AID arrays from a message whose segments are separated by character 28.
	''' Each call starts the counts from zero.
	''' </summary>
	Private Sub p_ExtAidSelectionnMsgParse(ByVal sMessage As String)
		Dim slWork As String
		Dim slWork2 As String
		Dim tlStringParse As StringParse
		Dim tlStringParse2 As StringParse
		Dim I As Integer
		Dim slAid As String
		Dim slCardType As String
		Dim slPriority As String
		slWork = ""
		slAid = ""
		slWork2 = ""
		slCardType = ""
		slPriority = ""
		Try
			lmExtAidCount = 0
			lmExtAidDebitCnt = 0
			lmExtAidCreditCnt = 0
			'DT 2887
			'GCFA204020003T4F:A0000001523010 - visa debit
			'A0000000031010 - visa
			'A0000000032010 - visa
			'A0000000033010 - visa electron
			'A0000000041010 - mastercard
			'A0000000042010 - maestro
			'A0000000043060 - maestro uk
			'A0000000044010 - mastercard
			'A0000000049999 new aid
			'A0000000050010 - Diners Club International
			'A0000000651010 - JCB
			'A0000000152010 - DISCOVER
			'A0000002501018 - AMEX
			'A0000001544010 - DBS
			'A0000001523010   visa debit
			'A0000000980840 - NL PINbased (debit)
			'A0000000981008 - NL Credit
			'A0000000651010 - JCB
			'A0000001544010 - China Union Pay
			'T4F:A0000000042203  - maestro   Credit
			'T4F:A0000000043060  - maestro uk  Debit
			'A0000000980840 - NL PINbased (debit)
			'A0000001523010   visa debit
			If Asc(Strings.Left(sMessage, 1)) = 2 Then
				' A leading character 2 is dropped. An empty message makes Asc raise, which ends
				' in the Catch.
				sMessage = Strings.Right(sMessage, VB6Methods.Len6(sMessage) - 1)
			End If
			' A trailing character 3 is dropped the same way.
			If Asc(Strings.Right(sMessage, 1)) = 3 Then
				sMessage = Strings.Left(sMessage, VB6Methods.Len6(sMessage) - 1)
			End If
			tlStringParse2 = New StringParse
			tlStringParse2.sSeparator = VB6VariantMethods.Chr6(28S)
			tlStringParse2.sFullString = sMessage
			' Segments are numbered from 1, and the first one is skipped.
			For I = 2 To tlStringParse2.lCount
				slWork = tlStringParse2.sGetSegment(I)
				' A T4F segment opens a new entry. The parallel arrays grow by one with Preserve,
				' so earlier entries keep their values and index 0 stays unused.
				If "T4F" = Strings.Left(slWork & Space(3), 3) Then
					lmExtAidCount = lmExtAidCount + 1
					ReDim Preserve smExtAidTags(lmExtAidCount)
					ReDim Preserve smExtAidAids(lmExtAidCount)
					ReDim Preserve smExtAidCardTypes(lmExtAidCount)
					ReDim Preserve lmExtAidPriorities(lmExtAidCount)
					smExtAidTags(lmExtAidCount) = ""
					lmExtAidPriorities(lmExtAidCount) = 0
					slWork2 = slWork
					' The card type defaults to "B" and becomes "A" when the AID starts with any
					' of the five prefixes checked below.
					slCardType = "B" 'credit
					tlStringParse = New StringParse
					tlStringParse.sSeparator = ":"
					tlStringParse.sFullString = slWork2
					' The AID is the third colon-separated part with its first character dropped.
					slWork2 = tlStringParse.sGetSegment(3)
					slWork2 = Strings.Right(slWork2, VB6Methods.Len6(slWork2) - 1)
					smExtAidAids(lmExtAidCount) = slWork2
					tlStringParse = Nothing
					'DT 2887
					slAid = "A0000000042203" 'Maestro
					If Strings.Left(slWork2 & Space(VB6Methods.Len6(slAid)), VB6Methods.Len6(slAid)) = slAid Then
						slCardType = "A"
					End If
					slAid = "A0000000043060" 'Maestro UK
					If Strings.Left(slWork2 & Space(VB6Methods.Len6(slAid)), VB6Methods.Len6(slAid)) = slAid Then
						slCardType = "A"
					End If
					slAid = "A0000000980840" 'NL PINbased (debit)
					If Strings.Left(slWork2 & Space(VB6Methods.Len6(slAid)), VB6Methods.Len6(slAid)) = slAid Then
						slCardType = "A"
					End If
					slAid = "A0000001524010" 'JCDbased (debit)
					If Strings.Left(slWork2 & Space(VB6Methods.Len6(slAid)), VB6Methods.Len6(slAid)) = slAid Then
						slCardType = "A"
					End If
					slAid = "A0000000033010" 'Visa (debit)
					If Strings.Left(slWork2 & Space(VB6Methods.Len6(slAid)), VB6Methods.Len6(slAid)) = slAid Then
						slCardType = "A"
					End If
					smExtAidCardTypes(lmExtAidCount) = slCardType
					' Only types A and B are counted; the other cases count nothing.
					If lmExtAidCount > 0 Then
						Select Case slCardType
							Case "A" 'Debit
								lmExtAidDebitCnt = lmExtAidDebitCnt + 1
							Case "B" 'Credit
								lmExtAidCreditCnt = lmExtAidCreditCnt + 1
							Case "C" 'Prepaid
							Case "D" 'Company Credit
							Case "E" 'Company Prepaid
							Case "F" 'Cash Advance
							Case "G" 'Inquiry
							Case "H" 'Debit Loyalty
						End Select
					End If
				End If
				' A T87 segment sets the priority of the latest entry and keeps only its low four
				' bits, so 18 becomes 2.
				If "T87" = Strings.Left(slWork & Space(3), 3) Then
					tlStringParse = New StringParse
					tlStringParse.sSeparator = ":"
					tlStringParse.sFullString = slWork
					slPriority = tlStringParse.sGetSegment(3)
					slPriority = Strings.Right(slPriority, VB6Methods.Len6(slPriority) - 1)
					lmExtAidPriorities(lmExtAidCount) = VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(slPriority) And 15
					tlStringParse = Nothing
				End If
				' Once an entry exists, every following segment is appended to that entry's tag
				' string, followed by character 28. This includes the entry's own T4F segment and
				' any T87 segment.
				If lmExtAidCount > 0 Then
					smExtAidTags(lmExtAidCount) = smExtAidTags(lmExtAidCount) & slWork & VB6VariantMethods.Chr6(28S)
				End If
			Next I
			tlStringParse2 = Nothing
		Catch ex As Exception
			frmError.Warning("retCatapult20.p_ExtAidSelectionnMsgParse", Err.Number, "Oops!")
		End Try
	End Sub
End Class
