Option Explicit On
Imports System.IO

Namespace Global.lib_3libbase

    ''' <summary>
    ''' Retail device settings. A device's keys live in the [Devices] section of the system INI as
    ''' "&lt;Device&gt;|&lt;key&gt;", the key being a path of "|"-separated parts ("z.com.port|s.baud"): "z." names a
    ''' group, the leaf's prefix gives its type ("s." text, "b." True/False, "l." whole number).
    ''' Model defaults come from 3retdef.ini (next to 3setup.ini, else in the Drivers folder): one
    ''' section per model ShortName, same key syntax; a key may repeat to list several values.
    ''' </summary>
    Public Class clsRETINI
        Public Const sDEFAULTS_INI_NAME As String = "3retdef.ini"
        Private Const smDEVICES As String = "Devices"
        Private Shared ReadOnly moCursors As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)

        ''' <summary>Drops cached files and the First/Next cursors, so the configuration is read again.</summary>
        Public Shared Sub RETINIreinit()
            IniStore.ClearAll()
            SyncLock moCursors
                moCursors.Clear()
            End SyncLock
        End Sub

        Private Shared Function sDefaultsFile() As String
            Dim sFile As String = Path.Combine(clsBaseINI.sINIsysFolder, sDEFAULTS_INI_NAME)
            If File.Exists(sFile) Then Return sFile
            Dim sDrivers As String = clsBaseINI.sINIsysReadString("Drivers", "Docdirectory", "")
            If sDrivers.Length = 0 Then sDrivers = "Drivers"
            sDrivers = clsBaseINI.sLocalPath(sDrivers)
            If Not Path.IsPathRooted(sDrivers) Then sDrivers = Path.Combine(clsBaseINI.sINIsysFolder, sDrivers)
            Return Path.Combine(sDrivers, sDEFAULTS_INI_NAME)
        End Function

        Private Shared Function oDefaults(ByVal sShortName As String, ByVal sKey As String) As List(Of String)
            If String.IsNullOrEmpty(sShortName) OrElse String.IsNullOrEmpty(sKey) Then Return New List(Of String)
            Return IniStore.Open(sDefaultsFile()).GetValues(sShortName.Trim(), sKey)
        End Function

        ''' <summary>Default for an unset key, by the type prefix of its last part, so callers' conversions never throw.</summary>
        Private Shared Function sTypedDefault(ByVal sKey As String) As String
            Dim sLeaf As String = sKey
            Dim i As Integer = sLeaf.LastIndexOf("|"c)
            If i >= 0 Then sLeaf = sLeaf.Substring(i + 1)
            sLeaf = sLeaf.Trim().ToLowerInvariant()
            If sLeaf.StartsWith("b.") Then Return "False"
            If sLeaf.StartsWith("l.") Then Return "0"
            Return ""
        End Function

        ''' <summary>Stored Interface text in the exact spelling of clsRETINIconst (callers compare with "="); a number is taken as the InterfaceType value.</summary>
        Private Shared Function sCanonicalInterface(ByVal sValue As String) As String
            Dim s As String = sValue.Trim()
            For Each sKnown As String In lib_3enum10.clsRETINIconst.asAllInterfaces
                If String.Equals(s, sKnown, StringComparison.OrdinalIgnoreCase) Then Return sKnown
            Next
            Dim l As Integer
            If clsBaseINI.bParseLong(s, l) Then
                Dim sByNumber As String = lib_3enum10.clsRETINIconst.sInterfaceFromType(l)
                If sByNumber.Length > 0 Then Return sByNumber
            End If
            Return s
        End Function

        ''' <summary>
        ''' A device setting: [Devices] "&lt;sSection&gt;|&lt;sKey&gt;"; when unset and bUseDefault, the model default of
        ''' the device's ShortName; when still unset, the typed default of the key ("False", "0" or "").
        ''' </summary>
        Public Shared Function sRETINIgetVariable(ByVal sSection As String, ByVal sKey As String, Optional ByVal bUseDefault As Boolean = True) As String
            If String.IsNullOrEmpty(sSection) OrElse String.IsNullOrEmpty(sKey) Then Return sTypedDefault(If(sKey, ""))
            Dim sValue As String = Nothing
            Dim bFound As Boolean = IniStore.Open(clsBaseINI.sINIsysFileName).TryGet(smDEVICES, sSection & "|" & sKey, sValue)
            If Not bFound AndAlso bUseDefault Then
                Dim sShortName As String = clsBaseINI.sINIsysReadString(smDEVICES, sSection & "|ShortName", "")
                Dim oValues As List(Of String) = oDefaults(sShortName, sKey)
                If oValues.Count > 0 Then sValue = oValues(0) : bFound = True
            End If
            If Not bFound Then Return sTypedDefault(sKey)
            If String.Equals(sKey, "Interface", StringComparison.OrdinalIgnoreCase) Then Return sCanonicalInterface(sValue)
            Return sValue
        End Function

        ''' <summary>The first model default of sKey for sShortName, "" when none.</summary>
        Public Shared Function sRETINIgetDefault(ByVal sShortName As String, ByVal sKey As String) As String
            Dim oValues As List(Of String) = oDefaults(sShortName, sKey)
            If oValues.Count = 0 Then Return ""
            Return oValues(0)
        End Function

        ''' <summary>Starts a walk over the model defaults of sKey (one cursor per ShortName and key): the first value, "" when none.</summary>
        Public Shared Function sRETINIgetDefaultFirst(ByVal sShortName As String, ByVal sKey As String) As String
            SyncLock moCursors
                moCursors(sShortName & vbNullChar & sKey) = 0
            End SyncLock
            Return sRETINIgetDefault(sShortName, sKey)
        End Function

        ''' <summary>The next value of the walk begun by sRETINIgetDefaultFirst, "" after the last.</summary>
        Public Shared Function sRETINIgetDefaultNext(ByVal sShortName As String, ByVal sKey As String) As String
            Dim sCursor As String = sShortName & vbNullChar & sKey
            Dim l As Integer
            SyncLock moCursors
                If Not moCursors.TryGetValue(sCursor, l) Then l = 0
                l += 1
                moCursors(sCursor) = l
            End SyncLock
            Dim oValues As List(Of String) = oDefaults(sShortName, sKey)
            If l >= oValues.Count Then Return ""
            Return oValues(l)
        End Function
    End Class

End Namespace
