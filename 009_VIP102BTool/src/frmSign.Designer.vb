<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSign
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.cmdDefaults = New System.Windows.Forms.Button()
        Me.cmdApply = New System.Windows.Forms.Button()
        Me.cmdCopy = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.gbSettings = New System.Windows.Forms.GroupBox()
        Me.cmdTimed = New System.Windows.Forms.Button()
        Me.rbTimed = New System.Windows.Forms.RadioButton()
        Me.rbSensor = New System.Windows.Forms.RadioButton()
        Me.rbFixed = New System.Windows.Forms.RadioButton()
        Me.cmdInformaCast = New System.Windows.Forms.Button()
        Me.cmdCountdown = New System.Windows.Forms.Button()
        Me.cboTextColor = New System.Windows.Forms.ComboBox()
        Me.lblTextColor = New System.Windows.Forms.Label()
        Me.PanelSensor = New System.Windows.Forms.Panel()
        Me.txtLowRaw = New System.Windows.Forms.TextBox()
        Me.lblEcoMinutes = New System.Windows.Forms.Label()
        Me.lblLowRaw = New System.Windows.Forms.Label()
        Me.lblHighRaw = New System.Windows.Forms.Label()
        Me.txtEcoMinutes = New System.Windows.Forms.TextBox()
        Me.lblMinBright = New System.Windows.Forms.Label()
        Me.lblMaxBright = New System.Windows.Forms.Label()
        Me.txtMaxBright = New System.Windows.Forms.TextBox()
        Me.txtMinBright = New System.Windows.Forms.TextBox()
        Me.txtHighRaw = New System.Windows.Forms.TextBox()
        Me.chkEcoMode = New System.Windows.Forms.CheckBox()
        Me.PanelFixed = New System.Windows.Forms.Panel()
        Me.txtFixedBright = New System.Windows.Forms.TextBox()
        Me.lblFixedBright = New System.Windows.Forms.Label()
        Me.PanelButtons = New System.Windows.Forms.Panel()
        Me.cboLanguage = New System.Windows.Forms.ComboBox()
        Me.lblLanguage = New System.Windows.Forms.Label()
        Me.gbSettings.SuspendLayout()
        Me.PanelSensor.SuspendLayout()
        Me.PanelFixed.SuspendLayout()
        Me.PanelButtons.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdDefaults
        '
        Me.cmdDefaults.Location = New System.Drawing.Point(8, 4)
        Me.cmdDefaults.Name = "cmdDefaults"
        Me.cmdDefaults.Size = New System.Drawing.Size(78, 24)
        Me.cmdDefaults.TabIndex = 0
        Me.cmdDefaults.Text = "&Defaults"
        '
        'cmdApply
        '
        Me.cmdApply.Image = My.Resources.Resources.ApplySmall
        Me.cmdApply.Location = New System.Drawing.Point(226, 4)
        Me.cmdApply.Name = "cmdApply"
        Me.cmdApply.Size = New System.Drawing.Size(78, 24)
        Me.cmdApply.TabIndex = 2
        Me.cmdApply.Text = "&Apply"
        Me.cmdApply.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdApply.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        'cmdCopy
        '
        Me.cmdCopy.Location = New System.Drawing.Point(142, 4)
        Me.cmdCopy.Name = "cmdCopy"
        Me.cmdCopy.Size = New System.Drawing.Size(78, 24)
        Me.cmdCopy.TabIndex = 1
        Me.cmdCopy.Text = "C&opy"
        '
        'cmdCancel
        '
        Me.cmdCancel.Image = My.Resources.Resources.CancelSmall
        Me.cmdCancel.Location = New System.Drawing.Point(314, 4)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(78, 24)
        Me.cmdCancel.TabIndex = 3
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdCancel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        'gbSettings
        '
        Me.gbSettings.Controls.Add(Me.cboLanguage)
        Me.gbSettings.Controls.Add(Me.lblLanguage)
        Me.gbSettings.Controls.Add(Me.cmdTimed)
        Me.gbSettings.Controls.Add(Me.rbTimed)
        Me.gbSettings.Controls.Add(Me.rbSensor)
        Me.gbSettings.Controls.Add(Me.rbFixed)
        Me.gbSettings.Controls.Add(Me.cmdInformaCast)
        Me.gbSettings.Controls.Add(Me.cmdCountdown)
        Me.gbSettings.Controls.Add(Me.cboTextColor)
        Me.gbSettings.Controls.Add(Me.lblTextColor)
        Me.gbSettings.Controls.Add(Me.PanelSensor)
        Me.gbSettings.Controls.Add(Me.PanelFixed)
        Me.gbSettings.Location = New System.Drawing.Point(16, 16)
        Me.gbSettings.Name = "gbSettings"
        Me.gbSettings.Size = New System.Drawing.Size(384, 433)
        Me.gbSettings.TabIndex = 0
        Me.gbSettings.TabStop = False
        '
        'cmdTimed
        '
        Me.cmdTimed.Location = New System.Drawing.Point(193, 340)
        Me.cmdTimed.Name = "cmdTimed"
        Me.cmdTimed.Size = New System.Drawing.Size(173, 23)
        Me.cmdTimed.TabIndex = 7
        Me.cmdTimed.Text = "Adjust Timings"
        '
        'rbTimed
        '
        Me.rbTimed.AutoSize = True
        Me.rbTimed.Location = New System.Drawing.Point(17, 343)
        Me.rbTimed.Name = "rbTimed"
        Me.rbTimed.Size = New System.Drawing.Size(106, 17)
        Me.rbTimed.TabIndex = 6
        Me.rbTimed.TabStop = True
        Me.rbTimed.Text = "Timed Brightness"
        '
        'rbSensor
        '
        Me.rbSensor.AutoSize = True
        Me.rbSensor.Location = New System.Drawing.Point(17, 145)
        Me.rbSensor.Name = "rbSensor"
        Me.rbSensor.Size = New System.Drawing.Size(106, 17)
        Me.rbSensor.TabIndex = 4
        Me.rbSensor.TabStop = True
        Me.rbSensor.Text = "Use Light Sensor"
        '
        'rbFixed
        '
        Me.rbFixed.AutoSize = True
        Me.rbFixed.Location = New System.Drawing.Point(17, 79)
        Me.rbFixed.Name = "rbFixed"
        Me.rbFixed.Size = New System.Drawing.Size(102, 17)
        Me.rbFixed.TabIndex = 2
        Me.rbFixed.TabStop = True
        Me.rbFixed.Text = "Fixed Brightness"
        '
        'cmdInformaCast
        '
        Me.cmdInformaCast.Location = New System.Drawing.Point(134, 395)
        Me.cmdInformaCast.Name = "cmdInformaCast"
        Me.cmdInformaCast.Size = New System.Drawing.Size(107, 23)
        Me.cmdInformaCast.TabIndex = 8
        Me.cmdInformaCast.Text = "InformaCast"
        Me.cmdInformaCast.Visible = False
        '
        'cmdCountdown
        '
        Me.cmdCountdown.Location = New System.Drawing.Point(259, 395)
        Me.cmdCountdown.Name = "cmdCountdown"
        Me.cmdCountdown.Size = New System.Drawing.Size(107, 23)
        Me.cmdCountdown.TabIndex = 9
        Me.cmdCountdown.Text = "Countdown"
        Me.cmdCountdown.Visible = False
        '
        'cboTextColor
        '
        Me.cboTextColor.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboTextColor.Location = New System.Drawing.Point(193, 19)
        Me.cboTextColor.MaxDropDownItems = 30
        Me.cboTextColor.Name = "cboTextColor"
        Me.cboTextColor.Size = New System.Drawing.Size(173, 21)
        Me.cboTextColor.TabIndex = 0
        Me.cboTextColor.Visible = False
        '
        'lblTextColor
        '
        Me.lblTextColor.AutoSize = True
        Me.lblTextColor.Location = New System.Drawing.Point(17, 23)
        Me.lblTextColor.Name = "lblTextColor"
        Me.lblTextColor.Size = New System.Drawing.Size(112, 13)
        Me.lblTextColor.TabIndex = 10
        Me.lblTextColor.Text = "Secondary Text Color:"
        Me.lblTextColor.Visible = False
        '
        'PanelSensor
        '
        Me.PanelSensor.Controls.Add(Me.txtLowRaw)
        Me.PanelSensor.Controls.Add(Me.lblEcoMinutes)
        Me.PanelSensor.Controls.Add(Me.lblLowRaw)
        Me.PanelSensor.Controls.Add(Me.lblHighRaw)
        Me.PanelSensor.Controls.Add(Me.txtEcoMinutes)
        Me.PanelSensor.Controls.Add(Me.lblMinBright)
        Me.PanelSensor.Controls.Add(Me.lblMaxBright)
        Me.PanelSensor.Controls.Add(Me.txtMaxBright)
        Me.PanelSensor.Controls.Add(Me.txtMinBright)
        Me.PanelSensor.Controls.Add(Me.txtHighRaw)
        Me.PanelSensor.Controls.Add(Me.chkEcoMode)
        Me.PanelSensor.Location = New System.Drawing.Point(37, 171)
        Me.PanelSensor.Name = "PanelSensor"
        Me.PanelSensor.Size = New System.Drawing.Size(341, 156)
        Me.PanelSensor.TabIndex = 5
        '
        'txtLowRaw
        '
        Me.txtLowRaw.Location = New System.Drawing.Point(156, 96)
        Me.txtLowRaw.Name = "txtLowRaw"
        Me.txtLowRaw.Size = New System.Drawing.Size(173, 20)
        Me.txtLowRaw.TabIndex = 3
        '
        'lblEcoMinutes
        '
        Me.lblEcoMinutes.AutoSize = True
        Me.lblEcoMinutes.Location = New System.Drawing.Point(188, 130)
        Me.lblEcoMinutes.Name = "lblEcoMinutes"
        Me.lblEcoMinutes.Size = New System.Drawing.Size(47, 13)
        Me.lblEcoMinutes.TabIndex = 10
        Me.lblEcoMinutes.Text = "Minutes:"
        '
        'lblLowRaw
        '
        Me.lblLowRaw.AutoSize = True
        Me.lblLowRaw.Location = New System.Drawing.Point(9, 100)
        Me.lblLowRaw.Name = "lblLowRaw"
        Me.lblLowRaw.Size = New System.Drawing.Size(66, 13)
        Me.lblLowRaw.TabIndex = 9
        Me.lblLowRaw.Text = "Sensor Low:"
        '
        'lblHighRaw
        '
        Me.lblHighRaw.AutoSize = True
        Me.lblHighRaw.Location = New System.Drawing.Point(9, 70)
        Me.lblHighRaw.Name = "lblHighRaw"
        Me.lblHighRaw.Size = New System.Drawing.Size(68, 13)
        Me.lblHighRaw.TabIndex = 8
        Me.lblHighRaw.Text = "Sensor High:"
        '
        'txtEcoMinutes
        '
        Me.txtEcoMinutes.Location = New System.Drawing.Point(289, 126)
        Me.txtEcoMinutes.Name = "txtEcoMinutes"
        Me.txtEcoMinutes.Size = New System.Drawing.Size(40, 20)
        Me.txtEcoMinutes.TabIndex = 5
        '
        'lblMinBright
        '
        Me.lblMinBright.AutoSize = True
        Me.lblMinBright.Location = New System.Drawing.Point(9, 40)
        Me.lblMinBright.Name = "lblMinBright"
        Me.lblMinBright.Size = New System.Drawing.Size(79, 13)
        Me.lblMinBright.TabIndex = 7
        Me.lblMinBright.Text = "Min Brightness:"
        '
        'lblMaxBright
        '
        Me.lblMaxBright.AutoSize = True
        Me.lblMaxBright.Location = New System.Drawing.Point(9, 10)
        Me.lblMaxBright.Name = "lblMaxBright"
        Me.lblMaxBright.Size = New System.Drawing.Size(82, 13)
        Me.lblMaxBright.TabIndex = 6
        Me.lblMaxBright.Text = "Max Brightness:"
        '
        'txtMaxBright
        '
        Me.txtMaxBright.Location = New System.Drawing.Point(156, 6)
        Me.txtMaxBright.Name = "txtMaxBright"
        Me.txtMaxBright.Size = New System.Drawing.Size(173, 20)
        Me.txtMaxBright.TabIndex = 0
        '
        'txtMinBright
        '
        Me.txtMinBright.Location = New System.Drawing.Point(156, 36)
        Me.txtMinBright.Name = "txtMinBright"
        Me.txtMinBright.Size = New System.Drawing.Size(173, 20)
        Me.txtMinBright.TabIndex = 1
        '
        'txtHighRaw
        '
        Me.txtHighRaw.Location = New System.Drawing.Point(156, 66)
        Me.txtHighRaw.Name = "txtHighRaw"
        Me.txtHighRaw.Size = New System.Drawing.Size(173, 20)
        Me.txtHighRaw.TabIndex = 2
        '
        'chkEcoMode
        '
        Me.chkEcoMode.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkEcoMode.Location = New System.Drawing.Point(9, 124)
        Me.chkEcoMode.Name = "chkEcoMode"
        Me.chkEcoMode.Size = New System.Drawing.Size(162, 24)
        Me.chkEcoMode.TabIndex = 4
        Me.chkEcoMode.Text = "Enable Eco Mode:"
        Me.chkEcoMode.UseVisualStyleBackColor = True
        '
        'PanelFixed
        '
        Me.PanelFixed.Controls.Add(Me.txtFixedBright)
        Me.PanelFixed.Controls.Add(Me.lblFixedBright)
        Me.PanelFixed.Location = New System.Drawing.Point(37, 105)
        Me.PanelFixed.Name = "PanelFixed"
        Me.PanelFixed.Size = New System.Drawing.Size(341, 32)
        Me.PanelFixed.TabIndex = 3
        '
        'txtFixedBright
        '
        Me.txtFixedBright.Location = New System.Drawing.Point(156, 6)
        Me.txtFixedBright.Name = "txtFixedBright"
        Me.txtFixedBright.Size = New System.Drawing.Size(173, 20)
        Me.txtFixedBright.TabIndex = 0
        '
        'lblFixedBright
        '
        Me.lblFixedBright.AutoSize = True
        Me.lblFixedBright.Location = New System.Drawing.Point(9, 10)
        Me.lblFixedBright.Name = "lblFixedBright"
        Me.lblFixedBright.Size = New System.Drawing.Size(83, 13)
        Me.lblFixedBright.TabIndex = 1
        Me.lblFixedBright.Text = "Sign Brightness:"
        '
        'PanelButtons
        '
        Me.PanelButtons.Controls.Add(Me.cmdDefaults)
        Me.PanelButtons.Controls.Add(Me.cmdCancel)
        Me.PanelButtons.Controls.Add(Me.cmdApply)
        Me.PanelButtons.Controls.Add(Me.cmdCopy)
        Me.PanelButtons.Location = New System.Drawing.Point(8, 455)
        Me.PanelButtons.Name = "PanelButtons"
        Me.PanelButtons.Size = New System.Drawing.Size(401, 32)
        Me.PanelButtons.TabIndex = 1
        '
        'cboLanguage
        '
        Me.cboLanguage.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboLanguage.Location = New System.Drawing.Point(193, 46)
        Me.cboLanguage.MaxDropDownItems = 30
        Me.cboLanguage.Name = "cboLanguage"
        Me.cboLanguage.Size = New System.Drawing.Size(173, 21)
        Me.cboLanguage.TabIndex = 1
        Me.cboLanguage.Visible = False
        '
        'lblLanguage
        '
        Me.lblLanguage.AutoSize = True
        Me.lblLanguage.Location = New System.Drawing.Point(17, 50)
        Me.lblLanguage.Name = "lblLanguage"
        Me.lblLanguage.Size = New System.Drawing.Size(82, 13)
        Me.lblLanguage.TabIndex = 11
        Me.lblLanguage.Text = "Sign Language:"
        Me.lblLanguage.Visible = False
        '
        'frmSign
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(417, 498)
        Me.ControlBox = False
        Me.Controls.Add(Me.gbSettings)
        Me.Controls.Add(Me.PanelButtons)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "frmSign"
        Me.ShowInTaskbar = False
        Me.Text = "frmSign"
        Me.gbSettings.ResumeLayout(False)
        Me.gbSettings.PerformLayout()
        Me.PanelSensor.ResumeLayout(False)
        Me.PanelSensor.PerformLayout()
        Me.PanelFixed.ResumeLayout(False)
        Me.PanelFixed.PerformLayout()
        Me.PanelButtons.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cmdDefaults As System.Windows.Forms.Button
    Friend WithEvents cmdApply As System.Windows.Forms.Button
    Friend WithEvents cmdCopy As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents gbSettings As System.Windows.Forms.GroupBox
    Friend WithEvents chkEcoMode As System.Windows.Forms.CheckBox
    Friend WithEvents txtLowRaw As System.Windows.Forms.TextBox
    Friend WithEvents txtHighRaw As System.Windows.Forms.TextBox
    Friend WithEvents txtMinBright As System.Windows.Forms.TextBox
    Friend WithEvents txtMaxBright As System.Windows.Forms.TextBox
    Friend WithEvents lblLowRaw As System.Windows.Forms.Label
    Friend WithEvents lblHighRaw As System.Windows.Forms.Label
    Friend WithEvents lblMinBright As System.Windows.Forms.Label
    Friend WithEvents lblMaxBright As System.Windows.Forms.Label
    Friend WithEvents cboTextColor As System.Windows.Forms.ComboBox
    Friend WithEvents lblTextColor As System.Windows.Forms.Label
    Friend WithEvents cmdCountdown As System.Windows.Forms.Button
    Friend WithEvents cmdInformaCast As System.Windows.Forms.Button
    Friend WithEvents txtEcoMinutes As System.Windows.Forms.TextBox
    Friend WithEvents lblEcoMinutes As System.Windows.Forms.Label
    Friend WithEvents rbSensor As System.Windows.Forms.RadioButton
    Friend WithEvents txtFixedBright As System.Windows.Forms.TextBox
    Friend WithEvents lblFixedBright As System.Windows.Forms.Label
    Friend WithEvents rbFixed As System.Windows.Forms.RadioButton
    Friend WithEvents PanelSensor As System.Windows.Forms.Panel
    Friend WithEvents cmdTimed As System.Windows.Forms.Button
    Friend WithEvents rbTimed As System.Windows.Forms.RadioButton
    Friend WithEvents PanelFixed As System.Windows.Forms.Panel
    Friend WithEvents PanelButtons As System.Windows.Forms.Panel
    Friend WithEvents cboLanguage As System.Windows.Forms.ComboBox
    Friend WithEvents lblLanguage As System.Windows.Forms.Label
End Class
