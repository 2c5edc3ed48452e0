Option Strict Off
Option Explicit On

' Device-type enumerations of the control (root namespace RalmeVia). Each is compared with an
' lIntType (or lTruckScaleType / queue) field whose values the configuration readers set as
' literals, so the members take those literals.

''' <summary>tmScale.lIntType: 1 serial (Westbyne), 4 OPOS, 10 on-screen scale (frmScale).</summary>
Public Enum egOposScaleType
    lgSCALE_INT_WESTBYNE = 1
    lgSCALE_OPOS = 4
    lgSCALE_RUDDICK = 10
End Enum

''' <summary>tmScale.lTruckScaleType: 1 SCAL0004, 2 SCAL0005, 3 SCAL0007 (p_GetScaleConfig).</summary>
Public Enum egTruckScaleType
    lgTRCKSCALE_SPECIAL_V1 = 1
    lgTRCKSCALE_SQUARE_D_STD = 2
    lgTRCKSCALE_RUDDICK_GOLD = 3
End Enum

''' <summary>Parsers of the truck scale reply, selected by the same tmScale.lTruckScaleType.</summary>
Public Enum eScaleType
    eAvery = 1
    ePennSpecial = 2
    eSeyba = 3
End Enum

''' <summary>tmSound.lIntType: 3 PAC bell, 8 computer beep, 9 WAV (DoSound event).</summary>
Public Enum egSoundType
    lgSOUND_INT_ENM = 3
    lgSOUND_ANSI_C = 8
    lgSOUND_MMAPI = 9
End Enum

''' <summary>Tone for RingBell, which accepts 1 to 255.</summary>
Public Enum egSoundEffect
    lgSOUND_TICK = 1
End Enum

''' <summary>MessageBeep type: 0 is the default system sound.</summary>
Public Enum egMessageBeep
    lgMB_DEFAULT = 0
End Enum

''' <summary>tmPinPad.lIntType: 4 is OPOS.</summary>
Public Enum egPinPadType
    lgPINPAD_VERIFONE_OPOS = 4
End Enum

''' <summary>tmHandheld.lIntType: 1 serial (PDQComm), 12 MSComm.</summary>
Public Enum egOposPosPrinterType
    lgREPORT_INT_OCX = 1
    lgREPORT_INT_OCX_MSCOMM = 12
End Enum

''' <summary>tmBarcode().lIntType: 6 keyboard wedge.</summary>
Public Enum egBarcodeType
    lgBAR_WEDGE = 6
End Enum

''' <summary>tmMagstripe().lIntType: 6 keyboard wedge.</summary>
Public Enum egStripeType
    lgCARD_INT_WEDGE = 6
End Enum

''' <summary>tmSigCap().lIntType: 4 OPOS.</summary>
Public Enum egOposSigCapDeviceType
    lgSIG_CAP_INT_OPOS_BARCODE = 4
End Enum

''' <summary>PAC select byte of the barcode reader (imSELECT_BARCODE = 9).</summary>
Public Enum egPOSPrinterDataCaptureType
    lgDIR_HOST_PROCESS = 9
End Enum

''' <summary>OPOS printer ResultCode values, equal to OPOS_E_* (OPOSERR 100 + n).</summary>
Public Enum egPOSPrinterErrorCodes
    lgPOS_PRNT_ERROR_CLOSED = 101
    lgPOS_PRNT_ERROR_CLAIMED = 102
    lgPOS_PRNT_ERROR_NOTCLAIMED = 103
    lgPOS_PRNT_ERROR_NOSERVICE = 104
    lgPOS_PRNT_ERROR_DISABLE = 105
    lgPOS_PRNT_ERROR_ILLEGAL = 106
    lgPOS_PRNT_ERROR_NOHARDWARE = 107
    lgPOS_PRNT_ERROR_OFFLINE = 108
    lgPOS_PRNT_ERROR_NOEXIST = 109
    lgPOS_PRNT_ERROR_EXISTS = 110
    lgPOS_PRNT_ERROR_FAILURE = 111
    lgPOS_PRNT_ERROR_TIMEOUT = 112
    lgPOS_PRNT_ERROR_BUSY = 113
    lgPOS_PRNT_ERROR_EXTENDED_BASE = 114
End Enum

''' <summary>OPOS printer ResultCodeExtended values, equal to OPOS_EPTR_* (OPOSERREXT 200 + n).</summary>
Public Enum egPOSPrinterExtendedErrorCodes
    lgPOS_PRNT_ERROR_COVER_OPEN = 201
    lgPOS_PRNT_ERROR_JRN_EMPTY = 202
    lgPOS_PRNT_ERROR_REC_EMPTY = 203
    lgPOS_PRNT_ERROR_SLP_EMPTY = 204
    lgPOS_PRNT_ERROR_SLP_FAILURE = 205
    lgPOS_PRNT_ERROR_TOOBIG = 206
    lgPOS_PRNT_ERROR_BADFORMAT = 207
    lgPOS_PRNT_ERROR_NOJRNCARTRIDGE = 208
    lgPOS_PRNT_ERROR_EMPTYJRNCARTRIDGE = 209
    lgPOS_PRNT_ERROR_JRNCARTRIDGEREMOVE = 210
    lgPOS_PRNT_ERROR_NORECCARTRIDGE = 211
    lgPOS_PRNT_ERROR_EMPTYRECCARTRIDGE = 212
    lgPOS_PRNT_ERROR_RECCARTRIDGEREMOVE = 213
    lgPOS_PRNT_ERROR_NOSLIPCARTRIDGE = 214
    lgPOS_PRNT_ERROR_EMPTYSLIPCARTRIDGE = 215
    lgPOS_PRNT_ERROR_SLIPCARTRIDGEREMOVE = 216
End Enum

''' <summary>
''' FORMSPRINTER is the queue device type of the receipt printer (3, as eMTI), whose Epson
''' status p_bIsOkToSend checks. EPPSERVER is a pinpad interface no configuration reader sets.
''' </summary>
Public Enum RETAIL_DEVICE
    FORMSPRINTER = 3
    EPPSERVER = 17
End Enum

''' <summary>Return code of the OPOS printer methods; 0 is success (OPOS_SUCCESS).</summary>
Public Enum OposErrorCodes
    Success = 0
End Enum
