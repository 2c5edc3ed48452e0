Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

' The project's structures (root namespace RalmeVia), including those passed to the
' lib_3enum10 native-method classes. Only the fields the code touches plus the layout fields
' that give the structures their size (LenB6) are declared.

''' <summary>A date serial (qDate) and the seconds since midnight (lTime).</summary>
Public Structure DATE_TIME
    Public qDate As Integer
    Public lTime As Integer
End Structure

''' <summary>Rectangle in pixels (screen and taskbar areas).</summary>
Public Structure RECT
    Public Left As Integer
    Public Top As Integer
    Public Right As Integer
    Public Bottom As Integer
End Structure

''' <summary>Network resource of the WNetAddConnection2 declaration.</summary>
Public Structure tgNETRESOURCE
    Public dwScope As Integer
    Public dwType As Integer
    Public dwDisplayType As Integer
    Public dwUsage As Integer
    Public lpLocalName As String
    Public lpRemoteName As String
    Public lpComment As String
    Public lpProvider As String
End Structure

''' <summary>Preferences read at start-up (3setup.ini [Preferences]).</summary>
Public Structure tgCOM_CATAPULT_PREFERENCES
    Public bBloxMessagesNoBeep As Boolean
    Public bEditAssumeNoDecimals As Boolean
    Public bEditAssumeNoDecimalsPOS As Boolean
    Public bKeybufObeyNumLock As Boolean
End Structure

''' <summary>A GUID in its four-part layout; New tgGUID(True) allocates Data4.</summary>
<StructLayout(LayoutKind.Sequential)>
Public Structure tgGUID
    Public Data1 As Integer
    Public Data2 As Short
    Public Data3 As Short
    <MarshalAs(UnmanagedType.ByValArray, SizeConst:=8)> Public Data4() As Byte

    Public Sub New(ByVal bInit As Boolean)
        Data4 = New Byte(7) {}
    End Sub
End Structure

''' <summary>One device interface of a device information set.</summary>
<StructLayout(LayoutKind.Sequential)>
Public Structure SP_DEVICE_INTERFACE_DATA
    Public cbSize As Integer
    Public InterfaceClassGuid As tgGUID
    Public Flags As Integer
    Public Reserved As Integer

    Public Sub New(ByVal bInit As Boolean)
        InterfaceClassGuid = New tgGUID(True)
    End Sub
End Structure

''' <summary>One device of a device information set.</summary>
<StructLayout(LayoutKind.Sequential)>
Public Structure SP_DEVINFO_DATA
    Public cbSize As Integer
    Public ClassGuid As tgGUID
    Public DevInst As Integer
    Public Reserved As Integer

    Public Sub New(ByVal bInit As Boolean)
        ClassGuid = New tgGUID(True)
    End Sub
End Structure

''' <summary>Device path of a device interface, as ANSI bytes; New(True) allocates the buffer.</summary>
<StructLayout(LayoutKind.Sequential)>
Public Structure SP_DEVICE_INTERFACE_DETAIL_DATA
    Public cbSize As Integer
    <MarshalAs(UnmanagedType.ByValArray, SizeConst:=260)> Public DevicePath() As Byte

    Public Sub New(ByVal bInit As Boolean)
        DevicePath = New Byte(259) {}
    End Sub
End Structure

''' <summary>
''' Vendor and product of a HID device. The ids are Integer rather than the native 16-bit
''' fields so that ids above &amp;H7FFF compare equal to the configured lVendorId/lProductId.
''' </summary>
<StructLayout(LayoutKind.Sequential)>
Public Structure HIDD_ATTRIBUTES
    Public Size As Integer
    Public VendorID As Integer
    Public ProductID As Integer
    Public VersionNumber As Integer
End Structure

''' <summary>Document description for StartDocPrinter.</summary>
Public Structure tgAPI_DOC_INFO_1
    Public pDocName As String
    Public pOutputFile As String
    Public pDatatype As String
End Structure

''' <summary>Printer defaults for OpenPrinter.</summary>
Public Structure tgAPI_PRINTER_DEFAULTS
    Public pDatatype As String
    Public pDevMode As Integer
    Public DesiredAccess As Integer
End Structure
