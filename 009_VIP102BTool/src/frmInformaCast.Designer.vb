<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmInformaCast
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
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
    Friend WithEvents cmdDefaults As System.Windows.Forms.Button
    Friend WithEvents cmdApply As System.Windows.Forms.Button
    Friend WithEvents cmdCopy As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.cmdDefaults = New System.Windows.Forms.Button()
        Me.cmdApply = New System.Windows.Forms.Button()
        Me.cmdCopy = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.gbSettings = New System.Windows.Forms.GroupBox()
        Me.txtRtpTimeout = New System.Windows.Forms.TextBox()
        Me.chkConfigSIP = New System.Windows.Forms.CheckBox()
        Me.chkTime = New System.Windows.Forms.CheckBox()
        Me.chkEnabled = New System.Windows.Forms.CheckBox()
        Me.PanelManual = New System.Windows.Forms.Panel()
        Me.rbReg = New System.Windows.Forms.RadioButton()
        Me.rbConfig = New System.Windows.Forms.RadioButton()
        Me.rbSLP = New System.Windows.Forms.RadioButton()
        Me.PanelReg = New System.Windows.Forms.Panel()
        Me.PanelRegSettings = New System.Windows.Forms.Panel()
        Me.txtRegInt = New System.Windows.Forms.TextBox()
        Me.txtKeepAlive = New System.Windows.Forms.TextBox()
        Me.lblKeepAlive = New System.Windows.Forms.Label()
        Me.lblRegInt = New System.Windows.Forms.Label()
        Me.cmdAdd = New System.Windows.Forms.Button()
        Me.cmdDelete = New System.Windows.Forms.Button()
        Me.cmdMoveDown = New System.Windows.Forms.Button()
        Me.cmdMoveUp = New System.Windows.Forms.Button()
        Me.dg1 = New System.Windows.Forms.DataGridView()
        Me.colServer = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colPort = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colPrefix = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.PanelConfig = New System.Windows.Forms.Panel()
        Me.txtTftpSrvr = New System.Windows.Forms.TextBox()
        Me.lblSlpSrvr = New System.Windows.Forms.Label()
        Me.lblTftpSrvr = New System.Windows.Forms.Label()
        Me.txtSlpSrvr = New System.Windows.Forms.TextBox()
        Me.lblRtpTimeout = New System.Windows.Forms.Label()
        Me.cmdView = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdSign = New System.Windows.Forms.Button()
        Me.PanelButtons = New System.Windows.Forms.Panel()
        Me.rbDNSSrv = New System.Windows.Forms.RadioButton()
        Me.PanelDNSSrv = New System.Windows.Forms.Panel()
        Me.lblDNSRecord = New System.Windows.Forms.Label()
        Me.txtDNSPrimarySrvr = New System.Windows.Forms.TextBox()
        Me.lblDNSPrefix = New System.Windows.Forms.Label()
        Me.gbSettings.SuspendLayout()
        Me.PanelManual.SuspendLayout()
        Me.PanelReg.SuspendLayout()
        Me.PanelRegSettings.SuspendLayout()
        CType(Me.dg1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelConfig.SuspendLayout()
        Me.PanelButtons.SuspendLayout()
        Me.PanelDNSSrv.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdDefaults
        '
        Me.cmdDefaults.Location = New System.Drawing.Point(7, 6)
        Me.cmdDefaults.Name = "cmdDefaults"
        Me.cmdDefaults.Size = New System.Drawing.Size(78, 24)
        Me.cmdDefaults.TabIndex = 0
        Me.cmdDefaults.Text = "&Defaults"
        '
        'cmdApply
        '
        Me.cmdApply.Image = My.Resources.Resources.ApplySmall
        Me.cmdApply.Location = New System.Drawing.Point(437, 6)
        Me.cmdApply.Name = "cmdApply"
        Me.cmdApply.Size = New System.Drawing.Size(78, 24)
        Me.cmdApply.TabIndex = 4
        Me.cmdApply.Text = "&Apply"
        Me.cmdApply.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdApply.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        'cmdCopy
        '
        Me.cmdCopy.Location = New System.Drawing.Point(353, 6)
        Me.cmdCopy.Name = "cmdCopy"
        Me.cmdCopy.Size = New System.Drawing.Size(78, 24)
        Me.cmdCopy.TabIndex = 3
        Me.cmdCopy.Text = "C&opy"
        '
        'cmdCancel
        '
        Me.cmdCancel.Image = My.Resources.Resources.CancelSmall
        Me.cmdCancel.Location = New System.Drawing.Point(521, 6)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(78, 24)
        Me.cmdCancel.TabIndex = 5
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdCancel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        'gbSettings
        '
        Me.gbSettings.Controls.Add(Me.txtRtpTimeout)
        Me.gbSettings.Controls.Add(Me.chkConfigSIP)
        Me.gbSettings.Controls.Add(Me.chkTime)
        Me.gbSettings.Controls.Add(Me.chkEnabled)
        Me.gbSettings.Controls.Add(Me.PanelManual)
        Me.gbSettings.Controls.Add(Me.lblRtpTimeout)
        Me.gbSettings.Location = New System.Drawing.Point(16, 16)
        Me.gbSettings.Name = "gbSettings"
        Me.gbSettings.Size = New System.Drawing.Size(592, 664)
        Me.gbSettings.TabIndex = 0
        Me.gbSettings.TabStop = False
        '
        'txtRtpTimeout
        '
        Me.txtRtpTimeout.Location = New System.Drawing.Point(485, 41)
        Me.txtRtpTimeout.Name = "txtRtpTimeout"
        Me.txtRtpTimeout.Size = New System.Drawing.Size(90, 20)
        Me.txtRtpTimeout.TabIndex = 3
        Me.txtRtpTimeout.Visible = False
        '
        'chkConfigSIP
        '
        Me.chkConfigSIP.AutoSize = True
        Me.chkConfigSIP.Location = New System.Drawing.Point(37, 68)
        Me.chkConfigSIP.Name = "chkConfigSIP"
        Me.chkConfigSIP.Size = New System.Drawing.Size(207, 17)
        Me.chkConfigSIP.TabIndex = 2
        Me.chkConfigSIP.Text = "Configure SIP from InformaCast Server"
        Me.chkConfigSIP.Visible = False
        '
        'chkTime
        '
        Me.chkTime.AutoSize = True
        Me.chkTime.Location = New System.Drawing.Point(37, 43)
        Me.chkTime.Name = "chkTime"
        Me.chkTime.Size = New System.Drawing.Size(184, 17)
        Me.chkTime.TabIndex = 1
        Me.chkTime.Text = "Set Time from InformaCast Server"
        '
        'chkEnabled
        '
        Me.chkEnabled.AutoSize = True
        Me.chkEnabled.Location = New System.Drawing.Point(16, 18)
        Me.chkEnabled.Name = "chkEnabled"
        Me.chkEnabled.Size = New System.Drawing.Size(124, 17)
        Me.chkEnabled.TabIndex = 0
        Me.chkEnabled.Text = "InformaCast Enabled"
        '
        'PanelManual
        '
        Me.PanelManual.Controls.Add(Me.PanelDNSSrv)
        Me.PanelManual.Controls.Add(Me.rbDNSSrv)
        Me.PanelManual.Controls.Add(Me.rbReg)
        Me.PanelManual.Controls.Add(Me.rbConfig)
        Me.PanelManual.Controls.Add(Me.rbSLP)
        Me.PanelManual.Controls.Add(Me.PanelReg)
        Me.PanelManual.Controls.Add(Me.PanelConfig)
        Me.PanelManual.Location = New System.Drawing.Point(30, 92)
        Me.PanelManual.Name = "PanelManual"
        Me.PanelManual.Size = New System.Drawing.Size(556, 566)
        Me.PanelManual.TabIndex = 4
        Me.PanelManual.Visible = False
        '
        'rbReg
        '
        Me.rbReg.AutoSize = True
        Me.rbReg.Location = New System.Drawing.Point(7, 175)
        Me.rbReg.Name = "rbReg"
        Me.rbReg.Size = New System.Drawing.Size(120, 17)
        Me.rbReg.TabIndex = 5
        Me.rbReg.Text = "Registration Servers"
        '
        'rbConfig
        '
        Me.rbConfig.AutoSize = True
        Me.rbConfig.Location = New System.Drawing.Point(7, 90)
        Me.rbConfig.Name = "rbConfig"
        Me.rbConfig.Size = New System.Drawing.Size(140, 17)
        Me.rbConfig.TabIndex = 3
        Me.rbConfig.Text = "Configuration File Server"
        '
        'rbSLP
        '
        Me.rbSLP.AutoSize = True
        Me.rbSLP.Location = New System.Drawing.Point(7, 6)
        Me.rbSLP.Name = "rbSLP"
        Me.rbSLP.Size = New System.Drawing.Size(67, 17)
        Me.rbSLP.TabIndex = 0
        Me.rbSLP.Text = "Use SLP"
        '
        'PanelReg
        '
        Me.PanelReg.Controls.Add(Me.PanelRegSettings)
        Me.PanelReg.Controls.Add(Me.cmdAdd)
        Me.PanelReg.Controls.Add(Me.cmdDelete)
        Me.PanelReg.Controls.Add(Me.cmdMoveDown)
        Me.PanelReg.Controls.Add(Me.cmdMoveUp)
        Me.PanelReg.Controls.Add(Me.dg1)
        Me.PanelReg.Location = New System.Drawing.Point(17, 197)
        Me.PanelReg.Name = "PanelReg"
        Me.PanelReg.Size = New System.Drawing.Size(534, 365)
        Me.PanelReg.TabIndex = 6
        '
        'PanelRegSettings
        '
        Me.PanelRegSettings.Controls.Add(Me.txtRegInt)
        Me.PanelRegSettings.Controls.Add(Me.txtKeepAlive)
        Me.PanelRegSettings.Controls.Add(Me.lblKeepAlive)
        Me.PanelRegSettings.Controls.Add(Me.lblRegInt)
        Me.PanelRegSettings.Location = New System.Drawing.Point(10, 3)
        Me.PanelRegSettings.Name = "PanelRegSettings"
        Me.PanelRegSettings.Size = New System.Drawing.Size(390, 53)
        Me.PanelRegSettings.TabIndex = 0
        '
        'txtRegInt
        '
        Me.txtRegInt.Location = New System.Drawing.Point(174, 3)
        Me.txtRegInt.Name = "txtRegInt"
        Me.txtRegInt.Size = New System.Drawing.Size(133, 20)
        Me.txtRegInt.TabIndex = 0
        '
        'txtKeepAlive
        '
        Me.txtKeepAlive.Location = New System.Drawing.Point(174, 29)
        Me.txtKeepAlive.Name = "txtKeepAlive"
        Me.txtKeepAlive.Size = New System.Drawing.Size(133, 20)
        Me.txtKeepAlive.TabIndex = 1
        '
        'lblKeepAlive
        '
        Me.lblKeepAlive.AutoSize = True
        Me.lblKeepAlive.Location = New System.Drawing.Point(4, 33)
        Me.lblKeepAlive.Name = "lblKeepAlive"
        Me.lblKeepAlive.Size = New System.Drawing.Size(132, 13)
        Me.lblKeepAlive.TabIndex = 3
        Me.lblKeepAlive.Text = "Capture Keep Alive (secs):"
        '
        'lblRegInt
        '
        Me.lblRegInt.AutoSize = True
        Me.lblRegInt.Location = New System.Drawing.Point(4, 7)
        Me.lblRegInt.Name = "lblRegInt"
        Me.lblRegInt.Size = New System.Drawing.Size(135, 13)
        Me.lblRegInt.TabIndex = 2
        Me.lblRegInt.Text = "Registration Interval (secs):"
        '
        'cmdAdd
        '
        Me.cmdAdd.Image = My.Resources.Resources.GreenPlusSmall
        Me.cmdAdd.Location = New System.Drawing.Point(406, 30)
        Me.cmdAdd.Name = "cmdAdd"
        Me.cmdAdd.Size = New System.Drawing.Size(26, 26)
        Me.cmdAdd.TabIndex = 2
        Me.ToolTip1.SetToolTip(Me.cmdAdd, "Add")
        '
        'cmdDelete
        '
        Me.cmdDelete.Image = My.Resources.Resources.BlackXSmall
        Me.cmdDelete.Location = New System.Drawing.Point(438, 30)
        Me.cmdDelete.Name = "cmdDelete"
        Me.cmdDelete.Size = New System.Drawing.Size(26, 26)
        Me.cmdDelete.TabIndex = 3
        Me.ToolTip1.SetToolTip(Me.cmdDelete, "Delete")
        '
        'cmdMoveDown
        '
        Me.cmdMoveDown.Image = My.Resources.Resources.DownArrowSmall
        Me.cmdMoveDown.Location = New System.Drawing.Point(502, 30)
        Me.cmdMoveDown.Name = "cmdMoveDown"
        Me.cmdMoveDown.Size = New System.Drawing.Size(26, 26)
        Me.cmdMoveDown.TabIndex = 5
        Me.ToolTip1.SetToolTip(Me.cmdMoveDown, "Move Down")
        '
        'cmdMoveUp
        '
        Me.cmdMoveUp.Image = My.Resources.Resources.UpArrowSmall
        Me.cmdMoveUp.Location = New System.Drawing.Point(470, 30)
        Me.cmdMoveUp.Name = "cmdMoveUp"
        Me.cmdMoveUp.Size = New System.Drawing.Size(26, 26)
        Me.cmdMoveUp.TabIndex = 4
        Me.ToolTip1.SetToolTip(Me.cmdMoveUp, "Move Up")
        '
        'dg1
        '
        Me.dg1.AllowUserToAddRows = False
        Me.dg1.AllowUserToResizeRows = False
        Me.dg1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dg1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dg1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colServer, Me.colPort, Me.colPrefix})
        Me.dg1.EnableHeadersVisualStyles = False
        Me.dg1.Location = New System.Drawing.Point(10, 59)
        Me.dg1.MultiSelect = False
        Me.dg1.Name = "dg1"
        Me.dg1.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.dg1.Size = New System.Drawing.Size(518, 300)
        Me.dg1.TabIndex = 1
        '
        'colServer
        '
        Me.colServer.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colServer.HeaderText = "Server"
        Me.colServer.MaxInputLength = 255
        Me.colServer.Name = "colServer"
        Me.colServer.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'colPort
        '
        Me.colPort.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colPort.FillWeight = 60.0!
        Me.colPort.HeaderText = "Port"
        Me.colPort.MaxInputLength = 5
        Me.colPort.Name = "colPort"
        Me.colPort.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'colPrefix
        '
        Me.colPrefix.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colPrefix.FillWeight = 200.0!
        Me.colPrefix.HeaderText = "Prefix"
        Me.colPrefix.Name = "colPrefix"
        Me.colPrefix.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'PanelConfig
        '
        Me.PanelConfig.Controls.Add(Me.txtTftpSrvr)
        Me.PanelConfig.Controls.Add(Me.lblSlpSrvr)
        Me.PanelConfig.Controls.Add(Me.lblTftpSrvr)
        Me.PanelConfig.Controls.Add(Me.txtSlpSrvr)
        Me.PanelConfig.Location = New System.Drawing.Point(17, 112)
        Me.PanelConfig.Name = "PanelConfig"
        Me.PanelConfig.Size = New System.Drawing.Size(534, 55)
        Me.PanelConfig.TabIndex = 4
        '
        'txtTftpSrvr
        '
        Me.txtTftpSrvr.Location = New System.Drawing.Point(127, 31)
        Me.txtTftpSrvr.Name = "txtTftpSrvr"
        Me.txtTftpSrvr.Size = New System.Drawing.Size(401, 20)
        Me.txtTftpSrvr.TabIndex = 1
        '
        'lblSlpSrvr
        '
        Me.lblSlpSrvr.AutoSize = True
        Me.lblSlpSrvr.Location = New System.Drawing.Point(11, 9)
        Me.lblSlpSrvr.Name = "lblSlpSrvr"
        Me.lblSlpSrvr.Size = New System.Drawing.Size(66, 13)
        Me.lblSlpSrvr.TabIndex = 2
        Me.lblSlpSrvr.Text = "Server URL:"
        '
        'lblTftpSrvr
        '
        Me.lblTftpSrvr.AutoSize = True
        Me.lblTftpSrvr.Location = New System.Drawing.Point(11, 35)
        Me.lblTftpSrvr.Name = "lblTftpSrvr"
        Me.lblTftpSrvr.Size = New System.Drawing.Size(84, 13)
        Me.lblTftpSrvr.TabIndex = 3
        Me.lblTftpSrvr.Text = "TFTP Server IP:"
        '
        'txtSlpSrvr
        '
        Me.txtSlpSrvr.Location = New System.Drawing.Point(127, 5)
        Me.txtSlpSrvr.Name = "txtSlpSrvr"
        Me.txtSlpSrvr.Size = New System.Drawing.Size(401, 20)
        Me.txtSlpSrvr.TabIndex = 0
        '
        'lblRtpTimeout
        '
        Me.lblRtpTimeout.AutoSize = True
        Me.lblRtpTimeout.Location = New System.Drawing.Point(358, 45)
        Me.lblRtpTimeout.Name = "lblRtpTimeout"
        Me.lblRtpTimeout.Size = New System.Drawing.Size(104, 13)
        Me.lblRtpTimeout.TabIndex = 5
        Me.lblRtpTimeout.Text = "RTP Timeout (secs):"
        Me.lblRtpTimeout.Visible = False
        '
        'cmdView
        '
        Me.cmdView.Location = New System.Drawing.Point(91, 6)
        Me.cmdView.Name = "cmdView"
        Me.cmdView.Size = New System.Drawing.Size(112, 24)
        Me.cmdView.TabIndex = 1
        Me.cmdView.Text = "Active Settings"
        '
        'cmdSign
        '
        Me.cmdSign.Location = New System.Drawing.Point(209, 6)
        Me.cmdSign.Name = "cmdSign"
        Me.cmdSign.Size = New System.Drawing.Size(112, 24)
        Me.cmdSign.TabIndex = 2
        Me.cmdSign.Text = "Sign Settings"
        '
        'PanelButtons
        '
        Me.PanelButtons.Controls.Add(Me.cmdSign)
        Me.PanelButtons.Controls.Add(Me.cmdCancel)
        Me.PanelButtons.Controls.Add(Me.cmdView)
        Me.PanelButtons.Controls.Add(Me.cmdCopy)
        Me.PanelButtons.Controls.Add(Me.cmdDefaults)
        Me.PanelButtons.Controls.Add(Me.cmdApply)
        Me.PanelButtons.Location = New System.Drawing.Point(9, 683)
        Me.PanelButtons.Name = "PanelButtons"
        Me.PanelButtons.Size = New System.Drawing.Size(605, 37)
        Me.PanelButtons.TabIndex = 1
        '
        'rbDNSSrv
        '
        Me.rbDNSSrv.AutoSize = True
        Me.rbDNSSrv.Location = New System.Drawing.Point(7, 33)
        Me.rbDNSSrv.Name = "rbDNSSrv"
        Me.rbDNSSrv.Size = New System.Drawing.Size(214, 17)
        Me.rbDNSSrv.TabIndex = 1
        Me.rbDNSSrv.Text = "DNS SRV ( Primary ), SLP ( Secondary )"
        '
        'PanelDNSSrv
        '
        Me.PanelDNSSrv.Controls.Add(Me.lblDNSPrefix)
        Me.PanelDNSSrv.Controls.Add(Me.lblDNSRecord)
        Me.PanelDNSSrv.Controls.Add(Me.txtDNSPrimarySrvr)
        Me.PanelDNSSrv.Location = New System.Drawing.Point(17, 55)
        Me.PanelDNSSrv.Name = "PanelDNSSrv"
        Me.PanelDNSSrv.Size = New System.Drawing.Size(534, 26)
        Me.PanelDNSSrv.TabIndex = 2
        '
        'lblDNSRecord
        '
        Me.lblDNSRecord.AutoSize = True
        Me.lblDNSRecord.Location = New System.Drawing.Point(11, 7)
        Me.lblDNSRecord.Name = "lblDNSRecord"
        Me.lblDNSRecord.Size = New System.Drawing.Size(71, 13)
        Me.lblDNSRecord.TabIndex = 1
        Me.lblDNSRecord.Text = "DNS Record:"
        '
        'txtDNSPrimarySrvr
        '
        Me.txtDNSPrimarySrvr.Location = New System.Drawing.Point(266, 3)
        Me.txtDNSPrimarySrvr.Name = "txtDNSPrimarySrvr"
        Me.txtDNSPrimarySrvr.Size = New System.Drawing.Size(262, 20)
        Me.txtDNSPrimarySrvr.TabIndex = 0
        '
        'lblDNSPrefix
        '
        Me.lblDNSPrefix.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDNSPrefix.Location = New System.Drawing.Point(115, 3)
        Me.lblDNSPrefix.Name = "lblDNSPrefix"
        Me.lblDNSPrefix.Size = New System.Drawing.Size(146, 20)
        Me.lblDNSPrefix.TabIndex = 2
        Me.lblDNSPrefix.Text = "_informacast._tcp."
        Me.lblDNSPrefix.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'frmInformaCast
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(622, 722)
        Me.ControlBox = False
        Me.Controls.Add(Me.gbSettings)
        Me.Controls.Add(Me.PanelButtons)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "frmInformaCast"
        Me.ShowInTaskbar = False
        Me.Text = "frmInformaCast"
        Me.gbSettings.ResumeLayout(False)
        Me.gbSettings.PerformLayout()
        Me.PanelManual.ResumeLayout(False)
        Me.PanelManual.PerformLayout()
        Me.PanelReg.ResumeLayout(False)
        Me.PanelRegSettings.ResumeLayout(False)
        Me.PanelRegSettings.PerformLayout()
        CType(Me.dg1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelConfig.ResumeLayout(False)
        Me.PanelConfig.PerformLayout()
        Me.PanelButtons.ResumeLayout(False)
        Me.PanelDNSSrv.ResumeLayout(False)
        Me.PanelDNSSrv.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gbSettings As System.Windows.Forms.GroupBox
    Friend WithEvents chkEnabled As System.Windows.Forms.CheckBox
    Friend WithEvents txtTftpSrvr As System.Windows.Forms.TextBox
    Friend WithEvents txtSlpSrvr As System.Windows.Forms.TextBox
    Friend WithEvents lblTftpSrvr As System.Windows.Forms.Label
    Friend WithEvents lblSlpSrvr As System.Windows.Forms.Label
    Friend WithEvents rbReg As System.Windows.Forms.RadioButton
    Friend WithEvents rbConfig As System.Windows.Forms.RadioButton
    Friend WithEvents rbSLP As System.Windows.Forms.RadioButton
    Friend WithEvents txtKeepAlive As System.Windows.Forms.TextBox
    Friend WithEvents txtRegInt As System.Windows.Forms.TextBox
    Friend WithEvents lblKeepAlive As System.Windows.Forms.Label
    Friend WithEvents lblRegInt As System.Windows.Forms.Label
    Friend WithEvents dg1 As System.Windows.Forms.DataGridView
    Friend WithEvents cmdMoveDown As System.Windows.Forms.Button
    Friend WithEvents cmdMoveUp As System.Windows.Forms.Button
    Friend WithEvents cmdDelete As System.Windows.Forms.Button
    Friend WithEvents PanelConfig As System.Windows.Forms.Panel
    Friend WithEvents PanelReg As System.Windows.Forms.Panel
    Friend WithEvents cmdView As System.Windows.Forms.Button
    Friend WithEvents chkTime As System.Windows.Forms.CheckBox
    Friend WithEvents PanelManual As System.Windows.Forms.Panel
    Friend WithEvents cmdAdd As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents chkConfigSIP As System.Windows.Forms.CheckBox
    Friend WithEvents PanelRegSettings As System.Windows.Forms.Panel
    Friend WithEvents txtRtpTimeout As System.Windows.Forms.TextBox
    Friend WithEvents lblRtpTimeout As System.Windows.Forms.Label
    Friend WithEvents cmdSign As System.Windows.Forms.Button
    Friend WithEvents colServer As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colPort As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colPrefix As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents PanelButtons As System.Windows.Forms.Panel
    Friend WithEvents rbDNSSrv As System.Windows.Forms.RadioButton
    Friend WithEvents PanelDNSSrv As System.Windows.Forms.Panel
    Friend WithEvents lblDNSRecord As System.Windows.Forms.Label
    Friend WithEvents txtDNSPrimarySrvr As System.Windows.Forms.TextBox
    Friend WithEvents lblDNSPrefix As System.Windows.Forms.Label
End Class
