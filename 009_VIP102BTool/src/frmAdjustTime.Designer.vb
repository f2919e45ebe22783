<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAdjustTime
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
        Me.components = New System.ComponentModel.Container
        Me.lblClock = New System.Windows.Forms.Label
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.cmdSynchPC = New System.Windows.Forms.Button
        Me.cmdRefresh = New System.Windows.Forms.Button
        Me.cmdSynchNTP = New System.Windows.Forms.Button
        Me.dtpTime = New System.Windows.Forms.DateTimePicker
        Me.cmdUpdate = New System.Windows.Forms.Button
        Me.cmdClose = New System.Windows.Forms.Button
        Me.chk24Hour = New System.Windows.Forms.CheckBox
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip
        Me.StatusLabelMsg = New System.Windows.Forms.ToolStripStatusLabel
        Me.TimerClock = New System.Windows.Forms.Timer(Me.components)
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.dtpDate = New VIP102BTool.DateTimePickerExt
        Me.GroupBox1.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblClock
        '
        Me.lblClock.BackColor = System.Drawing.Color.Black
        Me.lblClock.Font = New System.Drawing.Font("Arial", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblClock.ForeColor = System.Drawing.Color.LightGreen
        Me.lblClock.Location = New System.Drawing.Point(13, 20)
        Me.lblClock.Name = "lblClock"
        Me.lblClock.Size = New System.Drawing.Size(370, 44)
        Me.lblClock.TabIndex = 3
        Me.lblClock.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.cmdSynchPC)
        Me.GroupBox1.Controls.Add(Me.cmdRefresh)
        Me.GroupBox1.Controls.Add(Me.cmdSynchNTP)
        Me.GroupBox1.Controls.Add(Me.dtpTime)
        Me.GroupBox1.Controls.Add(Me.dtpDate)
        Me.GroupBox1.Controls.Add(Me.cmdUpdate)
        Me.GroupBox1.Location = New System.Drawing.Point(13, 85)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(370, 175)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        '
        'cmdSynchPC
        '
        Me.cmdSynchPC.Location = New System.Drawing.Point(56, 98)
        Me.cmdSynchPC.Name = "cmdSynchPC"
        Me.cmdSynchPC.Size = New System.Drawing.Size(258, 23)
        Me.cmdSynchPC.TabIndex = 4
        Me.cmdSynchPC.Text = "Perform Synch with this PC"
        '
        'cmdRefresh
        '
        Me.cmdRefresh.Image = Global.VIP102BTool.My.Resources.Resources.VertRefreshSmall
        Me.cmdRefresh.Location = New System.Drawing.Point(322, 27)
        Me.cmdRefresh.Name = "cmdRefresh"
        Me.cmdRefresh.Size = New System.Drawing.Size(32, 23)
        Me.cmdRefresh.TabIndex = 2
        Me.ToolTip1.SetToolTip(Me.cmdRefresh, "Refresh Values")
        '
        'cmdSynchNTP
        '
        Me.cmdSynchNTP.Location = New System.Drawing.Point(56, 134)
        Me.cmdSynchNTP.Name = "cmdSynchNTP"
        Me.cmdSynchNTP.Size = New System.Drawing.Size(258, 23)
        Me.cmdSynchNTP.TabIndex = 5
        Me.cmdSynchNTP.Text = "Perform Synch with NTP"
        '
        'dtpTime
        '
        Me.dtpTime.CustomFormat = "hh:mm:ss tt"
        Me.dtpTime.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpTime.Location = New System.Drawing.Point(188, 28)
        Me.dtpTime.Name = "dtpTime"
        Me.dtpTime.ShowUpDown = True
        Me.dtpTime.Size = New System.Drawing.Size(126, 20)
        Me.dtpTime.TabIndex = 1
        '
        'cmdUpdate
        '
        Me.cmdUpdate.Location = New System.Drawing.Point(56, 62)
        Me.cmdUpdate.Name = "cmdUpdate"
        Me.cmdUpdate.Size = New System.Drawing.Size(258, 23)
        Me.cmdUpdate.TabIndex = 3
        Me.cmdUpdate.Text = "Update Date and Time"
        '
        'cmdClose
        '
        Me.cmdClose.Location = New System.Drawing.Point(308, 275)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(75, 23)
        Me.cmdClose.TabIndex = 2
        Me.cmdClose.Text = "Close"
        '
        'chk24Hour
        '
        Me.chk24Hour.AutoSize = True
        Me.chk24Hour.Location = New System.Drawing.Point(13, 278)
        Me.chk24Hour.Name = "chk24Hour"
        Me.chk24Hour.Size = New System.Drawing.Size(129, 17)
        Me.chk24Hour.TabIndex = 1
        Me.chk24Hour.Text = "Show 24-Hour Format"
        Me.chk24Hour.UseVisualStyleBackColor = True
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StatusLabelMsg})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 312)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(396, 22)
        Me.StatusStrip1.SizingGrip = False
        Me.StatusStrip1.TabIndex = 4
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'StatusLabelMsg
        '
        Me.StatusLabelMsg.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StatusLabelMsg.Name = "StatusLabelMsg"
        Me.StatusLabelMsg.Size = New System.Drawing.Size(381, 17)
        Me.StatusLabelMsg.Spring = True
        Me.StatusLabelMsg.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TimerClock
        '
        Me.TimerClock.Interval = 1000
        '
        'dtpDate
        '
        Me.dtpDate.CustomFormat = "MM/dd/yyyy"
        Me.dtpDate.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpDate.HideToday = True
        Me.dtpDate.Location = New System.Drawing.Point(56, 28)
        Me.dtpDate.Name = "dtpDate"
        Me.dtpDate.Size = New System.Drawing.Size(126, 20)
        Me.dtpDate.TabIndex = 0
        '
        'frmAdjustTime
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(396, 334)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.chk24Hour)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.lblClock)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAdjustTime"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Date and Time"
        Me.GroupBox1.ResumeLayout(False)
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblClock As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents dtpDate As VIP102BTool.DateTimePickerExt
    Friend WithEvents cmdUpdate As System.Windows.Forms.Button
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents chk24Hour As System.Windows.Forms.CheckBox
    Friend WithEvents dtpTime As System.Windows.Forms.DateTimePicker
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents StatusLabelMsg As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents cmdSynchNTP As System.Windows.Forms.Button
    Friend WithEvents cmdRefresh As System.Windows.Forms.Button
    Friend WithEvents TimerClock As System.Windows.Forms.Timer
    Friend WithEvents cmdSynchPC As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
End Class
