Partial Class frmCodeTranslation
	'Form overrides dispose to clean up the component list.
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing AndAlso components IsNot Nothing Then
			components.Dispose()
		End If
		MyBase.Dispose(disposing)
	End Sub

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Me.lblConflicts = New System.Windows.Forms.Label
		Me.lvConflicts = New System.Windows.Forms.ListView
		Me.ColumnConfBox = New System.Windows.Forms.ColumnHeader
		Me.ColumnConfDest = New System.Windows.Forms.ColumnHeader
		Me.lblDest = New System.Windows.Forms.Label
		Me.txtDialCode = New System.Windows.Forms.TextBox
		Me.lblDialCode = New System.Windows.Forms.Label
		Me.cmdDeleteAll = New System.Windows.Forms.Button
		Me.cmdClose = New System.Windows.Forms.Button
		Me.cmdAdd = New System.Windows.Forms.Button
		Me.cmdUpdate = New System.Windows.Forms.Button
		Me.cmdDelete = New System.Windows.Forms.Button
		Me.lvCodes = New System.Windows.Forms.ListView
		Me.ColumnDialCode = New System.Windows.Forms.ColumnHeader
		Me.ColumnDest = New System.Windows.Forms.ColumnHeader
		Me.txtDest = New System.Windows.Forms.TextBox
		Me.cmdSelect = New System.Windows.Forms.Button
		Me.pbError = New System.Windows.Forms.PictureBox
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
		CType(Me.pbError, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'lblConflicts
		'
		Me.lblConflicts.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblConflicts.Location = New System.Drawing.Point(16, 256)
		Me.lblConflicts.Name = "lblConflicts"
		Me.lblConflicts.Size = New System.Drawing.Size(464, 40)
		Me.lblConflicts.TabIndex = 12
		Me.lblConflicts.Text = "The following conflicting values for this entry were found.  Please select or ent" & _
		"er the values that should be used to resolve the conflicts."
		Me.lblConflicts.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'lvConflicts
		'
		Me.lvConflicts.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnConfBox, Me.ColumnConfDest})
		Me.lvConflicts.FullRowSelect = True
		Me.lvConflicts.HideSelection = False
		Me.lvConflicts.Location = New System.Drawing.Point(16, 304)
		Me.lvConflicts.MultiSelect = False
		Me.lvConflicts.Name = "lvConflicts"
		Me.lvConflicts.Size = New System.Drawing.Size(464, 144)
		Me.lvConflicts.TabIndex = 8
		Me.lvConflicts.UseCompatibleStateImageBehavior = False
		Me.lvConflicts.View = System.Windows.Forms.View.Details
		'
		'ColumnConfBox
		'
		Me.ColumnConfBox.Text = "Device"
		Me.ColumnConfBox.Width = 232
		'
		'ColumnConfDest
		'
		Me.ColumnConfDest.Text = "Destination"
		Me.ColumnConfDest.Width = 228
		'
		'lblDest
		'
		Me.lblDest.Location = New System.Drawing.Point(248, 20)
		Me.lblDest.Name = "lblDest"
		Me.lblDest.Size = New System.Drawing.Size(80, 16)
		Me.lblDest.TabIndex = 11
		Me.lblDest.Text = "Destination:"
		Me.lblDest.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'txtDialCode
		'
		Me.txtDialCode.Location = New System.Drawing.Point(97, 18)
		Me.txtDialCode.MaxLength = 11
		Me.txtDialCode.Name = "txtDialCode"
		Me.txtDialCode.Size = New System.Drawing.Size(143, 20)
		Me.txtDialCode.TabIndex = 0
		'
		'lblDialCode
		'
		Me.lblDialCode.Location = New System.Drawing.Point(17, 18)
		Me.lblDialCode.Name = "lblDialCode"
		Me.lblDialCode.Size = New System.Drawing.Size(71, 20)
		Me.lblDialCode.TabIndex = 10
		Me.lblDialCode.Text = "Dial Code:"
		Me.lblDialCode.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'cmdDeleteAll
		'
		Me.cmdDeleteAll.Location = New System.Drawing.Point(497, 136)
		Me.cmdDeleteAll.Name = "cmdDeleteAll"
		Me.cmdDeleteAll.Size = New System.Drawing.Size(73, 25)
		Me.cmdDeleteAll.TabIndex = 6
		Me.cmdDeleteAll.Text = "Delete A&ll"
		'
		'cmdClose
		'
		Me.cmdClose.Location = New System.Drawing.Point(496, 224)
		Me.cmdClose.Name = "cmdClose"
		Me.cmdClose.Size = New System.Drawing.Size(73, 25)
		Me.cmdClose.TabIndex = 7
		Me.cmdClose.Text = "&Close"
		'
		'cmdAdd
		'
		Me.cmdAdd.Location = New System.Drawing.Point(497, 16)
		Me.cmdAdd.Name = "cmdAdd"
		Me.cmdAdd.Size = New System.Drawing.Size(73, 25)
		Me.cmdAdd.TabIndex = 2
		Me.cmdAdd.Text = "&Add"
		'
		'cmdUpdate
		'
		Me.cmdUpdate.Location = New System.Drawing.Point(497, 56)
		Me.cmdUpdate.Name = "cmdUpdate"
		Me.cmdUpdate.Size = New System.Drawing.Size(73, 25)
		Me.cmdUpdate.TabIndex = 4
		Me.cmdUpdate.Text = "&Update"
		'
		'cmdDelete
		'
		Me.cmdDelete.Location = New System.Drawing.Point(497, 96)
		Me.cmdDelete.Name = "cmdDelete"
		Me.cmdDelete.Size = New System.Drawing.Size(73, 25)
		Me.cmdDelete.TabIndex = 5
		Me.cmdDelete.Text = "&Delete"
		'
		'lvCodes
		'
		Me.lvCodes.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnDialCode, Me.ColumnDest})
		Me.lvCodes.FullRowSelect = True
		Me.lvCodes.HideSelection = False
		Me.lvCodes.Location = New System.Drawing.Point(18, 56)
		Me.lvCodes.Name = "lvCodes"
		Me.lvCodes.Size = New System.Drawing.Size(464, 192)
		Me.lvCodes.TabIndex = 3
		Me.lvCodes.UseCompatibleStateImageBehavior = False
		Me.lvCodes.View = System.Windows.Forms.View.Details
		'
		'ColumnDialCode
		'
		Me.ColumnDialCode.Text = "Dial Code"
		Me.ColumnDialCode.Width = 232
		'
		'ColumnDest
		'
		Me.ColumnDest.Text = "Destination"
		Me.ColumnDest.Width = 227
		'
		'txtDest
		'
		Me.txtDest.Location = New System.Drawing.Point(339, 18)
		Me.txtDest.MaxLength = 11
		Me.txtDest.Name = "txtDest"
		Me.txtDest.Size = New System.Drawing.Size(143, 20)
		Me.txtDest.TabIndex = 1
		'
		'cmdSelect
		'
		Me.cmdSelect.Location = New System.Drawing.Point(496, 352)
		Me.cmdSelect.Name = "cmdSelect"
		Me.cmdSelect.Size = New System.Drawing.Size(73, 25)
		Me.cmdSelect.TabIndex = 9
		Me.cmdSelect.Text = "&Select"
		'
		'pbError
		'
		Me.pbError.Image = My.Resources.Resources.ErrorInfoSmall
		Me.pbError.Location = New System.Drawing.Point(525, 184)
		Me.pbError.Name = "pbError"
		Me.pbError.Size = New System.Drawing.Size(16, 16)
		Me.pbError.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
		Me.pbError.TabIndex = 13
		Me.pbError.TabStop = False
		Me.pbError.Visible = False
		'
		'frmCodeTranslation
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(586, 463)
		Me.Controls.Add(Me.pbError)
		Me.Controls.Add(Me.cmdSelect)
		Me.Controls.Add(Me.txtDest)
		Me.Controls.Add(Me.txtDialCode)
		Me.Controls.Add(Me.lblConflicts)
		Me.Controls.Add(Me.lvConflicts)
		Me.Controls.Add(Me.lblDest)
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
		Me.Name = "frmCodeTranslation"
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "Code Translation"
		CType(Me.pbError, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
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
	Friend WithEvents ColumnConfDest As System.Windows.Forms.ColumnHeader
	Friend WithEvents ColumnDest As System.Windows.Forms.ColumnHeader
	Friend WithEvents lblDest As System.Windows.Forms.Label
	Friend WithEvents txtDest As System.Windows.Forms.TextBox
	Friend WithEvents cmdSelect As System.Windows.Forms.Button
	Friend WithEvents ToolTip1 As ToolTip
	Friend WithEvents pbError As PictureBox
#End Region
End Class
