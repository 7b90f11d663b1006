Partial Class Fire
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Fire))
        Me.txtErrDescX = New System.Windows.Forms.TextBox()
        Me.txtCallX = New System.Windows.Forms.TextBox()
        Me.tmrAux4 = New System.Windows.Forms.Timer(Me.components)
        Me.Timer3 = New System.Windows.Forms.Timer(Me.components)
        Me.cmdMeth = New System.Windows.Forms.Button()
        Me.listStackX = New System.Windows.Forms.ListView()
        Me.Seq = New System.Windows.Forms.ColumnHeader()
        Me.Value = New System.Windows.Forms.ColumnHeader()
        Me.listSeekX = New System.Windows.Forms.ListView()
        Me.Seq2 = New System.Windows.Forms.ColumnHeader()
        Me.Value2 = New System.Windows.Forms.ColumnHeader()
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.dlgSetBinSave = New System.Windows.Forms.SaveFileDialog()
        Me.cmdDoing = New System.Windows.Forms.Button()
        Me.tmrAux3 = New System.Windows.Forms.Timer(Me.components)
        Me.cmdWhereX = New System.Windows.Forms.Button()
        Me.cmdVals = New System.Windows.Forms.Button()
        Me.txtVerbX = New System.Windows.Forms.TextBox()
        Me.tmrAux1 = New System.Windows.Forms.Timer(Me.components)
        Me.tmrAux2 = New System.Windows.Forms.Timer(Me.components)
        Me.txtPosX = New System.Windows.Forms.TextBox()
        Me.txtErrNumX = New System.Windows.Forms.TextBox()
        Me.txtErrTextX = New System.Windows.Forms.TextBox()
        Me.txtPumperX = New System.Windows.Forms.TextBox()
        Me.txtCore = New System.Windows.Forms.TextBox()
        Me.txtDoing = New System.Windows.Forms.TextBox()
        Me.txtOut1 = New System.Windows.Forms.TextBox()
        Me.txtOut2 = New System.Windows.Forms.TextBox()
        Me.tmrAux5 = New System.Windows.Forms.Timer(Me.components)
        Me.txtEvent = New System.Windows.Forms.TextBox()
        Me.cmdDo = New System.Windows.Forms.Button()
        Me.cmdExit = New System.Windows.Forms.Button()
        Me.lblStop = New System.Windows.Forms.Label()
        Me.lblError = New System.Windows.Forms.Label()
        Me.lblRunning = New System.Windows.Forms.Label()
        Me.MaqZip1 = New AxBWZipCompress303.AxMaqZip()
        Me.methPool = New AxTListProLibCtl.AxTList()
        Me.valPool = New AxTListProLibCtl.AxTList()
        Me.mepPool = New AxTListProLibCtl.AxTList()
        CType(Me.MaqZip1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.methPool, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.valPool, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.mepPool, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'txtErrDescX
        '
        Me.txtErrDescX.Location = New System.Drawing.Point(176, 295)
        Me.txtErrDescX.Multiline = True
        Me.txtErrDescX.Name = "txtErrDescX"
        Me.txtErrDescX.Size = New System.Drawing.Size(457, 49)
        Me.txtErrDescX.TabIndex = 60
        '
        'txtCallX
        '
        Me.txtCallX.Location = New System.Drawing.Point(176, 473)
        Me.txtCallX.Multiline = True
        Me.txtCallX.Name = "txtCallX"
        Me.txtCallX.Size = New System.Drawing.Size(457, 76)
        Me.txtCallX.TabIndex = 59
        '
        'cmdMeth
        '
        Me.cmdMeth.Location = New System.Drawing.Point(752, 426)
        Me.cmdMeth.Name = "cmdMeth"
        Me.cmdMeth.Size = New System.Drawing.Size(82, 25)
        Me.cmdMeth.TabIndex = 67
        Me.cmdMeth.Text = "Methods"
        Me.cmdMeth.UseVisualStyleBackColor = True
        '
        'listStackX
        '
        Me.listStackX.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.Seq, Me.Value})
        Me.listStackX.FullRowSelect = True
        Me.listStackX.Location = New System.Drawing.Point(176, 554)
        Me.listStackX.MultiSelect = False
        Me.listStackX.Name = "listStackX"
        Me.listStackX.Size = New System.Drawing.Size(457, 120)
        Me.listStackX.TabIndex = 57
        Me.listStackX.UseCompatibleStateImageBehavior = False
        Me.listStackX.View = System.Windows.Forms.View.Details
        '
        'Seq
        '
        Me.Seq.Text = "Seq"
        Me.Seq.Width = 56
        '
        'Value
        '
        Me.Value.Text = "Value"
        Me.Value.Width = 941
        '
        'listSeekX
        '
        Me.listSeekX.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.Seq2, Me.Value2})
        Me.listSeekX.FullRowSelect = True
        Me.listSeekX.Location = New System.Drawing.Point(176, 349)
        Me.listSeekX.MultiSelect = False
        Me.listSeekX.Name = "listSeekX"
        Me.listSeekX.Size = New System.Drawing.Size(457, 117)
        Me.listSeekX.TabIndex = 58
        Me.listSeekX.UseCompatibleStateImageBehavior = False
        Me.listSeekX.View = System.Windows.Forms.View.Details
        '
        'Seq2
        '
        Me.Seq2.Text = "Seq"
        Me.Seq2.Width = 55
        '
        'Value2
        '
        Me.Value2.Text = "Value"
        Me.Value2.Width = 941
        '
        'dlgSetBinSave
        '
        Me.dlgSetBinSave.DefaultExt = "tmp"
        Me.dlgSetBinSave.FileName = "All.tmp"
        Me.dlgSetBinSave.Filter = "Temp Files (*.tmp)|*.tmp"
        Me.dlgSetBinSave.InitialDirectory = "C:\"
        Me.dlgSetBinSave.Title = "Set Working Bin"
        '
        'cmdDoing
        '
        Me.cmdDoing.BackColor = System.Drawing.SystemColors.Control
        Me.cmdDoing.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdDoing.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdDoing.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdDoing.Location = New System.Drawing.Point(48, 513)
        Me.cmdDoing.Name = "cmdDoing"
        Me.cmdDoing.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdDoing.Size = New System.Drawing.Size(49, 33)
        Me.cmdDoing.TabIndex = 51
        Me.cmdDoing.Text = "Doing"
        Me.cmdDoing.UseVisualStyleBackColor = False
        '
        'cmdWhereX
        '
        Me.cmdWhereX.BackColor = System.Drawing.SystemColors.ControlLight
        Me.cmdWhereX.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdWhereX.Font = New System.Drawing.Font("Courier New", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdWhereX.Location = New System.Drawing.Point(161, 112)
        Me.cmdWhereX.Name = "cmdWhereX"
        Me.cmdWhereX.Size = New System.Drawing.Size(74, 26)
        Me.cmdWhereX.TabIndex = 65
        Me.cmdWhereX.Text = "Where"
        Me.cmdWhereX.UseVisualStyleBackColor = False
        '
        'cmdVals
        '
        Me.cmdVals.Location = New System.Drawing.Point(644, 427)
        Me.cmdVals.Name = "cmdVals"
        Me.cmdVals.Size = New System.Drawing.Size(80, 25)
        Me.cmdVals.TabIndex = 66
        Me.cmdVals.Text = "Values"
        Me.cmdVals.UseVisualStyleBackColor = True
        '
        'txtVerbX
        '
        Me.txtVerbX.Location = New System.Drawing.Point(178, 153)
        Me.txtVerbX.Multiline = True
        Me.txtVerbX.Name = "txtVerbX"
        Me.txtVerbX.Size = New System.Drawing.Size(452, 105)
        Me.txtVerbX.TabIndex = 64
        '
        'txtPosX
        '
        Me.txtPosX.Location = New System.Drawing.Point(264, 112)
        Me.txtPosX.Multiline = True
        Me.txtPosX.Name = "txtPosX"
        Me.txtPosX.Size = New System.Drawing.Size(41, 25)
        Me.txtPosX.TabIndex = 63
        '
        'txtErrNumX
        '
        Me.txtErrNumX.Location = New System.Drawing.Point(176, 263)
        Me.txtErrNumX.Multiline = True
        Me.txtErrNumX.Name = "txtErrNumX"
        Me.txtErrNumX.Size = New System.Drawing.Size(59, 25)
        Me.txtErrNumX.TabIndex = 62
        '
        'txtErrTextX
        '
        Me.txtErrTextX.Location = New System.Drawing.Point(243, 263)
        Me.txtErrTextX.Multiline = True
        Me.txtErrTextX.Name = "txtErrTextX"
        Me.txtErrTextX.Size = New System.Drawing.Size(388, 25)
        Me.txtErrTextX.TabIndex = 61
        '
        'txtPumperX
        '
        Me.txtPumperX.Location = New System.Drawing.Point(331, 106)
        Me.txtPumperX.Multiline = True
        Me.txtPumperX.Name = "txtPumperX"
        Me.txtPumperX.Size = New System.Drawing.Size(297, 41)
        Me.txtPumperX.TabIndex = 56
        '
        'txtCore
        '
        Me.txtCore.AcceptsReturn = True
        Me.txtCore.BackColor = System.Drawing.SystemColors.Window
        Me.txtCore.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtCore.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtCore.Location = New System.Drawing.Point(8, 361)
        Me.txtCore.MaxLength = 0
        Me.txtCore.Multiline = True
        Me.txtCore.Name = "txtCore"
        Me.txtCore.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtCore.Size = New System.Drawing.Size(121, 65)
        Me.txtCore.TabIndex = 52
        '
        'txtDoing
        '
        Me.txtDoing.AcceptsReturn = True
        Me.txtDoing.BackColor = System.Drawing.SystemColors.Window
        Me.txtDoing.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtDoing.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDoing.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtDoing.Location = New System.Drawing.Point(8, 569)
        Me.txtDoing.MaxLength = 0
        Me.txtDoing.Multiline = True
        Me.txtDoing.Name = "txtDoing"
        Me.txtDoing.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtDoing.Size = New System.Drawing.Size(121, 81)
        Me.txtDoing.TabIndex = 50
        '
        'txtOut1
        '
        Me.txtOut1.AcceptsReturn = True
        Me.txtOut1.BackColor = System.Drawing.SystemColors.Window
        Me.txtOut1.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtOut1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtOut1.Location = New System.Drawing.Point(8, 289)
        Me.txtOut1.MaxLength = 0
        Me.txtOut1.Multiline = True
        Me.txtOut1.Name = "txtOut1"
        Me.txtOut1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtOut1.Size = New System.Drawing.Size(121, 65)
        Me.txtOut1.TabIndex = 48
        '
        'txtOut2
        '
        Me.txtOut2.AcceptsReturn = True
        Me.txtOut2.BackColor = System.Drawing.SystemColors.Window
        Me.txtOut2.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtOut2.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtOut2.Location = New System.Drawing.Point(8, 433)
        Me.txtOut2.MaxLength = 0
        Me.txtOut2.Multiline = True
        Me.txtOut2.Name = "txtOut2"
        Me.txtOut2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtOut2.Size = New System.Drawing.Size(121, 65)
        Me.txtOut2.TabIndex = 49
        '
        'txtEvent
        '
        Me.txtEvent.AcceptsReturn = True
        Me.txtEvent.BackColor = System.Drawing.SystemColors.Window
        Me.txtEvent.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtEvent.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtEvent.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtEvent.HideSelection = False
        Me.txtEvent.Location = New System.Drawing.Point(8, 105)
        Me.txtEvent.MaxLength = 0
        Me.txtEvent.Multiline = True
        Me.txtEvent.Name = "txtEvent"
        Me.txtEvent.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtEvent.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtEvent.Size = New System.Drawing.Size(129, 105)
        Me.txtEvent.TabIndex = 47
        Me.txtEvent.WordWrap = False
        '
        'cmdDo
        '
        Me.cmdDo.BackColor = System.Drawing.SystemColors.Control
        Me.cmdDo.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdDo.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdDo.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdDo.Location = New System.Drawing.Point(40, 209)
        Me.cmdDo.Name = "cmdDo"
        Me.cmdDo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdDo.Size = New System.Drawing.Size(57, 33)
        Me.cmdDo.TabIndex = 46
        Me.cmdDo.Text = "Do"
        Me.cmdDo.UseVisualStyleBackColor = False
        '
        'cmdExit
        '
        Me.cmdExit.BackColor = System.Drawing.SystemColors.Control
        Me.cmdExit.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdExit.Font = New System.Drawing.Font("Arial", 24.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdExit.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdExit.Location = New System.Drawing.Point(440, 17)
        Me.cmdExit.Name = "cmdExit"
        Me.cmdExit.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdExit.Size = New System.Drawing.Size(153, 65)
        Me.cmdExit.TabIndex = 45
        Me.cmdExit.Text = "Exit"
        Me.cmdExit.UseVisualStyleBackColor = False
        '
        'lblStop
        '
        Me.lblStop.BackColor = System.Drawing.Color.Transparent
        Me.lblStop.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblStop.Font = New System.Drawing.Font("Courier New", 18.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStop.ForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.lblStop.Location = New System.Drawing.Point(280, 57)
        Me.lblStop.Name = "lblStop"
        Me.lblStop.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblStop.Size = New System.Drawing.Size(129, 25)
        Me.lblStop.TabIndex = 55
        Me.lblStop.Text = "Stopping"
        Me.lblStop.Visible = False
        '
        'lblError
        '
        Me.lblError.BackColor = System.Drawing.Color.Transparent
        Me.lblError.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblError.Font = New System.Drawing.Font("Courier New", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblError.ForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.lblError.Location = New System.Drawing.Point(304, 33)
        Me.lblError.Name = "lblError"
        Me.lblError.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblError.Size = New System.Drawing.Size(121, 33)
        Me.lblError.TabIndex = 54
        Me.lblError.Text = "Error"
        Me.lblError.Visible = False
        '
        'lblRunning
        '
        Me.lblRunning.BackColor = System.Drawing.Color.Transparent
        Me.lblRunning.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblRunning.Font = New System.Drawing.Font("Courier New", 18.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRunning.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblRunning.Location = New System.Drawing.Point(296, 9)
        Me.lblRunning.Name = "lblRunning"
        Me.lblRunning.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblRunning.Size = New System.Drawing.Size(137, 33)
        Me.lblRunning.TabIndex = 53
        Me.lblRunning.Text = "Running"
        '
        'MaqZip1
        '
        Me.MaqZip1.Enabled = True
        Me.MaqZip1.Location = New System.Drawing.Point(121, 513)
        Me.MaqZip1.Name = "MaqZip1"
        Me.MaqZip1.OcxState = CType(resources.GetObject("MaqZip1.OcxState"), System.Windows.Forms.AxHost.State)
        Me.MaqZip1.Size = New System.Drawing.Size(40, 40)
        Me.MaqZip1.TabIndex = 68
        '
        'methPool
        '
        Me.methPool.Location = New System.Drawing.Point(640, 156)
        Me.methPool.Name = "methPool"
        Me.methPool.OcxState = CType(resources.GetObject("methPool.OcxState"), System.Windows.Forms.AxHost.State)
        Me.methPool.Size = New System.Drawing.Size(204, 114)
        Me.methPool.TabIndex = 69
        '
        'valPool
        '
        Me.valPool.Location = New System.Drawing.Point(640, 295)
        Me.valPool.Name = "valPool"
        Me.valPool.OcxState = CType(resources.GetObject("valPool.OcxState"), System.Windows.Forms.AxHost.State)
        Me.valPool.Size = New System.Drawing.Size(200, 125)
        Me.valPool.TabIndex = 70
        '
        'mepPool
        '
        Me.mepPool.Location = New System.Drawing.Point(640, 9)
        Me.mepPool.Name = "mepPool"
        Me.mepPool.OcxState = CType(resources.GetObject("mepPool.OcxState"), System.Windows.Forms.AxHost.State)
        Me.mepPool.Size = New System.Drawing.Size(200, 128)
        Me.mepPool.TabIndex = 71
        '
        'Fire
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(842, 702)
        Me.Controls.Add(Me.mepPool)
        Me.Controls.Add(Me.valPool)
        Me.Controls.Add(Me.methPool)
        Me.Controls.Add(Me.MaqZip1)
        Me.Controls.Add(Me.txtErrDescX)
        Me.Controls.Add(Me.txtCallX)
        Me.Controls.Add(Me.cmdMeth)
        Me.Controls.Add(Me.listStackX)
        Me.Controls.Add(Me.listSeekX)
        Me.Controls.Add(Me.cmdDoing)
        Me.Controls.Add(Me.cmdWhereX)
        Me.Controls.Add(Me.cmdVals)
        Me.Controls.Add(Me.txtVerbX)
        Me.Controls.Add(Me.txtPosX)
        Me.Controls.Add(Me.txtErrNumX)
        Me.Controls.Add(Me.txtErrTextX)
        Me.Controls.Add(Me.txtPumperX)
        Me.Controls.Add(Me.txtCore)
        Me.Controls.Add(Me.txtDoing)
        Me.Controls.Add(Me.txtOut1)
        Me.Controls.Add(Me.txtOut2)
        Me.Controls.Add(Me.txtEvent)
        Me.Controls.Add(Me.cmdDo)
        Me.Controls.Add(Me.cmdExit)
        Me.Controls.Add(Me.lblStop)
        Me.Controls.Add(Me.lblError)
        Me.Controls.Add(Me.lblRunning)
        Me.Name = "Fire"
        Me.Text = "Fire"
        CType(Me.MaqZip1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.methPool, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.valPool, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.mepPool, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents txtErrDescX As System.Windows.Forms.TextBox
    Friend WithEvents txtCallX As System.Windows.Forms.TextBox
    Friend WithEvents tmrAux4 As System.Windows.Forms.Timer
    Friend WithEvents Timer3 As System.Windows.Forms.Timer
    Friend WithEvents cmdMeth As System.Windows.Forms.Button
    Friend WithEvents listStackX As System.Windows.Forms.ListView
    Friend WithEvents Seq As System.Windows.Forms.ColumnHeader
    Friend WithEvents Value As System.Windows.Forms.ColumnHeader
    Friend WithEvents listSeekX As System.Windows.Forms.ListView
    Friend WithEvents Seq2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents Value2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents Timer2 As System.Windows.Forms.Timer
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
End Class
