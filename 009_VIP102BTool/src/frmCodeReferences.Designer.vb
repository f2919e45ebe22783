<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCodeReferences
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
        Me.lblMsg = New System.Windows.Forms.Label
        Me.rbModify = New System.Windows.Forms.RadioButton
        Me.rbClear = New System.Windows.Forms.RadioButton
        Me.rbKeep = New System.Windows.Forms.RadioButton
        Me.cmdOK = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'lblMsg
        '
        Me.lblMsg.Location = New System.Drawing.Point(12, 12)
        Me.lblMsg.Name = "lblMsg"
        Me.lblMsg.Size = New System.Drawing.Size(400, 56)
        Me.lblMsg.TabIndex = 0
        '
        'rbModify
        '
        Me.rbModify.Checked = True
        Me.rbModify.Location = New System.Drawing.Point(24, 74)
        Me.rbModify.Name = "rbModify"
        Me.rbModify.Size = New System.Drawing.Size(388, 20)
        Me.rbModify.TabIndex = 1
        Me.rbModify.TabStop = True
        Me.rbModify.Text = "Change the references to the new dial code"
        '
        'rbClear
        '
        Me.rbClear.Location = New System.Drawing.Point(24, 98)
        Me.rbClear.Name = "rbClear"
        Me.rbClear.Size = New System.Drawing.Size(388, 20)
        Me.rbClear.TabIndex = 2
        Me.rbClear.Text = "Clear the references"
        '
        'rbKeep
        '
        Me.rbKeep.Location = New System.Drawing.Point(24, 122)
        Me.rbKeep.Name = "rbKeep"
        Me.rbKeep.Size = New System.Drawing.Size(388, 20)
        Me.rbKeep.TabIndex = 3
        Me.rbKeep.Text = "Leave the references unchanged"
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(256, 156)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 23)
        Me.cmdOK.TabIndex = 4
        Me.cmdOK.Text = "OK"
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(337, 156)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 5
        Me.cmdCancel.Text = "Cancel"
        '
        'frmCodeReferences
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(424, 191)
        Me.Controls.Add(Me.lblMsg)
        Me.Controls.Add(Me.rbModify)
        Me.Controls.Add(Me.rbClear)
        Me.Controls.Add(Me.rbKeep)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmCodeReferences"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Dial Code References"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblMsg As System.Windows.Forms.Label
    Friend WithEvents rbModify As System.Windows.Forms.RadioButton
    Friend WithEvents rbClear As System.Windows.Forms.RadioButton
    Friend WithEvents rbKeep As System.Windows.Forms.RadioButton
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
End Class
