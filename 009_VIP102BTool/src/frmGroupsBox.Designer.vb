<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmGroupsBox
    Inherits System.Windows.Forms.Form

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
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.cmdNext = New System.Windows.Forms.Button()
        Me.cmdPrevious = New System.Windows.Forms.Button()
        Me.lv1 = New System.Windows.Forms.ListView()
        Me.cmdNone = New System.Windows.Forms.Button()
        Me.cmdAll = New System.Windows.Forms.Button()
        Me.cboChannel = New System.Windows.Forms.ComboBox()
        Me.lblChannel = New System.Windows.Forms.Label()
        Me.PanelAuto = New System.Windows.Forms.Panel()
        Me.lblAutoSIP = New System.Windows.Forms.Label()
        Me.txtAutoSIP = New System.Windows.Forms.TextBox()
        Me.lblAutoDTMF = New System.Windows.Forms.Label()
        Me.cmdClearAuto = New System.Windows.Forms.Button()
        Me.txtAutoDTMF = New System.Windows.Forms.TextBox()
        Me.cmdSetAuto = New System.Windows.Forms.Button()
        Me.cmdClearAll = New System.Windows.Forms.Button()
        Me.cmdApply = New System.Windows.Forms.Button()
        Me.cmdCopy = New System.Windows.Forms.Button()
        Me.PanelButtons = New System.Windows.Forms.Panel()
        Me.GroupBox1.SuspendLayout()
        Me.PanelAuto.SuspendLayout()
        Me.PanelButtons.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdCancel
        '
        Me.cmdCancel.Image = My.Resources.CancelSmall
        Me.cmdCancel.Location = New System.Drawing.Point(278, 4)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(78, 24)
        Me.cmdCancel.TabIndex = 2
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdCancel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.cmdNext)
        Me.GroupBox1.Controls.Add(Me.cmdPrevious)
        Me.GroupBox1.Controls.Add(Me.lv1)
        Me.GroupBox1.Controls.Add(Me.cmdNone)
        Me.GroupBox1.Controls.Add(Me.cmdAll)
        Me.GroupBox1.Controls.Add(Me.cboChannel)
        Me.GroupBox1.Controls.Add(Me.lblChannel)
        Me.GroupBox1.Controls.Add(Me.PanelAuto)
        Me.GroupBox1.Location = New System.Drawing.Point(16, 16)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(533, 500)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Visible = False
        '
        'cmdNext
        '
        Me.cmdNext.Image = My.Resources.NavNextSmall
        Me.cmdNext.Location = New System.Drawing.Point(338, 17)
        Me.cmdNext.Name = "cmdNext"
        Me.cmdNext.Size = New System.Drawing.Size(25, 23)
        Me.cmdNext.TabIndex = 2
        '
        'cmdPrevious
        '
        Me.cmdPrevious.Image = My.Resources.NavPreviousSmall
        Me.cmdPrevious.Location = New System.Drawing.Point(311, 17)
        Me.cmdPrevious.Name = "cmdPrevious"
        Me.cmdPrevious.Size = New System.Drawing.Size(25, 23)
        Me.cmdPrevious.TabIndex = 1
        '
        'lv1
        '
        Me.lv1.CheckBoxes = True
        Me.lv1.FullRowSelect = True
        Me.lv1.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lv1.HideSelection = False
        Me.lv1.Location = New System.Drawing.Point(16, 51)
        Me.lv1.Name = "lv1"
        Me.lv1.Size = New System.Drawing.Size(500, 368)
        Me.lv1.TabIndex = 5
        Me.lv1.UseCompatibleStateImageBehavior = False
        Me.lv1.View = System.Windows.Forms.View.Details
        '
        'cmdNone
        '
        Me.cmdNone.Location = New System.Drawing.Point(452, 17)
        Me.cmdNone.Name = "cmdNone"
        Me.cmdNone.Size = New System.Drawing.Size(64, 23)
        Me.cmdNone.TabIndex = 4
        Me.cmdNone.Text = "None"
        '
        'cmdAll
        '
        Me.cmdAll.Location = New System.Drawing.Point(382, 17)
        Me.cmdAll.Name = "cmdAll"
        Me.cmdAll.Size = New System.Drawing.Size(64, 23)
        Me.cmdAll.TabIndex = 3
        Me.cmdAll.Text = "All"
        '
        'cboChannel
        '
        Me.cboChannel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboChannel.Location = New System.Drawing.Point(77, 18)
        Me.cboChannel.Name = "cboChannel"
        Me.cboChannel.Size = New System.Drawing.Size(228, 21)
        Me.cboChannel.TabIndex = 0
        '
        'lblChannel
        '
        Me.lblChannel.Location = New System.Drawing.Point(16, 20)
        Me.lblChannel.Name = "lblChannel"
        Me.lblChannel.Size = New System.Drawing.Size(339, 16)
        Me.lblChannel.TabIndex = 7
        Me.lblChannel.Text = "Channel:"
        Me.lblChannel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PanelAuto
        '
        Me.PanelAuto.Controls.Add(Me.lblAutoSIP)
        Me.PanelAuto.Controls.Add(Me.txtAutoSIP)
        Me.PanelAuto.Controls.Add(Me.lblAutoDTMF)
        Me.PanelAuto.Controls.Add(Me.cmdClearAuto)
        Me.PanelAuto.Controls.Add(Me.txtAutoDTMF)
        Me.PanelAuto.Controls.Add(Me.cmdSetAuto)
        Me.PanelAuto.Location = New System.Drawing.Point(7, 424)
        Me.PanelAuto.Name = "PanelAuto"
        Me.PanelAuto.Size = New System.Drawing.Size(520, 64)
        Me.PanelAuto.TabIndex = 6
        Me.PanelAuto.Visible = False
        '
        'lblAutoSIP
        '
        Me.lblAutoSIP.AutoSize = True
        Me.lblAutoSIP.Location = New System.Drawing.Point(12, 40)
        Me.lblAutoSIP.Name = "lblAutoSIP"
        Me.lblAutoSIP.Size = New System.Drawing.Size(52, 13)
        Me.lblAutoSIP.TabIndex = 5
        Me.lblAutoSIP.Text = "Auto SIP:"
        '
        'txtAutoSIP
        '
        Me.txtAutoSIP.Location = New System.Drawing.Point(95, 36)
        Me.txtAutoSIP.Name = "txtAutoSIP"
        Me.txtAutoSIP.Size = New System.Drawing.Size(228, 20)
        Me.txtAutoSIP.TabIndex = 1
        '
        'lblAutoDTMF
        '
        Me.lblAutoDTMF.AutoSize = True
        Me.lblAutoDTMF.Location = New System.Drawing.Point(12, 14)
        Me.lblAutoDTMF.Name = "lblAutoDTMF"
        Me.lblAutoDTMF.Size = New System.Drawing.Size(65, 13)
        Me.lblAutoDTMF.TabIndex = 4
        Me.lblAutoDTMF.Text = "Auto DTMF:"
        '
        'cmdClearAuto
        '
        Me.cmdClearAuto.Location = New System.Drawing.Point(422, 9)
        Me.cmdClearAuto.Name = "cmdClearAuto"
        Me.cmdClearAuto.Size = New System.Drawing.Size(87, 23)
        Me.cmdClearAuto.TabIndex = 3
        Me.cmdClearAuto.Text = "Cl&ear Auto"
        '
        'txtAutoDTMF
        '
        Me.txtAutoDTMF.Location = New System.Drawing.Point(95, 10)
        Me.txtAutoDTMF.Name = "txtAutoDTMF"
        Me.txtAutoDTMF.Size = New System.Drawing.Size(228, 20)
        Me.txtAutoDTMF.TabIndex = 0
        '
        'cmdSetAuto
        '
        Me.cmdSetAuto.Location = New System.Drawing.Point(329, 9)
        Me.cmdSetAuto.Name = "cmdSetAuto"
        Me.cmdSetAuto.Size = New System.Drawing.Size(87, 23)
        Me.cmdSetAuto.TabIndex = 2
        Me.cmdSetAuto.Text = "&Set Auto"
        '
        'cmdClearAll
        '
        Me.cmdClearAll.Location = New System.Drawing.Point(8, 4)
        Me.cmdClearAll.Name = "cmdClearAll"
        Me.cmdClearAll.Size = New System.Drawing.Size(144, 24)
        Me.cmdClearAll.TabIndex = 3
        Me.cmdClearAll.Text = "Clear All C&hannels"
        Me.cmdClearAll.Visible = False
        '
        'cmdApply
        '
        Me.cmdApply.Image = My.Resources.ApplySmall
        Me.cmdApply.Location = New System.Drawing.Point(194, 4)
        Me.cmdApply.Name = "cmdApply"
        Me.cmdApply.Size = New System.Drawing.Size(78, 24)
        Me.cmdApply.TabIndex = 1
        Me.cmdApply.Text = "&Apply"
        Me.cmdApply.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdApply.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        'cmdCopy
        '
        Me.cmdCopy.Location = New System.Drawing.Point(110, 4)
        Me.cmdCopy.Name = "cmdCopy"
        Me.cmdCopy.Size = New System.Drawing.Size(78, 24)
        Me.cmdCopy.TabIndex = 0
        Me.cmdCopy.Text = "C&opy"
        Me.cmdCopy.Visible = False
        '
        'PanelButtons
        '
        Me.PanelButtons.Controls.Add(Me.cmdCopy)
        Me.PanelButtons.Controls.Add(Me.cmdClearAll)
        Me.PanelButtons.Controls.Add(Me.cmdApply)
        Me.PanelButtons.Controls.Add(Me.cmdCancel)
        Me.PanelButtons.Location = New System.Drawing.Point(8, 522)
        Me.PanelButtons.Name = "PanelButtons"
        Me.PanelButtons.Size = New System.Drawing.Size(549, 32)
        Me.PanelButtons.TabIndex = 1
        Me.PanelButtons.Visible = False
        '
        'frmGroupsBox
        '
        Me.AcceptButton = Me.cmdApply
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(567, 565)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.PanelButtons)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmGroupsBox"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Group Membership"
        Me.GroupBox1.ResumeLayout(False)
        Me.PanelAuto.ResumeLayout(False)
        Me.PanelAuto.PerformLayout()
        Me.PanelButtons.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cboChannel As System.Windows.Forms.ComboBox
    Friend WithEvents lblChannel As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents cmdNone As System.Windows.Forms.Button
    Friend WithEvents cmdAll As System.Windows.Forms.Button
    Friend WithEvents cmdSetAuto As System.Windows.Forms.Button
    Friend WithEvents txtAutoDTMF As System.Windows.Forms.TextBox
    Friend WithEvents cmdClearAuto As System.Windows.Forms.Button
    Friend WithEvents cmdClearAll As System.Windows.Forms.Button
    Friend WithEvents cmdNext As System.Windows.Forms.Button
    Friend WithEvents cmdPrevious As System.Windows.Forms.Button
    Friend WithEvents cmdApply As System.Windows.Forms.Button
    Friend WithEvents cmdCopy As System.Windows.Forms.Button
    Friend WithEvents PanelButtons As System.Windows.Forms.Panel
    Friend WithEvents PanelAuto As System.Windows.Forms.Panel
    Friend WithEvents lblAutoDTMF As System.Windows.Forms.Label
    Friend WithEvents lblAutoSIP As System.Windows.Forms.Label
    Friend WithEvents txtAutoSIP As System.Windows.Forms.TextBox
    Friend WithEvents lv1 As System.Windows.Forms.ListView
End Class
