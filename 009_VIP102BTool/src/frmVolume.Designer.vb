Partial Class frmVolume
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.lv1 = New System.Windows.Forms.ListView()
        Me.chCheck = CType(New System.Windows.Forms.ColumnHeader(),System.Windows.Forms.ColumnHeader)
        Me.chStatus = CType(New System.Windows.Forms.ColumnHeader(),System.Windows.Forms.ColumnHeader)
        Me.chDevice = CType(New System.Windows.Forms.ColumnHeader(),System.Windows.Forms.ColumnHeader)
        Me.chChannel = CType(New System.Windows.Forms.ColumnHeader(),System.Windows.Forms.ColumnHeader)
        Me.chDialCode = CType(New System.Windows.Forms.ColumnHeader(),System.Windows.Forms.ColumnHeader)
        Me.chDesc = CType(New System.Windows.Forms.ColumnHeader(),System.Windows.Forms.ColumnHeader)
        Me.chInputVol = CType(New System.Windows.Forms.ColumnHeader(),System.Windows.Forms.ColumnHeader)
        Me.chOutputVol = CType(New System.Windows.Forms.ColumnHeader(),System.Windows.Forms.ColumnHeader)
        Me.chPageVol = CType(New System.Windows.Forms.ColumnHeader(),System.Windows.Forms.ColumnHeader)
        Me.chExtRecVol = CType(New System.Windows.Forms.ColumnHeader(),System.Windows.Forms.ColumnHeader)
        Me.chExtXmtVol = CType(New System.Windows.Forms.ColumnHeader(),System.Windows.Forms.ColumnHeader)
        Me.gbAbsolute = New System.Windows.Forms.GroupBox()
        Me.PanelExtXmt = New System.Windows.Forms.Panel()
        Me.cmdExtXmtSet = New System.Windows.Forms.Button()
        Me.tbExtXmt = New System.Windows.Forms.TrackBar()
        Me.lblExtXmt = New System.Windows.Forms.Label()
        Me.lblExtXmtValue = New System.Windows.Forms.Label()
        Me.PanelExtRec = New System.Windows.Forms.Panel()
        Me.cmdExtRecSet = New System.Windows.Forms.Button()
        Me.tbExtRec = New System.Windows.Forms.TrackBar()
        Me.lblExtRec = New System.Windows.Forms.Label()
        Me.lblExtRecValue = New System.Windows.Forms.Label()
        Me.PanelInput = New System.Windows.Forms.Panel()
        Me.cmdInputSet = New System.Windows.Forms.Button()
        Me.tbInput = New System.Windows.Forms.TrackBar()
        Me.lblInput = New System.Windows.Forms.Label()
        Me.lblInputValue = New System.Windows.Forms.Label()
        Me.PanelOutput = New System.Windows.Forms.Panel()
        Me.tbOutput = New System.Windows.Forms.TrackBar()
        Me.lblOutput = New System.Windows.Forms.Label()
        Me.lblOutputValue = New System.Windows.Forms.Label()
        Me.cmdOutputSet = New System.Windows.Forms.Button()
        Me.PanelPage = New System.Windows.Forms.Panel()
        Me.tbPage = New System.Windows.Forms.TrackBar()
        Me.cmdPageSet = New System.Windows.Forms.Button()
        Me.lblPage = New System.Windows.Forms.Label()
        Me.lblPageValue = New System.Windows.Forms.Label()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.cmdNone = New System.Windows.Forms.Button()
        Me.cmdAll = New System.Windows.Forms.Button()
        Me.gbMode = New System.Windows.Forms.GroupBox()
        Me.rbMultiple = New System.Windows.Forms.RadioButton()
        Me.rbSingle = New System.Windows.Forms.RadioButton()
        Me.gbIncremental = New System.Windows.Forms.GroupBox()
        Me.lvVolType = New System.Windows.Forms.ListView()
        Me.cboIncrement = New System.Windows.Forms.ComboBox()
        Me.cmdVolumeDown = New System.Windows.Forms.Button()
        Me.cmdVolumeUp = New System.Windows.Forms.Button()
        Me.cmdSample = New System.Windows.Forms.Button()
        Me.cmdCommit = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.TimerCommand = New System.Windows.Forms.Timer(Me.components)
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.StatusLabelMsg = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.pbRealTime = New System.Windows.Forms.PictureBox()
        Me.lblRealTime = New System.Windows.Forms.Label()
        Me.gbLegend = New System.Windows.Forms.GroupBox()
        Me.lblFinalComplete = New System.Windows.Forms.Label()
        Me.lblAdjActive = New System.Windows.Forms.Label()
        Me.lblAdjPending = New System.Windows.Forms.Label()
        Me.lblWorking = New System.Windows.Forms.Label()
        Me.lblUnchanged = New System.Windows.Forms.Label()
        Me.lblFinalPending = New System.Windows.Forms.Label()
        Me.lblStatusDesc = New System.Windows.Forms.Label()
        Me.TimerHover = New System.Windows.Forms.Timer(Me.components)
        Me.gbAbsolute.SuspendLayout
        Me.PanelExtXmt.SuspendLayout
        CType(Me.tbExtXmt,System.ComponentModel.ISupportInitialize).BeginInit
        Me.PanelExtRec.SuspendLayout
        CType(Me.tbExtRec,System.ComponentModel.ISupportInitialize).BeginInit
        Me.PanelInput.SuspendLayout
        CType(Me.tbInput,System.ComponentModel.ISupportInitialize).BeginInit
        Me.PanelOutput.SuspendLayout
        CType(Me.tbOutput,System.ComponentModel.ISupportInitialize).BeginInit
        Me.PanelPage.SuspendLayout
        CType(Me.tbPage,System.ComponentModel.ISupportInitialize).BeginInit
        Me.gbMode.SuspendLayout
        Me.gbIncremental.SuspendLayout
        Me.StatusStrip1.SuspendLayout
        CType(Me.pbRealTime,System.ComponentModel.ISupportInitialize).BeginInit
        Me.gbLegend.SuspendLayout
        Me.SuspendLayout
        'lv1
        Me.lv1.CheckBoxes = true
        Me.lv1.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chCheck, Me.chStatus, Me.chDevice, Me.chChannel, Me.chDialCode, Me.chDesc, Me.chInputVol, Me.chOutputVol, Me.chPageVol, Me.chExtRecVol, Me.chExtXmtVol})
        Me.lv1.HideSelection = false
        Me.lv1.Location = New System.Drawing.Point(12, 266)
        Me.lv1.Name = "lv1"
        Me.lv1.Size = New System.Drawing.Size(805, 200)
        Me.lv1.TabIndex = 0
        Me.lv1.UseCompatibleStateImageBehavior = false
        Me.lv1.View = System.Windows.Forms.View.Details
        'chCheck
        Me.chCheck.Text = ""
        Me.chCheck.Width = 42
        'chStatus
        Me.chStatus.Text = "Status"
        Me.chStatus.Width = 48
        'chDevice
        Me.chDevice.Text = "Device"
        Me.chDevice.Width = 118
        'chChannel
        Me.chChannel.Text = "Channel"
        'chDialCode
        Me.chDialCode.Text = "Dial Code"
        Me.chDialCode.Width = 90
        'chDesc
        Me.chDesc.Text = "Description"
        Me.chDesc.Width = 118
        'chInputVol
        Me.chInputVol.Text = "Input"
        Me.chInputVol.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        'chOutputVol
        Me.chOutputVol.Text = "Output"
        Me.chOutputVol.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        'chPageVol
        Me.chPageVol.Text = "Page"
        Me.chPageVol.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        'chExtRecVol
        Me.chExtRecVol.Text = "Ext In"
        Me.chExtRecVol.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        'chExtXmtVol
        Me.chExtXmtVol.Text = "Ext Out"
        Me.chExtXmtVol.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        'gbAbsolute
        Me.gbAbsolute.Controls.Add(Me.PanelExtXmt)
        Me.gbAbsolute.Controls.Add(Me.PanelExtRec)
        Me.gbAbsolute.Controls.Add(Me.PanelInput)
        Me.gbAbsolute.Controls.Add(Me.PanelOutput)
        Me.gbAbsolute.Controls.Add(Me.PanelPage)
        Me.gbAbsolute.Location = New System.Drawing.Point(329, 64)
        Me.gbAbsolute.Name = "gbAbsolute"
        Me.gbAbsolute.Size = New System.Drawing.Size(488, 196)
        Me.gbAbsolute.TabIndex = 4
        Me.gbAbsolute.TabStop = false
        Me.gbAbsolute.Text = "Absolute Adjustments"
        'PanelExtXmt
        Me.PanelExtXmt.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.PanelExtXmt.Controls.Add(Me.cmdExtXmtSet)
        Me.PanelExtXmt.Controls.Add(Me.tbExtXmt)
        Me.PanelExtXmt.Controls.Add(Me.lblExtXmt)
        Me.PanelExtXmt.Controls.Add(Me.lblExtXmtValue)
        Me.PanelExtXmt.Location = New System.Drawing.Point(4, 156)
        Me.PanelExtXmt.Name = "PanelExtXmt"
        Me.PanelExtXmt.Size = New System.Drawing.Size(480, 34)
        Me.PanelExtXmt.TabIndex = 4
        'cmdExtXmtSet
        Me.cmdExtXmtSet.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.cmdExtXmtSet.Image = My.Resources.Resources.VertRefreshSmall
        Me.cmdExtXmtSet.Location = New System.Drawing.Point(443, 3)
        Me.cmdExtXmtSet.Name = "cmdExtXmtSet"
        Me.cmdExtXmtSet.Size = New System.Drawing.Size(29, 23)
        Me.cmdExtXmtSet.TabIndex = 1
        Me.ToolTip1.SetToolTip(Me.cmdExtXmtSet, "Apply Volume")
        'tbExtXmt
        Me.tbExtXmt.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.tbExtXmt.AutoSize = false
        Me.tbExtXmt.Location = New System.Drawing.Point(127, 4)
        Me.tbExtXmt.Maximum = 28
        Me.tbExtXmt.Minimum = -48
        Me.tbExtXmt.Name = "tbExtXmt"
        Me.tbExtXmt.Size = New System.Drawing.Size(265, 26)
        Me.tbExtXmt.TabIndex = 0
        Me.tbExtXmt.TickStyle = System.Windows.Forms.TickStyle.None
        'lblExtXmt
        Me.lblExtXmt.Location = New System.Drawing.Point(15, 4)
        Me.lblExtXmt.Name = "lblExtXmt"
        Me.lblExtXmt.Size = New System.Drawing.Size(106, 19)
        Me.lblExtXmt.TabIndex = 2
        Me.lblExtXmt.Text = "External Output:"
        Me.lblExtXmt.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        'lblExtXmtValue
        Me.lblExtXmtValue.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.lblExtXmtValue.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblExtXmtValue.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.lblExtXmtValue.Location = New System.Drawing.Point(398, 4)
        Me.lblExtXmtValue.Name = "lblExtXmtValue"
        Me.lblExtXmtValue.Size = New System.Drawing.Size(39, 20)
        Me.lblExtXmtValue.TabIndex = 3
        Me.lblExtXmtValue.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        'PanelExtRec
        Me.PanelExtRec.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.PanelExtRec.Controls.Add(Me.cmdExtRecSet)
        Me.PanelExtRec.Controls.Add(Me.tbExtRec)
        Me.PanelExtRec.Controls.Add(Me.lblExtRec)
        Me.PanelExtRec.Controls.Add(Me.lblExtRecValue)
        Me.PanelExtRec.Location = New System.Drawing.Point(4, 121)
        Me.PanelExtRec.Name = "PanelExtRec"
        Me.PanelExtRec.Size = New System.Drawing.Size(480, 34)
        Me.PanelExtRec.TabIndex = 3
        'cmdExtRecSet
        Me.cmdExtRecSet.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.cmdExtRecSet.Image = My.Resources.Resources.VertRefreshSmall
        Me.cmdExtRecSet.Location = New System.Drawing.Point(443, 3)
        Me.cmdExtRecSet.Name = "cmdExtRecSet"
        Me.cmdExtRecSet.Size = New System.Drawing.Size(29, 23)
        Me.cmdExtRecSet.TabIndex = 1
        Me.ToolTip1.SetToolTip(Me.cmdExtRecSet, "Apply Volume")
        'tbExtRec
        Me.tbExtRec.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.tbExtRec.AutoSize = false
        Me.tbExtRec.Location = New System.Drawing.Point(127, 4)
        Me.tbExtRec.Maximum = 28
        Me.tbExtRec.Minimum = -48
        Me.tbExtRec.Name = "tbExtRec"
        Me.tbExtRec.Size = New System.Drawing.Size(265, 26)
        Me.tbExtRec.TabIndex = 0
        Me.tbExtRec.TickStyle = System.Windows.Forms.TickStyle.None
        'lblExtRec
        Me.lblExtRec.Location = New System.Drawing.Point(15, 4)
        Me.lblExtRec.Name = "lblExtRec"
        Me.lblExtRec.Size = New System.Drawing.Size(106, 19)
        Me.lblExtRec.TabIndex = 2
        Me.lblExtRec.Text = "External Input:"
        Me.lblExtRec.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        'lblExtRecValue
        Me.lblExtRecValue.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.lblExtRecValue.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblExtRecValue.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.lblExtRecValue.Location = New System.Drawing.Point(398, 4)
        Me.lblExtRecValue.Name = "lblExtRecValue"
        Me.lblExtRecValue.Size = New System.Drawing.Size(39, 20)
        Me.lblExtRecValue.TabIndex = 3
        Me.lblExtRecValue.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        'PanelInput
        Me.PanelInput.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.PanelInput.Controls.Add(Me.cmdInputSet)
        Me.PanelInput.Controls.Add(Me.tbInput)
        Me.PanelInput.Controls.Add(Me.lblInput)
        Me.PanelInput.Controls.Add(Me.lblInputValue)
        Me.PanelInput.Location = New System.Drawing.Point(4, 16)
        Me.PanelInput.Name = "PanelInput"
        Me.PanelInput.Size = New System.Drawing.Size(480, 34)
        Me.PanelInput.TabIndex = 0
        'cmdInputSet
        Me.cmdInputSet.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.cmdInputSet.Image = My.Resources.Resources.VertRefreshSmall
        Me.cmdInputSet.Location = New System.Drawing.Point(443, 3)
        Me.cmdInputSet.Name = "cmdInputSet"
        Me.cmdInputSet.Size = New System.Drawing.Size(29, 23)
        Me.cmdInputSet.TabIndex = 1
        Me.ToolTip1.SetToolTip(Me.cmdInputSet, "Apply Volume")
        'tbInput
        Me.tbInput.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.tbInput.AutoSize = false
        Me.tbInput.Location = New System.Drawing.Point(127, 4)
        Me.tbInput.Maximum = 28
        Me.tbInput.Minimum = -48
        Me.tbInput.Name = "tbInput"
        Me.tbInput.Size = New System.Drawing.Size(265, 26)
        Me.tbInput.TabIndex = 0
        Me.tbInput.TickStyle = System.Windows.Forms.TickStyle.None
        'lblInput
        Me.lblInput.Location = New System.Drawing.Point(15, 4)
        Me.lblInput.Name = "lblInput"
        Me.lblInput.Size = New System.Drawing.Size(106, 19)
        Me.lblInput.TabIndex = 2
        Me.lblInput.Text = "Audio Input:"
        Me.lblInput.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        'lblInputValue
        Me.lblInputValue.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.lblInputValue.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblInputValue.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.lblInputValue.Location = New System.Drawing.Point(398, 4)
        Me.lblInputValue.Name = "lblInputValue"
        Me.lblInputValue.Size = New System.Drawing.Size(39, 20)
        Me.lblInputValue.TabIndex = 3
        Me.lblInputValue.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        'PanelOutput
        Me.PanelOutput.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.PanelOutput.Controls.Add(Me.tbOutput)
        Me.PanelOutput.Controls.Add(Me.lblOutput)
        Me.PanelOutput.Controls.Add(Me.lblOutputValue)
        Me.PanelOutput.Controls.Add(Me.cmdOutputSet)
        Me.PanelOutput.Location = New System.Drawing.Point(4, 51)
        Me.PanelOutput.Name = "PanelOutput"
        Me.PanelOutput.Size = New System.Drawing.Size(480, 34)
        Me.PanelOutput.TabIndex = 1
        'tbOutput
        Me.tbOutput.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.tbOutput.AutoSize = false
        Me.tbOutput.Location = New System.Drawing.Point(127, 4)
        Me.tbOutput.Maximum = 28
        Me.tbOutput.Minimum = -48
        Me.tbOutput.Name = "tbOutput"
        Me.tbOutput.Size = New System.Drawing.Size(265, 26)
        Me.tbOutput.TabIndex = 0
        Me.tbOutput.TickStyle = System.Windows.Forms.TickStyle.None
        'lblOutput
        Me.lblOutput.Location = New System.Drawing.Point(15, 4)
        Me.lblOutput.Name = "lblOutput"
        Me.lblOutput.Size = New System.Drawing.Size(106, 19)
        Me.lblOutput.TabIndex = 2
        Me.lblOutput.Text = "Audio Output:"
        Me.lblOutput.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        'lblOutputValue
        Me.lblOutputValue.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.lblOutputValue.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblOutputValue.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.lblOutputValue.Location = New System.Drawing.Point(398, 4)
        Me.lblOutputValue.Name = "lblOutputValue"
        Me.lblOutputValue.Size = New System.Drawing.Size(39, 20)
        Me.lblOutputValue.TabIndex = 3
        Me.lblOutputValue.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        'cmdOutputSet
        Me.cmdOutputSet.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.cmdOutputSet.Image = My.Resources.Resources.VertRefreshSmall
        Me.cmdOutputSet.Location = New System.Drawing.Point(443, 3)
        Me.cmdOutputSet.Name = "cmdOutputSet"
        Me.cmdOutputSet.Size = New System.Drawing.Size(29, 23)
        Me.cmdOutputSet.TabIndex = 1
        Me.ToolTip1.SetToolTip(Me.cmdOutputSet, "Apply Volume")
        'PanelPage
        Me.PanelPage.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.PanelPage.Controls.Add(Me.tbPage)
        Me.PanelPage.Controls.Add(Me.cmdPageSet)
        Me.PanelPage.Controls.Add(Me.lblPage)
        Me.PanelPage.Controls.Add(Me.lblPageValue)
        Me.PanelPage.Location = New System.Drawing.Point(4, 86)
        Me.PanelPage.Name = "PanelPage"
        Me.PanelPage.Size = New System.Drawing.Size(480, 34)
        Me.PanelPage.TabIndex = 2
        'tbPage
        Me.tbPage.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.tbPage.AutoSize = false
        Me.tbPage.Location = New System.Drawing.Point(127, 4)
        Me.tbPage.Maximum = 28
        Me.tbPage.Minimum = -48
        Me.tbPage.Name = "tbPage"
        Me.tbPage.Size = New System.Drawing.Size(265, 26)
        Me.tbPage.TabIndex = 0
        Me.tbPage.TickStyle = System.Windows.Forms.TickStyle.None
        'cmdPageSet
        Me.cmdPageSet.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.cmdPageSet.Image = My.Resources.Resources.VertRefreshSmall
        Me.cmdPageSet.Location = New System.Drawing.Point(443, 3)
        Me.cmdPageSet.Name = "cmdPageSet"
        Me.cmdPageSet.Size = New System.Drawing.Size(29, 23)
        Me.cmdPageSet.TabIndex = 1
        Me.ToolTip1.SetToolTip(Me.cmdPageSet, "Apply Volume")
        'lblPage
        Me.lblPage.Location = New System.Drawing.Point(15, 4)
        Me.lblPage.Name = "lblPage"
        Me.lblPage.Size = New System.Drawing.Size(106, 19)
        Me.lblPage.TabIndex = 2
        Me.lblPage.Text = "Page Output:"
        Me.lblPage.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        'lblPageValue
        Me.lblPageValue.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.lblPageValue.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblPageValue.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.lblPageValue.Location = New System.Drawing.Point(398, 4)
        Me.lblPageValue.Name = "lblPageValue"
        Me.lblPageValue.Size = New System.Drawing.Size(39, 20)
        Me.lblPageValue.TabIndex = 3
        Me.lblPageValue.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        'cmdClose
        Me.cmdClose.Location = New System.Drawing.Point(745, 495)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(72, 23)
        Me.cmdClose.TabIndex = 10
        Me.cmdClose.Text = "Cl&ose"
        'cmdNone
        Me.cmdNone.Location = New System.Drawing.Point(90, 495)
        Me.cmdNone.Name = "cmdNone"
        Me.cmdNone.Size = New System.Drawing.Size(72, 23)
        Me.cmdNone.TabIndex = 6
        Me.cmdNone.Text = "&None"
        'cmdAll
        Me.cmdAll.Location = New System.Drawing.Point(12, 495)
        Me.cmdAll.Name = "cmdAll"
        Me.cmdAll.Size = New System.Drawing.Size(72, 23)
        Me.cmdAll.TabIndex = 5
        Me.cmdAll.Text = "&All"
        'gbMode
        Me.gbMode.Controls.Add(Me.rbMultiple)
        Me.gbMode.Controls.Add(Me.rbSingle)
        Me.gbMode.Location = New System.Drawing.Point(329, 8)
        Me.gbMode.Name = "gbMode"
        Me.gbMode.Size = New System.Drawing.Size(488, 50)
        Me.gbMode.TabIndex = 2
        Me.gbMode.TabStop = false
        Me.gbMode.Text = "Adjustment Modes"
        'rbMultiple
        Me.rbMultiple.Location = New System.Drawing.Point(277, 17)
        Me.rbMultiple.Name = "rbMultiple"
        Me.rbMultiple.Size = New System.Drawing.Size(108, 21)
        Me.rbMultiple.TabIndex = 1
        Me.rbMultiple.TabStop = true
        Me.rbMultiple.Text = "Multiple Channels"
        Me.rbMultiple.UseVisualStyleBackColor = true
        'rbSingle
        Me.rbSingle.Location = New System.Drawing.Point(140, 17)
        Me.rbSingle.Name = "rbSingle"
        Me.rbSingle.Size = New System.Drawing.Size(96, 21)
        Me.rbSingle.TabIndex = 0
        Me.rbSingle.TabStop = true
        Me.rbSingle.Text = "Single Channel"
        Me.rbSingle.UseVisualStyleBackColor = true
        'gbIncremental
        Me.gbIncremental.Controls.Add(Me.lvVolType)
        Me.gbIncremental.Controls.Add(Me.cboIncrement)
        Me.gbIncremental.Controls.Add(Me.cmdVolumeDown)
        Me.gbIncremental.Controls.Add(Me.cmdVolumeUp)
        Me.gbIncremental.Location = New System.Drawing.Point(12, 119)
        Me.gbIncremental.Name = "gbIncremental"
        Me.gbIncremental.Size = New System.Drawing.Size(305, 141)
        Me.gbIncremental.TabIndex = 3
        Me.gbIncremental.TabStop = false
        Me.gbIncremental.Text = "Incremental Adjustments"
        'lvVolType
        Me.lvVolType.CheckBoxes = true
        Me.lvVolType.HideSelection = false
        Me.lvVolType.Location = New System.Drawing.Point(15, 23)
        Me.lvVolType.Name = "lvVolType"
        Me.lvVolType.Size = New System.Drawing.Size(165, 106)
        Me.lvVolType.TabIndex = 0
        Me.lvVolType.UseCompatibleStateImageBehavior = false
        Me.lvVolType.View = System.Windows.Forms.View.List
        'cboIncrement
        Me.cboIncrement.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboIncrement.FormattingEnabled = true
        Me.cboIncrement.Location = New System.Drawing.Point(208, 45)
        Me.cboIncrement.Name = "cboIncrement"
        Me.cboIncrement.Size = New System.Drawing.Size(70, 21)
        Me.cboIncrement.TabIndex = 1
        'cmdVolumeDown
        Me.cmdVolumeDown.Image = My.Resources.Resources.MinusSmall
        Me.cmdVolumeDown.Location = New System.Drawing.Point(208, 72)
        Me.cmdVolumeDown.Name = "cmdVolumeDown"
        Me.cmdVolumeDown.Size = New System.Drawing.Size(32, 32)
        Me.cmdVolumeDown.TabIndex = 2
        'cmdVolumeUp
        Me.cmdVolumeUp.Image = My.Resources.Resources.PlusSmall
        Me.cmdVolumeUp.Location = New System.Drawing.Point(246, 72)
        Me.cmdVolumeUp.Name = "cmdVolumeUp"
        Me.cmdVolumeUp.Size = New System.Drawing.Size(32, 32)
        Me.cmdVolumeUp.TabIndex = 3
        'cmdSample
        Me.cmdSample.Location = New System.Drawing.Point(215, 495)
        Me.cmdSample.Name = "cmdSample"
        Me.cmdSample.Size = New System.Drawing.Size(120, 23)
        Me.cmdSample.TabIndex = 7
        Me.cmdSample.Text = "&Sample Page..."
        'cmdCommit
        Me.cmdCommit.Location = New System.Drawing.Point(402, 495)
        Me.cmdCommit.Name = "cmdCommit"
        Me.cmdCommit.Size = New System.Drawing.Size(123, 23)
        Me.cmdCommit.TabIndex = 8
        Me.cmdCommit.Text = "Co&mmit Changes"
        'cmdCancel
        Me.cmdCancel.Location = New System.Drawing.Point(531, 495)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(132, 23)
        Me.cmdCancel.TabIndex = 9
        Me.cmdCancel.Text = "&Cancel Changes"
        'TimerCommand
        Me.TimerCommand.Interval = CMD_TIME_SLIDER
        'StatusStrip1
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StatusLabelMsg})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 524)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(829, 22)
        Me.StatusStrip1.SizingGrip = false
        Me.StatusStrip1.TabIndex = 11
        'StatusLabelMsg
        Me.StatusLabelMsg.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.StatusLabelMsg.Name = "StatusLabelMsg"
        Me.StatusLabelMsg.Size = New System.Drawing.Size(814, 17)
        Me.StatusLabelMsg.Spring = true
        Me.StatusLabelMsg.Text = "Status"
        Me.StatusLabelMsg.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        'pbRealTime
        Me.pbRealTime.Location = New System.Drawing.Point(34, 472)
        Me.pbRealTime.Name = "pbRealTime"
        Me.pbRealTime.Size = New System.Drawing.Size(16, 16)
        Me.pbRealTime.TabIndex = 11
        Me.pbRealTime.TabStop = false
        'lblRealTime
        Me.lblRealTime.AutoSize = true
        Me.lblRealTime.Location = New System.Drawing.Point(58, 474)
        Me.lblRealTime.Name = "lblRealTime"
        Me.lblRealTime.Size = New System.Drawing.Size(160, 13)
        Me.lblRealTime.TabIndex = 12
        Me.lblRealTime.Text = "Performs adjustments in real-time"
        'gbLegend
        Me.gbLegend.Controls.Add(Me.lblFinalComplete)
        Me.gbLegend.Controls.Add(Me.lblAdjActive)
        Me.gbLegend.Controls.Add(Me.lblAdjPending)
        Me.gbLegend.Controls.Add(Me.lblWorking)
        Me.gbLegend.Controls.Add(Me.lblUnchanged)
        Me.gbLegend.Controls.Add(Me.lblFinalPending)
        Me.gbLegend.Location = New System.Drawing.Point(12, 8)
        Me.gbLegend.Name = "gbLegend"
        Me.gbLegend.Size = New System.Drawing.Size(305, 105)
        Me.gbLegend.TabIndex = 1
        Me.gbLegend.TabStop = false
        Me.gbLegend.Text = "Status Legend - ( Hover for details )"
        'lblFinalComplete
        Me.lblFinalComplete.AutoSize = true
        Me.lblFinalComplete.Location = New System.Drawing.Point(152, 75)
        Me.lblFinalComplete.Name = "lblFinalComplete"
        Me.lblFinalComplete.Padding = New System.Windows.Forms.Padding(2)
        Me.lblFinalComplete.Size = New System.Drawing.Size(110, 17)
        Me.lblFinalComplete.TabIndex = 5
        Me.lblFinalComplete.Text = "Finalization Complete"
        Me.lblFinalComplete.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        'lblAdjActive
        Me.lblAdjActive.AutoSize = true
        Me.lblAdjActive.Location = New System.Drawing.Point(152, 25)
        Me.lblAdjActive.Name = "lblAdjActive"
        Me.lblAdjActive.Padding = New System.Windows.Forms.Padding(2)
        Me.lblAdjActive.Size = New System.Drawing.Size(101, 17)
        Me.lblAdjActive.TabIndex = 3
        Me.lblAdjActive.Text = "Adjustments Active"
        Me.lblAdjActive.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        'lblAdjPending
        Me.lblAdjPending.AutoSize = true
        Me.lblAdjPending.Location = New System.Drawing.Point(15, 75)
        Me.lblAdjPending.Name = "lblAdjPending"
        Me.lblAdjPending.Padding = New System.Windows.Forms.Padding(2)
        Me.lblAdjPending.Size = New System.Drawing.Size(110, 17)
        Me.lblAdjPending.TabIndex = 2
        Me.lblAdjPending.Text = "Adjustments Pending"
        Me.lblAdjPending.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        'lblWorking
        Me.lblWorking.AutoSize = true
        Me.lblWorking.Location = New System.Drawing.Point(15, 50)
        Me.lblWorking.Name = "lblWorking"
        Me.lblWorking.Padding = New System.Windows.Forms.Padding(2)
        Me.lblWorking.Size = New System.Drawing.Size(51, 17)
        Me.lblWorking.TabIndex = 1
        Me.lblWorking.Text = "Working"
        Me.lblWorking.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        'lblUnchanged
        Me.lblUnchanged.AutoSize = true
        Me.lblUnchanged.Location = New System.Drawing.Point(15, 25)
        Me.lblUnchanged.Name = "lblUnchanged"
        Me.lblUnchanged.Padding = New System.Windows.Forms.Padding(2)
        Me.lblUnchanged.Size = New System.Drawing.Size(67, 17)
        Me.lblUnchanged.TabIndex = 0
        Me.lblUnchanged.Text = "Unchanged"
        Me.lblUnchanged.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        'lblFinalPending
        Me.lblFinalPending.AutoSize = true
        Me.lblFinalPending.Location = New System.Drawing.Point(152, 50)
        Me.lblFinalPending.Name = "lblFinalPending"
        Me.lblFinalPending.Padding = New System.Windows.Forms.Padding(2)
        Me.lblFinalPending.Size = New System.Drawing.Size(105, 17)
        Me.lblFinalPending.TabIndex = 4
        Me.lblFinalPending.Text = "Finalization Pending"
        Me.lblFinalPending.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        'lblStatusDesc
        Me.lblStatusDesc.Location = New System.Drawing.Point(12, 119)
        Me.lblStatusDesc.Name = "lblStatusDesc"
        Me.lblStatusDesc.Padding = New System.Windows.Forms.Padding(20, 10, 20, 10)
        Me.lblStatusDesc.Size = New System.Drawing.Size(305, 141)
        Me.lblStatusDesc.TabIndex = 13
        Me.lblStatusDesc.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblStatusDesc.Visible = false
        'frmVolume
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6!, 13!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(829, 546)
        Me.Controls.Add(Me.gbLegend)
        Me.Controls.Add(Me.lblRealTime)
        Me.Controls.Add(Me.pbRealTime)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdCommit)
        Me.Controls.Add(Me.cmdSample)
        Me.Controls.Add(Me.gbMode)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.cmdNone)
        Me.Controls.Add(Me.cmdAll)
        Me.Controls.Add(Me.gbAbsolute)
        Me.Controls.Add(Me.lv1)
        Me.Controls.Add(Me.gbIncremental)
        Me.Controls.Add(Me.lblStatusDesc)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = false
        Me.MinimizeBox = false
        Me.Name = "frmVolume"
        Me.ShowInTaskbar = false
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Volume Adjustments"
        Me.gbAbsolute.ResumeLayout(false)
        Me.PanelExtXmt.ResumeLayout(false)
        CType(Me.tbExtXmt,System.ComponentModel.ISupportInitialize).EndInit
        Me.PanelExtRec.ResumeLayout(false)
        CType(Me.tbExtRec,System.ComponentModel.ISupportInitialize).EndInit
        Me.PanelInput.ResumeLayout(false)
        CType(Me.tbInput,System.ComponentModel.ISupportInitialize).EndInit
        Me.PanelOutput.ResumeLayout(false)
        CType(Me.tbOutput,System.ComponentModel.ISupportInitialize).EndInit
        Me.PanelPage.ResumeLayout(false)
        CType(Me.tbPage,System.ComponentModel.ISupportInitialize).EndInit
        Me.gbMode.ResumeLayout(false)
        Me.gbIncremental.ResumeLayout(false)
        Me.StatusStrip1.ResumeLayout(false)
        Me.StatusStrip1.PerformLayout
        CType(Me.pbRealTime,System.ComponentModel.ISupportInitialize).EndInit
        Me.gbLegend.ResumeLayout(false)
        Me.gbLegend.PerformLayout
        Me.ResumeLayout(false)
        Me.PerformLayout

End Sub
End Class
