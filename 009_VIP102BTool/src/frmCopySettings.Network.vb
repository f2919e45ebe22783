' Copies the selected network settings from the form's source device (m_MacNum, m_DevType) to a
' list of destination devices through dbAccess. It reports each destination's outcome through
' UpdateItemResult and returns one overall CopyResults value. CopyNetwork works in three phases:
' it maps the requested ItemsToCopy onto Control* flags, reads every needed source record once and
' fetches destination feature sets in a single batch, then walks the destinations with one
' database transaction each. A destination that hits a database failure is rolled back. A
' destination whose settings are refused by device capability or address rules is marked
' incomplete, but the steps that did apply are still committed. m_StopPressed is checked at the
' start of each destination, so a stop takes effect only between transactions.
Imports Nortavio.Common
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums

Partial Friend Class frmCopySettings
    Inherits System.Windows.Forms.Form

#Region " Private Methods "

    ''' <summary>
    ''' Returns Incomplete if any destination ended incomplete, even when others failed. Otherwise
    ''' it returns Failed if a source read failed, any destination failed, or the user stopped the
    ''' copy, and Success in every other case. SuccessItems is replaced with a new list holding the
    ''' ItemKey of each destination that finished with neither failure nor incompleteness. For
    ''' example, three destinations ending Success, Failed and Incomplete give an overall Incomplete
    ''' and a SuccessItems list containing only the first key.
    ''' </summary>
    Private Function CopyNetwork(ByVal CopyItems As HashSet(Of ItemsToCopy), ByVal DestItems As List(Of CopyDestItem), ByRef SuccessItems As List(Of String)) As CopyResults

        Dim Result As CopyResults
        Dim Index As Integer
        Dim WorkInfo As String
        Dim CopyOK As Boolean
        Dim DestMac As String
        Dim DestModel As Integer
        Dim DestCurrIP As String
        Dim NewIP As String
        Dim NewMask As String
        Dim NewGW As String
        Dim DestVersart As Version
        Dim DestFeats As FeatureSet
        Dim DestAddrStyle As AddrStyles
        Dim SysDDestIP As String
        Dim AnyFailure As Boolean
        Dim AnyIncomplete As Boolean
        Dim Stopped As Boolean
        Dim ItemFailed As Boolean
        Dim ChangesMade As Boolean
        Dim ItemIncomplete As Boolean
        Dim RecChanged As Boolean
        Dim ItemChanged As Boolean
        ' True only when this pass switched a static destination to DHCP. The VLAN DHCP check, the
        ' DHCP timeout copy and the syslog address choice then treat the destination as if it were
        ' already in DHCP mode, because DestNetRec.EditDHCP alone is not re-read.
        Dim DhcpIP As Boolean
        Dim SourceOK As Boolean
        ' Set by any recognised network item. While it stays False, no source data is read, no
        ' destination transaction is begun, and each destination is reported as a success with
        ' nothing written.
        Dim GotCtlNet As Boolean
        Dim ControlExtIP As Boolean
        Dim ControlStunSvr As Boolean
        Dim ControlSyslog As Boolean
        Dim ControlLocalSubnet As Boolean
        Dim ControlBeacon As Boolean
        ' Set only by NetDHCP, and cleared again when the source device is static. A True value
        ' therefore means the source is in DHCP mode, and it drives switching static destinations
        ' over to DHCP.
        Dim ControlStatic As Boolean
        Dim ControlVlan As Boolean
        Dim ControlWiFi As Boolean
        Dim ControlIgmp As Boolean
        Dim ControlDhcp As Boolean
        Dim ControlNetmask As Boolean
        Dim ControlPrimaryGW As Boolean
        Dim ControlDns As Boolean
        Dim ControlMcast As Boolean
        Dim ControlRcactl As Boolean
        Dim ControlTos As Boolean
        Dim ControlAppSvr As Boolean
        Dim ControlSNMP As Boolean
        Dim ControlMQTT As Boolean
        Dim ControlLLMNR As Boolean
        ' Holds the identifier filled by Transaction_Begin for the current destination. It is
        ' passed to the rollback in the per-destination Catch handler and cleared after a
        ' successful commit.
        Dim Transaction As String = ""
        ' Computed once before the destination loop from the source's two-way audio and control
        ' addresses and ports. When True, the multicast copy is marked incomplete for every
        ' destination.
        Dim PortInUse As Boolean
        Dim SourceExtIP As String = ""
        Dim SourceStunIP As String = ""
        Dim SourceMask As String = ""
        Dim SourceGateway As String = ""
        Dim SourceDNS1 As String = ""
        Dim SourceDNS2 As String = ""
        Dim SourceAppSvrIP As String = ""
        Dim AppSvrPort As Integer = 0
        Dim EnableBeacon As Boolean
        Dim WifiCopy As Boolean
        Dim HaveAp As Boolean
        Dim SourceSyslogMcast As Boolean
        ' True when destinations should also receive the source's syslog port and transport:
        ' either syslog is being turned off, or the source device itself supports TCP syslog.
        Dim SyslogProtoCopy As Boolean
        Dim DestItem As CopyDestItem
        Dim CheckParams As AddrCheckParams
        Dim EnforceCodeLen As Integer
        ' Each Long* flag is set only for a source value that validates as a host name and that
        ' DeviceInfo.AddrIsLongHost reports as long. Destinations with the ShortHost address style
        ' refuse such values.
        Dim LongExtIP As Boolean
        Dim LongStunHost As Boolean
        Dim LongHostSyslog As Boolean
        Dim LongMQTTHost As Boolean
        Dim SourceExtIPType As IPHOST_TYPE = IPHOST_TYPE.None
        Dim SourceStunIPType As IPHOST_TYPE = IPHOST_TYPE.None
        Dim SourceSyslogIPType As IPHOST_TYPE = IPHOST_TYPE.None
        Dim SourceMQTTIPType As IPHOST_TYPE = IPHOST_TYPE.None
        ' Loaded once and shared by every destination. Its syslog fields may be overwritten in
        ' memory further down, but this method passes SourceNet to no update call.
        Dim SourceNet As dbNetwork = Nothing
        Dim SourceSyslog As dbSyslog = Nothing
        Dim SourceRCA As dbRCAProps = Nothing
        Dim SourceVLAN As dbVLAN = Nothing
        Dim SourceWiFi As dbWiFi = Nothing
        Dim SourceIGMP As dbIGMP = Nothing
        ' Pre-edit clone of DestNetRec. Devices_UpdateMultiRoutes receives both records, so it can
        ' compare old and new port values.
        Dim DestNet As dbNetwork = Nothing
        Dim SourceAdvNet As dbAdvNetwork = Nothing
        ' The destination's network record as read from the database. It is edited in place by the
        ' multicast, basic network and syslog steps and then saved by their update calls.
        Dim DestNetRec As dbNetwork = Nothing
        Dim DestVLAN As dbVLAN = Nothing
        Dim DestWiFi As dbWiFi = Nothing
        Dim DestIGMP As dbIGMP = Nothing
        Dim SourceHybrid As dbHybridProps = Nothing
        Dim SourceSNMP As dbSNMP = Nothing
        Dim SourceMQTT As dbMQTT = Nothing
        Dim MacList As HashSet(Of String) = Nothing
        Dim GroupFeats As List(Of FeatureTypes) = Nothing
        Dim FeatList As List(Of FeatureTypes) = Nothing
        Dim CopyList As List(Of ItemsToCopy) = Nothing
        Dim AddrTypes As List(Of NetAddrTypes) = Nothing
        Dim NetPorts As List(Of NetPortTypes) = Nothing
        Dim SourceLocalSubnets As List(Of dbBroadSubnet) = Nothing
        ' Feature sets keyed by destination MAC, filled by one Features_GetMultiSet call. It stays
        ' Nothing when FeatList is empty or there are no destinations.
        Dim CopyFeats As Dictionary(Of String, FeatureSet) = Nothing

        Try
            'Set list of IDs of items copied successfully
            SuccessItems = New List(Of String)

            'Set up for copy operation
            FeatList = New List(Of FeatureTypes)
            AnyFailure = False
            AnyIncomplete = False
            GotCtlNet = False
            ControlExtIP = False
            ControlStunSvr = False
            ControlSyslog = False
            ControlLocalSubnet = False
            ControlBeacon = False
            ControlStatic = False
            ControlVlan = False
            ControlWiFi = False
            ControlIgmp = False
            ControlDhcp = False
            ControlNetmask = False
            ControlPrimaryGW = False
            ControlDns = False
            ControlMcast = False
            ControlRcactl = False
            ControlTos = False
            ControlAppSvr = False
            ControlSNMP = False
            ControlMQTT = False
            ControlLLMNR = False
            SyslogProtoCopy = False
            ' Read once and passed to StaticCache_ModifyForNetwork whenever a destination is
            ' switched to DHCP.
            EnforceCodeLen = GetEnforceCodeLength()

            'Determine which network items are to be copied
            CopyList = CopyItems.ToList
            ' Each network item sets GotCtlNet plus its own flag. Some items also add the feature
            ' types that must later be looked up for the destinations. Items outside this list
            ' match no Case and change nothing here.
            If CopyList.Count > 0 Then
                For Each CopyItem As ItemsToCopy In CopyList
                    Select Case CopyItem
                        Case ItemsToCopy.NetSIPExternIP
                            GotCtlNet = True
                            ControlExtIP = True
                        Case ItemsToCopy.NetStunServer
                            GotCtlNet = True
                            ControlStunSvr = True
                        Case ItemsToCopy.NetSyslog
                            GotCtlNet = True
                            ControlSyslog = True
                        Case ItemsToCopy.NetAdvanced
                            GotCtlNet = True
                            ControlLocalSubnet = True
                        Case ItemsToCopy.NetBeacon
                            GotCtlNet = True
                            ControlBeacon = True
                        Case ItemsToCopy.NetDHCP
                            GotCtlNet = True
                            ControlStatic = True
                            FeatList.Add(FeatureTypes.GB_DefaultDHCP)
                        Case ItemsToCopy.NetVLAN
                            GotCtlNet = True
                            ControlVlan = True
                        ' Either Wi-Fi item enables the whole Wi-Fi block. Later, CopyItems is
                        ' checked again to decide whether the main fields, the access point
                        ' fields, or both are copied.
                        Case ItemsToCopy.WiFi_Main, ItemsToCopy.WiFi_AP
                            GotCtlNet = True
                            ControlWiFi = True
                        Case ItemsToCopy.NetIGMP
                            GotCtlNet = True
                            ControlIgmp = True
                        Case ItemsToCopy.NetDHCPTimeout
                            GotCtlNet = True
                            ControlDhcp = True
                        Case ItemsToCopy.NetMask
                            GotCtlNet = True
                            ControlNetmask = True
                        Case ItemsToCopy.NetGateway
                            GotCtlNet = True
                            ControlPrimaryGW = True
                        Case ItemsToCopy.NetDNS
                            GotCtlNet = True
                            ControlDns = True
                        Case ItemsToCopy.NetLocalAudioCtl
                            GotCtlNet = True
                            ControlMcast = True
                            ' RCA control address and port are only carried along with the local
                            ' audio control values when the source device's PropType is RCA.
                            If DEVINFO(m_DevType).PropType = PropTypes.RCA Then
                                ControlRcactl = True
                            End If
                        Case ItemsToCopy.NetTOS
                            GotCtlNet = True
                            ControlTos = True
                        Case ItemsToCopy.AppServerInfo
                            GotCtlNet = True
                            ControlAppSvr = True
                        ' Any of the five SNMP items enables the single SNMP block.
                        ' SNMP_CopySettings later receives CopyItems and picks the individual
                        ' fields from it.
                        Case ItemsToCopy.SNMP_Enabled, ItemsToCopy.SNMP_Community, ItemsToCopy.SNMP_Port, _
                                ItemsToCopy.SNMP_Location, ItemsToCopy.SNMP_Contact
                            GotCtlNet = True
                            ControlSNMP = True
                        Case ItemsToCopy.MQTT_Values
                            GotCtlNet = True
                            ControlMQTT = True
                        Case ItemsToCopy.NetLLMNR
                            GotCtlNet = True
                            ControlLLMNR = True
                            FeatList.Add(FeatureTypes.GB_LLMNR)
                    End Select
                Next CopyItem
            End If

            If GotCtlNet Then
                If Not AnyFailure Then
                    'Gather source data for basic network settings
                    If Not dbAccess.Network_GetItem(SourceNet, m_MacNum) Then
                        AnyFailure = True
                    Else
                        ' The source's mode decides which values exist to copy. A DHCP source has
                        ' no static mask, gateway or DNS, so those flags are dropped. A static
                        ' source cannot hand out DHCP mode or a DHCP timeout, so those flags are
                        ' dropped instead and its static values are captured. Example: NetDHCP,
                        ' NetMask and NetDHCPTimeout selected on a DHCP source leave ControlStatic
                        ' and ControlDhcp on and ControlNetmask off.
                        If SourceNet.EditDHCP Then
                            ControlNetmask = False
                            ControlPrimaryGW = False
                            ControlDns = False
                        Else
                            ControlStatic = False
                            ControlDhcp = False
                            SourceMask = SourceNet.NetMask
                            SourceGateway = SourceNet.Gateway
                            SourceDNS1 = SourceNet.DNS1
                            SourceDNS2 = SourceNet.DNS2
                        End If
                        ' The timeout feature is requested only after the mode check, so a static
                        ' source does not cause a needless feature lookup.
                        If ControlDhcp Then
                            FeatList.Add(FeatureTypes.GB_DefaultDHCP)
                        End If
                        EnableBeacon = SourceNet.Beacon
                        SourceStunIP = SourceNet.StunServer
                        SourceExtIP = SourceNet.SIPExternIP
                        ' ValidNetAddress fills SourceExtIPType, which later chooses the address
                        ' rule applied to each destination. When ControlExtIP is False the call is
                        ' skipped and the type stays None, but it is never read in that case.
                        If ControlExtIP AndAlso (ValidNetAddress(SourceExtIP, SourceExtIPType) And SourceExtIPType = IPHOST_TYPE.HostName) Then
                            LongExtIP = DeviceInfo.AddrIsLongHost(SourceExtIP)
                        End If
                        If ControlStunSvr AndAlso (ValidNetAddress(SourceStunIP, SourceStunIPType) And SourceStunIPType = IPHOST_TYPE.HostName) Then
                            LongStunHost = DeviceInfo.AddrIsLongHost(SourceStunIP)
                        End If
                        If ControlSyslog Then
                            FeatList.Add(FeatureTypes.GB_SyslogTcp)
                            ' When the source has syslog off, the in-memory source values are
                            ' reset to an empty address, DEF_SYSLOG_PORT and UDP. Destinations
                            ' then get syslog turned off with default port and transport rather
                            ' than keeping stale ones.
                            If Not SourceNet.SysLogD Then
                                SyslogProtoCopy = True
                                SourceNet.SysLogDIP = ""
                                SourceNet.SysLogDPort = DEF_SYSLOG_PORT
                                SourceNet.SyslogDTransport = SyslogTransport.UDP
                            Else
                                ' The multicast flag feeds the Case Else branch of the
                                ' per-destination syslog check, where only full-syslog
                                ' destinations accept a multicast or broadcast server.
                                SourceSyslogMcast = ValidMulticast(SourceNet.SysLogDIP)
                                If ValidNetAddress(SourceNet.SysLogDIP, SourceSyslogIPType) And SourceSyslogIPType = IPHOST_TYPE.HostName Then
                                    LongHostSyslog = DeviceInfo.AddrIsLongHost(SourceNet.SysLogDIP)
                                End If
                                ' Port and transport are copied alongside an enabled syslog only
                                ' when the source device is not a Use848Values model and its own
                                ' feature set and version support TCP syslog.
                                If DEVINFO(m_DevType).HasSyslog AndAlso Not DEVINFO(m_DevType).Use848Values AndAlso _
                                    DEVINFO(m_DevType).SyslogTcp.HasFeature(m_FeatSet, m_VersObj) Then
                                    SyslogProtoCopy = True
                                End If
                            End If
                        End If
                    End If
                End If

                If Not AnyFailure Then
                    'Fetch source data for App Server setup
                    SourceAppSvrIP = ""
                    AppSvrPort = 0
                    If ControlAppSvr AndAlso DEVINFO(m_DevType).PropType = PropTypes.Hybrid Then
                        If SourceHybrid Is Nothing AndAlso _
                                Not dbAccess.HybridProps_GetItem(m_MacNum, SourceHybrid) Then
                            AnyFailure = True
                            SourceHybrid = Nothing
                        End If
                        If Not AnyFailure And SourceHybrid IsNot Nothing Then
                            SourceAppSvrIP = SourceHybrid.AppServerAddr
                            AppSvrPort = SourceHybrid.AppServerPort
                        End If
                    End If
                End If

                ' Use848Values source devices keep their syslog and local subnet settings in
                ' separate dbSyslog, dbAdvNetwork and broadcast subnet records, which are read
                ' only for them.
                If Not AnyFailure AndAlso DEVINFO(m_DevType).Use848Values Then
                    'Source syslog
                    If ControlSyslog AndAlso Not AnyFailure AndAlso Not dbAccess.Syslog_GetItem(SourceSyslog, m_MacNum) Then
                        AnyFailure = True
                    End If

                    'Source advanced network and local subnet data
                    If ControlLocalSubnet Then
                        If Not AnyFailure AndAlso Not dbAccess.AdvNetwork_GetItem(SourceAdvNet, m_MacNum) Then
                            AnyFailure = True
                        End If
                        If Not AnyFailure AndAlso Not dbAccess.BroadSubnets_GetRecs(SourceLocalSubnets, m_MacNum) Then
                            AnyFailure = True
                        End If
                    End If
                End If

                'Get source data, if requested, for RCA programming
                If Not AnyFailure Then
                    ' SourceRCA is loaded only when ControlRcactl is set. The port check and the
                    ' per-destination RCA update below rely on that same flag before touching it.
                    If ControlRcactl AndAlso Not dbAccess.RCAProps_GetItem(m_MacNum, SourceRCA) Then
                        AnyFailure = True
                    End If
                End If

                'Get source data for SNMP, if necessary
                If Not AnyFailure Then
                    If ControlSNMP Then
                        ' SNMP_Main is added to the feature lookup only after the source SNMP
                        ' record reads successfully.
                        If dbAccess.SNMP_GetItem(m_MacNum, SourceSNMP) Then
                            FeatList.Add(FeatureTypes.SNMP_Main)
                        Else
                            AnyFailure = True
                        End If
                    End If
                End If

                'Get source data for VLAN, if necessary
                If Not AnyFailure Then
                    If ControlVlan Then
                        ' A source with no VLAN record is treated as having a default record, so
                        ' the default configuration can still be copied. The whole VLAN feature
                        ' group is then added to the lookup, because the destination checks need
                        ' VLAN_Main plus the static, DHCP and LLDP variants.
                        If Not dbAccess.VLAN_Exists(m_MacNum) Then
                            SourceVLAN = New dbVLAN
                            InitDefaults(SourceVLAN)
                            SourceVLAN.MacNum = MacNum
                        ElseIf Not dbAccess.VLAN_GetItem(m_MacNum, SourceVLAN) Then
                            AnyFailure = True
                        End If
                        If Not AnyFailure Then
                            GroupFeats = DeviceInfo.GetFeatureTypesForGroup(FeatureGroups.Vlan)
                            If GroupFeats.Count > 0 Then
                                FeatList.AddRange(GroupFeats)
                            End If
                        End If
                    End If
                End If

                'Get source data for WiFi, if necessary
                If Not AnyFailure Then
                    If ControlWiFi Then
                        ' Same pattern as VLAN: a missing Wi-Fi record becomes a default one built
                        ' by InitDefaults with True, and the Wi-Fi feature group is added to the
                        ' lookup.
                        If Not dbAccess.WiFi_Exists(m_MacNum) Then
                            SourceWiFi = New dbWiFi
                            InitDefaults(SourceWiFi, True)
                            SourceWiFi.MacNum = MacNum
                        ElseIf Not dbAccess.WiFi_GetItem(m_MacNum, SourceWiFi) Then
                            AnyFailure = True
                        End If
                        If Not AnyFailure Then
                            GroupFeats = DeviceInfo.GetFeatureTypesForGroup(FeatureGroups.WiFi)
                            If GroupFeats.Count > 0 Then
                                FeatList.AddRange(GroupFeats)
                            End If
                        End If
                    End If
                End If

                'Get source data for IGMP, if necessary
                If Not AnyFailure Then
                    If ControlIgmp Then
                        ' A missing IGMP record is replaced by defaults so a default IGMP setup
                        ' can still be copied. Only the keep-alive feature is looked up.
                        If Not dbAccess.IGMP_Exists(m_MacNum) Then
                            SourceIGMP = New dbIGMP
                            InitDefaults(SourceIGMP)
                            SourceIGMP.MacNum = MacNum
                        ElseIf Not dbAccess.IGMP_GetItem(m_MacNum, SourceIGMP) Then
                            AnyFailure = True
                        End If
                        If Not AnyFailure Then
                            FeatList.Add(FeatureTypes.GB_IGMPKeepAlive)
                        End If
                    End If
                End If

                'Get source data for MQTT host, if necessary
                If Not AnyFailure Then
                    If ControlMQTT Then
                        If Not dbAccess.MQTT_GetItem(m_MacNum, SourceMQTT) Then
                            AnyFailure = True
                        Else
                            FeatList.Add(FeatureTypes.MQTT_Main)
                            ' The MQTT server address is typed, and checked for length, only when
                            ' it is not blank. A blank server leaves the type at None, which the
                            ' destination check accepts as a clearing value.
                            If Not String.IsNullOrWhiteSpace(SourceMQTT.MQTTServer) AndAlso _
                                    (ValidNetAddress(SourceMQTT.MQTTServer, SourceMQTTIPType) And SourceMQTTIPType = IPHOST_TYPE.HostName) Then
                                LongMQTTHost = DeviceInfo.AddrIsLongHost(SourceMQTT.MQTTServer)
                            End If
                        End If
                    End If
                End If

                'Get destination device features needed for the copy
                If Not AnyFailure AndAlso FeatList.Count > 0 Then
                    'Batch up requests for multiple devices
                    MacList = New HashSet(Of String)
                    ' Destination MACs are collected into a set, so each device is asked for once.
                    ' A single Features_GetMultiSet call then returns the requested feature types
                    ' for all of them, avoiding one query per destination.
                    If DestItems IsNot Nothing Then
                        For Each DestItem In DestItems
                            MacList.Add(DestItem.MacNum)
                        Next DestItem
                    End If
                    If MacList.Count > 0 AndAlso Not dbAccess.Features_GetMultiSet(CopyFeats, FeatList, MacList, False) Then
                        AnyFailure = True
                    End If
                End If
            End If

            'Set up for the destination items
            SourceOK = Not AnyFailure
            ' SourceOK freezes the outcome of source gathering. If it is False, every destination
            ' is reported Failed without a transaction being opened. With no destinations, the
            ' loop is skipped and the result comes from source gathering alone.
            If DestItems IsNot Nothing AndAlso DestItems.Count > 0 Then
                PortInUse = False
                AddrTypes = New List(Of NetAddrTypes)
                NetPorts = New List(Of NetPortTypes)
                If ControlMcast And SourceOK Then
                    AddrTypes.Add(NetAddrTypes.V2Audio)
                    AddrTypes.Add(NetAddrTypes.V2Ctl)
                    NetPorts.Add(NetPortTypes.V2AudioPort)
                    NetPorts.Add(NetPortTypes.V2CtlPort)
                    CheckParams = New AddrCheckParams
                    ' RCA control values are checked against other devices only when they are not
                    ' part of this copy. The V2 audio and control port and address types are
                    ' excluded from the check through ExcludePortTypes and ExcludeAddrTypes.
                    CheckParams.CheckRcaCtl = Not ControlRcactl
                    CheckParams.ExcludePortTypes = New List(Of NetPortTypes)
                    CheckParams.ExcludePortTypes.Add(NetPortTypes.V2CtlPort)
                    CheckParams.ExcludePortTypes.Add(NetPortTypes.V2AudioPort)
                    CheckParams.ExcludeAddrTypes = New List(Of NetAddrTypes)
                    CheckParams.ExcludeAddrTypes.Add(NetAddrTypes.V2Ctl)
                    CheckParams.ExcludeAddrTypes.Add(NetAddrTypes.V2Audio)

                    ' The ElseIf chain stops at the first conflict found, checking audio and
                    ' control multicast addresses first, then their ports, then the RCA control
                    ' address and port. One hit sets PortInUse for all destinations.
                    If dbAccess.Devices_MulticastAddrInUse(SourceNet.V2AudioMcast, CheckParams) Then
                        PortInUse = True
                    ElseIf dbAccess.Devices_MulticastAddrInUse(SourceNet.V2CtlMcast, CheckParams) Then
                        PortInUse = True
                    ElseIf dbAccess.Devices_PortInUse(CStr(SourceNet.V2AudioPort), CheckParams) Then
                        PortInUse = True
                    ElseIf dbAccess.Devices_PortInUse(CStr(SourceNet.V2CtlPort), CheckParams) Then
                        PortInUse = True
                    ElseIf ControlRcactl Then
                        If dbAccess.Devices_MulticastAddrInUse(SourceRCA.RcaCtlMcast, CheckParams) Then
                            PortInUse = True
                        ElseIf dbAccess.Devices_PortInUse(CStr(SourceRCA.RcaCtlPort), CheckParams) Then
                            PortInUse = True
                        End If
                    End If
                End If

                'Do destination unit data update(s)
                For Each DestItem In DestItems
                    ' Every per-item flag and record is reset here because these variables are
                    ' shared across iterations. A value left over from the previous destination
                    ' would otherwise leak into this one's checks and results.
                    Try
                        Transaction = ""
                        Stopped = False
                        ItemFailed = False
                        ChangesMade = False
                        ItemIncomplete = False
                        CopyOK = False
                        RecChanged = False
                        ItemChanged = False
                        DhcpIP = False
                        DestFeats = Nothing
                        DestNetRec = Nothing
                        DestNet = Nothing

                        ' Exit For inside the Try still runs the Finally block, where Stopped
                        ' suppresses result reporting. This destination and all remaining ones
                        ' therefore receive no UpdateItemResult call, and AnyFailure makes the
                        ' overall result Failed unless another destination was incomplete.
                        If m_StopPressed Then
                            Stopped = True
                            AnyFailure = True
                            Exit For
                        ElseIf Not SourceOK Then
                            ItemFailed = True
                        Else
                            'Prepare for the copy operation
                            DestFeats = Nothing
                            DestCurrIP = String.Empty
                            DestMac = DestItem.MacNum
                            DestModel = DestItem.DevType
                            DestVersart = DestItem.VersObj
                            ' The address style from the destination's model and version decides
                            ' which host names it can take. IPOnly refuses every host name, and
                            ' ShortHost refuses long ones.
                            DestAddrStyle = DEVINFO(DestModel).GetAddrStyle(DestVersart)
                            SysDDestIP = String.Empty
                            ' A destination missing from CopyFeats keeps DestFeats as Nothing, and
                            ' that value is passed to every HasFeature check below.
                            If CopyFeats IsNot Nothing AndAlso CopyFeats.ContainsKey(DestMac) Then
                                DestFeats = CopyFeats(DestMac)
                            End If

                            If GotCtlNet And Not ItemFailed Then
                                ' Every write for this destination happens inside this
                                ' transaction. Either all of them are committed at the end, or the
                                ' whole set is rolled back.
                                If Not dbAccess.Transaction_Begin(Transaction) Then
                                    ItemFailed = True
                                Else
                                    If Not ItemFailed Then
                                        ' The current box address is read before any edits. It is
                                        ' later compared with the syslog server address for
                                        ' fixed-network and DHCP destinations.
                                        DestCurrIP = dbAccess.Boxes_GetIPAddress(DestMac)
                                    End If

                                    'Prepare for local network copy
                                    If Not ItemFailed Then
                                        If Not dbAccess.Network_GetItem(DestNetRec, DestMac) Then
                                            ItemFailed = True
                                        Else
                                            ' The clone keeps the values as read, while DestNetRec
                                            ' takes the edits. A failed clone fails the
                                            ' destination before anything is written.
                                            DestNet = DestNetRec.Clone
                                            If DestNet Is Nothing Then
                                                ItemFailed = True
                                            End If
                                        End If
                                    End If

                                    'Do TOS values copy, as needed
                                    If Not ItemFailed Then
                                        ' TOS bits are written only when they differ, so an
                                        ' unchanged value does not mark the device as needing an
                                        ' update.
                                        If ControlTos AndAlso DestNet.TOSBits <> SourceNet.TOSBits Then
                                            If dbAccess.Network_UpdateTOSBits(DestMac, SourceNet.TOSBits) Then
                                                ChangesMade = True
                                            Else
                                                ItemFailed = True
                                            End If
                                        End If
                                    End If

                                    'Handle copy of two-way audio and control addresses and ports
                                    If Not ItemFailed Then
                                        If ControlMcast Then
                                            ' A conflict found before the loop marks every
                                            ' destination incomplete for this part only. The
                                            ' remaining steps still run and can commit.
                                            If PortInUse Then
                                                ItemIncomplete = True
                                            Else
                                                'Port collision detection for two-way audio ports
                                                DestNetRec.V2AudioMcast = SourceNet.V2AudioMcast
                                                DestNetRec.V2AudioPort = SourceNet.V2AudioPort
                                                DestNetRec.V2CtlMcast = SourceNet.V2CtlMcast
                                                DestNetRec.V2CtlPort = SourceNet.V2CtlPort
                                                ' The uniqueness checks run on the record after the
                                                ' four source values are placed in it, catching
                                                ' collisions with the destination's own other
                                                ' addresses or ports. A collision marks the
                                                ' destination incomplete instead of failing it.
                                                If Not DestNetRec.AllMulticastUnique Then
                                                    ItemIncomplete = True
                                                ElseIf Not DestNetRec.AllPortsUnique Then
                                                    ItemIncomplete = True
                                                ElseIf Not dbAccess.Network_UpdateAddrPorts(DestNetRec, AddrTypes) Then
                                                    ItemFailed = True
                                                Else
                                                    ChangesMade = True
                                                    'Copy port values to router devices
                                                    If DEVINFO(DestModel).RouterVals AndAlso Not dbAccess.Devices_UpdateMultiRoutes(DestMac, DestNet, DestNetRec, NetPorts) Then
                                                        ItemFailed = True
                                                    End If
                                                    If Not ItemFailed Then
                                                        If ControlRcactl AndAlso DEVINFO(DestModel).PropType = PropTypes.RCA AndAlso _
                                                                Not dbAccess.RCAProps_UpdateCtlVals(DestMac, SourceRCA.RcaCtlMcast, SourceRCA.RcaCtlPort) Then
                                                            ItemFailed = True
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If

                                    'Do copy of IP address mode, mask, gateway, DNS values, as requested and allowable
                                    If Not ItemFailed AndAlso (ControlStatic Or ControlNetmask Or ControlPrimaryGW Or ControlDns) _
                                            AndAlso Not DEVINFO(DestModel).FixedNetwork Then
                                        ' Fixed-network models are excluded by the surrounding
                                        ' condition. The destination's IP, mask and gateway are
                                        ' captured before any edit, so NewIP still holds the old
                                        ' static IP after EditIP is zeroed below. The relay
                                        ' supervise update relies on that value.
                                        CopyOK = False
                                        NewIP = DestNetRec.EditIP
                                        NewMask = DestNetRec.NetMask
                                        NewGW = DestNetRec.Gateway
                                        ' A destination already in DHCP mode skips this whole
                                        ' block. It needs no mode switch, and static mask, gateway
                                        ' and DNS values are not applied to it, so the step adds
                                        ' no incompleteness.
                                        If Not DestNetRec.EditDHCP Then 'Check allows skip on DHCP-mode device
                                            ' Switching to DHCP zeroes the IP and mask and blanks
                                            ' the gateway and DNS. Models with IgnoresDHCP are
                                            ' left untouched, silently, without marking the item
                                            ' incomplete.
                                            If ControlStatic Then
                                                If Not DEVINFO(DestModel).IgnoresDHCP Then
                                                    CopyOK = True
                                                    DhcpIP = True
                                                    DestNetRec.EditDHCP = True
                                                    DestNetRec.EditIP = "0.0.0.0"
                                                    DestNetRec.NetMask = "0.0.0.0"
                                                    DestNetRec.Gateway = ""
                                                    DestNetRec.DNS1 = ""
                                                    DestNetRec.DNS2 = ""
                                                End If
                                            Else
                                                ' DNS1 and DNS2 are copied as a pair whenever either
                                                ' differs. Models with IgnoresDNS are skipped.
                                                If ControlDns AndAlso DEVINFO(DestModel).IgnoresDNS = False Then
                                                    If DestNetRec.DNS1 <> SourceDNS1 Or _
                                                    DestNetRec.DNS2 <> SourceDNS2 Then
                                                        CopyOK = True
                                                        DestNetRec.DNS1 = SourceDNS1
                                                        DestNetRec.DNS2 = SourceDNS2
                                                    End If
                                                End If
                                                ' Only the selected parts are replaced, and the
                                                ' result is validated against the destination's own
                                                ' IP. Example: with only NetGateway selected,
                                                ' NewMask keeps the destination's mask and NewGW
                                                ' takes the source gateway. If ValidNetworkConfig
                                                ' rejects that set, the item is incomplete, but a
                                                ' DNS change made above still sets CopyOK and is
                                                ' saved.
                                                If ControlNetmask Or ControlPrimaryGW Then
                                                    If ControlNetmask Then
                                                        NewMask = SourceMask
                                                    End If
                                                    If ControlPrimaryGW Then
                                                        NewGW = SourceGateway
                                                    End If
                                                    If DestNetRec.NetMask <> NewMask Or _
                                                    DestNetRec.Gateway <> NewGW Then
                                                        WorkInfo = String.Empty
                                                        If Not IPSupport.ValidNetworkConfig(NewIP, NewMask, NewGW, WorkInfo) Then
                                                            ItemIncomplete = True
                                                        Else
                                                            CopyOK = True
                                                            DestNetRec.NetMask = NewMask
                                                            DestNetRec.Gateway = NewGW
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                        ' Mode, IP, mask, gateway and DNS changes are saved in one
                                        ' Network_UpdateBasicEdit call.
                                        If CopyOK Then
                                            If Not dbAccess.Network_UpdateBasicEdit(DestNetRec) Then
                                                ItemFailed = True
                                            Else
                                                ChangesMade = True
                                                If DhcpIP Then
                                                    If Not ItemFailed Then
                                                        If Not dbAccess.StaticCache_ModifyForNetwork(DestMac, DestModel, _
                                                                            DestFeats, DestVersart, "0.0.0.0", EnforceCodeLen, _
                                                                            RecChanged) Then
                                                            ItemFailed = True
                                                        End If
                                                    End If
                                                    If Not ItemFailed Then
                                                        If Not dbAccess.RelaySupervise_Modify("0.0.0.0", NewIP, RecChanged) Then
                                                            ItemFailed = True
                                                        End If
                                                    End If
                                                    If Not ItemFailed Then
                                                        ' Cleared so that only a box list address change
                                                        ' triggers the BoxListIP device-condition update.
                                                        RecChanged = False
                                                        If Not dbAccess.BoxList_UpdateIPAddr(DestMac, "0.0.0.0", RecChanged) Then
                                                            ItemFailed = True
                                                        ElseIf RecChanged AndAlso Not dbAccess.Boxes_SetUpdateRequiredForDevCondition( _
                                                                                        DevConditionTypes.BoxListIP) Then
                                                            ItemFailed = True
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If

                                    'Do VLAN feature copy, as requested
                                    If Not ItemFailed Then
                                        ' VLAN is copied only to non-fixed-network destinations
                                        ' whose VLAN_Main feature is present. Otherwise the step
                                        ' is skipped without marking the item incomplete.
                                        If ControlVlan AndAlso Not DEVINFO(DestModel).FixedNetwork AndAlso DEVINFO(DestModel).VLAN_Main.HasFeature(DestFeats, DestVersart) Then
                                            CopyOK = True
                                            ' The shared source record is relabelled with each
                                            ' destination's MAC and written through VLAN_AddEdit.
                                            ' MacNum is therefore reassigned on every pass before
                                            ' use.
                                            SourceVLAN.MacNum = DestMac
                                            If Not dbAccess.VLAN_Exists(DestMac) Then
                                                DestVLAN = New dbVLAN
                                                InitDefaults(DestVLAN)
                                                DestVLAN.MacNum = DestMac
                                            ElseIf Not dbAccess.VLAN_GetItem(DestMac, DestVLAN) Then
                                                CopyOK = False
                                                ItemFailed = True
                                            End If
                                            If CopyOK Then
                                                ' An identical configuration is not rewritten. A
                                                ' disabled source copied over a destination that is
                                                ' also disabled is skipped too, without marking the
                                                ' item incomplete.
                                                If SourceVLAN.IsEqual(DestVLAN) Then
                                                    CopyOK = False
                                                ElseIf Not SourceVLAN.IsEnabled And Not DestVLAN.IsEnabled Then
                                                    'Don't copy a disabled item over other disabled VLAN config
                                                    CopyOK = False
                                                End If
                                            End If
                                            If CopyOK Then
                                                ' The source's VLAN method must be supported by the
                                                ' destination. A DHCP-assigned VLAN also needs the
                                                ' destination in DHCP mode, either already or
                                                ' switched in this pass. Example: a static
                                                ' destination with NetDHCP not selected gets
                                                ' ItemIncomplete for a DHCP VLAN source. A source
                                                ' with no method set passes straight to the write.
                                                If SourceVLAN.MultipleMethods Then
                                                    'Should never happen
                                                    CopyOK = False
                                                ElseIf SourceVLAN.StaticID > 0 Then
                                                    If Not DEVINFO(DestModel).VLAN_Static.HasFeature(DestFeats, DestVersart) Then
                                                        CopyOK = False
                                                    End If
                                                ElseIf SourceVLAN.VlanDHCP Then
                                                    If Not DEVINFO(DestModel).VLAN_DHCP.HasFeature(DestFeats, DestVersart) Then
                                                        CopyOK = False
                                                    ElseIf Not DestNetRec.EditDHCP And Not DhcpIP Then
                                                        CopyOK = False
                                                    End If
                                                ElseIf SourceVLAN.VlanLLDP Then
                                                    If Not DEVINFO(DestModel).VLAN_LLDP.HasFeature(DestFeats, DestVersart) Then
                                                        CopyOK = False
                                                    End If
                                                End If
                                                If Not CopyOK Then
                                                    ItemIncomplete = True
                                                ElseIf dbAccess.VLAN_AddEdit(SourceVLAN) Then
                                                    ChangesMade = True
                                                Else
                                                    ItemFailed = True
                                                End If
                                            End If
                                        End If
                                    End If

                                    'Do WiFi features copy, as requested
                                    If Not ItemFailed AndAlso (ControlWiFi And SourceWiFi IsNot Nothing And Not DEVINFO(DestModel).FixedNetwork) _
                                            AndAlso DEVINFO(DestModel).WiFi_Main.HasFeature(DestFeats, DestVersart) Then
                                        CopyOK = True
                                        WifiCopy = False
                                        ' Access point support is checked per destination. Without
                                        ' it, WiFi_AP values are skipped silently, even when that
                                        ' item was selected.
                                        HaveAp = DEVINFO(DestModel).WiFi_AP.HasFeature(DestFeats, DestVersart)
                                        If Not dbAccess.WiFi_Exists(DestMac) Then
                                            DestWiFi = New dbWiFi
                                            InitDefaults(DestWiFi, True)
                                            DestWiFi.MacNum = DestMac
                                        ElseIf Not dbAccess.WiFi_GetItem(DestMac, DestWiFi) Then
                                            CopyOK = False
                                            ItemFailed = True
                                        End If
                                        If CopyOK Then
                                            ' WiFi_Main and WiFi_AP both enable the Wi-Fi block,
                                            ' but each copies only its own fields. Access point
                                            ' fields go only to destinations with access point
                                            ' support.
                                            If CopyItems.Contains(ItemsToCopy.WiFi_Main) AndAlso Not DestWiFi.MainWiFiIsEqual(SourceWiFi) Then
                                                WifiCopy = True
                                                DestWiFi.IntfConfig = SourceWiFi.IntfConfig
                                                DestWiFi.WiFiAuth = SourceWiFi.WiFiAuth
                                                DestWiFi.WiFiSSID = SourceWiFi.WiFiSSID
                                                DestWiFi.WiFiPasswd = SourceWiFi.WiFiPasswd
                                            End If
                                            If CopyItems.Contains(ItemsToCopy.WiFi_AP) Then
                                                If HaveAp Then
                                                    If Not DestWiFi.AccessPointIsEqual(SourceWiFi, False) Then
                                                        'SSID and password are required to start the access point
                                                        WifiCopy = True
                                                        DestWiFi.APEnabled = SourceWiFi.APEnabled
                                                        DestWiFi.APPasswd = SourceWiFi.APPasswd
                                                    End If
                                                    ' The access point SSID is never copied from the
                                                    ' source. It is only cleared on the destination when
                                                    ' the source's is blank.
                                                    If String.IsNullOrWhiteSpace(SourceWiFi.APSSID) AndAlso Not String.IsNullOrWhiteSpace(DestWiFi.APSSID) Then
                                                        WifiCopy = True
                                                        DestWiFi.APSSID = String.Empty
                                                    End If
                                                End If
                                            End If
                                        End If
                                        ' When a change would leave IntfConfig at 2 with a blank
                                        ' WiFiSSID, the write is refused unless the destination
                                        ' has an access point that ends up enabled. The
                                        ' destination is then marked incomplete instead.
                                        If (CopyOK And WifiCopy) AndAlso DestWiFi.IntfConfig = 2 AndAlso _
                                                String.IsNullOrWhiteSpace(DestWiFi.WiFiSSID) AndAlso _
                                                (Not HaveAp Or (HaveAp And Not DestWiFi.APEnabled)) Then
                                            CopyOK = False
                                        End If
                                        ' Nothing is written, and no incompleteness is raised,
                                        ' when neither Wi-Fi part changed anything.
                                        If WifiCopy Then
                                            If Not CopyOK Then
                                                ItemIncomplete = True
                                            ElseIf dbAccess.WiFi_AddEdit(DestWiFi) Then
                                                ChangesMade = True
                                            Else
                                                ItemFailed = True
                                            End If
                                        End If
                                    End If

                                    'Do IGMP features copy, as requested
                                    If Not ItemFailed Then
                                        ' IGMP follows the VLAN pattern: the relabelled source
                                        ' record is written only when it differs from the
                                        ' destination's, and a missing destination record is
                                        ' compared against defaults.
                                        If ControlIgmp AndAlso DEVINFO(DestModel).IGMPKeepAlive.HasFeature(DestFeats, DestVersart) Then
                                            CopyOK = True
                                            SourceIGMP.MacNum = DestMac
                                            If Not dbAccess.IGMP_Exists(DestMac) Then
                                                DestIGMP = New dbIGMP
                                                InitDefaults(DestIGMP)
                                                DestIGMP.MacNum = DestMac
                                            ElseIf Not dbAccess.IGMP_GetItem(DestMac, DestIGMP) Then
                                                CopyOK = False
                                                ItemFailed = True
                                            End If
                                            If CopyOK AndAlso Not SourceIGMP.IsEqual(DestIGMP) Then
                                                If dbAccess.IGMP_AddEdit(SourceIGMP) Then
                                                    ChangesMade = True
                                                Else
                                                    ItemFailed = True
                                                End If
                                            End If
                                        End If
                                    End If

                                    'Apply DHCP timeout copy
                                    If Not ItemFailed Then
                                        ' The DHCP timeout goes only to destinations that end up
                                        ' in DHCP mode, are not fixed-network or IgnoresDHCP
                                        ' models, and support DefaultDHCP. RecChanged is cleared
                                        ' first, so only a real change marks the device for
                                        ' update.
                                        If ControlDhcp AndAlso (DestNetRec.EditDHCP Or DhcpIP) AndAlso Not DEVINFO(DestModel).FixedNetwork _
                                                AndAlso Not DEVINFO(DestModel).IgnoresDHCP AndAlso _
                                                DEVINFO(DestModel).DefaultDHCP.HasFeature(DestFeats, DestVersart) Then
                                            RecChanged = False
                                            If Not dbAccess.Network_UpdateDhcpTimeout(DestMac, SourceNet.DHCPTimeout, RecChanged) Then
                                                ItemFailed = True
                                            ElseIf RecChanged Then
                                                ChangesMade = True
                                            End If
                                        End If
                                    End If

                                    'Define the device address to compare with the syslog server address
                                    If Not ItemFailed And ControlSyslog Then
                                        ' The address compared with the syslog server is the
                                        ' current box address for fixed-network and DHCP
                                        ' destinations, and the static edit IP otherwise.
                                        ' IgnoresDHCP models use their edit IP even when flagged
                                        ' for DHCP.
                                        If DEVINFO(DestModel).FixedNetwork Then
                                            SysDDestIP = DestCurrIP
                                        ElseIf (DestNetRec.EditDHCP Or DhcpIP) AndAlso Not DEVINFO(DestModel).IgnoresDHCP Then
                                            SysDDestIP = DestCurrIP
                                        Else
                                            SysDDestIP = DestNetRec.EditIP
                                        End If
                                    End If

                                    'Do Syslog and local subnet copy as needed and supported
                                    If Not ItemFailed Then
                                        ' For a Use848Values source, syslog and local subnets are
                                        ' copied only to Use848Values destinations. Any other
                                        ' destination gets neither, and the item is not marked
                                        ' incomplete for it.
                                        If DEVINFO(m_DevType).Use848Values Then
                                            'Handle only the case where both source and destination use 848 values
                                            If DEVINFO(DestModel).Use848Values Then
                                                If ControlSyslog AndAlso Not ItemFailed AndAlso DEVINFO(DestModel).HasSyslog Then
                                                    CopyOK = False
                                                    ' Syslog with unicast control off is always copied.
                                                    ' With it on, the unicast address must be defined
                                                    ' and must differ from the destination's own
                                                    ' address, so a device is never pointed at itself.
                                                    If Not SourceSyslog.UnicastCtl Then
                                                        CopyOK = True
                                                    ElseIf SourceSyslog.UnicastIP <> SysDDestIP AndAlso DeviceSupport.IsDefinedAddress(SourceSyslog.UnicastIP) Then
                                                        CopyOK = True
                                                    End If
                                                    If Not CopyOK Then
                                                        ItemIncomplete = True
                                                    Else
                                                        SourceSyslog.MacNum = DestMac
                                                        If dbAccess.Syslog_Update(SourceSyslog) Then
                                                            ChangesMade = True
                                                        Else
                                                            ItemFailed = True
                                                        End If
                                                    End If
                                                End If
                                                ' Local subnets are replaced, not merged: the
                                                ' advanced network record is overwritten, every
                                                ' existing destination subnet is deleted, and the
                                                ' source subnets are added back relabelled with the
                                                ' destination MAC.
                                                If ControlLocalSubnet Then
                                                    If Not ItemFailed Then
                                                        SourceAdvNet.MacNum = DestMac
                                                        If dbAccess.AdvNetwork_Update(SourceAdvNet) Then
                                                            ChangesMade = True
                                                        Else
                                                            ItemFailed = True
                                                        End If
                                                    End If
                                                    If Not ItemFailed Then
                                                        If dbAccess.BroadSubnets_Delete(DestMac, ItemChanged) Then
                                                            If ItemChanged Then
                                                                ChangesMade = True
                                                            End If
                                                        Else
                                                            ItemFailed = True
                                                        End If
                                                    End If
                                                    If Not ItemFailed AndAlso SourceLocalSubnets IsNot Nothing AndAlso SourceLocalSubnets.Count > 0 Then
                                                        For Index = 0 To SourceLocalSubnets.Count - 1
                                                            SourceLocalSubnets(Index).MacNum = DestMac
                                                        Next Index
                                                        If dbAccess.BroadSubnets_Add(SourceLocalSubnets) Then
                                                            ChangesMade = True
                                                        Else
                                                            ItemFailed = True
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        ElseIf ControlSyslog AndAlso DEVINFO(DestModel).HasSyslog Then
                                            ' A source without Use848Values cannot feed a
                                            ' Use848Values destination, so that destination is
                                            ' marked incomplete for syslog.
                                            If DEVINFO(DestModel).Use848Values Then
                                                ItemIncomplete = True
                                            Else
                                                CopyOK = False
                                                If Not SourceNet.SysLogD Then
                                                    CopyOK = True
                                                Else
                                                    ' Which destinations accept the source syslog
                                                    ' address depends on how it validated. Example: a
                                                    ' long host name sent to a ShortHost destination
                                                    ' evaluates (Not True Or False) to False and leaves
                                                    ' CopyOK False. An IP address that equals the
                                                    ' destination's own address is refused as well.
                                                    Select Case SourceSyslogIPType
                                                        Case IPHOST_TYPE.IPAddr
                                                            If SourceNet.SysLogDIP <> SysDDestIP AndAlso DeviceSupport.IsDefinedAddress(SourceNet.SysLogDIP) Then
                                                                CopyOK = True
                                                            End If
                                                        Case IPHOST_TYPE.HostName
                                                            'Skip case where source has a long host the destination can't handle
                                                            If DestAddrStyle <> AddrStyles.IPOnly AndAlso _
                                                                (Not LongHostSyslog Or DestAddrStyle <> AddrStyles.ShortHost) Then
                                                                CopyOK = True
                                                            End If
                                                        ' An address that is neither a valid IP nor a host
                                                        ' name is copied only to AllowFullSyslog models, and
                                                        ' only if it is multicast or equals
                                                        ' IPAddress.Broadcast, 255.255.255.255.
                                                        Case Else
                                                            If DEVINFO(DestModel).AllowFullSyslog Then
                                                                If SourceSyslogMcast Then
                                                                    CopyOK = True
                                                                ElseIf SourceNet.SysLogDIP = Net.IPAddress.Broadcast.ToString Then
                                                                    CopyOK = True
                                                                End If
                                                            End If
                                                    End Select
                                                End If
                                                If Not CopyOK Then
                                                    ItemIncomplete = True
                                                Else
                                                    'Set syslog items explicitly to avoid wiping out other settings
                                                    DestNetRec.SysLogD = SourceNet.SysLogD
                                                    DestNetRec.SysLogDIP = SourceNet.SysLogDIP
                                                    ' With syslog off, the default port and transport
                                                    ' set earlier are always written. With syslog on,
                                                    ' port and transport change only for a protocol copy
                                                    ' to a destination that supports TCP syslog;
                                                    ' otherwise the destination keeps its own.
                                                    If Not SourceNet.SysLogD Then
                                                        'Set port and transport data to defaults if device Syslog is to be turned off
                                                        DestNetRec.SysLogDPort = SourceNet.SysLogDPort
                                                        DestNetRec.SyslogDTransport = SourceNet.SyslogDTransport
                                                    ElseIf SyslogProtoCopy AndAlso DEVINFO(DestModel).SyslogTcp.HasFeature(DestFeats, DestVersart) Then
                                                        'If going for protocol change, update Syslog port unconditionally
                                                        DestNetRec.SysLogDPort = SourceNet.SysLogDPort
                                                        DestNetRec.SyslogDTransport = SourceNet.SyslogDTransport
                                                    End If
                                                    ' ItemChanged reports whether the stored syslog
                                                    ' values actually changed, so an identical copy does
                                                    ' not mark the device for update.
                                                    If Not dbAccess.Network_UpdateSyslogData(DestNetRec, ItemChanged) Then
                                                        ItemFailed = True
                                                    ElseIf ItemChanged Then
                                                        ChangesMade = True
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If

                                    'Do optional App Server copy, if applicable
                                    If Not ItemFailed Then
                                        If ControlAppSvr AndAlso DEVINFO(DestModel).PropType = PropTypes.Hybrid Then
                                            ' The App Server address and port go to every Hybrid
                                            ' destination, and success always sets ChangesMade,
                                            ' with no comparison against the existing values.
                                            If dbAccess.HybridProps_SetAppServer(DestMac, SourceAppSvrIP, AppSvrPort) Then
                                                ChangesMade = True
                                            Else
                                                ItemFailed = True
                                            End If
                                        End If
                                    End If

                                    'Do copy of SIP external IP setting
                                    If Not ItemFailed Then
                                        ' External IP support is checked by version only. A blank
                                        ' source value or a literal IP is accepted everywhere, so
                                        ' a blank can clear the destination. A host name needs a
                                        ' destination style other than IPOnly and, when long,
                                        ' other than ShortHost.
                                        If ControlExtIP AndAlso DEVINFO(DestModel).SIPExternIP.HasFeature(DestVersart) Then
                                            CopyOK = False
                                            'Check the address against the destination address scheme
                                            If String.IsNullOrWhiteSpace(SourceExtIP) Or SourceExtIPType = IPHOST_TYPE.IPAddr Then
                                                CopyOK = True
                                            ElseIf SourceExtIPType = IPHOST_TYPE.HostName AndAlso DestAddrStyle <> AddrStyles.IPOnly _
                                                    AndAlso (Not LongExtIP Or DestAddrStyle <> AddrStyles.ShortHost) Then
                                                CopyOK = True
                                            End If
                                            If Not CopyOK Then
                                                ItemIncomplete = True
                                            ElseIf Not dbAccess.Network_UpdateSIPExternIP(DestMac, SourceExtIP, ItemChanged) Then
                                                ItemFailed = True
                                            ElseIf ItemChanged Then
                                                ChangesMade = True
                                            End If
                                        End If
                                    End If

                                    'Program STUN server host value for the destination device
                                    If Not ItemFailed Then
                                        ' The STUN server uses the same acceptance rules as the
                                        ' external IP, with support likewise checked by version
                                        ' only.
                                        If ControlStunSvr AndAlso DEVINFO(DestModel).StunServer.HasFeature(DestVersart) Then
                                            CopyOK = False
                                            'Check the address against the destination address scheme
                                            If String.IsNullOrWhiteSpace(SourceStunIP) Or SourceStunIPType = IPHOST_TYPE.IPAddr Then
                                                CopyOK = True
                                            ElseIf SourceStunIPType = IPHOST_TYPE.HostName AndAlso DestAddrStyle <> AddrStyles.IPOnly _
                                                    AndAlso (Not LongStunHost Or DestAddrStyle <> AddrStyles.ShortHost) Then
                                                CopyOK = True
                                            End If
                                            If Not CopyOK Then
                                                ItemIncomplete = True
                                            ElseIf Not dbAccess.Network_UpdateStunServer(DestMac, SourceStunIP, ItemChanged) Then
                                                ItemFailed = True
                                            ElseIf ItemChanged Then
                                                ChangesMade = True
                                            End If
                                        End If
                                    End If

                                    'Set Beacon at destination device as applicable
                                    If Not ItemFailed Then
                                        If ControlBeacon Then
                                            ' The beacon setting is written on every pass, and
                                            ' success always counts as a change.
                                            If dbAccess.Network_UpdateBeacon(DestMac, EnableBeacon) Then
                                                ChangesMade = True
                                            Else
                                                ItemFailed = True
                                            End If
                                        End If
                                    End If

                                    'Set flag for multicast name resolution as supported by device firmware
                                    If Not ItemFailed Then
                                        ' LLMNR is copied only when the destination's features and
                                        ' version support it, and ItemChanged decides whether it
                                        ' counts as a change.
                                        If ControlLLMNR AndAlso DEVINFO(DestModel).LLMNR.HasFeature(DestFeats, DestVersart) Then
                                            If Not dbAccess.Network_UpdateLLMNR(DestMac, SourceNet.LLMNR, ItemChanged) Then
                                                ItemFailed = True
                                            ElseIf ItemChanged Then
                                                ChangesMade = True
                                            End If
                                        End If
                                    End If

                                    'Copy SNMP data, if elected and if possible
                                    If Not ItemFailed AndAlso (ControlSNMP And SourceSNMP IsNot Nothing) AndAlso DEVINFO(DestModel).SNMP_Main.HasFeature(DestFeats, DestVersart) Then
                                        ItemChanged = False
                                        ' CopyItems and DestFeats are passed through, so
                                        ' SNMP_CopySettings copies only the selected SNMP fields
                                        ' the destination supports.
                                        If Not dbAccess.SNMP_CopySettings(SourceSNMP, DestItem, DestFeats, CopyItems, ItemChanged) Then
                                            ItemFailed = True
                                        ElseIf ItemChanged Then
                                            ChangesMade = True
                                        End If
                                    End If

                                    'Copy MQTT data, if elected and supported at destination
                                    If Not ItemFailed AndAlso (ControlMQTT And SourceMQTT IsNot Nothing) AndAlso DEVINFO(DestModel).MQTT_Main.HasFeature(DestFeats, DestVersart) Then
                                        'Check source addr and feature compatibility with destination
                                        CopyOK = False
                                        ItemChanged = False
                                        ' The MQTT server must pass the same address-style rules
                                        ' as the other hosts before MQTT_CopySettings writes the
                                        ' selected fields.
                                        If String.IsNullOrWhiteSpace(SourceMQTT.MQTTServer) Or SourceMQTTIPType = IPHOST_TYPE.IPAddr Then
                                            CopyOK = True
                                        ElseIf SourceMQTTIPType = IPHOST_TYPE.HostName AndAlso DestAddrStyle <> AddrStyles.IPOnly _
                                                AndAlso (Not LongMQTTHost Or DestAddrStyle <> AddrStyles.ShortHost) Then
                                            CopyOK = True
                                        End If
                                        If Not CopyOK Then
                                            ItemIncomplete = True
                                        ElseIf Not dbAccess.MQTT_CopySettings(SourceMQTT, DestItem, DestFeats, CopyItems, ItemChanged) Then
                                            ItemFailed = True
                                        ElseIf ItemChanged Then
                                            ChangesMade = True
                                        End If
                                    End If

                                    'If item successful, set to require update
                                    If Not ItemFailed Then
                                        ' The update-required flag is set inside the same
                                        ' transaction, and only when some step reported a change.
                                        ' A failure here rolls back everything written for this
                                        ' destination.
                                        If ChangesMade AndAlso Not dbAccess.Boxes_SetUpdateRequired(True, DestMac) Then
                                            ItemFailed = True
                                        End If
                                    End If

                                    'Complete processing of item
                                    If ItemFailed Then
                                        ' On failure, every write for this destination is undone.
                                        ' A failed commit turns an otherwise successful item into
                                        ' a failure.
                                        dbAccess.Transaction_Rollback()
                                    ElseIf Not dbAccess.Transaction_Commit Then
                                        ItemFailed = True
                                    Else
                                        Transaction = ""
                                    End If
                                End If
                            End If
                        End If
                    Catch ex As Exception
                        ' Any exception fails only the current destination: its transaction is
                        ' rolled back with the saved identifier and the loop moves on to the next
                        ' one.
                        ItemFailed = True
                        dbAccess.Transaction_Rollback(Transaction)
                        Trace.WriteLine(ex.ToString)
                    Finally
                        ' Each destination is reported exactly once, with failure taking
                        ' precedence over incompleteness. Only destinations with neither are added
                        ' to SuccessItems.
                        If Not Stopped Then
                            If ItemFailed Then
                                AnyFailure = True
                                UpdateItemResult(DestItem.ItemKey, CopyResults.Failed)
                            ElseIf ItemIncomplete Then
                                AnyIncomplete = True
                                UpdateItemResult(DestItem.ItemKey, CopyResults.Incomplete)
                            Else
                                SuccessItems.Add(DestItem.ItemKey)
                                UpdateItemResult(DestItem.ItemKey, CopyResults.Success)
                            End If
                        End If
                    End Try
                Next DestItem
            End If

            ' Incomplete outranks Failed, so one incomplete destination makes the whole copy
            ' Incomplete even when others failed.
            If AnyIncomplete Then
                Result = CopyResults.Incomplete
            ElseIf AnyFailure Then
                Result = CopyResults.Failed
            Else
                Result = CopyResults.Success
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            ' An exception outside the per-destination handler keeps an Incomplete result if one
            ' was already recorded, and otherwise reports Failed.
            If AnyIncomplete Then
                Result = CopyResults.Incomplete
            Else
                Result = CopyResults.Failed
            End If
        End Try

        Return Result
    End Function

#End Region

End Class
