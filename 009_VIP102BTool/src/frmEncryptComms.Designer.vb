<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmEncryptComms
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.gbSettings = New System.Windows.Forms.GroupBox()
        Me.cmdEditKey = New System.Windows.Forms.Button()
        Me.cmdClearSelected = New System.Windows.Forms.Button()
        Me.cmdClearAll = New System.Windows.Forms.Button()
        Me.cmdApplySelected = New System.Windows.Forms.Button()
        Me.cmdApplyAll = New System.Windows.Forms.Button()
        Me.chkEncryptAudio = New System.Windows.Forms.CheckBox()
        Me.chkEncryptFlag = New System.Windows.Forms.CheckBox()
        Me.cmdAddKey = New System.Windows.Forms.Button()
        Me.cboEncryptKey = New System.Windows.Forms.ComboBox()
        Me.lblEncryptKey = New System.Windows.Forms.Label()
        Me.lblWarning = New System.Windows.Forms.Label()
        Me.dg1 = New System.Windows.Forms.DataGridView()
        Me.colCheck = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.colName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colMac = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colIP = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colType = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colEncrypt = New System.Windows.Forms.DataGridViewImageColumn()
        Me.colAudio = New System.Windows.Forms.DataGridViewImageColumn()
        Me.colKeyGroup = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colEncryptFlag = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colAudioFlag = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colKeyValue = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cmdNone = New System.Windows.Forms.Button()
        Me.cmdAll = New System.Windows.Forms.Button()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.pbNotSupported = New System.Windows.Forms.PictureBox()
        Me.lblNotSupported = New System.Windows.Forms.Label()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.StatusLabelMsg = New System.Windows.Forms.ToolStripStatusLabel()
        Me.cmdCancel = New System.Windows.Forms.ToolStripDropDownButton()
        Me.gbSettings.SuspendLayout()
        CType(Me.dg1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbNotSupported, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbSettings
        '
        Me.gbSettings.Controls.Add(Me.cmdEditKey)
        Me.gbSettings.Controls.Add(Me.cmdClearSelected)
        Me.gbSettings.Controls.Add(Me.cmdClearAll)
        Me.gbSettings.Controls.Add(Me.cmdApplySelected)
        Me.gbSettings.Controls.Add(Me.cmdApplyAll)
        Me.gbSettings.Controls.Add(Me.chkEncryptAudio)
        Me.gbSettings.Controls.Add(Me.chkEncryptFlag)
        Me.gbSettings.Controls.Add(Me.cmdAddKey)
        Me.gbSettings.Controls.Add(Me.cboEncryptKey)
        Me.gbSettings.Controls.Add(Me.lblEncryptKey)
        Me.gbSettings.Controls.Add(Me.lblWarning)
        Me.gbSettings.Location = New System.Drawing.Point(13, 6)
        Me.gbSettings.Name = "gbSettings"
        Me.gbSettings.Size = New System.Drawing.Size(735, 141)
        Me.gbSettings.TabIndex = 0
        Me.gbSettings.TabStop = False
        '
        'cmdEditKey
        '
        Me.cmdEditKey.Image = My.Resources.Resources.PencilSmall
        Me.cmdEditKey.Location = New System.Drawing.Point(557, 18)
        Me.cmdEditKey.Name = "cmdEditKey"
        Me.cmdEditKey.Size = New System.Drawing.Size(26, 26)
        Me.cmdEditKey.TabIndex = 4
        '
        'cmdClearSelected
        '
        Me.cmdClearSelected.Location = New System.Drawing.Point(610, 106)
        Me.cmdClearSelected.Name = "cmdClearSelected"
        Me.cmdClearSelected.Size = New System.Drawing.Size(109, 23)
        Me.cmdClearSelected.TabIndex = 8
        Me.cmdClearSelected.Text = "Clear Selected"
        '
        'cmdClearAll
        '
        Me.cmdClearAll.Location = New System.Drawing.Point(610, 77)
        Me.cmdClearAll.Name = "cmdClearAll"
        Me.cmdClearAll.Size = New System.Drawing.Size(109, 23)
        Me.cmdClearAll.TabIndex = 7
        Me.cmdClearAll.Text = "Clear All"
        '
        'cmdApplySelected
        '
        Me.cmdApplySelected.Location = New System.Drawing.Point(610, 48)
        Me.cmdApplySelected.Name = "cmdApplySelected"
        Me.cmdApplySelected.Size = New System.Drawing.Size(109, 23)
        Me.cmdApplySelected.TabIndex = 6
        Me.cmdApplySelected.Text = "Apply Selected"
        '
        'cmdApplyAll
        '
        Me.cmdApplyAll.Location = New System.Drawing.Point(610, 19)
        Me.cmdApplyAll.Name = "cmdApplyAll"
        Me.cmdApplyAll.Size = New System.Drawing.Size(109, 23)
        Me.cmdApplyAll.TabIndex = 5
        Me.cmdApplyAll.Text = "Apply All"
        '
        'chkEncryptAudio
        '
        Me.chkEncryptAudio.AutoSize = True
        Me.chkEncryptAudio.Location = New System.Drawing.Point(23, 55)
        Me.chkEncryptAudio.Name = "chkEncryptAudio"
        Me.chkEncryptAudio.Size = New System.Drawing.Size(133, 17)
        Me.chkEncryptAudio.TabIndex = 1
        Me.chkEncryptAudio.Text = "Encrypt Audio Streams"
        '
        'chkEncryptFlag
        '
        Me.chkEncryptFlag.AutoSize = True
        Me.chkEncryptFlag.Location = New System.Drawing.Point(23, 23)
        Me.chkEncryptFlag.Name = "chkEncryptFlag"
        Me.chkEncryptFlag.Size = New System.Drawing.Size(168, 17)
        Me.chkEncryptFlag.TabIndex = 0
        Me.chkEncryptFlag.Text = "Encrypt VoIP Communications"
        '
        'cmdAddKey
        '
        Me.cmdAddKey.Image = My.Resources.Resources.GreenPlusSmall
        Me.cmdAddKey.Location = New System.Drawing.Point(525, 18)
        Me.cmdAddKey.Name = "cmdAddKey"
        Me.cmdAddKey.Size = New System.Drawing.Size(26, 26)
        Me.cmdAddKey.TabIndex = 3
        '
        'cboEncryptKey
        '
        Me.cboEncryptKey.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboEncryptKey.FormattingEnabled = True
        Me.cboEncryptKey.Location = New System.Drawing.Point(330, 21)
        Me.cboEncryptKey.Name = "cboEncryptKey"
        Me.cboEncryptKey.Size = New System.Drawing.Size(189, 21)
        Me.cboEncryptKey.TabIndex = 2
        '
        'lblEncryptKey
        '
        Me.lblEncryptKey.AutoSize = True
        Me.lblEncryptKey.Location = New System.Drawing.Point(231, 25)
        Me.lblEncryptKey.Name = "lblEncryptKey"
        Me.lblEncryptKey.Size = New System.Drawing.Size(81, 13)
        Me.lblEncryptKey.TabIndex = 9
        Me.lblEncryptKey.Text = "Encryption Key:"
        '
        'lblWarning
        '
        Me.lblWarning.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWarning.Location = New System.Drawing.Point(231, 52)
        Me.lblWarning.Name = "lblWarning"
        Me.lblWarning.Size = New System.Drawing.Size(360, 75)
        Me.lblWarning.TabIndex = 10
        Me.lblWarning.Text = "Warning:  All devices must support encryption, use the same key, and have a valid" &
    " time server for encryption to be successful."
        Me.lblWarning.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'dg1
        '
        Me.dg1.AllowUserToAddRows = False
        Me.dg1.AllowUserToDeleteRows = False
        Me.dg1.AllowUserToResizeRows = False
        Me.dg1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dg1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colCheck, Me.colName, Me.colMac, Me.colIP, Me.colType, Me.colEncrypt, Me.colAudio, Me.colKeyGroup, Me.colEncryptFlag, Me.colAudioFlag, Me.colKeyValue})
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dg1.DefaultCellStyle = DataGridViewCellStyle1
        Me.dg1.Location = New System.Drawing.Point(13, 157)
        Me.dg1.MultiSelect = False
        Me.dg1.Name = "dg1"
        Me.dg1.RowHeadersVisible = False
        Me.dg1.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.dg1.Size = New System.Drawing.Size(735, 286)
        Me.dg1.TabIndex = 1
        '
        'colCheck
        '
        Me.colCheck.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colCheck.FillWeight = 30.0!
        Me.colCheck.HeaderText = ""
        Me.colCheck.Name = "colCheck"
        Me.colCheck.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        '
        'colName
        '
        Me.colName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colName.FillWeight = 150.0!
        Me.colName.HeaderText = "Name"
        Me.colName.Name = "colName"
        Me.colName.ReadOnly = True
        '
        'colMac
        '
        Me.colMac.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colMac.FillWeight = 120.0!
        Me.colMac.HeaderText = "MAC Address"
        Me.colMac.Name = "colMac"
        Me.colMac.ReadOnly = True
        '
        'colIP
        '
        Me.colIP.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colIP.HeaderText = "IP Address"
        Me.colIP.Name = "colIP"
        Me.colIP.ReadOnly = True
        '
        'colType
        '
        Me.colType.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colType.FillWeight = 145.0!
        Me.colType.HeaderText = "Type"
        Me.colType.Name = "colType"
        Me.colType.ReadOnly = True
        '
        'colEncrypt
        '
        Me.colEncrypt.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colEncrypt.FillWeight = 55.0!
        Me.colEncrypt.HeaderText = "Encrypt"
        Me.colEncrypt.Name = "colEncrypt"
        Me.colEncrypt.ReadOnly = True
        Me.colEncrypt.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.colEncrypt.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        '
        'colAudio
        '
        Me.colAudio.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colAudio.FillWeight = 55.0!
        Me.colAudio.HeaderText = "Audio"
        Me.colAudio.Name = "colAudio"
        Me.colAudio.ReadOnly = True
        Me.colAudio.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.colAudio.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        '
        'colKeyGroup
        '
        Me.colKeyGroup.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colKeyGroup.FillWeight = 110.0!
        Me.colKeyGroup.HeaderText = "Key Group"
        Me.colKeyGroup.Name = "colKeyGroup"
        Me.colKeyGroup.ReadOnly = True
        '
        'colEncryptFlag
        '
        Me.colEncryptFlag.HeaderText = "EncryptFlag"
        Me.colEncryptFlag.Name = "colEncryptFlag"
        Me.colEncryptFlag.ReadOnly = True
        Me.colEncryptFlag.Visible = False
        '
        'colAudioFlag
        '
        Me.colAudioFlag.HeaderText = "AudioFlag"
        Me.colAudioFlag.Name = "colAudioFlag"
        Me.colAudioFlag.ReadOnly = True
        Me.colAudioFlag.Visible = False
        '
        'colKeyValue
        '
        Me.colKeyValue.HeaderText = "KeyValue"
        Me.colKeyValue.Name = "colKeyValue"
        Me.colKeyValue.ReadOnly = True
        Me.colKeyValue.Visible = False
        '
        'cmdNone
        '
        Me.cmdNone.Location = New System.Drawing.Point(94, 449)
        Me.cmdNone.Name = "cmdNone"
        Me.cmdNone.Size = New System.Drawing.Size(75, 23)
        Me.cmdNone.TabIndex = 3
        Me.cmdNone.Text = "None"
        '
        'cmdAll
        '
        Me.cmdAll.Location = New System.Drawing.Point(13, 449)
        Me.cmdAll.Name = "cmdAll"
        Me.cmdAll.Size = New System.Drawing.Size(75, 23)
        Me.cmdAll.TabIndex = 2
        Me.cmdAll.Text = "All"
        '
        'cmdClose
        '
        Me.cmdClose.Location = New System.Drawing.Point(673, 449)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(75, 23)
        Me.cmdClose.TabIndex = 4
        Me.cmdClose.Text = "Close"
        '
        'pbNotSupported
        '
        Me.pbNotSupported.Image = My.Resources.Resources.WarningSmall
        Me.pbNotSupported.Location = New System.Drawing.Point(292, 452)
        Me.pbNotSupported.Name = "pbNotSupported"
        Me.pbNotSupported.Size = New System.Drawing.Size(16, 16)
        Me.pbNotSupported.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pbNotSupported.TabIndex = 58
        Me.pbNotSupported.TabStop = False
        '
        'lblNotSupported
        '
        Me.lblNotSupported.AutoSize = True
        Me.lblNotSupported.Location = New System.Drawing.Point(314, 454)
        Me.lblNotSupported.Name = "lblNotSupported"
        Me.lblNotSupported.Size = New System.Drawing.Size(233, 13)
        Me.lblNotSupported.TabIndex = 5
        Me.lblNotSupported.Text = "Encryption Not Supported on Indicated Devices"
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StatusLabelMsg, Me.cmdCancel})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 484)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(760, 22)
        Me.StatusStrip1.SizingGrip = False
        Me.StatusStrip1.TabIndex = 6
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'StatusLabelMsg
        '
        Me.StatusLabelMsg.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StatusLabelMsg.Name = "StatusLabelMsg"
        Me.StatusLabelMsg.Padding = New System.Windows.Forms.Padding(4)
        Me.StatusLabelMsg.Size = New System.Drawing.Size(674, 17)
        Me.StatusLabelMsg.Spring = True
        Me.StatusLabelMsg.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmdCancel
        '
        Me.cmdCancel.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.cmdCancel.Image = My.Resources.Resources.CancelSmall
        Me.cmdCancel.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdCancel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.ShowDropDownArrow = False
        Me.cmdCancel.Size = New System.Drawing.Size(63, 22)
        Me.cmdCancel.Text = "Cancel"
        '
        'frmEncryptComms
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(760, 506)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.lblNotSupported)
        Me.Controls.Add(Me.pbNotSupported)
        Me.Controls.Add(Me.cmdNone)
        Me.Controls.Add(Me.cmdAll)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.gbSettings)
        Me.Controls.Add(Me.dg1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmEncryptComms"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "VoIP Protocol Encryption"
        Me.gbSettings.ResumeLayout(False)
        Me.gbSettings.PerformLayout()
        CType(Me.dg1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbNotSupported, System.ComponentModel.ISupportInitialize).EndInit()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents gbSettings As GroupBox
    Friend WithEvents cboEncryptKey As ComboBox
    Friend WithEvents lblEncryptKey As Label
    Friend WithEvents chkEncryptAudio As CheckBox
    Friend WithEvents chkEncryptFlag As CheckBox
    Friend WithEvents cmdAddKey As Button
    Friend WithEvents dg1 As DataGridView
    Friend WithEvents cmdNone As Button
    Friend WithEvents cmdAll As Button
    Friend WithEvents cmdClose As Button
    Friend WithEvents lblWarning As Label
    Friend WithEvents cmdApplySelected As Button
    Friend WithEvents cmdApplyAll As Button
    Friend WithEvents cmdClearAll As Button
    Friend WithEvents cmdClearSelected As Button
    Friend WithEvents pbNotSupported As PictureBox
    Friend WithEvents lblNotSupported As Label
    Friend WithEvents colCheck As DataGridViewCheckBoxColumn
    Friend WithEvents colName As DataGridViewTextBoxColumn
    Friend WithEvents colMac As DataGridViewTextBoxColumn
    Friend WithEvents colIP As DataGridViewTextBoxColumn
    Friend WithEvents colType As DataGridViewTextBoxColumn
    Friend WithEvents colEncrypt As DataGridViewImageColumn
    Friend WithEvents colAudio As DataGridViewImageColumn
    Friend WithEvents colKeyGroup As DataGridViewTextBoxColumn
    Friend WithEvents colEncryptFlag As DataGridViewTextBoxColumn
    Friend WithEvents colAudioFlag As DataGridViewTextBoxColumn
    Friend WithEvents colKeyValue As DataGridViewTextBoxColumn
    Friend WithEvents StatusStrip1 As StatusStrip
    Friend WithEvents StatusLabelMsg As ToolStripStatusLabel
    Friend WithEvents cmdCancel As ToolStripDropDownButton
    Friend WithEvents cmdEditKey As Button
End Class
