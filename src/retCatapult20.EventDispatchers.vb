' Holds two bitmap helper structures and one event dispatcher class per control event, all nested
' in the retCatapult20 user control. Each dispatcher carries an event's arguments in a boxed
' Object array. EventHandler and the shared Raise pack the arguments in a fixed order and pass the
' array on. Afterwards they copy back the slots that match ByRef parameters. Dispatch unpacks the
' same slots, calls the single-control or indexed delegate depending on the sign of the index, and
' writes ByRef values back into the array so a handler's changes can reach the raiser. Within a
' dispatcher, the slot order must match in every member.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports CodeArchitects.VB6Library, CodeArchitects.VB6Library.Events, CodeArchitects.VB6Library.Extensions

Partial Public Class retCatapult20
    Inherits CodeArchitects.VB6Library.VB6UserControl


    Partial Friend Structure P_RGBQUAD_T
        Implements CodeArchitects.VB6Library.IVB6FileGetPut

        ''' <summary>
        ''' One palette entry of four bytes, declared blue, green, red, reserved; Write emits them
        ''' in this same order.
        ''' </summary>
        Public xRgbBlue As Byte
        Public xRgbGreen As Byte
        Public xRgbRed As Byte
        Public xRgbReserved As Byte

        ''' <summary>
        ''' Writes the entry as four single-byte FilePut6 calls in field order, so each quad takes
        ''' four consecutive bytes in the file. Reordering these calls changes the byte order of
        ''' every palette written through this structure.
        ''' </summary>
        Public Sub Write(ByVal fileNumber As Integer, ByVal recordNumber As Long, ByVal arrayIsDynamic As Boolean, ByVal stringIsFixedLength As Boolean) Implements CodeArchitects.VB6Library.IVB6FileGetPut.Write
            VB6FileMethods.FilePut6(fileNumber, xRgbBlue, -1L, False, False)
            VB6FileMethods.FilePut6(fileNumber, xRgbGreen, -1L, False, False)
            VB6FileMethods.FilePut6(fileNumber, xRgbRed, -1L, False, False)
            VB6FileMethods.FilePut6(fileNumber, xRgbReserved, -1L, False, False)
        End Sub
    End Structure


    ''' <summary>
    ''' The two array fields are reference types inside a value type, so plain assignment of one
    ''' instance to another leaves both sharing palette and pixel storage. Use Clone when the copy
    ''' will be modified.
    ''' </summary>
    Friend Structure P_MY_BITMAP_T
        Implements System.ICloneable

        Public oBMIH As P_BITMAPINFOHEADER_T
        Public oRGBquad() As P_RGBQUAD_T
        Public xPixels() As Byte
        Public lPaddedRowLen As Integer

        ''' <summary>
        ''' Assigning Me copies the header structure and lPaddedRowLen by value. The two array
        ''' fields are then reassigned through CloneArray6, so the copy is not left holding the
        ''' original's array references.
        ''' </summary>
        Public Function Clone() As P_MY_BITMAP_T
            Dim copy As P_MY_BITMAP_T = Me
            copy.oRGBquad = VB6Support.CloneArray6(Of P_RGBQUAD_T)(oRGBquad, False)
            copy.xPixels = VB6Support.CloneArray6(Of Byte)(xPixels, False)
            Return copy
        End Function

        ''' <summary>
        ''' Meets ICloneable by boxing the typed Clone result. Callers using the interface must cast
        ''' the result back to P_MY_BITMAP_T.
        ''' </summary>
        Private Function ICloneable_Clone() As Object Implements System.ICloneable.Clone
            Return Clone()
        End Function
    End Structure


    ''' <summary>
    ''' Carries the message and the handled flag. Both are ByRef end to end, so a handler can
    ''' rewrite the text or set bHandled, and the raiser reads the new values.
    ''' </summary>
    Public Class MagstripeErrorEventDispatcher : Inherits VB6EventDispatcherBase
        Overrides Sub Dispatch( _
            ByVal _handler As [Delegate], ByVal _index As Short _
            , ParamArray _args As Object())

Dim sMsg As String
Dim bHandled As Boolean
            ' Slot 0 is sMsg and slot 1 is bHandled. Because Option Strict is Off, a Nothing slot
            ' converts to Nothing for the string and to False for the Boolean.
            sMsg = CType(_args(0), String)
            bHandled = CType(_args(1), Boolean)
            ' A negative index, such as -1, calls the plain MagstripeErrorEventHandler for a lone
            ' control. Zero or above calls ArrayEventHandler with the index first. _index is ByVal
            ' here, so a handler changing its ByRef _index is not seen by the caller.
            If _index < 0 Then
                CType(_handler, MagstripeErrorEventHandler)(sMsg, bHandled)
            Else
                CType(_handler, ArrayEventHandler)(_index, sMsg, bHandled)
            End If
            
            ' Stores the possibly changed locals back into the caller's array; without these
            ' writes, handler edits to ByRef arguments would be dropped.
            _args(0) = sMsg
            _args(1) = bHandled
        End Sub

        ''' <summary>
        ''' Boxes the arguments in slot order and hands them to Interceptor. It then unboxes both
        ''' slots into the ByRef parameters, so values written back by Dispatch return to this
        ''' caller.
        ''' </summary>
        Overloads Sub EventHandler(ByRef sMsg As String, ByRef bHandled As Boolean)
            Dim args() = New Object() {sMsg, bHandled}

            Interceptor.DispatchEvent(args)

            sMsg = CType(args(0), String)
            bHandled = CType(args(1), Boolean)
        End Sub

        ''' <summary>
        ''' Makes the same round trip as EventHandler, but for an explicit sender and event name
        ''' through VB6Utils.DispatchEvent. For example, a bHandled passed in as False comes back
        ''' True if a handler set it and Dispatch stored it.
        ''' </summary>
        Overloads Shared Sub Raise(ByVal sender As CodeArchitects.VB6Library.IVB6Component, ByVal eventName As String, ByRef sMsg As String, ByRef bHandled As Boolean)
            Dim args() = New Object() {sMsg, bHandled}

            VB6Utils.DispatchEvent(sender, eventName, args)

            sMsg = CType(args(0), String)
            bHandled = CType(args(1), Boolean)
        End Sub

        ''' <summary>
        ''' Indexed form for controls in an array. Its parameters after _index must keep the slot
        ''' order that Dispatch uses.
        ''' </summary>
        Public Delegate Sub ArrayEventHandler(ByRef _index As Short, ByRef sMsg As String, ByRef bHandled As Boolean)
    End Class


    ''' <summary>
    ''' Three slots: routine name, error code as eretErrCode, and description. All three are ByRef
    ''' and are written back after the handler runs.
    ''' </summary>
    Public Class DoErrorEventDispatcher : Inherits VB6EventDispatcherBase
        Overrides Sub Dispatch( _
            ByVal _handler As [Delegate], ByVal _index As Short _
            , ParamArray _args As Object())

Dim sRoutine As String
Dim lErrCode As eretErrCode
Dim sErrDesc As String
            sRoutine = CType(_args(0), String)
            ' The code travels boxed in slot 1, and CType restores the enum type before the typed
            ' delegate is called.
            lErrCode = CType(_args(1), eretErrCode)
            sErrDesc = CType(_args(2), String)
            ' As in every dispatcher here, the sign of _index alone decides between the single and
            ' the indexed delegate.
            If _index < 0 Then
                CType(_handler, DoErrorEventHandler)(sRoutine, lErrCode, sErrDesc)
            Else
                CType(_handler, ArrayEventHandler)(_index, sRoutine, lErrCode, sErrDesc)
            End If
            
            ' All three slots are refreshed, so a handler may replace the code or the description,
            ' and the raiser sees the replacement.
            _args(0) = sRoutine
            _args(1) = lErrCode
            _args(2) = sErrDesc
        End Sub

        ''' <summary>
        ''' The array order (routine, code, description) must match the reads in Dispatch; swapping
        ''' two entries would misassign values or fail the casts.
        ''' </summary>
        Overloads Sub EventHandler(ByRef sRoutine As String, ByRef lErrCode As eretErrCode, ByRef sErrDesc As String)
            Dim args() = New Object() {sRoutine, lErrCode, sErrDesc}

            Interceptor.DispatchEvent(args)

            sRoutine = CType(args(0), String)
            lErrCode = CType(args(1), eretErrCode)
            sErrDesc = CType(args(2), String)
        End Sub

        ''' <summary>
        ''' Shared entry point for a given sender and event name. It copies all three slots back
        ''' into the caller's variables afterwards.
        ''' </summary>
        Overloads Shared Sub Raise(ByVal sender As CodeArchitects.VB6Library.IVB6Component, ByVal eventName As String, ByRef sRoutine As String, ByRef lErrCode As eretErrCode, ByRef sErrDesc As String)
            Dim args() = New Object() {sRoutine, lErrCode, sErrDesc}

            VB6Utils.DispatchEvent(sender, eventName, args)

            sRoutine = CType(args(0), String)
            lErrCode = CType(args(1), eretErrCode)
            sErrDesc = CType(args(2), String)
        End Sub

        Public Delegate Sub ArrayEventHandler(ByRef _index As Short, ByRef sRoutine As String, ByRef lErrCode As eretErrCode, ByRef sErrDesc As String)
    End Class


    ''' <summary>
    ''' Three track strings in slots 0 to 2. A handler may replace any of them, and all three are
    ''' copied back.
    ''' </summary>
    Public Class MagstripeTrackDataEventDispatcher : Inherits VB6EventDispatcherBase
        Overrides Sub Dispatch( _
            ByVal _handler As [Delegate], ByVal _index As Short _
            , ParamArray _args As Object())

Dim sTrack1 As String
Dim sTrack2 As String
Dim sTrack3 As String
            sTrack1 = CType(_args(0), String)
            sTrack2 = CType(_args(1), String)
            sTrack3 = CType(_args(2), String)
            ' Negative index means a single control; otherwise the handler receives the index
            ' followed by the three tracks.
            If _index < 0 Then
                CType(_handler, MagstripeTrackDataEventHandler)(sTrack1, sTrack2, sTrack3)
            Else
                CType(_handler, ArrayEventHandler)(_index, sTrack1, sTrack2, sTrack3)
            End If
            
            ' Written back in slot order so the raiser's ByRef variables pick up handler changes.
            _args(0) = sTrack1
            _args(1) = sTrack2
            _args(2) = sTrack3
        End Sub

        ''' <summary>
        ''' Packs, dispatches and unpacks the three tracks in the same order used by Dispatch.
        ''' </summary>
        Overloads Sub EventHandler(ByRef sTrack1 As String, ByRef sTrack2 As String, ByRef sTrack3 As String)
            Dim args() = New Object() {sTrack1, sTrack2, sTrack3}

            Interceptor.DispatchEvent(args)

            sTrack1 = CType(args(0), String)
            sTrack2 = CType(args(1), String)
            sTrack3 = CType(args(2), String)
        End Sub

        ''' <summary>
        ''' Static counterpart of EventHandler for a named sender and event; the three ByRef strings
        ''' are refreshed from the array after dispatch.
        ''' </summary>
        Overloads Shared Sub Raise(ByVal sender As CodeArchitects.VB6Library.IVB6Component, ByVal eventName As String, ByRef sTrack1 As String, ByRef sTrack2 As String, ByRef sTrack3 As String)
            Dim args() = New Object() {sTrack1, sTrack2, sTrack3}

            VB6Utils.DispatchEvent(sender, eventName, args)

            sTrack1 = CType(args(0), String)
            sTrack2 = CType(args(1), String)
            sTrack3 = CType(args(2), String)
        End Sub

        Public Delegate Sub ArrayEventHandler(ByRef _index As Short, ByRef sTrack1 As String, ByRef sTrack2 As String, ByRef sTrack3 As String)
    End Class


    ''' <summary>
    ''' Slot 0 is the device type as eretDevType and slot 1 is the device name; both are ByRef and
    ''' returned.
    ''' </summary>
    Public Class PrinterStalledEventDispatcher : Inherits VB6EventDispatcherBase
        Overrides Sub Dispatch( _
            ByVal _handler As [Delegate], ByVal _index As Short _
            , ParamArray _args As Object())

