<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCSR
	Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		Try
			If disposing Then
				If Not components Is Nothing Then
					components.Dispose()
				End If
			End If
		Finally
			MyBase.Dispose(disposing)
		End Try
	End Sub

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
	Friend WithEvents gbMain As System.Windows.Forms.GroupBox
	Friend WithEvents txtSubAltNames As System.Windows.Forms.TextBox
	Friend WithEvents lblSubAltNames As System.Windows.Forms.Label
	Friend WithEvents txtCountry As System.Windows.Forms.TextBox
	Friend WithEvents lblCountry As System.Windows.Forms.Label
	Friend WithEvents txtState As System.Windows.Forms.TextBox
	Friend WithEvents lblState As System.Windows.Forms.Label
	Friend WithEvents txtCity As System.Windows.Forms.TextBox
	Friend WithEvents lblCity As System.Windows.Forms.Label
	Friend WithEvents txtOrgUnit As System.Windows.Forms.TextBox
	Friend WithEvents lblOrgUnit As System.Windows.Forms.Label
	Friend WithEvents txtOrgName As System.Windows.Forms.TextBox
	Friend WithEvents lblOrgName As System.Windows.Forms.Label
	Friend WithEvents txtCommonName As System.Windows.Forms.TextBox
	Friend WithEvents lblCommonName As System.Windows.Forms.Label
	Friend WithEvents txtDescription As System.Windows.Forms.TextBox
	Friend WithEvents lblDescription As System.Windows.Forms.Label
	Friend WithEvents cmdAdd As System.Windows.Forms.Button
	Friend WithEvents cmdUpdate As System.Windows.Forms.Button
	Friend WithEvents cmdDelete As System.Windows.Forms.Button
	Friend WithEvents lblLocation As System.Windows.Forms.Label
	Friend WithEvents txtLocation As System.Windows.Forms.TextBox
	Friend WithEvents cmdBrowse As System.Windows.Forms.Button
	Friend WithEvents lv1 As System.Windows.Forms.ListView
	Friend WithEvents chName As System.Windows.Forms.ColumnHeader
	Friend WithEvents chAddr As System.Windows.Forms.ColumnHeader
	Friend WithEvents chType As System.Windows.Forms.ColumnHeader
	Friend WithEvents chStatus As System.Windows.Forms.ColumnHeader
	Friend WithEvents cmdGenerate As System.Windows.Forms.Button
	Friend WithEvents cmdClose As System.Windows.Forms.Button
	Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
	Friend WithEvents StatusLabelMsg As System.Windows.Forms.ToolStripStatusLabel
	Friend WithEvents cmdCancel As System.Windows.Forms.ToolStripDropDownButton
	Friend WithEvents lbEntries As System.Windows.Forms.ListBox
	Friend WithEvents lblSaved As System.Windows.Forms.Label
	Friend WithEvents chMac As System.Windows.Forms.ColumnHeader
	Friend WithEvents PanelEntries As System.Windows.Forms.Panel
	Friend WithEvents cmdNone As System.Windows.Forms.Button
	Friend WithEvents cmdAll As System.Windows.Forms.Button
	Friend WithEvents FBD1 As System.Windows.Forms.FolderBrowserDialog
	Friend WithEvents cmdDeleteAll As System.Windows.Forms.Button
	Friend WithEvents cmdOpen As System.Windows.Forms.Button
	Friend WithEvents chkAutoSave As System.Windows.Forms.CheckBox
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.gbMain = New System.Windows.Forms.GroupBox()
        Me.txtSubAltNames = New System.Windows.Forms.TextBox()
        Me.txtCountry = New System.Windows.Forms.TextBox()
        Me.txtState = New System.Windows.Forms.TextBox()
        Me.txtCity = New System.Windows.Forms.TextBox()
        Me.txtOrgUnit = New System.Windows.Forms.TextBox()
        Me.txtOrgName = New System.Windows.Forms.TextBox()
        Me.txtDescription = New System.Windows.Forms.TextBox()
        Me.txtCommonName = New System.Windows.Forms.TextBox()
        Me.lblSubAltNames = New System.Windows.Forms.Label()
        Me.lblCountry = New System.Windows.Forms.Label()
        Me.lblState = New System.Windows.Forms.Label()
        Me.lblCity = New System.Windows.Forms.Label()
        Me.lblOrgUnit = New System.Windows.Forms.Label()
        Me.lblOrgName = New System.Windows.Forms.Label()
        Me.lblDescription = New System.Windows.Forms.Label()
        Me.lblCommonName = New System.Windows.Forms.Label()
        Me.cmdAdd = New System.Windows.Forms.Button()
        Me.cmdUpdate = New System.Windows.Forms.Button()
        Me.cmdDelete = New System.Windows.Forms.Button()
        Me.lblLocation = New System.Windows.Forms.Label()
        Me.txtLocation = New System.Windows.Forms.TextBox()
        Me.cmdBrowse = New System.Windows.Forms.Button()
        Me.lv1 = New System.Windows.Forms.ListView()
        Me.chName = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.chMac = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.chAddr = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.chType = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.chStatus = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.cmdGenerate = New System.Windows.Forms.Button()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.StatusLabelMsg = New System.Windows.Forms.ToolStripStatusLabel()
        Me.cmdCancel = New System.Windows.Forms.ToolStripDropDownButton()
        Me.lbEntries = New System.Windows.Forms.ListBox()
        Me.lblSaved = New System.Windows.Forms.Label()
        Me.PanelEntries = New System.Windows.Forms.Panel()
        Me.cmdDeleteAll = New System.Windows.Forms.Button()
        Me.cmdNone = New System.Windows.Forms.Button()
        Me.cmdAll = New System.Windows.Forms.Button()
        Me.FBD1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.cmdOpen = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.chkAutoSave = New System.Windows.Forms.CheckBox()
        Me.gbMain.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.PanelEntries.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbMain
        '
        Me.gbMain.Controls.Add(Me.txtSubAltNames)
        Me.gbMain.Controls.Add(Me.txtCountry)
        Me.gbMain.Controls.Add(Me.txtState)
        Me.gbMain.Controls.Add(Me.txtCity)
        Me.gbMain.Controls.Add(Me.txtOrgUnit)
        Me.gbMain.Controls.Add(Me.txtOrgName)
        Me.gbMain.Controls.Add(Me.txtDescription)
        Me.gbMain.Controls.Add(Me.txtCommonName)
        Me.gbMain.Controls.Add(Me.lblSubAltNames)
        Me.gbMain.Controls.Add(Me.lblCountry)
        Me.gbMain.Controls.Add(Me.lblState)
        Me.gbMain.Controls.Add(Me.lblCity)
        Me.gbMain.Controls.Add(Me.lblOrgUnit)
        Me.gbMain.Controls.Add(Me.lblOrgName)
        Me.gbMain.Controls.Add(Me.lblDescription)
        Me.gbMain.Controls.Add(Me.lblCommonName)
        Me.gbMain.Location = New System.Drawing.Point(12, 8)
        Me.gbMain.Name = "gbMain"
        Me.gbMain.Size = New System.Drawing.Size(535, 240)
        Me.gbMain.TabIndex = 0
        Me.gbMain.TabStop = False
        '
        'txtSubAltNames
        '
        Me.txtSubAltNames.Location = New System.Drawing.Point(212, 178)
        Me.txtSubAltNames.Name = "txtSubAltNames"
        Me.txtSubAltNames.Size = New System.Drawing.Size(308, 20)
        Me.txtSubAltNames.TabIndex = 6
        '
        'txtCountry
        '
        Me.txtCountry.Location = New System.Drawing.Point(212, 152)
        Me.txtCountry.Name = "txtCountry"
        Me.txtCountry.Size = New System.Drawing.Size(308, 20)
        Me.txtCountry.TabIndex = 5
        '
        'txtState
        '
        Me.txtState.Location = New System.Drawing.Point(212, 126)
        Me.txtState.Name = "txtState"
        Me.txtState.Size = New System.Drawing.Size(308, 20)
        Me.txtState.TabIndex = 4
        '
        'txtCity
        '
        Me.txtCity.Location = New System.Drawing.Point(212, 100)
        Me.txtCity.Name = "txtCity"
        Me.txtCity.Size = New System.Drawing.Size(308, 20)
        Me.txtCity.TabIndex = 3
        '
        'txtOrgUnit
        '
        Me.txtOrgUnit.Location = New System.Drawing.Point(212, 74)
        Me.txtOrgUnit.Name = "txtOrgUnit"
        Me.txtOrgUnit.Size = New System.Drawing.Size(308, 20)
        Me.txtOrgUnit.TabIndex = 2
        '
        'txtOrgName
        '
        Me.txtOrgName.Location = New System.Drawing.Point(212, 48)
        Me.txtOrgName.Name = "txtOrgName"
        Me.txtOrgName.Size = New System.Drawing.Size(308, 20)
        Me.txtOrgName.TabIndex = 1
        '
        'txtDescription
        '
        Me.txtDescription.Location = New System.Drawing.Point(212, 204)
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.Size = New System.Drawing.Size(308, 20)
        Me.txtDescription.TabIndex = 7
        '
        'txtCommonName
        '
        Me.txtCommonName.Location = New System.Drawing.Point(212, 22)
        Me.txtCommonName.Name = "txtCommonName"
        Me.txtCommonName.Size = New System.Drawing.Size(308, 20)
        Me.txtCommonName.TabIndex = 0
        '
        'lblSubAltNames
        '
        Me.lblSubAltNames.AutoSize = True
        Me.lblSubAltNames.Location = New System.Drawing.Point(13, 182)
        Me.lblSubAltNames.Name = "lblSubAltNames"
        Me.lblSubAltNames.Size = New System.Drawing.Size(172, 13)
        Me.lblSubAltNames.TabIndex = 14
        Me.lblSubAltNames.Text = "Subject Alternative Names: ( SAN )"
        '
        'lblCountry
        '
        Me.lblCountry.AutoSize = True
        Me.lblCountry.Location = New System.Drawing.Point(13, 156)
        Me.lblCountry.Name = "lblCountry"
        Me.lblCountry.Size = New System.Drawing.Size(75, 13)
        Me.lblCountry.TabIndex = 13
        Me.lblCountry.Text = "Country: ( C ) *"
        '
        'lblState
        '
        Me.lblState.AutoSize = True
        Me.lblState.Location = New System.Drawing.Point(13, 130)
        Me.lblState.Name = "lblState"
        Me.lblState.Size = New System.Drawing.Size(124, 13)
        Me.lblState.TabIndex = 12
        Me.lblState.Text = "State / Province: ( ST ) *"
        '
        'lblCity
        '
        Me.lblCity.AutoSize = True
        Me.lblCity.Location = New System.Drawing.Point(13, 104)
        Me.lblCity.Name = "lblCity"
        Me.lblCity.Size = New System.Drawing.Size(133, 13)
        Me.lblCity.TabIndex = 11
        Me.lblCity.Text = "City / Locality Name: ( L ) *"
        '
        'lblOrgUnit
        '
        Me.lblOrgUnit.AutoSize = True
        Me.lblOrgUnit.Location = New System.Drawing.Point(13, 78)
        Me.lblOrgUnit.Name = "lblOrgUnit"
        Me.lblOrgUnit.Size = New System.Drawing.Size(161, 13)
        Me.lblOrgUnit.TabIndex = 10
        Me.lblOrgUnit.Text = "Organizational Unit Name: ( OU )"
        '
        'lblOrgName
        '
        Me.lblOrgName.AutoSize = True
        Me.lblOrgName.Location = New System.Drawing.Point(13, 52)
        Me.lblOrgName.Name = "lblOrgName"
        Me.lblOrgName.Size = New System.Drawing.Size(130, 13)
        Me.lblOrgName.TabIndex = 9
        Me.lblOrgName.Text = "Organization Name: ( O ) *"
        '
        'lblDescription
        '
        Me.lblDescription.AutoSize = True
        Me.lblDescription.Location = New System.Drawing.Point(13, 208)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.Size = New System.Drawing.Size(129, 13)
        Me.lblDescription.TabIndex = 15
        Me.lblDescription.Text = "Optional Tool Description:"
        '
        'lblCommonName
        '
        Me.lblCommonName.AutoSize = True
        Me.lblCommonName.Location = New System.Drawing.Point(13, 26)
        Me.lblCommonName.Name = "lblCommonName"
        Me.lblCommonName.Size = New System.Drawing.Size(119, 13)
        Me.lblCommonName.TabIndex = 8
        Me.lblCommonName.Text = "Common Name: ( CN ) *"
        '
        'cmdAdd
        '
        Me.cmdAdd.Location = New System.Drawing.Point(6, 195)
        Me.cmdAdd.Name = "cmdAdd"
        Me.cmdAdd.Size = New System.Drawing.Size(72, 23)
        Me.cmdAdd.TabIndex = 2
        Me.cmdAdd.Text = "Add"
        '
        'cmdUpdate
        '
        Me.cmdUpdate.Location = New System.Drawing.Point(84, 195)
        Me.cmdUpdate.Name = "cmdUpdate"
        Me.cmdUpdate.Size = New System.Drawing.Size(72, 23)
        Me.cmdUpdate.TabIndex = 3
        Me.cmdUpdate.Text = "Update"
        '
        'cmdDelete
        '
        Me.cmdDelete.Location = New System.Drawing.Point(162, 195)
        Me.cmdDelete.Name = "cmdDelete"
        Me.cmdDelete.Size = New System.Drawing.Size(72, 23)
        Me.cmdDelete.TabIndex = 4
        Me.cmdDelete.Text = "Delete"
        '
        'lblLocation
        '
        Me.lblLocation.AutoSize = True
        Me.lblLocation.Location = New System.Drawing.Point(138, 264)
        Me.lblLocation.Name = "lblLocation"
        Me.lblLocation.Size = New System.Drawing.Size(76, 13)
        Me.lblLocation.TabIndex = 11
        Me.lblLocation.Text = "CSR Location:"
        '
        'txtLocation
        '
        Me.txtLocation.Location = New System.Drawing.Point(224, 260)
        Me.txtLocation.Name = "txtLocation"
        Me.txtLocation.ReadOnly = True
        Me.txtLocation.Size = New System.Drawing.Size(336, 20)
        Me.txtLocation.TabIndex = 4
        '
        'cmdBrowse
        '
        Me.cmdBrowse.Image = My.Resources.Resources.OpenFolderSmall
        Me.cmdBrowse.Location = New System.Drawing.Point(566, 255)
        Me.cmdBrowse.Name = "cmdBrowse"
        Me.cmdBrowse.Size = New System.Drawing.Size(30, 30)
        Me.cmdBrowse.TabIndex = 5
        Me.ToolTip1.SetToolTip(Me.cmdBrowse, "Browse For Folder")
        '
        'lv1
        '
        Me.lv1.CheckBoxes = True
        Me.lv1.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chName, Me.chMac, Me.chAddr, Me.chType, Me.chStatus})
        Me.lv1.FullRowSelect = True
        Me.lv1.HideSelection = False
        Me.lv1.Location = New System.Drawing.Point(12, 292)
        Me.lv1.Name = "lv1"
        Me.lv1.Size = New System.Drawing.Size(776, 198)
        Me.lv1.TabIndex = 7
        Me.lv1.UseCompatibleStateImageBehavior = False
        Me.lv1.View = System.Windows.Forms.View.Details
        '
        'chName
        '
        Me.chName.Text = "Name"
        Me.chName.Width = 160
        '
        'chMac
        '
        Me.chMac.Text = "MAC Address"
        Me.chMac.Width = 120
        '
        'chAddr
        '
        Me.chAddr.Text = "IP Address"
        Me.chAddr.Width = 110
        '
        'chType
        '
        Me.chType.Text = "Type"
        Me.chType.Width = 150
        '
        'chStatus
        '
        Me.chStatus.Text = "Status"
        Me.chStatus.Width = 230
        '
        'cmdGenerate
        '
        Me.cmdGenerate.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdGenerate.Location = New System.Drawing.Point(638, 259)
        Me.cmdGenerate.Name = "cmdGenerate"
        Me.cmdGenerate.Size = New System.Drawing.Size(72, 23)
        Me.cmdGenerate.TabIndex = 8
        Me.cmdGenerate.Text = "Generate"
        '
        'cmdClose
        '
        Me.cmdClose.Location = New System.Drawing.Point(716, 259)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(72, 23)
        Me.cmdClose.TabIndex = 9
        Me.cmdClose.Text = "Close"
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StatusLabelMsg, Me.cmdCancel})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 507)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(800, 22)
        Me.StatusStrip1.SizingGrip = False
        Me.StatusStrip1.TabIndex = 10
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'StatusLabelMsg
        '
        Me.StatusLabelMsg.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StatusLabelMsg.Name = "StatusLabelMsg"
        Me.StatusLabelMsg.Padding = New System.Windows.Forms.Padding(4)
        Me.StatusLabelMsg.Size = New System.Drawing.Size(714, 17)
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
        'lbEntries
        '
        Me.lbEntries.HorizontalScrollbar = True
        Me.lbEntries.Location = New System.Drawing.Point(6, 31)
        Me.lbEntries.Name = "lbEntries"
        Me.lbEntries.Size = New System.Drawing.Size(228, 160)
        Me.lbEntries.TabIndex = 0
        '
        'lblSaved
        '
        Me.lblSaved.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSaved.Location = New System.Drawing.Point(6, 9)
        Me.lblSaved.Name = "lblSaved"
        Me.lblSaved.Size = New System.Drawing.Size(198, 15)
        Me.lblSaved.TabIndex = 6
        Me.lblSaved.Text = "Saved Request Settings"
        Me.lblSaved.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'PanelEntries
        '
        Me.PanelEntries.Controls.Add(Me.chkAutoSave)
        Me.PanelEntries.Controls.Add(Me.cmdDeleteAll)
        Me.PanelEntries.Controls.Add(Me.lblSaved)
        Me.PanelEntries.Controls.Add(Me.lbEntries)
        Me.PanelEntries.Controls.Add(Me.cmdAdd)
        Me.PanelEntries.Controls.Add(Me.cmdUpdate)
        Me.PanelEntries.Controls.Add(Me.cmdDelete)
        Me.PanelEntries.Location = New System.Drawing.Point(554, 4)
        Me.PanelEntries.Name = "PanelEntries"
        Me.PanelEntries.Size = New System.Drawing.Size(240, 248)
        Me.PanelEntries.TabIndex = 1
        '
        'cmdDeleteAll
        '
        Me.cmdDeleteAll.Image = My.Resources.Resources.RecycleSmall
        Me.cmdDeleteAll.Location = New System.Drawing.Point(208, 3)
        Me.cmdDeleteAll.Name = "cmdDeleteAll"
        Me.cmdDeleteAll.Size = New System.Drawing.Size(26, 26)
        Me.cmdDeleteAll.TabIndex = 1
        Me.ToolTip1.SetToolTip(Me.cmdDeleteAll, "Delete All")
        '
        'cmdNone
        '
        Me.cmdNone.Location = New System.Drawing.Point(72, 259)
        Me.cmdNone.Name = "cmdNone"
        Me.cmdNone.Size = New System.Drawing.Size(54, 23)
        Me.cmdNone.TabIndex = 3
        Me.cmdNone.Text = "None"
        '
        'cmdAll
        '
        Me.cmdAll.Location = New System.Drawing.Point(12, 259)
        Me.cmdAll.Name = "cmdAll"
        Me.cmdAll.Size = New System.Drawing.Size(54, 23)
        Me.cmdAll.TabIndex = 2
        Me.cmdAll.Text = "All"
        '
        'cmdOpen
        '
        Me.cmdOpen.Image = My.Resources.Resources.OpenShortcutSmall
        Me.cmdOpen.Location = New System.Drawing.Point(602, 255)
        Me.cmdOpen.Name = "cmdOpen"
        Me.cmdOpen.Size = New System.Drawing.Size(30, 30)
        Me.cmdOpen.TabIndex = 6
        Me.ToolTip1.SetToolTip(Me.cmdOpen, "Open Folder")
        '
        'chkAutoSave
        '
        Me.chkAutoSave.AutoSize = True
        Me.chkAutoSave.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkAutoSave.Location = New System.Drawing.Point(6, 225)
        Me.chkAutoSave.Name = "chkAutoSave"
        Me.chkAutoSave.Size = New System.Drawing.Size(202, 17)
        Me.chkAutoSave.TabIndex = 5
        Me.chkAutoSave.Text = "Auto save settings after generation"
        '
        'frmCSR
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(800, 529)
        Me.Controls.Add(Me.cmdOpen)
        Me.Controls.Add(Me.cmdNone)
        Me.Controls.Add(Me.cmdAll)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.cmdGenerate)
        Me.Controls.Add(Me.lv1)
        Me.Controls.Add(Me.cmdBrowse)
        Me.Controls.Add(Me.txtLocation)
        Me.Controls.Add(Me.gbMain)
        Me.Controls.Add(Me.lblLocation)
        Me.Controls.Add(Me.PanelEntries)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmCSR"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Certificate Signing Request"
        Me.gbMain.ResumeLayout(False)
        Me.gbMain.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.PanelEntries.ResumeLayout(False)
        Me.PanelEntries.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

#End Region

End Class
