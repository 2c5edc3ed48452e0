Option Strict Off
Option Explicit On

''' <summary>
''' Home of the enumerations that retCatapult20.SignaturePrintAndCustomerDisplay.vb reaches as VB6.Enums.X. A type or
''' namespace called VB6 would clash with the files that alias VB6 to the VB6 support library,
''' so the project maps the alias instead: &lt;Import Include="VB6 = RalmeVia.VB6Compat" /&gt;
''' (a file's own VB6 alias overrides the project one).
''' </summary>
Public NotInheritable Class VB6Compat
    Private Sub New()
    End Sub

    Public NotInheritable Class Enums
        Private Sub New()
        End Sub

        ''' <summary>tmRecPtr.lIntType: 4 is OPOS.</summary>
        Public Enum eRecPTRtypes
            rpOPOS = 4
        End Enum

        ''' <summary>tmScale.lIntType: 10 is the on-screen scale (frmScale).</summary>
        Public Enum ScaleDevice
            sdEMULATOR_HID = 10
        End Enum

        ''' <summary>tmSound.lIntType: 3 is the PAC bell.</summary>
        Public Enum SoundType
            soPAC = 3
        End Enum

        ''' <summary>
        ''' tmCustDisp.lIntType: 1 serial, 3 PAC, 4 OPOS, 7 daisy chain through the receipt
        ''' printer (TMU220), 10 on-screen (frmCDD / frmCustDisp); IS20 is set by no reader.
        ''' </summary>
        Public Enum eCustDispDevice
            cdRS232D = 1
            cdPAC = 3
            cdOPOS = 4
            cdTMU220 = 7
            cdCddFS = 10
            cdIS20 = 11
        End Enum

        ''' <summary>Queue interface of p_QueueAdd: 1 serial, 3 PAC.</summary>
        Public Enum eCommDevices
            cdDev_RS232 = 1
            cdDev_PAC = 3
        End Enum
    End Class
End Class
