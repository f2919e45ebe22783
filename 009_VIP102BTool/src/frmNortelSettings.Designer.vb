<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmNortelSettings
	Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		Try
			If Disposing Then
				If Not components Is Nothing Then
					components.Dispose()
				End If
			End If
		Finally
			MyBase.Dispose(Disposing)
		End Try
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Friend WithEvents cmdCancel As System.Windows.Forms.Button
	Friend WithEvents cmdOK As System.Windows.Forms.Button
	Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
	Friend WithEvents txtPageTimer As System.Windows.Forms.TextBox
	Friend WithEvents lblPageTimer As System.Windows.Forms.Label
	Friend WithEvents cmdDefaults As System.Windows.Forms.Button
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.cmdCancel = New System.Windows.Forms.Button
		Me.cmdOK = New System.Windows.Forms.Button
		Me.GroupBox1 = New System.Windows.Forms.GroupBox
		Me.txtPageTimer = New System.Windows.Forms.TextBox
		Me.lblPageTimer = New System.Windows.Forms.Label
		Me.cmdDefaults = New System.Windows.Forms.Button
		Me.GroupBox1.SuspendLayout()
		Me.SuspendLayout()
		Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.cmdCancel.Location = New System.Drawing.Point(112, 92)
		Me.cmdCancel.Name = "cmdCancel"
		Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
		Me.cmdCancel.TabIndex = 2
		Me.cmdCancel.Text = "&Cancel"
		Me.cmdOK.Location = New System.Drawing.Point(31, 92)
		Me.cmdOK.Name = "cmdOK"
		Me.cmdOK.Size = New System.Drawing.Size(75, 23)
		Me.cmdOK.TabIndex = 1
		Me.cmdOK.Text = "&OK"
		Me.GroupBox1.Controls.Add(Me.txtPageTimer)
		Me.GroupBox1.Controls.Add(Me.lblPageTimer)
		Me.GroupBox1.Location = New System.Drawing.Point(15, 15)
		Me.GroupBox1.Name = "GroupBox1"
		Me.GroupBox1.Size = New System.Drawing.Size(268, 65)
		Me.GroupBox1.TabIndex = 0
		Me.GroupBox1.TabStop = False
		Me.txtPageTimer.Location = New System.Drawing.Point(111, 25)
		Me.txtPageTimer.MaxLength = 2
		Me.txtPageTimer.Name = "txtPageTimer"
		Me.txtPageTimer.Size = New System.Drawing.Size(138, 20)
		Me.txtPageTimer.TabIndex = 0
		Me.lblPageTimer.Location = New System.Drawing.Point(13, 23)
		Me.lblPageTimer.Name = "lblPageTimer"
		Me.lblPageTimer.Size = New System.Drawing.Size(92, 23)
		Me.lblPageTimer.TabIndex = 1
		Me.lblPageTimer.Text = "Page Timer:"
		Me.lblPageTimer.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		Me.cmdDefaults.Location = New System.Drawing.Point(193, 92)
		Me.cmdDefaults.Name = "cmdDefaults"
		Me.cmdDefaults.Size = New System.Drawing.Size(75, 23)
		Me.cmdDefaults.TabIndex = 3
		Me.cmdDefaults.Text = "&Defaults"
		Me.cmdDefaults.UseVisualStyleBackColor = True
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(299, 131)
		Me.Controls.Add(Me.cmdDefaults)
		Me.Controls.Add(Me.GroupBox1)
		Me.Controls.Add(Me.cmdCancel)
		Me.Controls.Add(Me.cmdOK)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "frmNortelSettings"
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "Nortel Settings"
		Me.GroupBox1.ResumeLayout(False)
		Me.GroupBox1.PerformLayout()
		Me.ResumeLayout(False)

	End Sub
#End Region 
End Class
