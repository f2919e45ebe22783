<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmNetworkLocal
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
	Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents txtV2AudioMcast As System.Windows.Forms.TextBox
    Friend WithEvents lblV2AudioMcast As System.Windows.Forms.Label
    Friend WithEvents txtV2AudioPort As System.Windows.Forms.TextBox
    Friend WithEvents txtV2CtlMcast As System.Windows.Forms.TextBox
    Friend WithEvents txtV2CtlPort As System.Windows.Forms.TextBox
    Friend WithEvents lblV2AudioPort As System.Windows.Forms.Label
    Friend WithEvents lblV2CtlMcast As System.Windows.Forms.Label
    Friend WithEvents lblV2CtlPort As System.Windows.Forms.Label
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdDefaults As System.Windows.Forms.Button
    Friend WithEvents lblTOSBits As System.Windows.Forms.Label
    Friend WithEvents cboTOSBits As System.Windows.Forms.ComboBox
    Friend WithEvents txtRcaCtlMcast As System.Windows.Forms.TextBox
    Friend WithEvents txtRcaCtlPort As System.Windows.Forms.TextBox
    Friend WithEvents lblRcaCtlPort As System.Windows.Forms.Label
    Friend WithEvents lblRcaCtlMcast As System.Windows.Forms.Label

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.cboTOSBits = New System.Windows.Forms.ComboBox()
        Me.lblTOSBits = New System.Windows.Forms.Label()
        Me.txtV2AudioMcast = New System.Windows.Forms.TextBox()
        Me.txtV2AudioPort = New System.Windows.Forms.TextBox()
        Me.txtV2CtlMcast = New System.Windows.Forms.TextBox()
        Me.txtV2CtlPort = New System.Windows.Forms.TextBox()
        Me.lblV2AudioPort = New System.Windows.Forms.Label()
        Me.lblV2CtlPort = New System.Windows.Forms.Label()
        Me.lblV2AudioMcast = New System.Windows.Forms.Label()
        Me.lblV2CtlMcast = New System.Windows.Forms.Label()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdDefaults = New System.Windows.Forms.Button()
        Me.txtRcaCtlMcast = New System.Windows.Forms.TextBox()
        Me.txtRcaCtlPort = New System.Windows.Forms.TextBox()
        Me.lblRcaCtlPort = New System.Windows.Forms.Label()
        Me.lblRcaCtlMcast = New System.Windows.Forms.Label()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.txtRcaCtlMcast)
        Me.GroupBox1.Controls.Add(Me.txtRcaCtlPort)
        Me.GroupBox1.Controls.Add(Me.lblRcaCtlPort)
        Me.GroupBox1.Controls.Add(Me.lblRcaCtlMcast)
        Me.GroupBox1.Controls.Add(Me.cboTOSBits)
        Me.GroupBox1.Controls.Add(Me.lblTOSBits)
        Me.GroupBox1.Controls.Add(Me.txtV2AudioMcast)
        Me.GroupBox1.Controls.Add(Me.txtV2AudioPort)
        Me.GroupBox1.Controls.Add(Me.txtV2CtlMcast)
        Me.GroupBox1.Controls.Add(Me.txtV2CtlPort)
        Me.GroupBox1.Controls.Add(Me.lblV2AudioPort)
        Me.GroupBox1.Controls.Add(Me.lblV2CtlPort)
        Me.GroupBox1.Controls.Add(Me.lblV2AudioMcast)
        Me.GroupBox1.Controls.Add(Me.lblV2CtlMcast)
        Me.GroupBox1.Location = New System.Drawing.Point(13, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(382, 234)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        '
        'cboTOSBits
        '
        Me.cboTOSBits.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboTOSBits.FormattingEnabled = True
        Me.cboTOSBits.Location = New System.Drawing.Point(151, 196)
        Me.cboTOSBits.Name = "cboTOSBits"
        Me.cboTOSBits.Size = New System.Drawing.Size(214, 21)
        Me.cboTOSBits.TabIndex = 6
        '
        'lblTOSBits
        '
        Me.lblTOSBits.Location = New System.Drawing.Point(13, 198)
        Me.lblTOSBits.Name = "lblTOSBits"
        Me.lblTOSBits.Size = New System.Drawing.Size(132, 16)
        Me.lblTOSBits.TabIndex = 13
        Me.lblTOSBits.Text = "DSCP Setting:"
        Me.lblTOSBits.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtV2AudioMcast
        '
        Me.txtV2AudioMcast.Location = New System.Drawing.Point(151, 19)
        Me.txtV2AudioMcast.MaxLength = 15
        Me.txtV2AudioMcast.Name = "txtV2AudioMcast"
        Me.txtV2AudioMcast.Size = New System.Drawing.Size(214, 20)
        Me.txtV2AudioMcast.TabIndex = 0
        '
        'txtV2AudioPort
        '
        Me.txtV2AudioPort.Location = New System.Drawing.Point(151, 43)
        Me.txtV2AudioPort.MaxLength = 5
        Me.txtV2AudioPort.Name = "txtV2AudioPort"
        Me.txtV2AudioPort.Size = New System.Drawing.Size(214, 20)
        Me.txtV2AudioPort.TabIndex = 1
        '
        'txtV2CtlMcast
        '
        Me.txtV2CtlMcast.Location = New System.Drawing.Point(151, 78)
        Me.txtV2CtlMcast.MaxLength = 15
        Me.txtV2CtlMcast.Name = "txtV2CtlMcast"
        Me.txtV2CtlMcast.Size = New System.Drawing.Size(214, 20)
        Me.txtV2CtlMcast.TabIndex = 2
        '
        'txtV2CtlPort
        '
        Me.txtV2CtlPort.Location = New System.Drawing.Point(151, 102)
        Me.txtV2CtlPort.MaxLength = 5
        Me.txtV2CtlPort.Name = "txtV2CtlPort"
        Me.txtV2CtlPort.Size = New System.Drawing.Size(214, 20)
        Me.txtV2CtlPort.TabIndex = 3
        '
        'lblV2AudioPort
        '
        Me.lblV2AudioPort.Location = New System.Drawing.Point(13, 45)
        Me.lblV2AudioPort.Name = "lblV2AudioPort"
        Me.lblV2AudioPort.Size = New System.Drawing.Size(132, 16)
        Me.lblV2AudioPort.TabIndex = 8
        Me.lblV2AudioPort.Text = "V2 Audio Port:"
        Me.lblV2AudioPort.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblV2CtlPort
        '
        Me.lblV2CtlPort.Location = New System.Drawing.Point(13, 104)
        Me.lblV2CtlPort.Name = "lblV2CtlPort"
        Me.lblV2CtlPort.Size = New System.Drawing.Size(132, 16)
        Me.lblV2CtlPort.TabIndex = 10
        Me.lblV2CtlPort.Text = "V2 Control Port:"
        Me.lblV2CtlPort.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblV2AudioMcast
        '
        Me.lblV2AudioMcast.Location = New System.Drawing.Point(13, 21)
        Me.lblV2AudioMcast.Name = "lblV2AudioMcast"
        Me.lblV2AudioMcast.Size = New System.Drawing.Size(132, 16)
        Me.lblV2AudioMcast.TabIndex = 7
        Me.lblV2AudioMcast.Text = "V2 Audio Address:"
        Me.lblV2AudioMcast.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblV2CtlMcast
        '
        Me.lblV2CtlMcast.Location = New System.Drawing.Point(13, 80)
        Me.lblV2CtlMcast.Name = "lblV2CtlMcast"
        Me.lblV2CtlMcast.Size = New System.Drawing.Size(132, 16)
        Me.lblV2CtlMcast.TabIndex = 9
        Me.lblV2CtlMcast.Text = "V2 Control Address:"
        Me.lblV2CtlMcast.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(164, 263)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(80, 25)
        Me.cmdCancel.TabIndex = 2
        Me.cmdCancel.Text = "&Cancel"
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(78, 263)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(80, 25)
        Me.cmdOK.TabIndex = 1
        Me.cmdOK.Text = "&OK"
        '
        'cmdDefaults
        '
        Me.cmdDefaults.Location = New System.Drawing.Point(250, 263)
        Me.cmdDefaults.Name = "cmdDefaults"
        Me.cmdDefaults.Size = New System.Drawing.Size(80, 25)
        Me.cmdDefaults.TabIndex = 3
        Me.cmdDefaults.Text = "&Defaults"
        '
        'txtRcaCtlMcast
        '
        Me.txtRcaCtlMcast.Location = New System.Drawing.Point(151, 137)
        Me.txtRcaCtlMcast.MaxLength = 15
        Me.txtRcaCtlMcast.Name = "txtRcaCtlMcast"
        Me.txtRcaCtlMcast.Size = New System.Drawing.Size(214, 20)
        Me.txtRcaCtlMcast.TabIndex = 4
        '
        'txtRcaCtlPort
        '
        Me.txtRcaCtlPort.Location = New System.Drawing.Point(151, 161)
        Me.txtRcaCtlPort.MaxLength = 5
        Me.txtRcaCtlPort.Name = "txtRcaCtlPort"
        Me.txtRcaCtlPort.Size = New System.Drawing.Size(214, 20)
        Me.txtRcaCtlPort.TabIndex = 5
        '
        'lblRcaCtlPort
        '
        Me.lblRcaCtlPort.Location = New System.Drawing.Point(13, 163)
        Me.lblRcaCtlPort.Name = "lblRcaCtlPort"
        Me.lblRcaCtlPort.Size = New System.Drawing.Size(132, 16)
        Me.lblRcaCtlPort.TabIndex = 12
        Me.lblRcaCtlPort.Text = "RCA Control Port:"
        Me.lblRcaCtlPort.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblRcaCtlMcast
        '
        Me.lblRcaCtlMcast.Location = New System.Drawing.Point(13, 139)
        Me.lblRcaCtlMcast.Name = "lblRcaCtlMcast"
        Me.lblRcaCtlMcast.Size = New System.Drawing.Size(132, 16)
        Me.lblRcaCtlMcast.TabIndex = 11
        Me.lblRcaCtlMcast.Text = "RCA Control Address:"
        Me.lblRcaCtlMcast.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'frmNetworkLocal
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(408, 303)
        Me.Controls.Add(Me.cmdDefaults)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmNetworkLocal"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Local Network Settings"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
#End Region
End Class
