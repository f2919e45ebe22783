' Builds the per-box configuration files: one key=value SIP settings file per SIP channel, a group
' DTMF section file, and comma-separated code list, lockdown list and ext-super list files. Each
' method reads the box's records through dbAccess using MacNum, writes under FilePath through
' CreateTextFile, and reports success as a Boolean, returning False on a failed lookup or on an
' exception, which is written to Trace. DEVINFO, keyed by DevType and checked against FeatSet and
' VersObj, decides which optional keys appear and which rows are filtered out. The UsedGroups set
' limits which group IDs may be named in the output. The three list writers set FirmSuggest when
' they drop rows that a larger-channel build of the device could have accepted.
Option Explicit On
Option Strict On

Imports VIP102BTool.modUtility
Imports VIP102BTool.modVIPTool
Imports VoipDataAccess
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums
Imports System.Text

Partial Friend Class clsFileWriter

#Region "Properties - Misc"

#End Region '/ Properties - Misc

#Region "Methods - Old Code Writing Methods - SIP"

    ''' <summary>
    ''' Writes one settings file per SIP channel, with the channel count taken from DEVINFO given
    ''' the box's total channel count. Returns True at once, writing nothing, when that count is
    ''' zero or less. A failed lookup for one channel skips only that channel's file; the loop goes
    ''' on, and the final result is False. Many optional keys follow one rule: they are written when
    ''' the device has the feature or when the record differs from a fixed default. Older firmware
    ''' therefore only sees such a key when the value was changed.
    ''' </summary>
    Private Function WriteSIPChannels(ByVal MacNum As String, ByVal FilePath As String, ByVal DevType As Integer, ByVal FeatSet As VoipDeviceInfo.FeatureSet, ByVal VersObj As Version, ByVal UsedGroups As HashSet(Of String)) As Boolean

        Dim retval As Boolean
        Dim i As Integer
        Dim j As Integer
        Dim UsedNightRingGroup As String
        Dim NumPages As Integer

        Dim SIPTotalErr As Boolean
        Dim SIPChanCnt As Integer
        Dim SIPConTotal As Integer
        Dim chanNum As Integer
        Dim FName As String
        Dim HasSIPExt As Boolean
        Dim BoxHasVideo As Boolean
        Dim BoxHasAuthLine As Boolean
        Dim BoxHasSRTP As Boolean
        Dim BoxHasSIPBackups As Boolean

        Dim BoxHasSecret As Boolean
        Dim BoxHasRelayTone As Boolean
        Dim BoxHasBusyVals As Boolean
        Dim BoxHasAskGroup As Boolean
        Dim BoxHasOptTimers As Boolean
        Dim BoxHasMultiCall As Boolean
        Dim BoxHasCallPriority As Boolean
        Dim BoxHasCallPrioMap As Boolean
        Dim BoxHasNightRing As Boolean
        Dim BoxHasOldRingGroup As Boolean
        Dim BoxHasColdStartDelay As Boolean
        Dim BoxHasRingTimeout As Boolean
        Dim BoxHasSIPVols As Boolean
        Dim BoxHasFeatKeys As Boolean
        Dim WantRelayTone As Boolean
        Dim BoxHasNightRingTone As Boolean
        Dim BoxHasNightRingOffset As Boolean

        Dim SIPNightRingGroup As String
        Dim SIPRelayTone As String
        Dim SIPCodecList As String
        Dim SIPOptMode As VoipDeviceInfo.DeviceEnums.UPIPageModes

        Dim bCont As Boolean

        Dim ifile As IO.StreamWriter = Nothing
        Dim sndList As List(Of String)
        Dim sndList2 As List(Of String)

        'sip
        Dim ChanRec As dbSIPChannel = Nothing
        Dim ExtRec As dbSIPExtension = Nothing
        Dim CtlRec As dbSIPControl = Nothing
        Dim ServRecs As List(Of dbSIPServer) = Nothing

        Try
            '#### SET STATES ####

            retval = False
            SIPTotalErr = False
            ' The box's total channel count from the database feeds both the SIP channel count and
            ' the codec list below.
            SIPConTotal = dbAccess.Boxes_GetNumChannels(MacNum)
            SIPChanCnt = DEVINFO.GetNumSIPChannels(DevType, FeatSet, VersObj, SIPConTotal)

            If SIPChanCnt <= 0 Then
                Return True
            End If

            ' The codec list is computed once per box and written as audiochannels into every
            ' channel file.
            SIPCodecList = dbGroupMember.GetDefaultMemberData(SIPConTotal)

            '#### SET GLOBAL FLAGS ####

            BoxHasSecret = DEVINFO(DevType).SIPControl.HasFeature(VersObj) 'encrypt file for these

            ' Feature flags are evaluated once per box before the loop. Some depend on both
            ' FeatSet and VersObj, others on the version alone.
            BoxHasAuthLine = DEVINFO(DevType).SIP_TLSTransport.HasFeature(FeatSet, VersObj)
            BoxHasSRTP = DEVINFO(DevType).SIP_SRTP.HasFeature(FeatSet, VersObj)
            BoxHasSIPBackups = DEVINFO(DevType).SIPBackups.HasFeature(VersObj)
            BoxHasRelayTone = DEVINFO(DevType).SIPRelayTone.HasFeature(VersObj)
            BoxHasBusyVals = DEVINFO(DevType).SIPBusyVals.HasFeature(VersObj) 'this may be wrong
            BoxHasAskGroup = DEVINFO(DevType).SIPAskGroup.HasFeature(VersObj)
            BoxHasOptTimers = DEVINFO(DevType).SIPOptTimers.HasFeature(VersObj) 'this may be wrong, only used in sip files it seems
            BoxHasVideo = DEVINFO(DevType).HasVideo 'video ports
            BoxHasMultiCall = DEVINFO(DevType).SIPMultiCall.HasFeature(FeatSet, VersObj)
            BoxHasCallPriority = DEVINFO(DevType).SIPCallPriority.HasFeature(FeatSet, VersObj)
            BoxHasCallPrioMap = DEVINFO(DevType).SIPChannelMapping.HasFeature(FeatSet, VersObj)
            BoxHasRingTimeout = DEVINFO(DevType).SIPRingTimeout.HasFeature(FeatSet, VersObj)
            BoxHasSIPVols = DEVINFO(DevType).SIPVolumes.HasFeature(FeatSet, VersObj)
            ' When UseLocalRelayTone is true, a relay tone of "#" is left out of the file. Other
            ' tones are still written; see the relay tone step below.
            BoxHasFeatKeys = DEVINFO(DevType).UseLocalRelayTone(FeatSet, VersObj)

            ' Only UPI-type devices supply an interface page mode, read from their UPI properties.
            ' Other devices pass the enum's zero default to HasSIPNightRingGroup.
            If DEVINFO(DevType).PropType = PropTypes.UPI Then
                SIPOptMode = CType(dbAccess.UPIProps_GetIFMode(MacNum), VoipDeviceInfo.DeviceEnums.UPIPageModes)
            Else
                SIPOptMode = Nothing
            End If
            BoxHasNightRing = DEVINFO(DevType).HasSIPNightRingGroup(FeatSet, VersObj, SIPOptMode)
            ' When this flag is set, nightring=1 is written for every channel, whatever the
            ' extension's own NightRing value.
            BoxHasOldRingGroup = DEVINFO(DevType).HasSIPNightRingForced(FeatSet, VersObj)
            BoxHasNightRingTone = DEVINFO(DevType).HasSIPNightRingTone(FeatSet, VersObj)
            BoxHasNightRingOffset = DEVINFO(DevType).HasSIPNightRingOffset(FeatSet, VersObj)

            ' Only Advanced devices read and write channel page lists. Every other level gets
            ' numpage=0.
            If DEVINFO(DevType).SIPLevel = SIPLevels.Advanced Then
                'channel pages
                BoxHasColdStartDelay = True
            Else
                ' This flag gates both the audio group lookup and whether a page list or a bare
                ' numpage=0 is written.
                BoxHasColdStartDelay = False
            End If

            '#### PROCESS EACH SIP CHANNEL ####

            For chanNum = 1 To SIPChanCnt
                ' Per-channel state is reset at the top of each pass so records from the previous
                ' channel cannot leak into this file. bCont gates the chain of lookups, so the
                ' first failure stops the later lookups and the write.
                NumPages = 0
                ChanRec = Nothing
                ExtRec = Nothing
                CtlRec = Nothing
                ServRecs = Nothing
                sndList = Nothing
                sndList2 = Nothing
                bCont = True

                ' The database index is zero-based while the file name uses the one-based channel
                ' number. For example, chanNum 1 reads index 0 and formats the file name template
                ' with 1.
                i = chanNum - 1
                FName = DataFiles.GetFileName(VoipFiles.SIP)
                FName = FilePath + String.Format(FName, chanNum)

                '#### GET THE DATABASE RECORDS ####

                If bCont = True Then
                    ' The channel record is required for every channel; without it no file is
                    ' written for this channel.
                    If Not (dbAccess.SIPChannels_GetItem(ChanRec, MacNum, i)) Then
                        SIPTotalErr = True
                        bCont = False
                    End If
                End If

                If bCont = True Then
                    ' The extension record is read for extension slot 1 of this channel.
                    If Not (dbAccess.SIPExtensions_GetItem(ExtRec, MacNum, i, 1)) Then
                        SIPTotalErr = True
                        bCont = False
                    End If
                End If

                If bCont = True Then
                    If BoxHasSecret Then
                        ' The control record is fetched only when BoxHasSecret is set, since it is
                        ' only written in that case. This guarantees CtlRec is loaded before its
                        ' later use.
                        If Not (dbAccess.SIPControl_GetItem(CtlRec, MacNum, i)) Then
                            SIPTotalErr = True
                            bCont = False
                        End If
                    End If
                End If

                If bCont = True Then
                    If BoxHasColdStartDelay Then
                        ' The audio groups feed the page list and are only fetched when the page
                        ' list will be written.
                        If Not (dbAccess.SIPAudioGroups_GetGroups(MacNum, i, 1, sndList)) Then
                            SIPTotalErr = True
                            bCont = False
                        End If
                    End If
                End If

                If bCont = True Then
                    If BoxHasSIPBackups Then
                        ' Backup servers are only fetched when the device supports SIP backups.
                        If Not (dbAccess.SIPServers_GetServers(MacNum, i, ServRecs)) Then
                            SIPTotalErr = True
                            bCont = False
                        End If
                    End If
                End If

                '#### WRITE THE FILE ####

                If bCont = True Then

                    'initialize
                    ifile = CreateTextFile(FName)

                    'write
                    ifile.WriteLine("phonenumber=" & ChanRec.PhoneNumber)
                    ' The core keys below are written for every channel in a fixed order, whatever
                    ' the device. Booleans are written as 1 or 0.
                    ifile.WriteLine("autodestination=" & ChanRec.AutoDestination)
                    ifile.WriteLine("username=" & ChanRec.UserName)
                    ifile.WriteLine("secret=" & ChanRec.Secret)
                    ifile.WriteLine("cidname=" & ChanRec.CIDName)
                    ifile.WriteLine("cidnumber=" & ChanRec.CIDNumber)
                    ifile.WriteLine("proxyaddress=" & ChanRec.ProxyAddress)
                    ifile.WriteLine("proxyport=" & CStr(ChanRec.ProxyPort))
                    ifile.WriteLine("sipport=" & CStr(ChanRec.SIPPort))
                    ifile.WriteLine("rtpport=" & CStr(ChanRec.RTPPort))
                    If ChanRec.RegisterProxy = True Then
                        ifile.WriteLine("register=1")
                    Else
                        ifile.WriteLine("register=0")
                    End If
                    If ExtRec.StorePlay = True Then
                        ifile.WriteLine("storeplay=1")
                    Else
                        ifile.WriteLine("storeplay=0")
                    End If
                    ifile.WriteLine("playcount=" & CStr(ExtRec.PlayCount))
                    ifile.WriteLine("audiochannels=" & SIPCodecList)
                    If ExtRec.AnnounceAll = True Then
                        ifile.WriteLine("announceall=1")
                    Else
                        ifile.WriteLine("announceall=0")
                    End If
                    If ExtRec.OverrideAll = True Then
                        ifile.WriteLine("overrideall=1")
                    Else
                        ifile.WriteLine("overrideall=0")
                    End If
                    ' Or is used here, so the forced flag alone is enough to write nightring=1.
                    If BoxHasOldRingGroup = True Or ExtRec.NightRing = True Then
                        ifile.WriteLine("nightring=1")
                    Else
                        ifile.WriteLine("nightring=0")
                    End If
                    If ExtRec.PreAnnounce = True Then
                        ifile.WriteLine("preannounce=1")
                    Else
                        ifile.WriteLine("preannounce=0")
                    End If
                    If ChanRec.VOXSilence = True Then
                        ifile.WriteLine("voxsilence=1")
                    Else
                        ifile.WriteLine("voxsilence=0")
                    End If
                    ifile.WriteLine("realm=" & ChanRec.Realm)
                    ifile.WriteLine("outboundproxy=" & ChanRec.OutboundProxy)
                    ifile.WriteLine("outboundport=" & CStr(ChanRec.OutboundPort))
                    ifile.WriteLine("extdesc=" & ChanRec.Description)
                    ifile.WriteLine("secautodest=" & ChanRec.SecAutoDestination)
                    ifile.WriteLine("inactivitytimeout=" & CStr(ChanRec.IdleTimeout))
                    ifile.WriteLine("connectiontimeout=" & CStr(ChanRec.CallTimer))
                    If ChanRec.DNSSrv = True Then
                        ifile.WriteLine("dnssrvrecord=1")
                    Else
                        ifile.WriteLine("dnssrvrecord=0")
                    End If

                    ' At most the first three servers are written, each as an address and port
                    ' pair, plus a TLS port when TLS transport is supported. Servers beyond the
                    ' third are ignored. The keys repeat, so the list order sets the backup order.
                    If BoxHasSIPBackups AndAlso ServRecs IsNot Nothing AndAlso ServRecs.Count > 0 Then
                        For j = 0 To (ServRecs.Count - 1)
                            If j < 3 Then
                                ifile.WriteLine("backupproxyaddress=" & ServRecs(j).ServerAddress)
                                ifile.WriteLine("backupproxyport=" & CStr(ServRecs(j).ServerPort))
                                If BoxHasAuthLine Then
                                    ifile.WriteLine("backupproxyporttls=" & CStr(ServRecs(j).ServerPortTLS))
                                End If
                            End If
                        Next
                    End If

                    ' Relay tone handling works like this. A blank tone becomes "#" when the
                    ' device supports relay tones, and stays blank otherwise. A blank result
                    ' writes no key, and "#" is dropped when local relay tones are used. For
                    ' example, a blank tone on a device with relay tones but without local relay
                    ' tones writes dtmfrelaytone=#, while "*" is written in every case.
                    SIPRelayTone = Trim(ChanRec.RelayTone)
                    If BoxHasRelayTone AndAlso String.IsNullOrWhiteSpace(SIPRelayTone) Then
                        'use default set in define
                        SIPRelayTone = "#"
                    End If
                    If String.IsNullOrWhiteSpace(SIPRelayTone) = False AndAlso (BoxHasFeatKeys = False Or SIPRelayTone <> "#") Then
                        ifile.WriteLine("dtmfrelaytone=" & SIPRelayTone)
                    End If

                    If BoxHasVideo = True Then
                        ifile.WriteLine("rtpvideoport=" & CStr(ChanRec.RTPVideoPort))
                        ifile.WriteLine("rtpvideopayload=" & CStr(ChanRec.RTPVideoPayload))
                    End If
                    ' Written when the feature exists or the value differs from its default, which
                    ' is 0 here and 3600 for the keepalive timer below. For example, a keepalive
                    ' of 3600 on a device without the feature is omitted, while 1800 is written.
                    If BoxHasOptTimers = True Or ChanRec.OptionsTimer <> 0 Then
                        ifile.WriteLine("optionstimer=" & CStr(ChanRec.OptionsTimer))
                    End If
                    If BoxHasOptTimers = True Or ChanRec.KeepAliveTimer <> 3600 Then
                        ifile.WriteLine("keepalivetimer=" & CStr(ChanRec.KeepAliveTimer))
                    End If
                    ' Busy message and forward-busy keys are written when the device supports them
                    ' or when the stored text is not blank.
                    If BoxHasBusyVals = True Or Not String.IsNullOrWhiteSpace(ChanRec.BusyMessage) Then
                        ifile.WriteLine("busymessage=" & ChanRec.BusyMessage)
                    End If
                    If BoxHasBusyVals = True Or Not String.IsNullOrWhiteSpace(ExtRec.FwdBusy) Then
                        ifile.WriteLine("fwdbusy=" & ExtRec.FwdBusy)
                    End If
                    ' askgroup is forced out when the extension sets it, even on devices without
                    ' the feature.
                    If BoxHasAskGroup = True Or ExtRec.AskGroup = True Then
                        ifile.WriteLine("askgroup=" & modUtility.BoolToString(ExtRec.AskGroup))
                    End If
                    ' The defaults compared here are 1 for maxcalls and 35 for callpriority. Any
                    ' other value is written even without the feature.
                    If BoxHasMultiCall = True Or ExtRec.MaxCalls <> 1 Then
                        ifile.WriteLine("maxcalls=" & CStr(ExtRec.MaxCalls))
                    End If
                    If BoxHasCallPriority = True Or ExtRec.CallPriority <> 35 Then
                        ifile.WriteLine("callpriority=" & CStr(ExtRec.CallPriority))
                    End If
                    ' The channel mapping count is written when the feature exists or the count is
                    ' positive.
                    If BoxHasCallPrioMap = True Or ChanRec.VIPChannels > 0 Then
                        ifile.WriteLine("allowedviptosipchannels=" & CStr(ChanRec.VIPChannels))
                    End If
                    ' The night ring group is only named when it is in UsedGroups; otherwise it is
                    ' written blank. On a device with the feature, nightringpg= still appears with
                    ' an empty value.
                    UsedNightRingGroup = String.Empty
                    If UsedGroups IsNot Nothing AndAlso UsedGroups.Contains(ExtRec.NightRingGroup) Then
                        UsedNightRingGroup = ExtRec.NightRingGroup
                    End If
                    If BoxHasNightRing = True Or Not String.IsNullOrWhiteSpace(UsedNightRingGroup) Then
                        ifile.WriteLine("nightringpg=" & UsedNightRingGroup)
                    End If
                    ' Each TLS port is compared against 5061 on its own. A device without TLS
                    ' still gets the key when that port was changed.
                    If BoxHasAuthLine = True Or ChanRec.ProxyPortTLS <> 5061 Then
                        ifile.WriteLine("proxyporttls=" & CStr(ChanRec.ProxyPortTLS))
                    End If
                    If BoxHasAuthLine = True Or ChanRec.SIPPortTLS <> 5061 Then
                        ifile.WriteLine("sipporttls=" & CStr(ChanRec.SIPPortTLS))
                    End If
                    If BoxHasAuthLine = True Or ChanRec.OutboundPortTLS <> 5061 Then
                        ifile.WriteLine("outboundporttls=" & CStr(ChanRec.OutboundPortTLS))
                    End If
                    ' validatecert is written when TLS is supported or when validation is turned
                    ' on.
                    If BoxHasAuthLine = True Or ChanRec.ValidateCert = True Then
                        ifile.WriteLine("validatecert=" & modUtility.BoolToString(ChanRec.ValidateCert))
                    End If
                    ' srtp and encryptmedia are always written as a pair, triggered by the feature
                    ' or by SRTP being on. EncryptMedia alone does not trigger them.
                    If BoxHasSRTP = True Or ChanRec.SRTP = True Then
                        ifile.WriteLine("srtp=" & modUtility.BoolToString(ChanRec.SRTP))
                        ifile.WriteLine("encryptmedia=" & modUtility.BoolToString(ChanRec.EncryptMedia))
                    End If
                    ' ring_timeout has no default check and appears only on devices with the
                    ' feature.
                    If BoxHasRingTimeout = True Then
                        ifile.WriteLine("ring_timeout=" & CStr(ChanRec.RingTimeout))
                    End If
                    ' Both volumes are written together when either one is nonzero or the feature
                    ' exists.
                    If BoxHasSIPVols = True Or ChanRec.SIPRecVol <> 0 Or ChanRec.SIPXmtVol <> 0 Then
                        ifile.WriteLine("siprecvol=" & CStr(ChanRec.SIPRecVol))
                        ifile.WriteLine("sipxmtvol=" & CStr(ChanRec.SIPXmtVol))
                    End If
                    If BoxHasSecret = True Then
                        ' CtlRec is non-null here because it was fetched under the same
                        ' BoxHasSecret condition. Validate(False) runs on it before its fields are
                        ' read.
                        CtlRec.Validate(False)
                        ifile.WriteLine("logo1=" & CtlRec.PassCode)
                        ifile.WriteLine("sipStartKey=" & CtlRec.StartKey)
                        ifile.WriteLine("sipRelayKey=" & CtlRec.RelayKey)
                        ifile.WriteLine("sipRelayActivateKey=" & CtlRec.RelayActivate)
                        ifile.WriteLine("sipRelayDeactivateKey=" & CtlRec.RelayDeactivate)
                        ifile.WriteLine("sipSwitchKey=" & CtlRec.SwitchKey)
                        ifile.WriteLine("sipSwitchActivateKey=" & CtlRec.SwitchActivate)
                        ifile.WriteLine("sipSwitchDeactivateKey=" & CtlRec.SwitchDeactivate)
                        ifile.WriteLine("sipFirstKeyTimeout=" & CStr(CtlRec.FirstKeyTimeout))
                        ifile.WriteLine("sipInterKeyTimeout=" & CStr(CtlRec.InterKeyTimeout))
                    End If

                    ' Night ring tone and offset each use 0 as their default.
                    If BoxHasNightRingTone = True Or ExtRec.NightRingTone <> 0 Then
                        ifile.WriteLine("nightringtone=" & CStr(ExtRec.NightRingTone))
                    End If
                    If BoxHasNightRingOffset = True Or ExtRec.NightRingOffset <> 0 Then
                        ifile.WriteLine("nightringoffset=" & CStr(ExtRec.NightRingOffset))
                    End If

                    'Write out number of channel pages (Formerly Write out Cold Start Delay Groups)
                    If BoxHasColdStartDelay = False Then
                        ifile.WriteLine("numpage=0")
                    Else
                        ' Builds the page list from the channel's audio groups, keeping only
                        ' groups found in UsedGroups, in their original order, capped at 256
                        ' entries. For example, audio groups A, B, C with UsedGroups {A, C} give
                        ' numpage=2, page1=A, page2=C. A null or empty UsedGroups, or a null group
                        ' list, gives numpage=0.
                        sndList2 = New List(Of String)()
                        If sndList IsNot Nothing AndAlso UsedGroups IsNot Nothing AndAlso UsedGroups.Count > 0 Then
                            For Each useGp As String In sndList
                                If sndList2.Count >= 256 Then
                                    Exit For
                                End If
                                If UsedGroups.Contains(useGp) Then
                                    sndList2.Add(useGp)
                                End If
                            Next
                        End If
                        NumPages = sndList2.Count
                        ifile.WriteLine("numpage=" & CStr(NumPages))
                        If NumPages > 0 Then
                            For j = 1 To NumPages
                                ifile.WriteLine("page" & CStr(j) & "=" & sndList2(j - 1))
                            Next j
                        End If
                    End If

                    'cleanup
                    ifile.Flush()
                    ' The writer is closed and cleared here so the Finally block does not close it
                    ' again, and so the next channel starts without an open file.
                    ifile.Close()
                    ifile = Nothing

                End If

            Next chanNum

            '#### COMPLETED ####

            Return Not (SIPTotalErr)

        Catch ex As Exception
            ' An exception ends the whole loop, so channels after the failing one get no file, and
            ' the result is False. Finally closes any file left open.
            Trace.WriteLine(ex.ToString())
            Return False
        Finally
            '#### CLEANUP ####
            If ifile IsNot Nothing Then
                ' This handles a writer left open when an exception happened between opening the
                ' file and the normal close.
                ifile.Close()
                ifile = Nothing
            End If

        End Try

    End Function

    ''' <summary>
    ''' Writes one file of per-channel sections, each listing group=DTMF lines for the box. ForSIP
    ''' selects both the file name and which field is used, AutoSIP or AutoDTMF. The file is created
    ''' before the records are queried. A failed query therefore leaves an empty file and returns
    ''' False, and an empty record list leaves an empty file and returns True.
    ''' </summary>
    Private Function WriteGroupDTMF(ByVal MacNum As String, ByVal FilePath As String, ByVal UsedGroups As HashSet(Of String), ByVal ForSIP As Boolean) As Boolean

        Dim Retval As Boolean
        Dim DoChanLine As Boolean
        Dim FName As String
        Dim LastChan As Integer
        Dim CurrChan As Integer
        Dim CurrGroup As String
        Dim DTMFInfo As String

        Dim ofile As IO.StreamWriter = Nothing
        Dim drGpDTMF As dbGroupDTMF
        Dim drGpDTMFs As List(Of dbGroupDTMF) = Nothing

        Try

            '#### SET STATES ####

            Retval = True

            '#### WRITE DTMF FILE ####

            If ForSIP Then
                FName = DataFiles.GetFileName(VoipFiles.SIPGroupDTMF)
                FName = FilePath & FName
            Else
                FName = DataFiles.GetFileName(VoipFiles.GroupDTMF)
                FName = FilePath & FName
            End If

            'init
            ofile = CreateTextFile(FName)

            'loop
            If Not dbAccess.GroupDTMF_GetByBox(drGpDTMFs, MacNum) Then
                ' Lookup failure only sets the result; the empty file is still flushed and closed
                ' below.
                Retval = False

            ElseIf drGpDTMFs.Count > 0 Then
                ' LastChan starts at -1 so channel 0 opens the first section. Section headers are
                ' one-based, so channel 0 is written as [Channel 1]. Rows must arrive in ascending
                ' channel order: a row whose channel is lower than LastChan is dropped. For
                ' example, qualifying rows on channels 0, 0, 2, 1 give [Channel 1] with two lines,
                ' [Channel 3] with one, and the channel 1 row is lost.
                LastChan = -1
                For Each drGpDTMF In drGpDTMFs
                    DoChanLine = False
                    CurrChan = drGpDTMF.Channel
                    CurrGroup = drGpDTMF.GroupID
                    If ForSIP Then
                        DTMFInfo = drGpDTMF.AutoSIP
                    Else
                        DTMFInfo = drGpDTMF.AutoDTMF
                    End If
                    ' A row qualifies only with a non-blank group, a non-blank DTMF string and a
                    ' group present in UsedGroups. A null UsedGroups writes no rows. A header is
                    ' only written for a channel that has at least one qualifying row.
                    If Not String.IsNullOrWhiteSpace(CurrGroup) And Not String.IsNullOrWhiteSpace(DTMFInfo) AndAlso UsedGroups IsNot Nothing AndAlso UsedGroups.Contains(CurrGroup) Then
                        If CurrChan > LastChan Then
                            LastChan = CurrChan
                            ofile.WriteLine("[Channel " & CStr(LastChan + 1) & "]")
                            DoChanLine = True
                        ElseIf CurrChan = LastChan Then
                            DoChanLine = True
                        End If
                    End If
                    If DoChanLine Then
                        ofile.WriteLine(CurrGroup & "=" & DTMFInfo)
                    End If
                Next
            End If

            ' Normal completion closes the file and clears the reference so Finally skips it.
            ofile.Flush()
            ofile.Close()
            ofile = Nothing

            '#### COMPLETED ####

            Return Retval

        Catch ex As Exception
            ' Exceptions are traced and reported as False. Finally still closes the writer if it
            ' was opened.
            Trace.WriteLine(ex.ToString())
            Return False
        Finally
            '#### CLEANUP ####
            If ofile IsNot Nothing Then ofile.Close()

        End Try

    End Function
