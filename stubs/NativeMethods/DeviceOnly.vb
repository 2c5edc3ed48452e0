' STAND-IN for the maker's lib_3enum10.clsNativeMethodsHid, clsNativeMethodsSetupapi, clsNativeMethodsWinspool
' and clsNativeMethods3hpac32: wrappers of the Windows DLLs hid.dll, setupapi.dll, winspool.drv and of the
' PAC box driver 3hpac32.dll, none of which this machine has. They reach hardware only, so each call answers
' "no device": no HID device is found, no printer queue opens, the PAC box reports a ready, empty port
' (so the callers' busy-wait loops end at once) and its selects and bell do nothing.
Option Explicit On

Namespace Global.lib_3enum10

    Public Class clsNativeMethodsHid
        Public Shared ReadOnly Property HidP_Input As Integer = 0

        ''' <summary>No HID class driver here: 0, the GUID is left as it is.</summary>
        Public Shared Function HidD_GetHidGuid(ByRef tGuid As RalmeVia.tgGUID) As Integer
            Return 0
        End Function

        Public Shared Function HidD_GetAttributes(ByVal hDevice As Integer, ByRef tAttributes As RalmeVia.HIDD_ATTRIBUTES) As Integer
            Return 0
        End Function

        Public Shared Function HidD_GetPreparsedData(ByVal hDevice As Integer, ByRef lPreparsedData As Integer) As Integer
            lPreparsedData = 0
            Return 0
        End Function

        Public Shared Function HidD_FreePreparsedData(ByVal lPreparsedData As Integer) As Integer
            Return 0
        End Function

        Public Shared Function HidP_GetCaps(ByVal lPreparsedData As Integer, ByRef tCaps As HIDP_CAPS) As Integer
            Return 0
        End Function

        Public Shared Function HidP_GetValueCaps(ByVal lReportType As Integer, ByRef xValueCaps As Byte, ByRef iValueCapsLength As Short, ByVal lPreparsedData As Integer) As Integer
            iValueCapsLength = 0
            Return 0
        End Function
    End Class

    Public Class clsNativeMethodsSetupapi
        Public Shared ReadOnly Property DIGCF_PRESENT As Integer = &H2
        Public Shared ReadOnly Property DIGCF_DEVICEINTERFACE As Integer = &H10

        ''' <summary>An (empty) device information set: -1 (INVALID_HANDLE_VALUE) means none.</summary>
        Public Shared Function SetupDiGetClassDevs(ByRef tClassGuid As RalmeVia.tgGUID, ByVal sEnumerator As String, ByVal hwndParent As Integer, ByVal lFlags As Integer) As Integer
            Return -1
        End Function

        ''' <summary>0: there is no (further) device interface.</summary>
        Public Shared Function SetupDiEnumDeviceInterfaces(ByVal hDevInfo As Integer, ByVal lDevInfoData As Integer, ByRef tGuid As RalmeVia.tgGUID,
                                                           ByVal lMemberIndex As Integer, ByRef tInterfaceData As RalmeVia.SP_DEVICE_INTERFACE_DATA) As Integer
            Return 0
        End Function

        Public Shared Function SetupDiGetDeviceInterfaceDetail(ByVal hDevInfo As Integer, ByRef tInterfaceData As RalmeVia.SP_DEVICE_INTERFACE_DATA,
                                                               ByVal lDetailData As Integer, ByVal lDetailSize As Integer, ByRef lRequiredSize As Integer, ByVal lDevInfoData As Integer) As Integer
            lRequiredSize = 0
            Return 0
        End Function

        Public Shared Function SetupDiGetDeviceInterfaceDetailX(ByVal hDevInfo As Integer, ByRef tInterfaceData As RalmeVia.SP_DEVICE_INTERFACE_DATA,
                                                                ByRef tDetailData As RalmeVia.SP_DEVICE_INTERFACE_DETAIL_DATA, ByVal lDetailSize As Integer,
                                                                ByRef lRequiredSize As Integer, ByVal lDevInfoData As Integer) As Integer
            lRequiredSize = 0
            Return 0
        End Function
    End Class

    Public Class clsNativeMethodsWinspool
        ''' <summary>No Windows printer queue exists here: the open fails (0) and the caller reports it.</summary>
        Public Shared Function OpenPrinter(ByVal sPrinterName As String, ByRef hPrinter As Integer, ByRef tDefault As RalmeVia.tgAPI_PRINTER_DEFAULTS) As Integer
            hPrinter = 0
            Return 0
        End Function

        Public Shared Function StartDocPrinter(ByVal hPrinter As Integer, ByVal lLevel As Integer, ByRef tDocInfo As RalmeVia.tgAPI_DOC_INFO_1) As Integer
            Return 0
        End Function

        Public Shared Function WritePrinter(ByVal hPrinter As Integer, ByVal sBuffer As String, ByVal lCount As Integer, ByRef lWritten As Integer) As Integer
            lWritten = 0
            Return 0
        End Function

        Public Shared Function EndPagePrinter(ByVal hPrinter As Integer) As Integer
            Return 0
        End Function

        Public Shared Function EndDocPrinter(ByVal hPrinter As Integer) As Integer
            Return 0
        End Function

        Public Shared Function ClosePrinter(ByVal hPrinter As Integer) As Integer
            Return If(hPrinter = 0, 0, 1)
        End Function
    End Class

    Public Class clsNativeMethods3hpac32
        ''' <summary>LPT status with "selected" (&amp;H10) and "not busy" (&amp;H80) set and "paper out" (&amp;H20) clear.</summary>
        Private Const lmLPT_READY As Integer = &H90
        Public Shared Sub SetPACPort(ByVal lPort As Integer)
        End Sub

        Public Shared Sub PACId(ByVal iSelect As Short)
        End Sub

        Public Shared Function PACgetLptStatus(ByVal lPort As Integer) As Integer
            Return lmLPT_READY
        End Function

        Public Shared Sub PACBell(ByVal lFrequency As Integer, ByVal lDuration As Integer)
        End Sub
    End Class

End Namespace
