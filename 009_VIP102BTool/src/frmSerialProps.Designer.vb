<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSerialProps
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
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.cboConnectionTimeout = New System.Windows.Forms.ComboBox()
        Me.lblConnectionTimeout = New System.Windows.Forms.Label()
        Me.cboMaxConnections = New System.Windows.Forms.ComboBox()
        Me.lblMaxConnections = New System.Windows.Forms.Label()
        Me.lblTcpDataPort = New System.Windows.Forms.Label()
        Me.lblTcpCtrlPort = New System.Windows.Forms.Label()
        Me.cboFlowControl = New System.Windows.Forms.ComboBox()
        Me.lblFlowControl = New System.Windows.Forms.Label()
        Me.cboDataBits = New System.Windows.Forms.ComboBox()
        Me.lblDataBits = New System.Windows.Forms.Label()
        Me.cboParity = New System.Windows.Forms.ComboBox()
        Me.lblParity = New System.Windows.Forms.Label()
        Me.cboStopBits = New System.Windows.Forms.ComboBox()
        Me.lblStopBits = New System.Windows.Forms.Label()
        Me.cboBaudRate = New System.Windows.Forms.ComboBox()
        Me.lblBaudRate = New System.Windows.Forms.Label()
        Me.pbTcpCtrlPort = New System.Windows.Forms.PictureBox()
        Me.cboTcpCtrlPort = New System.Windows.Forms.ComboBox()
        Me.txtTcpCtrlPort = New System.Windows.Forms.TextBox()
        Me.txtTcpDataPort = New System.Windows.Forms.TextBox()
        Me.cmdApply = New System.Windows.Forms.Button()
        Me.cmdCopy = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdDefaults = New System.Windows.Forms.Button()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.PanelCtrls = New System.Windows.Forms.Panel()
        Me.PanelButtons = New System.Windows.Forms.Panel()
        Me.GroupBox1.SuspendLayout()
        CType(Me.pbTcpCtrlPort, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelCtrls.SuspendLayout()
        Me.PanelButtons.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.cboConnectionTimeout)
        Me.GroupBox1.Controls.Add(Me.lblConnectionTimeout)
        Me.GroupBox1.Controls.Add(Me.cboMaxConnections)
        Me.GroupBox1.Controls.Add(Me.lblMaxConnections)
        Me.GroupBox1.Controls.Add(Me.lblTcpDataPort)
        Me.GroupBox1.Controls.Add(Me.lblTcpCtrlPort)
        Me.GroupBox1.Controls.Add(Me.cboFlowControl)
        Me.GroupBox1.Controls.Add(Me.lblFlowControl)
        Me.GroupBox1.Controls.Add(Me.cboDataBits)
        Me.GroupBox1.Controls.Add(Me.lblDataBits)
        Me.GroupBox1.Controls.Add(Me.cboParity)
        Me.GroupBox1.Controls.Add(Me.lblParity)
        Me.GroupBox1.Controls.Add(Me.cboStopBits)
        Me.GroupBox1.Controls.Add(Me.lblStopBits)
        Me.GroupBox1.Controls.Add(Me.cboBaudRate)
        Me.GroupBox1.Controls.Add(Me.lblBaudRate)
        Me.GroupBox1.Controls.Add(Me.pbTcpCtrlPort)
        Me.GroupBox1.Controls.Add(Me.cboTcpCtrlPort)
        Me.GroupBox1.Controls.Add(Me.txtTcpCtrlPort)
        Me.GroupBox1.Controls.Add(Me.txtTcpDataPort)
        Me.GroupBox1.Location = New System.Drawing.Point(23, 34)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(423, 281)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        '
        'cboConnectionTimeout
        '
        Me.cboConnectionTimeout.FormattingEnabled = True
        Me.cboConnectionTimeout.Location = New System.Drawing.Point(178, 187)
        Me.cboConnectionTimeout.Name = "cboConnectionTimeout"
        Me.cboConnectionTimeout.Size = New System.Drawing.Size(227, 21)
        Me.cboConnectionTimeout.TabIndex = 6
        '
        'lblConnectionTimeout
        '
        Me.lblConnectionTimeout.Location = New System.Drawing.Point(16, 188)
        Me.lblConnectionTimeout.Name = "lblConnectionTimeout"
        Me.lblConnectionTimeout.Size = New System.Drawing.Size(156, 18)
        Me.lblConnectionTimeout.TabIndex = 16
        Me.lblConnectionTimeout.Text = "Connection Timeout (secs):"
        Me.lblConnectionTimeout.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboMaxConnections
        '
        Me.cboMaxConnections.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboMaxConnections.FormattingEnabled = True
        Me.cboMaxConnections.Location = New System.Drawing.Point(178, 159)
        Me.cboMaxConnections.Name = "cboMaxConnections"
        Me.cboMaxConnections.Size = New System.Drawing.Size(227, 21)
        Me.cboMaxConnections.TabIndex = 5
        '
        'lblMaxConnections
        '
        Me.lblMaxConnections.Location = New System.Drawing.Point(16, 160)
        Me.lblMaxConnections.Name = "lblMaxConnections"
        Me.lblMaxConnections.Size = New System.Drawing.Size(156, 18)
        Me.lblMaxConnections.TabIndex = 15
        Me.lblMaxConnections.Text = "Max Connections:"
        Me.lblMaxConnections.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblTcpDataPort
        '
        Me.lblTcpDataPort.Location = New System.Drawing.Point(16, 241)
        Me.lblTcpDataPort.Name = "lblTcpDataPort"
        Me.lblTcpDataPort.Size = New System.Drawing.Size(156, 18)
        Me.lblTcpDataPort.TabIndex = 18
        Me.lblTcpDataPort.Text = "TCP Data Port:"
        Me.lblTcpDataPort.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblTcpCtrlPort
        '
        Me.lblTcpCtrlPort.Location = New System.Drawing.Point(16, 215)
        Me.lblTcpCtrlPort.Name = "lblTcpCtrlPort"
        Me.lblTcpCtrlPort.Size = New System.Drawing.Size(156, 18)
        Me.lblTcpCtrlPort.TabIndex = 17
        Me.lblTcpCtrlPort.Text = "TCP Control Port (shared):"
        Me.lblTcpCtrlPort.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboFlowControl
        '
        Me.cboFlowControl.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboFlowControl.FormattingEnabled = True
        Me.cboFlowControl.Location = New System.Drawing.Point(178, 132)
        Me.cboFlowControl.Name = "cboFlowControl"
        Me.cboFlowControl.Size = New System.Drawing.Size(227, 21)
        Me.cboFlowControl.TabIndex = 4
        '
        'lblFlowControl
        '
        Me.lblFlowControl.Location = New System.Drawing.Point(16, 133)
        Me.lblFlowControl.Name = "lblFlowControl"
        Me.lblFlowControl.Size = New System.Drawing.Size(156, 18)
        Me.lblFlowControl.TabIndex = 14
        Me.lblFlowControl.Text = "Flow Control:"
        Me.lblFlowControl.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboDataBits
        '
        Me.cboDataBits.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDataBits.FormattingEnabled = True
        Me.cboDataBits.Location = New System.Drawing.Point(178, 105)
        Me.cboDataBits.Name = "cboDataBits"
        Me.cboDataBits.Size = New System.Drawing.Size(227, 21)
        Me.cboDataBits.TabIndex = 3
        '
        'lblDataBits
        '
        Me.lblDataBits.Location = New System.Drawing.Point(16, 106)
        Me.lblDataBits.Name = "lblDataBits"
        Me.lblDataBits.Size = New System.Drawing.Size(156, 18)
        Me.lblDataBits.TabIndex = 13
        Me.lblDataBits.Text = "Data Bits:"
        Me.lblDataBits.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboParity
        '
        Me.cboParity.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboParity.FormattingEnabled = True
        Me.cboParity.Location = New System.Drawing.Point(178, 78)
        Me.cboParity.Name = "cboParity"
        Me.cboParity.Size = New System.Drawing.Size(227, 21)
        Me.cboParity.TabIndex = 2
        '
        'lblParity
        '
        Me.lblParity.Location = New System.Drawing.Point(16, 79)
        Me.lblParity.Name = "lblParity"
        Me.lblParity.Size = New System.Drawing.Size(156, 18)
        Me.lblParity.TabIndex = 12
        Me.lblParity.Text = "Parity:"
        Me.lblParity.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboStopBits
        '
        Me.cboStopBits.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboStopBits.FormattingEnabled = True
        Me.cboStopBits.Location = New System.Drawing.Point(178, 51)
        Me.cboStopBits.Name = "cboStopBits"
        Me.cboStopBits.Size = New System.Drawing.Size(227, 21)
        Me.cboStopBits.TabIndex = 1
        '
        'lblStopBits
        '
        Me.lblStopBits.Location = New System.Drawing.Point(16, 52)
        Me.lblStopBits.Name = "lblStopBits"
        Me.lblStopBits.Size = New System.Drawing.Size(156, 18)
        Me.lblStopBits.TabIndex = 11
        Me.lblStopBits.Text = "Stop Bits:"
        Me.lblStopBits.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboBaudRate
        '
        Me.cboBaudRate.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboBaudRate.FormattingEnabled = True
        Me.cboBaudRate.Location = New System.Drawing.Point(178, 24)
        Me.cboBaudRate.Name = "cboBaudRate"
        Me.cboBaudRate.Size = New System.Drawing.Size(227, 21)
        Me.cboBaudRate.TabIndex = 0
        '
        'lblBaudRate
        '
        Me.lblBaudRate.Location = New System.Drawing.Point(16, 25)
        Me.lblBaudRate.Name = "lblBaudRate"
        Me.lblBaudRate.Size = New System.Drawing.Size(156, 18)
        Me.lblBaudRate.TabIndex = 10
        Me.lblBaudRate.Text = "Baud Rate:"
        Me.lblBaudRate.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'pbTcpCtrlPort
        '
        Me.pbTcpCtrlPort.Image = My.Resources.Resources.WarningSmall
        Me.pbTcpCtrlPort.Location = New System.Drawing.Point(386, 216)
        Me.pbTcpCtrlPort.Name = "pbTcpCtrlPort"
        Me.pbTcpCtrlPort.Size = New System.Drawing.Size(16, 16)
        Me.pbTcpCtrlPort.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pbTcpCtrlPort.TabIndex = 58
        Me.pbTcpCtrlPort.TabStop = False
        Me.pbTcpCtrlPort.Visible = False
        '
        'cboTcpCtrlPort
        '
        Me.cboTcpCtrlPort.FormattingEnabled = True
        Me.cboTcpCtrlPort.Location = New System.Drawing.Point(178, 214)
        Me.cboTcpCtrlPort.Name = "cboTcpCtrlPort"
        Me.cboTcpCtrlPort.Size = New System.Drawing.Size(204, 21)
        Me.cboTcpCtrlPort.TabIndex = 8
        Me.cboTcpCtrlPort.Visible = False
        '
        'txtTcpCtrlPort
        '
        Me.txtTcpCtrlPort.Location = New System.Drawing.Point(178, 214)
        Me.txtTcpCtrlPort.Name = "txtTcpCtrlPort"
        Me.txtTcpCtrlPort.Size = New System.Drawing.Size(227, 20)
        Me.txtTcpCtrlPort.TabIndex = 7
        '
        'txtTcpDataPort
        '
        Me.txtTcpDataPort.Location = New System.Drawing.Point(178, 240)
        Me.txtTcpDataPort.Name = "txtTcpDataPort"
        Me.txtTcpDataPort.Size = New System.Drawing.Size(227, 20)
        Me.txtTcpDataPort.TabIndex = 9
        '
        'cmdApply
        '
        Me.cmdApply.Image = My.Resources.Resources.ApplySmall
        Me.cmdApply.Location = New System.Drawing.Point(306, 4)
        Me.cmdApply.Name = "cmdApply"
        Me.cmdApply.Size = New System.Drawing.Size(78, 24)
        Me.cmdApply.TabIndex = 2
        Me.cmdApply.Text = "&Apply"
        Me.cmdApply.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdApply.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        'cmdCopy
        '
        Me.cmdCopy.Location = New System.Drawing.Point(222, 4)
        Me.cmdCopy.Name = "cmdCopy"
        Me.cmdCopy.Size = New System.Drawing.Size(78, 24)
        Me.cmdCopy.TabIndex = 1
        Me.cmdCopy.Text = "C&opy"
        '
        'cmdCancel
        '
        Me.cmdCancel.Image = My.Resources.Resources.CancelSmall
        Me.cmdCancel.Location = New System.Drawing.Point(390, 4)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(78, 24)
        Me.cmdCancel.TabIndex = 3
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdCancel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        'cmdDefaults
        '
        Me.cmdDefaults.Location = New System.Drawing.Point(5, 4)
        Me.cmdDefaults.Name = "cmdDefaults"
        Me.cmdDefaults.Size = New System.Drawing.Size(78, 24)
        Me.cmdDefaults.TabIndex = 0
        Me.cmdDefaults.Text = "&Defaults"
        '
        'TabControl1
        '
        Me.TabControl1.ItemSize = New System.Drawing.Size(45, 18)
        Me.TabControl1.Location = New System.Drawing.Point(6, 2)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(462, 332)
        Me.TabControl1.SizeMode = System.Windows.Forms.TabSizeMode.Fixed
        Me.TabControl1.TabIndex = 1
        '
        'PanelCtrls
        '
        Me.PanelCtrls.Controls.Add(Me.GroupBox1)
        Me.PanelCtrls.Controls.Add(Me.TabControl1)
        Me.PanelCtrls.Location = New System.Drawing.Point(10, 14)
        Me.PanelCtrls.Name = "PanelCtrls"
        Me.PanelCtrls.Size = New System.Drawing.Size(475, 341)
        Me.PanelCtrls.TabIndex = 0
        '
        'PanelButtons
        '
        Me.PanelButtons.Controls.Add(Me.cmdDefaults)
        Me.PanelButtons.Controls.Add(Me.cmdCancel)
        Me.PanelButtons.Controls.Add(Me.cmdApply)
        Me.PanelButtons.Controls.Add(Me.cmdCopy)
        Me.PanelButtons.Location = New System.Drawing.Point(10, 360)
        Me.PanelButtons.Name = "PanelButtons"
        Me.PanelButtons.Size = New System.Drawing.Size(475, 34)
        Me.PanelButtons.TabIndex = 1
        '
        'frmSerialProps
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(493, 398)
        Me.Controls.Add(Me.PanelCtrls)
        Me.Controls.Add(Me.PanelButtons)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "frmSerialProps"
        Me.ShowInTaskbar = False
        Me.Text = "frmSerialProps"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.pbTcpCtrlPort, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelCtrls.ResumeLayout(False)
        Me.PanelButtons.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents cmdApply As System.Windows.Forms.Button
    Friend WithEvents cmdCopy As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cboFlowControl As System.Windows.Forms.ComboBox
    Friend WithEvents lblFlowControl As System.Windows.Forms.Label
    Friend WithEvents cboDataBits As System.Windows.Forms.ComboBox
    Friend WithEvents lblDataBits As System.Windows.Forms.Label
    Friend WithEvents cboParity As System.Windows.Forms.ComboBox
    Friend WithEvents lblParity As System.Windows.Forms.Label
    Friend WithEvents cboStopBits As System.Windows.Forms.ComboBox
    Friend WithEvents lblStopBits As System.Windows.Forms.Label
    Friend WithEvents cboBaudRate As System.Windows.Forms.ComboBox
    Friend WithEvents lblBaudRate As System.Windows.Forms.Label
    Friend WithEvents txtTcpCtrlPort As System.Windows.Forms.TextBox
    Friend WithEvents lblTcpCtrlPort As System.Windows.Forms.Label
    Friend WithEvents cmdDefaults As System.Windows.Forms.Button
    Friend WithEvents txtTcpDataPort As System.Windows.Forms.TextBox
    Friend WithEvents lblTcpDataPort As System.Windows.Forms.Label
    Friend WithEvents cboConnectionTimeout As System.Windows.Forms.ComboBox
    Friend WithEvents lblConnectionTimeout As System.Windows.Forms.Label
    Friend WithEvents cboMaxConnections As System.Windows.Forms.ComboBox
    Friend WithEvents lblMaxConnections As System.Windows.Forms.Label
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents cboTcpCtrlPort As System.Windows.Forms.ComboBox
    Friend WithEvents pbTcpCtrlPort As System.Windows.Forms.PictureBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents PanelCtrls As System.Windows.Forms.Panel
    Friend WithEvents PanelButtons As System.Windows.Forms.Panel
End Class
