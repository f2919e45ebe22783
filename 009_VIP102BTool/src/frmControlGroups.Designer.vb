<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmControlGroups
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

    Friend WithEvents cmdSelect As System.Windows.Forms.Button
    Friend WithEvents lblConflicts As System.Windows.Forms.Label
    Friend WithEvents lvConflicts As System.Windows.Forms.ListView
    Friend WithEvents cmdDeleteAll As System.Windows.Forms.Button
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents cmdAdd As System.Windows.Forms.Button
    Friend WithEvents cmdDelete As System.Windows.Forms.Button
    Friend WithEvents lvCodes As System.Windows.Forms.ListView
    Friend WithEvents ColumnDialCode As System.Windows.Forms.ColumnHeader
    Friend WithEvents cmdEdit As System.Windows.Forms.Button
    Friend WithEvents ColumnMembers As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnConfBox As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnConfName As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnName As System.Windows.Forms.ColumnHeader
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents pbError As System.Windows.Forms.PictureBox
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.cmdSelect = New System.Windows.Forms.Button
        Me.lblConflicts = New System.Windows.Forms.Label
        Me.lvConflicts = New System.Windows.Forms.ListView
        Me.ColumnConfBox = New System.Windows.Forms.ColumnHeader
        Me.ColumnConfName = New System.Windows.Forms.ColumnHeader
        Me.cmdDeleteAll = New System.Windows.Forms.Button
        Me.cmdClose = New System.Windows.Forms.Button
        Me.cmdAdd = New System.Windows.Forms.Button
        Me.cmdEdit = New System.Windows.Forms.Button
        Me.cmdDelete = New System.Windows.Forms.Button
        Me.lvCodes = New System.Windows.Forms.ListView
        Me.ColumnDialCode = New System.Windows.Forms.ColumnHeader
        Me.ColumnName = New System.Windows.Forms.ColumnHeader
        Me.ColumnMembers = New System.Windows.Forms.ColumnHeader
        Me.pbError = New System.Windows.Forms.PictureBox
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        CType(Me.pbError, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdSelect
        '
        Me.cmdSelect.Location = New System.Drawing.Point(496, 352)
        Me.cmdSelect.Name = "cmdSelect"
        Me.cmdSelect.Size = New System.Drawing.Size(73, 25)
        Me.cmdSelect.TabIndex = 7
        Me.cmdSelect.Text = "&Select"
        '
        'lblConflicts
        '
        Me.lblConflicts.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblConflicts.Location = New System.Drawing.Point(16, 256)
        Me.lblConflicts.Name = "lblConflicts"
        Me.lblConflicts.Size = New System.Drawing.Size(464, 40)
        Me.lblConflicts.TabIndex = 8
        Me.lblConflicts.Text = "The following conflicting values for this group were found.  Please select the va" & _
            "lues that should be used to resolve the conflicts."
        Me.lblConflicts.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lvConflicts
        '
        Me.lvConflicts.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnConfBox, Me.ColumnConfName})
        Me.lvConflicts.FullRowSelect = True
        Me.lvConflicts.HideSelection = False
        Me.lvConflicts.Location = New System.Drawing.Point(16, 304)
        Me.lvConflicts.MultiSelect = False
        Me.lvConflicts.Name = "lvConflicts"
        Me.lvConflicts.Size = New System.Drawing.Size(464, 144)
        Me.lvConflicts.TabIndex = 6
        Me.lvConflicts.UseCompatibleStateImageBehavior = False
        Me.lvConflicts.View = System.Windows.Forms.View.Details
        '
        'ColumnConfBox
        '
        Me.ColumnConfBox.Text = "Device"
        Me.ColumnConfBox.Width = 232
        '
        'ColumnConfName
        '
        Me.ColumnConfName.Text = "Name"
        Me.ColumnConfName.Width = 228
        '
        'cmdDeleteAll
        '
        Me.cmdDeleteAll.Location = New System.Drawing.Point(497, 136)
        Me.cmdDeleteAll.Name = "cmdDeleteAll"
        Me.cmdDeleteAll.Size = New System.Drawing.Size(73, 25)
        Me.cmdDeleteAll.TabIndex = 4
        Me.cmdDeleteAll.Text = "Delete A&ll"
        '
        'cmdClose
        '
        Me.cmdClose.Location = New System.Drawing.Point(496, 224)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(73, 25)
        Me.cmdClose.TabIndex = 5
        Me.cmdClose.Text = "&Close"
        '
        'cmdAdd
        '
        Me.cmdAdd.Location = New System.Drawing.Point(497, 16)
        Me.cmdAdd.Name = "cmdAdd"
        Me.cmdAdd.Size = New System.Drawing.Size(73, 25)
        Me.cmdAdd.TabIndex = 0
        Me.cmdAdd.Text = "&Add"
        '
        'cmdEdit
        '
        Me.cmdEdit.Location = New System.Drawing.Point(497, 56)
        Me.cmdEdit.Name = "cmdEdit"
        Me.cmdEdit.Size = New System.Drawing.Size(73, 25)
        Me.cmdEdit.TabIndex = 2
        Me.cmdEdit.Text = "&Edit"
        '
        'cmdDelete
        '
        Me.cmdDelete.Location = New System.Drawing.Point(497, 96)
        Me.cmdDelete.Name = "cmdDelete"
        Me.cmdDelete.Size = New System.Drawing.Size(73, 25)
        Me.cmdDelete.TabIndex = 3
        Me.cmdDelete.Text = "&Delete"
        '
        'lvCodes
        '
        Me.lvCodes.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnDialCode, Me.ColumnName, Me.ColumnMembers})
        Me.lvCodes.FullRowSelect = True
        Me.lvCodes.HideSelection = False
        Me.lvCodes.Location = New System.Drawing.Point(18, 16)
        Me.lvCodes.Name = "lvCodes"
        Me.lvCodes.Size = New System.Drawing.Size(464, 232)
        Me.lvCodes.TabIndex = 1
        Me.lvCodes.UseCompatibleStateImageBehavior = False
        Me.lvCodes.View = System.Windows.Forms.View.Details
        '
        'ColumnDialCode
        '
        Me.ColumnDialCode.Text = "Dial Code"
        Me.ColumnDialCode.Width = 155
        '
        'ColumnName
        '
        Me.ColumnName.Text = "Name"
        Me.ColumnName.Width = 190
        '
        'ColumnMembers
        '
        Me.ColumnMembers.Text = "Total Members"
        Me.ColumnMembers.Width = 115
        '
        'pbError
        '
        Me.pbError.Image = My.Resources.ErrorInfoSmall
        Me.pbError.Location = New System.Drawing.Point(525, 184)
        Me.pbError.Name = "pbError"
        Me.pbError.Size = New System.Drawing.Size(16, 16)
        Me.pbError.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pbError.TabIndex = 9
        Me.pbError.TabStop = False
        Me.pbError.Visible = False
        '
        'frmControlGroups
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(586, 463)
        Me.Controls.Add(Me.pbError)
        Me.Controls.Add(Me.cmdSelect)
        Me.Controls.Add(Me.lblConflicts)
        Me.Controls.Add(Me.lvConflicts)
        Me.Controls.Add(Me.cmdDeleteAll)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.cmdAdd)
        Me.Controls.Add(Me.cmdEdit)
        Me.Controls.Add(Me.cmdDelete)
        Me.Controls.Add(Me.lvCodes)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmControlGroups"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Control Groups"
        CType(Me.pbError, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
