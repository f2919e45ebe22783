<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSyslogHistory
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
        Me.gbControls = New System.Windows.Forms.GroupBox
        Me.lblAddr = New System.Windows.Forms.Label
        Me.cmdSendProg = New System.Windows.Forms.Button
        Me.cmdClear = New System.Windows.Forms.Button
        Me.txtAddr = New System.Windows.Forms.TextBox
        Me.cmdSendAddr = New System.Windows.Forms.Button
        Me.cmdViewer = New System.Windows.Forms.Button
        Me.cmdClose = New System.Windows.Forms.Button
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip
        Me.StatusLabelMsg = New System.Windows.Forms.ToolStripStatusLabel
        Me.gbControls.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbControls
        '
        Me.gbControls.Controls.Add(Me.lblAddr)
        Me.gbControls.Controls.Add(Me.cmdSendProg)
        Me.gbControls.Controls.Add(Me.cmdClear)
        Me.gbControls.Controls.Add(Me.txtAddr)
        Me.gbControls.Controls.Add(Me.cmdSendAddr)
        Me.gbControls.Location = New System.Drawing.Point(15, 12)
        Me.gbControls.Name = "gbControls"
        Me.gbControls.Size = New System.Drawing.Size(376, 226)
        Me.gbControls.TabIndex = 0
        Me.gbControls.TabStop = False
        '
        'lblAddr
        '
        Me.lblAddr.Location = New System.Drawing.Point(21, 124)
        Me.lblAddr.Name = "lblAddr"
        Me.lblAddr.Size = New System.Drawing.Size(83, 20)
        Me.lblAddr.TabIndex = 4
        Me.lblAddr.Text = "IP Address:"
        Me.lblAddr.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmdSendProg
        '
        Me.cmdSendProg.Location = New System.Drawing.Point(21, 19)
        Me.cmdSendProg.Name = "cmdSendProg"
        Me.cmdSendProg.Size = New System.Drawing.Size(334, 25)
        Me.cmdSendProg.TabIndex = 0
        Me.cmdSendProg.Text = "Send History to Programmed Address"
        '
        'cmdClear
        '
        Me.cmdClear.Location = New System.Drawing.Point(21, 185)
        Me.cmdClear.Name = "cmdClear"
        Me.cmdClear.Size = New System.Drawing.Size(334, 25)
        Me.cmdClear.TabIndex = 3
        Me.cmdClear.Text = "Clear History"
        '
        'txtAddr
        '
        Me.txtAddr.Location = New System.Drawing.Point(110, 124)
        Me.txtAddr.Name = "txtAddr"
        Me.txtAddr.Size = New System.Drawing.Size(245, 20)
        Me.txtAddr.TabIndex = 2
        '
        'cmdSendAddr
        '
        Me.cmdSendAddr.Location = New System.Drawing.Point(21, 92)
        Me.cmdSendAddr.Name = "cmdSendAddr"
        Me.cmdSendAddr.Size = New System.Drawing.Size(334, 25)
        Me.cmdSendAddr.TabIndex = 1
        Me.cmdSendAddr.Text = "Send History to Specific Address"
        '
        'cmdViewer
        '
        Me.cmdViewer.Location = New System.Drawing.Point(15, 256)
        Me.cmdViewer.Name = "cmdViewer"
        Me.cmdViewer.Size = New System.Drawing.Size(111, 25)
        Me.cmdViewer.TabIndex = 1
        Me.cmdViewer.Text = "Launch Viewer"
        '
        'cmdClose
        '
        Me.cmdClose.Location = New System.Drawing.Point(280, 256)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(111, 25)
        Me.cmdClose.TabIndex = 2
        Me.cmdClose.Text = "Close"
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StatusLabelMsg})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 293)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(406, 22)
        Me.StatusStrip1.SizingGrip = False
        Me.StatusStrip1.TabIndex = 3
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'StatusLabelMsg
        '
        Me.StatusLabelMsg.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StatusLabelMsg.Name = "StatusLabelMsg"
        Me.StatusLabelMsg.Size = New System.Drawing.Size(391, 17)
        Me.StatusLabelMsg.Spring = True
        Me.StatusLabelMsg.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'frmSyslogHistory
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(406, 315)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.cmdViewer)
        Me.Controls.Add(Me.gbControls)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSyslogHistory"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Syslog History"
        Me.gbControls.ResumeLayout(False)
        Me.gbControls.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents gbControls As System.Windows.Forms.GroupBox
    Friend WithEvents txtAddr As System.Windows.Forms.TextBox
    Friend WithEvents cmdViewer As System.Windows.Forms.Button
    Friend WithEvents cmdSendAddr As System.Windows.Forms.Button
    Friend WithEvents cmdClear As System.Windows.Forms.Button
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents StatusLabelMsg As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents lblAddr As System.Windows.Forms.Label
    Friend WithEvents cmdSendProg As System.Windows.Forms.Button
End Class
