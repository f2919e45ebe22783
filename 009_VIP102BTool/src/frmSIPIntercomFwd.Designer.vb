<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSIPIntercomFwd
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
        Me.txtDest = New System.Windows.Forms.TextBox
        Me.txtDialCode = New System.Windows.Forms.TextBox
        Me.lblDest = New System.Windows.Forms.Label
        Me.lblDialCode = New System.Windows.Forms.Label
        Me.cmdDeleteAll = New System.Windows.Forms.Button
        Me.cmdClose = New System.Windows.Forms.Button
        Me.cmdAdd = New System.Windows.Forms.Button
        Me.cmdUpdate = New System.Windows.Forms.Button
        Me.cmdDelete = New System.Windows.Forms.Button
        Me.lvCodes = New System.Windows.Forms.ListView
        Me.chDialCode = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.chDest = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.SuspendLayout()
        '
        'txtDest
        '
        Me.txtDest.Location = New System.Drawing.Point(168, 46)
        Me.txtDest.Name = "txtDest"
        Me.txtDest.Size = New System.Drawing.Size(309, 20)
        Me.txtDest.TabIndex = 1
        '
        'txtDialCode
        '
        Me.txtDialCode.Location = New System.Drawing.Point(168, 14)
        Me.txtDialCode.Name = "txtDialCode"
        Me.txtDialCode.Size = New System.Drawing.Size(309, 20)
        Me.txtDialCode.TabIndex = 0
        '
        'lblDest
        '
        Me.lblDest.Location = New System.Drawing.Point(13, 46)
        Me.lblDest.Name = "lblDest"
        Me.lblDest.Size = New System.Drawing.Size(149, 20)
        Me.lblDest.TabIndex = 9
        Me.lblDest.Text = "Outgoing SIP Destination:"
        Me.lblDest.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblDialCode
        '
        Me.lblDialCode.Location = New System.Drawing.Point(13, 14)
        Me.lblDialCode.Name = "lblDialCode"
        Me.lblDialCode.Size = New System.Drawing.Size(149, 20)
        Me.lblDialCode.TabIndex = 8
        Me.lblDialCode.Text = "Incoming VIP Dial Code:"
        Me.lblDialCode.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmdDeleteAll
        '
        Me.cmdDeleteAll.Location = New System.Drawing.Point(492, 175)
        Me.cmdDeleteAll.Name = "cmdDeleteAll"
        Me.cmdDeleteAll.Size = New System.Drawing.Size(73, 25)
        Me.cmdDeleteAll.TabIndex = 6
        Me.cmdDeleteAll.Text = "Delete All"
        '
        'cmdClose
        '
        Me.cmdClose.Location = New System.Drawing.Point(491, 271)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(73, 25)
        Me.cmdClose.TabIndex = 7
        Me.cmdClose.Text = "Close"
        '
        'cmdAdd
        '
        Me.cmdAdd.Location = New System.Drawing.Point(491, 12)
        Me.cmdAdd.Name = "cmdAdd"
        Me.cmdAdd.Size = New System.Drawing.Size(73, 25)
        Me.cmdAdd.TabIndex = 2
        Me.cmdAdd.Text = "Add"
        '
        'cmdUpdate
        '
        Me.cmdUpdate.Location = New System.Drawing.Point(491, 44)
        Me.cmdUpdate.Name = "cmdUpdate"
        Me.cmdUpdate.Size = New System.Drawing.Size(73, 25)
        Me.cmdUpdate.TabIndex = 4
        Me.cmdUpdate.Text = "Update"
        '
        'cmdDelete
        '
        Me.cmdDelete.Location = New System.Drawing.Point(492, 143)
        Me.cmdDelete.Name = "cmdDelete"
        Me.cmdDelete.Size = New System.Drawing.Size(73, 25)
        Me.cmdDelete.TabIndex = 5
        Me.cmdDelete.Text = "Delete"
        '
        'lvCodes
        '
        Me.lvCodes.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chDialCode, Me.chDest})
        Me.lvCodes.FullRowSelect = True
        Me.lvCodes.HideSelection = False
        Me.lvCodes.Location = New System.Drawing.Point(13, 78)
        Me.lvCodes.Name = "lvCodes"
        Me.lvCodes.Size = New System.Drawing.Size(464, 218)
        Me.lvCodes.TabIndex = 3
        Me.lvCodes.UseCompatibleStateImageBehavior = False
        Me.lvCodes.View = System.Windows.Forms.View.Details
        '
        'chDialCode
        '
        Me.chDialCode.Text = "Incoming VIP Dial Code"
        Me.chDialCode.Width = 160
        '
        'chDest
        '
        Me.chDest.Text = "Outgoing SIP Destination"
        Me.chDest.Width = 300
        '
        'frmSIPIntercomFwd
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(577, 311)
        Me.Controls.Add(Me.txtDest)
        Me.Controls.Add(Me.txtDialCode)
        Me.Controls.Add(Me.lblDest)
        Me.Controls.Add(Me.lblDialCode)
        Me.Controls.Add(Me.cmdDeleteAll)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.cmdAdd)
        Me.Controls.Add(Me.cmdUpdate)
        Me.Controls.Add(Me.cmdDelete)
        Me.Controls.Add(Me.lvCodes)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSIPIntercomFwd"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "SIP Call Forward"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtDest As System.Windows.Forms.TextBox
    Friend WithEvents txtDialCode As System.Windows.Forms.TextBox
    Friend WithEvents lblDest As System.Windows.Forms.Label
    Friend WithEvents lblDialCode As System.Windows.Forms.Label
    Friend WithEvents cmdDeleteAll As System.Windows.Forms.Button
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents cmdAdd As System.Windows.Forms.Button
    Friend WithEvents cmdUpdate As System.Windows.Forms.Button
    Friend WithEvents cmdDelete As System.Windows.Forms.Button
    Friend WithEvents lvCodes As System.Windows.Forms.ListView
    Friend WithEvents chDialCode As System.Windows.Forms.ColumnHeader
    Friend WithEvents chDest As System.Windows.Forms.ColumnHeader
End Class
