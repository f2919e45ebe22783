<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLssAudioOutputs
    Inherits VIP102BTool.frmLssResourceGroup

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
        Me.tbOutVol = New System.Windows.Forms.TrackBar()
        Me.lblOutVol = New System.Windows.Forms.Label()
        Me.lblOutVolValue = New System.Windows.Forms.Label()
        Me.cboCodecType = New System.Windows.Forms.ComboBox()
        Me.lblCodecType = New System.Windows.Forms.Label()
        Me.chkMonitor = New System.Windows.Forms.CheckBox()
        Me.PanelGroups.SuspendLayout()
        Me.gbMain.SuspendLayout()
        CType(Me.tbOutVol, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PanelGroups
        '
        Me.PanelGroups.Location = New System.Drawing.Point(7, 143)
        Me.PanelGroups.Size = New System.Drawing.Size(497, 297)
        Me.PanelGroups.TabIndex = 5
        '
        'lvGroups
        '
        Me.lvGroups.Size = New System.Drawing.Size(475, 244)
        '
        'gbMain
        '
        Me.gbMain.Controls.Add(Me.chkMonitor)
        Me.gbMain.Controls.Add(Me.tbOutVol)
        Me.gbMain.Controls.Add(Me.lblOutVol)
        Me.gbMain.Controls.Add(Me.lblOutVolValue)
        Me.gbMain.Controls.Add(Me.cboCodecType)
        Me.gbMain.Controls.Add(Me.lblCodecType)
        Me.gbMain.Controls.SetChildIndex(Me.PanelGroups, 0)
        Me.gbMain.Controls.SetChildIndex(Me.lblDesc, 0)
        Me.gbMain.Controls.SetChildIndex(Me.txtDesc, 0)
        Me.gbMain.Controls.SetChildIndex(Me.lblCodecType, 0)
        Me.gbMain.Controls.SetChildIndex(Me.cboCodecType, 0)
        Me.gbMain.Controls.SetChildIndex(Me.lblOutVolValue, 0)
        Me.gbMain.Controls.SetChildIndex(Me.lblOutVol, 0)
        Me.gbMain.Controls.SetChildIndex(Me.tbOutVol, 0)
        Me.gbMain.Controls.SetChildIndex(Me.chkMonitor, 0)
        '
        'tbOutVol
        '
        Me.tbOutVol.AutoSize = False
        Me.tbOutVol.Location = New System.Drawing.Point(122, 88)
        Me.tbOutVol.Maximum = 28
        Me.tbOutVol.Minimum = -48
        Me.tbOutVol.Name = "tbOutVol"
        Me.tbOutVol.Size = New System.Drawing.Size(321, 26)
        Me.tbOutVol.TabIndex = 3
        Me.tbOutVol.TickStyle = System.Windows.Forms.TickStyle.None
        '
        'lblOutVol
        '
        Me.lblOutVol.Location = New System.Drawing.Point(17, 88)
        Me.lblOutVol.Name = "lblOutVol"
        Me.lblOutVol.Size = New System.Drawing.Size(97, 19)
        Me.lblOutVol.TabIndex = 7
        Me.lblOutVol.Text = "Output Volume:"
        Me.lblOutVol.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblOutVolValue
        '
        Me.lblOutVolValue.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblOutVolValue.Location = New System.Drawing.Point(449, 88)
        Me.lblOutVolValue.Name = "lblOutVolValue"
        Me.lblOutVolValue.Size = New System.Drawing.Size(46, 20)
        Me.lblOutVolValue.TabIndex = 8
        Me.lblOutVolValue.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cboCodecType
        '
        Me.cboCodecType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboCodecType.Location = New System.Drawing.Point(122, 54)
        Me.cboCodecType.Name = "cboCodecType"
        Me.cboCodecType.Size = New System.Drawing.Size(373, 21)
        Me.cboCodecType.TabIndex = 2
        '
        'lblCodecType
        '
        Me.lblCodecType.Location = New System.Drawing.Point(17, 54)
        Me.lblCodecType.Name = "lblCodecType"
        Me.lblCodecType.Size = New System.Drawing.Size(97, 20)
        Me.lblCodecType.TabIndex = 6
        Me.lblCodecType.Text = "Codec Type:"
        Me.lblCodecType.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkMonitor
        '
        Me.chkMonitor.AutoSize = True
        Me.chkMonitor.Location = New System.Drawing.Point(122, 120)
        Me.chkMonitor.Name = "chkMonitor"
        Me.chkMonitor.Size = New System.Drawing.Size(133, 17)
        Me.chkMonitor.TabIndex = 4
        Me.chkMonitor.Text = "Local Speaker Monitor"
        Me.chkMonitor.Visible = False
        '
        'frmLssAudioOutputs
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(578, 589)
        Me.Name = "frmLssAudioOutputs"
        Me.PanelGroups.ResumeLayout(False)
        Me.gbMain.ResumeLayout(False)
        Me.gbMain.PerformLayout()
        CType(Me.tbOutVol, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tbOutVol As System.Windows.Forms.TrackBar
    Friend WithEvents lblOutVol As System.Windows.Forms.Label
    Friend WithEvents lblOutVolValue As System.Windows.Forms.Label
    Friend WithEvents cboCodecType As System.Windows.Forms.ComboBox
    Friend WithEvents lblCodecType As System.Windows.Forms.Label
    Friend WithEvents chkMonitor As System.Windows.Forms.CheckBox
End Class
