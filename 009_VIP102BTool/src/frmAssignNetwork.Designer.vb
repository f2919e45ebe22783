<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAssignNetwork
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
        Me.cmdAll = New System.Windows.Forms.Button()
        Me.cmdNone = New System.Windows.Forms.Button()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.lv1 = New System.Windows.Forms.ListView()
        Me.chDevice = New System.Windows.Forms.ColumnHeader()
        Me.chIPAddr = New System.Windows.Forms.ColumnHeader()
        Me.chV2AudioMcast = New System.Windows.Forms.ColumnHeader()
        Me.chV2AudioPort = New System.Windows.Forms.ColumnHeader()
        Me.chV2CtlMcast = New System.Windows.Forms.ColumnHeader()
        Me.chV2CtlPort = New System.Windows.Forms.ColumnHeader()
        Me.chTOSBits = New System.Windows.Forms.ColumnHeader()
        Me.chStatus = New System.Windows.Forms.ColumnHeader()
        Me.cmdAssign = New System.Windows.Forms.Button()
        Me.gbSettings = New System.Windows.Forms.GroupBox()
        Me.lblTOSBits = New System.Windows.Forms.Label()
        Me.cmdDefaults = New System.Windows.Forms.Button()
        Me.txtV2AudioMcast = New System.Windows.Forms.TextBox()
        Me.txtV2AudioPort = New System.Windows.Forms.TextBox()
        Me.txtV2CtlMcast = New System.Windows.Forms.TextBox()
        Me.txtV2CtlPort = New System.Windows.Forms.TextBox()
        Me.lblV2AudioPort = New System.Windows.Forms.Label()
        Me.lblV2CtlMcast = New System.Windows.Forms.Label()
        Me.lblV2CtlPort = New System.Windows.Forms.Label()
        Me.lblV2AudioMcast = New System.Windows.Forms.Label()
        Me.cmdStop = New System.Windows.Forms.Button()
        Me.cmdContinue = New System.Windows.Forms.Button()
        Me.lblMsg = New System.Windows.Forms.Label()
        Me.cboTOSBits = New System.Windows.Forms.ComboBox()
        Me.gbSettings.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdAll
        '
        Me.cmdAll.Location = New System.Drawing.Point(47, 475)
        Me.cmdAll.Name = "cmdAll"
        Me.cmdAll.Size = New System.Drawing.Size(75, 23)
        Me.cmdAll.TabIndex = 2
        Me.cmdAll.Text = "A&ll"
        '
        'cmdNone
        '
        Me.cmdNone.Location = New System.Drawing.Point(128, 475)
        Me.cmdNone.Name = "cmdNone"
        Me.cmdNone.Size = New System.Drawing.Size(75, 23)
        Me.cmdNone.TabIndex = 3
        Me.cmdNone.Text = "&None"
        '
        'cmdClose
        '
        Me.cmdClose.Location = New System.Drawing.Point(665, 475)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(75, 23)
        Me.cmdClose.TabIndex = 7
        Me.cmdClose.Text = "&Close"
        '
        'lv1
        '
        Me.lv1.CheckBoxes = True
        Me.lv1.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chDevice, Me.chIPAddr, Me.chV2AudioMcast, Me.chV2AudioPort, Me.chV2CtlMcast, Me.chV2CtlPort, Me.chTOSBits, Me.chStatus})
        Me.lv1.FullRowSelect = True
        Me.lv1.Location = New System.Drawing.Point(14, 152)
        Me.lv1.Name = "lv1"
        Me.lv1.Size = New System.Drawing.Size(758, 310)
        Me.lv1.TabIndex = 1
        Me.lv1.UseCompatibleStateImageBehavior = False
        Me.lv1.View = System.Windows.Forms.View.Details
        '
        'chDevice
        '
        Me.chDevice.Text = "Device"
        Me.chDevice.Width = 125
        '
        'chIPAddr
        '
        Me.chIPAddr.Text = "IP Address"
        Me.chIPAddr.Width = 100
        '
        'chV2AudioMcast
        '
        Me.chV2AudioMcast.Text = "Audio Address"
        Me.chV2AudioMcast.Width = 100
        '
        'chV2AudioPort
        '
        Me.chV2AudioPort.Text = "Audio Port"
        Me.chV2AudioPort.Width = 70
        '
        'chV2CtlMcast
        '
        Me.chV2CtlMcast.Text = "Ctrl Address"
        Me.chV2CtlMcast.Width = 100
        '
        'chV2CtlPort
        '
        Me.chV2CtlPort.Text = "Ctrl Port"
        Me.chV2CtlPort.Width = 70
        '
        'chTOSBits
        '
        Me.chTOSBits.Text = "DSCP"
        Me.chTOSBits.Width = 63
        '
        'chStatus
        '
        Me.chStatus.Text = "Status"
        Me.chStatus.Width = 126
        '
        'cmdAssign
        '
        Me.cmdAssign.Location = New System.Drawing.Point(584, 475)
        Me.cmdAssign.Name = "cmdAssign"
        Me.cmdAssign.Size = New System.Drawing.Size(75, 23)
        Me.cmdAssign.TabIndex = 4
        Me.cmdAssign.Text = "&Assign"
        '
        'gbSettings
        '
        Me.gbSettings.Controls.Add(Me.cboTOSBits)
        Me.gbSettings.Controls.Add(Me.lblTOSBits)
        Me.gbSettings.Controls.Add(Me.cmdDefaults)
        Me.gbSettings.Controls.Add(Me.txtV2AudioMcast)
        Me.gbSettings.Controls.Add(Me.txtV2AudioPort)
        Me.gbSettings.Controls.Add(Me.txtV2CtlMcast)
        Me.gbSettings.Controls.Add(Me.txtV2CtlPort)
        Me.gbSettings.Controls.Add(Me.lblV2AudioPort)
        Me.gbSettings.Controls.Add(Me.lblV2CtlMcast)
        Me.gbSettings.Controls.Add(Me.lblV2CtlPort)
        Me.gbSettings.Controls.Add(Me.lblV2AudioMcast)
        Me.gbSettings.Location = New System.Drawing.Point(14, 12)
        Me.gbSettings.Name = "gbSettings"
        Me.gbSettings.Size = New System.Drawing.Size(758, 123)
        Me.gbSettings.TabIndex = 0
        Me.gbSettings.TabStop = False
        Me.gbSettings.Text = "Assignment Settings"
        '
        'lblTOSBits
        '
        Me.lblTOSBits.Location = New System.Drawing.Point(14, 85)
        Me.lblTOSBits.Name = "lblTOSBits"
        Me.lblTOSBits.Size = New System.Drawing.Size(118, 16)
        Me.lblTOSBits.TabIndex = 8
        Me.lblTOSBits.Text = "DSCP Setting:"
        Me.lblTOSBits.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmdDefaults
        '
        Me.cmdDefaults.Location = New System.Drawing.Point(670, 56)
        Me.cmdDefaults.Name = "cmdDefaults"
        Me.cmdDefaults.Size = New System.Drawing.Size(75, 23)
        Me.cmdDefaults.TabIndex = 5
        Me.cmdDefaults.Text = "&Defaults"
        '
        'txtV2AudioMcast
        '
        Me.txtV2AudioMcast.Location = New System.Drawing.Point(138, 33)
        Me.txtV2AudioMcast.MaxLength = 15
        Me.txtV2AudioMcast.Name = "txtV2AudioMcast"
        Me.txtV2AudioMcast.Size = New System.Drawing.Size(185, 20)
        Me.txtV2AudioMcast.TabIndex = 0
        '
        'txtV2AudioPort
        '
        Me.txtV2AudioPort.Location = New System.Drawing.Point(138, 57)
        Me.txtV2AudioPort.MaxLength = 5
        Me.txtV2AudioPort.Name = "txtV2AudioPort"
        Me.txtV2AudioPort.Size = New System.Drawing.Size(185, 20)
        Me.txtV2AudioPort.TabIndex = 1
        '
        'txtV2CtlMcast
        '
        Me.txtV2CtlMcast.Location = New System.Drawing.Point(475, 33)
        Me.txtV2CtlMcast.MaxLength = 15
        Me.txtV2CtlMcast.Name = "txtV2CtlMcast"
        Me.txtV2CtlMcast.Size = New System.Drawing.Size(185, 20)
        Me.txtV2CtlMcast.TabIndex = 3
        '
        'txtV2CtlPort
        '
        Me.txtV2CtlPort.Location = New System.Drawing.Point(475, 57)
        Me.txtV2CtlPort.MaxLength = 5
        Me.txtV2CtlPort.Name = "txtV2CtlPort"
        Me.txtV2CtlPort.Size = New System.Drawing.Size(185, 20)
        Me.txtV2CtlPort.TabIndex = 4
        '
        'lblV2AudioPort
        '
        Me.lblV2AudioPort.Location = New System.Drawing.Point(14, 59)
        Me.lblV2AudioPort.Name = "lblV2AudioPort"
        Me.lblV2AudioPort.Size = New System.Drawing.Size(118, 16)
        Me.lblV2AudioPort.TabIndex = 7
        Me.lblV2AudioPort.Text = "V2 Audio Port:"
        Me.lblV2AudioPort.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblV2CtlMcast
        '
        Me.lblV2CtlMcast.Location = New System.Drawing.Point(351, 35)
        Me.lblV2CtlMcast.Name = "lblV2CtlMcast"
        Me.lblV2CtlMcast.Size = New System.Drawing.Size(118, 16)
        Me.lblV2CtlMcast.TabIndex = 9
        Me.lblV2CtlMcast.Text = "V2 Control Address:"
        Me.lblV2CtlMcast.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblV2CtlPort
        '
        Me.lblV2CtlPort.Location = New System.Drawing.Point(351, 59)
        Me.lblV2CtlPort.Name = "lblV2CtlPort"
        Me.lblV2CtlPort.Size = New System.Drawing.Size(118, 16)
        Me.lblV2CtlPort.TabIndex = 10
        Me.lblV2CtlPort.Text = "V2 Control Port:"
        Me.lblV2CtlPort.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblV2AudioMcast
        '
        Me.lblV2AudioMcast.Location = New System.Drawing.Point(14, 35)
        Me.lblV2AudioMcast.Name = "lblV2AudioMcast"
        Me.lblV2AudioMcast.Size = New System.Drawing.Size(118, 16)
        Me.lblV2AudioMcast.TabIndex = 6
        Me.lblV2AudioMcast.Text = "V2 Audio Address:"
        Me.lblV2AudioMcast.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmdStop
        '
        Me.cmdStop.Location = New System.Drawing.Point(584, 475)
        Me.cmdStop.Name = "cmdStop"
        Me.cmdStop.Size = New System.Drawing.Size(75, 23)
        Me.cmdStop.TabIndex = 5
        Me.cmdStop.Text = "&Stop"
        Me.cmdStop.Visible = False
        '
        'cmdContinue
        '
        Me.cmdContinue.Location = New System.Drawing.Point(584, 475)
        Me.cmdContinue.Name = "cmdContinue"
        Me.cmdContinue.Size = New System.Drawing.Size(75, 23)
        Me.cmdContinue.TabIndex = 6
        Me.cmdContinue.Text = "C&ontinue"
        Me.cmdContinue.Visible = False
        '
        'lblMsg
        '
        Me.lblMsg.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblMsg.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMsg.Location = New System.Drawing.Point(14, 12)
        Me.lblMsg.Name = "lblMsg"
        Me.lblMsg.Size = New System.Drawing.Size(758, 94)
        Me.lblMsg.TabIndex = 8
        Me.lblMsg.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cboTOSBits
        '
        Me.cboTOSBits.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboTOSBits.FormattingEnabled = True
        Me.cboTOSBits.Location = New System.Drawing.Point(138, 83)
        Me.cboTOSBits.Name = "cboTOSBits"
        Me.cboTOSBits.Size = New System.Drawing.Size(185, 21)
        Me.cboTOSBits.TabIndex = 11
        '
        'frmAssignNetwork
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(787, 510)
        Me.Controls.Add(Me.cmdAll)
        Me.Controls.Add(Me.cmdNone)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.lv1)
        Me.Controls.Add(Me.gbSettings)
        Me.Controls.Add(Me.lblMsg)
        Me.Controls.Add(Me.cmdAssign)
        Me.Controls.Add(Me.cmdStop)
        Me.Controls.Add(Me.cmdContinue)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAssignNetwork"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Assign Local Network Settings"
        Me.gbSettings.ResumeLayout(False)
        Me.gbSettings.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cmdAll As System.Windows.Forms.Button
    Friend WithEvents cmdNone As System.Windows.Forms.Button
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents lv1 As System.Windows.Forms.ListView
    Friend WithEvents cmdAssign As System.Windows.Forms.Button
    Friend WithEvents gbSettings As System.Windows.Forms.GroupBox
    Friend WithEvents cmdStop As System.Windows.Forms.Button
    Friend WithEvents cmdContinue As System.Windows.Forms.Button
    Friend WithEvents lblMsg As System.Windows.Forms.Label
    Friend WithEvents chDevice As System.Windows.Forms.ColumnHeader
    Friend WithEvents chIPAddr As System.Windows.Forms.ColumnHeader
    Friend WithEvents chV2AudioPort As System.Windows.Forms.ColumnHeader
    Friend WithEvents chV2AudioMcast As System.Windows.Forms.ColumnHeader
    Friend WithEvents chV2CtlPort As System.Windows.Forms.ColumnHeader
    Friend WithEvents chV2CtlMcast As System.Windows.Forms.ColumnHeader
    Friend WithEvents chStatus As System.Windows.Forms.ColumnHeader
    Friend WithEvents txtV2AudioMcast As System.Windows.Forms.TextBox
    Friend WithEvents lblV2AudioMcast As System.Windows.Forms.Label
    Friend WithEvents txtV2AudioPort As System.Windows.Forms.TextBox
    Friend WithEvents txtV2CtlMcast As System.Windows.Forms.TextBox
    Friend WithEvents txtV2CtlPort As System.Windows.Forms.TextBox
    Friend WithEvents lblV2AudioPort As System.Windows.Forms.Label
    Friend WithEvents lblV2CtlMcast As System.Windows.Forms.Label
    Friend WithEvents lblV2CtlPort As System.Windows.Forms.Label
    Friend WithEvents cmdDefaults As Button
    Friend WithEvents lblTOSBits As Label
    Friend WithEvents chTOSBits As ColumnHeader
    Friend WithEvents cboTOSBits As ComboBox
End Class
