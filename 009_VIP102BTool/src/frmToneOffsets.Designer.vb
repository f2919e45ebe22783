<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmToneOffsets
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
        Me.components = New System.ComponentModel.Container()
        Me.cmdRefresh = New System.Windows.Forms.Button()
        Me.cmdDefaults = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.PanelRingTone = New System.Windows.Forms.Panel()
        Me.lblRingTone = New System.Windows.Forms.Label()
        Me.lblRingToneVal = New System.Windows.Forms.Label()
        Me.tbRingTone = New System.Windows.Forms.TrackBar()
        Me.PanelRingback = New System.Windows.Forms.Panel()
        Me.tbRingback = New System.Windows.Forms.TrackBar()
        Me.lblRingback = New System.Windows.Forms.Label()
        Me.lblRingbackVal = New System.Windows.Forms.Label()
        Me.PanelPrivacy = New System.Windows.Forms.Panel()
        Me.tbPrivacy = New System.Windows.Forms.TrackBar()
        Me.lblPrivacyVal = New System.Windows.Forms.Label()
        Me.lblPrivacy = New System.Windows.Forms.Label()
        Me.lblNone = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.PanelPreAnn = New System.Windows.Forms.Panel()
        Me.tbPreAnn = New System.Windows.Forms.TrackBar()
        Me.lblPreAnnVal = New System.Windows.Forms.Label()
        Me.lblPreAnn = New System.Windows.Forms.Label()
        Me.GroupBox1.SuspendLayout()
        Me.PanelRingTone.SuspendLayout()
        CType(Me.tbRingTone, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelRingback.SuspendLayout()
        CType(Me.tbRingback, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelPrivacy.SuspendLayout()
        CType(Me.tbPrivacy, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelPreAnn.SuspendLayout()
        CType(Me.tbPreAnn, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdRefresh
        '
        Me.cmdRefresh.Image = Global.VIP102BTool.My.Resources.Resources.UndoSmall
        Me.cmdRefresh.Location = New System.Drawing.Point(477, 232)
        Me.cmdRefresh.Name = "cmdRefresh"
        Me.cmdRefresh.Size = New System.Drawing.Size(39, 23)
        Me.cmdRefresh.TabIndex = 1
        Me.ToolTip1.SetToolTip(Me.cmdRefresh, "Restore sliders to initially selected values")
        '
        'cmdDefaults
        '
        Me.cmdDefaults.Location = New System.Drawing.Point(316, 232)
        Me.cmdDefaults.Name = "cmdDefaults"
        Me.cmdDefaults.Size = New System.Drawing.Size(75, 23)
        Me.cmdDefaults.TabIndex = 4
        Me.cmdDefaults.Text = "&Defaults"
        '
        'cmdCancel
        '
        Me.cmdCancel.Location = New System.Drawing.Point(235, 232)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 3
        Me.cmdCancel.Text = "&Cancel"
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(154, 232)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 23)
        Me.cmdOK.TabIndex = 2
        Me.cmdOK.Text = "&OK"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.PanelPreAnn)
        Me.GroupBox1.Controls.Add(Me.PanelRingTone)
        Me.GroupBox1.Controls.Add(Me.PanelRingback)
        Me.GroupBox1.Controls.Add(Me.PanelPrivacy)
        Me.GroupBox1.Controls.Add(Me.lblNone)
        Me.GroupBox1.Location = New System.Drawing.Point(15, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(515, 209)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        '
        'PanelRingTone
        '
        Me.PanelRingTone.Controls.Add(Me.lblRingTone)
        Me.PanelRingTone.Controls.Add(Me.lblRingToneVal)
        Me.PanelRingTone.Controls.Add(Me.tbRingTone)
        Me.PanelRingTone.Location = New System.Drawing.Point(7, 20)
        Me.PanelRingTone.Name = "PanelRingTone"
        Me.PanelRingTone.Size = New System.Drawing.Size(500, 40)
        Me.PanelRingTone.TabIndex = 0
        '
        'lblRingTone
        '
        Me.lblRingTone.Location = New System.Drawing.Point(8, 7)
        Me.lblRingTone.Name = "lblRingTone"
        Me.lblRingTone.Size = New System.Drawing.Size(131, 19)
        Me.lblRingTone.TabIndex = 1
        Me.lblRingTone.Text = "Ring Tone Offset:"
        Me.lblRingTone.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblRingToneVal
        '
        Me.lblRingToneVal.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblRingToneVal.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRingToneVal.Location = New System.Drawing.Point(456, 7)
        Me.lblRingToneVal.Name = "lblRingToneVal"
        Me.lblRingToneVal.Size = New System.Drawing.Size(39, 20)
        Me.lblRingToneVal.TabIndex = 2
        Me.lblRingToneVal.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'tbRingTone
        '
        Me.tbRingTone.AutoSize = False
        Me.tbRingTone.Location = New System.Drawing.Point(149, 7)
        Me.tbRingTone.Maximum = 12
        Me.tbRingTone.Minimum = -12
        Me.tbRingTone.Name = "tbRingTone"
        Me.tbRingTone.Size = New System.Drawing.Size(300, 26)
        Me.tbRingTone.TabIndex = 0
        '
        'PanelRingback
        '
        Me.PanelRingback.Controls.Add(Me.tbRingback)
        Me.PanelRingback.Controls.Add(Me.lblRingback)
        Me.PanelRingback.Controls.Add(Me.lblRingbackVal)
        Me.PanelRingback.Location = New System.Drawing.Point(7, 65)
        Me.PanelRingback.Name = "PanelRingback"
        Me.PanelRingback.Size = New System.Drawing.Size(500, 40)
        Me.PanelRingback.TabIndex = 1
        '
        'tbRingback
        '
        Me.tbRingback.AutoSize = False
        Me.tbRingback.Location = New System.Drawing.Point(149, 7)
        Me.tbRingback.Maximum = 12
        Me.tbRingback.Minimum = -12
        Me.tbRingback.Name = "tbRingback"
        Me.tbRingback.Size = New System.Drawing.Size(300, 26)
        Me.tbRingback.TabIndex = 0
        '
        'lblRingback
        '
        Me.lblRingback.Location = New System.Drawing.Point(8, 7)
        Me.lblRingback.Name = "lblRingback"
        Me.lblRingback.Size = New System.Drawing.Size(131, 19)
        Me.lblRingback.TabIndex = 1
        Me.lblRingback.Text = "Ringback Tone Offset:"
        Me.lblRingback.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblRingbackVal
        '
        Me.lblRingbackVal.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblRingbackVal.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRingbackVal.Location = New System.Drawing.Point(456, 7)
        Me.lblRingbackVal.Name = "lblRingbackVal"
        Me.lblRingbackVal.Size = New System.Drawing.Size(39, 20)
        Me.lblRingbackVal.TabIndex = 2
        Me.lblRingbackVal.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'PanelPrivacy
        '
        Me.PanelPrivacy.Controls.Add(Me.tbPrivacy)
        Me.PanelPrivacy.Controls.Add(Me.lblPrivacyVal)
        Me.PanelPrivacy.Controls.Add(Me.lblPrivacy)
        Me.PanelPrivacy.Location = New System.Drawing.Point(7, 110)
        Me.PanelPrivacy.Name = "PanelPrivacy"
        Me.PanelPrivacy.Size = New System.Drawing.Size(500, 40)
        Me.PanelPrivacy.TabIndex = 2
        '
        'tbPrivacy
        '
        Me.tbPrivacy.AutoSize = False
        Me.tbPrivacy.Location = New System.Drawing.Point(149, 7)
        Me.tbPrivacy.Maximum = 12
        Me.tbPrivacy.Minimum = -12
        Me.tbPrivacy.Name = "tbPrivacy"
        Me.tbPrivacy.Size = New System.Drawing.Size(300, 26)
        Me.tbPrivacy.TabIndex = 0
        '
        'lblPrivacyVal
        '
        Me.lblPrivacyVal.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblPrivacyVal.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPrivacyVal.Location = New System.Drawing.Point(456, 7)
        Me.lblPrivacyVal.Name = "lblPrivacyVal"
        Me.lblPrivacyVal.Size = New System.Drawing.Size(39, 20)
        Me.lblPrivacyVal.TabIndex = 2
        Me.lblPrivacyVal.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblPrivacy
        '
        Me.lblPrivacy.Location = New System.Drawing.Point(8, 7)
        Me.lblPrivacy.Name = "lblPrivacy"
        Me.lblPrivacy.Size = New System.Drawing.Size(131, 19)
        Me.lblPrivacy.TabIndex = 1
        Me.lblPrivacy.Text = "Privacy Tone Offset:"
        Me.lblPrivacy.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblNone
        '
        Me.lblNone.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblNone.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNone.Location = New System.Drawing.Point(3, 16)
        Me.lblNone.Name = "lblNone"
        Me.lblNone.Size = New System.Drawing.Size(509, 190)
        Me.lblNone.TabIndex = 4
        Me.lblNone.Text = "There are no Tone Volume Offsets that can be adjusted."
        Me.lblNone.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblNone.Visible = False
        '
        'PanelPreAnn
        '
        Me.PanelPreAnn.Controls.Add(Me.tbPreAnn)
        Me.PanelPreAnn.Controls.Add(Me.lblPreAnnVal)
        Me.PanelPreAnn.Controls.Add(Me.lblPreAnn)
        Me.PanelPreAnn.Location = New System.Drawing.Point(6, 155)
        Me.PanelPreAnn.Name = "PanelPreAnn"
        Me.PanelPreAnn.Size = New System.Drawing.Size(500, 40)
        Me.PanelPreAnn.TabIndex = 3
        '
        'tbPreAnn
        '
        Me.tbPreAnn.AutoSize = False
        Me.tbPreAnn.Location = New System.Drawing.Point(149, 7)
        Me.tbPreAnn.Maximum = 12
        Me.tbPreAnn.Minimum = -12
        Me.tbPreAnn.Name = "tbPreAnn"
        Me.tbPreAnn.Size = New System.Drawing.Size(300, 26)
        Me.tbPreAnn.TabIndex = 0
        '
        'lblPreAnnVal
        '
        Me.lblPreAnnVal.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblPreAnnVal.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPreAnnVal.Location = New System.Drawing.Point(456, 7)
        Me.lblPreAnnVal.Name = "lblPreAnnVal"
        Me.lblPreAnnVal.Size = New System.Drawing.Size(39, 20)
        Me.lblPreAnnVal.TabIndex = 2
        Me.lblPreAnnVal.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblPreAnn
        '
        Me.lblPreAnn.Location = New System.Drawing.Point(8, 7)
        Me.lblPreAnn.Name = "lblPreAnn"
        Me.lblPreAnn.Size = New System.Drawing.Size(131, 19)
        Me.lblPreAnn.TabIndex = 1
        Me.lblPreAnn.Text = "Pre-Announce Offset:"
        Me.lblPreAnn.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'frmToneOffsets
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(545, 268)
        Me.Controls.Add(Me.cmdRefresh)
        Me.Controls.Add(Me.cmdDefaults)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmToneOffsets"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Tone Volume Offsets"
        Me.GroupBox1.ResumeLayout(False)
        Me.PanelRingTone.ResumeLayout(False)
        CType(Me.tbRingTone, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelRingback.ResumeLayout(False)
        CType(Me.tbRingback, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelPrivacy.ResumeLayout(False)
        CType(Me.tbPrivacy, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelPreAnn.ResumeLayout(False)
        CType(Me.tbPreAnn, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cmdRefresh As System.Windows.Forms.Button
    Friend WithEvents cmdDefaults As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents tbPrivacy As System.Windows.Forms.TrackBar
    Friend WithEvents lblPrivacyVal As System.Windows.Forms.Label
    Friend WithEvents tbRingback As System.Windows.Forms.TrackBar
    Friend WithEvents lblRingbackVal As System.Windows.Forms.Label
    Friend WithEvents tbRingTone As System.Windows.Forms.TrackBar
    Friend WithEvents lblRingToneVal As System.Windows.Forms.Label
    Friend WithEvents lblPrivacy As System.Windows.Forms.Label
    Friend WithEvents lblRingback As System.Windows.Forms.Label
    Friend WithEvents lblRingTone As System.Windows.Forms.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents PanelRingTone As System.Windows.Forms.Panel
    Friend WithEvents PanelRingback As System.Windows.Forms.Panel
    Friend WithEvents PanelPrivacy As System.Windows.Forms.Panel
    Friend WithEvents lblNone As System.Windows.Forms.Label
    Friend WithEvents PanelPreAnn As System.Windows.Forms.Panel
    Friend WithEvents tbPreAnn As System.Windows.Forms.TrackBar
    Friend WithEvents lblPreAnnVal As System.Windows.Forms.Label
    Friend WithEvents lblPreAnn As System.Windows.Forms.Label
End Class
