Partial Class frmTime
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmTime))
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.PanelMain = New System.Windows.Forms.Panel
        Me.pbServerWarn = New System.Windows.Forms.PictureBox
        Me.lblTimeServer = New System.Windows.Forms.Label
        Me.lblNtpOrder = New System.Windows.Forms.Label
        Me.cboNtpOrder = New System.Windows.Forms.ComboBox
        Me.PanelMethod = New System.Windows.Forms.Panel
        Me.rbPosix = New System.Windows.Forms.RadioButton
        Me.pbPosixWarn = New System.Windows.Forms.PictureBox
        Me.lblMethod = New System.Windows.Forms.Label
        Me.rbManual = New System.Windows.Forms.RadioButton
        Me.chkDST = New System.Windows.Forms.CheckBox
        Me.cboMinsOffset = New System.Windows.Forms.ComboBox
        Me.lblMinsOffset = New System.Windows.Forms.Label
        Me.cboHoursOffset = New System.Windows.Forms.ComboBox
        Me.lblHoursOffset = New System.Windows.Forms.Label
        Me.cmdRefresh = New System.Windows.Forms.Button
        Me.txtPosix = New System.Windows.Forms.TextBox
        Me.cboLookup = New System.Windows.Forms.ComboBox
        Me.lblLookup = New System.Windows.Forms.Label
        Me.lblPosix = New System.Windows.Forms.Label
        Me.cboBoxTimeZone = New System.Windows.Forms.ComboBox
        Me.lblBoxTimeZone = New System.Windows.Forms.Label
        Me.PanelRate = New System.Windows.Forms.Panel
        Me.dpNTPErrorRate = New VIP102BTool.DurationPicker
        Me.dpNTPRate = New VIP102BTool.DurationPicker
        Me.lblNTPRate = New System.Windows.Forms.Label
        Me.lblNTPErrorRate = New System.Windows.Forms.Label
        Me.dtp1 = New System.Windows.Forms.DateTimePicker
        Me.chkNTPCorrect = New System.Windows.Forms.CheckBox
        Me.cboNTPSynchInt = New System.Windows.Forms.ComboBox
        Me.txtTimeServer = New System.Windows.Forms.TextBox
        Me.dgServers = New System.Windows.Forms.DataGridView
        Me.colServer = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.PanelIC = New System.Windows.Forms.Panel
        Me.lblMsgIC = New System.Windows.Forms.Label
        Me.PanelGW = New System.Windows.Forms.Panel
        Me.PanelDSTDates = New System.Windows.Forms.Panel
        Me.dtpStopTime = New System.Windows.Forms.DateTimePicker
        Me.cboStopMonth = New System.Windows.Forms.ComboBox
        Me.cboStopDay = New System.Windows.Forms.ComboBox
        Me.cboStopWeek = New System.Windows.Forms.ComboBox
        Me.lblDSTStop = New System.Windows.Forms.Label
        Me.dtpStartTime = New System.Windows.Forms.DateTimePicker
        Me.cboStartMonth = New System.Windows.Forms.ComboBox
        Me.cboStartDay = New System.Windows.Forms.ComboBox
        Me.cboStartWeek = New System.Windows.Forms.ComboBox
        Me.lblDSTStart = New System.Windows.Forms.Label
        Me.dpRS485Interval = New VIP102BTool.DurationPicker
        Me.lblRS485Interval = New System.Windows.Forms.Label
        Me.chkRS485Enable = New System.Windows.Forms.CheckBox
        Me.dpBCDInterval = New VIP102BTool.DurationPicker
        Me.lblBCDInterval = New System.Windows.Forms.Label
        Me.chkBCDEnable = New System.Windows.Forms.CheckBox
        Me.chkDaytimeDaemon = New System.Windows.Forms.CheckBox
        Me.chkNTPDaemon = New System.Windows.Forms.CheckBox
        Me.PanelClock = New System.Windows.Forms.Panel
        Me.lvClockFormat = New System.Windows.Forms.ListView
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.cboClockColor = New System.Windows.Forms.ComboBox
        Me.lblClockColor = New System.Windows.Forms.Label
        Me.cboClockStyle = New System.Windows.Forms.ComboBox
        Me.lblClockFormat = New System.Windows.Forms.Label
        Me.chkFmt24Hour = New System.Windows.Forms.CheckBox
        Me.cmdApply = New System.Windows.Forms.Button
        Me.cmdCopy = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdDefaults = New System.Windows.Forms.Button
        Me.cmdAdjust = New System.Windows.Forms.Button
        Me.PanelButtons = New System.Windows.Forms.Panel
        Me.PanelExtraCmds = New System.Windows.Forms.FlowLayoutPanel
        Me.cmdTimeZone = New System.Windows.Forms.Button
        Me.GroupBox1.SuspendLayout()
        Me.PanelMain.SuspendLayout()
        CType(Me.pbServerWarn, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelMethod.SuspendLayout()
        CType(Me.pbPosixWarn, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelRate.SuspendLayout()
        CType(Me.dgServers, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelIC.SuspendLayout()
        Me.PanelGW.SuspendLayout()
        Me.PanelDSTDates.SuspendLayout()
        Me.PanelClock.SuspendLayout()
        Me.PanelButtons.SuspendLayout()
        Me.PanelExtraCmds.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.PanelMain)
        Me.GroupBox1.Controls.Add(Me.PanelIC)
        Me.GroupBox1.Controls.Add(Me.PanelGW)
        Me.GroupBox1.Controls.Add(Me.PanelClock)
        Me.GroupBox1.Location = New System.Drawing.Point(16, 16)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(570, 602)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        '
        'PanelMain
        '
        Me.PanelMain.Controls.Add(Me.pbServerWarn)
        Me.PanelMain.Controls.Add(Me.lblTimeServer)
        Me.PanelMain.Controls.Add(Me.lblNtpOrder)
        Me.PanelMain.Controls.Add(Me.cboNtpOrder)
        Me.PanelMain.Controls.Add(Me.PanelMethod)
        Me.PanelMain.Controls.Add(Me.PanelRate)
        Me.PanelMain.Controls.Add(Me.txtTimeServer)
        Me.PanelMain.Controls.Add(Me.dgServers)
        Me.PanelMain.Location = New System.Drawing.Point(6, 11)
        Me.PanelMain.Name = "PanelMain"
        Me.PanelMain.Size = New System.Drawing.Size(558, 256)
        Me.PanelMain.TabIndex = 0
        Me.PanelMain.Visible = False
        '
        'pbServerWarn
        '
        Me.pbServerWarn.Image = My.Resources.Resources.WarningSmall
        Me.pbServerWarn.Location = New System.Drawing.Point(158, 34)
        Me.pbServerWarn.Name = "pbServerWarn"
        Me.pbServerWarn.Size = New System.Drawing.Size(16, 16)
        Me.pbServerWarn.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pbServerWarn.TabIndex = 59
        Me.pbServerWarn.TabStop = False
        Me.pbServerWarn.Visible = False
        '
        'lblTimeServer
        '
        Me.lblTimeServer.Location = New System.Drawing.Point(10, 33)
        Me.lblTimeServer.Name = "lblTimeServer"
        Me.lblTimeServer.Size = New System.Drawing.Size(137, 16)
        Me.lblTimeServer.TabIndex = 4
        Me.lblTimeServer.Text = "NTP Time Server:"
        Me.lblTimeServer.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblNtpOrder
        '
        Me.lblNtpOrder.Location = New System.Drawing.Point(10, 7)
        Me.lblNtpOrder.Name = "lblNtpOrder"
        Me.lblNtpOrder.Size = New System.Drawing.Size(168, 16)
        Me.lblNtpOrder.TabIndex = 3
        Me.lblNtpOrder.Text = "NTP Selection Order:"
        Me.lblNtpOrder.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblNtpOrder.Visible = False
        '
        'cboNtpOrder
        '
        Me.cboNtpOrder.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboNtpOrder.Location = New System.Drawing.Point(183, 5)
        Me.cboNtpOrder.MaxDropDownItems = 30
        Me.cboNtpOrder.Name = "cboNtpOrder"
        Me.cboNtpOrder.Size = New System.Drawing.Size(369, 21)
        Me.cboNtpOrder.TabIndex = 0
        Me.cboNtpOrder.Visible = False
        '
        'PanelMethod
        '
        Me.PanelMethod.Controls.Add(Me.rbPosix)
        Me.PanelMethod.Controls.Add(Me.pbPosixWarn)
        Me.PanelMethod.Controls.Add(Me.lblMethod)
        Me.PanelMethod.Controls.Add(Me.rbManual)
        Me.PanelMethod.Controls.Add(Me.chkDST)
        Me.PanelMethod.Controls.Add(Me.cboMinsOffset)
        Me.PanelMethod.Controls.Add(Me.lblMinsOffset)
        Me.PanelMethod.Controls.Add(Me.cboHoursOffset)
        Me.PanelMethod.Controls.Add(Me.lblHoursOffset)
        Me.PanelMethod.Controls.Add(Me.cmdRefresh)
        Me.PanelMethod.Controls.Add(Me.txtPosix)
        Me.PanelMethod.Controls.Add(Me.cboLookup)
        Me.PanelMethod.Controls.Add(Me.lblLookup)
        Me.PanelMethod.Controls.Add(Me.lblPosix)
        Me.PanelMethod.Controls.Add(Me.cboBoxTimeZone)
        Me.PanelMethod.Controls.Add(Me.lblBoxTimeZone)
        Me.PanelMethod.Location = New System.Drawing.Point(0, 148)
        Me.PanelMethod.Name = "PanelMethod"
        Me.PanelMethod.Size = New System.Drawing.Size(558, 108)
        Me.PanelMethod.TabIndex = 6
        '
        'rbPosix
        '
        Me.rbPosix.AutoSize = True
        Me.rbPosix.Location = New System.Drawing.Point(292, 10)
        Me.rbPosix.Name = "rbPosix"
        Me.rbPosix.Size = New System.Drawing.Size(87, 17)
        Me.rbPosix.TabIndex = 1
        Me.rbPosix.TabStop = True
        Me.rbPosix.Text = "POSIX String"
        Me.rbPosix.Visible = False
        '
        'pbPosixWarn
        '
        Me.pbPosixWarn.Image = My.Resources.Resources.WarningSmall
        Me.pbPosixWarn.Location = New System.Drawing.Point(530, 10)
        Me.pbPosixWarn.Name = "pbPosixWarn"
        Me.pbPosixWarn.Size = New System.Drawing.Size(16, 16)
        Me.pbPosixWarn.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pbPosixWarn.TabIndex = 58
        Me.pbPosixWarn.TabStop = False
        Me.pbPosixWarn.Visible = False
        '
        'lblMethod
        '
        Me.lblMethod.Location = New System.Drawing.Point(10, 10)
        Me.lblMethod.Name = "lblMethod"
        Me.lblMethod.Size = New System.Drawing.Size(168, 16)
        Me.lblMethod.TabIndex = 9
        Me.lblMethod.Text = "Adjustment Method:"
        Me.lblMethod.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblMethod.Visible = False
        '
        'rbManual
        '
        Me.rbManual.AutoSize = True
        Me.rbManual.Location = New System.Drawing.Point(183, 10)
        Me.rbManual.Name = "rbManual"
        Me.rbManual.Size = New System.Drawing.Size(60, 17)
        Me.rbManual.TabIndex = 0
        Me.rbManual.TabStop = True
        Me.rbManual.Text = "Manual"
        Me.rbManual.Visible = False
        '
        'chkDST
        '
        Me.chkDST.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkDST.Location = New System.Drawing.Point(9, 88)
        Me.chkDST.Name = "chkDST"
        Me.chkDST.Size = New System.Drawing.Size(189, 17)
        Me.chkDST.TabIndex = 4
        Me.chkDST.Text = "Perform DST Correction:"
        Me.chkDST.Visible = False
        '
        'cboMinsOffset
        '
        Me.cboMinsOffset.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboMinsOffset.Location = New System.Drawing.Point(183, 60)
        Me.cboMinsOffset.MaxDropDownItems = 30
        Me.cboMinsOffset.Name = "cboMinsOffset"
        Me.cboMinsOffset.Size = New System.Drawing.Size(369, 21)
        Me.cboMinsOffset.TabIndex = 3
        Me.cboMinsOffset.Visible = False
        '
        'lblMinsOffset
        '
        Me.lblMinsOffset.Location = New System.Drawing.Point(10, 62)
        Me.lblMinsOffset.Name = "lblMinsOffset"
        Me.lblMinsOffset.Size = New System.Drawing.Size(168, 16)
        Me.lblMinsOffset.TabIndex = 11
        Me.lblMinsOffset.Text = "Additional Minutes Offset:"
        Me.lblMinsOffset.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblMinsOffset.Visible = False
        '
        'cboHoursOffset
        '
        Me.cboHoursOffset.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboHoursOffset.Location = New System.Drawing.Point(183, 34)
        Me.cboHoursOffset.MaxDropDownItems = 30
        Me.cboHoursOffset.Name = "cboHoursOffset"
        Me.cboHoursOffset.Size = New System.Drawing.Size(369, 21)
        Me.cboHoursOffset.TabIndex = 2
        Me.cboHoursOffset.Visible = False
        '
        'lblHoursOffset
        '
        Me.lblHoursOffset.Location = New System.Drawing.Point(10, 36)
        Me.lblHoursOffset.Name = "lblHoursOffset"
        Me.lblHoursOffset.Size = New System.Drawing.Size(168, 16)
        Me.lblHoursOffset.TabIndex = 10
        Me.lblHoursOffset.Text = "Hours Offset From UTC:"
        Me.lblHoursOffset.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblHoursOffset.Visible = False
        '
        'cmdRefresh
        '
        Me.cmdRefresh.Image = My.Resources.Resources.VertRefreshSmall
        Me.cmdRefresh.Location = New System.Drawing.Point(523, 33)
        Me.cmdRefresh.Name = "cmdRefresh"
        Me.cmdRefresh.Size = New System.Drawing.Size(29, 23)
        Me.cmdRefresh.TabIndex = 7
        Me.ToolTip1.SetToolTip(Me.cmdRefresh, "Refresh from Lookup")
        Me.cmdRefresh.Visible = False
        '
        'txtPosix
        '
        Me.txtPosix.Location = New System.Drawing.Point(183, 34)
        Me.txtPosix.Name = "txtPosix"
        Me.txtPosix.Size = New System.Drawing.Size(334, 20)
        Me.txtPosix.TabIndex = 6
        Me.txtPosix.Visible = False
        '
        'cboLookup
        '
        Me.cboLookup.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboLookup.Location = New System.Drawing.Point(183, 60)
        Me.cboLookup.MaxDropDownItems = 30
        Me.cboLookup.Name = "cboLookup"
        Me.cboLookup.Size = New System.Drawing.Size(369, 21)
        Me.cboLookup.TabIndex = 8
        Me.cboLookup.Visible = False
        '
        'lblLookup
        '
        Me.lblLookup.Location = New System.Drawing.Point(36, 62)
        Me.lblLookup.Name = "lblLookup"
        Me.lblLookup.Size = New System.Drawing.Size(143, 16)
        Me.lblLookup.TabIndex = 13
        Me.lblLookup.Text = "Lookup Zone:"
        Me.lblLookup.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblLookup.Visible = False
        '
        'lblPosix
        '
        Me.lblPosix.Location = New System.Drawing.Point(10, 36)
        Me.lblPosix.Name = "lblPosix"
        Me.lblPosix.Size = New System.Drawing.Size(168, 16)
        Me.lblPosix.TabIndex = 12
        Me.lblPosix.Text = "Time Zone POSIX:"
        Me.lblPosix.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblPosix.Visible = False
        '
        'cboBoxTimeZone
        '
        Me.cboBoxTimeZone.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboBoxTimeZone.Location = New System.Drawing.Point(183, 34)
        Me.cboBoxTimeZone.MaxDropDownItems = 20
        Me.cboBoxTimeZone.Name = "cboBoxTimeZone"
        Me.cboBoxTimeZone.Size = New System.Drawing.Size(369, 21)
        Me.cboBoxTimeZone.TabIndex = 5
        Me.cboBoxTimeZone.Visible = False
        '
        'lblBoxTimeZone
        '
        Me.lblBoxTimeZone.Location = New System.Drawing.Point(10, 36)
        Me.lblBoxTimeZone.Name = "lblBoxTimeZone"
        Me.lblBoxTimeZone.Size = New System.Drawing.Size(168, 16)
        Me.lblBoxTimeZone.TabIndex = 14
        Me.lblBoxTimeZone.Text = "Time Zone:"
        Me.lblBoxTimeZone.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblBoxTimeZone.Visible = False
        '
        'PanelRate
        '
        Me.PanelRate.Controls.Add(Me.dpNTPErrorRate)
        Me.PanelRate.Controls.Add(Me.dpNTPRate)
        Me.PanelRate.Controls.Add(Me.lblNTPRate)
        Me.PanelRate.Controls.Add(Me.lblNTPErrorRate)
        Me.PanelRate.Controls.Add(Me.dtp1)
        Me.PanelRate.Controls.Add(Me.chkNTPCorrect)
        Me.PanelRate.Controls.Add(Me.cboNTPSynchInt)
        Me.PanelRate.Location = New System.Drawing.Point(0, 115)
        Me.PanelRate.Name = "PanelRate"
        Me.PanelRate.Size = New System.Drawing.Size(558, 30)
        Me.PanelRate.TabIndex = 5
        '
        'dpNTPErrorRate
        '
        Me.dpNTPErrorRate.BackColor = System.Drawing.SystemColors.Window
        Me.dpNTPErrorRate.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.dpNTPErrorRate.Location = New System.Drawing.Point(436, 4)
        Me.dpNTPErrorRate.MinimumSize = New System.Drawing.Size(75, 22)
        Me.dpNTPErrorRate.Name = "dpNTPErrorRate"
        Me.dpNTPErrorRate.Size = New System.Drawing.Size(116, 22)
        Me.dpNTPErrorRate.TabIndex = 1
        Me.dpNTPErrorRate.Visible = False
        '
        'dpNTPRate
        '
        Me.dpNTPRate.BackColor = System.Drawing.SystemColors.Window
        Me.dpNTPRate.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.dpNTPRate.Location = New System.Drawing.Point(183, 4)
        Me.dpNTPRate.MinimumSize = New System.Drawing.Size(75, 22)
        Me.dpNTPRate.Name = "dpNTPRate"
        Me.dpNTPRate.Size = New System.Drawing.Size(116, 22)
        Me.dpNTPRate.TabIndex = 0
        Me.dpNTPRate.Visible = False
        '
        'lblNTPRate
        '
        Me.lblNTPRate.Location = New System.Drawing.Point(10, 7)
        Me.lblNTPRate.Name = "lblNTPRate"
        Me.lblNTPRate.Size = New System.Drawing.Size(168, 16)
        Me.lblNTPRate.TabIndex = 5
        Me.lblNTPRate.Text = "NTP Rate ( hh:mm:ss ):"
        Me.lblNTPRate.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblNTPRate.Visible = False
        '
        'lblNTPErrorRate
        '
        Me.lblNTPErrorRate.Location = New System.Drawing.Point(305, 7)
        Me.lblNTPErrorRate.Name = "lblNTPErrorRate"
        Me.lblNTPErrorRate.Size = New System.Drawing.Size(124, 16)
        Me.lblNTPErrorRate.TabIndex = 6
        Me.lblNTPErrorRate.Text = "NTP Error Rate:"
        Me.lblNTPErrorRate.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblNTPErrorRate.Visible = False
        '
        'dtp1
        '
        Me.dtp1.CustomFormat = "hh:mm tt"
        Me.dtp1.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtp1.Location = New System.Drawing.Point(205, 5)
        Me.dtp1.Name = "dtp1"
        Me.dtp1.ShowUpDown = True
        Me.dtp1.Size = New System.Drawing.Size(94, 20)
        Me.dtp1.TabIndex = 3
        Me.dtp1.Visible = False
        '
        'chkNTPCorrect
        '
        Me.chkNTPCorrect.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkNTPCorrect.Location = New System.Drawing.Point(9, 7)
        Me.chkNTPCorrect.Name = "chkNTPCorrect"
        Me.chkNTPCorrect.Size = New System.Drawing.Size(189, 17)
        Me.chkNTPCorrect.TabIndex = 2
        Me.chkNTPCorrect.Text = "Synchronize Time Daily:"
        Me.chkNTPCorrect.Visible = False
        '
        'cboNTPSynchInt
        '
        Me.cboNTPSynchInt.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboNTPSynchInt.Location = New System.Drawing.Point(205, 5)
        Me.cboNTPSynchInt.MaxDropDownItems = 30
        Me.cboNTPSynchInt.Name = "cboNTPSynchInt"
        Me.cboNTPSynchInt.Size = New System.Drawing.Size(347, 21)
        Me.cboNTPSynchInt.TabIndex = 4
        Me.cboNTPSynchInt.Visible = False
        '
        'txtTimeServer
        '
        Me.txtTimeServer.Location = New System.Drawing.Point(183, 31)
        Me.txtTimeServer.MaxLength = 255
        Me.txtTimeServer.Name = "txtTimeServer"
        Me.txtTimeServer.Size = New System.Drawing.Size(369, 20)
        Me.txtTimeServer.TabIndex = 1
        '
        'dgServers
        '
        Me.dgServers.AllowUserToAddRows = False
        Me.dgServers.AllowUserToDeleteRows = False
        Me.dgServers.AllowUserToResizeColumns = False
        Me.dgServers.AllowUserToResizeRows = False
        Me.dgServers.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dgServers.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgServers.ColumnHeadersVisible = False
        Me.dgServers.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colServer})
        Me.dgServers.EnableHeadersVisualStyles = False
        Me.dgServers.Location = New System.Drawing.Point(183, 31)
        Me.dgServers.MultiSelect = False
        Me.dgServers.Name = "dgServers"
        Me.dgServers.RowHeadersVisible = False
        Me.dgServers.RowHeadersWidth = 100
        Me.dgServers.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.dgServers.Size = New System.Drawing.Size(369, 79)
        Me.dgServers.TabIndex = 2
        Me.dgServers.Visible = False
        '
        'colServer
        '
        Me.colServer.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colServer.HeaderText = "NTP Servers"
        Me.colServer.MaxInputLength = 15
        Me.colServer.Name = "colServer"
        Me.colServer.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.colServer.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'PanelIC
        '
        Me.PanelIC.Controls.Add(Me.lblMsgIC)
        Me.PanelIC.Location = New System.Drawing.Point(6, 11)
        Me.PanelIC.Name = "PanelIC"
        Me.PanelIC.Size = New System.Drawing.Size(558, 256)
        Me.PanelIC.TabIndex = 2
        Me.PanelIC.Visible = False
        '
        'lblMsgIC
        '
        Me.lblMsgIC.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblMsgIC.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMsgIC.Location = New System.Drawing.Point(0, 0)
        Me.lblMsgIC.Name = "lblMsgIC"
        Me.lblMsgIC.Padding = New System.Windows.Forms.Padding(15)
        Me.lblMsgIC.Size = New System.Drawing.Size(558, 256)
        Me.lblMsgIC.TabIndex = 0
        Me.lblMsgIC.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'PanelGW
        '
        Me.PanelGW.Controls.Add(Me.PanelDSTDates)
        Me.PanelGW.Controls.Add(Me.dpRS485Interval)
        Me.PanelGW.Controls.Add(Me.lblRS485Interval)
        Me.PanelGW.Controls.Add(Me.chkRS485Enable)
        Me.PanelGW.Controls.Add(Me.dpBCDInterval)
        Me.PanelGW.Controls.Add(Me.lblBCDInterval)
        Me.PanelGW.Controls.Add(Me.chkBCDEnable)
        Me.PanelGW.Controls.Add(Me.chkDaytimeDaemon)
        Me.PanelGW.Controls.Add(Me.chkNTPDaemon)
        Me.PanelGW.Location = New System.Drawing.Point(6, 271)
        Me.PanelGW.Name = "PanelGW"
        Me.PanelGW.Size = New System.Drawing.Size(558, 322)
        Me.PanelGW.TabIndex = 3
        Me.PanelGW.Visible = False
        '
        'PanelDSTDates
        '
        Me.PanelDSTDates.Controls.Add(Me.dtpStopTime)
        Me.PanelDSTDates.Controls.Add(Me.cboStopMonth)
        Me.PanelDSTDates.Controls.Add(Me.cboStopDay)
        Me.PanelDSTDates.Controls.Add(Me.cboStopWeek)
        Me.PanelDSTDates.Controls.Add(Me.lblDSTStop)
        Me.PanelDSTDates.Controls.Add(Me.dtpStartTime)
        Me.PanelDSTDates.Controls.Add(Me.cboStartMonth)
        Me.PanelDSTDates.Controls.Add(Me.cboStartDay)
        Me.PanelDSTDates.Controls.Add(Me.cboStartWeek)
        Me.PanelDSTDates.Controls.Add(Me.lblDSTStart)
        Me.PanelDSTDates.Location = New System.Drawing.Point(0, 0)
        Me.PanelDSTDates.Name = "PanelDSTDates"
        Me.PanelDSTDates.Size = New System.Drawing.Size(558, 60)
        Me.PanelDSTDates.TabIndex = 0
        Me.PanelDSTDates.Visible = False
        '
        'dtpStopTime
        '
        Me.dtpStopTime.CustomFormat = "hh:mm tt"
        Me.dtpStopTime.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpStopTime.Location = New System.Drawing.Point(469, 33)
        Me.dtpStopTime.Name = "dtpStopTime"
        Me.dtpStopTime.ShowUpDown = True
        Me.dtpStopTime.Size = New System.Drawing.Size(83, 20)
        Me.dtpStopTime.TabIndex = 7
        '
        'cboStopMonth
        '
        Me.cboStopMonth.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboStopMonth.Location = New System.Drawing.Point(358, 33)
        Me.cboStopMonth.Name = "cboStopMonth"
        Me.cboStopMonth.Size = New System.Drawing.Size(105, 21)
        Me.cboStopMonth.TabIndex = 6
        '
        'cboStopDay
        '
        Me.cboStopDay.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboStopDay.Location = New System.Drawing.Point(247, 33)
        Me.cboStopDay.Name = "cboStopDay"
        Me.cboStopDay.Size = New System.Drawing.Size(105, 21)
        Me.cboStopDay.TabIndex = 5
        '
        'cboStopWeek
        '
        Me.cboStopWeek.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboStopWeek.Location = New System.Drawing.Point(183, 33)
        Me.cboStopWeek.Name = "cboStopWeek"
        Me.cboStopWeek.Size = New System.Drawing.Size(58, 21)
        Me.cboStopWeek.TabIndex = 4
        '
        'lblDSTStop
        '
        Me.lblDSTStop.Location = New System.Drawing.Point(43, 35)
        Me.lblDSTStop.Name = "lblDSTStop"
        Me.lblDSTStop.Size = New System.Drawing.Size(130, 16)
        Me.lblDSTStop.TabIndex = 9
        Me.lblDSTStop.Text = "DST Stop Time:"
        Me.lblDSTStop.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'dtpStartTime
        '
        Me.dtpStartTime.CustomFormat = "hh:mm tt"
        Me.dtpStartTime.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpStartTime.Location = New System.Drawing.Point(469, 8)
        Me.dtpStartTime.Name = "dtpStartTime"
        Me.dtpStartTime.ShowUpDown = True
        Me.dtpStartTime.Size = New System.Drawing.Size(83, 20)
        Me.dtpStartTime.TabIndex = 3
        '
        'cboStartMonth
        '
        Me.cboStartMonth.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboStartMonth.Location = New System.Drawing.Point(358, 8)
        Me.cboStartMonth.Name = "cboStartMonth"
        Me.cboStartMonth.Size = New System.Drawing.Size(105, 21)
        Me.cboStartMonth.TabIndex = 2
        '
        'cboStartDay
        '
        Me.cboStartDay.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboStartDay.Location = New System.Drawing.Point(247, 8)
        Me.cboStartDay.Name = "cboStartDay"
        Me.cboStartDay.Size = New System.Drawing.Size(105, 21)
        Me.cboStartDay.TabIndex = 1
        '
        'cboStartWeek
        '
        Me.cboStartWeek.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboStartWeek.Location = New System.Drawing.Point(183, 8)
        Me.cboStartWeek.Name = "cboStartWeek"
        Me.cboStartWeek.Size = New System.Drawing.Size(58, 21)
        Me.cboStartWeek.TabIndex = 0
        '
        'lblDSTStart
        '
        Me.lblDSTStart.Location = New System.Drawing.Point(43, 10)
        Me.lblDSTStart.Name = "lblDSTStart"
        Me.lblDSTStart.Size = New System.Drawing.Size(130, 16)
        Me.lblDSTStart.TabIndex = 8
        Me.lblDSTStart.Text = "DST Start Time:"
        Me.lblDSTStart.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'dpRS485Interval
        '
        Me.dpRS485Interval.BackColor = System.Drawing.SystemColors.Window
        Me.dpRS485Interval.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.dpRS485Interval.Location = New System.Drawing.Point(286, 263)
        Me.dpRS485Interval.MaxValue = 5999
        Me.dpRS485Interval.MinimumSize = New System.Drawing.Size(75, 22)
        Me.dpRS485Interval.Name = "dpRS485Interval"
        Me.dpRS485Interval.ShowHours = False
        Me.dpRS485Interval.Size = New System.Drawing.Size(133, 22)
        Me.dpRS485Interval.TabIndex = 6
        '
        'lblRS485Interval
        '
        Me.lblRS485Interval.AutoSize = True
        Me.lblRS485Interval.Location = New System.Drawing.Point(43, 268)
        Me.lblRS485Interval.Name = "lblRS485Interval"
        Me.lblRS485Interval.Size = New System.Drawing.Size(193, 13)
        Me.lblRS485Interval.TabIndex = 8
        Me.lblRS485Interval.Text = "RS485 Clock Update Interval ( mm:ss ) "
        '
        'chkRS485Enable
        '
        Me.chkRS485Enable.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkRS485Enable.Location = New System.Drawing.Point(9, 238)
        Me.chkRS485Enable.Name = "chkRS485Enable"
        Me.chkRS485Enable.Size = New System.Drawing.Size(189, 17)
        Me.chkRS485Enable.TabIndex = 5
        Me.chkRS485Enable.Text = "RS485 Digital Clock Correction"
        '
        'dpBCDInterval
        '
        Me.dpBCDInterval.BackColor = System.Drawing.SystemColors.Window
        Me.dpBCDInterval.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.dpBCDInterval.Location = New System.Drawing.Point(286, 190)
        Me.dpBCDInterval.MaxValue = 5999
        Me.dpBCDInterval.MinimumSize = New System.Drawing.Size(75, 22)
        Me.dpBCDInterval.Name = "dpBCDInterval"
        Me.dpBCDInterval.ShowHours = False
        Me.dpBCDInterval.Size = New System.Drawing.Size(133, 22)
        Me.dpBCDInterval.TabIndex = 4
        '
        'lblBCDInterval
        '
        Me.lblBCDInterval.AutoSize = True
        Me.lblBCDInterval.Location = New System.Drawing.Point(43, 195)
        Me.lblBCDInterval.Name = "lblBCDInterval"
        Me.lblBCDInterval.Size = New System.Drawing.Size(182, 13)
        Me.lblBCDInterval.TabIndex = 7
        Me.lblBCDInterval.Text = "BCD Clock Update Interval ( mm:ss ) "
        '
        'chkBCDEnable
        '
        Me.chkBCDEnable.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkBCDEnable.Location = New System.Drawing.Point(9, 165)
        Me.chkBCDEnable.Name = "chkBCDEnable"
        Me.chkBCDEnable.Size = New System.Drawing.Size(189, 17)
        Me.chkBCDEnable.TabIndex = 3
        Me.chkBCDEnable.Text = "BCD Digital Clock Correction"
        '
        'chkDaytimeDaemon
        '
        Me.chkDaytimeDaemon.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkDaytimeDaemon.Location = New System.Drawing.Point(9, 115)
        Me.chkDaytimeDaemon.Name = "chkDaytimeDaemon"
        Me.chkDaytimeDaemon.Size = New System.Drawing.Size(189, 17)
        Me.chkDaytimeDaemon.TabIndex = 2
        Me.chkDaytimeDaemon.Text = "Daytime Daemon:"
        '
        'chkNTPDaemon
        '
        Me.chkNTPDaemon.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkNTPDaemon.Location = New System.Drawing.Point(9, 90)
        Me.chkNTPDaemon.Name = "chkNTPDaemon"
        Me.chkNTPDaemon.Size = New System.Drawing.Size(189, 17)
        Me.chkNTPDaemon.TabIndex = 1
        Me.chkNTPDaemon.Text = "NTP Daemon:"
        '
        'PanelClock
        '
        Me.PanelClock.Controls.Add(Me.lvClockFormat)
        Me.PanelClock.Controls.Add(Me.cboClockColor)
        Me.PanelClock.Controls.Add(Me.lblClockColor)
        Me.PanelClock.Controls.Add(Me.cboClockStyle)
        Me.PanelClock.Controls.Add(Me.lblClockFormat)
        Me.PanelClock.Controls.Add(Me.chkFmt24Hour)
        Me.PanelClock.Location = New System.Drawing.Point(6, 271)
        Me.PanelClock.Name = "PanelClock"
        Me.PanelClock.Size = New System.Drawing.Size(558, 322)
        Me.PanelClock.TabIndex = 1
        Me.PanelClock.Visible = False
        '
        'lvClockFormat
        '
        Me.lvClockFormat.CheckBoxes = True
        Me.lvClockFormat.HideSelection = False
        Me.lvClockFormat.LargeImageList = Me.ImageList1
        Me.lvClockFormat.Location = New System.Drawing.Point(9, 66)
        Me.lvClockFormat.MultiSelect = False
        Me.lvClockFormat.Name = "lvClockFormat"
        Me.lvClockFormat.Size = New System.Drawing.Size(543, 245)
        Me.lvClockFormat.TabIndex = 3
        Me.lvClockFormat.UseCompatibleStateImageBehavior = False
        Me.lvClockFormat.Visible = False
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "ClockFormat01")
        Me.ImageList1.Images.SetKeyName(1, "ClockFormat02")
        Me.ImageList1.Images.SetKeyName(2, "ClockFormat03")
        Me.ImageList1.Images.SetKeyName(3, "ClockFormat04")
        Me.ImageList1.Images.SetKeyName(4, "ClockFormat05")
        Me.ImageList1.Images.SetKeyName(5, "ClockFormat06")
        Me.ImageList1.Images.SetKeyName(6, "ClockFormat07")
        Me.ImageList1.Images.SetKeyName(7, "ClockFormat08")
        Me.ImageList1.Images.SetKeyName(8, "ClockFormat09")
        Me.ImageList1.Images.SetKeyName(9, "ClockFormat10")
        Me.ImageList1.Images.SetKeyName(10, "ClockFormat11")
        Me.ImageList1.Images.SetKeyName(11, "ClockFormat12")
        Me.ImageList1.Images.SetKeyName(12, "ClockFormat13")
        Me.ImageList1.Images.SetKeyName(13, "ClockFormat14")
        Me.ImageList1.Images.SetKeyName(14, "ClockFormat15")
        Me.ImageList1.Images.SetKeyName(15, "ClockFormat16")
        Me.ImageList1.Images.SetKeyName(16, "ClockFormat17")
        Me.ImageList1.Images.SetKeyName(17, "ClockFormat18")
        Me.ImageList1.Images.SetKeyName(18, "ClockFormat19")
        Me.ImageList1.Images.SetKeyName(19, "ClockFormat20")
        Me.ImageList1.Images.SetKeyName(20, "ClockFormat21")
        Me.ImageList1.Images.SetKeyName(21, "ClockFormat22")
        Me.ImageList1.Images.SetKeyName(22, "ClockFormat23")
        Me.ImageList1.Images.SetKeyName(23, "ClockFormat24")
        Me.ImageList1.Images.SetKeyName(24, "ClockFormat25")
        Me.ImageList1.Images.SetKeyName(25, "ClockFormat26")
        Me.ImageList1.Images.SetKeyName(26, "ClockFormat27")
        Me.ImageList1.Images.SetKeyName(27, "ClockFormat28")
        Me.ImageList1.Images.SetKeyName(28, "ClockFormat31")
        Me.ImageList1.Images.SetKeyName(29, "ClockFormat32")
        Me.ImageList1.Images.SetKeyName(30, "ClockFormat33")
        Me.ImageList1.Images.SetKeyName(31, "ClockFormat34")
        Me.ImageList1.Images.SetKeyName(32, "ClockFormat35")
        Me.ImageList1.Images.SetKeyName(33, "ClockFormat36")
        Me.ImageList1.Images.SetKeyName(34, "ClockFormat37")
        Me.ImageList1.Images.SetKeyName(35, "ClockFormat38")
        Me.ImageList1.Images.SetKeyName(36, "ClockFormat39")
        '
        'cboClockColor
        '
        Me.cboClockColor.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboClockColor.Location = New System.Drawing.Point(183, 4)
        Me.cboClockColor.MaxDropDownItems = 30
        Me.cboClockColor.Name = "cboClockColor"
        Me.cboClockColor.Size = New System.Drawing.Size(369, 21)
        Me.cboClockColor.TabIndex = 0
        Me.cboClockColor.Visible = False
        '
        'lblClockColor
        '
        Me.lblClockColor.Location = New System.Drawing.Point(10, 6)
        Me.lblClockColor.Name = "lblClockColor"
        Me.lblClockColor.Size = New System.Drawing.Size(168, 16)
        Me.lblClockColor.TabIndex = 4
        Me.lblClockColor.Text = "Clock Display Color:"
        Me.lblClockColor.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblClockColor.Visible = False
        '
        'cboClockStyle
        '
        Me.cboClockStyle.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboClockStyle.Location = New System.Drawing.Point(183, 31)
        Me.cboClockStyle.MaxDropDownItems = 30
        Me.cboClockStyle.Name = "cboClockStyle"
        Me.cboClockStyle.Size = New System.Drawing.Size(369, 21)
        Me.cboClockStyle.TabIndex = 1
        Me.cboClockStyle.Visible = False
        '
        'lblClockFormat
        '
        Me.lblClockFormat.Location = New System.Drawing.Point(10, 33)
        Me.lblClockFormat.Name = "lblClockFormat"
        Me.lblClockFormat.Size = New System.Drawing.Size(168, 16)
        Me.lblClockFormat.TabIndex = 5
        Me.lblClockFormat.Text = "Clock Style and Format:"
        Me.lblClockFormat.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblClockFormat.Visible = False
        '
        'chkFmt24Hour
        '
        Me.chkFmt24Hour.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkFmt24Hour.Location = New System.Drawing.Point(9, 33)
        Me.chkFmt24Hour.Name = "chkFmt24Hour"
        Me.chkFmt24Hour.Size = New System.Drawing.Size(189, 17)
        Me.chkFmt24Hour.TabIndex = 2
        Me.chkFmt24Hour.Text = "Use 24 Hour Format:"
        Me.chkFmt24Hour.Visible = False
        '
        'cmdApply
        '
        Me.cmdApply.Image = My.Resources.Resources.ApplySmall
        Me.cmdApply.Location = New System.Drawing.Point(418, 8)
        Me.cmdApply.Name = "cmdApply"
        Me.cmdApply.Size = New System.Drawing.Size(78, 24)
        Me.cmdApply.TabIndex = 2
        Me.cmdApply.Text = "&Apply"
        Me.cmdApply.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdApply.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        'cmdCopy
        '
        Me.cmdCopy.Location = New System.Drawing.Point(334, 8)
        Me.cmdCopy.Name = "cmdCopy"
        Me.cmdCopy.Size = New System.Drawing.Size(78, 24)
        Me.cmdCopy.TabIndex = 1
        Me.cmdCopy.Text = "C&opy"
        '
        'cmdCancel
        '
        Me.cmdCancel.Image = My.Resources.Resources.CancelSmall
        Me.cmdCancel.Location = New System.Drawing.Point(502, 8)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(78, 24)
        Me.cmdCancel.TabIndex = 3
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdCancel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        'ToolTip1
        '
        Me.ToolTip1.AutoPopDelay = 5000
        Me.ToolTip1.InitialDelay = 200
        Me.ToolTip1.ReshowDelay = 100
        '
        'cmdDefaults
        '
        Me.cmdDefaults.Location = New System.Drawing.Point(8, 8)
        Me.cmdDefaults.Name = "cmdDefaults"
        Me.cmdDefaults.Size = New System.Drawing.Size(78, 24)
        Me.cmdDefaults.TabIndex = 0
        Me.cmdDefaults.Text = "&Defaults"
        '
        'cmdAdjust
        '
        Me.cmdAdjust.Location = New System.Drawing.Point(226, 8)
        Me.cmdAdjust.Name = "cmdAdjust"
        Me.cmdAdjust.Size = New System.Drawing.Size(96, 24)
        Me.cmdAdjust.TabIndex = 2
        Me.cmdAdjust.Text = "Adjust Time"
        Me.cmdAdjust.Visible = False
        '
        'PanelButtons
        '
        Me.PanelButtons.Controls.Add(Me.cmdCancel)
        Me.PanelButtons.Controls.Add(Me.cmdCopy)
        Me.PanelButtons.Controls.Add(Me.cmdApply)
        Me.PanelButtons.Controls.Add(Me.PanelExtraCmds)
        Me.PanelButtons.Location = New System.Drawing.Point(6, 623)
        Me.PanelButtons.Name = "PanelButtons"
        Me.PanelButtons.Size = New System.Drawing.Size(588, 38)
        Me.PanelButtons.TabIndex = 1
        '
        'PanelExtraCmds
        '
        Me.PanelExtraCmds.Controls.Add(Me.cmdDefaults)
        Me.PanelExtraCmds.Controls.Add(Me.cmdTimeZone)
        Me.PanelExtraCmds.Controls.Add(Me.cmdAdjust)
        Me.PanelExtraCmds.Location = New System.Drawing.Point(0, 0)
        Me.PanelExtraCmds.Name = "PanelExtraCmds"
        Me.PanelExtraCmds.Padding = New System.Windows.Forms.Padding(5, 5, 0, 0)
        Me.PanelExtraCmds.Size = New System.Drawing.Size(330, 38)
        Me.PanelExtraCmds.TabIndex = 0
        '
        'cmdTimeZone
        '
        Me.cmdTimeZone.Location = New System.Drawing.Point(92, 8)
        Me.cmdTimeZone.Name = "cmdTimeZone"
        Me.cmdTimeZone.Size = New System.Drawing.Size(128, 24)
        Me.cmdTimeZone.TabIndex = 1
        Me.cmdTimeZone.Text = "Set Time Zone"
        Me.cmdTimeZone.Visible = False
        '
        'frmTime
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(601, 666)
        Me.Controls.Add(Me.PanelButtons)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "frmTime"
        Me.ShowInTaskbar = False
        Me.Text = "frmTime"
        Me.GroupBox1.ResumeLayout(False)
        Me.PanelMain.ResumeLayout(False)
        Me.PanelMain.PerformLayout()
        CType(Me.pbServerWarn, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelMethod.ResumeLayout(False)
        Me.PanelMethod.PerformLayout()
        CType(Me.pbPosixWarn, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelRate.ResumeLayout(False)
        CType(Me.dgServers, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelIC.ResumeLayout(False)
        Me.PanelGW.ResumeLayout(False)
        Me.PanelGW.PerformLayout()
        Me.PanelDSTDates.ResumeLayout(False)
        Me.PanelClock.ResumeLayout(False)
        Me.PanelButtons.ResumeLayout(False)
        Me.PanelExtraCmds.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
