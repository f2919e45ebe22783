Partial Friend Class frmRelays
    Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code "
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.GroupBoxRelay = New System.Windows.Forms.GroupBox()
        Me.PanelStandard = New System.Windows.Forms.Panel()
        Me.cboStndFunction = New System.Windows.Forms.ComboBox()
        Me.lblStndFunction = New System.Windows.Forms.Label()
        Me.PanelStndMain = New System.Windows.Forms.Panel()
        Me.lblChannel = New System.Windows.Forms.Label()
        Me.cboChannel = New System.Windows.Forms.ComboBox()
        Me.PanelStndPriority = New System.Windows.Forms.Panel()
        Me.cmdFullRange = New System.Windows.Forms.Button()
        Me.cboMinPriority = New System.Windows.Forms.ComboBox()
        Me.cboMaxPriority = New System.Windows.Forms.ComboBox()
        Me.lblMinPriority = New System.Windows.Forms.Label()
        Me.lblMaxPriority = New System.Windows.Forms.Label()
        Me.PanelStndDTMF = New System.Windows.Forms.Panel()
        Me.cboDoorTime = New System.Windows.Forms.ComboBox()
        Me.cboRelayTone = New System.Windows.Forms.ComboBox()
        Me.lblDoorTime = New System.Windows.Forms.Label()
        Me.lblRelayTone = New System.Windows.Forms.Label()
        Me.PanelStndSuper = New System.Windows.Forms.Panel()
        Me.cmdSuperTransfer = New System.Windows.Forms.Button()
        Me.txtNotifyDelay = New System.Windows.Forms.TextBox()
        Me.lblNotifyDelay = New System.Windows.Forms.Label()
        Me.cboFailThreshold = New System.Windows.Forms.ComboBox()
        Me.lblFailThreshold = New System.Windows.Forms.Label()
        Me.cmdSuperNone = New System.Windows.Forms.Button()
        Me.cmdSuperAll = New System.Windows.Forms.Button()
        Me.cmdAddSuperIP = New System.Windows.Forms.Button()
        Me.txtSuperIP = New System.Windows.Forms.TextBox()
        Me.lvSuper = New System.Windows.Forms.ListView()
        Me.chDevice = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.chIPAddr = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.Panel848 = New System.Windows.Forms.Panel()
        Me.cboDeactivateMode = New VIP102BTool.ToolTipComboBox()
        Me.cboCtlMode = New VIP102BTool.ToolTipComboBox()
        Me.lblDeactivateMode = New System.Windows.Forms.Label()
        Me.lblCtlMode = New System.Windows.Forms.Label()
        Me.cboBaseActiveTime = New System.Windows.Forms.ComboBox()
        Me.lblBaseActiveTime = New System.Windows.Forms.Label()
        Me.cboVPHActiveTime = New System.Windows.Forms.ComboBox()
        Me.lblVPHActiveTime = New System.Windows.Forms.Label()
        Me.lblSIPActiveTime = New System.Windows.Forms.Label()
        Me.cboSIPActiveTime = New System.Windows.Forms.ComboBox()
        Me.lblBlinkMsg = New System.Windows.Forms.Label()
        Me.cboBlinkMS = New System.Windows.Forms.ComboBox()
        Me.txtBlinkSecs = New System.Windows.Forms.TextBox()
        Me.lblBlinkMS = New System.Windows.Forms.Label()
        Me.lblBlinkSecs = New System.Windows.Forms.Label()
        Me.lblBlinkRate = New System.Windows.Forms.Label()
        Me.lblBlinkOn = New System.Windows.Forms.Label()
        Me.cboBlinkOn = New System.Windows.Forms.ComboBox()
        Me.cmdAddRelay = New System.Windows.Forms.Button()
        Me.lblMaxMonitor = New System.Windows.Forms.Label()
        Me.cboMonMS = New System.Windows.Forms.ComboBox()
        Me.txtMonHours = New System.Windows.Forms.TextBox()
        Me.txtMonSecs = New System.Windows.Forms.TextBox()
        Me.txtMonMins = New System.Windows.Forms.TextBox()
        Me.lblMonMS = New System.Windows.Forms.Label()
        Me.lblMonSecs = New System.Windows.Forms.Label()
        Me.lblMonMins = New System.Windows.Forms.Label()
        Me.lblMonHours = New System.Windows.Forms.Label()
        Me.lblMonitor = New System.Windows.Forms.Label()
        Me.lblFollowRelay = New System.Windows.Forms.Label()
        Me.lblDefState = New System.Windows.Forms.Label()
        Me.txt848Name = New System.Windows.Forms.TextBox()
        Me.lbl848Name = New System.Windows.Forms.Label()
        Me.cboFollowRelay = New System.Windows.Forms.ComboBox()
        Me.cboDefState = New System.Windows.Forms.ComboBox()
        Me.PanelHybrid = New System.Windows.Forms.Panel()
        Me.txtHybridName = New System.Windows.Forms.TextBox()
        Me.lblHybridName = New System.Windows.Forms.Label()
        Me.cboHybridFunction = New System.Windows.Forms.ComboBox()
        Me.lblHybridFunction = New System.Windows.Forms.Label()
        Me.PanelHybridClock = New System.Windows.Forms.Panel()
        Me.PanelPulse = New System.Windows.Forms.Panel()
        Me.lblPulseDuration = New System.Windows.Forms.Label()
        Me.dpPulseDuration = New DurationPicker()
        Me.lblPulseStart = New System.Windows.Forms.Label()
        Me.dtpPulseStart = New System.Windows.Forms.DateTimePicker()
        Me.cboClockType = New System.Windows.Forms.ComboBox()
        Me.lblClockType = New System.Windows.Forms.Label()
        Me.PanelHybridSched = New System.Windows.Forms.Panel()
        Me.cmdDeleteEvents = New System.Windows.Forms.Button()
        Me.lblNumEvents = New System.Windows.Forms.Label()
        Me.chkScheduleEnable = New System.Windows.Forms.CheckBox()
        Me.lblHybridMsg = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.cmdApply = New System.Windows.Forms.Button()
        Me.cmSuper = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuSuperRemove = New System.Windows.Forms.ToolStripMenuItem()
        Me.PanelMain = New System.Windows.Forms.Panel()
        Me.PanelButtons = New System.Windows.Forms.Panel()
        Me.cmdDefaults = New System.Windows.Forms.Button()
        Me.pbFuncWarn = New System.Windows.Forms.PictureBox()
        Me.GroupBoxRelay.SuspendLayout()
        Me.PanelStandard.SuspendLayout()
        Me.PanelStndMain.SuspendLayout()
        Me.PanelStndPriority.SuspendLayout()
        Me.PanelStndDTMF.SuspendLayout()
        Me.PanelStndSuper.SuspendLayout()
        Me.Panel848.SuspendLayout()
        Me.PanelHybrid.SuspendLayout()
        Me.PanelHybridClock.SuspendLayout()
        Me.PanelPulse.SuspendLayout()
        Me.PanelHybridSched.SuspendLayout()
        Me.cmSuper.SuspendLayout()
        Me.PanelMain.SuspendLayout()
        Me.PanelButtons.SuspendLayout()
        CType(Me.pbFuncWarn, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdCancel
        '
        Me.cmdCancel.Image = My.Resources.Resources.CancelSmall
        Me.cmdCancel.Location = New System.Drawing.Point(528, 4)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(78, 24)
        Me.cmdCancel.TabIndex = 2
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdCancel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        'GroupBoxRelay
        '
        Me.GroupBoxRelay.Controls.Add(Me.PanelStandard)
        Me.GroupBoxRelay.Controls.Add(Me.Panel848)
        Me.GroupBoxRelay.Controls.Add(Me.PanelHybrid)
        Me.GroupBoxRelay.Location = New System.Drawing.Point(21, 34)
        Me.GroupBoxRelay.Name = "GroupBoxRelay"
        Me.GroupBoxRelay.Size = New System.Drawing.Size(569, 369)
        Me.GroupBoxRelay.TabIndex = 0
        Me.GroupBoxRelay.TabStop = False
        '
        'PanelStandard
        '
        Me.PanelStandard.Controls.Add(Me.pbFuncWarn)
        Me.PanelStandard.Controls.Add(Me.cboStndFunction)
        Me.PanelStandard.Controls.Add(Me.lblStndFunction)
        Me.PanelStandard.Controls.Add(Me.PanelStndMain)
        Me.PanelStandard.Controls.Add(Me.PanelStndSuper)
        Me.PanelStandard.Location = New System.Drawing.Point(8, 16)
        Me.PanelStandard.Name = "PanelStandard"
        Me.PanelStandard.Size = New System.Drawing.Size(553, 347)
        Me.PanelStandard.TabIndex = 0
        Me.PanelStandard.Visible = False
        '
        'cboStndFunction
        '
        Me.cboStndFunction.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboStndFunction.Location = New System.Drawing.Point(152, 8)
        Me.cboStndFunction.Name = "cboStndFunction"
        Me.cboStndFunction.Size = New System.Drawing.Size(386, 21)
        Me.cboStndFunction.TabIndex = 0
        '
        'lblStndFunction
        '
        Me.lblStndFunction.Location = New System.Drawing.Point(8, 10)
        Me.lblStndFunction.Name = "lblStndFunction"
        Me.lblStndFunction.Size = New System.Drawing.Size(111, 16)
        Me.lblStndFunction.TabIndex = 1
        Me.lblStndFunction.Text = "Relay Function:"
        Me.lblStndFunction.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PanelStndMain
        '
        Me.PanelStndMain.Controls.Add(Me.lblChannel)
        Me.PanelStndMain.Controls.Add(Me.cboChannel)
        Me.PanelStndMain.Controls.Add(Me.PanelStndPriority)
        Me.PanelStndMain.Controls.Add(Me.PanelStndDTMF)
        Me.PanelStndMain.Location = New System.Drawing.Point(0, 32)
        Me.PanelStndMain.Name = "PanelStndMain"
        Me.PanelStndMain.Size = New System.Drawing.Size(553, 315)
        Me.PanelStndMain.TabIndex = 2
        '
        'lblChannel
        '
        Me.lblChannel.Location = New System.Drawing.Point(8, 10)
        Me.lblChannel.Name = "lblChannel"
        Me.lblChannel.Size = New System.Drawing.Size(136, 16)
        Me.lblChannel.TabIndex = 1
        Me.lblChannel.Text = "Channel Mapping:"
        Me.lblChannel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboChannel
        '
        Me.cboChannel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboChannel.Location = New System.Drawing.Point(152, 8)
        Me.cboChannel.Name = "cboChannel"
        Me.cboChannel.Size = New System.Drawing.Size(386, 21)
        Me.cboChannel.TabIndex = 0
        '
        'PanelStndPriority
        '
        Me.PanelStndPriority.Controls.Add(Me.cmdFullRange)
        Me.PanelStndPriority.Controls.Add(Me.cboMinPriority)
        Me.PanelStndPriority.Controls.Add(Me.cboMaxPriority)
        Me.PanelStndPriority.Controls.Add(Me.lblMinPriority)
        Me.PanelStndPriority.Controls.Add(Me.lblMaxPriority)
        Me.PanelStndPriority.Location = New System.Drawing.Point(0, 32)
        Me.PanelStndPriority.Name = "PanelStndPriority"
        Me.PanelStndPriority.Size = New System.Drawing.Size(553, 72)
        Me.PanelStndPriority.TabIndex = 3
        '
        'cmdFullRange
        '
        Me.cmdFullRange.Image = My.Resources.Resources.UndoSmall
        Me.cmdFullRange.Location = New System.Drawing.Point(415, 23)
        Me.cmdFullRange.Name = "cmdFullRange"
        Me.cmdFullRange.Size = New System.Drawing.Size(123, 23)
        Me.cmdFullRange.TabIndex = 2
        Me.cmdFullRange.Text = "Full Range"
        Me.cmdFullRange.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdFullRange.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        'cboMinPriority
        '
        Me.cboMinPriority.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboMinPriority.Location = New System.Drawing.Point(152, 8)
        Me.cboMinPriority.Name = "cboMinPriority"
        Me.cboMinPriority.Size = New System.Drawing.Size(224, 21)
        Me.cboMinPriority.TabIndex = 0
        '
        'cboMaxPriority
        '
        Me.cboMaxPriority.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboMaxPriority.Location = New System.Drawing.Point(152, 41)
        Me.cboMaxPriority.Name = "cboMaxPriority"
        Me.cboMaxPriority.Size = New System.Drawing.Size(224, 21)
        Me.cboMaxPriority.TabIndex = 1
        '
        'lblMinPriority
        '
        Me.lblMinPriority.Location = New System.Drawing.Point(8, 10)
        Me.lblMinPriority.Name = "lblMinPriority"
        Me.lblMinPriority.Size = New System.Drawing.Size(136, 16)
        Me.lblMinPriority.TabIndex = 3
        Me.lblMinPriority.Text = "Minimum Priority:"
        Me.lblMinPriority.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblMaxPriority
        '
        Me.lblMaxPriority.Location = New System.Drawing.Point(8, 43)
        Me.lblMaxPriority.Name = "lblMaxPriority"
        Me.lblMaxPriority.Size = New System.Drawing.Size(136, 16)
        Me.lblMaxPriority.TabIndex = 4
        Me.lblMaxPriority.Text = "Maximum Priority:"
        Me.lblMaxPriority.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PanelStndDTMF
        '
        Me.PanelStndDTMF.Controls.Add(Me.cboDoorTime)
        Me.PanelStndDTMF.Controls.Add(Me.cboRelayTone)
        Me.PanelStndDTMF.Controls.Add(Me.lblDoorTime)
        Me.PanelStndDTMF.Controls.Add(Me.lblRelayTone)
        Me.PanelStndDTMF.Location = New System.Drawing.Point(0, 32)
        Me.PanelStndDTMF.Name = "PanelStndDTMF"
        Me.PanelStndDTMF.Size = New System.Drawing.Size(553, 72)
        Me.PanelStndDTMF.TabIndex = 2
        '
        'cboDoorTime
        '
        Me.cboDoorTime.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDoorTime.Location = New System.Drawing.Point(152, 8)
        Me.cboDoorTime.Name = "cboDoorTime"
        Me.cboDoorTime.Size = New System.Drawing.Size(386, 21)
        Me.cboDoorTime.TabIndex = 0
        Me.cboDoorTime.Visible = False
        '
        'cboRelayTone
        '
        Me.cboRelayTone.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboRelayTone.Location = New System.Drawing.Point(152, 41)
        Me.cboRelayTone.Name = "cboRelayTone"
        Me.cboRelayTone.Size = New System.Drawing.Size(386, 21)
        Me.cboRelayTone.TabIndex = 1
        Me.cboRelayTone.Visible = False
        '
        'lblDoorTime
        '
        Me.lblDoorTime.Location = New System.Drawing.Point(8, 8)
        Me.lblDoorTime.Name = "lblDoorTime"
        Me.lblDoorTime.Size = New System.Drawing.Size(136, 30)
        Me.lblDoorTime.TabIndex = 2
        Me.lblDoorTime.Text = "Door Unlock Activation Time (secs):"
        Me.lblDoorTime.Visible = False
        '
        'lblRelayTone
        '
        Me.lblRelayTone.Location = New System.Drawing.Point(8, 43)
        Me.lblRelayTone.Name = "lblRelayTone"
        Me.lblRelayTone.Size = New System.Drawing.Size(136, 16)
        Me.lblRelayTone.TabIndex = 3
        Me.lblRelayTone.Text = "SIP Activation Key:"
        Me.lblRelayTone.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblRelayTone.Visible = False
        '
        'PanelStndSuper
        '
        Me.PanelStndSuper.Controls.Add(Me.cmdSuperTransfer)
        Me.PanelStndSuper.Controls.Add(Me.txtNotifyDelay)
        Me.PanelStndSuper.Controls.Add(Me.lblNotifyDelay)
        Me.PanelStndSuper.Controls.Add(Me.cboFailThreshold)
        Me.PanelStndSuper.Controls.Add(Me.lblFailThreshold)
        Me.PanelStndSuper.Controls.Add(Me.cmdSuperNone)
        Me.PanelStndSuper.Controls.Add(Me.cmdSuperAll)
        Me.PanelStndSuper.Controls.Add(Me.cmdAddSuperIP)
        Me.PanelStndSuper.Controls.Add(Me.txtSuperIP)
        Me.PanelStndSuper.Controls.Add(Me.lvSuper)
        Me.PanelStndSuper.Location = New System.Drawing.Point(0, 32)
        Me.PanelStndSuper.Name = "PanelStndSuper"
        Me.PanelStndSuper.Size = New System.Drawing.Size(553, 315)
        Me.PanelStndSuper.TabIndex = 3
        '
        'cmdSuperTransfer
        '
        Me.cmdSuperTransfer.Image = My.Resources.Resources.WarningSmall
        Me.cmdSuperTransfer.Location = New System.Drawing.Point(161, 284)
        Me.cmdSuperTransfer.Name = "cmdSuperTransfer"
        Me.cmdSuperTransfer.Size = New System.Drawing.Size(106, 24)
        Me.cmdSuperTransfer.TabIndex = 5
        Me.cmdSuperTransfer.Text = "Transfer"
        Me.cmdSuperTransfer.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdSuperTransfer.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdSuperTransfer.Visible = False
        '
        'txtNotifyDelay
        '
        Me.txtNotifyDelay.Location = New System.Drawing.Point(460, 8)
        Me.txtNotifyDelay.Name = "txtNotifyDelay"
        Me.txtNotifyDelay.Size = New System.Drawing.Size(78, 20)
        Me.txtNotifyDelay.TabIndex = 1
        '
        'lblNotifyDelay
        '
        Me.lblNotifyDelay.Location = New System.Drawing.Point(254, 7)
        Me.lblNotifyDelay.Name = "lblNotifyDelay"
        Me.lblNotifyDelay.Size = New System.Drawing.Size(200, 23)
        Me.lblNotifyDelay.TabIndex = 9
        Me.lblNotifyDelay.Text = "Startup Notification Delay (secs):"
        Me.lblNotifyDelay.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboFailThreshold
        '
        Me.cboFailThreshold.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboFailThreshold.FormattingEnabled = True
        Me.cboFailThreshold.Location = New System.Drawing.Point(152, 8)
        Me.cboFailThreshold.Name = "cboFailThreshold"
        Me.cboFailThreshold.Size = New System.Drawing.Size(68, 21)
        Me.cboFailThreshold.TabIndex = 0
        '
        'lblFailThreshold
        '
        Me.lblFailThreshold.Location = New System.Drawing.Point(8, 7)
        Me.lblFailThreshold.Name = "lblFailThreshold"
        Me.lblFailThreshold.Size = New System.Drawing.Size(138, 23)
        Me.lblFailThreshold.TabIndex = 8
        Me.lblFailThreshold.Text = "Failure Threshold:"
        Me.lblFailThreshold.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmdSuperNone
        '
        Me.cmdSuperNone.Location = New System.Drawing.Point(84, 284)
        Me.cmdSuperNone.Name = "cmdSuperNone"
        Me.cmdSuperNone.Size = New System.Drawing.Size(71, 24)
        Me.cmdSuperNone.TabIndex = 4
        Me.cmdSuperNone.Text = "&None"
        '
        'cmdSuperAll
        '
        Me.cmdSuperAll.Location = New System.Drawing.Point(7, 284)
        Me.cmdSuperAll.Name = "cmdSuperAll"
        Me.cmdSuperAll.Size = New System.Drawing.Size(71, 24)
        Me.cmdSuperAll.TabIndex = 3
        Me.cmdSuperAll.Text = "A&ll"
        '
        'cmdAddSuperIP
        '
        Me.cmdAddSuperIP.Location = New System.Drawing.Point(460, 284)
        Me.cmdAddSuperIP.Name = "cmdAddSuperIP"
        Me.cmdAddSuperIP.Size = New System.Drawing.Size(78, 24)
        Me.cmdAddSuperIP.TabIndex = 7
        Me.cmdAddSuperIP.Text = "A&dd IP"
        '
        'txtSuperIP
        '
        Me.txtSuperIP.Location = New System.Drawing.Point(273, 286)
        Me.txtSuperIP.MaxLength = 15
        Me.txtSuperIP.Name = "txtSuperIP"
        Me.txtSuperIP.Size = New System.Drawing.Size(181, 20)
        Me.txtSuperIP.TabIndex = 6
        '
        'lvSuper
        '
        Me.lvSuper.CheckBoxes = True
        Me.lvSuper.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chDevice, Me.chIPAddr})
        Me.lvSuper.FullRowSelect = True
        Me.lvSuper.HideSelection = False
        Me.lvSuper.Location = New System.Drawing.Point(8, 40)
        Me.lvSuper.Name = "lvSuper"
        Me.lvSuper.Size = New System.Drawing.Size(530, 235)
        Me.lvSuper.TabIndex = 2
        Me.lvSuper.UseCompatibleStateImageBehavior = False
        Me.lvSuper.View = System.Windows.Forms.View.Details
        '
        'chDevice
        '
        Me.chDevice.Text = "Device"
        Me.chDevice.Width = 250
        '
        'chIPAddr
        '
        Me.chIPAddr.Text = "IP Address"
        Me.chIPAddr.Width = 250
        '
        'Panel848
        '
        Me.Panel848.Controls.Add(Me.cboDeactivateMode)
        Me.Panel848.Controls.Add(Me.cboCtlMode)
        Me.Panel848.Controls.Add(Me.lblDeactivateMode)
        Me.Panel848.Controls.Add(Me.lblCtlMode)
        Me.Panel848.Controls.Add(Me.cboBaseActiveTime)
        Me.Panel848.Controls.Add(Me.lblBaseActiveTime)
        Me.Panel848.Controls.Add(Me.cboVPHActiveTime)
        Me.Panel848.Controls.Add(Me.lblVPHActiveTime)
        Me.Panel848.Controls.Add(Me.lblSIPActiveTime)
        Me.Panel848.Controls.Add(Me.cboSIPActiveTime)
        Me.Panel848.Controls.Add(Me.lblBlinkMsg)
        Me.Panel848.Controls.Add(Me.cboBlinkMS)
        Me.Panel848.Controls.Add(Me.txtBlinkSecs)
        Me.Panel848.Controls.Add(Me.lblBlinkMS)
        Me.Panel848.Controls.Add(Me.lblBlinkSecs)
        Me.Panel848.Controls.Add(Me.lblBlinkRate)
        Me.Panel848.Controls.Add(Me.lblBlinkOn)
        Me.Panel848.Controls.Add(Me.cboBlinkOn)
        Me.Panel848.Controls.Add(Me.cmdAddRelay)
        Me.Panel848.Controls.Add(Me.lblMaxMonitor)
        Me.Panel848.Controls.Add(Me.cboMonMS)
        Me.Panel848.Controls.Add(Me.txtMonHours)
        Me.Panel848.Controls.Add(Me.txtMonSecs)
        Me.Panel848.Controls.Add(Me.txtMonMins)
        Me.Panel848.Controls.Add(Me.lblMonMS)
        Me.Panel848.Controls.Add(Me.lblMonSecs)
        Me.Panel848.Controls.Add(Me.lblMonMins)
        Me.Panel848.Controls.Add(Me.lblMonHours)
        Me.Panel848.Controls.Add(Me.lblMonitor)
        Me.Panel848.Controls.Add(Me.lblFollowRelay)
        Me.Panel848.Controls.Add(Me.lblDefState)
        Me.Panel848.Controls.Add(Me.txt848Name)
        Me.Panel848.Controls.Add(Me.lbl848Name)
        Me.Panel848.Controls.Add(Me.cboFollowRelay)
        Me.Panel848.Controls.Add(Me.cboDefState)
        Me.Panel848.Location = New System.Drawing.Point(8, 16)
        Me.Panel848.Name = "Panel848"
        Me.Panel848.Size = New System.Drawing.Size(553, 347)
        Me.Panel848.TabIndex = 1
        Me.Panel848.Visible = False
        '
        'cboDeactivateMode
        '
        Me.cboDeactivateMode.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.cboDeactivateMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDeactivateMode.FormattingEnabled = True
        Me.cboDeactivateMode.Location = New System.Drawing.Point(155, 248)
        Me.cboDeactivateMode.Name = "cboDeactivateMode"
        Me.cboDeactivateMode.Size = New System.Drawing.Size(383, 21)
        Me.cboDeactivateMode.TabIndex = 12
        Me.cboDeactivateMode.ToolTipControl = Nothing
        Me.cboDeactivateMode.Visible = False
        '
        'cboCtlMode
        '
        Me.cboCtlMode.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.cboCtlMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboCtlMode.FormattingEnabled = True
        Me.cboCtlMode.Location = New System.Drawing.Point(155, 221)
        Me.cboCtlMode.Name = "cboCtlMode"
        Me.cboCtlMode.Size = New System.Drawing.Size(383, 21)
        Me.cboCtlMode.TabIndex = 11
        Me.cboCtlMode.ToolTipControl = Nothing
        Me.cboCtlMode.Visible = False
        '
        'lblDeactivateMode
        '
        Me.lblDeactivateMode.Location = New System.Drawing.Point(8, 250)
        Me.lblDeactivateMode.Name = "lblDeactivateMode"
        Me.lblDeactivateMode.Size = New System.Drawing.Size(138, 16)
        Me.lblDeactivateMode.TabIndex = 29
        Me.lblDeactivateMode.Text = "Relay Deactivation Mode:"
        Me.lblDeactivateMode.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblDeactivateMode.Visible = False
        '
        'lblCtlMode
        '
        Me.lblCtlMode.Location = New System.Drawing.Point(8, 223)
        Me.lblCtlMode.Name = "lblCtlMode"
        Me.lblCtlMode.Size = New System.Drawing.Size(138, 16)
        Me.lblCtlMode.TabIndex = 28
        Me.lblCtlMode.Text = "Relay Control Mode:"
        Me.lblCtlMode.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblCtlMode.Visible = False
        '
        'cboBaseActiveTime
        '
        Me.cboBaseActiveTime.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboBaseActiveTime.Location = New System.Drawing.Point(155, 194)
        Me.cboBaseActiveTime.Name = "cboBaseActiveTime"
        Me.cboBaseActiveTime.Size = New System.Drawing.Size(383, 21)
        Me.cboBaseActiveTime.TabIndex = 10
        Me.cboBaseActiveTime.Visible = False
        '
        'lblBaseActiveTime
        '
        Me.lblBaseActiveTime.Location = New System.Drawing.Point(8, 196)
        Me.lblBaseActiveTime.Name = "lblBaseActiveTime"
        Me.lblBaseActiveTime.Size = New System.Drawing.Size(138, 16)
        Me.lblBaseActiveTime.TabIndex = 27
        Me.lblBaseActiveTime.Text = "Input Activated Duration:"
        Me.lblBaseActiveTime.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblBaseActiveTime.Visible = False
        '
        'cboVPHActiveTime
        '
        Me.cboVPHActiveTime.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboVPHActiveTime.Location = New System.Drawing.Point(155, 167)
        Me.cboVPHActiveTime.Name = "cboVPHActiveTime"
        Me.cboVPHActiveTime.Size = New System.Drawing.Size(383, 21)
        Me.cboVPHActiveTime.TabIndex = 9
        Me.cboVPHActiveTime.Visible = False
        '
        'lblVPHActiveTime
        '
        Me.lblVPHActiveTime.Location = New System.Drawing.Point(8, 169)
        Me.lblVPHActiveTime.Name = "lblVPHActiveTime"
        Me.lblVPHActiveTime.Size = New System.Drawing.Size(138, 16)
        Me.lblVPHActiveTime.TabIndex = 26
        Me.lblVPHActiveTime.Text = "VIP Activated Duration:"
        Me.lblVPHActiveTime.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblVPHActiveTime.Visible = False
        '
        'lblSIPActiveTime
        '
        Me.lblSIPActiveTime.Location = New System.Drawing.Point(8, 142)
        Me.lblSIPActiveTime.Name = "lblSIPActiveTime"
        Me.lblSIPActiveTime.Size = New System.Drawing.Size(138, 16)
        Me.lblSIPActiveTime.TabIndex = 25
        Me.lblSIPActiveTime.Text = "SIP Activated Duration:"
        Me.lblSIPActiveTime.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblSIPActiveTime.Visible = False
        '
        'cboSIPActiveTime
        '
        Me.cboSIPActiveTime.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSIPActiveTime.Location = New System.Drawing.Point(155, 140)
        Me.cboSIPActiveTime.Name = "cboSIPActiveTime"
        Me.cboSIPActiveTime.Size = New System.Drawing.Size(383, 21)
        Me.cboSIPActiveTime.TabIndex = 8
        Me.cboSIPActiveTime.Visible = False
        '
        'lblBlinkMsg
        '
        Me.lblBlinkMsg.Location = New System.Drawing.Point(34, 326)
        Me.lblBlinkMsg.Name = "lblBlinkMsg"
        Me.lblBlinkMsg.Size = New System.Drawing.Size(112, 16)
        Me.lblBlinkMsg.TabIndex = 32
        Me.lblBlinkMsg.Text = "( 0 = Steady )"
        Me.lblBlinkMsg.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblBlinkMsg.Visible = False
        '
        'cboBlinkMS
        '
        Me.cboBlinkMS.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboBlinkMS.Location = New System.Drawing.Point(235, 302)
        Me.cboBlinkMS.Name = "cboBlinkMS"
        Me.cboBlinkMS.Size = New System.Drawing.Size(64, 21)
        Me.cboBlinkMS.TabIndex = 15
        Me.cboBlinkMS.Visible = False
        '
        'txtBlinkSecs
        '
        Me.txtBlinkSecs.Location = New System.Drawing.Point(155, 302)
        Me.txtBlinkSecs.MaxLength = 2
        Me.txtBlinkSecs.Name = "txtBlinkSecs"
        Me.txtBlinkSecs.Size = New System.Drawing.Size(64, 20)
        Me.txtBlinkSecs.TabIndex = 14
        Me.txtBlinkSecs.Visible = False
        '
        'lblBlinkMS
        '
        Me.lblBlinkMS.Location = New System.Drawing.Point(235, 326)
        Me.lblBlinkMS.Name = "lblBlinkMS"
        Me.lblBlinkMS.Size = New System.Drawing.Size(64, 16)
        Me.lblBlinkMS.TabIndex = 34
        Me.lblBlinkMS.Text = "( ms )"
        Me.lblBlinkMS.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblBlinkMS.Visible = False
        '
        'lblBlinkSecs
        '
        Me.lblBlinkSecs.Location = New System.Drawing.Point(155, 326)
        Me.lblBlinkSecs.Name = "lblBlinkSecs"
        Me.lblBlinkSecs.Size = New System.Drawing.Size(64, 16)
        Me.lblBlinkSecs.TabIndex = 33
        Me.lblBlinkSecs.Text = "( Secs )"
        Me.lblBlinkSecs.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblBlinkSecs.Visible = False
        '
        'lblBlinkRate
        '
        Me.lblBlinkRate.Location = New System.Drawing.Point(8, 304)
        Me.lblBlinkRate.Name = "lblBlinkRate"
        Me.lblBlinkRate.Size = New System.Drawing.Size(138, 16)
        Me.lblBlinkRate.TabIndex = 31
        Me.lblBlinkRate.Text = "Blink Rate:"
        Me.lblBlinkRate.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblBlinkRate.Visible = False
        '
        'lblBlinkOn
        '
        Me.lblBlinkOn.Location = New System.Drawing.Point(8, 277)
        Me.lblBlinkOn.Name = "lblBlinkOn"
        Me.lblBlinkOn.Size = New System.Drawing.Size(138, 16)
        Me.lblBlinkOn.TabIndex = 30
        Me.lblBlinkOn.Text = "Blink on Follow:"
        Me.lblBlinkOn.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblBlinkOn.Visible = False
        '
        'cboBlinkOn
        '
        Me.cboBlinkOn.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboBlinkOn.Location = New System.Drawing.Point(155, 275)
        Me.cboBlinkOn.Name = "cboBlinkOn"
        Me.cboBlinkOn.Size = New System.Drawing.Size(383, 21)
        Me.cboBlinkOn.TabIndex = 13
        Me.cboBlinkOn.Visible = False
        '
        'cmdAddRelay
        '
        Me.cmdAddRelay.Image = My.Resources.Resources.PencilSmall
        Me.cmdAddRelay.Location = New System.Drawing.Point(512, 59)
        Me.cmdAddRelay.Name = "cmdAddRelay"
        Me.cmdAddRelay.Size = New System.Drawing.Size(26, 26)
        Me.cmdAddRelay.TabIndex = 3
        Me.ToolTip1.SetToolTip(Me.cmdAddRelay, "Configure an additional item")
        '
        'lblMaxMonitor
        '
        Me.lblMaxMonitor.Location = New System.Drawing.Point(34, 115)
        Me.lblMaxMonitor.Name = "lblMaxMonitor"
        Me.lblMaxMonitor.Size = New System.Drawing.Size(112, 16)
        Me.lblMaxMonitor.TabIndex = 20
        Me.lblMaxMonitor.Text = "( 24 hours max )"
        Me.lblMaxMonitor.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboMonMS
        '
        Me.cboMonMS.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboMonMS.Location = New System.Drawing.Point(395, 89)
        Me.cboMonMS.Name = "cboMonMS"
        Me.cboMonMS.Size = New System.Drawing.Size(64, 21)
        Me.cboMonMS.TabIndex = 7
        '
        'txtMonHours
        '
        Me.txtMonHours.Location = New System.Drawing.Point(155, 89)
        Me.txtMonHours.MaxLength = 2
        Me.txtMonHours.Name = "txtMonHours"
        Me.txtMonHours.Size = New System.Drawing.Size(64, 20)
        Me.txtMonHours.TabIndex = 4
        '
        'txtMonSecs
        '
        Me.txtMonSecs.Location = New System.Drawing.Point(315, 89)
        Me.txtMonSecs.MaxLength = 2
        Me.txtMonSecs.Name = "txtMonSecs"
        Me.txtMonSecs.Size = New System.Drawing.Size(64, 20)
        Me.txtMonSecs.TabIndex = 6
        '
        'txtMonMins
        '
        Me.txtMonMins.Location = New System.Drawing.Point(235, 89)
        Me.txtMonMins.MaxLength = 2
        Me.txtMonMins.Name = "txtMonMins"
        Me.txtMonMins.Size = New System.Drawing.Size(64, 20)
        Me.txtMonMins.TabIndex = 5
        '
        'lblMonMS
        '
        Me.lblMonMS.Location = New System.Drawing.Point(395, 115)
        Me.lblMonMS.Name = "lblMonMS"
        Me.lblMonMS.Size = New System.Drawing.Size(64, 16)
        Me.lblMonMS.TabIndex = 24
        Me.lblMonMS.Text = "( ms )"
        Me.lblMonMS.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblMonSecs
        '
        Me.lblMonSecs.Location = New System.Drawing.Point(315, 115)
        Me.lblMonSecs.Name = "lblMonSecs"
        Me.lblMonSecs.Size = New System.Drawing.Size(64, 16)
        Me.lblMonSecs.TabIndex = 23
        Me.lblMonSecs.Text = "( Secs )"
        Me.lblMonSecs.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblMonMins
        '
        Me.lblMonMins.Location = New System.Drawing.Point(235, 115)
        Me.lblMonMins.Name = "lblMonMins"
        Me.lblMonMins.Size = New System.Drawing.Size(64, 16)
        Me.lblMonMins.TabIndex = 22
        Me.lblMonMins.Text = "( Mins )"
        Me.lblMonMins.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblMonHours
        '
        Me.lblMonHours.Location = New System.Drawing.Point(155, 115)
        Me.lblMonHours.Name = "lblMonHours"
        Me.lblMonHours.Size = New System.Drawing.Size(64, 16)
        Me.lblMonHours.TabIndex = 21
        Me.lblMonHours.Text = "( Hours )"
        Me.lblMonHours.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblMonitor
        '
        Me.lblMonitor.Location = New System.Drawing.Point(8, 91)
        Me.lblMonitor.Name = "lblMonitor"
        Me.lblMonitor.Size = New System.Drawing.Size(138, 16)
        Me.lblMonitor.TabIndex = 19
        Me.lblMonitor.Text = "Monitor Interval:"
        Me.lblMonitor.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblFollowRelay
        '
        Me.lblFollowRelay.Location = New System.Drawing.Point(8, 64)
        Me.lblFollowRelay.Name = "lblFollowRelay"
        Me.lblFollowRelay.Size = New System.Drawing.Size(138, 16)
        Me.lblFollowRelay.TabIndex = 18
        Me.lblFollowRelay.Text = "Follow Item:"
        Me.lblFollowRelay.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblDefState
        '
        Me.lblDefState.Location = New System.Drawing.Point(8, 37)
        Me.lblDefState.Name = "lblDefState"
        Me.lblDefState.Size = New System.Drawing.Size(138, 16)
        Me.lblDefState.TabIndex = 17
        Me.lblDefState.Text = "Default State:"
        Me.lblDefState.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txt848Name
        '
        Me.txt848Name.Location = New System.Drawing.Point(155, 8)
        Me.txt848Name.Name = "txt848Name"
        Me.txt848Name.Size = New System.Drawing.Size(383, 20)
        Me.txt848Name.TabIndex = 0
        '
        'lbl848Name
        '
        Me.lbl848Name.Location = New System.Drawing.Point(8, 10)
        Me.lbl848Name.Name = "lbl848Name"
        Me.lbl848Name.Size = New System.Drawing.Size(138, 16)
        Me.lbl848Name.TabIndex = 16
        Me.lbl848Name.Text = "Name:"
        Me.lbl848Name.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboFollowRelay
        '
        Me.cboFollowRelay.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboFollowRelay.Location = New System.Drawing.Point(155, 62)
        Me.cboFollowRelay.MaxDropDownItems = 9
        Me.cboFollowRelay.Name = "cboFollowRelay"
        Me.cboFollowRelay.Size = New System.Drawing.Size(351, 21)
        Me.cboFollowRelay.TabIndex = 2
        '
        'cboDefState
        '
        Me.cboDefState.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDefState.Location = New System.Drawing.Point(155, 35)
        Me.cboDefState.Name = "cboDefState"
        Me.cboDefState.Size = New System.Drawing.Size(383, 21)
        Me.cboDefState.TabIndex = 1
        '
        'PanelHybrid
        '
        Me.PanelHybrid.Controls.Add(Me.txtHybridName)
        Me.PanelHybrid.Controls.Add(Me.lblHybridName)
        Me.PanelHybrid.Controls.Add(Me.cboHybridFunction)
        Me.PanelHybrid.Controls.Add(Me.lblHybridFunction)
        Me.PanelHybrid.Controls.Add(Me.PanelHybridClock)
        Me.PanelHybrid.Controls.Add(Me.PanelHybridSched)
        Me.PanelHybrid.Controls.Add(Me.lblHybridMsg)
        Me.PanelHybrid.Location = New System.Drawing.Point(8, 16)
        Me.PanelHybrid.Name = "PanelHybrid"
        Me.PanelHybrid.Size = New System.Drawing.Size(553, 347)
        Me.PanelHybrid.TabIndex = 2
        Me.PanelHybrid.Visible = False
        '
        'txtHybridName
        '
        Me.txtHybridName.Location = New System.Drawing.Point(152, 8)
        Me.txtHybridName.Name = "txtHybridName"
        Me.txtHybridName.Size = New System.Drawing.Size(386, 20)
        Me.txtHybridName.TabIndex = 0
        '
        'lblHybridName
        '
        Me.lblHybridName.Location = New System.Drawing.Point(8, 10)
        Me.lblHybridName.Name = "lblHybridName"
        Me.lblHybridName.Size = New System.Drawing.Size(136, 16)
        Me.lblHybridName.TabIndex = 2
        Me.lblHybridName.Text = "Name:"
        Me.lblHybridName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboHybridFunction
        '
        Me.cboHybridFunction.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboHybridFunction.Location = New System.Drawing.Point(152, 40)
        Me.cboHybridFunction.Name = "cboHybridFunction"
        Me.cboHybridFunction.Size = New System.Drawing.Size(386, 21)
        Me.cboHybridFunction.TabIndex = 1
        '
        'lblHybridFunction
        '
        Me.lblHybridFunction.Location = New System.Drawing.Point(8, 42)
        Me.lblHybridFunction.Name = "lblHybridFunction"
        Me.lblHybridFunction.Size = New System.Drawing.Size(136, 16)
        Me.lblHybridFunction.TabIndex = 3
        Me.lblHybridFunction.Text = "Relay Function:"
        Me.lblHybridFunction.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PanelHybridClock
        '
        Me.PanelHybridClock.Controls.Add(Me.PanelPulse)
        Me.PanelHybridClock.Controls.Add(Me.cboClockType)
        Me.PanelHybridClock.Controls.Add(Me.lblClockType)
        Me.PanelHybridClock.Location = New System.Drawing.Point(0, 64)
        Me.PanelHybridClock.Name = "PanelHybridClock"
        Me.PanelHybridClock.Size = New System.Drawing.Size(553, 280)
        Me.PanelHybridClock.TabIndex = 4
        Me.PanelHybridClock.Visible = False
        '
        'PanelPulse
        '
        Me.PanelPulse.Controls.Add(Me.lblPulseDuration)
        Me.PanelPulse.Controls.Add(Me.dpPulseDuration)
        Me.PanelPulse.Controls.Add(Me.lblPulseStart)
        Me.PanelPulse.Controls.Add(Me.dtpPulseStart)
        Me.PanelPulse.Location = New System.Drawing.Point(0, 35)
        Me.PanelPulse.Name = "PanelPulse"
        Me.PanelPulse.Size = New System.Drawing.Size(553, 71)
        Me.PanelPulse.TabIndex = 2
        Me.PanelPulse.Visible = False
        '
        'lblPulseDuration
        '
        Me.lblPulseDuration.Location = New System.Drawing.Point(8, 43)
        Me.lblPulseDuration.Name = "lblPulseDuration"
        Me.lblPulseDuration.Size = New System.Drawing.Size(136, 16)
        Me.lblPulseDuration.TabIndex = 3
        Me.lblPulseDuration.Text = "Duration ( hh:mm:ss ):"
        Me.lblPulseDuration.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'dpPulseDuration
        '
        Me.dpPulseDuration.BackColor = System.Drawing.SystemColors.Window
        Me.dpPulseDuration.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.dpPulseDuration.Location = New System.Drawing.Point(152, 40)
        Me.dpPulseDuration.MinimumSize = New System.Drawing.Size(75, 22)
        Me.dpPulseDuration.Name = "dpPulseDuration"
        Me.dpPulseDuration.Size = New System.Drawing.Size(129, 22)
        Me.dpPulseDuration.TabIndex = 1
        '
        'lblPulseStart
        '
        Me.lblPulseStart.Location = New System.Drawing.Point(8, 9)
        Me.lblPulseStart.Name = "lblPulseStart"
        Me.lblPulseStart.Size = New System.Drawing.Size(136, 16)
        Me.lblPulseStart.TabIndex = 2
        Me.lblPulseStart.Text = "Time to Activate Relay:"
        Me.lblPulseStart.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'dtpPulseStart
        '
        Me.dtpPulseStart.CustomFormat = "hh:mm:ss tt"
        Me.dtpPulseStart.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpPulseStart.Location = New System.Drawing.Point(152, 7)
        Me.dtpPulseStart.Name = "dtpPulseStart"
        Me.dtpPulseStart.ShowUpDown = True
        Me.dtpPulseStart.Size = New System.Drawing.Size(129, 20)
        Me.dtpPulseStart.TabIndex = 0
        '
        'cboClockType
        '
        Me.cboClockType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboClockType.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboClockType.Location = New System.Drawing.Point(152, 8)
        Me.cboClockType.Name = "cboClockType"
        Me.cboClockType.Size = New System.Drawing.Size(386, 21)
        Me.cboClockType.TabIndex = 0
        '
        'lblClockType
        '
        Me.lblClockType.Location = New System.Drawing.Point(8, 10)
        Me.lblClockType.Name = "lblClockType"
        Me.lblClockType.Size = New System.Drawing.Size(136, 16)
        Me.lblClockType.TabIndex = 1
        Me.lblClockType.Text = "Clock Type:"
        Me.lblClockType.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PanelHybridSched
        '
        Me.PanelHybridSched.Controls.Add(Me.cmdDeleteEvents)
        Me.PanelHybridSched.Controls.Add(Me.lblNumEvents)
        Me.PanelHybridSched.Controls.Add(Me.chkScheduleEnable)
        Me.PanelHybridSched.Location = New System.Drawing.Point(0, 64)
        Me.PanelHybridSched.Name = "PanelHybridSched"
        Me.PanelHybridSched.Size = New System.Drawing.Size(553, 280)
        Me.PanelHybridSched.TabIndex = 6
        Me.PanelHybridSched.Visible = False
        '
        'cmdDeleteEvents
        '
        Me.cmdDeleteEvents.Location = New System.Drawing.Point(345, 9)
        Me.cmdDeleteEvents.Name = "cmdDeleteEvents"
        Me.cmdDeleteEvents.Size = New System.Drawing.Size(120, 23)
        Me.cmdDeleteEvents.TabIndex = 2
        Me.cmdDeleteEvents.Text = "Delete Events"
        '
        'lblNumEvents
        '
        Me.lblNumEvents.Location = New System.Drawing.Point(189, 8)
        Me.lblNumEvents.Name = "lblNumEvents"
        Me.lblNumEvents.Size = New System.Drawing.Size(140, 24)
        Me.lblNumEvents.TabIndex = 1
        Me.lblNumEvents.Text = "( 0 Events Configured )"
        Me.lblNumEvents.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkScheduleEnable
        '
        Me.chkScheduleEnable.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkScheduleEnable.Location = New System.Drawing.Point(7, 8)
        Me.chkScheduleEnable.Name = "chkScheduleEnable"
        Me.chkScheduleEnable.Size = New System.Drawing.Size(159, 24)
        Me.chkScheduleEnable.TabIndex = 0
        Me.chkScheduleEnable.Text = "Enable Events:"
        '
        'lblHybridMsg
        '
        Me.lblHybridMsg.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHybridMsg.Location = New System.Drawing.Point(152, 68)
        Me.lblHybridMsg.Name = "lblHybridMsg"
        Me.lblHybridMsg.Size = New System.Drawing.Size(386, 54)
        Me.lblHybridMsg.TabIndex = 5
        Me.lblHybridMsg.Text = "Message"
        Me.lblHybridMsg.Visible = False
        '
        'TabControl1
        '
        Me.TabControl1.ItemSize = New System.Drawing.Size(45, 18)
        Me.TabControl1.Location = New System.Drawing.Point(4, 2)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(602, 420)
        Me.TabControl1.SizeMode = System.Windows.Forms.TabSizeMode.Fixed
        Me.TabControl1.TabIndex = 1
        '
        'cmdApply
        '
        Me.cmdApply.Image = My.Resources.Resources.ApplySmall
        Me.cmdApply.Location = New System.Drawing.Point(444, 4)
        Me.cmdApply.Name = "cmdApply"
        Me.cmdApply.Size = New System.Drawing.Size(78, 24)
        Me.cmdApply.TabIndex = 1
        Me.cmdApply.Text = "&Apply"
        Me.cmdApply.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdApply.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        'cmSuper
        '
        Me.cmSuper.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuSuperRemove})
        Me.cmSuper.Name = "cms1"
        Me.cmSuper.Size = New System.Drawing.Size(118, 26)
        '
        'mnuSuperRemove
        '
        Me.mnuSuperRemove.Name = "mnuSuperRemove"
        Me.mnuSuperRemove.Size = New System.Drawing.Size(117, 22)
        Me.mnuSuperRemove.Text = "&Remove"
        '
        'PanelMain
        '
        Me.PanelMain.Controls.Add(Me.GroupBoxRelay)
        Me.PanelMain.Controls.Add(Me.TabControl1)
        Me.PanelMain.Location = New System.Drawing.Point(12, 14)
        Me.PanelMain.Name = "PanelMain"
        Me.PanelMain.Size = New System.Drawing.Size(611, 428)
        Me.PanelMain.TabIndex = 0
        '
        'PanelButtons
        '
        Me.PanelButtons.Controls.Add(Me.cmdDefaults)
        Me.PanelButtons.Controls.Add(Me.cmdCancel)
        Me.PanelButtons.Controls.Add(Me.cmdApply)
        Me.PanelButtons.Location = New System.Drawing.Point(12, 446)
        Me.PanelButtons.Name = "PanelButtons"
        Me.PanelButtons.Size = New System.Drawing.Size(611, 32)
        Me.PanelButtons.TabIndex = 1
        '
        'cmdDefaults
        '
        Me.cmdDefaults.Location = New System.Drawing.Point(4, 4)
        Me.cmdDefaults.Name = "cmdDefaults"
        Me.cmdDefaults.Size = New System.Drawing.Size(78, 24)
        Me.cmdDefaults.TabIndex = 0
        Me.cmdDefaults.Text = "&Defaults"
        '
        'pbFuncWarn
        '
        Me.pbFuncWarn.Image = My.Resources.Resources.WarningSmall
        Me.pbFuncWarn.Location = New System.Drawing.Point(130, 10)
        Me.pbFuncWarn.Name = "pbFuncWarn"
        Me.pbFuncWarn.Size = New System.Drawing.Size(16, 16)
        Me.pbFuncWarn.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pbFuncWarn.TabIndex = 58
        Me.pbFuncWarn.TabStop = False
        Me.pbFuncWarn.Visible = False
        '
        'frmRelays
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(630, 488)
        Me.Controls.Add(Me.PanelMain)
        Me.Controls.Add(Me.PanelButtons)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "frmRelays"
        Me.ShowInTaskbar = False
        Me.Text = "frmRelays"
        Me.GroupBoxRelay.ResumeLayout(False)
        Me.PanelStandard.ResumeLayout(False)
        Me.PanelStandard.PerformLayout()
        Me.PanelStndMain.ResumeLayout(False)
        Me.PanelStndPriority.ResumeLayout(False)
        Me.PanelStndDTMF.ResumeLayout(False)
        Me.PanelStndSuper.ResumeLayout(False)
        Me.PanelStndSuper.PerformLayout()
        Me.Panel848.ResumeLayout(False)
        Me.Panel848.PerformLayout()
        Me.PanelHybrid.ResumeLayout(False)
        Me.PanelHybrid.PerformLayout()
        Me.PanelHybridClock.ResumeLayout(False)
        Me.PanelPulse.ResumeLayout(False)
        Me.PanelHybridSched.ResumeLayout(False)
        Me.cmSuper.ResumeLayout(False)
        Me.PanelMain.ResumeLayout(False)
        Me.PanelButtons.ResumeLayout(False)
        CType(Me.pbFuncWarn, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
#End Region

End Class
