<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmStaticCache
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
	Friend WithEvents lblConflicts As System.Windows.Forms.Label
	Friend WithEvents lvConflicts As System.Windows.Forms.ListView
	Friend WithEvents ColumnConfBox As System.Windows.Forms.ColumnHeader
	Friend WithEvents txtDialCode As System.Windows.Forms.TextBox
	Friend WithEvents lblDialCode As System.Windows.Forms.Label
	Friend WithEvents cmdDeleteAll As System.Windows.Forms.Button
	Friend WithEvents cmdClose As System.Windows.Forms.Button
	Friend WithEvents cmdAdd As System.Windows.Forms.Button
	Friend WithEvents cmdUpdate As System.Windows.Forms.Button
	Friend WithEvents cmdDelete As System.Windows.Forms.Button
	Friend WithEvents lvCodes As System.Windows.Forms.ListView
	Friend WithEvents ColumnDialCode As System.Windows.Forms.ColumnHeader
	Friend WithEvents ColumnIP As System.Windows.Forms.ColumnHeader
	Friend WithEvents ColumnChannel As System.Windows.Forms.ColumnHeader
	Friend WithEvents ColumnDevType As System.Windows.Forms.ColumnHeader
	Friend WithEvents ColumnConfIP As System.Windows.Forms.ColumnHeader
	Friend WithEvents ColumnConfChannel As System.Windows.Forms.ColumnHeader
	Friend WithEvents ColumnConfDevType As System.Windows.Forms.ColumnHeader
	Friend WithEvents lblDevType As System.Windows.Forms.Label
	Friend WithEvents lblChannel As System.Windows.Forms.Label
	Friend WithEvents cboChannel As System.Windows.Forms.ComboBox
	Friend WithEvents cboDevType As System.Windows.Forms.ComboBox
	Friend WithEvents cmdSelect As System.Windows.Forms.Button
	Friend WithEvents lblIPAddr As System.Windows.Forms.Label
	Friend WithEvents txtIPAddr As System.Windows.Forms.TextBox
	Friend WithEvents cmdRebuild As System.Windows.Forms.Button
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.lblConflicts = New System.Windows.Forms.Label
		Me.lvConflicts = New System.Windows.Forms.ListView
		Me.ColumnConfBox = New System.Windows.Forms.ColumnHeader
		Me.ColumnConfIP = New System.Windows.Forms.ColumnHeader
		Me.ColumnConfChannel = New System.Windows.Forms.ColumnHeader
		Me.ColumnConfDevType = New System.Windows.Forms.ColumnHeader
		Me.lblIPAddr = New System.Windows.Forms.Label
		Me.txtDialCode = New System.Windows.Forms.TextBox
		Me.lblDialCode = New System.Windows.Forms.Label
		Me.cmdDeleteAll = New System.Windows.Forms.Button
		Me.cmdClose = New System.Windows.Forms.Button
		Me.cmdAdd = New System.Windows.Forms.Button
		Me.cmdUpdate = New System.Windows.Forms.Button
		Me.cmdDelete = New System.Windows.Forms.Button
		Me.lvCodes = New System.Windows.Forms.ListView
		Me.ColumnDialCode = New System.Windows.Forms.ColumnHeader
		Me.ColumnIP = New System.Windows.Forms.ColumnHeader
		Me.ColumnChannel = New System.Windows.Forms.ColumnHeader
		Me.ColumnDevType = New System.Windows.Forms.ColumnHeader
		Me.txtIPAddr = New System.Windows.Forms.TextBox
		Me.lblDevType = New System.Windows.Forms.Label
		Me.lblChannel = New System.Windows.Forms.Label
		Me.cboChannel = New System.Windows.Forms.ComboBox
		Me.cboDevType = New System.Windows.Forms.ComboBox
		Me.cmdSelect = New System.Windows.Forms.Button
		Me.cmdRebuild = New System.Windows.Forms.Button
		Me.SuspendLayout()
		'
		'lblConflicts
		'
		Me.lblConflicts.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblConflicts.Location = New System.Drawing.Point(16, 256)
		Me.lblConflicts.Name = "lblConflicts"
		Me.lblConflicts.Size = New System.Drawing.Size(528, 40)
		Me.lblConflicts.TabIndex = 17
		Me.lblConflicts.Text = "The following conflicting values for this entry were found.  Please select or ent" & _
			"er the values that should be used to resolve the conflicts."
		Me.lblConflicts.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'lvConflicts
		'
		Me.lvConflicts.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnConfBox, Me.ColumnConfIP, Me.ColumnConfChannel, Me.ColumnConfDevType})
		Me.lvConflicts.FullRowSelect = True
		Me.lvConflicts.HideSelection = False
		Me.lvConflicts.Location = New System.Drawing.Point(16, 304)
		Me.lvConflicts.MultiSelect = False
		Me.lvConflicts.Name = "lvConflicts"
		Me.lvConflicts.Size = New System.Drawing.Size(528, 144)
		Me.lvConflicts.TabIndex = 11
		Me.lvConflicts.UseCompatibleStateImageBehavior = False
		Me.lvConflicts.View = System.Windows.Forms.View.Details
		'
		'ColumnConfBox
		'
		Me.ColumnConfBox.Text = "Device"
		Me.ColumnConfBox.Width = 157
		'
		'ColumnConfIP
		'
		Me.ColumnConfIP.Text = "IP Address"
		Me.ColumnConfIP.Width = 123
		'
		'ColumnConfChannel
		'
		Me.ColumnConfChannel.Text = "Channel"
		Me.ColumnConfChannel.Width = 62
		'
		'ColumnConfDevType
		'
		Me.ColumnConfDevType.Text = "Type"
		Me.ColumnConfDevType.Width = 182
		'
		'lblIPAddr
		'
		Me.lblIPAddr.Location = New System.Drawing.Point(248, 20)
		Me.lblIPAddr.Name = "lblIPAddr"
		Me.lblIPAddr.Size = New System.Drawing.Size(80, 16)
		Me.lblIPAddr.TabIndex = 14
		Me.lblIPAddr.Text = "IP Address:"
		Me.lblIPAddr.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'txtDialCode
		'
		Me.txtDialCode.Location = New System.Drawing.Point(97, 18)
		Me.txtDialCode.MaxLength = 11
		Me.txtDialCode.Name = "txtDialCode"
		Me.txtDialCode.Size = New System.Drawing.Size(135, 20)
		Me.txtDialCode.TabIndex = 0
		'
		'lblDialCode
		'
		Me.lblDialCode.Location = New System.Drawing.Point(17, 18)
		Me.lblDialCode.Name = "lblDialCode"
		Me.lblDialCode.Size = New System.Drawing.Size(71, 20)
		Me.lblDialCode.TabIndex = 13
		Me.lblDialCode.Text = "Dial Code:"
		Me.lblDialCode.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'cmdDeleteAll
		'
		Me.cmdDeleteAll.Location = New System.Drawing.Point(555, 135)
		Me.cmdDeleteAll.Name = "cmdDeleteAll"
		Me.cmdDeleteAll.Size = New System.Drawing.Size(73, 25)
		Me.cmdDeleteAll.TabIndex = 8
		Me.cmdDeleteAll.Text = "Delete A&ll"
		'
		'cmdClose
		'
		Me.cmdClose.Location = New System.Drawing.Point(555, 223)
		Me.cmdClose.Name = "cmdClose"
		Me.cmdClose.Size = New System.Drawing.Size(73, 25)
		Me.cmdClose.TabIndex = 10
		Me.cmdClose.Text = "&Close"
		'
		'cmdAdd
		'
		Me.cmdAdd.Location = New System.Drawing.Point(555, 15)
		Me.cmdAdd.Name = "cmdAdd"
		Me.cmdAdd.Size = New System.Drawing.Size(73, 25)
		Me.cmdAdd.TabIndex = 4
		Me.cmdAdd.Text = "&Add"
		'
		'cmdUpdate
		'
		Me.cmdUpdate.Location = New System.Drawing.Point(555, 55)
		Me.cmdUpdate.Name = "cmdUpdate"
		Me.cmdUpdate.Size = New System.Drawing.Size(73, 25)
		Me.cmdUpdate.TabIndex = 6
		Me.cmdUpdate.Text = "&Update"
		'
		'cmdDelete
		'
		Me.cmdDelete.Location = New System.Drawing.Point(555, 95)
		Me.cmdDelete.Name = "cmdDelete"
		Me.cmdDelete.Size = New System.Drawing.Size(73, 25)
		Me.cmdDelete.TabIndex = 7
		Me.cmdDelete.Text = "&Delete"
		'
		'lvCodes
		'
		Me.lvCodes.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnDialCode, Me.ColumnIP, Me.ColumnChannel, Me.ColumnDevType})
		Me.lvCodes.FullRowSelect = True
		Me.lvCodes.HideSelection = False
		Me.lvCodes.Location = New System.Drawing.Point(18, 88)
		Me.lvCodes.Name = "lvCodes"
		Me.lvCodes.Size = New System.Drawing.Size(526, 160)
		Me.lvCodes.TabIndex = 5
		Me.lvCodes.UseCompatibleStateImageBehavior = False
		Me.lvCodes.View = System.Windows.Forms.View.Details
		'
		'ColumnDialCode
		'
		Me.ColumnDialCode.Text = "Dial Code"
		Me.ColumnDialCode.Width = 157
		'
		'ColumnIP
		'
		Me.ColumnIP.Text = "IP Address"
		Me.ColumnIP.Width = 123
		'
		'ColumnChannel
		'
		Me.ColumnChannel.Text = "Channel"
		Me.ColumnChannel.Width = 62
		'
		'ColumnDevType
		'
		Me.ColumnDevType.Text = "Type"
		Me.ColumnDevType.Width = 180
		'
		'txtIPAddr
		'
		Me.txtIPAddr.Location = New System.Drawing.Point(336, 18)
		Me.txtIPAddr.MaxLength = 15
		Me.txtIPAddr.Name = "txtIPAddr"
		Me.txtIPAddr.Size = New System.Drawing.Size(208, 20)
		Me.txtIPAddr.TabIndex = 1
		'
		'lblDevType
		'
		Me.lblDevType.Location = New System.Drawing.Point(248, 50)
		Me.lblDevType.Name = "lblDevType"
		Me.lblDevType.Size = New System.Drawing.Size(80, 16)
		Me.lblDevType.TabIndex = 16
		Me.lblDevType.Text = "Type:"
		Me.lblDevType.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'lblChannel
		'
		Me.lblChannel.Location = New System.Drawing.Point(17, 48)
		Me.lblChannel.Name = "lblChannel"
		Me.lblChannel.Size = New System.Drawing.Size(71, 20)
		Me.lblChannel.TabIndex = 15
		Me.lblChannel.Text = "Channel:"
		Me.lblChannel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'cboChannel
		'
		Me.cboChannel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cboChannel.Location = New System.Drawing.Point(97, 48)
		Me.cboChannel.Name = "cboChannel"
		Me.cboChannel.Size = New System.Drawing.Size(135, 21)
		Me.cboChannel.TabIndex = 2
		'
		'cboDevType
		'
		Me.cboDevType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cboDevType.Location = New System.Drawing.Point(336, 48)
		Me.cboDevType.MaxDropDownItems = 10
		Me.cboDevType.Name = "cboDevType"
		Me.cboDevType.Size = New System.Drawing.Size(208, 21)
		Me.cboDevType.TabIndex = 3
		'
		'cmdSelect
		'
		Me.cmdSelect.Location = New System.Drawing.Point(555, 351)
		Me.cmdSelect.Name = "cmdSelect"
		Me.cmdSelect.Size = New System.Drawing.Size(73, 25)
		Me.cmdSelect.TabIndex = 12
		Me.cmdSelect.Text = "&Select"
		'
		'cmdRebuild
		'
		Me.cmdRebuild.Location = New System.Drawing.Point(555, 175)
		Me.cmdRebuild.Name = "cmdRebuild"
		Me.cmdRebuild.Size = New System.Drawing.Size(73, 25)
		Me.cmdRebuild.TabIndex = 9
		Me.cmdRebuild.Text = "&Rebuild"
		'
		'frmStaticCache
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(637, 463)
		Me.Controls.Add(Me.cmdRebuild)
		Me.Controls.Add(Me.cmdSelect)
		Me.Controls.Add(Me.cboDevType)
		Me.Controls.Add(Me.cboChannel)
		Me.Controls.Add(Me.lblDevType)
		Me.Controls.Add(Me.lblChannel)
		Me.Controls.Add(Me.txtIPAddr)
		Me.Controls.Add(Me.txtDialCode)
		Me.Controls.Add(Me.lblConflicts)
		Me.Controls.Add(Me.lvConflicts)
		Me.Controls.Add(Me.lblIPAddr)
		Me.Controls.Add(Me.lblDialCode)
		Me.Controls.Add(Me.cmdDeleteAll)
		Me.Controls.Add(Me.cmdClose)
		Me.Controls.Add(Me.cmdAdd)
		Me.Controls.Add(Me.cmdUpdate)
		Me.Controls.Add(Me.cmdDelete)
		Me.Controls.Add(Me.lvCodes)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "frmStaticCache"
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "Phone Book"
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
#End Region 
End Class
