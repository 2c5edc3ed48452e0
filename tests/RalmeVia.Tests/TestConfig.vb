Imports System.IO

' A fresh copy of the shipped configuration (3setup.ini, 3retdef.ini, Data) in a temporary folder, with the
' given keys changed, and the control's configuration reading pointed at it.
Public NotInheritable Class TestConfig
    Public Shared ReadOnly Property Shipped As String
        Get
            Return Path.GetDirectoryName(GetType(lib_3libbase.clsBaseINI).Assembly.Location)
        End Get
    End Property

    ' Each setting is "Section:Key=Value"; an empty Value removes the key. Returns the folder of the copy.
    Public Shared Function Use(ByVal ParamArray settings As String()) As String
        Dim dir = Path.Combine(Path.GetTempPath(), "ralmevia-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(dir, "Data"))
        File.Copy(Path.Combine(Shipped, "3setup.ini"), Path.Combine(dir, "3setup.ini"))
        File.Copy(Path.Combine(Shipped, "3retdef.ini"), Path.Combine(dir, "3retdef.ini"))
        For Each f In Directory.GetFiles(Path.Combine(Shipped, "Data"))
            File.Copy(f, Path.Combine(dir, "Data", Path.GetFileName(f)))
        Next
        Dim ini = Path.Combine(dir, "3setup.ini")
        For Each s In settings
            Dim section = s.Substring(0, s.IndexOf(":"c))
            Dim key = s.Substring(section.Length + 1, s.IndexOf("="c) - section.Length - 1)
            SetKey(ini, section, key, s.Substring(s.IndexOf("="c) + 1))
        Next
        lib_3libbase.clsBaseINI.sINIsysFileName = ini
        Return dir
    End Function

    Public Shared Sub SetKey(ByVal file As String, ByVal section As String, ByVal key As String, ByVal value As String)
        Dim lines = IO.File.ReadAllLines(file).ToList()
        Dim head = lines.FindIndex(Function(l) l.Trim().Equals("[" & section & "]", StringComparison.OrdinalIgnoreCase))
        If head < 0 Then lines.Add("[" & section & "]") : head = lines.Count - 1
        Dim at = lines.FindIndex(head + 1, Function(l) l.StartsWith(key & "=", StringComparison.OrdinalIgnoreCase))
        Dim nextHead = lines.FindIndex(head + 1, Function(l) l.StartsWith("["))
        If at >= 0 AndAlso (nextHead < 0 OrElse at < nextHead) Then lines.RemoveAt(at) Else at = head + 1
        If value <> "" Then lines.Insert(at, key & "=" & value)
        IO.File.WriteAllLines(file, lines)
        lib_3libbase.clsRETINI.RETINIreinit()
    End Sub
End Class
