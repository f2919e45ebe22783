Partial Class frmStartup
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmStartup))
        Me.gb1 = New System.Windows.Forms.GroupBox()
        Me.chkToggle = New System.Windows.Forms.CheckBox()
        Me.lv1 = New System.Windows.Forms.ListView()
        Me.colSubnet = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.cmdRefresh = New System.Windows.Forms.Button()
        Me.cboAdapter = New System.Windows.Forms.ComboBox()
        Me.pbSample = New System.Windows.Forms.PictureBox()
        Me.rbSample = New System.Windows.Forms.RadioButton()
        Me.pbNetworks = New System.Windows.Forms.PictureBox()
        Me.pbScan = New System.Windows.Forms.PictureBox()
        Me.rbNetworks = New System.Windows.Forms.RadioButton()
        Me.rbScan = New System.Windows.Forms.RadioButton()
        Me.rbNew = New System.Windows.Forms.RadioButton()
        Me.pbNew = New System.Windows.Forms.PictureBox()
        Me.rbOpen = New System.Windows.Forms.RadioButton()
        Me.pbOpen = New System.Windows.Forms.PictureBox()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.chkHide = New System.Windows.Forms.CheckBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.gb1.SuspendLayout()
        CType(Me.pbSample, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbNetworks, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbScan, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbNew, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbOpen, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gb1
        '
        Me.gb1.Controls.Add(Me.chkToggle)
        Me.gb1.Controls.Add(Me.lv1)
        Me.gb1.Controls.Add(Me.cmdRefresh)
        Me.gb1.Controls.Add(Me.cboAdapter)
        Me.gb1.Controls.Add(Me.pbSample)
        Me.gb1.Controls.Add(Me.rbSample)
        Me.gb1.Controls.Add(Me.pbNetworks)
        Me.gb1.Controls.Add(Me.pbScan)
        Me.gb1.Controls.Add(Me.rbNetworks)
        Me.gb1.Controls.Add(Me.rbScan)
        Me.gb1.Controls.Add(Me.rbNew)
        Me.gb1.Controls.Add(Me.pbNew)
        Me.gb1.Controls.Add(Me.rbOpen)
        Me.gb1.Controls.Add(Me.pbOpen)
        Me.gb1.Location = New System.Drawing.Point(16, 16)
        Me.gb1.Name = "gb1"
        Me.gb1.Size = New System.Drawing.Size(440, 413)
        Me.gb1.TabIndex = 0
        Me.gb1.TabStop = False
        Me.gb1.Text = "Please select a task to perform"
        '
        'chkToggle
        '
        Me.chkToggle.Location = New System.Drawing.Point(86, 96)
        Me.chkToggle.Name = "chkToggle"
        Me.chkToggle.Size = New System.Drawing.Size(14, 14)
        Me.chkToggle.TabIndex = 3
        '
        'lv1
        '
        Me.lv1.CheckBoxes = True
        Me.lv1.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colSubnet})
        Me.lv1.FullRowSelect = True
        Me.lv1.HideSelection = False
        Me.lv1.Location = New System.Drawing.Point(106, 92)
        Me.lv1.Name = "lv1"
        Me.lv1.Size = New System.Drawing.Size(320, 107)
        Me.lv1.TabIndex = 4
        Me.lv1.UseCompatibleStateImageBehavior = False
        Me.lv1.View = System.Windows.Forms.View.Details
        '
        'colSubnet
        '
        Me.colSubnet.Text = "Networks"
        Me.colSubnet.Width = 315
        '
        'cmdRefresh
        '
        Me.cmdRefresh.Image = My.Resources.Resources.VertRefreshSmall
        Me.cmdRefresh.Location = New System.Drawing.Point(397, 25)
        Me.cmdRefresh.Name = "cmdRefresh"
        Me.cmdRefresh.Size = New System.Drawing.Size(29, 23)
        Me.cmdRefresh.TabIndex = 1
        Me.ToolTip1.SetToolTip(Me.cmdRefresh, "Refresh")
        '
        'cboAdapter
        '
        Me.cboAdapter.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboAdapter.FormattingEnabled = True
        Me.cboAdapter.Location = New System.Drawing.Point(17, 26)
        Me.cboAdapter.Name = "cboAdapter"
        Me.cboAdapter.Size = New System.Drawing.Size(375, 21)
        Me.cboAdapter.TabIndex = 0
        '
        'pbSample
        '
        Me.pbSample.Image = CType(resources.GetObject("pbSample.Image"), System.Drawing.Image)
        Me.pbSample.Location = New System.Drawing.Point(30, 361)
        Me.pbSample.Name = "pbSample"
        Me.pbSample.Size = New System.Drawing.Size(32, 32)
        Me.pbSample.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.pbSample.TabIndex = 7
        Me.pbSample.TabStop = False
        '
        'rbSample
        '
        Me.rbSample.Location = New System.Drawing.Point(86, 365)
        Me.rbSample.Name = "rbSample"
        Me.rbSample.Size = New System.Drawing.Size(340, 24)
        Me.rbSample.TabIndex = 8
        Me.rbSample.Text = "Add sample devices using the current settings"
        '
        'pbNetworks
        '
        Me.pbNetworks.Image = CType(resources.GetObject("pbNetworks.Image"), System.Drawing.Image)
        Me.pbNetworks.Location = New System.Drawing.Point(30, 205)
        Me.pbNetworks.Name = "pbNetworks"
        Me.pbNetworks.Size = New System.Drawing.Size(32, 32)
        Me.pbNetworks.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.pbNetworks.TabIndex = 4
        Me.pbNetworks.TabStop = False
        '
        'pbScan
        '
        Me.pbScan.Image = CType(resources.GetObject("pbScan.Image"), System.Drawing.Image)
        Me.pbScan.Location = New System.Drawing.Point(30, 56)
        Me.pbScan.Name = "pbScan"
        Me.pbScan.Size = New System.Drawing.Size(32, 32)
        Me.pbScan.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.pbScan.TabIndex = 3
        Me.pbScan.TabStop = False
        '
        'rbNetworks
        '
        Me.rbNetworks.Location = New System.Drawing.Point(86, 209)
        Me.rbNetworks.Name = "rbNetworks"
        Me.rbNetworks.Size = New System.Drawing.Size(340, 24)
        Me.rbNetworks.TabIndex = 5
        Me.rbNetworks.Text = "Modify current network settings before scanning"
        '
        'rbScan
        '
        Me.rbScan.Checked = True
        Me.rbScan.Location = New System.Drawing.Point(86, 60)
        Me.rbScan.Name = "rbScan"
        Me.rbScan.Size = New System.Drawing.Size(340, 24)
        Me.rbScan.TabIndex = 2
        Me.rbScan.TabStop = True
        Me.rbScan.Text = "Scan using the selected active networks"
        '
        'rbNew
        '
        Me.rbNew.Location = New System.Drawing.Point(86, 261)
        Me.rbNew.Name = "rbNew"
        Me.rbNew.Size = New System.Drawing.Size(340, 24)
        Me.rbNew.TabIndex = 6
        Me.rbNew.Text = "Use the default settings to perform a new scan"
        '
        'pbNew
        '
        Me.pbNew.Image = CType(resources.GetObject("pbNew.Image"), System.Drawing.Image)
        Me.pbNew.Location = New System.Drawing.Point(30, 257)
        Me.pbNew.Name = "pbNew"
        Me.pbNew.Size = New System.Drawing.Size(32, 32)
        Me.pbNew.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.pbNew.TabIndex = 10
        Me.pbNew.TabStop = False
        '
        'rbOpen
        '
        Me.rbOpen.Location = New System.Drawing.Point(86, 313)
        Me.rbOpen.Name = "rbOpen"
        Me.rbOpen.Size = New System.Drawing.Size(340, 24)
        Me.rbOpen.TabIndex = 7
        Me.rbOpen.Text = "Open and work with a saved snapshot file"
        '
        'pbOpen
        '
        Me.pbOpen.Image = CType(resources.GetObject("pbOpen.Image"), System.Drawing.Image)
        Me.pbOpen.Location = New System.Drawing.Point(30, 309)
        Me.pbOpen.Name = "pbOpen"
        Me.pbOpen.Size = New System.Drawing.Size(32, 32)
        Me.pbOpen.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.pbOpen.TabIndex = 9
        Me.pbOpen.TabStop = False
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(155, 474)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 23)
        Me.cmdOK.TabIndex = 2
        Me.cmdOK.Text = "&OK"
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(243, 474)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 3
        Me.cmdCancel.Text = "&Cancel"
        '
        'chkHide
        '
        Me.chkHide.Location = New System.Drawing.Point(27, 438)
        Me.chkHide.Name = "chkHide"
        Me.chkHide.Size = New System.Drawing.Size(419, 24)
        Me.chkHide.TabIndex = 1
        Me.chkHide.Text = "Don't show this dialog in the future"
        '
        'frmStartup
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(472, 510)
        Me.Controls.Add(Me.chkHide)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.gb1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmStartup"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Welcome"
        Me.gb1.ResumeLayout(False)
        CType(Me.pbSample, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbNetworks, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbScan, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbNew, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbOpen, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents gb1 As System.Windows.Forms.GroupBox
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents rbScan As System.Windows.Forms.RadioButton
    Friend WithEvents rbNetworks As System.Windows.Forms.RadioButton
    Friend WithEvents rbSample As System.Windows.Forms.RadioButton
    Friend WithEvents chkHide As System.Windows.Forms.CheckBox
    Friend WithEvents pbNetworks As System.Windows.Forms.PictureBox
    Friend WithEvents pbScan As System.Windows.Forms.PictureBox
    Friend WithEvents pbSample As System.Windows.Forms.PictureBox
    Friend WithEvents rbOpen As System.Windows.Forms.RadioButton
    Friend WithEvents rbNew As System.Windows.Forms.RadioButton
    Friend WithEvents pbNew As System.Windows.Forms.PictureBox
    Friend WithEvents cboAdapter As System.Windows.Forms.ComboBox
    Friend WithEvents cmdRefresh As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents lv1 As System.Windows.Forms.ListView
    Friend WithEvents colSubnet As System.Windows.Forms.ColumnHeader
    Friend WithEvents chkToggle As System.Windows.Forms.CheckBox
    Friend WithEvents pbOpen As System.Windows.Forms.PictureBox
End Class
