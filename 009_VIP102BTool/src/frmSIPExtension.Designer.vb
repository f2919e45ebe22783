<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSIPExtension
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
        Me.chkPreAnnounce = New System.Windows.Forms.CheckBox()
        Me.chkNightRing = New System.Windows.Forms.CheckBox()
        Me.pbStorePlay = New System.Windows.Forms.PictureBox()
        Me.cboAnnounce = New System.Windows.Forms.ComboBox()
        Me.lblAnnounce = New System.Windows.Forms.Label()
        Me.cboPlayCount = New System.Windows.Forms.ComboBox()
        Me.cmdNone = New System.Windows.Forms.Button()
        Me.cmdAll = New System.Windows.Forms.Button()
        Me.lblGroups = New System.Windows.Forms.Label()
        Me.lvGroups = New System.Windows.Forms.ListView()
        Me.lblPlayCount = New System.Windows.Forms.Label()
        Me.chkStorePlay = New System.Windows.Forms.CheckBox()
        Me.gb1 = New System.Windows.Forms.GroupBox()
        Me.pbGroupWarn = New System.Windows.Forms.PictureBox()
        Me.txtDesc = New System.Windows.Forms.TextBox()
        Me.chkAskGroup = New System.Windows.Forms.CheckBox()
        Me.txtFwdBusy = New System.Windows.Forms.TextBox()
        Me.lblFwdBusy = New System.Windows.Forms.Label()
        Me.cboCallTimer = New VIP102BTool.FlexRangeComboBox()
        Me.lblCallTimer = New System.Windows.Forms.Label()
        Me.cboIdleTimeout = New VIP102BTool.FlexRangeComboBox()
        Me.lblIdleTimeout = New System.Windows.Forms.Label()
        Me.txtLowerExt = New System.Windows.Forms.TextBox()
        Me.lblLowerExt = New System.Windows.Forms.Label()
        Me.txtUpperExt = New System.Windows.Forms.TextBox()
        Me.lblDesc = New System.Windows.Forms.Label()
        Me.lblUpperExt = New System.Windows.Forms.Label()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        CType(Me.pbStorePlay, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gb1.SuspendLayout()
        CType(Me.pbGroupWarn, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'chkPreAnnounce
        '
        Me.chkPreAnnounce.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkPreAnnounce.Location = New System.Drawing.Point(14, 126)
        Me.chkPreAnnounce.Name = "chkPreAnnounce"
        Me.chkPreAnnounce.Size = New System.Drawing.Size(156, 17)
        Me.chkPreAnnounce.TabIndex = 5
        Me.chkPreAnnounce.Text = "Pre-Announce Tone:"
        Me.chkPreAnnounce.UseVisualStyleBackColor = True
        '
        'chkNightRing
        '
        Me.chkNightRing.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkNightRing.Location = New System.Drawing.Point(14, 99)
        Me.chkNightRing.Name = "chkNightRing"
        Me.chkNightRing.Size = New System.Drawing.Size(156, 17)
        Me.chkNightRing.TabIndex = 4
        Me.chkNightRing.Text = "Night Ring:"
        Me.chkNightRing.UseVisualStyleBackColor = True
        '
        'pbStorePlay
        '
        Me.pbStorePlay.Image = My.Resources.Resources.InfoSmall
        Me.pbStorePlay.Location = New System.Drawing.Point(473, 126)
        Me.pbStorePlay.Name = "pbStorePlay"
        Me.pbStorePlay.Size = New System.Drawing.Size(16, 16)
        Me.pbStorePlay.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pbStorePlay.TabIndex = 11
        Me.pbStorePlay.TabStop = False
        '
        'cboAnnounce
        '
        Me.cboAnnounce.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboAnnounce.FormattingEnabled = True
        Me.cboAnnounce.Location = New System.Drawing.Point(157, 179)
        Me.cboAnnounce.Name = "cboAnnounce"
        Me.cboAnnounce.Size = New System.Drawing.Size(332, 21)
        Me.cboAnnounce.TabIndex = 10
        '
        'lblAnnounce
        '
        Me.lblAnnounce.Location = New System.Drawing.Point(15, 181)
        Me.lblAnnounce.Name = "lblAnnounce"
        Me.lblAnnounce.Size = New System.Drawing.Size(136, 16)
        Me.lblAnnounce.TabIndex = 22
        Me.lblAnnounce.Text = "Announce To:"
        Me.lblAnnounce.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboPlayCount
        '
        Me.cboPlayCount.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboPlayCount.FormattingEnabled = True
        Me.cboPlayCount.Location = New System.Drawing.Point(410, 124)
        Me.cboPlayCount.Name = "cboPlayCount"
        Me.cboPlayCount.Size = New System.Drawing.Size(57, 21)
        Me.cboPlayCount.TabIndex = 7
        '
        'cmdNone
        '
        Me.cmdNone.Location = New System.Drawing.Point(70, 352)
        Me.cmdNone.Name = "cmdNone"
        Me.cmdNone.Size = New System.Drawing.Size(70, 23)
        Me.cmdNone.TabIndex = 14
        Me.cmdNone.Text = "&None"
        '
        'cmdAll
        '
        Me.cmdAll.Location = New System.Drawing.Point(70, 323)
        Me.cmdAll.Name = "cmdAll"
        Me.cmdAll.Size = New System.Drawing.Size(70, 23)
        Me.cmdAll.TabIndex = 13
        Me.cmdAll.Text = "&All"
        '
        'lblGroups
        '
        Me.lblGroups.Location = New System.Drawing.Point(14, 232)
        Me.lblGroups.Name = "lblGroups"
        Me.lblGroups.Size = New System.Drawing.Size(136, 16)
        Me.lblGroups.TabIndex = 23
        Me.lblGroups.Text = "Audio Groups:"
        Me.lblGroups.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lvGroups
        '
        Me.lvGroups.CheckBoxes = True
        Me.lvGroups.FullRowSelect = True
        Me.lvGroups.HideSelection = False
        Me.lvGroups.Location = New System.Drawing.Point(157, 232)
        Me.lvGroups.Name = "lvGroups"
        Me.lvGroups.Size = New System.Drawing.Size(332, 218)
        Me.lvGroups.TabIndex = 12
        Me.lvGroups.UseCompatibleStateImageBehavior = False
        Me.lvGroups.View = System.Windows.Forms.View.List
        '
        'lblPlayCount
        '
        Me.lblPlayCount.Location = New System.Drawing.Point(333, 126)
        Me.lblPlayCount.Name = "lblPlayCount"
        Me.lblPlayCount.Size = New System.Drawing.Size(71, 17)
        Me.lblPlayCount.TabIndex = 19
        Me.lblPlayCount.Text = "Play Count:"
        Me.lblPlayCount.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkStorePlay
        '
        Me.chkStorePlay.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkStorePlay.Location = New System.Drawing.Point(198, 126)
        Me.chkStorePlay.Name = "chkStorePlay"
        Me.chkStorePlay.Size = New System.Drawing.Size(112, 17)
        Me.chkStorePlay.TabIndex = 6
        Me.chkStorePlay.Text = "Store and Play:"
        '
        'gb1
        '
        Me.gb1.Controls.Add(Me.pbGroupWarn)
        Me.gb1.Controls.Add(Me.txtDesc)
        Me.gb1.Controls.Add(Me.chkAskGroup)
        Me.gb1.Controls.Add(Me.txtFwdBusy)
        Me.gb1.Controls.Add(Me.lblFwdBusy)
        Me.gb1.Controls.Add(Me.cboCallTimer)
        Me.gb1.Controls.Add(Me.lblCallTimer)
        Me.gb1.Controls.Add(Me.cboIdleTimeout)
        Me.gb1.Controls.Add(Me.lblIdleTimeout)
        Me.gb1.Controls.Add(Me.txtLowerExt)
        Me.gb1.Controls.Add(Me.lblLowerExt)
        Me.gb1.Controls.Add(Me.chkPreAnnounce)
        Me.gb1.Controls.Add(Me.lvGroups)
        Me.gb1.Controls.Add(Me.chkNightRing)
        Me.gb1.Controls.Add(Me.chkStorePlay)
        Me.gb1.Controls.Add(Me.pbStorePlay)
        Me.gb1.Controls.Add(Me.lblPlayCount)
        Me.gb1.Controls.Add(Me.cboAnnounce)
        Me.gb1.Controls.Add(Me.lblGroups)
        Me.gb1.Controls.Add(Me.lblAnnounce)
        Me.gb1.Controls.Add(Me.cmdAll)
        Me.gb1.Controls.Add(Me.cboPlayCount)
        Me.gb1.Controls.Add(Me.cmdNone)
        Me.gb1.Controls.Add(Me.txtUpperExt)
        Me.gb1.Controls.Add(Me.lblDesc)
        Me.gb1.Controls.Add(Me.lblUpperExt)
        Me.gb1.Location = New System.Drawing.Point(15, 12)
        Me.gb1.Name = "gb1"
        Me.gb1.Size = New System.Drawing.Size(507, 472)
        Me.gb1.TabIndex = 0
        Me.gb1.TabStop = False
        '
        'pbGroupWarn
        '
        Me.pbGroupWarn.Image = My.Resources.Resources.WarningSmall
        Me.pbGroupWarn.Location = New System.Drawing.Point(97, 283)
        Me.pbGroupWarn.Name = "pbGroupWarn"
        Me.pbGroupWarn.Size = New System.Drawing.Size(16, 16)
        Me.pbGroupWarn.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pbGroupWarn.TabIndex = 59
        Me.pbGroupWarn.TabStop = False
        Me.pbGroupWarn.Visible = False
        '
        'txtDesc
        '
        Me.txtDesc.Location = New System.Drawing.Point(157, 45)
        Me.txtDesc.MaxLength = 30
        Me.txtDesc.Name = "txtDesc"
        Me.txtDesc.Size = New System.Drawing.Size(332, 20)
        Me.txtDesc.TabIndex = 2
        '
        'chkAskGroup
        '
        Me.chkAskGroup.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkAskGroup.Location = New System.Drawing.Point(14, 207)
        Me.chkAskGroup.Name = "chkAskGroup"
        Me.chkAskGroup.Size = New System.Drawing.Size(156, 17)
        Me.chkAskGroup.TabIndex = 11
        Me.chkAskGroup.Text = "Dynamic Group Entry:"
        '
        'txtFwdBusy
        '
        Me.txtFwdBusy.Location = New System.Drawing.Point(157, 71)
        Me.txtFwdBusy.MaxLength = 64
        Me.txtFwdBusy.Name = "txtFwdBusy"
        Me.txtFwdBusy.Size = New System.Drawing.Size(332, 20)
        Me.txtFwdBusy.TabIndex = 3
        '
        'lblFwdBusy
        '
        Me.lblFwdBusy.Location = New System.Drawing.Point(15, 73)
        Me.lblFwdBusy.Name = "lblFwdBusy"
        Me.lblFwdBusy.Size = New System.Drawing.Size(136, 16)
        Me.lblFwdBusy.TabIndex = 18
        Me.lblFwdBusy.Text = "Call Fwd Busy ( 302 ):"
        Me.lblFwdBusy.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboCallTimer
        '
        Me.cboCallTimer.Location = New System.Drawing.Point(410, 151)
        Me.cboCallTimer.Name = "cboCallTimer"
        Me.cboCallTimer.Size = New System.Drawing.Size(78, 21)
        Me.cboCallTimer.TabIndex = 9
        Me.cboCallTimer.Visible = False
        '
        'lblCallTimer
        '
        Me.lblCallTimer.Location = New System.Drawing.Point(275, 153)
        Me.lblCallTimer.Name = "lblCallTimer"
        Me.lblCallTimer.Size = New System.Drawing.Size(129, 16)
        Me.lblCallTimer.TabIndex = 21
        Me.lblCallTimer.Text = "Max Call Timer (secs):"
        Me.lblCallTimer.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblCallTimer.Visible = False
        '
        'cboIdleTimeout
        '
        Me.cboIdleTimeout.Location = New System.Drawing.Point(157, 151)
        Me.cboIdleTimeout.Name = "cboIdleTimeout"
        Me.cboIdleTimeout.Size = New System.Drawing.Size(78, 21)
        Me.cboIdleTimeout.TabIndex = 8
        Me.cboIdleTimeout.Visible = False
        '
        'lblIdleTimeout
        '
        Me.lblIdleTimeout.Location = New System.Drawing.Point(15, 153)
        Me.lblIdleTimeout.Name = "lblIdleTimeout"
        Me.lblIdleTimeout.Size = New System.Drawing.Size(136, 16)
        Me.lblIdleTimeout.TabIndex = 20
        Me.lblIdleTimeout.Text = "Idle Timeout (secs):"
        Me.lblIdleTimeout.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblIdleTimeout.Visible = False
        '
        'txtLowerExt
        '
        Me.txtLowerExt.Location = New System.Drawing.Point(157, 19)
        Me.txtLowerExt.MaxLength = 32
        Me.txtLowerExt.Name = "txtLowerExt"
        Me.txtLowerExt.Size = New System.Drawing.Size(332, 20)
        Me.txtLowerExt.TabIndex = 0
        '
        'lblLowerExt
        '
        Me.lblLowerExt.Location = New System.Drawing.Point(15, 21)
        Me.lblLowerExt.Name = "lblLowerExt"
        Me.lblLowerExt.Size = New System.Drawing.Size(136, 16)
        Me.lblLowerExt.TabIndex = 15
        Me.lblLowerExt.Text = "Lower Extension:"
        Me.lblLowerExt.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtUpperExt
        '
        Me.txtUpperExt.Location = New System.Drawing.Point(157, 45)
        Me.txtUpperExt.MaxLength = 32
        Me.txtUpperExt.Name = "txtUpperExt"
        Me.txtUpperExt.Size = New System.Drawing.Size(332, 20)
        Me.txtUpperExt.TabIndex = 1
        '
        'lblDesc
        '
        Me.lblDesc.Location = New System.Drawing.Point(15, 47)
        Me.lblDesc.Name = "lblDesc"
        Me.lblDesc.Size = New System.Drawing.Size(136, 16)
        Me.lblDesc.TabIndex = 16
        Me.lblDesc.Text = "Description:"
        Me.lblDesc.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblUpperExt
        '
        Me.lblUpperExt.Location = New System.Drawing.Point(15, 47)
        Me.lblUpperExt.Name = "lblUpperExt"
        Me.lblUpperExt.Size = New System.Drawing.Size(116, 16)
        Me.lblUpperExt.TabIndex = 17
        Me.lblUpperExt.Text = "Upper Extension:"
        Me.lblUpperExt.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(271, 496)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 2
        Me.cmdCancel.Text = "&Cancel"
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(190, 496)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 23)
        Me.cmdOK.TabIndex = 1
        Me.cmdOK.Text = "&OK"
        '
        'frmSIPExtension
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(537, 531)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.gb1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSIPExtension"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "SIP Extension"
        CType(Me.pbStorePlay, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gb1.ResumeLayout(False)
        Me.gb1.PerformLayout()
        CType(Me.pbGroupWarn, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents chkPreAnnounce As System.Windows.Forms.CheckBox
    Friend WithEvents chkNightRing As System.Windows.Forms.CheckBox
    Friend WithEvents pbStorePlay As System.Windows.Forms.PictureBox
    Friend WithEvents cboAnnounce As System.Windows.Forms.ComboBox
    Friend WithEvents lblAnnounce As System.Windows.Forms.Label
    Friend WithEvents cboPlayCount As System.Windows.Forms.ComboBox
    Friend WithEvents cmdNone As System.Windows.Forms.Button
    Friend WithEvents cmdAll As System.Windows.Forms.Button
    Friend WithEvents lblGroups As System.Windows.Forms.Label
    Friend WithEvents lvGroups As System.Windows.Forms.ListView
    Friend WithEvents lblPlayCount As System.Windows.Forms.Label
    Friend WithEvents chkStorePlay As System.Windows.Forms.CheckBox
    Friend WithEvents gb1 As System.Windows.Forms.GroupBox
    Friend WithEvents txtLowerExt As System.Windows.Forms.TextBox
    Friend WithEvents lblLowerExt As System.Windows.Forms.Label
    Friend WithEvents txtUpperExt As System.Windows.Forms.TextBox
    Friend WithEvents lblUpperExt As System.Windows.Forms.Label
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents txtDesc As System.Windows.Forms.TextBox
    Friend WithEvents lblDesc As System.Windows.Forms.Label
    Friend WithEvents cboCallTimer As VIP102BTool.FlexRangeComboBox
    Friend WithEvents lblCallTimer As System.Windows.Forms.Label
    Friend WithEvents cboIdleTimeout As VIP102BTool.FlexRangeComboBox
    Friend WithEvents lblIdleTimeout As System.Windows.Forms.Label
    Friend WithEvents txtFwdBusy As System.Windows.Forms.TextBox
    Friend WithEvents lblFwdBusy As System.Windows.Forms.Label
    Friend WithEvents chkAskGroup As System.Windows.Forms.CheckBox
    Friend WithEvents pbGroupWarn As PictureBox
End Class
