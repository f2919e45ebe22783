<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDayNight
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
        Me.lblSat = New System.Windows.Forms.Label()
        Me.lblFri = New System.Windows.Forms.Label()
        Me.lblThu = New System.Windows.Forms.Label()
        Me.lblWed = New System.Windows.Forms.Label()
        Me.lblTue = New System.Windows.Forms.Label()
        Me.lblMon = New System.Windows.Forms.Label()
        Me.lblSun = New System.Windows.Forms.Label()
        Me.lblNight = New System.Windows.Forms.Label()
        Me.lblDay = New System.Windows.Forms.Label()
        Me.cmdDefaults = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.lblSat)
        Me.GroupBox1.Controls.Add(Me.lblFri)
        Me.GroupBox1.Controls.Add(Me.lblThu)
        Me.GroupBox1.Controls.Add(Me.lblWed)
        Me.GroupBox1.Controls.Add(Me.lblTue)
        Me.GroupBox1.Controls.Add(Me.lblMon)
        Me.GroupBox1.Controls.Add(Me.lblSun)
        Me.GroupBox1.Controls.Add(Me.lblNight)
        Me.GroupBox1.Controls.Add(Me.lblDay)
        Me.GroupBox1.Location = New System.Drawing.Point(18, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(364, 363)
        Me.GroupBox1.TabIndex = 3
        Me.GroupBox1.TabStop = False
        '
        'lblSat
        '
        Me.lblSat.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSat.Location = New System.Drawing.Point(19, 309)
        Me.lblSat.Name = "lblSat"
        Me.lblSat.Size = New System.Drawing.Size(97, 20)
        Me.lblSat.TabIndex = 8
        Me.lblSat.Text = "Saturday:"
        Me.lblSat.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblFri
        '
        Me.lblFri.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFri.Location = New System.Drawing.Point(19, 267)
        Me.lblFri.Name = "lblFri"
        Me.lblFri.Size = New System.Drawing.Size(97, 20)
        Me.lblFri.TabIndex = 7
        Me.lblFri.Text = "Friday:"
        Me.lblFri.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblThu
        '
        Me.lblThu.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblThu.Location = New System.Drawing.Point(19, 225)
        Me.lblThu.Name = "lblThu"
        Me.lblThu.Size = New System.Drawing.Size(97, 20)
        Me.lblThu.TabIndex = 6
        Me.lblThu.Text = "Thursday:"
        Me.lblThu.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblWed
        '
        Me.lblWed.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWed.Location = New System.Drawing.Point(19, 183)
        Me.lblWed.Name = "lblWed"
        Me.lblWed.Size = New System.Drawing.Size(97, 20)
        Me.lblWed.TabIndex = 5
        Me.lblWed.Text = "Wednesday:"
        Me.lblWed.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblTue
        '
        Me.lblTue.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTue.Location = New System.Drawing.Point(19, 141)
        Me.lblTue.Name = "lblTue"
        Me.lblTue.Size = New System.Drawing.Size(97, 20)
        Me.lblTue.TabIndex = 4
        Me.lblTue.Text = "Tuesday:"
        Me.lblTue.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblMon
        '
        Me.lblMon.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMon.Location = New System.Drawing.Point(19, 99)
        Me.lblMon.Name = "lblMon"
        Me.lblMon.Size = New System.Drawing.Size(97, 20)
        Me.lblMon.TabIndex = 3
        Me.lblMon.Text = "Monday:"
        Me.lblMon.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblSun
        '
        Me.lblSun.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSun.Location = New System.Drawing.Point(19, 57)
        Me.lblSun.Name = "lblSun"
        Me.lblSun.Size = New System.Drawing.Size(97, 20)
        Me.lblSun.TabIndex = 2
        Me.lblSun.Text = "Sunday:"
        Me.lblSun.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblNight
        '
        Me.lblNight.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNight.Location = New System.Drawing.Point(258, 27)
        Me.lblNight.Name = "lblNight"
        Me.lblNight.Size = New System.Drawing.Size(82, 16)
        Me.lblNight.TabIndex = 1
        Me.lblNight.Text = "Night"
        Me.lblNight.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblDay
        '
        Me.lblDay.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDay.Location = New System.Drawing.Point(133, 27)
        Me.lblDay.Name = "lblDay"
        Me.lblDay.Size = New System.Drawing.Size(82, 16)
        Me.lblDay.TabIndex = 0
        Me.lblDay.Text = "Day"
        Me.lblDay.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmdDefaults
        '
        Me.cmdDefaults.Location = New System.Drawing.Point(244, 390)
        Me.cmdDefaults.Name = "cmdDefaults"
        Me.cmdDefaults.Size = New System.Drawing.Size(75, 23)
        Me.cmdDefaults.TabIndex = 2
        Me.cmdDefaults.Text = "&Defaults"
        Me.cmdDefaults.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(163, 390)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 1
        Me.cmdCancel.Text = "&Cancel"
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(82, 390)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 23)
        Me.cmdOK.TabIndex = 0
        Me.cmdOK.Text = "&OK"
        '
        'frmDayNight
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(400, 431)
        Me.Controls.Add(Me.cmdDefaults)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmDayNight"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Day / Night Timing"
        Me.GroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents cmdDefaults As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents lblSat As System.Windows.Forms.Label
    Friend WithEvents lblFri As System.Windows.Forms.Label
    Friend WithEvents lblThu As System.Windows.Forms.Label
    Friend WithEvents lblWed As System.Windows.Forms.Label
    Friend WithEvents lblTue As System.Windows.Forms.Label
    Friend WithEvents lblMon As System.Windows.Forms.Label
    Friend WithEvents lblSun As System.Windows.Forms.Label
    Friend WithEvents lblNight As System.Windows.Forms.Label
    Friend WithEvents lblDay As System.Windows.Forms.Label
End Class
