Option Explicit On
Imports System.IO
Imports System.Text

Namespace Global.lib_3libbase

    ''' <summary>
    ''' One INI file held in memory: "[Section]" headers, "key=value" lines, ";" or "#" comments.
    ''' Sections and keys compare without case, as Windows INI files do. A key may occur more than
    ''' once in a section (the model defaults file lists repeated values that way). The file is read
    ''' again when its time stamp changes; writes update the lines and save at once, keeping order
    ''' and comments.
    ''' </summary>
    Friend NotInheritable Class IniStore
        Private Shared ReadOnly moCache As New Dictionary(Of String, IniStore)(StringComparer.Ordinal)
        Private Shared ReadOnly moLock As New Object

        Private ReadOnly msPath As String
        Private mdStamp As DateTime = DateTime.MinValue
        Private moLines As New List(Of String)

        Private Sub New(ByVal sPath As String)
            msPath = sPath
        End Sub

        ''' <summary>The store for a file, loaded or reloaded as needed. A missing file reads as empty.</summary>
        Friend Shared Function Open(ByVal sPath As String) As IniStore
            Dim sFull As String = Path.GetFullPath(sPath)
            SyncLock moLock
                Dim oStore As IniStore = Nothing
                If Not moCache.TryGetValue(sFull, oStore) Then
                    oStore = New IniStore(sFull)
                    moCache(sFull) = oStore
                End If
                oStore.Refresh()
                Return oStore
            End SyncLock
        End Function

        ''' <summary>Forgets every cached file, so the next read goes to disk.</summary>
        Friend Shared Sub ClearAll()
            SyncLock moLock
                moCache.Clear()
            End SyncLock
        End Sub

        Private Sub Refresh()
            Dim dStamp As DateTime = DateTime.MinValue
            If File.Exists(msPath) Then dStamp = File.GetLastWriteTimeUtc(msPath)
            If dStamp = mdStamp AndAlso moLines IsNot Nothing Then Return
            moLines = New List(Of String)
            If dStamp <> DateTime.MinValue Then
                Try
                    moLines.AddRange(File.ReadAllLines(msPath, Encoding.UTF8))
                Catch ex As IOException
                Catch ex As UnauthorizedAccessException
                End Try
            End If
            mdStamp = dStamp
        End Sub

        Private Shared Function SectionOf(ByVal sLine As String) As String
            Dim s As String = sLine.Trim()
            If s.StartsWith("[") AndAlso s.EndsWith("]") Then Return s.Substring(1, s.Length - 2).Trim()
            Return Nothing
        End Function

        Private Shared Function SplitKey(ByVal sLine As String, ByRef sKey As String, ByRef sValue As String) As Boolean
            Dim s As String = sLine.Trim()
            If s.Length = 0 OrElse s.StartsWith(";") OrElse s.StartsWith("#") Then Return False
            Dim i As Integer = s.IndexOf("="c)
            If i <= 0 Then Return False
            sKey = s.Substring(0, i).Trim()
            sValue = s.Substring(i + 1).Trim()
            If sValue.Length >= 2 AndAlso sValue.StartsWith("""") AndAlso sValue.EndsWith("""") Then sValue = sValue.Substring(1, sValue.Length - 2)
            Return True
        End Function

        ''' <summary>Line indexes of the section's keys named sKey (all of them, in file order).</summary>
        Private Function Find(ByVal sSection As String, ByVal sKey As String, ByRef lSectionEnd As Integer) As List(Of Integer)
            Dim oHits As New List(Of Integer)
            Dim bIn As Boolean = False
            lSectionEnd = -1
            For i As Integer = 0 To moLines.Count - 1
                Dim sSec As String = SectionOf(moLines(i))
                If sSec IsNot Nothing Then
                    bIn = String.Equals(sSec, sSection, StringComparison.OrdinalIgnoreCase)
                    If bIn Then lSectionEnd = i + 1
                    Continue For
                End If
                If Not bIn Then Continue For
                Dim sK As String = Nothing, sV As String = Nothing
                If SplitKey(moLines(i), sK, sV) Then
                    lSectionEnd = i + 1
                    If String.Equals(sK, sKey, StringComparison.OrdinalIgnoreCase) Then oHits.Add(i)
                End If
            Next
            Return oHits
        End Function

        ''' <summary>Every value of sKey in sSection, in file order (empty list when none).</summary>
        Friend Function GetValues(ByVal sSection As String, ByVal sKey As String) As List(Of String)
            Dim oValues As New List(Of String)
            If String.IsNullOrEmpty(sKey) Then Return oValues
            SyncLock moLock
                Dim lEnd As Integer
                For Each i As Integer In Find(sSection, sKey, lEnd)
                    Dim sK As String = Nothing, sV As String = Nothing
                    SplitKey(moLines(i), sK, sV)
                    oValues.Add(sV)
                Next
            End SyncLock
            Return oValues
        End Function

        ''' <summary>True when the key is present; sValue gets its first value.</summary>
        Friend Function TryGet(ByVal sSection As String, ByVal sKey As String, ByRef sValue As String) As Boolean
            Dim oValues As List(Of String) = GetValues(sSection, sKey)
            If oValues.Count = 0 Then Return False
            sValue = oValues(0)
            Return True
        End Function

        ''' <summary>Sets (or with Nothing removes) a key and saves the file.</summary>
        Friend Sub SetValue(ByVal sSection As String, ByVal sKey As String, ByVal sValue As String)
            SyncLock moLock
                Dim lEnd As Integer
                Dim oHits As List(Of Integer) = Find(sSection, sKey, lEnd)
                For j As Integer = oHits.Count - 1 To 1 Step -1
                    moLines.RemoveAt(oHits(j))
                Next
                If sValue Is Nothing Then
                    If oHits.Count = 0 Then Return
                    moLines.RemoveAt(oHits(0))
                ElseIf oHits.Count > 0 Then
                    moLines(oHits(0)) = sKey & "=" & sValue
                ElseIf lEnd >= 0 Then
                    moLines.Insert(lEnd, sKey & "=" & sValue)
                Else
                    If moLines.Count > 0 AndAlso moLines(moLines.Count - 1).Trim().Length > 0 Then moLines.Add("")
                    moLines.Add("[" & sSection & "]")
                    moLines.Add(sKey & "=" & sValue)
                End If
                Try
                    Dim sDir As String = Path.GetDirectoryName(msPath)
                    If sDir.Length > 0 Then Directory.CreateDirectory(sDir)
                    File.WriteAllLines(msPath, moLines.ToArray(), New UTF8Encoding(False))
                    mdStamp = File.GetLastWriteTimeUtc(msPath)
                Catch ex As IOException
                Catch ex As UnauthorizedAccessException
                End Try
            End SyncLock
        End Sub
    End Class

End Namespace
