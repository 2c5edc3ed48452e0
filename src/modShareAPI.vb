''' <summary>
''' Windows API and native-library declarations and constants shared across the program: process
''' control and waiting, window enumeration and messaging, token privileges, network connections,
''' process enumeration, a USB device SDK, file version data, Winsock and a native library for
''' Blowfish, encoding, password hashing and postal barcodes. Handles and pointer-sized values are
''' all declared as 32-bit Integer. Output String parameters act as caller-owned buffers that must
''' be sized before the call. GetTickCount is the one managed member here, wrapping
''' Environment.TickCount.
''' </summary>
Module modShareAPI

Public Const MAX_COMPUTERNAME_LENGTH As Short = 15
Public Const STARTF_USESHOWWINDOW As Short = &H1

Public Const CP_NORMAL_PRIORITY_CLASS As Integer = &H20
Public Const CP_REALTIME_PRIORITY_CLASS As Integer = &H100
''' <summary>
''' As a signed Integer this is -1, which WaitForSingleObject reads as its no-timeout value, so the
''' wait lasts until the handle is signalled.
''' </summary>
Public Const WFSO_INFINITE As Integer = &HFFFFFFFF
Public Const WAIT_OBJECT_0 As Short = 0
''' <summary>
''' WaitForSingleObject returns WAIT_OBJECT_0 (0) when the handle is signalled and 258 when the
''' timeout runs out first.
''' </summary>
Public Const WAIT_TIMEOUT As Integer = 258

''' <summary>
''' 259 is the exit code Windows reports for a process that has not yet ended.
''' </summary>
Public Const lgEXIT_CODE_STILL_ACTIVE As Short = 259

Public Const LB_SETHORIZONTALEXTENT As Short = &H194
''' <summary>
''' Blowfish accepts keys up to 56 bytes (448 bits); this bounds the KeyLen given to Blowfish_Init.
''' </summary>
Public Const BLOWFISHMAXKEYLEN As Short = 56

''' <summary>
''' Callback for EnumThreadWindows: returning nonzero continues to the next window, returning zero
''' stops the enumeration.
''' </summary>
Public Delegate Function EnumThreadWindows_CBK(ByVal hWnd As Integer, ByVal lParam As Integer) As Integer

''' <summary>
''' The destination is given as the first element of a Byte array and the source as one Integer, so
''' Length should not exceed 4 or the copy reads past that Integer.
''' </summary>
Public Declare Sub CopyMemory Lib "kernel32" Alias "RtlMoveMemory" (ByRef Destination As Byte, ByRef Source As Integer, ByVal Length As Integer)
''' <summary>
''' Environment.TickCount is milliseconds since system start in a signed 32-bit value; after about
''' 24.9 days it wraps to negative, so raw values taken across a wrap do not compare in order.
''' </summary>
Public Function GetTickCount() As Integer
    Return Environment.TickCount
End Function

''' <summary>
''' Returns 0 on failure; the handle needs terminate access for TerminateProcess and synchronize
''' access for WaitForSingleObject.
''' </summary>
Public Declare Function OpenProcess Lib "kernel32" (ByVal lDesiredAccess As Integer, ByVal bInheritHandle As Integer, ByVal lProcessID As Integer) As Integer
Public Declare Function TerminateProcess Lib "kernel32" (ByVal hProcess As Integer, ByVal lExitCode As Integer) As Integer

Public Declare Function WaitForSingleObject Lib "kernel32" (ByVal hHandle As Integer, ByVal dwMilliseconds As Integer) As Integer

''' <summary>
''' Two overloads: this one takes a raw function address, the next marshals an EnumThreadWindows_CBK
''' delegate to a pointer, and that delegate must stay referenced until the call returns.
''' </summary>
Public Declare Function EnumThreadWindows Lib "user32" (ByVal dwThreadID As Integer, ByVal lpfn As Integer, ByVal lParam As Integer) As Integer
Public Declare Function EnumThreadWindows Lib "user32" (ByVal dwThreadID As Integer, ByVal lpfn As EnumThreadWindows_CBK, ByVal lParam As Integer) As Integer

''' <summary>
''' Every parameter is an Integer, so lParam carries a plain number, such as a pixel width sent with
''' LB_SETHORIZONTALEXTENT.
''' </summary>
Public Declare Function SendMessageLong Lib "user32" Alias "SendMessageA" (ByVal hWnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer

''' <summary>
''' Returns 0 when the call fails or times out; the window's reply is written to lpdwResult.
''' </summary>
Public Declare Function SendMessageTimeout Lib "user32" Alias "SendMessageTimeoutA" (ByVal hWnd As Integer, ByVal Msg As Integer, ByVal wParam As Integer, ByVal lParam As Integer, ByVal fuFlags As Integer, ByVal uTimeout As Integer, ByRef lpdwResult As Integer) As Integer

