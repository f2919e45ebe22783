<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmNortel
#Region "Windows Form Designer generated code "
	Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		Try
			If Disposing AndAlso components IsNot Nothing Then
				components.Dispose()
			End If
		Finally
			MyBase.Dispose(Disposing)
		End Try
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.GroupBox1 = New System.Windows.Forms.GroupBox
		Me.cmdNone = New System.Windows.Forms.Button
		Me.cmdAll = New System.Windows.Forms.Button
		Me.lvGroups = New System.Windows.Forms.ListView
		Me.lblGroups = New System.Windows.Forms.Label
		Me.txtDescription = New System.Windows.Forms.TextBox
		Me.txtMacNum = New System.Windows.Forms.TextBox
		Me.lblDescription = New System.Windows.Forms.Label
		Me.lblMacNum = New System.Windows.Forms.Label
		Me.lv1 = New System.Windows.Forms.ListView
		Me.cmdDeleteAll = New System.Windows.Forms.Button
		Me.cmdAdd = New System.Windows.Forms.Button
		Me.cmdUpdate = New System.Windows.Forms.Button
		Me.cmdDelete = New System.Windows.Forms.Button
		Me.lblNumEntries = New System.Windows.Forms.Label
		Me.cmdMappings = New System.Windows.Forms.Button
		Me.cmdSettings = New System.Windows.Forms.Button
		Me.PanelMain = New System.Windows.Forms.Panel
		Me.GroupBox1.SuspendLayout()
		Me.PanelMain.SuspendLayout()
		Me.SuspendLayout()
		'
		'GroupBox1
		'
		Me.GroupBox1.Controls.Add(Me.cmdNone)
		Me.GroupBox1.Controls.Add(Me.cmdAll)
		Me.GroupBox1.Controls.Add(Me.lvGroups)
		Me.GroupBox1.Controls.Add(Me.lblGroups)
		Me.GroupBox1.Controls.Add(Me.txtDescription)
		Me.GroupBox1.Controls.Add(Me.txtMacNum)
		Me.GroupBox1.Controls.Add(Me.lblDescription)
		Me.GroupBox1.Controls.Add(Me.lblMacNum)
		Me.GroupBox1.Location = New System.Drawing.Point(8, 11)
		Me.GroupBox1.Name = "GroupBox1"
		Me.GroupBox1.Size = New System.Drawing.Size(436, 205)
		Me.GroupBox1.TabIndex = 0
		Me.GroupBox1.TabStop = False
		'
		'cmdNone
		'
		Me.cmdNone.Location = New System.Drawing.Point(16, 152)
		Me.cmdNone.Name = "cmdNone"
		Me.cmdNone.Size = New System.Drawing.Size(71, 23)
		Me.cmdNone.TabIndex = 3
		Me.cmdNone.Text = "&None"
		'
		'cmdAll
		'
		Me.cmdAll.Location = New System.Drawing.Point(16, 123)
		Me.cmdAll.Name = "cmdAll"
		Me.cmdAll.Size = New System.Drawing.Size(71, 23)
		Me.cmdAll.TabIndex = 2
		Me.cmdAll.Text = "A&ll"
		'
		'lvGroups
		'
		Me.lvGroups.CheckBoxes = True
		Me.lvGroups.HideSelection = False
		Me.lvGroups.Location = New System.Drawing.Point(107, 94)
		Me.lvGroups.Name = "lvGroups"
		Me.lvGroups.Size = New System.Drawing.Size(310, 91)
		Me.lvGroups.TabIndex = 4
		Me.lvGroups.UseCompatibleStateImageBehavior = False
		Me.lvGroups.View = System.Windows.Forms.View.List
		'
		'lblGroups
		'
		Me.lblGroups.Location = New System.Drawing.Point(16, 94)
		Me.lblGroups.Name = "lblGroups"
		Me.lblGroups.Size = New System.Drawing.Size(85, 16)
		Me.lblGroups.TabIndex = 7
		Me.lblGroups.Text = "Page Groups:"
		'
		'txtDescription
		'
		Me.txtDescription.Location = New System.Drawing.Point(109, 56)
		Me.txtDescription.MaxLength = 32
		Me.txtDescription.Name = "txtDescription"
		Me.txtDescription.Size = New System.Drawing.Size(310, 20)
		Me.txtDescription.TabIndex = 1
		'
		'txtMacNum
		'
		Me.txtMacNum.Location = New System.Drawing.Point(109, 24)
		Me.txtMacNum.MaxLength = 17
		Me.txtMacNum.Name = "txtMacNum"
		Me.txtMacNum.Size = New System.Drawing.Size(310, 20)
		Me.txtMacNum.TabIndex = 0
		'
		'lblDescription
		'
		Me.lblDescription.Location = New System.Drawing.Point(16, 58)
		Me.lblDescription.Name = "lblDescription"
		Me.lblDescription.Size = New System.Drawing.Size(85, 16)
		Me.lblDescription.TabIndex = 6
		Me.lblDescription.Text = "Description:"
		Me.lblDescription.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'lblMacNum
		'
		Me.lblMacNum.Location = New System.Drawing.Point(16, 26)
		Me.lblMacNum.Name = "lblMacNum"
		Me.lblMacNum.Size = New System.Drawing.Size(85, 16)
		Me.lblMacNum.TabIndex = 5
		Me.lblMacNum.Text = "MAC Address:"
		Me.lblMacNum.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'lv1
		'
		Me.lv1.HideSelection = False
		Me.lv1.Location = New System.Drawing.Point(8, 245)
		Me.lv1.Name = "lv1"
		Me.lv1.Size = New System.Drawing.Size(526, 298)
		Me.lv1.TabIndex = 2
		Me.lv1.UseCompatibleStateImageBehavior = False
		'
		'cmdDeleteAll
		'
		Me.cmdDeleteAll.Location = New System.Drawing.Point(461, 118)
		Me.cmdDeleteAll.Name = "cmdDeleteAll"
		Me.cmdDeleteAll.Size = New System.Drawing.Size(73, 25)
		Me.cmdDeleteAll.TabIndex = 5
		Me.cmdDeleteAll.Text = "D&elete All"
		'
		'cmdAdd
		'
		Me.cmdAdd.Location = New System.Drawing.Point(461, 25)
		Me.cmdAdd.Name = "cmdAdd"
		Me.cmdAdd.Size = New System.Drawing.Size(73, 25)
		Me.cmdAdd.TabIndex = 1
		Me.cmdAdd.Text = "&Add"
		'
		'cmdUpdate
		'
		Me.cmdUpdate.Location = New System.Drawing.Point(461, 56)
		Me.cmdUpdate.Name = "cmdUpdate"
		Me.cmdUpdate.Size = New System.Drawing.Size(73, 25)
		Me.cmdUpdate.TabIndex = 3
		Me.cmdUpdate.Text = "&Update"
		'
		'cmdDelete
		'
		Me.cmdDelete.Location = New System.Drawing.Point(461, 87)
		Me.cmdDelete.Name = "cmdDelete"
		Me.cmdDelete.Size = New System.Drawing.Size(73, 25)
		Me.cmdDelete.TabIndex = 4
		Me.cmdDelete.Text = "&Delete"
		'
		'lblNumEntries
		'
		Me.lblNumEntries.Location = New System.Drawing.Point(350, 221)
		Me.lblNumEntries.Name = "lblNumEntries"
		Me.lblNumEntries.Size = New System.Drawing.Size(184, 18)
		Me.lblNumEntries.TabIndex = 8
		Me.lblNumEntries.Text = "0 entries listed"
		Me.lblNumEntries.TextAlign = System.Drawing.ContentAlignment.BottomRight
		'
		'cmdMappings
		'
		Me.cmdMappings.Location = New System.Drawing.Point(461, 149)
		Me.cmdMappings.Name = "cmdMappings"
		Me.cmdMappings.Size = New System.Drawing.Size(73, 25)
		Me.cmdMappings.TabIndex = 6
		Me.cmdMappings.Text = "&Mappings"
		'
		'cmdSettings
		'
		Me.cmdSettings.Location = New System.Drawing.Point(461, 180)
		Me.cmdSettings.Name = "cmdSettings"
		Me.cmdSettings.Size = New System.Drawing.Size(73, 25)
		Me.cmdSettings.TabIndex = 7
		Me.cmdSettings.Text = "&Settings"
		Me.cmdSettings.Visible = False
		'
		'PanelMain
		'
		Me.PanelMain.Controls.Add(Me.cmdSettings)
		Me.PanelMain.Controls.Add(Me.GroupBox1)
		Me.PanelMain.Controls.Add(Me.cmdMappings)
		Me.PanelMain.Controls.Add(Me.lv1)
		Me.PanelMain.Controls.Add(Me.lblNumEntries)
		Me.PanelMain.Controls.Add(Me.cmdDelete)
		Me.PanelMain.Controls.Add(Me.cmdDeleteAll)
		Me.PanelMain.Controls.Add(Me.cmdUpdate)
		Me.PanelMain.Controls.Add(Me.cmdAdd)
		Me.PanelMain.Location = New System.Drawing.Point(4, 8)
		Me.PanelMain.Name = "PanelMain"
		Me.PanelMain.Size = New System.Drawing.Size(549, 552)
		Me.PanelMain.TabIndex = 0
		'
		'frmNortel
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(557, 569)
		Me.Controls.Add(Me.PanelMain)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
		Me.Name = "frmNortel"
		Me.ShowInTaskbar = False
		Me.Text = "frmNortel"
		Me.GroupBox1.ResumeLayout(False)
		Me.GroupBox1.PerformLayout()
		Me.PanelMain.ResumeLayout(False)
		Me.ResumeLayout(False)

	End Sub
	Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
	Friend WithEvents lblMacNum As System.Windows.Forms.Label
	Friend WithEvents txtDescription As System.Windows.Forms.TextBox
	Friend WithEvents txtMacNum As System.Windows.Forms.TextBox
	Friend WithEvents lblDescription As System.Windows.Forms.Label
	Friend WithEvents lv1 As System.Windows.Forms.ListView
	Friend WithEvents lblGroups As System.Windows.Forms.Label
	Friend WithEvents lvGroups As System.Windows.Forms.ListView
	Friend WithEvents cmdNone As System.Windows.Forms.Button
	Friend WithEvents cmdAll As System.Windows.Forms.Button
	Friend WithEvents cmdDeleteAll As System.Windows.Forms.Button
	Friend WithEvents cmdAdd As System.Windows.Forms.Button
	Friend WithEvents cmdUpdate As System.Windows.Forms.Button
	Friend WithEvents cmdDelete As System.Windows.Forms.Button
	Friend WithEvents lblNumEntries As System.Windows.Forms.Label
	Friend WithEvents cmdMappings As System.Windows.Forms.Button
	Friend WithEvents cmdSettings As System.Windows.Forms.Button
	Friend WithEvents PanelMain As System.Windows.Forms.Panel
#End Region 
End Class
