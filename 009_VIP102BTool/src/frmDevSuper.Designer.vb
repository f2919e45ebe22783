<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmDevSuper
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    'It can be modified using the Visual Basic Form Editor.  Do not modify it 
    'using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        gbItems = New GroupBox()
        PanelItems = New Panel()
        cmdNone = New Button()
        cmdAll = New Button()
        cmdAdd = New Button()
        txtAddItem = New TextBox()
        lvAddr = New ListView()
        chDevice = New ColumnHeader()
        chAddr = New ColumnHeader()
        lvCode = New ListView()
        chDesc = New ColumnHeader()
        chCode = New ColumnHeader()
        PanelMsg = New Panel()
        lblMsg = New Label()
        cmdApply = New Button()
        cmdCancel = New Button()
        gbSettings = New GroupBox()
        txtSummaryPassMsg = New TextBox()
        txtSummaryFailMsg = New TextBox()
        chkSyslogSummary = New CheckBox()
        txtSyslogPassMsg = New TextBox()
        txtSyslogFailMsg = New TextBox()
        chkSyslogErrors = New CheckBox()
        cboFailThreshold = New ComboBox()
        cboMode = New ComboBox()
        chkEnabled = New CheckBox()
        lblSummaryPassMsg = New Label()
        lblSummaryFailMsg = New Label()
        lblSyslogPassMsg = New Label()
        lblSyslogFailMsg = New Label()
        lblFailThreshold = New Label()
        lblMode = New Label()
        cmdDefaults = New Button()
        cmSuper = New ContextMenuStrip(components)
        mnuRemove = New ToolStripMenuItem()
        PanelButtons = New Panel()
        gbItems.SuspendLayout()
        PanelItems.SuspendLayout()
        PanelMsg.SuspendLayout()
        gbSettings.SuspendLayout()
        cmSuper.SuspendLayout()
        PanelButtons.SuspendLayout()
        SuspendLayout()
        ' 
        ' gbItems
        ' 
        gbItems.Controls.Add(PanelItems)
        gbItems.Controls.Add(PanelMsg)
        gbItems.Location = New Point(16, 303)
        gbItems.Name = "gbItems"
        gbItems.Size = New Size(513, 291)
        gbItems.TabIndex = 1
        gbItems.TabStop = False
        ' 
        ' PanelItems
        ' 
        PanelItems.Controls.Add(cmdNone)
        PanelItems.Controls.Add(cmdAll)
        PanelItems.Controls.Add(cmdAdd)
        PanelItems.Controls.Add(txtAddItem)
        PanelItems.Controls.Add(lvAddr)
        PanelItems.Controls.Add(lvCode)
        PanelItems.Location = New Point(6, 10)
        PanelItems.Name = "PanelItems"
        PanelItems.Size = New Size(501, 276)
        PanelItems.TabIndex = 0
        ' 
        ' cmdNone
        ' 
        cmdNone.Location = New Point(94, 240)
        cmdNone.Name = "cmdNone"
        cmdNone.Size = New Size(78, 23)
        cmdNone.TabIndex = 3
        cmdNone.Text = "None"
        ' 
        ' cmdAll
        ' 
        cmdAll.Location = New Point(10, 240)
        cmdAll.Name = "cmdAll"
        cmdAll.Size = New Size(78, 23)
        cmdAll.TabIndex = 2
        cmdAll.Text = "All"
        ' 
        ' cmdAdd
        ' 
        cmdAdd.Location = New Point(397, 240)
        cmdAdd.Name = "cmdAdd"
        cmdAdd.Size = New Size(93, 23)
        cmdAdd.TabIndex = 5
        cmdAdd.Text = "Add"
        ' 
        ' txtAddItem
        ' 
        txtAddItem.Location = New Point(221, 241)
        txtAddItem.MaxLength = 15
        txtAddItem.Name = "txtAddItem"
        txtAddItem.Size = New Size(168, 20)
        txtAddItem.TabIndex = 4
        ' 
        ' lvAddr
        ' 
        lvAddr.CheckBoxes = True
        lvAddr.Columns.AddRange(New ColumnHeader() {chDevice, chAddr})
        lvAddr.FullRowSelect = True
        lvAddr.HideSelection = False
        lvAddr.Location = New Point(10, 10)
        lvAddr.Name = "lvAddr"
        lvAddr.Size = New Size(480, 215)
        lvAddr.TabIndex = 0
        lvAddr.UseCompatibleStateImageBehavior = False
        lvAddr.View = View.Details
        lvAddr.Visible = False
        ' 
        ' chDevice
        ' 
        chDevice.Text = "Device"
        chDevice.Width = 240
        ' 
        ' chAddr
        ' 
        chAddr.Text = "IP Address"
        chAddr.Width = 235
        ' 
        ' lvCode
        ' 
        lvCode.CheckBoxes = True
        lvCode.Columns.AddRange(New ColumnHeader() {chDesc, chCode})
        lvCode.FullRowSelect = True
        lvCode.HideSelection = False
        lvCode.Location = New Point(10, 10)
        lvCode.Name = "lvCode"
        lvCode.Size = New Size(480, 215)
        lvCode.TabIndex = 1
        lvCode.UseCompatibleStateImageBehavior = False
        lvCode.View = View.Details
        lvCode.Visible = False
        ' 
        ' chDesc
        ' 
        chDesc.Text = "Description"
        chDesc.Width = 240
        ' 
        ' chCode
        ' 
        chCode.Text = "Dial Code"
        chCode.Width = 235
        ' 
        ' PanelMsg
        ' 
        PanelMsg.Controls.Add(lblMsg)
        PanelMsg.Location = New Point(6, 10)
        PanelMsg.Name = "PanelMsg"
        PanelMsg.Size = New Size(501, 276)
        PanelMsg.TabIndex = 1
        ' 
        ' lblMsg
        ' 
        lblMsg.Dock = DockStyle.Fill
        lblMsg.Font = New Font("Segoe UI", 12F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        lblMsg.Location = New Point(0, 0)
        lblMsg.Name = "lblMsg"
        lblMsg.Size = New Size(501, 276)
        lblMsg.TabIndex = 0
        lblMsg.Text = "A Supervision Mode has not been selected."
        lblMsg.TextAlign = ContentAlignment.MiddleCenter
        ' 
        ' cmdApply
        ' 
        cmdApply.Image = My.Resources.Resources.ApplySmall
        cmdApply.Location = New Point(354, 4)
        cmdApply.Name = "cmdApply"
        cmdApply.Size = New Size(78, 24)
        cmdApply.TabIndex = 1
        cmdApply.Text = "&Apply"
        cmdApply.TextAlign = ContentAlignment.MiddleRight
        cmdApply.TextImageRelation = TextImageRelation.ImageBeforeText
        ' 
        ' cmdCancel
        ' 
        cmdCancel.Image = My.Resources.Resources.CancelSmall
        cmdCancel.Location = New Point(438, 4)
        cmdCancel.Name = "cmdCancel"
        cmdCancel.Size = New Size(78, 24)
        cmdCancel.TabIndex = 2
        cmdCancel.Text = "&Cancel"
        cmdCancel.TextAlign = ContentAlignment.MiddleRight
        cmdCancel.TextImageRelation = TextImageRelation.ImageBeforeText
        ' 
        ' gbSettings
        ' 
        gbSettings.Controls.Add(txtSummaryPassMsg)
        gbSettings.Controls.Add(txtSummaryFailMsg)
        gbSettings.Controls.Add(chkSyslogSummary)
        gbSettings.Controls.Add(txtSyslogPassMsg)
        gbSettings.Controls.Add(txtSyslogFailMsg)
        gbSettings.Controls.Add(chkSyslogErrors)
        gbSettings.Controls.Add(cboFailThreshold)
        gbSettings.Controls.Add(cboMode)
        gbSettings.Controls.Add(chkEnabled)
        gbSettings.Controls.Add(lblSummaryPassMsg)
        gbSettings.Controls.Add(lblSummaryFailMsg)
        gbSettings.Controls.Add(lblSyslogPassMsg)
        gbSettings.Controls.Add(lblSyslogFailMsg)
        gbSettings.Controls.Add(lblFailThreshold)
        gbSettings.Controls.Add(lblMode)
        gbSettings.Location = New Point(16, 16)
        gbSettings.Name = "gbSettings"
        gbSettings.Size = New Size(513, 280)
        gbSettings.TabIndex = 0
        gbSettings.TabStop = False
        ' 
        ' txtSummaryPassMsg
        ' 
        txtSummaryPassMsg.Location = New Point(174, 244)
        txtSummaryPassMsg.Name = "txtSummaryPassMsg"
        txtSummaryPassMsg.Size = New Size(321, 20)
        txtSummaryPassMsg.TabIndex = 8
        ' 
        ' txtSummaryFailMsg
        ' 
        txtSummaryFailMsg.Location = New Point(174, 218)
        txtSummaryFailMsg.Name = "txtSummaryFailMsg"
        txtSummaryFailMsg.Size = New Size(321, 20)
        txtSummaryFailMsg.TabIndex = 7
        ' 
        ' chkSyslogSummary
        ' 
        chkSyslogSummary.CheckAlign = ContentAlignment.MiddleRight
        chkSyslogSummary.Location = New Point(16, 190)
        chkSyslogSummary.Name = "chkSyslogSummary"
        chkSyslogSummary.Size = New Size(172, 24)
        chkSyslogSummary.TabIndex = 6
        chkSyslogSummary.Text = "Syslog Summary:"
        chkSyslogSummary.UseVisualStyleBackColor = True
        ' 
        ' txtSyslogPassMsg
        ' 
        txtSyslogPassMsg.Location = New Point(174, 161)
        txtSyslogPassMsg.Name = "txtSyslogPassMsg"
        txtSyslogPassMsg.Size = New Size(321, 20)
        txtSyslogPassMsg.TabIndex = 5
        ' 
        ' txtSyslogFailMsg
        ' 
        txtSyslogFailMsg.Location = New Point(174, 135)
        txtSyslogFailMsg.Name = "txtSyslogFailMsg"
        txtSyslogFailMsg.Size = New Size(321, 20)
        txtSyslogFailMsg.TabIndex = 4
        ' 
        ' chkSyslogErrors
        ' 
        chkSyslogErrors.CheckAlign = ContentAlignment.MiddleRight
        chkSyslogErrors.Location = New Point(16, 107)
        chkSyslogErrors.Name = "chkSyslogErrors"
        chkSyslogErrors.Size = New Size(172, 24)
        chkSyslogErrors.TabIndex = 3
        chkSyslogErrors.Text = "Syslog Errors:"
        chkSyslogErrors.UseVisualStyleBackColor = True
        ' 
        ' cboFailThreshold
        ' 
        cboFailThreshold.DropDownStyle = ComboBoxStyle.DropDownList
        cboFailThreshold.FormattingEnabled = True
        cboFailThreshold.Location = New Point(174, 81)
        cboFailThreshold.Name = "cboFailThreshold"
        cboFailThreshold.Size = New Size(321, 21)
        cboFailThreshold.TabIndex = 2
        ' 
        ' cboMode
        ' 
        cboMode.DropDownStyle = ComboBoxStyle.DropDownList
        cboMode.FormattingEnabled = True
        cboMode.Location = New Point(174, 52)
        cboMode.Name = "cboMode"
        cboMode.Size = New Size(321, 21)
        cboMode.TabIndex = 1
        ' 
        ' chkEnabled
        ' 
        chkEnabled.CheckAlign = ContentAlignment.MiddleRight
        chkEnabled.Location = New Point(16, 23)
        chkEnabled.Name = "chkEnabled"
        chkEnabled.Size = New Size(172, 24)
        chkEnabled.TabIndex = 0
        chkEnabled.Text = "Enable Supervision:"
        chkEnabled.UseVisualStyleBackColor = True
        ' 
        ' lblSummaryPassMsg
        ' 
        lblSummaryPassMsg.Location = New Point(43, 243)
        lblSummaryPassMsg.Name = "lblSummaryPassMsg"
        lblSummaryPassMsg.Size = New Size(126, 23)
        lblSummaryPassMsg.TabIndex = 14
        lblSummaryPassMsg.Text = "Normal Message:"
        lblSummaryPassMsg.TextAlign = ContentAlignment.MiddleLeft
        ' 
        ' lblSummaryFailMsg
        ' 
        lblSummaryFailMsg.Location = New Point(43, 217)
        lblSummaryFailMsg.Name = "lblSummaryFailMsg"
        lblSummaryFailMsg.Size = New Size(126, 23)
        lblSummaryFailMsg.TabIndex = 13
        lblSummaryFailMsg.Text = "Failure Message:"
        lblSummaryFailMsg.TextAlign = ContentAlignment.MiddleLeft
        ' 
        ' lblSyslogPassMsg
        ' 
        lblSyslogPassMsg.Location = New Point(43, 160)
        lblSyslogPassMsg.Name = "lblSyslogPassMsg"
        lblSyslogPassMsg.Size = New Size(126, 23)
        lblSyslogPassMsg.TabIndex = 12
        lblSyslogPassMsg.Text = "Normal Message:"
        lblSyslogPassMsg.TextAlign = ContentAlignment.MiddleLeft
        ' 
        ' lblSyslogFailMsg
        ' 
        lblSyslogFailMsg.Location = New Point(43, 134)
        lblSyslogFailMsg.Name = "lblSyslogFailMsg"
        lblSyslogFailMsg.Size = New Size(126, 23)
        lblSyslogFailMsg.TabIndex = 11
        lblSyslogFailMsg.Text = "Failure Message:"
        lblSyslogFailMsg.TextAlign = ContentAlignment.MiddleLeft
        ' 
        ' lblFailThreshold
        ' 
        lblFailThreshold.Location = New Point(17, 80)
        lblFailThreshold.Name = "lblFailThreshold"
        lblFailThreshold.Size = New Size(151, 23)
        lblFailThreshold.TabIndex = 10
        lblFailThreshold.Text = "Failure Threshold:"
        lblFailThreshold.TextAlign = ContentAlignment.MiddleLeft
        ' 
        ' lblMode
        ' 
        lblMode.Location = New Point(17, 51)
        lblMode.Name = "lblMode"
        lblMode.Size = New Size(151, 23)
        lblMode.TabIndex = 9
        lblMode.Text = "Supervision Mode:"
        lblMode.TextAlign = ContentAlignment.MiddleLeft
        ' 
        ' cmdDefaults
        ' 
        cmdDefaults.Location = New Point(3, 5)
        cmdDefaults.Name = "cmdDefaults"
        cmdDefaults.Size = New Size(78, 23)
        cmdDefaults.TabIndex = 0
        cmdDefaults.Text = "&Defaults"
        ' 
        ' cmSuper
        ' 
        cmSuper.Items.AddRange(New ToolStripItem() {mnuRemove})
        cmSuper.Name = "cms1"
        cmSuper.Size = New Size(118, 26)
        ' 
        ' mnuRemove
        ' 
        mnuRemove.Name = "mnuRemove"
        mnuRemove.Size = New Size(117, 22)
        mnuRemove.Text = "&Remove"
        ' 
        ' PanelButtons
        ' 
        PanelButtons.Controls.Add(cmdCancel)
        PanelButtons.Controls.Add(cmdDefaults)
        PanelButtons.Controls.Add(cmdApply)
        PanelButtons.Location = New Point(13, 601)
        PanelButtons.Name = "PanelButtons"
        PanelButtons.Size = New Size(521, 33)
        PanelButtons.TabIndex = 2
        ' 
        ' frmDevSuper
        ' 
        AutoScaleDimensions = New SizeF(6F, 13F)
        AutoScaleMode = AutoScaleMode.Font
        ClientSize = New Size(546, 644)
        Controls.Add(gbSettings)
        Controls.Add(gbItems)
        Controls.Add(PanelButtons)
        FormBorderStyle = FormBorderStyle.None
        Name = "frmDevSuper"
        ShowInTaskbar = False
        Text = "Supervision"
        gbItems.ResumeLayout(False)
        PanelItems.ResumeLayout(False)
        PanelItems.PerformLayout()
        PanelMsg.ResumeLayout(False)
        gbSettings.ResumeLayout(False)
        gbSettings.PerformLayout()
        cmSuper.ResumeLayout(False)
        PanelButtons.ResumeLayout(False)
        ResumeLayout(False)
    End Sub
    Friend WithEvents gbItems As System.Windows.Forms.GroupBox
    Friend WithEvents cmdNone As System.Windows.Forms.Button
    Friend WithEvents cmdAll As System.Windows.Forms.Button
    Friend WithEvents cmdAdd As System.Windows.Forms.Button
    Friend WithEvents txtAddItem As System.Windows.Forms.TextBox
    Friend WithEvents lvAddr As System.Windows.Forms.ListView
    Friend WithEvents chDevice As System.Windows.Forms.ColumnHeader
    Friend WithEvents chAddr As System.Windows.Forms.ColumnHeader
    Friend WithEvents cmdApply As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents gbSettings As System.Windows.Forms.GroupBox
    Friend WithEvents chkEnabled As System.Windows.Forms.CheckBox
    Friend WithEvents cboMode As System.Windows.Forms.ComboBox
    Friend WithEvents lblMode As System.Windows.Forms.Label
    Friend WithEvents cboFailThreshold As System.Windows.Forms.ComboBox
    Friend WithEvents lblFailThreshold As System.Windows.Forms.Label
    Friend WithEvents chkSyslogErrors As CheckBox
    Friend WithEvents txtSummaryPassMsg As TextBox
    Friend WithEvents lblSummaryPassMsg As Label
    Friend WithEvents txtSummaryFailMsg As TextBox
    Friend WithEvents lblSummaryFailMsg As Label
    Friend WithEvents chkSyslogSummary As CheckBox
    Friend WithEvents txtSyslogPassMsg As TextBox
    Friend WithEvents lblSyslogPassMsg As Label
    Friend WithEvents txtSyslogFailMsg As TextBox
    Friend WithEvents lblSyslogFailMsg As Label
    Friend WithEvents lvCode As ListView
    Friend WithEvents chDesc As ColumnHeader
    Friend WithEvents chCode As ColumnHeader
    Friend WithEvents cmdDefaults As Button
    Friend WithEvents PanelItems As Panel
    Friend WithEvents PanelMsg As Panel
    Friend WithEvents lblMsg As Label
    Friend WithEvents cmSuper As ContextMenuStrip
    Friend WithEvents mnuRemove As ToolStripMenuItem
    Friend WithEvents PanelButtons As Panel
End Class
