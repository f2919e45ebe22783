<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLedCtrl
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
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.lblHistMsg = New System.Windows.Forms.Label
        Me.cboLineFault = New System.Windows.Forms.ComboBox
        Me.cboSpeakerFault = New System.Windows.Forms.ComboBox
        Me.lblLineFault = New System.Windows.Forms.Label
        Me.lblSpeakerFault = New System.Windows.Forms.Label
        Me.cmdApply = New System.Windows.Forms.Button
        Me.cmdCopy = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.PanelButtons = New System.Windows.Forms.Panel
        Me.GroupBox1.SuspendLayout()
        Me.PanelButtons.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.lblHistMsg)
        Me.GroupBox1.Controls.Add(Me.cboLineFault)
        Me.GroupBox1.Controls.Add(Me.cboSpeakerFault)
        Me.GroupBox1.Controls.Add(Me.lblLineFault)
        Me.GroupBox1.Controls.Add(Me.lblSpeakerFault)
        Me.GroupBox1.Location = New System.Drawing.Point(16, 16)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(427, 186)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        '
        'lblHistMsg
        '
        Me.lblHistMsg.Location = New System.Drawing.Point(19, 101)
        Me.lblHistMsg.Name = "lblHistMsg"
        Me.lblHistMsg.Size = New System.Drawing.Size(390, 72)
        Me.lblHistMsg.TabIndex = 4
        Me.lblHistMsg.Text = "Historical LED indication ( blinking LED ) can be cleared by a software or power " & _
            "reset of the device - see manual for reset options."
        Me.lblHistMsg.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblHistMsg.Visible = False
        '
        'cboLineFault
        '
        Me.cboLineFault.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboLineFault.FormattingEnabled = True
        Me.cboLineFault.Location = New System.Drawing.Point(139, 64)
        Me.cboLineFault.Name = "cboLineFault"
        Me.cboLineFault.Size = New System.Drawing.Size(270, 21)
        Me.cboLineFault.TabIndex = 1
        '
        'cboSpeakerFault
        '
        Me.cboSpeakerFault.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSpeakerFault.FormattingEnabled = True
        Me.cboSpeakerFault.Location = New System.Drawing.Point(139, 26)
        Me.cboSpeakerFault.Name = "cboSpeakerFault"
        Me.cboSpeakerFault.Size = New System.Drawing.Size(270, 21)
        Me.cboSpeakerFault.TabIndex = 0
        '
        'lblLineFault
        '
        Me.lblLineFault.Location = New System.Drawing.Point(16, 64)
        Me.lblLineFault.Name = "lblLineFault"
        Me.lblLineFault.Size = New System.Drawing.Size(116, 20)
        Me.lblLineFault.TabIndex = 3
        Me.lblLineFault.Text = "Line Out Faults:"
        Me.lblLineFault.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblSpeakerFault
        '
        Me.lblSpeakerFault.Location = New System.Drawing.Point(16, 26)
        Me.lblSpeakerFault.Name = "lblSpeakerFault"
        Me.lblSpeakerFault.Size = New System.Drawing.Size(117, 20)
        Me.lblSpeakerFault.TabIndex = 2
        Me.lblSpeakerFault.Text = "Speaker Faults:"
        Me.lblSpeakerFault.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmdApply
        '
        Me.cmdApply.Image = Global.VIP102BTool.My.Resources.Resources.ApplySmall
        Me.cmdApply.Location = New System.Drawing.Point(273, 4)
        Me.cmdApply.Name = "cmdApply"
        Me.cmdApply.Size = New System.Drawing.Size(78, 24)
        Me.cmdApply.TabIndex = 1
        Me.cmdApply.Text = "&Apply"
        Me.cmdApply.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdApply.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        'cmdCopy
        '
        Me.cmdCopy.Location = New System.Drawing.Point(189, 4)
        Me.cmdCopy.Name = "cmdCopy"
        Me.cmdCopy.Size = New System.Drawing.Size(78, 24)
        Me.cmdCopy.TabIndex = 0
        Me.cmdCopy.Text = "C&opy"
        '
        'cmdCancel
        '
        Me.cmdCancel.Image = Global.VIP102BTool.My.Resources.Resources.CancelSmall
        Me.cmdCancel.Location = New System.Drawing.Point(357, 4)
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
        Me.PanelButtons.Location = New System.Drawing.Point(8, 209)
        Me.PanelButtons.Name = "PanelButtons"
        Me.PanelButtons.Size = New System.Drawing.Size(445, 32)
        Me.PanelButtons.TabIndex = 1
        '
        'frmLedCtrl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(461, 250)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.PanelButtons)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "frmLedCtrl"
        Me.ShowInTaskbar = False
        Me.Text = "frmLedCtrl"
        Me.GroupBox1.ResumeLayout(False)
        Me.PanelButtons.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents cmdApply As System.Windows.Forms.Button
    Friend WithEvents cmdCopy As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cboLineFault As System.Windows.Forms.ComboBox
    Friend WithEvents cboSpeakerFault As System.Windows.Forms.ComboBox
    Friend WithEvents lblLineFault As System.Windows.Forms.Label
    Friend WithEvents lblSpeakerFault As System.Windows.Forms.Label
    Friend WithEvents lblHistMsg As System.Windows.Forms.Label
    Friend WithEvents PanelButtons As System.Windows.Forms.Panel
End Class
