' Edits the network configuration of one device, keyed by the MacNum string. It covers addressing
' and DHCP, mask, gateway, DNS, host and domain names, syslog, SNMP, LLMNR, SIP SDP NAT, STUN and
' an application server. LoadData reads the device's records and uses its DEVINFO entry, feature
' set and version to decide which controls show and where buttons sit, with m_IgnoreClicks raised
' so these fills do not count as edits. User edits go through SetChangedState, which enables Apply
' and Cancel. Apply, Synch and every sub-dialog button first run ApplyChanges; it calls SaveData,
' which validates through VerifyData and then writes its changes inside one database transaction.
Imports System.Net
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums
Imports Nortavio.Common

''' <summary>
''' MacNum must be assigned before the form loads, because the Load handler calls LoadData and every
''' database lookup in this class is keyed by m_MacNum. If it is unset, the box lookup fails and the
''' settings group and button panel are hidden.
''' </summary>
Friend Class frmNetworkBox
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Gap in pixels between a field and its error or warning icon. It is passed unscaled to
    ''' ErrorProvider1 and subtracted unscaled in SetSyslogError, but the DNS width calculation
    ''' scales it through m_Scaler first.
    ''' </summary>
    Private Const ERROR_PADDING As Integer = 5

    ''' <summary>
    ''' Device key handed to every dbAccess call and to every sub-dialog opened from this form.
    ''' Nothing here validates it; LoadData simply fails to find the box when it does not match a
    ''' record.
    ''' </summary>
    Private m_MacNum As String
    ''' <summary>
    ''' Index into DEVINFO. The Load handler starts it at 0, and LoadData sets it to -1 until the
    ''' box record is read. SetSyslogError does nothing while it is negative, so a failed box read
    ''' leaves no stale syslog error shown.
    ''' </summary>
    Private m_DevType As Integer
    ''' <summary>
    ''' The device's current address from its Boxes record, kept only when IsDefinedAddress accepts
    ''' it and otherwise left empty. SetSyslogError compares the syslog target against it when the
    ''' address comes from DHCP or the network is fixed.
    ''' </summary>
    Private m_ActiveIP As String
    ''' <summary>
    ''' Version and feature set are the two inputs to every HasFeature check. m_FeatSet stays
    ''' Nothing until Features_GetDeviceSet fills it in LoadData, and SaveData passes both on to
    ''' StaticCache_ModifyForNetwork.
    ''' </summary>
    Private m_VersObj As Version
    Private m_FeatSet As FeatureSet

    ''' <summary>
    ''' DHCP state as stored in the database, as opposed to the checkbox. SaveData compares it with
    ''' the newly saved value to decide whether the main display needs a full refresh. VerifyData
    ''' uses it to skip the failover warning when the device is already on DHCP, and to trigger the
    ''' VLAN warning when leaving DHCP.
    ''' </summary>
    Private m_CurrDHCP As Boolean
    Private m_IgnoresDNS As Boolean
    Private m_IgnoresHost As Boolean
    Private m_HasServerAddress As Boolean
    Private m_AllowSNMP As Boolean
    Private m_AllowWiFi As Boolean
    Private m_AllowVLAN As Boolean
    Private m_AllowLLMNR As Boolean
    Private m_AllowFallback As Boolean
    ''' <summary>
    ''' True when DEVINFO does not mark the network as fixed. AllowDNS and AllowHost depend on it,
    ''' VLAN and WiFi are only looked up when it is set, and most address-related steps in SaveData
    ''' run only when it is set.
    ''' </summary>
    Private m_AllowNetChange As Boolean
    Private m_AllowSyslogTcp As Boolean
    ''' <summary>
    ''' Address style from DEVINFO for this version. ShortHost shortens the host and domain length
    ''' limits, and IpOnly makes ServerIPOnly true so the server fields reject host names.
    ''' </summary>
    Private m_AddrStyle As AddrStyles = 0

    ''' <summary>
    ''' Design-time button positions and field widths, captured once in the Load handler before
    ''' LoadData moves or resizes anything. Each LoadData call therefore lays controls out from the
    ''' original geometry instead of from the previous layout.
    ''' </summary>
    Private m_Button1Left As Integer
    Private m_Button2Left As Integer
    Private m_Button3Left As Integer
    Private m_NormFieldWidth As Integer
    Private m_ShortDNSWidth As Integer
    Private m_ShortSyslogWidth As Integer
    ''' <summary>
    ''' Mirrors the Apply button state. When it is false, SaveData returns success without
    ''' validating or writing anything, so opening a sub-dialog with no pending edits costs no
    ''' database work.
    ''' </summary>
    Private m_InfoChanged As Boolean
    ''' <summary>
    ''' While true, change handlers still update enabled states but do not mark the form as changed
    ''' or refresh the error indicators. It is raised around InitializeComponent, the Load handler
    ''' and LoadData, each of which lowers it again when finished.
    ''' </summary>
    Private m_IgnoreClicks As Boolean

    ''' <summary>
    ''' Tracks the current DPI scale factor; UseLargeImages picks image sets and padding, and
    ''' ScaleWidthByCurrent converts design pixel gaps to scaled ones.
    ''' </summary>
    Private m_Scaler As New GuiScaler

    Public Sub New()
        ' Designer code sets Checked and Text properties, which raise the CheckedChanged and
        ' TextChanged handlers. The flag keeps those handlers from calling SetChangedState, which
        ' reaches into the main form, while the form is still being built.
        m_IgnoreClicks = True
        Me.InitializeComponent()
        m_IgnoreClicks = False
    End Sub

    ''' <summary>
    ''' Runs whenever the form is scaled, including during construction. After the base scaling, the
    ''' scaler takes the new factor so that later width calculations and the choice of large or
    ''' small images reflect it. Exceptions are only traced, so a scaling problem never stops the
    ''' form from appearing.
    ''' </summary>
    Protected Overrides Sub ScaleControl(factor As SizeF, specified As BoundsSpecified)
        Try
            MyBase.ScaleControl(factor, specified)
            m_Scaler.AdjustCurrentFactor(factor)
            ' Images are chosen after AdjustCurrentFactor so UseLargeImages already reflects the
            ' factor just applied.
            SetupButtonImages()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Resets all capability fields, captures layout baselines, fills fixed list contents and
    ''' tooltips, syncs dependent control states, and finally loads the device data. The whole
    ''' sequence runs with m_IgnoreClicks raised.
    ''' </summary>
    Private Sub frmNetworkBox_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            m_IgnoreClicks = True

            ' Starts with Apply and Cancel disabled and the main form's pending flag cleared;
            ' LoadData clears them again at its end.
            SetChangedState(False)

            m_DevType = 0
            m_CurrDHCP = False
            m_IgnoresDNS = False
            m_IgnoresHost = False
            m_HasServerAddress = False
            m_AllowSNMP = False
            m_AllowWiFi = False
            m_AllowVLAN = False
            m_AllowLLMNR = False
            m_AllowFallback = False
            m_AllowNetChange = False
            m_AllowSyslogTcp = False
            m_FeatSet = Nothing
            m_AddrStyle = 0
            ' Fields are given neutral defaults here so the handlers called below see a consistent
            ' state even before LoadData has read the device.
            m_VersObj = VersFuncs.DefaultVersion()

            ' These reads must come before LoadData, which repositions the fallback, VLAN and WiFi
            ' buttons and may shorten the IP and syslog boxes.
            m_Button1Left = cmdFallback.Left
            m_Button2Left = cmdVLAN.Left
            m_Button3Left = cmdWiFi.Left
            ' The syslog address box's design width is the short form used when the port and
            ' transport fields share its row. The gateway box width is taken as the normal full
            ' width for the other resizable fields.
            m_ShortSyslogWidth = txtSysLogDIP.Width
            m_NormFieldWidth = txtGateway.Width
            ' The mask list must exist before LoadData, because LoadData selects the stored mask
            ' by value and counts a failed selection as a load error.
            FillMaskList()

            ' Transport items carry the values 0 and 1. SaveData stores the selected item's
            ' ItemVal, and LoadData reselects by the stored value, falling back to value 0 in its
            ' Finally block when nothing was set.
            cboSysLogDTransport.Items.Clear()
            cboSysLogDTransport.Items.Add(New clsItemForList(0, "UDP"))
            cboSysLogDTransport.Items.Add(New clsItemForList(1, "TCP"))
            cboSysLogDTransport.SelectedIndex = 0

            txtAppServerAddr.MaxLength = 15
            ' CStr(UInt16.MaxValue) is "65535", so both port boxes accept at most five typed
            ' characters. The numeric range is checked later by ValidPort in VerifyData.
            txtAppServerPort.MaxLength = Len(CStr(UInt16.MaxValue))
            txtSysLogDPort.MaxLength = Len(CStr(UInt16.MaxValue))

            ' Only the two syslog target boxes get error icons. SetSyslogError narrows those boxes
            ' when it sets an error, so the icon fits on the right without overlapping other
            ' controls.
            ErrorProvider1.SetIconAlignment(txtSysLogDIP, ErrorIconAlignment.MiddleRight)
            ErrorProvider1.SetIconAlignment(txtUnicastIP, ErrorIconAlignment.MiddleRight)
            ErrorProvider1.SetIconPadding(txtSysLogDIP, ERROR_PADDING)
            ErrorProvider1.SetIconPadding(txtUnicastIP, ERROR_PADDING)

            ' Room for the DNS boxes when the warning picture is shown: the distance from the
            ' boxes' left edge to the picture, minus the scaled padding. For example, picture at
            ' 300, box at 120 and padding scaled to 5 gives 175. SetDNSMessageState keeps the
            ' normal width when this comes out zero or negative.
            m_ShortDNSWidth = pbDNSInfo.Left - txtDNS1.Left - m_Scaler.ScaleWidthByCurrent(ERROR_PADDING)
            ToolTip1.SetToolTip(pbDNSInfo, GetDNSToolTip())
            ' Keeps tooltips visible for 10000 milliseconds, long enough to read the multi-line
            ' DNS and NAT texts.
            ToolTip1.AutoPopDelay = 10000

            ' The same text is attached to both the NAT field and its label, so hovering either
            ' one shows it.
            Dim StuninfoStr As String = "SIP SDP NAT is an entry for providing an external IP address" & vbCrLf & _
                                "for Network Address Translation.  It allows for SIP to direct" & vbCrLf & _
                                "the SIP server where to send data back when the SIP server" & vbCrLf & _
                                "is on the external network."
            ToolTip1.SetToolTip(txtSIPExternIP, StuninfoStr)
            ToolTip1.SetToolTip(lblSIPExternIP, StuninfoStr)

            ' Calling the handlers directly, with m_IgnoreClicks still set, applies only their
            ' enable and disable logic. This puts dependent fields in step with the initial
            ' checkbox values without marking anything as changed.
            chkDHCP_CheckedChanged(chkDHCP, New System.EventArgs())
            chkSNMP_CheckedChanged(chkSNMP, New System.EventArgs())

            chkSysLogD_CheckedChanged(chkSysLogD, New System.EventArgs())
            chkSendUnicast_CheckedChanged(chkSendUnicast, New System.EventArgs())
            chkSendMulticast_CheckedChanged(chkSendMulticast, New System.EventArgs())

            ' The Boolean result is not checked here. When the box record cannot be read, LoadData
            ' itself hides the settings group and buttons.
            LoadData()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            ' Lowering the flag in Finally means user edits are tracked even if loading threw part
            ' way through.
            m_IgnoreClicks = False
        End Try
    End Sub

    '-----------------------------------
    '  Assign serial number
    '-----------------------------------
    Public Property MacNum() As String
        Get
            ' Plain accessor; the value is not checked until LoadData or a save uses it as a
            ' database key.
            MacNum = m_MacNum
        End Get
        Set(ByVal Value As String)
            m_MacNum = Value
        End Set
    End Property

    Private ReadOnly Property AllowDNS() As Boolean
        Get
            ' DNS fields are editable only when the network is changeable and the device type does
            ' not ignore DNS. For example, a fixed-network device gives False whatever IgnoresDNS
            ' says.
            AllowDNS = m_AllowNetChange And Not m_IgnoresDNS
        End Get
    End Property

    Private ReadOnly Property AllowHost() As Boolean
        Get
            ' Host and domain names follow the same rule as DNS but use the IgnoresHostName flag.
            ' LoadData uses this to show the fields, and SaveData and VerifyData use it to decide
            ' whether to read and check them.
            AllowHost = m_AllowNetChange And Not m_IgnoresHost
        End Get
    End Property

    ''' <summary>
    ''' True only for the IpOnly address style. ServerBoxKeyPress then filters keys to IP
    ''' characters, and VerifyData rejects host names for SIP SDP NAT, STUN and syslog targets.
    ''' </summary>
    Private ReadOnly Property ServerIPOnly() As Boolean
        Get
            Dim RetVal As Boolean

            If m_AddrStyle = AddrStyles.IpOnly Then
                RetVal = True
            Else
                RetVal = False
            End If

            Return RetVal
        End Get
    End Property

    '-----------------------------------
    '  Modify Advanced Settings
    '-----------------------------------
    Private Sub cmdAdvanced_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles cmdAdvanced.Click
        Try
            ' The sub-dialog reads its data from the database, so pending edits here are saved
            ' first. When the save fails or the user declines a confirmation prompt, ApplyChanges
            ' returns False and the dialog is not opened.
            If ApplyChanges() Then
                Dim NewDialog As New frmAdvNetwork
                With NewDialog
                    .MacNum = m_MacNum
                    .ShowDialog()
                    .Dispose()
                End With
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    '-----------------------------------
    '  Save Changes
    '-----------------------------------
    Private Sub cmdApply_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles cmdApply.Click
        Try
            ' The result is ignored because ApplyChanges and VerifyData already show any error or
            ' prompt to the user.
            ApplyChanges()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    '-----------------------------------
    '  Cancel changes
    '-----------------------------------
    Private Sub cmdCancel_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles cmdCancel.Click
        Try
            ' Reloading from the database throws away every edit. LoadData ends by clearing the
            ' changed state, which disables Apply and Cancel again.
            LoadData()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    '-----------------------------------
    '  Copy data from current box
    '-----------------------------------
    Private Sub cmdCopy_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles cmdCopy.Click
        Try
            ' Pending edits are saved before copying, so the copy dialog starts from the stored
            ' network settings of this device.
            If ApplyChanges() Then
                Dim NewDialog As New frmCopySettings
                With NewDialog
                    ' CopyType is set before ShowDialog so the copy dialog knows which group of
                    ' settings to copy from m_MacNum.
                    .CopyType = frmCopySettings.CopyTypes.CopyNetwork
                    .MacNum = m_MacNum
                    .ShowDialog()
                    .Dispose()
                End With
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    '-----------------------------------
    '  Edit DHCP Fallback
    '-----------------------------------
    Private Sub cmdFallback_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles cmdFallback.Click
        Try
            ' The fallback button is only visible when DHCP is checked and the DHCP fallback
            ' feature applies. Its colour, set in LoadData, shows whether the stored fallback
            ' address is used by another device.
            If ApplyChanges() Then
                Dim NewDialog As New frmDhcpFallback
                With NewDialog
                    .MacNum() = m_MacNum
                    .ShowDialog()
                    .Dispose()
                End With
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    '-----------------------------------
    '  Modify IGMP settings
    '-----------------------------------
    Private Sub cmdIGMP_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles cmdIGMP.Click
        Try
            ' LoadData shows the IGMP button only when the IGMPKeepAlive feature applies to this
            ' device's feature set and version.
            If ApplyChanges() Then
                Dim NewDialog As New frmIGMP
                With NewDialog
                    .MacNum() = m_MacNum
                    .ShowDialog()
                    .Dispose()
                End With
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    '-----------------------------------
    '  Modify MQTT settings
    '-----------------------------------
    Private Sub cmdMQTT_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles cmdMQTT.Click
        Try
            ' LoadData shows the MQTT button only when the MQTT_Main feature applies; it is placed
            ' after the IGMP button when both are visible.
            If ApplyChanges() Then
                Dim NewDialog As New frmMQTT
                With NewDialog
                    .MacNum() = m_MacNum
                    .ShowDialog()
                    .Dispose()
                End With
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdSNMP_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles cmdSNMP.Click
        Try
            ' SetSNMPState enables this button only while SNMP is allowed and its checkbox is
            ' ticked. Saving first stores the checkbox value the SNMP dialog depends on.
            If ApplyChanges() Then
                Dim NewDialog As New frmSNMP
                With NewDialog
                    .MacNum() = m_MacNum
                    .ShowDialog()
                    .Dispose()
                End With
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    '-----------------------------------
    '  Synch to device
    '-----------------------------------
    Private Sub cmdSynch_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles cmdSynch.Click
        ' Sends the basic addressing to a device whose settings have not been verified. It saves
        ' pending edits, reloads the form so the values sent match what was stored, and repeats
        ' the address checks for the static case. It then asks for confirmation and passes an
        ' IPDataItem to the synch dialog. Each check that fails shows its own message and clears
        ' [Continue], and every later step tests [Continue], so the first failure stops the chain.
        Dim MsgStr As String = ""
        ' Any starting value other than MsgBoxResult.Yes works here. The final "Synch Device"
        ' question is then asked unless an earlier prompt, either the DHCP failover warning or the
        ' possible-duplicate question, already got a Yes.
        Dim RetVal As Integer = 7
        ' Brackets let the keyword Continue serve as a variable name.
        Dim [Continue] As Boolean
        Dim ChangeToDHCP As Boolean

        Dim CurrIP As String = ""
        Dim NewIP As String = ""
        Dim NewMask As String = ""
        Dim NewGateway As String = ""
        Dim NewDNS1 As String = ""
        Dim NewDNS2 As String = ""

        Try
            If ApplyChanges() Then
                [Continue] = True
                Me.Cursor = Cursors.WaitCursor
                ' The address currently recorded for the box is read before anything changes. It
                ' is sent as CurrentIP, alongside the new settings, to the synch dialog.
                CurrIP = dbAccess.Boxes_GetIPAddress(m_MacNum)

                If [Continue] Then
                    ' LoadData repopulates the controls from the just-saved records. If it reports
                    ' any read failure, the synch stops because the form may not show what the
                    ' database holds.
                    If Not LoadData() Then
                        [Continue] = False
                        Me.Cursor = Cursors.Default
                        MsgStr = "Errors occurred and the device cannot be synched at this time."
                        MsgBox(MsgStr, MsgBoxStyle.Exclamation, "Synch Error")
                    End If
                End If

                If [Continue] Then
                    ' On the DHCP path NewIP, NewMask, NewGateway and the DNS values stay empty
                    ' strings, and the device is told to use DHCP instead.
                    If chkDHCP.Checked Then
                        ChangeToDHCP = True
                        ' Devices that ignore DHCP can still have a stored DHCP setting, shown as
                        ' "(Unsupported)" by LoadData, so it has to be refused here.
                        If DEVINFO(m_DevType).IgnoresDHCP Then
                            [Continue] = False
                            Me.Cursor = Cursors.Default
                            MsgStr = "DHCP is not supported on this device.  Please enter a static address."
                            MsgBox(MsgStr, MsgBoxStyle.Exclamation, "DHCP Unsupported")
                        End If

                    Else
                        ChangeToDHCP = False
                        NewIP = Trim(txtIPAddr.Text)
                        NewMask = GetSelectedNetMask()
                        NewGateway = Trim(txtGateway.Text)
                        ' When DNS is not allowed, both DNS values are sent empty and are skipped
                        ' by the optional DNS checks below.
                        If AllowDNS Then
                            NewDNS1 = Trim(txtDNS1.Text)
                            NewDNS2 = Trim(txtDNS2.Text)
                        End If
                    End If
                End If

                ' Stays Nothing unless the device type has failover and a record is returned.
                ' Later steps treat Nothing as "no failover configured".
                Dim FailoverItem As dbFailover = Nothing
                If [Continue] Then
                    ' A failed lookup stops the synch, because the peer-address and DHCP-warning
                    ' checks cannot be judged without it.
                    If DEVINFO(m_DevType).HasFailover Then
                        If Not dbAccess.Failover_GetItem(FailoverItem, m_MacNum) Then
                            [Continue] = False
                            Me.Cursor = Cursors.Default
                            MsgStr = "The validity of the entered settings could not be determined."
                            MsgBox(MsgStr, MsgBoxStyle.Exclamation, "Data Error")
                        End If
                    End If
                End If

                If [Continue] Then
                    If ChangeToDHCP Then
                        ' Switching to DHCP with a failover record requires a Yes. That Yes is
                        ' stored in RetVal, which also skips the final confirmation below.
                        If FailoverItem IsNot Nothing Then
                            Me.Cursor = Cursors.Default
                            MsgStr = "Synching this device to DHCP will disable its failover system.  Do you want to continue?"
                            RetVal = MsgBox(MsgStr, CType(MsgBoxStyle.DefaultButton2 + MsgBoxStyle.Exclamation + MsgBoxStyle.YesNo, MsgBoxStyle), "WARNING")
                            [Continue] = CBool(RetVal = MsgBoxResult.Yes)
                        End If

                    Else
                        If [Continue] Then
                            ' The static path checks the mask first, then the optional gateway and
                            ' DNS fields, and only after that the IP address and its conflicts.
                            ' These are the same rules VerifyData applies during the save that has
                            ' just run.
                            If Not ValidSubnetMask(NewMask) Then
                                [Continue] = False
                                Me.Cursor = Cursors.Default
                                MsgStr = "A valid Subnet Mask is required."
                                MsgBox(MsgStr, MsgBoxStyle.Exclamation, "Invalid Subnet Mask")
                            End If
                        End If

                        If [Continue] Then
                            ' An empty gateway is allowed; only a non-empty value must be a valid
                            ' IP string.
                            If Len(NewGateway) > 0 AndAlso Not ValidIPString(NewGateway) Then
                                [Continue] = False
                                Me.Cursor = Cursors.Default
                                MsgStr = "The Gateway IP Address that was entered is invalid."
                                MsgBox(MsgStr, MsgBoxStyle.Exclamation, "Invalid Gateway")
                            End If
                        End If

                        If [Continue] Then
                            ' Both DNS servers are optional. Only a non-empty entry must be a
                            ' valid IP string.
                            If Len(NewDNS1) > 0 Then
                                If Not ValidIPString(NewDNS1) Then
                                    [Continue] = False
                                    Me.Cursor = Cursors.Default
                                    MsgStr = "The Preferred DNS Sever must be a valid IP Address or left blank."
                                    MsgBox(MsgStr, MsgBoxStyle.Exclamation, "Invalid DNS Server")
                                End If
                            End If
                        End If

                        If [Continue] Then
                            If Len(NewDNS2) > 0 Then
                                If Not ValidIPString(NewDNS2) Then
                                    [Continue] = False
                                    Me.Cursor = Cursors.Default
                                    MsgStr = "The Alternate DNS Sever must be a valid IP Address or left blank."
                                    MsgBox(MsgStr, MsgBoxStyle.Exclamation, "Invalid DNS Server")
                                End If
                            End If
                        End If

                        If [Continue] Then
                            ' Only a valid IP string reaches the address checks below; any other
                            ' value falls to the "Invalid Address" message at the end of this
                            ' block.
                            If ValidIPString(NewIP) Then
                                If [Continue] Then
                                    ' ValidNetworkConfig fills MsgStr with its own reason when the
                                    ' IP, mask and gateway do not fit together, and that text is
                                    ' shown unchanged.
                                    If Not Nortavio.Common.IPSupport.ValidNetworkConfig(NewIP, NewMask, NewGateway, MsgStr) Then
                                        [Continue] = False
                                        Me.Cursor = Cursors.Default
                                        MsgBox(MsgStr, MsgBoxStyle.Exclamation, "Invalid Settings")
                                    End If
                                End If

                                If [Continue] Then
                                    If FailoverItem IsNot Nothing Then
                                        ' The new address must differ from the address of the
                                        ' failover peer, compared as exact strings.
                                        If NewIP = FailoverItem.PeerIP Then
                                            [Continue] = False
                                            Me.Cursor = Cursors.Default
                                            MsgStr = "The entered IP Address is used by the peer failover device."
                                            MsgBox(MsgStr, MsgBoxStyle.Exclamation, "Invalid Settings")
                                        End If
                                    End If
                                End If

                                If [Continue] Then
                                    ' The address must also not be used as a virtual address by
                                    ' any failover system.
                                    If dbAccess.Failover_VirtualIPUsed(NewIP) Then
                                        [Continue] = False
                                        Me.Cursor = Cursors.Default
                                        MsgStr = "The entered IP Address is used as a virtual address by a failover system."
                                        MsgBox(MsgStr, MsgBoxStyle.Exclamation, "Invalid Settings")
                                    End If
                                End If

                                If [Continue] Then
                                    ' The address of this PC is off limits for the device.
                                    ' GetLocalIPAddress returns a single address, and the
                                    ' comparison is against its string form.
                                    Dim HostAddr As IPAddress = clsNetInterface.GetLocalIPAddress()

                                    If NewIP = HostAddr.ToString() Then
                                        [Continue] = False
                                        Me.Cursor = Cursors.Default
                                        MsgStr = "The entered IP Address cannot match the address of this PC."
                                        MsgBox(MsgStr, MsgBoxStyle.Exclamation, "Invalid Settings")
                                    End If
                                End If

                                If [Continue] Then
                                    Dim IPInUse As Boolean
                                    Dim DuplicateAddr As Boolean
                                    Dim SkipSearch As Boolean

                                    ' Two lookups decide between blocking and asking. If another
                                    ' box holds the address and SkipSearch comes back False, the
                                    ' synch is blocked. If only the default-IP check hits, or
                                    ' SkipSearch is True, the user is asked whether to go on
                                    ' anyway.
                                    IPInUse = dbAccess.Network_DefaultIpInUse(NewIP, m_MacNum)
                                    DuplicateAddr = dbAccess.Boxes_IPAddressInUse(NewIP, m_MacNum, SkipSearch)

                                    If DuplicateAddr Or IPInUse Then
                                        ' Example: another box record already uses the address
                                        ' with SkipSearch False, so the synch is refused. If
                                        ' SkipSearch is True for the same match, the Yes/No
                                        ' question is shown instead.
                                        If DuplicateAddr And Not SkipSearch Then
                                            [Continue] = False
                                            Me.Cursor = Cursors.Default
                                            MsgStr = "The entered IP Address is in use by another device."
                                            MsgBox(MsgStr, MsgBoxStyle.Exclamation, "Address In Use")

                                        Else
                                            Me.Cursor = Cursors.Default
                                            ' A Yes here is stored in RetVal, so the confirmation
                                            ' below is not asked a second time.
                                            MsgStr = "The entered IP Address may be in use by another device on the network.  Do you want to continue to use this address and send the basic settings listed here to the device?"
                                            RetVal = MsgBox(MsgStr, CType(MsgBoxStyle.DefaultButton2 + MsgBoxStyle.Exclamation + MsgBoxStyle.YesNo, MsgBoxStyle), "Possible Duplicate Address")
                                            [Continue] = CBool(RetVal = MsgBoxResult.Yes)
                                        End If
                                    End If
                                End If

                            Else
                                [Continue] = False
                                Me.Cursor = Cursors.Default
                                MsgStr = "The IP Address that was entered is invalid."
                                MsgBox(MsgStr, MsgBoxStyle.Exclamation, "Invalid Address")
                            End If
                        End If
                    End If
                End If

                If [Continue] Then
                    Me.Cursor = Cursors.Default
                    ' Reached when no earlier prompt answered Yes, including the case where none
                    ' was shown. It asks before anything is sent, defaulting to No.
                    If RetVal <> MsgBoxResult.Yes Then
                        MsgStr = "The basic network settings listed here will be sent to the device.  This may help " & _
                                 "to resolve communications errors that are occurring.  Do you want to continue?"
                        RetVal = MsgBox(MsgStr, CType(MsgBoxStyle.DefaultButton2 + MsgBoxStyle.Exclamation + MsgBoxStyle.YesNo, MsgBoxStyle), "Synch Device")
                    End If

                    ' Every path that reaches this point with a Yes, whether from this prompt or
                    ' an earlier one, goes on to open the synch dialog.
                    If RetVal = MsgBoxResult.Yes Then
                        Me.Cursor = Cursors.WaitCursor

                        ' Carries old and new addressing to the synch dialog. With DHCP set, the
                        ' IP, mask, gateway and DNS fields are empty strings.
                        Dim IPData As New VoipComm.IPDataItem
                        With IPData
                            .MacNum = m_MacNum
                            .DevType = m_DevType
                            .CurrentIP = CurrIP
                            .DHCP = ChangeToDHCP
                            .IPAddr = NewIP
                            .NetMask = NewMask
                            .Gateway = NewGateway
                            .DNS1 = NewDNS1
                            .DNS2 = NewDNS2
                        End With

                        Dim NewDialog As New frmNetworkSynch
                        With NewDialog
                            .IPData = IPData
                            .ShowDialog()
                            .Dispose()
                        End With
                    End If
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            ' The wait cursor is reset on every exit, including early stops and exceptions.
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    '-----------------------------------
    '  Show Syslog History
    '-----------------------------------
    Private Sub cmdSyslogHistory_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles cmdSyslogHistory.Click
        Try
            If ApplyChanges() Then
                Dim NewDialog As New frmSyslogHistory
                With NewDialog
                    .MacNum() = m_MacNum
                    .ShowDialog()
                    .Dispose()
                End With
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    '-----------------------------------
    '  Modify System settings
    '-----------------------------------
    Private Sub cmdSystem_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles cmdSystem.Click
        Try
            If ApplyChanges() Then
                Dim NewDialog As New frmNetworkLocal
                With NewDialog
                    .MacNum() = m_MacNum
                    .ShowDialog()
                    .Dispose()
                End With
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    '-----------------------------------
    '  Modify VLAN settings
    '-----------------------------------
    Private Sub cmdVLAN_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles cmdVLAN.Click
        Try
            If ApplyChanges() Then
                Dim NewDialog As New frmVLAN
                With NewDialog
                    .MacNum() = m_MacNum
                    .ShowDialog()
                    .Dispose()
                End With
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    '-----------------------------------
    '  Modify WiFi settings
    '-----------------------------------
    Private Sub cmdWiFi_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles cmdWiFi.Click
        Try
            If ApplyChanges() Then
                Dim NewDialog As New frmWiFi
                With NewDialog
                    .MacNum() = m_MacNum
                    .ShowDialog()
                    .Dispose()
                End With
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    '-----------------------------------
    '  Handle DHCP option
    '-----------------------------------
    Private Sub chkDHCP_CheckedChanged(eventSender As System.Object, eventArgs As System.EventArgs) Handles chkDHCP.CheckedChanged
        Try
            ' Only a real user toggle marks the form changed. The DNS warning and syslog error
            ' both depend on the DHCP state, so they are refreshed here too.
            If Not m_IgnoreClicks Then
                SetChangedState(True)
                SetDNSMessageState()
                SetSyslogError()
            End If

            ' Static fields are editable only while DHCP is off. This part runs even during loads,
            ' so the fields always match the checkbox.
            Dim EnableBool As Boolean = Not chkDHCP.Checked

            lblIPAddr.Enabled = EnableBool
            lblNetMask.Enabled = EnableBool
            lblGateway.Enabled = EnableBool

            lblDNS1.Enabled = EnableBool
            lblDNS2.Enabled = EnableBool

            txtIPAddr.Enabled = EnableBool
            cboNetMask.Enabled = EnableBool
            txtGateway.Enabled = EnableBool

            txtDNS1.Enabled = EnableBool
            txtDNS2.Enabled = EnableBool

            ' For example, with fallback allowed, ticking DHCP shows the fallback button and
            ' unticking hides it. Without fallback it stays hidden.
            If m_AllowFallback Then
                cmdFallback.Visible = Not EnableBool
            Else
                cmdFallback.Visible = False
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    '-----------------------------------
    '  Handles changes to items
    '  controlled by Send Multicast
    '-----------------------------------
    Private Sub chkSendMulticast_CheckedChanged(eventSender As System.Object, eventArgs As System.EventArgs) Handles chkSendMulticast.CheckedChanged
        Try
            If Not m_IgnoreClicks Then
                ' Multicast address and port are enabled only while sending multicast is checked.
                ' Their values are kept either way, and SaveData still stores valid ones when the
                ' box is unchecked.
                SetChangedState(True)
            End If

            Dim EnableBool As Boolean = chkSendMulticast.Checked

            lblMulticastIP.Enabled = EnableBool
            txtMulticastIP.Enabled = EnableBool
            lblMulticastPort.Enabled = EnableBool
            txtMulticastPort.Enabled = EnableBool

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    '-----------------------------------
    '  Handles changes to items
    '  controlled by Send Unicast
    '-----------------------------------
    Private Sub chkSendUnicast_CheckedChanged(eventSender As System.Object, eventArgs As System.EventArgs) Handles chkSendUnicast.CheckedChanged
        Try
            If Not m_IgnoreClicks Then
                SetChangedState(True)
                ' For devices using Use848Values, SetSyslogError compares the unicast address
                ' against the device address only while this box is checked, so the indicator is
                ' recomputed on each user toggle.
                SetSyslogError()
            End If

            Dim EnableBool As Boolean = chkSendUnicast.Checked

            lblUnicastIP.Enabled = EnableBool
            txtUnicastIP.Enabled = EnableBool

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    Private Sub chkSNMP_CheckedChanged(eventSender As Object, eventArgs As EventArgs) Handles chkSNMP.CheckedChanged
        Try
            If Not m_IgnoreClicks Then
                SetChangedState(True)
            End If

            ' SNMP button enablement follows the checkbox even during loads, so it is recomputed
            ' outside the m_IgnoreClicks test.
            SetSNMPState()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    '-----------------------------------
    '  Handles changes to items
    '  controlled by Use Syslog Server
    '-----------------------------------
    Private Sub chkSysLogD_CheckedChanged(eventSender As System.Object, eventArgs As System.EventArgs) Handles chkSysLogD.CheckedChanged
        Try
            If Not m_IgnoreClicks Then
                SetChangedState(True)
                ' The syslog daemon target only counts for the duplicate-address error while this
                ' box is checked, so the error is refreshed on user toggles.
                SetSyslogError()
            End If

            ' Address, port and transport controls follow the checkbox. Port and transport are
            ' only visible when syslog over TCP is allowed.
            Dim EnableBool As Boolean = chkSysLogD.Checked

            lblSysLogDIP.Enabled = EnableBool
            txtSysLogDIP.Enabled = EnableBool
            lblSysLogDPort.Enabled = EnableBool
            txtSysLogDPort.Enabled = EnableBool
            lblSysLogDTransport.Enabled = EnableBool
            cboSysLogDTransport.Enabled = EnableBool

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Auto-fills mask, gateway and DNS from a stored subnet record when one of those fields gains
    ''' focus. This happens only while all of them are still blank, DHCP is off, and the typed IP is
    ''' valid.
    ''' </summary>
    Private Sub Settings_GotFocus(sender As Object, e As EventArgs) Handles cboNetMask.GotFocus, txtDNS1.GotFocus, txtDNS2.GotFocus, txtGateway.GotFocus
        Dim TestIP As String
        Dim BoxObj As dbSubnet
        Dim SubnetList As List(Of dbSubnet) = Nothing

        Try
            If cboNetMask.SelectedItem Is Nothing And String.IsNullOrWhiteSpace(txtGateway.Text) And String.IsNullOrWhiteSpace(txtDNS1.Text) And String.IsNullOrWhiteSpace(txtDNS2.Text) Then
                If Not chkDHCP.Checked Then
                    TestIP = Trim(txtIPAddr.Text)

                    If ValidIPString(TestIP) Then
                        ' The address is passed through FixIP before the subnet lookup and the
                        ' same-subnet test below.
                        TestIP = FixIP(TestIP)

                        BoxObj = dbAccess.Subnets_FindForAddress(TestIP, True, SubnetList)

                        If BoxObj IsNot Nothing Then
                            If IPSupport.IsSameSubnet(TestIP, BoxObj.Gateway, BoxObj.NetMask) Then
                                ' These assignments are user-time edits, so FieldChanged marks the
                                ' form changed and the DNS warning refreshes through the normal
                                ' handlers.
                                SelectStrComboByValue(cboNetMask, BoxObj.NetMask)

                                If VoipDeviceInfo.DeviceSupport.IsDefinedAddress(BoxObj.Gateway) Then
                                    txtGateway.Text = BoxObj.Gateway
                                End If

                                If AllowDNS Then
                                    If VoipDeviceInfo.DeviceSupport.IsDefinedAddress(BoxObj.DNS1) Then
                                        txtDNS1.Text = BoxObj.DNS1
                                    End If

                                    If VoipDeviceInfo.DeviceSupport.IsDefinedAddress(BoxObj.DNS2) Then
                                        txtDNS2.Text = BoxObj.DNS2
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Shared handler for every plain editable field. Several of these events also have a second
    ''' handler, DNSFieldChanged or SyslogRelatedFieldChanged, which reacts to the same change.
    ''' </summary>
    Private Sub FieldChanged(eventSender As System.Object, eventArgs As System.EventArgs) Handles txtGateway.TextChanged, txtIPAddr.TextChanged, txtDNS1.TextChanged, txtDNS2.TextChanged, chkBeacon.CheckedChanged, txtDomainName.TextChanged, chkLLMNR.CheckedChanged, cboNetMask.SelectedIndexChanged, cboSysLogDTransport.SelectedIndexChanged, txtMulticastIP.TextChanged, txtMulticastPort.TextChanged, txtSIPExternIP.TextChanged, txtStunServer.TextChanged, txtSysLogDIP.TextChanged, txtHostName.TextChanged, txtAppServerAddr.TextChanged, txtAppServerPort.TextChanged, chkSendTerminal.CheckedChanged, txtUnicastIP.TextChanged, txtSysLogDPort.TextChanged, txtTTL.TextChanged
        Try
            If Not m_IgnoreClicks Then
                SetChangedState(True)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the DNS warning icon and the narrowed box widths in step with whether any DNS value is
    ''' present.
    ''' </summary>
    Private Sub DNSFieldChanged(eventSender As System.Object, eventArgs As System.EventArgs) Handles txtDNS1.TextChanged, txtDNS2.TextChanged
        Try
            If Not m_IgnoreClicks Then
                SetDNSMessageState()
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' The device IP and both syslog target boxes feed the duplicate-address comparison in
    ''' SetSyslogError, so any edit to them recomputes it.
    ''' </summary>
    Private Sub SyslogRelatedFieldChanged(eventSender As System.Object, eventArgs As System.EventArgs) Handles txtIPAddr.TextChanged, txtSysLogDIP.TextChanged, txtUnicastIP.TextChanged
        Try
            If Not m_IgnoreClicks Then
                SetSyslogError()
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    '-----------------------------------
    '  Show DNS info
    '-----------------------------------
    Private Sub pbDNSInfo_Click(sender As System.Object, e As System.EventArgs) Handles pbDNSInfo.Click
        Try
            ' Clicking the warning picture shows the same tooltip as hovering over it, and nothing
            ' is shown when the tooltip text is empty.
            Dim ToolTipStr As String = ToolTip1.GetToolTip(pbDNSInfo)

            If ToolTipStr IsNot Nothing AndAlso ToolTipStr.Length > 0 Then
                ToolTip1.Show(ToolTipStr, pbDNSInfo)
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    '-----------------------------------
    '  Restricts keypress options
    '  to hostnames only
    '-----------------------------------
    Private Sub txtHostName_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtHostName.KeyPress
        Try
            Dim KeyAscii As Integer = AscW(e.KeyChar)
            ' A KeyAscii of zero after the call means the helper rejected the key, so the
            ' keystroke is swallowed. The host and domain boxes differ only in the second argument
            ' passed to the helper.
            Allow_HostNameChars_Only(KeyAscii, False, False)
            If KeyAscii = 0 Then
                e.Handled = True
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            ' When the filter throws, the key is dropped instead of letting an unchecked character
            ' in.
            e.Handled = True
        End Try
    End Sub

    '-----------------------------------
    '  Restricts keypress options
    '  to domain names only
    '-----------------------------------
    Private Sub txtDomainName_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtDomainName.KeyPress
        Try
            Dim KeyAscii As Integer = AscW(e.KeyChar)
            Allow_HostNameChars_Only(KeyAscii, True, False)
            If KeyAscii = 0 Then
                e.Handled = True
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            e.Handled = True
        End Try
    End Sub


    '-----------------------------------
    '  Restricts keypresses to digits
    '  and the period in IP Addresses
    '-----------------------------------
    Private Sub IPBoxKeyPress(sender As Object, e As KeyPressEventArgs) Handles txtGateway.KeyPress, txtIPAddr.KeyPress, txtDNS1.KeyPress, txtDNS2.KeyPress, txtMulticastIP.KeyPress, txtAppServerAddr.KeyPress, txtUnicastIP.KeyPress
        Try
            Dim KeyAscii As Integer = AscW(e.KeyChar)
            ' Covers every field that must hold a plain IP address. Rejection works the same way
            ' as in the host-name filter, through a zero KeyAscii.
            Allow_IPDigits_Only(KeyAscii)
            If KeyAscii = 0 Then
                e.Handled = True
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            e.Handled = True
        End Try
    End Sub


    '-----------------------------------
    '  Restricts keypress to digits only
    '-----------------------------------
    Private Sub NumBoxKeyPress(eventSender As System.Object, e As KeyPressEventArgs) Handles txtAppServerPort.KeyPress, txtMulticastPort.KeyPress, txtSysLogDPort.KeyPress, txtTTL.KeyPress
        Try
            Dim KeyAscii As Integer = AscW(e.KeyChar)
            ' Port and TTL fields accept digits only. VerifyData still checks the numeric range,
            ' because digits alone can exceed it.
            Allow_Digits_Only(KeyAscii)
            If KeyAscii = 0 Then
                e.Handled = True
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            e.Handled = True
        End Try
    End Sub

    '-----------------------------------
    '  Restricts keypresses to digits
    '  and the period in IP Addresses
    '  For servers only
    '-----------------------------------
    Private Sub ServerBoxKeyPress(sender As Object, e As KeyPressEventArgs) Handles txtSIPExternIP.KeyPress, txtStunServer.KeyPress, txtSysLogDIP.KeyPress
        Try
            ' Key filtering applies only for the IpOnly address style. Otherwise these fields also
            ' accept host names, so any key is allowed and VerifyData checks the result.
            If ServerIPOnly Then
                Dim KeyAscii As Integer = AscW(e.KeyChar)
                Allow_IPDigits_Only(KeyAscii)
                If KeyAscii = 0 Then
                    e.Handled = True
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            e.Handled = True
        End Try
    End Sub

    '-----------------------------------
    '  Applies changes
    '-----------------------------------
    Private Function ApplyChanges() As Boolean
        ' Gate used by Apply, Synch and every sub-dialog button. It returns True when there was
        ' nothing to save or the commit succeeded, and shows a generic message only when SaveData
        ' failed without showing a message of its own.
        Dim RetVal As Boolean
        Dim MsgShown As Boolean
        Dim Saved As Boolean

        Try
            Saved = SaveData(MsgShown)
            ' MsgShown is True when VerifyData already showed an error or the user answered No to
            ' a warning, so no second message appears in those cases.
            If Not Saved And Not MsgShown Then
                MsgBox("Modified network settings could not be saved at this time.", _
                       MsgBoxStyle.Exclamation, "Data Error")
            End If
            RetVal = Saved

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            ' After an exception the result is whatever Saved held at that point, which is False
            ' unless SaveData had already returned.
            RetVal = Saved
        End Try

        Return RetVal
    End Function

    '-----------------------------------
    '  Fill the ComboBox with
    '  names for the NetMasks
    '-----------------------------------
    Private Function FillMaskList() As Boolean
        ' Builds the mask list from IPSupport.GetAllNetMasks. Each item carries the mask string as
        ' its value, a display string and the CIDR count, and GetSelectedNetMask later reads the
        ' value part.
        Dim RetVal As Boolean

        Try
            RetVal = True
            cboNetMask.BeginUpdate()
            cboNetMask.Items.Clear()

            Dim Mask As NetMaskDef
            Dim NetMaskList As List(Of NetMaskDef)

            NetMaskList = IPSupport.GetAllNetMasks()

            For Each Mask In NetMaskList
                cboNetMask.Items.Add(New clsItemForStrList(Mask.NetMask, Mask.ToString, Mask.CIDR))
            Next

        Catch ex As Exception
            RetVal = False
            Trace.WriteLine(ex.ToString)
        Finally
            ' EndUpdate in Finally keeps the combo drawing again even if filling the list throws.
            cboNetMask.EndUpdate()
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Returns an empty string when no mask is selected. ValidSubnetMask then fails on it, so a
    ''' blank mask is reported as an invalid mask.
    ''' </summary>
    Private Function GetSelectedNetMask() As String
        Dim RetVal As String = String.Empty

        If cboNetMask.SelectedItem IsNot Nothing Then
            RetVal = CType(cboNetMask.SelectedItem, clsItemForStrList).ItemVal
        End If

        Return RetVal
    End Function

    '-----------------------------------
    '  Loads data onto form
    '-----------------------------------
    Public Function LoadData() As Boolean
        ' Rebuilds the whole form from the database for m_MacNum. It returns False when any record
        ' read or combo selection fails, but keeps filling whatever it can. The Finally block
        ' refreshes indicators and clears the changed state even after an exception.
        Dim RetVal As Boolean
        Dim LoadOK As Boolean
        Dim SyslogAdvanced As Boolean
        Dim SyslogTcpSet As Boolean
        Dim SyslogView As Boolean
        Dim DNSControl As Boolean
        Dim LimitedControl As Boolean
        Dim ComboOK As Boolean
        Dim FeatList As List(Of FeatureTypes)
        Dim AddrMaxLen As Integer

        Dim BoxItem As dbBox = Nothing
        Dim SysLogItem As dbSyslog = Nothing
        Dim NetworkItem As dbNetwork = Nothing
        Dim SnmpItem As dbSNMP = Nothing
        Dim VlanItem As dbVLAN = Nothing
        Dim ServerItem As dbHybridProps = Nothing

        Try
            LoadOK = True
            m_IgnoreClicks = True

            SyslogAdvanced = False
            SyslogTcpSet = False

            ' -1 marks "no device loaded", which SetSyslogError checks. If the box read below
            ' fails, the syslog comparison in Finally therefore does nothing.
            m_DevType = -1
            m_ActiveIP = ""
            m_FeatSet = Nothing
            m_VersObj = VersFuncs.DefaultVersion()
            m_CurrDHCP = False
            m_IgnoresDNS = False
            m_IgnoresHost = False
            m_HasServerAddress = False
            m_AllowSNMP = False
            m_AllowWiFi = False
            m_AllowVLAN = False
            m_AllowLLMNR = False
            m_AllowFallback = False
            m_AllowNetChange = False
            m_AllowSyslogTcp = False
            m_AddrStyle = 0

            ' Undoes the narrowing applied when the Synch button was shown on an earlier load.
            txtIPAddr.Width = m_NormFieldWidth
            cmdSynch.Visible = False
            cmdWiFi.Visible = False
            cmdVLAN.Visible = False
            cmdFallback.Visible = False

            chkDHCP.Text = "Use DHCP:"
            chkDHCP.ForeColor = SystemColors.ControlText
            cmdVLAN.ForeColor = SystemColors.ControlText
            cmdFallback.ForeColor = SystemColors.ControlText

            'Clear all boxes
            txtHostName.Text = ""
            txtDomainName.Text = ""
            txtIPAddr.Text = ""
            txtGateway.Text = ""
            txtDNS1.Text = ""
            txtDNS2.Text = ""
            txtSIPExternIP.Text = ""
            txtStunServer.Text = ""
            txtSysLogDIP.Text = ""
            ' The syslog port box starts at the default port, so SaveData never sees an empty port
            ' when TCP settings are hidden.
            txtSysLogDPort.Text = CStr(DEF_SYSLOG_PORT)
            txtUnicastIP.Text = ""
            txtMulticastIP.Text = ""
            txtMulticastPort.Text = ""
            txtTTL.Text = ""
            txtAppServerAddr.Text = ""
            txtAppServerPort.Text = ""

            'Uncheck all boxes
            chkDHCP.Checked = False
            chkBeacon.Checked = False
            chkSysLogD.Checked = False
            chkSendUnicast.Checked = False
            chkSendMulticast.Checked = False
            chkSendTerminal.Checked = False
            ' SNMP and LLMNR start checked. When a device lacks those features the checkboxes stay
            ' hidden with that value, and SaveData writes LLMNR as True in that case.
            chkSNMP.Checked = True
            chkLLMNR.Checked = True
            cboNetMask.SelectedIndex = -1

            'Load the box data
            If Not dbAccess.Boxes_GetItem(BoxItem, m_MacNum) Then
                ' Without a box record nothing else can be shown, so the settings group and button
                ' panel are hidden and every later step is skipped.
                LoadOK = False
                GroupBox1.Visible = False
                PanelButtons.Visible = False

            Else
                m_DevType = BoxItem.DevType

                If VoipDeviceInfo.DeviceSupport.IsDefinedAddress(BoxItem.IPAddr) Then
                    m_ActiveIP = BoxItem.IPAddr
                End If

                GroupBox1.Visible = True
                PanelButtons.Visible = True

                m_VersObj = BoxItem.GetVersion()

                m_IgnoresDNS = DEVINFO(m_DevType).IgnoresDNS
                m_IgnoresHost = DEVINFO(m_DevType).IgnoresHostName
                m_AddrStyle = DEVINFO(m_DevType).GetAddrStyle(m_VersObj)
                m_AllowNetChange = Not DEVINFO(m_DevType).FixedNetwork
                ' Only hybrid property types get the application server panel and the HybridProps
                ' read and write.
                If DEVINFO(m_DevType).PropType = PropTypes.Hybrid Then m_HasServerAddress = True

                ' Use848Values selects the extended syslog panel, with unicast, multicast,
                ' terminal and TTL, and the Advanced button, instead of the normal syslog panel.
                SyslogAdvanced = DEVINFO(m_DevType).Use848Values

                ' ShortHost allows 31-character host names and 61-character domains, matching
                ' the 63-character combined limit in VerifyData.
                If m_AddrStyle = AddrStyles.ShortHost Then
                    txtHostName.MaxLength = 31
                    txtDomainName.MaxLength = 61
                Else
                    txtHostName.MaxLength = 63
                    txtDomainName.MaxLength = 253
                End If

                'Get the feature set
                FeatList = DeviceInfo.GetFeatureTypesForGroups(New List(Of FeatureGroups) From
                {
                    FeatureGroups.VLAN,
                    FeatureGroups.SNMP,
                    FeatureGroups.WiFi
                })
                ' The groups cover VLAN, SNMP and WiFi. The individual features added here are the
                ' ones the later HasFeature calls need from m_FeatSet. A failed read only marks
                ' the load as failed, and the checks that follow still run.
                FeatList.Add(FeatureTypes.MQTT_Main)
                FeatList.Add(FeatureTypes.GB_IGMPKeepAlive)
                FeatList.Add(FeatureTypes.GB_DefaultDHCP)
                FeatList.Add(FeatureTypes.VPH_Main)
                FeatList.Add(FeatureTypes.GB_SyslogTcp)
                FeatList.Add(FeatureTypes.GB_LLMNR)

                If Not dbAccess.Features_GetDeviceSet(m_FeatSet, m_MacNum, FeatList, False) Then
                    LoadOK = False
                End If

                m_AllowSNMP = DEVINFO(m_DevType).SNMP_Main.HasFeature(m_FeatSet, m_VersObj)
                chkSNMP.Visible = m_AllowSNMP
                cmdSNMP.Visible = m_AllowSNMP

                If m_AllowNetChange Then
                    ' VLAN and WiFi are looked up only on changeable networks; otherwise both
                    ' flags stay False and their buttons stay hidden.
                    m_AllowVLAN = DEVINFO(m_DevType).VLAN_Main.HasFeature(m_FeatSet, m_VersObj)
                    m_AllowWiFi = DEVINFO(m_DevType).WiFi_Main.HasFeature(m_FeatSet, m_VersObj)
                End If

                ' Visible buttons are packed to the right without gaps. With WiFi and VLAN,
                ' fallback goes to slot 1 and VLAN to slot 2. With WiFi only, fallback goes to
                ' slot 2. With VLAN only, VLAN takes slot 3 and fallback slot 2. With neither,
                ' fallback takes slot 3.
                cmdWiFi.Left = m_Button3Left
                If m_AllowWiFi Then
                    cmdVLAN.Left = m_Button2Left
                    If m_AllowVLAN Then
                        cmdFallback.Left = m_Button1Left
                    Else
                        cmdFallback.Left = m_Button2Left
                    End If
                Else
                    cmdVLAN.Left = m_Button3Left
                    If m_AllowVLAN Then
                        cmdFallback.Left = m_Button2Left
                    Else
                        cmdFallback.Left = m_Button3Left
                    End If
                End If

                cmdVLAN.Visible = m_AllowVLAN
                cmdWiFi.Visible = m_AllowWiFi

                ' AndAlso makes sure VlanItem is read only after a successful lookup. An enabled
                ' VLAN is shown by colouring the button.
                If m_AllowVLAN AndAlso dbAccess.VLAN_GetItem(m_MacNum, VlanItem) AndAlso VlanItem.IsEnabled Then
                    cmdVLAN.ForeColor = USED_COLOR
                End If

                m_AllowLLMNR = DEVINFO(m_DevType).LLMNR.HasFeature(m_FeatSet, m_VersObj)
                chkLLMNR.Visible = m_AllowLLMNR

                'Setup the Advanced, IGMP, and MQTT buttons
                Dim ButtonLeft As Integer = cmdAdvanced.Left
                ' The gap between cmdSystem's right edge and cmdAdvanced's left edge becomes the
                ' spacing between optional buttons. cmdAdvanced is only ever placed at its own
                ' Left, so this baseline does not drift over repeated loads.
                Dim SideWidth As Integer = ButtonLeft - cmdSystem.Width - cmdSystem.Left

                'Setup the advanced button
                If SyslogAdvanced Then
                    ' Each shown button is placed at ButtonLeft, and ButtonLeft then moves by the
                    ' button width plus the gap. Example: cmdAdvanced at 100, gap 10, Advanced
                    ' hidden and IGMP 70 wide puts IGMP at 100 and MQTT at 180.
                    cmdAdvanced.Left = ButtonLeft
                    cmdAdvanced.Visible = True
                    ButtonLeft += cmdAdvanced.Width + SideWidth
                Else
                    cmdAdvanced.Visible = False
                End If

                'Setup the IGMP button
                If DEVINFO(m_DevType).IGMPKeepAlive.HasFeature(m_FeatSet, m_VersObj) Then
                    cmdIGMP.Left = ButtonLeft
                    cmdIGMP.Visible = True
                    ButtonLeft += cmdIGMP.Width + SideWidth
                Else
                    cmdIGMP.Visible = False
                End If

                'Setup the MQTT button
                If DEVINFO(m_DevType).MQTT_Main.HasFeature(m_FeatSet, m_VersObj) Then
                    cmdMQTT.Left = ButtonLeft
                    cmdMQTT.Visible = True
                    ButtonLeft += cmdMQTT.Width + SideWidth
                Else
                    cmdMQTT.Visible = False
                End If

                'Setup the Server Address panel
                PanelAppServer.Visible = m_HasServerAddress

                'Setup the Syslog panels
                SyslogView = False
                ' Three layouts: no syslog hides both panels, Use848Values shows the extended
                ' panel, and any other device shows the normal panel. Only the normal panel can
                ' offer TCP transport and the history button.
                If Not DEVINFO(m_DevType).HasSyslog Then
                    PanelSyslogExt.Visible = False
                    PanelSyslogNorm.Visible = False

                ElseIf SyslogAdvanced Then
                    PanelSyslogExt.Visible = True
                    PanelSyslogNorm.Visible = False

                Else
                    PanelSyslogExt.Visible = False
                    PanelSyslogNorm.Visible = True
                    m_AllowSyslogTcp = DEVINFO(m_DevType).SyslogTcp.HasFeature(m_FeatSet, m_VersObj)

                    ' Syslog history is not offered for sample devices.
                    If DEVINFO(m_DevType).HasSyslogHistory AndAlso Not DeviceInfo.IsSampleDevice(m_MacNum) Then
                        SyslogView = True
                    End If
                End If

                lblSysLogDPort.Visible = m_AllowSyslogTcp
                txtSysLogDPort.Visible = m_AllowSyslogTcp
                lblSysLogDTransport.Visible = m_AllowSyslogTcp
                cboSysLogDTransport.Visible = m_AllowSyslogTcp

                ' With TCP allowed, the address box shares its row with port and transport and
                ' uses the short width; otherwise it spans the normal field width.
                If m_AllowSyslogTcp Then
                    txtSysLogDIP.Width = m_ShortSyslogWidth
                Else
                    txtSysLogDIP.Width = m_NormFieldWidth
                End If

                'Show the history button
                If SyslogView Then
                    ' The history button is visible whenever history applies, but can only be
                    ' clicked once the box has been verified.
                    cmdSyslogHistory.Enabled = BoxItem.WasVerified
                    cmdSyslogHistory.Visible = True
                Else
                    cmdSyslogHistory.Enabled = False
                    cmdSyslogHistory.Visible = False
                End If

                'Setup DHCP/Fallback
                If DEVINFO(m_DevType).IgnoresDHCP Then
                    ' A device that ignores DHCP normally gets no DHCP checkbox. The stored-DHCP
                    ' case below may show it again so the unsupported setting can be cleared.
                    chkDHCP.Visible = False
                Else
                    chkDHCP.Visible = m_AllowNetChange
                    ' DHCP fallback is offered only on a changeable network whose device supports
                    ' DHCP and has the DefaultDHCP feature.
                    If m_AllowNetChange AndAlso DEVINFO(m_DevType).DefaultDHCP.HasFeature(m_FeatSet, m_VersObj) Then m_AllowFallback = True
                End If

                'Setup the network settings
                txtIPAddr.Visible = m_AllowNetChange
                cboNetMask.Visible = m_AllowNetChange
                txtGateway.Visible = m_AllowNetChange
                lblIPAddr.Visible = m_AllowNetChange
                lblNetMask.Visible = m_AllowNetChange
                lblGateway.Visible = m_AllowNetChange

                'Setup the DNS settings
                DNSControl = AllowDNS
                ' DNS controls use AllowDNS, which already requires m_AllowNetChange, so
                ' fixed-network devices never show them.
                txtDNS1.Visible = DNSControl
                txtDNS2.Visible = DNSControl
                lblDNS1.Visible = DNSControl
                lblDNS2.Visible = DNSControl

                'Setup the Hostname and Domain Name
                LimitedControl = AllowHost
                txtHostName.Visible = LimitedControl
                txtDomainName.Visible = LimitedControl
                lblHostName.Visible = LimitedControl
                lblDomainName.Visible = LimitedControl

                'Setup the Synch button
                If m_AllowNetChange AndAlso Not BoxItem.WasVerified AndAlso Not DeviceInfo.IsSampleDevice(m_MacNum) Then
                    ' The Synch button appears only for changeable, unverified, non-sample
                    ' devices. The IP box is narrowed by the button width plus 4 design pixels so
                    ' they fit side by side; for example, width 200 with an 80-pixel button at
                    ' unit scale leaves 116.
                    cmdSynch.Visible = True
                    txtIPAddr.Width = m_NormFieldWidth - cmdSynch.Width - m_Scaler.ScaleWidthByCurrent(4)
                End If

                'Setup the SIPExternIP
                If DEVINFO(m_DevType).SIPExternIP.HasFeature(m_VersObj) Then
                    lblSIPExternIP.Visible = True
                    txtSIPExternIP.Visible = True
                Else
                    lblSIPExternIP.Visible = False
                    txtSIPExternIP.Visible = False
                End If

                ' All three server fields share the length limit for the current address style.
                AddrMaxLen = DeviceInfo.GetMaxAddrLength(m_AddrStyle)
                txtSIPExternIP.MaxLength = AddrMaxLen
                txtStunServer.MaxLength = AddrMaxLen
                txtSysLogDIP.MaxLength = AddrMaxLen

                'Retrieve the hostname and domain name
                If LimitedControl Then
                    txtHostName.Text = BoxItem.HostName
                    ' The domain is loaded only when a host name exists, matching SaveData, which
                    ' stores a domain only alongside a host name.
                    If Len(BoxItem.HostName) > 0 Then txtDomainName.Text = BoxItem.DomainName
                End If

                'Retrieve the filtered data
                If Not dbAccess.Network_GetItem(NetworkItem, m_MacNum) Then
                    LoadOK = False
                Else
                    'Load the DHCP setting
                    If NetworkItem.EditDHCP Then
                        ' Setting Checked runs chkDHCP_CheckedChanged while m_IgnoreClicks is set,
                        ' so the static fields get disabled without marking a change.
                        chkDHCP.Checked = True
                        m_CurrDHCP = True
                        If m_AllowNetChange AndAlso DEVINFO(m_DevType).IgnoresDHCP Then
                            ' A stored DHCP setting on a device that ignores DHCP is flagged in
                            ' the fail colour and kept visible. The user can then untick it, and
                            ' VerifyData refuses to save while it stays ticked.
                            chkDHCP.Text = "Use DHCP: (Unsupported)"
                            chkDHCP.ForeColor = FAIL_COLOR
                            chkDHCP.Visible = True
                        End If
                    Else
                        chkDHCP.Checked = False
                        m_CurrDHCP = False
                    End If

                    'Load other network settings
                    If m_CurrDHCP Then
                        ' Under DHCP the box shows the address the device currently has; under
                        ' static addressing it shows the stored edit address. Undefined addresses
                        ' leave the box blank.
                        If VoipDeviceInfo.DeviceSupport.IsDefinedAddress(BoxItem.IPAddr) Then
                            txtIPAddr.Text = BoxItem.IPAddr
                        End If
                    Else
                        If VoipDeviceInfo.DeviceSupport.IsDefinedAddress(NetworkItem.EditIP) Then
                            txtIPAddr.Text = NetworkItem.EditIP
                        End If
                    End If

                    If VoipDeviceInfo.DeviceSupport.IsDefinedAddress(NetworkItem.NetMask) Then
                        ' A stored mask that is not in the list counts as a load failure, although
                        ' the rest of the form still loads.
                        ComboOK = SelectStrComboByValue(cboNetMask, NetworkItem.NetMask)
                        If Not ComboOK Then LoadOK = False
                    End If

                    If VoipDeviceInfo.DeviceSupport.IsDefinedAddress(NetworkItem.Gateway) Then
                        txtGateway.Text = NetworkItem.Gateway
                    End If

                    'Load the DNS setting
                    If DNSControl Then
                        If VoipDeviceInfo.DeviceSupport.IsDefinedAddress(NetworkItem.DNS1) Then
                            txtDNS1.Text = NetworkItem.DNS1
                        End If

                        If VoipDeviceInfo.DeviceSupport.IsDefinedAddress(NetworkItem.DNS2) Then
                            txtDNS2.Text = NetworkItem.DNS2
                        End If
                    End If

                    If VoipDeviceInfo.DeviceSupport.IsDefinedAddress(NetworkItem.SIPExternIP) AndAlso _
                       DEVINFO(m_DevType).SIPExternIP.HasFeature(m_VersObj) Then
                        txtSIPExternIP.Text = NetworkItem.SIPExternIP
                    End If

                    If VoipDeviceInfo.DeviceSupport.IsDefinedAddress(NetworkItem.StunServer) AndAlso _
                       DEVINFO(m_DevType).StunServer.HasFeature(m_VersObj) Then
                        txtStunServer.Text = NetworkItem.StunServer
                    End If

                    chkBeacon.Checked = NetworkItem.Beacon

                    If m_AllowLLMNR Then
                        chkLLMNR.Checked = NetworkItem.LLMNR
                    End If

                    ' The normal syslog checkbox is cleared for devices with no syslog and for
                    ' Use848Values devices, which keep their syslog settings in a separate record
                    ' read further down.
                    If Not DEVINFO(m_DevType).HasSyslog Then
                        chkSysLogD.Checked = False
                    ElseIf SyslogAdvanced Then
                        chkSysLogD.Checked = False
                    Else
                        If Not NetworkItem.SysLogD Then
                            chkSysLogD.Checked = False
                        Else
                            chkSysLogD.Checked = True

                            If VoipDeviceInfo.DeviceSupport.IsDefinedAddress(NetworkItem.SysLogDIP) Then
                                txtSysLogDIP.Text = NetworkItem.SysLogDIP
                            End If

                            'User Syslog TCP settings
                            If m_AllowSyslogTcp Then
                                ' Port and transport are loaded only when TCP syslog is allowed. A
                                ' successful transport selection sets SyslogTcpSet, so Finally
                                ' does not reset the combo to value 0.
                                txtSysLogDPort.Text = CStr(NetworkItem.SysLogDPort)

                                ComboOK = SelectComboByValue(cboSysLogDTransport, NetworkItem.SyslogDTransport)
                                If ComboOK Then
                                    SyslogTcpSet = True
                                Else
                                    LoadOK = False
                                End If
                            End If
                        End If
                    End If

                    'Show if the DHCP fallback IP is already in use
                    If m_AllowFallback AndAlso VoipDeviceInfo.DeviceSupport.IsDefinedAddress(NetworkItem.DefaultIP) Then
                        ' The fallback button turns the fail colour when another device already
                        ' uses the stored fallback address, and the used colour otherwise.
                        If dbAccess.Devices_IPAddressInUse(NetworkItem.DefaultIP, m_MacNum) Then
                            cmdFallback.ForeColor = FAIL_COLOR
                        Else
                            cmdFallback.ForeColor = USED_COLOR
                        End If
                    End If
                End If

                'Load the server address hybrid props
                If m_HasServerAddress Then
                    If Not dbAccess.HybridProps_GetItem(m_MacNum, ServerItem) Then
                        LoadOK = False
                    Else
                        txtAppServerAddr.Text = ServerItem.AppServerAddr
                        ' A port of zero or less is shown as an empty box rather than "0".
                        txtAppServerPort.Text = CStr(If(ServerItem.AppServerPort > 0, ServerItem.AppServerPort, ""))
                    End If
                End If

                'Load the SNMP setting
                If m_AllowSNMP Then
                    ' SNMP state is read only for devices that allow SNMP; otherwise the checkbox
                    ' keeps its default and stays hidden.
                    If Not dbAccess.SNMP_GetItem(m_MacNum, SnmpItem) Then
                        LoadOK = False
                    Else
                        chkSNMP.Checked = SnmpItem.SnmpEnabled
                    End If
                End If

                'Retrieve the advanced syslog data
                If SyslogAdvanced AndAlso DEVINFO(m_DevType).HasSyslog Then
                    ' Extended syslog values are shown even when their send options are off.
                    ' Undefined addresses are shown as empty boxes.
                    If Not dbAccess.Syslog_GetItem(SysLogItem, m_MacNum) Then
                        LoadOK = False
                    Else
                        chkSendUnicast.Checked = SysLogItem.UnicastCtl
                        chkSendMulticast.Checked = SysLogItem.MulticastCtl
                        chkSendTerminal.Checked = SysLogItem.TerminalCtl

                        If VoipDeviceInfo.DeviceSupport.IsDefinedAddress(SysLogItem.UnicastIP) Then
                            txtUnicastIP.Text = SysLogItem.UnicastIP
                        Else
                            txtUnicastIP.Text = ""
                        End If

                        If VoipDeviceInfo.DeviceSupport.IsDefinedAddress(SysLogItem.MulticastIP) Then
                            txtMulticastIP.Text = SysLogItem.MulticastIP
                        Else
                            txtMulticastIP.Text = ""
                        End If

                        txtMulticastPort.Text = CStr(SysLogItem.MulticastPort)
                        txtTTL.Text = CStr(SysLogItem.TTL)
                    End If
                End If
            End If

            ' Exceptions skip this line, and the Catch block reports False instead.
            RetVal = LoadOK

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            RetVal = False

        Finally
            ' Runs after success or failure: the transport falls back to value 0, the SNMP,
            ' syslog, STUN and DNS indicators are recomputed from the loaded values, and the form
            ' is marked unchanged before edits are tracked again.
            If Not SyslogTcpSet Then
                SelectComboByValue(cboSysLogDTransport, 0)
            End If

            SetSNMPState()
            SetSyslogError()
            SetStunServerState()
            SetDNSMessageState()
            SetChangedState(False)
            m_IgnoreClicks = False
        End Try

        Return RetVal
    End Function

    '-----------------------------------
    '  Saves data onto form
    '-----------------------------------
    Public Function SaveData(ByRef MsgShown As Boolean) As Boolean
        ' Saves pending edits. It returns True at once when nothing changed. Otherwise it
        ' validates through VerifyData, builds the network, syslog and SNMP records, and writes
        ' them, along with host names, routing, supervision and cache updates, in one transaction.
        ' Any failure rolls the whole transaction back. MsgShown tells the caller whether a
        ' message has already been shown.
        Dim RetVal As Boolean
        Dim Result As Boolean
        Dim Saved As Boolean
        Dim DHCPChanged As Boolean
        Dim VlanChanged As Boolean
        Dim IPListChanged As Boolean
        Dim HostNameChanged As Boolean
        Dim NameSynchUpdate As Boolean
        Dim CodeSynchUpdate As Boolean
        Dim ModeSynchUpdate As Boolean
        Dim ViewSmdrReady As Boolean
        Dim ClearIgnored As Boolean
        Dim Value As String
        Dim PortValue As String
        Dim NewHost As String = ""
        Dim NewDomain As String = ""
        Dim CacheIP As String = ""
        Dim ServerAddress As String
        Dim ServerPort As Integer
        Dim ErrMsg As String = ""
        Dim NewEditIP As String = ""
        Dim NewCurrentIP As String = ""
        Dim OldCurrentIP As String = ""
        Dim NameSynchList As List(Of String) = Nothing
        Dim CodeSynchList As List(Of String) = Nothing
        Dim ModeSynchList As List(Of String) = Nothing
        Dim MacSynchList As List(Of String) = Nothing

        Dim BoxData As dbBox = Nothing
        Dim SyslogData As dbSyslog = Nothing
        Dim NetData As dbNetwork = Nothing
        Dim SnmpData As dbSNMP = Nothing
        Dim VlanData As dbVLAN = Nothing

        Try
            Saved = False
            RetVal = True
            MsgShown = False
            ViewSmdrReady = False
            ClearIgnored = False
            HostNameChanged = False
            DHCPChanged = False
            ServerAddress = ""
            ServerPort = 0

            ' The local copies shadow the properties, so both values are read once and stay fixed
            ' for the whole save.
            Dim AllowDNS As Boolean = Me.AllowDNS
            Dim AllowHostName As Boolean = Me.AllowHost
            ' EnforceLen is passed to both static-cache calls near the end of the save.
            Dim EnforceLen As Integer = GetEnforceCodeLength()

            ' With no pending changes the save counts as successful, which lets sub-dialog buttons
            ' open immediately.
            If Not m_InfoChanged Then
                Saved = True

            Else
                ' A validation failure or a declined prompt stops here; Saved stays False, and
                ' MsgShown reports whether a message was already shown.
                If Not VerifyData(MsgShown, ClearIgnored) Then
                    RetVal = False
                Else
                    Me.Cursor = Cursors.WaitCursor

                    If RetVal Then
                        ' An undefined device version makes the save fail without its own message,
                        ' so ApplyChanges shows the generic one.
                        If Not VersFuncs.VersionIsDefined(m_VersObj) Then
                            RetVal = False
                        ElseIf DEVINFO(m_DevType).SeparateHost.HasFeature(m_VersObj) Then
                            ' When SeparateHost applies, the name comparison below is skipped, so
                            ' HostNameChanged stays False and no synch lists are built for a name
                            ' change.
                            ViewSmdrReady = True
                        End If
                    End If

                    If RetVal And AllowHostName Then
                        NewHost = txtHostName.Text
                        ' The domain is stored only when a host name is present; a blank host
                        ' saves a blank domain.
                        If Len(NewHost) > 0 Then NewDomain = txtDomainName.Text

                        'Check for a name change to force a synch
                        If Not ViewSmdrReady Then
                            ' The stored host name is compared with StrComp in the default
                            ' comparison mode. A difference sets HostNameChanged, which triggers
                            ' the name-synch updates inside the transaction.
                            RetVal = dbAccess.Boxes_GetItem(BoxData, m_MacNum)
                            If Not RetVal Then
                                'Unable to retrieve data
                            ElseIf StrComp(NewHost, BoxData.HostName) <> 0 Then
                                HostNameChanged = True
                            End If
                        End If
                    End If

                    If RetVal Then
                        RetVal = dbAccess.Network_GetItem(NetData, m_MacNum)
                        If Not RetVal Then
                            'Unable to retrieve data
                        Else
                            NetData.MacNum = m_MacNum

                            'Keep the current addresses.  EditIP can only be zero
                            'if the device is set for DHCP.
                            If NetData.EditDHCP Then
                                NewEditIP = "0.0.0.0"
                                OldCurrentIP = dbAccess.Boxes_GetIPAddress(m_MacNum)
                            Else
                                NewEditIP = NetData.EditIP
                                OldCurrentIP = NetData.EditIP
                            End If

                            'Set the network data values
                            If m_AllowNetChange Then
                                'Manage the DHCP and the fallback address
                                If chkDHCP.Checked Then
                                    ' VerifyData already refuses DHCP on devices that ignore it,
                                    ' so this branch only fails the save silently if that check
                                    ' was skipped.
                                    If DEVINFO(m_DevType).IgnoresDHCP Then
                                        'Error data load, shouldn't be possible
                                        RetVal = False
                                    ElseIf Not NetData.EditDHCP Then
                                        ' Static values are cleared only when switching into DHCP;
                                        ' a record that is already on DHCP is left as it was.
                                        NetData.EditDHCP = True
                                        NetData.EditIP = "0.0.0.0"
                                        NetData.NetMask = "0.0.0.0"
                                        NetData.Gateway = ""
                                        NetData.DNS1 = ""
                                        NetData.DNS2 = ""
                                    End If

                                Else
                                    ' The boxes already hold the trimmed and normalized values
                                    ' that VerifyData wrote back into them.
                                    NetData.EditDHCP = False
                                    NetData.EditIP = txtIPAddr.Text
                                    NetData.NetMask = GetSelectedNetMask()
                                    NetData.Gateway = txtGateway.Text

                                    ' Without DNS control the stored DNS servers are cleared
                                    ' instead of kept.
                                    If AllowDNS Then
                                        NetData.DNS1 = txtDNS1.Text
                                        NetData.DNS2 = txtDNS2.Text
                                    Else
                                        NetData.DNS1 = ""
                                        NetData.DNS2 = ""
                                    End If
                                End If
                            End If

                            'Set the SIPExternIP
                            NetData.SIPExternIP = ""
                            ' Cleared first, then set only for a defined address on a device
                            ' version with the SIP SDP NAT feature. A blank or unsupported field
                            ' saves an empty value.
                            If VoipDeviceInfo.DeviceSupport.IsDefinedAddress(txtSIPExternIP.Text) AndAlso _
                               DEVINFO(m_DevType).SIPExternIP.HasFeature(m_VersObj) Then
                                NetData.SIPExternIP = txtSIPExternIP.Text
                            End If

                            'Set the Stun Server
                            NetData.StunServer = ""
                            ' STUN follows the same rule as SIP SDP NAT: empty unless the address
                            ' is defined and the version has the feature.
                            If VoipDeviceInfo.DeviceSupport.IsDefinedAddress(txtStunServer.Text) AndAlso _
                               DEVINFO(m_DevType).StunServer.HasFeature(m_VersObj) Then
                                NetData.StunServer = txtStunServer.Text
                            End If
                            NetData.Beacon = chkBeacon.Checked

                            'Set the LLMNR/Resolver state
                            If m_AllowLLMNR Then
                                ' When LLMNR is not offered, the stored value is forced to True.
                                NetData.LLMNR = chkLLMNR.Checked
                            Else
                                NetData.LLMNR = True
                            End If

                            'Set the standard syslog values and reset the advanced values
                            NetData.SysLogD = False
                            ' The standard syslog fields are reset before each save. Only the
                            ' normal panel path writes them back; Use848Values devices keep these
                            ' defaults and store their syslog in the separate record.
                            NetData.SysLogDIP = ""
                            NetData.SysLogDPort = DEF_SYSLOG_PORT
                            NetData.SyslogDTransport = 0

                            If DEVINFO(m_DevType).HasSyslog Then
                                If Not DEVINFO(m_DevType).Use848Values Then
                                    If chkSysLogD.Checked Then
                                        NetData.SysLogD = True
                                        NetData.SysLogDIP = txtSysLogDIP.Text

                                        If m_AllowSyslogTcp Then
                                            ' CInt is safe here because VerifyData has already
                                            ' replaced a blank port with the default and
                                            ' range-checked any typed value.
                                            NetData.SysLogDPort = CInt(txtSysLogDPort.Text)
                                            NetData.SyslogDTransport = CType(cboSysLogDTransport.SelectedItem, clsItemForList).ItemVal
                                        End If
                                    End If

                                Else
                                    ' A missing record is replaced by a new one, which is saved by
                                    ' Syslog_Update later in the transaction.
                                    If Not dbAccess.Syslog_GetItem(SyslogData, m_MacNum) Then
                                        SyslogData = New dbSyslog
                                    End If

                                    'Set the syslog values
                                    SyslogData.MacNum = m_MacNum
                                    ' Val followed by CInt turns the TTL text, already checked as
                                    ' 1 to 255 by VerifyData, into a number.
                                    SyslogData.TTL = CInt(Val(txtTTL.Text))

                                    SyslogData.TerminalCtl = chkSendTerminal.Checked

                                    'Set the unicast address
                                    Value = txtUnicastIP.Text

                                    If chkSendUnicast.Checked Then
                                        SyslogData.UnicastCtl = True
                                        SyslogData.UnicastIP = Value

                                    Else
                                        SyslogData.UnicastCtl = False
                                        If Len(Value) = 0 Then
                                            SyslogData.UnicastIP = "0.0.0.0"
                                        ElseIf ValidIPString(Value) Then
                                            SyslogData.UnicastIP = Value
                                        ElseIf Len(SyslogData.UnicastIP) = 0 Then
                                            SyslogData.UnicastIP = "0.0.0.0"
                                        End If
                                    End If

                                    'Set the multicast values
                                    Value = txtMulticastIP.Text
                                    PortValue = txtMulticastPort.Text

                                    ' Multicast follows the same rule as unicast, using
                                    ' ValidMulticast. When sending is off, the port is updated
                                    ' only if the typed value passes ValidPort; otherwise the
                                    ' stored port is kept.
                                    If chkSendMulticast.Checked Then
                                        SyslogData.MulticastCtl = True
                                        SyslogData.MulticastIP = Value
                                        SyslogData.MulticastPort = CInt(Val(PortValue))

                                    Else
                                        SyslogData.MulticastCtl = False
                                        If Len(Value) = 0 Then
                                            SyslogData.MulticastIP = "0.0.0.0"
                                        ElseIf ValidMulticast(Value) Then
                                            SyslogData.MulticastIP = Value
                                        ElseIf Len(SyslogData.MulticastIP) = 0 Then
                                            SyslogData.MulticastIP = "0.0.0.0"
                                        End If

                                        If ValidPort(PortValue) Then
                                            SyslogData.MulticastPort = CInt(Val(PortValue))
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If

                    ' Without a server address the port stays 0, so a blank address clears both
                    ' values when HybridProps_SetAppServer runs.
                    If RetVal AndAlso m_HasServerAddress Then
                        ServerAddress = Trim(txtAppServerAddr.Text)
                        If ServerAddress.Length > 0 Then
                            ServerPort = CInt(Val(Trim(txtAppServerPort.Text)))
                        End If
                    End If

                    'Save the SNMP data
                    If RetVal AndAlso m_AllowSNMP Then
                        ' A device without an SNMP record gets one built with InitDefaults before
                        ' the checkbox value is applied.
                        If Not dbAccess.SNMP_GetItem(m_MacNum, SnmpData) Then
                            SnmpData = New dbSNMP
                            InitDefaults(SnmpData)
                            SnmpData.MacNum = m_MacNum
                        End If

                        SnmpData.SnmpEnabled = chkSNMP.Checked
                    End If

                    If RetVal Then
                        ' Everything from here to the commit runs inside one transaction. Each
                        ' step runs only while RetVal is True, and a single failure leads to the
                        ' rollback below.
                        RetVal = CType(dbAccess, VoipDataAccess.AccessHost).Transaction_Begin(ErrMsg)
                        If RetVal Then
                            'Set the new device IP
                            If NetData.EditDHCP Then
                                NewCurrentIP = "0.0.0.0"
                            Else
                                NewCurrentIP = NetData.EditIP
                            End If

                            'Update the host name and domain name
                            If RetVal AndAlso m_AllowNetChange AndAlso AllowHostName Then
                                ' Host and domain are written only on changeable networks whose
                                ' device type does not ignore host names.
                                RetVal = dbAccess.Boxes_SetHostNames(m_MacNum, NewHost, NewDomain)

                                If RetVal Then
                                    If HostNameChanged Then
                                        ' Renaming the box reports which dependent lists must be
                                        ' resent. Each flag then marks every affected device as
                                        ' needing an update for that condition and fills the list
                                        ' that the main form uses after the commit.
                                        RetVal = dbAccess.Boxes_SetNameWithSynch(m_MacNum, NewHost, _
                                                                                 NameSynchUpdate, CodeSynchUpdate, ModeSynchUpdate)
                                        If Not RetVal Then
                                            'Report error
                                        Else
                                            If NameSynchUpdate AndAlso Not dbAccess.Boxes_SetUpdateRequiredForDevCondition(DevConditionTypes.BoxList, _
                                                                                                                          NameSynchList) Then
                                                RetVal = False
                                            End If

                                            If CodeSynchUpdate AndAlso Not dbAccess.Boxes_SetUpdateRequiredForDevCondition(DevConditionTypes.CodeList, _
                                                                                                                          CodeSynchList) Then
                                                RetVal = False
                                            End If

                                            If ModeSynchUpdate AndAlso Not dbAccess.Boxes_SetUpdateRequiredForDevCondition(DevConditionTypes.SIPAddressList, _
                                                                                                                          ModeSynchList) Then
                                                RetVal = False
                                            End If
                                        End If
                                    End If
                                End If
                            End If

                            'Save the App Server IP
                            If RetVal AndAlso m_HasServerAddress Then
                                RetVal = dbAccess.HybridProps_SetAppServer(m_MacNum, ServerAddress, ServerPort)
                            End If

                            'Save network settings that are available to view
                            If RetVal Then
                                ' Stores the network record. The second argument tells the data
                                ' layer whether the editable addressing fields came from this
                                ' form.
                                RetVal = dbAccess.Network_UpdateBoxData(NetData, m_AllowNetChange)
                            End If
                            ' A static address makes any DHCP fallback setting obsolete. When the
                            ' reset changes something, Result sets DHCPChanged so the main display
                            ' is refreshed after the commit.
                            If RetVal AndAlso m_AllowNetChange AndAlso Not NetData.EditDHCP Then
                                Result = False
                                RetVal = dbAccess.Network_ResetDhcpFallback(m_MacNum, Result)
                                If Not RetVal Then
                                    'Error report
                                ElseIf Result Then
                                    DHCPChanged = True 'Refresh lookup table
                                End If
                            End If

                            'Clear the DHCP lookup values for this device
                            If RetVal AndAlso m_AllowNetChange AndAlso m_AllowVLAN AndAlso Not NetData.EditDHCP Then
                                ' For VLAN-capable devices on static addressing, VLAN assignment
                                ' from DHCP is switched off. VlanChanged also decides later
                                ' whether the VLAN button loses its colour.
                                RetVal = dbAccess.VLAN_UpdateDHCP(m_MacNum, False, VlanChanged)
                                If Not RetVal Then
                                    'Error report
                                ElseIf VlanChanged Then
                                    DHCPChanged = True 'Refresh lookup table
                                End If
                            End If

                            'Reset the device IP for Sample installations
                            If RetVal AndAlso m_AllowNetChange Then
                                ' Sample devices are never reached on the network, so their active
                                ' address is set directly to the new address whenever it is
                                ' defined.
                                If DeviceInfo.IsSampleDevice(m_MacNum) Then
                                    If VoipDeviceInfo.DeviceSupport.IsDefinedAddress(NewCurrentIP) AndAlso Not dbAccess.Boxes_SetActiveIPAddr(m_MacNum, NewCurrentIP) Then RetVal = False
                                End If
                            End If

                            'Reset the device lists when the IP address changes
                            If RetVal AndAlso m_AllowNetChange Then
                                ' When the box list entry for this device changes address, every
                                ' device affected by the BoxListIP condition is marked for update,
                                ' and MacSynchList is kept for the main form.
                                RetVal = dbAccess.BoxList_UpdateIPAddr(m_MacNum, NewCurrentIP, IPListChanged)
                                If Not RetVal Then
                                    'Error report
                                ElseIf IPListChanged Then
                                    RetVal = dbAccess.Boxes_SetUpdateRequiredForDevCondition(DevConditionTypes.BoxListIP, _
                                                                                             MacSynchList)
                                End If
                            End If

                            'Update the supervision table for this device
                            If RetVal AndAlso m_AllowNetChange Then
                                Result = False
                                ' Supervision entries are moved from the previous edit address to
                                ' the new current address.
                                RetVal = dbAccess.RelaySupervise_Modify(NewCurrentIP, NewEditIP, Result)

                                If Not RetVal Then
                                    'Error Report
                                ElseIf Result Then
                                    DHCPChanged = True 'Refresh lookup table
                                End If
                            End If

                            'Update the route table for this device
                            If RetVal AndAlso m_AllowNetChange Then
                                Result = False
                                ' Route entries are moved from the old current address to the new
                                ' one. A change sets DHCPChanged so the display is refreshed.
                                RetVal = dbAccess.Devices_UpdateRouteAddress(NewCurrentIP, OldCurrentIP, Result)

                                If Not RetVal Then
                                    'Error Report
                                ElseIf Result Then
                                    DHCPChanged = True 'Refresh lookup table
                                End If
                            End If

                            'Remove this IP from the ignored table
                            If RetVal Then
                                ' The address is removed from the ignored table only when the user
                                ' accepted a possible duplicate that the box search had flagged,
                                ' and only when the address is defined.
                                If ClearIgnored AndAlso _
                                   VoipDeviceInfo.DeviceSupport.IsDefinedAddress(NewCurrentIP) AndAlso _
                                   Not dbAccess.Boxes_ClearIgnoredIP(NewCurrentIP) Then
                                    RetVal = False
                                End If
                            End If

                            'Update the cache in the Route interface
                            If RetVal AndAlso m_AllowNetChange Then
                                ' The static cache is adjusted only when an address for the cache
                                ' can be found. Its return value does not fail the save; only its
                                ' Result flag matters.
                                If dbAccess.Devices_GetIPForCache(m_MacNum, False, CacheIP) Then
                                    Result = False
                                    dbAccess.StaticCache_ModifyForNetwork(m_MacNum, m_DevType, m_FeatSet, m_VersObj, CacheIP, EnforceLen, Result)
                                    If Result Then
                                        DHCPChanged = True
                                    End If
                                End If
                            End If

                            'Rebuild the cache if the device IP changed
                            If RetVal AndAlso m_AllowNetChange AndAlso NewCurrentIP <> NewEditIP Then
                                Result = False
                                dbAccess.StaticCache_Build(Result, False, EnforceLen)
                                If Result Then
                                    DHCPChanged = True
                                End If
                            End If

                            'Save the Syslog values
                            If RetVal AndAlso DEVINFO(m_DevType).HasSyslog AndAlso _
                               DEVINFO(m_DevType).Use848Values AndAlso Not dbAccess.Syslog_Update(SyslogData) Then
                                ' Use848Values devices with syslog save their separate syslog
                                ' record here; a failed update aborts the transaction.
                                RetVal = False
                            End If

                            'Save the SNMP data
                            If RetVal AndAlso m_AllowSNMP Then
                                ' SnmpData is built earlier whenever SNMP is allowed, so Nothing
                                ' here means that step did not run, and the save fails.
                                If SnmpData Is Nothing Then
                                    RetVal = False
                                ElseIf Not dbAccess.SNMP_AddEdit(SnmpData) Then
                                    RetVal = False
                                End If
                            End If

                            If RetVal Then
                                ' Marks the device as needing its settings sent. After the commit,
                                ' the main form is told the same through SetUpdateRequired.
                                If Not dbAccess.Boxes_SetUpdateRequired(True, m_MacNum) Then
                                    RetVal = False
                                End If
                            End If

                            ' Rollback undoes every write made since Transaction_Begin. Saved
                            ' stays False, and ApplyChanges shows its generic message unless
                            ' VerifyData already showed one.
                            If Not RetVal Then
                                CType(dbAccess, VoipDataAccess.AccessHost).Transaction_Rollback()
                            Else
                                ' The commit result alone decides success; screen updates follow
                                ' only after a successful commit.
                                Saved = CType(dbAccess, VoipDataAccess.AccessHost).Transaction_Commit()
                                If Saved Then
                                    'Set up DHCP and Fallback for refresh
                                    If (m_AllowFallback Or m_AllowVLAN) AndAlso m_CurrDHCP <> NetData.EditDHCP Then DHCPChanged = True
                                    ' A DHCP state change on a device with fallback or VLAN also
                                    ' sets DHCPChanged for a full refresh, and the stored state is
                                    ' updated so the next save compares against it.
                                    m_CurrDHCP = NetData.EditDHCP
                                    frmMaine.DefInstance.SetUpdateRequired(True, m_MacNum)
                                    SetChangedState(False)

                                    ' A static save clears the fallback button's colour; the VLAN
                                    ' button is reset only when VLAN assignment changed and VLAN
                                    ' is now disabled.
                                    If Not NetData.EditDHCP Then cmdFallback.ForeColor = SystemColors.ControlText
                                    If VlanChanged AndAlso dbAccess.VLAN_GetItem(m_MacNum, VlanData) AndAlso Not VlanData.IsEnabled Then cmdVLAN.ForeColor = SystemColors.ControlText

                                    'Update the box info on screen
                                    If m_AllowNetChange Then
                                        ' Once a device that ignores DHCP is saved with static
                                        ' addressing, the unsupported DHCP checkbox and fallback
                                        ' button are hidden again.
                                        If DEVINFO(m_DevType).IgnoresDHCP AndAlso Not NetData.EditDHCP Then
                                            cmdFallback.Visible = False
                                            chkDHCP.Visible = False
                                            chkDHCP.Text = "Use DHCP:"
                                            chkDHCP.ForeColor = SystemColors.ControlText
                                        End If

                                        ' These targeted list updates run only when no full
                                        ' refresh is pending; otherwise RefreshDisplay at the end
                                        ' covers the main form.
                                        If HostNameChanged And Not DHCPChanged Then
                                            frmMaine.DefInstance.UpdateBoxDesc(m_MacNum, NewHost)
                                            If NameSynchUpdate Then frmMaine.DefInstance.SetListUpdateRequired(True, NameSynchList)
                                            If CodeSynchUpdate Then frmMaine.DefInstance.SetListUpdateRequired(True, CodeSynchList)
                                            If ModeSynchUpdate Then frmMaine.DefInstance.SetListUpdateRequired(True, ModeSynchList)
                                        End If

                                        If IPListChanged And Not DHCPChanged Then frmMaine.DefInstance.SetListUpdateRequired(True, MacSynchList)

                                        'Flag IP as used
                                        If VoipDeviceInfo.DeviceSupport.IsDefinedAddress(NewCurrentIP) Then
                                            ' A defined new address is removed from the shared
                                            ' ADD_SUPER_IPS collection.
                                            ADD_SUPER_IPS.Remove(NewCurrentIP)
                                        End If
                                    End If

                                    If DHCPChanged Then frmMaine.DefInstance.RefreshDisplay(False, True, True, False, True)
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            ' The result reflects only the commit: an unchanged form returns True, and a failed
            ' validation or write returns False.
            RetVal = Saved

        Catch ex As Exception
            RetVal = False
            ' An exception rolls back and returns Saved, which is True only when the commit
            ' completed before the exception.
            CType(dbAccess, VoipDataAccess.AccessHost).Transaction_Rollback(ErrMsg)
            Trace.WriteLine(ex.ToString)
            RetVal = Saved

        Finally
            Me.Cursor = Cursors.Default
        End Try

        Return RetVal
    End Function

    '-----------------------------------
    '  Monitors changes to the data
    '  displayed on the form
    '-----------------------------------
    Private Function SetChangedState(ChangedState As Boolean) As Boolean
        ' Keeps three things in step: the main form's pending-changes flag, the Apply and Cancel
        ' buttons, and m_InfoChanged, which SaveData checks to decide whether anything needs
        ' saving.
        Dim RetVal As Boolean

        Try
            frmMaine.DefInstance.SetChangesPending(ChangedState)
            cmdApply.Enabled = ChangedState
            cmdCancel.Enabled = ChangedState
            m_InfoChanged = ChangedState
            RetVal = True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            RetVal = False
        End Try

        Return RetVal
    End Function

    '-----------------------------------
    '  Hides or displays DNS entry
    '  errors on the screen
    '-----------------------------------
    Private Sub SetDNSMessageState()
        ' Shows the DNS warning picture while static addressing is in use and either DNS box has
        ' text, narrowing both boxes so the picture fits. Example: DHCP on with DNS1 filled hides
        ' the picture and restores normal widths.
        Dim SetErrMsg As Boolean = False

        Try
            If m_AllowNetChange AndAlso AllowDNS AndAlso Not chkDHCP.Checked Then
                If txtDNS1.Text <> "" Or txtDNS2.Text <> "" Then SetErrMsg = True
            End If

            ' Without a positive short width, the boxes keep their normal width even while the
            ' picture is shown.
            If SetErrMsg AndAlso m_ShortDNSWidth > 0 Then
                txtDNS1.Width = m_ShortDNSWidth
                txtDNS2.Width = m_ShortDNSWidth
            Else
                txtDNS1.Width = m_NormFieldWidth
                txtDNS2.Width = m_NormFieldWidth
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            ' Visibility is set in Finally, so the picture still matches SetErrMsg when resizing
            ' throws.
            pbDNSInfo.Visible = SetErrMsg
        End Try
    End Sub

    Private Sub SetSNMPState()
        Try
            ' The SNMP settings button is usable only when SNMP is both allowed for this device
            ' and ticked.
            If m_AllowSNMP AndAlso chkSNMP.Checked Then
                cmdSNMP.Enabled = True
            Else
                cmdSNMP.Enabled = False
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub SetStunServerState()
        Try
            ' The STUN field is shown only when it holds text. A device with no stored STUN value
            ' never shows it, and the field stays visible after being cleared until the next
            ' reload.
            If String.IsNullOrWhiteSpace(Trim(txtStunServer.Text)) Then
                lblStunServer.Visible = False
                txtStunServer.Visible = False
            Else
                lblStunServer.Visible = True
                txtStunServer.Visible = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub SetupButtonImages()
        Try
            ' Chooses the large or small icon set for buttons, the DNS warning picture and the
            ' error icon from the scaler's current factor.
            If m_Scaler.UseLargeImages Then
                cmdApply.Image = My.Resources.ApplyLarge
                cmdCancel.Image = My.Resources.CancelLarge
                cmdSyslogHistory.Image = My.Resources.SMDR_Large
                pbDNSInfo.Image = My.Resources.WarningLarge
                ErrorProvider1.Icon = My.Resources.WarnIconLarge
            Else
                cmdApply.Image = My.Resources.ApplySmall
                cmdCancel.Image = My.Resources.CancelSmall
                cmdSyslogHistory.Image = My.Resources.SMDR_Small
                pbDNSInfo.Image = My.Resources.WarningSmall
                ErrorProvider1.Icon = My.Resources.WarnIconSmall
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    '-----------------------------------
    '  Shows errors if the IP addresses
    '  for Syslog and Device overlap
    '-----------------------------------
    Private Sub SetSyslogError()
        ' Flags a syslog target that equals the device's own address. The device address is
        ' m_ActiveIP for fixed networks and for DHCP, and otherwise the typed IP. The target is
        ' the unicast box for Use848Values devices and the daemon box for others. With an error,
        ' the box narrows to make room for the icon.
        Dim ActiveIp As String = ""
        Dim SyslogEnabled As Boolean
        Dim IsEditIp As Boolean

        Try
            ' Nothing is done until LoadData has set a device type; DEVINFO would otherwise be
            ' indexed with -1.
            If m_DevType >= 0 Then
                'Determine which address to compare against
                If Not m_AllowNetChange Then
                    ActiveIp = m_ActiveIP

                ElseIf chkDHCP.Checked AndAlso Not DEVINFO(m_DevType).IgnoresDHCP Then
                    ' DHCP counts only when the device supports it. A stored but unsupported DHCP
                    ' setting falls through to the typed address.
                    ActiveIp = m_ActiveIP

                Else
                    IsEditIp = True
                    ActiveIp = Trim(txtIPAddr.Text)
                End If

                'Setup vars for IP comparison check
                Dim UseFullSyslog As Boolean
                Dim SettingValue As String
                Dim BoxWidth As Integer
                Dim SettingBox As TextBox

                ' UseFullSyslog is true when the matching send option is checked; without it, the
                ' comparison cannot flag an error.
                If DEVINFO(m_DevType).Use848Values Then
                    UseFullSyslog = chkSendUnicast.Checked
                    SettingBox = txtUnicastIP
                    SettingValue = Trim(SettingBox.Text)
                    BoxWidth = m_NormFieldWidth
                Else
                    UseFullSyslog = chkSysLogD.Checked
                    SettingBox = txtSysLogDIP
                    SettingValue = Trim(SettingBox.Text)
                    ' The restored width must match the layout LoadData chose, which is short when
                    ' port and transport share the row.
                    If m_AllowSyslogTcp Then
                        BoxWidth = m_ShortSyslogWidth
                    Else
                        BoxWidth = m_NormFieldWidth
                    End If
                End If

                'Verify the address
                If Not String.IsNullOrWhiteSpace(SettingValue) AndAlso DEVINFO(m_DevType).HasSyslog Then
                    ' The error needs a non-blank target on a syslog device, the send option
                    ' checked, an exact string match with the device address, and a defined
                    ' address, so blank or undefined values never match.
                    If UseFullSyslog AndAlso SettingValue = ActiveIp AndAlso VoipDeviceInfo.DeviceSupport.IsDefinedAddress(SettingValue) Then
                        SyslogEnabled = True
                    End If
                End If

                'Flag if previously set
                If UseFullSyslog And SyslogEnabled Then
                    Dim PadLen As Integer
                    ' The icon allowance is 32 pixels in large-image mode and 16 otherwise, plus
                    ' ERROR_PADDING. Example: small mode with a 200-pixel box leaves 179.
                    If m_Scaler.UseLargeImages Then
                        PadLen = 32
                    Else
                        PadLen = 16
                    End If

                    SettingBox.Width = BoxWidth - PadLen - ERROR_PADDING

                    If IsEditIp Then
                        ErrorProvider1.SetError(SettingBox, "Syslog address is set to the same value as the entered device IP address.")
                    Else
                        ErrorProvider1.SetError(SettingBox, "Syslog address is set to the same value as the current device IP address.")
                    End If
                Else
                    SettingBox.Width = BoxWidth
                    ' An empty string clears the error icon for the box.
                    ErrorProvider1.SetError(SettingBox, String.Empty)
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Checks every editable field, one at a time. Later checks are skipped once ErrMsg is set, so
    ''' only the first error is shown, and focus moves to the offending box. With no errors it asks
    ''' the conflict questions for DHCP, VLAN and duplicate addresses. MsgShown tells the caller a
    ''' message was shown, and ClearIgnored tells SaveData to drop the address from the ignored
    ''' table.
    ''' </summary>
    Private Function VerifyData(ByRef MsgShown As Boolean, ByRef ClearIgnored As Boolean) As Boolean
        Dim RetVal As Boolean
        Dim AddrResult As IPHOST_TYPE
        Dim Idx As Integer
        Dim ErrMsg As String

        Dim ConfigMsg As String = ""
        Dim EditIP As String = ""
        Dim EditMask As String = ""
        Dim EditGateway As String = ""
        Dim EditHost As String = ""
        Dim EditDomain As String = ""
        Dim PeerHost As String = ""
        Dim PeerDomain As String = ""
        Dim EditPort As String
        Dim DupParts() As String

        Dim AddrOK As Boolean
        Dim IPAddrAllowed As Boolean
        Dim HostAllowed As Boolean
        Dim CheckComplete As Boolean
        Dim DefaultIpInUse As Boolean
        Dim ItemLen As Integer
        Dim CheckStr As String
        Dim ValueErrBox As Control = Nothing

        Dim FailoverItem As dbFailover = Nothing
        Dim VlanItem As dbVLAN = Nothing

        Try
            ' Validation reads the database several times, so a wait cursor is shown; each message
            ' and prompt resets it first.
            Me.Cursor = Cursors.WaitCursor

            RetVal = False
            MsgShown = False
            CheckComplete = False
            DefaultIpInUse = False
            ClearIgnored = False

            ' IPAddrAllowed controls only the DNS checks below.
            IPAddrAllowed = AllowDNS
            HostAllowed = AllowHost
            ErrMsg = ""

            'Retrieve the failover data and check the hostname
            If m_AllowNetChange Then
                ' A failed failover lookup stops validation, because the peer-name and
                ' peer-address checks need it. Devices without failover skip the lookup, and
                ' FailoverItem stays Nothing.
                If ErrMsg = "" AndAlso DEVINFO(m_DevType).HasFailover AndAlso Not dbAccess.Failover_GetItem(FailoverItem, m_MacNum) Then
                    ErrMsg = "The validity of the entered settings could not be determined."
                End If

                'Verify HostName and DomainName
                If ErrMsg = "" And HostAllowed Then
                    ' Trimmed values are written back to the boxes, so SaveData stores exactly
                    ' what was checked.
                    EditHost = Trim(txtHostName.Text)
                    txtHostName.Text = EditHost
                    If Len(EditHost) = 0 Then
                        EditDomain = ""
                        txtDomainName.Text = ""
                    Else
                        'Verify the HostName
                        If Not ValidHostNameSection(EditHost, m_AddrStyle, False, ErrMsg, "", False) Then
                            ' The helper may supply its own reason in ErrMsg; the generic text is
                            ' used only when it leaves ErrMsg empty.
                            If Len(ErrMsg) = 0 Then ErrMsg = "The Host Name that was entered is not valid."
                            ValueErrBox = txtHostName
                        End If

                        'Verify the Domain Name
                        If ErrMsg = "" Then
                            EditDomain = Trim(txtDomainName.Text)
                            txtDomainName.Text = EditDomain
                            If Len(EditDomain) > 0 Then

                                ' Each dot-separated label is checked on its own. For example,
                                ' "corp.example" is checked as "corp" and "example", and "a..b"
                                ' has an empty middle label that is checked as well.
                                DupParts = Split(EditDomain, ".")
                                If DupParts.Length = 0 Then
                                    EditDomain = ""
                                    txtDomainName.Text = ""
                                Else
                                    'Verify each part
                                    For Idx = 0 To DupParts.Length - 1
                                        If Not ValidHostNameSection(DupParts(Idx), m_AddrStyle, True, ErrMsg, "", False) Then
                                            If Len(ErrMsg) = 0 Then ErrMsg = "The Domain Name that was entered is not valid."
                                            ValueErrBox = txtDomainName
                                        End If

                                        If Len(ErrMsg) > 0 Then Exit For
                                    Next

                                    If ErrMsg = "" Then
                                        ' The combined limit is 63 under ShortHost and 255
                                        ' otherwise.
                                        If m_AddrStyle = AddrStyles.ShortHost Then
                                            ItemLen = 63
                                        Else
                                            ItemLen = 255
                                        End If

                                        ' Host and domain are joined by one dot. Under
                                        ' ShortHost a 20-character host with a 43-character
                                        ' domain gives 20 + 43 + 1 = 64 and is rejected.
                                        If Len(EditHost) + Len(EditDomain) + 1 > ItemLen Then
                                            ErrMsg = "The Host Name combined with the Domain Name cannot exceed " & CStr(ItemLen) & " characters."
                                            ValueErrBox = txtDomainName
                                        End If
                                    End If
                                End If
                            End If
                        End If

                        'Verify if name is already in use
                        If ErrMsg = "" Then
                            ' Rejects a host and domain pair that another device already uses.
                            If dbAccess.Boxes_HostNameIsUsed(m_MacNum, EditHost, EditDomain) Then
                                ErrMsg = "The entered Host / Domain is being used by another device."
                                ValueErrBox = txtHostName
                            End If
                        End If

                        'Check for failover host inuse
                        If ErrMsg = "" Then
                            ' Compares against the failover peer only on static addressing, and
                            ' without regard to case. Equal hosts conflict when either domain is
                            ' blank, or when both domains are present and equal. Example: "relay"
                            ' vs "RELAY" with blank domains is rejected.
                            If Not chkDHCP.Checked AndAlso FailoverItem IsNot Nothing AndAlso Len(FailoverItem.PeerHost) > 0 Then
                                If Not ExtractHostParts(FailoverItem.PeerHost, PeerHost, PeerDomain) Then
                                    ErrMsg = "The validity of the entered Host / Domain could not be determined."
                                Else
                                    AddrOK = True
                                    If StrComp(EditHost, PeerHost, CompareMethod.Text) = 0 Then
                                        If Len(EditDomain) > 0 And Len(PeerDomain) > 0 Then
                                            If StrComp(EditDomain, PeerDomain, CompareMethod.Text) = 0 Then _
                                                AddrOK = False
                                        Else
                                            AddrOK = False
                                        End If
                                    End If

                                    If Not AddrOK Then
                                        ErrMsg = "The entered Host / Domain is used by the peer failover device.  Please enter different values."
                                        ValueErrBox = txtHostName
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If

                ' On DHCP, all static field checks are skipped; the only network error possible
                ' here is a device that does not support DHCP.
                If chkDHCP.Checked Then
                    If DEVINFO(m_DevType).IgnoresDHCP Then
                        ErrMsg = "DHCP is not supported on this device.  Please enter a static address."
                        ValueErrBox = chkDHCP
                    End If

                Else
                    'Verify the network information
                    If ErrMsg = "" Then
                        CheckStr = Trim(txtIPAddr.Text)
                        ' The address must be a valid IP string. The FixIP result is written back
                        ' into the box and used for every conflict check that follows.
                        If ValidIPString(CheckStr) Then
                            EditIP = FixIP(CheckStr)
                            txtIPAddr.Text = EditIP
                        Else
                            ErrMsg = "A valid IP Address is required."
                            ValueErrBox = txtIPAddr
                        End If
                    End If

                    ' Use as a default address is recorded, not rejected. It later produces the
                    ' possible-duplicate question.
                    If ErrMsg = "" AndAlso dbAccess.Network_DefaultIpInUse(EditIP, m_MacNum) Then
                        DefaultIpInUse = True
                    End If

                    ' A duplicate with CheckComplete False is a hard error. When CheckComplete
                    ' comes back True, validation continues and the possible-duplicate question is
                    ' asked at the end.
                    If ErrMsg = "" AndAlso dbAccess.Boxes_IPAddressInUse(EditIP, m_MacNum, CheckComplete) AndAlso Not CheckComplete Then
                        'Flag duplicate IP if directly entered
                        ErrMsg = "The entered IP Address is in use by another device."
                        ValueErrBox = txtIPAddr
                    End If

                    'Check for failover IP and vip inuse
                    If ErrMsg = "" AndAlso FailoverItem IsNot Nothing Then
                        ' Any failover record is checked against this device's own address, so the
                        ' peer's address cannot be reused here.
                        If EditIP = FailoverItem.PeerIP Then
                            ErrMsg = "The entered IP Address is used by the peer failover device."
                            ValueErrBox = txtIPAddr
                        End If
                    End If

                    If ErrMsg = "" Then
                        If dbAccess.Failover_VirtualIPUsed(EditIP) Then
                            ErrMsg = "The entered IP Address is used as a virtual address by a failover system."
                            ValueErrBox = txtIPAddr
                        End If
                    End If

                    If ErrMsg = "" Then
                        ' Same rule as in the synch path: the device cannot take the address that
                        ' GetLocalIPAddress reports for this PC.
                        Dim HostAddr As IPAddress = clsNetInterface.GetLocalIPAddress()

                        If EditIP = HostAddr.ToString() Then
                            ErrMsg = "The entered IP Address cannot match the address of this PC."
                            ValueErrBox = txtIPAddr
                        End If
                    End If

                    If ErrMsg = "" Then
                        ' The selected mask must pass ValidSubnetMask; an empty selection fails
                        ' here. The message sets no focus target.
                        EditMask = GetSelectedNetMask()
                        If ValidSubnetMask(EditMask) Then
                            EditMask = FixIP(EditMask)
                        Else
                            ErrMsg = "A valid Subnet Mask is required."
                        End If
                    End If

                    If ErrMsg = "" Then
                        EditGateway = Trim(txtGateway.Text)
                        ' A blank gateway is allowed and saved as empty; a non-empty one is
                        ' normalized with FixIP and written back.
                        If Len(EditGateway) = 0 Then
                            EditGateway = ""
                            txtGateway.Text = ""
                        ElseIf ValidIPString(EditGateway) Then
                            EditGateway = FixIP(EditGateway)
                            txtGateway.Text = EditGateway
                        Else
                            ErrMsg = "The Gateway IP Address that was entered is invalid."
                            ValueErrBox = txtGateway
                        End If
                    End If

                    ' The combined IP, mask and gateway check reports its own reason through
                    ' ConfigMsg.
                    If ErrMsg = "" AndAlso Not Nortavio.Common.IPSupport.ValidNetworkConfig(EditIP, EditMask, EditGateway, ConfigMsg) Then
                        ErrMsg = ConfigMsg
                    End If

                    If ErrMsg = "" And IPAddrAllowed Then
                        ' DNS servers are optional. Valid entries are normalized with FixIP and
                        ' written back; anything else stops validation.
                        CheckStr = Trim(txtDNS1.Text)
                        If Len(CheckStr) = 0 Then
                            txtDNS1.Text = ""
                        ElseIf ValidIPString(CheckStr) Then
                            CheckStr = FixIP(CheckStr)
                            txtDNS1.Text = CheckStr
                        Else
                            ErrMsg = "The Preferred DNS Sever must be a valid IP Address or left blank."
                            ValueErrBox = txtDNS1
                        End If
                    End If

                    If ErrMsg = "" And IPAddrAllowed Then
                        CheckStr = Trim(txtDNS2.Text)
                        txtDNS2.Text = CheckStr
                        If Len(CheckStr) = 0 Then
                            txtDNS2.Text = ""
                        ElseIf ValidIPString(CheckStr) Then
                            CheckStr = FixIP(CheckStr)
                            txtDNS2.Text = CheckStr
                        Else
                            ErrMsg = "The Alternate DNS Sever must be a valid IP Address or left blank."
                            ValueErrBox = txtDNS2
                        End If
                    End If
                End If
            End If

            'Check the SIPExternIP
            If DEVINFO(m_DevType).SIPExternIP.HasFeature(m_VersObj) AndAlso ErrMsg = "" Then
                ' SIP SDP NAT accepts an IP address, normalized with FixIP, or a host name unless
                ' the style is IpOnly. Example: a host name under IpOnly gets the "valid IP
                ' Address or left blank" message.
                CheckStr = Trim(txtSIPExternIP.Text)

                If String.IsNullOrWhiteSpace(CheckStr) Then
                    txtSIPExternIP.Text = ""

                Else
                    AddrOK = False

                    If ValidNetAddress(CheckStr, m_AddrStyle, AddrResult) Then
                        If AddrResult = IPHOST_TYPE.IPAddr Then
                            AddrOK = True
                            txtSIPExternIP.Text = FixIP(CheckStr)
                        ElseIf AddrResult = IPHOST_TYPE.HostName And Not ServerIPOnly Then
                            AddrOK = True
                        End If
                    End If

                    If Not AddrOK Then
                        If ServerIPOnly Then
                            ErrMsg = "The SIP SDP NAT must be a valid IP Address or left blank."
                        Else
                            ErrMsg = "The SIP SDP NAT must be a valid IP Address or Host Name or left blank."
                        End If
                        ValueErrBox = txtSIPExternIP
                    End If
                End If
            End If

            'Check the Stun Server
            If DEVINFO(m_DevType).StunServer.HasFeature(m_VersObj) AndAlso ErrMsg = "" Then
                ' STUN uses the same acceptance rules and messages pattern as SIP SDP NAT. A blank
                ' value is allowed and stored as empty.
                CheckStr = Trim(txtStunServer.Text)

                If String.IsNullOrWhiteSpace(CheckStr) Then
                    txtStunServer.Text = ""

                Else
                    AddrOK = False

                    If ValidNetAddress(CheckStr, m_AddrStyle, AddrResult) Then
                        If AddrResult = IPHOST_TYPE.IPAddr Then
                            AddrOK = True
                            txtStunServer.Text = FixIP(CheckStr)
                        ElseIf AddrResult = IPHOST_TYPE.HostName And Not ServerIPOnly Then
                            AddrOK = True
                        End If
                    End If

                    If Not AddrOK Then
                        If ServerIPOnly Then
                            ErrMsg = "The Stun Server must be a valid IP Address or left blank."
                        Else
                            ErrMsg = "The Stun Server must be a valid IP Address or Host Name or left blank."
                        End If
                        ValueErrBox = txtStunServer
                    End If
                End If
            End If

            'Check the syslog values
            If DEVINFO(m_DevType).HasSyslog Then
                ' The two syslog layouts are checked differently: the normal daemon settings, or
                ' the Use848Values unicast, multicast, port and TTL fields.
                If Not DEVINFO(m_DevType).Use848Values Then
                    If chkSysLogD.Checked Then
                        'Verify the syslog daemon address
                        If ErrMsg = "" Then
                            AddrOK = False

                            CheckStr = Trim(txtSysLogDIP.Text)
                            ' Broadcast and multicast targets are accepted only for devices
                            ' allowing full syslog; the broadcast text is left as typed. Other
                            ' values must be an IP address, or a host name when host names are
                            ' allowed.
                            If CheckStr = IPAddress.Broadcast.ToString() Then
                                If DEVINFO(m_DevType).AllowFullSyslog Then
                                    AddrOK = True
                                End If
                            ElseIf ValidMulticast(CheckStr) Then
                                If DEVINFO(m_DevType).AllowFullSyslog Then
                                    AddrOK = True
                                    txtSysLogDIP.Text = FixIP(CheckStr)
                                End If
                            ElseIf ValidNetAddress(CheckStr, m_AddrStyle, AddrResult) Then
                                If AddrResult = IPHOST_TYPE.IPAddr Then
                                    AddrOK = True
                                    txtSysLogDIP.Text = FixIP(CheckStr)
                                ElseIf AddrResult = IPHOST_TYPE.HostName And Not ServerIPOnly Then
                                    AddrOK = True
                                End If
                            End If

                            If Not AddrOK Then
                                If ServerIPOnly Then
                                    ErrMsg = "A valid Syslog Daemon IP Address is required."
                                Else
                                    ErrMsg = "A valid Syslog Daemon IP Address or Host Name is required."
                                End If
                                ValueErrBox = txtSysLogDIP
                            End If
                        End If

                        'Verify the Syslog port
                        If ErrMsg = "" And m_AllowSyslogTcp Then
                            ' A blank port is filled with the default, a valid one is rewritten as
                            ' its numeric value, and anything else is reported with the upper
                            ' bound from UInt16.MaxValue.
                            CheckStr = Trim(txtSysLogDPort.Text)

                            If String.IsNullOrWhiteSpace(CheckStr) Then
                                txtSysLogDPort.Text = CStr(DEF_SYSLOG_PORT)
                            ElseIf ValidPort(CheckStr, True) Then
                                txtSysLogDPort.Text = CStr(Val(CheckStr))
                            Else
                                ErrMsg = "The Syslog Port must be a valid number between 1 and " & CStr(UInt16.MaxValue) & "."
                                ValueErrBox = txtSysLogDPort
                            End If
                        End If
                    End If

                Else
                    'Verify the syslog unicast address if specified
                    If ErrMsg = "" Then
                        AddrOK = False

                        ' A valid unicast address is normalized even when unicast sending is off.
                        ' An invalid address is an error only while sending is checked.
                        CheckStr = Trim(txtUnicastIP.Text)
                        If ValidIPString(CheckStr) Then
                            AddrOK = True
                            txtUnicastIP.Text = FixIP(CheckStr)
                        End If

                        If chkSendUnicast.Checked And Not AddrOK Then
                            ErrMsg = "A valid Syslog Unicast IP Address is required."
                            ValueErrBox = txtUnicastIP
                        End If
                    End If

                    'Verify the syslog multicast address if specified
                    If ErrMsg = "" Then
                        AddrOK = False

                        ' The multicast address follows the same rule as unicast, using
                        ' ValidMulticast.
                        CheckStr = Trim(txtMulticastIP.Text)

                        If ValidMulticast(CheckStr) Then
                            AddrOK = True
                            txtMulticastIP.Text = FixIP(CheckStr)
                        End If

                        If chkSendMulticast.Checked And Not AddrOK Then
                            ErrMsg = "A valid Syslog Multicast Address is required."
                            ValueErrBox = txtMulticastIP
                        End If
                    End If

                    'Verify the multicast port if specified
                    If ErrMsg = "" Then
                        AddrOK = False

                        ' A valid port is rewritten through Val, so leading zeros disappear. An
                        ' invalid port is an error only while multicast sending is checked.
                        CheckStr = Trim(txtMulticastPort.Text)

                        If ValidPort(CheckStr) Then
                            AddrOK = True
                            txtMulticastPort.Text = CStr(Val(CheckStr))
                        End If

                        If chkSendMulticast.Checked And Not AddrOK Then
                            ErrMsg = "The Syslog Multicast Port must be a valid number between " & CStr(PORT_MIN) & " and " & CStr(UInt16.MaxValue) & "."
                            ValueErrBox = txtMulticastPort
                        End If
                    End If

                    'Validate the TTL
                    If ErrMsg = "" Then
                        ' The TTL is required whether or not any send option is checked. It must
                        ' be digits from 1 to 255; for example, "064" is stored as "64".
                        CheckStr = Trim(txtTTL.Text)
                        If CheckStr = "" Then
                            ErrMsg = "A Time To Live for Syslog communications is required."
                            ValueErrBox = txtTTL
                        ElseIf Not AllDigits(CheckStr) Then
                            ErrMsg = "The Time to Live that was entered is invalid."
                            ValueErrBox = txtTTL
                        ElseIf Val(CheckStr) < 1 Or Val(CheckStr) > 255 Then
                            ErrMsg = "The Time To Live must be a number between 1 and 255."
                            ValueErrBox = txtTTL
                        Else
                            txtTTL.Text = CStr(Val(CheckStr))
                        End If
                    End If
                End If
            End If

            'Verify the server address
            If m_HasServerAddress Then
                'Check the address
                If ErrMsg = "" Then
                    ' A non-empty server address must be a unicast or multicast IP and is
                    ' normalized with FixIP; a blank address is allowed.
                    AddrOK = False

                    CheckStr = Trim(txtAppServerAddr.Text)
                    If CheckStr.Length > 0 Then
                        If ValidIPString(CheckStr) Then
                            AddrOK = True
                            txtAppServerAddr.Text = FixIP(CheckStr)
                        ElseIf ValidMulticast(CheckStr) Then
                            AddrOK = True
                            txtAppServerAddr.Text = FixIP(CheckStr)
                        End If

                        If Not AddrOK Then
                            ErrMsg = "The CC Server Address must be a valid address or left blank."
                            ValueErrBox = txtAppServerAddr
                        End If
                    End If
                End If

                'Check the server port
                If ErrMsg = "" Then
                    ' The port matters only with an address: it is cleared when the address is
                    ' blank, and otherwise must pass ValidPort with the upper bound from
                    ' UInt16.MaxValue.
                    CheckStr = Trim(txtAppServerAddr.Text)
                    EditPort = Trim(txtAppServerPort.Text)

                    If CheckStr.Length = 0 Then
                        txtAppServerPort.Text = ""
                    ElseIf ValidPort(EditPort, True) Then
                        txtAppServerPort.Text = CStr(Val(EditPort))
                    Else
                        ErrMsg = "The CC Server Port must be a number between 1 and " & CStr(UInt16.MaxValue) & "."
                        ValueErrBox = txtAppServerPort
                    End If
                End If
            End If

            ' Any error shows one message and sets MsgShown. Focus moves to the offending box only
            ' when that box is enabled.
            If Len(ErrMsg) > 0 Then
                MsgShown = True
                Me.Cursor = Cursors.Default
                MsgBox(ErrMsg, MsgBoxStyle.Exclamation, "Invalid Data")

                If ValueErrBox IsNot Nothing AndAlso ValueErrBox.Enabled Then ValueErrBox.Focus()

                'No network conflicts when the network is fixed
            ElseIf Not m_AllowNetChange Then
                ' Fixed networks have no address conflicts to check, so validation succeeds here.
                RetVal = True

                'Warn the user if enabling DHCP will disable the device failover
            ElseIf chkDHCP.Checked Then
                ' Switching to DHCP needs confirmation only when a failover record exists and the
                ' device was not already on DHCP. A No sets MsgShown so no second message follows.
                If FailoverItem Is Nothing Or m_CurrDHCP Then
                    RetVal = True
                Else
                    Me.Cursor = Cursors.Default
                    ErrMsg = "Switching this device to DHCP will disable its failover system.  Do you want to continue?"

                    If MsgBox(ErrMsg, MsgBoxStyle.YesNo + MsgBoxStyle.Exclamation + MsgBoxStyle.DefaultButton2, "WARNING") = MsgBoxResult.Yes Then
                        RetVal = True
                    Else
                        MsgShown = True
                        RetVal = False
                    End If
                End If

            Else
                'Warn the user if disabling DHCP will disable VLAN assignment from DHCP
                If Not MsgShown AndAlso m_AllowVLAN And m_CurrDHCP AndAlso _
                   DEVINFO(m_DevType).VLAN_Main.HasFeature(m_FeatSet, m_VersObj) AndAlso _
                   DEVINFO(m_DevType).VLAN_DHCP.HasFeature(m_FeatSet, m_VersObj) AndAlso _
                   dbAccess.VLAN_GetItem(m_MacNum, VlanItem) AndAlso _
                   VlanItem.VlanDHCP AndAlso (VlanItem.StaticID <= 0 Or Not DEVINFO(m_DevType).VLAN_Static.HasFeature(m_FeatSet, m_VersObj)) Then
                    ' Leaving DHCP asks first when VLAN assignment from DHCP is active and no
                    ' usable static VLAN ID will take over, either because the ID is not positive
                    ' or because static VLAN is not supported.
                    Me.Cursor = Cursors.Default
                    ErrMsg = "Switching from DHCP to a static IP address will also disable VLAN assignment from DHCP.  Do you want to continue?"

                    If MsgBox(ErrMsg, MsgBoxStyle.YesNo + MsgBoxStyle.Exclamation + MsgBoxStyle.DefaultButton2, "Disable VLAN") <> MsgBoxResult.Yes Then
                        MsgShown = True
                        RetVal = False
                    End If
                End If

                'Check for used IP address
                If Not MsgShown Then
                    ' Without a search hit or a default-address hit, validation succeeds.
                    ' Otherwise a Yes accepts the address, and ClearIgnored copies CheckComplete
                    ' so SaveData clears the ignored entry only for box-search hits.
                    If Not CheckComplete And Not DefaultIpInUse Then
                        RetVal = True
                    Else
                        Me.Cursor = Cursors.Default
                        ErrMsg = "The entered IP address may be in use by another device on the network.  Do you want to continue to use this address?"

                        If MsgBox(ErrMsg, MsgBoxStyle.YesNo + MsgBoxStyle.Exclamation + MsgBoxStyle.DefaultButton2, "Possible Duplicate Address") = MsgBoxResult.Yes Then
                            RetVal = True
                            ClearIgnored = CheckComplete
                        Else
                            MsgShown = True
                            RetVal = False
                            ClearIgnored = False
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            ' After an exception RetVal stays False and MsgShown is usually False, so ApplyChanges
            ' reports the generic save failure.
            Trace.WriteLine(ex.ToString)

        Finally
            Me.Cursor = Cursors.Default
        End Try

        Return RetVal
    End Function
End Class
