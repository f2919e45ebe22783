<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmAllConflicts
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents lblMsg As System.Windows.Forms.Label
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents lb1 As System.Windows.Forms.ListBox
    Friend WithEvents chkScanConflicts As System.Windows.Forms.CheckBox
    Friend WithEvents PanelButtons As System.Windows.Forms.Panel
    Friend WithEvents cmdView As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.lblMsg = New System.Windows.Forms.Label()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.lb1 = New System.Windows.Forms.ListBox()
        Me.cmdView = New System.Windows.Forms.Button()
        Me.chkScanConflicts = New System.Windows.Forms.CheckBox()
        Me.PanelButtons = New System.Windows.Forms.Panel()
        Me.PanelButtons.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblMsg
        '
        Me.lblMsg.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblMsg.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMsg.Location = New System.Drawing.Point(17, 16)
        Me.lblMsg.Name = "lblMsg"
        Me.lblMsg.Size = New System.Drawing.Size(464, 56)
        Me.lblMsg.TabIndex = 3
        Me.lblMsg.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmdClose
        '
        Me.cmdClose.Location = New System.Drawing.Point(88, 8)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(75, 23)
        Me.cmdClose.TabIndex = 1
        Me.cmdClose.Text = "&Close"
        '
        'lb1
        '
        Me.lb1.Location = New System.Drawing.Point(17, 88)
        Me.lb1.Name = "lb1"
        Me.lb1.Size = New System.Drawing.Size(464, 186)
        Me.lb1.TabIndex = 0
        '
        'cmdView
        '
        Me.cmdView.Enabled = False
        Me.cmdView.Location = New System.Drawing.Point(7, 8)
        Me.cmdView.Name = "cmdView"
        Me.cmdView.Size = New System.Drawing.Size(75, 23)
        Me.cmdView.TabIndex = 0
        Me.cmdView.Text = "&View"
        '
        'chkScanConflicts
        '
        Me.chkScanConflicts.AutoSize = True
        Me.chkScanConflicts.Location = New System.Drawing.Point(17, 292)
        Me.chkScanConflicts.Name = "chkScanConflicts"
        Me.chkScanConflicts.Size = New System.Drawing.Size(195, 17)
        Me.chkScanConflicts.TabIndex = 1
        Me.chkScanConflicts.Text = "Show detected conflicts after scans"
        Me.chkScanConflicts.Visible = False
        '
        'PanelButtons
        '
        Me.PanelButtons.Controls.Add(Me.cmdClose)
        Me.PanelButtons.Controls.Add(Me.cmdView)
        Me.PanelButtons.Location = New System.Drawing.Point(319, 280)
        Me.PanelButtons.Name = "PanelButtons"
        Me.PanelButtons.Size = New System.Drawing.Size(170, 38)
        Me.PanelButtons.TabIndex = 2
        '
        'frmAllConflicts
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(498, 327)
        Me.Controls.Add(Me.PanelButtons)
        Me.Controls.Add(Me.chkScanConflicts)
        Me.Controls.Add(Me.lb1)
        Me.Controls.Add(Me.lblMsg)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAllConflicts"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Conflicts"
        Me.PanelButtons.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
