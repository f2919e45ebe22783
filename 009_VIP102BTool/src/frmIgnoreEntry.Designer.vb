<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmIgnoreEntry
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
	Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
	Friend WithEvents cmdOK As System.Windows.Forms.Button
	Friend WithEvents cmdCancel As System.Windows.Forms.Button
	Friend WithEvents lblMacNum As System.Windows.Forms.Label
	Friend WithEvents lblName As System.Windows.Forms.Label
	Friend WithEvents txtName As System.Windows.Forms.TextBox
	Friend WithEvents lblDash1 As System.Windows.Forms.Label
	Friend WithEvents lblDash2 As System.Windows.Forms.Label
	Friend WithEvents lblDash3 As System.Windows.Forms.Label
	Friend WithEvents lblDash4 As System.Windows.Forms.Label
	Friend WithEvents lblDash5 As System.Windows.Forms.Label
	Friend WithEvents txtMac0 As System.Windows.Forms.TextBox
	Friend WithEvents txtMac1 As System.Windows.Forms.TextBox
	Friend WithEvents txtMac2 As System.Windows.Forms.TextBox
	Friend WithEvents txtMac3 As System.Windows.Forms.TextBox
	Friend WithEvents txtMac4 As System.Windows.Forms.TextBox
	Friend WithEvents txtMac5 As System.Windows.Forms.TextBox
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.txtMac5 = New System.Windows.Forms.TextBox()
        Me.lblDash5 = New System.Windows.Forms.Label()
        Me.txtMac4 = New System.Windows.Forms.TextBox()
        Me.lblDash4 = New System.Windows.Forms.Label()
        Me.txtMac3 = New System.Windows.Forms.TextBox()
        Me.lblDash3 = New System.Windows.Forms.Label()
        Me.txtMac2 = New System.Windows.Forms.TextBox()
        Me.lblDash2 = New System.Windows.Forms.Label()
        Me.txtMac1 = New System.Windows.Forms.TextBox()
        Me.lblDash1 = New System.Windows.Forms.Label()
        Me.txtMac0 = New System.Windows.Forms.TextBox()
        Me.txtName = New System.Windows.Forms.TextBox()
        Me.lblName = New System.Windows.Forms.Label()
        Me.lblMacNum = New System.Windows.Forms.Label()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.txtMac5)
        Me.GroupBox1.Controls.Add(Me.lblDash5)
        Me.GroupBox1.Controls.Add(Me.txtMac4)
        Me.GroupBox1.Controls.Add(Me.lblDash4)
        Me.GroupBox1.Controls.Add(Me.txtMac3)
        Me.GroupBox1.Controls.Add(Me.lblDash3)
        Me.GroupBox1.Controls.Add(Me.txtMac2)
        Me.GroupBox1.Controls.Add(Me.lblDash2)
        Me.GroupBox1.Controls.Add(Me.txtMac1)
        Me.GroupBox1.Controls.Add(Me.lblDash1)
        Me.GroupBox1.Controls.Add(Me.txtMac0)
        Me.GroupBox1.Controls.Add(Me.txtName)
        Me.GroupBox1.Controls.Add(Me.lblName)
        Me.GroupBox1.Controls.Add(Me.lblMacNum)
        Me.GroupBox1.Location = New System.Drawing.Point(16, 16)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(443, 104)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        '
        'txtMac5
        '
        Me.txtMac5.Location = New System.Drawing.Point(392, 60)
        Me.txtMac5.MaxLength = 2
        Me.txtMac5.Name = "txtMac5"
        Me.txtMac5.Size = New System.Drawing.Size(32, 20)
        Me.txtMac5.TabIndex = 6
        Me.txtMac5.Tag = "5"
        '
        'lblDash5
        '
        Me.lblDash5.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDash5.Location = New System.Drawing.Point(374, 60)
        Me.lblDash5.Name = "lblDash5"
        Me.lblDash5.Size = New System.Drawing.Size(10, 20)
        Me.lblDash5.TabIndex = 13
        Me.lblDash5.Text = "-"
        Me.lblDash5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtMac4
        '
        Me.txtMac4.Location = New System.Drawing.Point(336, 60)
        Me.txtMac4.MaxLength = 2
        Me.txtMac4.Name = "txtMac4"
        Me.txtMac4.Size = New System.Drawing.Size(32, 20)
        Me.txtMac4.TabIndex = 5
        Me.txtMac4.Tag = "4"
        '
        'lblDash4
        '
        Me.lblDash4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDash4.Location = New System.Drawing.Point(318, 60)
        Me.lblDash4.Name = "lblDash4"
        Me.lblDash4.Size = New System.Drawing.Size(10, 20)
        Me.lblDash4.TabIndex = 12
        Me.lblDash4.Text = "-"
        Me.lblDash4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtMac3
        '
        Me.txtMac3.Location = New System.Drawing.Point(280, 60)
        Me.txtMac3.MaxLength = 2
        Me.txtMac3.Name = "txtMac3"
        Me.txtMac3.Size = New System.Drawing.Size(32, 20)
        Me.txtMac3.TabIndex = 4
        Me.txtMac3.Tag = "3"
        '
        'lblDash3
        '
        Me.lblDash3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDash3.Location = New System.Drawing.Point(262, 60)
        Me.lblDash3.Name = "lblDash3"
        Me.lblDash3.Size = New System.Drawing.Size(10, 20)
        Me.lblDash3.TabIndex = 11
        Me.lblDash3.Text = "-"
        Me.lblDash3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtMac2
        '
        Me.txtMac2.Location = New System.Drawing.Point(224, 60)
        Me.txtMac2.MaxLength = 2
        Me.txtMac2.Name = "txtMac2"
        Me.txtMac2.Size = New System.Drawing.Size(32, 20)
        Me.txtMac2.TabIndex = 3
        Me.txtMac2.Tag = "2"
        '
        'lblDash2
        '
        Me.lblDash2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDash2.Location = New System.Drawing.Point(206, 60)
        Me.lblDash2.Name = "lblDash2"
        Me.lblDash2.Size = New System.Drawing.Size(10, 20)
        Me.lblDash2.TabIndex = 10
        Me.lblDash2.Text = "-"
        Me.lblDash2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtMac1
        '
        Me.txtMac1.Location = New System.Drawing.Point(168, 60)
        Me.txtMac1.MaxLength = 2
        Me.txtMac1.Name = "txtMac1"
        Me.txtMac1.Size = New System.Drawing.Size(32, 20)
        Me.txtMac1.TabIndex = 2
        Me.txtMac1.Tag = "1"
        '
        'lblDash1
        '
        Me.lblDash1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDash1.Location = New System.Drawing.Point(150, 60)
        Me.lblDash1.Name = "lblDash1"
        Me.lblDash1.Size = New System.Drawing.Size(10, 20)
        Me.lblDash1.TabIndex = 9
        Me.lblDash1.Text = "-"
        Me.lblDash1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtMac0
        '
        Me.txtMac0.Location = New System.Drawing.Point(112, 60)
        Me.txtMac0.MaxLength = 2
        Me.txtMac0.Name = "txtMac0"
        Me.txtMac0.Size = New System.Drawing.Size(32, 20)
        Me.txtMac0.TabIndex = 1
        Me.txtMac0.Tag = "0"
        '
        'txtName
        '
        Me.txtName.Location = New System.Drawing.Point(112, 24)
        Me.txtName.MaxLength = 20
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(312, 20)
        Me.txtName.TabIndex = 0
        '
        'lblName
        '
        Me.lblName.Location = New System.Drawing.Point(16, 24)
        Me.lblName.Name = "lblName"
        Me.lblName.Size = New System.Drawing.Size(88, 20)
        Me.lblName.TabIndex = 7
        Me.lblName.Text = "Name:"
        Me.lblName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblMacNum
        '
        Me.lblMacNum.Location = New System.Drawing.Point(16, 60)
        Me.lblMacNum.Name = "lblMacNum"
        Me.lblMacNum.Size = New System.Drawing.Size(88, 20)
        Me.lblMacNum.TabIndex = 8
        Me.lblMacNum.Text = "MAC Address:"
        Me.lblMacNum.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(152, 136)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 23)
        Me.cmdOK.TabIndex = 1
        Me.cmdOK.Text = "&OK"
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(248, 136)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 2
        Me.cmdCancel.Text = "&Cancel"
        '
        'frmIgnoreEntry
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(474, 175)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmIgnoreEntry"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Ignore Device"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
#End Region 
End Class
