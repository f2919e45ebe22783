<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmFlashers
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
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.cmdApply = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.GroupBoxMain = New System.Windows.Forms.GroupBox
        Me.PanelMain = New System.Windows.Forms.Panel
        Me.chkFlashOnCalls = New System.Windows.Forms.CheckBox
        Me.chkUseGroups = New System.Windows.Forms.CheckBox
        Me.PanelPriority = New System.Windows.Forms.Panel
        Me.chkAudioPage = New System.Windows.Forms.CheckBox
        Me.cboTextPriority = New System.Windows.Forms.ComboBox
        Me.lblAudioPriority = New System.Windows.Forms.Label
        Me.lblTextPriority = New System.Windows.Forms.Label
        Me.cboAudioPriority = New System.Windows.Forms.ComboBox
        Me.chkTextPage = New System.Windows.Forms.CheckBox
        Me.PanelGroups = New System.Windows.Forms.Panel
        Me.cmdFlashers = New System.Windows.Forms.Button
        Me.cmdAllFlash = New System.Windows.Forms.Button
        Me.cmdCopy = New System.Windows.Forms.Button
        Me.PanelCtrls = New System.Windows.Forms.Panel
        Me.PanelButtons = New System.Windows.Forms.Panel
        Me.GroupBoxMain.SuspendLayout()
        Me.PanelMain.SuspendLayout()
        Me.PanelPriority.SuspendLayout()
        Me.PanelGroups.SuspendLayout()
        Me.PanelCtrls.SuspendLayout()
        Me.PanelButtons.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabControl1
        '
        Me.TabControl1.ItemSize = New System.Drawing.Size(45, 18)
        Me.TabControl1.Location = New System.Drawing.Point(6, 2)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(515, 333)
        Me.TabControl1.SizeMode = System.Windows.Forms.TabSizeMode.Fixed
        Me.TabControl1.TabIndex = 1
        '
        'cmdApply
        '
        Me.cmdApply.Image = My.Resources.Resources.ApplySmall
        Me.cmdApply.Location = New System.Drawing.Point(359, 4)
        Me.cmdApply.Name = "cmdApply"
        Me.cmdApply.Size = New System.Drawing.Size(78, 24)
        Me.cmdApply.TabIndex = 2
        Me.cmdApply.Text = "&Apply"
        Me.cmdApply.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdApply.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        'cmdCancel
        '
        Me.cmdCancel.Image = My.Resources.Resources.CancelSmall
        Me.cmdCancel.Location = New System.Drawing.Point(443, 4)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(78, 24)
        Me.cmdCancel.TabIndex = 3
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdCancel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        'GroupBoxMain
        '
        Me.GroupBoxMain.Controls.Add(Me.PanelMain)
        Me.GroupBoxMain.Location = New System.Drawing.Point(23, 34)
        Me.GroupBoxMain.Name = "GroupBoxMain"
        Me.GroupBoxMain.Size = New System.Drawing.Size(480, 282)
        Me.GroupBoxMain.TabIndex = 0
        Me.GroupBoxMain.TabStop = False
        '
        'PanelMain
        '
        Me.PanelMain.Controls.Add(Me.chkFlashOnCalls)
        Me.PanelMain.Controls.Add(Me.chkUseGroups)
        Me.PanelMain.Controls.Add(Me.PanelPriority)
        Me.PanelMain.Controls.Add(Me.PanelGroups)
        Me.PanelMain.Location = New System.Drawing.Point(8, 16)
        Me.PanelMain.Name = "PanelMain"
        Me.PanelMain.Size = New System.Drawing.Size(464, 260)
        Me.PanelMain.TabIndex = 0
        '
        'chkFlashOnCalls
        '
        Me.chkFlashOnCalls.AutoSize = True
        Me.chkFlashOnCalls.Location = New System.Drawing.Point(15, 8)
        Me.chkFlashOnCalls.Name = "chkFlashOnCalls"
        Me.chkFlashOnCalls.Size = New System.Drawing.Size(133, 17)
        Me.chkFlashOnCalls.TabIndex = 0
        Me.chkFlashOnCalls.Text = "Flash on intercom calls"
        '
        'chkUseGroups
        '
        Me.chkUseGroups.AutoSize = True
        Me.chkUseGroups.Location = New System.Drawing.Point(15, 38)
        Me.chkUseGroups.Name = "chkUseGroups"
        Me.chkUseGroups.Size = New System.Drawing.Size(214, 17)
        Me.chkUseGroups.TabIndex = 1
        Me.chkUseGroups.Text = "Flash based on individual group settings"
        '
        'PanelPriority
        '
        Me.PanelPriority.Controls.Add(Me.chkAudioPage)
        Me.PanelPriority.Controls.Add(Me.cboTextPriority)
        Me.PanelPriority.Controls.Add(Me.lblAudioPriority)
        Me.PanelPriority.Controls.Add(Me.lblTextPriority)
        Me.PanelPriority.Controls.Add(Me.cboAudioPriority)
        Me.PanelPriority.Controls.Add(Me.chkTextPage)
        Me.PanelPriority.Location = New System.Drawing.Point(0, 65)
        Me.PanelPriority.Name = "PanelPriority"
        Me.PanelPriority.Size = New System.Drawing.Size(464, 195)
        Me.PanelPriority.TabIndex = 2
        '
        'chkAudioPage
        '
        Me.chkAudioPage.AutoSize = True
        Me.chkAudioPage.Location = New System.Drawing.Point(15, 7)
        Me.chkAudioPage.Name = "chkAudioPage"
        Me.chkAudioPage.Size = New System.Drawing.Size(191, 17)
        Me.chkAudioPage.TabIndex = 0
        Me.chkAudioPage.Text = "Flash when audio pages are active"
        '
        'cboTextPriority
        '
        Me.cboTextPriority.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboTextPriority.FormattingEnabled = True
        Me.cboTextPriority.Location = New System.Drawing.Point(171, 115)
        Me.cboTextPriority.Name = "cboTextPriority"
        Me.cboTextPriority.Size = New System.Drawing.Size(122, 21)
        Me.cboTextPriority.TabIndex = 3
        '
        'lblAudioPriority
        '
        Me.lblAudioPriority.Location = New System.Drawing.Point(38, 35)
        Me.lblAudioPriority.Name = "lblAudioPriority"
        Me.lblAudioPriority.Size = New System.Drawing.Size(127, 21)
        Me.lblAudioPriority.TabIndex = 4
        Me.lblAudioPriority.Text = "Audio Priority Level:"
        Me.lblAudioPriority.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblTextPriority
        '
        Me.lblTextPriority.Location = New System.Drawing.Point(38, 115)
        Me.lblTextPriority.Name = "lblTextPriority"
        Me.lblTextPriority.Size = New System.Drawing.Size(127, 21)
        Me.lblTextPriority.TabIndex = 5
        Me.lblTextPriority.Text = "Text Priority Level:"
        Me.lblTextPriority.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboAudioPriority
        '
        Me.cboAudioPriority.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboAudioPriority.FormattingEnabled = True
        Me.cboAudioPriority.Location = New System.Drawing.Point(171, 35)
        Me.cboAudioPriority.Name = "cboAudioPriority"
        Me.cboAudioPriority.Size = New System.Drawing.Size(122, 21)
        Me.cboAudioPriority.TabIndex = 1
        '
        'chkTextPage
        '
        Me.chkTextPage.AutoSize = True
        Me.chkTextPage.Location = New System.Drawing.Point(15, 87)
        Me.chkTextPage.Name = "chkTextPage"
        Me.chkTextPage.Size = New System.Drawing.Size(182, 17)
        Me.chkTextPage.TabIndex = 2
        Me.chkTextPage.Text = "Flash when text pages are active"
        '
        'PanelGroups
        '
        Me.PanelGroups.Controls.Add(Me.cmdFlashers)
        Me.PanelGroups.Location = New System.Drawing.Point(0, 65)
        Me.PanelGroups.Name = "PanelGroups"
        Me.PanelGroups.Size = New System.Drawing.Size(464, 195)
        Me.PanelGroups.TabIndex = 3
        '
        'cmdFlashers
        '
        Me.cmdFlashers.Location = New System.Drawing.Point(35, 12)
        Me.cmdFlashers.Name = "cmdFlashers"
        Me.cmdFlashers.Size = New System.Drawing.Size(221, 23)
        Me.cmdFlashers.TabIndex = 2
        Me.cmdFlashers.Text = "Global &Flasher Groups"
        Me.cmdFlashers.UseVisualStyleBackColor = True
        '
        'cmdAllFlash
        '
        Me.cmdAllFlash.Location = New System.Drawing.Point(6, 4)
        Me.cmdAllFlash.Name = "cmdAllFlash"
        Me.cmdAllFlash.Size = New System.Drawing.Size(103, 23)
        Me.cmdAllFlash.TabIndex = 0
        Me.cmdAllFlash.Text = "Always Flash"
        '
        'cmdCopy
        '
        Me.cmdCopy.Location = New System.Drawing.Point(275, 4)
        Me.cmdCopy.Name = "cmdCopy"
        Me.cmdCopy.Size = New System.Drawing.Size(78, 24)
        Me.cmdCopy.TabIndex = 1
        Me.cmdCopy.Text = "C&opy"
        '
        'PanelCtrls
        '
        Me.PanelCtrls.Controls.Add(Me.GroupBoxMain)
        Me.PanelCtrls.Controls.Add(Me.TabControl1)
        Me.PanelCtrls.Location = New System.Drawing.Point(10, 14)
        Me.PanelCtrls.Name = "PanelCtrls"
        Me.PanelCtrls.Size = New System.Drawing.Size(528, 338)
        Me.PanelCtrls.TabIndex = 0
        '
        'PanelButtons
        '
        Me.PanelButtons.Controls.Add(Me.cmdCopy)
        Me.PanelButtons.Controls.Add(Me.cmdCancel)
        Me.PanelButtons.Controls.Add(Me.cmdAllFlash)
        Me.PanelButtons.Controls.Add(Me.cmdApply)
        Me.PanelButtons.Location = New System.Drawing.Point(10, 356)
        Me.PanelButtons.Name = "PanelButtons"
        Me.PanelButtons.Size = New System.Drawing.Size(528, 32)
        Me.PanelButtons.TabIndex = 1
        '
        'frmFlashers
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(543, 400)
        Me.Controls.Add(Me.PanelCtrls)
        Me.Controls.Add(Me.PanelButtons)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "frmFlashers"
        Me.ShowInTaskbar = False
        Me.Text = "frmFlashers"
        Me.GroupBoxMain.ResumeLayout(False)
        Me.PanelMain.ResumeLayout(False)
        Me.PanelMain.PerformLayout()
        Me.PanelPriority.ResumeLayout(False)
        Me.PanelPriority.PerformLayout()
        Me.PanelGroups.ResumeLayout(False)
        Me.PanelCtrls.ResumeLayout(False)
        Me.PanelButtons.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents cmdApply As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents GroupBoxMain As System.Windows.Forms.GroupBox
    Friend WithEvents PanelMain As System.Windows.Forms.Panel
    Friend WithEvents cboTextPriority As System.Windows.Forms.ComboBox
    Friend WithEvents lblTextPriority As System.Windows.Forms.Label
    Friend WithEvents chkTextPage As System.Windows.Forms.CheckBox
    Friend WithEvents cboAudioPriority As System.Windows.Forms.ComboBox
    Friend WithEvents lblAudioPriority As System.Windows.Forms.Label
    Friend WithEvents chkAudioPage As System.Windows.Forms.CheckBox
    Friend WithEvents cmdAllFlash As System.Windows.Forms.Button
    Friend WithEvents cmdCopy As System.Windows.Forms.Button
    Friend WithEvents chkUseGroups As System.Windows.Forms.CheckBox
    Friend WithEvents PanelPriority As System.Windows.Forms.Panel
    Friend WithEvents cmdFlashers As System.Windows.Forms.Button
    Friend WithEvents PanelGroups As System.Windows.Forms.Panel
    Friend WithEvents PanelCtrls As System.Windows.Forms.Panel
    Friend WithEvents PanelButtons As System.Windows.Forms.Panel
    Friend WithEvents chkFlashOnCalls As System.Windows.Forms.CheckBox
End Class
