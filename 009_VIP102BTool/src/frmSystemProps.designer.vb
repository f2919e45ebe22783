<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSystemProps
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

    Friend WithEvents GroupBoxHybrid As System.Windows.Forms.GroupBox
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents lblAccessDialCode As Label
    Friend WithEvents txtAccessDialCode As TextBox
    Friend WithEvents chkSwitchFailNotify As CheckBox
    Friend WithEvents chkOWPreAnnounce As CheckBox
    Friend WithEvents chkConfirmationTone As CheckBox
    Friend WithEvents chkDetectCardFaults As CheckBox
    Friend WithEvents lblQueueTimeout As Label
    Friend WithEvents lblRingbackTimeout As Label
    Friend WithEvents lblDigitalInterval As Label
    Friend WithEvents chkDigitalCorrect As CheckBox
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents dpDigitalInterval As DurationPicker
    Friend WithEvents dpRingbackTimeout As DurationPicker
    Friend WithEvents dpQueueTimeout As DurationPicker
    Friend WithEvents cmdDefaults As Button
    Friend WithEvents cmdApply As Button
    Friend WithEvents chkMicVOX As CheckBox
    Friend WithEvents txtSilencePeriod As TextBox
    Friend WithEvents lblSilencePeriod As Label
    Friend WithEvents txtDirectCtrlSense As TextBox
    Friend WithEvents lblDirectCtrlSense As Label
    Friend WithEvents GroupBoxAdmin As GroupBox
    Friend WithEvents dpRingbackAdmin As DurationPicker
    Friend WithEvents lblRingbackAdmin As Label
    Friend WithEvents cboSignGroup As ComboBox
    Friend WithEvents lblSignGroup As Label
    Friend WithEvents cboEmergLevel As ComboBox
    Friend WithEvents lblEmergLevel As Label
    Friend WithEvents cmdDayNight As Button
    Friend WithEvents chkEmergXferPage As CheckBox
    Friend WithEvents dpEmergXferTimeout As DurationPicker
    Friend WithEvents chkEmergXferTimeout As CheckBox
    Friend WithEvents cboEmergXferGroup As ComboBox
    Friend WithEvents lblEmergXferGroup As Label
    Friend WithEvents cboEmergRelayLevel As ComboBox
    Friend WithEvents lblEmergRelayLevel As Label
    Friend WithEvents pbAppServerInfo As PictureBox
    Friend WithEvents lblAppServerInfo As Label
    Friend WithEvents txtAdminIODesc As TextBox
    Friend WithEvents lblAdminIODesc As Label
    Friend WithEvents txtAdminIOCode As TextBox
    Friend WithEvents lblAdminIOCode As Label
    Friend WithEvents lblCodecHybrid As Label
    Friend WithEvents cboCodecHybrid As ComboBox
    Friend WithEvents lblCodecAdmin As Label
    Friend WithEvents cboCodecAdmin As ComboBox
    Friend WithEvents GroupBoxRCA As GroupBox
    Friend WithEvents txtRcaRelease As TextBox
    Friend WithEvents txtRcaAttack As TextBox
    Friend WithEvents dpRcaDigitalInterval As DurationPicker
    Friend WithEvents lblRcaDigitalInterval As Label
    Friend WithEvents chkRcaDigitalCorrect As CheckBox
    Friend WithEvents lblRcaRelease As Label
    Friend WithEvents lblRcaAttack As Label
    Friend WithEvents txtHFGainToSpkr As TextBox
    Friend WithEvents lblHFGainToSpkr As Label
    Friend WithEvents txtHFGainFromSpkr As TextBox
    Friend WithEvents lblHFGainFromSpkr As Label
    Friend WithEvents txtOWGainPreAnn As TextBox
    Friend WithEvents lblOWGainPreAnn As Label
    Friend WithEvents txtOWGainToSpkr As TextBox
    Friend WithEvents lblOWGainToSpkr As Label
    Friend WithEvents txtHFGainConf As TextBox
    Friend WithEvents lblHFGainConf As Label
    Friend WithEvents txtHFGainPreAnn As TextBox
    Friend WithEvents lblHFGainPreAnn As Label
    Friend WithEvents txtHFGainPrivacy As TextBox
    Friend WithEvents lblHFGainPrivacy As Label
    Friend WithEvents GroupBoxClockGW As GroupBox
    Friend WithEvents txtClockIODesc As TextBox
    Friend WithEvents lblClockIODesc As Label
    Friend WithEvents txtClockIOCode As TextBox
    Friend WithEvents lblClockIOCode As Label
    Friend WithEvents lblPresenceInterval As Label
    Friend WithEvents chkPresenceEnable As CheckBox
    Friend WithEvents txtPresenceInterval As TextBox
    Friend WithEvents txtLCDTimeout As TextBox
    Friend WithEvents lblLCDTimeout As Label
    Friend WithEvents lblLCDTimeFormat As Label
    Friend WithEvents cboLCDTimeFormat As ComboBox
    Friend WithEvents cmdEmail As Button
    Friend WithEvents PanelButtons As Panel
End Class
