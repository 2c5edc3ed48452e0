' Stand-ins for the OPOS device controls that retCatapult20 creates from the wrapper assemblies
' ocxw_oposcashdrawer, ocxw_oposlinedisplay, ocxw_oposmicr, ocxw_oposmsr, ocxw_opospinpad,
' ocxw_oposscale and ocxw_oposscanner (ActiveX OPOS drivers). Each stands for a device with nothing
' attached: the calls succeed and return the state the code reads back; no data arrives by itself.
Option Strict Off
Option Explicit On

Imports DeviceStandIns

Namespace ocxw_oposcashdrawer
    ''' <summary>OPOS cash drawer. Opening the drawer itself goes another way (TCP, USB, queue).</summary>
    Public Class VB6OPOSCashDrawer
        Inherits OposDevice

        ''' <summary>Drawer status change; handled per array element as OPOSCashDrawer_StatusUpdateEvent.</summary>
        Public Event StatusUpdateEvent(ByVal Data As Integer)
    End Class
End Namespace

Namespace ocxw_oposlinedisplay
    ''' <summary>DisplayText attribute values.</summary>
    Public Enum DisplayText
        Normal = 0
    End Enum

    Public NotInheritable Class OposConsts
        Public Const Success As Integer = 0
        Private Sub New()
        End Sub
    End Class

    ''' <summary>OPOS line display (customer display): the text written to it goes to the trace.</summary>
    Public Class VB6OPOSLineDisplay
        Inherits OposDevice

        Public Property MarqueeType As Integer
        Public Property InterCharacterWait As Integer

        Public Function ClearText() As Integer
            If CheckReady() <> OPOS_SUCCESS Then Return ResultCode
            Return Result(OPOS_SUCCESS)
        End Function

        ''' <summary>Writes Data at the cursor; Attribute is an ocxw_oposlinedisplay.DisplayText value.</summary>
        Public Function DisplayText(ByVal Data As String, ByVal Attribute As Integer) As Integer
            If CheckReady() <> OPOS_SUCCESS Then Return ResultCode
            System.Diagnostics.Trace.WriteLine("OPOS line display: " & Data)
            Return Result(OPOS_SUCCESS)
        End Function
    End Class
End Namespace

Namespace ocxw_oposmicr
    ''' <summary>OPOS MICR check reader.</summary>
    Public Class VB6OPOSMICR
        Inherits OposInputDevice

        Private m_Inserting As Boolean
        Private m_Removing As Boolean

        ''' <summary>The MICR line of the last check read; empty since no check was read.</summary>
        Public ReadOnly Property RawData As String = ""

        Public Function BeginInsertion(ByVal Timeout As Integer) As Integer
            If CheckReady() <> OPOS_SUCCESS Then Return ResultCode
            m_Inserting = True
            Return Result(OPOS_SUCCESS)
        End Function

        Public Function EndInsertion() As Integer
            If CheckReady() <> OPOS_SUCCESS Then Return ResultCode
            If Not m_Inserting Then Return Result(OPOS_E_ILLEGAL)
            m_Inserting = False
            Return Result(OPOS_SUCCESS)
        End Function

        Public Function BeginRemoval(ByVal Timeout As Integer) As Integer
            If CheckReady() <> OPOS_SUCCESS Then Return ResultCode
            m_Removing = True
            Return Result(OPOS_SUCCESS)
        End Function

        Public Function EndRemoval() As Integer
            If CheckReady() <> OPOS_SUCCESS Then Return ResultCode
            If Not m_Removing Then Return Result(OPOS_E_ILLEGAL)
            m_Removing = False
            Return Result(OPOS_SUCCESS)
        End Function

        Protected Overrides Sub OnDeviceClosed()
            m_Inserting = False
            m_Removing = False
        End Sub
    End Class
End Namespace

Namespace ocxw_oposmsr
    ''' <summary>OPOS magnetic stripe reader; the track properties hold the last swipe (none yet).</summary>
    Public Class VB6OPOSMSR
        Inherits OposInputDevice

        Public Property TransmitSentinels As Boolean
        Public ReadOnly Property Track1Data As String = ""
        Public ReadOnly Property Track2Data As String = ""
        Public ReadOnly Property Track3Data As String = ""
        Public ReadOnly Property AccountNumber As String = ""
    End Class
End Namespace

Namespace ocxw_opospinpad
    ''' <summary>OPOS PIN pad. A PIN entry needs BeginEFTTransaction first, as in UPOS.</summary>
    Public Class VB6OPOSPINPad
        Inherits OposInputDevice

        Private m_InTransaction As Boolean

        Public Property AccountNumber As String = ""
        Public Property Track1Data As String = ""
        Public Property Track2Data As String = ""
        Public Property Track3Data As String = ""
        Public Property Amount As Decimal
        Public Property MerchantID As String = ""
        Public Property TerminalID As String = ""
        Public Property TransactionType As Integer
        ''' <summary>Set when a PIN was entered; none is entered with nothing attached.</summary>
        Public ReadOnly Property EncryptedPIN As String = ""
        Public ReadOnly Property AdditionalSecurityInformation As String = ""

        Public Function UpdateKey(ByVal KeyNum As Integer, ByVal Key As String) As Integer
            Return CheckReady()
        End Function

        Public Function BeginEFTTransaction(ByVal PINPadSystem As String, ByVal TransactionHost As Integer) As Integer
            If CheckReady() <> OPOS_SUCCESS Then Return ResultCode
            If m_InTransaction Then Return Result(OPOS_E_ILLEGAL)
            m_InTransaction = True
            Return Result(OPOS_SUCCESS)
        End Function

        Public Function EnablePINEntry() As Integer
            If CheckReady() <> OPOS_SUCCESS Then Return ResultCode
            If Not m_InTransaction Then Return Result(OPOS_E_ILLEGAL)
            Return Result(OPOS_SUCCESS)
        End Function

        Protected Overrides Sub OnDeviceClosed()
            m_InTransaction = False
        End Sub
    End Class
End Namespace

Namespace ocxw_oposscale
    ''' <summary>OPOS scale with an empty platter, weighing in pounds.</summary>
    Public Class VB6OPOSScale
        Inherits OposInputDevice

        Private Const SCAL_WU_POUND As Integer = 4

        ''' <summary>UPOS StatusNotify (1 disabled, 2 enabled); the code writes True.</summary>
        Public Property StatusNotify As Integer
        Public Property AsyncMode As Boolean
        Public ReadOnly Property WeightUnit As Integer = SCAL_WU_POUND
        Public ReadOnly Property ScaleLiveWeight As Integer

        ''' <summary>Reads the weight in thousandths of WeightUnit. Nothing stable ever lies on the platter: an
        ''' asynchronous read is accepted and delivers nothing, a synchronous one gives up at once with a
        ''' timeout and weight 0 instead of holding the UI thread for Timeout ms.</summary>
        Public Function ReadWeight(ByRef WeightData As Integer, ByVal Timeout As Integer) As Integer
            If CheckReady() <> OPOS_SUCCESS Then Return ResultCode
            If AsyncMode Then Return Result(OPOS_SUCCESS)
            WeightData = 0
            Return Result(OPOS_E_TIMEOUT)
        End Function
    End Class
End Namespace

Namespace ocxw_oposscanner
    ''' <summary>OPOS barcode scanner; ScanData/ScanDataLabel hold the last label (none yet).</summary>
    Public Class VB6OPOSScanner
        Inherits OposInputDevice

        Public Property DecodeData As Boolean
        Public ReadOnly Property ScanData As String = ""
        Public ReadOnly Property ScanDataLabel As String = ""
    End Class
End Namespace