Dim lDevType As eretDevType
Dim sDevName As String
            ' The enum comes back from its boxed slot via CType before the handler call.
            lDevType = CType(_args(0), eretDevType)
            sDevName = CType(_args(1), String)
            If _index < 0 Then
                CType(_handler, PrinterStalledEventHandler)(lDevType, sDevName)
            Else
                CType(_handler, ArrayEventHandler)(_index, lDevType, sDevName)
            End If
            
            ' Refreshes both slots so changes made by a handler to the type or name reach the
            ' raiser.
            _args(0) = lDevType
            _args(1) = sDevName
        End Sub

        ''' <summary>
        ''' Round trip through Interceptor, copying both slots back into the ByRef arguments.
        ''' </summary>
        Overloads Sub EventHandler(ByRef lDevType As eretDevType, ByRef sDevName As String)
            Dim args() = New Object() {lDevType, sDevName}

            Interceptor.DispatchEvent(args)

            lDevType = CType(args(0), eretDevType)
            sDevName = CType(args(1), String)
        End Sub

        ''' <summary>
        ''' Same round trip for an explicit sender and event name.
        ''' </summary>
        Overloads Shared Sub Raise(ByVal sender As CodeArchitects.VB6Library.IVB6Component, ByVal eventName As String, ByRef lDevType As eretDevType, ByRef sDevName As String)
            Dim args() = New Object() {lDevType, sDevName}

            VB6Utils.DispatchEvent(sender, eventName, args)

            lDevType = CType(args(0), eretDevType)
            sDevName = CType(args(1), String)
        End Sub

        Public Delegate Sub ArrayEventHandler(ByRef _index As Short, ByRef lDevType As eretDevType, ByRef sDevName As String)
    End Class


    ''' <summary>
    ''' Slot 0 is the line text and slot 1 the subtotal text. Both are ByRef, so a handler can
    ''' rewrite either before the raiser continues.
    ''' </summary>
    Public Class DoCustDispWriteEventDispatcher : Inherits VB6EventDispatcherBase
        Overrides Sub Dispatch( _
            ByVal _handler As [Delegate], ByVal _index As Short _
            , ParamArray _args As Object())

