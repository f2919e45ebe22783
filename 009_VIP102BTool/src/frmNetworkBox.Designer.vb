Partial Class frmNetworkBox
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents lblNetMask As System.Windows.Forms.Label
    Friend WithEvents lblIPAddr As System.Windows.Forms.Label
    Friend WithEvents lblGateway As System.Windows.Forms.Label
    Friend WithEvents chkDHCP As System.Windows.Forms.CheckBox
    Friend WithEvents txtGateway As System.Windows.Forms.TextBox
    Friend WithEvents txtIPAddr As System.Windows.Forms.TextBox
    Friend WithEvents txtSysLogDIP As System.Windows.Forms.TextBox
    Friend WithEvents chkSysLogD As System.Windows.Forms.CheckBox
    Friend WithEvents lblSysLogDIP As System.Windows.Forms.Label
    Friend WithEvents PanelSyslogNorm As System.Windows.Forms.Panel
    Friend WithEvents PanelSyslogExt As System.Windows.Forms.Panel
    Friend WithEvents chkSendUnicast As System.Windows.Forms.CheckBox
    Friend WithEvents txtUnicastIP As System.Windows.Forms.TextBox
    Friend WithEvents lblUnicastIP As System.Windows.Forms.Label
    Friend WithEvents lblMulticastIP As System.Windows.Forms.Label
    Friend WithEvents txtMulticastIP As System.Windows.Forms.TextBox
    Friend WithEvents chkSendMulticast As System.Windows.Forms.CheckBox
    Friend WithEvents lblMulticastPort As System.Windows.Forms.Label
    Friend WithEvents txtMulticastPort As System.Windows.Forms.TextBox
    Friend WithEvents lblTTL As System.Windows.Forms.Label
    Friend WithEvents txtTTL As System.Windows.Forms.TextBox
    Friend WithEvents lblUnicastPort As System.Windows.Forms.Label
    Friend WithEvents cmdAdvanced As System.Windows.Forms.Button
    Friend WithEvents cmdCopy As System.Windows.Forms.Button
    Friend WithEvents txtDNS2 As System.Windows.Forms.TextBox
    Friend WithEvents lblDNS2 As System.Windows.Forms.Label
    Friend WithEvents txtDNS1 As System.Windows.Forms.TextBox
    Friend WithEvents lblDNS1 As System.Windows.Forms.Label
    Friend WithEvents chkBeacon As System.Windows.Forms.CheckBox
    Friend WithEvents txtDomainName As System.Windows.Forms.TextBox
    Friend WithEvents lblDomainName As System.Windows.Forms.Label
    Friend WithEvents txtHostName As System.Windows.Forms.TextBox
    Friend WithEvents lblHostName As System.Windows.Forms.Label
    Friend WithEvents cmdSynch As System.Windows.Forms.Button
    Friend WithEvents txtStunServer As System.Windows.Forms.TextBox
    Friend WithEvents lblStunServer As System.Windows.Forms.Label
    Friend WithEvents cmdSystem As System.Windows.Forms.Button
    Friend WithEvents cmdApply As System.Windows.Forms.Button
    Friend WithEvents pbDNSInfo As System.Windows.Forms.PictureBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents cmdSyslogHistory As System.Windows.Forms.Button
    Friend WithEvents PanelAppServer As System.Windows.Forms.Panel
    Friend WithEvents txtAppServerAddr As System.Windows.Forms.TextBox
    Friend WithEvents lblAppServerAddr As System.Windows.Forms.Label
    Friend WithEvents txtAppServerPort As System.Windows.Forms.TextBox
    Friend WithEvents lblAppServerPort As System.Windows.Forms.Label
    Friend WithEvents lblSIPExternIP As System.Windows.Forms.Label
    Friend WithEvents txtSIPExternIP As System.Windows.Forms.TextBox
    Friend WithEvents cmdFallback As System.Windows.Forms.Button
    Friend WithEvents cmdSNMP As System.Windows.Forms.Button
    Friend WithEvents chkSNMP As System.Windows.Forms.CheckBox
    Friend WithEvents cboNetMask As System.Windows.Forms.ComboBox
    Friend WithEvents cmdMQTT As System.Windows.Forms.Button
    Friend WithEvents txtSysLogDPort As System.Windows.Forms.TextBox
    Friend WithEvents lblSysLogDPort As System.Windows.Forms.Label
    Friend WithEvents cboSysLogDTransport As System.Windows.Forms.ComboBox
    Friend WithEvents lblSysLogDTransport As System.Windows.Forms.Label
    Friend WithEvents chkLLMNR As System.Windows.Forms.CheckBox
    Friend WithEvents cmdVLAN As System.Windows.Forms.Button
    Friend WithEvents PanelButtons As System.Windows.Forms.Panel
    Friend WithEvents cmdWiFi As System.Windows.Forms.Button
    Friend WithEvents cmdIGMP As System.Windows.Forms.Button
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
    Friend WithEvents chkSendTerminal As System.Windows.Forms.CheckBox

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.cmdWiFi = New System.Windows.Forms.Button()
        Me.cmdVLAN = New System.Windows.Forms.Button()
        Me.chkLLMNR = New System.Windows.Forms.CheckBox()
        Me.cmdSNMP = New System.Windows.Forms.Button()
        Me.chkSNMP = New System.Windows.Forms.CheckBox()
        Me.lblSIPExternIP = New System.Windows.Forms.Label()
        Me.txtSIPExternIP = New System.Windows.Forms.TextBox()
        Me.pbDNSInfo = New System.Windows.Forms.PictureBox()
        Me.cmdSynch = New System.Windows.Forms.Button()
        Me.txtDomainName = New System.Windows.Forms.TextBox()
        Me.lblDomainName = New System.Windows.Forms.Label()
        Me.txtHostName = New System.Windows.Forms.TextBox()
        Me.lblHostName = New System.Windows.Forms.Label()
        Me.chkBeacon = New System.Windows.Forms.CheckBox()
        Me.txtDNS2 = New System.Windows.Forms.TextBox()
        Me.lblDNS2 = New System.Windows.Forms.Label()
        Me.txtDNS1 = New System.Windows.Forms.TextBox()
        Me.lblDNS1 = New System.Windows.Forms.Label()
        Me.chkDHCP = New System.Windows.Forms.CheckBox()
        Me.txtGateway = New System.Windows.Forms.TextBox()
        Me.txtIPAddr = New System.Windows.Forms.TextBox()
        Me.lblGateway = New System.Windows.Forms.Label()
        Me.lblNetMask = New System.Windows.Forms.Label()
        Me.lblIPAddr = New System.Windows.Forms.Label()
        Me.lblStunServer = New System.Windows.Forms.Label()
        Me.txtStunServer = New System.Windows.Forms.TextBox()
        Me.cmdFallback = New System.Windows.Forms.Button()
        Me.cboNetMask = New System.Windows.Forms.ComboBox()
        Me.PanelSyslogNorm = New System.Windows.Forms.Panel()
        Me.txtSysLogDPort = New System.Windows.Forms.TextBox()
        Me.lblSysLogDPort = New System.Windows.Forms.Label()
        Me.cboSysLogDTransport = New System.Windows.Forms.ComboBox()
        Me.lblSysLogDTransport = New System.Windows.Forms.Label()
        Me.cmdSyslogHistory = New System.Windows.Forms.Button()
        Me.txtSysLogDIP = New System.Windows.Forms.TextBox()
        Me.chkSysLogD = New System.Windows.Forms.CheckBox()
        Me.lblSysLogDIP = New System.Windows.Forms.Label()
        Me.PanelAppServer = New System.Windows.Forms.Panel()
        Me.txtAppServerAddr = New System.Windows.Forms.TextBox()
        Me.lblAppServerAddr = New System.Windows.Forms.Label()
        Me.txtAppServerPort = New System.Windows.Forms.TextBox()
        Me.lblAppServerPort = New System.Windows.Forms.Label()
        Me.PanelSyslogExt = New System.Windows.Forms.Panel()
        Me.lblUnicastPort = New System.Windows.Forms.Label()
        Me.lblTTL = New System.Windows.Forms.Label()
        Me.txtTTL = New System.Windows.Forms.TextBox()
        Me.lblMulticastPort = New System.Windows.Forms.Label()
        Me.txtMulticastPort = New System.Windows.Forms.TextBox()
        Me.lblMulticastIP = New System.Windows.Forms.Label()
        Me.txtMulticastIP = New System.Windows.Forms.TextBox()
        Me.chkSendMulticast = New System.Windows.Forms.CheckBox()
        Me.lblUnicastIP = New System.Windows.Forms.Label()
        Me.txtUnicastIP = New System.Windows.Forms.TextBox()
        Me.chkSendUnicast = New System.Windows.Forms.CheckBox()
        Me.chkSendTerminal = New System.Windows.Forms.CheckBox()
        Me.cmdAdvanced = New System.Windows.Forms.Button()
        Me.cmdCopy = New System.Windows.Forms.Button()
        Me.cmdSystem = New System.Windows.Forms.Button()
        Me.cmdApply = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdMQTT = New System.Windows.Forms.Button()
        Me.PanelButtons = New System.Windows.Forms.Panel()
        Me.cmdIGMP = New System.Windows.Forms.Button()
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.GroupBox1.SuspendLayout()
        CType(Me.pbDNSInfo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelSyslogNorm.SuspendLayout()
        Me.PanelAppServer.SuspendLayout()
        Me.PanelSyslogExt.SuspendLayout()
        Me.PanelButtons.SuspendLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdCancel
        '
        Me.cmdCancel.Image = My.Resources.CancelSmall
        Me.cmdCancel.Location = New System.Drawing.Point(472, 7)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(78, 24)
        Me.cmdCancel.TabIndex = 6
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdCancel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.cmdWiFi)
        Me.GroupBox1.Controls.Add(Me.cmdVLAN)
        Me.GroupBox1.Controls.Add(Me.chkLLMNR)
        Me.GroupBox1.Controls.Add(Me.cmdSNMP)
        Me.GroupBox1.Controls.Add(Me.chkSNMP)
        Me.GroupBox1.Controls.Add(Me.lblSIPExternIP)
        Me.GroupBox1.Controls.Add(Me.txtSIPExternIP)
        Me.GroupBox1.Controls.Add(Me.pbDNSInfo)
        Me.GroupBox1.Controls.Add(Me.cmdSynch)
        Me.GroupBox1.Controls.Add(Me.txtDomainName)
        Me.GroupBox1.Controls.Add(Me.lblDomainName)
        Me.GroupBox1.Controls.Add(Me.txtHostName)
        Me.GroupBox1.Controls.Add(Me.lblHostName)
        Me.GroupBox1.Controls.Add(Me.chkBeacon)
        Me.GroupBox1.Controls.Add(Me.txtDNS2)
        Me.GroupBox1.Controls.Add(Me.lblDNS2)
        Me.GroupBox1.Controls.Add(Me.txtDNS1)
        Me.GroupBox1.Controls.Add(Me.lblDNS1)
        Me.GroupBox1.Controls.Add(Me.chkDHCP)
        Me.GroupBox1.Controls.Add(Me.txtGateway)
        Me.GroupBox1.Controls.Add(Me.txtIPAddr)
        Me.GroupBox1.Controls.Add(Me.lblGateway)
        Me.GroupBox1.Controls.Add(Me.lblNetMask)
        Me.GroupBox1.Controls.Add(Me.lblIPAddr)
        Me.GroupBox1.Controls.Add(Me.lblStunServer)
        Me.GroupBox1.Controls.Add(Me.txtStunServer)
        Me.GroupBox1.Controls.Add(Me.cmdFallback)
        Me.GroupBox1.Controls.Add(Me.cboNetMask)
        Me.GroupBox1.Controls.Add(Me.PanelSyslogNorm)
        Me.GroupBox1.Controls.Add(Me.PanelAppServer)
        Me.GroupBox1.Controls.Add(Me.PanelSyslogExt)
        Me.GroupBox1.Location = New System.Drawing.Point(16, 16)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(542, 544)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        '
        'cmdWiFi
        '
        Me.cmdWiFi.Location = New System.Drawing.Point(427, 74)
        Me.cmdWiFi.Name = "cmdWiFi"
        Me.cmdWiFi.Size = New System.Drawing.Size(101, 23)
        Me.cmdWiFi.TabIndex = 5
        Me.cmdWiFi.Text = "&Wi-Fi"
        Me.cmdWiFi.Visible = False
        '
        'cmdVLAN
        '
        Me.cmdVLAN.Location = New System.Drawing.Point(320, 74)
        Me.cmdVLAN.Name = "cmdVLAN"
        Me.cmdVLAN.Size = New System.Drawing.Size(101, 23)
        Me.cmdVLAN.TabIndex = 4
        Me.cmdVLAN.Text = "&VLAN"
        Me.cmdVLAN.Visible = False
        '
        'chkLLMNR
        '
        Me.chkLLMNR.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkLLMNR.Location = New System.Drawing.Point(448, 273)
        Me.chkLLMNR.Name = "chkLLMNR"
        Me.chkLLMNR.Size = New System.Drawing.Size(80, 20)
        Me.chkLLMNR.TabIndex = 15
        Me.chkLLMNR.Text = "LLMNR:"
        Me.ToolTip1.SetToolTip(Me.chkLLMNR, "Link-Local Multicast Name Resolution")
        Me.chkLLMNR.Visible = False
        '
        'cmdSNMP
        '
        Me.cmdSNMP.Location = New System.Drawing.Point(427, 298)
        Me.cmdSNMP.Name = "cmdSNMP"
        Me.cmdSNMP.Size = New System.Drawing.Size(101, 23)
        Me.cmdSNMP.TabIndex = 17
        Me.cmdSNMP.Text = "SNMP Options"
        Me.cmdSNMP.Visible = False
        '
        'chkSNMP
        '
        Me.chkSNMP.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkSNMP.Location = New System.Drawing.Point(16, 299)
        Me.chkSNMP.Name = "chkSNMP"
        Me.chkSNMP.Size = New System.Drawing.Size(192, 20)
        Me.chkSNMP.TabIndex = 16
        Me.chkSNMP.Text = "SNMP Enabled:"
        Me.chkSNMP.Visible = False
        '
        'lblSIPExternIP
        '
        Me.lblSIPExternIP.Location = New System.Drawing.Point(16, 225)
        Me.lblSIPExternIP.Name = "lblSIPExternIP"
        Me.lblSIPExternIP.Size = New System.Drawing.Size(168, 16)
        Me.lblSIPExternIP.TabIndex = 28
        Me.lblSIPExternIP.Text = "SIP SDP NAT:"
        Me.lblSIPExternIP.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblSIPExternIP.Visible = False
        '
        'txtSIPExternIP
        '
        Me.txtSIPExternIP.Location = New System.Drawing.Point(192, 223)
        Me.txtSIPExternIP.MaxLength = 255
        Me.txtSIPExternIP.Name = "txtSIPExternIP"
        Me.txtSIPExternIP.Size = New System.Drawing.Size(336, 20)
        Me.txtSIPExternIP.TabIndex = 12
        Me.txtSIPExternIP.Visible = False
        '
        'pbDNSInfo
        '
        Me.pbDNSInfo.Image = My.Resources.WarningSmall
        Me.pbDNSInfo.Location = New System.Drawing.Point(512, 189)
        Me.pbDNSInfo.Name = "pbDNSInfo"
        Me.pbDNSInfo.Size = New System.Drawing.Size(16, 16)
        Me.pbDNSInfo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pbDNSInfo.TabIndex = 57
        Me.pbDNSInfo.TabStop = False
        Me.pbDNSInfo.Visible = False
        '
        'cmdSynch
        '
        Me.cmdSynch.Location = New System.Drawing.Point(427, 101)
        Me.cmdSynch.Name = "cmdSynch"
        Me.cmdSynch.Size = New System.Drawing.Size(101, 23)
        Me.cmdSynch.TabIndex = 7
        Me.cmdSynch.Text = "&Synch"
        Me.cmdSynch.Visible = False
        '
        'txtDomainName
        '
        Me.txtDomainName.Location = New System.Drawing.Point(192, 47)
        Me.txtDomainName.MaxLength = 253
        Me.txtDomainName.Name = "txtDomainName"
        Me.txtDomainName.Size = New System.Drawing.Size(336, 20)
        Me.txtDomainName.TabIndex = 1
        '
        'lblDomainName
        '
        Me.lblDomainName.Location = New System.Drawing.Point(16, 49)
        Me.lblDomainName.Name = "lblDomainName"
        Me.lblDomainName.Size = New System.Drawing.Size(168, 16)
        Me.lblDomainName.TabIndex = 22
        Me.lblDomainName.Text = "Domain Name:"
        Me.lblDomainName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtHostName
        '
        Me.txtHostName.Location = New System.Drawing.Point(192, 23)
        Me.txtHostName.MaxLength = 63
        Me.txtHostName.Name = "txtHostName"
        Me.txtHostName.Size = New System.Drawing.Size(336, 20)
        Me.txtHostName.TabIndex = 0
        '
        'lblHostName
        '
        Me.lblHostName.Location = New System.Drawing.Point(16, 25)
        Me.lblHostName.Name = "lblHostName"
        Me.lblHostName.Size = New System.Drawing.Size(168, 16)
        Me.lblHostName.TabIndex = 21
        Me.lblHostName.Text = "Host Name:"
        Me.lblHostName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkBeacon
        '
        Me.chkBeacon.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkBeacon.Location = New System.Drawing.Point(16, 273)
        Me.chkBeacon.Name = "chkBeacon"
        Me.chkBeacon.Size = New System.Drawing.Size(192, 20)
        Me.chkBeacon.TabIndex = 14
        Me.chkBeacon.Text = "Continuous Beacon:"
        '
        'txtDNS2
        '
        Me.txtDNS2.Location = New System.Drawing.Point(192, 199)
        Me.txtDNS2.MaxLength = 15
        Me.txtDNS2.Name = "txtDNS2"
        Me.txtDNS2.Size = New System.Drawing.Size(336, 20)
        Me.txtDNS2.TabIndex = 11
        '
        'lblDNS2
        '
        Me.lblDNS2.Location = New System.Drawing.Point(16, 201)
        Me.lblDNS2.Name = "lblDNS2"
        Me.lblDNS2.Size = New System.Drawing.Size(148, 16)
        Me.lblDNS2.TabIndex = 27
        Me.lblDNS2.Text = "Alternate DNS Server:"
        Me.lblDNS2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtDNS1
        '
        Me.txtDNS1.Location = New System.Drawing.Point(192, 175)
        Me.txtDNS1.MaxLength = 15
        Me.txtDNS1.Name = "txtDNS1"
        Me.txtDNS1.Size = New System.Drawing.Size(336, 20)
        Me.txtDNS1.TabIndex = 10
        '
        'lblDNS1
        '
        Me.lblDNS1.Location = New System.Drawing.Point(16, 177)
        Me.lblDNS1.Name = "lblDNS1"
        Me.lblDNS1.Size = New System.Drawing.Size(148, 16)
        Me.lblDNS1.TabIndex = 26
        Me.lblDNS1.Text = "Preferred DNS Server:"
        Me.lblDNS1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkDHCP
        '
        Me.chkDHCP.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkDHCP.Location = New System.Drawing.Point(16, 77)
        Me.chkDHCP.Name = "chkDHCP"
        Me.chkDHCP.Size = New System.Drawing.Size(192, 20)
        Me.chkDHCP.TabIndex = 2
        Me.chkDHCP.Text = "Use DHCP:"
        '
        'txtGateway
        '
        Me.txtGateway.Location = New System.Drawing.Point(192, 151)
        Me.txtGateway.MaxLength = 15
        Me.txtGateway.Name = "txtGateway"
        Me.txtGateway.Size = New System.Drawing.Size(336, 20)
        Me.txtGateway.TabIndex = 9
        '
        'txtIPAddr
        '
        Me.txtIPAddr.Location = New System.Drawing.Point(192, 102)
        Me.txtIPAddr.MaxLength = 15
        Me.txtIPAddr.Name = "txtIPAddr"
        Me.txtIPAddr.Size = New System.Drawing.Size(229, 20)
        Me.txtIPAddr.TabIndex = 6
        '
        'lblGateway
        '
        Me.lblGateway.Location = New System.Drawing.Point(16, 153)
        Me.lblGateway.Name = "lblGateway"
        Me.lblGateway.Size = New System.Drawing.Size(168, 16)
        Me.lblGateway.TabIndex = 25
        Me.lblGateway.Text = "Gateway IP Address:"
        Me.lblGateway.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblNetMask
        '
        Me.lblNetMask.Location = New System.Drawing.Point(16, 129)
        Me.lblNetMask.Name = "lblNetMask"
        Me.lblNetMask.Size = New System.Drawing.Size(168, 16)
        Me.lblNetMask.TabIndex = 24
        Me.lblNetMask.Text = "Subnet Mask:"
        Me.lblNetMask.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblIPAddr
        '
        Me.lblIPAddr.Location = New System.Drawing.Point(16, 104)
        Me.lblIPAddr.Name = "lblIPAddr"
        Me.lblIPAddr.Size = New System.Drawing.Size(168, 16)
        Me.lblIPAddr.TabIndex = 23
        Me.lblIPAddr.Text = "IP Address:"
        Me.lblIPAddr.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblStunServer
        '
        Me.lblStunServer.Location = New System.Drawing.Point(16, 249)
        Me.lblStunServer.Name = "lblStunServer"
        Me.lblStunServer.Size = New System.Drawing.Size(168, 16)
        Me.lblStunServer.TabIndex = 29
        Me.lblStunServer.Text = "Stun Server:"
        Me.lblStunServer.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblStunServer.Visible = False
        '
        'txtStunServer
        '
        Me.txtStunServer.Location = New System.Drawing.Point(192, 247)
        Me.txtStunServer.MaxLength = 255
        Me.txtStunServer.Name = "txtStunServer"
        Me.txtStunServer.Size = New System.Drawing.Size(336, 20)
        Me.txtStunServer.TabIndex = 13
        Me.txtStunServer.Visible = False
        '
        'cmdFallback
        '
        Me.cmdFallback.Location = New System.Drawing.Point(213, 74)
        Me.cmdFallback.Name = "cmdFallback"
        Me.cmdFallback.Size = New System.Drawing.Size(101, 23)
        Me.cmdFallback.TabIndex = 3
        Me.cmdFallback.Text = "&Fallback"
        Me.cmdFallback.Visible = False
        '
        'cboNetMask
        '
        Me.cboNetMask.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboNetMask.Location = New System.Drawing.Point(192, 127)
        Me.cboNetMask.Name = "cboNetMask"
        Me.cboNetMask.Size = New System.Drawing.Size(336, 21)
        Me.cboNetMask.TabIndex = 8
        '
        'PanelSyslogNorm
        '
        Me.PanelSyslogNorm.Controls.Add(Me.txtSysLogDPort)
        Me.PanelSyslogNorm.Controls.Add(Me.lblSysLogDPort)
        Me.PanelSyslogNorm.Controls.Add(Me.cboSysLogDTransport)
        Me.PanelSyslogNorm.Controls.Add(Me.lblSysLogDTransport)
        Me.PanelSyslogNorm.Controls.Add(Me.cmdSyslogHistory)
        Me.PanelSyslogNorm.Controls.Add(Me.txtSysLogDIP)
        Me.PanelSyslogNorm.Controls.Add(Me.chkSysLogD)
        Me.PanelSyslogNorm.Controls.Add(Me.lblSysLogDIP)
        Me.PanelSyslogNorm.Location = New System.Drawing.Point(8, 322)
        Me.PanelSyslogNorm.Name = "PanelSyslogNorm"
        Me.PanelSyslogNorm.Size = New System.Drawing.Size(528, 72)
        Me.PanelSyslogNorm.TabIndex = 18
        Me.PanelSyslogNorm.Visible = False
        '
        'txtSysLogDPort
        '
        Me.txtSysLogDPort.Location = New System.Drawing.Point(453, 36)
        Me.txtSysLogDPort.MaxLength = 5
        Me.txtSysLogDPort.Name = "txtSysLogDPort"
        Me.txtSysLogDPort.Size = New System.Drawing.Size(67, 20)
        Me.txtSysLogDPort.TabIndex = 3
        '
        'lblSysLogDPort
        '
        Me.lblSysLogDPort.Location = New System.Drawing.Point(399, 38)
        Me.lblSysLogDPort.Name = "lblSysLogDPort"
        Me.lblSysLogDPort.Size = New System.Drawing.Size(48, 16)
        Me.lblSysLogDPort.TabIndex = 7
        Me.lblSysLogDPort.Text = "Port:"
        Me.lblSysLogDPort.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cboSysLogDTransport
        '
        Me.cboSysLogDTransport.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSysLogDTransport.Location = New System.Drawing.Point(453, 6)
        Me.cboSysLogDTransport.Name = "cboSysLogDTransport"
        Me.cboSysLogDTransport.Size = New System.Drawing.Size(66, 21)
        Me.cboSysLogDTransport.TabIndex = 1
        '
        'lblSysLogDTransport
        '
        Me.lblSysLogDTransport.Location = New System.Drawing.Point(354, 8)
        Me.lblSysLogDTransport.Name = "lblSysLogDTransport"
        Me.lblSysLogDTransport.Size = New System.Drawing.Size(93, 16)
        Me.lblSysLogDTransport.TabIndex = 5
        Me.lblSysLogDTransport.Text = "Transport:"
        Me.lblSysLogDTransport.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cmdSyslogHistory
        '
        Me.cmdSyslogHistory.Image = My.Resources.SMDR_Small
        Me.cmdSyslogHistory.Location = New System.Drawing.Point(217, 2)
        Me.cmdSyslogHistory.Name = "cmdSyslogHistory"
        Me.cmdSyslogHistory.Size = New System.Drawing.Size(28, 28)
        Me.cmdSyslogHistory.TabIndex = 4
        Me.ToolTip1.SetToolTip(Me.cmdSyslogHistory, "Syslog History")
        '
        'txtSysLogDIP
        '
        Me.txtSysLogDIP.Location = New System.Drawing.Point(184, 36)
        Me.txtSysLogDIP.MaxLength = 255
        Me.txtSysLogDIP.Name = "txtSysLogDIP"
        Me.txtSysLogDIP.Size = New System.Drawing.Size(202, 20)
        Me.txtSysLogDIP.TabIndex = 2
        '
        'chkSysLogD
        '
        Me.chkSysLogD.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkSysLogD.Location = New System.Drawing.Point(8, 6)
        Me.chkSysLogD.Name = "chkSysLogD"
        Me.chkSysLogD.Size = New System.Drawing.Size(192, 20)
        Me.chkSysLogD.TabIndex = 0
        Me.chkSysLogD.Text = "Use Syslog Daemon:"
        '
        'lblSysLogDIP
        '
        Me.lblSysLogDIP.Location = New System.Drawing.Point(8, 38)
        Me.lblSysLogDIP.Name = "lblSysLogDIP"
        Me.lblSysLogDIP.Size = New System.Drawing.Size(168, 16)
        Me.lblSysLogDIP.TabIndex = 6
        Me.lblSysLogDIP.Text = "Syslog Daemon:"
        Me.lblSysLogDIP.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PanelAppServer
        '
        Me.PanelAppServer.Controls.Add(Me.txtAppServerAddr)
        Me.PanelAppServer.Controls.Add(Me.lblAppServerAddr)
        Me.PanelAppServer.Controls.Add(Me.txtAppServerPort)
        Me.PanelAppServer.Controls.Add(Me.lblAppServerPort)
        Me.PanelAppServer.Location = New System.Drawing.Point(8, 396)
        Me.PanelAppServer.Name = "PanelAppServer"
        Me.PanelAppServer.Size = New System.Drawing.Size(528, 72)
        Me.PanelAppServer.TabIndex = 19
        Me.PanelAppServer.Visible = False
        '
        'txtAppServerAddr
        '
        Me.txtAppServerAddr.Location = New System.Drawing.Point(184, 10)
        Me.txtAppServerAddr.Name = "txtAppServerAddr"
        Me.txtAppServerAddr.Size = New System.Drawing.Size(336, 20)
        Me.txtAppServerAddr.TabIndex = 0
        '
        'lblAppServerAddr
        '
        Me.lblAppServerAddr.Location = New System.Drawing.Point(8, 12)
        Me.lblAppServerAddr.Name = "lblAppServerAddr"
        Me.lblAppServerAddr.Size = New System.Drawing.Size(168, 16)
        Me.lblAppServerAddr.TabIndex = 2
        Me.lblAppServerAddr.Text = "CC Server Address:"
        Me.lblAppServerAddr.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtAppServerPort
        '
        Me.txtAppServerPort.Location = New System.Drawing.Point(184, 36)
        Me.txtAppServerPort.Name = "txtAppServerPort"
        Me.txtAppServerPort.Size = New System.Drawing.Size(336, 20)
        Me.txtAppServerPort.TabIndex = 1
        '
        'lblAppServerPort
        '
        Me.lblAppServerPort.Location = New System.Drawing.Point(8, 38)
        Me.lblAppServerPort.Name = "lblAppServerPort"
        Me.lblAppServerPort.Size = New System.Drawing.Size(168, 16)
        Me.lblAppServerPort.TabIndex = 3
        Me.lblAppServerPort.Text = "CC  Server Port:"
        Me.lblAppServerPort.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PanelSyslogExt
        '
        Me.PanelSyslogExt.Controls.Add(Me.lblUnicastPort)
        Me.PanelSyslogExt.Controls.Add(Me.lblTTL)
        Me.PanelSyslogExt.Controls.Add(Me.txtTTL)
        Me.PanelSyslogExt.Controls.Add(Me.lblMulticastPort)
        Me.PanelSyslogExt.Controls.Add(Me.txtMulticastPort)
        Me.PanelSyslogExt.Controls.Add(Me.lblMulticastIP)
        Me.PanelSyslogExt.Controls.Add(Me.txtMulticastIP)
        Me.PanelSyslogExt.Controls.Add(Me.chkSendMulticast)
        Me.PanelSyslogExt.Controls.Add(Me.lblUnicastIP)
        Me.PanelSyslogExt.Controls.Add(Me.txtUnicastIP)
        Me.PanelSyslogExt.Controls.Add(Me.chkSendUnicast)
        Me.PanelSyslogExt.Controls.Add(Me.chkSendTerminal)
        Me.PanelSyslogExt.Location = New System.Drawing.Point(8, 322)
        Me.PanelSyslogExt.Name = "PanelSyslogExt"
        Me.PanelSyslogExt.Size = New System.Drawing.Size(528, 215)
        Me.PanelSyslogExt.TabIndex = 20
        Me.PanelSyslogExt.Visible = False
        '
        'lblUnicastPort
        '
        Me.lblUnicastPort.Location = New System.Drawing.Point(216, 35)
        Me.lblUnicastPort.Name = "lblUnicastPort"
        Me.lblUnicastPort.Size = New System.Drawing.Size(112, 16)
        Me.lblUnicastPort.TabIndex = 7
        Me.lblUnicastPort.Text = "(Port 514)"
        Me.lblUnicastPort.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblTTL
        '
        Me.lblTTL.Location = New System.Drawing.Point(8, 189)
        Me.lblTTL.Name = "lblTTL"
        Me.lblTTL.Size = New System.Drawing.Size(136, 16)
        Me.lblTTL.TabIndex = 11
        Me.lblTTL.Text = "Time To Live (1-255):"
        Me.lblTTL.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtTTL
        '
        Me.txtTTL.Location = New System.Drawing.Point(184, 189)
        Me.txtTTL.MaxLength = 3
        Me.txtTTL.Name = "txtTTL"
        Me.txtTTL.Size = New System.Drawing.Size(336, 20)
        Me.txtTTL.TabIndex = 6
        '
        'lblMulticastPort
        '
        Me.lblMulticastPort.Location = New System.Drawing.Point(32, 149)
        Me.lblMulticastPort.Name = "lblMulticastPort"
        Me.lblMulticastPort.Size = New System.Drawing.Size(136, 16)
        Me.lblMulticastPort.TabIndex = 10
        Me.lblMulticastPort.Text = "Multicast Port:"
        Me.lblMulticastPort.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtMulticastPort
        '
        Me.txtMulticastPort.Location = New System.Drawing.Point(184, 149)
        Me.txtMulticastPort.MaxLength = 5
        Me.txtMulticastPort.Name = "txtMulticastPort"
        Me.txtMulticastPort.Size = New System.Drawing.Size(336, 20)
        Me.txtMulticastPort.TabIndex = 5
        '
        'lblMulticastIP
        '
        Me.lblMulticastIP.Location = New System.Drawing.Point(32, 125)
        Me.lblMulticastIP.Name = "lblMulticastIP"
        Me.lblMulticastIP.Size = New System.Drawing.Size(136, 16)
        Me.lblMulticastIP.TabIndex = 9
        Me.lblMulticastIP.Text = "Multicast Address:"
        Me.lblMulticastIP.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtMulticastIP
        '
        Me.txtMulticastIP.Location = New System.Drawing.Point(184, 125)
        Me.txtMulticastIP.MaxLength = 15
        Me.txtMulticastIP.Name = "txtMulticastIP"
        Me.txtMulticastIP.Size = New System.Drawing.Size(336, 20)
        Me.txtMulticastIP.TabIndex = 4
        '
        'chkSendMulticast
        '
        Me.chkSendMulticast.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkSendMulticast.Location = New System.Drawing.Point(8, 98)
        Me.chkSendMulticast.Name = "chkSendMulticast"
        Me.chkSendMulticast.Size = New System.Drawing.Size(192, 21)
        Me.chkSendMulticast.TabIndex = 3
        Me.chkSendMulticast.Text = "Send Syslog via Multicast:"
        '
        'lblUnicastIP
        '
        Me.lblUnicastIP.Location = New System.Drawing.Point(32, 63)
        Me.lblUnicastIP.Name = "lblUnicastIP"
        Me.lblUnicastIP.Size = New System.Drawing.Size(136, 16)
        Me.lblUnicastIP.TabIndex = 8
        Me.lblUnicastIP.Text = "Unicast IP Address:"
        Me.lblUnicastIP.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtUnicastIP
        '
        Me.txtUnicastIP.Location = New System.Drawing.Point(184, 61)
        Me.txtUnicastIP.MaxLength = 15
        Me.txtUnicastIP.Name = "txtUnicastIP"
        Me.txtUnicastIP.Size = New System.Drawing.Size(336, 20)
        Me.txtUnicastIP.TabIndex = 2
        '
        'chkSendUnicast
        '
        Me.chkSendUnicast.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkSendUnicast.Location = New System.Drawing.Point(8, 33)
        Me.chkSendUnicast.Name = "chkSendUnicast"
        Me.chkSendUnicast.Size = New System.Drawing.Size(192, 20)
        Me.chkSendUnicast.TabIndex = 1
        Me.chkSendUnicast.Text = "Send Syslog via Unicast:"
        '
        'chkSendTerminal
        '
        Me.chkSendTerminal.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkSendTerminal.Location = New System.Drawing.Point(8, 6)
        Me.chkSendTerminal.Name = "chkSendTerminal"
        Me.chkSendTerminal.Size = New System.Drawing.Size(192, 20)
        Me.chkSendTerminal.TabIndex = 0
        Me.chkSendTerminal.Text = "Send Syslog to Terminal:"
        '
        'cmdAdvanced
        '
        Me.cmdAdvanced.Location = New System.Drawing.Point(108, 7)
        Me.cmdAdvanced.Name = "cmdAdvanced"
        Me.cmdAdvanced.Size = New System.Drawing.Size(76, 24)
        Me.cmdAdvanced.TabIndex = 1
        Me.cmdAdvanced.Text = "A&dvanced"
        Me.cmdAdvanced.Visible = False
        '
        'cmdCopy
        '
        Me.cmdCopy.Location = New System.Drawing.Point(322, 7)
        Me.cmdCopy.Name = "cmdCopy"
        Me.cmdCopy.Size = New System.Drawing.Size(60, 24)
        Me.cmdCopy.TabIndex = 4
        Me.cmdCopy.Text = "C&opy"
        '
        'cmdSystem
        '
        Me.cmdSystem.Location = New System.Drawing.Point(8, 7)
        Me.cmdSystem.Name = "cmdSystem"
        Me.cmdSystem.Size = New System.Drawing.Size(94, 24)
        Me.cmdSystem.TabIndex = 0
        Me.cmdSystem.Text = "&Local Network"
        '
        'cmdApply
        '
        Me.cmdApply.Image = My.Resources.ApplySmall
        Me.cmdApply.Location = New System.Drawing.Point(388, 7)
        Me.cmdApply.Name = "cmdApply"
        Me.cmdApply.Size = New System.Drawing.Size(78, 24)
        Me.cmdApply.TabIndex = 5
        Me.cmdApply.Text = "&Apply"
        Me.cmdApply.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdApply.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        'cmdMQTT
        '
        Me.cmdMQTT.Location = New System.Drawing.Point(256, 7)
        Me.cmdMQTT.Name = "cmdMQTT"
        Me.cmdMQTT.Size = New System.Drawing.Size(60, 24)
        Me.cmdMQTT.TabIndex = 3
        Me.cmdMQTT.Text = "&MQTT"
        Me.cmdMQTT.Visible = False
        '
        'PanelButtons
        '
        Me.PanelButtons.Controls.Add(Me.cmdIGMP)
        Me.PanelButtons.Controls.Add(Me.cmdApply)
        Me.PanelButtons.Controls.Add(Me.cmdCancel)
        Me.PanelButtons.Controls.Add(Me.cmdSystem)
        Me.PanelButtons.Controls.Add(Me.cmdMQTT)
        Me.PanelButtons.Controls.Add(Me.cmdCopy)
        Me.PanelButtons.Controls.Add(Me.cmdAdvanced)
        Me.PanelButtons.Location = New System.Drawing.Point(8, 567)
        Me.PanelButtons.Name = "PanelButtons"
        Me.PanelButtons.Size = New System.Drawing.Size(558, 38)
        Me.PanelButtons.TabIndex = 1
        '
        'cmdIGMP
        '
        Me.cmdIGMP.Location = New System.Drawing.Point(190, 7)
        Me.cmdIGMP.Name = "cmdIGMP"
        Me.cmdIGMP.Size = New System.Drawing.Size(60, 24)
        Me.cmdIGMP.TabIndex = 2
        Me.cmdIGMP.Text = "&IGMP"
        Me.cmdIGMP.Visible = False
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.BlinkStyle = System.Windows.Forms.ErrorBlinkStyle.NeverBlink
        Me.ErrorProvider1.ContainerControl = Me
        '
        'frmNetworkBox
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(573, 609)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.PanelButtons)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "frmNetworkBox"
        Me.ShowInTaskbar = False
        Me.Text = "frmNetworkBox"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.pbDNSInfo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelSyslogNorm.ResumeLayout(False)
        Me.PanelSyslogNorm.PerformLayout()
        Me.PanelAppServer.ResumeLayout(False)
        Me.PanelAppServer.PerformLayout()
        Me.PanelSyslogExt.ResumeLayout(False)
        Me.PanelSyslogExt.PerformLayout()
        Me.PanelButtons.ResumeLayout(False)
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class
