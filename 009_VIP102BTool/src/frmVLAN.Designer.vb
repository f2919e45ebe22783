<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmVLAN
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
        Me.rbDisabled = New System.Windows.Forms.RadioButton
        Me.rbStatic = New System.Windows.Forms.RadioButton
        Me.txtStaticID = New System.Windows.Forms.TextBox
        Me.rbDHCP = New System.Windows.Forms.RadioButton
        Me.rbLLDP = New System.Windows.Forms.RadioButton
        Me.lblAppType = New System.Windows.Forms.Label
        Me.cboAppType = New System.Windows.Forms.ComboBox
        Me.lblLLDPTimeout = New System.Windows.Forms.Label
        Me.txtLLDPTimeout = New System.Windows.Forms.TextBox
        Me.cmdDefaults = New System.Windows.Forms.Button
        Me.cmdOK = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.rbDisabled)
        Me.GroupBox1.Controls.Add(Me.rbStatic)
        Me.GroupBox1.Controls.Add(Me.txtStaticID)
        Me.GroupBox1.Controls.Add(Me.rbDHCP)
        Me.GroupBox1.Controls.Add(Me.rbLLDP)
        Me.GroupBox1.Controls.Add(Me.lblAppType)
        Me.GroupBox1.Controls.Add(Me.cboAppType)
        Me.GroupBox1.Controls.Add(Me.lblLLDPTimeout)
        Me.GroupBox1.Controls.Add(Me.txtLLDPTimeout)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(330, 190)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "VLAN ID Assignment"
        '
        'rbDisabled
        '
        Me.rbDisabled.Location = New System.Drawing.Point(16, 22)
        Me.rbDisabled.Name = "rbDisabled"
        Me.rbDisabled.Size = New System.Drawing.Size(200, 20)
        Me.rbDisabled.TabIndex = 0
        Me.rbDisabled.Text = "Disabled"
        '
        'rbStatic
        '
        Me.rbStatic.Location = New System.Drawing.Point(16, 50)
        Me.rbStatic.Name = "rbStatic"
        Me.rbStatic.Size = New System.Drawing.Size(140, 20)
        Me.rbStatic.TabIndex = 1
        Me.rbStatic.Text = "Static VLAN ID:"
        '
        'txtStaticID
        '
        Me.txtStaticID.Location = New System.Drawing.Point(170, 50)
        Me.txtStaticID.MaxLength = 4
        Me.txtStaticID.Name = "txtStaticID"
        Me.txtStaticID.Size = New System.Drawing.Size(60, 20)
        Me.txtStaticID.TabIndex = 2
        '
        'rbDHCP
        '
        Me.rbDHCP.Location = New System.Drawing.Point(16, 78)
        Me.rbDHCP.Name = "rbDHCP"
        Me.rbDHCP.Size = New System.Drawing.Size(200, 20)
        Me.rbDHCP.TabIndex = 3
        Me.rbDHCP.Text = "Assigned by DHCP"
        '
        'rbLLDP
        '
        Me.rbLLDP.Location = New System.Drawing.Point(16, 106)
        Me.rbLLDP.Name = "rbLLDP"
        Me.rbLLDP.Size = New System.Drawing.Size(200, 20)
        Me.rbLLDP.TabIndex = 4
        Me.rbLLDP.Text = "Assigned by LLDP"
        '
        'lblAppType
        '
        Me.lblAppType.Location = New System.Drawing.Point(34, 132)
        Me.lblAppType.Name = "lblAppType"
        Me.lblAppType.Size = New System.Drawing.Size(130, 20)
        Me.lblAppType.TabIndex = 5
        Me.lblAppType.Text = "Application Type:"
        Me.lblAppType.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboAppType
        '
        Me.cboAppType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboAppType.Location = New System.Drawing.Point(170, 132)
        Me.cboAppType.Name = "cboAppType"
        Me.cboAppType.Size = New System.Drawing.Size(140, 21)
        Me.cboAppType.TabIndex = 6
        '
        'lblLLDPTimeout
        '
        Me.lblLLDPTimeout.Location = New System.Drawing.Point(34, 158)
        Me.lblLLDPTimeout.Name = "lblLLDPTimeout"
        Me.lblLLDPTimeout.Size = New System.Drawing.Size(130, 20)
        Me.lblLLDPTimeout.TabIndex = 7
        Me.lblLLDPTimeout.Text = "LLDP Timeout (secs):"
        Me.lblLLDPTimeout.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtLLDPTimeout
        '
        Me.txtLLDPTimeout.Location = New System.Drawing.Point(170, 158)
        Me.txtLLDPTimeout.MaxLength = 4
        Me.txtLLDPTimeout.Name = "txtLLDPTimeout"
        Me.txtLLDPTimeout.Size = New System.Drawing.Size(60, 20)
        Me.txtLLDPTimeout.TabIndex = 8
        '
        'cmdDefaults
        '
        Me.cmdDefaults.Location = New System.Drawing.Point(12, 214)
        Me.cmdDefaults.Name = "cmdDefaults"
        Me.cmdDefaults.Size = New System.Drawing.Size(75, 23)
        Me.cmdDefaults.TabIndex = 1
        Me.cmdDefaults.Text = "&Defaults"
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(186, 214)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 23)
        Me.cmdOK.TabIndex = 2
        Me.cmdOK.Text = "OK"
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(267, 214)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 3
        Me.cmdCancel.Text = "Cancel"
        '
        'frmVLAN
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(354, 249)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.cmdDefaults)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmVLAN"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "VLAN Settings"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents rbDisabled As System.Windows.Forms.RadioButton
    Friend WithEvents rbStatic As System.Windows.Forms.RadioButton
    Friend WithEvents txtStaticID As System.Windows.Forms.TextBox
    Friend WithEvents rbDHCP As System.Windows.Forms.RadioButton
    Friend WithEvents rbLLDP As System.Windows.Forms.RadioButton
    Friend WithEvents lblAppType As System.Windows.Forms.Label
    Friend WithEvents cboAppType As System.Windows.Forms.ComboBox
    Friend WithEvents lblLLDPTimeout As System.Windows.Forms.Label
    Friend WithEvents txtLLDPTimeout As System.Windows.Forms.TextBox
    Friend WithEvents cmdDefaults As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
End Class
