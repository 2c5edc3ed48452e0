Imports System.Runtime.InteropServices
Imports CodeArchitects.VB6Library

Friend Class clsEmvStr
	Private imDummy As Short
	
	'Types for variables:
	Friend Enum emVALUE_IDX
		emVALUE_IDX_CURRENT
		emVALUE_IDX_AC1
		emVALUE_IDX_AC2
		emVALUE_IDX_FINAL
	End Enum
	
	''' <summary>
	''' sValues is indexed by emVALUE_IDX. Slot 0 holds the latest value and the other slots hold
	''' per-stage copies.
	''' </summary>
	Friend Structure P_VALUE_PAIRS_T
		Implements ICloneable
		Dim sTag As String
		Dim lLength As Integer 'for now used only when formatting a response
		Dim sFormat As String 'for now format
		Dim sOriginal As String 'the entire TAG +LENgth + value
		<MarshalAs(UnmanagedType.ByValArray, SizeConst:=4, ArraySubType:=UnmanagedType.BStr)> Dim sValues() As String 'hold all 4 values
		
		''' <summary>
		''' A structure cannot have a parameterless constructor, so this argument only exists to
		''' allocate sValues.
		''' </summary>
		Public Sub New(ByVal dummyArg As Boolean)
			InitializeUDT()
		End Sub
		
		Public Sub InitializeUDT()
			ReDim sValues(3)
		End Sub
		
		Public Function Clone() As P_VALUE_PAIRS_T
			Dim uCopy As P_VALUE_PAIRS_T = Me
			' Assigning Me copies the fields, but the array reference would still be shared, so
			' the array is copied separately.
			uCopy.sValues = VB6Support.CloneArray6(sValues, False)
			Return uCopy
		End Function
		
		Private Function ICloneable_Clone() As Object Implements ICloneable.Clone
			Return Clone()
		End Function
	End Structure
	Private omValuePairs() As P_VALUE_PAIRS_T 'the structure we use to access things
	
	Private lmCount As Integer
	
	'hopefully this is all we need
	Private smEmvMsgHdr As String
	Private lmValueIdx As emVALUE_IDX
	
	'Internal variables
	Private lmVariableCnt As Integer
	Private omOurVariables() As P_VALUE_PAIRS_T
	
	Public Sub Clear()
		
		On Error GoTo ERROR_HANDLER
		
		' Only the counts are reset. The arrays, the header and the stage index are kept and later
		' overwritten.
		lmCount = 0
		lmVariableCnt = 0
		
		Exit Sub
