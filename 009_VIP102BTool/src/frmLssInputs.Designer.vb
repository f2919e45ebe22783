<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLssInputs
    Inherits VIP102BTool.frmLssResource

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerNonUserCode()> _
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblInputMode = New System.Windows.Forms.Label()
        Me.cboInputMode = New System.Windows.Forms.ComboBox()
        Me.lblAlarmZone = New System.Windows.Forms.Label()
        Me.nudAlarmZone = New System.Windows.Forms.NumericUpDown()
        Me.gbMain.SuspendLayout()
        CType(Me.nudAlarmZone, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gbMain
        '
        Me.gbMain.Controls.Add(Me.nudAlarmZone)
        Me.gbMain.Controls.Add(Me.lblAlarmZone)
        Me.gbMain.Controls.Add(Me.lblInputMode)
        Me.gbMain.Controls.Add(Me.cboInputMode)
        Me.gbMain.Controls.SetChildIndex(Me.cboInputMode, 0)
        Me.gbMain.Controls.SetChildIndex(Me.lblInputMode, 0)
        Me.gbMain.Controls.SetChildIndex(Me.lblDesc, 0)
        Me.gbMain.Controls.SetChildIndex(Me.txtDesc, 0)
        Me.gbMain.Controls.SetChildIndex(Me.lblAlarmZone, 0)
        Me.gbMain.Controls.SetChildIndex(Me.nudAlarmZone, 0)
        '
        'lblDesc
        '
        Me.lblDesc.Size = New System.Drawing.Size(130, 20)
        '
        'txtDesc
        '
        Me.txtDesc.Location = New System.Drawing.Point(157, 24)
        Me.txtDesc.Size = New System.Drawing.Size(338, 20)
        '
        'lblInputMode
        '
        Me.lblInputMode.Location = New System.Drawing.Point(17, 54)
        Me.lblInputMode.Name = "lblInputMode"
        Me.lblInputMode.Size = New System.Drawing.Size(130, 20)
        Me.lblInputMode.TabIndex = 4
        Me.lblInputMode.Text = "Input Function:"
        Me.lblInputMode.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboInputMode
        '
        Me.cboInputMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboInputMode.Location = New System.Drawing.Point(157, 54)
        Me.cboInputMode.Name = "cboInputMode"
        Me.cboInputMode.Size = New System.Drawing.Size(338, 21)
        Me.cboInputMode.TabIndex = 2
        '
        'lblAlarmZone
        '
        Me.lblAlarmZone.Location = New System.Drawing.Point(17, 88)
        Me.lblAlarmZone.Name = "lblAlarmZone"
        Me.lblAlarmZone.Size = New System.Drawing.Size(130, 20)
        Me.lblAlarmZone.TabIndex = 5
        Me.lblAlarmZone.Text = "Fire Zone Monitored:"
        Me.lblAlarmZone.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblAlarmZone.Visible = False
        '
        'nudAlarmZone
        '
        Me.nudAlarmZone.Location = New System.Drawing.Point(157, 88)
        Me.nudAlarmZone.Name = "nudAlarmZone"
        Me.nudAlarmZone.Size = New System.Drawing.Size(86, 20)
        Me.nudAlarmZone.TabIndex = 3
        Me.nudAlarmZone.Visible = False
        '
        'frmLssInputs
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(578, 460)
        Me.Name = "frmLssInputs"
        Me.gbMain.ResumeLayout(False)
        Me.gbMain.PerformLayout()
        CType(Me.nudAlarmZone, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblInputMode As System.Windows.Forms.Label
    Friend WithEvents cboInputMode As System.Windows.Forms.ComboBox
    Friend WithEvents lblAlarmZone As System.Windows.Forms.Label
    Friend WithEvents nudAlarmZone As System.Windows.Forms.NumericUpDown
End Class
