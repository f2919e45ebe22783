<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSerialCards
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
        Me.cmdDetect = New System.Windows.Forms.Button
        Me.cmdApply = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.dg1 = New System.Windows.Forms.DataGridView
        Me.cmdMatch = New System.Windows.Forms.Button
        Me.chkKeepSettings = New System.Windows.Forms.CheckBox
        Me.gbSettings = New System.Windows.Forms.GroupBox
        Me.chkAllowConflicts = New System.Windows.Forms.CheckBox
        Me.lblFirstAutoCode = New System.Windows.Forms.Label
        Me.txtFirstAutoCode = New System.Windows.Forms.TextBox
        Me.cboAutoNumType = New System.Windows.Forms.ComboBox
        Me.lblAutoNumType = New System.Windows.Forms.Label
        Me.PanelButtons = New System.Windows.Forms.Panel
        CType(Me.dg1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbSettings.SuspendLayout()
        Me.PanelButtons.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdDetect
        '
        Me.cmdDetect.Location = New System.Drawing.Point(8, 7)
        Me.cmdDetect.Name = "cmdDetect"
        Me.cmdDetect.Size = New System.Drawing.Size(117, 24)
        Me.cmdDetect.TabIndex = 0
        Me.cmdDetect.Text = "&Detect Cards"
        '
        'cmdApply
        '
        Me.cmdApply.Image = My.Resources.Resources.ApplySmall
        Me.cmdApply.Location = New System.Drawing.Point(421, 7)
        Me.cmdApply.Name = "cmdApply"
        Me.cmdApply.Size = New System.Drawing.Size(78, 24)
        Me.cmdApply.TabIndex = 2
        Me.cmdApply.Text = "&Apply"
        Me.cmdApply.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdApply.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        'cmdCancel
        '
        Me.cmdCancel.Image = My.Resources.Resources.CancelSmall
        Me.cmdCancel.Location = New System.Drawing.Point(505, 7)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(78, 24)
        Me.cmdCancel.TabIndex = 3
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdCancel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        'dg1
        '
        Me.dg1.AllowUserToAddRows = False
        Me.dg1.AllowUserToDeleteRows = False
        Me.dg1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dg1.Location = New System.Drawing.Point(16, 145)
        Me.dg1.Name = "dg1"
        Me.dg1.Size = New System.Drawing.Size(575, 372)
        Me.dg1.TabIndex = 1
        '
        'cmdMatch
        '
        Me.cmdMatch.Location = New System.Drawing.Point(131, 7)
        Me.cmdMatch.Name = "cmdMatch"
        Me.cmdMatch.Size = New System.Drawing.Size(117, 24)
        Me.cmdMatch.TabIndex = 1
        Me.cmdMatch.Text = "&Match Detected"
        '
        'chkKeepSettings
        '
        Me.chkKeepSettings.AutoSize = True
        Me.chkKeepSettings.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkKeepSettings.Location = New System.Drawing.Point(23, 81)
        Me.chkKeepSettings.Name = "chkKeepSettings"
        Me.chkKeepSettings.Size = New System.Drawing.Size(352, 17)
        Me.chkKeepSettings.TabIndex = 3
        Me.chkKeepSettings.Text = "Preserve applicable settings when changing programmed card types"
        Me.chkKeepSettings.UseVisualStyleBackColor = True
        '
        'gbSettings
        '
        Me.gbSettings.Controls.Add(Me.chkAllowConflicts)
        Me.gbSettings.Controls.Add(Me.lblFirstAutoCode)
        Me.gbSettings.Controls.Add(Me.txtFirstAutoCode)
        Me.gbSettings.Controls.Add(Me.cboAutoNumType)
        Me.gbSettings.Controls.Add(Me.lblAutoNumType)
        Me.gbSettings.Controls.Add(Me.chkKeepSettings)
        Me.gbSettings.Location = New System.Drawing.Point(16, 16)
        Me.gbSettings.Name = "gbSettings"
        Me.gbSettings.Size = New System.Drawing.Size(577, 112)
        Me.gbSettings.TabIndex = 0
        Me.gbSettings.TabStop = False
        Me.gbSettings.Text = "Settings"
        '
        'chkAllowConflicts
        '
        Me.chkAllowConflicts.AutoSize = True
        Me.chkAllowConflicts.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkAllowConflicts.Location = New System.Drawing.Point(23, 56)
        Me.chkAllowConflicts.Name = "chkAllowConflicts"
        Me.chkAllowConflicts.Size = New System.Drawing.Size(379, 17)
        Me.chkAllowConflicts.TabIndex = 2
        Me.chkAllowConflicts.Text = "Allow code conflicts to be created if needed to preserve dialing plan order"
        Me.chkAllowConflicts.UseVisualStyleBackColor = True
        '
        'lblFirstAutoCode
        '
        Me.lblFirstAutoCode.Location = New System.Drawing.Point(318, 23)
        Me.lblFirstAutoCode.Name = "lblFirstAutoCode"
        Me.lblFirstAutoCode.Size = New System.Drawing.Size(134, 23)
        Me.lblFirstAutoCode.TabIndex = 5
        Me.lblFirstAutoCode.Text = "Dial Code:"
        Me.lblFirstAutoCode.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtFirstAutoCode
        '
        Me.txtFirstAutoCode.Location = New System.Drawing.Point(458, 24)
        Me.txtFirstAutoCode.Name = "txtFirstAutoCode"
        Me.txtFirstAutoCode.Size = New System.Drawing.Size(100, 20)
        Me.txtFirstAutoCode.TabIndex = 1
        '
        'cboAutoNumType
        '
        Me.cboAutoNumType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboAutoNumType.FormattingEnabled = True
        Me.cboAutoNumType.Location = New System.Drawing.Point(180, 24)
        Me.cboAutoNumType.Name = "cboAutoNumType"
        Me.cboAutoNumType.Size = New System.Drawing.Size(132, 21)
        Me.cboAutoNumType.TabIndex = 0
        '
        'lblAutoNumType
        '
        Me.lblAutoNumType.Location = New System.Drawing.Point(16, 23)
        Me.lblAutoNumType.Name = "lblAutoNumType"
        Me.lblAutoNumType.Size = New System.Drawing.Size(158, 23)
        Me.lblAutoNumType.TabIndex = 4
        Me.lblAutoNumType.Text = "Auto Dial Code Assignment:"
        Me.lblAutoNumType.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PanelButtons
        '
        Me.PanelButtons.Controls.Add(Me.cmdCancel)
        Me.PanelButtons.Controls.Add(Me.cmdMatch)
        Me.PanelButtons.Controls.Add(Me.cmdApply)
        Me.PanelButtons.Controls.Add(Me.cmdDetect)
        Me.PanelButtons.Location = New System.Drawing.Point(8, 523)
        Me.PanelButtons.Name = "PanelButtons"
        Me.PanelButtons.Size = New System.Drawing.Size(593, 38)
        Me.PanelButtons.TabIndex = 2
        '
        'frmSerialCards
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(608, 565)
        Me.Controls.Add(Me.gbSettings)
        Me.Controls.Add(Me.dg1)
        Me.Controls.Add(Me.PanelButtons)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "frmSerialCards"
        Me.ShowInTaskbar = False
        Me.Text = "Serial Bus"
        CType(Me.dg1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbSettings.ResumeLayout(False)
        Me.gbSettings.PerformLayout()
        Me.PanelButtons.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cmdDetect As System.Windows.Forms.Button
    Friend WithEvents cmdApply As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents dg1 As System.Windows.Forms.DataGridView
    Friend WithEvents cmdMatch As System.Windows.Forms.Button
    Friend WithEvents chkKeepSettings As System.Windows.Forms.CheckBox
    Friend WithEvents gbSettings As System.Windows.Forms.GroupBox
    Friend WithEvents chkAllowConflicts As System.Windows.Forms.CheckBox
    Friend WithEvents lblFirstAutoCode As System.Windows.Forms.Label
    Friend WithEvents txtFirstAutoCode As System.Windows.Forms.TextBox
    Friend WithEvents cboAutoNumType As System.Windows.Forms.ComboBox
    Friend WithEvents lblAutoNumType As System.Windows.Forms.Label
    Friend WithEvents PanelButtons As System.Windows.Forms.Panel
End Class
