<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmVideo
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
        Me.lblPhoneSystem = New System.Windows.Forms.Label
        Me.cboPhoneSystem = New System.Windows.Forms.ComboBox
        Me.lvConfig = New System.Windows.Forms.ListView
        Me.ColumnParam = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnStream = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnValue = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.lblValue = New System.Windows.Forms.Label
        Me.cboValue = New System.Windows.Forms.ComboBox
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.lblDvrStream = New System.Windows.Forms.Label
        Me.txtDvrStream = New System.Windows.Forms.TextBox
        Me.lblDvrDest = New System.Windows.Forms.Label
        Me.txtDvrDest = New System.Windows.Forms.TextBox
        Me.lblDvrPort = New System.Windows.Forms.Label
        Me.txtDvrPort = New System.Windows.Forms.TextBox
        Me.lblDvrRtpPload = New System.Windows.Forms.Label
        Me.txtDvrRtpPload = New System.Windows.Forms.TextBox
        Me.PanelButtons = New System.Windows.Forms.Panel
        Me.cmdApply = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.PanelButtons.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.lblPhoneSystem)
        Me.GroupBox1.Controls.Add(Me.cboPhoneSystem)
        Me.GroupBox1.Controls.Add(Me.lvConfig)
        Me.GroupBox1.Controls.Add(Me.lblValue)
        Me.GroupBox1.Controls.Add(Me.cboValue)
        Me.GroupBox1.Location = New System.Drawing.Point(16, 16)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(427, 236)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Video"
        '
        'lblPhoneSystem
        '
        Me.lblPhoneSystem.Location = New System.Drawing.Point(16, 22)
        Me.lblPhoneSystem.Name = "lblPhoneSystem"
        Me.lblPhoneSystem.Size = New System.Drawing.Size(110, 20)
        Me.lblPhoneSystem.TabIndex = 3
        Me.lblPhoneSystem.Text = "Phone System:"
        Me.lblPhoneSystem.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboPhoneSystem
        '
        Me.cboPhoneSystem.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboPhoneSystem.Location = New System.Drawing.Point(132, 22)
        Me.cboPhoneSystem.Name = "cboPhoneSystem"
        Me.cboPhoneSystem.Size = New System.Drawing.Size(277, 21)
        Me.cboPhoneSystem.TabIndex = 0
        '
        'lvConfig
        '
        Me.lvConfig.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnParam, Me.ColumnStream, Me.ColumnValue})
        Me.lvConfig.FullRowSelect = True
        Me.lvConfig.HideSelection = False
        Me.lvConfig.Location = New System.Drawing.Point(19, 54)
        Me.lvConfig.MultiSelect = False
        Me.lvConfig.Name = "lvConfig"
        Me.lvConfig.Size = New System.Drawing.Size(390, 140)
        Me.lvConfig.TabIndex = 1
        Me.lvConfig.UseCompatibleStateImageBehavior = False
        Me.lvConfig.View = System.Windows.Forms.View.Details
        '
        'ColumnParam
        '
        Me.ColumnParam.Text = "Setting"
        Me.ColumnParam.Width = 140
        '
        'ColumnStream
        '
        Me.ColumnStream.Text = "Stream"
        Me.ColumnStream.Width = 60
        '
        'ColumnValue
        '
        Me.ColumnValue.Text = "Value"
        Me.ColumnValue.Width = 170
        '
        'lblValue
        '
        Me.lblValue.Location = New System.Drawing.Point(16, 202)
        Me.lblValue.Name = "lblValue"
        Me.lblValue.Size = New System.Drawing.Size(110, 20)
        Me.lblValue.TabIndex = 4
        Me.lblValue.Text = "Selected Value:"
        Me.lblValue.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboValue
        '
        Me.cboValue.Location = New System.Drawing.Point(132, 202)
        Me.cboValue.Name = "cboValue"
        Me.cboValue.Size = New System.Drawing.Size(277, 21)
        Me.cboValue.TabIndex = 2
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.lblDvrStream)
        Me.GroupBox2.Controls.Add(Me.txtDvrStream)
        Me.GroupBox2.Controls.Add(Me.lblDvrDest)
        Me.GroupBox2.Controls.Add(Me.txtDvrDest)
        Me.GroupBox2.Controls.Add(Me.lblDvrPort)
        Me.GroupBox2.Controls.Add(Me.txtDvrPort)
        Me.GroupBox2.Controls.Add(Me.lblDvrRtpPload)
        Me.GroupBox2.Controls.Add(Me.txtDvrRtpPload)
        Me.GroupBox2.Location = New System.Drawing.Point(16, 258)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(427, 132)
        Me.GroupBox2.TabIndex = 1
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "DVR Video Stream"
        '
        'lblDvrStream
        '
        Me.lblDvrStream.Location = New System.Drawing.Point(16, 22)
        Me.lblDvrStream.Name = "lblDvrStream"
        Me.lblDvrStream.Size = New System.Drawing.Size(160, 20)
        Me.lblDvrStream.TabIndex = 4
        Me.lblDvrStream.Text = "Stream ( 0 = Off ):"
        Me.lblDvrStream.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtDvrStream
        '
        Me.txtDvrStream.Location = New System.Drawing.Point(182, 22)
        Me.txtDvrStream.MaxLength = 2
        Me.txtDvrStream.Name = "txtDvrStream"
        Me.txtDvrStream.Size = New System.Drawing.Size(50, 20)
        Me.txtDvrStream.TabIndex = 0
        '
        'lblDvrDest
        '
        Me.lblDvrDest.Location = New System.Drawing.Point(16, 48)
        Me.lblDvrDest.Name = "lblDvrDest"
        Me.lblDvrDest.Size = New System.Drawing.Size(160, 20)
        Me.lblDvrDest.TabIndex = 5
        Me.lblDvrDest.Text = "Destination Address:"
        Me.lblDvrDest.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtDvrDest
        '
        Me.txtDvrDest.Location = New System.Drawing.Point(182, 48)
        Me.txtDvrDest.MaxLength = 15
        Me.txtDvrDest.Name = "txtDvrDest"
        Me.txtDvrDest.Size = New System.Drawing.Size(120, 20)
        Me.txtDvrDest.TabIndex = 1
        '
        'lblDvrPort
        '
        Me.lblDvrPort.Location = New System.Drawing.Point(16, 74)
        Me.lblDvrPort.Name = "lblDvrPort"
        Me.lblDvrPort.Size = New System.Drawing.Size(160, 20)
        Me.lblDvrPort.TabIndex = 6
        Me.lblDvrPort.Text = "Destination Port:"
        Me.lblDvrPort.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtDvrPort
        '
        Me.txtDvrPort.Location = New System.Drawing.Point(182, 74)
        Me.txtDvrPort.MaxLength = 5
        Me.txtDvrPort.Name = "txtDvrPort"
        Me.txtDvrPort.Size = New System.Drawing.Size(60, 20)
        Me.txtDvrPort.TabIndex = 2
        '
        'lblDvrRtpPload
        '
        Me.lblDvrRtpPload.Location = New System.Drawing.Point(16, 100)
        Me.lblDvrRtpPload.Name = "lblDvrRtpPload"
        Me.lblDvrRtpPload.Size = New System.Drawing.Size(160, 20)
        Me.lblDvrRtpPload.TabIndex = 7
        Me.lblDvrRtpPload.Text = "RTP Payload Type:"
        Me.lblDvrRtpPload.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtDvrRtpPload
        '
        Me.txtDvrRtpPload.Location = New System.Drawing.Point(182, 100)
        Me.txtDvrRtpPload.MaxLength = 3
        Me.txtDvrRtpPload.Name = "txtDvrRtpPload"
        Me.txtDvrRtpPload.Size = New System.Drawing.Size(50, 20)
        Me.txtDvrRtpPload.TabIndex = 3
        '
        'PanelButtons
        '
        Me.PanelButtons.Controls.Add(Me.cmdApply)
        Me.PanelButtons.Controls.Add(Me.cmdCancel)
        Me.PanelButtons.Location = New System.Drawing.Point(8, 397)
        Me.PanelButtons.Name = "PanelButtons"
        Me.PanelButtons.Size = New System.Drawing.Size(445, 32)
        Me.PanelButtons.TabIndex = 2
        '
        'cmdApply
        '
        Me.cmdApply.Image = Global.VIP102BTool.My.Resources.Resources.ApplySmall
        Me.cmdApply.Location = New System.Drawing.Point(273, 4)
        Me.cmdApply.Name = "cmdApply"
        Me.cmdApply.Size = New System.Drawing.Size(78, 24)
        Me.cmdApply.TabIndex = 0
        Me.cmdApply.Text = "&Apply"
        Me.cmdApply.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdApply.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        'cmdCancel
        '
        Me.cmdCancel.Image = Global.VIP102BTool.My.Resources.Resources.CancelSmall
        Me.cmdCancel.Location = New System.Drawing.Point(357, 4)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(78, 24)
        Me.cmdCancel.TabIndex = 1
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdCancel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        'frmVideo
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(461, 438)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.PanelButtons)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "frmVideo"
        Me.ShowInTaskbar = False
        Me.Text = "frmVideo"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.PanelButtons.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents lblPhoneSystem As System.Windows.Forms.Label
    Friend WithEvents cboPhoneSystem As System.Windows.Forms.ComboBox
    Friend WithEvents lvConfig As System.Windows.Forms.ListView
    Friend WithEvents ColumnParam As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnStream As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnValue As System.Windows.Forms.ColumnHeader
    Friend WithEvents lblValue As System.Windows.Forms.Label
    Friend WithEvents cboValue As System.Windows.Forms.ComboBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents lblDvrStream As System.Windows.Forms.Label
    Friend WithEvents txtDvrStream As System.Windows.Forms.TextBox
    Friend WithEvents lblDvrDest As System.Windows.Forms.Label
    Friend WithEvents txtDvrDest As System.Windows.Forms.TextBox
    Friend WithEvents lblDvrPort As System.Windows.Forms.Label
    Friend WithEvents txtDvrPort As System.Windows.Forms.TextBox
    Friend WithEvents lblDvrRtpPload As System.Windows.Forms.Label
    Friend WithEvents txtDvrRtpPload As System.Windows.Forms.TextBox
    Friend WithEvents PanelButtons As System.Windows.Forms.Panel
    Friend WithEvents cmdApply As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
End Class
