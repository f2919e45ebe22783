<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmVolumeOffsets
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
        Me.components = New System.ComponentModel.Container()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.pbAbsolute = New System.Windows.Forms.PictureBox()
        Me.tbAbsolute = New System.Windows.Forms.TrackBar()
        Me.lblAbsoluteVal = New System.Windows.Forms.Label()
        Me.pbEmergency = New System.Windows.Forms.PictureBox()
        Me.tbEmergency = New System.Windows.Forms.TrackBar()
        Me.lblEmergencyVal = New System.Windows.Forms.Label()
        Me.pbHigh = New System.Windows.Forms.PictureBox()
        Me.tbHigh = New System.Windows.Forms.TrackBar()
        Me.lblHighVal = New System.Windows.Forms.Label()
        Me.pbMedium = New System.Windows.Forms.PictureBox()
        Me.tbMedium = New System.Windows.Forms.TrackBar()
        Me.lblMediumVal = New System.Windows.Forms.Label()
        Me.pbLow = New System.Windows.Forms.PictureBox()
        Me.tbLow = New System.Windows.Forms.TrackBar()
        Me.lblLowVal = New System.Windows.Forms.Label()
        Me.lblAbsolute = New System.Windows.Forms.Label()
        Me.lblEmergency = New System.Windows.Forms.Label()
        Me.lblHigh = New System.Windows.Forms.Label()
        Me.lblMedium = New System.Windows.Forms.Label()
        Me.lblLow = New System.Windows.Forms.Label()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdDefaults = New System.Windows.Forms.Button()
        Me.cmdRefresh = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.GroupBox1.SuspendLayout()
        CType(Me.pbAbsolute, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbAbsolute, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbEmergency, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbEmergency, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbHigh, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbHigh, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbMedium, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbMedium, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbLow, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbLow, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.pbAbsolute)
        Me.GroupBox1.Controls.Add(Me.tbAbsolute)
        Me.GroupBox1.Controls.Add(Me.lblAbsoluteVal)
        Me.GroupBox1.Controls.Add(Me.pbEmergency)
        Me.GroupBox1.Controls.Add(Me.tbEmergency)
        Me.GroupBox1.Controls.Add(Me.lblEmergencyVal)
        Me.GroupBox1.Controls.Add(Me.pbHigh)
        Me.GroupBox1.Controls.Add(Me.tbHigh)
        Me.GroupBox1.Controls.Add(Me.lblHighVal)
        Me.GroupBox1.Controls.Add(Me.pbMedium)
        Me.GroupBox1.Controls.Add(Me.tbMedium)
        Me.GroupBox1.Controls.Add(Me.lblMediumVal)
        Me.GroupBox1.Controls.Add(Me.pbLow)
        Me.GroupBox1.Controls.Add(Me.tbLow)
        Me.GroupBox1.Controls.Add(Me.lblLowVal)
        Me.GroupBox1.Controls.Add(Me.lblAbsolute)
        Me.GroupBox1.Controls.Add(Me.lblEmergency)
        Me.GroupBox1.Controls.Add(Me.lblHigh)
        Me.GroupBox1.Controls.Add(Me.lblMedium)
        Me.GroupBox1.Controls.Add(Me.lblLow)
        Me.GroupBox1.Location = New System.Drawing.Point(15, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(519, 212)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        '
        'pbAbsolute
        '
        Me.pbAbsolute.Image = My.Resources.Resources.ErrorInfoSmall
        Me.pbAbsolute.Location = New System.Drawing.Point(481, 173)
        Me.pbAbsolute.Name = "pbAbsolute"
        Me.pbAbsolute.Size = New System.Drawing.Size(16, 16)
        Me.pbAbsolute.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pbAbsolute.TabIndex = 27
        Me.pbAbsolute.TabStop = False
        Me.ToolTip1.SetToolTip(Me.pbAbsolute, "Click to view information about Offset Conflicts")
        Me.pbAbsolute.Visible = False
        '
        'tbAbsolute
        '
        Me.tbAbsolute.AutoSize = False
        Me.tbAbsolute.Location = New System.Drawing.Point(132, 171)
        Me.tbAbsolute.Maximum = 12
        Me.tbAbsolute.Minimum = -12
        Me.tbAbsolute.Name = "tbAbsolute"
        Me.tbAbsolute.Size = New System.Drawing.Size(287, 26)
        Me.tbAbsolute.TabIndex = 4
        Me.tbAbsolute.TickStyle = System.Windows.Forms.TickStyle.None
        '
        'lblAbsoluteVal
        '
        Me.lblAbsoluteVal.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblAbsoluteVal.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAbsoluteVal.Location = New System.Drawing.Point(425, 171)
        Me.lblAbsoluteVal.Name = "lblAbsoluteVal"
        Me.lblAbsoluteVal.Size = New System.Drawing.Size(39, 20)
        Me.lblAbsoluteVal.TabIndex = 14
        Me.lblAbsoluteVal.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pbEmergency
        '
        Me.pbEmergency.Image = My.Resources.Resources.ErrorInfoSmall
        Me.pbEmergency.Location = New System.Drawing.Point(481, 135)
        Me.pbEmergency.Name = "pbEmergency"
        Me.pbEmergency.Size = New System.Drawing.Size(16, 16)
        Me.pbEmergency.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pbEmergency.TabIndex = 24
        Me.pbEmergency.TabStop = False
        Me.ToolTip1.SetToolTip(Me.pbEmergency, "Click to view information about Offset Conflicts")
        Me.pbEmergency.Visible = False
        '
        'tbEmergency
        '
        Me.tbEmergency.AutoSize = False
        Me.tbEmergency.Location = New System.Drawing.Point(132, 133)
        Me.tbEmergency.Maximum = 12
        Me.tbEmergency.Minimum = -12
        Me.tbEmergency.Name = "tbEmergency"
        Me.tbEmergency.Size = New System.Drawing.Size(287, 26)
        Me.tbEmergency.TabIndex = 3
        Me.tbEmergency.TickStyle = System.Windows.Forms.TickStyle.None
        '
        'lblEmergencyVal
        '
        Me.lblEmergencyVal.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblEmergencyVal.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEmergencyVal.Location = New System.Drawing.Point(425, 133)
        Me.lblEmergencyVal.Name = "lblEmergencyVal"
        Me.lblEmergencyVal.Size = New System.Drawing.Size(39, 20)
        Me.lblEmergencyVal.TabIndex = 13
        Me.lblEmergencyVal.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pbHigh
        '
        Me.pbHigh.Image = My.Resources.Resources.ErrorInfoSmall
        Me.pbHigh.Location = New System.Drawing.Point(481, 97)
        Me.pbHigh.Name = "pbHigh"
        Me.pbHigh.Size = New System.Drawing.Size(16, 16)
        Me.pbHigh.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pbHigh.TabIndex = 21
        Me.pbHigh.TabStop = False
        Me.ToolTip1.SetToolTip(Me.pbHigh, "Click to view information about Offset Conflicts")
        Me.pbHigh.Visible = False
        '
        'tbHigh
        '
        Me.tbHigh.AutoSize = False
        Me.tbHigh.Location = New System.Drawing.Point(132, 95)
        Me.tbHigh.Maximum = 12
        Me.tbHigh.Minimum = -12
        Me.tbHigh.Name = "tbHigh"
        Me.tbHigh.Size = New System.Drawing.Size(287, 26)
        Me.tbHigh.TabIndex = 2
        Me.tbHigh.TickStyle = System.Windows.Forms.TickStyle.None
        '
        'lblHighVal
        '
        Me.lblHighVal.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblHighVal.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHighVal.Location = New System.Drawing.Point(425, 95)
        Me.lblHighVal.Name = "lblHighVal"
        Me.lblHighVal.Size = New System.Drawing.Size(39, 20)
        Me.lblHighVal.TabIndex = 12
        Me.lblHighVal.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pbMedium
        '
        Me.pbMedium.Image = My.Resources.Resources.ErrorInfoSmall
        Me.pbMedium.Location = New System.Drawing.Point(481, 59)
        Me.pbMedium.Name = "pbMedium"
        Me.pbMedium.Size = New System.Drawing.Size(16, 16)
        Me.pbMedium.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pbMedium.TabIndex = 18
        Me.pbMedium.TabStop = False
        Me.ToolTip1.SetToolTip(Me.pbMedium, "Click to view information about Offset Conflicts")
        Me.pbMedium.Visible = False
        '
        'tbMedium
        '
        Me.tbMedium.AutoSize = False
        Me.tbMedium.Location = New System.Drawing.Point(132, 57)
        Me.tbMedium.Maximum = 12
        Me.tbMedium.Minimum = -12
        Me.tbMedium.Name = "tbMedium"
        Me.tbMedium.Size = New System.Drawing.Size(287, 26)
        Me.tbMedium.TabIndex = 1
        Me.tbMedium.TickStyle = System.Windows.Forms.TickStyle.None
        '
        'lblMediumVal
        '
        Me.lblMediumVal.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblMediumVal.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMediumVal.Location = New System.Drawing.Point(425, 57)
        Me.lblMediumVal.Name = "lblMediumVal"
        Me.lblMediumVal.Size = New System.Drawing.Size(39, 20)
        Me.lblMediumVal.TabIndex = 11
        Me.lblMediumVal.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pbLow
        '
        Me.pbLow.Image = My.Resources.Resources.ErrorInfoSmall
        Me.pbLow.Location = New System.Drawing.Point(481, 21)
        Me.pbLow.Name = "pbLow"
        Me.pbLow.Size = New System.Drawing.Size(16, 16)
        Me.pbLow.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pbLow.TabIndex = 15
        Me.pbLow.TabStop = False
        Me.ToolTip1.SetToolTip(Me.pbLow, "Click to view information about Offset Conflicts")
        Me.pbLow.Visible = False
        '
        'tbLow
        '
        Me.tbLow.AutoSize = False
        Me.tbLow.Location = New System.Drawing.Point(132, 19)
        Me.tbLow.Maximum = 12
        Me.tbLow.Minimum = -12
        Me.tbLow.Name = "tbLow"
        Me.tbLow.Size = New System.Drawing.Size(287, 26)
        Me.tbLow.TabIndex = 0
        Me.tbLow.TickStyle = System.Windows.Forms.TickStyle.None
        '
        'lblLowVal
        '
        Me.lblLowVal.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblLowVal.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLowVal.Location = New System.Drawing.Point(425, 19)
        Me.lblLowVal.Name = "lblLowVal"
        Me.lblLowVal.Size = New System.Drawing.Size(39, 20)
        Me.lblLowVal.TabIndex = 10
        Me.lblLowVal.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblAbsolute
        '
        Me.lblAbsolute.Location = New System.Drawing.Point(15, 171)
        Me.lblAbsolute.Name = "lblAbsolute"
        Me.lblAbsolute.Size = New System.Drawing.Size(111, 19)
        Me.lblAbsolute.TabIndex = 9
        Me.lblAbsolute.Text = "Absolute Offset:"
        Me.lblAbsolute.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblEmergency
        '
        Me.lblEmergency.Location = New System.Drawing.Point(15, 133)
        Me.lblEmergency.Name = "lblEmergency"
        Me.lblEmergency.Size = New System.Drawing.Size(111, 19)
        Me.lblEmergency.TabIndex = 8
        Me.lblEmergency.Text = "Emergency Offset:"
        Me.lblEmergency.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblHigh
        '
        Me.lblHigh.Location = New System.Drawing.Point(15, 95)
        Me.lblHigh.Name = "lblHigh"
        Me.lblHigh.Size = New System.Drawing.Size(111, 19)
        Me.lblHigh.TabIndex = 7
        Me.lblHigh.Text = "High Offset:"
        Me.lblHigh.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblMedium
        '
        Me.lblMedium.Location = New System.Drawing.Point(15, 57)
        Me.lblMedium.Name = "lblMedium"
        Me.lblMedium.Size = New System.Drawing.Size(111, 19)
        Me.lblMedium.TabIndex = 6
        Me.lblMedium.Text = "Medium Offset:"
        Me.lblMedium.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblLow
        '
        Me.lblLow.Location = New System.Drawing.Point(15, 19)
        Me.lblLow.Name = "lblLow"
        Me.lblLow.Size = New System.Drawing.Size(111, 19)
        Me.lblLow.TabIndex = 5
        Me.lblLow.Text = "Low Offset:"
        Me.lblLow.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(96, 239)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 23)
        Me.cmdOK.TabIndex = 2
        Me.cmdOK.Text = "&OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.Location = New System.Drawing.Point(188, 239)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 3
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdDefaults
        '
        Me.cmdDefaults.Location = New System.Drawing.Point(280, 239)
        Me.cmdDefaults.Name = "cmdDefaults"
        Me.cmdDefaults.Size = New System.Drawing.Size(75, 23)
        Me.cmdDefaults.TabIndex = 4
        Me.cmdDefaults.Text = "&Defaults"
        Me.cmdDefaults.UseVisualStyleBackColor = True
        '
        'cmdRefresh
        '
        Me.cmdRefresh.Image = My.Resources.Resources.UndoSmall
        Me.cmdRefresh.Location = New System.Drawing.Point(444, 239)
        Me.cmdRefresh.Name = "cmdRefresh"
        Me.cmdRefresh.Size = New System.Drawing.Size(29, 23)
        Me.cmdRefresh.TabIndex = 1
        Me.ToolTip1.SetToolTip(Me.cmdRefresh, "Restore sliders to initially selected values")
        Me.cmdRefresh.UseVisualStyleBackColor = True
        '
        'frmVolumeOffsets
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(554, 278)
        Me.Controls.Add(Me.cmdRefresh)
        Me.Controls.Add(Me.cmdDefaults)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmVolumeOffsets"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Volume Offsets for Audio Priorities"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.pbAbsolute, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbAbsolute, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbEmergency, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbEmergency, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbHigh, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbHigh, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbMedium, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbMedium, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbLow, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbLow, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdDefaults As System.Windows.Forms.Button
    Friend WithEvents lblAbsolute As System.Windows.Forms.Label
    Friend WithEvents lblEmergency As System.Windows.Forms.Label
    Friend WithEvents lblHigh As System.Windows.Forms.Label
    Friend WithEvents lblMedium As System.Windows.Forms.Label
    Friend WithEvents lblLow As System.Windows.Forms.Label
    Friend WithEvents pbLow As System.Windows.Forms.PictureBox
    Friend WithEvents tbLow As System.Windows.Forms.TrackBar
    Friend WithEvents lblLowVal As System.Windows.Forms.Label
    Friend WithEvents pbAbsolute As System.Windows.Forms.PictureBox
    Friend WithEvents tbAbsolute As System.Windows.Forms.TrackBar
    Friend WithEvents lblAbsoluteVal As System.Windows.Forms.Label
    Friend WithEvents pbEmergency As System.Windows.Forms.PictureBox
    Friend WithEvents tbEmergency As System.Windows.Forms.TrackBar
    Friend WithEvents lblEmergencyVal As System.Windows.Forms.Label
    Friend WithEvents pbHigh As System.Windows.Forms.PictureBox
    Friend WithEvents tbHigh As System.Windows.Forms.TrackBar
    Friend WithEvents lblHighVal As System.Windows.Forms.Label
    Friend WithEvents pbMedium As System.Windows.Forms.PictureBox
    Friend WithEvents tbMedium As System.Windows.Forms.TrackBar
    Friend WithEvents lblMediumVal As System.Windows.Forms.Label
    Friend WithEvents cmdRefresh As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
End Class
