<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmOptions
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
        Me.components = New System.ComponentModel.Container()
        Me.gbPrompt = New System.Windows.Forms.GroupBox()
        Me.chkFeatureConflicts = New System.Windows.Forms.CheckBox()
        Me.chkWaitForReset = New System.Windows.Forms.CheckBox()
        Me.chkResetConfirm = New System.Windows.Forms.CheckBox()
        Me.chkUpdateConfirm = New System.Windows.Forms.CheckBox()
        Me.chkScanConfirm = New System.Windows.Forms.CheckBox()
        Me.chkUpdateConflicts = New System.Windows.Forms.CheckBox()
        Me.chkScanConflicts = New System.Windows.Forms.CheckBox()
        Me.chkScanPrompt = New System.Windows.Forms.CheckBox()
        Me.chkClearIgnore = New System.Windows.Forms.CheckBox()
        Me.cmdSettings = New System.Windows.Forms.Button()
        Me.chkViewStartup = New System.Windows.Forms.CheckBox()
        Me.chkViewSubnets = New System.Windows.Forms.CheckBox()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdDefaults = New System.Windows.Forms.Button()
        Me.gbMRU = New System.Windows.Forms.GroupBox()
        Me.cmdClear = New System.Windows.Forms.Button()
        Me.cboNumEntries = New System.Windows.Forms.ComboBox()
        Me.lblNumEntries = New System.Windows.Forms.Label()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPrompts = New System.Windows.Forms.TabPage()
        Me.TabStartup = New System.Windows.Forms.TabPage()
        Me.gbStartup = New System.Windows.Forms.GroupBox()
        Me.chkClearCSR = New System.Windows.Forms.CheckBox()
        Me.chkClearFilters = New System.Windows.Forms.CheckBox()
        Me.chkClearJobInfo = New System.Windows.Forms.CheckBox()
        Me.chkClearToolSettings = New System.Windows.Forms.CheckBox()
        Me.chkClearNetworks = New System.Windows.Forms.CheckBox()
        Me.lblClear = New System.Windows.Forms.Label()
        Me.TabMisc = New System.Windows.Forms.TabPage()
        Me.cmdProtocols = New System.Windows.Forms.Button()
        Me.gbMisc = New System.Windows.Forms.GroupBox()
        Me.chkUseFullShell = New System.Windows.Forms.CheckBox()
        Me.chkLegacyComm = New System.Windows.Forms.CheckBox()
        Me.txtUpdateSecs = New System.Windows.Forms.TextBox()
        Me.chkTarUpdates = New System.Windows.Forms.CheckBox()
        Me.chkPasswdFlag = New System.Windows.Forms.CheckBox()
        Me.lblUpdateSecs = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.gbPrompt.SuspendLayout()
        Me.gbMRU.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPrompts.SuspendLayout()
        Me.TabStartup.SuspendLayout()
        Me.gbStartup.SuspendLayout()
        Me.TabMisc.SuspendLayout()
        Me.gbMisc.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbPrompt
        '
        Me.gbPrompt.Controls.Add(Me.chkFeatureConflicts)
        Me.gbPrompt.Controls.Add(Me.chkWaitForReset)
        Me.gbPrompt.Controls.Add(Me.chkResetConfirm)
        Me.gbPrompt.Controls.Add(Me.chkUpdateConfirm)
        Me.gbPrompt.Controls.Add(Me.chkScanConfirm)
        Me.gbPrompt.Controls.Add(Me.chkUpdateConflicts)
        Me.gbPrompt.Controls.Add(Me.chkScanConflicts)
        Me.gbPrompt.Controls.Add(Me.chkScanPrompt)
        Me.gbPrompt.Location = New System.Drawing.Point(15, 15)
        Me.gbPrompt.Name = "gbPrompt"
        Me.gbPrompt.Size = New System.Drawing.Size(428, 328)
        Me.gbPrompt.TabIndex = 0
        Me.gbPrompt.TabStop = False
        '
        'chkFeatureConflicts
        '
        Me.chkFeatureConflicts.AutoSize = True
        Me.chkFeatureConflicts.Location = New System.Drawing.Point(15, 138)
        Me.chkFeatureConflicts.Name = "chkFeatureConflicts"
        Me.chkFeatureConflicts.Size = New System.Drawing.Size(221, 17)
        Me.chkFeatureConflicts.TabIndex = 4
        Me.chkFeatureConflicts.Text = "Show unrecognized features as a conflict"
        Me.chkFeatureConflicts.UseVisualStyleBackColor = True
        '
        'chkWaitForReset
        '
        Me.chkWaitForReset.AutoSize = True
        Me.chkWaitForReset.Location = New System.Drawing.Point(15, 46)
        Me.chkWaitForReset.Name = "chkWaitForReset"
        Me.chkWaitForReset.Size = New System.Drawing.Size(250, 17)
        Me.chkWaitForReset.TabIndex = 1
        Me.chkWaitForReset.Text = "Wait to receive beacons after devices are reset"
        '
        'chkResetConfirm
        '
        Me.chkResetConfirm.AutoSize = True
        Me.chkResetConfirm.Location = New System.Drawing.Point(15, 230)
        Me.chkResetConfirm.Name = "chkResetConfirm"
        Me.chkResetConfirm.Size = New System.Drawing.Size(183, 17)
        Me.chkResetConfirm.TabIndex = 7
        Me.chkResetConfirm.Text = "Ask for confirmation before resets"
        '
        'chkUpdateConfirm
        '
        Me.chkUpdateConfirm.AutoSize = True
        Me.chkUpdateConfirm.Location = New System.Drawing.Point(15, 205)
        Me.chkUpdateConfirm.Name = "chkUpdateConfirm"
        Me.chkUpdateConfirm.Size = New System.Drawing.Size(193, 17)
        Me.chkUpdateConfirm.TabIndex = 6
        Me.chkUpdateConfirm.Text = "Ask for confirmation before updates"
        '
        'chkScanConfirm
        '
        Me.chkScanConfirm.AutoSize = True
        Me.chkScanConfirm.Location = New System.Drawing.Point(15, 180)
        Me.chkScanConfirm.Name = "chkScanConfirm"
        Me.chkScanConfirm.Size = New System.Drawing.Size(183, 17)
        Me.chkScanConfirm.TabIndex = 5
        Me.chkScanConfirm.Text = "Ask for confirmation before scans"
        '
        'chkUpdateConflicts
        '
        Me.chkUpdateConflicts.AutoSize = True
        Me.chkUpdateConflicts.Location = New System.Drawing.Point(15, 113)
        Me.chkUpdateConflicts.Name = "chkUpdateConflicts"
        Me.chkUpdateConflicts.Size = New System.Drawing.Size(198, 17)
        Me.chkUpdateConflicts.TabIndex = 3
        Me.chkUpdateConflicts.Text = "Warn about conflicts before updates"
        '
        'chkScanConflicts
        '
        Me.chkScanConflicts.AutoSize = True
        Me.chkScanConflicts.Location = New System.Drawing.Point(15, 88)
        Me.chkScanConflicts.Name = "chkScanConflicts"
        Me.chkScanConflicts.Size = New System.Drawing.Size(195, 17)
        Me.chkScanConflicts.TabIndex = 2
        Me.chkScanConflicts.Text = "Show detected conflicts after scans"
        '
        'chkScanPrompt
        '
        Me.chkScanPrompt.AutoSize = True
        Me.chkScanPrompt.Location = New System.Drawing.Point(15, 21)
        Me.chkScanPrompt.Name = "chkScanPrompt"
        Me.chkScanPrompt.Size = New System.Drawing.Size(227, 17)
        Me.chkScanPrompt.TabIndex = 0
        Me.chkScanPrompt.Text = "Prompt before adding newly found devices"
        '
        'chkClearIgnore
        '
        Me.chkClearIgnore.AutoSize = True
        Me.chkClearIgnore.Location = New System.Drawing.Point(48, 190)
        Me.chkClearIgnore.Name = "chkClearIgnore"
        Me.chkClearIgnore.Size = New System.Drawing.Size(75, 17)
        Me.chkClearIgnore.TabIndex = 5
        Me.chkClearIgnore.Text = "Ignore List"
        '
        'cmdSettings
        '
        Me.cmdSettings.Location = New System.Drawing.Point(15, 311)
        Me.cmdSettings.Name = "cmdSettings"
        Me.cmdSettings.Size = New System.Drawing.Size(186, 32)
        Me.cmdSettings.TabIndex = 2
        Me.cmdSettings.Text = "Settings For Using Defaults"
        '
        'chkViewStartup
        '
        Me.chkViewStartup.AutoSize = True
        Me.chkViewStartup.Location = New System.Drawing.Point(15, 21)
        Me.chkViewStartup.Name = "chkViewStartup"
        Me.chkViewStartup.Size = New System.Drawing.Size(123, 17)
        Me.chkViewStartup.TabIndex = 0
        Me.chkViewStartup.Text = "View Startup Screen"
        '
        'chkViewSubnets
        '
        Me.chkViewSubnets.AutoSize = True
        Me.chkViewSubnets.Location = New System.Drawing.Point(15, 21)
        Me.chkViewSubnets.Name = "chkViewSubnets"
        Me.chkViewSubnets.Size = New System.Drawing.Size(177, 17)
        Me.chkViewSubnets.TabIndex = 0
        Me.chkViewSubnets.Text = "Sort devices by defined subnets"
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(127, 407)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 23)
        Me.cmdOK.TabIndex = 1
        Me.cmdOK.Text = "&OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.Location = New System.Drawing.Point(208, 407)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 2
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdDefaults
        '
        Me.cmdDefaults.Location = New System.Drawing.Point(289, 407)
        Me.cmdDefaults.Name = "cmdDefaults"
        Me.cmdDefaults.Size = New System.Drawing.Size(75, 23)
        Me.cmdDefaults.TabIndex = 3
        Me.cmdDefaults.Text = "&Defaults"
        Me.cmdDefaults.UseVisualStyleBackColor = True
        '
        'gbMRU
        '
        Me.gbMRU.Controls.Add(Me.cmdClear)
        Me.gbMRU.Controls.Add(Me.cboNumEntries)
        Me.gbMRU.Controls.Add(Me.lblNumEntries)
        Me.gbMRU.Location = New System.Drawing.Point(15, 224)
        Me.gbMRU.Name = "gbMRU"
        Me.gbMRU.Size = New System.Drawing.Size(428, 72)
        Me.gbMRU.TabIndex = 1
        Me.gbMRU.TabStop = False
        Me.gbMRU.Text = "Recent Snapshot Files"
        '
        'cmdClear
        '
        Me.cmdClear.Location = New System.Drawing.Point(285, 28)
        Me.cmdClear.Name = "cmdClear"
        Me.cmdClear.Size = New System.Drawing.Size(107, 23)
        Me.cmdClear.TabIndex = 1
        Me.cmdClear.Text = "Cl&ear List"
        Me.cmdClear.UseVisualStyleBackColor = True
        '
        'cboNumEntries
        '
        Me.cboNumEntries.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboNumEntries.FormattingEnabled = True
        Me.cboNumEntries.Location = New System.Drawing.Point(89, 29)
        Me.cboNumEntries.Name = "cboNumEntries"
        Me.cboNumEntries.Size = New System.Drawing.Size(180, 21)
        Me.cboNumEntries.TabIndex = 0
        '
        'lblNumEntries
        '
        Me.lblNumEntries.Location = New System.Drawing.Point(15, 28)
        Me.lblNumEntries.Name = "lblNumEntries"
        Me.lblNumEntries.Size = New System.Drawing.Size(68, 23)
        Me.lblNumEntries.TabIndex = 2
        Me.lblNumEntries.Text = "List Size:"
        Me.lblNumEntries.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPrompts)
        Me.TabControl1.Controls.Add(Me.TabStartup)
        Me.TabControl1.Controls.Add(Me.TabMisc)
        Me.TabControl1.Location = New System.Drawing.Point(12, 12)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(465, 386)
        Me.TabControl1.TabIndex = 0
        '
        'TabPrompts
        '
        Me.TabPrompts.Controls.Add(Me.gbPrompt)
        Me.TabPrompts.Location = New System.Drawing.Point(4, 22)
        Me.TabPrompts.Name = "TabPrompts"
        Me.TabPrompts.Size = New System.Drawing.Size(457, 360)
        Me.TabPrompts.TabIndex = 0
        Me.TabPrompts.Text = "Prompts"
        '
        'TabStartup
        '
        Me.TabStartup.Controls.Add(Me.gbStartup)
        Me.TabStartup.Location = New System.Drawing.Point(4, 22)
        Me.TabStartup.Name = "TabStartup"
        Me.TabStartup.Size = New System.Drawing.Size(457, 360)
        Me.TabStartup.TabIndex = 1
        Me.TabStartup.Text = "Startup"
        '
        'gbStartup
        '
        Me.gbStartup.Controls.Add(Me.chkClearCSR)
        Me.gbStartup.Controls.Add(Me.chkClearFilters)
        Me.gbStartup.Controls.Add(Me.chkClearJobInfo)
        Me.gbStartup.Controls.Add(Me.chkClearToolSettings)
        Me.gbStartup.Controls.Add(Me.chkClearNetworks)
        Me.gbStartup.Controls.Add(Me.lblClear)
        Me.gbStartup.Controls.Add(Me.chkClearIgnore)
        Me.gbStartup.Controls.Add(Me.chkViewStartup)
        Me.gbStartup.Location = New System.Drawing.Point(15, 15)
        Me.gbStartup.Name = "gbStartup"
        Me.gbStartup.Size = New System.Drawing.Size(428, 328)
        Me.gbStartup.TabIndex = 0
        Me.gbStartup.TabStop = False
        '
        'chkClearCSR
        '
        Me.chkClearCSR.AutoSize = True
        Me.chkClearCSR.Location = New System.Drawing.Point(48, 164)
        Me.chkClearCSR.Name = "chkClearCSR"
        Me.chkClearCSR.Size = New System.Drawing.Size(195, 17)
        Me.chkClearCSR.TabIndex = 4
        Me.chkClearCSR.Text = "Certificate Signing Request Settings"
        '
        'chkClearFilters
        '
        Me.chkClearFilters.AutoSize = True
        Me.chkClearFilters.Location = New System.Drawing.Point(48, 216)
        Me.chkClearFilters.Name = "chkClearFilters"
        Me.chkClearFilters.Size = New System.Drawing.Size(198, 17)
        Me.chkClearFilters.TabIndex = 6
        Me.chkClearFilters.Text = "Scan and Network Diagnostic Filters"
        '
        'chkClearJobInfo
        '
        Me.chkClearJobInfo.AutoSize = True
        Me.chkClearJobInfo.Location = New System.Drawing.Point(48, 138)
        Me.chkClearJobInfo.Name = "chkClearJobInfo"
        Me.chkClearJobInfo.Size = New System.Drawing.Size(159, 17)
        Me.chkClearJobInfo.TabIndex = 3
        Me.chkClearJobInfo.Text = "Job and Contact Information"
        '
        'chkClearToolSettings
        '
        Me.chkClearToolSettings.AutoSize = True
        Me.chkClearToolSettings.Location = New System.Drawing.Point(48, 112)
        Me.chkClearToolSettings.Name = "chkClearToolSettings"
        Me.chkClearToolSettings.Size = New System.Drawing.Size(131, 17)
        Me.chkClearToolSettings.TabIndex = 2
        Me.chkClearToolSettings.Text = "Tool Network Settings"
        '
        'chkClearNetworks
        '
        Me.chkClearNetworks.AutoSize = True
        Me.chkClearNetworks.Location = New System.Drawing.Point(48, 86)
        Me.chkClearNetworks.Name = "chkClearNetworks"
        Me.chkClearNetworks.Size = New System.Drawing.Size(118, 17)
        Me.chkClearNetworks.TabIndex = 1
        Me.chkClearNetworks.Text = "Network Definitions"
        '
        'lblClear
        '
        Me.lblClear.AutoSize = True
        Me.lblClear.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblClear.Location = New System.Drawing.Point(15, 60)
        Me.lblClear.Name = "lblClear"
        Me.lblClear.Size = New System.Drawing.Size(211, 13)
        Me.lblClear.TabIndex = 7
        Me.lblClear.Text = "Clear on Tool Startup and File Close :"
        '
        'TabMisc
        '
        Me.TabMisc.Controls.Add(Me.cmdProtocols)
        Me.TabMisc.Controls.Add(Me.cmdSettings)
        Me.TabMisc.Controls.Add(Me.gbMisc)
        Me.TabMisc.Controls.Add(Me.gbMRU)
        Me.TabMisc.Location = New System.Drawing.Point(4, 22)
        Me.TabMisc.Name = "TabMisc"
        Me.TabMisc.Size = New System.Drawing.Size(457, 360)
        Me.TabMisc.TabIndex = 2
        Me.TabMisc.Text = "Miscellaneous"
        '
        'cmdProtocols
        '
        Me.cmdProtocols.Image = My.Resources.Resources.ShieldGreenSmall
        Me.cmdProtocols.Location = New System.Drawing.Point(207, 311)
        Me.cmdProtocols.Name = "cmdProtocols"
        Me.cmdProtocols.Size = New System.Drawing.Size(236, 32)
        Me.cmdProtocols.TabIndex = 3
        Me.cmdProtocols.Text = "Communication Protocol Settings"
        Me.cmdProtocols.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdProtocols.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        'gbMisc
        '
        Me.gbMisc.Controls.Add(Me.chkUseFullShell)
        Me.gbMisc.Controls.Add(Me.chkLegacyComm)
        Me.gbMisc.Controls.Add(Me.txtUpdateSecs)
        Me.gbMisc.Controls.Add(Me.chkTarUpdates)
        Me.gbMisc.Controls.Add(Me.chkPasswdFlag)
        Me.gbMisc.Controls.Add(Me.chkViewSubnets)
        Me.gbMisc.Controls.Add(Me.lblUpdateSecs)
        Me.gbMisc.Location = New System.Drawing.Point(15, 15)
        Me.gbMisc.Name = "gbMisc"
        Me.gbMisc.Size = New System.Drawing.Size(428, 192)
        Me.gbMisc.TabIndex = 0
        Me.gbMisc.TabStop = False
        '
        'chkUseFullShell
        '
        Me.chkUseFullShell.AutoSize = True
        Me.chkUseFullShell.Location = New System.Drawing.Point(15, 121)
        Me.chkUseFullShell.Name = "chkUseFullShell"
        Me.chkUseFullShell.Size = New System.Drawing.Size(323, 17)
        Me.chkUseFullShell.TabIndex = 4
        Me.chkUseFullShell.Text = "Use Shell Session instead of Exec Channel for SSH commands"
        '
        'chkLegacyComm
        '
        Me.chkLegacyComm.AutoSize = True
        Me.chkLegacyComm.Location = New System.Drawing.Point(15, 96)
        Me.chkLegacyComm.Name = "chkLegacyComm"
        Me.chkLegacyComm.Size = New System.Drawing.Size(226, 17)
        Me.chkLegacyComm.TabIndex = 3
        Me.chkLegacyComm.Text = "Use legacy secure communication libraries"
        '
        'txtUpdateSecs
        '
        Me.txtUpdateSecs.Location = New System.Drawing.Point(192, 155)
        Me.txtUpdateSecs.Name = "txtUpdateSecs"
        Me.txtUpdateSecs.Size = New System.Drawing.Size(77, 20)
        Me.txtUpdateSecs.TabIndex = 5
        '
        'chkTarUpdates
        '
        Me.chkTarUpdates.AutoSize = True
        Me.chkTarUpdates.Location = New System.Drawing.Point(15, 71)
        Me.chkTarUpdates.Name = "chkTarUpdates"
        Me.chkTarUpdates.Size = New System.Drawing.Size(250, 17)
        Me.chkTarUpdates.TabIndex = 2
        Me.chkTarUpdates.Text = "Use TAR files for data updates when supported"
        '
        'chkPasswdFlag
        '
        Me.chkPasswdFlag.AutoSize = True
        Me.chkPasswdFlag.Location = New System.Drawing.Point(15, 46)
        Me.chkPasswdFlag.Name = "chkPasswdFlag"
        Me.chkPasswdFlag.Size = New System.Drawing.Size(212, 17)
        Me.chkPasswdFlag.TabIndex = 1
        Me.chkPasswdFlag.Text = "Offer to remember passwords by default"
        '
        'lblUpdateSecs
        '
        Me.lblUpdateSecs.AutoSize = True
        Me.lblUpdateSecs.Location = New System.Drawing.Point(15, 159)
        Me.lblUpdateSecs.Name = "lblUpdateSecs"
        Me.lblUpdateSecs.Size = New System.Drawing.Size(152, 13)
        Me.lblUpdateSecs.TabIndex = 6
        Me.lblUpdateSecs.Text = "Data Update Timeout ( secs ) :"
        '
        'frmOptions
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(489, 441)
        Me.Controls.Add(Me.cmdDefaults)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.TabControl1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmOptions"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Options"
        Me.gbPrompt.ResumeLayout(False)
        Me.gbPrompt.PerformLayout()
        Me.gbMRU.ResumeLayout(False)
        Me.TabControl1.ResumeLayout(False)
        Me.TabPrompts.ResumeLayout(False)
        Me.TabStartup.ResumeLayout(False)
        Me.gbStartup.ResumeLayout(False)
        Me.gbStartup.PerformLayout()
        Me.TabMisc.ResumeLayout(False)
        Me.gbMisc.ResumeLayout(False)
        Me.gbMisc.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gbPrompt As System.Windows.Forms.GroupBox
    Friend WithEvents chkScanPrompt As System.Windows.Forms.CheckBox
    Friend WithEvents chkScanConflicts As System.Windows.Forms.CheckBox
    Friend WithEvents chkViewStartup As System.Windows.Forms.CheckBox
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdDefaults As System.Windows.Forms.Button
    Friend WithEvents chkScanConfirm As System.Windows.Forms.CheckBox
    Friend WithEvents chkUpdateConflicts As System.Windows.Forms.CheckBox
    Friend WithEvents chkResetConfirm As System.Windows.Forms.CheckBox
    Friend WithEvents chkUpdateConfirm As System.Windows.Forms.CheckBox
    Friend WithEvents gbMRU As System.Windows.Forms.GroupBox
    Friend WithEvents lblNumEntries As System.Windows.Forms.Label
    Friend WithEvents cmdClear As System.Windows.Forms.Button
    Friend WithEvents cboNumEntries As System.Windows.Forms.ComboBox
    Friend WithEvents cmdSettings As System.Windows.Forms.Button
    Friend WithEvents chkClearIgnore As System.Windows.Forms.CheckBox
    Friend WithEvents chkViewSubnets As System.Windows.Forms.CheckBox
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPrompts As System.Windows.Forms.TabPage
    Friend WithEvents TabStartup As System.Windows.Forms.TabPage
    Friend WithEvents gbStartup As System.Windows.Forms.GroupBox
    Friend WithEvents TabMisc As System.Windows.Forms.TabPage
    Friend WithEvents gbMisc As System.Windows.Forms.GroupBox
    Friend WithEvents lblClear As System.Windows.Forms.Label
    Friend WithEvents chkClearNetworks As System.Windows.Forms.CheckBox
    Friend WithEvents chkClearToolSettings As System.Windows.Forms.CheckBox
    Friend WithEvents chkClearJobInfo As System.Windows.Forms.CheckBox
    Friend WithEvents chkPasswdFlag As System.Windows.Forms.CheckBox
    Friend WithEvents chkWaitForReset As System.Windows.Forms.CheckBox
    Friend WithEvents chkTarUpdates As System.Windows.Forms.CheckBox
    Friend WithEvents txtUpdateSecs As System.Windows.Forms.TextBox
    Friend WithEvents lblUpdateSecs As System.Windows.Forms.Label
    Friend WithEvents chkClearFilters As System.Windows.Forms.CheckBox
    Friend WithEvents chkFeatureConflicts As System.Windows.Forms.CheckBox
    Friend WithEvents cmdProtocols As System.Windows.Forms.Button
    Friend WithEvents chkClearCSR As System.Windows.Forms.CheckBox
    Friend WithEvents chkLegacyComm As System.Windows.Forms.CheckBox
    Friend WithEvents chkUseFullShell As System.Windows.Forms.CheckBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
End Class
