<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSettingsDefault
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
        Me.lblMsg = New System.Windows.Forms.Label
        Me.cmdOK = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.gb1 = New System.Windows.Forms.GroupBox
        Me.chkSecurity = New System.Windows.Forms.CheckBox
        Me.chkNetwork = New System.Windows.Forms.CheckBox
        Me.chkSetup = New System.Windows.Forms.CheckBox
        Me.chkDNS = New System.Windows.Forms.CheckBox
        Me.chkHostName = New System.Windows.Forms.CheckBox
        Me.chkBoxName = New System.Windows.Forms.CheckBox
        Me.cmdDefaults = New System.Windows.Forms.Button
        Me.gb1.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblMsg
        '
        Me.lblMsg.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblMsg.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMsg.Location = New System.Drawing.Point(16, 18)
        Me.lblMsg.Name = "lblMsg"
        Me.lblMsg.Padding = New System.Windows.Forms.Padding(5)
        Me.lblMsg.Size = New System.Drawing.Size(333, 69)
        Me.lblMsg.TabIndex = 4
        Me.lblMsg.Text = "Select any settings that should be preserved when defaults are used while adding " & _
            "devices."
        Me.lblMsg.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(64, 295)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 23)
        Me.cmdOK.TabIndex = 1
        Me.cmdOK.Text = "&OK"
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(145, 295)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 2
        Me.cmdCancel.Text = "&Cancel"
        '
        'gb1
        '
        Me.gb1.Controls.Add(Me.chkSecurity)
        Me.gb1.Controls.Add(Me.chkNetwork)
        Me.gb1.Controls.Add(Me.chkSetup)
        Me.gb1.Controls.Add(Me.chkDNS)
        Me.gb1.Controls.Add(Me.chkHostName)
        Me.gb1.Controls.Add(Me.chkBoxName)
        Me.gb1.Location = New System.Drawing.Point(16, 99)
        Me.gb1.Name = "gb1"
        Me.gb1.Size = New System.Drawing.Size(333, 184)
        Me.gb1.TabIndex = 0
        Me.gb1.TabStop = False
        '
        'chkSecurity
        '
        Me.chkSecurity.AutoSize = True
        Me.chkSecurity.Location = New System.Drawing.Point(20, 149)
        Me.chkSecurity.Name = "chkSecurity"
        Me.chkSecurity.Size = New System.Drawing.Size(105, 17)
        Me.chkSecurity.TabIndex = 5
        Me.chkSecurity.Text = "Security Settings"
        '
        'chkNetwork
        '
        Me.chkNetwork.AutoSize = True
        Me.chkNetwork.Checked = True
        Me.chkNetwork.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkNetwork.Enabled = False
        Me.chkNetwork.Location = New System.Drawing.Point(20, 19)
        Me.chkNetwork.Name = "chkNetwork"
        Me.chkNetwork.Size = New System.Drawing.Size(228, 17)
        Me.chkNetwork.TabIndex = 0
        Me.chkNetwork.Text = "Network Settings ( IP, Netmask, Gateway )"
        '
        'chkSetup
        '
        Me.chkSetup.AutoSize = True
        Me.chkSetup.Location = New System.Drawing.Point(20, 97)
        Me.chkSetup.Name = "chkSetup"
        Me.chkSetup.Size = New System.Drawing.Size(154, 17)
        Me.chkSetup.TabIndex = 3
        Me.chkSetup.Text = "Setup Ports and Addresses"
        '
        'chkDNS
        '
        Me.chkDNS.AutoSize = True
        Me.chkDNS.Location = New System.Drawing.Point(20, 123)
        Me.chkDNS.Name = "chkDNS"
        Me.chkDNS.Size = New System.Drawing.Size(88, 17)
        Me.chkDNS.TabIndex = 4
        Me.chkDNS.Text = "DNS Servers"
        '
        'chkHostName
        '
        Me.chkHostName.AutoSize = True
        Me.chkHostName.Location = New System.Drawing.Point(20, 71)
        Me.chkHostName.Name = "chkHostName"
        Me.chkHostName.Size = New System.Drawing.Size(79, 17)
        Me.chkHostName.TabIndex = 2
        Me.chkHostName.Text = "Host Name"
        '
        'chkBoxName
        '
        Me.chkBoxName.AutoSize = True
        Me.chkBoxName.Location = New System.Drawing.Point(20, 45)
        Me.chkBoxName.Name = "chkBoxName"
        Me.chkBoxName.Size = New System.Drawing.Size(91, 17)
        Me.chkBoxName.TabIndex = 1
        Me.chkBoxName.Text = "Device Name"
        '
        'cmdDefaults
        '
        Me.cmdDefaults.Location = New System.Drawing.Point(226, 295)
        Me.cmdDefaults.Name = "cmdDefaults"
        Me.cmdDefaults.Size = New System.Drawing.Size(75, 23)
        Me.cmdDefaults.TabIndex = 3
        Me.cmdDefaults.Text = "&Defaults"
        Me.cmdDefaults.UseVisualStyleBackColor = True
        '
        'frmSettingsDefault
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(364, 332)
        Me.Controls.Add(Me.cmdDefaults)
        Me.Controls.Add(Me.gb1)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.lblMsg)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSettingsDefault"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Settings For Using Defaults"
        Me.gb1.ResumeLayout(False)
        Me.gb1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblMsg As System.Windows.Forms.Label
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents gb1 As System.Windows.Forms.GroupBox
    Friend WithEvents chkSetup As System.Windows.Forms.CheckBox
    Friend WithEvents chkDNS As System.Windows.Forms.CheckBox
    Friend WithEvents chkHostName As System.Windows.Forms.CheckBox
    Friend WithEvents chkBoxName As System.Windows.Forms.CheckBox
    Friend WithEvents cmdDefaults As System.Windows.Forms.Button
    Friend WithEvents chkNetwork As System.Windows.Forms.CheckBox
    Friend WithEvents chkSecurity As System.Windows.Forms.CheckBox
End Class
