Imports System.Runtime.InteropServices
Imports CodeArchitects.VB6Library

Partial Public Class retCatapult20
  Inherits VB6UserControl

  'general

  'MSR and BCR

  'MICR

  'OPOS CASH DRAWER TASK KILL GLOBALS

  'control variables to manage buffers for DEF FieldStat method and DEF GetState method

  'to notify back-end apps of magstripe reader errors

  'for multithreading, Removing monitors may be turned off

  'for special  chicken and egg error handling

  'The ICT200 uses three different download commands, although we only call the first one

  Private bmPacYCableOptionRead As Boolean
  ''' <summary>
  ''' Each of these flags records whether its matching setting has already been loaded. The lazy
  ''' getters below test the flag first, so the value is read or parsed at most once per control
  ''' instance. Because the flags start as False, the first call always does the read.
  ''' </summary>
  Private bmPinPadOriginalProtocolRead As Boolean
  Private bmSkuLinePartModeRead As Boolean
  Private bmPinpadFieldsCntRead As Boolean

  ''' <summary>
  ''' Sets the control's starting state before the container reads or creates persisted properties.
  ''' The VB6 sequence runs Initialize first and then either InitProperties or ReadProperties, so
  ''' anything set here can still be overridden from the property bag. bmNoDevices starts True until
  ''' a device is configured.
  ''' </summary>
  Protected Overrides Sub UserControl_Initialize_VB6()
    'see initialization function to confirm that these variables are not initializing to their VBC intrinsic default values
    'or to the value they are initialized with in code

    bmNoDevices = True

    ' These flags hold transfer and MICR arming state. They start cleared so no buffer flush,
    ' transmit or insert/remove action appears pending when the control first loads.
    bmFlushBuffers = False
    bmXmitting = False
    bmPrintBarcodesOnReceipts = True  'flag for polutex LSI monitor in bxpos to optionally turn off monitor print on receipt passing
    bmMicrOposInsert = False
    bmMicrOposRemove = False
    bmTcpRecMon = False
    bmMonitorLicensed = False
    bmMicrFirstArm = True
    bmMicrComOpen = False
    ' An empty string here means no minimum balance has been set yet.
    smMinimumBalanceForCashBack = ""

    'knocks out polutex dups in case programmer does not
    bmTossDuplicateBalanceMsgs = False

    ' ReDim without Preserve replaces any earlier array with a new one indexed 0 to 1. Only
    ' element 1 is filled in, so callers address the first port as index 1. The zero and empty
    ' assignments restate the defaults ReDim already gives; the loaded flag is the one value that
    ' actually differs.
    ReDim tmCOM(1)
    tmCOM(1).lCommPort = 0
    tmCOM(1).sPortSettings = ""
    tmCOM(1).bPDQcommLoaded = True

    ' Follows the same one-based pattern as tmCOM, this time for the second kind of serial
    ' control, whose loaded flag also starts True.
    ReDim tmMSCOM(1)
    tmMSCOM(1).lCommPort = 0
    tmMSCOM(1).sPortSettings = ""
    tmMSCOM(1).bMScommLoaded = True

    ' Holds a single parallel port entry at index 1, with both the descriptor and the port number
    ' cleared.
    ReDim tmLPT(1)
    tmLPT(1).iFD = 0
    tmLPT(1).lPort = 0

    ' Neither tmBarcode nor tmCashDrawer is ReDimmed in this method. These writes therefore depend
    ' on both arrays already having an upper bound of at least 2, or they fail with an index
    ' error.
    tmBarcode(1).lIntType = 0
    tmBarcode(2).lIntType = 0

    ' Only one magstripe slot is created, at index 1, and its interface type starts at 0.
    ReDim tmMagstripe(1)
    tmMagstripe(1).lIntType = 0
    tmCashDrawer(1).lDrawerNum = 0
    tmCashDrawer(2).lDrawerNum = 0

    ' tmPAC is a single structure rather than an array, so its data and command ports are cleared
    ' directly.
    tmPAC.lDataPort = 0
    tmPAC.lCmdPort = 0

    smIthacaCodes = ""

    'errors are displayed on magstripe/printer screens on back-end/pc tender forms
    ReDim smMagstripeErrors(4)
    ' The messages are stored at indexes 1 to 4 and index 0 stays empty, so an error code n maps
    ' directly to smMagstripeErrors(n). For example, code 3 selects the third message. Any code
    ' above 4 has no entry and would raise an index error.
    smMagstripeErrors(1) = "NO STX"
    smMagstripeErrors(2) = "NO ETX"
    smMagstripeErrors(3) = "NO LRC"
    smMagstripeErrors(4) = "PARITY ERROR"

    ' Element 0 is deliberately left empty and elements 1 to 3 carry text. No ReDim is done here,
    ' so the array must already hold at least four elements.
    smLDTxmodemPreamble(0) = ""
    smLDTxmodemPreamble(1) = "COTTER"
    smLDTxmodemPreamble(2) = "COMPANY"
    smLDTxmodemPreamble(3) = "YTRUEVALUE"
    ' Cleared so that the version check is treated as still pending on the first use after load.
    bmIbmEftVersionCheckComplete = False
  End Sub

  'lazy-loaded ini settings
  Private Function p_bPacMultipleSelects() As Boolean
    ' The first call reads PacMultipleSelects from the Preferences section, using True when the
    ' entry is missing, and caches the result. Later calls return the cached value, so edits to
    ' the INI made after that first call take effect only in a new control instance.
    If bmPacMultipleSelectsRead Then
      p_bPacMultipleSelects = bmPacMultipleSelects
    Else
      bmPacMultipleSelects = lib_3libbase_clsBaseINI_DefInstance.bINIsysReadBoolean("Preferences", "PacMultipleSelects", True)
      p_bPacMultipleSelects = bmPacMultipleSelects
      bmPacMultipleSelectsRead = True
    End If
  End Function

  ''' <summary>
  ''' Uses the same cache-then-read pattern as the getter above. When the INI entry is absent the
  ''' default is 6.
  ''' </summary>
  Private Function p_lPacYCableOption() As Integer
    If bmPacYCableOptionRead Then
      p_lPacYCableOption = lmPacYCableOption
    Else
      lmPacYCableOption = lib_3libbase_clsBaseINI_DefInstance.lINIsysReadLong("Preferences", "PacYCableOption", 6)
      p_lPacYCableOption = lmPacYCableOption
      bmPacYCableOptionRead = True
    End If
  End Function

  ''' <summary>
  ''' The lookup goes through the preference helper, which takes only the key and no section name,
  ''' and it defaults to True. The value is cached after the first read.
  ''' </summary>
  Private Function p_bPinPadOriginalProtocol() As Boolean
    If bmPinPadOriginalProtocolRead Then
      p_bPinPadOriginalProtocol = bmPinPadOriginalProtocol
    Else
      bmPinPadOriginalProtocol = lib_3libbase_clsBaseINI_DefInstance.bINIsysGetPreference("PinPadOriginalProtocol", True)
      p_bPinPadOriginalProtocol = bmPinPadOriginalProtocol
      bmPinPadOriginalProtocolRead = True
    End If
  End Function

  ''' <summary>
  ''' The INI value is stored as an integer but returned as Boolean through CBool. Zero becomes
  ''' False and any nonzero value becomes True, so 1 (the default), 2 or -1 all give True. The
  ''' integer is still kept in lmSkuLinePartMode for any code that needs the raw number.
  ''' </summary>
  Private Function p_lSkuLinePartMode() As Boolean
    If bmSkuLinePartModeRead Then
      p_lSkuLinePartMode = CBool(lmSkuLinePartMode)
    Else
      lmSkuLinePartMode = lib_3libbase_clsBaseINI_DefInstance.lINIsysGetPreference("SkuLinePart_Mode", 1)
      p_lSkuLinePartMode = CBool(lmSkuLinePartMode)
      bmSkuLinePartModeRead = True
    End If
  End Function

  ''' <summary>
  ''' The count is not read from the INI; it is a side effect of parsing the pinpad field definition
  ''' file. The Read flag is set only after the parse returns, so if parsing raises an error the
  ''' flag stays False and the next call parses again.
  ''' </summary>
  Private Function p_lPinpadFieldsCnt() As Integer
    If bmPinpadFieldsCntRead Then
      p_lPinpadFieldsCnt = lmPinpadFieldsCnt
    Else
      'the record count is set by the def fieldstat program
      p_PinpadParseFieldDefFile()
      p_lPinpadFieldsCnt = lmPinpadFieldsCnt
      bmPinpadFieldsCntRead = True
    End If
  End Function

  ''' <summary>
  ''' In VB6 this runs only when a fresh instance is created with no saved properties; otherwise
  ''' ReadProperties runs instead. Both paths therefore have to leave bmPinPadApp with a defined
  ''' value.
  ''' </summary>
  Protected Overrides Sub UserControl_InitProperties()
    'set any properties and their default values
    bmPinPadApp = False
  End Sub

  ''' <summary>
  ''' Reads the saved PinPadApp value and falls back to False when the property bag has no entry.
  ''' That default must match the one passed to WriteProperty, or saved and loaded values can drift
  ''' apart.
  ''' </summary>
  Protected Overrides Sub UserControl_ReadProperties(ByRef PropBag As VB6PropertyBag)
    'read persisted properties
    bmPinPadApp = PropBag.ReadProperty("PinPadApp", False)
  End Sub

  ''' <summary>
  ''' Runs on the Load event and forces the control to a fixed 495 by 495 twips, whatever the
  ''' designer layout size. At 15 twips per pixel (96 DPI) this is 33 by 33 pixels.
  ''' </summary>
  Private Sub UserControl_Show() Handles MyBase.Load
    HeightTwips = 495
    WidthTwips = 495
  End Sub

  ''' <summary>
  ''' The sign-off message is written before the log is closed, because a message written after
  ''' p_LogClose would have no open log to go to.
  ''' </summary>
  Protected Overrides Sub UserControl_Terminate_VB6()
    p_LogMsg("UserControl_Terminate", "3ret20 signing off (terminating)")
    p_LogClose()
  End Sub

  ''' <summary>
  ''' Passing False as the default follows VB6 property bag semantics: a False value matches the
  ''' default, so an entry is normally stored only when PinPadApp is True.
  ''' </summary>
  Protected Overrides Sub UserControl_WriteProperties(ByRef PropBag As VB6PropertyBag)
    'persist any necessary properties
    PropBag.WriteProperty("PinPadApp", bmPinPadApp, False)
  End Sub

  ''' <summary>
  ''' Runs the same termination steps, so the sign-off message is logged and the log closed every
  ''' time this is called.
  ''' </summary>
  Private Sub ClearDisposableFields()
    UserControl_Terminate_VB6()
  End Sub

  ''' <summary>
  ''' Fixed-length record layout: 2 + 19 + 20 + 1 = 42 bytes per record. VB structures cannot
  ''' declare a parameterless constructor, so the Boolean-argument constructor exists only to size
  ''' the arrays. Read and Write must process the fields in the same order for records to
  ''' round-trip.
  ''' </summary>
  Friend Structure P_BINFILE_IO_T
    Implements ICloneable, IVB6FileGetPut
    'common read from binary ECC file (sent by P13)
    <MarshalAs(UnmanagedType.ByValArray, SizeConst:=2, ArraySubType:=UnmanagedType.U1)> Dim xBinLen() As Byte    '2 bytes bin length
    <MarshalAs(UnmanagedType.ByValArray, SizeConst:=19, ArraySubType:=UnmanagedType.U1)> Dim xBin() As Byte      '19 bytes for Bin
    <MarshalAs(UnmanagedType.ByValArray, SizeConst:=20, ArraySubType:=UnmanagedType.U1)> Dim xFiller() As Byte   '20 bytes for filler
    <MarshalAs(UnmanagedType.ByValArray, SizeConst:=1, ArraySubType:=UnmanagedType.U1)> Dim xLf() As Byte        '1 byte for linefeed

    ''' <summary>
    ''' The argument is ignored. Calling this constructor is what sizes the byte arrays to their
    ''' fixed lengths before any file read.
    ''' </summary>
    Public Sub New(ByVal dummyArg As Boolean)
      InitializeUDT()
    End Sub

    ''' <summary>
    ''' Each upper bound is one less than its SizeConst, because VB arrays are zero-based. For
    ''' example, ReDim xBin(18) gives 19 bytes. The readers depend on these sizes to know how many
    ''' bytes to take.
    ''' </summary>
    Public Sub InitializeUDT()
      ReDim xBinLen(1)
      ReDim xBin(18)
      ReDim xFiller(19)
      ReDim xLf(0)
    End Sub

    ''' <summary>
    ''' Every field is read with record number -1, so each one continues from the current file
    ''' position and the four arrays are filled back to back. If the file ends partway through, the
    ''' EOF flag is set and the record is returned with its unread arrays still zeroed. The caller
    ''' must check EOF rather than trust the contents.
    ''' </summary>
    Public Function Read(ByVal fileNumber As Integer, ByVal recordNumber As Long, ByVal arrayIsDynamic As Boolean, ByVal stringIsFixedLength As Boolean) As Object Implements IVB6FileGetPut.Read
      Dim result As New P_BINFILE_IO_T(True)
      Try
        VB6FileMethods.FileGet6(fileNumber, result.xBinLen, -1, False, False)
        VB6FileMethods.FileGet6(fileNumber, result.xBin, -1, False, False)
        VB6FileMethods.FileGet6(fileNumber, result.xFiller, -1, False, False)
        VB6FileMethods.FileGet6(fileNumber, result.xLf, -1, False, False)
      Catch ex As System.IO.EndOfStreamException
        VB6FileMethods.FileSetEOF6(fileNumber)
      End Try
      Return result
    End Function

    ''' <summary>
    ''' Writes the four arrays in the same order Read uses. The arrays must still have their
    ''' constructor sizes, or the record length will no longer be 42 bytes.
    ''' </summary>
    Public Sub Write(ByVal fileNumber As Integer, ByVal recordNumber As Long, ByVal arrayIsDynamic As Boolean, ByVal stringIsFixedLength As Boolean) Implements IVB6FileGetPut.Write
      VB6FileMethods.FilePut6(fileNumber, xBinLen, -1, False, False)
      VB6FileMethods.FilePut6(fileNumber, xBin, -1, False, False)
      VB6FileMethods.FilePut6(fileNumber, xFiller, -1, False, False)
      VB6FileMethods.FilePut6(fileNumber, xLf, -1, False, False)
    End Sub

    ''' <summary>
    ''' Assigning a structure copies only the array references, so each array is cloned separately.
    ''' Without this, the copy and the original would share and change the same bytes.
    ''' </summary>
    Public Function Clone() As P_BINFILE_IO_T
      Dim copy As P_BINFILE_IO_T = Me
      copy.xBinLen = VB6Support.CloneArray6(xBinLen, False)
      copy.xBin = VB6Support.CloneArray6(xBin, False)
      copy.xFiller = VB6Support.CloneArray6(xFiller, False)
      copy.xLf = VB6Support.CloneArray6(xLf, False)
      Return copy
    End Function

    Private Function ICloneable_Clone() As Object Implements ICloneable.Clone
      Return Clone()
    End Function
  End Structure

  ''' <summary>
  ''' Version 2 record layout: 19 + 19 + 3 + 2 + 20 + 1 = 64 bytes. It holds a low and a high bin
  ''' bound in place of the single bin field, plus type and PAN length fields.
  ''' </summary>
  Friend Structure P_BINFILE_V2_IO_T
    Implements ICloneable, IVB6FileGetPut
    'read from binary ECC v2 file
    <MarshalAs(UnmanagedType.ByValArray, SizeConst:=19, ArraySubType:=UnmanagedType.U1)> Dim xBinLow() As Byte     '19 bytes for bin low range
    <MarshalAs(UnmanagedType.ByValArray, SizeConst:=19, ArraySubType:=UnmanagedType.U1)> Dim xBinHi() As Byte      '19 bytes for Bin high range (usually same as low range)
    <MarshalAs(UnmanagedType.ByValArray, SizeConst:=3, ArraySubType:=UnmanagedType.U1)> Dim xType() As Byte        '3 bytes
    <MarshalAs(UnmanagedType.ByValArray, SizeConst:=2, ArraySubType:=UnmanagedType.U1)> Dim xPanLen() As Byte
    <MarshalAs(UnmanagedType.ByValArray, SizeConst:=20, ArraySubType:=UnmanagedType.U1)> Dim xFiller() As Byte   '20 bytes for filler
    <MarshalAs(UnmanagedType.ByValArray, SizeConst:=1, ArraySubType:=UnmanagedType.U1)> Dim xLf() As Byte        '1 byte for linefeed

    Public Sub New(ByVal dummyArg As Boolean)
      InitializeUDT()
    End Sub

    ''' <summary>
    ''' Sizes each array to its SizeConst minus one. For example, ReDim xType(2) gives 3 bytes, so a
    ''' later read takes exactly that many bytes per field.
    ''' </summary>
    Public Sub InitializeUDT()
      ReDim xBinLow(18)
      ReDim xBinHi(18)
      ReDim xType(2)
      ReDim xPanLen(1)
      ReDim xFiller(19)
      ReDim xLf(0)
    End Sub

    ''' <summary>
    ''' Reads the six fields in declaration order from the current position. Hitting end of file
    ''' marks EOF and returns a partially zeroed record, just as in the first version.
    ''' </summary>
    Public Function Read(ByVal fileNumber As Integer, ByVal recordNumber As Long, ByVal arrayIsDynamic As Boolean, ByVal stringIsFixedLength As Boolean) As Object Implements IVB6FileGetPut.Read
      Dim result As New P_BINFILE_V2_IO_T(True)
      Try
        VB6FileMethods.FileGet6(fileNumber, result.xBinLow, -1, False, False)
        VB6FileMethods.FileGet6(fileNumber, result.xBinHi, -1, False, False)
        VB6FileMethods.FileGet6(fileNumber, result.xType, -1, False, False)
        VB6FileMethods.FileGet6(fileNumber, result.xPanLen, -1, False, False)
        VB6FileMethods.FileGet6(fileNumber, result.xFiller, -1, False, False)
        VB6FileMethods.FileGet6(fileNumber, result.xLf, -1, False, False)
      Catch ex As System.IO.EndOfStreamException
        VB6FileMethods.FileSetEOF6(fileNumber)
      End Try
      Return result
    End Function

    Public Sub Write(ByVal fileNumber As Integer, ByVal recordNumber As Long, ByVal arrayIsDynamic As Boolean, ByVal stringIsFixedLength As Boolean) Implements IVB6FileGetPut.Write
      VB6FileMethods.FilePut6(fileNumber, xBinLow, -1, False, False)
      VB6FileMethods.FilePut6(fileNumber, xBinHi, -1, False, False)
      VB6FileMethods.FilePut6(fileNumber, xType, -1, False, False)
      VB6FileMethods.FilePut6(fileNumber, xPanLen, -1, False, False)
      VB6FileMethods.FilePut6(fileNumber, xFiller, -1, False, False)
      VB6FileMethods.FilePut6(fileNumber, xLf, -1, False, False)
    End Sub

    ''' <summary>
    ''' All six arrays are cloned so that the copy shares no byte buffers with the original.
    ''' </summary>
    Public Function Clone() As P_BINFILE_V2_IO_T
      Dim copy As P_BINFILE_V2_IO_T = Me
      copy.xBinLow = VB6Support.CloneArray6(xBinLow, False)
      copy.xBinHi = VB6Support.CloneArray6(xBinHi, False)
      copy.xType = VB6Support.CloneArray6(xType, False)
      copy.xPanLen = VB6Support.CloneArray6(xPanLen, False)
      copy.xFiller = VB6Support.CloneArray6(xFiller, False)
      copy.xLf = VB6Support.CloneArray6(xLf, False)
      Return copy
    End Function

    Private Function ICloneable_Clone() As Object Implements ICloneable.Clone
      Return Clone()
    End Function
  End Structure

  Partial Friend Structure P_HID_T
    Implements ICloneable
    'entire structure zeroed at port level, init at driver level
    'set only at port level
    '-------------------------------------
    Dim lVendorId As Integer
    ''' <summary>
    ''' These values are filled in at port level and, per the structure comment, the whole structure
    ''' is zeroed there first.
    ''' </summary>
    Dim lProductId As Integer
    Dim lHandle As Integer
    ''' <summary>
    ''' Fixed at 8 bytes. The Clone method duplicates this array so that copies do not share one
    ''' output buffer.
    ''' </summary>
    <MarshalAs(UnmanagedType.ByValArray, SizeConst:=8, ArraySubType:=UnmanagedType.U1)> Dim xOutputData() As Byte
    Dim oCapabilities As lib_3enum10.HIDP_CAPS  'in case we needed to determine a USBs HID buffer size. Would have to vary from printer to printer anyway.

    'set only at driver level
    '-------------------------------------
    Dim lDeviceCnt As Integer
    Dim sDeviceList() As String  'lets just start with 1 (change to 8 when we need more)
    Dim sDeviceName As String '0=HID not active, else HID name returned by hidopen
    '-------------------------------------

    Dim lDeviceOverride As Integer

    ''' <summary>
    ''' The argument is ignored; the constructor exists only so that InitializeUDT can prepare the
    ''' array fields.
    ''' </summary>
    Public Sub New(ByVal dummyArg As Boolean)
      InitializeUDT()
    End Sub

    ''' <summary>
    ''' Deep-copies each reference-type member: the output buffer, the capabilities structure
    ''' (through its own Clone) and the device name list. Without this, edits made through the copy
    ''' would reach the original.
    ''' </summary>
    Public Function Clone() As P_HID_T
      Dim copy As P_HID_T = Me
      copy.xOutputData = VB6Support.CloneArray6(xOutputData, False)
      copy.oCapabilities = oCapabilities.Clone()
      copy.sDeviceList = VB6Support.CloneArray6(sDeviceList, False)
      Return copy
    End Function

    Private Function ICloneable_Clone() As Object Implements ICloneable.Clone
      Return Clone()
    End Function
  End Structure

  Partial Friend Structure P_CASH_DRAWER_T
    Implements ICloneable
    ''' <summary>
    ''' Set at port level. lIntType selects the interface kind used to drive the drawer.
    ''' </summary>
    Dim lIntType As Integer
    Dim lPort As Integer

    Dim sName As String
    'uniqueness is based on drawer#
    'so unknown at port level
    Dim lDrawerNum As Integer
    Dim sOpenSequence As String

    'set by serial or file
    '---------------------
    Dim lStatus As Integer  'when up=0 clear, when down=1 set

    '(HID drawer)
    '-------------
    <MarshalAs(UnmanagedType.VariantBool)> Dim bHid As Boolean

    ''' <summary>
    ''' Holds a full HID structure. Because it contains arrays, Clone has to copy it explicitly.
    ''' </summary>
    Dim oHid As P_HID_T

    'OPOS setting (see also printers)
    Dim sOPOSdescription As String

    Dim sIpAddress As String
    Dim sPort As String
    Dim sTcpState As String
    Dim lTcpConnectDelay As Integer
    Dim sBuzzEnable As String, sBuzzKill As String
    <MarshalAs(UnmanagedType.VariantBool)> Dim bBuzzEnabled As Boolean

    Public Sub New(ByVal dummyArg As Boolean)
      InitializeUDT()
    End Sub

    ''' <summary>
    ''' Only oHid needs a deep copy. Every other member is a value type or a string, and strings are
    ''' immutable, so sharing them is harmless.
    ''' </summary>
    Public Function Clone() As P_CASH_DRAWER_T
      Dim copy As P_CASH_DRAWER_T = Me
      copy.oHid = oHid.Clone()
      Return copy
    End Function

    Private Function ICloneable_Clone() As Object Implements ICloneable.Clone
      Return Clone()
    End Function
  End Structure

  Partial Friend Structure P_RECPTR_T
    Implements ICloneable
    'set only by port
    '-------------------------------
    Dim lIntType As Integer
    Dim lPort As Integer

    Dim sName As String

    'OPOS receipt/slip printer variables/constants that we still may use
    <MarshalAs(UnmanagedType.VariantBool)> Dim bSignature As Boolean
    Dim sDevPath As String
    ''' <summary>
    ''' Holds a handle for the USB device connection.
    ''' </summary>
    Dim hUsb As Integer
    Dim sControlLanguage As String
    <MarshalAs(UnmanagedType.VariantBool)> Dim bGraphicDownload As Boolean
    Dim sGraphicNames() As String

    'OPOS setting (see also printers)
    '-------------------------------
    <MarshalAs(UnmanagedType.VariantBool)> Dim bHid As Boolean
    Dim oHid As P_HID_T
    Dim sOPOSdescription As String
    Dim lOposDest As Integer

    Dim lLastCompletedOutputID As Integer

    <MarshalAs(UnmanagedType.VariantBool)> Dim bBitmapsDoubleDot As Boolean
    ''' <summary>
    ''' Two Boolean slots, indexed 0 and 1, record whether bitmaps have already been set. They are
    ''' cloned so that copies can track their own state.
    ''' </summary>
    <MarshalAs(UnmanagedType.ByValArray, SizeConst:=2, ArraySubType:=UnmanagedType.VariantBool)> Dim bBitmapsAreSet() As Boolean

    <MarshalAs(UnmanagedType.VariantBool)> Dim bUsbWriteFailed As Boolean

    <MarshalAs(UnmanagedType.VariantBool)> Dim bSpool As Boolean

    'buffers for graphics spooling (bitmap caching)
    <MarshalAs(UnmanagedType.VariantBool)> Dim bSpoolTouching As Boolean
    Dim sSpooledData As String
    Dim sShortName As String

    <MarshalAs(UnmanagedType.VariantBool)> Dim bOposSlipFix As Boolean

    '<BarcodeStart>1234</BarcodeStart><BarcodeSymbology>1</BarcodeSymbology><BarcodeMapMode>1</BarcodeMapMode><BarcodeHeight>50</BarcodeHeight><BarcodeWidth>2</BarcodeWidth></P28,2>
    '<P28,2><GraphicChars>1188</GraphicChars></P28,2>
    Dim lBarcodeSymbology As Integer
    Dim lBarcodeMapMode As Integer
    '(in percent of maximum height--actual pixels depend on unmapped maximums for resolutions)
    Dim lBarcodeHeight As Integer
    Dim lBarcodeWidth As Integer
    '<GraphicChars>1188</GraphicChars>
    Dim sGraphicChars As String

    Dim lSlpLineChars As Integer
    Dim lRecLineChars As Integer

    Public Sub New(ByVal dummyArg As Boolean)
      InitializeUDT()
    End Sub

    ''' <summary>
    ''' Clones the three members that hold references: the graphic name list, the HID structure and
    ''' the bitmap flags. The remaining members copy correctly with a plain structure assignment.
    ''' </summary>
    Public Function Clone() As P_RECPTR_T
      Dim copy As P_RECPTR_T = Me
      copy.sGraphicNames = VB6Support.CloneArray6(sGraphicNames, False)
      copy.oHid = oHid.Clone()
      copy.bBitmapsAreSet = VB6Support.CloneArray6(bBitmapsAreSet, False)
      Return copy
    End Function

    Private Function ICloneable_Clone() As Object Implements ICloneable.Clone
      Return Clone()
    End Function
  End Structure

  ''' <summary>
  ''' Mirrors the standard 14-byte Windows bitmap file header, built from fields of 2, 4, 2, 2 and 4
  ''' bytes. It has no arrays, so no sizing constructor is needed, and a plain Dim gives all-zero
  ''' defaults.
  ''' </summary>
  Friend Structure P_BITMAPFILEHEADER_T
    Implements IVB6FileGetPut
    Dim iBfType As Short
    Dim lBfSize As Integer
    Dim iBfReserved1 As Short
    Dim iBfReserved2 As Short
    Dim lBfOffBits As Integer

    ''' <summary>
    ''' Fields are read in header order from the current position. If the file is shorter than 14
    ''' bytes, EOF is set and the fields not yet read stay zero.
    ''' </summary>
    Public Function Read(ByVal fileNumber As Integer, ByVal recordNumber As Long, ByVal arrayIsDynamic As Boolean, ByVal stringIsFixedLength As Boolean) As Object Implements IVB6FileGetPut.Read
      Dim result As P_BITMAPFILEHEADER_T
      Try
        VB6FileMethods.FileGet6(fileNumber, result.iBfType, -1, False, False)
        VB6FileMethods.FileGet6(fileNumber, result.lBfSize, -1, False, False)
        VB6FileMethods.FileGet6(fileNumber, result.iBfReserved1, -1, False, False)
        VB6FileMethods.FileGet6(fileNumber, result.iBfReserved2, -1, False, False)
        VB6FileMethods.FileGet6(fileNumber, result.lBfOffBits, -1, False, False)
      Catch ex As System.IO.EndOfStreamException
        VB6FileMethods.FileSetEOF6(fileNumber)
      End Try
      Return result
    End Function

    Public Sub Write(ByVal fileNumber As Integer, ByVal recordNumber As Long, ByVal arrayIsDynamic As Boolean, ByVal stringIsFixedLength As Boolean) Implements IVB6FileGetPut.Write
      VB6FileMethods.FilePut6(fileNumber, iBfType, -1, False, False)
      VB6FileMethods.FilePut6(fileNumber, lBfSize, -1, False, False)
      VB6FileMethods.FilePut6(fileNumber, iBfReserved1, -1, False, False)
      VB6FileMethods.FilePut6(fileNumber, iBfReserved2, -1, False, False)
      VB6FileMethods.FilePut6(fileNumber, lBfOffBits, -1, False, False)
    End Sub
  End Structure

  ''' <summary>
  ''' Mirrors the standard 40-byte bitmap info header: three 4-byte fields, two 2-byte fields, then
  ''' six 4-byte fields. Under the bitmap standard a positive height means rows are stored
  ''' bottom-up.
  ''' </summary>
  Friend Structure P_BITMAPINFOHEADER_T
    Implements IVB6FileGetPut
    Dim lBiSize As Integer
    Dim lBiWidth As Integer
    Dim lBiHeight As Integer
    Dim iBiPlanes As Short
    Dim iBiBitCount As Short
    Dim lBiCompression As Integer
    Dim lBiSizeImage As Integer
    Dim lBiXPelsPerMeter As Integer
    Dim lBiYPelsPerMeter As Integer
    Dim lBiClrUsed As Integer
    Dim lBiClrImportant As Integer

    ''' <summary>
    ''' Reads the eleven fields in exact header order. Any change to this order must be made in
    ''' Write too, or headers will be misread.
    ''' </summary>
    Public Function Read(ByVal fileNumber As Integer, ByVal recordNumber As Long, ByVal arrayIsDynamic As Boolean, ByVal stringIsFixedLength As Boolean) As Object Implements IVB6FileGetPut.Read
      Dim result As P_BITMAPINFOHEADER_T
      Try
        VB6FileMethods.FileGet6(fileNumber, result.lBiSize, -1, False, False)
        VB6FileMethods.FileGet6(fileNumber, result.lBiWidth, -1, False, False)
        VB6FileMethods.FileGet6(fileNumber, result.lBiHeight, -1, False, False)
        VB6FileMethods.FileGet6(fileNumber, result.iBiPlanes, -1, False, False)
        VB6FileMethods.FileGet6(fileNumber, result.iBiBitCount, -1, False, False)
        VB6FileMethods.FileGet6(fileNumber, result.lBiCompression, -1, False, False)
        VB6FileMethods.FileGet6(fileNumber, result.lBiSizeImage, -1, False, False)
        VB6FileMethods.FileGet6(fileNumber, result.lBiXPelsPerMeter, -1, False, False)
        VB6FileMethods.FileGet6(fileNumber, result.lBiYPelsPerMeter, -1, False, False)
        VB6FileMethods.FileGet6(fileNumber, result.lBiClrUsed, -1, False, False)
        VB6FileMethods.FileGet6(fileNumber, result.lBiClrImportant, -1, False, False)
      Catch ex As System.IO.EndOfStreamException
        VB6FileMethods.FileSetEOF6(fileNumber)
      End Try
      Return result
    End Function

    Public Sub Write(ByVal fileNumber As Integer, ByVal recordNumber As Long, ByVal arrayIsDynamic As Boolean, ByVal stringIsFixedLength As Boolean) Implements IVB6FileGetPut.Write
      VB6FileMethods.FilePut6(fileNumber, lBiSize, -1, False, False)
      VB6FileMethods.FilePut6(fileNumber, lBiWidth, -1, False, False)
      VB6FileMethods.FilePut6(fileNumber, lBiHeight, -1, False, False)
      VB6FileMethods.FilePut6(fileNumber, iBiPlanes, -1, False, False)
      VB6FileMethods.FilePut6(fileNumber, iBiBitCount, -1, False, False)
      VB6FileMethods.FilePut6(fileNumber, lBiCompression, -1, False, False)
      VB6FileMethods.FilePut6(fileNumber, lBiSizeImage, -1, False, False)
      VB6FileMethods.FilePut6(fileNumber, lBiXPelsPerMeter, -1, False, False)
      VB6FileMethods.FilePut6(fileNumber, lBiYPelsPerMeter, -1, False, False)
      VB6FileMethods.FilePut6(fileNumber, lBiClrUsed, -1, False, False)
      VB6FileMethods.FilePut6(fileNumber, lBiClrImportant, -1, False, False)
    End Sub
  End Structure

  Partial Friend Structure P_RGBQUAD_T
    Implements IVB6FileGetPut

    ''' <summary>
    ''' Reads the color components in blue, green, red, reserved order, which is the byte order a
    ''' bitmap palette entry uses on disk. A short file sets EOF and leaves the later components
    ''' zero.
    ''' </summary>
    Public Function Read(ByVal fileNumber As Integer, ByVal recordNumber As Long, ByVal arrayIsDynamic As Boolean, ByVal stringIsFixedLength As Boolean) As Object Implements IVB6FileGetPut.Read
      Dim result As P_RGBQUAD_T
      Try
        VB6FileMethods.FileGet6(fileNumber, result.xRgbBlue, -1, False, False)
        VB6FileMethods.FileGet6(fileNumber, result.xRgbGreen, -1, False, False)
        VB6FileMethods.FileGet6(fileNumber, result.xRgbRed, -1, False, False)
        VB6FileMethods.FileGet6(fileNumber, result.xRgbReserved, -1, False, False)
      Catch ex As System.IO.EndOfStreamException
        VB6FileMethods.FileSetEOF6(fileNumber)
      End Try
      Return result
    End Function
  End Structure

End Class
