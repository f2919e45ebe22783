<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmControlGroupsEdit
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

    Friend WithEvents cmdRemove As System.Windows.Forms.Button
    Friend WithEvents cmdAdd As System.Windows.Forms.Button
    Friend WithEvents lbOut As System.Windows.Forms.ListBox
    Friend WithEvents lbIn As System.Windows.Forms.ListBox
    Friend WithEvents lblDialCode As System.Windows.Forms.Label
    Friend WithEvents txtDialCode As System.Windows.Forms.TextBox
    Friend WithEvents gbMembers As System.Windows.Forms.GroupBox
    Friend WithEvents gbProps As System.Windows.Forms.GroupBox
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents lblNumOut As System.Windows.Forms.Label
    Friend WithEvents lblNumIn As System.Windows.Forms.Label
    Friend WithEvents lblOut As System.Windows.Forms.Label
    Friend WithEvents lblIn As System.Windows.Forms.Label
    Friend WithEvents txtName As System.Windows.Forms.TextBox
    Friend WithEvents lblName As System.Windows.Forms.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents cmdAddItem As System.Windows.Forms.Button
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.gbMembers = New System.Windows.Forms.GroupBox()
        Me.cmdAddItem = New System.Windows.Forms.Button()
        Me.lblNumOut = New System.Windows.Forms.Label()
        Me.lblNumIn = New System.Windows.Forms.Label()
        Me.cmdRemove = New System.Windows.Forms.Button()
        Me.cmdAdd = New System.Windows.Forms.Button()
        Me.lblOut = New System.Windows.Forms.Label()
        Me.lblIn = New System.Windows.Forms.Label()
        Me.lbOut = New System.Windows.Forms.ListBox()
        Me.lbIn = New System.Windows.Forms.ListBox()
        Me.gbProps = New System.Windows.Forms.GroupBox()
        Me.txtName = New System.Windows.Forms.TextBox()
        Me.txtDialCode = New System.Windows.Forms.TextBox()
        Me.lblName = New System.Windows.Forms.Label()
        Me.lblDialCode = New System.Windows.Forms.Label()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.gbMembers.SuspendLayout
        Me.gbProps.SuspendLayout
        Me.SuspendLayout
        '
        'gbMembers
        '
        Me.gbMembers.Controls.Add(Me.cmdAddItem)
        Me.gbMembers.Controls.Add(Me.lblNumOut)
        Me.gbMembers.Controls.Add(Me.lblNumIn)
        Me.gbMembers.Controls.Add(Me.cmdRemove)
        Me.gbMembers.Controls.Add(Me.cmdAdd)
        Me.gbMembers.Controls.Add(Me.lblOut)
        Me.gbMembers.Controls.Add(Me.lblIn)
        Me.gbMembers.Controls.Add(Me.lbOut)
        Me.gbMembers.Controls.Add(Me.lbIn)
        Me.gbMembers.Location = New System.Drawing.Point(13, 112)
        Me.gbMembers.Name = "gbMembers"
        Me.gbMembers.Size = New System.Drawing.Size(448, 320)
        Me.gbMembers.TabIndex = 1
        Me.gbMembers.TabStop = false
        '
        'cmdAddItem
        '
        Me.cmdAddItem.Image = My.Resources.Resources.PencilSmall
        Me.cmdAddItem.Location = New System.Drawing.Point(406, 19)
        Me.cmdAddItem.Name = "cmdAddItem"
        Me.cmdAddItem.Size = New System.Drawing.Size(26, 26)
        Me.cmdAddItem.TabIndex = 4
        Me.ToolTip1.SetToolTip(Me.cmdAddItem, "Configure an additional item")
        '
        'lblNumOut
        '
        Me.lblNumOut.Location = New System.Drawing.Point(208, 168)
        Me.lblNumOut.Name = "lblNumOut"
        Me.lblNumOut.Size = New System.Drawing.Size(184, 16)
        Me.lblNumOut.TabIndex = 8
        Me.lblNumOut.Text = "0 Items Available"
        '
        'lblNumIn
        '
        Me.lblNumIn.Location = New System.Drawing.Point(208, 24)
        Me.lblNumIn.Name = "lblNumIn"
        Me.lblNumIn.Size = New System.Drawing.Size(184, 16)
        Me.lblNumIn.TabIndex = 6
        Me.lblNumIn.Text = "0 Items Present"
        '
        'cmdRemove
        '
        Me.cmdRemove.Image = My.Resources.Resources.DownArrowSmall
        Me.cmdRemove.Location = New System.Drawing.Point(24, 87)
        Me.cmdRemove.Name = "cmdRemove"
        Me.cmdRemove.Size = New System.Drawing.Size(30, 30)
        Me.cmdRemove.TabIndex = 1
        Me.ToolTip1.SetToolTip(Me.cmdRemove, "Remove selected items from this group")
        '
        'cmdAdd
        '
        Me.cmdAdd.Image = My.Resources.Resources.UpArrowSmall
        Me.cmdAdd.Location = New System.Drawing.Point(24, 231)
        Me.cmdAdd.Name = "cmdAdd"
        Me.cmdAdd.Size = New System.Drawing.Size(30, 30)
        Me.cmdAdd.TabIndex = 3
        Me.ToolTip1.SetToolTip(Me.cmdAdd, "Add selected items to this group")
        '
        'lblOut
        '
        Me.lblOut.Location = New System.Drawing.Point(16, 168)
        Me.lblOut.Name = "lblOut"
        Me.lblOut.Size = New System.Drawing.Size(136, 16)
        Me.lblOut.TabIndex = 7
        Me.lblOut.Text = "Non-Members:"
        Me.lblOut.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblIn
        '
        Me.lblIn.Location = New System.Drawing.Point(16, 24)
        Me.lblIn.Name = "lblIn"
        Me.lblIn.Size = New System.Drawing.Size(136, 16)
        Me.lblIn.TabIndex = 5
        Me.lblIn.Text = "Members:"
        Me.lblIn.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbOut
        '
        Me.lbOut.Location = New System.Drawing.Point(64, 192)
        Me.lbOut.Name = "lbOut"
        Me.lbOut.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.lbOut.Size = New System.Drawing.Size(368, 108)
        Me.lbOut.TabIndex = 2
        '
        'lbIn
        '
        Me.lbIn.Location = New System.Drawing.Point(64, 48)
        Me.lbIn.Name = "lbIn"
        Me.lbIn.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.lbIn.Size = New System.Drawing.Size(368, 108)
        Me.lbIn.TabIndex = 0
        '
        'gbProps
        '
        Me.gbProps.Controls.Add(Me.txtName)
        Me.gbProps.Controls.Add(Me.txtDialCode)
        Me.gbProps.Controls.Add(Me.lblName)
        Me.gbProps.Controls.Add(Me.lblDialCode)
        Me.gbProps.Location = New System.Drawing.Point(13, 8)
        Me.gbProps.Name = "gbProps"
        Me.gbProps.Size = New System.Drawing.Size(448, 96)
        Me.gbProps.TabIndex = 0
        Me.gbProps.TabStop = false
        '
        'txtName
        '
        Me.txtName.Location = New System.Drawing.Point(120, 56)
        Me.txtName.MaxLength = 30
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(312, 20)
        Me.txtName.TabIndex = 1
        '
        'txtDialCode
        '
        Me.txtDialCode.Location = New System.Drawing.Point(120, 24)
        Me.txtDialCode.MaxLength = 11
        Me.txtDialCode.Name = "txtDialCode"
        Me.txtDialCode.Size = New System.Drawing.Size(312, 20)
        Me.txtDialCode.TabIndex = 0
        '
        'lblName
        '
        Me.lblName.Location = New System.Drawing.Point(16, 58)
        Me.lblName.Name = "lblName"
        Me.lblName.Size = New System.Drawing.Size(88, 16)
        Me.lblName.TabIndex = 3
        Me.lblName.Text = "Name:"
        Me.lblName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblDialCode
        '
        Me.lblDialCode.Location = New System.Drawing.Point(16, 26)
        Me.lblDialCode.Name = "lblDialCode"
        Me.lblDialCode.Size = New System.Drawing.Size(88, 16)
        Me.lblDialCode.TabIndex = 2
        Me.lblDialCode.Text = "Dial Code:"
        Me.lblDialCode.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(248, 448)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 3
        Me.cmdCancel.Text = "&Cancel"
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(152, 448)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 23)
        Me.cmdOK.TabIndex = 2
        Me.cmdOK.Text = "&OK"
        '
        'frmControlGroupsEdit
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6!, 13!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(474, 487)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.gbProps)
        Me.Controls.Add(Me.gbMembers)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = false
        Me.MinimizeBox = false
        Me.Name = "frmControlGroupsEdit"
        Me.ShowInTaskbar = false
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Edit Control Group"
        Me.gbMembers.ResumeLayout(false)
        Me.gbProps.ResumeLayout(false)
        Me.gbProps.PerformLayout
        Me.ResumeLayout(false)

End Sub
End Class
