Partial Class frmChannels
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.GroupBoxChannel = New System.Windows.Forms.GroupBox()
        Me.PanelMode = New System.Windows.Forms.Panel()
        Me.rbLineOut = New System.Windows.Forms.RadioButton()
        Me.rbOneWay = New System.Windows.Forms.RadioButton()
        Me.rbTalkback = New System.Windows.Forms.RadioButton()
        Me.lblMode = New System.Windows.Forms.Label()
        Me.PanelControls = New System.Windows.Forms.Panel()
        Me.tbPageVol = New System.Windows.Forms.TrackBar()
        Me.pbHuntGroup = New System.Windows.Forms.PictureBox()
        Me.cboNoFwdTimeout = New System.Windows.Forms.ComboBox()
        Me.lblNoFwdTimeout = New System.Windows.Forms.Label()
        Me.lblExtXmtValue = New System.Windows.Forms.Label()
        Me.lblExtRecValue = New System.Windows.Forms.Label()
        Me.tbExtXmtVol = New System.Windows.Forms.TrackBar()
        Me.lblExtRecVol = New System.Windows.Forms.Label()
        Me.tbExtRecVol = New System.Windows.Forms.TrackBar()
        Me.lblExtXmtVol = New System.Windows.Forms.Label()
        Me.lblPageValue = New System.Windows.Forms.Label()
        Me.lblPageVol = New System.Windows.Forms.Label()
        Me.lblDialCode = New System.Windows.Forms.Label()
        Me.txtCIDNumber = New System.Windows.Forms.TextBox()
        Me.lblSecAutoDest = New System.Windows.Forms.Label()
        Me.txtCIDName = New System.Windows.Forms.TextBox()
        Me.lblXmtValue = New System.Windows.Forms.Label()
        Me.lblRecValue = New System.Windows.Forms.Label()
        Me.lblAutoDest = New System.Windows.Forms.Label()
        Me.lblCIDName = New System.Windows.Forms.Label()
        Me.lblCIDNumber = New System.Windows.Forms.Label()
        Me.lblFwdBusy = New System.Windows.Forms.Label()
        Me.lblFwdNoAnswer = New System.Windows.Forms.Label()
        Me.tbXmtVol = New System.Windows.Forms.TrackBar()
        Me.lblRecVol = New System.Windows.Forms.Label()
        Me.tbRecVol = New System.Windows.Forms.TrackBar()
        Me.lblXmtVol = New System.Windows.Forms.Label()
        Me.txtDesc = New System.Windows.Forms.TextBox()
        Me.lblDesc = New System.Windows.Forms.Label()
        Me.txtDialCode = New System.Windows.Forms.TextBox()
        Me.lblAutoDTMF = New System.Windows.Forms.Label()
        Me.lblAccessLevel = New System.Windows.Forms.Label()
        Me.txtAutoDest = New System.Windows.Forms.TextBox()
        Me.txtSecAutoDest = New System.Windows.Forms.TextBox()
        Me.txtFwdBusy = New System.Windows.Forms.TextBox()
        Me.cboNumRings = New System.Windows.Forms.ComboBox()
        Me.txtFwdNoAnswer = New System.Windows.Forms.TextBox()
        Me.txtAutoDTMF = New System.Windows.Forms.TextBox()
        Me.lblAccessNight = New System.Windows.Forms.Label()
        Me.cboAccessNight = New System.Windows.Forms.ComboBox()
        Me.cboAccessLevel = New System.Windows.Forms.ComboBox()
        Me.cboCallTimer = New VIP102BTool.FlexRangeComboBox()
        Me.cboIdleTimeout = New VIP102BTool.FlexRangeComboBox()
        Me.lblCallTimer = New System.Windows.Forms.Label()
        Me.lblIdleTimeout = New System.Windows.Forms.Label()
        Me.lblRingTone = New System.Windows.Forms.Label()
        Me.cboRingTone = New System.Windows.Forms.ComboBox()
        Me.lblCodecType = New System.Windows.Forms.Label()
        Me.cboCodecType = New System.Windows.Forms.ComboBox()
        Me.dgHuntGroups = New System.Windows.Forms.DataGridView()
        Me.colDay = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colNight = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cboDNDOverride = New System.Windows.Forms.ComboBox()
        Me.lblDNDOverride = New System.Windows.Forms.Label()
        Me.PanelChecks = New System.Windows.Forms.Panel()
        Me.lblStealthPassword = New System.Windows.Forms.Label()
        Me.chkSecondarySpeaker = New System.Windows.Forms.CheckBox()
        Me.chkAutoAnswer = New System.Windows.Forms.CheckBox()
        Me.chkCallQueue = New System.Windows.Forms.CheckBox()
        Me.chkVoiceAnnounce = New System.Windows.Forms.CheckBox()
        Me.chkDisableSpeaker = New System.Windows.Forms.CheckBox()
        Me.pbVOXInfo = New System.Windows.Forms.PictureBox()
        Me.chkStealthEnable = New System.Windows.Forms.CheckBox()
        Me.txtStealthPassword = New System.Windows.Forms.TextBox()
        Me.chkDTMFTone = New System.Windows.Forms.CheckBox()
        Me.chkPrivacyTone = New System.Windows.Forms.CheckBox()
        Me.chkVOX = New System.Windows.Forms.CheckBox()
        Me.chkPreAnnounce = New System.Windows.Forms.CheckBox()
        Me.chkRingbackTone = New System.Windows.Forms.CheckBox()
        Me.chkIncompleteMsg = New System.Windows.Forms.CheckBox()
        Me.chkAuxInput = New System.Windows.Forms.CheckBox()
        Me.chkSuperSpeaker = New System.Windows.Forms.CheckBox()
        Me.chkSuperInput = New System.Windows.Forms.CheckBox()
        Me.chkAnalogFailover = New System.Windows.Forms.CheckBox()
        Me.cmdSuperSettings = New System.Windows.Forms.Button()
        Me.PanelVPH = New System.Windows.Forms.Panel()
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
        Me.PanelExtra = New System.Windows.Forms.FlowLayoutPanel()
        Me.cmdSecurity = New System.Windows.Forms.Button()
        Me.cmdGroups = New System.Windows.Forms.Button()
        Me.cmdToneVolumes = New System.Windows.Forms.Button()
        Me.cmdStatusReport = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdCopy = New System.Windows.Forms.Button()
        Me.cmdSamplePage = New System.Windows.Forms.Button()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.cboCardNum = New System.Windows.Forms.ComboBox()
        Me.lblCardNum = New System.Windows.Forms.Label()
        Me.cmdNext = New System.Windows.Forms.Button()
        Me.cmdPrevious = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdVolume = New System.Windows.Forms.Button()
        Me.cmdApply = New System.Windows.Forms.Button()
        Me.VolumeContextMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuResetVolume = New System.Windows.Forms.ToolStripMenuItem()
        Me.PanelButtons = New System.Windows.Forms.Panel()
        Me.PanelCard = New System.Windows.Forms.Panel()
        Me.PanelMain = New System.Windows.Forms.Panel()
        Me.cmdDefaults = New System.Windows.Forms.Button()
        Me.cboAutoDest = New VIP102BTool.StringComboBox()
        Me.cboSecAutoDest = New VIP102BTool.StringComboBox()
        Me.GroupBoxChannel.SuspendLayout()
        Me.PanelMode.SuspendLayout()
        Me.PanelControls.SuspendLayout()
        CType(Me.tbPageVol, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbHuntGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbExtXmtVol, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbExtRecVol, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbXmtVol, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbRecVol, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dgHuntGroups, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelChecks.SuspendLayout()
        CType(Me.pbVOXInfo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelVPH.SuspendLayout()
        Me.PanelExtra.SuspendLayout()
        Me.VolumeContextMenu.SuspendLayout()
        Me.PanelButtons.SuspendLayout()
        Me.PanelCard.SuspendLayout()
        Me.PanelMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBoxChannel
        '
        Me.GroupBoxChannel.Controls.Add(Me.PanelMode)
        Me.GroupBoxChannel.Controls.Add(Me.PanelControls)
        Me.GroupBoxChannel.Controls.Add(Me.PanelExtra)
        Me.GroupBoxChannel.Location = New System.Drawing.Point(24, 34)
        Me.GroupBoxChannel.Name = "GroupBoxChannel"
        Me.GroupBoxChannel.Size = New System.Drawing.Size(624, 644)
        Me.GroupBoxChannel.TabIndex = 0
        Me.GroupBoxChannel.TabStop = False
        '
        'PanelMode
        '
        Me.PanelMode.Controls.Add(Me.rbLineOut)
        Me.PanelMode.Controls.Add(Me.rbOneWay)
        Me.PanelMode.Controls.Add(Me.rbTalkback)
        Me.PanelMode.Controls.Add(Me.lblMode)
        Me.PanelMode.Location = New System.Drawing.Point(4, 11)
        Me.PanelMode.Name = "PanelMode"
        Me.PanelMode.Size = New System.Drawing.Size(615, 35)
        Me.PanelMode.TabIndex = 0
        Me.PanelMode.Visible = False
        '
        'rbLineOut
        '
        Me.rbLineOut.Appearance = System.Windows.Forms.Appearance.Button
        Me.rbLineOut.AutoCheck = False
        Me.rbLineOut.FlatAppearance.BorderColor = System.Drawing.Color.DarkGray
        Me.rbLineOut.FlatAppearance.CheckedBackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.rbLineOut.FlatAppearance.MouseOverBackColor = System.Drawing.Color.White
        Me.rbLineOut.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.rbLineOut.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbLineOut.Location = New System.Drawing.Point(330, 6)
        Me.rbLineOut.Name = "rbLineOut"
        Me.rbLineOut.Size = New System.Drawing.Size(153, 24)
        Me.rbLineOut.TabIndex = 2
        Me.rbLineOut.TabStop = True
        Me.rbLineOut.Text = "One-Way Line Level"
        Me.rbLineOut.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'rbOneWay
        '
        Me.rbOneWay.Appearance = System.Windows.Forms.Appearance.Button
        Me.rbOneWay.AutoCheck = False
        Me.rbOneWay.FlatAppearance.BorderColor = System.Drawing.Color.DarkGray
        Me.rbOneWay.FlatAppearance.CheckedBackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.rbOneWay.FlatAppearance.MouseOverBackColor = System.Drawing.Color.White
        Me.rbOneWay.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.rbOneWay.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbOneWay.Location = New System.Drawing.Point(242, 6)
        Me.rbOneWay.Name = "rbOneWay"
        Me.rbOneWay.Size = New System.Drawing.Size(82, 24)
        Me.rbOneWay.TabIndex = 1
        Me.rbOneWay.TabStop = True
        Me.rbOneWay.Text = "One-Way"
        Me.rbOneWay.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'rbTalkback
        '
        Me.rbTalkback.Appearance = System.Windows.Forms.Appearance.Button
        Me.rbTalkback.AutoCheck = False
        Me.rbTalkback.FlatAppearance.BorderColor = System.Drawing.Color.DarkGray
        Me.rbTalkback.FlatAppearance.CheckedBackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.rbTalkback.FlatAppearance.MouseOverBackColor = System.Drawing.Color.White
        Me.rbTalkback.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.rbTalkback.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbTalkback.Location = New System.Drawing.Point(154, 6)
        Me.rbTalkback.Name = "rbTalkback"
        Me.rbTalkback.Size = New System.Drawing.Size(82, 24)
        Me.rbTalkback.TabIndex = 0
        Me.rbTalkback.TabStop = True
        Me.rbTalkback.Text = "Talkback"
        Me.rbTalkback.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblMode
        '
        Me.lblMode.Location = New System.Drawing.Point(12, 10)
        Me.lblMode.Name = "lblMode"
        Me.lblMode.Size = New System.Drawing.Size(136, 16)
        Me.lblMode.TabIndex = 3
        Me.lblMode.Text = "Channel Mode:"
        Me.lblMode.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ToolTip1.SetToolTip(Me.lblMode, "Click the desired button to change the mode for this channel")
        '
        'PanelControls
        '
        Me.PanelControls.Controls.Add(Me.tbPageVol)
        Me.PanelControls.Controls.Add(Me.pbHuntGroup)
        Me.PanelControls.Controls.Add(Me.cboNoFwdTimeout)
        Me.PanelControls.Controls.Add(Me.lblNoFwdTimeout)
        Me.PanelControls.Controls.Add(Me.lblExtXmtValue)
        Me.PanelControls.Controls.Add(Me.lblExtRecValue)
        Me.PanelControls.Controls.Add(Me.tbExtXmtVol)
        Me.PanelControls.Controls.Add(Me.lblExtRecVol)
        Me.PanelControls.Controls.Add(Me.tbExtRecVol)
        Me.PanelControls.Controls.Add(Me.lblExtXmtVol)
        Me.PanelControls.Controls.Add(Me.lblPageValue)
        Me.PanelControls.Controls.Add(Me.lblPageVol)
        Me.PanelControls.Controls.Add(Me.lblDialCode)
        Me.PanelControls.Controls.Add(Me.txtCIDNumber)
        Me.PanelControls.Controls.Add(Me.lblSecAutoDest)
        Me.PanelControls.Controls.Add(Me.txtCIDName)
        Me.PanelControls.Controls.Add(Me.lblXmtValue)
        Me.PanelControls.Controls.Add(Me.lblRecValue)
        Me.PanelControls.Controls.Add(Me.lblAutoDest)
        Me.PanelControls.Controls.Add(Me.lblCIDName)
        Me.PanelControls.Controls.Add(Me.lblCIDNumber)
        Me.PanelControls.Controls.Add(Me.lblFwdBusy)
        Me.PanelControls.Controls.Add(Me.lblFwdNoAnswer)
        Me.PanelControls.Controls.Add(Me.tbXmtVol)
        Me.PanelControls.Controls.Add(Me.lblRecVol)
        Me.PanelControls.Controls.Add(Me.tbRecVol)
        Me.PanelControls.Controls.Add(Me.lblXmtVol)
        Me.PanelControls.Controls.Add(Me.txtDesc)
        Me.PanelControls.Controls.Add(Me.lblDesc)
        Me.PanelControls.Controls.Add(Me.txtDialCode)
        Me.PanelControls.Controls.Add(Me.lblAutoDTMF)
        Me.PanelControls.Controls.Add(Me.lblAccessLevel)
        Me.PanelControls.Controls.Add(Me.txtAutoDest)
        Me.PanelControls.Controls.Add(Me.txtSecAutoDest)
        Me.PanelControls.Controls.Add(Me.cboAutoDest)
        Me.PanelControls.Controls.Add(Me.cboSecAutoDest)
        Me.PanelControls.Controls.Add(Me.txtFwdBusy)
        Me.PanelControls.Controls.Add(Me.cboNumRings)
        Me.PanelControls.Controls.Add(Me.txtFwdNoAnswer)
        Me.PanelControls.Controls.Add(Me.txtAutoDTMF)
        Me.PanelControls.Controls.Add(Me.lblAccessNight)
        Me.PanelControls.Controls.Add(Me.cboAccessNight)
        Me.PanelControls.Controls.Add(Me.cboAccessLevel)
        Me.PanelControls.Controls.Add(Me.cboCallTimer)
        Me.PanelControls.Controls.Add(Me.cboIdleTimeout)
        Me.PanelControls.Controls.Add(Me.lblCallTimer)
        Me.PanelControls.Controls.Add(Me.lblIdleTimeout)
        Me.PanelControls.Controls.Add(Me.lblRingTone)
        Me.PanelControls.Controls.Add(Me.cboRingTone)
        Me.PanelControls.Controls.Add(Me.lblCodecType)
        Me.PanelControls.Controls.Add(Me.cboCodecType)
        Me.PanelControls.Controls.Add(Me.dgHuntGroups)
        Me.PanelControls.Controls.Add(Me.cboDNDOverride)
        Me.PanelControls.Controls.Add(Me.lblDNDOverride)
        Me.PanelControls.Controls.Add(Me.PanelChecks)
        Me.PanelControls.Controls.Add(Me.PanelVPH)
        Me.PanelControls.Location = New System.Drawing.Point(4, 48)
        Me.PanelControls.Name = "PanelControls"
        Me.PanelControls.Size = New System.Drawing.Size(615, 557)
        Me.PanelControls.TabIndex = 1
        '
        'tbPageVol
        '
        Me.tbPageVol.AutoSize = False
        Me.tbPageVol.Location = New System.Drawing.Point(155, 364)
        Me.tbPageVol.Maximum = 28
        Me.tbPageVol.Minimum = -48
        Me.tbPageVol.Name = "tbPageVol"
        Me.tbPageVol.Size = New System.Drawing.Size(413, 26)
        Me.tbPageVol.TabIndex = 25
        Me.tbPageVol.TickStyle = System.Windows.Forms.TickStyle.None
        Me.tbPageVol.Visible = False
        '
        'pbHuntGroup
        '
        Me.pbHuntGroup.Image = My.Resources.Resources.WarningSmall
        Me.pbHuntGroup.Location = New System.Drawing.Point(60, 167)
        Me.pbHuntGroup.Name = "pbHuntGroup"
        Me.pbHuntGroup.Size = New System.Drawing.Size(16, 16)
        Me.pbHuntGroup.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pbHuntGroup.TabIndex = 59
        Me.pbHuntGroup.TabStop = False
        Me.pbHuntGroup.Visible = False
        '
        'cboNoFwdTimeout
        '
        Me.cboNoFwdTimeout.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboNoFwdTimeout.Location = New System.Drawing.Point(529, 218)
        Me.cboNoFwdTimeout.Name = "cboNoFwdTimeout"
        Me.cboNoFwdTimeout.Size = New System.Drawing.Size(79, 21)
        Me.cboNoFwdTimeout.TabIndex = 15
        Me.cboNoFwdTimeout.Visible = False
        '
        'lblNoFwdTimeout
        '
        Me.lblNoFwdTimeout.Location = New System.Drawing.Point(388, 220)
        Me.lblNoFwdTimeout.Name = "lblNoFwdTimeout"
        Me.lblNoFwdTimeout.Size = New System.Drawing.Size(136, 16)
        Me.lblNoFwdTimeout.TabIndex = 39
        Me.lblNoFwdTimeout.Text = "No Fwd Ring Timeout:"
        Me.lblNoFwdTimeout.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblNoFwdTimeout.Visible = False
        '
        'lblExtXmtValue
        '
        Me.lblExtXmtValue.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblExtXmtValue.Location = New System.Drawing.Point(572, 332)
        Me.lblExtXmtValue.Name = "lblExtXmtValue"
        Me.lblExtXmtValue.Size = New System.Drawing.Size(36, 20)
        Me.lblExtXmtValue.TabIndex = 52
        Me.lblExtXmtValue.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblExtXmtValue.Visible = False
        '
        'lblExtRecValue
        '
        Me.lblExtRecValue.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblExtRecValue.Location = New System.Drawing.Point(572, 300)
        Me.lblExtRecValue.Name = "lblExtRecValue"
        Me.lblExtRecValue.Size = New System.Drawing.Size(36, 20)
        Me.lblExtRecValue.TabIndex = 48
        Me.lblExtRecValue.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblExtRecValue.Visible = False
        '
        'tbExtXmtVol
        '
        Me.tbExtXmtVol.AutoSize = False
        Me.tbExtXmtVol.Location = New System.Drawing.Point(458, 332)
        Me.tbExtXmtVol.Maximum = 28
        Me.tbExtXmtVol.Minimum = -48
        Me.tbExtXmtVol.Name = "tbExtXmtVol"
        Me.tbExtXmtVol.Size = New System.Drawing.Size(110, 26)
        Me.tbExtXmtVol.TabIndex = 24
        Me.tbExtXmtVol.TickStyle = System.Windows.Forms.TickStyle.None
        Me.tbExtXmtVol.Visible = False
        '
        'lblExtRecVol
        '
        Me.lblExtRecVol.Location = New System.Drawing.Point(317, 302)
        Me.lblExtRecVol.Name = "lblExtRecVol"
        Me.lblExtRecVol.Size = New System.Drawing.Size(136, 19)
        Me.lblExtRecVol.TabIndex = 47
        Me.lblExtRecVol.Text = "External Input Volume:"
        Me.lblExtRecVol.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblExtRecVol.Visible = False
        '
        'tbExtRecVol
        '
        Me.tbExtRecVol.AutoSize = False
        Me.tbExtRecVol.Location = New System.Drawing.Point(458, 300)
        Me.tbExtRecVol.Maximum = 28
        Me.tbExtRecVol.Minimum = -48
        Me.tbExtRecVol.Name = "tbExtRecVol"
        Me.tbExtRecVol.Size = New System.Drawing.Size(110, 26)
        Me.tbExtRecVol.TabIndex = 23
        Me.tbExtRecVol.TickStyle = System.Windows.Forms.TickStyle.None
        Me.tbExtRecVol.Visible = False
        '
        'lblExtXmtVol
        '
        Me.lblExtXmtVol.Location = New System.Drawing.Point(317, 334)
        Me.lblExtXmtVol.Name = "lblExtXmtVol"
        Me.lblExtXmtVol.Size = New System.Drawing.Size(136, 19)
        Me.lblExtXmtVol.TabIndex = 51
        Me.lblExtXmtVol.Text = "External Output Volume:"
        Me.lblExtXmtVol.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblExtXmtVol.Visible = False
        '
        'lblPageValue
        '
        Me.lblPageValue.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblPageValue.Location = New System.Drawing.Point(572, 364)
        Me.lblPageValue.Name = "lblPageValue"
        Me.lblPageValue.Size = New System.Drawing.Size(36, 20)
        Me.lblPageValue.TabIndex = 54
        Me.lblPageValue.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblPageValue.Visible = False
        '
        'lblPageVol
        '
        Me.lblPageVol.Location = New System.Drawing.Point(12, 366)
        Me.lblPageVol.Name = "lblPageVol"
        Me.lblPageVol.Size = New System.Drawing.Size(136, 19)
        Me.lblPageVol.TabIndex = 53
        Me.lblPageVol.Text = "Page Output Volume:"
        Me.lblPageVol.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblPageVol.Visible = False
        '
        'lblDialCode
        '
        Me.lblDialCode.Location = New System.Drawing.Point(12, 10)
        Me.lblDialCode.Name = "lblDialCode"
        Me.lblDialCode.Size = New System.Drawing.Size(136, 16)
        Me.lblDialCode.TabIndex = 28
        Me.lblDialCode.Text = "Dial Code:"
        Me.lblDialCode.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtCIDNumber
        '
        Me.txtCIDNumber.Location = New System.Drawing.Point(156, 60)
        Me.txtCIDNumber.MaxLength = 10
        Me.txtCIDNumber.Name = "txtCIDNumber"
        Me.txtCIDNumber.Size = New System.Drawing.Size(452, 20)
        Me.txtCIDNumber.TabIndex = 2
        Me.txtCIDNumber.Visible = False
        '
        'lblSecAutoDest
        '
        Me.lblSecAutoDest.Location = New System.Drawing.Point(12, 140)
        Me.lblSecAutoDest.Name = "lblSecAutoDest"
        Me.lblSecAutoDest.Size = New System.Drawing.Size(136, 16)
        Me.lblSecAutoDest.TabIndex = 33
        Me.lblSecAutoDest.Text = "Sec Auto Destination:"
        Me.lblSecAutoDest.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblSecAutoDest.Visible = False
        '
        'txtCIDName
        '
        Me.txtCIDName.Location = New System.Drawing.Point(156, 86)
        Me.txtCIDName.MaxLength = 15
        Me.txtCIDName.Name = "txtCIDName"
        Me.txtCIDName.Size = New System.Drawing.Size(452, 20)
        Me.txtCIDName.TabIndex = 3
        Me.txtCIDName.Visible = False
        '
        'lblXmtValue
        '
        Me.lblXmtValue.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblXmtValue.Location = New System.Drawing.Point(269, 332)
        Me.lblXmtValue.Name = "lblXmtValue"
        Me.lblXmtValue.Size = New System.Drawing.Size(36, 20)
        Me.lblXmtValue.TabIndex = 50
        Me.lblXmtValue.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblXmtValue.Visible = False
        '
        'lblRecValue
        '
        Me.lblRecValue.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblRecValue.Location = New System.Drawing.Point(269, 300)
        Me.lblRecValue.Name = "lblRecValue"
        Me.lblRecValue.Size = New System.Drawing.Size(36, 20)
        Me.lblRecValue.TabIndex = 46
        Me.lblRecValue.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblRecValue.Visible = False
        '
        'lblAutoDest
        '
        Me.lblAutoDest.Location = New System.Drawing.Point(12, 114)
        Me.lblAutoDest.Name = "lblAutoDest"
        Me.lblAutoDest.Size = New System.Drawing.Size(136, 16)
        Me.lblAutoDest.TabIndex = 32
        Me.lblAutoDest.Text = "Auto Destination:"
        Me.lblAutoDest.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblAutoDest.Visible = False
        '
        'lblCIDName
        '
        Me.lblCIDName.Location = New System.Drawing.Point(12, 88)
        Me.lblCIDName.Name = "lblCIDName"
        Me.lblCIDName.Size = New System.Drawing.Size(136, 16)
        Me.lblCIDName.TabIndex = 31
        Me.lblCIDName.Text = "CID Name:"
        Me.lblCIDName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblCIDName.Visible = False
        '
        'lblCIDNumber
        '
        Me.lblCIDNumber.Location = New System.Drawing.Point(12, 62)
        Me.lblCIDNumber.Name = "lblCIDNumber"
        Me.lblCIDNumber.Size = New System.Drawing.Size(136, 16)
        Me.lblCIDNumber.TabIndex = 30
        Me.lblCIDNumber.Text = "CID Number:"
        Me.lblCIDNumber.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblCIDNumber.Visible = False
        '
        'lblFwdBusy
        '
        Me.lblFwdBusy.Location = New System.Drawing.Point(12, 193)
        Me.lblFwdBusy.Name = "lblFwdBusy"
        Me.lblFwdBusy.Size = New System.Drawing.Size(136, 16)
        Me.lblFwdBusy.TabIndex = 37
        Me.lblFwdBusy.Text = "Call Fwd Busy:"
        Me.lblFwdBusy.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblFwdBusy.Visible = False
        '
        'lblFwdNoAnswer
        '
        Me.lblFwdNoAnswer.Location = New System.Drawing.Point(12, 220)
        Me.lblFwdNoAnswer.Name = "lblFwdNoAnswer"
        Me.lblFwdNoAnswer.Size = New System.Drawing.Size(136, 16)
        Me.lblFwdNoAnswer.TabIndex = 38
        Me.lblFwdNoAnswer.Text = "Call Fwd No Answer:"
        Me.lblFwdNoAnswer.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblFwdNoAnswer.Visible = False
        '
        'tbXmtVol
        '
        Me.tbXmtVol.AutoSize = False
        Me.tbXmtVol.Location = New System.Drawing.Point(155, 332)
        Me.tbXmtVol.Maximum = 28
        Me.tbXmtVol.Minimum = -48
        Me.tbXmtVol.Name = "tbXmtVol"
        Me.tbXmtVol.Size = New System.Drawing.Size(110, 26)
        Me.tbXmtVol.TabIndex = 22
        Me.tbXmtVol.TickStyle = System.Windows.Forms.TickStyle.None
        Me.tbXmtVol.Visible = False
        '
        'lblRecVol
        '
        Me.lblRecVol.Location = New System.Drawing.Point(12, 302)
        Me.lblRecVol.Name = "lblRecVol"
        Me.lblRecVol.Size = New System.Drawing.Size(136, 19)
        Me.lblRecVol.TabIndex = 45
        Me.lblRecVol.Text = "Audio Input Volume:"
        Me.lblRecVol.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblRecVol.Visible = False
        '
        'tbRecVol
        '
        Me.tbRecVol.AutoSize = False
        Me.tbRecVol.Location = New System.Drawing.Point(155, 300)
        Me.tbRecVol.Maximum = 28
        Me.tbRecVol.Minimum = -48
        Me.tbRecVol.Name = "tbRecVol"
        Me.tbRecVol.Size = New System.Drawing.Size(110, 26)
        Me.tbRecVol.TabIndex = 21
        Me.tbRecVol.TickStyle = System.Windows.Forms.TickStyle.None
        Me.tbRecVol.Visible = False
        '
        'lblXmtVol
        '
        Me.lblXmtVol.Location = New System.Drawing.Point(12, 334)
        Me.lblXmtVol.Name = "lblXmtVol"
        Me.lblXmtVol.Size = New System.Drawing.Size(136, 19)
        Me.lblXmtVol.TabIndex = 49
        Me.lblXmtVol.Text = "Audio Output Volume:"
        Me.lblXmtVol.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblXmtVol.Visible = False
        '
        'txtDesc
        '
        Me.txtDesc.Location = New System.Drawing.Point(156, 34)
        Me.txtDesc.MaxLength = 30
        Me.txtDesc.Name = "txtDesc"
        Me.txtDesc.Size = New System.Drawing.Size(452, 20)
        Me.txtDesc.TabIndex = 1
        '
        'lblDesc
        '
        Me.lblDesc.Location = New System.Drawing.Point(12, 36)
        Me.lblDesc.Name = "lblDesc"
        Me.lblDesc.Size = New System.Drawing.Size(136, 16)
        Me.lblDesc.TabIndex = 29
        Me.lblDesc.Text = "Description:"
        Me.lblDesc.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtDialCode
        '
        Me.txtDialCode.Location = New System.Drawing.Point(156, 8)
        Me.txtDialCode.MaxLength = 11
        Me.txtDialCode.Name = "txtDialCode"
        Me.txtDialCode.Size = New System.Drawing.Size(452, 20)
        Me.txtDialCode.TabIndex = 0
        '
        'lblAutoDTMF
        '
        Me.lblAutoDTMF.Location = New System.Drawing.Point(12, 246)
        Me.lblAutoDTMF.Name = "lblAutoDTMF"
        Me.lblAutoDTMF.Size = New System.Drawing.Size(136, 16)
        Me.lblAutoDTMF.TabIndex = 40
        Me.lblAutoDTMF.Text = "Auto DTMF:"
        Me.lblAutoDTMF.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblAutoDTMF.Visible = False
        '
        'lblAccessLevel
        '
        Me.lblAccessLevel.Location = New System.Drawing.Point(12, 246)
        Me.lblAccessLevel.Name = "lblAccessLevel"
        Me.lblAccessLevel.Size = New System.Drawing.Size(136, 16)
        Me.lblAccessLevel.TabIndex = 41
        Me.lblAccessLevel.Text = "Access Level Day:"
        Me.lblAccessLevel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblAccessLevel.Visible = False
        '
        'txtAutoDest
        '
        Me.txtAutoDest.Location = New System.Drawing.Point(156, 112)
        Me.txtAutoDest.MaxLength = 11
        Me.txtAutoDest.Name = "txtAutoDest"
        Me.txtAutoDest.Size = New System.Drawing.Size(452, 20)
        Me.txtAutoDest.TabIndex = 4
        Me.txtAutoDest.Visible = False
        '
        'txtSecAutoDest
        '
        Me.txtSecAutoDest.Location = New System.Drawing.Point(156, 138)
        Me.txtSecAutoDest.MaxLength = 11
        Me.txtSecAutoDest.Name = "txtSecAutoDest"
        Me.txtSecAutoDest.Size = New System.Drawing.Size(452, 20)
        Me.txtSecAutoDest.TabIndex = 6
        Me.txtSecAutoDest.Visible = False
        '
        'txtFwdBusy
        '
        Me.txtFwdBusy.Location = New System.Drawing.Point(156, 191)
        Me.txtFwdBusy.MaxLength = 11
        Me.txtFwdBusy.Name = "txtFwdBusy"
        Me.txtFwdBusy.Size = New System.Drawing.Size(452, 20)
        Me.txtFwdBusy.TabIndex = 12
        Me.txtFwdBusy.Visible = False
        '
        'cboNumRings
        '
        Me.cboNumRings.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboNumRings.Location = New System.Drawing.Point(303, 218)
        Me.cboNumRings.Name = "cboNumRings"
        Me.cboNumRings.Size = New System.Drawing.Size(79, 21)
        Me.cboNumRings.TabIndex = 14
        Me.cboNumRings.Visible = False
        '
        'txtFwdNoAnswer
        '
        Me.txtFwdNoAnswer.Location = New System.Drawing.Point(156, 218)
        Me.txtFwdNoAnswer.MaxLength = 11
        Me.txtFwdNoAnswer.Name = "txtFwdNoAnswer"
        Me.txtFwdNoAnswer.Size = New System.Drawing.Size(141, 20)
        Me.txtFwdNoAnswer.TabIndex = 13
        Me.txtFwdNoAnswer.Visible = False
        '
        'txtAutoDTMF
        '
        Me.txtAutoDTMF.Location = New System.Drawing.Point(156, 244)
        Me.txtAutoDTMF.MaxLength = 64
        Me.txtAutoDTMF.Name = "txtAutoDTMF"
        Me.txtAutoDTMF.Size = New System.Drawing.Size(452, 20)
        Me.txtAutoDTMF.TabIndex = 18
        Me.txtAutoDTMF.Visible = False
        '
        'lblAccessNight
        '
        Me.lblAccessNight.Location = New System.Drawing.Point(367, 246)
        Me.lblAccessNight.Name = "lblAccessNight"
        Me.lblAccessNight.Size = New System.Drawing.Size(43, 16)
        Me.lblAccessNight.TabIndex = 42
        Me.lblAccessNight.Text = "Night:"
        Me.lblAccessNight.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblAccessNight.Visible = False
        '
        'cboAccessNight
        '
        Me.cboAccessNight.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboAccessNight.Location = New System.Drawing.Point(417, 244)
        Me.cboAccessNight.Name = "cboAccessNight"
        Me.cboAccessNight.Size = New System.Drawing.Size(190, 21)
        Me.cboAccessNight.TabIndex = 17
        Me.cboAccessNight.Visible = False
        '
        'cboAccessLevel
        '
        Me.cboAccessLevel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboAccessLevel.Location = New System.Drawing.Point(156, 244)
        Me.cboAccessLevel.Name = "cboAccessLevel"
        Me.cboAccessLevel.Size = New System.Drawing.Size(190, 21)
        Me.cboAccessLevel.TabIndex = 16
        Me.cboAccessLevel.Visible = False
        '
        'cboCallTimer
        '
        Me.cboCallTimer.Location = New System.Drawing.Point(474, 273)
        Me.cboCallTimer.Name = "cboCallTimer"
        Me.cboCallTimer.Size = New System.Drawing.Size(134, 21)
        Me.cboCallTimer.TabIndex = 20
        Me.cboCallTimer.Visible = False
        '
        'cboIdleTimeout
        '
        Me.cboIdleTimeout.Location = New System.Drawing.Point(156, 273)
        Me.cboIdleTimeout.Name = "cboIdleTimeout"
        Me.cboIdleTimeout.Size = New System.Drawing.Size(141, 21)
        Me.cboIdleTimeout.TabIndex = 19
        Me.cboIdleTimeout.Visible = False
        '
        'lblCallTimer
        '
        Me.lblCallTimer.Location = New System.Drawing.Point(323, 274)
        Me.lblCallTimer.Name = "lblCallTimer"
        Me.lblCallTimer.Size = New System.Drawing.Size(130, 19)
        Me.lblCallTimer.TabIndex = 44
        Me.lblCallTimer.Text = "Max Call Timer (secs):"
        Me.lblCallTimer.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblCallTimer.Visible = False
        '
        'lblIdleTimeout
        '
        Me.lblIdleTimeout.Location = New System.Drawing.Point(12, 274)
        Me.lblIdleTimeout.Name = "lblIdleTimeout"
        Me.lblIdleTimeout.Size = New System.Drawing.Size(136, 19)
        Me.lblIdleTimeout.TabIndex = 43
        Me.lblIdleTimeout.Text = "Idle Timeout (secs):"
        Me.lblIdleTimeout.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblIdleTimeout.Visible = False
        '
        'lblRingTone
        '
        Me.lblRingTone.Location = New System.Drawing.Point(388, 166)
        Me.lblRingTone.Name = "lblRingTone"
        Me.lblRingTone.Size = New System.Drawing.Size(80, 16)
        Me.lblRingTone.TabIndex = 35
        Me.lblRingTone.Text = "Ring Tone:"
        Me.lblRingTone.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblRingTone.Visible = False
        '
        'cboRingTone
        '
        Me.cboRingTone.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboRingTone.Location = New System.Drawing.Point(474, 164)
        Me.cboRingTone.Name = "cboRingTone"
        Me.cboRingTone.Size = New System.Drawing.Size(134, 21)
        Me.cboRingTone.TabIndex = 10
        Me.cboRingTone.Visible = False
        '
        'lblCodecType
        '
        Me.lblCodecType.Location = New System.Drawing.Point(12, 166)
        Me.lblCodecType.Name = "lblCodecType"
        Me.lblCodecType.Size = New System.Drawing.Size(136, 16)
        Me.lblCodecType.TabIndex = 34
        Me.lblCodecType.Text = "Codec Type:"
        Me.lblCodecType.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblCodecType.Visible = False
        '
        'cboCodecType
        '
        Me.cboCodecType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboCodecType.Location = New System.Drawing.Point(156, 164)
        Me.cboCodecType.Name = "cboCodecType"
        Me.cboCodecType.Size = New System.Drawing.Size(226, 21)
        Me.cboCodecType.TabIndex = 9
        Me.cboCodecType.Visible = False
        '
        'dgHuntGroups
        '
        Me.dgHuntGroups.AllowUserToAddRows = False
        Me.dgHuntGroups.AllowUserToDeleteRows = False
        Me.dgHuntGroups.AllowUserToResizeColumns = False
        Me.dgHuntGroups.AllowUserToResizeRows = False
        Me.dgHuntGroups.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dgHuntGroups.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgHuntGroups.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colDay, Me.colNight})
        Me.dgHuntGroups.EnableHeadersVisualStyles = False
        Me.dgHuntGroups.Location = New System.Drawing.Point(156, 112)
        Me.dgHuntGroups.MultiSelect = False
        Me.dgHuntGroups.Name = "dgHuntGroups"
        Me.dgHuntGroups.RowHeadersVisible = False
        Me.dgHuntGroups.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.dgHuntGroups.Size = New System.Drawing.Size(452, 126)
        Me.dgHuntGroups.TabIndex = 8
        Me.dgHuntGroups.Visible = False
        '
        'colDay
        '
        Me.colDay.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colDay.HeaderText = "Day Hunt Group"
        Me.colDay.Name = "colDay"
        Me.colDay.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.colDay.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'colNight
        '
        Me.colNight.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colNight.HeaderText = "Night Hunt Group"
        Me.colNight.Name = "colNight"
        Me.colNight.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.colNight.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'cboDNDOverride
        '
        Me.cboDNDOverride.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDNDOverride.Location = New System.Drawing.Point(156, 164)
        Me.cboDNDOverride.Name = "cboDNDOverride"
        Me.cboDNDOverride.Size = New System.Drawing.Size(452, 21)
        Me.cboDNDOverride.TabIndex = 11
        Me.cboDNDOverride.Visible = False
        '
        'lblDNDOverride
        '
        Me.lblDNDOverride.Location = New System.Drawing.Point(12, 165)
        Me.lblDNDOverride.Name = "lblDNDOverride"
        Me.lblDNDOverride.Size = New System.Drawing.Size(136, 19)
        Me.lblDNDOverride.TabIndex = 36
        Me.lblDNDOverride.Text = "DND Override Level:"
        Me.lblDNDOverride.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblDNDOverride.Visible = False
        '
        'PanelChecks
        '
        Me.PanelChecks.Controls.Add(Me.lblStealthPassword)
        Me.PanelChecks.Controls.Add(Me.chkSecondarySpeaker)
        Me.PanelChecks.Controls.Add(Me.chkAutoAnswer)
        Me.PanelChecks.Controls.Add(Me.chkCallQueue)
        Me.PanelChecks.Controls.Add(Me.chkVoiceAnnounce)
        Me.PanelChecks.Controls.Add(Me.chkDisableSpeaker)
        Me.PanelChecks.Controls.Add(Me.pbVOXInfo)
        Me.PanelChecks.Controls.Add(Me.chkStealthEnable)
        Me.PanelChecks.Controls.Add(Me.txtStealthPassword)
        Me.PanelChecks.Controls.Add(Me.chkDTMFTone)
        Me.PanelChecks.Controls.Add(Me.chkPrivacyTone)
        Me.PanelChecks.Controls.Add(Me.chkVOX)
        Me.PanelChecks.Controls.Add(Me.chkPreAnnounce)
        Me.PanelChecks.Controls.Add(Me.chkRingbackTone)
        Me.PanelChecks.Controls.Add(Me.chkIncompleteMsg)
        Me.PanelChecks.Controls.Add(Me.chkAuxInput)
        Me.PanelChecks.Controls.Add(Me.chkSuperSpeaker)
        Me.PanelChecks.Controls.Add(Me.chkSuperInput)
        Me.PanelChecks.Controls.Add(Me.chkAnalogFailover)
        Me.PanelChecks.Controls.Add(Me.cmdSuperSettings)
        Me.PanelChecks.Location = New System.Drawing.Point(0, 395)
        Me.PanelChecks.Name = "PanelChecks"
        Me.PanelChecks.Size = New System.Drawing.Size(615, 162)
        Me.PanelChecks.TabIndex = 26
        '
        'lblStealthPassword
        '
        Me.lblStealthPassword.Location = New System.Drawing.Point(222, 6)
        Me.lblStealthPassword.Name = "lblStealthPassword"
        Me.lblStealthPassword.Size = New System.Drawing.Size(102, 16)
        Me.lblStealthPassword.TabIndex = 18
        Me.lblStealthPassword.Text = "Stealth Password:"
        Me.lblStealthPassword.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblStealthPassword.Visible = False
        '
        'chkSecondarySpeaker
        '
        Me.chkSecondarySpeaker.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkSecondarySpeaker.Location = New System.Drawing.Point(420, 136)
        Me.chkSecondarySpeaker.Name = "chkSecondarySpeaker"
        Me.chkSecondarySpeaker.Size = New System.Drawing.Size(160, 20)
        Me.chkSecondarySpeaker.TabIndex = 17
        Me.chkSecondarySpeaker.Text = "Has Secondary Speaker:"
        Me.chkSecondarySpeaker.Visible = False
        '
        'chkAutoAnswer
        '
        Me.chkAutoAnswer.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkAutoAnswer.Location = New System.Drawing.Point(12, 109)
        Me.chkAutoAnswer.Name = "chkAutoAnswer"
        Me.chkAutoAnswer.Size = New System.Drawing.Size(160, 20)
        Me.chkAutoAnswer.TabIndex = 12
        Me.chkAutoAnswer.Text = "Auto Answer:"
        Me.chkAutoAnswer.Visible = False
        '
        'chkCallQueue
        '
        Me.chkCallQueue.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkCallQueue.Location = New System.Drawing.Point(222, 136)
        Me.chkCallQueue.Name = "chkCallQueue"
        Me.chkCallQueue.Size = New System.Drawing.Size(160, 20)
        Me.chkCallQueue.TabIndex = 16
        Me.chkCallQueue.Text = "Call Queueing Enabled:"
        Me.chkCallQueue.Visible = False
        '
        'chkVoiceAnnounce
        '
        Me.chkVoiceAnnounce.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkVoiceAnnounce.Location = New System.Drawing.Point(222, 109)
        Me.chkVoiceAnnounce.Name = "chkVoiceAnnounce"
        Me.chkVoiceAnnounce.Size = New System.Drawing.Size(160, 20)
        Me.chkVoiceAnnounce.TabIndex = 13
        Me.chkVoiceAnnounce.Text = "Voice Announce:"
        Me.chkVoiceAnnounce.Visible = False
        '
        'chkDisableSpeaker
        '
        Me.chkDisableSpeaker.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkDisableSpeaker.Location = New System.Drawing.Point(420, 109)
        Me.chkDisableSpeaker.Name = "chkDisableSpeaker"
        Me.chkDisableSpeaker.Size = New System.Drawing.Size(160, 20)
        Me.chkDisableSpeaker.TabIndex = 14
        Me.chkDisableSpeaker.Text = "Disable Internal Speaker:"
        Me.chkDisableSpeaker.Visible = False
        '
        'pbVOXInfo
        '
        Me.pbVOXInfo.Image = My.Resources.Resources.WarningSmall
        Me.pbVOXInfo.Location = New System.Drawing.Point(12, 33)
        Me.pbVOXInfo.Name = "pbVOXInfo"
        Me.pbVOXInfo.Size = New System.Drawing.Size(16, 16)
        Me.pbVOXInfo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pbVOXInfo.TabIndex = 58
        Me.pbVOXInfo.TabStop = False
        Me.pbVOXInfo.Visible = False
        '
        'chkStealthEnable
        '
        Me.chkStealthEnable.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkStealthEnable.Location = New System.Drawing.Point(12, 4)
        Me.chkStealthEnable.Name = "chkStealthEnable"
        Me.chkStealthEnable.Size = New System.Drawing.Size(160, 20)
        Me.chkStealthEnable.TabIndex = 0
        Me.chkStealthEnable.Text = "Allow Stealth Mode:"
        Me.chkStealthEnable.Visible = False
        '
        'txtStealthPassword
        '
        Me.txtStealthPassword.Location = New System.Drawing.Point(330, 4)
        Me.txtStealthPassword.Name = "txtStealthPassword"
        Me.txtStealthPassword.Size = New System.Drawing.Size(277, 20)
        Me.txtStealthPassword.TabIndex = 1
        Me.txtStealthPassword.Visible = False
        '
        'chkDTMFTone
        '
        Me.chkDTMFTone.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkDTMFTone.Location = New System.Drawing.Point(12, 136)
        Me.chkDTMFTone.Name = "chkDTMFTone"
        Me.chkDTMFTone.Size = New System.Drawing.Size(160, 20)
        Me.chkDTMFTone.TabIndex = 15
        Me.chkDTMFTone.Text = "Replay DTMF Tones:"
        Me.chkDTMFTone.Visible = False
        '
        'chkPrivacyTone
        '
        Me.chkPrivacyTone.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkPrivacyTone.Location = New System.Drawing.Point(12, 83)
        Me.chkPrivacyTone.Name = "chkPrivacyTone"
        Me.chkPrivacyTone.Size = New System.Drawing.Size(160, 20)
        Me.chkPrivacyTone.TabIndex = 9
        Me.chkPrivacyTone.Text = "Privacy Tone:"
        Me.chkPrivacyTone.Visible = False
        '
        'chkVOX
        '
        Me.chkVOX.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkVOX.Location = New System.Drawing.Point(12, 31)
        Me.chkVOX.Name = "chkVOX"
        Me.chkVOX.Size = New System.Drawing.Size(160, 20)
        Me.chkVOX.TabIndex = 2
        Me.chkVOX.Text = "Use VOX Activation:"
        Me.chkVOX.Visible = False
        '
        'chkPreAnnounce
        '
        Me.chkPreAnnounce.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkPreAnnounce.Location = New System.Drawing.Point(12, 57)
        Me.chkPreAnnounce.Name = "chkPreAnnounce"
        Me.chkPreAnnounce.Size = New System.Drawing.Size(160, 20)
        Me.chkPreAnnounce.TabIndex = 5
        Me.chkPreAnnounce.Text = "Pre-Announce Tone:"
        Me.chkPreAnnounce.Visible = False
        '
        'chkRingbackTone
        '
        Me.chkRingbackTone.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkRingbackTone.Location = New System.Drawing.Point(222, 57)
        Me.chkRingbackTone.Name = "chkRingbackTone"
        Me.chkRingbackTone.Size = New System.Drawing.Size(160, 20)
        Me.chkRingbackTone.TabIndex = 6
        Me.chkRingbackTone.Text = "Ringback Alert Tone:"
        Me.chkRingbackTone.Visible = False
        '
        'chkIncompleteMsg
        '
        Me.chkIncompleteMsg.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkIncompleteMsg.Location = New System.Drawing.Point(222, 83)
        Me.chkIncompleteMsg.Name = "chkIncompleteMsg"
        Me.chkIncompleteMsg.Size = New System.Drawing.Size(160, 20)
        Me.chkIncompleteMsg.TabIndex = 10
        Me.chkIncompleteMsg.Text = "Incomplete Call Message:"
        Me.chkIncompleteMsg.Visible = False
        '
        'chkAuxInput
        '
        Me.chkAuxInput.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkAuxInput.Location = New System.Drawing.Point(222, 31)
        Me.chkAuxInput.Name = "chkAuxInput"
        Me.chkAuxInput.Size = New System.Drawing.Size(160, 20)
        Me.chkAuxInput.TabIndex = 3
        Me.chkAuxInput.Text = "Aux Input Enabled:"
        Me.chkAuxInput.Visible = False
        '
        'chkSuperSpeaker
        '
        Me.chkSuperSpeaker.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkSuperSpeaker.Location = New System.Drawing.Point(420, 57)
        Me.chkSuperSpeaker.Name = "chkSuperSpeaker"
        Me.chkSuperSpeaker.Size = New System.Drawing.Size(160, 20)
        Me.chkSuperSpeaker.TabIndex = 7
        Me.chkSuperSpeaker.Text = "Supervise Speaker Wiring:"
        Me.chkSuperSpeaker.Visible = False
        '
        'chkSuperInput
        '
        Me.chkSuperInput.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkSuperInput.Location = New System.Drawing.Point(420, 83)
        Me.chkSuperInput.Name = "chkSuperInput"
        Me.chkSuperInput.Size = New System.Drawing.Size(160, 20)
        Me.chkSuperInput.TabIndex = 11
        Me.chkSuperInput.Text = "Supervise Input Wiring:"
        Me.chkSuperInput.Visible = False
        '
        'chkAnalogFailover
        '
        Me.chkAnalogFailover.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkAnalogFailover.Location = New System.Drawing.Point(420, 31)
        Me.chkAnalogFailover.Name = "chkAnalogFailover"
        Me.chkAnalogFailover.Size = New System.Drawing.Size(160, 20)
        Me.chkAnalogFailover.TabIndex = 4
        Me.chkAnalogFailover.Text = "Analog Failover:"
        Me.chkAnalogFailover.Visible = False
        '
        'cmdSuperSettings
        '
        Me.cmdSuperSettings.Image = My.Resources.Resources.GearSmall
        Me.cmdSuperSettings.Location = New System.Drawing.Point(584, 55)
        Me.cmdSuperSettings.Name = "cmdSuperSettings"
        Me.cmdSuperSettings.Size = New System.Drawing.Size(24, 24)
        Me.cmdSuperSettings.TabIndex = 8
        Me.ToolTip1.SetToolTip(Me.cmdSuperSettings, "Supervision Settings")
        Me.cmdSuperSettings.Visible = False
        '
        'PanelVPH
        '
        Me.PanelVPH.Controls.Add(Me.cboSwitchActivate)
        Me.PanelVPH.Controls.Add(Me.cboSwitchKey)
        Me.PanelVPH.Controls.Add(Me.cboInterKeyTimeout)
        Me.PanelVPH.Controls.Add(Me.cboFirstKeyTimeout)
        Me.PanelVPH.Controls.Add(Me.cboSwitchDeactivate)
        Me.PanelVPH.Controls.Add(Me.cboRelayDeactivate)
        Me.PanelVPH.Controls.Add(Me.cboRelayActivate)
        Me.PanelVPH.Controls.Add(Me.cboRelayKey)
        Me.PanelVPH.Controls.Add(Me.cboStartKey)
        Me.PanelVPH.Controls.Add(Me.txtPassCode)
        Me.PanelVPH.Controls.Add(Me.lblSwitchDeactivate)
        Me.PanelVPH.Controls.Add(Me.lblSwitchActivate)
        Me.PanelVPH.Controls.Add(Me.lblSwitchKey)
        Me.PanelVPH.Controls.Add(Me.lblInterKeyTimeout)
        Me.PanelVPH.Controls.Add(Me.lblFirstKeyTimeout)
        Me.PanelVPH.Controls.Add(Me.lblRelayDeactivate)
        Me.PanelVPH.Controls.Add(Me.lblRelayActivate)
        Me.PanelVPH.Controls.Add(Me.lblRelayKey)
        Me.PanelVPH.Controls.Add(Me.lblStartKey)
        Me.PanelVPH.Controls.Add(Me.lblPassCode)
        Me.PanelVPH.Location = New System.Drawing.Point(0, 395)
        Me.PanelVPH.Name = "PanelVPH"
        Me.PanelVPH.Size = New System.Drawing.Size(615, 162)
        Me.PanelVPH.TabIndex = 27
        Me.PanelVPH.Visible = False
        '
        'cboSwitchActivate
        '
        Me.cboSwitchActivate.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSwitchActivate.FormattingEnabled = True
        Me.cboSwitchActivate.Location = New System.Drawing.Point(510, 79)
        Me.cboSwitchActivate.Name = "cboSwitchActivate"
        Me.cboSwitchActivate.Size = New System.Drawing.Size(98, 21)
        Me.cboSwitchActivate.TabIndex = 8
        '
        'cboSwitchKey
        '
        Me.cboSwitchKey.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSwitchKey.FormattingEnabled = True
        Me.cboSwitchKey.Location = New System.Drawing.Point(510, 54)
        Me.cboSwitchKey.Name = "cboSwitchKey"
        Me.cboSwitchKey.Size = New System.Drawing.Size(98, 21)
        Me.cboSwitchKey.TabIndex = 7
        '
        'cboInterKeyTimeout
        '
        Me.cboInterKeyTimeout.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboInterKeyTimeout.FormattingEnabled = True
        Me.cboInterKeyTimeout.Location = New System.Drawing.Point(510, 29)
        Me.cboInterKeyTimeout.Name = "cboInterKeyTimeout"
        Me.cboInterKeyTimeout.Size = New System.Drawing.Size(98, 21)
        Me.cboInterKeyTimeout.TabIndex = 6
        '
        'cboFirstKeyTimeout
        '
        Me.cboFirstKeyTimeout.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboFirstKeyTimeout.FormattingEnabled = True
        Me.cboFirstKeyTimeout.Location = New System.Drawing.Point(510, 4)
        Me.cboFirstKeyTimeout.Name = "cboFirstKeyTimeout"
        Me.cboFirstKeyTimeout.Size = New System.Drawing.Size(98, 21)
        Me.cboFirstKeyTimeout.TabIndex = 5
        '
        'cboSwitchDeactivate
        '
        Me.cboSwitchDeactivate.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSwitchDeactivate.FormattingEnabled = True
        Me.cboSwitchDeactivate.Location = New System.Drawing.Point(510, 104)
        Me.cboSwitchDeactivate.Name = "cboSwitchDeactivate"
        Me.cboSwitchDeactivate.Size = New System.Drawing.Size(98, 21)
        Me.cboSwitchDeactivate.TabIndex = 9
        '
        'cboRelayDeactivate
        '
        Me.cboRelayDeactivate.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboRelayDeactivate.FormattingEnabled = True
        Me.cboRelayDeactivate.Location = New System.Drawing.Point(156, 104)
        Me.cboRelayDeactivate.Name = "cboRelayDeactivate"
        Me.cboRelayDeactivate.Size = New System.Drawing.Size(141, 21)
        Me.cboRelayDeactivate.TabIndex = 4
        '
        'cboRelayActivate
        '
        Me.cboRelayActivate.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboRelayActivate.FormattingEnabled = True
        Me.cboRelayActivate.Location = New System.Drawing.Point(156, 79)
        Me.cboRelayActivate.Name = "cboRelayActivate"
        Me.cboRelayActivate.Size = New System.Drawing.Size(141, 21)
        Me.cboRelayActivate.TabIndex = 3
        '
        'cboRelayKey
        '
        Me.cboRelayKey.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboRelayKey.FormattingEnabled = True
        Me.cboRelayKey.Location = New System.Drawing.Point(156, 54)
        Me.cboRelayKey.Name = "cboRelayKey"
        Me.cboRelayKey.Size = New System.Drawing.Size(141, 21)
        Me.cboRelayKey.TabIndex = 2
        '
        'cboStartKey
        '
        Me.cboStartKey.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboStartKey.FormattingEnabled = True
        Me.cboStartKey.Location = New System.Drawing.Point(156, 29)
        Me.cboStartKey.Name = "cboStartKey"
        Me.cboStartKey.Size = New System.Drawing.Size(141, 21)
        Me.cboStartKey.TabIndex = 1
        '
        'txtPassCode
        '
        Me.txtPassCode.Location = New System.Drawing.Point(156, 4)
        Me.txtPassCode.MaxLength = 5
        Me.txtPassCode.Name = "txtPassCode"
        Me.txtPassCode.Size = New System.Drawing.Size(141, 20)
        Me.txtPassCode.TabIndex = 0
        '
        'lblSwitchDeactivate
        '
        Me.lblSwitchDeactivate.Location = New System.Drawing.Point(321, 106)
        Me.lblSwitchDeactivate.Name = "lblSwitchDeactivate"
        Me.lblSwitchDeactivate.Size = New System.Drawing.Size(183, 16)
        Me.lblSwitchDeactivate.TabIndex = 19
        Me.lblSwitchDeactivate.Text = "Control Group Deactivate Key:"
        Me.lblSwitchDeactivate.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblSwitchActivate
        '
        Me.lblSwitchActivate.Location = New System.Drawing.Point(321, 81)
        Me.lblSwitchActivate.Name = "lblSwitchActivate"
        Me.lblSwitchActivate.Size = New System.Drawing.Size(183, 16)
        Me.lblSwitchActivate.TabIndex = 18
        Me.lblSwitchActivate.Text = "Control Group Activate Key:"
        Me.lblSwitchActivate.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblSwitchKey
        '
        Me.lblSwitchKey.Location = New System.Drawing.Point(321, 56)
        Me.lblSwitchKey.Name = "lblSwitchKey"
        Me.lblSwitchKey.Size = New System.Drawing.Size(183, 16)
        Me.lblSwitchKey.TabIndex = 17
        Me.lblSwitchKey.Text = "Control Group Key:"
        Me.lblSwitchKey.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblInterKeyTimeout
        '
        Me.lblInterKeyTimeout.Location = New System.Drawing.Point(321, 31)
        Me.lblInterKeyTimeout.Name = "lblInterKeyTimeout"
        Me.lblInterKeyTimeout.Size = New System.Drawing.Size(183, 16)
        Me.lblInterKeyTimeout.TabIndex = 16
        Me.lblInterKeyTimeout.Text = "Inter Key Timeout (secs):"
        Me.lblInterKeyTimeout.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblFirstKeyTimeout
        '
        Me.lblFirstKeyTimeout.Location = New System.Drawing.Point(321, 6)
        Me.lblFirstKeyTimeout.Name = "lblFirstKeyTimeout"
        Me.lblFirstKeyTimeout.Size = New System.Drawing.Size(183, 16)
        Me.lblFirstKeyTimeout.TabIndex = 15
        Me.lblFirstKeyTimeout.Text = "First Key Timeout (secs):"
        Me.lblFirstKeyTimeout.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblRelayDeactivate
        '
        Me.lblRelayDeactivate.Location = New System.Drawing.Point(12, 106)
        Me.lblRelayDeactivate.Name = "lblRelayDeactivate"
        Me.lblRelayDeactivate.Size = New System.Drawing.Size(136, 16)
        Me.lblRelayDeactivate.TabIndex = 14
        Me.lblRelayDeactivate.Text = "Relay Deactivate Key:"
        Me.lblRelayDeactivate.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblRelayActivate
        '
        Me.lblRelayActivate.Location = New System.Drawing.Point(12, 81)
        Me.lblRelayActivate.Name = "lblRelayActivate"
        Me.lblRelayActivate.Size = New System.Drawing.Size(136, 16)
        Me.lblRelayActivate.TabIndex = 13
        Me.lblRelayActivate.Text = "Relay Activate Key:"
        Me.lblRelayActivate.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblRelayKey
        '
        Me.lblRelayKey.Location = New System.Drawing.Point(12, 56)
        Me.lblRelayKey.Name = "lblRelayKey"
        Me.lblRelayKey.Size = New System.Drawing.Size(136, 16)
        Me.lblRelayKey.TabIndex = 12
        Me.lblRelayKey.Text = "Relay Key:"
        Me.lblRelayKey.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblStartKey
        '
        Me.lblStartKey.Location = New System.Drawing.Point(12, 31)
        Me.lblStartKey.Name = "lblStartKey"
        Me.lblStartKey.Size = New System.Drawing.Size(136, 16)
        Me.lblStartKey.TabIndex = 11
        Me.lblStartKey.Text = "Start Key:"
        Me.lblStartKey.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblPassCode
        '
        Me.lblPassCode.Location = New System.Drawing.Point(12, 6)
        Me.lblPassCode.Name = "lblPassCode"
        Me.lblPassCode.Size = New System.Drawing.Size(136, 16)
        Me.lblPassCode.TabIndex = 10
        Me.lblPassCode.Text = "Access Passcode:"
        Me.lblPassCode.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PanelExtra
        '
        Me.PanelExtra.Controls.Add(Me.cmdSecurity)
        Me.PanelExtra.Controls.Add(Me.cmdGroups)
        Me.PanelExtra.Controls.Add(Me.cmdToneVolumes)
        Me.PanelExtra.Controls.Add(Me.cmdStatusReport)
        Me.PanelExtra.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.PanelExtra.Location = New System.Drawing.Point(4, 607)
        Me.PanelExtra.Name = "PanelExtra"
        Me.PanelExtra.Padding = New System.Windows.Forms.Padding(0, 0, 3, 0)
        Me.PanelExtra.Size = New System.Drawing.Size(615, 32)
        Me.PanelExtra.TabIndex = 2
        '
        'cmdSecurity
        '
        Me.cmdSecurity.Image = My.Resources.Resources.LockClosedSmall
        Me.cmdSecurity.Location = New System.Drawing.Point(569, 3)
        Me.cmdSecurity.Name = "cmdSecurity"
        Me.cmdSecurity.Size = New System.Drawing.Size(40, 24)
        Me.cmdSecurity.TabIndex = 3
        Me.ToolTip1.SetToolTip(Me.cmdSecurity, "Security Settings")
        Me.cmdSecurity.Visible = False
        '
        'cmdGroups
        '
        Me.cmdGroups.Location = New System.Drawing.Point(448, 3)
        Me.cmdGroups.Name = "cmdGroups"
        Me.cmdGroups.Size = New System.Drawing.Size(115, 24)
        Me.cmdGroups.TabIndex = 2
        Me.cmdGroups.Text = "&Group Membership"
        '
        'cmdToneVolumes
        '
        Me.cmdToneVolumes.Location = New System.Drawing.Point(327, 3)
        Me.cmdToneVolumes.Name = "cmdToneVolumes"
        Me.cmdToneVolumes.Size = New System.Drawing.Size(115, 24)
        Me.cmdToneVolumes.TabIndex = 1
        Me.cmdToneVolumes.Text = "Tone Volumes"
        Me.cmdToneVolumes.Visible = False
        '
        'cmdStatusReport
        '
        Me.cmdStatusReport.Location = New System.Drawing.Point(206, 3)
        Me.cmdStatusReport.Name = "cmdStatusReport"
        Me.cmdStatusReport.Size = New System.Drawing.Size(115, 24)
        Me.cmdStatusReport.TabIndex = 0
        Me.cmdStatusReport.Text = "Status Reporting"
        Me.cmdStatusReport.Visible = False
        '
        'cmdCancel
        '
        Me.cmdCancel.Image = My.Resources.Resources.CancelSmall
        Me.cmdCancel.Location = New System.Drawing.Point(586, 2)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(78, 24)
        Me.cmdCancel.TabIndex = 5
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdCancel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        'cmdCopy
        '
        Me.cmdCopy.Location = New System.Drawing.Point(418, 2)
        Me.cmdCopy.Name = "cmdCopy"
        Me.cmdCopy.Size = New System.Drawing.Size(78, 24)
        Me.cmdCopy.TabIndex = 3
        Me.cmdCopy.Text = "C&opy"
        '
        'cmdSamplePage
        '
        Me.cmdSamplePage.Location = New System.Drawing.Point(91, 2)
        Me.cmdSamplePage.Name = "cmdSamplePage"
        Me.cmdSamplePage.Size = New System.Drawing.Size(92, 24)
        Me.cmdSamplePage.TabIndex = 1
        Me.cmdSamplePage.Text = "&Sample Page"
        Me.cmdSamplePage.Visible = False
        '
        'TabControl1
        '
        Me.TabControl1.ItemSize = New System.Drawing.Size(45, 18)
        Me.TabControl1.Location = New System.Drawing.Point(7, 2)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(658, 689)
        Me.TabControl1.SizeMode = System.Windows.Forms.TabSizeMode.Fixed
        Me.TabControl1.TabIndex = 1
        '
        'cboCardNum
        '
        Me.cboCardNum.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboCardNum.Location = New System.Drawing.Point(108, 8)
        Me.cboCardNum.Name = "cboCardNum"
        Me.cboCardNum.Size = New System.Drawing.Size(500, 21)
        Me.cboCardNum.TabIndex = 0
        '
        'lblCardNum
        '
        Me.lblCardNum.Location = New System.Drawing.Point(7, 7)
        Me.lblCardNum.Name = "lblCardNum"
        Me.lblCardNum.Size = New System.Drawing.Size(95, 23)
        Me.lblCardNum.TabIndex = 3
        Me.lblCardNum.Text = "Active Card:"
        Me.lblCardNum.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmdNext
        '
        Me.cmdNext.Image = My.Resources.Resources.NavNextSmall
        Me.cmdNext.Location = New System.Drawing.Point(640, 7)
        Me.cmdNext.Name = "cmdNext"
        Me.cmdNext.Size = New System.Drawing.Size(25, 23)
        Me.cmdNext.TabIndex = 2
        '
        'cmdPrevious
        '
        Me.cmdPrevious.Image = My.Resources.Resources.NavPreviousSmall
        Me.cmdPrevious.Location = New System.Drawing.Point(613, 7)
        Me.cmdPrevious.Name = "cmdPrevious"
        Me.cmdPrevious.Size = New System.Drawing.Size(25, 23)
        Me.cmdPrevious.TabIndex = 1
        '
        'cmdVolume
        '
        Me.cmdVolume.Image = My.Resources.Resources.SoundSmall
        Me.cmdVolume.Location = New System.Drawing.Point(189, 2)
        Me.cmdVolume.Name = "cmdVolume"
        Me.cmdVolume.Size = New System.Drawing.Size(40, 24)
        Me.cmdVolume.TabIndex = 2
        Me.ToolTip1.SetToolTip(Me.cmdVolume, "Real-Time Volumes")
        Me.cmdVolume.Visible = False
        '
        'cmdApply
        '
        Me.cmdApply.Image = My.Resources.Resources.ApplySmall
        Me.cmdApply.Location = New System.Drawing.Point(502, 2)
        Me.cmdApply.Name = "cmdApply"
        Me.cmdApply.Size = New System.Drawing.Size(78, 24)
        Me.cmdApply.TabIndex = 4
        Me.cmdApply.Text = "&Apply"
        Me.cmdApply.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdApply.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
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
        'PanelButtons
        '
        Me.PanelButtons.Controls.Add(Me.cmdDefaults)
        Me.PanelButtons.Controls.Add(Me.cmdVolume)
        Me.PanelButtons.Controls.Add(Me.cmdApply)
        Me.PanelButtons.Controls.Add(Me.cmdCancel)
        Me.PanelButtons.Controls.Add(Me.cmdCopy)
        Me.PanelButtons.Controls.Add(Me.cmdSamplePage)
        Me.PanelButtons.Location = New System.Drawing.Point(9, 741)
        Me.PanelButtons.Name = "PanelButtons"
        Me.PanelButtons.Size = New System.Drawing.Size(670, 28)
        Me.PanelButtons.TabIndex = 2
        '
        'PanelCard
        '
        Me.PanelCard.Controls.Add(Me.cboCardNum)
        Me.PanelCard.Controls.Add(Me.cmdNext)
        Me.PanelCard.Controls.Add(Me.lblCardNum)
        Me.PanelCard.Controls.Add(Me.cmdPrevious)
        Me.PanelCard.Location = New System.Drawing.Point(9, 6)
        Me.PanelCard.Name = "PanelCard"
        Me.PanelCard.Size = New System.Drawing.Size(670, 36)
        Me.PanelCard.TabIndex = 0
        Me.PanelCard.Visible = False
        '
        'PanelMain
        '
        Me.PanelMain.Controls.Add(Me.GroupBoxChannel)
        Me.PanelMain.Controls.Add(Me.TabControl1)
        Me.PanelMain.Location = New System.Drawing.Point(9, 44)
        Me.PanelMain.Name = "PanelMain"
        Me.PanelMain.Size = New System.Drawing.Size(670, 694)
        Me.PanelMain.TabIndex = 1
        '
        'cmdDefaults
        '
        Me.cmdDefaults.Location = New System.Drawing.Point(7, 2)
        Me.cmdDefaults.Name = "cmdDefaults"
        Me.cmdDefaults.Size = New System.Drawing.Size(78, 24)
        Me.cmdDefaults.TabIndex = 0
        Me.cmdDefaults.Text = "&Defaults"
        '
        'cboAutoDest
        '
        Me.cboAutoDest.Location = New System.Drawing.Point(156, 112)
        Me.cboAutoDest.Name = "cboAutoDest"
        Me.cboAutoDest.Size = New System.Drawing.Size(452, 21)
        Me.cboAutoDest.TabIndex = 5
        Me.cboAutoDest.Visible = False
        '
        'cboSecAutoDest
        '
        Me.cboSecAutoDest.Location = New System.Drawing.Point(156, 138)
        Me.cboSecAutoDest.Name = "cboSecAutoDest"
        Me.cboSecAutoDest.Size = New System.Drawing.Size(452, 21)
        Me.cboSecAutoDest.TabIndex = 7
        Me.cboSecAutoDest.Visible = False
        '
        'frmChannels
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(689, 772)
        Me.Controls.Add(Me.PanelCard)
        Me.Controls.Add(Me.PanelButtons)
        Me.Controls.Add(Me.PanelMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "frmChannels"
        Me.ShowInTaskbar = False
        Me.Text = "frmChannels"
        Me.GroupBoxChannel.ResumeLayout(False)
        Me.PanelMode.ResumeLayout(False)
        Me.PanelControls.ResumeLayout(False)
        Me.PanelControls.PerformLayout()
        CType(Me.tbPageVol, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbHuntGroup, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbExtXmtVol, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbExtRecVol, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbXmtVol, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbRecVol, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dgHuntGroups, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelChecks.ResumeLayout(False)
        Me.PanelChecks.PerformLayout()
        CType(Me.pbVOXInfo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelVPH.ResumeLayout(False)
        Me.PanelVPH.PerformLayout()
        Me.PanelExtra.ResumeLayout(False)
        Me.VolumeContextMenu.ResumeLayout(False)
        Me.PanelButtons.ResumeLayout(False)
        Me.PanelCard.ResumeLayout(False)
        Me.PanelMain.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