Public Declare Function DLLSelfRegister Lib "VB5STKIT.DLL" (ByVal lpDllName As String) As Short
Public Declare Function RegisterTLB Lib "VB5STKIT.DLL" (ByVal lpTLBName As String) As Short

''' <summary>
''' The context is passed by its first Byte so the native side sees the whole array. Init must fill
''' it before the same buffer is given to Blowfish_Encrypt or Blowfish_Decrypt.
''' </summary>
Public Declare Sub Blowfish_Init Lib "3ZLIB10.DLL" (ByRef ctx As Byte, ByVal key As String, ByVal KeyLen As Integer)
Public Declare Sub Blowfish_Encrypt Lib "3ZLIB10.DLL" (ByRef ctx As Byte, ByVal sXL As String, ByVal sXR As String)
Public Declare Sub Blowfish_Decrypt Lib "3ZLIB10.DLL" (ByRef ctx As Byte, ByVal sXL As String, ByVal sXR As String)
Public Declare Function encode Lib "3ZLIB10.DLL" (ByVal Dest As String, ByVal destLen As Integer, ByVal Source As String, ByVal sourcelen As Integer) As Integer
''' <summary>
''' destLen is passed ByRef here, unlike in encode, so the native side can change the caller's
''' variable.
''' </summary>
Public Declare Function decode Lib "3ZLIB10.DLL" (ByVal Dest As String, ByRef destLen As Integer, ByVal Source As String, ByVal sourcelen As Integer) As Integer
Public Declare Function Hashpw Lib "3ZLIB10.DLL" (ByVal sUser As String, ByVal sPassword As String, ByVal sHash As String) As Integer
Public Declare Function UspsFsbEncode Lib "3ZLIB10.DLL" (ByVal sTrackingCode As String, ByVal sRoutingCode As String, ByVal sBarcode As String) As Integer

''' <summary>
''' Enabling a privilege follows this order: open the process token, look up the privilege's LUID by
''' name, then pass it to AdjustTokenPrivileges, which can return success without assigning every
''' privilege.
''' </summary>
Public Declare Function OpenProcessToken Lib "advapi32" (ByVal ProcessHandle As Integer, ByVal DesiredAccess As Integer, ByRef TokenHandle As Integer) As Integer
Public Declare Function LookupPrivilegeValue Lib "advapi32" Alias "LookupPrivilegeValueA" (ByVal lpSystemName As String, ByVal lpName As String, ByRef lpLuid As LUID) As Integer
Public Declare Function AdjustTokenPrivileges Lib "advapi32" (ByVal TokenHandle As Integer, ByVal DisableAllPrivileges As Integer, ByRef NewState As TOKEN_PRIVILEGES, ByVal BufferLength As Integer, ByRef PreviousState As TOKEN_PRIVILEGES, ByRef ReturnLength As Integer) As Integer

''' <summary>
''' Returns 0 on success, otherwise an error code; extended network errors are then read with
''' WNetGetLastError.
''' </summary>
Public Declare Function WNetAddConnection2 Lib "mpr.dll" Alias "WNetAddConnection2A" (ByRef lpNetResource As tgNETRESOURCE, ByVal lpPassword As String, ByVal lpUsername As String, ByVal dwFlags As Integer) As Integer
Public Declare Function WNetCancelConnection2 Lib "mpr.dll" Alias "WNetCancelConnection2A" (ByVal lpName As String, ByVal dwFlags As Integer, ByVal fForce As Integer) As Integer
''' <summary>
''' lpnLength gives the buffer size in and receives the needed length back.
''' </summary>
Public Declare Function WNetGetUser Lib "mpr.dll" Alias "WNetGetUserA" (ByVal lpName As String, ByVal lpUsername As String, ByRef lpnLength As Integer) As Integer
'Used By Net Functions To Return Actual Net Error
Public Declare Function WNetGetLastError Lib "mpr.dll" Alias "WNetGetLastErrorA" (ByRef lpError As Integer, ByVal lpErrorBuf As String, ByVal nErrorBufSize As Short, ByVal lpNameBuf As String, ByVal nNameBufSize As Short) As Short

