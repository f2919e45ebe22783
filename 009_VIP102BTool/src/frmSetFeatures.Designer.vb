<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSetFeatures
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
        Me.gb1 = New System.Windows.Forms.GroupBox()
        Me.clbFeatures = New System.Windows.Forms.CheckedListBox()
        Me.cmdDisable = New System.Windows.Forms.Button()
        Me.cmdEnable = New System.Windows.Forms.Button()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.gb1.SuspendLayout()
        Me.SuspendLayout()
        '
        'gb1
        '
        Me.gb1.Controls.Add(Me.clbFeatures)
        Me.gb1.Location = New System.Drawing.Point(15, 12)
        Me.gb1.Name = "gb1"
        Me.gb1.Size = New System.Drawing.Size(482, 245)
        Me.gb1.TabIndex = 0
        Me.gb1.TabStop = False
        Me.gb1.Text = "Select the features to be set in all applicable devices"
        '
        'clbFeatures
        '
        Me.clbFeatures.CheckOnClick = True
        Me.clbFeatures.Location = New System.Drawing.Point(15, 26)
        Me.clbFeatures.Name = "clbFeatures"
        Me.clbFeatures.Size = New System.Drawing.Size(453, 199)
        Me.clbFeatures.TabIndex = 0
        '
        'cmdDisable
        '
        Me.cmdDisable.Location = New System.Drawing.Point(198, 272)
        Me.cmdDisable.Name = "cmdDisable"
        Me.cmdDisable.Size = New System.Drawing.Size(177, 24)
        Me.cmdDisable.TabIndex = 2
        Me.cmdDisable.Text = "&Disable Selected Features"
        Me.cmdDisable.UseVisualStyleBackColor = True
        '
        'cmdEnable
        '
        Me.cmdEnable.Location = New System.Drawing.Point(15, 272)
        Me.cmdEnable.Name = "cmdEnable"
        Me.cmdEnable.Size = New System.Drawing.Size(177, 24)
        Me.cmdEnable.TabIndex = 1
        Me.cmdEnable.Text = "&Enable Selected Features"
        Me.cmdEnable.UseVisualStyleBackColor = True
        '
        'cmdClose
        '
        Me.cmdClose.Location = New System.Drawing.Point(418, 272)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(79, 24)
        Me.cmdClose.TabIndex = 3
        Me.cmdClose.Text = "&Close"
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'frmSetFeatures
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(513, 311)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.cmdDisable)
        Me.Controls.Add(Me.cmdEnable)
        Me.Controls.Add(Me.gb1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSetFeatures"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Set System Features"
        Me.gb1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gb1 As System.Windows.Forms.GroupBox
	Friend WithEvents cmdDisable As System.Windows.Forms.Button
	Friend WithEvents cmdEnable As System.Windows.Forms.Button
	Friend WithEvents cmdClose As System.Windows.Forms.Button
	Friend WithEvents clbFeatures As System.Windows.Forms.CheckedListBox
End Class
