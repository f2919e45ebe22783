<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmStatusReport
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
        Me.gbExtStatus = New System.Windows.Forms.GroupBox()
        Me.txtExtStatusBankID = New System.Windows.Forms.TextBox()
        Me.lblExtStatusBankID = New System.Windows.Forms.Label()
        Me.chkExtStatusEnabled = New System.Windows.Forms.CheckBox()
        Me.gbAudioStatus = New System.Windows.Forms.GroupBox()
        Me.txtAudioStatusExtID = New System.Windows.Forms.TextBox()
        Me.lblAudioStatusExtID = New System.Windows.Forms.Label()
        Me.txtAudioStatusPort = New System.Windows.Forms.TextBox()
        Me.lblAudioStatusPort = New System.Windows.Forms.Label()
        Me.txtAudioStatusAddress = New System.Windows.Forms.TextBox()
        Me.lblAudioStatusAddress = New System.Windows.Forms.Label()
        Me.chkAudioStatusEnabled = New System.Windows.Forms.CheckBox()
        Me.cmdDefaults = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.PanelButtons = New System.Windows.Forms.Panel()
        Me.gbExtStatus.SuspendLayout()
        Me.gbAudioStatus.SuspendLayout()
        Me.PanelButtons.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbExtStatus
        '
        Me.gbExtStatus.Controls.Add(Me.txtExtStatusBankID)
        Me.gbExtStatus.Controls.Add(Me.lblExtStatusBankID)
        Me.gbExtStatus.Controls.Add(Me.chkExtStatusEnabled)
        Me.gbExtStatus.Location = New System.Drawing.Point(14, 13)
        Me.gbExtStatus.Name = "gbExtStatus"
        Me.gbExtStatus.Size = New System.Drawing.Size(489, 93)
        Me.gbExtStatus.TabIndex = 0
        Me.gbExtStatus.TabStop = False
        '
        'txtExtStatusBankID
        '
        Me.txtExtStatusBankID.Location = New System.Drawing.Point(128, 52)
        Me.txtExtStatusBankID.Name = "txtExtStatusBankID"
        Me.txtExtStatusBankID.Size = New System.Drawing.Size(344, 20)
        Me.txtExtStatusBankID.TabIndex = 1
        '
        'lblExtStatusBankID
        '
        Me.lblExtStatusBankID.Location = New System.Drawing.Point(41, 54)
        Me.lblExtStatusBankID.Name = "lblExtStatusBankID"
        Me.lblExtStatusBankID.Size = New System.Drawing.Size(81, 16)
        Me.lblExtStatusBankID.TabIndex = 2
        Me.lblExtStatusBankID.Text = "Bank ID:"
        Me.lblExtStatusBankID.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkExtStatusEnabled
        '
        Me.chkExtStatusEnabled.AutoSize = True
        Me.chkExtStatusEnabled.Location = New System.Drawing.Point(18, 24)
        Me.chkExtStatusEnabled.Name = "chkExtStatusEnabled"
        Me.chkExtStatusEnabled.Size = New System.Drawing.Size(178, 17)
        Me.chkExtStatusEnabled.TabIndex = 0
        Me.chkExtStatusEnabled.Text = "Send Caller ID Status Messages"
        '
        'gbAudioStatus
        '
        Me.gbAudioStatus.Controls.Add(Me.txtAudioStatusExtID)
        Me.gbAudioStatus.Controls.Add(Me.lblAudioStatusExtID)
        Me.gbAudioStatus.Controls.Add(Me.txtAudioStatusPort)
        Me.gbAudioStatus.Controls.Add(Me.lblAudioStatusPort)
        Me.gbAudioStatus.Controls.Add(Me.txtAudioStatusAddress)
        Me.gbAudioStatus.Controls.Add(Me.lblAudioStatusAddress)
        Me.gbAudioStatus.Controls.Add(Me.chkAudioStatusEnabled)
        Me.gbAudioStatus.Location = New System.Drawing.Point(14, 112)
        Me.gbAudioStatus.Name = "gbAudioStatus"
        Me.gbAudioStatus.Size = New System.Drawing.Size(489, 141)
        Me.gbAudioStatus.TabIndex = 1
        Me.gbAudioStatus.TabStop = False
        '
        'txtAudioStatusExtID
        '
        Me.txtAudioStatusExtID.Location = New System.Drawing.Point(128, 104)
        Me.txtAudioStatusExtID.Name = "txtAudioStatusExtID"
        Me.txtAudioStatusExtID.Size = New System.Drawing.Size(344, 20)
        Me.txtAudioStatusExtID.TabIndex = 3
        '
        'lblAudioStatusExtID
        '
        Me.lblAudioStatusExtID.Location = New System.Drawing.Point(41, 106)
        Me.lblAudioStatusExtID.Name = "lblAudioStatusExtID"
        Me.lblAudioStatusExtID.Size = New System.Drawing.Size(81, 16)
        Me.lblAudioStatusExtID.TabIndex = 6
        Me.lblAudioStatusExtID.Text = "Unique ID:"
        Me.lblAudioStatusExtID.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtAudioStatusPort
        '
        Me.txtAudioStatusPort.Location = New System.Drawing.Point(128, 78)
        Me.txtAudioStatusPort.Name = "txtAudioStatusPort"
        Me.txtAudioStatusPort.Size = New System.Drawing.Size(344, 20)
        Me.txtAudioStatusPort.TabIndex = 2
        '
        'lblAudioStatusPort
        '
        Me.lblAudioStatusPort.Location = New System.Drawing.Point(41, 80)
        Me.lblAudioStatusPort.Name = "lblAudioStatusPort"
        Me.lblAudioStatusPort.Size = New System.Drawing.Size(81, 16)
        Me.lblAudioStatusPort.TabIndex = 5
        Me.lblAudioStatusPort.Text = "Port:"
        Me.lblAudioStatusPort.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtAudioStatusAddress
        '
        Me.txtAudioStatusAddress.Location = New System.Drawing.Point(128, 52)
        Me.txtAudioStatusAddress.Name = "txtAudioStatusAddress"
        Me.txtAudioStatusAddress.Size = New System.Drawing.Size(344, 20)
        Me.txtAudioStatusAddress.TabIndex = 1
        '
        'lblAudioStatusAddress
        '
        Me.lblAudioStatusAddress.Location = New System.Drawing.Point(41, 54)
        Me.lblAudioStatusAddress.Name = "lblAudioStatusAddress"
        Me.lblAudioStatusAddress.Size = New System.Drawing.Size(81, 16)
        Me.lblAudioStatusAddress.TabIndex = 4
        Me.lblAudioStatusAddress.Text = "Destination:"
        Me.lblAudioStatusAddress.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkAudioStatusEnabled
        '
        Me.chkAudioStatusEnabled.AutoSize = True
        Me.chkAudioStatusEnabled.Location = New System.Drawing.Point(18, 24)
        Me.chkAudioStatusEnabled.Name = "chkAudioStatusEnabled"
        Me.chkAudioStatusEnabled.Size = New System.Drawing.Size(165, 17)
        Me.chkAudioStatusEnabled.TabIndex = 0
        Me.chkAudioStatusEnabled.Text = "Send Audio Status Messages"
        '
        'cmdDefaults
        '
        Me.cmdDefaults.Location = New System.Drawing.Point(288, 6)
        Me.cmdDefaults.Name = "cmdDefaults"
        Me.cmdDefaults.Size = New System.Drawing.Size(75, 23)
        Me.cmdDefaults.TabIndex = 2
        Me.cmdDefaults.Text = "&Defaults"
        '
        'cmdCancel
        '
        Me.cmdCancel.Location = New System.Drawing.Point(207, 6)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 1
        Me.cmdCancel.Text = "&Cancel"
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(126, 6)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 23)
        Me.cmdOK.TabIndex = 0
        Me.cmdOK.Text = "&OK"
        '
        'PanelButtons
        '
        Me.PanelButtons.Controls.Add(Me.cmdDefaults)
        Me.PanelButtons.Controls.Add(Me.cmdCancel)
        Me.PanelButtons.Controls.Add(Me.cmdOK)
        Me.PanelButtons.Location = New System.Drawing.Point(14, 260)
        Me.PanelButtons.Name = "PanelButtons"
        Me.PanelButtons.Size = New System.Drawing.Size(489, 34)
        Me.PanelButtons.TabIndex = 2
        '
        'frmStatusReport
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(517, 301)
        Me.Controls.Add(Me.gbAudioStatus)
        Me.Controls.Add(Me.gbExtStatus)
        Me.Controls.Add(Me.PanelButtons)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmStatusReport"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Status Reporting"
        Me.gbExtStatus.ResumeLayout(False)
        Me.gbExtStatus.PerformLayout()
        Me.gbAudioStatus.ResumeLayout(False)
        Me.gbAudioStatus.PerformLayout()
        Me.PanelButtons.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gbExtStatus As System.Windows.Forms.GroupBox
    Friend WithEvents txtExtStatusBankID As System.Windows.Forms.TextBox
    Friend WithEvents lblExtStatusBankID As System.Windows.Forms.Label
    Friend WithEvents chkExtStatusEnabled As System.Windows.Forms.CheckBox
    Friend WithEvents gbAudioStatus As System.Windows.Forms.GroupBox
    Friend WithEvents txtAudioStatusExtID As System.Windows.Forms.TextBox
    Friend WithEvents lblAudioStatusExtID As System.Windows.Forms.Label
    Friend WithEvents txtAudioStatusPort As System.Windows.Forms.TextBox
    Friend WithEvents lblAudioStatusPort As System.Windows.Forms.Label
    Friend WithEvents txtAudioStatusAddress As System.Windows.Forms.TextBox
    Friend WithEvents lblAudioStatusAddress As System.Windows.Forms.Label
    Friend WithEvents chkAudioStatusEnabled As System.Windows.Forms.CheckBox
    Friend WithEvents cmdDefaults As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents PanelButtons As System.Windows.Forms.Panel
End Class
