<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmWebInterface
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
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.PanelHttps = New System.Windows.Forms.Panel()
        Me.chkHttpsOnly = New System.Windows.Forms.CheckBox()
        Me.chkHttpsFlag = New System.Windows.Forms.CheckBox()
        Me.PanelCert = New System.Windows.Forms.Panel()
        Me.cmdCert = New System.Windows.Forms.Button()
        Me.cboCert = New System.Windows.Forms.ComboBox()
        Me.lblCert = New System.Windows.Forms.Label()
        Me.chkEnable = New System.Windows.Forms.CheckBox()
        Me.PanelSettings = New System.Windows.Forms.Panel()
        Me.txtPassword2 = New PasswordBox()
        Me.txtPassword1 = New PasswordBox()
        Me.dpTimeout = New DurationPicker()
        Me.lblPassword2 = New System.Windows.Forms.Label()
        Me.lblTimeout = New System.Windows.Forms.Label()
        Me.lblPassword1 = New System.Windows.Forms.Label()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.GroupBox1.SuspendLayout()
        Me.PanelHttps.SuspendLayout()
        Me.PanelCert.SuspendLayout()
        Me.PanelSettings.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.PanelHttps)
        Me.GroupBox1.Controls.Add(Me.chkEnable)
        Me.GroupBox1.Controls.Add(Me.PanelSettings)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(510, 255)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        '
        'PanelHttps
        '
        Me.PanelHttps.Controls.Add(Me.chkHttpsOnly)
        Me.PanelHttps.Controls.Add(Me.chkHttpsFlag)
        Me.PanelHttps.Controls.Add(Me.PanelCert)
        Me.PanelHttps.Location = New System.Drawing.Point(6, 170)
        Me.PanelHttps.Name = "PanelHttps"
        Me.PanelHttps.Size = New System.Drawing.Size(498, 79)
        Me.PanelHttps.TabIndex = 2
        '
        'chkHttpsOnly
        '
        Me.chkHttpsOnly.AutoSize = True
        Me.chkHttpsOnly.Location = New System.Drawing.Point(185, 14)
        Me.chkHttpsOnly.Name = "chkHttpsOnly"
        Me.chkHttpsOnly.Size = New System.Drawing.Size(93, 17)
        Me.chkHttpsOnly.TabIndex = 1
        Me.chkHttpsOnly.Text = "Disable HTTP"
        '
        'chkHttpsFlag
        '
        Me.chkHttpsFlag.AutoSize = True
        Me.chkHttpsFlag.Location = New System.Drawing.Point(34, 14)
        Me.chkHttpsFlag.Name = "chkHttpsFlag"
        Me.chkHttpsFlag.Size = New System.Drawing.Size(98, 17)
        Me.chkHttpsFlag.TabIndex = 0
        Me.chkHttpsFlag.Text = "Enable HTTPS"
        '
        'PanelCert
        '
        Me.PanelCert.Controls.Add(Me.cmdCert)
        Me.PanelCert.Controls.Add(Me.cboCert)
        Me.PanelCert.Controls.Add(Me.lblCert)
        Me.PanelCert.Location = New System.Drawing.Point(48, 40)
        Me.PanelCert.Name = "PanelCert"
        Me.PanelCert.Size = New System.Drawing.Size(445, 34)
        Me.PanelCert.TabIndex = 2
        '
        'cmdCert
        '
        Me.cmdCert.Image = My.Resources.Resources.CertificateSmall
        Me.cmdCert.Location = New System.Drawing.Point(415, 4)
        Me.cmdCert.Name = "cmdCert"
        Me.cmdCert.Size = New System.Drawing.Size(26, 26)
        Me.cmdCert.TabIndex = 1
        '
        'cboCert
        '
        Me.cboCert.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboCert.Location = New System.Drawing.Point(137, 7)
        Me.cboCert.Name = "cboCert"
        Me.cboCert.Size = New System.Drawing.Size(274, 21)
        Me.cboCert.TabIndex = 0
        '
        'lblCert
        '
        Me.lblCert.Location = New System.Drawing.Point(8, 9)
        Me.lblCert.Name = "lblCert"
        Me.lblCert.Size = New System.Drawing.Size(116, 16)
        Me.lblCert.TabIndex = 2
        Me.lblCert.Text = "HTTPS Certificate:"
        Me.lblCert.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkEnable
        '
        Me.chkEnable.AutoSize = True
        Me.chkEnable.Location = New System.Drawing.Point(20, 24)
        Me.chkEnable.Name = "chkEnable"
        Me.chkEnable.Size = New System.Drawing.Size(130, 17)
        Me.chkEnable.TabIndex = 0
        Me.chkEnable.Text = "Enable Web Interface"
        '
        'PanelSettings
        '
        Me.PanelSettings.Controls.Add(Me.txtPassword2)
        Me.PanelSettings.Controls.Add(Me.txtPassword1)
        Me.PanelSettings.Controls.Add(Me.dpTimeout)
        Me.PanelSettings.Controls.Add(Me.lblPassword2)
        Me.PanelSettings.Controls.Add(Me.lblTimeout)
        Me.PanelSettings.Controls.Add(Me.lblPassword1)
        Me.PanelSettings.Location = New System.Drawing.Point(6, 49)
        Me.PanelSettings.Name = "PanelSettings"
        Me.PanelSettings.Size = New System.Drawing.Size(498, 114)
        Me.PanelSettings.TabIndex = 1
        '
        'txtPassword2
        '
        Me.txtPassword2.Location = New System.Drawing.Point(185, 83)
        Me.txtPassword2.Name = "txtPassword2"
        Me.txtPassword2.ShowPasswordEye = True
        Me.txtPassword2.SiblingBox = Me.txtPassword1
        Me.txtPassword2.Size = New System.Drawing.Size(304, 23)
        Me.txtPassword2.TabIndex = 2
        '
        'txtPassword1
        '
        Me.txtPassword1.Location = New System.Drawing.Point(185, 54)
        Me.txtPassword1.Name = "txtPassword1"
        Me.txtPassword1.ShowPasswordEye = True
        Me.txtPassword1.SiblingBox = Me.txtPassword2
        Me.txtPassword1.Size = New System.Drawing.Size(304, 23)
        Me.txtPassword1.TabIndex = 1
        '
        'dpTimeout
        '
        Me.dpTimeout.BackColor = System.Drawing.SystemColors.Window
        Me.dpTimeout.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.dpTimeout.Location = New System.Drawing.Point(185, 12)
        Me.dpTimeout.MaxValue = 5999
        Me.dpTimeout.MinimumSize = New System.Drawing.Size(75, 22)
        Me.dpTimeout.Name = "dpTimeout"
        Me.dpTimeout.ShowHours = False
        Me.dpTimeout.Size = New System.Drawing.Size(304, 22)
        Me.dpTimeout.TabIndex = 0
        '
        'lblPassword2
        '
        Me.lblPassword2.AutoSize = True
        Me.lblPassword2.Location = New System.Drawing.Point(31, 88)
        Me.lblPassword2.Name = "lblPassword2"
        Me.lblPassword2.Size = New System.Drawing.Size(119, 13)
        Me.lblPassword2.TabIndex = 5
        Me.lblPassword2.Text = "Confirm New Password:"
        '
        'lblTimeout
        '
        Me.lblTimeout.AutoSize = True
        Me.lblTimeout.Location = New System.Drawing.Point(31, 17)
        Me.lblTimeout.Name = "lblTimeout"
        Me.lblTimeout.Size = New System.Drawing.Size(132, 13)
        Me.lblTimeout.TabIndex = 3
        Me.lblTimeout.Text = "Session Timeout ( mm:ss ):"
        '
        'lblPassword1
        '
        Me.lblPassword1.AutoSize = True
        Me.lblPassword1.Location = New System.Drawing.Point(31, 59)
        Me.lblPassword1.Name = "lblPassword1"
        Me.lblPassword1.Size = New System.Drawing.Size(109, 13)
        Me.lblPassword1.TabIndex = 4
        Me.lblPassword1.Text = "Enter New Password:"
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(283, 277)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 2
        Me.cmdCancel.Text = "&Cancel"
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(202, 277)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 23)
        Me.cmdOK.TabIndex = 1
        Me.cmdOK.Text = "&OK"
        '
        'frmWebInterface
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(535, 313)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmWebInterface"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Web Interface Settings"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.PanelHttps.ResumeLayout(False)
        Me.PanelHttps.PerformLayout()
        Me.PanelCert.ResumeLayout(False)
        Me.PanelSettings.ResumeLayout(False)
        Me.PanelSettings.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents chkEnable As System.Windows.Forms.CheckBox
    Friend WithEvents dpTimeout As DurationPicker
    Friend WithEvents lblTimeout As System.Windows.Forms.Label
    Friend WithEvents lblPassword2 As System.Windows.Forms.Label
    Friend WithEvents lblPassword1 As System.Windows.Forms.Label
    Friend WithEvents PanelSettings As System.Windows.Forms.Panel
    Friend WithEvents PanelHttps As System.Windows.Forms.Panel
    Friend WithEvents chkHttpsFlag As System.Windows.Forms.CheckBox
    Friend WithEvents chkHttpsOnly As System.Windows.Forms.CheckBox
    Friend WithEvents cmdCert As System.Windows.Forms.Button
    Friend WithEvents cboCert As System.Windows.Forms.ComboBox
    Friend WithEvents lblCert As System.Windows.Forms.Label
    Friend WithEvents PanelCert As System.Windows.Forms.Panel
    Friend WithEvents txtPassword1 As PasswordBox
    Friend WithEvents txtPassword2 As PasswordBox
End Class
