' Reads a device's network and admin property files into fresh database records, filling in a
' default for any key the files lack. ReadMultiNetwork reads the network *.cfg file once, or twice
' when ReadVals asks for defaults and its path is not already the default one. Each field is taken
' from the first pass, from the last pass, or from both, following a per-field rule, so with two
' passes the later file overrides the fields they share. Both methods share ReadVals with the
' caller: they read its device type, version, features and saved-item flags, and set NeedsUpdate
' when an expected key is missing or its value was adjusted. ReadMultiAdminProps parses a separate
' key=value properties file line by line, and each method returns False on a failed read or on any
' exception.
#Region "Imports statements"

Imports System.IO
Imports System.Collections.Generic

Imports VoipDataAccess.DataItems
Imports VoipDataAccess.VoipDbMisc
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums

#End Region '###########################################################################################################################################

#Region "clsFileReader class [MultiNetwork]"

Partial Friend Class clsFileReader

#Region "Class Methods - Private"

#Region "ReadMultiNetwork Function"
    '*******************************************************************************************************
    '!Purpose: This reads the related *.cfg and other files to build the device's Network record.
    '*******************************************************************************************************
    Private Function ReadMultiNetwork _
    (ByRef ReadVals As clsFileReader.clsReadVals, ByRef NetRec As dbNetwork, ByRef VlanRec As dbVLAN, ByRef WiFiRec As dbWiFi, ByRef EncryptRec As dbEncryptComms, _
    ByRef IGMPRec As dbIGMP, ByRef ServerRecs As List(Of dbTimeServer)) As Boolean
        '*******************************************************************************************************

        Dim Index As Integer, NtpIdx As Integer, ServID As Integer, NtpKey As String
        ' Results receives the whole text of each file that ReadCompleteFile loads, and every
        ' GetItemValue call searches it, so each pass replaces the previous file's text.
        Dim Value As Integer, Results As String = ""
        Dim NumFiles As Integer
        Dim File1Read As Boolean, FullPath As String, ItemVal As String
        Dim SetupPortFound As Boolean, SetupMcastFound As Boolean
        ' CheckIt is a second result that GetItemValue hands back through ByRef for some keys. It
        ' is reused from key to key, so it only means something right after its own call.
        Dim CheckIt As Boolean, ClearDefaults As Boolean, NewServerRec As dbTimeServer, UseWiFiDefaults As Boolean

        Try
            ' These flags are reset once, before the loop, and not between passes. A setupport or
            ' setupmcast key found in the first file still counts as found during the second pass,
            ' unless that pass reads the setup values again and finds none.
            File1Read = True : SetupPortFound = False : SetupMcastFound = False
            '--
            Dim HasDebugPorts As Boolean, HasWiFi As Boolean
            Dim MacNum As String = ReadVals.MacNum
            Dim DevType As Integer = ReadVals.DevType
            Dim DevVers As Version = ReadVals.VersObj
            Dim Features As FeatureSet = ReadVals.FeatSet
            ' HasWiFi checks device type, feature set and version, and decides how InitDefaults
            ' fills the WiFi record, both here and when those defaults are reapplied later.
            HasWiFi = DEVINFO(DevType).WiFi_Main.HasFeature(Features, DevVers)
            '--
            '++ Create new record objects and initialize them.
            NetRec = New dbNetwork() : NetRec.MacNum = MacNum
            ' Every record is replaced by a new object through ByRef, so whatever the caller
            ' passed in is discarded. Fields the files never set keep their InitDefaults values;
            ' NetRec has no InitDefaults call, so its unset fields keep whatever its constructor
            ' gives.
            VlanRec = New dbVLAN() : InitDefaults(VlanRec) : VlanRec.MacNum = MacNum
            WiFiRec = New dbWiFi() : InitDefaults(WiFiRec, HasWiFi) : WiFiRec.MacNum = MacNum
            ' EncryptRec gets MacNum through InitDefaults, together with the Edit record type,
            ' rather than by a separate assignment.
            EncryptRec = New dbEncryptComms() : InitDefaults(EncryptRec, MacNum, DeviceEnums.EncryptRecTypes.Edit)
            IGMPRec = New dbIGMP() : InitDefaults(IGMPRec) : IGMPRec.MacNum = MacNum
            ' ServerRecs starts empty and only collects the extra NTP servers found on the last
            ' pass; the primary server goes into NetRec.TimeServer instead.
            ServerRecs = New List(Of dbTimeServer)
            '++ Now extract any and all available values from the property files.
            NumFiles = 1
            ' A second pass happens only when UseDefaults is True and PathIsDefault is False. For
            ' example, True and False gives NumFiles 2, and any other combination gives 1.
            ' UseWiFiDefaults keeps PathIsDefault because it also decides below whether WiFi keys
            ' are read at all.
            UseWiFiDefaults = ReadVals.PathIsDefault
            If (ReadVals.UseDefaults = True) And (UseWiFiDefaults = False) Then NumFiles = 2
            '--
            For Index = 1 To NumFiles
                '-- First load the *.cfg file
                FullPath = DataFiles.GetFileName(VoipFiles.Network)
                ' Both passes start from the same network file name. The first pass resolves it
                ' with GetFullPath's flag False and the second with True, so each pass reads
                ' whatever path GetFullPath returns for its flag.
                If Index = 1 Then FullPath = Me.GetFullPath(ReadVals, FullPath, False) Else FullPath = Me.GetFullPath(ReadVals, FullPath, True)
                ' A failed read on either pass clears File1Read, so the result is False if any
                ' file was unreadable, not only the first one. A failed first file still lets the
                ' second pass run. If the last file fails, every Index = NumFiles field keeps its
                ' initial value.
                If (Me.ReadCompleteFile(FullPath, Results) = False) Then
                    File1Read = False
                Else
                    '-- First load network data
                    If (Index = 1) Then
                        ' DHCP, IP and netmask come from the first file only, and the File, Orig
                        ' and Edit DHCP fields all start out equal.
                        NetRec.FileDHCP = StringToBool(GetItemValue(Results, "dhcp"))
                        NetRec.OrigDHCP = NetRec.FileDHCP : NetRec.EditDHCP = NetRec.FileDHCP
                        NetRec.FileIP = GetItemValue(Results, "ipaddr")
                        NetRec.EditIP = NetRec.FileIP
                        NetRec.NetMask = GetItemValue(Results, "netmask")
                    End If
                    '--
                    If (Index = 1) Then
                        ' The gateway is trimmed and then stored as an empty string if AllIPDigits
                        ' rejects it, so a malformed gateway never reaches the record.
                        NetRec.Gateway = Trim(GetItemValue(Results, "gateway"))
                        If AllIPDigits(NetRec.Gateway) = False Then NetRec.Gateway = ""
                    End If
                    '--
                    If (Index = NumFiles) Then
                        ' Val reads the leading number and CBool turns any nonzero number into
                        ' True. A missing key gives Val of an empty string, which is 0, so syslog
                        ' is off.
                        NetRec.SysLogD = CBool(Val(GetItemValue(Results, "syslogd")))
                        NetRec.SysLogDIP = GetItemValue(Results, "syslogdip")
                        ' The port is kept only when CheckIt is True and the value is all digits;
                        ' otherwise, or when it parses to 0, DEF_SYSLOG_PORT is used. For example,
                        ' "514" is kept, while "0" and "abc" both give the default.
                        ItemVal = GetItemValue(Results, "syslogdport", CheckIt)
                        If (CheckIt = True) And (IsDigitString(ItemVal) = True) Then
                            NetRec.SysLogDPort = CInt(Val(ItemVal))
                            If NetRec.SysLogDPort <= 0 Then NetRec.SysLogDPort = DEF_SYSLOG_PORT
                        Else
                            NetRec.SysLogDPort = DEF_SYSLOG_PORT
                        End If
                        '--
                        ItemVal = GetItemValue(Results, "syslogdtransport", CheckIt)
                        ' The transport falls back to 0 rather than to a named constant when the
                        ' key is missing or not numeric.
                        If (CheckIt = True) And (IsDigitString(ItemVal) = True) Then
                            NetRec.SyslogDTransport = CInt(Val(ItemVal))
                        Else
                            NetRec.SyslogDTransport = 0
                        End If
                    End If
                    '--
                    If (Index = NumFiles) Then
                        ' From here on, a missing key usually both stores a default and raises
                        ' ReadVals.NeedsUpdate, marking that the record now holds values the file
                        ' did not contain.
                        ItemVal = GetItemValue(Results, "v1ctlport")
                        If Len(ItemVal) = 0 Then
                            ReadVals.NeedsUpdate = True
                            NetRec.V1CtlPort = DEF_NET_V1CTLPORT
                        Else
                            NetRec.V1CtlPort = CInt(Val(ItemVal))
                        End If
                    End If
                    '--
                    If (Index = NumFiles) Then
                        ItemVal = GetItemValue(Results, "v1mcast")
                        If Len(ItemVal) = 0 Then
                            ReadVals.NeedsUpdate = True
                            NetRec.V1Mcast = "239.1.1.1"
                        Else
                            NetRec.V1Mcast = ItemVal
                        End If
                    End If
                    '--
                    If (Index = 1 Or ((Index = 2) And (ReadVals.SavedItems.SetupValues = False))) Then
                        ' Blocks guarded this way run on the first pass and run again on the
                        ' second unless SavedItems.SetupValues is set, in which case the first
                        ' file's values stand. With a single pass only the Index = 1 part applies.
                        ItemVal = GetItemValue(Results, "setupport")
                        ' When setupport is missing, the v2ctlport value becomes the setup port
                        ' and SetupPortFound stays False. For example, a file with v2ctlport=5000
                        ' and no setupport gives SetupPort 5000, and later V2CtlPort gets
                        ' DEF_NET_V2CTLPORT rather than 5000.
                        If Len(ItemVal) = 0 Then
                            SetupPortFound = False
                            ReadVals.NeedsUpdate = True
                            ItemVal = GetItemValue(Results, "v2ctlport")
                            If Len(ItemVal) = 0 Then
                                NetRec.SetupPort = DEF_NET_SETUPPORT
                            Else
                                NetRec.SetupPort = CInt(Val(ItemVal))
                            End If
                        Else
                            SetupPortFound = True
                            NetRec.SetupPort = CInt(Val(ItemVal))
                        End If
                    End If
                    '--
                    If (Index = 1 Or ((Index = 2) And (ReadVals.SavedItems.SetupValues = False))) Then
                        ' This uses the same fallback for the multicast address: without
                        ' setupmcast, the v2ctlmcast value becomes SetupMcast and SetupMcastFound
                        ' stays False.
                        ItemVal = GetItemValue(Results, "setupmcast")
                        If Len(ItemVal) = 0 Then
                            SetupMcastFound = False
                            ReadVals.NeedsUpdate = True
                            ItemVal = GetItemValue(Results, "v2ctlmcast")
                            If Len(ItemVal) = 0 Then
                                NetRec.SetupMcast = "239.1.1.2"
                            Else
                                NetRec.SetupMcast = ItemVal
                            End If
                        Else
                            SetupMcastFound = True
                            NetRec.SetupMcast = ItemVal
                        End If
                    End If
                    '--
                    If (Index = NumFiles) Then
                        ItemVal = GetItemValue(Results, "v2audioport")
                        If Len(ItemVal) = 0 Then
                            ReadVals.NeedsUpdate = True
                            NetRec.V2AudioPort = DEF_NET_V2AUDIOPORT
                        Else
                            NetRec.V2AudioPort = CInt(Val(ItemVal))
                        End If
                    End If
                    '--
                    If (Index = NumFiles) Then
                        ItemVal = GetItemValue(Results, "v2audiomcast")
                        If Len(ItemVal) = 0 Then
                            ReadVals.NeedsUpdate = True
                            NetRec.V2AudioMcast = "239.1.1.3"
                        Else
                            NetRec.V2AudioMcast = ItemVal
                        End If
                    End If
                    '--
                    If (Index = NumFiles) Then
                        ' V2CtlPort is read from the file only when setupport was found. Otherwise
                        ' the v2ctlport value has already been used as SetupPort, so the default
                        ' is stored and NeedsUpdate is raised.
                        If SetupPortFound = False Then
                            ReadVals.NeedsUpdate = True
                            NetRec.V2CtlPort = DEF_NET_V2CTLPORT
                        Else
                            ItemVal = GetItemValue(Results, "v2ctlport")
                            If Len(ItemVal) = 0 Then
                                ReadVals.NeedsUpdate = True
                                NetRec.V2CtlPort = DEF_NET_V2CTLPORT
                            Else
                                NetRec.V2CtlPort = CInt(Val(ItemVal))
                            End If
                        End If
                    End If
                    '--
                    If (Index = NumFiles) Then
                        ' This follows the V2CtlPort rule for the control multicast address, with
                        ' the same fixed default in both fallback branches.
                        If SetupMcastFound = False Then
                            ReadVals.NeedsUpdate = True
                            NetRec.V2CtlMcast = "239.1.1.4"
                        Else
                            ItemVal = GetItemValue(Results, "v2ctlmcast")
                            If Len(ItemVal) = 0 Then
                                ReadVals.NeedsUpdate = True
                                NetRec.V2CtlMcast = "239.1.1.4"
                            Else
                                NetRec.V2CtlMcast = ItemVal
                            End If
                        End If
                    End If
                    '--
                    If (Index = 1 Or ((Index = 2) And (ReadVals.SavedItems.DNS = False))) Then
                        ' DNS values are stored even when empty. NeedsUpdate is raised only when a
                        ' value is empty and CheckIt is False, so an empty value with CheckIt True
                        ' is accepted without flagging. SavedItems.DNS governs the second pass the
                        ' way SetupValues does above.
                        ItemVal = GetItemValue(Results, "dns1", CheckIt)
                        NetRec.DNS1 = ItemVal
                        If (Len(ItemVal) = 0) And (CheckIt = False) Then
                            ReadVals.NeedsUpdate = True
                        End If
                        ItemVal = GetItemValue(Results, "dns2", CheckIt)
                        NetRec.DNS2 = ItemVal
                        If (Len(ItemVal) = 0) And (CheckIt = False) Then
                            ReadVals.NeedsUpdate = True
                        End If
                    End If
                    '--
                    If (Index = NumFiles) Then
                        ' The primary NTP address is stored exactly as read, possibly empty, with
                        ' no default and no NeedsUpdate.
                        ItemVal = GetItemValue(Results, "ntp", CheckIt)
                        NetRec.TimeServer = ItemVal
                    End If
                    '--
                    If (Index = NumFiles) Then
                        ' Beacon defaults to True when the key is missing. A present value goes
                        ' through Val and CBool, so "0" gives False and any other number gives
                        ' True.
                        ItemVal = GetItemValue(Results, "beacon")
                        If (Len(ItemVal) > 0) Then
                            NetRec.Beacon = CBool(Val(ItemVal))
                        Else
                            NetRec.Beacon = True
                            ReadVals.NeedsUpdate = True
                        End If
                    End If
                    '--
                    If (Index = NumFiles) Then
                        ' The raw value goes through DeviceInfo.TranslateDSCP, and NeedsUpdate is
                        ' raised whenever the translated value differs from the file's. A missing
                        ' key stores 999 without raising NeedsUpdate.
                        ItemVal = GetItemValue(Results, "tosbits")
                        If (Len(ItemVal) > 0) Then
                            Value = CInt(Val(ItemVal))
                            NetRec.TOSBits = DeviceInfo.TranslateDSCP(Value)
                            If (Value <> NetRec.TOSBits) Then ReadVals.NeedsUpdate = True
                        Else
                            NetRec.TOSBits = 999
                        End If
                    End If
                    '--
                    If (Index = 1 Or ((Index = 2) And (ReadVals.SavedItems.SetupValues = False))) Then
                        ' The secondary port follows the setup-values pass rule; when it is
                        ' missing, 0 is stored.
                        ItemVal = GetItemValue(Results, "secondaryport")
                        If (Len(ItemVal) > 0) Then
                            NetRec.SecSetupPort = CInt(Val(ItemVal))
                        Else
                            NetRec.SecSetupPort = 0
                            ' A missing secondaryport is flagged only on devices whose
                            ' SetupPortType is Secondary. A missing routerport, below, is flagged
                            ' only on devices where it is NotSupported.
                            If (DEVINFO(DevType).SetupPortType = SetupPortTypes.Secondary) Then ReadVals.NeedsUpdate = True
                        End If
                    End If
                    '--
                    If (Index = NumFiles) Then
                        ' stun1 is stored as read, with no default.
                        ItemVal = GetItemValue(Results, "stun1", CheckIt)
                        NetRec.StunServer = ItemVal
                    End If
                    '--
                    If (Index = NumFiles) Then
                        HasDebugPorts = DEVINFO(DevType).UseDebugPorts.HasFeature(DevVers)
                        '--
                        ItemVal = GetItemValue(Results, "debugport")
                        If (Len(ItemVal) > 0) Then
                            NetRec.DebugPort = CInt(Val(ItemVal))
                        Else
                            NetRec.DebugPort = 0
                            If (HasDebugPorts = True) Then ReadVals.NeedsUpdate = True
                        End If
                        '--
                        ItemVal = GetItemValue(Results, "debugsecport")
                        If (Len(ItemVal) > 0) Then
                            NetRec.DebugSecPort = CInt(Val(ItemVal))
                        Else
                            NetRec.DebugSecPort = 0
                            If (HasDebugPorts = True) Then ReadVals.NeedsUpdate = True
                        End If
                        '--
                        ItemVal = GetItemValue(Results, "debugmcast")
                        If (Len(ItemVal) > 0) Then
                            NetRec.DebugMcast = ItemVal
                        Else
                            NetRec.DebugMcast = "0.0.0.0"
                            If (HasDebugPorts = True) Then ReadVals.NeedsUpdate = True
                        End If
                    End If
                    '--
                    If (Index = 1 Or ((Index = 2) And (ReadVals.SavedItems.SetupValues = False))) Then
                        ' The router port follows the setup-values pass rule too; when it is
                        ' missing, 0 is stored.
                        ItemVal = GetItemValue(Results, "routerport")
                        If (Len(ItemVal) > 0) Then
                            NetRec.RouterPort = CInt(Val(ItemVal))
                        Else
                            NetRec.RouterPort = 0
                            If (DEVINFO(DevType).SetupPortType = SetupPortTypes.Router) Then ReadVals.NeedsUpdate = True
                        End If
                    End If
                    '--
                    If (Index = NumFiles) Then
                        ' sipexternip is stored as read, with no default.
                        ItemVal = GetItemValue(Results, "sipexternip", CheckIt)
                        NetRec.SIPExternIP = ItemVal
                    End If
                    '--
                    If Index = 1 Then
                        ' The DHCP timeout follows the syslog port pattern: it is kept only when
                        ' CheckIt is True and the value is all digits, and otherwise set to 180.
                        ItemVal = GetItemValue(Results, "dhcptimeout", CheckIt)
                        If (CheckIt = True) And (IsDigitString(ItemVal) = True) Then
                            NetRec.DHCPTimeout = CInt(Val(ItemVal))
                        Else
                            NetRec.DHCPTimeout = 180
                        End If
                        '--
                        ItemVal = GetItemValue(Results, "dhcpdefaultip")
                        ' The three fallback addresses are read from the first file only, and
                        ' blank or whitespace values are stored as empty. If either the IP or the
                        ' mask is blank, all three are cleared, so a partial set never survives.
                        ' For example, an IP and gateway with a blank mask leaves all three empty.
                        NetRec.DefaultIP = If(String.IsNullOrWhiteSpace(ItemVal) = True, "", ItemVal)
                        ItemVal = GetItemValue(Results, "dhcpdefaultnm")
                        NetRec.DefaultNM = If(String.IsNullOrWhiteSpace(ItemVal) = True, "", ItemVal)
                        ItemVal = GetItemValue(Results, "dhcpdefaultgw")
                        NetRec.DefaultGW = If(String.IsNullOrWhiteSpace(ItemVal) = True, "", ItemVal)
                        If String.IsNullOrWhiteSpace(NetRec.DefaultIP) Or String.IsNullOrWhiteSpace(NetRec.DefaultNM) Then
                            NetRec.DefaultIP = "" : NetRec.DefaultNM = "" : NetRec.DefaultGW = ""
                        End If
                        '--
                    ElseIf Index = 2 Then
                        ' The second pass reads no DHCP-default keys. It keeps the first file's
                        ' timeout and addresses only when DHCP is on and DefaultIP equals
                        ' ReadVals.IPAddr; otherwise it resets them to 180 and blanks. DHCP off
                        ' therefore always clears them.
                        ClearDefaults = True
                        If NetRec.FileDHCP = True Then
                            If String.IsNullOrWhiteSpace(NetRec.DefaultIP) = False Then
                                If NetRec.DefaultIP = ReadVals.IPAddr Then ClearDefaults = False
                            End If
                        End If
                        If ClearDefaults = True Then
                            NetRec.DHCPTimeout = 180
                            NetRec.DefaultIP = ""
                            NetRec.DefaultNM = "" : NetRec.DefaultGW = ""
                        End If
                    End If
                    '--
                    If Index = NumFiles Then
                        ' LLMNR defaults to True when the key is missing or blank.
                        ItemVal = GetItemValue(Results, "llmnr")
                        If String.IsNullOrWhiteSpace(ItemVal) = False Then
                            NetRec.LLMNR = StringToBool(ItemVal)
                        Else
                            NetRec.LLMNR = True
                        End If
                    End If
                    '--
                    If Index = NumFiles Then
                        ' When the key is missing, the fallback order comes from the device
                        ' table's DefaultNtpOrder.
                        ItemVal = GetItemValue(Results, "ntpfallbackorder")
                        If String.IsNullOrWhiteSpace(ItemVal) = False Then
                            NetRec.NtpOrder = CInt(Val(ItemVal))
                        Else
                            NetRec.NtpOrder = CInt(DEVINFO(DevType).DefaultNtpOrder)
                        End If
                        '--
                        '-- Now look for the additional NTP servers.
                        For NtpIdx = 1 To 2
                            ' The keys checked are ntp2 and ntp3, from NtpIdx + 1. ServID starts
                            ' at 0 and only rises when a server is added, so IDs stay consecutive:
                            ' with ntp2 blank and ntp3 set, the ntp3 server gets ID 0.
                            NtpKey = $"ntp{NtpIdx + 1}"
                            ItemVal = GetItemValue(Results, NtpKey)
                            If String.IsNullOrWhiteSpace(ItemVal) = False Then
                                NewServerRec = New dbTimeServer()
                                NewServerRec.MacNum = MacNum : NewServerRec.ServerID = ServID : NewServerRec.ServerAddress = ItemVal
                                ServerRecs.Add(NewServerRec) : ServID += 1
                            End If
                        Next
                    End If
                    '--
                    If Index = NumFiles Then
                        ' IsDigitString gates CInt here, so only a digit-only value is converted
                        ' and CInt never sees text it cannot parse; anything else gives 0.
                        ItemVal = GetItemValue(Results, "vlan_static_id")
                        If IsDigitString(ItemVal) Then
                            VlanRec.StaticID = CInt(ItemVal)
                        Else
                            VlanRec.StaticID = 0
                        End If
                        ItemVal = GetItemValue(Results, "vlan_dhcp")
                        If String.IsNullOrWhiteSpace(ItemVal) = False Then
                            VlanRec.VlanDHCP = StringToBool(ItemVal)
                        Else
                            VlanRec.VlanDHCP = False
                        End If
                        ItemVal = GetItemValue(Results, "vlan_lldp")
                        If String.IsNullOrWhiteSpace(ItemVal) = False Then
                            VlanRec.VlanLLDP = StringToBool(ItemVal)
                        Else
                            VlanRec.VlanLLDP = False
                        End If
                        ' The application type defaults to 1 and the LLDP timeout to 60 when the
                        ' value is not digit-only, while the two VLAN flags default to False.
                        ItemVal = GetItemValue(Results, "vlan_app")
                        If IsDigitString(ItemVal) Then
                            VlanRec.VlanAppType = CInt(ItemVal)
                        Else
                            VlanRec.VlanAppType = 1
                        End If
                        ItemVal = GetItemValue(Results, "vlan_lldp_timeout")
                        If IsDigitString(ItemVal) Then
                            VlanRec.LLDPTimeout = CInt(ItemVal)
                        Else
                            VlanRec.LLDPTimeout = 60
                        End If
                    End If
                    '--
                    If Index = NumFiles Then
                        ' WiFi keys are read only on a single pass whose path is not the default
                        ' one. A second pass or a default path reapplies InitDefaults instead, so
                        ' any WiFi keys in those files are ignored.
                        If (Index = 2) Or (UseWiFiDefaults = True) Then
                            InitDefaults(WiFiRec, HasWiFi) : WiFiRec.MacNum = MacNum
                        Else
                            ' Each WiFi key replaces the InitDefaults value only when CheckIt is
                            ' True, and the numeric keys must also be all digits; otherwise the
                            ' default stays.
                            ItemVal = GetItemValue(Results, "intfconfig", CheckIt)
                            If (CheckIt = True) AndAlso (IsDigitString(ItemVal) = True) Then WiFiRec.IntfConfig = CInt(ItemVal)
                            ItemVal = GetItemValue(Results, "wifiauth", CheckIt)
                            If (CheckIt = True) AndAlso (IsDigitString(ItemVal) = True) Then WiFiRec.WiFiAuth = CInt(ItemVal)
                            ItemVal = GetItemValue(Results, "wifissid", CheckIt)
                            ' SSIDs are stored as base64-decoded text.
                            If (CheckIt = True) Then WiFiRec.WiFiSSID = DataHelper.DecodeBase64String(ItemVal)
                            ItemVal = GetItemValue(Results, "wifipassword", CheckIt)
                            ' In this single-line If, both statements after Then run only when
                            ' CheckIt is True. The password is decoded from base64 and passed
                            ' through EncryptPasswdForDB, so the record holds the transformed form
                            ' rather than the file text.
                            If (CheckIt = True) Then ItemVal = DataHelper.DecodeBase64String(ItemVal) : WiFiRec.WiFiPasswd = DataHelper.EncryptPasswdForDB(ItemVal)
                            ItemVal = GetItemValue(Results, "wifiapenabled", CheckIt)
                            If (CheckIt = True) Then WiFiRec.APEnabled = StringToBool(ItemVal)
                            ItemVal = GetItemValue(Results, "wifiapssid", CheckIt)
                            If (CheckIt = True) Then WiFiRec.APSSID = DataHelper.DecodeBase64String(ItemVal)
                            ItemVal = GetItemValue(Results, "wifiappassword", CheckIt)
                            If (CheckIt = True) Then ItemVal = DataHelper.DecodeBase64String(ItemVal) : WiFiRec.APPasswd = DataHelper.EncryptPasswdForDB(ItemVal)
                        End If
                    End If
                    '--
                    If Index = NumFiles Then
                        ' IGMP keep-alive defaults to off, with interval 10 and port 4127, when a
                        ' key is missing or not digit-only.
                        ItemVal = GetItemValue(Results, "igmpkaenabled")
                        If String.IsNullOrWhiteSpace(ItemVal) = False Then
                            IGMPRec.KAEnabled = StringToBool(ItemVal)
                        Else
                            IGMPRec.KAEnabled = False
                        End If
                        ItemVal = GetItemValue(Results, "igmpkainterval")
                        If IsDigitString(ItemVal) Then
                            IGMPRec.KAInterval = CInt(ItemVal)
                        Else
                            IGMPRec.KAInterval = 10
                        End If
                        ItemVal = GetItemValue(Results, "igmpkaport")
                        If IsDigitString(ItemVal) Then
                            IGMPRec.KAPort = CInt(ItemVal)
                        Else
                            IGMPRec.KAPort = 4127
                        End If
                    End If
                    '--
                    If Index = 1 Then
                        ' Encryption settings come from the first file only, whatever the pass
                        ' count. The flag defaults to False and audio encryption to True.
                        ItemVal = GetItemValue(Results, "vscenabled")
                        If String.IsNullOrWhiteSpace(ItemVal) = False Then
                            EncryptRec.EncryptFlag = StringToBool(ItemVal)
                        Else
                            EncryptRec.EncryptFlag = False
                        End If
                        ItemVal = GetItemValue(Results, "vscaudioenabled")
                        If String.IsNullOrWhiteSpace(ItemVal) = False Then
                            EncryptRec.EncryptAudio = StringToBool(ItemVal)
                        Else
                            EncryptRec.EncryptAudio = True
                        End If
                        ItemVal = GetItemValue(Results, "vsckey")
                        ' A blank key leaves EncryptKey as InitDefaults set it; a present key is
                        ' passed through FixBase64String before it is stored.
                        If String.IsNullOrWhiteSpace(ItemVal) = False Then EncryptRec.EncryptKey = DataHelper.FixBase64String(ItemVal)
                    End If
                    '--
                    If Index = NumFiles Then
                        ' The three HTTPS flags are read independently, each False when missing,
                        ' and nothing here makes them consistent with one another.
                        ItemVal = GetItemValue(Results, "httpsDefault")
                        If String.IsNullOrWhiteSpace(ItemVal) = False Then
                            NetRec.HttpsDefault = StringToBool(ItemVal)
                        Else
                            NetRec.HttpsDefault = False
                        End If
                        ItemVal = GetItemValue(Results, "https")
                        If String.IsNullOrWhiteSpace(ItemVal) = False Then
                            NetRec.HttpsFlag = StringToBool(ItemVal)
                        Else
                            NetRec.HttpsFlag = False
                        End If
                        ItemVal = GetItemValue(Results, "httpsOnly")
                        If String.IsNullOrWhiteSpace(ItemVal) = False Then
                            NetRec.HttpsOnly = StringToBool(ItemVal)
                        Else
                            NetRec.HttpsOnly = False
                        End If
                    End If
                End If
            Next Index
            '--
            Return File1Read
        Catch ex As Exception
            ' Any exception is traced and turned into False. The records already assigned through
            ' ByRef keep whatever was filled before the failure.
            Trace.WriteLine(ex.ToString) : Return False
        End Try

    End Function
