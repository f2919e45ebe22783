<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PasswordBox
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If (m_ShowImage IsNot Nothing) Then m_ShowImage.Dispose() : m_ShowImage = Nothing
            If (m_HideImage IsNot Nothing) Then m_HideImage.Dispose() : m_HideImage = Nothing
            If (m_ClearImage IsNot Nothing) Then m_ClearImage.Dispose() : m_ClearImage = Nothing
            If (disposing AndAlso (components IsNot Nothing)) Then components.Dispose()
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
        Me.txtPassword = New System.Windows.Forms.TextBox()
        Me.EyeButton = New System.Windows.Forms.PictureBox()
        Me.EyePanel = New System.Windows.Forms.Panel()
        CType(Me.EyeButton, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.EyePanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'txtPassword
        '
        Me.txtPassword.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtPassword.Location = New System.Drawing.Point(3, 3)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.Size = New System.Drawing.Size(142, 15)
        Me.txtPassword.TabIndex = 0
        '
        'EyeButton
        '
        Me.EyeButton.BackColor = System.Drawing.Color.Transparent
        Me.EyeButton.Image = My.Resources.Resources.EyeShow
        Me.EyeButton.Location = New System.Drawing.Point(3, 0)
        Me.EyeButton.Name = "EyeButton"
        Me.EyeButton.Size = New System.Drawing.Size(21, 21)
        Me.EyeButton.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.EyeButton.TabIndex = 1
        Me.EyeButton.TabStop = False
        '
        'EyePanel
        '
        Me.EyePanel.BackColor = System.Drawing.Color.White
        Me.EyePanel.Controls.Add(Me.EyeButton)
        Me.EyePanel.Location = New System.Drawing.Point(148, 0)
        Me.EyePanel.Name = "EyePanel"
        Me.EyePanel.Size = New System.Drawing.Size(27, 21)
        Me.EyePanel.TabIndex = 1
        Me.EyePanel.Visible = False
        '
        'PasswordBox
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Controls.Add(Me.EyePanel)
        Me.Controls.Add(Me.txtPassword)
        Me.Font = New System.Drawing.Font("Consolas", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "PasswordBox"
        Me.Size = New System.Drawing.Size(175, 21)
        CType(Me.EyeButton, System.ComponentModel.ISupportInitialize).EndInit()
        Me.EyePanel.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents EyeButton As System.Windows.Forms.PictureBox
    Friend WithEvents EyePanel As System.Windows.Forms.Panel

End Class
