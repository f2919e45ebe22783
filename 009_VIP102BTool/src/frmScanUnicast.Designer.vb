<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmScanUnicast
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
        Me.FramePorts = New System.Windows.Forms.GroupBox()
        Me.chkSecondary = New System.Windows.Forms.CheckBox()
        Me.chkRouter = New System.Windows.Forms.CheckBox()
        Me.chkPrimary = New System.Windows.Forms.CheckBox()
        Me.dg1 = New System.Windows.Forms.DataGridView()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.chkAllPrimary = New System.Windows.Forms.CheckBox()
        Me.chkAllRouter = New System.Windows.Forms.CheckBox()
        Me.chkAllSecondary = New System.Windows.Forms.CheckBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.colDesc = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colSubnet = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colPrimary = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.colRouter = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.colSecond = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.colCIDR = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.FramePorts.SuspendLayout()
        CType(Me.dg1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'FramePorts
        '
        Me.FramePorts.Controls.Add(Me.chkSecondary)
        Me.FramePorts.Controls.Add(Me.chkRouter)
        Me.FramePorts.Controls.Add(Me.chkPrimary)
        Me.FramePorts.Location = New System.Drawing.Point(12, 12)
        Me.FramePorts.Name = "FramePorts"
        Me.FramePorts.Size = New System.Drawing.Size(588, 58)
        Me.FramePorts.TabIndex = 0
        Me.FramePorts.TabStop = False
        Me.FramePorts.Text = "Available Scan Ports"
        '
        'chkSecondary
        '
        Me.chkSecondary.AutoSize = True
        Me.chkSecondary.Location = New System.Drawing.Point(309, 25)
        Me.chkSecondary.Name = "chkSecondary"
        Me.chkSecondary.Size = New System.Drawing.Size(77, 17)
        Me.chkSecondary.TabIndex = 2
        Me.chkSecondary.Text = "Secondary"
        '
        'chkRouter
        '
        Me.chkRouter.AutoSize = True
        Me.chkRouter.Location = New System.Drawing.Point(151, 25)
        Me.chkRouter.Name = "chkRouter"
        Me.chkRouter.Size = New System.Drawing.Size(85, 17)
        Me.chkRouter.TabIndex = 1
        Me.chkRouter.Text = "UTM Router"
        '
        'chkPrimary
        '
        Me.chkPrimary.AutoSize = True
        Me.chkPrimary.Location = New System.Drawing.Point(18, 25)
        Me.chkPrimary.Name = "chkPrimary"
        Me.chkPrimary.Size = New System.Drawing.Size(60, 17)
        Me.chkPrimary.TabIndex = 0
        Me.chkPrimary.Text = "Primary"
        '
        'dg1
        '
        Me.dg1.AllowUserToAddRows = False
        Me.dg1.AllowUserToDeleteRows = False
        Me.dg1.AllowUserToResizeColumns = False
        Me.dg1.AllowUserToResizeRows = False
        Me.dg1.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.SingleHorizontal
        Me.dg1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dg1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colDesc, Me.colSubnet, Me.colPrimary, Me.colRouter, Me.colSecond, Me.colCIDR})
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dg1.DefaultCellStyle = DataGridViewCellStyle1
        Me.dg1.Location = New System.Drawing.Point(15, 37)
        Me.dg1.MultiSelect = False
        Me.dg1.Name = "dg1"
        Me.dg1.RowHeadersVisible = False
        Me.dg1.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.dg1.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.dg1.Size = New System.Drawing.Size(559, 266)
        Me.dg1.TabIndex = 3
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(309, 412)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(73, 25)
        Me.cmdCancel.TabIndex = 3
        Me.cmdCancel.Text = "&Cancel"
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(230, 412)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(73, 25)
        Me.cmdOK.TabIndex = 2
        Me.cmdOK.Text = "&OK"
        '
        'chkAllPrimary
        '
        Me.chkAllPrimary.Location = New System.Drawing.Point(365, 19)
        Me.chkAllPrimary.Name = "chkAllPrimary"
        Me.chkAllPrimary.Size = New System.Drawing.Size(14, 14)
        Me.chkAllPrimary.TabIndex = 0
        '
        'chkAllRouter
        '
        Me.chkAllRouter.Location = New System.Drawing.Point(444, 19)
        Me.chkAllRouter.Name = "chkAllRouter"
        Me.chkAllRouter.Size = New System.Drawing.Size(14, 14)
        Me.chkAllRouter.TabIndex = 1
        '
        'chkAllSecondary
        '
        Me.chkAllSecondary.Location = New System.Drawing.Point(523, 19)
        Me.chkAllSecondary.Name = "chkAllSecondary"
        Me.chkAllSecondary.Size = New System.Drawing.Size(14, 14)
        Me.chkAllSecondary.TabIndex = 2
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.chkAllSecondary)
        Me.GroupBox1.Controls.Add(Me.dg1)
        Me.GroupBox1.Controls.Add(Me.chkAllRouter)
        Me.GroupBox1.Controls.Add(Me.chkAllPrimary)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 81)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(588, 319)
        Me.GroupBox1.TabIndex = 1
        Me.GroupBox1.TabStop = False
        '
        'colDesc
        '
        Me.colDesc.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colDesc.FillWeight = 150.0!
        Me.colDesc.HeaderText = "Description"
        Me.colDesc.Name = "colDesc"
        Me.colDesc.ReadOnly = True
        '
        'colSubnet
        '
        Me.colSubnet.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colSubnet.FillWeight = 110.0!
        Me.colSubnet.HeaderText = "Network Address"
        Me.colSubnet.Name = "colSubnet"
        Me.colSubnet.ReadOnly = True
        '
        'colPrimary
        '
        Me.colPrimary.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colPrimary.FillWeight = 50.0!
        Me.colPrimary.HeaderText = "Primary"
        Me.colPrimary.MinimumWidth = MIN_PORT_WIDTH
        Me.colPrimary.Name = "colPrimary"
        Me.colPrimary.ThreeState = True
        '
        'colRouter
        '
        Me.colRouter.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colRouter.FillWeight = 50.0!
        Me.colRouter.HeaderText = "UTM Router"
        Me.colRouter.MinimumWidth = MIN_PORT_WIDTH
        Me.colRouter.Name = "colRouter"
        Me.colRouter.ThreeState = True
        '
        'colSecond
        '
        Me.colSecond.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colSecond.FillWeight = 50.0!
        Me.colSecond.HeaderText = "Secondary"
        Me.colSecond.MinimumWidth = MIN_PORT_WIDTH
        Me.colSecond.Name = "colSecond"
        Me.colSecond.ThreeState = True
        '
        'colCIDR
        '
        Me.colCIDR.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.colCIDR.HeaderText = "CIDR"
        Me.colCIDR.Name = "colCIDR"
        Me.colCIDR.ReadOnly = True
        Me.colCIDR.Visible = False
        '
        'frmScanUnicast
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(613, 450)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.FramePorts)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmScanUnicast"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Unicast Scanning"
        Me.FramePorts.ResumeLayout(False)
        Me.FramePorts.PerformLayout()
        CType(Me.dg1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents FramePorts As System.Windows.Forms.GroupBox
    Friend WithEvents chkSecondary As System.Windows.Forms.CheckBox
    Friend WithEvents chkRouter As System.Windows.Forms.CheckBox
    Friend WithEvents chkPrimary As System.Windows.Forms.CheckBox
    Friend WithEvents dg1 As System.Windows.Forms.DataGridView
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents chkAllPrimary As System.Windows.Forms.CheckBox
    Friend WithEvents chkAllRouter As System.Windows.Forms.CheckBox
    Friend WithEvents chkAllSecondary As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents colDesc As DataGridViewTextBoxColumn
    Friend WithEvents colSubnet As DataGridViewTextBoxColumn
    Friend WithEvents colPrimary As DataGridViewCheckBoxColumn
    Friend WithEvents colRouter As DataGridViewCheckBoxColumn
    Friend WithEvents colSecond As DataGridViewCheckBoxColumn
    Friend WithEvents colCIDR As DataGridViewTextBoxColumn
End Class
