Partial Class frmRelays
    Inherits System.Windows.Forms.Form

    Friend WithEvents dpPulseDuration As VIP102BTool.DurationPicker
    Friend WithEvents PanelMain As System.Windows.Forms.Panel
    Friend WithEvents PanelButtons As System.Windows.Forms.Panel
    Friend WithEvents PanelHybridSched As System.Windows.Forms.Panel
    Friend WithEvents chkScheduleEnable As System.Windows.Forms.CheckBox
    Friend WithEvents lblNumEvents As System.Windows.Forms.Label
    Friend WithEvents cmdDeleteEvents As System.Windows.Forms.Button
    Friend WithEvents lblSIPActiveTime As System.Windows.Forms.Label
    Friend WithEvents cboSIPActiveTime As System.Windows.Forms.ComboBox
    Friend WithEvents PanelStndDTMF As System.Windows.Forms.Panel
    Friend WithEvents PanelStndPriority As System.Windows.Forms.Panel
    Friend WithEvents cboMinPriority As System.Windows.Forms.ComboBox
    Friend WithEvents cboMaxPriority As System.Windows.Forms.ComboBox
    Friend WithEvents lblMinPriority As System.Windows.Forms.Label
    Friend WithEvents lblMaxPriority As System.Windows.Forms.Label
    Friend WithEvents cmdFullRange As System.Windows.Forms.Button
    Friend WithEvents lblDeactivateMode As System.Windows.Forms.Label
    Friend WithEvents lblCtlMode As System.Windows.Forms.Label
    Friend WithEvents cboBaseActiveTime As System.Windows.Forms.ComboBox
    Friend WithEvents lblBaseActiveTime As System.Windows.Forms.Label
    Friend WithEvents cboVPHActiveTime As System.Windows.Forms.ComboBox
    Friend WithEvents lblVPHActiveTime As System.Windows.Forms.Label
    Friend WithEvents cmdDefaults As System.Windows.Forms.Button
    Friend WithEvents cboDeactivateMode As VIP102BTool.ToolTipComboBox
    Friend WithEvents cboCtlMode As VIP102BTool.ToolTipComboBox
    Friend WithEvents cmdSuperTransfer As System.Windows.Forms.Button
    Friend WithEvents pbFuncWarn As PictureBox
    Friend WithEvents mnuSuperRemove As ToolStripMenuItem
End Class
