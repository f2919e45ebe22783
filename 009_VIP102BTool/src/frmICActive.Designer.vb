<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmICActive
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
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.lblErrorMsg = New System.Windows.Forms.Label()
        Me.lblRegInt = New System.Windows.Forms.Label()
        Me.lblKeepAlive = New System.Windows.Forms.Label()
        Me.txtRegInt = New System.Windows.Forms.TextBox()
        Me.dg1 = New System.Windows.Forms.DataGridView()
        Me.txtKeepAlive = New System.Windows.Forms.TextBox()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.cmdSave = New System.Windows.Forms.Button()
        Me.colServer = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colPort = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colPrefix = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.GroupBox1.SuspendLayout()
        CType(Me.dg1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.lblErrorMsg)
        Me.GroupBox1.Controls.Add(Me.lblRegInt)
        Me.GroupBox1.Controls.Add(Me.lblKeepAlive)
        Me.GroupBox1.Controls.Add(Me.txtRegInt)
        Me.GroupBox1.Controls.Add(Me.dg1)
        Me.GroupBox1.Controls.Add(Me.txtKeepAlive)
        Me.GroupBox1.Location = New System.Drawing.Point(17, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(548, 408)
        Me.GroupBox1.TabIndex = 2
        Me.GroupBox1.TabStop = False
        '
        'lblErrorMsg
        '
        Me.lblErrorMsg.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblErrorMsg.Location = New System.Drawing.Point(335, 25)
        Me.lblErrorMsg.Name = "lblErrorMsg"
        Me.lblErrorMsg.Size = New System.Drawing.Size(169, 49)
        Me.lblErrorMsg.TabIndex = 5
        Me.lblErrorMsg.Text = "The active settings are not available at this time."
        Me.lblErrorMsg.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblErrorMsg.Visible = False
        '
        'lblRegInt
        '
        Me.lblRegInt.AutoSize = True
        Me.lblRegInt.Location = New System.Drawing.Point(15, 29)
        Me.lblRegInt.Name = "lblRegInt"
        Me.lblRegInt.Size = New System.Drawing.Size(135, 13)
        Me.lblRegInt.TabIndex = 3
        Me.lblRegInt.Text = "Registration Interval (secs):"
        '
        'lblKeepAlive
        '
        Me.lblKeepAlive.AutoSize = True
        Me.lblKeepAlive.Location = New System.Drawing.Point(15, 58)
        Me.lblKeepAlive.Name = "lblKeepAlive"
        Me.lblKeepAlive.Size = New System.Drawing.Size(132, 13)
        Me.lblKeepAlive.TabIndex = 4
        Me.lblKeepAlive.Text = "Capture Keep Alive (secs):"
        '
        'txtRegInt
        '
        Me.txtRegInt.Location = New System.Drawing.Point(185, 25)
        Me.txtRegInt.Name = "txtRegInt"
        Me.txtRegInt.ReadOnly = True
        Me.txtRegInt.Size = New System.Drawing.Size(111, 20)
        Me.txtRegInt.TabIndex = 0
        '
        'dg1
        '
        Me.dg1.AllowUserToAddRows = False
        Me.dg1.AllowUserToDeleteRows = False
        Me.dg1.AllowUserToResizeRows = False
        Me.dg1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dg1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dg1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colServer, Me.colPort, Me.colPrefix})
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dg1.DefaultCellStyle = DataGridViewCellStyle3
        Me.dg1.EnableHeadersVisualStyles = False
        Me.dg1.Location = New System.Drawing.Point(15, 87)
        Me.dg1.MultiSelect = False
        Me.dg1.Name = "dg1"
        Me.dg1.ReadOnly = True
        Me.dg1.RowHeadersVisible = False
        Me.dg1.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.dg1.Size = New System.Drawing.Size(518, 300)
        Me.dg1.TabIndex = 2
        '
        'txtKeepAlive
        '
        Me.txtKeepAlive.Location = New System.Drawing.Point(185, 54)
        Me.txtKeepAlive.Name = "txtKeepAlive"
        Me.txtKeepAlive.ReadOnly = True
        Me.txtKeepAlive.Size = New System.Drawing.Size(111, 20)
        Me.txtKeepAlive.TabIndex = 1
        '
        'cmdClose
        '
        Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdClose.Location = New System.Drawing.Point(490, 435)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(75, 23)
        Me.cmdClose.TabIndex = 0
        Me.cmdClose.Text = "&Close"
        '
        'cmdSave
        '
        Me.cmdSave.Enabled = False
        Me.cmdSave.Location = New System.Drawing.Point(17, 435)
        Me.cmdSave.Name = "cmdSave"
        Me.cmdSave.Size = New System.Drawing.Size(256, 23)
        Me.cmdSave.TabIndex = 1
        Me.cmdSave.Text = "&Save As Static Settings"
        '
        'colServer
        '
        Me.colServer.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colServer.HeaderText = "Server"
        Me.colServer.MaxInputLength = 255
        Me.colServer.Name = "colServer"
        Me.colServer.ReadOnly = True
        Me.colServer.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'colPort
        '
        Me.colPort.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colPort.FillWeight = 60.0!
        Me.colPort.HeaderText = "Port"
        Me.colPort.MaxInputLength = 5
        Me.colPort.Name = "colPort"
        Me.colPort.ReadOnly = True
        Me.colPort.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'colPrefix
        '
        Me.colPrefix.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colPrefix.FillWeight = 200.0!
        Me.colPrefix.HeaderText = "Prefix"
        Me.colPrefix.Name = "colPrefix"
        Me.colPrefix.ReadOnly = True
        Me.colPrefix.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'frmICActive
        '
        Me.AcceptButton = Me.cmdClose
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdClose
        Me.ClientSize = New System.Drawing.Size(583, 471)
        Me.Controls.Add(Me.cmdSave)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmICActive"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Active InformaCast Settings"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.dg1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents lblRegInt As System.Windows.Forms.Label
    Friend WithEvents lblKeepAlive As System.Windows.Forms.Label
    Friend WithEvents txtRegInt As System.Windows.Forms.TextBox
    Friend WithEvents dg1 As System.Windows.Forms.DataGridView
    Friend WithEvents txtKeepAlive As System.Windows.Forms.TextBox
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents cmdSave As System.Windows.Forms.Button
    Friend WithEvents lblErrorMsg As System.Windows.Forms.Label
    Friend WithEvents colServer As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colPort As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colPrefix As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