Dim sLine As String
Dim sSubTotal As String
            sLine = CType(_args(0), String)
            sSubTotal = CType(_args(1), String)
            ' Picks the plain or the indexed delegate by the sign of _index.
            If _index < 0 Then
                CType(_handler, DoCustDispWriteEventHandler)(sLine, sSubTotal)
            Else
                CType(_handler, ArrayEventHandler)(_index, sLine, sSubTotal)
            End If
            
            ' Returns both possibly edited strings to the caller's array.
            _args(0) = sLine
            _args(1) = sSubTotal
        End Sub

        ''' <summary>
        ''' Packs line then subtotal; this order must match the reads in Dispatch.
        ''' </summary>
        Overloads Sub EventHandler(ByRef sLine As String, ByRef sSubTotal As String)
            Dim args() = New Object() {sLine, sSubTotal}

            Interceptor.DispatchEvent(args)

            sLine = CType(args(0), String)
            sSubTotal = CType(args(1), String)
        End Sub

        ''' <summary>
        ''' Static form that refreshes both ByRef strings after VB6Utils.DispatchEvent returns.
        ''' </summary>
        Overloads Shared Sub Raise(ByVal sender As CodeArchitects.VB6Library.IVB6Component, ByVal eventName As String, ByRef sLine As String, ByRef sSubTotal As String)
            Dim args() = New Object() {sLine, sSubTotal}

            VB6Utils.DispatchEvent(sender, eventName, args)

            sLine = CType(args(0), String)
            sSubTotal = CType(args(1), String)
        End Sub

        Public Delegate Sub ArrayEventHandler(ByRef _index As Short, ByRef sLine As String, ByRef sSubTotal As String)
    End Class


    ''' <summary>
    ''' Slot 0 is sValue and slot 1 is lOption. Both are ByRef and written back, so a value a
    ''' handler assigns to sValue returns to the raiser.
    ''' </summary>
    Public Class DoGetOptionSettingEventDispatcher : Inherits VB6EventDispatcherBase
        Overrides Sub Dispatch( _
            ByVal _handler As [Delegate], ByVal _index As Short _
            , ParamArray _args As Object())

