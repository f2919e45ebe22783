<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSubnet
	Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Friend WithEvents cmdDelete As System.Windows.Forms.Button
	Friend WithEvents cmdDeleteAll As System.Windows.Forms.Button
	Friend WithEvents cmdAdd As System.Windows.Forms.Button
	Friend WithEvents frameRanges As System.Windows.Forms.GroupBox
	Friend WithEvents cmdCancel As System.Windows.Forms.Button
	Friend WithEvents cmdOK As System.Windows.Forms.Button
	Friend WithEvents txtDesc As System.Windows.Forms.TextBox
	Friend WithEvents lblDesc As System.Windows.Forms.Label
	Friend WithEvents lblAddress As System.Windows.Forms.Label
	Friend WithEvents Frame1 As System.Windows.Forms.GroupBox
	Friend WithEvents lblNetMask As System.Windows.Forms.Label
	Friend WithEvents lblGateway As System.Windows.Forms.Label
	Friend WithEvents lblAltDNS As System.Windows.Forms.Label
	Friend WithEvents lblPreDNS As System.Windows.Forms.Label
	Friend WithEvents cmdOKModify As System.Windows.Forms.Button
	Friend WithEvents pbDNSInfo As System.Windows.Forms.PictureBox
	Friend WithEvents ToolTip1 As ToolTip
	Friend WithEvents txtAltDNS As TextBox
	Friend WithEvents txtPreDNS As TextBox
	Friend WithEvents cboNetMask As ComboBox
	Friend WithEvents txtAddress As TextBox
	Friend WithEvents txtUpper As TextBox
	Friend WithEvents txtLower As TextBox
	Friend WithEvents lblCount As Label
	Friend WithEvents lblMaxRange As Label
	Friend WithEvents cmdEditMax As Button
	Friend WithEvents cmdAddMax As Button
	Friend WithEvents lblTo As Label
	Friend WithEvents cmdRepair As Button
	Friend WithEvents cmdLegacy As Button
	Friend WithEvents dg1 As DataGridView
	Friend WithEvents lblScanPorts As Label
	Friend WithEvents chkUseRangePorts As CheckBox
	Friend WithEvents chkSecondary As CheckBox
	Friend WithEvents chkRouter As CheckBox
	Friend WithEvents chkPrimary As CheckBox
	Friend WithEvents colLower As DataGridViewTextBoxColumn
	Friend WithEvents colUpper As DataGridViewTextBoxColumn
	Friend WithEvents colPrimary As DataGridViewCheckBoxColumn
	Friend WithEvents colRouter As DataGridViewCheckBoxColumn
	Friend WithEvents colSecond As DataGridViewCheckBoxColumn
	Friend WithEvents chkActive As CheckBox
	Friend WithEvents txtGateway As TextBox
