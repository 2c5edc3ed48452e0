' Stand-in for the VB6 migration support library CodeArchitects.VB6Library (not available here).
' VB6 file I/O (Open/Close/Print #/Get #/Put #) on System.IO, with VB6 binary layouts:
' Byte 1, Integer/Boolean 2, Long/Single 4, Double/Currency/Date 8, strings one byte per character.
Option Strict Off
Option Explicit On

Imports System.IO

''' <summary>A structure that reads and writes itself field by field (VB6 Get #/Put # of a UDT).</summary>
Public Interface IVB6FileGetPut
    Function Read(ByVal fileNumber As Integer, ByVal recordNumber As Long, ByVal arrayIsDynamic As Boolean, ByVal stringIsFixedLength As Boolean) As Object
    Sub Write(ByVal fileNumber As Integer, ByVal recordNumber As Long, ByVal arrayIsDynamic As Boolean, ByVal stringIsFixedLength As Boolean)
End Interface

Public Module VB6FileMethods

    Private Class OpenFile
        Public Stream As FileStream
        Public Mode As OpenMode
        Public AtEOF As Boolean
    End Class

    Private ReadOnly m_Files As New Dictionary(Of Integer, OpenFile)
    Private ReadOnly m_Latin1 As Text.Encoding = Text.Encoding.GetEncoding(28591)

    Private Function GetFile(ByVal fileNumber As Integer) As OpenFile
        Dim f As OpenFile = Nothing
        SyncLock m_Files
            If Not m_Files.TryGetValue(fileNumber, f) Then Err.Raise(52, , "Bad file name or number")
        End SyncLock
        Return f
    End Function

    ''' <summary>VB6 FreeFile: the lowest unused file number (1-255, or 256-511 for range 1).</summary>
    Public Function FreeFile6(Optional ByVal rangeNumber As Integer = 0) As Integer
        Dim first As Integer = If(rangeNumber = 1, 256, 1)
        SyncLock m_Files
            For n As Integer = first To first + 254
                If Not m_Files.ContainsKey(n) Then Return n
            Next
        End SyncLock
        Err.Raise(67, , "Too many files")
    End Function

    ''' <summary>VB6 Open ... For mode As #fileNumber.</summary>
    Public Sub FileOpen6(ByVal fileNumber As Integer, ByVal fileName As String, ByVal mode As OpenMode, Optional ByVal access As OpenAccess = OpenAccess.Default, Optional ByVal share As OpenShare = OpenShare.Default, Optional ByVal recordLength As Integer = -1)
        SyncLock m_Files
            If m_Files.ContainsKey(fileNumber) Then Err.Raise(55, , "File already open")
        End SyncLock
        ' recordLength is ignored and never stored, so a Len clause of a VB6 Open has no effect on
        ' later Get #/Put # in this stub, unlike VB6, where Random-mode record positions depend on
        ' it.
        Dim fm As FileMode
        Dim fa As FileAccess
        Select Case mode
            Case OpenMode.Input : fm = FileMode.Open : fa = FileAccess.Read
            Case OpenMode.Output : fm = FileMode.Create : fa = FileAccess.Write
            Case OpenMode.Append : fm = FileMode.Append : fa = FileAccess.Write
            Case Else
                Select Case access
                    Case OpenAccess.Read : fm = FileMode.Open : fa = FileAccess.Read
                    Case OpenAccess.Write : fm = FileMode.OpenOrCreate : fa = FileAccess.Write
                    Case Else : fm = FileMode.OpenOrCreate : fa = FileAccess.ReadWrite
                End Select
        End Select
        Dim fs As FileShare = FileShare.ReadWrite
        Select Case share
            Case OpenShare.LockReadWrite : fs = FileShare.None
            Case OpenShare.LockRead : fs = FileShare.Write
            Case OpenShare.LockWrite : fs = FileShare.Read
        End Select
        Dim stream As FileStream
        Try
            stream = New FileStream(fileName, fm, fa, fs)
        Catch ex As FileNotFoundException
            Err.Raise(53, , "File not found: " & fileName)
        Catch ex As DirectoryNotFoundException
            Err.Raise(76, , "Path not found: " & fileName)
        Catch ex As UnauthorizedAccessException
            Err.Raise(75, , "Path/File access error: " & fileName)
        Catch ex As IOException
            Err.Raise(70, , "Permission denied: " & fileName)
        End Try
        SyncLock m_Files
            m_Files(fileNumber) = New OpenFile With {.Stream = stream, .Mode = mode}
        End SyncLock
    End Sub

    ''' <summary>VB6 Close; no numbers closes every file.</summary>
    Public Sub FileClose6(ByVal ParamArray fileNumbers() As Integer)
        SyncLock m_Files
            Dim list As New List(Of Integer)
            If fileNumbers Is Nothing OrElse fileNumbers.Length = 0 Then
                list.AddRange(m_Files.Keys)
            Else
                list.AddRange(fileNumbers)
            End If
            For Each n As Integer In list
                Dim f As OpenFile = Nothing
                If m_Files.TryGetValue(n, f) Then
                    m_Files.Remove(n)
                    f.Stream.Dispose()
                End If
            Next
        End SyncLock
    End Sub

    ''' <summary>VB6 Print #n, a, b: items in 14-column print zones, then CR LF.</summary>
    Public Sub FilePrintLine6(ByVal fileNumber As Integer, ByVal ParamArray output() As Object)
        Dim f As OpenFile = GetFile(fileNumber)
        Dim sb As New Text.StringBuilder
        If output IsNot Nothing Then
            For i As Integer = 0 To output.Length - 1
                If i > 0 Then sb.Append(" "c, 14 - (sb.Length Mod 14))
                If output(i) IsNot Nothing Then sb.Append(CStr(output(i)))
            Next
        End If
        sb.Append(vbCrLf)
        Dim b() As Byte = m_Latin1.GetBytes(sb.ToString())
        f.Stream.Write(b, 0, b.Length)
        f.Stream.Flush()
    End Sub

    ''' <summary>VB6 LOF: length of the open file in bytes.</summary>
    Public Function LOF6(ByVal fileNumber As Integer) As Long
        Return GetFile(fileNumber).Stream.Length
    End Function

    ''' <summary>Marks the file as at end after a short read (VB6 EOF then returns True).</summary>
    Public Sub FileSetEOF6(ByVal fileNumber As Integer)
        Dim f As OpenFile = GetFile(fileNumber)
        f.AtEOF = True
        f.Stream.Seek(0, SeekOrigin.End)
    End Sub

    ''' <summary>VB6 Dir(path): the file name when it exists, else "".</summary>
    Public Function Dir6(Optional ByVal pathName As String = "", Optional ByVal attributes As FileAttribute = FileAttribute.Normal) As String
        ' An empty pathName gives "" in this stub, unlike VB6, where Dir with no path returns the
        ' next match of the previous pattern.
        If String.IsNullOrEmpty(pathName) Then Return ""
        If File.Exists(pathName) OrElse ((attributes And FileAttribute.Directory) <> 0 AndAlso Directory.Exists(pathName)) Then
            Return Path.GetFileName(pathName)
        End If
        If pathName.IndexOfAny(New Char() {"*"c, "?"c}) >= 0 Then
            Dim dir As String = Path.GetDirectoryName(pathName)
            If dir = "" Then dir = "."
            If Directory.Exists(dir) Then
                Dim found() As String = Directory.GetFiles(dir, Path.GetFileName(pathName))
                If found.Length > 0 Then Return Path.GetFileName(found(0))
            End If
        End If
        Return ""
    End Function

    ''' <summary>VB6 FileDateTime: last write time.</summary>
    Public Function FileDateTime6(ByVal pathName As String) As Date
        If Not File.Exists(pathName) Then Err.Raise(53, , "File not found: " & pathName)
        Return File.GetLastWriteTime(pathName)
    End Function

    ''' <summary>VB6 Get #: reads value in VB6 binary layout. recordNumber is the 1-based byte position.</summary>
    Public Sub FileGet6(Of T)(ByVal fileNumber As Integer, ByRef value As T, Optional ByVal recordNumber As Long = -1, Optional ByVal arrayIsDynamic As Boolean = False, Optional ByVal stringIsFixedLength As Boolean = False)
        Dim f As OpenFile = GetFile(fileNumber)
        ' recordNumber is always taken as a 1-based byte position in this stub, whatever the open
        ' mode. VB6 does this only in Binary mode and multiplies by the record length in Random
        ' mode. arrayIsDynamic and stringIsFixedLength are ignored here.
        If recordNumber > 0 Then f.Stream.Seek(recordNumber - 1, SeekOrigin.Begin)
        value = DirectCast(ReadValue(fileNumber, f.Stream, GetType(T), value), T)
    End Sub

    ''' <summary>VB6 Put #: writes value in VB6 binary layout (strings without length prefix).</summary>
    Public Sub FilePut6(ByVal fileNumber As Integer, ByVal value As Object, Optional ByVal recordNumber As Long = -1, Optional ByVal arrayIsDynamic As Boolean = False, Optional ByVal stringIsFixedLength As Boolean = False)
        Dim f As OpenFile = GetFile(fileNumber)
        ' As in FileGet6, recordNumber is a byte position in every mode and the two Boolean flags
        ' are ignored. VB6 Put in Random mode also writes a 2-byte length before a variable-length
        ' string, which this stub never does.
        If recordNumber > 0 Then f.Stream.Seek(recordNumber - 1, SeekOrigin.Begin)
        WriteValue(fileNumber, f.Stream, value)
        f.Stream.Flush()
    End Sub

    Private Function ReadBytes(ByVal s As Stream, ByVal n As Integer) As Byte()
        Dim b(n - 1) As Byte
        Dim got As Integer = 0
        Do While got < n
            Dim r As Integer = s.Read(b, got, n - got)
            If r <= 0 Then Throw New EndOfStreamException()
            got += r
        Loop
        Return b
    End Function

    Private Function ReadValue(ByVal fileNumber As Integer, ByVal s As Stream, ByVal declared As Type, ByVal current As Object) As Object
        Dim t As Type = If(current IsNot Nothing, current.GetType(), declared)
        If GetType(IVB6FileGetPut).IsAssignableFrom(t) Then
            If current Is Nothing Then current = Activator.CreateInstance(t)
            Return DirectCast(current, IVB6FileGetPut).Read(fileNumber, -1, False, False)
        End If
        If t.IsArray Then
            Dim arr As Array = DirectCast(current, Array)
            If arr Is Nothing Then Return Nothing
            If t.GetElementType() Is GetType(Byte) Then
                Dim b() As Byte = DirectCast(arr, Byte())
                Dim got As Integer = 0
                Do While got < b.Length
                    Dim r As Integer = s.Read(b, got, b.Length - got)
                    If r <= 0 Then Throw New EndOfStreamException()
                    got += r
                Loop
                Return arr
            End If
            For i As Integer = 0 To arr.Length - 1
                arr.SetValue(ReadValue(fileNumber, s, t.GetElementType(), arr.GetValue(i)), i)
            Next
            Return arr
        End If
        Select Case Type.GetTypeCode(t)
            Case TypeCode.Byte : Return ReadBytes(s, 1)(0)
            Case TypeCode.Boolean : Return BitConverter.ToInt16(ReadBytes(s, 2), 0) <> 0
            Case TypeCode.Int16 : Return BitConverter.ToInt16(ReadBytes(s, 2), 0)
            Case TypeCode.Char : Return ChrW(BitConverter.ToUInt16(ReadBytes(s, 2), 0))
            Case TypeCode.Int32 : Return BitConverter.ToInt32(ReadBytes(s, 4), 0)
            Case TypeCode.Single : Return BitConverter.ToSingle(ReadBytes(s, 4), 0)
            Case TypeCode.Int64 : Return BitConverter.ToInt64(ReadBytes(s, 8), 0)
            Case TypeCode.Double : Return BitConverter.ToDouble(ReadBytes(s, 8), 0)
            Case TypeCode.Decimal : Return CDec(BitConverter.ToInt64(ReadBytes(s, 8), 0)) / 10000D
            Case TypeCode.DateTime : Return Date.FromOADate(BitConverter.ToDouble(ReadBytes(s, 8), 0))
            Case TypeCode.String
                ' A string reads exactly as many bytes as its current length, so an empty or
                ' Nothing string reads none. VB6 does this in Binary mode, but in Random mode it
                ' first reads a 2-byte length, which this stub does not.
                Dim n As Integer = If(current Is Nothing, 0, CStr(current).Length)
                Return m_Latin1.GetString(ReadBytes(s, n))
        End Select
        If t.IsValueType Then
            ' A structure without its own Read: its fields in declaration order.
            Dim boxed As Object = If(current, Activator.CreateInstance(t))
            For Each fi As Reflection.FieldInfo In Fields(t)
                fi.SetValue(boxed, ReadValue(fileNumber, s, fi.FieldType, fi.GetValue(boxed)))
            Next
            Return boxed
        End If
        Err.Raise(458, , "Variable uses an Automation type not supported: " & t.Name)
        Return Nothing
    End Function

    Private Function Fields(ByVal t As Type) As Reflection.FieldInfo()
        Dim list As Reflection.FieldInfo() = t.GetFields(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic)
        Array.Sort(list, Function(a, b) a.MetadataToken.CompareTo(b.MetadataToken))
        Return list
    End Function

    Private Sub WriteValue(ByVal fileNumber As Integer, ByVal s As Stream, ByVal value As Object)
        If value Is Nothing Then Return
        Dim gp As IVB6FileGetPut = TryCast(value, IVB6FileGetPut)
        If gp IsNot Nothing Then
            gp.Write(fileNumber, -1, False, False)
            Return
        End If
        Dim b() As Byte = Nothing
        Select Case Type.GetTypeCode(value.GetType())
            Case TypeCode.Byte : b = New Byte() {CByte(value)}
            Case TypeCode.Boolean : b = BitConverter.GetBytes(CShort(If(CBool(value), -1, 0)))
            Case TypeCode.Int16 : b = BitConverter.GetBytes(CShort(value))
            Case TypeCode.Char : b = BitConverter.GetBytes(CUShort(AscW(CChar(value))))
            Case TypeCode.Int32 : b = BitConverter.GetBytes(CInt(value))
            Case TypeCode.Single : b = BitConverter.GetBytes(CSng(value))
            Case TypeCode.Int64 : b = BitConverter.GetBytes(CLng(value))
            Case TypeCode.Double : b = BitConverter.GetBytes(CDbl(value))
            Case TypeCode.Decimal : b = BitConverter.GetBytes(CLng(CDec(value) * 10000D))
            Case TypeCode.DateTime : b = BitConverter.GetBytes(CDate(value).ToOADate())
            Case TypeCode.String
                Dim str As String = CStr(value)
                ReDim b(str.Length - 1)
                For i As Integer = 0 To str.Length - 1
                    b(i) = CByte(AscW(str(i)) And &HFF)
                Next
        End Select
        If b IsNot Nothing Then
            s.Write(b, 0, b.Length)
        ElseIf TypeOf value Is Byte() Then
            Dim bytes() As Byte = DirectCast(value, Byte())
            s.Write(bytes, 0, bytes.Length)
        ElseIf TypeOf value Is Array Then
            For Each item As Object In DirectCast(value, Array)
                WriteValue(fileNumber, s, item)
            Next
        ElseIf value.GetType().IsValueType Then
            For Each fi As Reflection.FieldInfo In Fields(value.GetType())
                WriteValue(fileNumber, s, fi.GetValue(value))
            Next
        Else
            Err.Raise(458, , "Variable uses an Automation type not supported: " & value.GetType().Name)
        End If
    End Sub

    ''' <summary>Bytes that Put # writes for a value (VB6 Len of a structure).</summary>
    Friend Function BinarySize(ByVal value As Object) As Integer
        If value Is Nothing Then Return 0
        Select Case Type.GetTypeCode(value.GetType())
            Case TypeCode.Byte : Return 1
            Case TypeCode.Boolean, TypeCode.Int16, TypeCode.Char : Return 2
            Case TypeCode.Int32, TypeCode.Single : Return 4
            Case TypeCode.Int64, TypeCode.Double, TypeCode.Decimal, TypeCode.DateTime : Return 8
            Case TypeCode.String : Return CStr(value).Length
        End Select
        If TypeOf value Is Array Then
            Dim n As Integer = 0
            For Each item As Object In DirectCast(value, Array)
                n += BinarySize(item)
            Next
            Return n
        End If
        If value.GetType().IsValueType Then
            Dim n As Integer = 0
            For Each fi As Reflection.FieldInfo In Fields(value.GetType())
                n += BinarySize(fi.GetValue(value))
            Next
            Return n
        End If
        Return 4
    End Function
End Module