Dim sValue As String
Dim lOption As lib_3enum10.egOPT88_E4W
            sValue = CType(_args(0), String)
            ' The option travels boxed and is converted back to lib_3enum10.egOPT88_E4W here.
            lOption = CType(_args(1), lib_3enum10.egOPT88_E4W)
            If _index < 0 Then
                CType(_handler, DoGetOptionSettingEventHandler)(sValue, lOption)
            Else
                CType(_handler, ArrayEventHandler)(_index, sValue, lOption)
            End If
            
            ' Writes both slots back; without this, a handler-supplied sValue would never leave
            ' Dispatch.
            _args(0) = sValue
            _args(1) = lOption
        End Sub

        ''' <summary>
        ''' Value first, option second, in both the array and the parameter list.
        ''' </summary>
        Overloads Sub EventHandler(ByRef sValue As String, ByRef lOption As lib_3enum10.egOPT88_E4W)
            Dim args() = New Object() {sValue, lOption}

            Interceptor.DispatchEvent(args)

            sValue = CType(args(0), String)
            lOption = CType(args(1), lib_3enum10.egOPT88_E4W)
        End Sub

        ''' <summary>
        ''' Static form; after dispatch both ByRef arguments are reread from the array.
        ''' </summary>
        Overloads Shared Sub Raise(ByVal sender As CodeArchitects.VB6Library.IVB6Component, ByVal eventName As String, ByRef sValue As String, ByRef lOption As lib_3enum10.egOPT88_E4W)
            Dim args() = New Object() {sValue, lOption}

            VB6Utils.DispatchEvent(sender, eventName, args)

            sValue = CType(args(0), String)
            lOption = CType(args(1), lib_3enum10.egOPT88_E4W)
        End Sub

        Public Delegate Sub ArrayEventHandler(ByRef _index As Short, ByRef sValue As String, ByRef lOption As lib_3enum10.egOPT88_E4W)
    End Class


    ''' <summary>
    ''' lStatus is ByVal everywhere, so only slot 1 (bHandled) makes the return trip. A handler's
    ''' change to its lStatus copy stays local.
    ''' </summary>
    Public Class HandheldStatusEventDispatcher : Inherits VB6EventDispatcherBase
        Overrides Sub Dispatch( _
            ByVal _handler As [Delegate], ByVal _index As Short _
            , ParamArray _args As Object())

