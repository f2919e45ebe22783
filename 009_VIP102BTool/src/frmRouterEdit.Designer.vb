<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmRouterEdit
#Region "Windows Form Designer generated code "
    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub
    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        Try ' Added so designer can run
            If disposing Then
                If Not components Is Nothing Then
                    components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub
    'Required by the Windows Form Designer
        Private components As System.ComponentModel.IContainer
        Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
        'NOTE: The following procedure is required by the Windows Form Designer
        'It can be modified using the Windows Form Designer.
        'Do not modify it using the code editor.
        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmRouterEdit))
        Me.gbSrc = New System.Windows.Forms.GroupBox()
        Me.txtTTL = New System.Windows.Forms.TextBox()
        Me.chkReverseRoutes = New System.Windows.Forms.CheckBox()
        Me.txtSrcPort = New System.Windows.Forms.TextBox()
        Me.lblTTL = New System.Windows.Forms.Label()
        Me.lblSrcPort = New System.Windows.Forms.Label()
        Me.lblSrcAddr = New System.Windows.Forms.Label()
        Me.cboType = New System.Windows.Forms.ComboBox()
        Me.lblType = New System.Windows.Forms.Label()
        Me.txtSrcAddr = New System.Windows.Forms.TextBox()
        Me.cboSrcAddr = New System.Windows.Forms.ComboBox()
        Me.gbDst = New System.Windows.Forms.GroupBox()
        Me.pbLink = New System.Windows.Forms.PictureBox()
        Me.cmdRestore = New System.Windows.Forms.Button()
        Me.cboOutputList = New System.Windows.Forms.ComboBox()
        Me.lblLinkID = New System.Windows.Forms.Label()
        Me.cmdDelete = New System.Windows.Forms.Button()
        Me.cmdAdd = New System.Windows.Forms.Button()
        Me.lvDst = New System.Windows.Forms.ListView()
        Me.chDstDesc = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.chDstAddr = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.chDstPort = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.gbSrc.SuspendLayout()
        Me.gbDst.SuspendLayout()
        CType(Me.pbLink, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gbSrc
        '
        Me.gbSrc.Controls.Add(Me.txtTTL)
        Me.gbSrc.Controls.Add(Me.chkReverseRoutes)
        Me.gbSrc.Controls.Add(Me.txtSrcPort)
        Me.gbSrc.Controls.Add(Me.lblTTL)
        Me.gbSrc.Controls.Add(Me.lblSrcPort)
        Me.gbSrc.Controls.Add(Me.lblSrcAddr)
        Me.gbSrc.Controls.Add(Me.cboType)
        Me.gbSrc.Controls.Add(Me.lblType)
        Me.gbSrc.Controls.Add(Me.txtSrcAddr)
        Me.gbSrc.Controls.Add(Me.cboSrcAddr)
        Me.gbSrc.Location = New System.Drawing.Point(14, 13)
        Me.gbSrc.Name = "gbSrc"
        Me.gbSrc.Size = New System.Drawing.Size(473, 195)
        Me.gbSrc.TabIndex = 0
        Me.gbSrc.TabStop = False
        Me.gbSrc.Text = "Source"
        '
        'txtTTL
        '
        Me.txtTTL.Location = New System.Drawing.Point(124, 108)
        Me.txtTTL.MaxLength = 3
        Me.txtTTL.Name = "txtTTL"
        Me.txtTTL.Size = New System.Drawing.Size(326, 20)
        Me.txtTTL.TabIndex = 4
        '
        'chkReverseRoutes
        '
        Me.chkReverseRoutes.AutoSize = True
        Me.chkReverseRoutes.Location = New System.Drawing.Point(124, 144)
        Me.chkReverseRoutes.Name = "chkReverseRoutes"
        Me.chkReverseRoutes.Size = New System.Drawing.Size(188, 17)
        Me.chkReverseRoutes.TabIndex = 5
        Me.chkReverseRoutes.Text = "Also configure local reverse routes"
        Me.chkReverseRoutes.Visible = False
        '
        'txtSrcPort
        '
        Me.txtSrcPort.Location = New System.Drawing.Point(124, 82)
        Me.txtSrcPort.MaxLength = 5
        Me.txtSrcPort.Name = "txtSrcPort"
        Me.txtSrcPort.Size = New System.Drawing.Size(326, 20)
        Me.txtSrcPort.TabIndex = 3
        '
        'lblTTL
        '
        Me.lblTTL.Location = New System.Drawing.Point(15, 108)
        Me.lblTTL.Name = "lblTTL"
        Me.lblTTL.Size = New System.Drawing.Size(97, 20)
        Me.lblTTL.TabIndex = 10
        Me.lblTTL.Text = "Time To Live:"
        Me.lblTTL.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblSrcPort
        '
        Me.lblSrcPort.Location = New System.Drawing.Point(15, 82)
        Me.lblSrcPort.Name = "lblSrcPort"
        Me.lblSrcPort.Size = New System.Drawing.Size(97, 20)
        Me.lblSrcPort.TabIndex = 9
        Me.lblSrcPort.Text = "Port:"
        Me.lblSrcPort.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblSrcAddr
        '
        Me.lblSrcAddr.Location = New System.Drawing.Point(15, 56)
        Me.lblSrcAddr.Name = "lblSrcAddr"
        Me.lblSrcAddr.Size = New System.Drawing.Size(97, 20)
        Me.lblSrcAddr.TabIndex = 8
        Me.lblSrcAddr.Text = "Address:"
        Me.lblSrcAddr.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboType
        '
        Me.cboType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboType.Location = New System.Drawing.Point(124, 29)
        Me.cboType.Name = "cboType"
        Me.cboType.Size = New System.Drawing.Size(326, 21)
        Me.cboType.TabIndex = 0
        '
        'lblType
        '
        Me.lblType.Location = New System.Drawing.Point(15, 28)
        Me.lblType.Name = "lblType"
        Me.lblType.Size = New System.Drawing.Size(97, 21)
        Me.lblType.TabIndex = 7
        Me.lblType.Text = "Address Type:"
        Me.lblType.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtSrcAddr
        '
        Me.txtSrcAddr.Location = New System.Drawing.Point(124, 56)
        Me.txtSrcAddr.MaxLength = 15
        Me.txtSrcAddr.Name = "txtSrcAddr"
        Me.txtSrcAddr.Size = New System.Drawing.Size(326, 20)
        Me.txtSrcAddr.TabIndex = 1
        '
        'cboSrcAddr
        '
        Me.cboSrcAddr.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSrcAddr.Location = New System.Drawing.Point(124, 56)
        Me.cboSrcAddr.Name = "cboSrcAddr"
        Me.cboSrcAddr.Size = New System.Drawing.Size(326, 21)
        Me.cboSrcAddr.TabIndex = 2
        '
        'gbDst
        '
        Me.gbDst.Controls.Add(Me.pbLink)
        Me.gbDst.Controls.Add(Me.cmdRestore)
        Me.gbDst.Controls.Add(Me.cboOutputList)
        Me.gbDst.Controls.Add(Me.lblLinkID)
        Me.gbDst.Controls.Add(Me.cmdDelete)
        Me.gbDst.Controls.Add(Me.cmdAdd)
        Me.gbDst.Controls.Add(Me.lvDst)
        Me.gbDst.Location = New System.Drawing.Point(14, 224)
        Me.gbDst.Name = "gbDst"
        Me.gbDst.Size = New System.Drawing.Size(473, 267)
        Me.gbDst.TabIndex = 1
        Me.gbDst.TabStop = False
        Me.gbDst.Text = "Destinations"
        '
        'pbLink
        '
        Me.pbLink.Image = CType(resources.GetObject("pbLink.Image"), System.Drawing.Image)
        Me.pbLink.Location = New System.Drawing.Point(228, 15)
        Me.pbLink.Name = "pbLink"
        Me.pbLink.Size = New System.Drawing.Size(32, 32)
        Me.pbLink.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.pbLink.TabIndex = 6
        Me.pbLink.TabStop = False
        Me.ToolTip1.SetToolTip(Me.pbLink, "Link Active")
        Me.pbLink.Visible = False
        '
        'cmdRestore
        '
        Me.cmdRestore.Enabled = False
        Me.cmdRestore.Image = Global.VIP102BTool.My.Resources.Resources.UndoSmall
        Me.cmdRestore.Location = New System.Drawing.Point(193, 20)
        Me.cmdRestore.Name = "cmdRestore"
        Me.cmdRestore.Size = New System.Drawing.Size(29, 23)
        Me.cmdRestore.TabIndex = 5
        Me.ToolTip1.SetToolTip(Me.cmdRestore, "Restore Original")
        '
        'cboOutputList
        '
        Me.cboOutputList.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboOutputList.Location = New System.Drawing.Point(86, 21)
        Me.cboOutputList.Name = "cboOutputList"
        Me.cboOutputList.Size = New System.Drawing.Size(101, 21)
        Me.cboOutputList.TabIndex = 0
        '
        'lblLinkID
        '
        Me.lblLinkID.Location = New System.Drawing.Point(18, 21)
        Me.lblLinkID.Name = "lblLinkID"
        Me.lblLinkID.Size = New System.Drawing.Size(62, 21)
        Me.lblLinkID.TabIndex = 4
        Me.lblLinkID.Text = "Link ID:"
        Me.lblLinkID.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmdDelete
        '
        Me.cmdDelete.Location = New System.Drawing.Point(379, 20)
        Me.cmdDelete.Name = "cmdDelete"
        Me.cmdDelete.Size = New System.Drawing.Size(75, 23)
        Me.cmdDelete.TabIndex = 3
        Me.cmdDelete.Text = "&Delete"
        Me.cmdDelete.UseVisualStyleBackColor = True
        '
        'cmdAdd
        '
        Me.cmdAdd.Location = New System.Drawing.Point(298, 20)
        Me.cmdAdd.Name = "cmdAdd"
        Me.cmdAdd.Size = New System.Drawing.Size(75, 23)
        Me.cmdAdd.TabIndex = 2
        Me.cmdAdd.Text = "&Add"
        Me.cmdAdd.UseVisualStyleBackColor = True
        '
        'lvDst
        '
        Me.lvDst.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chDstDesc, Me.chDstAddr, Me.chDstPort})
        Me.lvDst.FullRowSelect = True
        Me.lvDst.HideSelection = False
        Me.lvDst.Location = New System.Drawing.Point(18, 57)
        Me.lvDst.Name = "lvDst"
        Me.lvDst.Size = New System.Drawing.Size(436, 192)
        Me.lvDst.TabIndex = 1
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
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(253, 507)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 3
        Me.cmdCancel.Text = "&Cancel"
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(172, 507)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 23)
        Me.cmdOK.TabIndex = 2
        Me.cmdOK.Text = "&OK"
        '
        'frmRouterEdit
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(501, 542)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.gbDst)
        Me.Controls.Add(Me.gbSrc)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmRouterEdit"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Route Configuration"
        Me.gbSrc.ResumeLayout(False)
        Me.gbSrc.PerformLayout()
        Me.gbDst.ResumeLayout(False)
        Me.gbDst.PerformLayout()
        CType(Me.pbLink, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gbSrc As System.Windows.Forms.GroupBox
    Friend WithEvents gbDst As System.Windows.Forms.GroupBox
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents txtTTL As System.Windows.Forms.TextBox
    Friend WithEvents txtSrcPort As System.Windows.Forms.TextBox
    Friend WithEvents txtSrcAddr As System.Windows.Forms.TextBox
    Friend WithEvents lblTTL As System.Windows.Forms.Label
    Friend WithEvents lblSrcPort As System.Windows.Forms.Label
    Friend WithEvents lblSrcAddr As System.Windows.Forms.Label
    Friend WithEvents cboType As System.Windows.Forms.ComboBox
    Friend WithEvents lblType As System.Windows.Forms.Label
    Friend WithEvents chkReverseRoutes As System.Windows.Forms.CheckBox
    Friend WithEvents lvDst As System.Windows.Forms.ListView
    Friend WithEvents chDstDesc As System.Windows.Forms.ColumnHeader
    Friend WithEvents chDstAddr As System.Windows.Forms.ColumnHeader
    Friend WithEvents chDstPort As System.Windows.Forms.ColumnHeader
    Friend WithEvents cmdDelete As System.Windows.Forms.Button
    Friend WithEvents cmdAdd As System.Windows.Forms.Button
    Friend WithEvents cboSrcAddr As System.Windows.Forms.ComboBox
    Friend WithEvents cboOutputList As System.Windows.Forms.ComboBox
    Friend WithEvents lblLinkID As System.Windows.Forms.Label
    Friend WithEvents cmdRestore As System.Windows.Forms.Button
    Friend WithEvents pbLink As System.Windows.Forms.PictureBox
#End Region
End Class
