' Reads customer-display and serial-port settings for one device from the RETINI configuration
' into the control's shared state. p_GetCustDispConfig reads the device's ShortName, then branches
' on the configured interface type. For the serial interface it derives a port number and hands
' off to p_GetComConfig. That routine grows the tmCOM array when needed, loads the matching Comm
' control element once, and builds a port-settings string plus handshaking and DTR values. Both
' routines report failures through frmError.Warning instead of raising them.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports CodeArchitects.VB6Library
Imports System.Windows.Forms

Partial Public Class retCatapult20
	Inherits CodeArchitects.VB6Library.VB6UserControl
	
	''' <summary>
	''' Fills tmCOM(lCommPort) from the device's settings, reading each key as sPrefix followed by
	''' "|" and the setting name.
	''' </summary>
	Private Sub p_GetComConfig(ByVal sDevice As String, ByVal sPrefix As String, ByVal lCommPort As Integer)
        '
        '********************************************************************************************
        'Description:  Configure communication port
        '
        'Parameters: sDevice device name
        '            sPrefix variable name prefix
        '            lCommPort port
        '
        'Returns:
        '
        'Calls: p_LogMsg
        '
        '********************************************************************************************
        Dim lColons As Integer
        Dim sValue As String = ""
		
		Try 
			' Port 0 means no port, so tmCOM is left untouched.
			If lCommPort = 0 Then Exit Sub
			' Grows tmCOM to reach the requested index and resets only the new slots. For example,
			' if the upper bound is 2 and the port is 5, ReDim Preserve keeps entries 0–2 and the
			' loop clears entries 3, 4 and 5.
			If lCommPort > UBound6(tmCOM, 1) Then
				lColons = UBound6(tmCOM, 1)
				ReDim Preserve tmCOM(lCommPort)
				Do While lColons < lCommPort
					lColons = lColons + 1
					tmCOM(lColons).bPDQcommLoaded = False
					tmCOM(lColons).lCommPort = 0
					tmCOM(lColons).sPortSettings = ""
                    tmCOM(lColons).lInputDevType = 0
                    tmCOM(lColons).lHandshaking = 0
                    tmCOM(lColons).bDTRenable = False
                    tmCOM(lColons).bIsTxEmptyWarn = False
				Loop
			End If 
			
			' The flag makes sure the Comm element for this port is loaded at most once, even if
			' the port is configured again.
			If Not tmCOM(lCommPort).bPDQcommLoaded Then 
	'''11/5/2002 - added for Comm of type Array
				COMcontrolArrayLoad(Comm,lCommPort)
				tmCOM(lCommPort).bPDQcommLoaded = True
			End If 
			tmCOM(lCommPort).lCommPort = lCommPort
            ' Adding the separator turns each key into a form such as "z.com.port|s.baud".
            sPrefix &= "|"
            sValue = VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, sPrefix & "s.baud", True)
            tmCOM(lCommPort).sPortSettings = sValue
            sValue = VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, sPrefix & "s.parity", True)
			' Only the first letter of parity is kept. For example, baud "9600", parity "None",
			' data bits "8" and stop bits "1" build "9600,N,8,1".
			tmCOM(lCommPort).sPortSettings =   tmCOM(lCommPort).sPortSettings  & "," & VB.Left(sValue,1)
            sValue = VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, sPrefix & "s.data.bits", True)
			tmCOM(lCommPort).sPortSettings =   tmCOM(lCommPort).sPortSettings  & "," & sValue
            sValue = VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, sPrefix & "s.stop.bits", True)
			tmCOM(lCommPort).sPortSettings =   tmCOM(lCommPort).sPortSettings  & "," & sValue
            sValue = VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, sPrefix & "s.handshake", True)
            ' An unrecognised value is only logged, so lHandshaking keeps its earlier value, which
            ' is 0 for a freshly added slot.
            Select Case sValue
                Case "None"
                    tmCOM(lCommPort).lHandshaking = lib_3enum10.CommHandshaking.None
                Case "XON"
                    tmCOM(lCommPort).lHandshaking = lib_3enum10.CommHandshaking.XON
                Case "RTS"
                    tmCOM(lCommPort).lHandshaking = lib_3enum10.CommHandshaking.RTS
                Case "Both"
                    tmCOM(lCommPort).lHandshaking = lib_3enum10.CommHandshaking.Both
                Case "Triad"
                    tmCOM(lCommPort).lHandshaking = lib_3enum10.CommHandshaking.Triad
                Case "TriadRTS"
                    tmCOM(lCommPort).lHandshaking = lib_3enum10.CommHandshaking.TriadRTS
                Case Else
                    p_LogMsg("p_GetComConfig", sValue & ": unsupported value for s.handshake setting")
            End Select
            ' Under Option Strict Off the returned string is converted to Boolean implicitly. A
            ' value that cannot convert throws, and the Catch handles it.
            tmCOM(lCommPort).bDTRenable = VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, sPrefix & "b.DTRenable", True)


        Catch ex As Exception
            ' After an exception, the fields already assigned to tmCOM for this port stay as they
            ' are.
            frmError.Warning("retCatapult20.p_GetComConfig", Err.Number, "Oops!")
		End Try 
	End Sub
	
	''' <summary>
	''' Sets up tmCustDisp and the device flags, and calls p_GetComConfig when the interface is a
	''' serial port.
	''' </summary>
	Private Sub p_GetCustDispConfig(ByVal sDevice As String)
        '
        '********************************************************************************************
        'Description:  Configure customer display
        '
        'Parameters: sDevice device name
        ''
        'Returns:
        '
        'Calls: p_GetComConfig
        '       Others
        '
        '********************************************************************************************
        Dim sShortName As String
        Dim sValue As String = ""
		
        On Error GoTo CustDispwarn
        '  name the device
        sShortName = VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "ShortName", False)
        ' An empty ShortName means the device is not configured. The routine returns without
        ' setting tmCustDisp or the flags.
        If VB6Methods.Len6(sShortName) = 0 Then
            Exit Sub
        End If

		
		'  Customer Display Config
        sValue = VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "Interface", True)
        ' If no case matches, lIntType keeps its earlier value, but the routine still goes on to
        ' read the sequences and the full-screen setting.
        Select Case sValue
            Case VisualBasic6_Support.lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_INT_PAC()
                tmCustDisp.lIntType = lib_3enum10.InterfaceType.PAC

            Case VisualBasic6_Support.lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_INT_DAISY_CHAIN()
                tmCustDisp.lIntType = lib_3enum10.InterfaceType.DaisyChain


            Case VisualBasic6_Support.lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_INT_MULTIPLE_MONITOR()
                tmCustDisp.lIntType = lib_3enum10.InterfaceType.MultipleMonitor

            Case VisualBasic6_Support.lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_INT_COM()
                tmCustDisp.lIntType = lib_3enum10.InterfaceType.SerialPort
                ' Mid from position 4 drops the first three characters, so "COM3" gives 3 after
                ' implicit conversion. A non-numeric remainder raises an error that jumps to
                ' CustDispwarn.
                tmCustDisp.lPort = Mid(VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "z.com.port|s.com.port", True), 4)
                ' The serial settings are read under the same "z.com.port" section, so keys look
                ' like "z.com.port|s.baud". A port of 0 makes p_GetComConfig return immediately.
                p_GetComConfig(sDevice, "z.com.port", tmCustDisp.lPort)
            Case VisualBasic6_Support.lib_3enum10_clsRETINIconst_DefInstance.sgRETINI_INT_OPOS()
                tmCustDisp.lIntType = lib_3enum10.InterfaceType.OPOS
                tmCustDisp.sName = VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "z.opos|s.device.name", True)
                tmCustDisp.sOPOSdescription = "Customer display"
        End Select
        ' The raw begin and end sequence strings are passed through p_sGetCodedSequence before
        ' being stored.
        tmCustDisp.sBot = p_sGetCodedSequence(VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "s.bot", True))
        tmCustDisp.sEot = p_sGetCodedSequence(VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "s.eot", True))
        tmCustDisp.bFullScreen = VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.bCOMcbool(VisualBasic6_Support.lib_3libbase_clsRETINI_DefInstance.sRETINIgetVariable(sDevice, "b.full.screen", True))
        ' These flags are set only when every earlier read succeeded, because any error jumps past
        ' them to the handler.
        bmPacCustDisp = True
        bmNoDevices = False
        p_LogMsg("p_GetCustDispConfig", sShortName & ": Customer display configured")
		
        Exit Sub


CustDispwarn: 
		frmError.Warning("retCatapult20.p_GetCustDispConfig", Err.Number, "Oops!")
		' Resume clears the pending error and exits through the label, so the error is not passed
		' on to the caller.
		Resume CustDispExit
CustDispExit:
	End Sub


End Class