Dim lStatus As egREThhStatusCodes
Dim bHandled As Boolean
            lStatus = CType(_args(0), egREThhStatusCodes)
            bHandled = CType(_args(1), Boolean)
            If _index < 0 Then
                CType(_handler, HandheldStatusEventHandler)(lStatus, bHandled)
            Else
                CType(_handler, ArrayEventHandler)(_index, lStatus, bHandled)
            End If
            
            ' Only bHandled is written back; slot 0 keeps the status that was raised.
            _args(1) = bHandled
        End Sub

        ''' <summary>
        ''' Reads back slot 1 only, matching the single ByRef parameter.
        ''' </summary>
        Overloads Sub EventHandler(ByVal lStatus As egREThhStatusCodes, ByRef bHandled As Boolean)
            Dim args() = New Object() {lStatus, bHandled}

            Interceptor.DispatchEvent(args)

            bHandled = CType(args(1), Boolean)
        End Sub

        ''' <summary>
        ''' Static form with the same rule: lStatus goes in, and only bHandled comes out.
        ''' </summary>
        Overloads Shared Sub Raise(ByVal sender As CodeArchitects.VB6Library.IVB6Component, ByVal eventName As String, ByVal lStatus As egREThhStatusCodes, ByRef bHandled As Boolean)
            Dim args() = New Object() {lStatus, bHandled}

            VB6Utils.DispatchEvent(sender, eventName, args)

            bHandled = CType(args(1), Boolean)
        End Sub

        ''' <summary>
        ''' lStatus is ByVal in the indexed delegate as well, so indexed handlers cannot return a
        ''' status either.
        ''' </summary>
        Public Delegate Sub ArrayEventHandler(ByRef _index As Short, ByVal lStatus As egREThhStatusCodes, ByRef bHandled As Boolean)
    End Class


    ''' <summary>
    ''' Slot 0 is the clear-to-send flag and slot 1 the message; both are ByRef and written back.
    ''' </summary>
    Public Class PinPadClearToSend2EventDispatcher : Inherits VB6EventDispatcherBase
        Overrides Sub Dispatch( _
            ByVal _handler As [Delegate], ByVal _index As Short _
            , ParamArray _args As Object())

Dim bClearToSend As Boolean
Dim sMessage As String
            bClearToSend = CType(_args(0), Boolean)
            sMessage = CType(_args(1), String)
            ' A negative index calls the single-control delegate; otherwise the indexed delegate
            ' gets the index first.
            If _index < 0 Then
                CType(_handler, PinPadClearToSend2EventHandler)(bClearToSend, sMessage)
            Else
                CType(_handler, ArrayEventHandler)(_index, bClearToSend, sMessage)
            End If
            
            ' Stores both values back so a handler's edits to the flag or message reach the
            ' raiser.
            _args(0) = bClearToSend
            _args(1) = sMessage
        End Sub

        ''' <summary>
        ''' Packs flag then message, dispatches, and unboxes both into the ByRef parameters.
        ''' </summary>
        Overloads Sub EventHandler(ByRef bClearToSend As Boolean, ByRef sMessage As String)
            Dim args() = New Object() {bClearToSend, sMessage}

            Interceptor.DispatchEvent(args)

            bClearToSend = CType(args(0), Boolean)
            sMessage = CType(args(1), String)
        End Sub

        ''' <summary>
        ''' Static form for a named sender and event, refreshing both ByRef arguments.
        ''' </summary>
        Overloads Shared Sub Raise(ByVal sender As CodeArchitects.VB6Library.IVB6Component, ByVal eventName As String, ByRef bClearToSend As Boolean, ByRef sMessage As String)
            Dim args() = New Object() {bClearToSend, sMessage}

            VB6Utils.DispatchEvent(sender, eventName, args)

            bClearToSend = CType(args(0), Boolean)
            sMessage = CType(args(1), String)
        End Sub

        Public Delegate Sub ArrayEventHandler(ByRef _index As Short, ByRef bClearToSend As Boolean, ByRef sMessage As String)
    End Class


    ''' <summary>
    ''' Both arguments are ByVal, so Dispatch writes nothing back, and neither EventHandler nor
    ''' Raise rereads the array.
    ''' </summary>
    Public Class PinPadDownloadEventEventDispatcher : Inherits VB6EventDispatcherBase
        Overrides Sub Dispatch( _
            ByVal _handler As [Delegate], ByVal _index As Short _
            , ParamArray _args As Object())

Dim bComplete As Boolean
Dim sMessage As String
            bComplete = CType(_args(0), Boolean)
            sMessage = CType(_args(1), String)
            ' The only work after unpacking is choosing the delegate by the sign of _index.
            If _index < 0 Then
                CType(_handler, PinPadDownloadEventEventHandler)(bComplete, sMessage)
            Else
                CType(_handler, ArrayEventHandler)(_index, bComplete, sMessage)
            End If
            
        End Sub

        ''' <summary>
        ''' Nothing is copied back after dispatch, because the caller's values cannot change.
        ''' </summary>
        Overloads Sub EventHandler( _
            ByVal bComplete As Boolean, ByVal sMessage As String)
            Dim args() = New Object() {bComplete, sMessage}

            Interceptor.DispatchEvent(args)

        End Sub

        ''' <summary>
        ''' Static form; its ByVal parameters leave the caller's variables untouched.
        ''' </summary>
        Overloads Shared Sub Raise(ByVal sender As CodeArchitects.VB6Library.IVB6Component, ByVal eventName As String, ByVal bComplete As Boolean, ByVal sMessage As String)
            Dim args() = New Object() {bComplete, sMessage}

            VB6Utils.DispatchEvent(sender, eventName, args)

        End Sub

        Public Delegate Sub ArrayEventHandler(ByRef _index As Short, ByVal bComplete As Boolean, ByVal sMessage As String)
    End Class


    ''' <summary>
    ''' Slot 0 is an Integer status and slot 1 a string value, both ByVal; no slot is written back.
    ''' </summary>
    Public Class PinPadInputFieldEventEventDispatcher : Inherits VB6EventDispatcherBase
        Overrides Sub Dispatch( _
            ByVal _handler As [Delegate], ByVal _index As Short _
            , ParamArray _args As Object())

