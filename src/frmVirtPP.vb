' Simulates a card pin pad in a form, talking to the host object handed to MeShow. The host calls
' DataToPinpad with each message; the form acknowledges it, picks a handler from message
' characters 2 to 4 and answers through myCtl.DataFromPinpad. The cmdAuth button sends an
' authorization request built from the card picked in lstCard, the transaction type and the
' amounts. Card definitions are read once, in p_Init, from 3PinPad.csv in the data directory.
' MeShow must run before any message arrives, because it sets myCtl.
Option Strict Off
Option Explicit On

Imports System.Diagnostics.Debug
Imports CodeArchitects.VB6Library.VB6Methods

Partial Friend Class frmVirtPP
	Inherits Thermal.Utility.VB6Form2

    ''' <summary>
    ''' One card definition per "D" row of 3PinPad.csv; the fields take CSV segments 2 to 8 in
    ''' declaration order.
    ''' </summary>
    Friend Structure P_CARD_DEF_T
        Dim sCardDesc As String
        Dim sTransType As String
        Dim lTotalIdx As Integer
        Dim sExprDate As String
        Dim sTrack1 As String
        Dim sTrack2 As String
        Dim sTrack3 As String
    End Structure

    ''' <summary>
    ''' Set by p_Init, so MeShow loads the card file and fills the lists only on the first call.
    ''' </summary>
    Private bmInitialized As Boolean
    Private Const smMY_NAME As String = "V-PINPAD"
    ''' <summary>
    ''' Host link used for every reply; it stays Nothing until MeShow runs, and any call made before
    ''' then ends in the Catch warning of the calling method.
    ''' </summary>
    Private myCtl As retCatapult20
    ''' <summary>
    ''' Filled from index 1 upward, so element 0 is never a card and indexes line up with lmCardIdx.
    ''' </summary>
    Private omCardDefs() As P_CARD_DEF_T
    Private lmCardDefCnt As Integer
    ''' <summary>
    ''' One-based card selection; 0 means none, and every use checks it against 1..lmCardDefCnt
    ''' first.
    ''' </summary>
    Private lmCardIdx As Integer
    ''' <summary>
    ''' Drives the Online/Offline label in p_UpdateStatus; set by the "01." message and cleared by
    ''' "00.".
    ''' </summary>
    Private bmOnline As Boolean
    ''' <summary>
    ''' Text taken from a "000" result message and shown in lblMessage by p_UpdateStatus.
    ''' </summary>
    Private smMessage As String = ""

    'Control Characters
    Private Const lmCC_STX As Short = 2 'Start of transaction
    Private Const lmCC_ETX As Short = 3 'End of transaction
    Private Const lmCC_ACK As Short = 6 'Ack message
    Private Const lmCC_NAK As Short = 21 'Nak message
    Private Const lmCC_FS As Short = 28 'Field seperator

    ''' <summary>
    ''' Runs once before the type is first used, so the VB6 support library is ready before any form
    ''' is built.
    ''' </summary>
    Shared Sub New()
        VisualBasic6_Support.EnsureVB6LibraryInitialization()
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponents()
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> Protected Overrides Sub InitializeComponents()
        Me.ObjectIsInitializing = True
        InitializeComponent()
        Me.ObjectIsInitializing = False
    End Sub

    ''' <summary>
    ''' Keeps the host reference for all later replies, then sizes and shows the form.
    ''' </summary>
    Public Sub MeShow(ByRef ctl As Object)
        If Not (bmInitialized) Then
            p_Init()
        End If
        myCtl = ctl
        ' Restores the form size saved under the smMY_NAME key, the same key cmdSaveWindow_Click
        ' writes with.
        Call COMformSize(Me, lib_3enum10.egCOM_SCREEN_SIZE.egSCRN_SIZE_SM, smMY_NAME)
        p_UpdateStatus()
        Me.Show()
        Exit Sub
    ErrHand:
        frmError.Fatal("MeShow", Err.Number, "Problem showing form.")
        Resume L1
