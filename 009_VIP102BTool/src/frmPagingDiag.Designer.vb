<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPagingDiag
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
        Me.PanelControls = New System.Windows.Forms.Panel()
        Me.txtAudioPort = New System.Windows.Forms.TextBox()
        Me.lblAudioPort = New System.Windows.Forms.Label()
        Me.lblAudioAddr = New System.Windows.Forms.Label()
        Me.txtAudioAddr = New System.Windows.Forms.TextBox()
        Me.cboScope = New System.Windows.Forms.ComboBox()
        Me.lblScope = New System.Windows.Forms.Label()
        Me.cmdClearIgnore = New System.Windows.Forms.Button()
        Me.cmdIgnoreIP = New System.Windows.Forms.Button()
        Me.cmdClearLog = New System.Windows.Forms.Button()
        Me.cmdBrowse = New System.Windows.Forms.Button()
        Me.lblLogFile = New System.Windows.Forms.Label()
        Me.txtLogFile = New System.Windows.Forms.TextBox()
        Me.chkIgnore = New System.Windows.Forms.CheckBox()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.cmdClearList = New System.Windows.Forms.Button()
        Me.cmdStop = New System.Windows.Forms.Button()
        Me.cmdStart = New System.Windows.Forms.Button()
        Me.txtControlPort = New System.Windows.Forms.TextBox()
        Me.lblControlPort = New System.Windows.Forms.Label()
        Me.cmdSample = New System.Windows.Forms.Button()
        Me.lblControlAddr = New System.Windows.Forms.Label()
        Me.txtControlAddr = New System.Windows.Forms.TextBox()
        Me.lv1 = New System.Windows.Forms.ListView()
        Me.chDate = New System.Windows.Forms.ColumnHeader()
        Me.chTime = New System.Windows.Forms.ColumnHeader()
        Me.chAction = New System.Windows.Forms.ColumnHeader()
        Me.chGroup = New System.Windows.Forms.ColumnHeader()
        Me.chSourceName = New System.Windows.Forms.ColumnHeader()
        Me.chSourceIP = New System.Windows.Forms.ColumnHeader()
        Me.chPriority = New System.Windows.Forms.ColumnHeader()
        Me.chCodec = New System.Windows.Forms.ColumnHeader()
        Me.chData = New System.Windows.Forms.ColumnHeader()
        Me.SFD1 = New System.Windows.Forms.SaveFileDialog()
        Me.PanelControls.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelControls
        '
        Me.PanelControls.Controls.Add(Me.txtAudioPort)
        Me.PanelControls.Controls.Add(Me.lblAudioPort)
        Me.PanelControls.Controls.Add(Me.lblAudioAddr)
        Me.PanelControls.Controls.Add(Me.txtAudioAddr)
        Me.PanelControls.Controls.Add(Me.cboScope)
        Me.PanelControls.Controls.Add(Me.lblScope)
        Me.PanelControls.Controls.Add(Me.cmdClearIgnore)
        Me.PanelControls.Controls.Add(Me.cmdIgnoreIP)
        Me.PanelControls.Controls.Add(Me.cmdClearLog)
        Me.PanelControls.Controls.Add(Me.cmdBrowse)
        Me.PanelControls.Controls.Add(Me.lblLogFile)
        Me.PanelControls.Controls.Add(Me.txtLogFile)
        Me.PanelControls.Controls.Add(Me.chkIgnore)
        Me.PanelControls.Controls.Add(Me.cmdClose)
        Me.PanelControls.Controls.Add(Me.cmdClearList)
        Me.PanelControls.Controls.Add(Me.cmdStop)
        Me.PanelControls.Controls.Add(Me.cmdStart)
        Me.PanelControls.Controls.Add(Me.txtControlPort)
        Me.PanelControls.Controls.Add(Me.lblControlPort)
        Me.PanelControls.Controls.Add(Me.cmdSample)
        Me.PanelControls.Controls.Add(Me.lblControlAddr)
        Me.PanelControls.Controls.Add(Me.txtControlAddr)
        Me.PanelControls.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelControls.Location = New System.Drawing.Point(0, 361)
        Me.PanelControls.Name = "PanelControls"
        Me.PanelControls.Size = New System.Drawing.Size(834, 160)
        Me.PanelControls.TabIndex = 0
        '
        'txtAudioPort
        '
        Me.txtAudioPort.Location = New System.Drawing.Point(471, 37)
        Me.txtAudioPort.MaxLength = 5
        Me.txtAudioPort.Name = "txtAudioPort"
        Me.txtAudioPort.Size = New System.Drawing.Size(83, 20)
        Me.txtAudioPort.TabIndex = 2
        '
        'lblAudioPort
        '
        Me.lblAudioPort.Location = New System.Drawing.Point(382, 39)
        Me.lblAudioPort.Name = "lblAudioPort"
        Me.lblAudioPort.Size = New System.Drawing.Size(83, 16)
        Me.lblAudioPort.TabIndex = 18
        Me.lblAudioPort.Text = "Audio Port:"
        Me.lblAudioPort.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblAudioAddr
        '
        Me.lblAudioAddr.Location = New System.Drawing.Point(13, 39)
        Me.lblAudioAddr.Name = "lblAudioAddr"
        Me.lblAudioAddr.Size = New System.Drawing.Size(102, 16)
        Me.lblAudioAddr.TabIndex = 17
        Me.lblAudioAddr.Text = "Audio Address:"
        Me.lblAudioAddr.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtAudioAddr
        '
        Me.txtAudioAddr.Location = New System.Drawing.Point(122, 37)
        Me.txtAudioAddr.MaxLength = 15
        Me.txtAudioAddr.Name = "txtAudioAddr"
        Me.txtAudioAddr.Size = New System.Drawing.Size(230, 20)
        Me.txtAudioAddr.TabIndex = 1
        '
        'cboScope
        '
        Me.cboScope.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboScope.Location = New System.Drawing.Point(122, 10)
        Me.cboScope.Name = "cboScope"
        Me.cboScope.Size = New System.Drawing.Size(230, 21)
        Me.cboScope.TabIndex = 0
        Me.cboScope.Visible = False
        '
        'lblScope
        '
        Me.lblScope.Location = New System.Drawing.Point(13, 12)
        Me.lblScope.Name = "lblScope"
        Me.lblScope.Size = New System.Drawing.Size(102, 16)
        Me.lblScope.TabIndex = 16
        Me.lblScope.Text = "Scope:"
        Me.lblScope.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblScope.Visible = False
        '
        'cmdClearIgnore
        '
        Me.cmdClearIgnore.ForeColor = System.Drawing.Color.Firebrick
        Me.cmdClearIgnore.Location = New System.Drawing.Point(462, 123)
        Me.cmdClearIgnore.Name = "cmdClearIgnore"
        Me.cmdClearIgnore.Size = New System.Drawing.Size(93, 23)
        Me.cmdClearIgnore.TabIndex = 13
        Me.cmdClearIgnore.Text = "Clear Ignored"
        Me.cmdClearIgnore.UseVisualStyleBackColor = True
        '
        'cmdIgnoreIP
        '
        Me.cmdIgnoreIP.Location = New System.Drawing.Point(363, 123)
        Me.cmdIgnoreIP.Name = "cmdIgnoreIP"
        Me.cmdIgnoreIP.Size = New System.Drawing.Size(93, 23)
        Me.cmdIgnoreIP.TabIndex = 12
        Me.cmdIgnoreIP.Text = "Ignore IP"
        Me.cmdIgnoreIP.UseVisualStyleBackColor = True
        '
        'cmdClearLog
        '
        Me.cmdClearLog.Image = My.Resources.BlackXSmall
        Me.cmdClearLog.Location = New System.Drawing.Point(596, 87)
        Me.cmdClearLog.Name = "cmdClearLog"
        Me.cmdClearLog.Size = New System.Drawing.Size(30, 30)
        Me.cmdClearLog.TabIndex = 7
        '
        'cmdBrowse
        '
        Me.cmdBrowse.Image = My.Resources.OpenFolderSmall
        Me.cmdBrowse.Location = New System.Drawing.Point(560, 87)
        Me.cmdBrowse.Name = "cmdBrowse"
        Me.cmdBrowse.Size = New System.Drawing.Size(30, 30)
        Me.cmdBrowse.TabIndex = 6
        '
        'lblLogFile
        '
        Me.lblLogFile.Location = New System.Drawing.Point(13, 94)
        Me.lblLogFile.Name = "lblLogFile"
        Me.lblLogFile.Size = New System.Drawing.Size(102, 16)
        Me.lblLogFile.TabIndex = 21
        Me.lblLogFile.Text = "Log To File:"
        Me.lblLogFile.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtLogFile
        '
        Me.txtLogFile.Location = New System.Drawing.Point(121, 92)
        Me.txtLogFile.Name = "txtLogFile"
        Me.txtLogFile.ReadOnly = True
        Me.txtLogFile.Size = New System.Drawing.Size(433, 20)
        Me.txtLogFile.TabIndex = 5
        '
        'chkIgnore
        '
        Me.chkIgnore.AutoSize = True
        Me.chkIgnore.Location = New System.Drawing.Point(641, 94)
        Me.chkIgnore.Name = "chkIgnore"
        Me.chkIgnore.Size = New System.Drawing.Size(109, 17)
        Me.chkIgnore.TabIndex = 8
        Me.chkIgnore.Text = "Ignore Duplicates"
        Me.chkIgnore.UseVisualStyleBackColor = True
        '
        'cmdClose
        '
        Me.cmdClose.Location = New System.Drawing.Point(681, 123)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(93, 23)
        Me.cmdClose.TabIndex = 15
        Me.cmdClose.Text = "&Close"
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'cmdClearList
        '
        Me.cmdClearList.Location = New System.Drawing.Point(561, 123)
        Me.cmdClearList.Name = "cmdClearList"
        Me.cmdClearList.Size = New System.Drawing.Size(93, 23)
        Me.cmdClearList.TabIndex = 14
        Me.cmdClearList.Text = "Cl&ear List"
        Me.cmdClearList.UseVisualStyleBackColor = True
        '
        'cmdStop
        '
        Me.cmdStop.Location = New System.Drawing.Point(121, 123)
        Me.cmdStop.Name = "cmdStop"
        Me.cmdStop.Size = New System.Drawing.Size(103, 23)
        Me.cmdStop.TabIndex = 10
        Me.cmdStop.Text = "St&op Listening"
        Me.cmdStop.UseVisualStyleBackColor = True
        '
        'cmdStart
        '
        Me.cmdStart.Location = New System.Drawing.Point(11, 123)
        Me.cmdStart.Name = "cmdStart"
        Me.cmdStart.Size = New System.Drawing.Size(103, 23)
        Me.cmdStart.TabIndex = 9
        Me.cmdStart.Text = "St&art Listening"
        Me.cmdStart.UseVisualStyleBackColor = True
        '
        'txtControlPort
        '
        Me.txtControlPort.Location = New System.Drawing.Point(471, 66)
        Me.txtControlPort.MaxLength = 5
        Me.txtControlPort.Name = "txtControlPort"
        Me.txtControlPort.Size = New System.Drawing.Size(83, 20)
        Me.txtControlPort.TabIndex = 4
        '
        'lblControlPort
        '
        Me.lblControlPort.Location = New System.Drawing.Point(382, 68)
        Me.lblControlPort.Name = "lblControlPort"
        Me.lblControlPort.Size = New System.Drawing.Size(83, 16)
        Me.lblControlPort.TabIndex = 20
        Me.lblControlPort.Text = "Control Port:"
        Me.lblControlPort.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmdSample
        '
        Me.cmdSample.Location = New System.Drawing.Point(231, 123)
        Me.cmdSample.Name = "cmdSample"
        Me.cmdSample.Size = New System.Drawing.Size(103, 23)
        Me.cmdSample.TabIndex = 11
        Me.cmdSample.Text = "&Sample Page..."
        Me.cmdSample.UseVisualStyleBackColor = True
        '
        'lblControlAddr
        '
        Me.lblControlAddr.Location = New System.Drawing.Point(13, 68)
        Me.lblControlAddr.Name = "lblControlAddr"
        Me.lblControlAddr.Size = New System.Drawing.Size(102, 16)
        Me.lblControlAddr.TabIndex = 19
        Me.lblControlAddr.Text = "Control Address:"
        Me.lblControlAddr.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtControlAddr
        '
        Me.txtControlAddr.Location = New System.Drawing.Point(122, 66)
        Me.txtControlAddr.MaxLength = 15
        Me.txtControlAddr.Name = "txtControlAddr"
        Me.txtControlAddr.Size = New System.Drawing.Size(230, 20)
        Me.txtControlAddr.TabIndex = 3
        '
        'lv1
        '
        Me.lv1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lv1.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chDate, Me.chTime, Me.chAction, Me.chGroup, Me.chSourceName, Me.chSourceIP, Me.chPriority, Me.chCodec, Me.chData})
        Me.lv1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lv1.HideSelection = False
        Me.lv1.Location = New System.Drawing.Point(0, 0)
        Me.lv1.MultiSelect = False
        Me.lv1.Name = "lv1"
        Me.lv1.Size = New System.Drawing.Size(834, 361)
        Me.lv1.TabIndex = 1
        Me.lv1.UseCompatibleStateImageBehavior = False
        Me.lv1.View = System.Windows.Forms.View.Details
        '
        'chDate
        '
        Me.chDate.Text = "Date"
        Me.chDate.Width = 85
        '
        'chTime
        '
        Me.chTime.Text = "Time"
        Me.chTime.Width = 85
        '
        'chAction
        '
        Me.chAction.Text = "Action"
        Me.chAction.Width = 80
        '
        'chGroup
        '
        Me.chGroup.Text = "Group"
        Me.chGroup.Width = 85
        '
        'chSourceName
        '
        Me.chSourceName.Text = "Source Name"
        Me.chSourceName.Width = 120
        '
        'chSourceIP
        '
        Me.chSourceIP.Text = "Source IP"
        Me.chSourceIP.Width = 105
        '
        'chPriority
        '
        Me.chPriority.Text = "Priority"
        Me.chPriority.Width = 55
        '
        'chCodec
        '
        Me.chCodec.Text = "Codec"
        '
        'chData
        '
        Me.chData.Text = "Data Received"
        Me.chData.Width = 142
        '
        'frmPagingDiag
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(834, 521)
        Me.Controls.Add(Me.lv1)
        Me.Controls.Add(Me.PanelControls)
        Me.MinimizeBox = False
        Me.Name = "frmPagingDiag"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Paging Diagnostics"
        Me.PanelControls.ResumeLayout(False)
        Me.PanelControls.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PanelControls As System.Windows.Forms.Panel
    Friend WithEvents txtControlAddr As System.Windows.Forms.TextBox
    Friend WithEvents txtControlPort As System.Windows.Forms.TextBox
    Friend WithEvents lblControlAddr As System.Windows.Forms.Label
    Friend WithEvents lblControlPort As System.Windows.Forms.Label
    Friend WithEvents cmdClearList As System.Windows.Forms.Button
    Friend WithEvents cmdStop As System.Windows.Forms.Button
    Friend WithEvents cmdStart As System.Windows.Forms.Button
    Friend WithEvents cmdSample As System.Windows.Forms.Button
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents lv1 As System.Windows.Forms.ListView
    Friend WithEvents chDate As System.Windows.Forms.ColumnHeader
    Friend WithEvents chAction As System.Windows.Forms.ColumnHeader
    Friend WithEvents chGroup As System.Windows.Forms.ColumnHeader
    Friend WithEvents chSourceIP As System.Windows.Forms.ColumnHeader
    Friend WithEvents chPriority As System.Windows.Forms.ColumnHeader
    Friend WithEvents chkIgnore As System.Windows.Forms.CheckBox
    Friend WithEvents chSourceName As System.Windows.Forms.ColumnHeader
    Friend WithEvents chTime As System.Windows.Forms.ColumnHeader
    Friend WithEvents lblLogFile As System.Windows.Forms.Label
    Friend WithEvents txtLogFile As System.Windows.Forms.TextBox
    Friend WithEvents cmdClearLog As System.Windows.Forms.Button
    Friend WithEvents cmdBrowse As System.Windows.Forms.Button
    Friend WithEvents SFD1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents cmdClearIgnore As System.Windows.Forms.Button
    Friend WithEvents cmdIgnoreIP As System.Windows.Forms.Button
    Friend WithEvents cboScope As System.Windows.Forms.ComboBox
    Friend WithEvents lblScope As System.Windows.Forms.Label
    Friend WithEvents txtAudioPort As System.Windows.Forms.TextBox
    Friend WithEvents lblAudioPort As System.Windows.Forms.Label
    Friend WithEvents lblAudioAddr As System.Windows.Forms.Label
    Friend WithEvents txtAudioAddr As System.Windows.Forms.TextBox
    Friend WithEvents chData As System.Windows.Forms.ColumnHeader
    Friend WithEvents chCodec As System.Windows.Forms.ColumnHeader
End Class
