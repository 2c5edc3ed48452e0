Option Explicit On
Imports System.IO
Imports System.Text

Namespace Global.lib_3libbase

    ''' <summary>Reads a text file line by line (CR LF, LF or CR endings; the line ending is not returned).</summary>
    Public Class FileLineReader
        Protected moReader As StreamReader

        Protected Overridable Function oEncoding() As Encoding
            Return Encoding.UTF8
        End Function

        ''' <summary>Opens the file; a file that cannot be opened reads as empty.</summary>
        Public Sub FileOpen(ByVal sFile As String)
            FileClose()
            Try
                moReader = New StreamReader(New FileStream(sFile, FileMode.Open, FileAccess.Read, FileShare.ReadWrite), oEncoding(), False)
            Catch ex As Exception
                moReader = Nothing
            End Try
        End Sub

        Public ReadOnly Property bEOF() As Boolean
            Get
                Return moReader Is Nothing OrElse moReader.Peek() < 0
            End Get
        End Property

        ''' <summary>The next line, "" at the end of the file.</summary>
        Public ReadOnly Property sFileLineInput() As String
            Get
                If moReader Is Nothing Then Return ""
                Return If(moReader.ReadLine(), "")
            End Get
        End Property

        Public Sub FileClose()
            If moReader IsNot Nothing Then moReader.Dispose()
            moReader = Nothing
        End Sub
    End Class

    ''' <summary>Line reader for download files that hold any byte: each byte 0-255 comes back as the character of that code.</summary>
    Public Class clsFileBinaryReader
        Inherits FileLineReader

        Protected Overrides Function oEncoding() As Encoding
            Return Encoding.GetEncoding(28591)
        End Function
    End Class

End Namespace
