Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Collections
Imports System.Net.Sockets
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports ocxw_flp32x20
Imports lib_3libbase
Imports CodeArchitects.VB6Library
Imports CodeArchitects.VB6Library.Events

<System.ComponentModel.ToolboxItem(True)> _
<VB6ObjectAttribute("RalmeVia.retCatapult20")> _
<ProgId("RalmeVia.retCatapult20")> _
<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class retCatapult20
    Inherits CodeArchitects.VB6Library.VB6UserControl

    Private omSocket As Socket
    Private bmUserControlInitailized As Boolean 'UserControl initialized indicator

    Private lmFiveSecondMills As Integer
    Private smFiveSecondIbmEftMsgWaiting As String
    Private bmPosIsSignedOn As Boolean
    Private bmMonitorLicensed As Boolean
    Private smCddProfs(3) As String
    Private smCddTimers As String
    Private smCustDispMsg As String
    Private bmCddYouSaved As Boolean
    Private bmPrintBarcodesOnReceipts As Boolean
    Private bmTossDuplicateBalanceMsgs As Boolean
    Private bmWaitForIOcomplete As Boolean

    Private omCvmDefaults() As P_CVM_DEFAULTS_T
    Const smBIN_FILE_LOCAL_NAME As String = "debit_bin"
    Private Const smBIN_FILE_LOCAL_NAME_V2 As String = "3bin20"
    Private bmResetReceived As Boolean
    Private bmSteeredOnce As Boolean

    Private lmRETmode As egRETmode

    Private Const smINI_RETAIL_DEVICES As String = "Devices"

    Private Const lmNAK_TONE As Short = 174
    Private Const lmNAK_DURATION As Short = 2
    Private Const lmACK_TONE As Short = 45
    Private Const lmACK_DURATION As Short = 5

    Private Const imSELECT_UNKNOWN As Short = 0
    Private Const imSELECT_CASH_DRAWER_ONE As Short = 2
    Private Const imSELECT_CASH_DRAWER_TWO As Short = 3
    Private Const imSELECT_PRINTER_ONE As Short = 4
    Private Const imSELECT_PRINTER_TWO As Short = 5
    Private Const imSELECT_CUSTOMER_DISPLAY As Short = 6
    Private Const imSELECT_CREDIT_AUTH As Short = 7
    Private Const imSELECT_MAG_STRIPE As Short = 8
    Private Const imSELECT_BARCODE As Short = 9
    ''' <summary>
    ''' Starts at 0, which is imSELECT_UNKNOWN, so no device counts as selected until one is
    ''' assigned.
    ''' </summary>
    Private imSelected As Short

    Private bmRaisingEvent As Boolean

