Partial Class frmSIP
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.GroupBoxSIP = New System.Windows.Forms.GroupBox()
        Me.cboMaxCalls = New System.Windows.Forms.ComboBox()
        Me.lblMaxCalls = New System.Windows.Forms.Label()
        Me.lblSIPXmtValue = New System.Windows.Forms.Label()
        Me.lblSIPXmtVol = New System.Windows.Forms.Label()
        Me.tbSIPXmtVol = New System.Windows.Forms.TrackBar()
        Me.lblSIPRecValue = New System.Windows.Forms.Label()
        Me.lblSIPRecVol = New System.Windows.Forms.Label()
        Me.tbSIPRecVol = New System.Windows.Forms.TrackBar()
        Me.cboRingTimeout = New System.Windows.Forms.ComboBox()
        Me.lblRingTimeout = New System.Windows.Forms.Label()
        Me.cboEncryptMedia = New System.Windows.Forms.ComboBox()
        Me.chkValidateCert = New System.Windows.Forms.CheckBox()
        Me.txtKeepAlive = New System.Windows.Forms.TextBox()
        Me.lblBusyMessage = New System.Windows.Forms.Label()
        Me.lblKeepAlive = New System.Windows.Forms.Label()
        Me.lblOptionsTimer = New System.Windows.Forms.Label()
        Me.dgServers = New System.Windows.Forms.DataGridView()
        Me.colServer = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colPort = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colAlt = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.chkDNSSrv = New System.Windows.Forms.CheckBox()
        Me.cboCallTimer = New VIP102BTool.FlexRangeComboBox()
        Me.lblCallTimer = New System.Windows.Forms.Label()
        Me.cboIdleTimeout = New VIP102BTool.FlexRangeComboBox()
        Me.lblIdleTimeout = New System.Windows.Forms.Label()
        Me.txtDesc = New System.Windows.Forms.TextBox()
        Me.lblDesc = New System.Windows.Forms.Label()
        Me.lblOutboundProxy = New System.Windows.Forms.Label()
        Me.txtOutboundProxy = New System.Windows.Forms.TextBox()
        Me.lblOutboundPort = New System.Windows.Forms.Label()
        Me.txtRealm = New System.Windows.Forms.TextBox()
        Me.lblRealm = New System.Windows.Forms.Label()
        Me.txtUserName = New System.Windows.Forms.TextBox()
        Me.lblUserName = New System.Windows.Forms.Label()
        Me.chkRegister = New System.Windows.Forms.CheckBox()
        Me.lblProxyAddress = New System.Windows.Forms.Label()
        Me.txtSIPPort = New System.Windows.Forms.TextBox()
        Me.txtSecret = New System.Windows.Forms.TextBox()
        Me.txtPhoneNumber = New System.Windows.Forms.TextBox()
        Me.lblSecret = New System.Windows.Forms.Label()
        Me.lblPhoneNumber = New System.Windows.Forms.Label()
        Me.txtFwdBusy = New System.Windows.Forms.TextBox()
        Me.lblFwdBusy = New System.Windows.Forms.Label()
        Me.txtOptionsTimer = New System.Windows.Forms.TextBox()
        Me.txtOutboundPort = New System.Windows.Forms.TextBox()
        Me.lblSIPPort = New System.Windows.Forms.Label()
        Me.lblRTPAudioPort = New System.Windows.Forms.Label()
        Me.txtRTPAudioPort = New System.Windows.Forms.TextBox()
        Me.chkSRTP = New System.Windows.Forms.CheckBox()
        Me.cboBusyMessage = New System.Windows.Forms.ComboBox()
        Me.PanelBasic = New System.Windows.Forms.Panel()
        Me.PanelGeneral = New System.Windows.Forms.Panel()
        Me.txtAutoDest = New System.Windows.Forms.TextBox()
        Me.cboCallPriority = New System.Windows.Forms.ComboBox()
        Me.lblCallPriority = New System.Windows.Forms.Label()
        Me.cboRelayTone = New System.Windows.Forms.ComboBox()
        Me.lstVIPChannels = New System.Windows.Forms.ListView()
        Me.lblRelayTone = New System.Windows.Forms.Label()
        Me.lblVIPChannels = New System.Windows.Forms.Label()
        Me.chkVOXSilence = New System.Windows.Forms.CheckBox()
        Me.txtSecAutoDest = New System.Windows.Forms.TextBox()
        Me.lblSecAutoDest = New System.Windows.Forms.Label()
        Me.lblAutoDest = New System.Windows.Forms.Label()
        Me.chkPreAnnBasic = New System.Windows.Forms.CheckBox()
        Me.PanelControl = New System.Windows.Forms.Panel()
        Me.cboSwitchActivate = New System.Windows.Forms.ComboBox()
        Me.cboSwitchKey = New System.Windows.Forms.ComboBox()
        Me.cboInterKeyTimeout = New System.Windows.Forms.ComboBox()
        Me.cboFirstKeyTimeout = New System.Windows.Forms.ComboBox()
        Me.cboSwitchDeactivate = New System.Windows.Forms.ComboBox()
        Me.cboRelayDeactivate = New System.Windows.Forms.ComboBox()
        Me.cboRelayActivate = New System.Windows.Forms.ComboBox()
        Me.cboRelayKey = New System.Windows.Forms.ComboBox()
        Me.cboStartKey = New System.Windows.Forms.ComboBox()
        Me.txtPassCode = New System.Windows.Forms.TextBox()
        Me.lblSwitchDeactivate = New System.Windows.Forms.Label()
        Me.lblSwitchActivate = New System.Windows.Forms.Label()
        Me.lblSwitchKey = New System.Windows.Forms.Label()
        Me.lblInterKeyTimeout = New System.Windows.Forms.Label()
        Me.lblFirstKeyTimeout = New System.Windows.Forms.Label()
        Me.lblRelayDeactivate = New System.Windows.Forms.Label()
        Me.lblRelayActivate = New System.Windows.Forms.Label()
        Me.lblRelayKey = New System.Windows.Forms.Label()
        Me.lblStartKey = New System.Windows.Forms.Label()
        Me.lblPassCode = New System.Windows.Forms.Label()
        Me.lblNightRingOffsetValue = New System.Windows.Forms.Label()
        Me.lblNightRingOffset = New System.Windows.Forms.Label()
        Me.tbNightRingOffset = New System.Windows.Forms.TrackBar()
        Me.lblNightRingTone = New System.Windows.Forms.Label()
        Me.cboNightRingTone = New System.Windows.Forms.ComboBox()
        Me.chkReqDialCode = New System.Windows.Forms.CheckBox()
        Me.txtCIDName = New System.Windows.Forms.TextBox()
        Me.lblCIDName = New System.Windows.Forms.Label()
        Me.txtCIDNumber = New System.Windows.Forms.TextBox()
        Me.lblCIDNumber = New System.Windows.Forms.Label()
        Me.chkSendAudio = New System.Windows.Forms.CheckBox()
        Me.cboStrobeGroup = New System.Windows.Forms.ComboBox()
        Me.lblStrobeGroup = New System.Windows.Forms.Label()
        Me.lblRTPVideoPort = New System.Windows.Forms.Label()
        Me.cboRTPVideoPayload = New System.Windows.Forms.ComboBox()
        Me.txtRTPVideoPort = New System.Windows.Forms.TextBox()
        Me.lblRTPVideoPayload = New System.Windows.Forms.Label()
        Me.chkNightRingBasic = New System.Windows.Forms.CheckBox()
        Me.cboNightRingGroup = New System.Windows.Forms.ComboBox()
        Me.lblNightRingGroup = New System.Windows.Forms.Label()
        Me.PanelStation = New System.Windows.Forms.Panel()
        Me.pbGroupWarn = New System.Windows.Forms.PictureBox()
        Me.lvGroups = New System.Windows.Forms.ListView()
        Me.chkAskGroup = New System.Windows.Forms.CheckBox()
        Me.chkPreAnnAdv = New System.Windows.Forms.CheckBox()
        Me.chkNightRingStation = New System.Windows.Forms.CheckBox()
        Me.pbStorePlay = New System.Windows.Forms.PictureBox()
        Me.cboAnnounce = New System.Windows.Forms.ComboBox()
        Me.lblAnnounce = New System.Windows.Forms.Label()
        Me.cboPlayCount = New System.Windows.Forms.ComboBox()
        Me.cmdNone = New System.Windows.Forms.Button()
        Me.cmdAll = New System.Windows.Forms.Button()
        Me.lblGroups = New System.Windows.Forms.Label()
        Me.lblPlayCount = New System.Windows.Forms.Label()
        Me.chkStorePlay = New System.Windows.Forms.CheckBox()
        Me.PanelTrunk = New System.Windows.Forms.Panel()
        Me.cmdCopyExt = New System.Windows.Forms.Button()
        Me.cmdDeleteAll = New System.Windows.Forms.Button()
        Me.cmdDelete = New System.Windows.Forms.Button()
        Me.cmdEdit = New System.Windows.Forms.Button()
        Me.cmdAddRange = New System.Windows.Forms.Button()
        Me.cmdAdd = New System.Windows.Forms.Button()
        Me.lblExtensions = New System.Windows.Forms.Label()
        Me.lbExtensions = New System.Windows.Forms.ListBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cboSIPMode = New System.Windows.Forms.ComboBox()
        Me.lblSIPMode = New System.Windows.Forms.Label()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.cmdCopy = New System.Windows.Forms.Button()
        Me.cmdApply = New System.Windows.Forms.Button()
        Me.cmdDefaults = New System.Windows.Forms.Button()
        Me.cmdStatus = New System.Windows.Forms.Button()
        Me.cboTransport = New System.Windows.Forms.ComboBox()
        Me.lblTransport = New System.Windows.Forms.Label()
        Me.GroupBoxAlt = New System.Windows.Forms.GroupBox()
        Me.lblAltMessage = New System.Windows.Forms.Label()
        Me.txtRTPAltPort = New System.Windows.Forms.TextBox()
        Me.lblRTPAltPort = New System.Windows.Forms.Label()
        Me.PanelButtons = New System.Windows.Forms.Panel()
        Me.cmdSIPForward = New System.Windows.Forms.Button()
        Me.PanelTransport = New System.Windows.Forms.Panel()
        Me.PanelMode = New System.Windows.Forms.Panel()
        Me.PanelMain = New System.Windows.Forms.Panel()
        Me.VolumeContextMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuResetVolume = New System.Windows.Forms.ToolStripMenuItem()
        Me.GroupBoxSIP.SuspendLayout()
        CType(Me.tbSIPXmtVol, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbSIPRecVol, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dgServers, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelBasic.SuspendLayout()
        Me.PanelGeneral.SuspendLayout()
        Me.PanelControl.SuspendLayout()
        CType(Me.tbNightRingOffset, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelStation.SuspendLayout()
        CType(Me.pbGroupWarn, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbStorePlay, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelTrunk.SuspendLayout()
        Me.GroupBoxAlt.SuspendLayout()
        Me.PanelButtons.SuspendLayout()
        Me.PanelTransport.SuspendLayout()
        Me.PanelMode.SuspendLayout()
        Me.PanelMain.SuspendLayout()
        Me.VolumeContextMenu.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdCancel
        '
        Me.cmdCancel.Image = My.Resources.Resources.CancelSmall
        Me.cmdCancel.Location = New System.Drawing.Point(589, 2)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(78, 24)
        Me.cmdCancel.TabIndex = 5
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdCancel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        'GroupBoxSIP
        '
        Me.GroupBoxSIP.Controls.Add(Me.cboMaxCalls)
        Me.GroupBoxSIP.Controls.Add(Me.lblMaxCalls)
        Me.GroupBoxSIP.Controls.Add(Me.lblSIPXmtValue)
        Me.GroupBoxSIP.Controls.Add(Me.lblSIPXmtVol)
        Me.GroupBoxSIP.Controls.Add(Me.tbSIPXmtVol)
        Me.GroupBoxSIP.Controls.Add(Me.lblSIPRecValue)
        Me.GroupBoxSIP.Controls.Add(Me.lblSIPRecVol)
        Me.GroupBoxSIP.Controls.Add(Me.tbSIPRecVol)
        Me.GroupBoxSIP.Controls.Add(Me.cboRingTimeout)
        Me.GroupBoxSIP.Controls.Add(Me.lblRingTimeout)
        Me.GroupBoxSIP.Controls.Add(Me.cboEncryptMedia)
        Me.GroupBoxSIP.Controls.Add(Me.chkValidateCert)
        Me.GroupBoxSIP.Controls.Add(Me.txtKeepAlive)
        Me.GroupBoxSIP.Controls.Add(Me.lblBusyMessage)
        Me.GroupBoxSIP.Controls.Add(Me.lblKeepAlive)
        Me.GroupBoxSIP.Controls.Add(Me.lblOptionsTimer)
        Me.GroupBoxSIP.Controls.Add(Me.dgServers)
        Me.GroupBoxSIP.Controls.Add(Me.chkDNSSrv)
        Me.GroupBoxSIP.Controls.Add(Me.cboCallTimer)
        Me.GroupBoxSIP.Controls.Add(Me.lblCallTimer)
        Me.GroupBoxSIP.Controls.Add(Me.cboIdleTimeout)
        Me.GroupBoxSIP.Controls.Add(Me.lblIdleTimeout)
        Me.GroupBoxSIP.Controls.Add(Me.txtDesc)
        Me.GroupBoxSIP.Controls.Add(Me.lblDesc)
        Me.GroupBoxSIP.Controls.Add(Me.lblOutboundProxy)
        Me.GroupBoxSIP.Controls.Add(Me.txtOutboundProxy)
        Me.GroupBoxSIP.Controls.Add(Me.lblOutboundPort)
        Me.GroupBoxSIP.Controls.Add(Me.txtRealm)
        Me.GroupBoxSIP.Controls.Add(Me.lblRealm)
        Me.GroupBoxSIP.Controls.Add(Me.txtUserName)
        Me.GroupBoxSIP.Controls.Add(Me.lblUserName)
        Me.GroupBoxSIP.Controls.Add(Me.chkRegister)
        Me.GroupBoxSIP.Controls.Add(Me.lblProxyAddress)
        Me.GroupBoxSIP.Controls.Add(Me.txtSIPPort)
        Me.GroupBoxSIP.Controls.Add(Me.txtSecret)
        Me.GroupBoxSIP.Controls.Add(Me.txtPhoneNumber)
        Me.GroupBoxSIP.Controls.Add(Me.lblSecret)
        Me.GroupBoxSIP.Controls.Add(Me.lblPhoneNumber)
        Me.GroupBoxSIP.Controls.Add(Me.txtFwdBusy)
        Me.GroupBoxSIP.Controls.Add(Me.lblFwdBusy)
        Me.GroupBoxSIP.Controls.Add(Me.txtOptionsTimer)
        Me.GroupBoxSIP.Controls.Add(Me.txtOutboundPort)
        Me.GroupBoxSIP.Controls.Add(Me.lblSIPPort)
        Me.GroupBoxSIP.Controls.Add(Me.lblRTPAudioPort)
        Me.GroupBoxSIP.Controls.Add(Me.txtRTPAudioPort)
        Me.GroupBoxSIP.Controls.Add(Me.chkSRTP)
        Me.GroupBoxSIP.Controls.Add(Me.cboBusyMessage)
        Me.GroupBoxSIP.Controls.Add(Me.PanelBasic)
        Me.GroupBoxSIP.Controls.Add(Me.PanelStation)
        Me.GroupBoxSIP.Controls.Add(Me.PanelTrunk)
        Me.GroupBoxSIP.Location = New System.Drawing.Point(24, 30)
        Me.GroupBoxSIP.Name = "GroupBoxSIP"
        Me.GroupBoxSIP.Size = New System.Drawing.Size(624, 686)
        Me.GroupBoxSIP.TabIndex = 0
        Me.GroupBoxSIP.TabStop = False
        '
        'cboMaxCalls
        '
        Me.cboMaxCalls.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboMaxCalls.Location = New System.Drawing.Point(160, 255)
        Me.cboMaxCalls.Name = "cboMaxCalls"
        Me.cboMaxCalls.Size = New System.Drawing.Size(154, 21)
        Me.cboMaxCalls.TabIndex = 9
        Me.cboMaxCalls.Visible = False
        '
        'lblMaxCalls
        '
        Me.lblMaxCalls.Location = New System.Drawing.Point(16, 257)
        Me.lblMaxCalls.Name = "lblMaxCalls"
        Me.lblMaxCalls.Size = New System.Drawing.Size(136, 16)
        Me.lblMaxCalls.TabIndex = 31
        Me.lblMaxCalls.Text = "Max Calls:"
        Me.lblMaxCalls.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblMaxCalls.Visible = False
        '
        'lblSIPXmtValue
        '
        Me.lblSIPXmtValue.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblSIPXmtValue.Location = New System.Drawing.Point(577, 332)
        Me.lblSIPXmtValue.Name = "lblSIPXmtValue"
        Me.lblSIPXmtValue.Size = New System.Drawing.Size(36, 20)
        Me.lblSIPXmtValue.TabIndex = 38
        Me.lblSIPXmtValue.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblSIPXmtValue.Visible = False
        '
        'lblSIPXmtVol
        '
        Me.lblSIPXmtVol.Location = New System.Drawing.Point(325, 334)
        Me.lblSIPXmtVol.Name = "lblSIPXmtVol"
        Me.lblSIPXmtVol.Size = New System.Drawing.Size(130, 19)
        Me.lblSIPXmtVol.TabIndex = 37
        Me.lblSIPXmtVol.Text = "Output Volume:"
        Me.lblSIPXmtVol.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblSIPXmtVol.Visible = False
        '
        'tbSIPXmtVol
        '
        Me.tbSIPXmtVol.AutoSize = False
        Me.tbSIPXmtVol.Location = New System.Drawing.Point(461, 332)
        Me.tbSIPXmtVol.Maximum = 28
        Me.tbSIPXmtVol.Minimum = -48
        Me.tbSIPXmtVol.Name = "tbSIPXmtVol"
        Me.tbSIPXmtVol.Size = New System.Drawing.Size(110, 26)
        Me.tbSIPXmtVol.TabIndex = 16
        Me.tbSIPXmtVol.TickStyle = System.Windows.Forms.TickStyle.None
        Me.tbSIPXmtVol.Visible = False
        '
        'lblSIPRecValue
        '
        Me.lblSIPRecValue.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblSIPRecValue.Location = New System.Drawing.Point(278, 332)
        Me.lblSIPRecValue.Name = "lblSIPRecValue"
        Me.lblSIPRecValue.Size = New System.Drawing.Size(36, 20)
        Me.lblSIPRecValue.TabIndex = 36
        Me.lblSIPRecValue.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblSIPRecValue.Visible = False
        '
        'lblSIPRecVol
        '
        Me.lblSIPRecVol.Location = New System.Drawing.Point(16, 334)
        Me.lblSIPRecVol.Name = "lblSIPRecVol"
        Me.lblSIPRecVol.Size = New System.Drawing.Size(136, 19)
        Me.lblSIPRecVol.TabIndex = 35
        Me.lblSIPRecVol.Text = "Input Volume:"
        Me.lblSIPRecVol.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblSIPRecVol.Visible = False
        '
        'tbSIPRecVol
        '
        Me.tbSIPRecVol.AutoSize = False
        Me.tbSIPRecVol.Location = New System.Drawing.Point(160, 332)
        Me.tbSIPRecVol.Maximum = 28
        Me.tbSIPRecVol.Minimum = -48
        Me.tbSIPRecVol.Name = "tbSIPRecVol"
        Me.tbSIPRecVol.Size = New System.Drawing.Size(110, 26)
        Me.tbSIPRecVol.TabIndex = 15
        Me.tbSIPRecVol.TickStyle = System.Windows.Forms.TickStyle.None
        Me.tbSIPRecVol.Visible = False
        '
        'cboRingTimeout
        '
        Me.cboRingTimeout.Location = New System.Drawing.Point(459, 305)
        Me.cboRingTimeout.Name = "cboRingTimeout"
        Me.cboRingTimeout.Size = New System.Drawing.Size(154, 21)
        Me.cboRingTimeout.TabIndex = 14
        Me.cboRingTimeout.Visible = False
        '
        'lblRingTimeout
        '
        Me.lblRingTimeout.Location = New System.Drawing.Point(325, 306)
        Me.lblRingTimeout.Name = "lblRingTimeout"
        Me.lblRingTimeout.Size = New System.Drawing.Size(130, 19)
        Me.lblRingTimeout.TabIndex = 34
        Me.lblRingTimeout.Text = "Ring Timeout (secs):"
        Me.lblRingTimeout.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblRingTimeout.Visible = False
        '
        'cboEncryptMedia
        '
        Me.cboEncryptMedia.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboEncryptMedia.Location = New System.Drawing.Point(415, 255)
        Me.cboEncryptMedia.Name = "cboEncryptMedia"
        Me.cboEncryptMedia.Size = New System.Drawing.Size(198, 21)
        Me.cboEncryptMedia.TabIndex = 11
        Me.cboEncryptMedia.Visible = False
        '
        'chkValidateCert
        '
        Me.chkValidateCert.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkValidateCert.Location = New System.Drawing.Point(430, 118)
        Me.chkValidateCert.Name = "chkValidateCert"
        Me.chkValidateCert.Size = New System.Drawing.Size(183, 18)
        Me.chkValidateCert.TabIndex = 5
        Me.chkValidateCert.Text = "Validate Remote Certificate:"
        Me.chkValidateCert.Visible = False
        '
        'txtKeepAlive
        '
        Me.txtKeepAlive.Location = New System.Drawing.Point(160, 387)
        Me.txtKeepAlive.MaxLength = 5
        Me.txtKeepAlive.Name = "txtKeepAlive"
        Me.txtKeepAlive.Size = New System.Drawing.Size(154, 20)
        Me.txtKeepAlive.TabIndex = 19
        '
        'lblBusyMessage
        '
        Me.lblBusyMessage.Location = New System.Drawing.Point(16, 282)
        Me.lblBusyMessage.Name = "lblBusyMessage"
        Me.lblBusyMessage.Size = New System.Drawing.Size(136, 16)
        Me.lblBusyMessage.TabIndex = 32
        Me.lblBusyMessage.Text = "Busy Message:"
        Me.lblBusyMessage.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblKeepAlive
        '
        Me.lblKeepAlive.Location = New System.Drawing.Point(16, 389)
        Me.lblKeepAlive.Name = "lblKeepAlive"
        Me.lblKeepAlive.Size = New System.Drawing.Size(136, 16)
        Me.lblKeepAlive.TabIndex = 41
        Me.lblKeepAlive.Text = "Keep Alive Timer (secs):"
        Me.lblKeepAlive.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblOptionsTimer
        '
        Me.lblOptionsTimer.Location = New System.Drawing.Point(325, 389)
        Me.lblOptionsTimer.Name = "lblOptionsTimer"
        Me.lblOptionsTimer.Size = New System.Drawing.Size(130, 16)
        Me.lblOptionsTimer.TabIndex = 42
        Me.lblOptionsTimer.Text = "Options Timer (secs):"
        Me.lblOptionsTimer.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'dgServers
        '
        Me.dgServers.AllowUserToAddRows = False
        Me.dgServers.AllowUserToDeleteRows = False
        Me.dgServers.AllowUserToResizeColumns = False
        Me.dgServers.AllowUserToResizeRows = False
        Me.dgServers.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dgServers.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgServers.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colServer, Me.colPort, Me.colAlt})
        Me.dgServers.EnableHeadersVisualStyles = False
        Me.dgServers.Location = New System.Drawing.Point(160, 140)
        Me.dgServers.MultiSelect = False
        Me.dgServers.Name = "dgServers"
        Me.dgServers.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.dgServers.Size = New System.Drawing.Size(453, 112)
        Me.dgServers.TabIndex = 6
        '
        'colServer
        '
        Me.colServer.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colServer.HeaderText = "Server"
        Me.colServer.MaxInputLength = 64
        Me.colServer.Name = "colServer"
        Me.colServer.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.colServer.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'colPort
        '
        Me.colPort.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colPort.FillWeight = 50.0!
        Me.colPort.HeaderText = "Port"
        Me.colPort.MaxInputLength = 5
        Me.colPort.Name = "colPort"
        Me.colPort.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.colPort.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'colAlt
        '
        Me.colAlt.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colAlt.FillWeight = 50.0!
        Me.colAlt.HeaderText = "Alt Port"
        Me.colAlt.Name = "colAlt"
        Me.colAlt.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.colAlt.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.colAlt.Visible = False
        '
        'chkDNSSrv
        '
        Me.chkDNSSrv.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkDNSSrv.Location = New System.Drawing.Point(43, 207)
        Me.chkDNSSrv.Name = "chkDNSSrv"
        Me.chkDNSSrv.Size = New System.Drawing.Size(92, 20)
        Me.chkDNSSrv.TabIndex = 8
        Me.chkDNSSrv.Text = "DNS SRV:"
        '
        'cboCallTimer
        '
        Me.cboCallTimer.Location = New System.Drawing.Point(459, 435)
        Me.cboCallTimer.Name = "cboCallTimer"
        Me.cboCallTimer.Size = New System.Drawing.Size(154, 21)
        Me.cboCallTimer.TabIndex = 24
        Me.cboCallTimer.Visible = False
        '
        'lblCallTimer
        '
        Me.lblCallTimer.Location = New System.Drawing.Point(325, 436)
        Me.lblCallTimer.Name = "lblCallTimer"
        Me.lblCallTimer.Size = New System.Drawing.Size(130, 19)
        Me.lblCallTimer.TabIndex = 46
        Me.lblCallTimer.Text = "Max Call Timer (secs):"
        Me.lblCallTimer.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblCallTimer.Visible = False
        '
        'cboIdleTimeout
        '
        Me.cboIdleTimeout.Location = New System.Drawing.Point(459, 411)
        Me.cboIdleTimeout.Name = "cboIdleTimeout"
        Me.cboIdleTimeout.Size = New System.Drawing.Size(154, 21)
        Me.cboIdleTimeout.TabIndex = 22
        Me.cboIdleTimeout.Visible = False
        '
        'lblIdleTimeout
        '
        Me.lblIdleTimeout.Location = New System.Drawing.Point(325, 412)
        Me.lblIdleTimeout.Name = "lblIdleTimeout"
        Me.lblIdleTimeout.Size = New System.Drawing.Size(130, 19)
        Me.lblIdleTimeout.TabIndex = 44
        Me.lblIdleTimeout.Text = "Idle Timeout (secs):"
        Me.lblIdleTimeout.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblIdleTimeout.Visible = False
        '
        'txtDesc
        '
        Me.txtDesc.Location = New System.Drawing.Point(160, 42)
        Me.txtDesc.MaxLength = 30
        Me.txtDesc.Name = "txtDesc"
        Me.txtDesc.Size = New System.Drawing.Size(453, 20)
        Me.txtDesc.TabIndex = 1
        '
        'lblDesc
        '
        Me.lblDesc.Location = New System.Drawing.Point(16, 44)
        Me.lblDesc.Name = "lblDesc"
        Me.lblDesc.Size = New System.Drawing.Size(136, 16)
        Me.lblDesc.TabIndex = 26
        Me.lblDesc.Text = "Description:"
        Me.lblDesc.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblOutboundProxy
        '
        Me.lblOutboundProxy.Location = New System.Drawing.Point(16, 364)
        Me.lblOutboundProxy.Name = "lblOutboundProxy"
        Me.lblOutboundProxy.Size = New System.Drawing.Size(136, 16)
        Me.lblOutboundProxy.TabIndex = 39
        Me.lblOutboundProxy.Text = "Outbound Proxy:"
        Me.lblOutboundProxy.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtOutboundProxy
        '
        Me.txtOutboundProxy.Location = New System.Drawing.Point(160, 362)
        Me.txtOutboundProxy.MaxLength = 64
        Me.txtOutboundProxy.Name = "txtOutboundProxy"
        Me.txtOutboundProxy.Size = New System.Drawing.Size(154, 20)
        Me.txtOutboundProxy.TabIndex = 17
        '
        'lblOutboundPort
        '
        Me.lblOutboundPort.Location = New System.Drawing.Point(325, 364)
        Me.lblOutboundPort.Name = "lblOutboundPort"
        Me.lblOutboundPort.Size = New System.Drawing.Size(130, 16)
        Me.lblOutboundPort.TabIndex = 40
        Me.lblOutboundPort.Text = "Outbound Port:"
        Me.lblOutboundPort.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtRealm
        '
        Me.txtRealm.Location = New System.Drawing.Point(160, 117)
        Me.txtRealm.MaxLength = 32
        Me.txtRealm.Name = "txtRealm"
        Me.txtRealm.Size = New System.Drawing.Size(259, 20)
        Me.txtRealm.TabIndex = 4
        '
        'lblRealm
        '
        Me.lblRealm.Location = New System.Drawing.Point(16, 119)
        Me.lblRealm.Name = "lblRealm"
        Me.lblRealm.Size = New System.Drawing.Size(136, 16)
        Me.lblRealm.TabIndex = 29
        Me.lblRealm.Text = "Realm:"
        Me.lblRealm.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtUserName
        '
        Me.txtUserName.Font = New System.Drawing.Font("Consolas", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtUserName.Location = New System.Drawing.Point(160, 65)
        Me.txtUserName.MaxLength = 32
        Me.txtUserName.Name = "txtUserName"
        Me.txtUserName.Size = New System.Drawing.Size(453, 23)
        Me.txtUserName.TabIndex = 2
        '
        'lblUserName
        '
        Me.lblUserName.Location = New System.Drawing.Point(16, 68)
        Me.lblUserName.Name = "lblUserName"
        Me.lblUserName.Size = New System.Drawing.Size(136, 16)
        Me.lblUserName.TabIndex = 27
        Me.lblUserName.Text = "Authentication Name:"
        Me.lblUserName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkRegister
        '
        Me.chkRegister.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkRegister.Location = New System.Drawing.Point(43, 181)
        Me.chkRegister.Name = "chkRegister"
        Me.chkRegister.Size = New System.Drawing.Size(92, 20)
        Me.chkRegister.TabIndex = 7
        Me.chkRegister.Text = "Register:"
        '
        'lblProxyAddress
        '
        Me.lblProxyAddress.Location = New System.Drawing.Point(16, 142)
        Me.lblProxyAddress.Name = "lblProxyAddress"
        Me.lblProxyAddress.Size = New System.Drawing.Size(136, 16)
        Me.lblProxyAddress.TabIndex = 30
        Me.lblProxyAddress.Text = "SIP Servers:"
        Me.lblProxyAddress.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtSIPPort
        '
        Me.txtSIPPort.Location = New System.Drawing.Point(160, 411)
        Me.txtSIPPort.MaxLength = 5
        Me.txtSIPPort.Name = "txtSIPPort"
        Me.txtSIPPort.Size = New System.Drawing.Size(154, 20)
        Me.txtSIPPort.TabIndex = 21
        '
        'txtSecret
        '
        Me.txtSecret.Font = New System.Drawing.Font("Consolas", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSecret.Location = New System.Drawing.Point(160, 91)
        Me.txtSecret.MaxLength = 32
        Me.txtSecret.Name = "txtSecret"
        Me.txtSecret.Size = New System.Drawing.Size(453, 23)
        Me.txtSecret.TabIndex = 3
        '
        'txtPhoneNumber
        '
        Me.txtPhoneNumber.Font = New System.Drawing.Font("Consolas", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPhoneNumber.Location = New System.Drawing.Point(160, 16)
        Me.txtPhoneNumber.MaxLength = 32
        Me.txtPhoneNumber.Name = "txtPhoneNumber"
        Me.txtPhoneNumber.Size = New System.Drawing.Size(453, 23)
        Me.txtPhoneNumber.TabIndex = 0
        '
        'lblSecret
        '
        Me.lblSecret.Location = New System.Drawing.Point(16, 94)
        Me.lblSecret.Name = "lblSecret"
        Me.lblSecret.Size = New System.Drawing.Size(136, 16)
        Me.lblSecret.TabIndex = 28
        Me.lblSecret.Text = "Secret:"
        Me.lblSecret.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblPhoneNumber
        '
        Me.lblPhoneNumber.Location = New System.Drawing.Point(16, 19)
        Me.lblPhoneNumber.Name = "lblPhoneNumber"
        Me.lblPhoneNumber.Size = New System.Drawing.Size(136, 16)
        Me.lblPhoneNumber.TabIndex = 25
        Me.lblPhoneNumber.Text = "Phone Number:"
        Me.lblPhoneNumber.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtFwdBusy
        '
        Me.txtFwdBusy.Location = New System.Drawing.Point(160, 305)
        Me.txtFwdBusy.MaxLength = 64
        Me.txtFwdBusy.Name = "txtFwdBusy"
        Me.txtFwdBusy.Size = New System.Drawing.Size(154, 20)
        Me.txtFwdBusy.TabIndex = 13
        '
        'lblFwdBusy
        '
        Me.lblFwdBusy.Location = New System.Drawing.Point(16, 307)
        Me.lblFwdBusy.Name = "lblFwdBusy"
        Me.lblFwdBusy.Size = New System.Drawing.Size(136, 16)
        Me.lblFwdBusy.TabIndex = 33
        Me.lblFwdBusy.Text = "Call Fwd Busy ( 302 ):"
        Me.lblFwdBusy.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtOptionsTimer
        '
        Me.txtOptionsTimer.Location = New System.Drawing.Point(459, 387)
        Me.txtOptionsTimer.MaxLength = 5
        Me.txtOptionsTimer.Name = "txtOptionsTimer"
        Me.txtOptionsTimer.Size = New System.Drawing.Size(154, 20)
        Me.txtOptionsTimer.TabIndex = 20
        '
        'txtOutboundPort
        '
        Me.txtOutboundPort.Location = New System.Drawing.Point(459, 362)
        Me.txtOutboundPort.MaxLength = 5
        Me.txtOutboundPort.Name = "txtOutboundPort"
        Me.txtOutboundPort.Size = New System.Drawing.Size(154, 20)
        Me.txtOutboundPort.TabIndex = 18
        '
        'lblSIPPort
        '
        Me.lblSIPPort.Location = New System.Drawing.Point(16, 413)
        Me.lblSIPPort.Name = "lblSIPPort"
        Me.lblSIPPort.Size = New System.Drawing.Size(136, 16)
        Me.lblSIPPort.TabIndex = 43
        Me.lblSIPPort.Text = "SIP Port:"
        Me.lblSIPPort.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblRTPAudioPort
        '
        Me.lblRTPAudioPort.Location = New System.Drawing.Point(16, 437)
        Me.lblRTPAudioPort.Name = "lblRTPAudioPort"
        Me.lblRTPAudioPort.Size = New System.Drawing.Size(136, 16)
        Me.lblRTPAudioPort.TabIndex = 45
        Me.lblRTPAudioPort.Text = "RTP Port:"
        Me.lblRTPAudioPort.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtRTPAudioPort
        '
        Me.txtRTPAudioPort.Location = New System.Drawing.Point(160, 435)
        Me.txtRTPAudioPort.MaxLength = 5
        Me.txtRTPAudioPort.Name = "txtRTPAudioPort"
        Me.txtRTPAudioPort.Size = New System.Drawing.Size(154, 20)
        Me.txtRTPAudioPort.TabIndex = 23
        '
        'chkSRTP
        '
        Me.chkSRTP.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkSRTP.Location = New System.Drawing.Point(325, 257)
        Me.chkSRTP.Name = "chkSRTP"
        Me.chkSRTP.Size = New System.Drawing.Size(85, 18)
        Me.chkSRTP.TabIndex = 10
        Me.chkSRTP.Text = "SRTP:"
        Me.chkSRTP.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkSRTP.Visible = False
        '
        'cboBusyMessage
        '
        Me.cboBusyMessage.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboBusyMessage.Location = New System.Drawing.Point(160, 280)
        Me.cboBusyMessage.Name = "cboBusyMessage"
        Me.cboBusyMessage.Size = New System.Drawing.Size(453, 21)
        Me.cboBusyMessage.TabIndex = 12
        '
        'PanelBasic
        '
        Me.PanelBasic.Controls.Add(Me.PanelGeneral)
        Me.PanelBasic.Controls.Add(Me.PanelControl)
        Me.PanelBasic.Controls.Add(Me.lblNightRingOffsetValue)
        Me.PanelBasic.Controls.Add(Me.lblNightRingOffset)
        Me.PanelBasic.Controls.Add(Me.tbNightRingOffset)
        Me.PanelBasic.Controls.Add(Me.lblNightRingTone)
        Me.PanelBasic.Controls.Add(Me.cboNightRingTone)
        Me.PanelBasic.Controls.Add(Me.chkReqDialCode)
        Me.PanelBasic.Controls.Add(Me.txtCIDName)
        Me.PanelBasic.Controls.Add(Me.lblCIDName)
        Me.PanelBasic.Controls.Add(Me.txtCIDNumber)
        Me.PanelBasic.Controls.Add(Me.lblCIDNumber)
        Me.PanelBasic.Controls.Add(Me.chkSendAudio)
        Me.PanelBasic.Controls.Add(Me.cboStrobeGroup)
        Me.PanelBasic.Controls.Add(Me.lblStrobeGroup)
        Me.PanelBasic.Controls.Add(Me.lblRTPVideoPort)
        Me.PanelBasic.Controls.Add(Me.cboRTPVideoPayload)
        Me.PanelBasic.Controls.Add(Me.txtRTPVideoPort)
        Me.PanelBasic.Controls.Add(Me.lblRTPVideoPayload)
        Me.PanelBasic.Controls.Add(Me.chkNightRingBasic)
        Me.PanelBasic.Controls.Add(Me.cboNightRingGroup)
        Me.PanelBasic.Controls.Add(Me.lblNightRingGroup)
        Me.PanelBasic.Location = New System.Drawing.Point(6, 458)
        Me.PanelBasic.Name = "PanelBasic"
        Me.PanelBasic.Size = New System.Drawing.Size(612, 224)
        Me.PanelBasic.TabIndex = 47
        Me.PanelBasic.Visible = False
        '
        'PanelGeneral
        '
        Me.PanelGeneral.Controls.Add(Me.txtAutoDest)
        Me.PanelGeneral.Controls.Add(Me.cboCallPriority)
        Me.PanelGeneral.Controls.Add(Me.lblCallPriority)
        Me.PanelGeneral.Controls.Add(Me.cboRelayTone)
        Me.PanelGeneral.Controls.Add(Me.lstVIPChannels)
        Me.PanelGeneral.Controls.Add(Me.lblRelayTone)
        Me.PanelGeneral.Controls.Add(Me.lblVIPChannels)
        Me.PanelGeneral.Controls.Add(Me.chkVOXSilence)
        Me.PanelGeneral.Controls.Add(Me.txtSecAutoDest)
        Me.PanelGeneral.Controls.Add(Me.lblSecAutoDest)
        Me.PanelGeneral.Controls.Add(Me.lblAutoDest)
        Me.PanelGeneral.Controls.Add(Me.chkPreAnnBasic)
        Me.PanelGeneral.Location = New System.Drawing.Point(0, 79)
        Me.PanelGeneral.Name = "PanelGeneral"
        Me.PanelGeneral.Size = New System.Drawing.Size(612, 145)
        Me.PanelGeneral.TabIndex = 20
        Me.PanelGeneral.Visible = False
        '
        'txtAutoDest
        '
        Me.txtAutoDest.Location = New System.Drawing.Point(154, 3)
        Me.txtAutoDest.MaxLength = 64
        Me.txtAutoDest.Name = "txtAutoDest"
        Me.txtAutoDest.Size = New System.Drawing.Size(453, 20)
        Me.txtAutoDest.TabIndex = 0
        Me.txtAutoDest.Visible = False
        '
        'cboCallPriority
        '
        Me.cboCallPriority.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboCallPriority.Location = New System.Drawing.Point(453, 51)
        Me.cboCallPriority.Name = "cboCallPriority"
        Me.cboCallPriority.Size = New System.Drawing.Size(154, 21)
        Me.cboCallPriority.TabIndex = 4
        Me.cboCallPriority.Visible = False
        '
        'lblCallPriority
        '
        Me.lblCallPriority.Location = New System.Drawing.Point(319, 53)
        Me.lblCallPriority.Name = "lblCallPriority"
        Me.lblCallPriority.Size = New System.Drawing.Size(130, 16)
        Me.lblCallPriority.TabIndex = 10
        Me.lblCallPriority.Text = "Channel Priority:"
        Me.lblCallPriority.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblCallPriority.Visible = False
        '
        'cboRelayTone
        '
        Me.cboRelayTone.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboRelayTone.Location = New System.Drawing.Point(154, 51)
        Me.cboRelayTone.Name = "cboRelayTone"
        Me.cboRelayTone.Size = New System.Drawing.Size(154, 21)
        Me.cboRelayTone.TabIndex = 3
        Me.cboRelayTone.Visible = False
        '
        'lstVIPChannels
        '
        Me.lstVIPChannels.CheckBoxes = True
        Me.lstVIPChannels.HideSelection = False
        Me.lstVIPChannels.Location = New System.Drawing.Point(154, 75)
        Me.lstVIPChannels.Name = "lstVIPChannels"
        Me.lstVIPChannels.Size = New System.Drawing.Size(154, 66)
        Me.lstVIPChannels.TabIndex = 5
        Me.lstVIPChannels.UseCompatibleStateImageBehavior = False
        Me.lstVIPChannels.View = System.Windows.Forms.View.List
        Me.lstVIPChannels.Visible = False
        '
        'lblRelayTone
        '
        Me.lblRelayTone.Location = New System.Drawing.Point(10, 53)
        Me.lblRelayTone.Name = "lblRelayTone"
        Me.lblRelayTone.Size = New System.Drawing.Size(136, 16)
        Me.lblRelayTone.TabIndex = 9
        Me.lblRelayTone.Text = "Relay Activation Key:"
        Me.lblRelayTone.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblRelayTone.Visible = False
        '
        'lblVIPChannels
        '
        Me.lblVIPChannels.Location = New System.Drawing.Point(10, 100)
        Me.lblVIPChannels.Name = "lblVIPChannels"
        Me.lblVIPChannels.Size = New System.Drawing.Size(136, 16)
        Me.lblVIPChannels.TabIndex = 11
        Me.lblVIPChannels.Text = "Allowed VIP Channels:"
        Me.lblVIPChannels.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblVIPChannels.Visible = False
        '
        'chkVOXSilence
        '
        Me.chkVOXSilence.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkVOXSilence.Location = New System.Drawing.Point(319, 76)
        Me.chkVOXSilence.Name = "chkVOXSilence"
        Me.chkVOXSilence.Size = New System.Drawing.Size(165, 20)
        Me.chkVOXSilence.TabIndex = 6
        Me.chkVOXSilence.Text = "VOX Silence Suppression:"
        Me.chkVOXSilence.Visible = False
        '
        'txtSecAutoDest
        '
        Me.txtSecAutoDest.Location = New System.Drawing.Point(154, 27)
        Me.txtSecAutoDest.MaxLength = 64
        Me.txtSecAutoDest.Name = "txtSecAutoDest"
        Me.txtSecAutoDest.Size = New System.Drawing.Size(453, 20)
        Me.txtSecAutoDest.TabIndex = 1
        Me.txtSecAutoDest.Visible = False
        '
        'lblSecAutoDest
        '
        Me.lblSecAutoDest.Location = New System.Drawing.Point(10, 29)
        Me.lblSecAutoDest.Name = "lblSecAutoDest"
        Me.lblSecAutoDest.Size = New System.Drawing.Size(136, 16)
        Me.lblSecAutoDest.TabIndex = 8
        Me.lblSecAutoDest.Text = "Sec Auto Destination:"
        Me.lblSecAutoDest.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblSecAutoDest.Visible = False
        '
        'lblAutoDest
        '
        Me.lblAutoDest.Location = New System.Drawing.Point(10, 5)
        Me.lblAutoDest.Name = "lblAutoDest"
        Me.lblAutoDest.Size = New System.Drawing.Size(136, 16)
        Me.lblAutoDest.TabIndex = 7
        Me.lblAutoDest.Text = "Auto Destination:"
        Me.lblAutoDest.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblAutoDest.Visible = False
        '
        'chkPreAnnBasic
        '
        Me.chkPreAnnBasic.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkPreAnnBasic.Location = New System.Drawing.Point(9, 53)
        Me.chkPreAnnBasic.Name = "chkPreAnnBasic"
        Me.chkPreAnnBasic.Size = New System.Drawing.Size(160, 20)
        Me.chkPreAnnBasic.TabIndex = 2
        Me.chkPreAnnBasic.Text = "Pre-Announce Tone:"
        Me.chkPreAnnBasic.Visible = False
        '
        'PanelControl
        '
        Me.PanelControl.Controls.Add(Me.cboSwitchActivate)
        Me.PanelControl.Controls.Add(Me.cboSwitchKey)
        Me.PanelControl.Controls.Add(Me.cboInterKeyTimeout)
        Me.PanelControl.Controls.Add(Me.cboFirstKeyTimeout)
        Me.PanelControl.Controls.Add(Me.cboSwitchDeactivate)
        Me.PanelControl.Controls.Add(Me.cboRelayDeactivate)
        Me.PanelControl.Controls.Add(Me.cboRelayActivate)
        Me.PanelControl.Controls.Add(Me.cboRelayKey)
        Me.PanelControl.Controls.Add(Me.cboStartKey)
        Me.PanelControl.Controls.Add(Me.txtPassCode)
        Me.PanelControl.Controls.Add(Me.lblSwitchDeactivate)
        Me.PanelControl.Controls.Add(Me.lblSwitchActivate)
        Me.PanelControl.Controls.Add(Me.lblSwitchKey)
        Me.PanelControl.Controls.Add(Me.lblInterKeyTimeout)
        Me.PanelControl.Controls.Add(Me.lblFirstKeyTimeout)
        Me.PanelControl.Controls.Add(Me.lblRelayDeactivate)
        Me.PanelControl.Controls.Add(Me.lblRelayActivate)
        Me.PanelControl.Controls.Add(Me.lblRelayKey)
        Me.PanelControl.Controls.Add(Me.lblStartKey)
        Me.PanelControl.Controls.Add(Me.lblPassCode)
        Me.PanelControl.Location = New System.Drawing.Point(0, 79)
        Me.PanelControl.Name = "PanelControl"
        Me.PanelControl.Size = New System.Drawing.Size(612, 145)
        Me.PanelControl.TabIndex = 21
        Me.PanelControl.Visible = False
        '
        'cboSwitchActivate
        '
        Me.cboSwitchActivate.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSwitchActivate.FormattingEnabled = True
        Me.cboSwitchActivate.Location = New System.Drawing.Point(508, 78)
        Me.cboSwitchActivate.Name = "cboSwitchActivate"
        Me.cboSwitchActivate.Size = New System.Drawing.Size(98, 21)
        Me.cboSwitchActivate.TabIndex = 8
        '
        'cboSwitchKey
        '
        Me.cboSwitchKey.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSwitchKey.FormattingEnabled = True
        Me.cboSwitchKey.Location = New System.Drawing.Point(508, 53)
        Me.cboSwitchKey.Name = "cboSwitchKey"
        Me.cboSwitchKey.Size = New System.Drawing.Size(98, 21)
        Me.cboSwitchKey.TabIndex = 7
        '
        'cboInterKeyTimeout
        '
        Me.cboInterKeyTimeout.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboInterKeyTimeout.FormattingEnabled = True
        Me.cboInterKeyTimeout.Location = New System.Drawing.Point(508, 28)
        Me.cboInterKeyTimeout.Name = "cboInterKeyTimeout"
        Me.cboInterKeyTimeout.Size = New System.Drawing.Size(98, 21)
        Me.cboInterKeyTimeout.TabIndex = 6
        '
        'cboFirstKeyTimeout
        '
        Me.cboFirstKeyTimeout.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboFirstKeyTimeout.FormattingEnabled = True
        Me.cboFirstKeyTimeout.Location = New System.Drawing.Point(508, 3)
        Me.cboFirstKeyTimeout.Name = "cboFirstKeyTimeout"
        Me.cboFirstKeyTimeout.Size = New System.Drawing.Size(98, 21)
        Me.cboFirstKeyTimeout.TabIndex = 5
        '
        'cboSwitchDeactivate
        '
        Me.cboSwitchDeactivate.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSwitchDeactivate.FormattingEnabled = True
        Me.cboSwitchDeactivate.Location = New System.Drawing.Point(508, 103)
        Me.cboSwitchDeactivate.Name = "cboSwitchDeactivate"
        Me.cboSwitchDeactivate.Size = New System.Drawing.Size(98, 21)
        Me.cboSwitchDeactivate.TabIndex = 9
        '
        'cboRelayDeactivate
        '
        Me.cboRelayDeactivate.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboRelayDeactivate.FormattingEnabled = True
        Me.cboRelayDeactivate.Location = New System.Drawing.Point(154, 103)
        Me.cboRelayDeactivate.Name = "cboRelayDeactivate"
        Me.cboRelayDeactivate.Size = New System.Drawing.Size(154, 21)
        Me.cboRelayDeactivate.TabIndex = 4
        '
        'cboRelayActivate
        '
        Me.cboRelayActivate.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboRelayActivate.FormattingEnabled = True
        Me.cboRelayActivate.Location = New System.Drawing.Point(154, 78)
        Me.cboRelayActivate.Name = "cboRelayActivate"
        Me.cboRelayActivate.Size = New System.Drawing.Size(154, 21)
        Me.cboRelayActivate.TabIndex = 3
        '
        'cboRelayKey
        '
        Me.cboRelayKey.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboRelayKey.FormattingEnabled = True
        Me.cboRelayKey.Location = New System.Drawing.Point(154, 53)
        Me.cboRelayKey.Name = "cboRelayKey"
        Me.cboRelayKey.Size = New System.Drawing.Size(154, 21)
        Me.cboRelayKey.TabIndex = 2
        '
        'cboStartKey
        '
        Me.cboStartKey.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboStartKey.FormattingEnabled = True
        Me.cboStartKey.Location = New System.Drawing.Point(154, 28)
        Me.cboStartKey.Name = "cboStartKey"
        Me.cboStartKey.Size = New System.Drawing.Size(154, 21)
        Me.cboStartKey.TabIndex = 1
        '
        'txtPassCode
        '
        Me.txtPassCode.Location = New System.Drawing.Point(154, 3)
        Me.txtPassCode.MaxLength = 5
        Me.txtPassCode.Name = "txtPassCode"
        Me.txtPassCode.Size = New System.Drawing.Size(154, 20)
        Me.txtPassCode.TabIndex = 0
        '
        'lblSwitchDeactivate
        '
        Me.lblSwitchDeactivate.Location = New System.Drawing.Point(319, 105)
        Me.lblSwitchDeactivate.Name = "lblSwitchDeactivate"
        Me.lblSwitchDeactivate.Size = New System.Drawing.Size(183, 16)
        Me.lblSwitchDeactivate.TabIndex = 19
        Me.lblSwitchDeactivate.Text = "Control Group Deactivate Key:"
        Me.lblSwitchDeactivate.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblSwitchActivate
        '
        Me.lblSwitchActivate.Location = New System.Drawing.Point(319, 80)
        Me.lblSwitchActivate.Name = "lblSwitchActivate"
        Me.lblSwitchActivate.Size = New System.Drawing.Size(183, 16)
        Me.lblSwitchActivate.TabIndex = 18
        Me.lblSwitchActivate.Text = "Control Group Activate Key:"
        Me.lblSwitchActivate.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblSwitchKey
        '
        Me.lblSwitchKey.Location = New System.Drawing.Point(319, 55)
        Me.lblSwitchKey.Name = "lblSwitchKey"
        Me.lblSwitchKey.Size = New System.Drawing.Size(183, 16)
        Me.lblSwitchKey.TabIndex = 17
        Me.lblSwitchKey.Text = "Control Group Key:"
        Me.lblSwitchKey.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblInterKeyTimeout
        '
        Me.lblInterKeyTimeout.Location = New System.Drawing.Point(319, 30)
        Me.lblInterKeyTimeout.Name = "lblInterKeyTimeout"
        Me.lblInterKeyTimeout.Size = New System.Drawing.Size(183, 16)
        Me.lblInterKeyTimeout.TabIndex = 16
        Me.lblInterKeyTimeout.Text = "Inter Key Timeout (secs):"
        Me.lblInterKeyTimeout.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblFirstKeyTimeout
        '
        Me.lblFirstKeyTimeout.Location = New System.Drawing.Point(319, 5)
        Me.lblFirstKeyTimeout.Name = "lblFirstKeyTimeout"
        Me.lblFirstKeyTimeout.Size = New System.Drawing.Size(183, 16)
        Me.lblFirstKeyTimeout.TabIndex = 15
        Me.lblFirstKeyTimeout.Text = "First Key Timeout (secs):"
        Me.lblFirstKeyTimeout.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblRelayDeactivate
        '
        Me.lblRelayDeactivate.Location = New System.Drawing.Point(10, 105)
        Me.lblRelayDeactivate.Name = "lblRelayDeactivate"
        Me.lblRelayDeactivate.Size = New System.Drawing.Size(136, 16)
        Me.lblRelayDeactivate.TabIndex = 14
        Me.lblRelayDeactivate.Text = "Relay Deactivate Key:"
        Me.lblRelayDeactivate.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblRelayActivate
        '
        Me.lblRelayActivate.Location = New System.Drawing.Point(10, 80)
        Me.lblRelayActivate.Name = "lblRelayActivate"
        Me.lblRelayActivate.Size = New System.Drawing.Size(136, 16)
        Me.lblRelayActivate.TabIndex = 13
        Me.lblRelayActivate.Text = "Relay Activate Key:"
        Me.lblRelayActivate.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblRelayKey
        '
        Me.lblRelayKey.Location = New System.Drawing.Point(10, 55)
        Me.lblRelayKey.Name = "lblRelayKey"
        Me.lblRelayKey.Size = New System.Drawing.Size(136, 16)
        Me.lblRelayKey.TabIndex = 12
        Me.lblRelayKey.Text = "Relay Key:"
        Me.lblRelayKey.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblStartKey
        '
        Me.lblStartKey.Location = New System.Drawing.Point(10, 30)
        Me.lblStartKey.Name = "lblStartKey"
        Me.lblStartKey.Size = New System.Drawing.Size(136, 16)
        Me.lblStartKey.TabIndex = 11
        Me.lblStartKey.Text = "Start Key:"
        Me.lblStartKey.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblPassCode
        '
        Me.lblPassCode.Location = New System.Drawing.Point(10, 5)
        Me.lblPassCode.Name = "lblPassCode"
        Me.lblPassCode.Size = New System.Drawing.Size(136, 16)
        Me.lblPassCode.TabIndex = 10
        Me.lblPassCode.Text = "Access Passcode:"
        Me.lblPassCode.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblNightRingOffsetValue
        '
        Me.lblNightRingOffsetValue.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblNightRingOffsetValue.Location = New System.Drawing.Point(571, 27)
        Me.lblNightRingOffsetValue.Name = "lblNightRingOffsetValue"
        Me.lblNightRingOffsetValue.Size = New System.Drawing.Size(36, 20)
        Me.lblNightRingOffsetValue.TabIndex = 16
        Me.lblNightRingOffsetValue.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblNightRingOffsetValue.Visible = False
        '
        'lblNightRingOffset
        '
        Me.lblNightRingOffset.Location = New System.Drawing.Point(319, 29)
        Me.lblNightRingOffset.Name = "lblNightRingOffset"
        Me.lblNightRingOffset.Size = New System.Drawing.Size(130, 19)
        Me.lblNightRingOffset.TabIndex = 15
        Me.lblNightRingOffset.Text = "Night Ring Offset:"
        Me.lblNightRingOffset.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblNightRingOffset.Visible = False
        '
        'tbNightRingOffset
        '
        Me.tbNightRingOffset.AutoSize = False
        Me.tbNightRingOffset.Location = New System.Drawing.Point(455, 27)
        Me.tbNightRingOffset.Maximum = 12
        Me.tbNightRingOffset.Minimum = -12
        Me.tbNightRingOffset.Name = "tbNightRingOffset"
        Me.tbNightRingOffset.Size = New System.Drawing.Size(110, 25)
        Me.tbNightRingOffset.TabIndex = 5
        Me.tbNightRingOffset.TickStyle = System.Windows.Forms.TickStyle.None
        Me.tbNightRingOffset.Visible = False
        '
        'lblNightRingTone
        '
        Me.lblNightRingTone.Location = New System.Drawing.Point(10, 31)
        Me.lblNightRingTone.Name = "lblNightRingTone"
        Me.lblNightRingTone.Size = New System.Drawing.Size(136, 16)
        Me.lblNightRingTone.TabIndex = 14
        Me.lblNightRingTone.Text = "Night Ring Tone:"
        Me.lblNightRingTone.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblNightRingTone.Visible = False
        '
        'cboNightRingTone
        '
        Me.cboNightRingTone.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboNightRingTone.Location = New System.Drawing.Point(154, 29)
        Me.cboNightRingTone.Name = "cboNightRingTone"
        Me.cboNightRingTone.Size = New System.Drawing.Size(154, 21)
        Me.cboNightRingTone.TabIndex = 4
        Me.cboNightRingTone.Visible = False
        '
        'chkReqDialCode
        '
        Me.chkReqDialCode.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkReqDialCode.Location = New System.Drawing.Point(9, 31)
        Me.chkReqDialCode.Name = "chkReqDialCode"
        Me.chkReqDialCode.Size = New System.Drawing.Size(160, 17)
        Me.chkReqDialCode.TabIndex = 6
        Me.chkReqDialCode.Text = "Secondary Dial Tone:"
        Me.chkReqDialCode.Visible = False
        '
        'txtCIDName
        '
        Me.txtCIDName.Location = New System.Drawing.Point(453, 57)
        Me.txtCIDName.MaxLength = 15
        Me.txtCIDName.Name = "txtCIDName"
        Me.txtCIDName.Size = New System.Drawing.Size(154, 20)
        Me.txtCIDName.TabIndex = 8
        '
        'lblCIDName
        '
        Me.lblCIDName.Location = New System.Drawing.Point(319, 59)
        Me.lblCIDName.Name = "lblCIDName"
        Me.lblCIDName.Size = New System.Drawing.Size(130, 16)
        Me.lblCIDName.TabIndex = 18
        Me.lblCIDName.Text = "Caller ID Name:"
        Me.lblCIDName.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtCIDNumber
        '
        Me.txtCIDNumber.Location = New System.Drawing.Point(154, 57)
        Me.txtCIDNumber.MaxLength = 10
        Me.txtCIDNumber.Name = "txtCIDNumber"
        Me.txtCIDNumber.Size = New System.Drawing.Size(154, 20)
        Me.txtCIDNumber.TabIndex = 7
        '
        'lblCIDNumber
        '
        Me.lblCIDNumber.Location = New System.Drawing.Point(10, 59)
        Me.lblCIDNumber.Name = "lblCIDNumber"
        Me.lblCIDNumber.Size = New System.Drawing.Size(136, 16)
        Me.lblCIDNumber.TabIndex = 17
        Me.lblCIDNumber.Text = "Caller ID Number:"
        Me.lblCIDNumber.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkSendAudio
        '
        Me.chkSendAudio.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkSendAudio.Location = New System.Drawing.Point(453, 58)
        Me.chkSendAudio.Name = "chkSendAudio"
        Me.chkSendAudio.Size = New System.Drawing.Size(152, 17)
        Me.chkSendAudio.TabIndex = 10
        Me.chkSendAudio.Text = "Send Night Ring Audio:"
        Me.chkSendAudio.Visible = False
        '
        'cboStrobeGroup
        '
        Me.cboStrobeGroup.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboStrobeGroup.Location = New System.Drawing.Point(154, 56)
        Me.cboStrobeGroup.Name = "cboStrobeGroup"
        Me.cboStrobeGroup.Size = New System.Drawing.Size(278, 21)
        Me.cboStrobeGroup.TabIndex = 9
        Me.cboStrobeGroup.Visible = False
        '
        'lblStrobeGroup
        '
        Me.lblStrobeGroup.Location = New System.Drawing.Point(10, 58)
        Me.lblStrobeGroup.Name = "lblStrobeGroup"
        Me.lblStrobeGroup.Size = New System.Drawing.Size(136, 16)
        Me.lblStrobeGroup.TabIndex = 19
        Me.lblStrobeGroup.Text = "Activate Strobe Group:"
        Me.lblStrobeGroup.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblStrobeGroup.Visible = False
        '
        'lblRTPVideoPort
        '
        Me.lblRTPVideoPort.Location = New System.Drawing.Point(10, 5)
        Me.lblRTPVideoPort.Name = "lblRTPVideoPort"
        Me.lblRTPVideoPort.Size = New System.Drawing.Size(136, 16)
        Me.lblRTPVideoPort.TabIndex = 11
        Me.lblRTPVideoPort.Text = "RTP Video Port:"
        Me.lblRTPVideoPort.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblRTPVideoPort.Visible = False
        '
        'cboRTPVideoPayload
        '
        Me.cboRTPVideoPayload.Location = New System.Drawing.Point(453, 3)
        Me.cboRTPVideoPayload.Name = "cboRTPVideoPayload"
        Me.cboRTPVideoPayload.Size = New System.Drawing.Size(154, 21)
        Me.cboRTPVideoPayload.TabIndex = 1
        Me.cboRTPVideoPayload.Visible = False
        '
        'txtRTPVideoPort
        '
        Me.txtRTPVideoPort.Location = New System.Drawing.Point(154, 3)
        Me.txtRTPVideoPort.MaxLength = 5
        Me.txtRTPVideoPort.Name = "txtRTPVideoPort"
        Me.txtRTPVideoPort.Size = New System.Drawing.Size(154, 20)
        Me.txtRTPVideoPort.TabIndex = 0
        Me.txtRTPVideoPort.Visible = False
        '
        'lblRTPVideoPayload
        '
        Me.lblRTPVideoPayload.Location = New System.Drawing.Point(319, 4)
        Me.lblRTPVideoPayload.Name = "lblRTPVideoPayload"
        Me.lblRTPVideoPayload.Size = New System.Drawing.Size(130, 19)
        Me.lblRTPVideoPayload.TabIndex = 12
        Me.lblRTPVideoPayload.Text = "RTP Video Payload:"
        Me.lblRTPVideoPayload.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblRTPVideoPayload.Visible = False
        '
        'chkNightRingBasic
        '
        Me.chkNightRingBasic.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkNightRingBasic.Location = New System.Drawing.Point(9, 5)
        Me.chkNightRingBasic.Name = "chkNightRingBasic"
        Me.chkNightRingBasic.Size = New System.Drawing.Size(160, 17)
        Me.chkNightRingBasic.TabIndex = 2
        Me.chkNightRingBasic.Text = "Night Ring:"
        Me.chkNightRingBasic.Visible = False
        '
        'cboNightRingGroup
        '
        Me.cboNightRingGroup.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboNightRingGroup.Location = New System.Drawing.Point(453, 3)
        Me.cboNightRingGroup.Name = "cboNightRingGroup"
        Me.cboNightRingGroup.Size = New System.Drawing.Size(154, 21)
        Me.cboNightRingGroup.TabIndex = 3
        Me.cboNightRingGroup.Visible = False
        '
        'lblNightRingGroup
        '
        Me.lblNightRingGroup.Location = New System.Drawing.Point(319, 4)
        Me.lblNightRingGroup.Name = "lblNightRingGroup"
        Me.lblNightRingGroup.Size = New System.Drawing.Size(130, 19)
        Me.lblNightRingGroup.TabIndex = 13
        Me.lblNightRingGroup.Text = "Night Ring Group:"
        Me.lblNightRingGroup.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblNightRingGroup.Visible = False
        '
        'PanelStation
        '
        Me.PanelStation.Controls.Add(Me.pbGroupWarn)
        Me.PanelStation.Controls.Add(Me.lvGroups)
        Me.PanelStation.Controls.Add(Me.chkAskGroup)
        Me.PanelStation.Controls.Add(Me.chkPreAnnAdv)
        Me.PanelStation.Controls.Add(Me.chkNightRingStation)
        Me.PanelStation.Controls.Add(Me.pbStorePlay)
        Me.PanelStation.Controls.Add(Me.cboAnnounce)
        Me.PanelStation.Controls.Add(Me.lblAnnounce)
        Me.PanelStation.Controls.Add(Me.cboPlayCount)
        Me.PanelStation.Controls.Add(Me.cmdNone)
        Me.PanelStation.Controls.Add(Me.cmdAll)
        Me.PanelStation.Controls.Add(Me.lblGroups)
        Me.PanelStation.Controls.Add(Me.lblPlayCount)
        Me.PanelStation.Controls.Add(Me.chkStorePlay)
        Me.PanelStation.Location = New System.Drawing.Point(6, 458)
        Me.PanelStation.Name = "PanelStation"
        Me.PanelStation.Size = New System.Drawing.Size(612, 224)
        Me.PanelStation.TabIndex = 48
        Me.PanelStation.Visible = False
        '
        'pbGroupWarn
        '
        Me.pbGroupWarn.Image = My.Resources.Resources.WarningSmall
        Me.pbGroupWarn.Location = New System.Drawing.Point(37, 160)
        Me.pbGroupWarn.Name = "pbGroupWarn"
        Me.pbGroupWarn.Size = New System.Drawing.Size(16, 16)
        Me.pbGroupWarn.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pbGroupWarn.TabIndex = 58
        Me.pbGroupWarn.TabStop = False
        Me.pbGroupWarn.Visible = False
        '
        'lvGroups
        '
        Me.lvGroups.CheckBoxes = True
        Me.lvGroups.FullRowSelect = True
        Me.lvGroups.HideSelection = False
        Me.lvGroups.Location = New System.Drawing.Point(154, 103)
        Me.lvGroups.Name = "lvGroups"
        Me.lvGroups.Size = New System.Drawing.Size(453, 110)
        Me.lvGroups.TabIndex = 8
        Me.lvGroups.UseCompatibleStateImageBehavior = False
        Me.lvGroups.View = System.Windows.Forms.View.List
        '
        'chkAskGroup
        '
        Me.chkAskGroup.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkAskGroup.Location = New System.Drawing.Point(10, 81)
        Me.chkAskGroup.Name = "chkAskGroup"
        Me.chkAskGroup.Size = New System.Drawing.Size(160, 17)
        Me.chkAskGroup.TabIndex = 5
        Me.chkAskGroup.Text = "Dynamic Group Entry:"
        '
        'chkPreAnnAdv
        '
        Me.chkPreAnnAdv.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkPreAnnAdv.Location = New System.Drawing.Point(10, 31)
        Me.chkPreAnnAdv.Name = "chkPreAnnAdv"
        Me.chkPreAnnAdv.Size = New System.Drawing.Size(160, 17)
        Me.chkPreAnnAdv.TabIndex = 1
        Me.chkPreAnnAdv.Text = "Pre-Announce Tone:"
        '
        'chkNightRingStation
        '
        Me.chkNightRingStation.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkNightRingStation.Location = New System.Drawing.Point(10, 5)
        Me.chkNightRingStation.Name = "chkNightRingStation"
        Me.chkNightRingStation.Size = New System.Drawing.Size(160, 17)
        Me.chkNightRingStation.TabIndex = 0
        Me.chkNightRingStation.Text = "Night Ring:"
        '
        'pbStorePlay
        '
        Me.pbStorePlay.Image = My.Resources.Resources.InfoSmall
        Me.pbStorePlay.Location = New System.Drawing.Point(507, 31)
        Me.pbStorePlay.Name = "pbStorePlay"
        Me.pbStorePlay.Size = New System.Drawing.Size(16, 16)
        Me.pbStorePlay.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pbStorePlay.TabIndex = 11
        Me.pbStorePlay.TabStop = False
        '
        'cboAnnounce
        '
        Me.cboAnnounce.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboAnnounce.FormattingEnabled = True
        Me.cboAnnounce.Location = New System.Drawing.Point(154, 54)
        Me.cboAnnounce.Name = "cboAnnounce"
        Me.cboAnnounce.Size = New System.Drawing.Size(453, 21)
        Me.cboAnnounce.TabIndex = 4
        '
        'lblAnnounce
        '
        Me.lblAnnounce.Location = New System.Drawing.Point(11, 56)
        Me.lblAnnounce.Name = "lblAnnounce"
        Me.lblAnnounce.Size = New System.Drawing.Size(137, 16)
        Me.lblAnnounce.TabIndex = 10
        Me.lblAnnounce.Text = "Announce To:"
        Me.lblAnnounce.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboPlayCount
        '
        Me.cboPlayCount.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboPlayCount.FormattingEnabled = True
        Me.cboPlayCount.Location = New System.Drawing.Point(453, 29)
        Me.cboPlayCount.Name = "cboPlayCount"
        Me.cboPlayCount.Size = New System.Drawing.Size(44, 21)
        Me.cboPlayCount.TabIndex = 3
        '
        'cmdNone
        '
        Me.cmdNone.Location = New System.Drawing.Point(88, 173)
        Me.cmdNone.Name = "cmdNone"
        Me.cmdNone.Size = New System.Drawing.Size(58, 23)
        Me.cmdNone.TabIndex = 7
        Me.cmdNone.Text = "None"
        '
        'cmdAll
        '
        Me.cmdAll.Location = New System.Drawing.Point(88, 144)
        Me.cmdAll.Name = "cmdAll"
        Me.cmdAll.Size = New System.Drawing.Size(58, 23)
        Me.cmdAll.TabIndex = 6
        Me.cmdAll.Text = "All"
        '
        'lblGroups
        '
        Me.lblGroups.Location = New System.Drawing.Point(11, 106)
        Me.lblGroups.Name = "lblGroups"
        Me.lblGroups.Size = New System.Drawing.Size(107, 19)
        Me.lblGroups.TabIndex = 11
        Me.lblGroups.Text = "Audio Groups:"
        Me.lblGroups.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblPlayCount
        '
        Me.lblPlayCount.Location = New System.Drawing.Point(372, 31)
        Me.lblPlayCount.Name = "lblPlayCount"
        Me.lblPlayCount.Size = New System.Drawing.Size(71, 17)
        Me.lblPlayCount.TabIndex = 9
        Me.lblPlayCount.Text = "Play Count:"
        Me.lblPlayCount.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkStorePlay
        '
        Me.chkStorePlay.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkStorePlay.Location = New System.Drawing.Point(220, 31)
        Me.chkStorePlay.Name = "chkStorePlay"
        Me.chkStorePlay.Size = New System.Drawing.Size(115, 17)
        Me.chkStorePlay.TabIndex = 2
        Me.chkStorePlay.Text = "Store and Play:"
        '
        'PanelTrunk
        '
        Me.PanelTrunk.Controls.Add(Me.cmdCopyExt)
        Me.PanelTrunk.Controls.Add(Me.cmdDeleteAll)
        Me.PanelTrunk.Controls.Add(Me.cmdDelete)
        Me.PanelTrunk.Controls.Add(Me.cmdEdit)
        Me.PanelTrunk.Controls.Add(Me.cmdAddRange)
        Me.PanelTrunk.Controls.Add(Me.cmdAdd)
        Me.PanelTrunk.Controls.Add(Me.lblExtensions)
        Me.PanelTrunk.Controls.Add(Me.lbExtensions)
        Me.PanelTrunk.Location = New System.Drawing.Point(6, 458)
        Me.PanelTrunk.Name = "PanelTrunk"
        Me.PanelTrunk.Size = New System.Drawing.Size(612, 224)
        Me.PanelTrunk.TabIndex = 49
        Me.PanelTrunk.Visible = False
        '
        'cmdCopyExt
        '
        Me.cmdCopyExt.Location = New System.Drawing.Point(532, 118)
        Me.cmdCopyExt.Name = "cmdCopyExt"
        Me.cmdCopyExt.Size = New System.Drawing.Size(75, 23)
        Me.cmdCopyExt.TabIndex = 4
        Me.cmdCopyExt.Text = "Copy"
        Me.cmdCopyExt.UseVisualStyleBackColor = True
        '
        'cmdDeleteAll
        '
        Me.cmdDeleteAll.Location = New System.Drawing.Point(532, 176)
        Me.cmdDeleteAll.Name = "cmdDeleteAll"
        Me.cmdDeleteAll.Size = New System.Drawing.Size(75, 23)
        Me.cmdDeleteAll.TabIndex = 6
        Me.cmdDeleteAll.Text = "Delete All"
        Me.cmdDeleteAll.UseVisualStyleBackColor = True
        '
        'cmdDelete
        '
        Me.cmdDelete.Location = New System.Drawing.Point(532, 147)
        Me.cmdDelete.Name = "cmdDelete"
        Me.cmdDelete.Size = New System.Drawing.Size(75, 23)
        Me.cmdDelete.TabIndex = 5
        Me.cmdDelete.Text = "Delete"
        Me.cmdDelete.UseVisualStyleBackColor = True
        '
        'cmdEdit
        '
        Me.cmdEdit.Location = New System.Drawing.Point(532, 89)
        Me.cmdEdit.Name = "cmdEdit"
        Me.cmdEdit.Size = New System.Drawing.Size(75, 23)
        Me.cmdEdit.TabIndex = 3
        Me.cmdEdit.Text = "Edit"
        Me.cmdEdit.UseVisualStyleBackColor = True
        '
        'cmdAddRange
        '
        Me.cmdAddRange.Location = New System.Drawing.Point(532, 60)
        Me.cmdAddRange.Name = "cmdAddRange"
        Me.cmdAddRange.Size = New System.Drawing.Size(75, 23)
        Me.cmdAddRange.TabIndex = 2
        Me.cmdAddRange.Text = "Add Range"
        Me.cmdAddRange.UseVisualStyleBackColor = True
        '
        'cmdAdd
        '
        Me.cmdAdd.Location = New System.Drawing.Point(532, 31)
        Me.cmdAdd.Name = "cmdAdd"
        Me.cmdAdd.Size = New System.Drawing.Size(75, 23)
        Me.cmdAdd.TabIndex = 1
        Me.cmdAdd.Text = "Add"
        Me.cmdAdd.UseVisualStyleBackColor = True
        '
        'lblExtensions
        '
        Me.lblExtensions.Location = New System.Drawing.Point(10, 7)
        Me.lblExtensions.Name = "lblExtensions"
        Me.lblExtensions.Size = New System.Drawing.Size(365, 17)
        Me.lblExtensions.TabIndex = 7
        Me.lblExtensions.Text = "Extensions:"
        Me.lblExtensions.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbExtensions
        '
        Me.lbExtensions.FormattingEnabled = True
        Me.lbExtensions.Location = New System.Drawing.Point(MAIN_NORM_TOP, 31)
        Me.lbExtensions.Name = "lbExtensions"
        Me.lbExtensions.Size = New System.Drawing.Size(512, 173)
        Me.lbExtensions.TabIndex = 0
        '
        'ToolTip1
        '
        Me.ToolTip1.AutoPopDelay = 5000
        Me.ToolTip1.InitialDelay = 100
        Me.ToolTip1.ReshowDelay = 100
        '
        'cboSIPMode
        '
        Me.cboSIPMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSIPMode.FormattingEnabled = True
        Me.cboSIPMode.Location = New System.Drawing.Point(107, 3)
        Me.cboSIPMode.Name = "cboSIPMode"
        Me.cboSIPMode.Size = New System.Drawing.Size(104, 21)
        Me.cboSIPMode.TabIndex = 0
        '
        'lblSIPMode
        '
        Me.lblSIPMode.Location = New System.Drawing.Point(6, 5)
        Me.lblSIPMode.Name = "lblSIPMode"
        Me.lblSIPMode.Size = New System.Drawing.Size(95, 16)
        Me.lblSIPMode.TabIndex = 1
        Me.lblSIPMode.Text = "SIP Mode:"
        Me.lblSIPMode.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TabControl1
        '
        Me.TabControl1.ItemSize = New System.Drawing.Size(45, 18)
        Me.TabControl1.Location = New System.Drawing.Point(7, 2)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(660, 720)
        Me.TabControl1.SizeMode = System.Windows.Forms.TabSizeMode.Fixed
        Me.TabControl1.TabIndex = 2
        '
        'cmdCopy
        '
        Me.cmdCopy.Location = New System.Drawing.Point(422, 2)
        Me.cmdCopy.Name = "cmdCopy"
        Me.cmdCopy.Size = New System.Drawing.Size(78, 24)
        Me.cmdCopy.TabIndex = 3
        Me.cmdCopy.Text = "C&opy"
        '
        'cmdApply
        '
        Me.cmdApply.Image = My.Resources.Resources.ApplySmall
        Me.cmdApply.Location = New System.Drawing.Point(506, 2)
        Me.cmdApply.Name = "cmdApply"
        Me.cmdApply.Size = New System.Drawing.Size(78, 24)
        Me.cmdApply.TabIndex = 4
        Me.cmdApply.Text = "&Apply"
        Me.cmdApply.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdApply.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        'cmdDefaults
        '
        Me.cmdDefaults.Location = New System.Drawing.Point(7, 2)
        Me.cmdDefaults.Name = "cmdDefaults"
        Me.cmdDefaults.Size = New System.Drawing.Size(78, 24)
        Me.cmdDefaults.TabIndex = 0
        Me.cmdDefaults.Text = "&Defaults"
        '
        'cmdStatus
        '
        Me.cmdStatus.Location = New System.Drawing.Point(91, 2)
        Me.cmdStatus.Name = "cmdStatus"
        Me.cmdStatus.Size = New System.Drawing.Size(78, 24)
        Me.cmdStatus.TabIndex = 1
        Me.cmdStatus.Text = "&Status"
        '
        'cboTransport
        '
        Me.cboTransport.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboTransport.Location = New System.Drawing.Point(88, 3)
        Me.cboTransport.Name = "cboTransport"
        Me.cboTransport.Size = New System.Drawing.Size(355, 21)
        Me.cboTransport.TabIndex = 0
        '
        'lblTransport
        '
        Me.lblTransport.Location = New System.Drawing.Point(4, 5)
        Me.lblTransport.Name = "lblTransport"
        Me.lblTransport.Size = New System.Drawing.Size(78, 16)
        Me.lblTransport.TabIndex = 1
        Me.lblTransport.Text = "Transport:"
        Me.lblTransport.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'GroupBoxAlt
        '
        Me.GroupBoxAlt.Controls.Add(Me.lblAltMessage)
        Me.GroupBoxAlt.Controls.Add(Me.txtRTPAltPort)
        Me.GroupBoxAlt.Controls.Add(Me.lblRTPAltPort)
        Me.GroupBoxAlt.Location = New System.Drawing.Point(24, 30)
        Me.GroupBoxAlt.Name = "GroupBoxAlt"
        Me.GroupBoxAlt.Size = New System.Drawing.Size(624, 680)
        Me.GroupBoxAlt.TabIndex = 1
        Me.GroupBoxAlt.TabStop = False
        Me.GroupBoxAlt.Visible = False
        '
        'lblAltMessage
        '
        Me.lblAltMessage.Font = New System.Drawing.Font("Segoe UI", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAltMessage.Location = New System.Drawing.Point(17, 21)
        Me.lblAltMessage.Name = "lblAltMessage"
        Me.lblAltMessage.Padding = New System.Windows.Forms.Padding(15)
        Me.lblAltMessage.Size = New System.Drawing.Size(586, 347)
        Me.lblAltMessage.TabIndex = 2
        Me.lblAltMessage.Text = "Most of the SIP configuration settings are not available due to the Max Calls set" &
    "ting on a prior SIP channel."
        Me.lblAltMessage.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtRTPAltPort
        '
        Me.txtRTPAltPort.Location = New System.Drawing.Point(160, 435)
        Me.txtRTPAltPort.MaxLength = 5
        Me.txtRTPAltPort.Name = "txtRTPAltPort"
        Me.txtRTPAltPort.Size = New System.Drawing.Size(154, 20)
        Me.txtRTPAltPort.TabIndex = 0
        '
        'lblRTPAltPort
        '
        Me.lblRTPAltPort.Location = New System.Drawing.Point(16, 437)
        Me.lblRTPAltPort.Name = "lblRTPAltPort"
        Me.lblRTPAltPort.Size = New System.Drawing.Size(136, 16)
        Me.lblRTPAltPort.TabIndex = 1
        Me.lblRTPAltPort.Text = "RTP Port:"
        Me.lblRTPAltPort.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PanelButtons
        '
        Me.PanelButtons.Controls.Add(Me.cmdSIPForward)
        Me.PanelButtons.Controls.Add(Me.cmdCopy)
        Me.PanelButtons.Controls.Add(Me.cmdCancel)
        Me.PanelButtons.Controls.Add(Me.cmdApply)
        Me.PanelButtons.Controls.Add(Me.cmdStatus)
        Me.PanelButtons.Controls.Add(Me.cmdDefaults)
        Me.PanelButtons.Location = New System.Drawing.Point(9, 762)
        Me.PanelButtons.Name = "PanelButtons"
        Me.PanelButtons.Size = New System.Drawing.Size(670, 28)
        Me.PanelButtons.TabIndex = 3
        '
        'cmdSIPForward
        '
        Me.cmdSIPForward.Location = New System.Drawing.Point(175, 2)
        Me.cmdSIPForward.Name = "cmdSIPForward"
        Me.cmdSIPForward.Size = New System.Drawing.Size(119, 24)
        Me.cmdSIPForward.TabIndex = 2
        Me.cmdSIPForward.Text = "SIP Call Forward"
        '
        'PanelTransport
        '
        Me.PanelTransport.Controls.Add(Me.cboTransport)
        Me.PanelTransport.Controls.Add(Me.lblTransport)
        Me.PanelTransport.Location = New System.Drawing.Point(9, 6)
        Me.PanelTransport.Name = "PanelTransport"
        Me.PanelTransport.Size = New System.Drawing.Size(446, 27)
        Me.PanelTransport.TabIndex = 0
        Me.PanelTransport.Visible = False
        '
        'PanelMode
        '
        Me.PanelMode.Controls.Add(Me.cboSIPMode)
        Me.PanelMode.Controls.Add(Me.lblSIPMode)
        Me.PanelMode.Location = New System.Drawing.Point(461, 6)
        Me.PanelMode.Name = "PanelMode"
        Me.PanelMode.Size = New System.Drawing.Size(218, 27)
        Me.PanelMode.TabIndex = 1
        Me.PanelMode.Visible = False
        '
        'PanelMain
        '
        Me.PanelMain.Controls.Add(Me.GroupBoxSIP)
        Me.PanelMain.Controls.Add(Me.GroupBoxAlt)
        Me.PanelMain.Controls.Add(Me.TabControl1)
        Me.PanelMain.Location = New System.Drawing.Point(9, 35)
        Me.PanelMain.Name = "PanelMain"
        Me.PanelMain.Size = New System.Drawing.Size(670, 725)
        Me.PanelMain.TabIndex = 2
        '
        'VolumeContextMenu
        '
        Me.VolumeContextMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuResetVolume})
        Me.VolumeContextMenu.Name = "VolumeContextMenu"
        Me.VolumeContextMenu.Size = New System.Drawing.Size(146, 26)
        '
        'mnuResetVolume
        '
        Me.mnuResetVolume.Name = "mnuResetVolume"
        Me.mnuResetVolume.Size = New System.Drawing.Size(145, 22)
        Me.mnuResetVolume.Text = "Reset Volume"
        '
        'frmSIP
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(689, 792)
        Me.Controls.Add(Me.PanelButtons)
        Me.Controls.Add(Me.PanelTransport)
        Me.Controls.Add(Me.PanelMode)
        Me.Controls.Add(Me.PanelMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "frmSIP"
        Me.ShowInTaskbar = False
        Me.Text = "frmSIP"
        Me.GroupBoxSIP.ResumeLayout(False)
        Me.GroupBoxSIP.PerformLayout()
        CType(Me.tbSIPXmtVol, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbSIPRecVol, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dgServers, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelBasic.ResumeLayout(False)
        Me.PanelBasic.PerformLayout()
        Me.PanelGeneral.ResumeLayout(False)
        Me.PanelGeneral.PerformLayout()
        Me.PanelControl.ResumeLayout(False)
        Me.PanelControl.PerformLayout()
        CType(Me.tbNightRingOffset, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelStation.ResumeLayout(False)
        Me.PanelStation.PerformLayout()
        CType(Me.pbGroupWarn, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbStorePlay, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelTrunk.ResumeLayout(False)
        Me.GroupBoxAlt.ResumeLayout(False)
        Me.GroupBoxAlt.PerformLayout()
        Me.PanelButtons.ResumeLayout(False)
        Me.PanelTransport.ResumeLayout(False)
        Me.PanelMode.ResumeLayout(False)
        Me.PanelMain.ResumeLayout(False)
        Me.VolumeContextMenu.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
