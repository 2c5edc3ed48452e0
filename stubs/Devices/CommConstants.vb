' Stand-ins for the constants of the serial communication controls that src/ names: the MSComm
' control's type library (MSCommLib: HandshakeConstants and the CommEvent values comEv*) and the
' PDQComm control's (PdqcommLib: enumHandType, transfer dialog and protocol constants).
' retCatapult20.DeviceEventHandlers.vb reads the comEv* values unqualified while importing only CATEnumLib, so they
' are given there.
Option Strict Off
Option Explicit On

Namespace MSCommLib
    Public Enum HandshakeConstants
        comNone = 0
        comXOnXoff = 1
        comRTS = 2
        comRTSXOnXOff = 3
    End Enum
End Namespace

Namespace CATEnumLib
    ''' <summary>CommEvent values of the serial controls (events and errors).</summary>
    Public Module CommEventConstants
        Public Const comEvReceive As Short = 2
        Public Const comEvCTS As Short = 3
        Public Const comEvDSR As Short = 4
        Public Const comEventFrame As Short = 1004
        Public Const comEventOverrun As Short = 1006
        Public Const comEventRxOver As Short = 1008
    End Module
End Namespace

Namespace PdqcommLib
    ''' <summary>Handshaking of VB6PDQComm, same settings as MSComm's.</summary>
    Public Enum enumHandType
        pdqNone = 0
        pdqXOnXOff = 1
        pdqRTSCTS = 2
        pdqRTSCTSXOnXOff = 3
    End Enum

    ''' <summary>File transfer settings of VB6PDQComm (XferStatusDialog, XferProtocol).</summary>
    Public Module PdqcommCtlLib
        ''' <summary>No progress dialog during a transfer.</summary>
        Public Const pdqNoDialog As Integer = 0
        ''' <summary>Plain text file transfer: the file's bytes, ended by Ctrl-Z.</summary>
        Public Const pdqTextFile As Integer = 1
    End Module
End Namespace
