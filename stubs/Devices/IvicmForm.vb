' Stand-in for the form-based PIN pad control (IVI Checkmate forms, OPOS-like) that retCatapult20
' creates from the wrapper assembly ocxw_ivicmform (ActiveX driver), with no pad attached: forms are
' stored and shown, text and keypad prompts accepted; no key, keypad text or signature arrives.
Option Strict Off
Option Explicit On

Imports DeviceStandIns

Namespace ocxw_ivicmform
    ' Constant groups of the driver that retCatapult20.PinPadInitStrings.vb imports; none of their members is used.
    Public NotInheritable Class sc_PrinterAlignment
        Private Sub New()
        End Sub
    End Class

    Public NotInheritable Class sc_MicrJustification
        Private Sub New()
        End Sub
    End Class

    Public NotInheritable Class sc_MicrFontSelect
        Private Sub New()
        End Sub
    End Class

    Public Class VB6IVICMForm
        Inherits OposInputDevice

        Private Const DIO_KEYPAD_ENTRY As Integer = 7

        Private m_KeyPadBoardText As String = ""

        Public Event DirectIOEvent(ByVal EventNumber As Integer, ByRef pData As Integer, ByRef pString As String)
        Public Event StatusUpdateEvent(ByVal Data As Integer)

        Public Property FontTypeface As Integer
        Public Property KeyPadBoardPrompt1 As String = ""

        ''' <summary>Text typed on the keypad board in the last keypad entry.</summary>
        Public ReadOnly Property KeyPadBoardText As String
            Get
                Return m_KeyPadBoardText
            End Get
        End Property

        ''' <summary>Signature points of the last signature box; none captured.</summary>
        Public ReadOnly Property PointArray As String = ""

        ''' <summary>Downloads the form file FormName to the pad as number FormNumber.</summary>
        Public Function StoreFormOnDevice(ByVal FormNumber As Integer, ByVal FormName As String) As Integer
            If CheckReady() <> OPOS_SUCCESS Then Return ResultCode
            If String.IsNullOrEmpty(FormName) OrElse Not System.IO.File.Exists(FormName) Then Return Result(OPOS_E_NOEXIST)
            Return Result(OPOS_SUCCESS)
        End Function

        ''' <summary>Shows form FormNumber (named FormName) on the pad.</summary>
        Public Function DisplayFormOnDevice(ByVal FormNumber As Integer, ByVal FormName As String) As Integer
            If CheckReady() <> OPOS_SUCCESS Then Return ResultCode
            If String.IsNullOrEmpty(FormName) Then Return Result(OPOS_E_ILLEGAL)
            System.Diagnostics.Trace.WriteLine("PIN pad form " & FormNumber & ": " & FormName)
            Return Result(OPOS_SUCCESS)
        End Function

        Public Function DisplayText(ByVal Text As String, ByVal Attribute As Integer) As Integer
            If CheckReady() <> OPOS_SUCCESS Then Return ResultCode
            System.Diagnostics.Trace.WriteLine("PIN pad text: " & Text)
            Return Result(OPOS_SUCCESS)
        End Function

        ''' <summary>Command 7 starts a keypad entry with the format in Str; other commands are unknown.</summary>
        Public Function DirectIO(ByVal Command As Integer, ByRef Data As Integer, ByRef Str As String) As Integer
            If CheckReady() <> OPOS_SUCCESS Then Return ResultCode
            If Command <> DIO_KEYPAD_ENTRY Then Return Result(OPOS_E_ILLEGAL)
            m_KeyPadBoardText = ""
            Return Result(OPOS_SUCCESS)
        End Function

        Public Function QueryKeyPadBoardText() As String
            Return m_KeyPadBoardText
        End Function

        ''' <summary>0 when the signature box holds a signature; nothing was signed, so a failure.</summary>
        Public Function QuerySignatureBoxData() As Integer
            If CheckReady() <> OPOS_SUCCESS Then Return ResultCode
            If PointArray.Length = 0 Then Return Result(OPOS_E_FAILURE)
            Return Result(OPOS_SUCCESS)
        End Function
    End Class
End Namespace
