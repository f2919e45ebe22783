<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEncryptAdd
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
        Me.rbRandom = New System.Windows.Forms.RadioButton()
        Me.rbPhrase = New System.Windows.Forms.RadioButton()
        Me.lblConfirm = New System.Windows.Forms.Label()
        Me.lblPhrase = New System.Windows.Forms.Label()
        Me.chkRetainKey = New System.Windows.Forms.CheckBox()
        Me.cmdGenerate = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.txtPhrase = New VIP102BTool.PasswordBox()
        Me.txtConfirm = New VIP102BTool.PasswordBox()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.txtConfirm)
        Me.GroupBox1.Controls.Add(Me.txtPhrase)
        Me.GroupBox1.Controls.Add(Me.rbRandom)
        Me.GroupBox1.Controls.Add(Me.rbPhrase)
        Me.GroupBox1.Controls.Add(Me.lblConfirm)
        Me.GroupBox1.Controls.Add(Me.lblPhrase)
        Me.GroupBox1.Location = New System.Drawing.Point(15, 13)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(512, 170)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        '
        'rbRandom
        '
        Me.rbRandom.AutoSize = True
        Me.rbRandom.Location = New System.Drawing.Point(17, 128)
        Me.rbRandom.Name = "rbRandom"
        Me.rbRandom.Size = New System.Drawing.Size(316, 17)
        Me.rbRandom.TabIndex = 3
        Me.rbRandom.TabStop = True
        Me.rbRandom.Text = "Generate Key From Random - ( More secure, but less flexible )"
        '
        'rbPhrase
        '
        Me.rbPhrase.AutoSize = True
        Me.rbPhrase.Location = New System.Drawing.Point(17, 23)
        Me.rbPhrase.Name = "rbPhrase"
        Me.rbPhrase.Size = New System.Drawing.Size(391, 17)
        Me.rbPhrase.TabIndex = 0
        Me.rbPhrase.TabStop = True
        Me.rbPhrase.Text = "Generate Key From Passphrase - ( Allows key to be regenerated if necessary )"
        '
        'lblConfirm
        '
        Me.lblConfirm.AutoSize = True
        Me.lblConfirm.Location = New System.Drawing.Point(38, 91)
        Me.lblConfirm.Name = "lblConfirm"
        Me.lblConfirm.Size = New System.Drawing.Size(103, 13)
        Me.lblConfirm.TabIndex = 5
        Me.lblConfirm.Text = "Confirm Passphrase:"
        '
        'lblPhrase
        '
        Me.lblPhrase.AutoSize = True
        Me.lblPhrase.Location = New System.Drawing.Point(38, 59)
        Me.lblPhrase.Name = "lblPhrase"
        Me.lblPhrase.Size = New System.Drawing.Size(86, 13)
        Me.lblPhrase.TabIndex = 4
        Me.lblPhrase.Text = "Key Passphrase:"
        '
        'chkRetainKey
        '
        Me.chkRetainKey.AutoSize = True
        Me.chkRetainKey.Location = New System.Drawing.Point(32, 198)
        Me.chkRetainKey.Name = "chkRetainKey"
        Me.chkRetainKey.Size = New System.Drawing.Size(166, 17)
        Me.chkRetainKey.TabIndex = 1
        Me.chkRetainKey.Text = "Remember Key on Tool Close"
        '
        'cmdGenerate
        '
        Me.cmdGenerate.Location = New System.Drawing.Point(277, 195)
        Me.cmdGenerate.Name = "cmdGenerate"
        Me.cmdGenerate.Size = New System.Drawing.Size(122, 23)
        Me.cmdGenerate.TabIndex = 2
        Me.cmdGenerate.Text = "Generate Key"
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(405, 195)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(122, 23)
        Me.cmdCancel.TabIndex = 3
        Me.cmdCancel.Text = "Cancel"
        '
        'txtPhrase
        '
        Me.txtPhrase.Location = New System.Drawing.Point(169, 54)
        Me.txtPhrase.Name = "txtPhrase"
        Me.txtPhrase.ShowPasswordEye = True
        Me.txtPhrase.SiblingBox = Me.txtConfirm
        Me.txtPhrase.Size = New System.Drawing.Size(325, 23)
        Me.txtPhrase.TabIndex = 1
        '
        'txtConfirm
        '
        Me.txtConfirm.Location = New System.Drawing.Point(169, 86)
        Me.txtConfirm.Name = "txtConfirm"
        Me.txtConfirm.ShowPasswordEye = True
        Me.txtConfirm.SiblingBox = Me.txtPhrase
        Me.txtConfirm.Size = New System.Drawing.Size(325, 23)
        Me.txtConfirm.TabIndex = 2
        '
        'frmEncryptAdd
        '
        Me.AcceptButton = Me.cmdGenerate
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(543, 230)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdGenerate)
        Me.Controls.Add(Me.chkRetainKey)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmEncryptAdd"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Generate Encryption Key"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents chkRetainKey As System.Windows.Forms.CheckBox
    Friend WithEvents lblConfirm As System.Windows.Forms.Label
    Friend WithEvents lblPhrase As System.Windows.Forms.Label
    Friend WithEvents cmdGenerate As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents rbRandom As System.Windows.Forms.RadioButton
    Friend WithEvents rbPhrase As System.Windows.Forms.RadioButton
    Friend WithEvents txtPhrase As PasswordBox
    Friend WithEvents txtConfirm As PasswordBox
End Class
