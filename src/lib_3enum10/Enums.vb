Option Explicit On
Imports System.Runtime.InteropServices

Namespace Global.lib_3enum10

    ''' <summary>How a device is attached (the lIntType of the device records).</summary>
    Public Enum InterfaceType As Integer
        None_Renamed = 0
        COM_Renamed = 1
        SerialPort = 1
        PAC = 3
        PacBarcode = 3
        PacCashDrawer = 3
        OPOS = 4
        OPOS_Renamed = 4
        USB_Renamed = 5
        Keyboard_Renamed = 6
        DaisyChain = 7
        DaisyChainDrawer = 7
        MultipleMonitor = 10
        SerialMultipleMonitor = 10
        TCTIP = 15
        DebitPad = 16
    End Enum

    ''' <summary>Input device behind a serial port (lInputDevType), same codes as the device type numbers.</summary>
    Public Enum DeviceType As Integer
        Barcode_Renamed = 8
    End Enum

    Public Enum CommHandshaking As Integer
        None = 0
        XON = 1
        RTS = 2
        Both = 3
        Triad = 4
        TriadRTS = 5
    End Enum

    Public Enum egCOM_COLOR As Integer
        sgCOM_COLOR_1 = 1
        sgCOM_COLOR_2 = 2
        sgCOM_COLOR_3 = 3
        sgCOM_COLOR_4 = 4
        sgCOM_COLOR_5 = 5
        sgCOM_COLOR_6 = 6
        eCOLOR_Main1 = 1
        eCOLOR_Main2 = 2
        eCOLOR_Warning = 3
        eCOLOR_Toolbar = 4
        eCOLOR_HotField = 5
        eCOLOR_Background = 6
        egCOM_COLOR_STANDARD = 1
        egCOM_COLOR_1 = 1
        egCOM_COLOR_2 = 2
        egCOM_COLOR_TOOLBAR = 4
    End Enum

    ''' <summary>Window style of a started program (clsBaseEXEC.COMexecApp).</summary>
    Public Enum egEXEC_WINDOW_STYLE As Integer
        EXEC_NORMALOP = 1
    End Enum

    Public Enum egCOM_SCREEN_SIZE As Integer
        egSCREEN_SIZE_NONE = 0
        eg_OTHER = 0
        lgCOM_SCREEN_SIZE_640x480_FULL = 1
        lgCOM_SCREEN_SIZE_640x480_HALF = 2
        lgCOM_SCREEN_SIZE_640x480_POPUP = 3
        ' The small and largest sizes hold the designed client areas of the forms that ask for them on a
        ' 1280x1024 screen: frmVirtPP 591x435, frmRecPtr 298x608, frmVirtual placed at the left edge.
        egSCRN_SIZE_SM = 1
        SCREEN_SIZE_SMALL = 7
        lgCOM_SCREEN_SIZE_800x600_FULL = 4
        egMED_SCREEN = 4
        lgCOM_SCREEN_SIZE_800x600_HALF = 5
        lgCOM_SCREEN_SIZE_800x600_POPUP = 6
        lgCOM_SCREEN_SIZE_1024x768_FULL = 7
        lgCOM_SCREEN_SIZE_1024x768_POPUP = 8
        lgCOM_SCREEN_SIZE_1280x1024_FULL = 9
        lgCOM_SCREEN_SIZE_1366x768_FULL = 10
        lgCOM_SCREEN_SIZE_1440x900_FULL = 11
        lgCOM_SCREEN_SIZE_1920x1080_FULL = 12
        frmSCREEN_LARGEST = 9
    End Enum

    ''' <summary>Resource ids of the custom prompt captions.</summary>
    Public Enum egCOM_CUSTOM_PROMPT As Integer
        CUSTOM_PROMPT_STORE = 101
        egCUST_PROMPT_STORE = 101
        CUSTOM_PROMPT_CLERK = 102
        CUSTOM_PROMPT_CLASS = 103
        CUSTOM_PROMPT_FINELINE = 104
        CUSTOM_PROMPT_ITEM = 105
    End Enum

    Public Enum egCOM_FIELD_APPEARANCE As Integer
        lmCOM_FIELD_NULL = -1
    End Enum

    Public Enum egCOM_FIELD_BORDER_STYLE As Integer
        lmCOM_FIELD_NULL = -1
    End Enum

    ''' <summary>Message box style flags (as MsgBoxStyle).</summary>
    Public Enum egMSG_INPUT As Integer
        msgINPUT_NONE = 0
        lgMB_OK = 0
        egMB_OK = 0
    End Enum

    ''' <summary>Host option numbers asked through DoGetOptionSetting.</summary>
    Public Enum egOPT88_E4W As Integer
        egOPT88_E4W_BLUEMESH_CREDITAZID = 1
    End Enum

    Public Enum egGDC_INDEX As Integer
        GDC_LOGPIXELSX = 88
    End Enum

    Public Enum egFILE_CREATION_DISPOSITION As Integer
        OPEN_EXISTING = 3
    End Enum

    ''' <summary>Serial port settings block; Bits1 holds the flag bits (fBinary, fParity, ... fDtrControl, fRtsControl).</summary>
    <StructLayout(LayoutKind.Sequential)>
    Public Structure DCB
        Public DCBlength As Integer
        Public BaudRate As Integer
        Public Bits1 As Integer
        Public wReserved As Short
        Public XonLim As Short
        Public XoffLim As Short
        Public ByteSize As Byte
        Public Parity As Byte
        Public StopBits As Byte
        Public XonChar As Byte
        Public XoffChar As Byte
        Public ErrorChar As Byte
        Public EofChar As Byte
        Public EvtChar As Byte
        Public wReserved1 As Short
    End Structure

    ''' <summary>A text extent in pixels.</summary>
    <StructLayout(LayoutKind.Sequential)>
    Public Structure SIZEAPI
        Public X As Integer
        Public Y As Integer
    End Structure

    ''' <summary>Capabilities of a HID device (report lengths and counts).</summary>
    <StructLayout(LayoutKind.Sequential)>
    Public Structure HIDP_CAPS
        Public Usage As Short
        Public UsagePage As Short
        Public InputReportByteLength As Short
        Public OutputReportByteLength As Short
        Public FeatureReportByteLength As Short
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=17)> Public Reserved() As Short
        Public NumberLinkCollectionNodes As Short
        Public NumberInputButtonCaps As Short
        Public NumberInputValueCaps As Short
        Public NumberInputDataIndices As Short
        Public NumberOutputButtonCaps As Short
        Public NumberOutputValueCaps As Short
        Public NumberOutputDataIndices As Short
        Public NumberFeatureButtonCaps As Short
        Public NumberFeatureValueCaps As Short
        Public NumberFeatureDataIndices As Short

        ''' <summary>A copy that does not share the Reserved array.</summary>
        Public Function Clone() As HIDP_CAPS
            Dim o As HIDP_CAPS = Me
            If Reserved IsNot Nothing Then o.Reserved = CType(Reserved.Clone(), Short())
            Return o
        End Function
    End Structure

End Namespace
