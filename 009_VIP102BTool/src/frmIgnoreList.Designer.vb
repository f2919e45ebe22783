<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmIgnoreList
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

    Friend WithEvents lblMsg As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
		Me.lblMsg = New System.Windows.Forms.Label()
		Me.lv1 = New System.Windows.Forms.ListView()
		Me.chMac = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
		Me.chName = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
		Me.cmdDelete = New System.Windows.Forms.Button()
		Me.cmdDeleteAll = New System.Windows.Forms.Button()
		Me.cmdClose = New System.Windows.Forms.Button()
		Me.cmdAdd = New System.Windows.Forms.Button()
		Me.cmdEdit = New System.Windows.Forms.Button()
		Me.chkClearIgnore = New System.Windows.Forms.CheckBox()
		Me.SuspendLayout()
		'
		'lblMsg
		'
		Me.lblMsg.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
		Me.lblMsg.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblMsg.Location = New System.Drawing.Point(13, 16)
		Me.lblMsg.Name = "lblMsg"
		Me.lblMsg.Size = New System.Drawing.Size(629, 56)
		Me.lblMsg.TabIndex = 7
		Me.lblMsg.Text = "Any device that is listed here will be ignored during a scan."
		Me.lblMsg.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'lv1
		'
		Me.lv1.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chMac, Me.chName})
		Me.lv1.FullRowSelect = True
		Me.lv1.HideSelection = False
		Me.lv1.Location = New System.Drawing.Point(13, 88)
		Me.lv1.Name = "lv1"
		Me.lv1.Size = New System.Drawing.Size(629, 327)
		Me.lv1.TabIndex = 0
		Me.lv1.UseCompatibleStateImageBehavior = False
		Me.lv1.View = System.Windows.Forms.View.Details
		'
		'chMac
		'
		Me.chMac.Text = "MAC Address"
		Me.chMac.Width = 160
		'
		'chName
		'
		Me.chName.Text = "Name"
		Me.chName.Width = 465
		'
		'cmdDelete
		'
		Me.cmdDelete.Location = New System.Drawing.Point(405, 428)
		Me.cmdDelete.Name = "cmdDelete"
		Me.cmdDelete.Size = New System.Drawing.Size(75, 23)
		Me.cmdDelete.TabIndex = 4
		Me.cmdDelete.Text = "&Delete"
		'
		'cmdDeleteAll
		'
		Me.cmdDeleteAll.Location = New System.Drawing.Point(486, 428)
		Me.cmdDeleteAll.Name = "cmdDeleteAll"
		Me.cmdDeleteAll.Size = New System.Drawing.Size(75, 23)
		Me.cmdDeleteAll.TabIndex = 5
		Me.cmdDeleteAll.Text = "Delete A&ll"
		'
		'cmdClose
		'
		Me.cmdClose.Location = New System.Drawing.Point(567, 428)
		Me.cmdClose.Name = "cmdClose"
		Me.cmdClose.Size = New System.Drawing.Size(75, 23)
		Me.cmdClose.TabIndex = 6
		Me.cmdClose.Text = "&Close"
		'
		'cmdAdd
		'
		Me.cmdAdd.Location = New System.Drawing.Point(243, 428)
		Me.cmdAdd.Name = "cmdAdd"
		Me.cmdAdd.Size = New System.Drawing.Size(75, 23)
		Me.cmdAdd.TabIndex = 2
		Me.cmdAdd.Text = "&Add"
		'
		'cmdEdit
		'
		Me.cmdEdit.Location = New System.Drawing.Point(324, 428)
		Me.cmdEdit.Name = "cmdEdit"
		Me.cmdEdit.Size = New System.Drawing.Size(75, 23)
		Me.cmdEdit.TabIndex = 3
		Me.cmdEdit.Text = "&Edit"
		'
		'chkClearIgnore
		'
		Me.chkClearIgnore.AutoSize = True
		Me.chkClearIgnore.Location = New System.Drawing.Point(13, 431)
		Me.chkClearIgnore.Name = "chkClearIgnore"
		Me.chkClearIgnore.Size = New System.Drawing.Size(180, 17)
		Me.chkClearIgnore.TabIndex = 1
		Me.chkClearIgnore.Text = "Clear list on startup and file close"
		Me.chkClearIgnore.UseVisualStyleBackColor = True
		'
		'frmIgnoreList
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(655, 463)
		Me.Controls.Add(Me.chkClearIgnore)
		Me.Controls.Add(Me.cmdEdit)
		Me.Controls.Add(Me.cmdAdd)
		Me.Controls.Add(Me.cmdClose)
		Me.Controls.Add(Me.cmdDeleteAll)
		Me.Controls.Add(Me.cmdDelete)
		Me.Controls.Add(Me.lv1)
		Me.Controls.Add(Me.lblMsg)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "frmIgnoreList"
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "Ignore List"
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
	Friend WithEvents lv1 As System.Windows.Forms.ListView
    Friend WithEvents chMac As System.Windows.Forms.ColumnHeader
    Friend WithEvents chName As System.Windows.Forms.ColumnHeader
    Friend WithEvents cmdDelete As System.Windows.Forms.Button
    Friend WithEvents cmdDeleteAll As System.Windows.Forms.Button
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents cmdAdd As System.Windows.Forms.Button
    Friend WithEvents chkClearIgnore As System.Windows.Forms.CheckBox
    Friend WithEvents cmdEdit As System.Windows.Forms.Button
End Class