'----------------------------------------------------------------------
' Process API Implementation  Used for PROCESSES enumeration
'----------------------------------------------------------------------
'1.QUERY THE OS TO RETURN A LIST OF RUNNING PROCESSES
Public Declare Function EnumProcesses Lib "psapi.dll" (ByRef processIds As Integer, ByVal Size As Integer, ByRef needed As Integer) As Boolean
'2.GET A HANDLE TO UNDERLYING APPLICATION MODULE
Public Declare Function EnumProcessModules Lib "psapi.dll" (ByVal HANDLE As Integer, ByRef modules As Integer, ByVal Size As Integer, ByRef needed As Integer) As Integer
'3.PASS MODULE HANDLE TO GetModuleBaseNameA TO RETURN PROCESS EXE NAME
Public Declare Function GetModuleBaseName Lib "psapi.dll" Alias "GetModuleBaseNameA" (ByVal hProcess As Integer, ByVal hModule As Integer, ByVal sBaseName As String, ByVal sBaseNameSize As Integer) As Integer

'----------------------------------------------------------
'TMUSB SDK Function Declarations.....
'-----------------------------------------------------------

Public Declare Function TMUSBOpen Lib "TMUSBVB.DLL" (ByVal lpFileName As String) As Integer
''' <summary>
''' Each TMUSB call after opening takes the hObject returned by TMUSBOpen, and Close releases it.
''' </summary>
Public Declare Function TMUSBClose Lib "TMUSBVB.DLL" (ByVal hObject As Integer) As Integer
Public Declare Function TMUSBEnum Lib "TMUSBVB.DLL" (ByVal n As Integer, ByVal path As String) As Integer

''' <summary>
''' The String buffer must be sized before the call; the byte count actually transferred comes back
''' through the ByRef argument.
''' </summary>
Public Declare Function TMUSBRead Lib "TMUSBVB.DLL" (ByVal hObject As Integer, ByVal lpBuffer As String, ByVal nNumberOfBytesToRead As Integer, ByRef lpNumberOfBytesRead As Integer) As Integer
Public Declare Function TMUSBWrite Lib "TMUSBVB.DLL" (ByVal hObject As Integer, ByVal lpBuffer As String, ByVal nNumberOfBytesToWrite As Integer, ByRef lpNumberOfBytesWritten As Integer) As Integer

Public Declare Function TMUSBGetVersion Lib "TMUSBVB.DLL" (ByVal hObject As Integer, ByRef lpVersion As Integer) As Integer
''' <summary>
''' Windows appends .DLL to a library name without an extension, so "TMUSBVB" loads the same library
''' as "TMUSBVB.DLL" above.
''' </summary>
Public Declare Function TMUSBVBGetVersion Lib "TMUSBVB" (ByRef lpVersion As Integer) As Integer

Public Declare Function TMUSBSoftReset Lib "TMUSBVB" (ByVal hObject As Integer) As Integer
Public Declare Function TMUSBGetTimeout Lib "TMUSBVB" (ByVal hObject As Integer, ByRef lpMultiplier As Integer, ByRef lpConstant As Integer) As Integer
Public Declare Function TMUSBSetTimeout Lib "TMUSBVB" (ByVal hObject As Integer, ByVal nMultiplier As Integer, ByVal nConstant As Integer) As Integer
Public Declare Function TMUSBGetIsOffline Lib "TMUSBVB" (ByVal hObject As Integer) As Integer

Public Declare Function TMUSBSetOfflineSend Lib "TMUSBVB" (ByVal hObject As Integer, ByVal Flag As Integer) As Integer

'---------------------------------------------------------
'   VERSION - dll
'---------------------------------------------------------

Public Declare Function GetFileVersionInfoSize Lib "Version.dll" Alias "GetFileVersionInfoSizeA" (ByVal lptstrFilename As String, ByRef lpdwHandle As Integer) As Integer
'-------------------------------------------------------------------------
' WSOCK32 lib
'-----------------------------------------------------------------------

' functions

Public Declare Function GetHostByName Lib "wsock32.dll" Alias "gethostbyname" (ByVal sHostname As String) As Integer
''' <summary>
''' Each successful WSAStartup needs a matching WSACleanup, and GetHostByName only works between the
''' two.
''' </summary>
Public Declare Function WSACleanup Lib "wsock32.dll" () As Integer
''' <summary>
''' The version word holds the major version in its low byte and the minor in its high byte, for
''' example &amp;H101 requests 1.1.
''' </summary>
Public Declare Function WSAStartup Lib "wsock32.dll" (ByVal lVersionRequired As Integer, ByRef lpWSAdata As tgAPI_WSA_DATA) As Integer

End Module
