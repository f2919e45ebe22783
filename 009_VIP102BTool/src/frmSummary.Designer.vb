Partial Class frmSummary
	Inherits System.Windows.Forms.Form

	'Form overrides dispose to clean up the component list.
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing AndAlso components IsNot Nothing Then
			components.Dispose()
		End If
		MyBase.Dispose(disposing)
	End Sub

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Me.GroupBoxProps = New System.Windows.Forms.GroupBox
		Me.cmdProtocols = New System.Windows.Forms.Button
		Me.cmdFeatureDefs = New System.Windows.Forms.Button
		Me.lblVersionInfo = New System.Windows.Forms.Label
		Me.txtTimeRev = New System.Windows.Forms.TextBox
		Me.lblTimeRev = New System.Windows.Forms.Label
		Me.cmdTrouble = New System.Windows.Forms.Button
		Me.cmdSecure = New wyDay.Controls.SplitButton
		Me.cms1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
		Me.mnuStandard = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuSecure = New System.Windows.Forms.ToolStripMenuItem
		Me.txtPlatformRev = New System.Windows.Forms.TextBox
		Me.lblPlatformRev = New System.Windows.Forms.Label
		Me.LinkStatus = New System.Windows.Forms.LinkLabel
		Me.txtReplaceRev = New System.Windows.Forms.TextBox
		Me.lblReplaceRev = New System.Windows.Forms.Label
		Me.txtStartupRev = New System.Windows.Forms.TextBox
		Me.lblStartupRev = New System.Windows.Forms.Label
		Me.txtSoftwareRev = New System.Windows.Forms.TextBox
		Me.lblSoftwareRev = New System.Windows.Forms.Label
		Me.txtMacNum = New System.Windows.Forms.TextBox
		Me.lblMacNum = New System.Windows.Forms.Label
		Me.LinkConfigure = New System.Windows.Forms.LinkLabel
		Me.txtChannels = New System.Windows.Forms.TextBox
		Me.txtBoxType = New System.Windows.Forms.TextBox
		Me.txtIP = New System.Windows.Forms.TextBox
		Me.txtName = New System.Windows.Forms.TextBox
		Me.lblChannels = New System.Windows.Forms.Label
		Me.lblBoxType = New System.Windows.Forms.Label
		Me.lblIP = New System.Windows.Forms.Label
		Me.lblName = New System.Windows.Forms.Label
		Me.cboDataSource = New System.Windows.Forms.ComboBox
		Me.lblDataSource = New System.Windows.Forms.Label
		Me.lblFailover = New System.Windows.Forms.Label
		Me.txtFailover = New System.Windows.Forms.TextBox
		Me.txtVersionInfo = New System.Windows.Forms.TextBox
		Me.cmdCpuInfo = New System.Windows.Forms.Button
		Me.lblMsg = New System.Windows.Forms.Label
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
		Me.GroupBoxProps.SuspendLayout()
		Me.cms1.SuspendLayout()
		Me.SuspendLayout()
		'
		'GroupBoxProps
		'
		Me.GroupBoxProps.Controls.Add(Me.cmdProtocols)
		Me.GroupBoxProps.Controls.Add(Me.cmdFeatureDefs)
		Me.GroupBoxProps.Controls.Add(Me.lblVersionInfo)
		Me.GroupBoxProps.Controls.Add(Me.txtTimeRev)
		Me.GroupBoxProps.Controls.Add(Me.lblTimeRev)
		Me.GroupBoxProps.Controls.Add(Me.cmdTrouble)
		Me.GroupBoxProps.Controls.Add(Me.cmdSecure)
		Me.GroupBoxProps.Controls.Add(Me.txtPlatformRev)
		Me.GroupBoxProps.Controls.Add(Me.lblPlatformRev)
		Me.GroupBoxProps.Controls.Add(Me.LinkStatus)
		Me.GroupBoxProps.Controls.Add(Me.txtReplaceRev)
		Me.GroupBoxProps.Controls.Add(Me.lblReplaceRev)
		Me.GroupBoxProps.Controls.Add(Me.txtStartupRev)
		Me.GroupBoxProps.Controls.Add(Me.lblStartupRev)
		Me.GroupBoxProps.Controls.Add(Me.txtSoftwareRev)
		Me.GroupBoxProps.Controls.Add(Me.lblSoftwareRev)
		Me.GroupBoxProps.Controls.Add(Me.txtMacNum)
		Me.GroupBoxProps.Controls.Add(Me.lblMacNum)
		Me.GroupBoxProps.Controls.Add(Me.LinkConfigure)
		Me.GroupBoxProps.Controls.Add(Me.txtChannels)
		Me.GroupBoxProps.Controls.Add(Me.txtBoxType)
		Me.GroupBoxProps.Controls.Add(Me.txtIP)
		Me.GroupBoxProps.Controls.Add(Me.txtName)
		Me.GroupBoxProps.Controls.Add(Me.lblChannels)
		Me.GroupBoxProps.Controls.Add(Me.lblBoxType)
		Me.GroupBoxProps.Controls.Add(Me.lblIP)
		Me.GroupBoxProps.Controls.Add(Me.lblName)
		Me.GroupBoxProps.Controls.Add(Me.cboDataSource)
		Me.GroupBoxProps.Controls.Add(Me.lblDataSource)
		Me.GroupBoxProps.Controls.Add(Me.lblFailover)
		Me.GroupBoxProps.Controls.Add(Me.txtFailover)
		Me.GroupBoxProps.Controls.Add(Me.txtVersionInfo)
		Me.GroupBoxProps.Controls.Add(Me.cmdCpuInfo)
		Me.GroupBoxProps.Location = New System.Drawing.Point(17, 16)
		Me.GroupBoxProps.Name = "GroupBoxProps"
		Me.GroupBoxProps.Size = New System.Drawing.Size(545, 449)
		Me.GroupBoxProps.TabIndex = 0
		Me.GroupBoxProps.TabStop = False
		'
		'cmdProtocols
		'
		Me.cmdProtocols.Image = My.Resources.Resources.ShieldGraySmall
		Me.cmdProtocols.Location = New System.Drawing.Point(504, 17)
		Me.cmdProtocols.Name = "cmdProtocols"
		Me.cmdProtocols.Size = New System.Drawing.Size(30, 30)
		Me.cmdProtocols.TabIndex = 2
		'
		'cmdFeatureDefs
		'
		Me.cmdFeatureDefs.Image = My.Resources.Resources.WarningSmall
		Me.cmdFeatureDefs.Location = New System.Drawing.Point(506, 177)
		Me.cmdFeatureDefs.Name = "cmdFeatureDefs"
		Me.cmdFeatureDefs.Size = New System.Drawing.Size(28, 28)
		Me.cmdFeatureDefs.TabIndex = 9
		Me.ToolTip1.SetToolTip(Me.cmdFeatureDefs, "Unrecognized Features")
		Me.cmdFeatureDefs.Visible = False
		'
		'lblVersionInfo
		'
		Me.lblVersionInfo.Location = New System.Drawing.Point(17, 338)
		Me.lblVersionInfo.Name = "lblVersionInfo"
		Me.lblVersionInfo.Size = New System.Drawing.Size(137, 16)
		Me.lblVersionInfo.TabIndex = 32
		Me.lblVersionInfo.Text = "Version Details:"
		Me.lblVersionInfo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		Me.lblVersionInfo.Visible = False
		'
		'txtTimeRev
		'
		Me.txtTimeRev.BackColor = System.Drawing.SystemColors.Control
		Me.txtTimeRev.Location = New System.Drawing.Point(160, 259)
		Me.txtTimeRev.Name = "txtTimeRev"
		Me.txtTimeRev.ReadOnly = True
		Me.txtTimeRev.Size = New System.Drawing.Size(374, 20)
		Me.txtTimeRev.TabIndex = 12
		Me.txtTimeRev.Visible = False
		'
		'lblTimeRev
		'
		Me.lblTimeRev.Location = New System.Drawing.Point(16, 261)
		Me.lblTimeRev.Name = "lblTimeRev"
		Me.lblTimeRev.Size = New System.Drawing.Size(137, 16)
		Me.lblTimeRev.TabIndex = 29
		Me.lblTimeRev.Text = "Time Control Rev:"
		Me.lblTimeRev.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		Me.lblTimeRev.Visible = False
		'
		'cmdTrouble
		'
		Me.cmdTrouble.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me.cmdTrouble.Location = New System.Drawing.Point(19, 412)
		Me.cmdTrouble.Name = "cmdTrouble"
		Me.cmdTrouble.Size = New System.Drawing.Size(100, 23)
		Me.cmdTrouble.TabIndex = 16
		Me.cmdTrouble.Text = "Troubleshoot"
		Me.cmdTrouble.Visible = False
		'
		'cmdSecure
		'
		Me.cmdSecure.AutoSize = True
		Me.cmdSecure.ContextMenuStrip = Me.cms1
		Me.cmdSecure.Image = My.Resources.Resources.LockGraySmall
		Me.cmdSecure.Location = New System.Drawing.Point(442, 17)
		Me.cmdSecure.Name = "cmdSecure"
		Me.cmdSecure.Size = New System.Drawing.Size(57, 30)
		Me.cmdSecure.SplitMenuStrip = Me.cms1
		Me.cmdSecure.TabIndex = 1
		Me.cmdSecure.UseVisualStyleBackColor = False
		'
		'cms1
		'
		Me.cms1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuStandard, Me.mnuSecure})
		Me.cms1.Name = "cms1"
		Me.cms1.ShowCheckMargin = True
		Me.cms1.Size = New System.Drawing.Size(239, 48)
		'
		'mnuStandard
		'
		Me.mnuStandard.Image = My.Resources.Resources.LockGraySmall
		Me.mnuStandard.Name = "mnuStandard"
		Me.mnuStandard.Size = New System.Drawing.Size(238, 22)
		Me.mnuStandard.Text = "Standard Communications"
		'
		'mnuSecure
		'
		Me.mnuSecure.Image = My.Resources.Resources.LockClosedSmall
		Me.mnuSecure.Name = "mnuSecure"
		Me.mnuSecure.Size = New System.Drawing.Size(238, 22)
		Me.mnuSecure.Text = "Secure Communications"
		'
		'txtPlatformRev
		'
		Me.txtPlatformRev.BackColor = System.Drawing.SystemColors.Control
		Me.txtPlatformRev.Location = New System.Drawing.Point(160, 233)
		Me.txtPlatformRev.Name = "txtPlatformRev"
		Me.txtPlatformRev.ReadOnly = True
		Me.txtPlatformRev.Size = New System.Drawing.Size(374, 20)
		Me.txtPlatformRev.TabIndex = 11
		Me.txtPlatformRev.Visible = False
		'
		'lblPlatformRev
		'
		Me.lblPlatformRev.Location = New System.Drawing.Point(16, 235)
		Me.lblPlatformRev.Name = "lblPlatformRev"
		Me.lblPlatformRev.Size = New System.Drawing.Size(137, 16)
		Me.lblPlatformRev.TabIndex = 28
		Me.lblPlatformRev.Text = "Platform Rev:"
		Me.lblPlatformRev.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		Me.lblPlatformRev.Visible = False
		'
		'LinkStatus
		'
		Me.LinkStatus.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me.LinkStatus.Location = New System.Drawing.Point(160, 419)
		Me.LinkStatus.Name = "LinkStatus"
		Me.LinkStatus.Size = New System.Drawing.Size(156, 16)
		Me.LinkStatus.TabIndex = 18
		Me.LinkStatus.TabStop = True
		Me.LinkStatus.Text = "Device Status"
		Me.LinkStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		Me.LinkStatus.Visible = False
		'
		'txtReplaceRev
		'
		Me.txtReplaceRev.BackColor = System.Drawing.SystemColors.Control
		Me.txtReplaceRev.Location = New System.Drawing.Point(160, 311)
		Me.txtReplaceRev.Name = "txtReplaceRev"
		Me.txtReplaceRev.ReadOnly = True
		Me.txtReplaceRev.Size = New System.Drawing.Size(374, 20)
		Me.txtReplaceRev.TabIndex = 14
		Me.txtReplaceRev.Visible = False
		'
		'lblReplaceRev
		'
		Me.lblReplaceRev.Location = New System.Drawing.Point(16, 313)
		Me.lblReplaceRev.Name = "lblReplaceRev"
		Me.lblReplaceRev.Size = New System.Drawing.Size(137, 16)
		Me.lblReplaceRev.TabIndex = 31
		Me.lblReplaceRev.Text = "Device Software Rev:"
		Me.lblReplaceRev.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		Me.lblReplaceRev.Visible = False
		'
		'txtStartupRev
		'
		Me.txtStartupRev.BackColor = System.Drawing.SystemColors.Control
		Me.txtStartupRev.Location = New System.Drawing.Point(160, 207)
		Me.txtStartupRev.Name = "txtStartupRev"
		Me.txtStartupRev.ReadOnly = True
		Me.txtStartupRev.Size = New System.Drawing.Size(374, 20)
		Me.txtStartupRev.TabIndex = 10
		'
		'lblStartupRev
		'
		Me.lblStartupRev.Location = New System.Drawing.Point(16, 209)
		Me.lblStartupRev.Name = "lblStartupRev"
		Me.lblStartupRev.Size = New System.Drawing.Size(137, 16)
		Me.lblStartupRev.TabIndex = 27
		Me.lblStartupRev.Text = "Startup Rev:"
		Me.lblStartupRev.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'txtSoftwareRev
		'
		Me.txtSoftwareRev.BackColor = System.Drawing.SystemColors.Control
		Me.txtSoftwareRev.Location = New System.Drawing.Point(160, 181)
		Me.txtSoftwareRev.Name = "txtSoftwareRev"
		Me.txtSoftwareRev.ReadOnly = True
		Me.txtSoftwareRev.Size = New System.Drawing.Size(341, 20)
		Me.txtSoftwareRev.TabIndex = 8
		'
		'lblSoftwareRev
		'
		Me.lblSoftwareRev.Location = New System.Drawing.Point(16, 183)
		Me.lblSoftwareRev.Name = "lblSoftwareRev"
		Me.lblSoftwareRev.Size = New System.Drawing.Size(137, 16)
		Me.lblSoftwareRev.TabIndex = 26
		Me.lblSoftwareRev.Text = "Software Rev:"
		Me.lblSoftwareRev.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'txtMacNum
		'
		Me.txtMacNum.BackColor = System.Drawing.SystemColors.Control
		Me.txtMacNum.Location = New System.Drawing.Point(160, 50)
		Me.txtMacNum.Name = "txtMacNum"
		Me.txtMacNum.ReadOnly = True
		Me.txtMacNum.Size = New System.Drawing.Size(374, 20)
		Me.txtMacNum.TabIndex = 3
		'
		'lblMacNum
		'
		Me.lblMacNum.Location = New System.Drawing.Point(16, 52)
		Me.lblMacNum.Name = "lblMacNum"
		Me.lblMacNum.Size = New System.Drawing.Size(137, 16)
		Me.lblMacNum.TabIndex = 21
		Me.lblMacNum.Text = "MAC Address:"
		Me.lblMacNum.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'LinkConfigure
		'
		Me.LinkConfigure.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me.LinkConfigure.Location = New System.Drawing.Point(376, 419)
		Me.LinkConfigure.Name = "LinkConfigure"
		Me.LinkConfigure.Size = New System.Drawing.Size(158, 16)
		Me.LinkConfigure.TabIndex = 19
		Me.LinkConfigure.TabStop = True
		Me.LinkConfigure.Text = "Access Web Interface"
		Me.LinkConfigure.TextAlign = System.Drawing.ContentAlignment.MiddleRight
		Me.LinkConfigure.Visible = False
		'
		'txtChannels
		'
		Me.txtChannels.BackColor = System.Drawing.SystemColors.Control
		Me.txtChannels.Location = New System.Drawing.Point(160, 128)
		Me.txtChannels.Name = "txtChannels"
		Me.txtChannels.ReadOnly = True
		Me.txtChannels.Size = New System.Drawing.Size(374, 20)
		Me.txtChannels.TabIndex = 6
		'
		'txtBoxType
		'
		Me.txtBoxType.BackColor = System.Drawing.SystemColors.Control
		Me.txtBoxType.Location = New System.Drawing.Point(160, 102)
		Me.txtBoxType.Name = "txtBoxType"
		Me.txtBoxType.ReadOnly = True
		Me.txtBoxType.Size = New System.Drawing.Size(374, 20)
		Me.txtBoxType.TabIndex = 5
		'
		'txtIP
		'
		Me.txtIP.BackColor = System.Drawing.SystemColors.Control
		Me.txtIP.Location = New System.Drawing.Point(160, 76)
		Me.txtIP.Name = "txtIP"
		Me.txtIP.ReadOnly = True
		Me.txtIP.Size = New System.Drawing.Size(374, 20)
		Me.txtIP.TabIndex = 4
		'
		'txtName
		'
		Me.txtName.BackColor = System.Drawing.SystemColors.Control
		Me.txtName.Location = New System.Drawing.Point(160, 24)
		Me.txtName.Name = "txtName"
		Me.txtName.ReadOnly = True
		Me.txtName.Size = New System.Drawing.Size(277, 20)
		Me.txtName.TabIndex = 0
		'
		'lblChannels
		'
		Me.lblChannels.Location = New System.Drawing.Point(16, 130)
		Me.lblChannels.Name = "lblChannels"
		Me.lblChannels.Size = New System.Drawing.Size(137, 16)
		Me.lblChannels.TabIndex = 24
		Me.lblChannels.Text = "Channels:"
		Me.lblChannels.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'lblBoxType
		'
		Me.lblBoxType.Location = New System.Drawing.Point(16, 104)
		Me.lblBoxType.Name = "lblBoxType"
		Me.lblBoxType.Size = New System.Drawing.Size(137, 16)
		Me.lblBoxType.TabIndex = 23
		Me.lblBoxType.Text = "Device Type:"
		Me.lblBoxType.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'lblIP
		'
		Me.lblIP.Location = New System.Drawing.Point(16, 78)
		Me.lblIP.Name = "lblIP"
		Me.lblIP.Size = New System.Drawing.Size(137, 16)
		Me.lblIP.TabIndex = 22
		Me.lblIP.Text = "IP Address:"
		Me.lblIP.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'lblName
		'
		Me.lblName.Location = New System.Drawing.Point(16, 26)
		Me.lblName.Name = "lblName"
		Me.lblName.Size = New System.Drawing.Size(137, 16)
		Me.lblName.TabIndex = 20
		Me.lblName.Text = "Name:"
		Me.lblName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'cboDataSource
		'
		Me.cboDataSource.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cboDataSource.FormattingEnabled = True
		Me.cboDataSource.Location = New System.Drawing.Point(160, 154)
		Me.cboDataSource.Name = "cboDataSource"
		Me.cboDataSource.Size = New System.Drawing.Size(374, 21)
		Me.cboDataSource.TabIndex = 7
		Me.cboDataSource.Visible = False
		'
		'lblDataSource
		'
		Me.lblDataSource.Location = New System.Drawing.Point(16, 156)
		Me.lblDataSource.Name = "lblDataSource"
		Me.lblDataSource.Size = New System.Drawing.Size(137, 16)
		Me.lblDataSource.TabIndex = 25
		Me.lblDataSource.Text = "Scan Data Source:"
		Me.lblDataSource.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		Me.lblDataSource.Visible = False
		'
		'lblFailover
		'
		Me.lblFailover.Location = New System.Drawing.Point(16, 287)
		Me.lblFailover.Name = "lblFailover"
		Me.lblFailover.Size = New System.Drawing.Size(137, 16)
		Me.lblFailover.TabIndex = 30
		Me.lblFailover.Text = "Failover System:"
		Me.lblFailover.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		Me.lblFailover.Visible = False
		'
		'txtFailover
		'
		Me.txtFailover.BackColor = System.Drawing.SystemColors.Control
		Me.txtFailover.Location = New System.Drawing.Point(160, 285)
		Me.txtFailover.Name = "txtFailover"
		Me.txtFailover.ReadOnly = True
		Me.txtFailover.Size = New System.Drawing.Size(374, 20)
		Me.txtFailover.TabIndex = 13
		Me.txtFailover.Visible = False
		'
		'txtVersionInfo
		'
		Me.txtVersionInfo.BackColor = System.Drawing.SystemColors.Control
		Me.txtVersionInfo.Location = New System.Drawing.Point(160, 285)
		Me.txtVersionInfo.Multiline = True
		Me.txtVersionInfo.Name = "txtVersionInfo"
		Me.txtVersionInfo.ReadOnly = True
		Me.txtVersionInfo.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
		Me.txtVersionInfo.Size = New System.Drawing.Size(374, 123)
		Me.txtVersionInfo.TabIndex = 15
		Me.txtVersionInfo.Visible = False
		'
		'cmdCpuInfo
		'
		Me.cmdCpuInfo.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me.cmdCpuInfo.Location = New System.Drawing.Point(19, 412)
		Me.cmdCpuInfo.Name = "cmdCpuInfo"
		Me.cmdCpuInfo.Size = New System.Drawing.Size(100, 23)
		Me.cmdCpuInfo.TabIndex = 17
		Me.cmdCpuInfo.Text = "CPU Info"
		Me.cmdCpuInfo.Visible = False
		'
		'lblMsg
		'
		Me.lblMsg.AutoSize = True
		Me.lblMsg.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
		Me.lblMsg.Location = New System.Drawing.Point(17, 481)
		Me.lblMsg.MaximumSize = New System.Drawing.Size(545, 0)
		Me.lblMsg.MinimumSize = New System.Drawing.Size(545, 150)
		Me.lblMsg.Name = "lblMsg"
		Me.lblMsg.Padding = New System.Windows.Forms.Padding(15, 10, 15, 10)
		Me.lblMsg.Size = New System.Drawing.Size(545, 150)
		Me.lblMsg.TabIndex = 1
		Me.lblMsg.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		Me.lblMsg.Visible = False
		'
		'frmSummary
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(579, 644)
		Me.Controls.Add(Me.lblMsg)
		Me.Controls.Add(Me.GroupBoxProps)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
		Me.Name = "frmSummary"
		Me.ShowInTaskbar = False
		Me.Text = "frmSummary"
		Me.GroupBoxProps.ResumeLayout(False)
		Me.GroupBoxProps.PerformLayout()
		Me.cms1.ResumeLayout(False)
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
	Friend WithEvents GroupBoxProps As System.Windows.Forms.GroupBox
	Friend WithEvents txtSoftwareRev As System.Windows.Forms.TextBox
	Friend WithEvents lblSoftwareRev As System.Windows.Forms.Label
	Friend WithEvents txtMacNum As System.Windows.Forms.TextBox
	Friend WithEvents lblMacNum As System.Windows.Forms.Label
	Friend WithEvents LinkConfigure As System.Windows.Forms.LinkLabel
	Friend WithEvents txtChannels As System.Windows.Forms.TextBox
	Friend WithEvents txtBoxType As System.Windows.Forms.TextBox
	Friend WithEvents txtIP As System.Windows.Forms.TextBox
	Friend WithEvents txtName As System.Windows.Forms.TextBox
	Friend WithEvents lblChannels As System.Windows.Forms.Label
	Friend WithEvents lblBoxType As System.Windows.Forms.Label
	Friend WithEvents lblIP As System.Windows.Forms.Label
	Friend WithEvents lblName As System.Windows.Forms.Label
	Friend WithEvents lblMsg As System.Windows.Forms.Label
	Friend WithEvents txtStartupRev As System.Windows.Forms.TextBox
	Friend WithEvents txtReplaceRev As System.Windows.Forms.TextBox
	Friend WithEvents lblReplaceRev As System.Windows.Forms.Label
	Friend WithEvents LinkStatus As System.Windows.Forms.LinkLabel
	Friend WithEvents txtPlatformRev As System.Windows.Forms.TextBox
	Friend WithEvents lblPlatformRev As System.Windows.Forms.Label
	Friend WithEvents cboDataSource As System.Windows.Forms.ComboBox
	Friend WithEvents lblDataSource As System.Windows.Forms.Label
	Friend WithEvents txtFailover As System.Windows.Forms.TextBox
	Friend WithEvents lblFailover As System.Windows.Forms.Label
	Friend WithEvents cms1 As System.Windows.Forms.ContextMenuStrip
	Friend WithEvents mnuStandard As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents mnuSecure As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents cmdSecure As wyDay.Controls.SplitButton
	Friend WithEvents cmdTrouble As System.Windows.Forms.Button
	Friend WithEvents txtTimeRev As System.Windows.Forms.TextBox
	Friend WithEvents lblTimeRev As System.Windows.Forms.Label
	Friend WithEvents txtVersionInfo As System.Windows.Forms.TextBox
	Friend WithEvents lblVersionInfo As System.Windows.Forms.Label
	Friend WithEvents cmdFeatureDefs As System.Windows.Forms.Button
	Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
	Friend WithEvents cmdCpuInfo As System.Windows.Forms.Button
	Friend WithEvents cmdProtocols As System.Windows.Forms.Button
	Friend WithEvents lblStartupRev As System.Windows.Forms.Label
End Class
