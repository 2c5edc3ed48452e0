Option Explicit On
Imports System.IO

Namespace Global.lib_3libbase

    ''' <summary>
    ''' The system configuration file (3setup.ini, "sys") and any other INI file ("gen").
    ''' [Devices] holds each device's settings as "&lt;Device&gt;|&lt;key&gt;", [Preferences] the preferences,
    ''' and one section per logical folder (Data, Logos, Temp, Drivers ...) gives that folder in its
    ''' Docdirectory key. Where 3setup.ini lies: sINIsysFileName when set; else the RALMEVIA_INI
    ''' environment variable (full path of the file); else 3setup.ini in the folder of the running
    ''' program, else in the folder of this assembly.
    ''' </summary>
    Public Class clsBaseINI
        Public Const sENV_SYSTEM_INI As String = "RALMEVIA_INI"
        Public Const sSYSTEM_INI_NAME As String = "3setup.ini"
        Private Const smPREFERENCES As String = "Preferences"
        Private Const smPREFERENCES_NSERIES As String = "PreferencesNSeries"
        Private Shared msSysFileName As String

        ''' <summary>Full path of the system INI. Setting it (or Nothing to go back to the lookup) also drops cached files.</summary>
        Public Shared Property sINIsysFileName() As String
            Get
                If Not String.IsNullOrEmpty(msSysFileName) Then Return msSysFileName
                Dim sEnv As String = Environment.GetEnvironmentVariable(sENV_SYSTEM_INI)
                If Not String.IsNullOrEmpty(sEnv) Then Return Path.GetFullPath(sEnv)
                Dim sBase As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, sSYSTEM_INI_NAME)
                If File.Exists(sBase) Then Return sBase
                Try
                    Dim sAsm As String = Path.Combine(Path.GetDirectoryName(GetType(clsBaseINI).Assembly.Location), sSYSTEM_INI_NAME)
                    If File.Exists(sAsm) Then Return sAsm
                Catch ex As Exception
                End Try
                Return sBase
            End Get
            Set(ByVal value As String)
                msSysFileName = value
                IniStore.ClearAll()
                clsRETINI.RETINIreinit()
            End Set
        End Property

        ''' <summary>Folder that holds the system INI.</summary>
        Friend Shared ReadOnly Property sINIsysFolder() As String
            Get
                Return Path.GetDirectoryName(Path.GetFullPath(sINIsysFileName))
            End Get
        End Property

        Private Shared Function Sys() As IniStore
            Return IniStore.Open(sINIsysFileName)
        End Function

        ' ---- parsing shared with the preference readers
        Friend Shared Function bParseBoolean(ByVal sValue As String, ByRef bResult As Boolean) As Boolean
            Dim s As String = If(sValue, "").Trim().ToUpperInvariant()
            Select Case s
                Case "TRUE", "YES", "Y", "ON", "T"
                    bResult = True : Return True
                Case "FALSE", "NO", "N", "OFF", "F"
                    bResult = False : Return True
            End Select
            Dim l As Integer
            If bParseLong(s, l) Then bResult = (l <> 0) : Return True
            Return False
        End Function

        Friend Shared Function bParseLong(ByVal sValue As String, ByRef lResult As Integer) As Boolean
            Dim s As String = If(sValue, "").Trim()
            If s.Length = 0 Then Return False
            Try
                If s.StartsWith("&H", StringComparison.OrdinalIgnoreCase) Then
                    lResult = CInt(Convert.ToInt64(s.Substring(2), 16) And &HFFFFFFFFL)
                    Return True
                End If
                Dim d As Double
                If Double.TryParse(s, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, d) Then
                    If d > Integer.MaxValue OrElse d < Integer.MinValue Then Return False
                    lResult = CInt(Math.Round(d))
                    Return True
                End If
            Catch ex As Exception
            End Try
            Return False
        End Function

        ' ---- the system INI
        Public Shared Function sINIsysReadString(ByVal sSection As String, ByVal sKey As String, Optional ByVal sDefault As String = "") As String
            Dim s As String = Nothing
            If Sys().TryGet(sSection, sKey, s) Then Return s
            Return sDefault
        End Function

        Public Shared Function bINIsysReadBoolean(ByVal sSection As String, ByVal sKey As String, Optional ByVal bDefault As Boolean = False) As Boolean
            Dim b As Boolean
            If bParseBoolean(sINIsysReadString(sSection, sKey, ""), b) Then Return b
            Return bDefault
        End Function

        Public Shared Function lINIsysReadLong(ByVal sSection As String, ByVal sKey As String, Optional ByVal lDefault As Integer = 0) As Integer
            Dim l As Integer
            If bParseLong(sINIsysReadString(sSection, sKey, ""), l) Then Return l
            Return lDefault
        End Function

        Public Shared Sub INIsysWriteString(ByVal sSection As String, ByVal sKey As String, ByVal sValue As String)
            Sys().SetValue(sSection, sKey, If(sValue, ""))
        End Sub

        Public Shared Sub INIsysWriteLong(ByVal sSection As String, ByVal sKey As String, ByVal lValue As Integer)
            INIsysWriteString(sSection, sKey, lValue.ToString(Globalization.CultureInfo.InvariantCulture))
        End Sub

        Public Shared Sub INIsysWriteBoolean(ByVal sSection As String, ByVal sKey As String, ByVal bValue As Boolean)
            INIsysWriteString(sSection, sKey, If(bValue, "True", "False"))
        End Sub

        Public Shared Sub INIsysDeleteString(ByVal sSection As String, ByVal sKey As String)
            Sys().SetValue(sSection, sKey, Nothing)
        End Sub

        ' ---- preferences
        Public Shared Function sINIsysGetPreference(ByVal sKey As String, Optional ByVal sDefault As String = "") As String
            Return sINIsysReadString(smPREFERENCES, sKey, sDefault)
        End Function

        Public Shared Function bINIsysGetPreference(ByVal sKey As String, Optional ByVal bDefault As Boolean = False) As Boolean
            Return bINIsysReadBoolean(smPREFERENCES, sKey, bDefault)
        End Function

        Public Shared Function lINIsysGetPreference(ByVal sKey As String, Optional ByVal lDefault As Integer = 0) As Integer
            Return lINIsysReadLong(smPREFERENCES, sKey, lDefault)
        End Function

        Public Shared Sub INIsysSetPreference(ByVal sKey As String, ByVal sValue As String)
            INIsysWriteString(smPREFERENCES, sKey, sValue)
        End Sub

        Public Shared Function sINIsysGetPreferenceNSeries(ByVal sKey As String, Optional ByVal sDefault As String = "") As String
            Return sINIsysReadString(smPREFERENCES_NSERIES, sKey, sDefault)
        End Function

        Public Shared Sub INIsysSetPreferenceNSeries(ByVal sKey As String, ByVal sValue As String)
            INIsysWriteString(smPREFERENCES_NSERIES, sKey, sValue)
        End Sub

        ' ---- any INI file
        Public Shared Function sINIgenReadString(ByVal sSection As String, ByVal sKey As String, ByVal sFile As String, Optional ByVal sDefault As String = "") As String
            If String.IsNullOrEmpty(sFile) Then Return sDefault
            Dim s As String = Nothing
            Try
                If IniStore.Open(sLocalPath(sFile)).TryGet(sSection, sKey, s) Then Return s
            Catch ex As ArgumentException
            Catch ex As NotSupportedException
            End Try
            Return sDefault
        End Function

        ' ---- folders and files
        ''' <summary>Path text as stored, made usable here: "\" becomes the local separator.</summary>
        Friend Shared Function sLocalPath(ByVal sPath As String) As String
            If String.IsNullOrEmpty(sPath) Then Return ""
            If Path.DirectorySeparatorChar = "/"c Then
                If sPath.StartsWith("\\") Then Return sPath  ' a UNC name has no meaning here; left as stored
                Return sPath.Replace("\"c, "/"c)
            End If
            Return sPath
        End Function

        ''' <summary>
        ''' The folder configured for a logical name ([sName] Docdirectory=). A relative folder is taken
        ''' from the folder of 3setup.ini; when none is configured, that folder's sub-folder sName.
        ''' bRaw returns the stored text untouched (callers test it for a UNC name), "" when absent.
        ''' The folder is created when missing. No trailing separator.
        ''' </summary>
        Public Shared Function sINIsysGetDirectory(ByVal sName As String, Optional ByVal bRaw As Boolean = False, Optional ByVal bCreate As Boolean = False) As String
            Dim sDir As String = sINIsysReadString(sName, "Docdirectory", "")
            If bRaw Then Return sDir
            If sDir.Length = 0 Then sDir = sName
            sDir = sLocalPath(sDir)
            If sDir.StartsWith("\\") Then Return sDir
            Try
                If Not Path.IsPathRooted(sDir) Then sDir = Path.Combine(sINIsysFolder, sDir)
                sDir = Path.GetFullPath(sDir).TrimEnd(Path.DirectorySeparatorChar)
                If Not Directory.Exists(sDir) Then Directory.CreateDirectory(sDir)
            Catch ex As Exception
            End Try
            Return sDir
        End Function

        ''' <summary>A file named in [Files] (full path), "" when absent.</summary>
        Public Shared Function sINIsysGetFile(ByVal sName As String, Optional ByVal bRaw As Boolean = False) As String
            Dim sFile As String = sINIsysReadString("Files", sName, "")
            If bRaw OrElse sFile.Length = 0 Then Return sFile
            sFile = sLocalPath(sFile)
            If Not sFile.StartsWith("\\") AndAlso Not Path.IsPathRooted(sFile) Then sFile = Path.Combine(sINIsysFolder, sFile)
            Return sFile
        End Function
    End Class

End Namespace
