<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmWiFi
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
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.lblIntfConfig = New System.Windows.Forms.Label
        Me.cboIntfConfig = New System.Windows.Forms.ComboBox
        Me.lblWiFiAuth = New System.Windows.Forms.Label
        Me.cboWiFiAuth = New System.Windows.Forms.ComboBox
        Me.lblWiFiSSID = New System.Windows.Forms.Label
        Me.txtWiFiSSID = New System.Windows.Forms.TextBox
        Me.lblWiFiPasswd = New System.Windows.Forms.Label
        Me.txtWiFiPasswd = New System.Windows.Forms.TextBox
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.chkAPEnabled = New System.Windows.Forms.CheckBox
        Me.lblAPSSID = New System.Windows.Forms.Label
        Me.txtAPSSID = New System.Windows.Forms.TextBox
        Me.lblAPPasswd = New System.Windows.Forms.Label
        Me.txtAPPasswd = New System.Windows.Forms.TextBox
        Me.cmdDefaults = New System.Windows.Forms.Button
        Me.cmdOK = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.lblIntfConfig)
        Me.GroupBox1.Controls.Add(Me.cboIntfConfig)
        Me.GroupBox1.Controls.Add(Me.lblWiFiAuth)
        Me.GroupBox1.Controls.Add(Me.cboWiFiAuth)
        Me.GroupBox1.Controls.Add(Me.lblWiFiSSID)
        Me.GroupBox1.Controls.Add(Me.txtWiFiSSID)
        Me.GroupBox1.Controls.Add(Me.lblWiFiPasswd)
        Me.GroupBox1.Controls.Add(Me.txtWiFiPasswd)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(360, 140)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Wi-Fi"
        '
        'lblIntfConfig
        '
        Me.lblIntfConfig.Location = New System.Drawing.Point(14, 24)
        Me.lblIntfConfig.Name = "lblIntfConfig"
        Me.lblIntfConfig.Size = New System.Drawing.Size(120, 20)
        Me.lblIntfConfig.TabIndex = 0
        Me.lblIntfConfig.Text = "Interface:"
        Me.lblIntfConfig.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboIntfConfig
        '
        Me.cboIntfConfig.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboIntfConfig.Location = New System.Drawing.Point(140, 24)
        Me.cboIntfConfig.Name = "cboIntfConfig"
        Me.cboIntfConfig.Size = New System.Drawing.Size(200, 21)
        Me.cboIntfConfig.TabIndex = 1
        '
        'lblWiFiAuth
        '
        Me.lblWiFiAuth.Location = New System.Drawing.Point(14, 52)
        Me.lblWiFiAuth.Name = "lblWiFiAuth"
        Me.lblWiFiAuth.Size = New System.Drawing.Size(120, 20)
        Me.lblWiFiAuth.TabIndex = 2
        Me.lblWiFiAuth.Text = "Authentication:"
        Me.lblWiFiAuth.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboWiFiAuth
        '
        Me.cboWiFiAuth.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboWiFiAuth.Location = New System.Drawing.Point(140, 52)
        Me.cboWiFiAuth.Name = "cboWiFiAuth"
        Me.cboWiFiAuth.Size = New System.Drawing.Size(200, 21)
        Me.cboWiFiAuth.TabIndex = 3
        '
        'lblWiFiSSID
        '
        Me.lblWiFiSSID.Location = New System.Drawing.Point(14, 80)
        Me.lblWiFiSSID.Name = "lblWiFiSSID"
        Me.lblWiFiSSID.Size = New System.Drawing.Size(120, 20)
        Me.lblWiFiSSID.TabIndex = 4
        Me.lblWiFiSSID.Text = "Network Name (SSID):"
        Me.lblWiFiSSID.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtWiFiSSID
        '
        Me.txtWiFiSSID.Location = New System.Drawing.Point(140, 80)
        Me.txtWiFiSSID.Name = "txtWiFiSSID"
        Me.txtWiFiSSID.Size = New System.Drawing.Size(200, 20)
        Me.txtWiFiSSID.TabIndex = 5
        '
        'lblWiFiPasswd
        '
        Me.lblWiFiPasswd.Location = New System.Drawing.Point(14, 108)
        Me.lblWiFiPasswd.Name = "lblWiFiPasswd"
        Me.lblWiFiPasswd.Size = New System.Drawing.Size(120, 20)
        Me.lblWiFiPasswd.TabIndex = 6
        Me.lblWiFiPasswd.Text = "Network Key:"
        Me.lblWiFiPasswd.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtWiFiPasswd
        '
        Me.txtWiFiPasswd.Location = New System.Drawing.Point(140, 108)
        Me.txtWiFiPasswd.Name = "txtWiFiPasswd"
        Me.txtWiFiPasswd.Size = New System.Drawing.Size(200, 20)
        Me.txtWiFiPasswd.TabIndex = 7
        Me.txtWiFiPasswd.UseSystemPasswordChar = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.chkAPEnabled)
        Me.GroupBox2.Controls.Add(Me.lblAPSSID)
        Me.GroupBox2.Controls.Add(Me.txtAPSSID)
        Me.GroupBox2.Controls.Add(Me.lblAPPasswd)
        Me.GroupBox2.Controls.Add(Me.txtAPPasswd)
        Me.GroupBox2.Location = New System.Drawing.Point(12, 160)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(360, 110)
        Me.GroupBox2.TabIndex = 1
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Access Point"
        '
        'chkAPEnabled
        '
        Me.chkAPEnabled.Location = New System.Drawing.Point(14, 22)
        Me.chkAPEnabled.Name = "chkAPEnabled"
        Me.chkAPEnabled.Size = New System.Drawing.Size(200, 20)
        Me.chkAPEnabled.TabIndex = 0
        Me.chkAPEnabled.Text = "Enable Access Point"
        '
        'lblAPSSID
        '
        Me.lblAPSSID.Location = New System.Drawing.Point(14, 50)
        Me.lblAPSSID.Name = "lblAPSSID"
        Me.lblAPSSID.Size = New System.Drawing.Size(120, 20)
        Me.lblAPSSID.TabIndex = 1
        Me.lblAPSSID.Text = "Access Point Name:"
        Me.lblAPSSID.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtAPSSID
        '
        Me.txtAPSSID.Location = New System.Drawing.Point(140, 50)
        Me.txtAPSSID.Name = "txtAPSSID"
        Me.txtAPSSID.Size = New System.Drawing.Size(200, 20)
        Me.txtAPSSID.TabIndex = 2
        '
        'lblAPPasswd
        '
        Me.lblAPPasswd.Location = New System.Drawing.Point(14, 78)
        Me.lblAPPasswd.Name = "lblAPPasswd"
        Me.lblAPPasswd.Size = New System.Drawing.Size(120, 20)
        Me.lblAPPasswd.TabIndex = 3
        Me.lblAPPasswd.Text = "Password:"
        Me.lblAPPasswd.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtAPPasswd
        '
        Me.txtAPPasswd.Location = New System.Drawing.Point(140, 78)
        Me.txtAPPasswd.Name = "txtAPPasswd"
        Me.txtAPPasswd.Size = New System.Drawing.Size(200, 20)
        Me.txtAPPasswd.TabIndex = 4
        Me.txtAPPasswd.UseSystemPasswordChar = True
        '
        'cmdDefaults
        '
        Me.cmdDefaults.Location = New System.Drawing.Point(12, 282)
        Me.cmdDefaults.Name = "cmdDefaults"
        Me.cmdDefaults.Size = New System.Drawing.Size(75, 23)
        Me.cmdDefaults.TabIndex = 2
        Me.cmdDefaults.Text = "&Defaults"
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(216, 282)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 23)
        Me.cmdOK.TabIndex = 3
        Me.cmdOK.Text = "OK"
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(297, 282)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 4
        Me.cmdCancel.Text = "Cancel"
        '
        'frmWiFi
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(384, 317)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.cmdDefaults)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmWiFi"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Wi-Fi Settings"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents lblIntfConfig As System.Windows.Forms.Label
    Friend WithEvents cboIntfConfig As System.Windows.Forms.ComboBox
    Friend WithEvents lblWiFiAuth As System.Windows.Forms.Label
    Friend WithEvents cboWiFiAuth As System.Windows.Forms.ComboBox
    Friend WithEvents lblWiFiSSID As System.Windows.Forms.Label
    Friend WithEvents txtWiFiSSID As System.Windows.Forms.TextBox
    Friend WithEvents lblWiFiPasswd As System.Windows.Forms.Label
    Friend WithEvents txtWiFiPasswd As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents chkAPEnabled As System.Windows.Forms.CheckBox
    Friend WithEvents lblAPSSID As System.Windows.Forms.Label
    Friend WithEvents txtAPSSID As System.Windows.Forms.TextBox
    Friend WithEvents lblAPPasswd As System.Windows.Forms.Label
    Friend WithEvents txtAPPasswd As System.Windows.Forms.TextBox
    Friend WithEvents cmdDefaults As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
End Class
