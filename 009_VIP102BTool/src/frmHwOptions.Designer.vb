<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmHwOptions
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
        Me.GroupBoxOptions = New System.Windows.Forms.GroupBox()
        Me.lvOptions = New System.Windows.Forms.ListView()
        Me.lblMsg = New System.Windows.Forms.Label()
        Me.cmdApply = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdCopy = New System.Windows.Forms.Button()
        Me.PanelButtons = New System.Windows.Forms.Panel()
        Me.GroupBoxOptions.SuspendLayout()
        Me.PanelButtons.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBoxOptions
        '
        Me.GroupBoxOptions.Controls.Add(Me.lvOptions)
        Me.GroupBoxOptions.Controls.Add(Me.lblMsg)
        Me.GroupBoxOptions.Location = New System.Drawing.Point(16, 16)
        Me.GroupBoxOptions.Name = "GroupBoxOptions"
        Me.GroupBoxOptions.Size = New System.Drawing.Size(466, 320)
        Me.GroupBoxOptions.TabIndex = 0
        Me.GroupBoxOptions.TabStop = False
        Me.GroupBoxOptions.Text = "Options"
        '
        'lvOptions
        '
        Me.lvOptions.CheckBoxes = True
        Me.lvOptions.HideSelection = False
        Me.lvOptions.Location = New System.Drawing.Point(18, 100)
        Me.lvOptions.Name = "lvOptions"
        Me.lvOptions.Size = New System.Drawing.Size(431, 204)
        Me.lvOptions.TabIndex = 0
        Me.lvOptions.UseCompatibleStateImageBehavior = False
        Me.lvOptions.View = System.Windows.Forms.View.List
        '
        'lblMsg
        '
        Me.lblMsg.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblMsg.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMsg.Location = New System.Drawing.Point(18, 26)
        Me.lblMsg.Name = "lblMsg"
        Me.lblMsg.Size = New System.Drawing.Size(431, 61)
        Me.lblMsg.TabIndex = 1
        Me.lblMsg.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmdApply
        '
        Me.cmdApply.Image = My.Resources.Resources.ApplySmall
        Me.cmdApply.Location = New System.Drawing.Point(307, 7)
        Me.cmdApply.Name = "cmdApply"
        Me.cmdApply.Size = New System.Drawing.Size(78, 24)
        Me.cmdApply.TabIndex = 1
        Me.cmdApply.Text = "&Apply"
        Me.cmdApply.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdApply.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        'cmdCancel
        '
        Me.cmdCancel.Image = My.Resources.Resources.CancelSmall
        Me.cmdCancel.Location = New System.Drawing.Point(391, 7)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(78, 24)
        Me.cmdCancel.TabIndex = 2
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdCancel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        'cmdCopy
        '
        Me.cmdCopy.Location = New System.Drawing.Point(223, 7)
        Me.cmdCopy.Name = "cmdCopy"
        Me.cmdCopy.Size = New System.Drawing.Size(78, 24)
        Me.cmdCopy.TabIndex = 0
        Me.cmdCopy.Text = "C&opy"
        '
        'PanelButtons
        '
        Me.PanelButtons.Controls.Add(Me.cmdCopy)
        Me.PanelButtons.Controls.Add(Me.cmdCancel)
        Me.PanelButtons.Controls.Add(Me.cmdApply)
        Me.PanelButtons.Location = New System.Drawing.Point(13, 340)
        Me.PanelButtons.Name = "PanelButtons"
        Me.PanelButtons.Size = New System.Drawing.Size(475, 38)
        Me.PanelButtons.TabIndex = 1
        '
        'frmHwOptions
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(500, 384)
        Me.Controls.Add(Me.GroupBoxOptions)
        Me.Controls.Add(Me.PanelButtons)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "frmHwOptions"
        Me.ShowInTaskbar = False
        Me.Text = "Hardware Options"
        Me.GroupBoxOptions.ResumeLayout(False)
        Me.PanelButtons.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBoxOptions As System.Windows.Forms.GroupBox
    Friend WithEvents cmdApply As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents lblMsg As System.Windows.Forms.Label
    Friend WithEvents lvOptions As System.Windows.Forms.ListView
    Friend WithEvents cmdCopy As System.Windows.Forms.Button
    Friend WithEvents PanelButtons As System.Windows.Forms.Panel
End Class
