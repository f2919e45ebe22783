<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmScope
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
        Me.lvScopes = New System.Windows.Forms.ListView()
        Me.ColumnID = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnDesc = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnAudio = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnControl = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.lblDesc = New System.Windows.Forms.Label()
        Me.txtDesc = New System.Windows.Forms.TextBox()
        Me.lblAddr1 = New System.Windows.Forms.Label()
        Me.txtAddr1 = New System.Windows.Forms.TextBox()
        Me.lblPort1 = New System.Windows.Forms.Label()
        Me.txtPort1 = New System.Windows.Forms.TextBox()
        Me.lblAddr2 = New System.Windows.Forms.Label()
        Me.txtAddr2 = New System.Windows.Forms.TextBox()
        Me.lblPort2 = New System.Windows.Forms.Label()
        Me.txtPort2 = New System.Windows.Forms.TextBox()
        Me.cmdAdd = New System.Windows.Forms.Button()
        Me.cmdUpdate = New System.Windows.Forms.Button()
        Me.cmdDelete = New System.Windows.Forms.Button()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'lvScopes
        '
        Me.lvScopes.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnID, Me.ColumnDesc, Me.ColumnAudio, Me.ColumnControl})
        Me.lvScopes.FullRowSelect = True
        Me.lvScopes.HideSelection = False
        Me.lvScopes.Location = New System.Drawing.Point(12, 12)
        Me.lvScopes.MultiSelect = False
        Me.lvScopes.Name = "lvScopes"
        Me.lvScopes.Size = New System.Drawing.Size(520, 200)
        Me.lvScopes.TabIndex = 0
        Me.lvScopes.UseCompatibleStateImageBehavior = False
        Me.lvScopes.View = System.Windows.Forms.View.Details
        '
        'ColumnID
        '
        Me.ColumnID.Text = "ID"
        Me.ColumnID.Width = 40
        '
        'ColumnDesc
        '
        Me.ColumnDesc.Text = "Description"
        Me.ColumnDesc.Width = 160
        '
        'ColumnAudio
        '
        Me.ColumnAudio.Text = "Audio Address"
        Me.ColumnAudio.Width = 150
        '
        'ColumnControl
        '
        Me.ColumnControl.Text = "Control Address"
        Me.ColumnControl.Width = 150
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.lblDesc)
        Me.GroupBox1.Controls.Add(Me.txtDesc)
        Me.GroupBox1.Controls.Add(Me.lblAddr1)
        Me.GroupBox1.Controls.Add(Me.txtAddr1)
        Me.GroupBox1.Controls.Add(Me.lblPort1)
        Me.GroupBox1.Controls.Add(Me.txtPort1)
        Me.GroupBox1.Controls.Add(Me.lblAddr2)
        Me.GroupBox1.Controls.Add(Me.txtAddr2)
        Me.GroupBox1.Controls.Add(Me.lblPort2)
        Me.GroupBox1.Controls.Add(Me.txtPort2)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 220)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(520, 112)
        Me.GroupBox1.TabIndex = 1
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Scope"
        '
        'lblDesc
        '
        Me.lblDesc.Location = New System.Drawing.Point(14, 22)
        Me.lblDesc.Name = "lblDesc"
        Me.lblDesc.Size = New System.Drawing.Size(110, 20)
        Me.lblDesc.TabIndex = 10
        Me.lblDesc.Text = "Description:"
        Me.lblDesc.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtDesc
        '
        Me.txtDesc.Location = New System.Drawing.Point(130, 22)
        Me.txtDesc.MaxLength = 30
        Me.txtDesc.Name = "txtDesc"
        Me.txtDesc.Size = New System.Drawing.Size(230, 20)
        Me.txtDesc.TabIndex = 0
        '
        'lblAddr1
        '
        Me.lblAddr1.Location = New System.Drawing.Point(14, 50)
        Me.lblAddr1.Name = "lblAddr1"
        Me.lblAddr1.Size = New System.Drawing.Size(110, 20)
        Me.lblAddr1.TabIndex = 11
        Me.lblAddr1.Text = "Audio Multicast:"
        Me.lblAddr1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtAddr1
        '
        Me.txtAddr1.Location = New System.Drawing.Point(130, 50)
        Me.txtAddr1.MaxLength = 15
        Me.txtAddr1.Name = "txtAddr1"
        Me.txtAddr1.Size = New System.Drawing.Size(120, 20)
        Me.txtAddr1.TabIndex = 1
        '
        'lblPort1
        '
        Me.lblPort1.Location = New System.Drawing.Point(270, 50)
        Me.lblPort1.Name = "lblPort1"
        Me.lblPort1.Size = New System.Drawing.Size(40, 20)
        Me.lblPort1.TabIndex = 12
        Me.lblPort1.Text = "Port:"
        Me.lblPort1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtPort1
        '
        Me.txtPort1.Location = New System.Drawing.Point(316, 50)
        Me.txtPort1.MaxLength = 5
        Me.txtPort1.Name = "txtPort1"
        Me.txtPort1.Size = New System.Drawing.Size(60, 20)
        Me.txtPort1.TabIndex = 2
        '
        'lblAddr2
        '
        Me.lblAddr2.Location = New System.Drawing.Point(14, 78)
        Me.lblAddr2.Name = "lblAddr2"
        Me.lblAddr2.Size = New System.Drawing.Size(110, 20)
        Me.lblAddr2.TabIndex = 13
        Me.lblAddr2.Text = "Control Multicast:"
        Me.lblAddr2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtAddr2
        '
        Me.txtAddr2.Location = New System.Drawing.Point(130, 78)
        Me.txtAddr2.MaxLength = 15
        Me.txtAddr2.Name = "txtAddr2"
        Me.txtAddr2.Size = New System.Drawing.Size(120, 20)
        Me.txtAddr2.TabIndex = 3
        '
        'lblPort2
        '
        Me.lblPort2.Location = New System.Drawing.Point(270, 78)
        Me.lblPort2.Name = "lblPort2"
        Me.lblPort2.Size = New System.Drawing.Size(40, 20)
        Me.lblPort2.TabIndex = 14
        Me.lblPort2.Text = "Port:"
        Me.lblPort2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtPort2
        '
        Me.txtPort2.Location = New System.Drawing.Point(316, 78)
        Me.txtPort2.MaxLength = 5
        Me.txtPort2.Name = "txtPort2"
        Me.txtPort2.Size = New System.Drawing.Size(60, 20)
        Me.txtPort2.TabIndex = 4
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
        Me.cmdClose.Location = New System.Drawing.Point(457, 342)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(75, 23)
        Me.cmdClose.TabIndex = 5
        Me.cmdClose.Text = "Close"
        '
        'frmScope
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdClose
        Me.ClientSize = New System.Drawing.Size(544, 377)
        Me.Controls.Add(Me.lvScopes)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.cmdAdd)
        Me.Controls.Add(Me.cmdUpdate)
        Me.Controls.Add(Me.cmdDelete)
        Me.Controls.Add(Me.cmdClose)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmScope"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Global Scope Definitions"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lvScopes As System.Windows.Forms.ListView
    Friend WithEvents ColumnID As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnDesc As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnAudio As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnControl As System.Windows.Forms.ColumnHeader
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents lblDesc As System.Windows.Forms.Label
    Friend WithEvents txtDesc As System.Windows.Forms.TextBox
    Friend WithEvents lblAddr1 As System.Windows.Forms.Label
    Friend WithEvents txtAddr1 As System.Windows.Forms.TextBox
    Friend WithEvents lblPort1 As System.Windows.Forms.Label
    Friend WithEvents txtPort1 As System.Windows.Forms.TextBox
    Friend WithEvents lblAddr2 As System.Windows.Forms.Label
    Friend WithEvents txtAddr2 As System.Windows.Forms.TextBox
    Friend WithEvents lblPort2 As System.Windows.Forms.Label
    Friend WithEvents txtPort2 As System.Windows.Forms.TextBox
    Friend WithEvents cmdAdd As System.Windows.Forms.Button
    Friend WithEvents cmdUpdate As System.Windows.Forms.Button
    Friend WithEvents cmdDelete As System.Windows.Forms.Button
    Friend WithEvents cmdClose As System.Windows.Forms.Button
End Class
