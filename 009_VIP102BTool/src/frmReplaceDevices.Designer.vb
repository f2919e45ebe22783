<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmReplaceDevices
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
        Me.lvAvail = New System.Windows.Forms.ListView()
        Me.chAvaName = CType(New System.Windows.Forms.ColumnHeader(),System.Windows.Forms.ColumnHeader)
        Me.chAvaMac = CType(New System.Windows.Forms.ColumnHeader(),System.Windows.Forms.ColumnHeader)
        Me.chAvaType = CType(New System.Windows.Forms.ColumnHeader(),System.Windows.Forms.ColumnHeader)
        Me.chAvaChannels = CType(New System.Windows.Forms.ColumnHeader(),System.Windows.Forms.ColumnHeader)
        Me.chAvaVersion = CType(New System.Windows.Forms.ColumnHeader(),System.Windows.Forms.ColumnHeader)
        Me.chAvaNewMac = CType(New System.Windows.Forms.ColumnHeader(),System.Windows.Forms.ColumnHeader)
        Me.chAvaStatus = CType(New System.Windows.Forms.ColumnHeader(),System.Windows.Forms.ColumnHeader)
        Me.lblAvail = New System.Windows.Forms.Label()
        Me.lvReplace = New System.Windows.Forms.ListView()
        Me.chRepName = CType(New System.Windows.Forms.ColumnHeader(),System.Windows.Forms.ColumnHeader)
        Me.chRepMac = CType(New System.Windows.Forms.ColumnHeader(),System.Windows.Forms.ColumnHeader)
        Me.chRepAddress = CType(New System.Windows.Forms.ColumnHeader(),System.Windows.Forms.ColumnHeader)
        Me.chRepType = CType(New System.Windows.Forms.ColumnHeader(),System.Windows.Forms.ColumnHeader)
        Me.chRepChannels = CType(New System.Windows.Forms.ColumnHeader(),System.Windows.Forms.ColumnHeader)
        Me.chRepVersion = CType(New System.Windows.Forms.ColumnHeader(),System.Windows.Forms.ColumnHeader)
        Me.lblReplace = New System.Windows.Forms.Label()
        Me.cmdReplace = New System.Windows.Forms.Button()
        Me.cmdFind = New System.Windows.Forms.Button()
        Me.cmdContinue = New System.Windows.Forms.Button()
        Me.cmdStopReplace = New System.Windows.Forms.Button()
        Me.chkDataOnly = New System.Windows.Forms.CheckBox()
        Me.cmdClear = New System.Windows.Forms.Button()
        Me.cmdClearAll = New System.Windows.Forms.Button()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.StatusLabelMsg = New System.Windows.Forms.ToolStripStatusLabel()
        Me.pb1 = New System.Windows.Forms.ToolStripProgressBar()
        Me.chkUpdateAll = New System.Windows.Forms.CheckBox()
        Me.StepList1 = New StepListControl.StepList()
        Me.cmdStopFind = New System.Windows.Forms.Button()
        Me.StatusStrip1.SuspendLayout
        Me.SuspendLayout
        '
        'lvAvail
        '
        Me.lvAvail.AllowDrop = true
        Me.lvAvail.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chAvaName, Me.chAvaMac, Me.chAvaType, Me.chAvaChannels, Me.chAvaVersion, Me.chAvaNewMac, Me.chAvaStatus})
        Me.lvAvail.FullRowSelect = true
        Me.lvAvail.HideSelection = false
        Me.lvAvail.Location = New System.Drawing.Point(12, 41)
        Me.lvAvail.Name = "lvAvail"
        Me.lvAvail.Size = New System.Drawing.Size(770, 200)
        Me.lvAvail.TabIndex = 0
        Me.lvAvail.UseCompatibleStateImageBehavior = false
        Me.lvAvail.View = System.Windows.Forms.View.Details
        '
        'chAvaName
        '
        Me.chAvaName.Text = "Name"
        Me.chAvaName.Width = 130
        '
        'chAvaMac
        '
        Me.chAvaMac.Text = "MAC Address"
        Me.chAvaMac.Width = 115
        '
        'chAvaType
        '
        Me.chAvaType.Text = "Type"
        Me.chAvaType.Width = 130
        '
        'chAvaChannels
        '
        Me.chAvaChannels.Text = "Channels"
        '
        'chAvaVersion
        '
        Me.chAvaVersion.Text = "Version"
        Me.chAvaVersion.Width = 65
        '
        'chAvaNewMac
        '
        Me.chAvaNewMac.Text = "Replace With"
        Me.chAvaNewMac.Width = 121
        '
        'chAvaStatus
        '
        Me.chAvaStatus.Text = "Status"
        Me.chAvaStatus.Width = 145
        '
        'lblAvail
        '
        Me.lblAvail.AutoSize = true
        Me.lblAvail.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.lblAvail.Location = New System.Drawing.Point(12, 18)
        Me.lblAvail.Name = "lblAvail"
        Me.lblAvail.Size = New System.Drawing.Size(150, 13)
        Me.lblAvail.TabIndex = 11
        Me.lblAvail.Text = "Available Loaded Devices"
        '
        'lvReplace
        '
        Me.lvReplace.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chRepName, Me.chRepMac, Me.chRepAddress, Me.chRepType, Me.chRepChannels, Me.chRepVersion})
        Me.lvReplace.FullRowSelect = true
        Me.lvReplace.Location = New System.Drawing.Point(12, 272)
        Me.lvReplace.MultiSelect = false
        Me.lvReplace.Name = "lvReplace"
        Me.lvReplace.Size = New System.Drawing.Size(770, 200)
        Me.lvReplace.TabIndex = 3
        Me.lvReplace.UseCompatibleStateImageBehavior = false
        Me.lvReplace.View = System.Windows.Forms.View.Details
        '
        'chRepName
        '
        Me.chRepName.Text = "Name"
        Me.chRepName.Width = 168
        '
        'chRepMac
        '
        Me.chRepMac.Text = "MAC Address"
        Me.chRepMac.Width = 115
        '
        'chRepAddress
        '
        Me.chRepAddress.Text = "IP Address"
        Me.chRepAddress.Width = 102
        '
        'chRepType
        '
        Me.chRepType.Text = "Type"
        Me.chRepType.Width = 143
        '
        'chRepChannels
        '
        Me.chRepChannels.Text = "Channels"
        '
        'chRepVersion
        '
        Me.chRepVersion.Text = "Version"
        Me.chRepVersion.Width = 110
        '
        'lblReplace
        '
        Me.lblReplace.AutoSize = true
        Me.lblReplace.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.lblReplace.Location = New System.Drawing.Point(12, 249)
        Me.lblReplace.Name = "lblReplace"
        Me.lblReplace.Size = New System.Drawing.Size(490, 13)
        Me.lblReplace.TabIndex = 12
        Me.lblReplace.Text = "Replacement Devices - ( Drag desired replacements to compatible available devices" & _ 
            " )"
        '
        'cmdReplace
        '
        Me.cmdReplace.Location = New System.Drawing.Point(584, 489)
        Me.cmdReplace.Name = "cmdReplace"
        Me.cmdReplace.Size = New System.Drawing.Size(96, 23)
        Me.cmdReplace.TabIndex = 8
        Me.cmdReplace.Text = "&Replace"
        Me.cmdReplace.UseVisualStyleBackColor = true
        '
        'cmdFind
        '
        Me.cmdFind.Location = New System.Drawing.Point(482, 489)
        Me.cmdFind.Name = "cmdFind"
        Me.cmdFind.Size = New System.Drawing.Size(96, 23)
        Me.cmdFind.TabIndex = 6
        Me.cmdFind.Text = "&Find Devices"
        Me.cmdFind.UseVisualStyleBackColor = true
        '
        'cmdContinue
        '
        Me.cmdContinue.Location = New System.Drawing.Point(686, 489)
        Me.cmdContinue.Name = "cmdContinue"
        Me.cmdContinue.Size = New System.Drawing.Size(96, 23)
        Me.cmdContinue.TabIndex = 10
        Me.cmdContinue.Text = "&Continue"
        Me.cmdContinue.UseVisualStyleBackColor = true
        '
        'cmdStopReplace
        '
        Me.cmdStopReplace.Location = New System.Drawing.Point(584, 489)
        Me.cmdStopReplace.Name = "cmdStopReplace"
        Me.cmdStopReplace.Size = New System.Drawing.Size(96, 23)
        Me.cmdStopReplace.TabIndex = 9
        Me.cmdStopReplace.Text = "&Stop"
        Me.cmdStopReplace.UseVisualStyleBackColor = true
        '
        'chkDataOnly
        '
        Me.chkDataOnly.AutoSize = true
        Me.chkDataOnly.Location = New System.Drawing.Point(12, 478)
        Me.chkDataOnly.Name = "chkDataOnly"
        Me.chkDataOnly.Size = New System.Drawing.Size(313, 17)
        Me.chkDataOnly.TabIndex = 4
        Me.chkDataOnly.Text = "Replace local data only at this time instead of communicating"
        Me.chkDataOnly.UseVisualStyleBackColor = true
        '
        'cmdClear
        '
        Me.cmdClear.Location = New System.Drawing.Point(626, 10)
        Me.cmdClear.Name = "cmdClear"
        Me.cmdClear.Size = New System.Drawing.Size(75, 23)
        Me.cmdClear.TabIndex = 1
        Me.cmdClear.Text = "Cl&ear"
        Me.cmdClear.UseVisualStyleBackColor = true
        '
        'cmdClearAll
        '
        Me.cmdClearAll.Location = New System.Drawing.Point(707, 10)
        Me.cmdClearAll.Name = "cmdClearAll"
        Me.cmdClearAll.Size = New System.Drawing.Size(75, 23)
        Me.cmdClearAll.TabIndex = 2
        Me.cmdClearAll.Text = "Clear &All"
        Me.cmdClearAll.UseVisualStyleBackColor = true
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StatusLabelMsg, Me.pb1})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 530)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(794, 22)
        Me.StatusStrip1.SizingGrip = false
        Me.StatusStrip1.TabIndex = 13
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'StatusLabelMsg
        '
        Me.StatusLabelMsg.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.StatusLabelMsg.Name = "StatusLabelMsg"
        Me.StatusLabelMsg.Size = New System.Drawing.Size(677, 17)
        Me.StatusLabelMsg.Spring = true
        Me.StatusLabelMsg.Text = "Status"
        Me.StatusLabelMsg.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'pb1
        '
        Me.pb1.Name = "pb1"
        Me.pb1.Size = New System.Drawing.Size(100, 16)
        '
        'chkUpdateAll
        '
        Me.chkUpdateAll.AutoSize = true
        Me.chkUpdateAll.Location = New System.Drawing.Point(12, 504)
        Me.chkUpdateAll.Name = "chkUpdateAll"
        Me.chkUpdateAll.Size = New System.Drawing.Size(331, 17)
        Me.chkUpdateAll.TabIndex = 5
        Me.chkUpdateAll.Text = "Update and Reset all other changed devices during replacement"
        Me.chkUpdateAll.UseVisualStyleBackColor = true
        '
        'StepList1
        '
        Me.StepList1.ListDisabled = false
        Me.StepList1.Location = New System.Drawing.Point(221, 7)
        Me.StepList1.Name = "StepList1"
        Me.StepList1.Size = New System.Drawing.Size(386, 28)
        Me.StepList1.TabIndex = 14
        '
        'cmdStopFind
        '
        Me.cmdStopFind.Location = New System.Drawing.Point(482, 489)
        Me.cmdStopFind.Name = "cmdStopFind"
        Me.cmdStopFind.Size = New System.Drawing.Size(96, 23)
        Me.cmdStopFind.TabIndex = 7
        Me.cmdStopFind.Text = "Stop"
        Me.cmdStopFind.UseVisualStyleBackColor = true
        '
        'frmReplaceDevices
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6!, 13!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(794, 552)
        Me.Controls.Add(Me.StepList1)
        Me.Controls.Add(Me.chkUpdateAll)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.cmdClearAll)
        Me.Controls.Add(Me.cmdClear)
        Me.Controls.Add(Me.chkDataOnly)
        Me.Controls.Add(Me.cmdContinue)
        Me.Controls.Add(Me.cmdFind)
        Me.Controls.Add(Me.lblReplace)
        Me.Controls.Add(Me.lvReplace)
        Me.Controls.Add(Me.lblAvail)
        Me.Controls.Add(Me.cmdReplace)
        Me.Controls.Add(Me.cmdStopReplace)
        Me.Controls.Add(Me.lvAvail)
        Me.Controls.Add(Me.cmdStopFind)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = false
        Me.MinimizeBox = false
        Me.Name = "frmReplaceDevices"
        Me.ShowInTaskbar = false
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Replace Devices"
        Me.StatusStrip1.ResumeLayout(false)
        Me.StatusStrip1.PerformLayout
        Me.ResumeLayout(false)
        Me.PerformLayout

