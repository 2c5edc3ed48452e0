Option Strict Off
Option Explicit On

Partial Class retCatapult20
    Inherits CodeArchitects.VB6Library.VB6UserControl

    ' **********************************************************************************
    '      Name: p_GetPacConfig
    ' **********************************************************************************
    Private Sub p_GetPacConfig(ByVal sDevice As String)
        Dim bIsPac As Boolean, sPort As String, sShortName As String
        On Error GoTo ERROR_HANDLER

        ' First determine if this device is handled by this module.
        sShortName = VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "ShortName", False)
        sPort = ""
        ' An empty ShortName means this module does not handle the device, so nothing is read
        ' or changed.
        If Len6(sShortName) Then
            ' Determine if the OPOS cash driver is the PAC.
            bIsPac = VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "b.is.pac", True)
            If bIsPac Then

                ' The NT version of the PAC was moothballed, at least until someone implements it.
                If (VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "b.win95.only", True)) Then
                    ' Unsupported OS
                    DoErrorEventDispatcher.Raise(Me, "DoError", Extender.Name & ".Enabled", eretErrCode.lgErrUnsupportedOS, "The PAC is not supported on WinNT")
                    ' Leaving here before any port is read keeps tmPAC unchanged and skips the
                    ' success log.
                    Exit Sub
                End If

                ' Try to retrieve the COM port configuration, as will be necessary
                '   to properly identify the various subsets of this band of the PAC.
                sPort = VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "z.com.port|s.com.port", True)
                If (Len6(sPort)) Then
                    ' If this is the case, then this board is the PAC, standard.
                    tmPAC.lDataPort = CInt(Mid$(sPort, 4))
                    ' The single-port path sets only the data port; lCmdPort keeps whatever
                    ' value it already had.
                    p_GetComConfig(sDevice, "z.com.port", tmPAC.lDataPort)
                Else
                    ' With no single port, separate data and command ports are read and parsed
                    ' the same way.
                    sPort = VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "z.data.port|s.com.port", True)
                    tmPAC.lDataPort = CInt(Mid$(sPort, 4))
                    p_GetComConfig(sDevice, "z.data.port", tmPAC.lDataPort)
                    sPort = VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "z.command.port|s.com.port", True)
                    tmPAC.lCmdPort = CInt(Mid$(sPort, 4))
                    p_GetComConfig(sDevice, "z.command.port", tmPAC.lCmdPort)
                End If

                ' This is logged only for PAC devices that passed the OS check.
                p_LogMsg("p_GetPacConfig", sShortName & ": Pac configured")

            End If
        End If
        Exit Sub

ERROR_HANDLER:
        frmError.Warning("retCatapult20.p_GetPacConfig", Err.Number, "Oops!")
        Resume ERROR_BAIL
ERROR_BAIL:
    End Sub

End Class
