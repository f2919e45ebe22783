<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTroubleshoot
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
        Me.PanelNavigate = New System.Windows.Forms.Panel()
        Me.cmdBack = New System.Windows.Forms.Button()
        Me.cmdScan = New System.Windows.Forms.Button()
        Me.cmdNext = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.lblHead = New System.Windows.Forms.Label()
        Me.rtb1 = New System.Windows.Forms.RichTextBox()
        Me.PanelLinks = New System.Windows.Forms.Panel()
        Me.PanelHead = New System.Windows.Forms.Panel()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.cmdStop = New System.Windows.Forms.ToolStripSplitButton()
        Me.StatusLabelMsg = New System.Windows.Forms.ToolStripStatusLabel()
        Me.PanelMain = New System.Windows.Forms.Panel()
        Me.PanelNavigate.SuspendLayout()
        Me.PanelHead.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.PanelMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelNavigate
        '
        Me.PanelNavigate.Controls.Add(Me.cmdBack)
        Me.PanelNavigate.Controls.Add(Me.cmdScan)
        Me.PanelNavigate.Controls.Add(Me.cmdNext)
        Me.PanelNavigate.Controls.Add(Me.cmdCancel)
        Me.PanelNavigate.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelNavigate.Location = New System.Drawing.Point(0, 364)
        Me.PanelNavigate.Name = "PanelNavigate"
        Me.PanelNavigate.Size = New System.Drawing.Size(631, 49)
        Me.PanelNavigate.TabIndex = 0
        '
        'cmdBack
        '
        Me.cmdBack.Location = New System.Drawing.Point(382, 14)
        Me.cmdBack.Name = "cmdBack"
        Me.cmdBack.Size = New System.Drawing.Size(75, 23)
        Me.cmdBack.TabIndex = 1
        Me.cmdBack.Text = "Back"
        '
        'cmdScan
        '
        Me.cmdScan.Location = New System.Drawing.Point(12, 14)
        Me.cmdScan.Name = "cmdScan"
        Me.cmdScan.Size = New System.Drawing.Size(100, 23)
        Me.cmdScan.TabIndex = 0
        Me.cmdScan.Text = "Scan Device"
        '
        'cmdNext
        '
        Me.cmdNext.Location = New System.Drawing.Point(463, 14)
        Me.cmdNext.Name = "cmdNext"
        Me.cmdNext.Size = New System.Drawing.Size(75, 23)
        Me.cmdNext.TabIndex = 2
        Me.cmdNext.Text = "Next"
        '
        'cmdCancel
        '
        Me.cmdCancel.Location = New System.Drawing.Point(544, 14)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 3
        Me.cmdCancel.Text = "Cancel"
        '
        'lblHead
        '
        Me.lblHead.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblHead.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHead.ForeColor = System.Drawing.Color.RoyalBlue
        Me.lblHead.Location = New System.Drawing.Point(0, 0)
        Me.lblHead.Name = "lblHead"
        Me.lblHead.Padding = New System.Windows.Forms.Padding(10, 0, 10, 0)
        Me.lblHead.Size = New System.Drawing.Size(631, 50)
        Me.lblHead.TabIndex = 0
        Me.lblHead.Text = "Troubleshooting Wizard"
        Me.lblHead.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'rtb1
        '
        Me.rtb1.BackColor = System.Drawing.SystemColors.Window
        Me.rtb1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.rtb1.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rtb1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.rtb1.Location = New System.Drawing.Point(37, 10)
        Me.rtb1.Name = "rtb1"
        Me.rtb1.ReadOnly = True
        Me.rtb1.Size = New System.Drawing.Size(556, 262)
        Me.rtb1.TabIndex = 0
        Me.rtb1.TabStop = False
        Me.rtb1.Text = ""
        '
        'PanelLinks
        '
        Me.PanelLinks.BackColor = System.Drawing.SystemColors.Window
        Me.PanelLinks.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelLinks.ForeColor = System.Drawing.SystemColors.WindowText
        Me.PanelLinks.Location = New System.Drawing.Point(0, 329)
        Me.PanelLinks.Name = "PanelLinks"
        Me.PanelLinks.Size = New System.Drawing.Size(631, 35)
        Me.PanelLinks.TabIndex = 1
        '
        'PanelHead
        '
        Me.PanelHead.BackColor = System.Drawing.Color.Gainsboro
        Me.PanelHead.Controls.Add(Me.lblHead)
        Me.PanelHead.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelHead.Location = New System.Drawing.Point(0, 0)
        Me.PanelHead.Name = "PanelHead"
        Me.PanelHead.Size = New System.Drawing.Size(631, 50)
        Me.PanelHead.TabIndex = 3
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmdStop, Me.StatusLabelMsg})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 413)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.ShowItemToolTips = True
        Me.StatusStrip1.Size = New System.Drawing.Size(631, 26)
        Me.StatusStrip1.SizingGrip = False
        Me.StatusStrip1.TabIndex = 4
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'cmdStop
        '
        Me.cmdStop.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdStop.DropDownButtonWidth = 0
        Me.cmdStop.Image = My.Resources.CancelSmall
        Me.cmdStop.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdStop.Name = "cmdStop"
        Me.cmdStop.Size = New System.Drawing.Size(21, 24)
        Me.cmdStop.ToolTipText = "Stop"
        Me.cmdStop.Visible = False
        '
        'StatusLabelMsg
        '
        Me.StatusLabelMsg.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StatusLabelMsg.Name = "StatusLabelMsg"
        Me.StatusLabelMsg.Padding = New System.Windows.Forms.Padding(4)
        Me.StatusLabelMsg.Size = New System.Drawing.Size(616, 21)
        Me.StatusLabelMsg.Spring = True
        Me.StatusLabelMsg.Text = "Ready"
        Me.StatusLabelMsg.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PanelMain
        '
        Me.PanelMain.BackColor = System.Drawing.SystemColors.Window
        Me.PanelMain.Controls.Add(Me.rtb1)
        Me.PanelMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelMain.ForeColor = System.Drawing.SystemColors.WindowText
        Me.PanelMain.Location = New System.Drawing.Point(0, 50)
        Me.PanelMain.Name = "PanelMain"
        Me.PanelMain.Size = New System.Drawing.Size(631, 279)
        Me.PanelMain.TabIndex = 2
        '
        'frmTroubleshoot
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(631, 439)
        Me.Controls.Add(Me.PanelMain)
        Me.Controls.Add(Me.PanelHead)
        Me.Controls.Add(Me.PanelLinks)
        Me.Controls.Add(Me.PanelNavigate)
        Me.Controls.Add(Me.StatusStrip1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmTroubleshoot"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Troubleshooting Wizard"
        Me.PanelNavigate.ResumeLayout(False)
        Me.PanelHead.ResumeLayout(False)
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.PanelMain.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents PanelNavigate As System.Windows.Forms.Panel
    Friend WithEvents cmdScan As System.Windows.Forms.Button
    Friend WithEvents cmdNext As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents lblHead As System.Windows.Forms.Label
    Friend WithEvents rtb1 As System.Windows.Forms.RichTextBox
    Friend WithEvents PanelLinks As System.Windows.Forms.Panel
    Friend WithEvents cmdBack As System.Windows.Forms.Button
    Friend WithEvents PanelHead As System.Windows.Forms.Panel
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents StatusLabelMsg As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents PanelMain As System.Windows.Forms.Panel
    Friend WithEvents cmdStop As System.Windows.Forms.ToolStripSplitButton
End Class
