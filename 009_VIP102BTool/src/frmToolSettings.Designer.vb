<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmToolSettings
	Inherits System.Windows.Forms.Form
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
	Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Me.frameSettings = New System.Windows.Forms.GroupBox
		Me.txtRouterPort = New System.Windows.Forms.TextBox
		Me.lblRouterPort = New System.Windows.Forms.Label
		Me.txtDebugPort = New System.Windows.Forms.TextBox
		Me.txtDebugMcast = New System.Windows.Forms.TextBox
		Me.lblDebugMcast = New System.Windows.Forms.Label
		Me.txtSecSetupPort = New System.Windows.Forms.TextBox
		Me.lblSecSetupPort = New System.Windows.Forms.Label
		Me.txtSetupPort = New System.Windows.Forms.TextBox
		Me.txtSetupMcast = New System.Windows.Forms.TextBox
		Me.lblSetupPort = New System.Windows.Forms.Label
		Me.lblSetupMcast = New System.Windows.Forms.Label
		Me.lblDebugPort = New System.Windows.Forms.Label
		Me.txtFTPTimeout = New System.Windows.Forms.TextBox
		Me.lblFTPTimeout = New System.Windows.Forms.Label
		Me.cboFTPMode = New System.Windows.Forms.ComboBox
		Me.lblFTPMode = New System.Windows.Forms.Label
		Me.lblMaxThreads = New System.Windows.Forms.Label
		Me.cboMulticast = New System.Windows.Forms.ComboBox
		Me.txtTTL = New System.Windows.Forms.TextBox
		Me.lblMulticast = New System.Windows.Forms.Label
		Me.lblTTL = New System.Windows.Forms.Label
		Me.cboMaxThreads = New System.Windows.Forms.ComboBox
		Me.cmdDefaults = New System.Windows.Forms.Button
		Me.cmdCancel = New System.Windows.Forms.Button
		Me.cmdOK = New System.Windows.Forms.Button
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
		Me.gbTimeouts = New System.Windows.Forms.GroupBox
		Me.lblSFTPTimeout = New System.Windows.Forms.Label
		Me.txtSFTPTimeout = New System.Windows.Forms.TextBox
		Me.lblSCPTimeout = New System.Windows.Forms.Label
		Me.txtSCPTimeout = New System.Windows.Forms.TextBox
		Me.lblSSHTimeout = New System.Windows.Forms.Label
		Me.txtSSHTimeout = New System.Windows.Forms.TextBox
		Me.gbGeneral = New System.Windows.Forms.GroupBox
		Me.frameSettings.SuspendLayout()
		Me.gbTimeouts.SuspendLayout()
		Me.gbGeneral.SuspendLayout()
		Me.SuspendLayout()
		'
		'frameSettings
		'
		Me.frameSettings.Controls.Add(Me.txtRouterPort)
		Me.frameSettings.Controls.Add(Me.lblRouterPort)
		Me.frameSettings.Controls.Add(Me.txtDebugPort)
		Me.frameSettings.Controls.Add(Me.txtDebugMcast)
		Me.frameSettings.Controls.Add(Me.lblDebugMcast)
		Me.frameSettings.Controls.Add(Me.txtSecSetupPort)
		Me.frameSettings.Controls.Add(Me.lblSecSetupPort)
		Me.frameSettings.Controls.Add(Me.txtSetupPort)
		Me.frameSettings.Controls.Add(Me.txtSetupMcast)
		Me.frameSettings.Controls.Add(Me.lblSetupPort)
		Me.frameSettings.Controls.Add(Me.lblSetupMcast)
		Me.frameSettings.Controls.Add(Me.lblDebugPort)
		Me.frameSettings.Location = New System.Drawing.Point(15, 312)
		Me.frameSettings.Name = "frameSettings"
		Me.frameSettings.Size = New System.Drawing.Size(488, 186)
		Me.frameSettings.TabIndex = 2
		Me.frameSettings.TabStop = False
		Me.frameSettings.Text = "Address and Ports"
		'
		'txtRouterPort
		'
		Me.txtRouterPort.Location = New System.Drawing.Point(179, 97)
		Me.txtRouterPort.MaxLength = 5
		Me.txtRouterPort.Name = "txtRouterPort"
		Me.txtRouterPort.Size = New System.Drawing.Size(296, 20)
		Me.txtRouterPort.TabIndex = 3
		'
		'lblRouterPort
		'
		Me.lblRouterPort.Location = New System.Drawing.Point(15, 99)
		Me.lblRouterPort.Name = "lblRouterPort"
		Me.lblRouterPort.Size = New System.Drawing.Size(158, 17)
		Me.lblRouterPort.TabIndex = 9
		Me.lblRouterPort.Text = "Router Setup Port:"
		Me.lblRouterPort.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'txtDebugPort
		'
		Me.txtDebugPort.Location = New System.Drawing.Point(179, 149)
		Me.txtDebugPort.MaxLength = 5
		Me.txtDebugPort.Name = "txtDebugPort"
		Me.txtDebugPort.Size = New System.Drawing.Size(296, 20)
		Me.txtDebugPort.TabIndex = 5
		'
		'txtDebugMcast
		'
		Me.txtDebugMcast.Location = New System.Drawing.Point(179, 123)
		Me.txtDebugMcast.MaxLength = 15
		Me.txtDebugMcast.Name = "txtDebugMcast"
		Me.txtDebugMcast.Size = New System.Drawing.Size(296, 20)
		Me.txtDebugMcast.TabIndex = 4
		'
		'lblDebugMcast
		'
		Me.lblDebugMcast.Location = New System.Drawing.Point(16, 125)
		Me.lblDebugMcast.Name = "lblDebugMcast"
		Me.lblDebugMcast.Size = New System.Drawing.Size(158, 17)
		Me.lblDebugMcast.TabIndex = 10
		Me.lblDebugMcast.Text = "Debug Multicast Address:"
		Me.lblDebugMcast.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'txtSecSetupPort
		'
		Me.txtSecSetupPort.Location = New System.Drawing.Point(179, 71)
		Me.txtSecSetupPort.MaxLength = 5
		Me.txtSecSetupPort.Name = "txtSecSetupPort"
		Me.txtSecSetupPort.Size = New System.Drawing.Size(296, 20)
		Me.txtSecSetupPort.TabIndex = 2
		'
		'lblSecSetupPort
		'
		Me.lblSecSetupPort.Location = New System.Drawing.Point(15, 73)
		Me.lblSecSetupPort.Name = "lblSecSetupPort"
		Me.lblSecSetupPort.Size = New System.Drawing.Size(158, 17)
		Me.lblSecSetupPort.TabIndex = 8
		Me.lblSecSetupPort.Text = "Secondary Setup Port:"
		Me.lblSecSetupPort.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'txtSetupPort
		'
		Me.txtSetupPort.Location = New System.Drawing.Point(179, 45)
		Me.txtSetupPort.MaxLength = 5
		Me.txtSetupPort.Name = "txtSetupPort"
		Me.txtSetupPort.Size = New System.Drawing.Size(296, 20)
		Me.txtSetupPort.TabIndex = 1
		'
		'txtSetupMcast
		'
		Me.txtSetupMcast.Location = New System.Drawing.Point(179, 19)
		Me.txtSetupMcast.MaxLength = 15
		Me.txtSetupMcast.Name = "txtSetupMcast"
		Me.txtSetupMcast.Size = New System.Drawing.Size(296, 20)
		Me.txtSetupMcast.TabIndex = 0
		'
		'lblSetupPort
		'
		Me.lblSetupPort.Location = New System.Drawing.Point(15, 47)
		Me.lblSetupPort.Name = "lblSetupPort"
		Me.lblSetupPort.Size = New System.Drawing.Size(158, 17)
		Me.lblSetupPort.TabIndex = 7
		Me.lblSetupPort.Text = "Primary Setup Port:"
		Me.lblSetupPort.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'lblSetupMcast
		'
		Me.lblSetupMcast.Location = New System.Drawing.Point(15, 21)
		Me.lblSetupMcast.Name = "lblSetupMcast"
		Me.lblSetupMcast.Size = New System.Drawing.Size(158, 17)
		Me.lblSetupMcast.TabIndex = 6
		Me.lblSetupMcast.Text = "Setup Multicast Address:"
		Me.lblSetupMcast.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'lblDebugPort
		'
		Me.lblDebugPort.Location = New System.Drawing.Point(16, 151)
		Me.lblDebugPort.Name = "lblDebugPort"
		Me.lblDebugPort.Size = New System.Drawing.Size(158, 17)
		Me.lblDebugPort.TabIndex = 11
		Me.lblDebugPort.Text = "Primary Debug Port:"
		Me.lblDebugPort.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'txtFTPTimeout
		'
		Me.txtFTPTimeout.Location = New System.Drawing.Point(179, 21)
		Me.txtFTPTimeout.Name = "txtFTPTimeout"
		Me.txtFTPTimeout.Size = New System.Drawing.Size(296, 20)
		Me.txtFTPTimeout.TabIndex = 0
		'
		'lblFTPTimeout
		'
		Me.lblFTPTimeout.Location = New System.Drawing.Point(15, 23)
		Me.lblFTPTimeout.Name = "lblFTPTimeout"
		Me.lblFTPTimeout.Size = New System.Drawing.Size(158, 17)
		Me.lblFTPTimeout.TabIndex = 4
		Me.lblFTPTimeout.Text = "FTP - ( Standard Transfers ) :"
		Me.lblFTPTimeout.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'cboFTPMode
		'
		Me.cboFTPMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cboFTPMode.Location = New System.Drawing.Point(179, 73)
		Me.cboFTPMode.Name = "cboFTPMode"
		Me.cboFTPMode.Size = New System.Drawing.Size(296, 21)
		Me.cboFTPMode.TabIndex = 2
		Me.ToolTip1.SetToolTip(Me.cboFTPMode, "Passive mode is recommended if your PC has a firewall enabled.")
		'
		'lblFTPMode
		'
		Me.lblFTPMode.Location = New System.Drawing.Point(15, 75)
		Me.lblFTPMode.Name = "lblFTPMode"
		Me.lblFTPMode.Size = New System.Drawing.Size(158, 17)
		Me.lblFTPMode.TabIndex = 6
		Me.lblFTPMode.Text = "FTP Mode:"
		Me.lblFTPMode.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'lblMaxThreads
		'
		Me.lblMaxThreads.Location = New System.Drawing.Point(15, 48)
		Me.lblMaxThreads.Name = "lblMaxThreads"
		Me.lblMaxThreads.Size = New System.Drawing.Size(158, 17)
		Me.lblMaxThreads.TabIndex = 5
		Me.lblMaxThreads.Text = "Simultaneous Threads:"
		Me.lblMaxThreads.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'cboMulticast
		'
		Me.cboMulticast.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cboMulticast.Location = New System.Drawing.Point(179, 19)
		Me.cboMulticast.Name = "cboMulticast"
		Me.cboMulticast.Size = New System.Drawing.Size(296, 21)
		Me.cboMulticast.TabIndex = 0
		'
		'txtTTL
		'
		Me.txtTTL.Location = New System.Drawing.Point(179, 100)
		Me.txtTTL.MaxLength = 3
		Me.txtTTL.Name = "txtTTL"
		Me.txtTTL.Size = New System.Drawing.Size(296, 20)
		Me.txtTTL.TabIndex = 3
		'
		'lblMulticast
		'
		Me.lblMulticast.Location = New System.Drawing.Point(15, 21)
		Me.lblMulticast.Name = "lblMulticast"
		Me.lblMulticast.Size = New System.Drawing.Size(158, 17)
		Me.lblMulticast.TabIndex = 4
		Me.lblMulticast.Text = "Multicast Communications:"
		Me.lblMulticast.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'lblTTL
		'
		Me.lblTTL.Location = New System.Drawing.Point(15, 102)
		Me.lblTTL.Name = "lblTTL"
		Me.lblTTL.Size = New System.Drawing.Size(158, 17)
		Me.lblTTL.TabIndex = 7
		Me.lblTTL.Text = "Time To Live ( 1 - 255 ):"
		Me.lblTTL.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'cboMaxThreads
		'
		Me.cboMaxThreads.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cboMaxThreads.Location = New System.Drawing.Point(179, 46)
		Me.cboMaxThreads.Name = "cboMaxThreads"
		Me.cboMaxThreads.Size = New System.Drawing.Size(296, 21)
		Me.cboMaxThreads.TabIndex = 1
		'
		'cmdDefaults
		'
		Me.cmdDefaults.Location = New System.Drawing.Point(304, 508)
		Me.cmdDefaults.Name = "cmdDefaults"
		Me.cmdDefaults.Size = New System.Drawing.Size(75, 23)
		Me.cmdDefaults.TabIndex = 5
		Me.cmdDefaults.Text = "&Defaults"
		Me.cmdDefaults.UseVisualStyleBackColor = True
		'
		'cmdCancel
		'
		Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.cmdCancel.Location = New System.Drawing.Point(222, 508)
		Me.cmdCancel.Name = "cmdCancel"
		Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
		Me.cmdCancel.TabIndex = 4
		Me.cmdCancel.Text = "&Cancel"
		Me.cmdCancel.UseVisualStyleBackColor = True
		'
		'cmdOK
		'
		Me.cmdOK.Location = New System.Drawing.Point(140, 508)
		Me.cmdOK.Name = "cmdOK"
		Me.cmdOK.Size = New System.Drawing.Size(75, 23)
		Me.cmdOK.TabIndex = 3
		Me.cmdOK.Text = "&OK"
		Me.cmdOK.UseVisualStyleBackColor = True
		'
		'ToolTip1
		'
		Me.ToolTip1.AutoPopDelay = 10000
		Me.ToolTip1.InitialDelay = 100
		Me.ToolTip1.ReshowDelay = 100
		'
		'gbTimeouts
		'
		Me.gbTimeouts.Controls.Add(Me.lblSFTPTimeout)
		Me.gbTimeouts.Controls.Add(Me.txtSFTPTimeout)
		Me.gbTimeouts.Controls.Add(Me.lblSCPTimeout)
		Me.gbTimeouts.Controls.Add(Me.txtSCPTimeout)
		Me.gbTimeouts.Controls.Add(Me.lblSSHTimeout)
		Me.gbTimeouts.Controls.Add(Me.txtSSHTimeout)
		Me.gbTimeouts.Controls.Add(Me.lblFTPTimeout)
		Me.gbTimeouts.Controls.Add(Me.txtFTPTimeout)
		Me.gbTimeouts.Location = New System.Drawing.Point(15, 162)
		Me.gbTimeouts.Name = "gbTimeouts"
		Me.gbTimeouts.Size = New System.Drawing.Size(489, 137)
		Me.gbTimeouts.TabIndex = 1
		Me.gbTimeouts.TabStop = False
		Me.gbTimeouts.Text = "Connection Timeouts - ( In Seconds )"
		'
		'lblSFTPTimeout
		'
		Me.lblSFTPTimeout.Location = New System.Drawing.Point(14, 49)
		Me.lblSFTPTimeout.Name = "lblSFTPTimeout"
		Me.lblSFTPTimeout.Size = New System.Drawing.Size(158, 17)
		Me.lblSFTPTimeout.TabIndex = 5
		Me.lblSFTPTimeout.Text = "SFTP - ( Server Transfers ) :"
		Me.lblSFTPTimeout.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'txtSFTPTimeout
		'
		Me.txtSFTPTimeout.Location = New System.Drawing.Point(179, 47)
		Me.txtSFTPTimeout.Name = "txtSFTPTimeout"
		Me.txtSFTPTimeout.Size = New System.Drawing.Size(296, 20)
		Me.txtSFTPTimeout.TabIndex = 1
		'
		'lblSCPTimeout
		'
		Me.lblSCPTimeout.Location = New System.Drawing.Point(14, 75)
		Me.lblSCPTimeout.Name = "lblSCPTimeout"
		Me.lblSCPTimeout.Size = New System.Drawing.Size(158, 17)
		Me.lblSCPTimeout.TabIndex = 6
		Me.lblSCPTimeout.Text = "SCP - ( Secure Transfers ) :"
		Me.lblSCPTimeout.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'txtSCPTimeout
		'
		Me.txtSCPTimeout.Location = New System.Drawing.Point(179, 73)
		Me.txtSCPTimeout.Name = "txtSCPTimeout"
		Me.txtSCPTimeout.Size = New System.Drawing.Size(296, 20)
		Me.txtSCPTimeout.TabIndex = 2
		'
		'lblSSHTimeout
		'
		Me.lblSSHTimeout.Location = New System.Drawing.Point(14, 101)
		Me.lblSSHTimeout.Name = "lblSSHTimeout"
		Me.lblSSHTimeout.Size = New System.Drawing.Size(158, 17)
		Me.lblSSHTimeout.TabIndex = 7
		Me.lblSSHTimeout.Text = "SSH - ( Secure Commands ) :"
		Me.lblSSHTimeout.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'txtSSHTimeout
		'
		Me.txtSSHTimeout.Location = New System.Drawing.Point(179, 99)
		Me.txtSSHTimeout.Name = "txtSSHTimeout"
		Me.txtSSHTimeout.Size = New System.Drawing.Size(296, 20)
		Me.txtSSHTimeout.TabIndex = 3
		'
		'gbGeneral
		'
		Me.gbGeneral.Controls.Add(Me.cboMulticast)
		Me.gbGeneral.Controls.Add(Me.cboMaxThreads)
		Me.gbGeneral.Controls.Add(Me.lblTTL)
		Me.gbGeneral.Controls.Add(Me.lblMulticast)
		Me.gbGeneral.Controls.Add(Me.txtTTL)
		Me.gbGeneral.Controls.Add(Me.lblMaxThreads)
		Me.gbGeneral.Controls.Add(Me.lblFTPMode)
		Me.gbGeneral.Controls.Add(Me.cboFTPMode)
		Me.gbGeneral.Location = New System.Drawing.Point(15, 14)
		Me.gbGeneral.Name = "gbGeneral"
		Me.gbGeneral.Size = New System.Drawing.Size(489, 137)
		Me.gbGeneral.TabIndex = 0
		Me.gbGeneral.TabStop = False
		Me.gbGeneral.Text = "General"
		'
		'frmToolSettings
		'
		Me.AcceptButton = Me.cmdOK
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.CancelButton = Me.cmdCancel
		Me.ClientSize = New System.Drawing.Size(518, 543)
		Me.Controls.Add(Me.gbGeneral)
		Me.Controls.Add(Me.gbTimeouts)
		Me.Controls.Add(Me.cmdDefaults)
		Me.Controls.Add(Me.cmdCancel)
		Me.Controls.Add(Me.cmdOK)
		Me.Controls.Add(Me.frameSettings)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "frmToolSettings"
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "Tool Network Settings"
		Me.frameSettings.ResumeLayout(False)
		Me.frameSettings.PerformLayout()
		Me.gbTimeouts.ResumeLayout(False)
		Me.gbTimeouts.PerformLayout()
		Me.gbGeneral.ResumeLayout(False)
		Me.gbGeneral.PerformLayout()
		Me.ResumeLayout(False)

	End Sub
	Friend WithEvents frameSettings As System.Windows.Forms.GroupBox
	Friend WithEvents txtDebugPort As System.Windows.Forms.TextBox
	Friend WithEvents txtDebugMcast As System.Windows.Forms.TextBox
	Friend WithEvents lblDebugMcast As System.Windows.Forms.Label
	Friend WithEvents txtSecSetupPort As System.Windows.Forms.TextBox
	Friend WithEvents lblSecSetupPort As System.Windows.Forms.Label
	Friend WithEvents cboFTPMode As System.Windows.Forms.ComboBox
	Friend WithEvents lblFTPMode As System.Windows.Forms.Label
	Friend WithEvents lblMaxThreads As System.Windows.Forms.Label
	Friend WithEvents cboMulticast As System.Windows.Forms.ComboBox
	Friend WithEvents txtSetupPort As System.Windows.Forms.TextBox
	Friend WithEvents txtTTL As System.Windows.Forms.TextBox
	Friend WithEvents txtSetupMcast As System.Windows.Forms.TextBox
	Friend WithEvents lblMulticast As System.Windows.Forms.Label
	Friend WithEvents lblSetupPort As System.Windows.Forms.Label
	Friend WithEvents lblTTL As System.Windows.Forms.Label
	Friend WithEvents lblSetupMcast As System.Windows.Forms.Label
	Friend WithEvents cboMaxThreads As System.Windows.Forms.ComboBox
	Friend WithEvents lblDebugPort As System.Windows.Forms.Label
	Friend WithEvents cmdDefaults As System.Windows.Forms.Button
	Friend WithEvents cmdCancel As System.Windows.Forms.Button
	Friend WithEvents cmdOK As System.Windows.Forms.Button
	Friend WithEvents txtRouterPort As System.Windows.Forms.TextBox
	Friend WithEvents lblRouterPort As System.Windows.Forms.Label
	Friend WithEvents txtFTPTimeout As System.Windows.Forms.TextBox
	Friend WithEvents lblFTPTimeout As System.Windows.Forms.Label
	Friend WithEvents gbTimeouts As System.Windows.Forms.GroupBox
	Friend WithEvents gbGeneral As System.Windows.Forms.GroupBox
	Friend WithEvents lblSSHTimeout As System.Windows.Forms.Label
	Friend WithEvents txtSSHTimeout As System.Windows.Forms.TextBox
	Friend WithEvents lblSFTPTimeout As System.Windows.Forms.Label
	Friend WithEvents txtSFTPTimeout As System.Windows.Forms.TextBox
	Friend WithEvents lblSCPTimeout As System.Windows.Forms.Label
	Friend WithEvents txtSCPTimeout As System.Windows.Forms.TextBox
#End Region 
End Class
