<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmUser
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
        Me.gbSettings = New System.Windows.Forms.GroupBox()
        Me.txtHotpKey = New System.Windows.Forms.TextBox()
        Me.lblHotpKey = New System.Windows.Forms.Label()
        Me.cmdGenPinNum = New System.Windows.Forms.Button()
        Me.txtPinNum = New System.Windows.Forms.TextBox()
        Me.lblPinNum = New System.Windows.Forms.Label()
        Me.cboUserType = New System.Windows.Forms.ComboBox()
        Me.lblUserType = New System.Windows.Forms.Label()
        Me.txtDesc = New System.Windows.Forms.TextBox()
        Me.lblDesc = New System.Windows.Forms.Label()
        Me.txtSecureID = New System.Windows.Forms.TextBox()
        Me.lblSecureID = New System.Windows.Forms.Label()
        Me.lblHotpToken = New System.Windows.Forms.Label()
        Me.txtPasswd = New System.Windows.Forms.TextBox()
        Me.cmdGenPasswd = New System.Windows.Forms.Button()
        Me.lblPasswd = New System.Windows.Forms.Label()
        Me.txtHotpToken = New System.Windows.Forms.TextBox()
        Me.chkSuperSource = New System.Windows.Forms.CheckBox()
        Me.gbPermissions = New System.Windows.Forms.GroupBox()
        Me.lvSource = New System.Windows.Forms.ListView()
        Me.chSrcImg = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.chSrcCode = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.chSrcDesc = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.chSrcType = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.pbSuperSource = New System.Windows.Forms.PictureBox()
        Me.cmdNoneSource = New System.Windows.Forms.Button()
        Me.cmdAllSource = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.gbSettings.SuspendLayout()
        Me.gbPermissions.SuspendLayout()
        CType(Me.pbSuperSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gbSettings
        '
        Me.gbSettings.Controls.Add(Me.txtHotpKey)
        Me.gbSettings.Controls.Add(Me.lblHotpKey)
        Me.gbSettings.Controls.Add(Me.cmdGenPinNum)
        Me.gbSettings.Controls.Add(Me.txtPinNum)
        Me.gbSettings.Controls.Add(Me.lblPinNum)
        Me.gbSettings.Controls.Add(Me.cboUserType)
        Me.gbSettings.Controls.Add(Me.lblUserType)
        Me.gbSettings.Controls.Add(Me.txtDesc)
        Me.gbSettings.Controls.Add(Me.lblDesc)
        Me.gbSettings.Controls.Add(Me.txtSecureID)
        Me.gbSettings.Controls.Add(Me.lblSecureID)
        Me.gbSettings.Controls.Add(Me.lblHotpToken)
        Me.gbSettings.Controls.Add(Me.txtPasswd)
        Me.gbSettings.Controls.Add(Me.cmdGenPasswd)
        Me.gbSettings.Controls.Add(Me.lblPasswd)
        Me.gbSettings.Controls.Add(Me.txtHotpToken)
        Me.gbSettings.Location = New System.Drawing.Point(13, 12)
        Me.gbSettings.Name = "gbSettings"
        Me.gbSettings.Size = New System.Drawing.Size(639, 162)
        Me.gbSettings.TabIndex = 0
        Me.gbSettings.TabStop = False
        Me.gbSettings.Text = "User Settings"
        '
        'txtHotpKey
        '
        Me.txtHotpKey.Location = New System.Drawing.Point(111, 121)
        Me.txtHotpKey.Name = "txtHotpKey"
        Me.txtHotpKey.Size = New System.Drawing.Size(511, 20)
        Me.txtHotpKey.TabIndex = 8
        '
        'lblHotpKey
        '
        Me.lblHotpKey.Location = New System.Drawing.Point(15, 121)
        Me.lblHotpKey.Name = "lblHotpKey"
        Me.lblHotpKey.Size = New System.Drawing.Size(86, 20)
        Me.lblHotpKey.TabIndex = 12
        Me.lblHotpKey.Text = "HOTP Key:"
        Me.lblHotpKey.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmdGenPinNum
        '
        Me.cmdGenPinNum.Location = New System.Drawing.Point(547, 58)
        Me.cmdGenPinNum.Name = "cmdGenPinNum"
        Me.cmdGenPinNum.Size = New System.Drawing.Size(75, 23)
        Me.cmdGenPinNum.TabIndex = 4
        Me.cmdGenPinNum.Text = "Generate"
        Me.cmdGenPinNum.UseVisualStyleBackColor = True
        '
        'txtPinNum
        '
        Me.txtPinNum.Location = New System.Drawing.Point(424, 59)
        Me.txtPinNum.MaxLength = 4
        Me.txtPinNum.Name = "txtPinNum"
        Me.txtPinNum.Size = New System.Drawing.Size(117, 20)
        Me.txtPinNum.TabIndex = 3
        '
        'lblPinNum
        '
        Me.lblPinNum.Location = New System.Drawing.Point(332, 59)
        Me.lblPinNum.Name = "lblPinNum"
        Me.lblPinNum.Size = New System.Drawing.Size(86, 20)
        Me.lblPinNum.TabIndex = 14
        Me.lblPinNum.Text = "PIN Number:"
        Me.lblPinNum.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboUserType
        '
        Me.cboUserType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboUserType.FormattingEnabled = True
        Me.cboUserType.Location = New System.Drawing.Point(424, 28)
        Me.cboUserType.Name = "cboUserType"
        Me.cboUserType.Size = New System.Drawing.Size(198, 21)
        Me.cboUserType.TabIndex = 2
        '
        'lblUserType
        '
        Me.lblUserType.Location = New System.Drawing.Point(332, 28)
        Me.lblUserType.Name = "lblUserType"
        Me.lblUserType.Size = New System.Drawing.Size(86, 20)
        Me.lblUserType.TabIndex = 13
        Me.lblUserType.Text = "User Type:"
        Me.lblUserType.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtDesc
        '
        Me.txtDesc.Location = New System.Drawing.Point(111, 59)
        Me.txtDesc.Name = "txtDesc"
        Me.txtDesc.Size = New System.Drawing.Size(211, 20)
        Me.txtDesc.TabIndex = 1
        '
        'lblDesc
        '
        Me.lblDesc.Location = New System.Drawing.Point(15, 59)
        Me.lblDesc.Name = "lblDesc"
        Me.lblDesc.Size = New System.Drawing.Size(86, 20)
        Me.lblDesc.TabIndex = 10
        Me.lblDesc.Text = "Description:"
        Me.lblDesc.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtSecureID
        '
        Me.txtSecureID.Location = New System.Drawing.Point(111, 28)
        Me.txtSecureID.Name = "txtSecureID"
        Me.txtSecureID.ReadOnly = True
        Me.txtSecureID.Size = New System.Drawing.Size(211, 20)
        Me.txtSecureID.TabIndex = 0
        Me.txtSecureID.TabStop = False
        '
        'lblSecureID
        '
        Me.lblSecureID.Location = New System.Drawing.Point(15, 28)
        Me.lblSecureID.Name = "lblSecureID"
        Me.lblSecureID.Size = New System.Drawing.Size(86, 20)
        Me.lblSecureID.TabIndex = 9
        Me.lblSecureID.Text = "Security ID:"
        Me.lblSecureID.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblHotpToken
        '
        Me.lblHotpToken.Location = New System.Drawing.Point(15, 90)
        Me.lblHotpToken.Name = "lblHotpToken"
        Me.lblHotpToken.Size = New System.Drawing.Size(86, 20)
        Me.lblHotpToken.TabIndex = 11
        Me.lblHotpToken.Text = "HOTP Token:"
        Me.lblHotpToken.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtPasswd
        '
        Me.txtPasswd.Location = New System.Drawing.Point(424, 90)
        Me.txtPasswd.MaxLength = 4
        Me.txtPasswd.Name = "txtPasswd"
        Me.txtPasswd.Size = New System.Drawing.Size(117, 20)
        Me.txtPasswd.TabIndex = 5
        '
        'cmdGenPasswd
        '
        Me.cmdGenPasswd.Location = New System.Drawing.Point(547, 89)
        Me.cmdGenPasswd.Name = "cmdGenPasswd"
        Me.cmdGenPasswd.Size = New System.Drawing.Size(75, 23)
        Me.cmdGenPasswd.TabIndex = 6
        Me.cmdGenPasswd.Text = "Generate"
        Me.cmdGenPasswd.UseVisualStyleBackColor = True
        '
        'lblPasswd
        '
        Me.lblPasswd.Location = New System.Drawing.Point(332, 90)
        Me.lblPasswd.Name = "lblPasswd"
        Me.lblPasswd.Size = New System.Drawing.Size(86, 20)
        Me.lblPasswd.TabIndex = 15
        Me.lblPasswd.Text = "Password:"
        Me.lblPasswd.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtHotpToken
        '
        Me.txtHotpToken.Location = New System.Drawing.Point(111, 90)
        Me.txtHotpToken.Name = "txtHotpToken"
        Me.txtHotpToken.Size = New System.Drawing.Size(511, 20)
        Me.txtHotpToken.TabIndex = 7
        '
        'chkSuperSource
        '
        Me.chkSuperSource.Location = New System.Drawing.Point(40, 20)
        Me.chkSuperSource.Name = "chkSuperSource"
        Me.chkSuperSource.Size = New System.Drawing.Size(225, 20)
        Me.chkSuperSource.TabIndex = 0
        Me.chkSuperSource.Text = "Allow this user to dial everyone"
        Me.chkSuperSource.UseVisualStyleBackColor = True
        '
        'gbPermissions
        '
        Me.gbPermissions.Controls.Add(Me.lvSource)
        Me.gbPermissions.Controls.Add(Me.pbSuperSource)
        Me.gbPermissions.Controls.Add(Me.cmdNoneSource)
        Me.gbPermissions.Controls.Add(Me.chkSuperSource)
        Me.gbPermissions.Controls.Add(Me.cmdAllSource)
        Me.gbPermissions.Location = New System.Drawing.Point(13, 189)
        Me.gbPermissions.Name = "gbPermissions"
        Me.gbPermissions.Size = New System.Drawing.Size(639, 263)
        Me.gbPermissions.TabIndex = 1
        Me.gbPermissions.TabStop = False
        Me.gbPermissions.Text = "User Dialing Permissions - ( who this user is allowed to dial )"
        '
        'lvSource
        '
        Me.lvSource.CheckBoxes = True
        Me.lvSource.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chSrcImg, Me.chSrcCode, Me.chSrcDesc, Me.chSrcType})
        Me.lvSource.HideSelection = False
        Me.lvSource.Location = New System.Drawing.Point(18, 54)
        Me.lvSource.Name = "lvSource"
        Me.lvSource.Size = New System.Drawing.Size(604, 192)
        Me.lvSource.TabIndex = 3
        Me.lvSource.UseCompatibleStateImageBehavior = False
        Me.lvSource.View = System.Windows.Forms.View.Details
        '
        'chSrcImg
        '
        Me.chSrcImg.Text = ""
        Me.chSrcImg.Width = 50
        '
        'chSrcCode
        '
        Me.chSrcCode.Text = "Dial Code"
        Me.chSrcCode.Width = 119
        '
        'chSrcDesc
        '
        Me.chSrcDesc.Text = "Description"
        Me.chSrcDesc.Width = 246
        '
        'chSrcType
        '
        Me.chSrcType.Text = "Destination Type"
        Me.chSrcType.Width = 185
        '
        'pbSuperSource
        '
        Me.pbSuperSource.Image = My.Resources.Resources.GlobeSmall
        Me.pbSuperSource.Location = New System.Drawing.Point(18, 22)
        Me.pbSuperSource.Name = "pbSuperSource"
        Me.pbSuperSource.Size = New System.Drawing.Size(16, 16)
        Me.pbSuperSource.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pbSuperSource.TabIndex = 3
        Me.pbSuperSource.TabStop = False
        '
        'cmdNoneSource
        '
        Me.cmdNoneSource.Location = New System.Drawing.Point(547, 19)
        Me.cmdNoneSource.Name = "cmdNoneSource"
        Me.cmdNoneSource.Size = New System.Drawing.Size(75, 23)
        Me.cmdNoneSource.TabIndex = 2
        Me.cmdNoneSource.Text = "&None"
        Me.cmdNoneSource.UseVisualStyleBackColor = True
        '
        'cmdAllSource
        '
        Me.cmdAllSource.Location = New System.Drawing.Point(466, 19)
        Me.cmdAllSource.Name = "cmdAllSource"
        Me.cmdAllSource.Size = New System.Drawing.Size(75, 23)
        Me.cmdAllSource.TabIndex = 1
        Me.cmdAllSource.Text = "&All"
        Me.cmdAllSource.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(341, 467)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 3
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(249, 467)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 23)
        Me.cmdOK.TabIndex = 2
        Me.cmdOK.Text = "&OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'frmUser
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(664, 502)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.gbPermissions)
        Me.Controls.Add(Me.gbSettings)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmUser"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "User Security and Permissions"
        Me.gbSettings.ResumeLayout(False)
        Me.gbSettings.PerformLayout()
        Me.gbPermissions.ResumeLayout(False)
        Me.gbPermissions.PerformLayout()
        CType(Me.pbSuperSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gbSettings As System.Windows.Forms.GroupBox
    Friend WithEvents txtDesc As System.Windows.Forms.TextBox
    Friend WithEvents lblDesc As System.Windows.Forms.Label
    Friend WithEvents txtSecureID As System.Windows.Forms.TextBox
    Friend WithEvents lblSecureID As System.Windows.Forms.Label
    Friend WithEvents txtHotpToken As System.Windows.Forms.TextBox
    Friend WithEvents lblHotpToken As System.Windows.Forms.Label
    Friend WithEvents txtPasswd As System.Windows.Forms.TextBox
    Friend WithEvents lblPasswd As System.Windows.Forms.Label
    Friend WithEvents txtPinNum As System.Windows.Forms.TextBox
    Friend WithEvents lblPinNum As System.Windows.Forms.Label
    Friend WithEvents cboUserType As System.Windows.Forms.ComboBox
    Friend WithEvents lblUserType As System.Windows.Forms.Label
    Friend WithEvents chkSuperSource As System.Windows.Forms.CheckBox
    Friend WithEvents cmdGenPasswd As System.Windows.Forms.Button
    Friend WithEvents cmdGenPinNum As System.Windows.Forms.Button
    Friend WithEvents gbPermissions As System.Windows.Forms.GroupBox
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdNoneSource As System.Windows.Forms.Button
    Friend WithEvents cmdAllSource As System.Windows.Forms.Button
    Friend WithEvents pbSuperSource As System.Windows.Forms.PictureBox
    Friend WithEvents txtHotpKey As System.Windows.Forms.TextBox
    Friend WithEvents lblHotpKey As System.Windows.Forms.Label
    Friend WithEvents lvSource As System.Windows.Forms.ListView
    Friend WithEvents chSrcImg As System.Windows.Forms.ColumnHeader
    Friend WithEvents chSrcCode As System.Windows.Forms.ColumnHeader
    Friend WithEvents chSrcDesc As System.Windows.Forms.ColumnHeader
    Friend WithEvents chSrcType As System.Windows.Forms.ColumnHeader
End Class
