Partial Class frmChannels
    Inherits System.Windows.Forms.Form

    Friend WithEvents chkStealthEnable As System.Windows.Forms.CheckBox
    Friend WithEvents cmdToneVolumes As System.Windows.Forms.Button
    Friend WithEvents cmdVolume As System.Windows.Forms.Button
    Friend WithEvents cmdStatusReport As System.Windows.Forms.Button
    Friend WithEvents PanelExtra As FlowLayoutPanel
    Friend WithEvents chkCallQueue As System.Windows.Forms.CheckBox
    Friend WithEvents chkSecondarySpeaker As CheckBox
    Friend WithEvents PanelChecks As Panel
    Friend WithEvents PanelVPH As Panel
    Friend WithEvents cboSwitchActivate As ComboBox
    Friend WithEvents cboSwitchKey As ComboBox
    Friend WithEvents cboInterKeyTimeout As ComboBox
    Friend WithEvents cboFirstKeyTimeout As ComboBox
    Friend WithEvents cboSwitchDeactivate As ComboBox
    Friend WithEvents cboRelayDeactivate As ComboBox
    Friend WithEvents cboRelayActivate As ComboBox
    Friend WithEvents cboRelayKey As ComboBox
    Friend WithEvents cboStartKey As ComboBox
    Friend WithEvents txtPassCode As TextBox
    Friend WithEvents lblSwitchDeactivate As Label
    Friend WithEvents lblSwitchActivate As Label
    Friend WithEvents lblSwitchKey As Label
    Friend WithEvents lblInterKeyTimeout As Label
    Friend WithEvents lblFirstKeyTimeout As Label
    Friend WithEvents lblRelayDeactivate As Label
    Friend WithEvents lblRelayActivate As Label
    Friend WithEvents lblRelayKey As Label
    Friend WithEvents lblStartKey As Label
    Friend WithEvents lblPassCode As Label
    Friend WithEvents cmdDefaults As Button
    Friend WithEvents TabControl1 As TabControl
End Class
