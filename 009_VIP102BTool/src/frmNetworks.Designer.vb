<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmNetworks
	Inherits System.Windows.Forms.Form

	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()>
	Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	Friend WithEvents cmdClose As System.Windows.Forms.Button
	Friend WithEvents cmdAdd As System.Windows.Forms.Button
	Friend WithEvents cmdEdit As System.Windows.Forms.Button
	Friend WithEvents cmdDelete As System.Windows.Forms.Button
	Friend WithEvents cmdDeleteAll As System.Windows.Forms.Button
	Friend WithEvents cmdScanning As System.Windows.Forms.Button
	Friend WithEvents dg1 As System.Windows.Forms.DataGridView
	Friend WithEvents chkActive As System.Windows.Forms.CheckBox
	Friend WithEvents lblSort As System.Windows.Forms.Label
	Friend WithEvents cboSort As System.Windows.Forms.ComboBox
	Friend WithEvents colActive As System.Windows.Forms.DataGridViewCheckBoxColumn
	Friend WithEvents colDesc As System.Windows.Forms.DataGridViewTextBoxColumn
	Friend WithEvents colSubnet As System.Windows.Forms.DataGridViewTextBoxColumn
	Friend WithEvents colMask As System.Windows.Forms.DataGridViewTextBoxColumn
	Friend WithEvents colGateway As System.Windows.Forms.DataGridViewTextBoxColumn
	Friend WithEvents colCIDR As System.Windows.Forms.DataGridViewTextBoxColumn
	Friend WithEvents cmdSettings As System.Windows.Forms.Button
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()>
	Private Sub InitializeComponent()
		Me.cmdClose = New System.Windows.Forms.Button()
		Me.cmdAdd = New System.Windows.Forms.Button()
		Me.cmdEdit = New System.Windows.Forms.Button()
		Me.cmdDelete = New System.Windows.Forms.Button()
		Me.cmdDeleteAll = New System.Windows.Forms.Button()
		Me.cmdSettings = New System.Windows.Forms.Button()
		Me.cmdScanning = New System.Windows.Forms.Button()
		Me.dg1 = New System.Windows.Forms.DataGridView()
		Me.chkActive = New System.Windows.Forms.CheckBox()
		Me.lblSort = New System.Windows.Forms.Label()
		Me.cboSort = New System.Windows.Forms.ComboBox()
		Me.colActive = New System.Windows.Forms.DataGridViewCheckBoxColumn()
		Me.colDesc = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.colSubnet = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.colMask = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.colGateway = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.colCIDR = New System.Windows.Forms.DataGridViewTextBoxColumn()
		CType(Me.dg1, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'cmdClose
		'
		Me.cmdClose.Location = New System.Drawing.Point(558, 406)
		Me.cmdClose.Name = "cmdClose"
		Me.cmdClose.Size = New System.Drawing.Size(73, 25)
		Me.cmdClose.TabIndex = 9
		Me.cmdClose.Text = "&Close"
		'
		'cmdAdd
		'
		Me.cmdAdd.Location = New System.Drawing.Point(13, 406)
		Me.cmdAdd.Name = "cmdAdd"
		Me.cmdAdd.Size = New System.Drawing.Size(73, 25)
		Me.cmdAdd.TabIndex = 3
		Me.cmdAdd.Text = "&Add"
		'
		'cmdEdit
		'
		Me.cmdEdit.Location = New System.Drawing.Point(92, 406)
		Me.cmdEdit.Name = "cmdEdit"
		Me.cmdEdit.Size = New System.Drawing.Size(73, 25)
		Me.cmdEdit.TabIndex = 4
		Me.cmdEdit.Text = "&Edit"
		'
		'cmdDelete
		'
		Me.cmdDelete.Location = New System.Drawing.Point(171, 406)
		Me.cmdDelete.Name = "cmdDelete"
		Me.cmdDelete.Size = New System.Drawing.Size(73, 25)
		Me.cmdDelete.TabIndex = 5
		Me.cmdDelete.Text = "&Delete"
		'
		'cmdDeleteAll
		'
		Me.cmdDeleteAll.Location = New System.Drawing.Point(250, 406)
		Me.cmdDeleteAll.Name = "cmdDeleteAll"
		Me.cmdDeleteAll.Size = New System.Drawing.Size(73, 25)
		Me.cmdDeleteAll.TabIndex = 6
		Me.cmdDeleteAll.Text = "Delete A&ll"
		'
		'cmdSettings
		'
		Me.cmdSettings.Location = New System.Drawing.Point(446, 406)
		Me.cmdSettings.Name = "cmdSettings"
		Me.cmdSettings.Size = New System.Drawing.Size(73, 25)
		Me.cmdSettings.TabIndex = 8
		Me.cmdSettings.Text = "&Settings"
		Me.cmdSettings.UseVisualStyleBackColor = True
		'
		'cmdScanning
		'
		Me.cmdScanning.Location = New System.Drawing.Point(367, 406)
		Me.cmdScanning.Name = "cmdScanning"
		Me.cmdScanning.Size = New System.Drawing.Size(73, 25)
		Me.cmdScanning.TabIndex = 7
		Me.cmdScanning.Text = "Sca&nning"
		Me.cmdScanning.UseVisualStyleBackColor = True
		'
		'dg1
		'
		Me.dg1.AllowUserToAddRows = False
		Me.dg1.AllowUserToDeleteRows = False
		Me.dg1.AllowUserToResizeRows = False
		Me.dg1.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.SingleHorizontal
		Me.dg1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
		Me.dg1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colActive, Me.colDesc, Me.colSubnet, Me.colMask, Me.colGateway, Me.colCIDR})
		Me.dg1.Location = New System.Drawing.Point(13, 39)
		Me.dg1.MultiSelect = False
		Me.dg1.Name = "dg1"
		Me.dg1.RowHeadersVisible = False
		Me.dg1.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
		Me.dg1.Size = New System.Drawing.Size(618, 354)
		Me.dg1.TabIndex = 0
		'
		'chkActive
		'
		Me.chkActive.Location = New System.Drawing.Point(29, 15)
		Me.chkActive.Name = "chkActive"
		Me.chkActive.Size = New System.Drawing.Size(14, 14)
		Me.chkActive.TabIndex = 1
		'
		'lblSort
		'
		Me.lblSort.AutoSize = True
		Me.lblSort.Location = New System.Drawing.Point(374, 14)
		Me.lblSort.Name = "lblSort"
		Me.lblSort.Size = New System.Drawing.Size(66, 13)
		Me.lblSort.TabIndex = 10
		Me.lblSort.Text = "Default Sort:"
		'
		'cboSort
		'
		Me.cboSort.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cboSort.FormattingEnabled = True
		Me.cboSort.Location = New System.Drawing.Point(459, 10)
		Me.cboSort.Name = "cboSort"
		Me.cboSort.Size = New System.Drawing.Size(172, 21)
		Me.cboSort.TabIndex = 2
		'
		'colActive
		'
		Me.colActive.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
		Me.colActive.FillWeight = 50.0!
		Me.colActive.HeaderText = "Active"
		Me.colActive.Name = "colActive"
		Me.colActive.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
		'
		'colDesc
		'
		Me.colDesc.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
		Me.colDesc.FillWeight = 160.0!
		Me.colDesc.HeaderText = "Description"
		Me.colDesc.Name = "colDesc"
		Me.colDesc.ReadOnly = True
		'
		'colSubnet
		'
		Me.colSubnet.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
		Me.colSubnet.HeaderText = "Network Address"
		Me.colSubnet.Name = "colSubnet"
		Me.colSubnet.ReadOnly = True
		'
		'colMask
		'
		Me.colMask.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
		Me.colMask.HeaderText = "Subnet Mask"
		Me.colMask.Name = "colMask"
		Me.colMask.ReadOnly = True
		'
		'colGateway
		'
		Me.colGateway.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
		Me.colGateway.HeaderText = "Gateway"
		Me.colGateway.Name = "colGateway"
		Me.colGateway.ReadOnly = True
		'
		'colCIDR
		'
		Me.colCIDR.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
		Me.colCIDR.HeaderText = "CIDR"
		Me.colCIDR.Name = "colCIDR"
		Me.colCIDR.ReadOnly = True
		Me.colCIDR.Visible = False
		'
		'frmNetworks
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(644, 444)
		Me.Controls.Add(Me.cboSort)
		Me.Controls.Add(Me.chkActive)
		Me.Controls.Add(Me.dg1)
		Me.Controls.Add(Me.cmdScanning)
		Me.Controls.Add(Me.cmdSettings)
		Me.Controls.Add(Me.cmdClose)
		Me.Controls.Add(Me.cmdAdd)
		Me.Controls.Add(Me.cmdEdit)
		Me.Controls.Add(Me.cmdDelete)
		Me.Controls.Add(Me.cmdDeleteAll)
		Me.Controls.Add(Me.lblSort)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "frmNetworks"
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "Networks"
		CType(Me.dg1, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub

End Class
