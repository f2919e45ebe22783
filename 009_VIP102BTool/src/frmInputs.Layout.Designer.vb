Partial Class frmInputs
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cboFunction = New System.Windows.Forms.ComboBox()
        Me.cboType = New System.Windows.Forms.ComboBox()
        Me.cboChannel = New System.Windows.Forms.ComboBox()
        Me.lblFunction = New System.Windows.Forms.Label()
        Me.lblType = New System.Windows.Forms.Label()
        Me.lblChannel = New System.Windows.Forms.Label()
        Me.GroupBoxInput = New System.Windows.Forms.GroupBox()
        Me.PanelStandard = New System.Windows.Forms.Panel()
        Me.pbVOXInfo = New System.Windows.Forms.PictureBox()
        Me.cmdDefaultChannel = New System.Windows.Forms.Button()
        Me.txtSIPFwdRequest = New System.Windows.Forms.TextBox()
        Me.lblSIPFwdRequest = New System.Windows.Forms.Label()
        Me.txtSIPSec = New System.Windows.Forms.TextBox()
        Me.lblSIPSec = New System.Windows.Forms.Label()
        Me.lblSIPAuto = New System.Windows.Forms.Label()
        Me.txtSIPAuto = New System.Windows.Forms.TextBox()
        Me.lblValAuto = New System.Windows.Forms.Label()
        Me.lblValSec = New System.Windows.Forms.Label()
        Me.txtValAuto = New System.Windows.Forms.TextBox()
        Me.txtValSec = New System.Windows.Forms.TextBox()
        Me.lblAccessNight = New System.Windows.Forms.Label()
        Me.cboAccessNight = New System.Windows.Forms.ComboBox()
        Me.lblAccessLevel = New System.Windows.Forms.Label()
        Me.cboAccessLevel = New System.Windows.Forms.ComboBox()
        Me.PanelMisc = New System.Windows.Forms.Panel()
        Me.chkSuperInputLocal = New System.Windows.Forms.CheckBox()
        Me.chkIgnoreBoot = New System.Windows.Forms.CheckBox()
        Me.chkValidityDelayStnd = New System.Windows.Forms.CheckBox()
        Me.PanelDND = New System.Windows.Forms.Panel()
        Me.lblDNDPriority = New System.Windows.Forms.Label()
        Me.chkDNDDuration = New System.Windows.Forms.CheckBox()
        Me.cboDNDPriority = New System.Windows.Forms.ComboBox()
        Me.chkDNDNotify = New System.Windows.Forms.CheckBox()
        Me.PanelStrobe = New System.Windows.Forms.Panel()
        Me.cboStrobeGroup = New System.Windows.Forms.ComboBox()
        Me.lblStrobeGroup = New System.Windows.Forms.Label()
        Me.chkAllowCancel = New System.Windows.Forms.CheckBox()
        Me.lblStrobeDuration = New System.Windows.Forms.Label()
        Me.PanelExtSuper = New System.Windows.Forms.Panel()
        Me.txtDestCode = New System.Windows.Forms.TextBox()
        Me.lblDestCode = New System.Windows.Forms.Label()
        Me.lblSyslogMsg = New System.Windows.Forms.Label()
        Me.txtSyslogMsg = New System.Windows.Forms.TextBox()
        Me.PanelGroupSelect = New System.Windows.Forms.Panel()
        Me.cmdClearGroups = New System.Windows.Forms.Button()
        Me.lvGroups = New System.Windows.Forms.ListView()
        Me.lblGroups = New System.Windows.Forms.Label()
        Me.PanelSiteManager = New System.Windows.Forms.Panel()
        Me.txtSMToken = New System.Windows.Forms.TextBox()
        Me.lblSMToken = New System.Windows.Forms.Label()
        Me.chkSMValidate = New System.Windows.Forms.CheckBox()
        Me.lblSMProtocol = New System.Windows.Forms.Label()
        Me.cboSMProtocol = New System.Windows.Forms.ComboBox()
        Me.txtSMPlaylist = New System.Windows.Forms.TextBox()
        Me.lblSMPlaylist = New System.Windows.Forms.Label()
        Me.txtSMAddress = New System.Windows.Forms.TextBox()
        Me.lblSMAddress = New System.Windows.Forms.Label()
        Me.Panel848 = New System.Windows.Forms.Panel()
        Me.lblDeactivateMode = New System.Windows.Forms.Label()
        Me.lblCtlMode = New System.Windows.Forms.Label()
        Me.cboBaseActiveTime = New System.Windows.Forms.ComboBox()
        Me.lblBaseActiveTime = New System.Windows.Forms.Label()
        Me.cboVPHActiveTime = New System.Windows.Forms.ComboBox()
        Me.lblVPHActiveTime = New System.Windows.Forms.Label()
        Me.chkValidityDelay848 = New System.Windows.Forms.CheckBox()
        Me.chkBootDelay = New System.Windows.Forms.CheckBox()
        Me.pbControlWarn = New System.Windows.Forms.PictureBox()
        Me.lblMaxResendCheck = New System.Windows.Forms.Label()
        Me.txtHours = New System.Windows.Forms.TextBox()
        Me.txtSecs = New System.Windows.Forms.TextBox()
        Me.txtMins = New System.Windows.Forms.TextBox()
        Me.lblSecs = New System.Windows.Forms.Label()
        Me.lblMins = New System.Windows.Forms.Label()
        Me.lblHours = New System.Windows.Forms.Label()
        Me.lblResendCheck = New System.Windows.Forms.Label()
        Me.cboResendInterval = New System.Windows.Forms.ComboBox()
        Me.lblResendInterval = New System.Windows.Forms.Label()
        Me.cmdAddItem = New System.Windows.Forms.Button()
        Me.chkGroupHandshake = New System.Windows.Forms.CheckBox()
        Me.cboControl = New System.Windows.Forms.ComboBox()
        Me.lblControl = New System.Windows.Forms.Label()
        Me.cboSendState = New System.Windows.Forms.ComboBox()
        Me.lblSendState = New System.Windows.Forms.Label()
        Me.cboPriority = New System.Windows.Forms.ComboBox()
        Me.lblPriority = New System.Windows.Forms.Label()
        Me.txtName = New System.Windows.Forms.TextBox()
        Me.lblName = New System.Windows.Forms.Label()
        Me.cboSIPActiveTime = New System.Windows.Forms.ComboBox()
        Me.lblSIPActiveTime = New System.Windows.Forms.Label()
        Me.PanelUnknown = New System.Windows.Forms.Panel()
        Me.lblUnknown = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdSuperSettings = New System.Windows.Forms.Button()
        Me.cmdCopy = New System.Windows.Forms.Button()
        Me.cmdCopyConfig = New System.Windows.Forms.Button()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.cboInputConfig = New System.Windows.Forms.ComboBox()
        Me.lblInputConfig = New System.Windows.Forms.Label()
        Me.cboCardNum = New System.Windows.Forms.ComboBox()
        Me.lblCardNum = New System.Windows.Forms.Label()
        Me.cmdLink = New System.Windows.Forms.Button()
        Me.cmdNext = New System.Windows.Forms.Button()
        Me.cmdPrevious = New System.Windows.Forms.Button()
        Me.cmdApply = New System.Windows.Forms.Button()
        Me.chkSuperInputBase = New System.Windows.Forms.CheckBox()
        Me.PanelButtons = New System.Windows.Forms.Panel()
        Me.cmdDefaults = New System.Windows.Forms.Button()
        Me.PanelMain = New System.Windows.Forms.Panel()
        Me.PanelCard = New System.Windows.Forms.Panel()
        Me.PanelConfig = New System.Windows.Forms.Panel()
        Me.cboValAuto = New VIP102BTool.StringComboBox()
        Me.cboValSec = New VIP102BTool.StringComboBox()
        Me.dpValidityDelayStnd = New VIP102BTool.DurationPicker()
        Me.dpDNDDuration = New VIP102BTool.DurationPicker()
        Me.dpDNDNotify = New VIP102BTool.DurationPicker()
        Me.dpStrobeDuration = New VIP102BTool.DurationPicker()
        Me.cboDeactivateMode = New VIP102BTool.ToolTipComboBox()
        Me.cboCtlMode = New VIP102BTool.ToolTipComboBox()
        Me.dpValidityDelay848 = New VIP102BTool.DurationPicker()
        Me.dpBootDelay = New VIP102BTool.DurationPicker()
        Me.GroupBoxInput.SuspendLayout()
        Me.PanelStandard.SuspendLayout()
        CType(Me.pbVOXInfo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelMisc.SuspendLayout()
        Me.PanelDND.SuspendLayout()
        Me.PanelStrobe.SuspendLayout()
        Me.PanelExtSuper.SuspendLayout()
        Me.PanelGroupSelect.SuspendLayout()
        Me.PanelSiteManager.SuspendLayout()
        Me.Panel848.SuspendLayout()
        CType(Me.pbControlWarn, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelUnknown.SuspendLayout()
        Me.PanelButtons.SuspendLayout()
        Me.PanelMain.SuspendLayout()
        Me.PanelCard.SuspendLayout()
        Me.PanelConfig.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdCancel
        '
        Me.cmdCancel.Image = My.Resources.Resources.CancelSmall
        Me.cmdCancel.Location = New System.Drawing.Point(536, 5)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(78, 24)
        Me.cmdCancel.TabIndex = 4
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdCancel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        'cboFunction
        '
        Me.cboFunction.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboFunction.Location = New System.Drawing.Point(166, 8)
        Me.cboFunction.Name = "cboFunction"
        Me.cboFunction.Size = New System.Drawing.Size(341, 21)
        Me.cboFunction.TabIndex = 0
        '
        'cboType
        '
        Me.cboType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboType.Location = New System.Drawing.Point(166, 68)
        Me.cboType.Name = "cboType"
        Me.cboType.Size = New System.Drawing.Size(376, 21)
        Me.cboType.TabIndex = 3
        Me.cboType.Visible = False
        '
        'cboChannel
        '
        Me.cboChannel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboChannel.Location = New System.Drawing.Point(166, 38)
        Me.cboChannel.Name = "cboChannel"
        Me.cboChannel.Size = New System.Drawing.Size(341, 21)
        Me.cboChannel.TabIndex = 1
        Me.cboChannel.Visible = False
        '
        'lblFunction
        '
        Me.lblFunction.Location = New System.Drawing.Point(8, CONTROL_SPACE)
        Me.lblFunction.Name = "lblFunction"
        Me.lblFunction.Size = New System.Drawing.Size(152, 16)
        Me.lblFunction.TabIndex = 13
        Me.lblFunction.Text = "Input Function:"
        Me.lblFunction.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblType
        '
        Me.lblType.Location = New System.Drawing.Point(8, 70)
        Me.lblType.Name = "lblType"
        Me.lblType.Size = New System.Drawing.Size(152, 16)
        Me.lblType.TabIndex = 15
        Me.lblType.Text = "Activate On:"
        Me.lblType.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblType.Visible = False
        '
        'lblChannel
        '
        Me.lblChannel.Location = New System.Drawing.Point(8, 40)
        Me.lblChannel.Name = "lblChannel"
        Me.lblChannel.Size = New System.Drawing.Size(152, 16)
        Me.lblChannel.TabIndex = 14
        Me.lblChannel.Text = "Channel Mapping:"
        Me.lblChannel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblChannel.Visible = False
        '
        'GroupBoxInput
        '
        Me.GroupBoxInput.Controls.Add(Me.PanelStandard)
        Me.GroupBoxInput.Controls.Add(Me.Panel848)
        Me.GroupBoxInput.Controls.Add(Me.PanelUnknown)
        Me.GroupBoxInput.Location = New System.Drawing.Point(29, 34)
        Me.GroupBoxInput.Name = "GroupBoxInput"
        Me.GroupBoxInput.Size = New System.Drawing.Size(569, 514)
        Me.GroupBoxInput.TabIndex = 1
        Me.GroupBoxInput.TabStop = False
        '
        'PanelStandard
        '
        Me.PanelStandard.Controls.Add(Me.pbVOXInfo)
        Me.PanelStandard.Controls.Add(Me.cmdDefaultChannel)
        Me.PanelStandard.Controls.Add(Me.cboChannel)
        Me.PanelStandard.Controls.Add(Me.lblChannel)
        Me.PanelStandard.Controls.Add(Me.cboFunction)
        Me.PanelStandard.Controls.Add(Me.lblFunction)
        Me.PanelStandard.Controls.Add(Me.cboType)
        Me.PanelStandard.Controls.Add(Me.txtSIPFwdRequest)
        Me.PanelStandard.Controls.Add(Me.lblSIPFwdRequest)
        Me.PanelStandard.Controls.Add(Me.txtSIPSec)
        Me.PanelStandard.Controls.Add(Me.lblSIPSec)
        Me.PanelStandard.Controls.Add(Me.lblSIPAuto)
        Me.PanelStandard.Controls.Add(Me.txtSIPAuto)
        Me.PanelStandard.Controls.Add(Me.lblValAuto)
        Me.PanelStandard.Controls.Add(Me.lblValSec)
        Me.PanelStandard.Controls.Add(Me.lblAccessNight)
        Me.PanelStandard.Controls.Add(Me.cboAccessNight)
        Me.PanelStandard.Controls.Add(Me.lblAccessLevel)
        Me.PanelStandard.Controls.Add(Me.cboAccessLevel)
        Me.PanelStandard.Controls.Add(Me.lblType)
        Me.PanelStandard.Controls.Add(Me.cboValAuto)
        Me.PanelStandard.Controls.Add(Me.txtValAuto)
        Me.PanelStandard.Controls.Add(Me.cboValSec)
        Me.PanelStandard.Controls.Add(Me.txtValSec)
        Me.PanelStandard.Controls.Add(Me.PanelMisc)
        Me.PanelStandard.Controls.Add(Me.PanelGroupSelect)
        Me.PanelStandard.Controls.Add(Me.PanelDND)
        Me.PanelStandard.Controls.Add(Me.PanelStrobe)
        Me.PanelStandard.Controls.Add(Me.PanelExtSuper)
        Me.PanelStandard.Controls.Add(Me.PanelSiteManager)
        Me.PanelStandard.Location = New System.Drawing.Point(8, 16)
        Me.PanelStandard.Name = "PanelStandard"
        Me.PanelStandard.Size = New System.Drawing.Size(553, 492)
        Me.PanelStandard.TabIndex = 0
        Me.PanelStandard.Visible = False
        '
        'pbVOXInfo
        '
        Me.pbVOXInfo.Image = My.Resources.Resources.WarningSmall
        Me.pbVOXInfo.Location = New System.Drawing.Point(516, CONTROL_SPACE)
        Me.pbVOXInfo.Name = "pbVOXInfo"
        Me.pbVOXInfo.Size = New System.Drawing.Size(16, 16)
        Me.pbVOXInfo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pbVOXInfo.TabIndex = 59
        Me.pbVOXInfo.TabStop = False
        Me.pbVOXInfo.Visible = False
        '
        'cmdDefaultChannel
        '
        Me.cmdDefaultChannel.Image = My.Resources.Resources.UndoSmall
        Me.cmdDefaultChannel.Location = New System.Drawing.Point(513, 37)
        Me.cmdDefaultChannel.Name = "cmdDefaultChannel"
        Me.cmdDefaultChannel.Size = New System.Drawing.Size(29, 23)
        Me.cmdDefaultChannel.TabIndex = 2
        Me.ToolTip1.SetToolTip(Me.cmdDefaultChannel, "Use Default Channel")
        Me.cmdDefaultChannel.Visible = False
        '
        'txtSIPFwdRequest
        '
        Me.txtSIPFwdRequest.Location = New System.Drawing.Point(166, 218)
        Me.txtSIPFwdRequest.MaxLength = 64
        Me.txtSIPFwdRequest.Name = "txtSIPFwdRequest"
        Me.txtSIPFwdRequest.Size = New System.Drawing.Size(376, 20)
        Me.txtSIPFwdRequest.TabIndex = 10
        Me.txtSIPFwdRequest.Visible = False
        '
        'lblSIPFwdRequest
        '
        Me.lblSIPFwdRequest.Location = New System.Drawing.Point(8, 220)
        Me.lblSIPFwdRequest.Name = "lblSIPFwdRequest"
        Me.lblSIPFwdRequest.Size = New System.Drawing.Size(152, 16)
        Me.lblSIPFwdRequest.TabIndex = 20
        Me.lblSIPFwdRequest.Text = "SIP Forward Request:"
        Me.lblSIPFwdRequest.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblSIPFwdRequest.Visible = False
        '
        'txtSIPSec
        '
        Me.txtSIPSec.Location = New System.Drawing.Point(166, 188)
        Me.txtSIPSec.MaxLength = 64
        Me.txtSIPSec.Name = "txtSIPSec"
        Me.txtSIPSec.Size = New System.Drawing.Size(376, 20)
        Me.txtSIPSec.TabIndex = 9
        Me.txtSIPSec.Visible = False
        '
        'lblSIPSec
        '
        Me.lblSIPSec.Location = New System.Drawing.Point(8, 190)
        Me.lblSIPSec.Name = "lblSIPSec"
        Me.lblSIPSec.Size = New System.Drawing.Size(152, 16)
        Me.lblSIPSec.TabIndex = 19
        Me.lblSIPSec.Text = "SIP Sec Auto Destination:"
        Me.lblSIPSec.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblSIPSec.Visible = False
        '
        'lblSIPAuto
        '
        Me.lblSIPAuto.Location = New System.Drawing.Point(8, 160)
        Me.lblSIPAuto.Name = "lblSIPAuto"
        Me.lblSIPAuto.Size = New System.Drawing.Size(152, 16)
        Me.lblSIPAuto.TabIndex = 18
        Me.lblSIPAuto.Text = "SIP Auto Destination:"
        Me.lblSIPAuto.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblSIPAuto.Visible = False
        '
        'txtSIPAuto
        '
        Me.txtSIPAuto.Location = New System.Drawing.Point(166, 158)
        Me.txtSIPAuto.MaxLength = 64
        Me.txtSIPAuto.Name = "txtSIPAuto"
        Me.txtSIPAuto.Size = New System.Drawing.Size(376, 20)
        Me.txtSIPAuto.TabIndex = 8
        Me.txtSIPAuto.Visible = False
        '
        'lblValAuto
        '
        Me.lblValAuto.Location = New System.Drawing.Point(8, 100)
        Me.lblValAuto.Name = "lblValAuto"
        Me.lblValAuto.Size = New System.Drawing.Size(152, 16)
        Me.lblValAuto.TabIndex = 16
        Me.lblValAuto.Text = "Auto Destination:"
        Me.lblValAuto.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblValAuto.Visible = False
        '
        'lblValSec
        '
        Me.lblValSec.Location = New System.Drawing.Point(8, 130)
        Me.lblValSec.Name = "lblValSec"
        Me.lblValSec.Size = New System.Drawing.Size(152, 16)
        Me.lblValSec.TabIndex = 17
        Me.lblValSec.Text = "Sec Auto Destination:"
        Me.lblValSec.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblValSec.Visible = False
        '
        'txtValAuto
        '
        Me.txtValAuto.Location = New System.Drawing.Point(166, 98)
        Me.txtValAuto.MaxLength = 11
        Me.txtValAuto.Name = "txtValAuto"
        Me.txtValAuto.Size = New System.Drawing.Size(376, 20)
        Me.txtValAuto.TabIndex = 5
        Me.txtValAuto.Visible = False
        '
        'txtValSec
        '
        Me.txtValSec.Location = New System.Drawing.Point(166, 128)
        Me.txtValSec.MaxLength = 11
        Me.txtValSec.Name = "txtValSec"
        Me.txtValSec.Size = New System.Drawing.Size(376, 20)
        Me.txtValSec.TabIndex = 7
        Me.txtValSec.Visible = False
        '
        'lblAccessNight
        '
        Me.lblAccessNight.Location = New System.Drawing.Point(331, 250)
        Me.lblAccessNight.Name = "lblAccessNight"
        Me.lblAccessNight.Size = New System.Drawing.Size(43, 16)
        Me.lblAccessNight.TabIndex = 22
        Me.lblAccessNight.Text = "Night:"
        Me.lblAccessNight.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblAccessNight.Visible = False
        '
        'cboAccessNight
        '
        Me.cboAccessNight.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboAccessNight.Location = New System.Drawing.Point(379, 248)
        Me.cboAccessNight.Name = "cboAccessNight"
        Me.cboAccessNight.Size = New System.Drawing.Size(163, 21)
        Me.cboAccessNight.TabIndex = 12
        Me.cboAccessNight.Visible = False
        '
        'lblAccessLevel
        '
        Me.lblAccessLevel.Location = New System.Drawing.Point(8, 250)
        Me.lblAccessLevel.Name = "lblAccessLevel"
        Me.lblAccessLevel.Size = New System.Drawing.Size(152, 16)
        Me.lblAccessLevel.TabIndex = 21
        Me.lblAccessLevel.Text = "Access Level Day:"
        Me.lblAccessLevel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblAccessLevel.Visible = False
        '
        'cboAccessLevel
        '
        Me.cboAccessLevel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboAccessLevel.Location = New System.Drawing.Point(166, 248)
        Me.cboAccessLevel.Name = "cboAccessLevel"
        Me.cboAccessLevel.Size = New System.Drawing.Size(163, 21)
        Me.cboAccessLevel.TabIndex = 11
        Me.cboAccessLevel.Visible = False
        '
        'PanelMisc
        '
        Me.PanelMisc.Controls.Add(Me.chkSuperInputLocal)
        Me.PanelMisc.Controls.Add(Me.chkIgnoreBoot)
        Me.PanelMisc.Controls.Add(Me.chkValidityDelayStnd)
        Me.PanelMisc.Controls.Add(Me.dpValidityDelayStnd)
        Me.PanelMisc.Location = New System.Drawing.Point(0, 272)
        Me.PanelMisc.Name = "PanelMisc"
        Me.PanelMisc.Size = New System.Drawing.Size(553, 91)
        Me.PanelMisc.TabIndex = 27
        Me.PanelMisc.Visible = False
        '
        'chkSuperInputLocal
        '
        Me.chkSuperInputLocal.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkSuperInputLocal.Location = New System.Drawing.Point(8, 64)
        Me.chkSuperInputLocal.Name = "chkSuperInputLocal"
        Me.chkSuperInputLocal.Size = New System.Drawing.Size(172, 20)
        Me.chkSuperInputLocal.TabIndex = 3
        Me.chkSuperInputLocal.Text = "Supervise Input Wiring:"
        Me.chkSuperInputLocal.Visible = False
        '
        'chkIgnoreBoot
        '
        Me.chkIgnoreBoot.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkIgnoreBoot.Location = New System.Drawing.Point(8, 4)
        Me.chkIgnoreBoot.Name = "chkIgnoreBoot"
        Me.chkIgnoreBoot.Size = New System.Drawing.Size(172, 20)
        Me.chkIgnoreBoot.TabIndex = 0
        Me.chkIgnoreBoot.Text = "Ignore Activation On Boot:"
        Me.chkIgnoreBoot.Visible = False
        '
        'chkValidityDelayStnd
        '
        Me.chkValidityDelayStnd.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkValidityDelayStnd.Location = New System.Drawing.Point(8, 34)
        Me.chkValidityDelayStnd.Name = "chkValidityDelayStnd"
        Me.chkValidityDelayStnd.Size = New System.Drawing.Size(172, 20)
        Me.chkValidityDelayStnd.TabIndex = 1
        Me.chkValidityDelayStnd.Text = "Delay Activation ( mm:ss ):"
        Me.chkValidityDelayStnd.Visible = False
        '
        'PanelDND
        '
        Me.PanelDND.Controls.Add(Me.lblDNDPriority)
        Me.PanelDND.Controls.Add(Me.chkDNDDuration)
        Me.PanelDND.Controls.Add(Me.cboDNDPriority)
        Me.PanelDND.Controls.Add(Me.dpDNDDuration)
        Me.PanelDND.Controls.Add(Me.chkDNDNotify)
        Me.PanelDND.Controls.Add(Me.dpDNDNotify)
        Me.PanelDND.Location = New System.Drawing.Point(0, 272)
        Me.PanelDND.Name = "PanelDND"
        Me.PanelDND.Size = New System.Drawing.Size(553, 91)
        Me.PanelDND.TabIndex = 23
        Me.PanelDND.Visible = False
        '
        'lblDNDPriority
        '
        Me.lblDNDPriority.Location = New System.Drawing.Point(8, 5)
        Me.lblDNDPriority.Name = "lblDNDPriority"
        Me.lblDNDPriority.Size = New System.Drawing.Size(152, 16)
        Me.lblDNDPriority.TabIndex = 5
        Me.lblDNDPriority.Text = "Priority Threshold:"
        Me.lblDNDPriority.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkDNDDuration
        '
        Me.chkDNDDuration.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkDNDDuration.Location = New System.Drawing.Point(8, 34)
        Me.chkDNDDuration.Name = "chkDNDDuration"
        Me.chkDNDDuration.Size = New System.Drawing.Size(172, 20)
        Me.chkDNDDuration.TabIndex = 1
        Me.chkDNDDuration.Text = "Timed Duration ( HH:MM ):"
        '
        'cboDNDPriority
        '
        Me.cboDNDPriority.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDNDPriority.Location = New System.Drawing.Point(166, 3)
        Me.cboDNDPriority.Name = "cboDNDPriority"
        Me.cboDNDPriority.Size = New System.Drawing.Size(116, 21)
        Me.cboDNDPriority.TabIndex = 0
        '
        'chkDNDNotify
        '
        Me.chkDNDNotify.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkDNDNotify.Location = New System.Drawing.Point(8, 66)
        Me.chkDNDNotify.Name = "chkDNDNotify"
        Me.chkDNDNotify.Size = New System.Drawing.Size(172, 20)
        Me.chkDNDNotify.TabIndex = 3
        Me.chkDNDNotify.Text = "Active Notification ( HH:MM ):"
        '
        'PanelStrobe
        '
        Me.PanelStrobe.Controls.Add(Me.cboStrobeGroup)
        Me.PanelStrobe.Controls.Add(Me.lblStrobeGroup)
        Me.PanelStrobe.Controls.Add(Me.chkAllowCancel)
        Me.PanelStrobe.Controls.Add(Me.dpStrobeDuration)
        Me.PanelStrobe.Controls.Add(Me.lblStrobeDuration)
        Me.PanelStrobe.Location = New System.Drawing.Point(0, 272)
        Me.PanelStrobe.Name = "PanelStrobe"
        Me.PanelStrobe.Size = New System.Drawing.Size(553, 91)
        Me.PanelStrobe.TabIndex = 24
        Me.PanelStrobe.Visible = False
        '
        'cboStrobeGroup
        '
        Me.cboStrobeGroup.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboStrobeGroup.Location = New System.Drawing.Point(166, 3)
        Me.cboStrobeGroup.Name = "cboStrobeGroup"
        Me.cboStrobeGroup.Size = New System.Drawing.Size(376, 21)
        Me.cboStrobeGroup.TabIndex = 0
        Me.cboStrobeGroup.Visible = False
        '
        'lblStrobeGroup
        '
        Me.lblStrobeGroup.Location = New System.Drawing.Point(8, 5)
        Me.lblStrobeGroup.Name = "lblStrobeGroup"
        Me.lblStrobeGroup.Size = New System.Drawing.Size(152, 16)
        Me.lblStrobeGroup.TabIndex = 3
        Me.lblStrobeGroup.Text = "Activate Strobe Group:"
        Me.lblStrobeGroup.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblStrobeGroup.Visible = False
        '
        'chkAllowCancel
        '
        Me.chkAllowCancel.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkAllowCancel.Location = New System.Drawing.Point(8, 66)
        Me.chkAllowCancel.Name = "chkAllowCancel"
        Me.chkAllowCancel.Size = New System.Drawing.Size(172, 20)
        Me.chkAllowCancel.TabIndex = 2
        Me.chkAllowCancel.Text = "Allow Cancel:"
        Me.chkAllowCancel.Visible = False
        '
        'lblStrobeDuration
        '
        Me.lblStrobeDuration.Location = New System.Drawing.Point(8, 36)
        Me.lblStrobeDuration.Name = "lblStrobeDuration"
        Me.lblStrobeDuration.Size = New System.Drawing.Size(152, 16)
        Me.lblStrobeDuration.TabIndex = 4
        Me.lblStrobeDuration.Text = "Duration ( hh:mm:ss ):"
        Me.lblStrobeDuration.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblStrobeDuration.Visible = False
        '
        'PanelExtSuper
        '
        Me.PanelExtSuper.Controls.Add(Me.txtDestCode)
        Me.PanelExtSuper.Controls.Add(Me.lblDestCode)
        Me.PanelExtSuper.Controls.Add(Me.lblSyslogMsg)
        Me.PanelExtSuper.Controls.Add(Me.txtSyslogMsg)
        Me.PanelExtSuper.Location = New System.Drawing.Point(0, 272)
        Me.PanelExtSuper.Name = "PanelExtSuper"
        Me.PanelExtSuper.Size = New System.Drawing.Size(553, 58)
        Me.PanelExtSuper.TabIndex = 25
        Me.PanelExtSuper.Visible = False
        '
        'txtDestCode
        '
        Me.txtDestCode.Location = New System.Drawing.Point(166, 3)
        Me.txtDestCode.MaxLength = 11
        Me.txtDestCode.Name = "txtDestCode"
        Me.txtDestCode.Size = New System.Drawing.Size(376, 20)
        Me.txtDestCode.TabIndex = 0
        '
        'lblDestCode
        '
        Me.lblDestCode.Location = New System.Drawing.Point(8, 5)
        Me.lblDestCode.Name = "lblDestCode"
        Me.lblDestCode.Size = New System.Drawing.Size(152, 16)
        Me.lblDestCode.TabIndex = 2
        Me.lblDestCode.Text = "Destination Dial Code:"
        Me.lblDestCode.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblSyslogMsg
        '
        Me.lblSyslogMsg.Location = New System.Drawing.Point(8, 35)
        Me.lblSyslogMsg.Name = "lblSyslogMsg"
        Me.lblSyslogMsg.Size = New System.Drawing.Size(152, 16)
        Me.lblSyslogMsg.TabIndex = 3
        Me.lblSyslogMsg.Text = "Syslog Message:"
        Me.lblSyslogMsg.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtSyslogMsg
        '
        Me.txtSyslogMsg.Location = New System.Drawing.Point(166, 33)
        Me.txtSyslogMsg.MaxLength = 40
        Me.txtSyslogMsg.Name = "txtSyslogMsg"
        Me.txtSyslogMsg.Size = New System.Drawing.Size(376, 20)
        Me.txtSyslogMsg.TabIndex = 1
        '
        'PanelGroupSelect
        '
        Me.PanelGroupSelect.Controls.Add(Me.cmdClearGroups)
        Me.PanelGroupSelect.Controls.Add(Me.lvGroups)
        Me.PanelGroupSelect.Controls.Add(Me.lblGroups)
        Me.PanelGroupSelect.Location = New System.Drawing.Point(0, 272)
        Me.PanelGroupSelect.Name = "PanelGroupSelect"
        Me.PanelGroupSelect.Size = New System.Drawing.Size(553, 220)
        Me.PanelGroupSelect.TabIndex = 28
        Me.PanelGroupSelect.Visible = False
        '
        'cmdClearGroups
        '
        Me.cmdClearGroups.Image = My.Resources.Resources.BlackXSmall
        Me.cmdClearGroups.Location = New System.Drawing.Point(465, 192)
        Me.cmdClearGroups.Name = "cmdClearGroups"
        Me.cmdClearGroups.Size = New System.Drawing.Size(77, 23)
        Me.cmdClearGroups.TabIndex = 1
        Me.cmdClearGroups.Text = "None"
        Me.cmdClearGroups.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdClearGroups.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        'lvGroups
        '
        Me.lvGroups.CheckBoxes = True
        Me.lvGroups.FullRowSelect = True
        Me.lvGroups.HideSelection = False
        Me.lvGroups.Location = New System.Drawing.Point(166, 8)
        Me.lvGroups.Name = "lvGroups"
        Me.lvGroups.Size = New System.Drawing.Size(376, 178)
        Me.lvGroups.TabIndex = 0
        Me.lvGroups.UseCompatibleStateImageBehavior = False
        Me.lvGroups.View = System.Windows.Forms.View.List
        '
        'lblGroups
        '
        Me.lblGroups.Location = New System.Drawing.Point(8, CONTROL_SPACE)
        Me.lblGroups.Name = "lblGroups"
        Me.lblGroups.Size = New System.Drawing.Size(152, 16)
        Me.lblGroups.TabIndex = 2
        Me.lblGroups.Text = "Audio Groups:"
        Me.lblGroups.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PanelSiteManager
        '
        Me.PanelSiteManager.Controls.Add(Me.txtSMToken)
        Me.PanelSiteManager.Controls.Add(Me.lblSMToken)
        Me.PanelSiteManager.Controls.Add(Me.chkSMValidate)
        Me.PanelSiteManager.Controls.Add(Me.lblSMProtocol)
        Me.PanelSiteManager.Controls.Add(Me.cboSMProtocol)
        Me.PanelSiteManager.Controls.Add(Me.txtSMPlaylist)
        Me.PanelSiteManager.Controls.Add(Me.lblSMPlaylist)
        Me.PanelSiteManager.Controls.Add(Me.txtSMAddress)
        Me.PanelSiteManager.Controls.Add(Me.lblSMAddress)
        Me.PanelSiteManager.Location = New System.Drawing.Point(0, 272)
        Me.PanelSiteManager.Name = "PanelSiteManager"
        Me.PanelSiteManager.Size = New System.Drawing.Size(553, 220)
        Me.PanelSiteManager.TabIndex = 26
        Me.PanelSiteManager.Visible = False
        '
        'txtSMToken
        '
        Me.txtSMToken.Font = New System.Drawing.Font("Consolas", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSMToken.Location = New System.Drawing.Point(166, 93)
        Me.txtSMToken.Multiline = True
        Me.txtSMToken.Name = "txtSMToken"
        Me.txtSMToken.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtSMToken.Size = New System.Drawing.Size(376, 122)
        Me.txtSMToken.TabIndex = 4
        '
        'lblSMToken
        '
        Me.lblSMToken.Location = New System.Drawing.Point(8, 95)
        Me.lblSMToken.Name = "lblSMToken"
        Me.lblSMToken.Size = New System.Drawing.Size(152, 16)
        Me.lblSMToken.TabIndex = 8
        Me.lblSMToken.Text = "API Token:"
        Me.lblSMToken.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkSMValidate
        '
        Me.chkSMValidate.AutoSize = True
        Me.chkSMValidate.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkSMValidate.Location = New System.Drawing.Point(323, 65)
        Me.chkSMValidate.Name = "chkSMValidate"
        Me.chkSMValidate.Size = New System.Drawing.Size(129, 17)
        Me.chkSMValidate.TabIndex = 3
        Me.chkSMValidate.Text = "SSL / TLS Validation:"
        '
        'lblSMProtocol
        '
        Me.lblSMProtocol.Location = New System.Drawing.Point(8, 65)
        Me.lblSMProtocol.Name = "lblSMProtocol"
        Me.lblSMProtocol.Size = New System.Drawing.Size(152, 16)
        Me.lblSMProtocol.TabIndex = 7
        Me.lblSMProtocol.Text = "Protocol:"
        Me.lblSMProtocol.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboSMProtocol
        '
        Me.cboSMProtocol.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSMProtocol.Location = New System.Drawing.Point(166, 63)
        Me.cboSMProtocol.Name = "cboSMProtocol"
        Me.cboSMProtocol.Size = New System.Drawing.Size(116, 21)
        Me.cboSMProtocol.TabIndex = 2
        '
        'txtSMPlaylist
        '
        Me.txtSMPlaylist.Location = New System.Drawing.Point(166, 33)
        Me.txtSMPlaylist.Name = "txtSMPlaylist"
        Me.txtSMPlaylist.Size = New System.Drawing.Size(376, 20)
        Me.txtSMPlaylist.TabIndex = 1
        '
        'lblSMPlaylist
        '
        Me.lblSMPlaylist.Location = New System.Drawing.Point(8, 35)
        Me.lblSMPlaylist.Name = "lblSMPlaylist"
        Me.lblSMPlaylist.Size = New System.Drawing.Size(152, 16)
        Me.lblSMPlaylist.TabIndex = 6
        Me.lblSMPlaylist.Text = "Server Playlist:"
        Me.lblSMPlaylist.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtSMAddress
        '
        Me.txtSMAddress.Location = New System.Drawing.Point(166, 3)
        Me.txtSMAddress.Name = "txtSMAddress"
        Me.txtSMAddress.Size = New System.Drawing.Size(376, 20)
        Me.txtSMAddress.TabIndex = 0
        '
        'lblSMAddress
        '
        Me.lblSMAddress.Location = New System.Drawing.Point(8, 5)
        Me.lblSMAddress.Name = "lblSMAddress"
        Me.lblSMAddress.Size = New System.Drawing.Size(152, 16)
        Me.lblSMAddress.TabIndex = 5
        Me.lblSMAddress.Text = "Server Address:"
        Me.lblSMAddress.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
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
        Me.Panel848.Controls.Add(Me.dpValidityDelay848)
        Me.Panel848.Controls.Add(Me.chkValidityDelay848)
        Me.Panel848.Controls.Add(Me.chkBootDelay)
        Me.Panel848.Controls.Add(Me.pbControlWarn)
        Me.Panel848.Controls.Add(Me.lblMaxResendCheck)
        Me.Panel848.Controls.Add(Me.txtHours)
        Me.Panel848.Controls.Add(Me.txtSecs)
        Me.Panel848.Controls.Add(Me.txtMins)
        Me.Panel848.Controls.Add(Me.lblSecs)
        Me.Panel848.Controls.Add(Me.lblMins)
        Me.Panel848.Controls.Add(Me.lblHours)
        Me.Panel848.Controls.Add(Me.lblResendCheck)
        Me.Panel848.Controls.Add(Me.cboResendInterval)
        Me.Panel848.Controls.Add(Me.lblResendInterval)
        Me.Panel848.Controls.Add(Me.cmdAddItem)
        Me.Panel848.Controls.Add(Me.chkGroupHandshake)
        Me.Panel848.Controls.Add(Me.cboControl)
        Me.Panel848.Controls.Add(Me.lblControl)
        Me.Panel848.Controls.Add(Me.cboSendState)
        Me.Panel848.Controls.Add(Me.lblSendState)
        Me.Panel848.Controls.Add(Me.cboPriority)
        Me.Panel848.Controls.Add(Me.lblPriority)
        Me.Panel848.Controls.Add(Me.txtName)
        Me.Panel848.Controls.Add(Me.lblName)
        Me.Panel848.Controls.Add(Me.cboSIPActiveTime)
        Me.Panel848.Controls.Add(Me.lblSIPActiveTime)
        Me.Panel848.Controls.Add(Me.dpBootDelay)
        Me.Panel848.Location = New System.Drawing.Point(8, 16)
        Me.Panel848.Name = "Panel848"
        Me.Panel848.Size = New System.Drawing.Size(553, 492)
        Me.Panel848.TabIndex = 1
        Me.Panel848.Visible = False
        '
        'lblDeactivateMode
        '
        Me.lblDeactivateMode.Location = New System.Drawing.Point(8, 391)
        Me.lblDeactivateMode.Name = "lblDeactivateMode"
        Me.lblDeactivateMode.Size = New System.Drawing.Size(157, 16)
        Me.lblDeactivateMode.TabIndex = 33
        Me.lblDeactivateMode.Text = "Input Deactivation Mode:"
        Me.lblDeactivateMode.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblDeactivateMode.Visible = False
        '
        'lblCtlMode
        '
        Me.lblCtlMode.Location = New System.Drawing.Point(8, 364)
        Me.lblCtlMode.Name = "lblCtlMode"
        Me.lblCtlMode.Size = New System.Drawing.Size(157, 16)
        Me.lblCtlMode.TabIndex = 32
        Me.lblCtlMode.Text = "Input Control Mode:"
        Me.lblCtlMode.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblCtlMode.Visible = False
        '
        'cboBaseActiveTime
        '
        Me.cboBaseActiveTime.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboBaseActiveTime.Location = New System.Drawing.Point(171, 335)
        Me.cboBaseActiveTime.Name = "cboBaseActiveTime"
        Me.cboBaseActiveTime.Size = New System.Drawing.Size(371, 21)
        Me.cboBaseActiveTime.TabIndex = 16
        Me.cboBaseActiveTime.Visible = False
        '
        'lblBaseActiveTime
        '
        Me.lblBaseActiveTime.Location = New System.Drawing.Point(8, 337)
        Me.lblBaseActiveTime.Name = "lblBaseActiveTime"
        Me.lblBaseActiveTime.Size = New System.Drawing.Size(157, 16)
        Me.lblBaseActiveTime.TabIndex = 31
        Me.lblBaseActiveTime.Text = "Input Activated Duration:"
        Me.lblBaseActiveTime.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblBaseActiveTime.Visible = False
        '
        'cboVPHActiveTime
        '
        Me.cboVPHActiveTime.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboVPHActiveTime.Location = New System.Drawing.Point(171, 308)
        Me.cboVPHActiveTime.Name = "cboVPHActiveTime"
        Me.cboVPHActiveTime.Size = New System.Drawing.Size(371, 21)
        Me.cboVPHActiveTime.TabIndex = 15
        Me.cboVPHActiveTime.Visible = False
        '
        'lblVPHActiveTime
        '
        Me.lblVPHActiveTime.Location = New System.Drawing.Point(8, 310)
        Me.lblVPHActiveTime.Name = "lblVPHActiveTime"
        Me.lblVPHActiveTime.Size = New System.Drawing.Size(157, 16)
        Me.lblVPHActiveTime.TabIndex = 30
        Me.lblVPHActiveTime.Text = "VIP Activated Duration:"
        Me.lblVPHActiveTime.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblVPHActiveTime.Visible = False
        '
        'chkValidityDelay848
        '
        Me.chkValidityDelay848.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkValidityDelay848.Location = New System.Drawing.Point(8, 251)
        Me.chkValidityDelay848.Name = "chkValidityDelay848"
        Me.chkValidityDelay848.Size = New System.Drawing.Size(222, 18)
        Me.chkValidityDelay848.TabIndex = 12
        Me.chkValidityDelay848.Text = "Delay Activation After Boot ( mm:ss ):"
        Me.chkValidityDelay848.Visible = False
        '
        'chkBootDelay
        '
        Me.chkBootDelay.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkBootDelay.Location = New System.Drawing.Point(8, 222)
        Me.chkBootDelay.Name = "chkBootDelay"
        Me.chkBootDelay.Size = New System.Drawing.Size(222, 18)
        Me.chkBootDelay.TabIndex = 10
        Me.chkBootDelay.Text = "Delay Activation On Boot ( mm:ss ):"
        Me.chkBootDelay.Visible = False
        '
        'pbControlWarn
        '
        Me.pbControlWarn.Image = My.Resources.Resources.WarningSmall
        Me.pbControlWarn.Location = New System.Drawing.Point(143, 91)
        Me.pbControlWarn.Name = "pbControlWarn"
        Me.pbControlWarn.Size = New System.Drawing.Size(16, 16)
        Me.pbControlWarn.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pbControlWarn.TabIndex = 60
        Me.pbControlWarn.TabStop = False
        Me.pbControlWarn.Visible = False
        '
        'lblMaxResendCheck
        '
        Me.lblMaxResendCheck.Location = New System.Drawing.Point(32, 168)
        Me.lblMaxResendCheck.Name = "lblMaxResendCheck"
        Me.lblMaxResendCheck.Size = New System.Drawing.Size(112, 16)
        Me.lblMaxResendCheck.TabIndex = 25
        Me.lblMaxResendCheck.Text = "( 18 hours max )"
        Me.lblMaxResendCheck.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtHours
        '
        Me.txtHours.Location = New System.Drawing.Point(171, 143)
        Me.txtHours.MaxLength = 2
        Me.txtHours.Name = "txtHours"
        Me.txtHours.Size = New System.Drawing.Size(79, 20)
        Me.txtHours.TabIndex = 6
        '
        'txtSecs
        '
        Me.txtSecs.Location = New System.Drawing.Point(341, 143)
        Me.txtSecs.MaxLength = 2
        Me.txtSecs.Name = "txtSecs"
        Me.txtSecs.Size = New System.Drawing.Size(79, 20)
        Me.txtSecs.TabIndex = 8
        '
        'txtMins
        '
        Me.txtMins.Location = New System.Drawing.Point(256, 143)
        Me.txtMins.MaxLength = 2
        Me.txtMins.Name = "txtMins"
        Me.txtMins.Size = New System.Drawing.Size(79, 20)
        Me.txtMins.TabIndex = 7
        '
        'lblSecs
        '
        Me.lblSecs.Location = New System.Drawing.Point(341, 168)
        Me.lblSecs.Name = "lblSecs"
        Me.lblSecs.Size = New System.Drawing.Size(79, 16)
        Me.lblSecs.TabIndex = 28
        Me.lblSecs.Text = "( Secs )"
        Me.lblSecs.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblMins
        '
        Me.lblMins.Location = New System.Drawing.Point(256, 168)
        Me.lblMins.Name = "lblMins"
        Me.lblMins.Size = New System.Drawing.Size(79, 16)
        Me.lblMins.TabIndex = 27
        Me.lblMins.Text = "( Mins )"
        Me.lblMins.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblHours
        '
        Me.lblHours.Location = New System.Drawing.Point(171, 168)
        Me.lblHours.Name = "lblHours"
        Me.lblHours.Size = New System.Drawing.Size(79, 16)
        Me.lblHours.TabIndex = 26
        Me.lblHours.Text = "( Hours )"
        Me.lblHours.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblResendCheck
        '
        Me.lblResendCheck.Location = New System.Drawing.Point(8, 145)
        Me.lblResendCheck.Name = "lblResendCheck"
        Me.lblResendCheck.Size = New System.Drawing.Size(157, 16)
        Me.lblResendCheck.TabIndex = 24
        Me.lblResendCheck.Text = "Resend Checking Interval:"
        Me.lblResendCheck.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboResendInterval
        '
        Me.cboResendInterval.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboResendInterval.Location = New System.Drawing.Point(171, 116)
        Me.cboResendInterval.MaxDropDownItems = 9
        Me.cboResendInterval.Name = "cboResendInterval"
        Me.cboResendInterval.Size = New System.Drawing.Size(371, 21)
        Me.cboResendInterval.TabIndex = 5
        '
        'lblResendInterval
        '
        Me.lblResendInterval.Location = New System.Drawing.Point(8, 118)
        Me.lblResendInterval.Name = "lblResendInterval"
        Me.lblResendInterval.Size = New System.Drawing.Size(157, 16)
        Me.lblResendInterval.TabIndex = 23
        Me.lblResendInterval.Text = "Resend Interval:"
        Me.lblResendInterval.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmdAddItem
        '
        Me.cmdAddItem.Image = My.Resources.Resources.PencilSmall
        Me.cmdAddItem.Location = New System.Drawing.Point(516, 86)
        Me.cmdAddItem.Name = "cmdAddItem"
        Me.cmdAddItem.Size = New System.Drawing.Size(26, 26)
        Me.cmdAddItem.TabIndex = 4
        Me.ToolTip1.SetToolTip(Me.cmdAddItem, "Configure an additional item")
        '
        'chkGroupHandshake
        '
        Me.chkGroupHandshake.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkGroupHandshake.Location = New System.Drawing.Point(8, 195)
        Me.chkGroupHandshake.Name = "chkGroupHandshake"
        Me.chkGroupHandshake.Size = New System.Drawing.Size(222, 18)
        Me.chkGroupHandshake.TabIndex = 9
        Me.chkGroupHandshake.Text = "Enable Group Handshaking:"
        '
        'cboControl
        '
        Me.cboControl.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboControl.Location = New System.Drawing.Point(171, 89)
        Me.cboControl.MaxDropDownItems = 9
        Me.cboControl.Name = "cboControl"
        Me.cboControl.Size = New System.Drawing.Size(339, 21)
        Me.cboControl.TabIndex = 3
        '
        'lblControl
        '
        Me.lblControl.Location = New System.Drawing.Point(8, 91)
        Me.lblControl.Name = "lblControl"
        Me.lblControl.Size = New System.Drawing.Size(122, 16)
        Me.lblControl.TabIndex = 22
        Me.lblControl.Text = "Control Item:"
        Me.lblControl.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboSendState
        '
        Me.cboSendState.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSendState.Location = New System.Drawing.Point(171, 62)
        Me.cboSendState.MaxDropDownItems = 9
        Me.cboSendState.Name = "cboSendState"
        Me.cboSendState.Size = New System.Drawing.Size(371, 21)
        Me.cboSendState.TabIndex = 2
        '
        'lblSendState
        '
        Me.lblSendState.Location = New System.Drawing.Point(8, 64)
        Me.lblSendState.Name = "lblSendState"
        Me.lblSendState.Size = New System.Drawing.Size(157, 16)
        Me.lblSendState.TabIndex = 21
        Me.lblSendState.Text = "Activate On:"
        Me.lblSendState.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboPriority
        '
        Me.cboPriority.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboPriority.Location = New System.Drawing.Point(171, 35)
        Me.cboPriority.Name = "cboPriority"
        Me.cboPriority.Size = New System.Drawing.Size(371, 21)
        Me.cboPriority.TabIndex = 1
        '
        'lblPriority
        '
        Me.lblPriority.Location = New System.Drawing.Point(8, 37)
        Me.lblPriority.Name = "lblPriority"
        Me.lblPriority.Size = New System.Drawing.Size(157, 16)
        Me.lblPriority.TabIndex = 20
        Me.lblPriority.Text = "Priority:"
        Me.lblPriority.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtName
        '
        Me.txtName.Location = New System.Drawing.Point(171, 8)
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(371, 20)
        Me.txtName.TabIndex = 0
        '
        'lblName
        '
        Me.lblName.Location = New System.Drawing.Point(8, CONTROL_SPACE)
        Me.lblName.Name = "lblName"
        Me.lblName.Size = New System.Drawing.Size(157, 16)
        Me.lblName.TabIndex = 19
        Me.lblName.Text = "Name:"
        Me.lblName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboSIPActiveTime
        '
        Me.cboSIPActiveTime.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSIPActiveTime.Location = New System.Drawing.Point(171, 281)
        Me.cboSIPActiveTime.Name = "cboSIPActiveTime"
        Me.cboSIPActiveTime.Size = New System.Drawing.Size(371, 21)
        Me.cboSIPActiveTime.TabIndex = 14
        Me.cboSIPActiveTime.Visible = False
        '
        'lblSIPActiveTime
        '
        Me.lblSIPActiveTime.Location = New System.Drawing.Point(8, 283)
        Me.lblSIPActiveTime.Name = "lblSIPActiveTime"
        Me.lblSIPActiveTime.Size = New System.Drawing.Size(157, 16)
        Me.lblSIPActiveTime.TabIndex = 29
        Me.lblSIPActiveTime.Text = "SIP Activated Duration:"
        Me.lblSIPActiveTime.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblSIPActiveTime.Visible = False
        '
        'PanelUnknown
        '
        Me.PanelUnknown.Controls.Add(Me.lblUnknown)
        Me.PanelUnknown.Location = New System.Drawing.Point(8, 16)
        Me.PanelUnknown.Name = "PanelUnknown"
        Me.PanelUnknown.Size = New System.Drawing.Size(553, 492)
        Me.PanelUnknown.TabIndex = 2
        Me.PanelUnknown.Visible = False
        '
        'lblUnknown
        '
        Me.lblUnknown.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblUnknown.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUnknown.Location = New System.Drawing.Point(0, 0)
        Me.lblUnknown.Name = "lblUnknown"
        Me.lblUnknown.Padding = New System.Windows.Forms.Padding(15)
        Me.lblUnknown.Size = New System.Drawing.Size(553, 492)
        Me.lblUnknown.TabIndex = 0
        Me.lblUnknown.Text = "The configuration for this input is not recognized or has not been defined.  A ne" & _
    "wer version of the tool may be required."
        Me.lblUnknown.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmdSuperSettings
        '
        Me.cmdSuperSettings.Image = My.Resources.Resources.GearSmall
        Me.cmdSuperSettings.Location = New System.Drawing.Point(530, 5)
        Me.cmdSuperSettings.Name = "cmdSuperSettings"
        Me.cmdSuperSettings.Size = New System.Drawing.Size(24, 24)
        Me.cmdSuperSettings.TabIndex = 2
        Me.ToolTip1.SetToolTip(Me.cmdSuperSettings, "Supervision Settings")
        Me.cmdSuperSettings.Visible = False
        '
        'cmdCopy
        '
        Me.cmdCopy.Location = New System.Drawing.Point(368, 5)
        Me.cmdCopy.Name = "cmdCopy"
        Me.cmdCopy.Size = New System.Drawing.Size(78, 24)
        Me.cmdCopy.TabIndex = 2
        Me.cmdCopy.Text = "C&opy"
        Me.ToolTip1.SetToolTip(Me.cmdCopy, "Copy Individual Input")
        '
        'cmdCopyConfig
        '
        Me.cmdCopyConfig.Location = New System.Drawing.Point(560, 5)
        Me.cmdCopyConfig.Name = "cmdCopyConfig"
        Me.cmdCopyConfig.Size = New System.Drawing.Size(53, 24)
        Me.cmdCopyConfig.TabIndex = 3
        Me.cmdCopyConfig.Text = "Copy"
        Me.ToolTip1.SetToolTip(Me.cmdCopyConfig, "Copy Full Configuration")
        '
        'TabControl1
        '
        Me.TabControl1.ItemSize = New System.Drawing.Size(45, 18)
        Me.TabControl1.Location = New System.Drawing.Point(12, 2)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(602, 565)
        Me.TabControl1.SizeMode = System.Windows.Forms.TabSizeMode.Fixed
        Me.TabControl1.TabIndex = 0
        '
        'cboInputConfig
        '
        Me.cboInputConfig.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboInputConfig.Location = New System.Drawing.Point(108, 7)
        Me.cboInputConfig.Name = "cboInputConfig"
        Me.cboInputConfig.Size = New System.Drawing.Size(446, 21)
        Me.cboInputConfig.TabIndex = 0
        '
        'lblInputConfig
        '
        Me.lblInputConfig.Location = New System.Drawing.Point(12, 7)
        Me.lblInputConfig.Name = "lblInputConfig"
        Me.lblInputConfig.Size = New System.Drawing.Size(90, 20)
        Me.lblInputConfig.TabIndex = 4
        Me.lblInputConfig.Text = "Configuration:"
        Me.lblInputConfig.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboCardNum
        '
        Me.cboCardNum.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboCardNum.Location = New System.Drawing.Point(108, 6)
        Me.cboCardNum.Name = "cboCardNum"
        Me.cboCardNum.Size = New System.Drawing.Size(446, 21)
        Me.cboCardNum.TabIndex = 0
        '
        'lblCardNum
        '
        Me.lblCardNum.Location = New System.Drawing.Point(12, 5)
        Me.lblCardNum.Name = "lblCardNum"
        Me.lblCardNum.Size = New System.Drawing.Size(90, 23)
        Me.lblCardNum.TabIndex = 3
        Me.lblCardNum.Text = "Active Card:"
        Me.lblCardNum.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmdLink
        '
        Me.cmdLink.Location = New System.Drawing.Point(96, 5)
        Me.cmdLink.Name = "cmdLink"
        Me.cmdLink.Size = New System.Drawing.Size(212, 24)
        Me.cmdLink.TabIndex = 1
        Me.cmdLink.Text = "Detach from default channel"
        Me.cmdLink.Visible = False
        '
        'cmdNext
        '
        Me.cmdNext.Image = My.Resources.Resources.NavNextSmall
        Me.cmdNext.Location = New System.Drawing.Point(589, 4)
        Me.cmdNext.Name = "cmdNext"
        Me.cmdNext.Size = New System.Drawing.Size(24, 24)
        Me.cmdNext.TabIndex = 2
        '
        'cmdPrevious
        '
        Me.cmdPrevious.Image = My.Resources.Resources.NavPreviousSmall
        Me.cmdPrevious.Location = New System.Drawing.Point(560, 4)
        Me.cmdPrevious.Name = "cmdPrevious"
        Me.cmdPrevious.Size = New System.Drawing.Size(24, 24)
        Me.cmdPrevious.TabIndex = 1
        '
        'cmdApply
        '
        Me.cmdApply.Image = My.Resources.Resources.ApplySmall
        Me.cmdApply.Location = New System.Drawing.Point(452, 5)
        Me.cmdApply.Name = "cmdApply"
        Me.cmdApply.Size = New System.Drawing.Size(78, 24)
        Me.cmdApply.TabIndex = 3
        Me.cmdApply.Text = "&Apply"
        Me.cmdApply.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdApply.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        'chkSuperInputBase
        '
        Me.chkSuperInputBase.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkSuperInputBase.Location = New System.Drawing.Point(368, 7)
        Me.chkSuperInputBase.Name = "chkSuperInputBase"
        Me.chkSuperInputBase.Size = New System.Drawing.Size(156, 20)
        Me.chkSuperInputBase.TabIndex = 1
        Me.chkSuperInputBase.Text = "Supervise Input Wiring"
        Me.chkSuperInputBase.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.chkSuperInputBase.Visible = False
        '
        'PanelButtons
        '
        Me.PanelButtons.Controls.Add(Me.cmdDefaults)
        Me.PanelButtons.Controls.Add(Me.cmdCopy)
        Me.PanelButtons.Controls.Add(Me.cmdCancel)
        Me.PanelButtons.Controls.Add(Me.cmdApply)
        Me.PanelButtons.Controls.Add(Me.cmdLink)
        Me.PanelButtons.Location = New System.Drawing.Point(4, 653)
        Me.PanelButtons.Name = "PanelButtons"
        Me.PanelButtons.Size = New System.Drawing.Size(622, 34)
        Me.PanelButtons.TabIndex = 3
        '
        'cmdDefaults
        '
        Me.cmdDefaults.Location = New System.Drawing.Point(12, 5)
        Me.cmdDefaults.Name = "cmdDefaults"
        Me.cmdDefaults.Size = New System.Drawing.Size(78, 24)
        Me.cmdDefaults.TabIndex = 0
        Me.cmdDefaults.Text = "&Defaults"
        '
        'PanelMain
        '
        Me.PanelMain.Controls.Add(Me.GroupBoxInput)
        Me.PanelMain.Controls.Add(Me.TabControl1)
        Me.PanelMain.Location = New System.Drawing.Point(4, 75)
        Me.PanelMain.Name = "PanelMain"
        Me.PanelMain.Size = New System.Drawing.Size(622, 575)
        Me.PanelMain.TabIndex = 2
        '
        'PanelCard
        '
        Me.PanelCard.Controls.Add(Me.cboCardNum)
        Me.PanelCard.Controls.Add(Me.cmdNext)
        Me.PanelCard.Controls.Add(Me.cmdPrevious)
        Me.PanelCard.Controls.Add(Me.lblCardNum)
        Me.PanelCard.Location = New System.Drawing.Point(4, 4)
        Me.PanelCard.Name = "PanelCard"
        Me.PanelCard.Size = New System.Drawing.Size(622, 32)
        Me.PanelCard.TabIndex = 0
        Me.PanelCard.Visible = False
        '
        'PanelConfig
        '
        Me.PanelConfig.Controls.Add(Me.cmdCopyConfig)
        Me.PanelConfig.Controls.Add(Me.lblInputConfig)
        Me.PanelConfig.Controls.Add(Me.chkSuperInputBase)
        Me.PanelConfig.Controls.Add(Me.cmdSuperSettings)
        Me.PanelConfig.Controls.Add(Me.cboInputConfig)
        Me.PanelConfig.Location = New System.Drawing.Point(4, 38)
        Me.PanelConfig.Name = "PanelConfig"
        Me.PanelConfig.Size = New System.Drawing.Size(622, 35)
        Me.PanelConfig.TabIndex = 1
        Me.PanelConfig.Visible = False
        '
        'cboValAuto
        '
        Me.cboValAuto.Location = New System.Drawing.Point(166, 98)
        Me.cboValAuto.Name = "cboValAuto"
        Me.cboValAuto.Size = New System.Drawing.Size(376, 21)
        Me.cboValAuto.TabIndex = 4
        Me.cboValAuto.Visible = False
        '
        'cboValSec
        '
        Me.cboValSec.Location = New System.Drawing.Point(166, 128)
        Me.cboValSec.Name = "cboValSec"
        Me.cboValSec.Size = New System.Drawing.Size(376, 21)
        Me.cboValSec.TabIndex = 6
        Me.cboValSec.Visible = False
        '
        'dpValidityDelayStnd
        '
        Me.dpValidityDelayStnd.BackColor = System.Drawing.SystemColors.Window
        Me.dpValidityDelayStnd.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.dpValidityDelayStnd.Location = New System.Drawing.Point(207, 33)
        Me.dpValidityDelayStnd.MaxValue = 300
        Me.dpValidityDelayStnd.MinimumSize = New System.Drawing.Size(75, 22)
        Me.dpValidityDelayStnd.Name = "dpValidityDelayStnd"
        Me.dpValidityDelayStnd.ShowHours = False
        Me.dpValidityDelayStnd.Size = New System.Drawing.Size(75, 22)
        Me.dpValidityDelayStnd.TabIndex = 2
        Me.dpValidityDelayStnd.Visible = False
        '
        'dpDNDDuration
        '
        Me.dpDNDDuration.BackColor = System.Drawing.SystemColors.Window
        Me.dpDNDDuration.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.dpDNDDuration.Location = New System.Drawing.Point(207, 33)
        Me.dpDNDDuration.MaxValue = 1440
        Me.dpDNDDuration.MinimumSize = New System.Drawing.Size(75, 22)
        Me.dpDNDDuration.Name = "dpDNDDuration"
        Me.dpDNDDuration.ShowHours = False
        Me.dpDNDDuration.Size = New System.Drawing.Size(75, 22)
        Me.dpDNDDuration.TabIndex = 2
        '
        'dpDNDNotify
        '
        Me.dpDNDNotify.BackColor = System.Drawing.SystemColors.Window
        Me.dpDNDNotify.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.dpDNDNotify.Location = New System.Drawing.Point(207, 65)
        Me.dpDNDNotify.MaxValue = 1440
        Me.dpDNDNotify.MinimumSize = New System.Drawing.Size(75, 22)
        Me.dpDNDNotify.Name = "dpDNDNotify"
        Me.dpDNDNotify.ShowHours = False
        Me.dpDNDNotify.Size = New System.Drawing.Size(75, 22)
        Me.dpDNDNotify.TabIndex = 4
        '
        'dpStrobeDuration
        '
        Me.dpStrobeDuration.BackColor = System.Drawing.SystemColors.Window
        Me.dpStrobeDuration.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.dpStrobeDuration.Location = New System.Drawing.Point(166, 33)
        Me.dpStrobeDuration.MinimumSize = New System.Drawing.Size(75, 22)
        Me.dpStrobeDuration.Name = "dpStrobeDuration"
        Me.dpStrobeDuration.Size = New System.Drawing.Size(116, 22)
        Me.dpStrobeDuration.TabIndex = 1
        Me.dpStrobeDuration.Visible = False
        '
        'cboDeactivateMode
        '
        Me.cboDeactivateMode.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.cboDeactivateMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDeactivateMode.FormattingEnabled = True
        Me.cboDeactivateMode.Location = New System.Drawing.Point(171, 389)
        Me.cboDeactivateMode.Name = "cboDeactivateMode"
        Me.cboDeactivateMode.Size = New System.Drawing.Size(371, 21)
        Me.cboDeactivateMode.TabIndex = 18
        Me.cboDeactivateMode.ToolTipControl = Nothing
        Me.cboDeactivateMode.Visible = False
        '
        'cboCtlMode
        '
        Me.cboCtlMode.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.cboCtlMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboCtlMode.FormattingEnabled = True
        Me.cboCtlMode.Location = New System.Drawing.Point(171, 362)
        Me.cboCtlMode.Name = "cboCtlMode"
        Me.cboCtlMode.Size = New System.Drawing.Size(371, 21)
        Me.cboCtlMode.TabIndex = 17
        Me.cboCtlMode.ToolTipControl = Nothing
        Me.cboCtlMode.Visible = False
        '
        'dpValidityDelay848
        '
        Me.dpValidityDelay848.BackColor = System.Drawing.SystemColors.Window
        Me.dpValidityDelay848.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.dpValidityDelay848.Location = New System.Drawing.Point(256, 249)
        Me.dpValidityDelay848.MaxValue = 300
        Me.dpValidityDelay848.MinimumSize = New System.Drawing.Size(75, 22)
        Me.dpValidityDelay848.Name = "dpValidityDelay848"
        Me.dpValidityDelay848.ShowHours = False
        Me.dpValidityDelay848.Size = New System.Drawing.Size(79, 22)
        Me.dpValidityDelay848.TabIndex = 13
        Me.dpValidityDelay848.Visible = False
        '
        'dpBootDelay
        '
        Me.dpBootDelay.BackColor = System.Drawing.SystemColors.Window
        Me.dpBootDelay.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.dpBootDelay.Location = New System.Drawing.Point(256, 220)
        Me.dpBootDelay.MaxValue = 300
        Me.dpBootDelay.MinimumSize = New System.Drawing.Size(75, 22)
        Me.dpBootDelay.Name = "dpBootDelay"
        Me.dpBootDelay.ShowHours = False
        Me.dpBootDelay.Size = New System.Drawing.Size(79, 22)
        Me.dpBootDelay.TabIndex = 11
        Me.dpBootDelay.Visible = False
        '
        'frmInputs
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(630, 696)
        Me.Controls.Add(Me.PanelButtons)
        Me.Controls.Add(Me.PanelMain)
        Me.Controls.Add(Me.PanelCard)
        Me.Controls.Add(Me.PanelConfig)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "frmInputs"
        Me.ShowInTaskbar = False
        Me.Text = "frmInputs"
        Me.GroupBoxInput.ResumeLayout(False)
        Me.PanelStandard.ResumeLayout(False)
        Me.PanelStandard.PerformLayout()
        CType(Me.pbVOXInfo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelMisc.ResumeLayout(False)
        Me.PanelDND.ResumeLayout(False)
        Me.PanelStrobe.ResumeLayout(False)
        Me.PanelExtSuper.ResumeLayout(False)
        Me.PanelExtSuper.PerformLayout()
        Me.PanelGroupSelect.ResumeLayout(False)
        Me.PanelSiteManager.ResumeLayout(False)
        Me.PanelSiteManager.PerformLayout()
        Me.Panel848.ResumeLayout(False)
        Me.Panel848.PerformLayout()
        CType(Me.pbControlWarn, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelUnknown.ResumeLayout(False)
        Me.PanelButtons.ResumeLayout(False)
        Me.PanelMain.ResumeLayout(False)
        Me.PanelCard.ResumeLayout(False)
        Me.PanelConfig.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
