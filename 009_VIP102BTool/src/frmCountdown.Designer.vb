<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCountdown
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
        Me.lblSeconds = New System.Windows.Forms.Label
        Me.lblMinutes = New System.Windows.Forms.Label
        Me.lblHours = New System.Windows.Forms.Label
        Me.cboPriority = New System.Windows.Forms.ComboBox
        Me.lblPriority = New System.Windows.Forms.Label
        Me.chkDownBuzzZero = New System.Windows.Forms.CheckBox
        Me.dpDownWarn = New VIP102BTool.DurationPicker
        Me.lblDownWarn = New System.Windows.Forms.Label
        Me.dpDownMaxNeg = New VIP102BTool.DurationPicker
        Me.lblDownMaxNeg = New System.Windows.Forms.Label
        Me.chkDownGoNeg = New System.Windows.Forms.CheckBox
        Me.dpDownInc = New VIP102BTool.DurationPicker
        Me.dpDownMax = New VIP102BTool.DurationPicker
        Me.lblDownMax = New System.Windows.Forms.Label
        Me.dpDownMin = New VIP102BTool.DurationPicker
        Me.lblDownMin = New System.Windows.Forms.Label
        Me.dpDownSecs = New VIP102BTool.DurationPicker
        Me.lblDownSecs = New System.Windows.Forms.Label
        Me.lblDownInc = New System.Windows.Forms.Label
        Me.cmdDefaults = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.cmdOK = New System.Windows.Forms.Button
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.lblSeconds)
        Me.GroupBox1.Controls.Add(Me.lblMinutes)
        Me.GroupBox1.Controls.Add(Me.lblHours)
        Me.GroupBox1.Controls.Add(Me.cboPriority)
        Me.GroupBox1.Controls.Add(Me.lblPriority)
        Me.GroupBox1.Controls.Add(Me.chkDownBuzzZero)
        Me.GroupBox1.Controls.Add(Me.dpDownWarn)
        Me.GroupBox1.Controls.Add(Me.lblDownWarn)
        Me.GroupBox1.Controls.Add(Me.dpDownMaxNeg)
        Me.GroupBox1.Controls.Add(Me.lblDownMaxNeg)
        Me.GroupBox1.Controls.Add(Me.chkDownGoNeg)
        Me.GroupBox1.Controls.Add(Me.dpDownInc)
        Me.GroupBox1.Controls.Add(Me.dpDownMax)
        Me.GroupBox1.Controls.Add(Me.lblDownMax)
        Me.GroupBox1.Controls.Add(Me.dpDownMin)
        Me.GroupBox1.Controls.Add(Me.lblDownMin)
        Me.GroupBox1.Controls.Add(Me.dpDownSecs)
        Me.GroupBox1.Controls.Add(Me.lblDownSecs)
        Me.GroupBox1.Controls.Add(Me.lblDownInc)
        Me.GroupBox1.Location = New System.Drawing.Point(18, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(340, 314)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        '
        'lblSeconds
        '
        Me.lblSeconds.AutoSize = True
        Me.lblSeconds.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSeconds.Location = New System.Drawing.Point(294, 16)
        Me.lblSeconds.Name = "lblSeconds"
        Me.lblSeconds.Size = New System.Drawing.Size(21, 13)
        Me.lblSeconds.TabIndex = 18
        Me.lblSeconds.Text = "SS"
        '
        'lblMinutes
        '
        Me.lblMinutes.AutoSize = True
        Me.lblMinutes.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMinutes.Location = New System.Drawing.Point(248, 16)
        Me.lblMinutes.Name = "lblMinutes"
        Me.lblMinutes.Size = New System.Drawing.Size(27, 13)
        Me.lblMinutes.TabIndex = 17
        Me.lblMinutes.Text = "MM"
        '
        'lblHours
        '
        Me.lblHours.AutoSize = True
        Me.lblHours.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHours.Location = New System.Drawing.Point(208, 16)
        Me.lblHours.Name = "lblHours"
        Me.lblHours.Size = New System.Drawing.Size(23, 13)
        Me.lblHours.TabIndex = 16
        Me.lblHours.Text = "HH"
        '
        'cboPriority
        '
        Me.cboPriority.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboPriority.Location = New System.Drawing.Point(203, 277)
        Me.cboPriority.Name = "cboPriority"
        Me.cboPriority.Size = New System.Drawing.Size(116, 21)
        Me.cboPriority.TabIndex = 8
        '
        'lblPriority
        '
        Me.lblPriority.AutoSize = True
        Me.lblPriority.Location = New System.Drawing.Point(17, 281)
        Me.lblPriority.Name = "lblPriority"
        Me.lblPriority.Size = New System.Drawing.Size(41, 13)
        Me.lblPriority.TabIndex = 15
        Me.lblPriority.Text = "Priority:"
        '
        'chkDownBuzzZero
        '
        Me.chkDownBuzzZero.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkDownBuzzZero.Location = New System.Drawing.Point(17, 192)
        Me.chkDownBuzzZero.Name = "chkDownBuzzZero"
        Me.chkDownBuzzZero.Size = New System.Drawing.Size(200, 17)
        Me.chkDownBuzzZero.TabIndex = 5
        Me.chkDownBuzzZero.Text = "Countdown Buzz Zero:"
        Me.chkDownBuzzZero.UseVisualStyleBackColor = True
        '
        'dpDownWarn
        '
        Me.dpDownWarn.BackColor = System.Drawing.SystemColors.Window
        Me.dpDownWarn.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.dpDownWarn.Location = New System.Drawing.Point(203, 157)
        Me.dpDownWarn.MaxValue = 5999
        Me.dpDownWarn.MinimumSize = New System.Drawing.Size(75, 22)
        Me.dpDownWarn.Name = "dpDownWarn"
        Me.dpDownWarn.Size = New System.Drawing.Size(116, 22)
        Me.dpDownWarn.TabIndex = 4
        '
        'lblDownWarn
        '
        Me.lblDownWarn.AutoSize = True
        Me.lblDownWarn.Location = New System.Drawing.Point(17, 162)
        Me.lblDownWarn.Name = "lblDownWarn"
        Me.lblDownWarn.Size = New System.Drawing.Size(107, 13)
        Me.lblDownWarn.TabIndex = 13
        Me.lblDownWarn.Text = "Countdown Warning:"
        '
        'dpDownMaxNeg
        '
        Me.dpDownMaxNeg.BackColor = System.Drawing.SystemColors.Window
        Me.dpDownMaxNeg.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.dpDownMaxNeg.Location = New System.Drawing.Point(203, 247)
        Me.dpDownMaxNeg.MaxValue = 5999
        Me.dpDownMaxNeg.MinimumSize = New System.Drawing.Size(75, 22)
        Me.dpDownMaxNeg.Name = "dpDownMaxNeg"
        Me.dpDownMaxNeg.Size = New System.Drawing.Size(116, 22)
        Me.dpDownMaxNeg.TabIndex = 7
        '
        'lblDownMaxNeg
        '
        Me.lblDownMaxNeg.AutoSize = True
        Me.lblDownMaxNeg.Location = New System.Drawing.Point(17, 252)
        Me.lblDownMaxNeg.Name = "lblDownMaxNeg"
        Me.lblDownMaxNeg.Size = New System.Drawing.Size(133, 13)
        Me.lblDownMaxNeg.TabIndex = 14
        Me.lblDownMaxNeg.Text = "Countdown Max Negative:"
        '
        'chkDownGoNeg
        '
        Me.chkDownGoNeg.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkDownGoNeg.Location = New System.Drawing.Point(17, 222)
        Me.chkDownGoNeg.Name = "chkDownGoNeg"
        Me.chkDownGoNeg.Size = New System.Drawing.Size(200, 17)
        Me.chkDownGoNeg.TabIndex = 6
        Me.chkDownGoNeg.Text = "Countdown Go Negative:"
        Me.chkDownGoNeg.UseVisualStyleBackColor = True
        '
        'dpDownInc
        '
        Me.dpDownInc.BackColor = System.Drawing.SystemColors.Window
        Me.dpDownInc.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.dpDownInc.Location = New System.Drawing.Point(203, 67)
        Me.dpDownInc.MaxValue = 5999
        Me.dpDownInc.MinimumSize = New System.Drawing.Size(75, 22)
        Me.dpDownInc.Name = "dpDownInc"
        Me.dpDownInc.Size = New System.Drawing.Size(116, 22)
        Me.dpDownInc.TabIndex = 1
        '
        'dpDownMax
        '
        Me.dpDownMax.BackColor = System.Drawing.SystemColors.Window
        Me.dpDownMax.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.dpDownMax.Location = New System.Drawing.Point(203, 127)
        Me.dpDownMax.MaxValue = 5999
        Me.dpDownMax.MinimumSize = New System.Drawing.Size(75, 22)
        Me.dpDownMax.Name = "dpDownMax"
        Me.dpDownMax.Size = New System.Drawing.Size(116, 22)
        Me.dpDownMax.TabIndex = 3
        '
        'lblDownMax
        '
        Me.lblDownMax.AutoSize = True
        Me.lblDownMax.Location = New System.Drawing.Point(17, 132)
        Me.lblDownMax.Name = "lblDownMax"
        Me.lblDownMax.Size = New System.Drawing.Size(111, 13)
        Me.lblDownMax.TabIndex = 12
        Me.lblDownMax.Text = "Countdown Maximum:"
        '
        'dpDownMin
        '
        Me.dpDownMin.BackColor = System.Drawing.SystemColors.Window
        Me.dpDownMin.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.dpDownMin.Location = New System.Drawing.Point(203, 97)
        Me.dpDownMin.MaxValue = 5999
        Me.dpDownMin.MinimumSize = New System.Drawing.Size(75, 22)
        Me.dpDownMin.Name = "dpDownMin"
        Me.dpDownMin.Size = New System.Drawing.Size(116, 22)
        Me.dpDownMin.TabIndex = 2
        '
        'lblDownMin
        '
        Me.lblDownMin.AutoSize = True
        Me.lblDownMin.Location = New System.Drawing.Point(17, 102)
        Me.lblDownMin.Name = "lblDownMin"
        Me.lblDownMin.Size = New System.Drawing.Size(108, 13)
        Me.lblDownMin.TabIndex = 11
        Me.lblDownMin.Text = "Countdown Minimum:"
        '
        'dpDownSecs
        '
        Me.dpDownSecs.BackColor = System.Drawing.SystemColors.Window
        Me.dpDownSecs.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.dpDownSecs.Location = New System.Drawing.Point(203, 37)
        Me.dpDownSecs.MaxValue = 5999
        Me.dpDownSecs.MinimumSize = New System.Drawing.Size(75, 22)
        Me.dpDownSecs.Name = "dpDownSecs"
        Me.dpDownSecs.Size = New System.Drawing.Size(116, 22)
        Me.dpDownSecs.TabIndex = 0
        '
        'lblDownSecs
        '
        Me.lblDownSecs.AutoSize = True
        Me.lblDownSecs.Location = New System.Drawing.Point(17, 42)
        Me.lblDownSecs.Name = "lblDownSecs"
        Me.lblDownSecs.Size = New System.Drawing.Size(115, 13)
        Me.lblDownSecs.TabIndex = 9
        Me.lblDownSecs.Text = "Countdown Start Time:"
        '
        'lblDownInc
        '
        Me.lblDownInc.AutoSize = True
        Me.lblDownInc.Location = New System.Drawing.Point(17, 72)
        Me.lblDownInc.Name = "lblDownInc"
        Me.lblDownInc.Size = New System.Drawing.Size(114, 13)
        Me.lblDownInc.TabIndex = 10
        Me.lblDownInc.Text = "Countdown Increment:"
        '
        'cmdDefaults
        '
        Me.cmdDefaults.Location = New System.Drawing.Point(232, 341)
        Me.cmdDefaults.Name = "cmdDefaults"
        Me.cmdDefaults.Size = New System.Drawing.Size(75, 23)
        Me.cmdDefaults.TabIndex = 3
        Me.cmdDefaults.Text = "&Defaults"
        Me.cmdDefaults.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(151, 341)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 2
        Me.cmdCancel.Text = "&Cancel"
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(70, 341)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 23)
        Me.cmdOK.TabIndex = 1
        Me.cmdOK.Text = "&OK"
        '
        'frmCountdown
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(376, 377)
        Me.Controls.Add(Me.cmdDefaults)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmCountdown"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Countdown Timer"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents cmdDefaults As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents chkDownBuzzZero As System.Windows.Forms.CheckBox
    Friend WithEvents dpDownWarn As VIP102BTool.DurationPicker
    Friend WithEvents lblDownWarn As System.Windows.Forms.Label
    Friend WithEvents dpDownMaxNeg As VIP102BTool.DurationPicker
    Friend WithEvents lblDownMaxNeg As System.Windows.Forms.Label
    Friend WithEvents chkDownGoNeg As System.Windows.Forms.CheckBox
    Friend WithEvents dpDownInc As VIP102BTool.DurationPicker
    Friend WithEvents lblDownInc As System.Windows.Forms.Label
    Friend WithEvents dpDownSecs As VIP102BTool.DurationPicker
    Friend WithEvents lblDownSecs As System.Windows.Forms.Label
    Friend WithEvents dpDownMax As VIP102BTool.DurationPicker
    Friend WithEvents lblDownMax As System.Windows.Forms.Label
    Friend WithEvents dpDownMin As VIP102BTool.DurationPicker
    Friend WithEvents lblDownMin As System.Windows.Forms.Label
    Friend WithEvents cboPriority As System.Windows.Forms.ComboBox
    Friend WithEvents lblPriority As System.Windows.Forms.Label
    Friend WithEvents lblSeconds As System.Windows.Forms.Label
    Friend WithEvents lblMinutes As System.Windows.Forms.Label
    Friend WithEvents lblHours As System.Windows.Forms.Label
End Class
