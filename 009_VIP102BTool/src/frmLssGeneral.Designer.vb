<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLssGeneral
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
        Me.MainTabs = New System.Windows.Forms.TabControl
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.gbPanel = New System.Windows.Forms.GroupBox
        Me.chkPulseRelay = New System.Windows.Forms.CheckBox
        Me.chkTrackSilence = New System.Windows.Forms.CheckBox
        Me.cboPanelInterface = New System.Windows.Forms.ComboBox
        Me.lblPanelInterface = New System.Windows.Forms.Label
        Me.lblPanelSerial = New System.Windows.Forms.Label
        Me.txtPanelSerial = New System.Windows.Forms.TextBox
        Me.lblPanelProtocol = New System.Windows.Forms.Label
        Me.cboPanelProtocol = New System.Windows.Forms.ComboBox
        Me.lblPanelIP = New System.Windows.Forms.Label
        Me.txtPanelIP = New System.Windows.Forms.TextBox
        Me.lblPanelPort = New System.Windows.Forms.Label
        Me.txtPanelPort = New System.Windows.Forms.TextBox
        Me.gbSystem = New System.Windows.Forms.GroupBox
        Me.chkUseKeyDisable = New System.Windows.Forms.CheckBox
        Me.chkUseTamper = New System.Windows.Forms.CheckBox
        Me.gbPaging = New System.Windows.Forms.GroupBox
        Me.lblEvacAllMsg = New System.Windows.Forms.Label
        Me.cboEvacAllMsg = New System.Windows.Forms.ComboBox
        Me.lblEvacAllGroup = New System.Windows.Forms.Label
        Me.cboEvacAllGroup = New System.Windows.Forms.ComboBox
        Me.chkStopStreamOnPage = New System.Windows.Forms.CheckBox
        Me.chkDisableACFail = New System.Windows.Forms.CheckBox
        Me.gbCtrl = New System.Windows.Forms.GroupBox
        Me.chkDisplayAll = New System.Windows.Forms.CheckBox
        Me.nudCtrlTimeout = New System.Windows.Forms.NumericUpDown
        Me.lblCtrlTimeout = New System.Windows.Forms.Label
        Me.lblPrimACU = New System.Windows.Forms.Label
        Me.txtPrimACU = New System.Windows.Forms.TextBox
        Me.cboPriority = New System.Windows.Forms.ComboBox
        Me.lblPriority = New System.Windows.Forms.Label
        Me.cboCtrlFunction = New System.Windows.Forms.ComboBox
        Me.lblCtrlFunction = New System.Windows.Forms.Label
        Me.cmdApply = New System.Windows.Forms.Button
        Me.gbPanel.SuspendLayout()
        Me.gbSystem.SuspendLayout()
        Me.gbPaging.SuspendLayout()
        Me.gbCtrl.SuspendLayout()
        CType(Me.nudCtrlTimeout, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MainTabs
        '
        Me.MainTabs.Location = New System.Drawing.Point(16, 16)
        Me.MainTabs.Name = "MainTabs"
        Me.MainTabs.SelectedIndex = 0
        Me.MainTabs.Size = New System.Drawing.Size(546, 397)
        Me.MainTabs.TabIndex = 0
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.Image = My.Resources.Resources.ImgCancel
        Me.cmdCancel.Location = New System.Drawing.Point(484, 425)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(78, 24)
        Me.cmdCancel.TabIndex = 6
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdCancel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        'gbPanel
        '
        Me.gbPanel.Controls.Add(Me.chkPulseRelay)
        Me.gbPanel.Controls.Add(Me.chkTrackSilence)
        Me.gbPanel.Controls.Add(Me.cboPanelInterface)
        Me.gbPanel.Controls.Add(Me.lblPanelInterface)
        Me.gbPanel.Controls.Add(Me.lblPanelSerial)
        Me.gbPanel.Controls.Add(Me.txtPanelSerial)
        Me.gbPanel.Controls.Add(Me.lblPanelProtocol)
        Me.gbPanel.Controls.Add(Me.cboPanelProtocol)
        Me.gbPanel.Controls.Add(Me.lblPanelIP)
        Me.gbPanel.Controls.Add(Me.txtPanelIP)
        Me.gbPanel.Controls.Add(Me.lblPanelPort)
        Me.gbPanel.Controls.Add(Me.txtPanelPort)
        Me.gbPanel.Location = New System.Drawing.Point(34, 48)
        Me.gbPanel.Name = "gbPanel"
        Me.gbPanel.Size = New System.Drawing.Size(510, 347)
        Me.gbPanel.TabIndex = 1
        Me.gbPanel.TabStop = False
        Me.gbPanel.Visible = False
        '
        'chkPulseRelay
        '
        Me.chkPulseRelay.AutoSize = True
        Me.chkPulseRelay.Location = New System.Drawing.Point(126, 160)
        Me.chkPulseRelay.Name = "chkPulseRelay"
        Me.chkPulseRelay.Size = New System.Drawing.Size(150, 17)
        Me.chkPulseRelay.TabIndex = 6
        Me.chkPulseRelay.Text = "Pulse FACP Silence Relay"
        '
        'chkTrackSilence
        '
        Me.chkTrackSilence.AutoSize = True
        Me.chkTrackSilence.Location = New System.Drawing.Point(126, 128)
        Me.chkTrackSilence.Name = "chkTrackSilence"
        Me.chkTrackSilence.Size = New System.Drawing.Size(122, 17)
        Me.chkTrackSilence.TabIndex = 5
        Me.chkTrackSilence.Text = "Track Panel Silence"
        '
        'cboPanelInterface
        '
        Me.cboPanelInterface.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboPanelInterface.FormattingEnabled = True
        Me.cboPanelInterface.Location = New System.Drawing.Point(126, 21)
        Me.cboPanelInterface.Name = "cboPanelInterface"
        Me.cboPanelInterface.Size = New System.Drawing.Size(365, 21)
        Me.cboPanelInterface.TabIndex = 0
        '
        'lblPanelInterface
        '
        Me.lblPanelInterface.Location = New System.Drawing.Point(17, 21)
        Me.lblPanelInterface.Name = "lblPanelInterface"
        Me.lblPanelInterface.Size = New System.Drawing.Size(100, 20)
        Me.lblPanelInterface.TabIndex = 7
        Me.lblPanelInterface.Text = "Panel Interface:"
        Me.lblPanelInterface.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblPanelSerial
        '
        Me.lblPanelSerial.Location = New System.Drawing.Point(17, 93)
        Me.lblPanelSerial.Name = "lblPanelSerial"
        Me.lblPanelSerial.Size = New System.Drawing.Size(100, 20)
        Me.lblPanelSerial.TabIndex = 11
        Me.lblPanelSerial.Text = "Serial Format:"
        Me.lblPanelSerial.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtPanelSerial
        '
        Me.txtPanelSerial.Location = New System.Drawing.Point(126, 93)
        Me.txtPanelSerial.Name = "txtPanelSerial"
        Me.txtPanelSerial.Size = New System.Drawing.Size(365, 20)
        Me.txtPanelSerial.TabIndex = 2
        '
        'lblPanelProtocol
        '
        Me.lblPanelProtocol.Location = New System.Drawing.Point(17, 57)
        Me.lblPanelProtocol.Name = "lblPanelProtocol"
        Me.lblPanelProtocol.Size = New System.Drawing.Size(100, 20)
        Me.lblPanelProtocol.TabIndex = 8
        Me.lblPanelProtocol.Text = "Panel Protocol:"
        Me.lblPanelProtocol.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboPanelProtocol
        '
        Me.cboPanelProtocol.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboPanelProtocol.FormattingEnabled = True
        Me.cboPanelProtocol.Location = New System.Drawing.Point(126, 57)
        Me.cboPanelProtocol.Name = "cboPanelProtocol"
        Me.cboPanelProtocol.Size = New System.Drawing.Size(365, 21)
        Me.cboPanelProtocol.TabIndex = 1
        '
        'lblPanelIP
        '
        Me.lblPanelIP.Location = New System.Drawing.Point(17, 57)
        Me.lblPanelIP.Name = "lblPanelIP"
        Me.lblPanelIP.Size = New System.Drawing.Size(100, 20)
        Me.lblPanelIP.TabIndex = 9
        Me.lblPanelIP.Text = "IP Address:"
        Me.lblPanelIP.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtPanelIP
        '
        Me.txtPanelIP.Location = New System.Drawing.Point(126, 57)
        Me.txtPanelIP.MaxLength = 15
        Me.txtPanelIP.Name = "txtPanelIP"
        Me.txtPanelIP.Size = New System.Drawing.Size(365, 20)
        Me.txtPanelIP.TabIndex = 3
        '
        'lblPanelPort
        '
        Me.lblPanelPort.Location = New System.Drawing.Point(17, 93)
        Me.lblPanelPort.Name = "lblPanelPort"
        Me.lblPanelPort.Size = New System.Drawing.Size(100, 20)
        Me.lblPanelPort.TabIndex = 10
        Me.lblPanelPort.Text = "Port:"
        Me.lblPanelPort.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtPanelPort
        '
        Me.txtPanelPort.Location = New System.Drawing.Point(126, 93)
        Me.txtPanelPort.MaxLength = 5
        Me.txtPanelPort.Name = "txtPanelPort"
        Me.txtPanelPort.Size = New System.Drawing.Size(365, 20)
        Me.txtPanelPort.TabIndex = 4
        '
        'gbSystem
        '
        Me.gbSystem.Controls.Add(Me.chkUseKeyDisable)
        Me.gbSystem.Controls.Add(Me.chkUseTamper)
        Me.gbSystem.Location = New System.Drawing.Point(34, 48)
        Me.gbSystem.Name = "gbSystem"
        Me.gbSystem.Size = New System.Drawing.Size(510, 347)
        Me.gbSystem.TabIndex = 2
        Me.gbSystem.TabStop = False
        Me.gbSystem.Visible = False
        '
        'chkUseKeyDisable
        '
        Me.chkUseKeyDisable.AutoSize = True
        Me.chkUseKeyDisable.Location = New System.Drawing.Point(29, 70)
        Me.chkUseKeyDisable.Name = "chkUseKeyDisable"
        Me.chkUseKeyDisable.Size = New System.Drawing.Size(139, 17)
        Me.chkUseKeyDisable.TabIndex = 1
        Me.chkUseKeyDisable.Text = "Use Key Disable Switch"
        '
        'chkUseTamper
        '
        Me.chkUseTamper.AutoSize = True
        Me.chkUseTamper.Location = New System.Drawing.Point(29, 34)
        Me.chkUseTamper.Name = "chkUseTamper"
        Me.chkUseTamper.Size = New System.Drawing.Size(119, 17)
        Me.chkUseTamper.TabIndex = 0
        Me.chkUseTamper.Text = "Use Tamper Switch"
        '
        'gbPaging
        '
        Me.gbPaging.Controls.Add(Me.lblEvacAllMsg)
        Me.gbPaging.Controls.Add(Me.cboEvacAllMsg)
        Me.gbPaging.Controls.Add(Me.lblEvacAllGroup)
        Me.gbPaging.Controls.Add(Me.cboEvacAllGroup)
        Me.gbPaging.Controls.Add(Me.chkStopStreamOnPage)
        Me.gbPaging.Controls.Add(Me.chkDisableACFail)
        Me.gbPaging.Location = New System.Drawing.Point(34, 48)
        Me.gbPaging.Name = "gbPaging"
        Me.gbPaging.Size = New System.Drawing.Size(510, 347)
        Me.gbPaging.TabIndex = 3
        Me.gbPaging.TabStop = False
        Me.gbPaging.Visible = False
        '
        'lblEvacAllMsg
        '
        Me.lblEvacAllMsg.Location = New System.Drawing.Point(17, 21)
        Me.lblEvacAllMsg.Name = "lblEvacAllMsg"
        Me.lblEvacAllMsg.Size = New System.Drawing.Size(160, 20)
        Me.lblEvacAllMsg.TabIndex = 4
        Me.lblEvacAllMsg.Text = "Evacuate All Message:"
        Me.lblEvacAllMsg.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboEvacAllMsg
        '
        Me.cboEvacAllMsg.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboEvacAllMsg.Location = New System.Drawing.Point(183, 21)
        Me.cboEvacAllMsg.Name = "cboEvacAllMsg"
        Me.cboEvacAllMsg.Size = New System.Drawing.Size(308, 21)
        Me.cboEvacAllMsg.TabIndex = 0
        '
        'lblEvacAllGroup
        '
        Me.lblEvacAllGroup.Location = New System.Drawing.Point(17, 57)
        Me.lblEvacAllGroup.Name = "lblEvacAllGroup"
        Me.lblEvacAllGroup.Size = New System.Drawing.Size(160, 20)
        Me.lblEvacAllGroup.TabIndex = 5
        Me.lblEvacAllGroup.Text = "Evacuate All Audio Group:"
        Me.lblEvacAllGroup.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboEvacAllGroup
        '
        Me.cboEvacAllGroup.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboEvacAllGroup.Location = New System.Drawing.Point(183, 57)
        Me.cboEvacAllGroup.Name = "cboEvacAllGroup"
        Me.cboEvacAllGroup.Size = New System.Drawing.Size(308, 21)
        Me.cboEvacAllGroup.TabIndex = 1
        '
        'chkStopStreamOnPage
        '
        Me.chkStopStreamOnPage.AutoSize = True
        Me.chkStopStreamOnPage.Location = New System.Drawing.Point(17, 164)
        Me.chkStopStreamOnPage.Name = "chkStopStreamOnPage"
        Me.chkStopStreamOnPage.Size = New System.Drawing.Size(204, 17)
        Me.chkStopStreamOnPage.TabIndex = 3
        Me.chkStopStreamOnPage.Text = "Stop audio streams after manual page"
        '
        'chkDisableACFail
        '
        Me.chkDisableACFail.AutoSize = True
        Me.chkDisableACFail.Location = New System.Drawing.Point(17, 128)
        Me.chkDisableACFail.Name = "chkDisableACFail"
        Me.chkDisableACFail.Size = New System.Drawing.Size(220, 17)
        Me.chkDisableACFail.TabIndex = 2
        Me.chkDisableACFail.Text = "Disable non-emergency paging on AC fail"
        '
        'gbCtrl
        '
        Me.gbCtrl.Controls.Add(Me.chkDisplayAll)
        Me.gbCtrl.Controls.Add(Me.nudCtrlTimeout)
        Me.gbCtrl.Controls.Add(Me.lblCtrlTimeout)
        Me.gbCtrl.Controls.Add(Me.lblPrimACU)
        Me.gbCtrl.Controls.Add(Me.txtPrimACU)
        Me.gbCtrl.Controls.Add(Me.cboPriority)
        Me.gbCtrl.Controls.Add(Me.lblPriority)
        Me.gbCtrl.Controls.Add(Me.cboCtrlFunction)
        Me.gbCtrl.Controls.Add(Me.lblCtrlFunction)
        Me.gbCtrl.Location = New System.Drawing.Point(34, 48)
        Me.gbCtrl.Name = "gbCtrl"
        Me.gbCtrl.Size = New System.Drawing.Size(510, 347)
        Me.gbCtrl.TabIndex = 4
        Me.gbCtrl.TabStop = False
        Me.gbCtrl.Visible = False
        '
        'chkDisplayAll
        '
        Me.chkDisplayAll.AutoSize = True
        Me.chkDisplayAll.Location = New System.Drawing.Point(174, 164)
        Me.chkDisplayAll.Name = "chkDisplayAll"
        Me.chkDisplayAll.Size = New System.Drawing.Size(153, 17)
        Me.chkDisplayAll.TabIndex = 4
        Me.chkDisplayAll.Text = "Display events for all ACUs"
        '
        'nudCtrlTimeout
        '
        Me.nudCtrlTimeout.Location = New System.Drawing.Point(174, 128)
        Me.nudCtrlTimeout.Name = "nudCtrlTimeout"
        Me.nudCtrlTimeout.Size = New System.Drawing.Size(110, 20)
        Me.nudCtrlTimeout.TabIndex = 3
        '
        'lblCtrlTimeout
        '
        Me.lblCtrlTimeout.Location = New System.Drawing.Point(17, 128)
        Me.lblCtrlTimeout.Name = "lblCtrlTimeout"
        Me.lblCtrlTimeout.Size = New System.Drawing.Size(151, 20)
        Me.lblCtrlTimeout.TabIndex = 8
        Me.lblCtrlTimeout.Text = "Control Request Timeout:"
        Me.lblCtrlTimeout.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblPrimACU
        '
        Me.lblPrimACU.Location = New System.Drawing.Point(17, 93)
        Me.lblPrimACU.Name = "lblPrimACU"
        Me.lblPrimACU.Size = New System.Drawing.Size(151, 20)
        Me.lblPrimACU.TabIndex = 7
        Me.lblPrimACU.Text = "Primary ACU IP Address:"
        Me.lblPrimACU.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtPrimACU
        '
        Me.txtPrimACU.Location = New System.Drawing.Point(174, 93)
        Me.txtPrimACU.MaxLength = 15
        Me.txtPrimACU.Name = "txtPrimACU"
        Me.txtPrimACU.Size = New System.Drawing.Size(317, 20)
        Me.txtPrimACU.TabIndex = 2
        '
        'cboPriority
        '
        Me.cboPriority.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboPriority.FormattingEnabled = True
        Me.cboPriority.Location = New System.Drawing.Point(174, 57)
        Me.cboPriority.Name = "cboPriority"
        Me.cboPriority.Size = New System.Drawing.Size(317, 21)
        Me.cboPriority.TabIndex = 1
        '
        'lblPriority
        '
        Me.lblPriority.Location = New System.Drawing.Point(17, 57)
        Me.lblPriority.Name = "lblPriority"
        Me.lblPriority.Size = New System.Drawing.Size(151, 20)
        Me.lblPriority.TabIndex = 6
        Me.lblPriority.Text = "Endpoint Priority:"
        Me.lblPriority.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboCtrlFunction
        '
        Me.cboCtrlFunction.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboCtrlFunction.FormattingEnabled = True
        Me.cboCtrlFunction.Location = New System.Drawing.Point(174, 21)
        Me.cboCtrlFunction.Name = "cboCtrlFunction"
        Me.cboCtrlFunction.Size = New System.Drawing.Size(317, 21)
        Me.cboCtrlFunction.TabIndex = 0
        '
        'lblCtrlFunction
        '
        Me.lblCtrlFunction.Location = New System.Drawing.Point(17, 21)
        Me.lblCtrlFunction.Name = "lblCtrlFunction"
        Me.lblCtrlFunction.Size = New System.Drawing.Size(151, 20)
        Me.lblCtrlFunction.TabIndex = 5
        Me.lblCtrlFunction.Text = "Endpoint Function:"
        Me.lblCtrlFunction.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmdApply
        '
        Me.cmdApply.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdApply.Image = My.Resources.Resources.ImgAccept
        Me.cmdApply.Location = New System.Drawing.Point(400, 425)
        Me.cmdApply.Name = "cmdApply"
        Me.cmdApply.Size = New System.Drawing.Size(78, 24)
        Me.cmdApply.TabIndex = 5
        Me.cmdApply.Text = "&Apply"
        Me.cmdApply.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdApply.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        'frmLssGeneral
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(578, 460)
        Me.Controls.Add(Me.cmdApply)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.gbPanel)
        Me.Controls.Add(Me.gbPaging)
        Me.Controls.Add(Me.gbCtrl)
        Me.Controls.Add(Me.gbSystem)
        Me.Controls.Add(Me.MainTabs)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmLssGeneral"
        Me.ShowInTaskbar = False
        Me.Text = "General"
        Me.gbPanel.ResumeLayout(False)
        Me.gbPanel.PerformLayout()
        Me.gbSystem.ResumeLayout(False)
        Me.gbSystem.PerformLayout()
        Me.gbPaging.ResumeLayout(False)
        Me.gbPaging.PerformLayout()
        Me.gbCtrl.ResumeLayout(False)
        Me.gbCtrl.PerformLayout()
        CType(Me.nudCtrlTimeout, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents MainTabs As System.Windows.Forms.TabControl
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents gbPanel As System.Windows.Forms.GroupBox
    Friend WithEvents cboPanelInterface As System.Windows.Forms.ComboBox
    Friend WithEvents lblPanelInterface As System.Windows.Forms.Label
    Friend WithEvents txtPanelPort As System.Windows.Forms.TextBox
    Friend WithEvents txtPanelIP As System.Windows.Forms.TextBox
    Friend WithEvents lblPanelPort As System.Windows.Forms.Label
    Friend WithEvents lblPanelIP As System.Windows.Forms.Label
    Friend WithEvents cboPanelProtocol As System.Windows.Forms.ComboBox
    Friend WithEvents lblPanelProtocol As System.Windows.Forms.Label
    Friend WithEvents txtPanelSerial As System.Windows.Forms.TextBox
    Friend WithEvents lblPanelSerial As System.Windows.Forms.Label
    Friend WithEvents chkPulseRelay As System.Windows.Forms.CheckBox
    Friend WithEvents chkTrackSilence As System.Windows.Forms.CheckBox
    Friend WithEvents gbSystem As System.Windows.Forms.GroupBox
    Friend WithEvents chkUseKeyDisable As System.Windows.Forms.CheckBox
    Friend WithEvents chkUseTamper As System.Windows.Forms.CheckBox
    Friend WithEvents gbPaging As System.Windows.Forms.GroupBox
    Friend WithEvents chkStopStreamOnPage As System.Windows.Forms.CheckBox
    Friend WithEvents chkDisableACFail As System.Windows.Forms.CheckBox
    Friend WithEvents lblEvacAllMsg As System.Windows.Forms.Label
    Friend WithEvents cboEvacAllMsg As System.Windows.Forms.ComboBox
    Friend WithEvents lblEvacAllGroup As System.Windows.Forms.Label
    Friend WithEvents cboEvacAllGroup As System.Windows.Forms.ComboBox
    Friend WithEvents gbCtrl As System.Windows.Forms.GroupBox
    Friend WithEvents cboPriority As System.Windows.Forms.ComboBox
    Friend WithEvents lblPriority As System.Windows.Forms.Label
    Friend WithEvents cboCtrlFunction As System.Windows.Forms.ComboBox
    Friend WithEvents lblCtrlFunction As System.Windows.Forms.Label
    Friend WithEvents lblPrimACU As System.Windows.Forms.Label
    Friend WithEvents txtPrimACU As System.Windows.Forms.TextBox
    Friend WithEvents nudCtrlTimeout As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblCtrlTimeout As System.Windows.Forms.Label
    Friend WithEvents chkDisplayAll As System.Windows.Forms.CheckBox
    Friend WithEvents cmdApply As System.Windows.Forms.Button
End Class
