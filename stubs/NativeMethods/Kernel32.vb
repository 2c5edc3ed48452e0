' STAND-IN for the maker's lib_3enum10.clsNativeMethodsKernel32, a wrapper of the Windows DLL kernel32.dll,
' which this machine lacks. Each member does its work with .NET where .NET can (Sleep, process id, module
' file name, last error); the device-only calls (HID file handles, COM-port state) answer "no device".
Option Explicit On
Imports System.Threading

Namespace Global.lib_3enum10

    Public Class clsNativeMethodsKernel32
        Private Const ERROR_FILE_NOT_FOUND As Integer = 2
        Private Const ERROR_INVALID_HANDLE As Integer = 6
        Private Shared mlLastError As Integer

        ''' <summary>The error of the last stand-in call that failed (0 after one that worked).</summary>
        Public Shared Function GetLastError() As Integer
            Return mlLastError
        End Function

        Private Shared Function lFail(ByVal lError As Integer, Optional ByVal lResult As Integer = 0) As Integer
            mlLastError = lError
            Return lResult
        End Function

        Public Shared Sub Sleep(ByVal lMilliseconds As Integer)
            Thread.Sleep(Math.Max(0, lMilliseconds))
        End Sub

        Public Shared Function GetCurrentProcessId() As Integer
            Return Process.GetCurrentProcess().Id
        End Function

        ''' <summary>Full path of the running program, written into sName (at most nSize characters); returns its length.</summary>
        Public Shared Function GetModuleFileName(ByVal hModule As Integer, ByRef sName As String, ByVal nSize As Integer) As Integer
            Dim sPath As String = ""
            Try
                sPath = Process.GetCurrentProcess().MainModule.FileName
            Catch ex As Exception
                Return lFail(ERROR_FILE_NOT_FOUND)
            End Try
            If sPath.Length > nSize Then sPath = sPath.Substring(0, Math.Max(0, nSize))
            sName = sPath & New String(ChrW(0), Math.Max(0, If(sName, "").Length - sPath.Length))
            mlLastError = 0
            Return sPath.Length
        End Function

        ''' <summary>Device paths of HID devices come from SetupAPI, which finds none here: every open fails (-1).</summary>
        Public Shared Function CreateFile(ByVal sFileName As String, ByVal lDesiredAccess As Integer, ByVal lShareMode As Integer,
                                          ByVal lSecurityAttributes As Integer, ByVal lCreationDisposition As Integer,
                                          ByVal lFlagsAndAttributes As Integer, ByVal hTemplateFile As Integer) As Integer
            Return lFail(ERROR_FILE_NOT_FOUND, -1)
        End Function

        Public Shared Function ReadFile(ByVal hFile As Integer, ByRef xBuffer As Byte, ByVal lBytesToRead As Integer,
                                        ByRef lBytesRead As Integer, ByVal lOverlapped As Integer) As Integer
            lBytesRead = 0
            Return lFail(ERROR_INVALID_HANDLE)
        End Function

        Public Shared Function WriteFile(ByVal hFile As Integer, ByVal sBuffer As String, ByVal lBytesToWrite As Integer,
                                         ByRef lBytesWritten As Integer, ByVal lOverlapped As Integer) As Integer
            lBytesWritten = 0
            Return lFail(ERROR_INVALID_HANDLE)
        End Function

        Public Shared Function CloseHandle(ByVal hObject As Integer) As Integer
            If hObject = -1 OrElse hObject = 0 Then Return lFail(ERROR_INVALID_HANDLE)
            mlLastError = 0
            Return 1
        End Function

        ''' <summary>Serial port settings: no Windows COM handle exists here, the call fails and tDCB is left as it is.</summary>
        Public Shared Function GetCommState(ByVal hCommDev As Integer, ByRef tDCB As DCB) As Integer
            Return lFail(ERROR_INVALID_HANDLE)
        End Function

        Public Shared Function SetCommState(ByVal hCommDev As Integer, ByRef tDCB As DCB) As Integer
            Return lFail(ERROR_INVALID_HANDLE)
        End Function

        Public Shared Function GetCommModemStatus(ByVal hFile As Integer, ByRef lModemStat As Integer) As Integer
            lModemStat = 0
            Return lFail(ERROR_INVALID_HANDLE)
        End Function
    End Class

End Namespace
