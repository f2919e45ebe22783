<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPolycom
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
	Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.cmdApply = New System.Windows.Forms.Button
        Me.cmdCopy = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.gbSettings = New System.Windows.Forms.GroupBox
        Me.cmdDefaults = New System.Windows.Forms.Button
        Me.txtPort = New System.Windows.Forms.TextBox
        Me.txtAddr = New System.Windows.Forms.TextBox
        Me.lblPort = New System.Windows.Forms.Label
        Me.lblAddr = New System.Windows.Forms.Label
        Me.gbGroups = New System.Windows.Forms.GroupBox
        Me.pbWarning = New System.Windows.Forms.PictureBox
        Me.cmdNext = New System.Windows.Forms.Button
        Me.cmdPrevious = New System.Windows.Forms.Button
        Me.lv1 = New System.Windows.Forms.ListView
        Me.cmdNone = New System.Windows.Forms.Button
        Me.cmdAll = New System.Windows.Forms.Button
        Me.cboChannel = New System.Windows.Forms.ComboBox
        Me.lblChannel = New System.Windows.Forms.Label
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.PanelButtons = New System.Windows.Forms.Panel
        Me.gbSettings.SuspendLayout()
        Me.gbGroups.SuspendLayout()
        CType(Me.pbWarning, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelButtons.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdApply
        '
        Me.cmdApply.Image = My.Resources.Resources.ApplySmall
        Me.cmdApply.Location = New System.Drawing.Point(377, 7)
        Me.cmdApply.Name = "cmdApply"
        Me.cmdApply.Size = New System.Drawing.Size(78, 24)
        Me.cmdApply.TabIndex = 1
        Me.cmdApply.Text = "&Apply"
        Me.cmdApply.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdApply.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        'cmdCopy
        '
        Me.cmdCopy.Location = New System.Drawing.Point(293, 7)
        Me.cmdCopy.Name = "cmdCopy"
        Me.cmdCopy.Size = New System.Drawing.Size(78, 24)
        Me.cmdCopy.TabIndex = 0
        Me.cmdCopy.Text = "C&opy"
        '
        'cmdCancel
        '
        Me.cmdCancel.Image = My.Resources.Resources.CancelSmall
        Me.cmdCancel.Location = New System.Drawing.Point(461, 7)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(78, 24)
        Me.cmdCancel.TabIndex = 2
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdCancel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        'gbSettings
        '
        Me.gbSettings.Controls.Add(Me.cmdDefaults)
        Me.gbSettings.Controls.Add(Me.txtPort)
        Me.gbSettings.Controls.Add(Me.txtAddr)
        Me.gbSettings.Controls.Add(Me.lblPort)
        Me.gbSettings.Controls.Add(Me.lblAddr)
        Me.gbSettings.Location = New System.Drawing.Point(16, 16)
        Me.gbSettings.Name = "gbSettings"
        Me.gbSettings.Size = New System.Drawing.Size(533, 96)
        Me.gbSettings.TabIndex = 0
        Me.gbSettings.TabStop = False
        Me.gbSettings.Text = "Settings"
        '
        'cmdDefaults
        '
        Me.cmdDefaults.Location = New System.Drawing.Point(402, 38)
        Me.cmdDefaults.Name = "cmdDefaults"
        Me.cmdDefaults.Size = New System.Drawing.Size(87, 23)
        Me.cmdDefaults.TabIndex = 2
        Me.cmdDefaults.Text = "&Defaults"
        '
        'txtPort
        '
        Me.txtPort.Location = New System.Drawing.Point(138, 52)
        Me.txtPort.Name = "txtPort"
        Me.txtPort.Size = New System.Drawing.Size(228, 20)
        Me.txtPort.TabIndex = 1
        '
        'txtAddr
        '
        Me.txtAddr.Location = New System.Drawing.Point(139, 26)
        Me.txtAddr.Name = "txtAddr"
        Me.txtAddr.Size = New System.Drawing.Size(228, 20)
        Me.txtAddr.TabIndex = 0
        '
        'lblPort
        '
        Me.lblPort.Location = New System.Drawing.Point(16, 52)
        Me.lblPort.Name = "lblPort"
        Me.lblPort.Size = New System.Drawing.Size(116, 20)
        Me.lblPort.TabIndex = 4
        Me.lblPort.Text = "Multicast Port:"
        Me.lblPort.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblAddr
        '
        Me.lblAddr.Location = New System.Drawing.Point(16, 26)
        Me.lblAddr.Name = "lblAddr"
        Me.lblAddr.Size = New System.Drawing.Size(117, 20)
        Me.lblAddr.TabIndex = 3
        Me.lblAddr.Text = "Multicast Address:"
        Me.lblAddr.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'gbGroups
        '
        Me.gbGroups.Controls.Add(Me.pbWarning)
        Me.gbGroups.Controls.Add(Me.cmdNext)
        Me.gbGroups.Controls.Add(Me.cmdPrevious)
        Me.gbGroups.Controls.Add(Me.lv1)
        Me.gbGroups.Controls.Add(Me.cmdNone)
        Me.gbGroups.Controls.Add(Me.cmdAll)
        Me.gbGroups.Controls.Add(Me.cboChannel)
        Me.gbGroups.Controls.Add(Me.lblChannel)
        Me.gbGroups.Location = New System.Drawing.Point(16, 127)
        Me.gbGroups.Name = "gbGroups"
        Me.gbGroups.Size = New System.Drawing.Size(533, 482)
        Me.gbGroups.TabIndex = 1
        Me.gbGroups.TabStop = False
        Me.gbGroups.Text = "Polycom Groups"
        '
        'pbWarning
        '
        Me.pbWarning.Image = My.Resources.Resources.WarningSmall
        Me.pbWarning.Location = New System.Drawing.Point(351, 26)
        Me.pbWarning.Name = "pbWarning"
        Me.pbWarning.Size = New System.Drawing.Size(16, 16)
        Me.pbWarning.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pbWarning.TabIndex = 58
        Me.pbWarning.TabStop = False
        Me.pbWarning.Visible = False
        '
        'cmdNext
        '
        Me.cmdNext.Image = My.Resources.Resources.NavNextSmall
        Me.cmdNext.Location = New System.Drawing.Point(316, 23)
        Me.cmdNext.Name = "cmdNext"
        Me.cmdNext.Size = New System.Drawing.Size(25, 23)
        Me.cmdNext.TabIndex = 2
        '
        'cmdPrevious
        '
        Me.cmdPrevious.Image = My.Resources.Resources.NavPreviousSmall
        Me.cmdPrevious.Location = New System.Drawing.Point(285, 23)
        Me.cmdPrevious.Name = "cmdPrevious"
        Me.cmdPrevious.Size = New System.Drawing.Size(25, 23)
        Me.cmdPrevious.TabIndex = 1
        '
        'lv1
        '
        Me.lv1.CheckBoxes = True
        Me.lv1.HideSelection = False
        Me.lv1.Location = New System.Drawing.Point(16, 62)
        Me.lv1.Name = "lv1"
        Me.lv1.Size = New System.Drawing.Size(500, 401)
        Me.lv1.TabIndex = 5
        Me.lv1.UseCompatibleStateImageBehavior = False
        Me.lv1.View = System.Windows.Forms.View.List
        '
        'cmdNone
        '
        Me.cmdNone.Location = New System.Drawing.Point(452, 23)
        Me.cmdNone.Name = "cmdNone"
        Me.cmdNone.Size = New System.Drawing.Size(64, 23)
        Me.cmdNone.TabIndex = 4
        Me.cmdNone.Text = "None"
        '
        'cmdAll
        '
        Me.cmdAll.Location = New System.Drawing.Point(382, 23)
        Me.cmdAll.Name = "cmdAll"
        Me.cmdAll.Size = New System.Drawing.Size(64, 23)
        Me.cmdAll.TabIndex = 3
        Me.cmdAll.Text = "All"
        '
        'cboChannel
        '
        Me.cboChannel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboChannel.Location = New System.Drawing.Point(77, 24)
        Me.cboChannel.Name = "cboChannel"
        Me.cboChannel.Size = New System.Drawing.Size(202, 21)
        Me.cboChannel.TabIndex = 0
        '
        'lblChannel
        '
        Me.lblChannel.Location = New System.Drawing.Point(16, 26)
        Me.lblChannel.Name = "lblChannel"
        Me.lblChannel.Size = New System.Drawing.Size(55, 16)
        Me.lblChannel.TabIndex = 6
        Me.lblChannel.Text = "Channel:"
        Me.lblChannel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ToolTip1
        '
        Me.ToolTip1.AutoPopDelay = 15000
        Me.ToolTip1.InitialDelay = 500
        Me.ToolTip1.ReshowDelay = 100
        '
        'PanelButtons
        '
        Me.PanelButtons.Controls.Add(Me.cmdApply)
        Me.PanelButtons.Controls.Add(Me.cmdCancel)
        Me.PanelButtons.Controls.Add(Me.cmdCopy)
        Me.PanelButtons.Location = New System.Drawing.Point(10, 616)
        Me.PanelButtons.Name = "PanelButtons"
        Me.PanelButtons.Size = New System.Drawing.Size(544, 37)
        Me.PanelButtons.TabIndex = 2
        '
        'frmPolycom
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(567, 665)
        Me.ControlBox = False
        Me.Controls.Add(Me.gbSettings)
        Me.Controls.Add(Me.gbGroups)
        Me.Controls.Add(Me.PanelButtons)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "frmPolycom"
        Me.ShowInTaskbar = False
        Me.Text = "frmPolycom"
        Me.gbSettings.ResumeLayout(False)
        Me.gbSettings.PerformLayout()
        Me.gbGroups.ResumeLayout(False)
        Me.gbGroups.PerformLayout()
        CType(Me.pbWarning, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelButtons.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cmdApply As System.Windows.Forms.Button
    Friend WithEvents cmdCopy As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents gbSettings As System.Windows.Forms.GroupBox
    Friend WithEvents lblPort As System.Windows.Forms.Label
    Friend WithEvents lblAddr As System.Windows.Forms.Label
    Friend WithEvents txtPort As System.Windows.Forms.TextBox
    Friend WithEvents txtAddr As System.Windows.Forms.TextBox
    Friend WithEvents cmdDefaults As System.Windows.Forms.Button
    Friend WithEvents gbGroups As System.Windows.Forms.GroupBox
    Friend WithEvents cmdNext As System.Windows.Forms.Button
    Friend WithEvents cmdPrevious As System.Windows.Forms.Button
    Friend WithEvents lv1 As System.Windows.Forms.ListView
    Friend WithEvents cmdNone As System.Windows.Forms.Button
    Friend WithEvents cmdAll As System.Windows.Forms.Button
    Friend WithEvents cboChannel As System.Windows.Forms.ComboBox
    Friend WithEvents lblChannel As System.Windows.Forms.Label
    Friend WithEvents pbWarning As System.Windows.Forms.PictureBox
    Friend WithEvents PanelButtons As System.Windows.Forms.Panel
#End Region
End Class
