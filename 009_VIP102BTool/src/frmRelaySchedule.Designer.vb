<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmRelaySchedule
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
        Me.gbEntry = New System.Windows.Forms.GroupBox()
        Me.lblFormat = New System.Windows.Forms.Label()
        Me.txtComment = New System.Windows.Forms.TextBox()
        Me.cmdAdd = New System.Windows.Forms.Button()
        Me.lblComment = New System.Windows.Forms.Label()
        Me.cmdUpdate = New System.Windows.Forms.Button()
        Me.cboRelay = New System.Windows.Forms.ComboBox()
        Me.lblRelay = New System.Windows.Forms.Label()
        Me.lblDuration = New System.Windows.Forms.Label()
        Me.dtpStartTime = New System.Windows.Forms.DateTimePicker()
        Me.lblStartTime = New System.Windows.Forms.Label()
        Me.dg1 = New System.Windows.Forms.DataGridView()
        Me.chStartTime = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.chRelay = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.chDuration = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.chComment = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.chSort = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cmdDelete = New System.Windows.Forms.Button()
        Me.cmdDeleteAll = New System.Windows.Forms.Button()
        Me.chk24Hour = New System.Windows.Forms.CheckBox()
        Me.cboDeleteType = New System.Windows.Forms.ComboBox()
        Me.PanelInfo = New System.Windows.Forms.Panel()
        Me.lblNumEvents = New System.Windows.Forms.Label()
        Me.cmdEnable = New System.Windows.Forms.Button()
        Me.cmdDisable = New System.Windows.Forms.Button()
        Me.PanelControls = New System.Windows.Forms.Panel()
        Me.cmdTransfer = New System.Windows.Forms.Button()
        Me.dpDuration = New VIP102BTool.DurationPicker()
        Me.gbEntry.SuspendLayout()
        CType(Me.dg1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelInfo.SuspendLayout()
        Me.PanelControls.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbEntry
        '
        Me.gbEntry.Controls.Add(Me.lblFormat)
        Me.gbEntry.Controls.Add(Me.txtComment)
        Me.gbEntry.Controls.Add(Me.cmdAdd)
        Me.gbEntry.Controls.Add(Me.lblComment)
        Me.gbEntry.Controls.Add(Me.cmdUpdate)
        Me.gbEntry.Controls.Add(Me.cboRelay)
        Me.gbEntry.Controls.Add(Me.lblRelay)
        Me.gbEntry.Controls.Add(Me.dpDuration)
        Me.gbEntry.Controls.Add(Me.lblDuration)
        Me.gbEntry.Controls.Add(Me.dtpStartTime)
        Me.gbEntry.Controls.Add(Me.lblStartTime)
        Me.gbEntry.Location = New System.Drawing.Point(16, 16)
        Me.gbEntry.Name = "gbEntry"
        Me.gbEntry.Size = New System.Drawing.Size(592, 123)
        Me.gbEntry.TabIndex = 0
        Me.gbEntry.TabStop = False
        '
        'lblFormat
        '
        Me.lblFormat.Location = New System.Drawing.Point(98, 85)
        Me.lblFormat.Name = "lblFormat"
        Me.lblFormat.Size = New System.Drawing.Size(116, 15)
        Me.lblFormat.TabIndex = 10
        Me.lblFormat.Text = "( hh : mm : ss )"
        Me.lblFormat.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtComment
        '
        Me.txtComment.Location = New System.Drawing.Point(310, 55)
        Me.txtComment.Name = "txtComment"
        Me.txtComment.Size = New System.Drawing.Size(267, 20)
        Me.txtComment.TabIndex = 3
        '
        'cmdAdd
        '
        Me.cmdAdd.Location = New System.Drawing.Point(421, 85)
        Me.cmdAdd.Name = "cmdAdd"
        Me.cmdAdd.Size = New System.Drawing.Size(75, 23)
        Me.cmdAdd.TabIndex = 4
        Me.cmdAdd.Text = "Add"
        '
        'lblComment
        '
        Me.lblComment.AutoSize = True
        Me.lblComment.Location = New System.Drawing.Point(243, 59)
        Me.lblComment.Name = "lblComment"
        Me.lblComment.Size = New System.Drawing.Size(54, 13)
        Me.lblComment.TabIndex = 9
        Me.lblComment.Text = "Comment:"
        '
        'cmdUpdate
        '
        Me.cmdUpdate.Location = New System.Drawing.Point(502, 85)
        Me.cmdUpdate.Name = "cmdUpdate"
        Me.cmdUpdate.Size = New System.Drawing.Size(75, 23)
        Me.cmdUpdate.TabIndex = 5
        Me.cmdUpdate.Text = "Update"
        '
        'cboRelay
        '
        Me.cboRelay.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboRelay.Location = New System.Drawing.Point(310, 24)
        Me.cboRelay.Name = "cboRelay"
        Me.cboRelay.Size = New System.Drawing.Size(267, 21)
        Me.cboRelay.TabIndex = 1
        '
        'lblRelay
        '
        Me.lblRelay.AutoSize = True
        Me.lblRelay.Location = New System.Drawing.Point(243, 28)
        Me.lblRelay.Name = "lblRelay"
        Me.lblRelay.Size = New System.Drawing.Size(37, 13)
        Me.lblRelay.TabIndex = 7
        Me.lblRelay.Text = "Relay:"
        '
        'lblDuration
        '
        Me.lblDuration.AutoSize = True
        Me.lblDuration.Location = New System.Drawing.Point(18, 59)
        Me.lblDuration.Name = "lblDuration"
        Me.lblDuration.Size = New System.Drawing.Size(50, 13)
        Me.lblDuration.TabIndex = 8
        Me.lblDuration.Text = "Duration:"
        '
        'dtpStartTime
        '
        Me.dtpStartTime.CustomFormat = "hh:mm:ss tt"
        Me.dtpStartTime.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpStartTime.Location = New System.Drawing.Point(98, 24)
        Me.dtpStartTime.Name = "dtpStartTime"
        Me.dtpStartTime.ShowUpDown = True
        Me.dtpStartTime.Size = New System.Drawing.Size(116, 20)
        Me.dtpStartTime.TabIndex = 0
        '
        'lblStartTime
        '
        Me.lblStartTime.AutoSize = True
        Me.lblStartTime.Location = New System.Drawing.Point(18, 28)
        Me.lblStartTime.Name = "lblStartTime"
        Me.lblStartTime.Size = New System.Drawing.Size(58, 13)
        Me.lblStartTime.TabIndex = 6
        Me.lblStartTime.Text = "Start Time:"
        '
        'dg1
        '
        Me.dg1.AllowUserToAddRows = False
        Me.dg1.AllowUserToDeleteRows = False
        Me.dg1.AllowUserToResizeRows = False
        Me.dg1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dg1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.chStartTime, Me.chRelay, Me.chDuration, Me.chComment, Me.chSort})
        Me.dg1.Location = New System.Drawing.Point(16, 175)
        Me.dg1.Name = "dg1"
        Me.dg1.RowHeadersVisible = False
        Me.dg1.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dg1.Size = New System.Drawing.Size(592, 352)
        Me.dg1.TabIndex = 2
        '
        'chStartTime
        '
        Me.chStartTime.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.chStartTime.FillWeight = 60.0!
        Me.chStartTime.HeaderText = "Start Time"
        Me.chStartTime.Name = "chStartTime"
        Me.chStartTime.ReadOnly = True
        Me.chStartTime.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'chRelay
        '
        Me.chRelay.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.chRelay.FillWeight = 40.0!
        Me.chRelay.HeaderText = "Relay"
        Me.chRelay.Name = "chRelay"
        Me.chRelay.ReadOnly = True
        Me.chRelay.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'chDuration
        '
        Me.chDuration.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.chDuration.FillWeight = 60.0!
        Me.chDuration.HeaderText = "Duration"
        Me.chDuration.Name = "chDuration"
        Me.chDuration.ReadOnly = True
        Me.chDuration.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'chComment
        '
        Me.chComment.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.chComment.FillWeight = 170.0!
        Me.chComment.HeaderText = "Comment"
        Me.chComment.Name = "chComment"
        Me.chComment.ReadOnly = True
        Me.chComment.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'chSort
        '
        Me.chSort.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.chSort.HeaderText = "Sort"
        Me.chSort.Name = "chSort"
        Me.chSort.ReadOnly = True
        Me.chSort.Visible = False
        '
        'cmdDelete
        '
        Me.cmdDelete.Location = New System.Drawing.Point(85, 4)
        Me.cmdDelete.Name = "cmdDelete"
        Me.cmdDelete.Size = New System.Drawing.Size(75, 23)
        Me.cmdDelete.TabIndex = 1
        Me.cmdDelete.Text = "Delete"
        '
        'cmdDeleteAll
        '
        Me.cmdDeleteAll.Location = New System.Drawing.Point(4, 4)
        Me.cmdDeleteAll.Name = "cmdDeleteAll"
        Me.cmdDeleteAll.Size = New System.Drawing.Size(75, 23)
        Me.cmdDeleteAll.TabIndex = 0
        Me.cmdDeleteAll.Text = "Delete All"
        '
        'chk24Hour
        '
        Me.chk24Hour.AutoSize = True
        Me.chk24Hour.Location = New System.Drawing.Point(4, 7)
        Me.chk24Hour.Name = "chk24Hour"
        Me.chk24Hour.Size = New System.Drawing.Size(129, 17)
        Me.chk24Hour.TabIndex = 0
        Me.chk24Hour.Text = "Show 24-Hour Format"
        '
        'cboDeleteType
        '
        Me.cboDeleteType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDeleteType.FormattingEnabled = True
        Me.cboDeleteType.Location = New System.Drawing.Point(166, 5)
        Me.cboDeleteType.Name = "cboDeleteType"
        Me.cboDeleteType.Size = New System.Drawing.Size(118, 21)
        Me.cboDeleteType.TabIndex = 2
        '
        'PanelInfo
        '
        Me.PanelInfo.Controls.Add(Me.lblNumEvents)
        Me.PanelInfo.Controls.Add(Me.chk24Hour)
        Me.PanelInfo.Location = New System.Drawing.Point(12, 142)
        Me.PanelInfo.Name = "PanelInfo"
        Me.PanelInfo.Size = New System.Drawing.Size(601, 30)
        Me.PanelInfo.TabIndex = 1
        '
        'lblNumEvents
        '
        Me.lblNumEvents.Location = New System.Drawing.Point(456, 5)
        Me.lblNumEvents.Name = "lblNumEvents"
        Me.lblNumEvents.Size = New System.Drawing.Size(137, 20)
        Me.lblNumEvents.TabIndex = 1
        Me.lblNumEvents.Text = "0 Events, 100 Max"
        Me.lblNumEvents.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cmdEnable
        '
        Me.cmdEnable.Location = New System.Drawing.Point(307, 4)
        Me.cmdEnable.Name = "cmdEnable"
        Me.cmdEnable.Size = New System.Drawing.Size(88, 23)
        Me.cmdEnable.TabIndex = 3
        Me.cmdEnable.Text = "Enable All"
        '
        'cmdDisable
        '
        Me.cmdDisable.Location = New System.Drawing.Point(401, 4)
        Me.cmdDisable.Name = "cmdDisable"
        Me.cmdDisable.Size = New System.Drawing.Size(88, 23)
        Me.cmdDisable.TabIndex = 4
        Me.cmdDisable.Text = "Disable All"
        '
        'PanelControls
        '
        Me.PanelControls.Controls.Add(Me.cmdTransfer)
        Me.PanelControls.Controls.Add(Me.cmdDisable)
        Me.PanelControls.Controls.Add(Me.cboDeleteType)
        Me.PanelControls.Controls.Add(Me.cmdEnable)
        Me.PanelControls.Controls.Add(Me.cmdDeleteAll)
        Me.PanelControls.Controls.Add(Me.cmdDelete)
        Me.PanelControls.Location = New System.Drawing.Point(12, 533)
        Me.PanelControls.Name = "PanelControls"
        Me.PanelControls.Size = New System.Drawing.Size(601, 32)
        Me.PanelControls.TabIndex = 3
        '
        'cmdTransfer
        '
        Me.cmdTransfer.Location = New System.Drawing.Point(495, 4)
        Me.cmdTransfer.Name = "cmdTransfer"
        Me.cmdTransfer.Size = New System.Drawing.Size(101, 23)
        Me.cmdTransfer.TabIndex = 5
        Me.cmdTransfer.Text = "Copy / Move"
        '
        'dpDuration
        '
        Me.dpDuration.BackColor = System.Drawing.SystemColors.Window
        Me.dpDuration.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.dpDuration.Location = New System.Drawing.Point(98, 54)
        Me.dpDuration.MinimumSize = New System.Drawing.Size(75, 22)
        Me.dpDuration.Name = "dpDuration"
        Me.dpDuration.Size = New System.Drawing.Size(116, 22)
        Me.dpDuration.TabIndex = 2
        '
        'frmRelaySchedule
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(625, 572)
        Me.Controls.Add(Me.dg1)
        Me.Controls.Add(Me.gbEntry)
        Me.Controls.Add(Me.PanelInfo)
        Me.Controls.Add(Me.PanelControls)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "frmRelaySchedule"
        Me.ShowInTaskbar = False
        Me.Text = "frmRelaySchedule"
        Me.gbEntry.ResumeLayout(False)
        Me.gbEntry.PerformLayout()
        CType(Me.dg1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelInfo.ResumeLayout(False)
        Me.PanelInfo.PerformLayout()
        Me.PanelControls.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gbEntry As System.Windows.Forms.GroupBox
    Friend WithEvents lblStartTime As System.Windows.Forms.Label
    Friend WithEvents dtpStartTime As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblDuration As System.Windows.Forms.Label
    Friend WithEvents dpDuration As DurationPicker
    Friend WithEvents txtComment As System.Windows.Forms.TextBox
    Friend WithEvents lblComment As System.Windows.Forms.Label
    Friend WithEvents cboRelay As System.Windows.Forms.ComboBox
    Friend WithEvents lblRelay As System.Windows.Forms.Label
    Friend WithEvents cmdAdd As System.Windows.Forms.Button
    Friend WithEvents cmdUpdate As System.Windows.Forms.Button
    Friend WithEvents dg1 As System.Windows.Forms.DataGridView
    Friend WithEvents cmdDelete As System.Windows.Forms.Button
    Friend WithEvents cmdDeleteAll As System.Windows.Forms.Button
    Friend WithEvents chk24Hour As System.Windows.Forms.CheckBox
    Friend WithEvents cboDeleteType As System.Windows.Forms.ComboBox
    Friend WithEvents lblFormat As System.Windows.Forms.Label
    Friend WithEvents PanelInfo As System.Windows.Forms.Panel
    Friend WithEvents cmdDisable As System.Windows.Forms.Button
    Friend WithEvents cmdEnable As System.Windows.Forms.Button
    Friend WithEvents PanelControls As System.Windows.Forms.Panel
    Friend WithEvents lblNumEvents As System.Windows.Forms.Label
    Friend WithEvents chStartTime As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents chRelay As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents chDuration As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents chComment As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents chSort As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents cmdTransfer As System.Windows.Forms.Button
End Class
