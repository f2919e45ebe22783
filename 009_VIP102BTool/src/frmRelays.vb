Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums
Imports VoipShell.DevExceptions
Imports VoipSearch
Imports StepListControl

Partial Friend Class frmRelays
	Inherits System.Windows.Forms.Form

#Region " Constant Declarations "

	Private Const CTRL_OFFSET As Integer = 32

	Private Const MAX_MON_HOURS As Integer = 24
	Private Const MAX_BLINK_SECS As Integer = 60	' At least 2 chars so txt will align

	' ListView column numbers
	Private Const DevCol As Integer = 0								' Logical column number
	''' <summary>
	''' In a ListView, SubItems index 0 is the item's own text and index 1 its first subitem. These
	''' indexes do not change if the user reorders the columns on screen.
	''' </summary>
	Private Const IPCol As Integer = 1

	Private Const KnownTag As Integer = 0
	Private Const UnknownTag As Integer = 1
#End Region

#Region " Member Variable Declarations "

	Private m_MacNum As String
	Private m_RelayNum As Integer

	Private m_VersObj As System.Version
	Private m_FeatSet As VoipDeviceInfo.FeatureSet
	Private m_DevType As Integer
	Private m_Ext848Values As Boolean
	Private m_HasVPH As Boolean
	Private m_HasDevSuperMain As Boolean
	Private m_HasDevSuperIP As Boolean
	Private m_DevSuperActive As Boolean
	Private m_HasSIPActiveTime As Boolean			' Does dev have SIP Active Time for Relay Ctl?
	Private m_AllowNotifyDelay As Boolean
	Private m_AllowPriority As Boolean
	Private m_AllowDoorTime As Boolean
	Private m_AllowRelayTone As Boolean
	Private m_LocalDoorTime As Boolean
	Private m_LocalRelayTone As Boolean

	Private m_RelayStyle As DeviceEnums.RelayStyles
	Private m_Description As String

	Private m_MissingFollow As Integer			' Number of traces missing name
	Private m_AnyMissingSuper As Boolean		' Any not named on an active Super Trace?
	Private m_InfoChanged As Boolean
	Private m_IgnoreClicks As Boolean				' Skip processing if loading controls

	Private m_OrigPanelStndTop As Integer		' Used to adjust the panel position

	Private m_Scaler As New GuiScaler
	Private ListSorter As clsListViewSorter
#End Region

#Region " Class Variable Declarations "

	''' <summary>
	''' Shared, so this and m_LastRelay belong to the class rather than to one dialog. Values
	''' written by one instance remain for the next instance opened in the same process.
	''' </summary>
	Private Shared m_LastMacNum As String = ""
	Private Shared m_LastRelay As Integer = 0

#End Region

	Public Sub New()
		' Set before InitializeComponent so that any handler checking this flag treats events
		' raised while the controls are being built as loading, not as user edits.
		m_IgnoreClicks = True

		' This call is required by the Windows Form Designer.
		InitializeComponent()

		' Cleared only after every control exists, so from here on control events count as user
		' changes.
		m_IgnoreClicks = False
	End Sub

	'Form overrides dispose to clean up the component list.
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		' components may be Nothing, so it is checked first. With disposing False the call comes
		' from the finalizer, and other managed objects must not be touched then.
		If disposing AndAlso components IsNot Nothing Then
			components.Dispose()
		End If
		' Reached on both the disposing and finalizer paths, so the base form always releases its
		' own resources.
		MyBase.Dispose(disposing)
	End Sub

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	''' <summary>
	''' Declared WithEvents so any Handles clause for these fields follows the control currently
	''' assigned. Assigning a new control detaches the handlers from the old one and attaches them
	''' to the new one.
	''' </summary>
	Friend WithEvents cmdCancel As System.Windows.Forms.Button
	Friend WithEvents GroupBoxRelay As System.Windows.Forms.GroupBox
	Friend WithEvents PanelStandard As System.Windows.Forms.Panel
	Friend WithEvents cboStndFunction As System.Windows.Forms.ComboBox
	Friend WithEvents cboChannel As System.Windows.Forms.ComboBox
	Friend WithEvents lblStndFunction As System.Windows.Forms.Label
	Friend WithEvents lblChannel As System.Windows.Forms.Label
	Friend WithEvents Panel848 As System.Windows.Forms.Panel
	Friend WithEvents lbl848Name As System.Windows.Forms.Label
	Friend WithEvents txt848Name As System.Windows.Forms.TextBox
	Friend WithEvents lblDefState As System.Windows.Forms.Label
	Friend WithEvents cboDefState As System.Windows.Forms.ComboBox
	Friend WithEvents cboFollowRelay As System.Windows.Forms.ComboBox
	Friend WithEvents lblFollowRelay As System.Windows.Forms.Label
	Friend WithEvents txtMonMins As System.Windows.Forms.TextBox

End Class
