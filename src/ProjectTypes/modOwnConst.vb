Option Strict Off
Option Explicit On

''' <summary>
''' Constants the code uses by bare name from several files (root namespace RalmeVia, so every
''' file finds them before any Imports).
''' </summary>
Module modOwnConst
    ' Control characters of the device protocols (same as lmCC_* in retCatapult20).
    Public Const STX As Integer = 2
    Public Const ETX As Integer = 3
    Public Const ACK As Integer = 6
    Public Const NAK As Integer = 21
    Public Const ESC As Integer = 27
    Public Const FS As Integer = 28
    Public Const FS_ASC As Integer = 28
    Public Const FS_ As Integer = 28
    Public Const sgCR As String = vbCr

    ' Bitmap header compression: uncompressed.
    Public Const BI_RGB As Integer = 0

    ' CreateFile access and sharing flags, and the invalid handle.
    Public Const GENERIC_READ As Integer = &H80000000
    Public Const GENERIC_WRITE As Integer = &H40000000
    Public Const FILE_SHARE_READ As Integer = 1
    Public Const FILE_SHARE_WRITE As Integer = 2
    Public Const cnINVALID_HANDLE_VALUE As Integer = -1

    ''' <summary>
    ''' Modem status bit meaning "transmit buffer empty" (GetCommModemStatus). It lies above the
    ''' standard line bits (CTS &amp;H10 .. RLSD &amp;H80).
    ''' </summary>
    Public Const MS_TXEMPTY_ON As Integer = &H10000

    ' Key codes sent by the OPOS pinpad form keys.
    Public Const VK_A As Integer = &H41
    Public Const VK_B As Integer = &H42
    Public Const VK_G As Integer = &H47
    Public Const VK_H As Integer = &H48
    Public Const VK_I As Integer = &H49
    Public Const VK_J As Integer = &H4A
    Public Const VK_K As Integer = &H4B
    Public Const VK_L As Integer = &H4C
    Public Const VK_O As Integer = &H4F

    ' Message box buttons and icons (inputs) and answers (results), as MsgBoxStyle/MsgBoxResult.
    Public Const emOK As Integer = 0
    Public Const emCANCEL_RETRY As Integer = 5
    Public Const emQUESTION As Integer = 32
    Public Const emEXCLAMATION As Integer = 48
    Public Const emCANCEL As Integer = 2
    Public Const emRETRY As Integer = 4
    Public Const egIDCANCEL As Integer = 2
    Public Const egIDYES As Integer = 6

    ''' <summary>The kernel32 calls (HID reports are written through it).</summary>
    Public ReadOnly Property API As lib_3enum10.clsNativeMethodsKernel32
        Get
            Return VisualBasic6_Support.lib_3enum10_clsNativeMethodsKernel32_DefInstance
        End Get
    End Property
End Module
