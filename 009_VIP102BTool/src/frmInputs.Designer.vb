Partial Friend Class frmInputs
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents GroupBoxInput As System.Windows.Forms.GroupBox
    Friend WithEvents cboFunction As System.Windows.Forms.ComboBox
    Friend WithEvents cboType As System.Windows.Forms.ComboBox
    Friend WithEvents cboChannel As System.Windows.Forms.ComboBox
    Friend WithEvents lblFunction As System.Windows.Forms.Label
    Friend WithEvents lblType As System.Windows.Forms.Label
    Friend WithEvents lblChannel As System.Windows.Forms.Label
    Friend WithEvents PanelStandard As System.Windows.Forms.Panel
    Friend WithEvents Panel848 As System.Windows.Forms.Panel
    Friend WithEvents txtName As System.Windows.Forms.TextBox
    Friend WithEvents lblName As System.Windows.Forms.Label
    Friend WithEvents cboSendState As System.Windows.Forms.ComboBox
    Friend WithEvents lblSendState As System.Windows.Forms.Label
    Friend WithEvents cboPriority As System.Windows.Forms.ComboBox
    Friend WithEvents lblPriority As System.Windows.Forms.Label
    Friend WithEvents cboControl As System.Windows.Forms.ComboBox
    Friend WithEvents lblControl As System.Windows.Forms.Label
    Friend WithEvents chkGroupHandshake As System.Windows.Forms.CheckBox
    Friend WithEvents cmdAddItem As System.Windows.Forms.Button
    Friend WithEvents txtSyslogMsg As System.Windows.Forms.TextBox
    Friend WithEvents txtDestCode As System.Windows.Forms.TextBox
    Friend WithEvents lblSyslogMsg As System.Windows.Forms.Label
    Friend WithEvents lblDestCode As System.Windows.Forms.Label
    Friend WithEvents cboResendInterval As System.Windows.Forms.ComboBox
    Friend WithEvents lblResendInterval As System.Windows.Forms.Label
    Friend WithEvents lblMaxResendCheck As System.Windows.Forms.Label
    Friend WithEvents txtHours As System.Windows.Forms.TextBox
    Friend WithEvents txtSecs As System.Windows.Forms.TextBox
    Friend WithEvents txtMins As System.Windows.Forms.TextBox
    Friend WithEvents lblSecs As System.Windows.Forms.Label
    Friend WithEvents lblMins As System.Windows.Forms.Label
    Friend WithEvents lblHours As System.Windows.Forms.Label
    Friend WithEvents lblResendCheck As System.Windows.Forms.Label
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents txtValSec As System.Windows.Forms.TextBox
    Friend WithEvents lblValSec As System.Windows.Forms.Label
    Friend WithEvents txtValAuto As System.Windows.Forms.TextBox
    Friend WithEvents lblValAuto As System.Windows.Forms.Label
    Friend WithEvents txtSIPSec As System.Windows.Forms.TextBox
    Friend WithEvents lblSIPSec As System.Windows.Forms.Label
    Friend WithEvents txtSIPAuto As System.Windows.Forms.TextBox
    Friend WithEvents lblSIPAuto As System.Windows.Forms.Label
    Friend WithEvents cboInputConfig As System.Windows.Forms.ComboBox
    Friend WithEvents lblInputConfig As System.Windows.Forms.Label
    Friend WithEvents PanelUnknown As System.Windows.Forms.Panel
    Friend WithEvents lblUnknown As System.Windows.Forms.Label
    Friend WithEvents cmdCopy As System.Windows.Forms.Button
    Friend WithEvents cboCardNum As System.Windows.Forms.ComboBox
    Friend WithEvents lblCardNum As System.Windows.Forms.Label
    Friend WithEvents cmdLink As System.Windows.Forms.Button
    Friend WithEvents lblAccessLevel As System.Windows.Forms.Label
    Friend WithEvents cboAccessLevel As System.Windows.Forms.ComboBox
    Friend WithEvents chkSuperInputLocal As System.Windows.Forms.CheckBox
    Friend WithEvents cmdDefaultChannel As System.Windows.Forms.Button
    Friend WithEvents cmdNext As System.Windows.Forms.Button
    Friend WithEvents cmdPrevious As System.Windows.Forms.Button
    Friend WithEvents cboValAuto As StringComboBox
    Friend WithEvents cboValSec As StringComboBox
    Friend WithEvents cmdApply As System.Windows.Forms.Button
    Friend WithEvents pbVOXInfo As System.Windows.Forms.PictureBox
    Friend WithEvents lvGroups As System.Windows.Forms.ListView
    Friend WithEvents lblGroups As System.Windows.Forms.Label
    Friend WithEvents cmdClearGroups As System.Windows.Forms.Button
    Friend WithEvents lblAccessNight As System.Windows.Forms.Label
    Friend WithEvents cboAccessNight As System.Windows.Forms.ComboBox
    Friend WithEvents pbControlWarn As System.Windows.Forms.PictureBox
    Friend WithEvents chkSuperInputBase As System.Windows.Forms.CheckBox
    Friend WithEvents cmdSuperSettings As System.Windows.Forms.Button
    Friend WithEvents PanelButtons As System.Windows.Forms.Panel
    Friend WithEvents PanelMain As System.Windows.Forms.Panel
    Friend WithEvents PanelCard As System.Windows.Forms.Panel
    Friend WithEvents PanelConfig As System.Windows.Forms.Panel
    Friend WithEvents dpBootDelay As DurationPicker
    Friend WithEvents chkBootDelay As System.Windows.Forms.CheckBox
    Friend WithEvents lblStrobeGroup As System.Windows.Forms.Label
    Friend WithEvents lblStrobeDuration As System.Windows.Forms.Label
    Friend WithEvents chkAllowCancel As System.Windows.Forms.CheckBox
    Friend WithEvents dpStrobeDuration As DurationPicker
    Friend WithEvents cboStrobeGroup As System.Windows.Forms.ComboBox
    Friend WithEvents cboSIPActiveTime As System.Windows.Forms.ComboBox
    Friend WithEvents lblSIPActiveTime As System.Windows.Forms.Label
    Friend WithEvents cmdCopyConfig As System.Windows.Forms.Button
    Friend WithEvents dpValidityDelay848 As DurationPicker
    Friend WithEvents chkValidityDelay848 As System.Windows.Forms.CheckBox
    Friend WithEvents lblDeactivateMode As System.Windows.Forms.Label
    Friend WithEvents lblCtlMode As System.Windows.Forms.Label
    Friend WithEvents cboBaseActiveTime As System.Windows.Forms.ComboBox
    Friend WithEvents lblBaseActiveTime As System.Windows.Forms.Label
    Friend WithEvents cboVPHActiveTime As System.Windows.Forms.ComboBox
    Friend WithEvents lblVPHActiveTime As System.Windows.Forms.Label
    Friend WithEvents cmdDefaults As System.Windows.Forms.Button
    Friend WithEvents cboDeactivateMode As ToolTipComboBox
    Friend WithEvents cboCtlMode As ToolTipComboBox
    Friend WithEvents txtSIPFwdRequest As System.Windows.Forms.TextBox
    Friend WithEvents lblSIPFwdRequest As System.Windows.Forms.Label
    Friend WithEvents dpValidityDelayStnd As DurationPicker
    Friend WithEvents chkValidityDelayStnd As System.Windows.Forms.CheckBox
    Friend WithEvents chkIgnoreBoot As System.Windows.Forms.CheckBox
    Friend WithEvents cboDNDPriority As System.Windows.Forms.ComboBox
    Friend WithEvents lblDNDPriority As System.Windows.Forms.Label
    Friend WithEvents dpDNDDuration As DurationPicker
    Friend WithEvents chkDNDDuration As System.Windows.Forms.CheckBox
    Friend WithEvents dpDNDNotify As DurationPicker
    Friend WithEvents chkDNDNotify As System.Windows.Forms.CheckBox
    Friend WithEvents PanelSiteManager As System.Windows.Forms.Panel
    Friend WithEvents txtSMAddress As System.Windows.Forms.TextBox
    Friend WithEvents lblSMAddress As System.Windows.Forms.Label
    Friend WithEvents txtSMPlaylist As System.Windows.Forms.TextBox
    Friend WithEvents lblSMPlaylist As System.Windows.Forms.Label
    Friend WithEvents lblSMToken As System.Windows.Forms.Label
    Friend WithEvents chkSMValidate As System.Windows.Forms.CheckBox
    Friend WithEvents lblSMProtocol As System.Windows.Forms.Label
    Friend WithEvents cboSMProtocol As System.Windows.Forms.ComboBox
    Friend WithEvents txtSMToken As System.Windows.Forms.TextBox
    Friend WithEvents PanelDND As System.Windows.Forms.Panel
    Friend WithEvents PanelExtSuper As System.Windows.Forms.Panel
    Friend WithEvents PanelStrobe As System.Windows.Forms.Panel
    Friend WithEvents PanelGroupSelect As System.Windows.Forms.Panel
    Friend WithEvents PanelMisc As System.Windows.Forms.Panel
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip

    Private Const NO_CARD As Integer = -1
    Private Const NO_INPUT As Integer = -1
    Private Const NO_CHANNEL As Integer = -1
    Private Const NO_COUNTDOWN As Integer = -1
    Private Const LABEL_OFFSET As Integer = 2
    Private Const CONTROL_SPACE As Integer = 10
    Private Const MAIN_NORM_TOP As Integer = 14

    Private MAX_HOURS As Integer
    Private m_InitCmdTop As Integer = 0
    Private m_InitMainTop As Integer = 0
    Private m_InitCardTop As Integer = 0
    Private m_InitConfigTop As Integer = 0
    Private m_InitConfigWidth As Integer = 0
    Private m_CountdownIndex As Integer = -1
    Private m_CountdownItem As clsItemForList = Nothing
    Private m_InitCardNum As Integer = -1
    Private m_InitPortNum As Integer = 0
    Private m_MacNum As String
    Private m_BaseIndex As Integer
    Private m_InputNum As Integer
    Private m_DevType As Integer
    Private m_VersObj As System.Version
    Private m_FeatSet As VoipDeviceInfo.FeatureSet
    Private m_NumInputs As Integer
    Private m_NumChannels As Integer
    Private m_Use848Values As Boolean
    Private m_Ext848Values As Boolean
    Private m_HasSIPSettings As Boolean
    Private m_ConfigStyle As VoipDeviceInfo.DeviceEnums.InputConfigStyles
    Private m_HasSerialCards As Boolean
    Private m_HasScope As Boolean
    Private m_HasBootDelay As Boolean
    Private m_HasIgnoreBoot As Boolean
    Private m_HasValidityDelay As Boolean
    Private m_HasVPH As Boolean
    Private m_HasSIPActiveTime As Boolean
    Private m_HasSIPFwdRequest As Boolean
    Private m_HasDetachInputs As Boolean
    Private m_SuperStyle As SuperviseStyles
    Private m_SuperSettings As Boolean
    Private m_HasAutoDestLookup As Boolean
    Private m_UserDefined As Boolean
    Private m_InputConfig As Integer
    Private m_InputType As Integer
    Private m_NormCtrlWidth As Integer
    Private m_ShortCtrlWidth As Integer
    Private m_VoxConflictChannel As Integer
    Private m_MissingCtrlIndex As Integer
    Private m_MissingChnlIndex As Integer
    Private m_InfoChanged As Boolean
    Private m_IgnoreClicks As Boolean
    Private m_Scaler As GuiScaler = New GuiScaler()
    Private m_MemCtrlGroups As HashSet(Of String) = Nothing
    Private m_CardInfo As Dictionary(Of Integer, VoipDeviceInfo.VCSDevice.CardItem) = Nothing

    Private Shared m_LastMacNum As String = ""
    Private Shared m_LastCardNum As Integer = 0
    Private Shared m_LastPortNum As Integer = 0

    Public Sub New()
        m_IgnoreClicks = True
        InitializeComponent()
        m_IgnoreClicks = False
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
End Class
