<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSecurityGroup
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
        Me.gbPermissions = New System.Windows.Forms.GroupBox
        Me.pbSuperDest = New System.Windows.Forms.PictureBox
        Me.cmdNoneDest = New System.Windows.Forms.Button
        Me.chkSuperDest = New System.Windows.Forms.CheckBox
        Me.cmdAllDest = New System.Windows.Forms.Button
        Me.lvDest = New System.Windows.Forms.ListView
        Me.chDestImg = New System.Windows.Forms.ColumnHeader
        Me.chDestDesc = New System.Windows.Forms.ColumnHeader
        Me.chDestType = New System.Windows.Forms.ColumnHeader
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.cmdOK = New System.Windows.Forms.Button
        Me.gbPermissions.SuspendLayout()
        CType(Me.pbSuperDest, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gbPermissions
        '
        Me.gbPermissions.Controls.Add(Me.pbSuperDest)
        Me.gbPermissions.Controls.Add(Me.cmdNoneDest)
        Me.gbPermissions.Controls.Add(Me.chkSuperDest)
        Me.gbPermissions.Controls.Add(Me.cmdAllDest)
        Me.gbPermissions.Controls.Add(Me.lvDest)
        Me.gbPermissions.Location = New System.Drawing.Point(14, 12)
        Me.gbPermissions.Name = "gbPermissions"
        Me.gbPermissions.Size = New System.Drawing.Size(604, 404)
        Me.gbPermissions.TabIndex = 0
        Me.gbPermissions.TabStop = False
        Me.gbPermissions.Text = "Group Dialing Permissions - ( who is allowed to dial this group )"
        '
        'pbSuperDest
        '
        Me.pbSuperDest.Image = Global.VIP102BTool.My.Resources.Resources.GlobeSmall
        Me.pbSuperDest.Location = New System.Drawing.Point(18, 30)
        Me.pbSuperDest.Name = "pbSuperDest"
        Me.pbSuperDest.Size = New System.Drawing.Size(16, 16)
        Me.pbSuperDest.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pbSuperDest.TabIndex = 3
        Me.pbSuperDest.TabStop = False
        '
        'cmdNoneDest
        '
        Me.cmdNoneDest.Location = New System.Drawing.Point(513, 27)
        Me.cmdNoneDest.Name = "cmdNoneDest"
        Me.cmdNoneDest.Size = New System.Drawing.Size(75, 23)
        Me.cmdNoneDest.TabIndex = 2
        Me.cmdNoneDest.Text = "None"
        Me.cmdNoneDest.UseVisualStyleBackColor = True
        '
        'chkSuperDest
        '
        Me.chkSuperDest.Location = New System.Drawing.Point(40, 28)
        Me.chkSuperDest.Name = "chkSuperDest"
        Me.chkSuperDest.Size = New System.Drawing.Size(225, 20)
        Me.chkSuperDest.TabIndex = 0
        Me.chkSuperDest.Text = "Allow everyone to dial this group"
        Me.chkSuperDest.UseVisualStyleBackColor = True
        '
        'cmdAllDest
        '
        Me.cmdAllDest.Location = New System.Drawing.Point(432, 27)
        Me.cmdAllDest.Name = "cmdAllDest"
        Me.cmdAllDest.Size = New System.Drawing.Size(75, 23)
        Me.cmdAllDest.TabIndex = 1
        Me.cmdAllDest.Text = "All"
        Me.cmdAllDest.UseVisualStyleBackColor = True
        '
        'lvDest
        '
        Me.lvDest.CheckBoxes = True
        Me.lvDest.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chDestImg, Me.chDestDesc, Me.chDestType})
        Me.lvDest.HideSelection = False
        Me.lvDest.Location = New System.Drawing.Point(18, 62)
        Me.lvDest.Name = "lvDest"
        Me.lvDest.Size = New System.Drawing.Size(570, 325)
        Me.lvDest.TabIndex = 3
        Me.lvDest.UseCompatibleStateImageBehavior = False
        Me.lvDest.View = System.Windows.Forms.View.Details
        '
        'chDestImg
        '
        Me.chDestImg.Text = ""
        Me.chDestImg.Width = 50
        '
        'chDestDesc
        '
        Me.chDestDesc.Text = "Description"
        Me.chDestDesc.Width = 302
        '
        'chDestType
        '
        Me.chDestType.Text = "Source Type"
        Me.chDestType.Width = 214
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(324, 428)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 2
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(233, 428)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 23)
        Me.cmdOK.TabIndex = 1
        Me.cmdOK.Text = "&OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'frmSecurityGroup
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(632, 463)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.gbPermissions)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSecurityGroup"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Group Security and Permissions"
        Me.gbPermissions.ResumeLayout(False)
        Me.gbPermissions.PerformLayout()
        CType(Me.pbSuperDest, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gbPermissions As System.Windows.Forms.GroupBox
    Friend WithEvents pbSuperDest As System.Windows.Forms.PictureBox
    Friend WithEvents cmdNoneDest As System.Windows.Forms.Button
    Friend WithEvents chkSuperDest As System.Windows.Forms.CheckBox
    Friend WithEvents cmdAllDest As System.Windows.Forms.Button
    Friend WithEvents lvDest As System.Windows.Forms.ListView
    Friend WithEvents chDestImg As System.Windows.Forms.ColumnHeader
    Friend WithEvents chDestDesc As System.Windows.Forms.ColumnHeader
    Friend WithEvents chDestType As System.Windows.Forms.ColumnHeader
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
End Class