#End Region '==================================================================================================================================

#Region "ReadMultiAdminProps Function"
    '*******************************************************************************************************
    '!Purpose:      This function reads the various device properties files one by one.
    '*******************************************************************************************************
    Private Function ReadMultiAdminProps _
    (ByRef ReadVals As clsFileReader.clsReadVals, ByRef PropsRec As dbAdminProps, ByRef IOCodeRec As dbCodeMisc) As Boolean
        '*******************************************************************************************************

        Dim LineStr As String, FullPath As String
        Dim VarName As String, VarVal As String
        Dim ReadOK As Boolean, ValPos As Integer
        ' FileStrm starts as Nothing so that the Finally block can tell whether a file was
        ' actually opened.
        Dim FileStrm As StreamReader = Nothing

        Try
            ReadOK = True
            ' Both records are created before the file check, so a missing file still hands back
            ' default records with MacNum set, together with the False result.
            PropsRec = New dbAdminProps() : InitDefaults(PropsRec) : PropsRec.MacNum = ReadVals.MacNum
            IOCodeRec = New dbCodeMisc(ReadVals.MacNum, 0, 5)
            '--
            '++ Obtain a reference to the *.properties file
            FullPath = DataFiles.GetFileName(VoipFiles.AdminProps)
            FullPath = Me.GetFullPath(ReadVals, FullPath)
            '--
            If (File.Exists(FullPath) = False) Then
                ' A missing file raises no exception; the method just returns False and the
                ' default records stand.
                ReadOK = False
            Else
                FileStrm = File.OpenText(FullPath)
                '++ Now lets read the thing.
                Do While (FileStrm.Peek <> -1)
                    VarName = "" : VarVal = ""
                    ' Peek returns -1 only at the end of the stream, so the loop reads every line,
                    ' including a last one without a trailing newline.
                    LineStr = FileStrm.ReadLine()
                    ' Empty lines are skipped before any parsing.
                    If (LineStr.Length > 0) Then
                        ' ValPos > 1 needs at least one character before "=", so lines without "="
                        ' or starting with it are ignored. The name is lowercased but not trimmed,
                        ' while the value is trimmed. For example, "CodecType=3" gives codectype
                        ' and 3, but "codectype = 3" gives a name ending in a space, which matches
                        ' nothing.
                        ValPos = InStr(LineStr, "=")
                        If ValPos > 1 Then
                            VarName = LCase$(Mid$(LineStr, 1, ValPos - 1))
                            If (ValPos < LineStr.Length) Then VarVal = Trim$(Mid$(LineStr, ValPos + 1))
                            '--
                            '++ Save the values in the appropriate variables.
                            If (VarName = "ringbacktimeout") Then
                                ' Names must match exactly after lowercasing, and unknown names
                                ' are skipped. A repeated key overwrites the earlier value, and
                                ' Val turns a non-numeric value into 0.
                                PropsRec.RingbackTimeout = CInt(Val(VarVal))
                            ElseIf (VarName = "iodialcode") Then
                                IOCodeRec.DialCode = VarVal
                            ElseIf (VarName = "iodesc") Then
                                IOCodeRec.Description = VarVal
                            ElseIf (VarName = "codectype") Then
                                PropsRec.CodecType = CInt(Val(VarVal))
                            End If
                        End If
                    End If
                Loop
            End If
            '--
            Return ReadOK
        Catch ex As Exception
            ' Any exception is traced and turned into False, and the records keep whatever was
            ' read before it.
            Trace.WriteLine(ex.ToString) : Return False
        Finally
            ' Finally closes the stream on every path, including after an exception, and does
            ' nothing when the file was never opened.
            If (FileStrm IsNot Nothing) Then FileStrm.Close() : FileStrm = Nothing
        End Try

    End Function
#End Region '==================================================================================================================================

#End Region '========================================================================================================================================

End Class
#End Region
