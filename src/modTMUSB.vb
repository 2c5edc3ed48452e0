' Declares public constants for path length, an invalid-handle sentinel of -1, and a read-buffer
' size.
Option Strict Off
Option Explicit On
Module modTMUSB

    Public Const MAX_PATH As Short = 260
    Public Const INVALID_HANDLE_VALUE As Short = -1
    Public Const lgMAX_USB_READ_BUF As Integer = 1024

End Module
