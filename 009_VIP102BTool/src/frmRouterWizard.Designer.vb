<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmRouterWizard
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
		Me.PanelMessage = New System.Windows.Forms.Panel()
		Me.lblMessage = New System.Windows.Forms.Label()
		Me.PanelButtons = New System.Windows.Forms.Panel()
		Me.cmdCancel = New System.Windows.Forms.Button()
		Me.cmdNext = New System.Windows.Forms.Button()
		Me.cmdBack = New System.Windows.Forms.Button()
		Me.lblLine = New System.Windows.Forms.Label()
		Me.PanelStandard = New System.Windows.Forms.Panel()
		Me.cmdStandardDefault = New System.Windows.Forms.Button()
		Me.cmdStandardNone = New System.Windows.Forms.Button()
		Me.cmdStandardAll = New System.Windows.Forms.Button()
		Me.dgStandard = New System.Windows.Forms.DataGridView()
		Me.colStndCheck = New System.Windows.Forms.DataGridViewCheckBoxColumn()
		Me.colStndDesc = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.colStndAddr = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.colStndPort = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.colStndRouterPort = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.PanelManual = New System.Windows.Forms.Panel()
		Me.cmdManualEdit = New System.Windows.Forms.Button()
		Me.cmdManualDelete = New System.Windows.Forms.Button()
		Me.cmdManualAdd = New System.Windows.Forms.Button()
		Me.dgManual = New System.Windows.Forms.DataGridView()
		Me.colManualAddr = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.colManualPort = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.colManualRouterPort = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.PanelRouters = New System.Windows.Forms.Panel()
		Me.cmdRoutersNone = New System.Windows.Forms.Button()
		Me.cmdRoutersAll = New System.Windows.Forms.Button()
		Me.lvRouters = New System.Windows.Forms.ListView()
		Me.colRouterDevice = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
		Me.colRouterMac = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
		Me.colRouterAddr = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
		Me.PanelOptions = New System.Windows.Forms.Panel()
		Me.chkCurrentOnly = New System.Windows.Forms.CheckBox()
		Me.chkUseLocal = New System.Windows.Forms.CheckBox()
		Me.chkMesh = New System.Windows.Forms.CheckBox()
		Me.chkClearRoutes = New System.Windows.Forms.CheckBox()
		Me.txtTTL = New System.Windows.Forms.TextBox()
		Me.lblTTL = New System.Windows.Forms.Label()
		Me.PanelConfigure = New System.Windows.Forms.Panel()
		Me.chkFailsOnly = New System.Windows.Forms.CheckBox()
		Me.lvResults = New System.Windows.Forms.ListView()
		Me.colResultDevice = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
		Me.colResultSrc = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
		Me.colResultDst = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
		Me.colResultValue = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
		Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
		Me.chkOneWay = New System.Windows.Forms.CheckBox()
		Me.PanelMessage.SuspendLayout()
		Me.PanelButtons.SuspendLayout()
		Me.PanelStandard.SuspendLayout()
		CType(Me.dgStandard, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.PanelManual.SuspendLayout()
		CType(Me.dgManual, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.PanelRouters.SuspendLayout()
		Me.PanelOptions.SuspendLayout()
		Me.PanelConfigure.SuspendLayout()
		Me.SuspendLayout()
		'
		'PanelMessage
		'
		Me.PanelMessage.BackColor = System.Drawing.Color.LightYellow
		Me.PanelMessage.Controls.Add(Me.lblMessage)
		Me.PanelMessage.Dock = System.Windows.Forms.DockStyle.Top
		Me.PanelMessage.Location = New System.Drawing.Point(0, 0)
		Me.PanelMessage.Name = "PanelMessage"
		Me.PanelMessage.Size = New System.Drawing.Size(696, 74)
		Me.PanelMessage.TabIndex = 0
		'
		'lblMessage
		'
		Me.lblMessage.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
		            Or System.Windows.Forms.AnchorStyles.Left) _
		            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
		Me.lblMessage.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblMessage.Location = New System.Drawing.Point(22, 12)
		Me.lblMessage.Name = "lblMessage"
		Me.lblMessage.Size = New System.Drawing.Size(651, 49)
		Me.lblMessage.TabIndex = 0
		Me.lblMessage.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'PanelButtons
		'
		Me.PanelButtons.Controls.Add(Me.cmdCancel)
		Me.PanelButtons.Controls.Add(Me.cmdNext)
		Me.PanelButtons.Controls.Add(Me.cmdBack)
		Me.PanelButtons.Dock = System.Windows.Forms.DockStyle.Bottom
		Me.PanelButtons.Location = New System.Drawing.Point(0, 469)
		Me.PanelButtons.Name = "PanelButtons"
		Me.PanelButtons.Size = New System.Drawing.Size(696, 50)
		Me.PanelButtons.TabIndex = 1
		'
		'cmdCancel
		'
		Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.cmdCancel.Location = New System.Drawing.Point(609, 15)
		Me.cmdCancel.Name = "cmdCancel"
		Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
		Me.cmdCancel.TabIndex = 2
		Me.cmdCancel.Text = "Cancel"
		'
		'cmdNext
		'
		Me.cmdNext.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.cmdNext.Location = New System.Drawing.Point(528, 15)
		Me.cmdNext.Name = "cmdNext"
		Me.cmdNext.Size = New System.Drawing.Size(75, 23)
		Me.cmdNext.TabIndex = 1
		Me.cmdNext.Text = "Next >"
		'
		'cmdBack
		'
		Me.cmdBack.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.cmdBack.Location = New System.Drawing.Point(447, 15)
		Me.cmdBack.Name = "cmdBack"
		Me.cmdBack.Size = New System.Drawing.Size(75, 23)
		Me.cmdBack.TabIndex = 0
		Me.cmdBack.Text = "< Back"
		'
		'lblLine
		'
		Me.lblLine.BackColor = System.Drawing.Color.DimGray
		Me.lblLine.Dock = System.Windows.Forms.DockStyle.Bottom
		Me.lblLine.Location = New System.Drawing.Point(0, 468)
		Me.lblLine.Name = "lblLine"
		Me.lblLine.Size = New System.Drawing.Size(696, 1)
		Me.lblLine.TabIndex = 2
		'
		'PanelStandard
		'
		Me.PanelStandard.Controls.Add(Me.cmdStandardDefault)
		Me.PanelStandard.Controls.Add(Me.cmdStandardNone)
		Me.PanelStandard.Controls.Add(Me.cmdStandardAll)
		Me.PanelStandard.Controls.Add(Me.dgStandard)
		Me.PanelStandard.Dock = System.Windows.Forms.DockStyle.Fill
		Me.PanelStandard.Location = New System.Drawing.Point(0, 74)
		Me.PanelStandard.Name = "PanelStandard"
		Me.PanelStandard.Size = New System.Drawing.Size(696, 395)
		Me.PanelStandard.TabIndex = 3
		'
		'cmdStandardDefault
		'
		Me.cmdStandardDefault.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.cmdStandardDefault.Location = New System.Drawing.Point(485, 18)
		Me.cmdStandardDefault.Name = "cmdStandardDefault"
		Me.cmdStandardDefault.Size = New System.Drawing.Size(169, 23)
		Me.cmdStandardDefault.TabIndex = 5
		Me.cmdStandardDefault.Text = "Default Router Ports"
		'
		'cmdStandardNone
		'
		Me.cmdStandardNone.Location = New System.Drawing.Point(130, 18)
		Me.cmdStandardNone.Name = "cmdStandardNone"
		Me.cmdStandardNone.Size = New System.Drawing.Size(75, 23)
		Me.cmdStandardNone.TabIndex = 4
		Me.cmdStandardNone.Text = "None"
		'
		'cmdStandardAll
		'
		Me.cmdStandardAll.Location = New System.Drawing.Point(49, 18)
		Me.cmdStandardAll.Name = "cmdStandardAll"
		Me.cmdStandardAll.Size = New System.Drawing.Size(75, 23)
		Me.cmdStandardAll.TabIndex = 3
		Me.cmdStandardAll.Text = "All"
		'
		'dgStandard
		'
		Me.dgStandard.AllowUserToAddRows = False
		Me.dgStandard.AllowUserToDeleteRows = False
		Me.dgStandard.AllowUserToResizeRows = False
		Me.dgStandard.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
		            Or System.Windows.Forms.AnchorStyles.Left) _
		            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
		Me.dgStandard.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
		Me.dgStandard.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colStndCheck, Me.colStndDesc, Me.colStndAddr, Me.colStndPort, Me.colStndRouterPort})
		DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
		DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Window
		DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.ControlText
		DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Window
		DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.ControlText
		DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
		Me.dgStandard.DefaultCellStyle = DataGridViewCellStyle1
		Me.dgStandard.Location = New System.Drawing.Point(12, 57)
		Me.dgStandard.MultiSelect = False
		Me.dgStandard.Name = "dgStandard"
		Me.dgStandard.RowHeadersVisible = False
		Me.dgStandard.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
		Me.dgStandard.Size = New System.Drawing.Size(672, 318)
		Me.dgStandard.TabIndex = 0
		'
		'colStndCheck
		'
		Me.colStndCheck.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
		Me.colStndCheck.FillWeight = 10.0!
		Me.colStndCheck.HeaderText = ""
		Me.colStndCheck.MinimumWidth = 40
		Me.colStndCheck.Name = "colStndCheck"
		'
		'colStndDesc
		'
		Me.colStndDesc.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
		Me.colStndDesc.HeaderText = "Description"
		Me.colStndDesc.MinimumWidth = 150
		Me.colStndDesc.Name = "colStndDesc"
		Me.colStndDesc.ReadOnly = True
		Me.colStndDesc.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
		'
		'colStndAddr
		'
		Me.colStndAddr.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
		Me.colStndAddr.HeaderText = "Multicast Address"
		Me.colStndAddr.MinimumWidth = 130
		Me.colStndAddr.Name = "colStndAddr"
		Me.colStndAddr.ReadOnly = True
		Me.colStndAddr.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
		'
		'colStndPort
		'
		Me.colStndPort.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
		Me.colStndPort.HeaderText = "Multicast Port"
		Me.colStndPort.MinimumWidth = 130
		Me.colStndPort.Name = "colStndPort"
		Me.colStndPort.ReadOnly = True
		Me.colStndPort.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
		'
		'colStndRouterPort
		'
		Me.colStndRouterPort.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
		Me.colStndRouterPort.HeaderText = "Router Port"
		Me.colStndRouterPort.MaxInputLength = 5
		Me.colStndRouterPort.MinimumWidth = 130
		Me.colStndRouterPort.Name = "colStndRouterPort"
		Me.colStndRouterPort.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
		'
		'PanelManual
		'
		Me.PanelManual.Controls.Add(Me.cmdManualEdit)
		Me.PanelManual.Controls.Add(Me.cmdManualDelete)
		Me.PanelManual.Controls.Add(Me.cmdManualAdd)
		Me.PanelManual.Controls.Add(Me.dgManual)
		Me.PanelManual.Dock = System.Windows.Forms.DockStyle.Fill
		Me.PanelManual.Location = New System.Drawing.Point(0, 74)
		Me.PanelManual.Name = "PanelManual"
		Me.PanelManual.Size = New System.Drawing.Size(696, 395)
		Me.PanelManual.TabIndex = 4
		'
		'cmdManualEdit
		'
		Me.cmdManualEdit.Location = New System.Drawing.Point(311, 18)
		Me.cmdManualEdit.Name = "cmdManualEdit"
		Me.cmdManualEdit.Size = New System.Drawing.Size(75, 23)
		Me.cmdManualEdit.TabIndex = 2
		Me.cmdManualEdit.Text = "Edit"
		'
		'cmdManualDelete
		'
		Me.cmdManualDelete.Location = New System.Drawing.Point(402, 18)
		Me.cmdManualDelete.Name = "cmdManualDelete"
		Me.cmdManualDelete.Size = New System.Drawing.Size(75, 23)
		Me.cmdManualDelete.TabIndex = 3
		Me.cmdManualDelete.Text = "Delete"
		'
		'cmdManualAdd
		'
		Me.cmdManualAdd.Location = New System.Drawing.Point(220, 18)
		Me.cmdManualAdd.Name = "cmdManualAdd"
		Me.cmdManualAdd.Size = New System.Drawing.Size(75, 23)
		Me.cmdManualAdd.TabIndex = 1
		Me.cmdManualAdd.Text = "Add"
		'
		'dgManual
		'
		Me.dgManual.AllowUserToAddRows = False
		Me.dgManual.AllowUserToDeleteRows = False
		Me.dgManual.AllowUserToResizeRows = False
		Me.dgManual.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
		            Or System.Windows.Forms.AnchorStyles.Left) _
		            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
		Me.dgManual.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
		Me.dgManual.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colManualAddr, Me.colManualPort, Me.colManualRouterPort})
		Me.dgManual.Location = New System.Drawing.Point(12, 57)
		Me.dgManual.MultiSelect = False
		Me.dgManual.Name = "dgManual"
		Me.dgManual.RowHeadersVisible = False
		Me.dgManual.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
		Me.dgManual.Size = New System.Drawing.Size(672, 318)
		Me.dgManual.TabIndex = 0
		'
		'colManualAddr
		'
		Me.colManualAddr.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
		Me.colManualAddr.HeaderText = "Multicast Address"
		Me.colManualAddr.MinimumWidth = 150
		Me.colManualAddr.Name = "colManualAddr"
		Me.colManualAddr.ReadOnly = True
		Me.colManualAddr.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
		'
		'colManualPort
		'
		Me.colManualPort.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
		Me.colManualPort.HeaderText = "Multicast Port"
		Me.colManualPort.MinimumWidth = 150
		Me.colManualPort.Name = "colManualPort"
		Me.colManualPort.ReadOnly = True
		Me.colManualPort.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
		'
		'colManualRouterPort
		'
		Me.colManualRouterPort.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
		Me.colManualRouterPort.HeaderText = "Router Port"
		Me.colManualRouterPort.MinimumWidth = 150
		Me.colManualRouterPort.Name = "colManualRouterPort"
		Me.colManualRouterPort.ReadOnly = True
		Me.colManualRouterPort.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
		'
		'PanelRouters
		'
		Me.PanelRouters.Controls.Add(Me.cmdRoutersNone)
		Me.PanelRouters.Controls.Add(Me.cmdRoutersAll)
		Me.PanelRouters.Controls.Add(Me.lvRouters)
		Me.PanelRouters.Dock = System.Windows.Forms.DockStyle.Fill
		Me.PanelRouters.Location = New System.Drawing.Point(0, 74)
		Me.PanelRouters.Name = "PanelRouters"
		Me.PanelRouters.Size = New System.Drawing.Size(696, 395)
		Me.PanelRouters.TabIndex = 5
		'
		'cmdRoutersNone
		'
		Me.cmdRoutersNone.Location = New System.Drawing.Point(356, 18)
		Me.cmdRoutersNone.Name = "cmdRoutersNone"
		Me.cmdRoutersNone.Size = New System.Drawing.Size(75, 23)
		Me.cmdRoutersNone.TabIndex = 2
		Me.cmdRoutersNone.Text = "None"
		'
		'cmdRoutersAll
		'
		Me.cmdRoutersAll.Location = New System.Drawing.Point(265, 18)
		Me.cmdRoutersAll.Name = "cmdRoutersAll"
		Me.cmdRoutersAll.Size = New System.Drawing.Size(75, 23)
		Me.cmdRoutersAll.TabIndex = 1
		Me.cmdRoutersAll.Text = "All"
		'
		'lvRouters
		'
		Me.lvRouters.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
		            Or System.Windows.Forms.AnchorStyles.Left) _
		            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
		Me.lvRouters.CheckBoxes = True
		Me.lvRouters.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colRouterDevice, Me.colRouterMac, Me.colRouterAddr})
		Me.lvRouters.FullRowSelect = True
		Me.lvRouters.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
		Me.lvRouters.HideSelection = False
		Me.lvRouters.Location = New System.Drawing.Point(12, 57)
		Me.lvRouters.Name = "lvRouters"
		Me.lvRouters.Size = New System.Drawing.Size(672, 318)
		Me.lvRouters.TabIndex = 0
		Me.lvRouters.UseCompatibleStateImageBehavior = False
		Me.lvRouters.View = System.Windows.Forms.View.Details
		'
		'colRouterDevice
		'
		Me.colRouterDevice.Text = "Device"
		Me.colRouterDevice.Width = 191
		'
		'colRouterMac
		'
		Me.colRouterMac.Text = "MAC Address"
		Me.colRouterMac.Width = 177
		'
		'colRouterAddr
		'
		Me.colRouterAddr.Text = "IP Address"
		Me.colRouterAddr.Width = 299
		'
		'PanelOptions
		'
		Me.PanelOptions.Controls.Add(Me.chkOneWay)
		Me.PanelOptions.Controls.Add(Me.chkCurrentOnly)
		Me.PanelOptions.Controls.Add(Me.chkUseLocal)
		Me.PanelOptions.Controls.Add(Me.chkMesh)
		Me.PanelOptions.Controls.Add(Me.chkClearRoutes)
		Me.PanelOptions.Controls.Add(Me.txtTTL)
		Me.PanelOptions.Controls.Add(Me.lblTTL)
		Me.PanelOptions.Dock = System.Windows.Forms.DockStyle.Fill
		Me.PanelOptions.Location = New System.Drawing.Point(0, 74)
		Me.PanelOptions.Name = "PanelOptions"
		Me.PanelOptions.Size = New System.Drawing.Size(696, 395)
		Me.PanelOptions.TabIndex = 6
		'
		'chkCurrentOnly
		'
		Me.chkCurrentOnly.AutoSize = True
		Me.chkCurrentOnly.Location = New System.Drawing.Point(150, 187)
		Me.chkCurrentOnly.Name = "chkCurrentOnly"
		Me.chkCurrentOnly.Size = New System.Drawing.Size(254, 17)
		Me.chkCurrentOnly.TabIndex = 2
		Me.chkCurrentOnly.Text = "Only configure routes on the current device itself"
		'
		'chkUseLocal
		'
		Me.chkUseLocal.AutoSize = True
		Me.chkUseLocal.Location = New System.Drawing.Point(150, 286)
		Me.chkUseLocal.Name = "chkUseLocal"
		Me.chkUseLocal.Size = New System.Drawing.Size(340, 17)
		Me.chkUseLocal.TabIndex = 5
		Me.chkUseLocal.Text = "Use local values on each device for standard addresses if different"
		'
		'chkMesh
		'
		Me.chkMesh.AutoSize = True
		Me.chkMesh.Location = New System.Drawing.Point(150, 253)
		Me.chkMesh.Name = "chkMesh"
		Me.chkMesh.Size = New System.Drawing.Size(278, 17)
		Me.chkMesh.TabIndex = 4
		Me.chkMesh.Text = "Create a mesh of routes between all selected devices"
		'
		'chkClearRoutes
		'
		Me.chkClearRoutes.AutoSize = True
		Me.chkClearRoutes.Location = New System.Drawing.Point(150, 154)
		Me.chkClearRoutes.Name = "chkClearRoutes"
		Me.chkClearRoutes.Size = New System.Drawing.Size(294, 17)
		Me.chkClearRoutes.TabIndex = 1
		Me.chkClearRoutes.Text = "Remove all existing routes before new routes are created"
		'
		'txtTTL
		'
		Me.txtTTL.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
		            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.txtTTL.Location = New System.Drawing.Point(150, 117)
		Me.txtTTL.Name = "txtTTL"
		Me.txtTTL.Size = New System.Drawing.Size(504, 20)
		Me.txtTTL.TabIndex = 0
		'
		'lblTTL
		'
		Me.lblTTL.Location = New System.Drawing.Point(39, 116)
		Me.lblTTL.Name = "lblTTL"
		Me.lblTTL.Size = New System.Drawing.Size(100, 23)
		Me.lblTTL.TabIndex = 6
		Me.lblTTL.Text = "Time To Live:"
		Me.lblTTL.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'PanelConfigure
		'
		Me.PanelConfigure.Controls.Add(Me.chkFailsOnly)
		Me.PanelConfigure.Controls.Add(Me.lvResults)
		Me.PanelConfigure.Controls.Add(Me.ProgressBar1)
		Me.PanelConfigure.Dock = System.Windows.Forms.DockStyle.Fill
		Me.PanelConfigure.Location = New System.Drawing.Point(0, 74)
		Me.PanelConfigure.Name = "PanelConfigure"
		Me.PanelConfigure.Size = New System.Drawing.Size(696, 395)
		Me.PanelConfigure.TabIndex = 7
		'
		'chkFailsOnly
		'
		Me.chkFailsOnly.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me.chkFailsOnly.AutoSize = True
		Me.chkFailsOnly.Enabled = False
		Me.chkFailsOnly.Location = New System.Drawing.Point(42, 366)
		Me.chkFailsOnly.Name = "chkFailsOnly"
		Me.chkFailsOnly.Size = New System.Drawing.Size(116, 17)
		Me.chkFailsOnly.TabIndex = 2
		Me.chkFailsOnly.Text = "Show Failures Only"
		'
		'lvResults
		'
		Me.lvResults.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
		            Or System.Windows.Forms.AnchorStyles.Left) _
		            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
		Me.lvResults.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colResultDevice, Me.colResultSrc, Me.colResultDst, Me.colResultValue})
		Me.lvResults.FullRowSelect = True
		Me.lvResults.HideSelection = False
		Me.lvResults.Location = New System.Drawing.Point(12, 57)
		Me.lvResults.MultiSelect = False
		Me.lvResults.Name = "lvResults"
		Me.lvResults.Size = New System.Drawing.Size(671, 293)
		Me.lvResults.TabIndex = 1
		Me.lvResults.UseCompatibleStateImageBehavior = False
		Me.lvResults.View = System.Windows.Forms.View.Details
		'
		'colResultDevice
		'
		Me.colResultDevice.Text = "Device"
		Me.colResultDevice.Width = 140
		'
		'colResultSrc
		'
		Me.colResultSrc.Text = "Source"
		Me.colResultSrc.Width = 155
		'
		'colResultDst
		'
		Me.colResultDst.Text = "Destination"
		Me.colResultDst.Width = 155
		'
		'colResultValue
		'
		Me.colResultValue.Text = "Result"
		Me.colResultValue.Width = 217
		'
		'ProgressBar1
		'
		Me.ProgressBar1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
		            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.ProgressBar1.Location = New System.Drawing.Point(42, 18)
		Me.ProgressBar1.Name = "ProgressBar1"
		Me.ProgressBar1.Size = New System.Drawing.Size(612, 23)
		Me.ProgressBar1.TabIndex = 0
		'
		'chkOneWay
		'
		Me.chkOneWay.AutoSize = True
		Me.chkOneWay.Location = New System.Drawing.Point(150, 220)
		Me.chkOneWay.Name = "chkOneWay"
		Me.chkOneWay.Size = New System.Drawing.Size(311, 17)
		Me.chkOneWay.TabIndex = 3
		Me.chkOneWay.Text = "Only create one-way routes from this device to other devices"
		'
		'frmRouterWizard
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(696, 519)
		Me.Controls.Add(Me.lblLine)
		Me.Controls.Add(Me.PanelStandard)
		Me.Controls.Add(Me.PanelManual)
		Me.Controls.Add(Me.PanelRouters)
		Me.Controls.Add(Me.PanelOptions)
		Me.Controls.Add(Me.PanelConfigure)
		Me.Controls.Add(Me.PanelMessage)
		Me.Controls.Add(Me.PanelButtons)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "frmRouterWizard"
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "Router Configuration Wizard"
		Me.PanelMessage.ResumeLayout(False)
		Me.PanelButtons.ResumeLayout(False)
		Me.PanelStandard.ResumeLayout(False)
		CType(Me.dgStandard, System.ComponentModel.ISupportInitialize).EndInit()
		Me.PanelManual.ResumeLayout(False)
		CType(Me.dgManual, System.ComponentModel.ISupportInitialize).EndInit()
		Me.PanelRouters.ResumeLayout(False)
		Me.PanelOptions.ResumeLayout(False)
		Me.PanelOptions.PerformLayout()
		Me.PanelConfigure.ResumeLayout(False)
		Me.PanelConfigure.PerformLayout()
		Me.ResumeLayout(False)

	End Sub
	Friend WithEvents PanelMessage As System.Windows.Forms.Panel
	Friend WithEvents PanelButtons As System.Windows.Forms.Panel
	Friend WithEvents cmdCancel As System.Windows.Forms.Button
	Friend WithEvents cmdNext As System.Windows.Forms.Button
	Friend WithEvents cmdBack As System.Windows.Forms.Button
	Friend WithEvents lblMessage As System.Windows.Forms.Label
	Friend WithEvents lblLine As System.Windows.Forms.Label
	Friend WithEvents PanelStandard As System.Windows.Forms.Panel
	Friend WithEvents dgStandard As System.Windows.Forms.DataGridView
	Friend WithEvents PanelManual As System.Windows.Forms.Panel
	Friend WithEvents dgManual As System.Windows.Forms.DataGridView
	Friend WithEvents cmdManualDelete As System.Windows.Forms.Button
	Friend WithEvents cmdManualAdd As System.Windows.Forms.Button
	Friend WithEvents PanelRouters As System.Windows.Forms.Panel
	Friend WithEvents lvRouters As System.Windows.Forms.ListView
	Friend WithEvents PanelOptions As System.Windows.Forms.Panel
	Friend WithEvents chkMesh As System.Windows.Forms.CheckBox
	Friend WithEvents chkClearRoutes As System.Windows.Forms.CheckBox
	Friend WithEvents txtTTL As System.Windows.Forms.TextBox
	Friend WithEvents lblTTL As System.Windows.Forms.Label
	Friend WithEvents chkUseLocal As System.Windows.Forms.CheckBox
	Friend WithEvents PanelConfigure As System.Windows.Forms.Panel
	Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
	Friend WithEvents cmdRoutersNone As System.Windows.Forms.Button
	Friend WithEvents cmdRoutersAll As System.Windows.Forms.Button
	Friend WithEvents colRouterDevice As System.Windows.Forms.ColumnHeader
	Friend WithEvents colRouterAddr As System.Windows.Forms.ColumnHeader
	Friend WithEvents cmdStandardNone As System.Windows.Forms.Button
	Friend WithEvents cmdStandardAll As System.Windows.Forms.Button
	Friend WithEvents cmdStandardDefault As System.Windows.Forms.Button
	Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
	Friend WithEvents cmdManualEdit As System.Windows.Forms.Button
	Friend WithEvents lvResults As System.Windows.Forms.ListView
	Friend WithEvents colResultDevice As System.Windows.Forms.ColumnHeader
	Friend WithEvents colResultSrc As System.Windows.Forms.ColumnHeader
	Friend WithEvents colResultDst As System.Windows.Forms.ColumnHeader
	Friend WithEvents colResultValue As System.Windows.Forms.ColumnHeader
	Friend WithEvents chkCurrentOnly As System.Windows.Forms.CheckBox
	Friend WithEvents colManualAddr As System.Windows.Forms.DataGridViewTextBoxColumn
	Friend WithEvents colManualPort As System.Windows.Forms.DataGridViewTextBoxColumn
	Friend WithEvents colManualRouterPort As System.Windows.Forms.DataGridViewTextBoxColumn
	Friend WithEvents colRouterMac As System.Windows.Forms.ColumnHeader
	Friend WithEvents chkFailsOnly As System.Windows.Forms.CheckBox
	Friend WithEvents colStndCheck As System.Windows.Forms.DataGridViewCheckBoxColumn
	Friend WithEvents colStndDesc As System.Windows.Forms.DataGridViewTextBoxColumn
	Friend WithEvents colStndAddr As System.Windows.Forms.DataGridViewTextBoxColumn
	Friend WithEvents colStndPort As System.Windows.Forms.DataGridViewTextBoxColumn
	Friend WithEvents colStndRouterPort As System.Windows.Forms.DataGridViewTextBoxColumn
	Friend WithEvents chkOneWay As System.Windows.Forms.CheckBox
End Class
