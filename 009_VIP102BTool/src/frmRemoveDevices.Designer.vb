<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmRemoveDevices
#Region "Windows Form Designer generated code "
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
	Friend WithEvents cmdNone As System.Windows.Forms.Button
	Friend WithEvents cmdAll As System.Windows.Forms.Button
	Friend WithEvents lv1 As System.Windows.Forms.ListView
	Friend WithEvents chName As System.Windows.Forms.ColumnHeader
	Friend WithEvents chMac As System.Windows.Forms.ColumnHeader
	Friend WithEvents chType As System.Windows.Forms.ColumnHeader
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.cmdNone = New System.Windows.Forms.Button
		Me.cmdAll = New System.Windows.Forms.Button
		Me.lv1 = New System.Windows.Forms.ListView
		Me.chName = New System.Windows.Forms.ColumnHeader
		Me.chMac = New System.Windows.Forms.ColumnHeader
		Me.chAddr = New System.Windows.Forms.ColumnHeader
		Me.chType = New System.Windows.Forms.ColumnHeader
		Me.cmdClose = New System.Windows.Forms.Button
		Me.cmdRemove = New System.Windows.Forms.Button
		Me.cmdRemoveIgnore = New System.Windows.Forms.Button
		Me.cmdAllSample = New System.Windows.Forms.Button
		Me.SuspendLayout()
		'
		'cmdNone
		'
		Me.cmdNone.Location = New System.Drawing.Point(93, 407)
		Me.cmdNone.Name = "cmdNone"
		Me.cmdNone.Size = New System.Drawing.Size(75, 23)
		Me.cmdNone.TabIndex = 2
		Me.cmdNone.Text = "&None"
		'
		'cmdAll
		'
		Me.cmdAll.Location = New System.Drawing.Point(12, 407)
		Me.cmdAll.Name = "cmdAll"
		Me.cmdAll.Size = New System.Drawing.Size(75, 23)
		Me.cmdAll.TabIndex = 1
		Me.cmdAll.Text = "&All"
		'
		'lv1
		'
		Me.lv1.CheckBoxes = True
		Me.lv1.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chName, Me.chMac, Me.chAddr, Me.chType})
		Me.lv1.FullRowSelect = True
		Me.lv1.Location = New System.Drawing.Point(12, 12)
		Me.lv1.Name = "lv1"
		Me.lv1.Size = New System.Drawing.Size(596, 380)
		Me.lv1.TabIndex = 0
		Me.lv1.UseCompatibleStateImageBehavior = False
		Me.lv1.View = System.Windows.Forms.View.Details
		'
		'chName
		'
		Me.chName.Text = "Name"
		Me.chName.Width = 182
		'
		'chMac
		'
		Me.chMac.Text = "MAC Address"
		Me.chMac.Width = 134
		'
		'chAddr
		'
		Me.chAddr.Text = "IP Address"
		Me.chAddr.Width = 127
		'
		'chType
		'
		Me.chType.Text = "Type"
		Me.chType.Width = 149
		'
		'cmdClose
		'
		Me.cmdClose.Location = New System.Drawing.Point(533, 407)
		Me.cmdClose.Name = "cmdClose"
		Me.cmdClose.Size = New System.Drawing.Size(75, 23)
		Me.cmdClose.TabIndex = 6
		Me.cmdClose.Text = "&Close"
		'
		'cmdRemove
		'
		Me.cmdRemove.Location = New System.Drawing.Point(315, 407)
		Me.cmdRemove.Name = "cmdRemove"
		Me.cmdRemove.Size = New System.Drawing.Size(75, 23)
		Me.cmdRemove.TabIndex = 4
		Me.cmdRemove.Text = "Re&move"
		'
		'cmdRemoveIgnore
		'
		Me.cmdRemoveIgnore.Location = New System.Drawing.Point(396, 407)
		Me.cmdRemoveIgnore.Name = "cmdRemoveIgnore"
		Me.cmdRemoveIgnore.Size = New System.Drawing.Size(131, 23)
		Me.cmdRemoveIgnore.TabIndex = 5
		Me.cmdRemoveIgnore.Text = "&Remove and Ignore"
		'
		'cmdAllSample
		'
		Me.cmdAllSample.Location = New System.Drawing.Point(174, 407)
		Me.cmdAllSample.Name = "cmdAllSample"
		Me.cmdAllSample.Size = New System.Drawing.Size(88, 23)
		Me.cmdAllSample.TabIndex = 3
		Me.cmdAllSample.Text = "All &Sample"
		'
		'frmRemoveDevices
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(621, 442)
		Me.Controls.Add(Me.cmdAllSample)
		Me.Controls.Add(Me.cmdRemoveIgnore)
		Me.Controls.Add(Me.cmdRemove)
		Me.Controls.Add(Me.cmdClose)
		Me.Controls.Add(Me.cmdNone)
		Me.Controls.Add(Me.cmdAll)
		Me.Controls.Add(Me.lv1)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "frmRemoveDevices"
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "Remove Devices"
		Me.ResumeLayout(False)

	End Sub
	Friend WithEvents cmdClose As System.Windows.Forms.Button
	Friend WithEvents cmdRemove As System.Windows.Forms.Button
	Friend WithEvents cmdRemoveIgnore As System.Windows.Forms.Button
	Friend WithEvents cmdAllSample As System.Windows.Forms.Button
	Friend WithEvents chAddr As System.Windows.Forms.ColumnHeader
#End Region
End Class
