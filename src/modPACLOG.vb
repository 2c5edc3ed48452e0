' Keeps an optional plain-text trace log for the terminal, enabled only by the "PacLogging" system
' preference. PACLOGopen must run first: it reads that preference, builds the log path in the temp
' directory and writes a "created" or "resumed" header. PACLOGwriteLine and PACLOGclose then share
' the module's path and on/off flag, and do nothing while logging is off. Every write opens the
' file, appends one line and closes it, so no handle stays open between calls.
Option Strict Off
Option Explicit On

Imports lib_3libbase
Imports lib_3enum10
Imports CodeArchitects.VB6Library
Module modPACLOG
	
	''' <summary>
	''' Full log path; set only by PACLOGopen and used by every later append.
	''' </summary>
	Dim smPacLogFile As String = ""
	
	''' <summary>
	''' False until PACLOGopen reads the preference, so writes made before opening are silently
	''' dropped.
	''' </summary>
	Dim bmPacLogging As Boolean
	
	
	''' <summary>
	''' Only logs a final line, because no file handle is held open between writes.
	''' </summary>
	Public Sub PACLOGclose()
		
		On Error GoTo PACLOGclose_Error
		If Not (bmPacLogging) Then Exit Sub
		PACLOGwriteLine("PAC Logging", "Shutting Down")
		
		Exit Sub
PACLOGclose_Error: 
		
		frmError.Warning("modPACLOG.PACLOGclose", Err.Number, "Oops!")
	End Sub
	
	
	Public Sub PACLOGopen()
		
		On Error GoTo PACLOGopen_Error
		
		Dim [iF] As Short
		Dim lFileDate As Integer
        Dim sBuildVersion As String = ""
        Dim sSuffix As String = ""

        ' The flag is read before the early exit, so a later reopen with the preference off turns
        ' logging off.
        bmPacLogging = clsBaseINI.bINIsysGetPreference("PacLogging", False)
        If (bCOMmodeAlternate()) Then sSuffix = "a" Else sSuffix = ""
        If Not (bmPacLogging) Then Exit Sub
        sBuildVersion = clsBaseINI.sINIsysReadString("PCO", "BuildVersion", "25.xxxx")
        smPacLogFile = clsBaseINI.sINIsysGetDirectory(clsINIconst.sgINIDIR_TEMP(), False, False) & "\PAC" & Format6(clsBaseDATETIME.sDATETIMEformatSpecific(clsBaseDATETIME.tDATETIMEnow(), "D"), "00", 0, 0) & sSuffix & ".log"
        ' The name repeats for the same day in every month, so a file left from an earlier month
        ' or year is deleted and recreated rather than appended to.
        If (clsBaseFILE.bCOMfileExists(smPacLogFile)) Then
            lFileDate = clsBaseDATETIME.tDATETIMEfileDateTime(smPacLogFile, False).qDate
            If ((clsBaseDATE.lDATEpartMonth(lFileDate) <> clsBaseDATE.lDATEpartMonth(clsBaseDATE.qDATEnow())) Or (clsBaseDATE.lDATEpartYear(lFileDate) <> clsBaseDATE.lDATEpartYear(clsBaseDATE.qDATEnow()))) Then
                If Not (clsBaseFILE.bCOMfileDelete(smPacLogFile, True)) Then
                    frmError.Warning("MACRO.p_sGetLogFileName", 1, "Can't delete log file (" & smPacLogFile & ")")
                    ' Turning logging off stops later writes from appending to the stale file that
                    ' could not be removed.
                    bmPacLogging = False
                    Exit Sub
                End If
            Else
                [iF] = FreeFile6()
                FileOpen6([iF], smPacLogFile, OpenMode.Append)
                ' Tab-only lines set the resumed header apart from the previous session's entries.
                FilePrintLine6([iF], vbTab)
                FilePrintLine6([iF], vbTab & "PAC Log for Terminal " & clsBaseINI.sINIsysReadString("TCPIP", "Terminal", "001") & " resumed on " & clsBaseDATETIME.sDATETIMEformatSpecific(clsBaseDATETIME.tDATETIMEnow(), "MM/DD/YYYY HH:MM:SS AMPM"))
                FilePrintLine6([iF], vbTab & vbTab & "Client SW Level = " & sBuildVersion)
                FilePrintLine6([iF], vbTab)
                FileClose6([iF])
                Exit Sub
            End If
        End If

        ' Reached when no file exists or the stale one was deleted; Output mode creates or
        ' truncates it.
        [iF] = FreeFile6()
        FileOpen6([iF], smPacLogFile, OpenMode.Output)
        FilePrintLine6([iF], vbTab & "PAC Log for Terminal " & clsBaseINI.sINIsysReadString("TCPIP", "Terminal", "001") & " created on " & clsBaseDATETIME.sDATETIMEformatSpecific(clsBaseDATETIME.tDATETIMEnow(), "MM/DD/YYYY HH:MM:SS AMPM"))
        FilePrintLine6([iF], vbTab & vbTab & "Client SW Level = " & sBuildVersion)
        FilePrintLine6([iF], vbTab)
        FileClose6([iF])
		
		Exit Sub