#End Region '/ Methods - Old Code Writing Methods - SIP

#Region "Methods - Old Code Writing Methods - Other"

    ''' <summary>
    ''' Writes one comma-separated line per code list record with these fields: box MAC (through
    ''' FixMacForBox), item index, item type, device type, dial code and description. On a device
    ''' that does not allow large channels, rows that do not fit are skipped. FirmSuggest is set
    ''' when a row was skipped and a large-channel build is possible for the device.
    ''' </summary>
    Private Function WriteCodeList(ByVal MacNum As String, ByVal FilePath As String, ByVal DevType As Integer, ByVal VersObj As Version, ByRef FirmSuggest As Boolean) As Boolean

        Dim retval As Boolean
        Dim i As Integer
        Dim BoxNum As String
        Dim MidNum As Integer
        Dim rName As String
        Dim DevID As String
        Dim DialCode As String
        Dim Descrip As String
        Dim ItType As Integer
        Dim ItNum As Integer
        Dim bSkip As Boolean
        Dim strout As String
        Dim ChanSizes As VoipDeviceInfo.ChannelSizeInfo

        Dim ofile As IO.StreamWriter = Nothing
        Dim bfr As StringBuilder = Nothing
        Dim BigBoxes As HashSet(Of String) = Nothing
        Dim BigMids As HashSet(Of String) = Nothing
        Dim sLists As List(Of dbCodeList) = Nothing

        Try
            'Init
            retval = True
            ' FirmSuggest is cleared first, so it stays False unless a skip happens on this call.
            FirmSuggest = False

            '#### SET STATES ####

            'QUIETER 1.06.07.d7-vp  RLC PHASE II 4 pg 20
            ChanSizes = DEVINFO(DevType).GetChannelSizeInfo(VersObj)

            '#### WRITE FILE ####

            'init
            rName = DataFiles.GetFileName(VoipFiles.CodeList)
            rName = FilePath & rName
            ' The file is created before the records are queried, so it exists, possibly empty,
            ' even when the lookup fails or returns no rows.
            ofile = CreateTextFile(rName)

            'Find Large Channel Mac Numbers    Version 1.6.1.d4
            If Not dbAccess.CodeList_GetRecs(MacNum, sLists) Then
                retval = False
            ElseIf sLists.Count > 0 Then
                ' When large channels are not allowed, two MAC sets are fetched using the device's
                ' ChannelSize: large-channel boxes from the box table, and large-channel entries
                ' from the code list. Either fetch failing makes the result False and writes no
                ' rows. When large channels are allowed, neither set is fetched, and both stay
                ' Nothing. They are never read in that case, because the filter sits under the
                ' same condition.
                bfr = New StringBuilder(100)
                'QUIETER 1.06.07.d7-vp  RLC PHASE II 4 pg 20
                If retval = True AndAlso Not (ChanSizes.AllowLarge) AndAlso Not (dbAccess.Boxes_GetLargeChannelMacs(MacNum, ChanSizes.ChannelSize, BigBoxes)) Then
                    retval = False
                End If

                If retval = True AndAlso Not (ChanSizes.AllowLarge) AndAlso Not (dbAccess.CodeList_GetLargeChannelBoxes(MacNum, ChanSizes.ChannelSize, BigMids)) Then
                    retval = False
                End If

                If retval = True Then
                    For i = 0 To (sLists.Count - 1)
                        bSkip = False
                        BoxNum = sLists(i).ItemMac
                        ItType = sLists(i).ItemType
                        ItNum = sLists(i).ItemIndex
                        'QUIETER 1.06.07.d7-vp  RLC PHASE II 4 pg 19
                        'don't output subchannel number entries with subchannel numbers too high for the target unit
                        If Not (ChanSizes.AllowLarge) Then
                            ' Skip rules are checked in order. A type 1 row is skipped when its
                            ' index is at or above ChannelSize; for example, with ChannelSize 16,
                            ' index 16 is skipped and 15 is kept. Rows of other types skip the
                            ' index check. Any row whose MAC is in either fetched set is also
                            ' skipped.
                            If ItType = 1 And ItNum >= ChanSizes.ChannelSize Then
                                bSkip = True
                            ElseIf BigBoxes.Contains(BoxNum) Then
                                bSkip = True
                            ElseIf BigMids.Contains(BoxNum) Then
                                bSkip = True
                            End If
                            ' FirmSuggest is only raised, never cleared, inside the loop, so a
                            ' single skipped row is enough.
                            If bSkip And ChanSizes.LargePossible Then FirmSuggest = True
                        End If
                        If bSkip = False Then
                            ' A single buffer is reused for every line and emptied before each
                            ' row.
                            bfr.Remove(0, bfr.Length)
                            bfr.Append(FixMacForBox(BoxNum))
                            bfr.Append(",")
                            bfr.Append(CStr(ItNum))
                            bfr.Append(",")
                            bfr.Append(CStr(ItType))
                            bfr.Append(",")
                            bfr.Append(CStr(sLists(i).DevType))
                            bfr.Append(",")
                            bfr.Append(sLists(i).DialCode)
                            bfr.Append(",")
                            bfr.Append(sLists(i).Description)
                            ofile.WriteLine(bfr.ToString())
                        End If
                    Next i
                End If

            End If

            ' An empty or failed list still reaches this close, leaving the file in place.
            ofile.Flush()
            ofile.Close()
            ofile = Nothing

            '#### COMPLETED ####

            Return retval

        Catch ex As Exception
            ' Exceptions are traced and reported as False. Finally closes the writer if it is
            ' still open.
            Trace.WriteLine(ex.ToString())
            Return False
        Finally
            '#### CLEANUP ####
            If ofile IsNot Nothing Then
                ofile.Close()
                ofile = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Writes one comma-separated line per lockdown record with these fields: box MAC (through
    ''' FixMacForBox), item index and dial code. Filtering and the FirmSuggest rule match the code
    ''' list writer, with two differences. Records with a blank dial code are always dropped. The
    ''' index limit applies to every record, not just one item type.
    ''' </summary>
    Private Function WriteLockdownList(ByVal MacNum As String, ByVal FilePath As String, ByVal DevType As Integer, ByVal VersObj As Version, ByRef FirmSuggest As Boolean) As Boolean

        Dim retval As Boolean
        Dim BoxNum As String
        Dim MidNum As Integer
        Dim rName As String
        Dim DevID As String
        Dim DialCode As String
        Dim bSkip As Boolean
        Dim strout As String
        Dim ChanSizes As VoipDeviceInfo.ChannelSizeInfo

        Dim ofile As IO.StreamWriter = Nothing
        Dim bfr As StringBuilder = Nothing
        Dim BigBoxes As HashSet(Of String) = Nothing
        Dim BigMids As HashSet(Of String) = Nothing
        Dim sLists As List(Of dbLockdown) = Nothing

        Try
            'Init
            retval = True
            ' FirmSuggest is cleared first, so it stays False unless a skip happens on this call.
            FirmSuggest = False

            '#### SET STATES ####

            'QUIETER 1.06.07.d7-vp  RLC PHASE II 4 pg 20
            ChanSizes = DEVINFO(DevType).GetChannelSizeInfo(VersObj)

            '#### WRITE FILE ####

            'init
            rName = DataFiles.GetFileName(VoipFiles.LockdownList)
            rName = FilePath & rName
            ' The file is created before the query, so a failed or empty lookup still leaves an
            ' empty file.
            ofile = CreateTextFile(rName)

            'Find Large Channel Mac Numbers    Version 1.6.1.d4
            If Not dbAccess.Lockdown_GetRecs(MacNum, sLists) Then
                retval = False
            ElseIf sLists.Count > 0 Then
                bfr = New StringBuilder(50)

                'we will grab any boxes that need it
                'QUIETER 1.06.07.d7-vp  RLC PHASE II 4 pg 20
                If retval = True AndAlso Not (ChanSizes.AllowLarge) AndAlso Not (dbAccess.Boxes_GetLargeChannelMacs(MacNum, ChanSizes.ChannelSize, BigBoxes)) Then
                    retval = False
                End If

                ' This second set comes from the lockdown table rather than the code list. As
                ' above, it is only fetched when large channels are not allowed.
                If retval = True AndAlso Not (ChanSizes.AllowLarge) AndAlso Not (dbAccess.Lockdown_GetLargeChannelBoxes(MacNum, ChanSizes.ChannelSize, BigMids)) Then
                    retval = False
                End If

                If retval = True Then
                    For Each LockRec As dbLockdown In sLists
                        bSkip = False
                        BoxNum = LockRec.ItemMac
                        MidNum = LockRec.ItemIndex
                        DialCode = LockRec.DialCode
                        ' A blank dial code is skipped before the size checks, so it never sets
                        ' FirmSuggest.
                        If String.IsNullOrWhiteSpace(DialCode) Then
                            'skip these entries, no reason to store if they are blank
                            bSkip = True
                        ElseIf Not (ChanSizes.AllowLarge) Then
                            ' An index at or above ChannelSize is skipped. For example, with
                            ' ChannelSize 16, index 16 is dropped and 15 is kept.
                            If MidNum >= ChanSizes.ChannelSize Then
                                bSkip = True
                            ElseIf BigBoxes.Contains(BoxNum) Then
                                bSkip = True
                            ElseIf BigMids.Contains(BoxNum) Then
                                bSkip = True
                            End If
                            ' Only size-related skips reach this line, so FirmSuggest reflects
                            ' rows that a large-channel build could have kept.
                            If bSkip And ChanSizes.LargePossible Then FirmSuggest = True
                        End If
                        If bSkip = False Then
                            bfr.Remove(0, bfr.Length)
                            bfr.Append(FixMacForBox(BoxNum))
                            bfr.Append(",")
                            bfr.Append(CStr(MidNum))
                            bfr.Append(",")
                            bfr.Append(DialCode)
                            ofile.WriteLine(bfr.ToString())
                        End If
                    Next
                End If

            End If

            ' Normal completion closes the file and clears the reference so Finally skips it.
            ofile.Flush()
            ofile.Close()
            ofile = Nothing

            '#### COMPLETED ####

            Return retval

        Catch ex As Exception
            ' Exceptions are traced and reported as False. Finally closes the writer if it is
            ' still open.
            Trace.WriteLine(ex.ToString())
            Return False
        Finally
            '#### CLEANUP ####
            If ofile IsNot Nothing Then
                ofile.Close()
                ofile = Nothing
            End If

        End Try

    End Function

    ''' <summary>
    ''' Writes one comma-separated line per ext-super list record with these fields: box MAC
    ''' (through FixMacForBox), base index, input number, channel and syslog message. Filtering and
    ''' the FirmSuggest rule follow the other list writers, using this table's own large-channel
    ''' lookup.
    ''' </summary>
    Private Function WriteExtSuperList(ByVal MacNum As String, ByVal FilePath As String, ByVal DevType As Integer, ByVal VersObj As Version, ByRef FirmSuggest As Boolean) As Boolean

        Dim retval As Boolean
        Dim BoxNum As String
        Dim BaseIndex As Integer
        Dim InputNum As Integer
        Dim ItNum As Integer
        Dim rName As String
        Dim SyslogMsg As String
        Dim bSkip As Boolean
        Dim ChanSizes As VoipDeviceInfo.ChannelSizeInfo

        Dim ofile As IO.StreamWriter = Nothing
        Dim bfr As StringBuilder = Nothing
        Dim BigBoxes As HashSet(Of String) = Nothing
        Dim BigMids As HashSet(Of String) = Nothing
        Dim sLists As List(Of dbExtSuperList) = Nothing

        Try
            'Init
            retval = True
            ' FirmSuggest is cleared first, so it stays False unless a skip happens on this call.
            FirmSuggest = False

            '#### SET STATES ####

            'QUIETER 1.06.07.d7-vp  RLC PHASE II 4 pg 20
            ChanSizes = DEVINFO(DevType).GetChannelSizeInfo(VersObj)

            '#### WRITE FILE ####

            'init
            rName = DataFiles.GetFileName(VoipFiles.ExtSuperList)
            rName = FilePath & rName
            ' The file is created before the query, so a failed or empty lookup still leaves an
            ' empty file.
            ofile = CreateTextFile(rName)

            'Find Large Channel Mac Numbers    Version 1.6.1.d4
            If Not dbAccess.ExtSuperList_GetRecs(MacNum, sLists) Then
                retval = False
            ElseIf sLists.Count > 0 Then
                bfr = New StringBuilder(100)
                'QUIETER 1.06.07.d7-vp  RLC PHASE II 4 pg 20
                If retval = True AndAlso Not (ChanSizes.AllowLarge) AndAlso Not (dbAccess.Boxes_GetLargeChannelMacs(MacNum, ChanSizes.ChannelSize, BigBoxes)) Then
                    retval = False
                End If

                ' The large-channel set here comes from the ext-super list table. It is only
                ' fetched when large channels are not allowed.
                If retval = True AndAlso Not (ChanSizes.AllowLarge) AndAlso Not (dbAccess.ExtSuperList_GetLargeChannelBoxes(MacNum, ChanSizes.ChannelSize, BigMids)) Then
                    retval = False
                End If

                If retval = True Then
                    For Each ext As dbExtSuperList In sLists
                        bSkip = False
                        BoxNum = ext.ItemMac
                        BaseIndex = ext.BaseIndex
                        InputNum = ext.InputNum
                        ItNum = ext.Channel
                        SyslogMsg = ext.SyslogMsg
                        ' A negative channel or a blank syslog message is dropped before the size
                        ' checks, so such rows never set FirmSuggest.
                        If ItNum < 0 Or String.IsNullOrWhiteSpace(SyslogMsg) Then
                            bSkip = True
                        ElseIf Not (ChanSizes.AllowLarge) Then
                            'QUIETER 1.06.07.d7-vp  RLC PHASE II 4 pg 19
                            'don't output subchannel number entries with subchannel numbers too high for the target unit
                            If ItNum >= ChanSizes.ChannelSize Then
                                bSkip = True
                            ElseIf BigBoxes.Contains(BoxNum) Then
                                bSkip = True
                            ElseIf BigMids.Contains(BoxNum) Then
                                bSkip = True
                            End If
                            ' Only skips caused by channel size or by the large-channel MAC sets
                            ' reach this line.
                            If bSkip And ChanSizes.LargePossible Then FirmSuggest = True
                        End If
                        If bSkip = False Then
                            ' A single buffer is reused for every line and emptied before each
                            ' row.
                            bfr.Remove(0, bfr.Length)
                            bfr.Append(FixMacForBox(BoxNum))
                            bfr.Append(",")
                            bfr.Append(CStr(BaseIndex))
                            bfr.Append(",")
                            bfr.Append(CStr(InputNum))
                            bfr.Append(",")
                            bfr.Append(CStr(ItNum))
                            bfr.Append(",")
                            bfr.Append(SyslogMsg)
                            ofile.WriteLine(bfr.ToString())
                        End If
                    Next
                End If
            End If

            ' Normal completion closes the file and clears the reference so Finally skips it.
            ofile.Flush()
            ofile.Close()
            ofile = Nothing

            '#### COMPLETED ####

            Return retval

        Catch ex As Exception
            ' Exceptions are traced and reported as False. Finally closes the writer if it is
            ' still open.
            Trace.WriteLine(ex.ToString())
            Return False
        Finally
            '#### CLEANUP ####
            If ofile IsNot Nothing Then
                ofile.Close()
                ofile = Nothing
            End If

        End Try

    End Function

#End Region  '/ Methods - Old Code Writing Methods - Other


End Class
