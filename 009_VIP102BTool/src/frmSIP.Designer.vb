Partial Class frmSIP
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents txtCIDNumber As System.Windows.Forms.TextBox
    Friend WithEvents txtCIDName As System.Windows.Forms.TextBox
    Friend WithEvents lblCIDNumber As System.Windows.Forms.Label
    Friend WithEvents lblCIDName As System.Windows.Forms.Label
    Friend WithEvents GroupBoxSIP As System.Windows.Forms.GroupBox
    Friend WithEvents txtSecret As System.Windows.Forms.TextBox
    Friend WithEvents txtPhoneNumber As System.Windows.Forms.TextBox
    Friend WithEvents lblSecret As System.Windows.Forms.Label
    Friend WithEvents lblPhoneNumber As System.Windows.Forms.Label
    Friend WithEvents txtRTPAudioPort As System.Windows.Forms.TextBox
    Friend WithEvents txtSIPPort As System.Windows.Forms.TextBox
    Friend WithEvents lblRTPAudioPort As System.Windows.Forms.Label
    Friend WithEvents lblSIPPort As System.Windows.Forms.Label
    Friend WithEvents lblProxyAddress As System.Windows.Forms.Label
    Friend WithEvents PanelStation As System.Windows.Forms.Panel
    Friend WithEvents cboPlayCount As System.Windows.Forms.ComboBox
    Friend WithEvents cmdNone As System.Windows.Forms.Button
    Friend WithEvents cmdAll As System.Windows.Forms.Button
    Friend WithEvents lblGroups As System.Windows.Forms.Label
    Friend WithEvents lvGroups As System.Windows.Forms.ListView
    Friend WithEvents lblPlayCount As System.Windows.Forms.Label
    Friend WithEvents chkStorePlay As System.Windows.Forms.CheckBox
    Friend WithEvents lblAnnounce As System.Windows.Forms.Label
    Friend WithEvents cboAnnounce As System.Windows.Forms.ComboBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents pbStorePlay As System.Windows.Forms.PictureBox
    Friend WithEvents txtUserName As System.Windows.Forms.TextBox
    Friend WithEvents lblUserName As System.Windows.Forms.Label
    Friend WithEvents txtAutoDest As System.Windows.Forms.TextBox
    Friend WithEvents lblAutoDest As System.Windows.Forms.Label
    Friend WithEvents chkPreAnnAdv As System.Windows.Forms.CheckBox
    Friend WithEvents chkNightRingStation As System.Windows.Forms.CheckBox
    Friend WithEvents chkVOXSilence As System.Windows.Forms.CheckBox
    Friend WithEvents PanelBasic As System.Windows.Forms.Panel
    Friend WithEvents cboSIPMode As System.Windows.Forms.ComboBox
    Friend WithEvents lblSIPMode As System.Windows.Forms.Label
    Friend WithEvents PanelTrunk As System.Windows.Forms.Panel
    Friend WithEvents cmdAdd As System.Windows.Forms.Button
    Friend WithEvents lblExtensions As System.Windows.Forms.Label
    Friend WithEvents lbExtensions As System.Windows.Forms.ListBox
    Friend WithEvents cmdDeleteAll As System.Windows.Forms.Button
    Friend WithEvents cmdDelete As System.Windows.Forms.Button
    Friend WithEvents cmdEdit As System.Windows.Forms.Button
    Friend WithEvents cmdAddRange As System.Windows.Forms.Button
    Friend WithEvents txtRealm As System.Windows.Forms.TextBox
    Friend WithEvents lblRealm As System.Windows.Forms.Label
    Friend WithEvents lblOutboundProxy As System.Windows.Forms.Label
    Friend WithEvents txtOutboundProxy As System.Windows.Forms.TextBox
    Friend WithEvents txtOutboundPort As System.Windows.Forms.TextBox
    Friend WithEvents lblOutboundPort As System.Windows.Forms.Label
    Friend WithEvents txtDesc As System.Windows.Forms.TextBox
    Friend WithEvents lblDesc As System.Windows.Forms.Label
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents lblSecAutoDest As System.Windows.Forms.Label
    Friend WithEvents txtSecAutoDest As System.Windows.Forms.TextBox
    Friend WithEvents cboCallTimer As VIP102BTool.FlexRangeComboBox
    Friend WithEvents lblCallTimer As System.Windows.Forms.Label
    Friend WithEvents cboIdleTimeout As VIP102BTool.FlexRangeComboBox
    Friend WithEvents lblIdleTimeout As System.Windows.Forms.Label
    Friend WithEvents chkDNSSrv As System.Windows.Forms.CheckBox
    Friend WithEvents dgServers As System.Windows.Forms.DataGridView
    Friend WithEvents cmdCopy As System.Windows.Forms.Button
    Friend WithEvents cmdApply As System.Windows.Forms.Button
    Friend WithEvents cboRelayTone As System.Windows.Forms.ComboBox
    Friend WithEvents lblRelayTone As System.Windows.Forms.Label
    Friend WithEvents cboRTPVideoPayload As System.Windows.Forms.ComboBox
    Friend WithEvents lblRTPVideoPayload As System.Windows.Forms.Label
    Friend WithEvents txtRTPVideoPort As System.Windows.Forms.TextBox
    Friend WithEvents lblRTPVideoPort As System.Windows.Forms.Label
    Friend WithEvents cmdCopyExt As System.Windows.Forms.Button
    Friend WithEvents lblKeepAlive As System.Windows.Forms.Label
    Friend WithEvents txtOptionsTimer As System.Windows.Forms.TextBox
    Friend WithEvents lblOptionsTimer As System.Windows.Forms.Label
    Friend WithEvents txtFwdBusy As System.Windows.Forms.TextBox
    Friend WithEvents lblFwdBusy As System.Windows.Forms.Label
    Friend WithEvents cboBusyMessage As System.Windows.Forms.ComboBox
    Friend WithEvents lblBusyMessage As System.Windows.Forms.Label
    Friend WithEvents chkAskGroup As System.Windows.Forms.CheckBox
    Friend WithEvents cmdDefaults As System.Windows.Forms.Button
    Friend WithEvents txtKeepAlive As System.Windows.Forms.TextBox
    Friend WithEvents pbGroupWarn As System.Windows.Forms.PictureBox
    Friend WithEvents cboStrobeGroup As System.Windows.Forms.ComboBox
    Friend WithEvents lblStrobeGroup As System.Windows.Forms.Label
    Friend WithEvents chkSendAudio As System.Windows.Forms.CheckBox
    Friend WithEvents chkPreAnnBasic As System.Windows.Forms.CheckBox
    Friend WithEvents cmdStatus As System.Windows.Forms.Button
    Friend WithEvents cboTransport As System.Windows.Forms.ComboBox
    Friend WithEvents lblTransport As System.Windows.Forms.Label
    Friend WithEvents lblVIPChannels As System.Windows.Forms.Label
    Friend WithEvents lstVIPChannels As System.Windows.Forms.ListView
    Friend WithEvents lblNightRingGroup As System.Windows.Forms.Label
    Friend WithEvents chkNightRingBasic As System.Windows.Forms.CheckBox
    Friend WithEvents cboNightRingGroup As System.Windows.Forms.ComboBox
    Friend WithEvents cboCallPriority As System.Windows.Forms.ComboBox
    Friend WithEvents lblCallPriority As System.Windows.Forms.Label
    Friend WithEvents cboMaxCalls As System.Windows.Forms.ComboBox
    Friend WithEvents lblMaxCalls As System.Windows.Forms.Label
    Friend WithEvents GroupBoxAlt As System.Windows.Forms.GroupBox
    Friend WithEvents txtRTPAltPort As System.Windows.Forms.TextBox
    Friend WithEvents lblRTPAltPort As System.Windows.Forms.Label
    Friend WithEvents lblAltMessage As System.Windows.Forms.Label
    Friend WithEvents chkReqDialCode As System.Windows.Forms.CheckBox
    Friend WithEvents chkValidateCert As System.Windows.Forms.CheckBox
    Friend WithEvents chkSRTP As System.Windows.Forms.CheckBox
    Friend WithEvents cboEncryptMedia As System.Windows.Forms.ComboBox
    Friend WithEvents colServer As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colPort As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colAlt As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents PanelButtons As System.Windows.Forms.Panel
    Friend WithEvents PanelTransport As System.Windows.Forms.Panel
    Friend WithEvents PanelMode As System.Windows.Forms.Panel
    Friend WithEvents PanelMain As System.Windows.Forms.Panel
    Friend WithEvents cboRingTimeout As System.Windows.Forms.ComboBox
    Friend WithEvents lblRingTimeout As System.Windows.Forms.Label
    Friend WithEvents lblSIPRecValue As System.Windows.Forms.Label
    Friend WithEvents lblSIPRecVol As System.Windows.Forms.Label
    Friend WithEvents tbSIPRecVol As System.Windows.Forms.TrackBar
    Friend WithEvents lblSIPXmtValue As System.Windows.Forms.Label
    Friend WithEvents lblSIPXmtVol As System.Windows.Forms.Label
    Friend WithEvents tbSIPXmtVol As System.Windows.Forms.TrackBar
    Friend WithEvents VolumeContextMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuResetVolume As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PanelControl As System.Windows.Forms.Panel
    Friend WithEvents lblPassCode As System.Windows.Forms.Label
    Friend WithEvents lblRelayDeactivate As System.Windows.Forms.Label
    Friend WithEvents lblRelayActivate As System.Windows.Forms.Label
    Friend WithEvents lblRelayKey As System.Windows.Forms.Label
    Friend WithEvents lblStartKey As System.Windows.Forms.Label
    Friend WithEvents lblSwitchDeactivate As System.Windows.Forms.Label
    Friend WithEvents lblSwitchActivate As System.Windows.Forms.Label
    Friend WithEvents lblSwitchKey As System.Windows.Forms.Label
    Friend WithEvents lblInterKeyTimeout As System.Windows.Forms.Label
    Friend WithEvents lblFirstKeyTimeout As System.Windows.Forms.Label
    Friend WithEvents cboSwitchActivate As System.Windows.Forms.ComboBox
    Friend WithEvents cboSwitchKey As System.Windows.Forms.ComboBox
    Friend WithEvents cboInterKeyTimeout As System.Windows.Forms.ComboBox
    Friend WithEvents cboFirstKeyTimeout As System.Windows.Forms.ComboBox
    Friend WithEvents cboSwitchDeactivate As System.Windows.Forms.ComboBox
    Friend WithEvents cboRelayDeactivate As System.Windows.Forms.ComboBox
    Friend WithEvents cboRelayActivate As System.Windows.Forms.ComboBox
    Friend WithEvents cboRelayKey As System.Windows.Forms.ComboBox
    Friend WithEvents cboStartKey As System.Windows.Forms.ComboBox
    Friend WithEvents txtPassCode As System.Windows.Forms.TextBox
    Friend WithEvents PanelGeneral As System.Windows.Forms.Panel
    Friend WithEvents lblNightRingTone As System.Windows.Forms.Label
    Friend WithEvents cboNightRingTone As System.Windows.Forms.ComboBox
    Friend WithEvents lblNightRingOffsetValue As System.Windows.Forms.Label
    Friend WithEvents lblNightRingOffset As System.Windows.Forms.Label
    Friend WithEvents tbNightRingOffset As System.Windows.Forms.TrackBar
    Friend WithEvents cmdSIPForward As System.Windows.Forms.Button
    Friend WithEvents chkRegister As System.Windows.Forms.CheckBox

    Private Const SERVER_STYLE As VoipDeviceInfo.DeviceEnums.AddrStyles = CType(0, VoipDeviceInfo.DeviceEnums.AddrStyles)
    Private Const SERVER_UNDERSCORES As Boolean = True
    Private Const MAIN_NORM_TOP As Integer = 14
    Private Const NO_TRANSPORT As Integer = -1
    Private Const IndexStation As Integer = 0
    Private Const IndexTrunk As Integer = 1
    Private m_MacNum As String 'MAC address of current device
    Private m_ChannelNum As Integer 'channel being edited
    Private m_DevType As Integer 'current device type
    Private m_VersObj As System.Version 'firmware version of current device
    Private m_FeatSet As VoipDeviceInfo.FeatureSet 'config file feature set
    Private m_MaxStorePlay As Integer 'max index that can be played to the station
    Private m_NumSIPChannels As Integer 'number of SIP groups
    Private m_NumAudioChannels As Integer 'number of Audio groups
    Private m_HasSRTP As Boolean
    Private m_HasAdvanced As Boolean
    Private m_HasControl As Boolean
    Private m_HasAskGroup As Boolean
    Private m_HasBusyVals As Boolean
    Private m_HasRegVals As Boolean
    Private m_HasRegStatus As Boolean
    Private m_HasVideo As Boolean
    Private m_HasRingTimeout As Boolean
    Private m_HasRecVol As Boolean
    Private m_HasXmtVol As Boolean
    Private m_HasOptTimers As Boolean
    Private m_HasCtrlTimers As Boolean
    Private m_HasRelayTone As Boolean
    Private m_ShowRelayTone As Boolean
    Private m_HasBackups As Boolean
    Private m_HasAutoDest As Boolean
    Private m_HasCallerID As Boolean
    Private m_HasPreAnnBasic As Boolean
    Private m_HasSecAutoDest As Boolean
    Private m_TrunkMultiDest As Boolean
    Private m_HasScope As Boolean
    Private m_HasStrobeVals As Boolean
    Private m_HasSIPTrunk As Boolean
    Private m_UseSIPTrunk As Boolean
    Private m_HasTransport As Boolean
    Private m_CurrTransport As VoipDeviceInfo.DeviceEnums.SIPTransports
    Private m_HasVIPChannels As Boolean
    Private m_HasTrunkDialCode As Boolean
    Private m_HasNightRingBasic As Boolean
    Private m_HasNightRingGroup As Boolean
    Private m_HasNightRingForce As Boolean
    Private m_HasNightRingTone As Boolean
    Private m_HasNightRingOffset As Boolean
    Private m_HasCallPriority As Boolean
    Private m_HasMaxCalls As Boolean
    Private m_SecureSourceActive As Boolean
    Private m_LimitByMaxCall As Boolean
    Private m_ControlListsFilled As Boolean
    Private m_InfoChanged As Boolean
    Private m_IgnoreClicks As Boolean
    Private m_GroupsTracker As clsListItemTracker
    Private m_GroupsChecked As HashSet(Of String)
    Private m_EditCtrl As Control

End Class
