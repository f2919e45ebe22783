<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmUPIProps
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		Try
			If Disposing Then
				If Not components Is Nothing Then
					components.Dispose()
				End If
			End If
		Finally
			MyBase.Dispose(Disposing)
		End Try
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Friend WithEvents cmdApply As System.Windows.Forms.Button
	Friend WithEvents cmdDefaults As System.Windows.Forms.Button
	Friend WithEvents cmdCancel As System.Windows.Forms.Button
	Friend WithEvents GroupBoxMain As System.Windows.Forms.GroupBox
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.cmdApply = New System.Windows.Forms.Button()
        Me.cmdDefaults = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.GroupBoxMain = New System.Windows.Forms.GroupBox()
        Me.txtAutoDTMF = New System.Windows.Forms.TextBox()
        Me.lblAutoDTMF = New System.Windows.Forms.Label()
        Me.lblPageDest = New System.Windows.Forms.Label()
        Me.lblPageSource = New System.Windows.Forms.Label()
        Me.lblDialToneType = New System.Windows.Forms.Label()
        Me.cboDialToneType = New System.Windows.Forms.ComboBox()
        Me.txtFXOOutHookDelay = New System.Windows.Forms.TextBox()
        Me.lblFXOOutHookDelay = New System.Windows.Forms.Label()
        Me.PanelOutOrig = New System.Windows.Forms.Panel()
        Me.cboFXSRPDest = New System.Windows.Forms.ComboBox()
        Me.cboFXSRingTimeout = New System.Windows.Forms.ComboBox()
        Me.lblFXSRingTimeout = New System.Windows.Forms.Label()
        Me.lblRPDest = New System.Windows.Forms.Label()
        Me.cboFXORPDest = New System.Windows.Forms.ComboBox()
        Me.txtFXOAutoDest = New System.Windows.Forms.TextBox()
        Me.lblFXOAutoDest = New System.Windows.Forms.Label()
        Me.chkFXOOutCIDWait = New System.Windows.Forms.CheckBox()
        Me.Line1 = New System.Windows.Forms.Label()
        Me.cmdUpload = New System.Windows.Forms.Button()
        Me.lblStoreForward = New System.Windows.Forms.Label()
        Me.chkPrePageAlertTone = New System.Windows.Forms.CheckBox()
        Me.cboStoreForward = New System.Windows.Forms.ComboBox()
        Me.chkCustomPageSound = New System.Windows.Forms.CheckBox()
        Me.txtPageSecCode = New System.Windows.Forms.TextBox()
        Me.lblPageSecCode = New System.Windows.Forms.Label()
        Me.txtPassCode = New System.Windows.Forms.TextBox()
        Me.lblPassCode = New System.Windows.Forms.Label()
        Me.txtSilenceTimeout = New System.Windows.Forms.TextBox()
        Me.lblSilenceTimeout = New System.Windows.Forms.Label()
        Me.txtAbsoluteTimeout = New System.Windows.Forms.TextBox()
        Me.lblAbsoluteTimeout = New System.Windows.Forms.Label()
        Me.lblIFMode = New System.Windows.Forms.Label()
        Me.cboIFMode = New System.Windows.Forms.ComboBox()
        Me.PanelStoreForward = New System.Windows.Forms.Panel()
        Me.lblForwardRepeat = New System.Windows.Forms.Label()
        Me.cboForwardRepeat = New System.Windows.Forms.ComboBox()
        Me.cboInterPageDelay = New System.Windows.Forms.ComboBox()
        Me.lblInterPageDelay = New System.Windows.Forms.Label()
        Me.lblPotsPriority = New System.Windows.Forms.Label()
        Me.cboPotsPriority = New System.Windows.Forms.ComboBox()
        Me.PanelDTMF = New System.Windows.Forms.Panel()
        Me.lblDelayAfterDTMF = New System.Windows.Forms.Label()
        Me.cboDTMFDigits = New System.Windows.Forms.ComboBox()
        Me.chkDTMFSignaling = New System.Windows.Forms.CheckBox()
        Me.cboDelayAfterDTMF = New System.Windows.Forms.ComboBox()
        Me.lblDTMFDigits = New System.Windows.Forms.Label()
        Me.txtAlertVolume = New System.Windows.Forms.TextBox()
        Me.lblAlertVolume = New System.Windows.Forms.Label()
        Me.txtMusicVolume = New System.Windows.Forms.TextBox()
        Me.lblMusicVolume = New System.Windows.Forms.Label()
        Me.txtPageSource = New System.Windows.Forms.TextBox()
        Me.txtPageDest = New System.Windows.Forms.TextBox()
        Me.cboPageSource = New System.Windows.Forms.ComboBox()
        Me.cboPageDest = New System.Windows.Forms.ComboBox()
        Me.PanelPageVolume = New System.Windows.Forms.Panel()
        Me.cboPageVolume = New System.Windows.Forms.ComboBox()
        Me.lblPageVolume = New System.Windows.Forms.Label()
        Me.PanelOutVolumes = New System.Windows.Forms.Panel()
        Me.lblXmtValue = New System.Windows.Forms.Label()
        Me.tbRecVol = New System.Windows.Forms.TrackBar()
        Me.lblRecValue = New System.Windows.Forms.Label()
        Me.lblXmtVol = New System.Windows.Forms.Label()
        Me.tbXmtVol = New System.Windows.Forms.TrackBar()
        Me.lblRecVol = New System.Windows.Forms.Label()
        Me.PanelButtons = New System.Windows.Forms.Panel()
        Me.GroupBoxMain.SuspendLayout()
        Me.PanelOutOrig.SuspendLayout()
        Me.PanelStoreForward.SuspendLayout()
        Me.PanelDTMF.SuspendLayout()
        Me.PanelPageVolume.SuspendLayout()
        Me.PanelOutVolumes.SuspendLayout()
        CType(Me.tbRecVol, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbXmtVol, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelButtons.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdApply
        '
        Me.cmdApply.Image = My.Resources.Resources.ApplySmall
        Me.cmdApply.Location = New System.Drawing.Point(433, 5)
        Me.cmdApply.Name = "cmdApply"
        Me.cmdApply.Size = New System.Drawing.Size(78, 24)
        Me.cmdApply.TabIndex = 1
        Me.cmdApply.Text = "&Apply"
        Me.cmdApply.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdApply.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        'cmdDefaults
        '
        Me.cmdDefaults.Location = New System.Drawing.Point(8, 5)
        Me.cmdDefaults.Name = "cmdDefaults"
        Me.cmdDefaults.Size = New System.Drawing.Size(78, 24)
        Me.cmdDefaults.TabIndex = 0
        Me.cmdDefaults.Text = "&Defaults"
        '
        'cmdCancel
        '
        Me.cmdCancel.Image = My.Resources.Resources.CancelSmall
        Me.cmdCancel.Location = New System.Drawing.Point(516, 5)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(78, 24)
        Me.cmdCancel.TabIndex = 2
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdCancel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        'GroupBoxMain
        '
        Me.GroupBoxMain.Controls.Add(Me.txtAutoDTMF)
        Me.GroupBoxMain.Controls.Add(Me.lblAutoDTMF)
        Me.GroupBoxMain.Controls.Add(Me.lblPageDest)
        Me.GroupBoxMain.Controls.Add(Me.lblPageSource)
        Me.GroupBoxMain.Controls.Add(Me.lblDialToneType)
        Me.GroupBoxMain.Controls.Add(Me.cboDialToneType)
        Me.GroupBoxMain.Controls.Add(Me.txtFXOOutHookDelay)
        Me.GroupBoxMain.Controls.Add(Me.lblFXOOutHookDelay)
        Me.GroupBoxMain.Controls.Add(Me.PanelOutOrig)
        Me.GroupBoxMain.Controls.Add(Me.chkFXOOutCIDWait)
        Me.GroupBoxMain.Controls.Add(Me.Line1)
        Me.GroupBoxMain.Controls.Add(Me.cmdUpload)
        Me.GroupBoxMain.Controls.Add(Me.lblStoreForward)
        Me.GroupBoxMain.Controls.Add(Me.chkPrePageAlertTone)
        Me.GroupBoxMain.Controls.Add(Me.cboStoreForward)
        Me.GroupBoxMain.Controls.Add(Me.chkCustomPageSound)
        Me.GroupBoxMain.Controls.Add(Me.txtPageSecCode)
        Me.GroupBoxMain.Controls.Add(Me.lblPageSecCode)
        Me.GroupBoxMain.Controls.Add(Me.txtPassCode)
        Me.GroupBoxMain.Controls.Add(Me.lblPassCode)
        Me.GroupBoxMain.Controls.Add(Me.txtSilenceTimeout)
        Me.GroupBoxMain.Controls.Add(Me.lblSilenceTimeout)
        Me.GroupBoxMain.Controls.Add(Me.txtAbsoluteTimeout)
        Me.GroupBoxMain.Controls.Add(Me.lblAbsoluteTimeout)
        Me.GroupBoxMain.Controls.Add(Me.lblIFMode)
        Me.GroupBoxMain.Controls.Add(Me.cboIFMode)
        Me.GroupBoxMain.Controls.Add(Me.PanelStoreForward)
        Me.GroupBoxMain.Controls.Add(Me.txtAlertVolume)
        Me.GroupBoxMain.Controls.Add(Me.lblAlertVolume)
        Me.GroupBoxMain.Controls.Add(Me.txtMusicVolume)
        Me.GroupBoxMain.Controls.Add(Me.lblMusicVolume)
        Me.GroupBoxMain.Controls.Add(Me.txtPageSource)
        Me.GroupBoxMain.Controls.Add(Me.txtPageDest)
        Me.GroupBoxMain.Controls.Add(Me.cboPageSource)
        Me.GroupBoxMain.Controls.Add(Me.cboPageDest)
        Me.GroupBoxMain.Controls.Add(Me.PanelPageVolume)
        Me.GroupBoxMain.Controls.Add(Me.PanelOutVolumes)
        Me.GroupBoxMain.Location = New System.Drawing.Point(16, 16)
        Me.GroupBoxMain.Name = "GroupBoxMain"
        Me.GroupBoxMain.Size = New System.Drawing.Size(587, 641)
        Me.GroupBoxMain.TabIndex = 0
        Me.GroupBoxMain.TabStop = False
        '
        'txtAutoDTMF
        '
        Me.txtAutoDTMF.Location = New System.Drawing.Point(217, 218)
        Me.txtAutoDTMF.Name = "txtAutoDTMF"
        Me.txtAutoDTMF.Size = New System.Drawing.Size(355, 20)
        Me.txtAutoDTMF.TabIndex = 15
        Me.txtAutoDTMF.Visible = False
        '
        'lblAutoDTMF
        '
        Me.lblAutoDTMF.AutoSize = True
        Me.lblAutoDTMF.Location = New System.Drawing.Point(16, 222)
        Me.lblAutoDTMF.Name = "lblAutoDTMF"
        Me.lblAutoDTMF.Size = New System.Drawing.Size(65, 13)
        Me.lblAutoDTMF.TabIndex = 33
        Me.lblAutoDTMF.Text = "Auto DTMF:"
        Me.lblAutoDTMF.Visible = False
        '
        'lblPageDest
        '
        Me.lblPageDest.AutoSize = True
        Me.lblPageDest.Location = New System.Drawing.Point(16, 47)
        Me.lblPageDest.Name = "lblPageDest"
        Me.lblPageDest.Size = New System.Drawing.Size(70, 13)
        Me.lblPageDest.TabIndex = 24
        Me.lblPageDest.Text = "Page Output:"
        '
        'lblPageSource
        '
        Me.lblPageSource.AutoSize = True
        Me.lblPageSource.Location = New System.Drawing.Point(16, 21)
        Me.lblPageSource.Name = "lblPageSource"
        Me.lblPageSource.Size = New System.Drawing.Size(62, 13)
        Me.lblPageSource.TabIndex = 23
        Me.lblPageSource.Text = "Page Input:"
        '
        'lblDialToneType
        '
        Me.lblDialToneType.AutoSize = True
        Me.lblDialToneType.Location = New System.Drawing.Point(16, 195)
        Me.lblDialToneType.Name = "lblDialToneType"
        Me.lblDialToneType.Size = New System.Drawing.Size(83, 13)
        Me.lblDialToneType.TabIndex = 32
        Me.lblDialToneType.Text = "Dial Tone Type:"
        Me.lblDialToneType.Visible = False
        '
        'cboDialToneType
        '
        Me.cboDialToneType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDialToneType.Location = New System.Drawing.Point(217, 191)
        Me.cboDialToneType.Name = "cboDialToneType"
        Me.cboDialToneType.Size = New System.Drawing.Size(355, 21)
        Me.cboDialToneType.TabIndex = 14
        Me.cboDialToneType.Visible = False
        '
        'txtFXOOutHookDelay
        '
        Me.txtFXOOutHookDelay.Location = New System.Drawing.Point(508, 323)
        Me.txtFXOOutHookDelay.Name = "txtFXOOutHookDelay"
        Me.txtFXOOutHookDelay.Size = New System.Drawing.Size(64, 20)
        Me.txtFXOOutHookDelay.TabIndex = 19
        '
        'lblFXOOutHookDelay
        '
        Me.lblFXOOutHookDelay.Location = New System.Drawing.Point(252, 316)
        Me.lblFXOOutHookDelay.Name = "lblFXOOutHookDelay"
        Me.lblFXOOutHookDelay.Size = New System.Drawing.Size(250, 34)
        Me.lblFXOOutHookDelay.TabIndex = 34
        Me.lblFXOOutHookDelay.Text = "TB Page Output Min Onhook Duration ( ms ):"
        Me.lblFXOOutHookDelay.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'PanelOutOrig
        '
        Me.PanelOutOrig.Controls.Add(Me.cboFXSRPDest)
        Me.PanelOutOrig.Controls.Add(Me.cboFXSRingTimeout)
        Me.PanelOutOrig.Controls.Add(Me.lblFXSRingTimeout)
        Me.PanelOutOrig.Controls.Add(Me.lblRPDest)
        Me.PanelOutOrig.Controls.Add(Me.cboFXORPDest)
        Me.PanelOutOrig.Controls.Add(Me.txtFXOAutoDest)
        Me.PanelOutOrig.Controls.Add(Me.lblFXOAutoDest)
        Me.PanelOutOrig.Location = New System.Drawing.Point(6, 354)
        Me.PanelOutOrig.Name = "PanelOutOrig"
        Me.PanelOutOrig.Size = New System.Drawing.Size(575, 76)
        Me.PanelOutOrig.TabIndex = 20
        '
        'cboFXSRPDest
        '
        Me.cboFXSRPDest.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboFXSRPDest.Location = New System.Drawing.Point(211, 12)
        Me.cboFXSRPDest.Name = "cboFXSRPDest"
        Me.cboFXSRPDest.Size = New System.Drawing.Size(355, 21)
        Me.cboFXSRPDest.TabIndex = 0
        '
        'cboFXSRingTimeout
        '
        Me.cboFXSRingTimeout.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboFXSRingTimeout.Location = New System.Drawing.Point(211, 47)
        Me.cboFXSRingTimeout.Name = "cboFXSRingTimeout"
        Me.cboFXSRingTimeout.Size = New System.Drawing.Size(355, 21)
        Me.cboFXSRingTimeout.TabIndex = 1
        '
        'lblFXSRingTimeout
        '
        Me.lblFXSRingTimeout.AutoSize = True
        Me.lblFXSRingTimeout.Location = New System.Drawing.Point(10, 51)
        Me.lblFXSRingTimeout.Name = "lblFXSRingTimeout"
        Me.lblFXSRingTimeout.Size = New System.Drawing.Size(154, 13)
        Me.lblFXSRingTimeout.TabIndex = 5
        Me.lblFXSRingTimeout.Text = "FXS Input Ring Timeout (secs):"
        '
        'lblRPDest
        '
        Me.lblRPDest.Location = New System.Drawing.Point(10, 7)
        Me.lblRPDest.Name = "lblRPDest"
        Me.lblRPDest.Size = New System.Drawing.Size(179, 34)
        Me.lblRPDest.TabIndex = 4
        Me.lblRPDest.Text = "TB Page Output / Nortavio Inbound Call Routing:"
        Me.lblRPDest.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboFXORPDest
        '
        Me.cboFXORPDest.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboFXORPDest.Location = New System.Drawing.Point(211, 12)
        Me.cboFXORPDest.Name = "cboFXORPDest"
        Me.cboFXORPDest.Size = New System.Drawing.Size(355, 21)
        Me.cboFXORPDest.TabIndex = 2
        '
        'txtFXOAutoDest
        '
        Me.txtFXOAutoDest.Location = New System.Drawing.Point(211, 47)
        Me.txtFXOAutoDest.Name = "txtFXOAutoDest"
        Me.txtFXOAutoDest.Size = New System.Drawing.Size(355, 20)
        Me.txtFXOAutoDest.TabIndex = 3
        '
        'lblFXOAutoDest
        '
        Me.lblFXOAutoDest.AutoSize = True
        Me.lblFXOAutoDest.Location = New System.Drawing.Point(11, 51)
        Me.lblFXOAutoDest.Name = "lblFXOAutoDest"
        Me.lblFXOAutoDest.Size = New System.Drawing.Size(139, 13)
        Me.lblFXOAutoDest.TabIndex = 6
        Me.lblFXOAutoDest.Text = "FXO Input Auto Destination:"
        '
        'chkFXOOutCIDWait
        '
        Me.chkFXOOutCIDWait.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkFXOOutCIDWait.Location = New System.Drawing.Point(15, 322)
        Me.chkFXOOutCIDWait.Name = "chkFXOOutCIDWait"
        Me.chkFXOOutCIDWait.Size = New System.Drawing.Size(216, 22)
        Me.chkFXOOutCIDWait.TabIndex = 18
        Me.chkFXOOutCIDWait.Text = "TB Page Output Wait for Caller ID:"
        '
        'Line1
        '
        Me.Line1.BackColor = System.Drawing.Color.Gray
        Me.Line1.Location = New System.Drawing.Point(20, 71)
        Me.Line1.Name = "Line1"
        Me.Line1.Size = New System.Drawing.Size(553, 1)
        Me.Line1.TabIndex = 36
        '
        'cmdUpload
        '
        Me.cmdUpload.Location = New System.Drawing.Point(482, 162)
        Me.cmdUpload.Name = "cmdUpload"
        Me.cmdUpload.Size = New System.Drawing.Size(90, 24)
        Me.cmdUpload.TabIndex = 13
        Me.cmdUpload.Text = "Upload File"
        '
        'lblStoreForward
        '
        Me.lblStoreForward.AutoSize = True
        Me.lblStoreForward.Location = New System.Drawing.Point(16, 442)
        Me.lblStoreForward.Name = "lblStoreForward"
        Me.lblStoreForward.Size = New System.Drawing.Size(82, 13)
        Me.lblStoreForward.TabIndex = 35
        Me.lblStoreForward.Text = "Paging Method:"
        '
        'chkPrePageAlertTone
        '
        Me.chkPrePageAlertTone.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkPrePageAlertTone.Location = New System.Drawing.Point(15, 163)
        Me.chkPrePageAlertTone.Name = "chkPrePageAlertTone"
        Me.chkPrePageAlertTone.Size = New System.Drawing.Size(216, 22)
        Me.chkPrePageAlertTone.TabIndex = 11
        Me.chkPrePageAlertTone.Text = "Pre-Announce Tone:"
        '
        'cboStoreForward
        '
        Me.cboStoreForward.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboStoreForward.Location = New System.Drawing.Point(217, 438)
        Me.cboStoreForward.Name = "cboStoreForward"
        Me.cboStoreForward.Size = New System.Drawing.Size(355, 21)
        Me.cboStoreForward.TabIndex = 21
        '
        'chkCustomPageSound
        '
        Me.chkCustomPageSound.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkCustomPageSound.Location = New System.Drawing.Point(310, 163)
        Me.chkCustomPageSound.Name = "chkCustomPageSound"
        Me.chkCustomPageSound.Size = New System.Drawing.Size(161, 22)
        Me.chkCustomPageSound.TabIndex = 12
        Me.chkCustomPageSound.Text = "Custom Pre-Announce:"
        Me.chkCustomPageSound.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtPageSecCode
        '
        Me.txtPageSecCode.Location = New System.Drawing.Point(482, 133)
        Me.txtPageSecCode.Name = "txtPageSecCode"
        Me.txtPageSecCode.Size = New System.Drawing.Size(90, 20)
        Me.txtPageSecCode.TabIndex = 10
        '
        'lblPageSecCode
        '
        Me.lblPageSecCode.AutoSize = True
        Me.lblPageSecCode.Location = New System.Drawing.Point(337, 137)
        Me.lblPageSecCode.Name = "lblPageSecCode"
        Me.lblPageSecCode.Size = New System.Drawing.Size(104, 13)
        Me.lblPageSecCode.TabIndex = 31
        Me.lblPageSecCode.Text = "Page Security Code:"
        '
        'txtPassCode
        '
        Me.txtPassCode.Location = New System.Drawing.Point(217, 133)
        Me.txtPassCode.Name = "txtPassCode"
        Me.txtPassCode.Size = New System.Drawing.Size(90, 20)
        Me.txtPassCode.TabIndex = 9
        '
        'lblPassCode
        '
        Me.lblPassCode.AutoSize = True
        Me.lblPassCode.Location = New System.Drawing.Point(16, 137)
        Me.lblPassCode.Name = "lblPassCode"
        Me.lblPassCode.Size = New System.Drawing.Size(123, 13)
        Me.lblPassCode.TabIndex = 30
        Me.lblPassCode.Text = "Phone Admin Passcode:"
        '
        'txtSilenceTimeout
        '
        Me.txtSilenceTimeout.Location = New System.Drawing.Point(482, 107)
        Me.txtSilenceTimeout.Name = "txtSilenceTimeout"
        Me.txtSilenceTimeout.Size = New System.Drawing.Size(90, 20)
        Me.txtSilenceTimeout.TabIndex = 8
        '
        'lblSilenceTimeout
        '
        Me.lblSilenceTimeout.AutoSize = True
        Me.lblSilenceTimeout.Location = New System.Drawing.Point(337, 111)
        Me.lblSilenceTimeout.Name = "lblSilenceTimeout"
        Me.lblSilenceTimeout.Size = New System.Drawing.Size(117, 13)
        Me.lblSilenceTimeout.TabIndex = 29
        Me.lblSilenceTimeout.Text = "Silence Timeout (secs):"
        '
        'txtAbsoluteTimeout
        '
        Me.txtAbsoluteTimeout.Location = New System.Drawing.Point(217, 107)
        Me.txtAbsoluteTimeout.Name = "txtAbsoluteTimeout"
        Me.txtAbsoluteTimeout.Size = New System.Drawing.Size(90, 20)
        Me.txtAbsoluteTimeout.TabIndex = 7
        '
        'lblAbsoluteTimeout
        '
        Me.lblAbsoluteTimeout.AutoSize = True
        Me.lblAbsoluteTimeout.Location = New System.Drawing.Point(16, 111)
        Me.lblAbsoluteTimeout.Name = "lblAbsoluteTimeout"
        Me.lblAbsoluteTimeout.Size = New System.Drawing.Size(123, 13)
        Me.lblAbsoluteTimeout.TabIndex = 28
        Me.lblAbsoluteTimeout.Text = "Absolute Timeout (secs):"
        '
        'lblIFMode
        '
        Me.lblIFMode.AutoSize = True
        Me.lblIFMode.Location = New System.Drawing.Point(16, 84)
        Me.lblIFMode.Name = "lblIFMode"
        Me.lblIFMode.Size = New System.Drawing.Size(73, 13)
        Me.lblIFMode.TabIndex = 27
        Me.lblIFMode.Text = "Paging Mode:"
        '
        'cboIFMode
        '
        Me.cboIFMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboIFMode.Location = New System.Drawing.Point(217, 80)
        Me.cboIFMode.Name = "cboIFMode"
        Me.cboIFMode.Size = New System.Drawing.Size(355, 21)
        Me.cboIFMode.TabIndex = 6
        '
        'PanelStoreForward
        '
        Me.PanelStoreForward.Controls.Add(Me.lblForwardRepeat)
        Me.PanelStoreForward.Controls.Add(Me.cboForwardRepeat)
        Me.PanelStoreForward.Controls.Add(Me.cboInterPageDelay)
        Me.PanelStoreForward.Controls.Add(Me.lblInterPageDelay)
        Me.PanelStoreForward.Controls.Add(Me.lblPotsPriority)
        Me.PanelStoreForward.Controls.Add(Me.cboPotsPriority)
        Me.PanelStoreForward.Controls.Add(Me.PanelDTMF)
        Me.PanelStoreForward.Location = New System.Drawing.Point(6, 463)
        Me.PanelStoreForward.Name = "PanelStoreForward"
        Me.PanelStoreForward.Size = New System.Drawing.Size(575, 172)
        Me.PanelStoreForward.TabIndex = 22
        '
        'lblForwardRepeat
        '
        Me.lblForwardRepeat.AutoSize = True
        Me.lblForwardRepeat.Location = New System.Drawing.Point(10, 10)
        Me.lblForwardRepeat.Name = "lblForwardRepeat"
        Me.lblForwardRepeat.Size = New System.Drawing.Size(107, 13)
        Me.lblForwardRepeat.TabIndex = 3
        Me.lblForwardRepeat.Text = "Page Replay Control:"
        '
        'cboForwardRepeat
        '
        Me.cboForwardRepeat.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboForwardRepeat.Location = New System.Drawing.Point(211, 7)
        Me.cboForwardRepeat.Name = "cboForwardRepeat"
        Me.cboForwardRepeat.Size = New System.Drawing.Size(355, 21)
        Me.cboForwardRepeat.TabIndex = 0
        '
        'cboInterPageDelay
        '
        Me.cboInterPageDelay.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboInterPageDelay.Location = New System.Drawing.Point(211, 34)
        Me.cboInterPageDelay.Name = "cboInterPageDelay"
        Me.cboInterPageDelay.Size = New System.Drawing.Size(355, 21)
        Me.cboInterPageDelay.TabIndex = 1
        '
        'lblInterPageDelay
        '
        Me.lblInterPageDelay.AutoSize = True
        Me.lblInterPageDelay.Location = New System.Drawing.Point(10, 37)
        Me.lblInterPageDelay.Name = "lblInterPageDelay"
        Me.lblInterPageDelay.Size = New System.Drawing.Size(124, 13)
        Me.lblInterPageDelay.TabIndex = 4
        Me.lblInterPageDelay.Text = "Inter-Page Timing (secs):"
        '
        'lblPotsPriority
        '
        Me.lblPotsPriority.AutoSize = True
        Me.lblPotsPriority.Location = New System.Drawing.Point(10, 64)
        Me.lblPotsPriority.Name = "lblPotsPriority"
        Me.lblPotsPriority.Size = New System.Drawing.Size(138, 13)
        Me.lblPotsPriority.TabIndex = 5
        Me.lblPotsPriority.Text = "FXS / FXO Channel Priority:"
        '
        'cboPotsPriority
        '
        Me.cboPotsPriority.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboPotsPriority.Location = New System.Drawing.Point(211, 61)
        Me.cboPotsPriority.Name = "cboPotsPriority"
        Me.cboPotsPriority.Size = New System.Drawing.Size(355, 21)
        Me.cboPotsPriority.TabIndex = 2
        '
        'PanelDTMF
        '
        Me.PanelDTMF.Controls.Add(Me.lblDelayAfterDTMF)
        Me.PanelDTMF.Controls.Add(Me.cboDTMFDigits)
        Me.PanelDTMF.Controls.Add(Me.chkDTMFSignaling)
        Me.PanelDTMF.Controls.Add(Me.cboDelayAfterDTMF)
        Me.PanelDTMF.Controls.Add(Me.lblDTMFDigits)
        Me.PanelDTMF.Location = New System.Drawing.Point(0, 84)
        Me.PanelDTMF.Name = "PanelDTMF"
        Me.PanelDTMF.Size = New System.Drawing.Size(575, 88)
        Me.PanelDTMF.TabIndex = 6
        '
        'lblDelayAfterDTMF
        '
        Me.lblDelayAfterDTMF.AutoSize = True
        Me.lblDelayAfterDTMF.Location = New System.Drawing.Point(10, 65)
        Me.lblDelayAfterDTMF.Name = "lblDelayAfterDTMF"
        Me.lblDelayAfterDTMF.Size = New System.Drawing.Size(126, 13)
        Me.lblDelayAfterDTMF.TabIndex = 4
        Me.lblDelayAfterDTMF.Text = "Delay After DTMF (secs):"
        '
        'cboDTMFDigits
        '
        Me.cboDTMFDigits.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDTMFDigits.Location = New System.Drawing.Point(211, 34)
        Me.cboDTMFDigits.Name = "cboDTMFDigits"
        Me.cboDTMFDigits.Size = New System.Drawing.Size(355, 21)
        Me.cboDTMFDigits.TabIndex = 1
        '
        'chkDTMFSignaling
        '
        Me.chkDTMFSignaling.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkDTMFSignaling.Location = New System.Drawing.Point(9, 4)
        Me.chkDTMFSignaling.Name = "chkDTMFSignaling"
        Me.chkDTMFSignaling.Size = New System.Drawing.Size(216, 24)
        Me.chkDTMFSignaling.TabIndex = 0
        Me.chkDTMFSignaling.Text = "Collect DTMF:"
        '
        'cboDelayAfterDTMF
        '
        Me.cboDelayAfterDTMF.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDelayAfterDTMF.Location = New System.Drawing.Point(211, 61)
        Me.cboDelayAfterDTMF.Name = "cboDelayAfterDTMF"
        Me.cboDelayAfterDTMF.Size = New System.Drawing.Size(355, 21)
        Me.cboDelayAfterDTMF.TabIndex = 2
        '
        'lblDTMFDigits
        '
        Me.lblDTMFDigits.AutoSize = True
        Me.lblDTMFDigits.Location = New System.Drawing.Point(10, 38)
        Me.lblDTMFDigits.Name = "lblDTMFDigits"
        Me.lblDTMFDigits.Size = New System.Drawing.Size(92, 13)
        Me.lblDTMFDigits.TabIndex = 3
        Me.lblDTMFDigits.Text = "Dial Code Length:"
        '
        'txtAlertVolume
        '
        Me.txtAlertVolume.Location = New System.Drawing.Point(482, 43)
        Me.txtAlertVolume.Name = "txtAlertVolume"
        Me.txtAlertVolume.ReadOnly = True
        Me.txtAlertVolume.Size = New System.Drawing.Size(90, 20)
        Me.txtAlertVolume.TabIndex = 5
        Me.txtAlertVolume.TabStop = False
        '
        'lblAlertVolume
        '
        Me.lblAlertVolume.AutoSize = True
        Me.lblAlertVolume.Location = New System.Drawing.Point(337, 47)
        Me.lblAlertVolume.Name = "lblAlertVolume"
        Me.lblAlertVolume.Size = New System.Drawing.Size(116, 13)
        Me.lblAlertVolume.TabIndex = 26
        Me.lblAlertVolume.Text = "Pre-Announce Volume:"
        '
        'txtMusicVolume
        '
        Me.txtMusicVolume.Location = New System.Drawing.Point(482, 17)
        Me.txtMusicVolume.Name = "txtMusicVolume"
        Me.txtMusicVolume.ReadOnly = True
        Me.txtMusicVolume.Size = New System.Drawing.Size(90, 20)
        Me.txtMusicVolume.TabIndex = 4
        Me.txtMusicVolume.TabStop = False
        '
        'lblMusicVolume
        '
        Me.lblMusicVolume.AutoSize = True
        Me.lblMusicVolume.Location = New System.Drawing.Point(337, 21)
        Me.lblMusicVolume.Name = "lblMusicVolume"
        Me.lblMusicVolume.Size = New System.Drawing.Size(76, 13)
        Me.lblMusicVolume.TabIndex = 25
        Me.lblMusicVolume.Text = "Music Volume:"
        '
        'txtPageSource
        '
        Me.txtPageSource.Location = New System.Drawing.Point(106, 17)
        Me.txtPageSource.Name = "txtPageSource"
        Me.txtPageSource.ReadOnly = True
        Me.txtPageSource.Size = New System.Drawing.Size(201, 20)
        Me.txtPageSource.TabIndex = 0
        Me.txtPageSource.TabStop = False
        '
        'txtPageDest
        '
        Me.txtPageDest.Location = New System.Drawing.Point(106, 43)
        Me.txtPageDest.Name = "txtPageDest"
        Me.txtPageDest.ReadOnly = True
        Me.txtPageDest.Size = New System.Drawing.Size(201, 20)
        Me.txtPageDest.TabIndex = 1
        Me.txtPageDest.TabStop = False
        '
        'cboPageSource
        '
        Me.cboPageSource.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboPageSource.Location = New System.Drawing.Point(106, 17)
        Me.cboPageSource.Name = "cboPageSource"
        Me.cboPageSource.Size = New System.Drawing.Size(201, 21)
        Me.cboPageSource.TabIndex = 2
        Me.cboPageSource.Visible = False
        '
        'cboPageDest
        '
        Me.cboPageDest.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboPageDest.Location = New System.Drawing.Point(106, 43)
        Me.cboPageDest.Name = "cboPageDest"
        Me.cboPageDest.Size = New System.Drawing.Size(201, 21)
        Me.cboPageDest.TabIndex = 3
        Me.cboPageDest.Visible = False
        '
        'PanelPageVolume
        '
        Me.PanelPageVolume.Controls.Add(Me.cboPageVolume)
        Me.PanelPageVolume.Controls.Add(Me.lblPageVolume)
        Me.PanelPageVolume.Location = New System.Drawing.Point(6, 244)
        Me.PanelPageVolume.Name = "PanelPageVolume"
        Me.PanelPageVolume.Size = New System.Drawing.Size(575, 30)
        Me.PanelPageVolume.TabIndex = 16
        '
        'cboPageVolume
        '
        Me.cboPageVolume.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboPageVolume.Location = New System.Drawing.Point(211, 3)
        Me.cboPageVolume.Name = "cboPageVolume"
        Me.cboPageVolume.Size = New System.Drawing.Size(355, 21)
        Me.cboPageVolume.TabIndex = 0
        '
        'lblPageVolume
        '
        Me.lblPageVolume.AutoSize = True
        Me.lblPageVolume.Location = New System.Drawing.Point(10, 7)
        Me.lblPageVolume.Name = "lblPageVolume"
        Me.lblPageVolume.Size = New System.Drawing.Size(73, 13)
        Me.lblPageVolume.TabIndex = 1
        Me.lblPageVolume.Text = "Page Volume:"
        '
        'PanelOutVolumes
        '
        Me.PanelOutVolumes.Controls.Add(Me.lblXmtValue)
        Me.PanelOutVolumes.Controls.Add(Me.tbRecVol)
        Me.PanelOutVolumes.Controls.Add(Me.lblRecValue)
        Me.PanelOutVolumes.Controls.Add(Me.lblXmtVol)
        Me.PanelOutVolumes.Controls.Add(Me.tbXmtVol)
        Me.PanelOutVolumes.Controls.Add(Me.lblRecVol)
        Me.PanelOutVolumes.Location = New System.Drawing.Point(6, 244)
        Me.PanelOutVolumes.Name = "PanelOutVolumes"
        Me.PanelOutVolumes.Size = New System.Drawing.Size(575, 68)
        Me.PanelOutVolumes.TabIndex = 17
        Me.PanelOutVolumes.Visible = False
        '
        'lblXmtValue
        '
        Me.lblXmtValue.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblXmtValue.Location = New System.Drawing.Point(502, 37)
        Me.lblXmtValue.Name = "lblXmtValue"
        Me.lblXmtValue.Size = New System.Drawing.Size(64, 20)
        Me.lblXmtValue.TabIndex = 3
        Me.lblXmtValue.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'tbRecVol
        '
        Me.tbRecVol.AutoSize = False
        Me.tbRecVol.Location = New System.Drawing.Point(211, 5)
        Me.tbRecVol.Maximum = 28
        Me.tbRecVol.Minimum = -48
        Me.tbRecVol.Name = "tbRecVol"
        Me.tbRecVol.Size = New System.Drawing.Size(285, 26)
        Me.tbRecVol.TabIndex = 0
        Me.tbRecVol.TickStyle = System.Windows.Forms.TickStyle.None
        '
        'lblRecValue
        '
        Me.lblRecValue.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblRecValue.Location = New System.Drawing.Point(502, 5)
        Me.lblRecValue.Name = "lblRecValue"
        Me.lblRecValue.Size = New System.Drawing.Size(64, 20)
        Me.lblRecValue.TabIndex = 2
        Me.lblRecValue.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblXmtVol
        '
        Me.lblXmtVol.AutoSize = True
        Me.lblXmtVol.Location = New System.Drawing.Point(10, 39)
        Me.lblXmtVol.Name = "lblXmtVol"
        Me.lblXmtVol.Size = New System.Drawing.Size(160, 13)
        Me.lblXmtVol.TabIndex = 5
        Me.lblXmtVol.Text = "TB Page Output Output Volume:"
        Me.lblXmtVol.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tbXmtVol
        '
        Me.tbXmtVol.AutoSize = False
        Me.tbXmtVol.Location = New System.Drawing.Point(211, 37)
        Me.tbXmtVol.Maximum = 28
        Me.tbXmtVol.Minimum = -48
        Me.tbXmtVol.Name = "tbXmtVol"
        Me.tbXmtVol.Size = New System.Drawing.Size(285, 26)
        Me.tbXmtVol.TabIndex = 1
        Me.tbXmtVol.TickStyle = System.Windows.Forms.TickStyle.None
        '
        'lblRecVol
        '
        Me.lblRecVol.AutoSize = True
        Me.lblRecVol.Location = New System.Drawing.Point(10, 7)
        Me.lblRecVol.Name = "lblRecVol"
        Me.lblRecVol.Size = New System.Drawing.Size(152, 13)
        Me.lblRecVol.TabIndex = 4
        Me.lblRecVol.Text = "TB Page Output Input Volume:"
        Me.lblRecVol.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PanelButtons
        '
        Me.PanelButtons.Controls.Add(Me.cmdApply)
        Me.PanelButtons.Controls.Add(Me.cmdCancel)
        Me.PanelButtons.Controls.Add(Me.cmdDefaults)
        Me.PanelButtons.Location = New System.Drawing.Point(8, 660)
        Me.PanelButtons.Name = "PanelButtons"
        Me.PanelButtons.Size = New System.Drawing.Size(604, 33)
        Me.PanelButtons.TabIndex = 1
        '
        'frmUPIProps
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(620, 696)
        Me.Controls.Add(Me.GroupBoxMain)
        Me.Controls.Add(Me.PanelButtons)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "frmUPIProps"
        Me.ShowInTaskbar = False
        Me.Text = "frmUPIProps"
        Me.GroupBoxMain.ResumeLayout(False)
        Me.GroupBoxMain.PerformLayout()
        Me.PanelOutOrig.ResumeLayout(False)
        Me.PanelOutOrig.PerformLayout()
        Me.PanelStoreForward.ResumeLayout(False)
        Me.PanelStoreForward.PerformLayout()
        Me.PanelDTMF.ResumeLayout(False)
        Me.PanelDTMF.PerformLayout()
        Me.PanelPageVolume.ResumeLayout(False)
        Me.PanelPageVolume.PerformLayout()
        Me.PanelOutVolumes.ResumeLayout(False)
        Me.PanelOutVolumes.PerformLayout()
        CType(Me.tbRecVol, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbXmtVol, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelButtons.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
	Friend WithEvents lblIFMode As System.Windows.Forms.Label
	Friend WithEvents cboIFMode As System.Windows.Forms.ComboBox
	Friend WithEvents txtAbsoluteTimeout As System.Windows.Forms.TextBox
	Friend WithEvents lblAbsoluteTimeout As System.Windows.Forms.Label
	Friend WithEvents txtSilenceTimeout As System.Windows.Forms.TextBox
	Friend WithEvents lblSilenceTimeout As System.Windows.Forms.Label
	Friend WithEvents txtPageSecCode As System.Windows.Forms.TextBox
	Friend WithEvents lblPageSecCode As System.Windows.Forms.Label
	Friend WithEvents txtPassCode As System.Windows.Forms.TextBox
    Friend WithEvents lblPassCode As System.Windows.Forms.Label
    Friend WithEvents lblPageVolume As System.Windows.Forms.Label
    Friend WithEvents cboPageVolume As System.Windows.Forms.ComboBox
	Friend WithEvents chkCustomPageSound As System.Windows.Forms.CheckBox
	Friend WithEvents lblStoreForward As System.Windows.Forms.Label
	Friend WithEvents cboStoreForward As System.Windows.Forms.ComboBox
	Friend WithEvents lblForwardRepeat As System.Windows.Forms.Label
	Friend WithEvents cboForwardRepeat As System.Windows.Forms.ComboBox
	Friend WithEvents chkPrePageAlertTone As System.Windows.Forms.CheckBox
	Friend WithEvents lblInterPageDelay As System.Windows.Forms.Label
	Friend WithEvents cboInterPageDelay As System.Windows.Forms.ComboBox
	Friend WithEvents lblPotsPriority As System.Windows.Forms.Label
	Friend WithEvents cboPotsPriority As System.Windows.Forms.ComboBox
	Friend WithEvents chkDTMFSignaling As System.Windows.Forms.CheckBox
	Friend WithEvents lblDelayAfterDTMF As System.Windows.Forms.Label
	Friend WithEvents cboDelayAfterDTMF As System.Windows.Forms.ComboBox
	Friend WithEvents lblDTMFDigits As System.Windows.Forms.Label
    Friend WithEvents cboDTMFDigits As System.Windows.Forms.ComboBox
	Friend WithEvents PanelStoreForward As System.Windows.Forms.Panel
    Friend WithEvents PanelDTMF As System.Windows.Forms.Panel
	Friend WithEvents cmdUpload As System.Windows.Forms.Button
	Friend WithEvents txtAlertVolume As System.Windows.Forms.TextBox
	Friend WithEvents lblAlertVolume As System.Windows.Forms.Label
    Friend WithEvents txtMusicVolume As System.Windows.Forms.TextBox
    Friend WithEvents lblMusicVolume As System.Windows.Forms.Label
    Friend WithEvents txtPageDest As System.Windows.Forms.TextBox
    Friend WithEvents lblPageDest As System.Windows.Forms.Label
    Friend WithEvents txtPageSource As System.Windows.Forms.TextBox
    Friend WithEvents lblPageSource As System.Windows.Forms.Label
	Friend WithEvents PanelButtons As System.Windows.Forms.Panel
	Friend WithEvents Line1 As System.Windows.Forms.Label
	Friend WithEvents chkFXOOutCIDWait As System.Windows.Forms.CheckBox
	Friend WithEvents PanelOutOrig As System.Windows.Forms.Panel
	Friend WithEvents lblFXOAutoDest As System.Windows.Forms.Label
	Friend WithEvents cboFXSRPDest As System.Windows.Forms.ComboBox
	Friend WithEvents cboFXSRingTimeout As System.Windows.Forms.ComboBox
	Friend WithEvents lblRPDest As System.Windows.Forms.Label
	Friend WithEvents lblFXSRingTimeout As System.Windows.Forms.Label
	Friend WithEvents txtFXOAutoDest As System.Windows.Forms.TextBox
	Friend WithEvents cboFXORPDest As System.Windows.Forms.ComboBox
	Friend WithEvents txtFXOOutHookDelay As System.Windows.Forms.TextBox
	Friend WithEvents lblFXOOutHookDelay As System.Windows.Forms.Label
	Friend WithEvents lblDialToneType As System.Windows.Forms.Label
	Friend WithEvents cboDialToneType As System.Windows.Forms.ComboBox
	Friend WithEvents PanelOutVolumes As System.Windows.Forms.Panel
	Friend WithEvents lblXmtValue As System.Windows.Forms.Label
	Friend WithEvents tbRecVol As System.Windows.Forms.TrackBar
	Friend WithEvents lblRecValue As System.Windows.Forms.Label
	Friend WithEvents lblXmtVol As System.Windows.Forms.Label
	Friend WithEvents tbXmtVol As System.Windows.Forms.TrackBar
	Friend WithEvents lblRecVol As System.Windows.Forms.Label
	Friend WithEvents PanelPageVolume As System.Windows.Forms.Panel
    Friend WithEvents cboPageSource As System.Windows.Forms.ComboBox
    Friend WithEvents cboPageDest As System.Windows.Forms.ComboBox
    Friend WithEvents txtAutoDTMF As System.Windows.Forms.TextBox
    Friend WithEvents lblAutoDTMF As System.Windows.Forms.Label
#End Region
End Class
