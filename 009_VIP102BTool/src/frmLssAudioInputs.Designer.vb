<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLssAudioInputs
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
        Me.lblInputType = New System.Windows.Forms.Label()
        Me.cboInputType = New System.Windows.Forms.ComboBox()
        Me.cboCodecType = New System.Windows.Forms.ComboBox()
        Me.lblCodecType = New System.Windows.Forms.Label()
        Me.tbInVol = New System.Windows.Forms.TrackBar()
        Me.lblInVol = New System.Windows.Forms.Label()
        Me.lblInVolValue = New System.Windows.Forms.Label()
        Me.chkVOX = New System.Windows.Forms.CheckBox()
        Me.chkIsManPage = New System.Windows.Forms.CheckBox()
        Me.chkAntiFeedback = New System.Windows.Forms.CheckBox()
        Me.gbMain.SuspendLayout()
        CType(Me.tbInVol, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gbMain
        '
        Me.gbMain.Controls.Add(Me.chkAntiFeedback)
        Me.gbMain.Controls.Add(Me.chkIsManPage)
        Me.gbMain.Controls.Add(Me.chkVOX)
        Me.gbMain.Controls.Add(Me.tbInVol)
        Me.gbMain.Controls.Add(Me.lblInVol)
        Me.gbMain.Controls.Add(Me.lblInVolValue)
        Me.gbMain.Controls.Add(Me.cboCodecType)
        Me.gbMain.Controls.Add(Me.lblCodecType)
        Me.gbMain.Controls.Add(Me.lblInputType)
        Me.gbMain.Controls.Add(Me.cboInputType)
        Me.gbMain.Controls.SetChildIndex(Me.lblDesc, 0)
        Me.gbMain.Controls.SetChildIndex(Me.txtDesc, 0)
        Me.gbMain.Controls.SetChildIndex(Me.cboInputType, 0)
        Me.gbMain.Controls.SetChildIndex(Me.lblInputType, 0)
        Me.gbMain.Controls.SetChildIndex(Me.lblCodecType, 0)
        Me.gbMain.Controls.SetChildIndex(Me.cboCodecType, 0)
        Me.gbMain.Controls.SetChildIndex(Me.lblInVolValue, 0)
        Me.gbMain.Controls.SetChildIndex(Me.lblInVol, 0)
        Me.gbMain.Controls.SetChildIndex(Me.tbInVol, 0)
        Me.gbMain.Controls.SetChildIndex(Me.chkVOX, 0)
        Me.gbMain.Controls.SetChildIndex(Me.chkIsManPage, 0)
        Me.gbMain.Controls.SetChildIndex(Me.chkAntiFeedback, 0)
        '
        'lblInputType
        '
        Me.lblInputType.Location = New System.Drawing.Point(17, 54)
        Me.lblInputType.Name = "lblInputType"
        Me.lblInputType.Size = New System.Drawing.Size(97, 20)
        Me.lblInputType.TabIndex = 9
        Me.lblInputType.Text = "Input Type:"
        Me.lblInputType.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboInputType
        '
        Me.cboInputType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboInputType.Location = New System.Drawing.Point(122, 54)
        Me.cboInputType.Name = "cboInputType"
        Me.cboInputType.Size = New System.Drawing.Size(373, 21)
        Me.cboInputType.TabIndex = 2
        '
        'cboCodecType
        '
        Me.cboCodecType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboCodecType.Location = New System.Drawing.Point(122, 88)
        Me.cboCodecType.Name = "cboCodecType"
        Me.cboCodecType.Size = New System.Drawing.Size(373, 21)
        Me.cboCodecType.TabIndex = 3
        Me.cboCodecType.Visible = False
        '
        'lblCodecType
        '
        Me.lblCodecType.Location = New System.Drawing.Point(17, 88)
        Me.lblCodecType.Name = "lblCodecType"
        Me.lblCodecType.Size = New System.Drawing.Size(97, 20)
        Me.lblCodecType.TabIndex = 10
        Me.lblCodecType.Text = "Codec Type:"
        Me.lblCodecType.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblCodecType.Visible = False
        '
        'tbInVol
        '
        Me.tbInVol.AutoSize = False
        Me.tbInVol.Location = New System.Drawing.Point(122, 122)
        Me.tbInVol.Maximum = 28
        Me.tbInVol.Minimum = -48
        Me.tbInVol.Name = "tbInVol"
        Me.tbInVol.Size = New System.Drawing.Size(321, 26)
        Me.tbInVol.TabIndex = 4
        Me.tbInVol.TickStyle = System.Windows.Forms.TickStyle.None
        Me.tbInVol.Visible = False
        '
        'lblInVol
        '
        Me.lblInVol.Location = New System.Drawing.Point(17, 122)
        Me.lblInVol.Name = "lblInVol"
        Me.lblInVol.Size = New System.Drawing.Size(97, 19)
        Me.lblInVol.TabIndex = 11
        Me.lblInVol.Text = "Input Volume:"
        Me.lblInVol.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblInVol.Visible = False
        '
        'lblInVolValue
        '
        Me.lblInVolValue.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblInVolValue.Location = New System.Drawing.Point(449, 122)
        Me.lblInVolValue.Name = "lblInVolValue"
        Me.lblInVolValue.Size = New System.Drawing.Size(46, 20)
        Me.lblInVolValue.TabIndex = 5
        Me.lblInVolValue.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblInVolValue.Visible = False
        '
        'chkVOX
        '
        Me.chkVOX.AutoSize = True
        Me.chkVOX.Location = New System.Drawing.Point(122, 154)
        Me.chkVOX.Name = "chkVOX"
        Me.chkVOX.Size = New System.Drawing.Size(119, 17)
        Me.chkVOX.TabIndex = 6
        Me.chkVOX.Text = "Use VOX Detection"
        Me.chkVOX.Visible = False
        '
        'chkIsManPage
        '
        Me.chkIsManPage.AutoSize = True
        Me.chkIsManPage.Location = New System.Drawing.Point(122, 187)
        Me.chkIsManPage.Name = "chkIsManPage"
        Me.chkIsManPage.Size = New System.Drawing.Size(145, 17)
        Me.chkIsManPage.TabIndex = 7
        Me.chkIsManPage.Text = "Paging Microphone Input"
        Me.chkIsManPage.Visible = False
        '
        'chkAntiFeedback
        '
        Me.chkAntiFeedback.AutoSize = True
        Me.chkAntiFeedback.Location = New System.Drawing.Point(313, 187)
        Me.chkAntiFeedback.Name = "chkAntiFeedback"
        Me.chkAntiFeedback.Size = New System.Drawing.Size(140, 17)
        Me.chkAntiFeedback.TabIndex = 8
        Me.chkAntiFeedback.Text = "Anti-Feedback Buffering"
        Me.chkAntiFeedback.Visible = False
        '
        'frmLssAudioInputs
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(578, 460)
        Me.Name = "frmLssAudioInputs"
        Me.gbMain.ResumeLayout(False)
        Me.gbMain.PerformLayout()
        CType(Me.tbInVol, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblInputType As System.Windows.Forms.Label
    Friend WithEvents cboInputType As System.Windows.Forms.ComboBox
    Friend WithEvents cboCodecType As System.Windows.Forms.ComboBox
    Friend WithEvents lblCodecType As System.Windows.Forms.Label
    Friend WithEvents tbInVol As System.Windows.Forms.TrackBar
    Friend WithEvents lblInVol As System.Windows.Forms.Label
    Friend WithEvents lblInVolValue As System.Windows.Forms.Label
    Friend WithEvents chkVOX As System.Windows.Forms.CheckBox
    Friend WithEvents chkAntiFeedback As System.Windows.Forms.CheckBox
    Friend WithEvents chkIsManPage As System.Windows.Forms.CheckBox

End Class
