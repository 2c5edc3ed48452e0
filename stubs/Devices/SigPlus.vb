' Stand-in for the Topaz signature tablet control (SigPlus) that retCatapult20 creates from the wrapper
' assembly ocxw_sigplus (ActiveX driver), with no tablet attached: the setup calls are kept, the
' hot spots are registered, and since no pen ever touches it no hot spot is hit and no point is captured.
Option Strict Off
Option Explicit On

Imports DeviceStandIns

Namespace ocxw_sigplus
    Public Class VB6SigPlus
        Inherits DeviceControl

        ''' <summary>Pen touched the tablet (enabled by SetEventEnableMask).</summary>
        Public Event PenDown()

        Public Property TabletComPort As Integer
        Public Property TabletType As Integer
        Public Property TabletXStart As Integer
        Public Property TabletXStop As Integer
        Public Property TabletYStart As Integer
        Public Property TabletYStop As Integer
        Public Property TabletLogicalXSize As Integer
        Public Property TabletLogicalYSize As Integer
        Public Property TabletFilterPoints As Integer
        Public Property TabletTimingAdvance As Integer
        Public Property TabletBaudRate As Integer
        Public Property TabletResolution As Integer
        Public Property TabletLCDMode As Boolean
        ''' <summary>1 starts capturing (inking), 0 stops.</summary>
        Public Property TabletState As Integer
        Public Property LCDCaptureMode As Integer

        Public Function ClearTablet() As Integer
            Return 0
        End Function

        Public Function ClearSigWindow(ByVal Location As Integer) As Integer
            Return 0
        End Function

        Public Function LCDRefresh(ByVal Mode As Integer, ByVal XPos As Integer, ByVal YPos As Integer, ByVal XSize As Integer, ByVal YSize As Integer) As Integer
            Return 0
        End Function

        Public Function LCDSetTabletMap(ByVal LCDType As Integer, ByVal LCDXSize As Integer, ByVal LCDYSize As Integer, ByVal LCDXStart As Integer,
                                        ByVal LCDYStart As Integer, ByVal LCDXStop As Integer, ByVal LCDYStop As Integer) As Integer
            Return 0
        End Function

        Public Function LCDSetWindow(ByVal XPos As Integer, ByVal YPos As Integer, ByVal XSize As Integer, ByVal YSize As Integer) As Integer
            Return 0
        End Function

        Public Function LCDWriteBitmap(ByVal Dest As Integer, ByVal Mode As Integer, ByVal XPos As Integer, ByVal YPos As Integer,
                                       ByVal XSize As Integer, ByVal YSize As Integer, ByVal Bitmap As Object) As Integer
            Return 0
        End Function

        Public Function SetSigWindow(ByVal Coords As Integer, ByVal XPos As Integer, ByVal YPos As Integer, ByVal XSize As Integer, ByVal YSize As Integer) As Integer
            Return 0
        End Function

        Public Function SetEventEnableMask(ByVal Mask As Integer) As Integer
            Return 0
        End Function

        Public Function KeyPadAddHotSpot(ByVal KeyCode As Integer, ByVal Coords As Integer, ByVal XPos As Integer, ByVal YPos As Integer,
                                         ByVal XSize As Integer, ByVal YSize As Integer) As Integer
            Return 0
        End Function

        Public Function KeyPadClearHotSpotList() As Integer
            Return 0
        End Function

        ''' <summary>Greater than 0 when the pen hit hot spot KeyCode since the last clear; no pen, no hit.</summary>
        Public Function KeyPadQueryHotSpot(ByVal KeyCode As Integer) As Integer
            Return 0
        End Function

        ''' <summary>Number of captured points; the pen never wrote, so none.</summary>
        Public Function GetOposTotalPoints() As Integer
            Return 0
        End Function

        ''' <summary>Fills PointArray with two characters (x, y) per captured point: none.</summary>
        Public Function GetOposPointArray(ByRef PointArray As String) As Integer
            PointArray = ""
            Return 0
        End Function
    End Class
End Namespace
