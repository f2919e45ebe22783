<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmRouterMain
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmRouterMain))
        Me.lblView = New System.Windows.Forms.Label()
        Me.cmdWizard = New System.Windows.Forms.Button()
        Me.lvSrc = New System.Windows.Forms.ListView()
        Me.chSrcDesc = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.chSrcAddr = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.chSrcPort = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.lvDst = New System.Windows.Forms.ListView()
        Me.chDstDesc = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.chDstAddr = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.chDstPort = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.cmdAdd = New System.Windows.Forms.Button()
        Me.cmdEdit = New System.Windows.Forms.Button()
        Me.cmdDelete = New System.Windows.Forms.Button()
        Me.cmdDeleteAll = New System.Windows.Forms.Button()
        Me.gbSrc = New System.Windows.Forms.GroupBox()
        Me.cmdDeleteView = New System.Windows.Forms.Button()
        Me.pbWarning = New System.Windows.Forms.PictureBox()
        Me.gbDst = New System.Windows.Forms.GroupBox()
        Me.lblWarning = New System.Windows.Forms.Label()
        Me.pbLink = New System.Windows.Forms.PictureBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.PanelButtons = New System.Windows.Forms.Panel()
        Me.PanelView = New System.Windows.Forms.Panel()
        Me.rbUnicast = New System.Windows.Forms.RadioButton()
        Me.rbMulticast = New System.Windows.Forms.RadioButton()
        Me.gbSrc.SuspendLayout()
        CType(Me.pbWarning, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbDst.SuspendLayout()
        CType(Me.pbLink, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelButtons.SuspendLayout()
        Me.PanelView.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblView
        '
        Me.lblView.Location = New System.Drawing.Point(6, 8)
        Me.lblView.Name = "lblView"
        Me.lblView.Size = New System.Drawing.Size(42, 21)
        Me.lblView.TabIndex = 2
        Me.lblView.Text = "View:"
        Me.lblView.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmdWizard
        '
        Me.cmdWizard.Location = New System.Drawing.Point(8, 4)
        Me.cmdWizard.Name = "cmdWizard"
        Me.cmdWizard.Size = New System.Drawing.Size(230, 23)
        Me.cmdWizard.TabIndex = 0
        Me.cmdWizard.Text = "Configuration Wizard"
        '
        'lvSrc
        '
        Me.lvSrc.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chSrcDesc, Me.chSrcAddr, Me.chSrcPort})
        Me.lvSrc.FullRowSelect = True
        Me.lvSrc.HideSelection = False
        Me.lvSrc.Location = New System.Drawing.Point(15, 65)
        Me.lvSrc.MultiSelect = False
        Me.lvSrc.Name = "lvSrc"
        Me.lvSrc.Size = New System.Drawing.Size(436, 149)
        Me.lvSrc.TabIndex = 1
        Me.lvSrc.UseCompatibleStateImageBehavior = False
        Me.lvSrc.View = System.Windows.Forms.View.Details
        '
        'chSrcDesc
        '
        Me.chSrcDesc.Text = "Description"
        Me.chSrcDesc.Width = 178
        '
        'chSrcAddr
        '
        Me.chSrcAddr.Text = "Address"
        Me.chSrcAddr.Width = 150
        '
        'chSrcPort
        '
        Me.chSrcPort.Text = "Port"
        Me.chSrcPort.Width = 104
        '
        'lvDst
        '
        Me.lvDst.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chDstDesc, Me.chDstAddr, Me.chDstPort})
        Me.lvDst.FullRowSelect = True
        Me.lvDst.HideSelection = False
        Me.lvDst.Location = New System.Drawing.Point(15, 45)
        Me.lvDst.MultiSelect = False
        Me.lvDst.Name = "lvDst"
        Me.lvDst.Size = New System.Drawing.Size(436, 149)
        Me.lvDst.TabIndex = 0
        Me.lvDst.UseCompatibleStateImageBehavior = False
        Me.lvDst.View = System.Windows.Forms.View.Details
        '
        'chDstDesc
        '
        Me.chDstDesc.Text = "Description"
        Me.chDstDesc.Width = 178
        '
        'chDstAddr
        '
        Me.chDstAddr.Text = "Address"
        Me.chDstAddr.Width = 150
        '
        'chDstPort
        '
        Me.chDstPort.Text = "Port"
        Me.chDstPort.Width = 104
        '
        'cmdAdd
        '
        Me.cmdAdd.Location = New System.Drawing.Point(33, 27)
        Me.cmdAdd.Name = "cmdAdd"
        Me.cmdAdd.Size = New System.Drawing.Size(96, 23)
        Me.cmdAdd.TabIndex = 0
        Me.cmdAdd.Text = "Add"
        '
        'cmdEdit
        '
        Me.cmdEdit.Location = New System.Drawing.Point(135, 27)
        Me.cmdEdit.Name = "cmdEdit"
        Me.cmdEdit.Size = New System.Drawing.Size(96, 23)
        Me.cmdEdit.TabIndex = 2
        Me.cmdEdit.Text = "Edit"
        '
        'cmdDelete
        '
        Me.cmdDelete.Location = New System.Drawing.Point(236, 27)
        Me.cmdDelete.Name = "cmdDelete"
        Me.cmdDelete.Size = New System.Drawing.Size(96, 23)
        Me.cmdDelete.TabIndex = 3
        Me.cmdDelete.Text = "Delete"
        '
        'cmdDeleteAll
        '
        Me.cmdDeleteAll.Location = New System.Drawing.Point(245, 4)
        Me.cmdDeleteAll.Name = "cmdDeleteAll"
        Me.cmdDeleteAll.Size = New System.Drawing.Size(230, 23)
        Me.cmdDeleteAll.TabIndex = 1
        Me.cmdDeleteAll.Text = "Delete ALL Routes"
        '
        'gbSrc
        '
        Me.gbSrc.Controls.Add(Me.cmdDeleteView)
        Me.gbSrc.Controls.Add(Me.cmdDelete)
        Me.gbSrc.Controls.Add(Me.cmdEdit)
        Me.gbSrc.Controls.Add(Me.cmdAdd)
        Me.gbSrc.Controls.Add(Me.lvSrc)
        Me.gbSrc.Location = New System.Drawing.Point(16, 51)
        Me.gbSrc.Name = "gbSrc"
        Me.gbSrc.Size = New System.Drawing.Size(466, 234)
        Me.gbSrc.TabIndex = 1
        Me.gbSrc.TabStop = False
        Me.gbSrc.Text = "Source"
        '
        'cmdDeleteView
        '
        Me.cmdDeleteView.Location = New System.Drawing.Point(337, 27)
        Me.cmdDeleteView.Name = "cmdDeleteView"
        Me.cmdDeleteView.Size = New System.Drawing.Size(96, 23)
        Me.cmdDeleteView.TabIndex = 4
        Me.cmdDeleteView.Text = "Delete View"
        '
        'pbWarning
        '
        Me.pbWarning.Image = Global.VIP102BTool.My.Resources.Resources.ErrorInfoSmall
        Me.pbWarning.Location = New System.Drawing.Point(20, 22)
        Me.pbWarning.Name = "pbWarning"
        Me.pbWarning.Size = New System.Drawing.Size(16, 16)
        Me.pbWarning.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pbWarning.TabIndex = 59
        Me.pbWarning.TabStop = False
        Me.pbWarning.Visible = False
        '
        'gbDst
        '
        Me.gbDst.Controls.Add(Me.lblWarning)
        Me.gbDst.Controls.Add(Me.pbWarning)
        Me.gbDst.Controls.Add(Me.lvDst)
        Me.gbDst.Controls.Add(Me.pbLink)
        Me.gbDst.Location = New System.Drawing.Point(16, 296)
        Me.gbDst.Name = "gbDst"
        Me.gbDst.Size = New System.Drawing.Size(466, 213)
        Me.gbDst.TabIndex = 2
        Me.gbDst.TabStop = False
        Me.gbDst.Text = "Destinations"
        '
        'lblWarning
        '
        Me.lblWarning.AutoSize = True
        Me.lblWarning.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWarning.Location = New System.Drawing.Point(42, 24)
        Me.lblWarning.Name = "lblWarning"
        Me.lblWarning.Size = New System.Drawing.Size(47, 13)
        Me.lblWarning.TabIndex = 1
        Me.lblWarning.Text = "Warning"
        Me.lblWarning.Visible = False
        '
        'pbLink
        '
        Me.pbLink.Image = CType(resources.GetObject("pbLink.Image"), System.Drawing.Image)
        Me.pbLink.Location = New System.Drawing.Point(415, 10)
        Me.pbLink.Name = "pbLink"
        Me.pbLink.Size = New System.Drawing.Size(32, 32)
        Me.pbLink.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.pbLink.TabIndex = 7
        Me.pbLink.TabStop = False
        Me.ToolTip1.SetToolTip(Me.pbLink, "Link Active")
        Me.pbLink.Visible = False
        '
        'PanelButtons
        '
        Me.PanelButtons.Controls.Add(Me.cmdWizard)
        Me.PanelButtons.Controls.Add(Me.cmdDeleteAll)
        Me.PanelButtons.Location = New System.Drawing.Point(7, 516)
        Me.PanelButtons.Name = "PanelButtons"
        Me.PanelButtons.Size = New System.Drawing.Size(484, 32)
        Me.PanelButtons.TabIndex = 3
        '
        'PanelView
        '
        Me.PanelView.Controls.Add(Me.rbUnicast)
        Me.PanelView.Controls.Add(Me.rbMulticast)
        Me.PanelView.Controls.Add(Me.lblView)
        Me.PanelView.Location = New System.Drawing.Point(7, 6)
        Me.PanelView.Name = "PanelView"
        Me.PanelView.Size = New System.Drawing.Size(484, 35)
        Me.PanelView.TabIndex = 0
        '
        'rbUnicast
        '
        Me.rbUnicast.Appearance = System.Windows.Forms.Appearance.Button
        Me.rbUnicast.AutoCheck = False
        Me.rbUnicast.FlatAppearance.BorderColor = System.Drawing.Color.DarkGray
        Me.rbUnicast.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.rbUnicast.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbUnicast.Location = New System.Drawing.Point(267, 6)
        Me.rbUnicast.Name = "rbUnicast"
        Me.rbUnicast.Size = New System.Drawing.Size(208, 24)
        Me.rbUnicast.TabIndex = 1
        Me.rbUnicast.TabStop = True
        Me.rbUnicast.Text = "Unicast to Multicast"
        Me.rbUnicast.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'rbMulticast
        '
        Me.rbMulticast.Appearance = System.Windows.Forms.Appearance.Button
        Me.rbMulticast.AutoCheck = False
        Me.rbMulticast.FlatAppearance.BorderColor = System.Drawing.Color.DarkGray
        Me.rbMulticast.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.rbMulticast.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbMulticast.Location = New System.Drawing.Point(54, 6)
        Me.rbMulticast.Name = "rbMulticast"
        Me.rbMulticast.Size = New System.Drawing.Size(208, 24)
        Me.rbMulticast.TabIndex = 0
        Me.rbMulticast.TabStop = True
        Me.rbMulticast.Text = "Multicast to Unicast"
        Me.rbMulticast.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'frmRouterMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(499, 557)
        Me.Controls.Add(Me.gbDst)
        Me.Controls.Add(Me.gbSrc)
        Me.Controls.Add(Me.PanelButtons)
        Me.Controls.Add(Me.PanelView)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "frmRouterMain"
        Me.ShowInTaskbar = False
        Me.Text = "frmRouterMain"
        Me.gbSrc.ResumeLayout(False)
        CType(Me.pbWarning, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbDst.ResumeLayout(False)
        Me.gbDst.PerformLayout()
        CType(Me.pbLink, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelButtons.ResumeLayout(False)
        Me.PanelView.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblView As System.Windows.Forms.Label
    Friend WithEvents cmdWizard As System.Windows.Forms.Button
    Friend WithEvents lvSrc As System.Windows.Forms.ListView
    Friend WithEvents chSrcAddr As System.Windows.Forms.ColumnHeader
    Friend WithEvents chSrcPort As System.Windows.Forms.ColumnHeader
    Friend WithEvents lvDst As System.Windows.Forms.ListView
    Friend WithEvents chDstAddr As System.Windows.Forms.ColumnHeader
    Friend WithEvents chDstPort As System.Windows.Forms.ColumnHeader
    Friend WithEvents cmdAdd As System.Windows.Forms.Button
    Friend WithEvents cmdEdit As System.Windows.Forms.Button
    Friend WithEvents cmdDelete As System.Windows.Forms.Button
    Friend WithEvents cmdDeleteAll As System.Windows.Forms.Button
    Friend WithEvents gbSrc As System.Windows.Forms.GroupBox
    Friend WithEvents gbDst As System.Windows.Forms.GroupBox
    Friend WithEvents chDstDesc As System.Windows.Forms.ColumnHeader
    Friend WithEvents chSrcDesc As System.Windows.Forms.ColumnHeader
    Friend WithEvents pbLink As System.Windows.Forms.PictureBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents PanelButtons As System.Windows.Forms.Panel
    Friend WithEvents PanelView As System.Windows.Forms.Panel
    Friend WithEvents cmdDeleteView As System.Windows.Forms.Button
    Friend WithEvents rbUnicast As RadioButton
    Friend WithEvents rbMulticast As RadioButton
    Friend WithEvents pbWarning As PictureBox
    Friend WithEvents lblWarning As Label
End Class
