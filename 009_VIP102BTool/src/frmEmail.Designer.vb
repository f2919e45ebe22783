<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEmail
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		Try
			If disposing Then
				If Not components Is Nothing Then
					components.Dispose()
				End If
			End If
		Finally
			MyBase.Dispose(disposing)
		End Try
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
	Friend WithEvents cmdDefaults As System.Windows.Forms.Button
	Friend WithEvents cmdCancel As System.Windows.Forms.Button
	Friend WithEvents cmdOK As System.Windows.Forms.Button
	Friend WithEvents txtEmailPort As System.Windows.Forms.TextBox
	Friend WithEvents lblEmailPort As System.Windows.Forms.Label
	Friend WithEvents txtEmailServer As System.Windows.Forms.TextBox
	Friend WithEvents lblEmailServer As System.Windows.Forms.Label
	Friend WithEvents txtContactName As System.Windows.Forms.TextBox
	Friend WithEvents lblContactName As System.Windows.Forms.Label
	Friend WithEvents txtContactPhone As System.Windows.Forms.TextBox
	Friend WithEvents lblContactPhone As System.Windows.Forms.Label
	Friend WithEvents txtContactEmail As System.Windows.Forms.TextBox
	Friend WithEvents lblContactEmail As System.Windows.Forms.Label
	Friend WithEvents txtLocation As System.Windows.Forms.TextBox
	Friend WithEvents lblLocation As System.Windows.Forms.Label
	Friend WithEvents txtInstallation As System.Windows.Forms.TextBox
	Friend WithEvents lblInstallation As System.Windows.Forms.Label
	Friend WithEvents txtDest2 As System.Windows.Forms.TextBox
	Friend WithEvents lblDest2 As System.Windows.Forms.Label
	Friend WithEvents txtDest1 As System.Windows.Forms.TextBox
	Friend WithEvents lblDest1 As System.Windows.Forms.Label
	Friend WithEvents cmdTest As System.Windows.Forms.Button
	Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
	Friend WithEvents StatusLabelMsg As System.Windows.Forms.ToolStripStatusLabel
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.GroupBox1 = New System.Windows.Forms.GroupBox()
		Me.txtContactName = New System.Windows.Forms.TextBox()
		Me.lblContactName = New System.Windows.Forms.Label()
		Me.txtContactPhone = New System.Windows.Forms.TextBox()
		Me.lblContactPhone = New System.Windows.Forms.Label()
		Me.txtContactEmail = New System.Windows.Forms.TextBox()
		Me.lblContactEmail = New System.Windows.Forms.Label()
		Me.txtLocation = New System.Windows.Forms.TextBox()
		Me.lblLocation = New System.Windows.Forms.Label()
		Me.txtInstallation = New System.Windows.Forms.TextBox()
		Me.lblInstallation = New System.Windows.Forms.Label()
		Me.txtDest2 = New System.Windows.Forms.TextBox()
		Me.lblDest2 = New System.Windows.Forms.Label()
		Me.txtDest1 = New System.Windows.Forms.TextBox()
		Me.lblDest1 = New System.Windows.Forms.Label()
		Me.txtEmailPort = New System.Windows.Forms.TextBox()
		Me.lblEmailPort = New System.Windows.Forms.Label()
		Me.txtEmailServer = New System.Windows.Forms.TextBox()
		Me.lblEmailServer = New System.Windows.Forms.Label()
		Me.cmdDefaults = New System.Windows.Forms.Button()
		Me.cmdCancel = New System.Windows.Forms.Button()
		Me.cmdOK = New System.Windows.Forms.Button()
		Me.cmdTest = New System.Windows.Forms.Button()
		Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
		Me.StatusLabelMsg = New System.Windows.Forms.ToolStripStatusLabel()
		Me.GroupBox1.SuspendLayout()
		Me.StatusStrip1.SuspendLayout()
		Me.SuspendLayout()
		'
		'GroupBox1
		'
		Me.GroupBox1.Controls.Add(Me.txtContactName)
		Me.GroupBox1.Controls.Add(Me.lblContactName)
		Me.GroupBox1.Controls.Add(Me.txtContactPhone)
		Me.GroupBox1.Controls.Add(Me.lblContactPhone)
		Me.GroupBox1.Controls.Add(Me.txtContactEmail)
		Me.GroupBox1.Controls.Add(Me.lblContactEmail)
		Me.GroupBox1.Controls.Add(Me.txtLocation)
		Me.GroupBox1.Controls.Add(Me.lblLocation)
		Me.GroupBox1.Controls.Add(Me.txtInstallation)
		Me.GroupBox1.Controls.Add(Me.lblInstallation)
		Me.GroupBox1.Controls.Add(Me.txtDest2)
		Me.GroupBox1.Controls.Add(Me.lblDest2)
		Me.GroupBox1.Controls.Add(Me.txtDest1)
		Me.GroupBox1.Controls.Add(Me.lblDest1)
		Me.GroupBox1.Controls.Add(Me.txtEmailPort)
		Me.GroupBox1.Controls.Add(Me.lblEmailPort)
		Me.GroupBox1.Controls.Add(Me.txtEmailServer)
		Me.GroupBox1.Controls.Add(Me.lblEmailServer)
		Me.GroupBox1.Location = New System.Drawing.Point(17, 13)
		Me.GroupBox1.Name = "GroupBox1"
		Me.GroupBox1.Size = New System.Drawing.Size(480, 338)
		Me.GroupBox1.TabIndex = 0
		Me.GroupBox1.TabStop = False
		'
		'txtContactName
		'
		Me.txtContactName.Location = New System.Drawing.Point(153, 296)
		Me.txtContactName.Name = "txtContactName"
		Me.txtContactName.Size = New System.Drawing.Size(307, 20)
		Me.txtContactName.TabIndex = 8
		'
		'lblContactName
		'
		Me.lblContactName.AutoSize = True
		Me.lblContactName.Location = New System.Drawing.Point(19, 300)
		Me.lblContactName.Name = "lblContactName"
		Me.lblContactName.Size = New System.Drawing.Size(78, 13)
		Me.lblContactName.TabIndex = 17
		Me.lblContactName.Text = "Contact Name:"
		'
		'txtContactPhone
		'
		Me.txtContactPhone.Location = New System.Drawing.Point(153, 270)
		Me.txtContactPhone.Name = "txtContactPhone"
		Me.txtContactPhone.Size = New System.Drawing.Size(307, 20)
		Me.txtContactPhone.TabIndex = 7
		'
		'lblContactPhone
		'
		Me.lblContactPhone.AutoSize = True
		Me.lblContactPhone.Location = New System.Drawing.Point(19, 274)
		Me.lblContactPhone.Name = "lblContactPhone"
		Me.lblContactPhone.Size = New System.Drawing.Size(81, 13)
		Me.lblContactPhone.TabIndex = 16
		Me.lblContactPhone.Text = "Contact Phone:"
		'
		'txtContactEmail
		'
		Me.txtContactEmail.Location = New System.Drawing.Point(153, 244)
		Me.txtContactEmail.Name = "txtContactEmail"
		Me.txtContactEmail.Size = New System.Drawing.Size(307, 20)
		Me.txtContactEmail.TabIndex = 6
		'
		'lblContactEmail
		'
		Me.lblContactEmail.AutoSize = True
		Me.lblContactEmail.Location = New System.Drawing.Point(19, 248)
		Me.lblContactEmail.Name = "lblContactEmail"
		Me.lblContactEmail.Size = New System.Drawing.Size(75, 13)
		Me.lblContactEmail.TabIndex = 15
		Me.lblContactEmail.Text = "Contact Email:"
		'
		'txtLocation
		'
		Me.txtLocation.Location = New System.Drawing.Point(153, 198)
		Me.txtLocation.Name = "txtLocation"
		Me.txtLocation.Size = New System.Drawing.Size(307, 20)
		Me.txtLocation.TabIndex = 5
		'
		'lblLocation
		'
		Me.lblLocation.AutoSize = True
		Me.lblLocation.Location = New System.Drawing.Point(19, 202)
		Me.lblLocation.Name = "lblLocation"
		Me.lblLocation.Size = New System.Drawing.Size(51, 13)
		Me.lblLocation.TabIndex = 14
		Me.lblLocation.Text = "Location:"
		'
		'txtInstallation
		'
		Me.txtInstallation.Location = New System.Drawing.Point(153, 172)
		Me.txtInstallation.Name = "txtInstallation"
		Me.txtInstallation.Size = New System.Drawing.Size(307, 20)
		Me.txtInstallation.TabIndex = 4
		'
		'lblInstallation
		'
		Me.lblInstallation.AutoSize = True
		Me.lblInstallation.Location = New System.Drawing.Point(19, 176)
		Me.lblInstallation.Name = "lblInstallation"
		Me.lblInstallation.Size = New System.Drawing.Size(60, 13)
		Me.lblInstallation.TabIndex = 13
		Me.lblInstallation.Text = "Installation:"
		'
		'txtDest2
		'
		Me.txtDest2.Location = New System.Drawing.Point(153, 126)
		Me.txtDest2.Name = "txtDest2"
		Me.txtDest2.Size = New System.Drawing.Size(307, 20)
		Me.txtDest2.TabIndex = 3
		'
		'lblDest2
		'
		Me.lblDest2.AutoSize = True
		Me.lblDest2.Location = New System.Drawing.Point(19, 130)
		Me.lblDest2.Name = "lblDest2"
		Me.lblDest2.Size = New System.Drawing.Size(100, 13)
		Me.lblDest2.TabIndex = 12
		Me.lblDest2.Text = "Destination Email 2:"
		'
		'txtDest1
		'
		Me.txtDest1.Location = New System.Drawing.Point(153, 100)
		Me.txtDest1.Name = "txtDest1"
		Me.txtDest1.Size = New System.Drawing.Size(307, 20)
		Me.txtDest1.TabIndex = 2
		'
		'lblDest1
		'
		Me.lblDest1.AutoSize = True
		Me.lblDest1.Location = New System.Drawing.Point(19, 104)
		Me.lblDest1.Name = "lblDest1"
		Me.lblDest1.Size = New System.Drawing.Size(100, 13)
		Me.lblDest1.TabIndex = 11
		Me.lblDest1.Text = "Destination Email 1:"
		'
		'txtEmailPort
		'
		Me.txtEmailPort.Location = New System.Drawing.Point(153, 54)
		Me.txtEmailPort.Name = "txtEmailPort"
		Me.txtEmailPort.Size = New System.Drawing.Size(307, 20)
		Me.txtEmailPort.TabIndex = 1
		'
		'lblEmailPort
		'
		Me.lblEmailPort.AutoSize = True
		Me.lblEmailPort.Location = New System.Drawing.Point(19, 58)
		Me.lblEmailPort.Name = "lblEmailPort"
		Me.lblEmailPort.Size = New System.Drawing.Size(63, 13)
		Me.lblEmailPort.TabIndex = 10
		Me.lblEmailPort.Text = "Server Port:"
		'
		'txtEmailServer
		'
		Me.txtEmailServer.Location = New System.Drawing.Point(153, 28)
		Me.txtEmailServer.Name = "txtEmailServer"
		Me.txtEmailServer.Size = New System.Drawing.Size(307, 20)
		Me.txtEmailServer.TabIndex = 0
		'
		'lblEmailServer
		'
		Me.lblEmailServer.AutoSize = True
		Me.lblEmailServer.Location = New System.Drawing.Point(19, 32)
		Me.lblEmailServer.Name = "lblEmailServer"
		Me.lblEmailServer.Size = New System.Drawing.Size(95, 13)
		Me.lblEmailServer.TabIndex = 9
		Me.lblEmailServer.Text = "Server Address:"
		'
		'cmdDefaults
		'
		Me.cmdDefaults.Location = New System.Drawing.Point(180, 364)
		Me.cmdDefaults.Name = "cmdDefaults"
		Me.cmdDefaults.Size = New System.Drawing.Size(78, 24)
		Me.cmdDefaults.TabIndex = 3
		Me.cmdDefaults.Text = "&Defaults"
		'
		'cmdCancel
		'
		Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.cmdCancel.Location = New System.Drawing.Point(99, 364)
		Me.cmdCancel.Name = "cmdCancel"
		Me.cmdCancel.Size = New System.Drawing.Size(75, 24)
		Me.cmdCancel.TabIndex = 2
		Me.cmdCancel.Text = "&Cancel"
		'
		'cmdOK
		'
		Me.cmdOK.Location = New System.Drawing.Point(17, 364)
		Me.cmdOK.Name = "cmdOK"
		Me.cmdOK.Size = New System.Drawing.Size(75, 24)
		Me.cmdOK.TabIndex = 1
		Me.cmdOK.Text = "&OK"
		'
		'cmdTest
		'
		Me.cmdTest.Location = New System.Drawing.Point(391, 364)
		Me.cmdTest.Name = "cmdTest"
		Me.cmdTest.Size = New System.Drawing.Size(106, 24)
		Me.cmdTest.TabIndex = 4
		Me.cmdTest.Text = "Test Email"
		'
		'StatusStrip1
		'
		Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StatusLabelMsg})
		Me.StatusStrip1.Location = New System.Drawing.Point(0, 403)
		Me.StatusStrip1.Name = "StatusStrip1"
		Me.StatusStrip1.Size = New System.Drawing.Size(514, 22)
		Me.StatusStrip1.SizingGrip = False
		Me.StatusStrip1.TabIndex = 5
		Me.StatusStrip1.Text = "StatusStrip1"
		'
		'StatusLabelMsg
		'
		Me.StatusLabelMsg.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.StatusLabelMsg.Name = "StatusLabelMsg"
		Me.StatusLabelMsg.Size = New System.Drawing.Size(499, 17)
		Me.StatusLabelMsg.Spring = True
		Me.StatusLabelMsg.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'frmEmail
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(514, 425)
		Me.Controls.Add(Me.StatusStrip1)
		Me.Controls.Add(Me.cmdTest)
		Me.Controls.Add(Me.cmdDefaults)
		Me.Controls.Add(Me.cmdCancel)
		Me.Controls.Add(Me.cmdOK)
		Me.Controls.Add(Me.GroupBox1)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "frmEmail"
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "Email Settings"
		Me.GroupBox1.ResumeLayout(False)
		Me.GroupBox1.PerformLayout()
		Me.StatusStrip1.ResumeLayout(False)
		Me.StatusStrip1.PerformLayout()
		Me.ResumeLayout(False)
		Me.PerformLayout()
	End Sub
#End Region
End Class
