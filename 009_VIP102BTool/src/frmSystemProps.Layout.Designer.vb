Partial Class frmSystemProps
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.GroupBoxHybrid = New System.Windows.Forms.GroupBox()
        Me.lblCodecHybrid = New System.Windows.Forms.Label()
        Me.cboCodecHybrid = New System.Windows.Forms.ComboBox()
        Me.cboEmergRelayLevel = New System.Windows.Forms.ComboBox()
        Me.cboEmergXferGroup = New System.Windows.Forms.ComboBox()
        Me.cboSignGroup = New System.Windows.Forms.ComboBox()
        Me.txtSilencePeriod = New System.Windows.Forms.TextBox()
        Me.txtDirectCtrlSense = New System.Windows.Forms.TextBox()
        Me.dpDigitalInterval = New VIP102BTool.DurationPicker()
        Me.dpRingbackTimeout = New VIP102BTool.DurationPicker()
        Me.dpQueueTimeout = New VIP102BTool.DurationPicker()
        Me.txtAccessDialCode = New System.Windows.Forms.TextBox()
        Me.cboEmergLevel = New System.Windows.Forms.ComboBox()
        Me.dpEmergXferTimeout = New VIP102BTool.DurationPicker()
        Me.lblAppServerInfo = New System.Windows.Forms.Label()
        Me.pbAppServerInfo = New System.Windows.Forms.PictureBox()
        Me.lblEmergRelayLevel = New System.Windows.Forms.Label()
        Me.chkEmergXferTimeout = New System.Windows.Forms.CheckBox()
        Me.lblEmergXferGroup = New System.Windows.Forms.Label()
        Me.chkEmergXferPage = New System.Windows.Forms.CheckBox()
        Me.cmdDayNight = New System.Windows.Forms.Button()
        Me.lblSignGroup = New System.Windows.Forms.Label()
        Me.lblDigitalInterval = New System.Windows.Forms.Label()
        Me.chkDigitalCorrect = New System.Windows.Forms.CheckBox()
        Me.lblQueueTimeout = New System.Windows.Forms.Label()
        Me.lblRingbackTimeout = New System.Windows.Forms.Label()
        Me.chkSwitchFailNotify = New System.Windows.Forms.CheckBox()
        Me.chkOWPreAnnounce = New System.Windows.Forms.CheckBox()
        Me.chkConfirmationTone = New System.Windows.Forms.CheckBox()
        Me.chkDetectCardFaults = New System.Windows.Forms.CheckBox()
        Me.lblAccessDialCode = New System.Windows.Forms.Label()
        Me.chkMicVOX = New System.Windows.Forms.CheckBox()
        Me.lblEmergLevel = New System.Windows.Forms.Label()
        Me.lblSilencePeriod = New System.Windows.Forms.Label()
        Me.lblDirectCtrlSense = New System.Windows.Forms.Label()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdDefaults = New System.Windows.Forms.Button()
        Me.cmdApply = New System.Windows.Forms.Button()
        Me.GroupBoxAdmin = New System.Windows.Forms.GroupBox()
        Me.lblCodecAdmin = New System.Windows.Forms.Label()
        Me.cboCodecAdmin = New System.Windows.Forms.ComboBox()
        Me.txtAdminIODesc = New System.Windows.Forms.TextBox()
        Me.lblAdminIODesc = New System.Windows.Forms.Label()
        Me.txtAdminIOCode = New System.Windows.Forms.TextBox()
        Me.lblAdminIOCode = New System.Windows.Forms.Label()
        Me.dpRingbackAdmin = New VIP102BTool.DurationPicker()
        Me.lblRingbackAdmin = New System.Windows.Forms.Label()
        Me.GroupBoxRCA = New System.Windows.Forms.GroupBox()
        Me.txtOWGainPreAnn = New System.Windows.Forms.TextBox()
        Me.lblOWGainPreAnn = New System.Windows.Forms.Label()
        Me.txtOWGainToSpkr = New System.Windows.Forms.TextBox()
        Me.lblOWGainToSpkr = New System.Windows.Forms.Label()
        Me.txtHFGainConf = New System.Windows.Forms.TextBox()
        Me.lblHFGainConf = New System.Windows.Forms.Label()
        Me.txtHFGainPreAnn = New System.Windows.Forms.TextBox()
        Me.lblHFGainPreAnn = New System.Windows.Forms.Label()
        Me.txtHFGainPrivacy = New System.Windows.Forms.TextBox()
        Me.lblHFGainPrivacy = New System.Windows.Forms.Label()
        Me.txtHFGainFromSpkr = New System.Windows.Forms.TextBox()
        Me.lblHFGainFromSpkr = New System.Windows.Forms.Label()
        Me.txtHFGainToSpkr = New System.Windows.Forms.TextBox()
        Me.lblHFGainToSpkr = New System.Windows.Forms.Label()
        Me.txtRcaRelease = New System.Windows.Forms.TextBox()
        Me.txtRcaAttack = New System.Windows.Forms.TextBox()
        Me.dpRcaDigitalInterval = New VIP102BTool.DurationPicker()
        Me.lblRcaDigitalInterval = New System.Windows.Forms.Label()
        Me.chkRcaDigitalCorrect = New System.Windows.Forms.CheckBox()
        Me.lblRcaRelease = New System.Windows.Forms.Label()
        Me.lblRcaAttack = New System.Windows.Forms.Label()
        Me.GroupBoxClockGW = New System.Windows.Forms.GroupBox()
        Me.lblLCDTimeFormat = New System.Windows.Forms.Label()
        Me.cboLCDTimeFormat = New System.Windows.Forms.ComboBox()
        Me.txtLCDTimeout = New System.Windows.Forms.TextBox()
        Me.lblLCDTimeout = New System.Windows.Forms.Label()
        Me.txtPresenceInterval = New System.Windows.Forms.TextBox()
        Me.lblPresenceInterval = New System.Windows.Forms.Label()
        Me.chkPresenceEnable = New System.Windows.Forms.CheckBox()
        Me.txtClockIODesc = New System.Windows.Forms.TextBox()
        Me.lblClockIODesc = New System.Windows.Forms.Label()
        Me.txtClockIOCode = New System.Windows.Forms.TextBox()
        Me.lblClockIOCode = New System.Windows.Forms.Label()
        Me.cmdEmail = New System.Windows.Forms.Button()
        Me.PanelButtons = New System.Windows.Forms.Panel()
        Me.GroupBoxHybrid.SuspendLayout()
        CType(Me.pbAppServerInfo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBoxAdmin.SuspendLayout()
        Me.GroupBoxRCA.SuspendLayout()
        Me.GroupBoxClockGW.SuspendLayout()
        Me.PanelButtons.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBoxHybrid
        '
        Me.GroupBoxHybrid.Controls.Add(Me.lblCodecHybrid)
        Me.GroupBoxHybrid.Controls.Add(Me.cboCodecHybrid)
        Me.GroupBoxHybrid.Controls.Add(Me.cboEmergRelayLevel)
        Me.GroupBoxHybrid.Controls.Add(Me.cboEmergXferGroup)
        Me.GroupBoxHybrid.Controls.Add(Me.cboSignGroup)
        Me.GroupBoxHybrid.Controls.Add(Me.txtSilencePeriod)
        Me.GroupBoxHybrid.Controls.Add(Me.txtDirectCtrlSense)
        Me.GroupBoxHybrid.Controls.Add(Me.dpDigitalInterval)
        Me.GroupBoxHybrid.Controls.Add(Me.dpRingbackTimeout)
        Me.GroupBoxHybrid.Controls.Add(Me.dpQueueTimeout)
        Me.GroupBoxHybrid.Controls.Add(Me.txtAccessDialCode)
        Me.GroupBoxHybrid.Controls.Add(Me.cboEmergLevel)
        Me.GroupBoxHybrid.Controls.Add(Me.dpEmergXferTimeout)
        Me.GroupBoxHybrid.Controls.Add(Me.lblAppServerInfo)
        Me.GroupBoxHybrid.Controls.Add(Me.pbAppServerInfo)
        Me.GroupBoxHybrid.Controls.Add(Me.lblEmergRelayLevel)
        Me.GroupBoxHybrid.Controls.Add(Me.chkEmergXferTimeout)
        Me.GroupBoxHybrid.Controls.Add(Me.lblEmergXferGroup)
        Me.GroupBoxHybrid.Controls.Add(Me.chkEmergXferPage)
        Me.GroupBoxHybrid.Controls.Add(Me.cmdDayNight)
        Me.GroupBoxHybrid.Controls.Add(Me.lblSignGroup)
        Me.GroupBoxHybrid.Controls.Add(Me.lblDigitalInterval)
        Me.GroupBoxHybrid.Controls.Add(Me.chkDigitalCorrect)
        Me.GroupBoxHybrid.Controls.Add(Me.lblQueueTimeout)
        Me.GroupBoxHybrid.Controls.Add(Me.lblRingbackTimeout)
        Me.GroupBoxHybrid.Controls.Add(Me.chkSwitchFailNotify)
        Me.GroupBoxHybrid.Controls.Add(Me.chkOWPreAnnounce)
        Me.GroupBoxHybrid.Controls.Add(Me.chkConfirmationTone)
        Me.GroupBoxHybrid.Controls.Add(Me.chkDetectCardFaults)
        Me.GroupBoxHybrid.Controls.Add(Me.lblAccessDialCode)
        Me.GroupBoxHybrid.Controls.Add(Me.chkMicVOX)
        Me.GroupBoxHybrid.Controls.Add(Me.lblEmergLevel)
        Me.GroupBoxHybrid.Controls.Add(Me.lblSilencePeriod)
        Me.GroupBoxHybrid.Controls.Add(Me.lblDirectCtrlSense)
        Me.GroupBoxHybrid.Location = New System.Drawing.Point(16, 16)
        Me.GroupBoxHybrid.Name = "GroupBoxHybrid"
        Me.GroupBoxHybrid.Size = New System.Drawing.Size(531, 562)
        Me.GroupBoxHybrid.TabIndex = 0
        Me.GroupBoxHybrid.TabStop = False
        Me.GroupBoxHybrid.Visible = False
        '
        'lblCodecHybrid
        '
        Me.lblCodecHybrid.AutoSize = True
        Me.lblCodecHybrid.Location = New System.Drawing.Point(16, 215)
        Me.lblCodecHybrid.Name = "lblCodecHybrid"
        Me.lblCodecHybrid.Size = New System.Drawing.Size(68, 13)
        Me.lblCodecHybrid.TabIndex = 28
        Me.lblCodecHybrid.Text = "Codec Type:"
        Me.lblCodecHybrid.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboCodecHybrid
        '
        Me.cboCodecHybrid.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboCodecHybrid.Location = New System.Drawing.Point(316, 211)
        Me.cboCodecHybrid.Name = "cboCodecHybrid"
        Me.cboCodecHybrid.Size = New System.Drawing.Size(196, 21)
        Me.cboCodecHybrid.TabIndex = 7
        '
        'cboEmergRelayLevel
        '
        Me.cboEmergRelayLevel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboEmergRelayLevel.Location = New System.Drawing.Point(316, 184)
        Me.cboEmergRelayLevel.Name = "cboEmergRelayLevel"
        Me.cboEmergRelayLevel.Size = New System.Drawing.Size(196, 21)
        Me.cboEmergRelayLevel.TabIndex = 6
        '
        'cboEmergXferGroup
        '
        Me.cboEmergXferGroup.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboEmergXferGroup.Location = New System.Drawing.Point(316, 391)
        Me.cboEmergXferGroup.Name = "cboEmergXferGroup"
        Me.cboEmergXferGroup.Size = New System.Drawing.Size(196, 21)
        Me.cboEmergXferGroup.TabIndex = 14
        Me.cboEmergXferGroup.Visible = False
        '
        'cboSignGroup
        '
        Me.cboSignGroup.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSignGroup.Location = New System.Drawing.Point(316, 238)
        Me.cboSignGroup.Name = "cboSignGroup"
        Me.cboSignGroup.Size = New System.Drawing.Size(196, 21)
        Me.cboSignGroup.TabIndex = 8
        '
        'txtSilencePeriod
        '
        Me.txtSilencePeriod.Location = New System.Drawing.Point(316, 131)
        Me.txtSilencePeriod.Name = "txtSilencePeriod"
        Me.txtSilencePeriod.Size = New System.Drawing.Size(196, 20)
        Me.txtSilencePeriod.TabIndex = 4
        '
        'txtDirectCtrlSense
        '
        Me.txtDirectCtrlSense.Location = New System.Drawing.Point(316, 105)
        Me.txtDirectCtrlSense.Name = "txtDirectCtrlSense"
        Me.txtDirectCtrlSense.Size = New System.Drawing.Size(196, 20)
        Me.txtDirectCtrlSense.TabIndex = 3
        '
        'dpDigitalInterval
        '
        Me.dpDigitalInterval.BackColor = System.Drawing.SystemColors.Window
        Me.dpDigitalInterval.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.dpDigitalInterval.Location = New System.Drawing.Point(316, 292)
        Me.dpDigitalInterval.MaxValue = 5999
        Me.dpDigitalInterval.MinimumSize = New System.Drawing.Size(75, 22)
        Me.dpDigitalInterval.Name = "dpDigitalInterval"
        Me.dpDigitalInterval.ShowHours = False
        Me.dpDigitalInterval.Size = New System.Drawing.Size(196, 22)
        Me.dpDigitalInterval.TabIndex = 10
        '
        'dpRingbackTimeout
        '
        Me.dpRingbackTimeout.BackColor = System.Drawing.SystemColors.Window
        Me.dpRingbackTimeout.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.dpRingbackTimeout.Location = New System.Drawing.Point(316, 77)
        Me.dpRingbackTimeout.MaxValue = 5999
        Me.dpRingbackTimeout.MinimumSize = New System.Drawing.Size(75, 22)
        Me.dpRingbackTimeout.Name = "dpRingbackTimeout"
        Me.dpRingbackTimeout.ShowHours = False
        Me.dpRingbackTimeout.Size = New System.Drawing.Size(196, 22)
        Me.dpRingbackTimeout.TabIndex = 2
        '
        'dpQueueTimeout
        '
        Me.dpQueueTimeout.BackColor = System.Drawing.SystemColors.Window
        Me.dpQueueTimeout.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.dpQueueTimeout.Location = New System.Drawing.Point(316, 49)
        Me.dpQueueTimeout.MaxValue = 5999
        Me.dpQueueTimeout.MinimumSize = New System.Drawing.Size(75, 22)
        Me.dpQueueTimeout.Name = "dpQueueTimeout"
        Me.dpQueueTimeout.ShowHours = False
        Me.dpQueueTimeout.Size = New System.Drawing.Size(196, 22)
        Me.dpQueueTimeout.TabIndex = 1
        '
        'txtAccessDialCode
        '
        Me.txtAccessDialCode.Location = New System.Drawing.Point(316, 23)
        Me.txtAccessDialCode.Name = "txtAccessDialCode"
        Me.txtAccessDialCode.Size = New System.Drawing.Size(196, 20)
        Me.txtAccessDialCode.TabIndex = 0
        '
        'cboEmergLevel
        '
        Me.cboEmergLevel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboEmergLevel.Location = New System.Drawing.Point(316, 157)
        Me.cboEmergLevel.Name = "cboEmergLevel"
        Me.cboEmergLevel.Size = New System.Drawing.Size(196, 21)
        Me.cboEmergLevel.TabIndex = 5
        '
        'dpEmergXferTimeout
        '
        Me.dpEmergXferTimeout.BackColor = System.Drawing.SystemColors.Window
        Me.dpEmergXferTimeout.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.dpEmergXferTimeout.Location = New System.Drawing.Point(316, 364)
        Me.dpEmergXferTimeout.MaxValue = 5999
        Me.dpEmergXferTimeout.MinimumSize = New System.Drawing.Size(75, 22)
        Me.dpEmergXferTimeout.Name = "dpEmergXferTimeout"
        Me.dpEmergXferTimeout.ShowHours = False
        Me.dpEmergXferTimeout.Size = New System.Drawing.Size(196, 22)
        Me.dpEmergXferTimeout.TabIndex = 13
        '
        'lblAppServerInfo
        '
        Me.lblAppServerInfo.AutoSize = True
        Me.lblAppServerInfo.Location = New System.Drawing.Point(316, 341)
        Me.lblAppServerInfo.Name = "lblAppServerInfo"
        Me.lblAppServerInfo.Size = New System.Drawing.Size(166, 13)
        Me.lblAppServerInfo.TabIndex = 32
        Me.lblAppServerInfo.Text = "( Network Tab : Enter CC Server )"
        Me.lblAppServerInfo.Visible = False
        '
        'pbAppServerInfo
        '
        Me.pbAppServerInfo.Image = Global.VIP102BTool.My.Resources.Resources.WarningSmall
        Me.pbAppServerInfo.Location = New System.Drawing.Point(290, 339)
        Me.pbAppServerInfo.Name = "pbAppServerInfo"
        Me.pbAppServerInfo.Size = New System.Drawing.Size(16, 16)
        Me.pbAppServerInfo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pbAppServerInfo.TabIndex = 58
        Me.pbAppServerInfo.TabStop = False
        Me.pbAppServerInfo.Visible = False
        '
        'lblEmergRelayLevel
        '
        Me.lblEmergRelayLevel.AutoSize = True
        Me.lblEmergRelayLevel.Location = New System.Drawing.Point(16, 188)
        Me.lblEmergRelayLevel.Name = "lblEmergRelayLevel"
        Me.lblEmergRelayLevel.Size = New System.Drawing.Size(188, 13)
        Me.lblEmergRelayLevel.TabIndex = 27
        Me.lblEmergRelayLevel.Text = "Emergency Group Relay Priority Level:"
        Me.lblEmergRelayLevel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkEmergXferTimeout
        '
        Me.chkEmergXferTimeout.AutoSize = True
        Me.chkEmergXferTimeout.Location = New System.Drawing.Point(49, 367)
        Me.chkEmergXferTimeout.Name = "chkEmergXferTimeout"
        Me.chkEmergXferTimeout.Size = New System.Drawing.Size(189, 17)
        Me.chkEmergXferTimeout.TabIndex = 12
        Me.chkEmergXferTimeout.Text = "Overhead Page Timeout ( mm: ss )"
        '
        'lblEmergXferGroup
        '
        Me.lblEmergXferGroup.AutoSize = True
        Me.lblEmergXferGroup.Location = New System.Drawing.Point(49, 395)
        Me.lblEmergXferGroup.Name = "lblEmergXferGroup"
        Me.lblEmergXferGroup.Size = New System.Drawing.Size(117, 13)
        Me.lblEmergXferGroup.TabIndex = 31
        Me.lblEmergXferGroup.Text = "Overhead Page Group:"
        Me.lblEmergXferGroup.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblEmergXferGroup.Visible = False
        '
        'chkEmergXferPage
        '
        Me.chkEmergXferPage.AutoSize = True
        Me.chkEmergXferPage.Location = New System.Drawing.Point(19, 339)
        Me.chkEmergXferPage.Name = "chkEmergXferPage"
        Me.chkEmergXferPage.Size = New System.Drawing.Size(211, 17)
        Me.chkEmergXferPage.TabIndex = 11
        Me.chkEmergXferPage.Text = "Transfer Emergency to Overhead Page"
        '
        'cmdDayNight
        '
        Me.cmdDayNight.Location = New System.Drawing.Point(369, 524)
        Me.cmdDayNight.Name = "cmdDayNight"
        Me.cmdDayNight.Size = New System.Drawing.Size(143, 23)
        Me.cmdDayNight.TabIndex = 20
        Me.cmdDayNight.Text = "Day / Night Timing"
        Me.cmdDayNight.UseVisualStyleBackColor = True
        '
        'lblSignGroup
        '
        Me.lblSignGroup.AutoSize = True
        Me.lblSignGroup.Location = New System.Drawing.Point(16, 242)
        Me.lblSignGroup.Name = "lblSignGroup"
        Me.lblSignGroup.Size = New System.Drawing.Size(115, 13)
        Me.lblSignGroup.TabIndex = 29
        Me.lblSignGroup.Text = "LED Sign Page Group:"
        Me.lblSignGroup.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblDigitalInterval
        '
        Me.lblDigitalInterval.AutoSize = True
        Me.lblDigitalInterval.Location = New System.Drawing.Point(49, 297)
        Me.lblDigitalInterval.Name = "lblDigitalInterval"
        Me.lblDigitalInterval.Size = New System.Drawing.Size(157, 13)
        Me.lblDigitalInterval.TabIndex = 30
        Me.lblDigitalInterval.Text = "Clock Update Interval ( mm:ss ) "
        '
        'chkDigitalCorrect
        '
        Me.chkDigitalCorrect.AutoSize = True
        Me.chkDigitalCorrect.Location = New System.Drawing.Point(19, 268)
        Me.chkDigitalCorrect.Name = "chkDigitalCorrect"
        Me.chkDigitalCorrect.Size = New System.Drawing.Size(172, 17)
        Me.chkDigitalCorrect.TabIndex = 9
        Me.chkDigitalCorrect.Text = "Enable Digital Clock Correction"
        '
        'lblQueueTimeout
        '
        Me.lblQueueTimeout.AutoSize = True
        Me.lblQueueTimeout.Location = New System.Drawing.Point(16, 54)
        Me.lblQueueTimeout.Name = "lblQueueTimeout"
        Me.lblQueueTimeout.Size = New System.Drawing.Size(178, 13)
        Me.lblQueueTimeout.TabIndex = 22
        Me.lblQueueTimeout.Text = "Call Button Queue Timeout ( mm:ss )"
        '
        'lblRingbackTimeout
        '
        Me.lblRingbackTimeout.AutoSize = True
        Me.lblRingbackTimeout.Location = New System.Drawing.Point(16, 82)
        Me.lblRingbackTimeout.Name = "lblRingbackTimeout"
        Me.lblRingbackTimeout.Size = New System.Drawing.Size(147, 13)
        Me.lblRingbackTimeout.TabIndex = 23
        Me.lblRingbackTimeout.Text = "Hunt Group Timeout ( mm:ss )"
        '
        'chkSwitchFailNotify
        '
        Me.chkSwitchFailNotify.AutoSize = True
        Me.chkSwitchFailNotify.Location = New System.Drawing.Point(19, 503)
        Me.chkSwitchFailNotify.Name = "chkSwitchFailNotify"
        Me.chkSwitchFailNotify.Size = New System.Drawing.Size(207, 17)
        Me.chkSwitchFailNotify.TabIndex = 18
        Me.chkSwitchFailNotify.Text = "Call Switch Attempt Failure Notification"
        '
        'chkOWPreAnnounce
        '
        Me.chkOWPreAnnounce.AutoSize = True
        Me.chkOWPreAnnounce.Location = New System.Drawing.Point(19, 478)
        Me.chkOWPreAnnounce.Name = "chkOWPreAnnounce"
        Me.chkOWPreAnnounce.Size = New System.Drawing.Size(170, 17)
        Me.chkOWPreAnnounce.TabIndex = 17
        Me.chkOWPreAnnounce.Text = "One-Way Pre-Announce Tone"
        '
        'chkConfirmationTone
        '
        Me.chkConfirmationTone.AutoSize = True
        Me.chkConfirmationTone.Location = New System.Drawing.Point(19, 453)
        Me.chkConfirmationTone.Name = "chkConfirmationTone"
        Me.chkConfirmationTone.Size = New System.Drawing.Size(112, 17)
        Me.chkConfirmationTone.TabIndex = 16
        Me.chkConfirmationTone.Text = "Confirmation Tone"
        '
        'chkDetectCardFaults
        '
        Me.chkDetectCardFaults.AutoSize = True
        Me.chkDetectCardFaults.Location = New System.Drawing.Point(19, 428)
        Me.chkDetectCardFaults.Name = "chkDetectCardFaults"
        Me.chkDetectCardFaults.Size = New System.Drawing.Size(114, 17)
        Me.chkDetectCardFaults.TabIndex = 15
        Me.chkDetectCardFaults.Text = "Detect Card Faults"
        '
        'lblAccessDialCode
        '
        Me.lblAccessDialCode.AutoSize = True
        Me.lblAccessDialCode.Location = New System.Drawing.Point(16, 27)
        Me.lblAccessDialCode.Name = "lblAccessDialCode"
        Me.lblAccessDialCode.Size = New System.Drawing.Size(131, 13)
        Me.lblAccessDialCode.TabIndex = 21
        Me.lblAccessDialCode.Text = "System Access Dial Code:"
        '
        'chkMicVOX
        '
        Me.chkMicVOX.AutoSize = True
        Me.chkMicVOX.Location = New System.Drawing.Point(19, 528)
        Me.chkMicVOX.Name = "chkMicVOX"
        Me.chkMicVOX.Size = New System.Drawing.Size(107, 17)
        Me.chkMicVOX.TabIndex = 19
        Me.chkMicVOX.Text = "Microphone VOX"
        '
        'lblEmergLevel
        '
        Me.lblEmergLevel.AutoSize = True
        Me.lblEmergLevel.Location = New System.Drawing.Point(16, 161)
        Me.lblEmergLevel.Name = "lblEmergLevel"
        Me.lblEmergLevel.Size = New System.Drawing.Size(196, 13)
        Me.lblEmergLevel.TabIndex = 26
        Me.lblEmergLevel.Text = "Emergency Group Volume Priority Level:"
        Me.lblEmergLevel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblSilencePeriod
        '
        Me.lblSilencePeriod.AutoSize = True
        Me.lblSilencePeriod.Location = New System.Drawing.Point(16, 135)
        Me.lblSilencePeriod.Name = "lblSilencePeriod"
        Me.lblSilencePeriod.Size = New System.Drawing.Size(267, 13)
        Me.lblSilencePeriod.TabIndex = 25
        Me.lblSilencePeriod.Text = "Release : Handsfree Silence Confirmation Period ( ms ):"
        '
        'lblDirectCtrlSense
        '
        Me.lblDirectCtrlSense.AutoSize = True
        Me.lblDirectCtrlSense.Location = New System.Drawing.Point(16, 109)
        Me.lblDirectCtrlSense.Name = "lblDirectCtrlSense"
        Me.lblDirectCtrlSense.Size = New System.Drawing.Size(243, 13)
        Me.lblDirectCtrlSense.TabIndex = 24
        Me.lblDirectCtrlSense.Text = "Attack : Audio Detect Direction Control Sensitivity:"
        '
        'cmdCancel
        '
        Me.cmdCancel.Image = Global.VIP102BTool.My.Resources.Resources.CancelSmall
        Me.cmdCancel.Location = New System.Drawing.Point(461, 4)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(78, 24)
        Me.cmdCancel.TabIndex = 3
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdCancel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        'ToolTip1
        '
        Me.ToolTip1.AutoPopDelay = 5000
        Me.ToolTip1.InitialDelay = 200
        Me.ToolTip1.ReshowDelay = 100
        '
        'cmdDefaults
        '
        Me.cmdDefaults.Location = New System.Drawing.Point(8, 4)
        Me.cmdDefaults.Name = "cmdDefaults"
        Me.cmdDefaults.Size = New System.Drawing.Size(78, 24)
        Me.cmdDefaults.TabIndex = 0
        Me.cmdDefaults.Text = "&Defaults"
        '
        'cmdApply
        '
        Me.cmdApply.Image = Global.VIP102BTool.My.Resources.Resources.ApplySmall
        Me.cmdApply.Location = New System.Drawing.Point(377, 4)
        Me.cmdApply.Name = "cmdApply"
        Me.cmdApply.Size = New System.Drawing.Size(78, 24)
        Me.cmdApply.TabIndex = 2
        Me.cmdApply.Text = "&Apply"
        Me.cmdApply.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdApply.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        'GroupBoxAdmin
        '
        Me.GroupBoxAdmin.Controls.Add(Me.lblCodecAdmin)
        Me.GroupBoxAdmin.Controls.Add(Me.cboCodecAdmin)
        Me.GroupBoxAdmin.Controls.Add(Me.txtAdminIODesc)
        Me.GroupBoxAdmin.Controls.Add(Me.lblAdminIODesc)
        Me.GroupBoxAdmin.Controls.Add(Me.txtAdminIOCode)
        Me.GroupBoxAdmin.Controls.Add(Me.lblAdminIOCode)
        Me.GroupBoxAdmin.Controls.Add(Me.dpRingbackAdmin)
        Me.GroupBoxAdmin.Controls.Add(Me.lblRingbackAdmin)
        Me.GroupBoxAdmin.Location = New System.Drawing.Point(16, 16)
        Me.GroupBoxAdmin.Name = "GroupBoxAdmin"
        Me.GroupBoxAdmin.Size = New System.Drawing.Size(531, 233)
        Me.GroupBoxAdmin.TabIndex = 1
        Me.GroupBoxAdmin.TabStop = False
        Me.GroupBoxAdmin.Visible = False
        '
        'lblCodecAdmin
        '
        Me.lblCodecAdmin.AutoSize = True
        Me.lblCodecAdmin.Location = New System.Drawing.Point(16, 110)
        Me.lblCodecAdmin.Name = "lblCodecAdmin"
        Me.lblCodecAdmin.Size = New System.Drawing.Size(68, 13)
        Me.lblCodecAdmin.TabIndex = 7
        Me.lblCodecAdmin.Text = "Codec Type:"
        Me.lblCodecAdmin.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboCodecAdmin
        '
        Me.cboCodecAdmin.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboCodecAdmin.Location = New System.Drawing.Point(316, 106)
        Me.cboCodecAdmin.Name = "cboCodecAdmin"
        Me.cboCodecAdmin.Size = New System.Drawing.Size(196, 21)
        Me.cboCodecAdmin.TabIndex = 3
        '
        'txtAdminIODesc
        '
        Me.txtAdminIODesc.Location = New System.Drawing.Point(316, 50)
        Me.txtAdminIODesc.Name = "txtAdminIODesc"
        Me.txtAdminIODesc.Size = New System.Drawing.Size(196, 20)
        Me.txtAdminIODesc.TabIndex = 1
        '
        'lblAdminIODesc
        '
        Me.lblAdminIODesc.AutoSize = True
        Me.lblAdminIODesc.Location = New System.Drawing.Point(16, 54)
        Me.lblAdminIODesc.Name = "lblAdminIODesc"
        Me.lblAdminIODesc.Size = New System.Drawing.Size(157, 13)
        Me.lblAdminIODesc.TabIndex = 5
        Me.lblAdminIODesc.Text = "Device I/O Access Description:"
        '
        'txtAdminIOCode
        '
        Me.txtAdminIOCode.Location = New System.Drawing.Point(316, 23)
        Me.txtAdminIOCode.Name = "txtAdminIOCode"
        Me.txtAdminIOCode.Size = New System.Drawing.Size(196, 20)
        Me.txtAdminIOCode.TabIndex = 0
        '
        'lblAdminIOCode
        '
        Me.lblAdminIOCode.AutoSize = True
        Me.lblAdminIOCode.Location = New System.Drawing.Point(16, 27)
        Me.lblAdminIOCode.Name = "lblAdminIOCode"
        Me.lblAdminIOCode.Size = New System.Drawing.Size(129, 13)
        Me.lblAdminIOCode.TabIndex = 4
        Me.lblAdminIOCode.Text = "Device I/O Access Code:"
        '
        'dpRingbackAdmin
        '
        Me.dpRingbackAdmin.BackColor = System.Drawing.SystemColors.Window
        Me.dpRingbackAdmin.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.dpRingbackAdmin.Location = New System.Drawing.Point(316, 77)
        Me.dpRingbackAdmin.MaxValue = 5999
        Me.dpRingbackAdmin.MinimumSize = New System.Drawing.Size(75, 22)
        Me.dpRingbackAdmin.Name = "dpRingbackAdmin"
        Me.dpRingbackAdmin.ShowHours = False
        Me.dpRingbackAdmin.Size = New System.Drawing.Size(196, 22)
        Me.dpRingbackAdmin.TabIndex = 2
        '
        'lblRingbackAdmin
        '
        Me.lblRingbackAdmin.AutoSize = True
        Me.lblRingbackAdmin.Location = New System.Drawing.Point(16, 82)
        Me.lblRingbackAdmin.Name = "lblRingbackAdmin"
        Me.lblRingbackAdmin.Size = New System.Drawing.Size(172, 13)
        Me.lblRingbackAdmin.TabIndex = 6
        Me.lblRingbackAdmin.Text = "Unanswered Call Timeout ( mm:ss )"
        '
        'GroupBoxRCA
        '
        Me.GroupBoxRCA.Controls.Add(Me.txtOWGainPreAnn)
        Me.GroupBoxRCA.Controls.Add(Me.lblOWGainPreAnn)
        Me.GroupBoxRCA.Controls.Add(Me.txtOWGainToSpkr)
        Me.GroupBoxRCA.Controls.Add(Me.lblOWGainToSpkr)
        Me.GroupBoxRCA.Controls.Add(Me.txtHFGainConf)
        Me.GroupBoxRCA.Controls.Add(Me.lblHFGainConf)
        Me.GroupBoxRCA.Controls.Add(Me.txtHFGainPreAnn)
        Me.GroupBoxRCA.Controls.Add(Me.lblHFGainPreAnn)
        Me.GroupBoxRCA.Controls.Add(Me.txtHFGainPrivacy)
        Me.GroupBoxRCA.Controls.Add(Me.lblHFGainPrivacy)
        Me.GroupBoxRCA.Controls.Add(Me.txtHFGainFromSpkr)
        Me.GroupBoxRCA.Controls.Add(Me.lblHFGainFromSpkr)
        Me.GroupBoxRCA.Controls.Add(Me.txtHFGainToSpkr)
        Me.GroupBoxRCA.Controls.Add(Me.lblHFGainToSpkr)
        Me.GroupBoxRCA.Controls.Add(Me.txtRcaRelease)
        Me.GroupBoxRCA.Controls.Add(Me.txtRcaAttack)
        Me.GroupBoxRCA.Controls.Add(Me.dpRcaDigitalInterval)
        Me.GroupBoxRCA.Controls.Add(Me.lblRcaDigitalInterval)
        Me.GroupBoxRCA.Controls.Add(Me.chkRcaDigitalCorrect)
        Me.GroupBoxRCA.Controls.Add(Me.lblRcaRelease)
        Me.GroupBoxRCA.Controls.Add(Me.lblRcaAttack)
        Me.GroupBoxRCA.Location = New System.Drawing.Point(16, 16)
        Me.GroupBoxRCA.Name = "GroupBoxRCA"
        Me.GroupBoxRCA.Size = New System.Drawing.Size(531, 562)
        Me.GroupBoxRCA.TabIndex = 2
        Me.GroupBoxRCA.TabStop = False
        Me.GroupBoxRCA.Visible = False
        '
        'txtOWGainPreAnn
        '
        Me.txtOWGainPreAnn.Location = New System.Drawing.Point(316, 247)
        Me.txtOWGainPreAnn.Name = "txtOWGainPreAnn"
        Me.txtOWGainPreAnn.Size = New System.Drawing.Size(196, 20)
        Me.txtOWGainPreAnn.TabIndex = 8
        '
        'lblOWGainPreAnn
        '
        Me.lblOWGainPreAnn.AutoSize = True
        Me.lblOWGainPreAnn.Location = New System.Drawing.Point(16, 251)
        Me.lblOWGainPreAnn.Name = "lblOWGainPreAnn"
        Me.lblOWGainPreAnn.Size = New System.Drawing.Size(151, 13)
        Me.lblOWGainPreAnn.TabIndex = 19
        Me.lblOWGainPreAnn.Text = "One-Way Gain Pre-Announce:"
        '
        'txtOWGainToSpkr
        '
        Me.txtOWGainToSpkr.Location = New System.Drawing.Point(316, 219)
        Me.txtOWGainToSpkr.Name = "txtOWGainToSpkr"
        Me.txtOWGainToSpkr.Size = New System.Drawing.Size(196, 20)
        Me.txtOWGainToSpkr.TabIndex = 7
        '
        'lblOWGainToSpkr
        '
        Me.lblOWGainToSpkr.AutoSize = True
        Me.lblOWGainToSpkr.Location = New System.Drawing.Point(16, 223)
        Me.lblOWGainToSpkr.Name = "lblOWGainToSpkr"
        Me.lblOWGainToSpkr.Size = New System.Drawing.Size(135, 13)
        Me.lblOWGainToSpkr.TabIndex = 18
        Me.lblOWGainToSpkr.Text = "One-Way Gain to Speaker:"
        '
        'txtHFGainConf
        '
        Me.txtHFGainConf.Location = New System.Drawing.Point(316, 191)
        Me.txtHFGainConf.Name = "txtHFGainConf"
        Me.txtHFGainConf.Size = New System.Drawing.Size(196, 20)
        Me.txtHFGainConf.TabIndex = 6
        '
        'lblHFGainConf
        '
        Me.lblHFGainConf.AutoSize = True
        Me.lblHFGainConf.Location = New System.Drawing.Point(16, 195)
        Me.lblHFGainConf.Name = "lblHFGainConf"
        Me.lblHFGainConf.Size = New System.Drawing.Size(173, 13)
        Me.lblHFGainConf.TabIndex = 17
        Me.lblHFGainConf.Text = "Handsfree Gain Confirmation Tone:"
        '
        'txtHFGainPreAnn
        '
        Me.txtHFGainPreAnn.Location = New System.Drawing.Point(316, 163)
        Me.txtHFGainPreAnn.Name = "txtHFGainPreAnn"
        Me.txtHFGainPreAnn.Size = New System.Drawing.Size(196, 20)
        Me.txtHFGainPreAnn.TabIndex = 5
        '
        'lblHFGainPreAnn
        '
        Me.lblHFGainPreAnn.AutoSize = True
        Me.lblHFGainPreAnn.Location = New System.Drawing.Point(16, 167)
        Me.lblHFGainPreAnn.Name = "lblHFGainPreAnn"
        Me.lblHFGainPreAnn.Size = New System.Drawing.Size(155, 13)
        Me.lblHFGainPreAnn.TabIndex = 16
        Me.lblHFGainPreAnn.Text = "Handsfree Gain Pre-Announce:"
        '
        'txtHFGainPrivacy
        '
        Me.txtHFGainPrivacy.Location = New System.Drawing.Point(316, 135)
        Me.txtHFGainPrivacy.Name = "txtHFGainPrivacy"
        Me.txtHFGainPrivacy.Size = New System.Drawing.Size(196, 20)
        Me.txtHFGainPrivacy.TabIndex = 4
        '
        'lblHFGainPrivacy
        '
        Me.lblHFGainPrivacy.AutoSize = True
        Me.lblHFGainPrivacy.Location = New System.Drawing.Point(16, 139)
        Me.lblHFGainPrivacy.Name = "lblHFGainPrivacy"
        Me.lblHFGainPrivacy.Size = New System.Drawing.Size(150, 13)
        Me.lblHFGainPrivacy.TabIndex = 15
        Me.lblHFGainPrivacy.Text = "Handsfree Gain Privacy Tone:"
        '
        'txtHFGainFromSpkr
        '
        Me.txtHFGainFromSpkr.Location = New System.Drawing.Point(316, 107)
        Me.txtHFGainFromSpkr.Name = "txtHFGainFromSpkr"
        Me.txtHFGainFromSpkr.Size = New System.Drawing.Size(196, 20)
        Me.txtHFGainFromSpkr.TabIndex = 3
        '
        'lblHFGainFromSpkr
        '
        Me.lblHFGainFromSpkr.AutoSize = True
        Me.lblHFGainFromSpkr.Location = New System.Drawing.Point(16, 111)
        Me.lblHFGainFromSpkr.Name = "lblHFGainFromSpkr"
        Me.lblHFGainFromSpkr.Size = New System.Drawing.Size(150, 13)
        Me.lblHFGainFromSpkr.TabIndex = 14
        Me.lblHFGainFromSpkr.Text = "Handsfree Gain from Speaker:"
        '
        'txtHFGainToSpkr
        '
        Me.txtHFGainToSpkr.Location = New System.Drawing.Point(316, 79)
        Me.txtHFGainToSpkr.Name = "txtHFGainToSpkr"
        Me.txtHFGainToSpkr.Size = New System.Drawing.Size(196, 20)
        Me.txtHFGainToSpkr.TabIndex = 2
        '
        'lblHFGainToSpkr
        '
        Me.lblHFGainToSpkr.AutoSize = True
        Me.lblHFGainToSpkr.Location = New System.Drawing.Point(16, 83)
        Me.lblHFGainToSpkr.Name = "lblHFGainToSpkr"
        Me.lblHFGainToSpkr.Size = New System.Drawing.Size(139, 13)
        Me.lblHFGainToSpkr.TabIndex = 13
        Me.lblHFGainToSpkr.Text = "Handsfree Gain to Speaker:"
        '
        'txtRcaRelease
        '
        Me.txtRcaRelease.Location = New System.Drawing.Point(316, 51)
        Me.txtRcaRelease.Name = "txtRcaRelease"
        Me.txtRcaRelease.Size = New System.Drawing.Size(196, 20)
        Me.txtRcaRelease.TabIndex = 1
        '
        'txtRcaAttack
        '
        Me.txtRcaAttack.Location = New System.Drawing.Point(316, 23)
        Me.txtRcaAttack.Name = "txtRcaAttack"
        Me.txtRcaAttack.Size = New System.Drawing.Size(196, 20)
        Me.txtRcaAttack.TabIndex = 0
        '
        'dpRcaDigitalInterval
        '
        Me.dpRcaDigitalInterval.BackColor = System.Drawing.SystemColors.Window
        Me.dpRcaDigitalInterval.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.dpRcaDigitalInterval.Location = New System.Drawing.Point(316, 307)
        Me.dpRcaDigitalInterval.MaxValue = 5999
        Me.dpRcaDigitalInterval.MinimumSize = New System.Drawing.Size(75, 22)
        Me.dpRcaDigitalInterval.Name = "dpRcaDigitalInterval"
        Me.dpRcaDigitalInterval.ShowHours = False
        Me.dpRcaDigitalInterval.Size = New System.Drawing.Size(196, 22)
        Me.dpRcaDigitalInterval.TabIndex = 10
        '
        'lblRcaDigitalInterval
        '
        Me.lblRcaDigitalInterval.AutoSize = True
        Me.lblRcaDigitalInterval.Location = New System.Drawing.Point(49, 312)
        Me.lblRcaDigitalInterval.Name = "lblRcaDigitalInterval"
        Me.lblRcaDigitalInterval.Size = New System.Drawing.Size(157, 13)
        Me.lblRcaDigitalInterval.TabIndex = 20
        Me.lblRcaDigitalInterval.Text = "Clock Update Interval ( mm:ss ) "
        '
        'chkRcaDigitalCorrect
        '
        Me.chkRcaDigitalCorrect.AutoSize = True
        Me.chkRcaDigitalCorrect.Location = New System.Drawing.Point(19, 283)
        Me.chkRcaDigitalCorrect.Name = "chkRcaDigitalCorrect"
        Me.chkRcaDigitalCorrect.Size = New System.Drawing.Size(172, 17)
        Me.chkRcaDigitalCorrect.TabIndex = 9
        Me.chkRcaDigitalCorrect.Text = "Enable Digital Clock Correction"
        '
        'lblRcaRelease
        '
        Me.lblRcaRelease.AutoSize = True
        Me.lblRcaRelease.Location = New System.Drawing.Point(16, 55)
        Me.lblRcaRelease.Name = "lblRcaRelease"
        Me.lblRcaRelease.Size = New System.Drawing.Size(267, 13)
        Me.lblRcaRelease.TabIndex = 12
        Me.lblRcaRelease.Text = "Release : Handsfree Silence Confirmation Period ( ms ):"
        '
        'lblRcaAttack
        '
        Me.lblRcaAttack.AutoSize = True
        Me.lblRcaAttack.Location = New System.Drawing.Point(16, 27)
        Me.lblRcaAttack.Name = "lblRcaAttack"
        Me.lblRcaAttack.Size = New System.Drawing.Size(243, 13)
        Me.lblRcaAttack.TabIndex = 11
        Me.lblRcaAttack.Text = "Attack : Audio Detect Direction Control Sensitivity:"
        '
        'GroupBoxClockGW
        '
        Me.GroupBoxClockGW.Controls.Add(Me.lblLCDTimeFormat)
        Me.GroupBoxClockGW.Controls.Add(Me.cboLCDTimeFormat)
        Me.GroupBoxClockGW.Controls.Add(Me.txtLCDTimeout)
        Me.GroupBoxClockGW.Controls.Add(Me.lblLCDTimeout)
        Me.GroupBoxClockGW.Controls.Add(Me.txtPresenceInterval)
        Me.GroupBoxClockGW.Controls.Add(Me.lblPresenceInterval)
        Me.GroupBoxClockGW.Controls.Add(Me.chkPresenceEnable)
        Me.GroupBoxClockGW.Controls.Add(Me.txtClockIODesc)
        Me.GroupBoxClockGW.Controls.Add(Me.lblClockIODesc)
        Me.GroupBoxClockGW.Controls.Add(Me.txtClockIOCode)
        Me.GroupBoxClockGW.Controls.Add(Me.lblClockIOCode)
        Me.GroupBoxClockGW.Location = New System.Drawing.Point(16, 16)
        Me.GroupBoxClockGW.Name = "GroupBoxClockGW"
        Me.GroupBoxClockGW.Size = New System.Drawing.Size(531, 233)
        Me.GroupBoxClockGW.TabIndex = 3
        Me.GroupBoxClockGW.TabStop = False
        Me.GroupBoxClockGW.Visible = False
        '
        'lblLCDTimeFormat
        '
        Me.lblLCDTimeFormat.AutoSize = True
        Me.lblLCDTimeFormat.Location = New System.Drawing.Point(16, 108)
        Me.lblLCDTimeFormat.Name = "lblLCDTimeFormat"
        Me.lblLCDTimeFormat.Size = New System.Drawing.Size(92, 13)
        Me.lblLCDTimeFormat.TabIndex = 9
        Me.lblLCDTimeFormat.Text = "LCD Time Format:"
        Me.lblLCDTimeFormat.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboLCDTimeFormat
        '
        Me.cboLCDTimeFormat.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboLCDTimeFormat.Location = New System.Drawing.Point(316, 104)
        Me.cboLCDTimeFormat.Name = "cboLCDTimeFormat"
        Me.cboLCDTimeFormat.Size = New System.Drawing.Size(196, 21)
        Me.cboLCDTimeFormat.TabIndex = 3
        '
        'txtLCDTimeout
        '
        Me.txtLCDTimeout.Location = New System.Drawing.Point(316, 77)
        Me.txtLCDTimeout.Name = "txtLCDTimeout"
        Me.txtLCDTimeout.Size = New System.Drawing.Size(196, 20)
        Me.txtLCDTimeout.TabIndex = 2
        '
        'lblLCDTimeout
        '
        Me.lblLCDTimeout.AutoSize = True
        Me.lblLCDTimeout.Location = New System.Drawing.Point(16, 81)
        Me.lblLCDTimeout.Name = "lblLCDTimeout"
        Me.lblLCDTimeout.Size = New System.Drawing.Size(189, 13)
        Me.lblLCDTimeout.TabIndex = 8
        Me.lblLCDTimeout.Text = "LCD Return to Home Timeout ( mins ) :"
        '
        'txtPresenceInterval
        '
        Me.txtPresenceInterval.Location = New System.Drawing.Point(316, 167)
        Me.txtPresenceInterval.Name = "txtPresenceInterval"
        Me.txtPresenceInterval.Size = New System.Drawing.Size(196, 20)
        Me.txtPresenceInterval.TabIndex = 5
        '
        'lblPresenceInterval
        '
        Me.lblPresenceInterval.AutoSize = True
        Me.lblPresenceInterval.Location = New System.Drawing.Point(40, 171)
        Me.lblPresenceInterval.Name = "lblPresenceInterval"
        Me.lblPresenceInterval.Size = New System.Drawing.Size(178, 13)
        Me.lblPresenceInterval.TabIndex = 10
        Me.lblPresenceInterval.Text = "Presence Message Interval ( mins ) :"
        '
        'chkPresenceEnable
        '
        Me.chkPresenceEnable.AutoSize = True
        Me.chkPresenceEnable.Location = New System.Drawing.Point(19, 142)
        Me.chkPresenceEnable.Name = "chkPresenceEnable"
        Me.chkPresenceEnable.Size = New System.Drawing.Size(153, 17)
        Me.chkPresenceEnable.TabIndex = 4
        Me.chkPresenceEnable.Text = "Enable Presence Message"
        '
        'txtClockIODesc
        '
        Me.txtClockIODesc.Location = New System.Drawing.Point(316, 50)
        Me.txtClockIODesc.Name = "txtClockIODesc"
        Me.txtClockIODesc.Size = New System.Drawing.Size(196, 20)
        Me.txtClockIODesc.TabIndex = 1
        '
        'lblClockIODesc
        '
        Me.lblClockIODesc.AutoSize = True
        Me.lblClockIODesc.Location = New System.Drawing.Point(16, 54)
        Me.lblClockIODesc.Name = "lblClockIODesc"
        Me.lblClockIODesc.Size = New System.Drawing.Size(157, 13)
        Me.lblClockIODesc.TabIndex = 7
        Me.lblClockIODesc.Text = "Device I/O Access Description:"
        '
        'txtClockIOCode
        '
        Me.txtClockIOCode.Location = New System.Drawing.Point(316, 23)
        Me.txtClockIOCode.Name = "txtClockIOCode"
        Me.txtClockIOCode.Size = New System.Drawing.Size(196, 20)
        Me.txtClockIOCode.TabIndex = 0
        '
        'lblClockIOCode
        '
        Me.lblClockIOCode.AutoSize = True
        Me.lblClockIOCode.Location = New System.Drawing.Point(16, 27)
        Me.lblClockIOCode.Name = "lblClockIOCode"
        Me.lblClockIOCode.Size = New System.Drawing.Size(129, 13)
        Me.lblClockIOCode.TabIndex = 6
        Me.lblClockIOCode.Text = "Device I/O Access Code:"
        '
        'cmdEmail
        '
        Me.cmdEmail.Location = New System.Drawing.Point(93, 4)
        Me.cmdEmail.Name = "cmdEmail"
        Me.cmdEmail.Size = New System.Drawing.Size(78, 24)
        Me.cmdEmail.TabIndex = 1
        Me.cmdEmail.Text = "Email"
        '
        'PanelButtons
        '
        Me.PanelButtons.Controls.Add(Me.cmdEmail)
        Me.PanelButtons.Controls.Add(Me.cmdCancel)
        Me.PanelButtons.Controls.Add(Me.cmdApply)
        Me.PanelButtons.Controls.Add(Me.cmdDefaults)
        Me.PanelButtons.Location = New System.Drawing.Point(8, 583)
        Me.PanelButtons.Name = "PanelButtons"
        Me.PanelButtons.Size = New System.Drawing.Size(548, 33)
        Me.PanelButtons.TabIndex = 4
        '
        'frmSystemProps
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(564, 630)
        Me.Controls.Add(Me.GroupBoxHybrid)
        Me.Controls.Add(Me.GroupBoxClockGW)
        Me.Controls.Add(Me.GroupBoxAdmin)
        Me.Controls.Add(Me.GroupBoxRCA)
        Me.Controls.Add(Me.PanelButtons)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "frmSystemProps"
        Me.ShowInTaskbar = False
        Me.Text = "frmSystemProps"
        Me.GroupBoxHybrid.ResumeLayout(False)
        Me.GroupBoxHybrid.PerformLayout()
        CType(Me.pbAppServerInfo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBoxAdmin.ResumeLayout(False)
        Me.GroupBoxAdmin.PerformLayout()
        Me.GroupBoxRCA.ResumeLayout(False)
        Me.GroupBoxRCA.PerformLayout()
        Me.GroupBoxClockGW.ResumeLayout(False)
        Me.GroupBoxClockGW.PerformLayout()
        Me.PanelButtons.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
