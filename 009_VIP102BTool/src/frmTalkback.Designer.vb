<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTalkback
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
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
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.cmdCopy = New System.Windows.Forms.Button
		Me.cmdCancel = New System.Windows.Forms.Button
		Me.GroupBox1 = New System.Windows.Forms.GroupBox
		Me.txtThreshold = New System.Windows.Forms.TextBox
		Me.cboXmtDelay = New System.Windows.Forms.ComboBox
		Me.cboHoldTime = New System.Windows.Forms.ComboBox
		Me.cboDoorTime = New System.Windows.Forms.ComboBox
		Me.lblXmtDelay = New System.Windows.Forms.Label
		Me.lblThreshold = New System.Windows.Forms.Label
		Me.lblDoorTime = New System.Windows.Forms.Label
		Me.lblHoldTime = New System.Windows.Forms.Label
		Me.cmdDefaults = New System.Windows.Forms.Button
		Me.cmdApply = New System.Windows.Forms.Button
		Me.PanelButtons = New System.Windows.Forms.Panel
		Me.GroupBox1.SuspendLayout()
		Me.PanelButtons.SuspendLayout()
		Me.SuspendLayout()
		'
		'cmdCopy
		'
		Me.cmdCopy.Location = New System.Drawing.Point(143, 7)
		Me.cmdCopy.Name = "cmdCopy"
		Me.cmdCopy.Size = New System.Drawing.Size(78, 24)
		Me.cmdCopy.TabIndex = 1
		Me.cmdCopy.Text = "C&opy"
		'
		'cmdCancel
		'
		Me.cmdCancel.Image = My.Resources.Resources.CancelSmall
		Me.cmdCancel.Location = New System.Drawing.Point(311, 7)
		Me.cmdCancel.Name = "cmdCancel"
		Me.cmdCancel.Size = New System.Drawing.Size(78, 24)
		Me.cmdCancel.TabIndex = 3
		Me.cmdCancel.Text = "&Cancel"
		Me.cmdCancel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
		Me.cmdCancel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
		'
		'GroupBox1
		'
		Me.GroupBox1.Controls.Add(Me.txtThreshold)
		Me.GroupBox1.Controls.Add(Me.cboXmtDelay)
		Me.GroupBox1.Controls.Add(Me.cboHoldTime)
		Me.GroupBox1.Controls.Add(Me.cboDoorTime)
		Me.GroupBox1.Controls.Add(Me.lblXmtDelay)
		Me.GroupBox1.Controls.Add(Me.lblThreshold)
		Me.GroupBox1.Controls.Add(Me.lblDoorTime)
		Me.GroupBox1.Controls.Add(Me.lblHoldTime)
		Me.GroupBox1.Location = New System.Drawing.Point(16, 16)
		Me.GroupBox1.Name = "GroupBox1"
		Me.GroupBox1.Size = New System.Drawing.Size(384, 186)
		Me.GroupBox1.TabIndex = 0
		Me.GroupBox1.TabStop = False
		'
		'txtThreshold
		'
		Me.txtThreshold.Location = New System.Drawing.Point(206, 64)
		Me.txtThreshold.Name = "txtThreshold"
		Me.txtThreshold.Size = New System.Drawing.Size(158, 20)
		Me.txtThreshold.TabIndex = 1
		'
		'cboXmtDelay
		'
		Me.cboXmtDelay.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cboXmtDelay.FormattingEnabled = True
		Me.cboXmtDelay.Location = New System.Drawing.Point(206, 102)
		Me.cboXmtDelay.Name = "cboXmtDelay"
		Me.cboXmtDelay.Size = New System.Drawing.Size(158, 21)
		Me.cboXmtDelay.TabIndex = 2
		'
		'cboHoldTime
		'
		Me.cboHoldTime.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cboHoldTime.FormattingEnabled = True
		Me.cboHoldTime.Location = New System.Drawing.Point(206, 26)
		Me.cboHoldTime.Name = "cboHoldTime"
		Me.cboHoldTime.Size = New System.Drawing.Size(158, 21)
		Me.cboHoldTime.TabIndex = 0
		'
		'cboDoorTime
		'
		Me.cboDoorTime.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cboDoorTime.FormattingEnabled = True
		Me.cboDoorTime.Location = New System.Drawing.Point(206, 139)
		Me.cboDoorTime.Name = "cboDoorTime"
		Me.cboDoorTime.Size = New System.Drawing.Size(158, 21)
		Me.cboDoorTime.TabIndex = 3
		'
		'lblXmtDelay
		'
		Me.lblXmtDelay.Location = New System.Drawing.Point(16, 102)
		Me.lblXmtDelay.Name = "lblXmtDelay"
		Me.lblXmtDelay.Size = New System.Drawing.Size(175, 20)
		Me.lblXmtDelay.TabIndex = 6
		Me.lblXmtDelay.Text = "Transmit Delay:"
		Me.lblXmtDelay.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'lblThreshold
		'
		Me.lblThreshold.Location = New System.Drawing.Point(16, 64)
		Me.lblThreshold.Name = "lblThreshold"
		Me.lblThreshold.Size = New System.Drawing.Size(175, 20)
		Me.lblThreshold.TabIndex = 5
		Me.lblThreshold.Text = "Threshold:"
		Me.lblThreshold.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'lblDoorTime
		'
		Me.lblDoorTime.Location = New System.Drawing.Point(16, 139)
		Me.lblDoorTime.Name = "lblDoorTime"
		Me.lblDoorTime.Size = New System.Drawing.Size(175, 30)
		Me.lblDoorTime.TabIndex = 7
		Me.lblDoorTime.Text = "Door Unlock Relay Activation Time (seconds):"
		'
		'lblHoldTime
		'
		Me.lblHoldTime.Location = New System.Drawing.Point(16, 26)
		Me.lblHoldTime.Name = "lblHoldTime"
		Me.lblHoldTime.Size = New System.Drawing.Size(175, 20)
		Me.lblHoldTime.TabIndex = 4
		Me.lblHoldTime.Text = "Hold Time:"
		Me.lblHoldTime.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'cmdDefaults
		'
		Me.cmdDefaults.Location = New System.Drawing.Point(5, 7)
		Me.cmdDefaults.Name = "cmdDefaults"
		Me.cmdDefaults.Size = New System.Drawing.Size(78, 23)
		Me.cmdDefaults.TabIndex = 0
		Me.cmdDefaults.Text = "&Defaults"
		'
		'cmdApply
		'
		Me.cmdApply.Image = My.Resources.Resources.ApplySmall
		Me.cmdApply.Location = New System.Drawing.Point(227, 7)
		Me.cmdApply.Name = "cmdApply"
		Me.cmdApply.Size = New System.Drawing.Size(78, 24)
		Me.cmdApply.TabIndex = 2
		Me.cmdApply.Text = "&Apply"
		Me.cmdApply.TextAlign = System.Drawing.ContentAlignment.MiddleRight
		Me.cmdApply.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
		'
		'PanelButtons
		'
		Me.PanelButtons.Controls.Add(Me.cmdApply)
		Me.PanelButtons.Controls.Add(Me.cmdCancel)
		Me.PanelButtons.Controls.Add(Me.cmdDefaults)
		Me.PanelButtons.Controls.Add(Me.cmdCopy)
		Me.PanelButtons.Location = New System.Drawing.Point(11, 209)
		Me.PanelButtons.Name = "PanelButtons"
		Me.PanelButtons.Size = New System.Drawing.Size(397, 39)
		Me.PanelButtons.TabIndex = 1
		'
		'frmTalkback
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(419, 260)
		Me.Controls.Add(Me.GroupBox1)
		Me.Controls.Add(Me.PanelButtons)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
		Me.Name = "frmTalkback"
		Me.ShowInTaskbar = False
		Me.Text = "frmTalkback"
		Me.GroupBox1.ResumeLayout(False)
		Me.GroupBox1.PerformLayout()
		Me.PanelButtons.ResumeLayout(False)
		Me.ResumeLayout(False)

	End Sub
    Friend WithEvents cmdCopy As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents cmdDefaults As System.Windows.Forms.Button
    Friend WithEvents lblDoorTime As System.Windows.Forms.Label
    Friend WithEvents lblXmtDelay As System.Windows.Forms.Label
    Friend WithEvents lblThreshold As System.Windows.Forms.Label
    Friend WithEvents lblHoldTime As System.Windows.Forms.Label
    Friend WithEvents txtThreshold As System.Windows.Forms.TextBox
    Friend WithEvents cboXmtDelay As System.Windows.Forms.ComboBox
    Friend WithEvents cboHoldTime As System.Windows.Forms.ComboBox
    Friend WithEvents cboDoorTime As System.Windows.Forms.ComboBox
    Friend WithEvents cmdApply As System.Windows.Forms.Button
    Friend WithEvents PanelButtons As System.Windows.Forms.Panel
#End Region 
End Class