#Region " Comm port structure "
    ' TYPES OF INTERFACES
    Private Const lmINT_COM As Short = 1
    Private Const lmINT_LPT As Short = 2
    Private Const lmINT_PAC As Short = 3
    Private Const lmINT_OPOS As Short = 4
    Private Const lmINT_USB As Short = 5 ' same as PAC
    Private Const lmINT_WEDGE As Short = 6
    Private Const lmINT_RECPTR As Short = 7
    Private Const lmINT_BEEP As Short = 8
    Private Const lmINT_DOSOUND As Short = 9
    Private Const lmINT_MULTIPLE_MONITOR As Short = 10
    Private Const lmINT_MICR As Integer = 11
    Private Const lmINT_MSCOM As Integer = 12
    Private Const lmINT_SPOOLER As Integer = 13
    Private Const lmINT_LASER_PRINTER As Integer = 14
    Private Const lmINT_TCPIP As Short = 15
    Private Const lmINT_DEBIT_PAD As Short = 16

    ''' <summary>
    ''' Handshake codes run 0 to 5; 0 (none) is also what an unassigned Short holds.
    ''' </summary>
    Private Const lmCOM_HANDSHAKE_NONE As Short = 0
    Private Const lmCOM_HANDSHAKE_XON As Short = 1
    Private Const lmCOM_HANDSHAKE_RTS As Short = 2
    Private Const lmCOM_HANDSHAKE_BOTH As Short = 3
    Private Const lmCOM_HANDSHAKE_TRIAD As Short = 4
    Private Const lmCOM_HANDSHAKE_TRIAD_RTS As Short = 5

    ''' <summary>
    ''' Each array declared here with () stays Nothing until it is first ReDim'd. UBound, LBound or
    ''' an index on it before then throws.
    ''' </summary>
    Private tmCOM() As P_COM_T
    Private tmMSCOM() As P_MSCOM_T
    Private bmMscomFlowSim As Boolean
    Private lmMscomTicks As Integer
    Private lmMscomDebt As Integer
    Private lmMscomDebtLimit As Integer
    Private lmMscomDebtLowWater As Integer
    Private lmMscomLineDebt As Integer
    Private lmMscomSleepFactor As Integer
    Private tmLPT() As P_LPT_T
    Private tmPAC As P_PAC_T
    Private tmBarcode(2) As P_BARCODE_T
    Private Const lmHANDHELD_STATUS_INTERVAL As Short = 31
    Private tmHandheld As P_HANDHELD_T
    Private tmMagstripe() As P_MAGSTRIPE_T
    Private tmMicr As P_MICR_T
    Private bmMicrOposInsert As Boolean
    Private bmMicrOposRemove As Boolean
    Private bmMicrFirstArm As Boolean
    Private bmMicrComOpen As Boolean
    Private lmMicrComOpenTime As Integer
    Private bmMicrWin7Fix As Boolean
    Private tmEpsonESCPOS As P_EPSON_ESCPOS_T 'support for epson printers that require separte commands to change to close connections
    Private tmCashDrawer(2) As P_CASH_DRAWER_T
#End Region
    Private tmPinPad As P_PIN_PAD_T
    Private bmPinPadApp As Boolean
    Private smPinPadSubtotal As String
    Private smPinPadBinThreshold As String
    Private smPinPadTransType As String
    Private lmIbmEftFindFileCount As Integer
    Private lmIbmEftFindFileIdx As Integer
    Private smIbmEftFindFileNames() As String
    Private omFileBinaryReader As clsFileBinaryReader
    Private smPinpadDownloadFile As String
    Private bmPinpadDownloadInPtogress As Boolean
    Private bmPinpadFastDownloadInPtogress As Boolean
    Private lmPinpadDownloadBLockCnt As Integer
    Private lmPinpadDownloadBLockCurr As Integer
    Private bmPinpadDownloadSignedFile As Boolean
    Private bmPinPadDownloadWaitForReboot As Boolean
    Private lmPinpadWaitForRebootState As Integer
    Private lmPinpadWaitForRebootTime As Integer
    Private lmPinpadWaitForRebootDuration As Integer
    Private smPinpadWaitForRebootOnlineMsg As String
    Private lmPinpadWaitForRebootFailSafe As Integer
    Private bmIbmEftDoClosePort As Boolean
    Private bmIbmEftDoReopenPort As Boolean
    Private bmIgmEftDownloadSendMsgWhenDone As Boolean
    Private bmIbmEftProgramDownloadExpected As Boolean
    Private bmIbmEftParameterDownloadExpected As Boolean
    Private lmIbmEftDoReopenPortTick As Integer
    '---------------------------------------------------
    'Windows Spooler flush string
    Private Const smRECPTR_WINDOWS_SPOOLER_FLUSH As String = "FlushToSpooler"
#Region " Receipt printer structure"
    Private tmRecPtr As New P_RECPTR_T(True)
#End Region
#Region " Scale protocol structures read scan "
    Private tmScale As P_SCALE_T
#End Region
#Region " SOUND structure to do alert sounds"
    Private tmSlvPtr As P_SLVPTR_T
    Private tmCustDisp As P_CUSTDISP_T
    Private tmSound As P_SOUND_T
#End Region
#Region "Signautre Capture"
    Private tmSigCap(2) As P_SIGCAp_T
#End Region
#Region " Queue structure and variables "
    ''' <summary>
    ''' tmQueue stays Nothing until its first ReDim, so UBound or an index on it before then throws.
    ''' </summary>
    Private tmQueue() As p_QUEUE_T
    Private lmQueueCount As Integer
    Private bmQueueBusy As Boolean
    Private bmQueueRecursion As Boolean
    Private bmOpenCashDrawer As Boolean
    Private imCashDrawerNumber As Short
    Private tmOpenDrawerItem As p_QUEUE_T
    ''' <summary>
    ''' Like tmQueue, this stays Nothing until its first ReDim.
    ''' </summary>
    Private tmIbmEftQueue() As P_IBMEFT_QUEUE_T
    Private lmIbmEftQueueCount As Integer
    Private bmIbmEftPriorityMsgWaiting As Boolean
    Private smIbmEftPriorityMsg As String
    Private bmIbmEftQueueBusy As Boolean
    Private bmIbmEftSent As Boolean
    Private smIbmEftResponseToCome As String
    Private lmIbmEftResponseTimer As Integer
    Private bmIbmEftIllegalOfflineReceived As Boolean
    Private bmIbmEftOfflineSent As Boolean
    Private bmIbmEftSentOnlineRequest As Boolean
    Private lmIbmEftSentOnlneTime As Integer
    Private smIbmEftOnlineMessage As String
    Private lmIbmEftRetryCount As Integer
    Private Const lmIBM_EFT_RETRY_COUNT As Integer = 300
#End Region
    Private smIbmEftReceiveBuf As String
    Private lmIbmEftSigBlockCnt As Integer
    Private lmIbmEftSigBlockCurr As Integer
    Private smIbmEftSigData As String
    Private smOposSignature As String
    Private smAuthMessage As String
    Private bmIbmEftDataSourceContactless As Boolean
    Private lmContactlessMagstripeDeviceType As Integer
    Private bmIbmEFTAuthRequestWaiting As Boolean
    Private bmIbmEFTmessage23Waiting As Boolean
    Private bmIbmEFTAuthRequestHostProcessing As Boolean
    Private smIbmEftEmvMessage As String
    Private smIbmEftEmvAuthReqMsg As String
    Private smIbmEftEmvAuthConfirmMsg As String
    Private bmEmvWaitingForTotal As Boolean
    Private bmIbmEFTEmvAuthRequestHostProcessing As Boolean
    Private bmEmvAuthInProgress As Boolean
    Private bmEmvInTweak As Boolean
    Private bmEmvInTweakOnlineSent As Boolean
    Private bmEmvNoBalanceMsgsDuringAuth As Boolean
    Private bmEmvCardInReader As Boolean
    Private bmEmvBadCardInReader As Boolean
    Private bmEmvContactlessAuth As Boolean
    Private bmEmvResendTransType As Boolean
    Private bmEmvContactlessTransaction As Boolean
    Private lmIbmEftResumeTransTick As Integer
    Private bmIbmEFTEmvWaitingForSignature As Boolean
    '----------------------------------
    Private bmPinPadDownRevRequestWaiting As Boolean
    Private bmPinPadDownRevRequestProcessing As Boolean
    Private bmPinPadDownRevWarningIssued As Boolean
    '----------------------------------
    Private smIbmEftAccountName As String
    Private smTrack1Data As String  'TTP 51469

    Private smIbmEftDeviceId As String
    Private smIbmEftProgramLevel As String
    Private smIbmEftParameterLevel As String
    Private lmIbmEftLenEmvClessFile As Integer
    Private smIbmEftCrcEmvClessFile As String
    Private lmIbmEftLenEmvContactFile As Integer
    Private smIbmEftCrcEmvContactFile As String
    Private smMinimumBalanceForCashBack As String
    Private smIbmEftCashBackLimit As String
    Private smIbmEftAmountDue As String
    Private bmIbmEftBalanceInquiry As Boolean
    Private smIbmEftAmountDueFoodstamp As String
    Private smIbmEftAmountDueHealthCard As String
    Private smIbmEftAmountDueMessage As String
    Private lmIbmEftPollTickCount As Integer
    Private lmIbmEftPollDelayCount As Integer
    Private lmIbmEftPollDelayTime As Integer
    Private smIbmEftP2peEtb As String
    Private smIbmEftencryptedpan As String
    Private bmIbmEftIfPanEnctypted As Boolean
    Private smIbmEftIbmEftKsn As String
    Private smMagstripeExpirationDate As String
    Private omEmvStr As clsEmvStr
    Private bmEmvFallback As Boolean
    Private lmEmvFallbackCidvCount As Integer
    Private bmEmvWaitForFinalMsg As Boolean
    Private bmEmvVerifyingDate As Boolean
    Private lmEmvWaitForFinalTimer As Integer
    Private bmEmvResetOnCardRemoval As Boolean
    Private bmEmvPollForCardRemoval As Boolean
    Private lmEmvlPollForCardRemovalTimer As Integer
    Private bmEmvQuickPay As Boolean
    Private bmOpt1754QuickChip As Boolean
    Private bmEmvQuickChipTransaction As Boolean
    Private bmEmvMustRemoveCard As Boolean
    Private lmIbmEftResetTimer As Integer
    Private Const lmIBM_EFT_POLL_AMOUNT_DUE As Integer = 200
    Private smPinPadCustDispMsgs() As String
    Private lmPinPadCustDispMsgCnt As Integer
    Private bmIbmEftSigCapPending As Boolean
    Private lmIbmEftSigCapTickCount As Integer
    Private Const lmIBM_EFT_POLL_SIG_CAP As Integer = 50

    Private lmIbmEftSendMilliSeconds As Integer
    Private smIbmEftTransmitBlock As String
    Private lmIbmEftFileSystemLevel As Integer
    Private bmIbmEftDebitBelowThreshold As Boolean
    Private smIbmEftSignatureMsg As String
    Private lmIbmEftErrorBellCount As Integer
    Private lmIbmEftErrorBellTime As Integer

    '-------------------- EXTRA AID LOADING Support---------------
    Private lmExtAidCount As Integer
    Private lmExtAidDebitCnt As Integer
    Private lmExtAidCreditCnt As Integer
    Private smExtAidTags() As String
    Private smExtAidAids() As String
    Private smExtAidCardTypes() As String
    Private lmExtAidPriorities() As Integer
    Private bmExtAidManualSelectionInProcess As Boolean
    Private bmExtAidSteerWhenTotalReceived As Boolean
    '-------------------- BIN LOADING Support---------------
    Private smSpinTheBinRequestCounter As String
    Private smSpinTheBinAccountNumber As String
    Private bmBinLookupDebit As Boolean
    Private bmBinLookupFsa As Boolean
    Private bmBinLookupEbt As Boolean
    '-------------------- EXTRA INPUT FIELD Support---------------
    Private lmIbmEftInputFieldStatus As Integer
    Private smIbmEftInputFieldValue As String
    Private bmIbmEftInputFieldReceived As Boolean
    Private lmIbmEftInputFieldTimer As Integer
    Private bmIbmEftInputFieldPending As Boolean
    Private lmIbmEftInputFieldPendingPromptID As Integer
    Private bmIbmEftInputLandingPad As Boolean
    Private lmIbmEftInputtFieldTimout As Integer
    Private lmIbmEftInputtFieldTimoutTick As Integer
    Private bmIbmEftDonationInProgress As Boolean
    Private bmIbmEftLoyalityConfirmationInProgress As Boolean
    Private bmIbmEftPharmInputInProgress As Boolean
    Private bmIbmEftPinPadDownloadFiles As Boolean
    Private lmIbmEftPinPadDownloadFilesTime As Integer
    '-------------------- EMV Partial Tender support ------------
    Private bmEmvPartialTenderInProcess As Boolean
    Private smEmvPartialTenderAmount As String
    Private smEmvTransType As String
    Private bmDoSyncScaleRead As Boolean
    Private lmSyncScaleReadTime As Integer
    Private smIbmEftProgramFileName As String
    Private smIbmEftParameterFileName As String
    Private bmIbmEftDownloadingProgramFile As Boolean
    Private bmIbmEftDownloadingParameterFile As Boolean
    Private omIbmEftFileLineReader As FileLineReader
    Private lmIbmEftDownloadBlockCount As Integer
    Private lmIbmEftDownloadBlockCurrent As Integer
    Private bmIbmEftVersionCheckComplete As Boolean
    Private bmIbmEftInitStringsSent As Boolean
    Private smIbmEftVersionCheckQueue() As String
    Private lmIbmEftVersionCheckQueueCount As Integer
    Private smIbmEftMessage23 As String
    Private smIbmEftMessage23Parms As String
    Private omPinpadFields() As P_PINPAD_FIELD_T
    Private lmPinpadFieldsCnt As Integer
    '----------------------------------------------------------------------
#Region " OPOSPinPAd state machine constants "
    ''' <summary>
    ''' RESET is -1, below OFFLINE at 0. An Integer left at its default of 0 reads as offline, never
    ''' as reset, so reset has to be set explicitly.
    ''' </summary>
    Private Const lmOPOS_PINPAD_STATE_RESET As Integer = -1
    Private Const lmOPOS_PINPAD_STATE_OFFLINE As Integer = 0
    Private Const lmOPOS_PINPAD_STATE_ONLINE As Integer = 1
    Private Const lmOPOS_PINPAD_STATE_SIGCAP As Integer = 2
    Private Const lmOPOS_PINPAD_STATE_AUTH_IN_PROGRESS As Integer = 3
    Private Const lmOPOS_PINPAD_STATE_VERIFY_AMOUNT As Integer = 4
    Private Const lmOPOS_PINPAD_STATE_AUTH_RECEIVED As Integer = 5
    Private Const lmOPOS_PINPAD_STATE_TRANS As Integer = 6

    Private Const lmOPOS_PINPAD_EVENT_YES As Integer = 1
    Private Const lmOPOS_PINPAD_EVENT_NO As Integer = 2
    Private Const lmOPOS_PINPAD_EVENT_CREDIT As Integer = 3
    Private Const lmOPOS_PINPAD_EVENT_DEBIT As Integer = 4
    Private Const lmOPOS_PINPAD_EVENT_OTHER As Integer = 5
    Private Const lmOPOS_PINPAD_EVENT_SWIPE As Integer = 6
    Private Const lmOPOS_PINPAD_EVENT_SIGCAP As Integer = 7
    Private Const lmOPOS_PINPAD_EVENT_PIN As Integer = 8
    Private Const lmOPOS_PINPAD_EVENT_CANCEL As Integer = 9
    Private Const lmOPOS_PINPAD_EVENT_GIFT As Integer = 10

    ''' <summary>
    ''' These local transaction numbers do not match the OPOS pin pad codes further down. Credit is
    ''' 1 here but PPAD_TRANS_CREDIT is 2, and debit is 2 here but PPAD_TRANS_DEBIT is 1. A value
    ''' from one set has to be translated before it is used with the other.
    ''' </summary>
    Private Const lmOPOS_PINPAD_TRANS_CREDIT As Integer = 1
    Private Const lmOPOS_PINPAD_TRANS_DEBIT As Integer = 2
    Private Const lmOPOS_PINPAD_TRANS_GIFT_CARD As Integer = 3

    Private Const lmOPOS_PINPAD_FORM_OFFLINE As Integer = 1
    Private Const lmOPOS_PINPAD_FORM_SWIPE As Integer = 2
    Private Const lmOPOS_PINPAD_FORM_TRANS_CD As Integer = 3
    Private Const lmOPOS_PINPAD_FORM_TRANS_CG As Integer = 4
    Private Const lmOPOS_PINPAD_FORM_TRANS_CDG As Integer = 5
    Private Const lmOPOS_PINPAD_FORM_PIN As Integer = 6
    Private Const lmOPOS_PINPAD_FORM_CASH_BACK_SMALL As Integer = 7
    Private Const lmOPOS_PINPAD_FORM_CASH_BACK_MED As Integer = 8
    Private Const lmOPOS_PINPAD_FORM_CASH_BACK_LARGE As Integer = 9
    Private Const lmOPOS_PINPAD_FORM_CASH_BACK_OTHER As Integer = 10
    Private Const lmOPOS_PINPAD_FORM_AMT_OK As Integer = 11
    Private Const lmOPOS_PINPAD_FORM_SIGN As Integer = 12
    Private Const lmOPOS_PINPAD_FORM_WAIT As Integer = 13
    Private Const lmOPOS_PINPAD_FORM_AUTH As Integer = 14
    Private Const lmOPOS_PINPAD_FORM_APPROVED As Integer = 15
    Private Const lmOPOS_PINPAD_FORM_DECLINED As Integer = 16
    ''' <summary>
    ''' Keep FORM_MAX equal to the highest form number. Forms are numbered 1 to 16 with no gaps, so
    ''' adding a form means raising this as well.
    ''' </summary>
    Private Const lmOPOS_PINPAD_FORM_MAX As Integer = 16

    Private smOposPinPadFormNames() As String
    ''' <summary>
    ''' Closed (0) and open (1) have the same values as CASH_SUE_DRAWERCLOSED and
    ''' CASH_SUE_DRAWEROPEN. Unknown (-1) and charging (2) have no OPOS counterpart, so they never
    ''' arrive in a status event.
    ''' </summary>
    Private Const lmCASH_DRAWER_OPEN_STATUS_UNKNOWN As Integer = -1
    Private Const lmCASH_DRAWER_OPEN_STATUS_CLOSED As Integer = 0
    Private Const lmCASH_DRAWER_OPEN_STATUS_OPEN As Integer = 1
    Private Const lmCASH_DRAWER_OPEN_STATUS_CHARGING As Integer = 2

    ''' <summary>
    ''' Starts at 0, which is none of the form numbers 1 to 16, until a form is assigned.
    ''' </summary>
    Private lmOposPinPadFormNumber As Integer
    ''' <summary>
    ''' Starts at 0, which matches none of the transaction types 1 to 3 until one is assigned.
    ''' </summary>
    Private lmOposPinPadTransType As Integer
    Private smOposPinPadAccountNumber As String
    Private smOposPinPadTrack1Data As String
    Private smOposPinPadTrack2Data As String
    Private smOposPinPadTrack3Data As String
    Private smOposPinPadCashBack As String
    Private smOposPinPadEncryptedPIN As String
    Private smOposPinPadAdditionalSecturitInfo As String
    Private smOposPinPadAuthResp As String
    Private lmOposPinPadTransNumber As Integer

#End Region

    '---------------------------------------------------
    Private Const lmCC_STX As Short = 2
    Private Const lmCC_ETX As Short = 3
    Private Const lmCC_ACK As Short = 6
    Private Const lmCC_NAK As Short = 21
    Private Const lmCC_FS As Short = 28 '   (28)'HEX="1C"]
    Private Const lmCC_GS As Short = 29 '   (29)'HEX="1D"]
    '---------------------------------------------------
    Private fmXmitTimeStamp As Single  'Stores time of last successful transmission. If cathapult does
    Private bmCustDispDisabled As Boolean
    Private bmPtrOneDisabled As Boolean
    Private bmPtrTwoDisabled As Boolean
    Private bmFirstTimeout As Boolean
    Private bmFlushBuffers As Boolean
    Private bmXmitting As Boolean
    Private bmSelecting As Boolean
    Private smMagstripeErrors() As String

    Private tmTimedOutData As p_QUEUE_T
    Private bmTimedOutData As Boolean
    Private smBarcode As String
    Private smMagstripe As String
    Private bmNoDevices As Boolean
    Private bmW40Enabled As Boolean
    Private bmW80Enabled As Boolean
    Private bmPacMagstripe As Boolean
    Private bmPacMicr As Boolean
    Private bmPacBarcode As Boolean
    Private bmPacBarcodeExists As Boolean
    Private bmPacCashOne As Boolean
    Private bmPacCashTwo As Boolean
    Private bmPacCustDisp As Boolean
    Private bmPacPinPad As Boolean
    Private bmPacHandheld As Boolean
    Private bmPacScale As Boolean
    Private bmPacSigCapture As Boolean


    'When bmPacSigCapture is true, lm4600gSigState denotes the current state:
    '0=Signature is off-line
    '1=Signature has not yet been captured
    '2=Signature has been captured but not yet sent to 3Sales
    '3=Signature has been sent to 3sales
    Private lm4600gSigState As Integer  '0 = offline, 1 = support is on line
    'NOTE: Bartizan 4600G option uses several sub-commands to SIGPLUS that are
    'listed below for clarity and ease of use. In essence, many commands to be
    'sent to the Bartizan are listed below as 3digit variable names.
    Private Const lm4600ImageShipCmd As String = "imgshp180t270b160l520r1d8f75k26u"

    Private bmAppIsPos As Boolean 'TTP 50341 - determine if app is POS or not

    Private bmTcpRecMon As Boolean
    Private bmTcpRecMonOpen As Boolean
    Private smTcpRecMonHost As String
    Private lmTcpRecMonPort As Integer
    Private smTcpRecMonState As String
    ' TCP/IP states
    Const smTCP_STATE_WAITING As String = "waiting"
    'End TCP/IP

    Private bmEnabled As Boolean
    Private bmBarcodeArmed As Boolean
    Private bmPinPadArmed As Boolean
    Private bmMagstripeArmed As Boolean
    Private bmMicrArmed As Boolean
    Private bmPinpadMagstripeArmed As Boolean
    Private smPinpadMagstripeMessage As String
    Private bmPinpadMagstripeWholeTrack As Boolean
    Private bmHandheldArmed As Boolean
    Private bmScaleArmed As Boolean

    Private lmW80port As Short
    Private bmRecPtrCodes As Boolean
    ' Below are the codes sent down buy the WEP40 built by Q&D Pos
    Private tmRecPtrCodes As W40_CODES_TYPE
    Private smIthacaCodes As String
    Private tmBotStrings() As BOT_EOT_TYPE
    Private tmEotStrings() As BOT_EOT_TYPE
    Private bmLogoDownloaded As Boolean
    Private bmNoEOTsinceLogoPrint As Boolean
    Private bmHeaderLogoPrinted As Boolean
    Private smSigLinePrinted As String
    Private lmHandheldMode As egREThhMode
    ''' <summary>
    ''' PREAMBLE_MAX (3) is the highest preamble state and REQUEST (4) follows it directly;
    ''' inserting a state between them means renumbering both.
    ''' </summary>
    Private Const lmLDT_XMODEM_STATE_PREAMBLE_MAX As Short = 3
    Private Const lmLDT_XMODEM_STATE_REQUEST As Short = 4
    Private lmLDTxmodemState As Integer
    Private smLDTxmodemPreamble(3) As String
    Private bmLDTxmodemMultiDownload As Boolean
    Private bmLDTxmodemUpload As Boolean
    Private bmLDTxmodemDownload As Boolean
    Private bmLDTxmodemFinished As Boolean
    ''' <summary>
    ''' The LPT status values are single-bit masks of the port status byte (128, 32, 16), so test
    ''' them with And, not equality. A status of 144 = 128 + 16 is not busy and offline at the same
    ''' time, and it equals neither constant.
    ''' </summary>
    Private Const lmLPT_STATUS_NOT_BUSY As Short = 128
    Private Const lmLPT_STATUS_OUT_OF_PAPER As Short = 32
    Private Const lmLPT_STATUS_OFFLINE As Short = 16
    Private imLogFD As Short
    Private smLogFile As String
    Private bmPacLogging As Boolean
    Private bmPacMultipleSelects As Boolean
    Private lmPacYCableOption As Integer
    Private lmLogMills As Integer
    Private bmPinPadOriginalProtocol As Boolean
    ''' <summary>
    ''' An Integer field starts at 0, not at lmSKU_LINE_PART_MODE_DEFAULT (1). The default takes
    ''' effect only once it is assigned.
    ''' </summary>
    Private lmSkuLinePartMode As Integer
    Private Const lmSKU_LINE_PART_MODE_DEFAULT As Integer = 1

    'Used when responding to a magnetic stripe as an input event
    ' EX: 3META has magstripe input and selected to run a stored file
    ' EX: 3TRY has magstripe input as a fuction key and excutes that command automatically
    Public Event MagstripeError As MagstripeErrorEventHandler
    '#8739 Allow barcode processing options from Pre-Keyboard Macros
    Public Event BarcodeReceived As VB6ByrefStringEventHandler
    ''' <summary>
    ''' RaiseEvent runs each handler synchronously on the raising thread. A handler that blocks
    ''' holds up the device callback or timer that raised the event.
    ''' </summary>
    Public Event DoError As DoErrorEventHandler
    Public Event MagstripeReceived As VB6ByrefStringEventHandler
    Public Event MagstripeTrackData As MagstripeTrackDataEventHandler 'Allow magstripe to be used for name and address lookup in RETreat for Windows
    Public Event MicrReceived As VB6ByrefStringEventHandler

    Public Event PrinterStalled As PrinterStalledEventHandler

    Public Event DoBusyCheck As VB6CancelEventHandler
    ' Context menu forces this app to wait for response from server
    ' prior to returning to foreground input processing.
    Public Event DoBusyTrue As VB6EventHandler
    Public Event DoBusyFalse As VB6EventHandler

    Public Event DoCustDispShow As VB6EventHandler
    Public Event DoCustDispUnload As VB6EventHandler
    Public Event DoCustDispWrite As DoCustDispWriteEventHandler
    Public Event DoGetOptionSetting As DoGetOptionSettingEventHandler
    Public Event DoGetCurrentBLox As VB6OLECompleteDragEventHandler
    Public Event DoSound As VB6StringEventHandler
    Public Event HandheldStatus As HandheldStatusEventHandler

    ' IBM E-PIN Pad events
    Public Event PinPadClearToSend As VB6CancelEventHandler
    'Mimic other WincatEvents for transaction lookup. Used with CAT2Net and proper transaction seperation
    Public Event PinPadClearToSend2 As PinPadClearToSend2EventHandler
    Public Event PinPadDownloadEvent As PinPadDownloadEventEventHandler
    Public Event PinPadInputFieldEvent As PinPadInputFieldEventEventHandler
    Public Event PinPadAuthorizationRequest As VB6DTPickerFormatEventHandler
    Public Event PinPadResetEvent As VB6EventHandler
    Public Event PinPadSignatureData As VB6StringEventHandler
    Public Event PinPadDownRev As PinPadDownRevEventHandler

    Public Event ScaleReceived As VB6ByrefStringEventHandler
    Public Event ScaleReceived2 As ScaleReceived2EventHandler
    Public Event ScaleError As MagstripeErrorEventHandler
    Public Event CpnFormatBarcode As CpnFormatBarcodeEventHandler
    Public Event PinPadEMVMessageReceived As VB6StringEventHandler
    Public Event PinPadReboot As VB6BooleanEventHandler
    'Enhancement to allow ibm pinpad eft signature to show on screen on bloxi#s.
    'This ibm pinpad signature status will be monitored by the device updates file to identify
    'that a signature is pending in thisstation
    Public Event DoGetSignature As DoGetSignatureEventHandler

    'needed to be certain we sand the pinpad commands using the proper CTL instance
    Public Event DoGetOposSignature As DoGetOposSignatureEventHandler
    Public Event DoStatusMessage As VB6StringEventHandler
    'Added for ebt food stamp support
    Public Event DoPinpadEmvFileCheck As DoPinpadEmvFileCheckEventHandler
    Private lmEmvFallbackListCount As Integer
    Private omEmvFallbackList() As p_EMV_FALLBACK_T

    '********************************************************
    '* Constants used in this module
    '********************************************************

    Private Const OPOSERR As Short = 100             'First error code
    Private Const OPOSERREXT As Short = 200          'First extended error code

    '********************************************************
    '* C o m m o n   r e s u l t   c o d e s
    '********************************************************

    'The result code is returned from each method
    Private Const OPOS_SUCCESS As Short = 0                      'The method completed successfully.
    ''' <summary>
    ''' Failure codes run from OPOSERR + 1 = 101 (closed) to OPOSERR + 14 = 114 (extended), all
    ''' above OPOS_SUCCESS = 0, so any nonzero result is a failure.
    ''' </summary>
    Private Const OPOS_E_CLOSED As Short = OPOSERR + 1           'Returned when this method requires the device to be open (enabled or disabled) but it is not.
    Private Const OPOS_E_CLAIMED As Short = OPOSERR + 2          'Returned when this method requires the device to be claimed for exclusive access but it is not claimed.
    Private Const OPOS_E_NOTCLAIMED As Short = OPOSERR + 3       'Returned when this method requires the device to not be claimed for exclusive access but it is claimed.
    Private Const OPOS_E_NOSERVICE As Short = OPOSERR + 4        'Returned when the device cannot determine which service to use when a device class is opened.
    Private Const OPOS_E_DISABLED As Short = OPOSERR + 5         'Returned when a method that operates normally could not complete operation because the device is disabled.
    Private Const OPOS_E_ILLEGAL As Short = OPOSERR + 6          'Returned when a method call is not valid given the current state of the device.
    Private Const OPOS_E_NOHARDWARE As Short = OPOSERR + 7       'Returned when the device is not connected or powered ON.
    Private Const OPOS_E_OFFLINE As Short = OPOSERR + 8          'Returned when the device is off-line.
    Private Const OPOS_E_NOEXIST As Short = OPOSERR + 9          'Returned when the file or directory specified in a method does not exist.
    Private Const OPOS_E_EXISTS As Short = OPOSERR + 10          'Returned when the specified file or directory already exists.
    Private Const OPOS_E_FAILURE As Short = OPOSERR + 11         'Returned when the method cannot complete because of a hardware failure or system error.
    Private Const OPOS_E_TIMEOUT As Short = OPOSERR + 12         'Returned when a synchronous input method times out.
    Private Const OPOS_E_BUSY As Short = OPOSERR + 13            'Returned when the method could not start the operation because the device is busy.
    Private Const OPOS_E_EXTENDED As Short = OPOSERR + 14        'Returned to report an error not covered by one of the other error codes. The ResultCodeExtended property provides the specific error code.
    Private Const OPOS_FOREVER As Integer = -1                   'Constant for infinite timeout.

    '********************************************************
    '* Event Types
    '********************************************************

    Private Const OPOS_EL_OUTPUT As Integer = 1      'Output events are generated when an output completion is successful or totally fails
    Private Const OPOS_EL_INPUT As Integer = 2       'Input events are generated to indicate the receipt of data from a device input.
    Private Const OPOS_EL_INPUTDATA As Integer = 3      'Input data events are generated to indicate the receipt of bulk data from a device input.


    '********************************************************
    '* PosPrinter Constants
    '********************************************************

    'Station Constants
    Private Const PTR_S_JOURNAL As Short = 1             'Journal station
    Private Const PTR_S_RECEIPT As Short = 2 '           Receipt station
    Private Const PTR_S_SLIP As Short = 4

    'CapRecPresent constants
    'Result code extended constants
    Private Const OPOS_EPTR_COVER_OPEN As Short = OPOSERREXT + 1            'A printer cover is open.
    Private Const OPOS_EPTR_JRN_EMPTY As Integer = OPOSERREXT + 2        'The journal station is out of paper.
    Private Const OPOS_EPTR_REC_EMPTY As Integer = OPOSERREXT + 3        'The receipt station is out of paper.
    Private Const OPOS_EPTR_SLP_EMPTY As Integer = OPOSERREXT + 4        'The slip station is out of paper.
    Private Const OPOS_EPTR_SLP_FORM As Integer = OPOSERREXT + 5         'A slip was not correctly inserted.
    Private Const OPOS_EPTR_TOOBIG As Integer = OPOSERREXT + 6           'Returned when the data to be printed does not fit within the printable area.
    Private Const OPOS_EPTR_BADFORMAT As Integer = OPOSERREXT + 7        'Returned when the buffer has an invalid escape sequence or has invalid characters.
    Private Const OPOS_EPTR_JRN_CARTRIDGE_REMOVED As Integer = OPOSERREXT + 8   'The ink or ribbon cartridge is removed.
    Private Const OPOS_EPTR_JRN_CARTRIDGE_EMPTY As Integer = OPOSERREXT + 9     'The ink or ribbon cartridge is empty.
    Private Const OPOS_EPTR_JRN_HEAD_CLEANING As Integer = OPOSERREXT + 10      'The device is currently performing a head cleaning operation.
    Private Const OPOS_EPTR_REC_CARTRIDGE_REMOVED As Integer = OPOSERREXT + 11  'The receipt printer ink or ribbon cartridge is removed.
    Private Const OPOS_EPTR_REC_CARTRIDGE_EMPTY As Integer = OPOSERREXT + 12    'The receipt printer ink or ribbon cartridge is empty.
    Private Const OPOS_EPTR_REC_HEAD_CLEANING As Integer = OPOSERREXT + 13      'The receipt printer is currently performing a head cleaning operation.
    Private Const OPOS_EPTR_SLP_CARTRIDGE_REMOVED As Integer = OPOSERREXT + 14  'The slip printer ink or ribbon cartridge is removed.
    Private Const OPOS_EPTR_SLP_CARTRIDGE_EMPTY As Integer = OPOSERREXT + 15    'The slip printer ink or ribbon cartridge is empty.
    Private Const OPOS_EPTR_SLP_HEAD_CLEANING As Integer = OPOSERREXT + 16      'The slip printer is currently performing a head cleaning operation.


    'PrintCut constants
    Private Const PTR_CP_FULLCUT As Short = 100

    '********************************************************
    '* Result codes for use by the OperatorErrorEvent handler
    '********************************************************

    Private Const OPOS_ER_RETRY As Short = 11                    'Use this to retry the operation that caused the event.
    Private Const OPOS_ER_CLEAR As Short = 12                    'Use this to terminate the operation that caused the event.
    Private Const OPOS_ER_CONTINUEINPUT As Short = 13            'Use this to continue input when in an input completion event.

    '********************************************************
    '* StatusUpdateEvent constants
    '********************************************************

    'PrinterStationStat constants
    'StatusUpdateEvent constants
    Private Const PTR_SUE_COVER_OPEN As Short = 11                       'The cover is open or jammed.
    Private Const PTR_SUE_COVER_OK As Short = 12                         'The cover is closed.
    Private Const PTR_SUE_JRN_EMPTY As Short = 21                        'The journal station paper is out.
    Private Const PTR_SUE_JRN_NEAREMPTY As Short = 22                    'The journal station paper is low.
    Private Const PTR_SUE_JRN_PAPEROK As Short = 23                      'The journal station paper is OK.
    Private Const PTR_SUE_REC_EMPTY As Short = 24                        'The receipt station paper is out.
    Private Const PTR_SUE_REC_NEAREMPTY As Short = 25                    'The receipt station paper is low.
    Private Const PTR_SUE_REC_PAPEROK As Short = 26                      'The receipt station paper is OK.
    Private Const PTR_SUE_SLP_EMPTY As Short = 27                        'The slip station paper is out.
    Private Const PTR_SUE_SLP_NEAREMPTY As Short = 28                    'The slip station paper is low.
    Private Const PTR_SUE_SLP_PAPEROK As Short = 29                      'The slip station paper is OK.

    '-----CAT2 CTL Custom Events
    Private Const PTR_SUE_IDLE As Short = 1001                           'Printer is not currently printing on this station.


    '********************************************************
    '* MapMode constants
    '********************************************************

    Private Const PTR_MM_DOTS As Integer = 1                 'Dots
    Private Const PTR_MM_TWIPS As Integer = 2                'Twips (1440 twips = 1 logical inch)
    Private Const PTR_MM_ENGLISH As Integer = 3              'English (100 English = 1 logical inch)
    Private Const PTR_MM_METRIC As Integer = 4               'Metric (1000 Metric = 1 logical meter)


    '********************************************************
    '* ValidationBitmap constants
    '********************************************************

    Private Const PTR_BM_ASIS As Integer = -11                   'Print as is. No processing is done.
    Private Const PTR_BM_LEFT As Integer = -1                    'The Alignment parameter is an absolute indent amount in units of the station's character width
    Private Const PTR_BM_CENTER As Integer = -2                  'The bitmap is centered horizontally within the printable area. Alignment is ignored
    Private Const PTR_BM_RIGHT As Integer = -3                   'The right edge of the bitmap is aligned with the right edge of the printable area. Alignment is ignored.

    '********************************************************
    '* DisplayText Constants
    '********************************************************

    Private Const DISP_DT_NORMAL As Short = 0                        'The text is displayed.
    Private Const DISP_DT_BLINK As Short = 1                         'The text is displayed by blinking.

    'MarqueeType constants
    Private Const DISP_MT_NONE As Integer = 0                                'Marquee scrolling or blanking is not started.
    Private Const DISP_MT_UP As Integer = 1                                  'The scrolling is upwards.
    Private Const DISP_MT_DOWN As Integer = 2                                'The scrolling is downwards.
    Private Const DISP_MT_LEFT As Integer = 3                                'The scrolling is to the left.
    Private Const DISP_MT_RIGHT As Integer = 4                               'The scrolling is to the right.
    Private Const DISP_MT_INIT As Integer = 5                                's the initialization character used to clear the display and home the cursor.

    '********************************************************
    '* Keyboard Constants and Variables
    '********************************************************
    'EventTypes
    Private Const KBD_ET_DOWN As Short = 1                       'Key down
    Private Const KBD_ET_DOWN_UP As Short = 2                    'Key down and up

    ' KeyEventTypes
    Private Const KBD_KET_KEYDOWN As Short = 1                       'Key down
    Private Const KBD_KEY_KEYUP As Short = 2                         'Key up

    ' LockKP constants
    Private Const LOCK_KP_ANY As Integer = 0                     'Applications that access the POST keyboard but are using a key to which a constant has not been assigned.
    Private Const LOCK_KP_LOCK As Integer = 1                    'Lock the keyboard removing POST keyboard functionality.
    Private Const LOCK_KP_NORM As Integer = 2                    'Normal POST keyboard functionality.
    Private Const LOCK_KP_SUPR As Integer = 3                    'Applications that access the POST keyboard and respond to all keys. This will suppress the POST keyboard keys.

    ' ---------------------------------------------------------------------------------------
    '********************************************************
    '* MSR constants
    '********************************************************

    'TracksToRead constants
    Private Const MSR_TR_1 As Short = 1                          'Read track 1
    Private Const MSR_TR_2 As Short = 2                          'Read track 2
    Private Const MSR_TR_3 As Short = 4                          'Read track 3
    Private Const MSR_TR_1_2 As Short = 3                        'Read tracks 1 and 2
    Private Const MSR_TR_1_3 As Short = 5                        'Read tracks 1 and 3
    Private Const MSR_TR_2_3 As Short = 6                        'Read tracks 2 and 3
    Private Const MSR_TR_1_2_3 As Short = 7                      'Read tracks 1, 2, and 3

    'ErrorLocus constants
    Private Const OPOS_EMSR_START As Short = OPOSERREXT + 1              'An error occurred in reading the start sentinel.
    Private Const OPOS_EMSR_END As Short = OPOSERREXT + 2                'An error occurred in reading the end sentinel.
    Private Const OPOS_EMSR_PARITY As Short = OPOSERREXT + 3             'An error occurred in reading data.
    Private Const OPOS_EMSR_LRC As Short = OPOSERREXT + 4                'An error occurred in an LRC calculation.

    'CheckType
    Private Const OPOS_MICR_CHECK_TYPE_PERSONAL As Short = 1         'Personal Check.
    Private Const OPOS_MICR_CHECK_TYPE_BUSINESS As Short = 2         'Business Check.
    Private Const OPOS_MICR_CHECK_TYPE_UNKNOWN As Short = 99         'Cannot determine CheckType.

    'CheckCountryCode constants
    Private Const OPOS_MICR_COUNTRY_CODE_USA As Short = 1            'The Most Common Check Used in United States.
    Private Const OPOS_MICR_COUNTRY_CODE_CANADA As Short = 2         'The Most Common Check used in Canada.
    Private Const OPOS_MICR_COUNTRY_CODE_MEXICO As Short = 3         'The Most Common Check used in Mexico.
    Private Const OPOS_MICR_COUNTRY_CODE_UNKNOWN As Short = 99       'Cannot determine the check country code.

    'ValidationIndicator constants
    Private Const OPOS_EMICR_NOCHECK As Short = OPOSERREXT + 1       'There is No Check is present in the MICR check reader.
    Private Const OPOS_EMICR_CHECK As Short = OPOSERREXT + 2         'A Check is present in the MICR check reader.
    'ValidationIndicator, ValidationType constaints
    Private Const OPOS_EMICR_BADDATA As Integer = OPOSERREXT + 3     'Bad or Incomplete MICR data is read during the validation.
    Private Const OPOS_EMICR_NODATA As Integer = OPOSERREXT + 4      'No MICR data is present during validation.
    'CheckVoidIndicator constants
    Private Const OPOS_EMICR_BADSIZE As Short = 2057       'Bad check length or half a check at start of deposit.
    Private Const OPOS_EMICR_JAM As Short = 2067         'Check is stuck in the device and it cannot be ejected. This error cannot be cleared.
    'CheckCheckDigit constants
    Private Const OPOS_EMICR_CHECKDIGIT As Integer = OPOSERREXT + 7 'Bad Check Digit calculation
    Private Const OPOS_EMICR_COVEROPEN As Short = 2087    'The Check Reader Cover is open for Insertion of Check.

    ''' <summary>
    ''' The printer service buffers output sent between PTR_TP_TRANSACTION and PTR_TP_NORMAL and
    ''' prints it at the normal call. Every transaction start needs a matching PTR_TP_NORMAL, or the
    ''' buffered lines are never printed.
    ''' </summary>
    Private Const PTR_TP_TRANSACTION As Integer = 11          'Put the printer into a transaction state

    Private Const PTR_TP_NORMAL As Integer = 12               'Terminate the transaction state

    '********************************************************
    '* DisplayBitmap Constants
    '********************************************************

    Private Const DISP_BM_ASIS As Integer = -11                   'The Alignment parameter must be one of the values or a printer-specific alignment value.
    Private Const DISP_BM_LEFT As Short = -1                     'The Alignment parameter must be one of the values or a printer-specific alignment value.
    Private Const DISP_BM_CENTER As Short = -2                   'The Alignment parameter must be one of the values or a printer-specific alignment value. It is never changed.
    Private Const DISP_BM_RIGHT As Short = -3                    'The Alignment parameter must be one of the values or a printer-specific alignment value.
    ''' <summary>
    ''' Vertical and horizontal alignment codes share values: TOP equals LEFT at -1 and BOTTOM
    ''' equals RIGHT at -3. The meaning depends on which parameter the value is passed in.
    ''' </summary>
    Private Const DISP_BM_TOP As Short = -1                      'This is the default.
    Private Const DISP_BM_BOTTOM As Short = -3                   'The lower left corner is at coordinates X, Y.

    '********************************************************
    '* PrintBarCode constants
    '********************************************************

    'Alignment constants
    Private Const PTR_BC_LEFT As Integer = -1                    'Align left
    Private Const PTR_BC_CENTER As Integer = -2                  'Align center
    Private Const PTR_BC_RIGHT As Integer = -3                   'Align right
    'TextPosition constants
    Private Const PTR_BC_TEXT_NONE As Integer = -11              'No text printed
    Private Const PTR_BC_TEXT_ABOVE As Integer = -12             'Above barcode
    Private Const PTR_BC_TEXT_BELOW As Integer = -13             'Below barcode
    'Symbology constants
    Private Const PTR_BCS_UPCA As Integer = 101 ' UPC-A
    Private Const PTR_BCS_Code39 As Integer = 108 ' Code 39 (alpha)
    Private Const PTR_BCS_Code128 As Integer = 110 '   Code 128
    Private Const PTR_BCS_Code128_Parsed As Integer = 123 '   UCC/EAN Code 128 (parsed)
    Private Const PTR_BCS_OTHER As Integer = 501 '   Other printer-specific bar code symbology. This includes all of the continuous symbologies (Codabar) and UPC-E

    '********************************************************
    '* State constants for PosPrinter
    '********************************************************

    Private Const CASH_SUE_DRAWERCLOSED As Integer = 0 ' The cash drawer has closed.
    Private Const CASH_SUE_DRAWEROPEN As Integer = 1 '   The cash drawer has opened.

    '***************************************************************
    '* Constants used for the W_UNIT parameter of the method ReadWeight
    '***************************************************************
    Private Const SCAL_WU_GRAM As Short = 1                          'Grams
    Private Const SCAL_WU_KILOGRAM As Short = 2                      'Kilograms
    Private Const SCAL_WU_OUNCE As Short = 3                         'Ounces
    Private Const SCAL_WU_POUND As Short = 4                         'Pounds
    'Not Defined in OPOS 1.8 Updated from Parallax Document

    '****************************************************************************
    '* Constants used for the ReaderTransactionType and TransactionNumber properties
    '****************************************************************************
    Private Const PPAD_TRANS_DEBIT As Short = 1                       'A debit transaction is in progress.
    Private Const PPAD_TRANS_CREDIT As Short = 2                     'A credit transaction is in progress.
    Private Const PPAD_TRANS_INQ As Short = 3                        'A pinpad inquire transaction is in progress.
    ''' <summary>
    ''' The PRINTER_ACCESS values are a separate family placed among the pin pad transaction codes;
    ''' this 4 is the same value as PPAD_TRANS_RECONCILE below.
    ''' </summary>
    Private Const PRINTER_ACCESS_ADMINISTER As Short = 4             'The printer device is permitted to print administration reports.
    ''' <summary>
    ''' PPAD_TRANS_RECONCILE and PRINTER_ACCESS_ADMINISTER above are both 4, and PRINTER_ACCESS_USE
    ''' is 8 within the pin pad list. A bare value cannot tell which family it came from, so compare
    ''' it only against the family its property belongs to.
    ''' </summary>
    Private Const PPAD_TRANS_RECONCILE As Short = 4                  'A reconcile transaction is in progress.
    Private Const PRINTER_ACCESS_USE As Short = 8                    'The printer device is permitted to print POS receipts.
    Private Const PPAD_TRANS_ADMIN As Short = 5                      'An admin transaction is in progress.
End Class
