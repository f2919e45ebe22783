' Writes the per-device configuration text files: group members, box list, Nortel entries and
' maps, SIP trunk settings, SIP address list and router inputs. Each method builds its output path
' from FilePath plus a file name from DataFiles, loads rows for the given MacNum through dbAccess,
' and filters them by the device type's abilities from DEVINFO and the firmware Version. Output
' goes through a StreamWriter that a Finally block closes if an exception left it open, and
' exceptions are logged with Trace. Three writers use the ByRef FirmSuggest flag to report that
' rows were dropped because the device could not take large channel boxes while its channel info
' says larger sizes are possible. The caller's UsedGroups set limits group member, Nortel map and
' SIP extension output to active groups.
Option Strict On
Option Explicit On
Option Infer Off

Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo

Partial Friend Class clsFileWriter

    ''' <summary>
    ''' Writes a version line and then, for each box, a [MacNum=...] header followed by
    ''' "GroupID,Members" rows. Returns False if the member list or the large channel MAC set cannot
    ''' be loaded. FirmSuggest is reset here and set True when any row is dropped for channel size
    ''' while the channel info reports large boxes as possible.
    ''' </summary>
    Private Function WriteGroupMemList(MacNum As String, FilePath As String, DevType As Integer, VersObj As Version, UsedGroups As HashSet(Of String), ByRef FirmSuggest As Boolean) As Boolean

        Dim i As Integer
        Dim TempMac As String
        Dim TempGroup As String
        Dim Cnt As Integer
        Dim OK As Boolean
        Dim Former As String
        Dim Ignore As Boolean
        Dim GroupID As String
        Dim Members As String
        Dim ChanInfo As ChannelSizeInfo
        Dim sb As Text.StringBuilder = Nothing
        Dim sw As IO.StreamWriter = Nothing
        Dim LargeMacs As HashSet(Of String) = Nothing
        Dim GMList As List(Of dbGroupMember) = Nothing

        Try
            OK = True
            FirmSuggest = False
            ' ChanInfo decides whether large channel boxes are allowed and sets the channel size
            ' limit that the filters below use.
            ChanInfo = DEVINFO(DevType).GetChannelSizeInfo(VersObj)

            Former = FilePath & DataFiles.GetFileName(DeviceEnums.VoipFiles.GroupMems)

            '  create the output file
            sw = CreateTextFile(Former)
            ' The file is created and headed before the data is loaded, so a failed load still
            ' leaves a file holding only this version line while the method returns False.
            sw.WriteLine("[Version=0]")

            '  load the group members
            If Not dbAccess.GroupMemList_GetFullList(MacNum, GMList) Then
                OK = False
            Else
                Cnt = GMList.Count
                ' With no members the file holds only the version line, and OK stays True.
                If Cnt > 0 Then

                    '  if a large channel box is present and the device is not large
                    '    capable then we must skip those large boxes and add a reboot
                    '    reason to notify the user of this issue
                    If Not ChanInfo.AllowLarge AndAlso
                            Not dbAccess.Boxes_GetLargeChannelMacs(MacNum, ChanInfo.ChannelSize, LargeMacs) Then
                        ' LargeMacs is loaded only when the device cannot take large boxes, and
                        ' the filter below reads it only under that same condition, so it is never
                        ' read while still Nothing.
                        OK = False
                    End If

                    If OK Then
                        ' TempGroup holds the MAC whose header was written last; because it starts
                        ' empty, the first kept row always emits a header.
                        TempGroup = ""
                        TempMac = ""
                        ' One builder is reused for every line and is cleared with Remove before
                        ' each use.
                        sb = New Text.StringBuilder(500)
                        For i = 0 To Cnt - 1

                            Ignore = False

                            TempMac = GMList(i).ItemMac
                            GroupID = GMList(i).GroupID
                            ' GetMemberData gives the comma separated member string that is
                            ' written after the group ID and counted against the channel size
                            ' below.
                            Members = GMList(i).GetMemberData

                            '  if any data is empty the ignore the entry
                            If Len(TempMac) > 0 AndAlso (Len(GroupID) > 0 And
                                    Len(Members) > 0) Then

                                '  if a used group list was provided then ignore any
                                '    group that is not in the list
                                If Not Ignore Then
                                    ' When UsedGroups is Nothing every entry is skipped, so the
                                    ' file holds only the version line; an empty set likewise
                                    ' keeps nothing.
                                    If UsedGroups Is Nothing Then
                                        Ignore = True
                                    ElseIf Not UsedGroups.Contains(GroupID) Then
                                        Ignore = True
                                    End If
                                End If

                                '  if the member list is not even a list
                                If Not Ignore Then
                                    ' DataStringHasMembers can reject a string that is non-empty
                                    ' but carries no members, so no group line is written with an
                                    ' empty list.
                                    If Not dbGroupMember.DataStringHasMembers(Members) Then
                                        Ignore = True
                                    End If
                                End If

                                '  if this is a small channel device and the box is a
                                '    large channel device then we must ignore the entry
                                '    and if the parameter table indicates that this is
                                '    a firmware issue then we must set FirmSuggest
                                If Not Ignore AndAlso Not ChanInfo.AllowLarge Then
                                    ' There are two separate size checks: the box itself is in the
                                    ' large channel set, or the member string has more comma
                                    ' separated fields than the device takes. For example, with
                                    ' ChannelSize 16, 17 members make Split return 17, so the row
                                    ' is dropped. A trailing comma adds an empty field to that
                                    ' count.
                                    If LargeMacs.Contains(TempMac) Then
                                        Ignore = True
                                    ElseIf Split(Members, ",").Length > ChanInfo.ChannelSize Then
                                        Ignore = True
                                    End If
                                    ' FirmSuggest only ever moves from False to True inside the
                                    ' loop, so a single dropped row is enough to report it for the
                                    ' whole file.
                                    If Ignore And ChanInfo.LargePossible Then FirmSuggest = True
                                End If

                                If Not Ignore Then

                                    '  if this is a different box then write out the header
                                    If TempGroup <> TempMac Then

                                        ' A header is written only when the MAC differs from the
                                        ' previous kept row. Rows therefore share one header only
                                        ' when they arrive grouped by box; a box whose rows are
                                        ' split apart gets a header for each run.
                                        TempGroup = TempMac

                                        sb.Remove(0, sb.Length)
                                        sb.Append("[MacNum=")
                                        ' The same FixMacForBox conversion is applied to MACs in
                                        ' the box list and the SIP address list.
                                        sb.Append(FixMacForBox(TempMac))
                                        sb.Append("]")
                                        sw.WriteLine(sb.ToString)
                                    End If

                                    '  output the entry
                                    sb.Remove(0, sb.Length)
                                    sb.Append(GroupID)
                                    sb.Append(",")
                                    sb.Append(Members)
                                    sw.WriteLine(sb.ToString)

                                End If
                            End If
                        Next i
                    End If
                End If
            End If

            ' Flush and Close run on the normal path, and sw is cleared so the Finally block does
            ' not close it a second time.
            sw.Flush()
            sw.Close()
            sw = Nothing

            '  clean up and return
            Return OK

        Catch ex As Exception
            ' Any exception, including one from creating the file, is logged and reported as
            ' False, and FirmSuggest keeps whatever value it had reached.
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            If sw IsNot Nothing Then
                sw.Close()
                sw = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Writes one line per box as "MAC,name,device type,channels,software major,software minor",
    ''' with an IP column appended when the firmware supports it. FirmSuggest is reset and then set
    ''' when a box is left out for having more channels than the device accepts and the channel info
    ''' marks large boxes as possible.
    ''' </summary>
    Private Function WriteBoxList(MacNum As String, FilePath As String, DevType As Integer, VersObj As Version, ByRef FirmSuggest As Boolean) As Boolean

        Dim OK As Boolean
        Dim Former As String
        Dim Ignore As Boolean
        Dim ChanInfo As ChannelSizeInfo
        Dim Namerpt As String
        Dim Feats As Boolean
        Dim sb As Text.StringBuilder = Nothing
        Dim sw As IO.StreamWriter = Nothing
        Dim BoxList As List(Of dbBoxList) = Nothing
        Dim Chans As Integer

        Try
            OK = True
            FirmSuggest = False
            ChanInfo = DEVINFO(DevType).GetChannelSizeInfo(VersObj)

            Former = FilePath & DataFiles.GetFileName(DeviceEnums.VoipFiles.BoxList)

            '  check for IPAddr support
            Feats = DEVINFO(DevType).BoxListIP.HasFeature(VersObj)

            '  create the output file
            sw = CreateTextFile(Former)
            ' The header version tracks the row layout: Version=1 rows carry seven fields
            ' including the IP, and Version=0 rows carry six.
            If Feats Then
                sw.WriteLine("[Version=1]")
            Else
                sw.WriteLine("[Version=0]")
            End If

            '  load boxlist
            If Not dbAccess.BoxList_GetRecs(MacNum, BoxList) Then
                OK = False
            Else

                ' An empty box list leaves a file with only the version line and returns True.
                If BoxList.Count > 0 Then

                    sb = New Text.StringBuilder(150)

                    For BoxIdx As Integer = 0 To BoxList.Count - 1

                        Ignore = False

                        ' No large MAC set is loaded here, unlike the group member file; the box's
                        ' own channel count is compared directly.
                        Chans = BoxList(BoxIdx).Channels

                        '  if this is a small channel device and the box is a
                        '    large channel device then we must ignore the entry
                        '    and if the parameter table indicates that this is
                        '    a firmware issue then we must set FirmSuggest
                        If Not ChanInfo.AllowLarge AndAlso Chans > ChanInfo.ChannelSize Then
                            ' For example, with ChannelSize 16 and AllowLarge False, a 32 channel
                            ' box is dropped, while a 16 channel box is kept because the test is
                            ' strictly greater than.
                            Ignore = True
                            If ChanInfo.LargePossible Then
                                FirmSuggest = True
                            End If
                        End If

                        If Not Ignore Then
                            sb.Remove(0, sb.Length)
                            sb.Append(FixMacForBox(BoxList(BoxIdx).ItemMac))
                            sb.Append(",")
                            sb.Append(BoxList(BoxIdx).BoxName)
                            sb.Append(",")
                            sb.Append(CStr(BoxList(BoxIdx).DevType))
                            sb.Append(",")
                            sb.Append(CStr(Chans))
                            sb.Append(",")
                            sb.Append(CStr(BoxList(BoxIdx).SoftwareMajor))
                            sb.Append(",")
                            sb.Append(CStr(BoxList(BoxIdx).SoftwareMinor))
                            If Feats Then
                                ' The stored address passes through DeviceSupport.EnsureIPData,
                                ' and its result becomes the last field of the row.
                                Namerpt = DeviceSupport.EnsureIPData(BoxList(BoxIdx).IPAddr)
                                sb.Append(",")
                                sb.Append(Namerpt)
                            End If
                            sw.WriteLine(sb.ToString)
                        End If
                    Next BoxIdx
                End If
            End If

            sw.Flush()
            sw.Close()
            sw = Nothing

            '  clean up and return
            Return OK

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            If sw IsNot Nothing Then
                sw.Close()
                sw = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Writes the Nortel file only when the entries load and, on device types with Nortel
    ''' properties, the properties also load; otherwise no file is created and False is returned.
    ''' Each row holds the MAC, nine 0/1 group flags taken from GroupMask, and the description.
    ''' </summary>
    Private Function WriteNortel(MacNum As String, FilePath As String, DevType As Integer) As Boolean

        Dim i As Integer
        Dim j As Integer
        Dim OK As Boolean
        Dim Former As String
        Dim Gpmask As Integer
        Dim PageTimer As Integer
        Dim DoFile As Boolean
        Dim sb As Text.StringBuilder = Nothing
        Dim sw As IO.StreamWriter = Nothing
        Dim NortProps As dbNortelProps = Nothing
        Dim Nortels As List(Of dbNortel) = Nothing

        Try
            ' OK starts False here and becomes True only after the file is closed, the reverse of
            ' the group and box writers. The Catch returns it, so an exception before that point
            ' gives False.
            OK = False
            Former = FilePath & DataFiles.GetFileName(DeviceEnums.VoipFiles.Nortel)

            '  if there is anything to write then write it
            If dbAccess.Nortel_GetEntries(MacNum, Nortels) Then
                ' On device types without Nortel properties the entries alone decide whether a
                ' file is written, and PageTimer stays 0 and unused.
                If Not DEVINFO(DevType).HasNortelProps Then
                    DoFile = True
                ElseIf dbAccess.NortelProps_GetItem(MacNum, NortProps) Then
                    PageTimer = NortProps.PageTimer
                    DoFile = True
                End If
            End If

            If DoFile Then

                '  open the file for output
                sw = CreateTextFile(Former)

                '  create the props
                If DEVINFO(DevType).HasNortelProps Then
                    ' The pagetimer line comes first and appears only for devices with properties,
                    ' matching the load condition above.
                    sw.WriteLine("pagetimer=" & PageTimer)
                End If

                '  output the members
                If Nortels.Count > 0 Then

                    ' An empty entry list still produces a file, holding at most the pagetimer
                    ' line, and returns True.
                    sb = New Text.StringBuilder(100)
                    For i = 0 To Nortels.Count - 1

                        sb.Remove(0, sb.Length)
                        sb.Append(Nortels(i).ItemMac)

                        Gpmask = Nortels(i).GroupMask
                        ' Bits 0 to 8 of GroupMask become nine flags. For example, a mask of 5
                        ' (binary 101) gives ",1,0,1,0,0,0,0,0,0". Bits above 8 are not written.
                        For j = 0 To 8
                            ' CInt is needed because ^ returns a Double, and Option Strict forbids
                            ' converting it implicitly before the bitwise And.
                            If (CInt(2 ^ j) And Gpmask) <> 0 Then
                                sb.Append(",1")
                            Else
                                sb.Append(",0")
                            End If
                        Next j

                        sb.Append(",")
                        sb.Append(Nortels(i).Description)

                        sw.WriteLine(sb.ToString)
                    Next i
                End If

                '  clean up
                sw.Flush()
                sw.Close()
                sw = Nothing
                OK = True
            End If

            '  clean up and return
            Return OK

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return OK
        Finally
            If sw IsNot Nothing Then
                sw.Close()
                sw = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Writes "GroupNum,GroupID" lines for the Nortel maps whose group is in UsedGroups. The file
    ''' is created whenever the maps load, even if no row passes the filter, and OK becomes True
    ''' only after the file is closed.
    ''' </summary>
    Private Function WriteNortelMaps(MacNum As String, FilePath As String, UsedGroups As HashSet(Of String)) As Boolean

        Dim OK As Boolean
        Dim Former As String
        Dim TempGrp As String
        Dim sb As Text.StringBuilder = Nothing
        Dim sw As IO.StreamWriter = Nothing
        Dim NMaps As List(Of dbNortelMaps) = Nothing

        Try
            OK = False
            Former = FilePath & DataFiles.GetFileName(DeviceEnums.VoipFiles.NortelMaps)

            '  if there is anything to write then write it
            If dbAccess.NortelMaps_GetMaps(MacNum, NMaps) Then

                '  open the csv file for output
                sw = CreateTextFile(Former)

                '  output the members
                If NMaps.Count > 0 Then
                    sb = New Text.StringBuilder(20)
                    For i As Integer = 0 To NMaps.Count - 1

                        '  only export nortel maps if the group is active
                        TempGrp = NMaps(i).GroupID
                        ' A row is left out when UsedGroups is Nothing or lacks the group, or when
                        ' GroupID is blank; the file may then be empty, yet the method still
                        ' returns True.
                        If Len(TempGrp) > 0 AndAlso
                                UsedGroups IsNot Nothing AndAlso
                                UsedGroups.Contains(TempGrp) Then

                            sb.Remove(0, sb.Length)
                            sb.Append(CStr(NMaps(i).GroupNum))
                            sb.Append(",")
                            sb.Append(TempGrp)

                            sw.WriteLine(sb.ToString)
                        End If

                    Next i
                End If

                '  clean up
                sw.Flush()
                sw.Close()
                sw = Nothing
                OK = True
            End If

            '  clean up and return
            Return OK

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return OK
        Finally
            If sw IsNot Nothing Then
                sw.Close()
                sw = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Writes the SIP trunk channel settings as a [SIPTRUNK] key=value section, followed on
    ''' non-Basic devices by one [SIPEXT] section per extension. Channel, extension, control (when
    ''' supported) and server data are all loaded before the file is opened, so any failed load
    ''' means no file and a False result. Firmware feature flags, together with the stored values,
    ''' decide which optional keys appear.
    ''' </summary>
    Private Function WriteSIPTrunk(MacNum As String, FilePath As String, DevType As Integer, FeatSet As FeatureSet, VersObj As Version, UsedGroups As HashSet(Of String)) As Boolean

        Dim i As Integer
        Dim TmpStr As String
        Dim OK As Boolean
        Dim Former As String
        Dim DualDest As Boolean
        Dim TLSFeat As Boolean
        Dim SRTPFeat As Boolean
        Dim ControlFeat As Boolean
        Dim BackFeat As Boolean
        Dim BusyMsgFeat As Boolean
        Dim AskGpFeat As Boolean
        Dim OptFeat As Boolean
        Dim PriorFeat As Boolean
        Dim DialCodeFeat As Boolean
        Dim RingToFeat As Boolean
        Dim MultiFeat As Boolean
        Dim VolFeat As Boolean
        Dim ReqDial As Boolean
        Dim sw As IO.StreamWriter = Nothing
        Dim chann As dbSIPChannel = Nothing
        Dim control As dbSIPControl = Nothing
        Dim SIPExt As dbSIPExtension = Nothing
        Dim Grplist As List(Of String) = Nothing
        Dim UsedGpList As List(Of String) = Nothing
        Dim SIPExts As List(Of dbSIPExtension) = Nothing
        Dim SIPSvrs As List(Of dbSIPServer) = Nothing

        Try
            OK = True
            ReqDial = False
            Former = FilePath & DataFiles.GetFileName(DeviceEnums.VoipFiles.SIPTrunk)
            ' Flags checked with FeatSet depend on both the feature set and the version; the rest
            ' depend on the version alone.
            ControlFeat = DEVINFO(DevType).SIPControl.HasFeature(VersObj)
            TLSFeat = DEVINFO(DevType).SIP_TLSTransport.HasFeature(FeatSet, VersObj)
            SRTPFeat = DEVINFO(DevType).SIP_SRTP.HasFeature(FeatSet, VersObj)
            BackFeat = DEVINFO(DevType).SIPBackups.HasFeature(VersObj)
            BusyMsgFeat = DEVINFO(DevType).SIPBusyVals.HasFeature(VersObj)
            AskGpFeat = DEVINFO(DevType).SIPAskGroup.HasFeature(VersObj)
            OptFeat = DEVINFO(DevType).SIPOptTimers.HasFeature(VersObj)
            PriorFeat = DEVINFO(DevType).SIPCallPriority.HasFeature(FeatSet, VersObj)
            DialCodeFeat = DEVINFO(DevType).SIPTrunkDialCode.HasFeature(FeatSet, VersObj)
            RingToFeat = DEVINFO(DevType).SIPRingTimeout.HasFeature(FeatSet, VersObj)
            MultiFeat = DEVINFO(DevType).SIPTrunkMultiDest.HasFeature(FeatSet, VersObj)
            VolFeat = DEVINFO(DevType).SIPVolumes.HasFeature(FeatSet, VersObj)
            ' On Basic devices only extension 1 is loaded and written as autodestination keys,
            ' and the per-extension [SIPEXT] sections below are skipped.
            If DEVINFO(DevType).SIPLevel = DeviceEnums.SIPLevels.Basic Then
                ' DualDest stays False for every other SIP level, so those devices load all
                ' extensions and skip the autodestination keys.
                DualDest = True
            End If


            '  load channel data
            If OK AndAlso Not dbAccess.SIPChannels_GetItem(chann, MacNum, SIP_TRUNK_CHANNEL) Then
                OK = False
            End If

            '  load trunk extension
            If OK Then
                ' Only one of SIPExt or SIPExts is filled: SIPExt on Basic devices and SIPExts
                ' otherwise. Later code reads each one only under the matching DualDest test.
                If DualDest Then
                    If Not dbAccess.SIPExtensions_GetItem(SIPExt, MacNum, SIP_TRUNK_CHANNEL, 1) Then
                        OK = False
                    End If
                ElseIf Not dbAccess.SIPExtensions_GetAll(MacNum, SIP_TRUNK_CHANNEL, SIPExts) Then
                    OK = False
                End If
            End If

            '  load control
            If OK And ControlFeat Then
                ' control stays Nothing when ControlFeat is False, and it is used below only under
                ' that same flag.
                If Not dbAccess.SIPControl_GetItem(control, MacNum, SIP_TRUNK_CHANNEL) Then
                    OK = False
                End If
            End If

            '  load backup servers
            If OK Then
                ' Backup servers are loaded even when BackFeat is False, and a failure here still
                ' stops the whole file.
                If Not dbAccess.SIPServers_GetServers(MacNum, SIP_TRUNK_CHANNEL, SIPSvrs) Then
                    OK = False
                End If
            End If

            If OK Then

                ' The file is opened only after every load above has succeeded.
                sw = CreateTextFile(Former)

                sw.WriteLine("[SIPTRUNK]")
                sw.WriteLine("phonenumber=" & chann.PhoneNumber)
                sw.WriteLine("username=" & chann.UserName)
                sw.WriteLine("secret=" & chann.Secret)
                sw.WriteLine("proxyaddress=" & chann.ProxyAddress)
                sw.WriteLine("proxyport=" & chann.ProxyPort)
                sw.WriteLine("sipport=" & chann.SIPPort)
                sw.WriteLine("rtpport=" & chann.RTPPort)
                If chann.RegisterProxy Then
                    sw.WriteLine("register=1")
                Else
                    sw.WriteLine("register=0")
                End If
                sw.WriteLine("realm=" & chann.Realm)
                sw.WriteLine("outboundproxy=" & chann.OutboundProxy)
                sw.WriteLine("outboundport=" & chann.OutboundPort)
                sw.WriteLine("inactivitytimeout=" & chann.IdleTimeout)
                sw.WriteLine("connectiontimeout=" & chann.CallTimer)

                '  write the dns SRV record flag
                If chann.DNSSrv Then
                    sw.WriteLine("dnssrvrecord=1")
                Else
                    sw.WriteLine("dnssrvrecord=0")
                End If

                '  write the backups
                If BackFeat AndAlso SIPSvrs IsNot Nothing AndAlso SIPSvrs.Count > 0 Then
                    For i = 0 To SIPSvrs.Count - 1
                        ' Only the first three servers are written; the loop still runs over any
                        ' further entries but writes nothing for them. Each written server gives
                        ' an address line and a port line, plus a TLS port line when TLS is
                        ' supported.
                        If i < 3 Then
                            sw.WriteLine("backupproxyaddress=" & SIPSvrs(i).ServerAddress)
                            sw.WriteLine("backupproxyport=" & SIPSvrs(i).ServerPort)
                            If TLSFeat Then sw.WriteLine("backupproxyporttls=" & SIPSvrs(i).ServerPortTLS)
                        End If
                    Next i
                End If

                ' Optional keys follow one rule: a key is written when the firmware has the
                ' feature or when the stored value differs from the value compared here, so a
                ' changed value still reaches firmware that lacks the feature. For example, with
                ' OptFeat False, a KeepAliveTimer of 3600 omits the line, while 1800 writes
                ' "keepalivetimer=1800".
                If OptFeat Or (chann.OptionsTimer <> 0) Then
                    sw.WriteLine("optionstimer=" & chann.OptionsTimer)
                End If
                If OptFeat Or (chann.KeepAliveTimer <> 3600) Then
                    sw.WriteLine("keepalivetimer=" & chann.KeepAliveTimer)
                End If

                If BusyMsgFeat Or Not String.IsNullOrWhiteSpace(chann.BusyMessage) Then
                    sw.WriteLine("busymessage=" & chann.BusyMessage)
                End If
                If DualDest Then
                    ' Basic devices take their single destination from the channel and extension
                    ' 1, so the forwarding, priority and dial code keys go into the trunk section
                    ' here rather than into [SIPEXT] sections.
                    sw.WriteLine("autodestination=" & chann.AutoDestination)
                    If MultiFeat Or Not String.IsNullOrWhiteSpace(chann.SecAutoDestination) Then
                        sw.WriteLine("autodestination2=" & chann.SecAutoDestination)
                    End If
                    sw.WriteLine("preann=" & BoolToString(SIPExt.PreAnnounce))
                    If BusyMsgFeat Or Not String.IsNullOrWhiteSpace(SIPExt.FwdBusy) Then
                        sw.WriteLine("fwdbusy=" & SIPExt.FwdBusy)
                    End If
                    ' CallPriority is written when the feature is supported or when its value
                    ' differs from 35.
                    If PriorFeat Or (SIPExt.CallPriority <> 35) Then
                        sw.WriteLine("callpriority=" & SIPExt.CallPriority)
                    End If
                    If DialCodeFeat Or chann.ReqDialCode Then
                        ' ReqDial ends up equal to the channel's ReqDialCode on Basic devices and
                        ' stays False on all others. The value is then passed to control.Validate
                        ' below.
                        ReqDial = chann.ReqDialCode
                        sw.WriteLine("reqdialcode=" & BoolToString(ReqDial))
                    End If
                End If
                ' Each of the three TLS port keys is compared against 5061 and written when TLS is
                ' supported or when that port differs.
                If TLSFeat Or (chann.ProxyPortTLS <> 5061) Then
                    sw.WriteLine("proxyporttls=" & chann.ProxyPortTLS)
                End If
                If TLSFeat Or (chann.SIPPortTLS <> 5061) Then
                    sw.WriteLine("sipporttls=" & chann.SIPPortTLS)
                End If
                If TLSFeat Or (chann.OutboundPortTLS <> 5061) Then
                    sw.WriteLine("outboundporttls=" & chann.OutboundPortTLS)
                End If
                If TLSFeat Or chann.ValidateCert Then
                    sw.WriteLine("validatecert=" & BoolToString(chann.ValidateCert))
                End If

                If SRTPFeat Or chann.SRTP Then
                    ' srtp and encryptmedia are always written together. EncryptMedia being set on
                    ' its own does not cause either line to be written when SRTP is off and
                    ' unsupported.
                    sw.WriteLine("srtp=" & BoolToString(chann.SRTP))
                    sw.WriteLine("encryptmedia=" & BoolToString(chann.EncryptMedia))
                End If

                ' ring_timeout has no fallback on the stored value; it appears only when the
                ' firmware supports it.
                If RingToFeat Then
                    sw.WriteLine("ring_timeout=" & chann.RingTimeout)
                End If

                ' Both volume lines are written together if either volume is non-zero, so a device
                ' without the feature still receives both values.
                If VolFeat Or (chann.SIPRecVol <> 0) Or (chann.SIPXmtVol <> 0) Then
                    sw.WriteLine("siprecvol=" & chann.SIPRecVol)
                    sw.WriteLine("sipxmtvol=" & chann.SIPXmtVol)
                End If

                '  write the control config
                If ControlFeat Then
                    ' Validate is called with the ReqDial value worked out above, before any
                    ' control field is read for output.
                    control.Validate(ReqDial)
                    sw.WriteLine("logo1=" & control.PassCode)
                    sw.WriteLine("sipStartKey=" & control.StartKey)
                    sw.WriteLine("sipRelayKey=" & control.RelayKey)
                    sw.WriteLine("sipRelayActivateKey=" & control.RelayActivate)
                    sw.WriteLine("sipRelayDeactivateKey=" & control.RelayDeactivate)
                    sw.WriteLine("sipSwitchKey=" & control.SwitchKey)
                    sw.WriteLine("sipSwitchActivateKey=" & control.SwitchActivate)
                    sw.WriteLine("sipSwitchDeactivateKey=" & control.SwitchDeactivate)

                    sw.WriteLine("sipFirstKeyTimeout=" & control.FirstKeyTimeout)
                    sw.WriteLine("sipInterKeyTimeout=" & control.InterKeyTimeout)
                End If

                ' Extension sections are written only on non-Basic devices; when DualDest is True,
                ' SIPExts was never loaded and is still Nothing.
                If SIPExts IsNot Nothing And Not DualDest AndAlso SIPExts.Count > 0 Then

                    Dim Hit As Integer = 0
                    ' The loop reuses the SIPExt variable declared above, which is otherwise
                    ' unused on this path.
                    For Each SIPExt In SIPExts

                        Dim ChanCnt As Integer = 0
                        Grplist = Nothing

                        '  get the audio groups for the extension
                        TmpStr = SIPExt.ExtensionID
                        Dim ExtNum As Integer = SIPExt.ExtensionNum

                        ' Extensions with a blank ID are skipped entirely and do not count toward
                        ' the limit of 100.
                        If Len(TmpStr) > 0 Then

                            ' A failed group load ends the loop with OK False. The sections
                            ' already written are still flushed and closed below, leaving a
                            ' partial file while the method returns False.
                            If Not dbAccess.SIPAudioGroups_GetGroups(MacNum, SIP_TRUNK_CHANNEL, ExtNum, Grplist) Then
                                OK = False
                                Exit For
                            End If

                            sw.WriteLine("[SIPEXT]")
                            sw.WriteLine("ext=" & TmpStr)

                            If SIPExt.StorePlay Then
                                sw.WriteLine("splay=1")
                            Else
                                sw.WriteLine("splay=0")
                            End If
                            sw.WriteLine("pcnt=" & SIPExt.PlayCount)

                            If SIPExt.AnnounceAll Then
                                sw.WriteLine("aall=1")
                            Else
                                sw.WriteLine("aall=0")
                            End If
                            If SIPExt.OverrideAll Then
                                sw.WriteLine("oall=1")
                            Else
                                sw.WriteLine("oall=0")
                            End If

                            If SIPExt.NightRing Then
                                sw.WriteLine("nring=1")
                            Else
                                sw.WriteLine("nring=0")
                            End If

                            If SIPExt.PreAnnounce Then
                                sw.WriteLine("preann=1")
                            Else
                                sw.WriteLine("preann=0")
                            End If

                            sw.WriteLine("extdesc=" & SIPExt.Description)

                            sw.WriteLine("inacto=" & SIPExt.IdleTimeout)
                            sw.WriteLine("connto=" & SIPExt.CallTimer)
                            If BusyMsgFeat Or Not String.IsNullOrWhiteSpace(SIPExt.FwdBusy) Then
                                sw.WriteLine("fwdbusy=" & SIPExt.FwdBusy)
                            End If
                            If AskGpFeat Or SIPExt.AskGroup Then
                                sw.WriteLine("askgroup=" & BoolToString(SIPExt.AskGroup))
                            End If

                            '  find the used groups and report them
                            UsedGpList = New List(Of String)
                            ' Only groups that are also in UsedGroups are kept, in Grplist order
                            ' and at most 50 of them. When UsedGroups is Nothing or empty, every
                            ' extension gets npage=0.
                            If Grplist IsNot Nothing AndAlso
                                        UsedGroups IsNot Nothing AndAlso
                                        UsedGroups.Count > 0 Then

                                For Each ChkGpID As String In Grplist
                                    If UsedGpList.Count >= 50 Then
                                        Exit For
                                    End If
                                    If UsedGroups.Contains(ChkGpID) Then
                                        UsedGpList.Add(ChkGpID)
                                    End If
                                Next
                            End If

                            '  write the group list
                            ChanCnt = UsedGpList.Count
                            ' npage gives the number of group ID lines that follow; for example,
                            ' two active groups write "npage=2" and then each ID on its own line.
                            sw.WriteLine("npage=" & ChanCnt)
                            If ChanCnt > 0 Then
                                For i = 1 To ChanCnt
                                    sw.WriteLine(UsedGpList(i - 1))
                                Next i
                            End If

                            '  limit the number of extensions
                            Hit += 1
                            ' Hit counts only written sections, so at most 100 [SIPEXT] sections
                            ' appear even when more extensions exist.
                            If Hit >= 100 Then
                                Exit For
                            End If
                        End If

                    Next SIPExt

                End If

                sw.Flush()
                sw.Close()
                sw = Nothing
            End If

            '  clean up and return
            Return OK

        Catch ex As Exception
            ' Any exception returns False regardless of OK, and the Finally block closes a writer
            ' left open.
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            If sw IsNot Nothing Then
                sw.Close()
                sw = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Writes a version line and then, under a [MacNum=...] header per box, rows of
    ''' "type,channel,base address,proxy address,description". Entries for large channel boxes are
    ''' left out on devices that cannot take them, and FirmSuggest is set when the channel info
    ''' marks large boxes as possible. Unlike the group member file, no member count check applies
    ''' here.
    ''' </summary>
    Private Function WriteSIPAddressList(MacNum As String, FilePath As String, DevType As Integer, VersObj As Version, ByRef FirmSuggest As Boolean) As Boolean

        Dim TempMac As String
        Dim TempType As String
        Dim Cnt As Integer
        Dim OK As Boolean
        Dim Former As String
        Dim Ignore As Boolean
        Dim ChanInfo As ChannelSizeInfo
        Dim sb As Text.StringBuilder = Nothing
        Dim sw As IO.StreamWriter = Nothing
        Dim LargeMacs As HashSet(Of String) = Nothing
        Dim SIPList As List(Of dbSIPAddressList) = Nothing

        Try
            OK = True
            FirmSuggest = False
            ChanInfo = DEVINFO(DevType).GetChannelSizeInfo(VersObj)

            Former = FilePath & DataFiles.GetFileName(DeviceEnums.VoipFiles.SIPList)

            ' As in the group member file, the file is created before loading, so a failed load
            ' leaves only the version line and returns False.
            sw = CreateTextFile(Former)
            sw.WriteLine("[Version=0]")

            '  load the SIP address list
            If Not dbAccess.SIPAddressList_GetList(MacNum, SIPList) Then
                OK = False
            Else
                Cnt = SIPList.Count
                If Cnt > 0 Then

                    '  if a large channel box is present and the device is not large
                    '    capable then we must skip those large boxes and add a reboot
                    '    reason to notify the user of this issue
                    If Not ChanInfo.AllowLarge AndAlso
                            Not dbAccess.Boxes_GetLargeChannelMacs(MacNum, ChanInfo.ChannelSize, LargeMacs) Then
                        ' The large MAC set is loaded only when entries exist and the device
                        ' cannot take large boxes, the same condition under which it is read
                        ' below.
                        OK = False
                    End If

                    If OK Then
                        TempType = ""
                        TempMac = ""
                        sb = New Text.StringBuilder(200)
                        For idx As Integer = 0 To Cnt - 1

                            Ignore = False

                            TempMac = SIPList(idx).ItemMac
                            ' Rows with an empty MAC, base address or proxy address are skipped
                            ' without affecting FirmSuggest.
                            If Len(TempMac) > 0 AndAlso
                                    (Len(SIPList(idx).BaseAddress) > 0 And
                                    Len(SIPList(idx).ProxyAddress) > 0) Then

                                '  if this is a small channel device and the box is a
                                '    large channel device then we must ignore the entry
                                '    and if the parameter table indicates that this is
                                '    a firmware issue then we must set FirmSuggest
                                If Not ChanInfo.AllowLarge AndAlso LargeMacs.Contains(TempMac) Then
                                    Ignore = True
                                    If ChanInfo.LargePossible Then FirmSuggest = True
                                End If

                                If Not Ignore Then

                                    '  if this is a different box then write out the header
                                    If TempType <> TempMac Then
                                        ' TempType tracks the MAC of the last header written; as
                                        ' in the group member file, rows must arrive grouped by
                                        ' box to share one header.
                                        TempType = TempMac

                                        sb.Remove(0, sb.Length)
                                        sb.Append("[MacNum=")
                                        sb.Append(FixMacForBox(TempMac))
                                        sb.Append("]")
                                        sw.WriteLine(sb.ToString)
                                    End If

                                    '  output the entry
                                    sb.Remove(0, sb.Length)
                                    sb.Append(CStr(SIPList(idx).ItemType))
                                    sb.Append(",")
                                    sb.Append(CStr(SIPList(idx).Channel))
                                    sb.Append(",")
                                    sb.Append(SIPList(idx).BaseAddress)
                                    sb.Append(",")
                                    sb.Append(SIPList(idx).ProxyAddress)
                                    sb.Append(",")
                                    sb.Append(SIPList(idx).Description)
                                    sw.WriteLine(sb.ToString)

                                End If
                            End If

                        Next idx

                    End If
                End If
            End If

            sw.Flush()
            sw.Close()
            sw = Nothing

            '  clean up and return
            Return OK

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            If sw IsNot Nothing Then
                sw.Close()
                sw = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Writes one numbered section per router input, starting at [1], holding its multicast flag,
    ''' address, port, whitelist, output list and multicast TTL, and ends the list with [end]. The
    ''' file is created whenever the inputs load. An empty list gives an empty file with no [end]
    ''' line and still returns True.
    ''' </summary>
    Private Function WriteRouterInputs(MacNum As String, FilePath As String) As Boolean

        Dim i As Integer
        Dim OK As Boolean
        Dim Former As String
        Dim sw As IO.StreamWriter = Nothing
        Dim RtrList As List(Of dbRouterInput) = Nothing

        Try
            OK = False
            Former = FilePath & DataFiles.GetFileName(DeviceEnums.VoipFiles.RouterInputs)

            '  if there is anything to write then write it
            If dbAccess.RouterInputs_GetAll(MacNum, RtrList) Then

                '  write the members
                sw = CreateTextFile(Former)
                If RtrList.Count > 0 Then
                    For i = 0 To RtrList.Count - 1
                        ' Section numbers come from the list position plus one, not from any
                        ' stored ID; for example, the third input is written as [3].
                        sw.WriteLine("[" & (i + 1) & "]")
                        If RtrList(i).MCast Then
                            sw.WriteLine("mcast=1")
                        Else
                            sw.WriteLine("mcast=0")
                        End If
                        sw.WriteLine("addr=" & RtrList(i).Addr)
                        sw.WriteLine("port=" & RtrList(i).Port)
                        sw.WriteLine("whitelist=" & RtrList(i).WhiteList)
                        sw.WriteLine("outputlist=" & RtrList(i).OutputList)
                        sw.WriteLine("mcastttl=" & RtrList(i).MCastTTL)
                    Next i
                    sw.WriteLine("[end]")
                End If

                '  clean up
                sw.Flush()
                sw.Close()
                sw = Nothing
                OK = True
            End If

            '  clean up and return
            Return OK

        Catch ex As Exception
            ' The Catch returns OK, which is still False for any exception raised before the file
            ' is closed.
            Trace.WriteLine(ex.ToString)
            Return OK
        Finally
            If sw IsNot Nothing Then
                ' Unlike the other writers, this Finally block flushes explicitly before closing a
                ' writer that an exception left open.
                sw.Flush()
                sw.Close()
                sw = Nothing
            End If
        End Try

    End Function


End Class
