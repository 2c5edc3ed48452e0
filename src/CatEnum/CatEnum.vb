Option Explicit On

Namespace Global.CatEnum

    ''' <summary>
    ''' Device constants of the control's configuration readers (reached through "Imports CatEnum").
    ''' Interface numbers are those of lib_3enum10.InterfaceType; input device numbers are the device type codes.
    ''' </summary>
    Public Module CatEnumConst
        Public Const cgINT_NOT_CONFIGURED As Integer = 0
        Public Const cgINT_COM As Integer = 1
        Public Const cgINT_PAC As Integer = 3
        Public Const cgINT_OPOS As Integer = 4
        Public Const cgINT_WEDGE As Integer = 6
        Public Const cgINT_DAISY_CHAIN As Integer = 7
        Public Const cgINT_MULTIPLE_MONITOR As Integer = 10
        Public Const cgINT_MSCOM As Integer = 12

        Public Const cgINDEV_MAGSTRIPE As Integer = 7
        Public Const cgINDEV_HANDHELD As Integer = 9

        Public Const cgDEV_UNKNOWN As Integer = 0

        Public Const cgHANDSHAKE_NONE As Integer = 0
        Public Const cgHANDSHAKE_XON As Integer = 1
        Public Const cgHANDSHAKE_RTS As Integer = 2
        Public Const cgHANDSHAKE_BOTH As Integer = 3
        Public Const cgHANDSHAKE_TRIAD As Integer = 4
        Public Const cgHANDSHAKE_TRIAD_RTS As Integer = 5
    End Module

End Namespace