Dim lStatus As Integer
Dim sValue As String
            lStatus = CType(_args(0), Integer)
            sValue = CType(_args(1), String)
            ' A negative index uses the single-control delegate, and zero or above uses
            ' ArrayEventHandler.
            If _index < 0 Then
                CType(_handler, PinPadInputFieldEventEventHandler)(lStatus, sValue)
            Else
                CType(_handler, ArrayEventHandler)(_index, lStatus, sValue)
            End If
            
        End Sub

        ''' <summary>
        ''' Boxes status and value for Interceptor; nothing is read back, since both are ByVal.
        ''' </summary>
        Overloads Sub EventHandler( _
            ByVal lStatus As Integer, ByVal sValue As String)
            Dim args() = New Object() {lStatus, sValue}

            Interceptor.DispatchEvent(args)

        End Sub

        ''' <summary>
        ''' Static form with no copy-back, for the same reason.
        ''' </summary>
        Overloads Shared Sub Raise(ByVal sender As CodeArchitects.VB6Library.IVB6Component, ByVal eventName As String, ByVal lStatus As Integer, ByVal sValue As String)
            Dim args() = New Object() {lStatus, sValue}

            VB6Utils.DispatchEvent(sender, eventName, args)

        End Sub

        Public Delegate Sub ArrayEventHandler(ByRef _index As Short, ByVal lStatus As Integer, ByVal sValue As String)
    End Class


    ''' <summary>
    ''' Five slots: current program and parameter levels, loaded program and parameter levels, then
    ''' bDoDownload in slot 4. All are ByRef and returned.
    ''' </summary>
    Public Class PinPadDownRevEventDispatcher : Inherits VB6EventDispatcherBase
        Overrides Sub Dispatch( _
            ByVal _handler As [Delegate], ByVal _index As Short _
            , ParamArray _args As Object())

