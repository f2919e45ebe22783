<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDhcpFallback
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
        Me.gbTimeout = New System.Windows.Forms.GroupBox()
        Me.dpTimeout = New VIP102BTool.DurationPicker()
        Me.lblTimeout = New System.Windows.Forms.Label()
        Me.gbFallback = New System.Windows.Forms.GroupBox()
        Me.cmdCurrent = New System.Windows.Forms.Button()
        Me.txtGateway = New System.Windows.Forms.TextBox()
        Me.txtIPAddr = New System.Windows.Forms.TextBox()
        Me.lblGateway = New System.Windows.Forms.Label()
        Me.lblNetMask = New System.Windows.Forms.Label()
        Me.lblIPAddr = New System.Windows.Forms.Label()
        Me.lblConflicts = New System.Windows.Forms.Label()
        Me.cboNetMask = New System.Windows.Forms.ComboBox()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdDefaults = New System.Windows.Forms.Button()
        Me.gbTimeout.SuspendLayout()
        Me.gbFallback.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbTimeout
        '
        Me.gbTimeout.Controls.Add(Me.dpTimeout)
        Me.gbTimeout.Controls.Add(Me.lblTimeout)
        Me.gbTimeout.Location = New System.Drawing.Point(13, 12)
        Me.gbTimeout.Name = "gbTimeout"
        Me.gbTimeout.Size = New System.Drawing.Size(362, 69)
        Me.gbTimeout.TabIndex = 1
        Me.gbTimeout.TabStop = False
        '
        'dpTimeout
        '
        Me.dpTimeout.BackColor = System.Drawing.SystemColors.Window
        Me.dpTimeout.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.dpTimeout.Duration = 180
        Me.dpTimeout.Location = New System.Drawing.Point(161, 28)
        Me.dpTimeout.MaxValue = 1200
        Me.dpTimeout.MinimumSize = New System.Drawing.Size(75, 22)
        Me.dpTimeout.MinValue = 60
        Me.dpTimeout.Name = "dpTimeout"
        Me.dpTimeout.ShowHours = False
        Me.dpTimeout.Size = New System.Drawing.Size(189, 22)
        Me.dpTimeout.TabIndex = 0
        '
        'lblTimeout
        '
        Me.lblTimeout.Location = New System.Drawing.Point(10, 27)
        Me.lblTimeout.Name = "lblTimeout"
        Me.lblTimeout.Size = New System.Drawing.Size(145, 23)
        Me.lblTimeout.TabIndex = 1
        Me.lblTimeout.Text = "DHCP Timeout ( mm:ss ):"
        Me.lblTimeout.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'gbFallback
        '
        Me.gbFallback.Controls.Add(Me.cmdCurrent)
        Me.gbFallback.Controls.Add(Me.txtGateway)
        Me.gbFallback.Controls.Add(Me.txtIPAddr)
        Me.gbFallback.Controls.Add(Me.lblGateway)
        Me.gbFallback.Controls.Add(Me.lblNetMask)
        Me.gbFallback.Controls.Add(Me.lblIPAddr)
        Me.gbFallback.Controls.Add(Me.lblConflicts)
        Me.gbFallback.Controls.Add(Me.cboNetMask)
        Me.gbFallback.Location = New System.Drawing.Point(13, 97)
        Me.gbFallback.Name = "gbFallback"
        Me.gbFallback.Size = New System.Drawing.Size(362, 179)
        Me.gbFallback.TabIndex = 0
        Me.gbFallback.TabStop = False
        Me.gbFallback.Text = "Static Fallback Settings after Timeout"
        '
        'cmdCurrent
        '
        Me.cmdCurrent.Location = New System.Drawing.Point(162, 28)
        Me.cmdCurrent.Name = "cmdCurrent"
        Me.cmdCurrent.Size = New System.Drawing.Size(188, 24)
        Me.cmdCurrent.TabIndex = 3
        Me.cmdCurrent.Text = "Use Active Values"
        '
        'txtGateway
        '
        Me.txtGateway.Location = New System.Drawing.Point(162, 110)
        Me.txtGateway.MaxLength = 15
        Me.txtGateway.Name = "txtGateway"
        Me.txtGateway.Size = New System.Drawing.Size(188, 20)
        Me.txtGateway.TabIndex = 2
        '
        'txtIPAddr
        '
        Me.txtIPAddr.Location = New System.Drawing.Point(162, 58)
        Me.txtIPAddr.MaxLength = 15
        Me.txtIPAddr.Name = "txtIPAddr"
        Me.txtIPAddr.Size = New System.Drawing.Size(188, 20)
        Me.txtIPAddr.TabIndex = 0
        '
        'lblGateway
        '
        Me.lblGateway.Location = New System.Drawing.Point(10, 112)
        Me.lblGateway.Name = "lblGateway"
        Me.lblGateway.Size = New System.Drawing.Size(146, 16)
        Me.lblGateway.TabIndex = 6
        Me.lblGateway.Text = "Gateway IP Address:"
        Me.lblGateway.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblNetMask
        '
        Me.lblNetMask.Location = New System.Drawing.Point(10, 86)
        Me.lblNetMask.Name = "lblNetMask"
        Me.lblNetMask.Size = New System.Drawing.Size(146, 16)
        Me.lblNetMask.TabIndex = 5
        Me.lblNetMask.Text = "Subnet Mask:"
        Me.lblNetMask.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblIPAddr
        '
        Me.lblIPAddr.Location = New System.Drawing.Point(10, 60)
        Me.lblIPAddr.Name = "lblIPAddr"
        Me.lblIPAddr.Size = New System.Drawing.Size(146, 16)
        Me.lblIPAddr.TabIndex = 4
        Me.lblIPAddr.Text = "IP Address:"
        Me.lblIPAddr.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblConflicts
        '
        Me.lblConflicts.ForeColor = System.Drawing.Color.Firebrick
        Me.lblConflicts.Location = New System.Drawing.Point(13, 136)
        Me.lblConflicts.Name = "lblConflicts"
        Me.lblConflicts.Size = New System.Drawing.Size(337, 32)
        Me.lblConflicts.TabIndex = 7
        Me.lblConflicts.Text = "Conflicts may exist with other devices"
        Me.lblConflicts.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblConflicts.Visible = False
        '
        'cboNetMask
        '
        Me.cboNetMask.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboNetMask.Location = New System.Drawing.Point(162, 84)
        Me.cboNetMask.Name = "cboNetMask"
        Me.cboNetMask.Size = New System.Drawing.Size(188, 21)
        Me.cboNetMask.TabIndex = 1
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(156, 293)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 24)
        Me.cmdCancel.TabIndex = 3
        Me.cmdCancel.Text = "&Cancel"
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(74, 293)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 24)
        Me.cmdOK.TabIndex = 2
        Me.cmdOK.Text = "&OK"
        '
        'cmdDefaults
        '
        Me.cmdDefaults.Location = New System.Drawing.Point(237, 293)
        Me.cmdDefaults.Name = "cmdDefaults"
        Me.cmdDefaults.Size = New System.Drawing.Size(78, 24)
        Me.cmdDefaults.TabIndex = 4
        Me.cmdDefaults.Text = "&Defaults"
        '
        'frmDhcpFallback
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(388, 334)
        Me.Controls.Add(Me.cmdDefaults)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.gbFallback)
        Me.Controls.Add(Me.gbTimeout)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmDhcpFallback"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "DHCP Fallback Settings"
        Me.gbTimeout.ResumeLayout(False)
        Me.gbFallback.ResumeLayout(False)
        Me.gbFallback.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gbTimeout As System.Windows.Forms.GroupBox
    Friend WithEvents dpTimeout As VIP102BTool.DurationPicker
    Friend WithEvents lblTimeout As System.Windows.Forms.Label
    Friend WithEvents gbFallback As System.Windows.Forms.GroupBox
    Friend WithEvents txtGateway As System.Windows.Forms.TextBox
    Friend WithEvents txtIPAddr As System.Windows.Forms.TextBox
    Friend WithEvents lblGateway As System.Windows.Forms.Label
    Friend WithEvents lblNetMask As System.Windows.Forms.Label
    Friend WithEvents lblIPAddr As System.Windows.Forms.Label
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdDefaults As System.Windows.Forms.Button
    Friend WithEvents cmdCurrent As System.Windows.Forms.Button
    Friend WithEvents lblConflicts As System.Windows.Forms.Label
    Friend WithEvents cboNetMask As System.Windows.Forms.ComboBox
End Class
