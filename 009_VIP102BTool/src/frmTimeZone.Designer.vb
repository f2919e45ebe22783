<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTimeZone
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
        Me.txtManual = New System.Windows.Forms.TextBox()
        Me.lblManual = New System.Windows.Forms.Label()
        Me.cboTimeZone = New System.Windows.Forms.ComboBox()
        Me.lblTimeZone = New System.Windows.Forms.Label()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.cmdSetZone = New System.Windows.Forms.Button()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.StatusLabelMsg = New System.Windows.Forms.ToolStripStatusLabel()
        Me.cmdCancel = New System.Windows.Forms.ToolStripDropDownButton()
        Me.GroupBox1.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.txtManual)
        Me.GroupBox1.Controls.Add(Me.lblManual)
        Me.GroupBox1.Controls.Add(Me.cboTimeZone)
        Me.GroupBox1.Controls.Add(Me.lblTimeZone)
        Me.GroupBox1.Location = New System.Drawing.Point(15, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(462, 120)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        '
        'txtManual
        '
        Me.txtManual.Font = New System.Drawing.Font("Consolas", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtManual.Location = New System.Drawing.Point(109, 67)
        Me.txtManual.Name = "txtManual"
        Me.txtManual.Size = New System.Drawing.Size(338, 22)
        Me.txtManual.TabIndex = 1
        Me.txtManual.Visible = False
        '
        'lblManual
        '
        Me.lblManual.AutoSize = True
        Me.lblManual.Location = New System.Drawing.Point(17, 71)
        Me.lblManual.Name = "lblManual"
        Me.lblManual.Size = New System.Drawing.Size(72, 13)
        Me.lblManual.TabIndex = 3
        Me.lblManual.Text = "Manual Entry:"
        Me.lblManual.Visible = False
        '
        'cboTimeZone
        '
        Me.cboTimeZone.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboTimeZone.Font = New System.Drawing.Font("Consolas", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboTimeZone.Location = New System.Drawing.Point(109, 35)
        Me.cboTimeZone.Name = "cboTimeZone"
        Me.cboTimeZone.Size = New System.Drawing.Size(338, 22)
        Me.cboTimeZone.TabIndex = 0
        '
        'lblTimeZone
        '
        Me.lblTimeZone.AutoSize = True
        Me.lblTimeZone.Location = New System.Drawing.Point(17, 39)
        Me.lblTimeZone.Name = "lblTimeZone"
        Me.lblTimeZone.Size = New System.Drawing.Size(61, 13)
        Me.lblTimeZone.TabIndex = 2
        Me.lblTimeZone.Text = "Time Zone:"
        '
        'cmdClose
        '
        Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdClose.Location = New System.Drawing.Point(249, 145)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(118, 23)
        Me.cmdClose.TabIndex = 2
        Me.cmdClose.Text = "&Close"
        '
        'cmdSetZone
        '
        Me.cmdSetZone.Location = New System.Drawing.Point(125, 145)
        Me.cmdSetZone.Name = "cmdSetZone"
        Me.cmdSetZone.Size = New System.Drawing.Size(118, 23)
        Me.cmdSetZone.TabIndex = 1
        Me.cmdSetZone.Text = "&Set Time Zone"
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StatusLabelMsg, Me.cmdCancel})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 187)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(495, 22)
        Me.StatusStrip1.SizingGrip = False
        Me.StatusStrip1.TabIndex = 3
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'StatusLabelMsg
        '
        Me.StatusLabelMsg.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StatusLabelMsg.Name = "StatusLabelMsg"
        Me.StatusLabelMsg.Padding = New System.Windows.Forms.Padding(4)
        Me.StatusLabelMsg.Size = New System.Drawing.Size(409, 17)
        Me.StatusLabelMsg.Spring = True
        Me.StatusLabelMsg.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmdCancel
        '
        Me.cmdCancel.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.cmdCancel.Image = My.Resources.Resources.CancelSmall
        Me.cmdCancel.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdCancel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.ShowDropDownArrow = False
        Me.cmdCancel.Size = New System.Drawing.Size(63, 22)
        Me.cmdCancel.Text = "Cancel"
        '
        'frmTimeZone
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdClose
        Me.ClientSize = New System.Drawing.Size(495, 209)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.cmdSetZone)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmTimeZone"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Time Zone"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents cmdSetZone As System.Windows.Forms.Button
    Friend WithEvents cboTimeZone As System.Windows.Forms.ComboBox
    Friend WithEvents lblTimeZone As System.Windows.Forms.Label
    Friend WithEvents txtManual As System.Windows.Forms.TextBox
    Friend WithEvents lblManual As System.Windows.Forms.Label
    Friend WithEvents StatusStrip1 As StatusStrip
    Friend WithEvents StatusLabelMsg As ToolStripStatusLabel
    Friend WithEvents cmdCancel As ToolStripDropDownButton
End Class