Dim sCurrentProgramLevel As String
Dim sCurrentParameterLevel As String
Dim sLoadedProgramLevel As String
Dim sLoadedParameterLevel As String
Dim bDoDownload As Boolean
            sCurrentProgramLevel = CType(_args(0), String)
            sCurrentParameterLevel = CType(_args(1), String)
            sLoadedProgramLevel = CType(_args(2), String)
            sLoadedParameterLevel = CType(_args(3), String)
            ' bDoDownload is the last slot; inserting a new argument before it would shift this
            ' index and those in every other member.
            bDoDownload = CType(_args(4), Boolean)
            ' A negative index calls the single-control delegate with all five values; otherwise
            ' the index comes first.
            If _index < 0 Then
                CType(_handler, PinPadDownRevEventHandler)(sCurrentProgramLevel, sCurrentParameterLevel, sLoadedProgramLevel, sLoadedParameterLevel, bDoDownload)
            Else
                CType(_handler, ArrayEventHandler)(_index, sCurrentProgramLevel, sCurrentParameterLevel, sLoadedProgramLevel, sLoadedParameterLevel, bDoDownload)
            End If
            
            ' All five slots are refreshed so the raiser sees any handler change, including
            ' bDoDownload.
            _args(0) = sCurrentProgramLevel
            _args(1) = sCurrentParameterLevel
            _args(2) = sLoadedProgramLevel
            _args(3) = sLoadedParameterLevel
            _args(4) = bDoDownload
        End Sub

        ''' <summary>
        ''' Packs the five values in Dispatch's slot order and unboxes all five back after
        ''' Interceptor returns.
        ''' </summary>
        Overloads Sub EventHandler(ByRef sCurrentProgramLevel As String, ByRef sCurrentParameterLevel As String, ByRef sLoadedProgramLevel As String, ByRef sLoadedParameterLevel As String, ByRef bDoDownload As Boolean)
            Dim args() = New Object() {sCurrentProgramLevel, sCurrentParameterLevel, sLoadedProgramLevel, sLoadedParameterLevel, bDoDownload}

            Interceptor.DispatchEvent(args)

            sCurrentProgramLevel = CType(args(0), String)
            sCurrentParameterLevel = CType(args(1), String)
            sLoadedProgramLevel = CType(args(2), String)
            sLoadedParameterLevel = CType(args(3), String)
            bDoDownload = CType(args(4), Boolean)
        End Sub

        ''' <summary>
        ''' Static form; the five ByRef arguments are reread from the array after
        ''' VB6Utils.DispatchEvent.
        ''' </summary>
        Overloads Shared Sub Raise(ByVal sender As CodeArchitects.VB6Library.IVB6Component, ByVal eventName As String, ByRef sCurrentProgramLevel As String, ByRef sCurrentParameterLevel As String, ByRef sLoadedProgramLevel As String, ByRef sLoadedParameterLevel As String, ByRef bDoDownload As Boolean)
            Dim args() = New Object() {sCurrentProgramLevel, sCurrentParameterLevel, sLoadedProgramLevel, sLoadedParameterLevel, bDoDownload}

            VB6Utils.DispatchEvent(sender, eventName, args)

            sCurrentProgramLevel = CType(args(0), String)
            sCurrentParameterLevel = CType(args(1), String)
            sLoadedProgramLevel = CType(args(2), String)
            sLoadedParameterLevel = CType(args(3), String)
            bDoDownload = CType(args(4), Boolean)
        End Sub

        Public Delegate Sub ArrayEventHandler(ByRef _index As Short, ByRef sCurrentProgramLevel As String, ByRef sCurrentParameterLevel As String, ByRef sLoadedProgramLevel As String, ByRef sLoadedParameterLevel As String, ByRef bDoDownload As Boolean)
    End Class


    ''' <summary>
    ''' Four slots: data, unit of measure, gross/net text, and the in-motion flag. All are ByRef and
    ''' copied back.
    ''' </summary>
    Public Class ScaleReceived2EventDispatcher : Inherits VB6EventDispatcherBase
        Overrides Sub Dispatch( _
            ByVal _handler As [Delegate], ByVal _index As Short _
            , ParamArray _args As Object())

