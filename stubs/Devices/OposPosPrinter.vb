' Stand-in for the OPOS POS printer control that retCatapult20 creates from the wrapper assembly
' ocxw_oposposprinter (ActiveX OPOS driver), with receipt and slip stations and nothing attached:
' output is accepted, written to the trace, and each asynchronous output is reported complete with
' OutputCompleteEvent so that no caller waits for it.
Option Strict Off
Option Explicit On

Imports DeviceStandIns

Namespace ocxw_oposposprinter
    Public Enum MapMode
        Dots = 1
    End Enum

    Public Enum PrinterStation
        Receipt = 2
    End Enum

    Public Enum BitmapPrintWidth
        AsIs = -11
    End Enum

    Public Enum BitmapAlignment
        Center = -2
    End Enum

    Public Class VB6OPOSPOSPrinter
        Inherits OposDevice

        Private Const PTR_S_JOURNAL As Integer = 1
        Private Const PTR_S_RECEIPT As Integer = 2
        Private Const PTR_S_SLIP As Integer = 4

        Private m_OutputID As Integer
        Private m_Inserting As Boolean
        Private m_Removing As Boolean

        Public Event ErrorEvent(ByVal ResultCode As Integer, ByVal ResultCodeExtended As Integer, ByVal ErrorLocus As Integer, ByRef pErrorResponse As Integer)
        Public Event OutputCompleteEvent(ByVal OutputID As Integer)

        Public Property AsyncMode As Boolean
        Public Property MapMode As Integer
        Public Property SlpLineChars As Integer = 60
        Public ReadOnly Property RecLineChars As Integer = 42
        ''' <summary>Receipt width in dots.</summary>
        Public ReadOnly Property RecLineWidth As Integer = 512
        Public ReadOnly Property CapRecBitmap As Boolean = True
        Public ReadOnly Property CapSlpPresent As Boolean = True
        Public ReadOnly Property CapSlpEmptySensor As Boolean = True
        ''' <summary>The slip sensor reports a form present (not empty).</summary>
        Public ReadOnly Property SlpEmpty As Boolean = False

        ''' <summary>Identifier of the last asynchronous output.</summary>
        Public ReadOnly Property OutputID As Integer
            Get
                Return m_OutputID
            End Get
        End Property

        Private Shared Function ValidStation(ByVal Station As Integer) As Boolean
            Return Station = PTR_S_JOURNAL OrElse Station = PTR_S_RECEIPT OrElse Station = PTR_S_SLIP
        End Function

        ''' <summary>Checks the device state and station, then "prints": traces the output and, in
        ''' asynchronous mode, takes a new OutputID and posts its OutputCompleteEvent.</summary>
        Private Function Output(ByVal Station As Integer, ByVal what As String) As Integer
            If CheckReady() <> OPOS_SUCCESS Then Return ResultCode
            If Not ValidStation(Station) Then Return Result(OPOS_E_ILLEGAL)
            System.Diagnostics.Trace.WriteLine("OPOS printer station " & Station & ": " & what)
            If AsyncMode Then
                m_OutputID += 1
                Dim id As Integer = m_OutputID
                Post(Sub() RaiseEvent OutputCompleteEvent(id))
            End If
            Return Result(OPOS_SUCCESS)
        End Function

        ''' <summary>
        ''' ValidateData checks only the device state and the station here and ignores Data, whereas
        ''' the OPOS method also reports whether the printer can print that data, escape sequences
        ''' included.
        ''' </summary>
        Public Function ValidateData(ByVal Station As Integer, ByVal Data As String) As Integer
            If CheckReady() <> OPOS_SUCCESS Then Return ResultCode
            If Not ValidStation(Station) Then Return Result(OPOS_E_ILLEGAL)
            Return Result(OPOS_SUCCESS)
        End Function

        Public Function PrintNormal(ByVal Station As Integer, ByVal Data As String) As Integer
            Return Output(Station, Data)
        End Function

        ''' <summary>
        ''' Height, Width, Alignment and TextPosition are ignored, and any Symbology is accepted,
        ''' whereas an OPOS printer rejects a symbology or layout it cannot print.
        ''' </summary>
        Public Function PrintBarCode(ByVal Station As Integer, ByVal Data As String, ByVal Symbology As Integer, ByVal Height As Integer,
                                     ByVal Width As Integer, ByVal Alignment As Integer, ByVal TextPosition As Integer) As Integer
            If String.IsNullOrEmpty(Data) Then Return Result(OPOS_E_ILLEGAL)
            Return Output(Station, "[barcode " & Symbology & "] " & Data)
        End Function

        Public Function PrintBitmap(ByVal Station As Integer, ByVal FileName As String, ByVal Width As Integer, ByVal Alignment As Integer) As Integer
            If Not System.IO.File.Exists(FileName) Then Return Result(OPOS_E_NOEXIST)
            Return Output(Station, "[bitmap] " & FileName)
        End Function

        ''' <summary>Loads bitmap BitmapNumber (1..20) for the station.</summary>
        Public Function SetBitmap(ByVal BitmapNumber As Integer, ByVal Station As Integer, ByVal FileName As String,
                                  ByVal Width As Integer, ByVal Alignment As Integer) As Integer
            If BitmapNumber < 1 OrElse BitmapNumber > 20 Then Return Result(OPOS_E_ILLEGAL)
            If Not System.IO.File.Exists(FileName) Then Return Result(OPOS_E_NOEXIST)
            Return Output(Station, "[set bitmap " & BitmapNumber & "] " & FileName)
        End Function

        ''' <summary>
        ''' Timeout is ignored and the call returns at once, whereas the OPOS method waits up to
        ''' Timeout milliseconds for a form to be inserted.
        ''' </summary>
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

        ''' <summary>Output is never held back, so there is nothing pending to drop.</summary>
        Public Function ClearOutput() As Integer
            If Not Claimed Then Return Result(OPOS_E_NOTCLAIMED)
            Return Result(OPOS_SUCCESS)
        End Function

        Protected Overrides Sub OnDeviceClosed()
            m_Inserting = False
            m_Removing = False
        End Sub
    End Class
End Namespace