#End Region
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.frameRanges = New System.Windows.Forms.GroupBox()
        Me.chkUseRangePorts = New System.Windows.Forms.CheckBox()
        Me.cmdRepair = New System.Windows.Forms.Button()
        Me.lblCount = New System.Windows.Forms.Label()
        Me.cmdEditMax = New System.Windows.Forms.Button()
        Me.cmdAddMax = New System.Windows.Forms.Button()
        Me.lblTo = New System.Windows.Forms.Label()
        Me.txtUpper = New System.Windows.Forms.TextBox()
        Me.txtLower = New System.Windows.Forms.TextBox()
        Me.cmdDelete = New System.Windows.Forms.Button()
        Me.cmdDeleteAll = New System.Windows.Forms.Button()
        Me.cmdAdd = New System.Windows.Forms.Button()
        Me.lblMaxRange = New System.Windows.Forms.Label()
        Me.dg1 = New System.Windows.Forms.DataGridView()
        Me.colLower = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colUpper = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colPrimary = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.colRouter = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.colSecond = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.Frame1 = New System.Windows.Forms.GroupBox()
        Me.chkActive = New System.Windows.Forms.CheckBox()
        Me.chkSecondary = New System.Windows.Forms.CheckBox()
        Me.chkRouter = New System.Windows.Forms.CheckBox()
        Me.chkPrimary = New System.Windows.Forms.CheckBox()
        Me.lblScanPorts = New System.Windows.Forms.Label()
        Me.txtAddress = New System.Windows.Forms.TextBox()
        Me.cboNetMask = New System.Windows.Forms.ComboBox()
        Me.txtAltDNS = New System.Windows.Forms.TextBox()
        Me.txtPreDNS = New System.Windows.Forms.TextBox()
        Me.txtGateway = New System.Windows.Forms.TextBox()
        Me.pbDNSInfo = New System.Windows.Forms.PictureBox()
        Me.lblAltDNS = New System.Windows.Forms.Label()
        Me.lblPreDNS = New System.Windows.Forms.Label()
        Me.lblGateway = New System.Windows.Forms.Label()
        Me.lblNetMask = New System.Windows.Forms.Label()
        Me.txtDesc = New System.Windows.Forms.TextBox()
        Me.lblDesc = New System.Windows.Forms.Label()
        Me.lblAddress = New System.Windows.Forms.Label()
        Me.cmdOKModify = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdLegacy = New System.Windows.Forms.Button()
        Me.frameRanges.SuspendLayout()
        CType(Me.dg1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Frame1.SuspendLayout()
        CType(Me.pbDNSInfo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'frameRanges
        '
        Me.frameRanges.Controls.Add(Me.chkUseRangePorts)
        Me.frameRanges.Controls.Add(Me.cmdRepair)
        Me.frameRanges.Controls.Add(Me.lblCount)
        Me.frameRanges.Controls.Add(Me.cmdEditMax)
        Me.frameRanges.Controls.Add(Me.cmdAddMax)
        Me.frameRanges.Controls.Add(Me.lblTo)
        Me.frameRanges.Controls.Add(Me.txtUpper)
        Me.frameRanges.Controls.Add(Me.txtLower)
        Me.frameRanges.Controls.Add(Me.cmdDelete)
        Me.frameRanges.Controls.Add(Me.cmdDeleteAll)
        Me.frameRanges.Controls.Add(Me.cmdAdd)
        Me.frameRanges.Controls.Add(Me.lblMaxRange)
        Me.frameRanges.Controls.Add(Me.dg1)
        Me.frameRanges.Location = New System.Drawing.Point(15, 230)
        Me.frameRanges.Name = "frameRanges"
        Me.frameRanges.Size = New System.Drawing.Size(501, 275)
        Me.frameRanges.TabIndex = 1
        Me.frameRanges.TabStop = False
        Me.frameRanges.Text = "IP Address Ranges"
        '
        'chkUseRangePorts
        '
        Me.chkUseRangePorts.AutoSize = True
        Me.chkUseRangePorts.Location = New System.Drawing.Point(17, 250)
        Me.chkUseRangePorts.Name = "chkUseRangePorts"
        Me.chkUseRangePorts.Size = New System.Drawing.Size(215, 17)
        Me.chkUseRangePorts.TabIndex = 9
        Me.chkUseRangePorts.Text = "Override Unicast Scan Ports on Ranges"
        Me.chkUseRangePorts.Visible = False
        '
        'cmdRepair
        '
        Me.cmdRepair.Image = My.Resources.Resources.ErrorInfoSmall
        Me.cmdRepair.Location = New System.Drawing.Point(231, 96)
        Me.cmdRepair.Name = "cmdRepair"
        Me.cmdRepair.Size = New System.Drawing.Size(82, 25)
        Me.cmdRepair.TabIndex = 5
        Me.cmdRepair.Text = "Repair"
        Me.cmdRepair.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdRepair.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdRepair.Visible = False
        '
        'lblCount
        '
        Me.lblCount.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCount.Location = New System.Drawing.Point(17, 93)
        Me.lblCount.Name = "lblCount"
        Me.lblCount.Size = New System.Drawing.Size(208, 31)
        Me.lblCount.TabIndex = 12
        Me.lblCount.Text = "Total Addresses : 0"
        Me.lblCount.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmdEditMax
        '
        Me.cmdEditMax.Image = My.Resources.Resources.PencilSmall
        Me.cmdEditMax.Location = New System.Drawing.Point(461, 25)
        Me.cmdEditMax.Name = "cmdEditMax"
        Me.cmdEditMax.Size = New System.Drawing.Size(26, 26)
        Me.cmdEditMax.TabIndex = 1
        Me.ToolTip1.SetToolTip(Me.cmdEditMax, "Edit Max Range")
        '
        'cmdAddMax
        '
        Me.cmdAddMax.Image = My.Resources.Resources.GreenPlusSmall
        Me.cmdAddMax.Location = New System.Drawing.Point(429, 25)
        Me.cmdAddMax.Name = "cmdAddMax"
        Me.cmdAddMax.Size = New System.Drawing.Size(26, 26)
        Me.cmdAddMax.TabIndex = 0
        Me.ToolTip1.SetToolTip(Me.cmdAddMax, "Add Max Range")
        '
        'lblTo
        '
        Me.lblTo.Location = New System.Drawing.Point(190, 65)
        Me.lblTo.Name = "lblTo"
        Me.lblTo.Size = New System.Drawing.Size(35, 20)
        Me.lblTo.TabIndex = 11
        Me.lblTo.Text = "To"
        Me.lblTo.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtUpper
        '
        Me.txtUpper.Location = New System.Drawing.Point(231, 65)
        Me.txtUpper.MaxLength = 15
        Me.txtUpper.Name = "txtUpper"
        Me.txtUpper.Size = New System.Drawing.Size(169, 20)
        Me.txtUpper.TabIndex = 3
        '
        'txtLower
        '
        Me.txtLower.Location = New System.Drawing.Point(17, 65)
        Me.txtLower.MaxLength = 15
        Me.txtLower.Name = "txtLower"
        Me.txtLower.Size = New System.Drawing.Size(169, 20)
        Me.txtLower.TabIndex = 2
        '
        'cmdDelete
        '
        Me.cmdDelete.Location = New System.Drawing.Point(318, 96)
        Me.cmdDelete.Name = "cmdDelete"
        Me.cmdDelete.Size = New System.Drawing.Size(82, 25)
        Me.cmdDelete.TabIndex = 7
        Me.cmdDelete.Text = "Delete"
        '
        'cmdDeleteAll
        '
        Me.cmdDeleteAll.Location = New System.Drawing.Point(405, 96)
        Me.cmdDeleteAll.Name = "cmdDeleteAll"
        Me.cmdDeleteAll.Size = New System.Drawing.Size(82, 25)
        Me.cmdDeleteAll.TabIndex = 8
        Me.cmdDeleteAll.Text = "Delete All"
        '
        'cmdAdd
        '
        Me.cmdAdd.Location = New System.Drawing.Point(405, 63)
        Me.cmdAdd.Name = "cmdAdd"
        Me.cmdAdd.Size = New System.Drawing.Size(82, 25)
        Me.cmdAdd.TabIndex = 4
        Me.cmdAdd.Text = "Add"
        '
        'lblMaxRange
        '
        Me.lblMaxRange.Location = New System.Drawing.Point(17, 20)
        Me.lblMaxRange.Name = "lblMaxRange"
        Me.lblMaxRange.Size = New System.Drawing.Size(406, 37)
        Me.lblMaxRange.TabIndex = 10
        Me.lblMaxRange.Text = "Max Range : Unknown - ( 0 Addresses )"
        Me.lblMaxRange.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'dg1
        '
        Me.dg1.AllowUserToAddRows = False
        Me.dg1.AllowUserToDeleteRows = False
        Me.dg1.AllowUserToResizeColumns = False
        Me.dg1.AllowUserToResizeRows = False
        Me.dg1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dg1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colLower, Me.colUpper, Me.colPrimary, Me.colRouter, Me.colSecond})
        Me.dg1.Location = New System.Drawing.Point(17, 131)
        Me.dg1.Name = "dg1"
        Me.dg1.RowHeadersVisible = False
        Me.dg1.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.dg1.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dg1.Size = New System.Drawing.Size(470, 111)
        Me.dg1.StandardTab = True
        Me.dg1.TabIndex = 6
        '
        'colLower
        '
        Me.colLower.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colLower.HeaderText = "Lower Address"
        Me.colLower.MaxInputLength = 15
        Me.colLower.MinimumWidth = 110
        Me.colLower.Name = "colLower"
        Me.colLower.ReadOnly = True
        Me.colLower.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'colUpper
        '
        Me.colUpper.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colUpper.HeaderText = "Upper Address"
        Me.colUpper.MaxInputLength = 15
        Me.colUpper.MinimumWidth = 110
        Me.colUpper.Name = "colUpper"
        Me.colUpper.ReadOnly = True
        Me.colUpper.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'colPrimary
        '
        Me.colPrimary.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.ColumnHeader
        Me.colPrimary.HeaderText = "Primary"
        Me.colPrimary.MinimumWidth = 80
        Me.colPrimary.Name = "colPrimary"
        Me.colPrimary.Width = 80
        '
        'colRouter
        '
        Me.colRouter.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.ColumnHeader
        Me.colRouter.HeaderText = "UTM Router"
        Me.colRouter.MinimumWidth = 80
        Me.colRouter.Name = "colRouter"
        Me.colRouter.Width = 80
        '
        'colSecond
        '
        Me.colSecond.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.ColumnHeader
        Me.colSecond.HeaderText = "Secondary"
        Me.colSecond.MinimumWidth = 80
        Me.colSecond.Name = "colSecond"
        Me.colSecond.Width = 80
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(175, 512)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(73, 25)
        Me.cmdCancel.TabIndex = 3
        Me.cmdCancel.Text = "&Cancel"
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(96, 512)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(73, 25)
        Me.cmdOK.TabIndex = 2
        Me.cmdOK.Text = "&OK"
        '
        'Frame1
        '
        Me.Frame1.Controls.Add(Me.chkActive)
        Me.Frame1.Controls.Add(Me.chkSecondary)
        Me.Frame1.Controls.Add(Me.chkRouter)
        Me.Frame1.Controls.Add(Me.chkPrimary)
        Me.Frame1.Controls.Add(Me.lblScanPorts)
        Me.Frame1.Controls.Add(Me.txtAddress)
        Me.Frame1.Controls.Add(Me.cboNetMask)
        Me.Frame1.Controls.Add(Me.txtAltDNS)
        Me.Frame1.Controls.Add(Me.txtPreDNS)
        Me.Frame1.Controls.Add(Me.txtGateway)
        Me.Frame1.Controls.Add(Me.pbDNSInfo)
        Me.Frame1.Controls.Add(Me.lblAltDNS)
        Me.Frame1.Controls.Add(Me.lblPreDNS)
        Me.Frame1.Controls.Add(Me.lblGateway)
        Me.Frame1.Controls.Add(Me.lblNetMask)
        Me.Frame1.Controls.Add(Me.txtDesc)
        Me.Frame1.Controls.Add(Me.lblDesc)
        Me.Frame1.Controls.Add(Me.lblAddress)
        Me.Frame1.Location = New System.Drawing.Point(15, 8)
        Me.Frame1.Name = "Frame1"
        Me.Frame1.Size = New System.Drawing.Size(501, 214)
        Me.Frame1.TabIndex = 0
        Me.Frame1.TabStop = False
        Me.Frame1.Text = "Subnet Information"
        '
        'chkActive
        '
        Me.chkActive.AutoSize = True
        Me.chkActive.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkActive.Location = New System.Drawing.Point(405, 25)
        Me.chkActive.Name = "chkActive"
        Me.chkActive.Size = New System.Drawing.Size(62, 17)
        Me.chkActive.TabIndex = 1
        Me.chkActive.Text = "Active"
        '
        'chkSecondary
        '
        Me.chkSecondary.AutoSize = True
        Me.chkSecondary.Location = New System.Drawing.Point(379, 184)
        Me.chkSecondary.Name = "chkSecondary"
        Me.chkSecondary.Size = New System.Drawing.Size(77, 17)
        Me.chkSecondary.TabIndex = 9
        Me.chkSecondary.Text = "Secondary"
        '
        'chkRouter
        '
        Me.chkRouter.AutoSize = True
        Me.chkRouter.Location = New System.Drawing.Point(253, 184)
        Me.chkRouter.Name = "chkRouter"
        Me.chkRouter.Size = New System.Drawing.Size(85, 17)
        Me.chkRouter.TabIndex = 8
        Me.chkRouter.Text = "UTM Router"
        '
        'chkPrimary
        '
        Me.chkPrimary.AutoSize = True
        Me.chkPrimary.Location = New System.Drawing.Point(152, 184)
        Me.chkPrimary.Name = "chkPrimary"
        Me.chkPrimary.Size = New System.Drawing.Size(60, 17)
        Me.chkPrimary.TabIndex = 7
        Me.chkPrimary.Text = "Primary"
        '
        'lblScanPorts
        '
        Me.lblScanPorts.Location = New System.Drawing.Point(16, 184)
        Me.lblScanPorts.Name = "lblScanPorts"
        Me.lblScanPorts.Size = New System.Drawing.Size(130, 17)
        Me.lblScanPorts.TabIndex = 16
        Me.lblScanPorts.Text = "Unicast Scan Ports:"
        Me.lblScanPorts.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtAddress
        '
        Me.txtAddress.Location = New System.Drawing.Point(152, 49)
        Me.txtAddress.MaxLength = 15
        Me.txtAddress.Name = "txtAddress"
        Me.txtAddress.Size = New System.Drawing.Size(311, 20)
        Me.txtAddress.TabIndex = 2
        '
        'cboNetMask
        '
        Me.cboNetMask.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboNetMask.Location = New System.Drawing.Point(152, 76)
        Me.cboNetMask.Name = "cboNetMask"
        Me.cboNetMask.Size = New System.Drawing.Size(311, 21)
        Me.cboNetMask.TabIndex = 3
        '
        'txtAltDNS
        '
        Me.txtAltDNS.Location = New System.Drawing.Point(152, 154)
        Me.txtAltDNS.MaxLength = 15
        Me.txtAltDNS.Name = "txtAltDNS"
        Me.txtAltDNS.Size = New System.Drawing.Size(311, 20)
        Me.txtAltDNS.TabIndex = 6
        '
        'txtPreDNS
        '
        Me.txtPreDNS.Location = New System.Drawing.Point(152, 128)
        Me.txtPreDNS.MaxLength = 15
        Me.txtPreDNS.Name = "txtPreDNS"
        Me.txtPreDNS.Size = New System.Drawing.Size(311, 20)
        Me.txtPreDNS.TabIndex = 5
        '
        'txtGateway
        '
        Me.txtGateway.Location = New System.Drawing.Point(152, 102)
        Me.txtGateway.MaxLength = 15
        Me.txtGateway.Name = "txtGateway"
        Me.txtGateway.Size = New System.Drawing.Size(311, 20)
        Me.txtGateway.TabIndex = 4
        '
        'pbDNSInfo
        '
        Me.pbDNSInfo.Image = My.Resources.Resources.WarningSmall
        Me.pbDNSInfo.Location = New System.Drawing.Point(472, 140)
        Me.pbDNSInfo.Name = "pbDNSInfo"
        Me.pbDNSInfo.Size = New System.Drawing.Size(16, 16)
        Me.pbDNSInfo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pbDNSInfo.TabIndex = 56
        Me.pbDNSInfo.TabStop = False
        Me.pbDNSInfo.Visible = False
        '
        'lblAltDNS
        '
        Me.lblAltDNS.Location = New System.Drawing.Point(16, 156)
        Me.lblAltDNS.Name = "lblAltDNS"
        Me.lblAltDNS.Size = New System.Drawing.Size(130, 17)
        Me.lblAltDNS.TabIndex = 15
        Me.lblAltDNS.Text = "Alternate DNS Server:"
        Me.lblAltDNS.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblPreDNS
        '
        Me.lblPreDNS.Location = New System.Drawing.Point(16, 130)
        Me.lblPreDNS.Name = "lblPreDNS"
        Me.lblPreDNS.Size = New System.Drawing.Size(130, 17)
        Me.lblPreDNS.TabIndex = 14
        Me.lblPreDNS.Text = "Preferred DNS Server:"
        Me.lblPreDNS.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblGateway
        '
        Me.lblGateway.Location = New System.Drawing.Point(16, 104)
        Me.lblGateway.Name = "lblGateway"
        Me.lblGateway.Size = New System.Drawing.Size(130, 17)
        Me.lblGateway.TabIndex = 13
        Me.lblGateway.Text = "Gateway IP Address:"
        Me.lblGateway.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblNetMask
        '
        Me.lblNetMask.Location = New System.Drawing.Point(16, 78)
        Me.lblNetMask.Name = "lblNetMask"
        Me.lblNetMask.Size = New System.Drawing.Size(130, 17)
        Me.lblNetMask.TabIndex = 12
        Me.lblNetMask.Text = "Subnet Mask:"
        Me.lblNetMask.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtDesc
        '
        Me.txtDesc.Location = New System.Drawing.Point(152, 23)
        Me.txtDesc.MaxLength = 20
        Me.txtDesc.Name = "txtDesc"
        Me.txtDesc.Size = New System.Drawing.Size(245, 20)
        Me.txtDesc.TabIndex = 0
        '
        'lblDesc
        '
        Me.lblDesc.Location = New System.Drawing.Point(16, 25)
        Me.lblDesc.Name = "lblDesc"
        Me.lblDesc.Size = New System.Drawing.Size(130, 17)
        Me.lblDesc.TabIndex = 10
        Me.lblDesc.Text = "Description:"
        Me.lblDesc.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblAddress
        '
        Me.lblAddress.Location = New System.Drawing.Point(16, 52)
        Me.lblAddress.Name = "lblAddress"
        Me.lblAddress.Size = New System.Drawing.Size(130, 17)
        Me.lblAddress.TabIndex = 11
        Me.lblAddress.Text = "Network Address:"
        Me.lblAddress.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmdOKModify
        '
        Me.cmdOKModify.Location = New System.Drawing.Point(292, 512)
        Me.cmdOKModify.Name = "cmdOKModify"
        Me.cmdOKModify.Size = New System.Drawing.Size(142, 25)
        Me.cmdOKModify.TabIndex = 4
        Me.cmdOKModify.Text = "OK + &Modify Devices"
        Me.cmdOKModify.UseVisualStyleBackColor = True
        '
        'cmdLegacy
        '
        Me.cmdLegacy.Image = My.Resources.Resources.RecycleSmall
        Me.cmdLegacy.Location = New System.Drawing.Point(490, 511)
        Me.cmdLegacy.Name = "cmdLegacy"
        Me.cmdLegacy.Size = New System.Drawing.Size(26, 26)
        Me.cmdLegacy.TabIndex = 5
        Me.ToolTip1.SetToolTip(Me.cmdLegacy, "Remove Legacy Settings")
        Me.cmdLegacy.Visible = False
        '
        'frmSubnet
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(531, 546)
        Me.Controls.Add(Me.cmdLegacy)
        Me.Controls.Add(Me.frameRanges)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.Frame1)
        Me.Controls.Add(Me.cmdOKModify)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSubnet"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Subnet Configuration"
        Me.frameRanges.ResumeLayout(False)
        Me.frameRanges.PerformLayout()
        CType(Me.dg1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Frame1.ResumeLayout(False)
        Me.Frame1.PerformLayout()
        CType(Me.pbDNSInfo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class
