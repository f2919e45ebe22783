<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmIPAvailable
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
        Me.lv1 = New System.Windows.Forms.ListView()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdFirst = New System.Windows.Forms.Button()
        Me.cmdPrevious = New System.Windows.Forms.Button()
        Me.cmdNext = New System.Windows.Forms.Button()
        Me.cmdLast = New System.Windows.Forms.Button()
        Me.lblSubnet = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'lv1
        '
        Me.lv1.HideSelection = False
        Me.lv1.Location = New System.Drawing.Point(13, 44)
        Me.lv1.MultiSelect = False
        Me.lv1.Name = "lv1"
        Me.lv1.Size = New System.Drawing.Size(485, 382)
        Me.lv1.TabIndex = 0
        Me.lv1.UseCompatibleStateImageBehavior = False
        Me.lv1.View = System.Windows.Forms.View.List
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(177, 442)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 23)
        Me.cmdOK.TabIndex = 1
        Me.cmdOK.Text = "&OK"
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(258, 442)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 2
        Me.cmdCancel.Text = "&Cancel"
        '
        'cmdFirst
        '
        Me.cmdFirst.Image = Global.VIP102BTool.My.Resources.Resources.NavFirstSmall
        Me.cmdFirst.Location = New System.Drawing.Point(377, 12)
        Me.cmdFirst.Name = "cmdFirst"
        Me.cmdFirst.Size = New System.Drawing.Size(26, 26)
        Me.cmdFirst.TabIndex = 3
        '
        'cmdPrevious
        '
        Me.cmdPrevious.Image = Global.VIP102BTool.My.Resources.Resources.NavPreviousSmall
        Me.cmdPrevious.Location = New System.Drawing.Point(409, 12)
        Me.cmdPrevious.Name = "cmdPrevious"
        Me.cmdPrevious.Size = New System.Drawing.Size(26, 26)
        Me.cmdPrevious.TabIndex = 4
        '
        'cmdNext
        '
        Me.cmdNext.Image = Global.VIP102BTool.My.Resources.Resources.NavNextSmall
        Me.cmdNext.Location = New System.Drawing.Point(441, 12)
        Me.cmdNext.Name = "cmdNext"
        Me.cmdNext.Size = New System.Drawing.Size(26, 26)
        Me.cmdNext.TabIndex = 5
        '
        'cmdLast
        '
        Me.cmdLast.Image = Global.VIP102BTool.My.Resources.Resources.NavLastSmall
        Me.cmdLast.Location = New System.Drawing.Point(473, 12)
        Me.cmdLast.Name = "cmdLast"
        Me.cmdLast.Size = New System.Drawing.Size(26, 26)
        Me.cmdLast.TabIndex = 6
        '
        'lblSubnet
        '
        Me.lblSubnet.Location = New System.Drawing.Point(13, 12)
        Me.lblSubnet.Name = "lblSubnet"
        Me.lblSubnet.Size = New System.Drawing.Size(357, 23)
        Me.lblSubnet.TabIndex = 7
        Me.lblSubnet.Text = "Subnet:"
        Me.lblSubnet.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'frmIPAvailable
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(511, 479)
        Me.Controls.Add(Me.lblSubnet)
        Me.Controls.Add(Me.cmdLast)
        Me.Controls.Add(Me.cmdNext)
        Me.Controls.Add(Me.cmdPrevious)
        Me.Controls.Add(Me.cmdFirst)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.lv1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmIPAvailable"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Available Addresses"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lv1 As System.Windows.Forms.ListView
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdFirst As System.Windows.Forms.Button
    Friend WithEvents cmdPrevious As System.Windows.Forms.Button
    Friend WithEvents cmdNext As System.Windows.Forms.Button
    Friend WithEvents cmdLast As System.Windows.Forms.Button
    Friend WithEvents lblSubnet As System.Windows.Forms.Label
End Class
