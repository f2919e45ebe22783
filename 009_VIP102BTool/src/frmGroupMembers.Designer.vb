<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmGroupMembers
	Inherits System.Windows.Forms.Form

	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> _
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not (components Is Nothing) Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	Friend WithEvents lv1 As System.Windows.Forms.ListView
	Friend WithEvents cboGroup As System.Windows.Forms.ComboBox
	Friend WithEvents lblGroup As System.Windows.Forms.Label
	Friend WithEvents cmdNone As System.Windows.Forms.Button
	Friend WithEvents cmdAll As System.Windows.Forms.Button
	Friend WithEvents cmdClose As System.Windows.Forms.Button
	Friend WithEvents ColumnBoxName As System.Windows.Forms.ColumnHeader
	Friend WithEvents ColumnChannel As System.Windows.Forms.ColumnHeader
	Friend WithEvents ColumnDialCode As System.Windows.Forms.ColumnHeader
	Friend WithEvents ColumnDesc As System.Windows.Forms.ColumnHeader
	Friend WithEvents ColumnCID As System.Windows.Forms.ColumnHeader
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
		Me.lv1 = New System.Windows.Forms.ListView()
		Me.ColumnBoxName = New System.Windows.Forms.ColumnHeader()
		Me.ColumnChannel = New System.Windows.Forms.ColumnHeader()
		Me.ColumnDialCode = New System.Windows.Forms.ColumnHeader()
		Me.ColumnDesc = New System.Windows.Forms.ColumnHeader()
		Me.ColumnCID = New System.Windows.Forms.ColumnHeader()
		Me.cboGroup = New System.Windows.Forms.ComboBox()
		Me.lblGroup = New System.Windows.Forms.Label()
		Me.cmdNone = New System.Windows.Forms.Button()
		Me.cmdAll = New System.Windows.Forms.Button()
		Me.cmdClose = New System.Windows.Forms.Button()
		Me.SuspendLayout()
		'
		'lv1
		'
		Me.lv1.CheckBoxes = True
		Me.lv1.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnBoxName, Me.ColumnChannel, Me.ColumnDialCode, Me.ColumnDesc, Me.ColumnCID})
		Me.lv1.FullRowSelect = True
		Me.lv1.Location = New System.Drawing.Point(12, 48)
		Me.lv1.Name = "lv1"
		Me.lv1.Size = New System.Drawing.Size(654, 434)
		Me.lv1.TabIndex = 1
		Me.lv1.UseCompatibleStateImageBehavior = False
		Me.lv1.View = System.Windows.Forms.View.Details
		'
		'ColumnBoxName
		'
		Me.ColumnBoxName.Text = "Device"
		Me.ColumnBoxName.Width = 165
		'
		'ColumnChannel
		'
		Me.ColumnChannel.Text = "Channel"
		Me.ColumnChannel.Width = 96
		'
		'ColumnDialCode
		'
		Me.ColumnDialCode.Text = "Dial Code"
		Me.ColumnDialCode.Width = 94
		'
		'ColumnDesc
		'
		Me.ColumnDesc.Text = "Description"
		Me.ColumnDesc.Width = 152
		'
		'ColumnCID
		'
		Me.ColumnCID.Text = "Caller ID"
		Me.ColumnCID.Width = 143
		'
		'cboGroup
		'
		Me.cboGroup.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cboGroup.Location = New System.Drawing.Point(98, 16)
		Me.cboGroup.Name = "cboGroup"
		Me.cboGroup.Size = New System.Drawing.Size(349, 21)
		Me.cboGroup.TabIndex = 0
		'
		'lblGroup
		'
		Me.lblGroup.Location = New System.Drawing.Point(12, 18)
		Me.lblGroup.Name = "lblGroup"
		Me.lblGroup.Size = New System.Drawing.Size(80, 16)
		Me.lblGroup.TabIndex = 5
		Me.lblGroup.Text = "Audio Group:"
		Me.lblGroup.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'cmdNone
		'
		Me.cmdNone.Location = New System.Drawing.Point(532, 15)
		Me.cmdNone.Name = "cmdNone"
		Me.cmdNone.Size = New System.Drawing.Size(64, 23)
		Me.cmdNone.TabIndex = 3
		Me.cmdNone.Text = "&None"
		'
		'cmdAll
		'
		Me.cmdAll.Location = New System.Drawing.Point(462, 15)
		Me.cmdAll.Name = "cmdAll"
		Me.cmdAll.Size = New System.Drawing.Size(64, 23)
		Me.cmdAll.TabIndex = 2
		Me.cmdAll.Text = "&All"
		'
		'cmdClose
		'
		Me.cmdClose.Location = New System.Drawing.Point(602, 15)
		Me.cmdClose.Name = "cmdClose"
		Me.cmdClose.Size = New System.Drawing.Size(64, 23)
		Me.cmdClose.TabIndex = 4
		Me.cmdClose.Text = "&Close"
		'
		'frmGroupMembers
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(678, 494)
		Me.Controls.Add(Me.cmdClose)
		Me.Controls.Add(Me.cmdNone)
		Me.Controls.Add(Me.cmdAll)
		Me.Controls.Add(Me.cboGroup)
		Me.Controls.Add(Me.lblGroup)
		Me.Controls.Add(Me.lv1)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "frmGroupMembers"
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "Audio Group Membership"
		Me.ResumeLayout(False)

	End Sub

End Class
