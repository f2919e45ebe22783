<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmFirmware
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
      Me.gbDevice = New System.Windows.Forms.GroupBox()
      Me.lblReplaceMsg = New System.Windows.Forms.Label()
      Me.lblDeviceMsg = New System.Windows.Forms.Label()
      Me.cmdAddDevice = New System.Windows.Forms.Button()
      Me.cmdNoneDevice = New System.Windows.Forms.Button()
      Me.cmdAllDevice = New System.Windows.Forms.Button()
      Me.lvDevice = New System.Windows.Forms.ListView()
      Me.chDevName = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
      Me.chDevMac = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
      Me.chDevAddr = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
      Me.chDevType = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
      Me.chDevChannels = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
      Me.chDevVers = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
      Me.gbFile = New System.Windows.Forms.GroupBox()
      Me.cmdBrowse = New System.Windows.Forms.Button()
      Me.txtFile = New System.Windows.Forms.TextBox()
      Me.cboMode = New System.Windows.Forms.ComboBox()
      Me.lblMode = New System.Windows.Forms.Label()
      Me.gbProgram = New System.Windows.Forms.GroupBox()
      Me.cmdChangeFile = New System.Windows.Forms.Button()
      Me.cmdRemoveAll = New System.Windows.Forms.Button()
      Me.cmdRemove = New System.Windows.Forms.Button()
      Me.lvProgram = New System.Windows.Forms.ListView()
      Me.chProgID = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
      Me.chProgType = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
      Me.chProgFile = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
      Me.chProgStatus = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
      Me.cmdProgram = New System.Windows.Forms.Button()
      Me.cmdStop = New System.Windows.Forms.Button()
      Me.cmdClose = New System.Windows.Forms.Button()
      Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
      Me.StatusLabelMsg = New System.Windows.Forms.ToolStripStatusLabel()
      Me.StatusLabelReset = New System.Windows.Forms.ToolStripStatusLabel()
      Me.pb1 = New System.Windows.Forms.ToolStripProgressBar()
      Me.gbIPAddress = New System.Windows.Forms.GroupBox()
      Me.lblIPNote = New System.Windows.Forms.Label()
      Me.cboDevType = New System.Windows.Forms.ComboBox()
      Me.cmdAddIP = New System.Windows.Forms.Button()
      Me.txtIP = New System.Windows.Forms.TextBox()
      Me.lblIPMsg = New System.Windows.Forms.Label()
      Me.lblMainMsg = New System.Windows.Forms.Label()
      Me.OFD1 = New System.Windows.Forms.OpenFileDialog()
      Me.TimerFlash = New System.Windows.Forms.Timer(Me.components)
      Me.StepList1 = New StepListControl.StepList()
      Me.cmdCancel = New System.Windows.Forms.Button()
      Me.chkKeepAlive = New System.Windows.Forms.CheckBox()
      Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
      Me.gbDevice.SuspendLayout
      Me.gbFile.SuspendLayout
      Me.gbProgram.SuspendLayout
      Me.StatusStrip1.SuspendLayout
      Me.gbIPAddress.SuspendLayout
      Me.SuspendLayout
      '
      'gbDevice
      '
      Me.gbDevice.Controls.Add(Me.lblReplaceMsg)
      Me.gbDevice.Controls.Add(Me.lblDeviceMsg)
      Me.gbDevice.Controls.Add(Me.cmdAddDevice)
      Me.gbDevice.Controls.Add(Me.cmdNoneDevice)
      Me.gbDevice.Controls.Add(Me.cmdAllDevice)
      Me.gbDevice.Controls.Add(Me.lvDevice)
      Me.gbDevice.Location = New System.Drawing.Point(12, 101)
      Me.gbDevice.Name = "gbDevice"
      Me.gbDevice.Size = New System.Drawing.Size(703, 198)
      Me.gbDevice.TabIndex = 2
      Me.gbDevice.TabStop = false
      Me.gbDevice.Text = "Program By Available Devices"
      '
      'lblReplaceMsg
      '
      Me.lblReplaceMsg.Location = New System.Drawing.Point(320, 20)
      Me.lblReplaceMsg.Name = "lblReplaceMsg"
      Me.lblReplaceMsg.Size = New System.Drawing.Size(154, 20)
      Me.lblReplaceMsg.TabIndex = 5
      Me.lblReplaceMsg.Text = "* Replacement Pending"
      Me.lblReplaceMsg.TextAlign = System.Drawing.ContentAlignment.MiddleRight
      Me.lblReplaceMsg.Visible = false
      '
      'lblDeviceMsg
      '
      Me.lblDeviceMsg.Location = New System.Drawing.Point(16, 19)
      Me.lblDeviceMsg.Name = "lblDeviceMsg"
      Me.lblDeviceMsg.Size = New System.Drawing.Size(294, 23)
      Me.lblDeviceMsg.TabIndex = 4
      Me.lblDeviceMsg.Text = "Check and add devices to receive this file:"
      Me.lblDeviceMsg.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
      '
      'cmdAddDevice
      '
      Me.cmdAddDevice.Location = New System.Drawing.Point(622, 19)
      Me.cmdAddDevice.Name = "cmdAddDevice"
      Me.cmdAddDevice.Size = New System.Drawing.Size(65, 23)
      Me.cmdAddDevice.TabIndex = 3
      Me.cmdAddDevice.Text = "A&dd"
      '
      'cmdNoneDevice
      '
      Me.cmdNoneDevice.Location = New System.Drawing.Point(551, 19)
      Me.cmdNoneDevice.Name = "cmdNoneDevice"
      Me.cmdNoneDevice.Size = New System.Drawing.Size(65, 23)
      Me.cmdNoneDevice.TabIndex = 1
      Me.cmdNoneDevice.Text = "&None"
      '
      'cmdAllDevice
      '
      Me.cmdAllDevice.Location = New System.Drawing.Point(480, 19)
      Me.cmdAllDevice.Name = "cmdAllDevice"
      Me.cmdAllDevice.Size = New System.Drawing.Size(65, 23)
      Me.cmdAllDevice.TabIndex = 0
      Me.cmdAllDevice.Text = "&All"
      '
      'lvDevice
      '
      Me.lvDevice.CheckBoxes = true
      Me.lvDevice.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chDevName, Me.chDevMac, Me.chDevAddr, Me.chDevType, Me.chDevChannels, Me.chDevVers})
      Me.lvDevice.FullRowSelect = true
      Me.lvDevice.HideSelection = false
      Me.lvDevice.Location = New System.Drawing.Point(16, 48)
      Me.lvDevice.MultiSelect = false
      Me.lvDevice.Name = "lvDevice"
      Me.lvDevice.Size = New System.Drawing.Size(671, 140)
      Me.lvDevice.TabIndex = 2
      Me.lvDevice.UseCompatibleStateImageBehavior = false
      Me.lvDevice.View = System.Windows.Forms.View.Details
      '
      'chDevName
      '
      Me.chDevName.Text = "Name"
      Me.chDevName.Width = 160
      '
      'chDevMac
      '
      Me.chDevMac.Text = "MAC Address"
      Me.chDevMac.Width = 121
      '
      'chDevAddr
      '
      Me.chDevAddr.Text = "IP Address"
      Me.chDevAddr.Width = 113
      '
      'chDevType
      '
      Me.chDevType.Text = "Type"
      Me.chDevType.Width = 130
      '
      'chDevChannels
      '
      Me.chDevChannels.Text = "Channels"
      Me.chDevChannels.Width = 63
      '
      'chDevVers
      '
      Me.chDevVers.Text = "Version"
      Me.chDevVers.Width = 80
      '
      'gbFile
      '
      Me.gbFile.Controls.Add(Me.cmdBrowse)
      Me.gbFile.Controls.Add(Me.txtFile)
      Me.gbFile.Location = New System.Drawing.Point(13, 43)
      Me.gbFile.Name = "gbFile"
      Me.gbFile.Size = New System.Drawing.Size(703, 52)
      Me.gbFile.TabIndex = 0
      Me.gbFile.TabStop = false
      Me.gbFile.Text = "Firmware File"
      '
      'cmdBrowse
      '
      Me.cmdBrowse.Image = My.Resources.Resources.OpenFolderSmall
      Me.cmdBrowse.Location = New System.Drawing.Point(657, 14)
      Me.cmdBrowse.Name = "cmdBrowse"
      Me.cmdBrowse.Size = New System.Drawing.Size(30, 30)
      Me.cmdBrowse.TabIndex = 1
      '
      'txtFile
      '
      Me.txtFile.Location = New System.Drawing.Point(16, 19)
      Me.txtFile.Name = "txtFile"
      Me.txtFile.Size = New System.Drawing.Size(630, 20)
      Me.txtFile.TabIndex = 0
      '
      'cboMode
      '
      Me.cboMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
      Me.cboMode.FormattingEnabled = true
      Me.cboMode.Location = New System.Drawing.Point(571, 10)
      Me.cboMode.Name = "cboMode"
      Me.cboMode.Size = New System.Drawing.Size(146, 21)
      Me.cboMode.TabIndex = 1
      '
      'lblMode
      '
      Me.lblMode.Location = New System.Drawing.Point(480, 10)
      Me.lblMode.Name = "lblMode"
      Me.lblMode.Size = New System.Drawing.Size(85, 21)
      Me.lblMode.TabIndex = 9
      Me.lblMode.Text = "Program By:"
      Me.lblMode.TextAlign = System.Drawing.ContentAlignment.MiddleRight
      '
      'gbProgram
      '
      Me.gbProgram.Controls.Add(Me.chkKeepAlive)
      Me.gbProgram.Controls.Add(Me.cmdChangeFile)
      Me.gbProgram.Controls.Add(Me.cmdRemoveAll)
      Me.gbProgram.Controls.Add(Me.cmdRemove)
      Me.gbProgram.Controls.Add(Me.lvProgram)
      Me.gbProgram.Controls.Add(Me.cmdProgram)
      Me.gbProgram.Controls.Add(Me.cmdStop)
      Me.gbProgram.Location = New System.Drawing.Point(12, 305)
      Me.gbProgram.Name = "gbProgram"
      Me.gbProgram.Size = New System.Drawing.Size(703, 194)
      Me.gbProgram.TabIndex = 4
      Me.gbProgram.TabStop = false
      Me.gbProgram.Text = "Programming List"
      '
      'cmdChangeFile
      '
      Me.cmdChangeFile.Location = New System.Drawing.Point(304, 15)
      Me.cmdChangeFile.Name = "cmdChangeFile"
      Me.cmdChangeFile.Size = New System.Drawing.Size(77, 23)
      Me.cmdChangeFile.TabIndex = 2
      Me.cmdChangeFile.Text = "Change &File"
      Me.cmdChangeFile.UseVisualStyleBackColor = true
      '
      'cmdRemoveAll
      '
      Me.cmdRemoveAll.Location = New System.Drawing.Point(470, 15)
      Me.cmdRemoveAll.Name = "cmdRemoveAll"
      Me.cmdRemoveAll.Size = New System.Drawing.Size(77, 23)
      Me.cmdRemoveAll.TabIndex = 4
      Me.cmdRemoveAll.Text = "Re&move All"
      Me.cmdRemoveAll.UseVisualStyleBackColor = true
      '
      'cmdRemove
      '
      Me.cmdRemove.Location = New System.Drawing.Point(387, 15)
      Me.cmdRemove.Name = "cmdRemove"
      Me.cmdRemove.Size = New System.Drawing.Size(77, 23)
      Me.cmdRemove.TabIndex = 3
      Me.cmdRemove.Text = "&Remove"
      Me.cmdRemove.UseVisualStyleBackColor = true
      '
      'lvProgram
      '
      Me.lvProgram.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chProgID, Me.chProgType, Me.chProgFile, Me.chProgStatus})
      Me.lvProgram.FullRowSelect = true
      Me.lvProgram.HideSelection = false
      Me.lvProgram.Location = New System.Drawing.Point(16, 44)
      Me.lvProgram.Name = "lvProgram"
      Me.lvProgram.Size = New System.Drawing.Size(671, 140)
      Me.lvProgram.TabIndex = 1
      Me.lvProgram.UseCompatibleStateImageBehavior = false
      Me.lvProgram.View = System.Windows.Forms.View.Details
      '
      'chProgID
      '
      Me.chProgID.Text = "Device"
      Me.chProgID.Width = 139
      '
      'chProgType
      '
      Me.chProgType.Text = "Type"
      Me.chProgType.Width = 130
      '
      'chProgFile
      '
      Me.chProgFile.Text = "File"
      Me.chProgFile.Width = 167
      '
      'chProgStatus
      '
      Me.chProgStatus.Text = "Status"
      Me.chProgStatus.Width = 231
      '
      'cmdProgram
      '
      Me.cmdProgram.Font = New System.Drawing.Font("Arial", 8.25!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic),System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0,Byte))
      Me.cmdProgram.Location = New System.Drawing.Point(598, 15)
      Me.cmdProgram.Name = "cmdProgram"
      Me.cmdProgram.Size = New System.Drawing.Size(89, 23)
      Me.cmdProgram.TabIndex = 5
      Me.cmdProgram.Text = "&Program"
      '
      'cmdStop
      '
      Me.cmdStop.Location = New System.Drawing.Point(598, 15)
      Me.cmdStop.Name = "cmdStop"
      Me.cmdStop.Size = New System.Drawing.Size(89, 23)
      Me.cmdStop.TabIndex = 6
      Me.cmdStop.Text = "&Stop"
      '
      'cmdClose
      '
      Me.cmdClose.Location = New System.Drawing.Point(284, 503)
      Me.cmdClose.Name = "cmdClose"
      Me.cmdClose.Size = New System.Drawing.Size(75, 23)
      Me.cmdClose.TabIndex = 5
      Me.cmdClose.Text = "Cl&ose"
      '
      'StatusStrip1
      '
      Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StatusLabelMsg, Me.StatusLabelReset, Me.pb1})
      Me.StatusStrip1.Location = New System.Drawing.Point(0, 530)
      Me.StatusStrip1.Name = "StatusStrip1"
      Me.StatusStrip1.Size = New System.Drawing.Size(729, 22)
      Me.StatusStrip1.SizingGrip = false
      Me.StatusStrip1.TabIndex = 7
      Me.StatusStrip1.Text = "StatusStrip1"
      '
      'StatusLabelMsg
      '
      Me.StatusLabelMsg.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
      Me.StatusLabelMsg.Name = "StatusLabelMsg"
      Me.StatusLabelMsg.Size = New System.Drawing.Size(556, 17)
      Me.StatusLabelMsg.Spring = true
      Me.StatusLabelMsg.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
      '
      'StatusLabelReset
      '
      Me.StatusLabelReset.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
      Me.StatusLabelReset.Name = "StatusLabelReset"
      Me.StatusLabelReset.Size = New System.Drawing.Size(56, 17)
      Me.StatusLabelReset.Text = "Resetting"
      '
      'pb1
      '
      Me.pb1.Name = "pb1"
      Me.pb1.Size = New System.Drawing.Size(100, 16)
      '
      'gbIPAddress
      '
      Me.gbIPAddress.Controls.Add(Me.lblIPNote)
      Me.gbIPAddress.Controls.Add(Me.cboDevType)
      Me.gbIPAddress.Controls.Add(Me.cmdAddIP)
      Me.gbIPAddress.Controls.Add(Me.txtIP)
      Me.gbIPAddress.Controls.Add(Me.lblIPMsg)
      Me.gbIPAddress.Location = New System.Drawing.Point(12, 101)
      Me.gbIPAddress.Name = "gbIPAddress"
      Me.gbIPAddress.Size = New System.Drawing.Size(703, 198)
      Me.gbIPAddress.TabIndex = 3
      Me.gbIPAddress.TabStop = false
      Me.gbIPAddress.Text = "Program By Known IP Addresses"
      '
      'lblIPNote
      '
      Me.lblIPNote.Location = New System.Drawing.Point(108, 128)
      Me.lblIPNote.Name = "lblIPNote"
      Me.lblIPNote.Size = New System.Drawing.Size(504, 53)
      Me.lblIPNote.TabIndex = 4
      Me.lblIPNote.Text = "Note:  To ensure proper programming, extra caution should be taken that the corre"& _ 
          "ct addresses are entered and that they are not in use by more than a single devi"& _ 
          "ce."
      Me.lblIPNote.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
      '
      'cboDevType
      '
      Me.cboDevType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
      Me.cboDevType.Location = New System.Drawing.Point(324, 93)
      Me.cboDevType.Name = "cboDevType"
      Me.cboDevType.Size = New System.Drawing.Size(242, 21)
      Me.cboDevType.TabIndex = 1
      '
      'cmdAddIP
      '
      Me.cmdAddIP.Location = New System.Drawing.Point(572, 92)
      Me.cmdAddIP.Name = "cmdAddIP"
      Me.cmdAddIP.Size = New System.Drawing.Size(75, 23)
      Me.cmdAddIP.TabIndex = 2
      Me.cmdAddIP.Text = "A&dd"
      '
      'txtIP
      '
      Me.txtIP.Location = New System.Drawing.Point(56, 93)
      Me.txtIP.MaxLength = 15
      Me.txtIP.Name = "txtIP"
      Me.txtIP.Size = New System.Drawing.Size(258, 20)
      Me.txtIP.TabIndex = 0
      '
      'lblIPMsg
      '
      Me.lblIPMsg.Location = New System.Drawing.Point(108, 27)
      Me.lblIPMsg.Name = "lblIPMsg"
      Me.lblIPMsg.Size = New System.Drawing.Size(504, 53)
      Me.lblIPMsg.TabIndex = 3
      Me.lblIPMsg.Text = "If the device you want to program is not available, but you know its IP address a"& _ 
          "nd device type, you may enter them below and add them to the Programming List."
      Me.lblIPMsg.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
      '
      'lblMainMsg
      '
      Me.lblMainMsg.Location = New System.Drawing.Point(12, 504)
      Me.lblMainMsg.Name = "lblMainMsg"
      Me.lblMainMsg.Size = New System.Drawing.Size(505, 21)
      Me.lblMainMsg.TabIndex = 10
      Me.lblMainMsg.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
      '
      'TimerFlash
      '
      Me.TimerFlash.Interval = 3000
      '
      'StepList1
      '
      Me.StepList1.ListDisabled = false
      Me.StepList1.Location = New System.Drawing.Point(70, 5)
      Me.StepList1.Name = "StepList1"
      Me.StepList1.Size = New System.Drawing.Size(386, 30)
      Me.StepList1.TabIndex = 8
      Me.StepList1.Visible = false
      '
      'cmdCancel
      '
      Me.cmdCancel.Location = New System.Drawing.Point(369, 503)
      Me.cmdCancel.Name = "cmdCancel"
      Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
      Me.cmdCancel.TabIndex = 6
      Me.cmdCancel.Text = "&Cancel"
      Me.cmdCancel.Visible = false
      '
      'chkKeepAlive
      '
      Me.chkKeepAlive.AutoSize = true
      Me.chkKeepAlive.Location = New System.Drawing.Point(16, 21)
      Me.chkKeepAlive.Name = "chkKeepAlive"
      Me.chkKeepAlive.Size = New System.Drawing.Size(225, 17)
      Me.chkKeepAlive.TabIndex = 0
      Me.chkKeepAlive.Text = "Send SSH Keep Alives while programming"
      '
      'frmFirmware
      '
      Me.AutoScaleDimensions = New System.Drawing.SizeF(6!, 13!)
      Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
      Me.ClientSize = New System.Drawing.Size(729, 552)
      Me.Controls.Add(Me.cmdCancel)
      Me.Controls.Add(Me.StepList1)
      Me.Controls.Add(Me.StatusStrip1)
      Me.Controls.Add(Me.cmdClose)
      Me.Controls.Add(Me.gbProgram)
      Me.Controls.Add(Me.lblMode)
      Me.Controls.Add(Me.cboMode)
      Me.Controls.Add(Me.gbFile)
      Me.Controls.Add(Me.lblMainMsg)
      Me.Controls.Add(Me.gbDevice)
      Me.Controls.Add(Me.gbIPAddress)
      Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
      Me.MaximizeBox = false
      Me.MinimizeBox = false
      Me.Name = "frmFirmware"
      Me.ShowInTaskbar = false
      Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
      Me.Text = "Program Firmware"
      Me.gbDevice.ResumeLayout(false)
      Me.gbFile.ResumeLayout(false)
      Me.gbFile.PerformLayout
      Me.gbProgram.ResumeLayout(false)
      Me.gbProgram.PerformLayout
      Me.StatusStrip1.ResumeLayout(false)
      Me.StatusStrip1.PerformLayout
      Me.gbIPAddress.ResumeLayout(false)
      Me.gbIPAddress.PerformLayout
      Me.ResumeLayout(false)
      Me.PerformLayout

