<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DurationPicker
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.lblColon2 = New System.Windows.Forms.Label
        Me.txtSecs = New System.Windows.Forms.TextBox
        Me.txtMins = New System.Windows.Forms.TextBox
        Me.lblColon1 = New System.Windows.Forms.Label
        Me.txtHours = New System.Windows.Forms.TextBox
        Me.SuspendLayout()
        '
        'lblColon2
        '
        Me.lblColon2.Location = New System.Drawing.Point(73, 3)
        Me.lblColon2.Name = "lblColon2"
        Me.lblColon2.Size = New System.Drawing.Size(10, 13)
        Me.lblColon2.TabIndex = 4
        Me.lblColon2.Text = ":"
        Me.lblColon2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtSecs
        '
        Me.txtSecs.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtSecs.Location = New System.Drawing.Point(88, 4)
        Me.txtSecs.MaxLength = 2
        Me.txtSecs.Name = "txtSecs"
        Me.txtSecs.ShortcutsEnabled = False
        Me.txtSecs.Size = New System.Drawing.Size(22, 13)
        Me.txtSecs.TabIndex = 2
        Me.txtSecs.Text = "00"
        Me.txtSecs.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'txtMins
        '
        Me.txtMins.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtMins.Location = New System.Drawing.Point(46, 4)
        Me.txtMins.MaxLength = 2
        Me.txtMins.Name = "txtMins"
        Me.txtMins.ShortcutsEnabled = False
        Me.txtMins.Size = New System.Drawing.Size(22, 13)
        Me.txtMins.TabIndex = 1
        Me.txtMins.Text = "00"
        Me.txtMins.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblColon1
        '
        Me.lblColon1.Location = New System.Drawing.Point(31, 3)
        Me.lblColon1.Name = "lblColon1"
        Me.lblColon1.Size = New System.Drawing.Size(10, 13)
        Me.lblColon1.TabIndex = 3
        Me.lblColon1.Text = ":"
        Me.lblColon1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtHours
        '
        Me.txtHours.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtHours.Location = New System.Drawing.Point(4, 4)
        Me.txtHours.MaxLength = 2
        Me.txtHours.Name = "txtHours"
        Me.txtHours.ShortcutsEnabled = False
        Me.txtHours.Size = New System.Drawing.Size(22, 13)
        Me.txtHours.TabIndex = 0
        Me.txtHours.Text = "00"
        Me.txtHours.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'DurationPicker
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Controls.Add(Me.lblColon1)
        Me.Controls.Add(Me.txtHours)
        Me.Controls.Add(Me.lblColon2)
        Me.Controls.Add(Me.txtSecs)
        Me.Controls.Add(Me.txtMins)
        Me.MinimumSize = New System.Drawing.Size(75, 22)
        Me.Name = "DurationPicker"
        Me.Size = New System.Drawing.Size(116, 22)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblColon2 As System.Windows.Forms.Label
    Friend WithEvents txtSecs As System.Windows.Forms.TextBox
    Friend WithEvents txtMins As System.Windows.Forms.TextBox
    Friend WithEvents lblColon1 As System.Windows.Forms.Label
    Friend WithEvents txtHours As System.Windows.Forms.TextBox

End Class
