<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAssignFallback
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAssignFallback))
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.lblMessage = New System.Windows.Forms.Label()
        Me.txtGateway = New System.Windows.Forms.TextBox()
        Me.txtIPAddr = New System.Windows.Forms.TextBox()
        Me.chkGateway = New System.Windows.Forms.CheckBox()
        Me.chkNetMask = New System.Windows.Forms.CheckBox()
        Me.chkIPAddr = New System.Windows.Forms.CheckBox()
        Me.chkTimeout = New System.Windows.Forms.CheckBox()
        Me.cboNetMask = New System.Windows.Forms.ComboBox()
        Me.cmdClear = New System.Windows.Forms.Button()
        Me.cmdAssign = New System.Windows.Forms.Button()
        Me.lv1 = New System.Windows.Forms.ListView()
        Me.colDevice = New System.Windows.Forms.ColumnHeader()
        Me.colType = New System.Windows.Forms.ColumnHeader()
        Me.colActiveIP = New System.Windows.Forms.ColumnHeader()
        Me.colFallIP = New System.Windows.Forms.ColumnHeader()
        Me.colFallMask = New System.Windows.Forms.ColumnHeader()
        Me.colFallGateway = New System.Windows.Forms.ColumnHeader()
        Me.colTimeout = New System.Windows.Forms.ColumnHeader()
        Me.cmdAll = New System.Windows.Forms.Button()
        Me.cmdNone = New System.Windows.Forms.Button()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.cmdStop = New System.Windows.Forms.Button()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.StatusLabelMsg = New System.Windows.Forms.ToolStripStatusLabel()
        Me.dpTimeout = New VIP102BTool.DurationPicker()
        Me.GroupBox1.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.lblMessage)
        Me.GroupBox1.Controls.Add(Me.dpTimeout)
        Me.GroupBox1.Controls.Add(Me.txtGateway)
        Me.GroupBox1.Controls.Add(Me.txtIPAddr)
        Me.GroupBox1.Controls.Add(Me.cboNetMask)
        Me.GroupBox1.Controls.Add(Me.chkTimeout)
        Me.GroupBox1.Controls.Add(Me.chkIPAddr)
        Me.GroupBox1.Controls.Add(Me.chkNetMask)
        Me.GroupBox1.Controls.Add(Me.chkGateway)
        Me.GroupBox1.Location = New System.Drawing.Point(16, 13)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(749, 148)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Settings to Assign"
        '
        'lblMessage
        '
        Me.lblMessage.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMessage.Location = New System.Drawing.Point(378, 16)
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Size = New System.Drawing.Size(360, 120)
        Me.lblMessage.TabIndex = 8
        Me.lblMessage.Text = resources.GetString("lblMessage.Text")
        Me.lblMessage.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtGateway
        '
        Me.txtGateway.Location = New System.Drawing.Point(187, 108)
        Me.txtGateway.MaxLength = 15
        Me.txtGateway.Name = "txtGateway"
        Me.txtGateway.Size = New System.Drawing.Size(180, 20)
        Me.txtGateway.TabIndex = 7
        '
        'txtIPAddr
        '
        Me.txtIPAddr.Location = New System.Drawing.Point(187, 56)
        Me.txtIPAddr.MaxLength = 15
        Me.txtIPAddr.Name = "txtIPAddr"
        Me.txtIPAddr.Size = New System.Drawing.Size(180, 20)
        Me.txtIPAddr.TabIndex = 5
        '
        'chkGateway
        '
        Me.chkGateway.AutoSize = True
        Me.chkGateway.Location = New System.Drawing.Point(15, 110)
        Me.chkGateway.Name = "chkGateway"
        Me.chkGateway.Size = New System.Drawing.Size(125, 17)
        Me.chkGateway.TabIndex = 3
        Me.chkGateway.Text = "Gateway IP Address:"
        '
        'chkNetMask
        '
        Me.chkNetMask.AutoSize = True
        Me.chkNetMask.Location = New System.Drawing.Point(15, 84)
        Me.chkNetMask.Name = "chkNetMask"
        Me.chkNetMask.Size = New System.Drawing.Size(92, 17)
        Me.chkNetMask.TabIndex = 2
        Me.chkNetMask.Text = "Subnet Mask:"
        '
        'chkIPAddr
        '
        Me.chkIPAddr.AutoSize = True
        Me.chkIPAddr.Location = New System.Drawing.Point(15, 58)
        Me.chkIPAddr.Name = "chkIPAddr"
        Me.chkIPAddr.Size = New System.Drawing.Size(80, 17)
        Me.chkIPAddr.TabIndex = 1
        Me.chkIPAddr.Text = "IP Address:"
        '
        'chkTimeout
        '
        Me.chkTimeout.AutoSize = True
        Me.chkTimeout.Location = New System.Drawing.Point(15, 31)
        Me.chkTimeout.Name = "chkTimeout"
        Me.chkTimeout.Size = New System.Drawing.Size(147, 17)
        Me.chkTimeout.TabIndex = 0
        Me.chkTimeout.Text = "DHCP Timeout ( mm:ss ) :"
        '
        'cboNetMask
        '
        Me.cboNetMask.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboNetMask.Location = New System.Drawing.Point(187, 82)
        Me.cboNetMask.Name = "cboNetMask"
        Me.cboNetMask.Size = New System.Drawing.Size(180, 21)
        Me.cboNetMask.TabIndex = 6
        '
        'cmdClear
        '
        Me.cmdClear.Location = New System.Drawing.Point(429, 480)
        Me.cmdClear.Name = "cmdClear"
        Me.cmdClear.Size = New System.Drawing.Size(126, 23)
        Me.cmdClear.TabIndex = 5
        Me.cmdClear.Text = "Clear Settings"
        '
        'cmdAssign
        '
        Me.cmdAssign.Location = New System.Drawing.Point(297, 480)
        Me.cmdAssign.Name = "cmdAssign"
        Me.cmdAssign.Size = New System.Drawing.Size(126, 23)
        Me.cmdAssign.TabIndex = 4
        Me.cmdAssign.Text = "Assign Settings"
        '
        'lv1
        '
        Me.lv1.CheckBoxes = True
        Me.lv1.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colDevice, Me.colType, Me.colActiveIP, Me.colFallIP, Me.colFallMask, Me.colFallGateway, Me.colTimeout})
        Me.lv1.FullRowSelect = True
        Me.lv1.HideSelection = False
        Me.lv1.Location = New System.Drawing.Point(16, 178)
        Me.lv1.Name = "lv1"
        Me.lv1.Size = New System.Drawing.Size(749, 285)
        Me.lv1.TabIndex = 1
        Me.lv1.UseCompatibleStateImageBehavior = False
        Me.lv1.View = System.Windows.Forms.View.Details
        '
        'colDevice
        '
        Me.colDevice.Text = "Device"
        Me.colDevice.Width = 130
        '
        'colType
        '
        Me.colType.Text = "Type"
        Me.colType.Width = 130
        '
        'colActiveIP
        '
        Me.colActiveIP.Text = "Active IP"
        Me.colActiveIP.Width = 100
        '
        'colFallIP
        '
        Me.colFallIP.Text = "Fallback IP"
        Me.colFallIP.Width = 100
        '
        'colFallMask
        '
        Me.colFallMask.Text = "Fallback Netmask"
        Me.colFallMask.Width = 105
        '
        'colFallGateway
        '
        Me.colFallGateway.Text = "Fallback Gateway"
        Me.colFallGateway.Width = 105
        '
        'colTimeout
        '
        Me.colTimeout.Text = "Timeout"
        Me.colTimeout.Width = 75
        '
        'cmdAll
        '
        Me.cmdAll.Location = New System.Drawing.Point(17, 480)
        Me.cmdAll.Name = "cmdAll"
        Me.cmdAll.Size = New System.Drawing.Size(75, 23)
        Me.cmdAll.TabIndex = 2
        Me.cmdAll.Text = "All"
        '
        'cmdNone
        '
        Me.cmdNone.Location = New System.Drawing.Point(98, 480)
        Me.cmdNone.Name = "cmdNone"
        Me.cmdNone.Size = New System.Drawing.Size(75, 23)
        Me.cmdNone.TabIndex = 3
        Me.cmdNone.Text = "None"
        '
        'cmdClose
        '
        Me.cmdClose.Location = New System.Drawing.Point(690, 480)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(75, 23)
        Me.cmdClose.TabIndex = 7
        Me.cmdClose.Text = "Close"
        '
        'cmdStop
        '
        Me.cmdStop.Location = New System.Drawing.Point(606, 480)
        Me.cmdStop.Name = "cmdStop"
        Me.cmdStop.Size = New System.Drawing.Size(78, 23)
        Me.cmdStop.TabIndex = 6
        Me.cmdStop.Text = "Stop"
        Me.cmdStop.Visible = False
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StatusLabelMsg})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 514)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(781, 22)
        Me.StatusStrip1.SizingGrip = False
        Me.StatusStrip1.TabIndex = 10
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'StatusLabelMsg
        '
        Me.StatusLabelMsg.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StatusLabelMsg.Name = "StatusLabelMsg"
        Me.StatusLabelMsg.Size = New System.Drawing.Size(766, 17)
        Me.StatusLabelMsg.Spring = True
        Me.StatusLabelMsg.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'dpTimeout
        '
        Me.dpTimeout.BackColor = System.Drawing.SystemColors.Window
        Me.dpTimeout.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.dpTimeout.Duration = 180
        Me.dpTimeout.Location = New System.Drawing.Point(187, 28)
        Me.dpTimeout.MaxValue = 1200
        Me.dpTimeout.MinimumSize = New System.Drawing.Size(75, 22)
        Me.dpTimeout.MinValue = 60
        Me.dpTimeout.Name = "dpTimeout"
        Me.dpTimeout.ShowHours = False
        Me.dpTimeout.Size = New System.Drawing.Size(180, 22)
        Me.dpTimeout.TabIndex = 4
        '
        'frmAssignFallback
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(781, 536)
        Me.Controls.Add(Me.cmdClear)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.cmdAssign)
        Me.Controls.Add(Me.cmdStop)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.cmdNone)
        Me.Controls.Add(Me.cmdAll)
        Me.Controls.Add(Me.lv1)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAssignFallback"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Assign DHCP Fallback Settings"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents chkIPAddr As System.Windows.Forms.CheckBox
    Friend WithEvents chkTimeout As System.Windows.Forms.CheckBox
    Friend WithEvents txtGateway As System.Windows.Forms.TextBox
    Friend WithEvents txtIPAddr As System.Windows.Forms.TextBox
    Friend WithEvents chkGateway As System.Windows.Forms.CheckBox
    Friend WithEvents chkNetMask As System.Windows.Forms.CheckBox
    Friend WithEvents cmdClear As System.Windows.Forms.Button
    Friend WithEvents cmdAssign As System.Windows.Forms.Button
    Friend WithEvents dpTimeout As DurationPicker
    Friend WithEvents lv1 As System.Windows.Forms.ListView
    Friend WithEvents colDevice As System.Windows.Forms.ColumnHeader
    Friend WithEvents colType As System.Windows.Forms.ColumnHeader
    Friend WithEvents colActiveIP As System.Windows.Forms.ColumnHeader
    Friend WithEvents colFallIP As System.Windows.Forms.ColumnHeader
    Friend WithEvents colFallMask As System.Windows.Forms.ColumnHeader
    Friend WithEvents colFallGateway As System.Windows.Forms.ColumnHeader
    Friend WithEvents colTimeout As System.Windows.Forms.ColumnHeader
    Friend WithEvents cmdAll As System.Windows.Forms.Button
    Friend WithEvents cmdNone As System.Windows.Forms.Button
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents cmdStop As System.Windows.Forms.Button
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents StatusLabelMsg As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents lblMessage As System.Windows.Forms.Label
    Friend WithEvents cboNetMask As System.Windows.Forms.ComboBox
End Class