L1:
    End Sub
    ''' <summary>
    ''' Answers a "29." variable request for the selected card; unknown tags and an out-of-range
    ''' card get no reply.
    ''' </summary>
    Private Sub p_GetVariable(ByVal sData As String)
        Try
            'Must return 3 bytes and you need at least an epmty tag name
            If Len(sData) < 4 Then
                ' Shorter input cannot hold the framing characters plus a tag.
                Exit Sub
            End If
            'Extract the data element number
            sData = Mid(sData, 2, Len(sData) - 3)
            Select Case sData
                Case "29.10000402"
                    'Account name: the name field of track 1
                    If lmCardIdx < 1 Or lmCardIdx > lmCardDefCnt Then
                        Exit Sub
                    End If
                    ' The name is the second caret-separated field of track 1, e.g.
                    ' "B123^DOE/JOHN^2512" gives "DOE/JOHN"; appending "^^" makes index 1 exist
                    ' even when track 1 has no caret, giving "" instead of an error.
                    myCtl.DataFromPinpad("29.20000402" & Split(omCardDefs(lmCardIdx).sTrack1 & "^^", "^")(1))
                Case "29.10000406"
                    'Track 1 data
                    If lmCardIdx < 1 Or lmCardIdx > lmCardDefCnt Then
                        Exit Sub
                    End If
                    myCtl.DataFromPinpad("29.20000406" & omCardDefs(lmCardIdx).sTrack1)
                Case Else
                    'Do nothing
            End Select
        Catch ex As Exception
            frmError.Warning("frmVirtPP.p_GetVariable", Err.Number, "Oops!")
            Exit Sub
        End Try
    End Sub
    ''' <summary>
    ''' Handles "01.": marks the pad online, clears the entered total and confirms to the host.
    ''' </summary>
    Private Sub p_GoOnLine()
        Try
            bmOnline = True
            Call p_UpdateStatus()
            txtTotal.Text = ""
            myCtl.DataFromPinpad("01.00010001")
        Catch ex As Exception
            frmError.Warning("frmVirtPP.p_GoOnLine", Err.Number, "Oops!")
            Exit Sub
        End Try
    End Sub
    ''' <summary>
    ''' One-time setup: resets state, loads card definitions and fills both lists.
    ''' </summary>
    Private Sub p_Init()
        Dim sPath As String = ""
        Dim sFile As String = ""
        Dim sRow As String = ""
        Dim oFrom As lib_3libbase.StringParse

        'Remind myself that this form isn't visible
        Load6(Me)
        bmInitialized = True
        lmCardIdx = 0
        bmOnline = False
        smMessage = ""
        Me.lblTotal1.Caption = ""
        Me.lblTotal2.Caption = ""
        Me.lblTotal3.Caption = ""
        Me.lblStatus.BackColor = System.Drawing.Color.Yellow
        Me.lblStatus.Caption = "Offline"
        lstCard.Col = 0
        lstCard.ColWidth = lstCard.Width

        lstTransType.Col = 0
        lstTransType.ColWidth = lstTransType.Width
        'For standalone testing, you might want to change this path
        oFrom = New lib_3libbase.StringParse

        ' The card file lives in the data directory; if it is missing, lstCard stays empty and
        ' lmCardDefCnt stays 0, so cmdAuth never finds a valid card.
        sPath = VisualBasic6_Support.lib_3libbase_clsBaseINI_DefInstance.sINIsysGetDirectory(VisualBasic6_Support.lib_3enum10_clsINIconst_DefInstance.sgINIDIR_DATA(), False, False)
        sFile = VisualBasic6_Support.lib_3libbase_clsBaseFILE_DefInstance.sCOMfileAddPath(sPath, "3PinPad.csv", "\", False)

        If (VisualBasic6_Support.lib_3libbase_clsBaseFILE_DefInstance.bCOMfileExists(sFile)) Then
            lmCardDefCnt = 0
            Dim oFile As lib_3libbase.FileLineReader = New lib_3libbase.FileLineReader
            oFile.FileOpen(sFile)
            While Not oFile.bEOF
                sRow = oFile.sFileLineInput
                sRow = Trim(sRow)
                If Len(sRow) > 0 Then
                    oFrom.sFullStringCSV = sRow
                    ' Only rows whose first field is "D" (any case) are cards; other rows are
                    ' skipped.
                    Select Case UCase(oFrom.sGetSegment(1))
                        Case "D"
                            lmCardDefCnt = lmCardDefCnt + 1
                            ' Grows the array by one each card and keeps earlier entries, leaving
                            ' index 0 unused.
                            ReDim Preserve omCardDefs(lmCardDefCnt)
                            With omCardDefs(lmCardDefCnt)
                                .sCardDesc = oFrom.sGetSegment(2)
                                .sTransType = oFrom.sGetSegment(3)
                                .lTotalIdx = oFrom.lGetSegment(4)
                                .sExprDate = oFrom.sGetSegment(5)
                                .sTrack1 = oFrom.sGetSegment(6)
                                .sTrack2 = oFrom.sGetSegment(7)
                                .sTrack3 = oFrom.sGetSegment(8)
                            End With
                            ' Items are added in file order, so list item i is card i + 1, which
                            ' lstCard_SelChange relies on.
                            Me.lstCard.AddItem(omCardDefs(lmCardDefCnt).sCardDesc)
                    End Select
                End If
            End While
            oFile.FileClose()
            If lmCardDefCnt > 0 Then
                lstCard.ListIndex = 0
            End If
        End If

        ' These captions must match the Case strings in cmdAuth_Click exactly, or no type code is
        ' chosen.
        lstTransType.AddItem("Debit")
        lstTransType.AddItem("Credit")
        lstTransType.AddItem("EBT Cash")
        lstTransType.AddItem("EBT Food")
        lstTransType.AddItem("Gift")
        lstTransType.AddItem("Health")
        lstTransType.ListIndex = 0

        Call VisualBasic6_Support.lib_3libbase_ControlList_DefInstance.VCCOMlistBoxSetup(lstTransType)
        Call VisualBasic6_Support.lib_3libbase_ControlList_DefInstance.VCCOMlistBoxSetup(lstCard)

        bmInitialized = True
        Exit Sub
ErrHand:
        Call frmError.Fatal("Initialization", Err.Number, "Problem initializing form.")
        Resume L1
L1:
    End Sub

    ''' <summary>
    ''' Shows online state and the last result text; called after every change to bmOnline or
    ''' smMessage.
    ''' </summary>
    Private Sub p_UpdateStatus()
        Try
            If (bmOnline) Then
                Me.lblStatus.BackColor = System.Drawing.Color.Lime
                Me.lblStatus.Caption = "Online"
            Else
                Me.lblStatus.BackColor = System.Drawing.Color.Yellow
                Me.lblStatus.Caption = "Offline"
            End If
            Me.lblMessage.Caption = smMessage
        Catch ex As Exception
            frmError.Warning("frmVirtPP.p_UpdateStatus", Err.Number, "Oops!")
            Exit Sub
        End Try
    End Sub
    ''' <summary>
    ''' Entry point for host messages; the ACK goes out first, before any reply, because the host
    ''' waits for it.
    ''' </summary>
    Public Sub DataToPinpad(ByVal sData As String)
        Try
            'Acknowledges recipt of message from device.
            'The calling module waits for the acknolegement
            Call myCtl.DataFromPinpad(Chr(lmCC_ACK))
            ' Padding with spaces makes sure three characters exist even for very short messages,
            ' e.g. STX & "01.xx" gives "01.".
            Dim sTest As String = Mid(sData & Space(4), 2, 3)
            Select Case sTest
                Case "00."
                    'This can only happen if we are at the end of a transaction
                    'and need to continue...
                    'Just go back to waiting
                    bmOnline = False
                    smMessage = ""
                    p_UpdateStatus()
                Case "01."
                    p_GoOnLine()
                Case "07."
                    'Prepare for sales
                    myCtl.DataFromPinpad("07." & "BRIRONIX" & _
                        Chr(lmCC_FS) & "Virtual PinPad" & _
                        Chr(lmCC_FS) & "40001615" & _
                        Chr(lmCC_FS) & "9999" & _
                        Chr(lmCC_FS) & "9999" & _
                        Chr(lmCC_FS) & "0000" & _
                        Chr(lmCC_FS) & "0308" & _
                        Chr(lmCC_FS) & "1102" & _
                        Chr(lmCC_FS) & "0001" & _
                        Chr(lmCC_FS) & "0001" & _
                        Chr(lmCC_FS) & "0001")
                    Exit Sub
                Case "09."
                    Exit Sub
                Case "11."
                    'Status request: idle, nothing pending
                    myCtl.DataFromPinpad("11.00")
                Case "13."
                    'Totals that match the results we are giving the user
                    Dim oFrom As New lib_3libbase.StringParse
                    oFrom.sSeparator = Chr(lmCC_FS)
                    Debug.WriteLine(Mid(sData, 5, Len(sData) - 6))
                    ' Skips the first four characters (lead character and "13.") and the last two,
                    ' leaving FS-separated totals.
                    oFrom.sFullString = Mid(sData, 5, Len(sData) - 6)
                    ' Totals arrive in cents, e.g. segment "1234" shows as 12.34; the format keeps
                    ' at least two decimals.
                    lblTotal1.Caption = Format6((VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.cCOMccur(oFrom.lGetSegment(1)) / 100), "#####0.00##")
                    lblTotal2.Caption = Format6((VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.cCOMccur(oFrom.lGetSegment(2)) / 100), "#####0.00##")
                    lblTotal3.Caption = Format6((VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.cCOMccur(oFrom.lGetSegment(3)) / 100), "#####0.00##")
                    oFrom = Nothing
                    Exit Sub
                Case "14."
                    'EMV reconcile's
                    Exit Sub
                Case "60."
                    'Are we within the print window? 2-80
                    myCtl.DataFromPinpad("60.2")
                Case "15."
                    Exit Sub
                Case "28."
                    'Requests a hardware variable
                    myCtl.DataFromPinpad("28.20000104") 'Outside a sub accessing ctl
                    Exit Sub
                Case "29."
                    p_GetVariable(sData)
                    Exit Sub
                Case "000"
                    'Postive result of last operation, sometimes has text
                    smMessage = Mid(sData, 30, Len(sData) - 32)
                    p_UpdateStatus()
                    Exit Sub
                Case Else
                    Debug.WriteLine(sData)
            End Select
        Catch ex As Exception
            frmError.Warning("frmVirtPP.DataToPinpad", Err.Number, "Oops!")
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Sends a "50." authorization request for the selected card; with no valid card nothing is
    ''' sent.
    ''' </summary>
    Private Sub cmdAuth_Click() Handles cmdAuth.Click
        Dim sTotal As String = "" 'Transaction total
        Dim sCB As String = "" 'Cashback
        Dim sXactType As String = ""
        Dim sEMV As String = ""

        ' An index below 1 takes the empty first branch and, like an index past the end, sends
        ' nothing.
        If lmCardIdx < 1 Then
        ElseIf lmCardIdx > lmCardDefCnt Then
            Exit Sub
        Else
            ' Total priority: typed total, then the last total from a "13." message, then "100".
            If Len(txtTotal.Text) > 0 Then
                sTotal = txtTotal.Text
            Else
                sTotal = lblTotal1.Caption
            End If
            If Len(sTotal) = 0 Then
                sTotal = "100"
            End If

            ' Two decimals, then the point is removed so the amount goes out in cents, e.g. "12.5"
            ' becomes "12.50" and then "1250".
            sTotal = Format6(sTotal, "#.00")
            VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.COMstringGSub(".", "", sTotal)
            sCB = "0,00"
            If Len(txtCashback.Text) > 0 Then
                sCB = txtCashback.Text
            End If
            sCB = Format6(sCB, "#.00")
            VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.COMstringGSub(".", "", sCB)


            ' Picks the type code and EMV field; for Debit and EBT Cash the cashback is added into
            ' the sent total, e.g. 1250 + 500 gives "1750", while the other types send the total
            ' without it.
            Select Case Me.lstTransType.Text
                Case "Debit"
                    sXactType = "01"
                    sEMV = "1@" & vbCr & _
                        "1201FB65CB24D2A7D8CFFFFFABABAB0013000487"
                    sTotal = VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.sCOMcstr(CStr(VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(sTotal) + _
                        VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(sCB)))
                Case "Credit"
                    sXactType = "02"
                    sEMV = "1@"
                Case "EBT Cash"
                    sXactType = "02"
                    sEMV = "1@" & vbCr & _
                        "1201FB65CB24D2A7D8CFFFFFABABAB0013000487"
                    sTotal = VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.sCOMcstr(CStr(VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(sTotal) + _
                        VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.lCOMclng(sCB)))
                Case "EBT Food"
                    sXactType = "04"
                    sEMV = "1@" & vbCr & _
                        "1201FB65CB24D2A7D8CFFFFFABABAB0013000487"
                Case "Gift"
                    sXactType = "07"
                    sEMV = "1@"
                Case "Health"
                    sXactType = "08"
                    sEMV = "1@"
            End Select

            ' Fixed filler and fields, then track 2 of the selected card, then EMV data and total,
            ' each closed by a field separator.
            myCtl.DataFromPinpad("50.1234567890123456789012345678901234567890" & _
                sXactType & "00000000100001@" & omCardDefs(lmCardIdx).sTrack2 & _
                Chr(lmCC_FS) & sEMV & _
                Chr(lmCC_FS) & sTotal & _
                Chr(lmCC_FS))
        End If
    End Sub

    ''' <summary>
    ''' Stores the current size under the key MeShow restores from.
    ''' </summary>
    Private Sub cmdSaveWindow_Click() Handles cmdSaveWindow.Click
        Call COMformSizeSave(Me, smMY_NAME)
    End Sub

    Private Sub lstCard_GotFocus() Handles lstCard.GotFocus
        Call VisualBasic6_Support.lib_3libbase_ControlList_DefInstance.VCCOMlistBoxGotFocus(lstCard)
    End Sub

    Private Sub lstCard_LostFocus() Handles lstCard.LostFocus
        Call VisualBasic6_Support.lib_3libbase_ControlList_DefInstance.VCCOMlistBoxLostFocus(lstCard)
    End Sub

    Private Sub lstCard_SelChange(ByRef ItemIndex As Integer) Handles lstCard.SelChange
        ' ItemIndex is zero-based and the card array starts at 1, so item 0 selects card 1; Auth
        ' is enabled only for an index that names a loaded card.
        lmCardIdx = ItemIndex + 1 'not base 0, and don't need the extra line
        cmdAuth.Enabled = lmCardIdx > 0 And lmCardIdx <= lmCardDefCnt
    End Sub

    Private Sub lstTransType_GotFocus() Handles lstTransType.GotFocus
        Call VisualBasic6_Support.lib_3libbase_ControlList_DefInstance.VCCOMlistBoxGotFocus(lstTransType)
    End Sub

    Private Sub lstTransType_LostFocus() Handles lstTransType.LostFocus
        Call VisualBasic6_Support.lib_3libbase_ControlList_DefInstance.VCCOMlistBoxLostFocus(lstTransType)
    End Sub
End Class