ERROR_HANDLER: 
		frmError.Warning("clsEmvStr.Clear", Err.Number, "Oops!")
		Exit Sub
		
	End Sub
	
	''' <summary>
	''' Returns 0 when the tag is absent, empty or cannot be converted.
	''' </summary>
	Public Function lGetEmvValue(ByVal sEmvTag As String) As Integer
		
		On Error GoTo ERROR_HANDLER
		
		Dim I As Integer
		
		lGetEmvValue = 0
		'IDX is not that important...example: lGetEmvValue("T9F02") from msg 33.05.10
		sEmvTag = UCase(sEmvTag)
		For I = 1 To lmCount
			If sEmvTag = omValuePairs(I).sTag Then
				With omValuePairs(I)
					If Len(.sValues(0)) > 0 Then
						' T9F02 is always read as decimal whatever its format letter. Otherwise
						' "a" is decimal and "h" is hex (for example "1F" gives 31), and any other
						' format returns 0.
						If sEmvTag = "T9F02" Then
							lGetEmvValue = VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(.sValues(0))
						Else
							Select Case .sFormat
								Case "a"
									lGetEmvValue = VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(.sValues(0))
								Case "h"
									lGetEmvValue = VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.lCOMclng("&H" & .sValues(0))
							End Select
						End If
					End If
				End With
				Exit For
			End If
		Next 
		
		Exit Function
ERROR_HANDLER: 
		frmError.Warning("clsEmvStr.lGetEmvValue", Err.Number, "Oops!")
		Exit Function
		
	End Function
	
	Private Sub p_MergeStr(ByVal oParse As lib_3libbase.StringParse, Optional ByRef bEmvQuickPayTransaction As Boolean = False)
		
		On Error GoTo ERROR_HANDLER
		
		Dim I As Integer
		
		For I = 1 To oParse.lCount
			Call p_MergeValuePair(oParse.sGetSegment(I), bEmvQuickPayTransaction)
		Next 
		
		
		Exit Sub
ERROR_HANDLER: 
		frmError.Warning("clsEmvStr.p_MergeStr", Err.Number, "Oops!")
		Exit Sub
		
	End Sub
	
	Private Sub p_MergeValuePair(ByVal sValuePairString As String, Optional ByRef bEmvQuickPayTransaction As Boolean = False)
		'New version handles SEPARATION string and values
		
		On Error GoTo ERROR_HANDLER
		
		Dim sTag As String
		Dim sFormat As String
		Dim lLength As Integer
		Dim sValue As String
		Dim oParse As lib_3libbase.StringParse
		Dim I As Integer
		
		sTag = ""
		sFormat = ""
		lLength = 0
		sValue = ""
		
		'if we send the string as 'a,b,c,d...a:b:c:d...a:b:c:d'
		'we can then parse it here using the string parse class
		
		'Input parameter = sValuePairString...
		oParse = New lib_3libbase.StringParse
		With oParse
			.sSeparator = ":"
			.sFullString = sValuePairString
			.bTrimNullSegments = False
			.bTrimSegments = False
			
			'This version of the message has TAG:LEN:value coming back
			'The value can actually be constructed as V:V:V:V, but we ignore that for now
			'(e.g. FINALMSG->TAG:LEN:Value1:Value2:Value3:Value4)
			sValue = .sGetSegment(3)
			For I = 4 To .lCount
				sValue = sValue & ":" & .sGetSegment(I)
			Next I
			sTag = .sGetSegment(1)
			' The length field is hex, so "0A" becomes 10.
			lLength = VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.lCOMclng("&H" & .sGetSegment(2))
			sFormat = Left(sValue, 1)
			sValue = Mid(sValue, 2)
		End With
		oParse = Nothing
		
		'now we can add the value based on which function we use...
		'lmValueIdx is the idx to the value
		If bEmvQuickPayTransaction Then
			' In a quick pay message only D1003 is kept, with fixed length, format and value;
			' every other tag in that message is dropped before it reaches the table.
			Select Case sTag
				Case "D1003"
					'this is not an E1003 - E1003 always has 4 bytes of transmission
					'quick pay will only use one byte (i.e. 00 intead of 00000000)
					lLength = 1
					sFormat = "a"
					sValue = "C" 'means we have data...
				Case Else
					Exit Sub
			End Select
		End If
		
		'See if we already have the tag and if so, replace it
		For I = 1 To lmCount
			If omValuePairs(I).sTag = sTag Then Exit For
		Next 
		
		If I <= lmCount Then
			With omValuePairs(I)
				'This is a replace
				.sTag = sTag
				.lLength = lLength
				.sFormat = sFormat
				.sOriginal = sValuePairString 'keep for compatibility to sGetEmvString
				.sValues(0) = sValue
				'but if the idx is not set to 0, then set there ALSO!
				If lmValueIdx > 0 Then .sValues(lmValueIdx) = sValue
			End With
		Else
			'this is a new one...
			lmCount = lmCount + 1
			' Element 0 is allocated but never used; pairs are kept at 1..lmCount.
			VB6ArrayMethods.RedimPreserve6(omValuePairs, 0, lmCount)
			With omValuePairs(lmCount)
				.sTag = sTag
				.lLength = lLength
				.sFormat = sFormat
				.sOriginal = sValuePairString 'keep for compatibility to sGetEmvString
				.sValues(1) = ""
				.sValues(2) = ""
				.sValues(3) = ""
				.sValues(0) = sValue
				'but if the idx is not set to 0, then set there ALSO!
				If lmValueIdx > 0 Then .sValues(lmValueIdx) = sValue
			End With
		End If
		
		Exit Sub
ERROR_HANDLER: 
		frmError.Warning("Class1.p_MergeValuePair", Err.Number, "Oops!")
		Exit Sub
		
	End Sub
	
	Private Sub p_ParseStr(ByVal oParse As lib_3libbase.StringParse)
		
		On Error GoTo ERROR_HANDLER
		
		Dim I As Integer
		
		'Only call this once per construction as it REINITIALIZES
		
		'first - clear everything....
		lmVariableCnt = 0
		
		lmCount = oParse.lCount
		If lmCount > 0 Then
			' Redim6 throws away all earlier pairs, including values already stored for other
			' stages.
			VB6ArrayMethods.Redim6(omValuePairs, 0, lmCount)
			For I = 1 To lmCount
				Call p_ParseValuePair(I, oParse.sGetSegment(I))
			Next 
		End If
		
		Exit Sub
ERROR_HANDLER: 
		frmError.Warning("clsEmvStr.p_ParseStr", Err.Number, "Oops!")
		Exit Sub
		
	End Sub
	
	Private Function p_sGetAndFormatValue(ByVal sTag As String, ByVal lValueIdx As Integer) As String
		
		On Error GoTo ERROR_HANDLER
		
		Dim I As Integer
		Dim sValue As String
		
		sValue = ""
		p_sGetAndFormatValue = ""
		
		For I = 1 To lmCount
			If omValuePairs(I).sTag = sTag Then
				sValue = omValuePairs(I).sValues(lValueIdx)
				' If the requested stage never received this tag, the latest value is used
				' instead.
				If Len(sValue) = 0 Then sValue = omValuePairs(I).sValues(0)
				Select Case sTag
					Case "T5A"
						If Len(sValue) > 4 Then
							' Masks all but the last four characters, for example
							' "1234567890123456" becomes "************3456". Values of four
							' characters or fewer are printed unchanged.
							p_sGetAndFormatValue = StrDup(Len(sValue) - 4, "*") & Right(sValue, 4)
						Else
							p_sGetAndFormatValue = sValue
						End If
					Case Else
						p_sGetAndFormatValue = sValue
				End Select
				Exit For
			End If
		Next 
		
		
		Exit Function
ERROR_HANDLER: 
		frmError.Warning("clsEmvStr.p_sGetAndFormatValue", Err.Number, "Oops!")
		Exit Function
		
	End Function
	
	Private Function p_sGetVariableDescription(ByVal sTag As String) As String
		
		On Error GoTo ERROR_HANDLER
		
		p_sGetVariableDescription = ""
		
		Select Case sTag
			Case "T5A"
				p_sGetVariableDescription = "PAN"
			Case "T82"
				p_sGetVariableDescription = "AIP"
			Case "T84"
				p_sGetVariableDescription = "Dedicated file name"
			Case "T9A"
				p_sGetVariableDescription = "Transaction Date"
			Case "T9F21"
				p_sGetVariableDescription = "Transaction Time"
			Case "T9C"
				p_sGetVariableDescription = "Transaction Type"
			Case "T5F34"
				p_sGetVariableDescription = "PAN Seq Num"
			Case "T5F2A"
				p_sGetVariableDescription = "Tran Currency Code"
			Case "T9F02"
				p_sGetVariableDescription = "Amount, authorized"
			Case "T9F03"
				p_sGetVariableDescription = "Amount, Other"
			Case "T9F08"
				p_sGetVariableDescription = "ICC App Version Num"
			Case "T9F09"
				p_sGetVariableDescription = "Term App Version Num"
			Case "T9F1A"
				p_sGetVariableDescription = "Term Country Code"
			Case "T9F33"
				p_sGetVariableDescription = "Terminal Capabilities"
			Case "T9F34"
				p_sGetVariableDescription = "CVM Results"
			Case "T9F35"
				p_sGetVariableDescription = "Terminal Type"
			Case "T9F36"
				p_sGetVariableDescription = "ATC"
			Case "T9F37"
				p_sGetVariableDescription = "Unpredictable Number"
			Case "T9F0D"
				p_sGetVariableDescription = "IAC Denial"
			Case "T9F0E"
				p_sGetVariableDescription = "IAC Online"
			Case "T9F0F"
				p_sGetVariableDescription = "IAC Default"
			Case "TDF04"
				p_sGetVariableDescription = "TAC Denial"
			Case "TDF05"
				p_sGetVariableDescription = "TAC Online"
			Case "TDF03"
				p_sGetVariableDescription = "TAC Default"
			Case "T95"
				p_sGetVariableDescription = "TVR"
			Case "T9F10"
				p_sGetVariableDescription = "Issuer Appl Data"
			Case "T9F26"
				p_sGetVariableDescription = "Appl Cryptogram"
			Case "T9F27"
				p_sGetVariableDescription = "CID"
			Case "T91"
				p_sGetVariableDescription = "Issuer Authentication Data"
			Case "T95"
				p_sGetVariableDescription = "TVR"
			Case "T9F26"
				p_sGetVariableDescription = "Appl Cryptogram"
			Case "T9F27"
				p_sGetVariableDescription = "CID"
			Case "T8A"
				p_sGetVariableDescription = "Auth Response Code"
			Case "T9B"
				p_sGetVariableDescription = "TSI"
			Case Else
				p_sGetVariableDescription = ""
		End Select
		
		
		Exit Function
ERROR_HANDLER: 
		frmError.Warning("clsEmvStr.p_sGetVariableDescription", Err.Number, "Oops!")
		Exit Function
		
	End Function
	
	Private Sub p_ParseValuePair(ByVal lValuePairIdx As Integer, ByVal sValuePairString As String)
		'This is just like the parsing of a message...but simpler....
		
		On Error GoTo ERROR_HANDLER
		
		Dim sValue As String
		Dim oParse As lib_3libbase.StringParse
		Dim I As Integer
		
		sValue = ""
		
		'if we send the string as 'a,b,c,d...a:b:c:d...a:b:c:d'
		'we can then parse it here using the string parse class
		
		oParse = New lib_3libbase.StringParse
		With oParse
			.sSeparator = ":"
			.sFullString = sValuePairString
			.bTrimNullSegments = False
			.bTrimSegments = False
			
			'This version has TAG:LEN:value coming back
			'Parse out the VALUE first because it can hold ETB and EOT separators....
			'Values CAN be constructed (value1)~(value2)~(value3)~(value4), but not right now
			'(e.g., T9A~11~980617~980618~980619~980620)
			sValue = .sGetSegment(3)
			For I = 4 To .lCount
				sValue = sValue & ":" & .sGetSegment(I)
			Next I
			
			' lValuePairIdx must lie within 1..lmCount, which p_ParseStr has already allocated.
			With omValuePairs(lValuePairIdx)
				.sTag = oParse.sGetSegment(1)
				.lLength = VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.lCOMclng("&H" & oParse.sGetSegment(2))
				.sFormat = Left(sValue, 1)
				.sOriginal = sValuePairString
				.sValues(0) = Mid(sValue, 2)
				
				'Set values all to NULL - may be important someday.....
				.sValues(1) = ""
				.sValues(2) = ""
				.sValues(3) = ""
				'but if the idx is not set to 0, then set there ALSO!
				If lmValueIdx > 0 Then .sValues(lmValueIdx) = Mid(sValue, 2)
			End With
			
		End With
		oParse = Nothing
		
		
		Exit Sub
ERROR_HANDLER: 
		frmError.Warning("Class1.p_ParseValuePair", Err.Number, "Oops!")
		Exit Sub
		
	End Sub
	
	Public Sub SaveToFile(ByVal sFileName As String)
		
		On Error GoTo ERROR_HANDLER
		
		Dim hFile As Short
		Dim I As Integer
		Dim sLine As String
		Dim sValue As String
		Dim sVariable As String
		Dim oParse As lib_3libbase.StringParse
		
		sLine = ""
		sValue = ""
		sVariable = ""
		sValue = ""
		
		'check the transaction to see if it is a DEBIT, CREDIT OR ONLINE
		hFile = FreeFile
		FileOpen(hFile, sFileName, OpenMode.Output)
		PrintLine(hFile, "Chip Transaction Report")
		PrintLine(hFile, VisualBasic6_Support.lib_3libbase_clsBaseDATE_DefInstance.sDATEformatDisplay(VisualBasic6_Support.lib_3libbase_clsBaseDATE_DefInstance.qDATEnow(), False) & " " & VisualBasic6_Support.lib_3libbase_clsTIME_DefInstance.sTIMEformatDisplay(VisualBasic6_Support.lib_3libbase_clsTIME_DefInstance.lTIMEnow()))
		PrintLine(hFile, "")
		
		'TAG parse....
		oParse = New lib_3libbase.StringParse
		oParse.sFullString = "T5A|T82|T84|T9A|T9F21|T9C|T5F34|T5F2A|T9F02|T9F03|T9F08|T9F09|T9F1A|T9F33|T9F34|T9F35|T9F36|T9F37|T9F0D|T9F0E|T9F0F|TDF04|TDF05|TDF03"
		For I = 1 To oParse.lCount
			sVariable = oParse.sGetSegment(I)
			sValue = p_sGetAndFormatValue(sVariable, emVALUE_IDX.emVALUE_IDX_AC1)
			' Tags in these lists are at most 6 characters, so the 8-column padding is never
			' negative.
			sLine = sVariable & Space(8 - Len(sVariable))
			sVariable = p_sGetVariableDescription(sVariable)
			' The description column is 30 wide. A longer description gets a single space so the
			' value still follows it.
			If Len(sVariable) > 29 Then
				sLine = sLine & sVariable & " "
			Else
				sLine = sLine & sVariable & Space(30 - Len(sVariable))
			End If
			sLine = sLine & sValue
			PrintLine(hFile, sLine)
		Next I
		' Each heading labels the block printed after it.
		PrintLine(hFile, "1st GENERATE AC")
		PrintLine(hFile, "")
		oParse = Nothing
		
		'TAG parse....
		oParse = New lib_3libbase.StringParse
		oParse.sFullString = "T95|T9F10|T9F26|T9F27"
		For I = 1 To oParse.lCount
			sVariable = oParse.sGetSegment(I)
			sValue = p_sGetAndFormatValue(sVariable, emVALUE_IDX.emVALUE_IDX_AC1)
			sLine = sVariable & Space(8 - Len(sVariable))
			sVariable = p_sGetVariableDescription(sVariable)
			If Len(sVariable) > 29 Then
				sLine = sLine & sVariable & " "
			Else
				sLine = sLine & sVariable & Space(30 - Len(sVariable))
			End If
			sLine = sLine & sValue
			PrintLine(hFile, sLine)
		Next I
		PrintLine(hFile, "2nd GENERATE AC")
		PrintLine(hFile, "")
		oParse = Nothing
		
		
		'TAG parse....
		oParse = New lib_3libbase.StringParse
		oParse.sFullString = "T91|T95|T9F26|T9F27"
		For I = 1 To oParse.lCount
			sVariable = oParse.sGetSegment(I)
			sValue = p_sGetAndFormatValue(sVariable, emVALUE_IDX.emVALUE_IDX_FINAL)
			sLine = sVariable & Space(8 - Len(sVariable))
			sVariable = p_sGetVariableDescription(sVariable)
			If Len(sVariable) > 29 Then
				sLine = sLine & sVariable & " "
			Else
				sLine = sLine & sVariable & Space(30 - Len(sVariable))
			End If
			sLine = sLine & sValue
			PrintLine(hFile, sLine)
		Next I
		PrintLine(hFile, "Final")
		PrintLine(hFile, "")
		oParse = Nothing
		
		'TAG parse....
		oParse = New lib_3libbase.StringParse
		oParse.sFullString = "T8A|T9B"
		For I = 1 To oParse.lCount
			sVariable = oParse.sGetSegment(I)
			sValue = p_sGetAndFormatValue(sVariable, emVALUE_IDX.emVALUE_IDX_FINAL)
			sLine = sVariable & Space(8 - Len(sVariable))
			sVariable = p_sGetVariableDescription(sVariable)
			If Len(sVariable) > 29 Then
				sLine = sLine & sVariable & " "
			Else
				sLine = sLine & sVariable & Space(30 - Len(sVariable))
			End If
			sLine = sLine & sValue
			PrintLine(hFile, sLine)
		Next I
		PrintLine(hFile, "")
		oParse = Nothing
		
		FileClose(hFile)
		
		Exit Sub
ERROR_HANDLER: 
		frmError.Warning("clsEmvStr.SaveToFile", Err.Number, "Oops!")
		Exit Sub
		
	End Sub
	
	Public Function sGetEmvString(Optional ByRef bNoEtb As Boolean = False) As String
		
		On Error GoTo ERROR_HANDLER
		
		Dim I As Integer
		
		sGetEmvString = ""
		sGetEmvString = smEmvMsgHdr
		' Pairs are sent back in stored order, each one preceded by a field separator. TFF20,
		' DFF20, T57 and the PAN are left out.
		For I = 1 To lmCount
			Select Case UCase(omValuePairs(I).sTag)
				Case "TFF20"
					'nothing....(for now, DFF20 is an EMV variable)
				Case "DFF20"
				Case "T57"
				Case "T5A" 'PAN
				Case Else
					sGetEmvString = sGetEmvString & Chr(28) & omValuePairs(I).sOriginal
			End Select
		Next 
		
		Exit Function
ERROR_HANDLER: 
		frmError.Warning("clsEmvStr.sGetEmvString", Err.Number, "Oops!")
		Exit Function
		
	End Function
	
	Public Function SetEmvString(ByVal sString As String, Optional ByRef bEmvQuickPayTransaction As Boolean = False) As String
		
		On Error GoTo ERROR_HANDLER
		
		Dim oParse As lib_3libbase.StringParse
		Dim I As Integer
		Dim sFile As String
		
		sFile = ""
		
		'string SHOULD have STX ETX....
		If Left(sString & " ", 1) = Chr(2) Then
			If Len(sString) > 1 Then
				sString = Right(sString, Len(sString) - 1)
			Else
				sString = ""
			End If
		End If
		If Right(" " & sString, 1) = Chr(3) Then
			If Len(sString) > 1 Then
				sString = Left(sString, Len(sString) - 1)
			Else
				sString = ""
			End If
		End If
		
		oParse = New lib_3libbase.StringParse
		
		With oParse
			.sSeparator = Chr(28)
			.sFullString = sString
			' Empty segments are dropped only at this level. The pair parsers keep them so that
			' empty value parts stay in place.
			.bTrimNullSegments = True
			.bTrimSegments = False
			' The first field-separator segment is the message header. It is removed so that only
			' value pairs are left for parsing.
			smEmvMsgHdr = .sGetSegment(1)
			.DeleteSegment(1)
		End With
		'update EMV settings based on the message
		If Left(smEmvMsgHdr & Space(6), 6) = "33.01." Then
			'this message does nothing
		ElseIf Left(smEmvMsgHdr & Space(6), 6) = "33.02." Then
			lmValueIdx = emVALUE_IDX.emVALUE_IDX_AC1
			p_ParseStr(oParse)
		ElseIf Left(smEmvMsgHdr & Space(6), 6) = "33.03." Then
			lmValueIdx = emVALUE_IDX.emVALUE_IDX_AC1
			Call p_MergeStr(oParse)
		ElseIf Left(smEmvMsgHdr & Space(6), 6) = "33.04." Then
			lmValueIdx = emVALUE_IDX.emVALUE_IDX_FINAL
			Call p_MergeStr(oParse)
		ElseIf Left(smEmvMsgHdr & Space(6), 6) = "33.05." Then
			lmValueIdx = emVALUE_IDX.emVALUE_IDX_FINAL
			'a flag to handle EMV QPC transactions...
			Call p_MergeStr(oParse, bEmvQuickPayTransaction)
		ElseIf Left(smEmvMsgHdr & Space(6), 6) = "33.07." Then
			' lmValueIdx is not set here, so the stage index from the previous message is used.
			p_ParseStr(oParse)
		End If
		'and get rid of old data
		oParse = Nothing
		
		'save for debugging purpose....
		sFile = VisualBasic6_Support.lib_3libbase_clsBaseFILE_DefInstance.sCOMfileAddPath(VisualBasic6_Support.lib_3libbase_clsBaseINI_DefInstance.sINIsysGetDirectory(VisualBasic6_Support.lib_3enum10_clsINIconst_DefInstance.sgINIDIR_DATA(), False, False), "EmvLastTrans.txt", "\", False)
		' The report file is rewritten after every message, including 33.01 and unrecognised
		' headers.
		SaveToFile(sFile)
		
		Exit Function
ERROR_HANDLER: 
		frmError.Warning("Class1.sEmvString", Err.Number, "Oops!")
		Exit Function
		
	End Function
	
	Public Sub SetVariableValue(ByVal sVariable As String, ByVal sValue As String)
		
		On Error GoTo ERROR_HANDLER
		
		Dim I As Integer
		
		'see if we have a pair STX STX index...
		For I = 1 To lmVariableCnt
			' An existing custom variable is overwritten in place. Only new names grow the array,
			' again from index 1.
			If omOurVariables(I).sTag = sVariable Then
				omOurVariables(I).sValues(0) = sValue
				Exit Sub
			End If
		Next 
		
		'Must be a NEW variable....
		lmVariableCnt = lmVariableCnt + 1
		VB6ArrayMethods.RedimPreserve6(omOurVariables, 0, lmVariableCnt)
		omOurVariables(lmVariableCnt).sTag = sVariable
		omOurVariables(lmVariableCnt).sValues(0) = sValue
		
		Exit Sub
ERROR_HANDLER: 
		frmError.Warning("clsEmvStr.SetVariableValue", Err.Number, "Oops!")
		Exit Sub
		
	End Sub
	
	Public Function sGetEmvValue(ByVal sEmvTag As String) As String
		
		On Error GoTo ERROR_HANDLER
		
		Dim I As Integer
		
		'If you want to take away something that is NOT there, then simply
		'return "".
		sGetEmvValue = ""
		
		For I = 1 To lmCount
			Select Case sEmvTag
				Case "TFF20"
					' A request for TFF20 also matches DFF20, and whichever comes first in the
					' table wins.
					If "TFF20" = omValuePairs(I).sTag Or "DFF20" = omValuePairs(I).sTag Then
						If Len(omValuePairs(I).sValues(0)) > 0 Then
							sGetEmvValue = omValuePairs(I).sValues(0)
						End If
						Exit Function
					End If
				Case Else
					If sEmvTag = omValuePairs(I).sTag Then
						If Len(omValuePairs(I).sValues(0)) > 0 Then
							sGetEmvValue = omValuePairs(I).sValues(0)
						End If
						Exit Function
					End If
			End Select
		Next 
		
		'Check customized variables...
		For I = 1 To lmVariableCnt
			If sEmvTag = omOurVariables(I).sTag Then
				If Len(omOurVariables(I).sValues(0)) > 0 Then
					sGetEmvValue = omOurVariables(I).sValues(0)
				End If
				Exit Function
			End If
		Next 
		
		
		Exit Function
ERROR_HANDLER: 
		frmError.Warning("clsEmvStr.sGetEmvValue", Err.Number, "Oops!")
		Exit Function
		
	End Function
	
	Private Sub Class_Initialize_VB6()
	End Sub
	
	Public Sub New()
		MyBase.New()
		lmCount = 0
		smEmvMsgHdr = ""
		lmVariableCnt = 0
		Class_Initialize_VB6()
	End Sub
	
	''' <summary>
	''' Makes sure the support library is initialised before any instance uses its default
	''' instances.
	''' </summary>
	Shared Sub New()
		VisualBasic6_Support.EnsureVB6LibraryInitialization()
	End Sub
End Class