Dim sData As String
Dim sUOM As String
Dim ssGrossNet As String
Dim bInMotion As Boolean
            sData = CType(_args(0), String)
            sUOM = CType(_args(1), String)
            ssGrossNet = CType(_args(2), String)
            ' bInMotion is the only Boolean and sits in slot 3; a Nothing there converts to False
            ' under Option Strict Off.
            bInMotion = CType(_args(3), Boolean)
            If _index < 0 Then
                CType(_handler, ScaleReceived2EventHandler)(sData, sUOM, ssGrossNet, bInMotion)
            Else
                CType(_handler, ArrayEventHandler)(_index, sData, sUOM, ssGrossNet, bInMotion)
            End If
            
            ' Returns all four values so handler edits reach the raiser.
            _args(0) = sData
            _args(1) = sUOM
            _args(2) = ssGrossNet
            _args(3) = bInMotion
        End Sub

        ''' <summary>
        ''' Packs and unpacks the four arguments in the same order as Dispatch.
        ''' </summary>
        Overloads Sub EventHandler(ByRef sData As String, ByRef sUOM As String, ByRef ssGrossNet As String, ByRef bInMotion As Boolean)
            Dim args() = New Object() {sData, sUOM, ssGrossNet, bInMotion}

            Interceptor.DispatchEvent(args)

            sData = CType(args(0), String)
            sUOM = CType(args(1), String)
            ssGrossNet = CType(args(2), String)
            bInMotion = CType(args(3), Boolean)
        End Sub

        ''' <summary>
        ''' Static form that refreshes all four ByRef arguments after dispatch.
        ''' </summary>
        Overloads Shared Sub Raise(ByVal sender As CodeArchitects.VB6Library.IVB6Component, ByVal eventName As String, ByRef sData As String, ByRef sUOM As String, ByRef ssGrossNet As String, ByRef bInMotion As Boolean)
            Dim args() = New Object() {sData, sUOM, ssGrossNet, bInMotion}

            VB6Utils.DispatchEvent(sender, eventName, args)

            sData = CType(args(0), String)
            sUOM = CType(args(1), String)
            ssGrossNet = CType(args(2), String)
            bInMotion = CType(args(3), Boolean)
        End Sub

        Public Delegate Sub ArrayEventHandler(ByRef _index As Short, ByRef sData As String, ByRef sUOM As String, ByRef ssGrossNet As String, ByRef bInMotion As Boolean)
    End Class


    ''' <summary>
    ''' Only sBarcode (slot 0) is ByRef. qExpDate, sSerNum and sCpnID are ByVal, so slot 0 is the
    ''' only value written back and reread.
    ''' </summary>
    Public Class CpnFormatBarcodeEventDispatcher : Inherits VB6EventDispatcherBase
        Overrides Sub Dispatch( _
            ByVal _handler As [Delegate], ByVal _index As Short _
            , ParamArray _args As Object())

Dim sBarcode As String
Dim qExpDate As Integer
Dim sSerNum As String
Dim sCpnID As String
            sBarcode = CType(_args(0), String)
            qExpDate = CType(_args(1), Integer)
            sSerNum = CType(_args(2), String)
            sCpnID = CType(_args(3), String)
            ' A negative index calls the single-control delegate; otherwise the index is passed
            ' first.
            If _index < 0 Then
                CType(_handler, CpnFormatBarcodeEventHandler)(sBarcode, qExpDate, sSerNum, sCpnID)
            Else
                CType(_handler, ArrayEventHandler)(_index, sBarcode, qExpDate, sSerNum, sCpnID)
            End If
            
            ' Only the barcode returns; changes a handler makes to the other three stay in this
            ' method.
            _args(0) = sBarcode
        End Sub

        Overloads Sub EventHandler( _
            ByRef sBarcode As String, ByVal qExpDate As Integer, ByVal sSerNum As String, ByVal sCpnID As String)
            Dim args() = New Object() {sBarcode, qExpDate, sSerNum, sCpnID}

            Interceptor.DispatchEvent(args)

            ' Rereads slot 0 alone, matching the single ByRef parameter.
            sBarcode = CType(args(0), String)
        End Sub

        Overloads Shared Sub Raise(ByVal sender As CodeArchitects.VB6Library.IVB6Component, ByVal eventName As String, ByRef sBarcode As String, ByVal qExpDate As Integer, ByVal sSerNum As String, ByVal sCpnID As String)
            Dim args() = New Object() {sBarcode, qExpDate, sSerNum, sCpnID}

            VB6Utils.DispatchEvent(sender, eventName, args)

            ' Static form; only sBarcode is refreshed from the array.
            sBarcode = CType(args(0), String)
        End Sub

        Public Delegate Sub ArrayEventHandler(ByRef _index As Short, ByRef sBarcode As String, ByVal qExpDate As Integer, ByVal sSerNum As String, ByVal sCpnID As String)
    End Class


End Class
