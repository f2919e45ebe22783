<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLssResourceGroup
    Inherits VIP102BTool.frmLssResource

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
        Me.PanelGroups = New System.Windows.Forms.Panel()
        Me.cmdNoneGroups = New System.Windows.Forms.Button()
        Me.lvGroups = New System.Windows.Forms.ListView()
        Me.cmdAllGroups = New System.Windows.Forms.Button()
        Me.lblGroups = New System.Windows.Forms.Label()
        Me.gbMain.SuspendLayout()
        Me.PanelGroups.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabControl1
        '
        Me.TabControl1.Size = New System.Drawing.Size(546, 496)
        '
        'cmdCancel
        '
        Me.cmdCancel.Location = New System.Drawing.Point(484, 554)
        '
        'gbMain
        '
        Me.gbMain.Controls.Add(Me.PanelGroups)
        Me.gbMain.Size = New System.Drawing.Size(510, 446)
        Me.gbMain.Controls.SetChildIndex(Me.lblDesc, 0)
        Me.gbMain.Controls.SetChildIndex(Me.txtDesc, 0)
        Me.gbMain.Controls.SetChildIndex(Me.PanelGroups, 0)
        '
        'cmdApply
        '
        Me.cmdApply.Location = New System.Drawing.Point(400, 554)
        '
        'PanelGroups
        '
        Me.PanelGroups.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PanelGroups.Controls.Add(Me.cmdNoneGroups)
        Me.PanelGroups.Controls.Add(Me.lvGroups)
        Me.PanelGroups.Controls.Add(Me.cmdAllGroups)
        Me.PanelGroups.Controls.Add(Me.lblGroups)
        Me.PanelGroups.Location = New System.Drawing.Point(7, 83)
        Me.PanelGroups.Name = "PanelGroups"
        Me.PanelGroups.Size = New System.Drawing.Size(497, 357)
        Me.PanelGroups.TabIndex = 2
        Me.PanelGroups.Visible = False
        '
        'cmdNoneGroups
        '
        Me.cmdNoneGroups.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdNoneGroups.Location = New System.Drawing.Point(413, 12)
        Me.cmdNoneGroups.Name = "cmdNoneGroups"
        Me.cmdNoneGroups.Size = New System.Drawing.Size(75, 23)
        Me.cmdNoneGroups.TabIndex = 1
        Me.cmdNoneGroups.Text = "None"
        '
        'lvGroups
        '
        Me.lvGroups.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvGroups.CheckBoxes = True
        Me.lvGroups.Location = New System.Drawing.Point(12, 41)
        Me.lvGroups.Name = "lvGroups"
        Me.lvGroups.Size = New System.Drawing.Size(475, 304)
        Me.lvGroups.TabIndex = 2
        Me.lvGroups.UseCompatibleStateImageBehavior = False
        Me.lvGroups.View = System.Windows.Forms.View.List
        '
        'cmdAllGroups
        '
        Me.cmdAllGroups.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdAllGroups.Location = New System.Drawing.Point(332, 12)
        Me.cmdAllGroups.Name = "cmdAllGroups"
        Me.cmdAllGroups.Size = New System.Drawing.Size(75, 23)
        Me.cmdAllGroups.TabIndex = 0
        Me.cmdAllGroups.Text = "All"
        '
        'lblGroups
        '
        Me.lblGroups.Location = New System.Drawing.Point(10, 14)
        Me.lblGroups.Name = "lblGroups"
        Me.lblGroups.Size = New System.Drawing.Size(97, 19)
        Me.lblGroups.TabIndex = 3
        Me.lblGroups.Text = "Audio Groups:"
        Me.lblGroups.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'frmLssResourceGroup
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(578, 589)
        Me.Name = "frmLssResourceGroup"
        Me.gbMain.ResumeLayout(False)
        Me.gbMain.PerformLayout()
        Me.PanelGroups.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Protected Friend WithEvents PanelGroups As System.Windows.Forms.Panel
    Protected Friend WithEvents cmdNoneGroups As System.Windows.Forms.Button
    Protected Friend WithEvents lvGroups As System.Windows.Forms.ListView
    Protected Friend WithEvents cmdAllGroups As System.Windows.Forms.Button
    Protected Friend WithEvents lblGroups As System.Windows.Forms.Label
End Class
