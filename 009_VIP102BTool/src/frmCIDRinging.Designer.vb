<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCIDRinging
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
        Me.lvRanges = New System.Windows.Forms.ListView()
        Me.ColumnFrom = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnTo = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnDest = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.lblFromMin = New System.Windows.Forms.Label()
        Me.txtFromMin = New System.Windows.Forms.TextBox()
        Me.lblFromMax = New System.Windows.Forms.Label()
        Me.txtFromMax = New System.Windows.Forms.TextBox()
        Me.lblDest = New System.Windows.Forms.Label()
        Me.txtDest = New System.Windows.Forms.TextBox()
        Me.cmdAdd = New System.Windows.Forms.Button()
        Me.cmdUpdate = New System.Windows.Forms.Button()
        Me.cmdDelete = New System.Windows.Forms.Button()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'lvRanges
        '
        Me.lvRanges.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnFrom, Me.ColumnTo, Me.ColumnDest})
        Me.lvRanges.FullRowSelect = True
        Me.lvRanges.HideSelection = False
        Me.lvRanges.Location = New System.Drawing.Point(12, 12)
        Me.lvRanges.MultiSelect = False
        Me.lvRanges.Name = "lvRanges"
        Me.lvRanges.Size = New System.Drawing.Size(420, 200)
        Me.lvRanges.TabIndex = 0
        Me.lvRanges.UseCompatibleStateImageBehavior = False
        Me.lvRanges.View = System.Windows.Forms.View.Details
        '
        'ColumnFrom
        '
        Me.ColumnFrom.Text = "Caller ID From"
        Me.ColumnFrom.Width = 130
        '
        'ColumnTo
        '
        Me.ColumnTo.Text = "Caller ID To"
        Me.ColumnTo.Width = 130
        '
        'ColumnDest
        '
        Me.ColumnDest.Text = "Destination"
        Me.ColumnDest.Width = 130
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.lblFromMin)
        Me.GroupBox1.Controls.Add(Me.txtFromMin)
        Me.GroupBox1.Controls.Add(Me.lblFromMax)
        Me.GroupBox1.Controls.Add(Me.txtFromMax)
        Me.GroupBox1.Controls.Add(Me.lblDest)
        Me.GroupBox1.Controls.Add(Me.txtDest)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 220)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(420, 112)
        Me.GroupBox1.TabIndex = 1
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Caller ID Range ( ###-###-#### )"
        '
        'lblFromMin
        '
        Me.lblFromMin.Location = New System.Drawing.Point(14, 22)
        Me.lblFromMin.Name = "lblFromMin"
        Me.lblFromMin.Size = New System.Drawing.Size(120, 20)
        Me.lblFromMin.TabIndex = 10
        Me.lblFromMin.Text = "Caller ID From:"
        Me.lblFromMin.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtFromMin
        '
        Me.txtFromMin.Location = New System.Drawing.Point(140, 22)
        Me.txtFromMin.MaxLength = 12
        Me.txtFromMin.Name = "txtFromMin"
        Me.txtFromMin.Size = New System.Drawing.Size(110, 20)
        Me.txtFromMin.TabIndex = 0
        '
        'lblFromMax
        '
        Me.lblFromMax.Location = New System.Drawing.Point(14, 50)
        Me.lblFromMax.Name = "lblFromMax"
        Me.lblFromMax.Size = New System.Drawing.Size(120, 20)
        Me.lblFromMax.TabIndex = 11
        Me.lblFromMax.Text = "Caller ID To:"
        Me.lblFromMax.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtFromMax
        '
        Me.txtFromMax.Location = New System.Drawing.Point(140, 50)
        Me.txtFromMax.MaxLength = 12
        Me.txtFromMax.Name = "txtFromMax"
        Me.txtFromMax.Size = New System.Drawing.Size(110, 20)
        Me.txtFromMax.TabIndex = 1
        '
        'lblDest
        '
        Me.lblDest.Location = New System.Drawing.Point(14, 78)
        Me.lblDest.Name = "lblDest"
        Me.lblDest.Size = New System.Drawing.Size(120, 20)
        Me.lblDest.TabIndex = 12
        Me.lblDest.Text = "Destination:"
        Me.lblDest.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtDest
        '
        Me.txtDest.Location = New System.Drawing.Point(140, 78)
        Me.txtDest.Name = "txtDest"
        Me.txtDest.Size = New System.Drawing.Size(110, 20)
        Me.txtDest.TabIndex = 2
        '
        'cmdAdd
        '
        Me.cmdAdd.Location = New System.Drawing.Point(12, 342)
        Me.cmdAdd.Name = "cmdAdd"
        Me.cmdAdd.Size = New System.Drawing.Size(75, 23)
        Me.cmdAdd.TabIndex = 2
        Me.cmdAdd.Text = "&Add"
        '
        'cmdUpdate
        '
        Me.cmdUpdate.Location = New System.Drawing.Point(93, 342)
        Me.cmdUpdate.Name = "cmdUpdate"
        Me.cmdUpdate.Size = New System.Drawing.Size(75, 23)
        Me.cmdUpdate.TabIndex = 3
        Me.cmdUpdate.Text = "&Update"
        '
        'cmdDelete
        '
        Me.cmdDelete.Location = New System.Drawing.Point(174, 342)
        Me.cmdDelete.Name = "cmdDelete"
        Me.cmdDelete.Size = New System.Drawing.Size(75, 23)
        Me.cmdDelete.TabIndex = 4
        Me.cmdDelete.Text = "&Delete"
        '
        'cmdClose
        '
        Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdClose.Location = New System.Drawing.Point(357, 342)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(75, 23)
        Me.cmdClose.TabIndex = 5
        Me.cmdClose.Text = "Close"
        '
        'frmCIDRinging
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdClose
        Me.ClientSize = New System.Drawing.Size(444, 377)
        Me.Controls.Add(Me.lvRanges)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.cmdAdd)
        Me.Controls.Add(Me.cmdUpdate)
        Me.Controls.Add(Me.cmdDelete)
        Me.Controls.Add(Me.cmdClose)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmCIDRinging"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "CID Ringing"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lvRanges As System.Windows.Forms.ListView
    Friend WithEvents ColumnFrom As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnTo As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnDest As System.Windows.Forms.ColumnHeader
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents lblFromMin As System.Windows.Forms.Label
    Friend WithEvents txtFromMin As System.Windows.Forms.TextBox
    Friend WithEvents lblFromMax As System.Windows.Forms.Label
    Friend WithEvents txtFromMax As System.Windows.Forms.TextBox
    Friend WithEvents lblDest As System.Windows.Forms.Label
    Friend WithEvents txtDest As System.Windows.Forms.TextBox
    Friend WithEvents cmdAdd As System.Windows.Forms.Button
    Friend WithEvents cmdUpdate As System.Windows.Forms.Button
    Friend WithEvents cmdDelete As System.Windows.Forms.Button
    Friend WithEvents cmdClose As System.Windows.Forms.Button
End Class
