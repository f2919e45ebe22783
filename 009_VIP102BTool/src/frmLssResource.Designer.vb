<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLssResource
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
        Me.lblModule = New System.Windows.Forms.Label
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.cboModule = New System.Windows.Forms.ComboBox
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.gbMain = New System.Windows.Forms.GroupBox
        Me.txtDesc = New System.Windows.Forms.TextBox
        Me.lblDesc = New System.Windows.Forms.Label
        Me.cmdApply = New System.Windows.Forms.Button
        Me.gbMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblModule
        '
        Me.lblModule.Location = New System.Drawing.Point(16, 13)
        Me.lblModule.Name = "lblModule"
        Me.lblModule.Size = New System.Drawing.Size(132, 23)
        Me.lblModule.TabIndex = 5
        Me.lblModule.Text = "Module / Accessory:"
        Me.lblModule.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.TabControl1.ItemSize = New System.Drawing.Size(32, 18)
        Me.TabControl1.Location = New System.Drawing.Point(16, 46)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(546, 367)
        Me.TabControl1.SizeMode = System.Windows.Forms.TabSizeMode.Fixed
        Me.TabControl1.TabIndex = 1
        '
        'cboModule
        '
        Me.cboModule.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboModule.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboModule.FormattingEnabled = True
        Me.cboModule.Location = New System.Drawing.Point(156, 14)
        Me.cboModule.Name = "cboModule"
        Me.cboModule.Size = New System.Drawing.Size(406, 21)
        Me.cboModule.TabIndex = 0
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.Image = My.Resources.ImgCancel
        Me.cmdCancel.Location = New System.Drawing.Point(484, 425)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(78, 24)
        Me.cmdCancel.TabIndex = 4
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdCancel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        'gbMain
        '
        Me.gbMain.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.gbMain.Controls.Add(Me.txtDesc)
        Me.gbMain.Controls.Add(Me.lblDesc)
        Me.gbMain.Location = New System.Drawing.Point(34, 78)
        Me.gbMain.Name = "gbMain"
        Me.gbMain.Size = New System.Drawing.Size(510, 317)
        Me.gbMain.TabIndex = 2
        Me.gbMain.TabStop = False
        '
        'txtDesc
        '
        Me.txtDesc.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtDesc.Location = New System.Drawing.Point(122, 24)
        Me.txtDesc.MaxLength = 30
        Me.txtDesc.Name = "txtDesc"
        Me.txtDesc.Size = New System.Drawing.Size(373, 20)
        Me.txtDesc.TabIndex = 0
        '
        'lblDesc
        '
        Me.lblDesc.Location = New System.Drawing.Point(17, 24)
        Me.lblDesc.Name = "lblDesc"
        Me.lblDesc.Size = New System.Drawing.Size(97, 20)
        Me.lblDesc.TabIndex = 1
        Me.lblDesc.Text = "Description:"
        Me.lblDesc.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmdApply
        '
        Me.cmdApply.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdApply.Image = My.Resources.ImgAccept
        Me.cmdApply.Location = New System.Drawing.Point(400, 425)
        Me.cmdApply.Name = "cmdApply"
        Me.cmdApply.Size = New System.Drawing.Size(78, 24)
        Me.cmdApply.TabIndex = 3
        Me.cmdApply.Text = "&Apply"
        Me.cmdApply.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdApply.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        'frmLssResource
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(578, 460)
        Me.Controls.Add(Me.cmdApply)
        Me.Controls.Add(Me.gbMain)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cboModule)
        Me.Controls.Add(Me.lblModule)
        Me.Controls.Add(Me.TabControl1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmLssResource"
        Me.ShowInTaskbar = False
        Me.Text = "LSS Resource"
        Me.gbMain.ResumeLayout(False)
        Me.gbMain.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Protected Friend WithEvents lblModule As System.Windows.Forms.Label
    Protected Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Protected Friend WithEvents cboModule As System.Windows.Forms.ComboBox
    Protected Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Protected Friend WithEvents gbMain As System.Windows.Forms.GroupBox
    Protected Friend WithEvents lblDesc As System.Windows.Forms.Label
    Protected Friend WithEvents txtDesc As System.Windows.Forms.TextBox
    Protected Friend WithEvents cmdApply As System.Windows.Forms.Button
End Class
