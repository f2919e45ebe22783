' Writes one device's configuration into a set of text files under FilePath, with one function for
' each file: LED control, network settings, scope definitions, groups (with their names and scope
' files), used codes and the static cache. Each function reads records through modVIPTool.dbAccess
' and uses DEVINFO feature checks for the device type and version to pick which keys or rows to
' emit. It opens the file with CreateTextFile and returns True only when every lookup and write
' succeeded; exceptions are traced and turned into False. WriteScopeDefs and WriteGroups share
' state through ByRef sets. WriteGroups accepts a group with a positive scope only if that scope
' ID is in UsedScopeIDS, so scope definitions need writing first for scoped groups to appear.
' WriteGroups returns the group IDs it wrote in UsedGroups.
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo

Partial Friend Class clsFileWriter

    ''' <summary>
    ''' Writes the LED control file as two key=value lines taken from the device's LED record. If no
    ''' record is found, no file is created and the result is False. A failing write is traced and
    ''' also returns False.
    ''' </summary>
    Private Function WriteLedCtrl(ByVal MacNum As String, ByVal FilePath As String) As Boolean

        Dim bRetVal As Boolean
        Dim sw As System.IO.StreamWriter = Nothing
        Dim item As VoipDataAccess.DataItems.dbLedCtrl = Nothing

        Try

            bRetVal = False

            Dim FileName As String = FilePath & DataFiles.GetFileName(DeviceEnums.VoipFiles.LedCtrl)

            ' The file is created only after the record lookup succeeds, so a missing record
            ' creates no new file.
            If modVIPTool.dbAccess.LedCtrl_GetItem(MacNum, item) Then

                sw = CreateTextFile(FileName)
                sw.WriteLine("speaker_fault=" & item.SpeakerFault)
                sw.WriteLine("line_fault=" & item.LineFault)

                sw.Flush()
                sw.Close()
                ' Clearing sw after the explicit Close keeps the Finally block from closing it
                ' again; the other writers below follow the same pattern.
                sw = Nothing

                bRetVal = True

            End If

            Return bRetVal

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)
            Return bRetVal

        Finally
            ' sw is still set here only when an exception stopped the writes, so the partly
            ' written stream is closed here.
            If Not sw Is Nothing Then
                sw.Close()
                sw = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Builds the network file as key=value lines from the network record, plus time server, VLAN,
    ''' WiFi, voice encryption and IGMP data. Each lookup runs only while bWorking is still True, so
    ''' the first failed fetch skips the rest and the file is never created. Optional sections are
    ''' written when the device's feature set and version support them, or when the stored record
    ''' holds non-default data. This means values saved for a device still reach the file even when
    ''' its feature check is negative.
    ''' </summary>
    Private Function WriteNetwork(ByVal MacNum As String, ByVal FilePath As String, ByVal DevType As Integer, _
                                  ByVal FeatSet As FeatureSet, ByVal VersObj As Version) As Boolean

        Dim bRetVal As Boolean
        Dim nIdx As Integer
        Dim nNDX As Integer
        Dim sFileName As String
        Dim nTmp As Integer
        Dim sTmp As String
        Dim sTmp2 As String
        Dim nSrvNdx As Integer
        Dim sText As String
        Dim bWorking As Boolean
        Dim bDoAuto As Boolean
        Dim bHasWiFi As Boolean

        Dim fw As System.IO.StreamWriter = Nothing
        Dim netrec As VoipDataAccess.DataItems.dbNetwork = Nothing
        Dim vlanrec As VoipDataAccess.DataItems.dbVLAN = Nothing
        Dim wifirec As VoipDataAccess.DataItems.dbWiFi = Nothing
        Dim igmprec As VoipDataAccess.DataItems.dbIGMP = Nothing
        Dim encryprec As VoipDataAccess.DataItems.dbEncryptComms = Nothing
        Dim tservers As List(Of VoipDataAccess.DataItems.dbTimeServer) = Nothing

        Try

            bRetVal = False
            ' bWorking gates every later step. Once any lookup fails, no further lookup runs and
            ' the result stays False.
            bWorking = True

            'always must write network file even if it is just the DHCP flag
            '==================================================================================
            bHasWiFi = DEVINFO(DevType).WiFi_Main.HasFeature(FeatSet, VersObj)

            If bWorking Then
                ' The network record and the time server list are the two required lookups. If
                ' either fails, nothing is written.
                If Not modVIPTool.dbAccess.Network_GetItem(netrec, MacNum) Then bWorking = False
            End If

            'get the time servers for the device
            '==================================================================================
            If bWorking Then
                If Not modVIPTool.dbAccess.TimeServers_GetAll(MacNum, tservers) Then bWorking = False
            End If

            'perhaps vlan record is not available
            '==================================================================================
            If bWorking Then
                ' A missing VLAN row is not an error: a default record is built so the checks
                ' below have values to read. A row that exists but cannot be read does stop the
                ' export.
                If modVIPTool.dbAccess.VLAN_Exists(MacNum) Then
                    If Not modVIPTool.dbAccess.VLAN_GetItem(MacNum, vlanrec) Then bWorking = False
                Else
                    vlanrec = New VoipDataAccess.DataItems.dbVLAN()
                    InitDefaults(vlanrec)
                    vlanrec.MacNum = MacNum
                End If
            End If

            'perhaps wifi not available
            '==================================================================================
            If bWorking Then
                ' The default WiFi record depends on whether the device has WiFi, so bHasWiFi is
                ' passed to InitDefaults; HasDefaultSettings later compares against those
                ' defaults.
                If modVIPTool.dbAccess.WiFi_Exists(MacNum) Then
                    If Not modVIPTool.dbAccess.WiFi_GetItem(MacNum, wifirec) Then bWorking = False
                Else
                    wifirec = New VoipDataAccess.DataItems.dbWiFi()
                    InitDefaults(wifirec, bHasWiFi)
                    wifirec.MacNum = MacNum
                End If
            End If

            'perhaps EncryptVoip record is not available
            '==================================================================================
            If bWorking Then
                ' Encryption rows are keyed by MAC and record type, and only the EncryptVoip type
                ' is used here. Its default record gets MacNum through InitDefaults rather than by
                ' a later assignment.
                If modVIPTool.dbAccess.EncryptComms_Exists(MacNum, DeviceEnums.EncryptRecTypes.EncryptVoip) Then
                    If Not modVIPTool.dbAccess.EncryptComms_GetItem(MacNum, DeviceEnums.EncryptRecTypes.EncryptVoip, encryprec) Then bWorking = False
                Else
                    encryprec = New VoipDataAccess.DataItems.dbEncryptComms()
                    InitDefaults(encryprec, MacNum, DeviceEnums.EncryptRecTypes.EncryptVoip)
                End If
            End If

            'perhaps IGMP record is not available
            '==================================================================================
            If bWorking Then
                ' The IGMP record follows the same rule: a missing row is replaced with defaults,
                ' and an unreadable row fails.
                If modVIPTool.dbAccess.IGMP_Exists(MacNum) Then
                    If Not modVIPTool.dbAccess.IGMP_GetItem(MacNum, igmprec) Then bWorking = False
                Else
                    igmprec = New VoipDataAccess.DataItems.dbIGMP()
                    InitDefaults(igmprec)
                    igmprec.MacNum = MacNum
                End If
            End If

            'write the file
            '==================================================================================
            If bWorking Then

                sFileName = FilePath & DataFiles.GetFileName(DeviceEnums.VoipFiles.Network)
                fw = CreateTextFile(sFileName)

                If Not netrec.EditDHCP Then
                    fw.WriteLine("dhcp=0")
                Else
                    fw.WriteLine("dhcp=1")
                    If DEVINFO(DevType).HasDHCPRuntime Then
                        netrec.EditIP = "0.0.0.0"
                        netrec.NetMask = "0.0.0.0"
                        netrec.Gateway = ""
                        netrec.DNS1 = ""
                        netrec.DNS2 = ""
                    End If
                End If

                fw.WriteLine("ipaddr=" & netrec.EditIP)
                fw.WriteLine("netmask=" & netrec.NetMask)

                If netrec.Gateway = "0.0.0.0" Then
                    fw.WriteLine("gateway=")
                Else
                    fw.WriteLine("gateway=" & netrec.Gateway)
                End If

                If netrec.SysLogD Then
                    fw.WriteLine("syslogd=1")
                Else
                    fw.WriteLine("syslogd=0")
                End If

                If netrec.SysLogDIP = "0.0.0.0" Then
                    fw.WriteLine("syslogdip=")
                Else
                    fw.WriteLine("syslogdip=" & netrec.SysLogDIP)
                End If

                fw.WriteLine("v1ctlport=" & netrec.V1CtlPort)
                fw.WriteLine("v1mcast=" & netrec.V1Mcast)

                fw.WriteLine("setupport=" & netrec.SetupPort)
                fw.WriteLine("setupmcast=" & netrec.SetupMcast)

                fw.WriteLine("v2audioport=" & netrec.V2AudioPort)
                fw.WriteLine("v2audiomcast=" & netrec.V2AudioMcast)

                fw.WriteLine("v2ctlport=" & netrec.V2CtlPort)
                fw.WriteLine("v2ctlmcast=" & netrec.V2CtlMcast)

                fw.WriteLine("dns1=" & netrec.DNS1)
                fw.WriteLine("dns2=" & netrec.DNS2)

                If netrec.TimeServer = "0.0.0.0" Then
                    fw.WriteLine("ntp=")
                Else
                    fw.WriteLine("ntp=" & netrec.TimeServer)
                End If

                If netrec.Beacon Then
                    fw.WriteLine("beacon=1")
                Else
                    fw.WriteLine("beacon=0")
                End If

                ' TOS bits must fit in one byte. Any value outside 0 to 255 is replaced by 184: a
                ' stored -1 or 300 writes tosbits=184, while 0 and 255 are kept.
                nTmp = netrec.TOSBits
                If nTmp < 0 Or nTmp > 255 Then nTmp = 184
                fw.WriteLine("tosbits=" & nTmp)

                ' A zero port means unset and falls back to a fixed default. Here that default is
                ' 4120; the debug, debug secondary and router ports below use 4121, 4122 and 4197.
                nTmp = netrec.SecSetupPort
                If nTmp = 0 Then nTmp = 4120
                fw.WriteLine("secondaryport=" & nTmp)

                If netrec.StunServer = "0.0.0.0" Then
                    fw.WriteLine("stun1=")
                Else
                    fw.WriteLine("stun1=" & netrec.StunServer)
                End If

                If DEVINFO(DevType).UseDebugPorts.HasFeature(VersObj) Then
                    nTmp = netrec.DebugPort
                    If nTmp = 0 Then nTmp = 4121
                    fw.WriteLine("debugport=" & nTmp)

                    nTmp = netrec.DebugSecPort
                    If nTmp = 0 Then nTmp = 4122
                    fw.WriteLine("debugsecport=" & nTmp)

                    sTmp = netrec.DebugMcast
                    If Not DeviceSupport.IsDefinedAddress(sTmp) Then sTmp = "239.1.1.5"
                    fw.WriteLine("debugmcast=" & sTmp)
                End If

                ' routerport exists only for devices whose setup port type is Router.
                If DEVINFO(DevType).SetupPortType = DeviceEnums.SetupPortTypes.Router Then
                    nTmp = netrec.RouterPort
                    If nTmp = 0 Then nTmp = 4197
                    fw.WriteLine("routerport=" & nTmp)
                End If

                'Note that the sipexternip may not be stored in relative storage if it is not editable,
                'If it is blank, we have to assume the command's value will change to default.
                sText = Trim(netrec.SIPExternIP)
                If Not String.IsNullOrWhiteSpace(sText) AndAlso sText <> "0.0.0.0" Then
                    fw.WriteLine("sipexternip=" & sText)
                End If

                ' DHCP fallback keys are written when the device supports default DHCP, or when
                ' DHCP is on and a default IP is stored.
                bDoAuto = False
                If DEVINFO(DevType).DefaultDHCP.HasFeature(FeatSet, VersObj) Then
                    bDoAuto = True
                ElseIf netrec.EditDHCP And Not String.IsNullOrWhiteSpace(netrec.DefaultIP) Then
                    bDoAuto = True
                End If
                If bDoAuto Then
                    ' The timeout is kept only within 60 to 1200. For example, 30 or 1500 writes
                    ' dhcptimeout=180, while 60 and 1200 pass through unchanged.
                    If netrec.DHCPTimeout >= 60 And netrec.DHCPTimeout <= 1200 Then
                        fw.WriteLine("dhcptimeout=" & netrec.DHCPTimeout)
                    Else
                        fw.WriteLine("dhcptimeout=" & 180)
                    End If

                    fw.WriteLine("dhcpdefaultip=" & netrec.DefaultIP)
                    fw.WriteLine("dhcpdefaultnm=" & netrec.DefaultNM)
                    fw.WriteLine("dhcpdefaultgw=" & netrec.DefaultGW)
                End If

                ' Syslog port and transport are written when TCP syslog is supported, when a
                ' positive port differs from DEF_SYSLOG_PORT, or when a non-zero transport is
                ' stored.
                bDoAuto = False
                If DEVINFO(DevType).SyslogTcp.HasFeature(FeatSet, VersObj) Then
                    bDoAuto = True
                ElseIf netrec.SysLogDPort > 0 And netrec.SysLogDPort <> DEF_SYSLOG_PORT Then
                    bDoAuto = True
                ElseIf netrec.SyslogDTransport <> 0 Then
                    bDoAuto = True
                End If

                If bDoAuto Then
                    ' A port of zero or less is written as 514, so a record that reached this
                    ' block only through its transport still gets a port value.
                    If netrec.SysLogDPort > 0 Then
                        fw.WriteLine("syslogdport=" & netrec.SysLogDPort)
                    Else
                        fw.WriteLine("syslogdport=" & 514)
                    End If

                    fw.WriteLine("syslogdtransport=" & netrec.SyslogDTransport)
                End If

                If DEVINFO(DevType).LLMNR.HasFeature(FeatSet, VersObj) Then
                    fw.WriteLine("llmnr=" & BoolToString(netrec.LLMNR))
                End If

                ' Fallback NTP servers are written as ntp2 and ntp3. Loop index 1..2 maps to list
                ' index 0..1 and key suffix 2..3, so only the first two stored servers are used
                ' and a missing one is written empty. With one server, ntp2 carries its address
                ' and ntp3 is empty.
                If DEVINFO(DevType).NtpMultiServers.HasFeature(FeatSet, VersObj) Or tservers.Count > 0 Then
                    fw.WriteLine("ntpfallbackorder=" & netrec.NtpOrder)

                    For nIdx = 1 To 2
                        nSrvNdx = nIdx - 1
                        nNDX = nIdx + 1
                        sText = ""
                        If Not tservers Is Nothing Then
                            If tservers.Count > 0 AndAlso nSrvNdx < tservers.Count Then
                                sText = tservers(nSrvNdx).ServerAddress
                            End If
                        End If
                        fw.WriteLine(String.Format("ntp{0}={1}", nNDX, sText))
                    Next

                End If

                ' VLAN keys are written when the stored record is enabled or the device supports
                ' VLAN. The default record built above lets these reads work when no VLAN row
                ' exists.
                If vlanrec.IsEnabled OrElse DEVINFO(DevType).VLAN_Main.HasFeature(FeatSet, VersObj) Then
                    fw.WriteLine("vlan_static_id=" & vlanrec.StaticID)
                    fw.WriteLine("vlan_dhcp=" & BoolToString(vlanrec.VlanDHCP))
                    fw.WriteLine("vlan_lldp=" & BoolToString(vlanrec.VlanLLDP))
                    fw.WriteLine("vlan_app=" & vlanrec.VlanAppType)
                    fw.WriteLine("vlan_lldp_timeout=" & vlanrec.LLDPTimeout)
                End If

                ' WiFi keys are written when the device has WiFi or the record differs from its
                ' defaults. SSID values go through DataHelper.EncodeBase64String. Passwords are
                ' first passed through DataHelper.DecryptPasswdFromDB and then encoded the same
                ' way.
                If bHasWiFi OrElse Not HasDefaultSettings(wifirec) Then
                    fw.WriteLine("intfconfig=" & wifirec.IntfConfig)
                    fw.WriteLine("wifiauth=" & wifirec.WiFiAuth)

                    sTmp = DataHelper.EncodeBase64String(wifirec.WiFiSSID)
                    fw.WriteLine("wifissid=" & sTmp)
                    sTmp2 = DataHelper.DecryptPasswdFromDB(wifirec.WiFiPasswd)
                    sTmp = DataHelper.EncodeBase64String(sTmp2)
                    fw.WriteLine("wifipassword=" & sTmp)

                    ' Access point keys are nested inside the WiFi block, so they are written only
                    ' when the WiFi section is. They also need AP support or non-default AP
                    ' values.
                    If DEVINFO(DevType).WiFi_AP.HasFeature(FeatSet, VersObj) OrElse Not HasDefaultAP(wifirec) Then

                        fw.WriteLine("wifiapenabled=" & BoolToString(wifirec.APEnabled))

                        sTmp = DataHelper.EncodeBase64String(wifirec.APSSID)
                        fw.WriteLine("wifiapssid=" & sTmp)
                        sTmp2 = DataHelper.DecryptPasswdFromDB(wifirec.APPasswd)
                        sTmp = DataHelper.EncodeBase64String(sTmp2)
                        fw.WriteLine("wifiappassword=" & sTmp)
                    End If
                End If

                ' IGMP keep-alive keys are written when keep-alive is enabled in the record or the
                ' device supports it. An IGMP default record with keep-alive off therefore
                ' produces nothing here unless the feature check passes.
                If igmprec.KAEnabled OrElse DEVINFO(DevType).IGMPKeepAlive.HasFeature(FeatSet, VersObj) Then
                    fw.WriteLine("igmpkaenabled=" & BoolToString(igmprec.KAEnabled))
                    fw.WriteLine("igmpkainterval=" & igmprec.KAInterval)
                    fw.WriteLine("igmpkaport=" & igmprec.KAPort)
                End If

                'ManagerKey and the encryption flag are kept only in encrypt communications table
                If encryprec.IsConfigured OrElse DEVINFO(DevType).EncryptComms.HasFeature(FeatSet, VersObj) Then
                    ' Written when the encryption record is configured or the device supports
                    ' encrypted communications. The key is written exactly as stored, with no
                    ' encoding.
                    fw.WriteLine("vscenabled=" & BoolToString(encryprec.EncryptFlag))
                    fw.WriteLine("vscaudioenabled=" & BoolToString(encryprec.EncryptAudio))
                    fw.WriteLine("vsckey=" & encryprec.EncryptKey)
                End If

                'export https flags if needed
                If netrec.HttpsDefault Or netrec.HttpsFlag Or netrec.HttpsOnly Then
                    ' The three HTTPS flags are written together whenever any one of them is set,
                    ' so a record with all three off writes no https keys.
                    fw.WriteLine($"httpsDefault={BoolToString(netrec.HttpsDefault)}")
                    fw.WriteLine($"https={BoolToString(netrec.HttpsFlag)}")
                    fw.WriteLine($"httpsOnly={BoolToString(netrec.HttpsOnly)}")
                End If

                ' bRetVal becomes True only after the whole file has been flushed and closed.
                fw.Flush()
                fw.Close()
                fw = Nothing
                bRetVal = True

            End If

            Return bRetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return bRetVal

        Finally
            If Not fw Is Nothing Then
                fw.Close()
                fw = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Writes one comma-separated row per scope definition: ID, type, description, first address
    ''' and port, then second address and port. UsedScopeIDS is replaced by a new set that holds
    ''' each ID written, which WriteGroups uses to keep only groups whose scope exists in the file.
    ''' The file is created before the lookup, so a failed or empty fetch still leaves an empty
    ''' file.
    ''' </summary>
    Private Function WriteScopeDefs(ByVal MacNum As String, ByVal FilePath As String, _
                                    ByRef UsedScopeIDS As HashSet(Of Integer)) As Boolean

        Dim bWorking As Boolean
        Dim nNum As Integer
        Dim sFileName As String
        Dim sBuffer As System.Text.StringBuilder
        Dim sw As System.IO.StreamWriter = Nothing
        Dim item As VoipDataAccess.DataItems.dbScopeItem
        Dim recs As List(Of VoipDataAccess.DataItems.dbScopeItem) = Nothing

        Try

            bWorking = True
            ' The caller's set is replaced rather than added to, so IDs from an earlier call never
            ' carry over.
            UsedScopeIDS = New HashSet(Of Integer)

            sFileName = FilePath & DataFiles.GetFileName(DeviceEnums.VoipFiles.ScopeDefs)
            sw = CreateTextFile(sFileName)

            ' A failed lookup returns False, but the stream still open here is closed by the
            ' Finally block.
            If Not modVIPTool.dbAccess.ScopeItems_GetByBox(MacNum, recs) Then
                bWorking = False

            ElseIf recs.Count > 0 Then

                sBuffer = New System.Text.StringBuilder(250)

                For Each item In recs
                    nNum = item.ScopeID
                    ' IDs of zero or less are skipped, and a repeated ID keeps only its first row.
                    ' For example, rows with IDs 3, 3, 0 and 5 write 3 and 5.
                    If nNum > 0 AndAlso Not UsedScopeIDS.Contains(nNum) Then
                        sBuffer.Clear()
                        sBuffer.Append(CStr(nNum))
                        sBuffer.Append(",")
                        sBuffer.Append(CStr(item.ScopeType))
                        sBuffer.Append(",")
                        sBuffer.Append(item.Description)
                        sBuffer.Append(",")
                        sBuffer.Append(item.Address1)
                        sBuffer.Append(",")
                        sBuffer.Append(CStr(item.Port1))
                        sBuffer.Append(",")
                        sBuffer.Append(item.Address2)
                        sBuffer.Append(",")
                        sBuffer.Append(CStr(item.Port2))
                        sw.WriteLine(sBuffer.ToString)
                        UsedScopeIDS.Add(nNum)
                    End If
                Next

                sw.Flush()
                sw.Close()
                sw = Nothing

            End If

            Return bWorking

        Catch ex As Exception
            ' After an exception, UsedScopeIDS keeps whatever IDs were added before the failure.
            bWorking = False
            Trace.WriteLine(ex.ToString)
            Return False

        Finally
            If Not sw Is Nothing Then
                sw.Close()
                sw = Nothing
            End If
        End Try


    End Function

    ''' <summary>
    ''' Writes the groups file and the group names file, and also the group scope file when the
    ''' version supports scope definitions. Each kept group gives a row of ID, priority and member
    ''' data, optionally followed by a multicast address and port. Names and positive scope IDs go
    ''' to their own files, keyed by group ID. UsedGroups is replaced by the set of group IDs
    ''' written. All files are created before the database is read, so a failed or empty lookup
    ''' leaves them empty.
    ''' </summary>
    Private Function WriteGroups(ByVal MacNum As String, ByVal FilePath As String, ByVal DevType As Integer, ByVal VersObj As version, _
                                 ByVal UsedScopeIDS As HashSet(Of Integer), ByRef UsedGroups As HashSet(Of String)) As Boolean

        Dim nNum As Integer
        Dim sFileName As String
        Dim sLine As String
        Dim bWorking As Boolean
        Dim bWriteItem As Boolean
        Dim nScopeID As Integer
        Dim sGroup As String
        Dim sName As String
        Dim sText As String
        Dim sMCast As String
        Dim nPrt As Integer
        Dim sMemMask As String = Nothing
        Dim CanScope As Boolean
        Dim CanMCast As Boolean
        Dim CanMem As Boolean
        Dim VerOK As version = Nothing
        Dim swGrp As System.IO.StreamWriter = Nothing
        Dim swName As System.IO.StreamWriter = Nothing
        Dim swScope As System.IO.StreamWriter = Nothing
        Dim boxrec As VoipDataAccess.DataItems.dbBox = Nothing
        Dim netrec As VoipDataAccess.DataItems.dbNetwork = Nothing
        Dim gprecs As List(Of VoipDataAccess.DataItems.dbGroup) = Nothing
        Dim memrecs As Dictionary(Of String, VoipDataAccess.DataItems.dbGroupMember) = Nothing

        Try

            bWorking = True
            sMemMask = ""
            UsedGroups = New HashSet(Of String)

            'determine what fields are common and group specific
            '=========================================================================
            CanScope = DEVINFO(DevType).ScopeDefs.HasFeature(VersObj)
            ' The three capability flags come from the device version. CanMCast may be turned off
            ' later if the box's stored tool version is unsuited to group multicast.
            CanMCast = DEVINFO(DevType).GroupMulticast.HasFeature(VersObj)
            CanMem = DEVINFO(DevType).GroupMembers.HasFeature(VersObj)

            sFileName = FilePath & DataFiles.GetFileName(DeviceEnums.VoipFiles.Groups)
            swGrp = CreateTextFile(sFileName)

            sFileName = FilePath & DataFiles.GetFileName(DeviceEnums.VoipFiles.GroupNames)
            swName = CreateTextFile(sFileName)

            If CanScope Then
                sFileName = FilePath & DataFiles.GetFileName(DeviceEnums.VoipFiles.GroupScope)
                swScope = CreateTextFile(sFileName)
            End If

            If Not modVIPTool.dbAccess.Groups_GetByBox(MacNum, gprecs) Then
                bWorking = False

            ElseIf gprecs.Count > 0 Then

                'get the group member data that is to shared by the data 
                '=========================================================================
                If bWorking Then
                    ' Per-group member data is loaded only when the version supports group
                    ' members. The dictionary is keyed by group ID.
                    If CanMem Then
                        If Not modVIPTool.dbAccess.GroupMemList_GetLoadedByBox(MacNum, memrecs) Then
                            bWorking = False
                        End If
                    End If
                End If

                'see if we can export multicast and other IP info
                '=========================================================================
                If bWorking Then
                    If CanMCast Then
                        ' A failed tool-version lookup stops the export, while an unsuitable
                        ' version only drops the multicast fields.
                        If Not modVIPTool.dbAccess.Boxes_GetToolVersion(MacNum, VerOK) Then
                            bWorking = False
                        ElseIf Not VersFuncs.ProperToolForGroupMulticast(VerOK) Then
                            CanMCast = False
                        End If
                    End If
                End If

                'Need the Network record for multicast and IP address
                '===================================================================
                If bWorking Then
                    If CanMCast Then
                        ' The network record is read only for multicast, where its addresses and
                        ' ports are checked against each group's values below.
                        If Not modVIPTool.dbAccess.Network_GetItem(netrec, MacNum) Then bWorking = False
                    End If
                End If

                'need the box record for the max number of channels
                '===================================================================
                If bWorking Then
                    If Not modVIPTool.dbAccess.Boxes_GetItem(boxrec, MacNum) Then
                        bWorking = False
                    Else
                        ' sMemMask is the member data used for groups with no member record of
                        ' their own, built from a dbGroupMember created with the channel count. A
                        ' box above 8 channels is cut to 4 when neither members nor multicast are
                        ' supported: 16 channels give a 4-channel mask, while 8 or fewer are kept.
                        nNum = boxrec.Channels
                        If nNum > 8 AndAlso Not CanMem AndAlso Not CanMCast Then nNum = 4
                        sMemMask = New dbGroupMember(nNum).GetMemberData
                    End If
                End If

                'load the items
                '===================================================================
                If bWorking Then
                    For nIdx As Integer = 0 To gprecs.Count - 1
                        bWriteItem = True
                        sGroup = gprecs(nIdx).GroupID
                        nScopeID = gprecs(nIdx).ScopeID
                        ' An empty group ID drops the group. A negative scope also drops it, and
                        ' zero means unscoped. A positive scope is kept only when scopes are
                        ' supported and the ID is in UsedScopeIDS, so a group with scope 7 is
                        ' written only if scope 7 went to the scope definitions file.
                        If bWriteItem AndAlso Len(sGroup) = 0 Then bWriteItem = False
                        If bWriteItem Then
                            If nScopeID < 0 Then
                                bWriteItem = False
                            ElseIf nScopeID > 0 Then
                                If Not CanScope Then
                                    bWriteItem = False
                                ElseIf UsedScopeIDS Is Nothing Then
                                    bWriteItem = False
                                ElseIf Not UsedScopeIDS.Contains(nScopeID) Then
                                    bWriteItem = False
                                End If
                            End If
                        End If
                        If bWriteItem Then

                            ' Only groups that pass every check enter UsedGroups.
                            UsedGroups.Add(sGroup)

                            sLine = sGroup & ","
                            sLine &= gprecs(nIdx).Priority & ","

                            sText = sMemMask
                            ' A group's own member record replaces the default mask when one
                            ' exists; otherwise the default mask from the box's channel count is
                            ' used.
                            If CanMem AndAlso Not memrecs Is Nothing Then
                                If memrecs.ContainsKey(sGroup) Then sText = memrecs(sGroup).GetMemberData
                            End If
                            sLine &= sText

                            ' Multicast fields are only considered for unscoped groups, because a
                            ' scoped group takes its addresses from the scope definition.
                            If CanMCast And nScopeID = 0 Then
                                sMCast = gprecs(nIdx).MulticastAddr
                                nPrt = gprecs(nIdx).MulticastPort
                                If Len(sMCast) > 0 Then
                                    ' An address equal to any of the device's own multicast
                                    ' addresses is cleared, as is one that
                                    ' dbGroupMember.IsMemberFlagValue accepts.
                                    If (sMCast = netrec.V1Mcast) Or _
                                       (sMCast = netrec.V2AudioMcast) Or _
                                       (sMCast = netrec.V2CtlMcast) Or _
                                       (sMCast = netrec.SetupMcast) Or _
                                       (sMCast = netrec.DebugMcast) Then sMCast = ""
                                End If
                                If nPrt > 0 Then
                                    ' A port equal to any control, setup, secondary setup, router
                                    ' or debug port of the device is cleared. For example, a group
                                    ' port of 4120 when SecSetupPort is 4120 becomes 0.
                                    If (nPrt = netrec.V1CtlPort) Or _
                                       (nPrt = netrec.V2AudioPort) Or _
                                       (nPrt = netrec.V2CtlPort) Or _
                                       (nPrt = netrec.SetupPort) Or _
                                       (nPrt = netrec.SecSetupPort) Or _
                                       (nPrt = netrec.RouterPort) Or _
                                       (nPrt = netrec.DebugPort) Or _
                                       (nPrt = netrec.DebugSecPort) Then nPrt = 0
                                End If
                                If dbGroupMember.IsMemberFlagValue(Trim(sMCast)) Then sMCast = ""
                                ' Address and port are written only as a pair. If either is
                                ' missing or cleared, both are dropped, and the row ends after the
                                ' member data.
                                If Len(sMCast) = 0 Or nPrt <= 0 Then
                                    sMCast = ""
                                    nPrt = 0
                                End If
                                If Len(sMCast) > 0 And nPrt > 0 Then
                                    sLine &= "," & sMCast & "," & nPrt
                                End If
                            End If

                            swGrp.WriteLine(sLine)

                            'load into the names file if exists
                            sName = gprecs(nIdx).GroupName
                            ' Only groups with a non-empty name get a line in the names file.
                            If Len(sName) > 0 Then
                                sLine = sGroup & "," & sName
                                swName.WriteLine(sLine)
                            End If

                            ' Scoped groups also get a line in the scope file linking the group ID
                            ' to its scope ID.
                            If CanScope AndAlso (nScopeID > 0) Then
                                sLine = sGroup & "," & nScopeID
                                swScope.WriteLine(sLine)
                            End If

                        End If
                    Next
                    ' The files are flushed and closed only after the loop; on the early-failure
                    ' paths the Finally block closes them instead.
                    swGrp.Flush()
                    swGrp.Close()
                    swGrp = Nothing

                    swName.Flush()
                    swName.Close()
                    swName = Nothing

                    If CanScope Then
                        swScope.Flush()
                        swScope.Close()
                        swScope = Nothing
                    End If
                End If

            End If

            Return bWorking

        Catch ex As Exception
            bWorking = False
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            ' Each close has its own Try, so a failure closing one stream still lets the other
            ' streams close.
            Try
                If Not swGrp Is Nothing Then
                    swGrp.Close()
                    swGrp = Nothing
                End If
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
            End Try
            Try
                If Not swName Is Nothing Then
                    swName.Close()
                    swName = Nothing
                End If
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
            End Try
            Try
                If Not swScope Is Nothing Then
                    swScope.Close()
                    swScope = Nothing
                End If
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
            End Try
        End Try

    End Function

    ''' <summary>
    ''' Writes the codes mapped to the device's channels, one per line, sorted and without blank
    ''' entries. The file is created first and is always closed, so a failed lookup leaves an empty
    ''' file and returns False.
    ''' </summary>
    Private Function WriteUsedCodes(ByVal MacNum As String, ByVal FilePath As String) As Boolean

        Dim sFileName As String
        Dim bWorking As Boolean
        Dim sw As System.IO.StreamWriter = Nothing
        Dim arr As List(Of String)
        Dim UsedCodes As HashSet(Of String) = Nothing

        Try

            bWorking = True
            sFileName = FilePath & DataFiles.GetFileName(DeviceEnums.VoipFiles.UsedCodes)
            sw = CreateTextFile(sFileName)

            If Not modVIPTool.dbAccess.Channels_GetMappedCodes(MacNum, UsedCodes) Then
                bWorking = False
            ElseIf UsedCodes.Count > 0 Then

                'sorted list of the used codes
                arr = UsedCodes.ToList
                ' A HashSet has no order, so the codes are copied to a list and sorted as strings.
                ' Codes 20, 3 and 100 therefore come out as 100, 20, 3, because the comparison is
                ' on text, not number.
                arr.Sort()

                For Each code As String In arr
                    If Not String.IsNullOrWhiteSpace(code) Then
                        sw.WriteLine(code)
                    End If
                Next
            End If
            sw.Flush()
            sw.Close()
            sw = Nothing

            Return bWorking

        Catch ex As Exception
            bWorking = False
            Trace.WriteLine(ex.ToString)
            Return False

        Finally
            If Not sw Is Nothing Then
                sw.Close()
            End If
        End Try


    End Function

    ''' <summary>
    ''' Writes the static cache file with rows of dial code, IP address, channel and device type. A
    ''' row is dropped when its dial code length differs from the box's dial code length. On devices
    ''' that don't allow large channels, a row is also dropped when its channel is at or above the
    ''' limit, or when its device type and address pair is in the large-channel set. FirmSuggest
    ''' becomes True when a row was dropped for channel size and ChSize reports that larger channels
    ''' are possible.
    ''' </summary>
    Private Function WriteStaticCache(ByVal MacNum As String, ByVal FilePath As String, ByVal DevType As Integer, _
                                      ByVal VersObj As version, ByRef FirmSuggest As Boolean) As Boolean

        Dim sFileName As String
        Dim nDialLen As Integer
        Dim sLine As String
        Dim nNum As Integer
        Dim sAddr As String
        Dim sAddr2 As String
        Dim nPrt As Integer
        Dim sChv As String
        Dim bWriteItem As Boolean
        Dim bWorking As Boolean
        Dim bUseCache As Boolean
        Dim ChSize As ChannelSizeInfo
        Dim sw As System.IO.StreamWriter = Nothing
        Dim LargeData As HashSet(Of String) = Nothing
        Dim Cache As List(Of VoipDataAccess.DataItems.dbStaticCache) = Nothing

        Try

            bWorking = True
            FirmSuggest = False

            ' bUseCache is passed straight through to the cache lookup below.
            bUseCache = DEVINFO(DevType).HasUsedCache

            'get the maximum channel size to check for
            '========================================================
            ChSize = DEVINFO(DevType).GetChannelSizeInfo(VersObj)

            sFileName = FilePath & DataFiles.GetFileName(DeviceEnums.VoipFiles.Cache)
            sw = CreateTextFile(sFileName)

            'load the static cache data
            '========================================================
            If Not modVIPTool.dbAccess.StaticCache_GetAll(MacNum, bUseCache, Cache) Then
                bWorking = False

            ElseIf Cache.Count > 0 Then

                'check that the channel numbers will not surpass the max
                '----------------------------------------------
                If bWorking Then
                    If Not ChSize.AllowLarge Then
                        ' The large-channel set is fetched only when large channels are not
                        ' allowed, and only then is it read in the loop. Its entries are matched
                        ' against "devtype;ipaddr" keys.
                        If Not modVIPTool.dbAccess.StaticCache_GetLargeChannels(MacNum, ChSize.ChannelSize, LargeData) Then
                            bWorking = False
                        End If
                    End If
                End If

                'get the dial code length
                '-------------------------------------------------------
                If bWorking Then
                    nDialLen = modVIPTool.dbAccess.Boxes_GetDialCodeLength(MacNum)
                End If

                'add the channels
                '------------------------------------------------------
                If bWorking Then
                    For Each item As VoipDataAccess.DataItems.dbStaticCache In Cache

                        bWriteItem = True
                        sChv = item.DialCode
                        nNum = item.Channel
                        ' The device type is stored in nPrt and becomes the fourth field of each
                        ' row.
                        nPrt = item.DevType      'load dev type into port
                        sAddr = item.IPAddr

                        If bWriteItem Then
                            ' A dial code length of zero or less turns the length check off. With
                            ' a length of 4, code 123 is skipped and 1234 is kept.
                            If nDialLen > 0 And sChv.Length <> nDialLen Then
                                bWriteItem = False
                            End If
                        End If

                        If bWriteItem AndAlso Not ChSize.AllowLarge Then
                            ' Channels run from 0 to ChannelSize - 1, so with a size of 256 a
                            ' channel of 256 is dropped and 255 is checked against the
                            ' large-channel set.
                            If nNum >= ChSize.ChannelSize Then
                                bWriteItem = False
                            Else
                                ' The lookup key is the device type, a semicolon and the address,
                                ' for example 5;10.0.0.2.
                                sAddr2 = nPrt & ";" & sAddr
                                If LargeData.Contains(sAddr2) Then bWriteItem = False
                            End If
                            ' This block is entered only while the row is still kept, so
                            ' FirmSuggest is set only by size-related drops, never by a dial code
                            ' length mismatch.
                            If Not bWriteItem And ChSize.LargePossible Then
                                FirmSuggest = True
                            End If
                        End If

                        If bWriteItem Then
                            sLine = sChv & ","
                            sLine &= sAddr & ","
                            sLine &= nNum & ","
                            sLine &= nPrt
                            sw.WriteLine(sLine)
                        End If

                    Next
                End If

            End If

            ' The file is closed even for an empty cache, so the device always receives a cache
            ' file whose contents match the current records.
            sw.Flush()
            sw.Close()
            sw = Nothing

            Return bWorking

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        Finally
            If Not sw Is Nothing Then
                sw.Close()
                sw = Nothing
            End If
        End Try


    End Function

End Class
