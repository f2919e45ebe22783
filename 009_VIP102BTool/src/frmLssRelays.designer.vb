<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLssRelays
    Inherits VIP102BTool.frmLssResourceGroup

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmLssRelays))
        Me.lblRelayMode = New System.Windows.Forms.Label()
        Me.cboRelayMode = New System.Windows.Forms.ComboBox()
        Me.cboActivateScenario = New System.Windows.Forms.ComboBox()
        Me.lblActivateScenario = New System.Windows.Forms.Label()
        Me.lblDeactivateMode = New System.Windows.Forms.Label()
        Me.cboDeactivateMode = New System.Windows.Forms.ComboBox()
        Me.lblDeactivateScenario = New System.Windows.Forms.Label()
        Me.cboDeactivateScenario = New System.Windows.Forms.ComboBox()
        Me.cmdAddActivate = New System.Windows.Forms.Button()
        Me.cmdAddDeactivate = New System.Windows.Forms.Button()
        Me.lblPulse = New System.Windows.Forms.Label()
        Me.nudPulse = New System.Windows.Forms.NumericUpDown()
        Me.PanelIndependent = New System.Windows.Forms.Panel()
        Me.PanelGroups.SuspendLayout()
        Me.gbMain.SuspendLayout()
        CType(Me.nudPulse, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelIndependent.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelGroups
        '
        Me.PanelGroups.TabIndex = 4
        '
        'gbMain
        '
        Me.gbMain.Controls.Add(Me.lblRelayMode)
        Me.gbMain.Controls.Add(Me.cboRelayMode)
        Me.gbMain.Controls.Add(Me.PanelIndependent)
        Me.gbMain.Controls.SetChildIndex(Me.PanelGroups, 0)
        Me.gbMain.Controls.SetChildIndex(Me.PanelIndependent, 0)
        Me.gbMain.Controls.SetChildIndex(Me.cboRelayMode, 0)
        Me.gbMain.Controls.SetChildIndex(Me.lblRelayMode, 0)
        Me.gbMain.Controls.SetChildIndex(Me.lblDesc, 0)
        Me.gbMain.Controls.SetChildIndex(Me.txtDesc, 0)
        '
        'lblDesc
        '
        Me.lblDesc.Size = New System.Drawing.Size(134, 20)
        '
        'txtDesc
        '
        Me.txtDesc.Location = New System.Drawing.Point(157, 24)
        Me.txtDesc.Size = New System.Drawing.Size(338, 20)
        '
        'lblRelayMode
        '
        Me.lblRelayMode.Location = New System.Drawing.Point(17, 54)
        Me.lblRelayMode.Name = "lblRelayMode"
        Me.lblRelayMode.Size = New System.Drawing.Size(134, 20)
        Me.lblRelayMode.TabIndex = 3
        Me.lblRelayMode.Text = "Relay Function:"
        Me.lblRelayMode.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboRelayMode
        '
        Me.cboRelayMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboRelayMode.Location = New System.Drawing.Point(157, 54)
        Me.cboRelayMode.Name = "cboRelayMode"
        Me.cboRelayMode.Size = New System.Drawing.Size(338, 21)
        Me.cboRelayMode.TabIndex = 2
        '
        'cboActivateScenario
        '
        Me.cboActivateScenario.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboActivateScenario.FormattingEnabled = True
        Me.cboActivateScenario.Location = New System.Drawing.Point(150, 5)
        Me.cboActivateScenario.Name = "cboActivateScenario"
        Me.cboActivateScenario.Size = New System.Drawing.Size(306, 21)
        Me.cboActivateScenario.TabIndex = 0
        '
        'lblActivateScenario
        '
        Me.lblActivateScenario.Location = New System.Drawing.Point(10, 5)
        Me.lblActivateScenario.Name = "lblActivateScenario"
        Me.lblActivateScenario.Size = New System.Drawing.Size(134, 20)
        Me.lblActivateScenario.TabIndex = 6
        Me.lblActivateScenario.Text = "Activation Scenario:"
        Me.lblActivateScenario.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblDeactivateMode
        '
        Me.lblDeactivateMode.Location = New System.Drawing.Point(10, 39)
        Me.lblDeactivateMode.Name = "lblDeactivateMode"
        Me.lblDeactivateMode.Size = New System.Drawing.Size(134, 20)
        Me.lblDeactivateMode.TabIndex = 7
        Me.lblDeactivateMode.Text = "Deactivation Mode:"
        Me.lblDeactivateMode.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboDeactivateMode
        '
        Me.cboDeactivateMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDeactivateMode.FormattingEnabled = True
        Me.cboDeactivateMode.Location = New System.Drawing.Point(150, 39)
        Me.cboDeactivateMode.Name = "cboDeactivateMode"
        Me.cboDeactivateMode.Size = New System.Drawing.Size(306, 21)
        Me.cboDeactivateMode.TabIndex = 2
        '
        'lblDeactivateScenario
        '
        Me.lblDeactivateScenario.Location = New System.Drawing.Point(10, 73)
        Me.lblDeactivateScenario.Name = "lblDeactivateScenario"
        Me.lblDeactivateScenario.Size = New System.Drawing.Size(134, 20)
        Me.lblDeactivateScenario.TabIndex = 8
        Me.lblDeactivateScenario.Text = "Deactivation Scenario:"
        Me.lblDeactivateScenario.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblDeactivateScenario.Visible = False
        '
        'cboDeactivateScenario
        '
        Me.cboDeactivateScenario.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDeactivateScenario.FormattingEnabled = True
        Me.cboDeactivateScenario.Location = New System.Drawing.Point(150, 73)
        Me.cboDeactivateScenario.Name = "cboDeactivateScenario"
        Me.cboDeactivateScenario.Size = New System.Drawing.Size(306, 21)
        Me.cboDeactivateScenario.TabIndex = 3
        Me.cboDeactivateScenario.Visible = False
        '
        'cmdAddActivate
        '
        Me.cmdAddActivate.Image = CType(resources.GetObject("cmdAddActivate.Image"), System.Drawing.Image)
        Me.cmdAddActivate.Location = New System.Drawing.Point(462, 2)
        Me.cmdAddActivate.Name = "cmdAddActivate"
        Me.cmdAddActivate.Size = New System.Drawing.Size(26, 26)
        Me.cmdAddActivate.TabIndex = 1
        '
        'cmdAddDeactivate
        '
        Me.cmdAddDeactivate.Image = CType(resources.GetObject("cmdAddDeactivate.Image"), System.Drawing.Image)
        Me.cmdAddDeactivate.Location = New System.Drawing.Point(462, 70)
        Me.cmdAddDeactivate.Name = "cmdAddDeactivate"
        Me.cmdAddDeactivate.Size = New System.Drawing.Size(26, 26)
        Me.cmdAddDeactivate.TabIndex = 4
        Me.cmdAddDeactivate.Visible = False
        '
        'lblPulse
        '
        Me.lblPulse.Location = New System.Drawing.Point(10, 73)
        Me.lblPulse.Name = "lblPulse"
        Me.lblPulse.Size = New System.Drawing.Size(134, 20)
        Me.lblPulse.TabIndex = 9
        Me.lblPulse.Text = "Pulse On (seconds):"
        Me.lblPulse.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblPulse.Visible = False
        '
        'nudPulse
        '
        Me.nudPulse.Location = New System.Drawing.Point(150, 73)
        Me.nudPulse.Name = "nudPulse"
        Me.nudPulse.Size = New System.Drawing.Size(306, 20)
        Me.nudPulse.TabIndex = 5
        Me.nudPulse.Visible = False
        '
        'PanelIndependent
        '
        Me.PanelIndependent.Controls.Add(Me.lblActivateScenario)
        Me.PanelIndependent.Controls.Add(Me.cboActivateScenario)
        Me.PanelIndependent.Controls.Add(Me.cmdAddDeactivate)
        Me.PanelIndependent.Controls.Add(Me.cboDeactivateMode)
        Me.PanelIndependent.Controls.Add(Me.cmdAddActivate)
        Me.PanelIndependent.Controls.Add(Me.lblDeactivateMode)
        Me.PanelIndependent.Controls.Add(Me.cboDeactivateScenario)
        Me.PanelIndependent.Controls.Add(Me.lblDeactivateScenario)
        Me.PanelIndependent.Controls.Add(Me.lblPulse)
        Me.PanelIndependent.Controls.Add(Me.nudPulse)
        Me.PanelIndependent.Location = New System.Drawing.Point(7, 83)
        Me.PanelIndependent.Name = "PanelIndependent"
        Me.PanelIndependent.Size = New System.Drawing.Size(497, 100)
        Me.PanelIndependent.TabIndex = 5
        Me.PanelIndependent.Visible = False
        '
        'frmLssRelays
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(578, 589)
        Me.Name = "frmLssRelays"
        Me.PanelGroups.ResumeLayout(False)
        Me.gbMain.ResumeLayout(False)
        Me.gbMain.PerformLayout()
        CType(Me.nudPulse, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelIndependent.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblRelayMode As System.Windows.Forms.Label
    Friend WithEvents cboRelayMode As System.Windows.Forms.ComboBox
    Friend WithEvents lblDeactivateScenario As System.Windows.Forms.Label
    Friend WithEvents cboDeactivateScenario As System.Windows.Forms.ComboBox
    Friend WithEvents lblDeactivateMode As System.Windows.Forms.Label
    Friend WithEvents cboDeactivateMode As System.Windows.Forms.ComboBox
    Friend WithEvents lblActivateScenario As System.Windows.Forms.Label
    Friend WithEvents cboActivateScenario As System.Windows.Forms.ComboBox
    Friend WithEvents cmdAddDeactivate As System.Windows.Forms.Button
    Friend WithEvents cmdAddActivate As System.Windows.Forms.Button
    Friend WithEvents nudPulse As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblPulse As System.Windows.Forms.Label
    Friend WithEvents PanelIndependent As System.Windows.Forms.Panel
End Class
