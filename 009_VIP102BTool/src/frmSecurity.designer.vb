<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSecurity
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
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.TabSystem = New System.Windows.Forms.TabPage
        Me.gbGlobal = New System.Windows.Forms.GroupBox
        Me.chkGlobalDefault = New System.Windows.Forms.CheckBox
        Me.cmdGlobalNone = New System.Windows.Forms.Button
        Me.cmdGlobalAll = New System.Windows.Forms.Button
        Me.gbMain = New System.Windows.Forms.GroupBox
        Me.lblMainMsg = New System.Windows.Forms.Label
        Me.cmdMainRemove = New System.Windows.Forms.Button
        Me.cmdMainEnable = New System.Windows.Forms.Button
        Me.lblMainStatus = New System.Windows.Forms.Label
        Me.TabDefaults = New System.Windows.Forms.TabPage
        Me.gbDefaultChannels = New System.Windows.Forms.GroupBox
        Me.chkDefUserOverPort = New System.Windows.Forms.CheckBox
        Me.chkDefRequireID = New System.Windows.Forms.CheckBox
        Me.chkDefAllowOverride = New System.Windows.Forms.CheckBox
        Me.gbDefaultPermissions = New System.Windows.Forms.GroupBox
        Me.chkDefAcceptInsecure = New System.Windows.Forms.CheckBox
        Me.chkHideGlobal = New System.Windows.Forms.CheckBox
        Me.chkDefDestGroup = New System.Windows.Forms.CheckBox
        Me.chkDefDestChannel = New System.Windows.Forms.CheckBox
        Me.chkDefSourceChannel = New System.Windows.Forms.CheckBox
        Me.chkDefSourceUser = New System.Windows.Forms.CheckBox
        Me.gbDefaultUsers = New System.Windows.Forms.GroupBox
        Me.cboDefUserType = New System.Windows.Forms.ComboBox
        Me.lblDefUserType = New System.Windows.Forms.Label
        Me.cboPasswdLength = New System.Windows.Forms.ComboBox
        Me.cboPinLength = New System.Windows.Forms.ComboBox
        Me.lblPasswdLength = New System.Windows.Forms.Label
        Me.lblPinLength = New System.Windows.Forms.Label
        Me.TabUsers = New System.Windows.Forms.TabPage
        Me.cmdDeleteAllUser = New System.Windows.Forms.Button
        Me.cmdDeleteUser = New System.Windows.Forms.Button
        Me.cmdEditUser = New System.Windows.Forms.Button
        Me.cmdAddUser = New System.Windows.Forms.Button
        Me.lvUsers = New System.Windows.Forms.ListView
        Me.chImage = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.chSecureID = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.chDesc = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.chType = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.chPIN = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.TabDevCleanup = New System.Windows.Forms.TabPage
        Me.lblDeviceMsg = New System.Windows.Forms.Label
        Me.cmdDeviceDelete = New System.Windows.Forms.Button
        Me.cmdDeviceNone = New System.Windows.Forms.Button
        Me.cmdDeviceAll = New System.Windows.Forms.Button
        Me.lvDevice = New System.Windows.Forms.ListView
        Me.chDevMac = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.chDevName = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.chDevType = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.TabGroupsCleanup = New System.Windows.Forms.TabPage
        Me.lblGroupsMsg = New System.Windows.Forms.Label
        Me.cmdGroupsDelete = New System.Windows.Forms.Button
        Me.cmdGroupsNone = New System.Windows.Forms.Button
        Me.cmdGroupsAll = New System.Windows.Forms.Button
        Me.lvGroups = New System.Windows.Forms.ListView
        Me.cmdClose = New System.Windows.Forms.Button
        Me.TabControl1.SuspendLayout()
        Me.TabSystem.SuspendLayout()
        Me.gbGlobal.SuspendLayout()
        Me.gbMain.SuspendLayout()
        Me.TabDefaults.SuspendLayout()
        Me.gbDefaultChannels.SuspendLayout()
        Me.gbDefaultPermissions.SuspendLayout()
        Me.gbDefaultUsers.SuspendLayout()
        Me.TabUsers.SuspendLayout()
        Me.TabDevCleanup.SuspendLayout()
        Me.TabGroupsCleanup.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabSystem)
        Me.TabControl1.Controls.Add(Me.TabDefaults)
        Me.TabControl1.Controls.Add(Me.TabUsers)
        Me.TabControl1.Controls.Add(Me.TabDevCleanup)
        Me.TabControl1.Controls.Add(Me.TabGroupsCleanup)
        Me.TabControl1.Location = New System.Drawing.Point(12, 12)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(660, 462)
        Me.TabControl1.TabIndex = 0
        '
        'TabSystem
        '
        Me.TabSystem.Controls.Add(Me.gbGlobal)
        Me.TabSystem.Controls.Add(Me.gbMain)
        Me.TabSystem.Location = New System.Drawing.Point(4, 22)
        Me.TabSystem.Name = "TabSystem"
        Me.TabSystem.Size = New System.Drawing.Size(652, 436)
        Me.TabSystem.TabIndex = 0
        Me.TabSystem.Text = "System"
        '
        'gbGlobal
        '
        Me.gbGlobal.Controls.Add(Me.chkGlobalDefault)
        Me.gbGlobal.Controls.Add(Me.cmdGlobalNone)
        Me.gbGlobal.Controls.Add(Me.cmdGlobalAll)
        Me.gbGlobal.Location = New System.Drawing.Point(16, 183)
        Me.gbGlobal.Name = "gbGlobal"
        Me.gbGlobal.Size = New System.Drawing.Size(618, 235)
        Me.gbGlobal.TabIndex = 1
        Me.gbGlobal.TabStop = False
        '
        'chkGlobalDefault
        '
        Me.chkGlobalDefault.AutoSize = True
        Me.chkGlobalDefault.Location = New System.Drawing.Point(198, 163)
        Me.chkGlobalDefault.Name = "chkGlobalDefault"
        Me.chkGlobalDefault.Size = New System.Drawing.Size(222, 17)
        Me.chkGlobalDefault.TabIndex = 2
        Me.chkGlobalDefault.Text = "Make this the default option for new items"
        '
        'cmdGlobalNone
        '
        Me.cmdGlobalNone.Location = New System.Drawing.Point(162, 111)
        Me.cmdGlobalNone.Name = "cmdGlobalNone"
        Me.cmdGlobalNone.Size = New System.Drawing.Size(295, 23)
        Me.cmdGlobalNone.TabIndex = 1
        Me.cmdGlobalNone.Text = "Set all dialing to be prevented"
        Me.cmdGlobalNone.UseVisualStyleBackColor = True
        '
        'cmdGlobalAll
        '
        Me.cmdGlobalAll.Location = New System.Drawing.Point(162, 67)
        Me.cmdGlobalAll.Name = "cmdGlobalAll"
        Me.cmdGlobalAll.Size = New System.Drawing.Size(295, 23)
        Me.cmdGlobalAll.TabIndex = 0
        Me.cmdGlobalAll.Text = "Set all dialing to be allowed"
        Me.cmdGlobalAll.UseVisualStyleBackColor = True
        '
        'gbMain
        '
        Me.gbMain.Controls.Add(Me.lblMainMsg)
        Me.gbMain.Controls.Add(Me.cmdMainRemove)
        Me.gbMain.Controls.Add(Me.cmdMainEnable)
        Me.gbMain.Controls.Add(Me.lblMainStatus)
        Me.gbMain.Location = New System.Drawing.Point(16, 15)
        Me.gbMain.Name = "gbMain"
        Me.gbMain.Size = New System.Drawing.Size(618, 153)
        Me.gbMain.TabIndex = 0
        Me.gbMain.TabStop = False
        '
        'lblMainMsg
        '
        Me.lblMainMsg.Location = New System.Drawing.Point(17, 100)
        Me.lblMainMsg.Name = "lblMainMsg"
        Me.lblMainMsg.Padding = New System.Windows.Forms.Padding(10, 0, 10, 0)
        Me.lblMainMsg.Size = New System.Drawing.Size(584, 38)
        Me.lblMainMsg.TabIndex = 3
        Me.lblMainMsg.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmdMainRemove
        '
        Me.cmdMainRemove.Location = New System.Drawing.Point(323, 61)
        Me.cmdMainRemove.Name = "cmdMainRemove"
        Me.cmdMainRemove.Size = New System.Drawing.Size(139, 23)
        Me.cmdMainRemove.TabIndex = 1
        Me.cmdMainRemove.Text = "&Remove Security"
        '
        'cmdMainEnable
        '
        Me.cmdMainEnable.Location = New System.Drawing.Point(157, 61)
        Me.cmdMainEnable.Name = "cmdMainEnable"
        Me.cmdMainEnable.Size = New System.Drawing.Size(139, 23)
        Me.cmdMainEnable.TabIndex = 0
        Me.cmdMainEnable.Text = "&Enable Security"
        '
        'lblMainStatus
        '
        Me.lblMainStatus.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMainStatus.Location = New System.Drawing.Point(17, 25)
        Me.lblMainStatus.Name = "lblMainStatus"
        Me.lblMainStatus.Size = New System.Drawing.Size(584, 23)
        Me.lblMainStatus.TabIndex = 2
        Me.lblMainStatus.Text = "Security settings are not enabled for this system."
        Me.lblMainStatus.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'TabDefaults
        '
        Me.TabDefaults.Controls.Add(Me.gbDefaultChannels)
        Me.TabDefaults.Controls.Add(Me.gbDefaultPermissions)
        Me.TabDefaults.Controls.Add(Me.gbDefaultUsers)
        Me.TabDefaults.Location = New System.Drawing.Point(4, 22)
        Me.TabDefaults.Name = "TabDefaults"
        Me.TabDefaults.Size = New System.Drawing.Size(652, 436)
        Me.TabDefaults.TabIndex = 2
        Me.TabDefaults.Text = "Defaults"
        '
        'gbDefaultChannels
        '
        Me.gbDefaultChannels.Controls.Add(Me.chkDefUserOverPort)
        Me.gbDefaultChannels.Controls.Add(Me.chkDefRequireID)
        Me.gbDefaultChannels.Controls.Add(Me.chkDefAllowOverride)
        Me.gbDefaultChannels.Location = New System.Drawing.Point(341, 15)
        Me.gbDefaultChannels.Name = "gbDefaultChannels"
        Me.gbDefaultChannels.Size = New System.Drawing.Size(293, 153)
        Me.gbDefaultChannels.TabIndex = 1
        Me.gbDefaultChannels.TabStop = False
        Me.gbDefaultChannels.Text = "Source Channels"
        '
        'chkDefUserOverPort
        '
        Me.chkDefUserOverPort.Location = New System.Drawing.Point(20, 104)
        Me.chkDefUserOverPort.Name = "chkDefUserOverPort"
        Me.chkDefUserOverPort.Size = New System.Drawing.Size(253, 24)
        Me.chkDefUserOverPort.TabIndex = 2
        Me.chkDefUserOverPort.Text = "User settings override channel"
        '
        'chkDefRequireID
        '
        Me.chkDefRequireID.Location = New System.Drawing.Point(20, 67)
        Me.chkDefRequireID.Name = "chkDefRequireID"
        Me.chkDefRequireID.Size = New System.Drawing.Size(253, 24)
        Me.chkDefRequireID.TabIndex = 1
        Me.chkDefRequireID.Text = "User PIN is required"
        '
        'chkDefAllowOverride
        '
        Me.chkDefAllowOverride.Location = New System.Drawing.Point(20, 30)
        Me.chkDefAllowOverride.Name = "chkDefAllowOverride"
        Me.chkDefAllowOverride.Size = New System.Drawing.Size(253, 24)
        Me.chkDefAllowOverride.TabIndex = 0
        Me.chkDefAllowOverride.Text = "Allow override codes"
        '
        'gbDefaultPermissions
        '
        Me.gbDefaultPermissions.Controls.Add(Me.chkDefAcceptInsecure)
        Me.gbDefaultPermissions.Controls.Add(Me.chkHideGlobal)
        Me.gbDefaultPermissions.Controls.Add(Me.chkDefDestGroup)
        Me.gbDefaultPermissions.Controls.Add(Me.chkDefDestChannel)
        Me.gbDefaultPermissions.Controls.Add(Me.chkDefSourceChannel)
        Me.gbDefaultPermissions.Controls.Add(Me.chkDefSourceUser)
        Me.gbDefaultPermissions.Location = New System.Drawing.Point(16, 183)
        Me.gbDefaultPermissions.Name = "gbDefaultPermissions"
        Me.gbDefaultPermissions.Size = New System.Drawing.Size(618, 235)
        Me.gbDefaultPermissions.TabIndex = 2
        Me.gbDefaultPermissions.TabStop = False
        Me.gbDefaultPermissions.Text = "Default Permissions"
        '
        'chkDefAcceptInsecure
        '
        Me.chkDefAcceptInsecure.AutoSize = True
        Me.chkDefAcceptInsecure.Location = New System.Drawing.Point(27, 148)
        Me.chkDefAcceptInsecure.Name = "chkDefAcceptInsecure"
        Me.chkDefAcceptInsecure.Size = New System.Drawing.Size(333, 17)
        Me.chkDefAcceptInsecure.TabIndex = 4
        Me.chkDefAcceptInsecure.Text = "Allow new channels to be dialed by insecure devices if supported"
        '
        'chkHideGlobal
        '
        Me.chkHideGlobal.AutoSize = True
        Me.chkHideGlobal.Location = New System.Drawing.Point(27, 192)
        Me.chkHideGlobal.Name = "chkHideGlobal"
        Me.chkHideGlobal.Size = New System.Drawing.Size(228, 17)
        Me.chkHideGlobal.TabIndex = 5
        Me.chkHideGlobal.Text = "Hide unrestricted items from permission lists"
        '
        'chkDefDestGroup
        '
        Me.chkDefDestGroup.AutoSize = True
        Me.chkDefDestGroup.Location = New System.Drawing.Point(27, 96)
        Me.chkDefDestGroup.Name = "chkDefDestGroup"
        Me.chkDefDestGroup.Size = New System.Drawing.Size(257, 17)
        Me.chkDefDestGroup.TabIndex = 2
        Me.chkDefDestGroup.Text = "Allow new audio groups to be dialed by everyone"
        '
        'chkDefDestChannel
        '
        Me.chkDefDestChannel.AutoSize = True
        Me.chkDefDestChannel.Location = New System.Drawing.Point(27, 122)
        Me.chkDefDestChannel.Name = "chkDefDestChannel"
        Me.chkDefDestChannel.Size = New System.Drawing.Size(239, 17)
        Me.chkDefDestChannel.TabIndex = 3
        Me.chkDefDestChannel.Text = "Allow new channels to be dialed by everyone"
        '
        'chkDefSourceChannel
        '
        Me.chkDefSourceChannel.AutoSize = True
        Me.chkDefSourceChannel.Location = New System.Drawing.Point(27, 58)
        Me.chkDefSourceChannel.Name = "chkDefSourceChannel"
        Me.chkDefSourceChannel.Size = New System.Drawing.Size(198, 17)
        Me.chkDefSourceChannel.TabIndex = 1
        Me.chkDefSourceChannel.Text = "Allow new channels to dial everyone"
        '
        'chkDefSourceUser
        '
        Me.chkDefSourceUser.AutoSize = True
        Me.chkDefSourceUser.Location = New System.Drawing.Point(27, 32)
        Me.chkDefSourceUser.Name = "chkDefSourceUser"
        Me.chkDefSourceUser.Size = New System.Drawing.Size(180, 17)
        Me.chkDefSourceUser.TabIndex = 0
        Me.chkDefSourceUser.Text = "Allow new users to dial everyone"
        '
        'gbDefaultUsers
        '
        Me.gbDefaultUsers.Controls.Add(Me.cboDefUserType)
        Me.gbDefaultUsers.Controls.Add(Me.lblDefUserType)
        Me.gbDefaultUsers.Controls.Add(Me.cboPasswdLength)
        Me.gbDefaultUsers.Controls.Add(Me.cboPinLength)
        Me.gbDefaultUsers.Controls.Add(Me.lblPasswdLength)
        Me.gbDefaultUsers.Controls.Add(Me.lblPinLength)
        Me.gbDefaultUsers.Location = New System.Drawing.Point(16, 15)
        Me.gbDefaultUsers.Name = "gbDefaultUsers"
        Me.gbDefaultUsers.Size = New System.Drawing.Size(308, 153)
        Me.gbDefaultUsers.TabIndex = 0
        Me.gbDefaultUsers.TabStop = False
        Me.gbDefaultUsers.Text = "Users"
        '
        'cboDefUserType
        '
        Me.cboDefUserType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDefUserType.FormattingEnabled = True
        Me.cboDefUserType.Location = New System.Drawing.Point(156, 30)
        Me.cboDefUserType.Name = "cboDefUserType"
        Me.cboDefUserType.Size = New System.Drawing.Size(128, 21)
        Me.cboDefUserType.TabIndex = 0
        '
        'lblDefUserType
        '
        Me.lblDefUserType.Location = New System.Drawing.Point(24, 29)
        Me.lblDefUserType.Name = "lblDefUserType"
        Me.lblDefUserType.Size = New System.Drawing.Size(117, 23)
        Me.lblDefUserType.TabIndex = 3
        Me.lblDefUserType.Text = "Default User Type:"
        Me.lblDefUserType.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboPasswdLength
        '
        Me.cboPasswdLength.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboPasswdLength.FormattingEnabled = True
        Me.cboPasswdLength.Location = New System.Drawing.Point(156, 104)
        Me.cboPasswdLength.Name = "cboPasswdLength"
        Me.cboPasswdLength.Size = New System.Drawing.Size(128, 21)
        Me.cboPasswdLength.TabIndex = 2
        '
        'cboPinLength
        '
        Me.cboPinLength.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboPinLength.FormattingEnabled = True
        Me.cboPinLength.Location = New System.Drawing.Point(156, 67)
        Me.cboPinLength.Name = "cboPinLength"
        Me.cboPinLength.Size = New System.Drawing.Size(128, 21)
        Me.cboPinLength.TabIndex = 1
        '
        'lblPasswdLength
        '
        Me.lblPasswdLength.Location = New System.Drawing.Point(24, 103)
        Me.lblPasswdLength.Name = "lblPasswdLength"
        Me.lblPasswdLength.Size = New System.Drawing.Size(117, 23)
        Me.lblPasswdLength.TabIndex = 5
        Me.lblPasswdLength.Text = "Password Length:"
        Me.lblPasswdLength.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblPinLength
        '
        Me.lblPinLength.Location = New System.Drawing.Point(24, 66)
        Me.lblPinLength.Name = "lblPinLength"
        Me.lblPinLength.Size = New System.Drawing.Size(117, 23)
        Me.lblPinLength.TabIndex = 4
        Me.lblPinLength.Text = "PIN Length:"
        Me.lblPinLength.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TabUsers
        '
        Me.TabUsers.Controls.Add(Me.cmdDeleteAllUser)
        Me.TabUsers.Controls.Add(Me.cmdDeleteUser)
        Me.TabUsers.Controls.Add(Me.cmdEditUser)
        Me.TabUsers.Controls.Add(Me.cmdAddUser)
        Me.TabUsers.Controls.Add(Me.lvUsers)
        Me.TabUsers.Location = New System.Drawing.Point(4, 22)
        Me.TabUsers.Name = "TabUsers"
        Me.TabUsers.Size = New System.Drawing.Size(652, 436)
        Me.TabUsers.TabIndex = 1
        Me.TabUsers.Text = "Users"
        '
        'cmdDeleteAllUser
        '
        Me.cmdDeleteAllUser.Location = New System.Drawing.Point(426, 20)
        Me.cmdDeleteAllUser.Name = "cmdDeleteAllUser"
        Me.cmdDeleteAllUser.Size = New System.Drawing.Size(91, 23)
        Me.cmdDeleteAllUser.TabIndex = 4
        Me.cmdDeleteAllUser.Text = "Delete A&ll"
        Me.cmdDeleteAllUser.UseVisualStyleBackColor = True
        '
        'cmdDeleteUser
        '
        Me.cmdDeleteUser.Location = New System.Drawing.Point(329, 20)
        Me.cmdDeleteUser.Name = "cmdDeleteUser"
        Me.cmdDeleteUser.Size = New System.Drawing.Size(91, 23)
        Me.cmdDeleteUser.TabIndex = 3
        Me.cmdDeleteUser.Text = "&Delete"
        Me.cmdDeleteUser.UseVisualStyleBackColor = True
        '
        'cmdEditUser
        '
        Me.cmdEditUser.Location = New System.Drawing.Point(232, 20)
        Me.cmdEditUser.Name = "cmdEditUser"
        Me.cmdEditUser.Size = New System.Drawing.Size(91, 23)
        Me.cmdEditUser.TabIndex = 2
        Me.cmdEditUser.Text = "&Edit"
        Me.cmdEditUser.UseVisualStyleBackColor = True
        '
        'cmdAddUser
        '
        Me.cmdAddUser.Location = New System.Drawing.Point(135, 20)
        Me.cmdAddUser.Name = "cmdAddUser"
        Me.cmdAddUser.Size = New System.Drawing.Size(91, 23)
        Me.cmdAddUser.TabIndex = 0
        Me.cmdAddUser.Text = "&Add"
        Me.cmdAddUser.UseVisualStyleBackColor = True
        '
        'lvUsers
        '
        Me.lvUsers.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chImage, Me.chSecureID, Me.chDesc, Me.chType, Me.chPIN})
        Me.lvUsers.FullRowSelect = True
        Me.lvUsers.HideSelection = False
        Me.lvUsers.Location = New System.Drawing.Point(16, 58)
        Me.lvUsers.Name = "lvUsers"
        Me.lvUsers.Size = New System.Drawing.Size(618, 359)
        Me.lvUsers.TabIndex = 1
        Me.lvUsers.UseCompatibleStateImageBehavior = False
        Me.lvUsers.View = System.Windows.Forms.View.Details
        '
        'chImage
        '
        Me.chImage.Text = ""
        Me.chImage.Width = 30
        '
        'chSecureID
        '
        Me.chSecureID.Text = "Security ID"
        Me.chSecureID.Width = 97
        '
        'chDesc
        '
        Me.chDesc.Text = "Description"
        Me.chDesc.Width = 229
        '
        'chType
        '
        Me.chType.Text = "User Type"
        Me.chType.Width = 133
        '
        'chPIN
        '
        Me.chPIN.Text = "PIN"
        Me.chPIN.Width = 125
        '
        'TabDevCleanup
        '
        Me.TabDevCleanup.Controls.Add(Me.lblDeviceMsg)
        Me.TabDevCleanup.Controls.Add(Me.cmdDeviceDelete)
        Me.TabDevCleanup.Controls.Add(Me.cmdDeviceNone)
        Me.TabDevCleanup.Controls.Add(Me.cmdDeviceAll)
        Me.TabDevCleanup.Controls.Add(Me.lvDevice)
        Me.TabDevCleanup.Location = New System.Drawing.Point(4, 22)
        Me.TabDevCleanup.Name = "TabDevCleanup"
        Me.TabDevCleanup.Size = New System.Drawing.Size(652, 436)
        Me.TabDevCleanup.TabIndex = 3
        Me.TabDevCleanup.Text = "Device Cleanup"
        '
        'lblDeviceMsg
        '
        Me.lblDeviceMsg.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblDeviceMsg.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDeviceMsg.Location = New System.Drawing.Point(16, 21)
        Me.lblDeviceMsg.Name = "lblDeviceMsg"
        Me.lblDeviceMsg.Padding = New System.Windows.Forms.Padding(10)
        Me.lblDeviceMsg.Size = New System.Drawing.Size(618, 64)
        Me.lblDeviceMsg.TabIndex = 4
        Me.lblDeviceMsg.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmdDeviceDelete
        '
        Me.cmdDeviceDelete.Location = New System.Drawing.Point(559, 97)
        Me.cmdDeviceDelete.Name = "cmdDeviceDelete"
        Me.cmdDeviceDelete.Size = New System.Drawing.Size(75, 23)
        Me.cmdDeviceDelete.TabIndex = 3
        Me.cmdDeviceDelete.Text = "&Delete"
        Me.cmdDeviceDelete.UseVisualStyleBackColor = True
        '
        'cmdDeviceNone
        '
        Me.cmdDeviceNone.Location = New System.Drawing.Point(478, 97)
        Me.cmdDeviceNone.Name = "cmdDeviceNone"
        Me.cmdDeviceNone.Size = New System.Drawing.Size(75, 23)
        Me.cmdDeviceNone.TabIndex = 1
        Me.cmdDeviceNone.Text = "&None"
        Me.cmdDeviceNone.UseVisualStyleBackColor = True
        '
        'cmdDeviceAll
        '
        Me.cmdDeviceAll.Location = New System.Drawing.Point(397, 97)
        Me.cmdDeviceAll.Name = "cmdDeviceAll"
        Me.cmdDeviceAll.Size = New System.Drawing.Size(75, 23)
        Me.cmdDeviceAll.TabIndex = 0
        Me.cmdDeviceAll.Text = "&All"
        Me.cmdDeviceAll.UseVisualStyleBackColor = True
        '
        'lvDevice
        '
        Me.lvDevice.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chDevMac, Me.chDevName, Me.chDevType})
        Me.lvDevice.HideSelection = False
        Me.lvDevice.Location = New System.Drawing.Point(16, 137)
        Me.lvDevice.Name = "lvDevice"
        Me.lvDevice.Size = New System.Drawing.Size(618, 280)
        Me.lvDevice.TabIndex = 2
        Me.lvDevice.UseCompatibleStateImageBehavior = False
        Me.lvDevice.View = System.Windows.Forms.View.Details
        '
        'chDevMac
        '
        Me.chDevMac.Text = "Device"
        Me.chDevMac.Width = 195
        '
        'chDevName
        '
        Me.chDevName.Text = "Name"
        Me.chDevName.Width = 241
        '
        'chDevType
        '
        Me.chDevType.Text = "Type"
        Me.chDevType.Width = 178
        '
        'TabGroupsCleanup
        '
        Me.TabGroupsCleanup.Controls.Add(Me.lblGroupsMsg)
        Me.TabGroupsCleanup.Controls.Add(Me.cmdGroupsDelete)
        Me.TabGroupsCleanup.Controls.Add(Me.cmdGroupsNone)
        Me.TabGroupsCleanup.Controls.Add(Me.cmdGroupsAll)
        Me.TabGroupsCleanup.Controls.Add(Me.lvGroups)
        Me.TabGroupsCleanup.Location = New System.Drawing.Point(4, 22)
        Me.TabGroupsCleanup.Name = "TabGroupsCleanup"
        Me.TabGroupsCleanup.Size = New System.Drawing.Size(652, 436)
        Me.TabGroupsCleanup.TabIndex = 4
        Me.TabGroupsCleanup.Text = "Groups Cleanup"
        '
        'lblGroupsMsg
        '
        Me.lblGroupsMsg.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblGroupsMsg.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblGroupsMsg.Location = New System.Drawing.Point(16, 21)
        Me.lblGroupsMsg.Name = "lblGroupsMsg"
        Me.lblGroupsMsg.Padding = New System.Windows.Forms.Padding(10)
        Me.lblGroupsMsg.Size = New System.Drawing.Size(618, 64)
        Me.lblGroupsMsg.TabIndex = 4
        Me.lblGroupsMsg.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmdGroupsDelete
        '
        Me.cmdGroupsDelete.Location = New System.Drawing.Point(559, 97)
        Me.cmdGroupsDelete.Name = "cmdGroupsDelete"
        Me.cmdGroupsDelete.Size = New System.Drawing.Size(75, 23)
        Me.cmdGroupsDelete.TabIndex = 3
        Me.cmdGroupsDelete.Text = "&Delete"
        Me.cmdGroupsDelete.UseVisualStyleBackColor = True
        '
        'cmdGroupsNone
        '
        Me.cmdGroupsNone.Location = New System.Drawing.Point(478, 97)
        Me.cmdGroupsNone.Name = "cmdGroupsNone"
        Me.cmdGroupsNone.Size = New System.Drawing.Size(75, 23)
        Me.cmdGroupsNone.TabIndex = 1
        Me.cmdGroupsNone.Text = "&None"
        Me.cmdGroupsNone.UseVisualStyleBackColor = True
        '
        'cmdGroupsAll
        '
        Me.cmdGroupsAll.Location = New System.Drawing.Point(397, 97)
        Me.cmdGroupsAll.Name = "cmdGroupsAll"
        Me.cmdGroupsAll.Size = New System.Drawing.Size(75, 23)
        Me.cmdGroupsAll.TabIndex = 0
        Me.cmdGroupsAll.Text = "&All"
        Me.cmdGroupsAll.UseVisualStyleBackColor = True
        '
        'lvGroups
        '
        Me.lvGroups.HideSelection = False
        Me.lvGroups.Location = New System.Drawing.Point(16, 137)
        Me.lvGroups.Name = "lvGroups"
        Me.lvGroups.Size = New System.Drawing.Size(618, 280)
        Me.lvGroups.TabIndex = 2
        Me.lvGroups.UseCompatibleStateImageBehavior = False
        Me.lvGroups.View = System.Windows.Forms.View.List
        '
        'cmdClose
        '
        Me.cmdClose.Location = New System.Drawing.Point(597, 487)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(75, 23)
        Me.cmdClose.TabIndex = 1
        Me.cmdClose.Text = "&Close"
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'frmSecurity
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(684, 522)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.TabControl1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSecurity"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Security and Permissions"
        Me.TabControl1.ResumeLayout(False)
        Me.TabSystem.ResumeLayout(False)
        Me.gbGlobal.ResumeLayout(False)
        Me.gbGlobal.PerformLayout()
        Me.gbMain.ResumeLayout(False)
        Me.TabDefaults.ResumeLayout(False)
        Me.gbDefaultChannels.ResumeLayout(False)
        Me.gbDefaultPermissions.ResumeLayout(False)
        Me.gbDefaultPermissions.PerformLayout()
        Me.gbDefaultUsers.ResumeLayout(False)
        Me.TabUsers.ResumeLayout(False)
        Me.TabDevCleanup.ResumeLayout(False)
        Me.TabGroupsCleanup.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabSystem As System.Windows.Forms.TabPage
    Friend WithEvents TabUsers As System.Windows.Forms.TabPage
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents gbMain As System.Windows.Forms.GroupBox
    Friend WithEvents lblMainStatus As System.Windows.Forms.Label
    Friend WithEvents cmdMainRemove As System.Windows.Forms.Button
    Friend WithEvents cmdMainEnable As System.Windows.Forms.Button
    Friend WithEvents lblMainMsg As System.Windows.Forms.Label
    Friend WithEvents gbGlobal As System.Windows.Forms.GroupBox
    Friend WithEvents chkGlobalDefault As System.Windows.Forms.CheckBox
    Friend WithEvents cmdGlobalNone As System.Windows.Forms.Button
    Friend WithEvents cmdGlobalAll As System.Windows.Forms.Button
    Friend WithEvents TabDefaults As System.Windows.Forms.TabPage
    Friend WithEvents gbDefaultUsers As System.Windows.Forms.GroupBox
    Friend WithEvents cboDefUserType As System.Windows.Forms.ComboBox
    Friend WithEvents lblDefUserType As System.Windows.Forms.Label
    Friend WithEvents cboPasswdLength As System.Windows.Forms.ComboBox
    Friend WithEvents cboPinLength As System.Windows.Forms.ComboBox
    Friend WithEvents lblPasswdLength As System.Windows.Forms.Label
    Friend WithEvents lblPinLength As System.Windows.Forms.Label
    Friend WithEvents gbDefaultPermissions As System.Windows.Forms.GroupBox
    Friend WithEvents chkDefDestGroup As System.Windows.Forms.CheckBox
    Friend WithEvents chkDefDestChannel As System.Windows.Forms.CheckBox
    Friend WithEvents chkDefSourceChannel As System.Windows.Forms.CheckBox
    Friend WithEvents chkDefSourceUser As System.Windows.Forms.CheckBox
    Friend WithEvents lvUsers As System.Windows.Forms.ListView
    Friend WithEvents cmdDeleteAllUser As System.Windows.Forms.Button
    Friend WithEvents cmdDeleteUser As System.Windows.Forms.Button
    Friend WithEvents cmdEditUser As System.Windows.Forms.Button
    Friend WithEvents cmdAddUser As System.Windows.Forms.Button
    Friend WithEvents gbDefaultChannels As System.Windows.Forms.GroupBox
    Friend WithEvents chkDefUserOverPort As System.Windows.Forms.CheckBox
    Friend WithEvents chkDefRequireID As System.Windows.Forms.CheckBox
    Friend WithEvents chkDefAllowOverride As System.Windows.Forms.CheckBox
    Friend WithEvents chDesc As System.Windows.Forms.ColumnHeader
    Friend WithEvents chType As System.Windows.Forms.ColumnHeader
    Friend WithEvents chPIN As System.Windows.Forms.ColumnHeader
    Friend WithEvents chSecureID As System.Windows.Forms.ColumnHeader
    Friend WithEvents chImage As System.Windows.Forms.ColumnHeader
    Friend WithEvents chkHideGlobal As System.Windows.Forms.CheckBox
    Friend WithEvents TabDevCleanup As System.Windows.Forms.TabPage
    Friend WithEvents cmdDeviceAll As System.Windows.Forms.Button
    Friend WithEvents lvDevice As System.Windows.Forms.ListView
    Friend WithEvents cmdDeviceDelete As System.Windows.Forms.Button
    Friend WithEvents cmdDeviceNone As System.Windows.Forms.Button
    Friend WithEvents lblDeviceMsg As System.Windows.Forms.Label
    Friend WithEvents chDevMac As System.Windows.Forms.ColumnHeader
    Friend WithEvents chDevName As System.Windows.Forms.ColumnHeader
    Friend WithEvents chDevType As System.Windows.Forms.ColumnHeader
    Friend WithEvents TabGroupsCleanup As System.Windows.Forms.TabPage
    Friend WithEvents lblGroupsMsg As System.Windows.Forms.Label
    Friend WithEvents cmdGroupsDelete As System.Windows.Forms.Button
    Friend WithEvents cmdGroupsNone As System.Windows.Forms.Button
    Friend WithEvents cmdGroupsAll As System.Windows.Forms.Button
    Friend WithEvents lvGroups As System.Windows.Forms.ListView
    Friend WithEvents chkDefAcceptInsecure As System.Windows.Forms.CheckBox
End Class
