<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmThreatLevels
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
        Me.components = New System.ComponentModel.Container
        Me.GroupBoxMain = New System.Windows.Forms.GroupBox
        Me.chkBlink = New System.Windows.Forms.CheckBox
        Me.pbWarnPriority = New System.Windows.Forms.PictureBox
        Me.pbWarnGroup = New System.Windows.Forms.PictureBox
        Me.cmdFullRange = New System.Windows.Forms.Button
        Me.lblGroups = New System.Windows.Forms.Label
        Me.lvGroups = New System.Windows.Forms.ListView
        Me.cmdNone = New System.Windows.Forms.Button
        Me.cmdAll = New System.Windows.Forms.Button
        Me.cboClearGroup = New System.Windows.Forms.ComboBox
        Me.lblMaxPriority = New System.Windows.Forms.Label
        Me.cboMaxPriority = New System.Windows.Forms.ComboBox
        Me.cboMinPriority = New System.Windows.Forms.ComboBox
        Me.lblMinPriority = New System.Windows.Forms.Label
        Me.txtDescription = New System.Windows.Forms.TextBox
        Me.lblDescription = New System.Windows.Forms.Label
        Me.lblClearGroup = New System.Windows.Forms.Label
        Me.cmdApply = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdCopy = New System.Windows.Forms.Button
        Me.PanelCtrls = New System.Windows.Forms.Panel
        Me.PanelButtons = New System.Windows.Forms.Panel
        Me.GroupBoxMain.SuspendLayout()
        CType(Me.pbWarnPriority, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbWarnGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelCtrls.SuspendLayout()
        Me.PanelButtons.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBoxMain
        '
        Me.GroupBoxMain.Controls.Add(Me.chkBlink)
        Me.GroupBoxMain.Controls.Add(Me.pbWarnPriority)
        Me.GroupBoxMain.Controls.Add(Me.pbWarnGroup)
        Me.GroupBoxMain.Controls.Add(Me.cmdFullRange)
        Me.GroupBoxMain.Controls.Add(Me.lblGroups)
        Me.GroupBoxMain.Controls.Add(Me.lvGroups)
        Me.GroupBoxMain.Controls.Add(Me.cmdNone)
        Me.GroupBoxMain.Controls.Add(Me.cmdAll)
        Me.GroupBoxMain.Controls.Add(Me.cboClearGroup)
        Me.GroupBoxMain.Controls.Add(Me.lblMaxPriority)
        Me.GroupBoxMain.Controls.Add(Me.cboMaxPriority)
        Me.GroupBoxMain.Controls.Add(Me.cboMinPriority)
        Me.GroupBoxMain.Controls.Add(Me.lblMinPriority)
        Me.GroupBoxMain.Controls.Add(Me.txtDescription)
        Me.GroupBoxMain.Controls.Add(Me.lblDescription)
        Me.GroupBoxMain.Controls.Add(Me.lblClearGroup)
        Me.GroupBoxMain.Location = New System.Drawing.Point(23, 34)
        Me.GroupBoxMain.Name = "GroupBoxMain"
        Me.GroupBoxMain.Size = New System.Drawing.Size(580, 472)
        Me.GroupBoxMain.TabIndex = 0
        Me.GroupBoxMain.TabStop = False
        '
        'chkBlink
        '
        Me.chkBlink.AutoSize = True
        Me.chkBlink.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkBlink.Location = New System.Drawing.Point(504, 26)
        Me.chkBlink.Name = "chkBlink"
        Me.chkBlink.Size = New System.Drawing.Size(49, 17)
        Me.chkBlink.TabIndex = 1
        Me.chkBlink.Text = "Blink"
        '
        'pbWarnPriority
        '
        Me.pbWarnPriority.Image = My.Resources.Resources.WarningSmall
        Me.pbWarnPriority.Location = New System.Drawing.Point(135, 60)
        Me.pbWarnPriority.Name = "pbWarnPriority"
        Me.pbWarnPriority.Size = New System.Drawing.Size(16, 16)
        Me.pbWarnPriority.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pbWarnPriority.TabIndex = 59
        Me.pbWarnPriority.TabStop = False
        Me.pbWarnPriority.Visible = False
        '
        'pbWarnGroup
        '
        Me.pbWarnGroup.Image = My.Resources.Resources.WarningSmall
        Me.pbWarnGroup.Location = New System.Drawing.Point(135, 96)
        Me.pbWarnGroup.Name = "pbWarnGroup"
        Me.pbWarnGroup.Size = New System.Drawing.Size(16, 16)
        Me.pbWarnGroup.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pbWarnGroup.TabIndex = 58
        Me.pbWarnGroup.TabStop = False
        Me.pbWarnGroup.Visible = False
        '
        'cmdFullRange
        '
        Me.cmdFullRange.Image = My.Resources.Resources.UndoSmall
        Me.cmdFullRange.Location = New System.Drawing.Point(451, 57)
        Me.cmdFullRange.Name = "cmdFullRange"
        Me.cmdFullRange.Size = New System.Drawing.Size(113, 23)
        Me.cmdFullRange.TabIndex = 4
        Me.cmdFullRange.Text = "Full Range"
        Me.cmdFullRange.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdFullRange.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        'lblGroups
        '
        Me.lblGroups.AutoSize = True
        Me.lblGroups.Location = New System.Drawing.Point(16, 201)
        Me.lblGroups.Name = "lblGroups"
        Me.lblGroups.Size = New System.Drawing.Size(94, 13)
        Me.lblGroups.TabIndex = 13
        Me.lblGroups.Text = "Activation Groups:"
        '
        'lvGroups
        '
        Me.lvGroups.CheckBoxes = True
        Me.lvGroups.FullRowSelect = True
        Me.lvGroups.HideSelection = False
        Me.lvGroups.Location = New System.Drawing.Point(163, 130)
        Me.lvGroups.Name = "lvGroups"
        Me.lvGroups.Size = New System.Drawing.Size(401, 324)
        Me.lvGroups.TabIndex = 6
        Me.lvGroups.UseCompatibleStateImageBehavior = False
        Me.lvGroups.View = System.Windows.Forms.View.List
        '
        'cmdNone
        '
        Me.cmdNone.Location = New System.Drawing.Point(24, 285)
        Me.cmdNone.Name = "cmdNone"
        Me.cmdNone.Size = New System.Drawing.Size(72, 23)
        Me.cmdNone.TabIndex = 8
        Me.cmdNone.Text = "None"
        '
        'cmdAll
        '
        Me.cmdAll.Location = New System.Drawing.Point(24, 256)
        Me.cmdAll.Name = "cmdAll"
        Me.cmdAll.Size = New System.Drawing.Size(72, 23)
        Me.cmdAll.TabIndex = 7
        Me.cmdAll.Text = "All"
        '
        'cboClearGroup
        '
        Me.cboClearGroup.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboClearGroup.Location = New System.Drawing.Point(163, 94)
        Me.cboClearGroup.Name = "cboClearGroup"
        Me.cboClearGroup.Size = New System.Drawing.Size(401, 21)
        Me.cboClearGroup.TabIndex = 5
        '
        'lblMaxPriority
        '
        Me.lblMaxPriority.AutoSize = True
        Me.lblMaxPriority.Location = New System.Drawing.Point(270, 62)
        Me.lblMaxPriority.Name = "lblMaxPriority"
        Me.lblMaxPriority.Size = New System.Drawing.Size(30, 13)
        Me.lblMaxPriority.TabIndex = 11
        Me.lblMaxPriority.Text = "Max:"
        '
        'cboMaxPriority
        '
        Me.cboMaxPriority.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboMaxPriority.Location = New System.Drawing.Point(323, 58)
        Me.cboMaxPriority.Name = "cboMaxPriority"
        Me.cboMaxPriority.Size = New System.Drawing.Size(84, 21)
        Me.cboMaxPriority.TabIndex = 3
        '
        'cboMinPriority
        '
        Me.cboMinPriority.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboMinPriority.Location = New System.Drawing.Point(163, 58)
        Me.cboMinPriority.Name = "cboMinPriority"
        Me.cboMinPriority.Size = New System.Drawing.Size(84, 21)
        Me.cboMinPriority.TabIndex = 2
        '
        'lblMinPriority
        '
        Me.lblMinPriority.AutoSize = True
        Me.lblMinPriority.Location = New System.Drawing.Point(16, 62)
        Me.lblMinPriority.Name = "lblMinPriority"
        Me.lblMinPriority.Size = New System.Drawing.Size(61, 13)
        Me.lblMinPriority.TabIndex = 10
        Me.lblMinPriority.Text = "Priority Min:"
        '
        'txtDescription
        '
        Me.txtDescription.Location = New System.Drawing.Point(163, 24)
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.Size = New System.Drawing.Size(314, 20)
        Me.txtDescription.TabIndex = 0
        '
        'lblDescription
        '
        Me.lblDescription.AutoSize = True
        Me.lblDescription.Location = New System.Drawing.Point(16, 28)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.Size = New System.Drawing.Size(63, 13)
        Me.lblDescription.TabIndex = 9
        Me.lblDescription.Text = "Description:"
        '
        'lblClearGroup
        '
        Me.lblClearGroup.AutoSize = True
        Me.lblClearGroup.Location = New System.Drawing.Point(16, 98)
        Me.lblClearGroup.Name = "lblClearGroup"
        Me.lblClearGroup.Size = New System.Drawing.Size(80, 13)
        Me.lblClearGroup.TabIndex = 12
        Me.lblClearGroup.Text = "Clearing Group:"
        '
        'cmdApply
        '
        Me.cmdApply.Image = My.Resources.Resources.ApplySmall
        Me.cmdApply.Location = New System.Drawing.Point(460, 4)
        Me.cmdApply.Name = "cmdApply"
        Me.cmdApply.Size = New System.Drawing.Size(78, 24)
        Me.cmdApply.TabIndex = 1
        Me.cmdApply.Text = "&Apply"
        Me.cmdApply.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdApply.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        'cmdCancel
        '
        Me.cmdCancel.Image = My.Resources.Resources.CancelSmall
        Me.cmdCancel.Location = New System.Drawing.Point(544, 4)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(78, 24)
        Me.cmdCancel.TabIndex = 2
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdCancel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        'TabControl1
        '
        Me.TabControl1.Location = New System.Drawing.Point(6, 2)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(616, 523)
        Me.TabControl1.TabIndex = 1
        '
        'ToolTip1
        '
        Me.ToolTip1.AutoPopDelay = 10000
        Me.ToolTip1.InitialDelay = 500
        Me.ToolTip1.ReshowDelay = 100
        '
        'cmdCopy
        '
        Me.cmdCopy.Location = New System.Drawing.Point(376, 4)
        Me.cmdCopy.Name = "cmdCopy"
        Me.cmdCopy.Size = New System.Drawing.Size(78, 24)
        Me.cmdCopy.TabIndex = 0
        Me.cmdCopy.Text = "C&opy"
        '
        'PanelCtrls
        '
        Me.PanelCtrls.Controls.Add(Me.GroupBoxMain)
        Me.PanelCtrls.Controls.Add(Me.TabControl1)
        Me.PanelCtrls.Location = New System.Drawing.Point(10, 14)
        Me.PanelCtrls.Name = "PanelCtrls"
        Me.PanelCtrls.Size = New System.Drawing.Size(628, 530)
        Me.PanelCtrls.TabIndex = 0
        '
        'PanelButtons
        '
        Me.PanelButtons.Controls.Add(Me.cmdCopy)
        Me.PanelButtons.Controls.Add(Me.cmdCancel)
        Me.PanelButtons.Controls.Add(Me.cmdApply)
        Me.PanelButtons.Location = New System.Drawing.Point(10, 546)
        Me.PanelButtons.Name = "PanelButtons"
        Me.PanelButtons.Size = New System.Drawing.Size(628, 34)
        Me.PanelButtons.TabIndex = 1
        '
        'frmThreatLevels
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(644, 588)
        Me.Controls.Add(Me.PanelCtrls)
        Me.Controls.Add(Me.PanelButtons)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "frmThreatLevels"
        Me.ShowInTaskbar = False
        Me.Text = "frmThreatLevels"
        Me.GroupBoxMain.ResumeLayout(False)
        Me.GroupBoxMain.PerformLayout()
        CType(Me.pbWarnPriority, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbWarnGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelCtrls.ResumeLayout(False)
        Me.PanelButtons.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBoxMain As System.Windows.Forms.GroupBox
    Friend WithEvents cmdApply As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents txtDescription As System.Windows.Forms.TextBox
    Friend WithEvents lblDescription As System.Windows.Forms.Label
    Friend WithEvents lblMinPriority As System.Windows.Forms.Label
    Friend WithEvents cboClearGroup As System.Windows.Forms.ComboBox
    Friend WithEvents lblClearGroup As System.Windows.Forms.Label
    Friend WithEvents lblMaxPriority As System.Windows.Forms.Label
    Friend WithEvents cboMaxPriority As System.Windows.Forms.ComboBox
    Friend WithEvents cboMinPriority As System.Windows.Forms.ComboBox
    Friend WithEvents lblGroups As System.Windows.Forms.Label
    Friend WithEvents lvGroups As System.Windows.Forms.ListView
    Friend WithEvents cmdNone As System.Windows.Forms.Button
    Friend WithEvents cmdAll As System.Windows.Forms.Button
    Friend WithEvents cmdFullRange As System.Windows.Forms.Button
    Friend WithEvents pbWarnGroup As System.Windows.Forms.PictureBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents cmdCopy As System.Windows.Forms.Button
    Friend WithEvents pbWarnPriority As System.Windows.Forms.PictureBox
    Friend WithEvents chkBlink As System.Windows.Forms.CheckBox
    Friend WithEvents PanelCtrls As System.Windows.Forms.Panel
    Friend WithEvents PanelButtons As System.Windows.Forms.Panel
End Class
