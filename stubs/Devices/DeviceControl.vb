' Shared base for the device stand-ins in this project. The ActiveX driver wrappers (ocxw_*) that the
' designer of retCatapult20 and frmVirtPP creates were controls with an OcxState and ISupportInitialize;
' this base gives every stand-in those, plus a way to raise its events on the UI thread.
Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports System.Threading

Namespace DeviceStandIns

    ''' <summary>A windowless device control: accepts OcxState (Nothing included) and raises events on the UI thread.</summary>
    Public MustInherit Class DeviceControl
        Inherits Control
        Implements ISupportInitialize

        Private ReadOnly m_Context As SynchronizationContext

        Protected Sub New()
            MyBase.New()
            m_Context = SynchronizationContext.Current
        End Sub

        ''' <summary>Persisted ActiveX state. The stand-ins keep no persisted state, so Nothing is fine.</summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public Property OcxState As AxHost.State

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

        ''' <summary>Runs the action later on the UI thread: through the nearest window handle (this control or
        ''' a parent), else the synchronization context captured at creation, else at once.</summary>
        Protected Sub Post(ByVal action As Action)
            Dim c As Control = Me
            Do While c IsNot Nothing AndAlso Not c.IsHandleCreated
                c = c.Parent
            Loop
            Try
                If c IsNot Nothing AndAlso Not c.IsDisposed Then
                    c.BeginInvoke(action)
                    Return
                End If
            Catch ex As InvalidOperationException
                ' The handle went away between the test and the call: use the context.
            End Try
            If m_Context IsNot Nothing Then
                m_Context.Post(Sub(state) action(), Nothing)
            Else
                action()
            End If
        End Sub
    End Class

    ''' <summary>The part every OPOS control shares (UPOS common properties and methods), for a device with
    ''' nothing attached: the calls succeed and the state the code reads back follows them.</summary>
    Public MustInherit Class OposDevice
        Inherits DeviceControl

        Protected Const OPOS_SUCCESS As Integer = 0
        Protected Const OPOS_E_CLOSED As Integer = 101
        Protected Const OPOS_E_NOTCLAIMED As Integer = 103
        Protected Const OPOS_E_DISABLED As Integer = 105
        Protected Const OPOS_E_ILLEGAL As Integer = 106
        Protected Const OPOS_E_NOEXIST As Integer = 109
        Protected Const OPOS_E_FAILURE As Integer = 111
        Protected Const OPOS_E_TIMEOUT As Integer = 112

        Private m_Open As Boolean
        Private m_Claimed As Boolean
        Private m_Enabled As Boolean
        Private m_ResultCode As Integer
        Private m_ResultCodeExtended As Integer

        ''' <summary>Result of the last call.</summary>
        Public ReadOnly Property ResultCode As Integer
            Get
                Return m_ResultCode
            End Get
        End Property

        Public ReadOnly Property ResultCodeExtended As Integer
            Get
                Return m_ResultCodeExtended
            End Get
        End Property

        ''' <summary>Records and returns the result of a call.</summary>
        Protected Function Result(ByVal code As Integer, Optional ByVal extended As Integer = 0) As Integer
            m_ResultCode = code
            m_ResultCodeExtended = extended
            Return code
        End Function

        ''' <summary>Opens the named device; a second Open without Close is illegal.</summary>
        Public Function Open(ByVal DeviceName As String) As Integer
            If m_Open Then Return Result(OPOS_E_ILLEGAL)
            m_Open = True
            Return Result(OPOS_SUCCESS)
        End Function

        Public Function Claim(ByVal Timeout As Integer) As Integer
            If Not m_Open Then Return Result(OPOS_E_CLOSED)
            m_Claimed = True
            Return Result(OPOS_SUCCESS)
        End Function

        Public Function ReleaseDevice() As Integer
            If Not m_Open Then Return Result(OPOS_E_CLOSED)
            If Not m_Claimed Then Return Result(OPOS_E_ILLEGAL)
            m_Enabled = False
            m_Claimed = False
            Return Result(OPOS_SUCCESS)
        End Function

        Public Function Close() As Integer
            If Not m_Open Then Return Result(OPOS_E_CLOSED)
            m_Enabled = False
            m_Claimed = False
            m_Open = False
            OnDeviceClosed()
            Return Result(OPOS_SUCCESS)
        End Function

        ''' <summary>Lets a device drop what it holds when closed.</summary>
        Protected Overridable Sub OnDeviceClosed()
        End Sub

        Public ReadOnly Property Claimed As Boolean
            Get
                Return m_Claimed
            End Get
        End Property

        ''' <summary>Only a claimed device can be enabled; otherwise ResultCode says why.</summary>
        Public Property DeviceEnabled As Boolean
            Get
                Return m_Enabled
            End Get
            Set(ByVal value As Boolean)
                If Not m_Open Then
                    Result(OPOS_E_CLOSED)
                ElseIf Not m_Claimed Then
                    Result(OPOS_E_NOTCLAIMED)
                Else
                    m_Enabled = value
                    Result(OPOS_SUCCESS)
                End If
            End Set
        End Property

        ''' <summary>0 when a method may run now (open, claimed, enabled), else the UPOS error, recorded.</summary>
        Protected Function CheckReady() As Integer
            If Not m_Open Then Return Result(OPOS_E_CLOSED)
            If Not m_Claimed Then Return Result(OPOS_E_NOTCLAIMED)
            If Not m_Enabled Then Return Result(OPOS_E_DISABLED)
            Return Result(OPOS_SUCCESS)
        End Function
    End Class

    ''' <summary>An OPOS input device: data events and the input queue. With nothing attached no data arrives,
    ''' so the events are only there for the handlers in src/.</summary>
    Public MustInherit Class OposInputDevice
        Inherits OposDevice

        Private m_DataEventEnabled As Boolean

        Public Event DataEvent(ByVal Status As Integer)
        Public Event ErrorEvent(ByVal ResultCode As Integer, ByVal ResultCodeExtended As Integer, ByVal ErrorLocus As Integer, ByRef pErrorResponse As Integer)

        Public Property DataEventEnabled As Boolean
            Get
                Return m_DataEventEnabled
            End Get
            Set(ByVal value As Boolean)
                m_DataEventEnabled = value
            End Set
        End Property

        ''' <summary>Drops any queued input.</summary>
        Public Overridable Function ClearInput() As Integer
            If Not Claimed Then Return Result(OPOS_E_NOTCLAIMED)
            Return Result(OPOS_SUCCESS)
        End Function
    End Class

End Namespace
