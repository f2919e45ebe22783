<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSecureDisplay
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
        Me.chkIndeterminate = New System.Windows.Forms.CheckBox
        Me.chkUnchangeable = New System.Windows.Forms.CheckBox
        Me.chkSummary = New System.Windows.Forms.CheckBox
        Me.chkRequired = New System.Windows.Forms.CheckBox
        Me.chkDisplayMain = New System.Windows.Forms.CheckBox
        Me.cmdDefaults = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.cmdOK = New System.Windows.Forms.Button
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.chkIndeterminate)
        Me.GroupBox1.Controls.Add(Me.chkUnchangeable)
        Me.GroupBox1.Controls.Add(Me.chkSummary)
        Me.GroupBox1.Controls.Add(Me.chkRequired)
        Me.GroupBox1.Controls.Add(Me.chkDisplayMain)
        Me.GroupBox1.Location = New System.Drawing.Point(16, 13)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(449, 210)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        '
        'chkIndeterminate
        '
        Me.chkIndeterminate.AutoSize = True
        Me.chkIndeterminate.Location = New System.Drawing.Point(40, 168)
        Me.chkIndeterminate.Name = "chkIndeterminate"
        Me.chkIndeterminate.Size = New System.Drawing.Size(327, 17)
        Me.chkIndeterminate.TabIndex = 4
        Me.chkIndeterminate.Text = "Ignore devices in an Indeterminate state for the main status icon"
        '
        'chkUnchangeable
        '
        Me.chkUnchangeable.AutoSize = True
        Me.chkUnchangeable.Location = New System.Drawing.Point(40, 133)
        Me.chkUnchangeable.Name = "chkUnchangeable"
        Me.chkUnchangeable.Size = New System.Drawing.Size(325, 17)
        Me.chkUnchangeable.TabIndex = 3
        Me.chkUnchangeable.Text = "Ignore devices that cannot be changed for the main status icon"
        '
        'chkSummary
        '
        Me.chkSummary.AutoSize = True
        Me.chkSummary.Location = New System.Drawing.Point(40, 63)
        Me.chkSummary.Name = "chkSummary"
        Me.chkSummary.Size = New System.Drawing.Size(327, 17)
        Me.chkSummary.TabIndex = 1
        Me.chkSummary.Text = "Display the status of each individual device on the Summary tab"
        '
        'chkRequired
        '
        Me.chkRequired.AutoSize = True
        Me.chkRequired.Location = New System.Drawing.Point(40, 98)
        Me.chkRequired.Name = "chkRequired"
        Me.chkRequired.Size = New System.Drawing.Size(336, 17)
        Me.chkRequired.TabIndex = 2
        Me.chkRequired.Text = "Only display the status when Secure Communications are required"
        '
        'chkDisplayMain
        '
        Me.chkDisplayMain.AutoSize = True
        Me.chkDisplayMain.Location = New System.Drawing.Point(16, 28)
        Me.chkDisplayMain.Name = "chkDisplayMain"
        Me.chkDisplayMain.Size = New System.Drawing.Size(286, 17)
        Me.chkDisplayMain.TabIndex = 0
        Me.chkDisplayMain.Text = "Display the status of detected communication protocols"
        '
        'cmdDefaults
        '
        Me.cmdDefaults.Location = New System.Drawing.Point(284, 238)
        Me.cmdDefaults.Name = "cmdDefaults"
        Me.cmdDefaults.Size = New System.Drawing.Size(75, 23)
        Me.cmdDefaults.TabIndex = 3
        Me.cmdDefaults.Text = "&Defaults"
        Me.cmdDefaults.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(203, 238)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 2
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(122, 238)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 23)
        Me.cmdOK.TabIndex = 1
        Me.cmdOK.Text = "&OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'frmSecureDisplay
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(481, 276)
        Me.Controls.Add(Me.cmdDefaults)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSecureDisplay"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Communication Protocol Settings"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents cmdDefaults As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents chkRequired As System.Windows.Forms.CheckBox
    Friend WithEvents chkDisplayMain As System.Windows.Forms.CheckBox
    Friend WithEvents chkUnchangeable As System.Windows.Forms.CheckBox
    Friend WithEvents chkSummary As System.Windows.Forms.CheckBox
    Friend WithEvents chkIndeterminate As System.Windows.Forms.CheckBox

End Class
