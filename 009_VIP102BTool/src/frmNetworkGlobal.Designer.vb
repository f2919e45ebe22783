Partial Class frmNetworkGlobal
	Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	'Form overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
	Friend WithEvents txtV1CtlPort As System.Windows.Forms.TextBox
	Friend WithEvents txtV1Mcast As System.Windows.Forms.TextBox
	Friend WithEvents lblV1Mcast As System.Windows.Forms.Label
	Friend WithEvents lblV1CtlPort As System.Windows.Forms.Label
	Friend WithEvents cmdSelect As System.Windows.Forms.Button
	Friend WithEvents lblConflicts As System.Windows.Forms.Label
	Friend WithEvents lvConflicts As System.Windows.Forms.ListView
	Friend WithEvents cmdOK As System.Windows.Forms.Button
	Friend WithEvents cmdCancel As System.Windows.Forms.Button
	Friend WithEvents cmdDefaults As System.Windows.Forms.Button
	Friend WithEvents ColDevice As System.Windows.Forms.ColumnHeader
	Friend WithEvents ColV1CtlPort As System.Windows.Forms.ColumnHeader
	Friend WithEvents ColV1Mcast As System.Windows.Forms.ColumnHeader
	Friend WithEvents txtSetupMcast As System.Windows.Forms.TextBox
	Friend WithEvents txtSetupPort As System.Windows.Forms.TextBox
	Friend WithEvents lblSetupMcast As System.Windows.Forms.Label
	Friend WithEvents lblSetupPort As System.Windows.Forms.Label
	Friend WithEvents ColSetupPort As System.Windows.Forms.ColumnHeader
	Friend WithEvents ColSetupMcast As System.Windows.Forms.ColumnHeader
	Friend WithEvents txtSecSetupPort As System.Windows.Forms.TextBox
	Friend WithEvents lblSecSetupPort As System.Windows.Forms.Label
	Friend WithEvents ColSecSetupPort As System.Windows.Forms.ColumnHeader
	Friend WithEvents txtDebugPort As System.Windows.Forms.TextBox
	Friend WithEvents lblDebugPort As System.Windows.Forms.Label
	Friend WithEvents ColDebugPort As System.Windows.Forms.ColumnHeader
	Friend WithEvents txtDebugMcast As System.Windows.Forms.TextBox
	Friend WithEvents lblDebugMcast As System.Windows.Forms.Label
	Friend WithEvents txtDebugSecPort As System.Windows.Forms.TextBox
	Friend WithEvents lblDebugSecPort As System.Windows.Forms.Label
	Friend WithEvents ColDebugSecPort As System.Windows.Forms.ColumnHeader
	Friend WithEvents lblRouterPort As System.Windows.Forms.Label
	Friend WithEvents txtRouterPort As System.Windows.Forms.TextBox
	Friend WithEvents ColRouterPort As System.Windows.Forms.ColumnHeader
	Friend WithEvents ColDebugMcast As System.Windows.Forms.ColumnHeader
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()>
	Private Sub InitializeComponent()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.lblRouterPort = New System.Windows.Forms.Label()
        Me.txtRouterPort = New System.Windows.Forms.TextBox()
        Me.txtDebugSecPort = New System.Windows.Forms.TextBox()
        Me.lblDebugSecPort = New System.Windows.Forms.Label()
        Me.txtDebugPort = New System.Windows.Forms.TextBox()
        Me.lblDebugPort = New System.Windows.Forms.Label()
        Me.lblSecSetupPort = New System.Windows.Forms.Label()
        Me.txtSecSetupPort = New System.Windows.Forms.TextBox()
        Me.txtSetupPort = New System.Windows.Forms.TextBox()
        Me.lblSetupPort = New System.Windows.Forms.Label()
        Me.txtV1CtlPort = New System.Windows.Forms.TextBox()
        Me.txtV1Mcast = New System.Windows.Forms.TextBox()
        Me.lblV1CtlPort = New System.Windows.Forms.Label()
        Me.lblV1Mcast = New System.Windows.Forms.Label()
        Me.txtSetupMcast = New System.Windows.Forms.TextBox()
        Me.lblSetupMcast = New System.Windows.Forms.Label()
        Me.txtDebugMcast = New System.Windows.Forms.TextBox()
        Me.lblDebugMcast = New System.Windows.Forms.Label()
        Me.cmdSelect = New System.Windows.Forms.Button()
        Me.lblConflicts = New System.Windows.Forms.Label()
        Me.lvConflicts = New System.Windows.Forms.ListView()
        Me.ColDevice = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColV1Mcast = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColV1CtlPort = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColSetupMcast = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColSetupPort = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColSecSetupPort = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColRouterPort = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColDebugMcast = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColDebugPort = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColDebugSecPort = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdDefaults = New System.Windows.Forms.Button()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.lblRouterPort)
        Me.GroupBox1.Controls.Add(Me.txtRouterPort)
        Me.GroupBox1.Controls.Add(Me.txtDebugSecPort)
        Me.GroupBox1.Controls.Add(Me.lblDebugSecPort)
        Me.GroupBox1.Controls.Add(Me.txtDebugPort)
        Me.GroupBox1.Controls.Add(Me.lblDebugPort)
        Me.GroupBox1.Controls.Add(Me.lblSecSetupPort)
        Me.GroupBox1.Controls.Add(Me.txtSecSetupPort)
        Me.GroupBox1.Controls.Add(Me.txtSetupPort)
        Me.GroupBox1.Controls.Add(Me.lblSetupPort)
        Me.GroupBox1.Controls.Add(Me.txtV1CtlPort)
        Me.GroupBox1.Controls.Add(Me.txtV1Mcast)
        Me.GroupBox1.Controls.Add(Me.lblV1CtlPort)
        Me.GroupBox1.Controls.Add(Me.lblV1Mcast)
        Me.GroupBox1.Controls.Add(Me.txtSetupMcast)
        Me.GroupBox1.Controls.Add(Me.lblSetupMcast)
        Me.GroupBox1.Controls.Add(Me.txtDebugMcast)
        Me.GroupBox1.Controls.Add(Me.lblDebugMcast)
        Me.GroupBox1.Location = New System.Drawing.Point(15, 14)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(701, 192)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        '
        'lblRouterPort
        '
        Me.lblRouterPort.Location = New System.Drawing.Point(16, 157)
        Me.lblRouterPort.Name = "lblRouterPort"
        Me.lblRouterPort.Size = New System.Drawing.Size(168, 16)
        Me.lblRouterPort.TabIndex = 14
        Me.lblRouterPort.Text = "Router Setup Port:"
        Me.lblRouterPort.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtRouterPort
        '
        Me.txtRouterPort.Location = New System.Drawing.Point(192, 155)
        Me.txtRouterPort.MaxLength = 5
        Me.txtRouterPort.Name = "txtRouterPort"
        Me.txtRouterPort.Size = New System.Drawing.Size(125, 20)
        Me.txtRouterPort.TabIndex = 5
        '
        'txtDebugSecPort
        '
        Me.txtDebugSecPort.Location = New System.Drawing.Point(557, 131)
        Me.txtDebugSecPort.MaxLength = 5
        Me.txtDebugSecPort.Name = "txtDebugSecPort"
        Me.txtDebugSecPort.Size = New System.Drawing.Size(125, 20)
        Me.txtDebugSecPort.TabIndex = 8
        '
        'lblDebugSecPort
        '
        Me.lblDebugSecPort.Location = New System.Drawing.Point(381, 133)
        Me.lblDebugSecPort.Name = "lblDebugSecPort"
        Me.lblDebugSecPort.Size = New System.Drawing.Size(168, 16)
        Me.lblDebugSecPort.TabIndex = 17
        Me.lblDebugSecPort.Text = "Secondary Debug Port:"
        Me.lblDebugSecPort.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtDebugPort
        '
        Me.txtDebugPort.Location = New System.Drawing.Point(557, 107)
        Me.txtDebugPort.MaxLength = 5
        Me.txtDebugPort.Name = "txtDebugPort"
        Me.txtDebugPort.Size = New System.Drawing.Size(125, 20)
        Me.txtDebugPort.TabIndex = 7
        '
        'lblDebugPort
        '
        Me.lblDebugPort.Location = New System.Drawing.Point(381, 109)
        Me.lblDebugPort.Name = "lblDebugPort"
        Me.lblDebugPort.Size = New System.Drawing.Size(168, 16)
        Me.lblDebugPort.TabIndex = 16
        Me.lblDebugPort.Text = "Primary Debug Port:"
        Me.lblDebugPort.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblSecSetupPort
        '
        Me.lblSecSetupPort.Location = New System.Drawing.Point(16, 133)
        Me.lblSecSetupPort.Name = "lblSecSetupPort"
        Me.lblSecSetupPort.Size = New System.Drawing.Size(168, 16)
        Me.lblSecSetupPort.TabIndex = 13
        Me.lblSecSetupPort.Text = "Secondary Setup Port:"
        Me.lblSecSetupPort.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtSecSetupPort
        '
        Me.txtSecSetupPort.Location = New System.Drawing.Point(192, 131)
        Me.txtSecSetupPort.MaxLength = 5
        Me.txtSecSetupPort.Name = "txtSecSetupPort"
        Me.txtSecSetupPort.Size = New System.Drawing.Size(125, 20)
        Me.txtSecSetupPort.TabIndex = 4
        '
        'txtSetupPort
        '
        Me.txtSetupPort.Location = New System.Drawing.Point(192, 107)
        Me.txtSetupPort.MaxLength = 5
        Me.txtSetupPort.Name = "txtSetupPort"
        Me.txtSetupPort.Size = New System.Drawing.Size(125, 20)
        Me.txtSetupPort.TabIndex = 3
        '
        'lblSetupPort
        '
        Me.lblSetupPort.Location = New System.Drawing.Point(16, 109)
        Me.lblSetupPort.Name = "lblSetupPort"
        Me.lblSetupPort.Size = New System.Drawing.Size(168, 16)
        Me.lblSetupPort.TabIndex = 12
        Me.lblSetupPort.Text = "Primary Setup Port:"
        Me.lblSetupPort.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtV1CtlPort
        '
        Me.txtV1CtlPort.Location = New System.Drawing.Point(192, 48)
        Me.txtV1CtlPort.MaxLength = 5
        Me.txtV1CtlPort.Name = "txtV1CtlPort"
        Me.txtV1CtlPort.Size = New System.Drawing.Size(125, 20)
        Me.txtV1CtlPort.TabIndex = 1
        '
        'txtV1Mcast
        '
        Me.txtV1Mcast.Location = New System.Drawing.Point(192, 24)
        Me.txtV1Mcast.MaxLength = 15
        Me.txtV1Mcast.Name = "txtV1Mcast"
        Me.txtV1Mcast.Size = New System.Drawing.Size(125, 20)
        Me.txtV1Mcast.TabIndex = 0
        '
        'lblV1CtlPort
        '
        Me.lblV1CtlPort.Location = New System.Drawing.Point(16, 50)
        Me.lblV1CtlPort.Name = "lblV1CtlPort"
        Me.lblV1CtlPort.Size = New System.Drawing.Size(168, 16)
        Me.lblV1CtlPort.TabIndex = 10
        Me.lblV1CtlPort.Text = "V1 Control Port:"
        Me.lblV1CtlPort.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblV1Mcast
        '
        Me.lblV1Mcast.Location = New System.Drawing.Point(16, 26)
        Me.lblV1Mcast.Name = "lblV1Mcast"
        Me.lblV1Mcast.Size = New System.Drawing.Size(168, 16)
        Me.lblV1Mcast.TabIndex = 9
        Me.lblV1Mcast.Text = "V1 Multicast Address:"
        Me.lblV1Mcast.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtSetupMcast
        '
        Me.txtSetupMcast.Location = New System.Drawing.Point(192, 83)
        Me.txtSetupMcast.MaxLength = 15
        Me.txtSetupMcast.Name = "txtSetupMcast"
        Me.txtSetupMcast.Size = New System.Drawing.Size(125, 20)
        Me.txtSetupMcast.TabIndex = 2
        '
        'lblSetupMcast
        '
        Me.lblSetupMcast.Location = New System.Drawing.Point(16, 85)
        Me.lblSetupMcast.Name = "lblSetupMcast"
        Me.lblSetupMcast.Size = New System.Drawing.Size(168, 16)
        Me.lblSetupMcast.TabIndex = 11
        Me.lblSetupMcast.Text = "Setup Multicast Address:"
        Me.lblSetupMcast.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtDebugMcast
        '
        Me.txtDebugMcast.Location = New System.Drawing.Point(557, 83)
        Me.txtDebugMcast.MaxLength = 15
        Me.txtDebugMcast.Name = "txtDebugMcast"
        Me.txtDebugMcast.Size = New System.Drawing.Size(125, 20)
        Me.txtDebugMcast.TabIndex = 6
        '
        'lblDebugMcast
        '
        Me.lblDebugMcast.Location = New System.Drawing.Point(381, 85)
        Me.lblDebugMcast.Name = "lblDebugMcast"
        Me.lblDebugMcast.Size = New System.Drawing.Size(168, 16)
        Me.lblDebugMcast.TabIndex = 15
        Me.lblDebugMcast.Text = "Debug Multicast Address:"
        Me.lblDebugMcast.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmdSelect
        '
        Me.cmdSelect.Location = New System.Drawing.Point(643, 220)
        Me.cmdSelect.Name = "cmdSelect"
        Me.cmdSelect.Size = New System.Drawing.Size(73, 25)
        Me.cmdSelect.TabIndex = 5
        Me.cmdSelect.Text = "&Select"
        '
        'lblConflicts
        '
        Me.lblConflicts.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblConflicts.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblConflicts.Location = New System.Drawing.Point(15, 256)
        Me.lblConflicts.Name = "lblConflicts"
        Me.lblConflicts.Size = New System.Drawing.Size(701, 22)
        Me.lblConflicts.TabIndex = 6
        Me.lblConflicts.Text = "The following conflicting settings were found.  Please select or enter the desire" &
    "d values."
        Me.lblConflicts.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lvConflicts
        '
        Me.lvConflicts.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColDevice, Me.ColV1Mcast, Me.ColV1CtlPort, Me.ColSetupMcast, Me.ColSetupPort, Me.ColSecSetupPort, Me.ColRouterPort, Me.ColDebugMcast, Me.ColDebugPort, Me.ColDebugSecPort})
        Me.lvConflicts.FullRowSelect = True
        Me.lvConflicts.HideSelection = False
        Me.lvConflicts.Location = New System.Drawing.Point(15, 288)
        Me.lvConflicts.MultiSelect = False
        Me.lvConflicts.Name = "lvConflicts"
        Me.lvConflicts.Size = New System.Drawing.Size(701, 216)
        Me.lvConflicts.TabIndex = 4
        Me.lvConflicts.UseCompatibleStateImageBehavior = False
        Me.lvConflicts.View = System.Windows.Forms.View.Details
        '
        'ColDevice
        '
        Me.ColDevice.Text = "Device"
        Me.ColDevice.Width = 47
        '
        'ColV1Mcast
        '
        Me.ColV1Mcast.Text = "V1 Addr"
        Me.ColV1Mcast.Width = 53
        '
        'ColV1CtlPort
        '
        Me.ColV1CtlPort.Text = "V1 Ctl Port"
        Me.ColV1CtlPort.Width = 63
        '
        'ColSetupMcast
        '
        Me.ColSetupMcast.Text = "Setup Addr"
        Me.ColSetupMcast.Width = 67
        '
        'ColSetupPort
        '
        Me.ColSetupPort.Text = "PSetup Port"
        Me.ColSetupPort.Width = 70
        '
        'ColSecSetupPort
        '
        Me.ColSecSetupPort.Text = "SSetup Port"
        Me.ColSecSetupPort.Width = 69
        '
        'ColRouterPort
        '
        Me.ColRouterPort.Text = "RSetup Port"
        Me.ColRouterPort.Width = 73
        '
        'ColDebugMcast
        '
        Me.ColDebugMcast.Text = "Dbg Addr"
        '
        'ColDebugPort
        '
        Me.ColDebugPort.Text = "PDbg Port"
        Me.ColDebugPort.Width = 64
        '
        'ColDebugSecPort
        '
        Me.ColDebugSecPort.Text = "SDbg Port"
        Me.ColDebugSecPort.Width = 61
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(250, 220)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(73, 25)
        Me.cmdOK.TabIndex = 1
        Me.cmdOK.Text = "&OK"
        '
        'cmdCancel
        '
        Me.cmdCancel.Location = New System.Drawing.Point(329, 220)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(73, 25)
        Me.cmdCancel.TabIndex = 2
        Me.cmdCancel.Text = "&Cancel"
        '
        'cmdDefaults
        '
        Me.cmdDefaults.Location = New System.Drawing.Point(408, 220)
        Me.cmdDefaults.Name = "cmdDefaults"
        Me.cmdDefaults.Size = New System.Drawing.Size(73, 25)
        Me.cmdDefaults.TabIndex = 3
        Me.cmdDefaults.Text = "&Defaults"
        '
        'frmNetworkGlobal
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(730, 521)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdSelect)
        Me.Controls.Add(Me.lblConflicts)
        Me.Controls.Add(Me.lvConflicts)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.cmdDefaults)
        Me.Controls.Add(Me.cmdOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmNetworkGlobal"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "System Network Settings"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
#End Region 
End Class
