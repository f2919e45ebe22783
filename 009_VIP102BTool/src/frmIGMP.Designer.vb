<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmIGMP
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
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.cmdOK = New System.Windows.Forms.Button
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.txtKAPort = New System.Windows.Forms.TextBox
        Me.dpKAInterval = New DurationPicker
        Me.lblKAInterval = New System.Windows.Forms.Label
        Me.lblKAPort = New System.Windows.Forms.Label
        Me.chkKAEnabled = New System.Windows.Forms.CheckBox
        Me.cmdDefaults = New System.Windows.Forms.Button
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(150, 154)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 24)
        Me.cmdCancel.TabIndex = 2
        Me.cmdCancel.Text = "&Cancel"
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(69, 154)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 24)
        Me.cmdOK.TabIndex = 1
        Me.cmdOK.Text = "&OK"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.txtKAPort)
        Me.GroupBox1.Controls.Add(Me.dpKAInterval)
        Me.GroupBox1.Controls.Add(Me.lblKAInterval)
        Me.GroupBox1.Controls.Add(Me.lblKAPort)
        Me.GroupBox1.Controls.Add(Me.chkKAEnabled)
        Me.GroupBox1.Location = New System.Drawing.Point(13, 13)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(354, 126)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        '
        'txtKAPort
        '
        Me.txtKAPort.Location = New System.Drawing.Point(171, 85)
        Me.txtKAPort.MaxLength = 5
        Me.txtKAPort.Name = "txtKAPort"
        Me.txtKAPort.Size = New System.Drawing.Size(167, 20)
        Me.txtKAPort.TabIndex = 2
        '
        'dpKAInterval
        '
        Me.dpKAInterval.BackColor = System.Drawing.SystemColors.Window
        Me.dpKAInterval.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.dpKAInterval.Duration = 10
        Me.dpKAInterval.Location = New System.Drawing.Point(171, 53)
        Me.dpKAInterval.MaxValue = 3600
        Me.dpKAInterval.MinimumSize = New System.Drawing.Size(75, 22)
        Me.dpKAInterval.MinValue = 1
        Me.dpKAInterval.Name = "dpKAInterval"
        Me.dpKAInterval.ShowHours = False
        Me.dpKAInterval.Size = New System.Drawing.Size(167, 22)
        Me.dpKAInterval.TabIndex = 1
        '
        'lblKAInterval
        '
        Me.lblKAInterval.AutoSize = True
        Me.lblKAInterval.Location = New System.Drawing.Point(15, 58)
        Me.lblKAInterval.Name = "lblKAInterval"
        Me.lblKAInterval.Size = New System.Drawing.Size(89, 13)
        Me.lblKAInterval.TabIndex = 3
        Me.lblKAInterval.Text = "Interval ( mm:ss ):"
        '
        'lblKAPort
        '
        Me.lblKAPort.AutoSize = True
        Me.lblKAPort.Location = New System.Drawing.Point(15, 89)
        Me.lblKAPort.Name = "lblKAPort"
        Me.lblKAPort.Size = New System.Drawing.Size(83, 13)
        Me.lblKAPort.TabIndex = 4
        Me.lblKAPort.Text = "Keep Alive Port:"
        '
        'chkKAEnabled
        '
        Me.chkKAEnabled.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkKAEnabled.Location = New System.Drawing.Point(15, 24)
        Me.chkKAEnabled.Name = "chkKAEnabled"
        Me.chkKAEnabled.Size = New System.Drawing.Size(170, 23)
        Me.chkKAEnabled.TabIndex = 0
        Me.chkKAEnabled.Text = "Enable IGMP Keep Alive:"
        '
        'cmdDefaults
        '
        Me.cmdDefaults.Location = New System.Drawing.Point(231, 153)
        Me.cmdDefaults.Name = "cmdDefaults"
        Me.cmdDefaults.Size = New System.Drawing.Size(80, 25)
        Me.cmdDefaults.TabIndex = 3
        Me.cmdDefaults.Text = "&Defaults"
        '
        'frmIGMP
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(381, 194)
        Me.Controls.Add(Me.cmdDefaults)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmIGMP"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "IGMP Keep Alive"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents chkKAEnabled As System.Windows.Forms.CheckBox
    Friend WithEvents dpKAInterval As DurationPicker
    Friend WithEvents lblKAInterval As System.Windows.Forms.Label
    Friend WithEvents lblKAPort As System.Windows.Forms.Label
    Friend WithEvents txtKAPort As System.Windows.Forms.TextBox
    Friend WithEvents cmdDefaults As System.Windows.Forms.Button
End Class
