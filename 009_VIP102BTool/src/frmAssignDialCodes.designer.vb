<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAssignDialCodes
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.cmdAll = New System.Windows.Forms.Button()
        Me.cmdNone = New System.Windows.Forms.Button()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.lv1 = New System.Windows.Forms.ListView()
        Me.chDevice = New System.Windows.Forms.ColumnHeader()
        Me.chChannel = New System.Windows.Forms.ColumnHeader()
        Me.chCID = New System.Windows.Forms.ColumnHeader()
        Me.chDialCode = New System.Windows.Forms.ColumnHeader()
        Me.gbSettings = New System.Windows.Forms.GroupBox()
        Me.lblNote = New System.Windows.Forms.Label()
        Me.cboMethod = New System.Windows.Forms.ComboBox()
        Me.lblMethod = New System.Windows.Forms.Label()
        Me.chkCIDNumber = New System.Windows.Forms.CheckBox()
        Me.txtDialCode = New System.Windows.Forms.TextBox()
        Me.lblDialCode = New System.Windows.Forms.Label()
        Me.cmdAssign = New System.Windows.Forms.Button()
        Me.cmdStop = New System.Windows.Forms.Button()
        Me.cmdContinue = New System.Windows.Forms.Button()
        Me.lblMsg = New System.Windows.Forms.Label()
        Me.cmdAllBlank = New System.Windows.Forms.Button()
        Me.gbSettings.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdAll
        '
        Me.cmdAll.Location = New System.Drawing.Point(92, 464)
        Me.cmdAll.Name = "cmdAll"
        Me.cmdAll.Size = New System.Drawing.Size(75, 23)
        Me.cmdAll.TabIndex = 2
        Me.cmdAll.Text = "All"
        '
        'cmdNone
        '
        Me.cmdNone.Location = New System.Drawing.Point(173, 464)
        Me.cmdNone.Name = "cmdNone"
        Me.cmdNone.Size = New System.Drawing.Size(75, 23)
        Me.cmdNone.TabIndex = 3
        Me.cmdNone.Text = "None"
        '
        'cmdClose
        '
        Me.cmdClose.Location = New System.Drawing.Point(504, 464)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(75, 23)
        Me.cmdClose.TabIndex = 8
        Me.cmdClose.Text = "Close"
        '
        'lv1
        '
        Me.lv1.CheckBoxes = True
        Me.lv1.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chDevice, Me.chChannel, Me.chCID, Me.chDialCode})
        Me.lv1.FullRowSelect = True
        Me.lv1.Location = New System.Drawing.Point(12, 147)
        Me.lv1.Name = "lv1"
        Me.lv1.Size = New System.Drawing.Size(646, 301)
        Me.lv1.TabIndex = 1
        Me.lv1.UseCompatibleStateImageBehavior = False
        Me.lv1.View = System.Windows.Forms.View.Details
        '
        'chDevice
        '
        Me.chDevice.Text = "Device"
        Me.chDevice.Width = 177
        '
        'chChannel
        '
        Me.chChannel.Text = "Channel"
        Me.chChannel.Width = 113
        '
        'chCID
        '
        Me.chCID.Text = "Caller ID Name"
        Me.chCID.Width = 189
        '
        'chDialCode
        '
        Me.chDialCode.Text = "Dial Code"
        Me.chDialCode.Width = 162
        '
        'gbSettings
        '
        Me.gbSettings.Controls.Add(Me.lblNote)
        Me.gbSettings.Controls.Add(Me.cboMethod)
        Me.gbSettings.Controls.Add(Me.lblMethod)
        Me.gbSettings.Controls.Add(Me.chkCIDNumber)
        Me.gbSettings.Controls.Add(Me.txtDialCode)
        Me.gbSettings.Controls.Add(Me.lblDialCode)
        Me.gbSettings.Location = New System.Drawing.Point(12, 16)
        Me.gbSettings.Name = "gbSettings"
        Me.gbSettings.Size = New System.Drawing.Size(646, 116)
        Me.gbSettings.TabIndex = 0
        Me.gbSettings.TabStop = False
        Me.gbSettings.Text = "Assignment Settings"
        '
        'lblNote
        '
        Me.lblNote.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNote.Location = New System.Drawing.Point(310, 23)
        Me.lblNote.Name = "lblNote"
        Me.lblNote.Size = New System.Drawing.Size(319, 80)
        Me.lblNote.TabIndex = 5
        Me.lblNote.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboMethod
        '
        Me.cboMethod.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboMethod.FormattingEnabled = True
        Me.cboMethod.Location = New System.Drawing.Point(117, 53)
        Me.cboMethod.Name = "cboMethod"
        Me.cboMethod.Size = New System.Drawing.Size(172, 21)
        Me.cboMethod.TabIndex = 1
        '
        'lblMethod
        '
        Me.lblMethod.Location = New System.Drawing.Point(15, 53)
        Me.lblMethod.Name = "lblMethod"
        Me.lblMethod.Size = New System.Drawing.Size(96, 21)
        Me.lblMethod.TabIndex = 4
        Me.lblMethod.Text = "Method:"
        Me.lblMethod.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkCIDNumber
        '
        Me.chkCIDNumber.AutoSize = True
        Me.chkCIDNumber.Location = New System.Drawing.Point(117, 86)
        Me.chkCIDNumber.Name = "chkCIDNumber"
        Me.chkCIDNumber.Size = New System.Drawing.Size(149, 17)
        Me.chkCIDNumber.TabIndex = 2
        Me.chkCIDNumber.Text = "Use Code for CID Number"
        '
        'txtDialCode
        '
        Me.txtDialCode.Location = New System.Drawing.Point(117, 24)
        Me.txtDialCode.MaxLength = 11
        Me.txtDialCode.Name = "txtDialCode"
        Me.txtDialCode.Size = New System.Drawing.Size(172, 20)
        Me.txtDialCode.TabIndex = 0
        '
        'lblDialCode
        '
        Me.lblDialCode.Location = New System.Drawing.Point(15, 24)
        Me.lblDialCode.Name = "lblDialCode"
        Me.lblDialCode.Size = New System.Drawing.Size(96, 20)
        Me.lblDialCode.TabIndex = 3
        Me.lblDialCode.Text = "First Dial Code:"
        Me.lblDialCode.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmdAssign
        '
        Me.cmdAssign.Location = New System.Drawing.Point(420, 464)
        Me.cmdAssign.Name = "cmdAssign"
        Me.cmdAssign.Size = New System.Drawing.Size(75, 23)
        Me.cmdAssign.TabIndex = 5
        Me.cmdAssign.Text = "Assign"
        '
        'cmdStop
        '
        Me.cmdStop.Location = New System.Drawing.Point(420, 464)
        Me.cmdStop.Name = "cmdStop"
        Me.cmdStop.Size = New System.Drawing.Size(75, 23)
        Me.cmdStop.TabIndex = 6
        Me.cmdStop.Text = "Stop"
        Me.cmdStop.Visible = False
        '
        'cmdContinue
        '
        Me.cmdContinue.Location = New System.Drawing.Point(420, 464)
        Me.cmdContinue.Name = "cmdContinue"
        Me.cmdContinue.Size = New System.Drawing.Size(75, 23)
        Me.cmdContinue.TabIndex = 7
        Me.cmdContinue.Text = "Continue"
        Me.cmdContinue.Visible = False
        '
        'lblMsg
        '
        Me.lblMsg.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblMsg.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMsg.Location = New System.Drawing.Point(13, 16)
        Me.lblMsg.Name = "lblMsg"
        Me.lblMsg.Size = New System.Drawing.Size(646, 96)
        Me.lblMsg.TabIndex = 9
        Me.lblMsg.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmdAllBlank
        '
        Me.cmdAllBlank.Location = New System.Drawing.Point(254, 464)
        Me.cmdAllBlank.Name = "cmdAllBlank"
        Me.cmdAllBlank.Size = New System.Drawing.Size(75, 23)
        Me.cmdAllBlank.TabIndex = 4
        Me.cmdAllBlank.Text = "All Blank"
        '
        'frmAssignDialCodes
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(671, 499)
        Me.Controls.Add(Me.cmdAll)
        Me.Controls.Add(Me.cmdNone)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.lv1)
        Me.Controls.Add(Me.gbSettings)
        Me.Controls.Add(Me.lblMsg)
        Me.Controls.Add(Me.cmdAllBlank)
        Me.Controls.Add(Me.cmdAssign)
        Me.Controls.Add(Me.cmdStop)
        Me.Controls.Add(Me.cmdContinue)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAssignDialCodes"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Assign Dial Codes"
        Me.gbSettings.ResumeLayout(False)
        Me.gbSettings.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents cmdAll As System.Windows.Forms.Button
    Friend WithEvents cmdNone As System.Windows.Forms.Button
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents lv1 As System.Windows.Forms.ListView
    Friend WithEvents cmdAssign As System.Windows.Forms.Button
    Friend WithEvents gbSettings As System.Windows.Forms.GroupBox
    Friend WithEvents chDevice As System.Windows.Forms.ColumnHeader
    Friend WithEvents chChannel As System.Windows.Forms.ColumnHeader
    Friend WithEvents chDialCode As System.Windows.Forms.ColumnHeader
    Friend WithEvents lblDialCode As System.Windows.Forms.Label
    Friend WithEvents txtDialCode As System.Windows.Forms.TextBox
    Friend WithEvents chCID As System.Windows.Forms.ColumnHeader
    Friend WithEvents cmdStop As System.Windows.Forms.Button
    Friend WithEvents chkCIDNumber As System.Windows.Forms.CheckBox
    Friend WithEvents lblMsg As Label
    Friend WithEvents cmdAllBlank As Button
    Friend WithEvents cboMethod As ComboBox
    Friend WithEvents lblMethod As Label
    Friend WithEvents lblNote As Label
    Friend WithEvents cmdContinue As Button
End Class
