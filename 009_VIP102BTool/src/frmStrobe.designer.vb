<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmStrobe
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
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.lblSyncMsg = New System.Windows.Forms.Label()
        Me.cboStrobeGroup = New System.Windows.Forms.ComboBox()
        Me.lblStrobeGroup = New System.Windows.Forms.Label()
        Me.chkSyncMaster = New System.Windows.Forms.CheckBox()
        Me.cmdMaster = New System.Windows.Forms.Button()
        Me.cmdApply = New System.Windows.Forms.Button()
        Me.cmdCopy = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.PanelButtons = New System.Windows.Forms.Panel()
        Me.GroupBox1.SuspendLayout()
        Me.PanelButtons.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.lblSyncMsg)
        Me.GroupBox1.Controls.Add(Me.cboStrobeGroup)
        Me.GroupBox1.Controls.Add(Me.lblStrobeGroup)
        Me.GroupBox1.Controls.Add(Me.chkSyncMaster)
        Me.GroupBox1.Controls.Add(Me.cmdMaster)
        Me.GroupBox1.Location = New System.Drawing.Point(16, 16)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(384, 186)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        '
        'lblSyncMsg
        '
        Me.lblSyncMsg.Location = New System.Drawing.Point(65, 137)
        Me.lblSyncMsg.Name = "lblSyncMsg"
        Me.lblSyncMsg.Size = New System.Drawing.Size(297, 36)
        Me.lblSyncMsg.TabIndex = 4
        Me.lblSyncMsg.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboStrobeGroup
        '
        Me.cboStrobeGroup.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboStrobeGroup.Location = New System.Drawing.Point(123, 63)
        Me.cboStrobeGroup.Name = "cboStrobeGroup"
        Me.cboStrobeGroup.Size = New System.Drawing.Size(239, 21)
        Me.cboStrobeGroup.TabIndex = 1
        '
        'lblStrobeGroup
        '
        Me.lblStrobeGroup.AutoSize = True
        Me.lblStrobeGroup.Location = New System.Drawing.Point(20, 67)
        Me.lblStrobeGroup.Name = "lblStrobeGroup"
        Me.lblStrobeGroup.Size = New System.Drawing.Size(73, 13)
        Me.lblStrobeGroup.TabIndex = 3
        Me.lblStrobeGroup.Text = "Strobe Group:"
        '
        'chkSyncMaster
        '
        Me.chkSyncMaster.AutoSize = True
        Me.chkSyncMaster.Location = New System.Drawing.Point(20, 28)
        Me.chkSyncMaster.Name = "chkSyncMaster"
        Me.chkSyncMaster.Size = New System.Drawing.Size(206, 17)
        Me.chkSyncMaster.TabIndex = 0
        Me.chkSyncMaster.Text = "Sync Master - ( 1 required per system )"
        Me.chkSyncMaster.UseVisualStyleBackColor = True
        '
        'cmdMaster
        '
        Me.cmdMaster.Location = New System.Drawing.Point(28, 141)
        Me.cmdMaster.Name = "cmdMaster"
        Me.cmdMaster.Size = New System.Drawing.Size(28, 28)
        Me.cmdMaster.TabIndex = 2
        '
        'cmdApply
        '
        Me.cmdApply.Image = My.Resources.Resources.ApplySmall
        Me.cmdApply.Location = New System.Drawing.Point(231, 4)
        Me.cmdApply.Name = "cmdApply"
        Me.cmdApply.Size = New System.Drawing.Size(78, 24)
        Me.cmdApply.TabIndex = 1
        Me.cmdApply.Text = "&Apply"
        Me.cmdApply.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdApply.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        'cmdCopy
        '
        Me.cmdCopy.Location = New System.Drawing.Point(147, 4)
        Me.cmdCopy.Name = "cmdCopy"
        Me.cmdCopy.Size = New System.Drawing.Size(78, 24)
        Me.cmdCopy.TabIndex = 0
        Me.cmdCopy.Text = "C&opy"
        '
        'cmdCancel
        '
        Me.cmdCancel.Image = My.Resources.Resources.CancelSmall
        Me.cmdCancel.Location = New System.Drawing.Point(315, 4)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(78, 24)
        Me.cmdCancel.TabIndex = 2
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdCancel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        'PanelButtons
        '
        Me.PanelButtons.Controls.Add(Me.cmdApply)
        Me.PanelButtons.Controls.Add(Me.cmdCancel)
        Me.PanelButtons.Controls.Add(Me.cmdCopy)
        Me.PanelButtons.Location = New System.Drawing.Point(7, 211)
        Me.PanelButtons.Name = "PanelButtons"
        Me.PanelButtons.Size = New System.Drawing.Size(404, 32)
        Me.PanelButtons.TabIndex = 1
        '
        'frmStrobe
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(418, 254)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.PanelButtons)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "frmStrobe"
        Me.ShowInTaskbar = False
        Me.Text = "frmStrobe"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.PanelButtons.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents cmdApply As System.Windows.Forms.Button
    Friend WithEvents cmdCopy As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents lblStrobeGroup As System.Windows.Forms.Label
    Friend WithEvents chkSyncMaster As System.Windows.Forms.CheckBox
    Friend WithEvents cboStrobeGroup As System.Windows.Forms.ComboBox
    Friend WithEvents lblSyncMsg As System.Windows.Forms.Label
    Friend WithEvents cmdMaster As System.Windows.Forms.Button
    Friend WithEvents PanelButtons As System.Windows.Forms.Panel
End Class
