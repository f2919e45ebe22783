<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCodeErrors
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
        Me.lblMsg = New System.Windows.Forms.Label()
        Me.lvCodes = New System.Windows.Forms.ListView()
        Me.ColumnCode = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnDesc = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.cmdClear = New System.Windows.Forms.Button()
        Me.cmdContinue = New System.Windows.Forms.Button()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblMsg
        '
        Me.lblMsg.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblMsg.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMsg.Location = New System.Drawing.Point(12, 12)
        Me.lblMsg.Name = "lblMsg"
        Me.lblMsg.Padding = New System.Windows.Forms.Padding(10)
        Me.lblMsg.Size = New System.Drawing.Size(520, 60)
        Me.lblMsg.TabIndex = 4
        Me.lblMsg.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lvCodes
        '
        Me.lvCodes.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnCode, Me.ColumnDesc})
        Me.lvCodes.FullRowSelect = True
        Me.lvCodes.HideSelection = False
        Me.lvCodes.Location = New System.Drawing.Point(12, 82)
        Me.lvCodes.MultiSelect = False
        Me.lvCodes.Name = "lvCodes"
        Me.lvCodes.Size = New System.Drawing.Size(520, 250)
        Me.lvCodes.TabIndex = 0
        Me.lvCodes.UseCompatibleStateImageBehavior = False
        Me.lvCodes.View = System.Windows.Forms.View.Details
        '
        'ColumnCode
        '
        Me.ColumnCode.Text = "Dial Code"
        Me.ColumnCode.Width = 90
        '
        'ColumnDesc
        '
        Me.ColumnDesc.Text = "Used For"
        Me.ColumnDesc.Width = 400
        '
        'cmdClear
        '
        Me.cmdClear.Location = New System.Drawing.Point(12, 342)
        Me.cmdClear.Name = "cmdClear"
        Me.cmdClear.Size = New System.Drawing.Size(100, 23)
        Me.cmdClear.TabIndex = 1
        Me.cmdClear.Text = "C&lear Codes"
        '
        'cmdContinue
        '
        Me.cmdContinue.Location = New System.Drawing.Point(351, 342)
        Me.cmdContinue.Name = "cmdContinue"
        Me.cmdContinue.Size = New System.Drawing.Size(90, 23)
        Me.cmdContinue.TabIndex = 2
        Me.cmdContinue.Text = "C&ontinue"
        '
        'cmdClose
        '
        Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdClose.Location = New System.Drawing.Point(447, 342)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(85, 23)
        Me.cmdClose.TabIndex = 3
        Me.cmdClose.Text = "Close"
        '
        'frmCodeErrors
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdClose
        Me.ClientSize = New System.Drawing.Size(544, 377)
        Me.Controls.Add(Me.lblMsg)
        Me.Controls.Add(Me.lvCodes)
        Me.Controls.Add(Me.cmdClear)
        Me.Controls.Add(Me.cmdContinue)
        Me.Controls.Add(Me.cmdClose)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmCodeErrors"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Dial Code Errors"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblMsg As System.Windows.Forms.Label
    Friend WithEvents lvCodes As System.Windows.Forms.ListView
    Friend WithEvents ColumnCode As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnDesc As System.Windows.Forms.ColumnHeader
    Friend WithEvents cmdClear As System.Windows.Forms.Button
    Friend WithEvents cmdContinue As System.Windows.Forms.Button
    Friend WithEvents cmdClose As System.Windows.Forms.Button
End Class
