<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.tsbNew = New System.Windows.Forms.ToolStripButton()
        Me.tsbSave = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbStart = New System.Windows.Forms.ToolStripButton()
        Me.tsbStop = New System.Windows.Forms.ToolStripButton()
        Me.tsbPause = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbCaptureAll = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbChangeDevices = New System.Windows.Forms.ToolStripButton()
        Me.tsbStopAll = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbSettings = New System.Windows.Forms.ToolStripButton()
        Me.tsbRestart = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbAbout = New System.Windows.Forms.ToolStripButton()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.StatusMsg = New System.Windows.Forms.ToolStripStatusLabel()
        Me.StatusIP = New System.Windows.Forms.ToolStripStatusLabel()
        Me.SCMain = New System.Windows.Forms.SplitContainer()
        Me.dgDevice = New System.Windows.Forms.DataGridView()
        Me.dgcDevKey = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dgcDevCheck = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.dgcDevBroad = New System.Windows.Forms.DataGridViewImageColumn()
        Me.dgcDevMulti = New System.Windows.Forms.DataGridViewImageColumn()
        Me.dgcDevDebug = New System.Windows.Forms.DataGridViewImageColumn()
        Me.dgcDevDest = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dgcDevMac = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dgcDevName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dgcDevIP = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dgcDevType = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dgLog = New System.Windows.Forms.DataGridView()
        Me.dgcLogNum = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dgcLogTime = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dgcLogHost = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dgcLogIP = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dgcLogCapID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dgcLogMsgID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dgcLogMsg = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dgcLogBlank = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TimerBeaconCheck = New System.Windows.Forms.Timer(Me.components)
        Me.SFD1 = New System.Windows.Forms.SaveFileDialog()
        Me.ToolStrip1.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.SCMain.Panel1.SuspendLayout()
        Me.SCMain.Panel2.SuspendLayout()
        Me.SCMain.SuspendLayout()
        CType(Me.dgDevice, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dgLog, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbNew, Me.tsbSave, Me.ToolStripSeparator1, Me.tsbStart, Me.tsbStop, Me.tsbPause, Me.ToolStripSeparator2, Me.tsbCaptureAll, Me.ToolStripSeparator3, Me.tsbChangeDevices, Me.tsbStopAll, Me.ToolStripSeparator4, Me.tsbSettings, Me.tsbRestart, Me.ToolStripSeparator5, Me.tsbAbout})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.ToolStrip1.Size = New System.Drawing.Size(901, 33)
        Me.ToolStrip1.TabIndex = 0
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'tsbNew
        '
        Me.tsbNew.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbNew.Image = CType(resources.GetObject("tsbNew.Image"), System.Drawing.Image)
        Me.tsbNew.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbNew.Name = "tsbNew"
        Me.tsbNew.Padding = New System.Windows.Forms.Padding(5)
        Me.tsbNew.Size = New System.Drawing.Size(30, 30)
        Me.tsbNew.Text = "New Capture"
        '
        'tsbSave
        '
        Me.tsbSave.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbSave.Image = CType(resources.GetObject("tsbSave.Image"), System.Drawing.Image)
        Me.tsbSave.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbSave.Name = "tsbSave"
        Me.tsbSave.Padding = New System.Windows.Forms.Padding(5)
        Me.tsbSave.Size = New System.Drawing.Size(30, 30)
        Me.tsbSave.Text = "Save Capture"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 33)
        '
        'tsbStart
        '
        Me.tsbStart.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbStart.Image = CType(resources.GetObject("tsbStart.Image"), System.Drawing.Image)
        Me.tsbStart.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbStart.Name = "tsbStart"
        Me.tsbStart.Padding = New System.Windows.Forms.Padding(5)
        Me.tsbStart.Size = New System.Drawing.Size(30, 30)
        Me.tsbStart.Text = "Start"
        '
        'tsbStop
        '
        Me.tsbStop.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbStop.Image = CType(resources.GetObject("tsbStop.Image"), System.Drawing.Image)
        Me.tsbStop.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbStop.Name = "tsbStop"
        Me.tsbStop.Padding = New System.Windows.Forms.Padding(5)
        Me.tsbStop.Size = New System.Drawing.Size(30, 30)
        Me.tsbStop.Text = "Stop"
        '
        'tsbPause
        '
        Me.tsbPause.CheckOnClick = True
        Me.tsbPause.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbPause.Image = CType(resources.GetObject("tsbPause.Image"), System.Drawing.Image)
        Me.tsbPause.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbPause.Name = "tsbPause"
        Me.tsbPause.Padding = New System.Windows.Forms.Padding(5)
        Me.tsbPause.Size = New System.Drawing.Size(30, 30)
        Me.tsbPause.Text = "Pause"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 33)
        '
        'tsbCaptureAll
        '
        Me.tsbCaptureAll.CheckOnClick = True
        Me.tsbCaptureAll.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbCaptureAll.Image = CType(resources.GetObject("tsbCaptureAll.Image"), System.Drawing.Image)
        Me.tsbCaptureAll.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbCaptureAll.Name = "tsbCaptureAll"
        Me.tsbCaptureAll.Padding = New System.Windows.Forms.Padding(5)
        Me.tsbCaptureAll.Size = New System.Drawing.Size(30, 30)
        Me.tsbCaptureAll.Text = "Capture ALL Syslog"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 33)
        '
        'tsbChangeDevices
        '
        Me.tsbChangeDevices.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbChangeDevices.Image = CType(resources.GetObject("tsbChangeDevices.Image"), System.Drawing.Image)
        Me.tsbChangeDevices.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbChangeDevices.Name = "tsbChangeDevices"
        Me.tsbChangeDevices.Padding = New System.Windows.Forms.Padding(5)
        Me.tsbChangeDevices.Size = New System.Drawing.Size(30, 30)
        Me.tsbChangeDevices.Text = "Change Selected Devices"
        '
        'tsbStopAll
        '
        Me.tsbStopAll.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbStopAll.Image = CType(resources.GetObject("tsbStopAll.Image"), System.Drawing.Image)
        Me.tsbStopAll.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbStopAll.Name = "tsbStopAll"
        Me.tsbStopAll.Padding = New System.Windows.Forms.Padding(5)
        Me.tsbStopAll.Size = New System.Drawing.Size(30, 30)
        Me.tsbStopAll.Text = "Stop ALL Debugging"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 33)
        '
        'tsbSettings
        '
        Me.tsbSettings.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbSettings.Image = CType(resources.GetObject("tsbSettings.Image"), System.Drawing.Image)
        Me.tsbSettings.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbSettings.Name = "tsbSettings"
        Me.tsbSettings.Padding = New System.Windows.Forms.Padding(5)
        Me.tsbSettings.Size = New System.Drawing.Size(30, 30)
        Me.tsbSettings.Text = "Settings"
        '
        'tsbRestart
        '
        Me.tsbRestart.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbRestart.Image = CType(resources.GetObject("tsbRestart.Image"), System.Drawing.Image)
        Me.tsbRestart.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbRestart.Name = "tsbRestart"
        Me.tsbRestart.Padding = New System.Windows.Forms.Padding(5)
        Me.tsbRestart.Size = New System.Drawing.Size(30, 30)
        Me.tsbRestart.Text = "Restart Communications"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(6, 33)
        '
        'tsbAbout
        '
        Me.tsbAbout.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbAbout.Image = CType(resources.GetObject("tsbAbout.Image"), System.Drawing.Image)
        Me.tsbAbout.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbAbout.Name = "tsbAbout"
        Me.tsbAbout.Padding = New System.Windows.Forms.Padding(5)
        Me.tsbAbout.Size = New System.Drawing.Size(30, 30)
        Me.tsbAbout.Text = "About"
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Dock = System.Windows.Forms.DockStyle.Top
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StatusMsg, Me.StatusIP})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 0)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(901, 22)
        Me.StatusStrip1.SizingGrip = False
        Me.StatusStrip1.TabIndex = 1
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'StatusMsg
        '
        Me.StatusMsg.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StatusMsg.Name = "StatusMsg"
        Me.StatusMsg.Size = New System.Drawing.Size(791, 17)
        Me.StatusMsg.Spring = True
        Me.StatusMsg.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'StatusIP
        '
        Me.StatusIP.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StatusIP.Name = "StatusIP"
        Me.StatusIP.Size = New System.Drawing.Size(92, 17)
        Me.StatusIP.Text = "Local IP Address:"
        '
        'SCMain
        '
        Me.SCMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SCMain.Location = New System.Drawing.Point(0, 33)
        Me.SCMain.Name = "SCMain"
        Me.SCMain.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SCMain.Panel1
        '
        Me.SCMain.Panel1.Controls.Add(Me.dgDevice)
        Me.SCMain.Panel1.Controls.Add(Me.StatusStrip1)
        '
        'SCMain.Panel2
        '
        Me.SCMain.Panel2.Controls.Add(Me.dgLog)
        Me.SCMain.Size = New System.Drawing.Size(901, 559)
        Me.SCMain.SplitterDistance = 181
        Me.SCMain.SplitterWidth = 6
        Me.SCMain.TabIndex = 1
        '
        'dgDevice
        '
        Me.dgDevice.AllowUserToAddRows = False
        Me.dgDevice.AllowUserToDeleteRows = False
        Me.dgDevice.AllowUserToResizeRows = False
        Me.dgDevice.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dgDevice.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgDevice.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.dgcDevKey, Me.dgcDevCheck, Me.dgcDevBroad, Me.dgcDevMulti, Me.dgcDevDebug, Me.dgcDevDest, Me.dgcDevMac, Me.dgcDevName, Me.dgcDevIP, Me.dgcDevType})
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgDevice.DefaultCellStyle = DataGridViewCellStyle1
        Me.dgDevice.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgDevice.Location = New System.Drawing.Point(0, 22)
        Me.dgDevice.MultiSelect = False
        Me.dgDevice.Name = "dgDevice"
        Me.dgDevice.RowHeadersVisible = False
        Me.dgDevice.Size = New System.Drawing.Size(901, 159)
        Me.dgDevice.TabIndex = 0
        '
        'dgcDevKey
        '
        Me.dgcDevKey.HeaderText = "Key"
        Me.dgcDevKey.Name = "dgcDevKey"
        Me.dgcDevKey.ReadOnly = True
        Me.dgcDevKey.Visible = False
        '
        'dgcDevCheck
        '
        Me.dgcDevCheck.HeaderText = ""
        Me.dgcDevCheck.MinimumWidth = 35
        Me.dgcDevCheck.Name = "dgcDevCheck"
        Me.dgcDevCheck.Width = 35
        '
        'dgcDevBroad
        '
        Me.dgcDevBroad.HeaderText = "Broadcast"
        Me.dgcDevBroad.MinimumWidth = 65
        Me.dgcDevBroad.Name = "dgcDevBroad"
        Me.dgcDevBroad.ReadOnly = True
        Me.dgcDevBroad.Width = 65
        '
        'dgcDevMulti
        '
        Me.dgcDevMulti.HeaderText = "Multicast"
        Me.dgcDevMulti.MinimumWidth = 65
        Me.dgcDevMulti.Name = "dgcDevMulti"
        Me.dgcDevMulti.ReadOnly = True
        Me.dgcDevMulti.Width = 65
        '
        'dgcDevDebug
        '
        Me.dgcDevDebug.HeaderText = "Debug"
        Me.dgcDevDebug.MinimumWidth = 65
        Me.dgcDevDebug.Name = "dgcDevDebug"
        Me.dgcDevDebug.ReadOnly = True
        Me.dgcDevDebug.Width = 65
        '
        'dgcDevDest
        '
        Me.dgcDevDest.HeaderText = "Debug Dest"
        Me.dgcDevDest.Name = "dgcDevDest"
        Me.dgcDevDest.ReadOnly = True
        '
        'dgcDevMac
        '
        Me.dgcDevMac.HeaderText = "MAC Address"
        Me.dgcDevMac.Name = "dgcDevMac"
        Me.dgcDevMac.ReadOnly = True
        Me.dgcDevMac.Width = 120
        '
        'dgcDevName
        '
        Me.dgcDevName.HeaderText = "Name"
        Me.dgcDevName.Name = "dgcDevName"
        Me.dgcDevName.ReadOnly = True
        Me.dgcDevName.Width = 200
        '
        'dgcDevIP
        '
        Me.dgcDevIP.HeaderText = "IP Address"
        Me.dgcDevIP.Name = "dgcDevIP"
        Me.dgcDevIP.ReadOnly = True
        '
        'dgcDevType
        '
        Me.dgcDevType.HeaderText = "Type"
        Me.dgcDevType.MinimumWidth = 150
        Me.dgcDevType.Name = "dgcDevType"
        Me.dgcDevType.ReadOnly = True
        Me.dgcDevType.Width = 150
        '
        'dgLog
        '
        Me.dgLog.AllowUserToAddRows = False
        Me.dgLog.AllowUserToDeleteRows = False
        Me.dgLog.AllowUserToResizeRows = False
        Me.dgLog.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dgLog.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgLog.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.dgcLogNum, Me.dgcLogTime, Me.dgcLogHost, Me.dgcLogIP, Me.dgcLogCapID, Me.dgcLogMsgID, Me.dgcLogMsg, Me.dgcLogBlank})
        Me.dgLog.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgLog.Location = New System.Drawing.Point(0, 0)
        Me.dgLog.MultiSelect = False
        Me.dgLog.Name = "dgLog"
        Me.dgLog.ReadOnly = True
        Me.dgLog.RowHeadersVisible = False
        Me.dgLog.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgLog.Size = New System.Drawing.Size(901, 372)
        Me.dgLog.TabIndex = 0
        '
        'dgcLogNum
        '
        Me.dgcLogNum.HeaderText = "No."
        Me.dgcLogNum.MinimumWidth = 60
        Me.dgcLogNum.Name = "dgcLogNum"
        Me.dgcLogNum.ReadOnly = True
        Me.dgcLogNum.Width = 60
        '
        'dgcLogTime
        '
        Me.dgcLogTime.HeaderText = "Time"
        Me.dgcLogTime.Name = "dgcLogTime"
        Me.dgcLogTime.ReadOnly = True
        Me.dgcLogTime.Width = 120
        '
        'dgcLogHost
        '
        Me.dgcLogHost.HeaderText = "Host"
        Me.dgcLogHost.Name = "dgcLogHost"
        Me.dgcLogHost.ReadOnly = True
        Me.dgcLogHost.Width = 120
        '
        'dgcLogIP
        '
        Me.dgcLogIP.HeaderText = "Source IP"
        Me.dgcLogIP.Name = "dgcLogIP"
        Me.dgcLogIP.ReadOnly = True
        Me.dgcLogIP.Width = 120
        '
        'dgcLogCapID
        '
        Me.dgcLogCapID.HeaderText = "CAP Identifier"
        Me.dgcLogCapID.Name = "dgcLogCapID"
        Me.dgcLogCapID.ReadOnly = True
        Me.dgcLogCapID.Width = 120
        '
        'dgcLogMsgID
        '
        Me.dgcLogMsgID.HeaderText = "Message ID"
        Me.dgcLogMsgID.Name = "dgcLogMsgID"
        Me.dgcLogMsgID.ReadOnly = True
        '
        'dgcLogMsg
        '
        Me.dgcLogMsg.HeaderText = "Message"
        Me.dgcLogMsg.MinimumWidth = 250
        Me.dgcLogMsg.Name = "dgcLogMsg"
        Me.dgcLogMsg.ReadOnly = True
        Me.dgcLogMsg.Width = 250
        '
        'dgcLogBlank
        '
        Me.dgcLogBlank.HeaderText = ""
        Me.dgcLogBlank.MinimumWidth = 2
        Me.dgcLogBlank.Name = "dgcLogBlank"
        Me.dgcLogBlank.ReadOnly = True
        Me.dgcLogBlank.Width = 2
        '
        'TimerBeaconCheck
        '
        Me.TimerBeaconCheck.Interval = 4000
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(901, 592)
        Me.Controls.Add(Me.SCMain)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Name = "frmMain"
        Me.Text = "CAP Debugger"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.SCMain.Panel1.ResumeLayout(False)
        Me.SCMain.Panel1.PerformLayout()
        Me.SCMain.Panel2.ResumeLayout(False)
        Me.SCMain.ResumeLayout(False)
        CType(Me.dgDevice, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dgLog, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents SCMain As System.Windows.Forms.SplitContainer
    Friend WithEvents dgDevice As System.Windows.Forms.DataGridView
    Friend WithEvents TimerBeaconCheck As System.Windows.Forms.Timer
    Friend WithEvents StatusMsg As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents tsbNew As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbSave As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsbStart As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbStop As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbPause As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsbSettings As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbRestart As System.Windows.Forms.ToolStripButton
    Friend WithEvents StatusIP As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents tsbChangeDevices As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsbStopAll As System.Windows.Forms.ToolStripButton
    Friend WithEvents dgLog As System.Windows.Forms.DataGridView
    Friend WithEvents dgcLogNum As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dgcLogTime As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dgcLogHost As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dgcLogIP As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dgcLogCapID As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dgcLogMsgID As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dgcLogMsg As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dgcLogBlank As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dgcDevKey As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dgcDevCheck As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents dgcDevBroad As System.Windows.Forms.DataGridViewImageColumn
    Friend WithEvents dgcDevMulti As System.Windows.Forms.DataGridViewImageColumn
    Friend WithEvents dgcDevDebug As System.Windows.Forms.DataGridViewImageColumn
    Friend WithEvents dgcDevDest As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dgcDevMac As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dgcDevName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dgcDevIP As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dgcDevType As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents SFD1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsbAbout As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbCaptureAll As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator

End Class