End Sub
   Friend WithEvents gbDevice As System.Windows.Forms.GroupBox
   Friend WithEvents cmdNoneDevice As System.Windows.Forms.Button
   Friend WithEvents cmdAllDevice As System.Windows.Forms.Button
   Friend WithEvents lvDevice As System.Windows.Forms.ListView
   Friend WithEvents chDevName As System.Windows.Forms.ColumnHeader
   Friend WithEvents chDevMac As System.Windows.Forms.ColumnHeader
   Friend WithEvents chDevAddr As System.Windows.Forms.ColumnHeader
   Friend WithEvents chDevType As System.Windows.Forms.ColumnHeader
   Friend WithEvents chDevChannels As System.Windows.Forms.ColumnHeader
   Friend WithEvents chDevVers As System.Windows.Forms.ColumnHeader
   Friend WithEvents gbFile As System.Windows.Forms.GroupBox
   Friend WithEvents cmdBrowse As System.Windows.Forms.Button
   Friend WithEvents txtFile As System.Windows.Forms.TextBox
   Friend WithEvents cmdAddDevice As System.Windows.Forms.Button
   Friend WithEvents cboMode As System.Windows.Forms.ComboBox
   Friend WithEvents lblMode As System.Windows.Forms.Label
   Friend WithEvents gbProgram As System.Windows.Forms.GroupBox
   Friend WithEvents cmdProgram As System.Windows.Forms.Button
   Friend WithEvents lvProgram As System.Windows.Forms.ListView
   Friend WithEvents cmdClose As System.Windows.Forms.Button
   Friend WithEvents lblDeviceMsg As System.Windows.Forms.Label
   Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
   Friend WithEvents StatusLabelMsg As System.Windows.Forms.ToolStripStatusLabel
   Friend WithEvents pb1 As System.Windows.Forms.ToolStripProgressBar
   Friend WithEvents gbIPAddress As System.Windows.Forms.GroupBox
   Friend WithEvents cboDevType As System.Windows.Forms.ComboBox
   Friend WithEvents cmdAddIP As System.Windows.Forms.Button
   Friend WithEvents txtIP As System.Windows.Forms.TextBox
   Friend WithEvents lblIPMsg As System.Windows.Forms.Label
   Friend WithEvents cmdRemove As System.Windows.Forms.Button
   Friend WithEvents lblIPNote As System.Windows.Forms.Label
   Friend WithEvents lblMainMsg As System.Windows.Forms.Label
   Friend WithEvents cmdStop As System.Windows.Forms.Button
   Friend WithEvents chProgID As System.Windows.Forms.ColumnHeader
   Friend WithEvents chProgType As System.Windows.Forms.ColumnHeader
   Friend WithEvents chProgFile As System.Windows.Forms.ColumnHeader
   Friend WithEvents chProgStatus As System.Windows.Forms.ColumnHeader
   Friend WithEvents OFD1 As System.Windows.Forms.OpenFileDialog
   Friend WithEvents TimerFlash As System.Windows.Forms.Timer
   Friend WithEvents StatusLabelReset As System.Windows.Forms.ToolStripStatusLabel
   Friend WithEvents cmdRemoveAll As System.Windows.Forms.Button
   Friend WithEvents cmdChangeFile As System.Windows.Forms.Button
   Friend WithEvents lblReplaceMsg As System.Windows.Forms.Label
   Friend WithEvents StepList1 As StepListControl.StepList
   Friend WithEvents cmdCancel As System.Windows.Forms.Button
   Friend WithEvents chkKeepAlive As System.Windows.Forms.CheckBox
   Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
End Class
