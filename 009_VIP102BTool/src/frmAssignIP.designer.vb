Partial Class frmAssignIP
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.gbSubnet = New System.Windows.Forms.GroupBox()
        Me.cmdLookup = New System.Windows.Forms.Button()
        Me.txtAddress = New System.Windows.Forms.TextBox()
        Me.cboNetMask = New System.Windows.Forms.ComboBox()
        Me.txtAltDNS = New System.Windows.Forms.TextBox()
        Me.txtPreDNS = New System.Windows.Forms.TextBox()
        Me.txtGateway = New System.Windows.Forms.TextBox()
        Me.cmdIgnored = New System.Windows.Forms.Button()
        Me.lblAltDNS = New System.Windows.Forms.Label()
        Me.lblPreDNS = New System.Windows.Forms.Label()
        Me.lblSubnet = New System.Windows.Forms.Label()
        Me.cboMode = New System.Windows.Forms.ComboBox()
        Me.lblMode = New System.Windows.Forms.Label()
        Me.lblAddress = New System.Windows.Forms.Label()
        Me.cmdEdit = New System.Windows.Forms.Button()
        Me.lblGateway = New System.Windows.Forms.Label()
        Me.lblNetMask = New System.Windows.Forms.Label()
        Me.cboSubnet = New System.Windows.Forms.ComboBox()
        Me.chkPing = New System.Windows.Forms.CheckBox()
        Me.cmdNew = New System.Windows.Forms.Button()
        Me.lblDHCP = New System.Windows.Forms.Label()
        Me.cmdStop = New System.Windows.Forms.Button()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.cmdAll = New System.Windows.Forms.Button()
        Me.cmdNone = New System.Windows.Forms.Button()
        Me.cmdAssign = New System.Windows.Forms.Button()
        Me.PanelMsg = New System.Windows.Forms.Panel()
        Me.lblMsg = New System.Windows.Forms.Label()
        Me.lv1 = New System.Windows.Forms.ListView()
        Me.chMac = New System.Windows.Forms.ColumnHeader()
        Me.chName = New System.Windows.Forms.ColumnHeader()
        Me.chAddr = New System.Windows.Forms.ColumnHeader()
        Me.chStatus = New System.Windows.Forms.ColumnHeader()
        Me.cmdContinue = New System.Windows.Forms.Button()
        Me.TimerFlash = New System.Windows.Forms.Timer(Me.components)
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.gbSubnet.SuspendLayout()
        Me.PanelMsg.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbSubnet
        '
        Me.gbSubnet.Controls.Add(Me.cmdLookup)
        Me.gbSubnet.Controls.Add(Me.txtAddress)
        Me.gbSubnet.Controls.Add(Me.cboNetMask)
        Me.gbSubnet.Controls.Add(Me.txtAltDNS)
        Me.gbSubnet.Controls.Add(Me.txtPreDNS)
        Me.gbSubnet.Controls.Add(Me.txtGateway)
        Me.gbSubnet.Controls.Add(Me.cmdIgnored)
        Me.gbSubnet.Controls.Add(Me.lblAltDNS)
        Me.gbSubnet.Controls.Add(Me.lblPreDNS)
        Me.gbSubnet.Controls.Add(Me.lblSubnet)
        Me.gbSubnet.Controls.Add(Me.cboMode)
        Me.gbSubnet.Controls.Add(Me.lblMode)
        Me.gbSubnet.Controls.Add(Me.lblAddress)
        Me.gbSubnet.Controls.Add(Me.cmdEdit)
        Me.gbSubnet.Controls.Add(Me.lblGateway)
        Me.gbSubnet.Controls.Add(Me.lblNetMask)
        Me.gbSubnet.Controls.Add(Me.cboSubnet)
        Me.gbSubnet.Controls.Add(Me.chkPing)
        Me.gbSubnet.Controls.Add(Me.cmdNew)
        Me.gbSubnet.Controls.Add(Me.lblDHCP)
        Me.gbSubnet.Location = New System.Drawing.Point(13, 12)
        Me.gbSubnet.Name = "gbSubnet"
        Me.gbSubnet.Size = New System.Drawing.Size(720, 158)
        Me.gbSubnet.TabIndex = 0
        Me.gbSubnet.TabStop = False
        '
        'cmdLookup
        '
        Me.cmdLookup.Image = Global.VIP102BTool.My.Resources.Resources.NoteSmall
        Me.cmdLookup.Location = New System.Drawing.Point(353, 69)
        Me.cmdLookup.Name = "cmdLookup"
        Me.cmdLookup.Size = New System.Drawing.Size(26, 26)
        Me.cmdLookup.TabIndex = 4
        Me.ToolTip1.SetToolTip(Me.cmdLookup, "Available Addresses")
        '
        'txtAddress
        '
        Me.txtAddress.Location = New System.Drawing.Point(115, 72)
        Me.txtAddress.MaxLength = 15
        Me.txtAddress.Name = "txtAddress"
        Me.txtAddress.Size = New System.Drawing.Size(234, 20)
        Me.txtAddress.TabIndex = 3
        '
        'cboNetMask
        '
        Me.cboNetMask.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboNetMask.Location = New System.Drawing.Point(511, 16)
        Me.cboNetMask.Name = "cboNetMask"
        Me.cboNetMask.Size = New System.Drawing.Size(193, 21)
        Me.cboNetMask.TabIndex = 6
        '
        'txtAltDNS
        '
        Me.txtAltDNS.Location = New System.Drawing.Point(511, 100)
        Me.txtAltDNS.MaxLength = 15
        Me.txtAltDNS.Name = "txtAltDNS"
        Me.txtAltDNS.Size = New System.Drawing.Size(193, 20)
        Me.txtAltDNS.TabIndex = 9
        '
        'txtPreDNS
        '
        Me.txtPreDNS.Location = New System.Drawing.Point(511, 72)
        Me.txtPreDNS.MaxLength = 15
        Me.txtPreDNS.Name = "txtPreDNS"
        Me.txtPreDNS.Size = New System.Drawing.Size(193, 20)
        Me.txtPreDNS.TabIndex = 8
        '
        'txtGateway
        '
        Me.txtGateway.Location = New System.Drawing.Point(511, 44)
        Me.txtGateway.MaxLength = 15
        Me.txtGateway.Name = "txtGateway"
        Me.txtGateway.Size = New System.Drawing.Size(193, 20)
        Me.txtGateway.TabIndex = 7
        '
        'cmdIgnored
        '
        Me.cmdIgnored.Image = Global.VIP102BTool.My.Resources.Resources.WarningSmall
        Me.cmdIgnored.Location = New System.Drawing.Point(353, 41)
        Me.cmdIgnored.Name = "cmdIgnored"
        Me.cmdIgnored.Size = New System.Drawing.Size(26, 26)
        Me.cmdIgnored.TabIndex = 2
        Me.ToolTip1.SetToolTip(Me.cmdIgnored, "Additional Addresses")
        Me.cmdIgnored.Visible = False
        '
        'lblAltDNS
        '
        Me.lblAltDNS.Location = New System.Drawing.Point(395, 100)
        Me.lblAltDNS.Name = "lblAltDNS"
        Me.lblAltDNS.Size = New System.Drawing.Size(110, 21)
        Me.lblAltDNS.TabIndex = 18
        Me.lblAltDNS.Text = "Alternate DNS:"
        Me.lblAltDNS.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblPreDNS
        '
        Me.lblPreDNS.Location = New System.Drawing.Point(395, 72)
        Me.lblPreDNS.Name = "lblPreDNS"
        Me.lblPreDNS.Size = New System.Drawing.Size(110, 21)
        Me.lblPreDNS.TabIndex = 17
        Me.lblPreDNS.Text = "Preferred DNS:"
        Me.lblPreDNS.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblSubnet
        '
        Me.lblSubnet.Location = New System.Drawing.Point(18, 44)
        Me.lblSubnet.Name = "lblSubnet"
        Me.lblSubnet.Size = New System.Drawing.Size(91, 21)
        Me.lblSubnet.TabIndex = 13
        Me.lblSubnet.Text = "Subnet:"
        Me.lblSubnet.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboMode
        '
        Me.cboMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboMode.FormattingEnabled = True
        Me.cboMode.Location = New System.Drawing.Point(115, 16)
        Me.cboMode.Name = "cboMode"
        Me.cboMode.Size = New System.Drawing.Size(264, 21)
        Me.cboMode.TabIndex = 0
        '
        'lblMode
        '
        Me.lblMode.Location = New System.Drawing.Point(18, 16)
        Me.lblMode.Name = "lblMode"
        Me.lblMode.Size = New System.Drawing.Size(91, 21)
        Me.lblMode.TabIndex = 12
        Me.lblMode.Text = "Mode:"
        Me.lblMode.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblAddress
        '
        Me.lblAddress.Location = New System.Drawing.Point(18, 72)
        Me.lblAddress.Name = "lblAddress"
        Me.lblAddress.Size = New System.Drawing.Size(91, 21)
        Me.lblAddress.TabIndex = 14
        Me.lblAddress.Text = "IP Address:"
        Me.lblAddress.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmdEdit
        '
        Me.cmdEdit.Location = New System.Drawing.Point(612, 126)
        Me.cmdEdit.Name = "cmdEdit"
        Me.cmdEdit.Size = New System.Drawing.Size(92, 23)
        Me.cmdEdit.TabIndex = 11
        Me.cmdEdit.Text = "Edit"
        '
        'lblGateway
        '
        Me.lblGateway.Location = New System.Drawing.Point(395, 44)
        Me.lblGateway.Name = "lblGateway"
        Me.lblGateway.Size = New System.Drawing.Size(110, 21)
        Me.lblGateway.TabIndex = 16
        Me.lblGateway.Text = "Gateway IP:"
        Me.lblGateway.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblNetMask
        '
        Me.lblNetMask.Location = New System.Drawing.Point(395, 16)
        Me.lblNetMask.Name = "lblNetMask"
        Me.lblNetMask.Size = New System.Drawing.Size(110, 21)
        Me.lblNetMask.TabIndex = 15
        Me.lblNetMask.Text = "Subnet Mask:"
        Me.lblNetMask.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboSubnet
        '
        Me.cboSubnet.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSubnet.Location = New System.Drawing.Point(115, 44)
        Me.cboSubnet.Name = "cboSubnet"
        Me.cboSubnet.Size = New System.Drawing.Size(234, 21)
        Me.cboSubnet.TabIndex = 1
        '
        'chkPing
        '
        Me.chkPing.Location = New System.Drawing.Point(115, 100)
        Me.chkPing.Name = "chkPing"
        Me.chkPing.Size = New System.Drawing.Size(193, 21)
        Me.chkPing.TabIndex = 5
        Me.chkPing.Text = "Ping to Check Availability"
        '
        'cmdNew
        '
        Me.cmdNew.Location = New System.Drawing.Point(511, 126)
        Me.cmdNew.Name = "cmdNew"
        Me.cmdNew.Size = New System.Drawing.Size(92, 23)
        Me.cmdNew.TabIndex = 10
        Me.cmdNew.Text = "New"
        '
        'lblDHCP
        '
        Me.lblDHCP.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDHCP.Location = New System.Drawing.Point(102, 44)
        Me.lblDHCP.Name = "lblDHCP"
        Me.lblDHCP.Size = New System.Drawing.Size(539, 77)
        Me.lblDHCP.TabIndex = 18
        Me.lblDHCP.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblDHCP.Visible = False
        '
        'cmdStop
        '
        Me.cmdStop.Location = New System.Drawing.Point(497, 484)
        Me.cmdStop.Name = "cmdStop"
        Me.cmdStop.Size = New System.Drawing.Size(96, 23)
        Me.cmdStop.TabIndex = 5
        Me.cmdStop.Text = "&Stop"
        Me.cmdStop.Visible = False
        '
        'cmdClose
        '
        Me.cmdClose.Location = New System.Drawing.Point(599, 484)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(96, 23)
        Me.cmdClose.TabIndex = 7
        Me.cmdClose.Text = "&Close"
        '
        'cmdAll
        '
        Me.cmdAll.Location = New System.Drawing.Point(49, 484)
        Me.cmdAll.Name = "cmdAll"
        Me.cmdAll.Size = New System.Drawing.Size(96, 23)
        Me.cmdAll.TabIndex = 2
        Me.cmdAll.Text = "A&ll"
        '
        'cmdNone
        '
        Me.cmdNone.Location = New System.Drawing.Point(151, 484)
        Me.cmdNone.Name = "cmdNone"
        Me.cmdNone.Size = New System.Drawing.Size(96, 23)
        Me.cmdNone.TabIndex = 3
        Me.cmdNone.Text = "&None"
        '
        'cmdAssign
        '
        Me.cmdAssign.Location = New System.Drawing.Point(497, 484)
        Me.cmdAssign.Name = "cmdAssign"
        Me.cmdAssign.Size = New System.Drawing.Size(96, 22)
        Me.cmdAssign.TabIndex = 4
        Me.cmdAssign.Text = "&Assign"
        '
        'PanelMsg
        '
        Me.PanelMsg.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PanelMsg.Controls.Add(Me.lblMsg)
        Me.PanelMsg.Location = New System.Drawing.Point(13, 12)
        Me.PanelMsg.Name = "PanelMsg"
        Me.PanelMsg.Size = New System.Drawing.Size(720, 158)
        Me.PanelMsg.TabIndex = 8
        Me.PanelMsg.Visible = False
        '
        'lblMsg
        '
        Me.lblMsg.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblMsg.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMsg.Location = New System.Drawing.Point(0, 0)
        Me.lblMsg.Name = "lblMsg"
        Me.lblMsg.Padding = New System.Windows.Forms.Padding(20, 0, 20, 0)
        Me.lblMsg.Size = New System.Drawing.Size(716, 154)
        Me.lblMsg.TabIndex = 0
        Me.lblMsg.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lv1
        '
        Me.lv1.CheckBoxes = True
        Me.lv1.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chMac, Me.chName, Me.chAddr, Me.chStatus})
        Me.lv1.FullRowSelect = True
        Me.lv1.HideSelection = False
        Me.lv1.Location = New System.Drawing.Point(12, 187)
        Me.lv1.Name = "lv1"
        Me.lv1.Size = New System.Drawing.Size(721, 288)
        Me.lv1.TabIndex = 1
        Me.lv1.UseCompatibleStateImageBehavior = False
        Me.lv1.View = System.Windows.Forms.View.Details
        '
        'chMac
        '
        Me.chMac.Text = "MAC Address"
        Me.chMac.Width = 163
        '
        'chName
        '
        Me.chName.Text = "Name"
        Me.chName.Width = 188
        '
        'chAddr
        '
        Me.chAddr.Text = "Current Address"
        Me.chAddr.Width = 150
        '
        'chStatus
        '
        Me.chStatus.Text = "Status"
        Me.chStatus.Width = 216
        '
        'cmdContinue
        '
        Me.cmdContinue.Location = New System.Drawing.Point(497, 484)
        Me.cmdContinue.Name = "cmdContinue"
        Me.cmdContinue.Size = New System.Drawing.Size(96, 23)
        Me.cmdContinue.TabIndex = 6
        Me.cmdContinue.Text = "C&ontinue"
        Me.cmdContinue.Visible = False
        '
        'TimerFlash
        '
        Me.TimerFlash.Interval = 3000
        '
        'frmAssignIP
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(745, 515)
        Me.Controls.Add(Me.cmdAll)
        Me.Controls.Add(Me.cmdNone)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.lv1)
        Me.Controls.Add(Me.cmdAssign)
        Me.Controls.Add(Me.cmdStop)
        Me.Controls.Add(Me.cmdContinue)
        Me.Controls.Add(Me.gbSubnet)
        Me.Controls.Add(Me.PanelMsg)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAssignIP"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Assign IP Addresses"
        Me.gbSubnet.ResumeLayout(False)
        Me.gbSubnet.PerformLayout()
        Me.PanelMsg.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents cboSubnet As System.Windows.Forms.ComboBox
    Friend WithEvents lblNetMask As System.Windows.Forms.Label
    Friend WithEvents lblGateway As System.Windows.Forms.Label
    Friend WithEvents cmdStop As System.Windows.Forms.Button
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents cmdAll As System.Windows.Forms.Button
    Friend WithEvents cmdNone As System.Windows.Forms.Button
    Friend WithEvents cmdAssign As System.Windows.Forms.Button
    Friend WithEvents lblMsg As System.Windows.Forms.Label
    Friend WithEvents gbSubnet As System.Windows.Forms.GroupBox
    Friend WithEvents PanelMsg As System.Windows.Forms.Panel
    Friend WithEvents cmdEdit As System.Windows.Forms.Button
    Friend WithEvents cmdContinue As System.Windows.Forms.Button
    Friend WithEvents lv1 As System.Windows.Forms.ListView
    Friend WithEvents chMac As System.Windows.Forms.ColumnHeader
    Friend WithEvents chName As System.Windows.Forms.ColumnHeader
    Friend WithEvents chAddr As System.Windows.Forms.ColumnHeader
    Friend WithEvents chStatus As System.Windows.Forms.ColumnHeader
    Friend WithEvents TimerFlash As System.Windows.Forms.Timer
    Friend WithEvents lblAddress As System.Windows.Forms.Label
    Friend WithEvents chkPing As System.Windows.Forms.CheckBox
    Friend WithEvents lblDHCP As Label
    Friend WithEvents cboMode As ComboBox
    Friend WithEvents lblMode As Label
    Friend WithEvents lblSubnet As Label
    Friend WithEvents lblPreDNS As Label
    Friend WithEvents lblAltDNS As Label
    Friend WithEvents cmdIgnored As Button
    Friend WithEvents cboNetMask As ComboBox
    Friend WithEvents txtAltDNS As TextBox
    Friend WithEvents txtPreDNS As TextBox
    Friend WithEvents txtGateway As TextBox
    Friend WithEvents txtAddress As TextBox
    Friend WithEvents cmdLookup As Button
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents cmdNew As Button
End Class
