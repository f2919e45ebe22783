<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDeviceCleanup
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
        Me.lvDevices = New System.Windows.Forms.ListView()
        Me.chDevice = New System.Windows.Forms.ColumnHeader()
        Me.chName = New System.Windows.Forms.ColumnHeader()
        Me.chType = New System.Windows.Forms.ColumnHeader()
        Me.lvDetails = New System.Windows.Forms.ListView()
        Me.chItem = New System.Windows.Forms.ColumnHeader()
        Me.chDialcode = New System.Windows.Forms.ColumnHeader()
        Me.chDesc = New System.Windows.Forms.ColumnHeader()
        Me.lblDetails = New System.Windows.Forms.Label()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.cmdAll = New System.Windows.Forms.Button()
        Me.cmdNone = New System.Windows.Forms.Button()
        Me.cmdDelete = New System.Windows.Forms.Button()
        Me.lblMsg = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'lvDevices
        '
        Me.lvDevices.CheckBoxes = True
        Me.lvDevices.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chDevice, Me.chName, Me.chType})
        Me.lvDevices.FullRowSelect = True
        Me.lvDevices.HideSelection = False
        Me.lvDevices.Location = New System.Drawing.Point(19, 131)
        Me.lvDevices.MultiSelect = False
        Me.lvDevices.Name = "lvDevices"
        Me.lvDevices.Size = New System.Drawing.Size(500, 154)
        Me.lvDevices.TabIndex = 0
        Me.lvDevices.UseCompatibleStateImageBehavior = False
        Me.lvDevices.View = System.Windows.Forms.View.Details
        '
        'chDevice
        '
        Me.chDevice.Text = "Device"
        Me.chDevice.Width = 155
        '
        'chName
        '
        Me.chName.Text = "Name"
        Me.chName.Width = 177
        '
        'chType
        '
        Me.chType.Text = "Type"
        Me.chType.Width = 164
        '
        'lvDetails
        '
        Me.lvDetails.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chItem, Me.chDialcode, Me.chDesc})
        Me.lvDetails.FullRowSelect = True
        Me.lvDetails.Location = New System.Drawing.Point(19, 319)
        Me.lvDetails.MultiSelect = False
        Me.lvDetails.Name = "lvDetails"
        Me.lvDetails.Size = New System.Drawing.Size(500, 154)
        Me.lvDetails.TabIndex = 1
        Me.lvDetails.UseCompatibleStateImageBehavior = False
        Me.lvDetails.View = System.Windows.Forms.View.Details
        '
        'chItem
        '
        Me.chItem.Text = "Item"
        Me.chItem.Width = 128
        '
        'chDialcode
        '
        Me.chDialcode.Text = "Code"
        Me.chDialcode.Width = 152
        '
        'chDesc
        '
        Me.chDesc.Text = "Description"
        Me.chDesc.Width = 216
        '
        'lblDetails
        '
        Me.lblDetails.AutoSize = True
        Me.lblDetails.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDetails.Location = New System.Drawing.Point(19, 297)
        Me.lblDetails.Name = "lblDetails"
        Me.lblDetails.Size = New System.Drawing.Size(90, 13)
        Me.lblDetails.TabIndex = 2
        Me.lblDetails.Text = "Device Details:"
        '
        'cmdClose
        '
        Me.cmdClose.Location = New System.Drawing.Point(232, 489)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(75, 23)
        Me.cmdClose.TabIndex = 4
        Me.cmdClose.Text = "&Close"
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'cmdAll
        '
        Me.cmdAll.Location = New System.Drawing.Point(282, 99)
        Me.cmdAll.Name = "cmdAll"
        Me.cmdAll.Size = New System.Drawing.Size(75, 23)
        Me.cmdAll.TabIndex = 5
        Me.cmdAll.Text = "&All"
        Me.cmdAll.UseVisualStyleBackColor = True
        '
        'cmdNone
        '
        Me.cmdNone.Location = New System.Drawing.Point(363, 99)
        Me.cmdNone.Name = "cmdNone"
        Me.cmdNone.Size = New System.Drawing.Size(75, 23)
        Me.cmdNone.TabIndex = 6
        Me.cmdNone.Text = "&None"
        Me.cmdNone.UseVisualStyleBackColor = True
        '
        'cmdDelete
        '
        Me.cmdDelete.Location = New System.Drawing.Point(444, 99)
        Me.cmdDelete.Name = "cmdDelete"
        Me.cmdDelete.Size = New System.Drawing.Size(75, 23)
        Me.cmdDelete.TabIndex = 7
        Me.cmdDelete.Text = "&Delete"
        Me.cmdDelete.UseVisualStyleBackColor = True
        '
        'lblMsg
        '
        Me.lblMsg.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblMsg.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMsg.Location = New System.Drawing.Point(19, 18)
        Me.lblMsg.Name = "lblMsg"
        Me.lblMsg.Size = New System.Drawing.Size(500, 68)
        Me.lblMsg.TabIndex = 8
        Me.lblMsg.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'frmDeviceCleanup
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(539, 528)
        Me.Controls.Add(Me.lblMsg)
        Me.Controls.Add(Me.cmdDelete)
        Me.Controls.Add(Me.cmdNone)
        Me.Controls.Add(Me.cmdAll)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.lblDetails)
        Me.Controls.Add(Me.lvDetails)
        Me.Controls.Add(Me.lvDevices)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmDeviceCleanup"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Device Cleanup"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lvDevices As System.Windows.Forms.ListView
    Friend WithEvents chDevice As System.Windows.Forms.ColumnHeader
    Friend WithEvents chType As System.Windows.Forms.ColumnHeader
    Friend WithEvents lvDetails As System.Windows.Forms.ListView
    Friend WithEvents chItem As System.Windows.Forms.ColumnHeader
    Friend WithEvents chDialcode As System.Windows.Forms.ColumnHeader
    Friend WithEvents chDesc As System.Windows.Forms.ColumnHeader
    Friend WithEvents lblDetails As System.Windows.Forms.Label
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents cmdAll As System.Windows.Forms.Button
    Friend WithEvents cmdNone As System.Windows.Forms.Button
    Friend WithEvents cmdDelete As System.Windows.Forms.Button
    Friend WithEvents lblMsg As System.Windows.Forms.Label
    Friend WithEvents chName As System.Windows.Forms.ColumnHeader
End Class