PACLOGopen_Error: 
		
		frmError.Warning("modPACLOG.PACLOGopen", Err.Number, "Oops!")
	End Sub
	
	
	Public Sub PACLOGwriteLine(ByRef sCallingRoutine As String, ByRef sMessage As String)
		
		On Error GoTo PACLOGwriteLine_Error
		
		Dim [iF] As Short
		Dim sTime As String
		If Not (bmPacLogging) Then Exit Sub
        ' Each entry reads "time: routine: message", using only the time of day because the file
        ' is already date-scoped.
        sTime = clsBaseDATETIME.sDATETIMEformatSpecific(clsBaseDATETIME.tDATETIMEnow(), "HH:MM:SS AMPM")
		
		[iF] = FreeFile6()
		FileOpen6([iF], smPacLogFile, OpenMode.Append)
		FilePrintLine6([iF], sTime & ": " & sCallingRoutine & ": " & sMessage)
		FileClose6([iF])
		
		Exit Sub
PACLOGwriteLine_Error: 
		
		frmError.Warning("modPACLOG.PACLOGwriteLine", Err.Number, "Oops!")
		' A handle is released only if one was allocated before the error, so a failed open does
		' not leak it.
		If [iF] <> 0 Then FileClose6([iF])
	End Sub
	
	''' <summary>
	''' Builds a data-directory name such as "PAC07.3kl" on the 7th (with "a" appended in alternate
	''' mode), deleting any file of that name last written in another month or year. Its error
	''' handler returns whatever name was built so far.
	''' </summary>
	Private Function p_sGetLogFileName() As String
		
		On Error GoTo p_sGetLogFileName_Error
		
		Dim sFileName As String
        Dim sPartName As String = ""
        Dim lFileDate As Integer
        Dim sSuffix As String = ""
		sFileName = ""
        sPartName = "PAC"
        If Len6(sPartName) < 1 Then sPartName = Left(clsAPPID.sAPPIDmyMessageName(), 3)
        If (bCOMmodeAlternate()) Then sSuffix = "a" Else sSuffix = ""

		sFileName = clsBaseFILE.sCOMfileAddPath(clsBaseINI.sINIsysGetDirectory(clsINIconst.sgINIDIR_DATA(), False, False), sPartName & Format6(clsBaseDATE.lDATEpartDay(clsBaseDATE.qDATEnow()), "00", 0, 0) & sSuffix & ".3kl", "\", False)
        If (clsBaseFILE.bCOMfileExists(sFileName)) Then
            lFileDate = clsBaseDATETIME.tDATETIMEfileDateTime(sFileName, False).qDate
            If ((clsBaseDATE.lDATEpartMonth(lFileDate) <> clsBaseDATE.lDATEpartMonth(clsBaseDATE.qDATEnow())) Or (clsBaseDATE.lDATEpartYear(lFileDate) <> clsBaseDATE.lDATEpartYear(clsBaseDATE.qDATEnow()))) Then
                If Not (clsBaseFILE.bCOMfileDelete(sFileName, True)) Then
                    frmError.Warning("MACRO.p_sGetLogFileName", 1, "Can't delete log file (" & sFileName & ")")
                End If
            End If
        End If

        p_sGetLogFileName = sFileName
		
		Exit Function
p_sGetLogFileName_Error: 
		
		frmError.Fatal("modShareMACRO.p_sGetLogFileName", Err.Number, "Oops!")
		p_sGetLogFileName = sFileName
	End Function
End Module
