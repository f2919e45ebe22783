<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class StepList
  Inherits System.Windows.Forms.UserControl

  'UserControl overrides dispose to clean up the component list.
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
    Me.TLP1 = New System.Windows.Forms.TableLayoutPanel()
    Me.lblStepMsg = New System.Windows.Forms.Label()
    Me.lblStepNum = New System.Windows.Forms.Label()
    Me.TLP1.SuspendLayout()
    Me.SuspendLayout()
    '
    'TLP1
    '
    Me.TLP1.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.[Single]
    Me.TLP1.ColumnCount = 2
    Me.TLP1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
    Me.TLP1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
    Me.TLP1.Controls.Add(Me.lblStepMsg, 1, 0)
    Me.TLP1.Controls.Add(Me.lblStepNum, 0, 0)
    Me.TLP1.Dock = System.Windows.Forms.DockStyle.Fill
    Me.TLP1.Location = New System.Drawing.Point(0, 0)
    Me.TLP1.Name = "TLP1"
    Me.TLP1.RowCount = 1
    Me.TLP1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
    Me.TLP1.Size = New System.Drawing.Size(386, 34)
    Me.TLP1.TabIndex = 0
    '
    'lblStepMsg
    '
    Me.lblStepMsg.AutoSize = True
    Me.lblStepMsg.Dock = System.Windows.Forms.DockStyle.Fill
    Me.lblStepMsg.Location = New System.Drawing.Point(37, 1)
    Me.lblStepMsg.Name = "lblStepMsg"
    Me.lblStepMsg.Size = New System.Drawing.Size(345, 32)
    Me.lblStepMsg.TabIndex = 0
    Me.lblStepMsg.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
    '
    'lblStepNum
    '
    Me.lblStepNum.Dock = System.Windows.Forms.DockStyle.Fill
    Me.lblStepNum.Location = New System.Drawing.Point(4, 1)
    Me.lblStepNum.Name = "lblStepNum"
    Me.lblStepNum.Size = New System.Drawing.Size(26, 32)
    Me.lblStepNum.TabIndex = 1
    Me.lblStepNum.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
    '
    'StepList
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.Controls.Add(Me.TLP1)
    Me.Name = "StepList"
    Me.Size = New System.Drawing.Size(386, 34)
    Me.TLP1.ResumeLayout(False)
    Me.TLP1.PerformLayout()
    Me.ResumeLayout(False)

  End Sub

  Friend WithEvents TLP1 As System.Windows.Forms.TableLayoutPanel
  Friend WithEvents lblStepMsg As System.Windows.Forms.Label
  Friend WithEvents lblStepNum As System.Windows.Forms.Label

End Class
