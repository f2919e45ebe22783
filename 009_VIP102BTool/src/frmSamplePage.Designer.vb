<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSamplePage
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSamplePage))
        Me.gbSettings = New System.Windows.Forms.GroupBox()
        Me.lblEncryptKey = New System.Windows.Forms.Label()
        Me.cboEncryptKey = New System.Windows.Forms.ComboBox()
        Me.chkUnicastAudio = New System.Windows.Forms.CheckBox()
        Me.lblInterval = New System.Windows.Forms.Label()
        Me.lblVolume = New System.Windows.Forms.Label()
        Me.lblTextMsg = New System.Windows.Forms.Label()
        Me.lblAudioFile = New System.Windows.Forms.Label()
        Me.txtTextMsg = New System.Windows.Forms.TextBox()
        Me.cboScope = New System.Windows.Forms.ComboBox()
        Me.lblScope = New System.Windows.Forms.Label()
        Me.chkProcessAudio = New System.Windows.Forms.CheckBox()
        Me.lblMode = New System.Windows.Forms.Label()
        Me.cboMode = New System.Windows.Forms.ComboBox()
        Me.cboGroup = New System.Windows.Forms.ComboBox()
        Me.cmdBrowse = New System.Windows.Forms.Button()
        Me.txtAudioFile = New System.Windows.Forms.TextBox()
        Me.lblPriority = New System.Windows.Forms.Label()
        Me.txtAudioAddr = New System.Windows.Forms.TextBox()
        Me.cboPriority = New System.Windows.Forms.ComboBox()
        Me.lblAudioAddr = New System.Windows.Forms.Label()
        Me.lblGroup = New System.Windows.Forms.Label()
        Me.txtAudioPort = New System.Windows.Forms.TextBox()
        Me.txtControlAddr = New System.Windows.Forms.TextBox()
        Me.txtControlPort = New System.Windows.Forms.TextBox()
        Me.lblAudioPort = New System.Windows.Forms.Label()
        Me.lblControlAddr = New System.Windows.Forms.Label()
        Me.lblControlPort = New System.Windows.Forms.Label()
        Me.chkTextMsg = New System.Windows.Forms.CheckBox()
        Me.chkAudioFile = New System.Windows.Forms.CheckBox()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.cmdStartPage = New System.Windows.Forms.Button()
        Me.cmdStopPage = New System.Windows.Forms.Button()
        Me.OFD1 = New System.Windows.Forms.OpenFileDialog()
        Me.PanelControls = New System.Windows.Forms.Panel()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.pb1 = New System.Windows.Forms.PictureBox()
        Me.lblSettings = New System.Windows.Forms.Label()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.StatusLabelMsg = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.PanelProgress = New System.Windows.Forms.Panel()
        Me.tbProgress = New System.Windows.Forms.TrackBar()
        Me.lblLength = New System.Windows.Forms.Label()
        Me.lblPosition = New System.Windows.Forms.Label()
        Me.dpInterval = New VIP102BTool.DurationPicker()
        Me.gbSettings.SuspendLayout()
        Me.PanelControls.SuspendLayout()
        CType(Me.pb1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.StatusStrip1.SuspendLayout()
        Me.PanelProgress.SuspendLayout()
        CType(Me.tbProgress, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gbSettings
        '
        Me.gbSettings.Controls.Add(Me.lblEncryptKey)
        Me.gbSettings.Controls.Add(Me.cboEncryptKey)
        Me.gbSettings.Controls.Add(Me.chkUnicastAudio)
        Me.gbSettings.Controls.Add(Me.dpInterval)
        Me.gbSettings.Controls.Add(Me.lblInterval)
        Me.gbSettings.Controls.Add(Me.lblVolume)
        Me.gbSettings.Controls.Add(Me.lblTextMsg)
        Me.gbSettings.Controls.Add(Me.lblAudioFile)
        Me.gbSettings.Controls.Add(Me.txtTextMsg)
        Me.gbSettings.Controls.Add(Me.cboScope)
        Me.gbSettings.Controls.Add(Me.lblScope)
        Me.gbSettings.Controls.Add(Me.chkProcessAudio)
        Me.gbSettings.Controls.Add(Me.lblMode)
        Me.gbSettings.Controls.Add(Me.cboMode)
        Me.gbSettings.Controls.Add(Me.cboGroup)
        Me.gbSettings.Controls.Add(Me.cmdBrowse)
        Me.gbSettings.Controls.Add(Me.txtAudioFile)
        Me.gbSettings.Controls.Add(Me.lblPriority)
        Me.gbSettings.Controls.Add(Me.txtAudioAddr)
        Me.gbSettings.Controls.Add(Me.cboPriority)
        Me.gbSettings.Controls.Add(Me.lblAudioAddr)
        Me.gbSettings.Controls.Add(Me.lblGroup)
        Me.gbSettings.Controls.Add(Me.txtAudioPort)
        Me.gbSettings.Controls.Add(Me.txtControlAddr)
        Me.gbSettings.Controls.Add(Me.txtControlPort)
        Me.gbSettings.Controls.Add(Me.lblAudioPort)
        Me.gbSettings.Controls.Add(Me.lblControlAddr)
        Me.gbSettings.Controls.Add(Me.lblControlPort)
        Me.gbSettings.Controls.Add(Me.chkTextMsg)
        Me.gbSettings.Controls.Add(Me.chkAudioFile)
        Me.gbSettings.Location = New System.Drawing.Point(27, 12)
        Me.gbSettings.Name = "gbSettings"
        Me.gbSettings.Size = New System.Drawing.Size(542, 327)
        Me.gbSettings.TabIndex = 0
        Me.gbSettings.TabStop = False
        Me.gbSettings.Text = "Page Settings"
        '
        'lblEncryptKey
        '
        Me.lblEncryptKey.Location = New System.Drawing.Point(14, 244)
        Me.lblEncryptKey.Name = "lblEncryptKey"
        Me.lblEncryptKey.Size = New System.Drawing.Size(104, 16)
        Me.lblEncryptKey.TabIndex = 25
        Me.lblEncryptKey.Text = "Encryption Key:"
        Me.lblEncryptKey.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboEncryptKey
        '
        Me.cboEncryptKey.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboEncryptKey.Location = New System.Drawing.Point(127, 242)
        Me.cboEncryptKey.Name = "cboEncryptKey"
        Me.cboEncryptKey.Size = New System.Drawing.Size(136, 21)
        Me.cboEncryptKey.TabIndex = 12
        '
        'chkUnicastAudio
        '
        Me.chkUnicastAudio.AutoSize = True
        Me.chkUnicastAudio.Location = New System.Drawing.Point(127, 301)
        Me.chkUnicastAudio.Name = "chkUnicastAudio"
        Me.chkUnicastAudio.Size = New System.Drawing.Size(92, 17)
        Me.chkUnicastAudio.TabIndex = 14
        Me.chkUnicastAudio.Text = "Unicast Audio"
        Me.ToolTip1.SetToolTip(Me.chkUnicastAudio, "Audio will be sent to the device IP address instead of the Multicast Address.")
        Me.chkUnicastAudio.Visible = False
        '
        'lblInterval
        '
        Me.lblInterval.Location = New System.Drawing.Point(281, 244)
        Me.lblInterval.Name = "lblInterval"
        Me.lblInterval.Size = New System.Drawing.Size(103, 16)
        Me.lblInterval.TabIndex = 30
        Me.lblInterval.Text = "Interval ( mm:ss )"
        Me.lblInterval.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblVolume
        '
        Me.lblVolume.Location = New System.Drawing.Point(189, 213)
        Me.lblVolume.Name = "lblVolume"
        Me.lblVolume.Size = New System.Drawing.Size(91, 16)
        Me.lblVolume.TabIndex = 26
        Me.lblVolume.Text = "( +0 Volume )"
        Me.lblVolume.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblTextMsg
        '
        Me.lblTextMsg.Location = New System.Drawing.Point(14, 120)
        Me.lblTextMsg.Name = "lblTextMsg"
        Me.lblTextMsg.Size = New System.Drawing.Size(89, 16)
        Me.lblTextMsg.TabIndex = 21
        Me.lblTextMsg.Text = "Text Message:"
        Me.lblTextMsg.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblAudioFile
        '
        Me.lblAudioFile.Location = New System.Drawing.Point(14, 89)
        Me.lblAudioFile.Name = "lblAudioFile"
        Me.lblAudioFile.Size = New System.Drawing.Size(89, 16)
        Me.lblAudioFile.TabIndex = 20
        Me.lblAudioFile.Text = "Audio File:"
        Me.lblAudioFile.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtTextMsg
        '
        Me.txtTextMsg.Location = New System.Drawing.Point(127, 118)
        Me.txtTextMsg.MaxLength = 250
        Me.txtTextMsg.Name = "txtTextMsg"
        Me.txtTextMsg.Size = New System.Drawing.Size(375, 20)
        Me.txtTextMsg.TabIndex = 6
        '
        'cboScope
        '
        Me.cboScope.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboScope.Location = New System.Drawing.Point(127, 25)
        Me.cboScope.Name = "cboScope"
        Me.cboScope.Size = New System.Drawing.Size(399, 21)
        Me.cboScope.TabIndex = 0
        Me.cboScope.Visible = False
        '
        'lblScope
        '
        Me.lblScope.Location = New System.Drawing.Point(14, 27)
        Me.lblScope.Name = "lblScope"
        Me.lblScope.Size = New System.Drawing.Size(104, 16)
        Me.lblScope.TabIndex = 18
        Me.lblScope.Text = "Scope:"
        Me.lblScope.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblScope.Visible = False
        '
        'chkProcessAudio
        '
        Me.chkProcessAudio.AutoSize = True
        Me.chkProcessAudio.Location = New System.Drawing.Point(127, 275)
        Me.chkProcessAudio.Name = "chkProcessAudio"
        Me.chkProcessAudio.Size = New System.Drawing.Size(94, 17)
        Me.chkProcessAudio.TabIndex = 13
        Me.chkProcessAudio.Text = "Process Audio"
        Me.ToolTip1.SetToolTip(Me.chkProcessAudio, "Audio will be adjusted to optimize sound levels.")
        Me.chkProcessAudio.Visible = False
        '
        'lblMode
        '
        Me.lblMode.Location = New System.Drawing.Point(286, 213)
        Me.lblMode.Name = "lblMode"
        Me.lblMode.Size = New System.Drawing.Size(98, 16)
        Me.lblMode.TabIndex = 29
        Me.lblMode.Text = "Page Mode:"
        Me.lblMode.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cboMode
        '
        Me.cboMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboMode.FormattingEnabled = True
        Me.cboMode.Location = New System.Drawing.Point(390, 211)
        Me.cboMode.Name = "cboMode"
        Me.cboMode.Size = New System.Drawing.Size(136, 21)
        Me.cboMode.TabIndex = 15
        '
        'cboGroup
        '
        Me.cboGroup.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboGroup.FormattingEnabled = True
        Me.cboGroup.Location = New System.Drawing.Point(127, 56)
        Me.cboGroup.Name = "cboGroup"
        Me.cboGroup.Size = New System.Drawing.Size(399, 21)
        Me.cboGroup.TabIndex = 1
        '
        'cmdBrowse
        '
        Me.cmdBrowse.Image = My.Resources.OpenFolderSmall
        Me.cmdBrowse.Location = New System.Drawing.Point(472, 82)
        Me.cmdBrowse.Name = "cmdBrowse"
        Me.cmdBrowse.Size = New System.Drawing.Size(30, 30)
        Me.cmdBrowse.TabIndex = 4
        '
        'txtAudioFile
        '
        Me.txtAudioFile.Location = New System.Drawing.Point(127, 87)
        Me.txtAudioFile.Name = "txtAudioFile"
        Me.txtAudioFile.Size = New System.Drawing.Size(339, 20)
        Me.txtAudioFile.TabIndex = 3
        '
        'lblPriority
        '
        Me.lblPriority.Location = New System.Drawing.Point(14, 213)
        Me.lblPriority.Name = "lblPriority"
        Me.lblPriority.Size = New System.Drawing.Size(104, 16)
        Me.lblPriority.TabIndex = 24
        Me.lblPriority.Text = "Priority:"
        Me.lblPriority.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtAudioAddr
        '
        Me.txtAudioAddr.Location = New System.Drawing.Point(127, 149)
        Me.txtAudioAddr.MaxLength = 15
        Me.txtAudioAddr.Name = "txtAudioAddr"
        Me.txtAudioAddr.Size = New System.Drawing.Size(136, 20)
        Me.txtAudioAddr.TabIndex = 7
        '
        'cboPriority
        '
        Me.cboPriority.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboPriority.FormattingEnabled = True
        Me.cboPriority.Location = New System.Drawing.Point(127, 211)
        Me.cboPriority.Name = "cboPriority"
        Me.cboPriority.Size = New System.Drawing.Size(56, 21)
        Me.cboPriority.TabIndex = 11
        '
        'lblAudioAddr
        '
        Me.lblAudioAddr.Location = New System.Drawing.Point(14, 151)
        Me.lblAudioAddr.Name = "lblAudioAddr"
        Me.lblAudioAddr.Size = New System.Drawing.Size(104, 16)
        Me.lblAudioAddr.TabIndex = 22
        Me.lblAudioAddr.Text = "Audio Address:"
        Me.lblAudioAddr.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblGroup
        '
        Me.lblGroup.Location = New System.Drawing.Point(14, 58)
        Me.lblGroup.Name = "lblGroup"
        Me.lblGroup.Size = New System.Drawing.Size(104, 16)
        Me.lblGroup.TabIndex = 19
        Me.lblGroup.Text = "Group:"
        Me.lblGroup.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtAudioPort
        '
        Me.txtAudioPort.Location = New System.Drawing.Point(390, 149)
        Me.txtAudioPort.MaxLength = 5
        Me.txtAudioPort.Name = "txtAudioPort"
        Me.txtAudioPort.Size = New System.Drawing.Size(136, 20)
        Me.txtAudioPort.TabIndex = 8
        '
        'txtControlAddr
        '
        Me.txtControlAddr.Location = New System.Drawing.Point(127, 180)
        Me.txtControlAddr.MaxLength = 15
        Me.txtControlAddr.Name = "txtControlAddr"
        Me.txtControlAddr.Size = New System.Drawing.Size(136, 20)
        Me.txtControlAddr.TabIndex = 9
        '
        'txtControlPort
        '
        Me.txtControlPort.Location = New System.Drawing.Point(390, 180)
        Me.txtControlPort.MaxLength = 5
        Me.txtControlPort.Name = "txtControlPort"
        Me.txtControlPort.Size = New System.Drawing.Size(136, 20)
        Me.txtControlPort.TabIndex = 10
        '
        'lblAudioPort
        '
        Me.lblAudioPort.Location = New System.Drawing.Point(281, 151)
        Me.lblAudioPort.Name = "lblAudioPort"
        Me.lblAudioPort.Size = New System.Drawing.Size(103, 16)
        Me.lblAudioPort.TabIndex = 27
        Me.lblAudioPort.Text = "Audio Port:"
        Me.lblAudioPort.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblControlAddr
        '
        Me.lblControlAddr.Location = New System.Drawing.Point(14, 182)
        Me.lblControlAddr.Name = "lblControlAddr"
        Me.lblControlAddr.Size = New System.Drawing.Size(104, 16)
        Me.lblControlAddr.TabIndex = 23
        Me.lblControlAddr.Text = "Control Address:"
        Me.lblControlAddr.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblControlPort
        '
        Me.lblControlPort.Location = New System.Drawing.Point(281, 182)
        Me.lblControlPort.Name = "lblControlPort"
        Me.lblControlPort.Size = New System.Drawing.Size(103, 16)
        Me.lblControlPort.TabIndex = 28
        Me.lblControlPort.Text = "Control Port:"
        Me.lblControlPort.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkTextMsg
        '
        Me.chkTextMsg.AutoSize = True
        Me.chkTextMsg.Location = New System.Drawing.Point(511, 121)
        Me.chkTextMsg.Name = "chkTextMsg"
        Me.chkTextMsg.Size = New System.Drawing.Size(15, 14)
        Me.chkTextMsg.TabIndex = 5
        '
        'chkAudioFile
        '
        Me.chkAudioFile.AutoSize = True
        Me.chkAudioFile.Location = New System.Drawing.Point(511, 90)
        Me.chkAudioFile.Name = "chkAudioFile"
        Me.chkAudioFile.Size = New System.Drawing.Size(15, 14)
        Me.chkAudioFile.TabIndex = 2
        '
        'cmdClose
        '
        Me.cmdClose.Location = New System.Drawing.Point(445, 5)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(81, 23)
        Me.cmdClose.TabIndex = 2
        Me.cmdClose.Text = "&Close"
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'cmdStartPage
        '
        Me.cmdStartPage.Location = New System.Drawing.Point(25, 5)
        Me.cmdStartPage.Name = "cmdStartPage"
        Me.cmdStartPage.Size = New System.Drawing.Size(99, 23)
        Me.cmdStartPage.TabIndex = 0
        Me.cmdStartPage.Text = "&Start Page"
        Me.cmdStartPage.UseVisualStyleBackColor = True
        '
        'cmdStopPage
        '
        Me.cmdStopPage.Location = New System.Drawing.Point(130, 5)
        Me.cmdStopPage.Name = "cmdStopPage"
        Me.cmdStopPage.Size = New System.Drawing.Size(99, 23)
        Me.cmdStopPage.TabIndex = 1
        Me.cmdStopPage.Text = "St&op Page"
        Me.cmdStopPage.UseVisualStyleBackColor = True
        '
        'OFD1
        '
        '
        'PanelControls
        '
        Me.PanelControls.Controls.Add(Me.cmdStartPage)
        Me.PanelControls.Controls.Add(Me.cmdClose)
        Me.PanelControls.Controls.Add(Me.cmdStopPage)
        Me.PanelControls.Location = New System.Drawing.Point(27, 388)
        Me.PanelControls.Name = "PanelControls"
        Me.PanelControls.Size = New System.Drawing.Size(542, 34)
        Me.PanelControls.TabIndex = 2
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "ImgPlus")
        Me.ImageList1.Images.SetKeyName(1, "ImgMinus")
        '
        'pb1
        '
        Me.pb1.Location = New System.Drawing.Point(6, 22)
        Me.pb1.Name = "pb1"
        Me.pb1.Size = New System.Drawing.Size(15, 15)
        Me.pb1.TabIndex = 3
        Me.pb1.TabStop = False
        '
        'lblSettings
        '
        Me.lblSettings.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblSettings.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSettings.Location = New System.Drawing.Point(27, 18)
        Me.lblSettings.Name = "lblSettings"
        Me.lblSettings.Size = New System.Drawing.Size(542, 23)
        Me.lblSettings.TabIndex = 3
        Me.lblSettings.Text = "Page Settings..."
        Me.lblSettings.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StatusLabelMsg})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 429)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(581, 22)
        Me.StatusStrip1.SizingGrip = False
        Me.StatusStrip1.TabIndex = 4
        '
        'StatusLabelMsg
        '
        Me.StatusLabelMsg.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StatusLabelMsg.Name = "StatusLabelMsg"
        Me.StatusLabelMsg.Size = New System.Drawing.Size(566, 17)
        Me.StatusLabelMsg.Spring = True
        Me.StatusLabelMsg.Text = "Status"
        Me.StatusLabelMsg.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ToolTip1
        '
        Me.ToolTip1.AutoPopDelay = 10000
        Me.ToolTip1.InitialDelay = 200
        Me.ToolTip1.ReshowDelay = 100
        '
        'PanelProgress
        '
        Me.PanelProgress.Controls.Add(Me.tbProgress)
        Me.PanelProgress.Controls.Add(Me.lblLength)
        Me.PanelProgress.Controls.Add(Me.lblPosition)
        Me.PanelProgress.Location = New System.Drawing.Point(6, 345)
        Me.PanelProgress.Name = "PanelProgress"
        Me.PanelProgress.Size = New System.Drawing.Size(569, 38)
        Me.PanelProgress.TabIndex = 1
        '
        'tbProgress
        '
        Me.tbProgress.AutoSize = False
        Me.tbProgress.LargeChange = 0
        Me.tbProgress.Location = New System.Drawing.Point(82, 6)
        Me.tbProgress.Maximum = 100
        Me.tbProgress.Name = "tbProgress"
        Me.tbProgress.Size = New System.Drawing.Size(420, 27)
        Me.tbProgress.SmallChange = 0
        Me.tbProgress.TabIndex = 0
        Me.tbProgress.TickStyle = System.Windows.Forms.TickStyle.None
        '
        'lblLength
        '
        Me.lblLength.AutoSize = True
        Me.lblLength.Location = New System.Drawing.Point(516, 11)
        Me.lblLength.Name = "lblLength"
        Me.lblLength.Size = New System.Drawing.Size(43, 13)
        Me.lblLength.TabIndex = 2
        Me.lblLength.Text = "0:00:00"
        '
        'lblPosition
        '
        Me.lblPosition.AutoSize = True
        Me.lblPosition.Location = New System.Drawing.Point(26, 11)
        Me.lblPosition.Name = "lblPosition"
        Me.lblPosition.Size = New System.Drawing.Size(43, 13)
        Me.lblPosition.TabIndex = 1
        Me.lblPosition.Text = "0:00:00"
        '
        'dpInterval
        '
        Me.dpInterval.BackColor = System.Drawing.SystemColors.Window
        Me.dpInterval.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.dpInterval.Duration = 1
        Me.dpInterval.Location = New System.Drawing.Point(390, 241)
        Me.dpInterval.MaxValue = 300
        Me.dpInterval.MinimumSize = New System.Drawing.Size(75, 22)
        Me.dpInterval.MinValue = 1
        Me.dpInterval.Name = "dpInterval"
        Me.dpInterval.ShowHours = False
        Me.dpInterval.Size = New System.Drawing.Size(136, 22)
        Me.dpInterval.TabIndex = 16
        '
        'frmSamplePage
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(581, 451)
        Me.Controls.Add(Me.PanelProgress)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.pb1)
        Me.Controls.Add(Me.PanelControls)
        Me.Controls.Add(Me.gbSettings)
        Me.Controls.Add(Me.lblSettings)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "frmSamplePage"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Send Sample Page"
        Me.gbSettings.ResumeLayout(False)
        Me.gbSettings.PerformLayout()
        Me.PanelControls.ResumeLayout(False)
        CType(Me.pb1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.PanelProgress.ResumeLayout(False)
        Me.PanelProgress.PerformLayout()
        CType(Me.tbProgress, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents gbSettings As System.Windows.Forms.GroupBox
    Friend WithEvents txtAudioAddr As System.Windows.Forms.TextBox
    Friend WithEvents lblAudioAddr As System.Windows.Forms.Label
    Friend WithEvents txtAudioPort As System.Windows.Forms.TextBox
    Friend WithEvents txtControlAddr As System.Windows.Forms.TextBox
    Friend WithEvents txtControlPort As System.Windows.Forms.TextBox
    Friend WithEvents lblAudioPort As System.Windows.Forms.Label
    Friend WithEvents lblControlAddr As System.Windows.Forms.Label
    Friend WithEvents lblControlPort As System.Windows.Forms.Label
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents cmdStartPage As System.Windows.Forms.Button
    Friend WithEvents cmdStopPage As System.Windows.Forms.Button
    Friend WithEvents lblGroup As System.Windows.Forms.Label
    Friend WithEvents lblPriority As System.Windows.Forms.Label
    Friend WithEvents cboPriority As System.Windows.Forms.ComboBox
    Friend WithEvents txtAudioFile As System.Windows.Forms.TextBox
    Friend WithEvents cmdBrowse As System.Windows.Forms.Button
    Friend WithEvents OFD1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents PanelControls As System.Windows.Forms.Panel
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents pb1 As System.Windows.Forms.PictureBox
    Friend WithEvents lblSettings As System.Windows.Forms.Label
    Friend WithEvents cboGroup As System.Windows.Forms.ComboBox
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents StatusLabelMsg As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents lblMode As System.Windows.Forms.Label
    Friend WithEvents cboMode As System.Windows.Forms.ComboBox
    Friend WithEvents chkProcessAudio As System.Windows.Forms.CheckBox
    Friend WithEvents cboScope As System.Windows.Forms.ComboBox
    Friend WithEvents lblScope As System.Windows.Forms.Label
    Friend WithEvents txtTextMsg As System.Windows.Forms.TextBox
    Friend WithEvents chkTextMsg As System.Windows.Forms.CheckBox
    Friend WithEvents chkAudioFile As System.Windows.Forms.CheckBox
    Friend WithEvents lblTextMsg As System.Windows.Forms.Label
    Friend WithEvents lblAudioFile As System.Windows.Forms.Label
    Friend WithEvents lblVolume As System.Windows.Forms.Label
    Friend WithEvents lblInterval As System.Windows.Forms.Label
    Friend WithEvents dpInterval As DurationPicker
    Friend WithEvents chkUnicastAudio As System.Windows.Forms.CheckBox
    Friend WithEvents lblEncryptKey As System.Windows.Forms.Label
    Friend WithEvents cboEncryptKey As System.Windows.Forms.ComboBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents PanelProgress As System.Windows.Forms.Panel
    Friend WithEvents tbProgress As System.Windows.Forms.TrackBar
    Friend WithEvents lblLength As System.Windows.Forms.Label
    Friend WithEvents lblPosition As System.Windows.Forms.Label
End Class
