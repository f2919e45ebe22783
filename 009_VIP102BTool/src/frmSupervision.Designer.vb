<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSupervision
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
        Me.lblMaxInt = New System.Windows.Forms.Label()
        Me.cboRptType = New System.Windows.Forms.ComboBox()
        Me.txtRptInterval = New System.Windows.Forms.TextBox()
        Me.lblRptInterval = New System.Windows.Forms.Label()
        Me.txtSyslogMsg = New System.Windows.Forms.TextBox()
        Me.lblSyslogMsg = New System.Windows.Forms.Label()
        Me.txtDialCode = New System.Windows.Forms.TextBox()
        Me.lblDialCode = New System.Windows.Forms.Label()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdDefaults = New System.Windows.Forms.Button()
        Me.PanelRptInterval = New System.Windows.Forms.Panel()
        Me.PanelTestTime = New System.Windows.Forms.Panel()
        Me.lblTestTime = New System.Windows.Forms.Label()
        Me.dtpTestTime = New System.Windows.Forms.DateTimePicker()
        Me.GroupBox1.SuspendLayout()
        Me.PanelRptInterval.SuspendLayout()
        Me.PanelTestTime.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.txtSyslogMsg)
        Me.GroupBox1.Controls.Add(Me.lblSyslogMsg)
        Me.GroupBox1.Controls.Add(Me.txtDialCode)
        Me.GroupBox1.Controls.Add(Me.lblDialCode)
        Me.GroupBox1.Controls.Add(Me.PanelRptInterval)
        Me.GroupBox1.Controls.Add(Me.PanelTestTime)
        Me.GroupBox1.Location = New System.Drawing.Point(18, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(523, 158)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        '
        'lblMaxInt
        '
        Me.lblMaxInt.Location = New System.Drawing.Point(164, 32)
        Me.lblMaxInt.Name = "lblMaxInt"
        Me.lblMaxInt.Size = New System.Drawing.Size(185, 23)
        Me.lblMaxInt.TabIndex = 3
        Me.lblMaxInt.Text = "Max Value"
        Me.lblMaxInt.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cboRptType
        '
        Me.cboRptType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboRptType.Location = New System.Drawing.Point(355, 7)
        Me.cboRptType.Name = "cboRptType"
        Me.cboRptType.Size = New System.Drawing.Size(143, 21)
        Me.cboRptType.TabIndex = 1
        '
        'txtRptInterval
        '
        Me.txtRptInterval.Location = New System.Drawing.Point(164, 7)
        Me.txtRptInterval.MaxLength = 40
        Me.txtRptInterval.Name = "txtRptInterval"
        Me.txtRptInterval.Size = New System.Drawing.Size(185, 20)
        Me.txtRptInterval.TabIndex = 0
        '
        'lblRptInterval
        '
        Me.lblRptInterval.Location = New System.Drawing.Point(6, 9)
        Me.lblRptInterval.Name = "lblRptInterval"
        Me.lblRptInterval.Size = New System.Drawing.Size(152, 16)
        Me.lblRptInterval.TabIndex = 2
        Me.lblRptInterval.Text = "Repeat Interval:"
        Me.lblRptInterval.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtSyslogMsg
        '
        Me.txtSyslogMsg.Location = New System.Drawing.Point(171, 62)
        Me.txtSyslogMsg.MaxLength = 40
        Me.txtSyslogMsg.Name = "txtSyslogMsg"
        Me.txtSyslogMsg.Size = New System.Drawing.Size(334, 20)
        Me.txtSyslogMsg.TabIndex = 1
        '
        'lblSyslogMsg
        '
        Me.lblSyslogMsg.Location = New System.Drawing.Point(13, 64)
        Me.lblSyslogMsg.Name = "lblSyslogMsg"
        Me.lblSyslogMsg.Size = New System.Drawing.Size(152, 16)
        Me.lblSyslogMsg.TabIndex = 5
        Me.lblSyslogMsg.Text = "Syslog Message:"
        Me.lblSyslogMsg.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtDialCode
        '
        Me.txtDialCode.Location = New System.Drawing.Point(171, 28)
        Me.txtDialCode.MaxLength = 11
        Me.txtDialCode.Name = "txtDialCode"
        Me.txtDialCode.Size = New System.Drawing.Size(334, 20)
        Me.txtDialCode.TabIndex = 0
        '
        'lblDialCode
        '
        Me.lblDialCode.Location = New System.Drawing.Point(13, 30)
        Me.lblDialCode.Name = "lblDialCode"
        Me.lblDialCode.Size = New System.Drawing.Size(152, 16)
        Me.lblDialCode.TabIndex = 4
        Me.lblDialCode.Text = "External Dial Code:"
        Me.lblDialCode.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(242, 182)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 2
        Me.cmdCancel.Text = "&Cancel"
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(161, 182)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 23)
        Me.cmdOK.TabIndex = 1
        Me.cmdOK.Text = "&OK"
        '
        'cmdDefaults
        '
        Me.cmdDefaults.Location = New System.Drawing.Point(323, 182)
        Me.cmdDefaults.Name = "cmdDefaults"
        Me.cmdDefaults.Size = New System.Drawing.Size(75, 23)
        Me.cmdDefaults.TabIndex = 3
        Me.cmdDefaults.Text = "&Defaults"
        Me.cmdDefaults.UseVisualStyleBackColor = True
        '
        'PanelRptInterval
        '
        Me.PanelRptInterval.Controls.Add(Me.lblMaxInt)
        Me.PanelRptInterval.Controls.Add(Me.cboRptType)
        Me.PanelRptInterval.Controls.Add(Me.lblRptInterval)
        Me.PanelRptInterval.Controls.Add(Me.txtRptInterval)
        Me.PanelRptInterval.Location = New System.Drawing.Point(7, 89)
        Me.PanelRptInterval.Name = "PanelRptInterval"
        Me.PanelRptInterval.Size = New System.Drawing.Size(510, 62)
        Me.PanelRptInterval.TabIndex = 2
        '
        'PanelTestTime
        '
        Me.PanelTestTime.Controls.Add(Me.dtpTestTime)
        Me.PanelTestTime.Controls.Add(Me.lblTestTime)
        Me.PanelTestTime.Location = New System.Drawing.Point(7, 89)
        Me.PanelTestTime.Name = "PanelTestTime"
        Me.PanelTestTime.Size = New System.Drawing.Size(510, 62)
        Me.PanelTestTime.TabIndex = 3
        '
        'lblTestTime
        '
        Me.lblTestTime.Location = New System.Drawing.Point(6, 9)
        Me.lblTestTime.Name = "lblTestTime"
        Me.lblTestTime.Size = New System.Drawing.Size(152, 16)
        Me.lblTestTime.TabIndex = 1
        Me.lblTestTime.Text = "Test Time:"
        Me.lblTestTime.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'dtpTestTime
        '
        Me.dtpTestTime.CustomFormat = "hh:mm tt"
        Me.dtpTestTime.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpTestTime.Location = New System.Drawing.Point(164, 7)
        Me.dtpTestTime.Name = "dtpTestTime"
        Me.dtpTestTime.ShowUpDown = True
        Me.dtpTestTime.Size = New System.Drawing.Size(97, 20)
        Me.dtpTestTime.TabIndex = 0
        '
        'frmSupervision
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(559, 217)
        Me.Controls.Add(Me.cmdDefaults)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSupervision"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Supervision Settings"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.PanelRptInterval.ResumeLayout(False)
        Me.PanelRptInterval.PerformLayout()
        Me.PanelTestTime.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents txtSyslogMsg As System.Windows.Forms.TextBox
    Friend WithEvents lblSyslogMsg As System.Windows.Forms.Label
    Friend WithEvents txtDialCode As System.Windows.Forms.TextBox
    Friend WithEvents lblDialCode As System.Windows.Forms.Label
    Friend WithEvents lblRptInterval As System.Windows.Forms.Label
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents txtRptInterval As System.Windows.Forms.TextBox
    Friend WithEvents cboRptType As System.Windows.Forms.ComboBox
    Friend WithEvents lblMaxInt As System.Windows.Forms.Label
    Friend WithEvents cmdDefaults As System.Windows.Forms.Button
    Friend WithEvents PanelRptInterval As System.Windows.Forms.Panel
    Friend WithEvents PanelTestTime As System.Windows.Forms.Panel
    Friend WithEvents lblTestTime As System.Windows.Forms.Label
    Friend WithEvents dtpTestTime As System.Windows.Forms.DateTimePicker
End Class
