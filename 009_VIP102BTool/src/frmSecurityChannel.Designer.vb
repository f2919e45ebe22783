<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSecurityChannel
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
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabSource = New System.Windows.Forms.TabPage()
        Me.gbSourceSettings = New System.Windows.Forms.GroupBox()
        Me.chkUserOverPort = New System.Windows.Forms.CheckBox()
        Me.chkRequireID = New System.Windows.Forms.CheckBox()
        Me.chkAllowOverride = New System.Windows.Forms.CheckBox()
        Me.txtSecureID = New System.Windows.Forms.TextBox()
        Me.lblSecureID = New System.Windows.Forms.Label()
        Me.gbSourcePermissions = New System.Windows.Forms.GroupBox()
        Me.pbSuperSource = New System.Windows.Forms.PictureBox()
        Me.cmdNoneSource = New System.Windows.Forms.Button()
        Me.chkSuperSource = New System.Windows.Forms.CheckBox()
        Me.cmdAllSource = New System.Windows.Forms.Button()
        Me.lvSource = New System.Windows.Forms.ListView()
        Me.chSrcImg = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.chSrcCode = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.chSrcDesc = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.chSrcType = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.TabDest = New System.Windows.Forms.TabPage()
        Me.gbDestPermissions = New System.Windows.Forms.GroupBox()
        Me.chkAcceptInsecure = New System.Windows.Forms.CheckBox()
        Me.pbSuperDest = New System.Windows.Forms.PictureBox()
        Me.cmdNoneDest = New System.Windows.Forms.Button()
        Me.chkSuperDest = New System.Windows.Forms.CheckBox()
        Me.cmdAllDest = New System.Windows.Forms.Button()
        Me.lvDest = New System.Windows.Forms.ListView()
        Me.chDestImg = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.chDestDesc = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.chDestType = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.TabControl1.SuspendLayout()
        Me.TabSource.SuspendLayout()
        Me.gbSourceSettings.SuspendLayout()
        Me.gbSourcePermissions.SuspendLayout()
        CType(Me.pbSuperSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabDest.SuspendLayout()
        Me.gbDestPermissions.SuspendLayout()
        CType(Me.pbSuperDest, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabSource)
        Me.TabControl1.Controls.Add(Me.TabDest)
        Me.TabControl1.Location = New System.Drawing.Point(13, 12)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(642, 464)
        Me.TabControl1.TabIndex = 0
        '
        'TabSource
        '
        Me.TabSource.Controls.Add(Me.gbSourceSettings)
        Me.TabSource.Controls.Add(Me.gbSourcePermissions)
        Me.TabSource.Location = New System.Drawing.Point(4, 22)
        Me.TabSource.Name = "TabSource"
        Me.TabSource.Size = New System.Drawing.Size(634, 438)
        Me.TabSource.TabIndex = 0
        Me.TabSource.Text = "Source Settings"
        '
        'gbSourceSettings
        '
        Me.gbSourceSettings.Controls.Add(Me.chkUserOverPort)
        Me.gbSourceSettings.Controls.Add(Me.chkRequireID)
        Me.gbSourceSettings.Controls.Add(Me.chkAllowOverride)
        Me.gbSourceSettings.Controls.Add(Me.txtSecureID)
        Me.gbSourceSettings.Controls.Add(Me.lblSecureID)
        Me.gbSourceSettings.Location = New System.Drawing.Point(16, 17)
        Me.gbSourceSettings.Name = "gbSourceSettings"
        Me.gbSourceSettings.Size = New System.Drawing.Size(604, 126)
        Me.gbSourceSettings.TabIndex = 0
        Me.gbSourceSettings.TabStop = False
        Me.gbSourceSettings.Text = "Source Settings"
        '
        'chkUserOverPort
        '
        Me.chkUserOverPort.Location = New System.Drawing.Point(282, 84)
        Me.chkUserOverPort.Name = "chkUserOverPort"
        Me.chkUserOverPort.Size = New System.Drawing.Size(225, 24)
        Me.chkUserOverPort.TabIndex = 3
        Me.chkUserOverPort.Text = "User settings override channel"
        '
        'chkRequireID
        '
        Me.chkRequireID.Location = New System.Drawing.Point(282, 55)
        Me.chkRequireID.Name = "chkRequireID"
        Me.chkRequireID.Size = New System.Drawing.Size(225, 24)
        Me.chkRequireID.TabIndex = 2
        Me.chkRequireID.Text = "User PIN is required"
        '
        'chkAllowOverride
        '
        Me.chkAllowOverride.Location = New System.Drawing.Point(282, 26)
        Me.chkAllowOverride.Name = "chkAllowOverride"
        Me.chkAllowOverride.Size = New System.Drawing.Size(225, 24)
        Me.chkAllowOverride.TabIndex = 1
        Me.chkAllowOverride.Text = "Allow override codes"
        '
        'txtSecureID
        '
        Me.txtSecureID.Location = New System.Drawing.Point(97, 28)
        Me.txtSecureID.Name = "txtSecureID"
        Me.txtSecureID.ReadOnly = True
        Me.txtSecureID.Size = New System.Drawing.Size(154, 20)
        Me.txtSecureID.TabIndex = 0
        Me.txtSecureID.TabStop = False
        '
        'lblSecureID
        '
        Me.lblSecureID.Location = New System.Drawing.Point(15, 28)
        Me.lblSecureID.Name = "lblSecureID"
        Me.lblSecureID.Size = New System.Drawing.Size(76, 20)
        Me.lblSecureID.TabIndex = 4
        Me.lblSecureID.Text = "Security ID:"
        Me.lblSecureID.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'gbSourcePermissions
        '
        Me.gbSourcePermissions.Controls.Add(Me.pbSuperSource)
        Me.gbSourcePermissions.Controls.Add(Me.cmdNoneSource)
        Me.gbSourcePermissions.Controls.Add(Me.chkSuperSource)
        Me.gbSourcePermissions.Controls.Add(Me.cmdAllSource)
        Me.gbSourcePermissions.Controls.Add(Me.lvSource)
        Me.gbSourcePermissions.Location = New System.Drawing.Point(16, 158)
        Me.gbSourcePermissions.Name = "gbSourcePermissions"
        Me.gbSourcePermissions.Size = New System.Drawing.Size(604, 263)
        Me.gbSourcePermissions.TabIndex = 1
        Me.gbSourcePermissions.TabStop = False
        Me.gbSourcePermissions.Text = "Source Dialing Permissions - ( who this channel is allowed to dial )"
        '
        'pbSuperSource
        '
        Me.pbSuperSource.Image = Global.VIP102BTool.My.Resources.Resources.GlobeSmall
        Me.pbSuperSource.Location = New System.Drawing.Point(18, 22)
        Me.pbSuperSource.Name = "pbSuperSource"
        Me.pbSuperSource.Size = New System.Drawing.Size(16, 16)
        Me.pbSuperSource.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pbSuperSource.TabIndex = 3
        Me.pbSuperSource.TabStop = False
        '
        'cmdNoneSource
        '
        Me.cmdNoneSource.Location = New System.Drawing.Point(513, 19)
        Me.cmdNoneSource.Name = "cmdNoneSource"
        Me.cmdNoneSource.Size = New System.Drawing.Size(75, 23)
        Me.cmdNoneSource.TabIndex = 2
        Me.cmdNoneSource.Text = "None"
        Me.cmdNoneSource.UseVisualStyleBackColor = True
        '
        'chkSuperSource
        '
        Me.chkSuperSource.Location = New System.Drawing.Point(40, 20)
        Me.chkSuperSource.Name = "chkSuperSource"
        Me.chkSuperSource.Size = New System.Drawing.Size(225, 20)
        Me.chkSuperSource.TabIndex = 0
        Me.chkSuperSource.Text = "Allow this channel to dial everyone"
        '
        'cmdAllSource
        '
        Me.cmdAllSource.Location = New System.Drawing.Point(432, 19)
        Me.cmdAllSource.Name = "cmdAllSource"
        Me.cmdAllSource.Size = New System.Drawing.Size(75, 23)
        Me.cmdAllSource.TabIndex = 1
        Me.cmdAllSource.Text = "All"
        Me.cmdAllSource.UseVisualStyleBackColor = True
        '
        'lvSource
        '
        Me.lvSource.CheckBoxes = True
        Me.lvSource.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chSrcImg, Me.chSrcCode, Me.chSrcDesc, Me.chSrcType})
        Me.lvSource.HideSelection = False
        Me.lvSource.Location = New System.Drawing.Point(18, 54)
        Me.lvSource.Name = "lvSource"
        Me.lvSource.Size = New System.Drawing.Size(570, 192)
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
        Me.chSrcDesc.Width = 235
        '
        'chSrcType
        '
        Me.chSrcType.Text = "Destination Type"
        Me.chSrcType.Width = 162
        '
        'TabDest
        '
        Me.TabDest.Controls.Add(Me.gbDestPermissions)
        Me.TabDest.Location = New System.Drawing.Point(4, 22)
        Me.TabDest.Name = "TabDest"
        Me.TabDest.Size = New System.Drawing.Size(634, 438)
        Me.TabDest.TabIndex = 1
        Me.TabDest.Text = "Destination Settings"
        '
        'gbDestPermissions
        '
        Me.gbDestPermissions.Controls.Add(Me.chkAcceptInsecure)
        Me.gbDestPermissions.Controls.Add(Me.pbSuperDest)
        Me.gbDestPermissions.Controls.Add(Me.cmdNoneDest)
        Me.gbDestPermissions.Controls.Add(Me.chkSuperDest)
        Me.gbDestPermissions.Controls.Add(Me.cmdAllDest)
        Me.gbDestPermissions.Controls.Add(Me.lvDest)
        Me.gbDestPermissions.Location = New System.Drawing.Point(16, 17)
        Me.gbDestPermissions.Name = "gbDestPermissions"
        Me.gbDestPermissions.Size = New System.Drawing.Size(604, 404)
        Me.gbDestPermissions.TabIndex = 0
        Me.gbDestPermissions.TabStop = False
        Me.gbDestPermissions.Text = "Destination Dialing Permissions - ( who is allowed to dial this channel )"
        '
        'chkAcceptInsecure
        '
        Me.chkAcceptInsecure.AutoSize = True
        Me.chkAcceptInsecure.Location = New System.Drawing.Point(40, 56)
        Me.chkAcceptInsecure.Name = "chkAcceptInsecure"
        Me.chkAcceptInsecure.Size = New System.Drawing.Size(266, 17)
        Me.chkAcceptInsecure.TabIndex = 1
        Me.chkAcceptInsecure.Text = "Allow this channel to be dialed by insecure devices"
        '
        'pbSuperDest
        '
        Me.pbSuperDest.Image = Global.VIP102BTool.My.Resources.Resources.GlobeSmall
        Me.pbSuperDest.Location = New System.Drawing.Point(18, 30)
        Me.pbSuperDest.Name = "pbSuperDest"
        Me.pbSuperDest.Size = New System.Drawing.Size(16, 16)
        Me.pbSuperDest.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pbSuperDest.TabIndex = 3
        Me.pbSuperDest.TabStop = False
        '
        'cmdNoneDest
        '
        Me.cmdNoneDest.Location = New System.Drawing.Point(513, 52)
        Me.cmdNoneDest.Name = "cmdNoneDest"
        Me.cmdNoneDest.Size = New System.Drawing.Size(75, 23)
        Me.cmdNoneDest.TabIndex = 3
        Me.cmdNoneDest.Text = "None"
        Me.cmdNoneDest.UseVisualStyleBackColor = True
        '
        'chkSuperDest
        '
        Me.chkSuperDest.Location = New System.Drawing.Point(40, 28)
        Me.chkSuperDest.Name = "chkSuperDest"
        Me.chkSuperDest.Size = New System.Drawing.Size(225, 20)
        Me.chkSuperDest.TabIndex = 0
        Me.chkSuperDest.Text = "Allow everyone to dial this channel"
        '
        'cmdAllDest
        '
        Me.cmdAllDest.Location = New System.Drawing.Point(432, 52)
        Me.cmdAllDest.Name = "cmdAllDest"
        Me.cmdAllDest.Size = New System.Drawing.Size(75, 23)
        Me.cmdAllDest.TabIndex = 2
        Me.cmdAllDest.Text = "All"
        Me.cmdAllDest.UseVisualStyleBackColor = True
        '
        'lvDest
        '
        Me.lvDest.CheckBoxes = True
        Me.lvDest.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chDestImg, Me.chDestDesc, Me.chDestType})
        Me.lvDest.HideSelection = False
        Me.lvDest.Location = New System.Drawing.Point(18, 81)
        Me.lvDest.Name = "lvDest"
        Me.lvDest.Size = New System.Drawing.Size(570, 306)
        Me.lvDest.TabIndex = 4
        Me.lvDest.UseCompatibleStateImageBehavior = False
        Me.lvDest.View = System.Windows.Forms.View.Details
        '
        'chDestImg
        '
        Me.chDestImg.Text = ""
        Me.chDestImg.Width = 50
        '
        'chDestDesc
        '
        Me.chDestDesc.Text = "Description"
        Me.chDestDesc.Width = 302
        '
        'chDestType
        '
        Me.chDestType.Text = "Source Type"
        Me.chDestType.Width = 214
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(342, 491)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 2
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(251, 491)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 23)
        Me.cmdOK.TabIndex = 1
        Me.cmdOK.Text = "&OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'frmSecurityChannel
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(668, 525)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.TabControl1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSecurityChannel"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Channel Security and Permissions"
        Me.TabControl1.ResumeLayout(False)
        Me.TabSource.ResumeLayout(False)
        Me.gbSourceSettings.ResumeLayout(False)
        Me.gbSourceSettings.PerformLayout()
        Me.gbSourcePermissions.ResumeLayout(False)
        Me.gbSourcePermissions.PerformLayout()
        CType(Me.pbSuperSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabDest.ResumeLayout(False)
        Me.gbDestPermissions.ResumeLayout(False)
        Me.gbDestPermissions.PerformLayout()
        CType(Me.pbSuperDest, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabSource As System.Windows.Forms.TabPage
    Friend WithEvents TabDest As System.Windows.Forms.TabPage
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents gbSourcePermissions As System.Windows.Forms.GroupBox
    Friend WithEvents pbSuperSource As System.Windows.Forms.PictureBox
    Friend WithEvents cmdNoneSource As System.Windows.Forms.Button
    Friend WithEvents chkSuperSource As System.Windows.Forms.CheckBox
    Friend WithEvents cmdAllSource As System.Windows.Forms.Button
    Friend WithEvents lvSource As System.Windows.Forms.ListView
    Friend WithEvents chSrcCode As System.Windows.Forms.ColumnHeader
    Friend WithEvents chSrcDesc As System.Windows.Forms.ColumnHeader
    Friend WithEvents chSrcType As System.Windows.Forms.ColumnHeader
    Friend WithEvents gbSourceSettings As System.Windows.Forms.GroupBox
    Friend WithEvents txtSecureID As System.Windows.Forms.TextBox
    Friend WithEvents lblSecureID As System.Windows.Forms.Label
    Friend WithEvents chkUserOverPort As System.Windows.Forms.CheckBox
    Friend WithEvents chkRequireID As System.Windows.Forms.CheckBox
    Friend WithEvents chkAllowOverride As System.Windows.Forms.CheckBox
    Friend WithEvents gbDestPermissions As System.Windows.Forms.GroupBox
    Friend WithEvents pbSuperDest As System.Windows.Forms.PictureBox
    Friend WithEvents cmdNoneDest As System.Windows.Forms.Button
    Friend WithEvents chkSuperDest As System.Windows.Forms.CheckBox
    Friend WithEvents cmdAllDest As System.Windows.Forms.Button
    Friend WithEvents lvDest As System.Windows.Forms.ListView
    Friend WithEvents chDestImg As System.Windows.Forms.ColumnHeader
    Friend WithEvents chDestDesc As System.Windows.Forms.ColumnHeader
    Friend WithEvents chDestType As System.Windows.Forms.ColumnHeader
    Friend WithEvents chSrcImg As System.Windows.Forms.ColumnHeader
    Friend WithEvents chkAcceptInsecure As System.Windows.Forms.CheckBox
End Class
