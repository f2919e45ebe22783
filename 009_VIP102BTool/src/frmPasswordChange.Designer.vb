<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPasswordChange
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
        Me.GroupBoxDevices = New System.Windows.Forms.GroupBox()
        Me.chkOnlyInvalid = New System.Windows.Forms.CheckBox()
        Me.cmdNone = New System.Windows.Forms.Button()
        Me.cmdAll = New System.Windows.Forms.Button()
        Me.lv1 = New System.Windows.Forms.ListView()
        Me.chName = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.chMac = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.chAddr = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.chType = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.chResult = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.lblMsg = New System.Windows.Forms.Label()
        Me.GroupBoxCurrent = New System.Windows.Forms.GroupBox()
        Me.txtCurrent = New PasswordBox()
        Me.chkDefaultCurrent = New System.Windows.Forms.CheckBox()
        Me.lblCurrent = New System.Windows.Forms.Label()
        Me.GroupBoxNew = New System.Windows.Forms.GroupBox()
        Me.txtConfirmNew = New PasswordBox()
        Me.txtNew = New PasswordBox()
        Me.chkRemember = New System.Windows.Forms.CheckBox()
        Me.chkSetMain = New System.Windows.Forms.CheckBox()
        Me.chkDefaultNew = New System.Windows.Forms.CheckBox()
        Me.lblConfirmNew = New System.Windows.Forms.Label()
        Me.lblNew = New System.Windows.Forms.Label()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.cmdChange = New System.Windows.Forms.Button()
        Me.TimerFlash = New System.Windows.Forms.Timer(Me.components)
        Me.cmdStop = New System.Windows.Forms.Button()
        Me.cmdContinue = New System.Windows.Forms.Button()
        Me.GroupBoxDevices.SuspendLayout()
        Me.GroupBoxCurrent.SuspendLayout()
        Me.GroupBoxNew.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBoxDevices
        '
        Me.GroupBoxDevices.Controls.Add(Me.chkOnlyInvalid)
        Me.GroupBoxDevices.Controls.Add(Me.cmdNone)
        Me.GroupBoxDevices.Controls.Add(Me.cmdAll)
        Me.GroupBoxDevices.Controls.Add(Me.lv1)
        Me.GroupBoxDevices.Controls.Add(Me.lblMsg)
        Me.GroupBoxDevices.Location = New System.Drawing.Point(12, 12)
        Me.GroupBoxDevices.Name = "GroupBoxDevices"
        Me.GroupBoxDevices.Size = New System.Drawing.Size(688, 263)
        Me.GroupBoxDevices.TabIndex = 0
        Me.GroupBoxDevices.TabStop = False
        Me.GroupBoxDevices.Text = "Select the devices that should have their password changed"
        '
        'chkOnlyInvalid
        '
        Me.chkOnlyInvalid.AutoSize = True
        Me.chkOnlyInvalid.Location = New System.Drawing.Point(273, 31)
        Me.chkOnlyInvalid.Name = "chkOnlyInvalid"
        Me.chkOnlyInvalid.Size = New System.Drawing.Size(223, 17)
        Me.chkOnlyInvalid.TabIndex = 3
        Me.chkOnlyInvalid.Text = "Only show devices with invalid passwords"
        Me.chkOnlyInvalid.UseVisualStyleBackColor = True
        '
        'cmdNone
        '
        Me.cmdNone.Location = New System.Drawing.Point(150, 28)
        Me.cmdNone.Name = "cmdNone"
        Me.cmdNone.Size = New System.Drawing.Size(58, 23)
        Me.cmdNone.TabIndex = 2
        Me.cmdNone.Text = "None"
        '
        'cmdAll
        '
        Me.cmdAll.Location = New System.Drawing.Point(83, 28)
        Me.cmdAll.Name = "cmdAll"
        Me.cmdAll.Size = New System.Drawing.Size(61, 23)
        Me.cmdAll.TabIndex = 1
        Me.cmdAll.Text = "All"
        '
        'lv1
        '
        Me.lv1.CheckBoxes = True
        Me.lv1.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chName, Me.chMac, Me.chAddr, Me.chType, Me.chResult})
        Me.lv1.FullRowSelect = True
        Me.lv1.HideSelection = False
        Me.lv1.Location = New System.Drawing.Point(16, 62)
        Me.lv1.Name = "lv1"
        Me.lv1.Size = New System.Drawing.Size(655, 165)
        Me.lv1.TabIndex = 0
        Me.lv1.UseCompatibleStateImageBehavior = False
        Me.lv1.View = System.Windows.Forms.View.Details
        '
        'chName
        '
        Me.chName.Text = "Name"
        Me.chName.Width = 154
        '
        'chMac
        '
        Me.chMac.Text = "MAC Address"
        Me.chMac.Width = 127
        '
        'chAddr
        '
        Me.chAddr.Text = "IP Address"
        Me.chAddr.Width = 109
        '
        'chType
        '
        Me.chType.Text = "Type"
        Me.chType.Width = 130
        '
        'chResult
        '
        Me.chResult.Text = "Result"
        Me.chResult.Width = 131
        '
        'lblMsg
        '
        Me.lblMsg.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMsg.Location = New System.Drawing.Point(16, 232)
        Me.lblMsg.Name = "lblMsg"
        Me.lblMsg.Size = New System.Drawing.Size(655, 23)
        Me.lblMsg.TabIndex = 4
        Me.lblMsg.Text = "Passwords are being changed.  Please wait..."
        Me.lblMsg.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblMsg.Visible = False
        '
        'GroupBoxCurrent
        '
        Me.GroupBoxCurrent.Controls.Add(Me.txtCurrent)
        Me.GroupBoxCurrent.Controls.Add(Me.chkDefaultCurrent)
        Me.GroupBoxCurrent.Controls.Add(Me.lblCurrent)
        Me.GroupBoxCurrent.Location = New System.Drawing.Point(12, 283)
        Me.GroupBoxCurrent.Name = "GroupBoxCurrent"
        Me.GroupBoxCurrent.Size = New System.Drawing.Size(688, 75)
        Me.GroupBoxCurrent.TabIndex = 1
        Me.GroupBoxCurrent.TabStop = False
        Me.GroupBoxCurrent.Text = "Enter the password currently recognized by the selected devices"
        '
        'txtCurrent
        '
        Me.txtCurrent.Location = New System.Drawing.Point(167, 32)
        Me.txtCurrent.Name = "txtCurrent"
        Me.txtCurrent.ShowPasswordEye = True
        Me.txtCurrent.Size = New System.Drawing.Size(303, 23)
        Me.txtCurrent.TabIndex = 0
        '
        'chkDefaultCurrent
        '
        Me.chkDefaultCurrent.AutoSize = True
        Me.chkDefaultCurrent.Location = New System.Drawing.Point(485, 35)
        Me.chkDefaultCurrent.Name = "chkDefaultCurrent"
        Me.chkDefaultCurrent.Size = New System.Drawing.Size(120, 17)
        Me.chkDefaultCurrent.TabIndex = 1
        Me.chkDefaultCurrent.Text = "Use Factory Default"
        Me.chkDefaultCurrent.UseVisualStyleBackColor = True
        '
        'lblCurrent
        '
        Me.lblCurrent.AutoSize = True
        Me.lblCurrent.Location = New System.Drawing.Point(13, 37)
        Me.lblCurrent.Name = "lblCurrent"
        Me.lblCurrent.Size = New System.Drawing.Size(93, 13)
        Me.lblCurrent.TabIndex = 2
        Me.lblCurrent.Text = "Current Password:"
        '
        'GroupBoxNew
        '
        Me.GroupBoxNew.Controls.Add(Me.txtConfirmNew)
        Me.GroupBoxNew.Controls.Add(Me.txtNew)
        Me.GroupBoxNew.Controls.Add(Me.chkRemember)
        Me.GroupBoxNew.Controls.Add(Me.chkSetMain)
        Me.GroupBoxNew.Controls.Add(Me.chkDefaultNew)
        Me.GroupBoxNew.Controls.Add(Me.lblConfirmNew)
        Me.GroupBoxNew.Controls.Add(Me.lblNew)
        Me.GroupBoxNew.Location = New System.Drawing.Point(12, 369)
        Me.GroupBoxNew.Name = "GroupBoxNew"
        Me.GroupBoxNew.Size = New System.Drawing.Size(688, 120)
        Me.GroupBoxNew.TabIndex = 2
        Me.GroupBoxNew.TabStop = False
        Me.GroupBoxNew.Text = "Enter the new password to assign to the selected devices"
        '
        'txtConfirmNew
        '
        Me.txtConfirmNew.Location = New System.Drawing.Point(167, 60)
        Me.txtConfirmNew.Name = "txtConfirmNew"
        Me.txtConfirmNew.ShowPasswordEye = True
        Me.txtConfirmNew.SiblingBox = Me.txtNew
        Me.txtConfirmNew.Size = New System.Drawing.Size(303, 23)
        Me.txtConfirmNew.TabIndex = 1
        '
        'txtNew
        '
        Me.txtNew.Location = New System.Drawing.Point(167, 31)
        Me.txtNew.Name = "txtNew"
        Me.txtNew.ShowPasswordEye = True
        Me.txtNew.SiblingBox = Me.txtConfirmNew
        Me.txtNew.Size = New System.Drawing.Size(303, 23)
        Me.txtNew.TabIndex = 0
        '
        'chkRemember
        '
        Me.chkRemember.AutoSize = True
        Me.chkRemember.Location = New System.Drawing.Point(485, 92)
        Me.chkRemember.Name = "chkRemember"
        Me.chkRemember.Size = New System.Drawing.Size(149, 17)
        Me.chkRemember.TabIndex = 4
        Me.chkRemember.Text = "Remember This Password"
        Me.chkRemember.UseVisualStyleBackColor = True
        '
        'chkSetMain
        '
        Me.chkSetMain.AutoSize = True
        Me.chkSetMain.Location = New System.Drawing.Point(485, 63)
        Me.chkSetMain.Name = "chkSetMain"
        Me.chkSetMain.Size = New System.Drawing.Size(156, 17)
        Me.chkSetMain.TabIndex = 3
        Me.chkSetMain.Text = "Set As Main Tool Password"
        Me.chkSetMain.UseVisualStyleBackColor = True
        '
        'chkDefaultNew
        '
        Me.chkDefaultNew.AutoSize = True
        Me.chkDefaultNew.Location = New System.Drawing.Point(485, 34)
        Me.chkDefaultNew.Name = "chkDefaultNew"
        Me.chkDefaultNew.Size = New System.Drawing.Size(120, 17)
        Me.chkDefaultNew.TabIndex = 2
        Me.chkDefaultNew.Text = "Use Factory Default"
        Me.chkDefaultNew.UseVisualStyleBackColor = True
        '
        'lblConfirmNew
        '
        Me.lblConfirmNew.AutoSize = True
        Me.lblConfirmNew.Location = New System.Drawing.Point(13, 65)
        Me.lblConfirmNew.Name = "lblConfirmNew"
        Me.lblConfirmNew.Size = New System.Drawing.Size(119, 13)
        Me.lblConfirmNew.TabIndex = 6
        Me.lblConfirmNew.Text = "Confirm New Password:"
        '
        'lblNew
        '
        Me.lblNew.AutoSize = True
        Me.lblNew.Location = New System.Drawing.Point(13, 36)
        Me.lblNew.Name = "lblNew"
        Me.lblNew.Size = New System.Drawing.Size(81, 13)
        Me.lblNew.TabIndex = 5
        Me.lblNew.Text = "New Password:"
        '
        'cmdClose
        '
        Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdClose.Location = New System.Drawing.Point(359, 500)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(140, 23)
        Me.cmdClose.TabIndex = 6
        Me.cmdClose.Text = "Close"
        '
        'cmdChange
        '
        Me.cmdChange.Location = New System.Drawing.Point(213, 500)
        Me.cmdChange.Name = "cmdChange"
        Me.cmdChange.Size = New System.Drawing.Size(140, 23)
        Me.cmdChange.TabIndex = 3
        Me.cmdChange.Text = "Change Passwords"
        '
        'TimerFlash
        '
        Me.TimerFlash.Interval = 2000
        '
        'cmdStop
        '
        Me.cmdStop.Location = New System.Drawing.Point(213, 500)
        Me.cmdStop.Name = "cmdStop"
        Me.cmdStop.Size = New System.Drawing.Size(140, 23)
        Me.cmdStop.TabIndex = 4
        Me.cmdStop.Text = "&Stop"
        Me.cmdStop.Visible = False
        '
        'cmdContinue
        '
        Me.cmdContinue.Location = New System.Drawing.Point(213, 500)
        Me.cmdContinue.Name = "cmdContinue"
        Me.cmdContinue.Size = New System.Drawing.Size(140, 23)
        Me.cmdContinue.TabIndex = 5
        Me.cmdContinue.Text = "Co&ntinue"
        Me.cmdContinue.Visible = False
        '
        'frmPasswordChange
        '
        Me.AcceptButton = Me.cmdChange
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdClose
        Me.ClientSize = New System.Drawing.Size(713, 533)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.GroupBoxNew)
        Me.Controls.Add(Me.GroupBoxCurrent)
        Me.Controls.Add(Me.GroupBoxDevices)
        Me.Controls.Add(Me.cmdChange)
        Me.Controls.Add(Me.cmdStop)
        Me.Controls.Add(Me.cmdContinue)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmPasswordChange"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Change Device Passwords"
        Me.GroupBoxDevices.ResumeLayout(False)
        Me.GroupBoxDevices.PerformLayout()
        Me.GroupBoxCurrent.ResumeLayout(False)
        Me.GroupBoxCurrent.PerformLayout()
        Me.GroupBoxNew.ResumeLayout(False)
        Me.GroupBoxNew.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBoxDevices As System.Windows.Forms.GroupBox
    Friend WithEvents lv1 As System.Windows.Forms.ListView
    Friend WithEvents chName As System.Windows.Forms.ColumnHeader
    Friend WithEvents chMac As System.Windows.Forms.ColumnHeader
    Friend WithEvents chType As System.Windows.Forms.ColumnHeader
    Friend WithEvents GroupBoxCurrent As System.Windows.Forms.GroupBox
    Friend WithEvents lblCurrent As System.Windows.Forms.Label
    Friend WithEvents chkDefaultCurrent As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBoxNew As System.Windows.Forms.GroupBox
    Friend WithEvents lblConfirmNew As System.Windows.Forms.Label
    Friend WithEvents lblNew As System.Windows.Forms.Label
    Friend WithEvents chkDefaultNew As System.Windows.Forms.CheckBox
    Friend WithEvents cmdNone As System.Windows.Forms.Button
    Friend WithEvents cmdAll As System.Windows.Forms.Button
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents cmdChange As System.Windows.Forms.Button
    Friend WithEvents chkOnlyInvalid As System.Windows.Forms.CheckBox
    Friend WithEvents chkSetMain As System.Windows.Forms.CheckBox
    Friend WithEvents chkRemember As System.Windows.Forms.CheckBox
    Friend WithEvents chResult As System.Windows.Forms.ColumnHeader
    Friend WithEvents TimerFlash As System.Windows.Forms.Timer
    Friend WithEvents lblMsg As System.Windows.Forms.Label
    Friend WithEvents cmdStop As System.Windows.Forms.Button
    Friend WithEvents cmdContinue As System.Windows.Forms.Button
    Friend WithEvents chAddr As System.Windows.Forms.ColumnHeader
    Friend WithEvents txtCurrent As PasswordBox
    Friend WithEvents txtNew As PasswordBox
    Friend WithEvents txtConfirmNew As PasswordBox
End Class
