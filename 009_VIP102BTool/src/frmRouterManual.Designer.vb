<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmRouterManual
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
		Me.gbSettings = New System.Windows.Forms.GroupBox
		Me.txtRouterPort = New System.Windows.Forms.TextBox
		Me.lblRouterPort = New System.Windows.Forms.Label
		Me.txtPort = New System.Windows.Forms.TextBox
		Me.lblPort = New System.Windows.Forms.Label
		Me.lblAddr = New System.Windows.Forms.Label
		Me.txtAddr = New System.Windows.Forms.TextBox
		Me.cmdCancel = New System.Windows.Forms.Button
		Me.cmdOK = New System.Windows.Forms.Button
		Me.gbSettings.SuspendLayout()
		Me.SuspendLayout()
		'
		'gbSettings
		'
		Me.gbSettings.Controls.Add(Me.txtRouterPort)
		Me.gbSettings.Controls.Add(Me.lblRouterPort)
		Me.gbSettings.Controls.Add(Me.txtPort)
		Me.gbSettings.Controls.Add(Me.lblPort)
		Me.gbSettings.Controls.Add(Me.lblAddr)
		Me.gbSettings.Controls.Add(Me.txtAddr)
		Me.gbSettings.Location = New System.Drawing.Point(14, 12)
		Me.gbSettings.Name = "gbSettings"
		Me.gbSettings.Size = New System.Drawing.Size(343, 119)
		Me.gbSettings.TabIndex = 0
		Me.gbSettings.TabStop = False
		'
		'txtRouterPort
		'
		Me.txtRouterPort.Location = New System.Drawing.Point(159, 77)
		Me.txtRouterPort.MaxLength = 5
		Me.txtRouterPort.Name = "txtRouterPort"
		Me.txtRouterPort.Size = New System.Drawing.Size(163, 20)
		Me.txtRouterPort.TabIndex = 2
		'
		'lblRouterPort
		'
		Me.lblRouterPort.Location = New System.Drawing.Point(17, 77)
		Me.lblRouterPort.Name = "lblRouterPort"
		Me.lblRouterPort.Size = New System.Drawing.Size(128, 20)
		Me.lblRouterPort.TabIndex = 5
		Me.lblRouterPort.Text = "Router Port:"
		Me.lblRouterPort.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'txtPort
		'
		Me.txtPort.Location = New System.Drawing.Point(159, 51)
		Me.txtPort.MaxLength = 5
		Me.txtPort.Name = "txtPort"
		Me.txtPort.Size = New System.Drawing.Size(163, 20)
		Me.txtPort.TabIndex = 1
		'
		'lblPort
		'
		Me.lblPort.Location = New System.Drawing.Point(17, 51)
		Me.lblPort.Name = "lblPort"
		Me.lblPort.Size = New System.Drawing.Size(128, 20)
		Me.lblPort.TabIndex = 4
		Me.lblPort.Text = "Multicast Port:"
		Me.lblPort.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'lblAddr
		'
		Me.lblAddr.Location = New System.Drawing.Point(17, 25)
		Me.lblAddr.Name = "lblAddr"
		Me.lblAddr.Size = New System.Drawing.Size(128, 20)
		Me.lblAddr.TabIndex = 3
		Me.lblAddr.Text = "Multicast Address:"
		Me.lblAddr.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'txtAddr
		'
		Me.txtAddr.Location = New System.Drawing.Point(159, 25)
		Me.txtAddr.MaxLength = 15
		Me.txtAddr.Name = "txtAddr"
		Me.txtAddr.Size = New System.Drawing.Size(163, 20)
		Me.txtAddr.TabIndex = 0
		'
		'cmdCancel
		'
		Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.cmdCancel.Location = New System.Drawing.Point(188, 146)
		Me.cmdCancel.Name = "cmdCancel"
		Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
		Me.cmdCancel.TabIndex = 2
		Me.cmdCancel.Text = "&Cancel"
		'
		'cmdOK
		'
		Me.cmdOK.Location = New System.Drawing.Point(107, 146)
		Me.cmdOK.Name = "cmdOK"
		Me.cmdOK.Size = New System.Drawing.Size(75, 23)
		Me.cmdOK.TabIndex = 1
		Me.cmdOK.Text = "&OK"
		'
		'frmRouterManual
		'
		Me.AcceptButton = Me.cmdOK
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.CancelButton = Me.cmdCancel
		Me.ClientSize = New System.Drawing.Size(371, 183)
		Me.Controls.Add(Me.cmdCancel)
		Me.Controls.Add(Me.cmdOK)
		Me.Controls.Add(Me.gbSettings)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "frmRouterManual"
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "Manual Route"
		Me.gbSettings.ResumeLayout(False)
		Me.gbSettings.PerformLayout()
		Me.ResumeLayout(False)

	End Sub
	Friend WithEvents gbSettings As System.Windows.Forms.GroupBox
	Friend WithEvents txtPort As System.Windows.Forms.TextBox
	Friend WithEvents lblPort As System.Windows.Forms.Label
	Friend WithEvents lblAddr As System.Windows.Forms.Label
	Friend WithEvents txtAddr As System.Windows.Forms.TextBox
	Friend WithEvents txtRouterPort As System.Windows.Forms.TextBox
	Friend WithEvents lblRouterPort As System.Windows.Forms.Label
	Friend WithEvents cmdCancel As System.Windows.Forms.Button
	Friend WithEvents cmdOK As System.Windows.Forms.Button
End Class
