Option Strict Off
Option Explicit On

' The control's own enumerations (root namespace RalmeVia). Values that the code also compares
' with literals or with the private lm*/im* constants of retCatapult20 take those values.

''' <summary>
''' Error codes raised through the DoError event. retCatapult20.SendData.vb imports the members
''' (Imports RalmeVia.eretErrCode), so the enum must stay in the root namespace. The codes lie
''' above the VB run-time error numbers because Err.Number is stored in the same type.
''' </summary>
Public Enum eretErrCode
    lgErrInvalidParm = 1001
    lgErrTooMuchRx = 1002
    lgErrUnsupportedOS = 1003
End Enum

''' <summary>
''' Device kinds named by sLongName/sShortName and the PrinterStalled event. The numbers are the
''' queue device types (lDevType): 1 and 2 drawers, 3 receipt (W40), 4 slave (W80), 5 customer
''' display, 7 magstripe, 8 barcode (p_bDeviceEnabled); 9 is the handheld input type.
''' </summary>
Public Enum eretDevType
    lgCashDrawerOne = 1
    lgCashDrawerTwo = 2
    lgReceiptPrinter = 3
    lgSlavePrinter = 4
    lgCustomerDisplay = 5
    lgCreditAuth = 6
    lgMagstripe = 7
    lgBarcode = 8
    lgHandheld = 9
    lgSignatureCapture = 10
End Enum

''' <summary>
''' Operating mode of the control. The default 0 (point of sale) converts the INI entries on
''' every configuration read; only the handheld mode skips that.
''' </summary>
Public Enum egRETmode
    lgRETmodeHandheld = 2
End Enum

''' <summary>
''' Status passed by the HandheldStatus event. 0 (no status) is raised as CType(0, ...).
''' </summary>
Public Enum egREThhStatusCodes
    lgRET_HH_STATUS_HH2PC_BYTE_COUNT = 1
    lgRET_HH_STATUS_HH2PC_CANCELLED = 2
    lgRET_HH_STATUS_HH2PC_COMPLETED = 3
    lgRET_HH_STATUS_HH2PC_GET_FILE_NAME = 4
    lgRET_HH_STATUS_PC2HH_COMPLETED = 5
    lgRET_HH_STATUS_PC2HH_GET_FILE_NAME = 6
    lgRET_HH_STATUS_XMIT_ERROR = 7
End Enum

''' <summary>LDT Xmodem transfer state; lmLDTxmodemState is reset to 0 for idle.</summary>
Public Enum egREThhLDTstates
    lgRETppLdtState_Idle = 0
End Enum

''' <summary>OPOS pinpad states, equal to lmOPOS_PINPAD_STATE_* (RESET -1 .. TRANS 6).</summary>
Public Enum egREToposPinPadStates
    lgREToposPinPadState_Reset = -1
    lgREToposPinPadState_Offline = 0
    lgREToposPinPadState_Online = 1
    lgREToposPinPadState_SignatureStart = 2
    lgREToposPinPadState_AuthStart = 3
    lgREToposPinPadState_VerifyAmount = 4
    lgREToposPinPadState_AuthReturned = 5
    lgREToposPinPadState_SelectTransaction = 6
End Enum

''' <summary>OPOS pinpad events, equal to lmOPOS_PINPAD_EVENT_* (YES 1 .. GIFT 10).</summary>
Public Enum egREToposPinPadEvents
    lgREToposPinPadEvent_YesButton = 1
    lgREToposPinPadEvent_NoButton = 2
    lgREToposPinPadEvent_CreditCardButton = 3
    lgREToposPinPadEvent_DebitCardButton = 4
    lgREToposPinPadEvent_OtherCardButton = 5
    lgREToposPinPadEvent_CardSwiped = 6
    lgREToposPinPadEvent_SignatureCaptured = 7
    lgREToposPinPadEvent_PinCaptured = 8
    lgREToposPinPadEvent_CancelButton = 9
    lgREToposPinPadEvent_GiftCardButton = 10
End Enum

''' <summary>
''' OPOS pinpad form numbers, equal to lmOPOS_PINPAD_FORM_* and to the literal form numbers of
''' p_OposPinpadDisplayForm (1 offline .. 16 declined; 15, approved, has no member).
''' </summary>
Public Enum egREToposPinPadForms
    lgREToposPinPadForm_Offline = 1
    lgREToposPinPadForm_Swipe = 2
    lgREToposPinPadForm_TransSelect1 = 3
    lgREToposPinPadForm_TransSelect2 = 4
    lgREToposPinPadForm_TransSelect3 = 5
    lgREToposPinPadForm_Pin = 6
    lgREToposPinPadForm_CashBackS = 7
    lgREToposPinPadForm_CashBackM = 8
    lgREToposPinPadForm_CashBackL = 9
    lgREToposPinPadForm_CashBackO = 10
    lgREToposPinPadForm_OK = 11
    lgREToposPinPadForm_Sign = 12
    lgREToposPinPadForm_Wait = 13
    lgREToposPinPadForm_Approve = 14
    lgREToposPinPadForm_Declined = 16
End Enum

''' <summary>OPOS pinpad transaction types, equal to lmOPOS_PINPAD_TRANS_* (0 none).</summary>
Public Enum egREToposPinPadTransTypes
    lgREToposPinPadTransType_None = 0
    lgREToposPinPadTransType_Credit = 1
    lgREToposPinPadTransType_DebitOrFoodStamp = 2
    lgREToposPinPadTransType_BalanceInquiry = 3
End Enum

''' <summary>
''' Receipt printer routing in W40Print, compared with tmRecPtr.lIntType and passed to
''' p_QueueAdd as the queue interface: 1 serial, 2 LPT, 3 PAC, 4 OPOS, 5 USB, 10 on-screen
''' (frmRecPtr), 12 MSComm, 13 Windows spooler, 14 text (discarded).
''' </summary>
Public Enum eDeviceInterfaceType
    eComm = 1
    eKeyboardWedge = 2
    ePac = 3
    ePacCash = 3
    eOpos = 4
    eTelxon = 5
    eDataLogic30 = 10
    eComm1 = 12
    eWindowsSpooler = 13
    eText = 14
End Enum

''' <summary>Queue device type of receipt output: 3 is the receipt printer (W40).</summary>
Public Enum eVirtualCommInterfaceType
    eMTI = 3
End Enum

''' <summary>
''' PAC select byte of a queue item: 4 selects printer one (imSELECT_PRINTER_ONE); serial
''' output ignores it and passes 0.
''' </summary>
Public Enum eControlCodeType
    eNoLrc = 0
    eNoBaud = 4
End Enum
