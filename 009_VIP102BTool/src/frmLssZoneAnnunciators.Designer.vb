<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLssZoneAnnunciators
    Inherits VIP102BTool.frmLssResource

    'Form overrides dispose to clean up the component list.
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
        Me.lblMode = New System.Windows.Forms.Label
        Me.cboMode = New System.Windows.Forms.ComboBox
        Me.lblGroup = New System.Windows.Forms.Label
        Me.cboGroup = New System.Windows.Forms.ComboBox
        Me.lblMimicKey = New System.Windows.Forms.Label
        Me.cboMimicKey = New System.Windows.Forms.ComboBox
        Me.chkSilence = New System.Windows.Forms.CheckBox
        Me.lblProgMode = New System.Windows.Forms.Label
        Me.cboProgMode = New System.Windows.Forms.ComboBox
        Me.gbMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbMain
        '
        Me.gbMain.Controls.Add(Me.lblGroup)
        Me.gbMain.Controls.Add(Me.cboGroup)
        Me.gbMain.Controls.Add(Me.lblMode)
        Me.gbMain.Controls.Add(Me.cboMode)
        Me.gbMain.Controls.Add(Me.cboProgMode)
        Me.gbMain.Controls.Add(Me.lblProgMode)
        Me.gbMain.Controls.Add(Me.lblMimicKey)
        Me.gbMain.Controls.Add(Me.cboMimicKey)
        Me.gbMain.Controls.Add(Me.chkSilence)
        Me.gbMain.Controls.SetChildIndex(Me.chkSilence, 0)
        Me.gbMain.Controls.SetChildIndex(Me.cboMimicKey, 0)
        Me.gbMain.Controls.SetChildIndex(Me.lblMimicKey, 0)
        Me.gbMain.Controls.SetChildIndex(Me.lblProgMode, 0)
        Me.gbMain.Controls.SetChildIndex(Me.cboProgMode, 0)
        Me.gbMain.Controls.SetChildIndex(Me.lblDesc, 0)
        Me.gbMain.Controls.SetChildIndex(Me.txtDesc, 0)
        Me.gbMain.Controls.SetChildIndex(Me.cboMode, 0)
        Me.gbMain.Controls.SetChildIndex(Me.lblMode, 0)
        Me.gbMain.Controls.SetChildIndex(Me.cboGroup, 0)
        Me.gbMain.Controls.SetChildIndex(Me.lblGroup, 0)
        '
        'lblDesc
        '
        Me.lblDesc.TabIndex = 6
        '
        'txtDesc
        '
        Me.txtDesc.Location = New System.Drawing.Point(157, 24)
        Me.txtDesc.Size = New System.Drawing.Size(338, 20)
        '
        'lblMode
        '
        Me.lblMode.Location = New System.Drawing.Point(17, 54)
        Me.lblMode.Name = "lblMode"
        Me.lblMode.Size = New System.Drawing.Size(134, 20)
        Me.lblMode.TabIndex = 7
        Me.lblMode.Text = "Annunciator Function:"
        Me.lblMode.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboMode
        '
        Me.cboMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboMode.Location = New System.Drawing.Point(157, 54)
        Me.cboMode.Name = "cboMode"
        Me.cboMode.Size = New System.Drawing.Size(338, 21)
        Me.cboMode.TabIndex = 1
        '
        'lblGroup
        '
        Me.lblGroup.Location = New System.Drawing.Point(17, 88)
        Me.lblGroup.Name = "lblGroup"
        Me.lblGroup.Size = New System.Drawing.Size(134, 20)
        Me.lblGroup.TabIndex = 8
        Me.lblGroup.Text = "Audio Group:"
        Me.lblGroup.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblGroup.Visible = False
        '
        'cboGroup
        '
        Me.cboGroup.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboGroup.Location = New System.Drawing.Point(157, 88)
        Me.cboGroup.Name = "cboGroup"
        Me.cboGroup.Size = New System.Drawing.Size(338, 21)
        Me.cboGroup.TabIndex = 2
        Me.cboGroup.Visible = False
        '
        'lblMimicKey
        '
        Me.lblMimicKey.Location = New System.Drawing.Point(17, 88)
        Me.lblMimicKey.Name = "lblMimicKey"
        Me.lblMimicKey.Size = New System.Drawing.Size(134, 20)
        Me.lblMimicKey.TabIndex = 9
        Me.lblMimicKey.Text = "Button to Mimic:"
        Me.lblMimicKey.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblMimicKey.Visible = False
        '
        'cboMimicKey
        '
        Me.cboMimicKey.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboMimicKey.Location = New System.Drawing.Point(157, 88)
        Me.cboMimicKey.Name = "cboMimicKey"
        Me.cboMimicKey.Size = New System.Drawing.Size(338, 21)
        Me.cboMimicKey.TabIndex = 3
        Me.cboMimicKey.Visible = False
        '
        'chkSilence
        '
        Me.chkSilence.AutoSize = True
        Me.chkSilence.Location = New System.Drawing.Point(157, 90)
        Me.chkSilence.Name = "chkSilence"
        Me.chkSilence.Size = New System.Drawing.Size(123, 17)
        Me.chkSilence.TabIndex = 5
        Me.chkSilence.Text = "Silence Audible Only"
        Me.chkSilence.Visible = False
        '
        'lblProgMode
        '
        Me.lblProgMode.Location = New System.Drawing.Point(17, 88)
        Me.lblProgMode.Name = "lblProgMode"
        Me.lblProgMode.Size = New System.Drawing.Size(134, 20)
        Me.lblProgMode.TabIndex = 10
        Me.lblProgMode.Text = "Button Operation:"
        Me.lblProgMode.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblProgMode.Visible = False
        '
        'cboProgMode
        '
        Me.cboProgMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboProgMode.Location = New System.Drawing.Point(157, 88)
        Me.cboProgMode.Name = "cboProgMode"
        Me.cboProgMode.Size = New System.Drawing.Size(338, 21)
        Me.cboProgMode.TabIndex = 4
        Me.cboProgMode.Visible = False
        '
        'frmLssZoneAnnunciators
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(578, 460)
        Me.Name = "frmLssZoneAnnunciators"
        Me.gbMain.ResumeLayout(False)
        Me.gbMain.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblMode As System.Windows.Forms.Label
    Friend WithEvents cboMode As System.Windows.Forms.ComboBox
    Friend WithEvents lblGroup As System.Windows.Forms.Label
    Friend WithEvents cboGroup As System.Windows.Forms.ComboBox
    Friend WithEvents lblMimicKey As System.Windows.Forms.Label
    Friend WithEvents cboMimicKey As System.Windows.Forms.ComboBox
    Friend WithEvents chkSilence As System.Windows.Forms.CheckBox
    Friend WithEvents lblProgMode As System.Windows.Forms.Label
    Friend WithEvents cboProgMode As System.Windows.Forms.ComboBox
End Class
