<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMQTT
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
			If Disposing AndAlso components IsNot Nothing Then
				components.Dispose()
			End If
		Finally
			MyBase.Dispose(Disposing)
		End Try
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.txtPasswd2 = New VIP102BTool.PasswordBox()
        Me.txtPasswd1 = New VIP102BTool.PasswordBox()
        Me.lblPasswd2 = New System.Windows.Forms.Label()
        Me.lblPasswd1 = New System.Windows.Forms.Label()
        Me.txtUserName = New System.Windows.Forms.TextBox()
        Me.lblUserName = New System.Windows.Forms.Label()
        Me.txtAreaID = New System.Windows.Forms.TextBox()
        Me.lblAreaID = New System.Windows.Forms.Label()
        Me.txtTopic = New System.Windows.Forms.TextBox()
        Me.lblTopic = New System.Windows.Forms.Label()
        Me.chkEnabled = New System.Windows.Forms.CheckBox()
        Me.txtPort = New System.Windows.Forms.TextBox()
        Me.txtServer = New System.Windows.Forms.TextBox()
        Me.lblPort = New System.Windows.Forms.Label()
        Me.lblServer = New System.Windows.Forms.Label()
        Me.cmdDefaults = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.txtPasswd2)
        Me.GroupBox1.Controls.Add(Me.txtPasswd1)
        Me.GroupBox1.Controls.Add(Me.lblPasswd2)
        Me.GroupBox1.Controls.Add(Me.lblPasswd1)
        Me.GroupBox1.Controls.Add(Me.txtUserName)
        Me.GroupBox1.Controls.Add(Me.lblUserName)
        Me.GroupBox1.Controls.Add(Me.txtAreaID)
        Me.GroupBox1.Controls.Add(Me.lblAreaID)
        Me.GroupBox1.Controls.Add(Me.txtTopic)
        Me.GroupBox1.Controls.Add(Me.lblTopic)
        Me.GroupBox1.Controls.Add(Me.chkEnabled)
        Me.GroupBox1.Controls.Add(Me.txtPort)
        Me.GroupBox1.Controls.Add(Me.txtServer)
        Me.GroupBox1.Controls.Add(Me.lblPort)
        Me.GroupBox1.Controls.Add(Me.lblServer)
        Me.GroupBox1.Location = New System.Drawing.Point(16, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(464, 254)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        '
        'txtPasswd2
        '
        Me.txtPasswd2.Location = New System.Drawing.Point(153, 214)
        Me.txtPasswd2.Name = "txtPasswd2"
        Me.txtPasswd2.ShowPasswordEye = True
        Me.txtPasswd2.SiblingBox = Me.txtPasswd1
        Me.txtPasswd2.Size = New System.Drawing.Size(294, 23)
        Me.txtPasswd2.TabIndex = 7
        '
        'txtPasswd1
        '
        Me.txtPasswd1.Location = New System.Drawing.Point(153, 184)
        Me.txtPasswd1.Name = "txtPasswd1"
        Me.txtPasswd1.ShowPasswordEye = True
        Me.txtPasswd1.SiblingBox = Me.txtPasswd2
        Me.txtPasswd1.Size = New System.Drawing.Size(294, 23)
        Me.txtPasswd1.TabIndex = 6
        '
        'lblPasswd2
        '
        Me.lblPasswd2.Location = New System.Drawing.Point(16, 215)
        Me.lblPasswd2.Name = "lblPasswd2"
        Me.lblPasswd2.Size = New System.Drawing.Size(131, 20)
        Me.lblPasswd2.TabIndex = 14
        Me.lblPasswd2.Text = "Confirm Password:"
        Me.lblPasswd2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblPasswd1
        '
        Me.lblPasswd1.Location = New System.Drawing.Point(16, 185)
        Me.lblPasswd1.Name = "lblPasswd1"
        Me.lblPasswd1.Size = New System.Drawing.Size(131, 20)
        Me.lblPasswd1.TabIndex = 13
        Me.lblPasswd1.Text = "Password:"
        Me.lblPasswd1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtUserName
        '
        Me.txtUserName.Location = New System.Drawing.Point(153, 157)
        Me.txtUserName.Name = "txtUserName"
        Me.txtUserName.Size = New System.Drawing.Size(294, 20)
        Me.txtUserName.TabIndex = 5
        '
        'lblUserName
        '
        Me.lblUserName.Location = New System.Drawing.Point(16, 157)
        Me.lblUserName.Name = "lblUserName"
        Me.lblUserName.Size = New System.Drawing.Size(131, 20)
        Me.lblUserName.TabIndex = 12
        Me.lblUserName.Text = "Username:"
        Me.lblUserName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtAreaID
        '
        Me.txtAreaID.Location = New System.Drawing.Point(153, 131)
        Me.txtAreaID.Name = "txtAreaID"
        Me.txtAreaID.Size = New System.Drawing.Size(294, 20)
        Me.txtAreaID.TabIndex = 4
        '
        'lblAreaID
        '
        Me.lblAreaID.Location = New System.Drawing.Point(16, 131)
        Me.lblAreaID.Name = "lblAreaID"
        Me.lblAreaID.Size = New System.Drawing.Size(131, 20)
        Me.lblAreaID.TabIndex = 11
        Me.lblAreaID.Text = "Area ID:"
        Me.lblAreaID.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtTopic
        '
        Me.txtTopic.Location = New System.Drawing.Point(153, 105)
        Me.txtTopic.Name = "txtTopic"
        Me.txtTopic.Size = New System.Drawing.Size(294, 20)
        Me.txtTopic.TabIndex = 3
        '
        'lblTopic
        '
        Me.lblTopic.Location = New System.Drawing.Point(16, 105)
        Me.lblTopic.Name = "lblTopic"
        Me.lblTopic.Size = New System.Drawing.Size(131, 20)
        Me.lblTopic.TabIndex = 10
        Me.lblTopic.Text = "Topic:"
        Me.lblTopic.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkEnabled
        '
        Me.chkEnabled.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkEnabled.Location = New System.Drawing.Point(16, 26)
        Me.chkEnabled.Name = "chkEnabled"
        Me.chkEnabled.Size = New System.Drawing.Size(151, 21)
        Me.chkEnabled.TabIndex = 0
        Me.chkEnabled.Text = "Enable MQTT:"
        '
        'txtPort
        '
        Me.txtPort.Location = New System.Drawing.Point(153, 79)
        Me.txtPort.Name = "txtPort"
        Me.txtPort.Size = New System.Drawing.Size(294, 20)
        Me.txtPort.TabIndex = 2
        '
        'txtServer
        '
        Me.txtServer.Location = New System.Drawing.Point(153, 53)
        Me.txtServer.Name = "txtServer"
        Me.txtServer.Size = New System.Drawing.Size(294, 20)
        Me.txtServer.TabIndex = 1
        '
        'lblPort
        '
        Me.lblPort.Location = New System.Drawing.Point(16, 79)
        Me.lblPort.Name = "lblPort"
        Me.lblPort.Size = New System.Drawing.Size(131, 20)
        Me.lblPort.TabIndex = 9
        Me.lblPort.Text = "Server Port:"
        Me.lblPort.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblServer
        '
        Me.lblServer.Location = New System.Drawing.Point(16, 53)
        Me.lblServer.Name = "lblServer"
        Me.lblServer.Size = New System.Drawing.Size(131, 20)
        Me.lblServer.TabIndex = 8
        Me.lblServer.Text = "Server Address:"
        Me.lblServer.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmdDefaults
        '
        Me.cmdDefaults.Location = New System.Drawing.Point(294, 285)
        Me.cmdDefaults.Name = "cmdDefaults"
        Me.cmdDefaults.Size = New System.Drawing.Size(80, 25)
        Me.cmdDefaults.TabIndex = 3
        Me.cmdDefaults.Text = "&Defaults"
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(208, 285)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(80, 25)
        Me.cmdCancel.TabIndex = 2
        Me.cmdCancel.Text = "&Cancel"
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(122, 285)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(80, 25)
        Me.cmdOK.TabIndex = 1
        Me.cmdOK.Text = "&OK"
        '
        'frmMQTT
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(497, 324)
        Me.Controls.Add(Me.cmdDefaults)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmMQTT"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "MQTT Settings"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents chkEnabled As System.Windows.Forms.CheckBox
    Friend WithEvents txtPort As System.Windows.Forms.TextBox
    Friend WithEvents txtServer As System.Windows.Forms.TextBox
    Friend WithEvents lblPort As System.Windows.Forms.Label
    Friend WithEvents lblServer As System.Windows.Forms.Label
    Friend WithEvents txtTopic As System.Windows.Forms.TextBox
    Friend WithEvents lblTopic As System.Windows.Forms.Label
    Friend WithEvents txtAreaID As System.Windows.Forms.TextBox
    Friend WithEvents lblAreaID As System.Windows.Forms.Label
    Friend WithEvents txtUserName As System.Windows.Forms.TextBox
    Friend WithEvents lblUserName As System.Windows.Forms.Label
    Friend WithEvents lblPasswd2 As System.Windows.Forms.Label
    Friend WithEvents lblPasswd1 As System.Windows.Forms.Label
    Friend WithEvents cmdDefaults As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents txtPasswd2 As PasswordBox
    Friend WithEvents txtPasswd1 As PasswordBox
#End Region
End Class
