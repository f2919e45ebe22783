<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Friend Class frmSettings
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
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.txtDebugPort = New System.Windows.Forms.TextBox()
        Me.txtDebugMcast = New System.Windows.Forms.TextBox()
        Me.lblDebugMcast = New System.Windows.Forms.Label()
        Me.txtSetupPort = New System.Windows.Forms.TextBox()
        Me.lblSetupPort = New System.Windows.Forms.Label()
        Me.lblDebugPort = New System.Windows.Forms.Label()
        Me.cmdDefaults = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.txtDebugPort)
        Me.GroupBox1.Controls.Add(Me.txtDebugMcast)
        Me.GroupBox1.Controls.Add(Me.lblDebugMcast)
        Me.GroupBox1.Controls.Add(Me.txtSetupPort)
        Me.GroupBox1.Controls.Add(Me.lblSetupPort)
        Me.GroupBox1.Controls.Add(Me.lblDebugPort)
        Me.GroupBox1.Location = New System.Drawing.Point(13, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(393, 123)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        '
        'txtDebugPort
        '
        Me.txtDebugPort.Location = New System.Drawing.Point(184, 55)
        Me.txtDebugPort.MaxLength = 5
        Me.txtDebugPort.Name = "txtDebugPort"
        Me.txtDebugPort.Size = New System.Drawing.Size(189, 20)
        Me.txtDebugPort.TabIndex = 1
        '
        'txtDebugMcast
        '
        Me.txtDebugMcast.Location = New System.Drawing.Point(184, 81)
        Me.txtDebugMcast.MaxLength = 15
        Me.txtDebugMcast.Name = "txtDebugMcast"
        Me.txtDebugMcast.Size = New System.Drawing.Size(189, 20)
        Me.txtDebugMcast.TabIndex = 2
        '
        'lblDebugMcast
        '
        Me.lblDebugMcast.Location = New System.Drawing.Point(21, 83)
        Me.lblDebugMcast.Name = "lblDebugMcast"
        Me.lblDebugMcast.Size = New System.Drawing.Size(156, 17)
        Me.lblDebugMcast.TabIndex = 5
        Me.lblDebugMcast.Text = "Debug Multicast Address:"
        Me.lblDebugMcast.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtSetupPort
        '
        Me.txtSetupPort.Location = New System.Drawing.Point(184, 29)
        Me.txtSetupPort.MaxLength = 5
        Me.txtSetupPort.Name = "txtSetupPort"
        Me.txtSetupPort.Size = New System.Drawing.Size(189, 20)
        Me.txtSetupPort.TabIndex = 0
        '
        'lblSetupPort
        '
        Me.lblSetupPort.Location = New System.Drawing.Point(21, 31)
        Me.lblSetupPort.Name = "lblSetupPort"
        Me.lblSetupPort.Size = New System.Drawing.Size(156, 17)
        Me.lblSetupPort.TabIndex = 3
        Me.lblSetupPort.Text = "Primary Setup Port:"
        Me.lblSetupPort.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblDebugPort
        '
        Me.lblDebugPort.Location = New System.Drawing.Point(21, 57)
        Me.lblDebugPort.Name = "lblDebugPort"
        Me.lblDebugPort.Size = New System.Drawing.Size(156, 17)
        Me.lblDebugPort.TabIndex = 4
        Me.lblDebugPort.Text = "Secondary Debug Port:"
        Me.lblDebugPort.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmdDefaults
        '
        Me.cmdDefaults.Location = New System.Drawing.Point(253, 150)
        Me.cmdDefaults.Name = "cmdDefaults"
        Me.cmdDefaults.Size = New System.Drawing.Size(75, 23)
        Me.cmdDefaults.TabIndex = 3
        Me.cmdDefaults.Text = "&Defaults"
        Me.cmdDefaults.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(172, 150)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 2
        Me.cmdCancel.Text = "&Cancel"
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(91, 150)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 23)
        Me.cmdOK.TabIndex = 1
        Me.cmdOK.Text = "&OK"
        '
        'frmSettings
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(419, 188)
        Me.Controls.Add(Me.cmdDefaults)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSettings"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Settings"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents txtDebugPort As System.Windows.Forms.TextBox
    Friend WithEvents txtDebugMcast As System.Windows.Forms.TextBox
    Friend WithEvents lblDebugMcast As System.Windows.Forms.Label
    Friend WithEvents txtSetupPort As System.Windows.Forms.TextBox
    Friend WithEvents lblSetupPort As System.Windows.Forms.Label
    Friend WithEvents lblDebugPort As System.Windows.Forms.Label
    Friend WithEvents cmdDefaults As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
End Class