End Sub
    Friend WithEvents lvAvail As System.Windows.Forms.ListView
    Friend WithEvents chAvaName As System.Windows.Forms.ColumnHeader
    Friend WithEvents chAvaMac As System.Windows.Forms.ColumnHeader
    Friend WithEvents chAvaType As System.Windows.Forms.ColumnHeader
    Friend WithEvents chAvaChannels As System.Windows.Forms.ColumnHeader
    Friend WithEvents chAvaVersion As System.Windows.Forms.ColumnHeader
    Friend WithEvents chAvaStatus As System.Windows.Forms.ColumnHeader
    Friend WithEvents chAvaNewMac As System.Windows.Forms.ColumnHeader
    Friend WithEvents lblAvail As System.Windows.Forms.Label
    Friend WithEvents lvReplace As System.Windows.Forms.ListView
    Friend WithEvents chRepName As System.Windows.Forms.ColumnHeader
    Friend WithEvents chRepMac As System.Windows.Forms.ColumnHeader
    Friend WithEvents chRepType As System.Windows.Forms.ColumnHeader
    Friend WithEvents chRepChannels As System.Windows.Forms.ColumnHeader
    Friend WithEvents chRepVersion As System.Windows.Forms.ColumnHeader
    Friend WithEvents lblReplace As System.Windows.Forms.Label
    Friend WithEvents cmdReplace As System.Windows.Forms.Button
    Friend WithEvents cmdFind As System.Windows.Forms.Button
    Friend WithEvents cmdContinue As System.Windows.Forms.Button
    Friend WithEvents cmdStopReplace As System.Windows.Forms.Button
    Friend WithEvents chkDataOnly As System.Windows.Forms.CheckBox
    Friend WithEvents cmdClear As System.Windows.Forms.Button
    Friend WithEvents cmdClearAll As System.Windows.Forms.Button
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents StatusLabelMsg As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents pb1 As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents chRepAddress As System.Windows.Forms.ColumnHeader
    Friend WithEvents chkUpdateAll As System.Windows.Forms.CheckBox
    Friend WithEvents StepList1 As StepListControl.StepList
    Friend WithEvents cmdStopFind As System.Windows.Forms.Button
End Class
