<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSecureAdjust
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
        Me.cmdNone = New System.Windows.Forms.Button()
        Me.cmdAll = New System.Windows.Forms.Button()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.dg1 = New System.Windows.Forms.DataGridView()
        Me.colCheck = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.colStatus = New System.Windows.Forms.DataGridViewImageColumn()
        Me.colName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colMac = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colIP = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colType = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colResult = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.lblMsg = New System.Windows.Forms.Label()
        Me.cmdLock = New System.Windows.Forms.Button()
        Me.cmdUnlock = New System.Windows.Forms.Button()
        Me.chkHideSecure = New System.Windows.Forms.CheckBox()
        Me.chkHideFixed = New System.Windows.Forms.CheckBox()
        Me.cmdValidate = New System.Windows.Forms.Button()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.StatusLabelMsg = New System.Windows.Forms.ToolStripStatusLabel()
        Me.cmdCancel = New System.Windows.Forms.ToolStripDropDownButton()
        Me.cmdRefresh = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdSettings = New System.Windows.Forms.Button()
        Me.lblNumHidden = New System.Windows.Forms.Label()
        CType(Me.dg1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdNone
        '
        Me.cmdNone.Location = New System.Drawing.Point(94, 452)
        Me.cmdNone.Name = "cmdNone"
        Me.cmdNone.Size = New System.Drawing.Size(75, 28)
        Me.cmdNone.TabIndex = 5
        Me.cmdNone.Text = "None"
        '
        'cmdAll
        '
        Me.cmdAll.Location = New System.Drawing.Point(13, 452)
        Me.cmdAll.Name = "cmdAll"
        Me.cmdAll.Size = New System.Drawing.Size(75, 28)
        Me.cmdAll.TabIndex = 4
        Me.cmdAll.Text = "All"
        '
        'cmdClose
        '
        Me.cmdClose.Location = New System.Drawing.Point(716, 452)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(75, 28)
        Me.cmdClose.TabIndex = 10
        Me.cmdClose.Text = "Close"
        '
        'dg1
        '
        Me.dg1.AllowUserToAddRows = False
        Me.dg1.AllowUserToDeleteRows = False
        Me.dg1.AllowUserToResizeRows = False
        Me.dg1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dg1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colCheck, Me.colStatus, Me.colName, Me.colMac, Me.colIP, Me.colType, Me.colResult})
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dg1.DefaultCellStyle = DataGridViewCellStyle1
        Me.dg1.Location = New System.Drawing.Point(13, 117)
        Me.dg1.MultiSelect = False
        Me.dg1.Name = "dg1"
        Me.dg1.RowHeadersVisible = False
        Me.dg1.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.dg1.Size = New System.Drawing.Size(778, 325)
        Me.dg1.TabIndex = 0
        '
        'colCheck
        '
        Me.colCheck.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colCheck.FillWeight = 30.0!
        Me.colCheck.HeaderText = ""
        Me.colCheck.Name = "colCheck"
        Me.colCheck.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        '
        'colStatus
        '
        Me.colStatus.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colStatus.FillWeight = 50.0!
        Me.colStatus.HeaderText = "Status"
        Me.colStatus.Name = "colStatus"
        Me.colStatus.ReadOnly = True
        Me.colStatus.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.colStatus.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        '
        'colName
        '
        Me.colName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colName.FillWeight = 150.0!
        Me.colName.HeaderText = "Name"
        Me.colName.Name = "colName"
        Me.colName.ReadOnly = True
        '
        'colMac
        '
        Me.colMac.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colMac.FillWeight = 120.0!
        Me.colMac.HeaderText = "MAC Address"
        Me.colMac.Name = "colMac"
        Me.colMac.ReadOnly = True
        '
        'colIP
        '
        Me.colIP.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colIP.HeaderText = "IP Address"
        Me.colIP.Name = "colIP"
        Me.colIP.ReadOnly = True
        '
        'colType
        '
        Me.colType.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colType.FillWeight = 140.0!
        Me.colType.HeaderText = "Type"
        Me.colType.Name = "colType"
        Me.colType.ReadOnly = True
        '
        'colResult
        '
        Me.colResult.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colResult.FillWeight = 150.0!
        Me.colResult.HeaderText = "Result"
        Me.colResult.Name = "colResult"
        Me.colResult.ReadOnly = True
        '
        'lblMsg
        '
        Me.lblMsg.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblMsg.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMsg.Location = New System.Drawing.Point(13, 13)
        Me.lblMsg.Name = "lblMsg"
        Me.lblMsg.Padding = New System.Windows.Forms.Padding(20, 0, 20, 0)
        Me.lblMsg.Size = New System.Drawing.Size(778, 70)
        Me.lblMsg.TabIndex = 12
        Me.lblMsg.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmdLock
        '
        Me.cmdLock.Image = My.Resources.Resources.ShieldGreenSmall
        Me.cmdLock.Location = New System.Drawing.Point(187, 452)
        Me.cmdLock.Name = "cmdLock"
        Me.cmdLock.Size = New System.Drawing.Size(148, 28)
        Me.cmdLock.TabIndex = 6
        Me.cmdLock.Text = "Secure Devices"
        Me.cmdLock.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdLock.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        'cmdUnlock
        '
        Me.cmdUnlock.Image = My.Resources.Resources.ShieldRedSmall
        Me.cmdUnlock.Location = New System.Drawing.Point(341, 452)
        Me.cmdUnlock.Name = "cmdUnlock"
        Me.cmdUnlock.Size = New System.Drawing.Size(148, 28)
        Me.cmdUnlock.TabIndex = 7
        Me.cmdUnlock.Text = "Unsecure Devices"
        Me.cmdUnlock.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdUnlock.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        'chkHideSecure
        '
        Me.chkHideSecure.AutoSize = True
        Me.chkHideSecure.Location = New System.Drawing.Point(13, 92)
        Me.chkHideSecure.Name = "chkHideSecure"
        Me.chkHideSecure.Size = New System.Drawing.Size(127, 17)
        Me.chkHideSecure.TabIndex = 1
        Me.chkHideSecure.Text = "Hide Secure Devices"
        '
        'chkHideFixed
        '
        Me.chkHideFixed.AutoSize = True
        Me.chkHideFixed.Location = New System.Drawing.Point(187, 92)
        Me.chkHideFixed.Name = "chkHideFixed"
        Me.chkHideFixed.Size = New System.Drawing.Size(163, 17)
        Me.chkHideFixed.TabIndex = 2
        Me.chkHideFixed.Text = "Hide Unchangeable Devices"
        '
        'cmdValidate
        '
        Me.cmdValidate.Location = New System.Drawing.Point(506, 452)
        Me.cmdValidate.Name = "cmdValidate"
        Me.cmdValidate.Size = New System.Drawing.Size(148, 28)
        Me.cmdValidate.TabIndex = 8
        Me.cmdValidate.Text = "Perform Validation"
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StatusLabelMsg, Me.cmdCancel})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 494)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(804, 22)
        Me.StatusStrip1.SizingGrip = False
        Me.StatusStrip1.TabIndex = 11
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'StatusLabelMsg
        '
        Me.StatusLabelMsg.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StatusLabelMsg.Name = "StatusLabelMsg"
        Me.StatusLabelMsg.Padding = New System.Windows.Forms.Padding(4)
        Me.StatusLabelMsg.Size = New System.Drawing.Size(718, 17)
        Me.StatusLabelMsg.Spring = True
        Me.StatusLabelMsg.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmdCancel
        '
        Me.cmdCancel.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.cmdCancel.Image = My.Resources.Resources.CancelSmall
        Me.cmdCancel.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdCancel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.ShowDropDownArrow = False
        Me.cmdCancel.Size = New System.Drawing.Size(63, 22)
        Me.cmdCancel.Text = "Cancel"
        '
        'cmdRefresh
        '
        Me.cmdRefresh.Image = My.Resources.Resources.VertRefreshSmall
        Me.cmdRefresh.Location = New System.Drawing.Point(759, 89)
        Me.cmdRefresh.Name = "cmdRefresh"
        Me.cmdRefresh.Size = New System.Drawing.Size(32, 23)
        Me.cmdRefresh.TabIndex = 3
        Me.ToolTip1.SetToolTip(Me.cmdRefresh, "Refresh List")
        '
        'cmdSettings
        '
        Me.cmdSettings.Image = My.Resources.Resources.GearSmall
        Me.cmdSettings.Location = New System.Drawing.Point(660, 452)
        Me.cmdSettings.Name = "cmdSettings"
        Me.cmdSettings.Size = New System.Drawing.Size(50, 28)
        Me.cmdSettings.TabIndex = 9
        Me.ToolTip1.SetToolTip(Me.cmdSettings, "Settings")
        '
        'lblNumHidden
        '
        Me.lblNumHidden.Location = New System.Drawing.Point(587, 89)
        Me.lblNumHidden.Name = "lblNumHidden"
        Me.lblNumHidden.Size = New System.Drawing.Size(166, 23)
        Me.lblNumHidden.TabIndex = 13
        Me.lblNumHidden.Text = "( 0 Devices Hidden )"
        Me.lblNumHidden.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblNumHidden.Visible = False
        '
        'frmSecureAdjust
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(804, 516)
        Me.Controls.Add(Me.lblNumHidden)
        Me.Controls.Add(Me.cmdSettings)
        Me.Controls.Add(Me.cmdRefresh)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.cmdValidate)
        Me.Controls.Add(Me.chkHideFixed)
        Me.Controls.Add(Me.chkHideSecure)
        Me.Controls.Add(Me.cmdUnlock)
        Me.Controls.Add(Me.cmdLock)
        Me.Controls.Add(Me.lblMsg)
        Me.Controls.Add(Me.cmdNone)
        Me.Controls.Add(Me.cmdAll)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.dg1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSecureAdjust"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Communication Protocols"
        CType(Me.dg1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdNone As System.Windows.Forms.Button
    Friend WithEvents cmdAll As System.Windows.Forms.Button
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents dg1 As System.Windows.Forms.DataGridView
    Friend WithEvents lblMsg As System.Windows.Forms.Label
    Friend WithEvents cmdLock As System.Windows.Forms.Button
    Friend WithEvents cmdUnlock As System.Windows.Forms.Button
    Friend WithEvents chkHideSecure As System.Windows.Forms.CheckBox
    Friend WithEvents chkHideFixed As System.Windows.Forms.CheckBox
    Friend WithEvents cmdValidate As System.Windows.Forms.Button
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents StatusLabelMsg As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents cmdCancel As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents colCheck As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents colStatus As System.Windows.Forms.DataGridViewImageColumn
    Friend WithEvents colName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colMac As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colIP As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colType As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colResult As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents cmdRefresh As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents cmdSettings As System.Windows.Forms.Button
    Friend WithEvents lblNumHidden As System.Windows.Forms.Label
End Class
