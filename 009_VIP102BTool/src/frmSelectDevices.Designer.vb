<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSelectDevices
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
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.cmdNone = New System.Windows.Forms.Button
        Me.cmdAll = New System.Windows.Forms.Button
        Me.lv1 = New System.Windows.Forms.ListView
        Me.chName = New System.Windows.Forms.ColumnHeader
        Me.chMac = New System.Windows.Forms.ColumnHeader
        Me.chAddr = New System.Windows.Forms.ColumnHeader
        Me.chType = New System.Windows.Forms.ColumnHeader
        Me.cmdContinue = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'cmdCancel
        '
        Me.cmdCancel.Location = New System.Drawing.Point(533, 407)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 4
        Me.cmdCancel.Text = "&Cancel"
        '
        'cmdNone
        '
        Me.cmdNone.Location = New System.Drawing.Point(93, 407)
        Me.cmdNone.Name = "cmdNone"
        Me.cmdNone.Size = New System.Drawing.Size(75, 23)
        Me.cmdNone.TabIndex = 2
        Me.cmdNone.Text = "&None"
        '
        'cmdAll
        '
        Me.cmdAll.Location = New System.Drawing.Point(12, 407)
        Me.cmdAll.Name = "cmdAll"
        Me.cmdAll.Size = New System.Drawing.Size(75, 23)
        Me.cmdAll.TabIndex = 1
        Me.cmdAll.Text = "&All"
        '
        'lv1
        '
        Me.lv1.CheckBoxes = True
        Me.lv1.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chName, Me.chMac, Me.chAddr, Me.chType})
        Me.lv1.FullRowSelect = True
        Me.lv1.Location = New System.Drawing.Point(12, 12)
        Me.lv1.Name = "lv1"
        Me.lv1.Size = New System.Drawing.Size(596, 380)
        Me.lv1.TabIndex = 0
        Me.lv1.UseCompatibleStateImageBehavior = False
        Me.lv1.View = System.Windows.Forms.View.Details
        '
        'chName
        '
        Me.chName.Text = "Name"
        Me.chName.Width = 182
        '
        'chMac
        '
        Me.chMac.Text = "MAC Address"
        Me.chMac.Width = 134
        '
        'chAddr
        '
        Me.chAddr.Text = "IP Address"
        Me.chAddr.Width = 127
        '
        'chType
        '
        Me.chType.Text = "Type"
        Me.chType.Width = 149
        '
        'cmdContinue
        '
        Me.cmdContinue.Location = New System.Drawing.Point(452, 407)
        Me.cmdContinue.Name = "cmdContinue"
        Me.cmdContinue.Size = New System.Drawing.Size(75, 23)
        Me.cmdContinue.TabIndex = 3
        Me.cmdContinue.Text = "C&ontinue"
        '
        'frmSelectDevices
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(621, 442)
        Me.Controls.Add(Me.cmdContinue)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdNone)
        Me.Controls.Add(Me.cmdAll)
        Me.Controls.Add(Me.lv1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSelectDevices"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Select Devices"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdNone As System.Windows.Forms.Button
    Friend WithEvents cmdAll As System.Windows.Forms.Button
    Friend WithEvents lv1 As System.Windows.Forms.ListView
    Friend WithEvents chMac As System.Windows.Forms.ColumnHeader
    Friend WithEvents chName As System.Windows.Forms.ColumnHeader
    Friend WithEvents chType As System.Windows.Forms.ColumnHeader
    Friend WithEvents cmdContinue As System.Windows.Forms.Button
    Friend WithEvents chAddr As System.Windows.Forms.ColumnHeader
End Class
