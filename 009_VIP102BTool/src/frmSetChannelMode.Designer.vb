<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSetChannelMode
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
        Me.components = New System.ComponentModel.Container()
        Me.lv1 = New System.Windows.Forms.ListView()
        Me.chDevice = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.chChannel = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.chCode = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.chType = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.chMode = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.cmdSelectTB = New System.Windows.Forms.Button()
        Me.cmdSelectOW = New System.Windows.Forms.Button()
        Me.cmdNone = New System.Windows.Forms.Button()
        Me.cmdTalkback = New System.Windows.Forms.Button()
        Me.cmdOneWay = New System.Windows.Forms.Button()
        Me.gbSelect = New System.Windows.Forms.GroupBox()
        Me.gbMode = New System.Windows.Forms.GroupBox()
        Me.cmdStop = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.sb1 = New System.Windows.Forms.StatusStrip()
        Me.StatusLabelMsg = New System.Windows.Forms.ToolStripStatusLabel()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.gbSelect.SuspendLayout()
        Me.gbMode.SuspendLayout()
        Me.sb1.SuspendLayout()
        Me.SuspendLayout()
        '
        'lv1
        '
        Me.lv1.CheckBoxes = True
        Me.lv1.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chDevice, Me.chChannel, Me.chCode, Me.chType, Me.chMode})
        Me.lv1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lv1.FullRowSelect = True
        Me.lv1.HideSelection = False
        Me.lv1.Location = New System.Drawing.Point(14, 94)
        Me.lv1.Name = "lv1"
        Me.lv1.Size = New System.Drawing.Size(642, 332)
        Me.lv1.TabIndex = 0
        Me.lv1.UseCompatibleStateImageBehavior = False
        Me.lv1.View = System.Windows.Forms.View.Details
        '
        'chDevice
        '
        Me.chDevice.Text = "Device"
        Me.chDevice.Width = 159
        '
        'chChannel
        '
        Me.chChannel.Text = "Channel"
        Me.chChannel.Width = 64
        '
        'chCode
        '
        Me.chCode.Text = "Dial Code"
        Me.chCode.Width = 97
        '
        'chType
        '
        Me.chType.Text = "Device Type"
        Me.chType.Width = 148
        '
        'chMode
        '
        Me.chMode.Text = "Mode"
        Me.chMode.Width = 170
        '
        'cmdSelectTB
        '
        Me.cmdSelectTB.Location = New System.Drawing.Point(15, 26)
        Me.cmdSelectTB.Name = "cmdSelectTB"
        Me.cmdSelectTB.Size = New System.Drawing.Size(81, 26)
        Me.cmdSelectTB.TabIndex = 0
        Me.cmdSelectTB.Text = "Talkback"
        '
        'cmdSelectOW
        '
        Me.cmdSelectOW.Location = New System.Drawing.Point(102, 26)
        Me.cmdSelectOW.Name = "cmdSelectOW"
        Me.cmdSelectOW.Size = New System.Drawing.Size(81, 26)
        Me.cmdSelectOW.TabIndex = 1
        Me.cmdSelectOW.Text = "One-Way"
        '
        'cmdNone
        '
        Me.cmdNone.Location = New System.Drawing.Point(191, 26)
        Me.cmdNone.Name = "cmdNone"
        Me.cmdNone.Size = New System.Drawing.Size(81, 26)
        Me.cmdNone.TabIndex = 2
        Me.cmdNone.Text = "None"
        '
        'cmdTalkback
        '
        Me.cmdTalkback.Location = New System.Drawing.Point(15, 26)
        Me.cmdTalkback.Name = "cmdTalkback"
        Me.cmdTalkback.Size = New System.Drawing.Size(133, 26)
        Me.cmdTalkback.TabIndex = 0
        Me.cmdTalkback.Text = "To Talkback"
        '
        'cmdOneWay
        '
        Me.cmdOneWay.Location = New System.Drawing.Point(154, 26)
        Me.cmdOneWay.Name = "cmdOneWay"
        Me.cmdOneWay.Size = New System.Drawing.Size(133, 26)
        Me.cmdOneWay.TabIndex = 1
        Me.cmdOneWay.Text = "To One-Way"
        '
        'gbSelect
        '
        Me.gbSelect.Controls.Add(Me.cmdSelectTB)
        Me.gbSelect.Controls.Add(Me.cmdSelectOW)
        Me.gbSelect.Controls.Add(Me.cmdNone)
        Me.gbSelect.Location = New System.Drawing.Point(14, 12)
        Me.gbSelect.Name = "gbSelect"
        Me.gbSelect.Size = New System.Drawing.Size(286, 65)
        Me.gbSelect.TabIndex = 1
        Me.gbSelect.TabStop = False
        Me.gbSelect.Text = "Select Channels"
        '
        'gbMode
        '
        Me.gbMode.Controls.Add(Me.cmdStop)
        Me.gbMode.Controls.Add(Me.cmdOneWay)
        Me.gbMode.Controls.Add(Me.cmdTalkback)
        Me.gbMode.Location = New System.Drawing.Point(313, 12)
        Me.gbMode.Name = "gbMode"
        Me.gbMode.Size = New System.Drawing.Size(343, 65)
        Me.gbMode.TabIndex = 2
        Me.gbMode.TabStop = False
        Me.gbMode.Text = "Change Selected Channels"
        '
        'cmdStop
        '
        Me.cmdStop.Enabled = False
        Me.cmdStop.Image = My.Resources.Resources.CancelSmall
        Me.cmdStop.Location = New System.Drawing.Point(293, 26)
        Me.cmdStop.Name = "cmdStop"
        Me.cmdStop.Size = New System.Drawing.Size(34, 26)
        Me.cmdStop.TabIndex = 2
        Me.ToolTip1.SetToolTip(Me.cmdStop, "Stop")
        '
        'sb1
        '
        Me.sb1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StatusLabelMsg})
        Me.sb1.Location = New System.Drawing.Point(0, 465)
        Me.sb1.Name = "sb1"
        Me.sb1.Size = New System.Drawing.Size(670, 22)
        Me.sb1.SizingGrip = False
        Me.sb1.TabIndex = 4
        '
        'StatusLabelMsg
        '
        Me.StatusLabelMsg.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StatusLabelMsg.Name = "StatusLabelMsg"
        Me.StatusLabelMsg.Size = New System.Drawing.Size(0, 17)
        '
        'cmdClose
        '
        Me.cmdClose.Location = New System.Drawing.Point(298, 434)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(75, 23)
        Me.cmdClose.TabIndex = 3
        Me.cmdClose.Text = "Close"
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'frmSetChannelMode
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(670, 487)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.sb1)
        Me.Controls.Add(Me.gbSelect)
        Me.Controls.Add(Me.lv1)
        Me.Controls.Add(Me.gbMode)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSetChannelMode"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Set Channel Mode"
        Me.gbSelect.ResumeLayout(False)
        Me.gbMode.ResumeLayout(False)
        Me.sb1.ResumeLayout(False)
        Me.sb1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lv1 As System.Windows.Forms.ListView
    Friend WithEvents cmdSelectTB As System.Windows.Forms.Button
    Friend WithEvents cmdSelectOW As System.Windows.Forms.Button
    Friend WithEvents cmdNone As System.Windows.Forms.Button
    Friend WithEvents cmdTalkback As System.Windows.Forms.Button
    Friend WithEvents cmdOneWay As System.Windows.Forms.Button
    Friend WithEvents gbSelect As System.Windows.Forms.GroupBox
    Friend WithEvents gbMode As System.Windows.Forms.GroupBox
    Friend WithEvents cmdStop As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents chDevice As System.Windows.Forms.ColumnHeader
    Friend WithEvents chChannel As System.Windows.Forms.ColumnHeader
    Friend WithEvents chType As System.Windows.Forms.ColumnHeader
    Friend WithEvents chMode As System.Windows.Forms.ColumnHeader
    Friend WithEvents chCode As System.Windows.Forms.ColumnHeader
    Friend WithEvents sb1 As System.Windows.Forms.StatusStrip
    Friend WithEvents StatusLabelMsg As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents cmdClose As System.Windows.Forms.Button
End Class
