<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
  Partial Class frmTimedBrightness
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
    Me.dg1 = New System.Windows.Forms.DataGridView()
    Me.cmdDefaults = New System.Windows.Forms.Button()
    Me.cmdCancel = New System.Windows.Forms.Button()
    Me.cmdOK = New System.Windows.Forms.Button()
    Me.cmdAllOff = New System.Windows.Forms.Button()
    Me.cmdAllMax = New System.Windows.Forms.Button()
    Me.PanelButtons = New System.Windows.Forms.Panel()
    Me.PanelMain = New System.Windows.Forms.Panel()
    CType(Me.dg1, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.PanelButtons.SuspendLayout()
    Me.PanelMain.SuspendLayout()
    Me.SuspendLayout()
    '
    'dg1
    '
    Me.dg1.AllowUserToAddRows = False
    Me.dg1.AllowUserToDeleteRows = False
    Me.dg1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
    Me.dg1.Dock = System.Windows.Forms.DockStyle.Fill
    Me.dg1.Location = New System.Drawing.Point(5, 5)
    Me.dg1.MultiSelect = False
    Me.dg1.Name = "dg1"
    Me.dg1.RowHeadersVisible = False
    Me.dg1.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
    Me.dg1.Size = New System.Drawing.Size(418, 554)
    Me.dg1.TabIndex = 0
    '
    'cmdDefaults
    '
    Me.cmdDefaults.Location = New System.Drawing.Point(5, 2)
    Me.cmdDefaults.Name = "cmdDefaults"
    Me.cmdDefaults.Size = New System.Drawing.Size(75, 23)
    Me.cmdDefaults.TabIndex = 0
    Me.cmdDefaults.Text = "Defaults"
    Me.cmdDefaults.UseVisualStyleBackColor = True
    '
    'cmdCancel
    '
    Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
    Me.cmdCancel.Location = New System.Drawing.Point(348, 2)
    Me.cmdCancel.Name = "cmdCancel"
    Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
    Me.cmdCancel.TabIndex = 4
    Me.cmdCancel.Text = "Cancel"
    '
    'cmdOK
    '
    Me.cmdOK.Location = New System.Drawing.Point(267, 2)
    Me.cmdOK.Name = "cmdOK"
    Me.cmdOK.Size = New System.Drawing.Size(75, 23)
    Me.cmdOK.TabIndex = 3
    Me.cmdOK.Text = "OK"
    '
    'cmdAllOff
    '
    Me.cmdAllOff.Location = New System.Drawing.Point(86, 2)
    Me.cmdAllOff.Name = "cmdAllOff"
    Me.cmdAllOff.Size = New System.Drawing.Size(75, 23)
    Me.cmdAllOff.TabIndex = 1
    Me.cmdAllOff.Text = "All Off"
    Me.cmdAllOff.UseVisualStyleBackColor = True
    '
    'cmdAllMax
    '
    Me.cmdAllMax.Location = New System.Drawing.Point(167, 2)
    Me.cmdAllMax.Name = "cmdAllMax"
    Me.cmdAllMax.Size = New System.Drawing.Size(75, 23)
    Me.cmdAllMax.TabIndex = 2
    Me.cmdAllMax.Text = "All Max"
    Me.cmdAllMax.UseVisualStyleBackColor = True
    '
    'PanelButtons
    '
    Me.PanelButtons.Controls.Add(Me.cmdCancel)
    Me.PanelButtons.Controls.Add(Me.cmdOK)
    Me.PanelButtons.Controls.Add(Me.cmdDefaults)
    Me.PanelButtons.Controls.Add(Me.cmdAllMax)
    Me.PanelButtons.Controls.Add(Me.cmdAllOff)
    Me.PanelButtons.Dock = System.Windows.Forms.DockStyle.Bottom
    Me.PanelButtons.Location = New System.Drawing.Point(0, 564)
    Me.PanelButtons.Name = "PanelButtons"
    Me.PanelButtons.Size = New System.Drawing.Size(428, 32)
    Me.PanelButtons.TabIndex = 1
    '
    'PanelMain
    '
    Me.PanelMain.Controls.Add(Me.dg1)
    Me.PanelMain.Dock = System.Windows.Forms.DockStyle.Fill
    Me.PanelMain.Location = New System.Drawing.Point(0, 0)
    Me.PanelMain.Name = "PanelMain"
    Me.PanelMain.Padding = New System.Windows.Forms.Padding(5)
    Me.PanelMain.Size = New System.Drawing.Size(428, 564)
    Me.PanelMain.TabIndex = 0
    '
    'frmTimedBrightness
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.CancelButton = Me.cmdCancel
    Me.ClientSize = New System.Drawing.Size(428, 596)
    Me.Controls.Add(Me.PanelMain)
    Me.Controls.Add(Me.PanelButtons)
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "frmTimedBrightness"
    Me.ShowInTaskbar = False
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
    Me.Text = "Timed Brightness"
    CType(Me.dg1, System.ComponentModel.ISupportInitialize).EndInit()
    Me.PanelButtons.ResumeLayout(False)
    Me.PanelMain.ResumeLayout(False)
    Me.ResumeLayout(False)

  End Sub
  Friend WithEvents dg1 As System.Windows.Forms.DataGridView
  Friend WithEvents cmdDefaults As System.Windows.Forms.Button
  Friend WithEvents cmdCancel As System.Windows.Forms.Button
  Friend WithEvents cmdOK As System.Windows.Forms.Button
  Friend WithEvents cmdAllOff As System.Windows.Forms.Button
  Friend WithEvents cmdAllMax As System.Windows.Forms.Button
  Friend WithEvents PanelButtons As System.Windows.Forms.Panel
  Friend WithEvents PanelMain As System.Windows.Forms.Panel
End Class
