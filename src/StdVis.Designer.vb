<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class StdVis
  Inherits System.Windows.Forms.Form

  Public MepId As Integer
  Public MepStr As String
  Public EvBypass As Boolean
  Private Const L_KEY_MULTIMEDIA As String = "YOUR_MULTIMEDIA_UNLOCK_KEY"
  Private Const VXMASK_SLCLICK As Integer = 65536
  Private Const VXMASK_SLDBLCLICK As Integer = 131072
  Private Const VXMASK_SLACLICK As Integer = 262144
  Private Const VXMASK_SLADBLCLICK As Integer = 524288
  Private Const VYMASK_SLMDOWN As Integer = 65536
  Private Const VYMASK_SLMMOVE As Integer = 131072
  Private Const VYMASK_SLMUP As Integer = 262144
  Private Const VYMASK_SLAMDOWN As Integer = 524288
  Private Const VYMASK_SLAMMOVE As Integer = 1048576
  Private Const VYMASK_SLAMUP As Integer = 2097152
  Private Const VZMASK_SLCHANGE As Integer = 65536
  Private Const VZMASK_SLIDE As Integer = 131072
  Private Const VZMASK_SLACHANGE As Integer = 262144
  Private Const VZMASK_SLAIDE As Integer = 524288
  Private ImaskGifDone As Integer
  Private IdataGifDone As Integer
  Private ImaskGifClick As Integer
  Private IdataGifClick As Integer
  Private ImaskGifMove As Integer
  Private IdataGifMove As Integer
  Private ImaskVu As Integer
  Private ImaskAlt As Integer
  Private IdataVu As Integer
  Private IdataAlt As Integer
  Private CamFaulting As Boolean
  Private camresult As Integer
  Private CamError As String
  Private LastCam As Integer
  Private DropReady As Boolean
  Private bitspix As Integer
  Private ipageof As Integer
  Private ipages As Integer
  Private DropActive As Boolean
  Private DropOngoing As Boolean
  Private DropVideo As Boolean
  Private DropWidth As Integer
  Private DropHeight As Integer
  Private DropBack() As Byte
  Private vartemp2 As Object
  Private vuname As String
  Private vustr As String
  Private vufile As String
  Private vuindex As Integer
  Private vutype As String
  Private vuresult As Integer
  Private flagger As Integer
  Private handler As Integer
  Private lefter As Integer
  Private topper As Integer
  Private VidTurned As Boolean
  Private multipage As Boolean
  Private VidSupport1 As Integer
  Private VidSupport2 As Integer
  Private logic3 As Boolean
  Private VuFocus As Boolean
  Private vureal As Double
  Private vul As Double
  Private vut As Double
  Private vuw As Double
  Private vuh As Double
  Private long1 As Integer
  Private long2 As Integer
  Private long3 As Integer
  Private long4 As Integer
  Private long5 As Integer
  Private long6 As Integer
  Private ObserveCount As Integer
  Private Opposer As Integer
  Private ShootIndex As Integer
  Private ShootDetect As Boolean
  Private DropShot As Boolean
  Private Picbuff() As Byte
  Private BufSize As Integer
  Private camcnt As Integer
  Private nNumCameras As Integer
  Private nCurrentCamera As Integer
  Private camus1 As String
  Private camus2 As String
  Private camut1 As Integer
  Private camut2 As Integer
  Private Const defHoffs As Short = 5
  Private Const defSperL As Double = 0.5
  Private Const defSperH As Double = 0.5
  Private Const defVperL As Double = 0.5
  Private Const defVperH As Double = 0.5
  Private Const defAggrVal As Short = 162
  Private Const Vstep As Short = 10
  Private Const Hstep As Short = 10
  Private Const Vdisc As Double = 0.02
  Private Const Hdisc As Double = 0.02
  Private Const Ltens As Short = 25
  Private Const Lwhite As Short = 2
  Private Const Hwhite As Short = 5
  Private Const defYstarA As Short = 4
  Private Const defYstarB As Short = 4
  Private Const defYstarC As Double = 0.9
  Private Const defYhigh As Short = 4
  Private Const defXstarA As Double = 0.05
  Private Const defXstarB As Double = 0.3
  Private Const defXstarC As Double = 0.5
  Private Const defXstarD As Double = 0.7
  Private Const defXstarE As Double = 0.9
  Private Const defXstarF As Double = 0.1
  Private Const defXstar As Double = 0.05
  Private Const defXwide As Short = 4
  Private Hoffs As Integer
  Private SperL As Double
  Private SperH As Double
  Private VperL As Double
  Private VperH As Double
  Private AggrVal As Integer
  Private Pointr As Integer
  Private Vert As Integer
  Private Horz As Integer
  Private Rpix As Integer
  Private Gpix As Integer
  Private Bpix As Integer
  Private Kpix As Integer
  Private Rsum As Integer
  Private Gsum As Integer
  Private Bsum As Integer
  Private MinSum As Integer
  Private Xwide As Integer
  Private Yhigh As Integer
  Private Xstar As Integer
  Private Ystar As Integer
  Private X1 As Integer
  Private y1 As Integer
  Private Width1 As Integer
  Private Height1 As Integer
  Private vKpix As Integer
  Private vYhigh As Integer
  Private vYstarA As Integer
  Private vYstarB As Integer
  Private vYstarC As Double
  Private vXwide As Integer
  Private vXstarA As Double
  Private vXstarB As Double
  Private vXstarC As Double
  Private vXstarD As Double
  Private vXstarE As Double
  Private vXstarF As Double
  Private rKpixA As Integer
  Private rKpixB As Integer
  Private rKpixC As Integer
  Private rKpixD As Integer
  Private rKpixE As Integer
  Private rKpixF As Integer
  Private Commanding As String
  Private dropfile As String
  Private OrFlag As Boolean
  Private Const VUMASK_CLICK As Integer = 1
  Private Const VUMASK_DBLCLICK As Integer = 2
  Private Const VUMASK_MDOWN As Integer = 4
  Private Const VUMASK_MMOVE As Integer = 8
  Private Const VUMASK_MUP As Integer = 16
  Private Const VUMASK_ANIMATE As Integer = 32
  Private Const VUMASK_PNOTIF As Integer = 64
  Private Const VUMASK_READY As Integer = 128
  Private Const VUMASK_PAINT As Integer = 256
  Private Const VUMASK_ZOOM As Integer = 512
  Private Const VUMASK_RESIZE As Integer = 1024
  Private Const VUMASK_SCROLL As Integer = 2048
  Private Const VUMASK_PANWIN As Integer = 4096
  Private Const VUMASK_RGNCHANGE As Integer = 8192
  Private Const VUMASK_RUBBER As Integer = 16384
  Private Const VUMASK_TWAIN As Integer = 32768
  Private Const VUMASK_UCLICK As Integer = 65536
  Private Const VUMASK_UDBLCLICK As Integer = 131072
  Private Const VUMASK_LCLICK As Integer = 262144
  Private Const VUMASK_LDBLCLICK As Integer = 524288
  Private Const VUMASK_LMDOWN As Integer = 1048576
  Private Const VUMASK_LMMOVE As Integer = 2097152
  Private Const VUMASK_LMUP As Integer = 4194304
  Private Const VUMASK_LITEM As Integer = 8388608
  Private Const VUMASK_LSCROLL As Integer = 16777216
  Private Const VUMASK_PROGRESS As Integer = 33554432
  Private Const VUMASK_UMDOWN As Integer = 67108864
  Private Const VUMASK_UMUP As Integer = 134217728
  Private Const VUMASK_UMMOVE As Integer = 268435456
  Private Const VUMASK_TWAINF As Integer = 536870912
  Private Const AppRetTimer As Short = 5
  Private Const AppRetMask As Integer = 16
  Private Const AppReqTimer As Short = 4
  Private Const AppReqMask As Integer = 8
  Private Const AppCmdTimer As Short = 3
  Private Const AppCmdMask As Integer = 4
  Private Const MaxTrix As Short = 5
  Private LastLoc As MouReport
  Private BarcFaulting As Boolean
  Private BarcError As String
  Private Barcresult As Short
  Private Barcing As Short
  Private LastBarc As Integer
  Private logical As Boolean
  Private altlogic As Boolean
  Private ScapOp As String
  Private ScapArea As Integer
  Private QueOwnerA As Byte
  Private QueOwnerB As Byte
  Private NotifPass As Integer
  Private NotifType As Integer
  Private NotifReady As Integer
  Private AnimEnable As Boolean
  Private PanWin As Integer
  Private PanFlag As Integer
  Private ProgPercent As Integer
  Private ZoomX As Integer
  Private ZoomY As Integer
  Private num1 As Integer
  Private num2 As Integer
  Private num3 As Integer
  Private num4 As Integer
  Private num5 As Integer
  Private num6 As Integer
  Private num7 As Integer
  Private num8 As Integer
  Private VuFaulting As Boolean
  Private VuError As String
  Private resulter As String
  Private zoomer As Integer
  Private centered As Boolean
  Private LastVu As Short
  Private sparelog As Boolean
  Private KeysDist As String
  Private TwainRoot As String
  Private TwainNext As Integer
  Private TwainPlaces As Short
  Private srcx As Double
  Private srcy As Double
  Private pichandle As Object
  Private TwainFiler As Boolean
  Private TwainFileName As String
  Private LowMouX As Double
  Private LowMouY As Double
  Private HiMouX As Double
  Private HiMouY As Double
  Private lpHit As System.Drawing.Point

  ' Managed in place of the user32 calls, which do not load under Mono.
  Private Function GetCursorPos(ByRef lpPoint As System.Drawing.Point) As Integer
    lpPoint = System.Windows.Forms.Cursor.Position
    Return 1
  End Function
  Private Function ScreenToClient(ByVal hwnd As Integer, ByRef lpPoint As System.Drawing.Point) As Integer
    lpPoint = System.Windows.Forms.Control.FromHandle(New IntPtr(hwnd)).PointToClient(lpPoint)
    Return 1
  End Function

  <System.Diagnostics.DebuggerNonUserCode()> _
  Public Sub New()
    InitializeComponent()
  End Sub

  'Form overrides dispose to clean up the component list.
  <System.Diagnostics.DebuggerNonUserCode()> _
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    Try
      If disposing AndAlso components IsNot Nothing Then
        components.Dispose()
      End If
    Finally
      MyBase.Dispose(disposing)
    End Try
  End Sub
  Friend WithEvents VU As AxLEADLib.AxLEAD
  Friend WithEvents VUALT As AxLEADLib.AxLEAD
  Friend WithEvents VLST As AxLEADImgListLib.AxLEADImgList
  Friend WithEvents VLSTALT As AxLEADImgListLib.AxLEADImgList

  'Required by the Windows Form Designer
  Private components As System.ComponentModel.IContainer

  ' NOTE: The following procedure is required by the Windows Form Designer
  ' It can be modified using the Windows Form Designer.  
  ' Do not modify it using the code editor.
  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(StdVis))
        Me.VU = New AxLEADLib.AxLEAD
        Me.VUALT = New AxLEADLib.AxLEAD
        Me.VLST = New AxLEADImgListLib.AxLEADImgList
        Me.VLSTALT = New AxLEADImgListLib.AxLEADImgList
        Me.TwainTimer = New System.Windows.Forms.Timer(Me.components)
        CType(Me.VU, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.VUALT, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.VLST, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.VLSTALT, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'VU
        '
        Me.VU.Location = New System.Drawing.Point(20, 20)
        Me.VU.Margin = New System.Windows.Forms.Padding(0)
        Me.VU.Name = "VU"
        Me.VU.OcxState = CType(resources.GetObject("VU.OcxState"), System.Windows.Forms.AxHost.State)
        Me.VU.TabIndex = 1
        Me.VU.Visible = False
        '
        'VUALT
        '
        Me.VUALT.Location = New System.Drawing.Point(20, 99)
        Me.VUALT.Name = "VUALT"
        Me.VUALT.OcxState = CType(resources.GetObject("VUALT.OcxState"), System.Windows.Forms.AxHost.State)
        Me.VUALT.TabIndex = 2
        Me.VUALT.Visible = False
        '
        'VLST
        '
        Me.VLST.Enabled = True
        Me.VLST.Location = New System.Drawing.Point(197, 20)
        Me.VLST.Name = "VLST"
        Me.VLST.OcxState = CType(resources.GetObject("VLST.OcxState"), System.Windows.Forms.AxHost.State)
        Me.VLST.Size = New System.Drawing.Size(83, 111)
        Me.VLST.TabIndex = 3
        Me.VLST.Visible = False
        '
        'VLSTALT
        '
        Me.VLSTALT.Enabled = True
        Me.VLSTALT.Location = New System.Drawing.Point(197, 149)
        Me.VLSTALT.Name = "VLSTALT"
        Me.VLSTALT.OcxState = CType(resources.GetObject("VLSTALT.OcxState"), System.Windows.Forms.AxHost.State)
        Me.VLSTALT.Size = New System.Drawing.Size(83, 112)
        Me.VLSTALT.TabIndex = 4
        Me.VLSTALT.Visible = False
        '
        'TwainTimer
        '
        '
        'StdVis
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(292, 273)
        Me.ControlBox = False
        Me.Controls.Add(Me.VLSTALT)
        Me.Controls.Add(Me.VLST)
        Me.Controls.Add(Me.VUALT)
        Me.Controls.Add(Me.VU)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "StdVis"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "StdVis"
        CType(Me.VU, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.VUALT, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.VLST, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.VLSTALT, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TwainTimer As System.Windows.Forms.Timer
End Class
