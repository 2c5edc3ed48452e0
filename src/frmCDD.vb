Option Strict Off
Option Explicit On

Imports lib_3libbase

''' <summary>
''' The full-screen customer-facing display (CustDisp b.full.screen, licensed monitors only): the
''' receipt lines on the left, the subtotal under them, up to two image areas on the right and a
''' scrolling marquee along the bottom, placed by the modShareCDD layouts. What the marquee and
''' image areas show comes from four schemes (profiles): 0 while the POS is signed off, 1 while
''' signed on, 2 and 3 feed image areas one and two. Scheme entries of type "T" are marquee texts,
''' type "I" image files; each entry counts only inside its dates, hours and week days.
''' </summary>
Partial Friend Class frmCDD

    Private Const lmPROF_CNT As Integer = 4
    Private Const lmMARQUEE_STEP As Integer = 3

    Private bmLicensed As Boolean
    Private bmPosIsSignedOn As Boolean
    Private bmYouSaved As Boolean
    Private smCustDispMsg As String = ""
    Private smLastLine As String = ""
    Private smSubTotal As String = ""
    Private smYouSaved As String = ""
    Private omSchemes(lmPROF_CNT - 1) As CDD_SCHEME_T
    Private lmRotateSeconds As Integer = 10
    Private lmMarqueeIdx As Integer
    Private lmImageIdx(2) As Integer
    Private omLayout As CDD_LAYOUT_T

    Shared Sub New()
        VisualBasic6_Support.EnsureVB6LibraryInitialization()
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub InitializeComponents()
        Me.ObjectIsInitializing = True
        InitializeComponent()
        Me.ObjectIsInitializing = False
    End Sub

    ''' <summary>Set by the control from bMonitorLicensed; an unlicensed display stays hidden.</summary>
    Public Property bLicensed() As Boolean
        Get
            bLicensed = bmLicensed
        End Get
        Set(ByVal Value As Boolean)
            bmLicensed = Value
        End Set
    End Property

    Public Sub SetPosSignedOnStatus(ByVal bPosIsSignedOn As Boolean)
        Try
            If bmPosIsSignedOn <> bPosIsSignedOn Then
                bmPosIsSignedOn = bPosIsSignedOn
                lmMarqueeIdx = 0
                If Not bmPosIsSignedOn Then ClearReceipt()
                p_ShowMarquee()
            End If
        Catch ex As Exception
            frmError.Warning("frmCDD.SetPosSignedOnStatus", Err.Number, "Oops!")
        End Try
    End Sub

    ''' <summary>Scheme text (see CDDschemeParse) for profile lIdx 0..3; others are ignored.</summary>
    Public Sub SetCddProf(ByVal lIdx As Integer, ByVal sProf As String)
        Try
            If lIdx < 0 Or lIdx >= lmPROF_CNT Then Exit Sub
            omSchemes(lIdx) = New CDD_SCHEME_T
            omSchemes(lIdx).lMarqueeDelay = 30
            omSchemes(lIdx).lMarqueeScrollAmount = lmMARQUEE_STEP
            If Len(sProf) > 0 Then CDDschemeParse(omSchemes(lIdx), sProf)
        Catch ex As Exception
            frmError.Warning("frmCDD.SetCddProf", Err.Number, "Oops!")
        End Try
    End Sub

    ''' <summary>
    ''' The first number in sTimers is how many seconds each marquee text and image stays before
    ''' the next active one replaces it (10 when absent or not positive).
    ''' </summary>
    Public Sub SetCddTimers(ByVal sTimers As String)
        Dim oParse As New StringParse
        Try
            lmRotateSeconds = 10
            If Len(sTimers) > 0 Then
                oParse.sFullString = sTimers
                If Val(oParse.sGetSegment(1)) > 0 Then lmRotateSeconds = CInt(Val(oParse.sGetSegment(1)))
            End If
            tmrRotate.Interval = lmRotateSeconds * 1000
        Catch ex As Exception
            frmError.Warning("frmCDD.SetCddTimers", Err.Number, "Oops!")
        End Try
    End Sub

    ''' <summary>The marquee text used when the current profile has no active text entry.</summary>
    Public Sub SetCustDispMsg(ByVal sCustDispMsg As String)
        smCustDispMsg = sCustDispMsg
        p_ShowMarquee()
    End Sub

    ''' <summary>True shows receipt lines that tell the savings ("YOU SAVED ...") under the subtotal.</summary>
    Public Sub SetCddYouSaved(ByVal bCddYouSaved As Boolean)
        bmYouSaved = bCddYouSaved
        If Not bmYouSaved Then smYouSaved = ""
        p_ShowTotals()
    End Sub

    ''' <summary>
    ''' Places the window on the saved position (modShareCDD), else on the second monitor when
    ''' there is one, lays it out and shows it. bActivate False leaves the focus with the POS.
    ''' </summary>
    Public Sub MeShow(ByVal bActivate As Boolean)
        Dim oBounds As System.Drawing.Rectangle
        Dim lLayout As Integer
        Try
            If Not bmLicensed Then Exit Sub
            CDDinit()
            If System.Windows.Forms.Screen.AllScreens.Length > 1 Then
                oBounds = System.Windows.Forms.Screen.AllScreens(1).Bounds
            Else
                oBounds = System.Windows.Forms.Screen.PrimaryScreen.Bounds
            End If
            If lgCDDwidth > 0 And lgCDDheight > 0 And Not bgCDDisLocated Then
                oBounds = New System.Drawing.Rectangle(lgCDDleft, lgCDDtop, lgCDDwidth, lgCDDheight)
            End If
            lLayout = lgCDDlayout
            If lLayout < 1 Or lLayout > lgCDD_LAYOUT_CNT Then
                If oBounds.Height > 0 AndAlso oBounds.Width / oBounds.Height > 1.7 Then
                    lLayout = lgCDD_LAYOUT_xS1I_IDX
                ElseIf oBounds.Height > 0 AndAlso oBounds.Width / oBounds.Height > 1.5 Then
                    lLayout = lgCDD_LAYOUT_WS1I_IDX
                Else
                    lLayout = lgCDD_LAYOUT_FS2I_IDX
                End If
            End If
            omLayout = ogCDDLayouts(lLayout).Clone()
            CDDlayoutResize(omLayout, oBounds.Width, oBounds.Height)
            Me.Bounds = oBounds
            p_Layout()
            p_ShowMarquee()
            p_ShowImages()
            p_ShowTotals()
            tmrMarquee.Enabled = True
            tmrRotate.Interval = lmRotateSeconds * 1000
            tmrRotate.Enabled = True
            If Not Me.Visible Then Me.Show()
            If bActivate Then Me.Activate()
        Catch ex As Exception
            frmError.Warning("frmCDD.MeShow", Err.Number, "Oops!")
        End Try
    End Sub

    ''' <summary>
    ''' Adds one receipt line (the same line twice in a row is dropped unless bSkipDupCheck) and
    ''' shows sSubTotal when one is given.
    ''' </summary>
    Public Sub WriteCustDisp(ByVal sLine As String, ByVal sSubTotal As String, ByVal bSkipDupCheck As Boolean)
        Try
            If Len(sSubTotal) > 0 Then smSubTotal = sSubTotal
            If Len(sLine) > 0 And (bSkipDupCheck Or sLine <> smLastLine) Then
                smLastLine = sLine
                If Len(txtReceipt.Text) > 0 Then
                    txtReceipt.Text = txtReceipt.Text & vbCrLf & sLine
                Else
                    txtReceipt.Text = sLine
                End If
                txtReceipt.SelStart = Len(txtReceipt.Text)
                If bmYouSaved And InStr(UCase(sLine), "SAVED") > 0 Then smYouSaved = Trim(sLine)
            End If
            p_ShowTotals()
        Catch ex As Exception
            frmError.Warning("frmCDD.WriteCustDisp", Err.Number, "Oops!")
        End Try
    End Sub

    Public Sub ClearReceipt()
        txtReceipt.Text = ""
        smLastLine = ""
        smSubTotal = ""
        smYouSaved = ""
        p_ShowTotals()
    End Sub

    Private Sub p_Layout()
        With omLayout
            txtReceipt.SetBounds(.lReceiptLeft, .lReceiptTop, .lReceiptWidth, .lReceiptHeight)
            If .lReceiptFontSize > 0 Then txtReceipt.Font = New System.Drawing.Font(.sReceiptFontName, .lReceiptFontSize, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
            lblTotals.SetBounds(.lTotalsLeft, .lTotalsTop, .lTotalsWidth, .lTotalsHeight)
            If .lTotalsFontSize > 0 Then lblTotals.Font = New System.Drawing.Font(.sTotalsFontName, .lTotalsFontSize, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
            lblMarquee.SetBounds(.lMarqueeLeft, .lMarqueeTop, .lMarqueeWidth, .lMarqueeHeight)
            If .lMarqueeFontSize > 0 Then lblMarquee.Font = New System.Drawing.Font(.sMarqueeFontName, .lMarqueeFontSize, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
            picImage1.Visible = .lImageAreaCnt > 0
            If .lImageAreaCnt > 0 Then picImage1.SetBounds(.lImageLeft(1), .lImageTop(1), .lImageWidth(1), .lImageHeight(1))
            picImage2.Visible = .lImageAreaCnt > 1
            If .lImageAreaCnt > 1 Then picImage2.SetBounds(.lImageLeft(2), .lImageTop(2), .lImageWidth(2), .lImageHeight(2))
        End With
        lblMarquee.AutoSize = True
    End Sub

    Private Sub p_ShowTotals()
        Dim sText As String = ""
        If Len(smSubTotal) > 0 Then sText = "Subtotal: " & smSubTotal
        If bmYouSaved And Len(smYouSaved) > 0 Then sText = sText & vbCrLf & smYouSaved
        lblTotals.Caption = sText
    End Sub

    ''' <summary>The next active entry of sType in profile lProf after lStart, or 0 if none.</summary>
    Private Function p_lNextEntry(ByVal lProf As Integer, ByVal sType As String, ByVal lStart As Integer) As Integer
        Dim lIdx As Integer
        Dim lTry As Integer
        Dim lNow As Integer
        Dim qToday As Integer
        Dim bDay As Boolean
        p_lNextEntry = 0
        With omSchemes(lProf)
            If .lEntryCnt <= 0 Or .oEntries Is Nothing Then Exit Function
            qToday = lib_3libbase_clsBaseDATE_DefInstance.qDATEnow()
            lNow = CInt(Now.TimeOfDay.TotalSeconds)
            For lTry = 1 To .lEntryCnt
                lIdx = ((lStart + lTry - 1) Mod .lEntryCnt) + 1
                With .oEntries(lIdx)
                    If UCase(.sType) <> sType Or Len(.sValue) = 0 Then Continue For
                    If .qEffectiveDate > 0 And qToday < .qEffectiveDate Then Continue For
                    If .qExpirationDate > 0 And qToday > .qExpirationDate Then Continue For
                    If .lEndTime > .lStartTime And (lNow < .lStartTime Or lNow > .lEndTime) Then Continue For
                    Select Case Now.DayOfWeek
                        Case DayOfWeek.Monday : bDay = .bMonday
                        Case DayOfWeek.Tuesday : bDay = .bTueday
                        Case DayOfWeek.Wednesday : bDay = .bWednesday
                        Case DayOfWeek.Thursday : bDay = .bThursday
                        Case DayOfWeek.Friday : bDay = .bFriday
                        Case DayOfWeek.Saturday : bDay = .bSaturday
                        Case Else : bDay = .bSunday
                    End Select
                    'an entry with no day ticked runs every day
                    If Not (bDay Or Not (.bMonday Or .bTueday Or .bWednesday Or .bThursday Or .bFriday Or .bSaturday Or .bSunday)) Then Continue For
                End With
                p_lNextEntry = lIdx
                Exit Function
            Next lTry
        End With
    End Function

    Private Sub p_ShowMarquee()
        Dim lProf As Integer
        Try
            If bmPosIsSignedOn Then lProf = 1 Else lProf = 0
            lmMarqueeIdx = p_lNextEntry(lProf, "T", lmMarqueeIdx)
            If lmMarqueeIdx > 0 Then
                lblMarquee.Caption = omSchemes(lProf).oEntries(lmMarqueeIdx).sValue
            Else
                lblMarquee.Caption = smCustDispMsg
            End If
            lblMarquee.Location = New System.Drawing.Point(Me.ClientSize.Width, lblMarquee.Location.Y)
        Catch ex As Exception
            frmError.Warning("frmCDD.p_ShowMarquee", Err.Number, "Oops!")
        End Try
    End Sub

    Private Sub p_ShowImages()
        Dim lArea As Integer
        Dim oPic As System.Windows.Forms.PictureBox
        Dim sFile As String
        Try
            For lArea = 1 To 2
                If lArea = 1 Then oPic = picImage1 Else oPic = picImage2
                If Not oPic.Visible Then Continue For
                lmImageIdx(lArea) = p_lNextEntry(lArea + 1, "I", lmImageIdx(lArea))
                If lmImageIdx(lArea) = 0 Then Continue For
                sFile = omSchemes(lArea + 1).oEntries(lmImageIdx(lArea)).sValue
                If System.IO.File.Exists(sFile) Then
                    If Not oPic.Image Is Nothing Then oPic.Image.Dispose()
                    oPic.Image = System.Drawing.Image.FromFile(sFile)
                End If
            Next lArea
        Catch ex As Exception
            frmError.Warning("frmCDD.p_ShowImages", Err.Number, "Oops!")
        End Try
    End Sub

    Private Sub tmrMarquee_Timer() Handles tmrMarquee.Timer
        ' The text slides left (in pixels) and starts again from the right edge once it has gone.
        Dim lX As Integer = lblMarquee.Location.X - lmMARQUEE_STEP
        If lX + lblMarquee.Size.Width < 0 Then lX = Me.ClientSize.Width
        lblMarquee.Location = New System.Drawing.Point(lX, lblMarquee.Location.Y)
    End Sub

    Private Sub tmrRotate_Timer() Handles tmrRotate.Timer
        p_ShowMarquee()
        p_ShowImages()
    End Sub

End Class
