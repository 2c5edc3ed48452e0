Option Explicit On

Namespace Global.lib_3enum10

    ''' <summary>Device section names and the Interface texts of the retail device configuration ([Devices] of 3setup.ini).</summary>
    Public Class clsRETINIconst
        ' Device sections. The last character of a numbered device is its slot.
        Public Shared ReadOnly Property sgRETINI_DEV_BARCODE1 As String = "Barcode1"
        ''' <summary>
        ''' The slot is read from the last character, so "Barcode1" and "Barcode2" must differ only
        ''' there; a device with ten or more slots would not fit this rule.
        ''' </summary>
        Public Shared ReadOnly Property sgRETINI_DEV_BARCODE2 As String = "Barcode2"
        Public Shared ReadOnly Property sgRETINI_DEV_CASH_DRAWER1 As String = "CashDrawer1"
        Public Shared ReadOnly Property sgRETINI_DEV_CASH_DRAWER2 As String = "CashDrawer2"
        Public Shared ReadOnly Property sgRETINI_DEV_MAGSTRIPE1 As String = "Magstripe1"
        ''' <summary>
        ''' The property name has no number, but the text ends in "1", so it still names slot 1
        ''' beside sgRETINI_DEV_SIGNATURE2.
        ''' </summary>
        Public Shared ReadOnly Property sgRETINI_DEV_SIGNATURE As String = "Signature1"
        Public Shared ReadOnly Property sgRETINI_DEV_SIGNATURE2 As String = "Signature2"
        ''' <summary>
        ''' This name and those after it end in a letter, so they are not numbered devices and carry
        ''' no slot.
        ''' </summary>
        Public Shared ReadOnly Property sgRETINI_DEV_CUST_DISP As String = "CustDisp"
        ''' <summary>
        ''' The device section and sgRETINI_INT_DEBIT_PAD share the text "DebitPad", so a match is
        ''' meaningful only once it is known whether the text is a section name or an Interface
        ''' value.
        ''' </summary>
        Public Shared ReadOnly Property sgRETINI_DEV_DEBIT_PAD As String = "DebitPad"
        Public Shared ReadOnly Property sgRETINI_DEV_RECPTR As String = "RecPtr"
        Public Shared ReadOnly Property sgRETINI_DEV_SLVPTR As String = "SlipPtr"
        Public Shared ReadOnly Property sgRETINI_DEV_CUSTOM As String = "Custom"
        Public Shared ReadOnly Property sgRETINI_DEV_HANDHELD As String = "Handheld"
        Public Shared ReadOnly Property sgRETINI_DEV_MICR As String = "Micr"
        Public Shared ReadOnly Property sgRETINI_DEV_SCALE As String = "Scale"
        Public Shared ReadOnly Property sgRETINI_DEV_SOUND As String = "Sound"
        Public Shared ReadOnly Property sgRETINI_DEV_CREDIT_AUTH As String = "CreditAuth"

        ' Interface texts (the "Interface" key of a device). Pairwise distinct.
        Public Shared ReadOnly Property sgRETINI_INT_COM As String = "COM"
        Public Shared ReadOnly Property sgRETINI_INT_LPT As String = "LPT"
        Public Shared ReadOnly Property sgRETINI_INT_PAC As String = "PAC"
        Public Shared ReadOnly Property sgRETINI_INT_OPOS As String = "OPOS"
        Public Shared ReadOnly Property sgRETINI_INT_USB As String = "USB"
        Public Shared ReadOnly Property sgRETINI_INT_WEDGE As String = "Wedge"
        Public Shared ReadOnly Property sgRETINI_INT_MSCOM As String = "MSCOM"
        Public Shared ReadOnly Property sgRETINI_INT_SPOOLER As String = "Spooler"
        Public Shared ReadOnly Property sgRETINI_INT_LASER_PRINTER As String = "LaserPrinter"
        ''' <summary>
        ''' The stored text is "TCPIP"; sInterfaceFromType returns it for 15, the InterfaceType
        ''' value named TCTIP.
        ''' </summary>
        Public Shared ReadOnly Property sgRETINI_INT_TCTIP As String = "TCPIP"
        Public Shared ReadOnly Property sgRETINI_INT_DEBIT_PAD As String = "DebitPad"
        Public Shared ReadOnly Property sgRETINI_INT_DAISY_CHAIN As String = "DaisyChain"
        Public Shared ReadOnly Property sgRETINI_INT_MULTIPLE_MONITOR As String = "MultipleMonitor"
        ''' <summary>
        ''' Beep and WAV have no case in sInterfaceFromType, so they reach callers only through
        ''' asAllInterfaces.
        ''' </summary>
        Public Shared ReadOnly Property sgRETINI_INT_BEEP As String = "Beep"
        Public Shared ReadOnly Property sgRETINI_INT_WAV As String = "WAV"

        ''' <summary>Every Interface text, for matching stored values without regard to case.</summary>
        Friend Shared ReadOnly Property asAllInterfaces() As String()
            Get
                ' The array holds all fifteen Interface texts in declaration order. It is built
                ' anew on each call, so a caller that changes it affects no other caller.
                Return New String() {sgRETINI_INT_COM, sgRETINI_INT_LPT, sgRETINI_INT_PAC, sgRETINI_INT_OPOS, sgRETINI_INT_USB,
                    sgRETINI_INT_WEDGE, sgRETINI_INT_MSCOM, sgRETINI_INT_SPOOLER, sgRETINI_INT_LASER_PRINTER, sgRETINI_INT_TCTIP,
                    sgRETINI_INT_DEBIT_PAD, sgRETINI_INT_DAISY_CHAIN, sgRETINI_INT_MULTIPLE_MONITOR, sgRETINI_INT_BEEP, sgRETINI_INT_WAV}
            End Get
        End Property

        ''' <summary>The Interface text of an InterfaceType number (1 COM, 2 LPT, 3 PAC, 4 OPOS, 5 USB, 6 wedge, 7 daisy chain,
        ''' 10 multiple monitor, 12 MSCOM, 13 spooler, 14 laser printer, 15 TCP/IP, 16 debit pad); "" for others.</summary>
        Friend Shared Function sInterfaceFromType(ByVal lType As Integer) As String
            ' The switch works on the raw number, not on InterfaceType. That enum has no members
            ' for 2, 12, 13 or 14, yet those numbers still get texts here.
            Select Case lType
                Case 1 : Return sgRETINI_INT_COM
                Case 2 : Return sgRETINI_INT_LPT
                ' InterfaceType gives 3 to PAC, PacBarcode and PacCashDrawer, so all three map to
                ' "PAC".
                Case 3 : Return sgRETINI_INT_PAC
                Case 4 : Return sgRETINI_INT_OPOS
                Case 5 : Return sgRETINI_INT_USB
                ' 6 is Keyboard_Renamed in InterfaceType; its text is "Wedge".
                Case 6 : Return sgRETINI_INT_WEDGE
                Case 7 : Return sgRETINI_INT_DAISY_CHAIN
                ' InterfaceType gives 10 to both MultipleMonitor and SerialMultipleMonitor, so
                ' both share this one text.
                Case 10 : Return sgRETINI_INT_MULTIPLE_MONITOR
                Case 12 : Return sgRETINI_INT_MSCOM
                Case 13 : Return sgRETINI_INT_SPOOLER
                Case 14 : Return sgRETINI_INT_LASER_PRINTER
                Case 15 : Return sgRETINI_INT_TCTIP
                Case 16 : Return sgRETINI_INT_DEBIT_PAD
            End Select
            ' Numbers with no case land here, for example 0 (None_Renamed), 8, 9, 11, 17 and any
            ' negative number.
            Return ""
        End Function
    End Class

End Namespace
