Option Strict Off
Option Explicit On

Imports CodeArchitects.VB6Library
Imports CodeArchitects.VB6Library.Events
Imports ocxw_pttcp32

Partial Public Class retCatapult20
    Inherits CodeArchitects.VB6Library.VB6UserControl

#Region "Windows Form Designer generated code "
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(retCatapult20))
        Me.IVICMForm = New ocxw_ivicmform.VB6IVICMForm()
        Me.SigPlus1 = New ocxw_sigplus.VB6SigPlus()
        Me.MSComm_001 = New VB6MSComm()
        Me.tmrIbmEftPoll = New VB6Timer(Me.components)
        Me.pic = New VB6PictureBox()
        Me.tmrDoEvents = New VB6Timer(Me.components)
        Me.Comm_001 = New ocxw_pdqcom32.VB6PDQComm()
        Me.tmrQueueTimer = New VB6Timer(Me.components)
        Me.TcpCash2 = TcpFactory.CreateTcp()
        Me.TcpCash1 = TcpFactory.CreateTcp()
        Me.TCP = TcpFactory.CreateTcp()
        Me.OPOSCashDrawer_002 = New ocxw_oposcashdrawer.VB6OPOSCashDrawer()
        Me.OPOSCashDrawer_001 = New ocxw_oposcashdrawer.VB6OPOSCashDrawer()
        Me.OPOSMSR = New ocxw_oposmsr.VB6OPOSMSR()
        Me.OPOSPinPad = New ocxw_opospinpad.VB6OPOSPINPad()
        Me.imgOK = New VB6Image()
        Me.imgSign = New VB6Image()
        Me.imgClear = New VB6Image()
        Me.OPOSScale = New ocxw_oposscale.VB6OPOSScale()
        Me.OPOSMICR = New ocxw_oposmicr.VB6OPOSMICR()
        Me.OPOSCustDisp = New ocxw_oposlinedisplay.VB6OPOSLineDisplay()
        Me.OPOSBarcode = New ocxw_oposscanner.VB6OPOSScanner()
        Me.OPOSPrinter = New ocxw_oposposprinter.VB6OPOSPOSPrinter()
        CType(Me.IVICMForm, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SigPlus1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pic, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Comm_001, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.OPOSCashDrawer_002, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.OPOSCashDrawer_001, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.OPOSMSR, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.OPOSPinPad, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.imgOK, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.imgSign, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.imgClear, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.OPOSScale, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.OPOSMICR, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.OPOSCustDisp, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.OPOSBarcode, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.OPOSPrinter, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'IVICMForm
        '
        Me.IVICMForm.Name = "IVICMForm"
        Me.IVICMForm.Location = New System.Drawing.Point(248, 160)
        Me.IVICMForm.OcxState = CType(resources.GetObject("IVICMForm.OcxState"), System.Windows.Forms.AxHost.State)
        '
        'SigPlus1
        '
        Me.SigPlus1.Name = "SigPlus1"
        Me.SigPlus1.Size = New System.Drawing.Size(65, 25)
        Me.SigPlus1.Location = New System.Drawing.Point(24, 168)
        Me.SigPlus1.TabIndex = 2
        Me.SigPlus1.OcxState = CType(resources.GetObject("SigPlus1.OcxState"), System.Windows.Forms.AxHost.State)
        '
        'MSComm_001
        '
        Me.MSComm_001.Name = "MSComm_001"
        Me.MSComm_001.ParentForm = Me
        Me.MSComm_001.Name6 = "MSComm_001"
        Me.MSComm_001.DTREnable = True
        Me.MSComm_001.Settings = "9600,N,8,1"
        '
        'tmrIbmEftPoll
        '
        Me.tmrIbmEftPoll.Name = "tmrIbmEftPoll"
        Me.tmrIbmEftPoll.ParentForm = Me
        Me.tmrIbmEftPoll.Name6 = "tmrIbmEftPoll"
        Me.tmrIbmEftPoll.Enabled = False
        Me.tmrIbmEftPoll.Interval = 0
        '
        'pic
        '
        Me.pic.Name = "pic"
        Me.pic.Size = New System.Drawing.Size(333, 100)
        Me.pic.Location = New System.Drawing.Point(8, 48)
        Me.pic.AutoRedraw = True
        Me.pic.BackColor = VB6Support.FromOleColor6(16777215)
        Me.pic.BorderStyle = VB6BorderStyleConstants.vbBSNone
        Me.pic.DrawWidth = 2
        Me.pic.TabIndex = 1
        Me.pic.Font = New System.Drawing.Font("Calibri", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pic.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.pic.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        '
        'tmrDoEvents
        '
        Me.tmrDoEvents.Name = "tmrDoEvents"
        Me.tmrDoEvents.ParentForm = Me
        Me.tmrDoEvents.Name6 = "tmrDoEvents"
        Me.tmrDoEvents.Enabled = False
        Me.tmrDoEvents.Interval = 0
        '
        'Comm_001
        '
        Me.Comm_001.Name = "Comm_001"
        Me.Comm_001.Size = New System.Drawing.Size(32, 32)
        Me.Comm_001.Location = New System.Drawing.Point(40, 8)
        Me.Comm_001.TabIndex = 0
        Me.Comm_001.TabStop = False
        Me.Comm_001.Visible = False
        Me.Comm_001.OcxState = CType(resources.GetObject("Comm_001.OcxState"), System.Windows.Forms.AxHost.State)
        '
        'tmrQueueTimer
        '
        Me.tmrQueueTimer.Name = "tmrQueueTimer"
        Me.tmrQueueTimer.ParentForm = Me
        Me.tmrQueueTimer.Name6 = "tmrQueueTimer"
        Me.tmrQueueTimer.Enabled = False
        Me.tmrQueueTimer.Interval = 0
        '
        'TcpCash2
        '
        Me.TcpCash2.Name = "TcpCash2"
        Me.TcpCash2.Location = New System.Drawing.Point(128, 304)
        Me.TcpCash2.LocalDotAddr = ""
        Me.TcpCash2.Font = New System.Drawing.Font("Calibri", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        '
        'TcpCash1
        '
        Me.TcpCash1.Name = "TcpCash1"
        Me.TcpCash1.Location = New System.Drawing.Point(96, 304)
        Me.TcpCash1.LocalDotAddr = ""
        Me.TcpCash1.Font = New System.Drawing.Font("Calibri", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        '
        'TCP
        '
        Me.TCP.Name = "TCP"
        Me.TCP.Location = New System.Drawing.Point(56, 304)
        Me.TCP.LocalDotAddr = ""
        Me.TCP.Font = New System.Drawing.Font("Calibri", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        '
        'OPOSCashDrawer_002
        '
        Me.OPOSCashDrawer_002.Name = "OPOSCashDrawer_002"
        Me.OPOSCashDrawer_002.Location = New System.Drawing.Point(304, 256)
        Me.OPOSCashDrawer_002.OcxState = CType(resources.GetObject("OPOSCashDrawer_002.OcxState"), System.Windows.Forms.AxHost.State)
        '
        'OPOSCashDrawer_001
        '
        Me.OPOSCashDrawer_001.Name = "OPOSCashDrawer_001"
        Me.OPOSCashDrawer_001.Location = New System.Drawing.Point(256, 264)
        Me.OPOSCashDrawer_001.OcxState = CType(resources.GetObject("OPOSCashDrawer_001.OcxState"), System.Windows.Forms.AxHost.State)
        '
        'OPOSMSR
        '
        Me.OPOSMSR.Name = "OPOSMSR"
        Me.OPOSMSR.Location = New System.Drawing.Point(272, OPOS_EPTR_JRN_CARTRIDGE_REMOVED)
        Me.OPOSMSR.OcxState = CType(resources.GetObject("OPOSMSR.OcxState"), System.Windows.Forms.AxHost.State)
        '
        'OPOSPinPad
        '
        Me.OPOSPinPad.Name = "OPOSPinPad"
        Me.OPOSPinPad.Location = New System.Drawing.Point(288, 160)
        Me.OPOSPinPad.OcxState = CType(resources.GetObject("OPOSPinPad.OcxState"), System.Windows.Forms.AxHost.State)
        '
        'imgOK
        '
        Me.imgOK.Name = "imgOK"
        Me.imgOK.Size = New System.Drawing.Size(21, 12)
        Me.imgOK.Location = New System.Drawing.Point(8, 256)
        Me.imgOK.Picture = CType(resources.GetObject("imgOK.Picture"), System.Drawing.Image)
        Me.imgOK.Font = New System.Drawing.Font("Calibri", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.imgOK.Stretch = False
        '
        'imgSign
        '
        Me.imgSign.Name = "imgSign"
        Me.imgSign.Size = New System.Drawing.Size(240, 45)
        Me.imgSign.Location = New System.Drawing.Point(8, OPOS_EPTR_JRN_CARTRIDGE_REMOVED)
        Me.imgSign.Visible = False
        Me.imgSign.Picture = CType(resources.GetObject("imgSign.Picture"), System.Drawing.Image)
        Me.imgSign.Font = New System.Drawing.Font("Calibri", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.imgSign.Stretch = False
        '
        'imgClear
        '
        Me.imgClear.Name = "imgClear"
        Me.imgClear.Size = New System.Drawing.Size(38, 11)
        Me.imgClear.Location = New System.Drawing.Point(40, 256)
        Me.imgClear.Picture = CType(resources.GetObject("imgClear.Picture"), System.Drawing.Image)
        Me.imgClear.Font = New System.Drawing.Font("Calibri", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.imgClear.Stretch = False
        '
        'OPOSScale
        '
        Me.OPOSScale.Name = "OPOSScale"
        Me.OPOSScale.Location = New System.Drawing.Point(104, 160)
        Me.OPOSScale.OcxState = CType(resources.GetObject("OPOSScale.OcxState"), System.Windows.Forms.AxHost.State)
        '
        'OPOSMICR
        '
        Me.OPOSMICR.Name = "OPOSMICR"
        Me.OPOSMICR.Location = New System.Drawing.Point(264, 8)
        Me.OPOSMICR.OcxState = CType(resources.GetObject("OPOSMICR.OcxState"), System.Windows.Forms.AxHost.State)
        '
        'OPOSCustDisp
        '
        Me.OPOSCustDisp.Name = "OPOSCustDisp"
        Me.OPOSCustDisp.Location = New System.Drawing.Point(152, 160)
        Me.OPOSCustDisp.OcxState = CType(resources.GetObject("OPOSCustDisp.OcxState"), System.Windows.Forms.AxHost.State)
        '
        'OPOSBarcode
        '
        Me.OPOSBarcode.Name = "OPOSBarcode"
        Me.OPOSBarcode.Location = New System.Drawing.Point(200, 160)
        Me.OPOSBarcode.OcxState = CType(resources.GetObject("OPOSBarcode.OcxState"), System.Windows.Forms.AxHost.State)
        '
        'OPOSPrinter
        '
        Me.OPOSPrinter.Name = "OPOSPrinter"
        Me.OPOSPrinter.Location = New System.Drawing.Point(320, 8)
        Me.OPOSPrinter.OcxState = CType(resources.GetObject("OPOSPrinter.OcxState"), System.Windows.Forms.AxHost.State)
        '
        'retCatapult20
        '
        Me.Name = "retCatapult20"
        Me.InvisibleAtRuntime = True
        Me.Picture = CType(resources.GetObject("$this.Picture"), System.Drawing.Image)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.ClientSize = New System.Drawing.Size(373, 380)
        Me.Controls.Add(IVICMForm)
        Me.Controls.Add(SigPlus1)
        Me.Controls.Add(pic)
        Me.Controls.Add(Comm_001)
        Me.Controls.Add(TcpCash2)
        Me.Controls.Add(TcpCash1)
        Me.Controls.Add(TCP)
        Me.Controls.Add(OPOSCashDrawer_002)
        Me.Controls.Add(OPOSCashDrawer_001)
        Me.Controls.Add(OPOSMSR)
        Me.Controls.Add(OPOSPinPad)
        Me.Controls.Add(imgOK)
        Me.Controls.Add(imgSign)
        Me.Controls.Add(imgClear)
        Me.Controls.Add(OPOSScale)
        Me.Controls.Add(OPOSMICR)
        Me.Controls.Add(OPOSCustDisp)
        Me.Controls.Add(OPOSBarcode)
        Me.Controls.Add(OPOSPrinter)
        CType(Me.IVICMForm, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SigPlus1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pic, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Comm_001, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.OPOSCashDrawer_002, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.OPOSCashDrawer_001, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.OPOSMSR, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.OPOSPinPad, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.imgOK, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.imgSign, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.imgClear, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.OPOSScale, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.OPOSMICR, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.OPOSCustDisp, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.OPOSBarcode, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.OPOSPrinter, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.PerformLayout()

    End Sub
#End Region

End Class
