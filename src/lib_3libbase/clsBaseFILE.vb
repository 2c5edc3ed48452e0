Option Explicit On
Imports System.IO

Namespace Global.lib_3libbase

    ''' <summary>File names and file checks that never throw.</summary>
    Public Class clsBaseFILE
        ''' <summary>Joins a folder and a file name with exactly one separator (the local one, whatever sSep says).</summary>
        Public Shared Function sCOMfileAddPath(ByVal sPath As String, ByVal sFile As String, Optional ByVal sSep As String = "\", Optional ByVal bX As Boolean = False) As String
            Dim cSep As Char = Path.DirectorySeparatorChar
            Dim sDir As String = clsBaseINI.sLocalPath(If(sPath, ""))
            Dim sName As String = clsBaseINI.sLocalPath(If(sFile, ""))
            If sDir.Length = 0 Then Return sName
            If sName.Length = 0 Then Return sDir
            Return sDir.TrimEnd(cSep, "/"c, "\"c) & cSep & sName.TrimStart(cSep, "/"c, "\"c)
        End Function

        Public Shared Function bCOMfileExists(ByVal sFile As String) As Boolean
            If String.IsNullOrEmpty(sFile) Then Return False
            Try
                Return File.Exists(clsBaseINI.sLocalPath(sFile))
            Catch ex As Exception
                Return False
            End Try
        End Function

        Public Shared Function bCOMfileDirExists(ByVal sDir As String) As Boolean
            If String.IsNullOrEmpty(sDir) Then Return False
            Try
                Return Directory.Exists(clsBaseINI.sLocalPath(sDir))
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>Deletes the file if present. True when it is gone afterwards.</summary>
        Public Shared Function bCOMfileDelete(ByVal sFile As String, Optional ByVal bQuiet As Boolean = True) As Boolean
            If String.IsNullOrEmpty(sFile) Then Return True
            Try
                Dim s As String = clsBaseINI.sLocalPath(sFile)
                If File.Exists(s) Then File.Delete(s)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>The part after the last "\" or "/".</summary>
        Public Shared Function sCOMfileBaseName(ByVal sPath As String, Optional ByVal sSep As String = "\") As String
            If String.IsNullOrEmpty(sPath) Then Return ""
            Dim i As Integer = Math.Max(sPath.LastIndexOf("\"c), sPath.LastIndexOf("/"c))
            Return sPath.Substring(i + 1)
        End Function

        ''' <summary>Full name of a picture in the configured Images folder (the file need not exist).</summary>
        Public Shared Function sCOMfileImage(ByVal sName As String) As String
            Return sCOMfileAddPath(clsBaseINI.sINIsysGetDirectory("Images"), sName)
        End Function

        ''' <summary>A new file name in the Temp folder: prefix, a number not yet used, "." and the extension.</summary>
        Public Shared Function sCOMgetTempFileName(ByVal sPrefix As String, ByVal sExt As String, Optional ByVal bX As Boolean = False) As String
            Dim sDir As String = clsBaseINI.sINIsysGetDirectory(lib_3enum10.clsINIconst.sgINIDIR_TEMP)
            Dim oRnd As New Random()
            Dim sFile As String
            Do
                sFile = sCOMfileAddPath(sDir, If(sPrefix, "") & oRnd.Next(1000, 100000).ToString() & "." & If(sExt, "tmp").TrimStart("."c))
            Loop While File.Exists(sFile)
            Return sFile
        End Function
    End Class

End Namespace
