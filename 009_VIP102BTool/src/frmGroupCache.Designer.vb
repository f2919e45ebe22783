<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmGroupCache
    Inherits System.Windows.Forms.Form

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

    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents cmdAdd As System.Windows.Forms.Button
    Friend WithEvents cmdDelete As System.Windows.Forms.Button
    Friend WithEvents cmdDeleteAll As System.Windows.Forms.Button
    Friend WithEvents cboPriority As System.Windows.Forms.ComboBox
    Friend WithEvents lblPriority As System.Windows.Forms.Label
    Friend WithEvents txtDialCode As System.Windows.Forms.TextBox
    Friend WithEvents lblDialCode As System.Windows.Forms.Label
    Friend WithEvents lvConflicts As System.Windows.Forms.ListView
    Friend WithEvents lblConflicts As System.Windows.Forms.Label
    Friend WithEvents cmdUpdate As System.Windows.Forms.Button
    Friend WithEvents lvCodes As System.Windows.Forms.ListView
    Friend WithEvents lblName As System.Windows.Forms.Label
    Friend WithEvents txtName As System.Windows.Forms.TextBox
    Friend WithEvents txtMulticastAddr As System.Windows.Forms.TextBox
    Friend WithEvents lblMulticastAddr As System.Windows.Forms.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents pbMulticastInfo As System.Windows.Forms.PictureBox
    Friend WithEvents pbMulticastError As System.Windows.Forms.PictureBox
    Friend WithEvents txtMulticastPort As System.Windows.Forms.TextBox
    Friend WithEvents lblMulticastPort As System.Windows.Forms.Label
    Friend WithEvents chkSuperDest As System.Windows.Forms.CheckBox
    Friend WithEvents pbSuperDest As System.Windows.Forms.PictureBox
    Friend WithEvents cmdSecurity As System.Windows.Forms.Button
    Friend WithEvents lblScope As System.Windows.Forms.Label
    Friend WithEvents cboScope As System.Windows.Forms.ComboBox
    Friend WithEvents cmdFlashers As System.Windows.Forms.Button
    Friend WithEvents cmdSelect As System.Windows.Forms.Button
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.lvCodes = New System.Windows.Forms.ListView()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.cmdAdd = New System.Windows.Forms.Button()
        Me.cmdUpdate = New System.Windows.Forms.Button()
        Me.cmdDelete = New System.Windows.Forms.Button()
        Me.cmdDeleteAll = New System.Windows.Forms.Button()
        Me.cboPriority = New System.Windows.Forms.ComboBox()
        Me.lblPriority = New System.Windows.Forms.Label()
        Me.txtDialCode = New System.Windows.Forms.TextBox()
        Me.lblDialCode = New System.Windows.Forms.Label()
        Me.lvConflicts = New System.Windows.Forms.ListView()
        Me.lblConflicts = New System.Windows.Forms.Label()
        Me.cmdSelect = New System.Windows.Forms.Button()
        Me.lblName = New System.Windows.Forms.Label()
        Me.txtName = New System.Windows.Forms.TextBox()
        Me.txtMulticastAddr = New System.Windows.Forms.TextBox()
        Me.lblMulticastAddr = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.pbMulticastInfo = New System.Windows.Forms.PictureBox()
        Me.pbMulticastError = New System.Windows.Forms.PictureBox()
        Me.txtMulticastPort = New System.Windows.Forms.TextBox()
        Me.lblMulticastPort = New System.Windows.Forms.Label()
        Me.chkSuperDest = New System.Windows.Forms.CheckBox()
        Me.pbSuperDest = New System.Windows.Forms.PictureBox()
        Me.cmdSecurity = New System.Windows.Forms.Button()
        Me.lblScope = New System.Windows.Forms.Label()
        Me.cboScope = New System.Windows.Forms.ComboBox()
        Me.cmdFlashers = New System.Windows.Forms.Button()
        CType(Me.pbMulticastInfo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbMulticastError, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbSuperDest, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lvCodes
        '
        Me.lvCodes.FullRowSelect = True
        Me.lvCodes.HideSelection = False
        Me.lvCodes.Location = New System.Drawing.Point(18, 123)
        Me.lvCodes.Name = "lvCodes"
        Me.lvCodes.Size = New System.Drawing.Size(582, 185)
        Me.lvCodes.TabIndex = 9
        Me.lvCodes.UseCompatibleStateImageBehavior = False
        Me.lvCodes.View = System.Windows.Forms.View.Details
        '
        'cmdClose
        '
        Me.cmdClose.Location = New System.Drawing.Point(610, 283)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(73, 25)
        Me.cmdClose.TabIndex = 14
        Me.cmdClose.Text = "&Close"
        '
        'cmdAdd
        '
        Me.cmdAdd.Location = New System.Drawing.Point(610, 12)
        Me.cmdAdd.Name = "cmdAdd"
        Me.cmdAdd.Size = New System.Drawing.Size(73, 25)
        Me.cmdAdd.TabIndex = 8
        Me.cmdAdd.Text = "&Add"
        '
        'cmdUpdate
        '
        Me.cmdUpdate.Location = New System.Drawing.Point(610, 43)
        Me.cmdUpdate.Name = "cmdUpdate"
        Me.cmdUpdate.Size = New System.Drawing.Size(73, 25)
        Me.cmdUpdate.TabIndex = 10
        Me.cmdUpdate.Text = "&Update"
        '
        'cmdDelete
        '
        Me.cmdDelete.Location = New System.Drawing.Point(610, 123)
        Me.cmdDelete.Name = "cmdDelete"
        Me.cmdDelete.Size = New System.Drawing.Size(73, 25)
        Me.cmdDelete.TabIndex = 11
        Me.cmdDelete.Text = "&Delete"
        '
        'cmdDeleteAll
        '
        Me.cmdDeleteAll.Location = New System.Drawing.Point(610, 154)
        Me.cmdDeleteAll.Name = "cmdDeleteAll"
        Me.cmdDeleteAll.Size = New System.Drawing.Size(73, 25)
        Me.cmdDeleteAll.TabIndex = 12
        Me.cmdDeleteAll.Text = "Delete A&ll"
        '
        'cboPriority
        '
        Me.cboPriority.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboPriority.Location = New System.Drawing.Point(111, 64)
        Me.cboPriority.Name = "cboPriority"
        Me.cboPriority.Size = New System.Drawing.Size(171, 21)
        Me.cboPriority.TabIndex = 2
        '
        'lblPriority
        '
        Me.lblPriority.Location = New System.Drawing.Point(18, 64)
        Me.lblPriority.Name = "lblPriority"
        Me.lblPriority.Size = New System.Drawing.Size(87, 20)
        Me.lblPriority.TabIndex = 19
        Me.lblPriority.Text = "Priority:"
        Me.lblPriority.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtDialCode
        '
        Me.txtDialCode.Location = New System.Drawing.Point(111, 12)
        Me.txtDialCode.MaxLength = 11
        Me.txtDialCode.Name = "txtDialCode"
        Me.txtDialCode.Size = New System.Drawing.Size(171, 20)
        Me.txtDialCode.TabIndex = 0
        '
        'lblDialCode
        '
        Me.lblDialCode.Location = New System.Drawing.Point(18, 12)
        Me.lblDialCode.Name = "lblDialCode"
        Me.lblDialCode.Size = New System.Drawing.Size(87, 20)
        Me.lblDialCode.TabIndex = 17
        Me.lblDialCode.Text = "Dial Code:"
        Me.lblDialCode.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lvConflicts
        '
        Me.lvConflicts.FullRowSelect = True
        Me.lvConflicts.HideSelection = False
        Me.lvConflicts.Location = New System.Drawing.Point(18, 354)
        Me.lvConflicts.MultiSelect = False
        Me.lvConflicts.Name = "lvConflicts"
        Me.lvConflicts.Size = New System.Drawing.Size(582, 185)
        Me.lvConflicts.TabIndex = 15
        Me.lvConflicts.UseCompatibleStateImageBehavior = False
        Me.lvConflicts.View = System.Windows.Forms.View.Details
        '
        'lblConflicts
        '
        Me.lblConflicts.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblConflicts.Location = New System.Drawing.Point(18, 311)
        Me.lblConflicts.Name = "lblConflicts"
        Me.lblConflicts.Size = New System.Drawing.Size(582, 40)
        Me.lblConflicts.TabIndex = 23
        Me.lblConflicts.Text = "The following conflicts were found.  Please select or enter the desired values to" & _
    " resolve the conflicts."
        Me.lblConflicts.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmdSelect
        '
        Me.cmdSelect.Location = New System.Drawing.Point(610, 434)
        Me.cmdSelect.Name = "cmdSelect"
        Me.cmdSelect.Size = New System.Drawing.Size(73, 25)
        Me.cmdSelect.TabIndex = 16
        Me.cmdSelect.Text = "&Select"
        '
        'lblName
        '
        Me.lblName.Location = New System.Drawing.Point(18, 38)
        Me.lblName.Name = "lblName"
        Me.lblName.Size = New System.Drawing.Size(87, 20)
        Me.lblName.TabIndex = 18
        Me.lblName.Text = "Group Name:"
        Me.lblName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtName
        '
        Me.txtName.Location = New System.Drawing.Point(111, 38)
        Me.txtName.MaxLength = 30
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(171, 20)
        Me.txtName.TabIndex = 1
        '
        'txtMulticastAddr
        '
        Me.txtMulticastAddr.Location = New System.Drawing.Point(429, 38)
        Me.txtMulticastAddr.MaxLength = 15
        Me.txtMulticastAddr.Name = "txtMulticastAddr"
        Me.txtMulticastAddr.Size = New System.Drawing.Size(171, 20)
        Me.txtMulticastAddr.TabIndex = 4
        '
        'lblMulticastAddr
        '
        Me.lblMulticastAddr.Location = New System.Drawing.Point(314, 38)
        Me.lblMulticastAddr.Name = "lblMulticastAddr"
        Me.lblMulticastAddr.Size = New System.Drawing.Size(109, 20)
        Me.lblMulticastAddr.TabIndex = 21
        Me.lblMulticastAddr.Text = "Alternate Multicast:"
        Me.lblMulticastAddr.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ToolTip1
        '
        Me.ToolTip1.AutoPopDelay = 15000
        Me.ToolTip1.InitialDelay = 500
        Me.ToolTip1.ReshowDelay = 100
        '
        'pbMulticastInfo
        '
        Me.pbMulticastInfo.Image = My.Resources.Resources.InfoSmall
        Me.pbMulticastInfo.Location = New System.Drawing.Point(638, 243)
        Me.pbMulticastInfo.Name = "pbMulticastInfo"
        Me.pbMulticastInfo.Size = New System.Drawing.Size(16, 16)
        Me.pbMulticastInfo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pbMulticastInfo.TabIndex = 17
        Me.pbMulticastInfo.TabStop = False
        Me.pbMulticastInfo.Visible = False
        '
        'pbMulticastError
        '
        Me.pbMulticastError.Image = My.Resources.Resources.ErrorInfoSmall
        Me.pbMulticastError.Location = New System.Drawing.Point(638, 243)
        Me.pbMulticastError.Name = "pbMulticastError"
        Me.pbMulticastError.Size = New System.Drawing.Size(16, 16)
        Me.pbMulticastError.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pbMulticastError.TabIndex = 18
        Me.pbMulticastError.TabStop = False
        Me.pbMulticastError.Visible = False
        '
        'txtMulticastPort
        '
        Me.txtMulticastPort.Location = New System.Drawing.Point(429, 64)
        Me.txtMulticastPort.MaxLength = 5
        Me.txtMulticastPort.Name = "txtMulticastPort"
        Me.txtMulticastPort.Size = New System.Drawing.Size(171, 20)
        Me.txtMulticastPort.TabIndex = 5
        '
        'lblMulticastPort
        '
        Me.lblMulticastPort.Location = New System.Drawing.Point(314, 64)
        Me.lblMulticastPort.Name = "lblMulticastPort"
        Me.lblMulticastPort.Size = New System.Drawing.Size(109, 20)
        Me.lblMulticastPort.TabIndex = 22
        Me.lblMulticastPort.Text = "Alternate Port:"
        Me.lblMulticastPort.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkSuperDest
        '
        Me.chkSuperDest.Location = New System.Drawing.Point(174, 94)
        Me.chkSuperDest.Name = "chkSuperDest"
        Me.chkSuperDest.Size = New System.Drawing.Size(212, 21)
        Me.chkSuperDest.TabIndex = 7
        Me.chkSuperDest.Text = "Allow everyone to dial this group"
        Me.chkSuperDest.UseVisualStyleBackColor = True
        Me.chkSuperDest.Visible = False
        '
        'pbSuperDest
        '
        Me.pbSuperDest.Image = My.Resources.Resources.GlobeSmall
        Me.pbSuperDest.Location = New System.Drawing.Point(151, 96)
        Me.pbSuperDest.Name = "pbSuperDest"
        Me.pbSuperDest.Size = New System.Drawing.Size(16, 16)
        Me.pbSuperDest.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pbSuperDest.TabIndex = 21
        Me.pbSuperDest.TabStop = False
        Me.pbSuperDest.Visible = False
        '
        'cmdSecurity
        '
        Me.cmdSecurity.Image = My.Resources.Resources.LockClosedSmall
        Me.cmdSecurity.Location = New System.Drawing.Point(111, 92)
        Me.cmdSecurity.Name = "cmdSecurity"
        Me.cmdSecurity.Size = New System.Drawing.Size(35, 24)
        Me.cmdSecurity.TabIndex = 6
        Me.cmdSecurity.Visible = False
        '
        'lblScope
        '
        Me.lblScope.Location = New System.Drawing.Point(314, 12)
        Me.lblScope.Name = "lblScope"
        Me.lblScope.Size = New System.Drawing.Size(109, 20)
        Me.lblScope.TabIndex = 20
        Me.lblScope.Text = "Group Scope:"
        Me.lblScope.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblScope.Visible = False
        '
        'cboScope
        '
        Me.cboScope.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboScope.Location = New System.Drawing.Point(429, 12)
        Me.cboScope.Name = "cboScope"
        Me.cboScope.Size = New System.Drawing.Size(171, 21)
        Me.cboScope.TabIndex = 3
        Me.cboScope.Visible = False
        '
        'cmdFlashers
        '
        Me.cmdFlashers.Location = New System.Drawing.Point(610, 197)
        Me.cmdFlashers.Name = "cmdFlashers"
        Me.cmdFlashers.Size = New System.Drawing.Size(73, 25)
        Me.cmdFlashers.TabIndex = 13
        Me.cmdFlashers.Text = "&Flashers"
        '
        'frmGroupCache
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(694, 555)
        Me.Controls.Add(Me.cmdFlashers)
        Me.Controls.Add(Me.cboScope)
        Me.Controls.Add(Me.lblScope)
        Me.Controls.Add(Me.pbSuperDest)
        Me.Controls.Add(Me.pbMulticastInfo)
        Me.Controls.Add(Me.txtMulticastAddr)
        Me.Controls.Add(Me.lblMulticastAddr)
        Me.Controls.Add(Me.txtName)
        Me.Controls.Add(Me.lblName)
        Me.Controls.Add(Me.cmdSelect)
        Me.Controls.Add(Me.lblConflicts)
        Me.Controls.Add(Me.lvConflicts)
        Me.Controls.Add(Me.cboPriority)
        Me.Controls.Add(Me.lblPriority)
        Me.Controls.Add(Me.txtDialCode)
        Me.Controls.Add(Me.lblDialCode)
        Me.Controls.Add(Me.cmdDeleteAll)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.cmdAdd)
        Me.Controls.Add(Me.cmdUpdate)
        Me.Controls.Add(Me.cmdDelete)
        Me.Controls.Add(Me.lvCodes)
        Me.Controls.Add(Me.pbMulticastError)
        Me.Controls.Add(Me.txtMulticastPort)
        Me.Controls.Add(Me.lblMulticastPort)
        Me.Controls.Add(Me.chkSuperDest)
        Me.Controls.Add(Me.cmdSecurity)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmGroupCache"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Audio Groups"
        CType(Me.pbMulticastInfo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbMulticastError, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbSuperDest, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
