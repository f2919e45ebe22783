<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLssNacs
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmLssNacs))
        Me.lblControlMode = New System.Windows.Forms.Label()
        Me.cboControlMode = New System.Windows.Forms.ComboBox()
        Me.PanelIndependent = New System.Windows.Forms.Panel()
        Me.lblActivateScenario = New System.Windows.Forms.Label()
        Me.cboActivateScenario = New System.Windows.Forms.ComboBox()
        Me.cmdAddDeactivate = New System.Windows.Forms.Button()
        Me.cboDeactivateMode = New System.Windows.Forms.ComboBox()
        Me.cmdAddActivate = New System.Windows.Forms.Button()
        Me.lblDeactivateMode = New System.Windows.Forms.Label()
        Me.lblDeactivateScenario = New System.Windows.Forms.Label()
        Me.cboDeactivateScenario = New System.Windows.Forms.ComboBox()
        Me.PanelSync = New System.Windows.Forms.Panel()
        Me.chkVisualDevices = New System.Windows.Forms.CheckBox()
        Me.chkAudibleDevices = New System.Windows.Forms.CheckBox()
        Me.cboPattern = New System.Windows.Forms.ComboBox()
        Me.lblPattern = New System.Windows.Forms.Label()
        Me.cboSyncProtocol = New System.Windows.Forms.ComboBox()
        Me.lblSyncProtocol = New System.Windows.Forms.Label()
        Me.PanelGroups.SuspendLayout()
        Me.gbMain.SuspendLayout()
        Me.PanelIndependent.SuspendLayout()
        Me.PanelSync.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelGroups
        '
        Me.PanelGroups.Location = New System.Drawing.Point(7, 190)
        Me.PanelGroups.Size = New System.Drawing.Size(497, 250)
        Me.PanelGroups.TabIndex = 6
        '
        'lvGroups
        '
        Me.lvGroups.Size = New System.Drawing.Size(475, 197)
        '
        'gbMain
        '
        Me.gbMain.Controls.Add(Me.lblControlMode)
        Me.gbMain.Controls.Add(Me.cboControlMode)
        Me.gbMain.Controls.Add(Me.PanelSync)
        Me.gbMain.Controls.Add(Me.PanelIndependent)
        Me.gbMain.Controls.SetChildIndex(Me.PanelGroups, 0)
        Me.gbMain.Controls.SetChildIndex(Me.PanelIndependent, 0)
        Me.gbMain.Controls.SetChildIndex(Me.PanelSync, 0)
        Me.gbMain.Controls.SetChildIndex(Me.lblDesc, 0)
        Me.gbMain.Controls.SetChildIndex(Me.txtDesc, 0)
        Me.gbMain.Controls.SetChildIndex(Me.cboControlMode, 0)
        Me.gbMain.Controls.SetChildIndex(Me.lblControlMode, 0)
        '
        'txtDesc
        '
        Me.txtDesc.Location = New System.Drawing.Point(157, 24)
        Me.txtDesc.Size = New System.Drawing.Size(338, 20)
        '
        'lblControlMode
        '
        Me.lblControlMode.Location = New System.Drawing.Point(17, 54)
        Me.lblControlMode.Name = "lblControlMode"
        Me.lblControlMode.Size = New System.Drawing.Size(134, 20)
        Me.lblControlMode.TabIndex = 3
        Me.lblControlMode.Text = "NAC Function:"
        Me.lblControlMode.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboControlMode
        '
        Me.cboControlMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboControlMode.Location = New System.Drawing.Point(157, 54)
        Me.cboControlMode.Name = "cboControlMode"
        Me.cboControlMode.Size = New System.Drawing.Size(338, 21)
        Me.cboControlMode.TabIndex = 2
        '
        'PanelIndependent
        '
        Me.PanelIndependent.Controls.Add(Me.lblActivateScenario)
        Me.PanelIndependent.Controls.Add(Me.cboActivateScenario)
        Me.PanelIndependent.Controls.Add(Me.cmdAddDeactivate)
        Me.PanelIndependent.Controls.Add(Me.cboDeactivateMode)
        Me.PanelIndependent.Controls.Add(Me.cmdAddActivate)
        Me.PanelIndependent.Controls.Add(Me.lblDeactivateMode)
        Me.PanelIndependent.Controls.Add(Me.lblDeactivateScenario)
        Me.PanelIndependent.Controls.Add(Me.cboDeactivateScenario)
        Me.PanelIndependent.Location = New System.Drawing.Point(7, 190)
        Me.PanelIndependent.Name = "PanelIndependent"
        Me.PanelIndependent.Size = New System.Drawing.Size(497, 100)
        Me.PanelIndependent.TabIndex = 5
        Me.PanelIndependent.Visible = False
        '
        'lblActivateScenario
        '
        Me.lblActivateScenario.Location = New System.Drawing.Point(10, 5)
        Me.lblActivateScenario.Name = "lblActivateScenario"
        Me.lblActivateScenario.Size = New System.Drawing.Size(134, 20)
        Me.lblActivateScenario.TabIndex = 5
        Me.lblActivateScenario.Text = "Activation Scenario:"
        Me.lblActivateScenario.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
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
        'cmdAddDeactivate
        '
        Me.cmdAddDeactivate.Image = CType(resources.GetObject("cmdAddDeactivate.Image"), System.Drawing.Image)
        Me.cmdAddDeactivate.Location = New System.Drawing.Point(462, 70)
        Me.cmdAddDeactivate.Name = "cmdAddDeactivate"
        Me.cmdAddDeactivate.Size = New System.Drawing.Size(26, 26)
        Me.cmdAddDeactivate.TabIndex = 4
        Me.cmdAddDeactivate.Visible = False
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
        'cmdAddActivate
        '
        Me.cmdAddActivate.Image = CType(resources.GetObject("cmdAddActivate.Image"), System.Drawing.Image)
        Me.cmdAddActivate.Location = New System.Drawing.Point(462, 2)
        Me.cmdAddActivate.Name = "cmdAddActivate"
        Me.cmdAddActivate.Size = New System.Drawing.Size(26, 26)
        Me.cmdAddActivate.TabIndex = 1
        '
        'lblDeactivateMode
        '
        Me.lblDeactivateMode.Location = New System.Drawing.Point(10, 39)
        Me.lblDeactivateMode.Name = "lblDeactivateMode"
        Me.lblDeactivateMode.Size = New System.Drawing.Size(134, 20)
        Me.lblDeactivateMode.TabIndex = 6
        Me.lblDeactivateMode.Text = "Deactivation Mode:"
        Me.lblDeactivateMode.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblDeactivateScenario
        '
        Me.lblDeactivateScenario.Location = New System.Drawing.Point(10, 73)
        Me.lblDeactivateScenario.Name = "lblDeactivateScenario"
        Me.lblDeactivateScenario.Size = New System.Drawing.Size(134, 20)
        Me.lblDeactivateScenario.TabIndex = 7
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
        'PanelSync
        '
        Me.PanelSync.Controls.Add(Me.chkVisualDevices)
        Me.PanelSync.Controls.Add(Me.chkAudibleDevices)
        Me.PanelSync.Controls.Add(Me.cboPattern)
        Me.PanelSync.Controls.Add(Me.lblPattern)
        Me.PanelSync.Controls.Add(Me.cboSyncProtocol)
        Me.PanelSync.Controls.Add(Me.lblSyncProtocol)
        Me.PanelSync.Location = New System.Drawing.Point(7, 83)
        Me.PanelSync.Name = "PanelSync"
        Me.PanelSync.Size = New System.Drawing.Size(497, 101)
        Me.PanelSync.TabIndex = 4
        Me.PanelSync.Visible = False
        '
        'chkVisualDevices
        '
        Me.chkVisualDevices.AutoSize = True
        Me.chkVisualDevices.Location = New System.Drawing.Point(311, 73)
        Me.chkVisualDevices.Name = "chkVisualDevices"
        Me.chkVisualDevices.Size = New System.Drawing.Size(96, 17)
        Me.chkVisualDevices.TabIndex = 3
        Me.chkVisualDevices.Text = "Visual Devices"
        Me.chkVisualDevices.UseVisualStyleBackColor = True
        '
        'chkAudibleDevices
        '
        Me.chkAudibleDevices.AutoSize = True
        Me.chkAudibleDevices.Location = New System.Drawing.Point(150, 73)
        Me.chkAudibleDevices.Name = "chkAudibleDevices"
        Me.chkAudibleDevices.Size = New System.Drawing.Size(103, 17)
        Me.chkAudibleDevices.TabIndex = 2
        Me.chkAudibleDevices.Text = "Audible Devices"
        Me.chkAudibleDevices.UseVisualStyleBackColor = True
        '
        'cboPattern
        '
        Me.cboPattern.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboPattern.FormattingEnabled = True
        Me.cboPattern.Location = New System.Drawing.Point(150, 39)
        Me.cboPattern.Name = "cboPattern"
        Me.cboPattern.Size = New System.Drawing.Size(338, 21)
        Me.cboPattern.TabIndex = 1
        '
        'lblPattern
        '
        Me.lblPattern.Location = New System.Drawing.Point(10, 39)
        Me.lblPattern.Name = "lblPattern"
        Me.lblPattern.Size = New System.Drawing.Size(134, 20)
        Me.lblPattern.TabIndex = 5
        Me.lblPattern.Text = "NAC Pattern:"
        Me.lblPattern.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboSyncProtocol
        '
        Me.cboSyncProtocol.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSyncProtocol.FormattingEnabled = True
        Me.cboSyncProtocol.Location = New System.Drawing.Point(150, 5)
        Me.cboSyncProtocol.Name = "cboSyncProtocol"
        Me.cboSyncProtocol.Size = New System.Drawing.Size(338, 21)
        Me.cboSyncProtocol.TabIndex = 0
        '
        'lblSyncProtocol
        '
        Me.lblSyncProtocol.Location = New System.Drawing.Point(10, 5)
        Me.lblSyncProtocol.Name = "lblSyncProtocol"
        Me.lblSyncProtocol.Size = New System.Drawing.Size(134, 20)
        Me.lblSyncProtocol.TabIndex = 4
        Me.lblSyncProtocol.Text = "Sync Protocol:"
        Me.lblSyncProtocol.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'frmLssNacs
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(578, 589)
        Me.Name = "frmLssNacs"
        Me.PanelGroups.ResumeLayout(False)
        Me.gbMain.ResumeLayout(False)
        Me.gbMain.PerformLayout()
        Me.PanelIndependent.ResumeLayout(False)
        Me.PanelSync.ResumeLayout(False)
        Me.PanelSync.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblControlMode As System.Windows.Forms.Label
    Friend WithEvents cboControlMode As System.Windows.Forms.ComboBox
    Friend WithEvents PanelIndependent As System.Windows.Forms.Panel
    Friend WithEvents lblActivateScenario As System.Windows.Forms.Label
    Friend WithEvents cboActivateScenario As System.Windows.Forms.ComboBox
    Friend WithEvents cmdAddDeactivate As System.Windows.Forms.Button
    Friend WithEvents cboDeactivateMode As System.Windows.Forms.ComboBox
    Friend WithEvents cmdAddActivate As System.Windows.Forms.Button
    Friend WithEvents lblDeactivateMode As System.Windows.Forms.Label
    Friend WithEvents cboDeactivateScenario As System.Windows.Forms.ComboBox
    Friend WithEvents lblDeactivateScenario As System.Windows.Forms.Label
    Friend WithEvents PanelSync As System.Windows.Forms.Panel
    Friend WithEvents cboSyncProtocol As System.Windows.Forms.ComboBox
    Friend WithEvents lblSyncProtocol As System.Windows.Forms.Label
    Friend WithEvents cboPattern As System.Windows.Forms.ComboBox
    Friend WithEvents lblPattern As System.Windows.Forms.Label
    Friend WithEvents chkVisualDevices As System.Windows.Forms.CheckBox
    Friend WithEvents chkAudibleDevices As System.Windows.Forms.CheckBox

End Class
