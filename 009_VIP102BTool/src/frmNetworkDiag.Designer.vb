<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmNetworkDiag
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
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.dg1 = New System.Windows.Forms.DataGridView()
        Me.colKey = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colCheck = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.colLoaded = New System.Windows.Forms.DataGridViewImageColumn()
        Me.colBroadcast = New System.Windows.Forms.DataGridViewImageColumn()
        Me.colMulticast = New System.Windows.Forms.DataGridViewImageColumn()
        Me.colDropped = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colSettings = New System.Windows.Forms.DataGridViewLinkColumn()
        Me.colMacNum = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colIPAddr = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colDevType = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TimerSend = New System.Windows.Forms.Timer(Me.components)
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.TSSToolLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.TSSNumItems = New System.Windows.Forms.ToolStripStatusLabel()
        Me.TimerCheck = New System.Windows.Forms.Timer(Me.components)
        Me.TimerOff = New System.Windows.Forms.Timer(Me.components)
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.tsbRestart = New System.Windows.Forms.ToolStripButton()
        Me.cboMonitor = New System.Windows.Forms.ToolStripComboBox()
        Me.tsbPause = New System.Windows.Forms.ToolStripButton()
        Me.tsSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbSelectAll = New System.Windows.Forms.ToolStripButton()
        Me.tsbClearAll = New System.Windows.Forms.ToolStripButton()
        Me.tsbSettings = New System.Windows.Forms.ToolStripButton()
        Me.tsbAdd = New System.Windows.Forms.ToolStripButton()
        Me.tsbAddDefaults = New System.Windows.Forms.ToolStripButton()
        Me.tsSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbResetDropped = New System.Windows.Forms.ToolStripButton()
        Me.ToolStrip2 = New System.Windows.Forms.ToolStrip()
        Me.lblName = New System.Windows.Forms.ToolStripLabel()
        Me.txtName = New System.Windows.Forms.ToolStripTextBox()
        Me.lblIPAddr = New System.Windows.Forms.ToolStripLabel()
        Me.txtIPAddr = New System.Windows.Forms.ToolStripTextBox()
        Me.lblDevType = New System.Windows.Forms.ToolStripLabel()
        Me.cboDevType = New System.Windows.Forms.ToolStripComboBox()
        Me.tsbActive = New System.Windows.Forms.ToolStripButton()
        Me.cmdApplyFilters = New System.Windows.Forms.ToolStripButton()
        Me.cmdClearFilters = New System.Windows.Forms.ToolStripButton()
        Me.tsSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.lblNumVisible = New System.Windows.Forms.ToolStripLabel()
        Me.TimerSort = New System.Windows.Forms.Timer(Me.components)
        CType(Me.dg1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.StatusStrip1.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.ToolStrip2.SuspendLayout()
        Me.SuspendLayout()
        '
        'dg1
        '
        Me.dg1.AllowUserToAddRows = False
        Me.dg1.AllowUserToDeleteRows = False
        Me.dg1.AllowUserToResizeRows = False
        Me.dg1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dg1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dg1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colKey, Me.colCheck, Me.colLoaded, Me.colBroadcast, Me.colMulticast, Me.colDropped, Me.colSettings, Me.colMacNum, Me.colName, Me.colIPAddr, Me.colDevType})
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dg1.DefaultCellStyle = DataGridViewCellStyle1
        Me.dg1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dg1.Location = New System.Drawing.Point(0, 62)
        Me.dg1.MultiSelect = False
        Me.dg1.Name = "dg1"
        Me.dg1.RowHeadersVisible = False
        Me.dg1.Size = New System.Drawing.Size(934, 487)
        Me.dg1.TabIndex = 2
        '
        'colKey
        '
        Me.colKey.HeaderText = "Key"
        Me.colKey.Name = "colKey"
        Me.colKey.ReadOnly = True
        Me.colKey.Visible = False
        '
        'colCheck
        '
        Me.colCheck.HeaderText = ""
        Me.colCheck.Name = "colCheck"
        Me.colCheck.Width = 40
        '
        'colLoaded
        '
        Me.colLoaded.HeaderText = "Loaded"
        Me.colLoaded.Name = "colLoaded"
        Me.colLoaded.ReadOnly = True
        Me.colLoaded.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.colLoaded.Width = 65
        '
        'colBroadcast
        '
        Me.colBroadcast.HeaderText = "Broadcast"
        Me.colBroadcast.Name = "colBroadcast"
        Me.colBroadcast.ReadOnly = True
        Me.colBroadcast.Width = 65
        '
        'colMulticast
        '
        Me.colMulticast.HeaderText = "Multicast"
        Me.colMulticast.Name = "colMulticast"
        Me.colMulticast.ReadOnly = True
        Me.colMulticast.Width = 65
        '
        'colDropped
        '
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle2.NullValue = "0"
        Me.colDropped.DefaultCellStyle = DataGridViewCellStyle2
        Me.colDropped.HeaderText = "Dropped"
        Me.colDropped.Name = "colDropped"
        Me.colDropped.ReadOnly = True
        Me.colDropped.Width = 60
        '
        'colSettings
        '
        Me.colSettings.ActiveLinkColor = System.Drawing.Color.RoyalBlue
        Me.colSettings.HeaderText = "Settings"
        Me.colSettings.LinkColor = System.Drawing.Color.RoyalBlue
        Me.colSettings.Name = "colSettings"
        Me.colSettings.ReadOnly = True
        Me.colSettings.Text = "Details"
        Me.colSettings.TrackVisitedState = False
        Me.colSettings.UseColumnTextForLinkValue = True
        Me.colSettings.VisitedLinkColor = System.Drawing.Color.RoyalBlue
        Me.colSettings.Width = 60
        '
        'colMacNum
        '
        Me.colMacNum.HeaderText = "MAC Address"
        Me.colMacNum.Name = "colMacNum"
        Me.colMacNum.ReadOnly = True
        Me.colMacNum.Width = 120
        '
        'colName
        '
        Me.colName.HeaderText = "Name"
        Me.colName.Name = "colName"
        Me.colName.ReadOnly = True
        Me.colName.Width = 200
        '
        'colIPAddr
        '
        Me.colIPAddr.HeaderText = "IP Address"
        Me.colIPAddr.Name = "colIPAddr"
        Me.colIPAddr.ReadOnly = True
        Me.colIPAddr.Width = 110
        '
        'colDevType
        '
        Me.colDevType.HeaderText = "Type"
        Me.colDevType.Name = "colDevType"
        Me.colDevType.ReadOnly = True
        Me.colDevType.Width = 148
        '
        'TimerSend
        '
        Me.TimerSend.Interval = 10000
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TSSToolLabel, Me.TSSNumItems})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 549)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(934, 22)
        Me.StatusStrip1.TabIndex = 3
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'TSSToolLabel
        '
        Me.TSSToolLabel.Image = My.Resources.Resources.BallGraySmall
        Me.TSSToolLabel.Name = "TSSToolLabel"
        Me.TSSToolLabel.Size = New System.Drawing.Size(87, 17)
        Me.TSSToolLabel.Text = "Tool Beacon"
        '
        'TSSNumItems
        '
        Me.TSSNumItems.Name = "TSSNumItems"
        Me.TSSNumItems.Size = New System.Drawing.Size(832, 17)
        Me.TSSNumItems.Spring = True
        Me.TSSNumItems.Text = "0 Devices Detected"
        Me.TSSNumItems.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TimerCheck
        '
        Me.TimerCheck.Interval = 4000
        '
        'TimerOff
        '
        Me.TimerOff.Interval = 750
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbRestart, Me.cboMonitor, Me.tsbPause, Me.tsSeparator1, Me.tsbSelectAll, Me.tsbClearAll, Me.tsbSettings, Me.tsbAdd, Me.tsbAddDefaults, Me.tsSeparator2, Me.tsbResetDropped})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(934, 31)
        Me.ToolStrip1.TabIndex = 1
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'tsbRestart
        '
        Me.tsbRestart.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbRestart.Image = My.Resources.Resources.RefreshSmall
        Me.tsbRestart.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbRestart.Name = "tsbRestart"
        Me.tsbRestart.Padding = New System.Windows.Forms.Padding(4)
        Me.tsbRestart.Size = New System.Drawing.Size(28, 28)
        Me.tsbRestart.Text = "Restart"
        '
        'cboMonitor
        '
        Me.cboMonitor.AutoSize = False
        Me.cboMonitor.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboMonitor.Name = "cboMonitor"
        Me.cboMonitor.Padding = New System.Windows.Forms.Padding(4)
        Me.cboMonitor.Size = New System.Drawing.Size(100, 23)
        '
        'tsbPause
        '
        Me.tsbPause.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbPause.Image = My.Resources.Resources.PauseSmall
        Me.tsbPause.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbPause.Name = "tsbPause"
        Me.tsbPause.Padding = New System.Windows.Forms.Padding(4)
        Me.tsbPause.Size = New System.Drawing.Size(28, 28)
        Me.tsbPause.Text = "Pause"
        '
        'tsSeparator1
        '
        Me.tsSeparator1.Name = "tsSeparator1"
        Me.tsSeparator1.Padding = New System.Windows.Forms.Padding(4)
        Me.tsSeparator1.Size = New System.Drawing.Size(6, 31)
        '
        'tsbSelectAll
        '
        Me.tsbSelectAll.Image = My.Resources.Resources.CheckBoxSmall
        Me.tsbSelectAll.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbSelectAll.Name = "tsbSelectAll"
        Me.tsbSelectAll.Padding = New System.Windows.Forms.Padding(4)
        Me.tsbSelectAll.Size = New System.Drawing.Size(83, 28)
        Me.tsbSelectAll.Text = "Select All"
        '
        'tsbClearAll
        '
        Me.tsbClearAll.Image = My.Resources.Resources.CheckBoxEmptySmall
        Me.tsbClearAll.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbClearAll.Name = "tsbClearAll"
        Me.tsbClearAll.Padding = New System.Windows.Forms.Padding(4)
        Me.tsbClearAll.Size = New System.Drawing.Size(79, 28)
        Me.tsbClearAll.Text = "Clear All"
        '
        'tsbSettings
        '
        Me.tsbSettings.Image = My.Resources.Resources.GearSmall
        Me.tsbSettings.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbSettings.Name = "tsbSettings"
        Me.tsbSettings.Padding = New System.Windows.Forms.Padding(4)
        Me.tsbSettings.Size = New System.Drawing.Size(77, 28)
        Me.tsbSettings.Text = "Settings"
        '
        'tsbAdd
        '
        Me.tsbAdd.Image = My.Resources.Resources.GreenPlusSmall
        Me.tsbAdd.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbAdd.Name = "tsbAdd"
        Me.tsbAdd.Padding = New System.Windows.Forms.Padding(4)
        Me.tsbAdd.Size = New System.Drawing.Size(113, 28)
        Me.tsbAdd.Text = "Add To System"
        '
        'tsbAddDefaults
        '
        Me.tsbAddDefaults.Image = My.Resources.Resources.AddFileSmall
        Me.tsbAddDefaults.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbAddDefaults.Name = "tsbAddDefaults"
        Me.tsbAddDefaults.Padding = New System.Windows.Forms.Padding(4)
        Me.tsbAddDefaults.Size = New System.Drawing.Size(136, 28)
        Me.tsbAddDefaults.Text = "Add Using Defaults"
        '
        'tsSeparator2
        '
        Me.tsSeparator2.Name = "tsSeparator2"
        Me.tsSeparator2.Padding = New System.Windows.Forms.Padding(4)
        Me.tsSeparator2.Size = New System.Drawing.Size(6, 31)
        '
        'tsbResetDropped
        '
        Me.tsbResetDropped.Image = My.Resources.Resources.UndoSmall
        Me.tsbResetDropped.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbResetDropped.Name = "tsbResetDropped"
        Me.tsbResetDropped.Padding = New System.Windows.Forms.Padding(4)
        Me.tsbResetDropped.Size = New System.Drawing.Size(153, 28)
        Me.tsbResetDropped.Text = "Reset Dropped Counts"
        Me.tsbResetDropped.ToolTipText = "Reset Dropped Counts"
        '
        'ToolStrip2
        '
        Me.ToolStrip2.BackColor = System.Drawing.SystemColors.ControlLight
        Me.ToolStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lblName, Me.txtName, Me.lblIPAddr, Me.txtIPAddr, Me.lblDevType, Me.cboDevType, Me.tsbActive, Me.cmdApplyFilters, Me.cmdClearFilters, Me.tsSeparator3, Me.lblNumVisible})
        Me.ToolStrip2.Location = New System.Drawing.Point(0, 31)
        Me.ToolStrip2.Name = "ToolStrip2"
        Me.ToolStrip2.Size = New System.Drawing.Size(934, 31)
        Me.ToolStrip2.TabIndex = 0
        Me.ToolStrip2.Text = "ToolStrip2"
        '
        'lblName
        '
        Me.lblName.Name = "lblName"
        Me.lblName.Size = New System.Drawing.Size(45, 28)
        Me.lblName.Text = "Name :"
        '
        'txtName
        '
        Me.txtName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtName.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.txtName.Margin = New System.Windows.Forms.Padding(4)
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(130, 23)
        '
        'lblIPAddr
        '
        Me.lblIPAddr.Name = "lblIPAddr"
        Me.lblIPAddr.Size = New System.Drawing.Size(23, 28)
        Me.lblIPAddr.Text = "IP :"
        '
        'txtIPAddr
        '
        Me.txtIPAddr.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtIPAddr.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.txtIPAddr.Margin = New System.Windows.Forms.Padding(4)
        Me.txtIPAddr.MaxLength = 15
        Me.txtIPAddr.Name = "txtIPAddr"
        Me.txtIPAddr.Size = New System.Drawing.Size(110, 23)
        '
        'lblDevType
        '
        Me.lblDevType.Name = "lblDevType"
        Me.lblDevType.Size = New System.Drawing.Size(34, 28)
        Me.lblDevType.Text = "Type:"
        '
        'cboDevType
        '
        Me.cboDevType.AutoSize = False
        Me.cboDevType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDevType.Margin = New System.Windows.Forms.Padding(4)
        Me.cboDevType.Name = "cboDevType"
        Me.cboDevType.Size = New System.Drawing.Size(180, 23)
        '
        'tsbActive
        '
        Me.tsbActive.Image = My.Resources.Resources.CheckBoxEmptySmall
        Me.tsbActive.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbActive.Name = "tsbActive"
        Me.tsbActive.Padding = New System.Windows.Forms.Padding(4)
        Me.tsbActive.Size = New System.Drawing.Size(121, 28)
        Me.tsbActive.Text = "Active Networks"
        '
        'cmdApplyFilters
        '
        Me.cmdApplyFilters.Image = My.Resources.Resources.EditAppSmall
        Me.cmdApplyFilters.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdApplyFilters.Name = "cmdApplyFilters"
        Me.cmdApplyFilters.Padding = New System.Windows.Forms.Padding(4)
        Me.cmdApplyFilters.Size = New System.Drawing.Size(66, 28)
        Me.cmdApplyFilters.Text = "Apply"
        '
        'cmdClearFilters
        '
        Me.cmdClearFilters.Image = My.Resources.Resources.BlackXSmall
        Me.cmdClearFilters.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdClearFilters.Name = "cmdClearFilters"
        Me.cmdClearFilters.Padding = New System.Windows.Forms.Padding(4)
        Me.cmdClearFilters.Size = New System.Drawing.Size(62, 28)
        Me.cmdClearFilters.Text = "Clear"
        '
        'tsSeparator3
        '
        Me.tsSeparator3.Name = "tsSeparator3"
        Me.tsSeparator3.Size = New System.Drawing.Size(6, 31)
        Me.tsSeparator3.Visible = False
        '
        'lblNumVisible
        '
        Me.lblNumVisible.Name = "lblNumVisible"
        Me.lblNumVisible.Size = New System.Drawing.Size(73, 28)
        Me.lblNumVisible.Text = "0 of 0 Visible"
        Me.lblNumVisible.Visible = False
        '
        'TimerSort
        '
        Me.TimerSort.Interval = 2000
        '
        'frmNetworkDiag
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(934, 571)
        Me.Controls.Add(Me.dg1)
        Me.Controls.Add(Me.ToolStrip2)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Name = "frmNetworkDiag"
        Me.Text = "Network Diagnostics"
        CType(Me.dg1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ToolStrip2.ResumeLayout(False)
        Me.ToolStrip2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents dg1 As System.Windows.Forms.DataGridView
    Friend WithEvents TimerSend As System.Windows.Forms.Timer
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents TSSToolLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents TimerCheck As System.Windows.Forms.Timer
    Friend WithEvents TSSNumItems As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents TimerOff As System.Windows.Forms.Timer
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents tsbSelectAll As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbClearAll As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbAdd As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbSettings As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbAddDefaults As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsbRestart As System.Windows.Forms.ToolStripButton
    Friend WithEvents cboMonitor As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents tsSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsbResetDropped As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbPause As System.Windows.Forms.ToolStripButton
    Friend WithEvents colKey As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colCheck As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents colLoaded As System.Windows.Forms.DataGridViewImageColumn
    Friend WithEvents colBroadcast As System.Windows.Forms.DataGridViewImageColumn
    Friend WithEvents colMulticast As System.Windows.Forms.DataGridViewImageColumn
    Friend WithEvents colDropped As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colSettings As System.Windows.Forms.DataGridViewLinkColumn
    Friend WithEvents colMacNum As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colIPAddr As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colDevType As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ToolStrip2 As System.Windows.Forms.ToolStrip
    Friend WithEvents lblName As System.Windows.Forms.ToolStripLabel
    Friend WithEvents txtName As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents lblIPAddr As System.Windows.Forms.ToolStripLabel
    Friend WithEvents txtIPAddr As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents cmdApplyFilters As System.Windows.Forms.ToolStripButton
    Friend WithEvents cmdClearFilters As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lblNumVisible As System.Windows.Forms.ToolStripLabel
    Friend WithEvents tsbActive As System.Windows.Forms.ToolStripButton
    Friend WithEvents lblDevType As System.Windows.Forms.ToolStripLabel
    Friend WithEvents cboDevType As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents TimerSort As System.Windows.Forms.Timer
End Class
